Partial Class President
    Inherits Control

    Friend WithEvents Game As CardGame

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough>
    Private Sub InitializeComponent()
        Me.Game = New Card.CardGame()
        Me.SuspendLayout()
        '
        'Game
        '
        Me.Game.Action1Enabled = True
        Me.Game.Action1Text = "Action 1"
        Me.Game.Action2Enabled = True
        Me.Game.Action2Text = "Action 2"
        Me.Game.ActionButtonSize = New System.Drawing.Size(170, 70)
        Me.Game.AutoNextTurn = True
        Me.Game.CanThrow = True
        Me.Game.CardBackImage = Nothing
        Me.Game.DescriptionText = Nothing
        Me.Game.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Game.LastVisible = True
        Me.Game.Location = New System.Drawing.Point(0, 0)
        Me.Game.Name = "Game"
        Me.Game.Size = New System.Drawing.Size(1145, 733)
        Me.Game.StackVisible = True
        Me.Game.TabIndex = 0
        Me.Game.Text = "CardGame2"
        Me.Game.TitleText = Nothing
        Me.Game.TitleVisible = False
        '
        'President
        '
        Me.ClientSize = New System.Drawing.Size(1145, 733)
        Me.Controls.Add(Me.Game)
        Me.Name = "President"
        Me.Text = "Presidenten"
        Me.ResumeLayout()

    End Sub
End Class
