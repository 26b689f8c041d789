Imports CyraDor
Imports Newtonsoft.Json.Linq
Imports Pelteren.Common

''' <summary>
''' News as a caller gets it: NewsFactory over an options file whose static settings come from the Pelteren stand-in
''' (PelterenHost: the key and the call counter) and the add-in's ExtendedMemoryCache, with BENZINGA_NEWS_URL
''' pointing the provider at the news replacement. The calls counted for a user are read from the data file.
''' </summary>
Public Class NewsTests
    Implements IClassFixture(Of RunningPelterenProgram), IDisposable

    Private ReadOnly _server As RunningPelterenProgram
    Private ReadOnly _user As String()
    Private ReadOnly _file As String = Path.Combine(Path.GetTempPath(), "news-" & Guid.NewGuid().ToString("N") & ".json")

    Public Sub New(server As RunningPelterenProgram)
        _server = server
        _user = File.ReadAllLines(Data("users.csv"))(1).Split(","c)
        Environment.SetEnvironmentVariable("BENZINGA_NEWS_URL", server.Url & "benzinga/api/v2/news")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("BENZINGA_NEWS_URL", Nothing)
        File.Delete(_file)
    End Sub

    Private Function Data(name As String) As String
        Return Path.Combine(_server.Data, "benzinga", name)
    End Function

    ' The news for the data file's user (or another password) through NewsFactory, as a caller makes it.
    Private Function News(Optional password As String = Nothing, Optional cache As IApplicationCache = Nothing) As INewsProvider
        File.WriteAllText(_file, $"{{""StaticAppSettingsUrl"": ""{_server.Url}pelteren/staticappsettings/"", ""PelteRenUsername"": ""caller@example.com"",
            ""BenzingaUserName"": ""{_user(0)}"", ""BenzingaPassword"": ""{If(password, _user(1))}""}}")
        Dim options As New FileApplicationOptions()
        options.Load(_file)
        Return New NewsFactory(options, If(cache, New ExtendedMemoryCache("news"))).CreateBenzingaNewsProvider()
    End Function

    ' The ids of the data file's items naming one of the symbols, created from one day to another, newest first.
    Private Function Ids(symbols As String(), Optional from As Date = #1/1/2000#, Optional until As Date = #1/1/2100#) As IEnumerable(Of Long)
        Return JArray.Parse(File.ReadAllText(Data("news.json"))).
            Where(Function(i) i("stocks").Any(Function(s) symbols.Contains(CStr(s("name"))))).
            Select(Function(i) (Id:=CLng(i("id")), Created:=DateTimeOffset.Parse(CStr(i("created"))))).
            Where(Function(i) i.Created.Date >= from AndAlso i.Created.Date <= until).
            OrderByDescending(Function(i) i.Created).Select(Function(i) i.Id).ToList()
    End Function

    ' The calls the vendor's service counted for the user.
    Private Function Calls() As Integer
        Return CInt(File.ReadAllLines(Data("users.csv")).Single(Function(l) l.StartsWith(_user(0) & ",")).Split(","c)(3))
    End Function

    <Fact>
    Public Sub GetNewsGivesTheSymbolsItemsNewestFirstByPageAndDates()
        Dim news = Me.News()
        Assert.Equal(Ids({"MSFT", "AAPL"}), news.GetNews({"MSFT", "aapl"}).Select(Function(n) n.Id))
        Assert.Equal(Ids({"MSFT"}).Skip(2).Take(2), news.GetNews({"MSFT"}, 1, 2).Select(Function(n) n.Id))
        Assert.Equal(Ids({"AAPL"}, #3/5/2024#, #3/20/2024#), news.GetNews({"AAPL"}, 0, 15, #3/5/2024#, #3/20/2024#).Select(Function(n) n.Id))
    End Sub

    <Fact>
    Public Sub GetNewsArticleGivesTheArticle()
        Dim item = JArray.Parse(File.ReadAllText(Data("news.json"))).Where(Function(i) i("image").Any()).First()
        Dim article = News().GetNewsArticle(CLng(item("id")))
        Assert.Equal({CStr(item("title")), CStr(item("author")), CStr(item("body")), CStr(item("image")(0)("url"))}, {article.Title, article.Author, article.Body, article.ImageUrl})
        Assert.Equal(DateTimeOffset.Parse(CStr(item("created"))).LocalDateTime, article.CreationTime)
    End Sub

    <Fact>
    Public Sub ASecondCallComesFromTheCache()
        Dim news = Me.News()
        Dim before = Calls()
        Dim first = news.GetNews({"MSFT"})
        Assert.Equal(before + 1, Calls())
        Assert.Equal(first.Select(Function(n) n.Title), news.GetNews({"MSFT"}).Select(Function(n) n.Title))
        Assert.Equal(first(0).Body, news.GetNewsArticle(first(0).Id).Body)
        Assert.Equal(before + 1, Calls())
    End Sub

    <Fact>
    Public Sub TestConnectionIsTrueForTheUserAndFalseForAWrongPassword()
        Assert.True(News().TestConnection())
        Assert.True(News().TestConnection(_user(0), _user(1)))
        Assert.False(News().TestConnection(_user(0), "wrong"))
        ' The last user's password holds characters reserved in a URL: "/", "?" and "#".
        Dim reserved = File.ReadAllLines(Data("users.csv")).Last().Split(","c)
        Assert.True(News().TestConnection(reserved(0), reserved(1)))
    End Sub

    ' GetNews without an end date (or one within the hour) is cached a minute, older news a day, as are its items.
    <Fact>
    Public Sub RecentNewsIsCachedAMinuteOlderNewsADay()
        Dim cache As New ExtendedMemoryCache("news")
        Dim news = Me.News(cache:=cache)
        news.GetNews({"MSFT"})
        news.GetNews({"AAPL"}, 0, 15, #3/5/2024#, #3/20/2024#)
        Dim minutes = cache.ShowContents().Cast(Of DictionaryEntry).ToDictionary(Function(e) CStr(e.Key), Function(e) (CType(e.Value, ExtendedCacheItem).Expiration - DateTimeOffset.Now).TotalMinutes)
        Assert.InRange(minutes.Single(Function(e) e.Key.Contains("/MSFT/")).Value, 0.5, 1)
        Assert.InRange(minutes.Single(Function(e) e.Key.Contains("/AAPL/")).Value, 1439, 1440)
        Assert.All(minutes.Where(Function(e) e.Key.Split("/"c).Length = 2), Sub(e) Assert.InRange(e.Value, 1439, 1440))
    End Sub

    ' A key the vendor's service refuses (a wrong password) or cannot give (no service at the host) reads as "NA": no connection.
    <Fact>
    Public Sub NoKeyMeansNoConnection()
        Assert.False(News("wrong").TestConnection())
        Assert.False(New BenzingaNewsProvider(_user(0), _user(1), _server.Url & "nowhere/", Compression.Compress("caller@example.com")).TestConnection())
    End Sub

End Class
