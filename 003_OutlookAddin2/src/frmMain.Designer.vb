<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim lblCliente As System.Windows.Forms.Label
        Dim lblControParte As System.Windows.Forms.Label
        Dim lblOggetto As System.Windows.Forms.Label
        Dim lblPosizione As System.Windows.Forms.Label
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnAnnulla = New System.Windows.Forms.Button
        Me.dgMails = New System.Windows.Forms.DataGridView
        Me.ColId = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColCheck = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.colData = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColOggetto = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ColMittente = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.pnHeader = New System.Windows.Forms.Panel
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.lblInfo = New System.Windows.Forms.Label
        Me.btnSelezionaTutto = New System.Windows.Forms.Button
        Me.btnCancellaSel = New System.Windows.Forms.Button
        Me.cmbPosizione = New DevExpress.XtraEditors.LookUpEdit
        Me.txtOggetto = New System.Windows.Forms.TextBox
        Me.pnGrid = New System.Windows.Forms.Panel
        Me.pnPratica = New System.Windows.Forms.Panel
        Me.cmbControParte = New DevExpress.XtraEditors.LookUpEdit
        Me.cmbCliente = New DevExpress.XtraEditors.LookUpEdit
        Me.pnButtons = New System.Windows.Forms.Panel
        Me.lblAttendere = New System.Windows.Forms.Label
        lblCliente = New System.Windows.Forms.Label
        lblControParte = New System.Windows.Forms.Label
        lblOggetto = New System.Windows.Forms.Label
        lblPosizione = New System.Windows.Forms.Label
        CType(Me.dgMails, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnHeader.SuspendLayout()
        CType(Me.picHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbPosizione.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnGrid.SuspendLayout()
        Me.pnPratica.SuspendLayout()
        CType(Me.cmbControParte.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbCliente.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblCliente
        '
        lblCliente.AutoSize = True
        lblCliente.BackColor = System.Drawing.Color.Transparent
        lblCliente.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblCliente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        lblCliente.Location = New System.Drawing.Point(7, 94)
        lblCliente.Name = "lblCliente"
        lblCliente.Size = New System.Drawing.Size(47, 13)
        lblCliente.TabIndex = 28
        lblCliente.Text = "Cliente :"
        '
        'lblControParte
        '
        lblControParte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblControParte.AutoSize = True
        lblControParte.BackColor = System.Drawing.Color.Transparent
        lblControParte.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblControParte.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        lblControParte.Location = New System.Drawing.Point(393, 94)
        lblControParte.Name = "lblControParte"
        lblControParte.Size = New System.Drawing.Size(73, 13)
        lblControParte.TabIndex = 30
        lblControParte.Text = "Controparte :"
        '
        'lblOggetto
        '
        lblOggetto.AutoSize = True
        lblOggetto.BackColor = System.Drawing.Color.Transparent
        lblOggetto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblOggetto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        lblOggetto.Location = New System.Drawing.Point(7, 151)
        lblOggetto.Name = "lblOggetto"
        lblOggetto.Size = New System.Drawing.Size(54, 13)
        lblOggetto.TabIndex = 32
        lblOggetto.Text = "Oggetto :"
        '
        'lblPosizione
        '
        lblPosizione.AutoSize = True
        lblPosizione.BackColor = System.Drawing.Color.Transparent
        lblPosizione.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblPosizione.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        lblPosizione.Location = New System.Drawing.Point(7, 42)
        lblPosizione.Name = "lblPosizione"
        lblPosizione.Size = New System.Drawing.Size(58, 13)
        lblPosizione.TabIndex = 34
        lblPosizione.Text = "Posizione :"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(696, 9)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(84, 30)
        Me.btnOk.TabIndex = 1
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnnulla.Location = New System.Drawing.Point(9, 9)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(84, 30)
        Me.btnAnnulla.TabIndex = 2
        Me.btnAnnulla.Text = "Annulla"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'dgMails
        '
        Me.dgMails.AllowUserToAddRows = False
        Me.dgMails.AllowUserToDeleteRows = False
        Me.dgMails.AllowUserToResizeRows = False
        Me.dgMails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgMails.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgMails.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColId, Me.ColCheck, Me.colData, Me.ColOggetto, Me.ColMittente})
        Me.dgMails.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke
        Me.dgMails.Location = New System.Drawing.Point(9, 6)
        Me.dgMails.MultiSelect = False
        Me.dgMails.Name = "dgMails"
        Me.dgMails.RowHeadersVisible = False
        Me.dgMails.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgMails.Size = New System.Drawing.Size(770, 192)
        Me.dgMails.TabIndex = 4
        '
        'ColId
        '
        Me.ColId.HeaderText = "Id"
        Me.ColId.Name = "ColId"
        Me.ColId.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ColId.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ColId.Visible = False
        '
        'ColCheck
        '
        Me.ColCheck.FalseValue = ""
        Me.ColCheck.HeaderText = ""
        Me.ColCheck.Name = "ColCheck"
        Me.ColCheck.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.ColCheck.TrueValue = ""
        Me.ColCheck.Visible = False
        Me.ColCheck.Width = 30
        '
        'colData
        '
        Me.colData.HeaderText = "Data"
        Me.colData.Name = "colData"
        Me.colData.ReadOnly = True
        Me.colData.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.colData.Width = 120
        '
        'ColOggetto
        '
        Me.ColOggetto.HeaderText = "Oggetto"
        Me.ColOggetto.Name = "ColOggetto"
        Me.ColOggetto.ReadOnly = True
        Me.ColOggetto.Width = 350
        '
        'ColMittente
        '
        Me.ColMittente.HeaderText = "Mittente"
        Me.ColMittente.Name = "ColMittente"
        Me.ColMittente.ReadOnly = True
        Me.ColMittente.Width = 240
        '
        'pnHeader
        '
        Me.pnHeader.BackColor = System.Drawing.Color.White
        Me.pnHeader.Controls.Add(Me.picHeader)
        Me.pnHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.pnHeader.Name = "pnHeader"
        Me.pnHeader.Size = New System.Drawing.Size(792, 50)
        Me.pnHeader.TabIndex = 5
        '
        'picHeader
        '
        Me.picHeader.Dock = System.Windows.Forms.DockStyle.Left
        Me.picHeader.Image = My.Resources.Resources.Header
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Name = "picHeader"
        Me.picHeader.Size = New System.Drawing.Size(550, 50)
        Me.picHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHeader.TabIndex = 0
        Me.picHeader.TabStop = False
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblInfo.Location = New System.Drawing.Point(7, 7)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(581, 30)
        Me.lblInfo.TabIndex = 6
        Me.lblInfo.Text = "Premere il pulsante Ok per associare l'email alla pratica selezionata. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Pre" & _
            "mere il pulsante Annulla se non si desidera allegare l'email alla pratica di Lega" & _
            "lSystem."
        '
        'btnSelezionaTutto
        '
        Me.btnSelezionaTutto.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSelezionaTutto.Location = New System.Drawing.Point(527, 204)
        Me.btnSelezionaTutto.Name = "btnSelezionaTutto"
        Me.btnSelezionaTutto.Size = New System.Drawing.Size(123, 23)
        Me.btnSelezionaTutto.TabIndex = 7
        Me.btnSelezionaTutto.Text = "Seleziona tutto"
        Me.btnSelezionaTutto.UseVisualStyleBackColor = True
        Me.btnSelezionaTutto.Visible = False
        '
        'btnCancellaSel
        '
        Me.btnCancellaSel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancellaSel.Location = New System.Drawing.Point(656, 204)
        Me.btnCancellaSel.Name = "btnCancellaSel"
        Me.btnCancellaSel.Size = New System.Drawing.Size(123, 23)
        Me.btnCancellaSel.TabIndex = 8
        Me.btnCancellaSel.Text = "Cancella selezione"
        Me.btnCancellaSel.UseVisualStyleBackColor = True
        Me.btnCancellaSel.Visible = False
        '
        'cmbPosizione
        '
        Me.cmbPosizione.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPosizione.Location = New System.Drawing.Point(11, 60)
        Me.cmbPosizione.Name = "cmbPosizione"
        Me.cmbPosizione.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Office2003
        Me.cmbPosizione.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbPosizione.Size = New System.Drawing.Size(771, 22)
        Me.cmbPosizione.TabIndex = 27
        '
        'txtOggetto
        '
        Me.txtOggetto.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOggetto.Location = New System.Drawing.Point(11, 169)
        Me.txtOggetto.Multiline = True
        Me.txtOggetto.Name = "txtOggetto"
        Me.txtOggetto.ReadOnly = True
        Me.txtOggetto.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOggetto.Size = New System.Drawing.Size(770, 50)
        Me.txtOggetto.TabIndex = 33
        '
        'pnGrid
        '
        Me.pnGrid.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnGrid.BackColor = System.Drawing.SystemColors.Control
        Me.pnGrid.Controls.Add(Me.dgMails)
        Me.pnGrid.Controls.Add(Me.btnSelezionaTutto)
        Me.pnGrid.Controls.Add(Me.btnCancellaSel)
        Me.pnGrid.Location = New System.Drawing.Point(0, 50)
        Me.pnGrid.Name = "pnGrid"
        Me.pnGrid.Size = New System.Drawing.Size(792, 236)
        Me.pnGrid.TabIndex = 35
        '
        'pnPratica
        '
        Me.pnPratica.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnPratica.BackColor = System.Drawing.SystemColors.Control
        Me.pnPratica.Controls.Add(Me.cmbControParte)
        Me.pnPratica.Controls.Add(Me.cmbCliente)
        Me.pnPratica.Controls.Add(Me.lblInfo)
        Me.pnPratica.Controls.Add(lblPosizione)
        Me.pnPratica.Controls.Add(Me.cmbPosizione)
        Me.pnPratica.Controls.Add(lblOggetto)
        Me.pnPratica.Controls.Add(Me.txtOggetto)
        Me.pnPratica.Controls.Add(lblCliente)
        Me.pnPratica.Controls.Add(lblControParte)
        Me.pnPratica.Location = New System.Drawing.Point(0, 286)
        Me.pnPratica.Name = "pnPratica"
        Me.pnPratica.Size = New System.Drawing.Size(792, 232)
        Me.pnPratica.TabIndex = 36
        '
        'cmbControParte
        '
        Me.cmbControParte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbControParte.Location = New System.Drawing.Point(396, 112)
        Me.cmbControParte.Name = "cmbControParte"
        Me.cmbControParte.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Office2003
        Me.cmbControParte.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbControParte.Size = New System.Drawing.Size(386, 22)
        Me.cmbControParte.TabIndex = 36
        '
        'cmbCliente
        '
        Me.cmbCliente.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCliente.Location = New System.Drawing.Point(11, 112)
        Me.cmbCliente.Name = "cmbCliente"
        Me.cmbCliente.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Office2003
        Me.cmbCliente.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbCliente.Size = New System.Drawing.Size(379, 22)
        Me.cmbCliente.TabIndex = 35
        '
        'pnButtons
        '
        Me.pnButtons.BackColor = System.Drawing.SystemColors.Control
        Me.pnButtons.Controls.Add(Me.lblAttendere)
        Me.pnButtons.Controls.Add(Me.btnOk)
        Me.pnButtons.Controls.Add(Me.btnAnnulla)
        Me.pnButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnButtons.Location = New System.Drawing.Point(0, 518)
        Me.pnButtons.Name = "pnButtons"
        Me.pnButtons.Size = New System.Drawing.Size(792, 48)
        Me.pnButtons.TabIndex = 37
        '
        'lblAttendere
        '
        Me.lblAttendere.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAttendere.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAttendere.Location = New System.Drawing.Point(200, 15)
        Me.lblAttendere.Name = "lblAttendere"
        Me.lblAttendere.Size = New System.Drawing.Size(393, 19)
        Me.lblAttendere.TabIndex = 10
        Me.lblAttendere.Text = "Attendere, caricamento delle pratiche di LegalSystem in corso . . ."
        Me.lblAttendere.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAttendere.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.Controls.Add(Me.pnPratica)
        Me.Controls.Add(Me.pnGrid)
        Me.Controls.Add(Me.pnHeader)
        Me.Controls.Add(Me.pnButtons)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(8, 34)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "LegalSystem Outlook AddIn"
        CType(Me.dgMails, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnHeader.ResumeLayout(False)
        Me.pnHeader.PerformLayout()
        CType(Me.picHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbPosizione.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnGrid.ResumeLayout(False)
        Me.pnPratica.ResumeLayout(False)
        Me.pnPratica.PerformLayout()
        CType(Me.cmbControParte.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbCliente.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents dgMails As System.Windows.Forms.DataGridView
    Friend WithEvents pnHeader As System.Windows.Forms.Panel
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents btnSelezionaTutto As System.Windows.Forms.Button
    Friend WithEvents btnCancellaSel As System.Windows.Forms.Button
    Friend WithEvents cmbPosizione As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents txtOggetto As System.Windows.Forms.TextBox
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents pnGrid As System.Windows.Forms.Panel
    Friend WithEvents pnPratica As System.Windows.Forms.Panel
    Friend WithEvents pnButtons As System.Windows.Forms.Panel
    Friend WithEvents ColId As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColCheck As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents colData As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColOggetto As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColMittente As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents lblAttendere As System.Windows.Forms.Label
    Friend WithEvents cmbControParte As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents cmbCliente As DevExpress.XtraEditors.LookUpEdit
End Class
