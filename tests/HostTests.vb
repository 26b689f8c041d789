Public Class HostTests

    <Fact>
    Public Sub IsProcessRunningFindsTheHost()
        Dim name = Process.GetCurrentProcess().ProcessName
        Assert.Equal(True, Enter("A1", $"=IsProcessRunning(""{name}"")"))
        Assert.Equal(False, Enter("A2", "=IsProcessRunning(""nosuchprogram"")"))
    End Sub

End Class
