' Turns the text read from a StreamReader into a DataTable.
Imports System.Data

Public Interface ISerializer
    Function Deserialize(ByVal oStreamReader As System.IO.StreamReader) As DataTable
End Interface
