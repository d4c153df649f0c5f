' Runs the President card game on the shared Game board: it deals a shuffled deck, tracks each
' seat's passes, finishing place, fault points and rank, and decides who plays next. Local throws,
' passes and fault calls are sent to the Lobby and then applied locally. The same actions arriving
' through the Lobby's updater events go through the same private handlers, so both sources share
' one path through the bookkeeping. Two index spaces coexist: per-player lists are in lobby order,
' while Game, turns and curwinning use game order relative to the local seat (-1 is the local
' player, 0 the next seat), and LobbyToGame and GameToLobby convert between the two. A deal resets
' the per-deal lists, animates dealing, swaps cards according to the previous game's ranks and
' hands the turn to the holder of the three of clubs; a throw is judged only when someone calls a
' fault.
Imports Card_Server

Partial Friend Class President
    Inherits Control

    ''' <summary>
    ''' Sort key for hands. Ace, Two and Joker are lifted to 14, 15 and 16 so they rank above every
    ''' other value, and the value is scaled by 10 with the suit added so the suit only breaks ties
    ''' between equal values. For example, an Ace whose suit enum value is 2 gets 142. The same key
    ''' is given to Game in OnCreateControl and used to sort hands before the card exchange.
    ''' </summary>
    Dim orderfunc As Func(Of PlayingCard, Integer) = Function(x) CInt(If(x.Value = PlayingDeck.CardValue.Ace, 14, If(x.Value = PlayingDeck.CardValue.Two, 15, If(x.Value = PlayingDeck.CardValue.Joker, 16, x.Value))) * 10 + x.Suit)

    Friend MainGame As Game

    ''' <summary>
    ''' Counts rounds won in the current deal; while it is 0, CheckFault requires the first throw to
    ''' contain the three of clubs.
    ''' </summary>
    Dim RoundNumber As Integer = 0

    ''' <summary>
    ''' Current rank of each player, in lobby order; rebuilt by UpdateHierarchy after every finish
    ''' or fault.
    ''' </summary>
    Dim GameHierarchy As New List(Of Hierarchy)
    ''' <summary>
    ''' Ranks copied when a game fully ends. DealCardsEffect only runs the card exchange when this
    ''' holds one entry per player, so clearing it skips the next exchange.
    ''' </summary>
    Dim PrevGameHierarchy As New List(Of Hierarchy)
    ''' <summary>
    ''' Lobby indices ordered from best to worst by UpdateHierarchy's sort key.
    ''' </summary>
    Dim GameHierarchyIndex As New List(Of Integer)
    ''' <summary>
    ''' Fault penalty per lobby seat; each fault adds a doubling amount, and Integer.MaxValue marks
    ''' the UltraShit case.
    ''' </summary>
    Dim GameFaultPoints As New List(Of Long)
    ''' <summary>
    ''' Per lobby seat state inside the current round; a round ends once no seat is left at None.
    ''' </summary>
    Dim RoundStats As New List(Of RoundStat)
    ''' <summary>
    ''' Finishing place per lobby seat: -1 still playing, 0 finished with fault points or faulted
    ''' after finishing, and 1, 2, 3 and so on for clean finishes in order.
    ''' </summary>
    Dim GameFinish As New List(Of Integer)
    ''' <summary>
    ''' Number of faults in this deal minus one; Deal sets it to -1 so the first fault is worth 2^0
    ''' = 1.
    ''' </summary>
    Dim Faults As Integer = -1
    ''' <summary>
    ''' Hands by lobby seat, filled only while DealCardsEffect computes the exchange and cleared at
    ''' its end.
    ''' </summary>
    Dim PlayersCards As New List(Of List(Of PlayingCard))
    ''' <summary>
    ''' Game index of the seat whose throw currently leads the round; -1 is the local player. The
    ''' starting value -2 is ignored by WinRound, so no round can be won before anyone throws.
    ''' </summary>
    Dim curwinning As Integer = -2

    ''' <summary>
    ''' Higher values are better ranks; PlayWinnerSound relies on this ordering with its Is &gt;=
    ''' test.
    ''' </summary>
    Enum Hierarchy As Byte
        President = 5
        VicePresident = 4
        Civilian = 3
        ViceShit = 2
        Shit = 1
        UltraShit = 0
    End Enum

    ''' <summary>
    ''' Passed and Winning both take a seat out of the None set that GoNextTurn searches for the
    ''' next player.
    ''' </summary>
    Enum RoundStat
        Passed = -1
        None = 0
        Winning = 1
    End Enum

    ''' <summary>
    ''' Sets up the action buttons as Pass and Fault, both disabled until a turn arrives. Turning
    ''' AutoNextTurn off leaves turn changes to this class through GameSetTurn, and handing
    ''' orderfunc to Game makes the hand ordering match the exchange logic.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        InitializeComponent()
        Game.Action1Text = Translate.tr("Pass")
        Game.Action2Text = Translate.tr("Fault")
        Game.Action1Enabled = False
        Game.Action2Enabled = False
        Game.AutoNextTurn = False
        Game.SetOrderFunction(orderfunc)
        MyBase.OnCreateControl()
        PlayersUpdated()
    End Sub

    ''' <summary>
    ''' Shadows the base method so the Game board is also repainted when this control is raised.
    ''' </summary>
    Overloads Sub BringToFront()
        MyBase.BringToFront()
        Game.Invalidate()
    End Sub

    ''' <summary>
    ''' Subscribes the remote-action handlers. Each one mirrors a local action: the board is updated
    ''' through Game first, then the same bookkeeping as the local path runs. Clearing
    ''' PrevGameHierarchy means the first deal after this skips the card exchange.
    ''' </summary>
    Public Sub InitGameUpdater()
        BringToFront()
        PrevGameHierarchy.Clear()
        AddHandler Lobby.LobbyGameUpdater.CardsThrowed, Sub(cards As List(Of PlayingCard))
                                                            Game.TurnThrow(cards)
                                                            CardsThrowed(cards)
                                                        End Sub
        AddHandler Lobby.LobbyGameUpdater.CardsPassed, Sub()
                                                           Game.TurnPass()
                                                           TurnPassed()
                                                       End Sub
        AddHandler Lobby.LobbyGameUpdater.DealCards, Sub(cards As List(Of PlayingCard), dealer As Integer)
                                                         Deal(dealer, cards)
                                                     End Sub
        AddHandler Lobby.LobbyGameUpdater.Fault, Sub(playerid As Integer)
                                                     Fault(playerid)
                                                 End Sub
        AddHandler Lobby.LobbyGameUpdater.PlayersChanged, Sub()
                                                              PlayersUpdated()
                                                          End Sub
    End Sub

    ''' <summary>
    ''' Host-side deal: shuffles, broadcasts the exact card order to the lobby and then deals
    ''' locally, so every client distributes cards from one shared order.
    ''' </summary>
    Public Sub Deal(Dealer As Integer)
        Dim cards As List(Of PlayingCard)
        Using rng = System.Security.Cryptography.RandomNumberGenerator.Create()
            Dim buffer(7) As Byte
            ' OrderBy evaluates the key once per card, so each card gets its own random 64-bit key
            ' from the cryptographic generator and the resulting order is a shuffle.
            cards = PlayingDeck.StandardDeck.OrderBy(Function(x)
                                                         rng.GetBytes(buffer)
                                                         Return BitConverter.ToUInt64(buffer, 0)
                                                     End Function).ToList
        End Using
        Lobby.DealCards(cards, Dealer)
        Deal(Dealer, cards)
    End Sub

    Public Sub ResetPrevPlayerHierarchy()
        PrevGameHierarchy.Clear()
    End Sub

    ''' <summary>
    ''' Rebuilds the opponent name slots in game order: there are player count minus one slots, one
    ''' per seat other than the local player.
    ''' </summary>
    Friend Sub PlayersUpdated()
        Game.OtherPlayers.Clear()
        For i = 0 To Lobby.Players.Count - 2
            Game.OtherPlayers.Add("")
        Next
        For i = 0 To Lobby.Players.Count - 1
            Dim p = LobbyToGame(i)
            ' The local player maps to -1 and has no slot, so it is skipped.
            If p <> -1 Then Game.OtherPlayers(p) = Lobby.Players(i).Name
        Next
    End Sub

    ''' <summary>
    ''' Local throw: the actions are disabled because the turn is ending, the lobby is told, and the
    ''' same bookkeeping as a remote throw runs.
    ''' </summary>
    Private Sub GameCardsThrowed(Cards As List(Of PlayingCard)) Handles Game.CardsThrowed
        Game.Action1Enabled = False
        Game.Action2Enabled = False
        Lobby.TurnThrow(Cards)
        Me.CardsThrowed(Cards)
    End Sub

    ''' <summary>
    ''' Local pass, mirrored by the CardsPassed lobby event, which calls Game.TurnPass before the
    ''' same TurnPassed.
    ''' </summary>
    Private Sub GameTurnPassed() Handles Game.Action1
        Lobby.TurnPass()
        Me.TurnPassed()
    End Sub

    ''' <summary>
    ''' The local player calls a fault. If CheckFault confirms the last throw breaks a rule, the
    ''' last thrower (curwinning, turned into a lobby index) is penalised; otherwise the accuser is.
    ''' </summary>
    Private Sub Fault() Handles Game.Action2
        Lobby.FoundFault(Lobby.CurrentPlayer.Name)
        If Me.CheckFault() Then
            MakeShit(GameToLobby(curwinning))
        Else
            MakeShit(Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name))
        End If
    End Sub

