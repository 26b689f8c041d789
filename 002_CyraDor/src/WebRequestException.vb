' Exception carrying an HTTP status code alongside its message, both set in the constructor.
Imports System.Net

Public Class WebRequestException : Inherits System.Exception
    Public Sub New(status As HttpStatusCode, message As String)
        MyBase.New(message)

        Me.Status = status
    End Sub

    Public Property Status As HttpStatusCode
End Class
