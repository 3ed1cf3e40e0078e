''' <summary>An HTTP listener on 127.0.0.1 that keeps each request and answers with the given function.</summary>
Friend Class LocalHttp
    Implements IDisposable

    Public ReadOnly Url As String
    ''' <summary>
    ''' Filled by the listener task and read by tests; each addition is locked on the list itself.
    ''' </summary>
    Public ReadOnly Requests As New List(Of HttpRequest)
    Private ReadOnly listener As New HttpListener()

    Public Class HttpRequest
        Public Method, PathAndQuery, Authorization, ContentType, Body As String
    End Class

    ''' <summary>
    ''' The loop runs on a pool thread and serves one request at a time; closing the listener makes
    ''' GetContext throw, which ends the task.
    ''' </summary>
    Public Sub New(answer As Func(Of HttpRequest, String))
        Url = "http://127.0.0.1:" & FreePort() & "/"
        listener.Prefixes.Add(Url)
        listener.Start()
        Task.Run(Sub()
                     While listener.IsListening
                         Dim ctx As HttpListenerContext
                         Try
                             ctx = listener.GetContext()
                         Catch ex As Exception
                             Return
                         End Try
                         Dim req As New HttpRequest With {.Method = ctx.Request.HttpMethod, .PathAndQuery = ctx.Request.Url.PathAndQuery,
                             .Authorization = ctx.Request.Headers("Authorization"), .ContentType = ctx.Request.ContentType,
                             .Body = New StreamReader(ctx.Request.InputStream).ReadToEnd()}
                         SyncLock Requests
                             Requests.Add(req)
                         End SyncLock
                         ' The answer is built only after the request is recorded; the reply is
                         ' UTF-8 text and sets no content type.
                         Dim reply As Byte() = Text.Encoding.UTF8.GetBytes(answer(req))
                         ctx.Response.OutputStream.Write(reply, 0, reply.Length)
                         ctx.Response.Close()
                     End While
                 End Sub)
    End Sub

    ''' <summary>
    ''' Binding port 0 lets the system pick a free loopback port, which is read and then released
    ''' for the caller to bind.
    ''' </summary>
    Public Shared Function FreePort() As Integer
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    ''' <summary>
    ''' Builds the value a client sends for basic auth, for comparing with the recorded
    ''' Authorization headers.
    ''' </summary>
    Public Shared Function Basic(user As String, pass As String) As String
        Return "Basic " & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(user & ":" & pass))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub
End Class
