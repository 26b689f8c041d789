' Wraps another IAuthenticationProvider and passes every call through, adding one retry to GetSid.
' When the wrapped provider throws AuthenticationException, a password is fetched from cloud
' storage for the current user and the login is tried once more. The With* methods return this
' wrapper rather than the wrapped provider's result, so a fluent chain keeps the decoration. If
' WithUser was called, the fetched password is handed only to the wrapped provider. Otherwise it
' is saved, with the user, as the QuoteMedia credentials in the application options.
Imports System.Security.Authentication
Imports Pelteren.Common

Public Class QuoteMediaAuthenticationProviderPasswordAutoRestoreDecorator
    Implements IAuthenticationProvider

    Private ReadOnly _originalProvider As IAuthenticationProvider
    Private ReadOnly _applicationOptions As IApplicationOptions
    Private ReadOnly _passwordStorage As Global.Pelteren.Common.Pelteren.Common.CloudStorage.IPasswordStorage
    ''' <summary>
    ''' Set only by WithUser. RestoreCredentialsFromCloud uses it to tell an explicit user from the
    ''' fallback to the options' PelterenUsername.
    ''' </summary>
    Private _user As String

    Public Sub New(originalProvider As IAuthenticationProvider,
                   applicationOptions As IApplicationOptions,
                   passwordStorage As Global.Pelteren.Common.Pelteren.Common.CloudStorage.IPasswordStorage)

        _originalProvider = originalProvider
        _applicationOptions = applicationOptions
        _passwordStorage = passwordStorage
    End Sub

    Public Function WithAuthenticationUrl(url As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithAuthenticationUrl
        _originalProvider.WithAuthenticationUrl(url)
        Return Me
    End Function

    Public Function WithUser(user As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithUser
        _user = user
        _originalProvider.WithUser(user)
        Return Me
    End Function

    Public Function WithPassword(password As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithPassword
        _originalProvider.WithPassword(password)
        Return Me
    End Function

    Public Function GetSid() As String Implements IAuthenticationProvider.GetSid
        'Try default login.
        'Try login using username and password stored in cloud.

        Try
            Return _originalProvider.GetSid()
        Catch ex As AuthenticationException
            'Try login using username and password stored in cloud.
            RestoreCredentialsFromCloud()

            ' This second attempt is not guarded. A further AuthenticationException, or any
            ' exception thrown while restoring, reaches the caller.
            Return _originalProvider.GetSid()
        End Try

    End Function

    Public Function ForceAuthenticate() As String Implements IAuthenticationProvider.ForceAuthenticate
        Return _originalProvider.ForceAuthenticate()
    End Function

    Public Function IsSessionValid(Optional sid As String = Nothing) As Boolean Implements IAuthenticationProvider.IsSessionValid
        Return _originalProvider.IsSessionValid(sid)
    End Function

    Private Sub RestoreCredentialsFromCloud()
        ' Falls back to PelterenUsername from the options when WithUser was never called.
        Dim user = If(_user, _applicationOptions.PelterenUsername)
        Dim password = _passwordStorage.GetUserPasswordFromCloud(user)

        ' In this branch the password goes only to the options, not to the wrapped provider. An
        ' empty cloud result leaves the options unchanged and skips the save.
        If (String.IsNullOrEmpty(_user)) Then
            'Save user and credentials in application options
            If (Not String.IsNullOrEmpty(password)) Then
                _applicationOptions.QuoteMediaUser = user
                _applicationOptions.QuoteMediaPassword = password
                _applicationOptions.Save(Nothing)
            End If
        Else
            '_user param passed via WithUser. we should only authenticate with this user
            _originalProvider.WithPassword(password)
        End If
    End Sub
End Class
