' Events raised to the host for throws, turn changes, game end and action buttons.
Partial Class CardGame
    Inherits Control
    Public Event CardsThrowed(Cards As List(Of PlayingCard))
    Public Event TurnChanged()
    Public Event GameFinished()
    Public Event Action1()
    Public Event Action2()
End Class
