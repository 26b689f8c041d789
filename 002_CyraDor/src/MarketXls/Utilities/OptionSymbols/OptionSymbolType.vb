Namespace Global.MarketXls.Utilities.OptionSymbols

    ''' <summary>
    ''' Distinguishes call from put options; Call is 0, Put is 1.
    ''' </summary>
    Public Enum OptionSymbolType
        ''' <summary>
        ''' Bracketed because Call is a Visual Basic keyword.
        ''' </summary>
        [Call]
        Put
    End Enum

End Namespace
