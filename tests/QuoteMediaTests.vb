Imports System.Globalization
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports CyraDor
Imports Newtonsoft.Json.Linq
Imports Pelteren.Common
Imports Pelteren.Common.Pelteren.Common.CloudStorage

''' <summary>
''' The QuoteMedia data seller as a caller uses it: New DSQuoteMedia(options, token) with an options file pointing
''' at the replacement in the Pelteren stand-in program (QuoteMediaHost, StaticAppSettingsUrl). The program runs
''' once for the class, since the add-in keeps sids per address and user for the whole process (a failed sign-in
''' through a data seller keeps no sid for a while: those use the user "trader", or end with a good one).
''' </summary>
Public Class QuoteMediaTests
    Implements IClassFixture(Of RunningPelterenProgram), IDisposable

    Private Shared ReadOnly SidFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QuoteMedia", "shared_sid_storage.json")
    Private Shared ReadOnly PublicQuoteMedia As Reflection.FieldInfo = GetType(AddinModule).Assembly.GetType("CyraDor.publicvars").GetField("QuoteMedia")
    Private ReadOnly _server As RunningPelterenProgram
    Private ReadOnly _folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "quotemedia-" & Guid.NewGuid().ToString("N"))).FullName
    Private ReadOnly _sellers As New List(Of DSQuoteMedia)
    Private ReadOnly _user As String()
    Private ReadOnly _previousQuoteMedia As Object = PublicQuoteMedia.GetValue(Nothing)
    Private ReadOnly _changedFiles As New Dictionary(Of String, String)

    Public Sub New(server As RunningPelterenProgram)
        _server = server
        _user = File.ReadAllLines(Path.Combine(server.Data, "quotemedia", "users.csv"))(1).Split(","c)
        Dim app = Host.App
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each created In _sellers
            created.StopStreaming()
        Next
        PublicQuoteMedia.SetValue(Nothing, _previousQuoteMedia)
        For Each changed In _changedFiles
            File.WriteAllText(changed.Key, changed.Value)
        Next
        Directory.Delete(_folder, True)
    End Sub

    ' An options file for the user at the replacement, as a caller writes it; file gives its path.
    Private Function Options(user As String, password As String, Optional ByRef file As String = Nothing) As FileApplicationOptions
        file = Path.Combine(_folder, Guid.NewGuid().ToString("N") & ".json")
        System.IO.File.WriteAllText(file, $"{{""QuoteMediaHost"": ""{_server.Url}quotemedia/"", ""StaticAppSettingsUrl"": ""{_server.Url}pelteren/staticappsettings/"",
            ""QuoteMediaWebMasterId"": ""1001"", ""PelteRenUsername"": ""caller@example.com"", ""QuoteMediaUser"": ""{user}"", ""QuoteMediaPassword"": ""{password}""}}")
        Dim loaded As New FileApplicationOptions()
        loaded.Load(file)
        Return loaded
    End Function

    Private Function Seller(options As IApplicationOptions) As DSQuoteMedia
        Dim created As New DSQuoteMedia(options, CancellationToken.None)
        _sellers.Add(created)
        Return created
    End Function

    Private Function Seller() As DSQuoteMedia
        Return Seller(Options(_user(0), _user(1)))
    End Function

    ' The elements at a path under the data file's results for MSFT.
    Private Function Data(method As String, path As String) As IEnumerable(Of XElement)
        Return XDocument.Load(System.IO.Path.Combine(_server.Data, "quotemedia", method & ".xml")).Root.XPathSelectElements("results[@symbol='MSFT']/" & path)
    End Function

    ' The path of a data file of the replacement that the test changes; the file is put back when the test ends.
    Private Function DataFile(name As String) As String
        Dim file = System.IO.Path.Combine(_server.Data, "quotemedia", name)
        If Not _changedFiles.ContainsKey(file) Then _changedFiles(file) = System.IO.File.ReadAllText(file)
        Return file
    End Function

    ' Adds to the data file of a method the results for one more symbol.
    Private Sub AddResults(method As String, symbol As String, ParamArray elements As XElement())
        Dim file = DataFile(method & ".xml")
        Dim document = XDocument.Load(file)
        document.Root.Add(New XElement("results", New XAttribute("symbol", symbol), elements))
        document.Save(file)
    End Sub

    Private Shared Function Number(text As String) As Double
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    Private Shared Sub AssertError(message As String, table As DataTable)
        Assert.Equal({"Error"}, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({message}, table.AsEnumerable().Select(Function(r) r.Field(Of String)("Error")))
    End Sub

    <Fact>
    Public Sub ACallerWithTheOptionsIsActive()
        Assert.True(Seller().IsActive)
        Assert.False(Seller(Options("trader", "")).IsActive)
    End Sub

    <Fact>
    Public Sub GetHistoryGivesTheRowsOfEveryPage()
        Dim table = Seller().GetList("getHistory", "symbol", "MSFT")
        Assert.Equal(Data("getHistory", "history/eoddata").Select(Function(e) e.@date), table.AsEnumerable().Select(Function(r) r.Field(Of String)("date")))
        Assert.Equal(Data("getHistory", "history/eoddata/close").Select(Function(e) Number(e.Value)), table.AsEnumerable().Select(Function(r) r.Field(Of Double)("close")))
        Assert.All(table.AsEnumerable(), Sub(r) Assert.Equal("MSFT", r("symbolstring")))
    End Sub

    ' Each method's table: one row per element of its first path; the later paths fill the rows in order.
    <Theory>
    <InlineData("getIntervals", "intraday/interval/close", "close")>
    <InlineData("getOptionChain", "quote/contract/strike", "strike")>
    <InlineData("getOptionQuotes", "quote/greeks/delta", "delta")>
    <InlineData("getOptions", "quote/pricedata/last", "last")>
    <InlineData("getAnalyst", "analysts/hold", "hold")>
    Public Sub EachMethodGivesItsTable(method As String, path As String, column As String)
        Dim table = Seller().GetList(method, "symbol", "MSFT")
        Assert.Equal(Data(method, path).Select(Function(e) Number(e.Value)), table.AsEnumerable().Select(Function(r) r.Field(Of Double)(column)))
    End Sub

    <Fact>
    Public Sub HelpListsTheMethods()
        Dim seller = Me.Seller()
        Assert.Equal(seller.Functions.Select(Function(f) f.Name).OrderBy(Function(n) n), seller.GetList("help").AsEnumerable().Select(Function(r) r.Field(Of String)("Method")))
    End Sub

    <Fact>
    Public Sub AnArgumentTheMethodDoesNotTakeGivesTheErrorTable()
        AssertError("Argument interval is not valid.", Seller().GetList("getHistory", "symbol", "MSFT", "interval", "5"))
    End Sub

    <Fact>
    Public Sub AWrongPasswordGivesAnErrorNotAnException()
        AssertError("Invalid session id.", Seller(Options("trader", "wrong")).GetList("getHistory", "symbol", "MSFT"))
    End Sub

    <Fact>
    Public Sub IsCredentialsValidSignsIn()
        Dim seller = Me.Seller()
        Assert.True(seller.IsCredentialsValid(_user(0), _user(1)))
        Assert.False(seller.IsCredentialsValid(_user(0), _user(1) & "x"))
    End Sub

    <Fact>
    Public Sub RunGroupCallCachesTheQuotesOfTheWaitList()
        Dim seller = Me.Seller()
        seller.APICallWaitListAdd("MSFT")
        seller.APICallWaitListAdd("aapl", "last")
        Assert.True(seller.RunGroupCall())
        For Each quote In XDocument.Load(Path.Combine(_server.Data, "quotemedia", "getQuotes.xml")).Root.<results>.<quote>
            Dim symbol = quote.@symbolstring.ToLower()
            Assert.Equal(quote.<equityinfo>.<longname>.Value, seller.GetFromCache(symbol, "LongName"))
            Assert.Equal(Number(quote.<pricedata>.<last>.Value), seller.GetFromCache(symbol, "last"))
            Assert.Equal(Number(quote.<pricedata>.<changepercent>.Value) / 100, seller.GetFromCache(symbol, "changepercent"))
        Next
    End Sub

    <Fact>
    Public Sub GetOhlcHistoryGivesTheBars()
        Dim bars = Seller().GetOhlcHistory("MSFT", 1)
        Assert.Equal(Data("getIntervals", "intraday/interval").Select(Function(i) (Date.Parse(i.@startdatetime, CultureInfo.InvariantCulture), Number(i.<open>.Value), Number(i.<high>.Value), Number(i.<low>.Value), Number(i.<close>.Value), Number(i.<sharevolume>.Value))),
                     bars.Select(Function(b) (b.Date, b.Open, b.High, b.Low, b.Close, b.Volume)))
    End Sub

    <Fact>
    Public Sub TheFormattedOptionChainJoinsCallsAndPutsByExpiryAndStrike()
        PublicQuoteMedia.SetValue(Nothing, Seller())
        Dim table As DataTable = AddinModule.CurrentInstance.getFormattedOptionChain("MSFT")
        Dim quotes = Data("getOptionChain", "quote")
        Dim expected = From c In quotes.Where(Function(q) q.<contract>.<callput>.Value = "Call")
                       Join p In quotes.Where(Function(q) q.<contract>.<callput>.Value = "Put")
                       On New With {Key .E = c.<contract>.<expirydate>.Value, Key .S = c.<contract>.<strike>.Value} Equals New With {Key .E = p.<contract>.<expirydate>.Value, Key .S = p.<contract>.<strike>.Value}
                       Select (c.@symbolstring, p.@symbolstring, Number(p.<pricedata>.<delta>.Value))
        Assert.NotEmpty(expected)
        Assert.Equal(expected, table.AsEnumerable().Select(Function(r) (r.Field(Of String)("Symbol"), r.Field(Of String)("SymbolP"), r.Field(Of Double)("DeltaP"))))
    End Sub

    <Fact>
    Public Sub TheSettingsWindowTestsAndSavesTheCredentials()
        Dim file As String = Nothing
        Dim options = Me.Options("", "", file)
        PublicQuoteMedia.SetValue(Nothing, Seller(options))
        Dim storage As New QuoteMediaPasswordStorage(options)
        Dim window As New XtraSetting(options, storage)
        window.Show()
        Dim user = window.Controls.Find("qm_username", True)(0), password = window.Controls.Find("qm_password", True)(0)
        Dim click = Function(button As String) AnswerMessageBoxes(Sub() CType(window.Controls.Find(button, True)(0), Button).PerformClick())
        Try
            Assert.Equal({"Please enter user and password !"}, click("Button_QM_Test"))
            user.Text = _user(0)
            password.Text = _user(1) & "x"
            Assert.Equal({"Unable to authenticate."}, click("Button_QM_Test"))
            Assert.Equal({"Unable to authenticate."}, click("Button_QM_Save"))
            Assert.Equal("", storage.GetUserPasswordFromCloud(_user(0)))
            password.Text = _user(1)
            Assert.Equal({"Success!"}, click("Button_QM_Test"))
            Assert.Equal({"Saved"}, click("Button_QM_Save"))
            Assert.Contains($"""QuoteMediaPassword"": ""{_user(1)}""", System.IO.File.ReadAllText(file))
            Assert.Equal(_user(1), storage.GetUserPasswordFromCloud(_user(0)))
        Finally
            window.Close()
        End Try
    End Sub

    ' Each validator forwards an argument it lists, in the listed casing, and refuses one it does not list.
    <Theory>
    <InlineData(GetType(ValidateGetHistoryRequestDecorator), "ADJUSTMENTTYPE", "adjustmentType", "interval")>
    <InlineData(GetType(ValidateGetIntervalsRequestDecorator), "MARKETSESSION", "marketSession", "page")>
    <InlineData(GetType(ValidateGetOptionChainRequestDecorator), "STRIKEMIN", "strikeMin", "interval")>
    <InlineData(GetType(ValidateGetOptionQuotesRequestDecorator), "NEARMONEYPCT", "nearMoneyPct", "page")>
    <InlineData(GetType(ValidateGetOptionsRequestDecorator), "MARKIND", "markInd", "page")>
    <InlineData(GetType(ValidateGetAnalystRequestDecorator), "CURRENCYIND", "currencyInd", "page")>
    Public Sub EachValidatorTakesOnlyItsArguments(validator As Type, given As String, listed As String, refused As String)
        Dim forwarded As New Recorder
        Dim request As IDataSellerRequest = Activator.CreateInstance(validator, New Object() {forwarded})
        request.WithArgument(given, "1")
        Assert.Throws(Of ArgumentException)(Sub() request.WithArgument(refused, "1"))
        Assert.Equal({listed}, forwarded.Names)
    End Sub

    Private Class Recorder
        Implements IDataSellerRequest

        Public ReadOnly Names As New List(Of String)

        Public Sub WithArgument(argumentName As String, value As String) Implements IDataSellerRequest.WithArgument
            Names.Add(argumentName)
        End Sub

        Public Function GetData() As DataTable Implements IDataSellerRequest.GetData
            Return Nothing
        End Function
    End Class

    ' A page the caller names is the first one asked; the later pages follow into the same table.
    <Fact>
    Public Sub PagingStartsAtTheCallersPageAndMergesTheRest()
        Dim table = Seller().GetList("getHistory", "symbol", "MSFT", "page", "2")
        Dim later = XDocument.Load(Path.Combine(_server.Data, "quotemedia", "getHistory.xml")).Root.<results>.Where(Function(r) r.@page <> "1").<history>.<eoddata>
        Assert.Equal(later.Select(Function(e) e.@date), table.AsEnumerable().Select(Function(r) r.Field(Of String)("date")))
    End Sub

    ' Any failure gives the one-row Error table: a method the service answers with its error, a name no method has.
    <Fact>
    Public Sub FailuresGiveTheOneRowErrorTable()
        Dim seller = Me.Seller()
        AssertError("Method getQuotesMini is not available.", seller.GetList("getQuotesMini", "symbol", "MSFT"))
        AssertError("Sequence contains no elements", seller.GetList("noSuchMethod"))
    End Sub

    ' Numeric fields whose name holds "percent", in any case, come back divided by 100; other fields and text as cached.
    <Fact>
    Public Sub GetFromCacheGivesPercentFieldsAsFractions()
        Dim seller = Me.Seller()
        seller.AddToCache("PCT", "ChangePercent", "2.5")
        seller.AddToCache("PCT", "Change", "2.5")
        seller.AddToCache("PCT", "PercentNote", "n/a")
        Assert.Equal(0.025, seller.GetFromCache("pct", "changePERCENT"))
        Assert.Equal(2.5, seller.GetFromCache("pct", "change"))
        Assert.Equal("n/a", seller.GetFromCache("pct", "percentnote"))
    End Sub

    ' Each property the function names is found once, however deep it sits and however many of the function's paths
    ' the answer holds.
    <Fact>
    Public Sub GetRelevantJPropertiesFindsEachPropertyOnce()
        Dim answer = JObject.Parse("{""results"": {""quote"": {""symbolstring"": ""MSFT"", ""pricedata"": {""last"": {""value"": 415.9}}, ""fundamental"": {""pe"": {""value"": 35.2}}}}}")
        Dim found = Seller().GetRelevantJProperties(answer, New DataSellerFunction("getQuotes", {"results/quote/pricedata", "results/quote/fundamental"}, {"symbolstring", "value"}))
        Assert.Equal({"symbolstring:MSFT", "value:415.9", "value:35.2"}, found.Select(Function(p) p.Name & ":" & p.Value.ToString()))
    End Sub

    ' A value with characters that have a meaning in an address (here an ampersand) reaches the service as typed.
    <Fact>
    Public Sub ArgumentValuesReachTheServiceAsTyped()
        Dim history = Data("getHistory", "history").First()
        AddResults("getHistory", "AT&T", history)
        Dim table = Seller().GetList("getHistory", "symbol", "AT&T")
        Assert.Equal(history.<eoddata>.Select(Function(e) e.@date), table.AsEnumerable().Select(Function(r) r.Field(Of String)("date")))
    End Sub

    ' A bar the service sends without its volume is an error, not a bar with volume 0.
    <Fact>
    Public Sub ABarWithoutItsVolumeIsAnError()
        Dim intervals = Data("getIntervals", "intraday/interval").Take(2).Select(Function(i) New XElement(i)).ToArray()
        intervals(1).<sharevolume>.Remove()
        AddResults("getIntervals", "NOVOL", New XElement("intraday", New XAttribute("symbolstring", "NOVOL"), intervals))
        Assert.Throws(Of InvalidCastException)(Sub() Seller().GetOhlcHistory("NOVOL", 1))
    End Sub

    ' A group call whose quote request fails (the service answers with an error) still starts the stream again.
    <Fact>
    Public Sub AFailedGroupCallStartsTheStreamAgain()
        Dim seller = Me.Seller()
        seller.QueueRTDSymbols("MSFT")
        seller.StartStreaming()
        File.WriteAllText(DataFile("getQuotes.xml"), "<data>")
        seller.APICallWaitListAdd("MSFT")
        Assert.False(seller.RunGroupCall())
        Dim stamps As New HashSet(Of Object), until = Date.Now.AddSeconds(15)
        Do While stamps.Count < 2 AndAlso Date.Now < until
            Dim stamp = seller.RTDCacheGet("MSFT", "timestamp")
            If stamp IsNot Nothing Then stamps.Add(stamp)
            Application.DoEvents()
            Thread.Sleep(50)
        Loop
        Assert.Equal(2, stamps.Count)
    End Sub

    ' A new user signs in and gets the data while the shared sid file is empty, as when another Excel is writing it.
    <Fact>
    Public Sub ASignInWhileTheSharedSidFileIsEmptyGetsTheData()
        Dim user = "user" & Guid.NewGuid().ToString("N")
        File.AppendAllText(DataFile("users.csv"), $"{user},{user}-pass{vbLf}")
        Directory.CreateDirectory(Path.GetDirectoryName(SidFile))
        File.WriteAllText(SidFile, "")
        Dim table = Seller(Options(user, user & "-pass")).GetList("getHistory", "symbol", "MSFT")
        Assert.Equal(Data("getHistory", "history/eoddata").Select(Function(e) e.@date), table.AsEnumerable().Select(Function(r) r.Field(Of String)("date")))
    End Sub

End Class
