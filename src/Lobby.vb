''' <summary>
''' Relays one player's card-game actions to a server and relays the server's updates back to
''' listeners. Outgoing calls go through CurrentPlayer, and card lists are packed into byte pairs
''' first. Once InitLobby starts the timer, each one-second tick polls GetUpdate. Each
''' UpdateReceived event is then routed by its type to LobbyGameUpdater, which raises it again as a
''' GameUpdater event. Players is shared state: hosting seeds it with CurrentPlayer, joining empties
''' it, and Join or LeaveHost updates rebuild it from the server's list.
''' </summary>
Module Lobby
    Public WithEvents CurrentPlayer As New Card_Server.Player

    Public CurrentCoins As Integer = 0

    Public LobbyID As String = ""
    Public LobbyType As Integer

    Public LobbyGameUpdater As New GameUpdater

    Public DealedCards As New List(Of PlayingCard)

    ''' <summary>
    ''' Ticks once per second after InitLobby starts it; TTick does no polling while CurrentPlayer's
    ''' name is empty.
    ''' </summary>
    Private WithEvents t As New Timer With {.Interval = 1000}

    Public Players As New List(Of Card_Server.Player)

    Public Sub InitLobby()
        t.Start()
    End Sub

    ''' <summary>
    ''' Always returns True. CByte throws an OverflowException for a LobbyLevel outside 0–255.
    ''' </summary>
    Public Function HostLobby(LobbyType As Integer, LobbyLevel As Integer, Optional Matchmaking As Boolean = True) As Boolean
        CurrentPlayer.hostGame(LobbyType, Matchmaking, CByte(LobbyLevel))
        Players.Clear()
        Players.Add(CurrentPlayer)
        Return True
    End Function

    ''' <summary>
    ''' Players is left empty here and is filled again when a Join or LeaveHost update reaches
    ''' ReceiveUpdate; always returns True.
    ''' </summary>
    Public Function JoinLobby(ID As String) As Boolean
        CurrentPlayer.joinGame(ID)
        LobbyID = ID
        Players.Clear()
        Return True
    End Function

    ''' <summary>
    ''' leaveGame is sent only when a lobby ID is stored, but the ID is cleared in every case.
    ''' </summary>
    Public Sub ExitLobby()
        If LobbyID <> "" Then
            CurrentPlayer.leaveGame()
        End If
        LobbyID = ""
    End Sub

    Public Sub DealCards(Cards As List(Of PlayingCard), Dealer As Integer)
        CurrentPlayer.DealCards(Dealer, CardsToBytes(Cards))

        ' The caller's list is stored by reference, so later changes the caller makes to that list
        ' show up in DealedCards.
        DealedCards = Cards
    End Sub

    Public Sub TurnThrow(Cards As List(Of PlayingCard))
        CurrentPlayer.throwCards(CardsToBytes(Cards), 0)
    End Sub

    Public Sub TurnPass()
        CurrentPlayer.Pass(0)
    End Sub

    Public Sub FoundFault(PlayerName As String)
        CurrentPlayer.Fault()
    End Sub

    Public Sub RemoveCards(Amount As Integer)
        CurrentPlayer.RemoveCards(Amount)
    End Sub

    Private Sub TTick() Handles t.Tick
        If CurrentPlayer.Name <> "" Then
            CurrentPlayer.GetUpdate()
        End If
    End Sub

    Public Enum UpdateStatus As Byte
        None
        Deal
        ThrowCards
        PassTurn
        Fault
    End Enum

    ''' <summary>
    ''' Card bytes become PlayingCard objects before dispatch. For LeaveHost and Join, Players is
    ''' rebuilt before PlayersChanged fires, so handlers see the new list.
    ''' </summary>
    Sub ReceiveUpdate(update As Card_Server.UpdatedValues) Handles CurrentPlayer.UpdateReceived
        If update.Type = Card_Server.UpdatedValues.ValuesTypes.Deal Then
            LobbyGameUpdater.OnDealCards(BytesToCards(update.cards), update.Dealer)
        End If
        If update.Type = Card_Server.UpdatedValues.ValuesTypes.ThrowCards Then
            LobbyGameUpdater.OnCardsThrowed(BytesToCards(update.cards))
        End If
        If update.Type = Card_Server.UpdatedValues.ValuesTypes.PassTurn Then
            LobbyGameUpdater.OnCardsPassed()
        End If
        If update.Type = Card_Server.UpdatedValues.ValuesTypes.Fault Then
            LobbyGameUpdater.OnFault(update.Player_Called_Fault)
        End If
        If update.Type = Card_Server.UpdatedValues.ValuesTypes.LeaveHost Or update.Type = Card_Server.UpdatedValues.ValuesTypes.Join Then
            Players.Clear()
            For Each player In update.Players
                Players.Add(New Card_Server.Player(player))
            Next
            LobbyGameUpdater.OnPlayersChanged()
        End If
        If update.Type = Card_Server.UpdatedValues.ValuesTypes.Chat Then
            LobbyGameUpdater.OnChatMessage(update.Message, update.From)
        End If

        If update.Type = Card_Server.UpdatedValues.ValuesTypes.RemoveCards Then
            LobbyGameUpdater.OnRemoveCards(update.player, update.Amount)
        End If
    End Sub

    ''' <summary>
    ''' Reads (suit, value) byte pairs; for 5 bytes, i takes 0 and 2, so the odd trailing byte is
    ''' ignored. A pair matching no card in PlayingDeck.AllCards is dropped, so the list can hold
    ''' fewer cards than half the byte count.
    ''' </summary>
    Private Function BytesToCards(b As Byte()) As List(Of PlayingCard)
        Dim Cards As New List(Of PlayingCard)
        For i = 0 To b.Count - 2 Step 2
            Dim Card = PlayingDeck.AllCards.Find(Function(x) x.Suit = b(i) And x.Value = b(i + 1))
            If Card IsNot Nothing Then
                Cards.Add(Card)
            End If
        Next
        Return Cards
    End Function
    ''' <summary>
    ''' Card i fills bytes 2i (suit) and 2i+1 (value), so three cards give 6 bytes; an empty list
    ''' gives a zero-length array.
    ''' </summary>
    Private Function CardsToBytes(c As List(Of PlayingCard)) As Byte()
        Dim b(c.Count * 2 - 1) As Byte
        For i = 0 To c.Count - 1
            b(2 * i) = c(i).Suit
            b(2 * i + 1) = c(i).Value
        Next
        Return b
    End Function
End Module
''' <summary>
''' Each On method raises the matching event, so code subscribed to LobbyGameUpdater receives the
''' updates Lobby decodes.
''' </summary>
Class GameUpdater
    Public Event PlayersChanged()
    Public Event DealCards(Cards As List(Of PlayingCard), Dealer As Integer)
    Public Event CardsThrowed(Cards As List(Of PlayingCard))
    Public Event CardsPassed()
    Public Event Fault(PlayerID As Integer)
    Public Event RemoveCards(PlayerID As Integer, Amount As Integer)
    Public Event ChatMessage(Message As String, Player As String)
    Public Sub OnDealCards(Cards As List(Of PlayingCard), Dealer As Integer)
        RaiseEvent DealCards(Cards, Dealer)
    End Sub
    Public Sub OnCardsThrowed(Cards As List(Of PlayingCard))
        RaiseEvent CardsThrowed(Cards)
    End Sub
    Public Sub OnCardsPassed()
        RaiseEvent CardsPassed()
    End Sub
    Public Sub OnFault(PlayerIndex As Integer)
        RaiseEvent Fault(PlayerIndex)
    End Sub
    Public Sub OnPlayersChanged()
        RaiseEvent PlayersChanged()
    End Sub
    Public Sub OnChatMessage(Message As String, Player As String)
        RaiseEvent ChatMessage(Message, Player)
    End Sub
    Public Sub OnRemoveCards(PlayerID As Integer, Amount As Integer)
        RaiseEvent RemoveCards(PlayerID, Amount)
    End Sub
End Class
