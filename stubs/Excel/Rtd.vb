' Stand-in for Excel's RTD interfaces (Microsoft.Office.Interop.Excel.IRtdServer, IRTDUpdateEvent) and for the
' part of Excel that runs RTD servers: here a server is the loaded class whose ProgId fits (there is no COM).
Namespace Microsoft.Office.Interop.Excel

    Public Interface IRtdServer
        Function ServerStart(CallbackObject As IRTDUpdateEvent) As Integer
        Function ConnectData(TopicID As Integer, ByRef Strings As Array, ByRef GetNewValues As Boolean) As Object
        Function RefreshData(ByRef TopicCount As Integer) As Array
        Sub DisconnectData(TopicID As Integer)
        Function Heartbeat() As Integer
        Sub ServerTerminate()
    End Interface

    Public Interface IRTDUpdateEvent
        Sub UpdateNotify()
        Property HeartbeatInterval As Integer
        Sub Disconnect()
    End Interface

    Friend Class RtdHost
        Implements IRTDUpdateEvent

        Private Class Topic
            Friend Server As IRtdServer
            Friend Value As Object
            Friend ReadOnly Cells As New HashSet(Of CellData)
        End Class

        Private ReadOnly _servers As New Dictionary(Of String, IRtdServer)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _topicIds As New Dictionary(Of String, Integer)
        Private ReadOnly _topics As New Dictionary(Of Integer, Topic)
        Private ReadOnly _stale As New List(Of CellData)
        Private _lastId As Integer
        Private _context As System.Threading.SynchronizationContext
        Private _posted As Integer

        ' The first call for a topic gives ConnectData's value; later calls ask the server for what changed.
        Friend Function GetValue(progId As String, strings As String()) As Object
            SyncLock Me
                If _context Is Nothing Then _context = System.Threading.SynchronizationContext.Current
                Dim server = GetServer(progId)
                Dim key = progId.ToLowerInvariant() & ControlChars.NullChar & String.Join(ControlChars.NullChar, strings)
                Dim id As Integer
                ' Excel itself calls RefreshData only after a server's UpdateNotify. Here each
                ' repeated RTD call for a known topic calls it at once, and the value returned is
                ' this topic's value after that refresh.
                If Not _topicIds.TryGetValue(key, id) Then
                    _lastId += 1
                    id = _lastId
                    Dim topicStrings As Array = strings.Cast(Of Object).ToArray()
                    Dim getNewValues As Boolean = True
                    ' Topics stay connected until Restart: nothing here calls DisconnectData,
                    ' which Excel calls once no formula uses a topic.
                    _topics(id) = New Topic With {.Server = server, .Value = server.ConnectData(id, topicStrings, getNewValues)}
                    _topicIds(key) = id
                Else
                    ' Other topics that changed meanwhile get their cells recalculated as after UpdateNotify.
                    For Each topic In Refresh(server).Where(Function(t) t IsNot _topics(id))
                        _stale.AddRange(topic.Cells)
                        topic.Cells.Clear()
                    Next
                    If _stale.Count > 0 Then UpdateNotify()
                End If
                Dim caller = Application.Caller
                If caller IsNot Nothing Then _topics(id).Cells.Add(caller.Sheet.GetCell(caller.Row1, caller.Col1, True))
                Return _topics(id).Value
            End SyncLock
        End Function

        ' Takes the server's changed values (row 0 topic ids, row 1 values); gives the topics that changed.
        Private Function Refresh(server As IRtdServer) As List(Of Topic)
            Dim changed As New List(Of Topic)
            Dim count As Integer = 0
            Dim data = server.RefreshData(count)
            If data Is Nothing OrElse data.Rank <> 2 Then Return changed
            For j = data.GetLowerBound(1) To data.GetUpperBound(1)
                Dim topic As Topic = Nothing
                If _topics.TryGetValue(CInt(data.GetValue(data.GetLowerBound(0), j)), topic) AndAlso topic.Server Is server Then
                    topic.Value = data.GetValue(data.GetLowerBound(0) + 1, j)
                    changed.Add(topic)
                End If
            Next
            Return changed
        End Function

        Private Function GetServer(progId As String) As IRtdServer
            Dim server As IRtdServer = Nothing
            If _servers.TryGetValue(progId, server) Then Return server
            For Each asm In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As Type()
                Try
                    types = asm.GetTypes()
                Catch ex As System.Reflection.ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                Catch ex As Exception
                    Continue For
                End Try
                Dim found = types.FirstOrDefault(Function(t) Not t.IsAbstract AndAlso GetType(IRtdServer).IsAssignableFrom(t) AndAlso
                    t.GetCustomAttributes(GetType(ProgIdAttribute), False).Cast(Of ProgIdAttribute)().Any(Function(a) String.Equals(a.Value, progId, StringComparison.OrdinalIgnoreCase)))
                If found IsNot Nothing Then
                    server = DirectCast(Activator.CreateInstance(found), IRtdServer)
                    server.ServerStart(Me)
                    _servers(progId) = server
                    Return server
                End If
            Next
            Throw New COMException("Invalid class string", &H800401F3)
        End Function

        ' Application.RTD.RestartServers: every server is terminated; servers and topics start afresh.
        Friend Sub Restart()
            SyncLock Me
                For Each server In _servers.Values
                    Try
                        server.ServerTerminate()
                    Catch ex As Exception
                    End Try
                Next
                _servers.Clear()
                _topicIds.Clear()
                _topics.Clear()
                _stale.Clear()
            End SyncLock
        End Sub

        ' As Excel does: on the thread whose synchronization context (e.g. the host's message loop) made the first
        ' RTD call, every server's changed values are fetched and the cells that use those topics recalculated.
        ' Without such a context, new values come with the next recalculation.
        Public Sub UpdateNotify() Implements IRTDUpdateEvent.UpdateNotify
            Dim context = _context
            If context Is Nothing OrElse System.Threading.Interlocked.Exchange(_posted, 1) = 1 Then Return
            context.Post(Sub(state) RecalculateCells(), Nothing)
        End Sub

        Private Sub RecalculateCells()
            System.Threading.Interlocked.Exchange(_posted, 0)
            Dim cells As New List(Of CellData)
            SyncLock Me
                cells.AddRange(_stale)
                _stale.Clear()
                For Each server In _servers.Values.ToList()
                    For Each topic In Refresh(server)
                        cells.AddRange(topic.Cells)
                        topic.Cells.Clear()
                    Next
                Next
            End SyncLock
            Calc.Recalculate(cells.Distinct().Where(Function(c) c.Ast IsNot Nothing AndAlso c.Sheet.Book.App.BookList.Contains(c.Sheet.Book)).ToList())
        End Sub

        ''' <summary>
        ''' The interval is only stored: this host never calls a server's Heartbeat, which Excel
        ''' does at this interval.
        ''' </summary>
        Public Property HeartbeatInterval As Integer = 15000 Implements IRTDUpdateEvent.HeartbeatInterval

        Public Sub Disconnect() Implements IRTDUpdateEvent.Disconnect
        End Sub

    End Class

End Namespace
