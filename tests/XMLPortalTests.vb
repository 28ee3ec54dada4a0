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

Public Class XMLPortalExportTests
    Private ReadOnly Portal As String = Path.Combine(Application.StartupPath, "portal")

    Public Sub New()
        If Directory.Exists(Portal) Then Directory.Delete(Portal, True)
    End Sub

    <Fact>
    Public Sub EsportaAziendePublishesTheOfficeUsers()
        Using db As New Forum32
            db.Sql("INSERT INTO Utenti (NomeUtente, NomeEsteso, CF, PIva, IsSTUDIO, Pub_TeamPortal, CognomeTP) VALUES ('avv', 'Studio Rossi', 'RSSMRA70A01H501U', '', 1, 1, 'Rossi')")
            Ui.Run(Sub()
                       Dim f As New XMLPortal.frmMain
                       f.Show()
                       f.cmdA2db.PerformClick()
                   End Sub)
            Assert.Empty(Ui.Messages)
            Dim data As String = Directory.GetFiles(Portal, "A2DB_*.xml").Single(Function(p) Not p.Contains("Guida"))
            Assert.Contains("<codice_fiscale>RSSMRA70A01H501U</codice_fiscale>", File.ReadAllText(data))
            Assert.Single(Directory.GetFiles(Portal, "A2DB_Guida_*.xml"))
            Assert.Equal(4S, db.Sql("SELECT Pub_TeamPortal FROM Utenti WHERE NomeUtente='avv'"))
        End Using
    End Sub
End Class
