Imports System.IO
Imports System.Web
Imports Newtonsoft.Json

''' <summary>
''' Keeps application settings in an in-memory OptionsModel that is read from and written to a JSON
''' file, and exposes each setting as a property. Setters change the model and raise OptionsChanged
''' with the property's name but do not persist anything; Save must be called to write, and Load
''' replaces the whole model. Service URLs are built from a host that is either stored in the model
''' or picked from a built-in list by data center index. The database connection string and
''' PelterenHost are not read from the file but fetched over the web on first access and cached once
''' non-empty.
''' </summary>
Public Class FileApplicationOptions
    Implements IApplicationOptions

    ''' <summary>
    ''' Load replaces this object wholesale and the properties read it directly, so values set
    ''' before a Load are lost without any OptionsChanged event.
    ''' </summary>
    Private _options As New OptionsModel
    ''' <summary>
    ''' Last path given to Save or Load; later calls without a path reuse it.
    ''' </summary>
    Private _filePath As String
    ''' <summary>
    ''' Per-instance lock, so Save and Load on the same object never touch the file at once; other
    ''' instances or processes are not covered by it.
    ''' </summary>
    Private _fileLock As Object = New Object
    ''' <summary>
    ''' Indexed by QuoteMediaDataCenter when no host is stored; each entry ends with a slash, which
    ''' the URL properties below rely on when appending paths.
    ''' </summary>
    Private ReadOnly UrlBaseArray() As String = {"https://quotes.quotemedia.com/", "https://app.quotemedia.com/"}
    ''' <summary>
    ''' Raised by every setter with the property's name, even when the new value equals the old one;
    ''' Save and Load never raise it.
    ''' </summary>
    Public Event OptionsChanged As IApplicationOptions.OptionsChangedDelegate Implements IApplicationOptions.OptionsChanged

    Public Property QuoteMediaEmail As String Implements IApplicationOptions.QuoteMediaEmail
        Get
            Return _options.QuoteMediaEmail
        End Get
        Set(value As String)
            _options.QuoteMediaEmail = value
            RaiseEvent OptionsChanged("QuoteMediaEmail")
        End Set
    End Property

    Public Property QuoteMediaClientId As String Implements IApplicationOptions.QuoteMediaClientId
        Get
            Return _options.QuoteMediaClientId
        End Get
        Set(value As String)
            _options.QuoteMediaClientId = value
            RaiseEvent OptionsChanged("QuoteMediaClientId")
        End Set
    End Property

    Public Property QuoteMediaUser As String Implements IApplicationOptions.QuoteMediaUser
        Get
            Return _options.QuoteMediaUser
        End Get
        Set(value As String)
            _options.QuoteMediaUser = value
            RaiseEvent OptionsChanged("QuoteMediaUser")
        End Set
    End Property

    Public Property QuoteMediaPassword As String Implements IApplicationOptions.QuoteMediaPassword
        Get
            Return _options.QuoteMediaPassword
        End Get
        Set(value As String)
            _options.QuoteMediaPassword = value
            RaiseEvent OptionsChanged("QuoteMediaPassword")
        End Set
    End Property

    Public Property PelteRenEnhanced As Boolean Implements IApplicationOptions.PelteRenEnhanced
        Get
            Return _options.PelteRenEnhanced
        End Get
        Set(value As Boolean)
            _options.PelteRenEnhanced = value
            RaiseEvent OptionsChanged("PelteRenEnhanced")
        End Set
    End Property

    Public Property PelteRenIsActive As Boolean Implements IApplicationOptions.PelteRenIsActive
        Get
            Return _options.PelteRenIsActive
        End Get
        Set(value As Boolean)
            _options.PelteRenIsActive = value
            RaiseEvent OptionsChanged("PelteRenIsActive")
        End Set
    End Property

    Public Property QuoteMediaDataCenter As Integer Implements IApplicationOptions.QuoteMediaDataCenter
        Get
            Return _options.QuoteMediaDataCenter
        End Get
        Set(value As Integer)
            _options.QuoteMediaDataCenter = value
            RaiseEvent OptionsChanged("QuoteMediaDataCenter")
        End Set
    End Property

    Public Property QuoteMediaWebMasterId As String Implements IApplicationOptions.QuoteMediaWebMasterId
        Get
            Return _options.QuoteMediaWebMasterId
        End Get
        Set(value As String)
            _options.QuoteMediaWebMasterId = value
            RaiseEvent OptionsChanged("QuoteMediaWebMasterId")
        End Set
    End Property

    Public Property QuoteMediaDataReplacementWarning As Boolean Implements IApplicationOptions.QuoteMediaDataReplacementWarning
        Get
            Return _options.QuoteMediaDataReplacementWarning
        End Get
        Set(value As Boolean)
            _options.QuoteMediaDataReplacementWarning = value
            RaiseEvent OptionsChanged("QuoteMediaDataReplacementWarning")
        End Set
    End Property

    Public Property QuoteMediaProMode As Boolean Implements IApplicationOptions.QuoteMediaProMode
        Get
            Return _options.QuoteMediaProMode
        End Get
        Set(value As Boolean)
            _options.QuoteMediaProMode = value
            RaiseEvent OptionsChanged("QuoteMediaProMode")
        End Set
    End Property

    Public ReadOnly Property QuoteMediaHost As String Implements IApplicationOptions.QuoteMediaHost
        Get
            ' A non-empty stored host wins; otherwise data center 0 or 1 selects an entry, and any
            ' other index throws IndexOutOfRangeException from the array access.
            Return If(String.IsNullOrEmpty(_options.QuoteMediaHost), Me.UrlBaseArray(Me.QuoteMediaDataCenter), _options.QuoteMediaHost)
        End Get
    End Property

    Public ReadOnly Property QuoteMediaApiUrl As String Implements IApplicationOptions.QuoteMediaApiUrl
        Get
            ' Example: with data center 1 and no stored host, this yields the second base entry
            ' followed by "data/"; the next two properties append their own fixed paths to the
            ' same host.
            Return Me.QuoteMediaHost & "data/"
        End Get
    End Property

    Public ReadOnly Property QuoteMediaAuthenticationUrl As String Implements IApplicationOptions.QuoteMediaAuthenticationUrl
        Get
            Return Me.QuoteMediaHost & "auth/p/authenticate/v0/"
        End Get
    End Property

    Public ReadOnly Property QuoteMediaRtdUrl As String Implements IApplicationOptions.QuoteMediaRtdUrl
        Get
            Return Me.QuoteMediaHost & "cache/stream/v1"
        End Get
    End Property

    Public Property BarChartUser As String Implements IApplicationOptions.BarChartUser
        Get
            Return _options.BarChartUser
        End Get
        Set(value As String)
            _options.BarChartUser = value
            RaiseEvent OptionsChanged("BarChartUser")
        End Set
    End Property

    Public Property BarChartPassword As String Implements IApplicationOptions.BarChartPassword
        Get
            Return _options.BarChartPassword
        End Get
        Set(value As String)
            _options.BarChartPassword = value
            RaiseEvent OptionsChanged("BarChartPassword")
        End Set
    End Property

    Public Property BarChartUseRealTime As Boolean Implements IApplicationOptions.BarChartUseRealTime
        Get
            Return _options.BarChartUseRealTime
        End Get
        Set(value As Boolean)
            _options.BarChartUseRealTime = value
            RaiseEvent OptionsChanged("BarChartUseRealTime")
        End Set
    End Property

    Public Property BenzingaUserName As String Implements IApplicationOptions.BenzingaUserName
        Get
            Return _options.BenzingaUserName
        End Get
        Set(value As String)
            _options.BenzingaUserName = value
            RaiseEvent OptionsChanged("BenzingaUserName")
        End Set
    End Property

    Public Property BenzingaPassword As String Implements IApplicationOptions.BenzingaPassword
        Get
            Return _options.BenzingaPassword
        End Get
        Set(value As String)
            _options.BenzingaPassword = value
            RaiseEvent OptionsChanged("BenzingaPassword")
        End Set
    End Property

    Dim _databaseConnectionString As String
    ''' <summary>
    ''' This and PelterenHost are filled by the same fetch, so reading either one first also caches
    ''' the other; only a non-empty result is cached, so after a failed fetch this returns Nothing
    ''' and the next read tries the network again.
    ''' </summary>
    Public ReadOnly Property DatabaseConnectionString As String Implements IApplicationOptions.DatabaseConnectionString
        Get
            If Not String.IsNullOrEmpty(_databaseConnectionString) Then
                'only call api if required or once in a session
                Return _databaseConnectionString
            Else
                GetAndStoreApiUrlAndDbConnection()
                Return _databaseConnectionString
            End If

        End Get

    End Property

    Dim _pelterenHost As String
    Public ReadOnly Property PelterenHost As String Implements IApplicationOptions.PelterenHost
        Get
            If Not String.IsNullOrEmpty(_pelterenHost) Then
                'only call api if required or once in a session
                Return _pelterenHost
            Else
                GetAndStoreApiUrlAndDbConnection()
                Return _pelterenHost
            End If

        End Get
    End Property

    Private _pelteRenEncryptedUsername As String
    Public ReadOnly Property PelterenEncryptedUsername As String Implements IApplicationOptions.PelterenEncryptedUsername
        Get
            If String.IsNullOrWhiteSpace(_pelteRenEncryptedUsername) Then
                ' Computed lazily and cached; the PelterenUsername setter and Load clear the cache
                ' so the next read recomputes from the current username, and a blank cached value
                ' is also recomputed.
                _pelteRenEncryptedUsername = Compression.Compress(PelterenUsername)
            End If

            Return _pelteRenEncryptedUsername
        End Get
    End Property

    Public Property PelterenUsername As String Implements IApplicationOptions.PelterenUsername
        Get
            Return _options.PelteRenUsername
        End Get
        Set(value As String)
            _options.PelteRenUsername = value
            _pelteRenEncryptedUsername = Nothing
            RaiseEvent OptionsChanged("PelterenUsername")
        End Set
    End Property

    Public Property UDUserName As String Implements IApplicationOptions.UDUserName
        Get
            Return _options.UDUserName
        End Get
        Set(value As String)
            _options.UDUserName = value
            RaiseEvent OptionsChanged("UDUserName")
        End Set
    End Property

    Public Property UDPassword As String Implements IApplicationOptions.UDPassword
        Get
            Return _options.UDPassword
        End Get
        Set(value As String)
            _options.UDPassword = value
            RaiseEvent OptionsChanged("UDPassword")
        End Set
    End Property

    ''' <summary>
    ''' Returns silently when no path is known and swallows any I/O or serialization error, so
    ''' callers get no sign that the write failed.
    ''' </summary>
    Public Sub Save(Optional filePath As String = Nothing) Implements IApplicationOptions.Save
        If _options Is Nothing Then Return
        ' A supplied path is remembered even if the write then fails.
        If Not String.IsNullOrEmpty(filePath) Then _filePath = filePath
        If String.IsNullOrEmpty(_filePath) Then Return

        Try
            SyncLock (_fileLock)
                ' FileMode.Create truncates an existing file, so the new JSON fully replaces the
                ' earlier contents.
                Using oFileStream As FileStream = New FileStream(_filePath, FileMode.Create)
                    Using oStreamWriter As StreamWriter = New StreamWriter(oFileStream)
                        oStreamWriter.Write(JsonConvert.SerializeObject(_options, Formatting.Indented))
                    End Using
                End Using

            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A missing file, any read or parse error, or JSON that deserializes to Nothing each leave a
    ''' fresh default OptionsModel, so after a Load that reaches the Try block _options is never
    ''' Nothing.
    ''' </summary>
    Public Sub Load(Optional filePath As String = Nothing) Implements IApplicationOptions.Load
        If Not String.IsNullOrEmpty(filePath) Then _filePath = filePath
        If String.IsNullOrEmpty(_filePath) Then Return
        ' Cleared because the username may change with the new model; the fetched host and
        ' connection string are kept across a Load.
        _pelteRenEncryptedUsername = Nothing

        Try
            SyncLock (_fileLock)
                If File.Exists(_filePath) Then

                    Using oFileStream As FileStream = New FileStream(_filePath, FileMode.Open)
                        Using oStreamReader As StreamReader = New StreamReader(oFileStream)
                            Dim oJsonString = oStreamReader.ReadToEnd()
                            ' A file holding only the JSON literal null deserializes to Nothing
                            ' and is replaced with defaults.
                            _options = If(JsonConvert.DeserializeObject(Of OptionsModel)(oJsonString), New OptionsModel)
                        End Using
                    End Using

                Else
                    _options = New OptionsModel
                End If
            End SyncLock
        Catch ex As Exception
            _options = New OptionsModel
        End Try
    End Sub

    ''' <summary>
    ''' The primary source returns one string with parts joined by '+': the part before the first
    ''' '+' is the connection string and the part after it is the host. Example: "A+B+C" gives
    ''' connection "A" and host "B", and "C" is dropped.
    ''' </summary>
    Private Sub GetAndStoreApiUrlAndDbConnection()
        Try
            ' The two-argument If replaces only Nothing with the built-in address, so an empty
            ' StaticAppSettingsUrl is used as is; the current time is appended as a query value so
            ' each request URL differs.
            Dim staticAppSettings = WebRequestHelper.GetShortString(If(_options.StaticAppSettingsUrl, "https://settings.example/api/v2.1/staticappsettings/") + "?t=" + Date.Now.ToLocalTime)
            ' With no '+' in the response, index 1 is out of range, so control moves to the
            ' fallback before either field is set.
            _pelterenHost = staticAppSettings.Split("+")(1)
            _databaseConnectionString = staticAppSettings.Split("+")(0)

        Catch msgEx As Exception
            Try
                Dim TempDataFilePath = "https://files.example/tempdatafiles/new+folder/donotdelete.txt?t=" + Date.Now.ToLocalTime
                ' In the fallback, the whole text of a second fixed resource becomes the host.
                Using webClient As New System.Net.WebClient, reader As New StreamReader(webClient.OpenRead(TempDataFilePath))
                    _pelterenHost = reader.ReadToEnd
                End Using
                ' Runs only after the host was read; if this call throws, the host stays set, the
                ' connection string does not, and the next DatabaseConnectionString read repeats
                ' both fetches.
                _databaseConnectionString = WebRequestHelper.GetShortString(_pelterenHost + "urlstringfordatabase")
            Catch msgEx2 As Exception
            End Try
        End Try
    End Sub


End Class
