''' <summary>
''' The -tray start: only the notification icon shows. frmMain is created at once and kept,
''' hidden, so its scheduler goes on raising reminders; "Apri" shows it and closing it hides it
''' again. "Esci" ends the program.
''' </summary>
Public Class AppContext
    Inherits ApplicationContext

    Friend WithEvents frm As New frmMain
    Friend WithEvents NotifyIcon1 As New NotifyIcon
    Friend WithEvents mnuApri As New ToolStripMenuItem("Apri")
    Friend WithEvents mnuEsci As New ToolStripMenuItem("Esci")

    Public Sub New()
        NotifyIcon1.Icon = SystemIcons.Application
        NotifyIcon1.Text = "Legal Notes"
        NotifyIcon1.ContextMenuStrip = New ContextMenuStrip
        NotifyIcon1.ContextMenuStrip.Items.AddRange(New ToolStripItem() {mnuApri, mnuEsci})
        NotifyIcon1.Visible = True
    End Sub

    Private Sub mnuApri_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuApri.Click
        frm.Show()
        frm.Activate()
    End Sub

    Private Sub frm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles frm.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            frm.Hide()
        End If
    End Sub

    Private Sub mnuEsci_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuEsci.Click
        NotifyIcon1.Visible = False
        NotifyIcon1.Dispose()
        frm.Dispose()
        ExitThread()
    End Sub
End Class
