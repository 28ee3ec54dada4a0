' Manages the OpzioniXReport rows of the report identified by XReport.lId_Rep, where each row
' links a data member name to a database view whose name starts with "X_" plus a filter text.
' Loading fills the view list from INFORMATION_SCHEMA.VIEWS and binds the grid to GetData. Nuovo
' or Modifica sets bModifica and unlocks the editors, and cmdOK then saves through Salva_Opzioni,
' reloads the grid and locks the editors again. Clicking a grid row copies its values into the
' editors and stores lId_Opzioni, which the update and delete paths depend on. The field list
' comes from running the view's SELECT and reading the XML schema written from its result.
Imports System.Data.SqlClient

Public Class frmDataMember
    ''' <summary>
    ''' ID_Opzioni of the grid row clicked last; used by the UPDATE and DELETE WHERE clauses and to
    ''' exclude the edited row from the duplicate-name check. Pulisci does not reset it.
    ''' </summary>
    Private lId_Opzioni As Long
    ''' <summary>
    ''' False selects the INSERT path in Salva_Opzioni and True the UPDATE path; cmdNuovo sets it to
    ''' False and cmdModifica to True.
    ''' </summary>
    Private bModifica As Boolean

    ''' <summary>
    ''' Returns the form to browse mode: editors are locked, only Nuovo and Prosegui are enabled,
    ''' the grid is reloaded and the editors are cleared.
    ''' </summary>
    Private Sub cmdAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnnulla.Click
        txtDataMember.ReadOnly = True
        cmbCampi.Enabled = False
        cmbVista.Enabled = False
        cmbFiltro.Enabled = False
        txtFiltro.ReadOnly = True
        cmdAdd.Enabled = False
        cmdPulisci.Enabled = False

        cmdNuovo.Enabled = True
        cmdCancella.Enabled = False
        cmdOK.Enabled = False
        cmdModifica.Enabled = False

        cmdProsegui.Enabled = True

        'aggiorno la griglia
        DataGridView1.DataSource = GetData()

        'Pulisco le opzioni
        Pulisci()
    End Sub

   
    Private Sub frmDataMember_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim cmd As SqlClient.SqlCommand
            Dim cdr As SqlClient.SqlDataReader
            Dim strTabella As String
            Me.Cursor = Cursors.WaitCursor

            cmd = New SqlClient.SqlCommand
            cmd.Connection = ModGenerale.conn2
            cmd.CommandText = "SELECT * FROM INFORMATION_SCHEMA.VIEWS"
            cdr = cmd.ExecuteReader
            cmbVista.Items.Clear()
            Do While cdr.Read
                ' Column 2 of INFORMATION_SCHEMA.VIEWS is TABLE_NAME, so only views whose name
                ' starts with "X_" are listed.
                strTabella = cdr(2)
                If strTabella.StartsWith("X_") Then
                    cmbVista.Items.Add(cdr(2))
                End If
            Loop
            cdr.Close()

            'carico la griglia con le opzioni salvate per questo report
            DataGridView1.Rows.Clear()
            DataGridView1.DataSource = GetData()
            ' These indexes follow the column order of SELECT * on OpzioniXReport, so changing the
            ' table layout changes which columns are hidden.
            DataGridView1.Columns(0).Visible = False
            DataGridView1.Columns(0).Width = 230
            DataGridView1.Columns(1).Width = 330
            DataGridView1.Columns(3).Visible = False
            DataGridView1.Columns(4).Visible = False
            DataGridView1.Columns(5).Visible = False
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A name and a view are required, but the filter may be empty.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If txtDataMember.Text = "" Then
            MsgBox("Inserire il nome del data member prima di salvare", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        ElseIf cmbVista.Text = "" Then
            MsgBox("Selezionare la vista su SQL Server prima di salvare", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        End If
        ' Salva_Opzioni returns False for a duplicate name and also after an exception, because
        ' the catch never assigns the result. In both cases the form stays in edit mode.
        If Salva_Opzioni() Then
            'aggiorno la griglia 
            DataGridView1.DataSource = GetData()

            txtDataMember.ReadOnly = True
            cmbCampi.Enabled = False
            cmbVista.Enabled = False
            cmbFiltro.Enabled = False
            txtFiltro.ReadOnly = True
            cmdAdd.Enabled = False
            cmdPulisci.Enabled = False

            cmdNuovo.Enabled = True
            cmdCancella.Enabled = False
            cmdOK.Enabled = False
            cmdModifica.Enabled = False

            cmdProsegui.Enabled = True
            'Pulisco le opzioni
            Pulisci()
        Else
            txtDataMember.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Reads back the schema file written by cmbCampi_GotFocus. XmlResolver is set to Nothing so
    ''' that loading does not resolve external resources.
    ''' </summary>
    Private Sub Carica_Campi_Da_XML(ByVal szPercorsXML As String)
        Try
            Dim xmlDoc As New Xml.XmlDocument
            Dim nodo As Xml.XmlNode

            Me.Cursor = Cursors.WaitCursor
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(szPercorsXML)
            'carico i campi delle tabelle
            cmbCampi.Items.Clear()
            ' The fixed path follows the layout DataSet.WriteXmlSchema gives a single table: node
            ' 1 is xs:schema (after the XML declaration), then the DataSet element, complexType,
            ' choice, the table element, complexType and xs:sequence. Each child of the sequence
            ' describes one column, and its first attribute holds the column name. A different
            ' shape throws, and the catch leaves the list empty.
            For Each nodo In xmlDoc.ChildNodes(1).ChildNodes(0).ChildNodes(0).ChildNodes(0).ChildNodes(0).ChildNodes(0).ChildNodes(0)
                cmbCampi.Items.Add(nodo.Attributes(0).Value)
            Next

            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Runs every time the field combo gets focus. It rebuilds the column list from the selected
    ''' view only when cmbVista has a selected item, not when it holds text alone.
    ''' </summary>
    Private Sub cmbCampi_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCampi.GotFocus
        Try
            Dim bTrovato As Boolean
            Dim strCampi As String
            Dim cmd As SqlCommand
            Dim cdr As SqlDataReader
            Dim ds As DataSet
            Dim da As SqlDataAdapter
            Dim aLista As List(Of String)

            Me.Cursor = Cursors.WaitCursor
            If Me.cmbVista.SelectedIndex > -1 Then
                cmd = New SqlCommand
                cmd.Connection = conn2
                aLista = New List(Of String)
                ds = New DataSet
                ' Cmd2 is not declared here, so it is shared state outside this method.
                Cmd2 = New SqlCommand
                Cmd2.Connection = conn2

                ' sp_helptext returns the view definition split over several rows. Text from the
                ' first row containing "SELECT" (in any case) onward is joined, which
                ' drops the CREATE VIEW header. The SELECT is then run on its own so the column
                ' names can be read from the resulting schema.
                cmd.CommandText = "EXEC sp_helptext @NomeVista"
                cmd.Parameters.AddWithValue("@NomeVista", cmbVista.Text)
                cdr = cmd.ExecuteReader
                Do While cdr.Read
                    If bTrovato = False Then
                        ' InStr with CompareMethod.Text ignores case and returns a 1-based
                        ' position. For a row "AS select Id FROM T" it returns 4, and Mid then
                        ' keeps "select Id FROM T".
                        If InStr(1, cdr(0), "SELECT", CompareMethod.Text) > 0 Then
                            strCampi = Mid(cdr(0), InStr(1, cdr(0), "SELECT", CompareMethod.Text))
                            bTrovato = True
                        End If
                    Else
                        strCampi &= cdr(0)
                    End If
                Loop
                cdr.Close()
                ' The list only carries the single joined SELECT text into Cmd2.
                aLista.Add(strCampi)
                Cmd2.CommandText = aLista(0)
                'creo il DataSet
                da = New SqlDataAdapter(Cmd2)
                ' Fill runs the whole query and loads its rows. Naming the table after the view
                ' makes the table element in the schema carry that name.
                da.Fill(ds, cmbVista.Text)

                Dim strPercorsoXML As String
                ' One file per view in the szPathXml folder, overwritten on each focus.
                strPercorsoXML = szPathXml & cmbVista.Text & ".xml"
                ds.WriteXmlSchema(strPercorsoXML)

                Carica_Campi_Da_XML(strPercorsoXML)
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Appends a condition "field = placeholder" to the filter text. The filter index maps in order
    ''' to ?IdAna, ?IdPra, ?IdSca, ?IdParc, ?IdFatt, ?IdUte and ?IdPrev, matching the order of the
    ''' items added in cmbCampi_SelectedIndexChanged. The placeholder is stored as plain text in
    ''' Filtro.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim strAppo As String
        If cmbFiltro.SelectedIndex > -1 Then
            If txtFiltro.Text = "" Then
                If cmbFiltro.SelectedIndex = 0 Then
                    strAppo = cmbCampi.Text & " = ?IdAna"
                End If
                If cmbFiltro.SelectedIndex = 1 Then
                    strAppo = cmbCampi.Text & " = ?IdPra"
                End If
                If cmbFiltro.SelectedIndex = 2 Then
                    strAppo = cmbCampi.Text & " = ?IdSca"
                End If
                If cmbFiltro.SelectedIndex = 3 Then
                    strAppo = cmbCampi.Text & " = ?IdParc"
                End If
                If cmbFiltro.SelectedIndex = 4 Then
                    strAppo = cmbCampi.Text & " = ?IdFatt"
                End If
                If cmbFiltro.SelectedIndex = 5 Then
                    strAppo = cmbCampi.Text & " = ?IdUte"
                End If
                If cmbFiltro.SelectedIndex = 6 Then
                    strAppo = cmbCampi.Text & " = ?IdPrev"
                End If
            Else
                ' With an existing filter "A = 1", field ID and index 1, the result is "A = 1 AND
                ' ID = ?IdPra".
                strAppo = txtFiltro.Text
                If cmbFiltro.SelectedIndex = 0 Then
                    strAppo &= " AND " & cmbCampi.Text & " = ?IdAna"
                End If
                If cmbFiltro.SelectedIndex = 1 Then
                    strAppo &= " AND " & cmbCampi.Text & " = ?IdPra"
                End If
                If cmbFiltro.SelectedIndex = 2 Then
                    strAppo &= " AND " & cmbCampi.Text & " = ?IdSca"
                End If
                If cmbFiltro.SelectedIndex = 3 Then
                    strAppo &= " AND " & cmbCampi.Text & " = ?IdParc"
                End If
                If cmbFiltro.SelectedIndex = 4 Then
                    strAppo &= " AND " & cmbCampi.Text & " = ?IdFatt"
                End If
                If cmbFiltro.SelectedIndex = 5 Then
                    strAppo &= " AND " & cmbCampi.Text & " = ?IdUte"
                End If
                If cmbFiltro.SelectedIndex = 6 Then
                    strAppo &= " AND " & cmbCampi.Text & " = ?IdPrev"
                End If
            End If
            txtFiltro.Text = strAppo
        End If

    End Sub

    ''' <summary>
    ''' Refills the filter list on each field selection, so it always has exactly seven entries, and
    ''' cmdAdd relies on their order.
    ''' </summary>
    Private Sub cmbCampi_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCampi.SelectedIndexChanged
        If cmbCampi.SelectedIndex > -1 Then
            cmbFiltro.Items.Clear()
            cmbFiltro.Items.Add("Anagrafica corrente")
            cmbFiltro.Items.Add("Pratica corrente")
            cmbFiltro.Items.Add("Scadenza corrente")
            cmbFiltro.Items.Add("Parcella corrente")
            cmbFiltro.Items.Add("Fattura corrente")
            cmbFiltro.Items.Add("Utente corrente")
            cmbFiltro.Items.Add("Preventivo corrente")

        End If

    End Sub

    Private Sub cmdPulisci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPulisci.Click
        txtFiltro.Text = ""
    End Sub

    ''' <summary>
    ''' One command and one parameter set serve both the duplicate check and the write. The report
    ''' id and lId_Opzioni are concatenated into the SQL text, while the user-entered values go
    ''' through parameters.
    ''' </summary>
    Private Function Salva_Opzioni() As Boolean
        Try
            Dim cmd As SqlCommand
            Dim cdr As SqlDataReader

            Me.Cursor = Cursors.WaitCursor
            cmd = New SqlClient.SqlCommand
            cmd.Connection = ModGenerale.conn2
            cmd.Parameters.AddWithValue("@NomeDataMember", txtDataMember.Text)
            cmd.Parameters.AddWithValue("@NomeVista", cmbVista.Text)
            cmd.Parameters.AddWithValue("@Filtro", txtFiltro.Text)
            ' A name must be unique within the current report. When editing, the row being edited
            ' is excluded, so saving with its own name unchanged passes.
            If bModifica = False Then
                cmd.CommandText = "SELECT NomeDataMember FROM OpzioniXReport WHERE NomeDataMember = @NomeDataMember AND R_ID_Report = " & XReport.lId_Rep
                cdr = cmd.ExecuteReader
                If cdr.HasRows Then
                    MsgBox("Nome datamember già presente. Non è possibile assegnare lo stesso nome per più volte.", MsgBoxStyle.Information, "Attenzione")
                    Salva_Opzioni = False
                    cdr.Close()
                    Me.Cursor = Cursors.Default
                    Exit Function
                End If
                cdr.Close()
            Else
                cmd.CommandText = "SELECT NomeDataMember FROM OpzioniXReport WHERE NomeDataMember = @NomeDataMember AND R_ID_Report = " & XReport.lId_Rep & " AND ID_Opzioni <>" & lId_Opzioni
                cdr = cmd.ExecuteReader
                If cdr.HasRows Then
                    MsgBox("Nome datamember già presente. Non è possibile assegnare lo stesso nome per più volte.", MsgBoxStyle.Information, "Attenzione")
                    Salva_Opzioni = False
                    cdr.Close()
                    Me.Cursor = Cursors.Default
                    Exit Function
                End If
                cdr.Close()
            End If

            If bModifica = False Then
                cmd.CommandText = "INSERT INTO OpzioniXReport(NomeDataMember, NomeVista, R_ID_Report, Filtro) VALUES (@NomeDataMember, @NomeVista, " & XReport.lId_Rep & ", @Filtro)"
            Else
                cmd.CommandText = "UPDATE OpzioniXReport SET NomeDataMember = @NomeDataMember, NomeVista = @NomeVista, R_ID_Report =" & XReport.lId_Rep & ", Filtro = @Filtro WHERE ID_Opzioni =" & lId_Opzioni
            End If

            ' Reached only when no duplicate was found; the reader is closed before the write
            ' because the connection is shared.
            cmd.ExecuteNonQuery()
            Salva_Opzioni = True
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            ' The result is not assigned here, so the function returns False.
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the default view of a freshly filled table holding every option row of the current
    ''' report. Exceptions are rethrown to the caller.
    ''' </summary>
    Private Function GetData() As System.Data.DataView
        Dim sqlQuery As String

        sqlQuery = "SELECT * FROM OpzioniXReport WHERE R_ID_Report =" & XReport.lId_Rep
        Dim dataSet As New DataSet
        Try
            Dim cmd As New SqlClient.SqlCommand
            Dim sqlDA As New SqlClient.SqlDataAdapter

            cmd.CommandText = sqlQuery
            cmd.Connection = ModGenerale.conn2

            sqlDA.SelectCommand = cmd
            sqlDA.Fill(dataSet)

            Return dataSet.Tables(0).DefaultView
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Copies the current row into the editors even during an edit, overwriting what was typed.
    ''' Modifica and Cancella are enabled only when the row has an ID.
    ''' </summary>
    Private Sub DataGridView1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Click
        If DataGridView1.CurrentRow Is Nothing Then
            Exit Sub
        End If

        If DataGridView1.CurrentRow.Cells("ID_Opzioni").Value IsNot DBNull.Value Then
            cmdModifica.Enabled = True
            cmdCancella.Enabled = True
        End If

        If DataGridView1.CurrentRow.Cells("NomeDataMember").Value IsNot DBNull.Value Then
            txtDataMember.Text = DataGridView1.CurrentRow.Cells(("NomeDataMember")).Value
        End If
        If DataGridView1.CurrentRow.Cells("NomeVista").Value IsNot DBNull.Value Then
            cmbVista.Text = DataGridView1.CurrentRow.Cells(("NomeVista")).Value
        End If
        If DataGridView1.CurrentRow.Cells("Filtro").Value IsNot DBNull.Value Then
            txtFiltro.Text = DataGridView1.CurrentRow.Cells(("Filtro")).Value
        End If
        ' Set last, so lId_Opzioni always refers to the row clicked most recently.
        If DataGridView1.CurrentRow.Cells("ID_Opzioni").Value IsNot DBNull.Value Then
            lId_Opzioni = CLng(DataGridView1.CurrentRow.Cells(("ID_Opzioni")).Value)
        End If
    End Sub

    ''' <summary>
    ''' Insert mode: unlocks the editors, blocks Prosegui until the edit is saved or cancelled, and
    ''' clears the fields.
    ''' </summary>
    Private Sub cmdNuovo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNuovo.Click
        bModifica = False
        cmdNuovo.Enabled = False
        cmdCancella.Enabled = False
        cmdModifica.Enabled = False
        cmdAnnulla.Enabled = True
        txtDataMember.ReadOnly = False
        cmbVista.Enabled = True
        cmbCampi.Enabled = True
        cmbFiltro.Enabled = True
        txtFiltro.ReadOnly = False
        cmdAdd.Enabled = True
        cmdPulisci.Enabled = True
        cmdOK.Enabled = True
        cmdProsegui.Enabled = False
        Pulisci()
    End Sub

    ''' <summary>
    ''' The current row is checked for an ID, but the row deleted is the one given by lId_Opzioni
    ''' from the last grid click. With no current row the exception ends in the message box.
    ''' </summary>
    Private Sub cmdCancella_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancella.Click
        Dim cmd As SqlCommand
        Try
            If DataGridView1.CurrentRow.Cells("ID_Opzioni").Value IsNot DBNull.Value Then
                Me.Cursor = Cursors.WaitCursor
                cmd = New SqlCommand
                cmd.Connection = conn2

                cmd.CommandText = "DELETE FROM OpzioniXReport WHERE ID_Opzioni =" & lId_Opzioni
                cmd.ExecuteNonQuery()
                Me.Cursor = Cursors.Default
                'aggiorno la griglia 
                DataGridView1.DataSource = GetData()
                cmdCancella.Enabled = False
                'Pulisco le opzioni
                Pulisci()
            End If
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub cmdEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dispose()
    End Sub

    ''' <summary>
    ''' Edit mode keeps the values copied from the clicked row in the editors so they can be changed
    ''' and saved by ID.
    ''' </summary>
    Private Sub cmdModifica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModifica.Click
        bModifica = True
        txtDataMember.ReadOnly = False
        cmbVista.Enabled = True
        cmbCampi.Enabled = True
        cmbFiltro.Enabled = True
        cmdAdd.Enabled = True
        cmdPulisci.Enabled = True
        cmdOK.Enabled = True
        txtFiltro.ReadOnly = False
        cmdCancella.Enabled = False
        cmdNuovo.Enabled = False
        cmdModifica.Enabled = False
        cmdProsegui.Enabled = False
    End Sub

    Private Sub cmdPulisci_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPulisci_2.Click
        Pulisci()
    End Sub

    ''' <summary>
    ''' Clears only the editors; bModifica and lId_Opzioni keep their values.
    ''' </summary>
    Private Sub Pulisci()
        txtDataMember.Text = ""
        txtFiltro.Text = ""
        cmbCampi.Text = ""
        cmbVista.Text = ""
        cmbFiltro.Text = ""
    End Sub

    ''' <summary>
    ''' cmdOK.Enabled marks an unsaved new or edit in progress. Leaving this way sets
    ''' XReport.bProsegui to False before the form is disposed.
    ''' </summary>
    Private Sub cmdEsci_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEsci.Click
        If cmdOK.Enabled Then
            If MsgBox("Non sono state salvate le opzioni del report, si desidera uscire ugualmente?", MsgBoxStyle.YesNo, "Attenzione") = MsgBoxResult.Yes Then
                XReport.bProsegui = False
                Dispose()
            End If
        Else
            XReport.bProsegui = False
            Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Same confirmation as Esci, but it sets XReport.bProsegui to True before disposing the form.
    ''' </summary>
    Private Sub cmdProsegui_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdProsegui.Click
        If cmdOK.Enabled Then
            If MsgBox("Non sono state salvate le opzioni del report, si desidera continuare ugualmente?", MsgBoxStyle.YesNo, "Attenzione") = MsgBoxResult.Yes Then
                XReport.bProsegui = True
                Dispose()
            End If
        Else
            XReport.bProsegui = True
            Dispose()
        End If
    End Sub
End Class
