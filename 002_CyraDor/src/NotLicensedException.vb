''' <summary>
''' Raised when a request needs a licence that the user does not hold.
''' </summary>
Public Class NotLicensedException : Inherits System.Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
