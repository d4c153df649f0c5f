Imports Xunit

<Collection("Game")>
Public Class CardGameTests
    <Fact>
    Public Sub TurnSkipsSeatsWithoutCardsAndEndsWhenNoneHasAny()
        Run(Sub()
                Dim game As New CardGame, finished = 0
                AddHandler game.GameFinished, Sub() finished += 1
                For Each n In {0, 3, 0}
                    game.OtherHands.Add(n)
                Next
                ' Seat 0 holds no cards, so SetTurn passes it and the turn lands on seat 1, the
                ' only seat with cards.
                game.SetTurn(0)
                Assert.Equal(1, game.Turn)
                ' Past the last seat comes this player, whose hand is empty, then seat 0.
                game.SetTurn(2)
                Assert.Equal(1, game.Turn)
                ' Once this player holds a card, the search from seat 2 stops at this player,
                ' which Turn reports as -1.
                game.PlayerHand.Add(Cards("7S")(0))
                game.SetTurn(2)
                Assert.Equal(-1, game.Turn)
                Assert.Equal(0, finished)

                ' With every hand empty, SetTurn finds no seat, and GameFinished must fire exactly
                ' once.
                game.PlayerHand.Clear()
                game.OtherHands(1) = 0
                game.SetTurn(0)
                Assert.Equal(1, finished)
            End Sub)
    End Sub
End Class
