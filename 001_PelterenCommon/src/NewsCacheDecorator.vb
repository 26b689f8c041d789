Imports System.Linq
Imports Newtonsoft.Json

''' <summary>
''' Caches an INewsProvider's results as JSON in IApplicationCache, while both TestConnection calls
''' pass straight through uncached.
''' </summary>
Public Class NewsCacheDecorator
    Implements INewsProvider

    Private ReadOnly _originalProvider As INewsProvider
    Private ReadOnly _applicationCache As IApplicationCache

    Public Sub New(originalProvider As INewsProvider, applicationCache As IApplicationCache)
        _originalProvider = originalProvider
        _applicationCache = applicationCache
    End Sub

    Public Function GetNews(Optional symbols As String() = Nothing, Optional page As Integer = 0, Optional pageSize As Integer = 15, Optional startDate As Date? = Nothing, Optional endDate As Date? = Nothing) As NewsModel() Implements INewsProvider.GetNews
        ' Keys start with the wrapped provider's type name. A missing or empty cached string
        ' counts as a miss.
        Dim cacheKey As String = GetCacheKey(symbols, page, pageSize, startDate, endDate)
        Dim json As String = _applicationCache.GetCacheValue(cacheKey)

        If Not String.IsNullOrEmpty(json) Then
            Return JsonConvert.DeserializeObject(Of NewsModel())(json)
        End If


        Dim originalNews = _originalProvider.GetNews(symbols, page, pageSize, startDate, endDate)
        Dim expirationDate = DateTime.Now
        Dim oneHourAgo = expirationDate.AddHours(-1)
        ' Each fetched article is also cached for a day under its id key, so a later
        ' GetNewsArticle call for it is served from the cache.
        For Each newsItem In originalNews
            Dim newsItemKey = GetCacheKey(newsItem.Id)
            Dim itemJson = JsonConvert.SerializeObject(newsItem)
            _applicationCache.Add(newsItemKey, itemJson, expirationDate.AddDays(1))
        Next


        ' The list is cached for one day only when both dates are given and both are earlier than
        ' an hour ago, for example a start two days ago and an end one day ago. Leaving either
        ' date out, or having either one within the last hour, caches it for one minute.
        If (Not startDate.HasValue OrElse startDate >= oneHourAgo) OrElse (Not endDate.HasValue OrElse endDate >= oneHourAgo) Then

            _applicationCache.Add(cacheKey, JsonConvert.SerializeObject(originalNews), expirationDate.AddMinutes(1))
        Else

            _applicationCache.Add(cacheKey, JsonConvert.SerializeObject(originalNews), expirationDate.AddDays(1))
        End If


        Return originalNews
    End Function

    Public Function GetNewsArticle(id As Long) As NewsModel Implements INewsProvider.GetNewsArticle
        Dim cacheKey As String = GetCacheKey(id)
        Dim json As String = _applicationCache.GetCacheValue(cacheKey)

        If Not String.IsNullOrEmpty(json) Then
            Return JsonConvert.DeserializeObject(Of NewsModel)(json)
        End If


        Dim originalNews = _originalProvider.GetNewsArticle(id)
        ' Unlike the list path, this uses the Add overload that takes True instead of an expiry
        ' time.
        _applicationCache.Add(cacheKey, JsonConvert.SerializeObject(originalNews), True)
        Return originalNews
    End Function

    Public Function TestConnection() As Boolean Implements INewsProvider.TestConnection
        Return _originalProvider.TestConnection()
    End Function

    Public Function TestConnection(userName As String, password As String) As Boolean Implements INewsProvider.TestConnection
        Return _originalProvider.TestConnection(userName, password)
    End Function

    Private Function GetCacheKey(id As Long) As String
        Return $"{_originalProvider.GetType().Name}/{id}"
    End Function

    ''' <summary>
    ''' For example, with a BenzingaNewsProvider inside, symbols {"AAPL"}, page 0, size 15 and no
    ''' dates give "BenzingaNewsProvider/AAPL/0/15//". Symbols keep their case, so "aapl" and "AAPL"
    ''' get separate entries, and dates appear in their default ToString text.
    ''' </summary>
    Private Function GetCacheKey(Optional symbols As String() = Nothing, Optional page As Integer = 0, Optional pageSize As Integer = 15, Optional startDate As Date? = Nothing, Optional endDate As Date? = Nothing) As String
        Dim symbolKey As String = String.Empty
        If symbols IsNot Nothing AndAlso symbols.Any() Then
            symbolKey = String.Join(",", symbols)
        End If

        Return $"{_originalProvider.GetType().Name}/{symbolKey}/{page}/{pageSize}/{startDate}/{endDate}"
    End Function
End Class
