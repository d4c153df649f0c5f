Imports System.Windows.Forms
Imports Xunit

<Collection("Game")>
Public Class LobbyTests
    Private ReadOnly Main As Game

    Public Sub New(fixture As GameFixture)
        Main = fixture.Main
        fixture.Reset()
    End Sub

    ''' <summary>
    ''' The private selection fields are set as the menu buttons would set them, before the host,
    ''' find or join handlers run.
    ''' </summary>
    Private Sub Choose(type As GameSettings.GameType, level As GameSettings.GameLevel)
        Run(Sub()
                SetMember(Main, "SelectedGameType", type)
                SetMember(Main, "SelectedGameLevel", level)
            End Sub)
    End Sub

    ''' <summary>
    ''' The tiles come from the private slider hs, which holds the lobby list shown by the find
    ''' screen.
    ''' </summary>
    Private Function Tiles() As List(Of ButtonCode)
        Return CType(Member(Main, "hs"), HorizontalSliderCode).Buttons.ToList
    End Function

    <Fact>
    Public Sub HostedLobbyIsListedUntilTheHostLeaves()
        Choose(GameSettings.GameType.Presidents, GameSettings.GameLevel.Two)
        Run(Sub() Invoke(Main, "BLLCClick"))
        ' The host's lobby opens with Start enabled, and its label gives the player range and the
        ' bet of the chosen level.
        Assert.True(Run(Function() Main.LobbyC.Visible And Main.LobbyC.StartEnabled))
        Assert.Equal("4-8 players / Bet: 100" & GameSettings.MoneyUnit, Run(Function() CType(Member(Main.LobbyC, "pcl"), LabelCode).Title))
        Assert.Equal({"Tester"}, Ask(Function() New Card_Server.Player("Guest").getActiveGames(0, 2)))

        ' Leaving as host removes the lobby, so another client's listing is empty again.
        Run(Sub() Main.LobbyC.LeaveLobby())
        Assert.Empty(Ask(Function() New Card_Server.Player("Guest").getActiveGames(0, 2)))
    End Sub

    <Fact>
    Public Sub EachListedLobbyJoinsItsOwnHost()
        Dim first As New Card_Server.Player("First"), second As New Card_Server.Player("Second")
        first.hostGame(GameSettings.GameType.Lie, True, GameSettings.GameLevel.Three)
        second.hostGame(GameSettings.GameType.Lie, True, GameSettings.GameLevel.Three)
        Choose(GameSettings.GameType.Lie, GameSettings.GameLevel.Three)
        Run(Sub() Invoke(Main, "BLFCClick"))
        ' The wait ends once the slider shows three tiles, with one for each host by name.
        WaitFor(Function() Tiles.Count = 3)

        Dim tile = Run(Function() Tiles.Single(Function(b) b.Text = "First"))
        ' The click lands five pixels inside the tile's top-left corner, so CheckMouseClick counts
        ' it as a hit on that tile.
        Run(Sub() tile.CheckMouseClick(New MouseEventArgs(MouseButtons.Left, 1, tile.Location.X + 5, tile.Location.Y + 5, 0)))
        WaitFor(Function() Main.LobbyC.Visible)
        ' The lobby joined is First's, not Second's, and a guest cannot start the game.
        Assert.Equal({"First", "Tester"}, Lobby.Players.Select(Function(p) p.Name))
        Assert.False(Run(Function() Main.LobbyC.StartEnabled))
        first.endGame()
        second.endGame()
    End Sub

    <Fact>
    Public Sub RandomLobbyWithoutGamesSaysSo()
        Choose(GameSettings.GameType.Lie, GameSettings.GameLevel.Eight)
        Run(Sub() Invoke(Main, "BLFRClick"))
        ' At a level nobody hosts, the random join only shows a notification and leaves the lobby
        ' hidden.
        WaitFor(Function() Main.Notification.Text = "No games available to join.")
        Assert.False(Run(Function() Main.LobbyC.Visible))
    End Sub

    <Fact>
    Public Sub LobbyFollowsJoinsChecksTheCountAndPaysTheWinner()
        Dim host As New Card_Server.Player("Hoster"), third As New Card_Server.Player("Third")
        host.hostGame(GameSettings.GameType.Lie, True, GameSettings.GameLevel.One)
        Choose(GameSettings.GameType.Lie, GameSettings.GameLevel.One)
        Run(Sub() Invoke(Main, "JoinGame", "Hoster"))
        WaitFor(Function() Main.LobbyC.Visible)
        Ask(Function() third.joinGame("Hoster"))
        ' WinnedRounds and PlayersBetted follow joins from the server: three after the third
        ' joins, two after it leaves.
        WaitFor(Function() Main.LobbyC.WinnedRounds.Count = 3)
        Assert.Equal(3, Run(Function() Main.LobbyC.PlayersBetted))
        third.leaveGame()
        WaitFor(Function() Main.LobbyC.WinnedRounds.Count = 2)

        ' Two players are too few for Lie.
        Run(Sub() Invoke(Main.LobbyC, "BStart_Click"))
        Assert.Equal("There must be 3-8 players", Run(Function() Main.Notification.Text))
        Assert.False(Run(Function() Main.Lie.Visible))

        Dim coins = Ask(Function() Lobby.CurrentPlayer.GetPlayerStats).coins
        ' Players(1) is this player, so the win goes to index 1 and LastWinner is 1.
        Run(Sub() Invoke(Main, "Lie_EndGame", Lobby.Players(1)))
        Assert.Equal({0, 1}, Run(Function() Main.LobbyC.WinnedRounds.ToArray))
        Assert.Equal(1, Run(Function() Main.LobbyC.LastWinner))
        ' The expected payout here is 25 * 2, added to the coins read before the round.
        WaitFor(Function() Lobby.CurrentCoins = coins + 25 * 2)
        host.endGame()
    End Sub

    <Fact>
    Public Sub ChatReachesTheOtherPlayers()
        Dim host As New Card_Server.Player("Talker"), heard As New List(Of Card_Server.UpdatedValues)
        AddHandler host.UpdateReceived, Sub(u) heard.Add(u)
        host.hostGame(GameSettings.GameType.Presidents, True, GameSettings.GameLevel.Friendly)
        Run(Sub() Invoke(Main, "JoinGame", "Talker"))
        WaitFor(Function() Main.LobbyC.Visible)

        host.SendMessage("hello")
        ' The received line may follow either a line feed or a carriage return, so both endings
        ' are accepted.
        WaitFor(Function() Main.TextBoxChat.Text.EndsWith(vbLf & "Talker: hello") Or Main.TextBoxChat.Text.EndsWith(vbCr & "Talker: hello"))
        Run(Sub()
                ' Enter sends the typed text; the trailing space is trimmed, so the host receives
                ' "hi there" from Tester.
                Main.TextBoxChatTyp.Text = "hi there "
                Invoke(Main, "TextBoxChatTyp_KeyDown", Main.TextBoxChatTyp, New KeyEventArgs(Keys.Enter))
            End Sub)
        host.GetUpdate()
        Dim chat = heard.Single(Function(u) u.Type = Card_Server.UpdatedValues.ValuesTypes.Chat)
        Assert.Equal("Tester: hi there", chat.From & ": " & chat.Message)
        host.endGame()
    End Sub

    <Fact>
    Public Sub CardsTravelAsSuitAndValueBytes()
        Dim hand = Cards("3C", "10H", "JK", "KD")
        Dim bytes = CType(Invoke(GetType(Lobby), "CardsToBytes", hand), Byte())
        ' Each card is a suit byte then a value byte: 3C is 3,3; 10H is 2,10; the joker is 0,14;
        ' KD is 4,13.
        Assert.Equal(New Byte() {3, 3, 2, 10, 0, 14, 4, 13}, bytes)
        Assert.Equal(hand, CType(Invoke(GetType(Lobby), "BytesToCards", bytes), List(Of PlayingCard)))
        ' An odd trailing byte and a pair that is no card are dropped.
        Assert.Equal(Cards("AS"), CType(Invoke(GetType(Lobby), "BytesToCards", New Byte() {1, 1, 9, 9, 4}), List(Of PlayingCard)))
        Assert.Empty(CType(Invoke(GetType(Lobby), "CardsToBytes", New List(Of PlayingCard)), Byte()))
    End Sub
End Class
