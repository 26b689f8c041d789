Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports AddinExpress.MSO
Imports DevExpress.XtraEditors
Imports Pelteren.Common

''' <summary>
''' The add-in's windows, opened as the program opens them: ribbon clicks, a caller's New, NorriRiaCache.
''' </summary>
Public Class WindowTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own temporary folder, named with a fresh GUID. It holds the
    ''' browser script, the visited log and any options files, and Dispose deletes all of it.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "cyradorwin" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' The browser script appends one line per address it is given, so the line count equals the
    ''' number of browser requests.
    ''' </summary>
    Private ReadOnly _visited As String = Path.Combine(_folder, "visited")

    ' BROWSER points xdg-open at a script that records the address it is given.
    Public Sub New()
        Directory.CreateDirectory(_folder)
        Dim script = Path.Combine(_folder, "browser")
        ' The script uses vbLf line endings so the shebang line and the echo run under /bin/sh. It
        ' appends ($1 >>), so later calls add to the log.
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & _visited & """" & vbLf)
        ' The script must be executable before anything sets it as BROWSER; WaitForExit makes sure
        ' chmod has finished.
        Process.Start("chmod", "+x """ & script & """").WaitForExit()
        ' This sets a process-wide variable, so it also applies to browser opens from code outside
        ' these tests.
        Environment.SetEnvironmentVariable("BROWSER", script)
        ' Evaluates Host.App before any test body runs.
        Dim app = Host.App
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closing a form removes it from OpenForms, so the list is copied first to avoid changing
        ' the collection while enumerating it.
        For Each f In Application.OpenForms.Cast(Of Form).ToList()
            f.Close()
        Next
        Directory.Delete(_folder, True)
    End Sub

    ''' <summary>
    ''' Pending messages are pumped first, so shows and closes already requested are counted. The
    ''' result counts forms by Name, so 1 means exactly one instance.
    ''' </summary>
    Private Shared Function Opened(name As String) As Integer
        Application.DoEvents()
        Return Application.OpenForms.Cast(Of Form).Count(Function(f) f.Name = name)
    End Function

    ' The addresses the browser was asked for, waiting up to 10 s for the count.
    Private Function Visited(count As Integer) As String()
        ' Polls 100 times at 100 ms, about 10 seconds, and stops as soon as the log has the wanted
        ' count. It returns whatever was recorded even if that is fewer lines, and an empty array
        ' if the file was never written.
        For i = 1 To 100
            If File.Exists(_visited) AndAlso File.ReadAllLines(_visited).Length >= count Then Exit For
            Thread.Sleep(100)
        Next
        Return If(File.Exists(_visited), File.ReadAllLines(_visited), New String() {})
    End Function

    ' Runs the action and gives the text of the message box it shows (closed from a timer), or Nothing.
    Private Shared Function MessageOf(action As Action) As String
        Dim text As String = Nothing
        ' A Windows Forms timer ticks on the message loop, so it still fires while the action's
        ' modal box is pumping messages.
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   ' The box is taken to be the first open form that is not an
                                   ' XtraForm.
                                   Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f IsNot XtraForm)
                                   If box Is Nothing Then Return
                                   ' Stopping first means a later tick cannot close some other
                                   ' form.
                                   timer.Stop()
                                   ' The text comes from the box's non-public msgbox_text field
                                   ' through reflection.
                                   text = box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(box)
                                   box.Close()
                               End Sub
        timer.Start()
        action()
        ' If no box appeared, text stays Nothing; disposing keeps the timer from firing after the
        ' method returns.
        timer.Dispose()
        Return text
    End Function

    <Theory>
    <InlineData("AdxRibbonButtonAbout", "XtraFormAbout")>
    <InlineData("adxRibbonButtonfunction", "XtraFormQueryBuilder")>
    Public Sub RibbonButtonOpensItsWindowOnce(button As String, form As String)
        ' Clicking twice and then counting one open form shows that a second click reuses the open
        ' window.
        Assert.Null(ADXHost.Click(button))
        Assert.Null(ADXHost.Click(button))
        Assert.Equal(1, Opened(form))
    End Sub

    <Fact>
    Public Sub AboutShowsNameAndVersion()
        ADXHost.Click("AdxRibbonButtonAbout")
        Dim about = Application.OpenForms("XtraFormAbout")
        Dim texts = about.Controls.Cast(Of Control).Select(Function(c) c.Text).ToList()
        Assert.Contains("CyraDor", texts)
        ' The expected version is read from the assembly, so it follows whatever version is built.
        Assert.Contains("Version " & GetType(CyraDor.XtraFormAbout).Assembly.GetName().Version.ToString(), texts)
        CType(about.Controls("btnClose"), Button).PerformClick()
        Assert.Equal(0, Opened("XtraFormAbout"))
    End Sub

    <Fact>
    Public Sub FunctionsShowsTheAddressAndTheError()
        ADXHost.Click("adxRibbonButtonfunction")
        Dim web = Application.OpenForms("XtraFormQueryBuilder").Controls("WebControl1")
        ' Waits up to 600 × 100 ms, about a minute, for the control to stop showing its loading
        ' text.
        For i = 1 To 600
            Application.DoEvents()
            If Not web.Text.StartsWith("Loading") Then Exit For
            Thread.Sleep(100)
        Next
        ' The expected text is the address, a blank line (two CRLFs), then non-space text: the
        ' error.
        Assert.Matches("^https://functions\.example/excel-app/functions/list\r\n\r\n\S", web.Text)
    End Sub

    <Fact>
    Public Sub LoginSavesTheClientIdAndOpensItsPage()
        Dim optionsFile = Path.Combine(_folder, "options.json")
        File.WriteAllText(optionsFile, "{""QuoteMediaClientId"": ""OLD1""}")
        Dim options As New FileApplicationOptions()
        options.Load(optionsFile)
        Dim login As New CyraDor.XtraFormLogin(options)
        login.Show()
        Dim id = login.Controls.Find("txtClientId", True)(0)
        Dim save = CType(login.Controls.Find("btnSave", True)(0), Button)
        Assert.Equal("OLD1", id.Text)

        ' Input of only whitespace is refused with a message box and nothing is saved.
        id.Text = "  "
        Assert.Equal("Please enter ClientID", MessageOf(AddressOf save.PerformClick))
        ' "AB 12" is saved with the space removed, and the page address is the lowercase "ab12".
        id.Text = "AB 12"
        Assert.Null(MessageOf(AddressOf save.PerformClick))
        Assert.Contains("""QuoteMediaClientId"": ""AB12""", File.ReadAllText(optionsFile))
        Assert.Equal({"http://pelterenxls.com/ab12"}, Visited(1))
        ' A successful save also closes and disposes the window.
        Assert.True(login.IsDisposed)

        ' A new window is needed because the previous one was disposed; validating disposes it
        ' too.
        login = New CyraDor.XtraFormLogin(options)
        login.Show()
        CType(login.Controls.Find("btnValidate", True)(0), Button).PerformClick()
        Assert.True(login.IsDisposed)
    End Sub

    ' The settings window signs in with the password as typed, a space in it too, and saves it so.
    <Fact>
    Public Sub SettingsSaveAPasswordWithASpaceAsTyped()
        ' This uses its own program on a free port because users.csv is changed here.
        Using server As New PelterenProgram
            server.Start(PelterenProgram.FreePort())
            Dim users = Path.Combine(server.Data, "quotemedia", "users.csv")
            File.WriteAllLines(users, File.ReadAllLines(users).Concat({"spaced,pass word 3"}))
            Dim optionsFile = Path.Combine(_folder, "settings.json")
            File.WriteAllText(optionsFile, $"{{""QuoteMediaHost"": ""{server.Url}quotemedia/"", ""StaticAppSettingsUrl"": ""{server.Url}pelteren/staticappsettings/"",
                ""QuoteMediaWebMasterId"": ""1001"", ""PelteRenUsername"": ""me@example.com""}}")
            Dim options As New FileApplicationOptions()
            options.Load(optionsFile)
            ' The shared QuoteMedia field is swapped for this seller and restored in Finally, so
            ' other tests see the original.
            Dim quoteMedia = GetType(CyraDor.XLLModule).Assembly.GetType("CyraDor.publicvars").GetField("QuoteMedia")
            Dim previous = quoteMedia.GetValue(Nothing)
            Dim seller As New CyraDor.DSQuoteMedia(options, CancellationToken.None)
            quoteMedia.SetValue(Nothing, seller)
            ' Global anchors name lookup at the root namespace, so the imported Pelteren.Common
            ' cannot capture the qualified name.
            Dim window As New CyraDor.XtraSetting(options, New Global.Pelteren.Common.Pelteren.Common.CloudStorage.QuoteMediaPasswordStorage(options))
            window.Show()
            Try
                window.Controls.Find("qm_username", True)(0).Text = "spaced"
                window.Controls.Find("qm_password", True)(0).Text = "pass word 3"
                Assert.Equal("Saved", MessageOf(AddressOf CType(window.Controls.Find("Button_QM_Save", True)(0), Button).PerformClick))
                Assert.Contains("""QuoteMediaPassword"": ""pass word 3""", File.ReadAllText(optionsFile))
            Finally
                window.Close()
                ' Stops any streaming the sign-in may have started.
                seller.StopStreaming()
                quoteMedia.SetValue(Nothing, previous)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub NorriRiaCacheOpensTheCacheWindowOnce()
        ' The nested non-public container is reached through reflection; NorriRiaCache is invoked
        ' as a shared method with no arguments.
        Dim container = GetType(CyraDor.XLLModule).GetNestedType("XLLContainer", BindingFlags.NonPublic)
        Dim cache = GetType(CyraDor.XLLModule).Assembly.GetType("CyraDor.publicvars").GetField("mycache").GetValue(Nothing)
        Dim norri = Function() container.GetMethod("NorriRiaCache").Invoke(Nothing, Nothing)
        Assert.Equal("Opened Cache Form", norri())
        ' A second call reports that the window is already open instead of opening another.
        Assert.Equal("Cache form already open.", norri())
        Assert.Equal(1, Opened("frm_cache_watch"))

        Dim window = Application.OpenForms("frm_cache_watch")
        ' The entry expires an hour ahead, so it is still present at refresh. The list shows it
        ' only after Refresh.
        cache.Add("WINDOWTESTKEY", "window test value", Date.Now.AddHours(1))
        CType(window.Controls("btnRefresh"), Button).PerformClick()
        Dim list = CType(window.Controls("lstCache"), ListView)
        Assert.Contains(list.Items.Cast(Of ListViewItem), Function(i) i.Text = "WINDOWTESTKEY" AndAlso i.SubItems(1).Text = "window test value")
        ' Removing the key keeps the shared cache from carrying it into other tests.
        cache.Remove("WINDOWTESTKEY")
    End Sub

    <Fact>
    Public Sub HelpAndTemplatesAskTheBrowserForTheirAddress()
        Assert.Null(MessageOf(Sub() ADXHost.Click("GotoWebSiteRibbonButton")))
        Assert.Equal({"http://www.vendor.example/RTDdocs/"}, Visited(1))
        Assert.Null(MessageOf(Sub() ADXHost.Click("AdxRibbonButtonTemplates")))
        ' The log accumulates across both clicks, so the second wait asks for two lines.
        Assert.Equal({"http://www.vendor.example/RTDdocs/", "http://www.vendor.example/RTDdocs/"}, Visited(2))
    End Sub

End Class
