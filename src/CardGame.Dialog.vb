' Shows one overlay dialog inside the control. While ShowingDialog is set, the input handlers
' forward mouse events to it and OnPaint draws it on top; its Close event clears it.
Partial Class CardGame
    Inherits Control
    Private lcp As New Point(0, 0)
    Private ShowingDialog As Boolean = False
    Private Dialog As DialogCode
    Friend Sub ShowDialog(Dialog As DialogCode)
        Dialog.Parent = Me
        If Dialog.Center Then
            Dialog.Location = New Point((Width - Dialog.Size.Width) / 2, (Height - Dialog.Size.Height) / 2)
        End If
        ShowingDialog = True
        Me.Dialog = Dialog
        Action1BC.CheckMouseLeave()
        Action2BC.CheckMouseLeave()
        Invalidate()

        AddHandler Dialog.Close, AddressOf CloseDialog
        Dialog.OnShow()
    End Sub
    Friend Sub CloseDialog()
        ShowingDialog = False
        Dialog = Nothing
        Invalidate()
    End Sub
End Class
