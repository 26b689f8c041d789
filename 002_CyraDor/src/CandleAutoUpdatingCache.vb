' Keeps candlestick bars per symbol and bar length, refreshing them once a second from the data
' seller on a timer. Subscribe adds a key with no data. Each timer pass walks the keys from the
' shortest bar length up and calls Update. Update rebuilds a key through InitCache when it has no
' bars or its newest bar is stale, and otherwise patches the current bar through UpdateCache.
' InitCache builds longer bars by merging 1-minute history, which it also stores under the
' symbol's 1-minute key. Every stored array is ordered newest first, and nothing refreshes until
' StartUpdate has run.
Imports Pelteren.Common

Public Class CandleAutoUpdatingCache
    Implements IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel())

    Private Const MaxConcurrentRequests As Integer = 5
    Protected Const MaxNumberOfIntervals As Integer = 300
    ''' <summary>
    ''' Maps each subscribed key to its bars, newest first; a value of Nothing marks a key that has
    ''' not been loaded yet.
    ''' </summary>
    Private _cache As Dictionary(Of CandleStickKey, OpenHighLowCloseModel())
    Private ReadOnly _dataSeller As IDataSeller
    ''' <summary>
    ''' Set by StopUpdate and Dispose; the timer pass checks it after each key, so a stop takes
    ''' effect in the middle of a pass.
    ''' </summary>
    Private suppressUpdating As Boolean = False
    Private UpdateTimer As Timer

    Public Sub New(ByRef dataSeller As IDataSeller)
        _dataSeller = dataSeller
        _cache = New Dictionary(Of CandleStickKey, OpenHighLowCloseModel())
    End Sub

    Public Sub Subscribe(ByVal key As CandleStickKey) _
        Implements IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()).Subscribe

        If Not Contains(key) Then
            ' The empty entry makes the next timer pass load full history for the key through
            ' InitCache.
            _cache.Add(key, Nothing)
        End If
    End Sub

    Public Sub Unsubscribe(ByVal key As CandleStickKey) _
        Implements IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()).Unsubscribe

        If Contains(key) Then
            _cache.Remove(key)
        End If
    End Sub

    Public Function GetValue(ByVal key As CandleStickKey) As OpenHighLowCloseModel() _
        Implements IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()).GetValue
        If Contains(key) Then

            ' Returns Nothing for a subscribed key that has not been loaded yet, just as for an
            ' unknown key.
            Return _cache(key)
        End If
        Return Nothing
    End Function

    Public Function Contains(ByVal key As CandleStickKey) As Object _
        Implements IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()).Contains

        Return _cache.ContainsKey(key)
    End Function

    Public Sub StartUpdate() _
        Implements IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()).StartUpdate

        suppressUpdating = False

        ' The timer is created when there is none, on the first call or after StopUpdate; otherwise
        ' later calls only clear the suppress flag.
        If UpdateTimer Is Nothing Then
            UpdateTimer = New Timer
            UpdateTimer.Interval = 1000
            AddHandler UpdateTimer.Tick, AddressOf OnUpdate
            UpdateTimer.Start()
        End If
    End Sub

    Public Sub StopUpdate() _
        Implements IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()).StopUpdate

        suppressUpdating = True
        If UpdateTimer IsNot Nothing Then
            UpdateTimer.Dispose()
            UpdateTimer = Nothing
        End If
    End Sub

    Private Sub OnUpdate(ByVal source As Object, ByVal e As EventArgs)
        If suppressUpdating Then
            Exit Sub
        End If
        ' Stopped for the whole pass because DoEvents below can dispatch another Tick, which would
        ' otherwise re-enter this method while keys are still being refreshed.
        UpdateTimer.Stop()
        Try
            ' Keys are copied because InitCache can add a 1-minute key and each refresh overwrites
            ' entries during the loop. Ordering by bar length refreshes 1-minute keys first, so
            ' longer keys rebuilt later in the same pass can reuse that fresh data.
            Dim keys = _cache.Keys.OrderBy(Function(x) x.TimePeriod).ToArray
            For Each key As CandleStickKey In keys
                Update(key)
                ' Lets pending UI messages run between keys, which is how a StopUpdate call can
                ' land during a pass.
                Application.DoEvents()
                If suppressUpdating Then
                    Exit For
                End If

            Next
        Catch ex As Exception
            ' A failure on one key ends the rest of the pass; the next pass starts again from the
            ' first key.
            Logging.LogMessageToFile(ex)
        End Try
        If Not suppressUpdating Then
            UpdateTimer.Start()
        End If
    End Sub

    Private Sub Update(ByVal key As CandleStickKey)
        If Not _cache.ContainsKey(key) Then
            Exit Sub
        End If

        Dim data = _cache.Item(key)
        If data Is Nothing OrElse Not data.Any() Then
            InitCache(key)
            Exit Sub
        End If

        Dim lastItemTime = data.Max(Function(x) x.Date)
        Dim diff As Double = (Date.Now - lastItemTime).TotalMinutes

        ' A gap of more than two bar lengths triggers a full reload instead of a patch. For a
        ' 5-minute key whose newest bar is dated 10:00, a refresh at 10:11 gives 11 > 10 and
        ' reloads; at 10:09 it gives 9 and only patches.
        If diff > (2 * key.TimePeriod) Then
            InitCache(key)
        Else
            UpdateCache(key)
        End If
    End Sub

    Private Sub InitCache(ByVal key As CandleStickKey)
        Dim key_1m = New CandleStickKey(key.Symbol, 1)
        Dim intervals As OpenHighLowCloseModel()
        Dim _1m_data As OpenHighLowCloseModel()
        ' Cached 1-minute data is reused unless its newest bar is more than 2 minutes old, in
        ' which case history is fetched again.
        If Contains(key_1m) AndAlso _cache(key_1m) IsNot Nothing Then
            _1m_data = _cache(key_1m)
            Dim last1mItemTime = _1m_data.Max(Function(x) x.Date)
            Dim diff As Double = (Date.Now - last1mItemTime).TotalMinutes
            If (diff > 2) Then
                _1m_data = _dataSeller.GetOhlcHistory(key.Symbol, 1)
                ' Assigning through the indexer adds the 1-minute key when it is absent, so later
                ' passes keep that key refreshed as well.
                _cache(key_1m) = _1m_data?.OrderByDescending(Function(x) x.Date).ToArray()
            End If
        Else
            _1m_data = _dataSeller.GetOhlcHistory(key.Symbol, 1)
            If _cache IsNot Nothing Then
                _cache(key_1m) = _1m_data?.OrderByDescending(Function(x) x.Date).ToArray()
            End If
        End If

        If key.TimePeriod > 1 Then
            ' A null history leaves intervals Nothing, and the check below then returns without
            ' touching the key.
            intervals = _1m_data?.ConvertTo(key.TimePeriod)
        Else
            intervals = _1m_data
        End If

        ' The entry is left as it was, so the next pass tries InitCache again.
        If intervals Is Nothing OrElse Not intervals.Any() Then
            Exit Sub
        End If

        Dim lastItemTime = intervals.Max(Function(x) x.Date)
        If Not lastItemTime.IsStartOfInterval(key.TimePeriod) Then
            intervals = intervals.Skip(1).ToArray()
        End If

        For Each i As OpenHighLowCloseModel In intervals
            ' Snapping every date to its interval start lets UpdateCache find the current bar by
            ' comparing it with the snapped feed timestamp.
            i.Date = i.Date.GetStartOfInterval(key.TimePeriod)
        Next

        _cache(key) = intervals.OrderByDescending(Function(x) x.Date).ToArray()
    End Sub

    Private Sub UpdateCache(ByVal key As CandleStickKey)
        Dim lastPrice = _dataSeller.GetLast(key.Symbol)
        ' Snapped to the start of the key's interval, so all ticks within one bar map to the same
        ' date.
        Dim time As Date? = _dataSeller.GetCurrentTimeStamp(key.Symbol)?.GetStartOfInterval(key.TimePeriod)
        Dim open As Double? = _dataSeller.GetCurrentOpen(key.Symbol)
        Dim high As Double? = _dataSeller.GetCurrentHigh(key.Symbol)
        Dim low As Double? = _dataSeller.GetCurrentLow(key.Symbol)
        Dim close As Double? = _dataSeller.GetCurrentClose(key.Symbol)
        Dim volume As Double? = _dataSeller.GetCurrentVolume(key.Symbol)

        ' Without a last price or timestamp, the cached bars stay as they are.
        If Not lastPrice.HasValue OrElse Not time.HasValue Then
            Exit Sub
        End If

        Dim oldIntervals = _cache(key)
        Dim intervals As List(Of OpenHighLowCloseModel) = oldIntervals.Where(Function(x) x.Date.IsStartOfInterval(key.TimePeriod)).ToList()
        ' The lookup returns the cached object itself, so the field changes below apply to it in
        ' place.
        Dim current As OpenHighLowCloseModel = oldIntervals.FirstOrDefault(Function(x) x.Date = time)
        If current Is Nothing Then
            ' A new interval starts with every price at the last trade and zero volume, and is
            ' appended to the end of the list.
            current = New OpenHighLowCloseModel(time.Value, lastPrice.Value, lastPrice.Value, lastPrice.Value, lastPrice.Value, 0)
            intervals.Add(current)
        End If

        current.Close = lastPrice.Value
        current.Date = time.Value
        If open.HasValue Then current.Open = open.Value
        ' High and low only widen: with a cached high of 10.5 and a feed high of 10.2, the high
        ' stays 10.5. Volume, by contrast, is replaced by the feed value rather than summed.
        If high.HasValue Then current.High = Math.Max(current.High, high.Value)
        If low.HasValue Then current.Low = Math.Min(current.Low, low.Value)
        If volume.HasValue Then current.Volume = volume.Value

        ' Re-sorted because a newly added bar sits at the end of the list, while the stored arrays
        ' are kept newest first.
        _cache(key) = intervals.OrderByDescending(Function(x) x.Date).ToArray()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        ' Set first, so a pass that is running stops after its current key and does not restart
        ' the timer.
        suppressUpdating = True
        If UpdateTimer IsNot Nothing Then
            UpdateTimer.Stop()
            UpdateTimer.Dispose()
            UpdateTimer = Nothing
        End If

        If _cache IsNot Nothing Then
            _cache.Clear()
            _cache = Nothing
        End If
    End Sub
End Class
