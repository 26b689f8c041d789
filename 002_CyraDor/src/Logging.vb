' Appends timestamped, version-tagged lines to AddinLog.txt in the add-in temp folder. Once the
' file passes 2 MiB it is renamed with a timestamp, so the next write starts a new one. The
' exception overload formats process, call-site stack, message, inner exceptions, stack trace and
' source into one message and passes it to the string overload, which serializes writes with a
' lock.
Imports System.IO
Imports System.Text
Imports System.Reflection

Module Logging
    Private _loggingLock As New Object
    ''' <summary>
    ''' 2 × 1024 × 1024 bytes.
    ''' </summary>
    Const MaxFileSize As Integer = 2097152

    Public Sub LogMessageToFile(msg As String)
        SyncLock _loggingLock
            Try
                ' Messages of zero or one character are dropped; a Nothing message throws here and
                ' is swallowed by the outer Catch.
                If Not msg.Length > 1 Then Exit Sub

                Dim version As String = ""
                Try
                    ' If the version cannot be read, the prefix stays empty and the line is still
                    ' written.
                    version = "v" & FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location).ProductVersion & ": "
                Catch ex As Exception
                End Try

                Dim datedLine As String = String.Format("{0:G} - {1}{2}", DateTime.Now, version, msg)
                Dim fullpath As String = Path.Combine(XLLModule.XLLContainer.GetTempFolder(), "AddinLog.txt")
                Using sw As StreamWriter = File.AppendText(fullpath)
                    Try
                        sw.WriteLine(datedLine)
                    Finally
                        sw.[Close]()
                    End Try
                End Using

                'Roll the log file over when it gets too large
                If File.Exists(fullpath) Then
                    Dim fi As FileInfo = New FileInfo(fullpath)
                    ' The size check follows the write, so a rolled file holds the line that
                    ' pushed it past the limit.
                    If fi.Length > MaxFileSize Then
                        File.Move(fullpath, Path.Combine(XLLModule.XLLContainer.GetTempFolder(), "AddinLog_" & Date.Now.ToString("yyyyMMddHHmmss") & ".txt"))
                    End If
                End If
            Catch ex As Exception

            End Try
        End SyncLock
    End Sub

    Public Sub LogMessageToFile(ByRef e As Exception, Optional additionalInfo As String = Nothing)
        Try
            If Not e Is Nothing Then 'lets not spend time on objects that do not exist

                Dim msg As New StringBuilder()

                Dim thisProcess As Process = Process.GetCurrentProcess()
                msg.AppendLine(String.Format("Process: {0} - {1}", thisProcess.ProcessName, thisProcess.Id))
                msg.AppendLine("Error occured in a call to:")
                ' This is the stack at the logging call, separate from e.StackTrace below, which
                ' records where the exception was thrown.
                msg.AppendLine(Environment.StackTrace)
                msg.AppendLine($"{e.GetType().Name}: {e.Message}")
                If (Not String.IsNullOrWhiteSpace(additionalInfo)) Then
                    msg.AppendLine($"Additional Info: {additionalInfo}")
                End If

                Dim excep As Exception = e.InnerException
                ' Inner exceptions are numbered from 1 outward; an exception wrapping two nested
                ' ones logs Inner Exception 1 and 2.
                Dim excepCount = 1
                Do While Not excep Is Nothing
                    If excep.Message IsNot Nothing Then
                        msg.AppendLine($"Inner Exception {excepCount} = {excep.Message}")

                    End If
                    excepCount += 1
                    excep = excep.InnerException
                Loop

                If e.StackTrace <> Nothing Then
                    msg.AppendLine("Stack Trace = " & e.StackTrace)
                End If
                If e.Source <> Nothing Then
                    msg.AppendLine("Source = " & e.Source)
                End If
                Call LogMessageToFile(msg.ToString())

            End If

        Catch ex As Exception
            ' Failures while formatting are shown only as a message box when a debugger is
            ' attached; otherwise they are silent.
            If (System.Diagnostics.Debugger.IsAttached) Then
                MsgBox(ex.Message)
            End If

        End Try

    End Sub
End Module
