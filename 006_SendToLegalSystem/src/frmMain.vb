''' <summary>
''' Lists the files and folders passed on the command line in a grid, lets the user pick a case
''' through three linked lookup combos, and then either records each item as a row of the Documenti
''' table or moves it into the case folder. Load opens the connection, fills the category list and
''' the combos, preselects a case from the registry, and adds one grid row per argument. Choosing a
''' case in any combo sets the shared lIdPra, aligns the other two combos and calls CaricaDocumenti,
''' which marks rows already stored for that case. AddUpdateDocument relies on that marking
''' (LightGray back colour and the colIdDoc cell) to choose UPDATE over INSERT. Closing through
''' btnClose or after an insert disposes the form, and the Disposed handler closes the connection.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Sits just above "Crea nuova categoria" in the category list; the category handlers insert
    ''' new entries above it, so the separator and the create option stay the last two items.
    ''' </summary>
    Private Const strCategorySep As String = "-------------------------"
    Private strControparteOldValue As String
    Private strClienteOldValue As String

#Region " Form Events Handlers "

	''' <summary>
	''' Processing pending messages here lets the form repaint whenever it regains focus.
	''' </summary>
	Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
		Application.DoEvents()
	End Sub

	Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		UseWaitCursor = True
		' The form is shown and painted before the blocking database work, so the user sees the
		' wait label while everything else is disabled.
		Me.Visible = True
		Application.DoEvents()
		Refresh()

		btnInsert.Enabled = False
		btnClose.Enabled = False
		dgvFiles.Enabled = False
		cmbPosizione.Enabled = False
		cmbCliente.Enabled = False
		cmbControParte.Enabled = False
		lblAttendere.Visible = True

		' Only the descriptive columns are locked here; the category combo and the publication
		' checkbox stay editable.
		dgvFiles.Columns("colName").ReadOnly = True
		dgvFiles.Columns("colFolder").ReadOnly = True
		dgvFiles.Columns("colFileSize").ReadOnly = True
		dgvFiles.Columns("colType").ReadOnly = True
		dgvFiles.Columns("colLastModified").ReadOnly = True
		dgvFiles.Columns("colPath").ReadOnly = True

		btnInsert.Enabled = False

		Try

			Dim strSeparator As String = Chr(34) & Chr(160) & Chr(34)
			Dim strSeparatorArray(0) As Char

			strSeparatorArray(0) = strSeparator
			Dim arrCommandLine() As String = Environment.CommandLine.Split(strSeparatorArray)

			Dim strExePath As String = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe"
			Dim strFullPath As String
			Dim strType As String
			Dim strName As String
			Dim strLastWriteTime As String
			Dim strFileSize As String
			Dim dblFileSize As Double
			Dim myFileInfo As IO.FileInfo

			' CommandLineArgs does not include the executable, so an empty list means nothing was
			' sent; the controls are still re-enabled after the Try.
			If My.Application.CommandLineArgs.Count > 0 Then

				' The connection must be open before the three loaders below run their queries.
				ApriConnessione()

				CaricaCategorie()
				CaricaCombo()
				cmbPosizione.Focus()
				' Must follow CaricaCombo, because GetDisplayText looks the id up in the data
				' source CaricaCombo has just bound.
				SelezionaPratica()

				For Each strFullPath In My.Application.CommandLineArgs
					strFullPath.Replace(CStr(Chr(160)), Nothing)
					' Skips very short arguments and the executable's own path.
					If strFullPath.Length > 2 And Not String.IsNullOrEmpty(strFullPath) And strFullPath <> strExePath Then
						' Any argument that is not an existing file goes down the folder branch.
						If My.Computer.FileSystem.FileExists(strFullPath) Then
							strName = System.IO.Path.GetFileNameWithoutExtension(strFullPath)
							strType = "File " & System.IO.Path.GetExtension(strFullPath)
							strLastWriteTime = System.IO.File.GetLastWriteTime(strFullPath)
							myFileInfo = My.Computer.FileSystem.GetFileInfo(strFullPath)
							' Size in KB rounded to two decimals: 1536 bytes gives 1.5 and "1.5
							' Kb", 2000 bytes gives 1.953125 and "1.95 Kb".
							dblFileSize = myFileInfo.Length / 1024
							strFileSize = Math.Round(dblFileSize, 2) & " Kb"
						Else
							strName = System.IO.Path.GetFileName(strFullPath)
							strType = "Cartella"
							strLastWriteTime = System.IO.Directory.GetLastWriteTime(strFullPath)
							strFileSize = Nothing
						End If

						' Cells follow the grid's column order: the category starts empty, the
						' checkbox False, and the final column empty until CaricaDocumenti fills
						' it for a stored path.
						dgvFiles.Rows.Add(strName, Nothing, False, System.IO.Path.GetDirectoryName(strFullPath), strFileSize, strType, strLastWriteTime, strFullPath, Nothing)

					End If
				Next

				cmbPosizione.Focus()

                ' Clears the grid's default selection of the first row.
                If dgvFiles.Rows.Count > 0 Then
                    dgvFiles.Rows(0).Selected = False
                End If

                dgvFiles.Refresh()
            Else
                MessageBox.Show("Non sono stati selezionati file o cartelle con Esplora Risorse.", "Invia a Legal System", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If

        Catch ex As Exception

            ' After the message, execution falls through to re-enable the controls, so the form
            ' stays usable.
            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : frmMain_Load", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

        UseWaitCursor = False
        ' This overrides what SelezionaPratica set: with a stored case but no rows, the button
        ' stays disabled.
        btnInsert.Enabled = dgvFiles.Rows.Count > 0
        btnClose.Enabled = True
        dgvFiles.Enabled = True
        cmbPosizione.Enabled = True
        cmbCliente.Enabled = True
        cmbControParte.Enabled = True
        lblAttendere.Visible = False

    End Sub

    ''' <summary>
    ''' Both btnClose and the end of btnInsert_Click call Dispose, so both reach this point and
    ''' close the connection.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ChiudiConnessione()
    End Sub

#End Region

    ''' <summary>
    ''' Returns False only when building a FileInfo throws, for example on an empty or malformed
    ''' path; the path need not exist.
    ''' </summary>
    Private Function IsValidPath(ByVal strPath As String) As Boolean
        Try
            My.Computer.FileSystem.GetFileInfo(strPath)

            Return True

        Catch ex As Exception

            Return False

        End Try
    End Function

	''' <summary>
	''' The grid reuses one editing combo across cells, so the handler is removed before it is added
	''' again to keep it from firing several times per change.
	''' </summary>
	Private Sub dgvFiles_EditingControlShowing(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles dgvFiles.EditingControlShowing
		Try
			If dgvFiles.CurrentCell.ColumnIndex = 1 Then
				Dim myComboBox As ComboBox = CType(e.Control, ComboBox)

				If Not myComboBox Is Nothing Then
					RemoveHandler myComboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
					AddHandler myComboBox.SelectedIndexChanged, AddressOf ComboBox_SelectedIndexChanged
				End If
			End If

		Catch ex As Exception

			MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : dgvFiles_EditingControlShowing", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

		End Try
	End Sub

	''' <summary>
	''' Picking "Crea nuova categoria" opens dgNuovaCategoria. Cancel snaps back to the blank entry
	''' at index 0; OK inserts mMain.strNewCategory into this editing combo's list and selects it.
	''' CellValidating then copies that value into the column's own item list.
	''' </summary>
	Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
		Try
			Dim myComboBox As ComboBox = CType(sender, ComboBox)

			If myComboBox.SelectedItem = "Crea nuova categoria" Then
				If dgNuovaCategoria.ShowDialog() = Windows.Forms.DialogResult.Cancel Then
					myComboBox.SelectedIndex = 0
				Else
					' With only one item there is no separator yet, so one is added before the
					' create option.
					If myComboBox.Items.Count = 1 Then myComboBox.Items.Insert(myComboBox.Items.Count - 1, strCategorySep)
					' FindStringExact minus one is the separator's index, so the new name lands
					' just above it: [" ", "A", sep, "Crea"] has "Crea" at 3, the insert goes at 2
					' and gives [" ", "A", "New", sep, "Crea"].
					myComboBox.Items.Insert(myComboBox.FindStringExact("Crea nuova categoria") - 1, mMain.strNewCategory)
					myComboBox.SelectedItem = mMain.strNewCategory
				End If
			End If

			' The second-to-last item is the separator; choosing it resets to the blank entry.
			' With 5 items, index 3 triggers this.
			If myComboBox.SelectedIndex = myComboBox.Items.Count - 2 Then myComboBox.SelectedIndex = 0

		Catch ex As Exception

			MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : ComboBox_SelectedIndexChanged", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

		End Try
	End Sub

	' -- Inserisce la nuova categoria nella lista
	Private Sub dgvFiles_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles dgvFiles.CellValidating
		' A DataGridViewComboBoxColumn rejects a cell value that is not in its Items. A category
		' typed or created in the editing combo is therefore added to the column's list here, at
		' Count-2, just above the separator.
		Try
			If dgvFiles.CurrentCell.ColumnIndex = 1 Then
				Dim dgcComboBoxColumn As DataGridViewComboBoxColumn = CType(dgvFiles.Columns(1), DataGridViewComboBoxColumn)

				' -- Verifico se esiste già la catagoria da inserire
				If e.ColumnIndex = dgcComboBoxColumn.DisplayIndex AndAlso (e.FormattedValue <> Nothing And e.FormattedValue <> " ") AndAlso Not dgcComboBoxColumn.Items.Contains(e.FormattedValue) Then
					' A column holding a single item gets the separator first, so the Count-2
					' insert below still lands above the create option.
					If dgcComboBoxColumn.Items.Count = 1 Then dgcComboBoxColumn.Items.Insert(dgcComboBoxColumn.Items.Count - 1, strCategorySep)
					' -- Inserisco la nuova categoria
					dgcComboBoxColumn.Items.Insert(dgcComboBoxColumn.Items.Count - 2, e.FormattedValue)
				End If

			End If
		Catch ex As Exception

			MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : dgvFiles_CellValidating", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

		End Try
	End Sub

	''' <summary>
	''' Fixed widths for six columns; the name column takes the remainder less 30 pixels. At a grid
	''' width of 900 it gets 900-150-80-120-75-70-95-30 = 280.
	''' </summary>
	Private Sub dgvFiles_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvFiles.Resize
        colCategories.Width = 150
        colFolder.Width = 120
        colFileSize.Width = 75
        colType.Width = 70
        colLastModified.Width = 95
        colTeamPortal.Width = 80
        colName.Width = dgvFiles.Width - colCategories.Width - colTeamPortal.Width - colFolder.Width - colFileSize.Width - colType.Width - colLastModified.Width - 30
    End Sub

    ''' <summary>
    ''' Reads the Documenti rows for lIdPra, clears any marking left from a previous case, then
    ''' marks each grid row whose path equals a stored Posizione. The mark sets a LightGray back
    ''' colour and copies the category, the publication flag and the record Id. Every stored row is
    ''' compared with every grid row.
    ''' </summary>
    Private Sub CaricaDocumenti()

        Try
            Refresh()
            UseWaitCursor = True
            Refresh()

            Dim myDataTable As DataTable
            Dim myDataTableCollection As DataTableCollection
            Dim myDocAccess As MelmelorAccess

            ' lIdPra is concatenated as a number, so it must already hold the case selected in the
            ' combos.
            strCommand = "SELECT * from DOCUMENTI where Codice_Pra = " & lIdPra

            ' A separate MelmelorAccess instance runs this query with the shared object's
            ' connection string; both command properties get the same text.
            myDocAccess = New MelmelorAccess()

            With myDocAccess
                .SqlCommand = strCommand
				.OleDbCommand = strCommand

				myDataTableCollection = .Execute(Nothing, myMelmelorAccess.ConnectionString)
            End With

            myDataTable = myDataTableCollection(0)

            Dim row As DataRow
            Dim currentRow As DataGridViewRow
            ' Resetting first matters: without it, rows matched for a previously chosen case would
            ' keep their grey mark and Id and be updated instead of inserted.
            For Each currentRow In dgvFiles.Rows
                currentRow.DefaultCellStyle.BackColor = Color.White
                currentRow.Cells("colCategories").Value = Nothing
                currentRow.Cells("colTeamPortal").Value = False
                currentRow.Cells("colIdDoc").Value = Nothing
            Next
            For Each row In myDataTable.Rows
                For Each currentRow In dgvFiles.Rows
                    ' Exact, case-sensitive string match between the argument path and the stored
                    ' Posizione.
                    If currentRow.Cells("colPath").Value.ToString = row("Posizione").ToString Then
                        currentRow.DefaultCellStyle.BackColor = Color.LightGray
                        currentRow.Cells("colCategories").Value = row("Categoria").ToString
                        ' The checkbox becomes True only when the stored value's text is "1".
                        currentRow.Cells("colTeamPortal").Value = IIf(row("Pub_Teamportal").ToString = "1", True, False)
                        currentRow.Cells("colIdDoc").Value = row("Id").ToString
                    End If
                Next
            Next

            ' -- Svuoto tutto !
            myDataTableCollection = Nothing
            myDataTable.Dispose()

            Refresh()
            UseWaitCursor = False
            Refresh()

            myDocAccess = Nothing

        Catch ex As Exception

            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : CaricaDocumenti", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

	''' <summary>
	''' One query returns every case except ID_Pra 1, ordered by Posizione. The same table is bound
	''' to all three lookups, each with a different DisplayMember but the shared ValueMember ID_Pra,
	''' so a single case id selects the same row in all three. The Closed handlers depend on this.
	''' </summary>
	Private Sub CaricaCombo()
		Try

			Refresh()
			UseWaitCursor = True
			Refresh()

			' SQL Server text, built with the dbo.IIf and dbo.IIfNul functions and CONVERT; it
			' yields the same output columns as the OleDb text below.
			myMelmelorAccess.SqlCommand = "SELECT ID_Pra,Posizione,Oggetto,Anagrafica.ID_Ana,ID_Cliente,ID_Controparte, " & _
							" LTrim([Anagrafica].[Cognome])+' '+ CONVERT(NVARCHAR,dbo.IIfNul([Anagrafica].[Nome],'', LTrim([Anagrafica].[Nome]))) AS Cliente,  " & _
							" dbo.IIf([Id_ControParte],1,LTrim([ControCognome])+ ' ' + CONVERT(NVARCHAR,dbo.IIfNul([ControNome],'',LTrim([Contronome]))),[Anagrafica_1].[Cognome]+ ' ' + CONVERT(NVARCHAR,dbo.IIfNul([Anagrafica_1].[Nome],'',[Anagrafica_1].[Nome]))) AS Controparte, " & _
							" LTrim([Anagrafica].[Cognome]) AS ClienteToDoc,  " & _
							" dbo.IIf([Id_ControParte],1,LTrim([ControCognome]),[Anagrafica_1].[Cognome]) AS ControparteToDoc " & _
							" FROM Anagrafica AS Anagrafica_1 RIGHT JOIN (Anagrafica INNER JOIN Pratica ON Anagrafica.ID_Ana = Pratica.ID_Cliente) ON Anagrafica_1.ID_Ana = Pratica.ID_Controparte " & _
							"WHERE(((Pratica.ID_Pra) <> 1)) " & _
							"ORDER BY Posizione"
			' Access text: Cliente is surname plus name, with a null name treated as empty. When
			' ID_Controparte is 1, Controparte comes from Pratica's ControCognome and ControNome;
			' otherwise it comes from the second Anagrafica row. The RIGHT JOIN keeps cases with
			' no matching counterpart row.
			myMelmelorAccess.OleDbCommand = "SELECT ID_Pra,Posizione,Oggetto,Anagrafica.ID_Ana,ID_Cliente,ID_Controparte,Pratica.ControCognome, " & _
											" Trim([Anagrafica].[Cognome])+' '+ IIf(isnull([Anagrafica].[Nome])  ,'', Trim([Anagrafica].[Nome])) AS Cliente,  " & _
											" IIf([Id_ControParte]=1,Trim([ControCognome])+ ' ' + IIf(ISNULL([ControNome]),'',Trim([Contronome])),[Anagrafica_1].[Cognome]+ ' ' + IIf(ISNULL([Anagrafica_1].[Nome]),'',[Anagrafica_1].[Nome])) AS Controparte, " & _
											" LTrim([Anagrafica].[Cognome]) AS ClienteToDoc,  " & _
											" IIf([Id_ControParte]=1,LTrim([ControCognome]),[Anagrafica_1].[Cognome]) AS ControparteToDoc " & _
											" FROM Anagrafica AS Anagrafica_1 RIGHT JOIN (Anagrafica INNER JOIN Pratica ON Anagrafica.ID_Ana = Pratica.ID_Cliente) ON Anagrafica_1.ID_Ana = Pratica.ID_Controparte " & _
											"WHERE(((Pratica.ID_Pra) <> 1)) " & _
											"ORDER BY Posizione"

			myDataTableCollection = myMelmelorAccess.Execute(Nothing, Nothing)
			myDataTable = myDataTableCollection(0)

			With cmbPosizione
				' -- Seleziona Prima voce
				.EditValue = "1"
				With .Properties
					.BeginUpdate()
					.PopupWidth = 300
					.DisplayMember = "Posizione"
					.ValueMember = "ID_Pra"
					.DataSource = myDataTable
					' Every lookup gets the same column set, so GetColumnValue can read any of
					' these fields whichever combo is used.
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

					' Hidden columns stay readable: btnInsert_Click takes ClienteToDoc and
					' ControparteToDoc from them.
					.Columns("ID_Pra").Visible = False
					.Columns("ID_Ana").Visible = False
					.Columns("ID_Cliente").Visible = False
					.Columns("ID_Controparte").Visible = False
					.Columns("ClienteToDoc").Visible = False
					.Columns("ControparteToDoc").Visible = False

					.ShowFooter = False
					.SearchMode = DevExpress.XtraEditors.Controls.SearchMode.AutoFilter
					.ShowLines = True
					.HotTrackItems = True
					.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.Standard
					' Keeps the user from clearing the editor to a null value.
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

					.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ClienteToDoc", 0, "ClienteToDoc"))
					.Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ControparteToDoc", 0, "ControparteToDoc"))

					.Columns("ID_Pra").Visible = False
					.Columns("ID_Ana").Visible = False
					.Columns("ID_Cliente").Visible = False
					.Columns("ID_Controparte").Visible = False
					.Columns("ClienteToDoc").Visible = False
					.Columns("ControparteToDoc").Visible = False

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

                ' Starts with no row selected; SelezionaPratica may set the text afterwards.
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

                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ClienteToDoc", 0, "ClienteToDoc"))
                    .Columns.Add(New DevExpress.XtraEditors.Controls.LookUpColumnInfo("ControparteToDoc", 0, "ControparteToDoc"))

                    .Columns("ID_Pra").Visible = False
                    .Columns("ID_Ana").Visible = False
                    .Columns("ID_Cliente").Visible = False
                    .Columns("ID_Controparte").Visible = False
                    .Columns("ClienteToDoc").Visible = False
                    .Columns("ControparteToDoc").Visible = False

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

            myDataTableCollection = Nothing
            myDataTable.Dispose()

            Refresh()
            UseWaitCursor = False
            Refresh()

        Catch ex As Exception

            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : CaricaComboPosizione", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
	End Sub

	''' <summary>
	''' Reads the last case id from the Shared registry key. When it is present and not "-1", the id
	''' becomes lIdPra and each combo shows that case's display text.
	''' </summary>
	Private Sub SelezionaPratica()
		Try
			Dim strIdPra As String = My.Computer.Registry.GetValue(mMain.strRegLegalSystem & "\Shared", "Id_Pratica", Nothing)

			' VB treats a Nothing string as "", so an empty value fails this test too.
			' Registry.GetValue returns Nothing when the key or the value is missing.
			If strIdPra <> Nothing And strIdPra <> "-1" Then
				' A non-numeric stored value makes CLng throw, which shows the message below.
				lIdPra = CLng(strIdPra)
				cmbCliente.Text = cmbCliente.Properties.GetDisplayText(strIdPra)
				cmbPosizione.Text = cmbPosizione.Properties.GetDisplayText(strIdPra)
				cmbControParte.Text = cmbControParte.Properties.GetDisplayText(strIdPra)
				btnInsert.Enabled = True
			Else
				btnInsert.Enabled = False
			End If

		Catch ex As Exception

            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : SelezionaPratica", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
    End Sub

    ''' <summary>
    ''' Maps the text "NULLO" to Nothing and returns any other value's ToString.
    ''' </summary>
    Private Function GetCampo(ByVal myObject As Object) As String
        Return IIf(myObject.ToString = "NULLO", Nothing, myObject.ToString)
    End Function

    ''' <summary>
    ''' Builds the category list as a blank entry, the stored categories, the separator and the
    ''' create option. Two categories A and B give [" ", A, B, sep, Crea], five items. The
    ''' reset-to-index-0 and Count-2 rules in the handlers depend on this layout.
    ''' </summary>
    Private Sub CaricaCategorie()
        Try
            Refresh()
            UseWaitCursor = True
            Refresh()

            Dim row As DataRow
            colCategories.Items.Clear()
            colCategories.Items.Add(" ")

            strCommand = "SELECT * FROM CategorieDocumenti "

            myMelmelorAccess.SqlCommand = strCommand
			myMelmelorAccess.OleDbCommand = strCommand

			myDataTableCollection = myMelmelorAccess.Execute(Nothing, Nothing)
            myDataTable = myDataTableCollection(0)

            For Each row In myDataTable.Rows
                colCategories.Items.Add(row("CATEGORIADOC").ToString)
            Next

            colCategories.Items.Add(strCategorySep)
            colCategories.Items.Add("Crea nuova categoria")

            myDataTableCollection.Clear()
            myDataTableCollection = Nothing
            myDataTable.Clear()
            myDataTable.Dispose()
            myDataTable = Nothing

            Refresh()
            UseWaitCursor = False
            Refresh()

        Catch ex As Exception

            MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : CaricaCategorie", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try
    End Sub

    ''' <summary>
    ''' Disposing raises Disposed, which closes the connection.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Dispose()
    End Sub

	''' <summary>
	''' Needs a case shown in all three combos and builds the case folder path from mMain. With
	''' chkLink checked, each row goes through AddUpdateDocument, and the first failure closes the
	''' form. Unchecked, each item is moved into the case folder and passed to InserisciLink. The
	''' closing message appears only when boolSuccess is True, and only the checked branch sets it.
	''' </summary>
	Private Sub btnInsert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInsert.Click
		Dim boolSuccess As Boolean
		' "<> Nothing" on a string also rejects empty text.
		If cmbPosizione.Text <> Nothing And cmbCliente.Text <> Nothing And cmbControParte.Text <> Nothing Then

			Dim strPath As String = mMain.GetPathDocumentiPratica()
			Dim strNameFolder As String = mMain.OttieniNomePerCartellaDiPratica_SINGOLA(lIdPra, cmbPosizione.Text.Trim, cmbCliente.GetColumnValue("ClienteToDoc").ToString, cmbControParte.GetColumnValue("ControparteToDoc").ToString)

			Dim myRow As DataGridViewRow
			Dim strPathTarget As String = IO.Path.Combine(strPath, strNameFolder)

			' Moving can be slow, so the whole form is disabled and the wait label shown; the
			' checked branch uses the wait cursor inside AddUpdateDocument.
			If Not chkLink.Checked Then
				Me.Enabled = False
				lblAttendere.Visible = True
				lblAttendere.Text = "Attendere, spostamento file(s) in corso ..."
				Me.Cursor = Cursors.WaitCursor
			End If

			For Each myRow In dgvFiles.Rows
				If chkLink.Checked Then
					boolSuccess = AddUpdateDocument(myRow)

					If Not boolSuccess Then
						MessageBox.Show("A causa di un errore i file non sono stati allegati alla pratica selezionata." & vbNewLine & vbNewLine & "Il programma verrà chiuso.", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
						' A failure stops the remaining rows; rows handled before it keep their
						' database records.
						Me.Dispose()
						Exit For
					End If
				Else
					Try
						' The loop runs on the UI thread, so repainting here keeps the label
						' visible between moves.
						Refresh()
						Application.DoEvents()

						' The case folder is created on first need, and only then is it passed to
						' InserisciLink with True and the folder name.
						If Not My.Computer.FileSystem.DirectoryExists(strPathTarget) Then
							My.Computer.FileSystem.CreateDirectory(strPathTarget)
							mMain.InserisciLink(myRow, strPathTarget, True, strNameFolder)
						End If

						Dim boolExists As Boolean = False
						Dim strSourcePath As String = myRow.Cells("colPath").Value.ToString
						Dim strFullPath As String
						' "Cartella" is the type text Load gives folders; files carry "File " plus
						' their extension.
						If myRow.Cells("colType").Value.ToString = "Cartella" Then

							Dim strFolderName As String = IO.Path.GetFileName(myRow.Cells("colPath").Value.ToString)
							strFullPath = IO.Path.Combine(strPathTarget, strFolderName)
							boolExists = My.Computer.FileSystem.DirectoryExists(strFullPath)

							' Instead of moving onto an existing name, the code asks
							' mMain.GetPercorsoIncrementato for a path derived from it and the
							' item type.
							If boolExists Then
								strFullPath = mMain.GetPercorsoIncrementato(strFullPath, myRow.Cells("colType").Value.ToString)
							End If

							' AllDialogs shows the Windows progress and confirmation dialogs; with
							' ThrowException, a user cancel raises an exception, which the Catch
							' below reports before the next row.
							My.Computer.FileSystem.MoveDirectory(strSourcePath, strFullPath, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
						Else

							Dim strFileName As String = IO.Path.GetFileName(myRow.Cells("colPath").Value.ToString)
							strFullPath = IO.Path.Combine(strPathTarget, strFileName)
							boolExists = My.Computer.FileSystem.FileExists(strFullPath)

							If boolExists Then
								strFullPath = mMain.GetPercorsoIncrementato(strFullPath, myRow.Cells("colType").Value.ToString)
							End If

							My.Computer.FileSystem.MoveFile(strSourcePath, strFullPath, FileIO.UIOption.AllDialogs, FileIO.UICancelOption.ThrowException)
						End If
						' Records the item under its new location, which may be the incremented
						' path.
						mMain.InserisciLink(myRow, strFullPath, Nothing, Nothing)

					Catch ex As Exception
						' Re-enabling lets the user answer the message box; the loop then
						' continues with the next row.
						Me.Enabled = True
						Me.Cursor = Cursors.Default
						MessageBox.Show(ex.Message)
					End Try
				End If
			Next

			If Not chkLink.Checked Then
				Me.Enabled = True
				lblAttendere.Text = "Operazione completata !"
				Refresh()
				Application.DoEvents()
				' Blocks for two seconds so the completion text stays on screen before the form
				' closes.
				System.Threading.Thread.Sleep(2000)
				Me.Cursor = Cursors.Default
			End If

			' Only the checked branch assigns boolSuccess, so the move branch ends with the label
			' and no message box.
			If boolSuccess Then
				MessageBox.Show("I file sono stati allegati correttamente alla pratica selezionata.", "Inserimento documenti di pratica", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End If

			Dispose()
		Else
            MessageBox.Show("Selezionare una pratica di Legal System.", "Verifica dati", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
	End Sub

	''' <summary>
	''' Opens the SQL connection when Edition is 1 and the connection is closed. A LightGray row,
	''' already stored per CaricaDocumenti, gets an UPDATE by its colIdDoc Id; any other row gets an
	''' INSERT. Both an OleDb text and a SQL Server text are built, and the result of
	''' ExecuteNonQuery is returned. Any exception returns False.
	''' </summary>
	Private Function AddUpdateDocument(ByRef currentRow As DataGridViewRow) As Boolean

		Try
			If ( _
				myMelmelorAccess.Edition = 1 And myMelmelorAccess.mySqlConnection.State = ConnectionState.Closed _
				) Then
				myMelmelorAccess.mySqlConnection.Open()
			End If

			Refresh()
			UseWaitCursor = True
			Refresh()


			' The back colour is the only marker of an existing record; a row not grey is always
			' inserted.
			If currentRow.DefaultCellStyle.BackColor = Color.LightGray Then

				Dim strCommand As String = "UPDATE Documenti set "
				strCommand &= " Codice_Pra = " & lIdPra & ","
				strCommand &= " Titolo = " & Dopap(currentRow.Cells("colName").Value.ToString) & ","
				strCommand &= " Posizione = " & Dopap(currentRow.Cells("colPath").Value.ToString) & ","
				' The OleDb text uses a # date literal, month first, and unquoted Boolean words.
				strCommand &= " DataCreazione = #" & Format(Now(), "MM/dd/yyyy") & "#,"
				strCommand &= " IsMasterizzato = 0,"
				' Concatenating the Boolean IIf result writes the word True or False into the
				' text.
				strCommand &= " IsCartella = " & IIf(currentRow.Cells("colType").Value.ToString = "Cartella", True, False) & ","
				If currentRow.Cells("colCategories").Value = Nothing Then
					strCommand &= " Categoria = " & Dopap(Nothing)
				Else
					strCommand &= " Categoria = " & Dopap(currentRow.Cells("colCategories").Value.ToString)
				End If
				strCommand &= ", "
				strCommand &= " Pub_TeamPortal = " & IIf(currentRow.Cells("colTeamPortal").Value = True, "1", "0")
				' colIdDoc holds the Id that CaricaDocumenti copied from the matching record.
				strCommand &= " WHERE Id = " & currentRow.Cells("colIdDoc").Value.ToString

				myMelmelorAccess.OleDbCommand = strCommand


				' The same variable is reused for the SQL Server text, which quotes the day-first
				' date and the Boolean words through Dopap.
				strCommand = "UPDATE Documenti set "
				strCommand &= " Codice_Pra = " & lIdPra & ","
				strCommand &= " Titolo = " & Dopap(currentRow.Cells("colName").Value.ToString) & ","
				strCommand &= " Posizione = " & Dopap(currentRow.Cells("colPath").Value.ToString) & ","
				strCommand &= " DataCreazione = " & Dopap(Format(Now(), "dd/MM/yyyy")) & ","
				strCommand &= " IsMasterizzato = 0,"
				strCommand &= " IsCartella = " & IIf(currentRow.Cells("colType").Value.ToString = "Cartella", Dopap("True"), Dopap("False")) & ","
				If currentRow.Cells("colCategories").Value = Nothing Then
					strCommand &= " Categoria = " & Dopap(Nothing)
				Else
					strCommand &= " Categoria = " & Dopap(currentRow.Cells("colCategories").Value.ToString)
				End If
				strCommand &= ", "
				strCommand &= " Pub_TeamPortal = " & IIf(currentRow.Cells("colTeamPortal").Value = True, "1", "0")
				strCommand &= " WHERE Id = " & currentRow.Cells("colIdDoc").Value.ToString

				myMelmelorAccess.SqlCommand = strCommand

			Else
				Dim strCommand As String = "INSERT INTO Documenti (Codice_Pra, Titolo, Posizione, DataCreazione, IsMasterizzato, IsCartella, Categoria, Pub_TeamPortal)"
				strCommand &= " VALUES ( "
				strCommand &= lIdPra & ", "
				strCommand &= Dopap(currentRow.Cells("colName").Value.ToString) & ", "
				strCommand &= Dopap(currentRow.Cells("colPath").Value.ToString) & ", "
				strCommand &= "#" & Format(Now(), "MM/dd/yyyy") & "#, "
				' Concatenating False writes the word False.
				strCommand &= False & ", "
				strCommand &= IIf(currentRow.Cells("colType").Value.ToString = "Cartella", True, False) & ", "
				If currentRow.Cells("colCategories").Value = Nothing Then
					strCommand &= Dopap(Nothing)
				Else
					strCommand &= Dopap(currentRow.Cells("colCategories").Value.ToString)
				End If
				strCommand &= ", "
				' A ticked checkbox writes 1, any other value writes 0.
				strCommand &= IIf(currentRow.Cells("colTeamPortal").Value = True, "1", "0") & " )"

				myMelmelorAccess.OleDbCommand = strCommand


				strCommand = "INSERT INTO Documenti (Codice_Pra, Titolo, Posizione, DataCreazione, IsMasterizzato, IsCartella, Categoria, Pub_TeamPortal)"
				strCommand &= " VALUES ( "
				strCommand &= lIdPra & ", "
				strCommand &= Dopap(currentRow.Cells("colName").Value.ToString) & ", "
				strCommand &= Dopap(currentRow.Cells("colPath").Value.ToString) & ", "
				strCommand &= Dopap(Format(Now(), "dd/MM/yyyy")) & ", "
				strCommand &= Dopap("False") & ", "
				strCommand &= IIf(currentRow.Cells("colType").Value.ToString = "Cartella", Dopap("True"), Dopap("False")) & ", "
				If currentRow.Cells("colCategories").Value = Nothing Then
					strCommand &= Dopap(Nothing)
				Else
					strCommand &= Dopap(currentRow.Cells("colCategories").Value.ToString)
				End If
				strCommand &= ", "
				strCommand &= IIf(currentRow.Cells("colTeamPortal").Value = True, "1", "0") & " )"

				myMelmelorAccess.SqlCommand = strCommand

			End If

			' Runs once, with both command texts set on the shared object.
			Dim boolEseguito As Boolean = myMelmelorAccess.ExecuteNonQuery(Nothing)

			Refresh()
			UseWaitCursor = False
			Refresh()

			AddUpdateDocument = boolEseguito

		Catch ex As Exception

			MessageBox.Show(ex.Message & vbNewLine & vbNewLine & "Routine : AddDocument", "Si è verificato un errore", MessageBoxButtons.OK, MessageBoxIcon.Warning)
			' False makes btnInsert_Click stop the loop and close the form.
			AddUpdateDocument = False

		End Try

	End Function

	''' <summary>
	''' When the popup closes, the chosen case id goes into lIdPra and into the other two combos, so
	''' all three show the same case. Oggetto fills txtOggetto and the grid marks are reloaded.
	''' Errors, such as a failing CLng, are ignored with no message.
	''' </summary>
	Private Sub cmbControParte_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbControParte.Closed
		Try
			lIdPra = CLng(cmbControParte.EditValue)

			' -- Aggiorno clienti e pratiche
			cmbPosizione.EditValue = cmbControParte.EditValue
			cmbCliente.EditValue = cmbControParte.EditValue

			If Not IsNothing(cmbControParte.GetColumnValue("Oggetto")) Then
				' An empty or DBNull Oggetto turns into "" through ToString, equals Nothing here,
				' and clears the text box.
				If cmbControParte.GetColumnValue("Oggetto").ToString = Nothing Then
					txtOggetto.Text = Nothing
				Else
					txtOggetto.Text = cmbControParte.GetColumnValue("Oggetto").ToString
				End If
			End If

			btnInsert.Enabled = True
			' Must run after lIdPra is updated, since its query filters on it.
			CaricaDocumenti()

		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Same steps as cmbControParte_Closed, starting from the client combo.
	''' </summary>
	Private Sub cmbCliente_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbCliente.Closed
		Try
			lIdPra = CLng(cmbCliente.EditValue)

			' -- Aggiorno clienti e pratiche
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
			CaricaDocumenti()

		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Same steps as cmbControParte_Closed, starting from the case combo.
	''' </summary>
	Private Sub cmbPosizione_Closed(ByVal sender As Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs) Handles cmbPosizione.Closed
		Try
			lIdPra = CLng(cmbPosizione.EditValue)

			' -- Aggiorno clienti e pratiche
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
			CaricaDocumenti()

		Catch ex As Exception

		End Try
	End Sub
End Class
