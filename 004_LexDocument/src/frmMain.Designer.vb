<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim lblOggetto As System.Windows.Forms.Label
        Dim lblCliente As System.Windows.Forms.Label
        Dim lblControParte As System.Windows.Forms.Label
        Dim Label1 As System.Windows.Forms.Label
        Me.lblAttendere = New System.Windows.Forms.Label
        Me.btnInsert = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.pnHeader = New System.Windows.Forms.Panel
        Me.lblTitle = New System.Windows.Forms.Label
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.cmbControParte = New DevExpress.XtraEditors.LookUpEdit
        Me.cmbCliente = New DevExpress.XtraEditors.LookUpEdit
        Me.cmbPosizione = New DevExpress.XtraEditors.LookUpEdit
        Me.txtOggetto = New System.Windows.Forms.TextBox
        Me.cmbCartelle = New System.Windows.Forms.ComboBox
        Me.cmdRiallineaALL = New System.Windows.Forms.Button
        lblOggetto = New System.Windows.Forms.Label
        lblCliente = New System.Windows.Forms.Label
        lblControParte = New System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Me.pnHeader.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbControParte.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbCliente.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbPosizione.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblOggetto
        '
        lblOggetto.AutoSize = True
        lblOggetto.BackColor = System.Drawing.Color.Transparent
        lblOggetto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblOggetto.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        lblOggetto.Location = New System.Drawing.Point(16, 159)
        lblOggetto.Name = "lblOggetto"
        lblOggetto.Size = New System.Drawing.Size(54, 13)
        lblOggetto.TabIndex = 61
        lblOggetto.Text = "Oggetto :"
        '
        'lblCliente
        '
        lblCliente.AutoSize = True
        lblCliente.BackColor = System.Drawing.Color.Transparent
        lblCliente.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblCliente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        lblCliente.Location = New System.Drawing.Point(16, 102)
        lblCliente.Name = "lblCliente"
        lblCliente.Size = New System.Drawing.Size(47, 13)
        lblCliente.TabIndex = 59
        lblCliente.Text = "Cliente :"
        '
        'lblControParte
        '
        lblControParte.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        lblControParte.AutoSize = True
        lblControParte.BackColor = System.Drawing.Color.Transparent
        lblControParte.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        lblControParte.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        lblControParte.Location = New System.Drawing.Point(322, 102)
        lblControParte.Name = "lblControParte"
        lblControParte.Size = New System.Drawing.Size(73, 13)
        lblControParte.TabIndex = 60
        lblControParte.Text = "Controparte :"
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.BackColor = System.Drawing.Color.Transparent
        Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Label1.Location = New System.Drawing.Point(18, 240)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(284, 13)
        Label1.TabIndex = 67
        Label1.Text = "Cartella della pratica nella quale copiare tutti i documenti :"
        Label1.Visible = False
        '
        'lblAttendere
        '
        Me.lblAttendere.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.lblAttendere.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAttendere.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAttendere.Location = New System.Drawing.Point(18, 232)
        Me.lblAttendere.Name = "lblAttendere"
        Me.lblAttendere.Size = New System.Drawing.Size(393, 19)
        Me.lblAttendere.TabIndex = 49
        Me.lblAttendere.Text = "Attendere, caricamento delle pratiche di LegalSystem in corso . . ."
        Me.lblAttendere.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblAttendere.Visible = False
        '
        'btnInsert
        '
        Me.btnInsert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnInsert.Location = New System.Drawing.Point(475, 254)
        Me.btnInsert.Name = "btnInsert"
        Me.btnInsert.Size = New System.Drawing.Size(208, 27)
        Me.btnInsert.TabIndex = 48
        Me.btnInsert.Text = "Riordina Documenti pratica selezionata"
        Me.btnInsert.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(19, 254)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 27)
        Me.btnClose.TabIndex = 47
        Me.btnClose.Text = "Annulla"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'pnHeader
        '
        Me.pnHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnHeader.BackColor = System.Drawing.Color.White
        Me.pnHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnHeader.Controls.Add(Me.lblTitle)
        Me.pnHeader.Controls.Add(Me.picLogo)
        Me.pnHeader.Location = New System.Drawing.Point(20, 12)
        Me.pnHeader.Name = "pnHeader"
        Me.pnHeader.Size = New System.Drawing.Size(662, 50)
        Me.pnHeader.TabIndex = 65
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.White
        Me.lblTitle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(235, 15)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
        Me.lblTitle.Size = New System.Drawing.Size(396, 16)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Selezionare la pratica di Legal System per il riordino dei documenti"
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
        Me.cmbControParte.Location = New System.Drawing.Point(325, 120)
        Me.cmbControParte.Name = "cmbControParte"
        Me.cmbControParte.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbControParte.Size = New System.Drawing.Size(357, 20)
        Me.cmbControParte.TabIndex = 64
        '
        'cmbCliente
        '
        Me.cmbCliente.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbCliente.EditValue = ""
        Me.cmbCliente.Location = New System.Drawing.Point(19, 120)
        Me.cmbCliente.Name = "cmbCliente"
        Me.cmbCliente.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbCliente.Size = New System.Drawing.Size(300, 20)
        Me.cmbCliente.TabIndex = 63
        '
        'cmbPosizione
        '
        Me.cmbPosizione.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPosizione.Location = New System.Drawing.Point(20, 68)
        Me.cmbPosizione.Name = "cmbPosizione"
        Me.cmbPosizione.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cmbPosizione.Size = New System.Drawing.Size(662, 20)
        Me.cmbPosizione.TabIndex = 58
        '
        'txtOggetto
        '
        Me.txtOggetto.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtOggetto.Location = New System.Drawing.Point(20, 177)
        Me.txtOggetto.Multiline = True
        Me.txtOggetto.Name = "txtOggetto"
        Me.txtOggetto.ReadOnly = True
        Me.txtOggetto.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtOggetto.Size = New System.Drawing.Size(662, 50)
        Me.txtOggetto.TabIndex = 62
        '
        'cmbCartelle
        '
        Me.cmbCartelle.FormattingEnabled = True
        Me.cmbCartelle.Location = New System.Drawing.Point(19, 256)
        Me.cmbCartelle.Name = "cmbCartelle"
        Me.cmbCartelle.Size = New System.Drawing.Size(663, 21)
        Me.cmbCartelle.TabIndex = 66
        Me.cmbCartelle.Visible = False
        '
        'cmdRiallineaALL
        '
        Me.cmdRiallineaALL.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdRiallineaALL.Location = New System.Drawing.Point(225, 254)
        Me.cmdRiallineaALL.Name = "cmdRiallineaALL"
        Me.cmdRiallineaALL.Size = New System.Drawing.Size(232, 27)
        Me.cmdRiallineaALL.TabIndex = 68
        Me.cmdRiallineaALL.Text = "Riordina Documenti tutte le pratiche"
        Me.cmdRiallineaALL.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(695, 293)
        Me.Controls.Add(Me.cmdRiallineaALL)
        Me.Controls.Add(Me.pnHeader)
        Me.Controls.Add(Me.cmbControParte)
        Me.Controls.Add(Me.cmbCliente)
        Me.Controls.Add(Me.cmbPosizione)
        Me.Controls.Add(lblOggetto)
        Me.Controls.Add(Me.txtOggetto)
        Me.Controls.Add(lblCliente)
        Me.Controls.Add(lblControParte)
        Me.Controls.Add(Me.lblAttendere)
        Me.Controls.Add(Me.btnInsert)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Label1)
        Me.Controls.Add(Me.cmbCartelle)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Tool Riordino Documenti"
        Me.pnHeader.ResumeLayout(False)
        Me.pnHeader.PerformLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbControParte.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbCliente.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbPosizione.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAttendere As System.Windows.Forms.Label
    Friend WithEvents btnInsert As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents pnHeader As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents cmbControParte As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents cmbCliente As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents cmbPosizione As DevExpress.XtraEditors.LookUpEdit
    Friend WithEvents txtOggetto As System.Windows.Forms.TextBox
    Friend WithEvents cmbCartelle As System.Windows.Forms.ComboBox
    Friend WithEvents cmdRiallineaALL As System.Windows.Forms.Button

End Class
