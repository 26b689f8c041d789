' Ribbon button handlers that either put option-data worksheet functions into the active cell or
' rewrite option symbols across the current selection. Each option-field button writes a sample
' formula built on qsOptionSymbol for the MSFT:US call. That call expires on the current week's
' Friday, taken from getDate, and its strike is the last price rounded to a multiple of 5. All but
' the option-symbol button wrap another qs function around that symbol. The handler then opens
' Excel's Function Wizard on the cell and hands the cell's earlier formula or value to
' retainLastValue when the wizard result is False. The thirteen conversion buttons all pass a
' format code to ConvertSelectedOptionSymbols, and the remaining members open the query-builder
' form and build and dispose the add-in module.
#Region "Imports"
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Media
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Xml
Imports Extensions = System.Xml.Linq.Extensions
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports Microsoft.Office.Interop
Imports System.Windows.Forms
Imports ADODB
Imports QuoteMedia.Streamer.Client
Imports Newtonsoft.Json
Imports System.Threading.Timer


#End Region

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule


#Region "Intrinsic Value"
    ''' <summary>
    ''' Writes a qsImpliedVolatilityChange sample into the active cell. The text built below is
    ''' =qsImpliedVolatilityChange(qsOptionSymbol("MSFT:US","&lt;getDate
    ''' text&gt;","c",MROUND(qsLastPrice("MSFT:US"),5))). The Function Wizard then opens on that
    ''' formula so the user can swap in their own arguments.
    ''' </summary>
    Private Sub AdxRibbonButtonImpliedVolatilityChange_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonImpliedVolatilityChange.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        ' Formats are cleared before anything is captured, so only the formula or value, never the
        ' formatting, is available to retainLastValue afterwards.
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        ' A cell with a formula keeps its formula text, and any other cell keeps its value, so
        ' only one of the two variables is filled from the cell.
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            ' The late-bound assignment turns a number into its text, and an empty cell yields
            ' Nothing.
            oldValue = rc.Value
        End If
        Try
            ' Formula2R1C1 exists only in Excel builds with dynamic arrays, so older builds throw
            ' here and the Catch writes the same text through FormulaR1C1. The formula holds no
            ' cell references, so R1C1 notation leaves its text unchanged.
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsImpliedVolatilityChange") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsImpliedVolatilityChange") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ' Opens the Function Arguments dialog for this cell, already filled with the sample
        ' formula just written.
        ObjRet = rc.FunctionWizard
        ' The wizard's result is converted late-bound to Boolean, and only a False result sends
        ' the saved formula or value back through retainLastValue.
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        ' Runs whether or not the cell was restored.
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same capture, write, wizard and restore sequence for qsIntrinsicValue. This method has no
    ''' Handles clause, so the AdxRibbonButtonIntrinsicValue click is bound to the _OnClick_1 method
    ''' further down instead.
    ''' </summary>
    Private Sub AdxRibbonButtonIntrinsicValue_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsIntrinsicValue") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsIntrinsicValue") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsOpenInterest. An exception while reading HasFormula or Value is not
    ''' caught here and leaves the handler before BlockDisplayAlerts.
    ''' </summary>
    Private Sub AdxRibbonButtonOpenInterest_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonOpenInterest.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsOpenInterest") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsOpenInterest") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsRho, wrapping the weekly MSFT:US call symbol at the rounded strike.
    ''' </summary>
    Private Sub AdxRibbonButtonRho_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonRho.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsRho") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsRho") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsTheta. Only the outer function name differs from the other option-field
    ''' handlers.
    ''' </summary>
    Private Sub AdxRibbonButtonTheta_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonTheta.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsTheta") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsTheta") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsVega, with the same Formula2R1C1 to FormulaR1C1 fallback.
    ''' </summary>
    Private Sub AdxRibbonButtonVega_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonVega.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsVega") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsVega") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Writes qsOptionSymbol itself rather than wrapping it, so the formula ends with one closing
    ''' parenthesis fewer than the others.
    ''' </summary>
    Private Sub AdxRibbonButtonOptionSymbol_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonOptionSymbol.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        ' Any failure after ClearFormats, during capture, formula writing, the wizard or the
        ' restore, is swallowed here so that BlockDisplayAlerts below is still reached.
        Try
            If rc.HasFormula Then
                oldFormula = rc.Formula
            Else
                oldValue = rc.Value
            End If
            Try
                rc.Formula2R1C1 = String.Format("={0}(""MSFT:US"",""", "qsOptionSymbol") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5))"
            Catch ex As Exception
                rc.FormulaR1C1 = String.Format("={0}(""MSFT:US"",""", "qsOptionSymbol") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5))"
            End Try
            ObjRet = rc.FunctionWizard
            If Not ObjRet Then
                retainLastValue(oldFormula, oldValue, rc)
            End If
        Catch exc As Exception
        End Try
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsBidImpliedVolatility.
    ''' </summary>
    Private Sub AdxRibbonButtonBidImpliedVolatility_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonBidImpliedVolatility.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsBidImpliedVolatility") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsBidImpliedVolatility") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsAskImpliedVolatility.
    ''' </summary>
    Private Sub AdxRibbonButtonAskImpliedVolatility_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonAskImpliedVolatility.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsAskImpliedVolatility") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsAskImpliedVolatility") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsPreviousMark.
    ''' </summary>
    Private Sub AdxRibbonButtonPreviousMark_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonPreviousMark.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsPreviousMark") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsPreviousMark") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsMarkChangePercent.
    ''' </summary>
    Private Sub AdxRibbonButtonMarkChangePercent_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonMarkChangePercent.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsMarkChangePercent") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsMarkChangePercent") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsMarkChange.
    ''' </summary>
    Private Sub AdxRibbonButtonMarkChange_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonMarkChange.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsMarkChange") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsMarkChange") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' Same sequence for qsMark, the function whose name is a prefix of the two handlers above.
    ''' </summary>
    Private Sub AdxRibbonButtonMark_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonMark.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If

        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsMark") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsMark") & getDate() & """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If
        BlockDisplayAlerts()
    End Sub

    ''' <summary>
    ''' The handler bound to the intrinsic-value button. Its formula puts a space between the date
    ''' argument's closing quote and the comma.
    ''' </summary>
    Private Sub AdxRibbonButtonIntrinsicValue_OnClick_1(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonIntrinsicValue.OnClick
        Dim rc As Excel.Range = ExcelApp.ActiveCell
        rc.ClearFormats()
        Dim oldFormula As String = ""
        Dim oldValue As String = ""
        Dim ObjRet As Object
        If rc.HasFormula Then
            oldFormula = rc.Formula
        Else
            oldValue = rc.Value
        End If
        Try
            rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsIntrinsicValue") & getDate() & """ ,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsIntrinsicValue") & getDate() & """ ,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        ' Unlike the other option-field handlers, this one ends after the restore check without
        ' calling BlockDisplayAlerts.
        ObjRet = rc.FunctionWizard
        If Not ObjRet Then
            retainLastValue(oldFormula, oldValue, rc)
        End If

    End Sub

    ''' <summary>
    ''' The whole body, BlockDisplayAlerts included, sits in a Try with an empty Catch, so any COM
    ''' or conversion failure ends the click silently.
    ''' </summary>
    Private Sub AdxRibbonButtonExtrinsicValue_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonExtrinsicValue.OnClick
        Try
            Dim rc As Excel.Range = ExcelApp.ActiveCell
            rc.ClearFormats()
            Dim oldFormula As String = ""
            Dim oldValue As String = ""
            Dim ObjRet As Object
            If rc.HasFormula Then
                oldFormula = rc.Formula
            Else
                oldValue = rc.Value
            End If

            getDate()
            Try
                ' The formula uses the same spaced date argument as the intrinsic-value handler
                ' above.
                rc.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsExtrinsicValue") & getDate() & """ ,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
            Catch ex As Exception
                rc.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsExtrinsicValue") & getDate() & """ ,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
            End Try

            ObjRet = rc.FunctionWizard
            If Not ObjRet Then
                retainLastValue(oldFormula, oldValue, rc)
            End If
            BlockDisplayAlerts()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the text of the current week's Friday, which every option-field formula embeds as
    ''' its expiry argument.
    ''' </summary>
    Private Function getDate() As String
        Dim dayofthisweek As New Date
        Dim fridaySerial As Object
        ' With default WEEKDAY numbering (Sunday 1 to Saturday 7), Friday is 6. A Monday (2)
        ' therefore adds 4 days, a Friday adds 0, and a Saturday (7) subtracts 1, giving the
        ' Friday just past.
        fridaySerial = ExcelApp.Evaluate("TODAY()+(6-WEEKDAY(TODAY()))")
        ' Evaluate returns the Excel date serial, and FromOADate turns it into a .NET Date through
        ' late-bound conversion to Double.
        dayofthisweek = Date.FromOADate(fridaySerial)
        ' CStr uses the current culture's short date format, so the text placed in the formula
        ' follows the user's regional settings.
        Return CStr(dayofthisweek)
    End Function
    ''' <summary>
    ''' Builds the option symbol for the MSFT call expiring this Friday at the rounded strike by
    ''' calling the XLL functions directly instead of writing a formula. It returns "NA" if any step
    ''' throws and "" if no symbol was assigned.
    ''' </summary>
    Private Function getlatestoptionsymbol() As String
        Dim latestoptionsymbol As String = ""
        Dim spotprice As Double
        Try
            Dim objDate As Date
            ' DayOfWeek counts Sunday as 0, so 5 - DayOfWeek lands on the Friday of the current
            ' week, the date getDate returns, e.g. a Wednesday (3) adds 2 days.
            objDate = Today.AddDays(5 - Today.DayOfWeek)
            ' The strike is the last price rounded to a multiple of 5, as MROUND(qsLastPrice(...),5)
            ' does in the worksheet example; a price that is not a number throws and gives "NA".
            spotprice = Math.Round(CDbl(XLLBrokersAdditionalModule.XLLContainer.qsLastPrice("MSFT:US")) / 5, MidpointRounding.AwayFromZero) * 5
            If IsNumeric(spotprice) Then
                ' Passes the ticker as "MSFT" without the ":US" suffix used in the worksheet
                ' formulas, and passes the expiry as a Date rather than as text.
                latestoptionsymbol = XLLBrokersAdditionalModule.XLLContainer.qsOptionSymbol("MSFT", objDate, "c", spotprice)
            End If
        Catch ex As Exception
            latestoptionsymbol = "NA"
        End Try
        Return latestoptionsymbol
    End Function

    ''' <summary>
    ''' Opens the query-builder form only when CheckOpened reports no form of that name already
    ''' open, so repeated clicks do not stack copies.
    ''' </summary>
    Private Sub adxRibbonButtonfunction_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles adxRibbonButtonfunction.OnClick
        Try
            Dim IsOpen As Boolean
            IsOpen = CheckOpened("XtraFormQueryBuilder")
            If IsOpen = False Then
                Dim newXtraForm As New XtraFormQueryBuilder("https://functions.example/excel-app/functions/list", False)
                ' Show does not wait for the form to close, so the handler returns while the form
                ' stays open.
                newXtraForm.Show()
            End If
        Catch ex As Exception
            ' Any failure in the check or in building the form is reported to the user in a
            ' message box rather than propagated.
            MessageBox.Show(ex.Message)
        End Try
    End Sub
