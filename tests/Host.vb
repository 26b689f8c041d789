<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The add-in loaded once, as the host program loads it, into the Excel stand-in.
''' </summary>
Public Module Host

    Private _app As Application

    Public ReadOnly Property App As Application
        Get
            If _app Is Nothing Then
                _app = New Application()
                AddinExpress.MSO.ADXHost.Load(GetType(CyraDor.AddinModule).Assembly, _app)
                Dim watcher As New Thread(AddressOf AnswerStrayMessageBoxes) With {.IsBackground = True}
                watcher.Start()
            End If
            Return _app
        End Get
    End Property

    ''' <summary>
    ''' Enters a formula (or a value) in a cell of the active sheet and gives the cell's value.
    ''' </summary>
    Public Function Enter(address As String, formula As Object) As Object
        Dim cell As Range = App.ActiveSheet.Range(address)
        cell.Formula = formula
        Return cell.Value
    End Function

    ''' <summary>
    ''' Answers a message box that no test answers within two seconds, e.g. one shown on a timer's thread, so that
    ''' no run hangs on it.
    ''' </summary>
    Private Sub AnswerStrayMessageBoxes()
        Dim seen As New Dictionary(Of Windows.Forms.Form, Date)
        Do
            Thread.Sleep(500)
            For Each box In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                If Not seen.ContainsKey(box) Then seen(box) = Date.Now
                If Date.Now - seen(box) > TimeSpan.FromSeconds(2) Then box.BeginInvoke(New Action(AddressOf box.Close))
            Next
        Loop
    End Sub

    ''' <summary>
    ''' Runs an action, answering OK to each message box it shows; gives their texts.
    ''' </summary>
    Public Function AnswerMessageBoxes(action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each box In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
                                       texts.Add(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
                                       box.Close()
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return texts
    End Function

End Module

''' <summary>
''' The Pelteren stand-in program built with the solution, run on a copy of its data files (Data, kept across
''' restarts) and ended by Stop or Dispose, so no Pelteren process outlives its user.
''' </summary>
Public Class PelterenProgram
    Implements IDisposable

    Private Shared ReadOnly BinFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly Folder As String = Path.GetFullPath(Path.Combine(BinFolder, "..", "..", "..", "..", "stubs", "Pelteren", "bin", New DirectoryInfo(BinFolder).Parent.Name, "net48"))
    Public ReadOnly Data As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "pelteren-" & Guid.NewGuid().ToString("N"))).FullName
    Private _process As Process

    ''' <summary>The address it listens on, e.g. http://127.0.0.1:5087/.</summary>
    Public Property Url As String

    ''' <summary>
    ''' Copies the data files (again) and starts the program listening on the port; waits until the port answers.
    ''' </summary>
    Public Sub Start(port As String)
        For Each source In Directory.GetFiles(Path.Combine(Folder, "Data"), "*", SearchOption.AllDirectories)
            Dim target = Path.Combine(Data, source.Substring(Path.Combine(Folder, "Data").Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(source, target, True)
        Next
        Dim info As New ProcessStartInfo(Path.Combine(Folder, "Pelteren"), """" & Path.Combine(Folder, "Pelteren.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("PELTEREN_PORT") = port
        info.EnvironmentVariables("PELTEREN_DATA") = Data
        _process = Process.Start(info)
        Url = "http://127.0.0.1:" & port & "/"
        For i = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", CInt(port))
                End Using
                Return
            Catch ex As Net.Sockets.SocketException
                Thread.Sleep(100)
            End Try
        Next
        Throw New TimeoutException("Pelteren did not start.")
    End Sub

    Public Sub [Stop]()
        If _process Is Nothing Then Return
        If Not _process.HasExited Then _process.Kill()
        _process.WaitForExit()
        _process.Dispose()
        _process = Nothing
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
        Directory.Delete(Data, True)
    End Sub

    Public Shared Function FreePort() As String
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim found = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return found.ToString()
    End Function

End Class

''' <summary>
''' The Pelteren program started on a free port, shared by the tests of a class.
''' </summary>
Public Class RunningPelterenProgram
    Inherits PelterenProgram

    Public Sub New()
        Start(FreePort())
    End Sub

End Class
