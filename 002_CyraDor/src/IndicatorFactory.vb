''' <summary>
''' Builds indicators from a name and string parameters and subscribes the candle key that each one
''' reads. The name must match a TechnicalIndicators member exactly, as Enum.Parse throws otherwise.
''' The parameters are, in order, the symbol, the bar length in minutes used for the candle key, and
''' the indicator's own period, and both numbers go through Integer.Parse. Nothing is returned for a
''' symbol the data seller reports as invalid or rejected, and for a parsed name with no branch
''' below.
''' </summary>
Public Class IndicatorFactory
    Private ReadOnly _dataSeller As IDataSeller
    Private ReadOnly _cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel())

    Public Sub New(ByRef dataSeller As IDataSeller, ByRef cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()))
        _dataSeller = dataSeller
        _cache = cache
    End Sub

    Public Function CreateIndicator(ByVal indicatorName As String, ByVal ParamArray params As String()) As IIndicator
        Dim indicator As TechnicalIndicators = System.Enum.Parse(GetType(TechnicalIndicators), indicatorName)
        Dim result As IIndicator = Nothing
        ' Upper-casing makes the same ticker typed in any case map to one candle key.
        Dim symbol As String = params(0).ToUpper()
        Dim symbolStatus = _dataSeller.GetRtdSymbolStatus(symbol)
        ' The status check runs before any subscription, so an invalid or rejected symbol never
        ' adds a key to the cache.
        If symbolStatus = SymbolStatus.Invalid OrElse symbolStatus = SymbolStatus.Rejected Then
            Return Nothing
        End If
        Select Case indicator
            Case TechnicalIndicators.SimpleMovingAverage
                result = CreateSimpleMovingAverage(params)
            Case TechnicalIndicators.RelativeStrengthIndex
                result = CreateRelativeStrengthIndex(params)
            Case TechnicalIndicators.ExponentialMovingAverage
                result = CreateExponentialMovingAverage(params)
        End Select
        Return result
    End Function

    Private Function CreateSimpleMovingAverage(ByVal ParamArray params As String()) As IIndicator
        Dim symbol As String = params(0).ToUpper()
        Dim timePeriod As Integer = Integer.Parse(params(1))
        Dim period As Integer = Integer.Parse(params(2))
        ' Subscribing before construction gives the new indicator a cache entry, which the next
        ' cache pass loads.
        _cache.Subscribe(New CandleStickKey(symbol, timePeriod))
        Return New SimpleMovingAverageIndicator(_cache, _dataSeller, symbol, timePeriod, period)
    End Function

    Private Function CreateRelativeStrengthIndex(ByVal ParamArray params As String()) As IIndicator
        Dim symbol As String = params(0).ToUpper()
        Dim timePeriod As Integer = Integer.Parse(params(1))
        Dim period As Integer = Integer.Parse(params(2))
        _cache.Subscribe(New CandleStickKey(symbol, timePeriod))
        Return New RelativeStrengthIndexIndicator(_cache, _dataSeller, symbol, timePeriod, period)
    End Function

    Private Function CreateExponentialMovingAverage(ByVal ParamArray params As String()) As IIndicator
        Dim symbol As String = params(0).ToUpper()
        Dim timePeriod As Integer = Integer.Parse(params(1))
        Dim period As Integer = Integer.Parse(params(2))
        _cache.Subscribe(New CandleStickKey(symbol, timePeriod))
        Return New ExponentialMovingAverageIndicator(_cache, _dataSeller, symbol, timePeriod, period)
    End Function
End Class
