''' <summary>
''' Draws a rounded, translucent button straight onto a parent control, with no window of its own.
''' The host passes its mouse events to the Check* methods and calls Paint with the parent's
''' Graphics. Setting Location or Size rebuilds the hit rectangle and the rounded fill path. While
''' the button's state changes, a timer eases the corner radius, the text colour and the fill colour
''' toward their targets, rebuilds the path and repaints only the button's area. Parent must be set
''' before anything calls Invalidate, and Click is raised only for a release inside the button while
''' it is enabled.
''' </summary>
Friend Class ButtonCode
    Private Shared sf As New Drawing.StringFormat With {
        .Alignment = Drawing.StringAlignment.Center,
        .LineAlignment = Drawing.StringAlignment.Center
    }

    'Location ¡ª ¿Ø¼þÔÚDialogÖÐµÄXY×ø±ê
    'Size ¡ª ¿Ø¼þµÄ³ß´ç
    'Text ¡ª ¿Ø¼þÉÏÏÔÊ¾µÄÎÄ×Ö
    'Font ¡ª ¿Ø¼þÉÏÎÄ×ÖµÄÉèÖÃ£¬ÓÃ×÷ÏÔÊ¾ÎÄ×ÖÊ±Ê¹ÓÃ
    'ForeColor ¡ª ¿Ø¼þÉÏÎÄ×ÖÓÃµÄÑÕÉ«
    'ForeColorFocus ¡ª ¿Ø¼þÉÏFocusÊ±ÎÄ×ÖÓÃµÄÑÕÉ«£¬¹þ¹þ
    'BackColor ¡ª ¿Ø¼þ±¾ÉíµÄµ×É«
    'DisabledColor ¡ª ¿Ø¼þDisabledÊ±µÄµ×É«
    'MouseHoverColor ¡ª ¿Ø¼þÊó±êHoverÊ±µÄµ×É«
    'MouseDownColor ¡ª ¿Ø¼þÊó±êDownÊ±£¨°´ÏÂ×´Ì¬£©µÄµ×É«
    'Image ¡ª ¿Ø¼þÉÏÊµÐÄÍ¼Æ¬»òÍ¼±ê
    'Enabled ¡ª ¿Ø¼þÊÇ·ñÖÎÄÜ
    'Focus ¡ª ¿Ø¼þÊÇ·ñ±»Selected
    'RoundRadius ¡ª ¿Ø¼þµÄÔ²½ÇÐÞÕý°ë¾¶
    'RoundingEffect ¡ª ¿Ø¼þÊÇ·ñ¾ßÓÐÔ²½Ç¶¯»­Ð§¹û
    'Parent ¡ª ¿Ø¼þµÄ¸¸¿Ø¼þ£¨Òþº¬Ïî£©
    '_____________________________________________________________________________________

    Private loc As Drawing.Point
    ''' <summary>
    ''' Location and Size are kept in these fields so each setter can call Update to rebuild the
    ''' rectangle and path.
    ''' </summary>
    Private siz As Drawing.Size

    '0ÊÇ×óÉÏ½Ç
    Public Property Location As Drawing.Point
        Get
            Return loc
        End Get
        Set
            loc = Value
            Update()
        End Set
    End Property
    Public Property Size As Drawing.Size
        Get
            Return siz
        End Get
        Set
            siz = Value
            Update()
        End Set
    End Property
    Public Property ForeColor As Drawing.Color = Drawing.Color.FromArgb(240, 240, 240)
    Public Property ForeColorFocus As Drawing.Color = Drawing.Color.White
    Public Property BackColor As Drawing.Color = Drawing.Color.FromArgb(120, 0, 0, 0)
    Public Property DisabledColor As Drawing.Color = Drawing.Color.FromArgb(60, 0, 0, 0)
    Public Property MouseHoverColor As Drawing.Color = Drawing.Color.FromArgb(180, 0, 0, 0)
    Public Property MouseDownColor As Drawing.Color = Drawing.Color.FromArgb(240, 0, 0, 0)
    Public Property Text As String
    Public Property Font As Drawing.Font = New Drawing.Font("Segoe UI", 11)

    Public Property RoundRadius As Integer = 15

    Public Property Parent As System.Windows.Forms.Control

    Public Property Enabled As Boolean = True
    Public Property Selected As Boolean = False

    Public Property Image As Drawing.Image

    Public Property RoundingEffect As Boolean = True

    Private Sub Tick() Handles t.Tick
        'Fore
        If mh Or foc Then
            If RoundingEffect Then
                wa = 5
            Else
                ' The radius is capped below half the height so the corners cannot overlap. For
                ' example, a height of 40 with RoundRadius 15 gives Min(15, 19) = 15.
                wa = Math.Min(RoundRadius, r.Height / 2 - 1)
            End If
            fcw = 1
            mcw = 1
        Else
            wa = Math.Min(RoundRadius, r.Height / 2 - 1)
            fcw = 0
            mcw = 0
        End If

        'Control Update
        ca += (wa - ca) / 7
        fcc += (fcw - fcc) / 7
        fcol = GameSettings.MixColor(ForeColor, ForeColorFocus, fcc)
        mcc += (mcw - mcc) / 7
        mcol = GameSettings.MixColor(BackColor, MouseHoverColor, mcc)

        ' The previous path is released before a new one is built with the eased radius, inset by
        ' one pixel on each side.
        gp.Dispose()
        gp = PlayingDeck.GetRoundedRectangle(New Drawing.Rectangle(r.X + 1, r.Y + 1, r.Width - 2, r.Height - 2), ca)

        Invalidate()

        ' Only the back-colour blend is tested to stop the timer. The radius and text blends ease
        ' at the same one-seventh rate, so they are nearly settled by then.
        If Math.Abs(mcc - mcw) <= 0.01 Then
            t.Stop()
        End If
    End Sub
    Public Sub Update()
        ' This resets the radius straight to its resting value with no animation, and derives the
        ' hit rectangle from loc and siz.
        ca = RoundRadius
        r = New Drawing.Rectangle(loc.X, loc.Y, siz.Width, siz.Height)
        gp = PlayingDeck.GetRoundedRectangle(New Drawing.Rectangle(r.X + 1, r.Y + 1, r.Width - 2, r.Height - 2), RoundRadius)
    End Sub
    Private ca As Double = RoundRadius
    Private wa As Double = 0
    Private fcc As Double = 0
    Private fcw As Double = 0
    Private fcol As Drawing.Color = ForeColor
    Private mcc As Double = 0
    Private mcw As Double = 0
    Private mcol As Drawing.Color = BackColor

    Private WithEvents t As New Windows.Forms.Timer With {.Interval = 1}
    ''' <summary>
    ''' Field initialisers run while loc and siz are still empty, so r starts as an empty rectangle
    ''' until Location or Size is set.
    ''' </summary>
    Private r As New Drawing.Rectangle(loc.X, loc.Y, siz.Width, siz.Height)
    Private gp As New Drawing.Drawing2D.GraphicsPath
    Private md As Boolean = False
    Private mh As Boolean = False
    Private foc As Boolean

    Private b As New Drawing.SolidBrush(Drawing.Color.Black)

    Public Sub Paint(ByVal g As Drawing.Graphics)
        ' The fill colour is chosen in order of precedence: disabled first, then pressed, then the
        ' animated hover blend.
        If Enabled Then
            b.Color = mcol
            If md Then
                b.Color = MouseDownColor
            End If
        Else
            b.Color = DisabledColor
        End If
        g.FillPath(b, gp)

        b.Color = fcol
        If Selected Then
            b.Color = ForeColorFocus
        End If
        g.DrawString(Text, Font, b, r, sf)

        If Image IsNot Nothing Then
            ' The white overlay's alpha follows the hover blend, up to 10 when fully hovered, and
            ' is fixed at 25 while pressed.
            b.Color = Drawing.Color.FromArgb(10 * mcc, 255, 255, 255)
            If md Then
                b.Color = Drawing.Color.FromArgb(25, 255, 255, 255)
            End If
            ' The image is centred with integer division. A 100-wide button with a 40-wide image
            ' puts it at X + 30.
            g.DrawImage(Image, Location.X + (Size.Width - Image.Width) \ 2, Location.Y + (Size.Height - Image.Height) \ 2)
            g.FillRectangle(b, Location.X + (Size.Width - Image.Width) \ 2, Location.Y + (Size.Height - Image.Height) \ 2, Image.Width, Image.Height)
        End If
    End Sub
    Public Sub Invalidate()
        ' Only the button's rectangle on the parent is invalidated, so Parent must not be Nothing.
        Parent.Invalidate(r)
    End Sub

    Public Sub CheckMouseLeave()
        mh = False
        t.Start()
        Invalidate()
    End Sub
    Public Sub CheckMouseMove(e As Windows.Forms.MouseEventArgs)
        ' The timer starts on entering the button, and on leaving only if it was hovered. Repeated
        ' moves inside just start the already running timer again.
        If r.Contains(e.Location) Then
            mh = True
            t.Start()
        Else
            If mh Then
                mh = False
                t.Start()
            End If
        End If
    End Sub
    ''' <summary>
    ''' This overload takes a hit result the caller has already worked out, instead of testing a
    ''' point.
    ''' </summary>
    Public Sub CheckMouseMove(h As Boolean)
        If h Then
            mh = True
            t.Start()
        Else
            If mh Then
                mh = False
                t.Start()
            End If
        End If
    End Sub
    Public Sub CheckMouseDown(e As Windows.Forms.MouseEventArgs)
        If r.Contains(e.Location) Then
            md = True
            Invalidate()
        End If
    End Sub
    Public Sub CheckMouseUp(e As Windows.Forms.MouseEventArgs)
        ' The pressed look is cleared on any release, even one outside the button.
        md = False
        Invalidate()
    End Sub
    Public Sub CheckMouseClick(e As Windows.Forms.MouseEventArgs)
        ' Click is raised only when the release point is inside the button and the button is
        ' enabled. The pressed state is cleared first.
        If r.Contains(e.Location) And Enabled Then
            md = False
            Invalidate()
            RaiseEvent Click()
        End If
    End Sub

    Public Event Click()

End Class
