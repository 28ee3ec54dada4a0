Imports Microsoft.Win32

Public Class XMLPortalTests
    Private Const Forum32 As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"

    <Fact>
    Public Sub StartsWithoutForum32AndShowsTheConnectionError()
        Registry.SetValue(Forum32 & "\Settings", "EDITION", "1")
        Registry.SetValue(Forum32 & "\Startup", "Server", "Data Source=127.0.0.1,1")
        Registry.SetValue(Forum32 & "\Startup", "Security", ";User ID=sa;Password=x")
        Ui.Run(Sub()
                   Dim f As New XMLPortal.frmMain
                   f.Show()
                   Ui.Pump()
                   Assert.True(f.Visible)
                   Assert.Equal(0, f.cmbTipoCaricamento.Items.Count)
               End Sub)
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("Errore durante l'apertura della connessione al database"))
    End Sub
End Class
