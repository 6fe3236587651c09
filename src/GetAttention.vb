' Shows a full-screen warning and blinks it when the AutoCAD command HELPME runs. HelpForm is a
' borderless, topmost window the size of the primary screen, with a see-through background. Its
' Paint handler draws a thick red frame and a centered red message, both scaled to the form
' height. Commands keeps the shown form, its timer and a tick count between calls; every ten
' seconds the timer toggles the form, and the tenth tick disposes both.
Imports System.Threading
Imports System.Drawing.Text
Imports System.Drawing
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' 使用Graphics对象在Form窗体上输出文字“救命help”
''' </summary>
Public Class HelpForm
    Inherits Form
    ''' <summary>
    ''' Pen width as a percentage of form height; a 1080-pixel-high screen gives a 216-pixel frame.
    ''' </summary>
    Private Const borderPercent As Integer = 20
    Private Const msg As String = "救命！help！"

    Public Sub New()
        ' 窗体置顶，不在任务栏显示
        Me.TopMost = True
        Me.ShowInTaskbar = False
        ' 窗体无边框
        Me.FormBorderStyle = FormBorderStyle.None
        ' 背景设为透明：开始设计背景的颜色，然后在设置透明色的时候用该颜色就行了
        Me.BackColor = Color.Plum
        ' Pixels painted in Plum become see-through, so only the red drawing shows.
        Me.TransparencyKey = Color.Plum
        ' 窗体宽度，高度设为主屏幕大小
        Me.Width = Screen.PrimaryScreen.Bounds.Width
        Me.Height = Screen.PrimaryScreen.Bounds.Height

        ' 绑定事件
        AddHandler Me.Paint, AddressOf HelpForm_Paint
    End Sub

    Private Sub HelpForm_Paint(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' 设置画笔宽度
        Dim penwidth As Integer = Me.Height * borderPercent \ 100
        ' 定义方框大小
        Dim rect As New Rectangle(0, 0, Me.Width, Me.Height)
        ' 根据指定的画笔以及方框大小，绘画一个空的方框
        Dim framePen As New Pen(Brushes.Red, penwidth)
        ' The pen is centered on the form's edge, so about half its width falls outside the
        ' window.
        e.Graphics.DrawRectangle(framePen, rect)
        framePen.Dispose()
        ' 设置字体为黑体
        Dim fnt As New Font("黑体", penwidth)
        ' 定义输出文字的方框大小
        Dim size As SizeF = e.Graphics.MeasureString(msg, fnt)
        Dim strWidth As Integer = CType(Math.Truncate(size.Width), Integer)
        Dim strHeight As Integer = CType(Math.Truncate(size.Height), Integer)
        ' Centering uses the measured width, then the box is widened by a fifth to the right;
        ' 1000-wide text on a 1920 screen starts at x=460 and is 1200 wide.
        Dim strRect As New Rectangle((Me.Width - strWidth) \ 2, (Me.Height - strHeight) \ 2, CType(Math.Truncate(strWidth * 1.2), Integer), strHeight)
        ' 在rect方框中格式化输出信息
        e.Graphics.DrawString(msg, fnt, Brushes.Red, strRect)
        fnt.Dispose()
    End Sub

End Class

''' <summary>
''' 定义命令
''' </summary>
Public Class Commands
    ' 显示的窗体以及用于使窗体闪烁的计时器
    Private _form As HelpForm = Nothing
    Private _timer As System.Windows.Forms.Timer = Nothing

    ''' <summary>
    ''' 定义执行命令
    ''' </summary>
    <CommandMethod("HELPME")> _
    Public Sub RequestHelp()
        ' A HELPME while the window is still up frees the old window and timer and counts from zero again.
        If _form IsNot Nothing Then
            _form.Dispose()
            _timer.Stop()
            _timer.Dispose()
            Interlocked.Exchange(_times, 0)
        End If
        _form = New HelpForm()
        _form.Show()

        '时间间隔设为10秒。时间到了计时器会触发 Tick 事件
        ' 一秒等于1000毫秒
        _timer = New System.Windows.Forms.Timer()
        ' Ten seconds per tick, so with the ten-tick limit the warning lasts about 100 seconds.
        _timer.Interval = 10000
        _timer.Enabled = True
        AddHandler _timer.Tick, AddressOf Timer_Tick
    End Sub

    ' 该方法作为一个事件响应函数，由计时器在一定时间后调用。
    Private _times As Integer = 0
    Private Sub Timer_Tick(ByVal sender As Object, _
                              ByVal e As EventArgs)

        ' The form starts shown, so odd ticks 1 to 9 hide it and even ticks show it again; tick 10
        ' tears everything down.
        If Interlocked.Increment(_times) >= 10 Then
            ' 如果_times获得的值大于等于10，停止计时器，回收窗体资源
            _form.Hide()
            _form.Dispose()
            ' Clearing the fields lets the next HELPME skip its disposal branch.
            _form = Nothing
            _timer.Stop()
            _timer.Dispose()
            _timer = Nothing
            Interlocked.Exchange(_times, 0)
        Else
            ' 否则，闪烁之。
            ' 窗体可见时隐藏，否则实现可见
            If _form.Visible Then
                _form.Hide()
            Else
                _form.Show()
            End If
        End If

    End Sub

End Class
