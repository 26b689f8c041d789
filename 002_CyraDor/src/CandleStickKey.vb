''' <summary>
''' Identifies one cached candle series by symbol and bar length.
''' </summary>
Public Structure CandleStickKey
    Public Property Symbol As String
    Public Property TimePeriod As Integer

    Sub New(symbol As String, timePeriod As Integer)
        Me.Symbol = symbol
        Me.TimePeriod = timePeriod
    End Sub

End Structure
