Namespace Pelteren.Common.CloudStorage

    ''' <summary>
    ''' Keeps a QuoteMedia user's password with the vendor's service at PelterenHost, under the
    ''' user's encoded e-mail.
    ''' </summary>
    Public Class QuoteMediaPasswordStorage
        Implements IPasswordStorage

        Private ReadOnly _options As IApplicationOptions

        Public Sub New(options As IApplicationOptions)
            _options = options
        End Sub

        ''' <summary>
        ''' Builds the one address shared by store and fetch: the e-mail goes through
        ''' Compression.Compress, so it becomes a URL-safe path segment. PelterenHost is joined to
        ''' it directly, so the host needs its trailing slash.
        ''' </summary>
        Private Function GetUrl(userEmail As String) As String
            Return $"{_options.PelterenHost}quotemedia_password/{Compression.Compress(userEmail)}?u={_options.PelterenEncryptedUsername}"
        End Function

        ''' <summary>
        ''' Delegates to StoreUserPasswordToCloudNew and drops the answer it returns.
        ''' </summary>
        Public Sub StoreUserPasswordToCloud(userEmail As String, password As String) Implements IPasswordStorage.StoreUserPasswordToCloud
            StoreUserPasswordToCloudNew(userEmail, password)
        End Sub

        Public Function GetUserPasswordFromCloud(userEmail As String) As String Implements IPasswordStorage.GetUserPasswordFromCloud
            ' GetShortString gives up after five seconds, and the body it reads is returned as the
            ' password text.
            Return WebRequestHelper.GetShortString(GetUrl(userEmail))
        End Function

        Public Function StoreUserPasswordToCloudNew(userEmail As String, password As String) As Object Implements IPasswordStorage.StoreUserPasswordToCloudNew
            ' Posts the JSON {"password": ...} to the same address that the fetch reads, and
            ' parses the answer as an untyped Object.
            Return WebRequestHelper.PostAndGetValue(Of Object)(GetUrl(userEmail), New With {.password = password})
        End Function

    End Class

End Namespace
