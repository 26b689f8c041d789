' Turns worksheet selections, table header rows and a text file into plus-separated symbol strings
' or lists, rewrites forex and option symbols into short forms, and colours calling cells by the
' direction of a price change. Quote events from a ddfplus client are stored in the shared
' publicvars.SymbolQuoteDicHistory dictionary as one MemoryCache per symbol, keyed by quote
' timestamp, and IndicatorValue later reads those caches back, so NewQuoteHandlerxll must have
' received quotes for a symbol before an indicator can be computed. Excel is reached through
' AddinModule.CurrentInstance.ExcelApp, and most helpers catch errors and fall back to an empty
' string, "None", 0 or their input.
Imports System.Runtime.Caching
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop

Module genericitems

    ''' <summary>
    ''' Rewrites a forex pair into a caret-prefixed form. Only the first marker found, in the order
    ''' "/", "^", "=X", "=x", is removed: "EUR/USD" and "EURUSD=X" both give "^EURUSD", while
    ''' "EUR/USD=X" gives "^EURUSD=X". Input with no marker comes back unchanged, and a Nothing
    ''' symbol makes Contains throw, so the catch returns Nothing.
    ''' </summary>
    Function CoreFXPair(Symbol As String) As String

        Try
            If Symbol.Contains("/") Then
                Symbol = Symbol.Replace("/", "")
                Return "^" & Symbol
            Else
                If Symbol.Contains("^") Then
                    Symbol = Symbol.Replace("^", "")
                    Return "^" & Symbol
                Else
                    If Symbol.Contains("=X") Then
                        Symbol = Symbol.Replace("=X", "")
                        Return "^" & Symbol
                    Else
                        If Symbol.Contains("=x") Then
                            Symbol = Symbol.Replace("=x", "")
                            Return "^" & Symbol
                        Else
                            Return Symbol
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Return Symbol
        End Try

    End Function


    ''' <summary>
    ''' The cell's Value still holds the previous result when this runs, so it is compared with
    ''' newValue to pick the colour; an unreadable old value counts as 0.
    ''' </summary>
    Public Sub DoFormatTicksQS(ByVal callerAddress As Object, ByVal newValue As Object, categoryType As String)
        ' Outside a cell (Evaluate, a call from code) there is no calling cell to colour.
        If callerAddress Is Nothing Then Exit Sub

        If (categoryType = "Quotes" Or categoryType = "Options" = True And categoryType <> "NA") Then
            Dim oldValue
            Try
                oldValue = callerAddress.Value
            Catch ex As Exception
                oldValue = 0
            End Try
            ' Equal values leave the font as it is, so the last tick colour stays. A fall sets
            ' colour index 3 and a rise sets 10.
            If IsNumeric(newValue) And IsNumeric(oldValue) = True And (categoryType = "Quotes" Or categoryType = "Options" = True And categoryType <> "NA") = True Then
                If newValue < oldValue Then callerAddress.Font.ColorIndex = 3
                If newValue > oldValue Then callerAddress.Font.ColorIndex = 10
            End If
        Else
            ' Other categories get the default black font, so no tick colour is left over.
            callerAddress.Font.ColorIndex = 1
        End If
    End Sub

    ''' <summary>
    ''' Applies the same up/down colouring as DoFormatTicksQS, with no category check and only when
    ''' the formatticks setting is on.
    ''' </summary>
    Public Sub DoFormatTicks(ByVal callerAddress, ByVal newValue)
        Dim oldValue
        Try
            oldValue = callerAddress.Value
        Catch ex As Exception
            oldValue = 0
        End Try
        If IsNumeric(newValue) And IsNumeric(oldValue) = True And My.Settings.formatticks Then
            If newValue < oldValue Then callerAddress.Font.ColorIndex = 3
            If newValue > oldValue Then callerAddress.Font.ColorIndex = 10
        End If
    End Sub

    ''' <summary>
    ''' Writes the message to the debug output and returns "NA", so a caller can hand that back as
    ''' its own result.
    ''' </summary>
    Public Function givemessage(ByVal mymessage As String)
        System.Diagnostics.Debug.WriteLine(mymessage)
        Return "NA"
    End Function
    ''' <summary>
    ''' Reads every line of a temp-folder file whose name includes the LoadedSymbolsList setting.
    ''' The lines are joined with no separator, so the count depends on "+" signs inside the lines.
    ''' </summary>
    Public Function stocklistinloadedsymbols() As Integer

        Dim buffer As String = ""
        Dim FILE_NAME As String = AddinModule.GetTempFolder() & "\stk_lst" & My.Settings.LoadedSymbolsList & ".txt"

        Dim objReader As New System.IO.StreamReader(FILE_NAME)
        Do While objReader.Peek() <> -1
            buffer = buffer & objReader.ReadLine()
        Loop

        objReader.Close()
        objReader.Dispose()
        stocklistinloadedsymbols = NumberOfUniqueSymbols(buffer)

    End Function

    ''' <summary>
    ''' Returns the leading run of letters and spaces: "AAPL 240119C00150000" gives "AAPL " with its
    ''' trailing space. A symbol that starts with a digit gives an empty string.
    ''' </summary>
    Public Function underlyingsymbol(ByVal optionsymbol) As String
        underlyingsymbol = Regex.Match(optionsymbol, "^[A-Za-z ]+").ToString


    End Function
