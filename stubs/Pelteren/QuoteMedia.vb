' Stands in for the QuoteMedia API, under /quotemedia/ (so the options file's QuoteMediaHost is
' http://127.0.0.1:{port}/quotemedia/), from the data files in Data/quotemedia/:
' - POST auth/p/authenticate/v0/ with {"wmId", "username", "password"}: code 0 and a new sid for a user and
'   password in users.csv (columns user,password), code 1 otherwise. Sids live in memory until the program ends.
' - GET auth/v0/session/{webmasterId}?sid=: 200 for a live sid, 401 otherwise.
' - GET data/{method}.xml?sid=&symbol= (or symbols=, comma-separated)&page=: a refused sid, or a method with no
'   {method}.xml, answers <results><error><faultstring>. {method}.xml holds under its root one <results> per
'   symbol (attribute symbol) and page (attribute page, default 1); the answer is <results> with the chosen
'   ones' attributes but those two (e.g. pagenumber, nextpage) and their elements; a symbol not there adds none.
'   Other arguments are not read.
' - cache/stream/v1/...: the market-data stream (QuoteMediaStream.vb).
Imports System.Web.Script.Serialization

Module QuoteMedia

    Private ReadOnly Folder As String = Path.Combine(DataFolder, "quotemedia")
    Friend ReadOnly Sessions As New Concurrent.ConcurrentDictionary(Of String, String)

    Public Function Answer(request As HttpListenerRequest, segments As String()) As String
        Dim address = String.Join("/", segments)
        If request.HttpMethod = "POST" AndAlso address = "auth/p/authenticate/v0" Then Return Authenticate(request)
        If address.StartsWith("auth/v0/session/") Then
            If Sessions.ContainsKey(If(request.QueryString("sid"), "")) Then Return "{""status"":""valid""}"
            Throw New StatusException(401, "Session is not valid.")
        End If
        If segments.Length = 2 AndAlso segments(0) = "data" Then Return Data(segments(1), request.QueryString)
        If segments.Length = 4 AndAlso address.StartsWith("cache/stream/v1/") Then Return QuoteMediaStream.Answer(request, segments(3))
        Throw New StatusException(404, "No such call.")
    End Function

    Private Function Authenticate(request As HttpListenerRequest) As String
        Dim json As New JavaScriptSerializer()
        Dim body As Dictionary(Of String, Object)
        Using reader As New StreamReader(request.InputStream, Encoding.UTF8)
            body = json.Deserialize(Of Dictionary(Of String, Object))(reader.ReadToEnd())
        End Using
        Dim user As Object = Nothing, password As Object = Nothing
        body.TryGetValue("username", user)
        body.TryGetValue("password", password)
        Dim known = File.ReadAllLines(Path.Combine(Folder, "users.csv")).Skip(1).Select(Function(l) l.Split(","c)).
            Any(Function(c) c(0) = CStr(user) AndAlso c(1) = CStr(password))
        If Not known Then
            Return json.Serialize(New Dictionary(Of String, Object) From {{"@c", ".AuthenticationResponse"}, {"code", New Dictionary(Of String, Object) From {{"value", 1}, {"name", "INVALID_CREDENTIALS"}}}})
        End If
        Dim sid = Guid.NewGuid().ToString("N")
        Sessions(sid) = CStr(user)
        Return json.Serialize(New Dictionary(Of String, Object) From {{"@c", ".AuthenticationResponse"}, {"code", New Dictionary(Of String, Object) From {{"value", 0}, {"name", "OK"}}}, {"sid", sid}, {"status", "ok"}})
    End Function

    Private Function Data(file As String, query As Specialized.NameValueCollection) As String
        If Not Sessions.ContainsKey(If(query("sid"), "")) Then Return Fault("Invalid session id.")
        Dim source = Directory.GetFiles(Folder, "*.xml").FirstOrDefault(Function(f) Path.GetFileName(f) = file)
        If source Is Nothing Then Return Fault($"Method {Path.GetFileNameWithoutExtension(file)} is not available.")
        Dim symbols = If(If(query("symbols"), query("symbol")), "").Split(","c).Select(Function(s) s.Trim()).ToList()
        Dim page = If(query("page"), "1")
        Dim answer As New XElement("results")
        For Each results In XDocument.Load(source).Root.Elements("results")
            If symbols.Contains(results.@symbol, StringComparer.OrdinalIgnoreCase) AndAlso If(results.@page, "1") = page Then
                answer.Add(results.Attributes().Where(Function(a) a.Name <> "symbol" AndAlso a.Name <> "page"))
                answer.Add(results.Elements())
            End If
        Next
        Return answer.ToString()
    End Function

    Private Function Fault(message As String) As String
        Return New XElement("results", New XElement("error", New XElement("faultstring", message))).ToString()
    End Function

End Module
