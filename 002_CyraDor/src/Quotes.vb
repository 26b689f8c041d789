' Holds one quote row, including option-contract fields such as strike, call/put, greeks and
' expiry. The numeric fields are nullable, so a value the source did not supply stays Nothing
' instead of reading as zero.
Option Explicit On

Public Class Quotes
    Public Sub New()
    End Sub

    Public Property Symbol As String
    Public Property Last As Double?
    Public Property Change As Double?
    Public Property Vol As Double?
    Public Property Bid As Double?
    Public Property Ask As Double?
    Public Property OpenInt As Double?
    Public Property ContractHigh As Double?
    Public Property ContractLow As Double?
    Public Property Delta As Double?
    Public Property Gamma As Double?
    Public Property Theta As Double?
    Public Property Rho As Double?
    Public Property Vega As Double?
    Public Property ImpliedVolatality As Double?
    Public Property Strike As Double?
    Public Property CallPut As String
    ''' <summary>
    ''' The expiry is kept as text and is not parsed, so any format comparison is left to the
    ''' caller.
    ''' </summary>
    Public Property ExpiryDate As String
End Class
