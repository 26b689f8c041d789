Namespace Pelteren.Common.CloudStorage

    ''' <summary>
    ''' Stores and fetches a user's password in remote storage keyed by email; the second store
    ''' method returns an object result.
    ''' </summary>
    Public Interface IPasswordStorage
        Sub StoreUserPasswordToCloud(userEmail As String, password As String)
        Function GetUserPasswordFromCloud(userEmail As String) As String
        Function StoreUserPasswordToCloudNew(userEmail As String, password As String) As Object
    End Interface

End Namespace
