''' <summary>
''' Shows a job's progress in the Excel status bar: Init clears it and stores the name, SetProgress
''' shows for example "Load - 45.00 %", and Done shows "Done".
''' </summary>
Public Class ExcelProgressReporter
    Implements IProgressReporter

    Private _jobName As String

    Public Sub SetProgress(percents As Integer) Implements IProgressReporter.SetProgress
        ExcelHelper.SetStatus(String.Format("{0} - {1:0.00} %", _jobName, percents))
    End Sub

    Public Sub Init(jobName As String) Implements IProgressReporter.Init
        ExcelHelper.SetStatus(String.Empty)
        _jobName = jobName
    End Sub

    Public Sub Done() Implements IProgressReporter.Done
        ExcelHelper.SetStatus("Done")
    End Sub
End Class
