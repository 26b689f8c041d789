''' <summary>
''' Shows the page at the given address in a web control.
''' </summary>
Public Class XtraFormQueryBuilder
    Inherits DevExpress.XtraEditors.XtraForm

    Friend WithEvents WebControl1 As New EO.WinForm.WebControl
    Friend WithEvents WebView1 As New EO.WebBrowser.WebView

    ''' <summary>
    ''' isModal is kept for the callers; the window is shown however the caller shows it.
    ''' </summary>
    Public Sub New(url As String, isModal As Boolean)
        Name = "XtraFormQueryBuilder"
        Text = "CyraDor - " & url
        ClientSize = New Size(800, 500)
        StartPosition = FormStartPosition.CenterScreen

        WebControl1.Name = "WebControl1"
        WebControl1.Dock = DockStyle.Fill
        WebControl1.WebView = WebView1
        Controls.Add(WebControl1)
        WebView1.Url = url
    End Sub

End Class
