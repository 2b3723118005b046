Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' A small web site served on http://127.0.0.1:PORT/ for the tests. Map a path (with its query, as the
''' request line has it) to a response; unmapped paths get a 404 page. Requests are counted per path.
''' </summary>
Public NotInheritable Class LocalSite
    Implements IDisposable

    Private Class Reply
        Public Status As Integer
        Public ContentType As String
        Public Body As Byte()
        Public Location As String
    End Class

    Private ReadOnly _replies As New ConcurrentDictionary(Of String, Reply)(StringComparer.Ordinal)
    Private ReadOnly _counts As New ConcurrentDictionary(Of String, Integer)(StringComparer.Ordinal)
    Private ReadOnly _listener As HttpListener

    ''' <summary>The site root, e.g. http://127.0.0.1:50123/ (always ends with a slash).</summary>
    Public ReadOnly Property BaseUrl As String

    Public Sub New()
        For attempt As Integer = 1 To 10
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Dim port As Integer = DirectCast(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
            Dim candidate As New HttpListener()
            candidate.Prefixes.Add($"http://127.0.0.1:{port}/")
            Try
                candidate.Start()
                _listener = candidate
                BaseUrl = $"http://127.0.0.1:{port}/"
                Exit For
            Catch ex As HttpListenerException
                candidate.Close()
            End Try
        Next
        If _listener Is Nothing Then Throw New InvalidOperationException("no free port for the local site")
        Task.Run(AddressOf ServeLoop)
    End Sub

    ''' <summary>Answers <paramref name="path"/> with the given status, type and body, and a Location header if given.</summary>
    Public Sub Map(path As String, status As Integer, contentType As String, body As Byte(), Optional location As String = Nothing)
        _replies(path) = New Reply With {.Status = status, .ContentType = contentType, .Body = If(body, New Byte() {}), .Location = location}
    End Sub

    ''' <summary>Answers <paramref name="path"/> with a UTF-8 HTML page.</summary>
    Public Sub MapHtml(path As String, html As String, Optional status As Integer = 200)
        Map(path, status, "text/html; charset=utf-8", Encoding.UTF8.GetBytes(html))
    End Sub

    ''' <summary>Answers <paramref name="path"/> with a redirect to <paramref name="location"/>.</summary>
    Public Sub MapRedirect(path As String, location As String, Optional status As Integer = 301)
        Map(path, status, "text/html", New Byte() {}, location)
    End Sub

    ''' <summary>How many requests arrived for <paramref name="path"/>.</summary>
    Public Function RequestCount(path As String) As Integer
        Dim count As Integer = 0
        _counts.TryGetValue(path, count)
        Return count
    End Function

    ''' <summary>The full URL of a path on this site, e.g. Url("/a.html").</summary>
    Public Function Url(path As String) As String
        Return BaseUrl.TrimEnd("/"c) & path
    End Function

    Private Sub ServeLoop()
        Do
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch
                Return
            End Try
            Task.Run(Sub() Answer(context))
        Loop
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Try
            Dim path As String = context.Request.RawUrl
            _counts.AddOrUpdate(path, 1, Function(key, n) n + 1)
            Dim reply As Reply = Nothing
            If Not _replies.TryGetValue(path, reply) Then
                reply = New Reply With {.Status = 404, .ContentType = "text/html; charset=utf-8", .Body = Encoding.UTF8.GetBytes("<html><body>not found</body></html>")}
            End If
            Dim response As HttpListenerResponse = context.Response
            response.StatusCode = reply.Status
            If Not String.IsNullOrEmpty(reply.ContentType) Then response.ContentType = reply.ContentType
            If Not String.IsNullOrEmpty(reply.Location) Then response.RedirectLocation = reply.Location
            response.ContentLength64 = reply.Body.Length
            response.OutputStream.Write(reply.Body, 0, reply.Body.Length)
            response.Close()
        Catch
            ' The client may have gone away; nothing to do.
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            _listener.Stop()
            _listener.Close()
        Catch
        End Try
    End Sub
End Class
