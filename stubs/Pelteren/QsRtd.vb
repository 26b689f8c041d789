' Stands in for the QS RTD server's data: GET /qs/{symbol}/{field} gives the value text from Data/qs.csv (column
' Topic: the symbol as the add-in asks it; then one column per field name). The file is read at each request, so
' an edit shows at the next refresh. Symbols and fields match case-insensitively; one not in the file, or an
' empty value, answers "NA". Values hold no commas.
Module QsRtd

    Public Function Answer(request As HttpListenerRequest, segments As String()) As String
        If segments.Length <> 2 Then Return "NA"
        Dim lines = File.ReadAllLines(Path.Combine(DataFolder, "qs.csv"))
        Dim header = lines(0).Split(","c)
        Dim column = Array.FindIndex(header, Function(h) h.Trim().Equals(segments(1), StringComparison.OrdinalIgnoreCase))
        If column < 1 Then Return "NA"
        For Each line In lines.Skip(1)
            Dim cells = line.Split(","c)
            If cells(0).Trim().Equals(segments(0).Trim(), StringComparison.OrdinalIgnoreCase) Then
                Return If(column < cells.Length AndAlso cells(column).Trim() <> "", cells(column).Trim(), "NA")
            End If
        Next
        Return "NA"
    End Function

End Module
