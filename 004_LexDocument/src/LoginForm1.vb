''' <summary>
''' Asks the supervisor password before all cases are reordered. On OK the text is handed to
''' frmMain.PASSWORD, which cmdRiallineaALL_Click checks; Annulla leaves it unset.
''' </summary>
Public Class LoginForm1

    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        frmMain.PASSWORD = PasswordTextBox.Text
        Me.Close()
    End Sub

    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Me.Close()
    End Sub

End Class
