' Wraps TA-Lib candlestick-pattern recognizers so that each takes one block of price rows and
' returns an integer array of pattern signals. Every function follows the same path.
' TechnicalCommonMethods.OHLCDoubleData turns the input into a two-dimensional array whose columns
' 0 to 3 are open, high, low and close. Those columns are copied into four one-dimensional Double
' arrays, and all four are reversed before the library recognizer fills an output array sized by
' its lookback. That output is then reversed back and returned. MorningStar and MorningDojiStar
' also take a penetration, which the application setting UseDefaultValuesforTech can replace with
' 0.3.
Imports TicTacTec.TA.Library
Imports System.Runtime.Caching
Imports CyraDor.TechnicalIndicatorFunctions.TAPlusCurrentBar
Imports MarketXls.Utilities
Imports Microsoft.VisualBasic
Imports Pelteren.Common


Partial Public Class TechnicalIndicatorFunctions


#Region "Candlestick TA"


    ''' <summary>
    ''' Returns one integer per input row that has enough history behind it for the recognizer, in
    ''' the same row order as the input. The trace at the output reversal below shows how the rows
    ''' line up.
    ''' </summary>
    Public Shared Function Piercing(ByVal Data As Object) As Object


        ' Rows are the first dimension and the four price fields are the second. Every later bound
        ' comes from the row bound, so a block with n rows gives arrays indexed 0 to n-1.
        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        ' Each of the four copies sizes its array from the row bound and takes one fixed column: 0
        ' for open, 1 for high, 2 for low and 3 for close.
        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        ' All four series must be reversed together, because reversing only some would pair one
        ' row's open with another row's close. The library scans from index 0 upward, so after the
        ' reversal the last input row is treated as the oldest bar.
        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' The output has n minus the lookback slots, one for each bar the recognizer can evaluate
        ' after skipping the bars it needs as history. With 10 rows and a lookback of 3, the upper
        ' bound is 9 - 3 = 6, giving seven slots. Getting any result at all needs more rows than
        ' the lookback.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlPiercingLookback) As Integer
        ' The call replaces both values: outBeg becomes the first bar it evaluated, counted in
        ' reversed order, and outNb becomes the number of results it wrote.
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10


        ' Start index 0 and end index UBound cover every row. The recognizer writes its result for
        ' bar outBeg into OutPut(0), and each result is an integer that is zero where the pattern
        ' is absent and nonzero, signed by direction, where it is found.
        retCode = Core.CdlPiercing(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        ' Reversing the output realigns it with the input. With 10 rows and a lookback of 3,
        ' OutPut(0) held reversed bar 3, which is input row 6, and OutPut(6) held reversed bar 9,
        ' which is input row 0. After the reverse, OutPut(i) belongs to input row i, and input
        ' rows 7 to 9 get no entry.
        Array.Reverse(OutPut)

        Return OutPut

    End Function

    ''' <summary>
    ''' Same pipeline as Piercing but with the on-neck recognizer.
    ''' </summary>
    Public Shared Function OnNeckPattern(ByVal Data As Object) As Object

        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' The lookback and the recognizer called below must name the same pattern. Otherwise the
        ' array size will not match the number of results written, and the alignment traced in
        ' Piercing no longer holds.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlOnNeckLookback) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10


        ' Takes no penetration argument, only the four reversed price series.
        retCode = Core.CdlOnNeck(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function
    ''' <summary>
    ''' Differs from the plain pipeline by taking a penetration value, which is passed to both the
    ''' lookback and the recognizer.
    ''' </summary>
    Public Shared Function MorningStar(ByVal Data As Object, ByVal _penetration As Double) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode
        Dim penetration As Double

        ' When the application setting UseDefaultValuesforTech is on, the caller's _penetration is
        ' ignored and 0.3 is used. This means the same call can give different output depending on
        ' that setting.
        If My.Settings.UseDefaultValuesforTech = True Then
            penetration = 0.3
        Else
            penetration = _penetration
        End If

        ' The lookback is asked with the same penetration that is later passed to the recognizer,
        ' so the array size matches the number of results.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlMorningStarLookback(penetration)) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10

        ' Penetration is passed between the price arrays and outBeg. The result layout and the
        ' reversal that follows are the same as in Piercing.
        retCode = Core.CdlMorningStar(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, penetration, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function

    ''' <summary>
    ''' Same as MorningStar but with the doji-star recognizer.
    ''' </summary>
    Public Shared Function MorningDojiStar(ByVal Data As Object, ByVal _penetration As Double) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode
        Dim penetration As Double

        ' The setting check and the 0.3 default repeat those in MorningStar, so changing the
        ' default means editing both functions.
        If My.Settings.UseDefaultValuesforTech = True Then
            penetration = 0.3
        Else
            penetration = _penetration
        End If

        ' As in MorningStar, the penetration chosen above feeds the lookback, keeping the size
        ' consistent with the call below.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlMorningDojiStarLookback(penetration)) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10

        retCode = Core.CdlMorningDojiStar(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, penetration, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function
    ''' <summary>
    ''' Plain four-series pipeline with the matching-low recognizer; its output is aligned to input
    ''' rows as in Piercing.
    ''' </summary>
    Public Shared Function MatchingLow(ByVal Data As Object) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' This lookback must stay paired with CdlMatchingLow below for the output to line up with
        ' input rows.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlMatchingLowLookback) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10


        retCode = Core.CdlMatchingLow(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function
    ''' <summary>
    ''' Same pipeline with the long-line recognizer; the output is still shorter than the input by
    ''' the lookback.
    ''' </summary>
    Public Shared Function LongLineCandle(ByVal Data As Object) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' If the input has exactly lookback plus one rows, the output holds a single entry, which
        ' after the reverse belongs to input row 0.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlLongLineLookback) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10

        retCode = Core.CdlLongLine(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function
    ''' <summary>
    ''' Same pipeline with the long-legged doji recognizer.
    ''' </summary>
    Public Shared Function LongLeggedDoji(ByVal Data As Object) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' The size comes from this recognizer's own lookback, which can differ from the other
        ' functions' lookbacks. Output lengths therefore vary between functions even for the same
        ' input.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlLongLeggedDojiLookback) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10

        retCode = Core.CdlLongLeggedDoji(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function
    ''' <summary>
    ''' Same pipeline with the ladder-bottom recognizer.
    ''' </summary>
    Public Shared Function LadderBottom(ByVal Data As Object) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' The lookback is paired with CdlLadderBottom below; an input with n rows yields n minus
        ' this lookback signals.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlLadderBottomLookback) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10

        retCode = Core.CdlLadderBottom(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function
    ''' <summary>
    ''' Same pipeline with the kicking recognizer.
    ''' </summary>
    Public Shared Function Kicking(ByVal Data As Object) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' The lookback is paired with CdlKicking below, so each output slot maps to one input row
        ' after the final reverse.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlKickingLookback) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10

        retCode = Core.CdlKicking(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function
    ''' <summary>
    ''' Same pipeline with the kicking-by-length recognizer, which has its own lookback and output
    ''' sizing separate from Kicking.
    ''' </summary>
    Public Shared Function KickingByLength(ByVal Data As Object) As Object


        Dim OHLCData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)

        Dim OpenData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            OpenData(CounterOpen) = CType(OHLCData(CounterOpen, 0), Double)
        Next

        Dim HighData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            HighData(CounterOpen) = CType(OHLCData(CounterOpen, 1), Double)

        Next

        Dim LowData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            LowData(CounterOpen) = CType(OHLCData(CounterOpen, 2), Double)
        Next

        Dim CloseData(OHLCData.GetUpperBound(0)) As Double
        For CounterOpen As Integer = 0 To UBound(OHLCData, 1)
            CloseData(CounterOpen) = CType(OHLCData(CounterOpen, 3), Double)
        Next

        Array.Reverse(CloseData)
        Array.Reverse(OpenData)
        Array.Reverse(LowData)
        Array.Reverse(HighData)

        Dim retCode As Core.RetCode

        ' This lookback must come from the by-length variant, not from Kicking, or the slot count
        ' can differ from the results written.
        Dim OutPut(UBound(OHLCData, 1) - Core.CdlKickingByLengthLookback) As Integer
        Dim outBeg As Integer = -10
        Dim outNb As Integer = -10

        ' Alignment after the reverse depends on OutPut being sized exactly by this recognizer's
        ' lookback.
        retCode = Core.CdlKickingByLength(0, (UBound(OHLCData, 1)), OpenData, HighData, LowData, CloseData, outBeg, outNb, OutPut)

        Array.Reverse(OutPut)

        Return OutPut

    End Function

#End Region

End Class
