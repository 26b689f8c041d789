Imports Pelteren.Common

Public Class PelterenCommonTests

    <Fact>
    Public Sub CsvSerializerReadsQuotedFieldsAndNamesEmptyColumns()
        Dim csv = "Symbol,,Name" & vbLf & "MSFT,1,""Microsoft, Corp.""" & vbLf
        Dim reader As New StreamReader(New MemoryStream(Text.Encoding.UTF8.GetBytes(csv)))

        Dim table = DefaultSerializers.CsvSerializer.Deserialize(reader)

        Assert.Equal({"Symbol", " ", "Name"}, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal("Microsoft, Corp.", table.Rows(0)("Name"))
    End Sub

End Class
