' Holds the single shared MelmelorAccess instance and helpers the add-in uses around it: wrappers
' that open and close its connection with an error box, builders of SQL text fragments for quoted
' strings and dates, a heuristic that tells company names from personal names, and file system
' helpers. GetPathDocumentiPratica derives the practice documents root from registry paths,
' OttieniNomePerCartellaDiPratica_SINGOLA names a practice folder using the layout stored in the
' database, and GetPercorsoIncrementato picks a file name not yet in use. The folder-name query
' borrows the shared SQL Server connection and leaves it closed when done.
Imports System.Windows.Forms

Module mMain

    ''' <summary>
    ''' Single instance shared by the whole add-in; its Edition stays 0 until ApriConnessione has
    ''' read the registry.
    ''' </summary>
    Friend myMelmelorAccess As New MelmelorAccess
    Friend myDataTableCollection As DataTableCollection
    Friend myDataTable As DataTable

    Public Sub ApriConnessione()

        Try

            ' MelmelorAccess.ApriConnessione already shows its own message for open and setup
            ' errors, so this handler sees only exceptions outside those blocks, such as the
            ' Edition registry read failing.
            myMelmelorAccess.ApriConnessione()

        Catch ex As Exception

            MessageBox.Show(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "Routine : ApriConnessione", _
                            "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub
    Public Sub ChiudiConnessione()

        Try

            myMelmelorAccess.ChiudiConnessione()

        Catch ex As Exception

            MessageBox.Show(ex.Message & ControlChars.CrLf & ControlChars.CrLf & "Routine : ChiudiConnessione", _
                            "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' The result ends with a space so more SQL text can follow the fragment directly.
    ''' </summary>
    Function TYPED_ORA(ByVal szElement As Object) As String
        ' szElement is the dd/MM/yyyy HH:mm:ss text the callers write with Format, so it is read
        ' back in that order whatever the culture's. Style 120 reads yyyy-mm-dd hh:mi:ss. The
        ' ":" in the format string takes the culture's time separator, so "." is turned back into ":".
        TYPED_ORA = "CONVERT (DATETIME,'" & Format(Date.ParseExact(szElement, "dd/MM/yyyy HH:mm:ss", Nothing), "yyyy-MM-dd HH:mm:ss").Replace(".", ":") & "', 120) "
    End Function
    Function TYPED(ByVal szElement As Object) As String
        ' Style 105 makes SQL Server read the text as dd-mm-yyyy; the value is inserted without
        ' escaping or reformatting, so callers must pass it already in that form.
        TYPED = "CONVERT (SMALLDATETIME,'" & CType(szElement, String) & "', 105) "
    End Function
    ''' <summary>
    ''' Returns True when the lower-cased name contains any company or body marker, or any of the
    ''' characters &amp;, - and ., and otherwise when any character is a digit. Example: "alfa srl"
    ''' and "alfa 2" give True, "alfa beta" gives False, and an empty name gives False because the
    ''' loop never runs and the result keeps its default.
    ''' </summary>
    Function IsSocieta(ByVal szCog As String) As Boolean

        Dim j As Integer
        Dim Letto As String

        If InStr(LCase(szCog), "s.a.s") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.p.a") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.s.") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.n.c") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.r.l") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "& c.") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "snc") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), " spa ") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "srl") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), " sas ") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.a.s.") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.p.a.") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.n.c.") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "s.r.l.") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "a.r.l.") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "&") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), " e ") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), " di ") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "-") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "a.r.l") > 0 Then
            IsSocieta = True
        ElseIf Right(LCase(szCog), 4) = " arl" Then
            IsSocieta = True
        ElseIf Right(LCase(szCog), 4) = " spa" Then
            IsSocieta = True
        ElseIf Right(LCase(szCog), 4) = " sas" Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), " arl ") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), ".") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "ministero") > 0 Then
            IsSocieta = True
        ElseIf InStr(LCase(szCog), "condominio") > 0 Then
            IsSocieta = True
        Else
            ' Reached only when no marker matched; the first digit found returns True at once.
            For j = 1 To Len(szCog)
                Letto = Mid(szCog, j, 1)
                If IsNumeric(Letto) Then
                    IsSocieta = True
                    Exit Function
                Else
                    IsSocieta = False
                End If
            Next j
        End If
    End Function

    ''' <summary>
    ''' Doubles each apostrophe and wraps the result in apostrophes, producing a SQL string literal:
    ''' l'uno becomes 'l''uno', and an empty input gives ''.
    ''' </summary>
    Public Function Dopap(ByVal szFrase As String) As String

        Dim i As Integer
        Dim j As Integer
        Dim Letto As String

        j = Len(szFrase)
        Dopap = ""

        For i = 1 To j
            Letto = Mid(szFrase, i, 1)
            If Letto = "'" Then
                Dopap = Dopap + "''"
            Else
                Dopap = Dopap + Letto
            End If
        Next i

        Dopap = "'" & Dopap & "'"

    End Function
    Friend Function GetPathDocumentiPratica() As String

        ' Reads from the add-in's own registry key, not the one MelmelorAccess uses. With Edition
        ' 1 the PathRicerche value is used; when it is empty, the PathIstat file path is taken and
        ' its \dati\istat.mdb tail removed.
        If myMelmelorAccess.Edition = 1 Then
            GetPathDocumentiPratica = My.Computer.Registry.GetValue(Globals.ThisApplication.strRegLegalOutlook & "\Startup", "PathRicerche", "").ToString.ToLower
            ' Comparing with Nothing is true for an empty string, which is what the "" default
            ' yields when the value is absent.
            If GetPathDocumentiPratica = Nothing Then
                GetPathDocumentiPratica = My.Computer.Registry.GetValue(Globals.ThisApplication.strRegLegalOutlook & "\Startup", "PathIstat", Nothing).ToString.ToLower
                GetPathDocumentiPratica = GetPathDocumentiPratica.Replace("\dati\istat.mdb", Nothing)
            End If

        Else

            ' Values are lower-cased first so the Replace calls match the file tail whatever its
            ' original casing.
            GetPathDocumentiPratica = My.Computer.Registry.GetValue(Globals.ThisApplication.strRegLegalOutlook & "\Startup", "PathMDB", Nothing).ToString.ToLower
            GetPathDocumentiPratica = GetPathDocumentiPratica.Replace("\dati\forum32.mdb", Nothing)

        End If

        ' Any existing documenti pratiche segment is removed before the folder is appended, so it
        ' never appears twice; the doubled backslash a trailing separator would leave is then
        ' collapsed. Example: c:\studio\dati\forum32.mdb gives c:\studio\Documenti Pratiche.
        GetPathDocumentiPratica = GetPathDocumentiPratica.ToLower.Replace("documenti pratiche", Nothing) & "\Documenti Pratiche"
        GetPathDocumentiPratica = GetPathDocumentiPratica.Replace("\\", "\")

        Return GetPathDocumentiPratica

    End Function
    ''' <summary>
    ''' Builds a practice folder name from client, counterparty, position and practice id, ordered
    ''' by the StrutturaCartelle layout read from the first row of ConfigGenerale. Example: layout
    ''' CLI_CO_POS with client alfa, counterparty beta, position 12/3 and id 7 gives
    ''' alfa_beta_Pos_12_3_PID_7_P. No rows, an unknown layout or any exception yields an empty
    ''' string.
    ''' </summary>
    Friend Function OttieniNomePerCartellaDiPratica_SINGOLA( _
                            ByVal IdPraticaCorrente As Long, _
                            ByVal strPosizione As String, _
                            ByVal strCliente As String, _
                            ByVal strControparte As String) As String

        Dim myCommand As New SqlClient.SqlCommand("SELECT StrutturaCartelle FROM ConfigGenerale", myMelmelorAccess.mySqlConnection)
        Dim myDataReader As SqlClient.SqlDataReader
        Dim strNomeCartella As String = ""
        Dim strNomeCartellaPratica As String

        Try

            ' Uses the SQL Server connection whatever the edition, so it needs a connection string
            ' set by ImpostaConnessione with Edition 1; otherwise Open throws and the result is
            ' empty.
            If myMelmelorAccess.mySqlConnection.State = ConnectionState.Closed Then myMelmelorAccess.mySqlConnection.Open()

            'Verifico se preimpostare la variabile strPosizione;
            Select Case strPosizione
                ' An empty position stays empty, so layouts that include it leave a doubled
                ' underscore, as in alfa_beta__PID_7_P.
                Case ""
                    'lascio il valore senza modificarlo.
                Case Else
                    strPosizione = Replace(strPosizione, "/", "_")
                    strPosizione = Replace(strPosizione, "\", "_")
                    strPosizione = "Pos_" & strPosizione
            End Select

            myDataReader = myCommand.ExecuteReader

            If myDataReader.HasRows Then

                'Leggo il reader
                myDataReader.Read()

                'Leggo la variabile StrutturaCartelle
                Dim StrutturaCartelle As String = myDataReader.Item("StrutturaCartelle").ToString

                Select Case StrutturaCartelle

                    ' In every layout a counterparty of "" or "." counts as absent; the name then
                    ' falls back to the client alone, with the position kept where the layout has
                    ' one.
                    Case "CLI_CO_POS"

                        'Verifico se c'è un controparte
                        If strControparte <> "" And strControparte <> "." Then
                            strNomeCartella = strCliente & "_" & strControparte & "_" & strPosizione & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strNomeCartella = strCliente & "_" & strPosizione & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "CO_CLI_POS"

                        'Verifico se c'è un controparte
                        If strControparte <> "" And strControparte <> "." Then
                            strNomeCartella = strControparte & "_" & strCliente & "_" & strPosizione & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strNomeCartella = strCliente & "_" & strPosizione & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "POS_CLI_CO"

                        'Verifico se c'è un controparte
                        If strControparte <> "" And strControparte <> "." Then
                            strNomeCartella = strPosizione & "_" & strCliente & "_" & strControparte & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strNomeCartella = strPosizione & "_" & strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "CLI_CO"

                        'Verifico se c'è un controparte
                        If strControparte <> "" And strControparte <> "." Then
                            strNomeCartella = strCliente & "_" & strControparte & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strNomeCartella = strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                    Case "CO_CLI"

                        'Verifico se c'è un controparte
                        If strControparte <> "" And strControparte <> "." Then
                            strNomeCartella = strControparte & "_" & strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        Else
                            strNomeCartella = strCliente & "_PID_" & IdPraticaCorrente & "_P"
                        End If

                End Select

            End If

            ' Client and counterparty may contain slashes too, so both separators are replaced
            ' across the whole name to keep it a single folder level.
            strNomeCartella = strNomeCartella.Replace("/", "_")
            strNomeCartella = strNomeCartella.Replace("\", "_")

            strNomeCartellaPratica = strNomeCartella

        Catch ex As Exception
            strNomeCartellaPratica = ""

        Finally

            ' Closes the shared connection even if it was open before this call, so callers that
            ' opened it through ApriConnessione must reopen it; closing the connection also ends
            ' the data reader.
            If myMelmelorAccess.mySqlConnection.State = ConnectionState.Open Then myMelmelorAccess.mySqlConnection.Close()

        End Try

        Return strNomeCartellaPratica

    End Function
    
    ''' <summary>
    ''' Returns strPath itself when no file exists there; otherwise tries name_1.ext, name_2.ext and
    ''' so on in the same folder until one is free. Each candidate is rebuilt from the original
    ''' name, so suffixes do not stack: if a.txt and a_1.txt exist, the result is a_2.txt. Only
    ''' files are checked, not folders.
    ''' </summary>
    Friend Function GetPercorsoIncrementato(strPath As String) As String

        Dim i As Integer
        Dim strTemp As String
        Dim strPathTemp As String = Nothing

        strTemp = Nothing
        strTemp = strPath

        i = 1

        While My.Computer.FileSystem.FileExists(strTemp) = True

            strTemp = System.IO.Path.GetFileNameWithoutExtension(strPath)
            strTemp = strTemp & "_" & i.ToString & System.IO.Path.GetExtension(strPath)
            strTemp = System.IO.Path.Combine(My.Computer.FileSystem.GetParentPath(strPath), strTemp)
            i = i + 1

        End While

        Return strTemp

    End Function
End Module
