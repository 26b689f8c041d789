' Backs a settings form where a user enters, saves and tests QuoteMedia credentials. On load the
' boxes are filled from the injected application options. Save writes the options first and then
' validates the credentials. Only credentials that pass validation are sent to the injected
' password storage and followed by a forced authentication. Test only validates what is typed and
' stores nothing.
Imports System.Globalization

Imports DevExpress.XtraEditors
Imports Pelteren.Common
Imports Pelteren.Common.QuoteMedia
Imports Pelteren.Common.Pelteren.Common.CloudStorage


Public Class XtraSetting


#Region "Variable"

    Private Const HistoryBaseUrl As String = "http://ds01.ddfplus.com/historical/queryeod.ashx"
    Private Const LoginBaseUrl As String = "http://www.ddfplus.com/getdataserver.htx"
    Private Const DefaultServer As String = "qs01.ddfplus.com"

    Private _userName As String
    Private _password As String

    Private _ddfClient As ddfplus.Client

    Private ReadOnly _enUsCulture As CultureInfo = New CultureInfo("en-US")
    Private ReadOnly _subscribedSymbol As List(Of String) = New List(Of String)

    Private Const MarketName As String = "NASDAQ"

    Private ReadOnly _applicationOptions As IApplicationOptions
    Private ReadOnly _passwordStorage As IPasswordStorage
#End Region

    ''' <summary>
    ''' The injected options object is read on load and written on save. The password storage
    ''' receives only credentials that passed validation.
    ''' </summary>
    Sub New(ByVal applicationOptions As IApplicationOptions, ByVal passwordStorage As IPasswordStorage)

        InitializeComponent()
        _applicationOptions = applicationOptions
        _passwordStorage = passwordStorage

    End Sub

    ''' <summary>
    ''' Wraps the base provider in a password auto-restore decorator and then a share-sid decorator,
    ''' and forces authentication on the outermost one. Each layer gets the same options object, so
    ''' values saved just before this call are the ones it sees.
    ''' </summary>
    Sub AuthUser()
        Dim proxy = New QuoteMediaAuthenticationProvider(_applicationOptions)
        Dim proxy_password = New QuoteMediaAuthenticationProviderPasswordAutoRestoreDecorator(proxy, _applicationOptions, New QuoteMediaPasswordStorage(_applicationOptions))
        Dim proxy_share = New QuoteMediaAuthenticationProviderShareSidDecorator(proxy_password, _applicationOptions)
        proxy_share.ForceAuthenticate()
    End Sub

    ''' <summary>
    ''' Any exception while reading the stored options is logged, and the boxes keep whatever text
    ''' they held.
    ''' </summary>
    Private Sub XtraSetting_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            qm_username.Text = _applicationOptions.QuoteMediaUser
            qm_password.Text = _applicationOptions.QuoteMediaPassword
        Catch ex As Exception
            LogMessageToFile(ex)
        End Try
    End Sub

    Private Sub Button_QM_Save_Click(sender As Object, e As EventArgs) Handles Button_QM_Save.Click

        ' Every space is removed from the user name, including inner ones; the password is kept
        ' as typed, so the stored and validated password is the one the Test button checks.
        Dim user = qm_username.Text.Replace(" ", "")
        Dim pass = qm_password.Text

        ' These values are written and saved before validation, so credentials that fail the check
        ' still persist.
        _applicationOptions.QuoteMediaUser = user
        _applicationOptions.QuoteMediaPassword = pass
        _applicationOptions.QuoteMediaWebMasterId = "YOUR_WEBMASTER_ID"
        _applicationOptions.Save()

        ' With both boxes empty, validation is skipped and only the "Saved" message is shown.
        If qm_password.Text <> "" OrElse qm_username.Text <> "" Then
            If publicvars.QuoteMedia.IsCredentialsValid(user, pass) = False Then
                XtraMessageBox.Show("Unable to authenticate.", "PelteRen")
            Else
                Try
                    ' A failure here is logged and does not stop authentication or the "Saved"
                    ' message.
                    _passwordStorage.StoreUserPasswordToCloudNew(user, pass)
                Catch ex As Exception
                    LogMessageToFile(ex)
                End Try

                AuthUser()
                XtraMessageBox.Show("Saved", "PelteRen")
            End If
        Else
            XtraMessageBox.Show("Saved", "PelteRen")
        End If
    End Sub

    Private Sub Button_QM_Test_Click_1(sender As Object, e As EventArgs) Handles Button_QM_Test.Click
        ' It is enough for either box to be filled; the check runs on the raw text without saving
        ' anything.
        If qm_password.Text <> "" OrElse qm_username.Text <> "" Then
            If publicvars.QuoteMedia.IsCredentialsValid(qm_username.Text, qm_password.Text) = True Then
                XtraMessageBox.Show("Success!", "PelteRen")
            Else
                XtraMessageBox.Show("Unable to authenticate.", "PelteRen")
            End If
        Else
            XtraMessageBox.Show("Please enter user and password !", "PelteRen")
        End If
    End Sub

End Class
