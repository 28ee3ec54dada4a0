' Drives a form that regroups the stored documents of one pratica, or of all of them after a
' supervisor check, into one folder per pratica under the Documenti Pratiche directory. On load it
' reads paths from the registry, fills three linked lookup combos from a single pratica query, and
' may preselect a pratica ID saved in the registry. A realignment run builds each folder name from
' the ConfigGenerale pattern and renames an older PID-tagged folder or creates a new one. It then
' moves each document file into that folder, rewrites its Posizione in Documenti, and empties the
' pratica's older unflagged folders. All database work shares one SqlConnection that each method
' opens when closed and closes when done, and the current pratica passes between methods through
' the lIdPra field.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Linq
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils
Imports System.IO

Public Class frmMain

    ''' <summary>
    ''' ID_Pra of the pratica being worked on. The combo handlers, SelezionaPratica and
    ''' RiallineamentoALL_FOLDER set it, and CaricaDatiDocumenti reads it for the FOLDER and PRADOC
    ''' queries, so it must name the right pratica before any document pass runs.
    ''' </summary>
    Friend lIdPra As Long
    Friend lIdAnaCliente As Long
    Friend lIdAnaControparte As Long
    ''' <summary>
    ''' Receives the FOLDER query result each time a pratica is chosen.
    ''' </summary>
    Dim dsFolder As DataSet
    ''' <summary>
    ''' Every pratica row loaded by CaricaCombo, keyed on ID_Pra. RiallineamentoALL_FOLDER walks it
    ''' and Riallineamento_SINGOLA_CARTELLA looks rows up in it.
    ''' </summary>
    Dim dtAllPrat As DataTable

    ''' <summary>
    ''' One connection shared by every database method here. Each method opens it only when closed
    ''' and closes it when finished, so a called method can close it under its caller. For that
    ''' reason callers recheck State before each command instead of assuming the connection stays
    ''' open.
    ''' </summary>
    Dim dbConn As SqlConnection = New SqlConnection

    ''' <summary>
    ''' Runs the pratica query once and binds that one table to all three lookup combos. Each combo
    ''' shows a different column, but all are keyed on ID_Pra, so setting one combo's EditValue to
    ''' an ID selects the same pratica in the others. The table is then kept as dtAllPrat for the
    ''' realignment routines.
    ''' </summary>
    Private Sub CaricaCombo()
        Try
            Me.Refresh()
            Me.UseWaitCursor = True
            Me.Refresh()


            myMelmelorAccess.SqlCommand = "SELECT ID_Pra,Posizione,Oggetto,Anagrafica.ID_Ana,ID_Cliente,ID_Controparte, " & _
                                         " LTrim([Anagrafica].[Cognome])+' '+ CONVERT(NVARCHAR,dbo.IIfNul([Anagrafica].[Nome],'', LTrim([Anagrafica].[Nome]))) AS Cliente,  " & _
                                         " dbo.IIf([Id_ControParte],1,LTrim([ControCognome])+ ' ' + CONVERT(NVARCHAR,dbo.IIfNul([ControNome],'',LTrim([Contronome]))),[Anagrafica_1].[Cognome]+ ' ' + CONVERT(NVARCHAR,dbo.IIfNul([Anagrafica_1].[Nome],'',[Anagrafica_1].[Nome]))) AS Controparte, " & _
                                         " LTrim([Anagrafica].[Cognome]) AS ClienteToDoc,  " & _
                                         " dbo.IIf([Id_ControParte],1,LTrim([ControCognome]),[Anagrafica_1].[Cognome]) AS ControparteToDoc " & _
                                         " FROM Anagrafica AS Anagrafica_1 RIGHT JOIN (Anagrafica INNER JOIN Pratica ON Anagrafica.ID_Ana = Pratica.ID_Cliente) ON Anagrafica_1.ID_Ana = Pratica.ID_Controparte" & _
                                         " WHERE(((Pratica.ID_Pra) <> 1)) ORDER BY Posizione"

            myMelmelorAccess.OleDbCommand = "SELECT ID_Pra,Posizione,Oggetto,Anagrafica.ID_Ana,ID_Cliente,ID_Controparte, " & _
                      " Trim([Anagrafica].[Cognome])+' '+ IIf(isnull([Anagrafica].[Nome])  ,'', Trim([Anagrafica].[Nome])) AS Cliente,  " & _
                      " IIf([Id_ControParte]=1,Trim([ControCognome])+ ' ' + IIf(ISNULL([ControNome]),'',Trim([Contronome])),[Anagrafica_1].[Cognome]+ ' ' + IIf(ISNULL([Anagrafica_1].[Nome]),'',[Anagrafica_1].[Nome])) AS Controparte, " & _
                      " LTrim([Anagrafica].[Cognome]) AS ClienteToDoc,  " & _
                      " IIf([Id_ControParte]=1,LTrim([ControCognome]),[Anagrafica_1].[Cognome]) AS ControparteToDoc " & _
                      " FROM Anagrafica AS Anagrafica_1 RIGHT JOIN (Anagrafica INNER JOIN Pratica ON Anagrafica.ID_Ana = Pratica.ID_Cliente) ON Anagrafica_1.ID_Ana = Pratica.ID_Controparte" & _
                      " WHERE(((Pratica.ID_Pra) <> 1)) ORDER BY Posizione"


            ' Only the first table of the returned collection is used.
            myDataTableCollection = myMelmelorAccess.Execute(Nothing, Nothing)
            myDataTable = myDataTableCollection(0)

            With cmbPosizione

                .EditValue = "1"

                With .Properties
                    .BeginUpdate()
                    .PopupWidth = 300
                    .DisplayMember = "Posizione"
                    .ValueMember = "ID_Pra"
                    .DataSource = myDataTable
                    ' All eight columns are added so GetColumnValue can read any of them from the
                    ' selected row. The four ID columns get width 0 and are hidden just below.
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Pra", 0, "ID_Pra"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Ana", 0, "ID_Ana"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Cliente", 0, "ID_Cliente"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Controparte", 0, "ID_Controparte"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Posizione", 100, "Posizione"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Cliente", 200, "Cliente"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Controparte", 200, "Controparte"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Oggetto", 200, "Oggetto"))
                    .Columns("ID_Pra").Visible = False
                    .Columns("ID_Ana").Visible = False
                    .Columns("ID_Cliente").Visible = False
                    .Columns("ID_Controparte").Visible = False

                    .ShowFooter = False
                    .SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
                    .ShowLines = True
                    .HotTrackItems = True
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    .AllowNullInput = DevExpress.Utils.DefaultBoolean.False
                    .ImmediatePopup = False

                    .EndUpdate()
                End With
            End With

            With cmbCliente
                With .Properties
                    .BeginUpdate()
                    .PopupWidth = 300
                    .DisplayMember = "Cliente"
                    .ValueMember = "ID_Pra"
                    .DataSource = myDataTable
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Pra", 0, "ID_Pra"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Ana", 0, "ID_Ana"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Cliente", 0, "ID_Cliente"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Controparte", 0, "ID_Controparte"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Posizione", 100, "Posizione"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Cliente", 200, "Cliente"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Controparte", 200, "Controparte"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Oggetto", 200, "Oggetto"))
                    .Columns("ID_Pra").Visible = False
                    .Columns("ID_Ana").Visible = False
                    .Columns("ID_Cliente").Visible = False
                    .Columns("ID_Controparte").Visible = False

                    .ShowFooter = False
                    .SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
                    .ShowLines = True
                    .HotTrackItems = True
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    .AllowNullInput = DevExpress.Utils.DefaultBoolean.False
                    .AutoSearchColumnIndex = 6
                    .ImmediatePopup = False

                    .EndUpdate()
                End With
                ' ItemIndex -1 leaves the combo with no row selected until the user or
                ' SelezionaPratica picks one.
                .ItemIndex = -1
            End With

            With cmbControParte
                With .Properties
                    .BeginUpdate()
                    .PopupWidth = 300
                    .DisplayMember = "Controparte"
                    .ValueMember = "ID_Pra"
                    .DataSource = myDataTable
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Pra", 0, "ID_Pra"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Ana", 0, "ID_Ana"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Cliente", 0, "ID_Cliente"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ID_Controparte", 0, "ID_Controparte"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Posizione", 100, "Posizione"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Cliente", 200, "Cliente"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Controparte", 200, "Controparte"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("Oggetto", 200, "Oggetto"))
                    ' Only this combo also carries the ControparteToDoc column.
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ControparteToDoc", 200, "ControparteToDoc"))
                    .Columns("ID_Pra").Visible = False
                    .Columns("ID_Ana").Visible = False
                    .Columns("ID_Cliente").Visible = False
                    .Columns("ID_Controparte").Visible = False

                    .ShowFooter = False
                    .SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
                    .ShowLines = True
                    .HotTrackItems = True
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    .AllowNullInput = DevExpress.Utils.DefaultBoolean.False
                    .AutoSearchColumnIndex = 7
                    .ImmediatePopup = False

                    .EndUpdate()
                End With
                .ItemIndex = -1
            End With

            dtAllPrat = myDataTable
            ' The primary key is what lets Rows.Find in Riallineamento_SINGOLA_CARTELLA look a
            ' pratica up by ID, since DataRowCollection.Find throws on a table without a key.
            dtAllPrat.PrimaryKey = New DataColumn() {dtAllPrat.Columns("ID_Pra")}

            myDataTableCollection = Nothing
            myDataTable.Dispose()

            Me.Refresh()
            Me.UseWaitCursor = False
            Me.Refresh()


        Catch ex As Exception
            ' A failure before the table is stored here leaves dtAllPrat unset, and both
            ' realignment paths read it.
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & _
                           "Routine : CaricaComboPosizione", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Runs when the Controparte popup closes. The chosen ID_Pra becomes lIdPra, the other two
    ''' combos move to the same row, the Oggetto box shows that row's subject, and the insert button
    ''' is enabled. Any exception is swallowed, so the steps after a failing one are skipped without
    ''' any message.
    ''' </summary>
    Private Sub cmbControParte_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbControParte.Closed
        Try

            lIdPra = cmbControParte.EditValue


            dsFolder = New DataSet
            dsFolder = CaricaDatiDocumenti("FOLDER")

            cmbPosizione.EditValue = cmbControParte.EditValue
            cmbCliente.EditValue = cmbControParte.EditValue

            If Not IsNothing(cmbControParte.GetColumnValue("Oggetto")) Then
                ' Comparing a string to Nothing in VB is true for the empty string, so an empty
                ' Oggetto clears the text box.
                If cmbControParte.GetColumnValue("Oggetto").ToString = Nothing Then
                    txtOggetto.Text = Nothing
                Else
                    txtOggetto.Text = cmbControParte.GetColumnValue("Oggetto").ToString
                End If
            End If

            btnInsert.Enabled = True

        Catch ex As Exception

        End Try
    End Sub

    Private myPassword As String
    ''' <summary>
    ''' Holds the password typed at login. cmdRiallineaALL_Click compares it with the supervisor
    ''' password and clears it afterwards on both outcomes.
    ''' </summary>
    Property PASSWORD() As String
        ' Ottiene il valore della variabile privata istanza
        Get
            Return myPassword
        End Get
        '   Imposta il valore della variabile privata istanza
        Set(ByVal Value As String)
            myPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Same sequence as the Controparte handler, starting from the Cliente combo.
    ''' </summary>
    Private Sub cmbCliente_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbCliente.Closed
        Try

            lIdPra = cmbCliente.EditValue

            dsFolder = New DataSet
            dsFolder = CaricaDatiDocumenti("FOLDER")

            cmbPosizione.EditValue = cmbCliente.EditValue
            cmbControParte.EditValue = cmbCliente.EditValue

            If Not IsNothing(cmbCliente.GetColumnValue("Oggetto")) Then
                If cmbCliente.GetColumnValue("Oggetto").ToString = Nothing Then
                    txtOggetto.Text = Nothing
                Else
                    txtOggetto.Text = cmbCliente.GetColumnValue("Oggetto").ToString
                End If
            End If

            btnInsert.Enabled = True

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same sequence, starting from the Posizione combo. The three combos share ValueMember ID_Pra,
    ''' so copying EditValue between them keeps them on one pratica.
    ''' </summary>
    Private Sub cmbPosizione_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbPosizione.Closed
        Try

            lIdPra = cmbPosizione.EditValue

            dsFolder = New DataSet
            dsFolder = CaricaDatiDocumenti("FOLDER")

            cmbCliente.EditValue = cmbPosizione.EditValue
            cmbControParte.EditValue = cmbPosizione.EditValue

            If Not IsNothing(cmbPosizione.GetColumnValue("Oggetto")) Then
                If cmbPosizione.GetColumnValue("Oggetto").ToString = Nothing Then
                    txtOggetto.Text = Nothing
                Else
                    txtOggetto.Text = cmbPosizione.GetColumnValue("Oggetto").ToString
                End If
            End If

            btnInsert.Enabled = True

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Order matters here. The document root must be known before any folder is built, and dbConn
    ''' takes its connection string from myMelmelorAccess only after ApriConnessione. CaricaCombo
    ''' must also fill the combos before SelezionaPratica asks them for display texts.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Both paths come from the Startup key under strRegLegalSystem.
        myPercorsoExe = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "PathExe", PERCORSO_EXE)
        myPercorsoDocumenti = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "PathRicerche", PERCORSO_EXE)

        ' Pratica folders are created under the Documenti Pratiche subfolder of the PathRicerche
        ' value, and that path is the root later read through PERCORSO_DOCUMENTI.
        myPercorsoDocumenti = Path.Combine(myPercorsoDocumenti, "Documenti Pratiche")

        ' Created on first run so that later folder creation has a parent directory.
        If Not System.IO.Directory.Exists(myPercorsoDocumenti) Then
            System.IO.Directory.CreateDirectory(myPercorsoDocumenti)
        End If

        ApriConnessione()

        dbConn.ConnectionString = myMelmelorAccess.ConnectionString

        CaricaCombo()

        cmbPosizione.Focus()

        SelezionaPratica()
    End Sub

    ''' <summary>
    ''' Preselects a pratica whose ID is stored as Id_Pratica under the Shared registry key. A
    ''' missing or empty value, or -1, leaves the insert button disabled. Otherwise lIdPra takes the
    ''' ID and each combo shows that pratica's text.
    ''' </summary>
    Private Sub SelezionaPratica()
        Try

            Dim ArgRegistryStringa As String

            ArgRegistryStringa = My.Computer.Registry.GetValue(strRegLegalSystem & "\Shared", "Id_Pratica", Nothing)

            ' VB's = treats Nothing as the empty string, so this test also rejects an empty
            ' registry value.
            If Not ArgRegistryStringa = Nothing And Not ArgRegistryStringa = "-1" Then
                lIdPra = ArgRegistryStringa

                dsFolder = New DataSet

                dsFolder = CaricaDatiDocumenti("FOLDER")

                ' GetDisplayText maps the ID to the display column of the row with that ID_Pra;
                ' here the combos are positioned through Text, not EditValue.
                cmbCliente.Text = cmbCliente.Properties.GetDisplayText(ArgRegistryStringa)

                cmbPosizione.Text = cmbPosizione.Properties.GetDisplayText(ArgRegistryStringa)

                cmbControParte.Text = cmbControParte.Properties.GetDisplayText(ArgRegistryStringa)

                btnInsert.Enabled = True

            Else

                btnInsert.Enabled = False
            End If


        Catch ex As Exception

            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & _
                            "Routine : SelezionaPratica", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Realigns only the selected pratica, after a confirmation that previews its folder name built
    ''' from the combos. Only a Yes answer starts the work.
    ''' </summary>
    Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
        ' An lIdPra of 0, meaning nothing chosen yet, or 1, the pratica the combo query excludes,
        ' stops here.
        If Not lIdPra > 1 Then
            Exit Sub
        End If

        Dim MyResult As DialogResult

        MyResult = MessageBox.Show("ATTENZIONE! Si vuole procedere al riordino di tutti i documenti presenti in Legal System?" & _
                                   vbCrLf & vbCrLf _
                                    & "Se non esiste verrà creata una cartella di pratica con la seguente denominazione :" _
                                    & vbCrLf & vbCrLf & OttieniNomePerCartellaDiPratica_SINGOLA(lIdPra), "LexDocument", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)


        If MyResult = Windows.Forms.DialogResult.Yes Then
            Riallineamento_SINGOLA_CARTELLA(lIdPra.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Root folder for pratica folders. frmMain_Load writes the backing field directly, and
    ''' CreaCartellaPraticaDoc reads it through this property.
    ''' </summary>
    Private myPercorsoDocumenti As String
    Property PERCORSO_DOCUMENTI() As String
        Get
            Return myPercorsoDocumenti
        End Get
        Set(ByVal Value As String)
            myPercorsoDocumenti = Value
        End Set
    End Property

    ''' <summary>
    ''' Backing field for PERCORSO_EXE, set from the PathExe registry value at load.
    ''' </summary>
    Private myPercorsoExe As String
    Property PERCORSO_EXE() As String
        Get
            Return myPercorsoExe
        End Get
        Set(ByVal Value As String)
            myPercorsoExe = Value
        End Set
    End Property


    ''' <summary>
    ''' Fills a DataSet with Documenti rows and names the table after szTipo, so callers read
    ''' Tables(szTipo). FOLDER returns the folder rows of lIdPra, PRADOC its document rows, and
    ''' ALLDOC the document rows of every pratica above 0, with Posizione left-trimmed. Any other
    ''' szTipo leaves the command text empty, so Fill throws, the error is shown, and Nothing is
    ''' returned.
    ''' </summary>
    Private Function CaricaDatiDocumenti(ByVal szTipo As String) As DataSet

        Try
            Dim dbCmd As SqlCommand = New SqlCommand

            If szTipo = "FOLDER" Then
                dbCmd.CommandText = "SELECT Codice_Pra, Id, Titolo, LTRIM(Posizione) As Posizione, DataCreazione,IsCartella " & _
                                            " FROM Documenti WHERE " & _
                                            " codice_pra=" & lIdPra & " AND isCartella=1"
            ElseIf szTipo = "ALLDOC" Then


                dbCmd.CommandText = "SELECT Codice_Pra, Id, Titolo, LTRIM(Posizione)As Posizione, DataCreazione,IsCartella " & _
                                            " FROM Documenti WHERE " & _
                                            " codice_pra>0 AND isCartella=0"
            ElseIf szTipo = "PRADOC" Then
                dbCmd.CommandText = "SELECT Codice_Pra, Id, Titolo, LTRIM(Posizione)As Posizione, DataCreazione,IsCartella " & _
                                            " FROM Documenti WHERE " & _
                                            " codice_pra=" & lIdPra & " AND isCartella=0"
            End If

            dbCmd.Connection = dbConn
            Dim dbDad As New SqlDataAdapter
            dbDad.SelectCommand = dbCmd

            ' Opened only when closed and closed again after Fill, so the shared connection is
            ' back at rest when this returns.
            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            Dim ds As New DataSet
            dbDad.Fill(ds, szTipo)
            If dbConn.State = ConnectionState.Open Then dbConn.Close()

            Return ds
        Catch ex As Exception
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
            MessageBox.Show(ex.Message & vbCrLf & vbCrLf & _
                            "Funzione : CaricaDati", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return Nothing
        End Try


    End Function


    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Realigns every pratica at once, behind a supervisor check and a confirmation. PASSWORD is
    ''' read only after the login dialog returns and is cleared on both branches, so every run needs
    ''' a fresh login. The preview calls the name builder with placeholder values; for example, a
    ''' CLI_CO_POS setting shows CLI_CON_POS_PID_1_P.
    ''' </summary>
    Private Sub cmdRiallineaALL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRiallineaALL.Click

        Dim frm As New LoginForm1

        frm.ShowDialog()

        ' An empty password from a failed or empty lookup grants nothing.
        Dim sSupervisore As String = CaricaSupervisore()
        If sSupervisore <> "" AndAlso PASSWORD = sSupervisore Then
            PASSWORD = ""

            Dim MyResult As DialogResult

            MyResult = MessageBox.Show("ATTENZIONE! Si vuole procedere al riordino di tutti i documenti presenti in Legal System?" & _
                                       vbCrLf & vbCrLf _
                                        & "Se non esistono verranno create le cartelle di pratica seguendo tale logica :" _
                                        & vbCrLf & vbCrLf & OttieniNomePerCartellaDiPratica_ALL("POS", "CON", "CLI", "1"), "LexDocument", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk)

            If MyResult = Windows.Forms.DialogResult.Yes Then
                ' The wait cursor and the progress title are restored whether or not the backup
                ' succeeds.
                Me.Cursor = Cursors.WaitCursor
                Me.Text = "Riallinemanto in corso attendere prego....."
                ' The backup copies Documenti before any Posizione is rewritten. A failed backup
                ' is logged inside CreaBackUpTabellaDocumenti and stops the realignment.
                If CreaBackUpTabellaDocumenti() Then
                    RiallineamentoALL_FOLDER()
                Else
                    MessageBox.Show("ATTENZIONE!" & vbCrLf & "Backup della tabella Documenti non riuscito: riordino non eseguito", "LexDocument", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Me.Text = "Tool Riordino Documenti"
                Me.Cursor = Cursors.Default
            End If
        Else
            PASSWORD = ""
            MessageBox.Show("ATTENZIONE!" & vbCrLf & "Non si possiedono le credenziali per l'operazione", "LexDocument", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Moves the file of each document row into szNewPath and points its Posizione there.
    ''' TipoEstrazione picks the query, and PRADOC limits it to lIdPra, so lIdPra must name the
    ''' pratica that owns szNewPath before the call. A failure on one row is logged and the loop
    ''' goes on. A failure to load the rows reaches the outer handler and is only logged.
    ''' </summary>
    Private Sub Riallineamento_ALL_DOCUMENT_IN_PRATICA_FOLDER(ByVal szNewPath As String, Optional ByVal TipoEstrazione As String = "ALLDOC")
        Try

            Dim dsLocal As New DataSet
            Dim intAntepostaFile As Integer = 0

            dsLocal = CaricaDatiDocumenti(TipoEstrazione)


            Dim MyDatarow As DataRow

            Dim szNewCartella As String

            For Each MyDatarow In dsLocal.Tables(TipoEstrazione).Rows
                szNewCartella = szNewPath

                'Ricopio in pratica
                Try

                    ' The target keeps the file name but sits in the pratica folder.
                    Dim szNewFile As String = Path.Combine(szNewCartella, Path.GetFileName(MyDatarow("Posizione").ToString))
                    Dim szRimossoFile As String = ""
                    If System.IO.File.Exists(MyDatarow("Posizione").ToString) Then

                        ' The comparison ignores letter case, so a file already in place is
                        ' neither moved nor renamed.
                        If MyDatarow("Posizione").ToString.ToLower <> szNewFile.ToLower Then
                            intAntepostaFile = 1
                            ' Finds a free name by adding a counter suffix. Each pass starts from
                            ' the last candidate, so suffixes stack: with a.pdf and a_1.pdf taken,
                            ' it tries a_1.pdf, then a_1_2.pdf, and moves the file to a_1_2.pdf if
                            ' that name is free.
                            While System.IO.File.Exists(szNewFile)
                                Dim filename As String = Path.GetFileNameWithoutExtension(szNewFile)
                                filename = filename & "_" & intAntepostaFile.ToString & Path.GetExtension(szNewFile)
                                szNewFile = Path.Combine(szNewCartella, filename)
                                intAntepostaFile = intAntepostaFile + 1
                            End While
                            System.IO.File.Move(MyDatarow("Posizione").ToString, szNewFile)
                            szRimossoFile = ""
                            LogAttivita("Documento: " & vbCrLf & MyDatarow("Posizione").ToString & vbCrLf & "Spostato in: " & vbCrLf & szNewFile)
                        End If
                    Else
                        ' A missing source file is not treated as an error. The row still gets the
                        ' new path, and its title is marked with the *RIMOSSO* prefix below.
                        szRimossoFile = "*RIMOSSO*"
                        LogAttivita("Documento: " & vbCrLf & MyDatarow("Posizione").ToString & vbCrLf & "Rimosso nuovo link di posizione in: " & vbCrLf & szNewFile)
                    End If

                    Dim szTitolo As String
                    ' The prefix is added only once. A title that already carries *RIMOSSO* is
                    ' kept as is, so repeated runs do not stack it, and an empty szRimossoFile
                    ' leaves the title unchanged.
                    If Not MyDatarow("Titolo").ToString.Contains("*RIMOSSO*") Then
                        szTitolo = szRimossoFile & MyDatarow("Titolo").ToString
                    Else
                        szTitolo = MyDatarow("Titolo").ToString

                    End If

                    Try

                        Dim dbCmd As SqlCommand = New SqlCommand
                        ' The update runs for every row, whether its file was moved, was already
                        ' in place, or was missing.
                        dbCmd.CommandText = "UPDATE DOCUMENTI SET Posizione=@posizione,Titolo=@Titolo WHERE id=@ID"
                        dbCmd.Parameters.Clear()
                        dbCmd.Connection = dbConn

                        dbCmd.Parameters.AddWithValue("@Posizione", szNewFile)
                        dbCmd.Parameters.AddWithValue("@Titolo", szTitolo)
                        dbCmd.Parameters.AddWithValue("@ID", MyDatarow("id").ToString)
                        If dbConn.State = ConnectionState.Closed Then dbConn.Open()

                        dbCmd.ExecuteNonQuery()
                        If dbConn.State = ConnectionState.Open Then dbConn.Close()


                    Catch ex As Exception

                        ' When this update fails after a move, the file sits in the new folder
                        ' while its row keeps the old path. The failure is only logged.
                        LogAttivita("Percorso del file " & MyDatarow("Posizione").ToString & " non aggiornato sul db : " & vbCrLf & ex.Message)

                    End Try

                Catch ex As Exception
                    LogAttivita("File " & MyDatarow("Posizione").ToString & " non copiato! : " & ex.Message)
                End Try
            Next MyDatarow

        Catch ex As Exception
            CreaLogLexDocument("Routine : Riallineamento -Err: " & ex.Message)
        Finally


        End Try
    End Sub

    ''' <summary>
    ''' Realigns every pratica in dtAllPrat in turn. lIdPra is set for each row because the PRADOC
    ''' query reads it, and after the loop it keeps the last row's ID. A failing pratica is logged
    ''' and the loop moves on, and the closing log entry and message appear whatever happened.
    ''' </summary>
    Private Sub RiallineamentoALL_FOLDER()
        Dim dsLocal As New DataSet

        Try
            Dim MyDatarow As DataRow

            For Each MyDatarow In dtAllPrat.Rows
                Try
                    lIdPra = MyDatarow("id_pra")
                    CreaCartellaPraticaDoc(MyDatarow("Posizione").ToString, MyDatarow("ControparteToDoc").ToString, MyDatarow("ClienteToDoc").ToString, lIdPra)
                Catch ex As Exception
                    LogAttivita("Pratica Pos:" & MyDatarow("Posizione").ToString & " Id: " & MyDatarow("id_pra") & " Riallineamento NON eseguito : " & vbCrLf & _
                                ex.Message)
                End Try

            Next MyDatarow
        Catch ex As Exception
            CreaLogLexDocument("Routine : Riallineamento: " & ex.Message)
        Finally
            CreaLogLexDocument("Procedura Riallineamento terminata")
            MessageBox.Show("Procedura Riallineamento singola cartella terminata")
        End Try

    End Sub

    ''' <summary>
    ''' Realigns the one pratica whose ID_Pra is codicepra, found through dtAllPrat's key. An ID not
    ''' in the table does nothing except the closing log entry and message. lIdPra is not set here,
    ''' so the PRADOC pass relies on it already equalling codicepra, which holds when
    ''' btnInsert_Click passes lIdPra.
    ''' </summary>
    Private Sub Riallineamento_SINGOLA_CARTELLA(ByVal codicepra As String)
        Try
            Dim dsLocal As New DataSet
            Dim intAntepostaFile As Integer = 0
            Dim MyrecordCorrente As DataRow = dtAllPrat.Rows.Find(codicepra)
            If Not MyrecordCorrente Is Nothing Then
                Try
                    CreaCartellaPraticaDoc(MyrecordCorrente("Posizione").ToString, MyrecordCorrente("ControparteToDoc").ToString, MyrecordCorrente("ClienteToDoc").ToString, MyrecordCorrente("id_pra"), True)
                Catch ex As Exception
                    LogAttivita("Pratica Pos:" & MyrecordCorrente("Posizione").ToString & " Id: " & MyrecordCorrente("id_pra") & " Riallineamento NON eseguito : " & vbCrLf & _
                                ex.Message)
                End Try
            End If


        Catch ex As Exception
            CreaLogLexDocument("Routine : Riallineamento singola cartella: " & ex.Message)
        Finally
            CreaLogLexDocument("Procedura Riallineamento singola cartella terminata")
            MessageBox.Show("Procedura Riallineamento singola cartella terminata")
        End Try
    End Sub

    ''' <summary>
    ''' Builds or renames the folder of one pratica and gathers its files into it. When the target
    ''' folder is missing, an existing old folder is moved to the target and its links are
    ''' rewritten; otherwise a new folder and its link are created. The pratica's documents are then
    ''' moved in, and finally the files of its other unflagged folders.
    ''' </summary>
    Private Sub CreaCartellaPraticaDoc(ByVal szPos As String, ByVal szControparte As String, ByVal szCliente As String, ByVal IdPraticaCorrente As Long, Optional ByVal SingolaPratica As Boolean = False)
        Try

            ' The old folder is the newest folder row tagged PID_<id>_P, or the empty string when
            ' there is none.
            Dim szOldCartella As String = CaricaNomeCartellaPraticaPremodifica(IdPraticaCorrente)


            Dim szNomeCartella As String
            ' A Posizione such as 12/B becomes Pos_12_B, because a slash would split the folder
            ' name into subfolders. An empty Posizione stays empty and gets no prefix.
            If Not szPos = "" Then

                szPos = Replace(szPos, "/", "_")
                szPos = Replace(szPos, "\", "_")
                szPos = "Pos_" & szPos

            End If


            szNomeCartella = OttieniNomePerCartellaDiPratica_ALL(szPos, szControparte, szCliente, IdPraticaCorrente)

            ' If the name builder returns the empty string, this path is the document root itself,
            ' which exists. In that case only the document passes run, and files move into the
            ' root.
            Dim szNewCartella As String = PERCORSO_DOCUMENTI & "\" & szNomeCartella
            If Not System.IO.Directory.Exists(szNewCartella) Then
                ' An empty old name fails this test, so a pratica with no earlier folder gets a
                ' new one.
                If System.IO.Directory.Exists(szOldCartella) Then
                    ' The move uses overwrite False, and the target was just found to be absent.
                    ' The links are rewritten straight after so Documenti follows the rename.
                    My.Computer.FileSystem.MoveDirectory(szOldCartella, szNewCartella, False)
                    LogAttivita("Cartella: " & vbCrLf & szOldCartella & vbCrLf & "Spostata in: " & vbCrLf & szNewCartella)
                    SalvaLinkCartellaRinominata(szOldCartella, szNewCartella, szNomeCartella)
                Else
                    System.IO.Directory.CreateDirectory(szNewCartella)
                    LogAttivita("Cartella : " & vbCrLf & szNomeCartella & vbCrLf & "Creata in: " & vbCrLf & szNewCartella)
                    InserisciLink(szNewCartella, szNomeCartella, IdPraticaCorrente)
                End If

                If System.IO.Directory.Exists(szNewCartella) Then
                    Try
                        If SingolaPratica = False Then
                            Riallineamento_ALL_DOCUMENT_IN_PRATICA_FOLDER(szNewCartella, "PRADOC")

                        Else
                            Riallineamento_ALL_DOCUMENT_IN_PRATICA_FOLDER(szNewCartella, "PRADOC")
                        End If

                    Catch ex As Exception
                        LogAttivita("Cartella : " & vbCrLf & szNewCartella & vbCrLf & " NON Riallineata")
                        CreaLogLexDocument("Riallineamento_ALL_DOCUMENT_IN_PRATICA_FOLDER:" & ex.Message)
                    End Try

                End If
            Else
                Try
                    If SingolaPratica = False Then
                        Riallineamento_ALL_DOCUMENT_IN_PRATICA_FOLDER(szNewCartella, "PRADOC")

                    Else
                        Riallineamento_ALL_DOCUMENT_IN_PRATICA_FOLDER(szNewCartella, "PRADOC")
                    End If
                Catch ex As Exception
                    CreaLogLexDocument("Riallineamento_ALL_DOCUMENT_IN_PRATICA_FOLDER:" & ex.Message)
                End Try

            End If

            ' Runs whether the folder was new, renamed or already present, so leftover folders are
            ' emptied on every realignment.
            Riallinemento_Possibili_Cartelle_Di_Fascicolo(IdPraticaCorrente, szNewCartella)

        Catch ex As Exception
            CreaLogLexDocument("Routine : CreaCartellaPraticaDoc " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the Posizione of the newest folder row, the one with the highest ID, whose path
    ''' contains PID_&lt;id&gt;_P. It returns the empty string when there is no such row or the
    ''' query fails.
    ''' </summary>
    Private Function CaricaNomeCartellaPraticaPremodifica(idPra As Long) As String
        Dim dbCmd As SqlCommand = New SqlCommand
        Dim drlocal As SqlDataReader
        Dim szCartella As String = ""

        Try
            dbCmd.CommandText = "SELECT Posizione FROM Documenti WHERE " & _
                                    " IsCartella='True' AND Posizione LIKE " & Dopap("%PID_" & idPra & "_P%") & _
                                    " ORDER BY ID Desc"

            dbCmd.Connection = dbConn

            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            drlocal = dbCmd.ExecuteReader()
            If drlocal.HasRows Then
                drlocal.Read()
                szCartella = drlocal("Posizione")
            End If
            drlocal.Close()

            ' A trailing dot is dropped, so X_PID_5_P. becomes X_PID_5_P.
            If szCartella.EndsWith(".") Then
                szCartella = szCartella.Substring(0, Len(szCartella) - 1)
            End If

            Return szCartella

        Catch ex As Exception
            CreaLogLexDocument("Routine : CaricaNomeCartellaPraticaPremodifica " & ex.Message)
            Return ""
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Rewrites Documenti after a folder move. PATINDEX with a pattern that has no % matches only a
    ''' Posizione equal to the whole pattern, so the first update reaches the folder's own row. It
    ''' renames that row's title and flags it IsCartellaFascicolo, which keeps it out of
    ''' CaricaListaPossibiliCartelleDiFascicolo.
    ''' </summary>
    Private Sub SalvaLinkCartellaRinominata(szOldCartella As String, szNewCartella As String, szTitolo As String)
        Dim dbCmd As SqlCommand = New SqlCommand

        Try

            dbCmd.CommandText = "UPDATE Documenti SET Posizione=Replace(Posizione,@OldCartella,@NewCartella),Titolo=@Titolo,IsCartellaFascicolo=1 WHERE PATINDEX(@OldCartella,Posizione)>0 "
            dbCmd.Parameters.AddWithValue("OldCartella", szOldCartella)
            dbCmd.Parameters.AddWithValue("NewCartella", szNewCartella)
            dbCmd.Parameters.AddWithValue("Titolo", szTitolo)
            dbCmd.Connection = dbConn

            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            dbCmd.ExecuteNonQuery()
            ' The rows of the files inside the folder follow it to its new path.
            dbCmd.CommandText = "UPDATE Documenti SET Posizione=Replace(Posizione,@OldCartella,@NewCartella) WHERE PATINDEX(@OldCartella + '[\/]%',Posizione)>0 "
            dbCmd.ExecuteNonQuery()
        Catch ex As Exception
            CreaLogLexDocument("Routine : SalvaLinkCartellaRinominata " & ex.Message)
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Adds the Documenti row for a newly created pratica folder, with DataCreazione stored as the
    ''' current short date text. IsCartella 1 makes the row visible to the FOLDER and PID lookups,
    ''' so CaricaNomeCartellaPraticaPremodifica can return it on the next run. IsCartellaFascicolo 1
    ''' keeps it out of the list of folders to be emptied.
    ''' </summary>
    Private Sub InserisciLink(szNewCartella As String, szTitolo As String, IdPra As String)
        Dim dbCmd As SqlCommand = New SqlCommand

        Try

            dbCmd.CommandText = "INSERT INTO Documenti (Codice_pra,Titolo,Posizione,IsCartella,DataCreazione,IsCartellaFascicolo) " & _
                                "VALUES (@Codice_pra,@Titolo,@Posizione,@IsCartella,@DataCreazione,@IsCartellaFascicolo) "
            dbCmd.Parameters.AddWithValue("Codice_pra", IdPra)
            dbCmd.Parameters.AddWithValue("Titolo", szTitolo)
            dbCmd.Parameters.AddWithValue("Posizione", szNewCartella)
            dbCmd.Parameters.AddWithValue("IsCartella", 1)
            dbCmd.Parameters.AddWithValue("DataCreazione", Now.ToShortDateString)
            dbCmd.Parameters.AddWithValue("IsCartellaFascicolo", 1)
            dbCmd.Connection = dbConn

            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            dbCmd.ExecuteNonQuery()
        Catch ex As Exception
            CreaLogLexDocument("Routine : SalvaLinkCartellaRinominata " & ex.Message)
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Points Documenti at a file's new path. If a row holds szOldFile, its Posizione is changed,
    ''' and every row with that path is updated. Otherwise a document row with IsCartella 0 is
    ''' inserted for the pratica.
    ''' </summary>
    Private Sub InserisciLinkDocumenti(szOldFile As String, szNewCartella As String, szTitolo As String, IdPra As String)
        Dim dbCmd As SqlCommand = New SqlCommand
        Dim myDtRLocal As SqlDataReader
        Try
            dbCmd.CommandText = "SELECT id FROM Documenti WHERE " & _
                                "Posizione=@posizione"
            dbCmd.Parameters.AddWithValue("Posizione", szOldFile)
            dbCmd.Connection = dbConn

            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            myDtRLocal = dbCmd.ExecuteReader()
            dbCmd.Parameters.Clear()
            If myDtRLocal.HasRows Then
                dbCmd.CommandText = "UPDATE Documenti SET Posizione=@Posizione WHERE Posizione=@OldPosizione "
                dbCmd.Parameters.AddWithValue("Posizione", szNewCartella)
                dbCmd.Parameters.AddWithValue("OldPosizione", szOldFile)
            Else
                dbCmd.CommandText = "INSERT INTO Documenti (Codice_pra,Titolo,Posizione,IsCartella,DataCreazione,IsCartellaFascicolo) " & _
                                "VALUES (@Codice_pra,@Titolo,@Posizione,@IsCartella,@DataCreazione,@IsCartellaFascicolo) "
                dbCmd.Parameters.Clear()
                dbCmd.Parameters.AddWithValue("Codice_pra", IdPra)
                dbCmd.Parameters.AddWithValue("Titolo", szTitolo)
                dbCmd.Parameters.AddWithValue("Posizione", szNewCartella)
                dbCmd.Parameters.AddWithValue("IsCartella", 0)
                dbCmd.Parameters.AddWithValue("DataCreazione", Now.ToShortDateString)
                dbCmd.Parameters.AddWithValue("IsCartellaFascicolo", 1)
            End If
            ' The reader is closed before the second command runs, because an open reader blocks
            ' other commands on the same connection unless MARS is on.
            myDtRLocal.Close()
            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            dbCmd.ExecuteNonQuery()
            LogAttivita("Il link al  file " & szTitolo & " è stato aggiunto con il seguente percorso " & szNewCartella)
        Catch ex As Exception
            CreaLogLexDocument("Routine : InserisciLinkDocumenti " & ex.Message)
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Builds a folder name from the StrutturaCartelle setting in the first ConfigGenerale row.
    ''' Each of the five patterns orders cliente, controparte and posizione and ends with
    ''' _PID_&lt;id&gt;_P, the tag the folder lookups search for. An unknown setting, a missing row
    ''' or an error yields the empty string. For example, CO_CLI_POS with controparte BB, cliente
    ''' AA, posizione Pos_7 and id 9 gives BB_AA_Pos_7_PID_9_P.
    ''' </summary>
    Private Function OttieniNomePerCartellaDiPratica_ALL(szPos As String, szControparte As String, szCliente As String, IdPraticaCorrente As Long) As String

        Dim dbCmd As SqlCommand = New SqlCommand("SELECT StrutturaCartelle FROM ConfigGenerale", dbConn)
        Dim drLocal As SqlDataReader
        Dim NomeCartella As String = ""

        Try
            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            drLocal = dbCmd.ExecuteReader

            If drLocal.HasRows Then
                drLocal.Read()
                Select Case drLocal("StrutturaCartelle")
                    Case "CLI_CO_POS" 'Cliente_Controparte_Posizione
                        ' A controparte that is empty or a single dot is treated as absent and
                        ' left out of the name.
                        If Not szControparte = "" And Not szControparte = "." Then
                            NomeCartella = szCliente & "_" & szControparte & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = szCliente & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "CO_CLI_POS" 'Controparte_Cliente_Posizione
                        If Not szControparte = "" And Not szControparte = "." Then
                            NomeCartella = szControparte & "_" & szCliente & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            ' Without a controparte this pattern falls back to cliente first, the
                            ' same form CLI_CO_POS uses.
                            NomeCartella = szCliente & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "POS_CLI_CO"
                        If Not szControparte = "" And Not szControparte = "." Then
                            NomeCartella = szPos & "_" & szCliente & "_" & szControparte & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = szPos & "_" & szCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "CLI_CO" 'Cliente_Controparte
                        If Not szControparte = "" And Not szControparte = "." Then
                            NomeCartella = szCliente & "_" & szControparte & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = szCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "CO_CLI" 'Controparte_Cliente
                        If Not szControparte = "" And Not szControparte = "." Then
                            NomeCartella = szControparte & "_" & szCliente & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = szCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                End Select
            End If
            ' Slashes are replaced after assembly, so names taken from the database cannot create
            ' subfolders.
            NomeCartella = NomeCartella.Replace("/", "_")
            NomeCartella = NomeCartella.Replace("\", "_")
            Return NomeCartella
        Catch ex As Exception
            CreaLogLexDocument("Routine : OttieniNomePerCartellaDiPratica_ALL " & ex.Message)
            Return ""
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Builds the same kind of name as OttieniNomePerCartellaDiPratica_ALL, but from what the three
    ''' combos currently show, and serves as the preview in btnInsert_Click. The combo texts come
    ''' from the Cliente and Controparte columns. Only Posizione goes through the slash replacement
    ''' and the Pos_ prefix.
    ''' </summary>
    Private Function OttieniNomePerCartellaDiPratica_SINGOLA(IdPraticaCorrente As Long) As String

        Dim dbCmd As SqlCommand = New SqlCommand("SELECT StrutturaCartelle FROM ConfigGenerale", dbConn)
        Dim drLocal As SqlDataReader
        Dim NomeCartella As String = ""

        Try
            If dbConn.State = ConnectionState.Closed Then dbConn.Open()

            Dim szPos As String = cmbPosizione.Text

            If Not szPos = "" Then

                szPos = Replace(szPos, "/", "_")
                szPos = Replace(szPos, "\", "_")
                szPos = "Pos_" & szPos

            End If

            drLocal = dbCmd.ExecuteReader

            If drLocal.HasRows Then
                drLocal.Read()
                Select Case drLocal("StrutturaCartelle")
                    Case "CLI_CO_POS" 'Cliente_Controparte_Posizione
                        If Not cmbControParte.Text.Trim = "" And Not cmbControParte.Text.Trim = "." Then
                            NomeCartella = cmbCliente.Text.Trim & "_" & cmbControParte.Text.Trim & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = cmbCliente.Text.Trim & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "CO_CLI_POS" 'Controparte_Cliente_Posizione
                        If Not cmbControParte.Text.Trim = "" And Not cmbControParte.Text.Trim = "." Then
                            NomeCartella = cmbControParte.Text.Trim & "_" & cmbCliente.Text.Trim & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = cmbCliente.Text.Trim & "_" & szPos & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "POS_CLI_CO"
                        If Not cmbControParte.Text.Trim = "" And Not cmbControParte.Text.Trim = "." Then
                            NomeCartella = szPos & "_" & cmbCliente.Text.Trim & "_" & cmbControParte.Text.Trim & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = szPos & "_" & cmbCliente.Text.Trim & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "CLI_CO" 'Cliente_Controparte
                        If Not cmbControParte.Text.Trim = "" And Not cmbControParte.Text.Trim = "." Then
                            NomeCartella = cmbCliente.Text.Trim & "_" & cmbControParte.Text.Trim & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = cmbCliente.Text.Trim & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                    Case "CO_CLI" 'Controparte_Cliente
                        If Not cmbControParte.Text.Trim = "" And Not cmbControParte.Text.Trim.Trim = "." Then
                            NomeCartella = cmbControParte.Text.Trim & "_" & cmbCliente.Text.Trim & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            NomeCartella = cmbCliente.Text.Trim & "_PID_" & IdPraticaCorrente & "_P"
                        End If
                End Select
            End If
            Return NomeCartella
        Catch ex As Exception
            CreaLogLexDocument("Routine : OttieniNomePerCartellaDiPratica_SINGOLA " & ex.Message)
            Return ""
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' Moves the pratica's other folders, those tagged PID_&lt;id&gt;_P but not flagged
    ''' IsCartellaFascicolo, into the new pratica folder. Only files directly inside each folder are
    ''' moved. A folder left empty, or already gone from disk, loses its Documenti row, but the
    ''' directory itself is never deleted. A file that fails to move is logged and the next one is
    ''' tried.
    ''' </summary>
    Private Sub Riallinemento_Possibili_Cartelle_Di_Fascicolo(idPrat As String, NuovaCartellaDiPratica As String)
        Dim lstoldFolder As List(Of String)
        lstoldFolder = CaricaListaPossibiliCartelleDiFascicolo(idPrat)
        Dim dbCmd As SqlCommand = New SqlCommand()
        dbCmd.Connection = dbConn
        Try
            For Each oldFolderFascicolo As String In lstoldFolder
                If IO.Directory.Exists(oldFolderFascicolo) Then
                    Dim szOldFile As String = ""
                    For Each szOldFile In Directory.GetFiles(oldFolderFascicolo)
                        Dim szNewFile As String = ""
                        If IO.File.Exists(szOldFile) Then
                            szNewFile = Path.Combine(NuovaCartellaDiPratica, Path.GetFileName(szOldFile))
                            ' Unlike the document pass, there is no rename on collision: when the
                            ' name is taken, the source file stays where it is, and so does its link.
                            If Not IO.File.Exists(szNewFile) Then
                                Try
                                    IO.File.Move(szOldFile, szNewFile)
                                Catch ex As Exception
                                    LogAttivita("Il file " & szOldFile & " NON è stato spostato nella cartella " & NuovaCartellaDiPratica)
                                    Continue For
                                End Try
                            Else
                                Continue For
                            End If
                            Try
                                ' The link is updated or inserted only after the move succeeded,
                                ' so Documenti is not pointed at the new path for a file still
                                ' left in the old folder.
                                InserisciLinkDocumenti(szOldFile, szNewFile, Path.GetFileName(szNewFile), idPrat)
                                LogAttivita("Il file " & szOldFile & " è stato spostato nella cartella " & NuovaCartellaDiPratica)
                            Catch ex As Exception

                                LogAttivita("Il file " & szOldFile & " NON è stato spostato nella cartella " & NuovaCartellaDiPratica)
                            End Try
                        Else
                            If Not szOldFile.Contains("*RIMOSSO*") Then
                                szNewFile = "*RIMOSSO*" & Path.Combine(NuovaCartellaDiPratica, Path.GetFileName(szOldFile))
                            Else
                                szNewFile = Path.Combine(NuovaCartellaDiPratica, Path.GetFileName(szOldFile))
                            End If

                        End If
                    Next szOldFile
                    'Rimozione della cartella di pratica se è vuota
                    Try
                        ' Only files are counted, so a folder that holds just subfolders counts as
                        ' empty and loses its row.
                        If (Directory.GetFiles(oldFolderFascicolo).Count = 0) Then
                            dbCmd.Parameters.Clear()
                            dbCmd.CommandText = "DELETE FROM Documenti WHERE Posizione=@Posizione AND IsCartella=1  "
                            dbCmd.Parameters.AddWithValue("Posizione", oldFolderFascicolo)
                            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
                            dbCmd.ExecuteNonQuery()
                            LogAttivita("Il link della cartella " & oldFolderFascicolo & " è stato rimosso da Legal System nella cartella")
                        Else
                            LogAttivita("Il link della cartella " & oldFolderFascicolo & " NON è stato rimosso da Legal System perchè contiene dei files")
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    ' A folder missing from disk has its row removed straight away.
                    dbCmd.Parameters.Clear()
                    dbCmd.CommandText = "DELETE FROM Documenti WHERE Posizione=@Posizione AND IsCartella=1  "
                    dbCmd.Parameters.AddWithValue("Posizione", oldFolderFascicolo)
                    If dbConn.State = ConnectionState.Closed Then dbConn.Open()
                    dbCmd.ExecuteNonQuery()
                    LogAttivita("Il link della cartella " & oldFolderFascicolo & " è stato rimosso da Legal System nella cartella")
                End If
            Next oldFolderFascicolo
        Catch ex As Exception
            CreaLogLexDocument("Routine : Riallinemento_Possibili_Cartelle_Di_Fascicolo " & ex.Message)
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Lists every folder row of the pratica whose path contains PID_&lt;id&gt;_P and whose
    ''' IsCartellaFascicolo is 0 or null, newest first, with any trailing dot dropped. On error it
    ''' returns the rows read so far, so the caller always gets a list, possibly empty.
    ''' </summary>
    Private Function CaricaListaPossibiliCartelleDiFascicolo(idPra As Long) As List(Of String)
        Dim dbCmd As SqlCommand = New SqlCommand
        Dim drLocal As SqlDataReader

        Dim lst As New List(Of String)

        Try

            dbCmd.CommandText = "SELECT Posizione FROM Documenti WHERE  IsCartella='True' AND Posizione LIKE " & Dopap("%PID_" & idPra & "_P%") & " AND (IsCartellaFascicolo=0 OR IsCartellaFascicolo IS NULL)" & _
                               " ORDER BY ID Desc"

            dbCmd.Connection = dbConn

            If dbConn.State = ConnectionState.Closed Then dbConn.Open()

            drLocal = dbCmd.ExecuteReader
            Dim szCartella As String

            While drLocal.Read
                szCartella = drLocal("Posizione")
                If szCartella.EndsWith(".") Then
                    szCartella = szCartella.Substring(0, Len(szCartella) - 1)
                End If
                lst.Add(szCartella)
            End While
            drLocal.Close()
            Return lst
        Catch ex As Exception
            CreaLogLexDocument("Routine : CaricaListaPossibiliCartelleDiFascicolo " & ex.Message)
            Return lst
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Function


    ''' <summary>
    ''' Returns the stored password of the SUPERVISORE user with Id_utente 2. If several rows match,
    ''' the last one read wins. No match or an error gives the empty string, which the caller
    ''' refuses.
    ''' </summary>
    Private Function CaricaSupervisore() As String
        Dim dbCmd As SqlCommand = New SqlCommand
        Dim drLocal As SqlDataReader
        Dim sSuperVisore As String = ""

        Try

            dbCmd.CommandText = "SELECT Password FROM Utenti WHERE nomeutente='SUPERVISORE' AND Id_utente=2"

            dbCmd.Connection = dbConn

            If dbConn.State = ConnectionState.Closed Then dbConn.Open()

            drLocal = dbCmd.ExecuteReader

            While drLocal.Read
                sSuperVisore = drLocal("Password")
            End While
            drLocal.Close()
            Return sSuperVisore
        Catch ex As Exception
            CreaLogLexDocument("Routine : CaricaSupervisore " & ex.Message)
            Return sSuperVisore
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Function

    ''' <summary>
    ''' This copies all of Documenti into a new table Documenti_&lt;n&gt;, with n derived from the
    ''' existing Documenti_ tables. It returns False, after logging, when the backup fails.
    ''' </summary>
    Private Function CreaBackUpTabellaDocumenti() As Boolean
        ' Documenti itself also matches this LIKE and is skipped by the Contains test below.
        Dim sSql As String = "select * from INFORMATION_SCHEMA.tables WHERE TABLE_NAME LIKE 'Documenti%' AND TABLE_TYPE= 'BASE TABLE' ORDER BY TABLE_NAME DESC"
        Dim dbCmd As New SqlCommand(sSql, dbConn)

        Dim myDr As SqlDataReader
        Dim sParti() As String
        Dim nMaxVal As Integer
        Try
            ' A second connection on the same string receives the bulk copy, because dbConn stays
            ' busy with the reader that feeds it.
            Dim destinationConnection As New SqlConnection(dbConn.ConnectionString)

            Dim myCommand As SqlCommand

            If dbConn.State = ConnectionState.Closed Then dbConn.Open()

            myDr = dbCmd.ExecuteReader()
            If myDr.HasRows Then
                While myDr.Read()
                    If myDr("TABLE_NAME").Contains("Documenti_") Then
                        sParti = myDr("TABLE_NAME").Split("_")
                        ' The result is one more than the highest numeric suffix found, whatever
                        ' order the rows come in. With Documenti_3 and Documenti_7 present the new
                        ' table is Documenti_8, and with none it is Documenti_0. A suffix that is
                        ' not a number makes CInt throw, so no backup table is created, the log
                        ' records it and the realignment does not run.
                        If nMaxVal <= CInt(sParti(1)) Then
                            nMaxVal = CInt(sParti(1)) + 1
                        End If
                    End If

                End While
            End If
            myDr.Close()
            ' The column list and order must match Documenti. Without column mappings, SqlBulkCopy
            ' matches columns by position, so a column added to Documenti must also be added here
            ' at the same position.
            sSql = "CREATE TABLE [dbo].[Documenti_" & nMaxVal & "](" & _
                   vbTab & "[Id] [bigint] IDENTITY(1,1) NOT NULL," & _
                   "[Codice_Pra] [bigint] NULL," & _
                   "[Titolo] [nvarchar](255) NOT NULL," & _
                   "[Posizione] [nvarchar](255) NOT NULL," & _
                    "[DataCreazione] [nvarchar](12) NULL," & _
                    "[LabelCDROM] [nvarchar](20) NULL," & _
                   "[IsMasterizzato] [bit] NOT NULL DEFAULT ((0))," & _
                    "[IsCartella] [bit] NULL DEFAULT ((0))," & _
                    "[ID_Fattura] [bigint] NULL DEFAULT ((0))," & _
                    "[Categoria] [nvarchar](50) NULL," & _
                    "[EntryIdOutlook] [nvarchar](255) NULL," & _
                    "[Pub_TeamPortal] [smallint] NULL DEFAULT ((0))," & _
                    "[IsBloccato] [bit] NULL DEFAULT ((0))," & _
                    "[Id_Ute_RespDoc] [bigint] NULL DEFAULT ((0))," & _
                    "[IsCartellaFascicolo] [bit] NULL," & _
                       "CONSTRAINT [PK_Documenti_" & nMaxVal & "] PRIMARY KEY CLUSTERED ([Id] ASC)" & _
                    "WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]" & _
                    ") ON [PRIMARY]"

            dbCmd.CommandText = sSql
            dbCmd.ExecuteNonQuery()
            myCommand = New SqlCommand("SELECT * FROM Documenti", dbConn)
            myDr = myCommand.ExecuteReader
            ' Without SqlBulkCopyOptions.KeepIdentity the new table generates its own Id values in
            ' copy order, so an Id in the backup need not equal the source Id.
            Using bulkCopy As New SqlBulkCopy(destinationConnection)

                bulkCopy.DestinationTableName = _
                    "dbo.Documenti_" & nMaxVal
                If destinationConnection.State = ConnectionState.Closed Then destinationConnection.Open()
                Try
                    ' Write from the source to the destination.
                    bulkCopy.WriteToServer(myDr)

                Catch ex As Exception
                    System.Console.WriteLine(ex.Message)
                    ' Rethrown so the outer handler logs the error and returns False, which stops
                    ' the realignment.
                    Throw
                Finally
                    ' Close the SqlDataReader. The SqlBulkCopy
                    ' object is automatically closed at the end
                    ' of the using block.
                    myDr.Close()
                    destinationConnection.Close()
                End Try


            End Using
            Return True
        Catch ex As Exception
            CreaLogLexDocument("Routine : CreaBackUpTabellaDocumenti " & ex.Message)
            Return False
        Finally
            ' dbConn is closed here on success and on failure alike.
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try

    End Function
End Class
