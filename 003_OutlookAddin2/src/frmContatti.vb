Imports Microsoft.Office.Interop

''' <summary>
''' Form that runs a two-way contact sync between the default Outlook Contacts folder and the
''' ANAGRAFICA table reached through myMelmelorAccess. Rows are linked to contacts by the
''' EntryIdOutlook column. The DataUpdate and OutlookUpdate timestamps decide which side is newer.
''' </summary>
Public Class frmContatti
    ''' <summary>
    ''' Shared by both sync passes. Each pass reassigns it from the active session's default
    ''' Contacts folder before using it, so no pass depends on the other having run first.
    ''' </summary>
    Friend otl_FolderContacts As Outlook.MAPIFolder
    Friend otl_ContactItem As Outlook.ContactItem
    Friend WithEvents otl_OutlookItems As Outlook.Items

    Private Sub frmContatti_Load(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' GetValue returns Nothing when the value is missing, which converts to False. The value
        ' is written as "1" or "0" after a completed Outlook-to-table pass, so it converts back to
        ' True or False here.
        Dim appoOutlookFilter As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Startup", "FiltraOutlook", Nothing)
        Me.chkFiltra.Checked = appoOutlookFilter
        ' The progress bar and wait label stay hidden until a pass knows how many items it will
        ' walk.
        Me.pgContatti.Visible = False
        Me.pgContatti.Minimum = 0
        Me.pgContatti.Step = 1
        Me.lblAttendere.Visible = False
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs the whole sync in a fixed order. Table rows are pushed to Outlook first, then Outlook
    ''' contacts are pulled into the table. The restore step must come before the first pass because
    ''' it changes which case each row falls into there.
    ''' </summary>
    Private Sub btnSincronizza_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSincronizza.Click
        Call ApriConnessione()
        If Me.chkRipristina.Checked Then
            Call RipristinaContatti()
        End If
        ' SincronizzaOutlookLegalSystem closes and disposes the form in its Finally block, so the
        ' form ends after one run of this handler.
        Call SincronizzaLegalSystemOutlook()
        Call SincronizzaOutlookLegalSystem()
        Call ChiudiConnessione()
    End Sub

    ''' <summary>
    ''' Rows with no EntryIdOutlook but a non-null OutlookUpdate are skipped by
    ''' SincronizzaLegalSystemOutlook (its case 2). Setting OutlookUpdate back to Null moves them
    ''' into case 1, so the next pass creates a new Outlook contact for each of them. The row with
    ''' ID_Ana 1 is excluded here, as in every other query in this form.
    ''' </summary>
    Private Sub RipristinaContatti()
        Try
            myMelmelorAccess.OleDbCommand = "UPDATE Anagrafica SET OutlookUpdate = Null WHERE EntryIdOutlook Is Null AND ID_Ana <> 1"
            myMelmelorAccess.SqlCommand = "UPDATE Anagrafica SET OutlookUpdate = Null WHERE EntryIdOutlook Is Null AND ID_Ana <> 1"
            ' Both command texts are assigned before each execution, and here they are identical.
            myMelmelorAccess.ExecuteNonQuery()
            ' The connection is closed and reopened after the update, before the sync passes
            ' start.
            Call ChiudiConnessione()
            Call ApriConnessione()

        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : RipristinaContatti", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Pulls Outlook contacts into the table. It walks the default Contacts folder and hands each
    ''' contact to SincronizzaContatto. When the filter box is checked, only contacts carrying the
    ''' sync category tag are handed over.
    ''' </summary>
    Private Sub SincronizzaOutlookLegalSystem()
        Dim otl_CurrentContact As Object
        Dim intElementi As Integer

        Me.UseWaitCursor = True
        Me.lblAttendere.Text = "Attendere, sincronizzazione dei contatti da Outlook a LegalSystem in corso ..."
        Me.lblAttendere.Visible = True
        ' Refresh forces the label to repaint now, because the loop below runs on the UI thread
        ' and would otherwise keep the form from painting until it ends.
        Me.lblAttendere.Refresh()

        Me.btnSincronizza.Enabled = False
        Me.btnAnnulla.Enabled = False

        Try
            otl_FolderContacts = Globals.ThisApplication.ActiveExplorer.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderContacts)

            ' The bar's Maximum is the folder's item count, and PerformStep adds 1 per contact.
            ' For an empty folder the bar is set full (100 of 100), since the loop body will not
            ' run.
            If otl_FolderContacts.Items.Count > 0 Then
                pgContatti.Maximum = otl_FolderContacts.Items.Count
                pgContatti.Visible = True
                lblAttendere.Visible = True
                btnSincronizza.Enabled = False
                btnAnnulla.Enabled = False
            Else
                pgContatti.Maximum = 100
                pgContatti.Value = 100
            End If

            intElementi = 0
            For Each otl_CurrentContact In otl_FolderContacts.Items

                ' Distribution lists share the Contacts folder but are not ContactItem objects, so
                ' they are skipped before any contact property is read.
                If TypeOf (otl_CurrentContact) Is Microsoft.Office.Interop.Outlook.DistListItem Then
                    Continue For
                End If

                ' Any other item that is not a ContactItem becomes Nothing after TryCast and is
                ' skipped by the next line.
                otl_CurrentContact = TryCast(otl_CurrentContact, Microsoft.Office.Interop.Outlook.ContactItem)
                If otl_CurrentContact Is Nothing Then Continue For

                pgContatti.PerformStep()
                pgContatti.Refresh()
                lblAttendere.Refresh()

                If chkFiltra.Checked Then
                    ' Categories is Nothing or empty when the contact has no categories. Contains
                    ' is only called after that check, and it matches the tag text anywhere inside
                    ' the category string.
                    If otl_CurrentContact.Categories <> Nothing Then
                        If otl_CurrentContact.Categories.Contains("LegalSystem") Then
                            Call SincronizzaContatto(otl_CurrentContact)
                        End If
                    End If
                Else
                    Call SincronizzaContatto(otl_CurrentContact)
                End If

                intElementi += 1
            Next

            ' The filter choice is saved only when the loop finishes without an exception, because
            ' an exception jumps straight to the Catch block.
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\Forum32\Startup", "FiltraOutlook", IIf(chkFiltra.Checked, "1", "0"))
            lblAttendere.Text = "Sincronizzazione completata !"
            lblAttendere.Refresh()
            ' Blocks the UI thread for two seconds so the completion text stays readable before
            ' the label is hidden.
            System.Threading.Thread.Sleep(2000)
            lblAttendere.Visible = False
            pgContatti.Visible = False

        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : SincronizzaOutlookLegalSystem", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' The Finally block re-enables the buttons and then closes and disposes the form,
            ' whether the pass succeeded or failed.
            Me.UseWaitCursor = False
            btnSincronizza.Enabled = True
            btnAnnulla.Enabled = True
            Me.Close()
            Me.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether one Outlook contact needs an INSERT or an UPDATE in the table. It looks up
    ''' the row whose EntryIdOutlook equals the contact's EntryID.
    ''' </summary>
    Private Sub SincronizzaContatto(ByVal otl_CurrentContact As Outlook.ContactItem)
        Dim drRows() As DataRow
        Dim drCurrentRow As DataRow

        Try
            ' The connection is closed and reopened for every contact before the lookup runs.
            Call ChiudiConnessione()
            Call ApriConnessione()

            myMelmelorAccess.SqlCommand = "SELECT EntryIdOutlook, OutlookUpdate, DataUpdate, ID_Ana FROM ANAGRAFICA where ID_Ana <> 1 AND  EntryIdOutlook = " & "'" & otl_CurrentContact.EntryID.ToString & "'" & ""
            myMelmelorAccess.OleDbCommand = "SELECT  EntryIdOutlook, OutlookUpdate, DataUpdate, ID_Ana FROM ANAGRAFICA where ID_Ana <> 1 AND  EntryIdOutlook = " & "'" & otl_CurrentContact.EntryID.ToString & "'" & ""
            myDataTableCollection = myMelmelorAccess.Execute()
            myDataTable = myDataTableCollection.Item(0)
            drRows = myDataTable.Select()

            ' When no row carries this EntryID, the contact has never been linked, and
            ' CreaAggiornaAnagraficaLegalSystem inserts a new row.
            If drRows.Length = 0 Then
                Call CreaAggiornaAnagraficaLegalSystem(otl_CurrentContact)
            Else
                drCurrentRow = drRows(0)

                ' Controllo sulla data di aggiornamento/inserimento del contatto. Se è più recente dell'ultimo update, allora bisogna aggiornare l'anagrafica 
                ' Caso a) Il campo DataUpdate non è vuoto
                ' Caso b) Ma la data dell'ultima modifica su Outlook è maggiore della data dell'ultimo aggiornamento

                If drCurrentRow("DataUpdate").ToString <> Nothing Then
                    ' Both dates go through FormatDateTime(GeneralDate) and back through CDate,
                    ' which drops fractions of a second. For example, a modification at 10:15:30.7
                    ' against an OutlookUpdate of 10:15:30 compares as 10:15:30 > 10:15:30, which
                    ' is false, so no update is made. Only a change in a later whole second counts
                    ' as newer.
                    If CDate(FormatDateTime(otl_CurrentContact.LastModificationTime, DateFormat.GeneralDate)) > CDate(FormatDateTime(drCurrentRow("OutlookUpdate"), DateFormat.GeneralDate)) Then
                        ' bIsAggiorna = True switches CreaAggiornaAnagraficaLegalSystem to an
                        ' UPDATE. The ID_Ana text is converted to the Long parameter and ends up
                        ' in the WHERE clause.
                        Call CreaAggiornaAnagraficaLegalSystem(otl_CurrentContact, True, drCurrentRow("ID_Ana").ToString)
                    End If
                End If
            End If

        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : SincronizzaContatto", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            ' myDataTableCollection and myDataTable are form-wide fields reused by every query, so
            ' they are released here after each contact.
            myDataTableCollection = Nothing
            myDataTable.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Pushes table rows to Outlook. Each row falls into one of three cases, chosen by whether
    ''' EntryIdOutlook and OutlookUpdate are empty. It creates, restores, unlinks or updates the
    ''' matching Outlook contact.
    ''' </summary>
    Private Sub SincronizzaLegalSystemOutlook()
        Dim intRows As Integer
        Dim otl_AppoContact As Outlook.ContactItem
        Dim drCurrentRow As DataRow
        Dim drRows() As DataRow

        Me.UseWaitCursor = True
        Me.lblAttendere.Text = "Attendere, sincronizzazione dei contatti da LegalSystem ad Outlook in corso ..."
        Me.lblAttendere.Visible = True
        Me.btnSincronizza.Enabled = False
        Me.btnAnnulla.Enabled = False

        Try

            ' Selects every column that Anagrafica and CreaAggiornaContattoOutlook read from the
            ' row. A column removed here would make those indexer lookups throw.
            myMelmelorAccess.SqlCommand = "SELECT ID_Ana, Nome, Cognome, IsFisicaGiuridica, Sesso, DataNascita, LuogoNascita, ProvNascita, PartitaIva, CodiceFiscale, IndirizzoRes, NumCivicoRes, CapRes, CittaRes, ProvRes, NumeroFax, NumeroTel, RegistroImprese, NumIscrRegImprese, AnnoRegImprese, Note, Nazionalita, Stato, Email, DataUpdate, NumeroTel_2, NumeroTel_3, NumeroTel_4, Titolo, Professione, EntryIdOutlook, OutlookUpdate FROM ANAGRAFICA where ID_Ana <> 1"
            myMelmelorAccess.OleDbCommand = "SELECT ID_Ana, Nome, Cognome, IsFisicaGiuridica, Sesso, DataNascita, LuogoNascita, ProvNascita, PartitaIva, CodiceFiscale, IndirizzoRes, NumCivicoRes, CapRes, CittaRes, ProvRes, NumeroFax, NumeroTel, RegistroImprese, NumIscrRegImprese, AnnoRegImprese, Note, Nazionalita, Stato, Email, DataUpdate, NumeroTel_2, NumeroTel_3, NumeroTel_4, Titolo, Professione, EntryIdOutlook, OutlookUpdate FROM ANAGRAFICA where ID_Ana <> 1"
            myDataTableCollection = myMelmelorAccess.Execute()
            myDataTable = myDataTableCollection.Item(0)
            drRows = myDataTable.Select()

            ' The Contacts folder is fetched only when there are rows to process. With no rows,
            ' the loop below does not run, so the field is never read.
            If drRows.Length > 0 Then
                otl_FolderContacts = Globals.ThisApplication.ActiveExplorer.Session.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderContacts)
                lblAttendere.Visible = True
                pgContatti.Maximum = drRows.Length
                pgContatti.Visible = True
            End If

            intRows = 0
            For Each drCurrentRow In drRows

                intRows = intRows + 1

                pgContatti.PerformStep()
                pgContatti.Refresh()
                lblAttendere.Refresh()
                Me.Refresh()
                ' The contact variable is reset every iteration so that no row can act on the
                ' contact left over from the previous row.
                otl_AppoContact = Nothing

                ' ToString turns DBNull into an empty string, and in VB an empty string compares
                ' equal to Nothing, so this test treats Null and empty columns alike.
                If drCurrentRow("EntryIdOutlook").ToString = Nothing And drCurrentRow("OutlookUpdate").ToString = Nothing Then
                    '1 Anagrafica con EntryIdOutlook Null e OutlookUpdate Null 

                    otl_AppoContact = otl_FolderContacts.Items.Add
                    ' Items.Add on the Contacts folder returns a new ContactItem.
                    ' CreaAggiornaContattoOutlook fills it, saves it and writes its new EntryID
                    ' back to the row.
                    Call CreaAggiornaContattoOutlook(drCurrentRow, otl_AppoContact)

                ElseIf drCurrentRow("EntryIdOutlook").ToString = Nothing And drCurrentRow("OutlookUpdate").ToString <> Nothing Then
                    '2 Anagrafica con EntryIdOutlook Null e OutlookUpdate Not Null
                ElseIf drCurrentRow("EntryIdOutlook").ToString <> Nothing Then
                    '3 Anagrafica con EntryIdOutlook Not Null
                    Try
                        Try
                            ' GetItemFromID throws when no item exists for the stored EntryID.
                            ' That is how a contact deleted in Outlook is detected here.
                            otl_AppoContact = Globals.ThisApplication.otl_NameSpace.GetItemFromID(drCurrentRow("EntryIdOutlook").ToString)
                        Catch myException As Exception
                            ' Probabile contatto cancellato
                            '3.1 Contatto cancellato: Ripristina i contatti cancellati
                            If chkRipristina.Checked = True Then
                                ' With restore checked, the deleted contact is recreated from the
                                ' row and relinked under the new EntryID that Save produces.
                                otl_AppoContact = otl_FolderContacts.Items.Add
                                Call CreaAggiornaContattoOutlook(drCurrentRow, otl_AppoContact)
                            Else
                                ' Without restore, the row is unlinked: EntryIdOutlook is set to
                                ' Null and OutlookUpdate is stamped. That puts the row in case 2
                                ' on later runs, until RipristinaContatti clears OutlookUpdate
                                ' again.
                                Call CancellaEntryIdLegalSystem(drCurrentRow)
                            End If
                            '3.2 Contatto cancellato: Non ripristina i contatti cancellati
                            Continue For
                        End Try

                        ' Controllo sulla data di aggiornamento/inserimento del contatto. Se è più recente dell'ultimo update, allora bisogna aggiornare il contatto di Outlook     
                        ' Caso a) Il campo DataUpdate non è vuoto
                        ' Caso b) Ma la data dell'ultima modifica su Obvenix è maggiore della data dell'ultimo aggiornamento su Outlook

                        If drCurrentRow("DataUpdate").ToString <> Nothing Then
                            ' A row whose DataUpdate is newer than its OutlookUpdate is pushed to
                            ' Outlook. For example, a DataUpdate of 12/03 09:00 against an
                            ' OutlookUpdate of 11/03 18:00 triggers an update, while equal values
                            ' at whole-second precision do not.
                            If CDate(FormatDateTime(drCurrentRow("DataUpdate"), DateFormat.GeneralDate)) > CDate(FormatDateTime(drCurrentRow("OutlookUpdate"), DateFormat.GeneralDate)) Then
                                Call CreaAggiornaContattoOutlook(drCurrentRow, otl_AppoContact)
                            End If
                        End If
                    Catch myException As Exception
                        ' This inner handler catches a failure on one row, so the loop moves on to
                        ' the next row instead of ending the pass.
                        MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : SincronizzaLegalSystemOutlook", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                End If
            Next
        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : SincronizzaLegalSystemOutlook", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            myDataTableCollection = Nothing
            ' This runs before the UI reset below, so the shared table is released even when the
            ' query itself failed.
            myDataTable.Dispose()
        End Try

        pgContatti.Visible = False
        lblAttendere.Visible = False
        btnSincronizza.Enabled = True
        btnAnnulla.Enabled = True
    End Sub
    ''' <summary>
    ''' Builds and runs one INSERT, or one UPDATE when bIsAggiorna is True, from an Outlook contact.
    ''' It produces two texts in parallel: one with #MM/dd/yyyy# literals for OleDbCommand, one with
    ''' dd/MM/yyyy strings passed through TYPED or TYPED_ORA for SqlCommand. lIdAnagrafica is used
    ''' only for an update.
    ''' </summary>
    Private Sub CreaAggiornaAnagraficaLegalSystem(ByVal otl_AppoContact As Outlook.ContactItem, Optional ByVal bIsAggiorna As Boolean = False, Optional ByVal lIdAnagrafica As Long = 0)
        Dim strAnagraficaOleDb As String
        Dim strAnagraficaSql As String

        Dim strNome As String
        Dim strCognome As String
        Dim bIsFisicaGiuridica As Boolean
        Dim strSesso As String

        Dim strDataNascita As String
        Dim strDataNascitaTemp As String

        Dim strCodiceFiscale As String
        Dim strNumCivicoRes As String
        Dim strPartitaIva As String
        Dim strNote As String
        Dim strCAP As String

        Dim strCitta As String
        Dim strNazionalita As String
        Dim strNumeroFax As String
        Dim strNumeroTel As String
        Dim strNumeroTel_2 As String
        Dim strNumeroTel_3 As String

        Dim strNumeroTel_4 As String
        Dim strStato As String
        Dim strProvincia As String
        Dim strIndirizzo As String
        Dim strEmail As String

        Dim strCodiceEntry As String
        Dim strOutlookUpdate As String
        Dim strOutlookUpdateTemp As String
        Dim strDataUpdate As String

        Dim strDataUpdateTemp As String

        Dim strTitolo As String
        Dim strProfessione As String


        Try
            ' Contacts without a last name are never written to the table, neither inserted nor
            ' updated.
            If otl_AppoContact.LastName = Nothing Then
                Exit Sub
            End If

            strAnagraficaOleDb = Nothing
            strAnagraficaSql = Nothing

            ' The defaults are SQL text, concatenated into the statement as they are. An unset
            ' text column gets the literal '', the postal code gets a single space in quotes, and
            ' the birth date gets Null.
            strNome = "''"
            strCognome = "''"
            strSesso = "''"

            strDataNascita = "Null"
            strDataNascitaTemp = Nothing

            strCodiceFiscale = "''"
            strNumCivicoRes = "''"
            strPartitaIva = "''"
            strNote = "''"
            strCAP = "' '"

            strCitta = "''"
            strNazionalita = "''"
            strNumeroFax = "''"
            strNumeroTel = "''"

            strNumeroTel_2 = "''"
            strNumeroTel_3 = "''"
            strNumeroTel_4 = "''"

            strStato = "''"
            strProvincia = "''"
            strIndirizzo = "''"
            strEmail = "''"
            strDataUpdate = Nothing

            strDataUpdateTemp = Nothing
            strTitolo = "''"
            strProfessione = "''"

            strCodiceEntry = Nothing
            strOutlookUpdate = Nothing
            strOutlookUpdateTemp = Nothing

            With otl_AppoContact
                If .FirstName <> Nothing Then strNome = Dopap(.FirstName.ToString)
                strCognome = Dopap(.LastName.ToString)

                ' Only the three OlGender values are mapped, to '', 'M' and 'F'. Anagrafica
                ' reverses the mapping, with anything other than M or F becoming unspecified.
                Select Case .Gender
                    Case Outlook.OlGender.olUnspecified
                        strSesso = "''"
                    Case Outlook.OlGender.olMale
                        strSesso = "'M'"
                    Case Outlook.OlGender.olFemale
                        strSesso = "'F'"
                End Select

                ' CDate(Nothing) is the default Date, so the birth date columns are filled only
                ' when Outlook holds a real date. Outlook's no-date value of 1/1/4501 is then
                ' replaced by 01/01/1900.
                If .Birthday <> CDate(Nothing) Then
                    strDataNascita = "#" & Format(.Birthday, "MM/dd/yyyy") & "#"
                    strDataNascitaTemp = Format(.Birthday, "dd/MM/yyyy")
                    If Format(.Birthday, "dd/MM/yyyy") = "01/01/4501" Then
                        strDataNascita = "#01/01/1900#"
                        strDataNascitaTemp = "01/01/1900"
                    End If
                End If


                ' bIsFisicaGiuridica is True when IsSocieta returns False for the last name. It
                ' chooses which address block has priority and which column receives
                ' GovernmentIDNumber.
                bIsFisicaGiuridica = Not IsSocieta(.LastName.ToString)

                ' For one kind of contact the Business fields are read first, then any non-empty
                ' Home fields overwrite them; the other kind reads Home first, then Business. For
                ' example, when the Business block is read first and both streets are filled, the
                ' Home street is kept.
                If bIsFisicaGiuridica = False Then
                    If .BusinessAddressStreet IsNot Nothing Then
                        ' The street is not passed through Dopap yet, because GetNumCivicoRes
                        ' first has to split the house number off the raw text.
                        strIndirizzo = .BusinessAddressStreet.ToString

                        If .BusinessAddressPostalCode IsNot Nothing Then
                            strCAP = Dopap(.BusinessAddressPostalCode.ToString)
                        Else
                            strCAP = "' '"
                        End If
                    End If

                    If .BusinessAddressCity IsNot Nothing Then strCitta = Dopap(.BusinessAddressCity.ToString)
                    If .BusinessAddressState IsNot Nothing Then strProvincia = Dopap(.BusinessAddressState.ToString)
                    If .BusinessTelephoneNumber IsNot Nothing Then strNumeroTel = Dopap(.BusinessTelephoneNumber.ToString)
                    If .BusinessFaxNumber IsNot Nothing Then strNumeroFax = Dopap(.BusinessFaxNumber.ToString)

                    ' The overriding reads use <> Nothing, which is also false for an empty
                    ' string. An empty field in the second block therefore never blanks a value
                    ' taken from the first block.
                    If .HomeAddressStreet <> Nothing Then
                        strIndirizzo = .HomeAddressStreet.ToString
                        If .HomeAddressPostalCode IsNot Nothing Then
                            strCAP = Dopap(.HomeAddressPostalCode.ToString)
                        Else
                            strCAP = "' '"
                        End If
                    End If

                    If .HomeAddressCity <> Nothing Then strCitta = Dopap(.HomeAddressCity.ToString)
                    If .HomeAddressState <> Nothing Then strProvincia = Dopap(.HomeAddressState.ToString)
                    If .HomeTelephoneNumber <> Nothing Then strNumeroTel = Dopap(.HomeTelephoneNumber.ToString)
                    If .HomeFaxNumber <> Nothing Then strNumeroFax = Dopap(.HomeFaxNumber.ToString)
                Else
                    If .HomeAddressStreet IsNot Nothing Then
                        strIndirizzo = .HomeAddressStreet.ToString
                        If .HomeAddressPostalCode IsNot Nothing Then
                            strCAP = Dopap(.HomeAddressPostalCode.ToString)
                        Else
                            strCAP = "' '"
                        End If
                    End If

                    If .HomeAddressCity IsNot Nothing Then strCitta = Dopap(.HomeAddressCity.ToString)
                    If .HomeAddressState IsNot Nothing Then strProvincia = Dopap(.HomeAddressState.ToString)
                    If .HomeTelephoneNumber IsNot Nothing Then strNumeroTel = Dopap(.HomeTelephoneNumber.ToString)
                    If .HomeFaxNumber IsNot Nothing Then strNumeroFax = Dopap(.HomeFaxNumber.ToString)

                    If .BusinessAddressStreet <> Nothing Then
                        strIndirizzo = .BusinessAddressStreet.ToString

                        If .BusinessAddressPostalCode IsNot Nothing Then
                            strCAP = Dopap(.BusinessAddressPostalCode.ToString)
                        Else
                            strCAP = "' '"
                        End If
                    End If

                    If .BusinessAddressCity <> Nothing Then strCitta = Dopap(.BusinessAddressCity.ToString)
                    If .BusinessAddressState <> Nothing Then strProvincia = Dopap(.BusinessAddressState.ToString)
                    If .BusinessTelephoneNumber <> Nothing Then strNumeroTel = Dopap(.BusinessTelephoneNumber.ToString)
                    If .BusinessFaxNumber <> Nothing Then strNumeroFax = Dopap(.BusinessFaxNumber.ToString)
                End If

                ' One Outlook field holds both ids. It goes to CodiceFiscale when
                ' bIsFisicaGiuridica is True and to PartitaIva otherwise, mirroring how Anagrafica
                ' writes it back.
                If .GovernmentIDNumber IsNot Nothing Then
                    If bIsFisicaGiuridica = True Then
                        strCodiceFiscale = Dopap(.GovernmentIDNumber)
                    Else
                        strPartitaIva = Dopap(.GovernmentIDNumber)
                    End If
                End If

                If .Body IsNot Nothing Then
                    ' Notes are trimmed, apostrophes are removed, and CR and LF each become a
                    ' space, so text on two lines ends up as one line with two spaces where the
                    ' line break was.
                    strNote = .Body.Trim
                    strNote = strNote.Replace("'", Nothing)
                    strNote = strNote.Replace(vbCr, " ")
                    strNote = strNote.Replace(vbLf, " ")
                    strNote = strNote.Replace(vbCrLf, " ")
                    strNote = Dopap(strNote)
                End If

                If .Language IsNot Nothing Then strNazionalita = Dopap(.Language)
                If .HomeAddressCountry IsNot Nothing Then strStato = Dopap(.HomeAddressCountry)
                ' For a contact with bIsFisicaGiuridica False, the Business country overrides the
                ' Home country.
                If bIsFisicaGiuridica = False AndAlso .BusinessAddressCountry IsNot Nothing Then strStato = Dopap(.BusinessAddressCountry)
                If .Email1Address IsNot Nothing Then strEmail = Dopap(.Email1Address)

                ' DataUpdate and OutlookUpdate both come from Now in the same method, so a freshly
                ' written row has equal timestamps to the second.
                strDataUpdate = "#" & Format(Now, "MM/dd/yyyy HH:mm:ss") & "#"
                strDataUpdateTemp = Format(Now, "dd/MM/yyyy HH:mm:ss")

                strNumeroTel_2 = Dopap(.OtherTelephoneNumber)
                strNumeroTel_3 = Dopap(.Business2TelephoneNumber)
                strNumeroTel_4 = Dopap(.Home2TelephoneNumber)

                strTitolo = Dopap(.Title)
                strProfessione = Dopap(.Profession)

                strCodiceEntry = Dopap(.EntryID)

                strOutlookUpdate = "#" & Format(Now, "MM/dd/yyyy HH:mm:ss") & "#"
                strOutlookUpdateTemp = Format(Now, "dd/MM/yyyy HH:mm:ss")
            End With

            If bIsAggiorna = True Then
                strAnagraficaOleDb = "UPDATE ANAGRAFICA SET "
                strAnagraficaSql = strAnagraficaOleDb
            Else
                ' The two column lists differ: the Sql one also names IsSostitutoImposta. Every
                ' append below must keep the order of its column list, because for an INSERT the
                ' values are positional.
                strAnagraficaOleDb = "INSERT INTO ANAGRAFICA (Nome, Cognome, IsFisicaGiuridica, Sesso, DataNascita, PartitaIva, CodiceFiscale, IndirizzoRes, NumCivicoRes, CapRes, CittaRes, ProvRes, NumeroFax, NumeroTel, StatoCivile, TipoSocieta, [Note], Nazionalita, Stato, Email, DataUpdate, NumeroTel_2, NumeroTel_3, NumeroTel_4, Titolo, Professione, EntryIdOutlook, OutlookUpdate)  VALUES ("
                strAnagraficaSql = "INSERT INTO ANAGRAFICA (Nome, Cognome, IsFisicaGiuridica, Sesso, DataNascita, PartitaIva, CodiceFiscale, IndirizzoRes, NumCivicoRes, CapRes, CittaRes, ProvRes, NumeroFax, NumeroTel, StatoCivile, TipoSocieta, Note, Nazionalita, Stato, Email, DataUpdate, NumeroTel_2, NumeroTel_3, NumeroTel_4, Titolo, Professione, IsSostitutoImposta, EntryIdOutlook, OutlookUpdate)  VALUES ("
            End If

            ' For an UPDATE, IIf adds "Column = " before each value, producing a SET list. For an
            ' INSERT it adds nothing, so the same appends produce the VALUES list.
            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Nome = ", Nothing) & strNome & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Nome = ", Nothing) & strNome & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Cognome = ", Nothing) & strCognome & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Cognome = ", Nothing) & strCognome & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "IsFisicaGiuridica = ", Nothing) & IIf(bIsFisicaGiuridica, "True", "False") & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "IsFisicaGiuridica = ", Nothing) & IIf(bIsFisicaGiuridica, "'True'", "'False'") & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Sesso = ", Nothing) & strSesso & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Sesso = ", Nothing) & strSesso & ", "

            ' On an UPDATE the birth date is written only when the contact has one, so a stored
            ' date is never cleared. An INSERT always writes the column, Null included.
            If bIsAggiorna Then
                If strDataNascita <> "Null" Then
                    strAnagraficaOleDb = strAnagraficaOleDb & "DataNascita = " & strDataNascita & ", "
                    strAnagraficaSql = strAnagraficaSql & "DataNascita = " & TYPED(strDataNascitaTemp) & ", "
                End If
            Else
                strAnagraficaOleDb = strAnagraficaOleDb & strDataNascita & ", "
                strAnagraficaSql = strAnagraficaSql & TYPED(strDataNascitaTemp) & ", "
            End If

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "PartitaIva = ", Nothing) & strPartitaIva & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "PartitaIva = ", Nothing) & strPartitaIva & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "CodiceFiscale = ", Nothing) & strCodiceFiscale & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "CodiceFiscale = ", Nothing) & strCodiceFiscale & ", "

            ' A street was found when the text is no longer the default ''. GetNumCivicoRes then
            ' returns the house number and trims the street in place through its ByRef parameter.
            If strIndirizzo <> "''" Then
                strNumCivicoRes = Dopap(GetNumCivicoRes(strIndirizzo))
                strIndirizzo = Dopap(strIndirizzo)
            End If

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "IndirizzoRes = ", Nothing) & strIndirizzo & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "IndirizzoRes = ", Nothing) & strIndirizzo & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "NumCivicoRes = ", Nothing) & strNumCivicoRes & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "NumCivicoRes = ", Nothing) & strNumCivicoRes & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "CapRes = ", Nothing) & strCAP & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "CapRes = ", Nothing) & strCAP & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "CittaRes = ", Nothing) & strCitta & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "CittaRes = ", Nothing) & strCitta & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "ProvRes = ", Nothing) & strProvincia & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "ProvRes = ", Nothing) & strProvincia & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "NumeroFax = ", Nothing) & strNumeroFax & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "NumeroFax = ", Nothing) & strNumeroFax & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "NumeroTel = ", Nothing) & strNumeroTel & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "NumeroTel = ", Nothing) & strNumeroTel & ", "

            ' StatoCivile and TipoSocieta are always written as 1, on inserts and on updates
            ' alike.
            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "StatoCivile = ", Nothing) & "1" & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "StatoCivile = ", Nothing) & "1" & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "TipoSocieta = ", Nothing) & "1" & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "TipoSocieta = ", Nothing) & "1" & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "[Note] = ", Nothing) & strNote & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Note = ", Nothing) & strNote & ", "


            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Nazionalita = ", Nothing) & strNazionalita & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Nazionalita = ", Nothing) & strNazionalita & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Stato = ", Nothing) & strStato & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Stato = ", Nothing) & strStato & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Email = ", Nothing) & strEmail & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Email = ", Nothing) & strEmail & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "DataUpdate = ", Nothing) & strDataUpdate & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "DataUpdate = ", Nothing) & TYPED_ORA(strDataUpdateTemp) & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "NumeroTel_2 = ", Nothing) & strNumeroTel_2 & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "NumeroTel_2 = ", Nothing) & strNumeroTel_2 & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "NumeroTel_3 = ", Nothing) & strNumeroTel_3 & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "NumeroTel_3 = ", Nothing) & strNumeroTel_3 & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "NumeroTel_4 = ", Nothing) & strNumeroTel_4 & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "NumeroTel_4 = ", Nothing) & strNumeroTel_4 & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Titolo = ", Nothing) & strTitolo & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Titolo = ", Nothing) & strTitolo & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "Professione = ", Nothing) & strProfessione & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "Professione = ", Nothing) & strProfessione & ", "

            ' This column is appended to the Sql text only, matching its extra entry in the Sql
            ' INSERT column list.
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "IsSostitutoImposta = ", Nothing) & "'False'" & ", "

            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "EntryIdOutlook = ", Nothing) & strCodiceEntry & ", "
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "EntryIdOutlook = ", Nothing) & strCodiceEntry & ", "

            ' The last value closes the statement. An UPDATE ends with a WHERE on ID_Ana, and an
            ' INSERT ends with the closing parenthesis of VALUES.
            strAnagraficaOleDb = strAnagraficaOleDb & IIf(bIsAggiorna, "OutlookUpdate = ", Nothing) & strOutlookUpdate & IIf(bIsAggiorna, " WHERE ID_Ana = " & lIdAnagrafica, " )") & ""
            strAnagraficaSql = strAnagraficaSql & IIf(bIsAggiorna, "OutlookUpdate = ", Nothing) & TYPED_ORA(strOutlookUpdateTemp) & IIf(bIsAggiorna, " WHERE ID_Ana = " & lIdAnagrafica, " )") & ""

            myMelmelorAccess.OleDbCommand = strAnagraficaOleDb
            myMelmelorAccess.SqlCommand = strAnagraficaSql
            myMelmelorAccess.ExecuteNonQuery()

            ' Aggiunge nelle categorie "LegalSystem" su Outlook.
            If otl_AppoContact.Categories <> Nothing Then
                If otl_AppoContact.Categories.Contains("LegalSystem") = False Then
                    otl_AppoContact.Categories = otl_AppoContact.Categories & ";" & "LegalSystem"
                    otl_AppoContact.Save()
                End If
            Else
                otl_AppoContact.Categories = "LegalSystem"
                otl_AppoContact.Save()
            End If

        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : CreaAggiornaAnagraficaLegalSystem", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Splits an address at its last comma. For example, "Via Roma, 12" returns "12" and leaves
    ''' "Via Roma" in the ByRef argument. Without a comma it returns "" and leaves the address
    ''' unchanged. A comma at position 0 returns the text after it but keeps the address whole.
    ''' </summary>
    Private Function GetNumCivicoRes(ByRef strIndirizzo As String) As String
        Dim strAppoIndirizzo As String

        strAppoIndirizzo = strIndirizzo
        GetNumCivicoRes = ""
        If strAppoIndirizzo.LastIndexOf(",") >= 0 Then
            GetNumCivicoRes = strAppoIndirizzo.Substring(strAppoIndirizzo.LastIndexOf(",") + 1, strAppoIndirizzo.Length - strAppoIndirizzo.LastIndexOf(",") - 1).Trim
        End If

        If strIndirizzo <> Nothing Then
            If strAppoIndirizzo.LastIndexOf(",") > 0 Then
                strIndirizzo = strAppoIndirizzo.Substring(0, strAppoIndirizzo.LastIndexOf(","))

            Else
                strIndirizzo = strAppoIndirizzo
            End If
        End If
    End Function

    ''' <summary>
    ''' Fills a contact from a row, saves it, then stores the contact's EntryID and a fresh
    ''' OutlookUpdate back in the row. Save must come first, because a newly added item gets its
    ''' EntryID only when it is saved.
    ''' </summary>
    Private Sub CreaAggiornaContattoOutlook(ByVal drAppoRow As DataRow, ByVal otl_AppoContact As Outlook.ContactItem)
        Dim strIdAna As String = Nothing

        Try
            ' The row is read as "Id_Ana" while the query selects "ID_Ana". DataRow column lookup
            ' falls back to a case-insensitive match, so the same column is found.
            strIdAna = drAppoRow("Id_Ana").ToString
        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : CreaAggiornaContattoOutlook", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        Call Anagrafica(drAppoRow, otl_AppoContact)
        otl_AppoContact.Save()
        Call AggiornaAnagraficaLegalSystem(strIdAna, otl_AppoContact)
    End Sub
    ''' <summary>
    ''' Copies one table row onto an Outlook contact without saving it. The caller saves it.
    ''' </summary>
    Private Sub Anagrafica(ByVal drAppoRow As DataRow, ByVal otl_AppoContact As Outlook.ContactItem)
        With otl_AppoContact

            If .Categories <> Nothing Then
                If .Categories <> Nothing Then
                    If .Categories.Contains("LegalSystem") = False Then
                        ' The tag is appended after a space and a semicolon to existing
                        ' categories. The Contains test keeps it from being added twice.
                        .Categories = .Categories & " " & ";LegalSystem"
                    End If
                End If
            Else
                .Categories = "LegalSystem"
            End If

            .FirstName = drAppoRow("Nome").ToString
            .LastName = drAppoRow("Cognome").ToString

            Select Case drAppoRow("Sesso").ToString
                Case "M"
                    .Gender = Outlook.OlGender.olMale
                Case "F"
                    .Gender = Outlook.OlGender.olFemale
                Case Else
                    .Gender = Outlook.OlGender.olUnspecified
            End Select

            ' IsFisicaGiuridica False fills the Business address, fax, phone and PartitaIva
            ' fields; True fills the Home ones and CodiceFiscale. This mirrors the field priority
            ' in CreaAggiornaAnagraficaLegalSystem.
            If CBool(drAppoRow("IsFisicaGiuridica")) = False Then

                .GovernmentIDNumber = drAppoRow("PartitaIva").ToString

                .BusinessAddressCity = drAppoRow("CittaRes").ToString
                .BusinessAddressPostalCode = drAppoRow("CapRes").ToString
                .BusinessAddressState = drAppoRow("ProvRes").ToString

                ' The house number is rejoined to the street with ", ", which is the separator
                ' GetNumCivicoRes splits on when the contact is read back.
                .BusinessAddressStreet = drAppoRow("IndirizzoRes").ToString & IIf(drAppoRow("NumCivicoRes").ToString <> Nothing, ", " & drAppoRow("NumCivicoRes").ToString, Nothing)
                .BusinessAddressCountry = drAppoRow("Stato").ToString

                .BusinessFaxNumber = drAppoRow("NumeroFax").ToString
                .BusinessTelephoneNumber = drAppoRow("NumeroTel").ToString
            Else
                .GovernmentIDNumber = drAppoRow("CodiceFiscale").ToString

                .HomeAddressCity = drAppoRow("CittaRes").ToString
                .HomeAddressPostalCode = drAppoRow("CapRes").ToString
                .HomeAddressState = drAppoRow("ProvRes").ToString

                .HomeAddressStreet = drAppoRow("IndirizzoRes").ToString & IIf(drAppoRow("NumCivicoRes").ToString <> Nothing, ", " & drAppoRow("NumCivicoRes").ToString, Nothing)
                .HomeAddressCountry = drAppoRow("Stato").ToString

                .HomeFaxNumber = drAppoRow("NumeroFax").ToString
                .HomeTelephoneNumber = drAppoRow("NumeroTel").ToString
            End If

            .OtherTelephoneNumber = drAppoRow("NumeroTel_2").ToString
            .Business2TelephoneNumber = drAppoRow("NumeroTel_3").ToString
            .Home2TelephoneNumber = drAppoRow("NumeroTel_4").ToString

            .Language = drAppoRow("Nazionalita").ToString

            .Title = drAppoRow("Titolo").ToString
            .Profession = drAppoRow("Professione").ToString

            .Email1Address = drAppoRow("Email").ToString
            .Body = drAppoRow("Note").ToString

        End With
    End Sub
    ''' <summary>
    ''' Adds extra addresses for one table row as text user properties on the contact, without
    ''' saving it. Each RECAPITIULTERIORI row supplies up to three groups of fields, with suffixes
    ''' 0, 1 and 2.
    ''' </summary>
    Private Sub RecapitiUlteriori(ByVal strIdAna As String, ByVal otl_AppoContact As Outlook.ContactItem)
        Dim drAppoRows() As DataRow
        Dim drAppoRow As DataRow
        Dim intRecord As Integer

        Try

            intRecord = 0
            myMelmelorAccess.SqlCommand = "SELECT * FROM RECAPITIULTERIORI WHERE R_IdAnagrafica = " & strIdAna
            myMelmelorAccess.OleDbCommand = "SELECT * FROM RECAPITIULTERIORI WHERE R_IdAnagrafica = " & strIdAna
            myDataTableCollection = myMelmelorAccess.Execute()
            myDataTable = myDataTableCollection.Item(0)
            drAppoRows = myDataTable.Select()

            For Each drAppoRow In drAppoRows
                intRecord = intRecord + 1

                With otl_AppoContact
                    If drAppoRow("IndirizzoUlt0").ToString <> Nothing Then
                        ' Property names carry only the row counter, so all three address groups
                        ' of one row use the same names, such as "Recapiti Ulteriori 1 -
                        ' Indirizzo".
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Indirizzo", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("IndirizzoUlt0").ToString & IIf(drAppoRow("NCiv0").ToString <> Nothing, ", " & drAppoRow("NCiv0").ToString, Nothing)
                    End If
                    If drAppoRow("CapUlt0").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Cap", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("CapUlt0").ToString
                    End If
                    If drAppoRow("CittaUlt0").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Città", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("CittaUlt0").ToString
                    End If
                    If drAppoRow("ProvUlt0").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Prov.", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("ProvUlt0").ToString
                    End If
                    If drAppoRow("Faxult0").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Fax", Outlook.OlUserPropertyType.olText).Value = _
                           drAppoRow("Faxult0").ToString
                    End If
                    If drAppoRow("TelUlt0").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Tel.", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("TelUlt0").ToString
                    End If

                    If drAppoRow("IndirizzoUlt1").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Indirizzo", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("IndirizzoUlt1").ToString & IIf(drAppoRow("NCiv1").ToString <> Nothing, ", " & drAppoRow("NCiv1").ToString, Nothing)
                    End If
                    If drAppoRow("CapUlt1").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Cap", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("CapUlt1").ToString
                    End If
                    If drAppoRow("CittaUlt1").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Città", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("CittaUlt1").ToString
                    End If
                    If drAppoRow("ProvUlt1").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Prov.", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("ProvUlt1").ToString
                    End If
                    If drAppoRow("Faxult1").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Fax", Outlook.OlUserPropertyType.olText).Value = _
                           drAppoRow("Faxult1").ToString
                    End If
                    If drAppoRow("TelUlt1").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Tel.", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("TelUlt1").ToString
                    End If

                    If drAppoRow("IndirizzoUlt2").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Indirizzo", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("IndirizzoUlt2").ToString & IIf(drAppoRow("NCiv2").ToString <> Nothing, ", " & drAppoRow("NCiv2").ToString, Nothing)
                    End If
                    If drAppoRow("CapUlt2").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Cap", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("CapUlt2").ToString
                    End If
                    If drAppoRow("CittaUlt2").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Città", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("CittaUlt2").ToString
                    End If
                    If drAppoRow("ProvUlt2").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Prov.", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("ProvUlt2").ToString
                    End If
                    If drAppoRow("Faxult2").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Fax", Outlook.OlUserPropertyType.olText).Value = _
                           drAppoRow("Faxult2").ToString
                    End If
                    If drAppoRow("TelUlt2").ToString <> Nothing Then
                        .UserProperties.Add("Recapiti Ulteriori " & intRecord & " - Tel.", Outlook.OlUserPropertyType.olText).Value = _
                            drAppoRow("TelUlt2").ToString
                    End If
                End With
            Next
        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : RecapitiUlteriori", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Links a row to an Outlook contact by storing its EntryID and stamping OutlookUpdate with the
    ''' current time. This fresh OutlookUpdate is what later DataUpdate and LastModificationTime
    ''' comparisons are measured against.
    ''' </summary>
    Private Sub AggiornaAnagraficaLegalSystem(ByVal strIdAna As String, ByVal otl_AppoContact As Outlook.ContactItem)
        Try
            myMelmelorAccess.SqlCommand = "UPDATE Anagrafica SET EntryIdOutlook = " & "'" & otl_AppoContact.EntryID & "'," & _
                                         " OutlookUpdate = " & TYPED_ORA(Format(Now, "dd/MM/yyyy HH:mm:ss")) & _
                                         " WHERE ID_Ana = " & strIdAna
            myMelmelorAccess.OleDbCommand = "UPDATE Anagrafica SET EntryIdOutlook = " & "'" & otl_AppoContact.EntryID & "'," & _
                                           " OutlookUpdate = #" & Format(Now, "MM/dd/yyyy HH:mm:ss") & "#" & _
                                           " WHERE ID_Ana = " & strIdAna
            myMelmelorAccess.ExecuteNonQuery()

        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : AggiornaAnagraficaLegalSystem", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Unlinks a row whose Outlook contact no longer exists. The OutlookUpdate stamp is kept
    ''' non-null so that SincronizzaLegalSystemOutlook puts the row in case 2 and does not recreate
    ''' the contact.
    ''' </summary>
    Private Sub CancellaEntryIdLegalSystem(ByVal drCurrentRow As DataRow)
        Try
            myMelmelorAccess.SqlCommand = "UPDATE Anagrafica " & _
                                         "SET EntryIdOutlook = Null, " & _
                                         "OutlookUpdate = " & TYPED_ORA(Format(Now, "dd/MM/yyyy HH:mm:ss")) & _
                                         " WHERE " & _
                                         "ID_Ana = " & drCurrentRow.Item("ID_Ana")

            myMelmelorAccess.OleDbCommand = "UPDATE Anagrafica " & _
                                          "SET EntryIdOutlook = Null, " & _
                                          " OutlookUpdate = #" & Format(Now, "MM/dd/yyyy HH:mm:ss") & "# " & _
                                          " WHERE " & _
                                          " ID_Ana = " & drCurrentRow.Item("ID_Ana")
            myMelmelorAccess.ExecuteNonQuery()

        Catch myException As Exception
            MessageBox.Show(myException.Message & vbCrLf & vbCrLf & "Routine : CancellaEntryIdLegalSystem", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every item in the default Contacts folder in two phases. All EntryIDs are collected
    ''' first, then each item is fetched by id and deleted, so the folder's Items collection is not
    ''' changed while it is being enumerated.
    ''' </summary>
    Private Sub EliminaTuttiContatti()

        Dim otl_MAPIFolder As Outlook.MAPIFolder
        Dim myContactItem As Outlook.ContactItem
        Dim otl_ContactItem As Outlook.ContactItem
        Dim colMyList As Collection
        Dim myListItem As Object

        otl_MAPIFolder = Globals.ThisApplication.otl_NameSpace.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderContacts)
        colMyList = New Collection

        ' The loop variable is typed ContactItem, so each item in the folder is cast to that type
        ' as it is enumerated.
        For Each myContactItem In otl_MAPIFolder.Items
            colMyList.Add(myContactItem.EntryID.ToString)
        Next

        For Each myListItem In colMyList
            otl_ContactItem = Globals.ThisApplication.otl_NameSpace.GetItemFromID(myListItem)
            otl_ContactItem.Delete()
        Next

        colMyList.Clear()
    End Sub
End Class
