' Keeps the program's settings in one shared options object and puts a property wrapper over it
' that forwards every read and write. Each settable property raises OptionsChanged with its own
' name after the write. Load must run before any property is used. On the first run it copies
' values from My.Settings into the options object and writes them to a JSON file under the user's
' application-data folder. After that, Load reads the same file. Save writes My.Settings and then
' the options file. Both methods ignore their filePath argument and always use DefaultFileName.
Imports Pelteren.Common

Public Class ApplicationOptions
    Implements IApplicationOptions

    ''' <summary>
    ''' Shared, so every ApplicationOptions instance reads and writes the same backing object. It
    ''' stays Nothing until Load or Save creates it, so a property read or set before then throws
    ''' NullReferenceException.
    ''' </summary>
    Private Shared _options As IApplicationOptions

    ''' <summary>
    ''' Every setter follows this pattern: it writes to _options first and then raises
    ''' OptionsChanged, so handlers that read the property see the new value. The event fires on
    ''' every set, even when the value has not changed, and only on the instance whose setter ran.
    ''' </summary>
    Public Property QuoteMediaEmail As String Implements IApplicationOptions.QuoteMediaEmail
        Get
            Return _options.QuoteMediaEmail
        End Get
        Set
            _options.QuoteMediaEmail = Value
            RaiseEvent OptionsChanged("QuoteMediaEmail")
        End Set
    End Property

    Public Property QuoteMediaClientId As String Implements IApplicationOptions.QuoteMediaClientId
        Get

            Return _options.QuoteMediaClientId
        End Get
        Set
            _options.QuoteMediaClientId = Value
            RaiseEvent OptionsChanged("QuoteMediaClientId")
        End Set
    End Property

    Public Property QuoteMediaUser As String Implements IApplicationOptions.QuoteMediaUser
        Get

            Return _options.QuoteMediaUser
        End Get
        Set
            _options.QuoteMediaUser = Value
            RaiseEvent OptionsChanged("QuoteMediaUser")
        End Set
    End Property

    Public Property QuoteMediaPassword As String Implements IApplicationOptions.QuoteMediaPassword
        Get

            Return _options.QuoteMediaPassword
        End Get
        Set
            _options.QuoteMediaPassword = Value
            RaiseEvent OptionsChanged("QuoteMediaPassword")
        End Set
    End Property

    Public Property PelteRenEnhanced As Boolean Implements IApplicationOptions.PelteRenEnhanced
        Get

            Return _options.PelteRenEnhanced
        End Get
        Set
            _options.PelteRenEnhanced = Value
            RaiseEvent OptionsChanged("PelteRenEnhanced")
        End Set
    End Property

    Public Property PelteRenIsActive() As Boolean Implements IApplicationOptions.PelteRenIsActive
        Get

            Return _options.PelteRenIsActive
        End Get
        Set
            _options.PelteRenIsActive = Value
            RaiseEvent OptionsChanged("PelteRenIsActive")
        End Set
    End Property


    Public Property QuoteMediaDataCenter As Integer Implements IApplicationOptions.QuoteMediaDataCenter
        Get

            Return _options.QuoteMediaDataCenter
        End Get
        Set
            _options.QuoteMediaDataCenter = Value
            RaiseEvent OptionsChanged("QuoteMediaDataCenter")
        End Set
    End Property

    Public Property QuoteMediaWebMasterId As String Implements IApplicationOptions.QuoteMediaWebMasterId
        Get

            Return _options.QuoteMediaWebMasterId
        End Get
        Set
            _options.QuoteMediaWebMasterId = Value
            RaiseEvent OptionsChanged("QuoteMediaWebMasterId")
        End Set
    End Property

    Public Property QuoteMediaDataReplacementWarning As Boolean Implements IApplicationOptions.QuoteMediaDataReplacementWarning
        Get

            Return _options.QuoteMediaDataReplacementWarning
        End Get
        Set
            _options.QuoteMediaDataReplacementWarning = Value
            RaiseEvent OptionsChanged("QuoteMediaDataReplacementWarning")
        End Set
    End Property

    Public Property QuoteMediaProMode As Boolean Implements IApplicationOptions.QuoteMediaProMode
        Get

            Return _options.QuoteMediaProMode
        End Get
        Set
            _options.QuoteMediaProMode = Value
            RaiseEvent OptionsChanged("QuoteMediaProMode")
        End Set
    End Property

    ''' <summary>
    ''' The read-only properties have no setter and raise no event. Their values come only from
    ''' whatever the backing object holds, for example what it loaded from the file.
    ''' </summary>
    Public ReadOnly Property QuoteMediaHost As String Implements IApplicationOptions.QuoteMediaHost
        Get
            Return _options.QuoteMediaHost
        End Get
    End Property

    Public ReadOnly Property QuoteMediaApiUrl As String Implements IApplicationOptions.QuoteMediaApiUrl
        Get
            Return _options.QuoteMediaApiUrl
        End Get
    End Property

    Public ReadOnly Property QuoteMediaAuthenticationUrl As String Implements IApplicationOptions.QuoteMediaAuthenticationUrl
        Get
            Return _options.QuoteMediaAuthenticationUrl
        End Get
    End Property

    Public ReadOnly Property QuoteMediaRtdUrl As String Implements IApplicationOptions.QuoteMediaRtdUrl
        Get
            Return _options.QuoteMediaRtdUrl
        End Get
    End Property


    Private UrlBaseArray As String() = {"https://quotes.quotemedia.com/",
                    "https://app.quotemedia.com/"}


    Public Property BarChartUser As String Implements IApplicationOptions.BarChartUser
        Get

            Return _options.BarChartUser
        End Get
        Set
            _options.BarChartUser = Value
            RaiseEvent OptionsChanged("BarChartUser")
        End Set
    End Property

    Public Property BarChartPassword As String Implements IApplicationOptions.BarChartPassword
        Get

            Return _options.BarChartPassword
        End Get
        Set
            _options.BarChartPassword = Value
            RaiseEvent OptionsChanged("BarChartPassword")
        End Set
    End Property

    Public Property BarChartUseRealTime As Boolean Implements IApplicationOptions.BarChartUseRealTime
        Get

            Return _options.BarChartUseRealTime
        End Get
        Set
            _options.BarChartUseRealTime = Value
            RaiseEvent OptionsChanged("BarChartUseRealTime")
        End Set
    End Property


    Public Property BenzingaUserName As String Implements IApplicationOptions.BenzingaUserName
        Get

            Return _options.BenzingaUserName
        End Get
        Set
            _options.BenzingaUserName = Value
            RaiseEvent OptionsChanged("BenzingaUserName")
        End Set
    End Property

    Public Property BenzingaPassword As String Implements IApplicationOptions.BenzingaPassword
        Get

            Return _options.BenzingaPassword
        End Get
        Set
            _options.BenzingaPassword = Value
            RaiseEvent OptionsChanged("BenzingaPassword")
        End Set
    End Property


    ''' <summary>
    ''' Read-only in this wrapper: nothing in this class or in UpdateOptionsFromSettings assigns the
    ''' connection string.
    ''' </summary>
    Public ReadOnly Property DatabaseConnectionString As String Implements IApplicationOptions.DatabaseConnectionString
        Get

            Return _options.DatabaseConnectionString
        End Get
    End Property

    Public ReadOnly Property PelterenHost As String Implements IApplicationOptions.PelterenHost
        Get

            Return _options.PelterenHost
        End Get
    End Property


    ''' <summary>
    ''' Only the encrypted form is exposed here, and it is read-only. The plain PelterenUsername
    ''' below can be set and is copied from My.Settings.UserName.
    ''' </summary>
    Public ReadOnly Property PelterenEncryptedUsername As String Implements IApplicationOptions.PelterenEncryptedUsername
        Get
            Return _options.PelterenEncryptedUsername
        End Get
    End Property

    ''' <summary>
    ''' Setting this raises OptionsChanged("PelterenUsername"), which differs in case from the
    ''' PelteRen… names above. Handlers matching on the name must use this exact spelling.
    ''' </summary>
    Public Property PelterenUsername As String Implements IApplicationOptions.PelterenUsername
        Get

            Return _options.PelterenUsername
        End Get
        Set
            _options.PelterenUsername = Value
            RaiseEvent OptionsChanged("PelterenUsername")
        End Set
    End Property


    Public Property UDUserName As String Implements IApplicationOptions.UDUserName
        Get

            Return _options.UDUserName
        End Get
        Set
            _options.UDUserName = Value
            RaiseEvent OptionsChanged("UDUserName")
        End Set
    End Property


    Public Property UDPassword As String Implements IApplicationOptions.UDPassword
        Get

            Return _options.UDPassword
        End Get
        Set
            _options.UDPassword = Value
            RaiseEvent OptionsChanged("UDPassword")
        End Set
    End Property

    ''' <summary>
    ''' The argument is the property name as a string literal. If a property is renamed, its literal
    ''' must be changed to match, or handlers keyed on the old name stop firing.
    ''' </summary>
    Public Event OptionsChanged(propertyName As String) Implements IApplicationOptions.OptionsChanged

    ''' <summary>
    ''' My.Settings is saved first, then the options object is written to DefaultFileName. The
    ''' filePath parameter is never read.
    ''' </summary>
    Public Sub Save(Optional filePath As String = Nothing) Implements IApplicationOptions.Save
        My.Settings.Save()

        If _options IsNot Nothing Then
            _options.Save(DefaultFileName)

        Else
            ' When Save runs before Load, the backing object is created and filled from
            ' My.Settings, so the file written holds those values and not blank defaults.
            UpdateOptionsFromSettings()

            _options.Save(DefaultFileName)

        End If

    End Sub

    ''' <summary>
    ''' Fills the shared options object. The JSON file takes priority over My.Settings whenever it
    ''' exists. filePath is ignored, just as in Save.
    ''' </summary>
    Public Sub Load(Optional filePath As String = Nothing) Implements IApplicationOptions.Load

        ' The backing object is created only once. Later calls to Load reload into the same
        ' object, which other instances already see.
        If _options Is Nothing Then

            _options = New Pelteren.Common.FileApplicationOptions()
        End If

        ' This branch decides between migrating and loading. On a first run there is no file, so
        ' settings are copied from My.Settings and the file is written at once. Every later run
        ' takes the Load branch instead.
        If System.IO.File.Exists(DefaultFileName) Then

            _options.Load(DefaultFileName)

        Else
            ' Reload drops any unsaved in-memory changes to My.Settings, so the values migrated
            ' are the persisted ones.
            My.Settings.Reload()

            UpdateOptionsFromSettings()

            _options.Save(DefaultFileName)

        End If
    End Sub

    ''' <summary>
    ''' Per-instance cache of the resolved path, filled on first access to DefaultFileName.
    ''' </summary>
    Private _defaultFileName As String

    ''' <summary>
    ''' Declared without As, so the property is typed Object. It resolves to
    ''' ApplicationData\QuoteMedia\appsettings.json and creates the QuoteMedia folder if it is
    ''' missing, so the file can be written before anything else creates that folder.
    ''' </summary>
    Private ReadOnly Property DefaultFileName
        Get
            ' The directory check and creation run only while the cache is empty, which is once
            ' per instance.
            If String.IsNullOrEmpty(_defaultFileName) Then
                If Not System.IO.Directory.Exists(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QuoteMedia")) Then
                    System.IO.Directory.CreateDirectory(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QuoteMedia"))

                End If
                _defaultFileName = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QuoteMedia", "appsettings.json")
            End If
            Return _defaultFileName
        End Get

    End Property

    ''' <summary>
    ''' Writes straight to the options object, so no OptionsChanged event is raised.
    ''' QuoteMediaEmail, QuoteMediaClientId, PelteRenEnhanced and PelteRenIsActive are not
    ''' copied and keep whatever the options object already holds.
    ''' </summary>
    Private Sub UpdateOptionsFromSettings()
        ' Covers the case where Save runs before Load, when _options is still Nothing.
        If _options Is Nothing Then

            _options = New Pelteren.Common.FileApplicationOptions()
        End If

        ' My.Settings names differ from the property names; for example, qm_username maps to
        ' QuoteMediaUser and barchartu maps to BarChartUser. This mapping is the only link between
        ' the two, so a new setting must be added here to be migrated on the first run.
        _options.QuoteMediaUser = My.Settings.qm_username
        _options.QuoteMediaPassword = My.Settings.qm_password
        ' DataCenter is copied as stored. No range check is done here.
        _options.QuoteMediaDataCenter = My.Settings.DataCenter
        _options.QuoteMediaWebMasterId = My.Settings.qm_webmaster_id
        _options.QuoteMediaDataReplacementWarning = My.Settings.qm_show_data_replace_warning
        _options.QuoteMediaProMode = My.Settings.qm_pro_mode
        _options.BarChartUser = My.Settings.barchartu
        _options.BarChartPassword = My.Settings.barchartp
        _options.BarChartUseRealTime = My.Settings.bc_rtd_mode

        _options.BenzingaUserName = My.Settings.BenzingaUserName
        _options.BenzingaPassword = My.Settings.BenzingaPassword

        ' The Pelteren username comes from the setting named UserName.
        _options.PelterenUsername = My.Settings.UserName
        _options.UDUserName = My.Settings.UDUserName
        _options.UDPassword = My.Settings.UDPassword


    End Sub

End Class
