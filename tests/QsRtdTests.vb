Imports System.Globalization
Imports AddinExpress.MSO

''' <summary>
''' The qs* worksheet functions against the Pelteren stand-in program (the QS RTD server), which each test starts
''' on a copy of its data and stops after it (Dispose), so no Pelteren process outlives a test.
''' </summary>
Public Class QsRtdTests
    Implements IDisposable

    Private Const NoServer As String = "Cannot connect to the QS RTD server."
    Private Shared ReadOnly Port As String = PelterenProgram.FreePort()
    Private ReadOnly _server As New PelterenProgram
    Private ReadOnly _data As String = _server.Data

    Shared Sub New()
        Environment.SetEnvironmentVariable("PELTEREN_PORT", Port)
    End Sub

    <Fact>
    Public Sub QsFunctionsAnswerFromTheData()
        Start()
        Assert.Equal(Of Object)(CDbl(Data("MSFT:US", "Last Price")), Enter("Q1", "=qsLastPrice(""MSFT:US"")"))
        Assert.Equal(Data("MSFT:US", "Description"), Enter("Q1", "=qsName(""MSFT:US"")"))
        Assert.Equal("NA", Enter("Q1", "=qsLastPrice(""NOSUCH:US"")"))
    End Sub

    ' Option functions get the option symbol that qsOptionSymbol makes (qsOptionSymbol itself asks no server).
    <Fact>
    Public Sub EveryQsFunctionOfTheDescriptorsAnswersFromTheData()
        Start()
        Dim descriptors = New CyraDor.XLLBrokersAdditionalModule().GetContainer().Components.OfType(Of ADXExcelFunctionCategory)().
            SelectMany(Function(c) c.FunctionDescriptors).Select(Function(d) d.FunctionName).Where(Function(n) n.StartsWith("qs") AndAlso n <> "qsOptionSymbol").ToList()
        Dim options = CyraDor.FunctionRepository.GetFunctions(GetType(CyraDor.XLLBrokersAdditionalModule).GetNestedType("XLLContainer", Reflection.BindingFlags.NonPublic)).
            Where(Function(f) f.Category = CyraDor.FunctionCategory.Options).Select(Function(f) f.Name).ToList()
        Dim optionSymbol = $"qsOptionSymbol(""MSFT:US"",{New Date(2026, 12, 18).ToOADate()},""c"",410)"
        Assert.NotEmpty(descriptors)
        For Each name In descriptors
            Dim isOption = options.Contains(name)
            Dim formula = If(isOption, $"={name}({optionSymbol})", $"={name}(""MSFT:US"")")
            Dim value = Enter("Q2", formula)
            ' Under Mono a process that ends while the add-in lists the processes makes that one call answer NoServer.
            If NoServer.Equals(value) Then value = Enter("Q2", formula)
            Assert.True(Row(If(isOption, "@MSFT  261218C00410000", "MSFT:US")).Contains(Convert.ToString(value, CultureInfo.InvariantCulture)), $"{name}: {value}")
        Next
    End Sub

    <Fact>
    Public Sub WithStreamingOffTheFunctionsAnswerTheLastValueCached()
        Start()
        Dim price = Data("AAPL:US", "Last Price")
        Assert.Equal(CDbl(price), Enter("Q3", "=qsLastPrice(""AAPL:US"")"))
        StopServer()
        Assert.Null(ADXHost.Click("adxRibbonButtonStreamStatus"))
        Try
            Assert.Equal(price, Enter("Q4", "=qsLastPrice(""aapl:us"")"))
        Finally
            Assert.Null(ADXHost.Click("adxRibbonButtonStreamOff"))
        End Try
    End Sub

    ' The symbol comes from another cell, so entering it again recalculates the function with its old value in place.
    <Fact>
    Public Sub TheCallingCellTurnsGreenOnARiseAndRedOnAFall()
        Start()
        Dim price = CDbl(Data("MSFT:US", "Last Price"))
        Dim cell = App.ActiveSheet.Range("Q6")
        Enter("Q5", "MSFT:US")
        Assert.Equal(price, Enter("Q6", "=qsLastPrice(Q5)"))
        SetData("MSFT:US", "Last Price", price + 1)
        Enter("Q5", "MSFT:US")
        Assert.Equal(price + 1, cell.Value)
        Assert.Equal(10, cell.Font.ColorIndex)
        SetData("MSFT:US", "Last Price", price - 1)
        Enter("Q5", "MSFT:US")
        Assert.Equal(price - 1, cell.Value)
        Assert.Equal(3, cell.Font.ColorIndex)
    End Sub

    ' A Pelteren process runs, but nothing answers on the port: the RTD call fails, for a topic already connected
    ' (refresh) and for a new one (connect).
    <Fact>
    Public Sub WithoutAnAnswerFromTheServerTheFunctionsCannotConnect()
        Start()
        Assert.Equal(CDbl(Data("MSFT:US", "Change")), Enter("Q7", "=qsChange(""MSFT:US"")"))
        StopServer()
        Start(PelterenProgram.FreePort())
        Assert.Equal(NoServer, Enter("Q7", "=qsChange(""MSFT:US"")"))
        Assert.Equal(NoServer, Enter("Q8", "=qsBeta(""IBM:US"")"))
    End Sub

    ' The add-in's latest option symbol (no ribbon button joins it) is the worksheet example's: this week's Friday
    ' and the last price rounded to 5.
    <Fact>
    Public Sub TheLatestOptionSymbolIsTheWorksheetExamples()
        Start()
        Dim example = Enter("Q9", "=qsOptionSymbol(""MSFT:US"",TODAY()+(6-WEEKDAY(TODAY())),""c"",MROUND(qsLastPrice(""MSFT:US""),5))")
        Dim addin = CyraDor.AddinModule.CurrentInstance
        Assert.Equal(example, addin.GetType().GetMethod("getlatestoptionsymbol", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(addin, Nothing))
    End Sub

    ' The QS server does not answer, the settings page is set up and a user is stored: a function with a fallback key
    ' shows the data seller's answer (this seller has no password, so it asks to be configured). The usage report
    ' went out with an earlier fallback.
    <Fact>
    Public Sub WithoutAnAnswerAFunctionWithAFallbackKeyShowsTheSellersAnswer()
        Dim app = Host.App
        Start(PelterenProgram.FreePort())
        Dim quoteMedia = GetType(CyraDor.AddinModule).Assembly.GetType("CyraDor.publicvars").GetField("QuoteMedia")
        Dim reported = GetType(CyraDor.XLLBrokersAdditionalModule).GetField("checkDesktopAppWork", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim file = Path.Combine(_data, "options.json")
        System.IO.File.WriteAllText(file, $"{{""QuoteMediaHost"": ""{_server.Url}quotemedia/"", ""StaticAppSettingsUrl"": ""{_server.Url}pelteren/staticappsettings/"",
            ""QuoteMediaWebMasterId"": ""1001"", ""PelteRenUsername"": ""me@example.com"", ""QuoteMediaUser"": ""trader""}}")
        Dim sellerOptions As New Pelteren.Common.FileApplicationOptions()
        sellerOptions.Load(file)
        Dim seller As New CyraDor.DSQuoteMedia(sellerOptions, CancellationToken.None)
        Dim options As New CyraDor.ApplicationOptions()
        Dim user = options.QuoteMediaUser, previous = quoteMedia.GetValue(Nothing), setUp = CyraDor.AddinModule.CheckSettingPage
        Try
            CyraDor.AddinModule.CheckSettingPage = True
            options.QuoteMediaUser = "trader"
            quoteMedia.SetValue(Nothing, seller)
            reported.SetValue(Nothing, False)
            Assert.Equal(seller.RequestStreamValue("Last", "MSFT:US"), Enter("Q10", "=qsLastPrice(""MSFT:US"")"))
        Finally
            CyraDor.AddinModule.CheckSettingPage = setUp
            options.QuoteMediaUser = user
            quoteMedia.SetValue(Nothing, previous)
            reported.SetValue(Nothing, True)
            seller.StopStreaming()
        End Try
    End Sub

    ' Starts the program on the given port (by default the one this process asks).
    Private Sub Start(Optional listenPort As String = Nothing)
        _server.Start(If(listenPort, Port))
    End Sub

    Private Sub StopServer()
        _server.Stop()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _server.Dispose()
    End Sub

    ' The data file's row for a symbol (column Topic first) and one cell of it.
    Private Function Row(symbol As String) As String()
        Return File.ReadAllLines(Path.Combine(_data, "qs.csv")).Select(Function(l) l.Split(","c)).First(Function(c) c(0) = symbol)
    End Function

    Private Function Column(field As String) As Integer
        Return Array.IndexOf(File.ReadLines(Path.Combine(_data, "qs.csv")).First().Split(","c), field, 1)
    End Function

    Private Function Data(symbol As String, field As String) As String
        Return Row(symbol)(Column(field))
    End Function

    Private Sub SetData(symbol As String, field As String, value As Double)
        Dim csv = Path.Combine(_data, "qs.csv")
        Dim lines = File.ReadAllLines(csv)
        Dim index = Column(field)
        For i = 1 To lines.Length - 1
            Dim cells = lines(i).Split(","c)
            If cells(0) <> symbol Then Continue For
            cells(index) = value.ToString(CultureInfo.InvariantCulture)
            lines(i) = String.Join(",", cells)
        Next
        File.WriteAllLines(csv, lines)
    End Sub

End Class
