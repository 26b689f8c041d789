' Holds one closing price with its timestamp. The string constructor parses the time with
' DateTime.Parse and then passes it to the Date constructor.
Imports Pelteren.Common
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Public Class CandleCloseModel
    Public Property [Date] As Date
    Public Property Value As Double

    Public Sub New(time As String, price As Double)
        Me.New(DateTime.Parse(time), price)
    End Sub

    Public Sub New(time As Date, price As Double)
        [Date] = time
        Value = price
    End Sub

End Class
