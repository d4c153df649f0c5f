Imports Xunit

<Collection("Game")>
Public Class MenuTests
    Private ReadOnly Game As Card.Game

    Public Sub New(fixture As GameFixture)
        Game = fixture.Game
    End Sub

    <Fact>
    Public Sub SpinWheelPaysTheLandedSegment()
        Assert.Equal(Card.ChipDeck.ChipValue.Blue, Card.GameSettings.GetSpinWheelValue(0))
    End Sub
End Class
