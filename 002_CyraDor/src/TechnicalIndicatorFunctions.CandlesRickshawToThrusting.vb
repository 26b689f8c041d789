' Wraps TA-Lib candlestick pattern recognizers so each can be called on one block of quotes. Every
' function turns Data into a two-dimensional array through TechnicalCommonMethods.OHLCDoubleData
' and copies its first four columns into open, high, low and close arrays. It reverses those
' arrays, runs the matching Core.Cdl routine from the first bar to the last, and reverses the
' integer scores back. Entry j of the result scores row j of the converted data, and the last
' lookback rows get no entry. The functions share no state, so they can be called in any order.
Imports MarketXls.Utilities
Imports TicTacTec.TA.Library

Partial Public Class TechnicalIndicatorFunctions

    ''' <summary>
    ''' Thrusting (CDLTHRUSTING) - UNSTABLE PERIOD
    ''' </summary>
    Public Shared Function Thursting(ByVal Data As Object)

        ' Quote is indexed (row, column), and UBound(Quote) below reads the upper bound of the row
        ' dimension.
        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ' ReDim takes an upper bound, so each column array gets exactly one slot per row of Quote.
        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            ' Column 0 feeds the opens, then 1, 2 and 3 feed highs, lows and closes, matching the
            ' order Core.CdlThrusting takes its inputs; every row needs at least four columns.
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        ' The library treats index 0 as the oldest bar and scans forward, so all four arrays are
        ' flipped together to turn the incoming row order around; flipping only some would pair
        ' one bar's open with another bar's close.
        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' With startIdx 0 and endIdx at the last bar, the library scores every bar from index
        ' lookback onward, which is rows-minus-lookback values. UBound(Quote) minus lookback is
        ' that count minus one as an upper bound, so for 20 rows and a lookback of 2 the array has
        ' 18 slots.
        ReDim outInteger(UBound(Quote) - Core.CdlThrustingLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        ' Scoring the whole series keeps the output count fixed at rows minus lookback, so the
        ' buffer sized above fits exactly.
        endIdx = UBound(Quote)

        ' outBegIdx receives the index of the first scored bar (the lookback here) and outNBElement
        ' the number of entries written. Each entry is 0 where no pattern ends on that bar and
        ' nonzero, typically plus or minus 100, where one does.
        retCode = Core.CdlThrusting(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        ' Flipping the scores undoes the input reversal. Example with 5 rows and lookback 2:
        ' reversed bars 2, 3 and 4 are rows 2, 1 and 0, so the output reads rows 2, 1, 0, and
        ' after the flip index j holds row j.
        Array.Reverse(outInteger)

        ' The return value is the Integer array itself, with no entries for the final lookback
        ' rows of Quote.
        Return outInteger

    End Function

    ''' <summary>
    ''' Tasuki Gap (CDLTASUKIGAP) - UNSTABLE PERIOD
    ''' </summary>
    Public Shared Function TasukiGap(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' Same conversion as in Thursting; the four copy loops below depend on its row-by-column
        ' layout.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        ' Reversing puts the bars oldest-first, which the gap test between consecutive bars relies
        ' on.
        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' Core.CdlTasukiGapLookback sets how many leading bars of the reversed series are skipped,
        ' and so how short the result is.
        ReDim outInteger(UBound(Quote) - Core.CdlTasukiGapLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        ' outBegIdx comes back as the first scored index of the reversed series, equal to the
        ' lookback, so it is the offset between the score array and the bars.
        retCode = Core.CdlTasukiGap(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        ' Without this flip, index 0 of the result would score the row at the far end of Quote.
        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    ''' Takuri (CDLTAKURI)
    ''' </summary>
    Public Shared Function Takuri(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' Takuri follows the same pipeline, so the result lines up with Quote row for row.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' The output length depends only on the row count and Core.CdlTakuriLookback, never on how
        ' many bars actually match.
        ReDim outInteger(UBound(Quote) - Core.CdlTakuriLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        retCode = Core.CdlTakuri(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        ' Bars that do not form the pattern stay 0 after the flip, so the array can be read
        ' positionally against Quote.
        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    ''' Spinning Top (CDLSPINNINGTOP) 
    ''' </summary>
    Public Shared Function SpinningTop(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' SpinningTop follows the same convert, split, reverse and score pipeline as the functions
        ' above.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' If the lookback were 0, this array would have one slot for every row in Quote.
        ReDim outInteger(UBound(Quote) - Core.CdlSpinningTopLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        retCode = Core.CdlSpinningTop(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        ' After this flip, entry j scores row j of Quote.
        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    ''' Stick Sandwich (CDLSTICKSANDWICH) 
    ''' </summary>
    Public Shared Function StickSandwitch(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' StickSandwitch wraps Core.CdlStickSandwhich, whose name and lookback member are spelled
        ' as the library spells them.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' This pattern compares several bars, so the lookback and the trimmed tail of rows scale
        ' with that span.
        ReDim outInteger(UBound(Quote) - Core.CdlStickSandwhichLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        retCode = Core.CdlStickSandwhich(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        ' The flip keeps this result aligned with the other functions in the class, so their
        ' outputs can be compared index by index.
        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    ''' Short Line Candle (CDLSHORTLINE) 
    ''' </summary>
    Public Shared Function ShortLineCandle(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' ShortLineCandle reuses the same layout: open, high, low and close in columns 0 to 3.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' Core.CdlShortLineLookback decides how many trailing rows of Quote go unscored.
        ReDim outInteger(UBound(Quote) - Core.CdlShortLineLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        retCode = Core.CdlShortLine(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    ''' Shooting Star (CDLSHOOTINGSTAR)
    ''' </summary>
    Public Shared Function ShootingStar(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' ShootingStar feeds the same four reversed columns to its recognizer.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' For 10 rows and a lookback of 1, the upper bound is 9 minus 1, or 8, which gives 9
        ' scores.
        ReDim outInteger(UBound(Quote) - Core.CdlShootingStarLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        ' endIdx is the last reversed bar, which is row 0 of Quote, so the row at index 0 always
        ' gets a score whenever any score is produced.
        retCode = Core.CdlShootingStar(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    ''' Separating Lines (CDLSEPARATINGLINES)
    ''' </summary>
    Public Shared Function SeparatingLines(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' SeparatingLines wraps Core.CdlSeperatingLines, whose name is kept as the library
        ' declares it.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' The sizing rule is the same as elsewhere: rows of Quote minus the lookback.
        ReDim outInteger(UBound(Quote) - Core.CdlSeperatingLinesLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        ' Each bar's score depends on that bar and the earlier bars in reversed order, which are
        ' the later rows of Quote.
        retCode = Core.CdlSeperatingLines(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    '''  Rising/Falling Three Methods (CDLRISEFALL3METHODS) 
    ''' </summary>
    Public Shared Function risefall3(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' risefall3 scores a multi-bar pattern and uses the same pipeline as the other functions.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' Because this pattern spans many bars, its lookback trims more trailing rows of Quote
        ' than the single-bar recognizers do.
        ReDim outInteger(UBound(Quote) - Core.CdlRiseFall3MethodsLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        retCode = Core.CdlRiseFall3Methods(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        ' After this flip, a nonzero entry at index j marks a pattern that ends on row j of Quote.
        Array.Reverse(outInteger)

        Return outInteger

    End Function

    ''' <summary>
    ''' Rickshaw Man (CDLRICKSHAWMAN)
    ''' </summary>
    Public Shared Function Rickshaw(ByVal Data As Object)

        Dim Quote As System.Array
        Dim outInteger() As Integer
        Dim retCode As Core.RetCode

        ' Rickshaw is the last wrapper here and matches the rest step for step.
        Quote = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim arrO As Double(), arrH As Double(), arrL As Double(), arrC As Double()

        ReDim arrO(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrO(i) = Quote(i, 0)
        Next

        ReDim arrH(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrH(i) = Quote(i, 1)
        Next

        ReDim arrL(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrL(i) = Quote(i, 2)
        Next

        ReDim arrC(Quote.GetUpperBound(0))

        For i As Integer = 0 To UBound(Quote)
            arrC(i) = Quote(i, 3)
        Next

        Array.Reverse(arrC)
        Array.Reverse(arrO)
        Array.Reverse(arrH)
        Array.Reverse(arrL)

        ' Core.CdlRickshawManLookback sizes the buffer so it matches the library's output count
        ' exactly.
        ReDim outInteger(UBound(Quote) - Core.CdlRickshawManLookback)

        Dim startIdx As Integer
        Dim endIdx As Integer
        Dim outBegIdx As Integer
        Dim outNBElement As Integer

        startIdx = 0
        endIdx = UBound(Quote)

        retCode = Core.CdlRickshawMan(startIdx, endIdx, arrO, arrH, arrL, arrC, outBegIdx, outNBElement, outInteger)

        ' The reversed scores line up with Quote's rows, the same as every other function in this
        ' class.
        Array.Reverse(outInteger)

        Return outInteger

    End Function

End Class
