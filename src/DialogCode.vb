''' <summary>
''' Base class for dialogs painted directly onto a parent control, holding a position and size and
''' filling a translucent rectangle. Subclasses override OnShow, Paint and the Check* mouse
''' handlers, which the host calls by forwarding its own events. Subclasses call OnClose to raise
''' Close. Parent must be set before Update or Invalidate runs.
''' </summary>
Friend Class DialogCode

    Private loc As Drawing.Point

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

    Private siz As New Drawing.Size(600, 400)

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
    Public Property BackColor As Drawing.Color = Drawing.Color.FromArgb(120, 0, 0, 0)

    Public Property Parent As System.Windows.Forms.Control

    ''' <summary>
    ''' ÊÇ·ñÊ¹ÓÃÄ¬ÈÏµÄ×óÉÏ½Ç¶¨Î»
    ''' </summary>
    Public Property Center As Boolean = True
    'Location ¡ª Dialog×óÉÏ½Ç×ø±ê
    'Size ¡ª Dialog³ß´ç
    'ForeColor ¡ª ¿Ø¼þÉÏÎÄ×ÖÓÃµÄÑÕÉ«
    'BackColor ¡ª DialogµÄµ×É«
    'Center ¡ª ÊÇ·ñÕ¹Ê¾Ê±¾ÓÖÐDialog
    '_____________________________________________________________________________________

    Public Overridable Sub OnShow()

    End Sub

    Public Overridable Sub Update()
        ' The painted area grows by one pixel on every side. A 600×400 dialog at (10, 10) gives
        ' (9, 9, 602, 402).
        ClientRectangle = New Drawing.Rectangle(loc.X - 1, loc.Y - 1, siz.Width + 2, siz.Height + 2)
        Invalidate()
    End Sub

    ''' <summary>
    ''' This initialiser runs after siz is set, so before the first Update the rectangle is (0, 0,
    ''' 600, 400) with no one-pixel margin.
    ''' </summary>
    Protected ClientRectangle As New Drawing.Rectangle(loc.X, loc.Y, siz.Width, siz.Height)

    Private b As New Drawing.SolidBrush(Drawing.Color.Black)

    Public Overridable Sub Paint(ByVal g As Drawing.Graphics)
        b.Color = BackColor
        g.FillRectangle(b, ClientRectangle)
    End Sub

    Public Sub Invalidate()
        ' Only the dialog's area on Parent is repainted.
        Parent.Invalidate(ClientRectangle)
    End Sub

    Protected Sub OnClose()
        ' Subclasses raise Close through here because the event can only be raised inside
        ' DialogCode.
        RaiseEvent Close()
    End Sub
    Public Event Close()

    Public Overridable Sub CheckMouseLeave()

    End Sub
    Public Overridable Sub CheckMouseMove(e As Windows.Forms.MouseEventArgs)

    End Sub
    Public Overridable Sub CheckMouseMove(h As Boolean)

    End Sub
    Public Overridable Sub CheckMouseDown(e As Windows.Forms.MouseEventArgs)

    End Sub
    Public Overridable Sub CheckMouseUp(e As Windows.Forms.MouseEventArgs)

    End Sub
    Public Overridable Sub CheckMouseClick(e As Windows.Forms.MouseEventArgs)

    End Sub
End Class
