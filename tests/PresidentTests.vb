Imports System.Windows.Forms
Imports Xunit

<Collection("Game")>
Public Class PresidentTests
    Private ReadOnly Main As Game
    Private ReadOnly President As President

    Public Sub New(fixture As GameFixture)
        Main = fixture.Main
        President = Main.President
        fixture.Reset()
        Run(Sub() President.ResetPrevPlayerHierarchy())
    End Sub

    ''' <summary>
    ''' Seats the players in a lobby of President as the program does, and deals the deck in its
    ''' standard order from dealer 0: lobby player p gets the cards at (p - 1) Mod count.
    ''' </summary>
    Private Sub SeatAndDeal(ParamArray names() As String)
        Run(Sub()
                SeatPlayers(names)
                SetMember(Main, "SelectedGameType", GameSettings.GameType.Presidents)
                SetMember(Main, "SelectedGameLevel", GameSettings.GameLevel.Friendly)
                Invoke(Main, "InitLobbyC")
                Invoke(President, "Deal", 0, PlayingDeck.StandardDeck.ToList)
            End Sub)
    End Sub

    Private Sub Receive(type As Card_Server.UpdatedValues.ValuesTypes, Optional cards As List(Of PlayingCard) = Nothing)
        Run(Sub() Lobby.ReceiveUpdate(New Card_Server.UpdatedValues With {.Type = type, .cards = If(cards Is Nothing, Nothing, CType(Invoke(GetType(Lobby), "CardsToBytes", cards), Byte()))}))
    End Sub

    Private Function CheckFault(round As Integer, ParamArray plays()() As String) As Boolean
        Return Run(Function()
                       SetMember(President, "RoundNumber", round)
                       Return Ui.CheckFault(President, plays)
                   End Function)
    End Function

    <Fact>
    Public Sub StartDealsTheHostsShuffleToEverySeat()
        Dim guests = {"Ava", "Ben", "Cas"}.Select(Function(n) New Card_Server.Player(n)).ToList
        Run(Sub()
                SetMember(Main, "SelectedGameType", GameSettings.GameType.Presidents)
                SetMember(Main, "SelectedGameLevel", GameSettings.GameLevel.Friendly)
                Invoke(Main, "HostGame")
            End Sub)
        For Each g In guests
            Ask(Function() g.joinGame("Tester"))
        Next
        WaitFor(Function() Lobby.Players.Count = 4)
        Run(Sub() Invoke(Main.LobbyC, "BStart_Click"))

        Dim deal As Card_Server.UpdatedValues = Nothing
        AddHandler guests(0).UpdateReceived, Sub(u) If u.Type = Card_Server.UpdatedValues.ValuesTypes.Deal Then deal = u
        guests(0).GetUpdate()
        Dim order = CType(Invoke(GetType(Lobby), "BytesToCards", deal.cards), List(Of PlayingCard))
        Assert.Equal(54, order.Count)
        Assert.Equal(0, deal.Dealer)
        ' The host sits at 0, so it holds every fourth card from the fourth on.
        Dim mine = Enumerable.Range(0, 54).Where(Function(i) i Mod 4 = 3).Select(Function(i) order(i))
        Assert.Equal(Titles(mine), Titles(Run(Function() President.Game.PlayerHand.ToList)))
        Assert.Equal({14, 14, 13}, Run(Function() President.Game.OtherHands.ToArray))
        Assert.Empty(Ask(Function() guests(0).getActiveGames(0, 0)))
    End Sub

    <Fact>
    Public Sub DraggedSelectionIsThrownAndTheTurnMovesOn()
        ' At lobby seat 1 the player holds the three of clubs, so opens the deal.
        SeatAndDeal("Dan", "Tester", "Bob", "Cid")
        Dim game = President.Game
        Assert.Equal(-1, Run(Function() game.Turn))
        Assert.Equal(Run(Function() President.ClientSize), Run(Function() game.Size))
        Run(Sub() game.Refresh())
        Dim x = Run(Function() CInt(Member(game, "phx"))) + 10, y = Run(Function() game.Height) - 100
        Dim middle As New Drawing.Point(Run(Function() game.Width) \ 2, 250)
        Run(Sub()
                Invoke(game, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
                Invoke(game, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
                Invoke(game, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, middle.X, middle.Y, 0))
                Invoke(game, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, middle.X, middle.Y, 0))
            End Sub)
        Assert.Equal(Cards("3C"), Run(Function() game.UsedCards.Last))
        Assert.Equal(13, Run(Function() game.PlayerHand.Count))
        Assert.Equal(0, Run(Function() game.Turn))
    End Sub

    <Fact>
    Public Sub RoundGoesToTheLastThrowerWhenTheOthersPass()
        ' Bob, at lobby seat 1, opens; to this player he is game seat 0.
        SeatAndDeal("Tester", "Bob", "Cid", "Dan")
        Dim game = President.Game
        Receive(Card_Server.UpdatedValues.ValuesTypes.ThrowCards, Cards("3C"))
        Assert.Equal(1, Run(Function() game.Turn))
        Receive(Card_Server.UpdatedValues.ValuesTypes.PassTurn)
        Receive(Card_Server.UpdatedValues.ValuesTypes.PassTurn)
        Assert.Equal(-1, Run(Function() game.Turn))
        Assert.True(Run(Function() game.Action1Enabled))

        Run(Sub() Invoke(President, "GameTurnPassed"))
        Assert.Empty(Run(Function() game.UsedCards))
        Assert.Equal(0, Run(Function() game.Turn))
    End Sub

    <Fact>
    Public Sub FaultCallPunishesTheCallerOfAGoodPlayInTheShiftList()
        SeatAndDeal("Tester", "Bob", "Cid", "Dan")
        Dim game = President.Game
        Assert.Equal({"Tester|Civilian", "Bob|Civilian", "Cid|Civilian", "Dan|Civilian"}, Run(Function() game.Players.ToArray))
        Receive(Card_Server.UpdatedValues.ValuesTypes.ThrowCards, Cards("3C"))
        Run(Sub() Invoke(President, "Fault"))
        Assert.Equal({"Tester|Shit", "Bob|Civilian", "Cid|Civilian", "Dan|Civilian"}, Run(Function() game.Players.ToArray))
        Assert.Equal("Shit", Run(Function() game.TitleText))

        ' Cid, whose turn it is, throws two values at once; Dan calls it and Cid is punished.
        Receive(Card_Server.UpdatedValues.ValuesTypes.ThrowCards, Cards("4H", "5S"))
        Run(Sub() Lobby.ReceiveUpdate(New Card_Server.UpdatedValues With {.Type = Card_Server.UpdatedValues.ValuesTypes.Fault, .Player_Called_Fault = 3}))
        Assert.Equal("Cid|Shit", Run(Function() game.Players(2)))
        Assert.Equal("Dan|Civilian", Run(Function() game.Players(3)))

        Dim list = CType(Member(game, "PlayerList"), ListCode)
        Run(Sub() Invoke(game, "OnKeyDown", New KeyEventArgs(Keys.ShiftKey)))
        Assert.True(Run(Function() list.Visible))
        Run(Sub() Invoke(game, "OnKeyUp", New KeyEventArgs(Keys.ShiftKey)))
        Assert.False(Run(Function() list.Visible))
    End Sub

    <Fact>
    Public Sub FaultRulesForTheOrderOfPlays()
        SeatAndDeal("Tester", "Bob", "Cid", "Dan")
        Assert.True(CheckFault(0, {"4S"}))                    ' the deal opens with the three of clubs
        Assert.False(CheckFault(0, {"3C"}))
        Assert.True(CheckFault(1, {"5S"}, {"4H"}))            ' lower than the play before
        Assert.True(CheckFault(1, {"5S"}, {"5H"}))            ' the same value needs more cards
        Assert.False(CheckFault(1, {"5S"}, {"5H", "5D"}))
        Assert.True(CheckFault(1, {"5S", "5C"}, {"8H"}))      ' fewer cards than the play before
        Assert.False(CheckFault(1, {"8S"}, {"QH"}))
        Assert.True(CheckFault(1, {"8S"}, {"9H", "10D"}))     ' one value in a play
    End Sub

    <Fact>
    Public Sub FaultRulesForTwosAndJokers()
        SeatAndDeal("Tester", "Bob", "Cid", "Dan")
        Assert.False(CheckFault(1, {"8S"}, {"9H", "2D"}))     ' a two stands in for the value
        Assert.True(CheckFault(1, {"8S"}, {"2H"}))            ' but not alone
        Assert.True(CheckFault(1, {"JK"}))                    ' a joker does not open
        Assert.False(CheckFault(1, {"8S"}, {"JK"}))
        Assert.True(CheckFault(1, {"8S"}, {"JK", "9D"}))
        ' Going out on a two is a fault. The thrower is the last one who threw, wherever the turn
        ' has gone since: Bob, then this player.
        Run(Sub()
                SetMember(President, "curwinning", 0)
                President.Game.OtherHands(0) = 0
            End Sub)
        Assert.True(CheckFault(1, {"8S"}, {"9H", "2D"}))
        Run(Sub()
                SetMember(President, "curwinning", -1)
                President.Game.PlayerHand.Clear()
            End Sub)
        Assert.True(CheckFault(1, {"8S"}, {"9H", "2D"}))
    End Sub

    <Fact>
    Public Sub FinishOrderGivesTitlesEndsTheGameAndExchangesOnTheNextDeal()
        SeatAndDeal("Tester", "Bob", "Cid", "Dan")
        Run(Sub()
                Invoke(President, "WinGame", 1, 0)
                Invoke(President, "WinGame", 2, 0)
                Invoke(President, "WinGame", 0, 0)
            End Sub)
        Assert.True(Run(Function() President.Visible))
        ' The last one out with five cards or more left is UltraShit.
        Run(Sub() Invoke(President, "WinGame", 3, 6))
        Assert.Equal({"Tester|ViceShit", "Bob|President", "Cid|VicePresident", "Dan|UltraShit"}, Run(Function() President.Game.Players.ToArray))
        Assert.False(Run(Function() President.Visible))
        Assert.Equal({0, 1, 0, 0}, Run(Function() Main.LobbyC.WinnedRounds.ToArray))

        ' ViceShit gives the best card, the two of clubs, for VicePresident Cid's worst, the three of diamonds.
        Run(Sub() Invoke(President, "Deal", 0, PlayingDeck.StandardDeck.ToList))
        Dim hand = Run(Function() President.Game.PlayerHand.ToList)
        Assert.Contains(Cards("3D")(0), hand)
        Assert.DoesNotContain(Cards("2C")(0), hand)
        Assert.Equal(13, hand.Count)
        Run(Sub() Invoke(Member(President.Game, "Dialog"), "t_tick"))
    End Sub
End Class
