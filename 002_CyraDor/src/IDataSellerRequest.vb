' Request contract: named string arguments are added, then GetData returns a DataTable.
Imports System.Data

Public Interface IDataSellerRequest

    Function GetData() As DataTable

    Sub WithArgument(argumentName As String, value As String)
End Interface
