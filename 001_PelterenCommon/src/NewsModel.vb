''' <summary>
''' Provider-neutral article that BenzingaNewsProvider fills and NewsCacheDecorator stores as JSON.
''' </summary>
Public Class NewsModel
    Public Property Id As Long
    Public Property Author As String


    Public Property CreationTime As DateTime

    Public Property Title As String

    Public Property Teaser As String

    Public Property Body As String

    Public Property Url As String
    Public Property ImageUrl As String
End Class
