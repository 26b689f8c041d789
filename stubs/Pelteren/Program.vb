' Stands in for the vendor's desktop program (Pelteren) and the outside hosts the add-in calls, as one program
' on loopback: http://127.0.0.1:{PELTEREN_PORT}/ (default 5087). The first path segment names the host and
' picks its handler (one file each); the handler gets the other segments, unescaped. Data files are in the folder
' PELTEREN_DATA names (default: Data next to the program). Runs until it is ended.
Module Program

    Public ReadOnly DataFolder As String = If(Environment.GetEnvironmentVariable("PELTEREN_DATA"), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data"))

    Private ReadOnly Handlers As New Dictionary(Of String, Func(Of HttpListenerRequest, String(), String))(StringComparer.OrdinalIgnoreCase) From {
        {"qs", AddressOf QsRtd.Answer},
        {"quotemedia", AddressOf QuoteMedia.Answer},
        {"pelteren", AddressOf Vendor.Answer},
        {"benzinga", AddressOf News.Answer}
    }

    Sub Main()
        Dim port = If(Environment.GetEnvironmentVariable("PELTEREN_PORT"), "5087")
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Console.WriteLine("Pelteren listening on http://127.0.0.1:" & port & "/")
        Do
            Dim context = listener.GetContext()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(context))
        Loop
    End Sub

    ' Unknown host: 404. A handler's StatusException: its status and message; another exception: 500 with its message.
    Private Sub Serve(context As HttpListenerContext)
        Dim status = 200, text As String
        Try
            Dim segments = context.Request.RawUrl.Split("?"c)(0).Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) Uri.UnescapeDataString(s)).ToArray()
            Dim handler As Func(Of HttpListenerRequest, String(), String) = Nothing
            If segments.Length > 0 AndAlso Handlers.TryGetValue(segments(0), handler) Then
                text = handler(context.Request, segments.Skip(1).ToArray())
            Else
                status = 404
                text = "No such host."
            End If
        Catch ex As StatusException
            status = ex.Status
            text = ex.Message
        Catch ex As Exception
            status = 500
            text = ex.Message
        End Try
        Dim body = Encoding.UTF8.GetBytes(If(text, ""))
        context.Response.StatusCode = status
        context.Response.ContentType = "text/plain; charset=utf-8"
        context.Response.ContentLength64 = body.Length
        context.Response.OutputStream.Write(body, 0, body.Length)
        context.Response.Close()
    End Sub

End Module

''' <summary>
''' Thrown by a handler to answer with another status than 200.
''' </summary>
Public Class StatusException
    Inherits Exception

    Public ReadOnly Status As Integer

    Public Sub New(status As Integer, message As String)
        MyBase.New(message)
        Me.Status = status
    End Sub

End Class
