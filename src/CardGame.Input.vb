' Turns mouse and keyboard input into hand changes. Hovering lifts the card under the pointer, and
' clicks select or deselect cards in order. Pressing and then moving more than 10 px drags the
' selected cards, and releasing them over the middle drop zone throws them. Hover, selection and
' drag only change target offsets and start the animation timer. While a dialog shows, mouse
' events go to the dialog instead.
Partial Class CardGame
    Inherits Control
#Region "Variables"
    ''' <summary>
    ''' Maps a point to a hand index using the 220 px card band that ends 25 px above the bottom,
    ''' ignoring how far each card is lifted. Cards overlap every 50 px and the last one is 150 px
    ''' wide, so the index is clamped: with phx 100 and 5 cards (phw 350), x 390 gives floor(5.8) =
    ''' 5, clamped to 4. Returns -1 outside the band.
    ''' </summary>
    Private Function GetCardByPoint(x As Integer, y As Integer) As Integer
        If y < Height - 25 And y > Height - 220 - 25 Then
            If x > phx And x < phx + phw Then
                Return Math.Min(Math.Floor((x - phx) / CardStackWidth), PlayerHand.Count - 1)
            End If
        End If
        Return -1
    End Function
    Private ccmh As Integer = -1 'Current Card Mouse Hover
    Private md As Boolean = False 'MouseDown
    Private mdrag As Boolean = False 'DragHand
    Private mdp As New Point(0, 0) 'MouseDragPoint
#End Region
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        If Not ShowingDialog Then
            Action1BC.CheckMouseMove(e)
            Action2BC.CheckMouseMove(e)
            Dim cc = GetCardByPoint(e.X, e.Y)
            ' Acts only when the hovered card changes: unselected cards drop back and the new one
            ' rises to hover height, while selected cards keep their height.
            If cc <> ccmh Then
                For i = 0 To PlayerHandWantedY.Count - 1
                    If SelectedHand(i) = 0 Then PlayerHandWantedY(i) = 0
                Next
                If Not cc = -1 Then
                    If SelectedHand(cc) = 0 Then PlayerHandWantedY(cc) = CardHoveredY
                End If
                t.Start()
                ccmh = cc
            End If

            If md Then
                ' This is a squared distance, so a drag starts once the pointer is more than 10 px
                ' from where the button went down.
                If (e.X - mdp.X) ^ 2 + (e.Y - mdp.Y) ^ 2 > 100 Then
                    mdrag = True

                End If
            End If
            If mdrag Then
                For i = 0 To SelectedHand.Count - 1
                    If SelectedHand(i) > 0 Then
                        ' These targets put each selected card's centre under the pointer, given
                        ' that OnPaint draws the card at phx + 50·i + X and Height − 220 −
                        ' CardPlayYC − Y.
                        PlayerHandWantedX(i) = e.X - ((phx + i * CardStackWidth) + 75)
                        PlayerHandWantedY(i) = Height - CardPlayYC - 220 / 2 - e.Y
                    End If
                Next
                t.Start()
            End If
        Else
            Dialog.CheckMouseMove(e)
        End If
        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        Action1BC.CheckMouseLeave()
        Action2BC.CheckMouseLeave()
        If ShowingDialog Then
            Dialog.CheckMouseLeave()
        End If
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        If Not ShowingDialog Then
            Action1BC.CheckMouseDown(e)
            Action2BC.CheckMouseDown(e)
            md = True
            mdp = e.Location
        Else
            Dialog.CheckMouseDown(e)
        End If
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        If Not ShowingDialog Then
            Action1BC.CheckMouseUp(e)
            Action2BC.CheckMouseUp(e)
            md = False
            If mdrag Then

                ' A drop inside midr throws the selected cards, collected by rank so the group
                ' keeps selection order.
                If midr.Contains(e.Location) Then
                    'CardThrow!
                    Dim thrown As New List(Of PlayingCard)
                    For a = 1 To SelectedHand.Count
                        For i = 0 To SelectedHand.Count - 1
                            If SelectedHand(i) = a Then
                                thrown.Add(playhand.Item(i))
                            End If
                        Next
                    Next
                    If thrown.Count > 0 Then
                        used.Add(thrown)
                        For Each i In thrown
                            ' Each Remove fires playhand.ListChanged, so PlayerHandChanged
                            ' re-sorts the hand and rebuilds SelectedHand and the offset lists.
                            playhand.Remove(i)
                        Next
                        ' The turn advances before CardsThrowed is raised, so handlers already see
                        ' the next turn.
                        If AutoNextTurn Then
                            NextTurn()
                        End If
                        RaiseEvent CardsThrowed(thrown)
                    End If
                End If
            End If
            mdrag = False

            ' After a throw the lists were rebuilt with no selection, so every card returns to
            ' rest. After any other release, selected cards go back to selected height and drag
            ' offsets clear.
            For i = 0 To SelectedHand.Count - 1
                PlayerHandWantedX(i) = 0
                If SelectedHand(i) = 0 Then
                    PlayerHandWantedY(i) = 0
                Else
                    PlayerHandWantedY(i) = CardSelectedY
                End If
            Next
            t.Start()
        Else
            Dialog.CheckMouseUp(e)
        End If
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        ' Takes focus so the Shift handlers below receive key events.
        Me.Focus()
        If Not ShowingDialog Then
            Action1BC.CheckMouseClick(e)
            Action2BC.CheckMouseClick(e)
            Dim c = GetCardByPoint(e.X, e.Y)
            ' Selection changes only on the local player's turn (ct −1), with CanThrow set and no
            ' drag under way.
            If c <> -1 And Not mdrag And ct = -1 And CanThrow Then
                If e.Button = MouseButtons.Left Then
                    If SelectedHand(c) = 0 Then
                        ' Ranks run 1, 2, 3… in click order: with two cards selected, the next one
                        ' gets 3.
                        SelectedHand(c) = SelectedHand.Where(Function(x) x > 0).Count + 1
                        PlayerHandWantedY(c) = CardSelectedY
                        If GameSettings.PlaySounds Then
                            My.Computer.Audio.Play(My.Resources.DM_CGS_03, AudioPlayMode.Background)
                        End If
                    End If
                Else
                    ' Any other button deselects and closes the gap in the ranks. Deselecting rank
                    ' 2 of 1, 2, 3 turns 3 into 2, which keeps the order used for throwing and
                    ' drawing.
                    If SelectedHand(c) <> 0 Then
                        For i = 0 To SelectedHand.Count - 1
                            If SelectedHand(i) > SelectedHand(c) Then
                                SelectedHand(i) -= 1
                            End If
                        Next
                        SelectedHand(c) = 0
                        PlayerHandWantedY(c) = CardHoveredY
                        If GameSettings.PlaySounds Then
                            My.Computer.Audio.Play(My.Resources.DM_CGS_35, AudioPlayMode.Background)
                        End If
                    End If

                End If
                t.Start()
            End If
        Else
            Dialog.CheckMouseClick(e)
        End If
        MyBase.OnMouseClick(e)
    End Sub
    Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
        If Not ShowingDialog Then
            If e.KeyCode = Keys.ShiftKey Then
                PlayerList.Visible = True
            End If
        End If
        MyBase.OnKeyDown(e)
    End Sub
    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        If Not ShowingDialog Then
            If e.KeyCode = Keys.ShiftKey Then
                PlayerList.Visible = False
            End If
        End If
        MyBase.OnKeyUp(e)
    End Sub
End Class
