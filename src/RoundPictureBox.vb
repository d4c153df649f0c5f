''' <summary>
''' LoadScreen is a black, double-buffered control that keeps a RoundPictureBox centred in itself
''' and stops any playing audio when clicked. RoundPictureBox paints over its own corners to show a
''' round picture.
''' </summary>
Public Class LoadScreen : Inherits Control

    Private ci As New RoundPictureBox

    Protected Overrides Sub OnCreateControl()
        ci.SizeMode = PictureBoxSizeMode.AutoSize
        Controls.Add(ci)
        ' Centring example: with Width 800 and ci.Width 200, x is (800 − 200) / 2 = 300.
        ci.Location = New Point((Width - ci.Width) / 2, (Height - ci.Height) / 2)
        DoubleBuffered = True
        SetStyle(ControlStyles.ResizeRedraw, True)
        BackColor = Color.Black
        MyBase.OnCreateControl()
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        ci.Location = New Point((Width - ci.Width) / 2, (Height - ci.Height) / 2)
        MyBase.OnSizeChanged(e)
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        My.Computer.Audio.Stop()
        MyBase.OnClick(e)
    End Sub

End Class


Public Class RoundPictureBox : Inherits PictureBox

    Private b As New SolidBrush(Color.Black)
    Private gp As New Drawing2D.GraphicsPath
    Private r As New Rectangle(0, 0, Width, Height)

    Protected Overrides Sub OnPaint(pe As PaintEventArgs)
        MyBase.OnPaint(pe)
        b.Color = BackColor
        ' The brush takes BackColor each time, so the masked corners always match the control's
        ' background.
        pe.Graphics.FillPath(b, gp)
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        r = New Rectangle(0, 0, Width, Height)
        gp.Reset()
        gp.AddEllipse(r)
        gp.FillMode = Drawing2D.FillMode.Winding
        ' With Alternate fill, the area inside the ellipse is enclosed twice and stays unpainted,
        ' so only the corners between ellipse and rectangle get filled.
        gp.AddRectangle(r)
        gp.FillMode = Drawing2D.FillMode.Alternate
        MyBase.OnSizeChanged(e)
    End Sub
End Class
