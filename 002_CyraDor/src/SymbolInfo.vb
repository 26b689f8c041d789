''' <summary>
''' Tracks one queued symbol: requests since the last garbage collector pass, and how many passes it
''' went without one.
''' </summary>
Public Class SymbolInfo
    Private updates As Integer
    Private garbageLevel As Integer

    ''' <summary>
    ''' The status of this symbol
    ''' </summary>
    Public Property Status As SymbolStatus

    ''' <summary>
    ''' Gets the amount of updates since the last check
    ''' </summary>
    Public ReadOnly Property UpdatesSinceLastCheck As Integer
        Get
            Return updates
        End Get
    End Property

    ''' <summary>
    ''' Gets the garbage collector level
    ''' </summary>
    Public ReadOnly Property GarbageCollectorLevel As Integer
        Get
            Return garbageLevel
        End Get
    End Property

    ''' <summary>
    ''' Initializes a symbol info instance by the given status
    ''' </summary>
    ''' <param name="status">The status</param>
    Public Sub New(status As SymbolStatus)
        Me.Status = status
        Me.updates = 0
    End Sub

    ''' <summary>
    ''' Initializes a symbol info instance with offline status
    ''' </summary>
    Public Sub New()
        Me.New(SymbolStatus.Offline)
    End Sub

    ''' <summary>
    ''' Clears the garbage level
    ''' </summary>
    Public Sub ClearGarbageLevel()
        ' Also resets the request count, so each check sees only requests made since the previous
        ' one.
        Me.updates = 0
        Me.garbageLevel = 0
    End Sub

    ''' <summary>
    ''' Increases the garbage level
    ''' </summary>
    Public Sub IncreaseGarbageLevel()
        Me.garbageLevel += 1
    End Sub

    ''' <summary>
    ''' Submits an update
    ''' </summary>
    Public Sub SubmitUpdate()
        Me.updates += 1
    End Sub
End Class
