''' <summary>
''' Declares the settings contract: a change event that carries the setting's name, read-write
''' credentials and flags for several external services, and read-only service URLs and remotely
''' sourced values. Save and Load each take an optional file path.
''' </summary>
Public Interface IApplicationOptions

#Region "Delegates"

    Delegate Sub OptionsChangedDelegate(optionName As String)
#End Region


#Region "Events"
    Event OptionsChanged As OptionsChangedDelegate
#End Region

#Region "Properties"

    Property QuoteMediaClientId As String

    Property QuoteMediaUser As String

    Property QuoteMediaPassword As String

    Property QuoteMediaEmail As String

    Property PelteRenEnhanced As Boolean

    Property PelteRenIsActive As Boolean

    Property QuoteMediaDataCenter As Integer

    Property QuoteMediaWebMasterId As String

    Property QuoteMediaDataReplacementWarning As Boolean

    Property QuoteMediaProMode As Boolean

    ReadOnly Property QuoteMediaHost As String

    ReadOnly Property QuoteMediaApiUrl As String

    ReadOnly Property QuoteMediaAuthenticationUrl As String

    ReadOnly Property QuoteMediaRtdUrl As String

    Property BarChartUser As String

    Property BarChartPassword As String

    Property BarChartUseRealTime As Boolean

    Property BenzingaUserName As String

    Property BenzingaPassword As String
#End Region

#Region "ReadOnly Properties"
    ReadOnly Property DatabaseConnectionString As String
    ReadOnly Property PelterenHost As String
    ''' <summary>
    ''' Unlike the other members of this region, these three have setters.
    ''' </summary>
    Property PelterenUsername As String
    ReadOnly Property PelterenEncryptedUsername As String
    Property UDUserName As String
    Property UDPassword As String
#End Region

#Region "Methods"

    Sub Save(Optional filePath As String = Nothing)

    Sub Load(Optional filePath As String = Nothing)

#End Region

End Interface
