Imports System.Reflection
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.UserDesigner
Imports Microsoft.Win32

''' <summary>LexReport (005) as its host drives it: XReport's properties set, then one job called.</summary>
Public Class LexReportTests
    Private Const Agenda As String = "SELECT * FROM dbo.Scadenze"

    ''' <summary>The host's part: a new XReport with every list set from index 0 up (all XReports share them).</summary>
    Private Shared Function Host(db As Forum32, ambiente As String, reports As String(), queries As String(), tables As String(), Optional params As String() = Nothing, Optional filtri As String() = Nothing) As LexReport.XReport
        ' Points the Startup PathEXE value at a PathExe folder inside the test database folder.
        ' Xml later reads the written schemas from its XML subfolder, which is created here so the
        ' writes have somewhere to go.
        Registry.SetValue(Forum32.Key & "\Startup", "PathEXE", Path.Combine(db.Folder, "PathExe"))
        Directory.CreateDirectory(Path.Combine(db.Folder, "PathExe", "XML"))
        Dim x As New LexReport.XReport
        ' Layout saves into this same report folder, so the names placed in NomeReport resolve to
        ' the files the test created. The folder is given with a trailing slash.
        x.PathReport = Path.Combine(db.Folder, "report") & "/"
        x.Ambiente = ambiente
        x.DataAgenda = #3/4/2024#
        For i As Integer = 0 To reports.Length - 1
            x.NomeReport(i) = reports(i)
        Next
        For i As Integer = 0 To queries.Length - 1
            x.Query(i) = queries(i)
            x.NomeDataset(i) = tables(i)
        Next
        ' Without params, Param(0) becomes an empty string. Indexes above 0 are left as the
        ' earlier test set them, because the lists are shared.
        params = If(params, {""})
        For i As Integer = 0 To params.Length - 1
            x.Param(i) = params(i)
        Next
        filtri = If(filtri, {""})
        For i As Integer = 0 To filtri.Length - 1
            x.Filtro(i) = filtri(i)
        Next
        Return x
    End Function

    ''' <summary>A layout file in the report folder, with its data member and parameters ("Name" or "Name=value").</summary>
    Private Shared Sub Layout(db As Forum32, szFile As String, szDataMember As String, ParamArray nomi As String())
        ' An XtraReport with only a data member and parameters is enough for the tests. They check
        ' rows, parameter values and saved parameter names, not printed content.
        Dim r As New XtraReport With {.DataMember = szDataMember}
        For Each n As String In nomi
            ' "IdFatt=2" becomes parameter IdFatt with value "2", and a bare "Anno" gets value "".
            ' Only the text between the first and second '=' is taken as the value.
            r.Parameters.Add(New Parameter With {.Name = n.Split("="c)(0), .Value = If(n.Contains("="), n.Split("="c)(1), "")})
        Next
        ' SaveLayout does not create the folder, so it is made here on every call. Creating a
        ' folder that already exists is harmless.
        Directory.CreateDirectory(Path.Combine(db.Folder, "report"))
        r.SaveLayout(Path.Combine(db.Folder, "report", szFile))
    End Sub

    ''' <summary>
    ''' Reopens a saved layout and lists its parameter names, comma-joined in collection order.
    ''' After a designer session that added Anno to a layout with Cliente, this gives
    ''' "Cliente,Anno".
    ''' </summary>
    Private Shared Function Parametri(db As Forum32, szFile As String) As String
        Return String.Join(",", XtraReport.FromFile(Path.Combine(db.Folder, "report", szFile), True).Parameters.Select(Function(p) p.Name))
    End Function

    Private Shared Function Xml(db As Forum32, szNome As String) As String
        ' Reads the schema XML the report code wrote for szNome, from the PathExe\XML folder set
        ' up in Host. It throws if the file was never written.
        Return File.ReadAllText(Path.Combine(db.Folder, "PathExe", "XML", szNome & ".xml"))
    End Function

    Private Shared Function Anteprime() As List(Of Form)
        ' Previews are found by caption, in Application.OpenForms order. The tests rely on that
        ' order: v(0) is the first preview opened, v(1) the second.
        Return Application.OpenForms.Cast(Of Form).Where(Function(f) f.Text = "Anteprima").ToList()
    End Function

    Private Shared Function Designer() As List(Of XRDesignFormEx)
        ' All open designer windows, in opening order. The tests call Single() on this list when
        ' exactly one designer must be open.
        Return Application.OpenForms.OfType(Of XRDesignFormEx).ToList()
    End Function

    ''' <summary>The rows a preview shows, as one column's values joined by "|".</summary>
    Private Shared Function Righe(f As Form, szCol As String) As String
        ' The grid is looked up by control name and converted to DataGridView implicitly.
        ' Convert.ToString turns DBNull into "", so a row with no Posizione appears as an empty
        ' slot, as in "|12/A".
        Dim g As DataGridView = f.Controls("Righe")
        Return String.Join("|", g.Rows.Cast(Of DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(szCol).Value)))
    End Function

    ''' <summary>The value a preview shows for a parameter.</summary>
    Private Shared Function Valore(f As Form, szParam As String) As Object
        Dim g As DataGridView = f.Controls("Parametri")
        ' The parameter grid is bound straight to the report's ParameterCollection. Indexing it by
        ' name therefore returns the live parameter, including values the user edited in the grid.
        Return DirectCast(g.DataSource, ParameterCollection)(szParam).Value
    End Function

    ''' <summary>In the designer: the tables offered, then a parameter added and Salva.</summary>
    Private Shared Function Progetta(d As XRDesignFormEx, szParam As String) As String
        ' The DataMember combo items are read before anything changes, so the result is the list
        ' of tables the designer offered on opening.
        Dim szTabelle As String = String.Join(",", DirectCast(d.DesignPanel.Controls("DataMember"), ComboBox).Items.Cast(Of String))
        d.DesignPanel.Controls("NuovoParametro").Text = szParam
        ' Aggiungi must come before Salva: the parameter is then part of the saved layout, which
        ' is how Parametri later sees "Cliente,Anno".
        DirectCast(d.DesignPanel.Controls("Aggiungi"), Button).PerformClick()
        DirectCast(d.DesignPanel.Controls("Salva"), Button).PerformClick()
        Return szTabelle
    End Function

    ''' <summary>Answers a save dialog as a user does: file type (1-based), full file name, Save; Cancel when szFile is Nothing.</summary>
    Private Shared Sub Salva(d As Form, szFile As String, iTipo As Integer)
        ' The dialog form holds its owning dialog in a private field named owner. GetField returns
        ' Nothing if the name does not match, and GetValue then fails.
        Dim dlg As Object = d.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(d)
        ' Reads a private instance field of FileDialog by name from that owning dialog object.
        Dim campo = Function(n As String) GetType(FileDialog).GetField(n, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg)
        ' iTipo is 1-based, so passing 7 selects the seventh entry, at SelectedIndex 6.
        DirectCast(campo("fileTypeComboBox"), ComboBox).SelectedIndex = iTipo - 1
        DirectCast(campo("fileNameComboBox"), ComboBox).Text = szFile
        ' Passing Nothing as the file name presses Cancel instead of Save, so one helper covers
        ' both answers.
        DirectCast(campo(If(szFile Is Nothing, "cancelButton", "openSaveButton")), Button).PerformClick()
    End Sub

    ''' <summary>StampaReport with the given buttons pressed on frmStampe; check runs after it returns.</summary>
    Private Shared Sub Stampe(x As LexReport.XReport, premi As Action(Of LexReport.frmStampe), Optional check As Action = Nothing)
        ' The order matters: premi is handed over before StampaReport is called. check runs only
        ' after StampaReport has returned, so it sees the forms left open afterwards.
        Ui.Run(Sub()
                   Ui.OnShown(Of LexReport.frmStampe)(premi)
                   x.StampaReport()
                   If check IsNot Nothing Then check()
               End Sub)
    End Sub

    ''' <summary>Answers the print dialog with OK; returns its title.</summary>
    Private Shared Function Stampa(act As Action) As String
        Dim szTitolo As String = ""
        Ui.Run(Sub()
                   ' The handler accepts any Form. It records that form's title and presses its
                   ' AcceptButton, the dialog's OK.
                   Ui.OnShown(Of Form)(Sub(d)
                                           szTitolo = d.Text
                                           d.AcceptButton.PerformClick()
                                       End Sub)
                   act()
                   Ui.Pump()
                   ' After the print dialog is answered and pending work is pumped, no form titled
                   ' "Printing" may remain open.
                   Assert.DoesNotContain("Printing", Application.OpenForms.Cast(Of Form).Select(Function(f) f.Text))
               End Sub)
        Return szTitolo
    End Function

    Private Shared Sub Clienti(db As Forum32)
        ' The queries elsewhere exclude ID 1 yet still expect Rossi and Verdi. The practice points
        ' at client 2 and counterpart 3, so these two clients are expected to follow an existing
        ' row with ID 1.
        db.Sql("INSERT INTO Anagrafica (Cognome, Nome) VALUES ('Rossi', 'Mario'), ('Verdi', 'Anna')")
        db.Sql("INSERT INTO Pratica (Posizione, ID_Cliente, ID_Controparte, DataInizio) VALUES ('12/A', 2, 3, '2024-01-01')")
        ' Both deadlines belong to practice 2. The agenda and export tests filter them by
        ' Scadenza, Udienza or Deposito.
        db.Sql("INSERT INTO Scadenze (Codice_Pra, Scadenza) VALUES (2, 'Udienza'), (2, 'Deposito')")
    End Sub

    Private Shared Function Cliente(db As Forum32) As LexReport.XReport
        Clienti(db)
        ' Index 1 of NomeReport is "Clienti" without an extension, and the layout file is
        ' Clienti.repx. Index 0 of each list is left empty.
        Layout(db, "Clienti.repx", "Q_Anagrafica", "Cliente")
        Return Host(db, "", {"", "Clienti"}, {"SELECT * FROM dbo.Anagrafica WHERE ID_Ana <> 1", "SELECT * FROM dbo.Pratica"}, {"Q_Anagrafica", "Q_Pratica"})
    End Function

    <Fact>
    Public Sub PreviewFillsTheNamedTablesWritesTheSchemaAndShowsTheLayout()
        Using db As New Forum32
            Dim x As LexReport.XReport = Cliente(db)
            ' The host reads back lower indexes; the entries above them stay.
            Assert.Equal(New Object() {"", "SELECT * FROM dbo.Anagrafica WHERE ID_Ana <> 1", "Q_Anagrafica"}, {x.NomeReport(0), x.Query(0), x.NomeDataset(0)})
            Ui.Run(Sub()
                       x.Preview(False)
                       Dim f As Form = Anteprime().Single()
                       ' The query drops ID_Ana 1, so the preview shows only the two inserted
                       ' clients.
                       Assert.Equal("Rossi|Verdi", Righe(f, "Cognome"))
                       ' The Cliente parameter keeps the empty value it was saved with, since no
                       ' Param entry sets it.
                       Assert.Equal("", Valore(f, "Cliente"))
                   End Sub)
            Assert.Empty(Ui.Messages)
            ' The schema is written for the whole dataset, so Q_Pratica appears even though the
            ' layout binds only Q_Anagrafica.
            Assert.Contains("name=""Q_Pratica""", Xml(db, "Clienti"))
        End Using
    End Sub

    <Fact>
    Public Sub PreviewAppliesTheParameterValueTheUserEnters()
        Using db As New Forum32
            db.Sql("INSERT INTO Anagrafica (Cognome, CittaRes) VALUES ('Rossi', 'Milano'), ('Verdi', 'Torino'), ('Bianchi', 'Roma')")
            ' The filter refers to the Citta parameter. With Citta saved as "Roma", only Bianchi
            ' passes.
            Dim r As New XtraReport With {.DataMember = "Q_Anagrafica", .FilterString = "[CittaRes] = ?Citta"}
            r.Parameters.Add(New Parameter With {.Name = "Citta", .Value = "Roma"})
            Directory.CreateDirectory(Path.Combine(db.Folder, "report"))
            r.SaveLayout(Path.Combine(db.Folder, "report", "Clienti.repx"))
            Dim x As LexReport.XReport = Host(db, "", {"", "Clienti"}, {"SELECT * FROM dbo.Anagrafica"}, {"Q_Anagrafica"})
            Ui.Run(Sub()
                       x.Preview(False)
                       Dim f As Form = Anteprime().Single()
                       Assert.Equal("Bianchi", Righe(f, "Cognome"))
                       ' As the user types into the Value cell and presses Enter.
                       Dim g As DataGridView = f.Controls("Parametri")
                       ' The edit goes through the grid's own editing control rather than the
                       ' parameter object. This shows that committing a cell edit alone refilters
                       ' the rows: after Torino is entered, only Verdi remains.
                       g.CurrentCell = g.Rows(0).Cells("Value")
                       g.BeginEdit(True)
                       g.EditingControl.Text = "Torino"
                       g.EndEdit()
                       Assert.Equal("Verdi", Righe(f, "Cognome"))
                   End Sub)
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub StampaWritesTheSchemaAndOpensThePrintDialog()
        Using db As New Forum32
            Dim x As LexReport.XReport = Cliente(db)
            Assert.Equal("Print", Stampa(Sub() x.Stampa(False)))
            ' The print dialog title is "Print", and the only message reports that no printers are
            ' installed.
            Assert.Equal({"No printers are installed."}, Ui.Messages)
            Assert.Contains("name=""Q_Anagrafica""", Xml(db, "Clienti"))
        End Using
    End Sub

    <Fact>
    Public Sub PreviewOfTheTemplateLoadsTheWholeDatabaseWithRelationsAndSetsParam()
        Using db As New Forum32
            Clienti(db)
            Layout(db, "Pratiche.repx", "X_Pratica", "Cliente", "Anno")
            ' Template mode with empty query and dataset names. "Cliente=Rossi" gives Cliente its
            ' value. "Anno" has no '=' and leaves Anno at "". "Manca=1" names no parameter in the
            ' layout, and the preview still opens without a message.
            Dim x As LexReport.XReport = Host(db, "", {"", "Pratiche.repx"}, {""}, {""}, {"Cliente=Rossi", "Anno", "Manca=1"})
            Ui.Run(Sub()
                       x.Preview(True)
                       Dim f As Form = Anteprime().Single()
                       ' Rows come from X_Pratica over the whole database. The first practice has
                       ' no Posizione and shows as empty before "12/A".
                       Assert.Equal("|12/A", Righe(f, "Posizione"))
                       Assert.Equal({"Rossi", ""}, {Valore(f, "Cliente"), Valore(f, "Anno")})
                   End Sub)
            Assert.Empty(Ui.Messages)
            Dim szXml As String = Xml(db, "Q_Default")
            ' The template schema must contain both the X_ tables and the named relations between
            ' them, not only the table the layout binds.
            For Each szNome As String In {"X_Anagrafica", "X_Fattura", "X_Azioni", "X_Utenti", "X_Scadenze", "AnaPrat", "PratFatt", "AzioniPra", "UtePra", "ScadPra", "PratControp"}
                Assert.Contains("""" & szNome & """", szXml)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StampaOfTheTemplateUsesQTablesAndOpensThePrintDialog()
        Using db As New Forum32
            Clienti(db)
            ' Printing a template uses Q_ table names, where the template preview uses X_ names.
            Layout(db, "Pratiche.repx", "Q_Pratica", "Cliente")
            ' NomeReport(1) here is "Pratiche" without an extension.
            Dim x As LexReport.XReport = Host(db, "", {"", "Pratiche"}, {""}, {""}, {"Cliente=Rossi", "Manca=1"})
            Assert.Equal("Print", Stampa(Sub() x.Stampa(True)))
            Assert.Equal({"No printers are installed."}, Ui.Messages)
            Assert.Contains("""Q_Scadenze""", Xml(db, "Q_Default"))
            Assert.Contains("""ScadPra""", Xml(db, "Q_Default"))
        End Using
    End Sub

    <Fact>
    Public Sub ReportPredefinitoOpensTheDesignerOnTheWholeDatabase()
        Using db As New Forum32
            Clienti(db)
            Layout(db, "Pratiche.repx", "X_Pratica", "Cliente")
            Dim x As LexReport.XReport = Host(db, "", {"", "Pratiche"}, {""}, {""})
            Dim szTabelle As String = ""
            Ui.Run(Sub()
                       x.Report_Predefinito()
                       szTabelle = Progetta(Designer().Single(), "Anno")
                   End Sub)
            Assert.Empty(Ui.Messages)
            ' Report_Predefinito offers the six X_ tables in this order, whatever the layout's
            ' data member is.
            Assert.Equal("X_Anagrafica,X_Pratica,X_Fattura,X_Azioni,X_Utenti,X_Scadenze", szTabelle)
            Assert.Equal("Cliente,Anno", Parametri(db, "Pratiche.repx"))
        End Using
    End Sub

    ''' <summary>With its data, or as a template on the schema a default routine wrote.</summary>
    <Theory>
    <InlineData(False, "Q_Anagrafica,Q_Pratica")>
    <InlineData(True, "X_Pratica")>
    Public Sub EditReportOpensTheDesignerOnTheLayoutAndSavesIt(ByVal bModello As Boolean, ByVal szTabelle As String)
        Using db As New Forum32
            Dim x As LexReport.XReport = Cliente(db)
            Dim ds As New DataSet
            ds.Tables.Add("X_Pratica")
            ' A schema with a single X_Pratica table stands in as the default schema. In template
            ' mode the designer must offer exactly that table, while in data mode it offers the
            ' query tables Q_Anagrafica and Q_Pratica.
            ds.WriteXmlSchema(Path.Combine(db.Folder, "PathExe", "XML", "Q_Default.xml"))
            Dim szVisti As String = ""
            Ui.Run(Sub()
                       x.Edit_Report(bModello)
                       szVisti = Progetta(Designer().Single(), "Anno")
                   End Sub)
            Assert.Empty(Ui.Messages)
            Assert.Equal(szTabelle, szVisti)
            Assert.Equal("Cliente,Anno", Parametri(db, "Clienti.repx"))
        End Using
    End Sub

    ''' <summary>The empty report is saved by the designer as NAME.repx; the wizard's too, when it closes.</summary>
    <Theory>
    <InlineData(False, "Nuovo.repx")>
    <InlineData(True, "Nuovo.repx")>
    Public Sub CreaReportOpensANewReportInTheDesignerAndSavesIt(ByVal bWizard As Boolean, ByVal szFile As String)
        Using db As New Forum32
            Dim x As LexReport.XReport = Host(db, "", {"", "Nuovo"}, {""}, {""})
            ' Layout is not called in this test, so the report folder the designer saves into is
            ' created here.
            Directory.CreateDirectory(Path.Combine(db.Folder, "report"))
            Ui.Run(Sub()
                       Ui.OnShown(Of XRDesignFormEx)(Sub(d)
                                                         ' Runs inside the designer: adds Anno and saves,
                                                         ' then closes the designer so CreaReport can finish.
                                                         ' In both modes the file is Nuovo.repx, built from
                                                         ' NomeReport(1) "Nuovo".
                                                         Progetta(d, "Anno")
                                                         d.Close()
                                                     End Sub)
                       If bWizard Then x.CreaReport_Wizard() Else x.CreaReport_Vuoto()
                   End Sub)
            Assert.Empty(Ui.Messages)
            Assert.Equal("Anno", Parametri(db, szFile))
        End Using
    End Sub

    <Theory>
    <InlineData("")>
    <InlineData("Privacy = True")>
    Public Sub StampeAnteprimaFascicoloPratica(ByVal szPrivacy As String)
        Using db As New Forum32
            Clienti(db)
            Layout(db, "XFASCPRA.repx", "Q_Pratica", "INTESTATARIO", "ALTRI_DATI", "ALTRI_DATI2")
            Layout(db, "XPRIVACY.repx", "Q_Anagrafica")
            ' Param index 4 holds the privacy flag. Filtro(1) selects Verdi, and the asserts
            ' expect it in the privacy preview's rows.
            Dim x As LexReport.XReport = Host(db, "FascicoloPratica", {"", "XFASCPRA.repx", "XPRIVACY.repx"}, {"SELECT * FROM dbo.Pratica WHERE ID_Pra <> 1", "SELECT * FROM dbo.Anagrafica WHERE ID_Ana <> 1"}, {"Q_Pratica", "Q_Anagrafica"}, {"", "SingoloInt = False", "Avv. Rossi", "Milano", szPrivacy}, {"", "[Cognome] = 'Verdi'"})
            ' Index 0 of Param and Filtro reads back the empty string Host wrote there.
            Assert.Equal(New Object() {"", ""}, {x.Param(0), x.Filtro(0)})
            Stampe(x, Sub(f) f.cmdAnteprima.PerformClick(),
                   Sub()
                       Dim v As List(Of Form) = Anteprime()
                       Assert.Equal("12/A", Righe(v(0), "Posizione"))
                       ' INTESTATARIO comes out as the Boolean False given by "SingoloInt =
                       ' False". The two ALTRI_DATI parameters take the plain texts at Param
                       ' indexes 2 and 3.
                       Assert.Equal({False, "Avv. Rossi", "Milano"}, {Valore(v(0), "INTESTATARIO"), Valore(v(0), "ALTRI_DATI"), Valore(v(0), "ALTRI_DATI2")})
                       ' The privacy preview, and its schema file, appear only when "Privacy =
                       ' True" is passed.
                       Assert.Equal(If(szPrivacy = "", 1, 2), v.Count)
                       If v.Count = 2 Then Assert.Equal("Verdi", Righe(v(1), "Cognome"))
                   End Sub)
            Assert.Empty(Ui.Messages)
            Assert.Equal(szPrivacy <> "", File.Exists(Path.Combine(db.Folder, "PathExe", "XML", "XPRIVACY.xml")))
        End Using
    End Sub

    ''' <summary>All four agenda reports: Scadenza and Memo (on query 2) get the day, week or month range.</summary>
    <Theory>
    <InlineData("Giornaliera", "", "")>
    <InlineData("Settimanale", "04/03/2024", "10/03/2024")>
    <InlineData("Mensile", "04/03/2024", "03/04/2024")>
    Public Sub StampeAnteprimaAgenda(ByVal szTipo As String, ByVal szDal As String, ByVal szAl As String)
        Using db As New Forum32
            Clienti(db)
            Layout(db, "XAGENDA1.repx", "", "Data", "Dal", "Al", "Param_Note", "DataAgenda")
            Layout(db, "XAGENDA2.repx", "", "Data", "Dal", "Al", "Param_Note")
            ' Param index 3 picks the agenda type, and indexes 4 to 8 switch the individual agenda
            ' reports on. Filtro(1) keeps Udienza and Filtro(2) keeps practice 2.
            Dim x As LexReport.XReport = Host(db, "Agenda", {"", "XAGENDA1.repx", "XAGENDA2.repx"}, {"", Agenda, Agenda & " WHERE Scadenza = 'Deposito'"}, {"", "Q_Scad", "Q_Memo"},
                                              {"", "", "Param_Note = True", "TipoAgenda = " & szTipo, "Scadenza = True", "Memo = True", "Adempimenti = True", "", "UfficiGiudiziari = True"}, {"", "[Scadenza] = 'Udienza'", "[Codice_Pra] = 2"})
            ' Date parameters are formatted day/month/year so they compare with the InlineData
            ' strings. Other values, including "", pass through unchanged.
            Dim fmt = Function(o As Object) If(TypeOf o Is Date, Format(o, "dd/MM/yyyy"), o)
            Stampe(x, Sub(f) f.cmdAnteprima.PerformClick(),
                   Sub()
                       Dim v As List(Of Form) = Anteprime()
                       Assert.Equal({"Udienza", "Deposito", "Udienza", "Udienza"}, v.Select(Function(f) Righe(f, "Scadenza")))
                       For Each f As Form In v.Take(2)
                           ' For the first two previews, Data is the agenda date set in Host. A
                           ' week runs from that date to six days later, and a month runs to the
                           ' day before the same day of the next month. A daily agenda leaves Dal
                           ' and Al empty.
                           Assert.Equal({#3/4/2024#, szDal, szAl, True}, {Valore(f, "Data"), fmt(Valore(f, "Dal")), fmt(Valore(f, "Al")), Valore(f, "Param_Note")})
                       Next
                       Assert.Equal(#3/4/2024#, Valore(v(2), "DataAgenda"))
                       Assert.Equal({"", True}, {Valore(v(3), "DataAgenda"), Valore(v(3), "Param_Note")})
                   End Sub)
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub StampeAnteprimaFatturaSetsItsFlags()
        Using db As New Forum32
            ' Two invoices are inserted, so the parameter-based filter has a row to drop. Only
            ' invoice 2 should remain.
            db.Sql("INSERT INTO Fatture (ID_Pratica) VALUES (1), (1)")
            Layout(db, "XFATTURA.repx", "Q_Fattura", "DICITURA2008", "INSERISCIDICITURASCONTO", "INTESTATARIO", "MODPAGAMENTO", "IdFatt=2")
            ' The filter as frmDataMember stores it: ?IdFatt stands for the parameter's value.
            Dim x As LexReport.XReport = Host(db, "Fattura", {"", "XFATTURA.repx"}, {"", "SELECT * FROM dbo.Fatture"}, {"", "Q_Fattura"}, {"", "DICITURA2008 = 1", "", "INTESTAZIONE = 1", "MODPAGAMENTO = 1"}, {"", "[ID_Fattura] = ?IdFatt"})
            Stampe(x, Sub(f) f.cmdAnteprima.PerformClick(),
                   Sub()
                       Dim f As Form = Anteprime().Single()
                       Assert.Equal("2", Righe(f, "ID_Fattura"))
                       ' A flag whose Param entry is empty, here index 2, gives False.
                       ' MODPAGAMENTO keeps the integer 1 rather than becoming a Boolean.
                       Assert.Equal({True, False, True, 1}, {"DICITURA2008", "INSERISCIDICITURASCONTO", "INTESTATARIO", "MODPAGAMENTO"}.Select(Function(p) Valore(f, p)))
                   End Sub)
            Assert.Empty(Ui.Messages)
        End Using
    End Sub

    ''' <summary>Each routine's export: the save dialog is answered and the filtered rows are written there.</summary>
    <Theory>
    <InlineData("FascicoloPratica", "Privacy = True", 2)>
    <InlineData("Agenda", "Memo = True", 1)>
    <InlineData("Fattura", "", 1)>
    Public Sub StampeEsportaWritesTheChosenFile(ByVal szAmbiente As String, ByVal szFlag As String, ByVal nFile As Integer)
        Using db As New Forum32
            Clienti(db)
            For Each szNome As String In {"R1.repx", "R2.repx"}
                Layout(db, szNome, "", "INTESTATARIO", "ALTRI_DATI", "ALTRI_DATI2", "Data", "Dal", "Al", "Param_Note", "DICITURA2008", "INSERISCIDICITURASCONTO", "MODPAGAMENTO")
            Next
            ' Both reports use the same query, filtered to the Deposito deadline. The Ambiente and
            ' its flag decide how many save dialogs the export shows: two for the fascicolo with
            ' privacy, one otherwise.
            Dim x As LexReport.XReport = Host(db, szAmbiente, {"", "R1.repx", "R2.repx"}, {Agenda, Agenda}, {"Q_Scad", "Q_Scad"}, {"", "", "", "", szFlag, szFlag, "", "", ""}, {"", "[Scadenza] = 'Deposito'", "[Scadenza] = 'Deposito'"})
            Dim szFile As String = Path.Combine(db.Folder, "export")
            Stampe(x, Sub(f)
                          For i As Integer = 1 To nFile
                              ' n copies i because a VB lambda captures the loop variable itself.
                              ' Without the copy, every handler would see the value i has after
                              ' the loop ends and write the same file name.
                              Dim n As Integer = i
                              ' One save-dialog answer is registered per expected export, each
                              ' with its own numbered file name and the seventh file type.
                              Ui.OnShown(Of Form)(Sub(d) Salva(d, szFile & n & ".csv", 7))
                          Next
                          f.cmdExport.PerformClick()
                          f.cmdEsci.PerformClick()
                      End Sub)
            Assert.Empty(Ui.Messages)
            ' The first line of the file lists every column of Scadenze, so the export writes the
            ' query's full row set.
            Assert.Equal("Codice_Sca,Codice_Pra,idresponsabile,Scadenza,IsUdienza,Data_Start,Data_End,Data_Rinvio", File.ReadLines(szFile & "1.csv").First())
            Assert.Equal(nFile, Directory.GetFiles(db.Folder, "export*.csv").Length)
            ' The last file's final row is the Deposito deadline, Codice_Sca 2 of practice 2.
            ' Empty cells stand for null columns.
            Assert.Equal("2,2,,Deposito,False,,,", File.ReadAllLines(szFile & nFile & ".csv").Last())
        End Using
    End Sub

    <Fact>
    Public Sub StampeEsportaCancelledWritesNoFile()
        Using db As New Forum32
            Layout(db, "XFATTURA.repx", "Q_Fattura", "DICITURA2008", "INSERISCIDICITURASCONTO", "INTESTATARIO", "MODPAGAMENTO")
            Dim x As LexReport.XReport = Host(db, "Fattura", {"", "XFATTURA.repx"}, {"", "SELECT * FROM dbo.Fatture"}, {"", "Q_Fattura"}, {"", "", "", "", ""}, {"", ""})
            Stampe(x, Sub(f)
                          ' Passing Nothing makes Salva press Cancel.
                          Ui.OnShown(Of Form)(Sub(d) Salva(d, Nothing, 1))
                          f.cmdExport.PerformClick()
                          f.cmdEsci.PerformClick()
                      End Sub)
            Dim bScritto As Boolean = File.Exists("XFATTURA.repx")
            File.Delete("XFATTURA.repx")
            Assert.Empty(Ui.Messages)
            Assert.False(bScritto)
        End Using
    End Sub

    ''' <summary>Modifica opens the fixed layouts of the Ambiente, each on a schema of fresh query results.</summary>
    <Theory>
    <InlineData("FascicoloPratica", "", "", "XFASCPRA", "XFASCPRA")>
    <InlineData("FascicoloPratica", "", "4=Privacy = True", "XFASCPRA,XPRIVACY", "XFASCPRA,XPRIVACY")>
    <InlineData("Agenda", "Ordinamento = True", "4=Scadenza = True|5=Memo = True", "XAGENDAG1NOTE_TUTTI,XAGENDAG2NOTE_TUTTI", "XAGENDAG1NOTE_TUTTI,XAGENDAG2NOTE_TUTTI")>
    <InlineData("Agenda", "Ordinamento = False", "4=Scadenza = True|6=Adempimenti = True|7=Delega = True|8=UfficiGiudiziari = True", "XAGENDA4NOTE", "XAGENDAG1NOTE,XAGENDA3NOTEA,XAGENDA4NOTE")>
    <InlineData("Agenda", "Ordinamento = True", "5=Memo = True|6=Adempimenti = True", "XAGENDA3NOTEB", "XAGENDAG2NOTE_TUTTI,XAGENDA3NOTEB")>
    <InlineData("Fattura", "", "", "XFATTURA2", "XFATTURA2")>
    Public Sub StampeModificaOpensTheDesigners(ByVal szAmbiente As String, ByVal szOrdine As String, ByVal szFlag As String, ByVal szAperti As String, ByVal szSchemi As String)
        Using db As New Forum32
            Clienti(db)
            Dim params As String() = {"", szOrdine, "", "", "", "", "", "", ""}
            ' Each flag is written as "index=text" and overwrites that slot of params. For
            ' example, "4=Scadenza = True" sets params(4) to "Scadenza = True".
            For Each szF As String In szFlag.Split({"|"c}, StringSplitOptions.RemoveEmptyEntries)
                ' Substring(2) drops one digit and the '=', so flag indexes here must be single
                ' digits.
                params(CInt(szF.Split("="c)(0))) = szF.Substring(2)
            Next
            For Each szNome As String In szSchemi.Split(","c)
                Layout(db, szNome & ".repx", "")
            Next
            Dim x As LexReport.XReport = Host(db, szAmbiente, {"", "R1.repx"}, {Agenda, Agenda, Agenda}, {"Q_Scad", "Q_Scad", "Q_Scad"}, params)
            Dim szVisti As String = ""
            Stampe(x, Sub(f) f.cmdEdita.PerformClick(),
                   Sub() szVisti = String.Join(",", Designer().Select(Function(d) Path.GetFileNameWithoutExtension(d.FileName))))
            Assert.Empty(Ui.Messages)
            Assert.Equal(szAperti, szVisti)
            For Each szNome As String In szSchemi.Split(","c)
                ' Every layout listed in szSchemi got a schema built from the Q_Scad query,
                ' whether or not its designer stays open.
                Assert.Contains("""Q_Scad""", Xml(db, szNome))
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StampeEsciClosesWithoutAReport()
        Using db As New Forum32
            Dim x As LexReport.XReport = Host(db, "Fattura", {"", "XFATTURA.repx"}, {"", "SELECT * FROM dbo.Fatture"}, {"", "Q_Fattura"})
            ' Leaving with Esci closes frmStampe and leaves no forms open.
            Stampe(x, Sub(f) f.cmdEsci.PerformClick(), Sub() Assert.Empty(Application.OpenForms))
            Assert.Empty(Ui.Messages)
            ' No schema is written when no report is chosen.
            Assert.Empty(Directory.GetFiles(Path.Combine(db.Folder, "PathExe", "XML")))
        End Using
    End Sub

    <Fact>
    Public Sub StampeShowsAnErrorAndCloses()
        Using db As New Forum32
            Dim x As LexReport.XReport = Host(db, "Fattura", {"", "XFATTURA.repx"}, {"", "SELECT * FROM dbo.Fatture"}, {"", "Q_Fattura"})
            ' XFATTURA.repx was never created, so export fails. The failure is a single message,
            ' and frmStampe closes without Esci being pressed.
            Stampe(x, Sub(f) f.cmdExport.PerformClick())
            Assert.StartsWith("Could not find", Ui.Messages.Single())
        End Using
    End Sub

    ''' <summary>A missing layout is a message; a template without parameters ignores Param.</summary>
    <Fact>
    Public Sub PreviewShowsAMissingLayoutAsAMessage()
        Using db As New Forum32
            Dim x As LexReport.XReport = Cliente(db)
            Layout(db, "Vuoto.repx", "X_Utenti")
            Dim n As Integer
            Ui.Run(Sub()
                       ' With a missing layout, Preview shows the error as a message and opens no
                       ' preview. n records the preview count before the second call.
                       x.NomeReport(1) = "Manca"
                       x.Preview(False)
                       n = Anteprime().Count
                       ' The name is given without an extension and resolves to Vuoto.repx. In
                       ' template mode its X_Utenti table is filled from the database, whose
                       ' single user row is SUPERVISORE.
                       x.NomeReport(1) = "Vuoto"
                       x.Preview(True)
                       Assert.Equal("SUPERVISORE", Righe(Anteprime().Single(), "NomeUtente"))
                   End Sub)
            Assert.Equal(0, n)
            Assert.StartsWith("Could not find file", Ui.Messages.Single())
        End Using
    End Sub

    Private Shared Function Opzioni(db As Forum32) As String
        ' Each saved option row is written as "NomeDataMember,NomeVista,Filtro", and rows are
        ' joined by ";". Only report 7 is read, which is the report DataMember opens.
        Return String.Join(";", db.Rows("SELECT NomeDataMember, NomeVista, Filtro FROM OpzioniXReport WHERE R_ID_Report = 7").Cast(Of DataRow).Select(Function(r) String.Join(",", r.ItemArray)))
    End Function

    ''' <summary>OpzioniDataMember for report 7, with act run on its form.</summary>
    Private Shared Sub DataMember(x As LexReport.XReport, act As Action(Of LexReport.frmDataMember))
        ' act is handed over before OpzioniDataMember(7) is called and runs on frmDataMember.
        Ui.OnShown(Of LexReport.frmDataMember)(act)
        x.OpzioniDataMember(7)
    End Sub

    ''' <summary>A grid row chosen with the mouse.</summary>
    Private Shared Sub Scegli(g As DataGridView, i As Integer)
        ' Column 1 is used only to place the current cell on row i.
        g.CurrentCell = g.Rows(i).Cells(1)
        ' OnClick is protected, so it is invoked through reflection. This lets the grid's click
        ' handling run as it would for a real mouse click.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(g, {EventArgs.Empty})
    End Sub

    ''' <summary>A field of the view chosen for the filter, with the item of the filter list.</summary>
    Private Shared Sub Filtra(f As LexReport.frmDataMember, szCampo As String, iFiltro As Integer)
        ' The field combo gets focus before its selection changes, as it would under user input.
        f.cmbCampi.Focus()
        f.cmbCampi.SelectedItem = szCampo
        f.cmbFiltro.SelectedIndex = iFiltro
        ' Each Add appends one condition to the filter. Two adds are joined with AND, as the saved
        ' filter in the options test shows.
        f.cmdAdd.PerformClick()
    End Sub

    <Fact>
    Public Sub OpzioniDataMemberSavesUpdatesAndDeletesTheReportsOptions()
        Using db As New Forum32
            db.Sql("CREATE VIEW X_Clienti AS SELECT ID_Ana, Cognome FROM dbo.Anagrafica")
            db.Sql("CREATE VIEW Clienti AS SELECT Cognome FROM dbo.Anagrafica")
            ' This option belongs to report 8, so the form for report 7 opens with an empty grid,
            ' which the asserts record as "#0".
            db.Sql("INSERT INTO OpzioniXReport (NomeDataMember, NomeVista, R_ID_Report, Filtro) VALUES ('Altro', 'X_Clienti', 8, '')")
            Dim x As LexReport.XReport = Host(db, "", {""}, {""}, {""})
            Dim visti As New List(Of String)
            Ui.Run(Sub() DataMember(x, Sub(f)
                                           ' The view combo lists X_Clienti but not the Clienti
                                           ' view created alongside it.
                                           visti.Add(String.Join(",", f.cmbVista.Items.Cast(Of String)) & "#" & DirectCast(f.DataGridView1.DataSource, DataView).Count)
                                           f.cmdNuovo.PerformClick()
                                           f.txtDataMember.Text = "Clienti"
                                           f.cmbVista.SelectedIndex = 0
                                           ' Filter item 1 on ID_Ana gives "ID_Ana = ?IdPra" and
                                           ' item 5 on Cognome gives "Cognome = ?IdUte". The field
                                           ' list is sorted as "Cognome,ID_Ana", which differs
                                           ' from the view's column order.
                                           Filtra(f, "ID_Ana", 1)
                                           visti.Add(String.Join(",", f.cmbCampi.Items.Cast(Of String)))
                                           Filtra(f, "Cognome", 5)
                                           f.cmdOK.PerformClick()
                                           visti.Add(Opzioni(db))
                                           Scegli(f.DataGridView1, 0)
                                           f.cmdModifica.PerformClick()
                                           ' Modifying the row changes only its name; its view and
                                           ' filter are kept.
                                           f.txtDataMember.Text = "Anagrafiche"
                                           f.cmdOK.PerformClick()
                                           visti.Add(Opzioni(db))
                                           Scegli(f.DataGridView1, 0)
                                           f.cmdCancella.PerformClick()
                                           ' After deletion, report 7 has no options and the grid
                                           ' shows no rows.
                                           visti.Add(Opzioni(db) & "#" & DirectCast(f.DataGridView1.DataSource, DataView).Count)
                                           f.cmdProsegui.PerformClick()
                                       End Sub))
            Assert.Empty(Ui.Messages)
            Assert.Equal({"X_Clienti#0", "Cognome,ID_Ana", "Clienti,X_Clienti,ID_Ana = ?IdPra AND Cognome = ?IdUte", "Anagrafiche,X_Clienti,ID_Ana = ?IdPra AND Cognome = ?IdUte", "#0"}, visti)
            ' The schema of the chosen view is written as X_Clienti.xml and includes its columns.
            Assert.Contains("""Cognome""", Xml(db, "X_Clienti"))
        End Using
    End Sub

    ''' <summary>Prosegui and Esci close the form and tell the host; with options unsaved the user is asked first.</summary>
    <Fact>
    Public Sub OpzioniDataMemberProseguiAndEsciReachProseguiDatamember()
        Using db As New Forum32
            Dim x As LexReport.XReport = Host(db, "", {""}, {""}, {""})
            Dim esiti As New List(Of Boolean)
            Ui.Run(Sub()
                       ' Prosegui sets Prosegui_Datamember to True.
                       DataMember(x, Sub(f) f.cmdProsegui.PerformClick())
                       esiti.Add(x.Prosegui_Datamember)
                       DataMember(x, Sub(f)
                                         ' A new, unsaved option followed by Esci raises the
                                         ' confirmation message, and Prosegui_Datamember is then
                                         ' False.
                                         f.cmdNuovo.PerformClick()
                                         f.cmdEsci.PerformClick()
                                     End Sub)
                       esiti.Add(x.Prosegui_Datamember)
                   End Sub)
            Assert.Equal({True, False}, esiti)
            Assert.Equal({"Non sono state salvate le opzioni del report, si desidera uscire ugualmente?"}, Ui.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub OpzioniDataMemberRefusesAMissingNameOrViewAndANameUsedInTheReport()
        Using db As New Forum32
            db.Sql("CREATE VIEW X_Clienti AS SELECT ID_Ana, Cognome FROM dbo.Anagrafica")
            ' Clienti is already taken for report 7. Pratiche exists only for report 8, so it may
            ' still be used for report 7.
            db.Sql("INSERT INTO OpzioniXReport (NomeDataMember, NomeVista, R_ID_Report, Filtro) VALUES ('Clienti', 'X_Clienti', 7, ''), ('Pratiche', 'X_Clienti', 8, '')")
            Dim x As LexReport.XReport = Host(db, "", {""}, {""}, {""})
            Ui.Run(Sub() DataMember(x, Sub(f)
                                           f.cmdNuovo.PerformClick()
                                           ' Saving with no name and then with no view gives the
                                           ' first two messages. Reusing Clienti gives the first
                                           ' duplicate message.
                                           f.cmdOK.PerformClick()
                                           f.txtDataMember.Text = "Clienti"
                                           f.cmdOK.PerformClick()
                                           f.cmbVista.SelectedIndex = 0
                                           f.cmdOK.PerformClick()
                                           f.txtDataMember.Text = "Pratiche"
                                           f.cmdOK.PerformClick()
                                           ' The row saved is renamed to a name taken, then saved under its own name.
                                           Scegli(f.DataGridView1, 1)
                                           f.cmdModifica.PerformClick()
                                           f.txtDataMember.Text = "Clienti"
                                           f.cmdOK.PerformClick()
                                           f.txtDataMember.Text = "Pratiche"
                                           Filtra(f, "ID_Ana", 0)
                                           f.cmdOK.PerformClick()
                                           f.cmdProsegui.PerformClick()
                                       End Sub))
            Dim szDoppio As String = "Nome datamember già presente. Non è possibile assegnare lo stesso nome per più volte."
            Assert.Equal({"Inserire il nome del data member prima di salvare", "Selezionare la vista su SQL Server prima di salvare", szDoppio, szDoppio}, Ui.Messages)
            Assert.Equal("Clienti,X_Clienti,;Pratiche,X_Clienti,ID_Ana = ?IdAna", Opzioni(db))
        End Using
    End Sub

End Class