#Region "Deal Cards"

    Public Event EndGame(Winner As Player)

    ''' <summary>
    ''' Resets every per-deal list to one entry per lobby player: everyone starts Civilian,
    ''' unfinished, without fault points and at None. The deal animation then fills the hands.
    ''' </summary>
    Private Sub Deal(Dealer As Integer, Cards As List(Of PlayingCard))
        Visible = True
        ' Starting at -1 makes the first fault of the deal add 2^0 = 1 point.
        Faults = -1
        Game.RefreshGame()
        Game.Action1Enabled = False
        Game.Action2Enabled = False
        Game.UsedCards.Clear()
        Game.PlayerHand.Clear()
        Game.OtherHands.Clear()
        Dim countplayers = Lobby.Players.Count
        ' Restarting at 0 makes CheckFault demand the three of clubs in the opening throw again.
        RoundNumber = 0
        GameHierarchy.Clear()
        GameHierarchyIndex.Clear()
        GameFinish.Clear()
        GameFaultPoints.Clear()
        Game.Players.Clear()
        RoundStats.Clear()
        For i = 0 To countplayers - 1
            GameHierarchy.Add(Hierarchy.Civilian)
            GameHierarchyIndex.Add(i)
            GameFinish.Add(-1)
            Game.Players.Add(Lobby.Players(i).Name & "|" & Translate.tr([Enum].GetName(GetType(Hierarchy), Hierarchy.Civilian)))
            RoundStats.Add(RoundStat.None)
            GameFaultPoints.Add(0)
        Next
        ' One hand-size counter per opponent, filled one card at a time by DealCardsEffect.
        For i = 0 To countplayers - 2
            Game.OtherHands.Add(0)
        Next
        ' DealCardsEffect is Async Sub, so this call returns as soon as the first delay starts and
        ' the deal keeps running in the background.
        DealCardsEffect(Dealer, Cards)
    End Sub

    ''' <summary>
    ''' Marks the seat whose turn it is as Passed. Once no seat is at None, the leader wins the
    ''' round; otherwise play moves on.
    ''' </summary>
    Private Sub TurnPassed()
        RoundStats(PreGetLastTurnPlayer) = RoundStat.Passed
        If Not RoundStats.Contains(RoundStat.None) Then
            WinRound(curwinning)
        Else
            GoNextTurn()
        End If
    End Sub

    ''' <summary>
    ''' Go to the next turn then return then next player on the turn
    ''' </summary>
    ''' <returns>If -1 is returned the round has already been won.</returns>
    Private Function GoNextTurn() As Integer
        ' Walks seats in lobby order from the current turn and wraps at the end, looking for one
        ' that is still at None and has not finished. Winning and Passed seats are skipped.
        If Not RoundStats.Contains(RoundStat.None) Then
            WinRound(curwinning)
            Return GameToLobby(curwinning)
        Else
            Dim NextPlayerTurn = PreGetLastTurnPlayer()
            Dim found As Boolean = False
            Dim foundpassed As Boolean = False
            Dim safecheck As Integer = 0
            While Not found
                safecheck += 1
                NextPlayerTurn += 1
                If NextPlayerTurn = RoundStats.Count Then NextPlayerTurn = 0
                If RoundStats(NextPlayerTurn) = RoundStat.None And GameFinish(NextPlayerTurn) < 0 Then found = True
                ' After two full laps with no playable seat, a second scan looks for an unfinished
                ' seat that has passed. If one exists, the round is closed in favour of curwinning
                ' and that seat is returned; if none exists, -1 is returned.
                If safecheck = RoundStats.Count * 2 Then
                    NextPlayerTurn = PreGetLastTurnPlayer()
                    safecheck = 0
                    While Not foundpassed
                        safecheck += 1
                        NextPlayerTurn += 1
                        If NextPlayerTurn = RoundStats.Count Then NextPlayerTurn = 0
                        If RoundStats(NextPlayerTurn) = RoundStat.Passed And GameFinish(NextPlayerTurn) < 0 Then foundpassed = True
                        If safecheck = RoundStats.Count * 2 Then
                            Return -1
                        End If
                    End While
                    WinRound(curwinning)
                    Return NextPlayerTurn
                End If
            End While
            ' Converts the found lobby seat to game order before handing it the turn.
            GameSetTurn(LobbyToGame(NextPlayerTurn))
        End If
    End Function

    ''' <summary>
    ''' n is a game index. On the local turn, Pass and Fault are enabled only when the stack already
    ''' holds a throw, so the round opener must throw instead of passing.
    ''' </summary>
    Private Sub GameSetTurn(n As Integer)
        If n = -1 Then
            If Game.UsedCards.Count > 0 Then
                Game.Action1Enabled = True
                Game.Action2Enabled = True
            End If
            If GameSettings.PlaySounds Then My.Computer.Audio.Play(GameSettings.SoundYourTurn, AudioPlayMode.Background)
        Else
            Game.Action1Enabled = False
            Game.Action2Enabled = False
            If GameSettings.PlaySounds Then My.Computer.Audio.Play(GameSettings.SoundOtherTurn, AudioPlayMode.Background)
        End If
        Game.SetTurn(n)
    End Sub

