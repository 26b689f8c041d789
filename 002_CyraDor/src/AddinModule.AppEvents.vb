' Declares the add-in module's Excel application-events component as a WithEvents field, so
' methods of this partial class can handle its events through Handles clauses.
Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports Pelteren.Common
Imports QuoteMedia.Streamer.Client

Partial Public Class AddinModule
	Inherits ADXAddinModule
	
	#Region "Add-in Express automatic code"
	
	Private WithEvents AdxExcelAppEvents1 As ADXExcelAppEvents
	
	#End Region
	
End Class
