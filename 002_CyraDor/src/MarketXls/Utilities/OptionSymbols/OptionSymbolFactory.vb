Namespace Global.MarketXls.Utilities.OptionSymbols

    Public Class OptionSymbolFactory

        Public Function Create(underlying As String, expiry As Date, type As OptionSymbolType, strike As Double, format As String) As Object
            Throw New NotImplementedException("Option symbol formats come with the option symbols issue.")
        End Function

        Public Function Create(optionSymbol As String, format As String) As Object
            Throw New NotImplementedException("Option symbol formats come with the option symbols issue.")
        End Function

    End Class

End Namespace
