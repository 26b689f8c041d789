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
