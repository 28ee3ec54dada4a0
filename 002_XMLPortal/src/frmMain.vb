' Drives a form that sends the program's records to an external exporter as pairs of XML files,
' one data file and one guide file. frmMain_Load reads EDITION to choose a SqlClient or an OLE DB
' data connection, sets the working folder Elaborati under the startup path, and opens a second
' OLE DB connection to XMLPortal.mdb. That second database holds Settings and the XML_Tracciato
' field maps. Each button builds the XML for its kind of record (studio or per-owner anagrafiche,
' documents, document categories, or practices with their references and details) in a subfolder.
' EsportaVersoTP then writes and runs export.bat, LOADRESULT reads the exit code the batch saved
' in err.txt, and on "0" the records' state columns move on. CaricaSettings and PulisciLog run
' before each export, and the subfolder is emptied afterwards.
Imports System
Imports System.Text.Encoding
Imports System.Xml
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Object
Imports System.Runtime.InteropServices
Public Class frmMain
    ''' <summary>
    ''' Read once from the registry when the form is built, and read again in frmMain_Load according
    ''' to EDITION: PathMDB for 0, PathExe otherwise. The two anagrafica export buttons refuse to
    ''' run while it is empty. ImpostaConnessione declares a local of the same name, so it never
    ''' changes this field.
    ''' </summary>
    Dim szPathDB As String = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Startup\", "PathMDB", "")
    ''' <summary>
    ''' Working folder, set in frmMain_Load to the startup folder plus Elaborati\ with a trailing
    ''' backslash. Every path in this class is built by appending a subfolder (ANAG\, SD\,
    ''' FASCICOLI\) or a file name straight onto it, so that backslash must stay. The templates such
    ''' as SD_ServiziDocumentali.xml and FS_FascicoliGuida.xml live here, as do export.bat, err.txt
    ''' and the two log files.
    ''' </summary>
    Dim szPathElaborazioni As String
    ''' <summary>
    ''' Connection to XMLPortal.mdb, opened by OpenXMLPortalConnection. CaricaSettings, LoadLicense
    ''' and the XML_Tracciato lookups all read through it, so it must be open before any export
    ''' runs. It is opened only when ApriConnessione succeeds.
    ''' </summary>
    Dim cn As OleDbConnection
    ''' <summary>
    ''' Set by ApriConnessione from the registry: 0 selects cnGlobal (OLE DB) and any other stored
    ''' value selects cnGlobalSQL (SqlClient). Most queries in this class are written twice, once
    ''' per dialect, and branch on this value.
    ''' </summary>
    Friend EDITION As Short
    ''' <summary>
    ''' Only one of the two global connections is configured and opened, depending on EDITION; the
    ''' other keeps an empty connection string.
    ''' </summary>
    Dim cnGlobal As New OleDbConnection
    Dim cnGlobalSQL As New SqlConnection
    ''' <summary>
    ''' Filled by CaricaSettings from the http and PathExport columns of Settings. szExe is the
    ''' program that export.bat starts, and szHttp is its first argument. Both keep their earlier
    ''' values when Settings has no rows.
    ''' </summary>
    Dim szHttp As String = ""
    Dim szExe As String = ""
    ''' <summary>
    ''' operazione_Doc, itmAnag and itmPrat hold the items last selected in the three operation
    ''' combos. They stay Nothing until the matching SelectedIndexChanged handler runs. The export
    ''' code reads their Valore to choose which state rows to send and how to move them afterwards.
    ''' </summary>
    Dim operazione_Doc, itmAnag, itmUtenti, itmPrat As Item
    ''' <summary>
    ''' Base registry key; ImpostaConnessione appends \Startup to it to read Server, Security and
    ''' PathMDB.
    ''' </summary>
    Friend strRegSQL_DB As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"


#Region "DB"

    ''' <summary>
    ''' Builds the connection string for the edition already held in EDITION, so ApriConnessione
    ''' sets EDITION before calling it. For SqlClient the Server value goes before the fixed catalog
    ''' clause and Security right after it, with no separator added, so the stored Security text has
    ''' to begin with its own semicolon. For OLE DB only the database path comes from the registry.
    ''' Returns False after a message box if reading the registry or assigning the string throws.
    ''' </summary>
    Public Function ImpostaConnessione() As Boolean
        Dim bConnessione As Boolean = True
        Try
            Dim Server, Security As String
            If EDITION = 1 Then
                Server = My.Computer.Registry.GetValue(strRegSQL_DB + "\Startup", "Server", Nothing)
                Security = My.Computer.Registry.GetValue(strRegSQL_DB + "\Startup", "Security", Nothing)
                cnGlobalSQL.ConnectionString = Server + ";Initial Catalog=Forum32" + Security
            Else
                ' Local variable that shadows the field of the same name; the path read here only
                ' feeds the OLE DB connection string.
                Dim szPathDB As String = My.Computer.Registry.GetValue(strRegSQL_DB + "\Startup", "PathMDB", Nothing)
                cnGlobal.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & "Data Source=" + szPathDB + ";" & "Persist Security Info=False"
            End If
        Catch ex As Exception
            bConnessione = False
            MessageBox.Show("Errore durante l'impostazione della connessione del database" & ControlChars.NewLine & "Messaggio eccezione : " & ex.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        Return bConnessione
    End Function
    ''' <summary>
    ''' Chooses the edition, builds the connection string and opens the matching connection. It
    ''' returns False on any failure, after showing the exception message together with the
    ''' connection string in use. frmMain_Load calls it first and skips all other setup when it
    ''' returns False.
    ''' </summary>
    Public Function ApriConnessione() As Boolean
        Dim bConnessione As Boolean = True

        ' A missing EDITION value defaults to "1", so only an explicit "0" selects OLE DB; for
        ' example a stored "2" still selects SqlClient.
        If My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Settings", "EDITION", "1") = "0" Then
            EDITION = 0
        Else
            EDITION = 1
        End If


        If ImpostaConnessione() = True Then
            Try
                If EDITION = 1 Then
                    cnGlobalSQL.Open()
                Else
                    cnGlobal.Open()
                End If

            Catch ex As Exception
                If EDITION = 1 Then
                    MessageBox.Show("Errore durante l'apertura della connessione al database" & ControlChars.NewLine & "Messaggio eccezione : " & ex.Message + ControlChars.NewLine + ControlChars.NewLine + "ConnectionString : " + cnGlobalSQL.ConnectionString, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    bConnessione = False
                Else
                    MessageBox.Show("Errore durante l'apertura della connessione al database" & ControlChars.NewLine & "Messaggio eccezione : " & ex.Message + ControlChars.NewLine + ControlChars.NewLine + "ConnectionString : " + cnGlobal.ConnectionString, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    bConnessione = False
                End If

            End Try
        Else
            bConnessione = False
        End If
        Return bConnessione
    End Function

    ''' <summary>
    ''' Closes whichever global connection EDITION selects; any exception from Close is swallowed.
    ''' </summary>
    Public Sub ChiudiConnessione()
        Try
            If EDITION = 1 Then
                cnGlobalSQL.Close()
            Else
                cnGlobal.Close()
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Esportazione Anagrafiche verso Legal System"

    ''' <summary>
    ''' Exports the studio's own records. Each Utenti row flagged for publishing (Pub_TeamPortal 1,
    ''' IsSTUDIO true, with CF or PIva set) becomes one anagrafica element whose fields come from
    ''' the XML_Tracciato map. After the data and guide files are written it runs the exporter and,
    ''' when err.txt holds "0", moves those rows from state 1 to 4. Any exception shows its message
    ''' and ends the export.
    ''' </summary>
    Public Sub Crea_Xml_ANAGRAFICA2DB()
        Dim szPath As String

        Try
            Dim rowAnagrafica As DataRow
            Dim cllNodi As New Collection
            Dim cmd As OleDbCommand
            Dim rds As OleDbDataReader
            Dim szValore As String = ""
            Dim dstTeamportal As DataSet
            Dim szSQL, szNomeFile, szPathfileXMLGuida, szPathFileXML As String

            ' Picks the external path by edition again, so the method still stops with a message
            ' when it is empty even if called without cmdA2db_Click's check.
            If EDITION = 0 Then
                szPath = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Startup\", "PathMDB", "")
            Else
                szPath = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Startup\", "PathExe", "")
            End If

            ' cllNodi receives the node names in output order. Names containing ROOT open no
            ' element of their own, so their fields sit directly inside anagrafica.
            CreaCollezioneA2DB(cllNodi)

            ' File name from the clock: Now.ToString() with spaces, slashes, dots and colons
            ' removed, then wrapped as A2DB_<text>.xml.
            szNomeFile = Now.ToString()
            PulisciNomeFileXML(szNomeFile)
            szNomeFile = "A2DB_" & szNomeFile & ".xml"

            If szPath = "" Then
                MessageBox.Show("Legal System non è presente", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            dstTeamportal = New DataSet()
            ' Utenti and ConfigGenerale are listed without a join condition, so each selected user
            ' is paired with every ConfigGenerale row; with one configuration row each user
            ' appears once. The two statements differ only in how the boolean IsSTUDIO is written
            ' for each dialect.
            If EDITION = 1 Then
                'SQL
                szSQL = "SELECT Utenti.ID_Utente,Utenti.NomeUtente, Utenti.NomeEsteso,Utenti.CF, Utenti.PIva, Utenti.ForoIscrizione, Utenti.DomicilioRA, Utenti.EmailUte, ConfigGenerale.Indirizzo, ConfigGenerale.Citta, ConfigGenerale.Prov, ConfigGenerale.CAP, ConfigGenerale.Telefono, ConfigGenerale.Fax,Utenti.CognomeTP,Utenti.NomeTP,Utenti.SessoTP FROM Utenti, ConfigGenerale WHERE Pub_TeamPortal= 1 AND (CF<>'' OR PIva<>'') AND IsSTUDIO='true'"
                Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
                ' Fill loads every row into the Anagrafica table before any XML is written, so the
                ' data connection is next used only for the state update.
                adapter.Fill(dstTeamportal, "Anagrafica")
                adapter.Dispose()
            Else
                'ACCESS
                szSQL = "SELECT Utenti.ID_Utente,Utenti.NomeUtente, Utenti.NomeEsteso,Utenti.CF, Utenti.PIva, Utenti.ForoIscrizione, Utenti.DomicilioRA, Utenti.EmailUte, ConfigGenerale.Indirizzo, ConfigGenerale.Citta, ConfigGenerale.Prov, ConfigGenerale.CAP, ConfigGenerale.Telefono, ConfigGenerale.Fax,Utenti.CognomeTP,Utenti.NomeTP,Utenti.SessoTP FROM Utenti, ConfigGenerale WHERE Pub_TeamPortal= 1 AND (CF<>'' OR PIva<>'') AND IsSTUDIO=true"
                Dim adapter As New OleDbDataAdapter(szSQL, cnGlobal)
                adapter.Fill(dstTeamportal, "Anagrafica")
                adapter.Dispose()

            End If

            ' When no user qualifies, nothing is written and the exporter is not started.
            If dstTeamportal.Tables("Anagrafica").Rows.Count = 0 Then
                MessageBox.Show("Nessuna anagrafica da esportare", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            'creo il file xml guida
            szPathfileXMLGuida = ""
            ' Called only after rows were found. The guide name comes back without a folder and is
            ' prefixed with ANAG\ where the exporter is started.
            Crea_XML_Guida_ANAGRAFICA2DB(szPathfileXMLGuida)


            ' Data file layout: ANAGRAFICHE with a DESC attribute, a VER element of 00002, then
            ' one anagrafica element per row.
            Dim wr As New XmlTextWriter(szPathElaborazioni & "ANAG\" + szNomeFile, UTF8)
            wr.Formatting = Formatting.Indented
            wr.WriteStartDocument()
            wr.WriteStartElement("ANAGRAFICHE")

            wr.WriteStartAttribute("", "DESC", "")
            wr.WriteString("Esportazione Anagrafiche")
            wr.WriteEndAttribute()
            wr.WriteElementString("VER", "00002")

            For Each rowAnagrafica In dstTeamportal.Tables("Anagrafica").Rows

                wr.WriteStartElement("anagrafica")
                ' Collection is one-based, so the loop runs from 1 to Count. For each node name,
                ' the XML_Tracciato rows with that Nodo are read in NUMEROCAMPO order, and each
                ' becomes one element named by its TAGXML.
                For i As Short = 1 To cllNodi.Count
                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteStartElement(cllNodi(i))
                    End If

                    ' The map lives in XMLPortal.mdb, so this command uses cn even in the
                    ' SqlClient edition.
                    cmd = New OleDbCommand("SELECT * FROM XML_Tracciato WHERE Nodo=" & "'" & cllNodi(i) & "'" & " ORDER by NUMEROCAMPO", cn)
                    rds = cmd.ExecuteReader()

                    While rds.Read
                        Dim szValoreDefinitivo As String = ""
                        ' A map row with an empty CAMPO_DB writes an empty element under its
                        ' TAGXML, so the tag is present in every record. Otherwise a DBNull column
                        ' becomes "" and the value goes through RestituisciValoreCampo_DB with
                        ' IsStudio True, so the sesso, codicefiscale and categoria overrides do
                        ' not apply here.
                        If rds.Item("CAMPO_DB").ToString = "" Then
                            szValoreDefinitivo = ""
                        Else
                            If rowAnagrafica.Item(rds.Item("CAMPO_DB")) Is DBNull.Value Then
                                szValore = ""
                            Else
                                szValore = rowAnagrafica(rds.Item("CAMPO_DB").ToString)
                            End If
                            szValoreDefinitivo = RestituisciValoreCampo_DB(szValore, rds.Item("TIPO_DATO").ToString, rds.Item("LUNGHEZZA"), rds.Item("CAMPO_DB").ToString, rowAnagrafica, True)
                        End If
                        wr.WriteElementString(rds.Item("TAGXML").ToString, szValoreDefinitivo)
                    End While
                    ' Closed before the next node's query, because an ADO.NET connection allows
                    ' one open data reader at a time.
                    rds.Close()
                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteEndElement()
                    End If
                Next
                wr.WriteEndElement()

            Next
            wr.WriteEndDocument()
            wr.Close()

            ' The exporter path and URL are reloaded and both log files emptied right before the
            ' run, so the logs reflect only this export.
            CaricaSettings()
            PulisciLog()
            ' Arguments in order are exporter, URL, data file, guide file, log and error log;
            ' CreaParametro drops the two empty strings.
            EsportaVersoTP(szExe, szHttp, szPathElaborazioni & "ANAG\" + szNomeFile, szPathElaborazioni & "ANAG\" + szPathfileXMLGuida, szPathElaborazioni + "export2tp.log", szPathElaborazioni + "export2tp.err", "", "", False)

            ' err.txt holds the exit code that export.bat saved. Only "0" counts as success, and
            ' it moves the exported users from state 1 to 4 using the same filter as the
            ' selection.
            If LOADRESULT() = "0" Then
                If EDITION = 1 Then
                    szSQL = "UPDATE Utenti SET Pub_TeamPortal=4 WHERE Pub_TeamPortal=1 AND (CF<>'' OR PIva<>'') AND IsSTUDIO='true'"
                    Dim cmd2 As New SqlCommand(szSQL, cnGlobalSQL)
                    cmd2.ExecuteNonQuery()
                Else
                    szSQL = "UPDATE Utenti SET Pub_TeamPortal=4 WHERE Pub_TeamPortal=1 AND (CF<>'' OR PIva<>'') AND IsSTUDIO=true"
                    Dim cmd2 As New OleDbCommand(szSQL, cnGlobal)
                    cmd2.ExecuteNonQuery()

                End If
            End If


        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' Runs the exporter through a generated export.bat in the working folder and waits for it. The
    ''' batch deletes err.txt, runs the quoted exporter with each non-empty argument quoted, then
    ''' appends %errorlevel% to err.txt. Because the file was deleted first, it holds only this
    ''' run's exit code, which LOADRESULT reads. The batch ends with pause, so WaitForExit returns
    ''' only after the console window is dismissed. Errors in writing or starting the batch show a
    ''' message and return normally.
    ''' </summary>
    Private Sub EsportaVersoTP(ByVal szPath As String, _
                         ByVal szArgs1 As String, _
                         ByVal szArgs2 As String, _
                         ByVal szArgs3 As String, _
                         ByVal szArgs4 As String, _
                         ByVal szArgs5 As String, _
                         ByVal szArgs6 As String, _
                         ByVal szArgs7 As String, _
                         Optional ByVal isMultiplo As Boolean = False)
        Try


            Dim sp As New Process

            ' In single mode every argument is appended through CreaParametro. Example: exporter X
            ' with arguments U and D yields "X" "U" "D". Multiple mode puts the literal
            ' MODE:MULTIPLO where szArgs2 would go, and szArgs2 is not used.
            If isMultiplo = False Then
                Dim szCommand As String
                szCommand = Chr(34) & szPath & Chr(34) & CreaParametro(szArgs1) & CreaParametro(szArgs2) & CreaParametro(szArgs3) & _
                  CreaParametro(szArgs4) & CreaParametro(szArgs5) & CreaParametro(szArgs6) & CreaParametro(szArgs7)
                ' The first echo only shows the code in the console. echo leaves errorlevel
                ' unchanged, so the next line still appends the exporter's exit code, followed by
                ' a space, to err.txt.
                System.IO.File.WriteAllText(szPathElaborazioni + "export.bat", "@echo off" & ControlChars.NewLine & "if exist" & CreaParametro(szPathElaborazioni & "err.txt") & " del" & CreaParametro(szPathElaborazioni + "err.txt") & ControlChars.NewLine & szCommand & ControlChars.NewLine & " echo %ERRORLEVEL% " & ControlChars.NewLine + "echo %errorlevel% >>" & CreaParametro(szPathElaborazioni & "err.txt") + ControlChars.NewLine + "pause ")
            Else
                Dim szCommand As String
                szCommand = Chr(34) & szPath & Chr(34) & CreaParametro(szArgs1) & "MODE:MULTIPLO" & _
                   CreaParametro(szArgs3) & CreaParametro(szArgs4) & CreaParametro(szArgs5) & _
                   CreaParametro(szArgs6) & CreaParametro(szArgs7)
                System.IO.File.WriteAllText(szPathElaborazioni + "export.bat", "@echo off" & ControlChars.NewLine & "if exist" & CreaParametro(szPathElaborazioni & "err.txt") & " del" & CreaParametro(szPathElaborazioni + "err.txt") & ControlChars.NewLine & szCommand & ControlChars.NewLine & " echo %ERRORLEVEL% " & ControlChars.NewLine + "echo %errorlevel% >>" & CreaParametro(szPathElaborazioni & "err.txt") + ControlChars.NewLine + "pause ")
            End If

            ' Started through the shell association for .bat files, which opens a console window
            ' that stays until pause is answered.
            sp.StartInfo = New System.Diagnostics.ProcessStartInfo(szPathElaborazioni + "export.bat")
            sp.Start()
            sp.WaitForExit()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Opens frmLog without blocking, with PathLog set to the working folder, where export2tp.log
    ''' and export2tp.err are written.
    ''' </summary>
    Private Sub OpenLog()
        Dim f As New frmLog
        f.PathLog = szPathElaborazioni
        f.Show()
    End Sub
    ''' <summary>
    ''' Empties export2tp.log and export2tp.err, creating them if absent, before each run; both
    ''' paths are then passed to the exporter as arguments.
    ''' </summary>
    Private Sub PulisciLog()
        Dim szNomePath As String
        szNomePath = szPathElaborazioni & "export2tp.log"
        System.IO.File.WriteAllText(szNomePath, "")
        szNomePath = szPathElaborazioni & "export2tp.err"
        System.IO.File.WriteAllText(szNomePath, "")
    End Sub
    ''' <summary>
    ''' Returns the value with a leading space and surrounding double quotes, so a path with spaces
    ''' stays one argument. An empty value returns "", so unused argument slots add nothing to the
    ''' command. Example: my file becomes a space, a quote, my file, a quote.
    ''' </summary>
    Private Function CreaParametro(ByVal szParam As String) As String
        If szParam <> "" Then
            CreaParametro = " " & Chr(34) & szParam & Chr(34)
        Else
            CreaParametro = ""
        End If
    End Function
    ''' <summary>
    ''' Callers pass a new collection each time, since names are appended to whatever it already
    ''' holds. ROOT1 to ROOT4 mark groups whose fields are written without a wrapper element. The
    ''' list equals CreaCollezioneA4AZ plus a final studio node.
    ''' </summary>
    Public Sub CreaCollezioneA2DB(ByRef cllNod As Collection)
        'GENERALE
        cllNod.Add("ROOT1")
        'UFFICI
        cllNod.Add("filiale")
        cllNod.Add("sede")
        'INDIRIZZI RECAPITI
        cllNod.Add("ROOT2")
        cllNod.Add("nazione")
        'RESIDENZE TP
        cllNod.Add("ROOT3")
        'FISICO
        cllNod.Add("nascita")
        'LEGALE
        cllNod.Add("residenza")
        'Domicilio
        cllNod.Add("domicilio")
        cllNod.Add("sedelegale")
        cllNod.Add("corrispondenza")
        cllNod.Add("ROOT4")
        cllNod.Add("studio")

    End Sub

    ''' <summary>
    ''' Same order as CreaCollezioneA2DB without the studio node. The per-owner export uses it for
    ''' both the Anagrafica rows and the Dipendenti rows.
    ''' </summary>
    Public Sub CreaCollezioneA4AZ(ByRef cllNod As Collection)
        'GENERALE
        cllNod.Add("ROOT1")
        'UFFICI
        cllNod.Add("filiale")
        cllNod.Add("sede")
        'INDIRIZZI RECAPITI
        cllNod.Add("ROOT2")
        cllNod.Add("nazione")
        'RESIDENZE TP
        cllNod.Add("ROOT3")
        'FISICO
        cllNod.Add("nascita")
        'LEGALE
        cllNod.Add("residenza")
        'Domicilio
        cllNod.Add("domicilio")
        cllNod.Add("sedelegale")
        cllNod.Add("corrispondenza")
        cllNod.Add("ROOT4")

    End Sub
    ''' <summary>
    ''' Turns a raw column value into the text written for one map row. When IsStudio is False,
    ''' three column names, compared case-insensitively, are overridden first: sesso becomes * when
    ''' the row's IsFisicaGiuridica is False, codicefiscale loses its spaces, and categoria becomes
    ''' 2. Then TIPO_DATO decides: DATA and an empty type pass the text through, VARCHAR is cut to
    ''' LUNGHEZZA characters when that is above zero, and any other type yields "". Example:
    ''' VARCHAR, 5, ABCDEFGH gives ABCDE; a shorter value comes back whole.
    ''' </summary>
    Public Function RestituisciValoreCampo_DB(ByVal szValore As String, ByVal szTipoDato As String, ByVal iLunghezza As Integer, ByVal cDb As String, ByVal row As DataRow, ByVal IsStudio As Boolean) As String
        Try
            If IsStudio = False Then
                Select Case cDb.ToLower()
                    Case "sesso"
                        ' Needs an IsFisicaGiuridica column in the row; when it is missing the
                        ' lookup throws, and the Catch shows a message box and returns an empty
                        ' string.
                        If row("IsFisicaGiuridica") = False Then
                            szValore = "*"
                        End If
                    Case "codicefiscale"
                        szValore = szValore.Replace(" ", "")
                    Case "categoria"
                        szValore = "2"
                End Select
            End If



            Select Case szTipoDato
                Case "DATA"
                    RestituisciValoreCampo_DB = szValore
                Case "VARCHAR"
                    If iLunghezza > 0 Then
                        RestituisciValoreCampo_DB = Mid(szValore, 1, iLunghezza)
                    Else
                        RestituisciValoreCampo_DB = szValore
                    End If
                Case ""
                    RestituisciValoreCampo_DB = szValore
                Case Else
                    RestituisciValoreCampo_DB = ""
            End Select
        Catch ex As Exception
            MsgBox(ex.Message)
            RestituisciValoreCampo_DB = ""
        End Try
    End Function

    ''' <summary>
    ''' Writes a guide with fixed values only: application name, version and format. It returns the
    ''' guide's name ByRef without a folder. The name is built from the clock like the data file's,
    ''' with the prefix A2DB_Guida_, and both files go to ANAG\.
    ''' </summary>
    Public Sub Crea_XML_Guida_ANAGRAFICA2DB(ByRef szNomeFileXML As String)


        szNomeFileXML = Now().ToString()
        PulisciNomeFileXML(szNomeFileXML)
        szNomeFileXML = "A2DB_Guida_" & szNomeFileXML & ".xml"

        Dim myXmlTextWriter As XmlTextWriter
        myXmlTextWriter = New XmlTextWriter(szPathElaborazioni & "ANAG\" & szNomeFileXML, UTF8)
        myXmlTextWriter.Formatting = Formatting.Indented
        myXmlTextWriter.WriteStartDocument()
        myXmlTextWriter.WriteStartElement("EXPORT2TP")

        myXmlTextWriter.WriteStartAttribute("", "DESC", "")
        myXmlTextWriter.WriteString("Esportazione Anagrafiche Aziende")
        myXmlTextWriter.WriteEndAttribute()

        myXmlTextWriter.WriteElementString("APPLICAZIONE", "ANAGRAFICA2DB")

        myXmlTextWriter.WriteElementString("VER", "00002")
        myXmlTextWriter.WriteElementString("re_sigla_start", "LEGAL")
        myXmlTextWriter.WriteElementString("re_sigla_gruppo_applicativi", "SERVER")
        myXmlTextWriter.WriteElementString("re_sigla_procedura", "LEGAL")
        myXmlTextWriter.WriteElementString("formato_anagrafiche", "XML")
        ' WriteEndDocument closes the still-open EXPORT2TP element before Close flushes the file.
        myXmlTextWriter.WriteEndDocument()

        myXmlTextWriter.Close()

    End Sub

    ''' <summary>
    ''' Runs the studio export, then deletes every file left in ANAG\ whether or not the export
    ''' succeeded, so generated data and guide files do not accumulate.
    ''' </summary>
    Private Sub cmdA2db_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdA2db.Click


        If szPathDB = "" Then
            MessageBox.Show("Legal System non è presente", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Crea_Xml_ANAGRAFICA2DB()
        PulisciDirettorioElaborati("ANAG\")


    End Sub

  
#End Region

#Region "Esportazione Anagrafiche Aziende"


    ''' <summary>
    ''' Builds the data file for one owner, where ID_PROP is an Utenti id, and returns its name
    ''' without a folder. It returns "" when nothing matches or an error occurs. Two sets go in:
    ''' Anagrafica rows linked through R_AnagraficheProprietari_TP, and non-studio Utenti rows
    ''' linked through R_UtentiProprietari_TP. Both sets are filtered by the state taken from
    ''' itmAnag, so a combo item must be selected first. Anagrafica rows get bp031_tipoanagrafica 2,
    ''' while user rows copy their own column.
    ''' </summary>
    Public Function Crea_Xml_ANAGRAFICA4AZIENDE(ByVal ID_PROP As Long) As String

        Try
            Dim rowAnagrafica As DataRow
            Dim cllNodi As New Collection
            Dim cmd As OleDbCommand
            Dim rds As OleDbDataReader
            Dim szValore As String = ""
            Dim dstTeamportal As DataSet
            Dim szSQL, szNomeFile, szPathfileXMLGuida, szPathFileXML As String

            szNomeFile = Now().ToString()
            szNomeFile = Now().ToString()
            PulisciNomeFileXML(szNomeFile)
            szNomeFile = "A4AZ_" & szNomeFile & ".xml"

            CreaCollezioneA4AZ(cllNodi)
            ' Set before any query, so the early exit and the Catch both return an empty name.
            Crea_Xml_ANAGRAFICA4AZIENDE = ""
            dstTeamportal = New DataSet()

            If EDITION = 1 Then
                'SQL
                Dim cnGlobal As New SqlConnection
                cnGlobal.ConnectionString = cnGlobalSQL.ConnectionString
                cnGlobal.Open()

                Dim d1 As SqlDataAdapter
                ' Each Anagrafica row is left-joined to RecapitiUlteriori. An Anagrafica with
                ' several extra contact rows therefore appears once per contact row, and one with
                ' none still appears with null contact columns. Rows also need a fiscal code or a
                ' VAT number.
                szSQL = "SELECT * FROM (Anagrafica LEFT JOIN RecapitiUlteriori ON Anagrafica.ID_Ana = RecapitiUlteriori.R_IdAnagrafica) INNER JOIN R_AnagraficheProprietari_TP ON Anagrafica.ID_Ana = R_AnagraficheProprietari_TP.R_Id_ana" & _
                " WHERE R_AnagraficheProprietari_TP.StatoTP=" & itmAnag.Valore & " AND R_AnagraficheProprietari_TP.R_Id_Prop=" & ID_PROP & " AND (CodiceFiscale<>'' OR PartitaIva<>'')"

                d1 = New SqlDataAdapter(szSQL, cnGlobal)
                d1.Fill(dstTeamportal, "Anagrafica")
                d1.Dispose()
                ' The connection is closed before the second fill. SqlDataAdapter.Fill opens a
                ' closed connection itself and closes it again when done.
                cnGlobal.Close()

                'CARICO GLI UTENTI

                szSQL = "SELECT ConfigGenerale.Indirizzo, ConfigGenerale.Citta, ConfigGenerale.Prov, ConfigGenerale.CAP, ConfigGenerale.Telefono, ConfigGenerale.Fax, Utenti.* " & _
                "FROM ConfigGenerale, Utenti INNER JOIN R_UtentiProprietari_TP ON Utenti.ID_Utente = R_UtentiProprietari_TP.R_Id_Ute"

                ' Users come with the ConfigGenerale address columns attached through a cross
                ' join, as in the studio export, and must not be studio users.
                szSQL += " WHERE IsSTUDIO='false' AND R_UtentiProprietari_TP.R_Id_Prop=" & ID_PROP & " AND R_UtentiProprietari_TP.StatoTP=" & itmAnag.Valore & " AND (CF<>'' OR PIva<>'')"


                Dim d2 As SqlDataAdapter
                d2 = New SqlDataAdapter(szSQL, cnGlobal)
                d2.Fill(dstTeamportal, "Dipendenti")
                d2.Dispose()

            Else
                'ACCESS
                Dim cnGlobal As New OleDbConnection
                cnGlobal.ConnectionString = Me.cnGlobal.ConnectionString
                cnGlobal.Open()

                Dim d1 As OleDbDataAdapter
                szSQL = "SELECT * FROM (Anagrafica LEFT JOIN RecapitiUlteriori ON Anagrafica.ID_Ana = RecapitiUlteriori.R_IdAnagrafica) INNER JOIN R_AnagraficheProprietari_TP ON Anagrafica.ID_Ana = R_AnagraficheProprietari_TP.R_Id_ana" & _
                " WHERE R_AnagraficheProprietari_TP.StatoTP=" & itmAnag.Valore & " AND R_AnagraficheProprietari_TP.R_Id_Prop=" & ID_PROP & " AND (CodiceFiscale<>'' OR PartitaIva<>'')"


                d1 = New OleDbDataAdapter(szSQL, Me.cnGlobal)
                d1.Fill(dstTeamportal, "Anagrafica")
                d1.Dispose()
                'CARICO GLI UTENTI

                szSQL = "SELECT ConfigGenerale.Indirizzo, ConfigGenerale.Citta, ConfigGenerale.Prov, ConfigGenerale.CAP, ConfigGenerale.Telefono, ConfigGenerale.Fax, Utenti.* " & _
                "FROM ConfigGenerale, Utenti INNER JOIN R_UtentiProprietari_TP ON Utenti.ID_Utente = R_UtentiProprietari_TP.R_Id_Ute"

                szSQL += " WHERE IsSTUDIO=false AND R_UtentiProprietari_TP.R_Id_Prop=" & ID_PROP & " AND R_UtentiProprietari_TP.StatoTP=" & itmAnag.Valore & " AND (CF<>'' OR PIva<>'')"

                Dim d2 As OleDbDataAdapter
                d2 = New OleDbDataAdapter(szSQL, cnGlobal)
                d2.Fill(dstTeamportal, "Dipendenti")
                d2.Dispose()

                cnGlobal.Close()

            End If

            ' Returns the empty name without writing a file only when both sets are empty; one
            ' non-empty set is enough to produce a file.
            If dstTeamportal.Tables("Anagrafica").Rows.Count = 0 And dstTeamportal.Tables("Dipendenti").Rows.Count = 0 Then
                Exit Function
            End If

            Dim wr As New XmlTextWriter(szPathElaborazioni & "ANAG\" + szNomeFile, UTF8)
            wr.Formatting = Formatting.Indented
            wr.WriteStartDocument()
            wr.WriteStartElement("ANAGRAFICHE")

            wr.WriteStartAttribute("", "DESC", "")
            wr.WriteString("Esportazione Anagrafiche clienti/fornitori/dipendenti")
            wr.WriteEndAttribute()
            wr.WriteElementString("VER", "00001")

            'ANAGRAFICA
            For Each rowAnagrafica In dstTeamportal.Tables("Anagrafica").Rows

                wr.WriteStartElement("anagrafica")
                For i As Short = 1 To cllNodi.Count

                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteStartElement(cllNodi(i))
                    End If

                    cmd = New OleDbCommand("SELECT * FROM XML_Tracciato_A4Aziende WHERE Nodo=" & "'" & cllNodi(i) & "'" & " ORDER by NUMEROCAMPO", cn)
                    rds = cmd.ExecuteReader()

                    ' Declared outside the While, but every branch assigns it, so no value carries
                    ' over from one map row to the next.
                    Dim szValoreDefinitivo As String = ""
                    While rds.Read
                        ' A map row for bp031_tipoanagrafica, in any letter case, gets the fixed
                        ' value 2 without reading the data row.
                        If rds.Item("CAMPO_DB").ToString.ToLower = "bp031_tipoanagrafica" Then
                            szValoreDefinitivo = "2"
                        Else

                            If rds.Item("CAMPO_DB").ToString = "" Then
                                szValoreDefinitivo = ""
                            Else
                                If rowAnagrafica.Item(rds.Item("CAMPO_DB")) Is DBNull.Value Then
                                    szValore = ""
                                Else
                                    szValore = rowAnagrafica(rds.Item("CAMPO_DB").ToString)
                                End If
                                szValoreDefinitivo = RestituisciValoreCampo_DB(szValore, rds.Item("TIPO_DATO").ToString, rds.Item("LUNGHEZZA"), rds.Item("CAMPO_DB").ToString, rowAnagrafica, False)
                            End If
                        End If
                        wr.WriteElementString(rds.Item("TAGXML").ToString, szValoreDefinitivo)
                    End While
                    rds.Close()
                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteEndElement()
                    End If
                Next
                wr.WriteEndElement()

            Next

            'UTENTI

            For Each rowAnagrafica In dstTeamportal.Tables("Dipendenti").Rows

                wr.WriteStartElement("anagrafica")

                For i As Short = 1 To cllNodi.Count

                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteStartElement(cllNodi(i))
                    End If

                    cmd = New OleDbCommand("SELECT * FROM XML_Tracciato_A4Aziende_Utenti WHERE Nodo=" & "'" & cllNodi(i) & "'" & " ORDER by NUMEROCAMPO", cn)
                    rds = cmd.ExecuteReader()

                    Dim szValoreDefinitivo As String = ""
                    While rds.Read

                        If rds.Item("CAMPO_DB").ToString.ToLower = "bp031_tipoanagrafica" Then
                            ' User rows copy bp031_tipoanagrafica from Utenti; the column arrives
                            ' through Utenti.* in the user query.
                            szValoreDefinitivo = rowAnagrafica("bp031_tipoanagrafica")
                        Else
                            If rds.Item("CAMPO_DB").ToString = "" Then
                                szValoreDefinitivo = ""
                            Else
                                If rowAnagrafica.Item(rds.Item("CAMPO_DB")) Is DBNull.Value Then
                                    szValore = ""
                                Else
                                    szValore = rowAnagrafica(rds.Item("CAMPO_DB").ToString)
                                End If
                                szValoreDefinitivo = RestituisciValoreCampo_DB(szValore, rds.Item("TIPO_DATO").ToString, rds.Item("LUNGHEZZA"), rds.Item("CAMPO_DB").ToString, rowAnagrafica, False)
                            End If
                        End If

                        wr.WriteElementString(rds.Item("TAGXML").ToString, szValoreDefinitivo)
                    End While
                    rds.Close()
                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteEndElement()
                    End If
                Next
                wr.WriteEndElement()

            Next


            wr.WriteEndDocument()
            wr.Close()

            ' Set only after the writer is closed, so the caller receives a name only for a
            ' completed file.
            Crea_Xml_ANAGRAFICA4AZIENDE = szNomeFile

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Writes the guide for one owner and returns the file name ByRef without folder. A null CF or
    ''' Piva is written empty; Id_Utente is written as it converts. TIPO_OPERAZIONE receives
    ''' the combo text, such as INSERISCI.
    ''' </summary>
    Public Sub Crea_XML_Guida_ANAGRAFICA4AZIENDE(ByRef szNomeFileXML As String, ByVal szTipo_Op As String, ByVal cllUte As Collection)


        ' The name is built from the clock with the prefix A4AZ_Guida_; the data file written next
        ' gets A4AZ_ and its own clock reading.
        szNomeFileXML = Now().ToString()

        PulisciNomeFileXML(szNomeFileXML)
        szNomeFileXML = "A4AZ_Guida_" & szNomeFileXML & ".xml"

        Dim myXmlTextWriter As XmlTextWriter
        myXmlTextWriter = New XmlTextWriter(szPathElaborazioni & "ANAG\" & szNomeFileXML, UTF8)
        myXmlTextWriter.Formatting = Formatting.Indented
        myXmlTextWriter.WriteStartDocument()
        myXmlTextWriter.WriteStartElement("EXPORT2TP")

        myXmlTextWriter.WriteStartAttribute("", "DESC", "")
        myXmlTextWriter.WriteString("Esportazione Anagrafiche clienti/fornitori/dipendenti")
        myXmlTextWriter.WriteEndAttribute()

        myXmlTextWriter.WriteElementString("APPLICAZIONE", "ANAGRAFICA4AZIENDE")

        myXmlTextWriter.WriteElementString("VER", "00001")
        ' The caller passes the combo text, which is the selected Item's Nome through
        ' Item.ToString.
        myXmlTextWriter.WriteElementString("TIPO_OPERAZIONE", szTipo_Op)
        myXmlTextWriter.WriteStartElement("DATI")

        ' cllUte is keyed Id_Utente, CF and Piva. Collection keys ignore letter case, so Piva here
        ' and ID_utente in the caller both resolve.
        If cllUte("CF") Is DBNull.Value Then
            myXmlTextWriter.WriteElementString("re_codfis_azienda", "")
        Else
            myXmlTextWriter.WriteElementString("re_codfis_azienda", cllUte("CF"))
        End If
        myXmlTextWriter.WriteElementString("re_piva_azienda", cllUte("Piva").ToString)
        myXmlTextWriter.WriteElementString("re_cod_azienda", cllUte("Id_Utente"))
        myXmlTextWriter.WriteElementString("re_sigla_start", "LEGAL")
        myXmlTextWriter.WriteElementString("re_sigla_gruppo_applicativi", "SERVER")
        myXmlTextWriter.WriteElementString("re_sigla_procedura", "LEGAL")
        myXmlTextWriter.WriteElementString("formato_anagrafiche", "XML")
        myXmlTextWriter.WriteElementString("crea_aziendaclifor", "True")

        ' WriteEndDocument closes DATI and EXPORT2TP together.
        myXmlTextWriter.WriteEndDocument()

        myXmlTextWriter.Close()


    End Sub

#End Region


    ''' <summary>
    ''' Setup order matters. The data connection and EDITION come first because szPathDB is read by
    ''' edition, then the combos are filled, and the XMLPortal.mdb connection is opened last. When
    ''' ApriConnessione fails, nothing else runs, so szPathElaborazioni stays Nothing, the combos
    ''' stay empty and cn is never opened.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            If ApriConnessione() = True Then


                If EDITION = 0 Then
                    szPathDB = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Startup\", "PathMDB", "")
                Else
                    szPathDB = Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Startup\", "PathExe", "")
                End If

                szPathElaborazioni = Application.StartupPath & "\Elaborati\"

                Load_TipiCaricamento()
                Load_TipiCaricamentoDoc()
                Load_TipiCaricamentoPrat()
                OpenXMLPortalConnection()
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Each item's Valore is the StatoTP state the per-owner export selects. Its name is what the
    ''' combo shows and what the guide receives as TIPO_OPERAZIONE.
    ''' </summary>
    Private Sub Load_TipiCaricamento()
        cmbTipoCaricamento.Items.Add(New Item("INSERISCI", 1))
        cmbTipoCaricamento.Items.Add(New Item("RICARICA", 2))
        cmbTipoCaricamento.Items.Add(New Item("RIMUOVI", 3))
    End Sub

    ''' <summary>
    ''' Only INSERISCI_FASCICOLI, with value 1, starts an export in cmdExpPrat_Click; Valore also
    ''' chooses the ExportToWeb update after a successful run.
    ''' </summary>
    Private Sub Load_TipiCaricamentoPrat()
        cmbCaricamentoPrat.Items.Add(New Item("INSERISCI_FASCICOLI", 1))
        cmbCaricamentoPrat.Items.Add(New Item("RIMUOVI_FASCICOLI", 2))
    End Sub
    ''' <summary>
    ''' Values 1 to 3 are the Pub_TeamPortal states of the documents to send. Value 4 routes
    ''' cmdExpDoc_Click to the category export instead.
    ''' </summary>
    Private Sub Load_TipiCaricamentoDoc()
        cmbTipoCaricaDoc.Items.Add(New Item("INSERISCI", 1))
        cmbTipoCaricaDoc.Items.Add(New Item("SOVRASCRIVI", 2))
        cmbTipoCaricaDoc.Items.Add(New Item("RIMUOVI", 3))
        cmbTipoCaricaDoc.Items.Add(New Item("INSERISCI_TIPIDOC", 4))
    End Sub
#Region "SERVIZI DOCUMENTALI"
    ''' <summary>
    ''' Combo entry pairing a display name with a numeric code. ToString returns Nome, so the combo
    ''' shows the name and its Text returns it, while the handlers keep the whole item to read
    ''' Valore.
    ''' </summary>
    Private Class Item
        Public Nome As String
        Public Valore As Integer
        Public Sub New(ByVal name As String, ByVal value As Integer)
            Me.Nome = name : Me.Valore = value
        End Sub
        Public Overrides Function ToString() As String
            Return Nome
        End Function
    End Class

#End Region

    ''' <summary>
    ''' Removes spaces, slashes, dots and colons in place, so clock text can be used in a file name.
    ''' Example: a b/c.d:e becomes abcde. Any other characters the current culture puts into
    ''' Now.ToString() stay. Because dots go too, a document name such as report.pdf appended to the
    ''' clock text becomes reportpdf before .xml is added.
    ''' </summary>
    Private Sub PulisciNomeFileXML(ByRef szNomeFile As String)
        szNomeFile = szNomeFile.Replace(" ", "")
        szNomeFile = szNomeFile.Replace("/", "")
        szNomeFile = szNomeFile.Replace(".", "")
        szNomeFile = szNomeFile.Replace(":", "")
    End Sub
    ''' <summary>
    ''' Writes an EXPORT2TP file in the SD folder with an empty TIPO_OPERAZIONE and one DATI element
    ''' per Documenti row whose Pub_TeamPortal is 1. It loops over the node names in cllNodi and the
    ''' XML_Tracciato_SD map, as the anagrafica exports do. It reloads the settings at the end but
    ''' starts no exporter.
    ''' </summary>
    Public Sub Crea_Xml_SD()
        Try
            Dim rowDocumento As DataRow
            Dim cllNodi As Collection
            Dim cmd As OleDbCommand
            Dim rds As OleDbDataReader
            Dim szValore As String = ""
            Dim dstTeamportal As DataSet
            Dim szSQL, szNomeFile, szPathfileXMLGuida, szPathFileXML As String

            szNomeFile = Now().ToString()
            szNomeFile = Now().ToString()
            PulisciNomeFileXML(szNomeFile)
            szNomeFile = "SD_" & szNomeFile & ".xml"

            cllNodi = New Collection()

            Dim wr As New XmlTextWriter(szPathElaborazioni & "SD\ " + szNomeFile, UTF8)
            wr.Formatting = Formatting.Indented
            wr.WriteStartDocument()
            wr.WriteStartElement("EXPORT2TP")

            wr.WriteStartAttribute("", "DESC", "")
            wr.WriteString("Esportazione verso Servizi Documentali")
            wr.WriteEndAttribute()
            wr.WriteElementString("VER", "00001")
            wr.WriteElementString("TIPO_OPERAZIONE", "")

            dstTeamportal = New DataSet()
            If EDITION = 1 Then
                szSQL = "SELECT * FROM Documenti WHERE Pub_TeamPortal=1"
                Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
                adapter.Fill(dstTeamportal, "Documenti")
            Else
                szSQL = "SELECT * FROM Documenti WHERE Pub_TeamPortal=1"
                Dim adapter As New OleDbDataAdapter(szSQL, cnGlobal)
                adapter.Fill(dstTeamportal, "Documenti")
            End If

            For Each rowDocumento In dstTeamportal.Tables("Documenti").Rows
                wr.WriteStartElement("DATI")
                For i As Short = 1 To cllNodi.Count
                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteStartElement(cllNodi(i))
                    End If

                    cmd = New OleDbCommand("SELECT * FROM XML_Tracciato_SD WHERE Nodo=" & "'" & cllNodi(i) & "'" & " ORDER by NUMEROCAMPO", cn)
                    rds = cmd.ExecuteReader()

                    While rds.Read
                        Dim szValoreDefinitivo As String = ""
                        If rds.Item("CAMPO_DB").ToString = "" Then
                            szValoreDefinitivo = ""
                        Else
                            If rowDocumento.Item(rds.Item("CAMPO_DB")) Is DBNull.Value Then
                                szValore = ""
                            Else
                                szValore = rowDocumento(rds.Item("CAMPO_DB").ToString)
                            End If
                            szValoreDefinitivo = RestituisciValoreCampo_DB(szValore, rds.Item("TIPO_DATO").ToString, rds.Item("LUNGHEZZA"), rds.Item("CAMPO_DB").ToString, rowDocumento, False)
                        End If
                        wr.WriteElementString(rds.Item("TAGXML").ToString, szValoreDefinitivo)
                    End While
                    rds.Close()
                    If cllNodi(i).ToString.Contains("ROOT") = False Then
                        wr.WriteEndElement()
                    End If
                Next
                wr.WriteEndElement()

            Next
            wr.WriteEndDocument()
            wr.Close()
            CaricaSettings()

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub
   

#Region "DOCUMENTI SD"
    ''' <summary>
    ''' For each document at the chosen Pub_TeamPortal state, copies the template
    ''' SD_ServiziDocumentali.xml and the document file into SD\ and fills the template's fields. It
    ''' then runs the exporter on that pair and, on exit code 0, moves that document's state.
    ''' </summary>
    Private Sub Crea_Xml_SD_DOCUMENTI()
        Dim szDocumento As String
        ' This first clock text is replaced for each document; it matters to the Catch only when
        ' the failure comes before the first row.
        Dim szNomeFile As String = Now.ToString()
        Dim szDirDestinazione As String = szPathElaborazioni & "SD\"
       
        Try
            Dim rowDocumento As DataRow
            Dim dstTeamportal As DataSet

            Dim xmlDOC As New XmlDocument
            Dim xmlNode As XmlNode

            dstTeamportal = New DataSet()


            ' Each document is joined to its practice, the practice's Contab user and its client
            ' Anagrafica, so a document missing any of these is not sent. Rows are chosen by the
            ' Pub_TeamPortal value of the selected operation, 1 to 3.
            If EDITION = 1 Then
                'SQL

                Dim szSQL As String = "SELECT Utenti.ID_Utente, Utenti.NomeUtente, Utenti.NomeEsteso, Utenti.Password, Utenti.CF, Utenti.PIva,Utenti.bp031_tipoanagrafica, Pratica.ID_Pra, Pratica.Id_Contab, Documenti.Id, Documenti.Codice_Pra, Documenti.Titolo, Documenti.Posizione, " & _
                "Documenti.DataCreazione, Documenti.LabelCDROM, Documenti.IsMasterizzato, Documenti.IsCartella, Documenti.ID_Fattura, Documenti.Categoria, " & _
                "Documenti.EntryIdOutlook, Documenti.Pub_TeamPortal ,Anagrafica.id_ana, Anagrafica.Cognome, Anagrafica.Nome, Anagrafica.PartitaIva, Anagrafica.CodiceFiscale  " & _
                " FROM Anagrafica INNER JOIN (Utenti INNER JOIN (Documenti INNER JOIN Pratica ON Documenti.Codice_Pra = Pratica.ID_Pra) ON Utenti.ID_Utente = Pratica.ID_Contab) ON " & _
                "Anagrafica.ID_Ana = Pratica.ID_Cliente" & _
                " WHERE Documenti.PUB_TeamPortal= " & operazione_Doc.Valore


                Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
                adapter.Fill(dstTeamportal, "Documenti")

                Dim custCB As SqlCommandBuilder = New SqlCommandBuilder(adapter)


            Else
                'ACCESS
                Dim szSQL As String = "SELECT  Utenti.ID_Utente, Utenti.NomeUtente, Utenti.NomeEsteso, Utenti.Password, Utenti.CF, Utenti.PIva,Utenti.bp031_tipoanagrafica, Pratica.ID_Pra, Pratica.Id_Contab, Documenti.Id, Documenti.Codice_Pra, Documenti.Titolo, Documenti.Posizione, " & _
                   "Documenti.DataCreazione, Documenti.LabelCDROM, Documenti.IsMasterizzato, Documenti.IsCartella, Documenti.ID_Fattura, Documenti.Categoria, " & _
                   "Documenti.EntryIdOutlook, Documenti.Pub_TeamPortal ,Anagrafica.id_ana, Anagrafica.Cognome, Anagrafica.Nome, Anagrafica.PartitaIva, Anagrafica.CodiceFiscale " & _
                   " FROM Anagrafica INNER JOIN (Utenti INNER JOIN (Documenti INNER JOIN Pratica ON Documenti.Codice_Pra = Pratica.ID_Pra) ON Utenti.ID_Utente = Pratica.ID_Contab) ON " & _
                   "Anagrafica.ID_Ana = Pratica.ID_Cliente" & _
                   " WHERE Documenti.PUB_TeamPortal= " & operazione_Doc.Valore

                Dim adapter As New OleDbDataAdapter(szSQL, cnGlobal)
                adapter.Fill(dstTeamportal, "Documenti")

                Dim custCB As OleDbCommandBuilder = New OleDbCommandBuilder(adapter)

            End If
            If dstTeamportal.Tables("Documenti").Rows.Count = 0 Then
                MessageBox.Show("Nessun documento da esportare", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If


            For Each rowDocumento In dstTeamportal.Tables("Documenti").Rows


                '1. copio il file Guida in C:Elaborati\SD
                szNomeFile = Now.ToString() & "_" & Path.GetFileName(rowDocumento("Posizione"))
                PulisciNomeFileXML(szNomeFile)
                szNomeFile = szPathElaborazioni & "SD\SD_" & szNomeFile & ".xml"
                'nomefile SD_FileExpXX.xml
                FileCopy(szPathElaborazioni & "SD_ServiziDocumentali.xml", szNomeFile)
                'in nomefile ci copio il documento
                szDocumento = szPathElaborazioni & "SD\" & Path.GetFileName(rowDocumento("Posizione"))
                ' The document is copied next to its data file under its own name. AllDialogs
                ' shows progress and error dialogs, and with DoNothing a user cancel raises no
                ' exception, so processing continues.
                My.Computer.FileSystem.CopyFile(CStr(rowDocumento("Posizione")), szDocumento, _
                 Microsoft.VisualBasic.FileIO.UIOption.AllDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                ' Each SelectSingleNode below must find its path in the template. A missing node
                ' returns Nothing, so the assignment throws, and the Catch deletes this document's
                ' pair and ends the whole run.
                xmlDOC.Load(szNomeFile)

                'modifico FileExpXX.xml
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/TIPO_OPERAZIONE")
                ' Operation name from the combo item, such as INSERISCI or SOVRASCRIVI.
                xmlNode.InnerText = operazione_Doc.Nome.ToString()

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_descrizione")
                xmlNode.InnerText = rowDocumento("Titolo").ToString()

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_data_creazione_documento")
                xmlNode.InnerText = rowDocumento("DataCreazione").ToString()

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_numero_documento")
                xmlNode.InnerText = rowDocumento("id")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_tipodoc")
                xmlNode.InnerText = rowDocumento("Categoria").ToString()

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_proprietaria_id_bp003/sd001_re_cod_azienda")
                xmlNode.InnerText = rowDocumento("id_ana").ToString


                ' The client's fiscal code has its spaces removed; the VAT number below is written
                ' as stored.
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_proprietaria_id_bp003/sd001_re_codfis_azienda")
                xmlNode.InnerText = Replace(rowDocumento("codicefiscale").ToString, " ", "")


                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_proprietaria_id_bp003/sd001_re_piva_azienda")
                xmlNode.InnerText = rowDocumento("partitaiva").ToString

                'GRUPPO ANAGRAFICA----------------------------------------------------------
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_proprietaria_id_bp003/gruppo_anag")
                ' The document id is passed as idDoc. False reads owners from Anagrafica, and True
                ' below reads them from Utenti.
                Crea_SD_Gruppi_ANAG(xmlDOC, xmlNode, CLng(rowDocumento("id")), False)

                ' Fiscal year, month and day record the moment of export, not the document's
                ' DataCreazione; re_mensilita repeats the month.
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_anno_fiscale")
                xmlNode.InnerText = Now.Year.ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_mese_fiscale")
                xmlNode.InnerText = Now.Month.ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_mensilita")
                xmlNode.InnerText = Now.Month.ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_giorno_fiscale")
                xmlNode.InnerText = Now.Day.ToString


                ' The recipient block depends on a license column in Settings. When it is set, the
                ' block gets the Contab user's codes and that user's owner group. Otherwise
                ' RemoveAll strips the element of its children and attributes, but the element
                ' itself stays in the file.
                If LoadLicense("L5014") Then
                    'SE LICENZA MODULO TUTELA--------------------------
                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_destinataria_id_bp003/re_codfis")
                    xmlNode.InnerText = Replace(rowDocumento("cf").ToString, " ", "")


                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_destinataria_id_bp003/re_piva")
                    xmlNode.InnerText = Replace(rowDocumento("PIva").ToString, " ", "")

                    'GRUPPO ANAGRAFICA----------------------------------------------------------
                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_destinataria_id_bp003/gruppo_anag")
                    Crea_SD_Gruppi_ANAG(xmlDOC, xmlNode, CLng(rowDocumento("id")), True)

                    '--------------------------------------------------------------------------

                Else

                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_azienda_destinataria_id_bp003")
                    xmlNode.RemoveAll()

                End If


                ' tipo_fascicolo is fixed at 1, and sd001_re_idfascicolo carries Codice_Pra,
                ' linking the document to its practice.
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/tipo_fascicolo")
                xmlNode.InnerText = "1"
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI/sd001_re_idfascicolo")
                xmlNode.InnerText = rowDocumento("codice_pra")



                ' Saved over the copied template before the exporter runs, since the exporter
                ' reads it from disk.
                xmlDOC.Save(szNomeFile)

            '4. Connessione a exportatore passando XX
            CaricaSettings()
            PulisciLog()

            ' Here the copied document takes the data-file slot and the filled template takes the
            ' guide slot.
            EsportaVersoTP(szExe, szHttp, szDocumento, szNomeFile, szPathElaborazioni + "export2tp.log", szPathElaborazioni + "export2tp.err", "", "", False)


            ' Success moves only this document: state 1 or 2 becomes 4, and 3 becomes 0. The WHERE
            ' also requires the old state, so a row already moved is left alone. The success
            ' message appears once for each exported document.
            If LOADRESULT() = "0" Then
                'aggiorno pub_teamportal da 1 a 4,da 2 a 4, da 3 a 0
                Dim szSQL As String
                szSQL = ""
                Select Case operazione_Doc.Valore
                    Case 1
                        szSQL = "UPDATE Documenti SET Pub_TeamPortal=4 WHERE Pub_TeamPortal=1 AND Id=@Id"
                    Case 2
                        szSQL = "UPDATE Documenti SET Pub_TeamPortal=4 WHERE Pub_TeamPortal=2 AND Id=@Id"
                    Case 3
                        szSQL = "UPDATE Documenti SET Pub_TeamPortal=0 WHERE Pub_TeamPortal=3 AND Id=@Id"

                End Select

                If EDITION = 1 Then
                    ' Parameterized by Id. OleDb ignores the @Id name and binds by position, which
                    ' works here because there is a single parameter.
                    Dim cmd As New SqlCommand(szSQL, cnGlobalSQL)
                    cmd.Parameters.AddWithValue("@Id", rowDocumento("id"))
                    cmd.ExecuteNonQuery()
                Else
                    Dim cmd As New OleDbCommand(szSQL, cnGlobal)
                    cmd.Parameters.AddWithValue("@Id", rowDocumento("id"))
                    cmd.ExecuteNonQuery()
                End If

                MessageBox.Show("Esportazione Documenti effettuata", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Next

        Catch ex As Exception
            ' Only the current document's data file and its copy are removed; documents exported
            ' before the failure keep their new state.
            MsgBox(ex.Message)
            If System.IO.File.Exists(szNomeFile) = True Then
                System.IO.File.Delete(szNomeFile)
                System.IO.File.Delete(szDocumento)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Adds one &lt;anag&gt; per owner of the document in R_ProprietariDocumenti whose fiscal code
    ''' is not empty, with fixed flags: SMS False, GM True, EMAIL False, under xmlNod, the
    ''' gruppo_anag node of the block being filled.
    ''' </summary>
    Private Sub Crea_SD_Gruppi_ANAG(ByRef xmlDocumento As XmlDocument, ByRef xmlNod As XmlNode, ByVal idDoc As Long, ByVal bUtenti As Boolean)

        ' A new DataSet per call, so owners of an earlier document never mix into this one.
        Dim listaSentenze As New DataSet
        Dim szSQL As String

        ' IsUtente tells which table R_IdOwner points to; the filter is written in each dialect's
        ' boolean form.
        If EDITION = 1 Then

            If bUtenti = True Then
                szSQL = "SELECT * FROM R_ProprietariDocumenti INNER JOIN Utenti ON R_ProprietariDocumenti.R_IdOwner = Utenti.ID_Utente WHERE R_idDoc= " & idDoc & " AND IsUtente='true'"
            Else
                szSQL = "SELECT * FROM R_ProprietariDocumenti INNER JOIN Anagrafica ON R_ProprietariDocumenti.R_IdOwner = Anagrafica.ID_Ana WHERE R_idDoc= " & idDoc & " AND IsUtente='False' "
            End If

            Dim adapterQ1 As New SqlDataAdapter(szSQL, cnGlobalSQL)

            adapterQ1.Fill(listaSentenze, "GRUPPO_ANAG")
        Else

            If bUtenti = True Then
                szSQL = "SELECT * FROM R_ProprietariDocumenti INNER JOIN Utenti ON R_ProprietariDocumenti.R_IdOwner = Utenti.ID_Utente WHERE R_idDoc= " & idDoc & " AND IsUtente=true "
            Else
                szSQL = "SELECT * FROM R_ProprietariDocumenti INNER JOIN Anagrafica ON R_ProprietariDocumenti.R_IdOwner = Anagrafica.ID_Ana WHERE R_idDoc= " & idDoc & " AND IsUtente=False "
            End If
            Dim adapter As New OleDbDataAdapter(szSQL, cnGlobal)
            adapter.Fill(listaSentenze, "GRUPPO_ANAG")

        End If

        For Each rowAnag As DataRow In listaSentenze.Tables("GRUPPO_ANAG").Rows
            Dim xmlNode As XmlNode

            If bUtenti = True Then
                ' User codes are copied as stored, while Anagrafica codes below have their spaces
                ' removed.
                If rowAnag("cf").ToString <> "" Then
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "anag", "")
                    ' AppendChild returns the appended node, so the four child elements go into
                    ' this new anag.
                    Dim xmlAnag As XmlNode = xmlNod.AppendChild(xmlNode)

                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_codfis", "")
                    xmlNode.InnerText = rowAnag("cf").ToString
                    xmlAnag.AppendChild(xmlNode)
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_SMS", "")
                    xmlNode.InnerText = "False"
                    xmlAnag.AppendChild(xmlNode)
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_GM", "")
                    xmlNode.InnerText = "True"
                    xmlAnag.AppendChild(xmlNode)
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_EMAIL", "")
                    xmlNode.InnerText = "False"
                    xmlAnag.AppendChild(xmlNode)
                End If

            Else
                If rowAnag("codicefiscale").ToString <> "" Then
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "anag", "")
                    Dim xmlAnag As XmlNode = xmlNod.AppendChild(xmlNode)

                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_codfis", "")
                    xmlNode.InnerText = Replace(rowAnag("codicefiscale").ToString, " ", "")
                    xmlAnag.AppendChild(xmlNode)
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_SMS", "")
                    xmlNode.InnerText = "False"
                    xmlAnag.AppendChild(xmlNode)
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_GM", "")
                    xmlNode.InnerText = "True"
                    xmlAnag.AppendChild(xmlNode)
                    xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_EMAIL", "")
                    xmlNode.InnerText = "False"
                    xmlAnag.AppendChild(xmlNode)
                End If

            End If
        Next
    End Sub


    ''' <summary>
    ''' Requires the license column L5012 and a chosen operation. Value 4 sends the category list,
    ''' and any other value runs the per-document export. SD\ is emptied afterwards in both cases.
    ''' </summary>
    Private Sub cmdExpDoc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExpDoc.Click
        If LoadLicense("L5012") = True Then
            If cmbTipoCaricaDoc.Text = "" Then
                MessageBox.Show("Selezionare il tipo di operazione", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            If operazione_Doc.Valore <> 4 Then
                Crea_Xml_SD_DOCUMENTI()
            Else
                Crea_XML_SD_Categorie()
            End If
            PulisciDirettorioElaborati("SD\")
        Else
            MessageBox.Show("Licenza non impostata", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)

        End If
    End Sub
  

    Private Sub cmbTipoCaricaDoc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoCaricaDoc.SelectedIndexChanged
        operazione_Doc = cmbTipoCaricaDoc.SelectedItem
    End Sub
    ''' <summary>
    ''' Sends the list of document categories. It copies the guide template SD_Guida_TipiDoc.xml and
    ''' the data template SD_TipiDoc.xml into SD\, appends one tipo_doc per CategorieDocumenti row
    ''' under DATI, and runs the exporter. It proceeds only when the table has more than one row;
    ''' with one row or none it returns without writing anything.
    ''' </summary>
    Private Sub Crea_XML_SD_Categorie()
        Dim szFileDati As String
        szFileDati = ""
        Try

            Dim xmlDOC As New XmlDocument
            Dim XmlNodeDati As XmlNode
            Dim xmlNode As XmlNode
            szFileDati = Now.ToString()
            PulisciNomeFileXML(szFileDati)
            Dim rowCategoria As DataRow
            Dim dstTeamportal As DataSet
            Dim szSQL As String
            dstTeamportal = New DataSet()

            szSQL = "SELECT * FROM CategorieDocumenti "
            If EDITION = 1 Then


                Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
                adapter.Fill(dstTeamportal, "CategorieDocumenti")
            Else
                Dim adapter As New OleDbDataAdapter(szSQL, cnGlobal)
                adapter.Fill(dstTeamportal, "CategorieDocumenti")
            End If
            If dstTeamportal.Tables("CategorieDocumenti").Rows.Count > 1 Then
                My.Computer.FileSystem.CopyFile(szPathElaborazioni + "SD_Guida_TipiDoc.xml", szPathElaborazioni & "SD\SD_Guida_TipiDoc.xml", _
                 Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing)
                ' The data file is named SD\SD_TipiDOC_ plus the cleaned clock text, while the
                ' guide keeps its fixed name.
                szFileDati = szPathElaborazioni & "SD\SD_TipiDOC_" & szFileDati & ".xml"
                FileCopy(szPathElaborazioni + "SD_TipiDoc.xml", szFileDati)
                xmlDOC.Load(szFileDati)
                ' Category elements are appended after whatever DATI already holds in the
                ' template.
                XmlNodeDati = xmlDOC.SelectSingleNode("//EXPORT2TP/DATI")
                For Each rowCategoria In dstTeamportal.Tables("CategorieDocumenti").Rows
                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "tipo_doc", "")
                    xmlNode.InnerText = rowCategoria("CATEGORIADOC")
                    XmlNodeDati.AppendChild(xmlNode)
                Next
            Else
                Exit Sub
            End If

            xmlDOC.Save(szFileDati)
            CaricaSettings()
            PulisciLog()
            EsportaVersoTP(szExe, szHttp, szFileDati, szPathElaborazioni + "SD\SD_Guida_TipiDoc.xml", szPathElaborazioni + "export2tp.log", szPathElaborazioni + "export2tp.err", "", "", False)
            MessageBox.Show("Esportazione Categorie effettuata", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MsgBox(ex.Message)
            If System.IO.File.Exists(szFileDati) = True Then
                System.IO.File.Delete(szFileDati)
            End If

        End Try


    End Sub
#End Region

    ''' <summary>
    ''' Runs the per-owner export once for each studio user. For each one it writes the guide,
    ''' builds the data file with Crea_Xml_ANAGRAFICA4AZIENDE, and runs the exporter when there is
    ''' data. On exit code 0 it moves that owner's link rows to their new state. ANAG\ is emptied at
    ''' the end of every iteration, so each owner's files are gone before the next owner starts.
    ''' </summary>
    Private Sub cmdA4Aziende_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdA4Aziende.Click

        If szPathDB = "" Then
            MessageBox.Show("Legal System non è presente", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If cmbTipoCaricamento.Text = "" Then
            MessageBox.Show("Selezionare il tipo di operazione", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Declared as Object so the same Read and Close calls reach either reader type through
        ' late binding.
        Dim rdsUtenti As Object

        If EDITION = 1 Then
            ' The parameter carries True; SqlClient binds @IsStudio by name and OleDb binds it by
            ' position.
            Dim custCMD As New SqlCommand("SELECT * FROM Utenti WHERE IsStudio=@IsStudio", cnGlobalSQL)
            custCMD.Parameters.AddWithValue("@IsStudio", True)
            rdsUtenti = custCMD.ExecuteReader()
        Else
            Dim custCMD As New OleDbCommand("SELECT * FROM Utenti WHERE IsStudio=@IsStudio", cnGlobal)
            custCMD.Parameters.AddWithValue("@IsStudio", True)
            rdsUtenti = custCMD.ExecuteReader()
        End If

        ' Each studio user gets its own keyed Collection, so the guide writer and the export can
        ' look fields up by name.
        Do While rdsUtenti.Read
            Dim cllUtenti As New Collection
            Dim szID_Prop, cf, piva, szNOMEFILE, szNOMEFILEGUIDA As String
            cllUtenti.Clear()
            cllUtenti.Add(rdsUtenti("Id_Utente"), "Id_Utente")
            cllUtenti.Add(rdsUtenti("CF"), "CF")
            cllUtenti.Add(rdsUtenti("Piva"), "Piva")
            szNOMEFILEGUIDA = ""

            ' The guide is written before it is known whether there is data; when there is none,
            ' the cleanup at the end of the iteration removes it.
            Crea_XML_Guida_ANAGRAFICA4AZIENDE(szNOMEFILEGUIDA, cmbTipoCaricamento.Text, cllUtenti)


            ' The studio user's Id_Utente becomes the owner filter for both link tables.
            szNOMEFILE = Crea_Xml_ANAGRAFICA4AZIENDE(cllUtenti("ID_utente"))

            ' Settings and logs are refreshed before the data check, so they are reset even for
            ' owners with nothing to send.
            CaricaSettings()
            PulisciLog()
            If szNOMEFILE <> "" Then

                EsportaVersoTP(szExe, szHttp, szPathElaborazioni & "ANAG\" + szNOMEFILE, szPathElaborazioni & "ANAG\" + szNOMEFILEGUIDA, szPathElaborazioni + "export2tp.log", szPathElaborazioni + "export2tp.err", "", "", False)

                If LOADRESULT() = "0" Then

                    Dim szSQL1, szSQL2 As String
                    szSQL1 = ""
                    szSQL2 = ""
                    ' The chosen operation maps onto states: 1 and 2 become 4 (PUBBLICATO), and 3
                    ' becomes 0 (NON INSERITO). Both link tables are updated, selecting this owner's
                    ' rows by state.
                    Select Case itmAnag.Valore
                        Case 1
                            szSQL1 = "UPDATE R_AnagraficheProprietari_TP SET StatoTP=4,DescrStato='PUBBLICATO' WHERE StatoTP=1 AND R_Id_Prop=@Prop"
                            szSQL2 = "UPDATE R_UtentiProprietari_TP SET StatoTP=4,DescrStato='PUBBLICATO' WHERE StatoTP=1 AND R_Id_Prop=@Prop"
                        Case 2
                            szSQL1 = "UPDATE R_AnagraficheProprietari_TP SET StatoTP=4,DescrStato='PUBBLICATO' WHERE StatoTP=2 AND R_Id_Prop=@Prop"
                            szSQL2 = "UPDATE R_UtentiProprietari_TP SET StatoTP=4,DescrStato='PUBBLICATO' WHERE StatoTP=2 AND R_Id_Prop=@Prop"
                        Case 3
                            szSQL1 = "UPDATE R_AnagraficheProprietari_TP SET StatoTP=0,DescrStato='NON INSERITO' WHERE StatoTP=3 AND R_Id_Prop=@Prop"
                            szSQL2 = "UPDATE R_UtentiProprietari_TP SET StatoTP=0,DescrStato='NON INSERITO' WHERE StatoTP=3 AND R_Id_Prop=@Prop"

                    End Select
                    If EDITION = 1 Then

                        ' Updates go through a separate connection because the reader over the
                        ' studio users is still open on the global connection.
                        Dim cnGlobal As New SqlConnection
                        cnGlobal.ConnectionString = cnGlobalSQL.ConnectionString
                        cnGlobal.Open()

                        Dim cmd As New SqlCommand(szSQL1, cnGlobal)
                        cmd.Parameters.AddWithValue("@Prop", cllUtenti("Id_Utente"))
                        cmd.ExecuteNonQuery()
                        cmd.CommandText = szSQL2
                        cmd.ExecuteNonQuery()
                        cnGlobal.Close()
                    Else
                        Dim cnGlobal As New OleDbConnection
                        cnGlobal.ConnectionString = Me.cnGlobal.ConnectionString
                        cnGlobal.Open()
                        Dim cmd As New OleDbCommand(szSQL1, cnGlobal)
                        cmd.Parameters.AddWithValue("@Prop", cllUtenti("Id_Utente"))
                        cmd.ExecuteNonQuery()
                        cmd.CommandText = szSQL2
                        cmd.ExecuteNonQuery()
                        cnGlobal.Close()

                    End If

                End If
            Else

                ' Shown once for each studio user with no matching rows, and also when the data
                ' file could not be built.
                MessageBox.Show("Nessuna anagrafica da esportare", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
            PulisciDirettorioElaborati("ANAG\")

        Loop
        rdsUtenti.Close()
    End Sub

    ''' <summary>
    ''' Opens frmSettings modally on XMLPortal.mdb and disposes it once closed; the next
    ''' CaricaSettings reads the values saved there.
    ''' </summary>
    Private Sub cmdSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSettings.Click
        Dim f As New frmSettings
        f.StringaConnessione = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Application.StartupPath & "\Dati\XMLPortal.mdb"
        f.ShowDialog()
        f.Dispose()
    End Sub
    ''' <summary>
    ''' Reads only the first Settings row. With no rows, szHttp and szExe keep their previous
    ''' values, which are empty strings on a fresh form.
    ''' </summary>
    Private Sub CaricaSettings()
        Dim cmd As New OleDbCommand("SELECT * FROM Settings", cn)
        Dim rds As OleDbDataReader = cmd.ExecuteReader
        If rds.HasRows Then
            rds.Read()
            szHttp = rds.Item("http")
            szExe = rds.Item("PathExport")
        End If
        rds.Close()
    End Sub

    ''' <summary>
    ''' Opens the connection kept in cn for the life of the form; the database path is fixed
    ''' relative to the startup folder.
    ''' </summary>
    Private Sub OpenXMLPortalConnection()
        Dim szConn As String = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & Application.StartupPath & "\Dati\XMLPortal.mdb"
        cn = New OleDbConnection(szConn)
        cn.Open()
    End Sub

    ''' <summary>
    ''' Deletes every file directly inside the given subfolder of the working folder, but not its
    ''' subfolders. The first file that cannot be deleted stops the loop after a message, and the
    ''' remaining files stay.
    ''' </summary>
    Private Sub PulisciDirettorioElaborati(ByVal szTipo As String)
        Dim szFile As String
        Try
            Dim szPath As String = szPathElaborazioni & szTipo
            Dim file As String
            For Each file In System.IO.Directory.GetFiles(szPath)
                szFile = file
                System.IO.File.Delete(file)
            Next file
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The code names a column of Settings. The function returns that column of the first row
    ''' converted with CBool, and False when Settings has no rows. A code that is not a column makes
    ''' the query throw, and the exception reaches the caller.
    ''' </summary>
    Private Function LoadLicense(ByVal szLicenza As String) As Boolean
      

        Dim cmd As New OleDbCommand("SELECT " & szLicenza & " FROM Settings", cn)
        Dim rds As OleDbDataReader = cmd.ExecuteReader

        If rds.HasRows Then
            rds.Read()
            LoadLicense = CBool(rds.Item(szLicenza.ToString))
        End If

    End Function
    ''' <summary>
    ''' Returns err.txt trimmed. The batch writes the code followed by a space and a line break, so
    ''' a successful run reads 0, space, CRLF and returns "0". If the file does not exist,
    ''' ReadAllText throws to the caller.
    ''' </summary>
    Private Function LOADRESULT() As String

        LOADRESULT = System.IO.File.ReadAllText(szPathElaborazioni & "err.txt").Trim()

    End Function
    ''' <summary>
    ''' Keeps the whole selected Item so Valore can be read later; SelectedItem is converted to Item
    ''' through late binding.
    ''' </summary>
    Private Sub cmbTipoCaricamento_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbTipoCaricamento.SelectedIndexChanged
        itmAnag = cmbTipoCaricamento.SelectedItem

    End Sub

    ''' <summary>
    ''' Keeps the selected practice operation, which cmdExpPrat_Click and the ExportToWeb update
    ''' read through Valore.
    ''' </summary>
    Private Sub cmbCaricamentoPrat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCaricamentoPrat.SelectedIndexChanged
        itmPrat = cmbCaricamentoPrat.SelectedItem
    End Sub

    ''' <summary>
    ''' Only operation 1 runs Crea_Xml_GUIDA_FASCICOLI; FASCICOLI\ is emptied afterwards in every
    ''' case.
    ''' </summary>
    Private Sub cmdExpPrat_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExpPrat.Click
        If cmbCaricamentoPrat.Text = "" Then
            MessageBox.Show("Selezionare il tipo di operazione", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        If itmPrat.Valore = 1 Then
            Crea_Xml_GUIDA_FASCICOLI()
        End If
        PulisciDirettorioElaborati("FASCICOLI\")

    End Sub

#Region "FASCICOLI"

    ''' <summary>
    ''' For each practice marked ExportToWeb 'True', writes a guide from FS_FascicoliGuida.xml
    ''' filled with the client's codes. It builds the practice data file with Crea_XML_FASCICOLO and
    ''' runs the exporter on the pair. On exit code 0 it sets ExportToWeb by the chosen operation,
    ''' then sends the practice's references and details, each through its own exporter run. This
    ''' path always queries through cnGlobalSQL, whatever EDITION holds.
    ''' </summary>
    Private Sub Crea_Xml_GUIDA_FASCICOLI()
        Dim szFileDati, szNomeFile As String
        szNomeFile = Now.ToString()
        Dim szDirDestinazione As String = szPathElaborazioni & "FASCICOLI\"
        szFileDati = Now.ToString()

        Try

            Dim xmlDOC As New XmlDocument
            Dim dstTeamportal As DataSet
            dstTeamportal = New DataSet()
            ' The client (ID_Cliente) and the Contab user are joined in, so a practice missing
            ' either is skipped. SELECT * over three tables returns all their columns, which the
            ' code below reads by name.
            Dim szSQL As String = "SELECT * FROM Pratica INNER JOIN Utenti ON Pratica.ID_Contab = Utenti.ID_Utente INNER JOIN Anagrafica ON " & _
                "Pratica.ID_Cliente = Anagrafica.ID_Ana  WHERE Pratica.ExportToWeb= 'True'"
            Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
            Dim dacommand As New SqlCommandBuilder(adapter)
            adapter.Fill(dstTeamportal, "Fascicoli")

            Dim xmlNode As XmlNode
            If dstTeamportal.Tables("Fascicoli").Rows.Count = 0 Then
                MessageBox.Show("Nessun fascicolo da esportare", "Esportazione Teamportal", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            For Each rowPRATICA As DataRow In dstTeamportal.Tables("Fascicoli").Rows

                ' Path.GetFileName on the id only turns it into text, since a number holds no path
                ' separators. Id 57 gives _57 after the clock text, and the file becomes
                ' FASCICOLI\FS_GUIDA_<text>_57.xml.
                szNomeFile = Now.ToString() & "_" & Path.GetFileName(rowPRATICA("id_pra"))
                PulisciNomeFileXML(szNomeFile)

                szNomeFile = szPathElaborazioni & "FASCICOLI\" & "FS_GUIDA_" & szNomeFile & ".xml"
                FileCopy(szPathElaborazioni + "FS_FascicoliGuida.xml", szNomeFile)
                xmlDOC.Load(szNomeFile)

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/TIPO_OPERAZIONE")
                xmlNode.InnerText = "INSERISCI_FASCICOLO"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/tipo_fascicolo")
                xmlNode.InnerText = "1"

                ' The client's fiscal code is stripped of spaces and the VAT number is written as
                ' stored; re_cod_azienda carries the client id.
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_codfis_azienda")
                xmlNode.InnerText = Replace(rowPRATICA("CodiceFiscale").ToString, " ", "")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_piva_azienda")
                xmlNode.InnerText = rowPRATICA("PartitaIva").ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_azienda")
                xmlNode.InnerText = rowPRATICA("id_cliente")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_filiale")
                xmlNode.InnerText = "1"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_sede")
                xmlNode.InnerText = "1"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/notifica_SMS")
                xmlNode.InnerText = "False"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/notifica_GM")
                xmlNode.InnerText = "False"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/notifica_EMAIL")
                xmlNode.InnerText = "False"

                xmlDOC.Save(szNomeFile)

                szFileDati = Crea_XML_FASCICOLO(CLng(rowPRATICA("id_pra")))
                ' When no data file could be built, this practice is skipped; its guide stays
                ' until the caller empties the folder.
                If szFileDati = "" Then Continue For

                CaricaSettings()
                PulisciLog()
                EsportaVersoTP(szExe, szHttp, szFileDati, szNomeFile, szPathElaborazioni & "export2tp.log", szPathElaborazioni & "export2tp.err", "", "", False)

                If LOADRESULT() = "0" Then
                    'aggiorno exporttoweb =1
                    Dim szSQL2 As String
                    szSQL2 = ""
                    ' Operation 1 sets ExportToWeb to 1 and operation 2 sets it to 0; any other
                    ' value leaves szSQL2 empty.
                    Select Case itmPrat.Valore
                        Case 1
                            szSQL2 = "UPDATE Pratica SET ExportToWeb=1 WHERE id_pra=" & rowPRATICA("id_pra")

                        Case 2
                            szSQL2 = "UPDATE Pratica SET ExportToWeb=0 WHERE id_pra=" & rowPRATICA("id_pra")
                    End Select


                    ' Runs on cnGlobalSQL directly; no reader is open on it here, because the
                    ' practices were loaded through Fill.
                    Dim cmd As New SqlCommand(szSQL2, cnGlobalSQL)
                    cmd.ExecuteNonQuery()
                    'EsportazioneRiferimenti
                    Crea_XML_RIFERIMENTI(rowPRATICA("id_pra"))
                    Crea_XML_DETTAGLI(rowPRATICA("id_pra"))

                End If
            Next

        Catch ex As Exception
            MsgBox(ex.Message)
            If System.IO.File.Exists(szNomeFile) = True Then System.IO.File.Delete(szNomeFile)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the data file for one practice from FS_FascicoliDati.xml and returns its full path,
    ''' or "" on failure. Because of the inner join, a practice needs an Anagrafica row for its
    ''' ID_Controparte to produce any row; without one it also returns "".
    ''' </summary>
    Private Function Crea_XML_FASCICOLO(ByVal idPra As Long) As String
        Dim szNomeFile As String = ""
        Dim szDirDestinazione As String = szPathElaborazioni & "FASCICOLI\"

        Try
            Dim xmlDOC As New XmlDocument
            Dim XmlNodeDati As XmlNode
            Dim dstTeamportal As DataSet
            dstTeamportal = New DataSet()
            Dim szSQL As String = "SELECT * FROM Pratica INNER JOIN Anagrafica ON Pratica.ID_Controparte = Anagrafica.ID_Ana INNER JOIN Utenti ON Pratica.ID_Contab = Utenti.ID_Utente WHERE id_pra =" & idPra
            Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
            Dim dacommand As New SqlCommandBuilder(adapter)
            adapter.Fill(dstTeamportal, "Fascicolodati")

            Dim xmlNode As XmlNode
            ' With a single id there is normally one row; if the joins produce more, each row
            ' writes a new file and the last name is returned.
            For Each rowFascicolodati As DataRow In dstTeamportal.Tables("Fascicolodati").Rows

                szNomeFile = Now.ToString() & "_" & Path.GetFileName(rowFascicolodati("id_pra"))
                PulisciNomeFileXML(szNomeFile)

                szNomeFile = szPathElaborazioni & "FASCICOLI\FS_" & szNomeFile & ".xml"
                FileCopy(szPathElaborazioni + "FS_FascicoliDati.xml", szNomeFile)
                ' The data template is copied for each practice and filled by XPath; a node
                ' missing from the template makes the assignment throw, and the Catch then returns
                ' "".
                xmlDOC.Load(szNomeFile)

                'scrivo i dati del fascicolo
                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_id")
                xmlNode.InnerText = rowFascicolodati("id_pra").ToString()

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_pz")
                xmlNode.InnerText = rowFascicolodati("posizione").ToString()

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_ds")
                xmlNode.InnerText = rowFascicolodati("oggetto").ToString()

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/gestore/re_codfis")
                ' The gestore codes come from the Contab user's cf and piva columns.
                xmlNode.InnerText = Replace(rowFascicolodati("cf").ToString, " ", "")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/gestore/re_piva")
                xmlNode.InnerText = rowFascicolodati("piva").ToString


                ' Controparte codes are filled only when id_controparte is above 1, so ids 0 and 1
                ' leave the template's controparte values as they are.
                If rowFascicolodati("id_controparte") > 1 Then
                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/controparte/re_codfis")
                    xmlNode.InnerText = Replace(rowFascicolodati("codicefiscale").ToString, " ", "")

                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/controparte/re_piva")
                    xmlNode.InnerText = rowFascicolodati("partitaiva").ToString
                End If


                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_protocollo")
                xmlNode.InnerText = rowFascicolodati("NumeroRegGenerale").ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_descprocedimento")
                xmlNode.InnerText = rowFascicolodati("oggetto").ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_descuffgiudiziario")
                xmlNode.InnerText = rowFascicolodati("ufficiogiudiziario").ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_data_creazione")
                ' Dates are written day/month/year with two-digit day and month; a null closing
                ' date or next hearing date leaves those template nodes untouched.
                xmlNode.InnerText = Format(rowFascicolodati.Item("datainizio"), "dd/MM/yyyy")

                If rowFascicolodati.Item("datachiusura") Is DBNull.Value = False Then
                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_data_fine_legale")
                    xmlNode.InnerText = Format(rowFascicolodati.Item("datachiusura"), "dd/MM/yyyy")
                End If

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_stato_fascicolo")
                xmlNode.InnerText = rowFascicolodati("stato").ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_note")
                xmlNode.InnerText = rowFascicolodati("note").ToString

                If rowFascicolodati.Item("data_proxudienza") Is DBNull.Value = False Then
                    xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_data_prossima_udienza")
                    xmlNode.InnerText = Format(rowFascicolodati.Item("data_proxudienza"), "dd/MM/yyyy")
                End If

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/fascicolo/re_anno")
                ' The year comes from converting datainizio's text back to a date, so it depends
                ' on the current culture's date format.
                xmlNode.InnerText = Year(CDate(rowFascicolodati("datainizio").ToString))

                xmlDOC.Save(szNomeFile)

            Next

            Crea_XML_FASCICOLO = szNomeFile

        Catch ex As Exception
            MsgBox(ex.Message)
            If System.IO.File.Exists(szNomeFile) = True Then
                System.IO.File.Delete(szNomeFile)
                System.IO.File.Delete(szDirDestinazione)
            End If

            Crea_XML_FASCICOLO = ""
        End Try


    End Function

#End Region


#Region "RIFERIMENTI"
    ''' <summary>
    ''' Writes the guide for the reference export from FS_RifDetGuida.xml: INSERISCI_RIFERIMENTO,
    ''' the practice id and the client's codes, with sede and filiale fixed at 1. Returns the full
    ''' path, or "" after an error.
    ''' </summary>
    Private Function crea_XML_GUIDA_RIFERIMENTI(ByVal R_IdPra As Long) As String
        Dim szNomeFile As String = Now.ToString()
        Dim szDirDestinazione As String = szPathElaborazioni & "FASCICOLI\"
        Dim szloadpath As String = Now.ToString()

        Try

            Dim xmlDOC As New XmlDocument
            Dim dstTeamportal As DataSet
            dstTeamportal = New DataSet()

            ' The practice is joined to its client through ID_Cliente; that client's codes
            ' identify the company in the guide.
            Dim szSQL As String = "SELECT * FROM Pratica  INNER JOIN Anagrafica ON Pratica.ID_Cliente = Anagrafica.ID_Ana  WHERE id_pra= " & R_IdPra
            Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
            Dim dacommand As New SqlCommandBuilder(adapter)
            adapter.Fill(dstTeamportal, "FascicoloRiferimento")

            Dim xmlNode As XmlNode

            For Each rowfascicoloRiferimento As DataRow In dstTeamportal.Tables("FascicoloRiferimento").Rows

                szNomeFile = Now.ToString() & "_" & Path.GetFileName(R_IdPra)
                PulisciNomeFileXML(szNomeFile)

                szNomeFile = szPathElaborazioni & "FASCICOLI\RIF_GUIDA_" & szNomeFile & ".xml"
                FileCopy(szPathElaborazioni + "FS_RifDetGuida.xml", szNomeFile)
                xmlDOC.Load(szNomeFile)

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/TIPO_OPERAZIONE")
                xmlNode.InnerText = "INSERISCI_RIFERIMENTO"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/tipo_fascicolo")
                xmlNode.InnerText = "1"


                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_id")
                xmlNode.InnerText = R_IdPra

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_codfis_azienda")
                xmlNode.InnerText = Replace(rowfascicoloRiferimento("CodiceFiscale").ToString, " ", "")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_piva_azienda")
                xmlNode.InnerText = rowfascicoloRiferimento("PartitaIva").ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_azienda")
                xmlNode.InnerText = rowfascicoloRiferimento("id_cliente")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_filiale")
                xmlNode.InnerText = "1"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_sede")
                xmlNode.InnerText = "1"

            Next
            ' Saved after the loop, so with one row the single filled guide is written.
            xmlDOC.Save(szNomeFile)

            crea_XML_GUIDA_RIFERIMENTI = szNomeFile


        Catch ex As Exception
            MsgBox(ex.Message)
            If System.IO.File.Exists(szNomeFile) = True Then
                System.IO.File.Delete(szNomeFile)
                System.IO.File.Delete(szDirDestinazione)
            End If
            crea_XML_GUIDA_RIFERIMENTI = ""
        End Try


    End Function

    ''' <summary>
    ''' Sends the practice's references, each as a &lt;riferimento&gt; with fiscal code and VAT
    ''' number stripped of spaces. These are the referente user ("Referente"), the contab user
    ''' ("Titolare Contabilità") and every person linked through R_PraQualifiche with their
    ''' qualifica text. Nothing is sent when the guide could not be written. A failure shows its
    ''' message, and the handler deletes the two files.
    ''' </summary>
    Private Sub Crea_XML_RIFERIMENTI(ByVal idPra As Long)

        Dim szNomeFileRIF, szPathfileXMLGUIDA As String
        Dim listaSentenze As New DataSet
        Dim szSQL As String
        szPathfileXMLGUIDA = ""
        szNomeFileRIF = ""
        Try


            szPathfileXMLGUIDA = crea_XML_GUIDA_RIFERIMENTI(idPra)
            If szPathfileXMLGUIDA <> "" Then

                ' Data file named RIF_<clock>_<id>.xml, copied from FS_RifDetDati.xml, the same
                ' template the details export uses.
                szNomeFileRIF = Now.ToString() & "_" & Path.GetFileName(idPra)
                PulisciNomeFileXML(szNomeFileRIF)

                szNomeFileRIF = szPathElaborazioni & "FASCICOLI\RIF_" & szNomeFileRIF & ".xml"
                FileCopy(szPathElaborazioni + "FS_RifDetDati.xml", szNomeFileRIF)

                '3. modifico tutti i dati nel nomefile
                Dim xmlDOC As New XmlDocument
                xmlDOC.Load(szNomeFileRIF)

                ' The Referente and Contab queries also require ExportToWeb=1 on the practice.
                szSQL = "SELECT * FROM Utenti INNER JOIN Pratica ON Utenti.ID_Utente = Pratica.ID_referente WHERE id_pra= " & idPra & " AND(Pratica.ExportToWeb=1)"

                Dim adapterQ1 As New SqlDataAdapter(szSQL, cnGlobalSQL)

                adapterQ1.Fill(listaSentenze, "riferimenti")
                Dim xmlNode As XmlNode
                Dim xmlNodeParent As XmlNode

                For Each rowRif As DataRow In listaSentenze.Tables("riferimenti").Rows

                    xmlNodeParent = xmlDOC.SelectSingleNode("//EXPORT2TP")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "riferimento", "")

                    xmlNodeParent.AppendChild(xmlNode)
                    xmlNodeParent = xmlDOC.SelectSingleNode("//EXPORT2TP/riferimento")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_codfis", "")
                    xmlNode.InnerText = Replace(rowRif("cf").ToString, " ", "")
                    xmlNodeParent.AppendChild(xmlNode)

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_piva", "")
                    xmlNode.InnerText = Replace(rowRif("piva").ToString, " ", "")
                    xmlNodeParent.AppendChild(xmlNode)

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_descrizione", "")
                    xmlNode.InnerText = "Referente"
                    xmlNodeParent.AppendChild(xmlNode)

                Next
                ' Clear drops the rows but keeps the riferimenti table, so the next Fill adds only
                ' the new query's rows.
                listaSentenze.Clear()
                szSQL = "SELECT * FROM Utenti INNER JOIN Pratica ON Utenti.ID_Utente = Pratica.ID_Contab WHERE id_pra= " & idPra & " AND(Pratica.ExportToWeb=1)"

                adapterQ1 = New SqlDataAdapter(szSQL, cnGlobalSQL)
                adapterQ1.Fill(listaSentenze, "riferimenti")

                For Each rowRif As DataRow In listaSentenze.Tables("riferimenti").Rows

                    xmlNodeParent = xmlDOC.SelectSingleNode("//EXPORT2TP")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "riferimento", "")

                    ' Keeping the node that AppendChild returns places the three fields inside
                    ' this new riferimento.
                    Dim xmlNodeC = xmlNodeParent.AppendChild(xmlNode)

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_codfis", "")

                    Dim xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = Replace(rowRif("cf").ToString, " ", "")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_piva", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = Replace(rowRif("piva").ToString, " ", "")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_descrizione", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = "Titolare Contabilità"

                Next

                listaSentenze.Clear()
                ' Qualifiche rows carry the person's Anagrafica codes and the qualifica text from
                ' TabQualifiche; this query has no ExportToWeb filter.
                szSQL = "SELECT * FROM R_PraQualifiche INNER JOIN Anagrafica ON R_PraQualifiche.IdAna = Anagrafica.ID_Ana INNER JOIN TabQualifiche ON R_PraQualifiche.IdQual = TabQualifiche.ID WHERE idpra= " & idPra
                adapterQ1 = New SqlDataAdapter(szSQL, cnGlobalSQL)
                adapterQ1.Fill(listaSentenze, "riferimenti")

                For Each rowRif As DataRow In listaSentenze.Tables("riferimenti").Rows

                    xmlNodeParent = xmlDOC.SelectSingleNode("//EXPORT2TP")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "riferimento", "")

                    Dim xmlNodeC = xmlNodeParent.AppendChild(xmlNode)

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_codfis", "")

                    Dim xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = Replace(rowRif("codicefiscale").ToString, " ", "")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_piva", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = Replace(rowRif("partitaiva").ToString, " ", "")


                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_descrizione", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = rowRif("qualifica").ToString


                Next
                xmlDOC.Save(szNomeFileRIF)


                CaricaSettings()
                PulisciLog()

                ' The exit code is not read afterwards; the caller has already updated the
                ' practice.
                EsportaVersoTP(szExe, szHttp, szNomeFileRIF, szPathfileXMLGUIDA, szPathElaborazioni + "export2tp.log", szPathElaborazioni + "export2tp.err", "", "", False)


            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            If System.IO.File.Exists(szNomeFileRIF) = True Then
                System.IO.File.Delete(szNomeFileRIF)
                System.IO.File.Delete(szPathfileXMLGUIDA)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Adds anag entries under xmlNod for the practice's referente, its Contab user and its
    ''' qualified people. Each entry gets codes stripped of spaces and fixed notification flags: SMS
    ''' False, GM True, EMAIL False. Each query also requires Pub_teamportal=1.
    ''' </summary>
    Private Sub Crea_FS_GRUPPO_ANAG(ByRef xmlDocumento As XmlDocument, ByRef xmlNod As XmlNode, ByVal idPra As Long, ByVal bUtenti As Boolean)

        Dim listaGruppo_Anag As New DataSet
        Dim szSQL As String

        szSQL = "SELECT * FROM Utenti INNER JOIN Pratica ON Utenti.ID_Utente = Pratica.ID_referente WHERE id_pra= " & idPra & " AND(Pub_teamportal=1)"

        Dim daTipiPratica As New SqlDataAdapter(szSQL, cnGlobalSQL)
        daTipiPratica.Fill(listaGruppo_Anag, "gruppo_anag")

        For Each rowAnag As DataRow In listaGruppo_Anag.Tables("gruppo_anag").Rows
            Dim xmlNode As XmlNode
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "anag", "")
            xmlNod.AppendChild(xmlNode)
            xmlNod = xmlDocumento.SelectSingleNode("//EXPORT2TP/gruppo_anag/anag")

            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_codfis", "")
            xmlNode.InnerText = Replace(rowAnag("cf").ToString, " ", "")
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_piva", "")
            xmlNode.InnerText = Replace(rowAnag("piva").ToString, " ", "")
            xmlNod.AppendChild(xmlNode)


            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_SMS", "")
            xmlNode.InnerText = "False"
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_GM", "")
            xmlNode.InnerText = "True"
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_EMAIL", "")
            xmlNode.InnerText = "False"
            xmlNod.AppendChild(xmlNode)

        Next

        szSQL = "SELECT * FROM Utenti INNER JOIN Pratica ON Utenti.ID_Utente = Pratica.ID_Contab WHERE id_pra= " & idPra & " AND(Pub_teamportal=1)"

        daTipiPratica = New SqlDataAdapter(szSQL, cnGlobalSQL)
        daTipiPratica.Fill(listaGruppo_Anag, "gruppo_anag")

        For Each rowAnag As DataRow In listaGruppo_Anag.Tables("gruppo_anag").Rows
            Dim xmlNode As XmlNode

            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "anag", "")
            xmlNod.AppendChild(xmlNode)
            xmlNod = xmlDocumento.SelectSingleNode("//EXPORT2TP/gruppo_anag/anag")

            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_codfis", "")
            xmlNode.InnerText = Replace(rowAnag("cf").ToString, " ", "")
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_piva", "")
            xmlNode.InnerText = Replace(rowAnag("piva").ToString, " ", "")
            xmlNod.AppendChild(xmlNode)


            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_SMS", "")
            xmlNode.InnerText = "False"
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_GM", "")
            xmlNode.InnerText = "True"
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_EMAIL", "")
            xmlNode.InnerText = "False"
            xmlNod.AppendChild(xmlNode)


        Next

        szSQL = "SELECT * FROM R_PraQualifiche INNER JOIN Anagrafica ON R_PraQualifiche.IdAna = Anagrafica.ID_Ana INNER JOIN TabQualifiche ON R_PraQualifiche.IdQual = TabQualifiche.ID WHERE R_idpratica= " & idPra & " AND(Pub_teamportal=1)"


        daTipiPratica = New SqlDataAdapter(szSQL, cnGlobalSQL)
        daTipiPratica.Fill(listaGruppo_Anag, "gruppo_anag")

        For Each rowAnag As DataRow In listaGruppo_Anag.Tables("gruppo_anag").Rows
            Dim xmlNode As XmlNode

            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "anag", "")
            xmlNod.AppendChild(xmlNode)
            xmlNod = xmlDocumento.SelectSingleNode("//EXPORT2TP/gruppo_anag/anag")

            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_codfis", "")
            xmlNode.InnerText = Replace(rowAnag("codicefiscale").ToString, " ", "")
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "re_piva", "")
            xmlNode.InnerText = Replace(rowAnag("partitaiva").ToString, " ", "")
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_SMS", "")
            xmlNode.InnerText = "False"
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_GM", "")
            xmlNode.InnerText = "True"
            xmlNod.AppendChild(xmlNode)
            xmlNode = xmlDocumento.CreateNode(XmlNodeType.Element, "", "notifica_EMAIL", "")
            xmlNode.InnerText = "False"
            xmlNod.AppendChild(xmlNode)


        Next
    End Sub
#End Region

#Region "DETTAGLI"
    ''' <summary>
    ''' Sends the practice's deadlines. It writes the guide with crea_XML_GUIDA_DETTAGLIO, then
    ''' writes one dettaglio per Scadenze row of the practice into a DET_ data file built from
    ''' FS_RifDetDati.xml, and runs the exporter on the pair. Nothing is sent when the guide could
    ''' not be written; a failure shows its message and deletes both files.
    ''' </summary>
    Private Sub Crea_XML_DETTAGLI(ByVal idPra As Long)

        Dim szNomeFileRIF, szPathfileXMLGUIDA As String
        Dim listaSentenze As New DataSet
        Dim szSQL As String
        szPathfileXMLGUIDA = ""
        szNomeFileRIF = ""
        Try


            szPathfileXMLGUIDA = crea_XML_GUIDA_DETTAGLIO(idPra)

            If szPathfileXMLGUIDA <> "" Then

                ' Inner join on idresponsabile, so a deadline whose responsible user is missing is
                ' left out.
                szSQL = "SELECT * FROM Scadenze INNER JOIN Utenti ON Scadenze.idresponsabile=Utenti.ID_Utente  WHERE Codice_pra= " & idPra

                Dim adapterQ1 As New SqlDataAdapter(szSQL, cnGlobalSQL)

                adapterQ1.Fill(listaSentenze, "dettagli")

                szNomeFileRIF = Now.ToString() & "_" & Path.GetFileName(idPra)
                PulisciNomeFileXML(szNomeFileRIF)

                szNomeFileRIF = szPathElaborazioni & "FASCICOLI\DET_" & szNomeFileRIF & ".xml"
                FileCopy(szPathElaborazioni + "FS_RifDetDati.xml", szNomeFileRIF)
                '3. modifico tutti i dati nel nomefile

                Dim xmlDOC As New XmlDocument
                xmlDOC.Load(szNomeFileRIF)

                Dim xmlNode As XmlNode
                Dim xmlNodeParent As XmlNode

                For Each rowDet As DataRow In listaSentenze.Tables("dettagli").Rows

                    xmlNodeParent = xmlDOC.SelectSingleNode("//EXPORT2TP")

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "dettaglio", "")

                    Dim xmlNodeC = xmlNodeParent.AppendChild(xmlNode)

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_id", "")

                    Dim xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    ' re_id carries the deadline's own codice_sca, not the practice id used in the
                    ' guide.
                    xmlNodec1.InnerText = rowDet("codice_sca").ToString


                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_descrizione", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = rowDet("scadenza").ToString

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_flag_udienza", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    xmlNodec1.InnerText = rowDet("IsUdienza").ToString

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_data_inizio_effettiva", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    ' Date elements are always present but are filled only when the column is
                    ' non-empty; data_start feeds both start elements.
                    If rowDet("data_start").ToString <> "" Then
                        xmlNodec1.InnerText = Format(rowDet("data_start"), "dd/MM/yyyy")
                    End If


                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_data_inizio_adempimento", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    If rowDet("data_start").ToString <> "" Then
                        xmlNodec1.InnerText = Format(rowDet("data_start"), "dd/MM/yyyy")
                    End If

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_data_fine_legale", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    If rowDet("data_end").ToString <> "" Then
                        xmlNodec1.InnerText = Format(rowDet("data_end"), "dd/MM/yyyy")
                    End If

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "re_data_rinvio", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    If rowDet("data_rinvio").ToString <> "" Then
                        xmlNodec1.InnerText = Format(rowDet("data_rinvio"), "dd/MM/yyyy")
                    End If

                    xmlNode = xmlDOC.CreateNode(XmlNodeType.Element, "", "responsabile", "")

                    xmlNodec1 = xmlNodeC.AppendChild(xmlNode)

                    ' responsabile is always written empty.
                    xmlNodec1.InnerText = ""

                Next

                xmlDOC.Save(szNomeFileRIF)

                CaricaSettings()
                PulisciLog()
                EsportaVersoTP(szExe, szHttp, szNomeFileRIF, szPathfileXMLGUIDA, szPathElaborazioni + "export2tp.log", szPathElaborazioni + "export2tp.err", "", "", False)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            If System.IO.File.Exists(szNomeFileRIF) = True Then
                System.IO.File.Delete(szNomeFileRIF)
                System.IO.File.Delete(szPathfileXMLGUIDA)
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Builds the same guide as crea_XML_GUIDA_RIFERIMENTI from the same FS_RifDetGuida.xml
    ''' template, but with TIPO_OPERAZIONE INSERISCI_DETTAGLIO and the prefix DET_GUIDA_. Returns
    ''' the full path, or "" after an error.
    ''' </summary>
    Private Function crea_XML_GUIDA_DETTAGLIO(ByVal R_IdPra As Long) As String
        Dim szNomeFile As String = Now.ToString()
        Dim szDirDestinazione As String = szPathElaborazioni & "FASCICOLI\"
        Dim szloadpath As String = Now.ToString()

        Try

            Dim xmlDOC As New XmlDocument
            Dim dstTeamportal As DataSet
            dstTeamportal = New DataSet()

            Dim szSQL As String = "SELECT * FROM Pratica  INNER JOIN Anagrafica ON Pratica.ID_Cliente = Anagrafica.ID_Ana  WHERE id_pra= " & R_IdPra
            Dim adapter As New SqlDataAdapter(szSQL, cnGlobalSQL)
            Dim dacommand As New SqlCommandBuilder(adapter)
            adapter.Fill(dstTeamportal, "FascicoloDettagli")

            Dim xmlNode As XmlNode

            For Each rowFascicoloDettagli As DataRow In dstTeamportal.Tables("FascicoloDettagli").Rows

                'copio la guida

                szNomeFile = Now.ToString() & "_" & Path.GetFileName(R_IdPra)
                PulisciNomeFileXML(szNomeFile)

                ' DET_GUIDA_ and DET_ share the clock-and-id suffix pattern, so a guide and its
                ' data file made in the same second differ only by prefix.
                szNomeFile = szPathElaborazioni & "FASCICOLI\DET_GUIDA_" & szNomeFile & ".xml"
                FileCopy(szPathElaborazioni + "FS_RifDetGuida.xml", szNomeFile)
                xmlDOC.Load(szNomeFile)

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/TIPO_OPERAZIONE")
                xmlNode.InnerText = "INSERISCI_DETTAGLIO"


                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/tipo_fascicolo")
                xmlNode.InnerText = "1"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_id")
                xmlNode.InnerText = R_IdPra

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_codfis_azienda")
                xmlNode.InnerText = Replace(rowFascicoloDettagli("CodiceFiscale").ToString, " ", "")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_piva_azienda")
                xmlNode.InnerText = rowFascicoloDettagli("PartitaIva").ToString

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_azienda")
                xmlNode.InnerText = rowFascicoloDettagli("id_cliente")

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_sede")
                xmlNode.InnerText = "1"

                xmlNode = xmlDOC.SelectSingleNode("//EXPORT2TP/re_cod_filiale")
                xmlNode.InnerText = "1"

            Next
            xmlDOC.Save(szNomeFile)

            crea_XML_GUIDA_DETTAGLIO = szNomeFile


        Catch ex As Exception
            MsgBox(ex.Message)
            If System.IO.File.Exists(szNomeFile) = True Then
                System.IO.File.Delete(szNomeFile)
                System.IO.File.Delete(szDirDestinazione)
            End If
            crea_XML_GUIDA_DETTAGLIO = ""
        End Try


    End Function
#End Region

End Class
