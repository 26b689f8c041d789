' The host's part that Excel plays for the add-in, as a short example: it loads CyraDor into the Excel
' stand-in through the Add-in Express stand-in, then runs commands from a script file or standard input on a
' WinForms message loop, so that the add-in's forms show as their own windows. Commands:
'   A1 =qsLastPrice("MSFT:US")   enter a formula (or, without "=", a value) and print the cell
'   select A1:B3                 select cells
'   click <control>              click a ribbon control by its field name, or a menu button by its Id
'   menu <menu>                  open a menu and list its buttons
'   wizard cancel|ok             the next function wizard's answer
'   print A1:B3                  print values, and formulas where a cell has one
'   calc                         recalculate every formula
'   wait <seconds>               let the message loop run
'   quit
' There is no user at a scripted run, so each message box the add-in shows is printed and answered OK.
Imports System.Threading
Imports AddinExpress.MSO
Imports Excel = Microsoft.Office.Interop.Excel

Module Program

    Private excelApp As Excel.Application
    Private loop_ As Form

    Sub Main(args As String())
        excelApp = New Excel.Application()
        ADXHost.Load(Reflection.Assembly.Load("CyraDor"), excelApp)
        Console.WriteLine("CyraDor loaded into Excel " & excelApp.Version & ".")

        loop_ = New Form With {.ShowInTaskbar = False}
        Dim handle = loop_.Handle
        Dim messageBoxTimer As New System.Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
        AddHandler messageBoxTimer.Tick, AddressOf AnswerMessageBoxes
        Dim input As TextReader = If(args.Length > 0, New StreamReader(args(0)), Console.In)
        Dim reader As New Thread(Sub() ReadCommands(input)) With {.IsBackground = True}
        reader.Start()
        Application.Run()
    End Sub

    Private Sub ReadCommands(input As TextReader)
        Do
            Dim line = input.ReadLine()
            If line Is Nothing OrElse line.Trim().ToLower() = "quit" Then Exit Do
            line = line.Trim()
            If line = "" OrElse line.StartsWith("#") Then Continue Do
            If line.ToLower().StartsWith("wait ") Then
                Thread.Sleep(CInt(Double.Parse(line.Substring(5), Globalization.CultureInfo.InvariantCulture) * 1000))
            Else
                loop_.Invoke(Sub() RunCommand(line))
            End If
        Loop
        loop_.Invoke(Sub() Application.Exit())
    End Sub

    Private Sub RunCommand(line As String)
        Dim parts = line.Split(New Char() {" "c}, 2)
        Dim word = parts(0).ToLower()
        Dim rest = If(parts.Length > 1, parts(1).Trim(), "")
        Try
            Select Case word
                Case "select"
                    excelApp.ActiveSheet.Range(rest).Select()
                Case "click"
                    Console.WriteLine(If(ADXHost.Click(rest), "clicked " & rest))
                Case "menu"
                    Dim problem As String = Nothing
                    For Each button In ADXHost.OpenMenu(rest, problem)
                        Console.WriteLine(button.Id & vbTab & button.Caption)
                    Next
                    If problem IsNot Nothing Then Console.WriteLine(problem)
                Case "wizard"
                    Excel.Application.NextWizardAnswer = (rest.ToLower() <> "cancel")
                Case "print"
                    PrintCells(rest)
                Case "calc"
                    excelApp.CalculateFull()
                Case Else
                    excelApp.ActiveSheet.Range(parts(0)).Formula = rest
                    PrintCells(parts(0))
            End Select
        Catch ex As Exception
            Console.WriteLine(line & ": " & ex.Message)
        End Try
    End Sub

    Private Sub AnswerMessageBoxes(sender As Object, e As EventArgs)
        For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) f.GetType().Name = "MessageBoxForm").ToList()
            Console.WriteLine("message box: " & box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
            box.Close()
        Next
    End Sub

    Private Sub PrintCells(address As String)
        For Each cell As Excel.Range In excelApp.ActiveSheet.Range(address)
            Dim text = cell.Address(False, False) & " = " & Convert.ToString(cell.Value)
            If cell.HasFormula Then text &= vbTab & cell.Formula
            Console.WriteLine(text)
        Next
    End Sub

End Module
