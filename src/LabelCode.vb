''' <summary>
''' Draws a translucent card with a large title, and optionally a description beneath it, on a
''' parent control, and fades it in or out. Setting Location or Size rebuilds the cached rectangles
''' and invalidates that area of the parent. Paint then fills and writes into those rectangles with
''' the current faded colours. Setting Visible starts a timer whose ticks ease the fade amounts
''' toward 1 or 0 and recompute the colours through GameSettings.MixColor until they settle. Parent
''' must be assigned before Location, Size or Visible is used, since each path invalidates it.
''' </summary>
Class LabelCode
    Private loc As Point
    Private siz As Size = New Size(350, 0)

    Public Property Location As Point
        Get
            Return loc
        End Get
        Set(value As Point)
            loc = value
            Update()
        End Set
    End Property

    Public Property Size As Size
        Get
            Return siz
        End Get
        Set(value As Size)
            siz = value
            Update()
        End Set
    End Property

    Public Property ForeColor As Color = Color.FromArgb(240, 240, 240)
    Public Property BackColor As Color = Color.FromArgb(120, 0, 0, 0)
    Public Property FontTitle As Font = New Font("Segoe UI", 48)
    Public Property Font As Font = New Font("Segoe UI", 10)
    Public Property RoundRadius As Integer = 15
    Public Property Parent As Control
    Public Property Enabled As Boolean = True
    Public Property Selected As Boolean = False

    Private v As Boolean = True
    Public Property Visible As Boolean
        Get
            Return v
        End Get
        Set(value As Boolean)
            v = value
            t.Start()
        End Set
    End Property

    Public Title, Description As String

    Private itmh As Integer = 35

    ''' <summary>
    ''' Fade amounts start at 1, matching the visible default, so the label shows without the timer
    ''' running.
    ''' </summary>
    Private fcc As Double = 1
    Private fcw As Double = 0
    Private fcol As Color = ForeColor

    Private mcc As Double = 1
    Private mcw As Double = 0
    Private mcol As Color = BackColor

    Private foc As Boolean

    Private WithEvents t As New Timer With {.Interval = 1}
    ''' <summary>
    ''' Built from the zero location and the starting size; Update replaces all three on the first
    ''' Location or Size assignment.
    ''' </summary>
    Private r As Rectangle = New Rectangle(loc.X, loc.Y, siz.Width, siz.Height)
    Private ru As Rectangle = New Rectangle(loc.X, loc.Y, siz.Width, 100)
    Private rb As Rectangle = New Rectangle(loc.X, loc.Y + 100, siz.Width, siz.Height - 100)

    Private Shared sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
    Private md As Boolean = False
    Private mh As Boolean = False
    Private b As New SolidBrush(Color.Black)

    Public Sub Update()
        ' r reaches one pixel past the card on every side and serves as both the filled area and
        ' the invalidated area.
        r = New Rectangle(loc.X - 1, loc.Y - 1, siz.Width + 2, siz.Height + 2)
        ' The title takes the top 100 pixels and the description the rest: a height of 300 gives
        ' 100 and 200.
        ru = New Rectangle(loc.X, loc.Y, siz.Width, 100)
        rb = New Rectangle(loc.X, loc.Y + 100, siz.Width, siz.Height - 100)

        Invalidate()
    End Sub

    Public Sub Paint(g As Graphics)
        b.Color = ForeColor
        ' A disabled label draws nothing at all.
        If Not Enabled Then
        Else
            b.Color = mcol
            g.FillRectangle(b, r)
            b.Color = fcol
            ' Nothing compares equal to "" in Visual Basic, so a missing description lets the
            ' title centre over the whole card.
            If Not Description = "" Then
                g.DrawString(Title, FontTitle, b, ru, sf)
                g.DrawString(Description, Font, b, rb, sf)
            Else
                g.DrawString(Title, FontTitle, b, r, sf)
            End If
        End If
    End Sub

    Public Sub Invalidate()
        Parent.Invalidate(r)
    End Sub
    Private Sub Tick() Handles t.Tick
        If Visible Then
            fcw = 1
            mcw = 1
        Else
            fcw = 0
            mcw = 0
        End If
        ' One sixth of the remaining gap per tick: going from 1 toward 0, the amount runs 0.833,
        ' 0.694, and it comes within 0.01 after about 26 ticks.
        fcc += (fcw - fcc) / 6
        fcol = GameSettings.MixColor(Color.Transparent, ForeColor, fcc)
        mcc += (mcw - mcc) / 6
        ' FromArgb(0, BackColor) is BackColor with zero alpha, so the fade changes only opacity.
        mcol = GameSettings.MixColor(Color.FromArgb(0, BackColor), BackColor, mcc)
        Invalidate()
        ' Snaps to the exact target so the final colours are fully on or fully off. Only mcc is
        ' tested, because fcc shares its start, target and rate.
        If Math.Abs(mcc - mcw) <= 0.01 Then
            fcc = fcw
            mcc = mcw
            fcol = GameSettings.MixColor(Color.Transparent, ForeColor, fcc)
            mcol = GameSettings.MixColor(Color.FromArgb(0, BackColor), BackColor, mcc)
            t.Stop()
        End If
    End Sub

End Class
