Public Class XtraFormAbout
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        Name = "XtraFormAbout"
        Text = "About"
    End Sub

End Class
