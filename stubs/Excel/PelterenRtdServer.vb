' Stands in for the QS RTD server's COM class (ProgId "pelteren.rtdserver", registered by the vendor's desktop
' program): topics are {symbol, field}; each value is asked of the Pelteren stand-in program over HTTP at
' http://127.0.0.1:{PELTEREN_PORT}/qs/{symbol}/{field} (default port 5087). Numeric answers come as Double, as the
' server sends them. When the program cannot be reached, the calls throw a COMException, as a dead COM server does.
Namespace Microsoft.Office.Interop.Excel

    <ProgId("pelteren.rtdserver")>
    Public Class PelterenRtdServer
        Implements IRtdServer

        Private ReadOnly _topics As New Dictionary(Of Integer, String())
        Private ReadOnly _values As New Dictionary(Of Integer, Object)

        Public Function ServerStart(CallbackObject As IRTDUpdateEvent) As Integer Implements IRtdServer.ServerStart
            Return 1
        End Function

        Public Function ConnectData(TopicID As Integer, ByRef Strings As Array, ByRef GetNewValues As Boolean) As Object Implements IRtdServer.ConnectData
            Dim topic = Strings.Cast(Of Object).Select(Function(s) CStr(s)).ToArray()
            Dim value = Ask(topic)
            _topics(TopicID) = topic
            _values(TopicID) = value
            Return value
        End Function

        ' Row 0 the ids of the topics whose value changed, row 1 their new values. Every topic is asked before
        ' any value is kept, so a failure leaves them all as they were.
        Public Function RefreshData(ByRef TopicCount As Integer) As Array Implements IRtdServer.RefreshData
            Dim answers = _topics.Keys.ToDictionary(Function(id) id, Function(id) Ask(_topics(id)))
            Dim changed = answers.Keys.Where(Function(id) Not Equals(answers(id), _values(id))).ToList()
            Dim data(1, changed.Count - 1) As Object
            For j = 0 To changed.Count - 1
                data(0, j) = changed(j)
                data(1, j) = answers(changed(j))
                _values(changed(j)) = answers(changed(j))
            Next
            TopicCount = changed.Count
            Return data
        End Function

        Public Sub DisconnectData(TopicID As Integer) Implements IRtdServer.DisconnectData
            _topics.Remove(TopicID)
            _values.Remove(TopicID)
        End Sub

        Public Function Heartbeat() As Integer Implements IRtdServer.Heartbeat
            Return 1
        End Function

        Public Sub ServerTerminate() Implements IRtdServer.ServerTerminate
            _topics.Clear()
            _values.Clear()
        End Sub

        Private Shared Function Ask(topic As String()) As Object
            Dim port = If(Environment.GetEnvironmentVariable("PELTEREN_PORT"), "5087")
            Dim url = "http://127.0.0.1:" & port & "/qs/" & String.Join("/", topic.Select(Function(t) Uri.EscapeDataString(t)))
            Dim text As String
            Try
                Using client As New System.Net.WebClient With {.Encoding = Encoding.UTF8, .Proxy = Nothing}
                    text = client.DownloadString(url)
                End Using
            Catch ex As System.Net.WebException
                Throw New COMException("The RPC server is unavailable.", &H800706BA)
            End Try
            Dim number As Double
            If Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            Return text
        End Function

    End Class

End Namespace
