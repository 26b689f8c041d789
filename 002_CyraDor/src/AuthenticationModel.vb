' Login request body: Newtonsoft.Json writes each property under the lowercase key named in its
' attribute.
Imports Newtonsoft.Json

Public Class AuthenticationModel

    <JsonProperty("wmId")>
    Public Property WmId As String

    <JsonProperty("username")>
    Public Property UserName As String

    <JsonProperty("password")>
    Public Property Password As String
End Class
