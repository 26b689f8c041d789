' Extends the data seller base with real-time streaming through Excel's RTD mechanism, with
' subclasses supplying the symbol queue, subscriptions and a streaming cache. RequestStreamValue
' normalizes the request, queues each new symbol once and flags that subscriptions need
' refreshing, then RTDFunction asks Excel for the live value.
Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel

Public MustInherit Class DataSellerWithStream
    Inherits DataSeller
    Public MustOverride Sub StopStreaming()
    Public MustOverride Sub StartStreaming()
    Public MustOverride Sub QueueRTDSymbols(ParamArray symbols() As String)
    Public MustOverride Function IsRTDSymbolQueued(symbol As String) As Boolean

    Public MustOverride Sub RTDUnsubscribeAll()
    Public MustOverride Function RTDCacheGet(Symbol As String, Metric As String) As Object
    Public Property RTDRequireSymbolsRefresh As Boolean

    Public Overridable Function RequestStreamValue(Metric As String, Symbol As String) As Object
        Try
            ' An unconfigured seller returns a readable message as the cell value instead of
            ' calling RTD.
            If Not Me.IsActive Then Return String.Format("{0} is not configured. Please go to Settings/Help>>Settings>>Data Subscriptions>>{1} and configure.", Name, Name)
            If String.IsNullOrWhiteSpace(Metric) OrElse String.IsNullOrWhiteSpace(Symbol) Then Return ""

            ' The symbol is converted to the seller's syntax before the queue check, so the queue
            ' holds converted symbols.
            Symbol = Me.ConvertSyntaxString(Symbol.ToUpper.Trim)
            Metric = Metric.ToUpper.Trim

            If Me.IsRTDSymbolQueued(Symbol) = False Then
                Me.QueueRTDSymbols(Symbol)
                ' Set only when a new symbol is queued, marking that subscriptions must be
                ' refreshed.
                Me.RTDRequireSymbolsRefresh = True
            End If

            Return RTDFunction(Symbol, Metric)
        Catch ex As Exception
            LogMessageToFile(ex)
            Return "ERR"
        End Try

    End Function
    Public Function RTDFunction(Symbol As String, Metric As String) As Object
        Try
            Dim worksheetFunctions As Excel.WorksheetFunction = AddinModule.CurrentInstance.ExcelApp.WorksheetFunction
            Dim value As Object = Nothing
            Try
                ' The topics passed to the RTD server are RealTime, the symbol, the metric and the
                ' seller Code; an empty server name means the local machine.
                value = worksheetFunctions.RTD("cyrador.quotestrtd", "", "RealTime", Symbol, Metric, Me.Code)
                DoFormatTicks(XLLModule.XLLContainer.GetCallerAddress, value)
            Catch ex As Exception
                LogMessageToFile(ex)
            Finally
                ' Released in Finally so the WorksheetFunction reference is freed even when RTD
                ' throws, in which case value stays Nothing.
                Marshal.ReleaseComObject(worksheetFunctions)
            End Try
            Return value
        Catch ex As Exception
            LogMessageToFile(ex)
            Return Nothing
        End Try
    End Function
End Class
