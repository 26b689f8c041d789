' Wraps TA-Lib routines for candlestick patterns, true range, average true range and normalized
' average true range as shared methods. Each method takes one price dataset and returns one result
' array. Every method follows the same path: TechnicalCommonMethods.OHLCDoubleData turns the
' argument into a two-dimensional array of rows by price columns, and each needed column is copied
' into its own Double array. All of those arrays are reversed, a TA-Lib call fills an output sized
' from the matching lookback function, and that output is reversed back. When
' My.Settings.UseDefaultValuesforTech is True, a fixed period or penetration replaces the caller's
' value, and the pattern methods return Integer arrays while the range methods return Double
' arrays.
Imports TicTacTec.TA.Library.Core
Partial Public Class TechnicalIndicatorFunctions


    'DLL FUNCTIONS'
#Region "TA Lib DLL calls"

    ''' <summary>
    ''' Runs TA-Lib's evening star detection over every row and returns one Integer per row that has
    ''' enough bars before it in TA-Lib's order, with result index m belonging to source row m. The
    ''' _penetration argument reaches TA-Lib only when the defaults setting is not True.
    ''' </summary>
    Public Shared Function EveningStar(Data As Object, _penetration As Double)
        ' The conversion happens once per call and its shape drives everything below: dimension 0
        ' counts rows, and dimension 1 holds the price columns, read here as open, high, low and
        ' close at indexes 0 to 3.
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        ' Sizing with GetUpperBound(0) gives one slot per row; the loops use UBound(OHLCArray, 1),
        ' which is the same first dimension because UBound numbers dimensions from 1.
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        ' TA-Lib walks its inputs from index 0 upward and judges each bar using the bars before
        ' it, so the rows are flipped before the call. All four arrays must be flipped together,
        ' or one candle would mix prices from different rows.
        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        Dim penetration As Double

        ' A True setting overrides the caller: 0.3 is used for both the lookback and the pattern
        ' call, whatever _penetration holds.
        If My.Settings.UseDefaultValuesforTech = True Then
            penetration = 0.3
        Else
            penetration = _penetration
        End If

        ' This is the number of results: the row count minus the bars TA-Lib
        ' needs before its first output. For example, 100 rows give UBound 99, and a lookback of 2
        ' gives 99 - 2 + 1 = 98 results.
        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlEveningStarLookback(penetration) + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' Value(resultCount - 1) declares resultCount entries. If the row count equals the
        ' lookback, resultCount is 0 and the upper bound of -1 yields an empty array.
        Dim Value(resultCount - 1) As Integer
        ' outBegIdx and outNBElement are not read after the call, so the row alignment done by the
        ' final reversal depends on Value's length matching the number of outputs TA-Lib writes.
        Dim rc As TicTacTec.TA.Library.Core.RetCode
        'START TA FUNCTION'

        rc = CdlEveningStar(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, penetration, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)

        ' After the reversal, the first output, which TA-Lib ties to reversed input index
        ' lookback, ends up last. With 100 rows and a lookback of 2, reversed index k holds source
        ' row 99 - k and output j belongs to reversed index 2 + j, so after the flip entry m
        ' belongs to source row m for m from 0 to 97. Source rows 98 and 99 get no entry.
        Return Value
    End Function

    ''' <summary>
    ''' Runs the same pipeline as EveningStar with no tuning parameter. CdlHaramiCrossLookback takes
    ''' no arguments, so the output size depends only on the row count.
    ''' </summary>
    Public Shared Function HaramiCross(Data As Object)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        ' The lookback is subtracted from the last row index rather than the row count, which is
        ' why the + 1 is needed to count every bar from the lookback position to the end.
        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlHaramiCrossLookback() + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Integer
        Dim rc As TicTacTec.TA.Library.Core.RetCode

        'START TA FUNCTION'

        rc = CdlHaramiCross(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)

        Return Value
    End Function

    ''' <summary>
    ''' Runs the same pipeline as EveningStar, but the default penetration is 0.5 instead of 0.3.
    ''' </summary>
    Public Shared Function MatHold(Data As Object, _penetration As Double)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        Dim penetration As Double

        ' When the setting is True, 0.5 replaces _penetration for both the lookback and the
        ' pattern call, so those two always see the same value.
        If My.Settings.UseDefaultValuesforTech = True Then
            penetration = 0.5
        Else
            penetration = _penetration
        End If

        ' Passing the same penetration to CdlMatHoldLookback as to CdlMatHold keeps resultCount
        ' equal to the number of outputs the call writes.
        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlMatHoldLookback(penetration) + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Integer
        Dim rc As TicTacTec.TA.Library.Core.RetCode
        'START TA FUNCTION'

        rc = CdlMatHold(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, penetration, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)
        ' Entries line up with source rows in the same way as in EveningStar, and the last
        ' lookback rows in source order have none.
        Return Value
    End Function

    ''' <summary>
    ''' Returns TA-Lib's true range per bar as Doubles, aligned to source rows like the pattern
    ''' methods. Only three columns are copied: columns 0, 1 and 2 of the converted array are taken
    ''' as high, low and close, while the pattern methods in this file read high, low and close from
    ''' columns 1, 2 and 3.
    ''' </summary>
    Public Shared Function TRANGE(Data As Object)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 0)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 1)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 2)
        Next

        ' True range compares each bar with the bar before it in TA-Lib's order; after these
        ' reversals, that earlier bar is the next row in source order.
        Array.Reverse(Close_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)
        ' TrueRangeLookback takes no period, so the size again depends only on the row count.
        Dim resultCount As Integer = UBound(OHLCArray, 1) - TrueRangeLookback() + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' Value is Double here because true range is a price distance, while the pattern methods
        ' hold Integer signals.
        Dim Value(resultCount - 1) As Double
        Dim rc As TicTacTec.TA.Library.Core.RetCode

        'START TA FUNCTION'

        rc = TrueRange(0, UBound(OHLCArray, 1), High_Price, Low_Price, Close_Price, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)

        Return Value
    End Function

    ''' <summary>
    ''' Returns TA-Lib's normalized average true range (the average true range as a percentage of
    ''' the close) over timePeriod bars. It reads the same three columns as TRANGE and aligns its
    ''' output to source rows the same way.
    ''' </summary>
    Public Shared Function NATR(Data As Object, days As Integer)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 0)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 1)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 2)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        Dim timePeriod As Integer

        ' When the setting is True, 14 replaces days for both NatrLookback and the call, so the
        ' result size and the period TA-Lib averages over always agree.
        If My.Settings.UseDefaultValuesforTech = True Then
            timePeriod = 14
        Else
            timePeriod = days
        End If

        ' With R rows and a lookback of L, this leaves R - L entries, and the last L rows in
        ' source order get no value. If days is below what TA-Lib accepts, the lookback and the
        ' call both receive that same value.
        Dim resultCount As Integer = UBound(OHLCArray, 1) - NatrLookback(timePeriod) + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Double
        ' The call below is fully qualified because Visual Basic names ignore case: an unqualified
        ' Natr would bind to this class's own NATR method instead of the library routine.
        Dim rc As TicTacTec.TA.Library.Core.RetCode
        'START TA FUNCTION'

        rc = TicTacTec.TA.Library.Core.Natr(0, UBound(OHLCArray, 1), High_Price, Low_Price, Close_Price, timePeriod, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)

        ' The result is returned through the method's implicit Object return type as a boxed
        ' Double array.
        Return Value
    End Function

    ''' <summary>
    ''' Follows the same steps as NATR but calls TA-Lib's Atr, which gives the average true range in
    ''' price units rather than as a percentage of the close.
    ''' </summary>
    Public Shared Function ATR(Data As Object, days As Integer)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 0)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 1)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 2)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        Dim timePeriod As Integer

        ' The default of 14 bars applies only when the setting is True; otherwise days is passed
        ' straight to AtrLookback and Atr.
        If My.Settings.UseDefaultValuesforTech = True Then
            timePeriod = 14
        Else
            timePeriod = days
        End If

        Dim resultCount As Integer = UBound(OHLCArray, 1) - AtrLookback(timePeriod) + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Double
        ' As in NATR, the library call below is fully qualified so that it does not resolve to
        ' this class's own ATR method.
        Dim rc As TicTacTec.TA.Library.Core.RetCode
        'START TA FUNCTION'

        rc = TicTacTec.TA.Library.Core.Atr(0, UBound(OHLCArray, 1), High_Price, Low_Price, Close_Price, timePeriod, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)

        Return Value
    End Function

    ''' <summary>
    ''' Runs TA-Lib's CdlXSideGap3Methods, a single detector covering both gap directions, through
    ''' the same pipeline as the other pattern methods, with no tuning parameter.
    ''' </summary>
    Public Shared Function UpsideDownGap(Data As Object)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        ' The lookback comes from CdlXSideGap3MethodsLookback so that the output size matches the
        ' routine actually called below.
        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlXSideGap3MethodsLookback() + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Integer
        Dim rc As TicTacTec.TA.Library.Core.RetCode

        'START TA FUNCTION'

        rc = CdlXSideGap3Methods(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)
        Return Value
    End Function

    ''' <summary>
    ''' Detects TA-Lib's upside gap two crows pattern using the shared pattern pipeline, with no
    ''' tuning parameter; it returns one Integer per row that has enough bars before it.
    ''' </summary>
    Public Shared Function UpsideGap2Crows(Data As Object)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        ' The lookback is fixed by TA-Lib for this pattern, so only the row count decides how many
        ' entries come back.
        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlUpsideGap2CrowsLookback() + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Integer
        Dim rc As TicTacTec.TA.Library.Core.RetCode

        'START TA FUNCTION'

        rc = CdlUpsideGap2Crows(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)
        Return Value
    End Function

    ''' <summary>
    ''' Detects TA-Lib's stalled pattern using the shared pattern pipeline, with no tuning
    ''' parameter; the reversals before and after the call keep result index m tied to source row m.
    ''' </summary>
    Public Shared Function StalledPattern(Data As Object)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlStalledPatternLookback() + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Integer
        Dim rc As TicTacTec.TA.Library.Core.RetCode

        'START TA FUNCTION'

        rc = CdlStalledPattern(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)
        Return Value
    End Function

    ''' <summary>
    ''' Detects TA-Lib's unique three river pattern using the shared pattern pipeline, with no
    ''' tuning parameter.
    ''' </summary>
    Public Shared Function Unique3River(Data As Object)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlUnique3RiverLookback() + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Integer
        Dim rc As TicTacTec.TA.Library.Core.RetCode

        'START TA FUNCTION'

        rc = CdlUnique3River(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)
        Return Value
    End Function

    ''' <summary>
    ''' Detects TA-Lib's tristar pattern using the shared pattern pipeline, with no tuning
    ''' parameter; its output is sized from CdlTristarLookback.
    ''' </summary>
    Public Shared Function Tristar(Data As Object)
        Dim OHLCArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open_Price() As Double = New Double(OHLCArray.GetUpperBound(0)) {}
        Dim High_Price() As Double
        Dim Low_Price() As Double
        Dim Close_Price() As Double
        For i = 0 To UBound(OHLCArray, 1)
            Open_Price(i) = OHLCArray(i, 0)
        Next

        High_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            High_Price(i) = OHLCArray(i, 1)
        Next

        Low_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Low_Price(i) = OHLCArray(i, 2)
        Next

        Close_Price = New Double(OHLCArray.GetUpperBound(0)) {}
        For i = 0 To UBound(OHLCArray, 1)
            Close_Price(i) = OHLCArray(i, 3)
        Next

        Array.Reverse(Close_Price)
        Array.Reverse(Open_Price)
        Array.Reverse(High_Price)
        Array.Reverse(Low_Price)

        Dim resultCount As Integer = UBound(OHLCArray, 1) - CdlTristarLookback() + 1
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim Value(resultCount - 1) As Integer
        Dim rc As TicTacTec.TA.Library.Core.RetCode

        'START TA FUNCTION'

        rc = CdlTristar(0, UBound(OHLCArray, 1), Open_Price, High_Price, Low_Price, Close_Price, outBegIdx, outNBElement, Value)

        'END TA FUNCTION'
        Array.Reverse(Value)
        ' As in the other methods, entry m belongs to source row m, and the rows at the end of
        ' source order that fall inside the lookback have no entry.
        Return Value
    End Function

#End Region

End Class
