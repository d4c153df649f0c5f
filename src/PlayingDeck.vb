''' <summary>
''' Builds and renders a set of playing cards. InitCards walks every suit from Spades to
''' DisplayValue and every value from Ace to King, drawing each card's bitmap through DrawCardImage,
''' then adds jokers and renders the shared back image. Every generated card goes into AllCards, and
''' cards of the four real suits plus the jokers also go into StandardDeck, with the same instances
''' in both lists. The drawing methods share one module-level brush, pen, set of fonts and string
''' format, so the brush colour is set again before each fill or text draw. CardBack and both lists
''' stay empty until InitCards runs.
''' </summary>
Module PlayingDeck

#Region "Card Values and Suits"
    Public Const CardWidth As Integer = 150
    Public Const CardHeight As Integer = 220
    Private Const CardCenterWidth As Integer = 98
    Private Const CardCenterHeight As Integer = 158
    Private Const CardBackCenterWidth As Integer = 140
    Private Const CardBackCenterHeight As Integer = 210
    Private Const CardRoundRadius As Integer = 10

    ''' <summary>
    ''' Suits 1 to 4 are the real suits and DisplayValue ends the build loop. The number's parity
    ''' picks the colour: odd numbers (Spades, Clubs, DisplayValue) draw black and even numbers draw
    ''' red.
    ''' </summary>
    Enum CardSuit As Byte
        Other = 0
        Spades = 1
        Hearts = 2
        Clubs = 3
        Diamonds = 4
        DisplayValue = 5 ' Used internally to the deck utility
    End Enum

    ''' <summary>
    ''' Ace through King are numbered 1 to 13 so they can serve both as loop bounds in InitCards and
    ''' as the digits that GetShortName prints.
    ''' </summary>
    Enum CardValue As Byte
        Ace = 1
        Two = 2
        Three = 3
        Four = 4
        Five = 5
        Six = 6
        Seven = 7
        Eight = 8
        Nine = 9
        Ten = 10
        Jack = 11
        Queen = 12
        King = 13
        Joker = 14 ' Used internally to the deck utility
        DisplaySuit = 15 ' Used internally to the deck utility
    End Enum
#End Region


