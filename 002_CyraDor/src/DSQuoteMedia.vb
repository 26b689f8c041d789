Imports System.Collections.Concurrent
Imports System.Net
Imports System.Threading
Imports System.Threading.Tasks
Imports System.Web
Imports System.Xml
Imports LogicNP.CryptoLicensing
Imports Pelteren.Common
Imports RestSharp
Imports Pelteren.Common.Pelteren.Common.CloudStorage

Public Class DSQuoteMedia
    Inherits DataSellerWithStream
    Implements IDataSeller

    Public Const ApiSIDExpireMinutes As Integer = 29
    Public Overrides Property Code As Integer = DataSellerCode.QuoteMedia    'Indicates the priority for auto selection as default datasource (smaller number means more higher priority)
    Public Overrides Property Name As String = "QuoteMedia"   'DS name for excel formulas and used by DS selector manager.
    Public Overrides Property Prefix As String = "QM"         'DS prefix for excel formulas. e.g. symbole names like QM!goog would used for symbols of this DS

    ''' <summary>
    ''' The setter discards assignments. The getter always reads the current options, so a
    ''' data-center change shows up on the next read.
    ''' </summary>
    Public Overrides Property ApiUrl As String

        Get
            Return _applicationOptions.QuoteMediaApiUrl
        End Get
        Set
        End Set

    End Property

    ''' <summary>
    ''' Like ApiUrl, this follows the current options and ignores assignment.
    ''' </summary>
    Public Overrides Property AuthUrl As String

        Get
            Return _applicationOptions.QuoteMediaAuthenticationUrl
        End Get
        Set
        End Set
    End Property

    ''' <summary>
    ''' Used by RunGroupCall as the largest number of symbols sent in one getQuotes request.
    ''' </summary>
    Public Overrides Property MaxSymbolsPerCall As Integer = 100
    Public Overrides Property Functions As DataSellerFunction() = {
            New DataSellerFunction("getChartData", New String() {"/results/intraday/interval"}, New String() {"startdatetime"}), 'Retrieves price data for user specified time intervals
            New DataSellerFunction("getEnhancedQuotes", New String() {"/results/quote/pricedata", "/results/quote/fundamental", "/results/quote/classification"}, New String() {"symbolstring", "datatype", "delaymin", "datetime"}), 'returns the enhanced quotes for specified symbols 
            New DataSellerFunction("getExchangeHistory", New String() {"/results/history/eoddata"}, New String() {"symbolstring", "datatype", "adjusted", "unadjusted"}), 'returns the extended datasets for the specified date range
            New DataSellerFunction("getFullHistory", New String() {"/results/history/eoddata"}, New String() {"date", "symbolstring", "adjusted"}), 'returns historical quotes based on the date specified
            New DataSellerFunction("getHistory", New String() {"/results/history/eoddata"}, New String() {"date", "symbolstring", "adjusted"}), ' returns historical quotes based on the date specified
            New DataSellerFunction("getIntervals", New String() {"/results/intraday/interval"}, New String() {"startdatetime"}), ' returns intraday quote data for user specified time intervals
            New DataSellerFunction("getIntraday", New String() {"/results/intraday/interval"}, New String() {"startdatetime"}), 'returns ticks information
            New DataSellerFunction("getIntradayHistory", New String() {"/results/intraday/interval"}, New String() {"startdatetime"}), 'returns intraday quotes by the specified interval for a user specified date range
            New DataSellerFunction("getQuotesMiniByExchange", New String() {"/results/quote"}, New String() {"key", "equityinfo", "pricedata"}), 'returns a quote snippet for specified key
            New DataSellerFunction("getRecentTradesBySymbol", New String() {"/results/trades/trade"}, New String() {"datetime"}), 'returns recent trades for specified symbol name
            New DataSellerFunction("getHistoricTradesBySymbol", New String() {"/results/trades/trade"}, New String() {"datetime"}), 'returns historical trades for specified symbol name
            New DataSellerFunction("getListingChangesByCountry", New String() {"/results/newlistedsymbols/newlisted/key", "/results/delistedsymbols/delisted/key", "/results/changedsymbols/changed/key"}, New String() {"date"}), 'compares symbol lists for the specified country for the two dates specified and provides a result list of added or deleted symbols
            New DataSellerFunction("getLookupSymbols", New String() {"/results/lookupdata"}, New String() {"symbolstring"}), 'provides a list of ticker symbols based on the supplied string
            New DataSellerFunction("getMarketOpenStatus", New String() {"/results/marketopenstatus"}, New String() {"symbolstring"}), 'returns the market open status for the specified symbol string for the specified exchange 
            New DataSellerFunction("getQuotesMini", New String() {"/results/quote"}, Nothing), 'returns a quote snippet for specified list of symbols
            New DataSellerFunction("getOptionChain", New String() {"/results/quote/pricedata", "/results/quote/contract"}, New String() {"symbolstring"}), 'returns the current quote for the specified symbol names
            New DataSellerFunction("getOptionChainSymbols", New String() {"/results/"}, New String() {"symbolstring"}), 'returns symbol names in the specified option chain
            New DataSellerFunction("getOptionMarketStats", New String() {"/results/quote/pricedata", "/results/quote/contract"}, New String() {"symbolstring", "datetime"}), 'returns market statistics for options from a specified exchange that are listed on specified market.
            New DataSellerFunction("getOptionQuotes", New String() {"/results/quote/pricedata", "/results/quote/contract", "/results/quote/greeks"}, New String() {"symbolstring", "datetime"}), 'returns the quotes for specified list of options
            New DataSellerFunction("getOptions", New String() {"/results/quote/pricedata", "/results/quote/contract"}, New String() {"symbolstring", "datetime"}), 'returns the relevant options quotes for the specified underlying symbol for the specified exchange
            New DataSellerFunction("getRecentOptionStats", New String() {"/results/history/eoddata", "/results/history/callopenint", "/results/history/putopenint"}, New String() {"symbolstring", "start", "end"}), 'returns last traded option market stats options eod history
            New DataSellerFunction("getHeadlines", New String() {"/results/news/headline", "/results/news/storyurl"}, New String() {"topicstring", "datetime"}), 'returns a list of historical headlines and story URL matching the specified topic string for a user specified date 
            New DataSellerFunction("getHeadlinesStory", New String() {"/results/news/headline", "/results/news/story"}, New String() {"topicstring", "datetime"}), 'returns a list of headlines and stories matching the specified command string
            New DataSellerFunction("getHeadlinesticker", New String() {"/results/news/newsitem/headline", "/results/news/story"}, New String() {"datetime", "source"}), 'returns a list of headlines and stories matching the specified ticker symbol
            New DataSellerFunction("getAnalyst", New String() {"/results/analysts/strongbuy", "/results/analysts/moderatebuy", "/results/analysts/hold", "/results/analysts/moderatesell", "/results/analysts/strongsell", "/results/analysts/meanrecommend", "/results/analysts/industryComparison"}, New String() {"symbolstring"}), 'returns ratings for analyst broker for the specified symbol 
            New DataSellerFunction("getBrokerratingsByCountry", New String() {"/results/brokerratings/brokerrating"}, New String() {"symbolstring", "date", "type"}), 'returns the broker ratings for the securities in the country specified for the specified dates in the specified selection criteria
            New DataSellerFunction("getCompanybysymbol", New String() {"/results/company/profile", "/results/company/classification", "/results/company/shareinfo/annualinfo", "/results/company/shareinfo/priceinfo", "/results/company/shareinfo/pricechange", "/results/company/shareinfo/shareinformation", "/results/company/shareinfo/holdings", "/results/company/keyratios/incomestatements", "/results/company/keyratios/financialstrength", "/results/company/keyratios/valuationmeasures", "/results/company/keyratios/dividendsplits", "/results/company/keyratios/profitability", "/results/company/keyratios/assets"}, New String() {"symbolstring"}), 'returns the company information for the specified symbol
            New DataSellerFunction("getCompanyLogos", New String() {"/results/logos/logurl"}, New String() {"symbolstring"}), 'returns a list of logo urls for the specified symbol in time ascending order
            New DataSellerFunction("getInsiderSummaryBySymbol", New String() {"/results/insidersummary/holdings/prev3mons", "/results/insidersummary/holdings/prev6mons", "/results/insidersummary/holdings/prev12mons"}, New String() {"symbolstring"}), 'returns the equity of an insider changes insider prev 3 & 6 mons & prev 12 mons stats of an insider 
            New DataSellerFunction("getProfiles", New String() {"/company/symbolinfo/", "/company/profile/shortdescription", "/company/profile/longdescription", "/company/profile/info/address", "/company/profile/details/ceo", "/company/profile/details/employees", "/company/profile/details/auditor", "/company/profile/details/indices/index/indexsymbol", "/company/profile/classification/sector", "/company/profile/classification/industry"}, New String() {"symbolstring"}), 'returns company profile for the specified company name
            New DataSellerFunction("getMarketActivityStats", New String() {"/results/marketactivity/issuesadvanced", "/results/marketactivity/issuesdeclined", "/results/marketactivity/issuesunchanged", "/results/marketactivity/totalissues", "/results/marketactivity/advancedsharevolume", "/results/marketactivity/declinedsharevolume", "/results/marketactivity/unchangedsharevolume", "/results/marketactivity/totalsharevolume", "/results/marketactivity/issues52weekhigh", "/results/marketactivity/issues52weeklow", "/results/marketactivity/totalvalue", "/results/marketactivity/totaltrades"}, New String() {"symbolstring"}), 'returns the exchange indices historical datasets for specified exchange
            New DataSellerFunction("getMarketStats", New String() {"/results/quote/pricedata", "/results/quote/fundamental", "/results/quote/pricedata"}, New String() {"symbolstring"}), 'returns market statistics 
            New DataSellerFunction("getEarningsEstimates", New String() {"/results/targetPriceHistory/highTargetPriceEstimate", "/results/targetPriceHistory/lowTargetPriceEstimate", "/results/targetPriceHistory/meanTargetPriceEstimate", "/results/targetPriceHistory/standardDeviation", "/results/targetPriceHistory/dateMostRecentEstimate", "/results/consensusEpsEstimatesTrends/current", "/results/consensusEpsEstimatesTrends/days7Ago", "/results/consensusEpsEstimatesTrends/days30Ago", "/results/consensusEpsEstimatesTrends/days60Ago", "/results/consensusEpsEstimatesTrends/days90Ago", "/results/earningsSurprise/epsEstimate/current", "/results/earningsSurprise/epsActual/current", "/results/earningsSurprise/epsDifference/current"}, New String() {"symbolstring"}), 'returns the earnings estimates dataset for specified symbols in reverse chronological order
            New DataSellerFunction("getEarningsEstimatesByCountry", New String() {"/results/earningsestimates/earningsestimate"}, New String() {"symbolstring"}), 'returns the imminent earnings estimates dataset for the specified country
            New DataSellerFunction("getEarningsEstimatesBySymbol", New String() {"/results/earningsestimates/earningsestimate"}, New String() {"symbolstring", "date"}), 'returns the earnings history for the specified symbol in reverse chronological order
            New DataSellerFunction("getEarningsEventsBySymbol", New String() {"/results/earningsevents/event"}, New String() {"symbolstring"}), 'returns the upcoming earnings events within specified days for specified symbols
            New DataSellerFunction("getEarningsPreannouncesBySymbol", New String() {"/results/earningspreannounces/earningspreannounces"}, New String() {"symbolstring", "date", "type"}), 'returns the eps announcements for specified symbol scorecard score within specified number of days
            New DataSellerFunction("getEarningsPreannouncementsByCountry", New String() {"/results/earningspreannounces/earningspreannounces"}, New String() {"symbolstring", "date", "type"}), 'returns the earnings pre-annoucements dataset for the specified country
            New DataSellerFunction("getEarningsSurprisesByCountry", New String() {"/results/earningssurprises/earningssurprise"}, New String() {"symbolstring", "date", "type"}), 'returns the earnings surprise dataset for the specified country
            New DataSellerFunction("getEarningsSurprisesBySymbol", New String() {"/results/earningssurprises/earningssurprise"}, New String() {"symbolstring", "date", "type"}), 'returns the earnings history for the specified symbol in reverse chronological order
            New DataSellerFunction("getEarningsSurprisesBySymbol", New String() {"/results/symbolEarnings/earning"}, New String() {"symbolstring", "quarterEnd", "period"}), 'returns the quarterly eps estimate and eps actual, pct diff for available quarters for a symbol
            New DataSellerFunction("getIndicatorsBySymbol", New String() {"/results/dividends/dividend", "/results/dividends/splits/split", "/results/dividends/splits/earnings/earning"}, New String() {"symbolstring", "quarterEnd", "period"}), 'returns indicators by symbol
            New DataSellerFunction("getEarningsSurprisesDelta", New String() {"/results/result"}, New String() {"symbolstring"}), 'returns an xml list of changes to the earnings surprises
            New DataSellerFunction("getEarningsEventsDelta", New String() {"/results/result"}, New String() {"symbolstring"}), 'returns an xml list of changes to the earnings events
            New DataSellerFunction("getDividendsByCountry", New String() {"/results/dividends/dividend"}, New String() {"symbolstring", "date"}), 'returns the dividend information for all equities in the specified country on the dates specified
            New DataSellerFunction("getDividendsByExchange", New String() {"/results/dividends/dividend"}, New String() {"symbolstring", "date"}), 'returns the dividend information for all equities in the specified country on the dates specified
            New DataSellerFunction("getDividendsBySymbol", New String() {"/results/dividends/dividend"}, New String() {"symbolstring", "date"}), 'returns the dividend information for all equities in the specified country on the dates specified
            New DataSellerFunction("getDividendsDelta", New String() {"/results/dividends/dividend"}, New String() {"symbolstring", "date"}), 'returns an xml list of changes to the dividends
            New DataSellerFunction("getBasicFundData", New String() {"/results/funds/fund/fundinfo"}, New String() {"symbolstring", "date"}) 'returns fund names for specified fund
        }

    Private ReadOnly _rtdClient As IRtdClient
    Private ReadOnly _authenticationProvider As IAuthenticationProvider
    Private ReadOnly _applicationOptions As IApplicationOptions
    Private ReadOnly _requestFactory As IRequestFactory
    Private ReadOnly _progressReporter As IProgressReporter

    Private ReadOnly _cancellationToken As CancellationToken

    Private isRefreshing As Boolean

    Public ReadOnly Property RTDUrl As String
        Get
            Return _applicationOptions.QuoteMediaRtdUrl
        End Get
    End Property

    Public Overrides ReadOnly Property IsActive As Boolean
        Get
            Try

                ' When any of webmaster id, user or password is blank, a SID is requested and its
                ' value is discarded. The three options are then read again, so the add-in counts
                ' as active only if all are set after that call.
                If String.IsNullOrWhiteSpace(_applicationOptions.QuoteMediaWebMasterId) OrElse String.IsNullOrWhiteSpace(_applicationOptions.QuoteMediaUser) OrElse String.IsNullOrWhiteSpace(_applicationOptions.QuoteMediaPassword) Then
                    _authenticationProvider.GetSid()
                    Return Not String.IsNullOrWhiteSpace(_applicationOptions.QuoteMediaWebMasterId) AndAlso Not String.IsNullOrWhiteSpace(_applicationOptions.QuoteMediaUser) AndAlso Not String.IsNullOrWhiteSpace(_applicationOptions.QuoteMediaPassword)
                End If

                Return True

            Catch ex As Exception

                ' Any exception during the check, including from GetSid, reports the seller as
                ' inactive.
                Return False

            End Try
        End Get
    End Property

    Public Sub New(ByRef applicationOptions As IApplicationOptions, ByRef cancellationToken As CancellationToken)

        _cancellationToken = cancellationToken
        _applicationOptions = applicationOptions
        ' The handler is attached before the provider exists. An options change raised during
        ' construction would reach OnOptionsUpdated with _authenticationProvider still Nothing,
        ' and that error is caught and logged.
        AddHandler _applicationOptions.OptionsChanged, AddressOf OnOptionsUpdated

        Dim baseProvider As QuoteMediaAuthenticationProvider = New QuoteMediaAuthenticationProvider(_applicationOptions)
        Dim passwordDecorator As QuoteMediaAuthenticationProviderPasswordAutoRestoreDecorator = New QuoteMediaAuthenticationProviderPasswordAutoRestoreDecorator(baseProvider, _applicationOptions, New QuoteMediaPasswordStorage(_applicationOptions))
        ' The provider chain is base provider, then password auto-restore, then shared SID. The
        ' outermost wrapper is the one stored and used everywhere in this class.
        _authenticationProvider = New QuoteMediaAuthenticationProviderShareSidDecorator(passwordDecorator, _applicationOptions).WithAuthenticationUrl(AuthUrl)

        ' The RTD client and the request factory below receive the same provider instance, so both
        ' use the same sign-in.
        _rtdClient = New QuoteMediaRtdClient(_authenticationProvider).WithUrl(RTDUrl)

        _progressReporter = New ExcelProgressReporter

        _requestFactory = New QuoteMediaRequestFactory(Me, _authenticationProvider, _applicationOptions, _progressReporter, _cancellationToken)
    End Sub
    Private Sub OnOptionsUpdated(optionName As String)
        Try

            Select Case optionName
                ' A data-center change moves both the authentication URL and the RTD URL, and
                ' forces a new sign-in.
                Case "QuoteMediaDataCenter"
                    _authenticationProvider.WithAuthenticationUrl(AuthUrl).ForceAuthenticate()
                    _rtdClient.WithUrl(RTDUrl)

                ' A password change forces a new sign-in but leaves the URLs as they are. Other
                ' option names are ignored.
                Case "QuoteMediaPassword"
                    _authenticationProvider.ForceAuthenticate()
            End Select
        Catch ex As Exception
            ' Errors are logged and not passed back to whoever raised OptionsChanged.
            Logging.LogMessageToFile(ex)
        End Try

    End Sub

    Public Overrides Function RunGroupCall() As Boolean

        Try

            ' No wait list reports failure; an empty one reports success without touching the
            ' stream.
            If APICallWaitList Is Nothing Then
                Return False
            End If

            If APICallWaitList.Count < 1 Then
                Return True
            End If

            For Each k As String In APICallWaitList.Keys

                ' Symbols ending in "00000000" are dropped and never fetched here.
                Dim Symbols As List(Of String) = APICallWaitList(k).Where(Function(x) Not x.EndsWith("00000000")).ToList

                Dim PieSymbolSets As New List(Of List(Of String))

                ' At or below MaxSymbolsPerCall, the whole list goes out as a single call.
                If Symbols.Count > MaxSymbolsPerCall Then

                    'Pie it
                    For i As Integer = 0 To Symbols.Count - 1 Step MaxSymbolsPerCall
                        ' Batch size is min(MaxSymbolsPerCall, symbols left). The inner
                        ' Symbols.Count - 1 term never lowers it here, because this branch needs
                        ' Count > MaxSymbolsPerCall. Example: 250 symbols at 100 per call gives i
                        ' = 0, 100, 200 and batches of 100, 100 and 50.
                        PieSymbolSets.Add(Symbols.GetRange(i, Math.Min(Math.Min(MaxSymbolsPerCall, Symbols.Count - 1), Symbols.Count - i)))
                    Next

                Else

                    PieSymbolSets.Add(Symbols)

                End If

                ' The stream is stopped before each group's batch fetch and started again
                ' afterwards, so it restarts once per wait-list key. It is started again even
                ' when the fetch throws.
                StopStreaming()

                Try
                    GetQuotesToCache(PieSymbolSets) 'Send to cache
                Finally
                    StartStreaming()
                End Try

            Next

            Return True

        Catch ex As Exception

            Logging.LogMessageToFile(ex)
            Return False

        Finally

            ' The wait list is cleared on every exit, including after an exception, so symbols
            ' from a failed run are not retried by this call.
            APICallWaitListReset()

        End Try

    End Function

    Private Sub GetQuotesToCache(ByRef calls As List(Of List(Of String)))

        ' Parallel.ForEach runs GetQuotes on several threads, so results are collected in a
        ' thread-safe queue. The queue order follows completion order, not batch order.
        Dim quotes As New ConcurrentQueue(Of Dictionary(Of String, Dictionary(Of String, String)))

        ' If any batch throws, Parallel.ForEach raises an AggregateException once all batches
        ' finish. The cache loop below is then skipped, so nothing from this run is cached.
        Parallel.ForEach(calls, Sub(x)

                                    quotes.Enqueue(GetQuotes(x.ToArray))

                                End Sub)

        ' Cache writes happen only here, on the calling thread, after every request has finished.
        For Each quoteSet As Dictionary(Of String, Dictionary(Of String, String)) In quotes

            For Each symbolFields As KeyValuePair(Of String, Dictionary(Of String, String)) In quoteSet

                For Each field As KeyValuePair(Of String, String) In symbolFields.Value

                    AddToCache(symbolFields.Key, field.Key, field.Value)

                Next

            Next
        Next
    End Sub

    ''' <summary>
    ''' All symbols go out in one request, joined with commas. The result maps the upper-cased
    ''' symbol to a map of upper-cased field name to text value.
    ''' </summary>
    Private Function GetQuotes(ParamArray symbols As String()) As Dictionary(Of String, Dictionary(Of String, String))

        Dim quotes As New Dictionary(Of String, Dictionary(Of String, String))

        Dim xDoc As New XmlDocument
        Dim sid As String = _authenticationProvider.GetSid()
        ' A new SID is requested from the shared authentication provider on every call.
        Dim url As String = String.Format("{0}getQuotes.xml?webmasterId={1}&sid={2}&symbols={3}", ApiUrl, My.Settings.qm_webmaster_id, sid, String.Join(",", symbols.Select(Function(x) HttpUtility.UrlEncode(x))))

        xDoc.Load(GetSecureXDocument(url).CreateReader())

        For Each symbol As XmlNode In xDoc.SelectNodes("/results/quote")

            Try

                ' The key comes from the symbolstring attribute in the response, not from the
                ' requested text. Cache keys therefore follow the service's spelling, upper-cased.
                Dim symstr As String = symbol.Attributes.ItemOf("symbolstring").Value.ToUpper

                ' A symbol repeated in the response makes Add throw. The outer Catch logs it, and
                ' the first entry for that symbol is kept.
                quotes.Add(symstr.ToUpper, New Dictionary(Of String, String))

                ' Only grandchildren of each quote element are read. Each one stores the value of
                ' its first child node, so leaf elements give their text.
                For Each section As XmlNode In symbol

                    For Each field As XmlNode In section.ChildNodes

                        ' Children of a DIVIDEND element are flattened into the same map as the
                        ' other fields. A name clash there throws outside the inner Try, so the
                        ' remaining fields of that symbol are skipped.
                        If field.Name.ToUpper = "DIVIDEND" Then
                            For Each dividendField As XmlNode In field.ChildNodes
                                If dividendField.HasChildNodes Then quotes(symstr).Add(dividendField.Name.ToUpper, dividendField.FirstChild.Value)
                            Next
                        End If

                        ' The DIVIDEND element itself also reaches this Add. Its first child is an
                        ' element, whose Value is Nothing, so that key holds Nothing.
                        Try

                            ' A field name repeated within one quote makes Add throw. The message
                            ' box reports it, the first value is kept, and reading continues with
                            ' the next field.
                            If field.HasChildNodes Then quotes(symstr).Add(field.Name.ToUpper, field.FirstChild.Value)

                        Catch ex As Exception

                            MsgBox(ex.Message)

                        End Try

                    Next

                Next

            Catch ex As Exception

                Logging.LogMessageToFile(ex)

            End Try

        Next

        Return quotes

    End Function

    ''' <summary>
    ''' Setting SecurityProtocol to Tls12 is process-wide. It applies to every later connection in
    ''' the add-in, not only this request.
    ''' </summary>
    Private Function GetSecureXDocument(url As String) As XDocument

        'Fix for new SSL/TLS security settings by vendor
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Using client As New WebClient()

            client.Headers.Add("Content-Type", "application/xml")

            Using stream As System.IO.Stream = client.OpenRead(url)
                ' The response stream is closed when the Using block ends, after the whole document
                ' has been loaded into memory.
                Return XDocument.Load(stream)
            End Using
        End Using

    End Function

    Public Overrides Function GetFromCache(Symbol As String, Metric As String) As Object

        Try

            Dim Value As Object = MyBase.GetFromCache(Symbol, Metric)

            ' Metrics whose name contains "percent", in any case, are returned as fractions: a
            ' cached 2.5 becomes 0.025. RTD values read through RTDCacheGet are not scaled.
            If Metric.ToLower.Contains("percent") AndAlso IsNumeric(Value) Then Value = Value / 100

            Return Value

        Catch ex As Exception

            Logging.LogMessageToFile(ex)
            ' Any failure while reading the cache yields Nothing instead of an exception.
            Return Nothing

        End Try

    End Function

    Public Overrides Function GetList(Method As String, ParamArray Args() As String) As DataTable
        Try
            Dim request = _requestFactory.CreateRequest(Method)

            ' Args are read as name/value pairs. ("symbol", "MSFT", "interval", "5") sets two
            ' arguments, and an unpaired trailing name is ignored.
            For index = 0 To Args.Count - 2 Step 2
                request.WithArgument(Args(index), Args(index + 1))
            Next

            Return request.GetData
        Catch ex As Exception
            Logging.LogMessageToFile(ex.InnerException)
            Logging.LogMessageToFile(ex.Message)
            Logging.LogMessageToFile(ex.Source)
            Logging.LogMessageToFile(ex.StackTrace)
            Logging.LogMessageToFile(ex.ToString())
            ' On failure the caller gets a one-row table with an "Error" column holding the
            ' message, not Nothing. A formula therefore shows the error text.
            Dim dt As New System.Data.DataTable
            dt.Columns.Add("Error", GetType(String))
            Dim row1 As System.Data.DataRow = dt.NewRow
            row1.Item("Error") = ex.Message
            dt.Rows.Add(row1)
            Return dt
        End Try
    End Function

    Public Function IsCredentialsValid(Optional user As String = Nothing, Optional pass As String = Nothing) As Boolean

        Try

            ' A fresh base provider is built, outside the decorator chain this class uses, and
            ' forced to sign in with the given user and password. Nothing values are passed
            ' through as given.
            Dim auth As IAuthenticationProvider = New QuoteMediaAuthenticationProvider(_applicationOptions).WithAuthenticationUrl(AuthUrl).WithUser(user).WithPassword(pass)
            auth.ForceAuthenticate()

            Return auth.IsSessionValid(Nothing)

        Catch ex As Exception

            Logging.LogMessageToFile(ex)

            ' Any sign-in failure reports the credentials as invalid.
            Return False

        End Try

    End Function

    Public Overrides Function ConvertCurrenciesString(currencies As String) As String

        If String.IsNullOrWhiteSpace(currencies) Then Return currencies

        ' A leading "$" marks the string as already converted.
        If currencies.First = "$" Then Return currencies

        Dim iIndexOfX As Integer? = currencies.IndexOf("=X")

        ' "=X" must have at least one character before it: "EURUSD=X" becomes "$EURUSD". A string
        ' that starts with "=X", or has no "=X", is returned as is.
        If iIndexOfX > 0 Then

            Return String.Format("${0}", currencies.Substring(0, iIndexOfX))

        Else

            Return currencies

        End If

    End Function

    Public Overrides Function ConvertOptionsString(options As String) As String

        If String.IsNullOrWhiteSpace(options) Then Return options

        ' Strings of 15 characters or fewer, or starting with "@", are passed through unchanged.
        If options.Length <= 15 OrElse options.First = "@" Then Return options

        ' When there is no digit, Regex.Match fails and Index is 0, so such strings are also
        ' returned unchanged by the next check.
        Dim iIndexOfNumber As Integer? = Text.RegularExpressions.Regex.Match(options, "\d").Index

        ' A digit at position 0 also counts as not convertible.
        If iIndexOfNumber < 1 Then Return options

        Dim sReturn As String = XLLBrokersAdditionalModule.XLLContainer.OptionSymbolConvert(options, "", "qm")

        Debug.WriteLine(String.Format("{0}", sReturn))

        Return String.Format("{0}", sReturn)

    End Function

    Public Overrides Function ConvertInternationalString(international As String) As String

        ' Blank input is returned unchanged; anything else is mapped through qm_symbol.
        If String.IsNullOrWhiteSpace(international) Then Return international

        Return publicvars.qm_symbol(international)

    End Function

    Public Overrides Sub StartStreaming()

        ' The authentication URL and the RTD URL are re-applied from the current options before
        ' every stream start.
        _authenticationProvider.WithAuthenticationUrl(AuthUrl)
        _rtdClient.WithUrl(RTDUrl).StartStream()

    End Sub

    Public Overrides Sub RTDUnsubscribeAll()
        _rtdClient.Clear()
    End Sub

    Private Sub RTDSubscribeSymbols(ParamArray symbols As String())

        _rtdClient.Subscribe(symbols)

    End Sub

    Public Overrides Sub StopStreaming()
        _rtdClient.StopStream()
    End Sub

    Public Overrides Function RTDCacheGet(Symbol As String, Metric As String) As Object
        Return _rtdClient.GetValue(Of Object)(Symbol, Metric)
    End Function

    Public Overrides Sub QueueRTDSymbols(ParamArray symbols() As String)

        _rtdClient.Queue(symbols)

    End Sub

    Public Overrides Function IsRTDSymbolQueued(symbol As String) As Boolean

        Return _rtdClient.IsQueued(symbol)

    End Function

    Public Function GetLast(symbol As String) As Double? Implements IDataSeller.GetLast
        ' HasValue is checked first, so a field not yet received gives Nothing rather than a
        ' default 0.
        If _rtdClient.HasValue(symbol, "last") Then
            Return _rtdClient.GetValue(Of Double)(symbol, "last")
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCurrentTimeStamp(symbol As String) As Date? Implements IDataSeller.GetCurrentTimeStamp
        If _rtdClient.HasValue(symbol, "timestamp") Then
            ' The timestamp is held as Unix time and converted to a Date on read.
            Dim value As Long = _rtdClient.GetValue(Of Long)(symbol, "timestamp")
            Return value.ConvertUnixTimeToDate()
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCurrentOpen(symbol As String) As Double? Implements IDataSeller.GetCurrentOpen
        If _rtdClient.HasValue(symbol, "open") Then
            Return _rtdClient.GetValue(Of Double)(symbol, "open")
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCurrentHigh(symbol As String) As Double? Implements IDataSeller.GetCurrentHigh
        If _rtdClient.HasValue(symbol, "high") Then
            Return _rtdClient.GetValue(Of Double)(symbol, "high")
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCurrentLow(symbol As String) As Double? Implements IDataSeller.GetCurrentLow
        If _rtdClient.HasValue(symbol, "low") Then
            Return _rtdClient.GetValue(Of Double)(symbol, "low")
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCurrentClose(symbol As String) As Double? Implements IDataSeller.GetCurrentClose
        If _rtdClient.HasValue(symbol, "close") Then
            Return _rtdClient.GetValue(Of Double)(symbol, "close")
        Else
            Return Nothing
        End If
    End Function

    Public Function GetCurrentVolume(symbol As String) As Double? Implements IDataSeller.GetCurrentVolume
        If _rtdClient.HasValue(symbol, "volume") Then
            Return _rtdClient.GetValue(Of Double)(symbol, "volume")
        Else
            Return Nothing
        End If
    End Function

    Public Function GetOhlcHistory(symbol As String, timeFrame As Integer) As OpenHighLowCloseModel() Implements IDataSeller.GetOhlcHistory
        AsyncWorker.EnsureSynchronizationContextExists()
        ' The Integer timeFrame is converted to text to fit the String ParamArray of GetList.
        Dim dataTable As DataTable = GetList("getIntervals", "symbol", symbol, "interval", timeFrame)
        ' A failed request comes back as GetList's one-row Error table, which holds no bars.
        If dataTable Is Nothing OrElse dataTable.Columns.Contains("Error") Then
            Return Nothing
        Else
            Return dataTable.AsEnumerable().[Select](Function(x) New OpenHighLowCloseModel(x)).ToArray
        End If
    End Function

    Public Function GetRtdSymbolStatus(symbol As String) As SymbolStatus Implements IDataSeller.GetRtdSymbolStatus

        Return _rtdClient.GetSymbolStatus(symbol)

    End Function

    Public ReadOnly Property IsRefreshingRTDSymbols As Boolean Implements IDataSeller.IsRefreshingRTDSymbols
        Get
            Return _rtdClient.IsSymbolsRefreshing
        End Get
    End Property

    Public Sub SubmitRequest(symbol As String) Implements IDataSeller.SubmitRequest
        _rtdClient.SubmitRequest(symbol)
    End Sub

End Class
