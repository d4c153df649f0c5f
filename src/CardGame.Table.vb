' Paints the table and drives the game flow. OnPaint draws, back to front: the opponents'
' face-down fans and names, the stack of thrown groups around the centre, the last-play preview,
' the turn arrow, cards in flight, the player's hand and the overlays. OnSizeChanged and the
' ListChanged handlers recompute seats, zones and per-card lists. SetTurn moves the turn to the
' next seat that holds cards. The public turn, deal and stack methods change state and then
' repaint or start the timer.
Imports System.ComponentModel

Partial Class CardGame
    Inherits Control
    ''' <summary>
    ''' Target and current vertical offset of the whole hand. CardPlayYMax (25) lifts it on the
    ''' player's turn. CardPlayYMin (−147) pushes it 147 px down, so about 73 px of the 220 stay in
    ''' view. Tick eases the current value toward the target.
    ''' </summary>
    Private CardPlayYW As Integer = CardPlayYMin
    Private CardPlayYC As Integer = CardPlayYMin
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Parent.Visible Then
            e.Graphics.Clear(GameSettings.SurfaceColor)
            e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.Default
            ' A cleared CardBackImage falls back to the deck's back; if that is also Nothing,
            ' everything after the clear is skipped.
            If CardBackImage Is Nothing Then
                CardBackImage = PlayingDeck.CardBack
            End If
            If Not CardBackImage Is Nothing Then
                ' The hand fans 50 px per card plus one full 150 px card and is centred: 5 cards
                ' on a 1200 px control give phw 350 and phx 425. GetCardByPoint uses the same
                ' values for hit testing.
                phw = (CardStackWidth * (playhand.Count - 1) + 150)
                phx = (Width - phw) / 2
                For i = 0 To otherhand.Count - 1
                    ' otherhand holds card counts, so each opponent gets that many backs, stepped
                    ' 25 px along their edge.
                    For ii = 1 To otherhand.Item(i)
                        Dim p() As Point = {}
                        ' GetOtherHandLocation only returns Right, Down or Left.
                        ' DrawImage maps the image's upper-left, upper-right and lower-left
                        ' corners to the three points, so these arrays turn the back toward the
                        ' table. The start offset centres the fan: 4 cards span from 112.5 px
                        ' before the seat to 112.5 px after it.
                        If OtherHandPos(i)(2) = Orientation.Down Then
                            p = {
                                            New Point((OtherHandPos(i)(0) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther + 150, OtherHandPos(i)(1) + 110),
                                            New Point((OtherHandPos(i)(0) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther, OtherHandPos(i)(1) + 110),
                                            New Point((OtherHandPos(i)(0) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther + 150, OtherHandPos(i)(1) - 110)
                                            }
                        End If
                        If OtherHandPos(i)(2) = Orientation.Right Then
                            p = {
                                            New Point(OtherHandPos(i)(0) + 110, (OtherHandPos(i)(1) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther),
                                            New Point(OtherHandPos(i)(0) + 110, (OtherHandPos(i)(1) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther + 150),
                                            New Point(OtherHandPos(i)(0) - 110, (OtherHandPos(i)(1) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther)
                                            }
                        End If
                        If OtherHandPos(i)(2) = Orientation.Left Then
                            p = {
                                            New Point(OtherHandPos(i)(0) - 110, (OtherHandPos(i)(1) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther + 150),
                                            New Point(OtherHandPos(i)(0) - 110, (OtherHandPos(i)(1) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther),
                                            New Point(OtherHandPos(i)(0) + 110, (OtherHandPos(i)(1) - (150 + (otherhand(i) + 1) * CardStackWidthOther) / 2) + ii * CardStackWidthOther + 150)
                                            }
                        End If
                        e.Graphics.DrawImage(CardBackImage, p)
                    Next
                Next
                b.Color = Color.White
                ' Graphics.Transform returns a copy, so every change to mtx has to be assigned back
                ' before drawing.
                Dim mtx = e.Graphics.Transform
                ' Names are drawn only while OtherPlayers matches the seat count, so each name
                ' lines up with a seat.
                If OtherPlayers.Count = OtherHandPos.Count Then
                    For i = 0 To OtherPlayers.Count - 1
                        mtx.Reset()
                        e.Graphics.Transform = mtx
                        If OtherHandPos(i)(2) = Orientation.Right Then
                            ' CardOtherY is −147, so the name sits 127 px inward from a left-edge
                            ' seat and is rotated to read along that edge.
                            Dim cp As New PointF(OtherHandPos(i)(0) - CardOtherY - 20, OtherHandPos(i)(1))
                            mtx.RotateAt(-90, cp)
                            e.Graphics.Transform = mtx
                            e.Graphics.DrawString(OtherPlayers(i), fn, b, cp, sf)
                        End If
                        If OtherHandPos(i)(2) = Orientation.Left Then
                            Dim cp As New PointF(OtherHandPos(i)(0) + CardOtherY + 20, OtherHandPos(i)(1))
                            mtx.RotateAt(90, cp)
                            e.Graphics.Transform = mtx
                            e.Graphics.DrawString(OtherPlayers(i), fn, b, cp, sf)
                        End If
                        If OtherHandPos(i)(2) = Orientation.Down Then
                            ' Top seats get an unrotated name 127 px below the seat.
                            e.Graphics.DrawString(OtherPlayers(i), fn, b, New PointF(OtherHandPos(i)(0), OtherHandPos(i)(1) - CardOtherY - 20), sf)
                        End If
                    Next
                End If
                mtx.Reset()
                e.Graphics.Transform = mtx
                ' Only the last 8 thrown groups are drawn. Each group starts rotated back by half
                ' its fan, and each card turns 25° further about the centre. lr starts at 112.5°
                ' per skipped group, so the angles continue as if the older groups were drawn.
                ' With 10 groups, drawing starts at group 2 with lr 225, and a 3-card group's
                ' cards sit at 187.5°, 212.5° and 237.5°.
                If UsedCards.Count > 0 Then
                    Dim cp As New Point(Width / 2, Height / 2)
                    Dim lr As Integer = Math.Max(0, UsedCards.Count - 8) * 4.5 * 25
                    For i = Math.Max(0, UsedCards.Count - 8) To UsedCards.Count - 1
                        Dim Cards As List(Of PlayingCard) = UsedCards.Item(i)
                        mtx.Reset()
                        mtx.RotateAt(-Cards.Count * CardGroupAngle / 2 + lr, cp)
                        For Each cs As PlayingCard In Cards
                            e.Graphics.Transform = mtx
                            ' The image is offset by half a card so each card is centred on, and
                            ' rotated about, the table centre; with StackVisible off the stack
                            ' shows backs.
                            e.Graphics.DrawImage(If(StackVisible, cs.Image, CardBackImage), New Point(cp.X - 75, cp.Y - 110))
                            mtx.RotateAt(CardGroupAngle, cp)
                        Next
                        lr += 112.5
                    Next
                    mtx.Reset()
                    e.Graphics.Transform = mtx
                End If
                ' The preview shows the last group running left from lcp at 117 px per card,
                ' scaled to 100 by 147. ShowSingleCard replaces it with one card.
                If LastVisible Then
                    If ShowSingleCard Is Nothing Then
                        If UsedCards.Count > 0 Then
                            Dim cs = UsedCards.Last
                            For i = 0 To cs.Count - 1
                                e.Graphics.DrawImage(cs.Item(i).Image, lcp.X - 117 * i, lcp.Y, 100, 147)
                            Next
                        End If
                    Else
                        e.Graphics.DrawImage(ShowSingleCard.Image, lcp.X, lcp.Y, 100, 147)
                    End If

                End If
                ' The arrow points at the current opponent's seat from 159 px inward (−CardOtherY
                ' plus 12), just beyond their name.
                If ct <> -1 Then
                    b.Color = Color.White
                    If OtherHandPos(ct)(2) = Orientation.Down Then e.Graphics.DrawString("▲", fp, b, New PointF(OtherHandPos(ct)(0), OtherHandPos(ct)(1) - CardOtherY + CardTurnPointDist), sf)
                    If OtherHandPos(ct)(2) = Orientation.Right Then e.Graphics.DrawString("◄", fp, b, New PointF(OtherHandPos(ct)(0) - CardOtherY + CardTurnPointDist, OtherHandPos(ct)(1)), sf)
                    If OtherHandPos(ct)(2) = Orientation.Left Then e.Graphics.DrawString("►", fp, b, New PointF(OtherHandPos(ct)(0) + CardOtherY - CardTurnPointDist, OtherHandPos(ct)(1)), sf)
                End If

                ' Thrown backs use fractional positions scaled to the current size. Each one
                ' rotates about that point, then shifts by half a card so it is centred there.
                If deall.Count > 0 Then
                    For Each d In deall
                        mtx.Reset()
                        Dim o As New PointF(d.CX * Width, d.CY * Height)
                        mtx.RotateAt(d.CA, o)
                        o += New Point(-75, -110)
                        e.Graphics.Transform = mtx
                        e.Graphics.DrawImage(CardBackImage, o)
                    Next
                    mtx.Reset()
                    e.Graphics.Transform = mtx
                End If


                ' While dragging, unselected cards paint first and selected ones after in rank
                ' order, so dragged cards stay on top with later picks over earlier ones.
                If mdrag Then
                    For I = 0 To playhand.Count - 1
                        If SelectedHand(I) = 0 Then
                            e.Graphics.DrawImage(playhand(I).Image, phx + CardStackWidth * I + CInt(PlayerHandLocX(I)), Height - 220 - CardPlayYC - CInt(PlayerHandLocY(I)))
                        End If
                    Next
                    For zz = 1 To SelectedHand.Count
                        For I = 0 To SelectedHand.Count - 1
                            If SelectedHand(I) = zz Then
                                e.Graphics.DrawImage(playhand(I).Image, phx + CardStackWidth * I + CInt(PlayerHandLocX(I)), Height - 220 - CardPlayYC - CInt(PlayerHandLocY(I)))
                            End If
                        Next
                    Next
                Else
                    ' At rest cards paint left to right, each overlapping the one before. A card's
                    ' lift is subtracted from its top: Height 800, CardPlayYC 25 and a lift of 70
                    ' put the top at 485.
                    For I = 0 To playhand.Count - 1
                        e.Graphics.DrawImage(playhand(I).Image, phx + CardStackWidth * I + CInt(PlayerHandLocX(I)), Height - 220 - CardPlayYC - CInt(PlayerHandLocY(I)))
                    Next
                End If


                e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

                ' Buttons, player list, title and dialog paint last so they overlay the table,
                ' with the dialog above everything.
                If Action1Visible Then Action1BC.Paint(e.Graphics)

                If Action2Visible Then Action2BC.Paint(e.Graphics)
                PlayerList.Paint(e.Graphics)
                TitleLabel.Paint(e.Graphics)
                If ShowingDialog Then
                    Dialog.Paint(e.Graphics)
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Recomputes everything tied to the control size, and RefreshGame reuses it. The buttons sit
    ''' 150 px from the right and 50 px from the bottom, with Action2 25 px left of Action1: on 1200
    ''' by 800 with the 170 by 70 default they land at (880, 680) and (685, 680).
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        OtherHandChanged()
        ' midr spans the table inside 220 px margins and stays clear of the raised hand: 1200 by
        ' 800 gives (220, 220, 760, 265).
        midr = New Rectangle(220, 220, Width - 440, Height - 440 - 25 - CardSelectedY)
        invr = New Rectangle(73, 73, Width - 440 - CardOtherY * 2, Height - 220 - CardOtherY)
        lcp = New Point(Width - 220 - CardOtherY - (100 + 100 / 6), 98)
        Dim ad = New Size(150, CardStackWidth)
        Action1BC.Location = Size - Action1BC.Size - ad
        Action2BC.Location = Size - Action1BC.Size - ad - New Size(25 + Action1BC.Size.Width, 0)
        TitleLabel.Size = New Size(Width, 150)
        TitleLabel.Location = New Point(0, (Height - 150) / 2)
        If ShowingDialog Then
            If Dialog.Center Then
                Dialog.Location = New Point((Width - Dialog.Size.Width) / 2, (Height - Dialog.Size.Height) / 2)
            End If
        End If
        Invalidate()
        MyBase.OnSizeChanged(e)
    End Sub
    ''' <summary>
    ''' Re-sorts the hand with orderf into a new list. Because playhand is WithEvents, the Handles
    ''' clause follows the new list, so later changes are still caught. The per-card lists then
    ''' restart with one zero per card, so indices line up with the sorted hand and any selection is
    ''' dropped.
    ''' </summary>
    Private Sub PlayerHandChanged() Handles playhand.ListChanged
        playhand = New BindingList(Of PlayingCard)(playhand.OrderBy(Function(x) orderf(x)).ToList)
        SelectedHand.Clear()
        PlayerHandLocY.Clear()
        PlayerHandLocX.Clear()
        PlayerHandWantedX.Clear()
        PlayerHandWantedY.Clear()
        For I = 0 To PlayerHand.Count - 1
            SelectedHand.Add(0)
            PlayerHandLocY.Add(0)
            PlayerHandWantedY.Add(0)
            PlayerHandLocX.Add(0)
            PlayerHandWantedX.Add(0)
        Next
        Invalidate()
    End Sub
    ''' <summary>
    ''' Runs on any change to the counts as well as on resize, so every seat is recomputed from the
    ''' current size.
    ''' </summary>
    Private Sub OtherHandChanged() Handles otherhand.ListChanged
        OtherHandPos.Clear()
        For i = 0 To otherhand.Count - 1
            OtherHandPos.Add(GetOtherHandLocation(i))
        Next
        Invalidate()
    End Sub

    ''' <summary>
    ''' Returns {x, y, orientation} for opponent i, spreading seats over the left, top and right
    ''' edges according to the opponent count. The −37 and Width + 37 values put seats just outside
    ''' the edge. Four opponents on 1200 by 800 give (−37, 400), (400, −37), (800, −37) and (1237,
    ''' 400). One opponent, and any count above 7, use the top centre at y 0.
    ''' </summary>
    Private Function GetOtherHandLocation(i As Integer) As Integer()
        If otherhand.Count = 1 Then
            Return {Width / 2, 0, Orientation.Down}
        End If
        If otherhand.Count <= 3 Then
            If i = 0 Then Return {-37, Height / 2, Orientation.Right}
            If i = 1 Then Return {Width / 2, -37, Orientation.Down}
            If i = 2 Then Return {Width - -37, Height / 2, Orientation.Left}
        End If
        If otherhand.Count = 4 Then
            If i = 0 Then Return {-37, Height / 2, Orientation.Right}
            If i = 1 Then Return {Width / 3, -37, Orientation.Down}
            If i = 2 Then Return {Width / 3 * 2, -37, Orientation.Down}
            If i = 3 Then Return {Width - -37, Height / 2, Orientation.Left}
        End If
        If otherhand.Count <= 6 Then
            If i = 0 Then Return {-37, Height / 4 * 3, Orientation.Right}
            If i = 1 Then Return {-37, Height / 4, Orientation.Right}
            If i = 2 Then Return {Width / 3, -37, Orientation.Down}
            If i = 3 Then Return {Width / 3 * 2, -37, Orientation.Down}
            If i = 4 Then Return {Width - -37, Height / 4, Orientation.Left}
            If i = 5 Then Return {Width - -37, Height / 4 * 3, Orientation.Left}
        End If
        If otherhand.Count = 7 Then
            If i = 0 Then Return {-37, Height / 4 * 3, Orientation.Right}
            If i = 1 Then Return {-37, Height / 4, Orientation.Right}
            If i = 2 Then Return {Width / 4, -37, Orientation.Down}
            If i = 3 Then Return {Width / 2, -37, Orientation.Down}
            If i = 4 Then Return {Width / 4 * 3, -37, Orientation.Down}
            If i = 5 Then Return {Width - -37, Height / 4, Orientation.Left}
            If i = 6 Then Return {Width - -37, Height / 4 * 3, Orientation.Left}
        End If
        Return {Width / 2, 0, Orientation.Down}
    End Function
    ''' <summary>
    ''' Values are stored in the Integer arrays of OtherHandPos.
    ''' </summary>
    Private Enum Orientation As Byte
        Up
        Right
        Down
        Left
    End Enum

    ''' <summary>
    ''' Lifts the hand only on the local player's turn with CanThrow set, the same rule the CanThrow
    ''' setter uses, then starts the animation and tells the host.
    ''' </summary>
    Private Sub OnTurnChanged()
        If ct = -1 And CanThrow Then
            CardPlayYW = CardPlayYMax
        Else
            CardPlayYW = CardPlayYMin
        End If
        t.Start()
        RaiseEvent TurnChanged()
    End Sub
    Private Sub Action1Click() Handles Action1BC.Click
        RaiseEvent Action1()
    End Sub

    Private Sub Action2Click() Handles Action2BC.Click
        RaiseEvent Action2()
    End Sub
    ''' <summary>
    ''' Clears the ranks and sends every card to rest without starting the timer; SetTurn follows it
    ''' with OnTurnChanged, which starts it.
    ''' </summary>
    Private Sub ResetSelection()
        For i = 0 To SelectedHand.Count - 1
            SelectedHand(i) = 0
        Next
        For i = 0 To PlayerHandWantedY.Count - 1
            PlayerHandWantedY(i) = 0
        Next
    End Sub
    ''' <summary>
    ''' Shadows the base member only to add a repaint after it.
    ''' </summary>
    Public Shadows Sub BringToFront()
        MyBase.BringToFront()
        Invalidate()
    End Sub
    Public Shadows Sub Show()
        MyBase.Show()
        Invalidate()
    End Sub
    Public Sub RefreshGame()
        OnSizeChanged(New EventArgs)
    End Sub
    ''' <summary>
    ''' orderf is read only by PlayerHandChanged, so a new order applies at the next hand change.
    ''' </summary>
    Public Sub SetOrderFunction(f As Func(Of PlayingCard, Integer))
        orderf = f
    End Sub
    ''' <summary>
    ''' Walks forward from n to the next seat that holds cards. Indices 0 to otherhand.Count − 1 are
    ''' opponents, and otherhand.Count wraps to −1, the local player. After otherhand.Count × 2 + 2
    ''' checks it raises GameFinished and stops. With 3 opponents, n = 2 and opponent 2 empty, the
    ''' next check reaches 3 and wraps to −1; it stops there if the player has cards and otherwise
    ''' continues at 0.
    ''' </summary>
    Public Sub SetTurn(n As Integer)
        ct = n
        Dim found As Boolean = False
        Dim c As Integer = 0
        While Not found
            c += 1
            If ct = otherhand.Count Then
                ct = -1
                If PlayerHand.Count > 0 Then
                    found = True
                End If
            ElseIf ct = -1 Then
                If PlayerHand.Count > 0 Then
                    found = True
                End If
            ElseIf otherhand(ct) > 0 Then
                found = True
            End If
            If c = otherhand.Count * 2 + 2 Then
                found = True
                RaiseEvent GameFinished()
            End If
            If found Then Exit While
            ct += 1
        End While
        ResetSelection()
        OnTurnChanged()
    End Sub
    ''' <summary>
    ''' From the player's turn (−1) this moves to opponent 0.
    ''' </summary>
    Public Sub NextTurn()
        SetTurn(ct + 1)
    End Sub
    ''' <summary>
    ''' Acts only on an opponent's turn. Their count drops by the cards played, floored at 0, which
    ''' raises ListChanged and re-runs seat layout. Only invr is repainted.
    ''' </summary>
    Public Sub TurnThrow(Cards As List(Of PlayingCard))
        If ct <> -1 Then
            used.Add(Cards)
            otherhand(ct) = Math.Max(0, otherhand(ct) - Cards.Count)
            If AutoNextTurn Then
                NextTurn()
            End If
            Invalidate(invr)
        End If
    End Sub
    Public Sub TurnPass()
        If ct <> -1 Then
            If AutoNextTurn Then
                NextTurn()
            End If
            Invalidate(invr)
        End If
    End Sub
    Public Sub ClearStack()
        used.Clear()
        Invalidate(invr)
    End Sub
    ''' <summary>
    ''' Queues a card back that flies from the centre to a seat, turning 45° on the way; positions
    ''' are fractions of the control size. For the player the target is below the bottom edge, for
    ''' example WY 1.1375 on an 800 px control. Opponent targets read OtherHandPos, so seats must be
    ''' laid out first.
    ''' </summary>
    Public Sub DealCard(Player As Integer)
        Dim d As New DealEffectThrow
        d.CX = 0.5
        d.CY = 0.5
        If Player = -1 Then
            d.WX = 0.5
            d.WY = 1 + 220 / Height / 2
            d.CA = -45
        Else
            d.WX = OtherHandPos(Player)(0) / Width
            d.WY = OtherHandPos(Player)(1) / Height
            If OtherHandPos(Player)(2) = Orientation.Right Then
                d.CA = 45
                d.WA = 90
            End If
            If OtherHandPos(Player)(2) = Orientation.Down Then
                d.CA = 135
                d.WA = 180
            End If
            If OtherHandPos(Player)(2) = Orientation.Left Then
                d.CA = 225
                d.WA = 270
            End If
        End If
        deall.Add(d)
        Invalidate()
        t.Start()
    End Sub
    Public Sub ShowTitle(ms As Integer)
        ShowTitleA(ms)
    End Sub
    ''' <summary>
    ''' Fire-and-forget: the title hides ms milliseconds after this call, even if a later call has
    ''' shown it again in between.
    ''' </summary>
    Private Async Sub ShowTitleA(ms As Integer)
        TitleVisible = True
        Await Task.Delay(ms)
        TitleVisible = False
    End Sub

End Class
