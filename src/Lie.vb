' Runs one client's side of the bluffing card game Lie on a shared Game control and keeps it in
' step with other clients through Lobby events. Deal shuffles and broadcasts a deck, and
' DealCardsEffect hands it out and strips four-of-a-kinds. GameSetTurn then lets the round opener
' pick a claimed value in the card dialog. Every throw, local through GameCardsThrowed or remote
' through the CardsThrowed event, goes through CardsThrowed, which grows the stack, checks for
' emptied hands and passes the turn on. A lie call, local or remote, is settled by CheckFault,
' gives the stack to the loser and starts a new round through WinRound. Players are indexed two
' ways, converted by LobbyToGame and GameToLobby: by lobby position, and by game position, where
' -1 is the local player and others count on from the seat after it.
Option Infer On

Partial Friend Class Lie
    Inherits Control

    ''' <summary>
    ''' The sort key is value times 10 plus suit, so a value byte of 5 with suit byte 2 gives 52;
    ''' cards group by value first as long as suit codes stay below 10.
    ''' </summary>
    Dim orderfunc As Func(Of PlayingCard, Integer) = Function(x As PlayingCard) CByte(x.Value) * 10 + CByte(x.Suit)

    Friend MainGame As Game

    ''' <summary>
    ''' One entry per lobby position: -1 while the player is still in, otherwise the finishing place
    ''' from 1 upward set by WinGame. A lost lie call puts a finished player back to -1.
    ''' </summary>
    Dim GameFinish As New List(Of Integer)
    ''' <summary>
    ''' One list per lobby position, filled only while DealCardsEffect finds four-of-a-kinds, then
    ''' cleared.
    ''' </summary>
    Dim PlayersCards As New List(Of List(Of PlayingCard))

    ''' <summary>
    ''' All cards thrown this round; the loser of a lie call takes them, and WinRound empties the
    ''' list.
    ''' </summary>
    Dim StackCards As New List(Of PlayingCard)
    ''' <summary>
    ''' The claimed card for the round; CheckFault compares only its Value. It is set by the dialog,
    ''' or by the first card of a remote opening throw.
    ''' </summary>
    Dim WantedCard As PlayingCard = Nothing
    ''' <summary>
    ''' -2 means the round has no throw yet and the opener must claim a value; otherwise it holds
    ''' the game position of the last thrower, with -1 for the local player.
    ''' </summary>
    Dim curwinning As Integer = -2

    Dim selcarddialog As SelectSingleCardDialogCode

    Protected Overrides Sub OnCreateControl()
        InitializeComponent()

        Game.Action1Text = ""
        Game.Action2Text = Translate.tr("Lie") & "!"
        Game.Action1Enabled = False
        Game.Action2Enabled = False
        Game.Action1Visible = False
        Game.AutoNextTurn = False
        Game.StackVisible = False
        Game.SetOrderFunction(orderfunc)

        selcarddialog = New SelectSingleCardDialogCode
        selcarddialog.Parent = Game
        selcarddialog.Size = New Size(1200, 650)
        selcarddialog.Center = True

        ' The dialog offers one card per value from Ace to King, all in the DisplayValue suit, so
        ' picking a claim picks only a value.
        For value As Byte = PlayingDeck.CardValue.Ace To PlayingDeck.CardValue.King
            selcarddialog.Cards.Add(PlayingDeck.AllCards.Find(Function(x) x.Suit = PlayingDeck.CardSuit.DisplayValue And CByte(x.Value) = value))
        Next

        ' Choosing a claim turns throwing back on, which GameSetTurn switched off for the opener.
        AddHandler selcarddialog.CardSelected, Sub(card)
                                                   WantedCard = card
                                                   Game.Invalidate()
                                                   Game.CanThrow = True
                                               End Sub

        MyBase.OnCreateControl()
        PlayersUpdated()
    End Sub

    ''' <summary>
    ''' Overloads hides the base method, so Game is repainted only when the call goes through a Lie
    ''' reference.
    ''' </summary>
    Public Overloads Sub BringToFront()
        MyBase.BringToFront()
        Game.Invalidate()
    End Sub

    ''' <summary>
    ''' Each AddHandler adds one more subscription, so a second call would handle every lobby event
    ''' twice.
    ''' </summary>
    Sub InitGameUpdater()
        BringToFront()


        AddHandler Lobby.LobbyGameUpdater.CardsThrowed, Sub(cards)
                                                            ' On an opening throw the sender put the claim first
                                                            ' (see GameCardsThrowed), so that card becomes
                                                            ' WantedCard and is removed before the real cards
                                                            ' are played.
                                                            If curwinning = -2 Then
                                                                WantedCard = cards.First
                                                                Game.ShowSingleCard = WantedCard
                                                                cards.RemoveAt(0)
                                                                Game.TurnThrow(cards)
                                                                CardsThrowed(cards)
                                                            Else
                                                                Game.TurnThrow(cards)
                                                                CardsThrowed(cards)
                                                            End If
                                                        End Sub
        AddHandler Lobby.LobbyGameUpdater.DealCards, Sub(cards, dealer) Deal(dealer, cards)
        AddHandler Lobby.LobbyGameUpdater.Fault, Sub(playerid) Fault(playerid)
        AddHandler Lobby.LobbyGameUpdater.PlayersChanged, AddressOf PlayersUpdated
        ' Another client reports cards it removed as four-of-a-kinds. The local player maps to -1
        ' and is skipped, because its own hand already changed where the removal happened.
        AddHandler Lobby.LobbyGameUpdater.RemoveCards, Sub(playerid, amount)
                                                           Dim gameplayer As Integer = LobbyToGame(playerid)
                                                           If gameplayer > -1 Then
                                                               Game.OtherHands(gameplayer) -= amount

                                                               If Game.OtherHands(gameplayer) = 0 Then
                                                                   WinGame(playerid)
                                                               End If
                                                           End If
                                                       End Sub
    End Sub
    Sub Deal(Dealer As Integer)
        ' The seed comes from the clock's millisecond, so only 1000 different shuffles can occur;
        ' sorting by a fresh random key per card gives the order.
        Dim random As New Random(My.Computer.Clock.LocalTime.Millisecond)
        Dim cards As List(Of PlayingCard) = PlayingDeck.StandardDeck.OrderBy(Function(x) random.Next).ToList
        ' The deck is broadcast before the local deal, so every client deals the same order.
        Lobby.DealCards(cards, Dealer)
        Deal(Dealer, cards)
    End Sub
    Friend Sub PlayersUpdated()
        ' One blank slot per other player first, then names are written by game position; the
        ' local player, mapping to -1, is skipped.
        Game.OtherPlayers.Clear()
        For i = 0 To Lobby.Players.Count - 2
            Game.OtherPlayers.Add("")
        Next

        For i As Integer = 0 To Lobby.Players.Count - 1
            Dim t As Integer = LobbyToGame(i)
            If Not t = -1 Then
                Game.OtherPlayers(t) = Lobby.Players(i).Name
            End If
        Next
    End Sub

    Private Sub GameCardsThrowed(Cards As List(Of PlayingCard)) Handles Game.CardsThrowed
        Game.Action1Enabled = False
        Game.Action2Enabled = False
        If curwinning = -2 Then
            ' On the opening throw the claim goes ahead of the thrown cards, and the remote
            ' CardsThrowed handler strips it off again.
            Dim sendcards As New List(Of PlayingCard) From {WantedCard}
            sendcards.AddRange(Cards)
            Lobby.TurnThrow(sendcards)
        Else
            Lobby.TurnThrow(Cards)
        End If
        CardsThrowed(Cards)
    End Sub
    Private Sub Fault() Handles Game.Action2
        ' With no throw this round there is nothing to challenge.
        If curwinning = -2 Then Return

        Lobby.FoundFault(Lobby.CurrentPlayer.Name)

        ' A lie: curwinning is the other player who threw, and they take the whole stack.
        If CheckFault() Then
            Game.OtherHands(curwinning) += StackCards.Count
            ' The liar may already have been given a place after emptying their hand; taking the
            ' stack puts them back in play.
            GameFinish(GameToLobby(curwinning)) = -1
            Game.TitleText = Translate.tr("Lie!")
            Game.DescriptionText = Lobby.Players(GameToLobby(curwinning)).Name & " " & Translate.tr("was telling a lie.")
            Game.ShowTitle(GameSettings.TitleShowTime)
            UpdateHierarchy()
            ' The player holding the turn opens the next round.
            curwinning = Game.Turn
            WinRound(curwinning)
        Else
            ' No lie: the local caller takes the stack into its own hand.
            For i = 0 To StackCards.Count - 1
                Game.PlayerHand.Add(StackCards(i))
            Next
            GameFinish(GameToLobby(-1)) = -1
            UpdateHierarchy()

            'BeginCard
            Dim amount As Integer = 0
            ' Each value held four times is removed. For example, 7♠ 7♥ in hand plus 7♣ 7♦ from
            ' the stack make amount 4; that is broadcast, and an emptied hand finishes the local
            ' player.
            For Value = PlayingDeck.CardValue.Ace To PlayingDeck.CardValue.King
                Dim ValueCount As Integer = 0
                For i = 0 To Game.PlayerHand.Count - 1
                    If Game.PlayerHand(i).Value = Value Then ValueCount += 1
                Next
                If ValueCount = 4 Then
                    amount += 4
                    For Suit = PlayingDeck.CardSuit.Spades To PlayingDeck.CardSuit.Diamonds
                        Game.PlayerHand.Remove(PlayingDeck.AllCards.Find(Function(x) x.Suit = Suit And x.Value = Value))
                    Next
                End If
            Next
            If amount > 0 Then
                Lobby.RemoveCards(amount)
                If Game.PlayerHand.Count = 0 Then WinGame(GameToLobby(-1))
            End If

            Game.TitleText = Translate.tr("Lie? ...")
            Game.DescriptionText = Translate.tr("That was not a lie.")
            Game.ShowTitle(GameSettings.TitleShowTime)
            ' curwinning is still the thrower, whose claim held, so they open the next round.
            WinRound(curwinning)
        End If

        Game.Invalidate()
    End Sub

    Private Sub Deal(Dealer As Integer, Cards As List(Of PlayingCard))
        Me.Visible = True
        Game.RefreshGame()
        Game.Action1Enabled = False
        Game.Action2Enabled = False

        ' Resets all hands, places and the stack before a new deal; one OtherHands slot per other
        ' player.
        Game.UsedCards.Clear()
        Game.PlayerHand.Clear()
        Game.OtherHands.Clear()
        Dim PlayerCount As Integer = Lobby.Players.Count
        GameFinish.Clear()
        Game.Players.Clear()
        StackCards.Clear()

        For i = 0 To PlayerCount - 1
            GameFinish.Add(-1)
            ' Player entries use the form name|place, with "-" while no place is set.
            Game.Players.Add(Lobby.Players(i).Name & "|-")
        Next

        For k = 0 To PlayerCount - 2
            Game.OtherHands.Add(0)
        Next

        DealCardsEffect(Dealer, Cards)
    End Sub

    Private Function GoNextTurn() As Integer
        ' Starts from the lobby position of the current turn and steps forward, wrapping at the
        ' end.
        Dim [next] As Integer = PreGetLastTurnPlayer()
        Dim find_next_player As Boolean = False
        Dim tried As Integer = 0
        While Not find_next_player
            tried += 1

            [next] += 1
            If [next] = Lobby.Players.Count Then [next] = 0

            If GameFinish([next]) < 0 Then
                find_next_player = True
            End If

            ' After two laps without finding an unfinished player, the round is closed and the
            ' turn goes to curwinning.
            If tried = Lobby.Players.Count * 2 Then
                WinRound(curwinning)
                Return [next]
            End If
        End While

        GameSetTurn(LobbyToGame([next]))
    End Function
    ''' <summary>
    ''' Lobby position to game position: with 4 players and the local one at 1, k=1 gives -1, k=2
    ''' gives 0, k=3 gives 1, and k=0 gives -2+4=2.
    ''' </summary>
    Private Function LobbyToGame(k As Integer) As Integer
        Dim count As Integer = Lobby.Players.Count
        Dim CurrentClientPos As Integer = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Dim t As Integer = k - CurrentClientPos - 1
        If t < -1 Then t += count
        If t >= count Then t -= count
        Return t
    End Function
    ''' <summary>
    ''' Inverse of LobbyToGame. With n=2, the local player at 1 and 4 players: (2+1+1+4) Mod 4 = 0.
    ''' Adding count keeps the dividend non-negative for n=-1.
    ''' </summary>
    Private Function GameToLobby(n As Integer)
        Dim count As Integer = Lobby.Players.Count
        Dim CurrentClientPos As Integer = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Return (n + 1 + CurrentClientPos + count) Mod count
    End Function
    Private Sub WinRound(PlayerTurn As Integer)

        ' A value below -1, such as the -2 marker for no thrower, leaves the round untouched.
        If PlayerTurn < -1 Then Return

        curwinning = -2
        StackCards.Clear()
        Game.ClearStack()
        GameSetTurn(PlayerTurn)
    End Sub

    Private Sub WinGame(Player As Integer)
        ' The new place is one above the highest place so far. GameFinish {-1,1,-1,2} gives place
        ' 3.
        Dim max As Integer = 0
        For i = 0 To GameFinish.Count - 1
            max = Math.Max(GameFinish(i), max)
        Next

        max += 1
        GameFinish(Player) = max
        UpdateHierarchy()

        Game.TitleText = Translate.tr("No cards left!")
        Game.DescriptionText = Lobby.Players(Player).Name & " " & Translate.tr("ended and at place") & " " & max & "."
        Game.ShowTitle(GameSettings.TitleShowTime)

        If GameSettings.PlaySounds Then PlayWinnerSound(max)

        'test if everybody has finished...
        Dim NobodyLeft As Boolean = True
        For i = 0 To GameFinish.Count - 1
            If GameFinish(i) = -1 Then
                NobodyLeft = False
            End If
        Next

        ' The game ends only when no entry is -1; the winner is the player at place 1.
        If NobodyLeft Then
            Me.Visible = False
            RaiseEvent EndGame(Lobby.Players(GameFinish.IndexOf(1)))
        End If
    End Sub
    Private Sub UpdateHierarchy()
        For i = 0 To Lobby.Players.Count - 1
            Game.Players(i) = Lobby.Players(i).Name & "|" & If(GameFinish(i) > 0, GameFinish(i), "-")
        Next
    End Sub
    ''' <summary>
    ''' A remote player called a lie. Player is not read; each client settles the call from its own
    ''' copy of the last pile.
    ''' </summary>
    Friend Sub Fault(Player As Integer)
        If CheckFault() Then
            ' The local player threw last and lied, so the stack and the four-of-a-kind check fall
            ' on the local hand.
            If curwinning = -1 Then
                For i = 0 To StackCards.Count - 1
                    Game.PlayerHand.Add(StackCards(i))
                Next

                'BeginCard
                Dim amount As Integer = 0
                For Value = PlayingDeck.CardValue.Ace To PlayingDeck.CardValue.King
                    Dim ValueCount As Integer = 0
                    For i = 0 To Game.PlayerHand.Count - 1
                        If Game.PlayerHand(i).Value = Value Then ValueCount += 1
                    Next
                    If ValueCount = 4 Then
                        amount += 4
                        For Suit = PlayingDeck.CardSuit.Spades To PlayingDeck.CardSuit.Diamonds
                            Game.PlayerHand.Remove(PlayingDeck.AllCards.Find(Function(x) x.Suit = Suit And x.Value = Value))
                        Next
                    End If
                Next
                If amount > 0 Then
                    Lobby.RemoveCards(amount)
                    If Game.PlayerHand.Count = 0 Then WinGame(GameToLobby(-1))
                End If

                Game.TitleText = Translate.tr("Lie!")
                Game.DescriptionText = Translate.tr("You were telling a lie!")
                Game.ShowTitle(GameSettings.TitleShowTime)
            Else
                ' Another player lied; only their card count rises.
                Game.OtherHands(curwinning) += StackCards.Count


                Game.TitleText = Translate.tr("Lie!")
                Game.DescriptionText = Lobby.Players(GameToLobby(curwinning)).Name & " " & Translate.tr("was telling a lie.")
                Game.ShowTitle(GameSettings.TitleShowTime)
            End If

            GameFinish(GameToLobby(curwinning)) = -1
            UpdateHierarchy()
            curwinning = Game.Turn
        Else
            ' No lie: the player holding the turn, who made the call, takes the stack. curwinning
            ' is unchanged, so the thrower opens the next round.
            Game.OtherHands(Game.Turn) += StackCards.Count
            GameFinish(GameToLobby(Game.Turn)) = -1
            UpdateHierarchy()

            Game.TitleText = Translate.tr("Lie? ...")
            Game.DescriptionText = Lobby.Players(GameToLobby(Game.Turn)).Name & " " & Translate.tr("was not telling a lie.")
            Game.ShowTitle(GameSettings.TitleShowTime)
        End If

        WinRound(curwinning)
        Game.Invalidate()
    End Sub

    ''' <summary>
    ''' True when the last pile holds any card that is neither the claimed value nor a Joker. With a
    ''' claim of 7, {7, Joker} is false and {7, 9} is true. Any exception, such as Last on an empty
    ''' UsedCards, also counts as a lie.
    ''' </summary>
    Private Function CheckFault() As Boolean
        Try
            If Not WantedCard Is Nothing Then
                For Each x In Game.UsedCards.Last
                    If Not (x.Value = WantedCard.Value) And Not (x.Value = PlayingDeck.CardValue.Joker) Then
                        Return True
                    End If
                Next
            End If
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Lobby position of the player holding the turn, by the same formula as GameToLobby.
    ''' </summary>
    Private Function PreGetLastTurnPlayer() As Integer
        Dim count As Integer = Lobby.Players.Count
        Dim CurrentClientPos As Integer = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Return (Game.Turn + CurrentClientPos + 1 + count) Mod count
    End Function
    Private Function GetLastTurnPlayer() As Integer
        Dim count As Integer = Lobby.Players.Count
        Dim CurrentClientPos As Integer = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Return (Game.Turn + CurrentClientPos + count) Mod count

    End Function

    Private Function GetCardValue(Value As PlayingDeck.CardValue) As Integer
        If Value = PlayingDeck.CardValue.Ace Then
            Return PlayingDeck.CardValue.King + 1
        ElseIf Value = PlayingDeck.CardValue.Joker Then
            Return PlayingDeck.CardValue.King + 2
        Else
            Return CInt(Value)
        End If
    End Function

    Private Function IsBeginCard(Card As PlayingCard) As Boolean
        ' Whoever is dealt the Four of Clubs opens the first round.
        If Card.Value = PlayingDeck.CardValue.Four And Card.Suit = PlayingDeck.CardSuit.Clubs Then
            Return True
        End If
        Return False
    End Function

    Public Event EndGame(Winner As Card_Server.Player)

    Private Async Sub DealCardsEffect(Dealer As Integer, Cards As List(Of PlayingCard))
        Game.Action1Text = Translate.tr("")
        Game.Action2Text = Translate.tr("Lie") & "!"
        PlayersCards.Clear()

        For t = 0 To Lobby.Players.Count - 1
            PlayersCards.Add(New List(Of PlayingCard))
        Next

        'Wacht tot de laatste speler zijn/haar kaarten heeft, en anders verwijder dan de knop.
        Game.CanThrow = False

        Dim PlayerCount As Integer = Lobby.Players.Count
        Dim CurrentClientPos As Integer = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        ' LocalSlot is the card index, modulo the player count, that lands on the local player.
        ' With 4 players, dealer 2 and the local player at 0, it is (4-2+0-1) Mod 4 = 1, and card
        ' 1 goes to (1+2+1) Mod 4 = 0.
        Dim LocalSlot As Integer = (PlayerCount - Dealer + CurrentClientPos - 1) Mod PlayerCount
        If LocalSlot < 0 Then LocalSlot += PlayerCount

        Dim animationTime As Integer = 250

        ' Stays -1 when no other player gets the Four of Clubs, so the local player opens.
        Dim BeginPlayer As Integer = -1
        For t = 0 To Cards.Count - 1
            ' Dealing starts at the seat after the dealer and goes round-robin.
            PlayersCards((t + Dealer + 1) Mod PlayerCount).Add(Cards(t))
            If t Mod PlayerCount = LocalSlot Then
                If GameSettings.ShowDealEffect Then
                    Game.DealCard(-1)

                    If GameSettings.PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_40, AudioPlayMode.Background)

                    Await Task.Delay(animationTime)
                End If

                Game.PlayerHand.Add(Cards(t))

                If IsBeginCard(Cards(t)) Then BeginPlayer = -1
            Else
                ' Equals LobbyToGame of the receiving seat, (t+Dealer+1)-pos-1, wrapped into
                ' range.
                Dim relative_position As Integer = ((t + Dealer) Mod PlayerCount - CurrentClientPos)
                If relative_position < 0 Then
                    relative_position += PlayerCount
                End If

                If GameSettings.ShowDealEffect Then
                    Game.DealCard(relative_position)

                    If GameSettings.PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_40, AudioPlayMode.Background)

                    Await Task.Delay(animationTime)
                End If

                Game.OtherHands(relative_position) += 1

                If IsBeginCard(Cards(t)) Then BeginPlayer = relative_position
            End If
        Next

        ' Every client strips four-of-a-kinds for all players from its own copy of the deal, so
        ' nothing is broadcast here.
        For i As Integer = 0 To PlayersCards.Count - 1
            For Value = PlayingDeck.CardValue.Ace To PlayingDeck.CardValue.King
                Dim Count As Integer = 0
                For t = 0 To PlayersCards(i).Count - 1
                    If PlayersCards(i)(t).Value = Value Then Count += 1
                Next

                If Count = 4 Then
                    Dim GamePlayer As Integer = LobbyToGame(i)
                    If GamePlayer = -1 Then
                        For Suit = PlayingDeck.CardSuit.Spades To PlayingDeck.CardSuit.Diamonds
                            Game.PlayerHand.Remove(PlayingDeck.AllCards.Find(Function(x) x.Suit = Suit And x.Value = Value))
                        Next
                    Else
                        Game.OtherHands(GamePlayer) -= 4
                    End If
                End If
            Next
        Next

        ' A Joker stands as the claim until the opener picks one; no check runs before then,
        ' because curwinning is -2.
        WantedCard = PlayingDeck.StandardDeck.Find(Function(x) x.Value = PlayingDeck.CardValue.Joker)

        ' Throwing is enabled before the turn is set, so that GameSetTurn can keep it off until
        ' the opener has chosen a claim.
        Game.CanThrow = True

        GameSetTurn(BeginPlayer)

        PlayersCards.Clear()
        ' Runs after the turn is set; the local deal lists are no longer needed.
        Await Lobby.CurrentPlayer.deal_cards_animation_completed()
    End Sub

    Private Async Sub CardsThrowed(Cards As List(Of PlayingCard))

        StackCards.AddRange(Cards)
        ' Game.Turn still points at the thrower here, because AutoNextTurn is off.
        curwinning = Game.Turn

        If Game.Turn = -1 Then
            ' A place given for an empty hand is provisional; a successful lie call resets it to
            ' -1.
            If Game.PlayerHand.Count = 0 Then WinGame(PreGetLastTurnPlayer)
        ElseIf Game.OtherHands(Game.Turn) = 0 Then
            WinGame(PreGetLastTurnPlayer)
        End If

        'should we check win game
        Dim count = 0
        Dim [next] As Integer = -1
        ' Counts the other players still holding cards; [next] ends as the last of them.
        For n = 0 To Game.OtherHands.Count - 1
            If Game.OtherHands(n) > 0 Then
                [next] = n
                count += 1
            End If
        Next

        Dim playertriggerwin As Integer = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)

        ' Only the local player still holds cards, so it gets one chance to call a lie before the
        ' last throw stands.
        If count = 0 And Game.PlayerHand.Count > 0 Then
            Game.TitleText = Translate.tr("Game finished") & ","
            Game.DescriptionText = Translate.tr("fault or not?")
            Game.ShowTitle(GameSettings.TitleShowTime)
            Game.Action1Enabled = False
            Game.Action2Enabled = True
            Await Task.Delay(GameSettings.TitleShowTime)
            ' A lie called during the delay can hand the stack back to another player.
            If Not Game.OtherHands.Any(Function(x) x > 0) Then WinGame(playertriggerwin)
        ElseIf count = 1 And Game.PlayerHand.Count = 0 Then
            Dim PlayerCount As Integer = Lobby.Players.Count
            ' Lobby position of the one other player left holding cards, by the GameToLobby
            ' formula.
            Dim BeginPlayer = [next] + playertriggerwin + 1 + PlayerCount
            BeginPlayer = BeginPlayer Mod PlayerCount
            MainGame.ShowNotification(Translate.tr("Waiting for other players..."))
            Await Task.Delay(GameSettings.TitleShowTime * 1.5)
            If Game.PlayerHand.Count = 0 And Game.OtherHands.Where(Function(x) x > 0).Count = 1 Then WinGame(BeginPlayer)
        End If

        ' Passes the turn to the next unfinished player, or closes the round after two empty laps.
        GoNextTurn()

        Game.ShowSingleCard = WantedCard

    End Sub

    ''' <summary>
    ''' As an Async Sub it returns to its caller at the first Await. For a local opener,
    ''' Game.SetTurn runs only after UpdateTime, once the caller's remaining code has run.
    ''' </summary>
    Private Async Sub GameSetTurn(n As Integer)
        If n = -1 Then
            ' The Lie button is offered only once a pile exists to check.
            If Game.UsedCards.Count > 0 Then
                Game.Action1Enabled = True
                Game.Action2Enabled = True
            End If

            If GameSettings.PlaySounds Then My.Computer.Audio.Play(GameSettings.SoundYourTurn, AudioPlayMode.Background)
            If curwinning = -2 Then
                Game.CanThrow = False
                Await Task.Delay(GameSettings.UpdateTime)
                Game.ShowDialog(selcarddialog)
            End If
        Else
            Game.Action1Enabled = False
            Game.Action2Enabled = False
            If GameSettings.PlaySounds Then My.Computer.Audio.Play(GameSettings.SoundOtherTurn, AudioPlayMode.Background)
        End If

        Game.SetTurn(n)
    End Sub

    Private Async Sub PlayWinnerSound(m As Integer)
        Await Task.Delay(500)

        ' Sound by place. With 5 players, place 1 gets the first sound, places 2 and 3 the second,
        ' place 4 the third and place 5 the last.
        If m = 1 Then
            My.Computer.Audio.Play(My.Resources.DM_CGS_12, AudioPlayMode.Background)
        ElseIf m < Lobby.Players.Count - 1 Then
            My.Computer.Audio.Play(My.Resources.DM_CGS_26, AudioPlayMode.Background)
        ElseIf m = Lobby.Players.Count - 1 Then
            My.Computer.Audio.Play(My.Resources.DM_CGS_25, AudioPlayMode.Background)
        ElseIf m = Lobby.Players.Count Then
            My.Computer.Audio.Play(My.Resources.DM_CGS_11, AudioPlayMode.Background)
        End If
    End Sub

End Class
