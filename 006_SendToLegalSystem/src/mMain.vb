' Holds program-wide state and helpers around one shared MelmelorAccess instance: wrappers that
' open and close its connection, builders for SQL date and quoted-string literals, and routines
' that work out where case documents live on disk. OttieniNomePerCartellaDiPratica_SINGOLA names a
' case folder using the layout stored in ConfigGenerale. GetPathDocumentiPratica finds the
' documents root from the same registry key the access class reads, and GetPercorsoIncrementato
' picks a free file or folder name. InserisciLink then records a file or folder for the current
' case lIdPra in the Documenti table, drawing its values from a grid row.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Data.SqlClient
''' <summary>
''' Shared state for the program: one MelmelorAccess instance plus the current case and party ids.
''' </summary>
Module mMain

    ''' <summary>
    ''' Shared by every routine here; its connection string and open connection are filled only
    ''' after ApriConnessione runs.
    ''' </summary>
    Friend myMelmelorAccess As New MelmelorAccess
    Friend myDataTableCollection As DataTableCollection
    Friend myDataTable As DataTable
    Friend strCommand As String, strNewCategory As String
    ''' <summary>
    ''' lIdPra is the case id that InserisciLink writes into Codice_pra, so it must be set before
    ''' links are inserted.
    ''' </summary>
    Friend lIdPra As Long, lIdAnaCliente As Long, lIdAnaControparte As Long
    Friend strRegLegalSystem As String = "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32"

  
#Region "Gestione Connessione"
    Sub ApriConnessione()

        Try
            ' The access class already shows its own open errors and does not rethrow them, so
            ' this catch only sees errors raised outside that handler, such as the registry read
            ' that comes before its Try.
            myMelmelorAccess.ApriConnessione()
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : ApriConnessione", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
    Sub ChiudiConnessione()

        Try
            myMelmelorAccess.ChiudiConnessione()
        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : ChiudiConnessione", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub
#End Region


#Region "Funzioni"
    Function TYPED_ORA(ByVal szElement As Object) As String

        ' Builds a T-SQL literal in the yyyy-MM-dd HH:mm:ss form that CONVERT style 120 reads; the
        ' Replace turns a culture time separator of "." back into ":" so the text still parses.
        TYPED_ORA = "CONVERT (DATETIME,'" & Format(CDate(szElement), "yyyy-MM-dd HH:mm:ss").Replace(".", ":") & "', 120) "


    End Function

    Function TYPED(ByVal szElement As Object) As String

        ' The value is passed through CStr unchanged, so it must already read as dd-mm-yyyy, the
        ' form that style 105 expects.
        TYPED = "CONVERT (SMALLDATETIME,'" & CStr(szElement) & "', 105) "

    End Function
    Function Dopap(ByVal szFrase As String) As String

        Dim strAppoggio As String, strApp As String, currLen As Integer
        Dim nApp As Integer

        currLen = Len(szFrase)
        strAppoggio = ""

        ' Each single quote is doubled so the text can sit inside a SQL string literal: l'atto
        ' becomes 'l''atto', and an empty input gives ''.
        For nApp = 1 To currLen

            strApp = Mid(szFrase, nApp, 1)
            If strApp = "'" Then
                strAppoggio = strAppoggio & "''"
            Else
                strAppoggio = strAppoggio & strApp
            End If

        Next nApp
        Dopap = "'" & strAppoggio & "'"

    End Function
    Friend Function OttieniNomePerCartellaDiPratica_SINGOLA(ByVal IdPraticaCorrente As Long, _
                                        ByVal strPosizione As String, _
                                        ByVal strCliente As String, _
                                        ByVal strControparte As String) As String

        Dim strReturn As String = ""
        ' This always goes through the SqlClient connection, whatever the edition.
        Dim cmdJoin As New SqlCommand("SELECT StrutturaCartelle FROM ConfigGenerale", myMelmelorAccess.mySqlConnection), drJoin As SqlDataReader = Nothing

        Try

            If myMelmelorAccess.mySqlConnection.State = ConnectionState.Closed Then
                ' Opened here if closed, and left open afterwards for later callers.
                myMelmelorAccess.mySqlConnection.Open()
            End If

            Dim strPosizioneFinale As String = strPosizione
            If strPosizioneFinale <> "" Then

                'Sostituisco gli Backslash o gli slash se presenti nella posizione
                strPosizioneFinale = Replace(strPosizioneFinale, "/", "_")
                strPosizioneFinale = Replace(strPosizioneFinale, "\", "_")
                ' A position of 12/A becomes Pos_12_A, while an empty position stays empty.
                strPosizioneFinale = "Pos_" & strPosizioneFinale

            End If

            drJoin = cmdJoin.ExecuteReader

            If drJoin.HasRows Then

                ' Only the first row of ConfigGenerale is read.
                drJoin.Read()

                ' With layout CLI_CO_POS, client Cli, counterparty Co, position 12/A and case 345,
                ' the result is Cli_Co_Pos_12_A_PID_345_P. A counterparty that is empty or a
                ' single dot is left out, and an unlisted layout or an empty table leaves the
                ' result empty.
                Select Case drJoin.Item("StrutturaCartelle")

                    Case "CLI_CO_POS"

                        If strControparte <> "" And strControparte <> "." Then
                            strReturn = strCliente & "_" & strControparte & "_" & strPosizioneFinale & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strReturn = strCliente & "_" & strPosizioneFinale & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "CO_CLI_POS"

                        If strControparte <> "" And strControparte <> "." Then
                            strReturn = strControparte & "_" & strCliente & "_" & strPosizioneFinale & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            ' With no counterparty to lead, this branch puts the client first, as
                            ' CLI_CO_POS does.
                            strReturn = strCliente & "_" & strPosizioneFinale & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "POS_CLI_CO"
                        If strControparte <> "" And strControparte <> "." Then
                            strReturn = strPosizioneFinale & "_" & strCliente & "_" & strControparte & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strReturn = strPosizioneFinale & "_" & strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "CLI_CO"

                        If strControparte <> "" And strControparte <> "." Then
                            strReturn = strCliente & "_" & strControparte & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strReturn = strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "CO_CLI"

                        If strControparte <> "" And strControparte <> "." Then
                            strReturn = strControparte & "_" & strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strReturn = strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                End Select

            End If

            drJoin.Close()

            'Sostituisco eventuali slash o Backslash nel risultato
            strReturn = strReturn.Replace("/", "_")
            strReturn = strReturn.Replace("\", "_")

            OttieniNomePerCartellaDiPratica_SINGOLA = strReturn

        Catch ex As Exception
            If Not drJoin Is Nothing Then drJoin.Close()
            ' Any failure, including an unreachable database, returns an empty name rather than
            ' raising.
            OttieniNomePerCartellaDiPratica_SINGOLA = ""
        End Try

    End Function
    Friend Function GetPathDocumentiPratica() As String

        If myMelmelorAccess.Edition = 1 Then
            ' The path is lowercased, which lets the later Replace calls match their lowercase
            ' suffixes whatever the case in the registry.
            GetPathDocumentiPratica = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "PathRicerche", "").ToString.ToLower
            ' An empty or missing PathRicerche falls back to PathIstat.
            If GetPathDocumentiPratica = Nothing Then
                GetPathDocumentiPratica = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "PathIstat", "").ToString.ToLower
                ' Removing the dati subfolder and database file name leaves the folder above dati.
                GetPathDocumentiPratica = GetPathDocumentiPratica.Replace("\dati\istat.mdb", Nothing)
            End If
        Else
            GetPathDocumentiPratica = My.Computer.Registry.GetValue(strRegLegalSystem & "\Startup", "PathMDB", "").ToString.ToLower
            ' As in the other branch, removing the dati subfolder and database file name leaves
            ' the folder above dati.
            GetPathDocumentiPratica = GetPathDocumentiPratica.Replace("\dati\forum32.mdb", Nothing)
        End If
        ' An existing documenti pratiche segment is removed before the folder name is appended, so
        ' it is not doubled: d:\archivio\documenti pratiche becomes d:\archivio\, then
        ' d:\archivio\\Documenti Pratiche, and after the next two lines d:\archivio\Documenti
        ' Pratiche.
        GetPathDocumentiPratica = GetPathDocumentiPratica.ToLower.Replace("documenti pratiche", Nothing)
        GetPathDocumentiPratica = GetPathDocumentiPratica & "\Documenti Pratiche"
        GetPathDocumentiPratica = GetPathDocumentiPratica.Replace("\\", "\")

    End Function
    Friend Function GetPercorsoIncrementato(ByVal strPath As String, ByVal strTipo As String) As String

        Dim lCount As Object
        Dim strNewFolder As String = Nothing, strNewFile As String = Nothing

        strNewFile = strPath
        ' The counter starts at 1 and grows until a free name is found; a path that does not yet
        ' exist is returned unchanged.
        lCount = 1

        Select Case strTipo

            Case "Cartella"

                Do While My.Computer.FileSystem.DirectoryExists(strNewFile)

                    ' Each candidate is built from the original strPath, so suffixes replace each
                    ' other instead of piling up: with folder x and x_1 taken, the result is x_2.
                    strNewFile = Path.GetFileName(strPath)
                    strNewFile = strNewFile & "_" & lCount.ToString
                    strNewFile = Path.Combine(My.Computer.FileSystem.GetParentPath(strPath), strNewFile)
                    lCount += 1

                Loop


            Case Else

                Do While My.Computer.FileSystem.FileExists(strNewFile)

                    ' For files the counter goes before the extension: with report.pdf and
                    ' report_1.pdf taken, the result is report_2.pdf.
                    strNewFile = Path.GetFileNameWithoutExtension(strPath)
                    strNewFile = strNewFile & "_" & lCount.ToString & Path.GetExtension(strPath)
                    strNewFile = Path.Combine(My.Computer.FileSystem.GetParentPath(strPath), strNewFile)
                    lCount += 1

                Loop

        End Select

        GetPercorsoIncrementato = strNewFile

    End Function


    ''' <summary>
    ''' Inserts one Documenti row for case lIdPra on its own connection, built from
    ''' myMelmelorAccess.ConnectionString and closed in Finally. Errors are shown, not raised.
    ''' </summary>
    Friend Sub InserisciLink(ByRef currentRow As DataGridViewRow, _
                                     ByVal strPathCartellaDestinazione As String, _
                                     Optional ByVal IsCartellaFascicolo As Boolean = False, _
                                     Optional ByVal strNomeCartellaPratica As String = Nothing)

        ' Uses the string that ImpostaConnessione stored and opens it with SqlClient, so it
        ' expects the edition 1 connection string.
        Dim myConnection As New SqlConnection With {.ConnectionString = myMelmelorAccess.ConnectionString}
        Dim com As New SqlCommand()

        Try

            com.CommandText = "INSERT INTO Documenti (Codice_pra,Titolo,Posizione,IsCartella,Categoria,DataCreazione,IsCartellaFascicolo,Pub_TeamPortal) VALUES (@Codice_pra,@Titolo,@Posizione,@IsCartella,@Categoria,@DataCreazione,@IsCartellaFascicolo,@Pub_TeamPortal) "
            com.Parameters.AddWithValue("Codice_pra", lIdPra)
            com.Parameters.AddWithValue("Posizione", Trim(strPathCartellaDestinazione))

            If IsCartellaFascicolo Then
                'Verifico se sto sincronizzando una Cartella fascicolo
                com.Parameters.AddWithValue("Titolo", Trim(strNomeCartellaPratica))
                com.Parameters.AddWithValue("Pub_TeamPortal", 0)
                ' A fascicolo folder is always stored as a folder and never published, whatever
                ' the grid row holds.
                com.Parameters.AddWithValue("IsCartella", 1)
            Else
                com.Parameters.AddWithValue("Titolo", Trim(currentRow.Cells("colName").Value.ToString()))
                com.Parameters.AddWithValue("Pub_TeamPortal", IIf(currentRow.Cells("colTeamPortal").Value = True, "1", "0"))
                com.Parameters.AddWithValue("IsCartella", IIf(currentRow.Cells("colType").Value.ToString = "Cartella", 1, 0))
            End If

            ' The category is read from currentRow even for a fascicolo folder, so a row must be
            ' passed in that case too.
            If currentRow.Cells("colCategories").Value = Nothing Then
                com.Parameters.AddWithValue("Categoria", "")
            Else
                com.Parameters.AddWithValue("Categoria", currentRow.Cells("colCategories").Value.ToString)
            End If

            ' The creation date is sent as text in the current culture's short date form, not as a
            ' DateTime value.
            com.Parameters.AddWithValue("DataCreazione", Now.ToShortDateString)
            com.Parameters.AddWithValue("IsCartellaFascicolo", IIf(IsCartellaFascicolo, 1, 0))

            com.Connection = myConnection
            If myConnection.State = ConnectionState.Closed Then _
                myConnection.Open()

            com.ExecuteNonQuery()

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message & vbCrLf & vbCrLf & "Routine : InserisciLink", "Si è verificato un errore", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
        Finally
            If myConnection.State = ConnectionState.Open Then myConnection.Close()
        End Try

    End Sub
#End Region

End Module
