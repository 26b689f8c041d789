Imports System.Globalization
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports CyraDor
Imports Pelteren.Common

''' <summary>
''' QuoteMedia streaming: a caller's DSQuoteMedia, and the add-in's RTD topics RealTime and RealTimeIndicator (reached
''' through the Excel stand-in's RTD with ProgId "cyrador.quotestrtd"), against the market-data stream of the QuoteMedia
''' replacement in the Pelteren stand-in program: its ticks (stream.csv), tick interval and symbol limit
''' (streamsettings.txt) and 1-minute bars (getIntervals.xml) in Data/quotemedia. The program runs once for the class.
''' </summary>
Public Class StreamingTests
    Implements IClassFixture(Of RunningPelterenProgram), IDisposable

    Private Shared ReadOnly Vars As Type = GetType(AddinModule).Assembly.GetType("CyraDor.publicvars")
    Private ReadOnly _server As RunningPelterenProgram
    Private ReadOnly _folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "streaming-" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly _sellers As New List(Of DSQuoteMedia)
    Private ReadOnly _previous As Object() = {Vars.GetField("QuoteMedia").GetValue(Nothing), Vars.GetField("DataSellers").GetValue(Nothing)}
    Private ReadOnly _interval As Integer

    Public Sub New(server As RunningPelterenProgram)
        _server = server
        _interval = CInt(File.ReadAllLines(Path.Combine(server.Data, "quotemedia", "streamsettings.txt")).Single(Function(l) l.StartsWith("interval=")).Substring(9))
        Dim app = Host.App
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each created In _sellers
            created.StopStreaming()
        Next
        App.RTD.RestartServers()
        Vars.GetField("QuoteMedia").SetValue(Nothing, _previous(0))
        Vars.GetField("DataSellers").SetValue(Nothing, _previous(1))
        Directory.Delete(_folder, True)
    End Sub

    ' A caller's seller, with an options file pointing at the replacement; the first user of users.csv by default.
    Private Function Seller(Optional user As String = Nothing, Optional password As String = Nothing) As DSQuoteMedia
        Dim known = File.ReadAllLines(Path.Combine(_server.Data, "quotemedia", "users.csv"))(1).Split(","c)
        Dim optionsFile = Path.Combine(_folder, Guid.NewGuid().ToString("N") & ".json")
        File.WriteAllText(optionsFile, $"{{""QuoteMediaHost"": ""{_server.Url}quotemedia/"", ""StaticAppSettingsUrl"": ""{_server.Url}pelteren/staticappsettings/"",
            ""QuoteMediaWebMasterId"": ""1001"", ""PelteRenUsername"": ""caller@example.com"", ""QuoteMediaUser"": ""{If(user, known(0))}"", ""QuoteMediaPassword"": ""{If(password, known(1))}""}}")
        Dim options As New FileApplicationOptions()
        options.Load(optionsFile)
        Dim created As New DSQuoteMedia(options, CancellationToken.None)
        _sellers.Add(created)
        Return created
    End Function

    ' As startup does in settings mode: the seller becomes the add-in's QuoteMedia and its only data seller.
    Private Function AddinSeller() As DSQuoteMedia
        Dim created = Seller()
        Vars.GetField("QuoteMedia").SetValue(Nothing, created)
        Vars.GetField("DataSellers").SetValue(Nothing, New List(Of DataSeller) From {created})
        Return created
    End Function

    ' The recorded ticks of a symbol, as column name to text.
    Private Function Ticks(symbol As String) As List(Of Dictionary(Of String, String))
        Dim lines = File.ReadAllLines(Path.Combine(_server.Data, "quotemedia", "stream.csv"))
        Dim names = lines(0).Split(","c)
        Return lines.Skip(1).Select(Function(l) names.Zip(l.Split(","c), Function(n, v) (n, v)).ToDictionary(Function(p) p.n, Function(p) p.v)).
            Where(Function(t) t("symbol") = symbol).ToList()
    End Function

    Private Shared Function Number(text As String) As Double
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    ' Runs the message loop until the condition holds, for at most 15 seconds (or the given seconds).
    Private Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 15) As Boolean
        Dim until = Date.Now.AddSeconds(seconds)
        Do
            If condition() Then Return True
            Application.DoEvents()
            Thread.Sleep(50)
        Loop While Date.Now < until
        Return False
    End Function

    ' Waits until the seller has cached two different ticks of the symbol.
    Private Shared Function Streams(seller As DSQuoteMedia, symbol As String) As Boolean
        Dim seen As New HashSet(Of Object)
        Return WaitFor(Function()
                           Dim stamp = seller.RTDCacheGet(symbol, "timestamp")
                           If stamp IsNot Nothing Then seen.Add(stamp)
                           Return seen.Count > 1
                       End Function)
    End Function

    <Fact>
    Public Sub ACallersSellerStreamsTheRecordedTicksUntilItStops()
        Dim seller = Me.Seller()
        seller.QueueRTDSymbols("MSFT", "AAPL", "NOSUCH")
        seller.SubmitRequest("MSFT")
        seller.StartStreaming()
        Assert.True(Streams(seller, "MSFT"))
        Assert.True(Streams(seller, "AAPL"))
        Assert.True(WaitFor(Function() seller.GetRtdSymbolStatus("NOSUCH") = SymbolStatus.Invalid))
        seller.StopStreaming()
        Dim stamps = {"MSFT", "AAPL"}.Select(Function(s) CLng(seller.RTDCacheGet(s, "timestamp"))).ToArray()
        Thread.Sleep(3 * _interval)
        For Each symbol In {"MSFT", "AAPL"}
            Dim stamp As Long = seller.RTDCacheGet(symbol, "timestamp")
            Assert.Equal(stamps(If(symbol = "MSFT", 0, 1)), stamp)
            Dim tick = Ticks(symbol).Single(Function(t) t("timestamp") = stamp.ToString(CultureInfo.InvariantCulture))
            Assert.Equal(Number(tick("last")), seller.GetLast(symbol).Value)
            Assert.Equal(Number(tick("open")), seller.GetCurrentOpen(symbol).Value)
            Assert.Equal(Number(tick("high")), seller.GetCurrentHigh(symbol).Value)
            Assert.Equal(Number(tick("low")), seller.GetCurrentLow(symbol).Value)
            Assert.Equal(Number(tick("close")), seller.GetCurrentClose(symbol).Value)
            Assert.Equal(Number(tick("volume")), seller.GetCurrentVolume(symbol).Value)
            Assert.Equal(DateTimeOffset.FromUnixTimeMilliseconds(CLng(tick("timestamp"))).LocalDateTime, seller.GetCurrentTimeStamp(symbol).Value)
        Next
    End Sub

    ' As startup does: the stream fields' symbols are queued (here by a first request each), then the stream starts.
    ' streamsettings.txt allows two symbols a connection, so the third valid one is rejected.
    <Fact>
    Public Sub RequestStreamValueAnswersFromTheRealTimeTopic()
        Dim seller = AddinSeller()
        Dim ask = Function(symbol As String) seller.RequestStreamValue("last", symbol)
        AnswerMessageBoxes(Sub()
                               For Each symbol In {"MSFT", "AAPL", "IBM", "NOSUCH"}
                                   ask(symbol)
                               Next
                               seller.StartStreaming()
                               Dim last As Object = Nothing
                               Assert.True(WaitFor(Function()
                                                       last = ask("MSFT")
                                                       Return TypeOf last Is Double
                                                   End Function))
                               Assert.Contains(CDbl(last), Ticks("MSFT").Select(Function(t) Number(t("last"))))
                               Assert.Equal("Symbols limit is exceeded", ask("IBM"))
                               Assert.Equal("NA", ask("NOSUCH"))
                           End Sub)
    End Sub

    ' The indicators over MSFT's candles: the 1-minute bars of getIntervals.xml, and those bars merged by 5 minutes
    ' (the last close of each), worked out here from each indicator's definition.
    <Fact>
    Public Sub RealTimeIndicatorGivesTheFormulaOverTheCandlesCloses()
        Const Period As Integer = 3
        Dim seller = AddinSeller()
        Dim cache As New CandleAutoUpdatingCache(seller)
        Dim container = GetType(AddinModule).Assembly.GetType("CyraDor.IndicatorContainer")
        cache.StartUpdate()
        container.GetMethod("InitIndicators").Invoke(Nothing, {cache, New IndicatorFactory(seller, cache)})
        Dim bars = XDocument.Load(Path.Combine(_server.Data, "quotemedia", "getIntervals.xml")).Root.<results>.Where(Function(r) r.@symbol = "MSFT").<intraday>.<interval>.
            Select(Function(i) (At:=Date.Parse(i.@startdatetime, CultureInfo.InvariantCulture), Close:=Number(i.<close>.Value))).OrderBy(Function(b) b.At).ToList()
        Dim closes As New Dictionary(Of Integer, Double()) From {
            {1, bars.Select(Function(b) b.Close).ToArray()},
            {5, bars.GroupBy(Function(b) b.At.AddMinutes(-(b.At.Minute Mod 5))).Select(Function(g) g.Last().Close).ToArray()}}
        Dim cases = From name In {"SimpleMovingAverage", "ExponentialMovingAverage", "RelativeStrengthIndex"} From minutes In closes.Keys Select (name, minutes)
        Dim rtd = Function(name As String, minutes As Integer) App.WorksheetFunction.RTD("cyrador.quotestrtd", "", "RealTimeIndicator", name, "0", "MSFT", minutes.ToString(), Period.ToString())
        Try
            AnswerMessageBoxes(Sub()
                                   For Each c In cases
                                       rtd(c.name, c.minutes)
                                   Next
                                   For Each c In cases
                                       Dim expected = Indicator(c.name, closes(c.minutes), Period)
                                       Dim value As Object = Nothing
                                       WaitFor(Function()
                                                   value = rtd(c.name, c.minutes)
                                                   Return TypeOf value Is Double AndAlso Math.Abs(value - expected) < 0.000000001
                                               End Function)
                                       Assert.True(TypeOf value Is Double AndAlso Math.Abs(value - expected) < 0.000000001, $"{c.name} on {c.minutes}-minute candles: {value}, not {expected}")
                                   Next
                               End Sub)
        Finally
            container.GetMethod("DisposeIndicators").Invoke(Nothing, Nothing)
        End Try
    End Sub

    ' The newest value of the indicator over closes (oldest first), as TA-Lib defines it.
    Private Shared Function Indicator(name As String, x As Double(), p As Integer) As Double
        Select Case name
            Case "SimpleMovingAverage"
                Return x.Skip(x.Length - p).Average()
            Case "ExponentialMovingAverage"
                ' Seeded with the mean of the first p closes, then smoothed by 2 / (p + 1).
                Dim ema = x.Take(p).Average()
                For Each v In x.Skip(p)
                    ema += 2 / (p + 1) * (v - ema)
                Next
                Return ema
            Case Else
                ' Wilder's averages of gains and losses, seeded with the means of the first p changes.
                Dim changes = x.Skip(1).Select(Function(v, i) v - x(i)).ToArray()
                Dim gain = changes.Take(p).Sum(Function(c) Math.Max(c, 0)) / p, loss = changes.Take(p).Sum(Function(c) Math.Max(-c, 0)) / p
                For Each c In changes.Skip(p)
                    gain = (gain * (p - 1) + Math.Max(c, 0)) / p
                    loss = (loss * (p - 1) + Math.Max(-c, 0)) / p
                Next
                Return 100 * gain / (gain + loss)
        End Select
    End Function

    ' What the RealTime topic answers by status: Offline (queued, not yet subscribed) with nothing cached "Please
    ' Refresh"; Online with the field not streamed "NA". A refused sign-in leaves the symbols Offline.
    <Fact>
    Public Sub TheSymbolsStatusDecidesTheRealTimeAnswer()
        Dim seller = AddinSeller()
        AnswerMessageBoxes(Sub()
                               Assert.Equal("Please Refresh", seller.RequestStreamValue("last", "AAPL"))
                               Assert.Equal(SymbolStatus.Offline, seller.GetRtdSymbolStatus("AAPL"))
                               seller.StartStreaming()
                               Assert.True(Streams(seller, "AAPL"))
                               Assert.True(WaitFor(Function() seller.GetRtdSymbolStatus("AAPL") = SymbolStatus.Online))
                               Assert.Equal("NA", seller.RequestStreamValue("beta", "AAPL"))
                           End Sub)
        Dim refused = Me.Seller("trader", "wrong")
        refused.QueueRTDSymbols("MSFT")
        refused.StartStreaming()
        Thread.Sleep(3 * _interval)
        Assert.Equal(SymbolStatus.Offline, refused.GetRtdSymbolStatus("MSFT"))
        Assert.Null(refused.RTDCacheGet("MSFT", "last"))
    End Sub

    ' Fields whose name holds "percent" come as fractions, others as streamed.
    <Fact>
    Public Sub PercentFieldsComeAsFractions()
        Dim seller = Me.Seller()
        seller.QueueRTDSymbols("MSFT")
        seller.StartStreaming()
        Assert.True(Streams(seller, "MSFT"))
        seller.StopStreaming()
        Dim tick = Ticks("MSFT").Single(Function(t) t("timestamp") = seller.RTDCacheGet("MSFT", "timestamp").ToString())
        Assert.Equal(Number(tick("percentagechange")) / 100, seller.RTDCacheGet("MSFT", "PercentageChange"))
        Assert.Equal(Number(tick("change")), seller.RTDCacheGet("MSFT", "change"))
    End Sub

    ' The garbage collector (a pass every 10 seconds) subscribes a symbol queued while streaming, also after a call
    ' that had nothing to do: a Subscribe of symbols already online, an unsubscribe of all with none left.
    <Fact>
    Public Sub QueuedSymbolsAreSubscribedAfterCallsWithNothingToDo()
        Dim seller = Me.Seller()
        Dim client As IRtdClient = GetType(DSQuoteMedia).GetField("_rtdClient", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(seller)
        seller.QueueRTDSymbols("MSFT")
        seller.StartStreaming()
        Assert.True(WaitFor(Function() seller.GetRtdSymbolStatus("MSFT") = SymbolStatus.Online))
        client.Subscribe("MSFT")
        seller.QueueRTDSymbols("AAPL")
        Assert.True(WaitFor(Function() seller.GetRtdSymbolStatus("AAPL") = SymbolStatus.Online, 25), "after a Subscribe of online symbols")
        seller.RTDUnsubscribeAll()
        seller.RTDUnsubscribeAll()
        seller.QueueRTDSymbols("AAPL")
        Assert.True(WaitFor(Function() seller.GetRtdSymbolStatus("AAPL") = SymbolStatus.Online, 25), "after an unsubscribe of none")
    End Sub

    ' Stopped and started again, the cache loads what is subscribed; disposed while a pass fetches history (where a
    ' fetch pumps messages, e.g. a form closing), the pass ends without an error.
    <Fact>
    Public Sub TheCacheUpdatesAfterARestartAndEndsQuietlyWhenDisposedInAPass()
        Dim key As New CandleStickKey("X", 1)
        Dim cache As New CandleAutoUpdatingCache(New Recorded With {.Now = Date.Now})
        cache.Subscribe(key)
        cache.StartUpdate()
        cache.StopUpdate()
        cache.StartUpdate()
        Try
            Assert.True(WaitFor(Function() cache.GetValue(key) IsNot Nothing))
        Finally
            cache.Dispose()
        End Try
        Dim history = New Recorded With {.Now = Date.Now}
        Dim disposed As New CandleAutoUpdatingCache(history)
        Dim fetched = False
        history.Fetching = Sub()
                               fetched = True
                               disposed.Dispose()
                           End Sub
        disposed.Subscribe(key)
        disposed.StartUpdate()
        Assert.True(WaitFor(Function() fetched))
    End Sub

    ' The cache's candles start on their interval: history bars stamped within their minute, and the current candle
    ' from the stream's time. A symbol with no history leaves the other keys loading.
    <Fact>
    Public Sub CandlesAreSnappedToTheirInterval()
        Dim now = Date.Now
        Dim history = New Recorded With {.Now = now}
        Dim cache As New CandleAutoUpdatingCache(history)
        For Each key In {New CandleStickKey("X", 1), New CandleStickKey("NONE", 5), New CandleStickKey("X", 5)}
            cache.Subscribe(key)
        Next
        cache.StartUpdate()
        Try
            For Each minutes In {1, 5}
                Dim start = now.AddTicks(-(now.Ticks Mod TimeSpan.FromMinutes(minutes).Ticks))
                Assert.True(WaitFor(Function() If(cache.GetValue(New CandleStickKey("X", minutes))?.FirstOrDefault()?.Date, Date.MinValue) = start), $"{minutes} minutes")
                Assert.All(cache.GetValue(New CandleStickKey("X", minutes)), Sub(c) Assert.Equal(0, c.Date.Ticks Mod TimeSpan.FromMinutes(minutes).Ticks))
            Next
        Finally
            cache.Dispose()
        End Try
    End Sub

    ' A data seller with 1-minute bars of X over the last 20 minutes, each stamped 17 seconds into its minute, and X's
    ' current quote at Now; no history for other symbols. Fetching, if set, runs at each history fetch.
    Private Class Recorded
        Implements IDataSeller

        Public Now As Date
        Public Fetching As Action

        Public Function GetOhlcHistory(symbol As String, timeFrame As Integer) As OpenHighLowCloseModel() Implements IDataSeller.GetOhlcHistory
            Fetching?.Invoke()
            If symbol <> "X" Then Return Nothing
            Dim minute = Now.AddTicks(-(Now.Ticks Mod TimeSpan.TicksPerMinute))
            Return Enumerable.Range(1, 20).Reverse().Select(Function(k) New OpenHighLowCloseModel(minute.AddMinutes(-k).AddSeconds(17), 10 + k, 11 + k, 9 + k, 10.5 + k, 100)).ToArray()
        End Function

        Public Function GetLast(symbol As String) As Double? Implements IDataSeller.GetLast
            Return 12
        End Function

        Public Function GetCurrentTimeStamp(symbol As String) As Date? Implements IDataSeller.GetCurrentTimeStamp
            Return Now
        End Function

        Public Function GetCurrentOpen(symbol As String) As Double? Implements IDataSeller.GetCurrentOpen
            Return Nothing
        End Function

        Public Function GetCurrentHigh(symbol As String) As Double? Implements IDataSeller.GetCurrentHigh
            Return Nothing
        End Function

        Public Function GetCurrentLow(symbol As String) As Double? Implements IDataSeller.GetCurrentLow
            Return Nothing
        End Function

        Public Function GetCurrentClose(symbol As String) As Double? Implements IDataSeller.GetCurrentClose
            Return Nothing
        End Function

        Public Function GetCurrentVolume(symbol As String) As Double? Implements IDataSeller.GetCurrentVolume
            Return Nothing
        End Function

        Public Function GetRtdSymbolStatus(symbol As String) As SymbolStatus Implements IDataSeller.GetRtdSymbolStatus
            Return SymbolStatus.Online
        End Function

        Public ReadOnly Property IsRefreshingRTDSymbols As Boolean Implements IDataSeller.IsRefreshingRTDSymbols

        Public Sub SubmitRequest(symbol As String) Implements IDataSeller.SubmitRequest
        End Sub
    End Class

End Class
