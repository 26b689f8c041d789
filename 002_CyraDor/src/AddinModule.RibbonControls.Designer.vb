Partial Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    Friend WithEvents AdxRibbonGroupUpgrade As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents adxRibbonButtonUpgrade As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents adxRibbonGroupMarketXls As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButtonAbout As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroupHelp As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents GotoWebSiteRibbonButton As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenu_Quotes As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonMenuVolume As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonMenuIndicators As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonMenuKeyRatios As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonMenuPerformance As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonMenuOptions As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonMenu_Reference As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonButtonTemplates As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonVolume As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonOpenPrice As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonChange As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonAskPrice As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonBidPrice As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonLastPrice As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonPercentChange As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonDelta As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonGamma As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonImpliedVolatility As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonImpliedVolatilityChange As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonOpenInterest As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonRho As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonTheta As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonVega As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonOptionSymbol As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonBidImpliedVolatility As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonAskImpliedVolatility As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenu19 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents AdxRibbonButtonExtrinsicValue As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonIntrinsicValue As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonMark As AddinExpress.MSO.ADXRibbonButton
End Class
