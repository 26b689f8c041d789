' Exposes TA-Lib candlestick pattern recognizers as shared functions that each take price data and
' return one integer signal per usable row. Every function follows the same path.
' TechnicalCommonMethods.OHLCDoubleData turns the input into a two-dimensional array whose columns
' 0 to 3 are read as open, high, low and close. Those columns are split into separate Double
' arrays, reversed and passed to the matching Core.Cdl routine over the whole range, and the
' result is reversed back. No state is shared between calls, and the functions differ only in
' which pattern routine and lookback they use.
Imports TicTacTec.TA.Library

Imports MarketXls
Imports DevExpress.Utils
Imports System.Data.SqlClient
Imports MarketXls.Utilities
Imports Newtonsoft.Json
Imports System.Web
Imports System.Linq
Imports System.Xml.Serialization
Imports RestSharp
Imports Pelteren.Common

Partial Public Class TechnicalIndicatorFunctions

    ''' <summary>
    ''' Scans for the doji pattern. With N rows and a pattern lookback L, the result has N - L
    ''' entries. Entry k is the signal for input row k, and the last L input rows get no entry
    ''' because the library needs L bars ahead of a bar in its own order before it can judge it.
    ''' </summary>
    Public Shared Function Doji(ByVal data As Object) As Object
        ' Rows are counted through GetUpperBound(0) and UBound(Open1, 1), which name the same
        ' first dimension. Columns are read by fixed indexes 0 to 3, so the converted array must
        ' have at least four columns.
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(data)
        ' Dim takes an upper bound, so each series holds exactly one element per input row.
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        ' All four series are reversed the same way, which keeps each bar's open, high, low and
        ' close at a shared index. The library reads them in the flipped order, so the last input
        ' row is the one it treats as first.
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        ' The array is sized to N - L elements, the count the library writes when asked for
        ' indexes 0 to N - 1. For example, 10 rows and a lookback of 2 give an upper bound of 9 -
        ' 2 = 7, which is 8 slots. With exactly L rows the bound is -1 and the array is empty.
        ' With fewer rows the size is negative and array creation throws.
        Dim outputArray(UBound(Open1, 1) - Core.CdlDojiLookback) As Integer
        ' The two -10 literals fill the library's ByRef begin-index and element-count outputs, so
        ' those values land in temporaries and are dropped. The array size stands in for them.
        ' Each slot receives the library's pattern value, which is 0 where the pattern is absent.
        Dim r As Core.RetCode = Core.CdlDoji(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        ' Undoing the flip lines results up with the caller's rows, so index k ends up holding the
        ' result for input row k. Example: with 10 rows and L = 2, the library's first result
        ' belongs to reversed bar 2, which is input row 7, and this reverse moves it to index 7.
        Array.Reverse(outputArray)

        ' The Integer array is handed back typed as Object.
        Return outputArray

    End Function

    ''' <summary>
    ''' Same path as Doji, using the Cdl2Crows recognizer.
    ''' </summary>
    Public Shared Function TwoCrows(ByVal data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        ' The lookback used for sizing must belong to the same routine as the call below.
        ' Otherwise the array would hold a different count than the library writes.
        Dim outputArray(UBound(Open1, 1) - Core.Cdl2CrowsLookback) As Integer
        Dim r As Core.RetCode = Core.Cdl2Crows(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        Array.Reverse(outputArray)

        Return outputArray

    End Function
    ''' <summary>
    ''' Same conversion and reversal as Doji, with Cdl3LineStrike as the recognizer.
    ''' </summary>
    Public Shared Function ThreeLineStrike(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        ' If the input has N - 1 equal to this lookback, the result holds exactly one entry, the
        ' signal for input row 0.
        Dim outputArray(UBound(Open1, 1) - Core.Cdl3LineStrikeLookback) As Integer
        Dim r As Core.RetCode = Core.Cdl3LineStrike(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        Array.Reverse(outputArray)

        Return outputArray

    End Function
    ''' <summary>
    ''' Maps to Cdl3Inside, which reports both the up and the down form in one output: positive for
    ''' bullish and negative for bearish.
    ''' </summary>
    Public Shared Function ThreeInsideUpDown(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        Dim outputArray(UBound(Open1, 1) - Core.Cdl3InsideLookback) As Integer
        Dim r As Core.RetCode = Core.Cdl3Inside(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        ' After this reverse, index 0 is the signal for input row 0.
        Array.Reverse(outputArray)

        Return outputArray

    End Function
    ''' <summary>
    ''' Same path as Doji, with CdlCounterAttack as the recognizer.
    ''' </summary>
    Public Shared Function CounterAttack(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        Dim outputArray(UBound(Open1, 1) - Core.CdlCounterAttackLookback) As Integer
        Dim r As Core.RetCode = Core.CdlCounterAttack(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        Array.Reverse(outputArray)

        Return outputArray

    End Function

    ''' <summary>
    ''' Same path as Doji, with CdlConcealBabysWall as the recognizer.
    ''' </summary>
    Public Shared Function ConcealingBabySwallow(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        ' A pattern that spans more bars has a larger lookback, so fewer of the input rows get a
        ' signal here.
        Dim outputArray(UBound(Open1, 1) - Core.CdlConcealBabysWallLookback) As Integer
        Dim r As Core.RetCode = Core.CdlConcealBabysWall(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        Array.Reverse(outputArray)

        Return outputArray

    End Function

    ''' <summary>
    ''' Same path as Doji, with CdlMarubozu as the recognizer.
    ''' </summary>
    Public Shared Function Marubozu(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        Dim outputArray(UBound(Open1, 1) - Core.CdlMarubozuLookback) As Integer
        ' The range always starts at 0, so every row the lookback allows is evaluated, not just
        ' the latest one.
        Dim r As Core.RetCode = Core.CdlMarubozu(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        Array.Reverse(outputArray)

        Return outputArray

    End Function

    ''' <summary>
    ''' Same path as Doji, with CdlClosingMarubozu as the recognizer.
    ''' </summary>
    Public Shared Function ClosingMarubozu(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        Dim outputArray(UBound(Open1, 1) - Core.CdlClosingMarubozuLookback) As Integer
        Dim r As Core.RetCode = Core.CdlClosingMarubozu(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        Array.Reverse(outputArray)

        Return outputArray

    End Function

    ''' <summary>
    ''' Same path as Doji, with CdlBeltHold as the recognizer.
    ''' </summary>
    Public Shared Function BetHold(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        ' N - L slots are created, matching what CdlBeltHold writes for indexes 0 to N - 1.
        Dim outputArray(UBound(Open1, 1) - Core.CdlBeltHoldLookback) As Integer
        Dim r As Core.RetCode = Core.CdlBeltHold(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        Array.Reverse(outputArray)

        Return outputArray

    End Function

    ''' <summary>
    ''' Same path as Doji, with CdlAdvanceBlock as the recognizer.
    ''' </summary>
    Public Shared Function AdvancedBlock(ByVal Data As Object) As Object
        Dim Open1 As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim Open(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Open(iCtr) = Open1(iCtr, 0)
        Next
        Dim High(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            High(iCtr) = Open1(iCtr, 1)
        Next

        Dim Low(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Low(iCtr) = Open1(iCtr, 2)
        Next
        Dim Close(Open1.GetUpperBound(0)) As Double
        For iCtr As Integer = 0 To UBound(Open1, 1)
            Close(iCtr) = Open1(iCtr, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(Open)
        Array.Reverse(High)
        Array.Reverse(Low)

        ' The lookback is subtracted from the row upper bound, so inputs shorter than this
        ' pattern's lookback give an empty or invalid size.
        Dim outputArray(UBound(Open1, 1) - Core.CdlAdvanceBlockLookback) As Integer
        Dim r As Core.RetCode = Core.CdlAdvanceBlock(0, UBound(Open1, 1), Open, High, Low, Close, -10, -10, outputArray)
        ' Restores input order, so index k again belongs to input row k and the rows without a
        ' signal are the trailing ones.
        Array.Reverse(outputArray)

        Return outputArray

    End Function

End Class
