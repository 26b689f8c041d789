''' <summary>
''' Builds an IDataSellerRequest from a function name.
''' </summary>
Public Interface IRequestFactory
    Function CreateRequest(functionName As String) As IDataSellerRequest
End Interface
