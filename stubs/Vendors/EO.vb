' Stands in for EO.WebBrowser, EO.WinForm and EO.Base (Essential Objects): the two calls AddinModule makes at
' startup, and the web control XtraFormQueryBuilder shows a page in (the page's text, not a rendered page).
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Namespace EO.WebBrowser

    Public Class Runtime
        ''' <summary>Accepted and ignored.</summary>
        Public Shared Sub AddLicense(licenseKey As String)
        End Sub
    End Class

    ''' <summary>
    ''' Setting Url fetches the page with WebClient and shows its text in the WebControl that holds this view;
    ''' a page that can't be reached shows its address and the error.
    ''' </summary>
    Public Class WebView
        Private _url As String
        Friend Control As EO.WinForm.WebControl

        Public Property Url As String
            Get
                Return _url
            End Get
            Set(value As String)
                _url = value
                Show("Loading " & value)
                Dim client As New WebClient()
                AddHandler client.DownloadStringCompleted, AddressOf Downloaded
                client.DownloadStringAsync(New Uri(value))
            End Set
        End Property

        Private Sub Downloaded(sender As Object, e As DownloadStringCompletedEventArgs)
            If e.Error IsNot Nothing Then
                Show(_url & vbCrLf & vbCrLf & e.Error.Message)
            Else
                ' Each tag becomes a line break; runs of blank lines become one.
                Dim text = Regex.Replace(Regex.Replace(e.Result, "<[^>]*>", vbCrLf), "(\s*\r\n)+", vbCrLf)
                Show(WebUtility.HtmlDecode(text).Trim())
            End If
            CType(sender, WebClient).Dispose()
        End Sub

        Private Sub Show(text As String)
            Dim c = Control
            If c Is Nothing OrElse c.IsDisposed Then Return
            If c.InvokeRequired Then
                c.BeginInvoke(New Action(Sub() c.Text = text))
            Else
                c.Text = text
            End If
        End Sub
    End Class

End Namespace

Namespace EO.WinForm

    Public Class WebControl
        Inherits TextBox

        Private _webView As EO.WebBrowser.WebView

        Public Sub New()
            Multiline = True
            [ReadOnly] = True
            ScrollBars = ScrollBars.Vertical
            BackColor = SystemColors.Window
        End Sub

        Public Property WebView As EO.WebBrowser.WebView
            Get
                Return _webView
            End Get
            Set(value As EO.WebBrowser.WebView)
                _webView = value
                If value IsNot Nothing Then value.Control = Me
            End Set
        End Property
    End Class

End Namespace

Namespace EO.Base

    Public Class Runtime
        Public Shared Property EnableEOWP As Boolean
    End Class

End Namespace
