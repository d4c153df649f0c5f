Option Explicit On

Imports System.Drawing.Drawing2D

Module ChipDeck
    ''' <summary>
    ''' Each member's numeric value is the chip's denomination. InitChips walks the members in
    ''' ascending value order and builds one Chip for each.
    ''' </summary>
    Public Enum ChipValue
        White = 1
        Yellow = 2
        Red = 5
        Blue = 10
        Grey = 20
        Green = 25
        Orange = 50
        Black = 100
        Pink = 250
        Purple = 500
        Burgundy = 1000
        LightBlue = 2000
        Brown = 5000
        Bronze = 10000
        Silver = 20000
        Gold = 50000
        Platinum = 100000
        Diamond = 200000
    End Enum

    ''' <summary>
    ''' InitChips fills this list, and DrawChipStack looks up faces in it with Single. It must
    ''' therefore hold exactly one entry per value before any stack is drawn; running InitChips
    ''' twice makes those lookups throw.
    ''' </summary>
    Public Chips As New List(Of Chip)
    Public Const ChipSize As Integer = 150
    ''' <summary>
    ''' With ChipSize 150 the 3D image is 150 by 135 with a side 10 pixels thick. The small variant
    ''' is 100 by 90, and its stack thickness is CInt(100 / 15) = 7.
    ''' </summary>
    Private Const ChipHeight3D As Integer = ChipSize - 15
    Public Const ChipSizeSmall As Integer = 100
    Public Const ChipSize3DSmall As Integer = ChipSizeSmall - (ChipSizeSmall \ 10)
    Private Const ChipThickness As Integer = ChipSize \ 15
    Private Const ChipThicknessSmall As Integer = CInt(ChipSizeSmall / 15)
    Private Const InnerRingRadius As Integer = (ChipSize - 50) \ 2
    ''' <summary>
    ''' Every drawing routine recolors and restyles these shared objects, so each one sets the
    ''' color, width and dash style it needs instead of relying on what the last call left.
    ''' </summary>
    Private b As New SolidBrush(Color.Black)
    Private p As New Pen(Color.Black)
    ''' <summary>
    ''' The inner ring spans 25 to 125 on the 150-pixel face, centered on chipcenter (75, 75). It
    ''' also bounds the centered denomination text.
    ''' </summary>
    Private innercircle As New Rectangle(25, 25, 100, 100)
    Private chipcenter As New Point(75, 75)
    Private fontringout As New Font("Segoe UI", 18.0F)
    Private fontringin As New Font("Segoe UI", 11.0F)
    Private fontcenter As New Font("Segoe UI", 14.0F)
    Private sf As New StringFormat With {.LineAlignment = StringAlignment.Center, .Alignment = StringAlignment.Center}
    Private pn As New Pen(Color.Black)

    ''' <summary>
    ''' For each denomination this builds the flat face, then a 3D version whose side is the face
    ''' color mixed with black at 0.15, then a 100 by 90 copy of that 3D image.
    ''' </summary>
    Public Sub InitChips()
        For Each v As ChipValue In [Enum].GetValues(GetType(ChipValue))
            Dim p As New Chip
            p.Value = v
            p.Image = DrawChip(v)
            p.Image3D = DrawImageToCylinder(p.Image, ChipSize, ChipHeight3D, ChipThickness, GameSettings.MixColor(GetChipColor(v), Color.Black, 0.15))
            p.Image3DSmall = ResizeBitmap(CType(p.Image3D, Bitmap), ChipSizeSmall, ChipSize3DSmall)

            Chips.Add(p)
        Next
    End Sub

    Public Function GetChipColor(Value As ChipValue) As Color
        Select Case Value
            Case ChipValue.White
                Return Color.FromArgb(&HF0, &HF0, &HF0)
            Case ChipValue.Yellow
                Return Color.FromArgb(&HFF, &HE6, &H32)
            Case ChipValue.Red
                Return Color.FromArgb(&HE1, &H0, &H0)
            Case ChipValue.Blue
                Return Color.FromArgb(&H0, &H0, &HB4)
            Case ChipValue.Grey
                Return Color.FromArgb(&H7D, &H7D, &H7D)
            Case ChipValue.Green
                Return Color.FromArgb(&H0, &HB4, &H32)
            Case ChipValue.Orange
                Return Color.FromArgb(&HFA, &H82, &H14)
            Case ChipValue.Black
                Return Color.FromArgb(&H28, &H28, &H28)
            Case ChipValue.Pink
                Return Color.FromArgb(&HFA, &HA0, &HDC)
            Case ChipValue.Purple
                Return Color.FromArgb(&H64, &H14, &HA0)
            Case ChipValue.Burgundy
                Return Color.FromArgb(&H7F, &H0, &H1E)
            Case ChipValue.LightBlue
                Return Color.FromArgb(&H46, &HDC, &HFA)
            Case ChipValue.Brown
                Return Color.FromArgb(ChipSize, &H50, &H0)
            Case ChipValue.Bronze
                Return Color.FromArgb(&HC8, &H7F, &H32)
            Case ChipValue.Silver
                Return Color.FromArgb(&HC0, &HC0, &HC0)
            Case ChipValue.Gold
                Return Color.FromArgb(&HFF, &HD7, &H0)
            Case ChipValue.Platinum
                Return Color.FromArgb(&HD1, &HD4, &HE6)
            Case ChipValue.Diamond
                Return Color.FromArgb(&H0, &HBF, &HFF)
            Case Else
                Return Color.FromArgb(255, 255, 255)
        End Select

    End Function

    ''' <summary>
    ''' Values of 1000 and above are shown in thousands with a "k" suffix, so 2000 gives "2k" and
    ''' 200000 gives "200k", while 250 stays "250".
    ''' </summary>
    Public Function GetChipValueString(Value As ChipValue) As String
        Dim rv As Integer = CType(Value, Integer)
        Dim ret As String = CStr(rv)

        If rv >= 1000 Then
            rv = CInt(rv / 1000)
            ret = CStr(rv) & "k"
        End If

        Return ret
    End Function

    Private Function DrawChip(Value As ChipValue) As Image
        Dim mixcolor As Color = GetChipColor(Value)
        Dim colblack As Color = Color.Black

        ' Dark fills get white markings and light fills get black ones, which keeps the ring and
        ' text readable.
        If mixcolor.GetBrightness < 0.55 Then colblack = Color.White
        Dim rv As New Bitmap(ChipSize, ChipSize)

        ' The shared pen may still be dashed from the previous chip, so it is reset here.
        p.DashStyle = DashStyle.Solid

        Using g As Graphics = Graphics.FromImage(rv)
            g.SmoothingMode = SmoothingMode.HighQuality
            g.Clear(Color.Transparent)

            b.Color = mixcolor
            g.FillEllipse(b, 0, 0, ChipSize - 1, ChipSize - 1)
            p.Width = 6.0F
            p.Color = Color.FromArgb(&H14, &H0, &H0, &H0)
            g.DrawEllipse(p, innercircle)

            p.DashStyle = DashStyle.Custom
            p.DashPattern = New Single() {CSng(5 * Math.PI / 3), CSng(5 * Math.PI / 3)}
            p.Width = 3.0F
            p.Color = colblack

            g.DrawEllipse(p, innercircle)

            b.Color = colblack

            ' Eight suit symbols are placed at 45 degree steps, cycling through suits 1 to 4
            ' twice, and each is followed by a bullet offset by pi/11. The radius (-75 + 25) + 18
            ' = -32 is negative, so DrawCurvedText's sine and cosine put each glyph on the
            ' opposite side of the center from its angle.
            For i = 0 To 4 * 2 - 1
                DrawCurvedText(g, PlayingDeck.GetCardSuitString(CType((i Mod 4) + 1, PlayingDeck.CardSuit)), chipcenter, (-ChipSize \ 2 + 25) + fontringout.Size, CSng(Math.PI * i / 4.0R), fontringout, b)
                DrawCurvedText(g, ChrW(&H2022), chipcenter, (-ChipSize \ 2 + 25) + fontringout.Size, CSng(Math.PI * i / 4.0R + Math.PI / 11), fontringout, b)

            Next

            ' Four money-unit labels sit at 90 degree steps on radius 50 + 5.5 = 55.5.
            For i = 0 To 2 * 2 - 1

                DrawCurvedText(g, GameSettings.MoneyUnit & GetChipValueString(Value), chipcenter, (ChipSize \ 2 - 25) + fontringin.Size / 2, CSng(Math.PI * i / (2.0R)), fontringin, b)

            Next

            g.DrawString(GetChipValueString(Value), fontcenter, b, innercircle, sf)
        End Using

        Return rv
    End Function

    Public Sub DrawCurvedText(graphics As Graphics, text As String, center As Point, distanceFromCentreToBaseOfText As Single, radiansToTextCentre As Single, font As Font, brush As Brush)
        Dim circumference As Single = CSng(2 * Math.PI * distanceFromCentreToBaseOfText)
        Dim characterWidths As Integer() = GetCharacterWidths(text, font)
        Dim textHeight As Single = graphics.MeasureString(text, font).Height
        ' arcAngle is the text's share of the full circle, so adding pi * arcAngle starts half the
        ' text's arc ahead of the center angle. Each later character steps back by the mean of two
        ' neighboring widths over the circumference, times 2 pi. For example, radius 55.5 gives a
        ' circumference of about 348.7, so halved widths summing to 35 start about 0.31 radians
        ' past the center.
        Dim arcAngle As Single = CSng(characterWidths.Sum / circumference)
        Dim currentRadians As Single = radiansToTextCentre + CSng(Math.PI * arcAngle)

        For i As Integer = 0 To text.Length - 1

            Dim currentCharacter As Char = text(i)
            Dim characterX As Single = CSng(distanceFromCentreToBaseOfText * Math.Sin(currentRadians))
            Dim characterY As Single = -CSng(distanceFromCentreToBaseOfText * Math.Cos(currentRadians))

            Using characterPath As New GraphicsPath

                characterPath.AddString(currentCharacter.ToString, font.FontFamily, CInt(font.Style), font.Size, Point.Empty, StringFormat.GenericTypographic)

                Dim boundingBox As RectangleF = characterPath.GetBounds()
                Dim rotateMatrix As New Matrix

                ' Each glyph is built at the origin, moved to its point on the circle, and rotated
                ' by its angle minus 180 degrees. It is then shifted by half its width and the
                ' full text height in the rotated frame, which centers it on its angle.
                rotateMatrix.Translate(center.X + characterX, center.Y + characterY)

                Dim radiansToDegrees As Single = currentRadians * 180.0F / CSng(Math.PI)
                Dim rotation As Single = radiansToDegrees - 180

                rotateMatrix.Rotate(rotation)
                rotateMatrix.Translate(-boundingBox.Width / 2.0F, -textHeight)
                characterPath.Transform(rotateMatrix)
                graphics.FillPath(brush, characterPath)

            End Using
            If i <> text.Length - 1 Then
                Dim characterAngle As Single = CSng((characterWidths(i) + characterWidths(i + 1)) / 2.0F / circumference)
                currentRadians -= characterAngle * 2 * CSng(Math.PI)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns half of each character's measured width. DrawCurvedText's sums and neighbor averages
    ''' work in these halved units.
    ''' </summary>
    Private Function GetCharacterWidths(text As String, font As Font)
        Dim rv(text.Length - 1) As Integer

        For i = 0 To text.Length - 1
            rv(i) = CInt(TextRenderer.MeasureText(CStr(text(i)), font).Width / 2)
        Next

        Return rv
    End Function

    ''' <summary>
    ''' Fakes a cylinder in three steps: an ellipse shifted down by the thickness forms the
    ''' underside, a rectangle joins the two ellipse midlines, and the face is drawn on top squeezed
    ''' to Height - Thickness. For 150 by 135 with thickness 10, the face is 125 tall.
    ''' </summary>
    Private Function DrawImageToCylinder(ByRef Image As Image, Width As Integer, Height As Integer, ThickNess As Integer, Color As Color) As Image

        Dim rv As New Bitmap(Width, Height)

        Using g As Graphics = Graphics.FromImage(rv)
            g.SmoothingMode = SmoothingMode.HighQuality
            g.InterpolationMode = InterpolationMode.HighQualityBicubic
            g.Clear(Color.Transparent)
            b.Color = Color
            g.FillEllipse(b, 0, ThickNess, Width - 1, Height - ThickNess - 1)
            g.FillRectangle(b, 0, (Height - ThickNess) / 2.0F, Width - 1, ThickNess)
            g.DrawImage(Image, 0, 0, Width - 1, Height - ThickNess)
        End Using

        Return rv
    End Function

    Public Sub DrawChipStack(g As Graphics, Value As ChipValue, StackSize As Integer, Location As Point)
        DrawChipStack(g, Value, StackSize, Location, ChipSizeSmall, ChipSize3DSmall, ChipThicknessSmall)
    End Sub

    Public Sub DrawChipStack(g As Graphics, Value As ChipValue, StackSize As Integer, Location As Point, Width As Integer, Height As Integer, ThickNess As Integer)

        b.Color = GameSettings.MixColor(GetChipColor(Value), Color.Black, 0.15)
        pn.Color = GameSettings.MixColor(GetChipColor(Value), Color.Black, 0.33)

        Dim m As Matrix = g.Transform
        ' The shift places the bottom chip's lower edge at Location.Y, horizontally centered. For
        ' example, three default chips lift the origin by 90 + 14 = 104.
        m.Translate(CSng(Location.X - Width / 2), CSng(Location.Y - Height - (ThickNess * (StackSize - 1))))

        g.Transform = m

        ' Bodies are drawn from the bottom up, so each higher chip covers the one below, and a
        ' darker outline separates them. Only the top gets the face image, which is still drawn
        ' when StackSize is 0.
        For i = StackSize To 1 Step -1
            g.FillEllipse(b, 0, ThickNess * i, Width - 1, Height - ThickNess - 1)
            g.FillRectangle(b, 0, (Height - ThickNess) / 2.0F + i * ThickNess, Width - 1, ThickNess)
            g.DrawEllipse(pn, 0, ThickNess * i, Width - 1, Height - ThickNess - 1)
        Next
        g.DrawImage(Chips.Single(Function(x) x.Value = Value).Image, 0, 0, Width - 1, Height - ThickNess)

        ' After this the Graphics has the identity transform, not whatever transform it had before
        ' the call.
        m.Reset()
        g.Transform = m
    End Sub

    ''' <summary>
    ''' If anything throws, the original bitmap comes back unscaled, so the caller may receive the
    ''' same object at its original size.
    ''' </summary>
    Public Function ResizeBitmap(bmp As Bitmap, width As Integer, height As Integer) As Bitmap

        Try

            Dim result As New Bitmap(width, height)
            Dim g As Graphics = Graphics.FromImage(result)
            g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmp, 0, 0, width, height)
            g.Dispose()

            Return result

        Catch ex As Exception
            Return bmp
        End Try
    End Function


End Module

Friend Class Chip
    Public Value As ChipDeck.ChipValue
    Public Image As Image
    Public Image3D As Image
    Public Image3DSmall As Image
End Class
