''' <summary>
''' Opens an address in the system browser. Mono's Process.Start does not hand an address to
''' xdg-open, so under Mono xdg-open is called by name.
''' </summary>
Module Browser

    Public Sub OpenUrl(url As String)
        If Type.GetType("Mono.Runtime") Is Nothing Then
            Process.Start(url)
        Else
            Process.Start("xdg-open", url)
        End If
    End Sub

End Module
