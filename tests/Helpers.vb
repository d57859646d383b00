Imports System.Reflection
Imports System.Threading
Imports ScreenSave

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Opens Form1 as the program does and reads the state that its controls do not show.
Module Helpers

    ' Settings as on a first start, with the update check off (it has tests of its own).
    Function StartForm1() As Form1
        ScreenSave.My.Settings.Reset()
        ScreenSave.My.Settings.up = False
        Dim form As New Form1()
        form.Show()
        Pump(100)
        Return form
    End Function

    ' Runs the message loop, so timers tick and events arrive, until the time is up or done() holds.
    Sub Pump(milliseconds As Integer, Optional done As Func(Of Boolean) = Nothing)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        While Now < until AndAlso (done Is Nothing OrElse Not done())
            Application.DoEvents()
            Thread.Sleep(10)
        End While
    End Sub

    ' Moves the pointer to another spot near the top-left of the first screen, never where it is.
    Sub MovePointer()
        Cursor.Position = Screen.AllScreens(0).Bounds.Location + New Size(100 + (Cursor.Position.X + 1) Mod 50, 100)
    End Sub

    Function Field(form As Object, name As String) As Object
        Return form.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    ' Raises a protected On... method, as the window system does for a key, click or mouse press.
    Sub Raise(target As Object, method As String, e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
    End Sub

End Module
