' Defines Excel worksheet functions that pull QS market data for a symbol through an RTD server
' and build or convert option symbols. Each qs function passes a field name, a formatting category
' and an optional fallback key to CallRtdServerQs. When streaming is off, CallRtdServerQs returns
' the last value stored in the stream cache owned by XLLModule.XLLContainer. When streaming is on,
' it tries Excel's RTD only while a process whose name starts with "Pelteren" is running, and it
' writes each value it gets back into that same cache. If RTD throws a COMException, it can fetch
' the value from PublicVars.QuoteMedia instead, and the shared checkDesktopAppWork flag limits how
' often a usage report is sent from that fallback path. qsOptionSymbol and OptionSymbolConvert
' skip RTD entirely and hand their inputs to OptionSymbolFactory.
Imports System.Diagnostics
Imports System.Linq
Imports System.Net
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports MarketXls.Utilities
Imports MarketXls.Utilities.OptionSymbols
Imports MarketXls.Utilities.Extensions
Imports Pelteren.Common
Imports Pelteren.Common.EnumDescription
Imports QuoteMedia.Streamer.Client.Models

''' <summary>
''' The class is exposed to COM. Its worksheet functions live in the nested XLLContainer class, not
''' on the module itself.
''' </summary>
<ComVisible(True)>
Public Class XLLBrokersAdditionalModule

    ''' <summary>
    ''' This field is declared Shared ReadOnly and is never assigned or read anywhere in the code
    ''' shown here.
    ''' </summary>
    Private Shared ReadOnly _applicationOptionRead As IApplicationOptions
    ''' <summary>
    ''' This shared flag arms the usage report sent from the QuoteMedia fallback, and it starts out
    ''' True. The fallback path clears it after its first use, so later fallbacks skip the report.
    ''' It is set True again by a formatted RTD success or by any exception caught in the streaming
    ''' branch. Every cell that calls a qs function shares this one flag.
    ''' </summary>
    Private Shared checkDesktopAppWork As Boolean = True

    ''' <summary>
    ''' The constructor calls InitializeComponent before the module does anything else.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Creates the component container on the first call and keeps it in components. Every later
    ''' call returns that same instance, so after the first call the result is never Nothing.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        If components Is Nothing Then
            components = New System.ComponentModel.Container()
        End If
        Return components
    End Function

    ''' <summary>
    ''' Holds the worksheet functions as shared members, so they need no instance. Every qs function
    ''' here goes through CallRtdServerQs with the same QSProgId.
    ''' </summary>
    Friend Class XLLContainer

        ''' <summary>
        ''' This is the RTD ProgID passed as progId by every qs function in this class.
        ''' </summary>
        Private Const QSProgId As String = "pelteren.rtdserver"

        ''' <summary>
        ''' Returns ADXXLLModule.CurrentInstance each time it is read. Nothing is cached here.
        ''' </summary>
        Friend Shared ReadOnly Property _Module() As ADXXLLModule
            Get
                Return ADXXLLModule.CurrentInstance
            End Get
        End Property

        ''' <summary>
        ''' Central path for every quote function. symbol is lowercased for both the RTD topic and
        ''' the cache key. fieldName is sent as the second RTD topic and used as the cache field.
        ''' categoryType is handed only to DoFormatTicksQS. fallbackKey is the key for the web
        ''' fallback: when it is empty the fallback returns "NA". server is passed through
        ''' to RTD, and formatResult gates both the formatting and the re-arming of the usage
        ''' report. Failures come back as text strings, never as Excel error values, and no
        ''' exception escapes.
        ''' </summary>
        Private Shared Function CallRtdServerQs(ByVal progId As String, ByVal symbol As Object, fieldName As String, Optional categoryType As String = "", Optional fallbackKey As String = "", Optional server As String = "", Optional formatResult As Boolean = True) As Object

            ' This outer Try mainly covers the cache branch. The streaming branch has its own
            ' catch-all, so errors raised there never reach these handlers.
            Try
                ' With streaming off, no RTD or network call is made. The cell gets whatever the
                ' stream cache last stored for this symbol and field.
                If Not XLLModule.IsStreamingEnabled Then
                    ' return cachedValue
                    Dim value As String = XLLModule.XLLContainer.GetStreamCachedValue(symbol.ToString.ToLower(), fieldName)
                    ' A missing cache entry is turned into an empty string, so the cell shows a
                    ' blank instead of an error value.
                    If value Is Nothing OrElse value = "" Then
                        value = ""
                    End If
                    ' Cell formatting runs only when PublicVars.ExcelVersion is above 14. On this
                    ' cache path it runs even when formatResult is False.
                    If PublicVars.ExcelVersion > 14 Then
                        Call DoFormatTicksQS(XLLModule.XLLContainer.GetCallerAddress, value, categoryType)
                    End If
                    ' An empty string comes back when nothing is cached yet. This path never
                    ' returns "NA" or the connection message.
                    Return value
                Else


                    ' This inner catch-all handles everything in the streaming branch, including
                    ' exceptions raised inside the COMException handler below, such as a failed
                    ' usage-report request.
                    Try
                        Dim runtimeCheck As Boolean = False
                        ' This scans every process on the machine on every call. It is the same
                        ' prefix test that IsProcessRunning("Pelteren") performs, written inline.
                        Dim processlist As Process() = Process.GetProcesses
                        ' The match is a case-sensitive prefix test on the process name. For
                        ' example, a process named "PelterenDesktop" matches, but
                        ' "pelterendesktop" does not.
                        If processlist.Any(Function(x As Process) x.ProcessName.StartsWith("Pelteren")) Then
                            runtimeCheck = True
                        End If

                        ' If no matching process is running, RTD is not attempted and the
                        ' connection message is returned straight away.
                        If runtimeCheck Then

                            ' The WorksheetFunction object comes from the add-in's Excel
                            ' application and is released in the Finally below, whichever way the
                            ' Try ends.
                            Dim wsFunction As WorksheetFunction = AddinModule.CurrentInstance.ExcelApp.WorksheetFunction
                            ' result starts as Nothing. The success path, the fallback path and
                            ' the CheckSettingPage-off path each set it before it is returned
                            ' after the Finally.
                            Dim result As Object = Nothing
                            Try
                                ' RTD receives the ProgID, the server string (empty by default)
                                ' and two topics: the lowercased symbol and the field name. For
                                ' example, qsLastPrice("MSFT:US") sends the topics "msft:us" and
                                ' "Last Price".
                                result = wsFunction.RTD(progId, server, symbol.ToString.ToLower(), fieldName)

                                ' Every value RTD returns is stored under the lowercased symbol
                                ' and field name, so the cache branch can serve it later when
                                ' streaming is turned off. The value is converted to String with
                                ' CType before it is stored.
                                XLLModule.XLLContainer.AddOrUpdateStreamData(symbol.ToString.ToLower(), fieldName, CType(result, String))
                                ' Only when formatResult is True does the caller's cell get
                                ' formatted and the usage report get re-armed. Every function in
                                ' this class relies on the default of True.
                                If formatResult Then
                                    If PublicVars.ExcelVersion > 14 Then
                                        Call DoFormatTicksQS(XLLModule.XLLContainer.GetCallerAddress, result, categoryType)
                                    End If
                                    ' A successful formatted RTD read sets the flag again, so the
                                    ' next time a call falls back the usage report is sent once
                                    ' more.
                                    checkDesktopAppWork = True
                                End If
                            Catch ex As COMException

                                ' The fallback is considered only when
                                ' AddinModule.CheckSettingPage is True. Otherwise result becomes
                                ' the connection message and is returned after the Finally.
                                If AddinModule.CheckSettingPage = True Then
                                    ' A new ApplicationOptions object is created to read the
                                    ' QuoteMedia user and password for this request.
                                    Dim options As New ApplicationOptions()
                                    ' A user name or a password on its own is enough to enter the
                                    ' fallback. Only when both are empty does the cell get the
                                    ' connection message.
                                    If options.QuoteMediaUser <> "" OrElse options.QuoteMediaPassword <> "" Then
                                        ' Functions that pass no fallback key have none here, so
                                        ' here they return "NA" rather than the connection
                                        ' message.
                                        If Not String.IsNullOrEmpty(fallbackKey) Then
                                            ' The web request gets the fallback key and the symbol
                                            ' in its original casing, for example "Last" and
                                            ' "MSFT:US". The cache write below still uses the
                                            ' lowercased key, so both paths fill the same cache
                                            ' entry.
                                            result = PublicVars.QuoteMedia.RequestStreamValue(fallbackKey, CStr(symbol))
                                            ' The fallback value is cached the same way as an RTD
                                            ' value, so a later switch to cache mode shows it.
                                            XLLModule.XLLContainer.AddOrUpdateStreamData(symbol.ToString.ToLower(), fieldName, CType(result, String))

                                            ' The usage report is sent only while the shared flag
                                            ' is armed. This limits it to the first fallback after
                                            ' each re-arm, not every cell that falls back.
                                            If checkDesktopAppWork Then

                                                ' The machine code is added to the report URL as the
                                                ' mc query parameter.
                                                Dim machinecode As String = AddinModule.GetMachineCode()

                                                ' The QuoteMedia user name goes through
                                                ' AddinModule.Compresstring, and the result becomes
                                                ' the last path segment of the report URL.
                                                Dim api_key = AddinModule.Compresstring(options.QuoteMediaUser)
                                                ' The URL is mainurlforapisetting followed by
                                                ' "qsConnectUsageUpdate/", the converted user name
                                                ' and "?mc=" with the machine code.
                                                Dim url As String = mainurlforapisetting & "qsConnectUsageUpdate/" & api_key & "?mc=" & machinecode


                                                Dim request As WebRequest = WebRequest.Create(url)

                                                ' WebRequest.Timeout is in milliseconds, so the
                                                ' report may take at most 1.2 seconds. If it fails
                                                ' or times out, the exception leaves this handler,
                                                ' and the outer catch-all logs it, re-arms the flag
                                                ' and returns the connection message instead of the
                                                ' fallback value.
                                                request.Timeout = 1200
                                                ' The response body is never read. The Using block
                                                ' only makes sure the response is disposed once the
                                                ' request completes.
                                                Using response As WebResponse = request.GetResponse()
                                                End Using


                                            End If
                                            checkDesktopAppWork = False
                                        Else
                                            ' "NA" is returned here only when credentials exist
                                            ' but the function gave no fallback key.
                                            Return "NA"
                                        End If

                                    Else
                                        ' With both credentials empty, the connection message is
                                        ' returned, and the Finally still releases wsFunction.
                                        Return "Cannot connect to the QS RTD server."
                                    End If
                                Else
                                    ' Setting result instead of returning lets the same Return
                                    ' after the Finally deliver this message.
                                    result = "Cannot connect to the QS RTD server."
                                End If
                            Finally
                                ' Releases the WorksheetFunction wrapper on every path, including
                                ' when RTD throws. The returned result holds only a value, not a COM
                                ' object.
                                Marshal.ReleaseComObject(wsFunction)
                            End Try
                            ' result now holds the RTD value, the fallback value or the connection
                            ' message, depending on which branch ran above.
                            Return result
                        Else
                            ' This runs when no process whose name starts with "Pelteren" was
                            ' found.
                            Return "Cannot connect to the QS RTD server."
                        End If
                    Catch ex As Exception
                        ' The exception is logged before the cell gets the generic connection
                        ' message, so the detail shows up only in the log.
                        LogMessageToFile(ex)
                        ' The flag is set again after any failure in the streaming branch, so the
                        ' next fallback sends the usage report again.
                        checkDesktopAppWork = True
                        Return "Cannot connect to the QS RTD server."
                    End Try
                End If
            Catch ex As COMException
                ' Each argument is logged on its own before the exception, so the log shows which
                ' ProgID, server, symbol and field the failing call used.
                LogMessageToFile(progId)
                LogMessageToFile(server)
                LogMessageToFile(symbol)
                LogMessageToFile(fieldName)
                LogMessageToFile(ex)
                Return "Cannot connect to the QS RTD server."
            Catch ex As Exception
                ' Any other exception from the cache branch, such as a Nothing symbol, shows its
                ' message text in the cell instead of an Excel error value.
                Return ex.Message
            End Try
        End Function


        ''' <summary>
        ''' Returns True on the first process whose name starts with name and False if none matches.
        ''' The comparison is case-sensitive, and an empty name matches any process.
        ''' </summary>
        Public Shared Function IsProcessRunning(ByVal name As String) As Boolean
            Dim processlist As Process() = Process.GetProcesses()

            For Each theProcess As Process In processlist
                If theProcess.ProcessName.StartsWith(name) Then
                    Return True
                End If
            Next

            Return False
        End Function


        ''' <summary>
        ''' Every qs function below is a one-line call to CallRtdServerQs. Only three things differ
        ''' between them: the RTD field name, the category string given to DoFormatTicksQS, and
        ''' whether a fallback key is passed. The FunctionDescription attribute supplies the
        ''' description, category and example shown for the function.
        ''' </summary>
        <FunctionDescription(Description:="Panel", Category:=FunctionCategory.Reference, Example:="=qsPanel(""MSFT:US"")")>
        Public Shared Function qsPanel(ByVal symbol As String) As Object
            ' qsPanel passes the Reference category but no fallback key. On the fallback path,
            ' with credentials set, its cell therefore shows "NA".
            Return CallRtdServerQs(QSProgId, symbol, "Panel", FunctionCategory.Reference.ToString)
        End Function

        <FunctionDescription(Description:="Last price", Category:=FunctionCategory.Quotes, Example:="=qsLastPrice(""MSFT:US"")")>
        Public Shared Function qsLastPrice(ByVal symbol As String) As Object
            ' The RTD field is "Last Price", but the fallback key is "Last". The two names are
            ' independent strings, so they must be changed separately.
            Return CallRtdServerQs(QSProgId, symbol, "Last Price", FunctionCategory.Quotes.ToString, "Last")
        End Function

        <FunctionDescription(Description:="Change", Category:=FunctionCategory.Quotes, Example:="=qsChange(""MSFT:US"")")>
        Public Shared Function qsChange(ByVal symbol As String) As Object
            ' The field name and the fallback key are both "Change" here. The fallback key still
            ' only matters after RTD throws.
            Return CallRtdServerQs(QSProgId, symbol, "Change", FunctionCategory.Quotes.ToString, "Change")
        End Function

        <FunctionDescription(Description:="Percent Change", Category:=FunctionCategory.Quotes, Example:="=qsPercentChange(""MSFT:US"")")>
        Public Shared Function qsPercentChange(ByVal symbol As String) As Object
            ' RTD uses "Percent Change", while the fallback key is "PercentageChange".
            Return CallRtdServerQs(QSProgId, symbol, "Percent Change", FunctionCategory.Quotes.ToString, "PercentageChange")
        End Function

        <FunctionDescription(Description:="Bid Price", Category:=FunctionCategory.Quotes, Example:="=qsBidPrice(""MSFT:US"")")>
        Public Shared Function qsBidPrice(ByVal symbol As String) As Object
            ' The bid and ask functions pass lowercase fallback keys such as "bidprice". The keys
            ' are sent to RequestStreamValue exactly as written.
            Return CallRtdServerQs(QSProgId, symbol, "Bid Price", FunctionCategory.Quotes.ToString, "bidprice")
        End Function

        <FunctionDescription(Description:="Bid Size", Category:=FunctionCategory.Quotes, Example:="=qsBidSize(""MSFT:US"")")>
        Public Shared Function qsBidSize(ByVal symbol As String) As Object
            ' This follows the same pattern as qsBidPrice, with the "Bid Size" field and the
            ' "bidsize" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Bid Size", FunctionCategory.Quotes.ToString, "bidsize")
        End Function

        <FunctionDescription(Description:="Ask Price", Category:=FunctionCategory.Quotes, Example:="=qsAskPrice(""MSFT:US"")")>
        Public Shared Function qsAskPrice(ByVal symbol As String) As Object
            ' This follows the same pattern, with the "Ask Price" field and the "askprice"
            ' fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Ask Price", FunctionCategory.Quotes.ToString, "askprice")
        End Function

        <FunctionDescription(Description:="Ask Size", Category:=FunctionCategory.Quotes, Example:="=qsAskSize(""MSFT:US"")")>
        Public Shared Function qsAskSize(ByVal symbol As String) As Object
            ' This follows the same pattern, with the "Ask Size" field and the "asksize" fallback
            ' key.
            Return CallRtdServerQs(QSProgId, symbol, "Ask Size", FunctionCategory.Quotes.ToString, "asksize")
        End Function

        <FunctionDescription(Description:="TRIV (TSX Indices)", Category:=FunctionCategory.Quotes, Example:="=qsTRIV(""MSFT:US"")")>
        Public Shared Function qsTRIV(ByVal symbol As String) As Object
            ' No fallback key is passed, so a COM failure with credentials set yields "NA".
            Return CallRtdServerQs(QSProgId, symbol, "TRIV", FunctionCategory.Quotes.ToString)
        End Function

        <FunctionDescription(Description:="Symbol", Category:=FunctionCategory.Reference, Example:="=qsSymbol(""MSFT:US"")")>
        Public Shared Function qsSymbol(ByVal symbol As String) As Object
            ' The literal "NA" sits in the categoryType position, and "SYMBOL" is the fallback
            ' key. DoFormatTicksQS therefore receives "NA" as its category here.
            Return CallRtdServerQs(QSProgId, symbol, "Symbol", "NA", "SYMBOL")
        End Function

        <FunctionDescription(Description:="Avg Volume 10 Day", Category:=FunctionCategory.Volume, Example:="=qsAverageVolume10Day(""MSFT:US"")")>
        Public Shared Function qsAverageVolume10Day(ByVal symbol As String) As Object
            ' The one "NA" argument fills categoryType, not fallbackKey. This function has no
            ' fallback key, so it returns "NA" on the fallback path. The other average-volume
            ' functions below follow the same pattern.
            Return CallRtdServerQs(QSProgId, symbol, "Average Volume 10 Day", "NA")
        End Function

        <FunctionDescription(Description:="Avg Volume 20 Day", Category:=FunctionCategory.Volume, Example:="=qsAverageVolume20Day(""MSFT:US"")")>
        Public Shared Function qsAverageVolume20Day(ByVal symbol As String) As Object
            ' This is the same shape as qsAverageVolume10Day, with only the field name changed.
            Return CallRtdServerQs(QSProgId, symbol, "Average Volume 20 Day", "NA")
        End Function

        <FunctionDescription(Description:="Avg Volume 30 Day", Category:=FunctionCategory.Volume, Example:="=qsAverageVolume30Day(""MSFT:US"")")>
        Public Shared Function qsAverageVolume30Day(ByVal symbol As String) As Object
            ' This is the same shape as the other average-volume functions, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Average Volume 30 Day", "NA")
        End Function

        <FunctionDescription(Description:="Avg Volume 50 Day", Category:=FunctionCategory.Volume, Example:="=qsAverageVolume50Day(""MSFT:US"")")>
        Public Shared Function qsAverageVolume50Day(ByVal symbol As String) As Object
            ' This is the same shape as the other average-volume functions, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Average Volume 50 Day", "NA")
        End Function

        <FunctionDescription(Description:="Avg Volume 90 Day", Category:=FunctionCategory.Volume, Example:="=qsAverageVolume90Day(""MSFT:US"")")>
        Public Shared Function qsAverageVolume90Day(ByVal symbol As String) As Object
            ' This is the same shape as the other average-volume functions, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Average Volume 90 Day", "NA")
        End Function

        <FunctionDescription(Description:="Avg Volume 100 Day", Category:=FunctionCategory.Volume, Example:="=qsAverageVolume100Day(""MSFT:US"")")>
        Public Shared Function qsAverageVolume100Day(ByVal symbol As String) As Object
            ' This is the same shape as the other average-volume functions, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Average Volume 100 Day", "NA")
        End Function

        <FunctionDescription(Description:="Avg Volume 365 Day", Category:=FunctionCategory.Volume, Example:="=qsAverageVolume365Day(""MSFT:US"")")>
        Public Shared Function qsAverageVolume365Day(ByVal symbol As String) As Object
            ' This is the same shape as the other average-volume functions, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Average Volume 365 Day", "NA")
        End Function

        <FunctionDescription(Description:="Standard Deviation", Category:=FunctionCategory.Indicators, Example:="=qsStandardDeviation(""MSFT:US"")")>
        Public Shared Function qsStandardDeviation(ByVal symbol As String) As Object
            ' The attribute puts this in the Indicators category, but the call passes "NA" as
            ' categoryType. The attribute category and the formatting category are set separately.
            Return CallRtdServerQs(QSProgId, symbol, "Standard Deviation", "NA")
        End Function

        <FunctionDescription(Description:="Performance 3 Year Annualized", Category:=FunctionCategory.Performance, Example:="=qsPerformance3YearAnnualized(""MSFT:US"")")>
        Public Shared Function qsPerformance3YearAnnualized(ByVal symbol As String) As Object
            ' The performance functions pass "NA" as the category and no fallback key, so only RTD
            ' or the cache can supply their values.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 3 Year Annualized", "NA")
        End Function

        <FunctionDescription(Description:="Performance 10 Year Annualized", Category:=FunctionCategory.Performance, Example:="=qsPerformance10YearAnnualized(""MSFT:US"")")>
        Public Shared Function qsPerformance10YearAnnualized(ByVal symbol As String) As Object
            ' This is the same pattern as qsPerformance3YearAnnualized, with a different field
            ' name.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 10 Year Annualized", "NA")
        End Function

        <FunctionDescription(Description:="21 Day Moving Average", Category:=FunctionCategory.Indicators, Example:="=qs21DayMovingAverage(""MSFT:US"")")>
        Public Shared Function qs21DayMovingAverage(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key, like the other moving-average
            ' functions.
            Return CallRtdServerQs(QSProgId, symbol, "21 Day Moving Average", "NA")
        End Function

        <FunctionDescription(Description:="Mark", Category:=FunctionCategory.Options, Example:="=qsMark(""MSFT:US"")")>
        Public Shared Function qsMark(ByVal symbol As String) As Object
            ' The Options functions that pass FunctionCategory.Options also pass a fallback key,
            ' so they can still return a value through QuoteMedia after RTD fails.
            Return CallRtdServerQs(QSProgId, symbol, "Mark", FunctionCategory.Options.ToString, "Mark")
        End Function

        <FunctionDescription(Description:="Intrinsic Value", Category:=FunctionCategory.Options, Example:=("=qsIntrinsicValue(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsIntrinsicValue(ByVal symbol As String) As Object
            ' The attribute example builds the symbol with qsOptionSymbol. Expiry is
            ' TODAY()+(6-WEEKDAY(TODAY())), the strike is the last price rounded with MROUND to a
            ' multiple of 5, and the result becomes this function's symbol argument.
            Return CallRtdServerQs(QSProgId, symbol, "Intrinsic Value", FunctionCategory.Options.ToString, "INTRINSICVALUE")
        End Function

        <FunctionDescription(Description:="Delta", Category:=FunctionCategory.Options, Example:=("=qsDelta(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsDelta(ByVal symbol As String) As Object
            ' Delta uses the same field name and fallback key, "Delta".
            Return CallRtdServerQs(QSProgId, symbol, "Delta", FunctionCategory.Options.ToString, "Delta")
        End Function

        <FunctionDescription(Description:="Rho", Category:=FunctionCategory.Options, Example:=("=qsRho(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsRho(ByVal symbol As String) As Object
            ' Rho uses the same field name and fallback key, "Rho".
            Return CallRtdServerQs(QSProgId, symbol, "Rho", FunctionCategory.Options.ToString, "Rho")
        End Function

        <FunctionDescription(Description:="Return on Assets LTM", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnAssetsLTM(""MSFT:US"")")>
        Public Shared Function qsReturnOnAssetsLTM(ByVal symbol As String) As Object
            ' The key-ratio functions that pass "NA" get no fallback. With credentials set, they
            ' show "NA" when RTD throws.
            Return CallRtdServerQs(QSProgId, symbol, "Return on Assets LTM", "NA")
        End Function

        <FunctionDescription(Description:="Return on Invested Capital QTR", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnInvestedCapitalQTR(""MSFT:US"")")>
        Public Shared Function qsReturnOnInvestedCapitalQTR(ByVal symbol As String) As Object
            ' This follows the same pattern as qsReturnOnAssetsLTM, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Return on Invested Capital QTR", "NA")
        End Function

        <FunctionDescription(Description:="Name", Category:=FunctionCategory.Reference, Example:="=qsName(""MSFT:US"")")>
        Public Shared Function qsName(ByVal symbol As String) As Object
            ' qsName asks for the "Description" field, not a "Name" field. It therefore shares its
            ' RTD topic and cache entry with qsDescription.
            Return CallRtdServerQs(QSProgId, symbol, "Description", "NA")
        End Function

        ''' <summary>
        ''' This function carries no FunctionDescription attribute. Its call is identical to
        ''' qsName's.
        ''' </summary>
        Public Shared Function qsDescription(ByVal symbol As String) As Object
            Return CallRtdServerQs(QSProgId, symbol, "Description", "NA")
        End Function

        <FunctionDescription(Description:="Volume", Category:=FunctionCategory.Volume, Example:="=qsVolume(""MSFT:US"")")>
        Public Shared Function qsVolume(ByVal symbol As String) As Object
            ' The fallback key "Accumulatedvolume" differs from the RTD field name "Volume".
            Return CallRtdServerQs(QSProgId, symbol, "Volume", FunctionCategory.Volume.ToString, "Accumulatedvolume")
        End Function

        <FunctionDescription(Description:="Next Earnings Date", Category:=FunctionCategory.KeyRatios, Example:="=qsNextEarningsDate(""MSFT:US"")")>
        Public Shared Function qsNextEarningsDate(ByVal symbol As String) As Object
            ' The RTD field is "NextEarnDate", shorter than the description. This function has no
            ' fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "NextEarnDate", FunctionCategory.KeyRatios.ToString)
        End Function

        <FunctionDescription(Description:="Earnings Quarter End", Category:=FunctionCategory.KeyRatios, Example:="=qsEarningsQuarterEnd(""MSFT:US"")")>
        Public Shared Function qsEarningsQuarterEnd(ByVal symbol As String) As Object
            ' The KeyRatios category is passed for formatting, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Earnings Quarter End", FunctionCategory.KeyRatios.ToString)
        End Function

        <FunctionDescription(Description:="VWAP", Category:=FunctionCategory.Indicators, Example:="=qsVWAP(""MSFT:US"")")>
        Public Shared Function qsVWAP(ByVal symbol As String) As Object
            ' Like qsSymbol, "NA" fills the category position and "Vwap" is the fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "VWAP", "NA", "Vwap")
        End Function

        <FunctionDescription(Description:="Last Trade Time", Category:=FunctionCategory.Quotes, Example:="=qsLastTradeTime(""MSFT:US"")")>
        Public Shared Function qsLastTradeTime(ByVal symbol As String) As Object
            ' The time-valued result is formatted with the Quotes category, the same as prices.
            Return CallRtdServerQs(QSProgId, symbol, "Last Trade Time", FunctionCategory.Quotes.ToString, "LastTradeTime")
        End Function

        <FunctionDescription(Description:="Last Trade Size", Category:=FunctionCategory.Quotes, Example:="=qsLastTradeSize(""MSFT:US"")")>
        Public Shared Function qsLastTradeSize(ByVal symbol As String) As Object
            ' This uses the Quotes category with the "LastTradeSize" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Last Trade Size", FunctionCategory.Quotes.ToString, "LastTradeSize")
        End Function

        <FunctionDescription(Description:="High", Category:=FunctionCategory.Quotes, Example:="=qsHigh(""MSFT:US"")")>
        Public Shared Function qsHigh(ByVal symbol As String) As Object
            ' High uses the same string for the field name and the fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "High", FunctionCategory.Quotes.ToString, "High")
        End Function

        <FunctionDescription(Description:="Low", Category:=FunctionCategory.Quotes, Example:="=qsLow(""MSFT:US"")")>
        Public Shared Function qsLow(ByVal symbol As String) As Object
            ' Low uses the same string for the field name and the fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Low", FunctionCategory.Quotes.ToString, "Low")
        End Function

        <FunctionDescription(Description:="Marketplace", Category:=FunctionCategory.Reference, Example:="=qsMarketplace(""MSFT:US"")")>
        Public Shared Function qsMarketplace(ByVal symbol As String) As Object
            ' This has no fallback key, so it returns "NA" on the fallback path.
            Return CallRtdServerQs(QSProgId, symbol, "Marketplace", "NA")
        End Function

        <FunctionDescription(Description:="Tick", Category:=FunctionCategory.Quotes, Example:="=qsTick(""MSFT:US"")")>
        Public Shared Function qsTick(ByVal symbol As String) As Object
            ' The fallback key "TICK" is uppercase, while the RTD field is "Tick".
            Return CallRtdServerQs(QSProgId, symbol, "Tick", FunctionCategory.Quotes.ToString, "TICK")
        End Function

        <FunctionDescription(Description:="Tick Volume", Category:=FunctionCategory.Volume, Example:="=qsTickVolume(""MSFT:US"")")>
        Public Shared Function qsTickVolume(ByVal symbol As String) As Object
            ' This passes the Volume category but no fallback key, unlike qsVolume.
            Return CallRtdServerQs(QSProgId, symbol, "Tick Volume", FunctionCategory.Volume.ToString)
        End Function

        <FunctionDescription(Description:="Performance 3 Month", Category:=FunctionCategory.Performance, Example:="=qsPerformance3Month(""MSFT:US"")")>
        Public Shared Function qsPerformance3Month(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key, like the other performance
            ' functions.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 3 Month", "NA")
        End Function

        <FunctionDescription(Description:="Performance 1 Month", Category:=FunctionCategory.Performance, Example:="=qsPerformance1Month(""MSFT:US"")")>
        Public Shared Function qsPerformance1Month(ByVal symbol As String) As Object
            ' This is the same pattern as qsPerformance3Month.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 1 Month", "NA")
        End Function

        <FunctionDescription(Description:="Performance 6 Month", Category:=FunctionCategory.Performance, Example:="=qsPerformance6Month(""MSFT:US"")")>
        Public Shared Function qsPerformance6Month(ByVal symbol As String) As Object
            ' This is the same pattern as qsPerformance3Month.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 6 Month", "NA")
        End Function

        <FunctionDescription(Description:="Performance 1 Year", Category:=FunctionCategory.Performance, Example:="=qsPerformance1Year(""MSFT:US"")")>
        Public Shared Function qsPerformance1Year(ByVal symbol As String) As Object
            ' This is the same pattern as qsPerformance3Month.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 1 Year", "NA")
        End Function

        <FunctionDescription(Description:="Sector", Category:=FunctionCategory.Reference, Example:="=qsSector(""MSFT:US"")")>
        Public Shared Function qsSector(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Sector", "NA")
        End Function

        <FunctionDescription(Description:="Alpha", Category:=FunctionCategory.Indicators, Example:="=qsAlpha(""MSFT:US"")")>
        Public Shared Function qsAlpha(ByVal symbol As String) As Object
            ' The Indicators category is passed for formatting, with no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Alpha", FunctionCategory.Indicators.ToString)
        End Function

        <FunctionDescription(Description:="YTD%", Category:=FunctionCategory.Performance, Example:="=qsYTDPercent(""MSFT:US"")")>
        Public Shared Function qsYTDPercent(ByVal symbol As String) As Object
            ' The field name includes the "%" character, so the RTD topic and the cache field are
            ' both "YTD%".
            Return CallRtdServerQs(QSProgId, symbol, "YTD%", "NA")
        End Function

        <FunctionDescription(Description:="Performance 3 Years Cumulative", Category:=FunctionCategory.Performance, Example:="=qsPerformance3YearCumulative(""MSFT:US"")")>
        Public Shared Function qsPerformance3YearCumulative(ByVal symbol As String) As Object
            ' The attribute says "Years", but the field name says "Year". The field string is the
            ' one sent to RTD.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 3 Year Cumulative", "NA")
        End Function

        <FunctionDescription(Description:="Performance 10 Year Cumulative", Category:=FunctionCategory.Performance, Example:="=qsPerformance10YearCumulative(""MSFT:US"")")>
        Public Shared Function qsPerformance10YearCumulative(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 10 Year Cumulative", "NA")
        End Function

        <FunctionDescription(Description:="50 Day Moving Average", Category:=FunctionCategory.Indicators, Example:="=qs50DayMovingAverage(""MSFT:US"")")>
        Public Shared Function qs50DayMovingAverage(ByVal symbol As String) As Object
            ' This is the same pattern as qs21DayMovingAverage.
            Return CallRtdServerQs(QSProgId, symbol, "50 Day Moving Average", "NA")
        End Function

        <FunctionDescription(Description:="Previous Mark", Category:=FunctionCategory.Options, Example:="=qsPreviousMark(""MSFT:US"")")>
        Public Shared Function qsPreviousMark(ByVal symbol As String) As Object
            ' This passes the Options category with the "PreviousMark" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Previous Mark", FunctionCategory.Options.ToString(), "PreviousMark")
        End Function

        <FunctionDescription(Description:="Extrinsic Value", Category:=FunctionCategory.Options, Example:=("=qsExtrinsicValue(""MSFT:US"")"))>
        Public Shared Function qsExtrinsicValue(ByVal symbol As String) As Object
            ' Unlike most Options functions, this passes "NA" as the category, so DoFormatTicksQS
            ' gets "NA" while the "EXTRINSICVALUE" fallback still applies.
            Return CallRtdServerQs(QSProgId, symbol, "Extrinsic Value", "NA", "EXTRINSICVALUE")
        End Function

        <FunctionDescription(Description:="Gamma", Category:=FunctionCategory.Options, Example:=("=qsGamma(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsGamma(ByVal symbol As String) As Object
            ' Gamma uses the same field name and fallback key, "Gamma".
            Return CallRtdServerQs(QSProgId, symbol, "Gamma", FunctionCategory.Options.ToString(), "Gamma")
        End Function

        <FunctionDescription(Description:="Enterprise Value", Category:=FunctionCategory.KeyRatios, Example:="=qsEnterpriseValue(""MSFT:US"")")>
        Public Shared Function qsEnterpriseValue(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Enterprise Value", "NA")
        End Function

        <FunctionDescription(Description:="Return on Capital LTM", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnCapitalLTM(""MSFT:US"")")>
        Public Shared Function qsReturnOnCapitalLTM(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Return on Capital LTM", "NA")
        End Function

        <FunctionDescription(Description:="Return on Invested Capital 1 Year", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnInvestedCapital1YR(""MSFT:US"")")>
        Public Shared Function qsReturnOnInvestedCapital1YR(ByVal symbol As String) As Object
            ' The field name ends in "1YR", while the function name ends in "1YR" and the
            ' description says "1 Year".
            Return CallRtdServerQs(QSProgId, symbol, "Return on Invested Capital 1YR", "NA")
        End Function

        <FunctionDescription(Description:="Close Price", Category:=FunctionCategory.Quotes, Example:="=qsClosePrice(""MSFT:US"")")>
        Public Shared Function qsClosePrice(ByVal symbol As String) As Object
            ' The fallback key "Close" is shorter than the RTD field "Close Price".
            Return CallRtdServerQs(QSProgId, symbol, "Close Price", FunctionCategory.Quotes.ToString(), "Close")
        End Function

        <FunctionDescription(Description:="Open Price", Category:=FunctionCategory.Quotes, Example:="=qsOpenPrice(""MSFT:US"")")>
        Public Shared Function qsOpenPrice(ByVal symbol As String) As Object
            ' The fallback key "Open" is shorter than the RTD field "Open Price".
            Return CallRtdServerQs(QSProgId, symbol, "Open Price", FunctionCategory.Quotes.ToString(), "Open")
        End Function

        <FunctionDescription(Description:="52 Week High", Category:=FunctionCategory.Performance, Example:="=qs52WeekHigh(""MSFT:US"")")>
        Public Shared Function qs52WeekHigh(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "52 Week High", "NA")
        End Function

        <FunctionDescription(Description:="52 Week Low", Category:=FunctionCategory.Performance, Example:="=qs52WeekLow(""MSFT:US"")")>
        Public Shared Function qs52WeekLow(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "52 Week Low", "NA")
        End Function

        <FunctionDescription(Description:="52 Week High Date", Category:=FunctionCategory.Performance, Example:="=qs52WeekHighDate(""MSFT:US"")")>
        Public Shared Function qs52WeekHighDate(ByVal symbol As String) As Object
            ' The date fields pass the Performance category for formatting but have no fallback
            ' key.
            Return CallRtdServerQs(QSProgId, symbol, "52 Week High Date", FunctionCategory.Performance.ToString())
        End Function

        <FunctionDescription(Description:="52 Week Low Date", Category:=FunctionCategory.Performance, Example:="=qs52WeekLowDate(""MSFT:US"")")>
        Public Shared Function qs52WeekLowDate(ByVal symbol As String) As Object
            ' This is the same pattern as qs52WeekHighDate.
            Return CallRtdServerQs(QSProgId, symbol, "52 Week Low Date", FunctionCategory.Performance.ToString())
        End Function

        <FunctionDescription(Description:="Previous Close", Category:=FunctionCategory.Quotes, Example:="=qsPreviousClose(""MSFT:US"")")>
        Public Shared Function qsPreviousClose(ByVal symbol As String) As Object
            ' "NA" fills the category position, and "PreviousClose" is the fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Previous Close", "NA", "PreviousClose")
        End Function

        <FunctionDescription(Description:="TWAP", Category:=FunctionCategory.Indicators, Example:="=qsTWAP(""MSFT:US"")")>
        Public Shared Function qsTWAP(ByVal symbol As String) As Object
            ' This matches qsVWAP, with the "NA" category and the "Twap" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "TWAP", "NA", "Twap")
        End Function

        <FunctionDescription(Description:="Pre Market Last", Category:=FunctionCategory.Quotes, Example:="=qsPreMarketLast(""MSFT:US"")")>
        Public Shared Function qsPreMarketLast(ByVal symbol As String) As Object
            ' The pre-market and post-market functions pass the Quotes or Volume category together
            ' with a fallback key, so all of them can be served by QuoteMedia.
            Return CallRtdServerQs(QSProgId, symbol, "Pre Market Last", FunctionCategory.Quotes.ToString, "PreMarketLast")
        End Function

        <FunctionDescription(Description:="Pre Market Change", Category:=FunctionCategory.Quotes, Example:="=qsPreMarketChange(""MSFT:US"")")>
        Public Shared Function qsPreMarketChange(ByVal symbol As String) As Object
            ' This uses the "PreMarketChange" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Pre Market Change", FunctionCategory.Quotes.ToString, "PreMarketChange")
        End Function

        <FunctionDescription(Description:="Pre Market % Change", Category:=FunctionCategory.Quotes, Example:="=qsPreMarketPercentChange(""MSFT:US"")")>
        Public Shared Function qsPreMarketPercentChange(ByVal symbol As String) As Object
            ' The field name spells out "Percent", where the description uses "%".
            Return CallRtdServerQs(QSProgId, symbol, "Pre Market Percent Change", FunctionCategory.Quotes.ToString, "PreMarketPercentChange")
        End Function

        <FunctionDescription(Description:="Post Market % Change", Category:=FunctionCategory.Quotes, Example:="=qsPostMarketPercentChange(""MSFT:US"")")>
        Public Shared Function qsPostMarketPercentChange(ByVal symbol As String) As Object
            ' This uses the "PostMarketPercentChange" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Post Market Percent Change", FunctionCategory.Quotes.ToString, "PostMarketPercentChange")
        End Function

        <FunctionDescription(Description:="Pre Market Trade Time", Category:=FunctionCategory.Quotes, Example:="=qsPreMarketTradeTime(""MSFT:US"")")>
        Public Shared Function qsPreMarketTradeTime(ByVal symbol As String) As Object
            ' This uses the "PreMarketTradeTime" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Pre Market Trade Time", FunctionCategory.Quotes.ToString, "PreMarketTradeTime")
        End Function

        <FunctionDescription(Description:="Post Market Trade Time", Category:=FunctionCategory.Quotes, Example:="=qsPostMarketTradeTime(""MSFT:US"")")>
        Public Shared Function qsPostMarketTradeTime(ByVal symbol As String) As Object
            ' The fallback key is "PostMarketLastTradeTime", which is longer than the RTD field
            ' "Post Market Trade Time".
            Return CallRtdServerQs(QSProgId, symbol, "Post Market Trade Time", FunctionCategory.Quotes.ToString, "PostMarketLastTradeTime")
        End Function

        <FunctionDescription(Description:="Beta", Category:=FunctionCategory.Indicators, Example:="=qsBeta(""MSFT:US"")")>
        Public Shared Function qsBeta(ByVal symbol As String) As Object
            ' This passes the Indicators category with the uppercase fallback key "BETA".
            Return CallRtdServerQs(QSProgId, symbol, "Beta", FunctionCategory.Indicators.ToString, "BETA")
        End Function

        <FunctionDescription(Description:="Short Sale Restriction", Category:=FunctionCategory.Reference, Example:="=qsShortSaleRestriction(""MSFT:US"")")>
        Public Shared Function qsShortSaleRestriction(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Short Sale Restriction", "NA")
        End Function

        <FunctionDescription(Description:="Performance 5 Year Annualized", Category:=FunctionCategory.Performance, Example:="=qsPerformance5YearAnnualized(""MSFT:US"")")>
        Public Shared Function qsPerformance5YearAnnualized(ByVal symbol As String) As Object
            ' This is the same pattern as the other annualized performance functions.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 5 Year Annualized", "NA")
        End Function

        <FunctionDescription(Description:="Implied Volatility", Category:=FunctionCategory.Options, Example:=("=qsImpliedVolatility(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsImpliedVolatility(ByVal symbol As String) As Object
            ' This passes the Options category with the "ImpliedVolatility" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Implied Volatility", FunctionCategory.Options.ToString, "ImpliedVolatility")
        End Function

        <FunctionDescription(Description:="200 Day Moving Average", Category:=FunctionCategory.Indicators, Example:="=qs200DayMovingAverage(""MSFT:US"")")>
        Public Shared Function qs200DayMovingAverage(ByVal symbol As String) As Object
            ' This is the same pattern as the other moving-average functions.
            Return CallRtdServerQs(QSProgId, symbol, "200 Day Moving Average", "NA")
        End Function

        <FunctionDescription(Description:="Mark Change Percent", Category:=FunctionCategory.Options, Example:="=qsMarkChangePercent(""MSFT:US"")")>
        Public Shared Function qsMarkChangePercent(ByVal symbol As String) As Object
            ' This passes the Options category with the "MarkChangePercent" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Mark Change Percent", FunctionCategory.Options.ToString(), "MarkChangePercent")
        End Function

        <FunctionDescription(Description:="Bid Implied Volatility", Category:=FunctionCategory.Options, Example:=("=qsBidImpliedVolatility(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsBidImpliedVolatility(ByVal symbol As String) As Object
            ' "NA" fills the category position, and "BIDIMPLIEDVOLATILITY" is the fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Bid Implied Volatility", "NA", "BIDIMPLIEDVOLATILITY")
        End Function

        <FunctionDescription(Description:="Theta", Category:=FunctionCategory.Options, Example:=("=qsTheta(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsTheta(ByVal symbol As String) As Object
            ' Theta uses the same field name and fallback key, "Theta".
            Return CallRtdServerQs(QSProgId, symbol, "Theta", FunctionCategory.Options.ToString(), "Theta")
        End Function

        <FunctionDescription(Description:="Return on Capital", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnCapital(""MSFT:US"")")>
        Public Shared Function qsReturnOnCapital(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Return on Capital", "NA")
        End Function

        <FunctionDescription(Description:="Return on Equity LTM", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnEquityLTM(""MSFT:US"")")>
        Public Shared Function qsReturnOnEquityLTM(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Return on Equity LTM", "NA")
        End Function

        <FunctionDescription(Description:="Post", Category:=FunctionCategory.Reference, Example:="=qsPost(""MSFT:US"")")>
        Public Shared Function qsPost(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Post", "NA")
        End Function

        <FunctionDescription(Description:="Currency", Category:=FunctionCategory.Reference, Example:="=qsCurrency(""MSFT:US"")")>
        Public Shared Function qsCurrency(ByVal symbol As String) As Object
            ' The fallback key "CURRENCYID" differs from the RTD field "Currency".
            Return CallRtdServerQs(QSProgId, symbol, "Currency", "NA", "CURRENCYID")
        End Function

        <FunctionDescription(Description:="Dividend", Category:=FunctionCategory.KeyRatios, Example:="=qsDividend(""MSFT:US"")")>
        Public Shared Function qsDividend(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Dividend", "NA")
        End Function

        <FunctionDescription(Description:="Yield", Category:=FunctionCategory.KeyRatios, Example:="=qsYield(""MSFT:US"")")>
        Public Shared Function qsYield(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Yield", "NA")
        End Function

        <FunctionDescription(Description:="Ex-Div", Category:=FunctionCategory.KeyRatios, Example:="=qsExDiv(""MSFT:US"")")>
        Public Shared Function qsExDiv(ByVal symbol As String) As Object
            ' The hyphen in "Ex-Div" is part of both the RTD topic and the cache field.
            Return CallRtdServerQs(QSProgId, symbol, "Ex-Div", "NA")
        End Function

        <FunctionDescription(Description:="Earnings Per Share", Category:=FunctionCategory.KeyRatios, Example:="=qsEarningsPerShare(""MSFT:US"")")>
        Public Shared Function qsEarningsPerShare(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Earnings Per Share", "NA")
        End Function

        <FunctionDescription(Description:="PE Ratio", Category:=FunctionCategory.KeyRatios, Example:="=qsPERatio(""MSFT:US"")")>
        Public Shared Function qsPERatio(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "PE Ratio", "NA")
        End Function

        <FunctionDescription(Description:="P/B Ratio", Category:=FunctionCategory.KeyRatios, Example:="=qsPBRatio(""MSFT:US"")")>
        Public Shared Function qsPBRatio(ByVal symbol As String) As Object
            ' The slash in "P/B Ratio" is part of both the RTD topic and the cache field.
            Return CallRtdServerQs(QSProgId, symbol, "P/B Ratio", "NA")
        End Function

        <FunctionDescription(Description:="Shares Outstanding", Category:=FunctionCategory.KeyRatios, Example:="=qsSharesOutstanding(""MSFT:US"")")>
        Public Shared Function qsSharesOutstanding(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Shares Outstanding", "NA")
        End Function

        <FunctionDescription(Description:="Market Cap", Category:=FunctionCategory.KeyRatios, Example:="=qsMarketCap(""MSFT:US"")")>
        Public Shared Function qsMarketCap(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Market Cap", "NA")
        End Function

        <FunctionDescription(Description:="Exchange", Category:=FunctionCategory.Reference, Example:="=qsExchange(""MSFT:US"")")>
        Public Shared Function qsExchange(ByVal symbol As String) As Object
            ' The fallback key "EXCODE" differs from the RTD field "Exchange".
            Return CallRtdServerQs(QSProgId, symbol, "Exchange", "NA", "EXCODE")
        End Function

        <FunctionDescription(Description:="Post Market Last", Category:=FunctionCategory.Quotes, Example:="=qsPostMarketLast(""MSFT:US"")")>
        Public Shared Function qsPostMarketLast(ByVal symbol As String) As Object
            ' This uses the Quotes category with the "PostMarketLast" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Post Market Last", FunctionCategory.Quotes.ToString, "PostMarketLast")
        End Function

        <FunctionDescription(Description:="Post Market Change", Category:=FunctionCategory.Quotes, Example:="=qsPostMarketChange(""MSFT:US"")")>
        Public Shared Function qsPostMarketChange(ByVal symbol As String) As Object
            ' This uses the Quotes category with the "PostMarketChange" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Post Market Change", FunctionCategory.Quotes.ToString, "PostMarketChange")
        End Function

        <FunctionDescription(Description:="Pre Market Volume", Category:=FunctionCategory.Volume, Example:="=qsPreMarketVolume(""MSFT:US"")")>
        Public Shared Function qsPreMarketVolume(ByVal symbol As String) As Object
            ' This uses the Volume category with the "PreMarketVolume" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Pre Market Volume", FunctionCategory.Volume.ToString, "PreMarketVolume")
        End Function

        <FunctionDescription(Description:="Post Market Volume", Category:=FunctionCategory.Volume, Example:="=qsPostMarketVolume(""MSFT:US"")")>
        Public Shared Function qsPostMarketVolume(ByVal symbol As String) As Object
            ' This uses the Volume category with the "PostMarketVolume" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Post Market Volume", FunctionCategory.Volume.ToString, "PostMarketVolume")
        End Function

        <FunctionDescription(Description:="Industry", Category:=FunctionCategory.Reference, Example:="=qsIndustry(""MSFT:US"")")>
        Public Shared Function qsIndustry(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Industry", "NA")
        End Function

        <FunctionDescription(Description:="R-Squared", Category:=FunctionCategory.Indicators, Example:="=qsRSquared(""MSFT:US"")")>
        Public Shared Function qsRSquared(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "R-Squared", "NA")
        End Function

        <FunctionDescription(Description:="SubIndustry", Category:=FunctionCategory.Reference, Example:="=qsSubIndustry(""MSFT:US"")")>
        Public Shared Function qsSubIndustry(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "SubIndustry", "NA")
        End Function

        <FunctionDescription(Description:="Performance 5 Year Cumulative", Category:=FunctionCategory.Performance, Example:="=qsPerformance5YearCumulative(""MSFT:US"")")>
        Public Shared Function qsPerformance5YearCumulative(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Performance 5 Year Cumulative", "NA")
        End Function

        <FunctionDescription(Description:="Implied Volatility Change", Category:=FunctionCategory.Options, Example:=("=qsImpliedVolatilityChange(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsImpliedVolatilityChange(ByVal symbol As String) As Object
            ' This passes the Options category with the "ImpliedVolatilityChange" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Implied Volatility Change", FunctionCategory.Options.ToString(), "ImpliedVolatilityChange")
        End Function

        <FunctionDescription(Description:="Open Interest", Category:=FunctionCategory.Options, Example:=("=qsOpenInterest(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsOpenInterest(ByVal symbol As String) As Object
            ' This passes the Options category with the uppercase fallback key "OPENINTEREST".
            Return CallRtdServerQs(QSProgId, symbol, "Open Interest", FunctionCategory.Options.ToString(), "OPENINTEREST")
        End Function

        <FunctionDescription(Description:="Mark Change", Category:=FunctionCategory.Options, Example:=("=qsMarkChange(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5))))"))>
        Public Shared Function qsMarkChange(ByVal symbol As String) As Object
            ' This passes the Options category with the "MarkChange" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Mark Change", FunctionCategory.Options.ToString(), "MarkChange")
        End Function

        <FunctionDescription(Description:="Ask Implied Volatility", Category:=FunctionCategory.Options, Example:=("=qsAskImpliedVolatility(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsAskImpliedVolatility(ByVal symbol As String) As Object
            ' Like qsBidImpliedVolatility, this passes "NA" as the category, with the
            ' "ASKIMPLIEDVOLATILITY" fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Ask Implied Volatility", "NA", "ASKIMPLIEDVOLATILITY")
        End Function

        <FunctionDescription(Description:="Vega", Category:=FunctionCategory.Options, Example:=("=qsVega(qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"))>
        Public Shared Function qsVega(ByVal symbol As String) As Object
            ' Vega uses the same field name and fallback key, "Vega".
            Return CallRtdServerQs(QSProgId, symbol, "Vega", FunctionCategory.Options.ToString(), "Vega")
        End Function

        <FunctionDescription(Description:="Return on Equity", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnEquity(""MSFT:US"")")>
        Public Shared Function qsReturnOnEquity(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Return on Equity", "NA")
        End Function

        <FunctionDescription(Description:="Return on Assets", Category:=FunctionCategory.KeyRatios, Example:="=qsReturnOnAssets(""MSFT:US"")")>
        Public Shared Function qsReturnOnAssets(ByVal symbol As String) As Object
            ' This passes the "NA" category and no fallback key.
            Return CallRtdServerQs(QSProgId, symbol, "Return on Assets", "NA")
        End Function

        <FunctionDescription(Description:="Option Symbol", Category:=FunctionCategory.Options, Example:=("=qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5))"))>
        Public Shared Function qsOptionSymbol(ByVal Symbol As String, ByVal ExpiryDate As Date, ByVal CallPutFlag As String, ByVal StrikePrice As Double) As Object
            ' Every failure, whether a validation message or an exception text, comes back as a
            ' string in the cell, never as an Excel error.
            Try
                ' An empty Symbol or CallPutFlag returns the input message before any parsing.
                If String.IsNullOrEmpty(Symbol) OrElse String.IsNullOrEmpty(ExpiryDate.ToString()) OrElse String.IsNullOrEmpty(CallPutFlag) Then
                    Return "Please check your inputs"
                End If

                Dim expirationDate As Date
                ' The Date is turned into text and parsed back with the TryParseToDateTime
                ' extension. If that fails, the cell shows the expiry-format message.
                If Not ExpiryDate.ToString().TryParseToDateTime(expirationDate) Then
                    Return "Expiry date has an invalid format. Please check your inputs."
                End If

                Dim callPut As OptionSymbolType
                ' The TryParseToOptionSymbolType extension turns the flag, such as the "c" in the
                ' attribute example, into an OptionSymbolType. An unrecognised flag returns the
                ' call/put message.
                If Not CallPutFlag.TryParseToOptionSymbolType(callPut) Then
                    Return "Call/Put flag has invalid format. Please check your inputs."
                End If

                Dim factory = New OptionSymbolFactory()
                ' The symbol is split on colons to remove an exchange suffix.
                Dim symbolParts() As String = Symbol.Split(New Char() {":"c})
                ' Only an exact two-part split is trimmed. For example, "MSFT:US" becomes "MSFT",
                ' while "MSFT" or "A:B:C" is passed on unchanged.
                If symbolParts.Length = 2 Then
                    Symbol = symbolParts(0)
                End If
                ' The factory builds the symbol in the "QM" format from the root, the parsed
                ' expiry, the call/put type and the strike exactly as given.
                Dim optionSymbol = factory.Create(Symbol, expirationDate, callPut, StrikePrice, "QM")
                Return optionSymbol.ToString()
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

        ''' <summary>
        ''' Converts an existing option symbol to another format through OptionSymbolFactory,
        ''' returning the converted text or the exception message.
        ''' </summary>
        Public Shared Function OptionSymbolConvert(ByVal OptionSymbol As String, Optional ByVal from_format As String = "", Optional ByVal to_format As String = "qm") As Object
            Try
                ' The target format is uppercased, so the default "qm" becomes "QM". A Nothing
                ' to_format throws here, and the Catch returns the exception message.
                Dim targetFormat As String = to_format.ToUpper()
                ' An explicitly empty to_format also falls back to "QM".
                If String.IsNullOrEmpty(targetFormat) Then
                    targetFormat = "QM"
                End If

                Dim factory = New OptionSymbolFactory()
                ' This two-argument overload receives only the input symbol and the target format.
                Dim convertedSymbol = factory.Create(OptionSymbol, targetFormat)

                Return convertedSymbol.ToString()
            Catch ex As Exception
                Return ex.Message
            End Try
        End Function

    End Class

End Class
