' Part of the Excel stand-in (no Excel type): the cells' storage, value conversions and recalculation.
Namespace Microsoft.Office.Interop.Excel

    Friend Class CellData
        Friend Sheet As Worksheet
        Friend Row, Col As Integer
        Friend Value As Object
        Friend Formula As String
        Friend Ast As Node
        Friend Refs As List(Of Node)
        Friend ColorIndex As Object
    End Class

    ' An error value such as #VALUE!; Range.Value and Text give its text.
    Friend Class CellError
        Friend ReadOnly Text As String

        Friend Sub New(text As String)
            Me.Text = text
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    Friend Module Calc

        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384
        Private ReadOnly Pending As New HashSet(Of CellData)

        Friend Function IsMissing(o As Object) As Boolean
            Return o Is Nothing OrElse TypeOf o Is System.Reflection.Missing
        End Function

        Friend Function ColumnName(col As Integer) As String
            Dim name = ""
            While col > 0
                name = ChrW(AscW("A"c) + (col - 1) Mod 26) & name
                col = (col - 1) \ 26
            End While
            Return name
        End Function

        Friend Function ColumnNumber(letters As String) As Integer
            Dim col = 0
            For Each ch In letters.ToUpperInvariant()
                col = col * 26 + AscW(ch) - AscW("A"c) + 1
            Next
            Return col
        End Function

        Friend Function CellName(row As Integer, col As Integer, Optional rowAbsolute As Boolean = False, Optional columnAbsolute As Boolean = False) As String
            Return If(columnAbsolute, "$", "") & ColumnName(col) & If(rowAbsolute, "$", "") & row
        End Function

        ' "A1", "$A$1:B3", optionally "Sheet1!" or "'My sheet'!" in front.
        Friend Function ParseAddress(sheet As Worksheet, text As String) As Range
            ' Takes only A1-style addresses with at most three column letters and does not refuse
            ' places off the sheet, such as row 0; Excel also takes defined names and throws for
            ' addresses beyond the sheet.
            Dim m = Regex.Match(text.Trim(), "^(?:(?:'((?:[^']|'')+)'|([^!]+))!)?\$?([A-Za-z]{1,3})\$?(\d+)(?::\$?([A-Za-z]{1,3})\$?(\d+))?$")
            If Not m.Success Then Throw New COMException("Exception from HRESULT: 0x800A03EC", &H800A03EC)
            If m.Groups(1).Success OrElse m.Groups(2).Success Then
                Dim name = If(m.Groups(1).Success, m.Groups(1).Value.Replace("''", "'"), m.Groups(2).Value)
                sheet = sheet.Book.FindSheet(name)
                If sheet Is Nothing Then Throw New COMException("Exception from HRESULT: 0x800A03EC", &H800A03EC)
            End If
            Dim r1 = CInt(m.Groups(4).Value), c1 = ColumnNumber(m.Groups(3).Value)
            If Not m.Groups(5).Success Then Return New Range(sheet, r1, c1, r1, c1)
            Dim r2 = CInt(m.Groups(6).Value), c2 = ColumnNumber(m.Groups(5).Value)
            Return New Range(sheet, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function

        Friend Function Outward(v As Object) As Object
            Return If(TypeOf v Is CellError, v.ToString(), v)
        End Function

        ' The text a value shows as (display) or joins with & (dates as serial numbers then).
        Friend Function TextOf(v As Object, Optional display As Boolean = False) As String
            If v Is Nothing Then Return ""
            If TypeOf v Is Boolean Then Return If(CBool(v), "TRUE", "FALSE")
            If TypeOf v Is Date Then
                If Not display Then Return TextOf(CDate(v).ToOADate())
                Return If(CDate(v).TimeOfDay = TimeSpan.Zero, CDate(v).ToShortDateString(), CDate(v).ToString("g"))
            End If
            If TypeOf v Is Double Then Return CDbl(v).ToString("G15", CultureInfo.CurrentCulture)
            Return v.ToString()
        End Function

        ' A value as a cell keeps it: numbers as Double, numeric or TRUE/FALSE text converted as typed-in text is.
        Friend Function Normalize(v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            If TypeOf v Is ErrorWrapper Then Return ErrorFromCode(DirectCast(v, ErrorWrapper).ErrorCode)
            If TypeOf v Is Range Then Return DirectCast(v, Range).Sheet.GetCell(DirectCast(v, Range).Row1, DirectCast(v, Range).Col1, False)?.Value
            If TypeOf v Is Array Then
                Dim a = DirectCast(v, Array)
                If a.Length = 0 Then Return Nothing
                Return Normalize(a.GetValue(Enumerable.Range(0, a.Rank).Select(Function(d) a.GetLowerBound(d)).ToArray()))
            End If
            Select Case Type.GetTypeCode(v.GetType())
                Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                     TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                    Return CDbl(v)
                Case TypeCode.Boolean, TypeCode.DateTime
                    Return v
                Case TypeCode.Char, TypeCode.String
                    Return CStr(v)
            End Select
            If TypeOf v Is CellError Then Return v
            Return v.ToString()
        End Function

        Friend Function ErrorFromCode(code As Integer) As CellError
            Select Case code + 2146828288
                Case 2000 : Return New CellError("#NULL!")
                Case 2007 : Return New CellError("#DIV/0!")
                Case 2023 : Return New CellError("#REF!")
                Case 2029 : Return New CellError("#NAME?")
                Case 2036 : Return New CellError("#NUM!")
                Case 2042 : Return New CellError("#N/A")
            End Select
            Return New CellError("#VALUE!")
        End Function

        ' Stores what was typed or assigned, without calculating: "=..." is a formula.
        Friend Sub SetEntry(cell As CellData, value As Object)
            cell.Formula = Nothing
            cell.Ast = Nothing
            cell.Refs = Nothing
            cell.Value = Nothing
            Dim text = TryCast(value, String)
            If text IsNot Nothing AndAlso text.Length > 1 AndAlso text.StartsWith("=") Then
                cell.Formula = text
                cell.Refs = New List(Of Node)
                Try
                    cell.Ast = Parser.Parse(text.Substring(1), cell.Refs)
                Catch ex As FormatException
                    ' Excel refuses such an entry; here the cell keeps it and shows #NAME?.
                    cell.Ast = New Node With {.Kind = "e"c, .Value = "#NAME?"}
                End Try
            ElseIf text IsNot Nothing Then
                Dim number As Double
                If text = "" Then
                    cell.Value = Nothing
                ElseIf Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, number) Then
                    cell.Value = number
                ElseIf text.Equals("TRUE", StringComparison.OrdinalIgnoreCase) OrElse text.Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then
                    cell.Value = text.Equals("TRUE", StringComparison.OrdinalIgnoreCase)
                Else
                    cell.Value = text
                End If
            Else
                cell.Value = Normalize(value)
            End If
        End Sub

        ' Fills a range from one value or a 2-D (or 1-D, one row) array, then recalculates.
        Friend Sub SetEntries(target As Range, value As Object)
            Dim changed As New List(Of CellData)
            Dim a = TryCast(value, Array)
            For r = target.Row1 To target.Row2
                For c = target.Col1 To target.Col2
                    Dim item = value
                    If a IsNot Nothing AndAlso a.Rank = 2 Then
                        Dim i = a.GetLowerBound(0) + r - target.Row1, j = a.GetLowerBound(1) + c - target.Col1
                        item = If(i <= a.GetUpperBound(0) AndAlso j <= a.GetUpperBound(1), a.GetValue(i, j), New CellError("#N/A"))
                    ElseIf a IsNot Nothing AndAlso a.Rank = 1 Then
                        Dim j = a.GetLowerBound(0) + c - target.Col1
                        item = If(j <= a.GetUpperBound(0), a.GetValue(j), New CellError("#N/A"))
                    End If
                    Dim cell = target.Sheet.GetCell(r, c, True)
                    SetEntry(cell, item)
                    changed.Add(cell)
                Next
            Next
            Recalculate(changed)
        End Sub

        ' Calculates the formula cells among these and every formula that depends on them, each after what it reads.
        Friend Sub Recalculate(cells As List(Of CellData))
            Dim all As New HashSet(Of CellData)(cells)
            Dim queue As New Queue(Of CellData)(cells)
            Dim formulas = cells.SelectMany(Function(c) c.Sheet.Book.App.BookList).Distinct().
                SelectMany(Function(b) b.SheetList).SelectMany(Function(s) s.CellMap.Values).Where(Function(c) c.Refs IsNot Nothing).ToList()
            While queue.Count > 0
                Dim changed = queue.Dequeue()
                For Each f In formulas
                    If Not all.Contains(f) AndAlso f.Refs.Any(Function(n) Refers(f, n, changed)) Then
                        all.Add(f)
                        queue.Enqueue(f)
                    End If
                Next
            End While
            Dim toDo = all.Where(Function(c) c.Ast IsNot Nothing).ToList()
            For Each c In toDo
                Pending.Add(c)
            Next
            Try
                For Each c In toDo
                    If Pending.Contains(c) Then Calculate(c)
                Next
            Finally
                Pending.ExceptWith(toDo)
            End Try
        End Sub

        Private Function Refers(formulaCell As CellData, n As Node, target As CellData) As Boolean
            Dim sheet = If(n.SheetName Is Nothing, formulaCell.Sheet, formulaCell.Sheet.Book.FindSheet(n.SheetName))
            Return sheet Is target.Sheet AndAlso target.Row >= n.Row1 AndAlso target.Row <= n.Row2 AndAlso target.Col >= n.Col1 AndAlso target.Col <= n.Col2
        End Function

        Private Sub Calculate(cell As CellData)
            Pending.Remove(cell)
            Dim saved = Application.Caller
            Application.Caller = New Range(cell.Sheet, cell.Row, cell.Col, cell.Row, cell.Col)
            Try
                ' A formula never shows an empty value: Excel shows 0.
                cell.Value = If(Normalize(Eval(cell.Ast, cell.Sheet)), 0.0)
            Finally
                Application.Caller = saved
            End Try
        End Sub

        ' The value a formula sees in a cell: calculated first if it waits in this recalculation.
        Private Function CellValue(sheet As Worksheet, row As Integer, col As Integer) As Object
            Dim cell = sheet.GetCell(row, col, False)
            If cell Is Nothing Then Return Nothing
            If Pending.Contains(cell) Then Calculate(cell)
            Return cell.Value
        End Function

        ' Application.Evaluate: a formula with or without "=", outside any cell; errors give their text.
        Friend Function EvaluateText(sheet As Worksheet, text As String) As Object
            If text.StartsWith("=") Then text = text.Substring(1)
            Dim saved = Application.Caller
            Application.Caller = Nothing
            Try
                Dim result = Eval(Parser.Parse(text, New List(Of Node)), sheet)
                Return If(TypeOf result Is Array, result, Outward(Normalize(result)))
            Catch ex As FormatException
                Return "#NAME?"
            Finally
                Application.Caller = saved
            End Try
        End Function

        Private Function Eval(n As Node, sheet As Worksheet) As Object
            Select Case n.Kind
                Case "v"c
                    Return n.Value
                Case "m"c
                    Return Nothing
                Case "e"c
                    Return New CellError(CStr(n.Value))
                Case "r"c
                    Dim target = If(n.SheetName Is Nothing, sheet, sheet.Book.FindSheet(n.SheetName))
                    If target Is Nothing Then Return New CellError("#REF!")
                    If n.Row1 = n.Row2 AndAlso n.Col1 = n.Col2 Then Return CellValue(target, n.Row1, n.Col1)
                    Dim data = CType(Array.CreateInstance(GetType(Object), {n.Row2 - n.Row1 + 1, n.Col2 - n.Col1 + 1}, {1, 1}), Object(,))
                    For r = n.Row1 To n.Row2
                        For c = n.Col1 To n.Col2
                            data(r - n.Row1 + 1, c - n.Col1 + 1) = Outward(CellValue(target, r, c))
                        Next
                    Next
                    Return data
                Case "-"c
                    Dim v = Number(Eval(n.Args(0), sheet))
                    Return If(TypeOf v Is CellError, v, -CDbl(v))
                Case "o"c
                    Dim left = Eval(n.Args(0), sheet), right = Eval(n.Args(1), sheet)
                    If CStr(n.Value) = "&" Then
                        If TypeOf left Is CellError Then Return left
                        If TypeOf right Is CellError Then Return right
                        If TypeOf left Is Array OrElse TypeOf right Is Array Then Return New CellError("#VALUE!")
                        Return TextOf(Normalize(left)) & TextOf(Normalize(right))
                    End If
                    left = Number(left)
                    If TypeOf left Is CellError Then Return left
                    right = Number(right)
                    If TypeOf right Is CellError Then Return right
                    Select Case CStr(n.Value)
                        Case "+" : Return CDbl(left) + CDbl(right)
                        Case "-" : Return CDbl(left) - CDbl(right)
                        Case "*" : Return CDbl(left) * CDbl(right)
                        Case Else
                            If CDbl(right) = 0 Then Return New CellError("#DIV/0!")
                            Return CDbl(left) / CDbl(right)
                    End Select
                Case Else
                    Dim args = n.Args.Select(Function(a) Eval(a, sheet)).ToArray()
                    ' An error in any argument is returned without calling the function, so no
                    ' function here ever sees an error value, unlike Excel's ISERROR or IFERROR.
                    Dim failed = args.FirstOrDefault(Function(a) TypeOf a Is CellError)
                    If failed IsNot Nothing Then Return failed
                    Return CallFunction(n.Name, args, sheet)
            End Select
        End Function

        Friend Function Number(v As Object) As Object
            If v Is Nothing Then Return 0.0
            If TypeOf v Is CellError Then Return v
            If TypeOf v Is Array Then Return New CellError("#VALUE!")
            v = Normalize(v)
            If TypeOf v Is Double Then Return v
            If TypeOf v Is Boolean Then Return If(CBool(v), 1.0, 0.0)
            If TypeOf v Is Date Then Return CDate(v).ToOADate()
            Dim d As Double
            If TypeOf v Is String AndAlso Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return d
            Return New CellError("#VALUE!")
        End Function

        Private Function CallFunction(name As String, args As Object(), sheet As Worksheet) As Object
            Try
                ' Of Excel's own functions, only RTD, TODAY, WEEKDAY and MROUND are built in; any
                ' other name gives #NAME? unless it was registered through
                ' Application.RegisterFunction.
                Select Case name.ToUpperInvariant()
                    Case "RTD"
                        ' RTD(progId, server, topic1, ...) as WorksheetFunction.RTD; #N/A where no class has the ProgId.
                        Try
                            Return sheet.Book.App.RtdServers.GetValue(TextOf(Normalize(args(0))), args.Skip(2).Select(Function(t) TextOf(Normalize(t))).ToArray())
                        Catch ex As COMException When ex.ErrorCode = &H800401F3
                            Return New CellError("#N/A")
                        End Try
                    Case "TODAY"
                        Return Date.Today.ToOADate()
                    Case "WEEKDAY"
                        Dim serial = Number(args(0))
                        If TypeOf serial Is CellError Then Return serial
                        Dim kind = If(args.Length > 1 AndAlso args(1) IsNot Nothing, CInt(Number(args(1))), 1)
                        Dim day = CInt(Date.FromOADate(CDbl(serial)).DayOfWeek)
                        ' Only return types 1, 2 and 3 are known; Excel also takes 11 to 17, which
                        ' give #NUM! here.
                        Select Case kind
                            Case 1 : Return day + 1.0
                            Case 2 : Return ((day + 6) Mod 7) + 1.0
                            Case 3 : Return CDbl((day + 6) Mod 7)
                        End Select
                        Return New CellError("#NUM!")
                    Case "MROUND"
                        Dim value = Number(args(0)), multiple = Number(args(1))
                        If TypeOf value Is CellError Then Return value
                        If TypeOf multiple Is CellError Then Return multiple
                        If CDbl(multiple) = 0 Then Return 0.0
                        If Math.Sign(CDbl(value)) * Math.Sign(CDbl(multiple)) < 0 Then Return New CellError("#NUM!")
                        Return Math.Round(CDbl(value) / CDbl(multiple), MidpointRounding.AwayFromZero) * CDbl(multiple)
                End Select
                Dim fn As Func(Of Object(), Object) = Nothing
                If Not Application.Functions.TryGetValue(name, fn) Then Return New CellError("#NAME?")
                Return fn(args)
            Catch ex As Exception
                Return New CellError("#VALUE!")
            End Try
        End Function

    End Module

End Namespace
