Imports System.Drawing
Imports System.Collections.ObjectModel
Imports System.Reflection
Imports Microsoft.Win32
Imports SendToLegalSystem

Public Class SendToTests
    Implements IDisposable
    ''' <summary>
    ''' A new temp folder for each test, since xUnit builds one instance per test.
    ''' </summary>
    Private ReadOnly Src As String = Path.Combine(Path.GetTempPath(), "sendto_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Src, "Perizie"))
        ' 2048 zero bytes, shown as "2 Kb" in the size column: 2048 / 1024 = 2.
        File.WriteAllBytes(Path.Combine(Src, "atto.pdf"), New Byte(2047) {})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A recursive delete, since tests add subfolders and files under Src.
        Directory.Delete(Src, True)
    End Sub

    ''' <summary>
    ''' Starts 006 as its Sub Main does: My.Application.Run(args) hands the arguments to
    ''' CommandLineArgs through InternalCommandLine, then shows the main form's default instance.
    ''' </summary>
    Private Shared Function Start(ParamArray args As String()) As frmMain
        ' InternalCommandLine is a non-public property of ConsoleApplicationBase. Setting it by
        ' reflection on My.Application makes CommandLineArgs return args when the form loads, and
        ' an empty args gives an empty list.
        GetType(ApplicationServices.ConsoleApplicationBase).GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .SetValue(SendToLegalSystem.My.MyProject.Application, New ReadOnlyCollection(Of String)(args))
        ' My.Forms hands back the default instance and makes a new one when the previous one has
        ' been disposed.
        Dim f As frmMain = SendToLegalSystem.My.MyProject.Forms.frmMain
        ' Show raises Load, which is where the arguments are read.
        f.Show()
        Ui.Pump()
        Return f
    End Function

    ''' <summary>Case 2: Alfa Mario against Beta, position 12/A; case 3: Gamma against free-text Delta.</summary>
    Private Shared Sub Seed(ByVal db As Forum32)
        For Each szName As String In {"Alfa", "Beta", "Gamma"}
            ' Alfa, Beta and Gamma get ids 2, 3 and 4 after the existing row 1. Beta and Gamma
            ' have a NULL Nome, which shows up as a trailing space in names such as "Beta ".
            db.Sql("INSERT INTO Anagrafica (Cognome, Nome) VALUES (@p0, @p1)", szName, If(szName = "Alfa", "Mario", CObj(DBNull.Value)))
        Next
        db.Sql("INSERT INTO Pratica (Posizione, Oggetto, ID_Cliente, ID_Controparte) VALUES ('12/A', 'Sfratto', 2, 3)")
        ' Case 3 has client 4 and opponent id 1 with ControCognome filled, and its opponent is
        ' expected to show as "Delta " from that free text.
        db.Sql("INSERT INTO Pratica (Posizione, Oggetto, ID_Cliente, ID_Controparte, ControCognome, ControNome) VALUES ('13', 'Recupero', 4, 1, 'Delta', NULL)")
        db.Sql("INSERT INTO CategorieDocumenti (CATEGORIADOC) VALUES ('Atti')")
        db.Sql("INSERT INTO CategorieDocumenti (CATEGORIADOC) VALUES ('Lettere')")
    End Sub

    <Fact>
    Public Sub OpensWithTheFilesAndTheCaseOpenInTheMainProgram()
        Using db As New Forum32
            Seed(db)
            ' Id_Pratica 2 makes the form open with case 12/A chosen.
            Registry.SetValue(Forum32.Key & "\Shared", "Id_Pratica", "2")
            Ui.Run(Sub()
                       Dim f As frmMain = Start(Path.Combine(Src, "atto.pdf"), Path.Combine(Src, "Perizie"))
                       Dim r0 As DataGridViewRow = f.dgvFiles.Rows(0), r1 As DataGridViewRow = f.dgvFiles.Rows(1)
                       ' The name loses its extension and the type reads "File" plus the
                       ' extension. A folder gets no size and the type Cartella.
                       Assert.Equal({"atto", "2 Kb", "File .pdf"}, {r0.Cells("colName").Value, r0.Cells("colFileSize").Value, r0.Cells("colType").Value})
                       Assert.Equal({"Perizie", Nothing, "Cartella"}, {r1.Cells("colName").Value, r1.Cells("colFileSize").Value, r1.Cells("colType").Value})
                       ' The date is CStr of the last write time, so it follows the current
                       ' culture's default date and time form.
                       Assert.Equal(CStr(File.GetLastWriteTime(Path.Combine(Src, "atto.pdf"))), r0.Cells("colLastModified").Value)
                       ' A blank first item, the categories, a separator, and the entry that opens
                       ' the new-category dialog.
                       Assert.Equal({" ", "Atti", "Lettere", "-------------------------", "Crea nuova categoria"}, f.colCategories.Items.Cast(Of String))
                       ' Both seeded cases are in the position lookup.
                       Assert.Equal(2, f.cmbPosizione.Properties.DataSource.Rows.Count)
                       Assert.Equal({"12/A", "Alfa Mario", "Beta "}, {f.cmbPosizione.Text, f.cmbCliente.Text, f.cmbControParte.Text})
                       Assert.True(f.btnInsert.Enabled)
                   End Sub)
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    ''' <summary>The user opens the lookup's list, picks the row of the case and closes the list.</summary>
    Private Shared Sub Choose(ByVal cmb As DevExpress.XtraEditors.LookUpEdit, ByVal szText As String)
        cmb.DroppedDown = True
        cmb.SelectedIndex = cmb.FindStringExact(szText)
        cmb.DroppedDown = False
        Ui.Pump()
    End Sub

    <Fact>
    Public Sub ChoosingACaseSyncsTheLookupsAndGreysTheFiledRows()
        Using db As New Forum32
            Seed(db)
            ' A Documenti row of case 3 whose Posizione equals atto.pdf's path, with a category
            ' and TeamPortal set. The second row's path matches no argument.
            db.Sql("INSERT INTO Documenti (Codice_Pra, Titolo, Posizione, Categoria, Pub_TeamPortal) VALUES (3, 'atto', @p0, 'Atti', 1)", Path.Combine(Src, "atto.pdf"))
            db.Sql("INSERT INTO Documenti (Codice_Pra, Titolo, Posizione, Categoria) VALUES (3, 'altro', '/altrove/altro.doc', 'Lettere')")
            Ui.Run(Sub()
                       Dim f As frmMain = Start(Path.Combine(Src, "atto.pdf"), Path.Combine(Src, "Perizie"))
                       ' Picking the free-text opponent selects case 13 and fills in the position,
                       ' client and subject.
                       Choose(f.cmbControParte, "Delta ")
                       Assert.Equal({"13", "Gamma ", "Recupero"}, {f.cmbPosizione.Text, f.cmbCliente.Text, f.txtOggetto.Text})
                       Dim r0 As DataGridViewRow = f.dgvFiles.Rows(0), r1 As DataGridViewRow = f.dgvFiles.Rows(1)
                       ' Only the row whose path is already filed in the chosen case turns light
                       ' grey and takes that Documenti row's category and TeamPortal flag.
                       Assert.Equal({Color.LightGray, Color.White}, {r0.DefaultCellStyle.BackColor, r1.DefaultCellStyle.BackColor})
                       Assert.Equal({"Atti", True}, {r0.Cells("colCategories").Value, r0.Cells("colTeamPortal").Value})
                       ' Case 2 has no Documenti rows: every row goes back to white and unfiled.
                       Choose(f.cmbPosizione, "12/A")
                       Assert.Equal({Color.White, Color.White}, {r0.DefaultCellStyle.BackColor, r1.DefaultCellStyle.BackColor})
                       ' colIdDoc is cleared as well.
                       Assert.Equal({Nothing, False, Nothing}, {r0.Cells("colCategories").Value, r0.Cells("colTeamPortal").Value, r0.Cells("colIdDoc").Value})
                   End Sub)
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CreaNuovaCategoriaAddsTheCategoryToTheList()
        Using db As New Forum32
            Seed(db)
            Ui.Run(Sub()
                       Dim f As frmMain = Start(Path.Combine(Src, "atto.pdf"))
                       ' Mono makes the form's BindingContext on first use, and that ends an edit under way.
                       Assert.NotNull(f.BindingContext)
                       f.dgvFiles.CurrentCell = f.dgvFiles.Rows(0).Cells("colCategories")
                       f.dgvFiles.BeginEdit(True)
                       ' Registered before the selection below, since picking the entry opens the
                       ' dialog at once.
                       Ui.OnShown(Of dgNuovaCategoria)(Sub(d)
                                                           ' The trailing space is trimmed, so the stored and
                                                           ' shown category is "Perizie".
                                                           d.txtCategoria.Text = "Perizie "
                                                           d.OK_Button.PerformClick()
                                                       End Sub)
                       CType(f.dgvFiles.EditingControl, ComboBox).SelectedItem = "Crea nuova categoria"
                       f.dgvFiles.EndEdit()
                       Assert.Equal("Perizie", f.dgvFiles.Rows(0).Cells("colCategories").Value)
                       ' The new category goes in above the separator, after the existing ones.
                       Assert.Equal({" ", "Atti", "Lettere", "Perizie", "-------------------------", "Crea nuova categoria"}, f.colCategories.Items.Cast(Of String))
                   End Sub)
            Assert.Empty(Ui.Messages)
            Assert.Equal(1, db.Sql("SELECT COUNT(*) FROM CategorieDocumenti WHERE CATEGORIADOC = 'Perizie'"))
        End Using
    End Sub

    <Fact>
    Public Sub SpostaMovesTheItemsIntoTheCaseFolderAndFilesThem()
        ' The case folder name for case 12/A.
        Dim szCase As String = "Alfa_Beta_Pos_12_A_PID_2_P"
        For Each szSub As String In {"b", "c"}
            Directory.CreateDirectory(Path.Combine(Src, szSub))
            ' Each copy holds its folder's letter, so a file's content tells which argument ended
            ' up where.
            File.WriteAllText(Path.Combine(Src, szSub, "atto.pdf"), szSub)
        Next
        Using db As New Forum32
            Seed(db)
            ' The case open in the main program, taken as it is.
            Registry.SetValue(Forum32.Key & "\Shared", "Id_Pratica", "2")
            Ui.Run(Sub()
                       Dim f As frmMain = Start(Path.Combine(Src, "atto.pdf"), Path.Combine(Src, "b", "atto.pdf"), Path.Combine(Src, "c", "atto.pdf"), Path.Combine(Src, "Perizie"))
                       ' Row 1 is b/atto.pdf.
                       f.dgvFiles.Rows(1).Cells("colCategories").Value = "Atti"
                       ' With chkLink unticked, the items are moved rather than linked.
                       f.btnInsert.PerformClick()
                       Assert.True(f.IsDisposed)
                   End Sub)
            Assert.Empty(Ui.Messages)
            ' The root is PathRicerche, lowercased by the code, with Documenti Pratiche appended.
            Dim szTarget As String = Path.Combine(CStr(Registry.GetValue(Forum32.Key & "\Startup", "PathRicerche", "")).ToLower, "Documenti Pratiche", szCase)
            ' Name clashes are numbered in argument order (atto.pdf, atto_1.pdf, atto_2.pdf), so
            ' atto_2 holds "c".
            Assert.Equal("c", File.ReadAllText(Path.Combine(szTarget, "atto_2.pdf")))
            Assert.True(Directory.Exists(Path.Combine(szTarget, "Perizie")))
            ' Every file left Src, and the Perizie folder was moved as a whole.
            Assert.Empty(Directory.GetFiles(Src, "*", SearchOption.AllDirectories))
            Assert.False(Directory.Exists(Path.Combine(Src, "Perizie")))
            Dim rows = db.Rows("SELECT Codice_Pra, Titolo, Posizione, IsCartella, IsCartellaFascicolo, Categoria FROM Documenti ORDER BY Id").Cast(Of DataRow) _
                .Select(Function(r) String.Join("|", r(0), r(1), Path.GetFileName(r(2).Replace("\", "/")), r(3), r(4), r(5))).ToArray()
            ' The case folder row comes first, then one row per item in argument order. Only
            ' atto_1 carries the category Atti, and the moved folder is marked as a folder but not
            ' as the case folder.
            Assert.Equal({"2|" & szCase & "|" & szCase & "|True|True|", "2|atto|atto.pdf|False|False|", "2|atto|atto_1.pdf|False|False|Atti",
                          "2|atto|atto_2.pdf|False|False|", "2|Perizie|Perizie|True|False|"}, rows)
        End Using
    End Sub

    <Fact>
    Public Sub SpostaWithoutPathRicercheUsesTheFolderOfPathIstat()
        Using db As New Forum32
            Seed(db)
            Registry.SetValue(Forum32.Key & "\Shared", "Id_Pratica", "2")
            ' A fresh install: no PathRicerche, and PathIstat as the main program writes it.
            Registry.CurrentUser.OpenSubKey("Software\VB and VBA Program Settings\Forum32\Startup", True).DeleteValue("PathRicerche")
            ' The root then becomes the folder above the one holding the PathIstat file:
            ' db.Folder\Dati\Istat.mdb gives db.Folder, under which Documenti Pratiche is made.
            Registry.SetValue(Forum32.Key & "\Startup", "PathIstat", db.Folder & "\Dati\Istat.mdb")
            Ui.Run(Sub()
                       Dim f As frmMain = Start(Path.Combine(Src, "atto.pdf"))
                       f.btnInsert.PerformClick()
                       Assert.True(f.IsDisposed)
                   End Sub)
            Assert.Empty(Ui.Messages)
            Assert.True(File.Exists(Path.Combine(db.Folder, "Documenti Pratiche", "Alfa_Beta_Pos_12_A_PID_2_P", "atto.pdf")))
        End Using
    End Sub

    <Fact>
    Public Sub CollegamentoFilesWithoutMovingAndUpdatesTheFiledRows()
        Dim szFile As String = Path.Combine(Src, "atto.pdf"), szFolder As String = Path.Combine(Src, "Perizie")
        Using db As New Forum32
            Seed(db)
            db.Sql("INSERT INTO Documenti (Codice_Pra, Titolo, Posizione, DataCreazione, Categoria) VALUES (2, 'vecchio', @p0, '01/01/2020', 'Lettere')", szFile)
            Ui.Run(Sub()
                       Dim f As frmMain = Start(szFile, szFolder)
                       ' Picking the client alone selects case 12/A, the only case where Alfa is
                       ' client.
                       Choose(f.cmbCliente, "Alfa Mario")
                       f.dgvFiles.Rows(0).Cells("colCategories").Value = "Atti"
                       f.dgvFiles.Rows(0).Cells("colTeamPortal").Value = True
                       ' Link mode: the files stay in place and only Documenti is written.
                       f.chkLink.Checked = True
                       f.btnInsert.PerformClick()
                   End Sub)
            Assert.Equal({"I file sono stati allegati correttamente alla pratica selezionata."}, Ui.Messages)
            Assert.True(File.Exists(szFile) And Directory.Exists(szFolder))
            Dim rows = db.Rows("SELECT Id, Codice_Pra, Titolo, Posizione, DataCreazione, IsCartella, Categoria, Pub_TeamPortal FROM Documenti ORDER BY Id").Cast(Of DataRow) _
                .Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
            Dim szToday As String = Format(Now, "dd/MM/yyyy")
            ' The existing row with the same path is updated in place, keeping Id 1 and replacing
            ' title, date, category and TeamPortal. The folder gets a new row with no category and
            ' TeamPortal 0, and no case folder row is added.
            Assert.Equal({"1|2|atto|" & szFile & "|" & szToday & "|False|Atti|1", "2|2|Perizie|" & szFolder & "|" & szToday & "|True||0"}, rows)
            ' Linking creates no Documenti Pratiche folder under PathRicerche.
            Assert.False(Directory.Exists(Path.Combine(CStr(Registry.GetValue(Forum32.Key & "\Startup", "PathRicerche", "")).ToLower, "Documenti Pratiche")))
        End Using
    End Sub

    <Fact>
    Public Sub CollegamentoInTheAccessEditionFilesTheItems()
        Dim szFile As String = Path.Combine(Src, "atto.pdf")
        Using db As New Forum32
            Seed(db)
            Registry.SetValue(Forum32.Key & "\Startup", "Edition", "0")
            ' Access settings: Edition 0, with PathMDB on the db file inside db.Folder.
            Registry.SetValue(Forum32.Key & "\Startup", "PathMDB", Path.Combine(db.Folder, "db", "Forum32.db"))
            Ui.Run(Sub()
                       Dim f As frmMain = Start(szFile)
                       Choose(f.cmbCliente, "Alfa Mario")
                       f.dgvFiles.Rows(0).Cells("colCategories").Value = "Atti"
                       f.chkLink.Checked = True
                       f.btnInsert.PerformClick()
                   End Sub)
            Assert.Equal({"I file sono stati allegati correttamente alla pratica selezionata."}, Ui.Messages)
            Dim rows = db.Rows("SELECT Codice_Pra, Titolo, Posizione, IsCartella, Categoria, Pub_TeamPortal FROM Documenti").Cast(Of DataRow) _
                .Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
            ' With TeamPortal left unticked, Pub_TeamPortal is 0.
            Assert.Equal({"2|atto|" & szFile & "|False|Atti|0"}, rows)
        End Using
    End Sub

    <Fact>
    Public Sub WithoutFilesOrCaseItSaysSoAndAnnullaCloses()
        ' This part runs before any Forum32 is created.
        Ui.Run(Sub()
                   ' With no arguments the form still opens, showing an empty grid and position
                   ' list with Insert disabled, and the message below is the only one.
                   Dim f As frmMain = Start()
                   Assert.True(f.Visible)
                   Assert.Equal({0, 0}, {f.dgvFiles.Rows.Count, f.cmbPosizione.Items.Count})
                   Assert.False(f.btnInsert.Enabled)
               End Sub)
        Assert.Equal({"Non sono stati selezionati file o cartelle con Esplora Risorse."}, Ui.Messages)
        Using db As New Forum32
            Seed(db)
            Ui.Run(Sub()
                       Dim f As frmMain = Start(Path.Combine(Src, "atto.pdf"))
                       ' A file but no chosen case: Insert only shows the message and leaves the
                       ' form open.
                       f.btnInsert.PerformClick()
                       Assert.Equal({"Selezionare una pratica di Legal System."}, Ui.Messages)
                       Assert.False(f.IsDisposed)
                       f.btnClose.PerformClick()
                       Assert.True(f.IsDisposed)
                   End Sub)
            ' Nothing is filed and the file stays where it was.
            Assert.Equal(0, db.Sql("SELECT COUNT(*) FROM Documenti"))
            Assert.True(File.Exists(Path.Combine(Src, "atto.pdf")))
        End Using
    End Sub
End Class
