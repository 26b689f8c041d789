' Computes technical-analysis indicators with the TA-Lib .NET core (TicTacTec.TA.Library) from
' two-dimensional price ranges whose rows are bars and whose columns are price fields. Every
' function follows the same path: it converts the input to a Double array (mostly through
' TechnicalCommonMethods.OHLCDoubleData), copies each needed column into its own 1-D array,
' reverses those arrays, sizes the output from the matching Lookback function, runs the Core
' calculation over every row, reverses the output and returns it. The shared setting
' My.Settings.UseDefaultValuesforTech makes each parameterised function ignore the caller's
' arguments and use fixed defaults instead. Every call's RetCode is stored but never checked.
Imports System.Array
Imports TicTacTec
Imports TicTacTec.TA.Library
Partial Public Class TechnicalIndicatorFunctions

    ''' <summary>
    ''' Returns TA-Lib's Breakaway candlestick code for each bar. Columns 0 to 3 of the converted
    ''' range are read as open, high, low and close.
    ''' </summary>
    Public Shared Function Breakaway(ByVal Data As Object) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Open(i) = inReal(i, 0)
        Next
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 1)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 2)
        Next
        Dim Close As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Close(i) = inReal(i, 3)
        Next
        ' The series are reversed because TA-Lib walks its inputs from index 0 forward. If rows
        ' arrive newest-first, the library then sees them oldest-first. All four arrays must be
        ' reversed together, or the bars stop lining up across fields.
        Reverse(Close)
        Reverse(Open)
        Reverse(High)
        Reverse(Low)
        ' Output length is the row count minus the lookback, which matches how many values TA-Lib
        ' can produce over rows 0..UBound. For example, 20 rows (UBound 19) and a lookback of 4
        ' give an upper bound of 15, so 16 elements. A range with fewer rows than the lookback
        ' gives a negative bound and the allocation fails.
        Dim outInteger(UBound(inReal) - (TA.Library.Core.CdlBreakawayLookback)) As Integer
        ' The two -10 literals fill the by-reference begin-index and element-count arguments.
        ' Visual Basic passes a literal through a temporary, so the values TA-Lib writes back are
        ' discarded. The output's alignment therefore depends only on the array sizing above.
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.CdlBreakaway(0, UBound(inReal), Open, High, Low, Close, -10, -10, outInteger)
        ' Reversing the output puts it back in input row order. With 20 rows and lookback 4,
        ' output k belongs to reversed bar 4+k, which is original row 15-k. After the reverse that
        ' value lands at index 15-k, so output index j matches input row j. The last 4 input rows
        ' get no value.
        Reverse(outInteger)
        Return outInteger
    End Function

    ''' <summary>
    ''' Same column layout and flow as Breakaway, with a penetration parameter passed to both the
    ''' lookback and the calculation.
    ''' </summary>
    Public Shared Function AbondonedBaby(ByVal Data As Object, ByVal _penetration As Double) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Open(i) = inReal(i, 0)
        Next
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 1)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 2)
        Next
        Dim Close As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Close(i) = inReal(i, 3)
        Next
        Reverse(Close)
        Reverse(Open)
        Reverse(High)
        Reverse(Low)
        ' The 0.03 initial value is overwritten in both branches below. The branch decides whether
        ' the shared setting or the caller supplies the penetration.
        Dim penetration As Double = 0.03
        If My.Settings.UseDefaultValuesforTech Then
            penetration = 0.03
        Else
            penetration = _penetration
        End If
        ' The lookback takes the same penetration as the calculation, so the array length always
        ' matches the number of results TA-Lib writes.
        Dim outInteger(UBound(inReal) - (TA.Library.Core.CdlAbandonedBabyLookback(penetration))) As Integer
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.CdlAbandonedBaby(0, UBound(inReal), Open, High, Low, Close, penetration, -10, -10, outInteger)
        Reverse(outInteger)
        Return outInteger
    End Function

    ''' <summary>
    ''' Closes and volumes come from two separate ranges. Each is converted by its own helper, and
    ''' only column 0 of each is used.
    ''' </summary>
    Public Shared Function OnBalanceVolume(ByVal _Close As Object, ByVal _volume As Object) As Object
        Dim inClose As Array = TechnicalCommonMethods.OHLCDoubleData(_Close)
        Dim dataClose As Double() = New Double(inClose.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inClose)
            dataClose(i) = inClose(i, 0)
        Next
        Reverse(dataClose)

        Dim volume As Array = TechnicalCommonMethods.VolumeDoubleData(_volume)
        ' Volume is read from column 0 of its own range, as many rows as the closes, and reversed
        ' like them, so row i of each refers to the same bar.
        Dim dataVolume() As Double = New Double(inClose.GetUpperBound(0)) {}
        For j As Integer = 0 To UBound(inClose)
            dataVolume(j) = volume(j, 0)
        Next
        Reverse(dataVolume)

        ' The volume array was sized from the close range, so both inputs cover UBound(inClose)+1
        ' bars. The output follows the same lookback rule as the other functions.
        Dim outData As Double() = New Double(UBound(inClose) - (TA.Library.Core.ObvLookback)) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.Obv(0, UBound(inClose), dataClose, dataVolume, _
                        -10, -10, outData)
        Reverse(outData)
        Return outData
    End Function

    ''' <summary>
    ''' This function expects a three-column range read as high, low and close, unlike AvgPrice,
    ''' which reads four columns starting with open.
    ''' </summary>
    Public Shared Function TypicalPrice(ByVal Data As Object) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 0)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 1)
        Next
        Dim Close As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Close(i) = inReal(i, 2)
        Next
        Reverse(Close)
        Reverse(High)
        Reverse(Low)
        Dim outReal() As Double = New Double(UBound(inReal) - (TA.Library.Core.TypPriceLookback)) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.TypPrice(0, UBound(inReal), High, Low, Close, -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Columns 0 to 3 are read as open, high, low and close, then TA-Lib's average price is
    ''' computed for each bar.
    ''' </summary>
    Public Shared Function AvgPrice(ByVal Data As Object) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Open(i) = inReal(i, 0)
        Next
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 1)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 2)
        Next
        Dim Close As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Close(i) = inReal(i, 3)
        Next
        Reverse(Close)
        Reverse(Open)
        Reverse(High)
        Reverse(Low)
        Dim outReal() As Double = New Double(UBound(inReal) - (TA.Library.Core.AvgPriceLookback)) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.AvgPrice(0, UBound(inReal), Open, High, Low, Close, -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Reads columns 1 and 2 as high and low, leaving column 0 unused, so the input is laid out
    ''' like an open-high-low-close range. It computes TA-Lib's midpoint price over TimePeriod bars.
    ''' </summary>
    Public Shared Function MidpointP1(ByVal Data As Object, ByVal days As Integer) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 1)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 2)
        Next
        Reverse(High)
        Reverse(Low)
        ' Nothing gives an Integer 0 here, and the If below always replaces it. When defaults are
        ' on, the period is 14 whatever the caller passes.
        Dim TimePeriod As Integer = Nothing
        If My.Settings.UseDefaultValuesforTech Then
            TimePeriod = 14
        Else
            TimePeriod = days
        End If
        ' The lookback depends on TimePeriod, so this sizing must come after the period is chosen.
        ' A longer period leaves more trailing rows without output.
        Dim outReal() As Double = New Double(UBound(inReal) - (TA.Library.Core.MidPriceLookback(TimePeriod))) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.MidPrice(0, UBound(inReal), High, Low, TimePeriod, -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Extended parabolic SAR from a two-column range read as high and low. Its eight tuning
    ''' arguments go unchanged to both SarExtLookback and SarExt, so the output length and the
    ''' calculation always agree.
    ''' </summary>
    Public Shared Function SAREXT1(ByVal Data As Object, _
                        ByVal StartValue As Double, _
                        ByVal OffsetOnReverse As Double, _
                        ByVal AccelerationInitLong As Double, _
                        ByVal AccelerationLong As Double, _
                        ByVal AccelerationMaxLong As Double, _
                        ByVal AccelerationInitShort As Double, _
                        ByVal AccelerationShort As Double, _
                        ByVal AccelerationMaxShort As Double) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 0)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 1)
        Next
        Reverse(High)
        Reverse(Low)
        ' When defaults are on, all eight caller values are replaced. Note that the long-side
        ' initial acceleration is 0.0 while the other accelerations are 0.2.
        If My.Settings.UseDefaultValuesforTech Then
            StartValue = 0.0
            OffsetOnReverse = 0.0
            AccelerationInitLong = 0.0
            AccelerationLong = 0.2
            AccelerationMaxLong = 0.2
            AccelerationInitShort = 0.2
            AccelerationShort = 0.2
            AccelerationMaxShort = 0.2
        Else
            StartValue = StartValue
            OffsetOnReverse = OffsetOnReverse
            AccelerationInitLong = AccelerationInitLong
            AccelerationLong = AccelerationLong
            AccelerationMaxLong = AccelerationMaxLong
            AccelerationInitShort = AccelerationInitShort
            AccelerationShort = AccelerationShort
            AccelerationMaxShort = AccelerationMaxShort
        End If
        Dim outReal() As Double = New Double(UBound(inReal) - (TA.Library.Core.SarExtLookback( _
                        StartValue, OffsetOnReverse, AccelerationInitLong, AccelerationLong, AccelerationMaxLong, _
                        AccelerationInitShort, AccelerationShort, AccelerationMaxShort))) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.SarExt(0, UBound(inReal), High, Low, StartValue, OffsetOnReverse, _
                        AccelerationInitLong, AccelerationLong, AccelerationMaxLong, _
                        AccelerationInitShort, AccelerationShort, AccelerationMaxShort, _
                        -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Standard parabolic SAR on a high/low range. With defaults on, both acceleration and maximum
    ''' are 0.2.
    ''' </summary>
    Public Shared Function SAR1(ByVal Data As Object, _
                        ByVal Acceleration As Double, _
                        ByVal Maximum As Double) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 0)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 1)
        Next
        Reverse(High)
        Reverse(Low)
        If My.Settings.UseDefaultValuesforTech Then
            Acceleration = 0.2
            Maximum = 0.2
        Else
            Acceleration = Acceleration
            Maximum = Maximum
        End If
        ' The same acceleration and maximum feed the lookback and the calculation, so a change to
        ' one must be made to both calls.
        Dim outReal() As Double = New Double(UBound(inReal) - (TA.Library.Core.SarLookback( _
                        Acceleration, Maximum))) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.Sar(0, UBound(inReal), High, Low, Acceleration, Maximum, -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

#Region "stoch"

    ''' <summary>
    ''' Fast stochastic from a high, low, close range. The %K and %D results are each reversed and
    ''' then handed together to Combine2ArraysOutput.
    ''' </summary>
    Public Shared Function stochfast(ByVal Data As Object, _
    ByVal FastKPeriod As Integer, _
    ByVal FastDPeriod As Integer, _
    ByVal FastDMAType As Integer) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 0)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 1)
        Next
        Dim Close As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Close(i) = inReal(i, 2)
        Next
        Reverse(Close)
        Reverse(High)
        Reverse(Low)
        ' FastDMAType is an Integer that receives a Core.MAType value. When defaults are on, the
        ' setup is 5-bar %K and 3-bar %D smoothed by a simple moving average.
        If My.Settings.UseDefaultValuesforTech Then
            FastKPeriod = 5
            FastDPeriod = 3
            FastDMAType = TA.Library.Core.MAType.Sma
        Else
            FastKPeriod = FastKPeriod
            FastDPeriod = FastDPeriod
            FastDMAType = FastDMAType
        End If
        ' Both outputs use the same StochF lookback, because TA-Lib produces %K and %D over the
        ' same range of bars.
        Dim outFixedK(UBound(inReal) - (TA.Library.Core.StochFLookback( _
                        FastKPeriod, FastDPeriod, FastDMAType))) As Double
        Dim outFixedD(UBound(inReal) - (TA.Library.Core.StochFLookback( _
                        FastKPeriod, FastDPeriod, FastDMAType))) As Double
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.StochF(0, UBound(inReal), High, Low, Close, FastKPeriod, FastDPeriod, _
                        FastDMAType, -10, -10, outFixedK, outFixedD)
        Reverse(outFixedK)
        Reverse(outFixedD)
        Return Combine2ArraysOutput(outFixedK, outFixedD)
    End Function

#End Region

#Region "Statistic Functions"

    ''' <summary>
    ''' Unlike the price functions, the input is not converted through OHLCDoubleData. It is indexed
    ''' directly through late binding, so it must already be a 2-D array, and only column 0 is used.
    ''' </summary>
    Public Shared Function StandardDeviation(ByVal data As Object, _
                            ByVal days As Integer, _
                            ByVal NbDev As Integer) As Object
        Dim inReal0() As Double = New Double(data.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(data)
            inReal0(i) = data(i, 0)
        Next
        Reverse(inReal0)
        Dim TimePeriod As Integer = Nothing
        ' With defaults on, the period becomes 5 and the deviation multiplier 1. The Integer NbDev
        ' is widened to Double when passed to TA-Lib.
        If My.Settings.UseDefaultValuesforTech Then
            TimePeriod = 5
        Else
            TimePeriod = days
        End If
        If My.Settings.UseDefaultValuesforTech Then
            NbDev = 1
        Else
            NbDev = NbDev
        End If
        ' Sizing uses UBound(data), the same bound the input copy used, so the output length is
        ' the row count minus the lookback.
        Dim outReal() As Double = New Double(UBound(data) - (TA.Library.Core.StdDevLookback(TimePeriod, NbDev))) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.StdDev(0, UBound(data), inReal0, TimePeriod, NbDev, -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

    ''' <summary>
    ''' Same flow as StandardDeviation, but it returns the rolling variance of column 0 over
    ''' TimePeriod bars. The defaults are 5 bars and a multiplier of 1.
    ''' </summary>
    Public Shared Function Variance(ByVal data As Object, _
                            ByVal days As Integer, _
                            ByVal NbDev As Integer) As Object
        Dim inReal0() As Double = New Double(data.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(data)
            inReal0(i) = data(i, 0)
        Next
        Reverse(inReal0)
        Dim TimePeriod As Integer = Nothing
        If My.Settings.UseDefaultValuesforTech Then
            TimePeriod = 5
        Else
            TimePeriod = days
        End If
        If My.Settings.UseDefaultValuesforTech Then
            NbDev = 1
        Else
            NbDev = NbDev
        End If
        Dim outReal() As Double = New Double(UBound(data) - (TA.Library.Core.VarianceLookback(TimePeriod, NbDev))) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.Variance(0, UBound(data), inReal0, TimePeriod, NbDev, -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

#End Region

#Region "Williams"

    ''' <summary>
    ''' Williams %R from columns 0 to 2 read as high, low and close. It uses a 14-bar period when
    ''' defaults are on.
    ''' </summary>
    Public Shared Function WillR(ByVal Data As Object, _
    ByVal days As Integer) As Object
        Dim inReal As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim High As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            High(i) = inReal(i, 0)
        Next
        Dim Low As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Low(i) = inReal(i, 1)
        Next
        Dim Close As Double() = New Double(inReal.GetUpperBound(0)) {}
        For i As Integer = 0 To UBound(inReal)
            Close(i) = inReal(i, 2)
        Next
        Reverse(Close)
        Reverse(High)
        Reverse(Low)
        Dim TimePeriod As Integer = Nothing
        If My.Settings.UseDefaultValuesforTech Then
            TimePeriod = 14
        Else
            TimePeriod = days
        End If
        ' The lookback is computed from the final TimePeriod, so the bottom rows in input order
        ' that lack a full window get no output.
        Dim outReal() As Double = New Double(UBound(inReal) - (TA.Library.Core.WillRLookback( _
                        TimePeriod))) {}
        Dim retCode As TicTacTec.TA.Library.Core.RetCode = _
        TA.Library.Core.WillR(0, UBound(inReal), High, Low, Close, TimePeriod, -10, -10, outReal)
        Reverse(outReal)
        Return outReal
    End Function

#End Region

End Class
