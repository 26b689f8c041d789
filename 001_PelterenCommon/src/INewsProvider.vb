''' <summary>
''' Describes a news source: paged and date-filtered lookup by symbols, fetching one article by id,
''' and testing a connection with stored or given credentials.
''' </summary>
Public Interface INewsProvider
    Function GetNews(Optional symbols As String() = Nothing, Optional page As Integer = 0, Optional pageSize As Integer = 15, Optional startDate As Date? = Nothing, Optional endDate As Date? = Nothing) As NewsModel()
    Function GetNewsArticle(id As Long) As NewsModel
    Function TestConnection() As Boolean
    Function TestConnection(userName As String, password As String) As Boolean
End Interface
