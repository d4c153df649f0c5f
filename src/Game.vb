Imports Card_Server

''' <summary>
''' Runs the card-game menu screen, which it draws and routes mouse input to itself instead of
''' relying on child controls. Navigation works by swapping the contents of the horizontal slider's
''' button list: main menu, then game type, then level, then find-lobby, then the lobby list, and
''' finally hosting or joining through LobbyC. Click handlers write SelectedGameType and
''' SelectedGameLevel, and the later screens, bets and lobby setup read them, so the type and level
''' must be chosen before any lobby step. Coin changes first re-read the stats from the server, then
''' update them there, then adjust CurrentCoins locally and show a notification that slides in and
''' out through the timer. Game_Load sets the player's name before InitPlayer and GoToMain run.
''' </summary>
Public Class Game
    ''' <summary>
    ''' Black with alpha 100, so the header band darkens the surface colour rather than hiding it.
    ''' </summary>
    Private wcol As Color = Color.FromArgb(100, 0, 0, 0)
    ''' <summary>
    ''' One brush is shared by the band and the text, and OnPaint sets its Color before each use.
    ''' </summary>
    Private b As New SolidBrush(wcol)
    Private tf As New Font("Segoe UI", 14)
    ''' <summary>
    ''' Header height in pixels, shared by the header rectangle, the top buttons' height and the
    ''' slider's top edge.
    ''' </summary>
    Const htop As Integer = 50
    ''' <summary>
    ''' Rebuilt from ClientSize in OnSizeChanged, so only its height is relied on before the first
    ''' resize.
    ''' </summary>
    Private rt As New Rectangle(0, 0, Me.ClientRectangle.Width, htop)
    Private sfl As New StringFormat With {.Alignment = StringAlignment.Near, .LineAlignment = StringAlignment.Center}
    Private sfc As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
    ''' <summary>
    ''' Card size in the slider, while the cover images are drawn at 660x460, leaving 40 pixels of
    ''' margin each way.
    ''' </summary>
    Private Const BigButtonWidth = 700
    Private Const BigButtonHeight = 500
    Private BigButtonSize As New Size(BigButtonWidth, BigButtonHeight)
    Private Const BigButtonDistance As Integer = 25
    Private Const BigButtonDistanceSide As Integer = 100
    ''' <summary>
    ''' Initial slider layout; OnSizeChanged overwrites Width, LocY, Height and ButtonY.
    ''' </summary>
    Private hs As New HorizontalSliderCode With {.Parent = Me, .CardDistance = BigButtonDistance, .CardSideDistance = BigButtonDistanceSide, .CardWidth = BigButtonWidth, .CardHeight = BigButtonHeight, .Width = Me.ClientSize.Width, .LocY = htop, .Height = Me.Height - htop}
    ''' <summary>
    ''' Written by the type-card clicks and read by InitLobbyC, InitGame, the EndGame handlers and
    ''' the lobby lookups.
    ''' </summary>
    Private SelectedGameType As GameSettings.GameType
    Private SelectedGameLevel As GameSettings.GameLevel

    ''' <summary>
    ''' Double buffering and ResizeRedraw avoid flicker, since the timer invalidates the whole form
    ''' every tick.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        Me.DoubleBuffered = True
        MyBase.SetStyle(ControlStyles.ResizeRedraw, True)
        MyBase.OnCreateControl()
    End Sub
    ''' <summary>
    ''' Paint order sets the stacking: surface, header band, name at the left, coins centred, slider
    ''' cards, enabled top buttons, and the slider's own drawing last, on top.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        e.Graphics.Clear(GameSettings.SurfaceColor)
        ' Restores the translucent colour, because the previous paint left the brush white.
        b.Color = wcol
        e.Graphics.FillRectangle(b, rt)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        b.Color = Color.White
        e.Graphics.DrawString(Lobby.CurrentPlayer.Name, tf, b, rt, sfl)
        e.Graphics.DrawString(GameSettings.MoneyUnit & Lobby.CurrentCoins, tf, b, rt, sfc)
        For Each bu In hs.Buttons
            bu.Paint(e.Graphics)
        Next
        ' Disabled top buttons are not drawn at all, which is how Back disappears on the main
        ' menu.
        For Each x In TopButtons
            If x.Enabled Then x.Paint(e.Graphics)
        Next
        hs.Paint(e.Graphics)
        MyBase.OnPaint(e)
    End Sub
    ''' <summary>
    ''' Centres the cards in the area below the header: for a client height of 900, ButtonY = (900 +
    ''' 50 - 500) / 2 = 225, so the cards span 225 to 725, centred on the midpoint of 50 to 900.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(e As EventArgs)
        rt = New Rectangle(0, 0, Me.ClientSize.Width, htop)
        hs.ButtonY = ((ClientSize.Height + htop - BigButtonHeight) / 2)
        hs.Width = ClientSize.Width
        hs.LocY = htop
        hs.Height = Height - htop
        ' Pins the spin-wheel button to the top-right corner of the header.
        BDS.Location = New Point(Width - BDS.Size.Width, 0)
        MyBase.OnSizeChanged(e)
    End Sub
    ''' <summary>
    ''' Runs only while a notification is moving; ShowNotification starts it and Tick stops it.
    ''' </summary>
    Private WithEvents t As New Timer With {.Interval = 1}
    Private Sub Tick() Handles t.Tick
        ' Easing step that covers one sixth of the remaining distance per tick: from -60 towards 0
        ' it goes -50, -41.7, -34.7 and so on, until the gap is under 0.5 and Tick snaps to the
        ' target.
        nyc += ((nyw - nyc) / 6)
        If Math.Abs(nyc - nyw) < 0.5 Then
            t.Stop()
            nyc = nyw
            ' A negative target only occurs on the slide-out, so the notification is hidden once
            ' it has left the screen.
            If nyc < 0 Then Notification.Visible = False
        End If
        Notification.Location = New Point((Width - Notification.Width) / 2, nyc)
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' nyc is the notification's current Y and nyw its target Y, both kept as Double so the
    ''' fractional easing accumulates.
    ''' </summary>
    Private nyc, nyw As Double
    Private topbuttonsize As New Size(150, htop)
    Private topbuttonimagesize As New Size(40, 40)
    ''' <summary>
    ''' The wheel is drawn at BigButtonHeight and scaled down to 40x40; SpinTheWheel handles its
    ''' click.
    ''' </summary>
    Private WithEvents BDS As New ButtonCode With {.Parent = Me, .Size = topbuttonsize, .Image = GameSettings.ZoomImage(GameSettings.DrawSpinWheel(BigButtonHeight), topbuttonimagesize.Width, topbuttonimagesize.Height)}
    ''' <summary>
    ''' Sits just below the 50-pixel header.
    ''' </summary>
    Private WithEvents BBACK As New ButtonCode With {.Parent = Me, .Size = topbuttonsize, .Text = tr("Back"), .Location = New Point(12, 62)}
    ''' <summary>
    ''' A fixed list used for painting and for every mouse routing loop.
    ''' </summary>
    Private TopButtons As New List(Of ButtonCode)({BDS, BBACK})

    Private Sub BBACK_Click() Handles BBACK.Click
        GoToMain()
    End Sub
    Private WithEvents BPresidenten As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Cover, 660, 460)}
    Private WithEvents BLie As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Cover, 660, 460)}
    Private WithEvents BSpinWheel As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawSpinWheelCard(660, 460)}
    Private WithEvents BInfo As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawInfoCard(660, 460)}
    ''' <summary>
    ''' Back is disabled here so that it is hidden and ignored on the main menu; the four main cards
    ''' replace whatever the slider held.
    ''' </summary>
    Private Sub GoToMain()
        BBACK.Enabled = False
        GameSettings.SurfaceLevel = GameSettings.GameLevel.Menu
        hs.Buttons.Clear()
        hs.Buttons.Add(BPresidenten)
        hs.Buttons.Add(BLie)
        hs.Buttons.Add(BSpinWheel)
        hs.Buttons.Add(BInfo)
    End Sub
    ''' <summary>
    ''' Only the game type is chosen here; the level comes from the next screen.
    ''' </summary>
    Private Sub BPClick() Handles BPresidenten.Click
        BBACK.Enabled = True
        SelectedGameType = GameSettings.GameType.Presidents
        GoToPresident()
    End Sub
    Private Sub BLClick() Handles BLie.Click
        BBACK.Enabled = True
        SelectedGameType = GameSettings.GameType.Lie
        GoToLie()
    End Sub
    Private Sub BSpinWheelClick() Handles BSpinWheel.Click
        SpinTheWheel()
    End Sub
    ''' <summary>
    ''' Type.GetType("Mono.Runtime") is Nothing outside Mono; under Mono the URL is handed to
    ''' xdg-open instead.
    ''' </summary>
    Private Sub BInfoClick() Handles BInfo.Click
        If Type.GetType("Mono.Runtime") Is Nothing Then System.Diagnostics.Process.Start(HelpUrl) Else System.Diagnostics.Process.Start("xdg-open", HelpUrl)
    End Sub
    Private WithEvents BPF As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Friendly, 660, 460)}
    Private WithEvents BP1 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.One, 660, 460)}
    Private WithEvents BP2 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Two, 660, 460)}
    Private WithEvents BP3 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Three, 660, 460)}
    Private WithEvents BP4 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Four, 660, 460)}
    Private WithEvents BP5 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Five, 660, 460)}
    Private WithEvents BP6 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Six, 660, 460)}
    Private WithEvents BP7 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Seven, 660, 460)}
    Private WithEvents BP8 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Presidents, GameSettings.GameLevel.Eight, 660, 460)}
    ''' <summary>
    ''' Lists the friendly card and eight levels; each paid level is enabled only when CurrentCoins
    ''' covers its bet, and the check is redone on every visit so it reflects the current coins. BPF
    ''' is never disabled here.
    ''' </summary>
    Private Sub GoToPresident()
        GameSettings.SurfaceLevel = GameSettings.GameLevel.Menu
        hs.Buttons.Clear()
        hs.Buttons.Add(BPF)
        hs.Buttons.Add(BP1)
        hs.Buttons.Add(BP2)
        hs.Buttons.Add(BP3)
        hs.Buttons.Add(BP4)
        hs.Buttons.Add(BP5)
        hs.Buttons.Add(BP6)
        hs.Buttons.Add(BP7)
        hs.Buttons.Add(BP8)
        BP1.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.One))
        BP2.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Two))
        BP3.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Three))
        BP4.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Four))
        BP5.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Five))
        BP6.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Six))
        BP7.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Seven))
        BP8.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Eight))
    End Sub
    ''' <summary>
    ''' Each level handler only records the level; the type was already fixed by BPClick or BLClick.
    ''' </summary>
    Private Sub BPFClick() Handles BPF.Click
        SelectedGameLevel = GameSettings.GameLevel.Friendly
        GoToFindLobby()
    End Sub
    Private Sub BP1Click() Handles BP1.Click
        SelectedGameLevel = GameSettings.GameLevel.One
        GoToFindLobby()
    End Sub
    Private Sub BP2Click() Handles BP2.Click
        SelectedGameLevel = GameSettings.GameLevel.Two
        GoToFindLobby()
    End Sub
    Private Sub BP3Click() Handles BP3.Click
        SelectedGameLevel = GameSettings.GameLevel.Three
        GoToFindLobby()
    End Sub
    Private Sub BP4Click() Handles BP4.Click
        SelectedGameLevel = GameSettings.GameLevel.Four
        GoToFindLobby()
    End Sub
    Private Sub BP5Click() Handles BP5.Click
        SelectedGameLevel = GameSettings.GameLevel.Five
        GoToFindLobby()
    End Sub
    Private Sub BP6Click() Handles BP6.Click
        SelectedGameLevel = GameSettings.GameLevel.Six
        GoToFindLobby()
    End Sub
    Private Sub BP7Click() Handles BP7.Click
        SelectedGameLevel = GameSettings.GameLevel.Seven
        GoToFindLobby()
    End Sub
    Private Sub BP8Click() Handles BP8.Click
        SelectedGameLevel = GameSettings.GameLevel.Eight
        GoToFindLobby()
    End Sub

    Private WithEvents BLF As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Friendly, 660, 460)}
    Private WithEvents BL1 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.One, 660, 460)}
    Private WithEvents BL2 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Two, 660, 460)}
    Private WithEvents BL3 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Three, 660, 460)}
    Private WithEvents BL4 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Four, 660, 460)}
    Private WithEvents BL5 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Five, 660, 460)}
    Private WithEvents BL6 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Six, 660, 460)}
    Private WithEvents BL7 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Seven, 660, 460)}
    Private WithEvents BL8 As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawCoverImage(GameSettings.GameType.Lie, GameSettings.GameLevel.Eight, 660, 460)}
    ''' <summary>
    ''' Same structure as GoToPresident, using the Lie covers.
    ''' </summary>
    Private Sub GoToLie()
        GameSettings.SurfaceLevel = GameSettings.GameLevel.Menu
        hs.Buttons.Clear()
        hs.Buttons.Add(BLF)
        hs.Buttons.Add(BL1)
        hs.Buttons.Add(BL2)
        hs.Buttons.Add(BL3)
        hs.Buttons.Add(BL4)
        hs.Buttons.Add(BL5)
        hs.Buttons.Add(BL6)
        hs.Buttons.Add(BL7)
        hs.Buttons.Add(BL8)
        BL1.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.One))
        BL2.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Two))
        BL3.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Three))
        BL4.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Four))
        BL5.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Five))
        BL6.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Six))
        BL7.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Seven))
        BL8.Enabled = (CurrentCoins >= GameSettings.GetBet(GameSettings.GameLevel.Eight))
    End Sub
    Private Sub BLFClick() Handles BLF.Click
        SelectedGameLevel = GameSettings.GameLevel.Friendly
        GoToFindLobby()
    End Sub
    Private Sub BL1Click() Handles BL1.Click
        SelectedGameLevel = GameSettings.GameLevel.One
        GoToFindLobby()
    End Sub
    Private Sub BL2Click() Handles BL2.Click
        SelectedGameLevel = GameSettings.GameLevel.Two
        GoToFindLobby()
    End Sub
    Private Sub BL3Click() Handles BL3.Click
        SelectedGameLevel = GameSettings.GameLevel.Three
        GoToFindLobby()
    End Sub
    Private Sub BL4Click() Handles BL4.Click
        SelectedGameLevel = GameSettings.GameLevel.Four
        GoToFindLobby()
    End Sub
    Private Sub BL5Click() Handles BL5.Click
        SelectedGameLevel = GameSettings.GameLevel.Five
        GoToFindLobby()
    End Sub
    Private Sub BL6Click() Handles BL6.Click
        SelectedGameLevel = GameSettings.GameLevel.Six
        GoToFindLobby()
    End Sub
    Private Sub BL7Click() Handles BL7.Click
        SelectedGameLevel = GameSettings.GameLevel.Seven
        GoToFindLobby()
    End Sub
    Private Sub BL8Click() Handles BL8.Click
        SelectedGameLevel = GameSettings.GameLevel.Eight
        GoToFindLobby()
    End Sub

    ''' <summary>
    ''' BLFR (lobby image drawn with False) joins a random open game; BLFC (True) opens the lobby
    ''' list.
    ''' </summary>
    Private WithEvents BLFR As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawLobbyImage(660, 460, False)}
    Private WithEvents BLFC As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawLobbyImage(660, 460, True)}
    ''' <summary>
    ''' Switches SurfaceLevel from Menu to the chosen level before showing the two lobby options.
    ''' </summary>
    Private Sub GoToFindLobby()
        GameSettings.SurfaceLevel = SelectedGameLevel
        hs.Buttons.Clear()
        hs.Buttons.Add(BLFR)
        hs.Buttons.Add(BLFC)
    End Sub
    Private Sub BLFCClick() Handles BLFC.Click
        GoToListLobby()
    End Sub
    ''' <summary>
    ''' First card on the list screen, and clicking it hosts a new game.
    ''' </summary>
    Private WithEvents BLLC As New ButtonCode With {.Parent = Me, .Size = BigButtonSize, .Image = GameSettings.DrawLobbyImage(660, 460, True)}
    ''' <summary>
    ''' ListLobbys is an Async Sub and is not awaited, so the host card appears at once and the game
    ''' cards are appended when the server answers.
    ''' </summary>
    Private Sub GoToListLobby()
        hs.Buttons.Clear()
        hs.Buttons.Add(BLLC)
        ListLobbys()
    End Sub
    Private Sub BLLCClick() Handles BLLC.Click
        HostGame()
    End Sub
    ''' <summary>
    ''' The host's player list starts with just the current player; only the host gets StartEnabled
    ''' = True, while JoinGame sets it False.
    ''' </summary>
    Private Sub HostGame()
        Players.Clear()
        Players.Add(CurrentPlayer)
        CurrentPlayer.hostGame(SelectedGameType, True, SelectedGameLevel)
        LobbyC.StartEnabled = True
        InitLobbyC()
    End Sub
    ''' <summary>
    ''' Shared by hosting and joining: the lobby limits and bet come from the selected type and
    ''' level, the chat is shown and reset, and the game control is prepared.
    ''' </summary>
    Private Sub InitLobbyC()
        Me.ButtonChat.Visible = True
        LobbyGameUpdater = New GameUpdater
        LobbyC.MaxPlayers = GameSettings.PlayerCountMax(SelectedGameType)
        LobbyC.MinPlayers = GameSettings.PlayerCountMin(SelectedGameType)
        LobbyC.Bet = GameSettings.GetBet(SelectedGameLevel)
        LobbyC.Visible = True
        LobbyC.Start()
        TextBoxChat.Text = " - - - -"
        InitGame()
    End Sub
    ''' <summary>
    ''' Only the updater for the selected game is initialised; the chat is brought forward so it
    ''' stays above the game control.
    ''' </summary>
    Private Sub InitGame()
        If SelectedGameType = GameSettings.GameType.Presidents Then President.InitGameUpdater()
        If SelectedGameType = GameSettings.GameType.Lie Then Lie.InitGameUpdater()
        PanelChat.BringToFront()
        Me.ButtonChat.BringToFront()
    End Sub
    ''' <summary>
    ''' Deducts the bet, then deals: the first round (Rounds = 0) deals with 0, and later rounds use
    ''' LobbyC.LastWinner.
    ''' </summary>
    Private Sub LobbyC_StartGame() Handles LobbyC.StartGame
        MinCoins(GameSettings.GetBet(SelectedGameLevel))
        If SelectedGameType = GameSettings.GameType.Presidents Then
            If LobbyC.Rounds = 0 Then President.Deal(0) Else President.Deal(LobbyC.LastWinner)
        End If
        If SelectedGameType = GameSettings.GameType.Lie Then
            If LobbyC.Rounds = 0 Then Lie.Deal(0) Else Lie.Deal(LobbyC.LastWinner)
        End If
    End Sub
    ''' <summary>
    ''' Each GameStarted event also deducts one bet.
    ''' </summary>
    Private Sub GameStarted() Handles LobbyC.GameStarted
        MinCoins(GameSettings.GetBet(SelectedGameLevel))
    End Sub
    ''' <summary>
    ''' A change in lobby membership resets the stored player hierarchy, and only for Presidents.
    ''' </summary>
    Private Sub PlayersChanged() Handles LobbyC.PlayersChanged
        If SelectedGameType = GameSettings.GameType.Presidents Then President.ResetPrevPlayerHierarchy()
    End Sub
    Private Sub LeavedLobby() Handles LobbyC.LeavedLobby
        Me.ButtonChat.Visible = False
        Me.PanelChat.Visible = False
    End Sub
    ''' <summary>
    ''' The sound plays only for messages that are not lobby messages, and only when PlaySounds is
    ''' on; every message is appended as "Player: text".
    ''' </summary>
    Private Sub AddMessage(Message As String, Player As String, LobbyMessage As Boolean) Handles LobbyC.AddMessage
        If (Not LobbyMessage) AndAlso PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_07, AudioPlayMode.Background)
        TextBoxChat.Text &= vbNewLine & Player & ": " & Message
    End Sub
    ''' <summary>
    ''' The winner is matched by Name; the payout is the bet times PlayersBetted, so a bet of 100
    ''' with 4 players betting adds 400.
    ''' </summary>
    Private Sub President_EndGame(Winner As Player) Handles President.EndGame
        LobbyC.WinRound(Winner)
        If Winner.Name = CurrentPlayer.Name Then
            CurrentPlayer.addWin()
            AddCoins(GameSettings.GetBet(SelectedGameLevel) * LobbyC.PlayersBetted)
        End If
    End Sub
    Private Sub Lie_EndGame(Winner As Player) Handles Lie.EndGame
        LobbyC.WinRound(Winner)
        If Winner.Name = CurrentPlayer.Name Then
            CurrentPlayer.addWin()
            AddCoins(GameSettings.GetBet(SelectedGameLevel) * LobbyC.PlayersBetted)
        End If
    End Sub
    ''' <summary>
    ''' Hover state goes to the slider cards, then the top buttons, then the slider itself; down, up
    ''' and click events are not sent to the slider.
    ''' </summary>
    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        For Each x In hs.Buttons
            x.CheckMouseMove(e)
        Next
        For Each x In TopButtons
            x.CheckMouseMove(e)
        Next
        hs.CheckMouseMove(e)
        MyBase.OnMouseMove(e)
    End Sub
    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        For Each x In hs.Buttons
            x.CheckMouseLeave()
        Next
        For Each x In TopButtons
            x.CheckMouseLeave()
        Next
        hs.CheckMouseLeave()
        MyBase.OnMouseLeave(e)
    End Sub
    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        For Each x In hs.Buttons
            x.CheckMouseDown(e)
        Next
        For Each x In TopButtons
            x.CheckMouseDown(e)
        Next
        MyBase.OnMouseDown(e)
    End Sub
    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        For Each x In hs.Buttons
            x.CheckMouseUp(e)
        Next
        For Each x In TopButtons
            x.CheckMouseUp(e)
        Next
        MyBase.OnMouseUp(e)
    End Sub
    ''' <summary>
    ''' Click handlers such as GoToPresident clear and refill hs.Buttons, which would break the For
    ''' Each; comparing against the snapshot count stops the loop once the list has changed.
    ''' </summary>
    Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
        Dim ct = hs.Buttons.Count
        For Each x In hs.Buttons
            x.CheckMouseClick(e)
            If hs.Buttons.Count <> ct Then Exit For
        Next
        For Each x In TopButtons
            x.CheckMouseClick(e)
        Next
        MyBase.OnMouseClick(e)
    End Sub

    ''' <summary>
    ''' The panel spans the width with 12-pixel margins and ends 12 pixels above the chat button;
    ''' each click toggles it.
    ''' </summary>
    Private Sub ButtonChat_Click(sender As Object, e As EventArgs) Handles ButtonChat.Click
        PanelChat.Location = New Point(12, 12)
        PanelChat.Size = New Size(ClientSize.Width - 24, ButtonChat.Location.Y - 24)
        PanelChat.Visible = Not PanelChat.Visible
        TextBoxChatTyp.Focus()
    End Sub

    ''' <summary>
    ''' Enter sends the trimmed text, echoes it locally as "Me:", and clears the box; Handled stops
    ''' the key from being processed further.
    ''' </summary>
    Private Sub TextBoxChatTyp_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBoxChatTyp.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            CurrentPlayer.SendMessage(TextBoxChatTyp.Text.Trim)
            TextBoxChat.Text &= vbNewLine & "Me: " & TextBoxChatTyp.Text.Trim
            TextBoxChatTyp.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Load order matters: the game controls get their back-reference and are hidden, the load
    ''' screen shows for 2.5 seconds, the player is looked up by machine name, and only then are the
    ''' coins loaded and the main menu built.
    ''' </summary>
    Private Async Sub Game_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        President.MainGame = Me
        Lie.MainGame = Me
        LoadScreen.BackColor = GameSettings.GetSurfaceColor(GameSettings.GameLevel.Menu)
        LoadScreen.Image = GameSettings.DrawLoadScreen(1600, 1250)
        President.Visible = False
        Lie.Visible = False
        Spin.Visible = False
        LobbyC.Visible = False
        Me.ButtonChat.Visible = False
        PanelChat.Visible = False
        My.Computer.Audio.Play(My.Resources.DM_CGS_12, AudioPlayMode.Background)
        Await Task.Delay(2500)
        CurrentPlayer.Name = Await CurrentPlayer.getPlayerByPC_Name(System.Environment.MachineName)
        ' An empty name means no player is known for this machine, so the dialog runs modally
        ' before the load screen is removed.
        If CurrentPlayer.Name = "" Then NewPlayer.ShowDialog()
        LoadScreen.Visible = False
        InitPlayer()
        GoToMain()
        If AutoUpdater.Main.CheckUpdate(GameSettings.UpdateUrl, GameSettings.Version) Then
            Try
                MsgBox(tr("Please update Cards! to the latest version."))
                ' Quoting the URL passes it to the updater as a single argument; the form closes
                ' only if the launch did not throw.
                System.Diagnostics.Process.Start(Application.StartupPath & "/AutoUpdater.exe", """" & UpdateUrl & """")
                Me.Close()
            Catch ex As Exception
                MsgBox("An error occurred when trying to update.", vbExclamation)
            End Try
        End If
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Not awaited by Game_Load, so the menu appears first and the coins show once the stats
    ''' arrive.
    ''' </summary>
    Private Async Sub InitPlayer()
        Dim cps = Await CurrentPlayer.GetPlayerStats
        CurrentCoins = cps.coins
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Starts one notification height above the top edge and slides down to 0; after TitleShowTime
    ''' the target becomes minus the height and the timer slides it back out. Overlapping calls
    ''' share nyc and nyw, so the later call takes over the motion.
    ''' </summary>
    Friend Async Sub ShowNotification(Text As String)
        Notification.Text = Text
        nyc = 0 - Notification.Height
        Notification.Location = New Point((Width - Notification.Width) / 2, nyc)
        nyw = 0
        Notification.Visible = True
        t.Start()
        Await Task.Delay(TitleShowTime)
        nyw = 0 - Notification.Height
        t.Start()
    End Sub

    ''' <summary>
    ''' Re-reads the server balance first, so the local total rests on fresh data: a server balance
    ''' of 500 plus 400 shows 900.
    ''' </summary>
    Friend Async Sub AddCoins(Number As Integer)
        Dim cps = Await CurrentPlayer.GetPlayerStats
        CurrentCoins = cps.coins
        Await CurrentPlayer.addCoins(Number)
        CurrentCoins += Number
        Me.Invalidate()
        If PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_45, AudioPlayMode.Background)
        ShowNotification(tr("Added ") & Number & MoneyUnit)
    End Sub

    ''' <summary>
    ''' Mirrors AddCoins with a subtraction and without the sound.
    ''' </summary>
    Friend Async Sub MinCoins(Number As Integer)
        Dim cps = Await CurrentPlayer.GetPlayerStats
        CurrentCoins = cps.coins
        Await CurrentPlayer.removeCoins(Number)
        CurrentCoins -= Number
        Me.Invalidate()
        ShowNotification(tr("Removed ") & Number & MoneyUnit)
    End Sub

    ''' <summary>
    ''' The server decides whether a spin is allowed; a refusal only plays a sound and shows a
    ''' notice.
    ''' </summary>
    Private Async Sub SpinTheWheel() Handles BDS.Click
        Dim can = Await CurrentPlayer.SpinTheWheel
        If can Then
            Dim cps = Await CurrentPlayer.GetPlayerStats
            Spin.InitSpinWheel()
        Else
            ShowNotification(tr("You've already spinned today!"))
            If PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_35, AudioPlayMode.Background)
        End If
    End Sub

    ''' <summary>
    ''' Shows a wait cursor during the lookup; Floor(NextDouble * Count) gives an index from 0 to
    ''' Count - 1, so with 3 games and 0.7 the index is Floor(2.1) = 2.
    ''' </summary>
    Private Async Sub BLFRClick() Handles BLFR.Click
        Cursor = Cursors.WaitCursor
        Dim gl = Await CurrentPlayer.getActiveGames(SelectedGameType, SelectedGameLevel)
        If gl.Count = 0 Then
            ShowNotification(tr("No games available to join."))
            If PlaySounds Then My.Computer.Audio.Play(My.Resources.DM_CGS_35, AudioPlayMode.Background)
        Else
            Dim RanHost As Integer = Math.Floor(New Random().NextDouble * gl.Count)
            JoinGame(gl(RanHost))
        End If
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Adds one card per active game, with the card's Text holding the host passed to JoinGame; Btn
    ''' is declared inside the loop, so each lambda keeps its own card.
    ''' </summary>
    Private Async Sub ListLobbys()
        Dim gl = Await CurrentPlayer.getActiveGames(SelectedGameType, SelectedGameLevel)
        For i = 0 To gl.Count - 1
            Dim Btn As New ButtonCode With {.Parent = Me, .Text = gl(i), .Size = BigButtonSize}
            AddHandler Btn.Click, Sub() JoinGame(Btn.Text)
            hs.Buttons.Add(Btn)
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds Players from the server's reply; if the reply has no player list, the lobby list is
    ''' reloaded instead. A joiner cannot start the game.
    ''' </summary>
    Private Async Sub JoinGame(Host As String)
        Dim px = Await CurrentPlayer.joinGame(Host)
        Players.Clear()
        If px.Players IsNot Nothing Then
            For i = 0 To px.Players.Count - 1
                Players.Add(New Player(px.Players(i)))
            Next
            Me.LobbyC.StartEnabled = False
            InitLobbyC()
        Else
            GoToListLobby()
        End If
    End Sub
End Class
