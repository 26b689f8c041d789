' Persists text as gzip-compressed .dat files in the add-in temp folder, one file per name. Save,
' load and clear all run under the same lock, so they never overlap within this process. Each one
' logs its failures instead of throwing.
Imports System.IO
Imports System.IO.Compression

Public Module IO
    Private _fileLock As New Object

    ''' <summary>
    ''' The .dat extension is appended here, so callers pass only the base name.
    ''' </summary>
    Private Function GetFilePath(fileName) As String
        Return Path.Combine(XLLModule.XLLContainer.GetTempFolder, $"{fileName}.dat")
    End Function

    Public Function SaveToFile(fileName As String, content As String) As Boolean
        Try
            SyncLock _fileLock
                Dim path As String = GetFilePath(fileName)
                ' FileMode.Create truncates an existing file, so each save replaces the previous
                ' content entirely.
                Using myFile As FileStream = New FileStream(path, FileMode.Create)
                    Using gz As GZipStream = New GZipStream(myFile, CompressionMode.Compress)
                        Using writer As StreamWriter = New StreamWriter(gz)
                            writer.Write(content)
                        End Using
                    End Using
                End Using
                ' True is returned only after the nested Using blocks have closed and flushed the
                ' compressed data.
                Return True
            End SyncLock
        Catch ex As Exception
            LogMessageToFile(ex)
            Console.WriteLine("Failed to save file. Reason: " & ex.Message)
        End Try
        Return False
    End Function

    Public Function LoadFromFile(fileName As String) As String
        Try
            SyncLock _fileLock
                Dim path As String = GetFilePath(fileName)
                ' A missing file returns Nothing, the same as a read error, so callers cannot tell
                ' the two apart.
                If File.Exists(path) Then
                    Using myFile As FileStream = New FileStream(path, FileMode.Open)
                        Using gz As GZipStream = New GZipStream(myFile, CompressionMode.Decompress)
                            Using reader As StreamReader = New StreamReader(gz)
                                Return reader.ReadToEnd()
                            End Using
                        End Using
                    End Using
                End If
            End SyncLock
        Catch ex As Exception
            LogMessageToFile(ex)
            Console.WriteLine("Failed to read file. Reason: " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function ClearFile(fileName As String) As Boolean
        Try
            SyncLock _fileLock
                Dim path As String = GetFilePath(fileName)
                If File.Exists(path) Then
                    File.Delete(path)
                    ' True only when a file existed and was deleted; a missing file gives False.
                    Return True
                Else
                    Return False
                End If
            End SyncLock
        Catch ex As Exception
            LogMessageToFile(ex)
            Console.WriteLine("Failed to clear file. Reason: " & ex.Message)
            Return False
        End Try
    End Function
End Module
