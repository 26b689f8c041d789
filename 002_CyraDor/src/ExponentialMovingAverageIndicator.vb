''' <summary>
''' Computes an exponential moving average over the closing prices cached for this symbol and
''' interval. The base Update calls CalculateValue only when the cache holds that key. GetValue then
''' reads one stored element by its look-back offset.
''' </summary>
Public Class ExponentialMovingAverageIndicator
    Inherits IndicatorWithCandleCacheBase

    Public Sub New(ByRef cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()), ByRef dataSeller As IDataSeller, symbol As String, interval As Integer, periods As Integer)
        MyBase.New(cache, dataSeller, symbol, interval, periods)
    End Sub

    Private Value As Double()
    Protected Overrides Sub CalculateValue()
        Dim candleStick = New CandleStickKey(Me.Symbol, Me.Interval)
        Dim candles = Me._cache?.GetValue(candleStick)?.Select(Function(x) x.Close)?.ToArray()
        If candles Is Nothing OrElse Not candles.Any() Then
            Value = Nothing
        Else
            Value = TechnicalIndicatorFunctions.EMA1(candles, Me.Periods)
        End If
    End Sub
    Protected Overrides Function GetConcreteValue(Optional LookBack As Integer = 0) As Object
        _dataSeller.SubmitRequest(Symbol)
        ' Example: with five results the upper bound is 4, so a LookBack of 5 or -1 returns 0.
        If Value IsNot Nothing AndAlso LookBack <= Value.GetUpperBound(0) AndAlso LookBack >= 0 Then
            Return Value(LookBack)
        Else
            Return 0
        End If
    End Function


End Class
