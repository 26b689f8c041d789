' An Excel XLL add-in module for Add-in Express, plus a nested shared helper class that worksheet
' functions call. The helpers keep process-wide state: streaming flags, a dictionary of streamed
' values, one lazily loaded options object and at most one cache-watch form. Web data is fetched
' through getURLString and WebClientAlternative_string, which reuse a shared URL cache before
' making a request. Most helpers log exceptions and return a sentinel ("", "NA" or Nothing) rather
' than raise them into Excel. The numeric helpers turn quoted text into Doubles under the current
' culture.
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports System.ComponentModel
Imports System.IO
Imports System.Text.RegularExpressions
Imports NorriRia.Utilities
Imports Newtonsoft.Json.Linq
Imports Pelteren.Common
Imports QuoteMedia.Streamer.Client
Imports QuoteMedia.Streamer.Common
Imports CyraDor.inputhandler
Imports CyraDor.RealTimeDataResults
Imports AddinExpress.RTD
Imports CyraDor.Streaming.Freerealtime
Imports System.Web
Imports System.Windows.Forms
Imports System.Linq
Imports CyraDor.Streaming.Alpha
Imports CyraDor.Streaming.Polygon
Imports CyraDor.Streaming.Tiingo

Imports Microsoft.Office.Interop


Partial Public Class XLLModule
    Inherits AddinExpress.MSO.ADXXLLModule
    ''' <summary>
    ''' Shared flags, so every caller sees one value: streaming starts enabled and the RTD server
    ''' starts marked as not running.
    ''' </summary>
    Public Shared IsStreamingEnabled As Boolean = True
    Public Shared IsRtdServerRun As Boolean = False

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        'This call is required by the Component Designer
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Shows the message, the inner message and the inner stack trace; the ?. operators give empty
    ''' text when there is no inner exception. Setting Handled marks the error as dealt with for
    ''' Add-in Express.
    ''' </summary>
    Private Sub XLLModule1_OnError(ByVal e As AddinExpress.MSO.ADXErrorEventArgs) Handles MyBase.OnError
        MsgBox(String.Format("{0}{1}{2}{3}{4}", e.ADXError.Message, Environment.NewLine, e.ADXError.InnerException?.Message, Environment.NewLine, e.ADXError.InnerException?.StackTrace), MsgBoxStyle.OkOnly)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shadows the base property so callers get the typed module; CType raises an
    ''' InvalidCastException if the current instance is some other module type.
    ''' </summary>
    Public Shared Shadows ReadOnly Property CurrentInstance() As XLLModule
        Get
            Return CType(AddinExpress.MSO.ADXXLLModule.CurrentInstance, XLLModule)
        End Get
    End Property

    Friend Class XLLContainer


        Private Shared _applicationOptions As IApplicationOptions
        ''' <summary>
        ''' Created and loaded on the first read; later reads reuse the same object without loading
        ''' again.
        ''' </summary>
        Private Shared ReadOnly Property ApplicationOptions As ApplicationOptions
            Get
                If _applicationOptions Is Nothing Then
                    _applicationOptions = New ApplicationOptions()
                    _applicationOptions.Load(Nothing)
                End If
                Return _applicationOptions
            End Get

        End Property


        Friend Shared ReadOnly Property _Module As XLLModule
            Get
                Return CType(AddinExpress.MSO.ADXXLLModule.CurrentInstance, XLLModule)
            End Get
        End Property


        ''' <summary>
        ''' Latest streamed value per symbol and data point, e.g. symbol "IBM" with "last" is stored
        ''' under "IBM_last".
        ''' </summary>
        Private Shared ReadOnly StreamCache As New Dictionary(Of String, String)

        Private Shared Function GetCacheKey(ByVal symbol As String, ByVal dataPoint As String) As String
            Return $"{symbol}_{dataPoint}"
        End Function


        ''' <summary>
        ''' Inserts or overwrites, so only the most recent result per key is kept; the return value
        ''' is always True.
        ''' </summary>
        Public Shared Function AddOrUpdateStreamData(ByVal symbol As String, ByVal dataPoint As String, ByVal result As String) As Boolean

            Dim key As String = GetCacheKey(symbol, dataPoint)
            If StreamCache.ContainsKey(key) Then
                StreamCache(key) = result
            Else
                StreamCache.Add(key, result)
            End If

            Return True
        End Function

        ''' <summary>
        ''' A missing key yields String.Empty, so a caller can't tell it apart from a stored empty
        ''' result.
        ''' </summary>
        Public Shared Function GetStreamCachedValue(ByVal symbol As String, ByVal dataPoint As String) As String

            Dim key As String = GetCacheKey(symbol, dataPoint)
            Dim result As String = Nothing
            If Not TryGetCacheValue(key, result) Then
                Return String.Empty
            End If
            Return result

        End Function
        Private Shared Function TryGetCacheValue(ByVal key As String, ByRef result As String) As Boolean
            result = String.Empty
            ' On a miss, TryGetValue resets result to Nothing; the If(..., False) turns the
            ' nullable result of ?. into a plain Boolean.
            Return If(StreamCache?.TryGetValue(key, result), False)
        End Function
        ''' <summary>
        ''' Exceptions escaping the fetch are logged and turned into "".
        ''' </summary>
        Public Shared Function getURLString(ByVal url As String, Optional cached As Boolean = True) As String
            Try
                Return WebClientAlternative_string(url, cached)
            Catch ex As Exception
                Logging.LogMessageToFile(ex, Nothing)
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Uses a subfolder of the roaming AppData folder, creating it when absent; returns Nothing
        ''' if that fails.
        ''' </summary>
        Public Shared Function GetTempFolder() As String

            Try
                Dim appdatafolder As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QuoteMedia")
                If Not Directory.Exists(appdatafolder) Then Directory.CreateDirectory(appdatafolder)
                Return appdatafolder
            Catch ex As Exception
                Logging.LogMessageToFile(ex, Nothing)
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Returns the worksheet Range for the calling cell, or Nothing when there is no cell
        ''' caller or on error. Example: a zero-based caller at RowFirst 4, ColumnFirst 2 gives
        ''' "5-3", which is parsed back to row 5, column 3. SheetNm text such as
        ''' "[Book1.xlsx]Sheet1" splits into workbook "Book1.xlsx" and sheet "Sheet1". For a
        ''' multi-cell caller only the top-left cell is returned.
        ''' </summary>
        Public Shared Function GetCallerAddress()

            Try
                Dim callerRef As AddinExpress.MSO.ADXExcelRef = TryCast(_Module.CallWorksheetFunction(AddinExpress.MSO.ADXExcelWorksheetFunction.Caller), AddinExpress.MSO.ADXExcelRef)
                If callerRef Is Nothing Then Return Nothing

                Dim qualifiedSheetName As String = (_Module.CallWorksheetFunction(AddinExpress.MSO.ADXExcelWorksheetFunction.SheetNm, callerRef)).ToString
                Dim top As Integer = callerRef.RowFirst + 1
                Dim bottom As Integer = callerRef.RowLast + 1
                Dim left As Integer = callerRef.ColumnFirst + 1
                Dim right As Integer = callerRef.ColumnLast + 1
                Dim sameCell As Boolean = top = bottom AndAlso left = right
                Dim cellNotation As String = ""
                cellNotation = top.ToString + "-" + left.ToString
                If Not sameCell Then cellNotation = cellNotation + ":R" + bottom.ToString + "C" + right.ToString
                Dim TopLeft_Row As Integer = CInt(cellNotation.Split("-"c)(0))
                Dim TopLeft_Column As Integer = CInt(cellNotation.Split("-"c)(1).Split(":"c)(0))
                Dim workbookName As String = qualifiedSheetName.Split("]"c)(0).Replace("[", "")
                Dim sheetName As String = qualifiedSheetName.Split("]"c)(1)

                Return AddinModule.CurrentInstance.ExcelApp.Workbooks.Item(workbookName).Sheets(sheetName).cells(TopLeft_Row, TopLeft_Column)

            Catch ex As Exception
                Logging.LogMessageToFile(ex, Nothing)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Clearing the field lets the next call open a fresh form.
        ''' </summary>
        Private Shared Sub cacheFormClosed()
            cacheForm = Nothing
        End Sub

        Private Shared cacheForm As frm_cache_watch

        ''' <summary>
        ''' Keeps at most one cache form open and returns a status string for the calling cell.
        ''' </summary>
        Public Shared Function NorriRiaCache()

            If cacheForm Is Nothing Then
                cacheForm = New frm_cache_watch

                AddHandler cacheForm.FormClosed, AddressOf cacheFormClosed
                cacheForm.Show()

                Return "Opened Cache Form"
            Else
                Return "Cache form already open."
            End If
        End Function

        ''' <summary>
        ''' The cache key is the URL without the base API URL, in upper case, so lookups ignore
        ''' case. When NeedUpdateCacheData is set, the key is cleared first, which forces a new
        ''' request. While RefreshingData is set and WaitList is True, a cache miss queues the URL
        ''' and returns "Refreshing" without fetching. Any failure is logged and returns "NA".
        ''' </summary>
        Public Shared Function WebClientAlternative_string(ByVal myurl As String, Optional ByVal Cached As Boolean = True, Optional WaitList As Boolean = True)
            Try
                Dim shortUrl As String = XLLContainer.ShortURL(myurl).ToUpper
                If publicvars.NeedUpdateCacheData Then
                    publicvars.mycache.ClearKeys(shortUrl)
                End If
                If publicvars.mycache.Contains(shortUrl, Nothing) Then
                    Return publicvars.mycache.GetCacheValue(shortUrl)
                Else
                    If WaitList Then
                        If publicvars.RefreshingData Then
                            GroupCalls.ApiCallWaitlistAdd(myurl)
                            Return "Refreshing"
                        End If
                    End If
                    'getting data
                    Dim calldata = Pelteren.Common.WebRequestHelper.GetShortString($"{myurl}?u={publicvars.MarketXLSEncryptedUsername}")
                    publicvars.mycache.Add(shortUrl, calldata, True)
                    Return calldata
                End If


            Catch ex As Exception
                Logging.LogMessageToFile(ex, Nothing)
                Return "NA"
            End Try
        End Function

        ''' <summary>
        ''' Both '.' and ',' become the culture's decimal separator before parsing. For example, in
        ''' a comma culture "1.5" becomes "1,5", which parses to 1.5. Text holding both marks, such
        ''' as "1,234.5", parses to nothing, and 0 is returned.
        ''' </summary>
        Public Shared Function GetDouble(ByVal doublestring As String) As Double

            Dim TempValue As Double
            Dim sep As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
            Double.TryParse(Replace(Replace(doublestring, ".", sep), ",", sep), TempValue)
            Return TempValue
        End Function

        Public Shared Function GetNumericValue(value As String) As Double
            value = GeneralFunctions.normalizeDecimalSeparator(value)
            Dim rgx As Regex

            Dim res As Double
            ' Empty or non-numeric text falls through this empty branch and returns 0.
            If String.IsNullOrWhiteSpace(value) OrElse IsNumeric(value) = False Then
            ElseIf System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName <> "en" Then
                res = GetDouble(value)
                Return res
            Else
                ' In English cultures every character except digits and '.' is removed, such as
                ' signs and thousands commas. A leading '.' gets a "0", then the text converts
                ' implicitly to Double. Example: "-.5" strips to ".5", becomes "0.5" and is
                ' negated to -0.5 because the trimmed input starts with '-'.
                rgx = New Regex("[^.0-9]")

                If Left(rgx.Replace(value, ""), 1) = "." Then
                    res = "0" & rgx.Replace(value, "")
                Else
                    res = rgx.Replace(value, "")
                End If
                value = Trim(value)
                If Left(value, 1) = "-" Then
                    res = res * -1
                End If

            End If

            Return res
        End Function
        Public Shared Function userid() As String
            Return My.Settings.UserID
        End Function

        Public Shared Function username() As String
            Return My.Settings.UserName
        End Function

        ''' <summary>
        ''' Left-pads a single character with "0": "7" becomes "07", while "12" is returned
        ''' unchanged.
        ''' </summary>
        Public Shared Function ZeroAdded(val As String) As String
            Dim tempval = val
            If Len(val) = 1 Then tempval = "0" + val
            Return tempval
        End Function
        Public Shared Function ShortURL(LongURL As String) As String
            Dim retvar As String = ""
            If LongURL <> "" Then
                ' Removes every occurrence of the base API URL, leaving the path part that serves
                ' as the cache key.
                retvar = Replace(LongURL, publicvars.mainurlforapisetting, "")
            End If
            Return retvar
        End Function


    End Class

End Class
