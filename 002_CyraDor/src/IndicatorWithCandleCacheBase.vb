''' <summary>
''' Shared base for indicators that compute a series from one symbol, interval and period count,
''' using a shared candle cache. Update recalculates only when the cache contains the
''' symbol-interval key. GetValue hands off to the subclass's stored result. A counter tracks
''' Updates since the last read. Equality compares concrete type, symbol, interval and periods.
''' </summary>
Public MustInherit Class IndicatorWithCandleCacheBase
    Implements IIndicator

    Protected ReadOnly _dataSeller As IDataSeller
    Protected ReadOnly _cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel())
    Protected Const MaxNumberOfIntervals As Integer = 300
    ''' <summary>
    ''' Counts Update calls since the last GetValue; only GetValue resets it.
    ''' </summary>
    Private _garbageCollectorCounter As Integer

    Public Sub New(ByRef cache As IAutoUpdatingCache(Of CandleStickKey, OpenHighLowCloseModel()), ByRef dataSeller As IDataSeller, symbol As String, interval As Integer, periods As Integer)
        Me._cache = cache
        Me._dataSeller = dataSeller
        Me._Symbol = symbol
        Me._Interval = interval
        Me.Periods = periods
        Me._garbageCollectorCounter = 0
    End Sub

    Public ReadOnly Property Symbol As String Implements IIndicator.Symbol

    Public ReadOnly Property Interval As Integer Implements IIndicator.Interval


    Public ReadOnly Property IsActive As Boolean Implements IIndicator.IsActive
        Get
            ' Example: three Updates with no read in between leave the counter at 3, so the
            ' indicator reports inactive.
            Return Me._garbageCollectorCounter < 3
        End Get
    End Property

    Public Sub Update() Implements IIndicator.Update
        If Me._cache IsNot Nothing AndAlso Me._cache.Contains(New CandleStickKey(Me.Symbol, Me.Interval)) Then
            CalculateValue()
        End If
        ' Counted even when the cache lacks the key, so an indicator with no data still goes
        ' inactive if nobody reads it.
        Me._garbageCollectorCounter += 1
    End Sub

    Public ReadOnly Periods As Integer


    Public Function GetValue(Optional lookBack As Integer = 0) As Object Implements IIndicator.GetValue
        Me._garbageCollectorCounter = 0
        Return GetConcreteValue(lookBack)
    End Function

    Protected MustOverride Function GetConcreteValue(Optional lookBack As Integer = 0) As Object
    Protected MustOverride Sub CalculateValue()


    Public Overridable Overloads Function Equals(other As IIndicator) As Boolean Implements IIndicator.Equals
        If Object.ReferenceEquals(other, Me) Then
            Return True
        End If

        If Me.GetType() <> other.GetType() Then
            Return False
        End If

        ' The type check above makes this cast succeed, so indicators of different kinds are
        ' unequal even with equal settings.
        Dim otherIndicator = DirectCast(other, IndicatorWithCandleCacheBase)
        Return otherIndicator IsNot Nothing AndAlso otherIndicator.Symbol = Me.Symbol AndAlso otherIndicator.Interval = Me.Interval AndAlso otherIndicator.Periods = Me.Periods
    End Function
End Class
