''' <summary>
''' Helpers that work on the running Excel instance held by the add-in module. Replacing text with
''' itself makes Excel re-enter the matching cells, so their formulas are recalculated; alerts are
''' turned off while this runs. The other members read the selection's extent and write the status
''' bar.
''' </summary>
Module ExcelHelper
    Public Sub RefreshAllCellsByFormula(ByVal FormulaTrigger As String)
        Dim xlApp As Microsoft.Office.Interop.Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Dim xlWorkbook As Microsoft.Office.Interop.Excel.Workbook = xlApp.ActiveWorkbook
        'Refreshes all cells that contain Formula Caption
        xlApp.DisplayAlerts = False
        ' Replaces the text with itself in every cell that contains it anywhere, on every sheet of
        ' the active workbook.
        For Each Worksheet As Microsoft.Office.Interop.Excel.Worksheet In xlWorkbook.Sheets
            'Core function, iterate through cells with certain Formula
            Worksheet.Cells.Replace(FormulaTrigger, FormulaTrigger, Microsoft.Office.Interop.Excel.XlLookAt.xlPart, Microsoft.Office.Interop.Excel.XlSearchOrder.xlByRows)
        Next
        xlApp.DisplayAlerts = True
    End Sub

    Public Function HighestColInSelection() As Integer
        Dim xlApp As Microsoft.Office.Interop.Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Dim highest As Integer = 0
        ' Looks at each cell in the selection, so B2:D5 returns 4; the result is 0 if nothing is
        ' enumerated.
        For Each i In xlApp.Selection
            If i.column > highest Then
                highest = i.column
            End If
        Next
        Return highest
    End Function

    Public Function HighestRowInSelection() As Integer
        Dim xlApp As Microsoft.Office.Interop.Excel._Application = AddinModule.CurrentInstance.ExcelApp
        Dim highest As Integer = 0
        ' B2:D5 returns 5, the row of its last cell.
        For Each i In xlApp.Selection
            If i.row > highest Then highest = i.row
        Next
        Return highest
    End Function


    Private Const OptionScreenerRowLimit As Integer = 300
    Public Sub RefreshStreamFields()
        'call this when opening a workbook
        Try
            Dim xlApp As Microsoft.Office.Interop.Excel._Application = AddinModule.CurrentInstance.ExcelApp
            Try
                Dim functionSearch As String = "Stream"
                ' Returning here still runs the Finally block, which turns alerts back on.
                If xlApp.ActiveWorkbook Is Nothing Then Return
                If xlApp.ActiveWorkbook.Sheets.Count > 0 Then
                    For Each Worksheet In xlApp.ActiveWorkbook.Sheets
                        xlApp.DisplayAlerts = False
                        ' SpecialCells throws when a sheet has no formula cells, so each sheet
                        ' gets its own Try and the remaining sheets are still refreshed.
                        Try
                            ' Only formula cells in the used range are searched, and matching is
                            ' case-insensitive, so any formula containing "Stream" in any case is
                            ' re-entered.
                            Worksheet.UsedRange.SpecialCells(Microsoft.Office.Interop.Excel.XlCellType.xlCellTypeFormulas).Replace(functionSearch, functionSearch, Microsoft.Office.Interop.Excel.XlLookAt.xlPart, Microsoft.Office.Interop.Excel.XlSearchOrder.xlByRows, False, False, False)
                        Catch ex As Exception
                        End Try
                        xlApp.DisplayAlerts = True
                    Next
                End If
            Catch ex As Exception
                Logging.LogMessageToFile(ex, Nothing)
            Finally
                ' Restores alerts even if the loop stops partway.
                xlApp.DisplayAlerts = True
            End Try
        Catch ex As Exception
            Logging.LogMessageToFile(ex, Nothing)
        End Try
    End Sub

    Public Sub SetStatus(ByVal text As String)
        'set the Excel statusbar message
        Try
            ' Does nothing when the add-in has no current instance.
            If AddinModule.CurrentInstance IsNot Nothing Then
                AddinModule.CurrentInstance.ExcelApp.StatusBar = text
            End If
        Catch ex As Exception
            'do nothing if it fails
        End Try
    End Sub
End Module
