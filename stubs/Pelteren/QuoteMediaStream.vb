' Stands in for QuoteMedia's market-data stream (the RTD address {QuoteMediaHost}cache/stream/v1, reached through
' /quotemedia/), as plain HTTP requests that the QuoteMedia.Streamer client stand-in makes, each answered in text:
' - open?sid=: a new connection's id; a sid that QuoteMedia.vb did not issue: 401 "Invalid session id.".
' - subscribe?connection=&symbols=A,B: three lines, subscribed=..., rejected=..., invalid=... (comma-separated). A
'   symbol not in stream.csv is invalid; past the connection's limit of symbols, rejected.
' - unsubscribe?connection=&symbols=, close?connection=.
' - poll?connection=: waits until the connection's next tick is due, then answers stream.csv's header line and, for
'   each subscribed symbol, its next recorded tick (a symbol's rows in turn, then from the first again).
' An unknown connection: 404. Symbols are matched in any casing. From the data files in Data/quotemedia/: stream.csv
' (a recorded series of ticks: column symbol, then one column per message field, timestamp in Unix milliseconds) and
' streamsettings.txt (interval=milliseconds between ticks, limit=symbols per connection), both read at each request.
Module QuoteMediaStream

    Private ReadOnly Folder As String = Path.Combine(DataFolder, "quotemedia")
    Private ReadOnly Connections As New Concurrent.ConcurrentDictionary(Of String, Connection)

    Private Class Connection
        Public ReadOnly Symbols As New List(Of String)
        Public ReadOnly Positions As New Dictionary(Of String, Integer)
        Public NextTick As Date = Date.Now
    End Class

    Public Function Answer(request As HttpListenerRequest, command As String) As String
        If command = "open" Then
            If Not QuoteMedia.Sessions.ContainsKey(If(request.QueryString("sid"), "")) Then Throw New StatusException(401, "Invalid session id.")
            Dim id = Guid.NewGuid().ToString("N")
            Connections(id) = New Connection()
            Return id
        End If
        Dim connection As Connection = Nothing
        If Not Connections.TryGetValue(If(request.QueryString("connection"), ""), connection) Then Throw New StatusException(404, "No such connection.")
        Dim symbols = If(request.QueryString("symbols"), "").ToUpperInvariant().Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
        Dim ticks = File.ReadAllLines(Path.Combine(Folder, "stream.csv"))
        Dim settings = File.ReadAllLines(Path.Combine(Folder, "streamsettings.txt")).Select(Function(l) l.Split("="c)).ToDictionary(Function(p) p(0).Trim(), Function(p) CInt(p(1)))
        Dim rows = ticks.Skip(1).GroupBy(Function(l) l.Split(","c)(0).ToUpperInvariant()).ToDictionary(Function(g) g.Key, Function(g) g.ToArray())
        SyncLock connection
            Select Case command
                Case "subscribe"
                    Dim invalid = symbols.Where(Function(s) Not rows.ContainsKey(s)).ToList()
                    Dim rejected As New List(Of String)
                    For Each symbol In symbols.Except(invalid).Except(connection.Symbols)
                        If connection.Symbols.Count < settings("limit") Then connection.Symbols.Add(symbol) Else rejected.Add(symbol)
                    Next
                    Return "subscribed=" & String.Join(",", symbols.Intersect(connection.Symbols)) & vbLf & "rejected=" & String.Join(",", rejected) & vbLf & "invalid=" & String.Join(",", invalid)
                Case "unsubscribe"
                    connection.Symbols.RemoveAll(Function(s) symbols.Contains(s))
                    Return ""
                Case "close"
                    Connections.TryRemove(request.QueryString("connection"), connection)
                    Return ""
                Case "poll"
                    Dim wait = connection.NextTick - Date.Now
                    If wait > TimeSpan.Zero Then Threading.Thread.Sleep(wait)
                    connection.NextTick = Date.Now.AddMilliseconds(settings("interval"))
                    Dim lines As New List(Of String) From {ticks(0)}
                    For Each symbol In connection.Symbols
                        Dim position As Integer = 0
                        connection.Positions.TryGetValue(symbol, position)
                        lines.Add(rows(symbol)(position Mod rows(symbol).Length))
                        connection.Positions(symbol) = position + 1
                    Next
                    Return String.Join(vbLf, lines)
            End Select
        End SyncLock
        Throw New StatusException(404, "No such call.")
    End Function

End Module
