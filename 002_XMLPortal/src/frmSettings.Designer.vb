<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtHttp = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtPath = New System.Windows.Forms.TextBox
        Me.cmdImposta = New System.Windows.Forms.Button
        Me.chk5014 = New System.Windows.Forms.CheckBox
        Me.chk5009 = New System.Windows.Forms.CheckBox
        Me.chk5008 = New System.Windows.Forms.CheckBox
        Me.chk5011 = New System.Windows.Forms.CheckBox
        Me.chk5012 = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'txtHttp
        '
        Me.txtHttp.Location = New System.Drawing.Point(15, 39)
        Me.txtHttp.Name = "txtHttp"
        Me.txtHttp.Size = New System.Drawing.Size(269, 20)
        Me.txtHttp.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(224, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Http: (Es: http://xxx.xxx.xxx:80/www)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(12, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Path Export2tp.exe"
        '
        'txtPath
        '
        Me.txtPath.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPath.Location = New System.Drawing.Point(15, 78)
        Me.txtPath.Name = "txtPath"
        Me.txtPath.Size = New System.Drawing.Size(269, 21)
        Me.txtPath.TabIndex = 2
        '
        'cmdImposta
        '
        Me.cmdImposta.Location = New System.Drawing.Point(209, 154)
        Me.cmdImposta.Name = "cmdImposta"
        Me.cmdImposta.Size = New System.Drawing.Size(75, 23)
        Me.cmdImposta.TabIndex = 4
        Me.cmdImposta.Text = "Imposta"
        Me.cmdImposta.UseVisualStyleBackColor = True
        '
        'chk5014
        '
        Me.chk5014.AutoSize = True
        Me.chk5014.Location = New System.Drawing.Point(108, 128)
        Me.chk5014.Name = "chk5014"
        Me.chk5014.Size = New System.Drawing.Size(90, 17)
        Me.chk5014.TabIndex = 5
        Me.chk5014.Text = "Licenza 5014"
        Me.chk5014.UseVisualStyleBackColor = True
        '
        'chk5009
        '
        Me.chk5009.AutoSize = True
        Me.chk5009.Location = New System.Drawing.Point(108, 105)
        Me.chk5009.Name = "chk5009"
        Me.chk5009.Size = New System.Drawing.Size(90, 17)
        Me.chk5009.TabIndex = 6
        Me.chk5009.Text = "Licenza 5009"
        Me.chk5009.UseVisualStyleBackColor = True
        '
        'chk5008
        '
        Me.chk5008.AutoSize = True
        Me.chk5008.Location = New System.Drawing.Point(12, 105)
        Me.chk5008.Name = "chk5008"
        Me.chk5008.Size = New System.Drawing.Size(90, 17)
        Me.chk5008.TabIndex = 7
        Me.chk5008.Text = "Licenza 5008"
        Me.chk5008.UseVisualStyleBackColor = True
        '
        'chk5011
        '
        Me.chk5011.AutoSize = True
        Me.chk5011.Location = New System.Drawing.Point(204, 105)
        Me.chk5011.Name = "chk5011"
        Me.chk5011.Size = New System.Drawing.Size(90, 17)
        Me.chk5011.TabIndex = 8
        Me.chk5011.Text = "Licenza 5011"
        Me.chk5011.UseVisualStyleBackColor = True
        '
        'chk5012
        '
        Me.chk5012.AutoSize = True
        Me.chk5012.Location = New System.Drawing.Point(12, 128)
        Me.chk5012.Name = "chk5012"
        Me.chk5012.Size = New System.Drawing.Size(90, 17)
        Me.chk5012.TabIndex = 9
        Me.chk5012.Text = "Licenza 5012"
        Me.chk5012.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(296, 189)
        Me.Controls.Add(Me.chk5012)
        Me.Controls.Add(Me.chk5011)
        Me.Controls.Add(Me.chk5008)
        Me.Controls.Add(Me.chk5009)
        Me.Controls.Add(Me.chk5014)
        Me.Controls.Add(Me.cmdImposta)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtPath)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtHttp)
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmSettings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtHttp As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtPath As System.Windows.Forms.TextBox
    Friend WithEvents cmdImposta As System.Windows.Forms.Button
    Friend WithEvents chk5014 As System.Windows.Forms.CheckBox
    Friend WithEvents chk5009 As System.Windows.Forms.CheckBox
    Friend WithEvents chk5008 As System.Windows.Forms.CheckBox
    Friend WithEvents chk5011 As System.Windows.Forms.CheckBox
    Friend WithEvents chk5012 As System.Windows.Forms.CheckBox
End Class
