Imports QuoteMedia.Streamer.Client
Imports QuoteMedia.Streamer.Message.Control
Imports System.Reflection

''' <summary>
''' Holds one streamer client, the requested symbols with their status, and the latest value per
''' symbol and field. After StartStream, the keep-alive timer reconnects, and the garbage collector
''' timer drops unrequested symbols and subscribes offline ones.
''' </summary>
Public Class QuoteMediaRtdClient
    Implements IRtdClient

    ''' <summary>
    ''' Holds the tick interval before the garbage collector threshold
    ''' </summary>
    Private Const RtdGarbageCollectorThreshold As Integer = 3

    ''' <summary>
    ''' The connection with QuoteMedia IDF real-time data service
    ''' </summary>
    Private RTDClient As MarketdataStream

    ''' <summary>
    ''' Holds the quote types to subscribe to
    ''' </summary>
    Private RTDTypes As QuoteMedia.Streamer.Message.Control.MarketdataType()
    Private ReadOnly GarbageCollectorTimer As System.Timers.Timer
    Private ReadOnly KeepAliveRtdTimer As System.Timers.Timer
    Private suppressStreaming As Boolean

    ''' <summary>
    ''' String dictionary containing the subscribed symbol. It is locked wherever it is used, since
    ''' callers and the timer threads change it.
    ''' </summary>
    Private ReadOnly RTDSymbols As Dictionary(Of String, SymbolInfo)

    ''' <summary>
    ''' Two dimensional dictionary containing the real-time data
    ''' Holds as the first key the symbol and the second key the metric value
    ''' </summary>
    Private ReadOnly RTDCache As Dictionary(Of String, Dictionary(Of String, Object))

    ''' <summary>
    ''' Locking instance
    ''' </summary>
    Private RTDConnectionLock As Object

    ''' <summary>
    ''' True if symbol subscriptions are actively refreshed
    ''' </summary>
    Private IsRefreshing As Boolean

    ''' <summary>
    ''' Indicates whether symbol subscriptions are actively refreshed
    ''' </summary>
    Public ReadOnly Property IsSymbolsRefreshing As Boolean Implements IRtdClient.IsSymbolsRefreshing
        Get
            Return Me.IsRefreshing
        End Get
    End Property


    Private ReadOnly authenticationProvider As IAuthenticationProvider

    Public Sub New(authenticationProvider As IAuthenticationProvider)
        Me.authenticationProvider = authenticationProvider
        Me.RTDSymbols = New Dictionary(Of String, SymbolInfo)
        Me.RTDCache = New Dictionary(Of String, Dictionary(Of String, Object))
        Me.RTDConnectionLock = New Object
        Me.GarbageCollectorTimer = New System.Timers.Timer(10000)
        AddHandler Me.GarbageCollectorTimer.Elapsed, AddressOf Me.GarbageCollectorTimerElapsed
        Me.KeepAliveRtdTimer = New System.Timers.Timer(5000)
        AddHandler Me.KeepAliveRtdTimer.Elapsed, AddressOf Me.KeepAliveRtdTimerElapsed
    End Sub

    Private RTDUrl As String

    ''' <summary>
    ''' Indicates whether the RTD client is stuck
    ''' </summary>
    Private stuckCounter As Integer

    ''' <summary>
    ''' Connects with QuoteMedia IDF real-time data service
    ''' </summary>
    Private Sub Connect()

        ' Stopping the keep alive timer if it runs
        Dim keepAliveTimerEnabled As Boolean = Me.KeepAliveRtdTimer.Enabled
        ' Paused so the keep-alive tick, which may call Disconnect or StartStream, does not act
        ' while connecting. It is restarted below only if it was running.
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Stop()
        End If

        Try

            ' Starting the synchronization
            SyncLock Me.RTDConnectionLock
                ' StopStream sets suppressStreaming and RefreshSymbols sets IsRefreshing. In both
                ' cases connecting is skipped.
                If Me.suppressStreaming OrElse Me.IsRefreshing Then
                    Return
                End If

                Dim clientConfiguration As StreamConfig
                Dim authConfiguration As AuthConfig

                ' The client is built once and reused until Disconnect disposes it and sets it to
                ' Nothing, so the host taken from RTDUrl stays fixed until then. RTDUrl must be
                ' set through WithUrl first, otherwise the Uri constructor throws and the
                ' exception is only logged.
                If Me.RTDClient Is Nothing Then

                    Dim uri As New Uri(Me.RTDUrl)
                    Dim host As String = uri.Host

                    authConfiguration = New AuthConfig()
                    authConfiguration.Host(host)
                    clientConfiguration = New StreamConfig()
                    clientConfiguration.Auth(authConfiguration).ConnectTimeoutMs(5000).ResponseTimeoutMs(5000)
                    Logging.LogMessageToFile(host)

                    ' Creating a new client instance with given authentication parameters
                    Me.RTDClient = StreamerAPI.Create(clientConfiguration)

                End If

                ' Opens only from the raw states 0, 4 and 5. In any other state the existing
                ' connection is left as is and only the subscriptions are refreshed.
                If Me.RTDClient.State = 0 OrElse Me.RTDClient.State = 5 OrElse Me.RTDClient.State = 4 Then


                    ' A new sid is fetched on every open.
                    Dim sid As String = authenticationProvider.GetSid()
                    Logging.LogMessageToFile(RTDUrl)
                    ' Handlers are assigned before Open so they are in place for callbacks raised
                    ' during opening.
                    Me.RTDClient.OnMessage = AddressOf Me.RTDHandleMessage
                    Me.RTDClient.OnError = AddressOf Me.RTDHandleError
                    Me.RTDClient.OnStateChange = AddressOf Me.RTDHandleStateChanged
                    Me.RTDClient.OnCtrlMessage = AddressOf Me.RTDHandleCtrlMessage

                    ' Opening the connection
                    Me.RTDClient.Open(Me.RTDUrl, New QuoteMedia.Streamer.Client.Auth.SidCredentials(sid))
                End If

                ' Runs on every Connect inside the lock, even when no open was needed.
                Me.RefreshSymbols()
            End SyncLock
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try

        ' Resuming the keep alive timer
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Start()
        End If
    End Sub

    Private Sub Disconnect()

        ' Stopping the keep alive timer if it runs
        Dim keepAliveTimerEnabled As Boolean = Me.KeepAliveRtdTimer.Enabled
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Stop()
        End If

        Try

            SyncLock Me.RTDConnectionLock

                If Not (Me.RTDClient Is Nothing) Then

                    ' Closing the connection if it is not already closed
                    If Not (Me.RTDClient.State = 3) AndAlso
                           Not (Me.RTDClient.State = 4) AndAlso
                           Not (Me.RTDClient.State = 5) Then

                        Me.RTDClient.Close()
                    End If

                    ' Disposing the RTD client
                    Me.RTDClient.Dispose()
                    Me.RTDClient = Nothing

                End If
            End SyncLock
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try

        ' Resuming the keep alive timer
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes all symbol subscriptions
    ''' </summary>
    Public Sub RefreshSymbols() Implements IRtdClient.RefreshSymbols

        ' Stopping the garbage collector timer if it runs
        Dim garbageTimerEnabled As Boolean = Me.GarbageCollectorTimer.Enabled
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Stop()
        End If

        Try
            ' While set, Connect returns at once and the garbage collector does not resubscribe
            ' offline symbols.
            Me.IsRefreshing = True

            ' Exit Try, so the garbage collector timer is resumed below.
            If (Me.RTDClient Is Nothing) Then
                Me.IsRefreshing = False
                Exit Try
            End If

            ' Request a subscription refresh
            Dim currentSymbols As String()
            SyncLock Me.RTDSymbols
                currentSymbols = Me.RTDSymbols.Select(Function(x) x.Key).ToArray()
            End SyncLock
            ' Keys are copied first because Clear empties RTDSymbols. Subscribe adds back only
            ' symbols the server reports, and it does nothing unless the client state is Open.
            Me.Clear()

            ' Resubscribe to the given symbols
            Me.Subscribe(currentSymbols)

            Me.IsRefreshing = False
        Catch ex As Exception

            SyncLock Me.RTDSymbols
                Dim ids As IEnumerable(Of String) = Me.RTDSymbols.Select(Function(x) String.Format("{0} - {1}", x.Key, x.Value))
                Logging.LogMessageToFile(ex, String.Format("RTDSymbols = '{0}'", String.Join(";", ids)))
            End SyncLock

            Me.IsRefreshing = False
        End Try

        ' Resuming the garbage collector timer
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Start()
        End If
    End Sub


    ''' <summary>
    ''' Subscribes to the given symbols
    ''' </summary>
    ''' <param name="symbols">One or more symbols to subscribe to</param>
    Public Sub Subscribe(ParamArray symbols As String()) Implements IRtdClient.Subscribe
        If Me.suppressStreaming Then
            Return
        End If

        ' Returns without error when suppressed or not Open. Queued symbols stay Offline, and the
        ' garbage collector retries them.
        If Me.RTDClient Is Nothing OrElse Not (Me.RTDClient.State = State.Open) Then
            Return
        End If

        ' Stopping the garbage collector timer if it runs
        Dim garbageTimerEnabled As Boolean = Me.GarbageCollectorTimer.Enabled
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Stop()
        End If

        ' Stopping the keep alive timer if it runs
        Dim keepAliveTimerEnabled As Boolean = Me.KeepAliveRtdTimer.Enabled
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Stop()
        End If

        Try
            ' Exit Try here and below, so the timers are resumed after the Try.
            If Me.RTDClient Is Nothing Then
                Exit Try
            End If

            Dim gatheredSymbols As List(Of String) = New List(Of String)

            ' Gathering symbols to subscribe to
            SyncLock Me.RTDSymbols
                For Each symbol As String In symbols

                    ' Transform to upper case letters
                    Dim upperSymbol As String = symbol.ToUpper()

                    ' Filter not subscribed symbols
                    If Not (Me.RTDSymbols.ContainsKey(upperSymbol)) OrElse Me.RTDSymbols(upperSymbol).Status = SymbolStatus.Offline Then
                        ' Only new or Offline symbols are sent. Online, Rejected and Invalid ones are
                        ' not requested again.
                        gatheredSymbols.Add(upperSymbol)
                    End If
                Next
            End SyncLock

            ' Checking whether there are symbols to subscribe to
            If Not (gatheredSymbols.Any()) Then
                Exit Try
            End If

            ' Subscribing to the not yet subscribed symbols
            Dim response As QuoteMedia.Streamer.Message.Control.SubscribeResponse = Me.RTDClient.Subscribe(gatheredSymbols.ToArray(), Me.RTDTypes)
            ' Any code other than 200 goes to the Catch below, so no status changes and the error
            ' is only logged.
            If Not (response.Code = 200) Then
                Throw New Exception(response.Reason)
            End If

            ' Adding subscribed symbols to the in memory reference
            For Each symbol As QuoteMedia.Streamer.Message.Control.StreamEntitlement In response.Subscribed
                Me.SetSymbolStatus(symbol.Symbol, SymbolStatus.Online)
            Next

            ' Filtering the rejected symbols
            For Each symbol As String In response.RejectedSymbols
                Me.SetSymbolStatus(symbol, SymbolStatus.Rejected)
            Next

            ' Filtering the invalid symbols
            For Each symbol As String In response.InvalidSymbols
                Me.SetSymbolStatus(symbol, SymbolStatus.Invalid)

            Next
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try

        ' Resuming the keep alive timer
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Start()
        End If

        ' Resuming the garbage collector timer
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Adds unknown symbols as Offline without contacting the server, so the next garbage collector
    ''' pass subscribes them. Symbols already present are ignored.
    ''' </summary>
    Public Sub Queue(ParamArray symbols As String()) Implements IRtdClient.Queue
        SyncLock Me.RTDSymbols
            For Each symbol As String In symbols

                ' Transform to upper case letters
                Dim upperSymbol As String = symbol.ToUpper()

                ' Checking if symbol is already subscribed
                If Not (Me.RTDSymbols.ContainsKey(upperSymbol)) Then
                    Me.RTDSymbols.Add(upperSymbol, New SymbolInfo())
                End If
            Next
        End SyncLock
    End Sub

    Public Function IsQueued(symbol As String) As Boolean Implements IRtdClient.IsQueued
        Dim upperSymbol As String = symbol.ToUpper()
        SyncLock Me.RTDSymbols
            Return Me.RTDSymbols.ContainsKey(upperSymbol)
        End SyncLock
    End Function

    ''' <summary>
    ''' Counts a request for a known symbol so the garbage collector keeps it. An unknown symbol is
    ''' only queued, and its first request is not counted.
    ''' </summary>
    Public Sub SubmitRequest(symbol As String) Implements IRtdClient.SubmitRequest
        Dim upperSymbol As String = symbol.ToUpper()

        SyncLock Me.RTDSymbols
            If (Me.RTDSymbols.ContainsKey(upperSymbol)) Then
                Me.RTDSymbols(upperSymbol).SubmitUpdate()
            Else
                Me.Queue(symbol)
            End If
        End SyncLock
    End Sub


    ''' <summary>
    ''' Unsubscribes the given symbols
    ''' </summary>
    ''' <param name="symbols">One or more symbols to unsubscribe from</param>
    Public Sub Unsubscribe(ParamArray symbols As String()) Implements IRtdClient.Unsubscribe

        ' Stopping the garbage collector timer if it runs
        Dim garbageTimerEnabled As Boolean = Me.GarbageCollectorTimer.Enabled
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Stop()
        End If

        Try

            ' Unsubscribing
            If Not (Me.RTDClient Is Nothing) Then
                ' The server receives the symbols in the caller's casing, while the local keys are
                ' upper-cased below. If this call throws, no local entry is removed.
                Me.RTDClient.Unsubscribe(symbols, Me.RTDTypes)
            End If

            ' Removing the symbols
            SyncLock Me.RTDSymbols
                For Each symbol As String In symbols
                    Dim upperSymbol As String = symbol.ToUpper()

                    If Me.RTDSymbols.ContainsKey(upperSymbol) Then
                        ' Values in RTDCache are kept, so HasValue and GetValue still return the last
                        ' quote after removal.
                        Me.RTDSymbols.Remove(upperSymbol)
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try

        ' Resuming the garbage collector timer
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Unsubscribes all symbols
    ''' </summary>
    Public Sub Clear() Implements IRtdClient.Clear

        ' Stopping the garbage collector timer if it runs
        Dim garbageTimerEnabled As Boolean = Me.GarbageCollectorTimer.Enabled
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Stop()
        End If

        Try
            ' Works on a snapshot of the keys. With no symbols it leaves the Try before any server
            ' call. If Unsubscribe throws, RTDSymbols is left as it was.
            Dim snapshot As KeyValuePair(Of String, SymbolInfo)()
            SyncLock Me.RTDSymbols
                snapshot = Me.RTDSymbols.ToArray()
            End SyncLock
            Dim currentSymbols As String() = snapshot.Select(Function(x) x.Key).ToArray()

            If Not (currentSymbols.Any()) Then
                Exit Try
            End If

            ' Unsubscribing
            If Not (Me.RTDClient Is Nothing) Then
                Me.RTDClient.Unsubscribe(currentSymbols, Me.RTDTypes)
            End If

            SyncLock Me.RTDSymbols
                Me.RTDSymbols.Clear()
            End SyncLock
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try

        ' Resuming the garbage collector timer
        If garbageTimerEnabled Then
            Me.GarbageCollectorTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Gets the value for the given symbol and field
    ''' </summary>
    ''' <typeparam name="T">The type of property</typeparam>
    ''' <param name="symbol">The symbol</param>
    ''' <param name="field">The field</param>
    ''' <returns>The value</returns>
    Public Function GetValue(Of T)(symbol As String, field As String) As T Implements IRtdClient.GetValue
        Try
            Dim value As Object = Me.RTDCacheGet(symbol, field)

            ' A field whose name contains "percent" in any casing is scaled when numeric. A stored
            ' 2.5 is returned as 0.025.
            If field.ToLower().Contains("percent") AndAlso IsNumeric(value) Then
                value /= 100
            End If

            ' A missing value reaches ChangeType as Nothing. For a value type this throws, is
            ' logged, and the function returns the default of T, such as 0 for Double.
            Return CType(Convert.ChangeType(value, GetType(T)), T)
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
            Return Nothing
        End Try
    End Function

    Public Function HasValue(symbol As String, field As String) As Boolean Implements IRtdClient.HasValue
        Dim upperSymbol As String = symbol.ToUpper()
        Dim upperField As String = field.ToUpper()

        ' A key holding Nothing counts as no value.
        Return Me.RTDCache.ContainsKey(upperSymbol) AndAlso
            Me.RTDCache(upperSymbol).ContainsKey(upperField) AndAlso
            Not (Me.RTDCache(upperSymbol)(upperField) Is Nothing)
    End Function

    ''' <summary>
    ''' Checks whether the the real-time data server is currently connected
    ''' </summary>
    ''' <returns>True if connection exists</returns>
    Public Function IsConnected() As Boolean Implements IRtdClient.IsConnected
        ' Only the Open state counts, so Connecting returns False.
        Return If(Not (Me.RTDClient Is Nothing), (Me.RTDClient.State = Global.QuoteMedia.Streamer.Client.State.Open), False)
    End Function


    ''' <summary>
    ''' Gets the status of the given symbol
    ''' </summary>
    ''' <param name="symbol">The symbol</param>
    ''' <returns>The status of the symbol, offline if it is not subscribed</returns>
    Public Function GetSymbolStatus(symbol As String) As SymbolStatus Implements IRtdClient.GetSymbolStatus
        Dim upperSymbol As String = symbol.ToUpper()

        SyncLock Me.RTDSymbols
            Return If(Me.RTDSymbols.ContainsKey(upperSymbol), Me.RTDSymbols(upperSymbol).Status, SymbolStatus.Offline)
        End SyncLock
    End Function


    Public Sub StartStream() Implements IRtdClient.StartStream

        ' Cleared before Connect, which returns at once while streaming is suppressed.
        Me.suppressStreaming = False
        Me.Connect()

        'Starting service fallback
        Me.KeepAliveRtdTimer.Start()

        'Starting garbage collection fallback
        Me.GarbageCollectorTimer.Start()
    End Sub

    Public Sub StopStream() Implements IRtdClient.StopStream
        ' Set first so keep-alive ticks, Connect and Subscribe do nothing during and after the
        ' disconnect.
        Me.suppressStreaming = True

        Me.Disconnect()

        'Stopping service fallback
        Me.KeepAliveRtdTimer.Stop()

        'Stopping garbage collection fallback
        Me.GarbageCollectorTimer.Stop()
    End Sub


    Private Sub RTDHandleError(ex As Exception)

        ' Stopping the keep alive timer if it runs
        Dim keepAliveTimerEnabled As Boolean = Me.KeepAliveRtdTimer.Enabled
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Stop()
        End If

        Try

            ' Messages containing "Reason 452" are not logged, but they still lead to Disconnect
            ' when they come as a StreamException.
            If Not (ex.Message.Contains("Reason 452")) Then
                Logging.LogMessageToFile(ex)
            End If

            ' Only a StreamException drops the client. Once RTDClient is Nothing, the keep-alive
            ' tick reconnects by calling StartStream.
            If TypeOf (ex) Is StreamException Then
                Me.Disconnect()
            End If

        Catch ex2 As Exception
            Logging.LogMessageToFile(ex2)
        End Try

        ' Resuming the keep alive timer
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Start()
        End If
    End Sub

    Private Sub RTDHandleStateChanged(oldValue As State, newValue As State)

        ' Stopping the keep alive timer if it runs
        Dim keepAliveTimerEnabled As Boolean = Me.KeepAliveRtdTimer.Enabled
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Stop()
        End If

        Try

            ' On raw state 5 the client is disposed and set to Nothing, and the keep-alive tick
            ' builds a new one.
            If (newValue = 5) Then
                Me.Disconnect()
            End If

        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try


        ' Resuming the keep alive timer
        If keepAliveTimerEnabled Then
            Me.KeepAliveRtdTimer.Start()
        End If
    End Sub

    Private Sub RTDHandleMessage(msg As QuoteMedia.Streamer.Message.Marketdata.MarketdataMessage)

        ' Set before parsing, so arrival is recorded even when caching fails.
        PublicVars.qmTimeOfLastMessage = DateTime.Now

        Try
            Dim message As Object = msg
            ' Every public property of the message, Symbol included, is cached under its
            ' upper-cased name, so field lookups match property names in any casing. Symbol is
            ' read late bound, and a failure on one property skips only that property.
            Dim properties As PropertyInfo() = message.GetType().GetProperties()
            For Each messageProperty As PropertyInfo In properties
                Try
                    Me.AddToCache(message.Symbol, messageProperty.Name, messageProperty.GetValue(message))
                Catch ex As Exception
                    Logging.LogMessageToFile(ex)
                End Try
            Next
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Control messages are accepted and ignored.
    ''' </summary>
    Private Sub RTDHandleCtrlMessage(message As CtrlMessage)
    End Sub

    ''' <summary>
    ''' Keys are upper-cased, and a later value replaces the earlier one, so only the latest value
    ''' per symbol and field is kept.
    ''' </summary>
    Private Sub AddToCache(Symbol As String, Metric As String, Value As Object)
        Try
            Symbol = Symbol.ToUpper()
            Metric = Metric.ToUpper()

            'Creating the symbol entry if it is missing
            If Not (Me.RTDCache.ContainsKey(Symbol)) OrElse Me.RTDCache(Symbol) Is Nothing Then
                Me.RTDCache(Symbol) = New Dictionary(Of String, Object)
            End If

            ' Adding the value
            Me.RTDCache(Symbol)(Metric) = Value

        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the elapsed event of the garbage collector timer
    ''' </summary>
    ''' <param name="source">The source</param>
    ''' <param name="e">The event arguments</param>
    Private Sub GarbageCollectorTimerElapsed(source As Object, e As System.Timers.ElapsedEventArgs)
        ' Stopped while running so a slow pass cannot overlap the next tick. It is restarted at
        ' the end even after an exception.
        Me.GarbageCollectorTimer.Stop()


        Try
            Dim snapshot As KeyValuePair(Of String, SymbolInfo)()
            SyncLock Me.RTDSymbols
                snapshot = Me.RTDSymbols.ToArray()
            End SyncLock

            'Checking if there are symbols queued
            If snapshot.Any() Then
                ' Symbols age only on passes where at least one symbol got a request since the
                ' last check. If nothing was requested, no symbol ages or is removed. With the
                ' threshold 3, a symbol with no requests while others have them goes 0, 1, 2, 3, 4
                ' over four passes and is unsubscribed on the fifth, when its level 4 exceeds 3.
                If snapshot.Max(Function(x) x.Value.UpdatesSinceLastCheck) > 0 Then

                    ' There are symbols that got updated.
                    ' The others have a garbage level increase
                    Dim removableSymbols As List(Of String) = New List(Of String)
                    For Each symbolInfo As KeyValuePair(Of String, SymbolInfo) In snapshot
                        If symbolInfo.Value.UpdatesSinceLastCheck > 0 Then
                            symbolInfo.Value.ClearGarbageLevel()

                        ElseIf symbolInfo.Value.GarbageCollectorLevel > QuoteMediaRtdClient.RtdGarbageCollectorThreshold Then
                            removableSymbols.Add(symbolInfo.Key)
                        Else
                            symbolInfo.Value.IncreaseGarbageLevel()
                        End If
                    Next

                    ' Cleaning up symbols according to thier garbage level
                    If removableSymbols.Any() Then
                        Me.Unsubscribe(removableSymbols.ToArray())
                    End If

                End If
                ' Symbols unsubscribed above are still in the snapshot and are left out.
                Dim offlineSymbols As String() = (From x In snapshot
                                                  Where (x.Value.Status = SymbolStatus.Offline AndAlso Me.IsQueued(x.Key))
                                                  Select x.Key).ToArray()

                'Resubscribing to not subscribed symbols if not already refreshing
                If Not (Me.IsRefreshing) AndAlso offlineSymbols.Any() Then
                    ' Skipped while RefreshSymbols runs, since it clears and resubscribes the
                    ' whole set itself.
                    Me.Subscribe(offlineSymbols)
                End If
            End If
        Catch ex As Exception
            Logging.LogMessageToFile(ex, "Exception in the QuoteMedia garbage collector")
        End Try

        Me.GarbageCollectorTimer.Start()
    End Sub

    ''' <summary>
    ''' Handles the elapsed event of the keep alive RTD timer
    ''' </summary>
    ''' <param name="source">The source</param>
    ''' <param name="e">The event arguments</param>
    Private Sub KeepAliveRtdTimerElapsed(source As Object, e As System.Timers.ElapsedEventArgs)
        ' Stopped during the pass so ticks do not overlap. Connect and the other handlers restart
        ' it only if they found it running, so they leave it stopped here.
        Me.KeepAliveRtdTimer.Stop()

        Try
            If Not (Me.suppressStreaming) Then

                If Not (Me.RTDClient Is Nothing) AndAlso Me.RTDClient.State = Global.QuoteMedia.Streamer.Client.State.Open Then

                    ' Reset sticky counter
                    Me.stuckCounter = 0

                ElseIf Me.RTDClient Is Nothing Then

                    ' Reset sticky counter
                    Me.stuckCounter = 0

                    ' Starting the stream
                    Me.StartStream()

                Else
                    ' Raw state 4 only triggers Disconnect here. The client is recreated on the
                    ' following tick through the branch for a missing client.
                    If Me.RTDClient.State = 4 Then

                        ' Handling closed connection
                        Me.Disconnect()

                    ElseIf Me.RTDClient.State = Global.QuoteMedia.Streamer.Client.State.Connecting Then

                        ' Handling a sticky connection
                        Me.stuckCounter += 1
                        ' Eleven consecutive ticks in Connecting force a Disconnect. The next tick
                        ' then finds no client and calls StartStream, which builds a new one.
                        If (Me.stuckCounter > 10) Then
                            Me.Disconnect()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Logging.LogMessageToFile(ex, "Exception in the QuoteMedia RTD keep alive service")
        End Try

        Me.KeepAliveRtdTimer.Start()
    End Sub


    ''' <summary>
    ''' Creates the entry when missing, so symbols reported by the server that were never queued are
    ''' tracked too.
    ''' </summary>
    Private Sub SetSymbolStatus(symbol As String, status As SymbolStatus)
        Dim upperSymbol As String = symbol.ToUpper()

        SyncLock Me.RTDSymbols
            If Not (Me.RTDSymbols.ContainsKey(upperSymbol)) Then
                Me.RTDSymbols.Add(upperSymbol, New SymbolInfo(status))
            Else
                Me.RTDSymbols(upperSymbol).Status = status
            End If
        End SyncLock
    End Sub


    ''' <summary>
    ''' Returns Object. A missing symbol or field gives Nothing. Non-string values come back as
    ''' stored, and only strings go through ConvertToAppropriateType.
    ''' </summary>
    Private Function RTDCacheGet(Symbol As String, Metric As String)

        Try
            Symbol = Symbol.ToUpper()
            Metric = Metric.ToUpper()

            'Checking whether the symbol entry exists
            If Me.RTDCache Is Nothing OrElse Not (Me.RTDCache.ContainsKey(Symbol)) OrElse
                    Me.RTDCache(Symbol) Is Nothing OrElse
                    Not (Me.RTDCache(Symbol).ContainsKey(Metric)) Then
                Return Nothing
            End If

            Dim value As Object = Me.RTDCache(Symbol)(Metric)

            If Not (TypeOf (value) Is String) Then
                Return value
            End If

            Return GeneralFunctions.ConvertToAppropriateType(CStr(Me.RTDCache(Symbol)(Metric)))

        Catch ex As Exception
            Logging.LogMessageToFile(ex)
            Return Nothing
        End Try

    End Function

    Private Function ContainsSymbolsToUpdate() As Boolean
        Dim containsUnsynchronizedSymbols As Boolean

        If Not (Me.RTDSymbols Is Nothing) Then
            SyncLock Me.RTDSymbols
                containsUnsynchronizedSymbols = Me.RTDSymbols.Any(Function(x) (x.Value.Status = SymbolStatus.Unavailable OrElse x.Value.Status = SymbolStatus.Offline))
            End SyncLock
        Else
            containsUnsynchronizedSymbols = False
        End If

        Return containsUnsynchronizedSymbols
    End Function

    ''' <summary>
    ''' Returns the same instance for chaining. The host is read only when a client is built, while
    ''' every Open uses the current RTDUrl.
    ''' </summary>
    Public Function WithUrl(url As String) As IRtdClient Implements IRtdClient.WithUrl
        Me.RTDUrl = url
        Return Me
    End Function
End Class
