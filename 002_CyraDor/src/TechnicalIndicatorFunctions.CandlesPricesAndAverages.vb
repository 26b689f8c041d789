' Wraps TA-Lib Core candlestick, price-transform and moving-average routines behind functions that
' take a loosely typed price block and return a one-dimensional array. Each function parses Data
' with a TechnicalCommonMethods helper and copies the columns it needs into separate Double
' arrays. It reverses those arrays, runs the Core routine over the whole range 0 to UBound, and
' reverses the output so it follows the caller's row order again. Output arrays are sized from
' each routine's lookback, so a result is shorter than its input by that many rows. When
' My.Settings.UseDefaultValuesforTech is true, every function that takes a parameter ignores it
' and uses a fixed default.
Imports TicTacTec.TA.Library

Partial Public Class TechnicalIndicatorFunctions
    ''' <summary>
    ''' Expects the parsed block to hold open, high, low and close in columns 0 to 3. Each returned
    ''' element is the library's pattern code for one row, with 0 where no gravestone doji is found.
    ''' </summary>
    Public Shared Function GraveStoneDoji(Data As Object) As Object
        Dim inArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim inOpen As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inOpen(i) = inArray(i, 0)
        Next

        Dim inHigh As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inHigh(i) = inArray(i, 1)
        Next

        Dim inLow As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inLow(i) = inArray(i, 2)
        Next

        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 3)
        Next

        ' All four series are reversed together so that each index still refers to the same
        ' candle; reversing only some of them would mix prices from different rows.
        Array.Reverse(inClose)
        Array.Reverse(inOpen)
        Array.Reverse(inHigh)
        Array.Reverse(inLow)
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' The upper bound is n-1-lookback, so the length is n-lookback, which is the count the
        ' library writes for a start index of 0. With as many rows as the lookback, the bound is
        ' -1 and the array is empty; with fewer rows, the bound drops below -1 and the allocation
        ' throws.
        Dim outInteger As Integer() = New Integer(UBound(inArray) - Core.CdlGravestoneDojiLookback()) {}
        ' Start index 0 and end index UBound make the library scan every row, and its first output
        ' belongs to reversed row lookback.
        Dim retCode As Core.RetCode = Core.CdlGravestoneDoji(0, UBound(inArray), inOpen, inHigh, inLow, inClose, outBegIdx, outNBElement, _
            outInteger)
        ' Worked trace with 10 rows and lookback 2: reversed row j is original row 9-j, and output
        ' k comes from reversed row k+2, which is original row 7-k. After this reverse, position p
        ' holds original row p for p from 0 to 7, and original rows 8 and 9 get no value.
        Array.Reverse(outInteger)
        Return outInteger
    End Function

    ''' <summary>
    ''' Same open/high/low/close column layout as the other candle functions; _penetration is passed
    ''' to the library only when defaults are off.
    ''' </summary>
    Public Shared Function EveningDojiStar(Data As Object, _penetration As Double) As Object
        Dim inArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim inOpen As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inOpen(i) = inArray(i, 0)
        Next

        Dim inHigh As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inHigh(i) = inArray(i, 1)
        Next

        Dim inLow As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inLow(i) = inArray(i, 2)
        Next

        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 3)
        Next

        Array.Reverse(inClose)
        Array.Reverse(inOpen)
        Array.Reverse(inHigh)
        Array.Reverse(inLow)
        Dim penetration As Double = Nothing

        ' With the setting on, 0.3 replaces whatever the caller passed.
        If My.Settings.UseDefaultValuesforTech Then
            penetration = 0.3
        Else
            penetration = _penetration
        End If

        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' This lookback takes the penetration argument, so it is computed after penetration is
        ' settled, and the same value goes to the recognizer.
        Dim outInteger As Integer() = New Integer(UBound(inArray) - Core.CdlEveningDojiStarLookback(penetration)) {}
        Dim retCode As Core.RetCode = Core.CdlEveningDojiStar(0, UBound(inArray), inOpen, inHigh, inLow, inClose, penetration, _
            outBegIdx, outNBElement, outInteger)
        Array.Reverse(outInteger)
        Return outInteger
    End Function

    ''' <summary>
    ''' Runs the library's gap side-by-side white routine on the usual four-column layout and
    ''' returns one pattern code per row that lies past the lookback.
    ''' </summary>
    Public Shared Function UpSideLine(Data As Object) As Object
        Dim inArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim inOpen As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inOpen(i) = inArray(i, 0)
        Next

        Dim inHigh As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inHigh(i) = inArray(i, 1)
        Next

        Dim inLow As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inLow(i) = inArray(i, 2)
        Next

        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 3)
        Next

        Array.Reverse(inClose)
        Array.Reverse(inOpen)
        Array.Reverse(inHigh)
        Array.Reverse(inLow)
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim outInteger As Integer() = New Integer(UBound(inArray) - Core.CdlGapSideSideWhiteLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlGapSideSideWhite(0, UBound(inArray), inOpen, inHigh, inLow, inClose, outBegIdx, _
            outNBElement, outInteger)
        Array.Reverse(outInteger)
        Return outInteger
    End Function

    Public Shared Function EngulfingPattern(Data As Object) As Object
        Dim inArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim inOpen As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inOpen(i) = inArray(i, 0)
        Next

        Dim inHigh As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inHigh(i) = inArray(i, 1)
        Next

        Dim inLow As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inLow(i) = inArray(i, 2)
        Next

        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 3)
        Next

        Array.Reverse(inClose)
        Array.Reverse(inOpen)
        Array.Reverse(inHigh)
        Array.Reverse(inLow)
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' The library's engulfing lookback sets how many trailing original rows get no code.
        Dim outInteger As Integer() = New Integer(UBound(inArray) - Core.CdlEngulfingLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlEngulfing(0, UBound(inArray), inOpen, inHigh, inLow, inClose, outBegIdx, outNBElement, _
            outInteger)
        Array.Reverse(outInteger)
        Return outInteger
    End Function

    Public Shared Function DragonFlyDoji(Data As Object) As Object
        Dim inArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim inOpen As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inOpen(i) = inArray(i, 0)
        Next

        Dim inHigh As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inHigh(i) = inArray(i, 1)
        Next

        Dim inLow As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inLow(i) = inArray(i, 2)
        Next

        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 3)
        Next

        Array.Reverse(inClose)
        Array.Reverse(inOpen)
        Array.Reverse(inHigh)
        Array.Reverse(inLow)
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' Same sizing and double reversal as the gravestone version; only the recognizer differs.
        Dim outInteger As Integer() = New Integer(UBound(inArray) - Core.CdlDragonflyDojiLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlDragonflyDoji(0, UBound(inArray), inOpen, inHigh, inLow, inClose, outBegIdx, _
            outNBElement, outInteger)
        Array.Reverse(outInteger)
        Return outInteger
    End Function

    Public Shared Function DojiStar(Data As Object) As Object
        Dim inArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim inOpen As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inOpen(i) = inArray(i, 0)
        Next

        Dim inHigh As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inHigh(i) = inArray(i, 1)
        Next

        Dim inLow As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inLow(i) = inArray(i, 2)
        Next

        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 3)
        Next

        Array.Reverse(inClose)
        Array.Reverse(inOpen)
        Array.Reverse(inHigh)
        Array.Reverse(inLow)
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' Sized from the doji star lookback, so a series no longer than that lookback yields an
        ' empty array.
        Dim outInteger As Integer() = New Integer(UBound(inArray) - Core.CdlDojiStarLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlDojiStar(0, UBound(inArray), inOpen, inHigh, inLow, inClose, outBegIdx, outNBElement, _
            outInteger)
        Array.Reverse(outInteger)
        Return outInteger
    End Function

    ''' <summary>
    ''' Reads column 0 as high and column 1 as low, so Data must carry just those two columns in
    ''' that order rather than the four-column candle layout. The library averages high and low for
    ''' each row.
    ''' </summary>
    Public Shared Function MedianPrice(Data As Object) As Object
        Dim inArray As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim inHigh As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inHigh(i) = inArray(i, 0)
        Next

        Dim inLow As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inLow(i) = inArray(i, 1)
        Next

        ' The open and close columns are not used here, so only the two series are flipped.
        Array.Reverse(inHigh)
        Array.Reverse(inLow)
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim outDoubleArray As Double() = New Double(UBound(inArray) - Core.MedPriceLookback()) {}
        Dim retCode As Core.RetCode = Core.MedPrice(0, UBound(inArray), inHigh, inLow, outBegIdx, outNBElement, outDoubleArray)
        Array.Reverse(outDoubleArray)
        Return outDoubleArray
    End Function

    ''' <summary>
    ''' Reads columns 0, 1 and 2 as high, low and close. The library weights close double: high 12,
    ''' low 8 and close 10 give (12+8+2*10)/4 = 10.
    ''' </summary>
    Public Shared Function WeightedPrice(Data As Object) As Object
        Dim parsedData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim highArray As Double() = New Double(parsedData.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(parsedData)
            highArray(i) = parsedData(i, 0)
        Next

        Dim lowArray As Double() = New Double(parsedData.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(parsedData)
            lowArray(i) = parsedData(i, 1)
        Next

        Dim closeArray As Double() = New Double(parsedData.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(parsedData)
            closeArray(i) = parsedData(i, 2)
        Next

        Array.Reverse(closeArray)
        Array.Reverse(highArray)
        Array.Reverse(lowArray)
        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        Dim outDoubleArray As Double() = New Double(UBound(parsedData) - Core.WclPriceLookback()) {}
        Dim retCode As Core.RetCode = Core.WclPrice(0, UBound(parsedData), highArray, lowArray, closeArray, outBegIdx, outNBElement, _
            outDoubleArray)
        Array.Reverse(outDoubleArray)
        Return outDoubleArray
    End Function

    ''' <summary>
    ''' Data.GetUpperBound is late-bound on an Object. A Double() is copied straight in; any other
    ''' array is read as two-dimensional and takes its column 0 from index 0.
    ''' </summary>
    Public Shared Function SMA(Data As Object, Days As Integer) As Object
        Dim dblArray As Double() = New Double(Data.GetUpperBound(0)) {}

        If TypeOf Data Is Double() Then
            System.Array.Copy(CType(Data, Array), dblArray, CType(Data, Array).Length)
        Else

            For i As Integer = 0 To UBound(CType(Data, Array))
                dblArray(i) = Data(i, 0)
            Next
        End If

        Array.Reverse(dblArray)
        Dim period As Integer = Nothing

        ' With the setting on, a 14-row window replaces Days.
        If My.Settings.UseDefaultValuesforTech Then
            period = 14
        Else
            period = Days
        End If

        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' Sizing uses Data's own upper bound. With 20 rows and period 14 the library's lookback is
        ' 13, so the bound is 19-13 = 6 and there are 7 averages.
        Dim outDoubleArray As Double() = New Double(UBound(CType(Data, Array)) - Core.SmaLookback(period)) {}
        Dim retCode As Core.RetCode = Core.Sma(0, UBound(CType(Data, Array)), dblArray, period, outBegIdx, outNBElement, _
            outDoubleArray)
        Array.Reverse(outDoubleArray)
        Return outDoubleArray
    End Function

    ''' <summary>
    ''' Takes column 0 of the parsed series as its input, reverses it, and runs the library's Chande
    ''' momentum routine over it; the default period is 14.
    ''' </summary>
    Public Shared Function ChandeMomentumIndicator(Data As Object, Days As Integer) As Object
        Dim inArray As Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 0)
        Next

        Array.Reverse(inClose)
        Dim period As Integer = Nothing

        If My.Settings.UseDefaultValuesforTech Then
            period = 14
        Else
            period = Days
        End If

        Dim outNBElement As Integer
        Dim outBegIdx As Integer
        Dim outDoubleArray As Double() = New Double(UBound(inArray) - Core.CmoLookback(period)) {}
        Dim retCode As Core.RetCode = Core.Cmo(0, UBound(inArray), inClose, period, outBegIdx, outNBElement, outDoubleArray)
        Array.Reverse(outDoubleArray)
        Return outDoubleArray
    End Function

    ''' <summary>
    ''' Runs the library's RocR routine, which divides each value by the value period rows before it
    ''' in the reversed series. With 15 rows and period 10, the lookback of 10 leaves 5 ratios.
    ''' </summary>
    Public Shared Function RateOfChanger(Data As Object, Days As Integer) As Object
        Dim inArray As Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
        Dim inClose As Double() = New Double(inArray.GetUpperBound(0)) {}

        For i As Integer = 0 To UBound(inArray)
            inClose(i) = inArray(i, 0)
        Next

        Array.Reverse(inClose)
        Dim period As Integer = Nothing

        ' The default of 10 applies whenever the setting is on, whatever Days holds.
        If My.Settings.UseDefaultValuesforTech Then
            period = 10
        Else
            period = Days
        End If

        Dim outNBElement As Integer
        Dim outBegIdx As Integer
        Dim outDoubleArray As Double() = New Double(UBound(inArray) - Core.RocRLookback(period)) {}
        Dim retCode As Core.RetCode = Core.RocR(0, UBound(inArray), inClose, period, outBegIdx, outNBElement, outDoubleArray)
        Array.Reverse(outDoubleArray)
        Return outDoubleArray
    End Function

    Public Shared Function EMA1(Data As Object, Days As Integer) As Object
        ' The buffer, the lookback sizing and the end index all come from inData: Data's first
        ' dimension for a Double(), the parsed series' rows otherwise, so a 1-based range value
        ' array gets no extra row.
        Dim inData As Double() = New Double(Data.GetUpperBound(0)) {}

        If TypeOf Data Is Double() Then
            System.Array.Copy(CType(Data, Array), inData, CType(Data, Array).Length)
        Else
            Dim inArray As Array = TechnicalCommonMethods.AnySeriesDoubleData(Data)
            ' ReDim replaces the buffer that was sized from Data with one sized from the parsed
            ' rows, and UBound(inData) then drives the rest of the method.
            ReDim inData(UBound(inArray))

            For i As Integer = 0 To UBound(inArray)
                inData(i) = inArray(i, 0)
            Next
        End If

        Array.Reverse(inData)
        Dim period As Integer = Nothing

        ' With the setting on, a 30-row period replaces Days.
        If My.Settings.UseDefaultValuesforTech Then
            period = 30
        Else
            period = Days
        End If

        Dim outBegIdx As Integer
        Dim outNBElement As Integer
        ' Sized from inData rather than Data, so the bound matches the series actually handed to
        ' Ema.
        Dim outData As Double() = New Double(UBound(inData) - Core.EmaLookback(period)) {}
        Dim retCode As Core.RetCode = Core.Ema(0, UBound(inData), inData, period, outBegIdx, outNBElement, outData)
        Array.Reverse(outData)
        Return outData
    End Function
End Class
