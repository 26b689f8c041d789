Public Class frm_cache_watch
    Inherits DevExpress.XtraEditors.XtraForm

    Public Sub New()
        Name = "frm_cache_watch"
        Text = "Cache"
    End Sub

End Class
