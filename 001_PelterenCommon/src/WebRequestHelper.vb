Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json

''' <summary>
''' The web calls of the library and the add-in: GET a text or a stream, POST an object as JSON
''' and read the answer as a value, a table or a stream.
''' </summary>
Public Class WebRequestHelper

    Private Const ShortTimeoutMilliseconds As Integer = 5000

    Public Shared Function GetString(url As String) As String
        Using client As New WebClient With {.Encoding = Encoding.UTF8}
            Return client.DownloadString(url)
        End Using
    End Function

    ''' <summary>
    ''' A GET for a short answer, with a short timeout.
    ''' </summary>
    Public Shared Function GetShortString(url As String) As String
        Dim request = WebRequest.Create(url)
        request.Timeout = ShortTimeoutMilliseconds
        Using response = request.GetResponse()
            Using reader As New StreamReader(response.GetResponseStream(), Encoding.UTF8)
                Return reader.ReadToEnd()
            End Using
        End Using
    End Function

    Public Shared Function GetStream(url As String) As Stream
        Using client As New WebClient
            Return New MemoryStream(client.DownloadData(url))
        End Using
    End Function

    Public Shared Function PostAndGetStream(url As String, data As Object) As Stream
        Using client As New WebClient
            client.Headers(HttpRequestHeader.ContentType) = "application/json"
            Return New MemoryStream(client.UploadData(url, "POST", Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(data))))
        End Using
    End Function

    Public Shared Function PostAndGetValue(Of T)(url As String, data As Object) As T
        Using reader As New StreamReader(PostAndGetStream(url, data), Encoding.UTF8)
            Return JsonConvert.DeserializeObject(Of T)(reader.ReadToEnd())
        End Using
    End Function

    Public Shared Function PostAndGetData(url As String, data As Object, serializer As ISerializer) As DataTable
        Using reader As New StreamReader(PostAndGetStream(url, data), Encoding.UTF8)
            Return serializer.Deserialize(reader)
        End Using
    End Function

End Class
