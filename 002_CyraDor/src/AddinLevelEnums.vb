''' <summary>
''' Defines the add-in's shared value sets: a three-step state, a data seller code, annotated
''' function categories, option filters by type, moneyness and nearest strike, and indicator kinds.
''' They hold no logic, and other code selects among them by value. Members without explicit values
''' count up from zero in declaration order, so Idle is 0 and is what an unset AddinState holds.
''' </summary>
Public Enum AddinState
    Idle
    InitialReCalculation
    FinishingReCalculation
End Enum

''' <summary>
''' Numbering starts at 1, so an unassigned DataSellerCode holds 0, which matches no named member.
''' </summary>
Public Enum DataSellerCode
    QuoteMedia = 1
End Enum

''' <summary>
''' FunctionCategoryAttribute gives each category a display description and an Office ImageMso icon
''' name. Values run from 1 to 8, so 0 is no category. Reference and FundamentalHistory share the
''' ControlsGallery icon.
''' </summary>
Public Enum FunctionCategory

    <FunctionCategoryAttribute(Description:="Quotes", ImageMso:="ShapeLightningBolt")> _
    Quotes = 1
    <FunctionCategoryAttribute(Description:="Volume", ImageMso:="GroupChartAnalysis")> _
    Volume = 2
    <FunctionCategoryAttribute(Description:="Indicators", ImageMso:="GroupInsertChartsExcel")> _
    Indicators = 3
    <FunctionCategoryAttribute(Description:="Key Ratios", ImageMso:="AdpDiagramKeys")> _
    KeyRatios = 4
    <FunctionCategoryAttribute(Description:="Performance", ImageMso:="ChartTypePieInsertGallery")> _
    Performance = 5
    <FunctionCategoryAttribute(Description:="Options", ImageMso:="ChartTypeLineInsertGallery")> _
    Options = 6
    <FunctionCategoryAttribute(Description:="Reference", ImageMso:="ControlsGallery")> _
    Reference = 7
    <FunctionCategoryAttribute(Description:="Fundamental History", ImageMso:="ControlsGallery")> _
    FundamentalHistory = 8
End Enum

''' <summary>
''' Values are explicit, so ANY, at 0, is also the default of an unassigned OptionType.
''' </summary>
Public Enum OptionType
    ANY = 0
    STAN = 1
    WEEK = 2
End Enum

''' <summary>
''' Any is implicitly 0, the default when no choice is set.
''' </summary>
Public Enum MoneyOption
    Any
    InTheMoney
    OutOfTheMoney
End Enum

''' <summary>
''' The Description attribute holds each member's display text. Values are implicit: Any is 0, the
''' ten Above members are 1 to 10, the ten Below members are 11 to 20, and Custom is 21. Inserting
''' or reordering a member shifts every later stored number.
''' </summary>
Public Enum NearestStrikeType

    <System.ComponentModel.Description("Any")> Any
    <System.ComponentModel.Description("1 Strike Above Underlying Price")> OneStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("2 Strikes Above Underlying Price")> TwoStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("3 Strikes Above Underlying Price")> ThreeStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("4 Strikes Above Underlying Price")> FourStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("5 Strikes Above Underlying Price")> FiveStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("6 Strikes Above Underlying Price")> SixStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("7 Strikes Above Underlying Price")> SevenStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("8 Strikes Above Underlying Price")> EightStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("9 Strikes Above Underlying Price")> NineStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("10 Strikes Above Underlying Price")> TenStrikeAboveUnderlyingPrice
    <System.ComponentModel.Description("1 Strike Below Underlying Price")> OneStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("2 Strike Below Underlying Price")> TwoStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("3 Strike Below Underlying Price")> ThreeStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("4 Strike Below Underlying Price")> FourStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("5 Strike Below Underlying Price")> FiveStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("6 Strike Below Underlying Price")> SixStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("7 Strike Below Underlying Price")> SevenStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("8 Strike Below Underlying Price")> EightStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("9 Strike Below Underlying Price")> NineStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("10 Strike Below Underlying Price")> TenStrikeBelowUnderlyingPrice
    <System.ComponentModel.Description("Custom")> Custom
End Enum

Public Enum TechnicalIndicators
    SimpleMovingAverage
    RelativeStrengthIndex
    ExponentialMovingAverage
End Enum
