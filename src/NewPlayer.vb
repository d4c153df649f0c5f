Public Class NewPlayer

    ''' <summary>
    ''' Registers the typed name for this PC. An empty name, or one that another PC holds, is
    ''' refused and the dialog stays.
    ''' </summary>
    Private Async Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Dim name = TextBoxName.Text.Trim
        If name = "" Then
            LabelMessage.Text = tr("Please type a name.")
        ElseIf Await CurrentPlayer.registerPlayer(name, System.Environment.MachineName) Then
            CurrentPlayer.Name = name
            DialogResult = DialogResult.OK
        Else
            LabelMessage.Text = tr("This name is already taken.")
        End If
    End Sub
End Class
