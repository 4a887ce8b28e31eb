<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_CalibraRaster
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
        TB_DistanzaMisurata = New TextBox()
        Label1 = New Label()
        TB_DistanzaReale = New TextBox()
        Label2 = New Label()
        Label3 = New Label()
        Label4 = New Label()
        B_Cancel = New Button()
        B_Ok = New Button()
        SuspendLayout()
        ' 
        ' TB_DistanzaMisurata
        ' 
        TB_DistanzaMisurata.Location = New Point(153, 12)
        TB_DistanzaMisurata.Name = "TB_DistanzaMisurata"
        TB_DistanzaMisurata.Size = New Size(75, 23)
        TB_DistanzaMisurata.TabIndex = 0
        TB_DistanzaMisurata.Text = "0"
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(12, 15)
        Label1.Name = "Label1"
        Label1.Size = New Size(100, 15)
        Label1.TabIndex = 1
        Label1.Tag = "45180"
        Label1.Text = "Distanza misurata"
        ' 
        ' TB_DistanzaReale
        ' 
        TB_DistanzaReale.Location = New Point(153, 41)
        TB_DistanzaReale.Name = "TB_DistanzaReale"
        TB_DistanzaReale.Size = New Size(75, 23)
        TB_DistanzaReale.TabIndex = 2
        TB_DistanzaReale.Text = "0"
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(12, 44)
        Label2.Name = "Label2"
        Label2.Size = New Size(79, 15)
        Label2.TabIndex = 3
        Label2.Tag = "10086"
        Label2.Text = "Distanza reale"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(234, 15)
        Label3.Name = "Label3"
        Label3.Size = New Size(18, 15)
        Label3.TabIndex = 4
        Label3.Text = "m."
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(234, 44)
        Label4.Name = "Label4"
        Label4.Size = New Size(18, 15)
        Label4.TabIndex = 5
        Label4.Text = "m."
        ' 
        ' B_Cancel
        ' 
        B_Cancel.FlatStyle = FlatStyle.System
        B_Cancel.Location = New Point(177, 70)
        B_Cancel.Name = "B_Cancel"
        B_Cancel.Size = New Size(75, 23)
        B_Cancel.TabIndex = 14
        B_Cancel.Tag = "53376"
        B_Cancel.Text = "Annulla"
        B_Cancel.UseVisualStyleBackColor = True
        ' 
        ' B_Ok
        ' 
        B_Ok.Location = New Point(96, 70)
        B_Ok.Name = "B_Ok"
        B_Ok.Size = New Size(75, 23)
        B_Ok.TabIndex = 13
        B_Ok.Tag = "46685"
        B_Ok.Text = "Ok"
        B_Ok.UseVisualStyleBackColor = True
        ' 
        ' Form_CalibraRaster
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(266, 103)
        Controls.Add(B_Cancel)
        Controls.Add(B_Ok)
        Controls.Add(Label4)
        Controls.Add(Label3)
        Controls.Add(Label2)
        Controls.Add(TB_DistanzaReale)
        Controls.Add(Label1)
        Controls.Add(TB_DistanzaMisurata)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        Name = "Form_CalibraRaster"
        ShowIcon = False
        StartPosition = FormStartPosition.CenterParent
        Tag = "53584"
        Text = "Calibra raster"
        ResumeLayout(False)
        PerformLayout()
    End Sub
	Friend WithEvents TB_DistanzaMisurata As System.Windows.Forms.TextBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents TB_DistanzaReale As System.Windows.Forms.TextBox
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents Label3 As System.Windows.Forms.Label
	Friend WithEvents Label4 As System.Windows.Forms.Label
	Friend WithEvents B_Cancel As System.Windows.Forms.Button
	Friend WithEvents B_Ok As System.Windows.Forms.Button
End Class
