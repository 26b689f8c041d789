''' <summary>
''' An indicator for one symbol and interval that can be updated, compared for equality, and read at
''' a look-back offset that defaults to 0.
''' </summary>
Public Interface IIndicator
Inherits IEquatable(Of IIndicator)

    ReadOnly Property Symbol() As String

    ReadOnly Property Interval() As Integer

    ReadOnly Property IsActive() As Boolean

    Sub Update()

    Function GetValue(Optional lookBack As Integer = 0) As Object

End Interface
