' Holds the program-wide settings and the GDI+ routines that paint game tiles, lobby tiles, the
' spin wheel, the logo and the load screen as bitmaps. Each Draw routine creates a new Bitmap,
' paints it through a Graphics that is disposed at the end, and returns the bitmap for the caller
' to own. The routines share one brush and a few fonts and string formats, and they set the brush
' color before each fill. Level-dependent pieces come from GetSurfaceColor, GetChipValue and
' GetBet. The wheel drawing and GetSpinWheelValue read the same resource list, so an angle maps
' back onto a drawn slice.
Imports System.Drawing.Drawing2D
Module GameSettings

    Public Enum GameType
        Presidents = 0
        Lie = 1
        Manillen = 2
        Poker = 3
    End Enum


    ''' <summary>
    ''' Menu and Cover are negative, so comparisons such as Level &gt; Friendly select only the paid
    ''' levels One through Eight.
    ''' </summary>
    Public Enum GameLevel
        Menu = -2
        Cover = -1
        Friendly = 0
        One = 1
        Two = 2
        Three = 3
        Four = 4
        Five = 5
        Six = 6
        Seven = 7
        Eight = 8
    End Enum

    Public Property PlaySounds As Boolean = True
    Public Property MoneyUnit As String = "₩"
    Public Property UpdateTime As Integer = 1500
    Public Property TitleShowTime As Integer = 8000
    Public Property ShowDealEffect As Boolean = True
    Public ReadOnly Version As Integer = 2
    Public ReadOnly VersionName As String = "1.1.0"

    Public ReadOnly HelpUrl As String = "https://cards.example/Projects/Cards.html"
    Public ReadOnly UpdateUrl As String = "https://www.cards.example/Projects/Versions/CardsHDPI.txt"

    Public ReadOnly DatabaseID As String = "YOUR_DATABASE_ID"
    ''' <summary>
    ''' Backing value for SurfaceLevel. Its starting value of 1 (One) matches the initial
    ''' SurfaceColor, which equals the color GetSurfaceColor returns for One.
    ''' </summary>
    Private cl As Integer = 1

    ''' <summary>
    ''' Setting the level recolors SurfaceColor at once, so the two stay in step as long as
    ''' SurfaceColor is not assigned on its own.
    ''' </summary>
    Public Property SurfaceLevel As GameLevel
        Get
            Return cl
        End Get
        Set(value As GameLevel)
            cl = value
            UpdateSurface()
        End Set
    End Property

    Private Sub UpdateSurface()
        SurfaceColor = GetSurfaceColor(cl)
    End Sub

    ''' <summary>
    ''' Takes an Integer, so enum members and raw numbers both work. Values outside Menu..Eight
    ''' match no case and return the default, empty Color.
    ''' </summary>
    Public Function GetSurfaceColor(level As Integer) As Color
        Select Case level
            Case GameLevel.Menu : Return Color.FromArgb(0, 164, 145)
            Case GameLevel.Cover : Return Color.FromArgb(0, 163, 42)
            Case GameLevel.Friendly : Return Color.FromArgb(0, 164, 145)
            Case GameLevel.One : Return Color.FromArgb(0, 164, 145)
            Case GameLevel.Two : Return Color.FromArgb(0, 97, 174)
            Case GameLevel.Three : Return Color.FromArgb(0, 163, 42)
            Case GameLevel.Four : Return Color.FromArgb(158, 0, 154)
            Case GameLevel.Five : Return Color.FromArgb(115, 2, 165)
            Case GameLevel.Six : Return Color.FromArgb(172, 155, 0)
            Case GameLevel.Seven : Return Color.FromArgb(180, 99, 0)
            Case GameLevel.Eight : Return Color.FromArgb(164, 7, 7)
        End Select
    End Function

    Public Property SurfaceColor As Color = Color.FromArgb(0, 164, 145)

    Public ReadOnly Property SoundYourTurn As IO.UnmanagedMemoryStream
        Get
            Return My.Resources.DM_CGS_28
        End Get
    End Property

    Public ReadOnly Property SoundOtherTurn As IO.UnmanagedMemoryStream
        Get
            Return My.Resources.DM_CGS_21
        End Get
    End Property

    ''' <summary>
    ''' Shared fonts for every Draw routine: titles, small labels and the large curved text.
    ''' </summary>
    Private f As New Font("Segoe UI", 18)
    Private fs As New Font("Segoe UI", 11)
    Private fb As New Font("Segoe UI", 48)
    ''' <summary>
    ''' One brush serves all fills and text. Each routine sets its Color right before use, so none
    ''' may rely on the color another routine left behind.
    ''' </summary>
    Private b As New SolidBrush(Color.White)

    ''' <summary>
    ''' Top-centered format for the titles drawn at (Width / 2, 5).
    ''' </summary>
    Private sf As New StringFormat With {
        .Alignment = StringAlignment.Center,
        .LineAlignment = StringAlignment.Near
    }

    ''' <summary>
    ''' Anchors text by its bottom-right corner; used for the bet label.
    ''' </summary>
    Private sfr As New StringFormat With {
        .Alignment = StringAlignment.Far,
        .LineAlignment = StringAlignment.Far
    }

    ''' <summary>
    ''' Anchors text by its bottom-left corner; used for the player range.
    ''' </summary>
    Private sfl As New StringFormat With {
        .Alignment = StringAlignment.Near,
        .LineAlignment = StringAlignment.Far
    }

    ''' <summary>
    ''' Right-aligned and vertically centered; used for wheel labels and the version string.
    ''' </summary>
    Private sfrc As New StringFormat With {
        .Alignment = StringAlignment.Far,
        .LineAlignment = StringAlignment.Center
    }

    Private Const CardGroupAngle As Integer = 25

    Public Function DrawCoverImage(Type As GameType, Level As GameLevel, Width As Integer, Height As Integer) As Image
        Dim cvr As New Bitmap(Width, Height)

        Using g = Graphics.FromImage(cvr)
            g.Clear(Color.Transparent)
            g.SmoothingMode = SmoothingMode.HighQuality

            Dim gp As GraphicsPath = GetRoundedRectangle(New Rectangle(0, 0, Width, Height), 5)
            b.Color = GetSurfaceColor(Level)

            g.FillPath(b, gp)

            b.Color = Color.White
            Dim suits As String = GetCardSuitString(PlayingDeck.CardSuit.Spades) & " "
            suits &= GetCardSuitString(PlayingDeck.CardSuit.Hearts) & " "
            suits &= GetCardSuitString(PlayingDeck.CardSuit.Clubs) & " "
            suits &= GetCardSuitString(PlayingDeck.CardSuit.Diamonds)

            If Type = GameType.Presidents Then
                g.DrawString(tr("President"), f, b, Width / 2, 5, sf)

                Dim mtx As Matrix = g.Transform
                mtx.Reset()
                Dim piv As New Point(Width / 2, Height / 2)
                Dim crd = PlayingDeck.StandardDeck.Where(Function(x) x.Value = PlayingDeck.CardValue.Two).ToList

                ' Starts the fan at minus half its total sweep so it is centered on the vertical.
                ' With four twos, the first card is drawn at -50 degrees and the rest at -25, 0
                ' and 25.
                mtx.RotateAt(-crd.Count * CardGroupAngle / 2, piv)

                For Each c As PlayingCard In crd
                    ' The matrix is reassigned on each pass because Graphics.Transform works on
                    ' copies; changing mtx alone would not affect drawing.
                    g.Transform = mtx
                    ' The -75/-110 offsets place the card image relative to the pivot. Every card
                    ' drawing in this module uses the same offsets.
                    g.DrawImage(c.Image, New Point(piv.X - 75, piv.Y - 110))

                    mtx.RotateAt(CardGroupAngle, piv)
                Next

                ' Resets to identity before the curved suit text, so the text is not rotated with
                ' the last card.
                mtx.Reset()
                g.Transform = mtx

                ' (2π / 360) · 175 passes 175 degrees expressed in radians.
                ChipDeck.DrawCurvedText(g, suits, piv, Height / 2 + 48, (2 * Math.PI / 360) * 175, fb, b)
            End If

            If Type = GameType.Lie Then
                g.DrawString(tr("Lie"), f, b, Width / 2, 5, sf)

                Dim mtx As Matrix = g.Transform
                mtx.Reset()
                Dim piv As New Point(Width / 2, Height / 2)
                Dim crd = PlayingDeck.StandardDeck.Where(Function(x) x.Value = PlayingDeck.CardValue.Joker).ToList

                ' The start angle comes from the number of jokers, while the loop below always
                ' draws four backs at 25-degree steps.
                mtx.RotateAt(-crd.Count * CardGroupAngle / 2, piv)

                For i = 0 To 3
                    g.Transform = mtx
                    g.DrawImage(PlayingDeck.CardBack, New Point(piv.X - 75, piv.Y - 110))

                    mtx.RotateAt(CardGroupAngle, piv)
                Next

                mtx.Reset()
                g.Transform = mtx
                ' Needs at least one joker in StandardDeck, since First throws on an empty list.
                ' The joker is drawn upright over the fanned backs.
                g.DrawImage(crd.First.Image, New Point(piv.X - 75, piv.Y - 110))

                ChipDeck.DrawCurvedText(g, suits, piv, Height / 2 + 48, (2 * Math.PI / 360) * 175, fb, b)
            End If

            ' Cover tiles get no bet label. Other levels show GetBet, which is 0 for Friendly.
            If Not Level = GameLevel.Cover Then
                g.DrawString(tr("Bet") & ": " & GetBet(Level) & MoneyUnit, f, b, Width - 5, Height - 5, sfr)
            End If
            g.DrawString(PlayerCountMin(Type) & "-" & PlayerCountMax(Type) & " " & tr("players"), f, b, 5, Height - 5, sfl)

            ' Chip stacks appear only for One through Eight. For Four, Level Mod 3 is 1 and Level
            ' Mod 4 is 0, so the six stacks get 4, 4, none, 3, 3 and 4 chips.
            If Level > GameLevel.Friendly Then
                Dim val As ChipDeck.ChipValue = GetChipValue(Level)

                If Level Mod 3 > 0 Then
                    ChipDeck.DrawChipStack(g, val, 3 + Math.Floor(Level / 4), New Point(150, 150))
                End If
                If Level Mod 3 < 3 Then
                    ChipDeck.DrawChipStack(g, val, 2 + Math.Floor(Level / 2), New Point(100, 230))
                End If

                If Level Mod 4 > 0 Then
                    ChipDeck.DrawChipStack(g, val, 2 + Math.Floor(Level / 2.5), New Point(175, 400))
                End If
                If Level Mod 4 < 4 Then
                    ChipDeck.DrawChipStack(g, val, 2 + Math.Floor(Level / 3), New Point(Width - 100, 200))
                End If
                If Level Mod 3 > 0 Then
                    ChipDeck.DrawChipStack(g, val, 1 + Math.Floor(Level / 2), New Point(Width - 70, 280))
                End If
                If Level Mod 3 < 3 Then
                    ChipDeck.DrawChipStack(g, val, 3 + Math.Floor(Level / 4), New Point(Width - 120, 350))
                End If
            End If
        End Using

        Return cvr
    End Function

    ''' <summary>
    ''' Draws a lobby tile on the Cover color. A random lobby shows four dice at different
    ''' rotations; a custom lobby shows one die of size Height / 3 in the center.
    ''' </summary>
    Public Function DrawLobbyImage(Width As Integer, Height As Integer, Custom As Boolean) As Image
        Dim cvr As New Bitmap(Width, Height)

        Using g = Graphics.FromImage(cvr)
            g.Clear(Color.Transparent)
            g.SmoothingMode = SmoothingMode.HighQuality

            Dim gp As GraphicsPath = GetRoundedRectangle(New Rectangle(0, 0, Width, Height), 5)
            b.Color = GetSurfaceColor(GameLevel.Cover)

            g.FillPath(b, gp)

            b.Color = Color.White

            If Not Custom Then
                g.DrawString(tr("Random lobby"), f, b, Width / 2, 5, sf)

                Dim sz As Integer = 100

                ' Dice positions scale with the tile. For a 400-wide tile, the lower row sits at x
                ' = 100, 200 and 320, and the upper die at x = 150.
                Dice.DrawDice(g, 3, sz, New Point(Width / 4, Height * 2 / 3))
                Dice.DrawDice(g, 6, sz, New Point(Width / 2, Height * 2 / 3), 90)
                Dice.DrawDice(g, 2, sz, New Point(Width / 5 * 4, Height * 2 / 3), -90)
                Dice.DrawDice(g, 5, sz, New Point((Width / 4 + Width / 2) / 2, Height / 3 + 75), 45)
            Else
                g.DrawString(tr("Custom lobby"), f, b, Width / 2, 5, sf)

                Dice.DrawDice(g, 1, Height / 3, New Point(Width / 2, Height / 2))
            End If
        End Using

        Return cvr
    End Function

    ''' <summary>
    ''' Edge length of the wheel bitmap that DrawSpinWheelCard and DrawLoadScreen render.
    ''' </summary>
    Public SpinWheelSize As Integer = 500

    Public Function DrawSpinWheel(Size As Integer) As Image
        Dim cvr As New Bitmap(Size, Size)
        Using g = Graphics.FromImage(cvr)
            g.Clear(Color.Transparent)
            g.SmoothingMode = SmoothingMode.HighQuality
            g.InterpolationMode = InterpolationMode.HighQualityBicubic

            b.Color = Color.Black

            Dim r As New Rectangle(0, 0, Size - 1, Size - 1)

            g.FillEllipse(b, r)


            b.Color = Color.White
            ' Each entry of the cvs resource becomes one slice. Entries are trimmed and converted
            ' to ChipValue, so each must hold the chip's numeric value.
            Dim vals() As String = My.Resources.cvs.Split(vbCrLf)
            ' a2 is half a slice in degrees; the wedge path spans 2 · a2 = 360 / n degrees.
            Dim a2 As Double = 180 / vals.Count
            ' Chip size is the wheel circumference per slice divided by 1.5. For Size 500 and 10
            ' slices, that is about 157 / 1.5 ≈ 105 pixels.
            Dim chipSz As Integer = ((Math.PI * Size) / vals.Count) / 1.5

            Dim mtx As Matrix = g.Transform
            ' Each chip image is drawn here: near the right edge, vertically centered on the
            ' horizontal radius, so that after rotation it sits inside its slice.
            Dim dr As New Rectangle(Size - (chipSz * 1.5), Size / 2 - (chipSz / 2), chipSz, chipSz)
            ' The wedge is built once along the positive x axis and then rotated for each slice.
            Dim gp As New GraphicsPath
            gp.StartFigure()
            gp.AddLine(New PointF(Size / 2, Size / 2), New PointF(Size, Size / 2))
            gp.AddArc(r, 0, CSng(a2 * 2))
            gp.CloseFigure()

            Dim blb As New LinearGradientBrush(New Point(Size / 2, Size / 2), New Point(Size, Size / 2), Color.White, Color.Black)

            Dim lvl As GameLevel
            For i = 0 To vals.Count - 1
                Dim sc As ChipDeck.ChipValue = vals(i).Trim
                mtx.Reset()
                ' Rotates to slice i. With 10 slices, slice 3 starts at 108 degrees; the rotation
                ' is clockwise on screen because y points down.
                mtx.RotateAt((i * 360) / vals.Count, New PointF(Size / 2, Size / 2))
                g.Transform = mtx
                blb.LinearColors = {ChipDeck.GetChipColor(sc), Color.Black}
                g.FillPath(blb, gp)

                g.DrawLine(Pens.Gray, CSng(Size / 2), CSng(Size / 2), Size, CSng(Size / 2))

                ' Rotates a further half slice so the label and chip lie along the slice's center
                ' line.
                mtx.RotateAt(a2, New PointF(Size / 2, Size / 2))
                g.Transform = mtx
                g.DrawString(MoneyUnit & ChipDeck.GetChipValueString(sc), fs, b, New PointF(Size - (chipSz * 2), Size / 2), sfrc)

                g.DrawImage(ChipDeck.Chips.Where(Function(x) x.Value = sc).First.Image, dr)

                ' Keeps the largest entry so the middle of the wheel shows the highest chip.
                If vals(i) > lvl Then lvl = vals(i)

            Next
            blb.Dispose()
            gp.Dispose()

            mtx.Reset()
            g.Transform = mtx
            g.DrawImage(ChipDeck.Chips.Where(Function(x) x.Value = lvl).First.Image, New Rectangle(Size / 2 - 75, Size / 2 - 75, 150, 150))
        End Using
        Return cvr
    End Function

    ''' <summary>
    ''' Maps a wheel rotation in degrees back to an entry of the same cvs list DrawSpinWheel uses.
    ''' With 10 entries, 470 degrees reduces to 110, giving index Floor(110 / 36) = 3.
    ''' </summary>
    Public Function GetSpinWheelValue(angle As Double) As ChipDeck.ChipValue
        Dim vals() As String = My.Resources.cvs.Split(vbCrLf)

        Dim a As Double = 360 / vals.Count
        Dim i As Integer = Math.Floor((angle Mod 360) / a)

        Return vals(i)
    End Function

    ''' <summary>
    ''' Paints a translucent white disk with the four suit symbols at 45, 135, 225 and 315 degrees.
    ''' The matrix starts at -45 and turns 90 before each symbol.
    ''' </summary>
    Public Function DrawLogo(Size As Integer) As Image
        Dim cvr As New Bitmap(Size, Size)
        Using g = Graphics.FromImage(cvr)
            g.Clear(Color.Transparent)
            g.SmoothingMode = SmoothingMode.HighQuality
            g.InterpolationMode = InterpolationMode.HighQualityBicubic

            b.Color = Color.FromArgb(200, 255, 255, 255)

            Dim r As New Rectangle(0, 0, Size - 1, Size - 1)

            g.FillEllipse(b, r)

            Dim mtx As Matrix = g.Transform
            Dim pt As New PointF(Size / 2, Size / 2)
            mtx.RotateAt(-45, pt)

            For i = 1 To 4
                ' Odd i gives black and even i red. 255 * 0.96 is converted to 245 for the red
                ' channel.
                b.Color = Color.FromArgb(255 * 0.96, 0, 0)
                If i Mod 2 Then b.Color = Color.Black
                mtx.RotateAt(90, pt)
                g.Transform = mtx
                ' Each symbol is centered a quarter of the size below the top edge, so the
                ' rotation around the center carries it onto a diagonal.
                g.DrawString(GetCardSuitString(i), New Font("Segoe UI", Size / 4), b, New PointF(Size / 2, Size / 4), New StringFormat With {
                             .Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center})
            Next

        End Using
        Return cvr
    End Function

    ''' <summary>
    ''' Draws the daily-spin tile. Clipping to the rounded rectangle cuts off the parts of the wheel
    ''' that extend past the tile.
    ''' </summary>
    Public Function DrawSpinWheelCard(Width As Integer, Height As Integer) As Image
        Dim cvr As New Bitmap(Width, Height)

        Using g = Graphics.FromImage(cvr)
            g.Clear(Color.Transparent)
            g.SmoothingMode = SmoothingMode.HighQuality

            Dim gp As GraphicsPath = GetRoundedRectangle(New Rectangle(0, 0, Width, Height), 5)
            b.Color = Color.FromArgb(130, 130, 130)

            g.FillPath(b, gp)

            b.Color = Color.White

            g.DrawString(tr("Daily Spin!"), f, b, Width / 2, 5, sf)

            Dim wheelimg As Image = DrawSpinWheel(SpinWheelSize)

            Dim rgn As New Region(gp)
            g.Clip = rgn

            g.DrawImage(wheelimg, New PointF(Width / 2, Height / 2))
            g.DrawImage(wheelimg, New PointF(-SpinWheelSize / 3, (Height - SpinWheelSize) / 2))
            wheelimg.Dispose()
            rgn.Dispose()
        End Using

        Return cvr
    End Function

    Public Function DrawLoadScreen(Width As Integer, Height As Integer) As Image
        Dim cvr As New Bitmap(Width, Height)

        Using g = Graphics.FromImage(cvr)
            g.Clear(GetSurfaceColor(GameLevel.Menu))
            g.SmoothingMode = SmoothingMode.HighQuality

            b.Color = Color.White


            Dim piv As New Point(Width / 2, Height / 2)

            ChipDeck.DrawCurvedText(g, "Cards!", piv, -Height / 2 + 484, Math.PI, New Font(fb, FontStyle.Bold), b)

            Dim mtx As Matrix = g.Transform

            For i = 0 To PlayingDeck.StandardDeck.Count - 1
                mtx.Reset()

                ' Spreads every card of StandardDeck evenly over a full turn. Subtracting 10
                ' shifts the fan so that card 10 is the one drawn unrotated.
                mtx.RotateAt((360 / PlayingDeck.StandardDeck.Count) * (i - 10), piv)
                g.Transform = mtx
                g.DrawImage(PlayingDeck.StandardDeck(i).Image, New PointF(Width / 2 - 300, Height - 396))
            Next

            mtx.Reset()
            g.Transform = mtx

            Dim wheel As Image = DrawSpinWheel(SpinWheelSize)
            g.DrawImage(wheel, New PointF(Width / 2, Height / 2))
            wheel.Dispose()

            ChipDeck.DrawChipStack(g, ChipDeck.ChipValue.Purple, 6, piv)

            ChipDeck.DrawChipStack(g, ChipDeck.ChipValue.Red, 12, New Point(piv.X - 100, piv.Y + 75))
            ChipDeck.DrawChipStack(g, ChipDeck.ChipValue.Black, 10, New Point(piv.X + 18.75, piv.Y + 100))

            ChipDeck.DrawChipStack(g, ChipDeck.ChipValue.Diamond, 3, New Point(piv.X - 150, piv.Y + 150))
            ChipDeck.DrawChipStack(g, ChipDeck.ChipValue.Gold, 8, New Point(piv.X - 75, piv.Y + 225))

            ' Alpha is 60 * 100 / 255 ≈ 23.5, which becomes 24 on conversion and makes the version
            ' text faint.
            b.Color = Color.FromArgb(60 * 100 / 255, 255, 255, 255)

            g.DrawString(tr("Version") & " " & VersionName, fs, b, New PointF(Width, Height / 2), sfrc)
        End Using

        Return cvr
    End Function

    Public Function DrawInfoCard(Width As Integer, Height As Integer) As Image

        Dim cvr As New Bitmap(Width, Height)
        Using g = Graphics.FromImage(cvr)
            g.Clear(Color.Transparent)
            g.SmoothingMode = SmoothingMode.HighQuality

            Dim gp As GraphicsPath = GetRoundedRectangle(New Rectangle(0, 0, Width, Height), 5)
            b.Color = Color.FromArgb(130, 130, 130)

            g.FillPath(b, gp)

            b.Color = Color.White

            g.DrawString(tr("Info & Rules"), f, b, Width / 2, 5, sf)

            Dim rgn As New Region(gp)
            g.Clip = rgn
            ' The fixed seed 5 makes the shuffled order, positions and angles the same on every
            ' call, so the tile always looks identical.
            Dim rnd As New Random(5)
            For Each c In PlayingDeck.StandardDeck.OrderBy(Function(x) rnd.Next).ToList
                ' y = NextDouble · (Height - 160) + 160 keeps card anchors between 160 and Height,
                ' below the title.
                DrawCardLocRot(g, c.Image, New Point(rnd.NextDouble * Width, rnd.NextDouble * (Height - 110 - 50) + 160), rnd.NextDouble * 360)
            Next

        End Using
        Return cvr
    End Function

    ''' <summary>
    ''' Rotates the current transform about loc and draws the card with the usual offsets. It then
    ''' resets to identity rather than restoring any earlier transform.
    ''' </summary>
    Private Sub DrawCardLocRot(g As Graphics, Card As Image, loc As Point, rot As Double)
        Dim mtx As Matrix = g.Transform
        mtx.RotateAt(rot, loc)
        g.Transform = mtx
        g.DrawImage(Card, New PointF(loc.X - 75, loc.Y - 110))
        mtx.Reset()
        g.Transform = mtx
    End Sub

    ''' <summary>
    ''' The bet is five times the level's chip value taken as its numeric enum value. Friendly and
    ''' levels without a chip give 0.
    ''' </summary>
    Public Function GetBet(Level As GameLevel) As Integer
        Return GetChipValue(Level) * 5
    End Function

    ''' <summary>
    ''' Menu and Cover match no case and fall through to the default, 0, the same as Friendly.
    ''' </summary>
    Private Function GetChipValue(Level As GameLevel) As ChipDeck.ChipValue
        Select Case Level
            Case GameLevel.Friendly : Return 0
            Case GameLevel.One : Return ChipDeck.ChipValue.Red
            Case GameLevel.Two : Return ChipDeck.ChipValue.Grey
            Case GameLevel.Three : Return ChipDeck.ChipValue.Black
            Case GameLevel.Four : Return ChipDeck.ChipValue.Purple
            Case GameLevel.Five : Return ChipDeck.ChipValue.Burgundy
            Case GameLevel.Six : Return ChipDeck.ChipValue.Bronze
            Case GameLevel.Seven : Return ChipDeck.ChipValue.Gold
            Case GameLevel.Eight : Return ChipDeck.ChipValue.Diamond
        End Select
    End Function

    ''' <summary>
    ''' Returns Object because no type is declared. Game types other than Presidents and Lie report
    ''' a range of 1 to 1.
    ''' </summary>
    Public Function PlayerCountMin(Type As GameType)
        Select Case Type
            Case GameType.Presidents : Return 4
            Case GameType.Lie : Return 3
            Case Else : Return 1
        End Select
    End Function

    Public Function PlayerCountMax(Type As GameType)
        Select Case Type
            Case GameType.Presidents : Return 8
            Case GameType.Lie : Return 8
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>
    ''' Blends linearly per channel: m = 0 gives A and m = 1 gives B; red 100 to 200 at m = 0.25
    ''' gives 125. Results are clamped, so m outside 0..1 still yields valid channels, with 300
    ''' becoming 255 at m = 2.
    ''' </summary>
    Public Function MixColor(A As Color, B As Color, m As Double) As Color
        Dim a2 = Math.Min(Math.Max(A.A + ((CDbl(B.A) - A.A) * m), 0), 255)
        Dim r2 = Math.Min(Math.Max(A.R + ((CDbl(B.R) - A.R) * m), 0), 255)
        Dim g2 = Math.Min(Math.Max(A.G + ((CDbl(B.G) - A.G) * m), 0), 255)
        Dim b2 = Math.Min(Math.Max(A.B + ((CDbl(B.B) - A.B) * m), 0), 255)
        Return Color.FromArgb(a2, r2, g2, b2)
    End Function

    ''' <summary>
    ''' Scales img to cover the whole w × h area while keeping its aspect ratio, centering it and
    ''' cropping the overflow. It then disposes img, so callers must use only the returned bitmap.
    ''' </summary>
    Public Function ZoomImage(ByRef img As Bitmap, w As Integer, h As Integer) As Bitmap
        Dim bmp As New Bitmap(w, h)
        Using g As Graphics = Graphics.FromImage(bmp)
            ' When the source is wider than the target, it is fitted to the height and shifted
            ' left by half the excess. A 400 × 200 image drawn into 100 × 100 becomes 200 wide at
            ' x = -50.
            If img.Width / img.Height >= w / h Then
                g.DrawImage(img, CSng(-((img.Width * h / img.Height) - w) / 2), 0, CSng(img.Width * h / img.Height), h)
            Else
                g.DrawImage(img, 0, CSng(-((img.Height * w / img.Width) - h) / 2), w, CSng(img.Height * w / img.Width))
            End If
        End Using

        img.Dispose()
        Return bmp
    End Function

    ''' <summary>
    ''' Applies the same cover fit but draws onto the existing ori instead of a new bitmap; img is
    ''' still disposed.
    ''' </summary>
    Private Sub ZoomImage(ByRef ori As Bitmap, ByRef img As Bitmap, w As Integer, h As Integer)
        Using g As Graphics = Graphics.FromImage(ori)
            If img.Width / img.Height >= w / h Then
                g.DrawImage(img, CSng(-((img.Width * h / img.Height) - w) / 2), 0, CSng(img.Width * h / img.Height), h)
            Else
                g.DrawImage(img, 0, CSng(-((img.Height * w / img.Width) - h) / 2), w, CSng(img.Height * w / img.Width))
            End If
        End Using

        img.Dispose()
    End Sub
End Module
