<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_Circonferenza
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
        Me.TB_x = New System.Windows.Forms.TextBox()
        Me.TB_y = New System.Windows.Forms.TextBox()
        Me.TB_Raggio = New System.Windows.Forms.TextBox()
        Me.TB_Divisioni = New System.Windows.Forms.TextBox()
        Me.CB_Material = New System.Windows.Forms.ComboBox()
        Me.Check_Foro = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TB_x
        '
        Me.TB_x.Location = New System.Drawing.Point(78, 17)
        Me.TB_x.Name = "TB_x"
        Me.TB_x.Size = New System.Drawing.Size(75, 22)
        Me.TB_x.TabIndex = 0
        '
        'TB_y
        '
        Me.TB_y.Location = New System.Drawing.Point(78, 45)
        Me.TB_y.Name = "TB_y"
        Me.TB_y.Size = New System.Drawing.Size(75, 22)
        Me.TB_y.TabIndex = 1
        '
        'TB_Raggio
        '
        Me.TB_Raggio.Location = New System.Drawing.Point(78, 73)
        Me.TB_Raggio.Name = "TB_Raggio"
        Me.TB_Raggio.Size = New System.Drawing.Size(75, 22)
        Me.TB_Raggio.TabIndex = 2
        '
        'TB_Divisioni
        '
        Me.TB_Divisioni.Location = New System.Drawing.Point(78, 101)
        Me.TB_Divisioni.Name = "TB_Divisioni"
        Me.TB_Divisioni.Size = New System.Drawing.Size(75, 22)
        Me.TB_Divisioni.TabIndex = 3
        '
        'CB_Material
        '
        Me.CB_Material.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Material.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Material.FormattingEnabled = True
        Me.CB_Material.Location = New System.Drawing.Point(78, 152)
        Me.CB_Material.Name = "CB_Material"
        Me.CB_Material.Size = New System.Drawing.Size(100, 21)
        Me.CB_Material.TabIndex = 4
        '
        'Check_Foro
        '
        Me.Check_Foro.AutoSize = True
        Me.Check_Foro.Location = New System.Drawing.Point(19, 129)
        Me.Check_Foro.Name = "Check_Foro"
        Me.Check_Foro.Size = New System.Drawing.Size(50, 17)
        Me.Check_Foro.TabIndex = 5
        Me.Check_Foro.Text = "Foro"
        Me.Check_Foro.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(17, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(12, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "x"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "y"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(17, 76)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Tag = "con"
        Me.Label3.Text = "Raggio"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(51, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Tag = "31"
        Me.Label4.Text = "Divisioni"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(17, 155)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Tag = "1122"
        Me.Label5.Text = "Materiale"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(159, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "m"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(159, 48)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(16, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "m"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(159, 76)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(16, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "m"
        '
        'B_Ok
        '
        Me.B_Ok.Location = New System.Drawing.Point(22, 184)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(75, 23)
        Me.B_Ok.TabIndex = 11
        Me.B_Ok.Tag = "110"
        Me.B_Ok.Text = "Ok"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'B_Cancel
        '
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancel.Location = New System.Drawing.Point(103, 184)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(75, 23)
        Me.B_Cancel.TabIndex = 12
        Me.B_Cancel.Tag = "111"
        Me.B_Cancel.Text = "Annulla"
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'Form_Circonferenza
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(190, 223)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.B_Cancel)
        Me.Controls.Add(Me.B_Ok)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Check_Foro)
        Me.Controls.Add(Me.CB_Material)
        Me.Controls.Add(Me.TB_Divisioni)
        Me.Controls.Add(Me.TB_Raggio)
        Me.Controls.Add(Me.TB_y)
        Me.Controls.Add(Me.TB_x)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_Circonferenza"
        Me.Padding = New System.Windows.Forms.Padding(5)
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "46"
        Me.Text = "Circonferenza"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TB_x As TextBox
    Friend WithEvents TB_y As TextBox
    Friend WithEvents TB_Raggio As TextBox
    Friend WithEvents TB_Divisioni As TextBox
    Friend WithEvents CB_Material As ComboBox
    Friend WithEvents Check_Foro As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents B_Ok As Button
    Friend WithEvents B_Cancel As Button
End Class
