' Startup wiring and shared helpers for an Excel add-in module. When startup completes, the module
' loads the application options, reads the Excel version, and, if the settings button is visible,
' builds the data seller, its candle cache and the indicator factory. It then sends a status
' request with the machine code, fetches three cache durations (falling back to defaults), loads
' the cache file and starts streaming, and finally arms the auto-refresh timers and the
' unhandled-exception logger. The ribbon refresh button and both timers all go through RefreshAll,
' while RefreshAllVBA runs group calls for each active seller with RefreshingData raised. The
' option-chain helpers turn a seller list into call and put rows, join them by expiry and strike,
' and flatten the result into a DataTable.
Imports System.Runtime.InteropServices
Imports AddinExpress.MSO
Imports Microsoft.VisualBasic.Logging
Imports System.Text.RegularExpressions
Imports System.Reflection
Imports System.ComponentModel
Imports System.Threading
Imports System.IO

Imports System.Web.HttpUtility
Imports System.Net

Imports System.IO.Compression
Imports System.Security.Cryptography
Imports ADODB
Imports Newtonsoft.Json
Imports LogicNP.CryptoLicensing
Imports System.Data
''' <summary>
''' Add-in Express Add-in Module
''' </summary>
Partial Public Class AddinModule
    Inherits ADXAddinModule

    Public Shared msg As String = Nothing
    Public Shared SettingSelected As Boolean = False
    Public Shared SettingAskSelected As Boolean = False
    Public Shared SettingNewSheet As Boolean = False
    Public Shared SettingNewSheetName As String = ""
    Public Shared SettingAskSheetName As String = ""
    Public Shared SettingSlectionSheetName As String = ""

    ''' <summary>
    ''' CheckSettingPage takes the settings button's visibility at startup; when it is False, seller
    ''' creation, the cache-time request and streaming are skipped, and the default cache times are
    ''' used.
    ''' </summary>
    Public Shared CheckStreamingOff As Boolean = True
    Public Shared CheckSettingPage As Boolean = True

    ''' <summary>
    ''' Passed as the call side to SeparateListByOptionType in getFormattedOptionChain, while the
    ''' put side uses CallPutType.Put.ToString.
    ''' </summary>
    Public Shared called As String = "Call"

