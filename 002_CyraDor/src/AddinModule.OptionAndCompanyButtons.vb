' Ribbon click handlers that place a sample quote formula in Excel's active cell and open Excel's
' Function Wizard on it, plus handlers that switch live streaming on and off. Every formula
' handler follows the same steps: clear the cell's formats, save its existing formula or value,
' overwrite the cell with a template formula, run FunctionWizard, and pass the saved content to
' retainLastValue when the wizard result tests false. The option templates wrap a qsOptionSymbol
' call built from a fixed sample symbol, getDate() and a strike rounded with MROUND. The company
' templates call one qs function on that same symbol. The two streaming buttons work together
' through XLLModule.IsStreamingEnabled, StreamEnableCheckBox, CheckStreamingOff and each other's
' visibility.
Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Pelteren.Common
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

#Region "Ribbon Component Handlers"

    ''' <summary>
    ''' Inserts a qsOptionBidPrice template. Every formula handler below repeats this body almost
    ''' word for word and differs only in the function written into the cell, so a change to the
    ''' save and restore steps must be made in each one.
    ''' </summary>
    Private Sub btnOptionBidPrice_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        ' The cell is read once into this local. The bracketed [ActiveCell] in the later lines
        ' refers to this variable, so the restore after the wizard acts on the same Range that was
        ' overwritten.
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        ' Formats are cleared before the old content is saved. Only the formula or value, not the
        ' number format or styling, can be passed back to retainLastValue.
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        ' Only one of the two strings gets filled. A cell with a formula keeps its A1-style
        ' formula text and currentValue stays empty. Any other cell keeps its value and
        ' currentFormula stays empty.
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            ' Value is read with Missing.Value as its optional value-type argument, and the Object
            ' result is converted to String by late binding.
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        ' Doubled quotes in the VB text become single literal quotes in the formula. The symbol,
        ' the getDate() result and the letter c become string arguments of qsOptionSymbol. The
        ' fourth argument is MROUND of the last price to the nearest multiple of 5, so 412.6 gives
        ' 415 and 412.4 gives 410. The text has no cell references, so writing it through
        ' FormulaR1C1 gives the same formula as writing it through Formula.
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionBidPrice(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        ' The template is already in the cell when Excel's Function Wizard opens on it, so the
        ' user edits the prefilled arguments in place.
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        ' The Object result is tested with a late-bound Not. When it evaluates as false, the saved
        ' formula or value goes to retainLastValue along with the cell. Otherwise this handler
        ' leaves the cell as the wizard left it.
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Ask-price handler: the same save, overwrite, wizard and restore steps, with qsOptionAskPrice
    ''' as the outer function.
    ''' </summary>
    Private Sub btnOptionAskPrice_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        ' getDate() runs at click time and its result is frozen into the formula as a quoted
        ' string, so later recalculations do not change the date argument.
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionAskPrice(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Open-price handler: qsOptionOpenPrice receives the same qsOptionSymbol result, built from
    ''' the fixed symbol, getDate() and the strike rounded to a multiple of 5.
    ''' </summary>
    Private Sub btnOptionOpenPrice_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionOpenPrice(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' qsOptionChange handler. The old formula is read before the overwrite, so an option formula
    ''' already in the cell can still be passed back if the wizard result is false.
    ''' </summary>
    Private Sub btnOptionChange_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        ' qsLastPrice stays live inside the formula, so the rounded strike is recomputed on every
        ' recalculation, unlike the quoted date.
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionChange(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Percent-change handler. The template calls qsOptionPercentChange, so the word order differs
    ''' from the button name.
    ''' </summary>
    Private Sub btnOptionChangePercent_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionPercentChange(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Volume handler: the same steps as the bid handler, with qsOptionVolume.
    ''' </summary>
    Private Sub btnOptionVolume_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionVolume(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Writes qsOptionPreviousClose. The spelling in the handler name is not carried into the
    ''' formula text.
    ''' </summary>
    Private Sub btnOptionPreviouseClose_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionPreviousClose(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Low-price handler, using qsOptionLowPrice around the shared qsOptionSymbol call.
    ''' </summary>
    Private Sub btnOptionLowPrice_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionLowPrice(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' High-price handler, using qsOptionHighPrice around the shared qsOptionSymbol call.
    ''' </summary>
    Private Sub btnOptionHighPrice_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionHighPrice(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Delta handler. Its template calls qsDelta, which has no qsOption prefix, unlike its
    ''' neighbours.
    ''' </summary>
    Private Sub btnOptionDelta_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsDelta(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Gamma handler, using qsOptionGamma with the same symbol, date and rounded-strike arguments.
    ''' </summary>
    Private Sub btnOptionGamma_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionGamma(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Theta handler, using qsOptionTheta with the same symbol, date and rounded-strike arguments.
    ''' </summary>
    Private Sub btnOptionTheta_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionTheta(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Vega handler, using qsOptionVega with the same symbol, date and rounded-strike arguments.
    ''' </summary>
    Private Sub btnOptionVega_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionVega(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Rho handler, using qsOptionRho with the same symbol, date and rounded-strike arguments.
    ''' </summary>
    Private Sub btnOptionRho_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionRho(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Writes qsOptionImplied. The spelling in the handler name differs from the function name in
    ''' the formula.
    ''' </summary>
    Private Sub btnOptionImpiled_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionImplied(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Open-interest handler, using qsOptionOpenInterest. This is the last option template, with
    ''' the same fixed symbol and MROUND strike.
    ''' </summary>
    Private Sub btnOptionOpenInterest_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsOptionOpenInterest(qsOptionSymbol(""" & "MSFT:US" & """,""" & getDate() & """,""c"",MROUND(qsLastPrice(""" & "MSFT:US" & """),5)))"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Turns streaming off from the ribbon. It clears the XLLModule flag, unpresses the checkbox,
    ''' hides this button and shows the Off button. It does not call StopStreaming or the
    ''' IsStreamingEnabled sub below.
    ''' </summary>
    Private Sub adxRibbonButtonStreamStatus_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles adxRibbonButtonStreamStatus.OnClick
        XLLModule.IsStreamingEnabled = False
        StreamEnableCheckBox.Pressed = False
        adxRibbonButtonStreamStatus.Visible = False
        adxRibbonButtonStreamOff.Visible = True
        ' CheckStreamingOff is set False here, when streaming is switched off, and True in the
        ' handler below, when it is switched back on.
        CheckStreamingOff = False
    End Sub

    ''' <summary>
    ''' Reverses the handler above. It sets the XLLModule flag again, presses the checkbox, hides
    ''' this button and shows the status button again.
    ''' </summary>
    Private Sub adxRibbonButtonStreamOff_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles adxRibbonButtonStreamOff.OnClick
        XLLModule.IsStreamingEnabled = True
        StreamEnableCheckBox.Pressed = True
        adxRibbonButtonStreamOff.Visible = False
        adxRibbonButtonStreamStatus.Visible = True
        CheckStreamingOff = True
        ' CalculateFull makes Excel recompute every formula in all open workbooks, so the cells
        ' are recalculated now that the flag allows streaming again.
        CurrentInstance.ExcelApp.CalculateFull()
    End Sub
    ''' <summary>
    ''' Starts or stops the feed held in publicvars, depending on whether the checkbox is pressed.
    ''' The two button handlers above change the checkbox state but do not call this sub.
    ''' </summary>
    Private Sub IsStreamingEnabled()
        ' The checkbox is disabled while the switch runs, so it cannot be toggled again partway
        ' through. The Catch swallows the exception after logging it, so the re-enable at the end
        ' is reached after a failure too.
        StreamEnableCheckBox.Enabled = False
        Try
            If StreamEnableCheckBox.Pressed Then
                publicvars.QuoteMedia.StartStreaming()
                ' Only the start path calls RefreshAll, passing two Nothing arguments and True.
                ' Stopping makes no refresh call.
                RefreshAll(Nothing, Nothing, True)
            Else
                publicvars.QuoteMedia.StopStreaming()
            End If
        Catch ex As Exception
            ' An exception from starting, refreshing or stopping is written to the log file and
            ' not rethrown.
            Logging.LogMessageToFile(ex, Nothing)
        End Try
        StreamEnableCheckBox.Enabled = True
    End Sub

    ''' <summary>
    ''' Company-data handlers use the same save, overwrite, wizard and restore steps as the option
    ''' handlers. Their template is a single function call on the fixed symbol, here qsSymbol.
    ''' </summary>
    Private Sub AdxRibbonButtonSymbol_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        ' The doubled quotes around the symbol become one pair of literal quotes, so the cell gets
        ' a one-argument formula with a string literal.
        [ActiveCell].FormulaR1C1 = "=" & "qsSymbol" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Same steps as the qsSymbol handler, but the template calls qsName on the fixed symbol.
    ''' </summary>
    Private Sub AdxRibbonButtonFirmName_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsName" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Same steps, with a qsSector template on the fixed symbol.
    ''' </summary>
    Private Sub AdxRibbonButtonSector_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsSector" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Same steps, with a qsMarketplace template on the fixed symbol.
    ''' </summary>
    Private Sub AdxRibbonButtonMarketplace_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsMarketplace" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Same steps, with a qsCurrency template on the fixed symbol.
    ''' </summary>
    Private Sub AdxRibbonButtonCurrency_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsCurrency" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Same steps, with a qsExchange template on the fixed symbol.
    ''' </summary>
    Private Sub AdxRibbonButtonExchange_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsExchange" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' Same steps, with a qsIndustry template on the fixed symbol.
    ''' </summary>
    Private Sub AdxRibbonButtonIndustry_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsIndustry" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

    ''' <summary>
    ''' The last company handler, the same as the others apart from its qsSubIndustry template. A
    ''' restore through retainLastValue still depends on the wizard result testing false.
    ''' </summary>
    Private Sub AdxRibbonButtonSubIndustry_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        Dim ActiveCell As Range = ExcelApp.ActiveCell
        [ActiveCell].ClearFormats()
        Dim currentFormula As String = ""
        Dim currentValue As String = ""
        If [ActiveCell].HasFormula Then
            currentFormula = [ActiveCell].Formula
        Else
            currentValue = [ActiveCell].Value(Missing.Value)
        End If
        [ActiveCell].FormulaR1C1 = "=" & "qsSubIndustry" & "(""" & "MSFT:US" & """)"
        Dim wizardResult As Object = [ActiveCell].FunctionWizard()
        If Not wizardResult Then
            retainLastValue(currentFormula, currentValue, [ActiveCell])
        End If
    End Sub

#End Region

End Class
