''' <summary>
''' Contract for a market data source: an OHLC history array per symbol and time frame, and nullable
''' current last, timestamp, open, high, low, close and volume values. It also reports real-time
''' symbol status and whether a refresh is running, and takes per-symbol requests.
''' </summary>
Public Interface IDataSeller

    Function GetOhlcHistory(ByVal symbol As String, ByVal timeFrame As Integer) As OpenHighLowCloseModel()

    Function GetLast(ByVal symbol As String) As Double?

    Function GetCurrentTimeStamp(ByVal symbol As String) As Date?

    Function GetCurrentOpen(ByVal symbol As String) As Double?

    Function GetCurrentHigh(ByVal symbol As String) As Double?

    Function GetCurrentLow(ByVal symbol As String) As Double?

    Function GetCurrentClose(ByVal symbol As String) As Double?

    Function GetCurrentVolume(ByVal symbol As String) As Double?

    Function GetRtdSymbolStatus(symbol As String) As SymbolStatus

    ReadOnly Property IsRefreshingRTDSymbols() As Boolean

    Sub SubmitRequest(symbol As String)

End Interface
