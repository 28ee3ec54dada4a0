Imports Microsoft.Win32
Imports Mono.Data.Sqlite

Public Class XMLPortalTests
    ''' <summary>
    ''' Registry root of the Forum32 settings under the current user. The constructor writes its
    ''' Settings and Startup subkeys, and xUnit builds a new instance for each test, so every test
    ''' starts from these values.
    ''' </summary>
    Private Const Forum32 As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"

    Public Sub New()
        ' No Forum32 server listens on port 1: every start meets a failed connection.
        Registry.SetValue(Forum32 & "\Settings", "EDITION", "1")
        Registry.SetValue(Forum32 & "\Startup", "Server", "Data Source=127.0.0.1,1")
        ' Connect Timeout=2 limits how long the failing connection attempt can hold the UI thread
        ' before the error message box appears.
        Registry.SetValue(Forum32 & "\Startup", "Security", ";User ID=sa;Password=x;Connect Timeout=2")
    End Sub

    <Fact>
    Public Sub StartsWithoutForum32AndShowsTheConnectionError()
        ' The form is created and shown inside Ui.Run so it lives on the STA thread. Ui.Messages
        ' is complete only after Run returns, which is why the message assertion comes after Run.
        Ui.Run(Sub()
                   Dim f As New XMLPortal.frmMain
                   f.Show()
                   ' Pump gives the message loop 300 ms so queued events run before the checks,
                   ' including the sweep that records and dismisses the error box.
                   Ui.Pump()
                   Assert.True(f.Visible)
                   Assert.Equal(0, f.cmbTipoCaricamento.Items.Count)
               End Sub)
        ' Only the start of the text is checked, so any detail after this prefix does not affect
        ' the test.
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("Errore durante l'apertura della connessione al database"))
    End Sub

    <Fact>
    Public Sub SettingsAreSavedAndReadBack()
        ' These values differ from those the Finally block restores, so the read-back cannot pass
        ' on values that were already stored.
        Dim szHttp As String = "http://127.0.0.1:8080/www", szExe As String = "/opt/tp/Export2tp.exe"
        Dim shown As New List(Of String)
        ' The settings live in Dati\XMLPortal.mdb under the startup folder, and this test reads
        ' that file through SQLite.
        Dim szMdb As String = Path.Combine(Application.StartupPath, "Dati", "XMLPortal.mdb")
        Ui.Run(Sub()
                   Dim f As New XMLPortal.frmMain
                   f.Show()
                   ' The handler is registered before the click. If the click blocks while
                   ' frmSettings is open, nothing after it can run until that form closes.
                   Ui.OnShown(Of XMLPortal.frmSettings)(Sub(s)
                                                            s.txtHttp.Text = szHttp
                                                            s.txtPath.Text = szExe
                                                            s.cmdImposta.PerformClick()
                                                        End Sub)
                   f.cmdSettings.PerformClick()
                   ' Each OnShown registration is used up by the first matching form, so this
                   ' second handler meets the second opening of frmSettings.
                   Ui.OnShown(Of XMLPortal.frmSettings)(Sub(s)
                                                            ' The reopened form shows what it read back from
                                                            ' storage. chk5012 was never ticked, so its value is
                                                            ' expected to be False.
                                                            shown.AddRange({s.txtHttp.Text, s.txtPath.Text, s.chk5012.Checked.ToString})
                                                            s.Close()
                                                        End Sub)
                   f.cmdSettings.PerformClick()
               End Sub)
        Assert.Equal({szHttp, szExe, "False"}, shown)
        Try
            Using cn As New SqliteConnection("Data Source=" & szMdb)
                cn.Open()
                ' The three columns are joined with '|' so a single ExecuteScalar can compare them
                ' together. The unchecked box is stored as 0 in L5012.
                Dim cmd As New SqliteCommand("SELECT http || '|' || PathExport || '|' || L5012 FROM Settings", cn)
                Assert.Equal(szHttp & "|" & szExe & "|0", cmd.ExecuteScalar())
            End Using
        Finally
            ' The Finally block restores http and PathExport even when an assertion fails.
            ' PathExport goes back to "Export2tp.exe", the same value SetExporter restores in the
            ' export tests.
            Using cn As New SqliteConnection("Data Source=" & szMdb)
                cn.Open()
                Call New SqliteCommand("UPDATE Settings SET http='http://127.0.0.1/www', PathExport='Export2tp.exe'", cn).ExecuteNonQuery()
            End Using
        End Try
    End Sub
End Class

''' <summary>
''' Each test builds its rows through Forum32 and clicks an export button on frmMain. It then checks
''' the XML files that appear under the portal folder and the states written back to the database.
''' </summary>
Public Class XMLPortalExportTests
    Private ReadOnly Portal As String = Path.Combine(Application.StartupPath, "portal")

    Public Sub New()
        ' The portal folder is removed before each test, so the file counts and the check that the
        ' folder is absent start from nothing.
        If Directory.Exists(Portal) Then Directory.Delete(Portal, True)
    End Sub

    ''' <summary>Opens XML Portal, runs act on it and closes it.</summary>
    Private Sub WithPortal(ByVal act As Action(Of XMLPortal.frmMain))
        Ui.Run(Sub()
                   Dim f As New XMLPortal.frmMain
                   f.Show()
                   act(f)
               End Sub)
    End Sub

    Private Function PortalFile(ByVal prefix As String, Optional ByVal folder As String = Nothing) As String
        ' Guide files are skipped whatever their case. Single fails the test if there is no data
        ' file with the prefix or more than one.
        Return File.ReadAllText(Directory.GetFiles(If(folder, Portal), prefix & "*.xml").Single(Function(p) Not p.ToUpper.Contains("GUIDA")))
    End Function

    ''' <summary>Names the exporter in XML Portal's settings (Settings.PathExport).</summary>
    Private Sub SetExporter(ByVal szExe As String)
        ' This is the same settings file that SettingsAreSavedAndReadBack reads and restores.
        Using cn As New SqliteConnection("Data Source=" & Path.Combine(Application.StartupPath, "Dati", "XMLPortal.mdb"))
            cn.Open()
            Dim cmd As New SqliteCommand("UPDATE Settings SET PathExport=@p0", cn)
            cmd.Parameters.AddWithValue("@p0", szExe)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Edition 1 and edition 0 run with the default exporter. The third case runs edition 1 with a
    ''' copy of the exporter in a folder whose name holds a space.
    ''' </summary>
    <Theory>
    <InlineData(1, "")>
    <InlineData(0, "")>
    <InlineData(1, "Team Portal")>
    Public Sub EsportaAziendePublishesTheOfficeUsers(ByVal edition As Integer, ByVal exporterFolder As String)
        Using db As New Forum32
            db.Sql("INSERT INTO Utenti (NomeUtente, NomeEsteso, CF, PIva, IsSTUDIO, Pub_TeamPortal, CognomeTP) VALUES ('avv', 'Studio Rossi', 'RSSMRA70A01H501U', '', 1, 1, 'Rossi')")
            db.Sql("INSERT INTO Utenti (NomeUtente, CF, PIva, IsSTUDIO, Pub_TeamPortal) VALUES ('seg', 'BNCLRA80A41H501X', '', 0, 1)")
            Registry.SetValue(Forum32.Key & "\Settings", "EDITION", edition.ToString)
            ' PathMDB points the Forum32 settings at the database file that the test fixture keeps
            ' in db.Folder.
            Registry.SetValue(Forum32.Key & "\Startup", "PathMDB", Path.Combine(db.Folder, "db", "Forum32.db"))
            Dim szPortal As String = Portal
            If exporterFolder <> "" Then ' the exporter installed in a folder whose name holds a space
                Dim szBin As String = Path.Combine(db.Folder, exporterFolder)
                Directory.CreateDirectory(szBin)
                For Each szFile As String In {"Export2tp.exe", "Export2tp.exe.config"}
                    File.Copy(Path.Combine(Application.StartupPath, szFile), Path.Combine(szBin, szFile))
                Next
                SetExporter(Path.Combine(szBin, "Export2tp.exe"))
                ' With a copied exporter, the output is looked for in a portal folder beside the
                ' copy, not under the startup folder.
                szPortal = Path.Combine(szBin, "portal")
            End If
            Try
                WithPortal(Sub(f) f.cmdA2db.PerformClick())
            Finally
                ' The default exporter is restored even if the run throws, so later tests find it.
                SetExporter("Export2tp.exe")
            End Try
            Assert.Empty(Ui.Messages)
            Assert.Contains("<codice_fiscale>RSSMRA70A01H501U</codice_fiscale>", PortalFile("A2DB_", szPortal))
            Assert.Single(Directory.GetFiles(szPortal, "A2DB_Guida_*.xml"))
            ' Publishing moves avv (IsSTUDIO 1) from Pub_TeamPortal 1 to 4. seg has IsSTUDIO 0 and
            ' stays at 1.
            Assert.Equal(4S, db.Sql("SELECT Pub_TeamPortal FROM Utenti WHERE NomeUtente='avv'"))
            Assert.Equal(1S, db.Sql("SELECT Pub_TeamPortal FROM Utenti WHERE NomeUtente='seg'"))
        End Using
    End Sub

    <Theory>
    <InlineData(0, 1, "4PUBBLICATO")>
    <InlineData(1, 2, "4PUBBLICATO")>
    <InlineData(2, 3, "0NON INSERITO")>
    Public Sub EsportaAnagraficheMovesTheOwnersLinksOn(ByVal operation As Integer, ByVal stato As Short, ByVal expected As String)
        Using db As New Forum32
            ' Each insert ends with SELECT IDENT_CURRENT, so Sql returns the new row's id for the
            ' links built below.
            Dim partner As Long = db.Sql("INSERT INTO Utenti (NomeUtente, CF, PIva, IsSTUDIO) VALUES ('soc', 'VRDGNN75B02H501Z', '', 1); SELECT IDENT_CURRENT('Utenti')")
            Dim owner As Long = db.Sql("INSERT INTO Utenti (NomeUtente, CF, PIva, IsSTUDIO) VALUES ('avv', 'RSSMRA70A01H501U', '', 1); SELECT IDENT_CURRENT('Utenti')")
            Dim staff As Long = db.Sql("INSERT INTO Utenti (NomeUtente, NomeEsteso, CF, PIva, IsSTUDIO, bp031_tipoanagrafica) VALUES ('seg', 'Segretaria', 'BNCLRA80A41H501X', '', 0, '3'); SELECT IDENT_CURRENT('Utenti')")
            ' The fiscal code holds a space, and the output is expected without it (01234567).
            ' Sesso 'M' on a row with IsFisicaGiuridica 0 is expected to come out as '*'.
            Dim client As Long = db.Sql("INSERT INTO Anagrafica (Cognome, CodiceFiscale, IsFisicaGiuridica, Sesso) VALUES ('Verdi Srl', '0123 4567', 0, 'M'); SELECT IDENT_CURRENT('Anagrafica')")
            ' Both owner links start at the case's stato: 1, 2 or 3.
            db.Sql("INSERT INTO R_AnagraficheProprietari_TP (R_Id_ana, R_Id_Prop, StatoTP) VALUES (@p0, @p1, @p2)", client, owner, stato)
            db.Sql("INSERT INTO R_UtentiProprietari_TP (R_Id_Ute, R_Id_Prop, StatoTP) VALUES (@p0, @p1, @p2)", staff, owner, stato)
            ' The partner's client, exported first; avv's own records must still reach the portal after it.
            Dim other As Long = db.Sql("INSERT INTO Anagrafica (Cognome, CodiceFiscale, IsFisicaGiuridica) VALUES ('Neri', 'NREPLA60C03H501W', 1); SELECT IDENT_CURRENT('Anagrafica')")
            db.Sql("INSERT INTO R_AnagraficheProprietari_TP (R_Id_ana, R_Id_Prop, StatoTP) VALUES (@p0, @p1, @p2)", other, partner, stato)
            WithPortal(Sub(f)
                           f.cmbTipoCaricamento.SelectedIndex = operation
                           f.cmdA4Aziende.PerformClick()
                       End Sub)
            Assert.Empty(Ui.Messages)
            ' Two owners exported in the same second write the same names; the later one, avv, stays.
            Dim data As String = String.Concat(Directory.GetFiles(Portal, "A4AZ_*.xml").Where(Function(p) Not p.ToUpper.Contains("GUIDA")).Select(AddressOf File.ReadAllText))
            Assert.Contains("<codice_fiscale>01234567</codice_fiscale>", data)
            Assert.Contains("<sesso>*</sesso>", data)
            Assert.Contains("<tipo_anagrafica>3</tipo_anagrafica>", data)
            ' The owner's id, not the partner's, must be in some guide file, which shows avv's
            ' export came after the partner's.
            Assert.Contains(Directory.GetFiles(Portal, "A4AZ_Guida_*.xml"), Function(p) File.ReadAllText(p).Contains("<re_cod_azienda>" & owner & "</re_cod_azienda>"))
            ' StatoTP and DescrStato are concatenated. For example, operation 2 with stato 3
            ' expects "0NON INSERITO", and the other two cases expect "4PUBBLICATO".
            Assert.Equal(expected, db.Sql("SELECT CONVERT(NVARCHAR, StatoTP) + DescrStato FROM R_AnagraficheProprietari_TP"))
            Assert.Equal(expected, db.Sql("SELECT CONVERT(NVARCHAR, StatoTP) + DescrStato FROM R_UtentiProprietari_TP"))
            ' The partner's link is checked too, so the export that came first must also have
            ' moved its state.
            Assert.Equal(expected, db.Sql("SELECT CONVERT(NVARCHAR, StatoTP) + DescrStato FROM R_AnagraficheProprietari_TP WHERE R_Id_Prop=@p0", partner))
        End Using
    End Sub

    <Fact>
    Public Sub DocumentExportsRefuseWithoutTheirLicence()
        Using db As New Forum32
            db.Sql("INSERT INTO CategorieDocumenti (CATEGORIADOC) VALUES ('Atti'); INSERT INTO CategorieDocumenti (CATEGORIADOC) VALUES ('Verbali')")
            WithPortal(Sub(f)
                           ' Document types at index 3 and index 0 both stop with the licence
                           ' message. The test expects exactly two messages and no portal folder.
                           f.cmbTipoCaricaDoc.SelectedIndex = 3
                           f.cmdExpDoc.PerformClick()
                           f.cmbTipoCaricaDoc.SelectedIndex = 0
                           f.cmdExpDoc.PerformClick()
                       End Sub)
            Assert.Equal({"Licenza non impostata", "Licenza non impostata"}, Ui.Messages)
            ' The constructor deleted the folder, so its absence shows that neither click wrote
            ' any output.
            Assert.False(Directory.Exists(Portal))
        End Using
    End Sub

    <Fact>
    Public Sub EsportaPraticheSendsCaseReferencesAndDeadlines()
        Using db As New Forum32
            Dim contab As Long = db.Sql("INSERT INTO Utenti (NomeUtente, CF, PIva) VALUES ('avv', 'RSSMRA70A01H501U', ''); SELECT IDENT_CURRENT('Utenti')")
            Dim client As Long = db.Sql("INSERT INTO Anagrafica (Cognome, CodiceFiscale, PartitaIva) VALUES ('Verdi Srl', 'VRDSRL', '0123'); SELECT IDENT_CURRENT('Anagrafica')")
            ' The Pratica row uses ID_Controparte 1 and has contab as its referente, which the
            ' RIF_ file should show as "Referente". The case inserted below uses ID_Controparte 0.
            Dim pra As Long = db.Sql("INSERT INTO Pratica (Posizione, Oggetto, ID_Cliente, ID_Controparte, ControCognome, ID_Contab, ID_referente, ExportToWeb, DataInizio) VALUES ('2026/7', 'Sfratto', @p0, 1, 'Bianchi', @p1, @p1, 1, GETDATE()); SELECT IDENT_CURRENT('Pratica')", client, contab)
            db.Sql("INSERT INTO Scadenze (Codice_Pra, idresponsabile, Scadenza, IsUdienza, Data_Start) VALUES (@p0, @p1, 'Udienza', 1, GETDATE())", pra, contab)
            ' A case whose counterparty has no Anagrafica row has no data file: the exporter is not run for it.
            db.Sql("INSERT INTO Pratica (Posizione, Oggetto, ID_Cliente, ID_Controparte, ID_Contab, ExportToWeb, DataInizio) VALUES ('2026/8', 'Recupero', @p0, 0, @p1, 1, GETDATE())", client, contab)
            WithPortal(Sub(f)
                           f.cmbCaricamentoPrat.SelectedIndex = 0
                           f.cmdExpPrat.PerformClick()
                       End Sub)
            Assert.Empty(Ui.Messages)
            ' The exporter's log lives under Elaborati in the startup folder, and it must hold no
            ' ERROR line.
            Assert.DoesNotContain("ERROR", File.ReadAllText(Path.Combine(Application.StartupPath, "Elaborati", "export2tp.log")))
            Assert.Contains("<re_pz>2026/7</re_pz>", PortalFile("FS_"))
            Assert.Contains("Referente", PortalFile("RIF_"))
            Assert.Contains("Udienza", PortalFile("DET_"))
            ' The FASCICOLI folder under Elaborati is expected to stay empty after the export.
            Assert.Empty(Directory.GetFiles(Path.Combine(Application.StartupPath, "Elaborati", "FASCICOLI")))
        End Using
    End Sub

    <Fact>
    Public Sub ExportsStopWithoutOperationOrProgramPath()
        Using db As New Forum32
            WithPortal(Sub(f)
                           ' No combo has a selection, so both buttons stop with the same prompt
                           ' and write nothing.
                           f.cmdA4Aziende.PerformClick()
                           f.cmdExpPrat.PerformClick()
                       End Sub)
            Assert.Equal({"Selezionare il tipo di operazione", "Selezionare il tipo di operazione"}, Ui.Messages)
            ' Each WithPortal starts a new Run, which clears Messages. An empty PathExe must then
            ' yield only the "Legal System non è presente" message.
            Registry.SetValue(Forum32.Key & "\Startup", "PathExe", "")
            WithPortal(Sub(f) f.cmdA2db.PerformClick())
            Assert.Equal({"Legal System non è presente"}, Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub AFailedExporterLeavesTheStatesAsTheyWere()
        File.WriteAllText(Portal, "") ' the portal can't be reached: the exporter returns 1
        Try
            Using db As New Forum32
                db.Sql("INSERT INTO Utenti (NomeUtente, CF, PIva, IsSTUDIO, Pub_TeamPortal) VALUES ('avv', 'RSSMRA70A01H501U', '', 1, 1)")
                WithPortal(Sub(f) f.cmdA2db.PerformClick())
                ' The value is still 1, not the 4 a successful publish writes, so a failed run
                ' changes no state.
                Assert.Equal(1S, db.Sql("SELECT Pub_TeamPortal FROM Utenti WHERE NomeUtente='avv'"))
            End Using
        Finally
            ' The constructor only deletes a directory at this path, so this file must be removed
            ' here or later tests would find it.
            File.Delete(Portal)
        End Try
    End Sub
End Class