#End Region

    ''' <summary>
    ''' Converts lobby order to game order, relative to the local seat p. With 4 players and p = 1:
    ''' lobby 1 gives -1 (local), lobby 2 gives 0, lobby 3 gives 1, and lobby 0 gives -2, which
    ''' wraps to 2.
    ''' </summary>
    Private Function LobbyToGame(k As Integer) As Integer
        Dim cp = Lobby.Players.Count
        Dim p = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Dim z = k - p - 1
        If z < -1 Then z += cp
        If z >= cp Then z -= cp
        Return z
    End Function

    ''' <summary>
    ''' Inverse of LobbyToGame. With 4 players and p = 1, game index -1 gives (-1+1+1+4) Mod 4 = 1
    ''' and game index 2 gives 0.
    ''' </summary>
    Private Function GameToLobby(n As Integer)
        Dim cp = Lobby.Players.Count
        Dim p = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Return (n + 1 + p + cp) Mod cp
    End Function

    ''' <summary>
    ''' Player is a lobby index. Each fault in the deal doubles the penalty: the first adds 1, the
    ''' second 2, the third 4. Later faults therefore always outweigh all earlier ones together, and
    ''' no two faulted players can tie.
    ''' </summary>
    Private Sub MakeShit(Player As Integer)
        Faults += 1
        GameFaultPoints(Player) += 2 ^ Faults
        ' A player who already finished keeps a finished state but loses the place, dropping to 0;
        ' a player still playing stays at -1.
        If GameFinish(Player) > 0 Then GameFinish(Player) = 0
        UpdateHierarchy()
        Game.TitleText = Translate.tr([Enum].GetName(GetType(Hierarchy), Me.GameHierarchy(Player)))
        Game.DescriptionText = Lobby.Players(Player).Name & " " & Translate.tr("made a mistake and is now") & " " & Translate.tr([Enum].GetName(GetType(Hierarchy), Me.GameHierarchy(Player)).ToLower & ".")
        Game.ShowTitle(GameSettings.TitleShowTime)
    End Sub

    ''' <summary>
    ''' PlayerTurn is a game index. Values below -1 mean nobody has thrown yet, so nothing happens.
    ''' Otherwise the stack is cleared, every seat becomes playable again and the leader opens the
    ''' next round.
    ''' </summary>
    Private Sub WinRound(PlayerTurn As Integer)
        If PlayerTurn < -1 Then Exit Sub
        RoundNumber += 1
        Game.ClearStack()
        For i = 0 To RoundStats.Count - 1
            RoundStats(i) = RoundStat.None
        Next
        GameSetTurn(PlayerTurn)
    End Sub

    ''' <summary>
    ''' Player is a lobby index. A clean finisher takes the next place after the highest one so far,
    ''' while a player with fault points is parked at 0 and ranks by points instead.
    ''' </summary>
    Private Sub WinGame(Player As Integer, Optional CardsLeft As Integer = 0)
        ' Counted before this player's own GameFinish changes, so it holds how many others had
        ' already finished.
        Dim fincount As Integer = 0
        For i = 0 To GameFinish.Count - 1
            If GameFinish(i) > -1 Then fincount += 1
        Next
        If GameFaultPoints(Player) = 0 Then
            Dim maxdegree As Integer = 0
            For i = 0 To GameFinish.Count - 1
                maxdegree = Math.Max(GameFinish(i), maxdegree)
            Next
            maxdegree += 1
            GameFinish(Player) = maxdegree
        Else
            GameFinish(Player) = 0
        End If
        UpdateHierarchy()
        ' When the last player left ends as Shit still holding five or more cards, the points are
        ' set to Integer.MaxValue so UpdateHierarchy makes them UltraShit.
        If fincount = GameFinish.Count - 1 AndAlso GameHierarchy(Player) = Hierarchy.Shit And CardsLeft >= 5 Then
            GameFaultPoints(Player) = Integer.MaxValue
            UpdateHierarchy()
        End If
        Game.TitleText = Translate.tr([Enum].GetName(GetType(Hierarchy), Me.GameHierarchy(Player)))
        Game.DescriptionText = Lobby.Players(Player).Name & " " & Translate.tr("ended and is") & " " & Translate.tr([Enum].GetName(GetType(Hierarchy), Me.GameHierarchy(Player)).ToLower & ".")
        Game.ShowTitle(GameSettings.TitleShowTime)
        If GameSettings.PlaySounds Then PlayWinnerSound(GameHierarchy(Player))
        Dim finished As Boolean = True
        For i = 0 To GameFinish.Count - 1
            If GameFinish(i) = -1 Then finished = False
        Next
        ' The game ends only when no seat is left at -1. The final ranks are saved for the next
        ' deal's exchange, and the winner passed to EndGame is the player ranked President.
        If finished Then
            Visible = False
            PrevGameHierarchy.Clear()
            For i = 0 To GameHierarchy.Count - 1
                PrevGameHierarchy.Add(GameHierarchy(i))
            Next
            RaiseEvent EndGame(Lobby.Players(GameHierarchy.IndexOf(Hierarchy.President)))
        End If
    End Sub

    ''' <summary>
    ''' Lower sort keys rank higher: fault points times 10 plus the finish place, with 9 for players
    ''' still playing. A clean first finisher scores 1, a clean player still playing 9, and a player
    ''' with 1 fault point still playing 19, so any fault ranks below every clean player.
    ''' </summary>
    Private Sub UpdateHierarchy()
        GameHierarchyIndex = GameHierarchyIndex.OrderBy(Function(x) GameFaultPoints(x) * 10 + If(GameFinish(x) = -1, 9, GameFinish(x))).ToList
        For i = 0 To GameHierarchyIndex.Count - 1
            GameHierarchy(GameHierarchyIndex(i)) = Hierarchy.Civilian
            ' Select Case takes the first matching case. With 3 players, index 1 matches Case 1,
            ' so that seat can be VicePresident but never ViceShit. Top ranks need a finish, while
            ' bottom ranks need a finish or a fault.
            Select Case i
                Case 0
                    If GameFinish(GameHierarchyIndex(i)) >= 0 Then GameHierarchy(GameHierarchyIndex(i)) = Hierarchy.President
                Case 1
                    If GameFinish(GameHierarchyIndex(i)) >= 0 Then GameHierarchy(GameHierarchyIndex(i)) = Hierarchy.VicePresident
                Case GameHierarchyIndex.Count - 2
                    If GameFaultPoints(GameHierarchyIndex(i)) > 0 Or GameFinish(GameHierarchyIndex(i)) >= 0 Then GameHierarchy(GameHierarchyIndex(i)) = Hierarchy.ViceShit
                Case GameHierarchyIndex.Count - 1
                    If GameFaultPoints(GameHierarchyIndex(i)) > 0 Or GameFinish(GameHierarchyIndex(i)) >= 0 Then GameHierarchy(GameHierarchyIndex(i)) = Hierarchy.Shit
                    If GameFaultPoints(GameHierarchyIndex(i)) = Integer.MaxValue Then GameHierarchy(GameHierarchyIndex(i)) = Hierarchy.UltraShit
            End Select
        Next
        For i = 0 To GameHierarchy.Count - 1
            ' Refreshes each board label as name and translated rank, joined by a pipe.
            Game.Players(i) = Lobby.Players(i).Name & "|" & Translate.tr([Enum].GetName(GetType(Hierarchy), Me.GameHierarchy(i)))
        Next
    End Sub

    ''' <param name="Player">Lobby player order</param>
    Friend Sub Fault(Player As Integer)
        ' Same resolution as the local Fault handler, except the accuser comes from the lobby
        ' event.
        If Me.CheckFault() Then
            MakeShit(GameToLobby(curwinning))
        Else
            MakeShit(Player)
        End If
    End Sub

    ''' <summary>
    ''' Judges the most recent throw on the stack and returns True when it breaks a rule. Any
    ''' exception raised while checking also counts as a fault, and an empty stack never does.
    ''' </summary>
    Private Function CheckFault() As Boolean
        Dim UsedCards = Game.UsedCards
        If UsedCards.Count = 0 Then Return False
        Dim LastJokers = UsedCards.Last.Where(Function(x) x.Value = PlayingDeck.CardValue.Joker).ToList
        Try
            ' Single throws unless the opening throw of the deal contains exactly one three of
            ' clubs; the exception lands in the Catch block and makes the throw a fault.
            If RoundNumber = 0 And UsedCards.Count = 1 Then
                UsedCards(0).Single(Function(x) IsBeginCard(x))
            End If

            ' A joker may not open a round.
            If UsedCards.Count = 1 And LastJokers.Count > 0 Then Return True

            ' Collects the suit parity (1 or 2) of up to the last throw's size plus 3 cards,
            ' newest first. It then scans them oldest to newest, counting runs of equal parity.
            If LastJokers.Count = 0 Then
                Dim totalfoundbegin As Integer = 0
                Dim MaxC As Integer = UsedCards.Last.Count + 3
                Dim Totalcall As Integer = 0
                Dim cards As New List(Of Integer)(10)
                For i = UsedCards.Count - 1 To 0 Step -1
                    For j = UsedCards(i).Count - 1 To 0 Step -1
                        totalfoundbegin += 1
                        Totalcall = 1
                        If UsedCards(i)(j).Suit Mod 2 = 0 Then Totalcall = 2
                        cards.Add(Totalcall)
                        If totalfoundbegin = MaxC Then Exit For
                    Next
                    If totalfoundbegin = MaxC Then Exit For
                Next
                totalfoundbegin = 1
                Totalcall = 0
                For i = cards.Count - 1 To 0 Step -1
                    If Totalcall = 0 Then
                        Totalcall = cards(i)
                        Continue For
                    End If
                    If Totalcall = cards(i) Then
                        totalfoundbegin += 1
                        Continue For
                    Else
                        ' A run of exactly three equal parities followed by a change is a fault.
                        ' For example, with a single card thrown, parities 1,1,1,2 from oldest to
                        ' newest return True. The run that reaches the newest card is never
                        ' tested.
                        If totalfoundbegin = 3 Then Return True
                        totalfoundbegin = 1
                        Totalcall = cards(i)
                    End If
                Next
            End If

            ' A joker must be thrown alone.
            If LastJokers.Count > 0 And UsedCards.Last.Count > 1 Then Return True

            ' Game.Turn has already moved past the thrower, and past any seats that passed or
            ' finished, so the thrower is taken from curwinning. -1 means the local player.
            Dim Player = curwinning

            ' Cards the thrower still holds; -1 means the local hand, any other value is an
            ' opponent's counter.
            Dim CardsLeft As Integer = Game.PlayerHand.Count
            If Player <> -1 Then CardsLeft = Game.OtherHands(Player)

            ' Going out with a joker, or with a Two as the last card of the throw, is a fault.
            If CardsLeft = 0 Then
                If LastJokers.Count > 0 Then Return True
                If UsedCards.Last.Last.Value = PlayingDeck.CardValue.Two Then Return True
            End If

            ' Every non-Two card in the throw must share one value, with Twos acting as fillers. A
            ' throw made only of Twos leaves the value at 0 and is a fault.
            Dim accCardVal As Integer = 0
            For i = 0 To UsedCards.Last.Count - 1
                If accCardVal = 0 And UsedCards.Last.ElementAt(i).Value <> PlayingDeck.CardValue.Two Then
                    accCardVal = GetCardValue(UsedCards.Last.ElementAt(i).Value)
                ElseIf UsedCards.Last.ElementAt(i).Value <> PlayingDeck.CardValue.Two And GetCardValue(UsedCards.Last.ElementAt(i).Value) <> accCardVal Then
                    Return True
                End If
            Next
            If accCardVal = 0 Then Return True

            ' Compares against the previous throw, using the same value rule. When the previous
            ' throw's non-Two cards disagree, the value comparisons are skipped, but the
            ' card-count check still applies.
            If UsedCards.Count > 1 Then
                Dim oldval As Integer = 0
                Dim isTwoMixed As Boolean = False
                For i = 0 To UsedCards(UsedCards.Count - 2).Count - 1
                    If oldval = 0 And UsedCards(UsedCards.Count - 2).ElementAt(i).Value <> PlayingDeck.CardValue.Two Then
                        oldval = GetCardValue(UsedCards(UsedCards.Count - 2).ElementAt(i).Value)
                    ElseIf UsedCards(UsedCards.Count - 2).ElementAt(i).Value <> PlayingDeck.CardValue.Two And GetCardValue(UsedCards(UsedCards.Count - 2).ElementAt(i).Value) <> oldval Then
                        isTwoMixed = True
                    End If
                Next
                ' A lower value is a fault, and so is an equal value unless it uses more cards.
                ' For example, a pair of 9s on a pair of 9s fails, but three 9s on a pair of 9s
                ' passes this check.
                If Not isTwoMixed And accCardVal < oldval Then Return True
                If Not isTwoMixed And accCardVal = oldval And UsedCards.Last.Count <= UsedCards(UsedCards.Count - 2).Count Then Return True

                ' When the previous value is 7, any value of 7 or more is a fault.
                If Not isTwoMixed And oldval = 7 And accCardVal >= 7 Then
                    Return True
                End If

                ' Apart from jokers, a throw may not use fewer cards than the one before it.
                If UsedCards.Last.Count < UsedCards(UsedCards.Count - 2).Count And LastJokers.Count = 0 Then Return True
            End If

            ' A lone joker is a fault if any ordinary value in the enum range Ace through King
            ' (Two and Joker aside) already appears four or more times on the stack.
            If LastJokers.Count = 1 Then
                Dim shitcand(15) As Integer
                For Each Used In UsedCards
                    For Each Card As PlayingCard In Used
                        shitcand(Card.Value) += 1
                    Next
                Next
                For i As PlayingDeck.CardValue = PlayingDeck.CardValue.Ace To PlayingDeck.CardValue.King
                    If i <> PlayingDeck.CardValue.Two And i <> PlayingDeck.CardValue.Joker And shitcand(i) >= 4 Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            Return True
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Lobby index of the seat Game.Turn points at; it matches GameToLobby(Game.Turn).
    ''' </summary>
    Private Function PreGetLastTurnPlayer() As Integer
        Dim cp = Lobby.Players.Count
        Dim p = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Return (Game.Turn + p + 1 + cp) Mod cp
    End Function

    ''' <summary>
    ''' Lobby index one seat before the one Game.Turn points at.
    ''' </summary>
    Private Function GetLastTurnPlayer() As Integer
        Dim cp = Lobby.Players.Count
        Dim p = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        Return (Game.Turn + p + cp) Mod cp
    End Function

    ''' <summary>
    ''' Ace and Joker are lifted above King, while other values keep their enum value. Two is not
    ''' lifted, but every caller skips Twos before comparing.
    ''' </summary>
    Private Function GetCardValue(Value As PlayingDeck.CardValue) As Integer
        Return If(Value = PlayingDeck.CardValue.Ace, 14, If(Value = PlayingDeck.CardValue.Joker, 15, Value))
    End Function

    ''' <summary>
    ''' The three of clubs marks who opens a deal and must be in the first throw.
    ''' </summary>
    Private Function IsBeginCard(Card As PlayingCard) As Boolean
        If Card.Value = PlayingDeck.CardValue.Three And Card.Suit = PlayingDeck.CardSuit.Clubs Then Return True Else Return False
    End Function

