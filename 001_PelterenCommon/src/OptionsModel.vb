Public Class OptionsModel
    Public Property QuoteMediaClientId As String
    Public Property QuoteMediaEmail As String
    Public Property QuoteMediaUser As String
    Public Property QuoteMediaPassword As String
    Public Property PelteRenEnhanced As Boolean
    Public Property PelteRenIsActive As Boolean
    Public Property QuoteMediaUseRealTime As Boolean
    Public Property QuoteMediaDataCenter As Integer
    Public Property QuoteMediaWebMasterId As String
    Public Property QuoteMediaDataReplacementWarning As Boolean
    Public Property QuoteMediaProMode As Boolean
    Public Property BarChartUser As String
    Public Property BarChartPassword As String
    Public Property BarChartUseRealTime As Boolean
    Public Property BenzingaUserName As String
    Public Property BenzingaPassword As String
    Public Property PelteRenUsername As String
    Public Property UDUserName As String
    Public Property UDPassword As String
    ' Optional: a QuoteMedia base address (ending in "/") used instead of the data center's, e.g. a stand-in.
    Public Property QuoteMediaHost As String
    ' Optional: the address of the vendor's static settings, used instead of the fixed one.
    Public Property StaticAppSettingsUrl As String
End Class
