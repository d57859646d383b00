Imports System
Imports System.Console
Imports System.Net
Imports System.Windows.Forms
Public Class chkup
    ''' <summary>
    ''' Upper bound of the servers array rather than a count, so the value 1 gives two slots,
    ''' indexes 0 and 1.
    ''' </summary>
    Public Shared last_server_index As Integer = 1
    Public Shared up As Boolean = False
    Public Shared update_available As Boolean = False
    Public Shared currentversion As Double = 0.5
    Shared Sub checkforupdates()
        Dim web_client As Net.WebClient = New Net.WebClient()
        Dim line As String = ""
        Dim line_split() As String = {}
        Dim line_split_old() As String = {}
        Dim servers() As String = New String(last_server_index) {}
        servers(0) = "https://updates-one.example/upd/crtsave.txt"
        servers(1) = "https://updates-two.example/upd/crtsave.txt"

        'we need to handle progress now and then
        AddHandler web_client.DownloadProgressChanged, Sub() Application.DoEvents()

        For i = 0 To servers.Length - 1
            Console.WriteLine("Checking update server " + (i + 1).ToString)
            ' An unset entry throws outside the Try, so the WebException leaves this method
            ' instead of being caught below.
            If servers(i) = Nothing Then
                Throw New WebException()
            Else
                Try
                    line = web_client.DownloadString(servers(i))
                    While web_client.IsBusy
                        Application.DoEvents()
                    End While
                    ' Leading line feeds are stripped so the "!UPD" marker lands in element 0
                    ' after the split.
                    While (line.StartsWith(Chr(10)))
                        line = line.Substring(1, line.Length - 1)
                    End While
                    ' Carriage returns are dropped so CRLF and LF files split into the same lines.
                    line = line.Replace(Chr(13), "")
                    line_split = line.Split(Chr(10))
                    ' Expected layout: marker, version, download link, then message text.
                    If line_split(0) = "!UPD" Then
                        up = True
                    Else
                        ' A response without the marker stops checking and falls back to the last
                        ' accepted lines.
                        line_split = line_split_old
                        Exit For
                    End If
                    ' Invariant culture makes "0.6" parse with a dot on any locale; 0.6 > 0.5
                    ' flags an update.
                    If Convert.ToDouble(line_split(1), Globalization.CultureInfo.InvariantCulture) > currentversion Then
                        update_available = True
                    End If
                    If line_split_old.Length > 0 Then
                        ' The version fields are compared as text, and both arrays end up holding
                        ' the response whose version did not compare lower.
                        If line_split(1) < line_split_old(1) Then
                            line_split = line_split_old
                        Else
                            line_split_old = line_split
                        End If
                    Else
                        line_split_old = line_split
                    End If
                Catch ex As WebException
                    WriteLine("Error 404")
                    up = False
                End Try
            End If
            line = ""
        Next


        If update_available Then
            ' "&n" in the message marks line breaks.
            line_split(3) = line_split(3).Replace("&n", Chr(10))
            If MsgBox(line_split(3), MsgBoxStyle.YesNo, "CRTSaver") = MsgBoxResult.Yes Then
                Dim download_link As Uri = Nothing
                ' Only absolute http or https links are handed to the shell to open.
                If Uri.TryCreate(line_split(2), UriKind.Absolute, download_link) AndAlso
                   (download_link.Scheme = Uri.UriSchemeHttp OrElse download_link.Scheme = Uri.UriSchemeHttps) Then
                    Process.Start(download_link.AbsoluteUri)
                End If
            End If
        End If
    End Sub
End Class
