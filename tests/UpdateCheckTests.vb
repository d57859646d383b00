Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports ScreenSave

' chkup.checkforupdates against the update-server stand-in on loopback, reached as the
' program reaches it, through an HTTP proxy and over TLS.
Public Class UpdateCheckTests

    ''' <summary>
    ''' A fresh folder under temp; the server maps each request to folder/host/path.
    ''' </summary>
    Private Shared ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' The shared initializer runs once per test class, so every test uses the same server and
    ''' port.
    ''' </summary>
    Private Shared ReadOnly port As Integer = StartServer()

    Private Shared Function StartServer() As Integer
        ' Port 0 lets the system choose a free port; the probe is stopped so the server can bind
        ' that port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim free As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim args() As String = {free.ToString(), folder}
        ' The thread is a background thread so the endless accept loop does not keep the test
        ' process alive.
        Dim server As New Thread(Sub() UpdateServer.UpdateServer.Main(args)) With {.IsBackground = True}
        server.Start()
        ' This tries up to 100 connections 50 ms apart, about 5 seconds, until the server accepts;
        ' the server reads no request line from the probe and simply returns.
        For attempt As Integer = 1 To 100
            Try
                Call New TcpClient("127.0.0.1", free).Close()
                Exit For
            Catch ex As SocketException
                Thread.Sleep(50)
            End Try
        Next
        Return free
    End Function

    ' The text of the Yes/No box that the last check showed, or Nothing.
    Private Shared shown As String

    ' Serves these replies (host -> crtsave.txt), runs the check, answers No to its box and returns
    ' what it printed.
    Private Shared Function Check(ParamArray replies() As String) As String
        ' Deleting the folder first means a host missing from replies gets 404.
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        ' Replies come in pairs, a host followed by the contents of its file, so i steps by 2.
        For i As Integer = 0 To replies.Length - 1 Step 2
            Directory.CreateDirectory(Path.Combine(folder, replies(i), "upd"))
            File.WriteAllText(Path.Combine(folder, replies(i), "upd", "crtsave.txt"), replies(i + 1))
        Next
        ' Every WebRequest goes through the proxy on loopback, which receives CONNECT for https.
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
        ' Trusts the stand-in's own certificate, as a user does who adds it to the trusted ones.
        ServicePointManager.ServerCertificateValidationCallback =
            Function(sender, certificate, chain, errors) certificate.GetCertHashString() = UpdateServer.UpdateServer.Certificate.GetCertHashString()
        shown = Nothing
        ' A Windows.Forms timer ticks inside the message loop that the modal box runs, so it can
        ' read the box's private msgbox_text field and answer No every 100 ms.
        Dim answer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler answer.Tick, Sub()
                                    Dim box As Form = Application.OpenForms.OfType(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                    If box Is Nothing Then Return
                                    shown = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                                    box.DialogResult = DialogResult.No
                                End Sub
        answer.Start()
        ' Both flags are cleared so the assertions see only this check's outcome.
        chkup.up = False
        chkup.update_available = False
        Dim printed As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        ' Console output is captured, and the Finally block restores it even if the check throws.
        System.Console.SetOut(printed)
        Try
            chkup.checkforupdates()
        Finally
            answer.Dispose()
            System.Console.SetOut(console)
        End Try
        Return printed.ToString()
    End Function

    <Fact>
    Sub OlderVersion_NoUpdateAndNoBox_AlsoWhereCommaIsTheDecimalSeparator()
        ' The reply lines are the !UPD marker, a version, a download link and a message.
        Dim reply As String = "!UPD" & vbLf & "0.4" & vbLf & "http://downloads.example/crtsaver.zip" & vbLf & "Old"
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' de-DE uses a comma as the decimal separator, yet "0.4" must still count as older than
        ' 0.5.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Check("updates-one.example", reply, "updates-two.example", reply)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' up = True means the check completed; no update is flagged and no box appears.
        Assert.True(chkup.up)
        Assert.False(chkup.update_available)
        Assert.Null(shown)
    End Sub

    <Fact>
    Sub ReplyWithoutUpdMarker_EndsCheckBeforeSecondServer()
        ' The first reply lacks !UPD, so the check stops there, the second server is never asked
        ' and up stays False.
        Dim printed As String = Check("updates-one.example", "<html>moved</html>",
                                      "updates-two.example", "!UPD" & vbLf & "0.4" & vbLf & "x" & vbLf & "Old")
        Assert.DoesNotContain("Checking update server 2", printed)
        Assert.False(chkup.up)
        ' After a newer version from the first server, the box shows that server's message.
        Check("updates-one.example", "!UPD" & vbLf & "0.6" & vbLf & "http://downloads.example/crtsaver-0.6.zip" & vbLf & "CRTSaver 0.6 is out.&nDownload it now?",
              "updates-two.example", "<html>moved</html>")
        Assert.Equal("CRTSaver 0.6 is out." & vbLf & "Download it now?", shown)
    End Sub

    <Fact>
    Sub UnreachableServer_PrintsError404AndAsksTheNext()
        ' Only the second host has a file, so the first request gets 404 and the check moves on;
        ' CRLF line ends are accepted as well.
        Dim printed As String = Check("updates-two.example", "!UPD" & vbCrLf & "0.4" & vbCrLf & "x" & vbCrLf & "Old")
        Assert.Contains("Error 404", printed)
        Assert.Contains("Checking update server 2", printed)
        Assert.True(chkup.up)
        Assert.False(chkup.update_available)
    End Sub

End Class
