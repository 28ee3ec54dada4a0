<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmContatti
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmContatti))
        Me.lblAttendere = New System.Windows.Forms.Label
        Me.pnHeader = New System.Windows.Forms.Panel
        Me.picHeader = New System.Windows.Forms.PictureBox
        Me.btnSincronizza = New System.Windows.Forms.Button
        Me.btnAnnulla = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkRipristina = New System.Windows.Forms.CheckBox
        Me.pgContatti = New System.Windows.Forms.ProgressBar
        Me.chkFiltra = New System.Windows.Forms.CheckBox
        Me.pnHeader.SuspendLayout()
        CType(Me.picHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblAttendere
        '
        Me.lblAttendere.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblAttendere.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAttendere.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAttendere.Location = New System.Drawing.Point(-3, 174)
        Me.lblAttendere.Name = "lblAttendere"
        Me.lblAttendere.Size = New System.Drawing.Size(553, 19)
        Me.lblAttendere.TabIndex = 0
        Me.lblAttendere.Text = "Attendere, sincronizzazione dei contatti in corso . . ."
        Me.lblAttendere.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblAttendere.Visible = False
        '
        'pnHeader
        '
        Me.pnHeader.BackColor = System.Drawing.Color.White
        Me.pnHeader.Controls.Add(Me.picHeader)
        Me.pnHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnHeader.Margin = New System.Windows.Forms.Padding(0)
        Me.pnHeader.Name = "pnHeader"
        Me.pnHeader.Size = New System.Drawing.Size(553, 50)
        Me.pnHeader.TabIndex = 6
        '
        'picHeader
        '
        Me.picHeader.Dock = System.Windows.Forms.DockStyle.Left
        Me.picHeader.Image = Global.OutlookAddin2.My.Resources.Resources.Header
        Me.picHeader.Location = New System.Drawing.Point(0, 0)
        Me.picHeader.Name = "picHeader"
        Me.picHeader.Size = New System.Drawing.Size(550, 50)
        Me.picHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picHeader.TabIndex = 0
        Me.picHeader.TabStop = False
        '
        'btnSincronizza
        '
        Me.btnSincronizza.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnSincronizza.Location = New System.Drawing.Point(466, 224)
        Me.btnSincronizza.Name = "btnSincronizza"
        Me.btnSincronizza.Size = New System.Drawing.Size(75, 30)
        Me.btnSincronizza.TabIndex = 10
        Me.btnSincronizza.Text = "Sincronizza"
        Me.btnSincronizza.UseVisualStyleBackColor = True
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAnnulla.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnAnnulla.Location = New System.Drawing.Point(10, 224)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(75, 30)
        Me.btnAnnulla.TabIndex = 11
        Me.btnAnnulla.Text = "Annulla"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.Label2.Location = New System.Drawing.Point(7, 57)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(534, 33)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Premere il pulsante Sincronizza per avviare la sincronizzazione tra le Anagrafich" & _
            "e di LegalSystem e i Contatti di Microsoft Outlook."
        '
        'chkRipristina
        '
        Me.chkRipristina.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkRipristina.Location = New System.Drawing.Point(10, 127)
        Me.chkRipristina.Name = "chkRipristina"
        Me.chkRipristina.Size = New System.Drawing.Size(531, 37)
        Me.chkRipristina.TabIndex = 13
        Me.chkRipristina.Text = "Ripristina i contatti cancellati su Outlook e precedentemente sincronizzati."
        Me.chkRipristina.UseVisualStyleBackColor = True
        '
        'pgContatti
        '
        Me.pgContatti.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.pgContatti.Location = New System.Drawing.Point(10, 196)
        Me.pgContatti.Name = "pgContatti"
        Me.pgContatti.Size = New System.Drawing.Size(531, 17)
        Me.pgContatti.TabIndex = 14
        '
        'chkFiltra
        '
        Me.chkFiltra.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkFiltra.Checked = True
        Me.chkFiltra.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkFiltra.Location = New System.Drawing.Point(10, 93)
        Me.chkFiltra.Name = "chkFiltra"
        Me.chkFiltra.Size = New System.Drawing.Size(531, 37)
        Me.chkFiltra.TabIndex = 15
        Me.chkFiltra.Text = "Sincronizza solo i contatti che hanno la categoria LegalSystem"
        Me.chkFiltra.UseVisualStyleBackColor = True
        '
        'frmContatti
        '
        Me.AcceptButton = Me.btnSincronizza
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnAnnulla
        Me.ClientSize = New System.Drawing.Size(553, 264)
        Me.ControlBox = False
        Me.Controls.Add(Me.chkFiltra)
        Me.Controls.Add(Me.pgContatti)
        Me.Controls.Add(Me.chkRipristina)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.btnSincronizza)
        Me.Controls.Add(Me.pnHeader)
        Me.Controls.Add(Me.lblAttendere)
        Me.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmContatti"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Sincronizza Contatti"
        Me.pnHeader.ResumeLayout(False)
        Me.pnHeader.PerformLayout()
        CType(Me.picHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblAttendere As System.Windows.Forms.Label
    Friend WithEvents pnHeader As System.Windows.Forms.Panel
    Friend WithEvents picHeader As System.Windows.Forms.PictureBox
    Friend WithEvents btnSincronizza As System.Windows.Forms.Button
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkRipristina As System.Windows.Forms.CheckBox
    Friend WithEvents pgContatti As System.Windows.Forms.ProgressBar
    Friend WithEvents chkFiltra As System.Windows.Forms.CheckBox
End Class
