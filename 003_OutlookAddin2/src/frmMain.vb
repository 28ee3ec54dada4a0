' Files Outlook mails under a case (pratica): each chosen mail is saved as a .msg file in the
' case's folder, and a row pointing to that file is inserted into the Documenti table. On load the
' form takes its mails from one of two places, chosen by Globals.ThisApplication.strSender. It
' either lists every mail in the Explorer selection in a checkable grid, or keeps the single mail
' of the open inspector. It then fills three lookups from one query and may preselect a case
' remembered in the registry. Closing any lookup popup sets lIdPra and moves the other two lookups
' to the same case, and only then is OK enabled. OK calls SalvaEmail for each mail to write the
' file, then SalvaLink to record the returned path under lIdPra.
Imports System.windows.Forms
Imports System.Data.SqlClient
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Tools
Imports System.Runtime.InteropServices
Imports DevExpress.Utils

Public Class frmMain

    ''' <summary>
    ''' ID_Pra of the chosen case. It is written by SelezionaPratica and by the three Closed
    ''' handlers, and read by SalvaEmail for the folder name and by SalvaLink as Codice_pra, so it
    ''' must be set before OK runs.
    ''' </summary>
    Friend lIdPra As Long
    Friend lIdAnaCliente As Long
    Friend lIdAnaControparte As Long
    Private szPartiPratica As String
    Private selectedItems As New ArrayList
    ''' <summary>
    ''' In inspector mode this holds the open mail from Load until OK. In selection mode it is only
    ''' scratch space while looping over the Explorer selection.
    ''' </summary>
    Private otl_CurrentMail As Outlook.MailItem
    Friend szPos As String
    Private strControparteOldValue As String
    Private strClienteOldValue As String

    ''' <summary>
    ''' Dispose is called by both Annulla and OK, so the connection opened in Load is closed on
    ''' either path.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ChiudiConnessione()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This call sits outside the Try, so a failure to open the connection leaves Load without
        ' the error box below.
        ApriConnessione()
        Try
            ' Every input is disabled and the wait label shown while the mails and the case list
            ' load. The block at the end of the Try undoes this, except for OK.
            Me.UseWaitCursor = True
            btnOk.Enabled = False
            btnAnnulla.Enabled = False
            dgMails.Enabled = False
            cmbPosizione.Enabled = False
            cmbCliente.Enabled = False
            cmbControParte.Enabled = False
            lblAttendere.Visible = True

            selectedItems.Clear()
            dgMails.Rows.Clear()

            ' Any value other than "selection" or "inspector" leaves the grid empty and
            ' otl_CurrentMail Nothing, so OK would save nothing.
            Select Case Globals.ThisApplication.strSender
                Case "selection"
                    ' Non-mail items in the selection, such as meeting requests, fail the TryCast
                    ' and are left out of the grid.
                    For Each obj As Object In Globals.ThisApplication.otl_Explorer.Selection
                        otl_CurrentMail = TryCast(obj, Outlook.MailItem)
                        If otl_CurrentMail IsNot Nothing Then
                            With otl_CurrentMail
                                ' EntryID goes into the first column and is how btnOk_Click later
                                ' finds the Outlook item again. Each row starts checked.
                                dgMails.Rows.Add(.EntryID, True, Format(.ReceivedTime, "dd/MM/yyyy HH:mm"), .Subject, .SenderName)
                            End With
                        End If
                        ' Not kept in selection mode: btnOk_Click sets it again for each mail it
                        ' matches.
                        otl_CurrentMail = Nothing
                    Next
                    ' Shows the form, with its wait label, before CaricaCombo runs the query.
                    Me.Visible = True
                    Me.Refresh()
                    Me.Refresh()
                Case "inspector"
                    ' With one mail there is nothing to choose, so the grid is hidden, the button
                    ' panel moves up under the case panel and the form shrinks by the grid's
                    ' height.
                    pnGrid.Visible = False
                    pnButtons.Top = pnPratica.Top + pnPratica.Height
                    Me.Height = Me.Height - pnGrid.Height
                    otl_CurrentMail = Globals.ThisApplication.otl_MailItem
                    Me.MaximizeBox = False
                    Me.Refresh()
            End Select 'Globals.ThisApplication.strSender

            ' CaricaCombo must run before SelezionaPratica, which looks up the display text in the
            ' bound case list.
            CaricaCombo()

            cmbPosizione.Focus()
            SelezionaPratica()

            Me.UseWaitCursor = False
            ' OK stays disabled even when SelezionaPratica preselected a case. Only the Closed
            ' handlers enable it, so the user must confirm a case in one of the lookups.
            btnOk.Enabled = False
            btnAnnulla.Enabled = True
            dgMails.Enabled = True
            cmbPosizione.Enabled = True
            cmbCliente.Enabled = True
            cmbControParte.Enabled = True
            lblAttendere.Visible = False

        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.NewLine & ControlChars.NewLine & _
                            "Routine : frmMain_Load", _
                            "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Function GetCampo(ByVal myObject As Object) As String
        ' Turns the marker text "NULLO" into Nothing and passes any other value through as its
        ' string. IIf evaluates both branches, so myObject must not be Nothing.
        Return IIf(myObject.ToString = "NULLO", Nothing, myObject.ToString)
    End Function

    ''' <summary>
    ''' Loads one row per case and binds the same table to all three lookups. Each lookup shows a
    ''' different field but uses ID_Pra as its value, so an EditValue copied from one lookup selects
    ''' the same row in the others.
    ''' </summary>
    Private Sub CaricaCombo()
        Try
            Me.Refresh()
            Me.UseWaitCursor = True
            Me.Refresh()

            ' The SQL Server text and the OLE DB text below express the same query and must return
            ' the same column names, because the lookups bind by name. Case 1 is excluded. The
            ' client comes through an inner join, so a case without a matching Anagrafica client
            ' is dropped. The right join keeps cases whose counterpart has no Anagrafica row.
            myMelmelorAccess.SqlCommand = "SELECT ID_Pra,Posizione,Oggetto,Anagrafica.ID_Ana,ID_Cliente,ID_Controparte, " &
                                         " LTrim([Anagrafica].[Cognome])+' '+ CONVERT(NVARCHAR,dbo.IIfNul([Anagrafica].[Nome],'', LTrim([Anagrafica].[Nome]))) AS Cliente,  " &
                                         " dbo.IIf([Id_ControParte],1,LTrim([ControCognome])+ ' ' + CONVERT(NVARCHAR,dbo.IIfNul([ControNome],'',LTrim([Contronome]))),[Anagrafica_1].[Cognome]+ ' ' + CONVERT(NVARCHAR,dbo.IIfNul([Anagrafica_1].[Nome],'',[Anagrafica_1].[Nome]))) AS Controparte, " &
                                         " LTrim([Anagrafica].[Cognome]) AS ClienteToDoc,  " &
                                         " dbo.IIf([Id_ControParte],1,LTrim([ControCognome]),[Anagrafica_1].[Cognome]) AS ControparteToDoc " &
                                         " FROM Anagrafica AS Anagrafica_1 RIGHT JOIN (Anagrafica INNER JOIN Pratica ON Anagrafica.ID_Ana = Pratica.ID_Cliente) ON Anagrafica_1.ID_Ana = Pratica.ID_Controparte " &
                                         "WHERE(((Pratica.ID_Pra) <> 1)) " &
                                         "ORDER BY Posizione"

            myMelmelorAccess.OleDbCommand = "SELECT ID_Pra,Posizione,Oggetto,Anagrafica.ID_Ana,ID_Cliente,ID_Controparte,Pratica.ControCognome, " & _
                                           " Trim([Anagrafica].[Cognome])+' '+ IIf(isnull([Anagrafica].[Nome])  ,'', Trim([Anagrafica].[Nome])) AS Cliente, " & _
                                           " IIf([Id_ControParte]=1,Trim([ControCognome])+ ' ' + IIf(ISNULL([ControNome]),'',Trim([Contronome])),[Anagrafica_1].[Cognome]+ ' ' + IIf(ISNULL([Anagrafica_1].[Nome]),'',[Anagrafica_1].[Nome])) AS Controparte, " & _
                                           " Trim([Anagrafica].[Cognome]) AS ClienteToDoc, " & _
                                           " IIf([Id_ControParte]=1,Trim([ControCognome]),[Anagrafica_1].[Cognome]) AS ControparteToDoc " & _
                                           " FROM Anagrafica AS Anagrafica_1 RIGHT JOIN (Anagrafica INNER JOIN Pratica ON Anagrafica.ID_Ana = Pratica.ID_Cliente) ON Anagrafica_1.ID_Ana = Pratica.ID_Controparte " & _
                                           "WHERE(((Pratica.ID_Pra) <> 1)) " & _
                                           "ORDER BY Posizione"


            ' Only the first table of the returned collection is used.
            myDataTableCollection = myMelmelorAccess.Execute(Nothing)
            myDataTable = myDataTableCollection.Item(0)

            With cmbPosizione
                .EditValue = "1"
                With .Properties
                    .BeginUpdate()
                    .PopupWidth = 300
                    .DisplayMember = "Posizione"
                    ' Every lookup has ID_Pra as its value, so its EditValue is the case ID that
                    ' the Closed handlers convert into lIdPra.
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
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ClienteToDoc", 0, "ClienteToDoc"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ControparteToDoc", 0, "ControparteToDoc"))
                    .Columns("ID_Pra").Visible = False
                    .Columns("ID_Ana").Visible = False
                    .Columns("ID_Cliente").Visible = False
                    .Columns("ID_Controparte").Visible = False
                    .Columns("ClienteToDoc").Visible = False
                    .Columns("ControparteToDoc").Visible = False
                    .ShowFooter = False
                    ' OnlyInPopup makes typed text search inside the open popup list.
                    .SearchMode = DevExpress.XtraEditors.Controls.SearchMode.OnlyInPopup
                    .ShowLines = True
                    .HotTrackItems = True
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    .AllowNullInput = DefaultBoolean.False
                    .ImmediatePopup = False
                    .EndUpdate()
                End With
            End With

            With cmbCliente
                '''''cliente'''''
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
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ClienteToDoc", 0, "ClienteToDoc"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ControparteToDoc", 0, "ControparteToDoc"))
                    .Columns("ID_Pra").Visible = False
                    .Columns("ID_Ana").Visible = False
                    .Columns("ID_Cliente").Visible = False
                    .Columns("ID_Controparte").Visible = False
                    .Columns("ClienteToDoc").Visible = False
                    .Columns("ControparteToDoc").Visible = False
                    .ShowFooter = False
                    .SearchMode = DevExpress.XtraEditors.Controls.SearchMode.OnlyInPopup
                    .ShowLines = True
                    .HotTrackItems = True
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    .AllowNullInput = DefaultBoolean.False
                    ' AutoSearchColumnIndex is a position among the visible columns built above
                    ' (Posizione, Cliente, Controparte, Oggetto), so reordering the Add calls or
                    ' hiding a column changes which column is searched.
                    .AutoSearchColumnIndex = 1
                    .ImmediatePopup = False
                    .EndUpdate()
                End With
                ' The client lookup starts with no row selected until a case is chosen.
                .ItemIndex = -1
            End With

            With cmbControParte
                '''''controparte'''''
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
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ClienteToDoc", 0, "ClienteToDoc"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ControparteToDoc", 0, "ControparteToDoc"))
                    .Columns("ID_Pra").Visible = False
                    .Columns("ID_Ana").Visible = False
                    .Columns("ID_Cliente").Visible = False
                    .Columns("ID_Controparte").Visible = False
                    .Columns("ClienteToDoc").Visible = False
                    .Columns("ControparteToDoc").Visible = False
                    .ShowFooter = False
                    .SearchMode = DevExpress.XtraEditors.Controls.SearchMode.OnlyInPopup
                    .ShowLines = True
                    .HotTrackItems = True
                    .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
                    .AllowNullInput = DefaultBoolean.False
                    ' Among the four visible columns, index 2 is Controparte, so typing searches
                    ' by counterpart name.
                    .AutoSearchColumnIndex = 2
                    .ImmediatePopup = False
                    .EndUpdate()
                End With
                ' Like the client lookup, the counterpart lookup starts empty.
                .ItemIndex = -1
            End With

            myDataTableCollection = Nothing
            myDataTable.Dispose()

            Me.Refresh()
            Me.UseWaitCursor = False
            Me.Refresh()

        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.NewLine & ControlChars.NewLine & _
                            "Routine : CaricaComboPosizione", _
                            "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub SelezionaPratica()
        Try
            ' The last case ID stored under the add-in's Shared registry key, read as text. A
            ' missing value or "-1" means no case to preselect.
            Dim Id_Pratica As String = My.Computer.Registry.GetValue(Globals.ThisApplication.strRegLegalOutlook & "\Shared", "Id_Pratica", Nothing)
            If Id_Pratica <> Nothing And Id_Pratica <> "-1" Then
                ' A value that is not a number makes CLng throw, which is shown by the Catch
                ' below.
                lIdPra = CLng(Id_Pratica)
                ' Shows the Posizione of that case in the first lookup only. The client and
                ' counterpart lookups are not moved here.
                cmbPosizione.Text = cmbPosizione.Properties.GetDisplayText(Id_Pratica)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message & ControlChars.NewLine & ControlChars.NewLine & _
                            "Routine : SelezionaPratica", _
                            "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub btnAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAnnulla.Click
        Dispose()
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The sender column takes the width left after ColId and ColOggetto, minus 40. For
        ' example, a 600-wide grid with columns of 100 and 250 gives 210.
        ColMittente.Width = dgMails.Width - ColId.Width - ColOggetto.Width - 40
    End Sub

    Private Sub btnCancellaSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancellaSel.Click
        ' The Annulla and select-all buttons only change the check column. Nothing is filed until
        ' OK.
        For Each r As DataGridViewRow In dgMails.Rows
            r.Cells(ColCheck.Index).Value = False
        Next
    End Sub

    Private Sub btnSelezionaTutto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelezionaTutto.Click
        For Each r As DataGridViewRow In dgMails.Rows
            r.Cells(ColCheck.Index).Value = True
        Next
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim strPathCompleto As String = Nothing

        Select Case Globals.ThisApplication.strSender
            Case "selection"
                ' For each checked row, the whole current Explorer selection is scanned for the
                ' item with that EntryID. A mail that has left the selection since Load finds no
                ' match and is skipped without a message.
                For Each _Row As DataGridViewRow In dgMails.Rows
                    If _Row.Cells(ColCheck.Index).Value = True Then
                        For Each obj As Object In Globals.ThisApplication.otl_Explorer.Selection
                            otl_CurrentMail = TryCast(obj, Outlook.MailItem)
                            If otl_CurrentMail IsNot Nothing AndAlso otl_CurrentMail.EntryID = _Row.Cells(ColId.Index).Value Then
                                strPathCompleto = SalvaEmail(otl_CurrentMail)
                                ' SalvaEmail returns Nothing after a failure it has already
                                ' reported, so no Documenti row is written for that mail.
                                If strPathCompleto <> Nothing Then
                                    SalvaLink(strPathCompleto.Trim, otl_CurrentMail.Subject.Trim)
                                End If
                            End If
                        Next
                    End If
                Next
            Case "inspector"
                strPathCompleto = SalvaEmail(otl_CurrentMail)
                If strPathCompleto <> Nothing Then
                    SalvaLink(strPathCompleto.Trim, otl_CurrentMail.Subject.Trim)
                End If
        End Select
        ' Shown once after the loop whatever happened to each mail. Failures have already raised
        ' their own message boxes.
        MessageBox.Show("I messaggi di posta selezionati sono stati salvati.", "LegalSystem OutloookAddin", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Tells the inspector's caller that the user filed the mail (Annulla leaves None).
        DialogResult = DialogResult.OK
        Dispose()
    End Sub

    ''' <summary>
    ''' Builds the case folder path from the documents root and a name derived from lIdPra, the
    ''' Posizione text and the client and counterpart surnames. It saves the mail there and returns
    ''' the full path, or Nothing on any error.
    ''' </summary>
    Private Function SalvaEmail(ByVal otl_AppoEmail As Outlook.MailItem) As String
        Dim strPathCompleto As String = Nothing
        Try
            Dim strPathDocumentiPratica As String = GetPathDocumentiPratica()
            ' GetColumnValue reads the row currently selected in each lookup. If no row is
            ' selected it returns Nothing, ToString then throws, and the Catch reports the error.
            Dim strNomeCartella As String = OttieniNomePerCartellaDiPratica_SINGOLA(lIdPra, cmbPosizione.Text.Trim(), cmbCliente.GetColumnValue("ClienteToDoc").ToString().Trim(), cmbControParte.GetColumnValue("ControparteToDoc").ToString().Trim())
            Dim strPathCartellaPratica As String = System.IO.Path.Combine(strPathDocumentiPratica, strNomeCartella).Trim()

            ' The first mail filed for a case creates its folder and records the folder itself in
            ' Documenti, flagged as a case folder, before the mail's own row.
            If Not My.Computer.FileSystem.DirectoryExists(strPathCartellaPratica) Then
                My.Computer.FileSystem.CreateDirectory(strPathCartellaPratica)
                SalvaLink(strPathCartellaPratica, strNomeCartella, True)
            End If

            ' Files are named by the current minute, in yyyyMMdd_HHmm.msg form. Two mails saved in
            ' the same minute collide, so the second one takes the path from
            ' GetPercorsoIncrementato.
            strPathCompleto = System.IO.Path.Combine(strPathCartellaPratica, Format(Now(), "yyyyMMdd_HHmm") & ".msg")

            If My.Computer.FileSystem.FileExists(strPathCompleto) Then
                strPathCompleto = GetPercorsoIncrementato(strPathCompleto)
            End If
            otl_AppoEmail.SaveAs(strPathCompleto)
            Return strPathCompleto
        Catch ex As Exception
            ' Err here reflects the caught exception, so its number and description go into the
            ' box.
            MessageBox.Show(Me, "Si è verificato un errore durante il salvataggio dell'email." & ControlChars.NewLine & ControlChars.NewLine _
                            & "File : " & strPathCompleto & ".msg" & ControlChars.NewLine & ControlChars.NewLine _
                            & "Descrizione dell'errore : " & Err.Description, _
                            "Errore " & Err.Number, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one Documenti row for case lIdPra with strLink as Posizione and strTitolo as Titolo.
    ''' The optional flag marks the row as a case folder rather than a filed mail.
    ''' </summary>
    Private Sub SalvaLink(ByVal strLink As String, ByVal strTitolo As String, Optional ByVal IsCartellaFascicolo As Boolean = False)
        Dim CMD_Ins_Documento As New SqlCommand()
        Try

            CMD_Ins_Documento.CommandText = "INSERT INTO Documenti (Codice_pra,Titolo,Posizione,IsCartella,DataCreazione,IsCartellaFascicolo)" &
                                            " VALUES (@Codice_pra,@Titolo,@Posizione,@IsCartella,@DataCreazione,@IsCartellaFascicolo) "

            CMD_Ins_Documento.Parameters.AddWithValue("Codice_pra", lIdPra)
            CMD_Ins_Documento.Parameters.AddWithValue("Posizione", Trim(strLink))
            CMD_Ins_Documento.Parameters.AddWithValue("Titolo", Trim(strTitolo))
            ' IsCartella and IsCartellaFascicolo are always set together, to 1 for a case folder
            ' and 0 for a mail file.
            If IsCartellaFascicolo Then
                CMD_Ins_Documento.Parameters.AddWithValue("IsCartella", 1)
                CMD_Ins_Documento.Parameters.AddWithValue("IsCartellaFascicolo", 1)
            Else
                CMD_Ins_Documento.Parameters.AddWithValue("IsCartella", 0)
                CMD_Ins_Documento.Parameters.AddWithValue("IsCartellaFascicolo", 0)
            End If
            ' DataCreazione is text: sent as dd/MM/yyyy whatever the client's culture, with no
            ' time part.
            CMD_Ins_Documento.Parameters.AddWithValue("DataCreazione", Now.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
            ' Reuses the shared connection and opens it only when it is closed. The connection is
            ' left open for the next insert.
            CMD_Ins_Documento.Connection = myMelmelorAccess.mySqlConnection
            If myMelmelorAccess.mySqlConnection.State = ConnectionState.Closed Then
                myMelmelorAccess.mySqlConnection.Open()
            End If
            CMD_Ins_Documento.ExecuteNonQuery()

        Catch ex As Exception
            ' Errors are reported and then swallowed, so callers continue. A failed folder row
            ' does not stop SalvaEmail from saving the mail.
            MessageBox.Show(Me, "Si è verificato un errore durante il salvataggio del percorso della email nel database di Legal System." & ControlChars.NewLine & ControlChars.NewLine _
                            & "Messaggio d'errore : " & Err.Description.ToString, _
                            "Errore" & Err.Number, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Each Closed handler follows the same pattern: take the chosen ID_Pra from its own lookup,
    ''' copy it to the other two so all three show one case, and fill the subject box. Because
    ''' enabling OK is the last step, any exception leaves OK as it was.
    ''' </summary>
    Private Sub cmbControParte_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbControParte.Closed
        Try
            lIdPra = CLng(cmbControParte.EditValue)
            cmbPosizione.EditValue = cmbControParte.EditValue
            cmbCliente.EditValue = cmbControParte.EditValue
            ' Holds client and counterpart display texts joined by a backslash, as in "Rossi
            ' Mario\Bianchi Anna".
            szPartiPratica = cmbCliente.Text.ToString & "\" & cmbControParte.Text.ToString
            If Not IsNothing(cmbControParte.GetColumnValue("Oggetto")) Then
                ' A null Oggetto comes back as DBNull, whose ToString is empty and compares equal
                ' to Nothing in VB, so the subject box is cleared.
                If cmbControParte.GetColumnValue("Oggetto").ToString = Nothing Then
                    txtOggetto.Text = Nothing
                Else
                    txtOggetto.Text = cmbControParte.GetColumnValue("Oggetto").ToString
                End If
            End If
            btnOk.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmbCliente_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbCliente.Closed
        Try
            ' Same steps as the counterpart handler, starting from the client lookup.
            lIdPra = CLng(cmbCliente.EditValue)
            cmbPosizione.EditValue = cmbCliente.EditValue
            cmbControParte.EditValue = cmbCliente.EditValue
            szPartiPratica = cmbCliente.Text.ToString & "\" & cmbControParte.Text.ToString
            If Not IsNothing(cmbCliente.GetColumnValue("Oggetto")) Then
                If cmbCliente.GetColumnValue("Oggetto").ToString = Nothing Then
                    txtOggetto.Text = Nothing
                Else
                    txtOggetto.Text = cmbCliente.GetColumnValue("Oggetto").ToString
                End If
            End If
            btnOk.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same steps, starting from the Posizione lookup. This is the lookup that SelezionaPratica
    ''' preselects, so closing it confirms the remembered case.
    ''' </summary>
    Private Sub cmbPosizione_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbPosizione.Closed
        Try
            ' When the popup closes without a pick, EditValue keeps its previous ID, so the other
            ' lookups simply show that case again.
            lIdPra = CLng(cmbPosizione.EditValue)
            cmbCliente.EditValue = cmbPosizione.EditValue
            cmbControParte.EditValue = cmbPosizione.EditValue
            szPartiPratica = cmbCliente.Text.ToString & "\" & cmbControParte.Text.ToString
            If Not IsNothing(cmbPosizione.GetColumnValue("Oggetto")) Then
                If cmbPosizione.GetColumnValue("Oggetto").ToString = Nothing Then
                    txtOggetto.Text = Nothing
                Else
                    txtOggetto.Text = cmbPosizione.GetColumnValue("Oggetto").ToString
                End If
            End If
            btnOk.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

End Class
