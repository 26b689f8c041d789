Imports TI = CyraDor.TechnicalIndicatorFunctions

''' <summary>
''' TechnicalIndicatorFunctions inside the loaded add-in, on ranges shaped as its helpers read them:
''' 0-based 2-D Object arrays, newest row first. Values are checked against each indicator's
''' definition worked out here, bar by bar, on the same series oldest first.
''' </summary>
Public Class IndicatorTests

    ''' <summary>
    ''' Forty bars cover every lookback used on this series, the largest being 33 for MACD and
    ''' MACDfix. The cycle tests build a longer series of their own.
    ''' </summary>
    Private Const Rows As Integer = 40

    ' O, H, L, C, V of a deterministic series, oldest first.
    Private ReadOnly O, H, L, C, V As Double()

    Public Sub New()
        Dim touched = App ' AddinModule.CurrentInstance exists once the host has loaded the add-in
        ' Series takes no random input, so every test instance works on the same bars.
        Dim bars = Series(Rows)
        O = bars(0) : H = bars(1) : L = bars(2) : C = bars(3) : V = bars(4)
    End Sub

    Private Shared Function Series(count As Integer) As Double()()
        ' Indexes 0 to 4 hold open, high, low, close and volume, matching the constructor's
        ' unpacking. Close is set first in each bar because open reads the previous close.
        Dim s = Enumerable.Range(0, 5).Select(Function(x) New Double(count - 1) {}).ToArray()
        For t = 0 To count - 1
            ' Close follows a slow sine around a rising line, plus a small sawtooth. At t = 0 it
            ' is 100; at t = 1 it is 100 + 8·sin(0.25) + 0.25 + 0.5 ≈ 102.7292.
            s(3)(t) = 100 + 8 * Math.Sin(t / 4.0) + 0.25 * t + (t Mod 3) * 0.5
            ' Open is the previous close moved by between −0.6 and +0.6. At t = 1 it is 100 − 0.3
            ' = 99.7.
            s(0)(t) = If(t = 0, 99.5, s(3)(t - 1) + ((t Mod 5) - 2) * 0.3)
            ' High is at least 0.5 above both open and close, and low at least 0.5 below both. H −
            ' L is therefore always at least 1, so divisions by a bar's range or by highest high
            ' minus lowest low never meet zero. At t = 1, H ≈ 103.4792 and L = 99.0.
            s(1)(t) = Math.Max(s(0)(t), s(3)(t)) + 0.5 + (t Mod 4) * 0.25
            s(2)(t) = Math.Min(s(0)(t), s(3)(t)) - 0.5 - (t Mod 3) * 0.2
            ' Volume cycles through 1000 to 1900 every seven bars and is never zero; at t = 1 it
            ' is 1150.
            s(4)(t) = 1000 + 150 * (t Mod 7)
        Next
        Return s
    End Function

    ' The columns as a range's values, newest row first, leaving out the newest `drop` rows.
    Private Shared Function Sheet(drop As Integer, ParamArray cols As Double()()) As Object(,)
        Dim n = cols(0).Length - drop
        Dim r(n - 1, cols.Length - 1) As Object
        For i = 0 To n - 1
            For j = 0 To cols.Length - 1
                ' Row i holds bar n − 1 − i. With 40 bars and drop 1 there are 39 rows: row 0 is
                ' bar 38 and row 38 is bar 0.
                r(i, j) = cols(j)(n - 1 - i)
            Next
        Next
        Return r
    End Function

    ' A result as its columns: a 1-D array for one column, else rows x columns.
    Private Shared Function Columns(result As Object, count As Integer) As Double()()
        Dim a As Array = result
        ' A single column must come back as a 1-D array; several columns come back as a 2-D array
        ' with exactly count columns.
        Assert.Equal(If(count = 1, 1, 2), a.Rank)
        If count > 1 Then Assert.Equal(count, a.GetLength(1))
        ' Every value passes through CDbl, so the later comparisons work on Doubles whatever type
        ' the indicator returned.
        Return Enumerable.Range(0, count).Select(Function(j) Enumerable.Range(0, a.GetLength(0)).Select(
            Function(i) CDbl(If(count = 1, a.GetValue(i), a.GetValue(i, j)))).ToArray()).ToArray()
    End Function

    ' A newest-first series of Rows - lookback values, each the definition at its bar t (oldest first).
    Private Shared Sub Exact(result As Object, lookback As Integer, definition As Func(Of Integer, Double), Optional column As Integer = 0, Optional columnCount As Integer = 1)
        Dim values = Columns(result, columnCount)(column)
        ' The length must be exactly Rows − lookback; SMA over 5 bars, for instance, gives 36
        ' values, covering bars 39 down to 4.
        Assert.Equal(Rows - lookback, values.Length)
        For k = 0 To values.Length - 1
            ' Index k is bar Rows − 1 − k, so k = 0 is the newest bar, 39. Values must agree to 6
            ' decimal places.
            Assert.Equal(definition(Rows - 1 - k), values(k), 6)
        Next
    End Sub

    ' Calls an indicator on the whole series and on the series without its newest row: each column has
    ' rows - lookback values within [low, high], and the shorter run repeats the longer one shifted by a
    ' row, so the newest value comes first.
    Private Shared Function Holds(name As String, rows As Integer, lookback As Integer, columnCount As Integer, low As Double, high As Double, indicator As Func(Of Integer, Object)) As Double()()
        Dim full = Columns(indicator(0), columnCount)
        ' indicator(1) builds its range with the newest row dropped, so its newest value is that
        ' of bar 38.
        Dim older = Columns(indicator(1), columnCount)
        For Each j In Enumerable.Range(0, columnCount)
            Assert.True(rows - lookback = full(j).Length, $"{name}: {full(j).Length} values, not {rows - lookback}")
            ' One bar less in the input must give exactly one value less in each column.
            Assert.Equal(full(j).Length - 1, older(j).Length)
            For k = 0 To full(j).Length - 1
                ' The 1e-9 slack keeps values that land exactly on a bound, such as an RSI of 100,
                ' from failing through rounding.
                Assert.True(full(j)(k) >= low - 0.000000001 AndAlso full(j)(k) <= high + 0.000000001, $"{name}({k}, {j}) = {full(j)(k)}")
                ' older(k − 1) and full(k) describe the same bar; equality shows the values run
                ' newest first and do not depend on later bars.
                If k > 0 Then Assert.True(Math.Abs(older(j)(k - 1) - full(j)(k)) < 0.000000001, $"{name}({k}, {j}) not newest first")
            Next
        Next
        Return full
    End Function

    Private Shared Function Mean(x As Double(), t As Integer, p As Integer) As Double
        ' Mean(C, 9, 10) averages bars 0 to 9; t must be at least p − 1.
        Return Enumerable.Range(t - p + 1, p).Average(Function(i) x(i))
    End Function

    Private Shared Function PopVar(x As Double(), t As Integer, p As Integer) As Double
        Dim m = Mean(x, t, p)
        ' The squares are divided by p, not p − 1, so this is the population variance that the
        ' expected deviations below use.
        Return Enumerable.Range(t - p + 1, p).Sum(Function(i) (x(i) - m) ^ 2) / p
    End Function

    ' Least-squares line over bars t-p+1..t, x = 0..p-1: slope and its value at x = 0.
    Private Shared Function Line(x As Double(), t As Integer, p As Integer) As Double()
        ' x is centred at mx, so the slope is sxy / sxx. For p = 8, mx = 3.5 and sxx = 2 × (0.25 +
        ' 2.25 + 6.25 + 12.25) = 42.
        Dim mx = (p - 1) / 2.0, my = Mean(x, t, p)
        Dim sxy = Enumerable.Range(0, p).Sum(Function(i) (i - mx) * (x(t - p + 1 + i) - my))
        Dim sxx = Enumerable.Range(0, p).Sum(Function(i) (i - mx) ^ 2)
        Return {sxy / sxx, my - sxy / sxx * mx}
    End Function

    Private Shared Function Highest(x As Double(), t As Integer, p As Integer) As Double
        Return Enumerable.Range(t - p + 1, p).Max(Function(i) x(i))
    End Function

    Private Shared Function Lowest(x As Double(), t As Integer, p As Integer) As Double
        Return Enumerable.Range(t - p + 1, p).Min(Function(i) x(i))
    End Function

    <Fact>
    Public Sub MovingAveragesFollowTheirDefinitions()
        ' Period 5 leaves a lookback of 4, so 36 values are checked against plain averages.
        Exact(TI.SMA(Sheet(0, C), 5), 4, Function(t) Mean(C, t, 5))
        ' MA1 with a last argument of 0 must equal the plain average.
        Exact(TI.MA1(Sheet(0, C), 5, 0), 4, Function(t) Mean(C, t, 5))

        ' EMA seeded with the average of the first 10 closes.
        Dim ema(Rows - 1) As Double
        ' The seed sits at bar 9, the first bar with ten closes, which is why the lookback is 9.
        ema(9) = Mean(C, 9, 10)
        ' The smoothing factor is 2 / (10 + 1) = 2/11.
        For t = 10 To Rows - 1 : ema(t) = ema(t - 1) + 2 / 11.0 * (C(t) - ema(t - 1)) : Next
        Exact(TI.EMA1(Sheet(0, C), 10), 9, Function(t) ema(t))

        ' The weights run 1 to 6 from oldest to newest and sum to 21.
        Exact(TI.WMA1(Sheet(0, C), 6), 5, Function(t) Enumerable.Range(0, 6).Sum(Function(j) (j + 1) * C(t - 5 + j)) / 21)
        Exact(TI.Midpoint1(Sheet(0, C), 7, 0), 6, Function(t) (Highest(C, t, 7) + Lowest(C, t, 7)) / 2)
        ' MidpointP1 takes the high and low columns of an OHLC range, while Midpoint1 uses closes
        ' alone.
        Exact(TI.MidpointP1(Sheet(0, O, H, L, C), 7), 6, Function(t) (Highest(H, t, 7) + Lowest(L, t, 7)) / 2)

        ' Bollinger bands: upper, middle, lower = SMA +- 2 population deviations.
        Dim bands = TI.BBANDS1(Sheet(0, C), 5, 2, 2, 0)
        ' The result has three columns: upper (0), middle (1) and lower (2).
        Exact(bands, 4, Function(t) Mean(C, t, 5) + 2 * Math.Sqrt(PopVar(C, t, 5)), 0, 3)
        Exact(bands, 4, Function(t) Mean(C, t, 5), 1, 3)
        Exact(bands, 4, Function(t) Mean(C, t, 5) - 2 * Math.Sqrt(PopVar(C, t, 5)), 2, 3)
    End Sub

    <Fact>
    Public Sub OverlaysGiveNewestFirstPricesOfTheirLength()
        ' The bounds are widened by 10 on each side, so these checks only catch values far off the
        ' prices.
        Dim lo = L.Min() - 10, hi = H.Max() + 10
        ' The lookbacks asserted for DEMA1, TEMA1 and T31 are 2, 3 and 6 times their period minus
        ' one: 8, 12 and 18.
        Holds("DEMA1", Rows, 8, 1, lo, hi, Function(d) TI.DEMA1(Sheet(d, C), 5))
        Holds("TEMA1", Rows, 12, 1, lo, hi, Function(d) TI.TEMA1(Sheet(d, C), 5))
        Holds("TRIMA1", Rows, 5, 1, lo, hi, Function(d) TI.TRIMA1(Sheet(d, C), 6))
        Holds("KAMA1", Rows, 10, 1, lo, hi, Function(d) TI.KAMA1(Sheet(d, C), 10))
        Holds("T31", Rows, 18, 1, lo, hi, Function(d) TI.T31(Sheet(d, C), 4, 0.7))
        Holds("MA1 ema", Rows, 9, 1, lo, hi, Function(d) TI.MA1(Sheet(d, C), 10, 1))
        Holds("MAMA1", Rows, 32, 2, lo, hi, Function(d) TI.MAMA1(Sheet(d, C), 0.5, 0.05))
        ' The parabolic stop must stay within the actual lowest low and highest high, not the
        ' widened bounds.
        Holds("SAR1", Rows, 1, 1, L.Min(), H.Max(), Function(d) TI.SAR1(Sheet(d, H, L), 0.02, 0.2))
        ' SAREXT gives the stop of a short position as a negative value.
        Dim sarExt = Holds("SAREXT1", Rows, 1, 1, -H.Max(), H.Max(), Function(d) TI.SAREXT1(Sheet(d, H, L), 0, 0, 0.02, 0.02, 0.2, 0.02, 0.02, 0.2))
        ' Taking the absolute value removes the short-position sign, so every stop must again lie
        ' within the price extremes.
        Assert.All(sarExt(0), Sub(x) Assert.InRange(Math.Abs(x), L.Min(), H.Max()))
        Dim bands = Holds("BBANDS1", Rows, 9, 3, lo, hi, Function(d) TI.BBANDS1(Sheet(d, C), 10, 1, 1, 1))
        ' In every bar the bands must keep their order: upper ≥ middle ≥ lower.
        Assert.All(Enumerable.Range(0, bands(0).Length), Sub(k) Assert.True(bands(0)(k) >= bands(1)(k) AndAlso bands(1)(k) >= bands(2)(k)))
    End Sub

    <Fact>
    Public Sub MomentumFollowsItsDefinitions()
        Exact(TI.Momemtum(Sheet(0, C), 10), 10, Function(t) C(t) - C(t - 10))
        ' The four ROC variants give a percent change, a fraction, a ratio and a ratio times 100,
        ' each against the close ten bars back.
        Exact(TI.RateOfChange(Sheet(0, C), 10), 10, Function(t) (C(t) / C(t - 10) - 1) * 100)
        Exact(TI.RateOfChangep(Sheet(0, C), 10), 10, Function(t) (C(t) - C(t - 10)) / C(t - 10))
        Exact(TI.RateOfChanger(Sheet(0, C), 10), 10, Function(t) C(t) / C(t - 10))
        Exact(TI.RateOfChanger100(Sheet(0, C), 10), 10, Function(t) C(t) / C(t - 10) * 100)
        ' Both averages are plain ones, and the longer period sets the lookback at 9.
        Exact(TI.AbsolutePriceOcillator(Sheet(0, C), 5, 10), 9, Function(t) Mean(C, t, 5) - Mean(C, t, 10))
        Exact(TI.PPO(Sheet(0, C), 5, 10, 0), 9, Function(t) (Mean(C, t, 5) - Mean(C, t, 10)) / Mean(C, t, 10) * 100)
        ' Williams %R runs from −100 at the lowest low to 0 at the highest high.
        Exact(TI.WillR(Sheet(0, H, L, C), 14), 13, Function(t) -100 * (Highest(H, t, 14) - C(t)) / (Highest(H, t, 14) - Lowest(L, t, 14)))
        ' Balance of power needs no earlier bar, so all 40 bars are checked.
        Exact(TI.BalanceOfPower(Sheet(0, O, H, L, C)), 0, Function(t) (C(t) - O(t)) / (H(t) - L(t)))

        ' RSI by Wilder: the first averages are plain means of 14 changes, then smoothed by 1/14.
        Dim gain(Rows - 1), loss(Rows - 1) As Double
        Dim up = 0.0, down = 0.0
        For t = 1 To Rows - 1
            Dim change = C(t) - C(t - 1)
            ' Up to bar 14, the changes are summed as fourteenths, so at bar 14 the averages are
            ' the plain means of changes 1 to 14. From then on, each new change enters with weight
            ' 1/14.
            If t <= 14 Then
                up += Math.Max(change, 0) / 14 : down += Math.Max(-change, 0) / 14
            Else
                up = (up * 13 + Math.Max(change, 0)) / 14 : down = (down * 13 + Math.Max(-change, 0)) / 14
            End If
            gain(t) = up : loss(t) = down
        Next
        ' The first RSI falls on bar 14, the first bar with 14 changes, hence the lookback of 14.
        Exact(TI.RSI(Sheet(0, C), 14), 14, Function(t) 100 * gain(t) / (gain(t) + loss(t)))
    End Sub

    <Fact>
    Public Sub OscillatorsGiveNewestFirstValuesInTheirRange()
        Dim inf = Double.PositiveInfinity
        Holds("RSI", Rows, 10, 1, 0, 100, Function(d) TI.RSI(Sheet(d, C), 10))
        Holds("TRIX", Rows, 13, 1, -inf, inf, Function(d) TI.TRIX(Sheet(d, C), 5))
        Holds("ChandeMomentumIndicator", Rows, 10, 1, -100, 100, Function(d) TI.ChandeMomentumIndicator(Sheet(d, C), 10))
        Holds("stoch", Rows, 8, 2, 0, 100, Function(d) TI.stoch(Sheet(d, H, L, C), 5, 3, 0, 3, 0))
        Holds("stochrsi", Rows, 16, 2, 0, 100, Function(d) TI.stochrsi(Sheet(d, C), 10, 5, 3, 0))
        Holds("UltimateOscillator", Rows, 14, 1, 0, 100, Function(d) TI.UltimateOscillator(Sheet(d, H, L, C), 4, 7, 14))
        Holds("CommodityChannelIndex", Rows, 9, 1, -inf, inf, Function(d) TI.CommodityChannelIndex(Sheet(d, H, L, C), 10))
        Holds("MFI", Rows, 10, 1, 0, 100, Function(d) TI.MFI(Sheet(d, H, L, C), Sheet(d, V), 10))

        ' MACD line, signal and histogram (= line - signal), for the three MACD calls.
        For Each macd In {Holds("MACD", Rows, 33, 3, -inf, inf, Function(d) TI.MACD(Sheet(d, C), 12, 26, 9)),
                          Holds("MACDext", Rows, 12, 3, -inf, inf, Function(d) TI.MACDext(Sheet(d, C), 5, 0, 10, 0, 4, 0)),
                          Holds("MACDfix", Rows, 33, 3, -inf, inf, Function(d) TI.MACDfix(Sheet(d, C), 9))}
            ' Column 0 minus column 1 must equal column 2 to 9 places in every row.
            Assert.All(Enumerable.Range(0, macd(0).Length), Sub(k) Assert.Equal(macd(0)(k) - macd(1)(k), macd(2)(k), 9))
        Next

        ' Fast stochastic: D is the 3-bar average of K, both newest first.
        Dim fast = Holds("stochfast", Rows, 6, 2, 0, 100, Function(d) TI.stochfast(Sheet(d, H, L, C), 5, 3, 0))
        ' D(k) averages K(k), K(k + 1) and K(k + 2). The last two D values would need K values
        ' beyond the result, so only length − 2 indexes are checked.
        Assert.All(Enumerable.Range(0, fast(1).Length - 2), Sub(k) Assert.Equal(fast(0).Skip(k).Take(3).Average(), fast(1)(k), 9))

        ' Aroon down and up; the oscillator is up - down.
        Dim aroon = Holds("Aaroon", Rows, 10, 2, 0, 100, Function(d) TI.Aaroon(Sheet(d, H, L), 10))
        Dim osc = Holds("AaroonOcillator", Rows, 10, 1, -100, 100, Function(d) TI.AaroonOcillator(Sheet(d, H, L), 10))
        ' Column 0 is Aroon down and column 1 is Aroon up.
        Assert.All(Enumerable.Range(0, osc(0).Length), Sub(k) Assert.Equal(aroon(1)(k) - aroon(0)(k), osc(0)(k), 9))
    End Sub

    <Fact>
    Public Sub DirectionalMovementGivesNewestFirstValuesInItsRange()
        Dim inf = Double.PositiveInfinity
        Holds("PLUS_DM", Rows, 7, 1, 0, inf, Function(d) TI.PLUS_DM(Sheet(d, H, L), 7))
        Holds("MINUS_DM", Rows, 7, 1, 0, inf, Function(d) TI.MINUS_DM(Sheet(d, H, L), 7))
        Holds("PLUS_DI", Rows, 7, 1, 0, 100, Function(d) TI.PLUS_DI(Sheet(d, H, L, C), 7))
        Holds("MINUS_DI", Rows, 7, 1, 0, 100, Function(d) TI.MINUS_DI(Sheet(d, H, L, C), 7))
        Holds("DirectionalMovementIndex", Rows, 7, 1, 0, 100, Function(d) TI.DirectionalMovementIndex(Sheet(d, H, L, C), 7))
        ' The asserted lookbacks for period 7 are 13 (2 × 7 − 1) for ADX and 19 (13 + 6) for ADXR.
        Holds("AverageDirectionalMovement", Rows, 13, 1, 0, 100, Function(d) TI.AverageDirectionalMovement(Sheet(d, H, L, C), 7))
        Holds("AverageDirectionalMovementRating", Rows, 19, 1, 0, 100, Function(d) TI.AverageDirectionalMovementRating(Sheet(d, H, L, C), 7))
    End Sub

    <Fact>
    Public Sub VolumeVolatilityAndPricesFollowTheirDefinitions()
        Dim obv(Rows - 1), ad(Rows - 1) As Double
        For t = 0 To Rows - 1
            ' The first bar starts at its own volume. Each later bar adds its volume on a higher
            ' close, subtracts it on a lower one and adds nothing on an equal one.
            obv(t) = If(t = 0, V(0), obv(t - 1) + Math.Sign(C(t) - C(t - 1)) * V(t))
            ' The close's place within the bar's range, from −1 at the low to +1 at the high,
            ' scales that bar's volume. The line accumulates these products from zero.
            ad(t) = If(t = 0, 0, ad(t - 1)) + ((C(t) - L(t)) - (H(t) - C(t))) / (H(t) - L(t)) * V(t)
        Next
        Exact(TI.OnBalanceVolume(Sheet(0, C), Sheet(0, V)), 0, Function(t) obv(t))
        Exact(TI.ChaikinADLine(Sheet(0, O, H, L, C), Sheet(0, V)), 0, Function(t) ad(t))
        Holds("ChaikinADOscillator", Rows, 9, 1, Double.NegativeInfinity, Double.PositiveInfinity,
              Function(d) TI.ChaikinADOscillator(Sheet(d, O, H, L, C), Sheet(d, V), 3, 10))

        ' True range needs the previous close, hence the lookback of 1 and the range taken over
        ' bars 1 to 39.
        Dim range As Func(Of Integer, Double) = Function(t) {H(t) - L(t), Math.Abs(H(t) - C(t - 1)), Math.Abs(L(t) - C(t - 1))}.Max()
        Exact(TI.TRANGE(Sheet(0, H, L, C)), 1, range)
        ' An average of true ranges cannot exceed the largest one, which gives ATR its upper
        ' bound.
        Dim atr = Holds("ATR", Rows, 10, 1, 0, Enumerable.Range(1, Rows - 1).Max(range), Function(d) TI.ATR(Sheet(d, H, L, C), 10))(0)
        ' atr is newest first, so bar t sits at index Rows − 1 − t; bar 39, for instance, is index
        ' 0.
        Exact(TI.NATR(Sheet(0, H, L, C), 10), 10, Function(t) atr(Rows - 1 - t) / C(t) * 100)

        Exact(TI.AvgPrice(Sheet(0, O, H, L, C)), 0, Function(t) (O(t) + H(t) + L(t) + C(t)) / 4)
        Exact(TI.TypicalPrice(Sheet(0, H, L, C)), 0, Function(t) (H(t) + L(t) + C(t)) / 3)
        Exact(TI.MedianPrice(Sheet(0, H, L)), 0, Function(t) (H(t) + L(t)) / 2)
        Exact(TI.WeightedPrice(Sheet(0, H, L, C)), 0, Function(t) (H(t) + L(t) + 2 * C(t)) / 4)
    End Sub

    <Fact>
    Public Sub StatisticsFollowTheirDefinitions()
        ' The second argument scales the deviation: 2 gives twice the population standard
        ' deviation, and 1 gives the plain variance.
        Exact(TI.StandardDeviation(Sheet(0, C), 5, 2), 4, Function(t) 2 * Math.Sqrt(PopVar(C, t, 5)))
        Exact(TI.Variance(Sheet(0, C), 5, 1), 4, Function(t) PopVar(C, t, 5))
        ' x runs 0 to 7 from oldest to newest, so x = 7 is the newest bar's point on the line and
        ' x = 8 in the forecast is one bar ahead.
        Exact(TI.LinerRegression(Sheet(0, C), 8), 7, Function(t) Line(C, t, 8)(1) + Line(C, t, 8)(0) * 7)
        Exact(TI.LinerRegressionSlope(Sheet(0, C), 8), 7, Function(t) Line(C, t, 8)(0))
        Exact(TI.LinerRegressionIntercept(Sheet(0, C), 8), 7, Function(t) Line(C, t, 8)(1))
        Exact(TI.LinerRegressionAngle(Sheet(0, C), 8), 7, Function(t) Math.Atan(Line(C, t, 8)(0)) * 180 / Math.PI)
        Exact(TI.TimeSeriesForecast(Sheet(0, C), 8), 7, Function(t) Line(C, t, 8)(1) + Line(C, t, 8)(0) * 8)

        ' Pearson correlation of close and volume over 10 bars.
        Exact(TI.Corel(Sheet(0, C), Sheet(0, V), 10), 9,
              Function(t)
                  Dim mc = Mean(C, t, 10), mv = Mean(V, t, 10)
                  Dim s = Enumerable.Range(t - 9, 10)
                  ' Covariance sum over the root of the product of both squared-deviation sums,
                  ' over bars t − 9 to t.
                  Return s.Sum(Function(i) (C(i) - mc) * (V(i) - mv)) / Math.Sqrt(s.Sum(Function(i) (C(i) - mc) ^ 2) * s.Sum(Function(i) (V(i) - mv) ^ 2))
              End Function)

        ' Beta of the close against the open as benchmark: population covariance of the Rows - 1 returns
        ' over the benchmark returns' population variance.
        Dim r = Enumerable.Range(1, Rows - 1).Select(Function(t) C(t) / C(t - 1) - 1).ToArray()
        Dim b = Enumerable.Range(1, Rows - 1).Select(Function(t) O(t) / O(t - 1) - 1).ToArray()
        Dim cov = Enumerable.Range(0, r.Length).Sum(Function(i) (r(i) - r.Average()) * (b(i) - b.Average())) / r.Length
        Dim beta = cov / (b.Sum(Function(x) (x - b.Average()) ^ 2) / b.Length)
        ' The expected beta uses all 39 returns even though the call passes a period of 10, and it
        ' must match to 9 places.
        Assert.Equal(beta, CDbl(TI.Beta(Sheet(0, C), Sheet(0, O), 10)), 9)
    End Sub

    <Fact>
    Public Sub CyclesGiveNewestFirstValuesInTheirRange()
        ' The cycle indicators need lookbacks up to 63, more than 40 bars allow, so a 100-bar
        ' series of the same shape is used.
        Dim s = Series(100)
        Dim inf = Double.PositiveInfinity
        Holds("DCPeriod", 100, 32, 1, 6, 50, Function(d) TI.DCPeriod(Sheet(d, s(3))))
        Holds("DCPhase", 100, 63, 1, -45, 315, Function(d) TI.DCPhase(Sheet(d, s(3))))
        Holds("DCPhasor", 100, 32, 1, -inf, inf, Function(d) TI.DCPhasor(Sheet(d, s(3))))
        ' DCSine gives two columns, and both must stay within −1 to 1.
        Holds("DCSine", 100, 63, 2, -1, 1, Function(d) TI.DCSine(Sheet(d, s(3))))
        Holds("HTTrendLine", 100, 63, 1, s(2).Min(), s(1).Max(), Function(d) TI.HTTrendLine(Sheet(d, s(3))))
        Dim mode = Holds("HTTrendMode", 100, 63, 1, 0, 1, Function(d) TI.HTTrendMode(Sheet(d, s(3))))
        ' Staying within 0 to 1 is not enough: each trend-mode value must be exactly 0 or exactly
        ' 1.
        Assert.All(mode(0), Sub(x) Assert.True(x = 0 OrElse x = 1))
    End Sub

    <Fact>
    Public Sub SeriesInputsNeedFifteenValuesInOneOrFourColumns()
        ' Dropping Rows − 14 rows leaves 14, one short of the fifteen needed, so the call must
        ' throw this message.
        Dim few = Assert.ThrowsAny(Of Exception)(Function() TI.Momemtum(Sheet(Rows - 14, C), 5))
        Assert.Equal("Selected data is very less, more appropriate data needed.", few.Message)
        ' Two columns match neither accepted shape.
        Dim two = Assert.ThrowsAny(Of Exception)(Function() TI.Momemtum(Sheet(0, C, V), 5))
        Assert.Equal("Incorrect inputs. Try again.", two.Message)
        ' Four columns pass; the series is column 0.
        Exact(TI.Momemtum(Sheet(0, C, O, H, L), 5), 5, Function(t) C(t) - C(t - 5))
    End Sub

    <Fact>
    Public Sub DefaultValuesSettingOverridesTheCallersPeriods()
        ' The settings object is reached through reflection, and this switch is set on it
        ' directly.
        Dim settings = CType(GetType(CyraDor.AddinModule).Assembly.GetType("CyraDor.My.MySettings").GetProperty("Default").GetValue(Nothing), System.Configuration.ApplicationSettingsBase)
        settings("UseDefaultValuesforTech") = True
        Try
            ' With the switch on, the periods passed (3 and 5) are replaced by 14, so both results
            ' have lookback 13.
            Exact(TI.SMA(Sheet(0, C), 3), 13, Function(t) Mean(C, t, 14))
            Exact(TI.WillR(Sheet(0, H, L, C), 5), 13, Function(t) -100 * (Highest(H, t, 14) - C(t)) / (Highest(H, t, 14) - Lowest(L, t, 14)))
        Finally
            ' The switch is turned off even when an assertion fails, and the final line checks
            ' that period 3 is honoured again.
            settings("UseDefaultValuesforTech") = False
        End Try
        Exact(TI.SMA(Sheet(0, C), 3), 2, Function(t) Mean(C, t, 3))
    End Sub

    ' Both results as the same Double series.
    Private Shared Sub Same(expected As Object, actual As Object)
        ' Both results are cast to Double arrays and compared element by element.
        Assert.Equal(CType(expected, Double()), CType(actual, Double()))
    End Sub

    <Fact>
    Public Sub RangeValuesFromASheetGiveWhatTheirArraysGive()
        ' Excel gives a range's values as a 1-based array.
        Dim book = App.Workbooks.Add()
        Try
            Dim cells = Function(address As String, values As Object(,))
                            Dim range = book.Sheets(1).Range(address)
                            range.Value = values
                            ' Reading the range back gives Excel's 1-based array, unlike Sheet's
                            ' 0-based one.
                            Return range.Value
                        End Function
            Dim ohlc = cells("A1:D40", Sheet(0, O, H, L, C)), close = cells("F1:F40", Sheet(0, C)), volume = cells("H1:H40", Sheet(0, V))
            ' This bound check proves the arrays handed to the indicators really are 1-based.
            Assert.Equal(1, CType(close, Array).GetLowerBound(0))
            Same(TI.AvgPrice(Sheet(0, O, H, L, C)), TI.AvgPrice(ohlc))
            Same(TI.Momemtum(Sheet(0, C), 5), TI.Momemtum(close, 5))
            Same(TI.Momemtum(Sheet(0, O, H, L, C), 5), TI.Momemtum(ohlc, 5))
            Same(TI.EMA1(Sheet(0, C), 10), TI.EMA1(close, 10))
            Same(TI.RSI(Sheet(0, C), 14), TI.RSI(close, 14))
            Same(TI.DCPeriod(Sheet(0, C)), TI.DCPeriod(close))
            Same(TI.OnBalanceVolume(Sheet(0, C), Sheet(0, V)), TI.OnBalanceVolume(close, volume))
            ' The benchmark is written to its own range so that both Beta inputs come from the
            ' sheet.
            Assert.Equal(CDbl(TI.Beta(Sheet(0, C), Sheet(0, O), 10)), CDbl(TI.Beta(close, cells("J1:J40", Sheet(0, O)), 10)))
        Finally
            book.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AVolumeRangeReachingFurtherBackKeepsEachBarsVolume()
        ' Prices of the newest Rows - 5 bars beside volumes of all Rows bars, newest first.
        Dim recent = Function(x As Double()) x.Skip(5).ToArray()
        Dim hlc = Sheet(0, recent(H), recent(L), recent(C)), ohlc = Sheet(0, recent(O), recent(H), recent(L), recent(C))
        Dim closes = Sheet(0, recent(C)), volumes = Sheet(0, recent(V)), longer = Sheet(0, V)
        ' Matching results show that each indicator pairs volume with price from the newest row
        ' down and ignores the extra older volume rows.
        Same(TI.MFI(hlc, volumes, 10), TI.MFI(hlc, longer, 10))
        Same(TI.ChaikinADOscillator(ohlc, volumes, 3, 10), TI.ChaikinADOscillator(ohlc, longer, 3, 10))
        Same(TI.ChaikinADLine(ohlc, volumes), TI.ChaikinADLine(ohlc, longer))
        Same(TI.OnBalanceVolume(closes, volumes), TI.OnBalanceVolume(closes, longer))
        Same(TI.Corel(closes, volumes, 10), TI.Corel(closes, longer, 10))
    End Sub

End Class
