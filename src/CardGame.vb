' Holds the control's game state and public surface. The host fills OtherHands with each
' opponent's card count and PlayerHand with the local cards, sets the turn through SetTurn, and
' reads UsedCards, the thrown groups in order. Changes to these lists trigger layout in the table
' code. The action buttons, player list and title are painted by OnPaint, and their text, state
' and visibility are forwarded through properties.
Imports System.ComponentModel

Partial Friend Class CardGame
    Inherits Control
#Region "Big Variables"
    'Hands
    Private WithEvents otherhand As New BindingList(Of Integer)
    ''' <summary>
    ''' Returns the live list, so edits by the host raise ListChanged and re-lay the seats.
    ''' </summary>
    Public ReadOnly Property OtherHands As BindingList(Of Integer)
        Get
            Return otherhand
        End Get
    End Property
    Private WithEvents playhand As New BindingList(Of PlayingCard)
    ''' <summary>
    ''' PlayerHandChanged replaces this list on every change, so a reference kept by the host is no
    ''' longer the hand after the next change.
    ''' </summary>
    Public ReadOnly Property PlayerHand As BindingList(Of PlayingCard)
        Get
            Return playhand
        End Get
    End Property
    'All Used Cards
    Private used As New List(Of List(Of PlayingCard))
    Public ReadOnly Property UsedCards As List(Of List(Of PlayingCard))
        Get
            Return used
        End Get
    End Property
    'Selected Cards
    Public ReadOnly Property SelectedHand As New List(Of Byte)
    Public Property CardBackImage As Image = PlayingDeck.CardBack
    'Current Turn
    Private ct As Integer = -1
    ''' <summary>
    ''' −1 is the local player; any other value indexes OtherHands.
    ''' </summary>
    Public ReadOnly Property Turn As Integer
        Get
            Return ct
        End Get
    End Property
    Public Shadows Property BackColor As Color = Color.FromArgb(39, 137, 60)
    Public Property StackVisible As Boolean = True
    Public Property LastVisible As Boolean = True
    ''' <summary>
    ''' When set, the last-play preview shows only this card.
    ''' </summary>
    Public Property ShowSingleCard As PlayingCard = Nothing
    ''' <summary>
    ''' When set, the player's throws, TurnThrow and TurnPass advance the turn themselves.
    ''' </summary>
    Public Property AutoNextTurn As Boolean = True

    Private _canthrow As Boolean = True
    ''' <summary>
    ''' Turning this off clears the selection and sets every card's target to hover height. Either
    ''' way, the hand is raised or lowered by the same rule as OnTurnChanged.
    ''' </summary>
    Public Property CanThrow As Boolean
        Get
            Return _canthrow
        End Get
        Set(value As Boolean)
            _canthrow = value
            If ct = -1 And _canthrow Then
                CardPlayYW = CardPlayYMax
            Else
                CardPlayYW = CardPlayYMin
            End If
            If Not CanThrow Then
                For i = 0 To PlayerHandWantedY.Count - 1
                    SelectedHand(i) = 0
                    PlayerHandWantedY(i) = CardHoveredY
                Next
            End If
            t.Start()
        End Set
    End Property
    ''' <summary>
    ''' Per-card lists index-aligned with playhand and with SelectedHand, where 0 means unselected
    ''' and any other value is the 1-based selection rank. Loc holds the current eased offsets and
    ''' Wanted the targets; X is nonzero only while dragging.
    ''' </summary>
    Private ReadOnly PlayerHandLocY As New List(Of Double)
    Private ReadOnly PlayerHandWantedY As New List(Of Double)
    Private ReadOnly PlayerHandLocX As New List(Of Double)
    Private ReadOnly PlayerHandWantedX As New List(Of Double)
    ''' <summary>
    ''' One {x, y, orientation} entry per opponent, filled by GetOtherHandLocation.
    ''' </summary>
    Private ReadOnly OtherHandPos As New List(Of Integer())
    ''' <summary>
    ''' Read only when the buttons are created, so later changes do not resize them.
    ''' </summary>
    Public Property ActionButtonSize As Size = New Size(170, CardSelectedY)
    Private WithEvents Action1BC As New ButtonCode With {.Parent = Me, .Text = "Action 1", .Size = ActionButtonSize}
    Private WithEvents Action2BC As New ButtonCode With {.Parent = Me, .Text = "Action 2", .Size = ActionButtonSize}
    ''' <summary>
    ''' Starts hidden with height 0; holding Shift shows it.
    ''' </summary>
    Private PlayerList As New ListCode With {.Parent = Me, .Location = New Point(25, 25), .Size = New Size(350, 0), .Visible = False}
    Private TitleLabel As New LabelCode With {.Parent = Me, .Visible = False}
#End Region
    Public ReadOnly Property Players As BindingList(Of String)
        Get
            Return PlayerList.Items
        End Get
    End Property
    Public Property OtherPlayers As New List(Of String)
    Public Property Action1Text As String
        Get
            Return Action1BC.Text
        End Get
        Set(value As String)
            Action1BC.Text = value
            Action1BC.Invalidate()
        End Set
    End Property
    Public Property Action2Text As String
        Get
            Return Action2BC.Text
        End Get
        Set(value As String)
            Action2BC.Text = value
            Action2BC.Invalidate()
        End Set
    End Property
    Public Property Action1Enabled As Boolean
        Get
            Return Action1BC.Enabled
        End Get
        Set(value As Boolean)
            Action1BC.Enabled = value
            Action1BC.Invalidate()
        End Set
    End Property
    Public Property Action2Enabled As Boolean
        Get
            Return Action2BC.Enabled
        End Get
        Set(value As Boolean)
            Action2BC.Enabled = value
            Action2BC.Invalidate()
        End Set
    End Property
    Public Property Action1Visible As Boolean = True
    Public Property Action2Visible As Boolean = True
    Public Property TitleText As String
        Get
            Return TitleLabel.Title
        End Get
        Set(value As String)
            TitleLabel.Title = value
        End Set
    End Property
    Public Property DescriptionText As String
        Get
            Return TitleLabel.Description
        End Get
        Set(value As String)
            TitleLabel.Description = value
        End Set
    End Property
    Public Property TitleVisible As Boolean
        Get
            Return TitleLabel.Visible
        End Get
        Set(value As Boolean)
            TitleLabel.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Double buffering and Selectable let the control paint without flicker and take focus.
    ''' OnTurnChanged then sets the starting hand height.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        DoubleBuffered = True
        SetStyle(ControlStyles.Selectable, True)
        MyBase.OnCreateControl()
        OnTurnChanged()
    End Sub
End Class
