' Stands in for EO.WebBrowser and EO.Base (Essential Objects): the two calls AddinModule makes at startup.
Namespace EO.WebBrowser

    Public Class Runtime
        ''' <summary>Accepted and ignored.</summary>
        Public Shared Sub AddLicense(licenseKey As String)
        End Sub
    End Class

End Namespace

Namespace EO.Base

    Public Class Runtime
        Public Shared Property EnableEOWP As Boolean
    End Class

End Namespace
