' Part of the Excel stand-in (no Excel type): reads formula text into a tree for Calc.
Namespace Microsoft.Office.Interop.Excel

    ' Kind: "v" literal, "m" missing argument, "e" error, "r" reference, "-" negation, "o" operator, "f" function call.
    Friend Class Node
        Friend Kind As Char
        Friend Value As Object
        Friend Name As String
        Friend Args As New List(Of Node)
        Friend SheetName As String
        Friend Row1, Col1, Row2, Col2 As Integer
    End Class

    ' expr := term {("+"|"-"|"&") term} with & lowest; term := unary {("*"|"/") unary}; unary := "-" unary | primary.
    Friend Class Parser

        Private Shared ReadOnly CellPattern As New Regex("\G\$?([A-Za-z]{1,3})\$?(\d+)(?![A-Za-z0-9_.(!])")
        Private Shared ReadOnly NamePattern As New Regex("\G[A-Za-z_][A-Za-z0-9_.]*")
        Private Shared ReadOnly NumberPattern As New Regex("\G(\d+\.?\d*|\.\d+)([eE][+-]?\d+)?")
        Private ReadOnly _text As String
        Private ReadOnly _refs As List(Of Node)
        Private _pos As Integer

        Private Sub New(text As String, refs As List(Of Node))
            _text = text
            _refs = refs
        End Sub

        ' Throws FormatException on text it cannot read; refs receives every reference found.
        Friend Shared Function Parse(text As String, refs As List(Of Node)) As Node
            Dim p As New Parser(text, refs)
            Dim n = p.Concatenation()
            If p.Peek() <> ControlChars.NullChar Then Throw New FormatException()
            Return n
        End Function

        Private Function Peek() As Char
            While _pos < _text.Length AndAlso Char.IsWhiteSpace(_text(_pos))
                _pos += 1
            End While
            Return If(_pos < _text.Length, _text(_pos), ControlChars.NullChar)
        End Function

        Private Sub Expect(ch As Char)
            If Peek() <> ch Then Throw New FormatException()
            _pos += 1
        End Sub

        Private Shared Function Operation(op As Char, left As Node, right As Node) As Node
            Dim n As New Node With {.Kind = "o"c, .Value = op.ToString()}
            n.Args.Add(left)
            n.Args.Add(right)
            Return n
        End Function

        ''' <summary>
        ''' Excel's comparison operators (=, &lt;&gt;, &lt;, &gt;, &lt;=, &gt;=), which rank below
        ''' &amp;, and its ^ and % operators have no rule in this grammar, so a formula that uses
        ''' them throws FormatException here.
        ''' </summary>
        Private Function Concatenation() As Node
            Dim n = Sum()
            While Peek() = "&"c
                _pos += 1
                n = Operation("&"c, n, Sum())
            End While
            Return n
        End Function

        Private Function Sum() As Node
            Dim n = Product()
            While Peek() = "+"c OrElse Peek() = "-"c
                Dim op = _text(_pos)
                _pos += 1
                n = Operation(op, n, Product())
            End While
            Return n
        End Function

        Private Function Product() As Node
            Dim n = Unary()
            While Peek() = "*"c OrElse Peek() = "/"c
                Dim op = _text(_pos)
                _pos += 1
                n = Operation(op, n, Unary())
            End While
            Return n
        End Function

        Private Function Unary() As Node
            If Peek() = "+"c Then
                _pos += 1
                Return Unary()
            End If
            If Peek() = "-"c Then
                _pos += 1
                Dim n As New Node With {.Kind = "-"c}
                n.Args.Add(Unary())
                Return n
            End If
            Return Primary()
        End Function

        Private Function Primary() As Node
            Dim ch = Peek()
            If ch = "("c Then
                _pos += 1
                Dim inner = Concatenation()
                Expect(")"c)
                Return inner
            End If
            If ch = """"c Then
                Dim text As New StringBuilder()
                _pos += 1
                Do
                    If _pos >= _text.Length Then Throw New FormatException()
                    If _text(_pos) = """"c Then
                        If _pos + 1 < _text.Length AndAlso _text(_pos + 1) = """"c Then
                            text.Append(""""c)
                            _pos += 2
                            Continue Do
                        End If
                        _pos += 1
                        Exit Do
                    End If
                    text.Append(_text(_pos))
                    _pos += 1
                Loop
                Return New Node With {.Kind = "v"c, .Value = text.ToString()}
            End If
            Dim m = NumberPattern.Match(_text, _pos)
            If m.Success Then
                _pos += m.Length
                Return New Node With {.Kind = "v"c, .Value = Double.Parse(m.Value, CultureInfo.InvariantCulture)}
            End If
            If ch = "'"c Then
                Dim close = _text.IndexOf("'!", _pos + 1)
                If close < 0 Then Throw New FormatException()
                Dim sheetName = _text.Substring(_pos + 1, close - _pos - 1).Replace("''", "'")
                _pos = close + 2
                Return Reference(sheetName)
            End If
            If CellPattern.IsMatch(_text, _pos) Then Return Reference(Nothing)
            m = NamePattern.Match(_text, _pos)
            ' Text that Excel reads but this parser does not, such as error literals like #N/A,
            ' array constants in braces, or whole-column and whole-row references like A:A, throws
            ' FormatException here.
            If Not m.Success Then Throw New FormatException()
            _pos += m.Length
            If _pos < _text.Length AndAlso _text(_pos) = "!"c Then
                _pos += 1
                Return Reference(m.Value)
            End If
            If _pos < _text.Length AndAlso _text(_pos) = "("c Then
                _pos += 1
                Dim n As New Node With {.Kind = "f"c, .Name = m.Value}
                If Peek() = ")"c Then
                    _pos += 1
                    Return n
                End If
                Do
                    n.Args.Add(If(Peek() = ","c OrElse Peek() = ")"c, New Node With {.Kind = "m"c}, Concatenation()))
                    If Peek() = ")"c Then Exit Do
                    Expect(","c)
                Loop
                _pos += 1
                Return n
            End If
            If m.Value.Equals("TRUE", StringComparison.OrdinalIgnoreCase) Then Return New Node With {.Kind = "v"c, .Value = True}
            If m.Value.Equals("FALSE", StringComparison.OrdinalIgnoreCase) Then Return New Node With {.Kind = "v"c, .Value = False}
            ' Excel looks a bare name up among the workbook's defined names first; here every bare
            ' name other than TRUE or FALSE gives #NAME?.
            Return New Node With {.Kind = "e"c, .Value = "#NAME?"}
        End Function

        ' A1 or A1:B3 at the current position.
        Private Function Reference(sheetName As String) As Node
            Dim m = CellPattern.Match(_text, _pos)
            If Not m.Success Then Throw New FormatException()
            _pos += m.Length
            Dim n As New Node With {.Kind = "r"c, .SheetName = sheetName,
                .Row1 = CInt(m.Groups(2).Value), .Col1 = Calc.ColumnNumber(m.Groups(1).Value)}
            n.Row2 = n.Row1
            n.Col2 = n.Col1
            If _pos < _text.Length AndAlso _text(_pos) = ":"c Then
                m = CellPattern.Match(_text, _pos + 1)
                If Not m.Success Then Throw New FormatException()
                _pos += 1 + m.Length
                Dim r = CInt(m.Groups(2).Value), c = Calc.ColumnNumber(m.Groups(1).Value)
                n.Row2 = Math.Max(n.Row1, r) : n.Row1 = Math.Min(n.Row1, r)
                n.Col2 = Math.Max(n.Col1, c) : n.Col1 = Math.Min(n.Col1, c)
            End If
            If n.Row1 < 1 OrElse n.Row2 > Calc.MaxRows OrElse n.Col2 > Calc.MaxColumns Then Throw New FormatException()
            _refs.Add(n)
            Return n
        End Function

    End Class

End Namespace
