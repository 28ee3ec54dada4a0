Imports Microsoft.Win32
Imports Mono.Data.Sqlite

Public Class XMLPortalTests
    Private Const Forum32 As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"

    Public Sub New()
        ' No Forum32 server listens on port 1: every start meets a failed connection.
        Registry.SetValue(Forum32 & "\Settings", "EDITION", "1")
        Registry.SetValue(Forum32 & "\Startup", "Server", "Data Source=127.0.0.1,1")
        Registry.SetValue(Forum32 & "\Startup", "Security", ";User ID=sa;Password=x;Connect Timeout=2")
    End Sub

    <Fact>
    Public Sub StartsWithoutForum32AndShowsTheConnectionError()
        Ui.Run(Sub()
                   Dim f As New XMLPortal.frmMain
                   f.Show()
                   Ui.Pump()
                   Assert.True(f.Visible)
                   Assert.Equal(0, f.cmbTipoCaricamento.Items.Count)
               End Sub)
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("Errore durante l'apertura della connessione al database"))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndReadBack()
        Dim szHttp As String = "http://127.0.0.1:8080/www", szExe As String = "/opt/tp/Export2tp.exe"
        Dim shown As New List(Of String)
        Dim szMdb As String = Path.Combine(Application.StartupPath, "Dati", "XMLPortal.mdb")
        Dim shipped As Byte() = File.ReadAllBytes(szMdb)
        Ui.Run(Sub()
                   Dim f As New XMLPortal.frmMain
                   f.Show()
                   Ui.OnShown(Of XMLPortal.frmSettings)(Sub(s)
                                                            s.txtHttp.Text = szHttp
                                                            s.txtPath.Text = szExe
                                                            s.cmdImposta.PerformClick()
                                                        End Sub)
                   f.cmdSettings.PerformClick()
                   Ui.OnShown(Of XMLPortal.frmSettings)(Sub(s)
                                                            shown.AddRange({s.txtHttp.Text, s.txtPath.Text, s.chk5012.Checked.ToString})
                                                            s.Close()
                                                        End Sub)
                   f.cmdSettings.PerformClick()
               End Sub)
        Assert.Equal({szHttp, szExe, "False"}, shown)
        Try
            Using cn As New SqliteConnection("Data Source=" & szMdb)
                cn.Open()
                Dim cmd As New SqliteCommand("SELECT http || '|' || PathExport || '|' || L5012 FROM Settings", cn)
                Assert.Equal(szHttp & "|" & szExe & "|0", cmd.ExecuteScalar())
            End Using
        Finally
            File.WriteAllBytes(szMdb, shipped)
        End Try
    End Sub
End Class
