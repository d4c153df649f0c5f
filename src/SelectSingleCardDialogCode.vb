''' <summary>
''' Shows Cards as an overlapping row centred in the dialog and lets the user pick one. Moving the
''' mouse over a card sets it to rise, and a timer eases each card's offset toward its target. A
''' click on a card raises Close and then CardSelected with that card. OnShow must run after Cards
''' is filled, because Paint and Tick index the offset lists by card position.
''' </summary>
Friend Class SelectSingleCardDialogCode
    Inherits DialogCode

    Private Const CardStackWidth As Integer = 50
    Private Const CardHoveredY As Integer = 35

    Private Const CardPlayYMax As Integer = 25
    Private Const CardPlayYMin As Integer = -CardHoveredY - 112
    Private CardPlayYW As Integer = CardPlayYMin, CardPlayYC As Integer = CardPlayYMin

    'Cards ¡ª Ñ¡Ôñ¿¨²ÛÖÐµÄÊý¾Ý
    'mouse hover returns the first card that is hitted
    'Player hand is now animated
    '_____________________________________________________________________________________
    Public Cards As New List(Of PlayingCard)

    Private ReadOnly PlayerHandLocY As New List(Of Double)
    Private ReadOnly PlayerHandWantedY As New List(Of Double)

    Public Overrides Sub OnShow()
        ' Each card gets one current and one target offset, both starting at 0, so the lists line
        ' up with Cards.
        PlayerHandLocY.Clear()
        PlayerHandWantedY.Clear()
        For c = 0 To Cards.Count - 1
            PlayerHandLocY.Add(0)
            PlayerHandWantedY.Add(0)
        Next
        MyBase.OnShow()
    End Sub

    Public Overrides Sub Paint(g As Drawing.Graphics)
        MyBase.Paint(g)
        ' The row is CardStackWidth × (n − 1) + 150 pixels wide and is centred horizontally. With
        ' width 600 and 5 cards, that is 350 wide, so StartX = X + 125.
        Dim StartX As Integer = Location.X + (Size.Width - CardStackWidth * (Cards.Count - 1) - 150) / 2
        For c = 0 To Cards.Count - 1
            ' Each card is vertically centred for a height of 220, then raised by its current
            ' offset.
            g.DrawImage(Cards(c).Image, StartX + CardStackWidth * c, CSng(Location.Y + (Size.Height - 220) / 2 - PlayerHandLocY(c)))
        Next
    End Sub


    Private Function GetCardByPoint(x As Integer, y As Integer) As Integer
        ' The hit band runs from the bottom of an unraised card up to half of CardHoveredY above
        ' the top edge of an unraised card.
        If y < Location.Y + (Size.Height + 220) / 2 And y > Location.Y + (Size.Height - 220 - CardHoveredY) / 2 Then
            Dim StartX As Integer = Location.X + (Size.Width - CardStackWidth * (Cards.Count - 1) - 150) / 2
            If x > StartX And x < StartX + CardStackWidth * (Cards.Count - 1) + 150 Then
                ' Slots are CardStackWidth wide, and the last card keeps its whole width. With 5
                ' cards, an offset of 320 gives Floor(6.4) = 6, capped to 4. Points outside the
                ' row return −1.
                Return Math.Min(Math.Floor((x - StartX) / CardStackWidth), Cards.Count - 1)
            End If
        End If
        Return -1
    End Function
    Private ccmh As Integer = -1
    Public Overrides Sub CheckMouseMove(e As Windows.Forms.MouseEventArgs)
        Dim nccmh As Integer = GetCardByPoint(e.X, e.Y)
        ' Targets change only when the hovered index changes. All targets are reset, and only the
        ' new card is raised.
        If nccmh <> ccmh Then
            For c = 0 To PlayerHandWantedY.Count - 1
                PlayerHandWantedY(c) = 0
            Next
            If nccmh <> -1 Then
                PlayerHandWantedY(nccmh) = CardHoveredY
            End If
            t.Start()
            ccmh = nccmh
        End If

        MyBase.CheckMouseMove(e)
    End Sub

    Dim md As Boolean = False, mdrag As Boolean = False, mdp As New Drawing.Point(0, 0)

    Public Overrides Sub CheckMouseClick(e As Windows.Forms.MouseEventArgs)
        Dim nccmh As Integer = GetCardByPoint(e.X, e.Y)
        If nccmh <> -1 Then
            ' Close is raised before CardSelected, so Close handlers run first.
            OnClose()
            RaiseEvent CardSelected(Cards(nccmh))
        End If

        MyBase.CheckMouseClick(e)
    End Sub

    Private WithEvents t As New Windows.Forms.Timer With {.Interval = 1}

    Private vd As Integer

    Private Sub Tick() Handles t.Tick
        vd = 0
        For c = 0 To PlayerHandLocY.Count - 1
            ' Each card moves one sixth of its remaining gap per tick. A lift from 0 to 35 reaches
            ' about 5.83 on the first tick.
            PlayerHandLocY(c) += (PlayerHandWantedY(c) - PlayerHandLocY(c)) / 6
            vd += Math.Abs(PlayerHandWantedY(c) - PlayerHandLocY(c))
        Next
        ' Once the total remaining distance of all cards is at most 1, the cards snap to their
        ' targets and the timer stops.
        If vd <= 1 Then
            t.Stop()
            For c = 0 To PlayerHandLocY.Count - 1
                PlayerHandLocY(c) = PlayerHandWantedY(c)
            Next
        End If
        Invalidate()
    End Sub

    Public Event CardSelected(Card As PlayingCard)

End Class
