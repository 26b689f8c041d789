' Declares, inside the add-in module, plain data holders for option quote values and an enum for
' the option side. No logic runs here, so callers set and read the properties directly. Every
' numeric property is Double?, so a value that was never set stays Nothing instead of reading as
' 0.
Imports System.CodeDom.Compiler
Imports Microsoft.Win32

Imports AddinExpress.MSO
Imports AddinExpress.RTD
Imports AddinExpress.XL
Imports DevExpress.XtraEditors
Imports DevExpress.XtraLayout
Imports DevExpress.XtraGrid
Imports System.Data.SqlClient
Imports QuoteMedia.Streamer.Client
Imports System.Web


Partial Public Class AddinModule
    Inherits AddinExpress.MSO.ADXAddinModule

    ''' <summary>
    ''' One contract per instance. The side and the expiry are kept as raw strings in CallPut and
    ''' ExpiryDate, so they are not checked against CallPutType or parsed as dates.
    ''' </summary>
    Public Class Quotes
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
        Public Property ExpiryDate As String

    End Class
    ''' <summary>
    ''' Holds two contracts side by side in one row: the unsuffixed fields and a second set with a P
    ''' suffix. There is no CallPut property, so the row itself never records which set is which
    ''' side.
    ''' </summary>
    Public Class QuotesList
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

        ''' <summary>
        ''' Strike and ExpiryDate appear once, with no P counterpart, so both sets in a row share
        ''' the same strike and expiry.
        ''' </summary>
        Public Property ExpiryDate As String

        Public Property SymbolP As String
        Public Property LastP As Double?
        Public Property ChangeP As Double?
        Public Property VolP As Double?
        Public Property BidP As Double?
        Public Property AskP As Double?
        Public Property OpenIntP As Double?
        Public Property ContractHighP As Double?
        Public Property ContractLowP As Double?
        Public Property DeltaP As Double?
        Public Property GammaP As Double?
        Public Property ThetaP As Double?
        Public Property RhoP As Double?
        Public Property VegaP As Double?
        Public Property ImpliedVolatalityP As Double?

    End Class
    ''' <summary>
    ''' Explicit values 0 and 1. Quotes.CallPut is a String, not this enum, so the two are not tied
    ''' together by type.
    ''' </summary>
    Public Enum CallPutType
        called = 0
        Put = 1

    End Enum

End Class
