' Login reply shape for Newtonsoft.Json: a sid, a status, a type tag read from the "@c" key, and a
' nested code object holding a numeric value and a name.
Imports Newtonsoft.Json

Public Class AuthenticationResponseModel
    <JsonProperty("@c")>
    Public Property ResponseType As String

    <JsonProperty("code")>
    Public Property Code As AuthenticationResponseCode

    <JsonProperty("sid")>
    Public Property Sid As String

    <JsonProperty("status")>
    Public Property Status As String


End Class
Public Class AuthenticationResponseCode
    <JsonProperty("value")>
    Public Property Value As Integer
    <JsonProperty("name")>
    Public Property Name As String
End Class
