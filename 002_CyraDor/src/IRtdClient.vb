''' <summary>
''' Real-time client contract: symbols are subscribed, queued, submitted or unsubscribed, and the
''' stream is started and stopped. Typed field values are read per symbol and field, and HasValue
''' tests whether a value is present. WithUrl returns the client for chaining.
''' </summary>
Public Interface IRtdClient

    Function GetValue(Of T)(ByVal symbol As String, ByVal [field] As String) As T

    Function HasValue(ByVal symbol As String, ByVal [field] As String) As Boolean

    Function IsConnected() As Boolean

    Sub StartStream()

    Sub StopStream()

    Sub RefreshSymbols()

    Sub Subscribe(ByVal ParamArray symbols As String())

    Sub Queue(ByVal ParamArray symbols As String())

    Function IsQueued(ByVal symbol As String) As Boolean

    Sub SubmitRequest(symbol As String)

    Sub Unsubscribe(ByVal ParamArray symbols As String())

    Sub Clear()

    Function GetSymbolStatus(symbol As String) As SymbolStatus

    ReadOnly Property IsSymbolsRefreshing As Boolean

    Function WithUrl(url As String) As IRtdClient
End Interface
