' Stand-in for the web server that serves the pad's graphics: listens on 127.0.0.1 at the port given as the
' first argument and answers a GET whose last path segment names a file in stubs/images/ with its bytes, else 404.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets

Module Program
    Sub Main(args As String())
        Dim server As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        server.Start()
        Do
            Using client = server.AcceptTcpClient(), stream = client.GetStream(), reader As New StreamReader(stream)
                Dim target As String = reader.ReadLine().Split(" "c)(1)
                Do While reader.ReadLine() <> ""        ' the rest of the request's head
                Loop
                Dim file As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "images", target.Substring(target.LastIndexOf("/"c) + 1))
                Dim body As Byte() = If(IO.File.Exists(file), IO.File.ReadAllBytes(file), New Byte() {})
                Dim head As Byte() = Text.Encoding.ASCII.GetBytes(If(body.Length > 0, "HTTP/1.1 200 OK", "HTTP/1.1 404 Not Found") &
                    vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                stream.Write(head, 0, head.Length)
                stream.Write(body, 0, body.Length)
            End Using
        Loop
    End Sub
End Module
