<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Game
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Game))
        Me.Notification = New System.Windows.Forms.Label()
        Me.LoadScreen = New System.Windows.Forms.PictureBox()
        Me.Lie = New Card.Lie()
        Me.Spin = New Card.DailySpin()
        Me.President = New Card.President()
        Me.LobbyC = New Card.LobbyControl()
        Me.PanelChat = New System.Windows.Forms.Panel()
        Me.TextBoxChat = New System.Windows.Forms.RichTextBox()
        Me.TextBoxChatTyp = New System.Windows.Forms.TextBox()
        Me.ButtonChat = New System.Windows.Forms.Button()
        CType(Me.LoadScreen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelChat.SuspendLayout()
        Me.SuspendLayout()
        '
        'Notification
        '
        Me.Notification.AutoSize = True
        Me.Notification.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Notification.Font = New System.Drawing.Font("Segoe UI", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Notification.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.Notification.Location = New System.Drawing.Point(522, 0)
        Me.Notification.Name = "Notification"
        Me.Notification.Padding = New System.Windows.Forms.Padding(26, 6, 26, 6)
        Me.Notification.Size = New System.Drawing.Size(224, 53)
        Me.Notification.TabIndex = 4
        Me.Notification.Text = "Notification"
        Me.Notification.Visible = False
        '
        'LoadScreen
        '
        Me.LoadScreen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoadScreen.Location = New System.Drawing.Point(0, 0)
        Me.LoadScreen.Name = "LoadScreen"
        Me.LoadScreen.Size = New System.Drawing.Size(1115, 699)
        Me.LoadScreen.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.LoadScreen.TabIndex = 5
        Me.LoadScreen.TabStop = False
        '
        'Lie
        '
        Me.Lie.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Lie.Location = New System.Drawing.Point(0, 0)
        Me.Lie.Name = "Lie"
        Me.Lie.Size = New System.Drawing.Size(1115, 699)
        Me.Lie.TabIndex = 3
        Me.Lie.Text = "Presidenten"
        '
        'Spin
        '
        Me.Spin.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Spin.Location = New System.Drawing.Point(0, 0)
        Me.Spin.Name = "Spin"
        Me.Spin.Size = New System.Drawing.Size(1115, 699)
        Me.Spin.TabIndex = 2
        Me.Spin.Text = "DailySpin"
        '
        'President
        '
        Me.President.Dock = System.Windows.Forms.DockStyle.Fill
        Me.President.Location = New System.Drawing.Point(0, 0)
        Me.President.Name = "President"
        Me.President.Size = New System.Drawing.Size(1115, 699)
        Me.President.TabIndex = 1
        Me.President.Text = "Presidenten"
        '
        'LobbyC
        '
        Me.LobbyC.Bet = 0
        Me.LobbyC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LobbyC.LastDealer = -1
        Me.LobbyC.LastWinner = -1
        Me.LobbyC.Location = New System.Drawing.Point(0, 0)
        Me.LobbyC.MaxPlayers = 0
        Me.LobbyC.MinPlayers = 0
        Me.LobbyC.Name = "LobbyC"
        Me.LobbyC.PlayersBetted = 0
        Me.LobbyC.Rounds = 0
        Me.LobbyC.Size = New System.Drawing.Size(1115, 699)
        Me.LobbyC.StartEnabled = True
        Me.LobbyC.TabIndex = 0
        Me.LobbyC.Text = "LobbyControl1"
        Me.LobbyC.WinnedRounds = CType(resources.GetObject("LobbyC.WinnedRounds"), System.Collections.Generic.List(Of Integer))
        '
        'PanelChat
        '
        Me.PanelChat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelChat.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.PanelChat.Controls.Add(Me.TextBoxChat)
        Me.PanelChat.Controls.Add(Me.TextBoxChatTyp)
        Me.PanelChat.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanelChat.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.PanelChat.Location = New System.Drawing.Point(0, 0)
        Me.PanelChat.Name = "PanelChat"
        Me.PanelChat.Padding = New System.Windows.Forms.Padding(12)
        Me.PanelChat.Size = New System.Drawing.Size(1115, 699)
        Me.PanelChat.TabIndex = 6
        '
        'TextBoxChat
        '
        Me.TextBoxChat.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.TextBoxChat.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBoxChat.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxChat.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.TextBoxChat.Location = New System.Drawing.Point(12, 12)
        Me.TextBoxChat.Name = "TextBoxChat"
        Me.TextBoxChat.ReadOnly = True
        Me.TextBoxChat.Size = New System.Drawing.Size(1091, 641)
        Me.TextBoxChat.TabIndex = 1
        Me.TextBoxChat.Text = "Cards!"
        '
        'TextBoxChatTyp
        '
        Me.TextBoxChatTyp.BackColor = System.Drawing.Color.FromArgb(CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(80, Byte), Integer))
        Me.TextBoxChatTyp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBoxChatTyp.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TextBoxChatTyp.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.TextBoxChatTyp.Location = New System.Drawing.Point(12, 653)
        Me.TextBoxChatTyp.Name = "TextBoxChatTyp"
        Me.TextBoxChatTyp.Size = New System.Drawing.Size(1091, 34)
        Me.TextBoxChatTyp.TabIndex = 0
        '
        'ButtonChat
        '
        Me.ButtonChat.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonChat.BackColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.ButtonChat.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButtonChat.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonChat.ForeColor = System.Drawing.Color.WhiteSmoke
        Me.ButtonChat.Location = New System.Drawing.Point(12, 637)
        Me.ButtonChat.Name = "ButtonChat"
        Me.ButtonChat.Size = New System.Drawing.Size(100, 50)
        Me.ButtonChat.TabIndex = 7
        Me.ButtonChat.Text = "Chat"
        Me.ButtonChat.UseVisualStyleBackColor = False
        '
        'Game
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1115, 699)
        Me.Controls.Add(Me.Notification)
        Me.Controls.Add(Me.ButtonChat)
        Me.Controls.Add(Me.PanelChat)
        Me.Controls.Add(Me.LoadScreen)
        Me.Controls.Add(Me.Lie)
        Me.Controls.Add(Me.Spin)
        Me.Controls.Add(Me.President)
        Me.Controls.Add(Me.LobbyC)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Game"
        Me.Text = "Cards!"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.LoadScreen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelChat.ResumeLayout(False)
        Me.PanelChat.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LobbyC As LobbyControl
    Friend WithEvents President As President
    Friend WithEvents Spin As DailySpin
    Friend WithEvents Lie As Lie
    Friend WithEvents Notification As Label
    Friend WithEvents LoadScreen As PictureBox
    Friend WithEvents PanelChat As Panel
    Friend WithEvents ButtonChat As Button
    Friend WithEvents TextBoxChat As RichTextBox
    Friend WithEvents TextBoxChatTyp As TextBox
End Class
