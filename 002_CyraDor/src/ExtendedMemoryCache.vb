''' <summary>
''' Stores text values in memory under uppercase keys, each entry given its own expiry. URLs are
''' shortened and uppercased before they are stored. When a key is added again, the old entry is
''' either replaced or kept, depending on a flag. The contents can be saved to a gzip-compressed
''' file in the temp folder and read back later. Entries that are loaded never replace entries
''' already in memory.
''' </summary>
Public Class ExtendedMemoryCache
    Inherits System.Runtime.Caching.MemoryCache
    Implements Pelteren.Common.IApplicationCache

    ''' <summary>
    ''' Shared by every instance: the extra seconds are added to the default expiry of each URL that
    ''' is added.
    ''' </summary>
    Public Shared Property ExtraCacheSeconds As Integer = 0
    ''' <summary>
    ''' Shared, so saves and loads in any instance are serialized on the one file they all use.
    ''' </summary>
    Private Shared _fileLock As New Object

    Public Sub New(name As String, Optional config As Specialized.NameValueCollection = Nothing)
        MyBase.New(name, config)
    End Sub

    Public Sub Add(url As String, data As String, Optional shouldOverwrite As Boolean = True) Implements Pelteren.Common.IApplicationCache.Add
        ' Keys are stored as the shortened URL in uppercase, so lookups must pass that same form.
        url = XLLModule.XLLContainer.ShortURL(url).ToUpper
        Dim cacheItem As New ExtendedCacheItem(data, UrlCacheExpiration(url))
        AddCacheItem(url, cacheItem, shouldOverwrite)
    End Sub

    ''' <summary>
    ''' Always overwrites, with a fixed expiry chosen by the caller rather than one derived from the
    ''' URL.
    ''' </summary>
    Public Sub Add(url As String, data As String, expiryTime As Date) Implements Pelteren.Common.IApplicationCache.Add
        url = XLLModule.XLLContainer.ShortURL(url).ToUpper
        Dim cacheItem As New ExtendedCacheItem(data, expiryTime)
        AddCacheItem(url, cacheItem, True)
    End Sub

    Public Function GetCacheValue(key As String) As String Implements Pelteren.Common.IApplicationCache.GetCacheValue
        ' Only the case is normalized here; a key matches an entry stored by Add only when the
        ' caller passes the already shortened URL.
        key = key.ToUpper
        If Me.Contains(key) Then
            'get the url out of the cache object
            Return Me.GetCacheItem(key).Value.Value()
        Else
            Return Nothing
        End If
    End Function

    Public Sub Clear() Implements Pelteren.Common.IApplicationCache.Clear
        If Me.GetCount < 1 Then
            MsgBox("Cache is already empty.")
        Else
            ' Failures while removing are ignored, so the loop goes on to the remaining keys.
            For Each row As KeyValuePair(Of String, Object) In Me
                Try
                    Me.Remove(row.Key)
                Catch ex As Exception 'it might already be evicted from the cache
                End Try
            Next
            MsgBox("Cache cleared successfully.")
        End If
    End Sub

    Public Sub ClearKeys(ParamArray keys() As String) Implements Pelteren.Common.IApplicationCache.ClearKeys
        If Me.GetCount < 1 Then Return
        ' Keys are removed exactly as given, with no uppercasing, so they must match the stored
        ' uppercase form.
        For Each key In keys
            Try
                Me.Remove(key)
            Catch ex As Exception 'it might already be evicted from the cache
            End Try
        Next
    End Sub

    Public Sub ClearKeysStartingWith(pattern As String) Implements Pelteren.Common.IApplicationCache.ClearKeysStartingWith
        If Me.GetCount < 1 Then Return
        For Each row As KeyValuePair(Of String, Object) In Me
            Try
                ' StartsWith is case-sensitive here, and stored keys are uppercase.
                If row.Key.StartsWith(pattern) Then
                    Me.Remove(row.Key)
                End If
            Catch ex As Exception 'it might already be evicted from the cache
            End Try
        Next
    End Sub

    Public Sub ClearDatasellerKeys(datasellerShortName As String) Implements Pelteren.Common.IApplicationCache.ClearDatasellerKeys
        ' The prefix has no trailing slash, so "ab" matches DATASELLER_AB/... and also any key
        ' beginning DATASELLER_ABC.
        ClearKeysStartingWith(String.Format("DATASELLER_{0}", datasellerShortName.ToUpper))
    End Sub

    Public Function GetDatasellerKey(datasellerShortName As String, symbol As String, metric As String) As Object Implements Pelteren.Common.IApplicationCache.GetDatasellerKey
        ' For example ("abc", "xyz", "close") gives DATASELLER_ABC/XYZ/CLOSE.
        Return String.Format("DATASELLER_{0}/{1}/{2}", datasellerShortName.ToUpper, symbol.ToUpper, metric.ToUpper)
    End Function

    Private Sub AddCacheItem(key As String, value As ExtendedCacheItem, shouldOverwrite As Boolean)
        'check if the url is already in the cache
        If Me.Contains(key) Then
            'optionally overwrite the url value in the cache since it could have changed
            If shouldOverwrite Then
                ' MemoryCache.Add does not replace an existing entry, so the old one is removed
                ' first to let the new value and expiry take effect.
                Me.Remove(key) 'remove the existing cache item (it may have a different value for expiry)
                MyBase.Add(key, value, value.Expiration) 'add the new item
            End If
        Else
            'add the url to the cache with a custom policy
            MyBase.Add(key, value, value.Expiration)
        End If
    End Sub

    Public Enum TimeException
        Daily = 1
        Weekly = 2
        Monthly = 3
        Quarterly = 4
    End Enum

    ''' <summary>
    ''' Turns a URL into an absolute expiry, built from local time and wrapped in a DateTimeOffset.
    ''' </summary>
    Private Shared Function UrlCacheExpiration(url As String) As DateTimeOffset
        Dim newExpiry As DateTime
        Dim exceptionCase As Integer? = UrlCacheException(url)
        If exceptionCase IsNot Nothing Then
            Select Case exceptionCase
                Case TimeException.Daily
                    newExpiry = Date.Today.AddDays(1)
                Case TimeException.Weekly
                    newExpiry = Date.Today.AddDays((DayOfWeek.Monday - Date.Today.DayOfWeek + 7) Mod 7)
                Case TimeException.Monthly
                    newExpiry = Date.Today.AddDays(-Date.Today.Day + 1).AddMonths(1)
                Case TimeException.Quarterly
                    Dim quarterNum As Double = Math.Floor((Date.Today.Month - 1) / 3 + 1)
                    If quarterNum >= 4 Then
                        newExpiry = New Date(Date.Today.Year + 1, 1, 1)
                    Else
                        newExpiry = New Date(Date.Today.Year, ((quarterNum - 1) * 3) + 4, 1)
                    End If
                Case Else
                    'do nothing
            End Select
        Else
            ' The default expiry is now plus Short_Time plus ExtraCacheSeconds; with values of 60
            ' and 30, for example, an entry lives for 90 seconds.
            newExpiry = Date.Now.AddSeconds(publicvars.Short_Time + ExtraCacheSeconds)
        End If
        Return New DateTimeOffset(newExpiry)
    End Function

    Private Shared Function UrlCacheException(url As String) As Integer?
        url = url.ToLower
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns a separate Hashtable; if enumeration fails partway, the entries copied so far are
    ''' returned.
    ''' </summary>
    Public Function ShowContents() As Hashtable Implements Pelteren.Common.IApplicationCache.ShowContents
        Dim tableCopy As New Hashtable
        Try
            For Each row As KeyValuePair(Of String, Object) In Me
                tableCopy.Add(row.Key, row.Value)
            Next
        Catch ex As Exception
        End Try
        Return tableCopy
    End Function

    Private Shared Function GetCacheFilePath() As String
        ' Every instance reads and writes this one file name in the add-in's temp folder.
        Return System.IO.Path.Combine(XLLModule.XLLContainer.GetTempFolder, "DataFile.dat")
    End Function

    Public Sub SaveToFile() Implements Pelteren.Common.IApplicationCache.SaveToFile
        Try
            ' An empty cache returns before the file is opened with FileMode.Create, so an earlier
            ' save is not truncated.
            If GetCount = 0 Then Return
            SyncLock _fileLock
                Dim filePath As String = GetCacheFilePath()
                Dim tableCopy As New Hashtable
                ' The entries are copied into a plain Hashtable, and that copy is what gets
                ' serialized.
                For Each row As KeyValuePair(Of String, Object) In Me
                    tableCopy.Add(row.Key, row.Value)
                Next
                Using fs As New System.IO.FileStream(filePath, System.IO.FileMode.Create)
                    Using gzipStream As New System.IO.Compression.GZipStream(fs, System.IO.Compression.CompressionMode.Compress)
                        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                        bf.Serialize(gzipStream, tableCopy)
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            Logging.LogMessageToFile(ex, Nothing)
            Console.WriteLine("Failed to save cache. Reason: " & ex.Message)
        End Try
    End Sub

    Public Sub LoadFromFile() Implements Pelteren.Common.IApplicationCache.LoadFromFile
        Try
            Dim filePath As String = GetCacheFilePath()
            If Not System.IO.File.Exists(filePath) Then Return
            SyncLock _fileLock
                Dim tempTable As Hashtable
                Dim formatter As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Using fs As New System.IO.FileStream(filePath, System.IO.FileMode.Open)
                    Using gzipStream As New System.IO.Compression.GZipStream(fs, System.IO.Compression.CompressionMode.Decompress)
                        formatter = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                        tempTable = CType(formatter.Deserialize(gzipStream), Hashtable)
                    End Using
                End Using
                ' Passing False keeps any entry already in memory, and each loaded entry keeps the
                ' expiry it was saved with.
                For Each row In tempTable
                    AddCacheItem(row.Key, row.Value, False)
                Next
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes only the saved file; the entries in memory stay.
    ''' </summary>
    Public Sub ClearFile() Implements Pelteren.Common.IApplicationCache.ClearFile
        Try
            Dim filePath As String = GetCacheFilePath()
            If System.IO.File.Exists(filePath) Then
                System.IO.File.Delete(filePath)
                MsgBox("Cache file deleted successfully.")
            Else
                MsgBox("Cache file does not exist.")
            End If
        Catch ex As Exception
            Logging.LogMessageToFile(ex, Nothing)
            Console.WriteLine("Failed to clear cache file. Reason: " & ex.Message)
        End Try
    End Sub
End Class
