''' <summary>
''' Checks the worksheet functions qsOptionSymbol and OptionSymbolConvert, and the ribbon convert
''' buttons, against one MSFT contract written in the thirteen formats held in Msft. Each test
''' enters a formula or clicks a button and compares the result with the Msft entry for the format
''' asked. The round-trip test chains three conversions, so every format's output must be readable
''' by every other format and lead back to the QuoteMedia form.
''' </summary>
Public Class OptionSymbolTests

    ''' <summary>
    ''' MSFT, 18 December 2026, call, strike 410, in each format's code.
    ''' </summary>
    Private Shared ReadOnly Msft As New Dictionary(Of String, String) From {
        {"QM", "@MSFT  261218C00410000"}, {"YF", "MSFT261218C00410000"}, {"CS", "MSFT 12/18/2026 410.00 C"},
        {"TS", "MSFT 261218C410"}, {"TDA", "MSFT_121826C410"}, {"ES", "MSFT 261218C410"},
        {"ET", "MSFT--261218C00410000"}, {"MS", "MSFTL182641000.U"}, {"IB", "MSFT  261218C00410000"},
        {"TOS", ".MSFT261218C410"}, {"BC", "MSFT|20261218|410.00C"}, {"ON", "MSFT  261218C00410000"},
        {"Tradier", "MSFT261218C00410000"}}

    <Fact>
    Public Sub QsOptionSymbolGivesTheQuoteMediaSymbol()
        ' The root carries an exchange suffix and the flag is lower case, yet the result is the QM
        ' form: "@", the root padded, and strike 410 written as 00410000.
        Assert.Equal(Msft("QM"), Enter("A1", "=qsOptionSymbol(""MSFT:US"",""12/18/2026"",""c"",410)"))
    End Sub

    <Fact>
    Public Sub QsOptionSymbolAnswersBadInputs()
        ' An empty root or an empty flag gives the generic message, while a flag that is given but
        ' not recognized gives its own message.
        Assert.Equal("Please check your inputs", Enter("A1", "=qsOptionSymbol("""",""12/18/2026"",""c"",410)"))
        Assert.Equal("Please check your inputs", Enter("A1", "=qsOptionSymbol(""MSFT"",""12/18/2026"","""",410)"))
        Assert.Equal("Call/Put flag has invalid format. Please check your inputs.", Enter("A1", "=qsOptionSymbol(""MSFT"",""12/18/2026"",""x"",410)"))
    End Sub

    <Fact>
    Public Sub OptionSymbolConvertGivesEachFormat()
        For Each symbol In Msft
            ' The empty second argument is passed each time, and the key names the target format,
            ' including the mixed-case "Tradier".
            Assert.Equal(symbol.Value, Enter("A1", $"=OptionSymbolConvert(""{Msft("QM")}"","""",""{symbol.Key}"")"))
        Next
        ' The target "yf" is lower case here, so this error comes from the unreadable source text
        ' and not from the target name.
        Assert.Contains("not an option symbol", CStr(Enter("A1", "=OptionSymbolConvert(""MSFT 2026 call"","""",""yf"")")))
        Assert.Contains("Unknown option symbol format", CStr(Enter("A1", $"=OptionSymbolConvert(""{Msft("QM")}"","""",""xx"")")))
    End Sub

    ''' <summary>
    ''' A put with a five-letter root and a half-dollar strike, written in each format, read and written in each
    ''' other, gives back the same contract.
    ''' </summary>
    <Fact>
    Public Sub EachFormatReadsWhatEveryFormatWrites()
        ' A five-letter root leaves one space in the padded root field, and strike 432.5 becomes
        ' 00432500.
        Const googl = "@GOOGL 270115P00432500"
        For Each written In Msft.Keys
            For Each rewritten In Msft.Keys
                ' The outermost call has only a source argument, and the assert expects it to give
                ' the QM form back.
                Dim formula = $"=OptionSymbolConvert(OptionSymbolConvert(OptionSymbolConvert(""{googl}"","""",""{written}""),"""",""{rewritten}""))"
                Assert.Equal(googl, Enter("A1", formula))
            Next
        Next
    End Sub

    <Fact>
    Public Sub ConvertButtonsTurnSelectedSymbolsIntoTheirFormat()
        ' "ToS" matches the button's casing, and upper-casing it gives the "TOS" key of Msft.
        Dim buttons = {"QM", "YF", "CS", "TS", "TDA", "ES", "ET", "MS", "IB", "ToS", "BC", "ON"}.
            ToDictionary(Function(f) "AdxRibbonButtonTo" & f & "Option", Function(f) f.ToUpperInvariant())
        buttons.Add("AdxRibbonButton193", "Tradier")
        Dim sheet = App.ActiveSheet
        For Each button In buttons
            ' The cells are set again on each pass because the previous click rewrote them, and
            ' they start in three different formats.
            sheet.Range("B1").Value = Msft("TDA")
            sheet.Range("B2").Value = Msft("BC")
            sheet.Range("B3").Value = Msft("QM")
            sheet.Range("B4").Value = "word"
            sheet.Range("B5").Value = Nothing
            sheet.Range("B1:B5").Select()
            Assert.Null(AddinExpress.MSO.ADXHost.Click(button.Key))
            Dim expected = Msft(If(button.Value = "TRADIER", "Tradier", button.Value))
            ' Only the symbol cells change, while the plain word and the empty cell stay as they
            ' were.
            Assert.Equal({expected, expected, expected, "word", Nothing}, {sheet.Range("B1").Value, sheet.Range("B2").Value, sheet.Range("B3").Value, sheet.Range("B4").Value, sheet.Range("B5").Value})
        Next
    End Sub

End Class
