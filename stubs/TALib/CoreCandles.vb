' Stands in for TA-Lib's TicTacTec.TA.Library.Core (candlestick functions): the members the add-in calls, each written
' from the pattern's usual definition (Nison, Bulkowski) with sizes judged as TA-Lib documents them.
' Per bar: 100 where a bullish pattern completes, -100 where a bearish one does, 0 otherwise. Shapes that are neither
' (Doji and its kinds, Takuri, Rickshaw man) give 100; single-candle shapes that only carry a colour (Marubozu, Long/Short
' line, Spinning top, High wave) give the candle's colour: 100 white, -100 black. Hikkake and HikkakeMod give +/-100 on
' the setup bar and +/-200 on the bar that confirms it (within three bars).
' Sizes: a body or shadow is long, short, near... when compared with the setting's yardstick: factor x the average of the
' setting's measure over the bars before that candle (the candle itself when the period is 0); see "Candle measures".
' Lookback: bars in the pattern - 1 + the longest averaging period the pattern uses. Inputs run oldest first; bars
' Max(startIdx, lookback)..endIdx are written to out(0..).
Namespace TicTacTec.TA.Library

    Partial Public Class Core

#Region "Candle measures"

        Private Enum CandleRange
            RealBody
            HighLow
            BothShadows
        End Enum

        Private Enum CS
            BodyLong
            BodyVeryLong
            BodyShort
            BodyDoji
            ShadowLong
            ShadowVeryLong
            ShadowShort
            ShadowVeryShort
            Near
            Far
            Equal
        End Enum

        ' Candle settings (TA-Lib's defaults), by CS: the measure averaged, over how many preceding bars, and the factor.
        Private Shared ReadOnly CandleMeasure As CandleRange() = {CandleRange.RealBody, CandleRange.RealBody, CandleRange.RealBody, CandleRange.HighLow, CandleRange.RealBody, CandleRange.RealBody, CandleRange.BothShadows, CandleRange.HighLow, CandleRange.HighLow, CandleRange.HighLow, CandleRange.HighLow}
        Private Shared ReadOnly CandlePeriod As Integer() = {10, 10, 10, 10, 0, 0, 10, 10, 5, 5, 5}
        Private Shared ReadOnly CandleFactor As Double() = {1.0, 3.0, 1.0, 0.1, 1.0, 2.0, 1.0, 0.1, 0.2, 0.6, 0.05}

        ' The measures of each bar and the yardsticks every pattern is judged by.
        Private NotInheritable Class Bars
            Public ReadOnly O, H, L, C As Double()
            Private ReadOnly sums(2)() As Double ' running sums of each CandleRange measure: sums(r)(j) = bars 0..j-1

            Public Sub New(ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal last As Integer)
                O = inOpen : H = inHigh : L = inLow : C = inClose
                For r As Integer = 0 To 2
                    sums(r) = New Double(last + 1) {}
                    For j As Integer = 0 To last
                        sums(r)(j + 1) = sums(r)(j) + Measure(CType(r, CandleRange), j)
                    Next
                Next
            End Sub

            Public Function Body(ByVal j As Integer) As Double
                Return Math.Abs(C(j) - O(j))
            End Function
            Public Function Top(ByVal j As Integer) As Double
                Return Math.Max(O(j), C(j))
            End Function
            Public Function Bot(ByVal j As Integer) As Double
                Return Math.Min(O(j), C(j))
            End Function
            Public Function Up(ByVal j As Integer) As Double ' upper shadow
                Return H(j) - Top(j)
            End Function
            Public Function Dn(ByVal j As Integer) As Double ' lower shadow
                Return Bot(j) - L(j)
            End Function
            Public Function Rng(ByVal j As Integer) As Double
                Return H(j) - L(j)
            End Function
            Public Function Col(ByVal j As Integer) As Integer ' 1 white (close >= open), -1 black
                Return If(C(j) >= O(j), 1, -1)
            End Function

            Private Function Measure(ByVal r As CandleRange, ByVal j As Integer) As Double
                Select Case r
                    Case CandleRange.RealBody : Return Body(j)
                    Case CandleRange.HighLow : Return Rng(j)
                    Case Else : Return Up(j) + Dn(j)
                End Select
            End Function

            ' The setting's yardstick for bar j: factor x the average measure of the bars before j (of j itself when the
            ' period is 0); a Shadows average counts per shadow (halved).
            Public Function T(ByVal s As CS, ByVal j As Integer) As Double
                Dim r As CandleRange = CandleMeasure(s)
                Dim p As Integer = CandlePeriod(s)
                Dim avg As Double
                If p = 0 Then
                    avg = Measure(r, j)
                Else
                    Dim f As Integer = Math.Max(0, j - p)
                    avg = If(j > f, (sums(r)(j) - sums(r)(f)) / (j - f), Measure(r, j))
                End If
                Return CandleFactor(s) * avg / If(r = CandleRange.BothShadows, 2.0, 1.0)
            End Function

            Public Function IsLong(ByVal j As Integer) As Boolean
                Return Body(j) > T(CS.BodyLong, j)
            End Function
            Public Function IsShort(ByVal j As Integer) As Boolean
                Return Body(j) < T(CS.BodyShort, j)
            End Function
            Public Function IsDoji(ByVal j As Integer) As Boolean
                Return Body(j) <= T(CS.BodyDoji, j)
            End Function
            Public Function Bald(ByVal j As Integer) As Boolean ' both shadows very short
                Return Up(j) < T(CS.ShadowVeryShort, j) AndAlso Dn(j) < T(CS.ShadowVeryShort, j)
            End Function
            Public Function Marubozu(ByVal j As Integer) As Boolean
                Return IsLong(j) AndAlso Bald(j)
            End Function
            Public Function BeltHold(ByVal j As Integer) As Boolean ' long, no shadow on the opening side
                Return IsLong(j) AndAlso If(Col(j) = 1, Dn(j), Up(j)) < T(CS.ShadowVeryShort, j)
            End Function
            Public Function Hammer(ByVal j As Integer) As Boolean ' small body, long lower shadow, hardly any upper one
                Return IsShort(j) AndAlso Dn(j) > T(CS.ShadowLong, j) AndAlso Up(j) < T(CS.ShadowVeryShort, j)
            End Function
            Public Function Inverted(ByVal j As Integer) As Boolean ' small body, long upper shadow, hardly any lower one
                Return IsShort(j) AndAlso Up(j) > T(CS.ShadowLong, j) AndAlso Dn(j) < T(CS.ShadowVeryShort, j)
            End Function

            ' Real-body gap of bar j from bar k: dir 1 up (j's body wholly above k's), -1 down.
            Public Function BodyGap(ByVal j As Integer, ByVal k As Integer, ByVal dir As Integer) As Boolean
                Return If(dir = 1, Bot(j) > Top(k), Top(j) < Bot(k))
            End Function
            ' Whole-candle (shadow to shadow) gap of bar j from bar k: dir 1 up, -1 down.
            Public Function Gap(ByVal j As Integer, ByVal k As Integer, ByVal dir As Integer) As Boolean
                Return If(dir = 1, L(j) > H(k), H(j) < L(k))
            End Function
            Public Function BodyInside(ByVal j As Integer, ByVal k As Integer) As Boolean ' j's body within k's
                Return Top(j) <= Top(k) AndAlso Bot(j) >= Bot(k)
            End Function
            Public Function Engulfs(ByVal j As Integer, ByVal k As Integer) As Boolean ' j's body covers k's and more
                Return Top(j) >= Top(k) AndAlso Bot(j) <= Bot(k) AndAlso (Top(j) > Top(k) OrElse Bot(j) < Bot(k))
            End Function
            Public Function Inside(ByVal j As Integer, ByVal k As Integer) As Boolean ' inside bar: lower high, higher low
                Return H(j) < H(k) AndAlso L(j) > L(k)
            End Function
            Public Function OpensNear(ByVal j As Integer, ByVal k As Integer) As Boolean ' opens within k's body or near it
                Return O(j) >= Bot(k) - T(CS.Near, k) AndAlso O(j) <= Top(k) + T(CS.Near, k)
            End Function
            ' White bar j climbing on white bar j-1: opens within (or near the top of) its body and closes higher.
            Public Function Climbs(ByVal j As Integer) As Boolean
                Return Col(j) = 1 AndAlso Col(j - 1) = 1 AndAlso C(j) > C(j - 1) AndAlso O(j) > O(j - 1) AndAlso O(j) <= C(j - 1) + T(CS.Near, j - 1)
            End Function
            ' Long black bar j-1, then a white bar j opening below its low (the in-neck, on-neck, thrusting, piercing start).
            Public Function WhiteUnderLongBlack(ByVal j As Integer) As Boolean
                Return Col(j - 1) = -1 AndAlso IsLong(j - 1) AndAlso Col(j) = 1 AndAlso O(j) < L(j - 1)
            End Function
        End Class

        Private Shared Function CdlLookback(ByVal bars As Integer, ByVal ParamArray settings As CS()) As Integer
            Dim p As Integer = 0
            For Each s As CS In settings
                p = Math.Max(p, CandlePeriod(s))
            Next
            Return bars - 1 + p
        End Function

        ' Checks the call as Begin does, then scores bars Max(startIdx, lookback)..endIdx with the pattern into out(0..).
        Private Shared Function CdlRun(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal lookback As Integer, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal out As Integer(), ByVal pattern As Func(Of Bars, Integer, Integer)) As RetCode
            Dim rc As RetCode = Begin(startIdx, endIdx, lookback, outBegIdx, outNBElement, inOpen, inHigh, inLow, inClose)
            If rc <> RetCode.Success Then Return rc
            Dim first As Integer = Math.Max(startIdx, lookback)
            If first > endIdx Then Return RetCode.Success
            Dim bars As New Bars(inOpen, inHigh, inLow, inClose, endIdx)
            For i As Integer = first To endIdx
                out(i - first) = pattern(bars, i)
            Next
            outBegIdx = first
            outNBElement = endIdx - first + 1
            Return RetCode.Success
        End Function

        ' Morning (k = -1) and evening (k = 1) star, doji star when doji: a long candle of colour k, a short body (a doji)
        ' gapping away from it, then a candle of the other colour, more than short, closing back into the first body beyond
        ' the penetration fraction.
        Private Shared Function Star(ByVal c As Bars, ByVal i As Integer, ByVal k As Integer, ByVal doji As Boolean, ByVal penetration As Double) As Integer
            Return If(c.Col(i - 2) = k AndAlso c.IsLong(i - 2) AndAlso If(doji, c.IsDoji(i - 1), c.IsShort(i - 1)) AndAlso c.BodyGap(i - 1, i - 2, k) AndAlso
                      c.Col(i) = -k AndAlso c.Body(i) > c.T(CS.BodyShort, i) AndAlso (c.C(i - 2) - k * c.Body(i - 2) * penetration - c.C(i)) * k > 0, -k * 100, 0)
        End Function

        ' Hikkake setup completing on bar j: +1 bullish (after an inside bar, a bar with lower high and lower low), -1 bearish
        ' (higher high and higher low), else 0. Modified: bar j-2 inside j-3 as well, and bar j-2 closing near its low
        ' (bullish) or high (bearish).
        Private Shared Function HikkakeSetup(ByVal c As Bars, ByVal j As Integer, ByVal modified As Boolean) As Integer
            If Not c.Inside(j - 1, j - 2) OrElse (modified AndAlso Not c.Inside(j - 2, j - 3)) Then Return 0
            Dim dir As Integer = If(c.H(j) < c.H(j - 1) AndAlso c.L(j) < c.L(j - 1), 1, If(c.H(j) > c.H(j - 1) AndAlso c.L(j) > c.L(j - 1), -1, 0))
            If modified AndAlso dir = 1 AndAlso c.C(j - 2) > c.L(j - 2) + c.T(CS.Near, j - 2) Then Return 0
            If modified AndAlso dir = -1 AndAlso c.C(j - 2) < c.H(j - 2) - c.T(CS.Near, j - 2) Then Return 0
            Return dir
        End Function

        ' +/-100 on a setup bar; +/-200 on the first bar of the next three that closes beyond the high (bullish) or low
        ' (bearish) of the bar before the setup bar, the latest setup counting.
        Private Shared Function HikkakeSignal(ByVal c As Bars, ByVal i As Integer, ByVal modified As Boolean) As Integer
            For j As Integer = i To i - 3 Step -1
                Dim dir As Integer = HikkakeSetup(c, j, modified)
                If dir = 0 Then Continue For
                If j = i Then Return 100 * dir
                For m As Integer = j + 1 To i
                    If (c.C(m) - If(dir = 1, c.H(j - 1), c.L(j - 1))) * dir > 0 Then Return If(m = i, 200 * dir, 0)
                Next
                Return 0
            Next
            Return 0
        End Function

#End Region

#Region "Patterns"

        ' Two crows (bearish): long white; black gapping up; black opening in the 2nd body, closing in the 1st.
        Public Shared Function Cdl2CrowsLookback() As Integer
            Return CdlLookback(3, CS.BodyLong)
        End Function

        Public Shared Function Cdl2Crows(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, Cdl2CrowsLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 2) = 1 AndAlso c.IsLong(i - 2) AndAlso c.Col(i - 1) = -1 AndAlso c.BodyGap(i - 1, i - 2, 1) AndAlso c.Col(i) = -1 AndAlso c.O(i) < c.O(i - 1) AndAlso c.O(i) > c.C(i - 1) AndAlso c.C(i) > c.O(i - 2) AndAlso c.C(i) < c.C(i - 2), -100, 0))
        End Function

        ' Three black crows (bearish): after a white candle, three blacks with very short lower shadows, each opening within the prior body and closing lower, the first closing under the white's high.
        Public Shared Function Cdl3BlackCrowsLookback() As Integer
            Return CdlLookback(4, CS.ShadowVeryShort)
        End Function

        Public Shared Function Cdl3BlackCrows(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, Cdl3BlackCrowsLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    For j As Integer = i - 2 To i
                        If c.Col(j) <> -1 OrElse c.Dn(j) >= c.T(CS.ShadowVeryShort, j) Then Return 0
                        If j > i - 2 AndAlso Not (c.O(j) < c.O(j - 1) AndAlso c.O(j) > c.C(j - 1) AndAlso c.C(j) < c.C(j - 1)) Then Return 0
                    Next
                    Return If(c.Col(i - 3) = 1 AndAlso c.H(i - 3) > c.C(i - 2), -100, 0)
                End Function)
        End Function

        ' Three inside up/down: a harami (long, then a short body inside it), then a candle of the other colour closing beyond the first open.
        Public Shared Function Cdl3InsideLookback() As Integer
            Return CdlLookback(3, CS.BodyLong, CS.BodyShort)
        End Function

        Public Shared Function Cdl3Inside(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, Cdl3InsideLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsLong(i - 2) AndAlso c.IsShort(i - 1) AndAlso c.BodyInside(i - 1, i - 2) AndAlso c.Col(i) = -c.Col(i - 2) AndAlso (c.C(i) - c.O(i - 2)) * c.Col(i) > 0, c.Col(i) * 100, 0))
        End Function

        ' Three-line strike: three candles of one colour, each opening within or near the prior body and closing further on, then one of the other colour opening beyond the third close and closing beyond the first open. Sign: the colour of the three (Nison).
        Public Shared Function Cdl3LineStrikeLookback() As Integer
            Return CdlLookback(4, CS.Near)
        End Function

        Public Shared Function Cdl3LineStrike(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, Cdl3LineStrikeLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    Dim k As Integer = c.Col(i - 3)
                    If c.Col(i - 2) <> k OrElse c.Col(i - 1) <> k OrElse c.Col(i) <> -k OrElse Not c.OpensNear(i - 2, i - 3) OrElse Not c.OpensNear(i - 1, i - 2) Then Return 0
                    If (c.C(i - 2) - c.C(i - 3)) * k <= 0 OrElse (c.C(i - 1) - c.C(i - 2)) * k <= 0 Then Return 0
                    Return If((c.O(i) - c.C(i - 1)) * k > 0 AndAlso (c.O(i - 3) - c.C(i)) * k > 0, k * 100, 0)
                End Function)
        End Function

        ' Three outside up/down: an engulfing pair, then a candle closing beyond the engulfing close.
        Public Shared Function Cdl3OutsideLookback() As Integer
            Return CdlLookback(3)
        End Function

        Public Shared Function Cdl3Outside(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, Cdl3OutsideLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 1) = -c.Col(i - 2) AndAlso c.Engulfs(i - 1, i - 2) AndAlso (c.C(i) - c.C(i - 1)) * c.Col(i - 1) > 0, c.Col(i - 1) * 100, 0))
        End Function

        ' Three stars in the south (bullish): long black with a long lower shadow; smaller black opening above the 1st close within its range, low under the 1st close but not its low, with a lower shadow; small black marubozu inside the 2nd's range.
        Public Shared Function Cdl3StarsInSouthLookback() As Integer
            Return CdlLookback(3, CS.BodyLong, CS.ShadowLong, CS.BodyShort, CS.ShadowVeryShort)
        End Function

        Public Shared Function Cdl3StarsInSouth(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, Cdl3StarsInSouthLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    If Not (c.Col(i - 2) = -1 AndAlso c.Col(i - 1) = -1 AndAlso c.Col(i) = -1 AndAlso c.IsLong(i - 2) AndAlso c.Dn(i - 2) > c.T(CS.ShadowLong, i - 2)) Then Return 0
                    If Not (c.Body(i - 1) < c.Body(i - 2) AndAlso c.O(i - 1) > c.C(i - 2) AndAlso c.O(i - 1) <= c.H(i - 2) AndAlso c.L(i - 1) < c.C(i - 2) AndAlso c.L(i - 1) >= c.L(i - 2) AndAlso c.Dn(i - 1) > c.T(CS.ShadowVeryShort, i - 1)) Then Return 0
                    Return If(c.IsShort(i) AndAlso c.Bald(i) AndAlso c.L(i) > c.L(i - 1) AndAlso c.H(i) < c.H(i - 1), 100, 0)
                End Function)
        End Function

        ' Three white soldiers (bullish): three whites with very short upper shadows, each climbing on the prior (opening within or near its body, closing higher) and not far shorter than it; the last not short.
        Public Shared Function Cdl3WhiteSoldiersLookback() As Integer
            Return CdlLookback(3, CS.ShadowVeryShort, CS.BodyShort, CS.Far, CS.Near)
        End Function

        Public Shared Function Cdl3WhiteSoldiers(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, Cdl3WhiteSoldiersLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    For j As Integer = i - 2 To i
                        If c.Col(j) <> 1 OrElse c.Up(j) >= c.T(CS.ShadowVeryShort, j) Then Return 0
                        If j > i - 2 AndAlso Not (c.Climbs(j) AndAlso c.Body(j) > c.Body(j - 1) - c.T(CS.Far, j - 1)) Then Return 0
                    Next
                    Return If(c.Body(i) > c.T(CS.BodyShort, i), 100, 0)
                End Function)
        End Function

        ' Abandoned baby: long candle; doji whose shadows gap away from it; candle of the other colour, more than short, gapping back the other way and closing into the first body beyond the penetration fraction.
        Public Shared Function CdlAbandonedBabyLookback(ByVal optInPenetration As Double) As Integer
            Return Valid(optInPenetration >= 0, CdlLookback(3, CS.BodyDoji, CS.BodyLong, CS.BodyShort))
        End Function

        Public Shared Function CdlAbandonedBaby(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal optInPenetration As Double, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlAbandonedBabyLookback(optInPenetration), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    Dim k As Integer = c.Col(i - 2)
                    If Not (c.IsLong(i - 2) AndAlso c.IsDoji(i - 1) AndAlso c.Col(i) = -k AndAlso c.Body(i) > c.T(CS.BodyShort, i)) Then Return 0
                    Return If(c.Gap(i - 1, i - 2, k) AndAlso c.Gap(i, i - 1, -k) AndAlso (c.C(i - 2) - k * c.Body(i - 2) * optInPenetration - c.C(i)) * k > 0, -k * 100, 0)
                End Function)
        End Function

        ' Advance block (bearish): three whites climbing on each other, the first long with a short upper shadow, then weakening: bodies shrinking far, or shrinking with long upper shadows.
        Public Shared Function CdlAdvanceBlockLookback() As Integer
            Return CdlLookback(3, CS.ShadowShort, CS.ShadowLong, CS.Far, CS.Near, CS.BodyLong)
        End Function

        Public Shared Function CdlAdvanceBlock(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlAdvanceBlockLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    If Not (c.Col(i - 2) = 1 AndAlso c.Climbs(i - 1) AndAlso c.Climbs(i) AndAlso c.IsLong(i - 2) AndAlso c.Up(i - 2) < c.T(CS.ShadowShort, i - 2)) Then Return 0
                    Dim b1 As Double = c.Body(i - 2), b2 As Double = c.Body(i - 1), b3 As Double = c.Body(i)
                    Dim weak As Boolean = (b2 < b1 - c.T(CS.Far, i - 2) AndAlso b3 < b2 + c.T(CS.Near, i - 1)) OrElse b3 < b2 - c.T(CS.Far, i - 1) OrElse
                        (b3 < b2 AndAlso b2 < b1 AndAlso (c.Up(i) > c.T(CS.ShadowShort, i) OrElse c.Up(i - 1) > c.T(CS.ShadowShort, i - 1))) OrElse (b3 < b2 AndAlso c.Up(i) > c.T(CS.ShadowLong, i))
                    Return If(weak, -100, 0)
                End Function)
        End Function

        ' Belt hold: long candle with no shadow at its open (white: bullish, black: bearish).
        Public Shared Function CdlBeltHoldLookback() As Integer
            Return CdlLookback(1, CS.BodyLong, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlBeltHold(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlBeltHoldLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.BeltHold(i), c.Col(i) * 100, 0))
        End Function

        ' Breakaway: long candle; same colour gapping on; two more bars pushing on (4th of the same colour); a candle of the other colour closing inside the gap.
        Public Shared Function CdlBreakawayLookback() As Integer
            Return CdlLookback(5, CS.BodyLong)
        End Function

        Public Shared Function CdlBreakaway(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlBreakawayLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    Dim k As Integer = c.Col(i - 4)
                    If Not (c.IsLong(i - 4) AndAlso c.Col(i - 3) = k AndAlso c.Col(i - 1) = k AndAlso c.Col(i) = -k AndAlso c.BodyGap(i - 3, i - 4, k)) Then Return 0
                    If (c.H(i - 2) - c.H(i - 3)) * k <= 0 OrElse (c.L(i - 2) - c.L(i - 3)) * k <= 0 OrElse (c.H(i - 1) - c.H(i - 2)) * k <= 0 OrElse (c.L(i - 1) - c.L(i - 2)) * k <= 0 Then Return 0
                    Return If((c.O(i - 3) - c.C(i)) * k > 0 AndAlso (c.C(i) - c.C(i - 4)) * k > 0, -k * 100, 0)
                End Function)
        End Function

        ' Closing marubozu: long candle with no shadow at its close.
        Public Shared Function CdlClosingMarubozuLookback() As Integer
            Return CdlLookback(1, CS.BodyLong, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlClosingMarubozu(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlClosingMarubozuLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsLong(i) AndAlso If(c.Col(i) = 1, c.Up(i), c.Dn(i)) < c.T(CS.ShadowVeryShort, i), c.Col(i) * 100, 0))
        End Function

        ' Concealing baby swallow (bullish): two black marubozu; a black gapping down whose upper shadow reaches into the 2nd body; a black engulfing the 3rd, shadows included.
        Public Shared Function CdlConcealBabysWallLookback() As Integer
            Return CdlLookback(4, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlConcealBabysWall(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlConcealBabysWallLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 3) = -1 AndAlso c.Col(i - 2) = -1 AndAlso c.Col(i - 1) = -1 AndAlso c.Col(i) = -1 AndAlso c.Bald(i - 3) AndAlso c.Bald(i - 2) AndAlso c.BodyGap(i - 1, i - 2, -1) AndAlso c.H(i - 1) > c.C(i - 2) AndAlso c.H(i) > c.H(i - 1) AndAlso c.L(i) < c.L(i - 1), 100, 0))
        End Function

        ' Counterattack: two long candles of opposite colour closing at the same price; sign of the second.
        Public Shared Function CdlCounterAttackLookback() As Integer
            Return CdlLookback(2, CS.Equal, CS.BodyLong)
        End Function

        Public Shared Function CdlCounterAttack(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlCounterAttackLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i) = -c.Col(i - 1) AndAlso c.IsLong(i - 1) AndAlso c.IsLong(i) AndAlso Math.Abs(c.C(i) - c.C(i - 1)) <= c.T(CS.Equal, i - 1), c.Col(i) * 100, 0))
        End Function

        ' Dark cloud cover (bearish): long white; black opening above its high and closing into its body beyond the penetration fraction, above its open.
        Public Shared Function CdlDarkCloudCoverLookback(ByVal optInPenetration As Double) As Integer
            Return Valid(optInPenetration >= 0, CdlLookback(2, CS.BodyLong))
        End Function

        Public Shared Function CdlDarkCloudCover(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal optInPenetration As Double, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlDarkCloudCoverLookback(optInPenetration), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 1) = 1 AndAlso c.IsLong(i - 1) AndAlso c.Col(i) = -1 AndAlso c.O(i) > c.H(i - 1) AndAlso c.C(i) > c.O(i - 1) AndAlso c.C(i) < c.C(i - 1) - c.Body(i - 1) * optInPenetration, -100, 0))
        End Function

        ' Doji: open and close (nearly) equal.
        Public Shared Function CdlDojiLookback() As Integer
            Return CdlLookback(1, CS.BodyDoji)
        End Function

        Public Shared Function CdlDoji(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlDojiLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsDoji(i), 100, 0))
        End Function

        ' Doji star: long candle, then a doji gapping on in its direction (after white: bearish, after black: bullish).
        Public Shared Function CdlDojiStarLookback() As Integer
            Return CdlLookback(2, CS.BodyDoji, CS.BodyLong)
        End Function

        Public Shared Function CdlDojiStar(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlDojiStarLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsLong(i - 1) AndAlso c.IsDoji(i) AndAlso c.BodyGap(i, i - 1, c.Col(i - 1)), -c.Col(i - 1) * 100, 0))
        End Function

        ' Dragonfly doji: doji with a lower shadow and no upper one.
        Public Shared Function CdlDragonflyDojiLookback() As Integer
            Return CdlLookback(1, CS.BodyDoji, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlDragonflyDoji(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlDragonflyDojiLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsDoji(i) AndAlso c.Up(i) < c.T(CS.ShadowVeryShort, i) AndAlso c.Dn(i) > c.T(CS.ShadowVeryShort, i), 100, 0))
        End Function

        ' Engulfing: a body of the other colour covering the prior body; sign of the second.
        Public Shared Function CdlEngulfingLookback() As Integer
            Return CdlLookback(2)
        End Function

        Public Shared Function CdlEngulfing(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlEngulfingLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i) = -c.Col(i - 1) AndAlso c.Engulfs(i, i - 1), c.Col(i) * 100, 0))
        End Function

        ' Evening doji star (bearish): see Star.
        Public Shared Function CdlEveningDojiStarLookback(ByVal optInPenetration As Double) As Integer
            Return Valid(optInPenetration >= 0, CdlLookback(3, CS.BodyDoji, CS.BodyLong, CS.BodyShort))
        End Function

        Public Shared Function CdlEveningDojiStar(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal optInPenetration As Double, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlEveningDojiStarLookback(optInPenetration), outBegIdx, outNBElement, outInteger,
                Function(c, i) Star(c, i, 1, True, optInPenetration))
        End Function

        ' Evening star (bearish): see Star.
        Public Shared Function CdlEveningStarLookback(ByVal optInPenetration As Double) As Integer
            Return Valid(optInPenetration >= 0, CdlLookback(3, CS.BodyShort, CS.BodyLong))
        End Function

        Public Shared Function CdlEveningStar(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal optInPenetration As Double, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlEveningStarLookback(optInPenetration), outBegIdx, outNBElement, outInteger,
                Function(c, i) Star(c, i, 1, False, optInPenetration))
        End Function

        ' Up/down-gap side-by-side white lines: two whites of like size opening alike, both gapping away from the candle before (up: bullish, down: bearish).
        Public Shared Function CdlGapSideSideWhiteLookback() As Integer
            Return CdlLookback(3, CS.Near, CS.Equal)
        End Function

        Public Shared Function CdlGapSideSideWhite(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlGapSideSideWhiteLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    Dim g As Integer = If(c.BodyGap(i - 1, i - 2, 1) AndAlso c.BodyGap(i, i - 2, 1), 1, If(c.BodyGap(i - 1, i - 2, -1) AndAlso c.BodyGap(i, i - 2, -1), -1, 0))
                    Return If(g <> 0 AndAlso c.Col(i - 1) = 1 AndAlso c.Col(i) = 1 AndAlso Math.Abs(c.Body(i) - c.Body(i - 1)) < c.T(CS.Near, i - 1) AndAlso Math.Abs(c.O(i) - c.O(i - 1)) < c.T(CS.Equal, i - 1), g * 100, 0)
                End Function)
        End Function

        ' Gravestone doji: doji with an upper shadow and no lower one.
        Public Shared Function CdlGravestoneDojiLookback() As Integer
            Return CdlLookback(1, CS.BodyDoji, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlGravestoneDoji(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlGravestoneDojiLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsDoji(i) AndAlso c.Dn(i) < c.T(CS.ShadowVeryShort, i) AndAlso c.Up(i) > c.T(CS.ShadowVeryShort, i), 100, 0))
        End Function

        ' Hammer (bullish): hammer shape with its body at or near the prior candle's low.
        Public Shared Function CdlHammerLookback() As Integer
            Return CdlLookback(2, CS.BodyShort, CS.ShadowLong, CS.ShadowVeryShort, CS.Near)
        End Function

        Public Shared Function CdlHammer(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHammerLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Hammer(i) AndAlso c.Bot(i) <= c.L(i - 1) + c.T(CS.Near, i - 1), 100, 0))
        End Function

        ' Hanging man (bearish): hammer shape with its body at or near the prior candle's high.
        Public Shared Function CdlHangingManLookback() As Integer
            Return CdlLookback(2, CS.BodyShort, CS.ShadowLong, CS.ShadowVeryShort, CS.Near)
        End Function

        Public Shared Function CdlHangingMan(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHangingManLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Hammer(i) AndAlso c.Bot(i) >= c.H(i - 1) - c.T(CS.Near, i - 1), -100, 0))
        End Function

        ' Harami: long candle, then a short body inside its body; sign against the first colour.
        Public Shared Function CdlHaramiLookback() As Integer
            Return CdlLookback(2, CS.BodyLong, CS.BodyShort)
        End Function

        Public Shared Function CdlHarami(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHaramiLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsLong(i - 1) AndAlso c.IsShort(i) AndAlso c.BodyInside(i, i - 1), -c.Col(i - 1) * 100, 0))
        End Function

        ' Harami cross: long candle, then a doji inside its body; sign against the first colour.
        Public Shared Function CdlHaramiCrossLookback() As Integer
            Return CdlLookback(2, CS.BodyLong, CS.BodyDoji)
        End Function

        Public Shared Function CdlHaramiCross(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHaramiCrossLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsLong(i - 1) AndAlso c.IsDoji(i) AndAlso c.BodyInside(i, i - 1), -c.Col(i - 1) * 100, 0))
        End Function

        ' High-wave candle: short body with both shadows very long; sign of its colour.
        Public Shared Function CdlHignWaveLookback() As Integer
            Return CdlLookback(1, CS.BodyShort, CS.ShadowVeryLong)
        End Function

        Public Shared Function CdlHignWave(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHignWaveLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsShort(i) AndAlso c.Up(i) > c.T(CS.ShadowVeryLong, i) AndAlso c.Dn(i) > c.T(CS.ShadowVeryLong, i), c.Col(i) * 100, 0))
        End Function

        ' Hikkake: see HikkakeSignal (3 setup bars and up to 3 bars for the confirmation).
        Public Shared Function CdlHikkakeLookback() As Integer
            Return 5
        End Function

        Public Shared Function CdlHikkake(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHikkakeLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) HikkakeSignal(c, i, False))
        End Function

        ' Modified hikkake: see HikkakeSignal (4 setup bars, the 2nd judged with Near, and up to 3 bars for the confirmation).
        Public Shared Function CdlHikkakeModLookback() As Integer
            Return 5 + CandlePeriod(CS.Near)
        End Function

        Public Shared Function CdlHikkakeMod(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHikkakeModLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) HikkakeSignal(c, i, True))
        End Function

        ' Homing pigeon (bullish): long black, then a short black body inside its body.
        Public Shared Function CdlHomingPigeonLookback() As Integer
            Return CdlLookback(2, CS.BodyLong, CS.BodyShort)
        End Function

        Public Shared Function CdlHomingPigeon(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlHomingPigeonLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 1) = -1 AndAlso c.Col(i) = -1 AndAlso c.IsLong(i - 1) AndAlso c.IsShort(i) AndAlso c.BodyInside(i, i - 1), 100, 0))
        End Function

        ' Identical three crows (bearish): three blacks with very short lower shadows, each opening at the prior close and closing lower.
        Public Shared Function CdlIdentical3CrowsLookback() As Integer
            Return CdlLookback(3, CS.ShadowVeryShort, CS.Equal)
        End Function

        Public Shared Function CdlIdentical3Crows(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlIdentical3CrowsLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    For j As Integer = i - 2 To i
                        If c.Col(j) <> -1 OrElse c.Dn(j) >= c.T(CS.ShadowVeryShort, j) Then Return 0
                        If j > i - 2 AndAlso Not (c.C(j) < c.C(j - 1) AndAlso Math.Abs(c.O(j) - c.C(j - 1)) <= c.T(CS.Equal, j - 1)) Then Return 0
                    Next
                    Return -100
                End Function)
        End Function

        ' In-neck (bearish): long black, then a white opening below its low and closing at or just above its close.
        Public Shared Function CdlInNeckLookback() As Integer
            Return CdlLookback(2, CS.Equal, CS.BodyLong)
        End Function

        Public Shared Function CdlInNeck(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlInNeckLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.WhiteUnderLongBlack(i) AndAlso c.C(i) >= c.C(i - 1) AndAlso c.C(i) <= c.C(i - 1) + c.T(CS.Equal, i - 1), -100, 0))
        End Function

        ' Inverted hammer (bullish): inverted-hammer shape gapping down from the prior body.
        Public Shared Function CdlInvertedHammerLookback() As Integer
            Return CdlLookback(2, CS.BodyShort, CS.ShadowLong, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlInvertedHammer(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlInvertedHammerLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Inverted(i) AndAlso c.BodyGap(i, i - 1, -1), 100, 0))
        End Function

        ' Kicking: marubozu, then a marubozu of the other colour gapping away (up after black: bullish, down after white: bearish).
        Public Shared Function CdlKickingLookback() As Integer
            Return CdlLookback(2, CS.ShadowVeryShort, CS.BodyLong)
        End Function

        Public Shared Function CdlKicking(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlKickingLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Marubozu(i - 1) AndAlso c.Marubozu(i) AndAlso c.Col(i) = -c.Col(i - 1) AndAlso c.Gap(i, i - 1, c.Col(i)), c.Col(i) * 100, 0))
        End Function

        ' Kicking, signed by the colour of the longer marubozu (the second when equal).
        Public Shared Function CdlKickingByLengthLookback() As Integer
            Return CdlLookback(2, CS.ShadowVeryShort, CS.BodyLong)
        End Function

        Public Shared Function CdlKickingByLength(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlKickingByLengthLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Marubozu(i - 1) AndAlso c.Marubozu(i) AndAlso c.Col(i) = -c.Col(i - 1) AndAlso c.Gap(i, i - 1, c.Col(i)), c.Col(If(c.Body(i) >= c.Body(i - 1), i, i - 1)) * 100, 0))
        End Function

        ' Ladder bottom (bullish): three blacks with lower opens and closes; a black with an upper shadow; a white opening above its body and closing above its high.
        Public Shared Function CdlLadderBottomLookback() As Integer
            Return CdlLookback(5, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlLadderBottom(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlLadderBottomLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 4) = -1 AndAlso c.Col(i - 3) = -1 AndAlso c.Col(i - 2) = -1 AndAlso c.O(i - 3) < c.O(i - 4) AndAlso c.O(i - 2) < c.O(i - 3) AndAlso c.C(i - 3) < c.C(i - 4) AndAlso c.C(i - 2) < c.C(i - 3) AndAlso c.Col(i - 1) = -1 AndAlso c.Up(i - 1) > c.T(CS.ShadowVeryShort, i - 1) AndAlso c.Col(i) = 1 AndAlso c.O(i) > c.O(i - 1) AndAlso c.C(i) > c.H(i - 1), 100, 0))
        End Function

        ' Long-legged doji: doji with one or two long shadows.
        Public Shared Function CdlLongLeggedDojiLookback() As Integer
            Return CdlLookback(1, CS.BodyDoji, CS.ShadowLong)
        End Function

        Public Shared Function CdlLongLeggedDoji(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlLongLeggedDojiLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsDoji(i) AndAlso (c.Up(i) > c.T(CS.ShadowLong, i) OrElse c.Dn(i) > c.T(CS.ShadowLong, i)), 100, 0))
        End Function

        ' Long line: long body with short shadows; sign of its colour.
        Public Shared Function CdlLongLineLookback() As Integer
            Return CdlLookback(1, CS.BodyLong, CS.ShadowShort)
        End Function

        Public Shared Function CdlLongLine(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlLongLineLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsLong(i) AndAlso c.Up(i) < c.T(CS.ShadowShort, i) AndAlso c.Dn(i) < c.T(CS.ShadowShort, i), c.Col(i) * 100, 0))
        End Function

        ' Marubozu: long body with (almost) no shadows; sign of its colour.
        Public Shared Function CdlMarubozuLookback() As Integer
            Return CdlLookback(1, CS.BodyLong, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlMarubozu(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlMarubozuLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Marubozu(i), c.Col(i) * 100, 0))
        End Function

        ' Mat hold (bullish): long white; short black gapping up; three short bodies drifting lower (tops falling) that stay above the first body's penetration level; a white opening above the 4th close and closing above the reaction's highs.
        Public Shared Function CdlMatHoldLookback(ByVal optInPenetration As Double) As Integer
            Return Valid(optInPenetration >= 0, CdlLookback(5, CS.BodyShort, CS.BodyLong))
        End Function

        Public Shared Function CdlMatHold(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal optInPenetration As Double, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlMatHoldLookback(optInPenetration), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    If Not (c.Col(i - 4) = 1 AndAlso c.IsLong(i - 4) AndAlso c.Col(i - 3) = -1 AndAlso c.BodyGap(i - 3, i - 4, 1) AndAlso c.Col(i) = 1) Then Return 0
                    For j As Integer = i - 3 To i - 1
                        If Not c.IsShort(j) OrElse c.Bot(j) <= c.C(i - 4) - c.Body(i - 4) * optInPenetration OrElse (j > i - 3 AndAlso c.Top(j) >= c.Top(j - 1)) Then Return 0
                    Next
                    Return If(c.O(i) > c.C(i - 1) AndAlso c.C(i) > Math.Max(c.H(i - 3), Math.Max(c.H(i - 2), c.H(i - 1))), 100, 0)
                End Function)
        End Function

        ' Matching low (bullish): two blacks closing at the same price.
        Public Shared Function CdlMatchingLowLookback() As Integer
            Return CdlLookback(2, CS.Equal)
        End Function

        Public Shared Function CdlMatchingLow(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlMatchingLowLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 1) = -1 AndAlso c.Col(i) = -1 AndAlso Math.Abs(c.C(i) - c.C(i - 1)) <= c.T(CS.Equal, i - 1), 100, 0))
        End Function

        ' Morning doji star (bullish): see Star.
        Public Shared Function CdlMorningDojiStarLookback(ByVal optInPenetration As Double) As Integer
            Return Valid(optInPenetration >= 0, CdlLookback(3, CS.BodyDoji, CS.BodyLong, CS.BodyShort))
        End Function

        Public Shared Function CdlMorningDojiStar(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal optInPenetration As Double, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlMorningDojiStarLookback(optInPenetration), outBegIdx, outNBElement, outInteger,
                Function(c, i) Star(c, i, -1, True, optInPenetration))
        End Function

        ' Morning star (bullish): see Star.
        Public Shared Function CdlMorningStarLookback(ByVal optInPenetration As Double) As Integer
            Return Valid(optInPenetration >= 0, CdlLookback(3, CS.BodyShort, CS.BodyLong))
        End Function

        Public Shared Function CdlMorningStar(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByVal optInPenetration As Double, ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlMorningStarLookback(optInPenetration), outBegIdx, outNBElement, outInteger,
                Function(c, i) Star(c, i, -1, False, optInPenetration))
        End Function

        ' On-neck (bearish): long black, then a white opening below its low and closing at its low.
        Public Shared Function CdlOnNeckLookback() As Integer
            Return CdlLookback(2, CS.Equal, CS.BodyLong)
        End Function

        Public Shared Function CdlOnNeck(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlOnNeckLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.WhiteUnderLongBlack(i) AndAlso Math.Abs(c.C(i) - c.L(i - 1)) <= c.T(CS.Equal, i - 1), -100, 0))
        End Function

        ' Piercing (bullish): long black, then a long white opening below its low and closing above its body's midpoint, below its open.
        Public Shared Function CdlPiercingLookback() As Integer
            Return CdlLookback(2, CS.BodyLong)
        End Function

        Public Shared Function CdlPiercing(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlPiercingLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.WhiteUnderLongBlack(i) AndAlso c.IsLong(i) AndAlso c.C(i) < c.O(i - 1) AndAlso c.C(i) > c.C(i - 1) + c.Body(i - 1) * 0.5, 100, 0))
        End Function

        ' Rickshaw man: doji with two long shadows, its body near the middle of the range.
        Public Shared Function CdlRickshawManLookback() As Integer
            Return CdlLookback(1, CS.BodyDoji, CS.ShadowLong, CS.Near)
        End Function

        Public Shared Function CdlRickshawMan(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlRickshawManLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsDoji(i) AndAlso c.Up(i) > c.T(CS.ShadowLong, i) AndAlso c.Dn(i) > c.T(CS.ShadowLong, i) AndAlso c.Bot(i) <= c.L(i) + c.Rng(i) / 2 + c.T(CS.Near, i) AndAlso c.Top(i) >= c.L(i) + c.Rng(i) / 2 - c.T(CS.Near, i), 100, 0))
        End Function

        ' Rising/falling three methods: long candle; three short bodies of the other colour within its range, closes stepping back; a long candle of the first colour opening beyond the 4th close and closing beyond the 1st close.
        Public Shared Function CdlRiseFall3MethodsLookback() As Integer
            Return CdlLookback(5, CS.BodyShort, CS.BodyLong)
        End Function

        Public Shared Function CdlRiseFall3Methods(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlRiseFall3MethodsLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    Dim k As Integer = c.Col(i - 4)
                    If Not (c.IsLong(i - 4) AndAlso c.IsLong(i) AndAlso c.Col(i) = k) Then Return 0
                    For j As Integer = i - 3 To i - 1
                        If Not (c.IsShort(j) AndAlso c.Col(j) = -k AndAlso c.Top(j) < c.H(i - 4) AndAlso c.Bot(j) > c.L(i - 4)) OrElse (j > i - 3 AndAlso (c.C(j) - c.C(j - 1)) * k >= 0) Then Return 0
                    Next
                    Return If((c.O(i) - c.C(i - 1)) * k > 0 AndAlso (c.C(i) - c.C(i - 4)) * k > 0, k * 100, 0)
                End Function)
        End Function

        ' Separating lines: a candle, then one of the other colour opening at the same price as a belt hold; sign of the second.
        Public Shared Function CdlSeperatingLinesLookback() As Integer
            Return CdlLookback(2, CS.ShadowVeryShort, CS.BodyLong, CS.Equal)
        End Function

        Public Shared Function CdlSeperatingLines(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlSeperatingLinesLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i) = -c.Col(i - 1) AndAlso Math.Abs(c.O(i) - c.O(i - 1)) <= c.T(CS.Equal, i - 1) AndAlso c.BeltHold(i), c.Col(i) * 100, 0))
        End Function

        ' Shooting star (bearish): inverted-hammer shape gapping up from the prior body.
        Public Shared Function CdlShootingStarLookback() As Integer
            Return CdlLookback(2, CS.BodyShort, CS.ShadowLong, CS.ShadowVeryShort)
        End Function

        Public Shared Function CdlShootingStar(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlShootingStarLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Inverted(i) AndAlso c.BodyGap(i, i - 1, 1), -100, 0))
        End Function

        ' Short line: short body with short shadows; sign of its colour.
        Public Shared Function CdlShortLineLookback() As Integer
            Return CdlLookback(1, CS.BodyShort, CS.ShadowShort)
        End Function

        Public Shared Function CdlShortLine(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlShortLineLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsShort(i) AndAlso c.Up(i) < c.T(CS.ShadowShort, i) AndAlso c.Dn(i) < c.T(CS.ShadowShort, i), c.Col(i) * 100, 0))
        End Function

        ' Spinning top: short body with both shadows longer than it; sign of its colour.
        Public Shared Function CdlSpinningTopLookback() As Integer
            Return CdlLookback(1, CS.BodyShort)
        End Function

        Public Shared Function CdlSpinningTop(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlSpinningTopLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsShort(i) AndAlso c.Up(i) > c.Body(i) AndAlso c.Dn(i) > c.Body(i), c.Col(i) * 100, 0))
        End Function

        ' Stalled pattern (bearish): two long whites, the 2nd climbing on the 1st with a very short upper shadow; a short white closing higher, riding on the 2nd's shoulder.
        Public Shared Function CdlStalledPatternLookback() As Integer
            Return CdlLookback(3, CS.BodyLong, CS.BodyShort, CS.ShadowVeryShort, CS.Near)
        End Function

        Public Shared Function CdlStalledPattern(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlStalledPatternLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 2) = 1 AndAlso c.IsLong(i - 2) AndAlso c.Climbs(i - 1) AndAlso c.IsLong(i - 1) AndAlso c.Up(i - 1) < c.T(CS.ShadowVeryShort, i - 1) AndAlso c.Col(i) = 1 AndAlso c.IsShort(i) AndAlso c.C(i) > c.C(i - 1) AndAlso c.O(i) >= c.C(i - 1) - c.Body(i) - c.T(CS.Near, i - 1), -100, 0))
        End Function

        ' Stick sandwich (bullish): black; white trading above its close; black closing at the first close.
        Public Shared Function CdlStickSandwhichLookback() As Integer
            Return CdlLookback(3, CS.Equal)
        End Function

        Public Shared Function CdlStickSandwhich(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlStickSandwhichLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 2) = -1 AndAlso c.Col(i - 1) = 1 AndAlso c.Col(i) = -1 AndAlso c.L(i - 1) > c.C(i - 2) AndAlso Math.Abs(c.C(i) - c.C(i - 2)) <= c.T(CS.Equal, i - 2), 100, 0))
        End Function

        ' Takuri: doji with a very long lower shadow and no upper one.
        Public Shared Function CdlTakuriLookback() As Integer
            Return CdlLookback(1, CS.BodyDoji, CS.ShadowVeryShort, CS.ShadowVeryLong)
        End Function

        Public Shared Function CdlTakuri(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlTakuriLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsDoji(i) AndAlso c.Up(i) < c.T(CS.ShadowVeryShort, i) AndAlso c.Dn(i) > c.T(CS.ShadowVeryLong, i), 100, 0))
        End Function

        ' Tasuki gap: a candle gapping away (up: white, down: black); a candle of the other colour of like size opening in its body, closing beyond its open but leaving the gap open. Up: bullish, down: bearish.
        Public Shared Function CdlTasukiGapLookback() As Integer
            Return CdlLookback(3, CS.Near)
        End Function

        Public Shared Function CdlTasukiGap(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlTasukiGapLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    Dim k As Integer = c.Col(i - 1)
                    If Not (c.BodyGap(i - 1, i - 2, k) AndAlso c.Col(i) = -k AndAlso c.O(i) < c.Top(i - 1) AndAlso c.O(i) > c.Bot(i - 1) AndAlso (c.O(i - 1) - c.C(i)) * k > 0) Then Return 0
                    Return If(If(k = 1, c.C(i) > c.Top(i - 2), c.C(i) < c.Bot(i - 2)) AndAlso Math.Abs(c.Body(i - 1) - c.Body(i)) < c.T(CS.Near, i - 1), k * 100, 0)
                End Function)
        End Function

        ' Thrusting (bearish): long black, then a white opening below its low and closing into its body, above its close but not past its midpoint.
        Public Shared Function CdlThrustingLookback() As Integer
            Return CdlLookback(2, CS.Equal, CS.BodyLong)
        End Function

        Public Shared Function CdlThrusting(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlThrustingLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.WhiteUnderLongBlack(i) AndAlso c.C(i) > c.C(i - 1) + c.T(CS.Equal, i - 1) AndAlso c.C(i) <= c.C(i - 1) + c.Body(i - 1) * 0.5, -100, 0))
        End Function

        ' Tristar: three dojis, the middle one gapping above both others (bearish) or below both (bullish).
        Public Shared Function CdlTristarLookback() As Integer
            Return CdlLookback(3, CS.BodyDoji)
        End Function

        Public Shared Function CdlTristar(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlTristarLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.IsDoji(i - 2) AndAlso c.IsDoji(i - 1) AndAlso c.IsDoji(i), If(c.BodyGap(i - 1, i - 2, 1) AndAlso c.BodyGap(i - 1, i, 1), -100, If(c.BodyGap(i - 1, i - 2, -1) AndAlso c.BodyGap(i - 1, i, -1), 100, 0)), 0))
        End Function

        ' Unique three river (bullish): long black; black harami body with a lower low; short white opening above that low and closing under the 2nd close.
        Public Shared Function CdlUnique3RiverLookback() As Integer
            Return CdlLookback(3, CS.BodyShort, CS.BodyLong)
        End Function

        Public Shared Function CdlUnique3River(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlUnique3RiverLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 2) = -1 AndAlso c.IsLong(i - 2) AndAlso c.Col(i - 1) = -1 AndAlso c.C(i - 1) > c.C(i - 2) AndAlso c.O(i - 1) <= c.O(i - 2) AndAlso c.L(i - 1) < c.L(i - 2) AndAlso c.Col(i) = 1 AndAlso c.IsShort(i) AndAlso c.O(i) > c.L(i - 1) AndAlso c.C(i) < c.C(i - 1), 100, 0))
        End Function

        ' Upside gap two crows (bearish): long white; short black gapping up; black engulfing it and closing still above the first close.
        Public Shared Function CdlUpsideGap2CrowsLookback() As Integer
            Return CdlLookback(3, CS.BodyShort, CS.BodyLong)
        End Function

        Public Shared Function CdlUpsideGap2Crows(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlUpsideGap2CrowsLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i) If(c.Col(i - 2) = 1 AndAlso c.IsLong(i - 2) AndAlso c.Col(i - 1) = -1 AndAlso c.IsShort(i - 1) AndAlso c.BodyGap(i - 1, i - 2, 1) AndAlso c.Col(i) = -1 AndAlso c.O(i) > c.O(i - 1) AndAlso c.C(i) < c.C(i - 1) AndAlso c.C(i) > c.C(i - 2), -100, 0))
        End Function

        ' Up/down-side gap three methods: two candles of one colour with a body gap between them; one of the other colour opening in the 2nd body and closing in the 1st (up: bullish, down: bearish).
        Public Shared Function CdlXSideGap3MethodsLookback() As Integer
            Return CdlLookback(3)
        End Function

        Public Shared Function CdlXSideGap3Methods(ByVal startIdx As Integer, ByVal endIdx As Integer, ByVal inOpen As Double(), ByVal inHigh As Double(), ByVal inLow As Double(), ByVal inClose As Double(), ByRef outBegIdx As Integer, ByRef outNBElement As Integer, ByVal outInteger As Integer()) As RetCode
            Return CdlRun(startIdx, endIdx, inOpen, inHigh, inLow, inClose, CdlXSideGap3MethodsLookback(), outBegIdx, outNBElement, outInteger,
                Function(c, i)
                    Dim k As Integer = c.Col(i - 2)
                    Return If(c.Col(i - 1) = k AndAlso c.Col(i) = -k AndAlso c.BodyGap(i - 1, i - 2, k) AndAlso c.O(i) < c.Top(i - 1) AndAlso c.O(i) > c.Bot(i - 1) AndAlso c.C(i) < c.Top(i - 2) AndAlso c.C(i) > c.Bot(i - 2), k * 100, 0)
                End Function)
        End Function

#End Region

    End Class

End Namespace
