Public Class UserSessionInfo
    Public Property Sid() As String
    Public Property ExpiredAt() As DateTime

    ''' <summary>
    ''' Json.NET needs this constructor to rebuild entries when reading the shared file.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' ExpiredAt is local time. GetSid treats an entry as expired once ExpiredAt &lt;=
    ''' DateTime.Now.
    ''' </summary>
    Public Sub New(sid As String)
        Me.Sid = sid

        'In the authentication service sid generated for 30 minute on server.
        'But it takes about 0.5 second to get response from this service.
        'So I believe it time on server and clients are different and there can be a conflict because of delay.
        'So it's better not to decrease expiration time
        Me.ExpiredAt = DateTime.Now.AddMinutes(DSQuoteMedia.ApiSIDExpireMinutes)
    End Sub

End Class
