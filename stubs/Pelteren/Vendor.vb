' Stands in for the vendor's web services, under /pelteren/:
' - GET staticappsettings/: the static settings FileApplicationOptions fetches, "{database connection}+{PelterenHost}",
'   from Data/staticappsettings.txt with "{host}" made this program's address (so PelterenHost points back here).
' - GET and POST quotemedia_password/{encoded e-mail}: the password storage QuoteMediaPasswordStorage calls. A
'   POSTed {"password": ...} is kept in memory (answer: true); a GET gives it back as text, empty if none.
' - GET benzinga_returnkey/{encoded user}/{password}?u=: the Benzinga key of a user and password in
'   Data/benzinga/users.csv (columns user,password,key,calls), in four equal parts in reversed order, as
'   BenzingaNewsProvider's GetApiKey reads it (so a key's length is a multiple of 4); 401 "NA" otherwise.
' - GET benzinga_increment_counter/{encoded user}?u=: adds one to the user's calls in users.csv; answers the count.
'   The user is encoded as Pelteren.Common's Compression does it (GZip, then URL-safe Base64); u is not read.
' Another vendor call is one more Case.
Imports System.Web.Script.Serialization

Module Vendor

    Private ReadOnly Passwords As New Concurrent.ConcurrentDictionary(Of String, String)
    Private ReadOnly UsersFile As String = Path.Combine(DataFolder, "benzinga", "users.csv")
    Private ReadOnly UsersLock As New Object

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
            Case "benzinga_returnkey"
                Dim user = Decode(segments(1))
                Dim found = BenzingaUsers().FirstOrDefault(Function(c) c(0) = user AndAlso c(1) = segments(2))
                If found Is Nothing Then Throw New StatusException(401, "NA")
                Dim part = found(2).Length \ 4
                Return String.Concat(Enumerable.Range(0, 4).Reverse().Select(Function(i) found(2).Substring(i * part, part)))
            Case "benzinga_increment_counter"
                Dim user = Decode(segments(1))
                SyncLock UsersLock
                    Dim lines = File.ReadAllLines(UsersFile)
                    Dim row = Array.FindIndex(lines, Function(l) l.StartsWith(user & ","))
                    If row < 1 Then Throw New StatusException(404, "No such user.")
                    Dim cells = lines(row).Split(","c)
                    cells(3) = (CInt(cells(3)) + 1).ToString()
                    lines(row) = String.Join(",", cells)
                    File.WriteAllLines(UsersFile, lines)
                    Return cells(3)
                End SyncLock
        End Select
        Throw New StatusException(404, "No such service.")
    End Function

    ' The rows of Data/benzinga/users.csv: user, password, key, calls.
    Public Function BenzingaUsers() As List(Of String())
        SyncLock UsersLock
            Return File.ReadAllLines(UsersFile).Skip(1).Select(Function(l) l.Split(","c)).ToList()
        End SyncLock
    End Function

    Private Function Decode(text As String) As String
        Dim base64 = text.Replace("-"c, "+"c).Replace("_"c, "/"c)
        base64 = base64.PadRight(((base64.Length + 3) \ 4) * 4, "="c)
        Using reader As New StreamReader(New Compression.GZipStream(New MemoryStream(Convert.FromBase64String(base64)), Compression.CompressionMode.Decompress), Encoding.UTF8)
            Return reader.ReadToEnd()
        End Using
    End Function

End Module
