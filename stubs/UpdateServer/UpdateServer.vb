' Stand-in for the two update servers that chkup.checkforupdates asks
' (updates-one.example and updates-two.example), which can't be had here.
' Usage: mono UpdateServer.exe PORT FOLDER
' Listens on 127.0.0.1:PORT as an HTTP proxy, so the program reaches it through
' http_proxy=http://127.0.0.1:PORT, and answers each GET with the file FOLDER/<host>/<path>,
' or 404 when there is none.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module UpdateServer

    Public Sub Main(args As String())
        Dim folder As String = Path.GetFullPath(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Serving " & folder & " on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Answer(client.GetStream(), folder)
            End Using
        Loop
    End Sub

    Private Sub Answer(stream As NetworkStream, folder As String)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim requestLine As String = reader.ReadLine()
        If requestLine Is Nothing Then Return
        While Not String.IsNullOrEmpty(reader.ReadLine())
        End While

        ' Through a proxy the request line names the whole URL: GET http://host/path HTTP/1.1
        Dim parts() As String = requestLine.Split(" "c)
        Dim target As Uri = Nothing
        Dim file As String = Nothing
        If parts(0) = "GET" AndAlso parts.Length > 1 AndAlso Uri.TryCreate(parts(1), UriKind.Absolute, target) Then
            file = Path.Combine(folder, target.Host, Uri.UnescapeDataString(target.AbsolutePath).TrimStart("/"c))
        End If

        Dim status As String = "404 Not Found"
        Dim body() As Byte = Encoding.ASCII.GetBytes("Not Found")
        If file IsNot Nothing AndAlso IO.File.Exists(file) Then
            status = "200 OK"
            body = IO.File.ReadAllBytes(file)
        End If
        Console.WriteLine(requestLine & " -> " & status)
        Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf &
            "Content-Type: text/plain" & vbCrLf & "Content-Length: " & body.Length & vbCrLf &
            "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub

End Module
