' Stand-in for the two web sites that can't be had here: the update site that the update file
' comes from, and the chart site of the metafile and the chart PDFs. A small HTTP server on
' 127.0.0.1 that the program reaches as its HTTP proxy (http_proxy), so no address in the code
' changes. Each request for http://host/path is answered from the file <folder>/host/path, or
' with 404 when there is none.
' Start: mono WebSites.exe <port> <folder>
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Module WebSites

    Public Sub Main(ByVal args As String())
        Dim listener As TcpListener = Start(Integer.Parse(args(0)), args(1))
        Console.WriteLine("Serving " & args(1) & " on 127.0.0.1:" & args(0))
        Thread.Sleep(Timeout.Infinite)
    End Sub

    ''' <summary>
    ''' Starts answering requests on 127.0.0.1:port from the files under folder; Stop on the
    ''' listener ends it.
    ''' </summary>
    Public Function Start(ByVal port As Integer, ByVal folder As String) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptLoop As New Thread(
            Sub()
                Try
                    Do
                        Dim client As TcpClient = listener.AcceptTcpClient()
                        ThreadPool.QueueUserWorkItem(Sub(state) Answer(client, folder))
                    Loop
                Catch ex As SocketException
                    ' The listener was stopped.
                End Try
            End Sub)
        acceptLoop.IsBackground = True
        acceptLoop.Start()
        Return listener
    End Function

    Private Sub Answer(ByVal client As TcpClient, ByVal folder As String)
        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim requestLine As String = reader.ReadLine()
            Dim host As String = ""
            Dim header As String = reader.ReadLine()
            Do While Not String.IsNullOrEmpty(header)
                If header.StartsWith("Host:", StringComparison.OrdinalIgnoreCase) Then host = header.Substring(5).Trim()
                header = reader.ReadLine()
            Loop
            If requestLine Is Nothing Then Return
            Dim target As String = requestLine.Split(" "c)(1)
            ' A proxy request names the whole address; a plain one names the path and the Host header the site.
            Dim address As Uri = If(target.StartsWith("/"), New Uri("http://" & host & target), New Uri(target))
            Dim file As String = Path.Combine(folder, address.Host, Uri.UnescapeDataString(address.AbsolutePath).TrimStart("/"c))
            Dim body As Byte()
            Dim status As String
            If IO.File.Exists(file) AndAlso Path.GetFullPath(file).StartsWith(Path.GetFullPath(folder)) Then
                body = IO.File.ReadAllBytes(file)
                status = "200 OK"
            Else
                body = Encoding.ASCII.GetBytes("Not found")
                status = "404 Not Found"
            End If
            Dim head As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Content-Type: application/octet-stream" & vbCrLf & "Connection: close" & vbCrLf & "Proxy-Connection: close" & vbCrLf & vbCrLf)
            stream.Write(head, 0, head.Length)
            If Not requestLine.StartsWith("HEAD ") Then stream.Write(body, 0, body.Length)
            ' A graceful close: the client reads the whole answer before the connection ends.
            client.Client.Shutdown(SocketShutdown.Send)
            Do While stream.Read(body, 0, body.Length) > 0
            Loop
        End Using
    End Sub
End Module
