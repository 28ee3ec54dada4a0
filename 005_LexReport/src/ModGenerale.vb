' Loads SQL Server data into a DataSet and hands it to DevExpress XtraReports layouts stored as
' .repx files, for preview, printing, design and creation, and also opens a map dialog fed through
' public address fields. Avvio must run first: it fills the path fields and opens the shared
' connection conn2, which the query-driven routines reuse through Cmd2 and Dt2. Report names,
' queries, table names and parameters come from the Shared arrays of XReport, and every routine
' takes the report name from index 1. The query-driven routines write the DataSet's schema to an
' XML file so the layout can describe the fields, then bind the live DataSet as the report's data
' source.
Imports System.Xml
Imports System.IO
Imports System.Data.SqlClient

Module ModGenerale
    ''' <summary>
    ''' szPathReport is joined straight onto file names, so it has to end with its separator;
    ''' szPathXml is the folder that receives the generated schema files.
    ''' </summary>
    Public szPathReport, szPathXml As String
    ''' <summary>
    ''' Dt2, conn2 and Cmd2 are shared by every routine: conn2 is opened by Avvio and left open,
    ''' each routine builds a new Cmd2 on it, and a new Dt2 wraps Cmd2 for each query.
    ''' </summary>
    Public Dt2 As SqlDataAdapter
    Public conn2 As SqlConnection
    Public Cmd2 As SqlCommand
    ''' <summary>
    ''' Rebuilt on each run and filled in execution order, so ListSql(i) is always the command text
    ''' for table i.
    ''' </summary>
    Private ListSql As List(Of String)
    ''' <summary>
    ''' The DataSet for the current report; it is module-level, so each run replaces it.
    ''' </summary>
    Private Ds As DataSet
    Private szPathExe As String
    ''' <summary>
    ''' Raw setting fragments that Avvio concatenates into the connection string.
    ''' </summary>
    Private szStringConnection, szSecurity As String
    ''' <summary>
    ''' Set by Mappa before the map dialog opens; XReport.Indirizzo also reads and writes
    ''' szIndirizzo.
    ''' </summary>
    Public szIndirizzo, szCitta, szState, szCapCode, szNumCiv As String

    ''' <summary>
    ''' Reads the start-up values with GetSetting from the Forum32/startup section of the per-user
    ''' VB settings store, each defaulting to an empty string when absent, then opens a new
    ''' connection.
    ''' </summary>
    Public Sub Avvio()

        szPathExe = GetSetting("Forum32", "startup", "PathEXE", "")
        ' Copied from XReport, so PathReport must be set before any entry point that calls Avvio.
        szPathReport = XReport.szPercorsoReport
        ' PathEXE is joined to \XML\ directly: a stored value of C:\App gives C:\App\XML\.
        szPathXml = szPathExe & "\XML\"
        szStringConnection = GetSetting("Forum32", "startup", "Server", "")
        szSecurity = GetSetting("Forum32", "startup", "Security", "")
        ' The pieces are concatenated with nothing between them, so the stored Server and Security
        ' values must each end with a semicolon: "Data Source=srv;" & "Integrated Security=True;"
        ' & " Initial Catalog=Forum32".
        conn2 = New SqlConnection(szStringConnection & szSecurity & " Initial Catalog=Forum32")
        ' Avvio has no handler, so a failed Open goes straight to the caller. Each call replaces
        ' conn2 with a new open connection.
        conn2.Open()


    End Sub
    ''' <summary>
    ''' With bModello False it runs the caller's queries and previews the result; with True it hands
    ''' off to the fixed data model in Report_Default.
    ''' </summary>
    Public Sub Anteprima_Report(ByVal bModello As Boolean)
        Dim i As Integer
        Dim X As New DevExpress.XtraReports.UI.XtraReport
        Dim pReport As String

        Try
            Cursor.Current = Cursors.WaitCursor

            If bModello = False Then

                Cmd2 = New SqlCommand
                Cmd2.Connection = conn2
                'in base alla macro ricevuta carico la query, dal database
                ListSql = New List(Of String)
                Ds = New DataSet

                ' Query i fills the table named szNomeDataset(i), so both arrays must be filled
                ' for the same indexes. An unset szQuery makes UBound throw, which ends in the
                ' message box. Two entries with the same table name add rows to one table.
                For i = 0 To UBound(XReport.szQuery)
                    ListSql.Add(XReport.szQuery(i))
                    Cmd2.CommandText = ListSql(i)
                    ' Every adapter wraps the same Cmd2, so each Fill has to run before the next
                    ' pass changes CommandText. Fill keeps conn2 open because Avvio already opened
                    ' it.
                    Dt2 = New SqlDataAdapter(Cmd2)
                    Dt2.Fill(Ds, XReport.szNomeDataset(i))
                Next

                ' The layout path adds .repx to the name, and the schema path uses the name
                ' without it: Fatture gives the layout szPathReport & "Fatture.repx" and the
                ' schema szPathXml & "Fatture.xml".
                pReport = XReport.szNomeReport(1)
                ' Only the structure (tables and columns, no rows) is written; the rows reach the
                ' report through DataSource below.
                Ds.WriteXmlSchema(szPathXml & Replace(pReport, ".repx", "") & ".xml")

                X = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & pReport & ".repx", True)
                X.XmlDataPath = szPathXml & Replace(pReport, ".repx", "") & ".xml"
                ' The preview asks for the report's parameter values before rendering.
                X.RequestParameters = True
                X.DataSource = Ds
                X.ShowPreview()

                ' Ds is module-level, so this clears it for every routine until the next run
                ' builds a new one.
                Ds = Nothing
                X = Nothing
            Else
                ' bCrea False selects the preview branch of Report_Default, which also applies
                ' XReport's parameters.
                Report_Default(bCrea:=False)

            End If


            Cursor.Current = Cursors.Default
        Catch Ex As Exception

            MsgBox(Ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Opens a layout in the non-modal designer. bmodello False binds the caller's query results;
    ''' True gives the layout only the default schema and no rows.
    ''' </summary>
    Public Sub Modifica_Report(ByVal bmodello As Boolean)

        Dim X As New DevExpress.XtraReports.UI.XtraReport
        Dim fX As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx
        Dim pReport As String
        Dim i As Integer
        Try
            Cursor.Current = Cursors.WaitCursor

            If bmodello = False Then

                Cmd2 = New SqlCommand
                Cmd2.Connection = conn2
                'in base alla macro ricevuta carico la query, dal database
                ListSql = New List(Of String)
                Ds = New DataSet

                ' VB compares a String with Nothing as if it were an empty string, so an unset or
                ' empty first query skips all queries and leaves Ds empty, though its schema file
                ' is still written. If szQuery was never set at all, indexing it throws and ends
                ' in the message box.
                If XReport.szQuery(0) <> Nothing Then
                    For i = 0 To UBound(XReport.szQuery)
                        ListSql.Add(XReport.szQuery(i))
                        Cmd2.CommandText = ListSql(i)
                        Dt2 = New SqlDataAdapter(Cmd2)
                        Dt2.Fill(Ds, XReport.szNomeDataset(i))
                    Next
                End If
                pReport = XReport.szNomeReport(1)
                Ds.WriteXmlSchema(szPathXml & Replace(pReport, ".repx", "") & ".xml")

                X = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & pReport & ".repx", True)
                X.XmlDataPath = szPathXml & Replace(pReport, ".repx", "") & ".xml"

                X.DataSource = Ds
                fX.OpenReport(X)
                ' Saving in the designer writes back to the file the layout was loaded from.
                fX.FileName = szPathReport & pReport & ".repx"
                ' Show returns at once; clearing fX below drops only the local reference while the
                ' designer stays open.
                fX.Show()

                X = Nothing
                fX = Nothing
            Else
                pReport = XReport.szNomeReport(1)
                X = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & pReport & ".repx", True)
                ' Points at the Q_Default.xml schema that Report_Default and Stampa_Report_Default
                ' write, so one of them must have run for the default fields to be listed.
                X.XmlDataPath = szPathXml & "Q_Default.xml"

                fX.OpenReport(X)
                fX.FileName = szPathReport & pReport & ".repx"
                fX.Show()

                X = Nothing
                fX = Nothing
            End If

            Cursor.Current = Cursors.Default
        Catch Ex As Exception

            MsgBox(Ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the designer modally on a new blank report whose save target is preset to the
    ''' NomeReport(1) path.
    ''' </summary>
    Public Sub Crea_Report_Vuoto()

        Dim X As New DevExpress.XtraReports.UI.XtraReport
        Dim fX As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx

        fX.DesignPanel.ExecCommand(DevExpress.XtraReports.UserDesigner.ReportCommand.NewReport)
        ' Read here because this path runs without Avvio.
        szPathReport = XReport.szPercorsoReport
        ' Any .repx suffix is stripped and added back, so Fatture and Fatture.repx both target
        ' Fatture.repx.
        Dim pReport As String = Replace(XReport.szNomeReport(1), ".repx", "")
        fX.FileName = szPathReport & pReport & ".repx"
        ' Modal: the method returns only after the designer closes.
        fX.ShowDialog()

        X = Nothing
        fX = Nothing

    End Sub
    ''' <summary>
    ''' Runs the designer's report wizard and saves the result to the NomeReport(1) path without
    ''' showing the designer form.
    ''' </summary>
    Public Sub Crea_Report_Wizard()

        Dim X As New DevExpress.XtraReports.UI.XtraReport
        Dim fX As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx

        fX.OpenReport(X)
        fX.DesignPanel.ExecCommand(DevExpress.XtraReports.UserDesigner.ReportCommand.NewReportWizard)
        szPathReport = XReport.szPercorsoReport
        ' ".repx" is added as the loaders add it, and the layout is saved as soon as the wizard
        ' command returns.
        fX.DesignPanel.Report.SaveLayout(szPathReport & Replace(XReport.szNomeReport(1), ".repx", "") & ".repx")
        X = Nothing
        fX = Nothing

    End Sub
    ''' <summary>
    ''' Builds the fixed default model: six whole tables named with an X_ prefix and linked through
    ''' X_Pratica. bCrea True opens the NomeReport(1) layout in the designer on that model; False
    ''' applies XReport's name=value parameters and shows a preview.
    ''' </summary>
    Public Sub Report_Default(ByVal bCrea As Boolean)
        Dim i As Integer
        Dim X As New DevExpress.XtraReports.UI.XtraReport
        Dim fX As New DevExpress.XtraReports.UserDesigner.XRDesignFormEx
        Dim IdTable As DataColumn
        Dim XTable As DataColumn
        Dim IdTable1 As DataColumn
        Dim XTable1 As DataColumn
        Dim IdTable3 As DataColumn
        Dim XTable2 As DataColumn
        Dim IdTable2 As DataColumn
        Dim xRelation As DataRelation
        Dim IdTable4 As DataColumn
        Dim XTable3 As DataColumn

        Dim pParam, pValore, pReport As String

        Dim uReport As New StringWriter()
        Try

            Cursor.Current = Cursors.WaitCursor

            fX.DesignPanel.ExecCommand(DevExpress.XtraReports.UserDesigner.ReportCommand.NewReport)

            Cmd2 = New SqlCommand
            Cmd2.Connection = conn2
            'in base alla macro ricevuta carico la query, dal database
            ListSql = New List(Of String)
            ListSql.Add("SELECT * FROM dbo.Anagrafica")
            ListSql.Add("SELECT * FROM dbo.Pratica")
            ListSql.Add("SELECT * FROM dbo.Fatture")
            ListSql.Add("SELECT * FROM dbo.Azioni")
            ListSql.Add("SELECT * FROM dbo.Utenti")
            ListSql.Add("SELECT * FROM dbo.Scadenze")


            Ds = New DataSet

            ' These table names use the X_ prefix, while Stampa_Report_Default uses Q_, so a
            ' layout bound by table name matches only one of the two routines.
            Cmd2.CommandText = ListSql(0)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "X_Anagrafica")

            Cmd2.CommandText = ListSql(1)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "X_Pratica")

            Cmd2.CommandText = ListSql(2)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "X_Fattura")

            Cmd2.CommandText = ListSql(3)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "X_Azioni")

            Cmd2.CommandText = ListSql(4)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "X_Utenti")

            Cmd2.CommandText = ListSql(5)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "X_Scadenze")

            ' If a column is missing, its lookup yields Nothing and the DataRelation constructor
            ' below throws, which ends in the message box.
            IdTable = Ds.Tables("X_Pratica").Columns("ID_Cliente")
            XTable = Ds.Tables("X_Anagrafica").Columns("ID_Ana")
            IdTable1 = Ds.Tables("X_Pratica").Columns("ID_Pra")
            XTable1 = Ds.Tables("X_Fattura").Columns("ID_Pratica")
            IdTable3 = Ds.Tables("X_Azioni").Columns("IdPra")
            XTable2 = Ds.Tables("X_Utenti").Columns("ID_Utente")
            IdTable2 = Ds.Tables("X_Scadenze").Columns("Codice_Pra")
            IdTable4 = Ds.Tables("X_Pratica").Columns("ID_Contab")
            XTable3 = Ds.Tables("X_Pratica").Columns("ID_Controparte")

            ' Each relation takes the parent column first and the child second, with constraints
            ' off, so duplicate parent keys or orphan child values load without error; the two
            ' columns must still share a data type or the constructor throws. X_Pratica is the
            ' parent in all six: ID_Cliente and ID_Controparte to X_Anagrafica.ID_Ana, ID_Pra to
            ' X_Fattura, X_Azioni and X_Scadenze, and ID_Contab to X_Utenti.
            xRelation = New DataRelation("AnaPrat", IdTable, XTable, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("PratFatt", IdTable1, XTable1, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("AzioniPra", IdTable1, IdTable3, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("UtePra", IdTable4, XTable2, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("ScadPra", IdTable1, IdTable2, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("PratControp", XTable3, XTable, False)
            Ds.Relations.Add(xRelation)

            ' The schema written here holds the six relations as well as the tables.
            Ds.WriteXmlSchema(szPathXml & "\Q_Default.xml")
            X.XmlDataPath = szPathXml & "Q_Default.xml"

            pReport = XReport.szNomeReport(1)
            ' Stripping .repx lets the name be given with or without it.
            pReport = Replace(pReport, ".repx", "")

            X = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & pReport & ".repx", True)
            X.DataSource = Ds

            If bCrea = True Then

                ' Saving in the designer overwrites the layout that was just loaded.
                fX.FileName = szPathReport & pReport & ".repx"
                fX.OpenReport(X)
                fX.Show()
                fX.Focus()
                X.BringToFront()
            Else
                ' Each entry is split at its first '=': Codice=15 gives name Codice and value 15,
                ' a=b=c gives name a and value b=c, and an entry without '=' is skipped. Values
                ' are assigned as strings. An unset szParam makes UBound throw, which ends in the
                ' message box.
                For i = 0 To UBound(XReport.szParam)
                    If InStr(XReport.szParam(i), "=") > 0 Then
                        pParam = Microsoft.VisualBasic.Left(XReport.szParam(i), InStr(XReport.szParam(i), "=") - 1)
                        pValore = Microsoft.VisualBasic.Mid(XReport.szParam(i), InStr(XReport.szParam(i), "=") + 1)
                        ' An entry naming a parameter the report lacks is ignored.
                        If X.Parameters.Item(pParam) IsNot Nothing Then
                            X.Parameters.Item(pParam).Value = pValore
                        End If
                    End If
                Next
                ' The preview still prompts, so the user can change the values set above.
                X.RequestParameters = True
                X.ShowPreview()
                X.BringToFront()
            End If

            X = Nothing
            Cursor.Current = Cursors.Default
        Catch Ex As Exception

            MsgBox(Ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same data path as Anteprima_Report but opens the print dialog and never prompts
    ''' for parameters; bModello True hands off to Stampa_Report_Default.
    ''' </summary>
    Public Sub Avvia_Stampa_Report(ByVal bModello As Boolean)
        Dim i As Integer
        Dim X As New DevExpress.XtraReports.UI.XtraReport
        Dim pReport As String

        Try
            Cursor.Current = Cursors.WaitCursor

            If bModello = False Then

                Cmd2 = New SqlCommand
                Cmd2.Connection = conn2
                'in base alla macro ricevuta carico la query, dal database
                ListSql = New List(Of String)
                Ds = New DataSet

                For i = 0 To UBound(XReport.szQuery)
                    ListSql.Add(XReport.szQuery(i))
                    Cmd2.CommandText = ListSql(i)
                    Dt2 = New SqlDataAdapter(Cmd2)
                    Dt2.Fill(Ds, XReport.szNomeDataset(i))
                Next

                pReport = XReport.szNomeReport(1)
                Ds.WriteXmlSchema(szPathXml & Replace(pReport, ".repx", "") & ".xml")

                X = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & pReport & ".repx", True)
                X.XmlDataPath = szPathXml & Replace(pReport, ".repx", "") & ".xml"
                ' No prompt is shown, and this branch applies no XReport parameters, so parameters
                ' keep the values saved in the layout.
                X.RequestParameters = False
                X.DataSource = Ds
                X.PrintDialog()

                Ds = Nothing
                X = Nothing
            Else
                Stampa_Report_Default(bCrea:=False)

            End If


            Cursor.Current = Cursors.Default
        Catch Ex As Exception

            MsgBox(Ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Print counterpart of Report_Default: the same six tables and relations under a Q_ prefix,
    ''' XReport's parameters applied without a prompt, and the print dialog in place of a preview.
    ''' </summary>
    Public Sub Stampa_Report_Default(ByVal bCrea As Boolean)
        Dim i As Integer
        Dim X As New DevExpress.XtraReports.UI.XtraReport
        Dim IdTable As DataColumn
        Dim XTable As DataColumn
        Dim IdTable1 As DataColumn
        Dim XTable1 As DataColumn
        Dim IdTable3 As DataColumn
        Dim XTable2 As DataColumn
        Dim IdTable2 As DataColumn
        Dim xRelation As DataRelation
        Dim IdTable4 As DataColumn
        Dim XTable3 As DataColumn

        Dim pParam, pValore, pReport As String

        Dim uReport As New StringWriter()

        Try

            Cursor.Current = Cursors.WaitCursor

            Cmd2 = New SqlCommand
            Cmd2.Connection = conn2
            'in base alla macro ricevuta carico la query, dal database
            ListSql = New List(Of String)
            ListSql.Add("SELECT * FROM dbo.Anagrafica")
            ListSql.Add("SELECT * FROM dbo.Pratica")
            ListSql.Add("SELECT * FROM dbo.Fatture")
            ListSql.Add("SELECT * FROM dbo.Azioni")
            ListSql.Add("SELECT * FROM dbo.Utenti")
            ListSql.Add("SELECT * FROM dbo.Scadenze")


            Ds = New DataSet

            Cmd2.CommandText = ListSql(0)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "Q_Anagrafica")

            Cmd2.CommandText = ListSql(1)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "Q_Pratica")

            Cmd2.CommandText = ListSql(2)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "Q_Fattura")

            Cmd2.CommandText = ListSql(3)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "Q_Azioni")

            Cmd2.CommandText = ListSql(4)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "Q_Utenti")

            Cmd2.CommandText = ListSql(5)
            Dt2 = New SqlDataAdapter(Cmd2)
            Dt2.Fill(Ds, "Q_Scadenze")

            IdTable = Ds.Tables("Q_Pratica").Columns("ID_Cliente")
            XTable = Ds.Tables("Q_Anagrafica").Columns("ID_Ana")
            IdTable1 = Ds.Tables("Q_Pratica").Columns("ID_Pra")
            XTable1 = Ds.Tables("Q_Fattura").Columns("ID_Pratica")
            IdTable3 = Ds.Tables("Q_Azioni").Columns("IdPra")
            XTable2 = Ds.Tables("Q_Utenti").Columns("ID_Utente")
            IdTable2 = Ds.Tables("Q_Scadenze").Columns("Codice_Pra")
            IdTable4 = Ds.Tables("Q_Pratica").Columns("ID_Contab")
            XTable3 = Ds.Tables("Q_Pratica").Columns("ID_Controparte")

            xRelation = New DataRelation("AnaPrat", IdTable, XTable, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("PratFatt", IdTable1, XTable1, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("AzioniPra", IdTable1, IdTable3, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("UtePra", IdTable4, XTable2, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("ScadPra", IdTable1, IdTable2, False)
            Ds.Relations.Add(xRelation)
            xRelation = New DataRelation("PratControp", XTable3, XTable, False)
            Ds.Relations.Add(xRelation)

            Ds.WriteXmlSchema(szPathXml & "\Q_Default.xml")
            X.XmlDataPath = szPathXml & "Q_Default.xml"

            pReport = XReport.szNomeReport(1)
            ' The name is used unchanged, so NomeReport(1) must be given without .repx here:
            ' Fatture loads Fatture.repx.
            X = DevExpress.XtraReports.UI.XtraReport.FromFile(szPathReport & pReport & ".repx", True)
            X.DataSource = Ds
            ' Uses the same name=value split as Report_Default; entries without '=' or naming a
            ' parameter the report lacks are skipped.
            For i = 0 To UBound(XReport.szParam)
                If InStr(XReport.szParam(i), "=") > 0 Then
                    pParam = Microsoft.VisualBasic.Left(XReport.szParam(i), InStr(XReport.szParam(i), "=") - 1)
                    pValore = Microsoft.VisualBasic.Mid(XReport.szParam(i), InStr(XReport.szParam(i), "=") + 1)
                    If X.Parameters.Item(pParam) IsNot Nothing Then X.Parameters.Item(pParam).Value = pValore
                End If
            Next
            ' Prints with the values set above and no prompt.
            X.RequestParameters = False
            X.PrintDialog()
            X = Nothing
            Cursor.Current = Cursors.Default
        Catch Ex As Exception

            MsgBox(Ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The form is created without arguments, so the address reaches it only through the module's
    ''' public fields, which are filled before the modal dialog opens.
    ''' </summary>
    Public Sub Mappa(ByVal szInd As String, ByVal szCity As String, ByVal szStato As String, ByVal szCap As String, ByVal szCivico As String)

        Dim Fmp As New frmGoogle
        Try
            szIndirizzo = szInd
            szCitta = szCity
            szState = szStato
            szCapCode = szCap
            szNumCiv = szCivico
            Fmp.ShowDialog()

        Catch Ex As Exception
            MsgBox(Ex.Message)
        End Try
    End Sub

End Module
