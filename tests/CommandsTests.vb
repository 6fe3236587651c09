Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime
Imports ClassLibrary1.GetAttention
Imports Xunit

Public Class CommandsTests
    ''' <summary>
    ''' Combines private instance access, which reaches the private fields of Commands and the
    ''' protected OnTick method of the Windows Forms Timer.
    ''' </summary>
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' GetField returns Nothing for a field name that does not exist, so a renamed field makes the
    ''' test throw on GetValue instead of failing an assertion.
    ''' </summary>
    Private Shared Function Field(ByVal commands As Commands, ByVal name As String) As Object
        Return GetType(Commands).GetField(name, Hidden).GetValue(commands)
    End Function

    ' Runs HELPME as the host does: the method whose CommandMethod global name it is.
    Private Shared Function HelpMe(ByVal commands As Commands) As HelpForm
        ' Only public methods are scanned, and every one tagged HELPME is invoked; the result is
        ' whatever _form holds afterwards, not a return value of the command.
        For Each m As MethodInfo In GetType(Commands).GetMethods()
            For Each a As CommandMethodAttribute In m.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                If a.GlobalName = "HELPME" Then m.Invoke(commands, Nothing)
            Next
        Next
        Return CType(Field(commands, "_form"), HelpForm)
    End Function

    ' Raises the private timer's own Tick, as its 10-second interval would.
    Private Shared Sub Tick(ByVal commands As Commands)
        ' Calling OnTick raises Tick at once on the test thread, so no message loop or real
        ' waiting is needed.
        GetType(Timer).GetMethod("OnTick", Hidden).Invoke(Field(commands, "_timer"), {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub HelpMeShowsRedFrameAndMessageOverScreen()
        Dim form As HelpForm = HelpMe(New Commands())
        Assert.True(form.Visible)
        Assert.True(form.TopMost)
        Assert.False(form.ShowInTaskbar)
        Assert.Equal(FormBorderStyle.None, form.FormBorderStyle)
        Assert.Equal(Screen.PrimaryScreen.Bounds.Size, form.Size)
        ' With a 1080-pixel-high screen, pen is 216 and middle is 540, so the red sample is at x
        ' 54 and the plum sample is at y 162, both a quarter of the way into their bands.
        Dim pen As Integer = form.Height * 20 \ 100
        Dim middle As Integer = form.Height \ 2
        Using bmp As New Bitmap(form.Width, form.Height)
            form.DrawToBitmap(bmp, New Rectangle(0, 0, form.Width, form.Height))
            Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(pen \ 4, middle).ToArgb())
            Assert.Equal(Color.Plum.ToArgb(), bmp.GetPixel(form.Width \ 2, pen * 3 \ 4).ToArgb())
            ' This needs at least one red pixel on the middle row strictly between the two side
            ' bands, from x = pen up to width - pen - 1.
            Assert.Contains(Enumerable.Range(pen, form.Width - 2 * pen), Function(x) bmp.GetPixel(x, middle).ToArgb() = Color.Red.ToArgb())
        End Using
        form.Dispose()
    End Sub

    <Fact>
    Public Sub TicksBlinkThenTenthClosesAndHelpMeStartsAgain()
        Dim commands As New Commands()
        Dim form As HelpForm = HelpMe(commands)
        Dim timerDisposed As Boolean = False
        AddHandler CType(Field(commands, "_timer"), Timer).Disposed, Sub() timerDisposed = True
        ' Visibility alternates from shown: odd ticks hide the form and even ticks show it again.
        For n As Integer = 1 To 9
            Tick(commands)
            Assert.Equal(n Mod 2 = 0, form.Visible)
        Next
        ' The tenth tick both disposes the form and disposes the timer, which the Disposed handler
        ' records.
        Tick(commands)
        Assert.False(form.Visible)
        Assert.True(form.IsDisposed)
        Assert.True(timerDisposed)

        Dim again As HelpForm = HelpMe(commands)
        Assert.NotSame(form, again)
        Assert.True(again.Visible)
        ' Nine ticks would already close the form if the count carried over from the first window,
        ' so its survival shows a fresh count.
        For n As Integer = 1 To 9
            Tick(commands)
        Next
        Assert.False(again.IsDisposed)

        ' HELPME while the window is up frees it and its timer, and the new one counts from zero.
        Dim oldTimer As Timer = CType(Field(commands, "_timer"), Timer)
        Dim third As HelpForm = HelpMe(commands)
        Assert.True(again.IsDisposed)
        Assert.False(oldTimer.Enabled)
        For n As Integer = 1 To 9
            Tick(commands)
        Next
        Assert.False(third.IsDisposed)
    End Sub
End Class
