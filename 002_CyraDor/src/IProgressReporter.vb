''' <summary>
''' Reports progress in three calls: Init with a job name, SetProgress, and Done.
''' </summary>
Public Interface IProgressReporter
    Sub Init(ByVal jobName As String)
    Sub SetProgress(ByVal progress As Integer)
    Sub Done()
End Interface
