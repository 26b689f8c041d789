' Merges bars into longer bars of a given length, as the cache does when it builds longer candles
' from 1-minute history.
Imports Pelteren.Common

Module OpenHighLowCloseModelExtensions

    <Runtime.CompilerServices.Extension()>
    Public Function ConvertTo(ByRef intervals As OpenHighLowCloseModel(), timePeriod As Integer) As OpenHighLowCloseModel()
        ' Sorting oldest first makes the first and last bar of each group the opening and closing
        ' ones, whatever the input order; the result keeps that order.
        Dim _oldData As OpenHighLowCloseModel() =
            intervals.OrderBy(Function(m) m.Date).
            ToArray()

        Dim _groupedData As IEnumerable(Of IGrouping(Of Date, OpenHighLowCloseModel)) = _oldData.
            GroupBy(Function(m) m.Date.GetStartOfInterval(timePeriod))

        Dim _convertedData As IEnumerable(Of OpenHighLowCloseModel) = _groupedData.
            Select(Function(x)
                       ' Groups are never empty. Volumes of 100, 200 and 150 merge to 450.
                       Dim open As Double = x.FirstOrDefault.Open
                       Dim close As Double = x.LastOrDefault.Close
                       Dim low As Double = x.Min(Function(m) m.Low)
                       Dim high As Double = x.Max(Function(m) m.High)
                       Dim volume As Double = x.Sum(Function(m) m.Volume)

                       Return New OpenHighLowCloseModel(x.Key, open, high, low, close, volume)
                   End Function)

        Return _convertedData.ToArray()

    End Function

End Module
