''' <summary>
''' Shows the exporter's log files (export2tp.log and export2tp.err) found in PathLog.
''' </summary>
Public Class frmLog
    Inherits System.Windows.Forms.Form

    Public PathLog As String
    Friend WithEvents txtLog As New System.Windows.Forms.TextBox

    ''' <summary>
    ''' The box is filled once, at Load, so PathLog must be set before the form is first shown;
    ''' changing it afterwards has no effect.
    ''' </summary>
    Private Sub frmLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Text = "Log"
        Me.Size = New System.Drawing.Size(600, 400)
        txtLog.Multiline = True
        txtLog.ReadOnly = True
        txtLog.ScrollBars = ScrollBars.Both
        txtLog.Dock = DockStyle.Fill
        Me.Controls.Add(txtLog)
        For Each szFile As String In New String() {"export2tp.log", "export2tp.err"}
            ' PathLog is joined to the name with no separator, so it needs a trailing one; a
            ' missing file is skipped.
            If System.IO.File.Exists(PathLog & szFile) Then
                txtLog.AppendText(szFile & ControlChars.NewLine & System.IO.File.ReadAllText(PathLog & szFile) & ControlChars.NewLine)
            End If
        Next
    End Sub
End Class
