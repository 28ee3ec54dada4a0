<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataMember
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataMember))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDataMember = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbVista = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbFiltro = New System.Windows.Forms.ComboBox
        Me.txtFiltro = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdAnnulla = New System.Windows.Forms.Button
        Me.cmbCampi = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdPulisci = New System.Windows.Forms.Button
        Me.DataGridView1 = New System.Windows.Forms.DataGridView
        Me.cmdNuovo = New System.Windows.Forms.Button
        Me.cmdModifica = New System.Windows.Forms.Button
        Me.cmdCancella = New System.Windows.Forms.Button
        Me.cmdPulisci_2 = New System.Windows.Forms.Button
        Me.cmdProsegui = New System.Windows.Forms.Button
        Me.cmdEsci = New System.Windows.Forms.Button
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(20, 201)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Nome Data Member:"
        '
        'txtDataMember
        '
        Me.txtDataMember.BackColor = System.Drawing.SystemColors.Window
        Me.txtDataMember.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataMember.Location = New System.Drawing.Point(23, 217)
        Me.txtDataMember.Name = "txtDataMember"
        Me.txtDataMember.ReadOnly = True
        Me.txtDataMember.Size = New System.Drawing.Size(262, 21)
        Me.txtDataMember.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(21, 265)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(174, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Selezionare la vista su SQL Server:"
        '
        'cmbVista
        '
        Me.cmbVista.Enabled = False
        Me.cmbVista.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbVista.FormattingEnabled = True
        Me.cmbVista.Location = New System.Drawing.Point(23, 281)
        Me.cmbVista.Name = "cmbVista"
        Me.cmbVista.Size = New System.Drawing.Size(262, 21)
        Me.cmbVista.Sorted = True
        Me.cmbVista.TabIndex = 2
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(19, 317)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(116, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Applica filtro in base a:"
        '
        'cmbFiltro
        '
        Me.cmbFiltro.Enabled = False
        Me.cmbFiltro.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbFiltro.FormattingEnabled = True
        Me.cmbFiltro.Location = New System.Drawing.Point(23, 333)
        Me.cmbFiltro.Name = "cmbFiltro"
        Me.cmbFiltro.Size = New System.Drawing.Size(260, 21)
        Me.cmbFiltro.TabIndex = 4
        '
        'txtFiltro
        '
        Me.txtFiltro.BackColor = System.Drawing.SystemColors.Window
        Me.txtFiltro.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFiltro.Location = New System.Drawing.Point(23, 378)
        Me.txtFiltro.Multiline = True
        Me.txtFiltro.Name = "txtFiltro"
        Me.txtFiltro.ReadOnly = True
        Me.txtFiltro.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtFiltro.Size = New System.Drawing.Size(520, 45)
        Me.txtFiltro.TabIndex = 7
        '
        'cmdOK
        '
        Me.cmdOK.Enabled = False
        Me.cmdOK.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Image = CType(resources.GetObject("cmdOK.Image"), System.Drawing.Image)
        Me.cmdOK.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdOK.Location = New System.Drawing.Point(102, 146)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 25)
        Me.cmdOK.TabIndex = 9
        Me.cmdOK.Text = "Salva"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdAnnulla
        '
        Me.cmdAnnulla.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAnnulla.Image = CType(resources.GetObject("cmdAnnulla.Image"), System.Drawing.Image)
        Me.cmdAnnulla.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdAnnulla.Location = New System.Drawing.Point(339, 146)
        Me.cmdAnnulla.Name = "cmdAnnulla"
        Me.cmdAnnulla.Size = New System.Drawing.Size(75, 25)
        Me.cmdAnnulla.TabIndex = 12
        Me.cmdAnnulla.Text = "   Annulla"
        Me.cmdAnnulla.UseVisualStyleBackColor = True
        '
        'cmbCampi
        '
        Me.cmbCampi.Enabled = False
        Me.cmbCampi.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCampi.FormattingEnabled = True
        Me.cmbCampi.Location = New System.Drawing.Point(306, 281)
        Me.cmbCampi.Name = "cmbCampi"
        Me.cmbCampi.Size = New System.Drawing.Size(239, 21)
        Me.cmbCampi.Sorted = True
        Me.cmbCampi.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(303, 265)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(87, 13)
        Me.Label5.TabIndex = 20
        Me.Label5.Text = "Campi della vista"
        '
        'cmdAdd
        '
        Me.cmdAdd.Enabled = False
        Me.cmdAdd.Image = CType(resources.GetObject("cmdAdd.Image"), System.Drawing.Image)
        Me.cmdAdd.Location = New System.Drawing.Point(303, 334)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(27, 20)
        Me.cmdAdd.TabIndex = 5
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'cmdPulisci
        '
        Me.cmdPulisci.Enabled = False
        Me.cmdPulisci.Image = CType(resources.GetObject("cmdPulisci.Image"), System.Drawing.Image)
        Me.cmdPulisci.Location = New System.Drawing.Point(336, 334)
        Me.cmdPulisci.Name = "cmdPulisci"
        Me.cmdPulisci.Size = New System.Drawing.Size(28, 20)
        Me.cmdPulisci.TabIndex = 6
        Me.cmdPulisci.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Location = New System.Drawing.Point(23, 12)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.ReadOnly = True
        Me.DataGridView1.Size = New System.Drawing.Size(520, 119)
        Me.DataGridView1.TabIndex = 25
        '
        'cmdNuovo
        '
        Me.cmdNuovo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdNuovo.Image = CType(resources.GetObject("cmdNuovo.Image"), System.Drawing.Image)
        Me.cmdNuovo.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdNuovo.Location = New System.Drawing.Point(23, 146)
        Me.cmdNuovo.Name = "cmdNuovo"
        Me.cmdNuovo.Size = New System.Drawing.Size(75, 25)
        Me.cmdNuovo.TabIndex = 8
        Me.cmdNuovo.Text = "  Nuovo"
        Me.cmdNuovo.UseVisualStyleBackColor = True
        '
        'cmdModifica
        '
        Me.cmdModifica.Enabled = False
        Me.cmdModifica.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdModifica.Image = CType(resources.GetObject("cmdModifica.Image"), System.Drawing.Image)
        Me.cmdModifica.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdModifica.Location = New System.Drawing.Point(181, 146)
        Me.cmdModifica.Name = "cmdModifica"
        Me.cmdModifica.Size = New System.Drawing.Size(75, 25)
        Me.cmdModifica.TabIndex = 10
        Me.cmdModifica.Text = "    Modifica"
        Me.cmdModifica.UseVisualStyleBackColor = True
        '
        'cmdCancella
        '
        Me.cmdCancella.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancella.Image = CType(resources.GetObject("cmdCancella.Image"), System.Drawing.Image)
        Me.cmdCancella.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdCancella.Location = New System.Drawing.Point(260, 146)
        Me.cmdCancella.Name = "cmdCancella"
        Me.cmdCancella.Size = New System.Drawing.Size(75, 25)
        Me.cmdCancella.TabIndex = 11
        Me.cmdCancella.Text = "   Cancella"
        Me.cmdCancella.UseVisualStyleBackColor = True
        '
        'cmdPulisci_2
        '
        Me.cmdPulisci_2.Image = CType(resources.GetObject("cmdPulisci_2.Image"), System.Drawing.Image)
        Me.cmdPulisci_2.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdPulisci_2.Location = New System.Drawing.Point(468, 146)
        Me.cmdPulisci_2.Name = "cmdPulisci_2"
        Me.cmdPulisci_2.Size = New System.Drawing.Size(75, 25)
        Me.cmdPulisci_2.TabIndex = 13
        Me.cmdPulisci_2.Text = "   Pulisci"
        Me.cmdPulisci_2.UseVisualStyleBackColor = True
        '
        'cmdProsegui
        '
        Me.cmdProsegui.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdProsegui.Image = CType(resources.GetObject("cmdProsegui.Image"), System.Drawing.Image)
        Me.cmdProsegui.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdProsegui.Location = New System.Drawing.Point(208, 451)
        Me.cmdProsegui.Name = "cmdProsegui"
        Me.cmdProsegui.Size = New System.Drawing.Size(75, 25)
        Me.cmdProsegui.TabIndex = 34
        Me.cmdProsegui.Text = "     Prosegui"
        Me.cmdProsegui.UseVisualStyleBackColor = True
        '
        'cmdEsci
        '
        Me.cmdEsci.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEsci.Image = CType(resources.GetObject("cmdEsci.Image"), System.Drawing.Image)
        Me.cmdEsci.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdEsci.Location = New System.Drawing.Point(289, 451)
        Me.cmdEsci.Name = "cmdEsci"
        Me.cmdEsci.Size = New System.Drawing.Size(75, 25)
        Me.cmdEsci.TabIndex = 35
        Me.cmdEsci.Text = "Esci"
        Me.cmdEsci.UseVisualStyleBackColor = True
        '
        'frmDataMember
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(570, 495)
        Me.Controls.Add(Me.cmdEsci)
        Me.Controls.Add(Me.cmdProsegui)
        Me.Controls.Add(Me.cmdPulisci_2)
        Me.Controls.Add(Me.cmdCancella)
        Me.Controls.Add(Me.cmdModifica)
        Me.Controls.Add(Me.cmdNuovo)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.cmdPulisci)
        Me.Controls.Add(Me.cmdAdd)
        Me.Controls.Add(Me.cmbCampi)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cmdAnnulla)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtFiltro)
        Me.Controls.Add(Me.cmbFiltro)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmbVista)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDataMember)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDataMember"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Inserisci/Modifica Data Member"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDataMember As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbVista As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbFiltro As System.Windows.Forms.ComboBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdAnnulla As System.Windows.Forms.Button
    Friend WithEvents cmbCampi As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Protected WithEvents txtFiltro As System.Windows.Forms.TextBox
    Friend WithEvents cmdPulisci As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents cmdNuovo As System.Windows.Forms.Button
    Friend WithEvents cmdModifica As System.Windows.Forms.Button
    Friend WithEvents cmdCancella As System.Windows.Forms.Button
    Friend WithEvents cmdPulisci_2 As System.Windows.Forms.Button
    Friend WithEvents cmdProsegui As System.Windows.Forms.Button
    Friend WithEvents cmdEsci As System.Windows.Forms.Button
End Class