#End Region

#Region "Convert Option Symbol"
    ''' <summary>
    ''' Converts the option symbol in each selected cell, in place, to the format named by format. A cell that is
    ''' empty or holds no option symbol keeps its value: OptionSymbolConvert then gives a message, which does not
    ''' convert to itself as a symbol in that format does.
    ''' </summary>
    Private Sub ConvertSelectedOptionSymbols(format As String)
        ' Iterates every cell of the current selection, one at a time, and writes each converted
        ' value back to its own cell.
        For Each cell As Excel.Range In ExcelApp.Selection
            ' TryCast yields Nothing for numbers, dates and error values, so those cells are
            ' skipped together with blank and whitespace-only text.
            Dim text = TryCast(cell.Value, String)
            If String.IsNullOrWhiteSpace(text) Then Continue For
            ' The same empty second argument and the requested format are used for both conversion
            ' calls.
            Dim converted As String = XLLBrokersAdditionalModule.XLLContainer.OptionSymbolConvert(text, "", format)
            ' A real symbol already in the target format converts to itself, so the second call
            ' matches and the cell is rewritten. Message text returned for unconvertible input
            ' converts to something else, so the cell is left untouched, at the cost of two XLL
            ' calls per cell.
            If XLLBrokersAdditionalModule.XLLContainer.OptionSymbolConvert(converted, "", format) = converted Then
                cell.Value = converted
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each conversion button passes its format code unchanged as the target format, and the codes
    ''' are compared as given.
    ''' </summary>
    Private Sub AdxRibbonButtonToQMOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToQMOption.OnClick
        ConvertSelectedOptionSymbols("QM")
    End Sub

    Private Sub AdxRibbonButtonToYFOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToYFOption.OnClick
        ConvertSelectedOptionSymbols("YF")
    End Sub

    Private Sub AdxRibbonButtonToCSOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToCSOption.OnClick
        ConvertSelectedOptionSymbols("CS")
    End Sub

    Private Sub AdxRibbonButtonToTSOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToTSOption.OnClick
        ConvertSelectedOptionSymbols("TS")
    End Sub

    Private Sub AdxRibbonButtonToTDAOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToTDAOption.OnClick
        ConvertSelectedOptionSymbols("TDA")
    End Sub

    Private Sub AdxRibbonButtonToESOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToESOption.OnClick
        ConvertSelectedOptionSymbols("ES")
    End Sub

    Private Sub AdxRibbonButtonToETOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToETOption.OnClick
        ConvertSelectedOptionSymbols("ET")
    End Sub

    Private Sub AdxRibbonButtonToMSOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToMSOption.OnClick
        ConvertSelectedOptionSymbols("MS")
    End Sub

    Private Sub AdxRibbonButtonToIBOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToIBOption.OnClick
        ConvertSelectedOptionSymbols("IB")
    End Sub

    Private Sub AdxRibbonButtonToToSOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToToSOption.OnClick
        ' The three-letter code "TOS" is passed even though the button name spells it ToS.
        ConvertSelectedOptionSymbols("TOS")
    End Sub

    Private Sub AdxRibbonButtonToBCOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToBCOption.OnClick
        ConvertSelectedOptionSymbols("BC")
    End Sub

    Private Sub AdxRibbonButtonToONOption_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonToONOption.OnClick
        ConvertSelectedOptionSymbols("ON")
    End Sub

    ''' <summary>
    ''' This numerically named button passes the longer "Tradier" code rather than a short code.
    ''' </summary>
    Private Sub AdxRibbonButton193_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButton193.OnClick
        ConvertSelectedOptionSymbols("Tradier")
    End Sub
#End Region

    ''' <summary>
    ''' Designer-marked constructor: the base add-in module is created first, then
    ''' InitializeComponent builds the components container and ribbon controls that the handlers
    ''' above are bound to.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Releases the designer components only when called with disposing True. The Finally makes
    ''' sure the base module's Dispose runs even if releasing the components throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                ' components may be Nothing when the designer created no components, hence the
                ' check before disposing it.
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
