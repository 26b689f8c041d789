' Stands in for QuoteMedia.Streamer's client (namespace QuoteMedia.Streamer.Client): the members QuoteMediaRtdClient calls.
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
    End Class

    Public Class MarketdataStream
        Implements IDisposable

        Private Const NotYet As String = "QuoteMedia stream: comes with the streaming issue"

        Friend ReadOnly Config As StreamConfig

        Friend Sub New(config As StreamConfig)
            Me.Config = config
        End Sub

        Public ReadOnly Property State As State = State.Initial

        Public Property OnMessage As Action(Of MarketdataMessage)
        Public Property OnError As Action(Of Exception)
        Public Property OnStateChange As Action(Of State, State)
        Public Property OnCtrlMessage As Action(Of CtrlMessage)

        Public Sub Open(url As String, credentials As SidCredentials)
            Throw New NotImplementedException(NotYet)
        End Sub

        Public Function Subscribe(symbols As String(), types As MarketdataType()) As SubscribeResponse
            Throw New NotImplementedException(NotYet)
        End Function

        Public Sub Unsubscribe(symbols As String(), types As MarketdataType())
            Throw New NotImplementedException(NotYet)
        End Sub

        Public Sub Close()
            Throw New NotImplementedException(NotYet)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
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
