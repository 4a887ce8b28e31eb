<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_ImpostazioniMesh
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.CB_TipoMesh = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CB_TipoElementi = New System.Windows.Forms.ComboBox()
        Me.TB_FattoreGradazione = New System.Windows.Forms.TextBox()
        Me.TB_NAppElementi = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.B_Annulla = New System.Windows.Forms.Button()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CB_TipoMesh
        '
        Me.CB_TipoMesh.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_TipoMesh.FormattingEnabled = True
        Me.CB_TipoMesh.Location = New System.Drawing.Point(176, 12)
        Me.CB_TipoMesh.Name = "CB_TipoMesh"
        Me.CB_TipoMesh.Size = New System.Drawing.Size(121, 21)
        Me.CB_TipoMesh.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Tag = "1112"
        Me.Label1.Text = "Type mesh:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Tag = "1116"
        Me.Label2.Text = "Type elements:"
        '
        'CB_TipoElementi
        '
        Me.CB_TipoElementi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_TipoElementi.FormattingEnabled = True
        Me.CB_TipoElementi.Location = New System.Drawing.Point(176, 39)
        Me.CB_TipoElementi.Name = "CB_TipoElementi"
        Me.CB_TipoElementi.Size = New System.Drawing.Size(121, 21)
        Me.CB_TipoElementi.TabIndex = 2
        '
        'TB_FattoreGradazione
        '
        Me.TB_FattoreGradazione.Location = New System.Drawing.Point(245, 66)
        Me.TB_FattoreGradazione.Name = "TB_FattoreGradazione"
        Me.TB_FattoreGradazione.Size = New System.Drawing.Size(52, 22)
        Me.TB_FattoreGradazione.TabIndex = 4
        '
        'TB_NAppElementi
        '
        Me.TB_NAppElementi.Location = New System.Drawing.Point(245, 92)
        Me.TB_NAppElementi.Name = "TB_NAppElementi"
        Me.TB_NAppElementi.Size = New System.Drawing.Size(52, 22)
        Me.TB_NAppElementi.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Tag = "1117"
        Me.Label3.Text = "Graduation factor (0-2):"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 95)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(189, 13)
        Me.Label4.TabIndex = 7
        Me.Label4.Tag = "1118"
        Me.Label4.Text = "Approximate number of elements:"
        '
        'B_Annulla
        '
        Me.B_Annulla.Location = New System.Drawing.Point(222, 120)
        Me.B_Annulla.Name = "B_Annulla"
        Me.B_Annulla.Size = New System.Drawing.Size(75, 23)
        Me.B_Annulla.TabIndex = 8
        Me.B_Annulla.Tag = "0825"
        Me.B_Annulla.Text = "Cancel"
        Me.B_Annulla.UseVisualStyleBackColor = True
        '
        'B_Ok
        '
        Me.B_Ok.Location = New System.Drawing.Point(141, 120)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(75, 23)
        Me.B_Ok.TabIndex = 9
        Me.B_Ok.Tag = "0821"
        Me.B_Ok.Text = "OK"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'Form_ImpostazioniMesh
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(308, 151)
        Me.Controls.Add(Me.B_Ok)
        Me.Controls.Add(Me.B_Annulla)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TB_NAppElementi)
        Me.Controls.Add(Me.TB_FattoreGradazione)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CB_TipoElementi)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CB_TipoMesh)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_ImpostazioniMesh"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "5021"
        Me.Text = "Mesh settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CB_TipoMesh As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents CB_TipoElementi As ComboBox
    Friend WithEvents TB_FattoreGradazione As TextBox
    Friend WithEvents TB_NAppElementi As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents B_Annulla As Button
    Friend WithEvents B_Ok As Button
End Class
