Imports System.Data.SqlClient
''' <summary>
''' Asks the name of a new document category. On OK the name is stored in CategorieDocumenti, on
''' its own connection as InserisciLink does, and left in mMain.strNewCategory, which frmMain adds
''' to the category list.
''' </summary>
Public Class dgNuovaCategoria

    ' The default instance is reused, so every opening starts with an empty box.
    Private Sub dgNuovaCategoria_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        txtCategoria.Clear()
        txtCategoria.Focus()
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        mMain.strNewCategory = txtCategoria.Text.Trim
        Dim myConnection As New SqlConnection With {.ConnectionString = myMelmelorAccess.ConnectionString}
        Dim com As New SqlCommand("INSERT INTO CategorieDocumenti (CATEGORIADOC) VALUES (@CATEGORIADOC)", myConnection)
        Try
            com.Parameters.AddWithValue("CATEGORIADOC", mMain.strNewCategory)
            myConnection.Open()
            com.ExecuteNonQuery()
        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : OK_Button_Click", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            If myConnection.State = ConnectionState.Open Then myConnection.Close()
        End Try
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
