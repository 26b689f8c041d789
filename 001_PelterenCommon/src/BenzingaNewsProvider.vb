Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Net
Imports System.Web
Imports Newtonsoft.Json

''' <summary>
''' Shape of one Benzinga news item as Newtonsoft.Json reads it; GetNews and GetNewsArticle copy
''' each item into a NewsModel.
''' </summary>
Public Class BenzingaNewsModel
    <JsonProperty(PropertyName:="id")>
    Public Property Id As Long
    <JsonProperty(PropertyName:="author")>
    Public Property Author As String
    <JsonProperty(PropertyName:="created")>
    Public Property Created As DateTime

    <JsonProperty(PropertyName:="title")>
    Public Property Title As String

    <JsonProperty(PropertyName:="teaser")>
    Public Property Teaser As String

    <JsonProperty(PropertyName:="body")>
    Public Property Body As String


    <JsonProperty(PropertyName:="url")>
    Public Property Url As String

    ''' <summary>
    ''' The "image" key holds an array, and only the url of its first entry is used. A missing or
    ''' empty array leaves NewsModel.ImageUrl as Nothing.
    ''' </summary>
    <JsonProperty(PropertyName:="image")>
    Public Property Images As BenzingaImageModel()
End Class

Public Class BenzingaImageModel
    <JsonProperty(PropertyName:="size")>
    Public Property Size As String
    <JsonProperty(PropertyName:="url")>
    Public Property Url As String
End Class

