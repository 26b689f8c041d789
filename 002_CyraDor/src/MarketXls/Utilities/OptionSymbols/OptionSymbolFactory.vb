Namespace Global.MarketXls.Utilities.OptionSymbols

    ''' <summary>
    ''' Builds option symbols in the formats of OptionSymbolFormat.All, named by code (QM, YF, CS...).
    ''' </summary>
    Public Class OptionSymbolFactory

        ''' <summary>
        ''' The contract written in the format named by format.
        ''' </summary>
        Public Function Create(underlying As String, expiry As Date, type As OptionSymbolType, strike As Double, format As String) As Object
            Return New OptionSymbol With {.Underlying = underlying, .Expiry = expiry, .Type = type, .Strike = strike, .Format = FindFormat(format)}
        End Function

        ''' <summary>
        ''' Reads optionSymbol, written in any of the formats, and gives it in the format named by format.
        ''' </summary>
        Public Function Create(optionSymbol As String, format As String) As Object
            Dim target = FindFormat(format)
            Dim text = If(optionSymbol, "").Trim().ToUpperInvariant()
            For Each known In OptionSymbolFormat.All
                Dim contract = known.TryRead(text)
                If contract IsNot Nothing Then
                    contract.Format = target
                    Return contract
                End If
            Next
            Throw New FormatException(String.Format("""{0}"" is not an option symbol in any supported format.", optionSymbol))
        End Function

        Private Shared Function FindFormat(code As String) As OptionSymbolFormat
            Dim found = OptionSymbolFormat.All.FirstOrDefault(Function(f) f.Codes.Contains(If(code, "").ToUpperInvariant()))
            If found Is Nothing Then
                Throw New ArgumentException(String.Format("Unknown option symbol format ""{0}"". Known formats: {1}.",
                                                          code, String.Join(", ", OptionSymbolFormat.All.SelectMany(Function(f) f.Codes))))
            End If
            Return found
        End Function

    End Class

End Namespace
