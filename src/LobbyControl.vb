''' <summary>
''' A self-drawn lobby panel that paints its own player list, title label and two buttons, passes
''' mouse input to those buttons, and polls for game updates on a timer. Start must run first: it
''' creates a GameUpdater, wires its events to rebuild the won-rounds list and re-raise them as this
''' control's events, starts polling and fills the list. WinnedRounds and the list items follow the
''' order of Players, so index i in each means the same player. WinRound adds a win after each
''' round, and LeaveLobby stops polling before leaving the game.
''' </summary>
Friend Class LobbyControl
    Inherits Control
    Protected Overrides Sub OnCreateControl()
        ' OnPaint clears and redraws the whole surface, so double buffering avoids flicker and
        ' ResizeRedraw forces a full repaint on every resize.
        DoubleBuffered = True
        SetStyle(ControlStyles.ResizeRedraw, True)
        MyBase.OnCreateControl()
    End Sub
    Public Property WinnedRounds As New List(Of Integer)
    Public Property MaxPlayers As Integer
    Public Property MinPlayers As Integer
    Public Property Bet As Integer
    Public Property Rounds As Integer = 0
    ''' <summary>
    ''' -1 means no dealer or winner has been recorded yet.
    ''' </summary>
    Public Property LastDealer As Integer = -1
    Public Property LastWinner As Integer = -1
    Public Property PlayersBetted As Integer = 0
    Private bsize As New Size(150, 50)
    Private f As New Font("Segoe UI", 18)
    Public Property StartEnabled As Boolean
        Get
            Return BStart.Enabled
        End Get
        Set(value As Boolean)
            BStart.Enabled = value
        End Set
    End Property
    Private WithEvents BLeave As New ButtonCode With {.Parent = Me, .Text = tr("Leave"), .Size = bsize, .Font = f}, BStart As New ButtonCode With {.Parent = Me, .Text = tr("Start"), .Size = bsize, .Font = f}
    ''' <summary>
    ''' Width here is read while the control is still being built, so OnSizeChanged sets the list
    ''' width again once the real size is known.
    ''' </summary>
    Private lc As New ListCode With {.Parent = Me, .Font = f, .Location = New Point(100, 100 + bsize.Height + 5), .Size = New Size(Width - 200, 0)}, pcl As New LabelCode With {.Parent = Me, .Font = f, .Location = New Point(0, 0), .Size = bsize, .FontTitle = f}
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.Clear(SurfaceColor)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        lc.Paint(e.Graphics)
        BLeave.Paint(e.Graphics)
        BStart.Paint(e.Graphics)
        pcl.Paint(e.Graphics)
        MyBase.OnPaint(e)
    End Sub
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        lc.Size = New Size(Width - 200, 0)
        pcl.Location = New Point(100, 100)
        pcl.Size = New Size(Width - 200, bsize.Height)
        ' Both buttons sit 100 px in from the bottom corners; with Width 800 and Height 600,
        ' BLeave lands at (100, 450) and BStart at (550, 450).
        BLeave.Location = New Point(100, Height - 100 - bsize.Height)
        BStart.Location = New Point(Width - 100 - bsize.Width, Height - 100 - bsize.Height)
        MyBase.OnSizeChanged(e)
    End Sub
    Public Sub Start()
        LobbyGameUpdater = New GameUpdater
        ' Every player change resets all win counts to zero and rebuilds the list from scratch.
        AddHandler LobbyGameUpdater.PlayersChanged, Sub()
                                                        lc.Items.Clear()
                                                        WinnedRounds.Clear()
                                                        For i = 0 To Players.Count - 1
                                                            WinnedRounds.Add(0)
                                                            lc.Items.Add(Players(i).Name & "|0 " & tr("won"))
                                                        Next
                                                        ' PlayersBetted is reset to the full player count
                                                        ' here.
                                                        PlayersBetted = Players.Count
                                                        RaiseEvent PlayersChanged()
                                                    End Sub
        AddHandler LobbyGameUpdater.DealCards, Sub() RaiseEvent GameStarted()
        AddHandler LobbyGameUpdater.ChatMessage, Sub(Message As String, Player As String) RaiseEvent AddMessage(Message, Player, False)
        t.Start()
        lc.Items.Clear()
        WinnedRounds.Clear()
        For i = 0 To Players.Count - 1
            WinnedRounds.Add(0)
            lc.Items.Add(Players(i).Name & "|0 " & tr("won"))
        Next
        Rounds = 0
        pcl.Title = MinPlayers & "-" & MaxPlayers & " " & tr("players") & " / " & tr("Bet") & ": " & Bet & MoneyUnit
    End Sub
    Public Sub LeaveLobby()
        t.Stop()
        CurrentPlayer.leaveGame()
        ' The game is ended as well only when a player list exists and this player is its host.
        If Players IsNot Nothing Then If CurrentPlayer.Host = CurrentPlayer.Name Then CurrentPlayer.endGame()
        Visible = False
        RaiseEvent LeavedLobby()
    End Sub
    Private Sub BLeave_Click() Handles BLeave.Click
        LeaveLobby()
    End Sub
    Private Sub BStart_Click() Handles BStart.Click
        ' Both bounds are inclusive: with MinPlayers 2 and MaxPlayers 4, a lobby of 2, 3 or 4
        ' players can start.
        If Players.Count <= MaxPlayers And Players.Count >= MinPlayers Then
            CurrentPlayer.setGamePrivate()
            RaiseEvent StartGame()
        Else
            Game.ShowNotification(tr("There must be ") & MinPlayers & "-" & MaxPlayers & " " & tr("players"))
            If PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_35, AudioPlayMode.Background)
            Invalidate()
        End If
    End Sub
    Private WithEvents t As New Timer With {.Interval = UpdateTime}
    Private Sub t_tick() Handles t.Tick
        CurrentPlayer.GetUpdate()
    End Sub
    Public Sub WinRound(Winner As Card_Server.Player)
        CurrentPlayer.setGamePublic()
        ' The winner is matched by Name; if no player has that name, FindIndex gives -1 and the
        ' indexing fails.
        WinnedRounds(Players.FindIndex(Function(x As Card_Server.Player) x.Name = Winner.Name)) += 1
        For i = 0 To Players.Count - 1
            ' Every list line is rebuilt from WinnedRounds by the same index.
            lc.Items(i) = Players(i).Name & "|" & WinnedRounds(i) & " " & tr("won")
        Next
        Rounds += 1
        LastWinner = Players.FindIndex(Function(x As Card_Server.Player) x.Name = Winner.Name)
    End Sub
#Region "Mouse"
    ''' <summary>
    ''' The buttons are drawn by this control rather than hosted as child controls, so every mouse
    ''' event is handed to both of them.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        BLeave.CheckMouseMove(e)
        BStart.CheckMouseMove(e)
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        BLeave.CheckMouseLeave()
        BStart.CheckMouseLeave()
        MyBase.OnMouseLeave(e)
    End Sub
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        BLeave.CheckMouseDown(e)
        BStart.CheckMouseDown(e)
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        BLeave.CheckMouseUp(e)
        BStart.CheckMouseUp(e)
        MyBase.OnMouseUp(e)
    End Sub
    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        BLeave.CheckMouseClick(e)
        BStart.CheckMouseClick(e)
        MyBase.OnMouseClick(e)
    End Sub
#End Region
#Region "Events"
    Public Event PlayersChanged()
    Public Event StartGame()
    Public Event GameStarted()
    Public Event LeavedLobby()
    Public Event AddMessage(Message As String, Player As String, LobbyMessage As Boolean)
#End Region
End Class
