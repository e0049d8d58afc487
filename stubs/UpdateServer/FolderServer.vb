' Stand-in for the vendor's update server, which can't be had here: it serves the files of one
' folder over HTTP on 127.0.0.1 at a given port (GET and HEAD, 404 for a missing file), and
' honours "Range: bytes=N-" and "bytes=N-M" with 206 Partial Content so that downloads resume.
Public Class FolderServer
    Implements IDisposable

    Private ReadOnly _folder As String
    Private ReadOnly _listener As New HttpListener()

    Public ReadOnly Property Port As Integer
    Public ReadOnly Property BaseUrl As String

    ''' <summary>Starts serving folder on 127.0.0.1; port 0 picks a free port.</summary>
    Public Sub New(folder As String, Optional port As Integer = 0)
        _folder = Path.GetFullPath(folder)
        If port = 0 Then
            Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            port = CType(probe.LocalEndpoint, IPEndPoint).Port
            probe.Stop()
        End If
        Me.Port = port
        BaseUrl = String.Format("http://127.0.0.1:{0}/", port)
        _listener.Prefixes.Add(BaseUrl)
        _listener.Start()
        Dim t As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        t.Start()
    End Sub

    Private Sub Listen()
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch
                Exit While
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(context))
        End While
    End Sub

    Private Sub Serve(context As HttpListenerContext)
        Dim response = context.Response
        Try
            Dim name = Uri.UnescapeDataString(context.Request.Url.AbsolutePath).TrimStart("/"c)
            Dim file = Path.GetFullPath(Path.Combine(_folder, name))
            If Not file.StartsWith(_folder) OrElse Not IO.File.Exists(file) Then
                response.StatusCode = 404
                Return
            End If
            Dim data = IO.File.ReadAllBytes(file)
            Dim first As Long = 0, last As Long = data.Length - 1
            Dim range = context.Request.Headers("Range")
            If Not String.IsNullOrEmpty(range) AndAlso range.StartsWith("bytes=") Then
                Dim parts = range.Substring(6).Split("-"c)
                first = Long.Parse(parts(0))
                If parts(1).Length > 0 Then last = Math.Min(Long.Parse(parts(1)), last)
                If first > last Then
                    response.StatusCode = 416
                    response.AddHeader("Content-Range", "bytes */" & data.Length)
                    Return
                End If
                response.StatusCode = 206
                response.AddHeader("Content-Range", String.Format("bytes {0}-{1}/{2}", first, last, data.Length))
            End If
            response.AddHeader("Accept-Ranges", "bytes")
            response.ContentLength64 = last - first + 1
            If context.Request.HttpMethod <> "HEAD" Then
                response.OutputStream.Write(data, CInt(first), CInt(last - first + 1))
            End If
        Catch
            response.StatusCode = 500
        Finally
            Try
                response.Close()
            Catch
            End Try
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub
End Class

Public Module Program
    ''' <summary>UpdateServer.exe folder port: serves folder until the process ends.</summary>
    Public Sub Main(args As String())
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: UpdateServer.exe <folder> <port>")
            Environment.Exit(2)
        End If
        Using server As New FolderServer(args(0), Integer.Parse(args(1)))
            Console.WriteLine("Serving {0} at {1}", Path.GetFullPath(args(0)), server.BaseUrl)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub
End Module
