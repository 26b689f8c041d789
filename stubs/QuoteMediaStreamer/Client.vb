' Stands in for QuoteMedia.Streamer's client (namespace QuoteMedia.Streamer.Client): the members QuoteMediaRtdClient calls,
' over the market-data stream of the Pelteren stand-in program.
Imports QuoteMedia.Streamer.Client.Auth
Imports QuoteMedia.Streamer.Message.Control
Imports QuoteMedia.Streamer.Message.Marketdata

Namespace QuoteMedia.Streamer.Client

    ''' <summary>
    ''' Connection state. QuoteMediaRtdClient names Open and Connecting and compares raw numbers:
    ''' it opens from 0, 4 and 5, closes unless 3, 4 or 5, drops the client on 4 and on a change to 5.
    ''' </summary>
    Public Enum State
        Initial = 0
        Connecting = 1
        Open = 2
        Closing = 3
        Closed = 4
        Failed = 5
    End Enum

    Public Class AuthConfig
        Friend HostName As String

        Public Function Host(value As String) As AuthConfig
            HostName = value
            Return Me
        End Function
    End Class

    Public Class StreamConfig
        Friend AuthConfiguration As AuthConfig
        Friend ConnectTimeout As Integer
        Friend ResponseTimeout As Integer

        Public Function Auth(value As AuthConfig) As StreamConfig
            AuthConfiguration = value
            Return Me
        End Function

        Public Function ConnectTimeoutMs(value As Integer) As StreamConfig
            ConnectTimeout = value
            Return Me
        End Function

        Public Function ResponseTimeoutMs(value As Integer) As StreamConfig
            ResponseTimeout = value
            Return Me
        End Function
    End Class

    Public Class StreamerAPI
        Public Shared Function Create(config As StreamConfig) As MarketdataStream
            Return New MarketdataStream(config)
        End Function
    End Class

    Public Class StreamException
        Inherits Exception

        ''' <summary>The stream's HTTP status, 0 when it did not answer.</summary>
        Friend ReadOnly Status As Integer

        Friend Sub New(message As String, status As Integer)
            MyBase.New(message)
            Me.Status = status
        End Sub
    End Class

    ''' <summary>
    ''' One connection to the market-data stream at the address Open is given (the Pelteren stand-in program's
    ''' /quotemedia/cache/stream/v1, see its QuoteMediaStream.vb): Open, Subscribe, Unsubscribe and Close ask it
    ''' and wait for the answer; while Open, a thread asks it for the ticks in turn and raises OnMessage for each.
    ''' A refused sid or a lost connection: State Failed, then OnError with a StreamException.
    ''' </summary>
    Public Class MarketdataStream
        Implements IDisposable

        Friend ReadOnly Config As StreamConfig
        Private _state As State = State.Initial
        Private _url As String
        Private _connection As String
        Private ReadOnly _gate As New Object

        Friend Sub New(config As StreamConfig)
            Me.Config = config
        End Sub

        Public ReadOnly Property State As State
            Get
                Return _state
            End Get
        End Property

        Public Property OnMessage As Action(Of MarketdataMessage)
        Public Property OnError As Action(Of Exception)
        Public Property OnStateChange As Action(Of State, State)
        Public Property OnCtrlMessage As Action(Of CtrlMessage)

        Public Sub Open(url As String, credentials As SidCredentials)
            _url = url.TrimEnd("/"c) & "/"
            ChangeState(State.Connecting)
            Try
                _connection = Ask("open?sid=" & Uri.EscapeDataString(If(credentials.Sid, "")), Config.ConnectTimeout)
            Catch ex As StreamException
                Fail(ex)
                Return
            End Try
            ChangeState(State.Open)
            Dim receiver As New Threading.Thread(AddressOf Receive) With {.IsBackground = True}
            receiver.Start(_connection)
        End Sub

        Public Function Subscribe(symbols As String(), types As MarketdataType()) As SubscribeResponse
            Dim response As New SubscribeResponse With {.Code = 200, .Subscribed = {}, .RejectedSymbols = {}, .InvalidSymbols = {}}
            Try
                For Each line In Ask("subscribe?connection=" & _connection & "&symbols=" & Uri.EscapeDataString(String.Join(",", symbols)), Config.ResponseTimeout).Split(ChrW(10))
                    Dim list = line.Substring(line.IndexOf("="c) + 1).Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
                    Select Case line.Substring(0, line.IndexOf("="c))
                        Case "subscribed" : response.Subscribed = list.Select(Function(s) New StreamEntitlement With {.Symbol = s}).ToArray()
                        Case "rejected" : response.RejectedSymbols = list
                        Case "invalid" : response.InvalidSymbols = list
                    End Select
                Next
            Catch ex As StreamException
                response.Code = ex.Status
                response.Reason = ex.Message
            End Try
            Return response
        End Function

        Public Sub Unsubscribe(symbols As String(), types As MarketdataType())
            Ask("unsubscribe?connection=" & _connection & "&symbols=" & Uri.EscapeDataString(String.Join(",", symbols)), Config.ResponseTimeout)
        End Sub

        ' No message is raised once Close or Dispose has begun.
        Public Sub Close()
            ChangeState(State.Closing)
            Dim connection = Forget()
            Try
                Ask("close?connection=" & connection, Config.ResponseTimeout)
            Catch ex As StreamException
            End Try
            ChangeState(State.Closed)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Forget()
        End Sub

        Private Function Forget() As String
            SyncLock _gate
                Forget = _connection
                _connection = Nothing
            End SyncLock
        End Function

        Private Sub Receive(connection As Object)
            Do While connection.Equals(_connection)
                Dim lines As String()
                Try
                    lines = Ask("poll?connection=" & connection, Config.ConnectTimeout + Config.ResponseTimeout).Split(ChrW(10))
                Catch ex As StreamException
                    If connection.Equals(_connection) Then Fail(ex)
                    Return
                End Try
                Dim names = lines(0).Split(","c)
                SyncLock _gate
                    For Each line In lines.Skip(1)
                        If Not connection.Equals(_connection) Then Return
                        OnMessage?.Invoke(ToMessage(names, line.Split(","c)))
                    Next
                End SyncLock
            Loop
        End Sub

        ' Each column sets the message's property of that name, in any casing; other columns and empty cells are left.
        Private Shared Function ToMessage(names As String(), values As String()) As MarketdataMessage
            Dim message As New MarketdataMessage
            For i = 0 To Math.Min(names.Length, values.Length) - 1
                Dim target = GetType(MarketdataMessage).GetProperty(names(i), Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                If target Is Nothing OrElse values(i) = "" Then Continue For
                target.SetValue(message, Convert.ChangeType(values(i), If(Nullable.GetUnderlyingType(target.PropertyType), target.PropertyType), Globalization.CultureInfo.InvariantCulture))
            Next
            Return message
        End Function

        Private Sub Fail(ex As StreamException)
            ChangeState(State.Failed)
            OnError?.Invoke(ex)
        End Sub

        Private Sub ChangeState(value As State)
            Dim old = _state
            _state = value
            OnStateChange?.Invoke(old, value)
        End Sub

        ' A GET on the stream's address; an error status or no answer: StreamException with the answer's text.
        Private Function Ask(query As String, timeout As Integer) As String
            Dim request = Net.WebRequest.Create(_url & query)
            request.Timeout = timeout
            Try
                Using response = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
                    Return reader.ReadToEnd()
                End Using
            Catch ex As Net.WebException
                If ex.Response Is Nothing Then Throw New StreamException(ex.Message, 0)
                Using reader As New IO.StreamReader(ex.Response.GetResponseStream())
                    Throw New StreamException(reader.ReadToEnd(), CType(ex.Response, Net.HttpWebResponse).StatusCode)
                End Using
            End Try
        End Function
    End Class

End Namespace

Namespace QuoteMedia.Streamer.Client.Auth

    Public Class SidCredentials
        Friend ReadOnly Sid As String

        Public Sub New(sid As String)
            Me.Sid = sid
        End Sub
    End Class

End Namespace
