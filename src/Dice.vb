Option Strict On
Option Explicit On
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D

Module Dice

    Private b As New SolidBrush(Color.Black)
    Private ColorBack As Color = Color.White
    Private ColorFore As Color = Color.Black

    ''' <summary>
    ''' Uses the module defaults of a white face and black pips.
    ''' </summary>
    Public Sub DrawDice(g As Graphics, Value As Integer, Size As Integer, Location As Point)
        DrawDice(g, Value, Size, Location, ColorBack, ColorFore)
    End Sub
    Public Sub DrawDice(g As Graphics, Value As Integer, Size As Integer, Location As Point, Rotation As Double)
        DrawDice(g, Value, Size, Location, Rotation, ColorBack, ColorFore)
    End Sub
    ''' <summary>
    ''' Rotation is in degrees about Location, so the die turns in place. The saved state brings
    ''' back the caller's transform afterwards.
    ''' </summary>
    Public Sub DrawDice(g As Graphics, Value As Integer, Size As Integer, Location As Point, Rotation As Double, BackColor As Color, ForeColor As Color)
        Dim state As GraphicsState = g.Save()
        Dim m As Matrix = g.Transform

        m.RotateAt(CSng(Rotation), New PointF(Location.X, Location.Y))
        g.Transform = m
        DrawDice(g, Value, Size, Location, BackColor, ForeColor)
        m.Dispose()
        g.Restore(state)
    End Sub

    ''' <summary>
    ''' Draws a square of side Size centered on Location, rounded by EyeSize = Size / 10, with pips
    ''' of diameter 2 * EyeSize inset one EyeSize from the edges. For example, Size 60 gives
    ''' 12-pixel pips 6 pixels in from each side.
    ''' </summary>
    Public Sub DrawDice(g As Graphics, Value As Integer, Size As Integer, Location As Point, BackColor As Color, ForeColor As Color)
        Dim EyeSize As Integer = CInt(Size / 10)
        Dim gp As GraphicsPath = PlayingDeck.GetRoundedRectangle(New Rectangle(CInt((-Size) / 2 + Location.X), CInt((-Size) / 2 + Location.Y), Size, Size), EyeSize)

        b.Color = BackColor
        g.FillPath(b, gp)
        b.Color = ForeColor

        ' Pips are layered: odd values add the center, values above 1 add one diagonal pair,
        ' values above 3 add the other corners, and 6 adds the middle sides. Values outside 1 to 6
        ' follow the same rules, so 7 looks like 5 and 0 is blank.
        If Value Mod 2 = 1 Then
            g.FillEllipse(b, Location.X - EyeSize, Location.Y - EyeSize, 2 * EyeSize, 2 * EyeSize)
        End If

        If Value > 1 Then
            g.FillEllipse(b, CSng(Location.X + (Size / 2) - 3 * EyeSize), CSng(Location.Y - (Size / 2) + EyeSize), CSng(2 * EyeSize), CSng(2 * EyeSize))
            g.FillEllipse(b, CSng(Location.X - (Size / 2) + EyeSize), CSng(Location.Y + (Size / 2) - EyeSize * 3), CSng(2 * EyeSize), CSng(2 * EyeSize))
        End If

        If Value > 3 Then
            g.FillEllipse(b, CSng(Location.X - (Size / 2) + EyeSize), CSng(Location.Y - (Size / 2) + EyeSize), CSng(2 * EyeSize), CSng(2 * EyeSize))
            g.FillEllipse(b, CSng(Location.X + (Size / 2) - 3 * EyeSize), CSng(Location.Y + (Size / 2) - EyeSize * 3), CSng(2 * EyeSize), CSng(2 * EyeSize))
        End If

        If Value = 6 Then
            g.FillEllipse(b, CSng(Location.X - (Size / 2) + EyeSize), CSng(Location.Y - EyeSize), CSng(2 * EyeSize), CSng(2 * EyeSize))
            g.FillEllipse(b, CSng(Location.X + (Size / 2) - 3 * EyeSize), CSng(Location.Y - EyeSize), CSng(2 * EyeSize), CSng(2 * EyeSize))
        End If
        gp.Dispose()
    End Sub

End Module