#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' GetTempPath ends with a directory separator, so fileName is appended directly. Any earlier
    ''' file is deleted first so SaveAs does not hit an existing file.
    ''' </summary>
    Sub CurrentRegiontoTempCSV(ByVal fileName As String)
#Enable Warning IDE1006 ' Naming Styles
        Dim xl As Excel._Application
        xl = AddinModule.CurrentInstance.ExcelApp
        Dim tempFolder As String = System.IO.Path.GetTempPath
        Try
            If System.IO.File.Exists(tempFolder & fileName) Then
                System.IO.File.Delete(tempFolder & fileName)
            End If
            ' The block around the active cell is pasted into a new workbook and saved as CSV from
            ' there, leaving the user's workbook unchanged.
            xl.ActiveCell.CurrentRegion.Copy()
            xl.Workbooks.Add()
            xl.ActiveSheet.Paste
            xl.ActiveWorkbook.SaveAs((tempFolder & fileName), FileFormat:=Excel.XlFileFormat.xlCSV, CreateBackup:=False)
            ' Alerts are off only around Close, so Excel's save prompt for the CSV copy does not
            ' block. A failure turns the alerts back on and reaches the caller.
            xl.DisplayAlerts = False
            xl.ActiveWorkbook.Close()
            xl.DisplayAlerts = True

        Catch ex As System.Exception
            xl.DisplayAlerts = True
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Builds "+AAPL+MSFT"-style text from the part before the first "-" in each header cell except
    ''' "Date". The leading "+" is kept, duplicates are kept, and cells that fail to split are
    ''' skipped.
    ''' </summary>
    Public Function SymbolsInTableRange(ByVal myRange As String) As String
        Dim xl As Object
        xl = AddinModule.CurrentInstance.ExcelApp
        Dim symbolList As String
        symbolList = ""
        For Each c In xl.range(myRange).Rows(1).Cells
            If c.Value <> "Date" Then
                Try
                    symbolList = symbolList & "+" & Regex.Split(c.value, "-")(0)
                Catch ex As Exception

                End Try
            End If
        Next
        SymbolsInTableRange = symbolList

    End Function

    ''' <summary>
    ''' Accepts only a table whose first cell is "Date" and whose second header contains "-"; any
    ''' other shape, or any error, gives "None".
    ''' </summary>
    Public Function SymbolsInTable(ByRef tableRange As Excel.Range) As String
        Try
            Dim InSymbolTable As String = ""
            If tableRange.Cells(1).Value <> "Date" Then
                InSymbolTable = "None"
                Return InSymbolTable
            End If
            Try
                If InStr(tableRange.Cells(1, 2).Value, "-") < 1 Then
                    InSymbolTable = "None"
                    Return InSymbolTable
                End If
            Catch ex As Exception
                InSymbolTable = "None"
                Return InSymbolTable
            End Try
            ' Example: headers "Date", "AAPL-Close", "AAPL-Open", "MSFT-Close" collect
            ' "+AAPL+AAPL+MSFT". After the leading "+" is dropped, Distinct reduces this to
            ' "AAPL+MSFT" in first-seen order.
            For Each c In tableRange.Rows(1).cells

                If c.Value <> "Date" Then
                    Try

                        InSymbolTable = InSymbolTable & "+" & c.Value.split("-")(0)
                    Catch ex As Exception
                        InSymbolTable = "None"
                        Return InSymbolTable
                    End Try
                End If
            Next
            InSymbolTable = Right(InSymbolTable, Len(InSymbolTable) - 1)
            Dim uniqueitems = InSymbolTable.Split("+").Distinct() ' symbol string to array
            Dim uniquearray As String() = uniqueitems.ToArray() 'linq to array 
            InSymbolTable = ""
            For Each item In uniquearray
                InSymbolTable = InSymbolTable & "+" & item
            Next
            InSymbolTable = Right(InSymbolTable, Len(InSymbolTable) - 1)

            Return InSymbolTable
        Catch ex As Exception
            Return "None"
        End Try

    End Function

    ''' <summary>
    ''' Counts the parts between separators without removing duplicates: "A+B+A" gives 3, "A" gives
    ''' 1 and an empty string gives 0.
    ''' </summary>
    Public Function NumberOfUniqueSymbols(ByVal ListOfStocks As String, Optional ByVal separator As String = "+") As Integer

        If ListOfStocks = "" Then Return 0
        Try
            If ListOfStocks.Contains(separator) Then
                Return ListOfStocks.Split(separator).Length
            Else
                Return 1
            End If
        Catch ex As Exception
            Return 1
        End Try


    End Function

    ''' <summary>
    ''' makes a list of stocks in a spreadsheet into a + separated string
    ''' </summary>
    ''' <returns></returns>
    Public Function CleanListOfStocks() As String
        Dim txt As String

        Try
            txt = ""
            ' Keeps selected cells that are non-numeric, show text and are under 25 characters,
            ' uppercased. Mid then drops the leading "+".
            For Each Cell In AddinModule.CurrentInstance.ExcelApp.Selection

                If IsNumeric(Cell.value) = False Then
                    If Cell.text <> "" Then
                        If Len(Cell.value) < 25 Then
                            txt = txt & "+" & Cell.value.ToUpper
                        End If
                    End If
                End If
            Next


            If Not txt = "" Then txt = Mid(txt, 2, Len(txt))
        Catch ex As Exception
        End Try
        Return txt

    End Function

    ''' <summary>
    ''' Applies the same filter as CleanListOfStocks with a limit of under 12 characters. An error
    ''' is logged and the items gathered so far are returned.
    ''' </summary>
    Public Function GetListOfStocksFromSelection() As List(Of String)
        Dim stringlist As New List(Of String)
        Try
            For Each Cell In AddinModule.CurrentInstance.ExcelApp.Selection
                If IsNumeric(Cell.value) = False Then
                    If String.IsNullOrEmpty(Cell.text) = False Then
                        If Len(Cell.value) < 12 Then
                            stringlist.Add(Cell.value.ToUpper)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Logging.LogMessageToFile(ex, Nothing)
        End Try
        Return stringlist

    End Function

    Public Function RemoveSpacesFromString(ByVal symbolString As String) As String
        Try
            ' Replace removes every space. Trim then also strips other whitespace, such as tabs,
            ' from the ends. A Nothing input is returned by the catch.
            symbolString = symbolString.Replace(" ", "")
            symbolString = symbolString.Trim
            Return symbolString
        Catch ex As Exception
            Return symbolString
        End Try


    End Function
    ''' <summary>
    ''' makes a list of stocks in a spreadsheet into a + separated string
    ''' </summary>
    ''' <returns></returns>
    Public Function CleanListOfStocksIndex() As String
        Dim txt As String
        txt = ""
        ' Keeps entries under 8 characters. Unlike CleanListOfStocks there is no catch, so an
        ' error reaches the caller.
        For Each Cell In AddinModule.CurrentInstance.ExcelApp.Selection

            If IsNumeric(Cell.value) = False Then
                If Cell.value <> "" Then
                    If Len(Cell.VALUE) < 8 Then
                        txt = txt & "+" & Cell.value.ToUpper
                    End If
                End If
            End If
        Next

        If Not txt = "" Then txt = Mid(txt, 2, Len(txt))
        ' indexes
        txt = Regex.Replace(txt, "\^GSPC", "SPX:IND")
        txt = Regex.Replace(txt, "\^IXIC", "CCMP:IND")
        txt = Regex.Replace(txt, "\^DJI", "INDU:IND")
        Return txt

    End Function
    ''' <summary>
    ''' Assigns value to target and returns it, so an assignment can be used inside an expression.
    ''' </summary>
    Public Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    Public Sub NewQuoteHandlerxll(sender As Object, e As ddfplus.Client.NewQuoteEventArgs)
        Try
            ' Each symbol gets its own MemoryCache. A quote with a known timestamp replaces the
            ' stored one, while a new timestamp is added with policy argument 600. The first quote
            ' of a new symbol is added with argument 60. Errors are dropped, so a failed quote is
            ' simply not stored.
            If publicvars.SymbolQuoteDicHistory.ContainsKey(e.Quote.Symbol) Then

                If publicvars.SymbolQuoteDicHistory(e.Quote.Symbol).Contains(e.Quote.Timestamp) Then
                    publicvars.SymbolQuoteDicHistory(e.Quote.Symbol).Item(e.Quote.Timestamp) = e.Quote
                Else

                    publicvars.SymbolQuoteDicHistory(e.Quote.Symbol).Add(e.Quote.Timestamp, e.Quote, publicvars.mycachepolicy_historical_quotes(600))
                End If


            Else
                Dim mc As New MemoryCache(e.Quote.Symbol)
                mc.Add(e.Quote.Timestamp, e.Quote, publicvars.mycachepolicy_historical_quotes(60))
                publicvars.SymbolQuoteDicHistory.Add(e.Quote.Symbol, mc)
            End If
        Catch ex As Exception

        End Try

    End Sub
    Public Sub NewQuoteHandlerxllOHLC(sender As Object, e As ddfplus.Client.NewQuoteEventArgs)
    End Sub

    ''' <summary>
    ''' Random.Next has an exclusive upper bound, so the values run from 1 to 499. A count of zero
    ''' or less gives an empty list.
    ''' </summary>
    Public Function listOfRandomValues(ByVal countOfNumbers As Integer) As List(Of Double)

        Dim someNumbers As New List(Of Double)
        Dim RandomClass As New Random
        Dim randomNumber As Integer

        For i As Integer = 1 To countOfNumbers
            randomNumber = RandomClass.Next(1, 500)
            someNumbers.Add(randomNumber)
        Next

        Return someNumbers
    End Function

    Public Function IndicatorValue(ByVal Symbol As String, ByVal IndicatorCode As String, ByVal TimePeriod As Integer)
        ' A period of 0 becomes 14. Example: period 14 takes the 15 newest quotes.
        If TimePeriod = 0 Then TimePeriod = 14
        Try

            If Not IsNumeric(TimePeriod) Then
                TimePeriod = TimePeriod
            End If
        Catch ex As Exception
            Return "Time Period is not in correct format."
        End Try
        ' RSI needs TimePeriod + 1 prices for one value. If fewer are cached, the count found is
        ' returned instead, 0 for a symbol with no quotes.
        If Not publicvars.SymbolQuoteDicHistory.ContainsKey(Symbol) Then Return 0
        ' The cache has no order of its own: the latest quotes by timestamp, newest first.
        Dim latestQuotes As Array = publicvars.SymbolQuoteDicHistory(Symbol).OrderByDescending(Function(item) CType(item.Value, ddfplus.Quote).Timestamp).Take(TimePeriod + 1).ToArray
        If latestQuotes.Length < (TimePeriod + 1) Then
            Return latestQuotes.Length
        End If
        ' Each value is the last price of the quote's first session. The array is then reversed so
        ' the oldest price comes first, as the RSI input needs.
        Dim inputdoubledata(latestQuotes.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(latestQuotes)
            Dim q As ddfplus.Quote = latestQuotes(i).Value
            inputdoubledata(i) = q.Sessions(0).Last
        Next

        Array.Reverse(inputdoubledata)

        If IndicatorCode = "RSI" Then
            ' The output holds UBound minus the lookback plus one values. After reversal, index 0
            ' is the RSI for the newest quote. Any indicator code other than "RSI" returns 0.
            Dim outputdata(UBound(latestQuotes) - TicTacTec.TA.Library.Core.RsiLookback(TimePeriod)) As Double
            TicTacTec.TA.Library.Core.Rsi(0, UBound(latestQuotes), inputdoubledata, TimePeriod, Nothing, Nothing, outputdata)
            Array.Reverse(outputdata)
            Return outputdata(0)
        Else
            Return 0
        End If

    End Function

    Public Sub GrantAccess(ByVal fullPath As String)
    End Sub


End Module
