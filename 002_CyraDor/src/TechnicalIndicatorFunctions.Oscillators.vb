' Wraps TA-Lib oscillator and directional-movement functions around price rows that each method
' first pulls through TechnicalCommonMethods.OHLCDoubleData. Each method copies the columns it
' needs into separate Double arrays and reverses them. Where a period applies, it chooses fixed
' defaults or the caller's values depending on My.Settings.UseDefaultValuesforTech. It then sizes
' the output from the matching TA-Lib lookback function, runs the indicator over every row, and
' reverses the output back into row order. The methods share no state; indicators with two outputs
' pass both arrays to Combine2ArraysOutput instead of returning one array.
Option Strict Off
Option Explicit On

Imports TicTacTec.TA
Imports TicTacTec.TA.Library
Imports TicTacTec.TA.Library.Core

Partial Public Class TechnicalIndicatorFunctions

    ''' <summary>
    ''' Returns the Ultimate Oscillator as a Double array aligned to the input rows. timePeriod,
    ''' timePeriod1 and timePeriod2 go to Core.UltOsc in that order and are replaced by 7, 14 and 28
    ''' when the defaults setting is on.
    ''' </summary>
    Public Shared Function UltimateOscillator(ByVal Data As Object, ByVal timePeriod As Int32, ByVal timePeriod1 As Int32, ByVal timePeriod2 As Int32)

        Dim resultCode As RetCode
        ' Data2 is typed as plain Array, so reading Data2(i, 0) is late bound and needs Option
        ' Strict Off. The converted data must be two-dimensional, with rows in dimension 0.
        Dim Data2 As Array
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        ' New Double(n) makes n + 1 elements for upper bound n, so each price array gets exactly
        ' one slot per row. Columns 0, 1 and 2 are read as high, low and close.
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            lowPrice(k) = Data2(k, 1)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim l As Integer
        For l = 0 To UBound(Data2, 1)
            closePrice(l) = Data2(l, 2)
        Next
        ' The inputs are reversed before the call and the output after it. The library's last
        ' output belongs to its last input, which is Data2 row 0, so after the second reversal
        ' outReal(n) lines up with Data2 row n. The last lookback rows of Data2 get no value.
        Array.Reverse(closePrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        ' With the setting on, the caller's periods are ignored; the Else branch leaves them
        ' unchanged.
        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            timePeriod = 7
            timePeriod1 = 14
            timePeriod2 = 28
        Else 'use defined values
            timePeriod = timePeriod
            timePeriod1 = timePeriod1
            timePeriod2 = timePeriod2
        End If

        ' With 100 rows UBound is 99, so a lookback of L gives upper bound 99 - L, which is 100 -
        ' L slots. That is exactly the number of values TA-Lib writes when run from index 0 to 99.
        ' With exactly L rows the array is empty, and a shorter series gives a bound below -1,
        ' which the allocation rejects.
        Dim outReal As Double() = New Double(UBound(Data2, 1) - Core.UltOscLookback(timePeriod, timePeriod1, timePeriod2)) {}

        ' The start and end indices cover every row. The two -10 literals sit in the ByRef
        ' begin-index and element-count slots, so those library outputs land in temporaries and
        ' are not kept; the array size is worked out from the lookback instead.
        resultCode = Core.UltOsc(0, UBound(Data2, 1), highPrice, lowPrice, closePrice, timePeriod, timePeriod1, timePeriod2, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Computes slow %K and slow %D with Core.Stoch. The defaults are 5 for fast K, 3 for both slow
    ''' K and slow D, and simple moving averages for both smoothings.
    ''' </summary>
    Public Shared Function stoch(ByVal Data As Object, ByVal FastKPeriod As Int32, ByVal SlowKPeriod As Int32, ByVal SlowKMAType As Int32, ByVal SlowDPeriod As Int32, ByVal SlowDMAType As Int32)

        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            closePrice(k) = Data2(k, 2)
        Next

        Array.Reverse(closePrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            FastKPeriod = 5
            SlowKPeriod = 3
            SlowDPeriod = 3
            ' MAType.Sma is stored in an Int32 parameter, and those Int32 values are later passed
            ' where Core.Stoch expects MAType; Option Strict Off allows both implicit conversions.
            SlowKMAType = MAType.Sma
            SlowDMAType = MAType.Sma
        Else 'use defined values
            FastKPeriod = FastKPeriod
            SlowKPeriod = SlowKPeriod
            SlowDPeriod = SlowDPeriod
            SlowKMAType = SlowKMAType
            SlowDMAType = SlowDMAType
        End If

        ' Both outputs are sized from StochLookback with identical arguments, so they have equal
        ' length; with 100 rows and lookback L, each holds 100 - L values.
        Dim outSlowK As Double() = New Double(UBound(Data2, 1) - (Core.StochLookback(FastKPeriod, SlowKPeriod, SlowKMAType, SlowDPeriod, SlowDMAType))) {}
        Dim outSlowD As Double() = New Double(UBound(Data2, 1) - (Core.StochLookback(FastKPeriod, SlowKPeriod, SlowKMAType, SlowDPeriod, SlowDMAType))) {}

        resultCode = Core.Stoch(0, UBound(Data2, 1), highPrice, lowPrice, closePrice, FastKPeriod, SlowKPeriod, SlowKMAType, SlowDPeriod, SlowDMAType, -10, -10, outSlowK, outSlowD)
        Array.Reverse(outSlowK)
        Array.Reverse(outSlowD)
        ' Slow %K is passed first and slow %D second, each already reversed into row order.
        Return Combine2ArraysOutput(outSlowK, outSlowD)
    End Function

    ''' <summary>
    ''' Plus directional movement needs only highs and lows, so no close column is copied. The
    ''' period falls back to 14 when defaults are on.
    ''' </summary>
    Public Shared Function PLUS_DM(ByVal Data As Object, ByVal days As Integer)
        Dim resultCode As RetCode
        Dim Data2 As Array
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next

        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        ' PlusDMLookback depends only on the chosen period, so the output length changes whenever
        ' days changes while defaults are off.
        Dim outReal As Double() = New Double(UBound(Data2, 1) - Core.PlusDMLookback(ToTimePeriod)) {}

        resultCode = Core.PlusDM(0, UBound(Data2, 1), highPrice, lowPrice, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Mirrors PLUS_DM on the minus side, with the same high and low columns, the same 14-period
    ''' default, and output aligned to Data2 rows after the final reversal.
    ''' </summary>
    Public Shared Function MINUS_DM(ByVal Data As Object, ByVal days As Integer)
        Dim resultCode As RetCode
        Dim Data2 As Array
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next

        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        Dim outReal As Double() = New Double(UBound(Data2, 1) - Core.MinusDMLookback(ToTimePeriod)) {}

        resultCode = Core.MinusDM(0, UBound(Data2, 1), highPrice, lowPrice, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Plus directional indicator. Unlike PLUS_DM it also needs closes, so three columns are copied
    ''' and reversed before Core.PlusDI.
    ''' </summary>
    Public Shared Function PLUS_DI(ByVal Data As Object, ByVal days As Integer)
        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            closePrice(k) = Data2(k, 2)
        Next

        ' All three arrays must be reversed together; reversing only some would pair one bar's
        ' high with another bar's close.
        Array.Reverse(closePrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        Dim outReal As Double() = New Double(UBound(Data2, 1) - (Core.PlusDILookback(ToTimePeriod))) {}

        resultCode = Core.PlusDI(0, UBound(Data2, 1), highPrice, lowPrice, closePrice, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Follows the same flow as PLUS_DI but calls Core.MinusDI, with 14 as the default period.
    ''' </summary>
    Public Shared Function MINUS_DI(ByVal Data As Object, ByVal days As Integer)
        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            closePrice(k) = Data2(k, 2)
        Next

        Array.Reverse(closePrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        ' The length follows MinusDILookback for the chosen period, matching what Core.MinusDI
        ' writes over the full index range.
        Dim outReal As Double() = New Double(UBound(Data2, 1) - (Core.MinusDILookback(ToTimePeriod))) {}

        resultCode = Core.MinusDI(0, UBound(Data2, 1), highPrice, lowPrice, closePrice, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Money Flow Index over high, low and close plus a separate volume source read through
    ''' VolumeDoubleData.
    ''' </summary>
    Public Shared Function MFI(ByVal Data As Object, ByVal _volume As Object, ByVal days As Integer)
        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            closePrice(k) = Data2(k, 2)
        Next

        Array.Reverse(closePrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim Volume2 As Array
        Volume2 = TechnicalCommonMethods.VolumeDoubleData(_volume)
        ' The volume array is sized and filled by Data2's row count, so Volume2 must be
        ' two-dimensional with at least that many rows. Only its column 0 is read.
        Dim volume As Double() = New Double(Data2.GetUpperBound(0)) {}
        Dim ii As Integer
        For ii = 0 To UBound(Data2, 1)
            volume(ii) = Volume2(ii, 0)
        Next
        ' Only the volume rows beside the price rows are read, and they are reversed along with
        ' the prices so each volume stays aligned with its bar.
        Array.Reverse(volume)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        ' Sized by MfiLookback for the chosen period, so with 100 rows the array holds 100 minus
        ' that lookback values.
        Dim outReal As Double() = New Double(UBound(Data2, 1) - (Core.MfiLookback(ToTimePeriod))) {}

        resultCode = Core.Mfi(0, UBound(Data2, 1), highPrice, lowPrice, closePrice, volume, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Calls Core.Dx, the directional movement index, over high, low and close with a 14-period
    ''' default.
    ''' </summary>
    Public Shared Function DirectionalMovementIndex(ByVal Data As Object, ByVal days As Integer)
        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            closePrice(k) = Data2(k, 2)
        Next

        Array.Reverse(closePrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        ' DxLookback sets how many trailing rows of Data2 get no value after the final reversal.
        Dim outReal As Double() = New Double(UBound(Data2, 1) - Core.DxLookback(ToTimePeriod)) {}

        resultCode = Core.Dx(0, UBound(Data2, 1), highPrice, lowPrice, closePrice, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Commodity Channel Index via Core.Cci. The Period argument is used only when defaults are
    ''' off; otherwise the period is 14.
    ''' </summary>
    Public Shared Function CommodityChannelIndex(ByVal Data As Object, ByVal Period As Integer)
        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            closePrice(k) = Data2(k, 2)
        Next

        Array.Reverse(closePrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = Period
        End If

        ' The output length is the row count minus CciLookback of the chosen period.
        Dim outReal As Double() = New Double(UBound(Data2, 1) - Core.CciLookback(ToTimePeriod)) {}

        resultCode = Core.Cci(0, UBound(Data2, 1), highPrice, lowPrice, closePrice, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Balance of Power reads four columns, taking column 0 as open and column 3 as close, unlike
    ''' the three-column high, low, close layout read by the other methods. No period or settings
    ''' lookup applies here.
    ''' </summary>
    Public Shared Function BalanceOfPower(ByVal Data As Object)
        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim openPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            openPrice(i) = Data2(i, 0)
        Next
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            highPrice(j) = Data2(j, 1)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim k As Integer
        For k = 0 To UBound(Data2, 1)
            lowPrice(k) = Data2(k, 2)
        Next
        Dim closePrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim l As Integer
        For l = 0 To UBound(Data2, 1)
            closePrice(l) = Data2(l, 3)
        Next

        Array.Reverse(closePrice)
        Array.Reverse(openPrice)
        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        ' BopLookback takes no arguments and is zero in TA-Lib, since each value uses only its own
        ' bar, so outReal has one value per row.
        Dim outReal As Double() = New Double(UBound(Data2, 1) - (Core.BopLookback())) {}

        resultCode = Core.Bop(0, UBound(Data2, 1), openPrice, highPrice, lowPrice, closePrice, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function


    ''' <summary>
    ''' Computes Aroon down and Aroon up from highs and lows only, with a 14-period default, and
    ''' returns them through Combine2ArraysOutput with down first.
    ''' </summary>
    Public Shared Function Aaroon(ByVal Data As Object, ByVal days As Integer)

        Dim Data2 As Array
        Dim resultCode As RetCode
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next

        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        ' Both Aroon outputs share one lookback, so the two arrays always have equal length.
        Dim outAroonDown As Double() = New Double(UBound(Data2, 1) - (Core.AroonLookback(ToTimePeriod))) {}
        Dim outAroonUp As Double() = New Double(UBound(Data2, 1) - (Core.AroonLookback(ToTimePeriod))) {}

        ' Core.Aroon takes the down output before the up output, and that order is kept when the
        ' two are combined.
        resultCode = Core.Aroon(0, UBound(Data2, 1), highPrice, lowPrice, ToTimePeriod, -10, -10, outAroonDown, outAroonUp)
        Array.Reverse(outAroonDown)
        Array.Reverse(outAroonUp)
        Return Combine2ArraysOutput(outAroonDown, outAroonUp)
    End Function

    ''' <summary>
    ''' Single-array Aroon oscillator from Core.AroonOsc, using the same inputs and 14-period
    ''' default as Aaroon.
    ''' </summary>
    Public Shared Function AaroonOcillator(ByVal Data As Object, ByVal days As Integer)
        Dim resultCode As RetCode
        Dim Data2 As Array
        Data2 = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim i As Integer
        For i = 0 To UBound(Data2, 1)
            highPrice(i) = Data2(i, 0)
        Next
        Dim lowPrice() As Double = New Double(Data2.GetUpperBound(0)) {}
        Dim j As Integer
        For j = 0 To UBound(Data2, 1)
            lowPrice(j) = Data2(j, 1)
        Next

        Array.Reverse(highPrice)
        Array.Reverse(lowPrice)

        Dim ToTimePeriod As Integer

        If My.Settings.UseDefaultValuesforTech = True Then 'use default values
            ToTimePeriod = 14
        Else 'use defined values
            ToTimePeriod = days
        End If

        Dim outReal As Double() = New Double(UBound(Data2, 1) - (Core.AroonOscLookback(ToTimePeriod))) {}

        ' With a period of 14 and 100 rows, outReal gets 100 minus AroonOscLookback(14) values,
        ' and after the reversal index 0 matches Data2 row 0.
        resultCode = Core.AroonOsc(0, UBound(Data2, 1), highPrice, lowPrice, ToTimePeriod, -10, -10, outReal)
        Array.Reverse(outReal)
        Return outReal
    End Function

End Class
