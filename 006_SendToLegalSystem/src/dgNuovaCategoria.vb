''' <summary>
''' Asks the name of a new document category. On OK the name is left in mMain.strNewCategory,
''' which frmMain adds to the category list.
''' </summary>
Public Class dgNuovaCategoria

    ' The default instance is reused, so every opening starts with an empty box.
    Private Sub dgNuovaCategoria_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        txtCategoria.Clear()
        txtCategoria.Focus()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        mMain.strNewCategory = txtCategoria.Text.Trim
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
