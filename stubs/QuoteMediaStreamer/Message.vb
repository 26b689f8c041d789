' Stands in for QuoteMedia.Streamer's messages (namespaces QuoteMedia.Streamer.Message.Control and .Marketdata): the types QuoteMediaRtdClient uses.
Namespace QuoteMedia.Streamer.Message.Control

    ''' <summary>Only passed along as an array (always Nothing in the caller).</summary>
    Public Class MarketdataType
    End Class

    ''' <summary>Only received by a handler that ignores it.</summary>
    Public Class CtrlMessage
    End Class

    Public Class StreamEntitlement
        Public Property Symbol As String
    End Class

    Public Class SubscribeResponse
        Public Property Code As Integer
        Public Property Reason As String
        Public Property Subscribed As StreamEntitlement()
        Public Property RejectedSymbols As String()
        Public Property InvalidSymbols As String()
    End Class

End Namespace

Namespace QuoteMedia.Streamer.Message.Marketdata

    ''' <summary>
    ''' QuoteMediaRtdClient caches every property under its upper-cased name; the fields below are
    ''' the ones read back by name: by DSQuoteMedia (last, timestamp, open, high, low, close, volume)
    ''' and by the qs* functions' fallback keys in XLLBrokersAdditionalModule. A field not sent is Nothing.
    ''' </summary>
    Public Class MarketdataMessage
        Public Property Symbol As String
        ''' <summary>Unix time, read as Long and converted by ConvertUnixTimeToDate.</summary>
        Public Property Timestamp As Long?
        Public Property Last As Double?
        Public Property Open As Double?
        Public Property High As Double?
        Public Property Low As Double?
        Public Property Close As Double?
        Public Property Volume As Double?
        Public Property Change As Double?
        Public Property PercentageChange As Double?
        Public Property PreviousClose As Double?
        Public Property BidPrice As Double?
        Public Property BidSize As Long?
        Public Property AskPrice As Double?
        Public Property AskSize As Long?
        Public Property AccumulatedVolume As Long?
        Public Property Vwap As Double?
        Public Property Twap As Double?
        Public Property LastTradeTime As Date?
        Public Property LastTradeSize As Long?
        Public Property Tick As Integer?
        Public Property ExCode As String
        Public Property CurrencyId As String
        Public Property Beta As Double?
        Public Property PreMarketLast As Double?
        Public Property PreMarketChange As Double?
        Public Property PreMarketPercentChange As Double?
        Public Property PreMarketVolume As Long?
        Public Property PreMarketTradeTime As Date?
        Public Property PostMarketLast As Double?
        Public Property PostMarketChange As Double?
        Public Property PostMarketPercentChange As Double?
        Public Property PostMarketVolume As Long?
        Public Property PostMarketLastTradeTime As Date?
        ' Options
        Public Property Mark As Double?
        Public Property PreviousMark As Double?
        Public Property MarkChange As Double?
        Public Property MarkChangePercent As Double?
        Public Property IntrinsicValue As Double?
        Public Property ExtrinsicValue As Double?
        Public Property OpenInterest As Long?
        Public Property ImpliedVolatility As Double?
        Public Property ImpliedVolatilityChange As Double?
        Public Property BidImpliedVolatility As Double?
        Public Property AskImpliedVolatility As Double?
        Public Property Delta As Double?
        Public Property Gamma As Double?
        Public Property Theta As Double?
        Public Property Vega As Double?
        Public Property Rho As Double?
    End Class

End Namespace
