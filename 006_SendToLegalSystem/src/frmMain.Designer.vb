<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim lblPosizione As System.Windows.Forms.Label
		Dim lblOggetto As System.Windows.Forms.Label
		Dim lblCliente As System.Windows.Forms.Label
		Dim lblControParte As System.Windows.Forms.Label
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
		Me.btnClose = New System.Windows.Forms.Button
		Me.btnInsert = New System.Windows.Forms.Button
		Me.dgvFiles = New System.Windows.Forms.DataGridView
		Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.colCategories = New System.Windows.Forms.DataGridViewComboBoxColumn
		Me.colTeamPortal = New System.Windows.Forms.DataGridViewCheckBoxColumn
		Me.colFolder = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.colFileSize = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.colType = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.colLastModified = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.colPath = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.colIdDoc = New System.Windows.Forms.DataGridViewTextBoxColumn
		Me.cmbPosizione = New DevExpress.XtraEditors.LookUpEdit
		Me.txtOggetto = New System.Windows.Forms.TextBox
		Me.lblInfo = New System.Windows.Forms.Label
		Me.pnHeader = New System.Windows.Forms.Panel
		Me.lblTitle = New System.Windows.Forms.Label
		Me.picLogo = New System.Windows.Forms.PictureBox
		Me.cmbControParte = New DevExpress.XtraEditors.LookUpEdit
		Me.cmbCliente = New DevExpress.XtraEditors.LookUpEdit
		Me.lblAttendere = New System.Windows.Forms.Label
		Me.chkLink = New System.Windows.Forms.CheckBox
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		lblPosizione = New System.Windows.Forms.Label
		lblOggetto = New System.Windows.Forms.Label
		lblCliente = New System.Windows.Forms.Label
		lblControParte = New System.Windows.Forms.Label
		CType(Me.dgvFiles, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cmbPosizione.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.pnHeader.SuspendLayout()
		CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cmbControParte.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.cmbCliente.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'lblPosizione
		'
		lblPosizione.AutoSize = True
		lblPosizione.BackColor = System.Drawing.Color.Transparent
		lblPosizione.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		lblPosizione.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
		lblPosizione.Location = New System.Drawing.Point(9, 62)
		lblPosizione.Name = "lblPosizione"
		lblPosizione.Size = New System.Drawing.Size(58, 13)
		lblPosizione.TabIndex = 1
		lblPosizione.Text = "Posizione :"
		'
		'lblOggetto
		'
		lblOggetto.AutoSize = True
		lblOggetto.BackColor = System.Drawing.Color.Transparent
		lblOggetto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		lblOggetto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
		lblOggetto.Location = New System.Drawing.Point(9, 171)
		lblOggetto.Name = "lblOggetto"
		lblOggetto.Size = New System.Drawing.Size(54, 13)
		lblOggetto.TabIndex = 7
		lblOggetto.Text = "Oggetto :"
		'
		'lblCliente
		'
		lblCliente.AutoSize = True
		lblCliente.BackColor = System.Drawing.Color.Transparent
		lblCliente.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		lblCliente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
		lblCliente.Location = New System.Drawing.Point(9, 114)
		lblCliente.Name = "lblCliente"
		lblCliente.Size = New System.Drawing.Size(47, 13)
		lblCliente.TabIndex = 3
		lblCliente.Text = "Cliente :"
		'
		'lblControParte
		'
		lblControParte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		lblControParte.AutoSize = True
		lblControParte.BackColor = System.Drawing.Color.Transparent
		lblControParte.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		lblControParte.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
		lblControParte.Location = New System.Drawing.Point(392, 114)
		lblControParte.Name = "lblControParte"
		lblControParte.Size = New System.Drawing.Size(73, 13)
		lblControParte.TabIndex = 4
		lblControParte.Text = "Controparte :"
		'
		'btnClose
		'
		Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnClose.Location = New System.Drawing.Point(12, 472)
		Me.btnClose.Name = "btnClose"
		Me.btnClose.Size = New System.Drawing.Size(75, 27)
		Me.btnClose.TabIndex = 10
		Me.btnClose.Text = "Annulla"
		Me.btnClose.UseVisualStyleBackColor = True
		'
		'btnInsert
		'
		Me.btnInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnInsert.Location = New System.Drawing.Point(642, 472)
		Me.btnInsert.Name = "btnInsert"
		Me.btnInsert.Size = New System.Drawing.Size(138, 27)
		Me.btnInsert.TabIndex = 11
		Me.btnInsert.Text = "Sposta nella pratica"
		Me.btnInsert.UseVisualStyleBackColor = True
		'
		'dgvFiles
		'
		Me.dgvFiles.AllowUserToAddRows = False
		Me.dgvFiles.AllowUserToDeleteRows = False
		Me.dgvFiles.AllowUserToResizeRows = False
		Me.dgvFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.dgvFiles.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.dgvFiles.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colCategories, Me.colTeamPortal, Me.colFolder, Me.colFileSize, Me.colType, Me.colLastModified, Me.colPath, Me.colIdDoc})
		Me.dgvFiles.Location = New System.Drawing.Point(12, 245)
		Me.dgvFiles.MultiSelect = False
		Me.dgvFiles.Name = "dgvFiles"
		Me.dgvFiles.RowHeadersVisible = False
		Me.dgvFiles.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
		Me.dgvFiles.Size = New System.Drawing.Size(768, 188)
		Me.dgvFiles.TabIndex = 9
		'
		'colName
		'
		Me.colName.HeaderText = "Nome"
		Me.colName.Name = "colName"
		'
		'colCategories
		'
		Me.colCategories.HeaderText = "Categoria"
		Me.colCategories.Name = "colCategories"
		'
		'colTeamPortal
		'
		Me.colTeamPortal.HeaderText = "Pubblica su TeamPortal"
		Me.colTeamPortal.Name = "colTeamPortal"
		'
		'colFolder
		'
		Me.colFolder.HeaderText = "Cartella di Provenienza"
		Me.colFolder.Name = "colFolder"
		'
		'colFileSize
		'
		Me.colFileSize.HeaderText = "Dimensione"
		Me.colFileSize.Name = "colFileSize"
		'
		'colType
		'
		Me.colType.HeaderText = "Tipo"
		Me.colType.Name = "colType"
		'
		'colLastModified
		'
		Me.colLastModified.HeaderText = "Data ultima modifica"
		Me.colLastModified.Name = "colLastModified"
		'
		'colPath
		'
		Me.colPath.HeaderText = "Percorso Completo"
		Me.colPath.Name = "colPath"
		Me.colPath.Visible = False
		'
		'colIdDoc
		'
		Me.colIdDoc.HeaderText = "IdDoc"
		Me.colIdDoc.Name = "colIdDoc"
		Me.colIdDoc.Visible = False
		'
		'cmbPosizione
		'
		Me.cmbPosizione.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbPosizione.Location = New System.Drawing.Point(13, 80)
		Me.cmbPosizione.Name = "cmbPosizione"
		Me.cmbPosizione.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
		Me.cmbPosizione.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
		Me.cmbPosizione.Size = New System.Drawing.Size(768, 22)
		Me.cmbPosizione.TabIndex = 2
		'
		'txtOggetto
		'
		Me.txtOggetto.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.txtOggetto.Location = New System.Drawing.Point(13, 189)
		Me.txtOggetto.Multiline = True
		Me.txtOggetto.Name = "txtOggetto"
		Me.txtOggetto.ReadOnly = True
		Me.txtOggetto.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
		Me.txtOggetto.Size = New System.Drawing.Size(768, 50)
		Me.txtOggetto.TabIndex = 8
		'
		'lblInfo
		'
		Me.lblInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblInfo.AutoSize = True
		Me.lblInfo.BackColor = System.Drawing.Color.LightGray
		Me.lblInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblInfo.Location = New System.Drawing.Point(432, 436)
		Me.lblInfo.Name = "lblInfo"
		Me.lblInfo.Size = New System.Drawing.Size(348, 14)
		Me.lblInfo.TabIndex = 12
		Me.lblInfo.Text = "I documenti evidenziati in grigio sono già presenti nella pratica."
		'
		'pnHeader
		'
		Me.pnHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.pnHeader.BackColor = System.Drawing.Color.White
		Me.pnHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.pnHeader.Controls.Add(Me.lblTitle)
		Me.pnHeader.Controls.Add(Me.picLogo)
		Me.pnHeader.Location = New System.Drawing.Point(-1, -1)
		Me.pnHeader.Name = "pnHeader"
		Me.pnHeader.Size = New System.Drawing.Size(798, 50)
		Me.pnHeader.TabIndex = 13
		'
		'lblTitle
		'
		Me.lblTitle.AutoSize = True
		Me.lblTitle.BackColor = System.Drawing.Color.White
		Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblTitle.Location = New System.Drawing.Point(238, 16)
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
		Me.lblTitle.Size = New System.Drawing.Size(432, 16)
		Me.lblTitle.TabIndex = 1
		Me.lblTitle.Text = "Selezionare la pratica di Legal System alla quale allegare i file selezionati"
		Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'picLogo
		'
		Me.picLogo.Dock = System.Windows.Forms.DockStyle.Left
		Me.picLogo.Image = CType(resources.GetObject("picLogo.Image"), System.Drawing.Image)
		Me.picLogo.Location = New System.Drawing.Point(0, 0)
		Me.picLogo.Name = "picLogo"
		Me.picLogo.Size = New System.Drawing.Size(232, 48)
		Me.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.picLogo.TabIndex = 0
		Me.picLogo.TabStop = False
		'
		'cmbControParte
		'
		Me.cmbControParte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbControParte.EditValue = ""
		Me.cmbControParte.Location = New System.Drawing.Point(395, 132)
		Me.cmbControParte.Name = "cmbControParte"
		Me.cmbControParte.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
		Me.cmbControParte.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
		Me.cmbControParte.Size = New System.Drawing.Size(386, 22)
		Me.cmbControParte.TabIndex = 38
		'
		'cmbCliente
		'
		Me.cmbCliente.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbCliente.EditValue = ""
		Me.cmbCliente.Location = New System.Drawing.Point(12, 132)
		Me.cmbCliente.Name = "cmbCliente"
		Me.cmbCliente.Properties.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Default
		Me.cmbCliente.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Down)})
		Me.cmbCliente.Size = New System.Drawing.Size(377, 22)
		Me.cmbCliente.TabIndex = 37
		'
		'lblAttendere
		'
		Me.lblAttendere.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.lblAttendere.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblAttendere.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAttendere.Location = New System.Drawing.Point(93, 476)
		Me.lblAttendere.Name = "lblAttendere"
		Me.lblAttendere.Size = New System.Drawing.Size(543, 19)
		Me.lblAttendere.TabIndex = 39
		Me.lblAttendere.Text = "Attendere, caricamento delle pratiche di LegalSystem in corso . . ."
		Me.lblAttendere.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.lblAttendere.Visible = False
		'
		'chkLink
		'
		Me.chkLink.Anchor = System.Windows.Forms.AnchorStyles.Bottom
		Me.chkLink.AutoSize = True
		Me.chkLink.Location = New System.Drawing.Point(476, 476)
		Me.chkLink.Name = "chkLink"
		Me.chkLink.Size = New System.Drawing.Size(160, 18)
		Me.chkLink.TabIndex = 40
		Me.chkLink.Text = "Crea solo il collegamento"
		Me.ToolTip1.SetToolTip(Me.chkLink, "Scegliendo questa opzione verrà creato, nei documenti di pratica, solo il collega" & _
				"mento al percorso del file. Il file non verrà spostato.")
		Me.chkLink.UseVisualStyleBackColor = True
		'
		'ToolTip1
		'
		Me.ToolTip1.IsBalloon = True
		Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
		Me.ToolTip1.ToolTipTitle = "Legal System"
		'
		'frmMain
		'
		Me.AcceptButton = Me.btnInsert
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.btnClose
		Me.ClientSize = New System.Drawing.Size(792, 518)
		Me.Controls.Add(Me.lblAttendere)
		Me.Controls.Add(Me.chkLink)
		Me.Controls.Add(Me.cmbControParte)
		Me.Controls.Add(Me.cmbCliente)
		Me.Controls.Add(Me.pnHeader)
		Me.Controls.Add(Me.lblInfo)
		Me.Controls.Add(lblPosizione)
		Me.Controls.Add(Me.cmbPosizione)
		Me.Controls.Add(lblOggetto)
		Me.Controls.Add(Me.txtOggetto)
		Me.Controls.Add(lblCliente)
		Me.Controls.Add(lblControParte)
		Me.Controls.Add(Me.dgvFiles)
		Me.Controls.Add(Me.btnInsert)
		Me.Controls.Add(Me.btnClose)
		Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MinimumSize = New System.Drawing.Size(800, 500)
		Me.Name = "frmMain"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Legal System"
		CType(Me.dgvFiles, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cmbPosizione.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		Me.pnHeader.ResumeLayout(False)
		Me.pnHeader.PerformLayout()
		CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cmbControParte.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.cmbCliente.Properties, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents btnClose As System.Windows.Forms.Button
	Friend WithEvents btnInsert As System.Windows.Forms.Button
	Friend WithEvents dgvFiles As System.Windows.Forms.DataGridView
	Friend WithEvents cmbPosizione As DevExpress.XtraEditors.LookUpEdit
	Friend WithEvents txtOggetto As System.Windows.Forms.TextBox
	Friend WithEvents lblInfo As System.Windows.Forms.Label
	Friend WithEvents pnHeader As System.Windows.Forms.Panel
	Friend WithEvents picLogo As System.Windows.Forms.PictureBox
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents cmbControParte As DevExpress.XtraEditors.LookUpEdit
	Friend WithEvents cmbCliente As DevExpress.XtraEditors.LookUpEdit
	Friend WithEvents lblAttendere As System.Windows.Forms.Label
	Friend WithEvents chkLink As System.Windows.Forms.CheckBox
	Friend WithEvents colName As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colCategories As System.Windows.Forms.DataGridViewComboBoxColumn
	Friend WithEvents colTeamPortal As System.Windows.Forms.DataGridViewCheckBoxColumn
	Friend WithEvents colFolder As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colFileSize As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colType As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colLastModified As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colPath As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents colIdDoc As System.Windows.Forms.DataGridViewTextBoxColumn
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
#End Region
End Class
