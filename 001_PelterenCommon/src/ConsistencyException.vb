''' <summary>
''' An inconsistency found by an IConsistencyCheck.
''' </summary>
Public Class ConsistencyException : Inherits System.Exception
    Public Sub New(message As String)
        MyBase.New(message)
    End Sub
End Class
