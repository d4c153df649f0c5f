' Lays out a horizontal row of card buttons on a parent control and scrolls the row when it is
' wider than Width. Any change to Buttons recomputes the row width, resets the scroll to the start
' and repositions every card. Setting Width or ButtonY also repositions the cards. Mouse moves
' near a side edge set the l or r flags and start a timer, which moves the target wx and eases the
' offset cx toward it. Parent must be set before Buttons changes or the timer ticks, because both
' invalidate it.
Imports System.ComponentModel

Class HorizontalSliderCode

    Public WithEvents Buttons As New BindingList(Of ButtonCode)
    Public Property CardSideDistance As Integer = 100
    Public Property CardDistance As Integer = 25

    Public Property CardWidth As Integer = 700
    Public Property CardHeight As Integer = 500
    Public Property LocY As Integer = 0
    Public Property Height As Integer

    ''' <summary>
    ''' Computed once at construction from the default distances, giving 100 - 2 * 25 = 50 square;
    ''' later changes to CardSideDistance or CardDistance do not resize the arrows.
    ''' </summary>
    Dim BSize As Size = New Size(CardSideDistance - CardDistance * 2, CardSideDistance - CardDistance * 2)
    Public Parent As Control

    Private _w As Integer
    Private _y As Integer = 0
    Private tw As Integer = 0

    Private cx As Double
    Private wx As Double

    Dim BL As ButtonCode = New ButtonCode With {
        .Parent = Parent,
        .Size = BSize,
        .Location = New Point(0, 0),
        .RoundRadius = BSize.Width / 2 - 1,
        .RoundingEffect = False,
    .Text = "◄"}
    Dim BR As ButtonCode = New ButtonCode With {
        .Parent = Parent,
        .Size = BSize,
        .Location = New Point(0, 0),
        .RoundRadius = BSize.Width / 2 - 1,
        .RoundingEffect = False,
    .Text = "►"}

    Private l As Boolean = False
    Private r As Boolean = False

    Private Sub BCChanged() Handles Buttons.ListChanged
        cx = 0
        wx = 0
        ' Total row width: for 3 cards, 3 * 700 + 2 * 25 = 2150.
        tw = Buttons.Count * CardWidth + (Buttons.Count - 1) * CardDistance
        UpdateBC()
        Parent.Invalidate()
    End Sub
    Public Property Width As Integer
        Get
            Return _w
        End Get
        Set(value As Integer)
            _w = value
            UpdateBC()
        End Set
    End Property


    Public Property ButtonY As Integer
        Get
            Return _y
        End Get
        Set(value As Integer)
            _y = value
            UpdateBC()
        End Set
    End Property

    Private Sub UpdateBC()
        BL.Parent = Parent
        BR.Parent = Parent
        ' Centres each arrow in its side margin, (100 - 50) / 2 = 25 pixels in from the edge,
        ' level with the middle of the cards.
        BL.Location = New Point((CardSideDistance - BSize.Width) / 2, ButtonY + CardHeight / 2)
        BR.Location = New Point(Width - (CardSideDistance - BSize.Width) / 2 - BSize.Width, ButtonY + CardHeight / 2)

        For i = 0 To Buttons.Count - 1
            Buttons(i).Location = GetCardLocation(i)
        Next

    End Sub
    Private Function GetCardLocation(i As Integer) As Point
        If Width > tw Then
            ' The row fits, so it is centred: Width 2500 and tw 2150 put the first card at 175.
            Return New Point((Width - tw) / 2 + i * (CardWidth + CardDistance), ButtonY)
        Else
            ' Shifts by the fraction cx of the overflow plus both margins: with Width 1000 and tw
            ' 2150, cx = 1 shifts by 1350, so the last card ends at 900, one margin from the right
            ' edge.
            Return New Point(CardSideDistance + i * (CardWidth + CardDistance) - ((tw - Width) + CardSideDistance * 2) * cx, ButtonY)
        End If
    End Function
    Public Sub Paint(g As Graphics)
        If Width > tw Then Exit Sub
        BL.Paint(g)
        BR.Paint(g)
    End Sub
    Public Sub CheckMouseMove(e As MouseEventArgs)


        ' The band is exclusive at both ends; outside it, neither edge scrolls.
        If e.Y > LocY And e.Y < Height + LocY Then
            l = e.X < CardSideDistance
            r = e.X > Width - CardSideDistance
        Else
            l = False
            r = False
        End If

        If Width < tw Then
            t.Start()
        End If

        If Width > tw Then Exit Sub
        BL.CheckMouseMove(l)
        BR.CheckMouseMove(r)

    End Sub
    Public Sub CheckMouseLeave()
        If Width > tw Then Exit Sub
        BL.CheckMouseLeave()
        BR.CheckMouseLeave()
    End Sub

    Private WithEvents t As New Timer With {.Interval = 1}
    Private Sub Tick() Handles t.Tick


        ' Each tick moves the target by Width / tw / 50, about 0.0093 for 1000 / 2150, clamped to
        ' 0..1.
        If l Then wx = Math.Max(wx - (Width / tw) / 50, 0)
        If r Then wx = Math.Min(wx + (Width / tw) / 50, 1)
        ' cx closes a tenth of its gap to wx each tick, and the timer stops once they are within
        ' 0.001.
        cx += (wx - cx) / 10
        If Math.Abs(cx - wx) <= 0.001 Then
            t.Stop()
            Exit Sub
        End If
        UpdateBC()
        Parent.Invalidate()
    End Sub

End Class