#Region " Add-in Express automatic code "

    ' Required by Add-in Express - do not modify
    ' the methods within this region
    Public Overrides Function GetContainer() As IContainer
        ' The container is created on first request and the same instance is returned afterwards.
        If components Is Nothing Then
            components = New Container
        End If
        GetContainer = components
    End Function
    ''' <summary>
    ''' COM registration hooks that run when the assembly is registered or unregistered; both hand
    ''' the type to Add-in Express.
    ''' </summary>
    <ComRegisterFunctionAttribute()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        ADXAddinModule.ADXRegister(t)
    End Sub
    <ComUnregisterFunctionAttribute()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        ADXAddinModule.ADXUnregister(t)
    End Sub
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub
#End Region

    ''' <summary>
    ''' TryCast yields Nothing when the running module is not an AddinModule, so callers get Nothing
    ''' rather than an exception.
    ''' </summary>
    Public Shared Shadows ReadOnly Property CurrentInstance() As AddinModule
        Get
            Return TryCast(ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the host is not Excel; the helpers below dereference it without checking.
    ''' </summary>
    Public ReadOnly Property ExcelApp() As Microsoft.Office.Interop.Excel._Application
        Get
            Return TryCast(MyBase.HostApplication, Microsoft.Office.Interop.Excel._Application)
        End Get
    End Property

    Private Sub bt_refresh_all_OnClick_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        ' CalculateFull recalculates every formula in all open workbooks, not only the dirty
        ' cells.
        ExcelApp.CalculateFull()
    End Sub
    Private Sub btUpdates_OnClick_OnClick(ByVal sender As Object, ByVal control As IRibbonControl, ByVal pressed As Boolean)
        MyBase.CheckForUpdates()
    End Sub

    Private Sub AdxRibbonButton2_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles AdxRibbonButton2.OnClick

        ' A new settings form is created and shown only when CheckOpened returns False for this
        ' name, so repeated clicks do not open extra windows.
        Dim formFound As Boolean = CheckOpened("XtraSetting")
        If formFound = False Then
            Dim myForm As New XtraSetting(_applicationOptions, _
                              New Pelteren.Common.Pelteren.Common.CloudStorage.QuoteMediaPasswordStorage(_applicationOptions))
            myForm.Show()
        End If
    End Sub


    Function NumberOfSelectCells() As Integer
        Return ExcelApp.Selection.count
    End Function
    Function OneCellAndbLANK() As Boolean
        Dim bool As Boolean = False
        If NumberOfSelectCells() = 1 Then
            ' The value is compared late-bound; an empty cell's value is Nothing, which VB treats
            ' as equal to "", so a single blank cell gives True.
            If ExcelApp.Selection.value = "" Then
                bool = True
            End If
        End If
        Return bool
    End Function
    Function nothingselected() As Boolean
        ' Starts as True and stays True only if the loop finishes without finding text and without
        ' an exception; any exception while reading the selection gives False.
        Dim bool As Boolean = True

        Try
            For Each ele In ExcelApp.Selection
                If ele.value.ToString <> "" Then
                    bool = False
                    Exit For
                End If
            Next
        Catch ex As Exception
            bool = False
        End Try
        Return bool
    End Function

    Function IsAlphaNum(ByVal strInputText As String) As Boolean
        Dim bool As Boolean = False
        ' Needs at least one ASCII letter or digit and nothing else: "AB1" gives True, while
        ' "AB-1" and "" give False; Regex.IsMatch throws on Nothing.
        If Regex.IsMatch(strInputText, "^[a-zA-Z0-9]+$") Then
            bool = True
        Else
            bool = False
        End If
        Return bool
    End Function

    Public Function CellType(ByVal pRange As Microsoft.Office.Interop.Excel.Range)


        ' Range("A1") is taken relative to pRange, so only the top-left cell of the given range is
        ' classified.
        pRange = pRange.Range("A1")

        With pRange
            ' Select Case True takes the first case that holds, so order decides: a text cell
            ' containing "/" is reported as Text, and a number shown with "/" or ":" is reported
            ' as Date or Time before Value; an empty cell matches no case and the function returns
            ' Nothing.
            Select Case True
                Case ExcelApp.WorksheetFunction.IsText(pRange)
                    CellType = "Text"
                Case ExcelApp.WorksheetFunction.IsLogical(pRange)
                    CellType = "Logical"
                Case ExcelApp.WorksheetFunction.IsErr(pRange)
                    CellType = "Error"
                ' InStr returns a position that is converted to Boolean, so for text "3/4" it
                ' returns 2, which counts as True, and 0 counts as False.
                Case InStr(pRange.Text, "/")
                    CellType = "Date"
                Case InStr(1, pRange.Text, ":")
                    CellType = "Time"
                Case ExcelApp.WorksheetFunction.IsNumber(pRange)
                    CellType = "Value"
            End Select
        End With
    End Function
    Function ExistInList(ByVal myList As List(Of String), ByVal ValueToCheck As String) As Boolean
        Dim bool As Boolean = False

        ' Only the checked value is upper-cased, so list entries must already be upper case: "abc"
        ' matches "ABC" but not "Abc". A Nothing value throws.
        If myList.Contains(ValueToCheck.ToUpper) Then
            bool = True
        Else
            bool = False
        End If

        Return bool
    End Function
    Private Sub StreamCheckBox_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean) Handles StreamEnableCheckBox.OnClick
        ' The box is disabled while the flag is set, and because the catch only logs, the
        ' re-enable below still runs when setting the flag throws.
        StreamEnableCheckBox.Enabled = False

        Try
            If StreamEnableCheckBox.Pressed Then
                XLLModule.IsStreamingEnabled = True
            Else
                XLLModule.IsStreamingEnabled = False
            End If
        Catch ex As Exception
            LogMessageToFile(ex)
        End Try

        StreamEnableCheckBox.Enabled = True
    End Sub


    Private Sub SetAutoRefreshTimers()
        ' Intervals are in milliseconds (60000 is one minute, 300000 is five). Both timers start
        ' at once and tick on the UI thread.
        AutoRefresh1Timer = New System.Windows.Forms.Timer With {.Interval = 60000, .Enabled = True}
        AutoRefresh5Timer = New System.Windows.Forms.Timer With {.Interval = 300000, .Enabled = True}
        ' The pressed state is read on every tick, so unchecking a box stops its refresh without
        ' stopping the timer.
        AddHandler AutoRefresh1Timer.Tick, Sub(sender, e) If AutoRefreshMinuteCheckBox.Pressed Then AutoRefresh1Timer_Tick(sender, e)
        AddHandler AutoRefresh5Timer.Tick, Sub(sender, e) If AutoRefreshFiveMinutesCheckBox.Pressed Then AutoRefresh5Timer_Tick(sender, e)
    End Sub
    Private AutoRefresh1Timer As System.Windows.Forms.Timer
    Private AutoRefresh5Timer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Logs the exceptions that no handler caught.
    ''' </summary>
    Private Sub AddExceptionHandler()
        ' TryCast passes Nothing to the logger when the thrown object is not an Exception.
        AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(sender, e) LogMessageToFile(TryCast(e.ExceptionObject, Exception), Nothing)
    End Sub

    ''' <summary>
    ''' Puts back the cell's earlier formula, else its earlier value, when the function wizard is cancelled.
    ''' </summary>
    Private Sub retainLastValue(formula As String, value As String, cell As Microsoft.Office.Interop.Excel.Range)
        ' An empty formula means the cell held no formula, so its plain value is written back
        ' instead.
        If formula <> "" Then
            cell.Formula = formula
        Else
            cell.Value = value
        End If
    End Sub

    Private Sub AddinModule_OnError(ByVal e As AddinExpress.MSO.ADXErrorEventArgs) Handles Me.OnError
        ' The ?. operator yields Nothing when there is no inner exception, so those parts of the
        ' message come out blank.
        MsgBox(String.Format("{0}{1}{2}{3}{4}", e.ADXError.Message, Environment.NewLine, e.ADXError.InnerException?.Message, Environment.NewLine, e.ADXError.InnerException?.StackTrace), MsgBoxStyle.OkOnly)
        ' Marking the error handled stops Add-in Express from applying its own handling after this
        ' box is shown.
        e.Handled = True
    End Sub

    Shared Function FileInUse(ByVal path As String) As Boolean
        Try
            ' OpenOrCreate creates an empty file when none exists. Only IOException is read as "in
            ' use"; other exceptions, such as access denied, reach the caller.
            Using f = New System.IO.FileStream(path, System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite)
                Return False
            End Using
        Catch ex As IOException
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns a writable folder under the common application data, creating it if it does not exist.
    ''' </summary>
    ''' <returns>The path used.</returns>
    Public Shared Function GetTempFolder() As String
        ' CreateDirectory does nothing if the folder already exists, so the existence check only
        ' skips that call.
        Dim DirectoryExists As Boolean = System.IO.Directory.Exists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\QuoteMedia")
        If Not DirectoryExists Then
            System.IO.Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\QuoteMedia")
        End If
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\QuoteMedia"
    End Function

    Private Sub AutoRefresh1Timer_Tick(sender As Object, e As EventArgs)
        Try
            ' Both timers make the same call, with pressed True and no sender or control, since
            ' RefreshAll does not read them.
            RefreshAll(Nothing, Nothing, True)
        Catch ex As Exception
            LogMessageToFile(ex)
        End Try
    End Sub
    Private Sub AutoRefresh5Timer_Tick(sender As Object, e As EventArgs)
        Try
            RefreshAll(Nothing, Nothing, True)
        Catch ex As Exception
            LogMessageToFile(ex)
        End Try
    End Sub


    Private Sub AdxRibbonButton16_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As System.Boolean)
        MsgBox("Upcoming Feature!!!")
    End Sub


    Public Function GetUserName()
        Return _applicationOptionRead.QuoteMediaUser
    End Function

    Public Shared Function decomp(ByVal mystr As String)
        Return Pelteren.Common.Compression.Decompress(mystr)
    End Function
    Public Shared Function Compresstring(ByVal mystr As String)
        Return Pelteren.Common.Compression.Compress(mystr)
    End Function
    Public Shared Function GetMachineCode() As String
        Try
            Dim lickey = "YOUR_CRYPTOLICENSING_VALIDATION_KEY"
            ' Only IOException is turned into ""; other failures from the licensing library reach
            ' the caller, which at startup is inside a Try.
            Dim lic As New CryptoLicense(LicenseStorageMode.ToFile, lickey)
            Dim mc As String = lic.GetLocalMachineCodeAsString()
            Return mc
        Catch ex As IOException
            Return ""
        End Try
    End Function
    Private Sub AddinModule_AddinStartupComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AddinStartupComplete

        Try
            EO.WebBrowser.Runtime.AddLicense("YOUR_EO_WEBBROWSER_LICENSE_KEY")
            EO.Base.Runtime.EnableEOWP = True


            _applicationOptions = New ApplicationOptions()
            ' The options must be loaded before the seller is built, because the seller is
            ' constructed from them; the cancellation token handed to the seller comes from the
            ' source created here.
            _applicationOptions.Load()
            _cancellationTokenSource = New CancellationTokenSource

            ' Set before the later blocks, which all branch on it.
            CheckSettingPage = AdxRibbonButton2.Visible


            ' The version text is split on ":" and its first part converted, so "16.0" gives 16.
            ' Any failure in this block, including loading the options, leaves the version at 14
            ' and skips the rest of the block.
            excelversion = Int((Split(ExcelApp.Version, ":"))(0))
            LogMessageToFile(excelversion)
        Catch ex As Exception
            excelversion = 14
        End Try


        Try

            If CheckSettingPage = True Then

                QuoteMedia = New DSQuoteMedia(_applicationOptions, _cancellationTokenSource.Token)
                ' The seller list holds just this one seller, which RefreshAllVBA iterates.
                DataSellers = New List(Of DataSeller)({QuoteMedia})
                Dim newDS As CandleAutoUpdatingCache = New CandleAutoUpdatingCache(QuoteMedia)
                Dim factory As IndicatorFactory = New IndicatorFactory(QuoteMedia, newDS)
                ' The cache starts updating before the indicators are initialized with it and the
                ' factory.
                newDS.StartUpdate()

                IndicatorContainer.InitIndicators(newDS, factory)
            End If
        Catch ex As Exception

            LogMessageToFile(ex)

        End Try


        Try
            mainurlforapisetting = "http://api.example/rtd/api/v1.1/"


            DevExpress.UserSkins.BonusSkins.Register()
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.Skins.SkinManager.EnableMdiFormSkins()


            ' The response is disposed without being read, and any failure, including the 1.2
            ' second timeout, is swallowed, so startup continues either way.
            Dim url2 As String = mainurlforapisetting + "getQuotemediaUserStatus?mc=" + GetMachineCode()
            Dim httpRequest2 As WebRequest = WebRequest.Create(url2)
            httpRequest2.Timeout = 1200
            Using httpResponse2 As WebResponse = httpRequest2.GetResponse()
            End Using
        Catch ex As Exception

        End Try


        If CheckSettingPage = True Then

            Try
                ' The reply is expected to be three "#"-separated integers: "45#3600#8000" gives
                ' 45, 3600 and 8000. If it has fewer parts or a part is not numeric, the catch
                ' resets all three to the defaults, including any already assigned.
                Dim result As String = XLLModule.XLLContainer.getURLString(mainurlforapisetting + "getCacheValues", True)
                Short_Time = Int(result.Split(New Char() {"#"c})(0))
                Medium_Time = Int(result.Split(New Char() {"#"c})(1))
                Long_Time = Int(result.Split(New Char() {"#"c})(2))
            Catch ex As Exception
                Short_Time = 30
                Medium_Time = 3200
                Long_Time = 9000
            End Try
        Else
            Short_Time = 30
            Medium_Time = 3200
            Long_Time = 9000
        End If

        Try
            mycache.LoadFromFile()
        Catch ex As Exception

        End Try

        Try
            If CheckSettingPage = True Then
                ' QuoteMedia exists only when CheckSettingPage was True and construction
                ' succeeded; otherwise this throws and the catch ignores it. Stream fields are
                ' refreshed before streaming starts.
                If QuoteMedia.IsActive Then
                    ExcelHelper.RefreshStreamFields()
                    QuoteMedia.StartStreaming()
                End If
            End If

        Catch ex As Exception

        End Try

        ' The timers and the exception handler are set up outside any Try, so they still run when
        ' earlier blocks failed.
        SetAutoRefreshTimers()

        AddExceptionHandler()

    End Sub

    Function CorrectFormat(ByVal wrongformat As String) As String
        ' Replace is case-sensitive here, so only lower-case tokens change: "yyyy-mm-dd hh"
        ' becomes "yyyy-m-d HH", and "MM" is left as it is.
        Dim CorrectF As String = Replace(wrongformat, "mm", "m")
        CorrectF = Replace(CorrectF, "dd", "d")
        CorrectF = Replace(CorrectF, "hh", "HH")
        Return CorrectF
    End Function

    Function ZeroAdded(ByVal val As String) As String

        Dim CorrectF As String = val
        ' Only one-character strings are padded: "7" becomes "07", while "12" and "" are returned
        ' unchanged.
        If Len(val) = 1 Then
            CorrectF = "0" & val
        End If


        Return CorrectF

    End Function


    ''' <summary>
    ''' Reads and writes the shared publicvars flag, so code outside this class sees the same
    ''' refresh state.
    ''' </summary>
    Private Property RefreshingData As Boolean
        Get
            Return publicvars.RefreshingData
        End Get
        Set(value As Boolean)
            publicvars.RefreshingData = value
        End Set
    End Property
    Sub RefreshAll(sender As Object, control As IRibbonControl, pressed As Boolean) Handles RefreshNow.OnClick
        Try
            ' The RTD servers are restarted before the cells are refreshed with "=" as the formula
            ' argument, and any failure is logged instead of being shown.
            ExcelApp.RTD.RestartServers()
            ExcelHelper.RefreshAllCellsByFormula("=")
        Catch ex As Exception
            LogMessageToFile(ex)
        End Try
    End Sub

    Function QM_streamingActive() As Boolean
        ' The check uses a 20-second window: 25 seconds since the last message gives False, and
        ' exactly 20 still gives True.
        Dim timesincelastmessage = Now().Subtract(qmTimeOfLastMessage)
        If timesincelastmessage.TotalSeconds > 20 Then
            Return False
        Else
            Return True

        End If
    End Function

    Public Sub RefreshAllVBA() 'Required by VBA library

        Try
            ' Only active sellers take part. RefreshingData is cleared before CalculateFull, so
            ' the recalculation runs with the flag off while each seller still has
            ' ExpectingCacheValue set; those flags are then cleared.
            RefreshingData = True
            For Each ds As DataSeller In DataSellers
                If ds.IsActive Then
                    ds.RunGroupCall()
                    ds.ExpectingCacheValue = True
                End If
            Next

            GroupCalls.RunGroupCall()
            RefreshingData = False

            ExcelApp.CalculateFull()

            For Each ds As DataSeller In DataSellers
                If ds.IsActive Then
                    ds.ExpectingCacheValue = False
                End If
            Next
        Catch ex As Exception
            LogMessageToFile(ex)
        Finally
            ' Resets the flag when a call above throws before the normal reset.
            RefreshingData = False
        End Try
    End Sub

    Public Shared Function GetExcelVersion() As Integer
        Dim xlVer As Integer = 0, xlBuild As Integer = 0
        Dim objXL = Nothing
        Try
            ' This starts a separate Excel instance through COM just to read its version; any
            ' failure leaves the result at 0.
            objXL = CreateObject("Excel.Application")
            xlVer = objXL.Version
            xlBuild = objXL.Build
        Catch ex As Exception
        Finally
            ' The release has its own Try because objXL is still Nothing when CreateObject failed.
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objXL)
            Catch
            End Try
            System.GC.Collect()
        End Try

        Return xlVer
    End Function
    Public Shared Function ShortURL(ByVal longURL As String)
        ' Returns the 8 characters starting at index 1 of the Base64 form of a new GUID, so each
        ' call gives a different value.
        Return (Convert.ToBase64String(Guid.NewGuid().ToByteArray())).Substring(1, 8)
    End Function
    Public Shared Function LongURL(ByVal ShortURL As String)
        ' Built the same way as ShortURL.
        Return (Convert.ToBase64String(Guid.NewGuid().ToByteArray())).Substring(1, 8)

    End Function

    Public Shared Function GetUrlStringMain(url As String, Optional Cached As Boolean = True)
        ' Calls made without the second argument use the cache, because Cached defaults to True.
        Return XLLModule.XLLContainer.getURLString(url, Cached)
    End Function

    Private Sub App_WorkbookOpen() Handles AdxExcelAppEvents1.WorkbookOpen, AdxExcelAppEvents1.NewWorkbook
    End Sub

    Public Function getFormattedOptionChain(ByVal Symbol As String)
        Try
            ' The query is laid out as alternating names and values, ending with Nothing.
            Dim symbolquery As String() = {"symbol", Symbol, "greeks", "True", "inclExpired", "False", "money", "All", Nothing}
            Dim lst As DataTable = QuoteMedia.GetList("getOptionChain", symbolquery)
            Dim CallOptions As List(Of Quotes) = SeparateListByOptionType(lst, called)
            Dim PutOptions As List(Of Quotes) = SeparateListByOptionType(lst, CallPutType.Put.ToString)

            ' This is an inner join on expiry and strike, so a strike listed for only one side is
            ' dropped, and duplicate keys give one row per call–put pair. Call fields keep their
            ' plain names and put fields get a "P" suffix.
            Dim mergedOptions =
                From c In CallOptions
                Join p In PutOptions
                On New With {Key c.ExpiryDate, Key c.Strike} Equals New With {Key p.ExpiryDate, Key p.Strike}
                Select New QuotesList With {.Symbol = c.Symbol,
        .Last = c.Last, .Change = c.Change, .Vol = c.Vol, .Bid = c.Bid, .Ask = c.Ask, .OpenInt = c.OpenInt,
        .ContractHigh = c.ContractHigh, .ContractLow = c.ContractLow, .Delta = c.Delta, .Gamma = c.Gamma,
        .Theta = c.Theta, .Rho = c.Rho, .Vega = c.Vega, .ImpliedVolatality = c.ImpliedVolatality,
        .Strike = c.Strike,
        .SymbolP = p.Symbol,
        .LastP = p.Last, .ChangeP = p.Change, .VolP = p.Vol, .BidP = p.Bid, .AskP = p.Ask, .OpenIntP = p.OpenInt,
        .ContractHighP = p.ContractHigh, .ContractLowP = p.ContractLow, .DeltaP = p.Delta, .GammaP = p.Gamma,
        .ThetaP = p.Theta, .RhoP = p.Rho, .VegaP = p.Vega, .ImpliedVolatalityP = p.ImpliedVolatality, .ExpiryDate = c.ExpiryDate}

            Dim joinedList As List(Of QuotesList) = mergedOptions.ToList()
            Return ToDataTable(joinedList)
        Catch ex As Exception
            ' Any failure in fetching, splitting or joining makes the function return Nothing.
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' The filter compares the "callput" column to callPut exactly and is case-sensitive, so
    ''' the caller must pass the same spelling the table uses, such as the shared "Call" value.
    ''' </summary>
    Shared Function SeparateListByOptionType(ByVal mydatatable As DataTable, ByVal callPut As String) As List(Of Quotes)


        ' Every row is projected first and filtered afterwards; Field(Of Double?) turns DBNull
        ' into Nothing, and a missing column throws.
        Dim options =
             From calldata In mydatatable
             Select New Quotes With {
             .Symbol = calldata.Field(Of String)("symbolstring"),
             .Last = calldata.Field(Of Double?)("last"),
             .Change = calldata.Field(Of Double?)("change"),
             .Vol = calldata.Field(Of Double?)("contractvolume"),
             .Bid = calldata.Field(Of Double?)("bid"),
             .Ask = calldata.Field(Of Double?)("ask"),
             .OpenInt = calldata.Field(Of Double?)("openinterest"),
             .ContractHigh = calldata.Field(Of Double?)("contracthigh"),
             .ContractLow = calldata.Field(Of Double?)("contractlow"),
             .Delta = calldata.Field(Of Double?)("delta"),
             .Gamma = calldata.Field(Of Double?)("gamma"),
             .Theta = calldata.Field(Of Double?)("theta"),
             .Rho = calldata.Field(Of Double?)("rho"),
             .Vega = calldata.Field(Of Double?)("vega"),
             .ImpliedVolatality = calldata.Field(Of Double?)("impvol"),
             .Strike = calldata.Field(Of Double?)("strike"),
             .CallPut = calldata.Field(Of String)("callput"),
             .ExpiryDate = calldata.Field(Of String)("expirydate")}

        Return options _
      .Where(Function(x) x.CallPut = callPut) _
      .ToList()


    End Function


    Public Shared Function ToDataTable(Of T)(ByVal data As IList(Of T)) As DataTable
        ' One column is made per public property of T; nullable types are unwrapped to their
        ' underlying type, because DataTable columns cannot be Nullable.
        Dim properties As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))
        Dim table As New DataTable()
        For Each prop As PropertyDescriptor In properties
            table.Columns.Add(prop.Name,
                              If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType))
        Next
        For Each item As T In data
            Dim row As DataRow = table.NewRow()
            For Each prop As PropertyDescriptor In properties
                ' Nothing values are stored as DBNull. An empty list gives a table with all the
                ' columns and no rows.
                row(prop.Name) = If(prop.GetValue(item), DBNull.Value)
            Next
            table.Rows.Add(row)
        Next
        Return table
    End Function

    Public Sub StreamingOff()
    End Sub
    Public Sub StreamingOn()
    End Sub


End Class
