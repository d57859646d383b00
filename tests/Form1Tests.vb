Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports ScreenSave

' Tests of Form1, opened as the program opens it.
Public Class Form1Tests
    Implements IDisposable

    ' Closes what a test left open, so no timer of it runs into the next test.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' ToList copies the collection first, because disposing a form removes it from
        ' Application.OpenForms while the loop is still walking it.
        For Each open As Form In Application.OpenForms.Cast(Of Form)().ToList()
            open.Dispose()
        Next
    End Sub

    ''' <summary>
    ''' Runs the real executable under mono, then builds Form1 directly to check that chosen
    ''' settings reach its controls.
    ''' </summary>
    <Fact>
    Sub Start_PrintsNameAndFillsControlsFromSettings()
        ' The program as its users start it: compiler-made Main, My.Application, Form1.
        Dim info As New ProcessStartInfo("mono", "ScreenSave.exe") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False, .RedirectStandardOutput = True}
        Using program As Process = Process.Start(info)
            ' ReadLine blocks until the program prints its first line, so the name check does not
            ' depend on timing.
            Dim first As String = program.StandardOutput.ReadLine()
            ' WaitForExit returns False when the process is still alive after 1500 ms, so running
            ' is True only if the program started and stayed up.
            Dim running As Boolean = Not program.WaitForExit(1500)
            ' The process is killed so it does not outlive the test.
            If running Then program.Kill()
            Assert.Equal("CRTSaver by Sam Example", first)
            Assert.True(running)
        End Using

        ' Reset returns every setting to its default before the three under test are set; up =
        ' False keeps the update check from running.
        ScreenSave.My.Settings.Reset()
        ScreenSave.My.Settings.up = False
        ScreenSave.My.Settings.scr_int = 15
        ScreenSave.My.Settings.reset_on_mouse = True
        Dim form As New Form1()
        form.Show()
        Assert.Equal("15", form.TbInterval.Text)
        Assert.True(form.CheckBox2.Checked)
        Assert.False(form.CheckBox1.Checked)
        ' There is one entry per screen, and the first screen is chosen by default as "1".
        Assert.Equal(Screen.AllScreens.Length, form.ComboBox1.Items.Count)
        Assert.Equal("1", form.ComboBox1.SelectedItem)
        ' The label reads 5% because the default threshold is 0.05.
        Assert.Equal("Threshold (5%)", form.Label5.Text)
        form.Close()
    End Sub

    <Fact>
    Sub Watch_ChangeAboveThresholdResetsCountdown_SmallChangeKeepsIt()
        ' StartForm1 resets settings, so the interval is the default 60 seconds that the label
        ' check below relies on.
        Dim form As Form1 = StartForm1()
        form.CheckBox1.Checked = True
        Pump(2100)
        ' The Time Left label changes on every tick, far under 5% of the screen.
        Dim before As Integer = Field(form, "time_passed")
        Assert.True(before >= 1500, "countdown ran " & before)
        Assert.Equal(CStr(60 - before \ 1000), form.Label4.Text)

        ' A borderless white topmost form over the whole first screen changes far more than 5% of
        ' the captured pixels between two ticks.
        Dim flash As New Form With {.BackColor = Color.White, .FormBorderStyle = FormBorderStyle.None,
            .StartPosition = FormStartPosition.Manual, .Bounds = Screen.AllScreens(0).Bounds, .TopMost = True}
        flash.Show()
        Pump(1100)
        ' Within 1100 ms at least one tick must see the change and restart the count, so the count
        ' can be at most about one second.
        Assert.True(Field(form, "time_passed") <= 1000, "countdown not reset")
        flash.Close()
        form.Close()
    End Sub

    <Fact>
    Sub Watch_IdleScreenGoesBlackAfterInterval()
        Dim form As Form1 = StartForm1()
        Dim black As Form = Field(form, "blackform")
        ' Setting Text raises TextChanged at once, so the interval is 1 second before watching
        ' starts.
        form.TbInterval.Text = "1"
        form.CheckBox1.Checked = True
        Pump(3000, Function() black.Visible)
        Assert.True(black.Visible)
        ' Pointer movement restores the screen and, with Reset on Mouse Movement off, starts the
        ' countdown again.
        MovePointer()
        ' Pump returns as soon as the black form hides, so 500 ms is only an upper bound.
        Pump(500, Function() Not black.Visible)
        Assert.False(black.Visible)
        Pump(3000, Function() black.Visible)
        Assert.True(black.Visible)
        ' A key press hides the black form so it does not cover the screen during the next test.
        Raise(black, "OnKeyDown", New KeyEventArgs(Keys.A))
        form.Close()
    End Sub

    <Fact>
    Sub Darken_BlackensChosenScreen_KeyPressRestores()
        Dim form As Form1 = StartForm1()
        Dim black As Form = Field(form, "blackform")
        ' Button3 darkens the chosen screen at once, without waiting for the countdown.
        form.Button3.PerformClick()
        Pump(300)
        Assert.True(black.Visible)
        Assert.True(black.TopMost)
        Assert.Equal(Color.Black, black.BackColor)
        ' The bounds match the first screen because the default choice is "1".
        Assert.Equal(Screen.AllScreens(0).Bounds, black.DesktopBounds)
        Raise(black, "OnKeyDown", New KeyEventArgs(Keys.A))
        ' There is no Pump before this check, so the key handler must hide the form synchronously.
        Assert.False(black.Visible)
        form.Close()
    End Sub

    <Fact>
    Sub Darken_PointerMovementOrAnotherWindowInFrontRestores()
        Dim form As Form1 = StartForm1()
        Dim black As Form = Field(form, "blackform")
        form.Button3.PerformClick()
        Pump(300)
        MovePointer()
        Pump(500, Function() Not black.Visible)
        Assert.False(black.Visible)

        form.Button3.PerformClick()
        Pump(300)
        Assert.True(black.Visible)
        Dim other As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(10, 10)}
        other.Show()
        ' SetForegroundWindow is reached through Form1, and bringing another window to the front
        ' must also restore the screen.
        Form1.SetForegroundWindow(other.Handle)
        Pump(500, Function() Not black.Visible)
        Assert.False(black.Visible)
        other.Close()
        form.Close()
    End Sub

    <Fact>
    Sub Interval_TakesDigitsOnly_AndRestartsCountdown()
        Dim form As Form1 = StartForm1()
        ' Only "a" is rejected; the digit and backspace (char 8) pass, so e.Handled is True for
        ' "a" alone.
        For Each typed As Char In {"a"c, "7"c, ChrW(8)}
            Dim e As New KeyPressEventArgs(typed)
            Raise(form.TbInterval, "OnKeyPress", e)
            Assert.Equal(typed = "a"c, e.Handled)
        Next
        form.CheckBox1.Checked = True
        Pump(1100)
        ' TextChanged runs synchronously: it stores the value in scr_int and sets time_passed to
        ' zero, so no Pump is needed.
        form.TbInterval.Text = "42"
        Assert.Equal(42, ScreenSave.My.Settings.scr_int)
        Assert.Equal(0, Field(form, "time_passed"))
        ' An empty box is stored as 0 instead of raising an error.
        form.TbInterval.Text = ""
        Assert.Equal(0, ScreenSave.My.Settings.scr_int)
    End Sub

    <Fact>
    Sub ScreenChoice_SetsCaptureSizeAndSliderRange()
        Dim form As Form1 = StartForm1()
        Dim last As Screen = Screen.AllScreens(Screen.AllScreens.Length - 1)
        ' Items are screen numbers as strings, so the screen count picks the last screen; with one
        ' screen that is screen 0 again.
        form.ComboBox1.SelectedItem = Screen.AllScreens.Length.ToString()
        Assert.Equal(last.Bounds.Width, Field(form, "scrWidth"))
        ' The slider counts pixels: a 1920×1080 screen gives Maximum 2073600 and a default value
        ' of CInt(0.05 × 2073600) = 103680.
        Assert.Equal(last.Bounds.Width * last.Bounds.Height, form.TrackBar1.Maximum)
        Assert.Equal(CInt(0.05 * form.TrackBar1.Maximum), form.TrackBar1.Value)
        form.Button3.PerformClick()
        Dim black As Form = Field(form, "blackform")
        Assert.Equal(last.Bounds, black.DesktopBounds)
        ' The key press restores the screen after the bounds check.
        Raise(black, "OnKeyDown", New KeyEventArgs(Keys.A))
        form.Close()
    End Sub

    <Fact>
    Sub Threshold_SliderSetsShare_LabelTogglesAndResets()
        Dim form As Form1 = StartForm1()
        ' Maximum \ 10 gives a threshold share of 0.1, checked to three decimals.
        form.TrackBar1.Value = form.TrackBar1.Maximum \ 10
        Assert.Equal(0.1, ScreenSave.My.Settings.threshold, 3)
        Assert.Equal("Threshold (10%)", form.Label5.Text)
        ' A left press switches the label to pixels, threshold × Maximum; for 1920×1080 that is
        ' 0.1 × 2073600, shown as "Threshold (207360px)".
        Raise(form.Label5, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.Equal("Threshold (" & (ScreenSave.My.Settings.threshold * form.TrackBar1.Maximum).ToString & "px)", form.Label5.Text)
        ' A right press followed by a left press ends with the threshold back at 0.05 and the
        ' label in percent again.
        Raise(form.Label5, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 0, 0, 0))
        Raise(form.Label5, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        Assert.Equal(0.05, ScreenSave.My.Settings.threshold, 3)
        Assert.Equal("Threshold (5%)", form.Label5.Text)
        form.Close()
    End Sub

    <Fact>
    Sub ExcludeTaskbar_CapturesWorkingArea_FullScreenWhileATallWindowIsInFront()
        ' A taskbar 40 pixels high, in the screen's working area as the window system gives it.
        Dim first As Screen = Screen.AllScreens(0)
        ' The private workarea field of Screen is what WorkingArea returns, so overwriting it
        ' simulates a taskbar; the Finally block restores it for later tests.
        Dim workarea As FieldInfo = GetType(Screen).GetField("workarea", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim saved As Rectangle = workarea.GetValue(first)
        workarea.SetValue(first, New Rectangle(0, 0, first.Bounds.Width, first.Bounds.Height - 40))
        Try
            Dim form As Form1 = StartForm1()
            form.CheckBox3.Checked = True
            ' With Exclude Taskbar checked, the capture height is the working-area height, for
            ' example 1080 - 40 = 1040.
            Assert.Equal(first.Bounds.Height - 40, Field(form, "scrHeight"))
            form.CheckBox1.Checked = True
            ' This window fills the working-area height from the top-left; while it is in front,
            ' capture switches back to the full screen height.
            Dim tall As New Form With {.FormBorderStyle = FormBorderStyle.None, .StartPosition = FormStartPosition.Manual,
                .Location = New Point(0, 0), .ClientSize = New Size(300, first.Bounds.Height - 40)}
            tall.Show()
            Form1.SetForegroundWindow(tall.Handle)
            ' The switch happens on a timer tick, so Pump waits up to 1100 ms for scrHeight to
            ' reach the full height.
            Pump(1100, Function() Field(form, "scrHeight") = first.Bounds.Height)
            Assert.Equal(first.Bounds.Height, Field(form, "scrHeight"))
            tall.Hide()
            ' Once the tall window is hidden, the next tick must return to the working-area
            ' height.
            Pump(1100, Function() Field(form, "scrHeight") < first.Bounds.Height)
            Assert.Equal(first.Bounds.Height - 40, Field(form, "scrHeight"))
            form.Close()
        Finally
            workarea.SetValue(first, saved)
        End Try
    End Sub

    <Fact>
    Sub ResetOnMouseMovement_RestartsCountdown()
        Dim form As Form1 = StartForm1()
        form.CheckBox1.Checked = True
        ' CheckBox2 turns on Reset on Mouse Movement, so pointer movement restarts the countdown.
        form.CheckBox2.Checked = True
        Pump(1600)
        Assert.True(Field(form, "time_passed") >= 1000)
        MovePointer()
        Pump(300)
        ' Within 300 ms of the move, the count must have dropped back near zero.
        Assert.True(Field(form, "time_passed") <= 500, "countdown not reset")
        form.Close()
    End Sub

    <Fact>
    Sub MinimizeToTray_IconClickBringsWindowBack()
        Dim form As Form1 = StartForm1()
        ' Button1 hides the window and shows the tray icon in its place.
        form.Button1.PerformClick()
        Assert.False(form.Visible)
        Assert.True(form.NotifyIcon1.Visible)
        ' Mono raises the icon's Click with a plain EventArgs.
        Raise(form.NotifyIcon1, "OnClick", EventArgs.Empty)
        Assert.True(form.Visible)
        Assert.False(form.NotifyIcon1.Visible)
        form.Close()
    End Sub

    <Fact>
    Sub About_OpensWithProgramIcon_OkCloses()
        Dim form As Form1 = StartForm1()
        form.Button2.PerformClick()
        ' Single also asserts that exactly one About window is open.
        Dim about As About = Application.OpenForms.OfType(Of About)().Single()
        Assert.True(about.Visible)
        ' Assert.Same requires the About form to hold the very same Icon object as Form1.
        Assert.Same(form.Icon, about.Icon)
        ' The version text comes from chkup.currentversion through About_Load.
        Assert.Contains("Version 0.5", about.Label1.Text)
        about.OK_Button.PerformClick()
        ' Close disposes a form that was opened with Show, so IsDisposed holds right after the
        ' click.
        Assert.True(about.IsDisposed)
        form.Close()
    End Sub

    <Fact>
    Sub SettingsKept_AfterCloseAndExit_NextStartShowsThem()
        Dim form As Form1 = StartForm1()
        form.TbInterval.Text = "42"
        form.CheckBox1.Checked = True
        form.CheckBox2.Checked = True
        form.CheckBox3.Checked = True
        form.ComboBox1.SelectedItem = Screen.AllScreens.Length.ToString()
        ' Maximum \ 4 stores a threshold of 0.25, which is checked after the restart.
        form.TrackBar1.Value = form.TrackBar1.Maximum \ 4
        form.Close()
        ' The program's exit: My.Application's Shutdown event saves My.Settings.
        Dim app As Object = ScreenSave.My.MyProject.Application
        ' OnShutdown is protected, so it is invoked by reflection as the runtime does at exit;
        ' Reload then reads back only what was saved.
        app.GetType().GetMethod("OnShutdown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app, Nothing)
        ScreenSave.My.Settings.Reload()

        Dim again As New Form1()
        again.Show()
        Assert.Equal("42", again.TbInterval.Text)
        Assert.True(again.CheckBox1.Checked AndAlso again.CheckBox2.Checked AndAlso again.CheckBox3.Checked)
        Assert.Equal(Screen.AllScreens.Length.ToString(), again.ComboBox1.SelectedItem)
        Assert.Equal(0.25, ScreenSave.My.Settings.threshold, 3)
        again.CheckBox1.Checked = False
        ' An emptied interval box still lets the window close and store the rest.
        again.TbInterval.Text = ""
        again.CheckBox2.Checked = False
        again.Close()
        ' The check passes only if unchecking CheckBox2 reached the stored settings, even with the
        ' interval box emptied first.
        Assert.False(ScreenSave.My.Settings.reset_on_mouse)
    End Sub

End Class
