' Stands in for Benzinga's news API (https://api.benzinga.com/api/v2/news, BenzingaNewsProvider's address), under
' /benzinga/api/v2/news (so BENZINGA_NEWS_URL is http://127.0.0.1:{port}/benzinga/api/v2/news), from
' Data/benzinga/news.json (the items as the API gives them, their symbols in stocks):
' - GET news?tickers=&dateFrom=&dateTo=&sort=&page=&pageSize=: a JSON array of the items naming one of the tickers
'   (comma-separated; none: all), created from dateFrom to dateTo (yyyy-MM-dd, in the item's own offset, both
'   included), newest first for sort=created:desc (else oldest first), page (from 0) of pageSize (default 15).
' - GET news/{id}: the item as a JSON object; 404 if none.
' Every call: a token that is no key in Data/benzinga/users.csv answers 401; the body is given for displayOutput=full only.
Imports System.Globalization
Imports System.Web.Script.Serialization

Module News

    Public Function Answer(request As HttpListenerRequest, segments As String()) As String
        Dim query = request.QueryString
        If Not Vendor.BenzingaUsers().Any(Function(c) c(2) = query("token")) Then Throw New StatusException(401, "Invalid token.")
        Dim json As New JavaScriptSerializer()
        Dim items = json.Deserialize(Of List(Of Dictionary(Of String, Object)))(File.ReadAllText(Path.Combine(DataFolder, "benzinga", "news.json")))
        If query("displayOutput") <> "full" Then items.ForEach(Sub(i) i.Remove("body"))
        Dim address = String.Join("/", segments)
        If address.StartsWith("api/v2/news/") Then
            Dim item = items.FirstOrDefault(Function(i) CStr(i("id")) = segments.Last())
            If item Is Nothing Then Throw New StatusException(404, "No such news item.")
            Return json.Serialize(item)
        End If
        If address <> "api/v2/news" Then Throw New StatusException(404, "No such call.")
        Dim tickers = If(query("tickers"), "").Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim from = If(query("dateFrom") Is Nothing, Date.MinValue, Date.ParseExact(query("dateFrom"), "yyyy-MM-dd", CultureInfo.InvariantCulture))
        Dim until = If(query("dateTo") Is Nothing, Date.MaxValue, Date.ParseExact(query("dateTo"), "yyyy-MM-dd", CultureInfo.InvariantCulture))
        Dim chosen As IEnumerable(Of Dictionary(Of String, Object)) = items.
            Where(Function(i) tickers.Length = 0 OrElse CType(i("stocks"), IEnumerable).Cast(Of Dictionary(Of String, Object)).Any(Function(s) tickers.Contains(CStr(s("name")), StringComparer.OrdinalIgnoreCase))).
            Where(Function(i) Created(i).Date >= from AndAlso Created(i).Date <= until).
            OrderBy(Function(i) Created(i))
        If query("sort") = "created:desc" Then chosen = chosen.Reverse()
        Dim size = CInt(If(query("pageSize"), "15")), page = CInt(If(query("page"), "0"))
        Return json.Serialize(chosen.Skip(page * size).Take(size).ToList())
    End Function

    ' The item's "created", e.g. "Mon, 04 Mar 2024 10:15:00 -0500".
    Private Function Created(item As Dictionary(Of String, Object)) As DateTimeOffset
        Return DateTimeOffset.Parse(CStr(item("created")), CultureInfo.InvariantCulture)
    End Function

End Module
