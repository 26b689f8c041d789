Imports TicTacTec.TA.Library

''' <summary>
''' The 61 candlestick functions of TechnicalIndicatorFunctions, called as a caller does with the add-in loaded: an OHLC
''' array (0-based Object(rows - 1, 3), columns O H L C) newest first in, 0/+-100 per bar newest first out, rows - Lookback long.
''' Each case puts the pattern's bars after a 12-bar plain trend: the result is the pattern's value on the newest bar, 0 elsewhere.
''' </summary>
Public Class CandlestickTests

    ' Public function:Core.Cdl name[:default penetration]
    Private Shared ReadOnly Map As Dictionary(Of String, String()) = (
        "TwoCrows:2Crows ThreeBlackCrows:3BlackCrows ThreeInsideUpDown:3Inside ThreeLineStrike:3LineStrike ThreeOutsideUpDown:3Outside " &
        "ThreeStarsInTheSouth:3StarsInSouth ThreeAdvancingWhiteSoldiers:3WhiteSoldiers AbondonedBaby:AbandonedBaby:0.3 AdvancedBlock:AdvanceBlock " &
        "BetHold:BeltHold Breakaway:Breakaway ClosingMarubozu:ClosingMarubozu ConcealingBabySwallow:ConcealBabysWall CounterAttack:CounterAttack " &
        "DarkCloudColor:DarkCloudCover:0.5 Doji:Doji DojiStar:DojiStar DragonFlyDoji:DragonflyDoji EngulfingPattern:Engulfing " &
        "EveningDojiStar:EveningDojiStar:0.3 EveningStar:EveningStar:0.3 UpSideLine:GapSideSideWhite GraveStoneDoji:GravestoneDoji Hammer:Hammer " &
        "HangingMan:HangingMan HaramiPattern:Harami HaramiCross:HaramiCross HighWave:HignWave Hikake:Hikkake HikakeMod:HikkakeMod " &
        "HomingPigieon:HomingPigeon IdenticalThreeCrows:Identical3Crows InNeckPattern:InNeck InvertedHammer:InvertedHammer Kicking:Kicking " &
        "KickingByLength:KickingByLength LadderBottom:LadderBottom LongLeggedDoji:LongLeggedDoji LongLineCandle:LongLine Marubozu:Marubozu " &
        "MatHold:MatHold:0.5 MatchingLow:MatchingLow MorningDojiStar:MorningDojiStar:0.3 MorningStar:MorningStar:0.3 OnNeckPattern:OnNeck " &
        "Piercing:Piercing Rickshaw:RickshawMan risefall3:RiseFall3Methods SeparatingLines:SeperatingLines ShootingStar:ShootingStar " &
        "ShortLineCandle:ShortLine SpinningTop:SpinningTop StalledPattern:StalledPattern StickSandwitch:StickSandwhich Takuri:Takuri " &
        "TasukiGap:TasukiGap Thursting:Thrusting Tristar:Tristar Unique3River:Unique3River UpsideGap2Crows:UpsideGap2Crows UpsideDownGap:XSideGap3Methods"
        ).Split(" "c).ToDictionary(Function(s) s.Split(":"c)(0), Function(s) s.Split(":"c))

    ' A case: "function[ penetration]|trend before it (U up, D down)|value[@bars back from the newest] ...|bars, oldest first: o h l c; ...".
    Private Shared Function Cases(ParamArray c As String()) As Object()()
        ' Each case string splits on | into the four strings the theories take (pattern, trend,
        ' expected, bars), in that order; a case with more or fewer fields would no longer fit the
        ' test methods' parameters.
        Return c.Select(Function(s) CType(s.Split("|"c), Object())).ToArray()
    End Function

    ''' <summary>
    ''' Each bar follows a 12-bar PlainTrend. An up trend ends with the bar 111 112.5 110.5 112 and
    ''' a down trend with 101 101.5 99.5 100, so the case prices sit next to 112 or 100; for
    ''' example, BetHold D opens at 99.5, just under the last close of 100.
    ''' </summary>
    Public Shared ReadOnly OneCandle As Object()() = Cases(
        "BetHold|D|100|99.5 102.8 99.5 102.5", "BetHold|U|-100|112.5 112.5 109.3 109.5",
        "ClosingMarubozu|U|100|112 115 111.5 115", "ClosingMarubozu|D|-100|100 100.5 97 97",
        "Doji|U|100|112 113 111 112.05",
        "DragonFlyDoji|D|100|100 100 98 100",
        "GraveStoneDoji|U|100|112 114 112 112",
        "Hammer|D|100|99.3 99.65 98 99.6",
        "HangingMan|U|-100|112.7 113.05 111.5 113",
        "HighWave|U|100|112 113.5 110.8 112.3",
        "InvertedHammer|D|100|99.5 101 99.45 99.8",
        "LongLeggedDoji|U|100|112 113.5 110.5 112",
        "LongLineCandle|U|100|112 115.2 111.8 115", "LongLineCandle|D|-100|100 100.2 96.8 97",
        "Marubozu|D|-100|100 100 97 97", "Marubozu|U|100|112 115 112 115",
        "Rickshaw|U|100|112 113.5 110.5 112",
        "ShootingStar|U|-100|112.5 113.8 112.15 112.2",
        "ShortLineCandle|U|100|112 112.5 111.9 112.4", "ShortLineCandle|D|-100|100 100.1 99.5 99.6",
        "SpinningTop|D|-100|100 100.6 99.1 99.7", "SpinningTop|U|100|112 112.9 111.4 112.3",
        "Takuri|D|100|100 100.05 97 100.02")

    ''' <summary>
    ''' Bars are listed oldest first and the expected value falls on the second bar, which Run turns
    ''' into row 0 of the newest-first range, so no @ offset is needed.
    ''' </summary>
    Public Shared ReadOnly TwoCandle As Object()() = Cases(
        "CounterAttack|D|100|100 100.1 96.9 97; 94 97.1 93.9 97.05", "CounterAttack|U|-100|112 115.1 111.9 115; 118 118.1 114.9 114.95",
        "DarkCloudColor 0.5|U|-100|112 115.2 111.9 115; 115.5 115.6 112.9 113",
        "DojiStar|U|-100|112 115.2 111.9 115; 115.5 116 115.1 115.55", "DojiStar|D|100|100 100.1 96.8 97; 96.5 96.9 96 96.45",
        "EngulfingPattern|U|-100|112 113.2 111.8 113; 113.5 113.6 111.4 111.5", "EngulfingPattern|D|100|100 100.2 98.8 99; 98.5 100.6 98.4 100.5",
        "HaramiPattern|D|100|100 100.1 96.9 97; 97.8 98.4 97.6 98.2", "HaramiPattern|U|-100|112 115.2 111.9 115; 114 114.4 113.4 113.6",
        "HaramiCross|U|-100|112 115.2 111.9 115; 113.5 114 113 113.5", "HaramiCross|D|100|100 100.1 96.9 97; 98.5 99 98 98.5",
        "HomingPigieon|D|100|100 100.1 96.9 97; 98.3 98.5 97.6 97.8",
        "InNeckPattern|D|-100|100 100.1 96.8 97; 96 97.1 95.9 97.05",
        "Kicking|D|100|100 100 97 97; 100.5 103.5 100.5 103.5", "Kicking|U|-100|112 114 112 114; 111.5 111.5 108.5 108.5",
        "KickingByLength|U|-100|112 114 112 114; 111.5 111.5 108.5 108.5", "KickingByLength|D|-100|100 100 97 97; 100.5 102.5 100.5 102.5",
        "MatchingLow|D|100|100 100.2 97.8 98; 99 99.2 97.9 98.05",
        "OnNeckPattern|D|-100|100 100.1 96.8 97; 96 96.9 95.9 96.85",
        "Piercing|D|100|100 100.1 96.8 97; 96.5 99.1 96.4 99",
        "SeparatingLines|U|100|113 113.2 111.8 112; 113 116.2 113 116", "SeparatingLines|D|-100|99 100.2 98.8 100; 99 99 96 96.2",
        "Thursting|D|-100|100 100.1 96.8 97; 96.3 98.3 96.2 98.2")

    ''' <summary>
    ''' A name followed by a number, as in AbondonedBaby 0.3, passes that penetration to the public
    ''' function; PenetrationIsHonoured reruns these same rows with a stricter one.
    ''' </summary>
    Public Shared ReadOnly ThreeCandle As Object()() = Cases(
        "TwoCrows|U|-100|112 115.2 111.9 115; 116.5 116.7 115.3 115.5; 116 116.2 113.3 113.5",
        "ThreeBlackCrows|U|-100|112 112.3 110 110; 111 111.2 109 109; 110 110.2 108 108",
        "ThreeInsideUpDown|U|-100|112 115.2 111.8 115; 114.5 114.7 113.8 114; 114 114.1 111.3 111.5",
        "ThreeInsideUpDown|D|100|100 100.2 96.8 97; 97.5 98.2 97.3 98; 98 100.7 97.9 100.5",
        "ThreeOutsideUpDown|D|100|100 100.2 98.8 99; 98.5 100.6 98.4 100.5; 100.5 101.6 100.4 101.5",
        "ThreeOutsideUpDown|U|-100|112 113.2 111.8 113; 113.5 113.6 111.4 111.5; 111.5 111.6 110.4 110.5",
        "ThreeStarsInTheSouth|D|100|100 100.1 93.5 97; 98.5 98.6 95 96; 96.5 96.5 96 96",
        "ThreeAdvancingWhiteSoldiers|D|100|100 102.1 99.8 102; 101.5 103.6 101.3 103.5; 103 105.1 102.8 105",
        "AbondonedBaby 0.3|U|-100|112 115.2 111.9 115; 116 116.3 115.7 116; 115.4 115.5 112.3 112.5",
        "AbondonedBaby 0.3|D|100|100 100.1 96.8 97; 96 96.3 95.7 96; 96.5 99.2 96.4 99",
        "AdvancedBlock|U|-100|112 115.2 111.9 115; 114 116.8 113.9 116; 115.5 117.5 115.4 116.5",
        "EveningDojiStar 0.3|U|-100|112 115.2 111.9 115; 115.6 116 115.3 115.6; 115.2 115.3 112.8 113",
        "EveningStar 0.3|U|-100|112 115.2 111.9 115; 115.5 116.1 115.4 115.9; 115.2 115.3 112.8 113",
        "MorningDojiStar 0.3|D|100|100 100.1 96.8 97; 96.4 96.7 96 96.4; 96.8 99.2 96.7 99",
        "MorningStar 0.3|D|100|100 100.1 96.8 97; 96.5 96.7 96 96.2; 96.8 99.2 96.7 99",
        "UpSideLine|U|100|112 113.2 111.9 113; 113.6 114.7 113.5 114.6; 113.65 114.8 113.6 114.7",
        "UpSideLine|D|-100|100 100.2 98.8 99; 97 98.1 96.9 98; 97.05 98.2 97 98.1",
        "IdenticalThreeCrows|U|-100|112.3 112.5 110.5 110.5; 110.5 110.6 108.7 108.7; 108.7 108.8 106.9 106.9",
        "StalledPattern|U|-100|112 115.3 111.9 115; 114.5 117.55 114.4 117.5; 117.4 117.9 117.3 117.7",
        "StickSandwitch|D|100|100 100.2 97.8 98; 98.5 100.2 98.3 100; 100.5 100.6 97.9 98.02",
        "TasukiGap|U|100|112 113.2 111.8 113; 113.5 114.7 113.4 114.5; 114.2 114.3 113.2 113.3",
        "TasukiGap|D|-100|100 100.2 98.8 99; 98.5 98.6 97.3 97.5; 97.8 98.8 97.7 98.7",
        "Tristar|U|-100|112 112.5 111.5 112; 113 113.5 112.5 113; 112.2 112.7 111.7 112.2",
        "Tristar|D|100|100 100.5 99.5 100; 99 99.5 98.5 99; 99.8 100.3 99.3 99.8",
        "Unique3River|D|100|100 100.1 96.8 97; 99 99.1 96 97.5; 96.5 97.1 96.4 97",
        "UpsideGap2Crows|U|-100|112 115.2 111.9 115; 116 116.1 115.5 115.6; 116.3 116.4 115.2 115.3",
        "UpsideDownGap|U|100|112 113.2 111.8 113; 113.6 114.7 113.5 114.6; 114 114.1 112.4 112.5",
        "UpsideDownGap|D|-100|100 100.2 98.8 99; 98.4 98.5 97.3 97.4; 98 99.6 97.9 99.5")

    ' Hikkake: the setup bar (inside bar, then a bar breaking it) gives +-100, the bar confirming it +-200.
    Public Shared ReadOnly MoreCandles As Object()() = Cases(
        "ThreeLineStrike|U|100|112 113.6 111.9 113.5; 113 114.6 112.9 114.5; 114 115.6 113.9 115.5; 116 116.1 111.4 111.5",
        "ThreeLineStrike|D|-100|100 100.1 98.4 98.5; 99 99.1 97.4 97.5; 98 98.1 96.4 96.5; 96 100.6 95.9 100.5",
        "Breakaway|D|100|100 100.1 96.9 97; 96.5 96.7 95.3 95.5; 95.3 95.6 94.5 94.8; 94.6 94.9 93.6 93.8; 93.9 96.9 93.8 96.8",
        "Breakaway|U|-100|112 115.1 111.9 115; 115.5 116.7 115.3 116.5; 116.7 117.5 116.4 117.2; 117.4 118.4 117.1 118.2; 118.1 118.2 115.1 115.2",
        "ConcealingBabySwallow|D|100|100 100 98 98; 98 98 96 96; 95.5 96.5 94.9 95; 96.7 96.8 94.4 94.5",
        "Hikake|U|100@2 200|112 114 111 113; 112.2 113.5 111.5 113; 112.5 113 110.8 111.2; 111.3 112.5 111 112; 112 114.2 110.9 114",
        "Hikake|D|-100@2 -200|100 101 98 99; 99.5 100.5 98.5 99.2; 99.5 100.8 98.8 100.5; 100.4 100.6 99.5 99.8; 99.6 100.7 98 98.2",
        "HikakeMod|U|100@2 200|112 114 110.5 113; 113.2 113.6 111 111.2; 112.5 113 111.5 112; 112.4 112.6 111.2 111.5; 111.6 112.8 111.4 112.5; 112.5 113.7 112.3 113.5",
        "LadderBottom|D|100|100 100.2 98.3 98.5; 99 99.2 97.3 97.5; 98 98.2 96.3 96.5; 96.8 97.8 95.8 96; 97 98.6 96.9 98.5",
        "MatHold 0.5|U|100|112 116.2 111.9 116; 116.8 117 116.4 116.5; 116.6 116.7 116.1 116.2; 116.3 116.4 115.8 115.9; 116 118.2 115.9 118",
        "risefall3|U|100|112 115.2 111.9 115; 114.8 114.9 114.3 114.4; 114.4 114.5 113.9 114; 114 114.1 113.5 113.6; 113.8 116.6 113.7 116.5",
        "risefall3|D|-100|100 100.1 96.8 97; 97.2 97.7 97.1 97.6; 97.6 98.1 97.5 98; 98 98.5 97.9 98.4; 98.2 98.3 95.4 95.5")

    ''' <summary>
    ''' There are two rows per public name in Map, one per trend direction, for
    ''' NoPatternOnAPlainTrend.
    ''' </summary>
    Public Shared ReadOnly Plain As Object()() = Map.Keys.SelectMany(Function(f) {New Object() {f, "U"}, New Object() {f, "D"}}).ToArray()

    ' A plain trend, oldest first: up, bar k = 100+k, +1.5, -0.5, +1; down, from 100+n, bar k = o, +0.5, -1.5, -1.
    Private Shared Function PlainTrend(dir As String, n As Integer) As List(Of Double())
        ' Up: bar 0 is 100 101.5 99.5 101 and each bar after it is 1 higher. Down with n = 12: bar
        ' 0 is 112 112.5 110.5 111 and the last is 101 101.5 99.5 100. Every bar has the same
        ' shape, so none stands out as a pattern.
        Dim up = dir = "U"
        Return Enumerable.Range(0, n).Select(Function(k) If(up, New Double() {100 + k, 101.5 + k, 99.5 + k, 101 + k},
                                                            New Double() {100 + n - k, 100.5 + n - k, 98.5 + n - k, 99 + n - k})).ToList()
    End Function

    Private Shared Function HasPenetration(f As String) As Boolean
        ' Only Map entries for functions that take a penetration have a third element, and that
        ' decides whether both the public function and the Core lookback get one.
        Return Map(f).Length > 2
    End Function

    Private Shared Function Lookback(f As String, pen As Double) As Integer
        ' This finds Core's Cdl…Lookback by the Core name in Map and passes the penetration only
        ' when the function takes one; the boxed result is converted to Integer on return.
        Return GetType(Core).GetMethod("Cdl" & Map(f)(1) & "Lookback").Invoke(Nothing, If(HasPenetration(f), {CObj(pen)}, {}))
    End Function

    ' Calls the public function on the bars (given oldest first) as an OHLC range newest first; checks the length.
    Private Shared Function Run(f As String, pen As Double, bars As List(Of Double())) As Integer()
        Dim app = Host.App ' the add-in loaded: AddinModule.CurrentInstance is set
        Dim n = bars.Count
        ' Row i holds bar n - 1 - i, so the range is newest first: with 13 bars, row 0 is the
        ' case's last bar and row 12 the first trend bar, while columns keep O H L C order.
        Dim data(n - 1, 3) As Object
        For i = 0 To n - 1
            For j = 0 To 3
                data(i, j) = bars(n - 1 - i)(j)
            Next
        Next
        Dim fn = GetType(CyraDor.TechnicalIndicatorFunctions).GetMethod(f)
        Dim got = CType(fn.Invoke(Nothing, If(HasPenetration(f), {data, CObj(pen)}, {data})), Integer())
        ' There must be one output per bar that has enough history; for example, 13 rows and a
        ' lookback of 2 must give 11 values.
        Assert.Equal(n - Lookback(f, pen), got.Length)
        Return got
    End Function

    ' Runs a case: the pattern after a 12-bar trend gives the expected values (newest first), 0 everywhere else.
    Private Shared Sub Check(pattern As String, trend As String, expected As String, bars As String, Optional pen As Double = -1)
        ' The pattern text may carry a penetration after a space. An explicit pen of 0 or more, as
        ' PenetrationIsHonoured passes, overrides it; the default of -1 means take it from the
        ' text, or else use 0.
        Dim p = pattern.Split(" "c), f = p(0)
        If pen < 0 Then pen = If(p.Length > 1, Val(p(1)), 0)
        Dim rows = PlainTrend(trend, 12)
        ' Each case bar is four space-separated numbers read with Val, which takes a period as the
        ' decimal point whatever the culture.
        rows.AddRange(bars.Split(";"c).Select(Function(b) b.Trim().Split(" "c).Select(Function(v) Val(v)).ToArray()))
        Dim got = Run(f, pen, rows)
        ' want starts all zero and as long as the output. Each expected token v@k sets position k
        ' (bars back from the newest, 0 if absent) to v, so "100@2 200" gives want(2) = 100 and
        ' want(0) = 200, and an empty expected string leaves all zeros.
        Dim want(got.Length - 1) As Integer
        For Each e In expected.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim at = e.Split("@"c)
            want(If(at.Length > 1, CInt(at(1)), 0)) = CInt(at(0))
        Next
        ' Comparing whole arrays also fails if the function reports a pattern on any trend bar.
        Assert.Equal(want, got)
    End Sub

    ''' <summary>
    ''' The four theories differ only in the array their rows come from.
    ''' </summary>
    <Theory, MemberData(NameOf(OneCandle))>
    Public Sub OneCandlePatterns(pattern As String, trend As String, expected As String, bars As String)
        Check(pattern, trend, expected, bars)
    End Sub

    <Theory, MemberData(NameOf(TwoCandle))>
    Public Sub TwoCandlePatterns(pattern As String, trend As String, expected As String, bars As String)
        Check(pattern, trend, expected, bars)
    End Sub

    <Theory, MemberData(NameOf(ThreeCandle))>
    Public Sub ThreeCandlePatterns(pattern As String, trend As String, expected As String, bars As String)
        Check(pattern, trend, expected, bars)
    End Sub

    <Theory, MemberData(NameOf(MoreCandles))>
    Public Sub MoreCandlePatterns(pattern As String, trend As String, expected As String, bars As String)
        Check(pattern, trend, expected, bars)
    End Sub

    ' The same series that shows the pattern at its case's penetration shows nothing at a stricter one.
    <Theory>
    <InlineData("AbondonedBaby", 0.9), InlineData("DarkCloudColor", 0.8), InlineData("EveningStar", 0.8), InlineData("EveningDojiStar", 0.8)>
    <InlineData("MorningStar", 0.8), InlineData("MorningDojiStar", 0.8), InlineData("MatHold", 0.01)>
    Public Sub PenetrationIsHonoured(f As String, stricter As Double)
        ' Only cases with a penetration in their pattern text match, because the name must be
        ' followed by a space; OneCandle has none, so it is not searched.
        Dim found = TwoCandle.Concat(ThreeCandle).Concat(MoreCandles).Where(Function(c) CStr(c(0)).StartsWith(f & " ")).ToList()
        ' This keeps a name that matches no case from passing without checking anything.
        Assert.NotEmpty(found)
        For Each c In found
            ' The case must still give its expected value at its own penetration, and the same
            ' bars must give all zeros at the stricter value. For MatHold the stricter value is
            ' the smaller one (0.01 against 0.5); for the others it is the larger.
            Check(c(0), c(1), c(2), c(3))
            Check(c(0), c(1), "", c(3), stricter)
        Next
    End Sub

    ' Nothing on a plain trend; the Core call itself starts its output at the Lookback and gives rows - Lookback values.
    <Theory, MemberData(NameOf(Plain))>
    Public Sub NoPatternOnAPlainTrend(f As String, trend As String)
        ' Uses 25 trend bars at the function's default penetration from Map, or 0 if it takes
        ' none.
        Dim rows = PlainTrend(trend, 25), pen = If(HasPenetration(f), Val(Map(f)(2)), 0)
        Dim got = Run(f, pen, rows), lb = Lookback(f, pen)
        Assert.All(got, Sub(v) Assert.Equal(0, v))
        ' The Core call's arguments in order are: start index 0, end index 24, the open, high, low
        ' and close arrays oldest first (unlike the newest-first range the public function gets),
        ' the penetration if any, two out integers and the output array.
        Dim args As New List(Of Object) From {0, 24}
        For Each j In {0, 1, 2, 3}
            args.Add(rows.Select(Function(r) r(j)).ToArray())
        Next
        If HasPenetration(f) Then args.Add(pen)
        ' New Integer(24 - lb) {} has upper bound 24 - lb, so it holds exactly 25 - lb elements.
        args.AddRange({0, 0, New Integer(24 - lb) {}})
        Dim a = args.ToArray()
        ' Invoke writes ByRef values back into a, so after the call the third- and
        ' second-from-last items hold the begin index and the element count.
        Assert.Equal(Core.RetCode.Success, GetType(Core).GetMethod("Cdl" & Map(f)(1)).Invoke(Nothing, a))
        ' With 25 bars and lookback lb, output starts at bar lb and holds 25 - lb values; for
        ' example, lb = 2 gives begin 2 and 23 values.
        Assert.Equal({lb, 25 - lb}, {CInt(a(a.Length - 3)), CInt(a(a.Length - 2))})
    End Sub

    <Fact>
    Public Sub EveryCandlestickFunctionHasACase()
        ' This counts Core names, not public names, so two public names for the same Core function
        ' would count once.
        Assert.Equal(61, Map.Values.Select(Function(m) m(1)).Distinct().Count())
        ' Only the first word of each pattern is kept, dropping any penetration, so the names
        ' compare with Map's keys.
        Dim tested = OneCandle.Concat(TwoCandle).Concat(ThreeCandle).Concat(MoreCandles).Select(Function(c) CStr(c(0)).Split(" "c)(0))
        Assert.Empty(Map.Keys.Except(tested))
        ' Each key must also name a public method of TechnicalIndicatorFunctions, since Run finds
        ' it by that name.
        Assert.All(Map.Keys, Sub(f) Assert.NotNull(GetType(CyraDor.TechnicalIndicatorFunctions).GetMethod(f)))
    End Sub

End Class
