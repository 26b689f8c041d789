' Wraps TA-Lib's Core functions for momentum, MACD variants, linear regression, correlation and
' Hilbert-transform cycle indicators, plus a beta computed through Excel worksheet functions. Each
' wrapper reads column 0 of the series from TechnicalCommonMethods and reverses it so TA-Lib sees
' rows oldest first. It then sizes the output arrays from the matching Lookback function, calls
' the indicator over the whole range and reverses the results back. When
' My.Settings.UseDefaultValuesforTech is True, fixed periods replace the caller's arguments.
Imports TicTacTec.TA.Library
Imports TicTacTec.TA

Partial Public Class TechnicalIndicatorFunctions

    ''' <summary>
    ''' Returns TA-Lib momentum for the series, newest value first, with the oldest lookback rows
    ''' dropped.
    ''' </summary>
    Public Shared Function Momemtum(ByVal data As Object, ByVal days As Integer) As Object

        ' Only column 0 of the two-dimensional array is used; other columns are ignored.
        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        ' The reversal shows the input is taken as newest row first, while TA-Lib walks its input
        ' oldest first.
        Array.Reverse(close)

        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        ' With the setting on, the days argument is ignored entirely and the period is fixed at
        ' 10.
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 10
        Else
            defaultOrInput = days
        End If

        ' The upper bound is the input upper bound minus the lookback, which gives count minus
        ' lookback elements: 20 rows with a lookback of 10 give bounds 0 to 9, ten values.
        Dim outputData(UBound(doubleData) - Core.MomLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        ' The range 0 to UBound covers every row; the first lookback rows cannot produce a value,
        ' so the output array exactly fits the rest.
        outRetCode = Core.Mom(0, UBound(doubleData), close, defaultOrInput, Nothing, Nothing, outputData)
        ' After reversal, output index k lines up with input row k, so the newest value sits at
        ' index 0 just as in the source data.
        Array.Reverse(outputData)

        Return outputData
    End Function

    ''' <summary>
    ''' The days argument is TA-Lib's MACDFIX signal period; the fast and slow averages are fixed
    ''' inside that function.
    ''' </summary>
    Public Shared Function MACDfix(ByVal data As Object, ByVal days As Integer) As Object

        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)


        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 9
        Else
            defaultOrInput = days
        End If
        ' The three outputs share one lookback, so all three arrays have the same length.
        Dim outputDataOne(UBound(doubleData) - Core.MacdFixLookback(defaultOrInput)) As Double
        Dim outputDataTwo(UBound(doubleData) - Core.MacdFixLookback(defaultOrInput)) As Double
        Dim outputDataThree(UBound(doubleData) - Core.MacdFixLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        ' TA-Lib fills the MACD line, the signal line and the histogram, in that order, into the
        ' three arrays.
        outRetCode = Core.MacdFix(0, UBound(doubleData), close, defaultOrInput, Nothing, Nothing, outputDataOne, outputDataTwo, outputDataThree)

        Array.Reverse(outputDataOne)
        Array.Reverse(outputDataTwo)
        Array.Reverse(outputDataThree)


        ' All three arrays are reversed the same way before being combined, so their rows stay
        ' aligned.
        Return Combine3ArraysOutput(outputDataOne, outputDataTwo, outputDataThree)


    End Function

    ''' <summary>
    ''' The MA type arguments are passed to TA-Lib as its MAType values, so each integer must match
    ''' one of that enumeration's members.
    ''' </summary>
    Public Shared Function MACDext(ByVal data As Object, ByVal FastPeriod As Integer, ByVal FastPeriodMAType As Integer, ByVal SlowPeriod As Integer, ByVal SlowPeriodMAType As Integer, _
                                        ByVal SignalPeriod As Integer, ByVal SignalPeriodMAType As Integer) As Object

        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        ' MAType.Sma is TA-Lib's simple moving average, so the defaults use simple averages
        ' for all three lines.
        If My.Settings.UseDefaultValuesforTech = True Then
            FastPeriod = 12
            FastPeriodMAType = Core.MAType.Sma
            SlowPeriod = 26
            SlowPeriodMAType = Core.MAType.Sma
            SignalPeriod = 9
            SignalPeriodMAType = Core.MAType.Sma
        Else
            FastPeriod = FastPeriod
            FastPeriodMAType = FastPeriodMAType
            SlowPeriod = SlowPeriod
            SlowPeriodMAType = SlowPeriodMAType
            SignalPeriod = SignalPeriod
            SignalPeriodMAType = SignalPeriodMAType

        End If
        ' The lookback depends on all six period and type arguments, so changing any of them
        ' changes the output length.
        Dim outputDataOne((UBound(doubleData) - Core.MacdExtLookback(FastPeriod, FastPeriodMAType, SlowPeriod, SlowPeriodMAType, SignalPeriod, SignalPeriodMAType))) As Double
        Dim outputDataTwo((UBound(doubleData) - Core.MacdExtLookback(FastPeriod, FastPeriodMAType, SlowPeriod, SlowPeriodMAType, SignalPeriod, SignalPeriodMAType))) As Double
        Dim outputDataThree((UBound(doubleData) - Core.MacdExtLookback(FastPeriod, FastPeriodMAType, SlowPeriod, SlowPeriodMAType, SignalPeriod, SignalPeriodMAType))) As Double
        Dim outRetCode As Core.RetCode
        ' TA-Lib fills the MACD line, signal line and histogram, as in MACDfix.
        outRetCode = Core.MacdExt(0, UBound(doubleData), close, FastPeriod, FastPeriodMAType, SlowPeriod, SlowPeriodMAType, SignalPeriod, SignalPeriodMAType, Nothing, Nothing, outputDataOne, outputDataTwo, outputDataThree)
        Array.Reverse(outputDataOne)
        Array.Reverse(outputDataTwo)
        Array.Reverse(outputDataThree)

        Return Combine3ArraysOutput(outputDataOne, outputDataTwo, outputDataThree)

    End Function


    ''' <summary>
    ''' Unlike the other wrappers, this has no Else branch: when the setting is off, the three
    ''' periods are used just as the caller passed them.
    ''' </summary>
    Public Shared Function MACD(ByVal data As Object, ByVal FastPeriod As Integer, ByVal SlowPeriod As Integer, _
                                        ByVal SignalPeriod As Integer) As Object


        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)


        If My.Settings.UseDefaultValuesforTech = True Then
            FastPeriod = 12
            SlowPeriod = 26
            SignalPeriod = 9
        End If
      
        ' The lookback grows with the slow and signal periods, so a series shorter than that
        ' lookback leaves no room for output.
        Dim outputDataOne((UBound(doubleData) - Core.MacdLookback(FastPeriod, SlowPeriod, SignalPeriod))) As Double
        Dim outputDataTwo((UBound(doubleData) - Core.MacdLookback(FastPeriod, SlowPeriod, SignalPeriod))) As Double
        Dim outputDataThree((UBound(doubleData) - Core.MacdLookback(FastPeriod, SlowPeriod, SignalPeriod))) As Double

        Dim outRetCode As Core.RetCode
        outRetCode = Core.Macd(0, UBound(doubleData), close, FastPeriod, SlowPeriod, SignalPeriod, Nothing, Nothing, outputDataOne, outputDataTwo, outputDataThree)
        Array.Reverse(outputDataOne)
        Array.Reverse(outputDataTwo)
        Array.Reverse(outputDataThree)

        Return Combine3ArraysOutput(outputDataOne, outputDataTwo, outputDataThree)
    End Function


    ''' <summary>
    ''' Returns TA-Lib's time series forecast over the given window, defaulting to 14 rows, newest
    ''' value first.
    ''' </summary>
    Public Shared Function TimeSeriesForecast(ByVal data As Object, ByVal days As Integer) As Object

        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 14
        Else
            defaultOrInput = days
        End If

        Dim outputData(UBound(doubleData) - Core.TsfLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        outRetCode = Core.Tsf(0, UBound(doubleData), close, defaultOrInput, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function

    ''' <summary>
    ''' Returns the slope of the rolling least-squares line over the window, defaulting to 14 rows,
    ''' newest value first.
    ''' </summary>
    Public Shared Function LinerRegressionSlope(ByVal data As Object, ByVal days As Integer) As Object

        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 14
        Else
            defaultOrInput = days
        End If

        Dim outputData(UBound(doubleData) - Core.LinearRegSlopeLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        outRetCode = Core.LinearRegSlope(0, UBound(doubleData), close, defaultOrInput, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function

    ''' <summary>
    ''' Returns the intercept of the rolling regression line; the default window here is 5, not the
    ''' 14 used by the slope.
    ''' </summary>
    Public Shared Function LinerRegressionIntercept(ByVal data As Object, ByVal days As Integer) As Object
        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 5
        Else
            defaultOrInput = days
        End If

        Dim outputData(UBound(doubleData) - Core.LinearRegInterceptLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        outRetCode = Core.LinearRegIntercept(0, UBound(doubleData), close, defaultOrInput, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function

    ''' <summary>
    ''' Returns the angle of the rolling regression line, with a default window of 5.
    ''' </summary>
    Public Shared Function LinerRegressionAngle(ByVal data As Object, ByVal days As Integer) As Object

        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 5
        Else
            defaultOrInput = days
        End If

        Dim outputData(UBound(doubleData) - Core.LinearRegAngleLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        outRetCode = Core.LinearRegAngle(0, UBound(doubleData), close, defaultOrInput, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function

    ''' <summary>
    ''' Returns the rolling regression line's value at the end of each window, with a default window
    ''' of 5.
    ''' </summary>
    Public Shared Function LinerRegression(ByVal data As Object, ByVal days As Integer) As Object

        Dim doubleData As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 5
        Else
            defaultOrInput = days
        End If

        Dim outputData(UBound(doubleData) - Core.LinearRegLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        outRetCode = Core.LinearReg(0, UBound(doubleData), close, defaultOrInput, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function

    ''' <summary>
    ''' Computes the rolling correlation of two series over the window, defaulting to 30 rows.
    ''' </summary>
    Public Shared Function Corel(ByVal data As Object, ByVal data2 As Object, ByVal days As Integer) As Object

        Dim doubleData1 As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        Dim close(doubleData1.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData1)
            close(i) = doubleData1(i, 0)
        Next

        Dim doubleData2 As Array = TechnicalCommonMethods.AnySeriesDoubleData(data2)
        Dim close2(doubleData1.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData1)
            close2(i) = doubleData2(i, 0)
        Next

        ' The second series is read for as many rows as the first, so after reversal index 0
        ' holds the same oldest row of each.
        Array.Reverse(close)
        Array.Reverse(close2)

        '################## Setup parameters for function call ######################

        Dim defaultOrInput As Integer
        If My.Settings.UseDefaultValuesforTech = True Then
            defaultOrInput = 30
        Else
            defaultOrInput = days
        End If

        ' Output length comes from the first series alone, since only its row count reaches
        ' TA-Lib.
        Dim outputData(UBound(doubleData1) - Core.CorrelLookback(defaultOrInput)) As Double
        Dim outRetCode As Core.RetCode
        ' Both inputs are read together up to the first series' upper bound, so the second series
        ' needs at least as many rows. Both must start at the same newest date, in the same order,
        ' for the pairs to line up after reversal.
        outRetCode = Core.Correl(0, UBound(doubleData1), close, close2, defaultOrInput, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function




    ''' <summary>
    ''' Computes beta as the population covariance of the two return series divided by the
    ''' population variance of the second, so data2 acts as the benchmark.
    ''' </summary>
    Public Shared Function Beta(ByVal data As Object, ByVal data2 As Object, ByVal days As Integer) As Object
        Dim doubleData1 As Array = TechnicalCommonMethods.AnySeriesDoubleData(data)
        ' There is one return for each adjacent pair of rows, so n rows give n minus 1 returns.
        Dim returns(doubleData1.GetUpperBound(0) - 1) As Double

        For i As Integer = 0 To UBound(doubleData1) - 1
            ' Each row is compared with the row after it, which is treated as the earlier price:
            ' 110 followed by 100 gives (110 - 100) / 100 = 0.1.
            returns(i) = ((doubleData1(i, 0) - doubleData1(i + 1, 0))) / doubleData1(i + 1, 0)
        Next

        Dim doubleData2 As Array = TechnicalCommonMethods.AnySeriesDoubleData(data2)
        ' This array is sized from the second series' own row count, so the two return arrays can
        ' differ in length.
        Dim returns2(doubleData2.GetUpperBound(0) - 1) As Double

        For i As Integer = 0 To UBound(doubleData2) - 1
            returns2(i) = ((doubleData2(i, 0) - doubleData2(i + 1, 0))) / doubleData2(i + 1, 0)
        Next

        ' The series are not reversed here, since covariance and variance depend only on the
        ' pairing of returns, not on their order.
        Try
            ' VarP and Covar are Excel's population variance and covariance, reached through the
            ' add-in's Excel application object.
            Dim varC As Double = AddinModule.CurrentInstance.ExcelApp.WorksheetFunction.VarP(returns2)
            Dim covar As Double = AddinModule.CurrentInstance.ExcelApp.WorksheetFunction.Covar(returns, returns2)
            ' Doubles divide without raising an error, so a zero variance returns infinity or NaN
            ' here rather than reaching the Catch.
            Return covar / varC
        Catch ex As Exception
            ' Any exception from either worksheet call returns the string "NA" instead of a
            ' number.
            Return "NA"
        End Try

    End Function

    ''' <summary>
    ''' The cycle functions read data through CloseDoubleData instead of AnySeriesDoubleData, and
    ''' they take no period argument.
    ''' </summary>
    Public Shared Function DCPeriod(ByVal Data As Object) As Object
        Dim doubleData As Array = TechnicalCommonMethods.CloseDoubleData(Data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        ' Hilbert-transform lookbacks take no arguments, so the output length depends only on the
        ' number of rows.
        Dim outputData(UBound(doubleData) - Core.HtDcPeriodLookback) As Double
        Dim outRetCode As Core.RetCode
        outRetCode = Core.HtDcPeriod(0, UBound(doubleData), close, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function

    ''' <summary>
    ''' Returns the dominant cycle phase, sized and ordered the same way as DCPeriod.
    ''' </summary>
    Public Shared Function DCPhase(ByVal Data As Object) As Object

        Dim doubleData As Array = TechnicalCommonMethods.CloseDoubleData(Data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        Dim outputData(UBound(doubleData) - Core.HtDcPhaseLookback) As Double
        Dim outRetCode As Core.RetCode
        outRetCode = Core.HtDcPhase(0, UBound(doubleData), close, Nothing, Nothing, outputData)
        Array.Reverse(outputData)

        Return outputData
    End Function

    Public Shared Function DCPhasor(ByVal Data As Object) As Object

        Dim doubleData As Array = TechnicalCommonMethods.CloseDoubleData(Data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        Dim outputData((UBound(doubleData) - Core.HtPhasorLookback)) As Double
        Dim outputData2((UBound(doubleData) - Core.HtPhasorLookback)) As Double
        Dim outRetCode As Core.RetCode
        ' TA-Lib fills the in-phase component into outputData and the quadrature component into
        ' outputData2.
        outRetCode = Core.HtPhasor(0, UBound(doubleData), close, Nothing, Nothing, outputData, outputData2)
        Array.Reverse(outputData)
        Array.Reverse(outputData2)

        ' Only the in-phase array is returned to the caller.
        Return outputData

    End Function

    Public Shared Function DCSine(ByVal Data As Object) As Object

        Dim doubleData As Array = TechnicalCommonMethods.CloseDoubleData(Data)
        Dim close(doubleData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(doubleData)
            close(i) = doubleData(i, 0)
        Next
        Array.Reverse(close)

        Dim outputData((UBound(doubleData) - Core.HtSineLookback)) As Double
        Dim outputData2((UBound(doubleData) - Core.HtSineLookback)) As Double
        Dim outRetCode As Core.RetCode
        ' TA-Lib fills the sine into outputData and the lead sine into outputData2, both with the
        ' same length.
        outRetCode = Core.HtSine(0, UBound(doubleData), close, Nothing, Nothing, outputData, outputData2)
        Array.Reverse(outputData)
        Array.Reverse(outputData2)

        ' Both arrays were reversed the same way, so their rows line up when combined.
        Return Combine2ArraysOutput(outputData, outputData2)
    End Function

End Class
