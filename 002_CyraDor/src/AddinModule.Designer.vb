Imports AddinExpress.MSO

Partial Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        AdxRibbonTab1 = New AddinExpress.MSO.ADXRibbonTab(components)
        AdxRibbonGroup13 = New AddinExpress.MSO.ADXRibbonGroup(components)
        AdxRibbonMenu_Quotes = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonMenuVolume = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonMenuIndicators = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonMenuKeyRatios = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonMenuPerformance = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonMenuOptions = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonButtonAskPrice = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonAskImpliedVolatility = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonBidPrice = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonBidImpliedVolatility = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonChange = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonDelta = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonExtrinsicValue = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonGamma = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonIntrinsicValue = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonImpliedVolatility = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonImpliedVolatilityChange = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonLastPrice = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonMark = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonMarkChange = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonMarkChangePercent = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonOptionSymbol = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonOpenPrice = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonOpenInterest = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonPercentChange = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonPreviousMark = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonRho = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonTheta = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonVolume = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonVega = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonMenu_Reference = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonSplitButton36 = New AddinExpress.MSO.ADXRibbonSplitButton(components)
        AdxRibbonMenu39 = New AddinExpress.MSO.ADXRibbonMenu(components)
        btnFundamentalsRevenueLastYear = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsRevenueLastQuater = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsRevenue2021 = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsRevenueQuarter2021 = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsRevenue3Quarter = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsRevenue3Year = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsCOGS = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsGrossProfit = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsDepreciation = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsEPS = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsTotalAssets = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsTotalLiab = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsPPE = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsCashPerShare = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsCashFlowPerShare = New AddinExpress.MSO.ADXRibbonButton(components)
        btnFundamentalsDebitToEquityRatio = New AddinExpress.MSO.ADXRibbonButton(components)
        adxRibbonButtonfunction = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonGroup1 = New AddinExpress.MSO.ADXRibbonGroup(components)
        RefreshNow = New AddinExpress.MSO.ADXRibbonButton(components)
        RefreshSelected = New AddinExpress.MSO.ADXRibbonButton(components)
        AutoRefreshFiveMinutesCheckBox = New AddinExpress.MSO.ADXRibbonCheckBox(components)
        AdxRibbonSeparator2 = New AddinExpress.MSO.ADXRibbonSeparator(components)
        StreamEnableCheckBox = New AddinExpress.MSO.ADXRibbonCheckBox(components)
        AutoRefreshMinuteCheckBox = New AddinExpress.MSO.ADXRibbonCheckBox(components)
        adxRibbonButtonStreamStatus = New AddinExpress.MSO.ADXRibbonButton(components)
        adxRibbonButtonStreamOff = New AddinExpress.MSO.ADXRibbonButton(components)
        adxRibbonGroupTemplates = New AddinExpress.MSO.ADXRibbonGroup(components)
        AdxRibbonButtonTemplates = New AddinExpress.MSO.ADXRibbonButton(components)
        adxRibbonGroupInteroperability = New AddinExpress.MSO.ADXRibbonGroup(components)
        AdxRibbonMenu19 = New AddinExpress.MSO.ADXRibbonMenu(components)
        AdxRibbonButtonToQMOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToYFOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToCSOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToTSOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToTDAOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToESOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToETOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToMSOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToIBOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToToSOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToBCOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButtonToONOption = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonButton193 = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonGroupUpgrade = New AddinExpress.MSO.ADXRibbonGroup(components)
        adxRibbonButtonUpgrade = New AddinExpress.MSO.ADXRibbonButton(components)
        adxRibbonGroupMarketXls = New AddinExpress.MSO.ADXRibbonGroup(components)
        AdxRibbonButtonAbout = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonGroupHelp = New AddinExpress.MSO.ADXRibbonGroup(components)
        GotoWebSiteRibbonButton = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxRibbonGroup8 = New AddinExpress.MSO.ADXRibbonGroup(components)
        AdxRibbonButton2 = New AddinExpress.MSO.ADXRibbonButton(components)
        AdxExcelAppEvents1 = New AddinExpress.MSO.ADXExcelAppEvents(components)
        'AdxRibbonTab1
        AdxRibbonTab1.Caption = "CyraDor"
        AdxRibbonTab1.Controls.Add(AdxRibbonGroup13)
        AdxRibbonTab1.Controls.Add(AdxRibbonGroup1)
        AdxRibbonTab1.Controls.Add(adxRibbonGroupTemplates)
        AdxRibbonTab1.Controls.Add(adxRibbonGroupInteroperability)
        AdxRibbonTab1.Controls.Add(AdxRibbonGroupUpgrade)
        AdxRibbonTab1.Controls.Add(adxRibbonGroupMarketXls)
        AdxRibbonTab1.Controls.Add(AdxRibbonGroupHelp)
        AdxRibbonTab1.Controls.Add(AdxRibbonGroup8)
        AdxRibbonTab1.Id = "adxRibbonTab_1c3fc3375cc345ef9105a0c05bb3d6c3"
        AdxRibbonTab1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonGroup13
        AdxRibbonGroup13.Caption = "Functions"
        AdxRibbonGroup13.Controls.Add(AdxRibbonMenu_Quotes)
        AdxRibbonGroup13.Controls.Add(AdxRibbonMenuVolume)
        AdxRibbonGroup13.Controls.Add(AdxRibbonMenuIndicators)
        AdxRibbonGroup13.Controls.Add(AdxRibbonMenuKeyRatios)
        AdxRibbonGroup13.Controls.Add(AdxRibbonMenuPerformance)
        AdxRibbonGroup13.Controls.Add(AdxRibbonMenuOptions)
        AdxRibbonGroup13.Controls.Add(AdxRibbonMenu_Reference)
        AdxRibbonGroup13.Controls.Add(AdxRibbonSplitButton36)
        AdxRibbonGroup13.Controls.Add(adxRibbonButtonfunction)
        AdxRibbonGroup13.Id = "adxRibbonGroup_0cc9d967e63f4a48a9463b8cbfb8f086"
        AdxRibbonGroup13.ImageMso = "GroupFunctionLibrary"
        AdxRibbonGroup13.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonGroup13.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonMenu_Quotes
        AdxRibbonMenu_Quotes.Caption = "Quotes"
        AdxRibbonMenu_Quotes.Id = "adxRibbonMenu_c228bb2556d54ddc950ec4a92163dd6f"
        AdxRibbonMenu_Quotes.ImageMso = "ShapeLightningBolt"
        AdxRibbonMenu_Quotes.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenu_Quotes.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenu_Quotes.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonMenuVolume
        AdxRibbonMenuVolume.Caption = "Volume"
        AdxRibbonMenuVolume.Id = "adxRibbonMenu_d0ee804e1ffc42909534e78eb32bb9d8"
        AdxRibbonMenuVolume.ImageMso = "GroupChartAnalysis"
        AdxRibbonMenuVolume.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenuVolume.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenuVolume.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonMenuIndicators
        AdxRibbonMenuIndicators.Caption = "Indicators"
        AdxRibbonMenuIndicators.Id = "adxRibbonMenu_186a430ce231485a92fae5c9cadf7d97"
        AdxRibbonMenuIndicators.ImageMso = "GroupInsertChartsExcel"
        AdxRibbonMenuIndicators.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenuIndicators.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenuIndicators.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonMenuKeyRatios
        AdxRibbonMenuKeyRatios.Caption = "Key Ratios"
        AdxRibbonMenuKeyRatios.Id = "adxRibbonMenu_da2182712bc54862abe93ad57b6fd021"
        AdxRibbonMenuKeyRatios.ImageMso = "AdpDiagramKeys"
        AdxRibbonMenuKeyRatios.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenuKeyRatios.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenuKeyRatios.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonMenuPerformance
        AdxRibbonMenuPerformance.Caption = "Performance"
        AdxRibbonMenuPerformance.Id = "adxRibbonMenu_72e25795a8fd45a5980dccb88174c5b4"
        AdxRibbonMenuPerformance.ImageMso = "ChartTypePieInsertGallery"
        AdxRibbonMenuPerformance.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenuPerformance.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenuPerformance.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonMenuOptions
        AdxRibbonMenuOptions.Caption = "Options"
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonAskPrice)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonAskImpliedVolatility)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonBidPrice)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonBidImpliedVolatility)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonChange)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonDelta)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonExtrinsicValue)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonGamma)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonIntrinsicValue)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonImpliedVolatility)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonImpliedVolatilityChange)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonLastPrice)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonMark)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonMarkChange)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonMarkChangePercent)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonOptionSymbol)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonOpenPrice)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonOpenInterest)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonPercentChange)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonPreviousMark)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonRho)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonTheta)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonVolume)
        AdxRibbonMenuOptions.Controls.Add(AdxRibbonButtonVega)
        AdxRibbonMenuOptions.Id = "adxRibbonMenu_832b83fa023e45ed89251e34b320c5d2"
        AdxRibbonMenuOptions.ImageMso = "ChartTypeLineInsertGallery"
        AdxRibbonMenuOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenuOptions.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenuOptions.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonButtonAskPrice
        AdxRibbonButtonAskPrice.Caption = "Ask Price"
        AdxRibbonButtonAskPrice.Id = "adxRibbonButton_8546f26b90544facb2a980fd709c0e89"
        AdxRibbonButtonAskPrice.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonAskPrice.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonAskPrice.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonAskImpliedVolatility
        AdxRibbonButtonAskImpliedVolatility.Caption = "Ask Implied Volatility"
        AdxRibbonButtonAskImpliedVolatility.Id = "adxRibbonButton_f969c0c6278847a99f9813b8baf335dd"
        AdxRibbonButtonAskImpliedVolatility.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonAskImpliedVolatility.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonAskImpliedVolatility.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonBidPrice
        AdxRibbonButtonBidPrice.Caption = "Bid Price"
        AdxRibbonButtonBidPrice.Id = "adxRibbonButton_b73ae2c2ec6f4cf2bcfb7b94fa115db5"
        AdxRibbonButtonBidPrice.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonBidPrice.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonBidPrice.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonBidImpliedVolatility
        AdxRibbonButtonBidImpliedVolatility.Caption = "Bid Implied Volatility"
        AdxRibbonButtonBidImpliedVolatility.Id = "adxRibbonButton_9b4e3cdd464a4e57a3f1416a8cbbd224"
        AdxRibbonButtonBidImpliedVolatility.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonBidImpliedVolatility.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonBidImpliedVolatility.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonChange
        AdxRibbonButtonChange.Caption = "Change"
        AdxRibbonButtonChange.Id = "adxRibbonButton_fda8160f3c7346219b8fbb357a7bd964"
        AdxRibbonButtonChange.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonChange.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonChange.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonDelta
        AdxRibbonButtonDelta.Caption = "Delta"
        AdxRibbonButtonDelta.Id = "adxRibbonButton_b81ec013b8ba466790c1b2d17fba056c"
        AdxRibbonButtonDelta.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonDelta.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonDelta.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonExtrinsicValue
        AdxRibbonButtonExtrinsicValue.Caption = "Extrinsic Value"
        AdxRibbonButtonExtrinsicValue.Id = "adxRibbonButton_aa775b8b7cef4b8a92964c38d1fa8974"
        AdxRibbonButtonExtrinsicValue.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonExtrinsicValue.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonExtrinsicValue.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonGamma
        AdxRibbonButtonGamma.Caption = "Gamma"
        AdxRibbonButtonGamma.Id = "adxRibbonButton_38e17775d01f4233b57ed213632eb585"
        AdxRibbonButtonGamma.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonGamma.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonGamma.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonIntrinsicValue
        AdxRibbonButtonIntrinsicValue.Caption = "Intrinsic Value"
        AdxRibbonButtonIntrinsicValue.Id = "adxRibbonButton_17df5628a0f74679a20d1d7fea74667d"
        AdxRibbonButtonIntrinsicValue.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonIntrinsicValue.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonIntrinsicValue.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonImpliedVolatility
        AdxRibbonButtonImpliedVolatility.Caption = "Implied Volatility"
        AdxRibbonButtonImpliedVolatility.Id = "adxRibbonButton_2866b5cd14ea48dd8162b785ceaf98c1"
        AdxRibbonButtonImpliedVolatility.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonImpliedVolatility.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonImpliedVolatility.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonImpliedVolatilityChange
        AdxRibbonButtonImpliedVolatilityChange.Caption = "Implied Volatility Change"
        AdxRibbonButtonImpliedVolatilityChange.Id = "adxRibbonButton_99abd2fbc8e748c7b89b14b530ccd718"
        AdxRibbonButtonImpliedVolatilityChange.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonImpliedVolatilityChange.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonImpliedVolatilityChange.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonLastPrice
        AdxRibbonButtonLastPrice.Caption = "Last Price"
        AdxRibbonButtonLastPrice.Id = "adxRibbonButton_8e1d0f7c225d480a94354ee7a956adc8"
        AdxRibbonButtonLastPrice.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonLastPrice.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonLastPrice.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonMark
        AdxRibbonButtonMark.Caption = "Mark"
        AdxRibbonButtonMark.Id = "adxRibbonButton_ea92681a801c475db6c31acb55020adf"
        AdxRibbonButtonMark.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonMark.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonMark.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonMarkChange
        AdxRibbonButtonMarkChange.Caption = "Mark Change"
        AdxRibbonButtonMarkChange.Id = "adxRibbonButton_2c9be4d07b7d4c068e0b7f0538d02bba"
        AdxRibbonButtonMarkChange.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonMarkChange.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonMarkChange.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonMarkChangePercent
        AdxRibbonButtonMarkChangePercent.Caption = "Mark Change Percent"
        AdxRibbonButtonMarkChangePercent.Id = "adxRibbonButton_09834981f9aa463199abc19eface05b1"
        AdxRibbonButtonMarkChangePercent.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonMarkChangePercent.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonMarkChangePercent.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonOptionSymbol
        AdxRibbonButtonOptionSymbol.Caption = "Option Symbol"
        AdxRibbonButtonOptionSymbol.Id = "adxRibbonButton_4e3c53ccbaa04d0f9671b1a1f34dd6c7"
        AdxRibbonButtonOptionSymbol.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonOptionSymbol.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonOptionSymbol.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonOpenPrice
        AdxRibbonButtonOpenPrice.Caption = "Open Price"
        AdxRibbonButtonOpenPrice.Id = "adxRibbonButton_1adae0a812ec4511b8fa284ea65e1809"
        AdxRibbonButtonOpenPrice.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonOpenPrice.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonOpenPrice.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonOpenInterest
        AdxRibbonButtonOpenInterest.Caption = "Open Interest"
        AdxRibbonButtonOpenInterest.Id = "adxRibbonButton_64c44e4ea9174a92b2c6faf0085c53e7"
        AdxRibbonButtonOpenInterest.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonOpenInterest.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonOpenInterest.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonPercentChange
        AdxRibbonButtonPercentChange.Caption = "Percent Change"
        AdxRibbonButtonPercentChange.Id = "adxRibbonButton_a633203100f143018be79810c02d37af"
        AdxRibbonButtonPercentChange.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonPercentChange.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonPercentChange.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonPreviousMark
        AdxRibbonButtonPreviousMark.Caption = "Previous Mark"
        AdxRibbonButtonPreviousMark.Id = "adxRibbonButton_5afbae8f00e346f59ca911f58e546cd6"
        AdxRibbonButtonPreviousMark.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonPreviousMark.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonPreviousMark.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonRho
        AdxRibbonButtonRho.Caption = "Rho"
        AdxRibbonButtonRho.Id = "adxRibbonButton_ee7fc891d96c4c14b827fc6c50a0c855"
        AdxRibbonButtonRho.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonRho.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonRho.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonTheta
        AdxRibbonButtonTheta.Caption = "Theta"
        AdxRibbonButtonTheta.Id = "adxRibbonButton_8d515195914b446c96432d3123962bfe"
        AdxRibbonButtonTheta.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonTheta.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonTheta.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonVolume
        AdxRibbonButtonVolume.Caption = "Volume"
        AdxRibbonButtonVolume.Id = "adxRibbonButton_14ea23f27cb442e1bfa018a343b7d854"
        AdxRibbonButtonVolume.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonVolume.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonVolume.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonVega
        AdxRibbonButtonVega.Caption = "Vega"
        AdxRibbonButtonVega.Id = "adxRibbonButton_babc105f5a234654bd64fa05e8230769"
        AdxRibbonButtonVega.ImageMso = "GroupFunctionLibrary"
        AdxRibbonButtonVega.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonVega.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonMenu_Reference
        AdxRibbonMenu_Reference.Caption = "Reference"
        AdxRibbonMenu_Reference.Id = "adxRibbonMenu_b6bcf2f5c8514bc493449ffe25ead0d2"
        AdxRibbonMenu_Reference.ImageMso = "ControlsGallery"
        AdxRibbonMenu_Reference.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenu_Reference.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenu_Reference.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonSplitButton36
        AdxRibbonSplitButton36.Caption = "Fundamentals"
        AdxRibbonSplitButton36.Controls.Add(AdxRibbonMenu39)
        AdxRibbonSplitButton36.Id = "adxRibbonSplitButton_d3afc5f7b09d4072a81c3c5dd03ba868"
        AdxRibbonSplitButton36.ImageMso = "DollarSign"
        AdxRibbonSplitButton36.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonSplitButton36.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonSplitButton36.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        AdxRibbonSplitButton36.Visible = False
        'AdxRibbonMenu39
        AdxRibbonMenu39.Caption = "AdxRibbonMenu39"
        AdxRibbonMenu39.Controls.Add(btnFundamentalsRevenueLastYear)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsRevenueLastQuater)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsRevenue2021)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsRevenueQuarter2021)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsRevenue3Quarter)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsRevenue3Year)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsCOGS)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsGrossProfit)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsDepreciation)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsEPS)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsTotalAssets)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsTotalLiab)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsPPE)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsCashPerShare)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsCashFlowPerShare)
        AdxRibbonMenu39.Controls.Add(btnFundamentalsDebitToEquityRatio)
        AdxRibbonMenu39.Id = "adxRibbonMenu_683cf03ca8b04d1884967411081e19fc"
        AdxRibbonMenu39.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenu39.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenu39.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'btnFundamentalsRevenueLastYear
        btnFundamentalsRevenueLastYear.Caption = "Revenue - Last Year"
        btnFundamentalsRevenueLastYear.Id = "adxRibbonButton_141859d844a74d61a3086b488aae889b"
        btnFundamentalsRevenueLastYear.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsRevenueLastYear.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsRevenueLastYear.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsRevenueLastQuater
        btnFundamentalsRevenueLastQuater.Caption = "Revenue - Last Quarter"
        btnFundamentalsRevenueLastQuater.Id = "adxRibbonButton_bc4af1320c2f4b328053689116ea85aa"
        btnFundamentalsRevenueLastQuater.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsRevenueLastQuater.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsRevenueLastQuater.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsRevenue2021
        btnFundamentalsRevenue2021.Caption = "Revenue - 2021"
        btnFundamentalsRevenue2021.Id = "adxRibbonButton_6c9bdccd72e349c28958295621176f8a"
        btnFundamentalsRevenue2021.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsRevenue2021.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsRevenue2021.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsRevenueQuarter2021
        btnFundamentalsRevenueQuarter2021.Caption = "Revenue - 2021, Quarter 2"
        btnFundamentalsRevenueQuarter2021.Id = "adxRibbonButton_7708406328c842fe816b7bb7281fab34"
        btnFundamentalsRevenueQuarter2021.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsRevenueQuarter2021.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsRevenueQuarter2021.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsRevenue3Quarter
        btnFundamentalsRevenue3Quarter.Caption = "Revenue - 3 Quarter Ago"
        btnFundamentalsRevenue3Quarter.Id = "adxRibbonButton_9e40f533954848499733814ccff5ec50"
        btnFundamentalsRevenue3Quarter.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsRevenue3Quarter.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsRevenue3Quarter.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsRevenue3Year
        btnFundamentalsRevenue3Year.Caption = "Revenue - 3 Year Ago"
        btnFundamentalsRevenue3Year.Id = "adxRibbonButton_ee34d9e5ba4d4f018cc5fb62182f25ef"
        btnFundamentalsRevenue3Year.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsRevenue3Year.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsRevenue3Year.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsCOGS
        btnFundamentalsCOGS.Caption = "COGS"
        btnFundamentalsCOGS.Id = "adxRibbonButton_83e4bdc5936e4de8841692e5cbd9b615"
        btnFundamentalsCOGS.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsCOGS.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsCOGS.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsGrossProfit
        btnFundamentalsGrossProfit.Caption = "Gross Profit"
        btnFundamentalsGrossProfit.Id = "adxRibbonButton_d47876d8db8c460ebfae04af34edaf7f"
        btnFundamentalsGrossProfit.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsGrossProfit.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsGrossProfit.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsDepreciation
        btnFundamentalsDepreciation.Caption = "Depreciation"
        btnFundamentalsDepreciation.Id = "adxRibbonButton_32906385da7e4e21802991f9e179b3c9"
        btnFundamentalsDepreciation.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsDepreciation.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsDepreciation.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsEPS
        btnFundamentalsEPS.Caption = "EPS"
        btnFundamentalsEPS.Id = "adxRibbonButton_333a962e2ebd4b0c8ba102c9220d2293"
        btnFundamentalsEPS.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsEPS.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsEPS.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsTotalAssets
        btnFundamentalsTotalAssets.Caption = "Total Assets"
        btnFundamentalsTotalAssets.Id = "adxRibbonButton_2a6439d0e4c44988b5194b088139cc18"
        btnFundamentalsTotalAssets.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsTotalAssets.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsTotalAssets.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsTotalLiab
        btnFundamentalsTotalLiab.Caption = "Total Liabilities"
        btnFundamentalsTotalLiab.Id = "adxRibbonButton_60af83f2043b4093a0cecd89b141178a"
        btnFundamentalsTotalLiab.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsTotalLiab.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsTotalLiab.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsPPE
        btnFundamentalsPPE.Caption = "PPE"
        btnFundamentalsPPE.Id = "adxRibbonButton_295b6b84b4ee487f90b30786a0ecd2bf"
        btnFundamentalsPPE.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsPPE.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsPPE.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsCashPerShare
        btnFundamentalsCashPerShare.Caption = "Cash Per Share"
        btnFundamentalsCashPerShare.Id = "adxRibbonButton_68e42bc7550b434c8239606b75a15989"
        btnFundamentalsCashPerShare.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsCashPerShare.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsCashPerShare.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsCashFlowPerShare
        btnFundamentalsCashFlowPerShare.Caption = "Cash Flow Per Share"
        btnFundamentalsCashFlowPerShare.Id = "adxRibbonButton_a0b492a4bdfb4abfb6cb525cc72f5cf9"
        btnFundamentalsCashFlowPerShare.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsCashFlowPerShare.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsCashFlowPerShare.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'btnFundamentalsDebitToEquityRatio
        btnFundamentalsDebitToEquityRatio.Caption = "Debt To Equity Ratio"
        btnFundamentalsDebitToEquityRatio.Id = "adxRibbonButton_6625c755b28741c19ae3c9734729bc06"
        btnFundamentalsDebitToEquityRatio.ImageMso = "GroupFunctionLibrary"
        btnFundamentalsDebitToEquityRatio.ImageTransparentColor = System.Drawing.Color.Transparent
        btnFundamentalsDebitToEquityRatio.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'adxRibbonButtonfunction
        adxRibbonButtonfunction.Caption = "Function list"
        adxRibbonButtonfunction.Id = "adxRibbonButton_51aea69e8d09492b9d7f9ac2cc25d6e1"
        adxRibbonButtonfunction.ImageMso = "GroupFunctionLibrary"
        adxRibbonButtonfunction.ImageTransparentColor = System.Drawing.Color.Transparent
        adxRibbonButtonfunction.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        adxRibbonButtonfunction.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonGroup1
        AdxRibbonGroup1.Caption = "Streaming"
        AdxRibbonGroup1.Controls.Add(RefreshNow)
        AdxRibbonGroup1.Controls.Add(RefreshSelected)
        AdxRibbonGroup1.Controls.Add(AutoRefreshFiveMinutesCheckBox)
        AdxRibbonGroup1.Controls.Add(AdxRibbonSeparator2)
        AdxRibbonGroup1.Controls.Add(StreamEnableCheckBox)
        AdxRibbonGroup1.Controls.Add(AutoRefreshMinuteCheckBox)
        AdxRibbonGroup1.Controls.Add(adxRibbonButtonStreamStatus)
        AdxRibbonGroup1.Controls.Add(adxRibbonButtonStreamOff)
        AdxRibbonGroup1.Id = "adxRibbonGroup_5b3f4b655b8f4bb2987a1606c5d23445"
        AdxRibbonGroup1.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonGroup1.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'RefreshNow
        RefreshNow.Caption = "Refresh All"
        RefreshNow.Id = "adxRibbonButton_4334ed0cc106431b86a22fbb9087ae89"
        RefreshNow.ImageMso = "Refresh"
        RefreshNow.ImageTransparentColor = System.Drawing.Color.Transparent
        RefreshNow.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        RefreshNow.ScreenTip = "This will refresh the current active sheet."
        RefreshNow.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'RefreshSelected
        RefreshSelected.Caption = "Refresh Selected"
        RefreshSelected.Id = "adxRibbonButton_21c04602cd7049919afa234e7980a71d"
        RefreshSelected.ImageMso = "TableIndexes"
        RefreshSelected.ImageTransparentColor = System.Drawing.Color.Transparent
        RefreshSelected.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        RefreshSelected.ScreenTip = "Please only select cells, not the full column or row. "
        RefreshSelected.Visible = False
        'AutoRefreshFiveMinutesCheckBox
        AutoRefreshFiveMinutesCheckBox.Caption = "5 Min Refresh"
        AutoRefreshFiveMinutesCheckBox.Id = "adxRibbonCheckBox_8edfb4e976ba44a48587e755d6a8cbe8"
        AutoRefreshFiveMinutesCheckBox.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AutoRefreshFiveMinutesCheckBox.Visible = False
        'AdxRibbonSeparator2
        AdxRibbonSeparator2.Id = "adxRibbonSeparator_9bfd4887947e45309ea2905eb6ca1e1d"
        AdxRibbonSeparator2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonSeparator2.Visible = False
        'StreamEnableCheckBox
        StreamEnableCheckBox.Caption = "Streaming"
        StreamEnableCheckBox.Id = "adxRibbonCheckBox_3138b19d8ba347ce9de7f147dfcbe033"
        StreamEnableCheckBox.Pressed = True
        StreamEnableCheckBox.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        StreamEnableCheckBox.Visible = False
        'AutoRefreshMinuteCheckBox
        AutoRefreshMinuteCheckBox.Caption = "1 Min Refresh"
        AutoRefreshMinuteCheckBox.Id = "adxRibbonCheckBox_41266307a4c842408422f91812ba7acd"
        AutoRefreshMinuteCheckBox.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AutoRefreshMinuteCheckBox.Visible = False
        'adxRibbonButtonStreamStatus
        adxRibbonButtonStreamStatus.Caption = "Streaming is On"
        adxRibbonButtonStreamStatus.Id = "adxRibbonButton_a5938faab8994c58b847c0191223916e"
        adxRibbonButtonStreamStatus.ImageMso = "MacroPlay"
        adxRibbonButtonStreamStatus.ImageTransparentColor = System.Drawing.Color.Transparent
        adxRibbonButtonStreamStatus.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        adxRibbonButtonStreamStatus.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        adxRibbonButtonStreamStatus.ToggleButton = True
        'adxRibbonButtonStreamOff
        adxRibbonButtonStreamOff.Caption = "Streaming is Off"
        adxRibbonButtonStreamOff.Id = "adxRibbonButton_f78904ae801d41beba2e123ee4feb3c2"
        adxRibbonButtonStreamOff.ImageMso = "MacroRecorderStop"
        adxRibbonButtonStreamOff.ImageTransparentColor = System.Drawing.Color.Transparent
        adxRibbonButtonStreamOff.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        adxRibbonButtonStreamOff.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        adxRibbonButtonStreamOff.Visible = False
        'adxRibbonGroupTemplates
        adxRibbonGroupTemplates.Controls.Add(AdxRibbonButtonTemplates)
        adxRibbonGroupTemplates.Id = "adxRibbonGroup_89d8ef60dcf04635b8bbf9f3ccc8f32c"
        adxRibbonGroupTemplates.ImageMso = "ExportExcel"
        adxRibbonGroupTemplates.ImageTransparentColor = System.Drawing.Color.Transparent
        adxRibbonGroupTemplates.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonTemplates
        AdxRibbonButtonTemplates.Caption = "Templates"
        AdxRibbonButtonTemplates.Id = "adxRibbonButton_9922712eb9df468ca121928db22e7f04"
        AdxRibbonButtonTemplates.ImageMso = "TableExcelSpreadsheetInsert"
        AdxRibbonButtonTemplates.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonTemplates.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonButtonTemplates.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'adxRibbonGroupInteroperability
        adxRibbonGroupInteroperability.Controls.Add(AdxRibbonMenu19)
        adxRibbonGroupInteroperability.Id = "adxRibbonGroup_358bfb0736c64676b866cb9d15d968bd"
        adxRibbonGroupInteroperability.ImageTransparentColor = System.Drawing.Color.Transparent
        adxRibbonGroupInteroperability.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonMenu19
        AdxRibbonMenu19.Caption = "Convert Option Symbol"
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToQMOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToYFOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToCSOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToTSOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToTDAOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToESOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToETOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToMSOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToIBOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToToSOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToBCOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButtonToONOption)
        AdxRibbonMenu19.Controls.Add(AdxRibbonButton193)
        AdxRibbonMenu19.Id = "adxRibbonMenu_5df0476eef8e4a168a446081bdbc7c4f"
        AdxRibbonMenu19.ImageMso = "ReplaceDialog"
        AdxRibbonMenu19.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonMenu19.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonMenu19.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonButtonToQMOption
        AdxRibbonButtonToQMOption.Caption = "To QuoteMedia format"
        AdxRibbonButtonToQMOption.Id = "adxRibbonButton_4f5afe9cf7ec485c9a7be0e076b861fa"
        AdxRibbonButtonToQMOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToQMOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToQMOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToYFOption
        AdxRibbonButtonToYFOption.Caption = "To YahooFinance format"
        AdxRibbonButtonToYFOption.Id = "adxRibbonButton_9e0880d4f4594068be9fa5b94fc95a93"
        AdxRibbonButtonToYFOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToYFOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToYFOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToCSOption
        AdxRibbonButtonToCSOption.Caption = "To CharlesSchwab format"
        AdxRibbonButtonToCSOption.Id = "adxRibbonButton_2b3b460a5ce249a39827f26b10bdfc27"
        AdxRibbonButtonToCSOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToCSOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToCSOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToTSOption
        AdxRibbonButtonToTSOption.Caption = "To TradeStation format"
        AdxRibbonButtonToTSOption.Id = "adxRibbonButton_7e40e3108d8f4c3ca1a78818721eb334"
        AdxRibbonButtonToTSOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToTSOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToTSOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToTDAOption
        AdxRibbonButtonToTDAOption.Caption = "To TDAmeritrade format"
        AdxRibbonButtonToTDAOption.Id = "adxRibbonButton_f07198ae639c4d958ca68ca413b768c2"
        AdxRibbonButtonToTDAOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToTDAOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToTDAOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToESOption
        AdxRibbonButtonToESOption.Caption = "To ESignal format"
        AdxRibbonButtonToESOption.Id = "adxRibbonButton_a76015a89e094c019675b270a622267c"
        AdxRibbonButtonToESOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToESOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToESOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToETOption
        AdxRibbonButtonToETOption.Caption = "To ETrade format"
        AdxRibbonButtonToETOption.Id = "adxRibbonButton_d985702811734f3da2c04c521791e0d4"
        AdxRibbonButtonToETOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToETOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToETOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToMSOption
        AdxRibbonButtonToMSOption.Caption = "To Metastock format"
        AdxRibbonButtonToMSOption.Id = "adxRibbonButton_f39b95c509394a1180fc63687f22e463"
        AdxRibbonButtonToMSOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToMSOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToMSOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToIBOption
        AdxRibbonButtonToIBOption.Caption = "To InteractiveBrokers format"
        AdxRibbonButtonToIBOption.Id = "adxRibbonButton_4e38c8332ae34d1d8fb5eb08f58d04db"
        AdxRibbonButtonToIBOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToIBOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToIBOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToToSOption
        AdxRibbonButtonToToSOption.Caption = "To ThinkOrSwim format"
        AdxRibbonButtonToToSOption.Id = "adxRibbonButton_223c5c0135b64924952b5fcd04295319"
        AdxRibbonButtonToToSOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToToSOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToToSOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToBCOption
        AdxRibbonButtonToBCOption.Caption = "To Barchart format"
        AdxRibbonButtonToBCOption.Id = "adxRibbonButton_479559daed98495b885b53ca93ca9a90"
        AdxRibbonButtonToBCOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToBCOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToBCOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonToONOption
        AdxRibbonButtonToONOption.Caption = "To Orion format"
        AdxRibbonButtonToONOption.Id = "adxRibbonButton_c9e7e46faf1d44efad336df417b89c4f"
        AdxRibbonButtonToONOption.ImageMso = "ReplaceDialog"
        AdxRibbonButtonToONOption.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonToONOption.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButton193
        AdxRibbonButton193.Caption = "To Tradier Format"
        AdxRibbonButton193.Id = "adxRibbonButton_ea451cd5eded467b9de16b0c66f252b5"
        AdxRibbonButton193.ImageMso = "ReplaceDialog"
        AdxRibbonButton193.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButton193.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonGroupUpgrade
        AdxRibbonGroupUpgrade.Controls.Add(adxRibbonButtonUpgrade)
        AdxRibbonGroupUpgrade.Id = "adxRibbonGroup_04fa666bdc3b4da9bafa202082d08a76"
        AdxRibbonGroupUpgrade.ImageMso = "MailMergeUpdateLabels"
        AdxRibbonGroupUpgrade.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonGroupUpgrade.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonGroupUpgrade.Visible = False
        'adxRibbonButtonUpgrade
        adxRibbonButtonUpgrade.Caption = "Upgrade"
        adxRibbonButtonUpgrade.Id = "adxRibbonButton_872d2a1899fc434e983ff184912ed619"
        adxRibbonButtonUpgrade.ImageMso = "MailMergeUpdateLabels"
        adxRibbonButtonUpgrade.ImageTransparentColor = System.Drawing.Color.Transparent
        adxRibbonButtonUpgrade.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        adxRibbonButtonUpgrade.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        adxRibbonButtonUpgrade.Visible = False
        'adxRibbonGroupMarketXls
        adxRibbonGroupMarketXls.Controls.Add(AdxRibbonButtonAbout)
        adxRibbonGroupMarketXls.Id = "adxRibbonGroup_7cb92c1169b14082b5a336535f9f142d"
        adxRibbonGroupMarketXls.ImageMso = "JunkEmailSafeListsMenu"
        adxRibbonGroupMarketXls.ImageTransparentColor = System.Drawing.Color.Transparent
        adxRibbonGroupMarketXls.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'AdxRibbonButtonAbout
        AdxRibbonButtonAbout.Caption = "About"
        AdxRibbonButtonAbout.Id = "adxRibbonButton_bd4f33751c534269b4f20b94341a9f51"
        AdxRibbonButtonAbout.ImageMso = "JunkEmailSafeListsMenu"
        AdxRibbonButtonAbout.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButtonAbout.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonButtonAbout.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonGroupHelp
        AdxRibbonGroupHelp.Controls.Add(GotoWebSiteRibbonButton)
        AdxRibbonGroupHelp.Id = "adxRibbonGroup_80fa564819f54c2590ef468fa7d7c366"
        AdxRibbonGroupHelp.ImageMso = "Help"
        AdxRibbonGroupHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonGroupHelp.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        'GotoWebSiteRibbonButton
        GotoWebSiteRibbonButton.Caption = "Help"
        GotoWebSiteRibbonButton.Id = "adxRibbonButton_f2e38f0c8aaf4640af6c808cec59c2c2"
        GotoWebSiteRibbonButton.ImageMso = "Help"
        GotoWebSiteRibbonButton.ImageTransparentColor = System.Drawing.Color.Transparent
        GotoWebSiteRibbonButton.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        GotoWebSiteRibbonButton.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        'AdxRibbonGroup8
        AdxRibbonGroup8.Controls.Add(AdxRibbonButton2)
        AdxRibbonGroup8.Id = "adxRibbonGroup_00a72b3dcf554c54819525024aa496a7"
        AdxRibbonGroup8.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonGroup8.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonGroup8.Visible = False
        'AdxRibbonButton2
        AdxRibbonButton2.Caption = "Settings"
        AdxRibbonButton2.Id = "adxRibbonButton_ffa2c593988c4810a0bd5b445a78a142"
        AdxRibbonButton2.ImageMso = "ControlsGallery"
        AdxRibbonButton2.ImageTransparentColor = System.Drawing.Color.Transparent
        AdxRibbonButton2.Ribbons = AddinExpress.MSO.ADXRibbons.msrExcelWorkbook
        AdxRibbonButton2.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        AdxRibbonButton2.Visible = False
        'AddinModule
        AddinName = "CyraDor"
        SupportedApps = AddinExpress.MSO.ADXOfficeHostApp.ohaExcel

    End Sub

End Class
