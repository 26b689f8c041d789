Imports Pelteren.Common

''' <summary>
''' Pelteren.Common as a caller uses it: the options file and the CSV serializers.
''' </summary>
Public Class PelterenCommonTests

    ''' <summary>
    ''' The name is unique per call, so tests never share a file. With no text, no file is written,
    ''' which leaves the path naming a missing file.
    ''' </summary>
    Private Shared Function TempFile(Optional text As String = Nothing) As String
        Dim name = Path.Combine(Path.GetTempPath(), "options-" & Guid.NewGuid().ToString("N") & ".json")
        If text IsNot Nothing Then File.WriteAllText(name, text)
        Return name
    End Function

    ''' <summary>
    ''' The CSV text is wrapped as a UTF-8 stream so that each serializer reads it as it would read
    ''' a file.
    ''' </summary>
    Private Shared Function Read(serializer As Pelteren.Common.ISerializer, csv As String) As DataTable
        Dim reader As New StreamReader(New MemoryStream(Text.Encoding.UTF8.GetBytes(csv)))
        Return serializer.Deserialize(reader)
    End Function

    <Fact>
    Public Sub OptionsComeBackAfterSaveAndLoad()
        Dim name = TempFile()
        Dim saved As New FileApplicationOptions()
        saved.QuoteMediaUser = "trader"
        saved.QuoteMediaDataCenter = 1
        saved.BarChartUseRealTime = True
        saved.Save(name)

        Dim loaded As New FileApplicationOptions()
        loaded.Load(name)

        Assert.Equal("trader", loaded.QuoteMediaUser)
        Assert.True(loaded.BarChartUseRealTime)
        ' QuoteMediaApiUrl was never set, yet after Load it holds this address as its default.
        Assert.Equal("https://app.quotemedia.com/data/", loaded.QuoteMediaApiUrl)
    End Sub

    <Fact>
    Public Sub ChangingAnOptionRaisesOptionsChangedWithItsName()
        Dim options As New FileApplicationOptions()
        Dim names As New List(Of String)
        ' The handler records each name in the order the events are raised.
        AddHandler options.OptionsChanged, Sub(name) names.Add(name)

        options.BenzingaUserName = "reader"
        options.PelterenUsername = "desk"

        ' One event is expected per assignment, carrying the property's own name.
        Assert.Equal({"BenzingaUserName", "PelterenUsername"}, names)
    End Sub

    <Fact>
    Public Sub MissingOrBrokenOptionsFileLoadsDefaults()
        ' The three cases are a missing file, an empty file and truncated JSON.
        For Each name In {TempFile(), TempFile(""), TempFile("{ ""QuoteMediaUser"": ")}
            Dim options As New FileApplicationOptions()
            ' The value is set before Load to show that Load replaces it with the default instead
            ' of keeping it.
            options.QuoteMediaUser = "trader"
            options.Load(name)
            Assert.Null(options.QuoteMediaUser)
            Assert.Equal(0, options.QuoteMediaDataCenter)
        Next
    End Sub

    <Fact>
    Public Sub CsvSerializerReadsQuotedCommasEmptyHeaderAndMultiLineField()
        ' The header's second name is empty, the first quoted field holds a comma, and the second
        ' quoted field spans a line break.
        Dim csv = "Symbol,,Name" & vbLf & "MSFT,1,""Microsoft, Corp.""" & vbLf & "AAPL,2,""Apple" & vbLf & "Inc.""" & vbLf

        Dim table = Read(DefaultSerializers.CsvSerializer, csv)

        ' The empty header name comes back as a single space.
        Assert.Equal({"Symbol", " ", "Name"}, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(2, table.Rows.Count)
        Assert.Equal({"MSFT", "1", "Microsoft, Corp."}, table.Rows(0).ItemArray)
        ' The LF inside the quotes is returned as Environment.NewLine.
        Assert.Equal({"AAPL", "2", "Apple" & Environment.NewLine & "Inc."}, table.Rows(1).ItemArray)
    End Sub

    <Fact>
    Public Sub SafeCsvSerializerReplacesQuotesAndHashesAndSkipsABadRow()
        ' The BAD row has double quotes inside an unquoted field.
        Dim csv = "Symbol,Name" & vbLf & "MSFT,'Microsoft' Corp#" & vbLf & "BAD,""Bad"" row" & vbLf & "AAPL,Apple" & vbLf

        Dim table = Read(DefaultSerializers.SafeCsvSerializer, csv)

        Assert.Equal(2, table.Rows.Count)
        ' Single quotes turn into double quotes, "#" turns into ",", and the BAD row is dropped,
        ' which leaves two rows.
        Assert.Equal({"MSFT", """Microsoft"" Corp,"}, table.Rows(0).ItemArray)
        Assert.Equal({"AAPL", "Apple"}, table.Rows(1).ItemArray)
    End Sub

    ' The cleanups both serializers make: an empty file gives Nothing, U+FFFD becomes "_", a missing field is String.Empty.
    <Fact>
    Public Sub CsvCleanups()
        For Each serializer In {DefaultSerializers.CsvSerializer, DefaultSerializers.SafeCsvSerializer}
            ' Empty input gives Nothing, not an empty table.
            Assert.Null(Read(serializer, ""))
            ' The record's missing second field comes back as String.Empty.
            Assert.Equal({"x_y", ""}, Read(serializer, "A,B" & vbLf & "x" & ChrW(&HFFFD) & "y" & vbLf).Rows(0).ItemArray)
        Next
    End Sub

End Class