#Region "Animations & Effects"

    ''' <summary>
    ''' Shows the local player's exchange: the cards given are drawn left to right from the left
    ''' edge, the cards received right to left from the right edge, with an arrow between them. It
    ''' closes itself after TitleShowTime.
    ''' </summary>
    Private Class CardsExchangeDialogCode
        Inherits DialogCode

        Public Cards1 As New List(Of PlayingCard)
        Public Cards2 As New List(Of PlayingCard)

        Dim f As New Font("Segoe UI", 48)
        Dim b As New SolidBrush(ForeColor)
        Dim sfc As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        WithEvents t As New Timer With {.Interval = GameSettings.TitleShowTime}

        Public Overrides Sub Paint(g As Graphics)
            MyBase.Paint(g)
            Dim x = 50 + Location.X
            For i = 0 To Cards1.Count - 1
                g.DrawImage(Cards1(i).Image, x, Location.Y + (Size.Height - Cards1(i).Image.Height) \ 2)
                x += Cards1(i).Image.Width + 25
            Next
            x = Location.X + Size.Width - 50
            For i = Cards2.Count - 1 To 0 Step -1
                g.DrawImage(Cards2(i).Image, x - Cards2(i).Image.Width, Location.Y + (Size.Height - Cards2(i).Image.Height) \ 2)
                x -= Cards2(i).Image.Width + 25
            Next
            g.DrawString("►", f, b, New PointF(Location.X + Size.Width / 2, Location.Y + Size.Height / 2), sfc)
        End Sub

        Public Overrides Sub OnShow()
            t.Start()
        End Sub

        ''' <summary>
        ''' Fires TitleShowTime after OnShow; the timer is stopped here so the dialog closes only
        ''' once.
        ''' </summary>
        Private Sub t_tick() Handles t.Tick
            Me.OnClose()
            t.Stop()
        End Sub

    End Class

    ''' <summary>
    ''' Shows a centred message and closes itself after TitleShowTime, like the exchange dialog.
    ''' </summary>
    Private Class MessageDialogCode
        Inherits DialogCode

        Public Message As String

        Dim f As New Font("Segoe UI", 36)
        Dim b As New SolidBrush(ForeColor)
        Dim sfc As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
        WithEvents t As New Timer With {.Interval = GameSettings.TitleShowTime}

        Public Overrides Sub Paint(g As Graphics)
            MyBase.Paint(g)
            g.DrawString(Message, f, b, New PointF(Location.X + Size.Width / 2, Location.Y + Size.Height / 2), sfc)
        End Sub

        Public Overrides Sub OnShow()
            t.Start()
        End Sub

        Private Sub t_tick() Handles t.Tick
            Me.OnClose()
            t.Stop()
        End Sub

    End Class

    ''' <summary>
    ''' Deals cards one at a time with optional animation and sound, records every seat's hand in
    ''' PlayersCards, and then either runs the rank-based card exchange or directly gives the turn
    ''' to the three of clubs holder. Finally the lobby is told the animation is done.
    ''' </summary>
    Private Async Sub DealCardsEffect(Dealer As Integer, Cards As List(Of PlayingCard))
        Game.Action1Text = Translate.tr("Pass")
        Game.Action2Text = Translate.tr("Fault")
        PlayersCards.Clear()
        For i = 0 To Lobby.Players.Count - 1
            PlayersCards.Add(New List(Of PlayingCard))
        Next
        Game.CanThrow = False
        Dim pc As Integer = Lobby.Players.Count
        Dim myplayer As Integer = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        ' Lobby player (i + Dealer + 1) Mod pc receives card i, so the local player gets every
        ' card whose i Mod pc equals LocalSlot. For example, pc=4, Dealer=1, myplayer=3 gives
        ' LocalSlot = 5 Mod 4 = 1, so cards 1, 5, 9 and so on.
        Dim LocalSlot As Integer = pc - Dealer + myplayer - 1
        Dim animationTime As Integer = 250
        LocalSlot = LocalSlot Mod pc
        If LocalSlot < 0 Then LocalSlot += pc
        ' Game index of the three of clubs holder; it stays -1 when the local player has it.
        Dim hasacard As Integer = -1
        For i = 0 To Cards.Count - 1
            PlayersCards((i + Dealer + 1) Mod pc).Add(Cards(i))
            If (i Mod pc) = LocalSlot Then
                If GameSettings.ShowDealEffect Then
                    Game.DealCard(-1)
                    If GameSettings.PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_40, AudioPlayMode.Background)
                    Await Task.Delay(animationTime)
                End If
                Game.PlayerHand.Add(Cards(i))
                If IsBeginCard(Cards(i)) Then hasacard = -1
                Continue For
            End If
            ' This is the same recipient as above, turned into a game index. With pc=4, Dealer=1,
            ' myplayer=3, card 0 goes to lobby 2 and relative_position = (1-3)+4 = 2, matching
            ' LobbyToGame(2).
            Dim relative_position As Integer = ((i + Dealer) Mod pc) - myplayer
            If relative_position < 0 Then relative_position += pc
            If GameSettings.ShowDealEffect Then
                Game.DealCard(relative_position)
                If GameSettings.PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_40, AudioPlayMode.Background)
                Await Task.Delay(animationTime)
            End If
            Game.OtherHands(relative_position) += 1
            If IsBeginCard(Cards(i)) Then hasacard = relative_position
        Next
        ' The exchange runs only when the previous game's ranks cover every current player.
        If PrevGameHierarchy.Count = GameHierarchy.Count Then
            Dim exchangedialog As New CardsExchangeDialogCode
            exchangedialog.Parent = Game
            exchangedialog.Size = New Size(1200, 650)
            exchangedialog.Center = True
            Dim ccp As New List(Of CardsExchangeDialogCode)

            For i = 0 To PlayersCards.Count - 1
                ' Sorting makes index 0 each seat's lowest card and the last index its highest,
                ' under the same key as the board.
                PlayersCards(i) = PlayersCards(i).OrderBy(orderfunc).ToList
            Next

            Dim showecdialog As Boolean = True

            ' Every pair is chosen from the sorted, not yet exchanged hands before any swap is
            ' applied, so both sides of a trade see the same cards. Lower ranks give their highest
            ' cards and receive the matching higher rank's lowest ones.
            For i = 0 To PlayersCards.Count - 1
                ccp.Add(New CardsExchangeDialogCode)
                ccp(i).Cards1.Clear()
                ccp(i).Cards2.Clear()
                ' UltraShit trades three cards with the President, Shit two with the President,
                ' and ViceShit one with the VicePresident. The list positions line up with the
                ' President's mirror entries, so Cards1(j) and Cards2(j) form one swap.
                If PrevGameHierarchy(i) = Hierarchy.UltraShit Then
                    Dim result = PrevGameHierarchy.IndexOf(Hierarchy.President)
                    ccp(i).Cards1.Add(PlayersCards(i)(PlayersCards(i).Count - 1))
                    ccp(i).Cards1.Add(PlayersCards(i)(PlayersCards(i).Count - 2))
                    ccp(i).Cards1.Add(PlayersCards(i)(PlayersCards(i).Count - 3))
                    ccp(i).Cards2.Add(PlayersCards(result)(2))
                    ccp(i).Cards2.Add(PlayersCards(result)(1))
                    ccp(i).Cards2.Add(PlayersCards(result)(0))
                End If
                If PrevGameHierarchy(i) = Hierarchy.Shit Then
                    Dim result = PrevGameHierarchy.IndexOf(Hierarchy.President)
                    ccp(i).Cards1.Add(PlayersCards(i)(PlayersCards(i).Count - 1))
                    ccp(i).Cards1.Add(PlayersCards(i)(PlayersCards(i).Count - 2))
                    ccp(i).Cards2.Add(PlayersCards(result)(1))
                    ccp(i).Cards2.Add(PlayersCards(result)(0))
                End If
                If PrevGameHierarchy(i) = Hierarchy.ViceShit Then
                    Dim result = PrevGameHierarchy.IndexOf(Hierarchy.VicePresident)
                    ccp(i).Cards1.Add(PlayersCards(i)(PlayersCards(i).Count - 1))
                    ccp(i).Cards2.Add(PlayersCards(result)(0))
                End If
                ' A local Civilian trades nothing and sees a waiting message instead of the
                ' exchange dialog.
                If PrevGameHierarchy(i) = Hierarchy.Civilian AndAlso i = myplayer Then showecdialog = False
                ' Three players have no ViceShit, so the VicePresident keeps their cards.
                If PrevGameHierarchy(i) = Hierarchy.VicePresident AndAlso PrevGameHierarchy.Contains(Hierarchy.ViceShit) Then
                    Dim result = PrevGameHierarchy.IndexOf(Hierarchy.ViceShit)
                    ccp(i).Cards1.Add(PlayersCards(i)(0))
                    ccp(i).Cards2.Add(PlayersCards(result)(PlayersCards(result).Count - 1))
                End If
                If PrevGameHierarchy(i) = Hierarchy.President Then
                    If Not PrevGameHierarchy.Contains(Hierarchy.UltraShit) Then
                        Dim result = PrevGameHierarchy.IndexOf(Hierarchy.Shit)
                        ccp(i).Cards1.Add(PlayersCards(i)(0))
                        ccp(i).Cards1.Add(PlayersCards(i)(1))
                        ccp(i).Cards2.Add(PlayersCards(result)(PlayersCards(result).Count - 2))
                        ccp(i).Cards2.Add(PlayersCards(result)(PlayersCards(result).Count - 1))
                    Else
                        Dim result = PrevGameHierarchy.IndexOf(Hierarchy.UltraShit)
                        ccp(i).Cards1.Add(PlayersCards(i)(0))
                        ccp(i).Cards1.Add(PlayersCards(i)(1))
                        ccp(i).Cards1.Add(PlayersCards(i)(2))
                        ccp(i).Cards2.Add(PlayersCards(result)(PlayersCards(result).Count - 3))
                        ccp(i).Cards2.Add(PlayersCards(result)(PlayersCards(result).Count - 2))
                        ccp(i).Cards2.Add(PlayersCards(result)(PlayersCards(result).Count - 1))
                    End If
                End If
            Next
            ' Applies each swap in place of the given card, and for the local seat also to the
            ' visible hand and to the dialog's lists.
            For i = 0 To PlayersCards.Count - 1
                For j = 0 To ccp(i).Cards1.Count - 1
                    PlayersCards(i)(PlayersCards(i).IndexOf(ccp(i).Cards1(j))) = ccp(i).Cards2(j)
                Next
                If i = myplayer Then
                    exchangedialog.Cards1.AddRange(ccp(i).Cards1)
                    exchangedialog.Cards2.AddRange(ccp(i).Cards2)
                    For j = 0 To exchangedialog.Cards1.Count - 1
                        Game.PlayerHand(Game.PlayerHand.IndexOf(ccp(i).Cards1(j))) = ccp(i).Cards2(j)
                    Next
                End If
            Next
            ' The opener is found again after the exchange, because the three of clubs may have
            ' changed hands.
            Dim beginplayer As Integer = -1
            For i = 0 To PlayersCards.Count - 1
                If PlayersCards(i).Where(Function(x) IsBeginCard(x)).Count = 1 Then
                    beginplayer = i
                End If
            Next
            hasacard = LobbyToGame(beginplayer)
            If showecdialog Then
                Game.ShowDialog(exchangedialog)
                AddHandler exchangedialog.Close, Sub()
                                                     ' The turn is given through Game.SetTurn only after
                                                     ' the dialog closes, so the local player cannot
                                                     ' throw during the exchange display.
                                                     Game.SetTurn(hasacard)
                                                     Game.CanThrow = True
                                                 End Sub
            Else
                Dim MessageDialog As New MessageDialogCode
                MessageDialog.Parent = Game
                MessageDialog.Size = exchangedialog.Size
                MessageDialog.Center = True
                MessageDialog.Message = Translate.tr("Waiting for other players...")
                Game.ShowDialog(MessageDialog)
                AddHandler MessageDialog.Close, Sub()
                                                    Game.SetTurn(hasacard)
                                                    Game.CanThrow = True
                                                End Sub
            End If
        Else
            ' With no exchange the opener gets the turn at once, with the usual button and sound
            ' handling.
            GameSetTurn(hasacard)
            Game.CanThrow = True
        End If
        PlayersCards.Clear()
        Await Lobby.CurrentPlayer.deal_cards_animation_completed()
    End Sub

    ''' <summary>
    ''' Applies one throw from either source. The previous leader goes back to None so they can
    ''' answer, while the thrower becomes Winning and curwinning. At this point Game.Turn still
    ''' points at the thrower.
    ''' </summary>
    Private Async Sub CardsThrowed(Cards As List(Of PlayingCard))
        For i = 0 To RoundStats.Count - 1
            If RoundStats(i) = RoundStat.Winning Then RoundStats(i) = RoundStat.None
        Next
        RoundStats(PreGetLastTurnPlayer) = RoundStat.Winning
        curwinning = LobbyToGame(PreGetLastTurnPlayer())
        ' A thrower with an empty hand finishes right away; the turn value picks the local hand or
        ' the opponent's counter.
        If Game.Turn = -1 Then
            If Game.PlayerHand.Count = 0 Then
                WinGame(PreGetLastTurnPlayer())
            End If
        Else
            If Game.OtherHands(Game.Turn) = 0 Then
                WinGame(PreGetLastTurnPlayer())
            End If
        End If
        Dim fincount As Integer = 0
        Dim player As Integer = -1
        ' Counts opponents still holding cards and remembers the last one found, so when only one
        ' is left this is its game index.
        For i = 0 To Game.OtherHands.Count - 1
            If Game.OtherHands(i) > 0 Then
                player = i
                fincount += 1
            End If
        Next
        Dim OPI = Lobby.Players.FindIndex(Function(x) x.Name = Lobby.CurrentPlayer.Name)
        ' When only the local player holds cards, only Fault is left enabled for a final dispute.
        ' After the title delay the local player is ranked with the number of cards they still
        ' hold.
        If fincount = 0 And Game.PlayerHand.Count > 0 Then
            Game.TitleText = Translate.tr("Game finished") & ","
            Game.DescriptionText = Translate.tr("fault or not?")
            Game.Action1Enabled = False
            Game.Action2Enabled = True
            Game.Action1Text = "End game"
            Game.ShowTitle(GameSettings.TitleShowTime)
            Await Task.Delay(GameSettings.TitleShowTime)
            WinGame(OPI, Game.PlayerHand.Count)
        ElseIf fincount = 1 And Game.PlayerHand.Count = 0 Then
            ' The last opponent left is converted from game to lobby order the same way as
            ' GameToLobby, then ranked with their remaining cards after a longer wait.
            Dim [to] As Integer = (player + OPI + 1 + Lobby.Players.Count) Mod Lobby.Players.Count
            MainGame.ShowNotification(Translate.tr("Waiting for other players..."))
            Await Task.Delay(GameSettings.TitleShowTime * 1.5)
            WinGame([to], Game.OtherHands(player))
        End If
        ' Runs after any delayed WinGame above, because the Awaits hold this Async Sub until then.
        GoNextTurn()
    End Sub

    ''' <summary>
    ''' Waits half a second so the sound follows the title. Case Is &gt;= VicePresident covers both
    ''' President and VicePresident.
    ''' </summary>
    Private Async Sub PlayWinnerSound(hier As Hierarchy)
        Await Task.Delay(500)
        Select Case hier
            Case Is >= Hierarchy.VicePresident
                My.Computer.Audio.Play(My.Resources.DM_CGS_12, AudioPlayMode.Background)
            Case Hierarchy.Civilian
                My.Computer.Audio.Play(My.Resources.DM_CGS_26, AudioPlayMode.Background)
            Case Hierarchy.ViceShit, Hierarchy.Shit
                My.Computer.Audio.Play(My.Resources.DM_CGS_25, AudioPlayMode.Background)
            Case Hierarchy.UltraShit
                My.Computer.Audio.Play(My.Resources.DM_CGS_11, AudioPlayMode.Background)
        End Select
    End Sub

#End Region

End Class
