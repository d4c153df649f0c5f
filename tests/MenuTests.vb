Imports System.Windows.Forms
Imports Xunit

<Collection("Game")>
Public Class MenuTests
    Private ReadOnly Fixture As GameFixture
    Private ReadOnly Main As Game

    Public Sub New(fixture As GameFixture)
        Me.Fixture = fixture
        Main = fixture.Main
        fixture.Reset()
    End Sub

    <Fact>
    Public Sub NewPlayerRegistersOnlyAFreeName()
        ' Another machine registers Zed first, so that name is taken when the dialog tries it.
        Ask(Function() New Card_Server.Player().registerPlayer("Zed", "another-pc"))
        Dim dialog = Run(Function()
                             Dim d As New NewPlayer
                             d.Show()
                             ' OK with an empty name fills LabelMessage, and that text is kept to
                             ' detect the next message.
                             d.ButtonOK.PerformClick()
                             Return d
                         End Function)
        Dim empty = Run(Function() dialog.LabelMessage.Text)
        Assert.NotEqual("", empty)
        Run(Sub()
                dialog.TextBoxName.Text = "Zed"
                dialog.ButtonOK.PerformClick()
            End Sub)
        ' A taken name changes the message, leaves DialogResult at None and keeps Tester as the
        ' current player.
        WaitFor(Function() dialog.LabelMessage.Text <> empty)
        Assert.Equal(DialogResult.None, Run(Function() dialog.DialogResult))
        Assert.Equal("Tester", Lobby.CurrentPlayer.Name)

        Run(Sub()
                ' Spaces around the name are trimmed, and the accepted name becomes the current
                ' player and closes the dialog with OK.
                dialog.TextBoxName.Text = " Ann "
                dialog.ButtonOK.PerformClick()
            End Sub)
        WaitFor(Function() dialog.DialogResult = DialogResult.OK)
        Assert.Equal("Ann", Lobby.CurrentPlayer.Name)
        Run(Sub() dialog.Close())
    End Sub

    <Fact>
    Public Sub SpinPaysTheLandedSegment()
        Dim before = Ask(Function() Lobby.CurrentPlayer.GetPlayerStats).coins
        ' The wheel has come to rest at 100 degrees: the third value of the shipped wheel, 5.
        Run(Sub()
                ' Both angle fields are set to the same value, so the tick reads a wheel at rest
                ' and pays once.
                SetMember(Main.Spin, "wa", 100.0)
                SetMember(Main.Spin, "a", 100.0)
                Invoke(Main.Spin, "t_tick")
            End Sub)
        WaitFor(Function() Lobby.CurrentCoins = before + 5)
        Assert.Equal("Added 5" & GameSettings.MoneyUnit, Run(Function() Main.Notification.Text))
        Assert.Equal(before + 5, Ask(Function() Lobby.CurrentPlayer.GetPlayerStats).coins)
        ' Whole turns and the last segment's edge map onto the shipped values too.
        Assert.Equal(ChipDeck.ChipValue.Blue, GameSettings.GetSpinWheelValue(720))
        Assert.Equal(ChipDeck.ChipValue.Purple, GameSettings.GetSpinWheelValue(359.9))
    End Sub

    <Fact>
    Public Sub LevelsOpenFromTheirBetAndBackReturns()
        Run(Sub()
                ' With 100 coins the first two levels open and the third does not; the slider then
                ' holds nine level buttons.
                Lobby.CurrentCoins = 100
                Invoke(Main, "BPClick")
            End Sub)
        Assert.True(Run(Function() CType(Member(Main, "BP1"), ButtonCode).Enabled))
        Assert.True(Run(Function() CType(Member(Main, "BP2"), ButtonCode).Enabled))
        Assert.False(Run(Function() CType(Member(Main, "BP3"), ButtonCode).Enabled))
        Assert.Equal(9, Run(Function() CType(Member(Main, "hs"), HorizontalSliderCode).Buttons.Count))

        ' Back restores the four-button game menu, which includes the Lie button.
        Run(Sub() Invoke(Main, "BBACK_Click"))
        Dim menu = Run(Function() CType(Member(Main, "hs"), HorizontalSliderCode).Buttons.ToList)
        Assert.Contains(Run(Function() CType(Member(Main, "BLie"), ButtonCode)), menu)
        Assert.Equal(4, menu.Count)
    End Sub

    <Fact>
    Public Sub InfoAndRulesOpensTheHelpPage()
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)).FullName
        Dim browser = IO.Path.Combine(folder, "browser"), opened = IO.Path.Combine(folder, "opened")
        IO.File.WriteAllText(browser, "#!/bin/sh" & vbLf & "echo ""$@"" > '" & opened & "'" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & browser).WaitForExit()
        ' The help page is opened through the program named in BROWSER, and the wait ends when the
        ' script has recorded the help URL.
        Environment.SetEnvironmentVariable("BROWSER", browser)
        Run(Sub() Invoke(Main, "BInfoClick"))
        WaitFor(Function() IO.File.Exists(opened) AndAlso IO.File.ReadAllText(opened).Trim = GameSettings.HelpUrl)
    End Sub
End Class
