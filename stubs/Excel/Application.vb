' Stand-in for the Excel application (Microsoft.Office.Interop.Excel._Application, Application and RTD):
' workbooks held in memory, formulas evaluated by Calc, RTD servers reached by ProgId.
Namespace Microsoft.Office.Interop.Excel

    Public MustInherit Class _Application

        Friend ReadOnly BookList As New List(Of Workbook)
        Friend ActiveBook As Workbook
        Friend Clipboard As Object(,)
        Friend ReadOnly RtdServers As New RtdHost()
        Private _bookCount As Integer

        Friend Sub New()
            ' Starts with one workbook, Book1, already open, whereas Excel started through
            ' automation opens none.
            AddBook()
        End Sub

        Friend Function AddBook() As Workbook
            _bookCount += 1
            ActiveBook = New Workbook(Me, "Book" & _bookCount)
            BookList.Add(ActiveBook)
            Return ActiveBook
        End Function

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return ActiveBook
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return ActiveBook?.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                If ActiveBook Is Nothing Then Return Nothing
                Dim sel = ActiveBook.ActiveSheet.Selection
                ' This is always the top-left cell of the selection, whereas in Excel the active
                ' cell can be any cell within it.
                Return New Range(sel.Sheet, sel.Row1, sel.Col1, sel.Row1, sel.Col1)
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return ActiveBook?.ActiveSheet.Selection
            End Get
        End Property

        Public ReadOnly Property Application As Application
            Get
                Return DirectCast(Me, Application)
            End Get
        End Property

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return New Workbooks(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveBook?.Sheets
            End Get
        End Property

        Public ReadOnly Property WorksheetFunction As WorksheetFunction
            Get
                Return New WorksheetFunction(Me)
            End Get
        End Property

        Public ReadOnly Property RTD As RTD
            Get
                Return New RTD(Me)
            End Get
        End Property

        Public Property DisplayAlerts As Boolean = True

        Public Property StatusBar As Object = False

        ''' <summary>
        ''' Version and Build are fixed values here, whereas Excel reports those of the installed
        ''' copy.
        ''' </summary>
        Public ReadOnly Property Version As String
            Get
                Return "16.0"
            End Get
        End Property

        Public ReadOnly Property Build As Integer
            Get
                Return 4266
            End Get
        End Property

        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim first As Range = TryCast(Cell1, Range)
            If first Is Nothing Then first = Calc.ParseAddress(ActiveBook.ActiveSheet, CStr(Cell1))
            If Cell2 Is Nothing Then Return first
            Dim second As Range = TryCast(Cell2, Range)
            If second Is Nothing Then second = Calc.ParseAddress(first.Sheet, CStr(Cell2))
            Return New Range(first.Sheet, Math.Min(first.Row1, second.Row1), Math.Min(first.Col1, second.Col1),
                             Math.Max(first.Row2, second.Row2), Math.Max(first.Col2, second.Col2))
        End Function

        Public Function Evaluate(Name As Object) As Object
            ' A reference such as "A1" gives its value, or an array for a block of cells, where
            ' Excel gives a Range; errors come back as their text, not as Excel interop's Int32
            ' error codes.
            Return Calc.EvaluateText(ActiveBook.ActiveSheet, CStr(Name))
        End Function

        Public Sub CalculateFull()
            Calc.Recalculate(BookList.SelectMany(Function(b) b.SheetList).SelectMany(Function(s) s.CellMap.Values).Where(Function(c) c.Ast IsNot Nothing).ToList())
        End Sub

    End Class

    <ProgId("Excel.Application")>
    Public Class Application
        Inherits _Application

        Friend Shared ReadOnly Functions As New Dictionary(Of String, Func(Of Object(), Object))(StringComparer.OrdinalIgnoreCase)
        <ThreadStatic> Friend Shared Caller As Range

        Public Sub New()
        End Sub

        ' Stand-in hook, not an Excel member: the host registers a worksheet function; the evaluator calls
        ' fn with the evaluated arguments (only those written in the formula; the callee fills optionals).
        Public Shared Sub RegisterFunction(name As String, fn As Func(Of Object(), Object))
            Functions(name) = fn
        End Sub

        ' Stand-in hook, not an Excel member: the cell whose formula is being evaluated, Nothing otherwise.
        Public Shared ReadOnly Property CallerCell As Range
            Get
                Return Caller
            End Get
        End Property

        ' Stand-in hook, not an Excel member: what the next Range.FunctionWizard() returns
        ' (True = accepted, the cell is recalculated; False = cancelled). Resets to True after each wizard.
        Public Shared Property NextWizardAnswer As Boolean = True

    End Class

    Public Class RTD

        Private ReadOnly _app As _Application

        Friend Sub New(app As _Application)
            _app = app
        End Sub

        Public Sub RestartServers()
            _app.RtdServers.Restart()
        End Sub

    End Class

End Namespace
