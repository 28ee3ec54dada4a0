' Loads one row of the settings table into text boxes and check boxes, and writes the edited
' values back when the button is clicked. Load opens cnSett, which stays open for the button's
' update and is closed only when the form closes.
Imports System.Data.OleDb
Public Class frmSettings
    ''' <summary>
    ''' Must be set before the form is shown, since Load opens the connection with it.
    ''' </summary>
    Public StringaConnessione As String
    Dim cnSett As OleDbConnection
    Private Sub frmSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try 'Carico le impostazioni
            cnSett = New OleDbConnection(StringaConnessione)
            cnSett.Open()
            Dim cmdSett As New OleDbCommand("SELECT * FROM settings", cnSett)
            Dim dtrSett As OleDbDataReader
            dtrSett = cmdSett.ExecuteReader()
            ' Only the first row is read; an empty table leaves the controls at their designer
            ' defaults.
            If dtrSett.HasRows Then
                dtrSett.Read()
                txtHttp.Text = dtrSett("http").ToString()
                txtPath.Text = dtrSett("Pathexport").ToString()
                chk5008.Checked = CBool(dtrSett("L5008"))
                chk5009.Checked = CBool(dtrSett("L5009"))
                chk5011.Checked = CBool(dtrSett("L5011"))
                chk5012.Checked = CBool(dtrSett("L5012"))
                chk5014.Checked = CBool(dtrSett("L5014"))
            End If
            dtrSett.Close()
        Catch err As Exception
            MsgBox(err.Message)
        End Try
    End Sub

    Private Sub cmdImposta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdImposta.Click
        Try 'Imposto le impostazioni
            Dim aggiorna As String = ""
            ' With no WHERE clause every Settings row is updated; the check box values are joined
            ' into the text as True or False.
            aggiorna = "UPDATE Settings SET http= ? ,PathExport=?,L5008=" & chk5008.Checked & ",L5009=" & chk5009.Checked & ",L5011=" & chk5011.Checked & ",L5012=" & chk5012.Checked & ",L5014=" & chk5014.Checked

            Dim cmdAggiorna As New OleDbCommand(aggiorna, cnSett)
            ' OleDb binds parameters by position, so they must be added in the order of the
            ' question marks.
            cmdAggiorna.Parameters.AddWithValue("@http", txtHttp.Text)
            cmdAggiorna.Parameters.AddWithValue("@PathExport", txtPath.Text)
            cmdAggiorna.ExecuteNonQuery()
            ' Closing raises FormClosed, which closes the shared connection.
            Me.Close()
        Catch err As Exception
            MsgBox(err.Message)
        End Try
    End Sub

    Private Sub frmSettings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If cnSett IsNot Nothing Then cnSett.Close()
    End Sub
End Class
