' Animates the table from a timer with a 1 ms interval. Each tick moves the play-area offset and
' each hand card's X and Y offsets a sixth of the way to their targets, and moves each dealt card
' back a twelfth of the way to its seat. Other code sets the targets and calls t.Start. The timer
' stops itself once the summed remaining distance is at most 1 and no throws remain.
Partial Class CardGame
    Inherits Control
    Private vd As Integer = 0
    Private WithEvents t As New Timer With {.Interval = 1}
    Private Class DealEffectThrow
        Public CX As Double
        Public CY As Double
        Public WX As Double
        Public WY As Double
        Public CA As Double
        Public WA As Double
        Public DIF As Double = 1
    End Class
    Private deall As New List(Of DealEffectThrow)
    Private Sub Tick() Handles t.Tick
        vd = 0
        CardPlayYC += (CardPlayYW - CardPlayYC) / 6
        vd += Math.Abs(CardPlayYW - CardPlayYC)
        For i = 0 To PlayerHandLocY.Count - 1
            PlayerHandLocY(i) += (PlayerHandWantedY(i) - PlayerHandLocY(i)) / 6
            vd += Math.Abs(PlayerHandWantedY(i) - PlayerHandLocY(i))
        Next
        For i = 0 To PlayerHandLocX.Count - 1
            PlayerHandLocX(i) += (PlayerHandWantedX(i) - PlayerHandLocX(i)) / 6
            vd += Math.Abs(PlayerHandWantedX(i) - PlayerHandLocX(i))
        Next
        If deall.Count > 0 Then
            ' DIF is a squared distance in fractions of the control size, so 0.001 means the card
            ' is within about 0.03 of the size.
            deall.RemoveAll(Function(x As DealEffectThrow) x.DIF < 0.001)
            For Each d In deall
                d.CX += (d.WX - d.CX) / 12
                d.CY += (d.WY - d.CY) / 12
                d.CA += (d.WA - d.CA) / 12
                d.DIF = (d.CX - d.WX) ^ 2 + (d.CY - d.WY) ^ 2
            Next
        End If
        If vd <= 1 And deall.Count = 0 Then
            t.Stop()
            For i = 0 To PlayerHandLocY.Count - 1
                PlayerHandLocY(i) = PlayerHandWantedY(i)
            Next
            For i = 0 To PlayerHandLocX.Count - 1
                PlayerHandLocX(i) = PlayerHandWantedX(i)
            Next
        End If
        Invalidate()
    End Sub
End Class
