' Stand-in for Excel's Range and Font (Microsoft.Office.Interop.Excel): a rectangle of in-memory cells.
Namespace Microsoft.Office.Interop.Excel

    Public Class Range
        Implements IEnumerable

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        Friend ReadOnly FormulasOnly As Boolean
        ' Rows(...) gives a range whose For Each goes through its rows, as in Excel; its Cells go through the cells.
        Friend ReadOnly ByRows As Boolean

        Friend Sub New(sheet As Worksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer, Optional formulasOnly As Boolean = False, Optional byRows As Boolean = False)
            If row1 < 1 OrElse col1 < 1 OrElse row2 > Calc.MaxRows OrElse col2 > Calc.MaxColumns Then Throw New COMException("Exception from HRESULT: 0x800A03EC", &H800A03EC)
            Me.Sheet = sheet
            Me.Row1 = row1
            Me.Col1 = col1
            Me.Row2 = row2
            Me.Col2 = col2
            Me.FormulasOnly = formulasOnly
            Me.ByRows = byRows
        End Sub

        Private ReadOnly Property IsSingle As Boolean
            Get
                Return Row1 = Row2 AndAlso Col1 = Col2
            End Get
        End Property

        ' The cells in row order: every cell of a small range, only the existing ones of a large one.
        Friend Iterator Function EachCell(Optional existingOnly As Boolean = False) As IEnumerable(Of CellData)
            If existingOnly OrElse FormulasOnly OrElse CLng(Row2 - Row1 + 1) * (Col2 - Col1 + 1) > 65536 Then
                For Each c In Sheet.CellMap.Values.Where(Function(x) x.Row >= Row1 AndAlso x.Row <= Row2 AndAlso x.Col >= Col1 AndAlso x.Col <= Col2 AndAlso
                                                             (Not FormulasOnly OrElse x.Ast IsNot Nothing)).OrderBy(Function(x) x.Row).ThenBy(Function(x) x.Col).ToList()
                    Yield c
                Next
            Else
                For r = Row1 To Row2
                    For c = Col1 To Col2
                        Yield Sheet.GetCell(r, c, True)
                    Next
                Next
            End If
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            If ByRows Then Return Enumerable.Range(Row1, Row2 - Row1 + 1).Select(Function(r) New Range(Sheet, r, Col1, r, Col2)).ToList().GetEnumerator()
            ' For Each on a range of more than 65536 cells yields only the cells present in the
            ' sheet's map, where Excel yields every cell.
            Return EachCell().Select(Function(c) New Range(Sheet, c.Row, c.Col, c.Row, c.Col)).ToList().GetEnumerator()
        End Function

        Public ReadOnly Property Count As Integer
            Get
                If FormulasOnly Then Return EachCell().Count()
                ' Count ignores ByRows: on a range from Rows() it gives the number of cells, where
                ' Excel gives the number of rows.
                Return CInt(CLng(Row2 - Row1 + 1) * (Col2 - Col1 + 1))
            End Get
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return Row1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Col1
            End Get
        End Property

        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return Sheet
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True) As String
            Get
                Dim text = Calc.CellName(Row1, Col1, RowAbsolute, ColumnAbsolute)
                If Not IsSingle Then text &= ":" & Calc.CellName(Row2, Col2, RowAbsolute, ColumnAbsolute)
                Return text
            End Get
        End Property

        ' One cell: its value; several: a 1-based Object(rows, columns). Errors read as their text.
        Public Property Value(Optional RangeValueDataType As Object = Nothing) As Object
            Get
                If IsSingle Then Return Calc.Outward(Sheet.GetCell(Row1, Col1, False)?.Value)
                Dim data = CType(Array.CreateInstance(GetType(Object), {Row2 - Row1 + 1, Col2 - Col1 + 1}, {1, 1}), Object(,))
                For Each c In EachCell(True)
                    data(c.Row - Row1 + 1, c.Col - Col1 + 1) = Calc.Outward(c.Value)
                Next
                Return data
            End Get
            Set(value As Object)
                Calc.SetEntries(Me, value)
            End Set
        End Property

        Public Property Value2 As Object
            Get
                ' Value2 reads the same as Value here; in Excel, Value2 gives dates and currency
                ' as Double where Value gives Date and Decimal.
                Return Value
            End Get
            Set(value As Object)
                Calc.SetEntries(Me, value)
            End Set
        End Property

        ' All four formula properties take and give A1-style text; setting text starting with "=" enters a formula.
        Public Property Formula As Object
            Get
                Dim c = Sheet.GetCell(Row1, Col1, False)
                If c?.Formula IsNot Nothing Then Return c.Formula
                Return Calc.TextOf(c?.Value)
            End Get
            Set(value As Object)
                Calc.SetEntries(Me, value)
            End Set
        End Property

        Public Property FormulaR1C1 As Object
            Get
                Return Formula
            End Get
            Set(value As Object)
                Calc.SetEntries(Me, value)
            End Set
        End Property

        Public Property Formula2 As Object
            Get
                Return Formula
            End Get
            Set(value As Object)
                Calc.SetEntries(Me, value)
            End Set
        End Property

        Public Property Formula2R1C1 As Object
            Get
                Return Formula
            End Get
            Set(value As Object)
                Calc.SetEntries(Me, value)
            End Set
        End Property

        Public ReadOnly Property HasFormula As Boolean
            Get
                Return Sheet.GetCell(Row1, Col1, False)?.Formula IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property Text As Object
            Get
                Return Calc.TextOf(Sheet.GetCell(Row1, Col1, False)?.Value, True)
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public Function Offset(Optional RowOffset As Object = 0, Optional ColumnOffset As Object = 0) As Range
            Return New Range(Sheet, Row1 + CInt(RowOffset), Col1 + CInt(ColumnOffset), Row2 + CInt(RowOffset), Col2 + CInt(ColumnOffset))
        End Function

        ' An address relative to this range's top-left cell ("A1" is that cell).
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim area = Sheet.Book.App.Range(If(TypeOf Cell1 Is String, Calc.ParseAddress(Sheet, CStr(Cell1)), Cell1),
                                            If(TypeOf Cell2 Is String, Calc.ParseAddress(Sheet, CStr(Cell2)), Cell2))
            Return area.Offset(Row1 - 1, Col1 - 1)
        End Function

        ' Cells(row, column) relative to the top-left cell; Cells(n) counts along the rows; Cells() is the range.
        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                If Calc.IsMissing(RowIndex) AndAlso Calc.IsMissing(ColumnIndex) Then Return If(ByRows, New Range(Sheet, Row1, Col1, Row2, Col2, FormulasOnly), Me)
                Dim r As Integer, c As Integer
                If Calc.IsMissing(ColumnIndex) Then
                    Dim width = Col2 - Col1 + 1
                    r = Row1 + (CInt(RowIndex) - 1) \ width
                    c = Col1 + (CInt(RowIndex) - 1) Mod width
                Else
                    r = Row1 + CInt(RowIndex) - 1
                    c = Col1 + CInt(ColumnIndex) - 1
                End If
                Return New Range(Sheet, r, c, r, c)
            End Get
        End Property

        Public ReadOnly Property Rows(Optional RowIndex As Object = Nothing) As Range
            Get
                If Calc.IsMissing(RowIndex) Then Return New Range(Sheet, Row1, Col1, Row2, Col2, FormulasOnly, True)
                Dim r = Row1 + CInt(RowIndex) - 1
                Return New Range(Sheet, r, Col1, r, Col2, False, True)
            End Get
        End Property

        Public ReadOnly Property Columns(Optional ColumnIndex As Object = Nothing) As Range
            Get
                ' Excel's Columns collection enumerates whole columns and counts them. Here
                ' Columns() gives this range itself, so For Each goes through its cells and Count
                ' gives the number of cells.
                If Calc.IsMissing(ColumnIndex) Then Return Me
                Dim c = Col1 + CInt(ColumnIndex) - 1
                Return New Range(Sheet, Row1, c, Row2, c)
            End Get
        End Property

        ' The block around this range bounded by empty rows and columns.
        Public ReadOnly Property CurrentRegion As Range
            Get
                Dim r1 = Row1, c1 = Col1, r2 = Row2, c2 = Col2
                Dim grown = True
                While grown
                    grown = False
                    Dim top = Math.Max(1, r1 - 1), bottom = Math.Min(Calc.MaxRows, r2 + 1)
                    Dim left = Math.Max(1, c1 - 1), right = Math.Min(Calc.MaxColumns, c2 + 1)
                    For Each c In Sheet.CellMap.Values.Where(Function(x) x.Value IsNot Nothing AndAlso x.Row >= top AndAlso x.Row <= bottom AndAlso x.Col >= left AndAlso x.Col <= right)
                        If c.Row < r1 OrElse c.Row > r2 OrElse c.Col < c1 OrElse c.Col > c2 Then
                            r1 = Math.Min(r1, c.Row) : r2 = Math.Max(r2, c.Row)
                            c1 = Math.Min(c1, c.Col) : c2 = Math.Max(c2, c.Col)
                            grown = True
                        End If
                    Next
                End While
                Return New Range(Sheet, r1, c1, r2, c2)
            End Get
        End Property

        ' Copies the values (not the formulas) for the next Worksheet.Paste.
        Public Function Copy() As Object
            Dim data(Row2 - Row1, Col2 - Col1) As Object
            For Each c In EachCell(True)
                data(c.Row - Row1, c.Col - Col1) = c.Value
            Next
            Sheet.Book.App.Clipboard = data
            Return True
        End Function

        Public Function ClearFormats() As Object
            For Each c In EachCell(True)
                c.ColorIndex = Nothing
            Next
            Return True
        End Function

        ' Stands in for the Insert Function dialog: Application.NextWizardAnswer says whether it was accepted.
        Public Function FunctionWizard() As Object
            Dim accepted = Application.NextWizardAnswer
            Application.NextWizardAnswer = True
            If accepted Then Calc.Recalculate(EachCell(True).Where(Function(c) c.Ast IsNot Nothing).ToList())
            Return accepted
        End Function

        ' Stand-in hook as much as an Excel member: the host selects cells this way; the sheet becomes active.
        Public Function [Select]() As Object
            Sheet.Selection = New Range(Sheet, Row1, Col1, Row2, Col2)
            Sheet.Book.ActiveSheet = Sheet
            Sheet.Book.App.ActiveBook = Sheet.Book
            Return True
        End Function

        Public Function SpecialCells(Type As XlCellType) As Range
            ' The Type argument is ignored: every call gives the formula cells, which Excel does
            ' only for xlCellTypeFormulas. The result is this whole rectangle flagged
            ' FormulasOnly, so its Address, Row and Column describe the rectangle rather than the
            ' areas Excel would list.
            Dim found As New Range(Sheet, Row1, Col1, Row2, Col2, True)
            If Not found.EachCell().Any() Then Throw New COMException("No cells were found.", &H800A03EC)
            Return found
        End Function

        ' Replaces in formulas (and text constants) and enters each changed cell again, which recalculates it.
        Public Function Replace(What As Object, Replacement As Object, Optional LookAt As Object = Nothing, Optional SearchOrder As Object = Nothing,
                                Optional MatchCase As Object = Nothing, Optional MatchByte As Object = Nothing,
                                Optional SearchFormat As Object = Nothing, Optional ReplaceFormat As Object = Nothing) As Boolean
            Dim pattern = Regex.Escape(CStr(What))
            If Not Calc.IsMissing(LookAt) AndAlso CInt(LookAt) <> XlLookAt.xlPart Then pattern = "^" & pattern & "$"
            Dim options = If(Not Calc.IsMissing(MatchCase) AndAlso CBool(MatchCase), RegexOptions.None, RegexOptions.IgnoreCase)
            Dim changed As New List(Of CellData)
            For Each c In EachCell(True)
                Dim text As String = If(c.Formula, TryCast(c.Value, String))
                If text IsNot Nothing AndAlso Regex.IsMatch(text, pattern, options) Then
                    Calc.SetEntry(c, Regex.Replace(text, pattern, CStr(Replacement).Replace("$", "$$"), options))
                    changed.Add(c)
                End If
            Next
            Calc.Recalculate(changed)
            Return True
        End Function

    End Class

    Public Class Font

        Private ReadOnly _range As Range

        Friend Sub New(range As Range)
            _range = range
        End Sub

        ' -4105 is Excel's automatic colour.
        Public Property ColorIndex As Object
            Get
                ' Only the top-left cell is read; Excel gives Null when the cells of the range
                ' differ in colour.
                Return If(_range.Sheet.GetCell(_range.Row1, _range.Col1, False)?.ColorIndex, -4105)
            End Get
            Set(value As Object)
                For Each c In _range.EachCell()
                    c.ColorIndex = value
                Next
            End Set
        End Property

    End Class

End Namespace
