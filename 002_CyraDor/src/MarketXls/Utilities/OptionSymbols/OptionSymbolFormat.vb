Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Global.MarketXls.Utilities.OptionSymbols

    ''' <summary>
    ''' One broker's convention for a US equity option symbol: the codes that name it, the pattern that reads it and
    ''' the writer. A pattern's groups: root; y (yy or yyyy); d; m with cp (C or P), or code (the OPRA month code, A-L
    ''' calls and M-X puts, which gives both); strike, divided by the format's strike scale.
    ''' </summary>
    Friend Class OptionSymbolFormat

        Public ReadOnly Codes As String()
        Public ReadOnly Write As Func(Of OptionSymbol, String)
        Private ReadOnly _pattern As Regex
        Private ReadOnly _strikeScale As Double

        Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
        Private Const YyMmDd As String = "(?<y>\d{2})(?<m>\d{2})(?<d>\d{2})"
        Private Const OsiTail As String = YyMmDd & "(?<cp>[CP])(?<strike>\d{8})$"
        Private Const DecimalStrike As String = "(?<strike>\d+(?:\.\d+)?)"

        ''' <summary>
        ''' The formats, in the order a symbol is read. Padded OSI comes before TradeStation, whose pattern a
        ''' five-letter root in padded OSI also fits.
        ''' </summary>
        Public Shared ReadOnly All As OptionSymbolFormat() = {
            New OptionSymbolFormat({"QM"}, "^@(?<root>[A-Z0-9.]{1,6}) *" & OsiTail, 1000,
                                   Function(o) "@" & Osi(o, 6, " "c)),
            New OptionSymbolFormat({"YF", "TRADIER"}, "^(?<root>[A-Z0-9.]{1,6})" & OsiTail, 1000,
                                   Function(o) Osi(o, 0, " "c)),
            New OptionSymbolFormat({"CS"}, "^(?<root>[A-Z0-9.]+) (?<m>\d{2})/(?<d>\d{2})/(?<y>\d{4}) " & DecimalStrike & " (?<cp>[CP])$", 1,
                                   Function(o) String.Format(Invariant, "{0} {1:MM/dd/yyyy} {2:0.00} {3}", o.Underlying, o.Expiry, o.Strike, CallPut(o))),
            New OptionSymbolFormat({"IB", "ON"}, "^(?<root>[A-Z0-9.]{1,6}) *" & OsiTail, 1000,
                                   Function(o) Osi(o, 6, " "c)),
            New OptionSymbolFormat({"TS", "ES"}, "^(?<root>[A-Z0-9.]+) " & YyMmDd & "(?<cp>[CP])" & DecimalStrike & "$", 1,
                                   Function(o) String.Format(Invariant, "{0} {1:yyMMdd}{2}{3:0.###}", o.Underlying, o.Expiry, CallPut(o), o.Strike)),
            New OptionSymbolFormat({"TDA"}, "^(?<root>[A-Z0-9.]+)_(?<m>\d{2})(?<d>\d{2})(?<y>\d{2})(?<cp>[CP])" & DecimalStrike & "$", 1,
                                   Function(o) String.Format(Invariant, "{0}_{1:MMddyy}{2}{3:0.###}", o.Underlying, o.Expiry, CallPut(o), o.Strike)),
            New OptionSymbolFormat({"ET"}, "^(?<root>[A-Z0-9.]{1,6}?)-*" & OsiTail, 1000,
                                   Function(o) Osi(o, 6, "-"c)),
            New OptionSymbolFormat({"MS"}, "^(?<root>[A-Z0-9]+?)(?<code>[A-X])(?<d>\d{2})(?<y>\d{2})(?<strike>\d{5,})\.U$", 100,
                                   Function(o) String.Format(Invariant, "{0}{1}{2:ddyy}{3:00000}.U", o.Underlying,
                                                             ChrW(AscW("A"c) + o.Expiry.Month - 1 + If(o.Type = OptionSymbolType.Call, 0, 12)), o.Expiry, Math.Round(o.Strike * 100))),
            New OptionSymbolFormat({"TOS"}, "^\.(?<root>[A-Z0-9.]+?)" & YyMmDd & "(?<cp>[CP])" & DecimalStrike & "$", 1,
                                   Function(o) String.Format(Invariant, ".{0}{1:yyMMdd}{2}{3:0.###}", o.Underlying, o.Expiry, CallPut(o), o.Strike)),
            New OptionSymbolFormat({"BC"}, "^(?<root>[A-Z0-9.]+)\|(?<y>\d{4})(?<m>\d{2})(?<d>\d{2})\|" & DecimalStrike & "(?<cp>[CP])$", 1,
                                   Function(o) String.Format(Invariant, "{0}|{1:yyyyMMdd}|{2:0.00}{3}", o.Underlying, o.Expiry, o.Strike, CallPut(o)))
        }

        Private Sub New(codes As String(), pattern As String, strikeScale As Double, write As Func(Of OptionSymbol, String))
            Me.Codes = codes
            _pattern = New Regex(pattern)
            _strikeScale = strikeScale
            Me.Write = write
        End Sub

        ''' <summary>
        ''' The contract in text (upper case) written in this format, or Nothing.
        ''' </summary>
        Public Function TryRead(text As String) As OptionSymbol
            Dim m = _pattern.Match(text)
            If Not m.Success Then Return Nothing

            Dim month As Integer
            Dim type As OptionSymbolType
            Dim code = m.Groups("code").Value
            If code = "" Then
                month = CInt(m.Groups("m").Value)
                type = If(m.Groups("cp").Value = "C", OptionSymbolType.Call, OptionSymbolType.Put)
            Else
                month = (AscW(code) - AscW("A"c)) Mod 12 + 1
                type = If(code < "M", OptionSymbolType.Call, OptionSymbolType.Put)
            End If
            Dim year = CInt(m.Groups("y").Value)
            If year < 100 Then year += 2000

            Dim expiry As Date
            If Not Date.TryParseExact(String.Format("{0:0000}{1:00}{2}", year, month, m.Groups("d").Value), "yyyyMMdd", Invariant, DateTimeStyles.None, expiry) Then
                Return Nothing
            End If
            Return New OptionSymbol With {.Underlying = m.Groups("root").Value, .Expiry = expiry, .Type = type,
                                          .Strike = Double.Parse(m.Groups("strike").Value, Invariant) / _strikeScale}
        End Function

        ''' <summary>
        ''' OSI: the root padded with pad to width, yyMMdd, C or P, the strike times 1000 in eight digits.
        ''' </summary>
        Private Shared Function Osi(o As OptionSymbol, width As Integer, pad As Char) As String
            Return String.Format(Invariant, "{0}{1:yyMMdd}{2}{3:00000000}", o.Underlying.PadRight(width, pad), o.Expiry, CallPut(o), Math.Round(o.Strike * 1000))
        End Function

        Private Shared Function CallPut(o As OptionSymbol) As String
            Return If(o.Type = OptionSymbolType.Call, "C", "P")
        End Function

    End Class

End Namespace
