' Blanks one chosen monitor with a black full-screen window once its picture has stayed nearly
' unchanged for a set number of seconds. A WinForms timer alternately captures the monitor into
' pic1 and pic2 as BMP bytes. compareImages then counts the differing bytes against the threshold
' setting and either resets time_passed or calls goDark when the countdown is reached. goDark runs
' its own 10 ms timer that hides the black form again on mouse movement, a key press or a change
' of foreground window on that monitor. The UI handlers keep My.Settings, the active screen, the
' capture size and the trackbar in step.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices 'For StructLayout and DllImport

Public Class Form1

    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Integer

    Public Declare Function ClientToScreen Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpPoint As Point) As Boolean

    Public Declare Function GetForegroundWindow Lib "user32.dll" () As IntPtr

    Public Declare Function IsWindowVisible Lib "user32.dll" (hWnd As IntPtr) As Boolean


    ''' <summary>
    ''' Matches the Win32 RECT layout so GetClientRect can fill it; equality compares all four
    ''' edges, which fg_size_changed uses to spot a resize.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential)> Private Structure Rect
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer

        Public Function Height() As Integer
            Height = Bottom - Top
        End Function
        Public Function Width() As Integer
            Width = Right - Left
        End Function

        Public Shared Operator =(ByVal r1 As Rect, ByVal r2 As Rect) As Boolean
            If r1.Left = r2.Left And r1.Right = r2.Right And r1.Top = r2.Top And r1.Bottom = r2.Bottom = True Then
                Return True
            Else
                Return False
            End If
        End Operator

        Public Shared Operator <>(ByVal r1 As Rect, ByVal r2 As Rect) As Boolean
            If r1 = r2 Then
                Return False
            Else
                Return True
            End If
        End Operator

    End Structure


    <DllImport("user32.dll")> 'for rect
    Private Shared Function GetClientRect(ByVal hWnd As IntPtr, ByRef lpRect As Rect) As IntPtr
    End Function

    ''' <summary>
    ''' Borderless topmost form that covers active_screen to darken it; it is created once and
    ''' afterwards only shown or hidden.
    ''' </summary>
    Dim blackform As New Form
    Dim active_screen As Screen = Screen.AllScreens(0)
    ''' <summary>
    ''' Milliseconds counted since the screen last changed; Scrnshot_Timer adds its interval each
    ''' tick, and many handlers set it back to 0.
    ''' </summary>
    Dim time_passed As Integer = 0
    Dim scrWidth As Integer
    Dim scrHeight As Integer
    Dim fhwnd As IntPtr
    Dim frect As Rect
    Dim testform As New Form
    ''' <summary>
    ''' pic1 and pic2 hold the two latest captures; take_p1 picks which one the next tick
    ''' overwrites, so each comparison is between consecutive ticks.
    ''' </summary>
    Dim pic1() As Byte
    Dim pic2() As Byte
    Dim take_p1 As Boolean = True
    Dim old_mp As Point = MousePosition
    Dim show_percent As Boolean = True
    Dim threshtext As String
    Dim old_fg = fhwnd
    Dim old_frect As Rect
    ''' <summary>
    ''' Foreground window tracked while ignore_tbar is on; -1 means no window is tracked.
    ''' </summary>
    Dim last_fg As IntPtr = -1

    Private Sub goDark()
        If blackform.Visible = False Then
            ' The foreground handle is read before Show and restored below, so focus moves to the
            ' black form only when that window sits on the darkened screen.
            Dim oldFg = GetForegroundWindow()
            blackform.Show()
            blackform.BackColor = Color.Black
            blackform.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            blackform.TopMost = True
            blackform.ShowInTaskbar = False
            blackform.Icon = Me.Icon
            blackform.DesktopBounds = active_screen.Bounds
            blackform.Opacity = 1
            Dim old_mp1 As Point = MousePosition

            ' A fully transparent 60x60 icon becomes the cursor over the black form, hiding the
            ' pointer while the screen is dark.
            Dim transparent As New Bitmap(60, 60)
            Dim g As Graphics = Graphics.FromImage(transparent)
            g.FillRectangle(Brushes.Transparent, 0, 0, 60, 60)
            Dim transparentCurHandle As IntPtr = transparent.GetHicon()
            g.Dispose()
            transparent.Dispose()
            Dim transparentCur As New Cursor(transparentCurHandle)
            blackform.Cursor = transparentCur

            SetForegroundWindow(oldFg)
            If fg_onscreen() = True Then
                blackform.Activate()
                SetForegroundWindow(blackform.Handle) 'Activate() is flakey
                ' Recording the black form as the last foreground window lets fg_changed in the
                ' timer below notice when another window takes focus.
                old_fg = blackform.Handle
            End If

            ' Polls every 10 ms. Movement is measured from old_mp1, the position at the moment of
            ' darkening, so only real movement over the form wakes it. The second test wakes it
            ' when a different window on this screen becomes foreground.
            Dim event_timer As New Windows.Forms.Timer()
            event_timer.Interval = 10
            event_timer.Start()
            AddHandler event_timer.Tick,
                Sub()
                    If blackform.DesktopBounds.Contains(MousePosition) And MousePosition <> old_mp1 Then
                        blackform.Hide()
                        time_passed = 0
                        event_timer.Stop()
                    End If
                    If fg_onscreen() = True And fhwnd <> blackform.Handle And fg_changed() Then
                        blackform.Hide()
                        time_passed = 0
                        event_timer.Stop()
                    End If
                End Sub

            ' Any key hides the form and hands focus back to the window that was foreground before
            ' darkening.
            AddHandler blackform.KeyDown, Sub()
                                              blackform.Hide()
                                              event_timer.Stop()
                                              time_passed = 0
                                              SetForegroundWindow(oldFg)
                                          End Sub
        End If
    End Sub

    ''' <summary>
    ''' Captures of different lengths, as right after set_scr changed the size, are skipped.
    ''' Example: 12 of 1,000 bytes differing gives a ratio of 0.012, which is below a 0.05
    ''' threshold, so the countdown keeps running.
    ''' </summary>
    Private Sub compareImages()
        Dim diffcount As Integer = 0

        If pic1.Length = pic2.Length Then
            For i As Integer = 0 To pic1.Length - 1
                If Not pic1(i) = pic2(i) Then
                    diffcount += 1
                End If
            Next
            Dim ratio As Double = diffcount / pic1.Length
            If ratio > 0 Then Console.WriteLine(ratio.ToString())
            ' A threshold of 0 means any difference at all resets the countdown.
            If (ratio > My.Settings.threshold) Or (ratio > 0 And My.Settings.threshold = 0) Then
                time_passed = 0
            Else
                ' Darkens only on the tick where time_passed equals scr_int*1000 exactly; past
                ' that value, the tick handler exits early until time_passed is reset.
                If time_passed = My.Settings.scr_int * 1000 Then
                    goDark()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies scrWidth by scrHeight from the active screen's top-left corner, so with the
    ''' working-area size the left-out strip lies on the right or bottom edge. The BMP bytes, header
    ''' included, are what compareImages compares.
    ''' </summary>
    Private Function Take_Screenshot() As Byte()
        Dim bmp As New Bitmap(scrWidth, scrHeight)
        Dim g = Graphics.FromImage(bmp)
        Dim ms As New MemoryStream()
        g.CopyFromScreen(active_screen.Bounds.Location, New Point, New Size(scrWidth, scrHeight))
        bmp.Save(ms, ImageFormat.Bmp)
        g.Dispose()
        bmp.Dispose()

        ms.Close()
        Return ms.ToArray()
    End Function

    ''' <summary>
    ''' Setting ComboBox1's selection raises ComboBox1_SelectedIndexChanged, which sets
    ''' active_screen, the capture size and the trackbar range before Threshold_upd draws the label.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Console.WriteLine("CRTSaver by Sam Example")
        CheckBox1.Checked = My.Settings.use_scr
        CheckBox2.Checked = My.Settings.reset_on_mouse
        CheckBox3.Checked = My.Settings.ignore_tbar
        TbInterval.Text = My.Settings.scr_int


        For i As Integer = 0 To Screen.AllScreens.Length - 1
            ComboBox1.Items.Add((i + 1).ToString)
        Next

        If ComboBox1.Items.Contains(My.Settings.screen.ToString) Then
            ComboBox1.SelectedItem = My.Settings.screen.ToString
        Else
            ComboBox1.SelectedIndex = 0
        End If
        Threshold_upd()

        Dim tip As New ToolTip
        tip.SetToolTip(Label5, "This is the threshold of how much the screen must have changed to" & vbCrLf &
                       "darken. If the screen changes more than this, the timer will reset." &
                       vbCrLf & vbCrLf & "Left click to toggle %/pixels." &
                       vbCrLf & "Right click to reset to default")


        If My.Settings.up = True Then
            chkup.checkforupdates()
        End If


    End Sub

    Private Sub form1_click() Handles Me.Click, Panel1.Click, PictureBox1.Click
        Panel1.Focus()
    End Sub

    ''' <summary>
    ''' Val turns an empty interval box into 0 instead of throwing.
    ''' </summary>
    Private Sub Form1_Closing(sender As Object, e As EventArgs) Handles Me.FormClosing
        My.Settings.scr_int = Val(TbInterval.Text)
        My.Settings.use_scr = CheckBox1.Checked
        My.Settings.reset_on_mouse = CheckBox2.Checked
        My.Settings.screen = Convert.ToInt32(ComboBox1.SelectedItem)
    End Sub

    ''' <summary>
    ''' Int throws on text it cannot convert, such as an empty box, and the interval then falls back
    ''' to 0; every edit restarts the countdown.
    ''' </summary>
    Private Sub TbInterval_TextChanged(sender As Object, e As EventArgs) Handles TbInterval.TextChanged
        Try
            My.Settings.scr_int = Int(TbInterval.Text)
        Catch
            My.Settings.scr_int = 0
        End Try
        time_passed = 0
    End Sub

    ''' <summary>
    ''' Swallows typed keys that are neither digits nor control keys such as Backspace.
    ''' </summary>
    Private Sub TbInterval_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TbInterval.KeyPress
        If Not Char.IsDigit(e.KeyChar) And Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub Scrnshot_Timer_Tick(sender As Object, e As EventArgs) Handles Scrnshot_Timer.Tick
        ' Nothing runs while the screen is dark or once the countdown has passed its limit.
        If time_passed > My.Settings.scr_int * 1000 Or blackform.Visible = True Then
            Exit Sub
        End If
        ' Whole seconds left, truncated: scr_int 5 and time_passed 1200 give Int(3.8) = 3.
        Label4.Text = Int(My.Settings.scr_int - time_passed / 1000).ToString
        ' If the foreground window on this screen has a client area at least as tall as the
        ' working area, capture switches to the full bounds; otherwise only the working-area size
        ' is used.
        If My.Settings.ignore_tbar = True Then
            If fg_onscreen() = True Then
                last_fg = fhwnd
            End If
            ' Or evaluates both calls, so fg_size_changed always refreshes old_frect for the
            ' window fg_changed just read.
            If (fg_changed() = True Or fg_size_changed() = True) And fg_onscreen() = True Then
                If fg_larger() = True Then
                    set_scr(True)
                Else
                    set_scr()
                End If
            End If
            ' When the tracked window is no longer visible, capture falls back to the working area
            ' and tracking stops.
            If window_vis() = False And last_fg <> -1 Then
                set_scr()
                last_fg = -1
            End If
        End If
        If take_p1 Then
            pic1 = Nothing
            pic1 = Take_Screenshot()
        Else
            pic2 = Nothing
            pic2 = Take_Screenshot()
        End If
        time_passed += Scrnshot_Timer.Interval
        ' Both captures exist only from the second tick on.
        If Not IsNothing(pic1) And Not IsNothing(pic2) And time_passed > 0 Then compareImages()
        take_p1 = Not take_p1
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        time_passed = 0
        Label4.Text = ""
        Scrnshot_Timer.Enabled = CheckBox1.Checked
        My.Settings.use_scr = CheckBox1.Checked
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        About.Show()
        About.Icon = Me.Icon
    End Sub

    Private Sub CheckBox2_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox2.CheckedChanged
        Mouse_Timer.Enabled = CheckBox2.Checked
    End Sub

    ''' <summary>
    ''' Mouse movement inside the active screen's bounds, which blackform.DesktopBounds mirrors,
    ''' restarts the countdown.
    ''' </summary>
    Private Sub Mouse_Timer_Tick(sender As Object, e As EventArgs) Handles Mouse_Timer.Tick
        If My.Settings.use_scr = True Then
            If blackform.DesktopBounds.Contains(MousePosition) AndAlso old_mp <> MousePosition Then
                time_passed = 0
            End If
            old_mp = MousePosition
        End If
    End Sub

    ''' <summary>
    ''' The trackbar range becomes the capture pixel count: 1920x1080 gives 2,073,600, and a 0.05
    ''' threshold puts the thumb at 103,680.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        time_passed = 0
        blackform.Visible = False
        active_screen = Screen.AllScreens(ComboBox1.SelectedIndex)
        blackform.DesktopBounds = active_screen.Bounds
        set_scr()
        TrackBar1.Maximum = scrWidth * scrHeight
        TrackBar1.Value = My.Settings.threshold * TrackBar1.Maximum
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Hide()
        NotifyIcon1.Visible = True
        NotifyIcon1.Icon = Me.Icon

    End Sub

    Private Sub NotifyIcon1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotifyIcon1.Click
        NotifyIcon1.Visible = False
        Me.Show()
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Right click restores 0.05. Setting the trackbar also raises TrackBar1_ValueChanged, which
    ''' recomputes the threshold from the thumb position.
    ''' </summary>
    Private Sub Label5_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Label5.MouseDown
        If e.Button = MouseButtons.Left Then
            show_percent = Not show_percent
            Threshold_upd()
        ElseIf e.Button = MouseButtons.Right Then
            My.Settings.threshold = 0.05
            TrackBar1.Value = My.Settings.threshold * TrackBar1.Maximum
            Threshold_upd()

        End If


    End Sub

    ''' <summary>
    ''' Percent text is cut to five characters, so 0.123456 shows as 12.34; pixel text is the
    ''' threshold times the trackbar maximum.
    ''' </summary>
    Private Sub Threshold_upd()
        If show_percent Then
            threshtext = (My.Settings.threshold * 100).ToString
            If threshtext.Length > 5 Then threshtext = threshtext.Substring(0, 5)
            Label5.Text = "Threshold (" & threshtext & "%)"
        Else
            Label5.Text = "Threshold (" & (My.Settings.threshold * TrackBar1.Maximum).ToString & "px)"
        End If
    End Sub

    ''' <summary>
    ''' Stored as a fraction of the range: 103,680 of 2,073,600 gives 0.05.
    ''' </summary>
    Private Sub TrackBar1_ValueChanged(sender As Object, e As EventArgs) Handles TrackBar1.ValueChanged
        My.Settings.threshold = TrackBar1.Value / TrackBar1.Maximum
        Threshold_upd()

    End Sub

    ''' <summary>
    ''' Both branches restart the countdown.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If blackform.Visible = False Then
            goDark()
            time_passed = 0
            Label4.Text = ""
        Else
            blackform.Hide()
            time_passed = 0
        End If
    End Sub

    Private Sub CheckBox3_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox3.CheckedChanged
        My.Settings.ignore_tbar = CheckBox3.Checked
        set_scr()
    End Sub

    Private Sub set_scr()
        If My.Settings.ignore_tbar = False Then
            scrWidth = active_screen.Bounds.Width
            scrHeight = active_screen.Bounds.Height
        Else
            scrWidth = active_screen.WorkingArea.Width
            scrHeight = active_screen.WorkingArea.Height
        End If
        Console.WriteLine(scrWidth.ToString + " " + scrHeight.ToString)
    End Sub

    ''' <summary>
    ''' True forces the full screen size regardless of ignore_tbar.
    ''' </summary>
    Private Sub set_scr(ByVal override As Boolean)
        If override = False Then
            set_scr()
        Else
            scrWidth = active_screen.Bounds.Width
            scrHeight = active_screen.Bounds.Height
            Console.WriteLine(scrWidth.ToString + " " + scrHeight.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Maps the foreground window's client origin to screen coordinates and tests it against the
    ''' active screen; as a side effect it stores the handle in fhwnd.
    ''' </summary>
    Private Function fg_onscreen() As Boolean
        fhwnd = GetForegroundWindow()
        Dim pos As Point
        ClientToScreen(fhwnd, pos)
        If active_screen.Bounds.Contains(pos) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Only heights are compared; width is ignored.
    ''' </summary>
    Private Function fg_larger() As Boolean
        fhwnd = GetForegroundWindow()
        Dim clientRect As Rect
        GetClientRect(fhwnd, clientRect)
        If clientRect.Height >= active_screen.WorkingArea.Height Then
            fg_larger = True
        Else
            fg_larger = False
        End If
    End Function

    ''' <summary>
    ''' Returns true once per change, since it stores the new handle in old_fg.
    ''' </summary>
    Private Function fg_changed() As Boolean
        fhwnd = GetForegroundWindow()
        If fhwnd <> old_fg Then
            old_fg = fhwnd
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads fhwnd as last set by another call, so it must run after fg_changed or fg_onscreen.
    ''' </summary>
    Private Function fg_size_changed() As Boolean
        GetClientRect(fhwnd, frect)
        If frect <> old_frect Then
            old_frect = frect
            Return True
        Else
            Return False
        End If
    End Function

    Private Function window_vis() As Boolean
        Return IsWindowVisible(last_fg)
    End Function

End Class
