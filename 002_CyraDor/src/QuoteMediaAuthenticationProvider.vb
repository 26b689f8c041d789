' Obtains and caches QuoteMedia session ids (sids). User, password and authentication URL can be
' set through the chaining With* methods, and any left unset fall back to the application options
' on each call. GetSid returns a cached sid while its ExpiredAt lies in the future; otherwise it
' logs in again through ForceAuthenticate, which posts JSON credentials and stores the new sid.
' The cache is Shared, so every provider instance with the same URL and user uses one sid.
Imports System.Net
Imports System.Security.Authentication
Imports Newtonsoft.Json
Imports Pelteren
Imports Pelteren.Common
Imports RestSharp

''' <summary>
''' QuoteMedia authentication provider.
''' </summary>
Public Class QuoteMediaAuthenticationProvider
    Implements IAuthenticationProvider

    Private _user As String
    Private _password As String
    Private _authUrl As String

    ''' <summary>
    ''' Timeout in milliseconds (two minutes), used for both the login POST and the session check.
    ''' </summary>
    Private Const timeout As Integer = 120000

    Private ReadOnly _applicationOptions As IApplicationOptions

    ''' <summary>
    ''' Keyed by GetKey as "authUrl_user". The password is not part of the key, so changing only the
    ''' password reuses the cached sid until it expires.
    ''' </summary>
    Private Shared sidCache As New Dictionary(Of String, UserSessionInfo)

    ''' <summary>
    ''' Creates new QuoteMedia authentication provider with provided settings.
    ''' </summary>
    ''' <param name="applicationOptions"></param>
    Public Sub New(applicationOptions As IApplicationOptions)

        _applicationOptions = applicationOptions

    End Sub

    ''' <summary>
    ''' Gets sid.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetSid() As String Implements IAuthenticationProvider.GetSid

        Dim key = GetKey(If(_authUrl, _applicationOptions.QuoteMediaAuthenticationUrl),
                         If(_user, _applicationOptions.QuoteMediaUser))

        If sidCache.ContainsKey(key) AndAlso sidCache(key).ExpiredAt > DateTime.Now Then
            Return sidCache(key).Sid
        End If

        Return ForceAuthenticate()

    End Function

    Public Function WithAuthenticationUrl(url As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithAuthenticationUrl

        _authUrl = url
        Return Me

    End Function

    Public Function WithUser(user As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithUser

        _user = user
        Return Me

    End Function

    Public Function WithPassword(password As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithPassword

        _password = password
        Return Me

    End Function

    Public Function ForceAuthenticate() As String Implements IAuthenticationProvider.ForceAuthenticate

        Return ForceAuthenticate(_applicationOptions.QuoteMediaWebMasterId,
                                 If(_user, _applicationOptions.QuoteMediaUser),
                                 If(_password, _applicationOptions.QuoteMediaPassword),
                                 If(_authUrl, _applicationOptions.QuoteMediaAuthenticationUrl))

    End Function

    Public Function IsSessionValid(Optional sid As String = Nothing) As Boolean Implements IAuthenticationProvider.IsSessionValid

        Try
            Dim sessionSid = If(sid, GetSid())
            Dim webMasterId = _applicationOptions.QuoteMediaWebMasterId
            ' Any failure, including a malformed URL or a network error, reports False rather than
            ' throwing. With no sid given it calls GetSid, which may itself log in. The base must
            ' end with "/": ".../auth/p/authenticate/v0/" resolves to ".../auth/v0/session/{id}",
            ' but without the slash the three "../" climb one level higher.
            Dim authUri As New Uri(If(_authUrl, _applicationOptions.QuoteMediaAuthenticationUrl))
            ' Relative to .../auth/p/authenticate/v0/, so the configured scheme, port and base path are kept.
            Dim sessionUrl = New Uri(authUri, $"../../../v0/session/{webMasterId}?sid={sessionSid}").ToString()
            Dim client As New RestSharp.RestClient()
            Dim request As New RestRequest(sessionUrl, Method.GET) With {.Timeout = timeout}
            Dim response As IRestResponse = client.Execute(request)
            Return response.StatusCode = HttpStatusCode.OK
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Function ForceAuthenticate(wmId As String, userName As String, password As String, authUrl As String) As String

        Dim key = GetKey(authUrl, userName)

        Try

            Dim requestModel As New AuthenticationModel With {
                    .WmId = wmId,
                    .UserName = userName,
                    .Password = password
                }
            Dim requestJson = JsonConvert.SerializeObject(requestModel)
            Dim client As New RestSharp.RestClient()
            Dim request As New RestRequest(authUrl, Method.POST)
            request.Timeout = timeout
            request.AddParameter("application/json", requestJson, ParameterType.RequestBody)
            Dim response As IRestResponse = client.Execute(request)
            Dim responseCode As HttpStatusCode = response.StatusCode

            If responseCode = HttpStatusCode.OK Then
                Dim res = JsonConvert.DeserializeObject(Of AuthenticationResponseModel)(response.Content)
                ' The login is rejected when the body cannot be read as a response, has no Code,
                ' has a non-zero Code or has an empty Sid. The catch below swallows that
                ' AuthenticationException, so the caller just gets Nothing.
                If Not (res?.Code IsNot Nothing AndAlso res.Code.Value = 0) OrElse String.IsNullOrEmpty(res.Sid) Then
                    Throw New AuthenticationException($"Cannot authenticate to QuoteMedia - {response.Content}")
                End If
                Dim sid = res.Sid

                ' Add or update sid in cache
                If sidCache.ContainsKey(key) Then
                    sidCache(key) = New UserSessionInfo(sid)
                Else
                    sidCache.Add(key, New UserSessionInfo(sid))
                End If

                Return sid
            End If
        Catch ex As Exception
            ' Any failure is logged and drops the cached entry for this URL and user, so the next
            ' GetSid retries the login. A non-OK status does not throw, returns Nothing and leaves
            ' the cache as it was.
            Logging.LogMessageToFile(ex, Nothing)
            ' we don't want to keep the expired or failing sids in the cache
            If sidCache.ContainsKey(key) Then
                sidCache.Remove(key)
            End If
        End Try

        Return vbNullString
    End Function

    Private Function GetKey(authUrl As String, userName As String) As String

        Return $"{authUrl}_{userName}"

    End Function

End Class
