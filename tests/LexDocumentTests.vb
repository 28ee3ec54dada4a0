Imports Microsoft.Win32

''' <summary>LexDocument (004) in the SQL Server edition, on the default instance of its main form.</summary>
Public Class LexDocumentTests
    Implements IDisposable

    ''' <summary>The program's shared connection stays open until its process ends; each test is one run.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        LexDocument.mMain.myMelmelorAccess.ChiudiConnessione()
    End Sub

    ''' <summary>Seeds the case Rossi Mario vs Bianchi Luca, position 12/A; returns its ID_Pra.</summary>
    Private Shared Function Pratica(db As Forum32, szPos As String, szCliente As String, szControparte As String, Optional szOggetto As String = "Recupero crediti") As Long
        ' The name is split at its space: "Rossi Mario" gives Cognome Rossi and Nome Mario. A name
        ' with no space throws.
        db.Sql("INSERT INTO Anagrafica (Cognome, Nome) VALUES (@p0, @p1)", szCliente.Split(" "c)(0), szCliente.Split(" "c)(1))
        db.Sql("INSERT INTO Anagrafica (Cognome, Nome) VALUES (@p0, @p1)", szControparte.Split(" "c)(0), szControparte.Split(" "c)(1))
        ' The client and counterpart are the last two Anagrafica rows, MAX(ID_Ana) - 1 and
        ' MAX(ID_Ana), which assumes the two inserts above received consecutive identities.
        db.Sql("INSERT INTO Pratica (Posizione, Oggetto, ID_Cliente, ID_Controparte) VALUES (@p0, @p1, (SELECT MAX(ID_Ana) - 1 FROM Anagrafica), (SELECT MAX(ID_Ana) FROM Anagrafica))", szPos, szOggetto)
        Return db.Sql("SELECT MAX(ID_Pra) FROM Pratica")
    End Function

    <Fact>
    Public Sub StartLoadsTheCasesAndPreselectsTheOpenOne()
        Using db As New Forum32
            Pratica(db, "10/B", "Verdi Anna", "Neri Paolo")
            Dim id As Long = Pratica(db, "12/A", "Rossi Mario", "Bianchi Luca")
            ' Shared\Id_Pratica names the case the form should preselect.
            Registry.SetValue(Forum32.Key & "\Shared", "Id_Pratica", id.ToString)
            Ui.Run(Sub()
                       Dim f As LexDocument.frmMain = LexDocument.My.MyProject.Forms.frmMain
                       f.Show()
                       Ui.Pump()
                       ' Joining the messages shows every one in the failure if any appears.
                       Assert.Equal("", String.Join("|", Ui.Messages))
                       ' Each lookup lists both seeded cases.
                       For Each cmb As DevExpress.XtraEditors.LookUpEdit In {f.cmbPosizione, f.cmbCliente, f.cmbControParte}
                           Assert.Equal(2, cmb.Items.Count)
                       Next
                       Assert.Equal("12/A", f.cmbPosizione.Text)
                       Assert.Equal("Rossi Mario", f.cmbCliente.Text)
                       ' lIdPra holds the id of the selected case.
                       Assert.Equal(id, f.lIdPra)
                       Assert.True(f.btnInsert.Enabled)
                   End Sub)
            Assert.Empty(Ui.Messages)
            ' The folder under PathRicerche is created by the start.
            Assert.True(Directory.Exists(Path.Combine(db.Folder, "PathRicerche", "Documenti Pratiche")))
        End Using
    End Sub

    <Fact>
    Public Sub ChoosingACaseInOneLookupMovesTheOthersAndShowsOggetto()
        Using db As New Forum32
            Pratica(db, "10/B", "Verdi Anna", "Neri Paolo", "Sfratto")
            Dim id As Long = Pratica(db, "12/A", "Rossi Mario", "Bianchi Luca")
            Ui.Run(Sub()
                       Dim f As LexDocument.frmMain = LexDocument.My.MyProject.Forms.frmMain
                       f.Show()
                       Ui.Pump()
                       ' No Id_Pratica is set here, so the insert button starts disabled.
                       Assert.False(f.btnInsert.Enabled)
                       ' The selection is made while the list is dropped down and then closed, as
                       ' a user would.
                       f.cmbCliente.DroppedDown = True
                       f.cmbCliente.SelectedIndex = 1
                       f.cmbCliente.DroppedDown = False
                       Ui.Pump()
                       ' The other lookups follow the same case, and txtOggetto shows its Oggetto.
                       Assert.Equal(id, f.lIdPra)
                       Assert.Equal("12/A", f.cmbPosizione.Text)
                       Assert.Equal("Bianchi Luca", f.cmbControParte.Text)
                       Assert.Equal("Recupero crediti", f.txtOggetto.Text)
                       Assert.True(f.btnInsert.Enabled)
                   End Sub)
        End Using
    End Sub

    ''' <summary>A Documenti row; returns its Id.</summary>
    Private Shared Function Documento(db As Forum32, id As Long, szTitolo As String, szPos As String, bCartella As Boolean) As Long
        ' No row is marked as a case folder (IsCartellaFascicolo 0).
        db.Sql("INSERT INTO Documenti (Codice_Pra, Titolo, Posizione, IsCartella, IsCartellaFascicolo) VALUES (@p0, @p1, @p2, @p3, 0)", id, szTitolo, szPos, bCartella)
        Return db.Sql("SELECT MAX(Id) FROM Documenti")
    End Function

    <Fact>
    Public Sub RiordinaPraticaSelezionataRenamesMovesAndMerges()
        Using db As New Forum32
            Dim id As Long = Pratica(db, "12/A", "Rossi Mario", "Bianchi Luca")
            Dim szRoot As String = Path.Combine(db.Folder, "PathRicerche", "Documenti Pratiche")
            ' The expected folder name uses both surnames, the position with "/" replaced by "_",
            ' and the case id. With id 5 it is "Rossi_Bianchi_Pos_12_A_PID_5_P".
            Dim szNome As String = "Rossi_Bianchi_Pos_12_A_PID_" & id & "_P"
            ' An older folder of the case holding an unlinked file, then the folder to rename.
            Dim szAltra As String = Path.Combine(szRoot, "Altra_PID_" & id & "_P")
            Directory.CreateDirectory(szAltra)
            File.WriteAllText(Path.Combine(szAltra, "verbale.txt"), "v")
            ' After the run, this folder's row is gone and verbale.txt has its own row in the new
            ' folder.
            Dim idAltra As Long = Documento(db, id, "Altra", szAltra, True)
            ' An older folder whose unlinked atto.txt finds the name taken: it stays, and gets no link.
            Dim szTerza As String = Path.Combine(szRoot, "Terza_PID_" & id & "_P")
            Directory.CreateDirectory(szTerza)
            File.WriteAllText(Path.Combine(szTerza, "atto.txt"), "c")
            Documento(db, id, "Terza", szTerza, True)
            ' This folder row is the one renamed to szNome.
            Dim idCartella As Long = Documento(db, id, "Vecchia", Path.Combine(szRoot, "Vecchia_PID_" & id & "_P"), True)
            Directory.CreateDirectory(Path.Combine(szRoot, "Vecchia_PID_" & id & "_P"))
            ' A document inside the folder to rename follows it.
            File.WriteAllText(Path.Combine(szRoot, "Vecchia_PID_" & id & "_P", "parere.txt"), "p")
            Dim idParere As Long = Documento(db, id, "parere", Path.Combine(szRoot, "Vecchia_PID_" & id & "_P", "parere.txt"), False)
            Directory.CreateDirectory(Path.Combine(db.Folder, "Sparsi"))
            File.WriteAllText(Path.Combine(db.Folder, "Sparsi", "atto.txt"), "a")
            Dim idAtto As Long = Documento(db, id, "atto", Path.Combine(db.Folder, "Sparsi", "atto.txt"), False)
            ' No file exists for perso.txt, so its row is kept with *RIMOSSO* prefixed to its
            ' title.
            Dim idPerso As Long = Documento(db, id, "perso", Path.Combine(db.Folder, "Sparsi", "perso.txt"), False)
            ' A second atto.txt of the case: the name is taken, so it arrives as atto_1.txt.
            Directory.CreateDirectory(Path.Combine(db.Folder, "Altri"))
            File.WriteAllText(Path.Combine(db.Folder, "Altri", "atto.txt"), "b")
            Dim idAtto2 As Long = Documento(db, id, "atto", Path.Combine(db.Folder, "Altri", "atto.txt"), False)
            ' Preselects the case, which enables btnInsert.
            Registry.SetValue(Forum32.Key & "\Shared", "Id_Pratica", id.ToString)
            ' The logs go beside the program's assembly (the runner's shadow copy).
            Dim szExe As String = Path.GetDirectoryName(GetType(LexDocument.frmMain).Assembly.Location)
            For Each szLog As String In {"LogAttivita.log", "LexDocument.log"}
                ' Deleted so the log assertions see only this run.
                File.Delete(Path.Combine(szExe, szLog))
            Next
            Ui.Run(Sub()
                       Dim f As LexDocument.frmMain = LexDocument.My.MyProject.Forms.frmMain
                       f.Show()
                       Ui.Pump()
                       ' btnInsert runs the reorder of the selected case.
                       f.btnInsert.PerformClick()
                   End Sub)
            Assert.Equal(2, Ui.Messages.Count)
            ' The first message ends with the folder name built from the full names, with spaces,
            ' and not from surnames only.
            Assert.EndsWith("Rossi Mario_Bianchi Luca_Pos_12_A_PID_" & id & "_P", Ui.Messages(0))
            Assert.Equal("Procedura Riallineamento singola cartella terminata", Ui.Messages(1))
            Dim szNuova As String = Path.Combine(szRoot, szNome)
            Assert.False(Directory.Exists(Path.Combine(szRoot, "Vecchia_PID_" & id & "_P")))
            Assert.True(File.Exists(Path.Combine(szNuova, "atto.txt")))
            Assert.True(File.Exists(Path.Combine(szNuova, "verbale.txt")))
            ' Returns the first row's Titolo and Posizione for a document id.
            Dim Riga = Function(idDoc As Long) db.Rows("SELECT Titolo, Posizione FROM Documenti WHERE Id=@p0", idDoc)(0)
            ' Backslashes in Posizione are turned into "/" to compare with Path.Combine's paths.
            Assert.Equal({szNome, szNuova}, {Riga(idCartella)(0), Riga(idCartella)(1).Replace("\", "/")})
            Assert.Equal({"atto", Path.Combine(szNuova, "atto.txt")}, {Riga(idAtto)(0), Riga(idAtto)(1).Replace("\", "/")})
            ' atto2's stored path must point at the file holding "b".
            Assert.Equal("b", File.ReadAllText(Riga(idAtto2)(1)))
            Assert.Equal("atto_1.txt", Path.GetFileName(Riga(idAtto2)(1).Replace("\", "/")))
            Assert.Equal({"*RIMOSSO*perso", Path.Combine(szNuova, "perso.txt")}, {Riga(idPerso)(0), Riga(idPerso)(1).Replace("\", "/")})
            Assert.Equal({"parere", Path.Combine(szNuova, "parere.txt")}, {Riga(idParere)(0), Riga(idParere)(1).Replace("\", "/")})
            ' Terza's atto.txt is left in place, holding "c".
            Assert.Equal("c", File.ReadAllText(Path.Combine(szTerza, "atto.txt")))
            ' Only one row links the new atto.txt, so Terza's atto gets no link.
            Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM Documenti WHERE Posizione=@p0", Riga(idAtto)(1)))
            Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM Documenti WHERE Id=@p0", idAltra))
            ' The moved verbale.txt gets a new document row for the same case.
            Assert.Equal(id, db.Sql("SELECT Codice_Pra FROM Documenti WHERE Titolo='verbale.txt' AND IsCartella=0"))
            Assert.Contains("atto.txt", File.ReadAllText(Path.Combine(szExe, "LogAttivita.log")))
            Assert.Contains("terminata", File.ReadAllText(Path.Combine(szExe, "LexDocument.log")))
        End Using
    End Sub

    <Fact>
    Public Sub RiordinaTutteAsksTheSupervisorBacksUpAndReordersEveryCase()
        Using db As New Forum32
            Dim id2 As Long = Pratica(db, "10/B", "Verdi Anna", "Neri Paolo")
            Dim id3 As Long = Pratica(db, "12/A", "Rossi Mario", "Bianchi Luca")
            Dim szSparsi As String = Path.Combine(db.Folder, "Sparsi")
            Directory.CreateDirectory(szSparsi)
            ' One linked file per case, in a folder outside the case folders.
            For Each id As Long In {id2, id3}
                File.WriteAllText(Path.Combine(szSparsi, "atto" & id & ".txt"), "a")
                Documento(db, id, "atto" & id, Path.Combine(szSparsi, "atto" & id & ".txt"), False)
            Next
            ' Sorted positions of a table, for comparing Documenti with its backup.
            Dim Posizioni = Function(szTabella As String) db.Rows("SELECT Posizione FROM " & szTabella & " ORDER BY Posizione").Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray()
            Dim prima As String() = Posizioni("Documenti")
            ' The backup takes 1 + the highest number among the Documenti_<n> tables.
            db.Sql("CREATE TABLE Documenti_7 (Id bigint)")
            Ui.Run(Sub()
                       Dim f As LexDocument.frmMain = LexDocument.My.MyProject.Forms.frmMain
                       f.Show()
                       Ui.Pump()
                       ' The first login uses a wrong password and the second the right one. Each
                       ' handler is registered before the click that shows the login.
                       For Each szPassword As String In {"sbagliata", "supervisore"}
                           Ui.OnShown(Of LexDocument.LoginForm1)(Sub(l)
                                                                     l.PasswordTextBox.Text = szPassword
                                                                     l.OK.PerformClick()
                                                                 End Sub)
                           f.cmdRiallineaALL.PerformClick()
                       Next
                   End Sub)
            ' The wrong password gives the credentials message. The second attempt asks for
            ' confirmation.
            Assert.Equal("ATTENZIONE!" & vbCrLf & "Non si possiedono le credenziali per l'operazione", Ui.Messages(0))
            Assert.StartsWith("ATTENZIONE! Si vuole procedere", Ui.Messages(1))
            Assert.Equal(3, Ui.Messages.Count)
            ' The backup holds the positions as they were before the reorder.
            Assert.Equal(prima, Posizioni("Documenti_8"))
            Dim szRoot As String = Path.Combine(db.Folder, "PathRicerche", "Documenti Pratiche")
            Assert.True(File.Exists(Path.Combine(szRoot, "Verdi_Neri_Pos_10_B_PID_" & id2 & "_P", "atto" & id2 & ".txt")))
            Assert.True(File.Exists(Path.Combine(szRoot, "Rossi_Bianchi_Pos_12_A_PID_" & id3 & "_P", "atto" & id3 & ".txt")))
            ' Each of the two cases gets one folder marked as its case folder.
            Assert.Equal(2, db.Sql("SELECT COUNT(*) FROM Documenti WHERE IsCartella=1 AND IsCartellaFascicolo=1"))
        End Using
    End Sub

    <Fact>
    Public Sub RiordinaTutteNeedsASupervisorRowAndABackup()
        Using db As New Forum32
            Dim id As Long = Pratica(db, "12/A", "Rossi Mario", "Bianchi Luca")
            Dim szAtto As String = Path.Combine(db.Folder, "atto.txt")
            File.WriteAllText(szAtto, "a")
            ' A title longer than the backup table's column: the bulk copy fails.
            Documento(db, id, "Atto " & New String("x"c, 300), szAtto, False)
            Dim szLog As String = Path.Combine(Path.GetDirectoryName(GetType(LexDocument.frmMain).Assembly.Location), "LexDocument.log")
            File.Delete(szLog)
            ' With no SUPERVISORE row, even a cancelled login gives the credentials message.
            db.Sql("UPDATE Utenti SET NomeUtente='ALTRO' WHERE ID_Utente=2")
            Ui.Run(Sub()
                       Dim f As LexDocument.frmMain = LexDocument.My.MyProject.Forms.frmMain
                       f.Show()
                       Ui.Pump()
                       ' No supervisor row and the login cancelled.
                       Ui.OnShown(Of LexDocument.LoginForm1)(Sub(l) l.Cancel.PerformClick())
                       f.cmdRiallineaALL.PerformClick()
                       ' Restored before the second attempt, which then reaches the backup.
                       db.Sql("UPDATE Utenti SET NomeUtente='SUPERVISORE' WHERE ID_Utente=2")
                       Ui.OnShown(Of LexDocument.LoginForm1)(Sub(l)
                                                                 l.PasswordTextBox.Text = "supervisore"
                                                                 l.OK.PerformClick()
                                                             End Sub)
                       f.cmdRiallineaALL.PerformClick()
                   End Sub)
            Assert.Equal("ATTENZIONE!" & vbCrLf & "Non si possiedono le credenziali per l'operazione", Ui.Messages(0))
            Assert.StartsWith("ATTENZIONE! Si vuole procedere", Ui.Messages(1))
            ' Since the backup failed, the reorder is not run.
            Assert.Equal("ATTENZIONE!" & vbCrLf & "Backup della tabella Documenti non riuscito: riordino non eseguito", Ui.Messages(2))
            Assert.Equal(3, Ui.Messages.Count)
            Assert.Contains("Routine : CreaBackUpTabellaDocumenti", File.ReadAllText(szLog))
            ' The document still has its original path.
            Assert.Equal(szAtto, db.Sql("SELECT Posizione FROM Documenti WHERE Codice_Pra=@p0", id))
        End Using
    End Sub

    <Fact>
    Public Sub AnnullaCloses()
        Using db As New Forum32
            Ui.Run(Sub()
                       Dim f As LexDocument.frmMain = LexDocument.My.MyProject.Forms.frmMain
                       f.Show()
                       Ui.Pump()
                       f.btnClose.PerformClick()
                       ' Closing the shown form disposes it.
                       Assert.True(f.IsDisposed)
                   End Sub)
        End Using
    End Sub
End Class
