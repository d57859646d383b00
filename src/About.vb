''' <summary>
''' On load, Label1 gets the program name, chkup.currentversion and a credit line; the OK button
''' closes the form.
''' </summary>
Public Class About

    Private Sub About_Load(sender As Object, e As EventArgs) Handles Me.Load
        Label1.Text = "CRTSaver" & vbCrLf & "Version " & chkup.currentversion.ToString & vbCrLf & "by Sam Example"
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub

End Class
