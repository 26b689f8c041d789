''' <summary>
''' Computes a relative strength index over the closing prices cached for this symbol and interval.
''' The base Update calls CalculateValue only when the cache holds that key. GetValue then reads one
''' stored element by its look-back offset.
''' </summary>
Public Class RelativeStrengthIndexIndicator
    Inherits IndicatorWithCandleCacheBase

    Public Sub New(ByRef cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()), ByRef dataSeller As IDataSeller, symbol As String, interval As Integer, periods As Integer)
        MyBase.New(cache, dataSeller, symbol, interval, periods)
    End Sub

    Private Value As Double()
    Protected Overrides Sub CalculateValue()
        Dim candleStick = New CandleStickKey(Me.Symbol, Me.Interval)
        Dim candles = Me._cache?.GetValue(candleStick)?.Select(Function(x) x.Close)?.ToArray()
        ' An empty close list clears the stored result, so later reads return 0 instead of stale
        ' values.
        If candles Is Nothing OrElse Not candles.Any() Then
            Value = Nothing
        Else
            Value = TechnicalIndicatorFunctions.RSI(candles, Me.Periods)
        End If
    End Sub
    Protected Overrides Function GetConcreteValue(Optional LookBack As Integer = 0) As Object
        _dataSeller.SubmitRequest(Symbol)
        If Value IsNot Nothing AndAlso LookBack <= Value.GetUpperBound(0) AndAlso LookBack >= 0 Then
            Return Value(LookBack)
        Else
            Return 0
        End If
    End Function
End Class
