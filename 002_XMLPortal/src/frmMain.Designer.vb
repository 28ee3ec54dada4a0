<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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
        Me.cmdA2db = New System.Windows.Forms.Button
        Me.gpAnagrafiche = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.cmdExpPrat = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbCaricamentoPrat = New System.Windows.Forms.ComboBox
        Me.cmdSettings = New System.Windows.Forms.Button
        Me.gpAnagrafica = New System.Windows.Forms.GroupBox
        Me.cmdA4Aziende = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbTipoCaricamento = New System.Windows.Forms.ComboBox
        Me.gpDocumenti = New System.Windows.Forms.GroupBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.cmbTipoCaricaDoc = New System.Windows.Forms.ComboBox
        Me.cmdExpDoc = New System.Windows.Forms.Button
        Me.gpAnagrafiche.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gpAnagrafica.SuspendLayout()
        Me.gpDocumenti.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdA2db
        '
        Me.cmdA2db.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdA2db.Location = New System.Drawing.Point(8, 44)
        Me.cmdA2db.Name = "cmdA2db"
        Me.cmdA2db.Size = New System.Drawing.Size(192, 30)
        Me.cmdA2db.TabIndex = 1
        Me.cmdA2db.Text = "Esporta Aziende"
        Me.cmdA2db.UseVisualStyleBackColor = True
        '
        'gpAnagrafiche
        '
        Me.gpAnagrafiche.Controls.Add(Me.GroupBox1)
        Me.gpAnagrafiche.Controls.Add(Me.cmdSettings)
        Me.gpAnagrafiche.Controls.Add(Me.gpAnagrafica)
        Me.gpAnagrafiche.Controls.Add(Me.cmdA2db)
        Me.gpAnagrafiche.Controls.Add(Me.gpDocumenti)
        Me.gpAnagrafiche.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gpAnagrafiche.Location = New System.Drawing.Point(4, 12)
        Me.gpAnagrafiche.Name = "gpAnagrafiche"
        Me.gpAnagrafiche.Size = New System.Drawing.Size(697, 249)
        Me.gpAnagrafiche.TabIndex = 0
        Me.gpAnagrafiche.TabStop = False
        Me.gpAnagrafiche.Text = "Esportazione verso TeamPortal"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cmdExpPrat)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cmbCaricamentoPrat)
        Me.GroupBox1.Location = New System.Drawing.Point(235, 80)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(221, 156)
        Me.GroupBox1.TabIndex = 12
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Pratiche"
        '
        'cmdExpPrat
        '
        Me.cmdExpPrat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExpPrat.Location = New System.Drawing.Point(18, 92)
        Me.cmdExpPrat.Name = "cmdExpPrat"
        Me.cmdExpPrat.Size = New System.Drawing.Size(192, 30)
        Me.cmdExpPrat.TabIndex = 10
        Me.cmdExpPrat.Text = "Esporta Pratiche"
        Me.cmdExpPrat.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Tipo operazione"
        '
        'cmbCaricamentoPrat
        '
        Me.cmbCaricamentoPrat.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbCaricamentoPrat.FormattingEnabled = True
        Me.cmbCaricamentoPrat.Location = New System.Drawing.Point(18, 56)
        Me.cmbCaricamentoPrat.Name = "cmbCaricamentoPrat"
        Me.cmbCaricamentoPrat.Size = New System.Drawing.Size(153, 21)
        Me.cmbCaricamentoPrat.TabIndex = 0
        '
        'cmdSettings
        '
        Me.cmdSettings.Location = New System.Drawing.Point(613, 48)
        Me.cmdSettings.Name = "cmdSettings"
        Me.cmdSettings.Size = New System.Drawing.Size(75, 23)
        Me.cmdSettings.TabIndex = 11
        Me.cmdSettings.Text = "Settings"
        Me.cmdSettings.UseVisualStyleBackColor = True
        '
        'gpAnagrafica
        '
        Me.gpAnagrafica.Controls.Add(Me.cmdA4Aziende)
        Me.gpAnagrafica.Controls.Add(Me.Label2)
        Me.gpAnagrafica.Controls.Add(Me.cmbTipoCaricamento)
        Me.gpAnagrafica.Location = New System.Drawing.Point(8, 80)
        Me.gpAnagrafica.Name = "gpAnagrafica"
        Me.gpAnagrafica.Size = New System.Drawing.Size(221, 156)
        Me.gpAnagrafica.TabIndex = 10
        Me.gpAnagrafica.TabStop = False
        Me.gpAnagrafica.Text = "Anagrafiche"
        '
        'cmdA4Aziende
        '
        Me.cmdA4Aziende.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdA4Aziende.Location = New System.Drawing.Point(18, 92)
        Me.cmdA4Aziende.Name = "cmdA4Aziende"
        Me.cmdA4Aziende.Size = New System.Drawing.Size(192, 30)
        Me.cmdA4Aziende.TabIndex = 10
        Me.cmdA4Aziende.Text = "Esporta Anagrafiche"
        Me.cmdA4Aziende.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 34)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Tipo operazione"
        '
        'cmbTipoCaricamento
        '
        Me.cmbTipoCaricamento.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoCaricamento.FormattingEnabled = True
        Me.cmbTipoCaricamento.Location = New System.Drawing.Point(18, 56)
        Me.cmbTipoCaricamento.Name = "cmbTipoCaricamento"
        Me.cmbTipoCaricamento.Size = New System.Drawing.Size(153, 21)
        Me.cmbTipoCaricamento.TabIndex = 0
        '
        'gpDocumenti
        '
        Me.gpDocumenti.Controls.Add(Me.Label3)
        Me.gpDocumenti.Controls.Add(Me.cmbTipoCaricaDoc)
        Me.gpDocumenti.Controls.Add(Me.cmdExpDoc)
        Me.gpDocumenti.Location = New System.Drawing.Point(462, 80)
        Me.gpDocumenti.Name = "gpDocumenti"
        Me.gpDocumenti.Size = New System.Drawing.Size(226, 156)
        Me.gpDocumenti.TabIndex = 3
        Me.gpDocumenti.TabStop = False
        Me.gpDocumenti.Text = "Documenti"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(20, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(83, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Tipo operazione"
        '
        'cmbTipoCaricaDoc
        '
        Me.cmbTipoCaricaDoc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTipoCaricaDoc.FormattingEnabled = True
        Me.cmbTipoCaricaDoc.Location = New System.Drawing.Point(23, 56)
        Me.cmbTipoCaricaDoc.Name = "cmbTipoCaricaDoc"
        Me.cmbTipoCaricaDoc.Size = New System.Drawing.Size(168, 21)
        Me.cmbTipoCaricaDoc.TabIndex = 5
        '
        'cmdExpDoc
        '
        Me.cmdExpDoc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdExpDoc.Location = New System.Drawing.Point(23, 91)
        Me.cmdExpDoc.Name = "cmdExpDoc"
        Me.cmdExpDoc.Size = New System.Drawing.Size(192, 30)
        Me.cmdExpDoc.TabIndex = 4
        Me.cmdExpDoc.Text = "Esporta Documenti"
        Me.cmdExpDoc.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(707, 267)
        Me.Controls.Add(Me.gpAnagrafiche)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " XML Portal"
        Me.gpAnagrafiche.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gpAnagrafica.ResumeLayout(False)
        Me.gpAnagrafica.PerformLayout()
        Me.gpDocumenti.ResumeLayout(False)
        Me.gpDocumenti.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdA2db As System.Windows.Forms.Button
    Friend WithEvents gpAnagrafiche As System.Windows.Forms.GroupBox
    Friend WithEvents gpDocumenti As System.Windows.Forms.GroupBox
    Friend WithEvents cmdExpDoc As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoCaricaDoc As System.Windows.Forms.ComboBox
    Friend WithEvents gpAnagrafica As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbTipoCaricamento As System.Windows.Forms.ComboBox
    Friend WithEvents cmdA4Aziende As System.Windows.Forms.Button
    Friend WithEvents cmdSettings As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdExpPrat As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbCaricamentoPrat As System.Windows.Forms.ComboBox

End Class
