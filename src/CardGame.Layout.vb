' Pixel constants and drawing resources shared by the layout, input and paint code, which treat a
' card as 150 by 220 px with its centre 75 and 110 px from the corner. midr is the drop zone for
' thrown cards and invr is the area repainted after table changes; both are rebuilt in
' OnSizeChanged. orderf sorts the hand.
Partial Class CardGame
    Inherits Control
    Private Const CardStackWidth = 50
    Private Const CardStackWidthOther = 25
    Private Const CardHoveredY = 35
    Private Const CardSelectedY = 70
    Private Const CardPlayYMax = 25
    Private Const CardPlayYMin = -147
    Private Const CardOtherY = -147
    Private Const CardGroupAngle = 25
    Private Const CardTurnPointDist = 12
    Private midr As New Rectangle(220, 220, Width - 440, Height - 440 - 25 - CardSelectedY)
    Private phw As Integer
    Private phx As Integer
    Private b As New SolidBrush(Color.Black)
    Private p As New Pen(Color.Gray)
    Private sf As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
    Private fn As New Font("Segoe UI", 12)
    Private fp As New Font("Segoe UI", 24)
    Private invr As New Rectangle(0, 0, 0, 0)
    Private orderf As Func(Of PlayingCard, Integer) = Function(x) x.Value

End Class
