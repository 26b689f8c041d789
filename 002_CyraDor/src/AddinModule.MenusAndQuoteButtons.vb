' Builds and handles the add-in's Excel ribbon. The dynamic menus are filled from the function
' repository by category, and each generated button writes its function's example formula into the
' active cell and opens Excel's Function Wizard on it. A second family of fixed buttons each
' writes a hard-coded option-quote formula into the active cell and opens the wizard. If the
' wizard is cancelled, the cell's earlier formula or value is handed back for restoring. The
' remaining buttons open the About and login forms or a documentation address.
Imports AddinExpress.MSO
Imports System.ComponentModel
Imports DevExpress.XtraEditors
Imports Microsoft.VisualBasic.CompilerServices
Imports AddinExpress.XL
Imports Pelteren.Common

Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' Rebuilds one dynamic ribbon menu with a button per repository function in the given
    ''' category. The button Id carries the function name so that Button_OnClick can find the
    ''' function again without keeping any state. Any exception is swallowed, so a failure leaves
    ''' the menu with whatever controls were added before it.
    ''' </summary>
    Private Sub PopulateFunctionsToRibbonMenu(onCreateEvent As ADXRibbonCreateMenuEventArgs, category As FunctionCategory)
        Try

            Dim containerType As Type = GetType(XLLBrokersAdditionalModule.XLLContainer)
            Dim allFunctions = FunctionRepository.GetFunctions(containerType)

            ' Sorting comes before filtering, and Where keeps that order, so the menu items appear
            ' alphabetically by Description.
            Dim functionsForCategory = allFunctions.OrderBy(Function(x) x.Description).ToList()
            functionsForCategory = functionsForCategory.Where(Function(x) x.Category = category).ToList()

            ' The menu is rebuilt each time it is created, so earlier controls are cleared first
            ' to avoid duplicates.
            onCreateEvent.Clear()

            For Each func As FunctionRepo In functionsForCategory
                Dim button As New ADXRibbonButton(components)
                button.Caption = func.Description
                ' The prefix "adxRibbonButton_" is exactly 16 characters, and Button_OnClick
                ' strips it with Substring(16) to get the name back.
                button.Id = String.Format("adxRibbonButton_{0}", func.Name)
                button.ImageMso = "GroupFunctionLibrary"
                button.ImageTransparentColor = Color.Transparent
                button.Ribbons = ADXRibbons.msrExcelWorkbook
                ' Every generated button shares one click handler, which tells the buttons apart
                ' only by their Id.
                AddHandler button.OnClick, New ADXRibbonOnAction_EventHandler(AddressOf Button_OnClick)
                onCreateEvent.AddControl(button)
            Next
        Catch ex As Exception
            ' dont need anything
        End Try
    End Sub

    ''' <summary>
    ''' Looks the clicked function up again by name, puts its Example formula into the active cell,
    ''' and opens the Function Wizard so the user can edit the arguments. Any error is reported to
    ''' the user in a message box instead of being raised to the ribbon.
    ''' </summary>
    Private Sub Button_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)
        Try
            Dim ribbonButton = TryCast(sender, ADXRibbonButton)
            If ribbonButton Is Nothing Then
                Return
            End If
            Dim containerType As Type = GetType(XLLBrokersAdditionalModule.XLLContainer)
            Dim allFunctions = FunctionRepository.GetFunctions(containerType)

            ' For an Id of "adxRibbonButton_qsBeta", Substring(16) gives "qsBeta". The first
            ' function with that Name is used, and Nothing is used if none matches.
            Dim func = allFunctions.FirstOrDefault(Function(x) x.Name = ribbonButton.Id.Substring(16))

            Dim currentCell = CurrentInstance.ExcelApp.ActiveCell

            Try
                ' Formula2 is the dynamic-array formula property. If assigning it throws, the
                ' classic Formula property is used instead.
                currentCell.Formula2 = func?.Example
            Catch ex As Exception
                'Possible exception in Excel 2007 : the formula contains too many arguments 
                'Somtimes this exception occur but the inserted value is ok.
                currentCell.Formula = func?.Example
            End Try
            ' The wizard opens on the formula that was just written, so the user sees the example
            ' arguments ready to change.
            currentCell.FunctionWizard()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each category menu's OnCreate handler only forwards to PopulateFunctionsToRibbonMenu with
    ''' its own category.
    ''' </summary>
    Private Sub AdxRibbonMenu_Quotes_OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs) Handles AdxRibbonMenu_Quotes.OnCreate
        PopulateFunctionsToRibbonMenu(e, FunctionCategory.Quotes)
    End Sub

    Private Sub AdxRibbonMenuVolume_OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs) Handles AdxRibbonMenuVolume.OnCreate
        PopulateFunctionsToRibbonMenu(e, FunctionCategory.Volume)
    End Sub

    Private Sub AdxRibbonMenuIndicators_OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs) Handles AdxRibbonMenuIndicators.OnCreate
        PopulateFunctionsToRibbonMenu(e, FunctionCategory.Indicators)
    End Sub

    Private Sub AdxRibbonMenuKeyRatios_OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs) Handles AdxRibbonMenuKeyRatios.OnCreate
        PopulateFunctionsToRibbonMenu(e, FunctionCategory.KeyRatios)
    End Sub

    Private Sub AdxRibbonMenuPerformance_OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs) Handles AdxRibbonMenuPerformance.OnCreate
        PopulateFunctionsToRibbonMenu(e, FunctionCategory.Performance)
    End Sub

    Private Sub AdxRibbonMenuOptions_OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs)
        PopulateFunctionsToRibbonMenu(e, FunctionCategory.Options)
    End Sub

    Private Sub AdxRibbonMenu_Reference_OnCreate(sender As Object, e As ADXRibbonCreateMenuEventArgs) Handles AdxRibbonMenu_Reference.OnCreate
        PopulateFunctionsToRibbonMenu(e, FunctionCategory.Reference)
    End Sub
    ''' <summary>
    ''' Returns True as soon as an open form has the given Name, and returns False if none does.
    ''' Matching is by the form's Name property, not its type.
    ''' </summary>
    Private Function CheckOpened(ByVal name As String) As Boolean

        Dim formCollection As FormCollection = Application.OpenForms
        For Each frm As XtraForm In formCollection
            If frm.Name = name Then
                Return True
            End If
        Next

        Return False

    End Function
    ''' <summary>
    ''' Allows only one About window at a time by checking for an open form named "XtraFormAbout"
    ''' before it creates a new one. Any exception is ignored.
    ''' </summary>
    Private Sub AdxRibbonButtonAbout_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonAbout.OnClick
        Try
            Dim IsOpen As Boolean = CheckOpened("XtraFormAbout")
            If Not IsOpen Then
                Dim form As New XtraFormAbout()
                form.Show()
            End If
        Catch ex As Exception

        End Try

    End Sub



    ''' <summary>
    ''' Opens the documentation address through OpenUrl. The Templates button opens the same
    ''' address.
    ''' </summary>
    Private Sub GotoWebSiteRibbonButton_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles GotoWebSiteRibbonButton.OnClick
        'Process XLL add-in menu item click.
        OpenUrl("http://www.vendor.example/RTDdocs/")
    End Sub

    ''' <summary>
    ''' Opens a new login form with the shared application options on every click. There is no
    ''' open-form check here, unlike the About button.
    ''' </summary>
    Private Sub adxRibbonButtonUpgrade_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles adxRibbonButtonUpgrade.OnClick
        'Process Excel Ribbon button click.
        Dim form = New XtraFormLogin(_applicationOptions)
        form.Show()
    End Sub

    Private Sub AdxRibbonButtonLogin_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)
        'Process Excel Ribbon button click.
        Dim form = New XtraFormLogin(_applicationOptions)
        form.Show()
    End Sub


    Private Sub AdxRibbonButtonTemplates_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonTemplates.OnClick
        'Process XLL add-in menu item click.
        OpenUrl("http://www.vendor.example/RTDdocs/")
    End Sub

    ''' <summary>
    ''' Called at the end of each quote-button handler, after the wizard has closed. The wizard
    ''' session therefore runs with whatever alert setting was active before.
    ''' </summary>
    Private Sub BlockDisplayAlerts()
        'some functions launch pop-up messages dialogs to display errors
        'If we disable this, we will not see them
        ExcelApp.Application.DisplayAlerts = False
    End Sub

    ''' <summary>
    ''' The quote buttons from here to the end of the file all follow the same steps. Each clears
    ''' the active cell's formats, remembers its formula or value, writes a fixed example formula,
    ''' and opens the Function Wizard. On cancel it restores what it remembered, and then it turns
    ''' off alerts. Only the outer function name differs between them.
    ''' </summary>
    Private Sub AdxRibbonButtonPercentChange_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonPercentChange.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        ' Formatting is cleared before anything is captured, and only the formula or value is
        ' passed on for restoring later.
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        ' Only one of formula and value is filled. A cell with a formula keeps its formula text,
        ' and any other cell keeps its value, so retainLastValue can tell which one to put back.
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            ' The pieces join into
            ' =qsPercentChange(qsOptionSymbol("<ticker>","<getDate()>","c",MROUND(qsLastPrice("<ticker>"),5))).
            ' MROUND rounds the last price to the nearest multiple of 5, so 312.4 becomes 310 and
            ' 313 becomes 315. The formula has no cell references, so the R1C1 form reads the same
            ' as A1.
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsPercentChange") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            ' If the dynamic-array Formula2R1C1 property throws, the same text is written through
            ' the classic FormulaR1C1 property.
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsPercentChange") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        ' A False result from the wizard means the user cancelled it. That is the only case in
        ' which the old content is restored.
        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        ' Runs whether or not the wizard was cancelled.
        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsVolume as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonVolume_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonVolume.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            ' Gives
            ' =qsVolume(qsOptionSymbol("<ticker>","<date>","c",MROUND(qsLastPrice("<ticker>"),5))).
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsVolume") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsVolume") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsOpenPrice as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonOpenPrice_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonOpenPrice.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsOpenPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsOpenPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsChange as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonChange_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonChange.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsChange") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsChange") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsAskPrice as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonAskPrice_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonAskPrice.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsAskPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsAskPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsBidPrice as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonBidPrice_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonBidPrice.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsBidPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsBidPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsLastPrice as the outer function. qsLastPrice
    ''' therefore appears twice: once wrapping the option symbol, and once inside MROUND on the
    ''' underlying ticker.
    ''' </summary>
    Private Sub AdxRibbonButtonLastPrice_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonLastPrice.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsLastPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsLastPrice") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsAlpha as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonAlpha_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsAlpha") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsAlpha") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsBeta as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonBeta_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean)
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsBeta") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsBeta") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsDelta as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonDelta_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonDelta.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsDelta") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsDelta") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsGamma as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonGamma_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonGamma.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsGamma") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsGamma") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        BlockDisplayAlerts()
    End Sub


    ''' <summary>
    ''' Same steps as the percent-change button, with qsImpliedVolatility as the outer function.
    ''' </summary>
    Private Sub AdxRibbonButtonImpliedVolatility_OnClick(sender As Object, control As IRibbonControl, pressed As Boolean) Handles AdxRibbonButtonImpliedVolatility.OnClick
        'Process Excel Ribbon button click.

        Dim c = ExcelApp.ActiveCell
        c.ClearFormats()

        Dim formula As String = ""
        Dim value As String = ""
        If c.HasFormula Then
            formula = c.Formula
        Else
            value = c.Value()
        End If

        Dim s As Object
        Try
            ' The getDate() result is placed between the quotes as the second argument of
            ' qsOptionSymbol, so it must be plain text without a double quote.
            c.Formula2R1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsImpliedVolatility") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        Catch ex As Exception
            c.FormulaR1C1 = String.Format("={0}(qsOptionSymbol(""MSFT:US"",""", "qsImpliedVolatility") & getDate() & _
                    """,""c"",MROUND(qsLastPrice(""MSFT:US""),5)))"
        End Try

        s = c.FunctionWizard()

        If Not s Then
            'user pressed the cancel button of the functionwizard
            'try to retain the last value/formula
            retainLastValue(formula, value, c)

        End If

        ' As in the other quote handlers, alerts are turned off only after the wizard has closed
        ' and any restore has finished.
        BlockDisplayAlerts()
    End Sub

End Class
