''' <summary>
''' Shows a wheel image that spins to a random angle and pays out coins for where it stops.
''' InitSpinWheel resets and shows it, the button click picks a target angle and starts the timer,
''' and each tick eases the angle toward the target and repaints. When the wheel stops, the payout
''' is added and the control hides. Mouse input is passed on to the drawn button.
''' </summary>
Public Class DailySpin : Inherits Control

    Private sw As Image
    Private a As Double = 0
    Private WithEvents t As New Windows.Forms.Timer With {.Interval = 1}
    Private mp As New PointF(Width / 2, Height / 2)
    ''' <summary>
    ''' Width and Height are still their defaults here, so OnSizeChanged recomputes mp and ip once
    ''' the control gets a real size.
    ''' </summary>
    Private ip As New PointF(Width / 2 - GameSettings.SpinWheelSize / 2, Height / 2 - GameSettings.SpinWheelSize / 2)
    Private tp As New Drawing2D.GraphicsPath
    Private WithEvents sbutton As New ButtonCode With {.Parent = Me, .Size = New Size(150, 50), .Location = New Point(0, 0), .Text = Translate.tr("Spin!")}

    Private wa As Double

    Protected Overrides Sub OnCreateControl()
        DoubleBuffered = True
        SetStyle(ControlStyles.ResizeRedraw, True)
        MyBase.OnCreateControl()
    End Sub

    Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
        e.Graphics.Clear(GameSettings.SurfaceColor)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        sbutton.Paint(e.Graphics)

        ' The pointer and button are painted before the rotation is applied, so only the wheel
        ' image turns, by a degrees about the centre mp.
        e.Graphics.FillPath(Brushes.White, tp)

        Dim sp As Drawing2D.Matrix = e.Graphics.Transform
        sp.RotateAt(-a, mp)
        e.Graphics.Transform = sp

        If sw IsNot Nothing Then
            e.Graphics.DrawImage(sw, ip)
        End If
    End Sub

    Protected Overrides Sub OnSizeChanged(e As System.EventArgs)
        tp.Reset()
        tp.StartFigure()
        ' The pointer is a triangle whose tip sits 10 px right of the wheel edge at mid-height,
        ' with a 20 px tall base 30 px out, so it points left at the rim.
        tp.AddLine(New PointF(Width / 2 + GameSettings.SpinWheelSize / 2 + 10, Height / 2), New PointF(Width / 2 + GameSettings.SpinWheelSize / 2 + 30, Height / 2 - 10))
        tp.AddLine(New PointF(Width / 2 + GameSettings.SpinWheelSize / 2 + 30, Height / 2 - 10), New PointF(Width / 2 + GameSettings.SpinWheelSize / 2 + 30, Height / 2 + 10))
        tp.CloseFigure()

        mp = New PointF(Width / 2, Height / 2)
        ip = New PointF(Width / 2 - GameSettings.SpinWheelSize / 2, Height / 2 - GameSettings.SpinWheelSize / 2)
        sbutton.Location = New Point(Width / 2 - 75, Height / 2 + GameSettings.SpinWheelSize / 2 + 25)

        MyBase.OnSizeChanged(e)
    End Sub


    Public Sub InitSpinWheel()
        a = 0
        sw = GameSettings.DrawSpinWheel(GameSettings.SpinWheelSize)
        sbutton.Enabled = True
        Visible = True
        BringToFront()
    End Sub

    Private Sub sbutton_click() Handles sbutton.Click
        sbutton.Enabled = False

        Dim r As New Random(My.Computer.Clock.LocalTime.Millisecond)
        ' NextDouble is in [0, 1), so the target angle wa is in [360, 1080) degrees, giving at
        ' least one full turn from the starting angle 0.
        wa = r.NextDouble * 360 * 2 + 360

        t.Start()
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        sbutton.CheckMouseMove(e)
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        sbutton.CheckMouseLeave()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        sbutton.CheckMouseDown(e)
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As System.Windows.Forms.MouseEventArgs)
        sbutton.CheckMouseUp(e)
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseClick(e As System.Windows.Forms.MouseEventArgs)
        sbutton.CheckMouseClick(e)
        MyBase.OnMouseClick(e)
    End Sub

    Private Sub t_tick() Handles t.Tick

        ' Each tick closes 1% of the remaining gap, slowing the wheel down. With wa = 1000, a
        ' becomes 10, then 19.9, and so on. The snap below ends the spin once the gap drops under
        ' 0.15 degrees, after roughly 880 ticks.
        a += (wa - a) / 100
        If Math.Abs(a - wa) < 0.15 Then
            a = wa
            t.Stop()

            ' The payout is looked up from the exact target angle, because a was just snapped to
            ' wa.
            Game.AddCoins(GameSettings.GetSpinWheelValue(a))
            Visible = False
        End If

        Invalidate()
    End Sub
End Class
