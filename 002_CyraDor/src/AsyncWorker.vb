Imports System.Threading

Public Class AsyncWorker

    ''' <summary>
    ''' Gives the calling thread a synchronization context where it has none, so that awaited
    ''' work can post its continuations.
    ''' </summary>
    Public Shared Sub EnsureSynchronizationContextExists()
        If SynchronizationContext.Current Is Nothing Then
            SynchronizationContext.SetSynchronizationContext(New SynchronizationContext())
        End If
    End Sub

End Class
