<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Carichi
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
		Me.B_Ok = New System.Windows.Forms.Button()
		Me.CB_FaseB = New System.Windows.Forms.ComboBox()
		Me.CB_FaseA = New System.Windows.Forms.ComboBox()
		Me.CB_Tipologia = New System.Windows.Forms.ComboBox()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.TB_Distr2 = New System.Windows.Forms.TextBox()
		Me.labelB2 = New System.Windows.Forms.Label()
		Me.labelB = New System.Windows.Forms.Label()
		Me.TB_Distr1 = New System.Windows.Forms.TextBox()
		Me.labelA2 = New System.Windows.Forms.Label()
		Me.labelA = New System.Windows.Forms.Label()
		Me.Label16 = New System.Windows.Forms.Label()
		Me.Label17 = New System.Windows.Forms.Label()
		Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
		Me.B_Cancel = New System.Windows.Forms.Button()
		Me.TableLayoutPanel2.SuspendLayout()
		Me.SuspendLayout()
		'
		'B_Ok
		'
		Me.B_Ok.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.B_Ok.Location = New System.Drawing.Point(66, 177)
		Me.B_Ok.Name = "B_Ok"
		Me.B_Ok.Size = New System.Drawing.Size(100, 23)
		Me.B_Ok.TabIndex = 0
		Me.B_Ok.Tag = "4254"
		Me.B_Ok.Text = "OK"
		Me.B_Ok.UseVisualStyleBackColor = True
		'
		'CB_FaseB
		'
		Me.CB_FaseB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CB_FaseB.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.CB_FaseB.FormattingEnabled = True
		Me.CB_FaseB.Location = New System.Drawing.Point(122, 150)
		Me.CB_FaseB.Name = "CB_FaseB"
		Me.CB_FaseB.Size = New System.Drawing.Size(150, 21)
		Me.CB_FaseB.TabIndex = 8
		'
		'CB_FaseA
		'
		Me.CB_FaseA.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CB_FaseA.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.CB_FaseA.FormattingEnabled = True
		Me.CB_FaseA.Location = New System.Drawing.Point(122, 123)
		Me.CB_FaseA.Name = "CB_FaseA"
		Me.CB_FaseA.Size = New System.Drawing.Size(150, 21)
		Me.CB_FaseA.TabIndex = 7
		'
		'CB_Tipologia
		'
		Me.CB_Tipologia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.CB_Tipologia.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.CB_Tipologia.FormattingEnabled = True
		Me.CB_Tipologia.Location = New System.Drawing.Point(122, 12)
		Me.CB_Tipologia.Name = "CB_Tipologia"
		Me.CB_Tipologia.Size = New System.Drawing.Size(150, 21)
		Me.CB_Tipologia.TabIndex = 9
		'
		'Label5
		'
		Me.Label5.AutoSize = True
		Me.Label5.Location = New System.Drawing.Point(12, 15)
		Me.Label5.Name = "Label5"
		Me.Label5.Size = New System.Drawing.Size(56, 13)
		Me.Label5.TabIndex = 10
		Me.Label5.Tag = "12344"
		Me.Label5.Text = "Tipologia"
		'
		'TB_Distr2
		'
		Me.TB_Distr2.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TB_Distr2.Location = New System.Drawing.Point(29, 47)
		Me.TB_Distr2.Name = "TB_Distr2"
		Me.TB_Distr2.Size = New System.Drawing.Size(184, 22)
		Me.TB_Distr2.TabIndex = 10
		Me.TB_Distr2.Text = "0.0"
		'
		'labelB2
		'
		Me.labelB2.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.labelB2.AutoSize = True
		Me.labelB2.Location = New System.Drawing.Point(219, 52)
		Me.labelB2.Name = "labelB2"
		Me.labelB2.Size = New System.Drawing.Size(38, 13)
		Me.labelB2.TabIndex = 9
		Me.labelB2.Text = "kN / m"
		Me.labelB2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'labelB
		'
		Me.labelB.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.labelB.AutoSize = True
		Me.labelB.Location = New System.Drawing.Point(3, 52)
		Me.labelB.Name = "labelB"
		Me.labelB.Size = New System.Drawing.Size(20, 13)
		Me.labelB.TabIndex = 8
		Me.labelB.Tag = ""
		Me.labelB.Text = "Mz"
		Me.labelB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'TB_Distr1
		'
		Me.TB_Distr1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.TB_Distr1.Location = New System.Drawing.Point(29, 8)
		Me.TB_Distr1.Name = "TB_Distr1"
		Me.TB_Distr1.Size = New System.Drawing.Size(184, 22)
		Me.TB_Distr1.TabIndex = 7
		Me.TB_Distr1.Text = "0.0"
		'
		'labelA2
		'
		Me.labelA2.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.labelA2.AutoSize = True
		Me.labelA2.Location = New System.Drawing.Point(219, 13)
		Me.labelA2.Name = "labelA2"
		Me.labelA2.Size = New System.Drawing.Size(38, 13)
		Me.labelA2.TabIndex = 6
		Me.labelA2.Text = "kN / m"
		Me.labelA2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'labelA
		'
		Me.labelA.Anchor = System.Windows.Forms.AnchorStyles.Left
		Me.labelA.AutoSize = True
		Me.labelA.Location = New System.Drawing.Point(3, 13)
		Me.labelA.Name = "labelA"
		Me.labelA.Size = New System.Drawing.Size(20, 13)
		Me.labelA.TabIndex = 5
		Me.labelA.Tag = ""
		Me.labelA.Text = "Fz"
		Me.labelA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'Label16
		'
		Me.Label16.AutoSize = True
		Me.Label16.Location = New System.Drawing.Point(12, 126)
		Me.Label16.Name = "Label16"
		Me.Label16.Size = New System.Drawing.Size(69, 13)
		Me.Label16.TabIndex = 11
		Me.Label16.Tag = "4671"
		Me.Label16.Text = "Fase inizio"
		'
		'Label17
		'
		Me.Label17.AutoSize = True
		Me.Label17.Location = New System.Drawing.Point(12, 153)
		Me.Label17.Name = "Label17"
		Me.Label17.Size = New System.Drawing.Size(62, 13)
		Me.Label17.TabIndex = 14
		Me.Label17.Tag = "886"
		Me.Label17.Text = "Fase fine"
		'
		'TableLayoutPanel2
		'
		Me.TableLayoutPanel2.ColumnCount = 3
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
		Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
		Me.TableLayoutPanel2.Controls.Add(Me.labelB2, 2, 1)
		Me.TableLayoutPanel2.Controls.Add(Me.TB_Distr2, 1, 1)
		Me.TableLayoutPanel2.Controls.Add(Me.labelA, 0, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.TB_Distr1, 1, 0)
		Me.TableLayoutPanel2.Controls.Add(Me.labelB, 0, 1)
		Me.TableLayoutPanel2.Controls.Add(Me.labelA2, 2, 0)
		Me.TableLayoutPanel2.Location = New System.Drawing.Point(12, 39)
		Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
		Me.TableLayoutPanel2.RowCount = 2
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
		Me.TableLayoutPanel2.Size = New System.Drawing.Size(260, 78)
		Me.TableLayoutPanel2.TabIndex = 16
		'
		'B_Cancel
		'
		Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.B_Cancel.Location = New System.Drawing.Point(172, 177)
		Me.B_Cancel.Name = "B_Cancel"
		Me.B_Cancel.Size = New System.Drawing.Size(100, 23)
		Me.B_Cancel.TabIndex = 17
		Me.B_Cancel.Tag = "1145"
		Me.B_Cancel.Text = "Annulla"
		Me.B_Cancel.UseVisualStyleBackColor = True
		'
		'Form_Carichi
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(286, 213)
		Me.Controls.Add(Me.B_Cancel)
		Me.Controls.Add(Me.Label16)
		Me.Controls.Add(Me.TableLayoutPanel2)
		Me.Controls.Add(Me.CB_FaseA)
		Me.Controls.Add(Me.Label17)
		Me.Controls.Add(Me.CB_FaseB)
		Me.Controls.Add(Me.Label5)
		Me.Controls.Add(Me.CB_Tipologia)
		Me.Controls.Add(Me.B_Ok)
		Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "Form_Carichi"
		Me.ShowIcon = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Tag = "10725"
		Me.Text = "Carichi"
		Me.TableLayoutPanel2.ResumeLayout(False)
		Me.TableLayoutPanel2.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents B_Ok As System.Windows.Forms.Button
    Friend WithEvents CB_FaseB As System.Windows.Forms.ComboBox
    Friend WithEvents CB_FaseA As System.Windows.Forms.ComboBox
    Friend WithEvents CB_Tipologia As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TB_Distr2 As System.Windows.Forms.TextBox
    Friend WithEvents labelB2 As System.Windows.Forms.Label
    Friend WithEvents labelB As System.Windows.Forms.Label
    Friend WithEvents TB_Distr1 As System.Windows.Forms.TextBox
    Friend WithEvents labelA2 As System.Windows.Forms.Label
    Friend WithEvents labelA As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents B_Cancel As Button
End Class
