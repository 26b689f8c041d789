Imports System.Runtime.CompilerServices
Imports MarketXls.Utilities.OptionSymbols

Namespace Global.MarketXls.Utilities

    Public Module Extensions

        <Extension>
        Public Function TryParseToDateTime(value As String, ByRef result As Date) As Boolean
            ' Uses the current culture's date conventions, so the same text can parse differently
            ' or fail under other regional settings; on failure result is Date.MinValue.
            Return Date.TryParse(value, result)
        End Function

        ''' <summary>
        ''' "c" or "call" is a call, "p" or "put" a put, in any case.
        ''' </summary>
        <Extension>
        Public Function TryParseToOptionSymbolType(value As String, ByRef result As OptionSymbolType) As Boolean
            ' Surrounding spaces are trimmed first, so " Put " reads as a put; a Nothing value
            ' throws here.
            Select Case value.Trim().ToLowerInvariant()
                Case "c", "call"
                    result = OptionSymbolType.Call
                Case "p", "put"
                    result = OptionSymbolType.Put
                Case Else
                    ' result is left unassigned here, so the caller's variable keeps its earlier
                    ' value.
                    Return False
            End Select
            Return True
        End Function

    End Module

End Namespace
