Imports Xunit

<Collection("Game")>
Public Class LieTests
    Private ReadOnly Main As Game
    Private ReadOnly Lie As Lie

    ''' <summary>
    ''' xUnit builds a new instance for every fact, so Reset runs before each test on the fixture
    ''' shared by the Game collection.
    ''' </summary>
    Public Sub New(fixture As GameFixture)
        Main = fixture.Main
        Lie = Main.Lie
        fixture.Reset()
    End Sub

    <Fact>
    Public Sub DealDropsSetsOfFourAndALieCallSendsTheStackToTheLiar()
        ' The liar and the third player are separate server clients; calls records every update
        ' the liar receives, read after GetUpdate below.
        Dim liar As New Card_Server.Player("Liar"), third As New Card_Server.Player("Third"), calls As New List(Of Card_Server.UpdatedValues)
        AddHandler liar.UpdateReceived, Sub(u) calls.Add(u)
        ' The UI player joins this Lie lobby by the host's name, and the third client joins once
        ' the lobby shows, making the three seats the deal needs.
        liar.hostGame(GameSettings.GameType.Lie, True, GameSettings.GameLevel.Friendly)
        Run(Sub()
                SetMember(Main, "SelectedGameType", GameSettings.GameType.Lie)
                SetMember(Main, "SelectedGameLevel", GameSettings.GameLevel.Friendly)
                Invoke(Main, "JoinGame", "Liar")
            End Sub)
        WaitFor(Function() Main.LobbyC.Visible)
        Ask(Function() third.joinGame("Liar"))
        WaitFor(Function() Lobby.Players.Count = 3)

        ' From dealer 0, this player at seat 1 gets the cards at 0, 3, 6 ...: the four aces
        ' among them. The liar at seat 0 gets the four of clubs at 2 and so opens.
        Dim order = Cards("AS", "2S", "4C", "AH", "2H", "3S", "AC", "2C", "3H", "AD").
            Concat(PlayingDeck.StandardDeck.Except(Cards("AS", "2S", "4C", "AH", "2H", "3S", "AC", "2C", "3H", "AD"))).ToList
        ' The fixed order goes through Lobby's private CardsToBytes, so the deal is sent as the
        ' two-byte pairs checked in LobbyTests.
        liar.DealCards(0, CType(Invoke(GetType(Lobby), "CardsToBytes", order), Byte()))
        WaitFor(Function() Lie.Visible AndAlso Lie.Game.PlayerHand.Count > 0)
        ' Seat 1 gets indices 0, 3, ..., 51, eighteen cards; the aces at 0, 3, 6 and 9 make a set
        ' of four and are dropped, leaving the fourteen cards from index 12 to 51.
        Dim mine = Enumerable.Range(0, 54).Where(Function(i) i Mod 3 = 0 And i > 9).Select(Function(i) order(i))
        Assert.Equal(Titles(mine), Titles(Run(Function() Lie.Game.PlayerHand.ToList)))
        Assert.Equal(1, Run(Function() Lie.Game.Turn))

        ' The liar claims fives and throws a nine with a five.
        liar.throwCards(CType(Invoke(GetType(Lobby), "CardsToBytes", Cards("5V", "9H", "5S")), Byte()), 0)
        ' A Turn of -1 means the turn has reached this player, who may now call the lie.
        WaitFor(Function() Lie.Game.Turn = -1)
        Dim held = Run(Function() Lie.Game.OtherHands(1))
        Run(Sub() Invoke(Lie, "Fault"))
        ' The nine does not match the claimed five, so the liar's count grows by the two thrown
        ' cards; the claim card is not counted.
        Assert.Equal(held + 2, Run(Function() Lie.Game.OtherHands(1)))
        Assert.Equal("Lie!", Run(Function() Lie.Game.TitleText))
        Assert.Empty(Run(Function() Lie.Game.UsedCards))
        ' The liar's Fault update reaches the handler only after GetUpdate, and its
        ' Player_Called_Fault is 1, this player's lobby seat.
        liar.GetUpdate()
        Assert.Equal(1, calls.Single(Function(u) u.Type = Card_Server.UpdatedValues.ValuesTypes.Fault).Player_Called_Fault)
        liar.endGame()
    End Sub

    ''' <summary>
    ''' Each inner array is one throw in order; the claim is written into the private WantedCard
    ''' before Ui.CheckFault judges the plays.
    ''' </summary>
    Private Function CheckFault(claim As PlayingCard, ParamArray plays()() As String) As Boolean
        Return Run(Function()
                       SetMember(Lie, "WantedCard", claim)
                       Return Ui.CheckFault(Lie, plays)
                   End Function)
    End Function

    <Fact>
    Public Sub OnlyTheLastThrowIsCheckedAndJokersMatchTheClaim()
        Dim five = Cards("5V")(0)
        ' A joker counts as the claimed value, so five, joker, five is no lie, while a six among
        ' fives is.
        Assert.False(CheckFault(five, {"5S", "JK", "5D"}))
        Assert.True(CheckFault(five, {"5S", "6D"}))
        ' Only the last throw, the five of hearts, is judged; the nine before it is ignored.
        Assert.False(CheckFault(five, {"9S"}, {"5H"}))
        Assert.False(CheckFault(Nothing, {"9S"}))
    End Sub

    <Fact>
    Public Sub TheOpenerClaimsBeforeThrowingAndALieCalledAtTheEndKeepsTheCallerInPlay()
        ' A claim dialog still due from an earlier deal comes and goes first.
        Threading.Thread.Sleep(GameSettings.UpdateTime)
        Dim showTime = GameSettings.TitleShowTime
        Try
            ' A short title time keeps the dialog waits brief; the Finally block restores the
            ' setting for the other tests.
            GameSettings.TitleShowTime = 300
            ' From dealer 0 the four of clubs goes to seat 0, this player, who opens.
            Run(Sub()
                    Lie.Game.CloseDialog()
                    SeatPlayers("Tester", "Bob", "Cid")
                    SetMember(Main, "SelectedGameType", GameSettings.GameType.Lie)
                    SetMember(Main, "SelectedGameLevel", GameSettings.GameLevel.Friendly)
                    Invoke(Main, "InitLobbyC")
                    Invoke(Lie, "Deal", 0, PlayingDeck.StandardDeck.ToList)
                End Sub)
            ' The opener cannot throw before the claim dialog appears, nor while it is open.
            Assert.False(Run(Function() Lie.Game.CanThrow))
            WaitFor(Function() Member(Lie.Game, "Dialog") IsNot Nothing)
            Assert.False(Run(Function() Lie.Game.CanThrow))

            ' Bob is out; Cid claims fives and throws his last card, a nine, so only this player
            ' holds cards. A lie called before the game ends gives Cid the card back.
            Run(Sub()
                    Lie.Game.CloseDialog()
                    Invoke(Lie, "WinGame", 1)
                    Lie.Game.OtherHands(0) = 0
                    Lie.Game.OtherHands(1) = 1
                    Lie.Game.SetTurn(1)
                    ' The first card, the five, is Cid's claim and the nine is his last card, so
                    ' he counts as out until the lie is called.
                    Lobby.ReceiveUpdate(New Card_Server.UpdatedValues With {.Type = Card_Server.UpdatedValues.ValuesTypes.ThrowCards, .cards = CType(Invoke(GetType(Lobby), "CardsToBytes", Cards("5V", "9H")), Byte())})
                    Invoke(Lie, "Fault")
                End Sub)
            WaitFor(Function() Lie.Game.Turn = -1)
            ' Only Bob has a place, first; Cid keeps playing after taking back his card, so the
            ' game stays visible.
            Assert.Equal({"Tester|-", "Bob|1", "Cid|-"}, Run(Function() Lie.Game.Players.ToArray))
            Assert.True(Run(Function() Lie.Visible))
        Finally
            GameSettings.TitleShowTime = showTime
        End Try
    End Sub

    <Fact>
    Public Sub PlacesFollowTheOrderOfFinishingAndTheFirstWins()
        Run(Sub()
                SeatPlayers("Tester", "Bob", "Cid")
                SetMember(Main, "SelectedGameType", GameSettings.GameType.Lie)
                SetMember(Main, "SelectedGameLevel", GameSettings.GameLevel.Friendly)
                Invoke(Main, "InitLobbyC")
                Invoke(Lie, "Deal", 0, PlayingDeck.StandardDeck.ToList)
                Invoke(Lie, "WinGame", 1)
                ' Bob finishes first and this player second, so Cid is still in and the game goes
                ' on.
                Invoke(Lie, "WinGame", 0)
            End Sub)
        Assert.Equal({"Tester|2", "Bob|1", "Cid|-"}, Run(Function() Lie.Game.Players.ToArray))
        Assert.True(Run(Function() Lie.Visible))
        ' When the last player finishes the game closes, and only the first to finish, Bob, gains
        ' a won round.
        Run(Sub() Invoke(Lie, "WinGame", 2))
        Assert.False(Run(Function() Lie.Visible))
        Assert.Equal({0, 1, 0}, Run(Function() Main.LobbyC.WinnedRounds.ToArray))
    End Sub
End Class
