' Declares the fields of a COM-visible Add-in Express module that Office loads by the GUID and
' ProgId set on the class. Most of it is Excel ribbon controls, options, cache and cancellation
' objects, two shared worksheet ranges and two Win32 imports. Because the controls are declared
' WithEvents, any method with a matching Handles clause is attached to their events when the field
' is assigned. The shared ranges belong to the type, not to an instance, so every instance reads
' and writes the same two references.
Imports AddinExpress.MSO
Imports System.ComponentModel
Imports CyraDor.Excel

<System.Runtime.InteropServices.Guid("4815b8e8-c48e-43c9-bc38-6c0fb46824a2")>
<System.Runtime.InteropServices.ProgId("CyraDor.AddinModule")>
Partial Public Class AddinModule
    Inherits ADXAddinModule

#Region " Variables "

    'This is a referance to the application options object
    Private _applicationOptions As Pelteren.Common.IApplicationOptions

    'This is a referance to the application cache object
    Private _applicationCache As Pelteren.Common.IApplicationCache

    'This is a referance to the CancellationTokenSource
    'object that is used by background tasks
    Private _cancellationTokenSource As System.Threading.CancellationTokenSource

    ''' <summary>
    ''' Shared Excel Range reference. While it holds the COM object, that object is not released to
    ''' Excel, and it stays Nothing until something assigns it.
    ''' </summary>
    Public Shared tableRangeSetting As Microsoft.Office.Interop.Excel.Range

    ''' <summary>
    ''' A second shared Range with the same lifetime rule as the one above. The two are separate
    ''' fields, so setting one never changes the other.
    ''' </summary>
    Public Shared tableRangeAskSetting As Microsoft.Office.Interop.Excel.Range


#End Region
    ''' <summary>
    ''' Being ReadOnly, this can be assigned only where it is declared or in a constructor. After
    ''' construction it keeps whatever it was given, or Nothing.
    ''' </summary>
    Private ReadOnly _applicationOptionRead As Pelteren.Common.IApplicationOptions
    ''' <summary>
    ''' Declared as System.Array, so it can hold an array of any element type and rank. Callers must
    ''' cast or use Array methods to read its items.
    ''' </summary>
    Dim data1 As Array

    ''' <summary>
    ''' The designer-style container for components that belong to this module, so they can be
    ''' managed and disposed together.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Ribbon tab, groups, buttons, check boxes, separator, split button and menu. The WithEvents
    ''' field is what links each control to its handlers, so renaming or reassigning one detaches
    ''' those handlers.
    ''' </summary>
    Friend WithEvents AdxRibbonTab1 As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents AdxRibbonGroup1 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButton2 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup8 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents StreamEnableCheckBox As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents AutoRefreshMinuteCheckBox As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents AutoRefreshFiveMinutesCheckBox As AddinExpress.MSO.ADXRibbonCheckBox
    Friend WithEvents AdxRibbonSeparator2 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents RefreshNow As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents RefreshSelected As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToQMOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToYFOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToCSOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToTSOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToESOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToTDAOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToETOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToMSOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToIBOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToToSOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToBCOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonToONOption As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButton193 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonGroup13 As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonSplitButton36 As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu39 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents btnFundamentalsRevenueLastYear As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsRevenueLastQuater As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsRevenue2021 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsRevenueQuarter2021 As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsRevenue3Quarter As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsRevenue3Year As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsCOGS As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsGrossProfit As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsDepreciation As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsEPS As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsTotalAssets As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsTotalLiab As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsPPE As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsCashPerShare As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsCashFlowPerShare As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents btnFundamentalsDebitToEquityRatio As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents adxRibbonButtonStreamStatus As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents adxRibbonButtonStreamOff As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents adxRibbonButtonfunction As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents adxRibbonGroupTemplates As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents adxRibbonGroupInteroperability As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonButtonMarkChange As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonMarkChangePercent As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonButtonPreviousMark As AddinExpress.MSO.ADXRibbonButton

    ''' <summary>
    ''' Win32 call to bring a window to the foreground by its handle. With SetLastError set,
    ''' Marshal.GetLastWin32Error gives the error code after it returns False.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SetForegroundWindow", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Private Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' VB Declare form of a Win32 import. It returns the control identifier of a child window
    ''' handle, or zero if the handle is invalid or the window is top-level.
    ''' </summary>
    Private Declare Function GetDlgCtrlID Lib "user32" (ByVal hwnd As IntPtr) As Integer


End Class
