' Stands in for the vendor's web services, under /pelteren/:
' - GET staticappsettings/: the static settings FileApplicationOptions fetches, "{database connection}+{PelterenHost}",
'   from Data/staticappsettings.txt with "{host}" made this program's address (so PelterenHost points back here).
' - GET and POST quotemedia_password/{encoded e-mail}: the password storage QuoteMediaPasswordStorage calls. A
'   POSTed {"password": ...} is kept in memory (answer: true); a GET gives it back as text, empty if none.
' Another vendor call is one more Case.
Imports System.Web.Script.Serialization

Module Vendor

    Private ReadOnly Passwords As New Concurrent.ConcurrentDictionary(Of String, String)

    Public Function Answer(request As HttpListenerRequest, segments As String()) As String
        Select Case If(segments.FirstOrDefault(), "")
            Case "staticappsettings"
                Return File.ReadAllText(Path.Combine(DataFolder, "staticappsettings.txt")).Trim().Replace("{host}", $"http://{request.Url.Authority}/")
            Case "quotemedia_password"
                If request.HttpMethod <> "POST" Then
                    Dim password As String = Nothing
                    Return If(Passwords.TryGetValue(segments(1), password), password, "")
                End If
                Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
                    Passwords(segments(1)) = New JavaScriptSerializer().Deserialize(Of Dictionary(Of String, Object))(reader.ReadToEnd())("password")
                End Using
                Return "true"
        End Select
        Throw New StatusException(404, "No such service.")
    End Function

End Module
