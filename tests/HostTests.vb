Imports System.Runtime.InteropServices
Imports AddinExpress.MSO

''' <summary>
''' The ribbon and worksheet-function jobs, run as a user runs them in the host.
''' </summary>
Public Class HostTests

    ''' <summary>
    ''' Expected text of a qs worksheet function when no quote server answers. Cell values are
    ''' compared with it both after a formula is entered and after a ribbon click writes one.
    ''' </summary>
    Private Const NoServer As String = "Cannot connect to the QS RTD server."

    ''' <summary>
    ''' The value read here is discarded; only the read of Host.App matters, and it happens before
    ''' any test body uses App or ADXHost.
    ''' </summary>
    Public Sub New()
        Dim app = Host.App
    End Sub

    <Fact>
    Public Sub StartupLogsTheExcelVersion()
        ' The log rolls over into AddinLog_{time}.txt files; the line is one written since this process started.
        Dim started = Process.GetCurrentProcess().StartTime.AddSeconds(-1)
        ' The pattern takes every rolled-over log in the roaming application-data folder, so the
        ' line is found whichever file holds it.
        Dim logs = Directory.GetFiles(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QuoteMedia"), "AddinLog*.txt")
        ' A line passes when it ends in 16, either alone or after a "v...: " prefix, and when the
        ' text before its first " - " parses as a time at or after the start. A line left by an
        ' earlier run fails the time test even if it ends the same way.
        Assert.Contains(logs.SelectMany(AddressOf File.ReadAllLines), Function(line) Text.RegularExpressions.Regex.IsMatch(line, " - (v[^:]*: )?16$") AndAlso Date.Parse(line.Split({" - "}, StringSplitOptions.None)(0)) >= started)
    End Sub

    <Fact>
    Public Sub IsProcessRunningAndQsFunctionsWithoutTheServer()
        ' The test's own process is running by definition, so its name must give True, while a
        ' name no process has gives False.
        Assert.Equal(True, Enter("A1", $"=IsProcessRunning(""{Process.GetCurrentProcess().ProcessName}"")"))
        Assert.Equal(False, Enter("A2", "=IsProcessRunning(""nosuchprogram"")"))
        ' Without a quote server the qs function still evaluates, showing the connection message
        ' rather than a price.
        Assert.Equal(NoServer, Enter("A3", "=qsLastPrice(""MSFT:US"")"))
    End Sub

    <Fact>
    Public Sub FunctionMenusListTheirFunctionsAndWriteTheExample()
        For Each menu In {"AdxRibbonMenu_Quotes", "AdxRibbonMenuVolume", "AdxRibbonMenuIndicators", "AdxRibbonMenuKeyRatios", "AdxRibbonMenuPerformance", "AdxRibbonMenu_Reference"}
            Dim problem As String = Nothing
            ' problem starts as Nothing and must still be Nothing after the menu opens.
            Dim captions = ADXHost.OpenMenu(menu, problem).Select(Function(b) b.Caption).ToList()
            Assert.Null(problem)
            Assert.NotEmpty(captions)
            ' Comparing the captions with their own ordered copy proves that each menu lists them
            ' in ascending order.
            Assert.Equal(captions.OrderBy(Function(c) c).ToList(), captions)
        Next
        ADXHost.OpenMenu("AdxRibbonMenu_Quotes", Nothing)
        ' The example formula goes into the selected cell, so C1 is selected before the click.
        App.ActiveSheet.Range("C1").Select()
        ' Click gives Nothing when the handler ran without a reported problem.
        Assert.Null(ADXHost.Click("adxRibbonButton_qsLastPrice"))
        Assert.Equal("=qsLastPrice(""MSFT:US"")", App.ActiveCell.Formula)
    End Sub

    <Fact>
    Public Sub OptionButtonsWriteTheirFormulaAndCancelPutsTheCellBack()
        Dim buttons = ADXHost.OpenMenu("AdxRibbonMenuOptions", Nothing)
        ' The options menu must offer exactly 24 buttons, and the loop below checks each one.
        Assert.Equal(24, buttons.Length)
        App.ActiveSheet.Range("C2").Select()
        For Each button In buttons
            ' Each round starts from plain text, so a formula found afterwards can only have come
            ' from the click.
            Enter("C2", "keep")
            Assert.Null(ADXHost.Click(button.Id))
            Assert.True(App.ActiveCell.HasFormula, button.Caption)
            Assert.StartsWith("=qs", App.ActiveCell.Formula)

            Enter("C2", "=1+1")
            ' With the next wizard answer set to False, the click must leave the cell as it was.
            ' This holds for a formula (=1+1) and for plain text (keep) alike.
            Application.NextWizardAnswer = False
            ADXHost.Click(button.Id)
            Assert.Equal("=1+1", App.ActiveCell.Formula)
            Enter("C2", "keep")
            Application.NextWizardAnswer = False
            ADXHost.Click(button.Id)
            Assert.Equal("keep", App.ActiveCell.Value)
        Next
    End Sub

    <Fact>
    Public Sub RefreshNowRestartsRtdServersAndReentersFormulas()
        Dim calls = 0
        ' TestCalls counts its own evaluations. TestRtd pulls a topic from TestRtdServer below, so
        ' Excel starts that server and later has one to terminate.
        Application.RegisterFunction("TestCalls", Function(args) Interlocked.Increment(calls))
        Application.RegisterFunction("TestRtd", Function(args) App.WorksheetFunction.RTD("cyrador.testrtd", "", "x"))
        Enter("D1", "=TestCalls()")
        Enter("D2", "=TestRtd()")
        ' Terminated is shared across the process, so the test compares against the count read
        ' just before the click rather than against zero.
        Dim before = TestRtdServer.Terminated

        Assert.Null(ADXHost.Click("RefreshNow"))

        ' Entering D1 evaluates it once (calls = 1). A value of 2 shows that the refresh evaluated
        ' the formula exactly one more time.
        Assert.Equal(2.0, CDbl(App.ActiveSheet.Range("D1").Value))
        ' The refresh must end the running RTD server exactly once.
        Assert.Equal(before + 1, TestRtdServer.Terminated)
    End Sub

    <Fact>
    Public Sub StreamButtonsAnswerFromTheCacheAndBackWithARecalculation()
        ' The first click must run; it switches streaming on, and the Finally below switches it
        ' back off.
        Assert.Null(ADXHost.Click("adxRibbonButtonStreamStatus"))
        Try
            ' While streaming, a symbol with nothing cached gives an empty string instead of the
            ' connection message.
            Assert.Equal("", Enter("D3", "=qsLastPrice(""NOTCACHED:US"")"))
            ' Once streaming is on, the status button is hidden, so a second click returns a
            ' report starting with that text instead of Nothing.
            Assert.StartsWith("adxRibbonButtonStreamStatus is hidden", ADXHost.Click("adxRibbonButtonStreamStatus"))
        Finally
            ' Streaming is switched off even when an assertion above fails, so later tests never
            ' see cached answers.
            Assert.Null(ADXHost.Click("adxRibbonButtonStreamOff"))
        End Try
        ' Switching streaming off recalculates D3, which then shows the connection message again.
        Assert.Equal(NoServer, App.ActiveSheet.Range("D3").Value)
    End Sub

    ' The add-in's RealTime topic takes the seller's code (1, QuoteMedia) after symbol and metric, as DataSellerWithStream sends it.
    <Fact>
    Public Sub RtdFormulasReachTheQsServerAndTheAddinsOwnServer()
        ' An existing port setting is kept; otherwise a free port is chosen.
        Dim port = If(Environment.GetEnvironmentVariable("PELTEREN_PORT"), PelterenProgram.FreePort())
        ' Writing the port back to the environment lets any reader of the variable in this process
        ' find the port the server listens on.
        Environment.SetEnvironmentVariable("PELTEREN_PORT", port)
        Using server As New PelterenProgram
            server.Start(port)
            Try
                ' These values are the ones served by the local server started above, read through
                ' the RTD function by its ProgId.
                Assert.Equal(412.35, Enter("E1", "=RTD(""pelteren.rtdserver"",,""msft:us"",""Last Price"")"))
                Assert.Equal(-1.45, Enter("E2", "=RTD(""pelteren.rtdserver"",,""aapl:us"",""Change"")"))
                Assert.Equal("QuoteMedia service is down", Enter("E3", "=RTD(""CyraDor.quotestrtd"",,""RealTime"",""MSFT"",""last"",1)"))
                ' A ProgId with no registered server gives #N/A.
                Assert.Equal("#N/A", Enter("E4", "=RTD(""no.such.server"",,""x"")"))
            Finally
                ' Restarting the RTD servers drops the topics opened here, so later tests start
                ' without them.
                App.RTD.RestartServers()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AnExceptionInARibbonHandlerReachesOnError()
        Dim book = App.ActiveWorkbook
        ' With the active workbook closed, the ask-price handler has no workbook to work on, and
        ' that raises the exception.
        book.Close()
        Try
            Dim result As String = "not clicked"
            ' result starts as a value Click never returns. Ending as Nothing therefore proves
            ' that the click ran and returned while the message boxes were being answered.
            Dim messages = AnswerMessageBoxes(Sub() result = ADXHost.Click("AdxRibbonButtonAskPrice"))
            Assert.Null(result)
            ' The exception must surface as exactly one message box.
            Assert.Single(messages)
        Finally
            ' A fresh workbook is added so later tests find an ActiveSheet again.
            App.Workbooks.Add()
        End Try
    End Sub

    <Fact>
    Public Sub IsAlphaNumRefusesSpacesAndSymbols()
        ' Letters and digits pass; a space or a "!" makes the check fail.
        Assert.True(CyraDor.AddinModule.CurrentInstance.IsAlphaNum("MSFT2"))
        Assert.False(CyraDor.AddinModule.CurrentInstance.IsAlphaNum("MSFT US!"))
    End Sub

    ' The company-information handlers (no ribbon button joins them) write the function on the ticker as text.
    <Fact>
    Public Sub CompanyInformationHandlersWriteTheTickerAsText()
        Dim addin = CyraDor.AddinModule.CurrentInstance
        App.ActiveSheet.Range("F4").Select()
        For Each name In {"Symbol", "FirmName", "Sector", "Marketplace", "Currency", "Exchange", "Industry", "SubIndustry"}
            ' The handlers are private instance methods, so they are reached through reflection.
            ' Each takes three arguments, given here as Nothing, Nothing and False.
            addin.GetType().GetMethod($"AdxRibbonButton{name}_OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(addin, {Nothing, Nothing, False})
            ' The whole formula must be a single qs call whose one argument is the ticker written
            ' as the text "MSFT:US".
            Assert.Matches("^=qs\w+\(""MSFT:US""\)$", CStr(App.ActiveCell.Formula))
            Assert.Equal(NoServer, App.ActiveCell.Value)
        Next
    End Sub

    ' Quotes come into the cache through the ddfplus quote handler: five falls, then fifteen rises. The RealTimeTech topic
    ' gives the RSI of the latest fifteen in time order, all rises; for a symbol with no quotes, the count found: 0.
    <Fact>
    Public Sub RealTimeTechGivesTheRsiOfTheLatestCachedQuotes()
        Dim items = GetType(CyraDor.AddinModule).Assembly.GetType("CyraDor.genericitems")
        Dim history = CType(GetType(CyraDor.AddinModule).Assembly.GetType("CyraDor.publicvars").GetField("SymbolQuoteDicHistory").GetValue(Nothing), IDictionary)
        For i = 1 To 20
            ' With i from 1 to 20, the last prices run 199, 198 … 195 (i ≤ 5) and then 106, 107 …
            ' 120. Timestamps a minute apart keep the quotes in order of i.
            Dim quote As New ddfplus.Quote With {.Symbol = "RSITEST", .Timestamp = Date.Today.AddMinutes(i), .Sessions = {New ddfplus.Session With {.Last = If(i <= 5, 200 - i, 100 + i)}}}
            ' The handler is shared, so it is invoked without a target and with a Nothing sender.
            items.GetMethod("NewQuoteHandlerxll").Invoke(Nothing, {Nothing, New ddfplus.Client.NewQuoteEventArgs With {.Quote = quote}})
        Next
        Try
            ' The latest fifteen prices are 106..120, giving fourteen changes of +1 and no losses.
            ' 100 × gain / (gain + 0) is then exactly 100, and the drop from 195 to 106 lies
            ' outside the window.
            Assert.Equal(100.0, Enter("F5", "=RTD(""CyraDor.quotestrtd"",,""RealTimeTech"",""RSITEST"",""RSI"",14)"))
            Assert.Equal(0.0, Enter("F6", "=RTD(""CyraDor.quotestrtd"",,""RealTimeTech"",""NOQUOTES"",""RSI"",14)"))
        Finally
            App.RTD.RestartServers()
            ' The history dictionary is shared, so the test symbol is removed and other tests
            ' never see its quotes.
            history.Remove("RSITEST")
        End Try
    End Sub

    ' "B" and "M" values under a comma-decimal culture keep their size, as "%" values do; ".5" is a half.
    <Fact>
    Public Sub FormattedNumbersKeepTheirSize()
        Dim format = GetType(CyraDor.AddinModule).Assembly.GetType("CyraDor.GeneralFunctions").GetMethod("FormatResult")
        Dim numeric = GetType(CyraDor.XLLModule).GetNestedType("XLLContainer", Reflection.BindingFlags.NonPublic).GetMethod("GetNumericValue")
        Dim culture = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            ' ".5", with no leading digit, must read as a half.
            Assert.Equal(0.5, numeric.Invoke(Nothing, {".5"}))
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            ' de-DE writes the decimal as a comma and uses the dot as a group separator. "1.5B"
            ' must still give 1.5 × 10^9, not 15 × 10^9.
            Assert.Equal(1500000000.0, format.Invoke(Nothing, {"1.5B"}))
            Assert.Equal(2500000.0, format.Invoke(Nothing, {"2.5M"}))
            Assert.Equal(0.025, format.Invoke(Nothing, {"2.5%"}))
        Finally
            ' The thread's culture is restored, so later tests run under the culture they started
            ' with.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' The symbol lists read from the sheet: a table's headers, a selection with index symbols, the loaded list's file.
    <Fact>
    Public Sub SymbolListsFromTheSheetAndTheLoadedList()
        Dim items = GetType(CyraDor.AddinModule).Assembly.GetType("CyraDor.genericitems")
        Dim sheet = App.ActiveSheet
        sheet.Range("G1").Value = "Date"
        sheet.Range("H1").Value = "IBM-Close"
        sheet.Range("I1").Value = "MSFT-Open"
        ' Each header contributes the part before its hyphen, prefixed by "+"; the "Date" column
        ' adds nothing. Reading G1:I2 therefore gives "+IBM+MSFT".
        Assert.Equal("+IBM+MSFT", items.GetMethod("SymbolsInTableRange").Invoke(Nothing, {"G1:I2"}))
        sheet.Range("G2").Value = "^GSPC"
        sheet.Range("G3").Value = "msft"
        sheet.Range("G4").Value = "^DJI"
        sheet.Range("G2:G4").Select()
        ' The selection is read top to bottom. ^GSPC becomes SPX:IND, msft becomes MSFT and ^DJI
        ' becomes INDU:IND, joined by "+" with no leading "+".
        Assert.Equal("SPX:IND+MSFT+INDU:IND", items.GetMethod("CleanListOfStocksIndex").Invoke(Nothing, Nothing))
        Dim list = CyraDor.AddinModule.GetTempFolder() & "\stk_lst.txt"
        File.WriteAllText(list, "AAPL+MSFT+IBM")
        Try
            ' The plus-separated file holds three symbols, so the count is 3.
            Assert.Equal(3, items.GetMethod("stocklistinloadedsymbols").Invoke(Nothing, Nothing))
        Finally
            ' The list file is deleted even when the assertion fails.
            File.Delete(list)
        End Try
    End Sub

End Class

''' <summary>
''' An RTD server that counts how often Excel ends it.
''' </summary>
<ProgId("cyrador.testrtd")>
Public Class TestRtdServer
    Implements IRtdServer

    ''' <summary>
    ''' This counter is shared and only ever incremented; the refresh test reads it before and after
    ''' a click.
    ''' </summary>
    Public Shared Terminated As Integer

    Public Function ServerStart(CallbackObject As IRTDUpdateEvent) As Integer Implements IRtdServer.ServerStart
        ' A positive return from ServerStart tells Excel the server started.
        Return 1
    End Function

    Public Function ConnectData(TopicID As Integer, ByRef Strings As Array, ByRef GetNewValues As Boolean) As Object Implements IRtdServer.ConnectData
        ' Every topic gets the value "x", whatever its strings say.
        Return "x"
    End Function

    Public Function RefreshData(ByRef TopicCount As Integer) As Array Implements IRtdServer.RefreshData
        TopicCount = 0
        ' TopicCount = 0 reports no updated topics; the array has two rows and no columns to
        ' match.
        Return New Object(1, -1) {}
    End Function

    Public Sub DisconnectData(TopicID As Integer) Implements IRtdServer.DisconnectData
    End Sub

    Public Function Heartbeat() As Integer Implements IRtdServer.Heartbeat
        ' Returning 1 tells Excel that the server is still alive.
        Return 1
    End Function

    Public Sub ServerTerminate() Implements IRtdServer.ServerTerminate
        ' Each end of the server by Excel adds one.
        Terminated += 1
    End Sub

End Class
