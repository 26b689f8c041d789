' Holds one process-wide list of live indicators and refreshes them once a second on a thread-pool
' timer. InitIndicators must run first to supply the cache and the factory. GetIndicator asks the
' factory for an indicator and returns an equal one already held, so callers share a single
' instance. Otherwise it adds the new one and starts the timer on first use. Each timer pass
' updates active indicators and drops inactive ones along with their cache subscription, and the
' stop and start calls pause or resume both this timer and the candle cache.
Imports System.Timers

Module IndicatorContainer
    Dim _cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel())

    Dim _container As List(Of IIndicator)
    Dim _factory As IndicatorFactory
    Dim UpdateTimer As Timer
    ''' <summary>
    ''' Set by StopIndicatorsUpdate; a pass that sees it does no work and does not restart the
    ''' timer.
    ''' </summary>
    Dim suppressUpdating As Boolean = False

    Public Sub InitIndicators(ByRef cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()), ByRef factory As IndicatorFactory)
        _cache = cache
        _factory = factory
        _container = New List(Of IIndicator)
    End Sub

    Public Function GetIndicator(ByVal indicatorName As String, ByVal ParamArray params As String()) As IIndicator
        Dim _indicator As IIndicator = _factory.CreateIndicator(indicatorName, params)
        If _indicator Is Nothing Then Return Nothing
        ' The list is locked because UpdateIndicators runs on a thread-pool thread.
        SyncLock _container
            Dim result As IIndicator = _container.FirstOrDefault(Function(x) x.Equals(_indicator))
            ' A new indicator that would exceed the symbol limit is not added, and Nothing is
            ' returned.
            If result Is Nothing AndAlso Not IsLimitExceeded(_indicator) Then
                _container.Add(_indicator)

                ' The timer is created only once an indicator is held, so no pass runs before
                ' then.
                If UpdateTimer Is Nothing Then
                    UpdateTimer = New Timer
                    UpdateTimer.Interval = 1000
                    AddHandler UpdateTimer.Elapsed, AddressOf UpdateIndicators
                    UpdateTimer.Start()
                End If
                Return _indicator
            End If

            Return result
        End SyncLock
    End Function

    Public Sub RemoveIndicator(ByVal indicatorName As String, ByVal ParamArray params As String())
        ' The factory call also subscribes the candle key, so the key is unsubscribed here unless
        ' another indicator still uses it.
        Dim _indicator = _factory.CreateIndicator(indicatorName, params)
        If _indicator Is Nothing Then Return
        SyncLock _container
            Dim result As IIndicator = _container.FirstOrDefault(Function(x) x.Equals(_indicator))
            If result IsNot Nothing Then
                _container.Remove(result)
            End If
            If Not _container.Any(Function(x) x.Symbol = _indicator.Symbol AndAlso x.Interval = _indicator.Interval) Then
                _cache.Unsubscribe(New CandleStickKey(_indicator.Symbol, _indicator.Interval))
            End If
        End SyncLock
    End Sub

    Public Sub StopIndicatorsUpdate()
        suppressUpdating = True

        If UpdateTimer IsNot Nothing Then
            UpdateTimer.Stop()
        End If

        If _cache IsNot Nothing Then
            _cache.StopUpdate()
        End If
    End Sub

    Public Sub StartIndicatorsUpdate()
        suppressUpdating = False

        ' Before the first indicator is added there is no timer to start; GetIndicator creates and
        ' starts it later.
        If UpdateTimer IsNot Nothing Then
            UpdateTimer.Start()
        End If

        If _cache IsNot Nothing Then
            _cache.StartUpdate()
        End If
    End Sub

    Public Sub DisposeIndicators()
        ' Stopping first sets the flag, so a pass that is already running does not restart the
        ' timer disposed next.
        StopIndicatorsUpdate()

        If UpdateTimer IsNot Nothing Then
            UpdateTimer.Dispose()
            UpdateTimer = Nothing
        End If

        If _container IsNot Nothing Then
            SyncLock _container
                _container.Clear()
            End SyncLock
        End If

        If _cache IsNot Nothing Then
            ' The cache passed to InitIndicators is disposed here, so a new one must be supplied
            ' before indicators are used again.
            _cache.Dispose()
        End If
    End Sub

    Private Sub UpdateIndicators(ByVal source As Object, ByVal e As ElapsedEventArgs)
        If suppressUpdating Then Exit Sub
        ' Stopped for the pass so a slow round of updates cannot overlap the next Elapsed event on
        ' another thread.
        UpdateTimer.Stop()
        Try
            ' Iterates a copy because inactive indicators are removed from the list during the
            ' loop. The list is locked against worksheet calls on the UI thread.
            SyncLock _container
                For Each i In _container.ToList()
                    If i.IsActive Then
                        i.Update()
                    Else
                        _container.Remove(i)
                        _cache.Unsubscribe(New CandleStickKey(i.Symbol, i.Interval))
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            Logging.LogMessageToFile(ex)
        End Try
        ' Not restarted when StopIndicatorsUpdate or DisposeIndicators ran during the pass.
        If Not suppressUpdating Then UpdateTimer.Start()
    End Sub


    Private Function IsLimitExceeded(indicator As IIndicator) As Boolean
        Dim heldSymbols As String() = _container.Select(Function(x) x.Symbol.ToUpper()).Distinct().ToArray()
        ' The limit applies only to new symbols and ignores case. With 100 distinct symbols held,
        ' a new one is still accepted, making 101. After that, further new symbols are refused,
        ' while more indicators on symbols already held are still allowed.
        Return heldSymbols.Length > 100 AndAlso Not heldSymbols.Contains(indicator.Symbol.ToUpper())
    End Function
End Module