''' <summary>
''' Fetches news over HTTP GET with a token that the constructor obtains from the Pelteren host.
''' Each response that is read is then reported to that host's counter.
''' </summary>
Public Class BenzingaNewsProvider
    Implements INewsProvider

    ' Benzinga's news address; the environment variable BENZINGA_NEWS_URL, when set, is used instead (e.g. a stand-in).
    Private ReadOnly UrlBase As String = If(Environment.GetEnvironmentVariable("BENZINGA_NEWS_URL"), "https://api.benzinga.com/api/v2/news")

    ''' <summary>
    ''' Sent as the token parameter on every request URL. It holds "NA" when GetApiKey failed, and
    ''' both TestConnection overloads check for that value.
    ''' </summary>
    Private _apiKey As String
    Private _encryptedUserName As String

    Private _pelteRenEncryptedUsername As String
    Private _pelteRenHost As String

    ''' <summary>
    ''' The two Pelteren fields are assigned before GetApiKey runs because it builds its request URL
    ''' from them. Constructing the object therefore makes a network call, and a failure there is
    ''' not thrown but leaves the key as "NA".
    ''' </summary>
    Public Sub New(userName As String, password As String, pelteRenHost As String, pelteRenEncryptedUsername As String)
        _pelteRenEncryptedUsername = pelteRenEncryptedUsername
        _encryptedUserName = Compression.Compress(userName)
        _pelteRenHost = pelteRenHost
        _apiKey = GetApiKey(_encryptedUserName, password)
    End Sub

    Public Function GetNews(Optional symbols As String() = Nothing, Optional page As Integer = 0, Optional pageSize As Integer = 15, Optional startDate As DateTime? = Nothing, Optional endDate As DateTime? = Nothing) As NewsModel() Implements INewsProvider.GetNews
        ' Page or pageSize values of zero or less are left out of the URL entirely, so the request
        ' carries no such parameter.
        Dim url As String = GetUrl(symbols, startDate, endDate, page, pageSize)
        Dim request = CType(WebRequest.Create(url), HttpWebRequest)
        request.Accept = "application/json"
        request.Method = "GET"
        Dim response = request.GetResponse()
        Using reader = New StreamReader(response.GetResponseStream())
            Dim json = reader.ReadToEnd()
            ' The counter is called once the whole body has been read and before it is
            ' deserialized, so a body that fails to parse is still counted.
            IncrementGetNewsCounter()
            Dim news = JsonConvert.DeserializeObject(Of ICollection(Of BenzingaNewsModel))(json)
            Return news.Select(Function(x) New NewsModel With {
                .Id = x.Id,
                .Author = x.Author,
                .CreationTime = x.Created,
                .Teaser = x.Teaser,
                .Title = x.Title,
                .Url = x.Url,
                .Body = x.Body,
                .ImageUrl = x.Images?.FirstOrDefault()?.Url
            }).ToArray()
        End Using
    End Function

    Public Function GetNewsArticle(id As Long) As NewsModel Implements INewsProvider.GetNewsArticle
        ' Fetches the single article at UrlBase/{id}, and its response is deserialized as one
        ' object rather than a list.
        Dim url As String = GetUrl(id)
        Dim request = CType(WebRequest.Create(url), HttpWebRequest)
        request.Accept = "application/json"
        request.Method = "GET"
        Dim response = request.GetResponse()
        Using reader = New StreamReader(response.GetResponseStream())
            Dim json = reader.ReadToEnd()
            IncrementGetNewsCounter()
            Dim x = JsonConvert.DeserializeObject(Of BenzingaNewsModel)(json)
            Return New NewsModel With {
                .Id = x.Id,
                .Author = x.Author,
                .CreationTime = x.Created,
                .Teaser = x.Teaser,
                .Title = x.Title,
                .Url = x.Url,
                .Body = x.Body,
                .ImageUrl = x.Images?.FirstOrDefault()?.Url
                                            }
        End Using
    End Function

    Public Function TestConnection() As Boolean Implements INewsProvider.TestConnection
        Try
            ' A missing token returns False without contacting Benzinga. Otherwise a real one-item
            ' request proves the token works (page 0 sends no page parameter), and any exception
            ' from that request yields False.
            If _apiKey.Equals("NA", StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If
            GetNews(Nothing, 0, 1)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks only that the given credentials yield a token. It sends no news request and leaves
    ''' the instance's stored token unchanged.
    ''' </summary>
    Public Function TestConnection(userName As String, password As String) As Boolean Implements INewsProvider.TestConnection
        Try
            Dim encryptedUserName = Compression.Compress(userName)
            Dim apiKey = GetApiKey(encryptedUserName, password)
            If apiKey.Equals("NA", StringComparison.InvariantCultureIgnoreCase) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Splits the host's reply into four equal chunks and joins them in reverse order. For example,
    ''' ABCDEFGHIJKL gives ABC, DEF, GHI, JKL and returns JKLGHIDEFABC. When the length is not a
    ''' multiple of four, the last one to three characters fall outside every chunk and are dropped.
    ''' Any failure, including the request, returns "NA".
    ''' </summary>
    Private Function GetApiKey(encryptedUserName As String, password As String) As String

        Try

            Dim response = WebRequestHelper.GetShortString($"{_pelteRenHost}benzinga_returnkey/{encryptedUserName}/{Uri.EscapeDataString(password)}?u={_pelteRenEncryptedUsername}")
            Dim splitlen As Integer = response.Length \ 4
            Dim substringarray As String() = Enumerable.Range(0, 4).Select(Function(i) response.Substring(i * splitlen, splitlen)).ToArray()
            Return String.Join("", substringarray.Reverse())
        Catch ex As Exception
            Return "NA"
        End Try
    End Function
    ''' <summary>
    ''' Every error is swallowed, so a failed count never breaks a news fetch.
    ''' </summary>
    Private Sub IncrementGetNewsCounter()
        Try
            WebRequestHelper.GetShortString($"{_pelteRenHost}benzinga_increment_counter/{_encryptedUserName}?u={_pelteRenEncryptedUsername}")
        Catch ex As Exception

        End Try
    End Sub

    Private Function GetUrl(symbols As String(), startDate As DateTime?, endDate As DateTime?, page As Integer, pageSize As Integer) As String
        ' Parameters are added only for values the caller set, while displayOutput=full and
        ' newest-first sorting are always sent.
        Dim dict As New Generic.Dictionary(Of String, String)
        If page > 0 Then dict.Add("page", page.ToString())
        If pageSize > 0 Then dict.Add("pageSize", pageSize.ToString())
        ' Dates keep only the calendar day, so a time of day on startDate or endDate does not
        ' change the request.
        If startDate.HasValue Then dict.Add("dateFrom", $"{startDate:yyyy-MM-dd}")

        If endDate.HasValue Then dict.Add("dateTo", $"{endDate:yyyy-MM-dd}")

        dict.Add("displayOutput", "full")
        dict.Add("sort", "created:desc")

        Dim query As String
        If symbols IsNot Nothing AndAlso symbols.Any() Then
            ' For example, {"aapl","msft"} becomes tickers=AAPL%2cMSFT once the value is
            ' URL-encoded. An empty array sends no tickers parameter.
            Dim symbolString = String.Join(",", symbols).ToUpper()
            dict.Add("tickers", symbolString)
        End If
        dict.Add("token", _apiKey)

        query = String.Join("&"c, dict.Select(Function(x) $"{x.Key}={HttpUtility.UrlEncode(x.Value)}"))
        Return $"{UrlBase}?{query}"
    End Function

    ''' <summary>
    ''' The id goes in the path, for example UrlBase/12345?displayOutput=full&amp;token=..., and the
    ''' value is encoded the same way as in the list query.
    ''' </summary>
    Private Function GetUrl(id As Long) As String
        Dim dict As New Generic.Dictionary(Of String, String)

        dict.Add("displayOutput", "full")

        dict.Add("token", _apiKey)

        Dim query As String
        query = String.Join("&"c, dict.Select(Function(x) $"{x.Key}={HttpUtility.UrlEncode(x.Value)}"))
        Return $"{UrlBase}/{id}?{query}"
    End Function
End Class
