' Stand-in for Excel's Workbooks, Workbook, Sheets and Worksheet (Microsoft.Office.Interop.Excel), held in memory.
Namespace Microsoft.Office.Interop.Excel

    Public Class Workbooks

        Private ReadOnly _app As _Application

        Friend Sub New(app As _Application)
            _app = app
        End Sub

        Public Function Add() As Workbook
            Return _app.AddBook()
        End Function

        ' By index (1-based) or by name; a name with an extension also finds the book of that base name.
        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                Dim found As Workbook = Nothing
                If TypeOf Index Is String Then
                    Dim name As String = Index
                    found = _app.BookList.FirstOrDefault(Function(b) String.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase) OrElse
                                                             String.Equals(b.Name, Path.GetFileNameWithoutExtension(name), StringComparison.OrdinalIgnoreCase))
                ElseIf CInt(Index) >= 1 AndAlso CInt(Index) <= _app.BookList.Count Then
                    found = _app.BookList(CInt(Index) - 1)
                End If
                If found Is Nothing Then Throw New COMException("Invalid index.", &H8002000B)
                Return found
            End Get
        End Property

    End Class

    Public Class Workbook

        Friend ReadOnly App As _Application
        Friend ReadOnly SheetList As New List(Of Worksheet)
        Friend ActiveSheet As Worksheet
        Private _name As String

        Friend Sub New(app As _Application, name As String)
            Me.App = app
            _name = name
            ActiveSheet = New Worksheet(Me, "Sheet1")
            SheetList.Add(ActiveSheet)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Me)
            End Get
        End Property

        ' Only CSV is written: the active sheet's used range as shown, one line per row; the book takes the file's name.
        Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing, Optional CreateBackup As Object = Nothing)
            ' CreateBackup is ignored here, whereas Excel keeps a backup copy of the file when it
            ' is True.
            Dim used = ActiveSheet.UsedRange
            Dim text As New StringBuilder()
            For r = used.Row1 To used.Row2
                Dim fields As New List(Of String)
                For c = used.Col1 To used.Col2
                    Dim field = Calc.TextOf(ActiveSheet.GetCell(r, c, False)?.Value, True)
                    If field.IndexOfAny({","c, """"c, ControlChars.Cr, ControlChars.Lf}) >= 0 Then field = """" & field.Replace("""", """""") & """"
                    fields.Add(field)
                Next
                text.Append(String.Join(",", fields)).Append(ControlChars.CrLf)
            Next
            File.WriteAllText(CStr(Filename), text.ToString())
            _name = Path.GetFileName(CStr(Filename))
        End Sub

        Friend Function FindSheet(name As String) As Worksheet
            Return SheetList.FirstOrDefault(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Takes none of Excel's optional SaveChanges, Filename or RouteWorkbook arguments and
        ''' never asks about saving, whereas Excel can prompt before closing a changed book.
        ''' </summary>
        Public Sub Close()
            App.BookList.Remove(Me)
            If App.ActiveBook Is Me Then App.ActiveBook = App.BookList.LastOrDefault()
        End Sub

    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly _book As Workbook

        Friend Sub New(book As Workbook)
            _book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _book.SheetList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                Dim found As Worksheet = Nothing
                If TypeOf Index Is String Then
                    found = _book.FindSheet(CStr(Index))
                ElseIf CInt(Index) >= 1 AndAlso CInt(Index) <= _book.SheetList.Count Then
                    found = _book.SheetList(CInt(Index) - 1)
                End If
                If found Is Nothing Then Throw New COMException("Invalid index.", &H8002000B)
                Return found
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _book.SheetList.ToList().GetEnumerator()
        End Function

    End Class

    Public Class Worksheet

        Friend ReadOnly Book As Workbook
        Friend ReadOnly CellMap As New Dictionary(Of Long, CellData)
        Friend Selection As Range
        Private ReadOnly _name As String

        Friend Sub New(book As Workbook, name As String)
            Me.Book = book
            _name = name
            Selection = New Range(Me, 1, 1, 1, 1)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Parent As Workbook
            Get
                Return Book
            End Get
        End Property

        Public ReadOnly Property Cells(Optional RowIndex As Object = Nothing, Optional ColumnIndex As Object = Nothing) As Range
            Get
                Return New Range(Me, 1, 1, Calc.MaxRows, Calc.MaxColumns).Cells(RowIndex, ColumnIndex)
            End Get
        End Property

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return Book.App.Range(If(TypeOf Cell1 Is String, Calc.ParseAddress(Me, CStr(Cell1)), Cell1),
                                  If(TypeOf Cell2 Is String, Calc.ParseAddress(Me, CStr(Cell2)), Cell2))
        End Function

        ' The bounding box of the cells holding a value or formula; A1 on an empty sheet.
        Public ReadOnly Property UsedRange As Range
            Get
                ' Only values and formulas count here, whereas Excel's UsedRange also takes in
                ' cells that only carry formatting.
                Dim filled = CellMap.Values.Where(Function(c) c.Value IsNot Nothing OrElse c.Formula IsNot Nothing).ToList()
                If filled.Count = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, filled.Min(Function(c) c.Row), filled.Min(Function(c) c.Col),
                                 filled.Max(Function(c) c.Row), filled.Max(Function(c) c.Col))
            End Get
        End Property

        ' Pastes the values last copied (Range.Copy) at the selection, which then covers them.
        Public Sub Paste()
            Dim data = Book.App.Clipboard
            ' Returning quietly when nothing was copied differs from Excel, whose Worksheet.Paste
            ' fails with an error in that case.
            If data Is Nothing Then Return
            Dim target As New Range(Me, Selection.Row1, Selection.Col1,
                                    Selection.Row1 + data.GetLength(0) - 1, Selection.Col1 + data.GetLength(1) - 1)
            target.Value2 = data
            Selection = target
        End Sub

        Friend Function GetCell(row As Integer, col As Integer, create As Boolean) As CellData
            Dim key As Long = (CLng(row) - 1) * Calc.MaxColumns + col - 1
            Dim cell As CellData = Nothing
            If Not CellMap.TryGetValue(key, cell) AndAlso create Then
                cell = New CellData With {.Sheet = Me, .Row = row, .Col = col}
                CellMap(key) = cell
            End If
            Return cell
        End Function

    End Class

End Namespace
