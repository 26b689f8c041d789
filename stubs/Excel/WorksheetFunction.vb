' Stand-in for Microsoft.Office.Interop.Excel.WorksheetFunction: the functions the add-in calls.
Namespace Microsoft.Office.Interop.Excel

    Public Class WorksheetFunction

        Private ReadOnly _app As _Application

        Friend Sub New(app As _Application)
            _app = app
        End Sub

        ' A range argument stands for its top-left cell's value.
        Private Shared Function ValueOf(arg As Object) As Object
            Dim r = TryCast(arg, Range)
            If r IsNot Nothing Then Return r.Sheet.GetCell(r.Row1, r.Col1, False)?.Value
            If TypeOf arg Is CellError Then Return arg
            Return Calc.Normalize(arg)
        End Function

        Public Function IsText(Arg1 As Object) As Boolean
            Return TypeOf ValueOf(Arg1) Is String
        End Function

        Public Function IsLogical(Arg1 As Object) As Boolean
            Return TypeOf ValueOf(Arg1) Is Boolean
        End Function

        ' Any error but #N/A.
        Public Function IsErr(Arg1 As Object) As Boolean
            Dim v = ValueOf(Arg1)
            Return TypeOf v Is CellError AndAlso v.ToString() <> "#N/A"
        End Function

        Public Function IsNumber(Arg1 As Object) As Boolean
            Dim v = ValueOf(Arg1)
            Return TypeOf v Is Double OrElse TypeOf v Is Date
        End Function

        ' The numbers in an array or range (text, logical values and empty cells are skipped, as Excel does).
        Private Shared Function Numbers(arg As Object) As List(Of Double)
            Dim items As IEnumerable = If(TryCast(arg, Range)?.Value, arg)
            If Not TypeOf items Is Array Then items = {items}
            Dim found As New List(Of Double)
            For Each item In items
                item = Calc.Normalize(item)
                If TypeOf item Is Double Then found.Add(CDbl(item))
            Next
            Return found
        End Function

        Private Shared Function Failure() As COMException
            Return New COMException("Exception from HRESULT: 0x800A03EC", &H800A03EC)
        End Function

        ' Population variance.
        Public Function VarP(Arg1 As Object) As Double
            Dim x = Numbers(Arg1)
            If x.Count = 0 Then Throw Failure()
            Dim mean = x.Average()
            Return x.Sum(Function(v) (v - mean) * (v - mean)) / x.Count
        End Function

        ' Population covariance of two series of the same length.
        Public Function Covar(Array1 As Object, Array2 As Object) As Double
            Dim x = Numbers(Array1), y = Numbers(Array2)
            If x.Count = 0 OrElse x.Count <> y.Count Then Throw Failure()
            Dim meanX = x.Average(), meanY = y.Average()
            Return Enumerable.Range(0, x.Count).Sum(Function(i) (x(i) - meanX) * (y(i) - meanY)) / x.Count
        End Function

        Public Function RTD(progID As Object, server As Object, ParamArray topics As Object()) As Object
            ' The server argument is ignored here, whereas in Excel it names the machine running
            ' the RTD server.
            Return _app.RtdServers.GetValue(CStr(progID), topics.Select(Function(t) If(t Is Nothing, "", CStr(t))).ToArray())
        End Function

    End Class

End Namespace
