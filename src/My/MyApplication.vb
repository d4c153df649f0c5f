' Sets up the playing and chip decks when the application starts.
Namespace My

    Partial Friend Class MyApplication

        Private Sub ApplicationStartup() Handles Me.Startup
            Global.Card.PlayingDeck.InitCards(2)
            Global.Card.ChipDeck.InitChips()
        End Sub

    End Class

End Namespace
