' Collects and stores a client ID. On load it copies the stored ID from the application options
' into the text box. On save it strips spaces, rejects an empty value, writes the ID back,
' persists the options and opens a web page named after the lowercased ID before closing.
Imports System.Globalization
Imports DevExpress.LookAndFeel
Imports Newtonsoft.Json
Imports Pelteren.Common
Imports Pelteren.Common.Pelteren.Common.CloudStorage
Imports RestSharp


Public Class XtraFormLogin
    Private Const HistoryBaseUrl As String = "http://ds01.ddfplus.com/historical/queryeod.ashx"
    Private Const LoginBaseUrl As String = "http://www.ddfplus.com/getdataserver.htx"
    Private Const DefaultServer As String = "qs01.ddfplus.com"

    Private _userName As String
    Private _password As String
    Private _ddfClient As ddfplus.Client
    Private ReadOnly _enUsCulture As New CultureInfo("en-US")
    Private ReadOnly _subscribedSymbol As New List(Of String)
    Private Const MarketName As String = "NASDAQ"
    ReadOnly _applicationOptions As IApplicationOptions
    ReadOnly _passwordStorage As IPasswordStorage

    Public Sub New(applicationOptions As IApplicationOptions)
        InitializeComponent()
        _applicationOptions = applicationOptions
    End Sub

    Private Sub XtraFormLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The options passed to the constructor can be Nothing; the box is then left as
            ' designed.
            If _applicationOptions IsNot Nothing Then
                txtClientId.Text = _applicationOptions.QuoteMediaClientId
            End If
        Catch ex As Exception
            Logging.LogMessageToFile(ex, Nothing)
        End Try
    End Sub
    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' Every space is removed, not just the ends, so " ab c " becomes "abc" and an all-space
        ' entry becomes empty.
        Dim newClientId As String = txtClientId.Text.Replace(" ", "")
        If String.IsNullOrEmpty(newClientId) Then
            MessageBox.Show("Please enter ClientID")
            Exit Sub
        End If

        _applicationOptions.QuoteMediaClientId = newClientId
        ' Persisting happens after the new ID is assigned, so the saved options carry it.
        _applicationOptions.Save(Nothing)
        ' The ID is lowercased for the path, so "AbC" ends the address with "abc".
        OpenUrl("http://pelterenxls.com/" + newClientId.ToLower())
        Me.Close()
    End Sub

    Private Sub btnValidate_Click(sender As Object, e As EventArgs) Handles btnValidate.Click
        ' Closes without saving or checking what was entered.
        Me.Close()
    End Sub
End Class
