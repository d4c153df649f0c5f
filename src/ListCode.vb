' Draws a list of text rows as alternately shaded bands on a parent control. Each row shows a
' left-aligned part and an optional right-aligned part. The list fades in or out on a timer. Any
' change to Items sets the height to 35 pixels per row and invalidates the parent. Location or
' Size rebuilds the rectangle used for invalidation. Setting Visible starts the timer, which eases
' the fade amounts toward 1 or 0 and mixes the foreground and both band colours through
' GameSettings.MixColor. Parent must be assigned before Items changes.
Imports System.ComponentModel

Class ListCode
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
    Public Property BackColor2 As Color = Color.FromArgb(120, 20, 20, 20)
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

    Public WithEvents Items As New BindingList(Of String)

    Private itmh As Integer = 35

    ''' <summary>
    ''' The amounts start at 0 while the colours below start full, so the first tick recomputes the
    ''' colours from nearly zero and fades them up.
    ''' </summary>
    Private fcc As Double = 0
    Private fcw As Double = 0
    Private fcol As Color = ForeColor

    Private mcc As Double = 0
    Private mcw As Double = 0
    Private mcol As Color = BackColor
    Private mcol2 As Color = BackColor2

    Private foc As Boolean

    Private Sub ItemsChanged() Handles Items.ListChanged
        ' Height follows the row count: 4 items give 140 pixels, and an empty list gives 0.
        Size = New Size(Size.Width, Items.Count * itmh)
        Update()
        Parent.Invalidate()
    End Sub
    Private WithEvents t As New Timer With {.Interval = 1}
    Private r As New Rectangle(loc.X, loc.Y, siz.Width, siz.Height)
    Private Shared sfl As New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
    Private Shared sfr As New StringFormat With {.Alignment = StringAlignment.Far, .LineAlignment = StringAlignment.Center}
    Private md As Boolean = False
    Private mh As Boolean = False
    Private b As New SolidBrush(Color.Black)
    Private ss As String = "  "

    Public Sub Update()
        r = New Rectangle(loc.X - 1, loc.Y - 1, siz.Width + 2, siz.Height + 2)
        Invalidate()
    End Sub

    Public Sub Paint(g As Graphics)
        b.Color = ForeColor
        If Not Enabled Then
        Else
            For i = 0 To Items.Count - 1
                ' Rows are placed from Location rather than r, so the fill sits inside the
                ' enlarged invalidation rectangle.
                Dim nr As New Rectangle(Location.X, Location.Y + itmh * i, Size.Width, itmh)
                b.Color = mcol
                ' Odd rows use the second band colour: row 0 takes mcol and row 1 takes mcol2.
                If i Mod 2 = 1 Then b.Color = mcol2
                g.FillRectangle(b, nr)
                b.Color = fcol
                ' Text before the first bar is the left part: "Volume|80" gives "Volume".
                Dim L As String = Items(i).Split("|").First
                ' Without a bar, L is the whole item and the right part is empty. With several
                ' bars, only the text after the last one is shown, so "a|b|c" gives "a" and "c".
                Dim C As String = If(L.Length = Items(i).Length, "", Items(i).Split("|").Last)
                ' Two leading spaces keep the left text off the row edge; the right text gets two
                ' spaces and a tab after it.
                g.DrawString(ss & L, Font, b, nr, sfl)
                g.DrawString(C & ss & vbTab, Font, b, nr, sfr)
            Next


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
        ' Each tick closes a sixth of the gap, and all three colours are remixed from the same
        ' amounts.
        fcc += (fcw - fcc) / 6
        fcol = GameSettings.MixColor(Color.Transparent, ForeColor, fcc)
        mcc += (mcw - mcc) / 6
        mcol = GameSettings.MixColor(Color.FromArgb(0, BackColor), BackColor, mcc)
        mcol2 = GameSettings.MixColor(Color.FromArgb(0, BackColor2), BackColor2, mcc)
        Invalidate()
        ' Snaps to the exact target and stops the timer once mcc is within 0.01.
        If Math.Abs(mcc - mcw) <= 0.01 Then
            fcc = fcw
            mcc = mcw
            fcol = GameSettings.MixColor(Color.Transparent, ForeColor, fcc)
            mcol = GameSettings.MixColor(Color.FromArgb(0, BackColor), BackColor, mcc)
            mcol2 = GameSettings.MixColor(Color.FromArgb(0, BackColor2), BackColor2, mcc)
            t.Stop()
        End If
    End Sub
End Class
