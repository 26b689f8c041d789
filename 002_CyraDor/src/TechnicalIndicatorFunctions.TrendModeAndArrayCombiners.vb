' Runs the TA-Lib Hilbert Transform trend-mode indicator over close prices and packs separate
' result arrays into one two-dimensional Double array. Inputs are reversed before the TA-Lib call
' and the output is reversed back, so results come out in the same order as the data passed in.
Option Explicit On
Imports System
Imports TicTacTec.TA.Library

Partial Public Class TechnicalIndicatorFunctions

    Public Shared Function HTTrendMode(ByVal Data)

        ' Hilbert Transform - Trend vs Cycle Mode

        Dim CloseData As Array = TechnicalCommonMethods.CloseDoubleData(Data)

        ' CloseDoubleData returns a two-dimensional array. Only column 0, the closes, is copied
        ' into the one-dimensional input that TA-Lib expects.
        Dim inData(CloseData.GetUpperBound(0)) As Double
        Dim x As Integer
        For x = 0 To UBound(CloseData)
            inData(x) = CloseData(x, 0)
        Next

        Array.Reverse(inData)

        Dim retCode As Core.RetCode

        Dim outInTrend() As Integer
        ' TA-Lib gives no output for the first lookback bars. With 100 closes (UBound 99) and a
        ' lookback of L, the upper bound is 99 − L, so the array holds 100 − L values.
        ReDim outInTrend(UBound(CloseData) - (Core.HtTrendModeLookback))


        ' The range 0 to UBound(CloseData) passes every close to TA-Lib. The outputs are 1 for
        ' trend and 0 for cycle.
        retCode = Core.HtTrendMode(0, UBound(CloseData), inData, -10, -10, outInTrend)
        Array.Reverse(outInTrend)

        Return outInTrend

    End Function

#Region "ArrayCombiners"

    Public Shared Function Combine2ArraysOutput(array1 As Array, array2 As Array) As Array

        ' Rows are sized from array1 alone. If array2 or array3 is longer, it throws
        ' IndexOutOfRangeException. If either is shorter, its last rows are left at 0.
        Dim NewArray(UBound(array1), 1) As Double

        For x As Integer = 0 To UBound(array1)
            NewArray(x, 0) = array1(x)
        Next

        For y As Integer = 0 To UBound(array2)
            NewArray(y, 1) = array2(y)
        Next

        Return NewArray

    End Function

    Public Shared Function Combine3ArraysOutput(array1 As Array, array2 As Array, array3 As Array) As Array

        Dim NewArray(UBound(array1), 2) As Double

        For x As Integer = 0 To UBound(array1)
            NewArray(x, 0) = array1(x)
        Next

        For y As Integer = 0 To UBound(array2)
            NewArray(y, 1) = array2(y)
        Next

        For y As Integer = 0 To UBound(array3)
            NewArray(y, 2) = array3(y)
        Next

        Return NewArray

    End Function

#End Region

End Class
