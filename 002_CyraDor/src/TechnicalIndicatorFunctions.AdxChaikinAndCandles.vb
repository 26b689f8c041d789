' Runs TA-Lib indicator and candlestick functions on price ranges that are supplied newest-first.
' Each shared function turns its input into a two-dimensional array through
' TechnicalCommonMethods.OHLCDoubleData. It copies the needed columns into one-dimensional Double
' arrays and reverses them to oldest-first, because TA-Lib reads bars in index order. It sizes the
' output from the matching Lookback call, runs the Core function, then reverses the output so
' index 0 is again the newest bar. When My.Settings.UseDefaultValuesforTech is True, fixed periods
' replace the caller's arguments.
Imports TicTacTec.TA.Library
Imports TicTacTec.TA.Library.Core

Partial Public Class TechnicalIndicatorFunctions
    'Absolute Price Osc
    Public Shared Function AbsolutePriceOcillator(ByVal _Close As Object, ByVal FastPeriod As Integer, ByVal SlowPeriod As Integer)
        Dim TemporaryArray As Array
        Dim RetCode As RetCode
        ' Only column 0 is read, so the range is expected to hold the closes in its first column,
        ' one row per bar.
        TemporaryArray = TechnicalCommonMethods.OHLCDoubleData(_Close)
        Dim ClosePrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            ClosePrices(i) = TemporaryArray(i, 0)
        Next
        ' Reversing makes index 0 the oldest close; Apo then computes each value from the bars
        ' before it, not after.
        Array.Reverse(ClosePrices)
        ' With the setting on, the caller's periods are ignored and the common 12/26 pair is used.
        If My.Settings.UseDefaultValuesforTech = True Then
            FastPeriod = 12
            SlowPeriod = 26
        Else
            FastPeriod = FastPeriod
            SlowPeriod = SlowPeriod
        End If
        ' Example: 50 rows give an upper bound of 49, and the SMA lookback for a slow period of 26
        ' is 25. The upper bound becomes 24, so there are 25 slots, which is exactly what Apo
        ' writes for bars 25 to 49. With 25 rows the array is empty; with fewer, Dim fails on the
        ' negative bound.
        Dim apoOutput(UBound(TemporaryArray) - Core.ApoLookback(FastPeriod, SlowPeriod, MAType.Sma)) As Double
        ' The two -10 literals fill the out parameters for first-valid index and element count;
        ' their written values are not kept, since the array size already matches the produced
        ' count.
        RetCode = TicTacTec.TA.Library.Core.Apo(0, UBound(TemporaryArray), ClosePrices, FastPeriod, SlowPeriod, MAType.Sma, -10, -10, apoOutput)
        ' After this, element 0 is the value for the newest bar, and the 25 oldest bars have no
        ' entry, so the result is shorter than the input.
        Array.Reverse(apoOutput)
        Return apoOutput
    End Function
    'ADX- Average Directional Movement Rating
    Public Shared Function AverageDirectionalMovementRating(ByVal Data As Object, ByVal days As Integer)
        Dim tempdata As Array
        Dim RetCode As RetCode
        tempdata = TechnicalCommonMethods.OHLCDoubleData(Data)
        ' This range carries high, low and close in columns 0, 1 and 2; the candle and Chaikin
        ' functions below expect an extra open column first.
        Dim highPrices(tempdata.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempdata)
            highPrices(i) = tempdata(i, 0)
        Next
        Dim lowPrices(tempdata.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempdata)
            lowPrices(i) = tempdata(i, 1)
        Next
        Dim closePrices(tempdata.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempdata)
            closePrices(i) = tempdata(i, 2)
        Next
        ' All three series must be reversed together so that the same index means the same bar in
        ' each array.
        Array.Reverse(closePrices)
        Array.Reverse(highPrices)
        Array.Reverse(lowPrices)
        Dim lengths As Integer
        ' A default of 14 replaces days; the same length drives both the lookback sizing and the
        ' Adxr call, so they stay in step.
        If My.Settings.UseDefaultValuesforTech = True Then
            lengths = 14
        Else
            lengths = days
        End If
        ' AdxrLookback(14) is 40 (ADX lookback 27 plus 13). From 50 rows this gives an upper bound
        ' of 9, or 10 values. At 40 rows the array is empty, and below that the Dim fails.
        Dim outsidePriceADX(UBound(tempdata) - Core.AdxrLookback(lengths)) As Double
        RetCode = TicTacTec.TA.Library.Core.Adxr(0, UBound(tempdata), highPrices, lowPrices, closePrices, lengths, -10, -10, outsidePriceADX)
        ' Index 0 becomes the newest bar's ADXR, matching the newest-first order of the input
        ' range.
        Array.Reverse(outsidePriceADX)
        Return outsidePriceADX
    End Function
    'ADX-- Average Directional Movement
    Public Shared Function AverageDirectionalMovement(ByVal Data As Object, ByVal days As Integer)
        Dim tempdata As Array
        Dim RetCode As RetCode
        tempdata = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrices(tempdata.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempdata)
            highPrices(i) = tempdata(i, 0)
        Next
        Dim lowPrices(tempdata.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempdata)
            lowPrices(i) = tempdata(i, 1)
        Next
        Dim closePrices(tempdata.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempdata)
            closePrices(i) = tempdata(i, 2)
        Next
        Array.Reverse(closePrices)
        Array.Reverse(highPrices)
        Array.Reverse(lowPrices)
        Dim lengths As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            lengths = 14
        Else
            lengths = days
        End If
        ' AdxLookback(14) is 27, so 50 rows yield an upper bound of 22 and 23 ADX values. This is
        ' a shorter lookback than ADXR, which smooths ADX a second time.
        Dim OutSidePriceADx(UBound(tempdata) - Core.AdxLookback(lengths)) As Double
        RetCode = TicTacTec.TA.Library.Core.Adx(0, UBound(tempdata), highPrices, lowPrices, closePrices, lengths, -10, -10, OutSidePriceADx)
        Array.Reverse(OutSidePriceADx)
        Return OutSidePriceADx
    End Function
    'Chaikin A/D Oscillator
    Public Shared Function ChaikinADOscillator(ByVal Data As Object, ByVal _volume As Object, ByVal FastPeriod As Integer, ByVal SlowPeriod As Integer)
        Dim TemporaryArray As Array
        Dim RetCode As RetCode
        TemporaryArray = TechnicalCommonMethods.OHLCDoubleData(Data)
        ' Four columns are read here in open, high, low, close order, so the price range must
        ' include the open even though AdOsc uses only high, low and close with volume.
        Dim OpenPrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            OpenPrices(i) = TemporaryArray(i, 0)
        Next
        Dim HighPrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            HighPrices(i) = TemporaryArray(i, 1)
        Next
        Dim LowPrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            LowPrices(i) = TemporaryArray(i, 2)
        Next
        Dim ClosePrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            ClosePrices(i) = TemporaryArray(i, 3)
        Next
        Array.Reverse(ClosePrices)
        Array.Reverse(OpenPrices)
        Array.Reverse(HighPrices)
        Array.Reverse(LowPrices)
        ' Volume comes from its own range. That range needs at least as many rows as the price
        ' range, in the same newest-first order; only the rows beside the price rows are read, so
        ' older extra rows do not shift the bars after the reversal.
        Dim tempVolume As Array = TechnicalCommonMethods.VolumeDoubleData(_volume)
        ' Volume is sized from the price range, so tempVolume must have at least as many rows, or
        ' the index in the loop goes past its end.
        Dim Volume(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            Volume(i) = tempVolume(i, 0)
        Next
        Array.Reverse(Volume)
        ' With the setting on, the fast and slow EMA periods become 3 and 10 whatever the caller
        ' passed.
        If My.Settings.UseDefaultValuesforTech = True Then
            FastPeriod = 3
            SlowPeriod = 10
        Else
            FastPeriod = FastPeriod
            SlowPeriod = SlowPeriod
        End If

        ' The AdOsc lookback is the slow EMA's lookback: for 10 that is 9. From 50 bars the upper
        ' bound is 40, giving 41 oscillator values.
        Dim OutSideADOsc(UBound(TemporaryArray) - Core.AdOscLookback(FastPeriod, SlowPeriod)) As Double
        ' The high, low, close and volume arrays are passed in the same oldest-first order, so
        ' each bar's money flow uses matching entries.
        RetCode = TicTacTec.TA.Library.Core.AdOsc(0, UBound(TemporaryArray), HighPrices, LowPrices, ClosePrices, Volume, FastPeriod, SlowPeriod, -10, -10, OutSideADOsc)
        Array.Reverse(OutSideADOsc)
        Return OutSideADOsc
    End Function
    'Chaikin A/D Line
    Public Shared Function ChaikinADLine(ByVal Data, ByVal _volume)
        Dim TemporaryArray As Array
        Dim RetCode As RetCode
        TemporaryArray = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim OpenPrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            OpenPrices(i) = TemporaryArray(i, 0)
        Next
        Dim HighPrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            HighPrices(i) = TemporaryArray(i, 1)
        Next
        Dim LowPrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            LowPrices(i) = TemporaryArray(i, 2)
        Next
        Dim ClosePrices(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            ClosePrices(i) = TemporaryArray(i, 3)
        Next
        Array.Reverse(OpenPrices)
        Array.Reverse(ClosePrices)
        Array.Reverse(HighPrices)
        Array.Reverse(LowPrices)
        ' Volume is read the same way as in the oscillator, one row per price row, taken from the
        ' first column of the volume range.
        Dim tempVolume As Array = TechnicalCommonMethods.VolumeDoubleData(_volume)
        Dim Volume(TemporaryArray.GetUpperBound(0)) As Double
        For i = 0 To UBound(TemporaryArray)
            Volume(i) = tempVolume(i, 0)
        Next
        Array.Reverse(Volume)
        ' AdLookback is 0 in TA-Lib, so the line has one value per input bar and the output keeps
        ' the full length of the price range.
        Dim OutSideADLine(UBound(TemporaryArray) - Core.AdLookback()) As Double
        RetCode = TicTacTec.TA.Library.Core.Ad(0, UBound(TemporaryArray), HighPrices, LowPrices, ClosePrices, Volume, -10, -10, OutSideADLine)
        ' The accumulation runs oldest to newest; after reversing, element 0 holds the running
        ' total at the newest bar.
        Array.Reverse(OutSideADLine)
        Return OutSideADLine
    End Function

    ''' <summary>
    ''' Returns one Integer per bar after the lookback, from TA-Lib's pattern scan over open, high,
    ''' low and close columns 0 to 3.
    ''' </summary>
    Public Shared Function ThreeOutsideUpDown(ByVal Data)

        Dim tempData As Array
        Dim Outinteger As Integer()
        Dim RetCode As RetCode
        tempData = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim OpenPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            OpenPrices(i) = tempData(i, 0)
        Next
        Dim HighPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            HighPrices(i) = tempData(i, 1)
        Next
        Dim LowPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            LowPrices(i) = tempData(i, 2)
        Next
        Dim ClosePrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            ClosePrices(i) = tempData(i, 3)
        Next
        Array.Reverse(ClosePrices)
        Array.Reverse(OpenPrices)
        Array.Reverse(HighPrices)
        Array.Reverse(LowPrices)
        ' ReDim allocates the Integer output; its length is the number of rows minus the lookback
        ' of the three-bar outside pattern.
        ReDim Outinteger(UBound(tempData) - Core.Cdl3OutsideLookback())
        ' Cdl3Outside writes zero where the pattern is absent and a signed nonzero value where it
        ' completes, with the sign giving its direction.
        RetCode = TicTacTec.TA.Library.Core.Cdl3Outside(0, UBound(tempData), OpenPrices, HighPrices, LowPrices, ClosePrices, -10, -10, Outinteger)
        ' Reversed so element 0 is the signal for the newest bar, in line with the numeric
        ' indicators above.
        Array.Reverse(Outinteger)
        Return Outinteger
    End Function
    Public Shared Function ThreeStarsInTheSouth(ByVal Data)
        Dim tempData As Array
        Dim Outinteger As Integer()
        Dim RetCode As RetCode
        tempData = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim OpenPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            OpenPrices(i) = tempData(i, 0)
        Next
        Dim HighPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            HighPrices(i) = tempData(i, 1)
        Next
        Dim LowPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            LowPrices(i) = tempData(i, 2)
        Next
        Dim ClosePrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            ClosePrices(i) = tempData(i, 3)
        Next
        Array.Reverse(ClosePrices)
        Array.Reverse(OpenPrices)
        Array.Reverse(HighPrices)
        Array.Reverse(LowPrices)
        ' The lookback here also covers the bars TA-Lib averages to judge candle body and shadow
        ' sizes, not only the pattern's own bars.
        ReDim Outinteger(UBound(tempData) - Core.Cdl3StarsInSouthLookback)
        RetCode = TicTacTec.TA.Library.Core.Cdl3StarsInSouth(0, UBound(tempData), OpenPrices, HighPrices, LowPrices, ClosePrices, -10, -10, Outinteger)
        Array.Reverse(Outinteger)
        Return Outinteger
    End Function

    Public Shared Function ThreeBlackCrows(ByVal Data)
        Dim tempData As Array
        Dim Outinteger As Integer()
        Dim RetCode As RetCode
        tempData = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim OpenPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            OpenPrices(i) = tempData(i, 0)
        Next
        Dim HighPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            HighPrices(i) = tempData(i, 1)
        Next
        Dim LowPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            LowPrices(i) = tempData(i, 2)
        Next
        Dim ClosePrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            ClosePrices(i) = tempData(i, 3)
        Next
        Array.Reverse(ClosePrices)
        Array.Reverse(OpenPrices)
        Array.Reverse(HighPrices)
        Array.Reverse(LowPrices)
        ' The same sizing rule holds: the output length is the number of rows minus this pattern's
        ' lookback, so too few rows leave no slots.
        ReDim Outinteger(UBound(tempData) - Core.Cdl3BlackCrowsLookback)
        RetCode = TicTacTec.TA.Library.Core.Cdl3BlackCrows(0, UBound(tempData), OpenPrices, HighPrices, LowPrices, ClosePrices, -10, -10, Outinteger)
        Array.Reverse(Outinteger)
        Return Outinteger
    End Function

    Public Shared Function ThreeAdvancingWhiteSoldiers(ByVal Data)
        Dim tempData As Array
        Dim indicatorOutput As Integer()
        Dim RetCode As RetCode
        tempData = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim OpenPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            OpenPrices(i) = tempData(i, 0)
        Next
        Dim HighPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            HighPrices(i) = tempData(i, 1)
        Next
        Dim LowPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            LowPrices(i) = tempData(i, 2)
        Next
        Dim ClosePrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            ClosePrices(i) = tempData(i, 3)
        Next
        Array.Reverse(ClosePrices)
        Array.Reverse(OpenPrices)
        Array.Reverse(HighPrices)
        Array.Reverse(LowPrices)
        ' The array is sized from Cdl3WhiteSoldiersLookback, so every slot lines up with a bar the
        ' scan can actually judge.
        ReDim indicatorOutput(UBound(tempData) - Core.Cdl3WhiteSoldiersLookback())
        RetCode = TicTacTec.TA.Library.Core.Cdl3WhiteSoldiers(0, UBound(tempData), OpenPrices, HighPrices, LowPrices, ClosePrices, -10, -10, indicatorOutput)
        Array.Reverse(indicatorOutput)
        Return indicatorOutput
    End Function

    Public Shared Function DarkCloudColor(ByVal Data As Object, ByVal _penetration As Double)
        Dim tempData As Array
        Dim indicatorOutput As Integer()
        Dim RetCode As RetCode
        tempData = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim OpenPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            OpenPrices(i) = tempData(i, 0)
        Next
        Dim HighPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            HighPrices(i) = tempData(i, 1)
        Next
        Dim LowPrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            LowPrices(i) = tempData(i, 2)
        Next
        Dim ClosePrices(tempData.GetUpperBound(0)) As Double
        For i = 0 To UBound(tempData)
            ClosePrices(i) = tempData(i, 3)
        Next
        Array.Reverse(ClosePrices)
        Array.Reverse(OpenPrices)
        Array.Reverse(HighPrices)
        Array.Reverse(LowPrices)
        Dim penetration As Double
        ' With the setting on, penetration becomes 0.3, meaning the second candle must close that
        ' fraction of the way into the first candle's body.
        If My.Settings.UseDefaultValuesforTech = True Then
            penetration = 0.3
        Else
            penetration = _penetration
        End If
        ' The same penetration goes to the lookback and to the scan, so the array size and the
        ' values written agree.
        ReDim indicatorOutput(UBound(tempData) - Core.CdlDarkCloudCoverLookback(penetration))
        RetCode = TicTacTec.TA.Library.Core.CdlDarkCloudCover(0, UBound(tempData), OpenPrices, HighPrices, LowPrices, ClosePrices, penetration, -10, -10, indicatorOutput)
        ' Element 0 becomes the newest bar's signal, with zero meaning no dark cloud cover found
        ' on that bar.
        Array.Reverse(indicatorOutput)
        Return indicatorOutput
    End Function

End Class
