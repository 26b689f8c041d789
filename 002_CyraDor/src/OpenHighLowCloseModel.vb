' Holds one price bar: time, open, high, low, close and volume. It can be built empty, from
' values, from a time string, or from a DataRow.
Imports Pelteren.Common


Public Class OpenHighLowCloseModel
    Public Property [Date] As Date
    Public Property Open As Double
    Public Property High As Double
    Public Property Low As Double
    Public Property Close As Double
    Public Property Volume As Double

    Public Sub New()

    End Sub

    Public Sub New([dateTime] As Date, open As Double, high As Double, low As Double, close As Double, volume As Double)
        [Date] = [dateTime]
        Me.Open = open
        Me.High = high
        Me.Low = low
        Me.Close = close
        Me.Volume = volume
    End Sub

    Public Sub New(timeString As String, open As Double, high As Double, low As Double, close As Double, volume As Double)
        ' DateTime.Parse uses the current culture, so the same string can parse differently on
        ' another machine. Text it cannot read throws FormatException.
        Me.New(DateTime.Parse(timeString), open, high, low, close, volume)
    End Sub

    ''' <summary>
    ''' The row must have the columns startdatetime (string), open, high, low, close and sharevolume
    ''' (Double). A missing column throws ArgumentException, and a DBNull value in a Double column
    ''' throws InvalidCastException.
    ''' </summary>
    Public Sub New(ByRef row As DataRow)
        Try
            ' The string is assigned to a Date property, so Visual Basic converts it implicitly
            ' using the current culture.
            [Date] = row.Field(Of String)("startdatetime")
            Open = row.Field(Of Double)("open")
            High = row.Field(Of Double)("high")
            Low = row.Field(Of Double)("low")
            Close = row.Field(Of Double)("close")
            Volume = row.Field(Of Double)("sharevolume")
        Catch ex As Exception
            ' A row without a price or volume is no bar; the caller gets the error, not zeros.
            Throw
        End Try
    End Sub
End Class
