' Stand-in for the two update servers that chkup.checkforupdates asks
' (updates-one.example and updates-two.example), which can't be had here.
' Usage: mono UpdateServer.exe PORT FOLDER
' Listens on 127.0.0.1:PORT as an HTTP proxy, so the program reaches it through
' http_proxy=http://127.0.0.1:PORT. An https request arrives as CONNECT host:443; the stand-in
' then speaks TLS itself with updates.pfx (made by the build for both host names, beside
' UpdateServer.exe) and answers each GET with the file FOLDER/<host>/<path>, or 404 when there
' is none.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text

Public Module UpdateServer

    Public ReadOnly Certificate As New X509Certificate2(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "updates.pfx"), "")

    Public Sub Main(args As String())
        Dim folder As String = Path.GetFullPath(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, Integer.Parse(args(0)))
        listener.Start()
        Console.WriteLine("Serving " & folder & " on 127.0.0.1:" & args(0))
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Try
                    Answer(client.GetStream(), folder, Nothing)
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
            End Using
        Loop
    End Sub

    Private Sub Answer(stream As Stream, folder As String, host As String)
        Dim reader As New StreamReader(stream, Encoding.ASCII)
        Dim requestLine As String = reader.ReadLine()
        If requestLine Is Nothing Then Return
        While Not String.IsNullOrEmpty(reader.ReadLine())
        End While

        Dim parts() As String = requestLine.Split(" "c)
        If parts(0) = "CONNECT" AndAlso parts.Length > 1 Then
            Dim established() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 Connection established" & vbCrLf & vbCrLf)
            stream.Write(established, 0, established.Length)
            Using tls As New SslStream(stream)
                tls.AuthenticateAsServer(Certificate)
                Answer(tls, folder, parts(1).Split(":"c)(0))
            End Using
            Return
        End If

        ' Inside the tunnel the request line names the path: GET /upd/crtsave.txt HTTP/1.1
        Dim target As Uri = Nothing
        Dim file As String = Nothing
        If parts(0) = "GET" AndAlso parts.Length > 1 AndAlso host IsNot Nothing AndAlso
           Uri.TryCreate("https://" & host & parts(1), UriKind.Absolute, target) Then
            file = Path.Combine(folder, target.Host, Uri.UnescapeDataString(target.AbsolutePath).TrimStart("/"c))
        End If

        Dim status As String = "404 Not Found"
        Dim body() As Byte = Encoding.ASCII.GetBytes("Not Found")
        If file IsNot Nothing AndAlso IO.File.Exists(file) Then
            status = "200 OK"
            body = IO.File.ReadAllBytes(file)
        End If
        Console.WriteLine(requestLine & " (" & host & ") -> " & status)
        Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.0 " & status & vbCrLf &
            "Content-Type: text/plain" & vbCrLf & "Content-Length: " & body.Length & vbCrLf &
            "Connection: close" & vbCrLf & vbCrLf)
        stream.Write(head, 0, head.Length)
        stream.Write(body, 0, body.Length)
    End Sub

End Module
