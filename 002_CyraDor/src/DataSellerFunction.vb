''' <summary>
''' Holds a name with its node names and optional attribute names, storing an empty attribute array
''' when none are given or Nothing is passed.
''' </summary>
Public Class DataSellerFunction
    Public Property Name As String
    Public Property RelevantNodes As String()
    Public Property RelevantAttributes As String()
    Public Sub New(name As String, relevantNodes() As String, Optional relevantAttributes() As String = Nothing)
        Me.Name = name
        Me.RelevantNodes = relevantNodes
        Me.RelevantAttributes = If(relevantAttributes, New String() {})
    End Sub
End Class
