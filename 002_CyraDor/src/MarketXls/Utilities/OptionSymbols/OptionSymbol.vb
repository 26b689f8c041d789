Namespace Global.MarketXls.Utilities.OptionSymbols

    ''' <summary>
    ''' An option contract (underlying, expiry, call or put, strike) and the format its ToString() writes.
    ''' </summary>
    Public Class OptionSymbol

        Public Underlying As String
        Public Expiry As Date
        Public Type As OptionSymbolType
        Public Strike As Double
        Friend Format As OptionSymbolFormat

        Public Overrides Function ToString() As String
            Return Format.Write(Me)
        End Function

    End Class

End Namespace
