' Answers "HELP" locally with a one-column "Method" table listing every DataSeller function name
' in name order; no web call is made, and arguments are ignored because WithArgument does nothing.
Imports System.Data

''' <summary>
''' Special request to get help
''' </summary>
Public Class QuoteMediaHelpRequest
    Implements IDataSellerRequest

    Private _dataSeller As DataSeller

    Public Sub New(ByRef dataSeller As DataSeller)

        _dataSeller = dataSeller

    End Sub

    Public Sub WithArgument(argumentName As String, value As String) Implements IDataSellerRequest.WithArgument

    End Sub

    Public Function GetData() As DataTable Implements IDataSellerRequest.GetData

        Dim result = New DataTable()
        result.Columns.Add("Method", GetType(String))

        For Each dataSellerFunction In _dataSeller.Functions.OrderBy(Function(x) x.Name).ToList
            Dim row = result.NewRow()
            row("Method") = dataSellerFunction.Name
            result.Rows.Add(row)
        Next

        Return result

    End Function

End Class