#Region "Standard Deck and Cards"

    Public AllCards As New List(Of PlayingCard)
    Public StandardDeck As New List(Of PlayingCard)

    ''' <summary>
    ''' This brush is mutated by every draw call, so drawing from two threads at once would race on
    ''' its colour.
    ''' </summary>
    Private b As New SolidBrush(Color.Black)
    Private p As New Pen(Color.Gray)
    Private sf As New StringFormat With {
        .Alignment = StringAlignment.Center,
        .LineAlignment = StringAlignment.Center
    }

    Private fontcenter As New Font("Arial", 72)
    Private fontvalue As New Font("Arial", 14)

    ''' <summary>
    ''' Stays Nothing until InitCards calls DrawCardBack.
    ''' </summary>
    Public CardBack As Image
    Private CardColor As Color = Color.FromArgb(255, 255, 255)


    ''' <summary>
    ''' Clears both lists first, so calling this again rebuilds them rather than appending. With the
    ''' default of 2 jokers, AllCards holds 5 suits × 13 values + 2 = 67 cards and StandardDeck
    ''' holds 4 × 13 + 2 = 54. A Jokers value of zero or less adds none.
    ''' </summary>
    Public Sub InitCards(Optional Jokers As Integer = 2)

        AllCards.Clear()
        StandardDeck.Clear()

        Dim s As Integer = 1

        Do While s <= CardSuit.DisplayValue

            Dim v As Integer = 1

            Do While v <= CardValue.King

                Dim NewCard As New PlayingCard With {
                    .Suit = s,
                    .Value = v,
                    .Title = System.Enum.GetName(GetType(CardSuit), s) & " " & System.Enum.GetName(GetType(CardValue), v),
                    .Image = DrawCardImage(s, v)
                }

                AllCards.Add(NewCard)

                ' The DisplayValue suit is rendered and kept in AllCards but is left out of the
                ' playable deck.
                If s >= CardSuit.Spades And s <= CardSuit.Diamonds Then StandardDeck.Add(NewCard)

                v = v + 1

            Loop

            s = s + 1

        Loop

        ' Each joker is a separate instance with an identical image, and it goes into both lists.
        For n = 1 To Jokers

            Dim NewCard As New PlayingCard With {
                .Suit = CardSuit.Other,
                .Value = CardValue.Joker,
                .Title = System.Enum.GetName(GetType(CardValue), CardValue.Joker),
                .Image = DrawCardImage(CardSuit.Other, CardValue.Joker)
            }

            AllCards.Add(NewCard)
            StandardDeck.Add(NewCard)

        Next

        DrawCardBack()

    End Sub

    ''' <summary>
    ''' Returns a new bitmap that the card owns. The card face is a white rounded rectangle; face
    ''' cards and jokers add a resource image; real suits add corner labels and, for Ace to Ten, a
    ''' large central symbol.
    ''' </summary>
    Private Function DrawCardImage(Suit As CardSuit, Value As CardValue) As Image

        Dim bmp As New Bitmap(CardWidth, CardHeight)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim rect As New Rectangle(0, 0, CardWidth, CardHeight)
        ' The centre box is centred on the card: 26 + 98 + 26 = 150 wide and 31 + 158 + 31 = 220
        ' high. The joker box below likewise uses 7 + 136 + 7 and 7 + 206 + 7.
        Dim centerrect As New Rectangle(26, 31, CardCenterWidth, CardCenterHeight)
        Dim valuerect As New Rectangle(0, 0, 35, 80)
        Dim JokerValueRect As New Rectangle(0, 0, 35, 35)
        Dim path = GetRoundedRectangle(rect, CardRoundRadius)

        g.Clear(Color.Transparent)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        b.Color = CardColor
        g.FillPath(b, path)
        g.DrawPath(p, path)

        If Value = CardValue.Jack Then g.DrawImage(My.Resources.Jack, centerrect)
        If Value = CardValue.Queen Then g.DrawImage(My.Resources.Queen, centerrect)
        If Value = CardValue.King Then g.DrawImage(My.Resources.King, centerrect)

        If Value = CardValue.Joker Then g.DrawImage(My.Resources.Joker, New Rectangle(7, 7, 136, 206))

        If Suit >= 1 And Suit <= 5 Then

            b.Color = Color.Red
            If Suit Mod 2 = 1 Then b.Color = Color.Black

            Dim SuitSymbol As String = ""
            SuitSymbol = GetCardSuitString(Suit)

            'Draw the large card symbols
            If Value < 11 Then g.DrawString(SuitSymbol, fontcenter, b, rect, sf)

            'Draw the upper left value and suit
            g.DrawString(GetShortName(Value) & vbNewLine & SuitSymbol, fontvalue, b, valuerect, sf)

            'Draw the lower right value and suit upside down
            Dim m As Drawing2D.Matrix = g.Transform
            ' A 180° turn about the card centre (75, 110) maps the top-left label box to the
            ' bottom-right. For example, the point (0, 0) lands on (150, 220).
            m.RotateAt(180, New PointF(75, 110))
            g.Transform = m
            g.DrawString(GetShortName(Value) & vbNewLine & SuitSymbol, fontvalue, b, valuerect, sf)

        End If

        ' Jokers carry suit Other (0), so they skip the block above and get value-only labels in
        ' red.
        If Suit = CardSuit.Other And Value = CardValue.Joker Then

            b.Color = Color.Red
            'Draw Joker Value and Suit
            g.DrawString(GetShortName(Value), fontvalue, b, JokerValueRect, sf)

            'Draw small joker
            Dim m As Drawing2D.Matrix = g.Transform
            m.RotateAt(180, New PointF(75, 110))
            g.Transform = m
            g.DrawString(GetShortName(Value), fontvalue, b, JokerValueRect, sf)

        End If

        ' Only the path and graphics are released; the bitmap is returned to the caller.
        path.Dispose()
        g.Dispose()
        Return bmp
    End Function

    Friend Function GetCardSuitString(Suit As CardSuit) As String

        Select Case Suit
            Case CardSuit.Spades
                Return "♠"
            Case CardSuit.Hearts
                Return "♥"
            Case CardSuit.Clubs
                Return "♣"
            Case CardSuit.Diamonds
                Return "♦"
            Case CardSuit.DisplayValue
                Return "●"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' The back image fills the inset area. Filling the outer rounded rectangle together with the
    ''' inner one in Alternate mode paints only the ring between them, which gives a white border
    ''' while the back picture stays visible inside.
    ''' </summary>
    Private Sub DrawCardBack()

        Dim bmp As New Bitmap(CardWidth, CardHeight)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim rect As New Rectangle(0, 0, CardWidth, CardHeight)
        Dim centerrect As New Rectangle(5, 5, CardBackCenterWidth, CardBackCenterHeight)

        g.Clear(Color.Transparent)
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        g.DrawImage(My.Resources.Back1, centerrect)

        Dim path = GetRoundedRectangle(centerrect, 5)
        path.FillMode = Drawing2D.FillMode.Winding
        path.AddPath(GetRoundedRectangle(rect, CardRoundRadius), False)

        path.FillMode = Drawing2D.FillMode.Alternate
        b.Color = CardColor
        g.FillPath(b, path)
        g.Dispose()

        CardBack = bmp
    End Sub

    ''' <summary>
    ''' Two to Ten come back as their number (Seven gives "7"), and faces and Ace as letters. Any
    ''' other value, such as Joker or DisplaySuit, falls through to the final symbol.
    ''' </summary>
    Private Function GetShortName(Value As CardValue) As String

        If Value > 1 And Value < 11 Then Return CStr(Value)
        If Value = CardValue.Jack Then Return "J"
        If Value = CardValue.Queen Then Return "Q"
        If Value = CardValue.King Then Return "K"
        If Value = CardValue.Ace Then Return "A"

        Return "֍"

    End Function


    ''' <summary>
    ''' Each corner is a quarter arc drawn inside a d × d square, where d is twice the radius. The
    ''' "- 1" keeps the right and bottom edges inside the rectangle's exclusive bounds. For example,
    ''' with a 150 × 220 card and radius 10, d is 20 and the top-right arc square spans (129, 0) to
    ''' (149, 20). A radius of 0 skips the arcs and leaves a plain rectangle.
    ''' </summary>
    Public Function GetRoundedRectangle(ByVal r As Rectangle, ByVal radius As Integer) As Drawing2D.GraphicsPath

        Dim d As Integer = CInt(radius * 2)

        Dim path As New Drawing2D.GraphicsPath()
        path.AddLine(r.Left + d, r.Top, r.Right - d - 1, r.Top)
        'top  right corner 
        If radius > 0 Then
            path.AddArc(Rectangle.FromLTRB(r.Right - d - 1, r.Top, r.Right - 1, r.Top + d), -90.0F, 90.0F)
        End If
        'right
        path.AddLine(r.Right - 1, r.Top + d, r.Right - 1, r.Bottom - d - 1)
        'bottom right 
        If radius > 0 Then
            path.AddArc(Rectangle.FromLTRB(r.Right - d - 1, r.Bottom - d - 1, r.Right - 1, r.Bottom - 1), 0.0F, 90.0F)
        End If
        'bottom
        path.AddLine(r.Right - d - 1, r.Bottom - 1, r.Left + d, r.Bottom - 1)
        'bottom left
        If radius > 0 Then
            path.AddArc(Rectangle.FromLTRB(r.Left, r.Bottom - d - 1, r.Left + d, r.Bottom - 1), 90.0F, 90.0F)
        End If
        'left
        path.AddLine(r.Left, r.Bottom - d - 1, r.Left, r.Top + d)
        'top left
        If radius > 0 Then
            path.AddArc(Rectangle.FromLTRB(r.Left, r.Top, r.Left + d, r.Top + d), 180.0F, 90.0F)
        End If
        ' Closing the figure joins the end of the left edge back to the start of the top edge.
        path.CloseFigure()

        Return path

    End Function

#End Region

End Module

''' <summary>
''' One card's suit, value, display title and rendered bitmap. The same instance can sit in both
''' AllCards and StandardDeck, so a change made through one list shows in the other.
''' </summary>
<Serializable>
Class PlayingCard
    Public Property Title As String
    Public Property Value As CardValue
    Public Property Suit As CardSuit
    Public Property Image As Image
End Class
