' Stand-in for the update server and the web sites the program asks, which can't be had here.
' It listens on 127.0.0.1 and is given to the program as its HTTP proxy (http_proxy), so every
' request reaches it with an absolute URL. GET and HEAD are answered from the folder www beside it,
' laid out as host/path (a path ending in / gives that folder's index.html); anything else is 404.
' Files are sent in blocks of 16 kB with a pause after each, about 320 kB/s, as over a slow line,
' so that a download can be watched and canceled.
' Usage: UpdateServer.exe [port, default 8090] [folder, default www beside the exe]
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module UpdateServer

    Public Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, CInt(args(0)), 8090)
        Dim root As String = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "www"))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Console.WriteLine("Update server stand-in on 127.0.0.1:" & port & ", serving " & root)
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim worker As New Thread(Sub() Answer(client, root))
            worker.IsBackground = True
            worker.Start()
        Loop
    End Sub

    Private Sub Answer(ByVal client As TcpClient, ByVal root As String)
        Using client
            Try
                Dim stream As NetworkStream = client.GetStream()
                Dim reader As New StreamReader(stream)
                Dim request() As String = reader.ReadLine().Split(" "c)
                Do Until String.IsNullOrEmpty(reader.ReadLine())
                Loop
                Dim url As New Uri(request(1))
                Dim fileName As String = Path.Combine(root, url.Host, Uri.UnescapeDataString(url.AbsolutePath).TrimStart("/"c))
                If url.AbsolutePath.EndsWith("/") Then
                    fileName = Path.Combine(fileName, "index.html")
                End If
                Dim found As Boolean = (request(0) = "GET" Or request(0) = "HEAD") AndAlso File.Exists(fileName)
                Dim length As Long = If(found, New FileInfo(fileName).Length, 0)
                Console.WriteLine(request(0) & " " & request(1) & If(found, " 200", " 404"))
                Dim header As String = If(found, "HTTP/1.1 200 OK", "HTTP/1.1 404 Not Found") & vbCrLf &
                    "Content-Length: " & length & vbCrLf & "Connection: close" & vbCrLf & "Proxy-Connection: close" & vbCrLf & vbCrLf
                Dim headerBytes() As Byte = Text.Encoding.ASCII.GetBytes(header)
                stream.Write(headerBytes, 0, headerBytes.Length)
                If found And request(0) = "GET" Then
                    Using input As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                        Dim buffer(16383) As Byte
                        Dim count As Integer = input.Read(buffer, 0, buffer.Length)
                        Do While count > 0
                            stream.Write(buffer, 0, count)
                            Thread.Sleep(50)
                            count = input.Read(buffer, 0, buffer.Length)
                        Loop
                    End Using
                End If
            Catch ex As Exception
                Console.WriteLine(ex.Message)
            End Try
        End Using
    End Sub

End Module
