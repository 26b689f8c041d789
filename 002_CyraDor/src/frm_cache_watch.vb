Imports DevExpress.XtraEditors

''' <summary>
''' Lists the add-in cache's keys and values; Refresh reads them again.
''' </summary>
Public Class frm_cache_watch
    Inherits XtraForm

    ''' <summary>
    ''' Details view with two columns gives one row per cache key, with the key on the left.
    ''' </summary>
    Friend WithEvents lstCache As New ListView
    Friend WithEvents btnRefresh As New SimpleButton

    Public Sub New()
        Name = "frm_cache_watch"
        Text = "Cache"
        ClientSize = New Size(600, 400)
        StartPosition = FormStartPosition.CenterScreen

        lstCache.Name = "lstCache"
        lstCache.Dock = DockStyle.Fill
        lstCache.View = View.Details
        lstCache.FullRowSelect = True
        lstCache.Columns.Add("Key", 250)
        lstCache.Columns.Add("Value", 330)

        btnRefresh.Name = "btnRefresh"
        btnRefresh.Dock = DockStyle.Bottom
        btnRefresh.Height = 30
        btnRefresh.Text = "Refresh"

        Controls.Add(lstCache)
        Controls.Add(btnRefresh)
        ' Filled once while the form is built; after that only the Refresh button reloads it.
        ShowCache()
    End Sub

    ''' <summary>
    ''' Clears the old rows first so that a refresh does not add the same keys twice, then fills the
    ''' list from the hashtable returned by ShowContents.
    ''' </summary>
    Private Sub ShowCache()
        lstCache.Items.Clear()
        Dim contents As Hashtable = publicvars.mycache.ShowContents()
        ' Every key must be a string or Cast throws; keys are sorted by the default string
        ' comparer, which follows the current culture.
        For Each key As String In contents.Keys.Cast(Of String).OrderBy(Function(k) k)
            ' The add-in's own entries hold their value in an ExtendedCacheItem.
            Dim value = contents(key)
            ' The late-bound Value call shows the wrapped value instead of the item's type name.
            If TypeOf value Is ExtendedCacheItem Then value = value.Value
            ' Convert.ToString turns a Nothing value into an empty cell rather than failing.
            lstCache.Items.Add(New ListViewItem(New String() {key, Convert.ToString(value)}))
        Next
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        ShowCache()
    End Sub

End Class
