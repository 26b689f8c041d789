Public Class XtraFormQueryBuilder
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New(url As String, isModal As Boolean)
        Name = "XtraFormQueryBuilder"
        Text = url
    End Sub

End Class
