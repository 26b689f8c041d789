Imports System.IO
Imports System.Security.Authentication
Imports System.Threading
Imports Newtonsoft.Json
Imports Pelteren.Common

''' <summary>
''' Implements sid sharing between different instances
''' </summary>
Public Class QuoteMediaAuthenticationProviderShareSidDecorator
    Implements IAuthenticationProvider

    ''' <summary>
    ''' Serves two purposes: the minimum gap between server session checks, and the longest wait on
    ''' the lock file before it is treated as abandoned.
    ''' </summary>
    Private Const MaxWaitMilliseconds = 2000

    Private ReadOnly _originalProvider As IAuthenticationProvider
    Private ReadOnly _applicationOptions As IApplicationOptions
    Private _user As String
    Private _authUrl As String
    Private _sharedStorageFilePath As String
    Private _lockFilePath As String

    ''' <summary>
    ''' Starts at construction, so no server check happens in GetSid during the first 2000 ms.
    ''' </summary>
    Private lastSessionValidationTime As DateTime = DateTime.Now

    ''' <summary>
    ''' !! Critical section - shared by all instances; change it only under <see cref="_fileLock"/>
    ''' </summary>
    Private Shared sidCache As Dictionary(Of String, UserSessionInfo) = New Dictionary(Of String, UserSessionInfo)()

    ''' <summary>
    ''' Protects <see cref="sidCache"/> dictionary (critical section) from access violation by different thread,
    ''' shared like the dictionary so that every instance takes the same lock
    ''' </summary>
    Private Shared _fileLock As Object = New Object()

    Public Sub New(originalProvider As IAuthenticationProvider,
                   applicationOptions As IApplicationOptions)

        _originalProvider = originalProvider
        _applicationOptions = applicationOptions

        'If it is a first Excel instance - cleare temporary files and folders
        Dim processes = Process.GetProcessesByName("EXCEL")
        ' Leftover files are cleared only when exactly one EXCEL process is running. This drops
        ' any stale sid or lock left by an earlier session, while other running instances keep
        ' theirs.
        If processes Is Nothing OrElse processes.Length = 1 Then
            ' Reading this property also creates the QuoteMedia folder if it is missing.
            File.Delete(SharedStorageFilePath)
            File.Delete(LockFilePath)
        End If
    End Sub

    Public Function WithAuthenticationUrl(url As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithAuthenticationUrl
        _authUrl = url
        _originalProvider.WithAuthenticationUrl(url)
        Return Me
    End Function

    Public Function WithUser(user As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithUser
        _user = user
        _originalProvider.WithUser(user)
        Return Me
    End Function

    Public Function WithPassword(password As String) As IAuthenticationProvider Implements IAuthenticationProvider.WithPassword
        _originalProvider.WithPassword(password)
        Return Me
    End Function

    ''' <summary>
    ''' Order matters. First reload from the file when the entry is missing or expired, or when the
    ''' last successful check is over 2000 ms old and the server rejects the sid. Then drop the
    ''' entry if it is still invalid. Only then log in again.
    ''' </summary>
    Public Function GetSid() As String Implements IAuthenticationProvider.GetSid
        Dim key = GetKey()

        If (Not sidCache.ContainsKey(key) OrElse sidCache(key).ExpiredAt <= DateTime.Now) Then
            ' The reload replaces the whole shared dictionary, so sessions stored by other Excel
            ' instances become visible here.
            RestoreCacheFromFile()
        ElseIf (sidCache.ContainsKey(key) AndAlso (DateTime.Now - lastSessionValidationTime).TotalMilliseconds > MaxWaitMilliseconds AndAlso Not IsSessionValid()) Then
            'Clear invalid session
            RestoreCacheFromFile()
        End If

        ' Checked again after the reload, because the file can hold the same rejected sid.
        ' Removing the entry forces a new login below.
        If (sidCache.ContainsKey(key) AndAlso (DateTime.Now - lastSessionValidationTime).TotalMilliseconds > MaxWaitMilliseconds AndAlso Not IsSessionValid()) Then
            'Clear invalid session
            SyncLock _fileLock
                sidCache.Remove(key)
            End SyncLock
        End If

        If (Not sidCache.ContainsKey(key) OrElse sidCache(key).ExpiredAt <= DateTime.Now) Then
            ' A new login writes its sid to the shared file for the other instances.
            Return ForceAuthenticate()
        End If

        Return sidCache(key).Sid
    End Function

    Public Function ForceAuthenticate() As String Implements IAuthenticationProvider.ForceAuthenticate
        Dim key = GetKey()
        ' If the wrapped provider throws, the cache and the file stay unchanged.
        Dim newSid As String = _originalProvider.ForceAuthenticate()

        ' Reloaded first, so that the file written below keeps the sessions other instances stored;
        ' under the lock, so that no other thread replaces the cache before it is written.
        SyncLock _fileLock
            RestoreCacheFromFile()

            If (sidCache.ContainsKey(key)) Then
                sidCache(key) = New UserSessionInfo(newSid)
            Else
                sidCache.Add(key, New UserSessionInfo(newSid))
            End If

            StoreCacheToFile()
        End SyncLock

        Return newSid
    End Function

    Public Function IsSessionValid(Optional sid As String = Nothing) As Boolean Implements IAuthenticationProvider.IsSessionValid
        Dim key = GetKey()
        Dim currentSid As String

        If (sidCache Is Nothing OrElse Not sidCache.ContainsKey(key)) Then
            currentSid = sid
        Else
            ' An explicitly passed sid takes precedence over the cached one. With no cached entry
            ' and no argument, Nothing is passed on.
            currentSid = If(sid, sidCache(key).Sid)
        End If

        Dim sessionFlag = _originalProvider.IsSessionValid(currentSid)

        ' Only a successful check resets the timer. After a failed one, the next GetSid checks the
        ' server again straight away.
        If (sessionFlag) Then
            lastSessionValidationTime = DateTime.Now
        End If

        Return sessionFlag
    End Function

    Private Function GetKey() As String
        Dim url = If(_authUrl, _applicationOptions.QuoteMediaAuthenticationUrl)
        Dim user = If(_user, _applicationOptions.QuoteMediaUser)
        ' For example, url "u1" and user "bob" give "u1_bob". A Nothing user gives "u1_".
        Return String.Format("{0}_{1}", url, user)
    End Function

    ''' <summary>
    ''' Reads json data from File and write into <see cref="sidCache"/>
    ''' </summary>
    Private Sub RestoreCacheFromFile()
        ' When the file does not exist, the in-memory cache is left as it is.
        If (File.Exists(SharedStorageFilePath)) Then
            Try
                WaitForStorageIsAvailable()
                ' SyncLock orders threads within this process. The .lock file is the marker seen
                ' by other Excel processes.
                SyncLock _fileLock
                    LockStorageFile()

                    Using reader = New StreamReader(SharedStorageFilePath)
                        Dim json As String = reader.ReadToEnd()
                        ' An empty file (another instance is writing it) leaves the cache as it is.
                        sidCache = If(JsonConvert.DeserializeObject(Of Dictionary(Of String, UserSessionInfo))(json), sidCache)
                    End Using
                End SyncLock
            Catch ex As Exception
                Logging.LogMessageToFile(ex, Nothing)
            Finally
                ' The lock file is removed on every exit path, including when the read failed.
                UnlockStorageFile()
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Write data from <see cref="sidCache"/> into Json file
    ''' </summary>
    Private Sub StoreCacheToFile()
        Try
            WaitForStorageIsAvailable()
            SyncLock _fileLock
                LockStorageFile()

                ' FileMode.Create truncates the file, so it ends up holding exactly this process's
                ' dictionary, which ForceAuthenticate has just reloaded from the file.
                Using stream = File.Open(SharedStorageFilePath, FileMode.Create)
                    Using writer As New StreamWriter(stream)
                        Dim json As String = JsonConvert.SerializeObject(sidCache, Formatting.Indented)
                        writer.Write(json)
                    End Using
                End Using
            End SyncLock
        Catch ex As Exception
            Logging.LogMessageToFile(ex, Nothing)
        Finally
            UnlockStorageFile()
        End Try
    End Sub

    ''' <summary>
    ''' Sleep current thread or unlock file in case of deadlock.
    ''' Every 100 milisecond it checks if file is locked. Unlock .lock file if max wait time exceeded
    ''' </summary>
    Private Sub WaitForStorageIsAvailable()
        ' Polls every 100 ms. Once more than 2000 ms have passed, the lock is deleted and the
        ' method returns, so one wait lasts about 2.1 s at most.
        Dim elapsed As New Stopwatch
        elapsed.Start()

        While IsStorageFileLocked()
            Thread.Sleep(100)

            If (elapsed.ElapsedMilliseconds > MaxWaitMilliseconds) Then
                'Deadlock. Unlock file and try again
                Try
                    elapsed.Stop()
                    UnlockStorageFile()
                Catch ex As Exception
                    Logging.LogMessageToFile(ex, Nothing)
                End Try
                Return
            End If
        End While
    End Sub

    Private Sub LockStorageFile()
        ' A lock file that already exists is left in place and not recreated.
        If (IsStorageFileLocked()) Then Return

        Using stream = File.Create(LockFilePath)
        End Using
    End Sub

    Private Sub UnlockStorageFile()
        If (IsStorageFileLocked()) Then File.Delete(LockFilePath)
    End Sub

    Private Function IsStorageFileLocked() As Boolean
        Return File.Exists(LockFilePath)
    End Function

    Private ReadOnly Property SharedStorageFilePath() As String
        Get
            If (String.IsNullOrEmpty(_sharedStorageFilePath)) Then
                'Write in ApplicationData directory
                Dim appPath = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "QuoteMedia")
                If (Not Directory.Exists(appPath)) Then
                    Directory.CreateDirectory(appPath)
                End If

                _sharedStorageFilePath = System.IO.Path.Combine(appPath, "shared_sid_storage.json")
            End If

            Return _sharedStorageFilePath
        End Get
    End Property

    Private ReadOnly Property LockFilePath() As String
        Get
            ' Example: ...\QuoteMedia\shared_sid_storage.json becomes
            ' ...\QuoteMedia\shared_sid_storage.lock.
            If (String.IsNullOrEmpty(_lockFilePath)) Then _lockFilePath = SharedStorageFilePath.Replace(".json", ".lock")
            Return _lockFilePath
        End Get
    End Property
End Class
