<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStampe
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStampe))
        Me.cmdAnteprima = New System.Windows.Forms.Button
        Me.cmdEsci = New System.Windows.Forms.Button
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.cmdExport = New System.Windows.Forms.Button
        Me.cmdEdita = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdAnteprima
        '
        Me.cmdAnteprima.Image = CType(resources.GetObject("cmdAnteprima.Image"), System.Drawing.Image)
        Me.cmdAnteprima.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdAnteprima.Location = New System.Drawing.Point(12, 28)
        Me.cmdAnteprima.Name = "cmdAnteprima"
        Me.cmdAnteprima.Size = New System.Drawing.Size(83, 28)
        Me.cmdAnteprima.TabIndex = 0
        Me.cmdAnteprima.Text = "    &Anteprima"
        Me.cmdAnteprima.UseVisualStyleBackColor = True
        '
        'cmdEsci
        '
        Me.cmdEsci.Image = CType(resources.GetObject("cmdEsci.Image"), System.Drawing.Image)
        Me.cmdEsci.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdEsci.Location = New System.Drawing.Point(261, 28)
        Me.cmdEsci.Name = "cmdEsci"
        Me.cmdEsci.Size = New System.Drawing.Size(69, 28)
        Me.cmdEsci.TabIndex = 1
        Me.cmdEsci.Text = "E&sci"
        Me.cmdEsci.UseVisualStyleBackColor = True
        '
        'cmdExport
        '
        Me.cmdExport.Image = CType(resources.GetObject("cmdExport.Image"), System.Drawing.Image)
        Me.cmdExport.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.cmdExport.Location = New System.Drawing.Point(101, 28)
        Me.cmdExport.Name = "cmdExport"
        Me.cmdExport.Size = New System.Drawing.Size(69, 28)
        Me.cmdExport.TabIndex = 5
        Me.cmdExport.Text = "    &Esporta"
        Me.cmdExport.UseVisualStyleBackColor = True
        '
        'cmdEdita
        '
        Me.cmdEdita.Image = CType(resources.GetObject("cmdEdita.Image"), System.Drawing.Image)
        Me.cmdEdita.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdEdita.Location = New System.Drawing.Point(176, 28)
        Me.cmdEdita.Name = "cmdEdita"
        Me.cmdEdita.Size = New System.Drawing.Size(79, 28)
        Me.cmdEdita.TabIndex = 6
        Me.cmdEdita.Text = "    &Modifica"
        Me.cmdEdita.UseVisualStyleBackColor = True
        '
        'frmStampe
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(351, 72)
        Me.Controls.Add(Me.cmdEdita)
        Me.Controls.Add(Me.cmdExport)
        Me.Controls.Add(Me.cmdEsci)
        Me.Controls.Add(Me.cmdAnteprima)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmStampe"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Stampa Report"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdAnteprima As System.Windows.Forms.Button
    Friend WithEvents cmdEsci As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents cmdExport As System.Windows.Forms.Button
    Friend WithEvents cmdEdita As System.Windows.Forms.Button
End Class
