' Holds add-in-wide shared state as module fields: status flags, the current chart, screener and
' dashboard selections, caches, and default option inputs. Several properties fill their backing
' field lazily on first read, either from a compressed copy of the saved username or by asking
' Excel to evaluate a formula, and a failed evaluation is logged and leaves the field empty so a
' later read tries again. Field initializers run in declaration order, so the two givemessage
' calls write debug lines around the rest of the initialization.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.Caching
Imports Pelteren.Common
Imports ddfplus

Module publicvars
    Public QuoteMedia As DSQuoteMedia
    Public Property RefreshingData As Boolean = False
    Public Property NeedUpdateCacheData As Boolean = False

    Public DataSellers As List(Of DataSeller)

    Private _MarketXLSEncryptedUsername As String
    Public ReadOnly Property MarketXLSEncryptedUsername() As String
        Get
            ' The check is for blank as well as null, so while the result stays blank every read
            ' compresses the setting again.
            If String.IsNullOrWhiteSpace(_MarketXLSEncryptedUsername) Then
                _MarketXLSEncryptedUsername = Pelteren.Common.Compression.Compress(My.Settings.UserName)
            End If
            Return _MarketXLSEncryptedUsername
        End Get
    End Property

    ''' <summary>
    ''' The field only ever holds "NA"; the call exists for its debug output when module
    ''' initialization starts.
    ''' </summary>
    Public testmessage As String = givemessage("Just entered Public Vars")
    Public chart_Type_Val As String = ""
    Public CallingButtonCaption As String = ""
    Public debug1 As String = ""
    Public DashboardID As Int32 = 0
    Public WebChartURL As String = ""
    Public datepicstring As String = ""
    Public oldValue As String
    Public newVal As String
    Public list_download_type As String = ""
    Public screenerID As Int32 = 0
    Public screenerData As System.Data.DataTable = Nothing
    Public symbol_public As String = ""

    Public dataToPutfromFunction As New Dictionary(Of Microsoft.Office.Interop.Excel.Range, Object)
    Public datatableid As Int32 = 0
    Public subinfo As String

    Private _databaseConnectionString As String

    'Defines the basic local URL path to data 
    Private _mainurlforapisetting As String
    ''' <summary>
    ''' Both branches return the backing field, so the getter can return Nothing until a value has
    ''' been set.
    ''' </summary>
    Public Property mainurlforapisetting() As String
        Get
            If Not String.IsNullOrEmpty(_mainurlforapisetting) Then
                Return _mainurlforapisetting
            Else
                Return _mainurlforapisetting
            End If
        End Get
        Set(value As String)
            _mainurlforapisetting = value
        End Set
    End Property

    Private _defaultOptionExpiry As String
    Public Property defaultOptionExpiry() As String
        Get
            If Not String.IsNullOrEmpty(_defaultOptionExpiry) Then
                Return _defaultOptionExpiry
            Else
                ' If the evaluation fails, this read returns an empty value and the next read
                ' retries.
                GetAndStoreDefaultExpiry()
                Return _defaultOptionExpiry
            End If
        End Get
        Set(value As String)
            _defaultOptionExpiry = value
        End Set
    End Property

    Private Sub GetAndStoreDefaultExpiry()
        Try
            ' Gives the Friday of the current Excel week: on a Sunday WEEKDAY is 1, so TODAY()+5;
            ' on a Saturday it is 7, so TODAY()-1, the day before. Excel's result is converted
            ' implicitly to String.
            _defaultOptionExpiry = AddinModule.CurrentInstance.ExcelApp.Evaluate("TODAY()+(6-WEEKDAY(TODAY()))")
        Catch ex As Exception
            CyraDor.Logging.LogMessageToFile(ex, Nothing)
        End Try
    End Sub

    Private _defaultOptionStrikePrice As String
    Public Property defaultOptionStrikePrice() As String
        Get
            If Not String.IsNullOrEmpty(_defaultOptionStrikePrice) Then
                Return _defaultOptionStrikePrice
            Else
                GetAndStoreDefaultStrikePrice()
                Return _defaultOptionStrikePrice
            End If
        End Get
        Set(value As String)
            _defaultOptionStrikePrice = value
        End Set
    End Property

    Private Sub GetAndStoreDefaultStrikePrice()
        Try
            ' Depends on the qsLastPrice worksheet function being available in Excel; if it is
            ' not, the error is only logged.
            _defaultOptionStrikePrice = AddinModule.CurrentInstance.ExcelApp.Evaluate("qsLastPrice(""MSFT"")")

        Catch ex As Exception
            CyraDor.Logging.LogMessageToFile(ex, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Declared without a return type, so it returns Object; it always returns "NA" after writing
    ''' the message to debug output.
    ''' </summary>
    Public Function givemessage(ByVal mymessage As String)
        System.Diagnostics.Debug.WriteLine(mymessage)
        Return "NA"
    End Function

    '''''Let's deal with Caching now through MemoryCache'''''
    Public which_social_media As String = "Twitter"
    Public image_created As Boolean = False
    Public tempvaluestore As String = ""

    Public excelversion As Int32 = 14

    Public Short_Time As Int32
    Public Medium_Time As Int32
    Public Long_Time As Int32

    Public cachecount As Int32 = 0

    Public mycache As New ExtendedMemoryCache("MarketXLSCache", Nothing)
    Public SymbolQuoteDicHistory As New Dictionary(Of String, MemoryCache)

    ''' <summary>
    ''' Expiry is absolute, counted in local time from the call: 30 gives an entry that lapses 30
    ''' seconds later, and zero or less expires it at once.
    ''' </summary>
    Public Function mycachepolicy_pub_var(ByVal myseconds As Int32) As CacheItemPolicy
        Dim cacheItemPolicy As New CacheItemPolicy()
        cacheItemPolicy.AbsoluteExpiration = Now.AddSeconds(myseconds)
        Return cacheItemPolicy
    End Function

    Public Function mycachepolicy_historical_quotes(ByVal myseconds As Int32) As CacheItemPolicy
        Dim cacheItemPolicy As New CacheItemPolicy()
        cacheItemPolicy.AbsoluteExpiration = Now.AddSeconds(myseconds)
        Return cacheItemPolicy
    End Function

    Public Function qm_symbol(symbol As String)
        ' This is a function to convert the symbol to QuoteMedia Recognizable symbol in most cases it should work
        symbol = symbol.ToLower
        ' Replace changes every occurrence in the string, not only the suffix. For example,
        ' "ry.to" becomes "RY:CA", "bp.l" becomes "BP:LN" and "sap.de" becomes "SAP:FF"; other
        ' symbols are only uppercased.
        If Strings.Right(symbol, 3) = ".to" Then
            Return symbol.Replace(".to", ":ca").ToUpper
        ElseIf Strings.Right(symbol, 2) = ".l" Then
            Return symbol.Replace(".l", ":LN").ToUpper
        ElseIf Strings.Right(symbol, 3) = ".de" Then
            Return symbol.Replace(".de", ":FF").ToUpper
        Else
            Return symbol.ToUpper
        End If
    End Function

    Public ListOfStreamingTimeStamps As New List(Of Date)
    Public qmTimeOfLastMessage As Date

    ''' <summary>
    ''' Declared last so its debug line marks the end of module field initialization.
    ''' </summary>
    Public testmessage1 As String = givemessage("Just completed Public Vars")

    Public columnTypeDict As Dictionary(Of String, Type)
End Module
