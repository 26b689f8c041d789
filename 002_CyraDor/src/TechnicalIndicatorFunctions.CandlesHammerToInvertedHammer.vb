' Candlestick pattern detection over a block of price rows, with every public function following
' the same pipeline. The input goes through TechnicalCommonMethods.OHLCDoubleData to get a
' two-dimensional array whose columns 0 to 3 are open, high, low and close. Those columns are
' copied into four arrays, all reversed, and handed to the matching TA-Lib Core candlestick
' routine. The integer result is then reversed back, so each entry lines up with the input row at
' the same index. The functions share no state, so they can be called in any order.
Option Strict Off
Option Explicit On

Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports DevExpress.BonusSkins
Imports DevExpress.Skins
Imports DevExpress.LookAndFeel
Imports DevExpress.UserSkins
Imports TicTacTec.TA.Library

Partial Public Class TechnicalIndicatorFunctions

    ''' <summary>
    ''' Flags the inverted hammer pattern on each row that has enough neighbouring rows for the
    ''' TA-Lib lookback; TA-Lib writes zero where no pattern is found.
    ''' </summary>
    Public Shared Function InvertedHammer(Data As Object) As Object
        Dim out As Integer()
        ' Reading ohlcData(i, 0) on an untyped Array and assigning it to a Double relies on late
        ' binding, which Option Strict Off permits.
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        ' GetUpperBound(0) and UBound(ohlcData, 1) name the same dimension, so each column array
        ' has exactly one slot per row.
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        ' TA-Lib reads index 0 as the oldest bar, so the rows are fed in the opposite order to the
        ' sheet. All four arrays must be reversed together, or each bar would mix prices from
        ' different rows.
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' A bound of UBound minus lookback gives n minus L slots for n rows. That matches what
        ' TA-Lib produces for the range 0 to n-1, since it cannot score the first L reversed bars.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlInvertedHammerLookback()) {}
        ' The begin-index and element-count outputs are discarded. This works only because out was
        ' sized so the results fill it from out(0): out(k) belongs to reversed bar L+k.
        Dim retCode As Core.RetCode = Core.CdlInvertedHammer(0, UBound(ohlcData, 1), open_,
            High, Low, Close, Nothing, Nothing, out)
        ' Reversing out maps out(k) back to input row n-1-L-k. For example, with n = 10 and L = 2,
        ' out has 8 entries, entry 0 belongs to row 0, and rows 8 and 9 get no value.
        Array.Reverse(out)

        ' The returned array is shorter than the input by the lookback, so callers must not expect
        ' one value per row.
        Return out
    End Function

    ''' <summary>
    ''' Uses the same split, reverse and re-reverse steps as InvertedHammer, but detects the in-neck
    ''' pattern with CdlInNeck and its own lookback.
    ''' </summary>
    Public Shared Function InNeckPattern(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' The size comes from CdlInNeckLookback, and it must match the function called next, or
        ' results would be cut off or misaligned.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlInNeckLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlInNeck(0, UBound(ohlcData, 1), open_, High, Low,
            Close, Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Detects identical three crows. Because this pattern spans several bars, its lookback trims
    ''' more trailing rows from the result.
    ''' </summary>
    Public Shared Function IdenticalThreeCrows(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' The output length depends on CdlIdentical3CrowsLookback, so the result is shorter than
        ' for single-bar patterns on the same data.
        out = New Integer(UBound(ohlcData, 1) -
                          Core.CdlIdentical3CrowsLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlIdentical3Crows(0, UBound(ohlcData, 1), open_, High,
            Low, Close, Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Detects the homing pigeon two-bar pattern through CdlHomingPigeon, reusing the column layout
    ''' open, high, low, close from columns 0 to 3.
    ''' </summary>
    Public Shared Function HomingPigieon(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' The array is sized from CdlHomingPigeonLookback, and this must stay paired with the
        ' CdlHomingPigeon call below.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlHomingPigeonLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlHomingPigeon(0, UBound(ohlcData, 1), open_, High, Low,
            Close, Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Runs TA-Lib CdlHikkakeMod over all rows, with the same input reversal and output re-reversal
    ''' as the other functions.
    ''' </summary>
    Public Shared Function HikakeMod(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' Sizing uses CdlHikkakeModLookback rather than CdlHikkakeLookback, so the two Hikkake
        ' functions can return different lengths for the same input.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlHikkakeModLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlHikkakeMod(0, UBound(ohlcData, 1), open_, High, Low,
            Close, Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Runs TA-Lib CdlHikkake over all rows and returns one integer per row that has enough
    ''' history.
    ''' </summary>
    Public Shared Function Hikake(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' The array length is rows minus CdlHikkakeLookback. If the call were changed to cover
        ' only part of the rows, this size would also have to change.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlHikkakeLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlHikkake(0, UBound(ohlcData, 1), open_, High, Low, Close,
            Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Detects the high-wave candle through CdlHignWave, using the library's own spelling of the
    ''' routine and its lookback.
    ''' </summary>
    Public Shared Function HighWave(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' The lookback call and the detection call must name the same pattern, because the output
        ' array is sized from one and filled by the other.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlHignWaveLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlHignWave(0, UBound(ohlcData, 1), open_, High, Low,
            Close, Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Detects the harami two-bar pattern with CdlHarami, following the same steps as the other
    ''' functions.
    ''' </summary>
    Public Shared Function HaramiPattern(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' For n rows, this allocates n minus CdlHaramiLookback entries, which TA-Lib fills
        ' starting at out(0).
        out = New Integer(UBound(ohlcData, 1) - Core.CdlHaramiLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlHarami(0, UBound(ohlcData, 1), open_, High, Low, Close,
            Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Detects the hanging man pattern. After the final reversal, entry m refers to input row m.
    ''' </summary>
    Public Shared Function HangingMan(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' The size comes from CdlHangingManLookback, and it needs the same pairing with the call
        ' as the other functions.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlHangingManLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlHangingMan(0, UBound(ohlcData, 1), open_, High, Low,
            Close, Nothing, Nothing, out)
        Array.Reverse(out)

        Return out
    End Function

    ''' <summary>
    ''' Detects the hammer pattern with CdlHammer, reading columns 0 to 3 of the converted data as
    ''' open, high, low and close.
    ''' </summary>
    Public Shared Function Hammer(Data As Object) As Object
        Dim out As Integer()
        Dim ohlcData As Array = TechnicalCommonMethods.OHLCDoubleData(Data)
        Dim open_(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            open_(i) = ohlcData(i, 0)
        Next
        Dim High(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            High(i) = ohlcData(i, 1)
        Next
        Dim Low(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Low(i) = ohlcData(i, 2)
        Next
        Dim Close(ohlcData.GetUpperBound(0)) As Double
        For i As Integer = 0 To UBound(ohlcData, 1)
            Close(i) = ohlcData(i, 3)
        Next
        Array.Reverse(Close)
        Array.Reverse(open_)
        Array.Reverse(High)
        Array.Reverse(Low)
        ' The array is sized from CdlHammerLookback, so the last L input rows get no output entry.
        out = New Integer(UBound(ohlcData, 1) - Core.CdlHammerLookback()) {}
        Dim retCode As Core.RetCode = Core.CdlHammer(0, UBound(ohlcData, 1), open_, High, Low, Close,
            Nothing, Nothing, out)
        ' Without this reversal, the results would run in TA-Lib's order and sit at the wrong row
        ' positions.
        Array.Reverse(out)

        Return out
    End Function
End Class
