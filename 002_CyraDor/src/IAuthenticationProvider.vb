''' <summary>
''' Sets the URL, user and password fluently, each call returning the provider, then gets, forces or
''' validates a session id.
''' </summary>
Public Interface IAuthenticationProvider

    Function WithAuthenticationUrl(url As String) As IAuthenticationProvider

    Function WithUser(user As String) As IAuthenticationProvider

    Function WithPassword(password As String) As IAuthenticationProvider

    Function GetSid() As String

    Function ForceAuthenticate() As String

    Function IsSessionValid(Optional sid As String = Nothing) As Boolean

End Interface
