' Wraps the moving-average, band and momentum calculations of TicTacTec.TA.Library.Core as shared
' functions that take a sheet series and return result arrays. Each function passes its input
' through TechnicalCommonMethods.AnySeriesDoubleData, copies column 0 into a Double array,
' reverses it, computes over the whole range from index 0, and reverses the output back so results
' follow the input's row order. Each output buffer is sized as the last input index minus the
' indicator's lookback, which is the count the library yields over that range. When
' My.Settings.UseDefaultValuesforTech is on, each parameter other than Data is replaced by a fixed
' default. Indicators with several result lines hand their reversed arrays to Combine2ArraysOutput
' or Combine3ArraysOutput.
Imports MarketXls

Partial Public Class TechnicalIndicatorFunctions
    ''' <summary>
    ''' Takes no tuning parameters and never reads UseDefaultValuesforTech, so the output length
    ''' depends only on the number of input rows and the library's fixed HtTrendlineLookback.
    ''' </summary>
    Public Shared Function HTTrendLine(ByVal Data As Object)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        ' AnySeriesDoubleData yields a two-dimensional array, and only column 0 of each row is
        ' read below, so any further columns in the range do not affect the result.
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        ' The library computes forward from index 0 and cannot produce values for the first
        ' lookback positions. Reversing here and again after the call means the output's element 0
        ' pairs with the first input row, and the rows without a result are the last ones in the
        ' original order.
        Array.Reverse(MyInputArray)
        'Set Outputs 
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.HtTrendlineLookback) As Double
        ' The range 0 to UBound covers every input row, and the library writes its results
        ' starting at OutReal(0), so the buffer is filled with no gap at the front.
        RetC = TicTacTec.TA.Library.Core.HtTrendline(0, UBound(ExcelOutput), MyInputArray, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        ' No return type is declared, so the Double array goes back to the caller as Object.
        Return OutReal
    End Function
    Public Shared Function MAMA1(ByVal Data As Object, ByVal FastLimit As Double, ByVal SlowLimit As Double)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            FastLimit = 0.5
            SlowLimit = 0.05
        Else
            FastLimit = FastLimit
            SlowLimit = SlowLimit
        End If
        ' Both buffers are sized from the final limits, so this must follow the settings block;
        ' sizing from other limits than those passed to Mama would leave the buffers the wrong
        ' length.
        Dim OutMAMA(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.MamaLookback(FastLimit, SlowLimit)) As Double
        Dim OutFAMA(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.MamaLookback(FastLimit, SlowLimit)) As Double
        RetC = TicTacTec.TA.Library.Core.Mama(0, UBound(ExcelOutput), MyInputArray, FastLimit, SlowLimit, OutBegIdx, OutNbElement, OutMAMA, OutFAMA)
        Array.Reverse(OutMAMA)
        Array.Reverse(OutFAMA)
        ' OutMAMA goes first and OutFAMA second; both were reversed, so element i of each belongs
        ' to the same input row.
        Return Combine2ArraysOutput(OutMAMA, OutFAMA)
    End Function
    Public Shared Function Midpoint1(ByVal Data As Object, ByVal Days As Integer, ByVal MAType As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            Days = 14
            MAType = TicTacTec.TA.Library.Core.MAType.Sma
        Else
            Days = Days
            MAType = MAType
        End If
        ' MidPointLookback is Days minus 1, so 50 rows with Days 14 give OutReal(49 - 13) =
        ' OutReal(36), which holds 37 midpoints.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.MidPointLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.MidPoint(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function WMA1(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the window is 30 rows, whatever Days was passed.
            Days = 30
        Else
            Days = Days
        End If
        ' With 100 rows and Days 30, the lookback of 29 gives OutReal(70), which holds 71 weighted
        ' averages, the first for the first input row.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.WmaLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.Wma(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function TRIMA1(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the window is 30 rows.
            Days = 30
        Else
            Days = Days
        End If
        ' If Data has exactly as many rows as the lookback, the bound here is -1 and VB creates an
        ' empty array, so the function returns no values.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.TrimaLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.Trima(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function TEMA1(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the window is 30 rows.
            Days = 30
        Else
            Days = Days
        End If
        ' TemaLookback is three times (Days minus 1), so Days 30 gives 87; 100 rows then yield
        ' OutReal(12), only 13 values, and a larger Days trims more rows from the end of the
        ' reversed result.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.TemaLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.Tema(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function T31(ByVal Data As Object, ByVal Days As Integer, ByVal VFactor As Double)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, Days becomes 5 and VFactor becomes 0.7; otherwise both are used as
            ' passed.
            Days = 5
            VFactor = 0.7
        Else
            Days = Days
            VFactor = VFactor
        End If
        ' T3Lookback depends on Days, so the buffer is sized only after Days and VFactor are
        ' final; with Days 5 the lookback is 24, and 40 rows give OutReal(15), which holds 16
        ' values.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.T3Lookback(Days, VFactor)) As Double
        RetC = TicTacTec.TA.Library.Core.T3(0, UBound(ExcelOutput), MyInputArray, Days, VFactor, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function

    Public Shared Function MA1(ByVal Data As Object, ByVal Days As Integer, ByVal MAType As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, this is a 30-row simple average regardless of the MAType passed.
            Days = 30
            MAType = TicTacTec.TA.Library.Core.MAType.Sma
        Else
            Days = Days
            MAType = MAType
        End If
        ' MAType arrives as an Integer and is converted implicitly to the library's MAType
        ' enumeration; the same Days and MAType must reach both the lookback and MovingAverage so
        ' that the buffer length matches what is written.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.MovingAverageLookback(Days, MAType)) As Double
        RetC = TicTacTec.TA.Library.Core.MovingAverage(0, UBound(ExcelOutput), MyInputArray, Days, MAType, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function

    Public Shared Function KAMA1(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the window is 30 rows.
            Days = 30
        Else
            Days = Days
        End If
        ' The buffer is sized from the same Days that Kama receives, so the output holds the row
        ' count minus KamaLookback(Days) values.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.KamaLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.Kama(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function DEMA1(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the window is 30 rows.
            Days = 30
        Else
            Days = Days
        End If
        ' DemaLookback is twice (Days minus 1): Days 30 gives 58, so 100 rows produce OutReal(41),
        ' which holds 42 values.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.DemaLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.Dema(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function BBANDS1(ByVal Data As Object, ByVal Days As Integer, ByVal NbDevUp As Integer, ByVal NbDevDown As Integer, ByVal MAType As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the bands use a 5-row simple average with 2 deviations each way;
            ' otherwise all four values are taken as passed.
            Days = 5
            NbDevUp = 2
            NbDevDown = 2
            MAType = TicTacTec.TA.Library.Core.MAType.Sma
        Else
            Days = Days
            NbDevUp = NbDevUp
            NbDevDown = NbDevDown
            MAType = MAType
        End If
        ' All three bands use one lookback with the same arguments, so the buffers are equal in
        ' length and element i of each refers to the same input row.
        Dim OutRealUpperBand(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.BbandsLookback(Days, NbDevUp, NbDevDown, MAType)) As Double
        Dim OutRealMiddleBand(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.BbandsLookback(Days, NbDevUp, NbDevDown, MAType)) As Double
        Dim OutRealLowerBand(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.BbandsLookback(Days, NbDevUp, NbDevDown, MAType)) As Double
        ' NbDevUp and NbDevDown are Integer parameters, so only whole-number deviation multipliers
        ' reach Bbands.
        RetC = TicTacTec.TA.Library.Core.Bbands(0, UBound(ExcelOutput), MyInputArray, Days, NbDevUp, NbDevDown, MAType, OutBegIdx, OutNbElement, OutRealUpperBand, OutRealMiddleBand, OutRealLowerBand)
        Array.Reverse(OutRealUpperBand)
        Array.Reverse(OutRealMiddleBand)
        Array.Reverse(OutRealLowerBand)
        ' The bands are passed in upper, middle, lower order after each has been reversed.
        Return Combine3ArraysOutput(OutRealUpperBand, OutRealMiddleBand, OutRealLowerBand)
    End Function
    Public Shared Function TRIX(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the window is 30 rows.
            Days = 30
        Else
            Days = Days
        End If
        ' TrixLookback grows with Days, because the value is built from repeated averaging; short
        ' inputs leave few or no output rows.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.TrixLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.Trix(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function stochrsi(ByVal Data As Object, ByVal Days As Integer, ByVal FastKPeriod As Integer, ByVal FastDPeriod As Integer, ByVal FastDMAType As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the RSI window is 14 rows, fast K is 15 and fast D is a 3-row simple
            ' average.
            Days = 14
            FastKPeriod = 15
            FastDPeriod = 3
            FastDMAType = TicTacTec.TA.Library.Core.MAType.Sma
        Else
            Days = Days
            FastKPeriod = FastKPeriod
            FastDPeriod = FastDPeriod
            FastDMAType = FastDMAType
        End If
        ' FastK and FastD share one lookback computed from all four final parameters, so both
        ' buffers have the same length.
        Dim OutFastK(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.StochRsiLookback(Days, FastKPeriod, FastDPeriod, FastDMAType)) As Double
        Dim OutFastD(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.StochRsiLookback(Days, FastKPeriod, FastDPeriod, FastDMAType)) As Double
        RetC = TicTacTec.TA.Library.Core.StochRsi(0, UBound(ExcelOutput), MyInputArray, Days, FastKPeriod, FastDPeriod, FastDMAType, OutBegIdx, OutNbElement, OutFastK, OutFastD)
        Array.Reverse(OutFastK)
        Array.Reverse(OutFastD)
        ' FastK comes first and FastD second, both already in input row order.
        Return Combine2ArraysOutput(OutFastK, OutFastD)
    End Function
    Public Shared Function RSI(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        ' Data is late-bound here. Its first-dimension upper bound sizes the buffer; for a sheet
        ' range the buffer is sized again from the parsed rows below.
        Dim Mydata(Data.GetUpperBound(0)) As Double
        ' A Double() input skips sheet parsing and is copied into Mydata, so the reversal below
        ' works on the copy and leaves the caller's array unchanged.
        If TypeOf Data Is Double() Then
            Array.Copy(Data, Mydata, Data.Length)
        Else
            Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
            'Convert the excel output to the InputArray to be used in calculation 
            ReDim Mydata(UBound(ExcelOutput))
            Dim C1 As Integer
            For C1 = 0 To UBound(ExcelOutput)
                Mydata(C1) = ExcelOutput(C1, 0)
            Next
        End If
        ' Both paths are reversed, so a Double() must arrive in the same row order as sheet data
        ' for the output to line up with it.
        Array.Reverse(Mydata)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the window is 14 rows.
            Days = 14
        Else
            Days = Days
        End If
        ' The end index and the output size both use Mydata's upper bound: Data's own for a
        ' Double(), the parsed rows for a sheet range, whose 1-based values would add a row.
        Dim OutReal(UBound(Mydata) - TicTacTec.TA.Library.Core.RsiLookback(Days)) As Double
        ' With 30 values and a lookback of 14, OutReal(29 - 14) = OutReal(15) holds the 16 RSI
        ' values that Rsi writes for indices 0 to 29.
        RetC = TicTacTec.TA.Library.Core.Rsi(0, UBound(Mydata), Mydata, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function RateOfChanger100(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the comparison is made against the value 10 rows back.
            Days = 10
        Else
            Days = Days
        End If
        ' RocR100Lookback equals Days, so 50 rows with Days 10 give OutReal(39), which holds 40
        ' ratios; in the original order, the last 10 rows have no result.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.RocR100Lookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.RocR100(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function

    Public Shared Function RateOfChangep(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, Days becomes 10.
            Days = 10
        Else
            Days = Days
        End If
        ' The lookback equals Days, so for Days 10 the output is ten rows shorter than the input.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.RocPLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.RocP(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function
    Public Shared Function RateOfChange(ByVal Data As Object, ByVal Days As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, Days becomes 10.
            Days = 10
        Else
            Days = Days
        End If
        ' With 25 rows and Days 10, the bound is 24 - 10, so OutReal(14) holds 15 values.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.RocLookback(Days)) As Double
        RetC = TicTacTec.TA.Library.Core.Roc(0, UBound(ExcelOutput), MyInputArray, Days, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function

    Public Shared Function PPO(ByVal Data As Object, ByVal FastPeriod As Integer, ByVal SlowPeriod As Integer, ByVal MAType As Integer)
        Dim RetC As TicTacTec.TA.Library.Core.RetCode
        Dim OutBegIdx As Integer
        Dim OutNbElement As Integer
        Dim ExcelOutput As System.Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        'Convert the excel output to the InputArray to be used in calculation 
        Dim MyInputArray(ExcelOutput.GetUpperBound(0)) As Double
        Dim C1 As Integer
        For C1 = 0 To UBound(ExcelOutput)
            MyInputArray(C1) = ExcelOutput(C1, 0)
        Next
        Array.Reverse(MyInputArray)
        'Set Optional Inputs if empty
        If My.Settings.UseDefaultValuesforTech = True Then
            ' Under defaults, the function uses 12 and 26 periods with simple averages, replacing
            ' whatever was passed.
            FastPeriod = 12
            SlowPeriod = 26
            MAType = TicTacTec.TA.Library.Core.MAType.Sma
        Else
            FastPeriod = FastPeriod
            SlowPeriod = SlowPeriod
            MAType = MAType
        End If
        ' PpoLookback takes both periods and the type, so it runs after the settings block to size
        ' the buffer for the exact arguments that Ppo receives.
        Dim OutReal(UBound(ExcelOutput) - TicTacTec.TA.Library.Core.PpoLookback(FastPeriod, SlowPeriod, MAType)) As Double
        RetC = TicTacTec.TA.Library.Core.Ppo(0, UBound(ExcelOutput), MyInputArray, FastPeriod, SlowPeriod, MAType, OutBegIdx, OutNbElement, OutReal)
        Array.Reverse(OutReal)
        Return OutReal
    End Function

End Class
