<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form_Vincoli
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso Not components Is Nothing Then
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Check_DirezioneX = New CheckBox()
        Check_DirezioneY = New CheckBox()
        B_Ok = New Button()
        CB_FaseA = New ComboBox()
        CB_FaseB = New ComboBox()
        GB_NodiFissi = New GroupBox()
        GB_PrescribedDisplacements = New GroupBox()
        Label18 = New Label()
        Label10 = New Label()
        CB_DisplX = New CheckBox()
        Label15 = New Label()
        CB_DisplY = New CheckBox()
        Label2 = New Label()
        Label1 = New Label()
        TB_PresDispY = New TextBox()
        TB_PresDispX = New TextBox()
        GB_Springs = New GroupBox()
        Label13 = New Label()
        Label12 = New Label()
        Label3 = New Label()
        Label4 = New Label()
        TB_SpringsY = New TextBox()
        TB_SpringsX = New TextBox()
        Label5 = New Label()
        CB_Tipologia = New ComboBox()
        Label16 = New Label()
        Label17 = New Label()
        GB_Accel = New GroupBox()
        CB_AccAssY = New ComboBox()
        CB_AccAssX = New ComboBox()
        Label6 = New Label()
        Label7 = New Label()
        GB_Contorni = New GroupBox()
        CB_ContSmorzNormale = New ComboBox()
        Label8 = New Label()
        Label9 = New Label()
        Label11 = New Label()
        CB_ContSmorzY = New ComboBox()
        CB_ContSmorzX = New ComboBox()
        B_Cancel = New Button()
        GB_Idraulica = New GroupBox()
        Label19 = New Label()
        CheckBox1 = New CheckBox()
        TB_ValoreCaricoTotale = New TextBox()
        Label14 = New Label()
        GB_NodiFissi.SuspendLayout()
        GB_PrescribedDisplacements.SuspendLayout()
        GB_Springs.SuspendLayout()
        GB_Accel.SuspendLayout()
        GB_Contorni.SuspendLayout()
        GB_Idraulica.SuspendLayout()
        SuspendLayout()
        ' 
        ' Check_DirezioneX
        ' 
        Check_DirezioneX.AutoSize = True
        Check_DirezioneX.Checked = True
        Check_DirezioneX.CheckState = CheckState.Checked
        Check_DirezioneX.FlatStyle = FlatStyle.System
        Check_DirezioneX.Location = New Point(6, 21)
        Check_DirezioneX.Name = "Check_DirezioneX"
        Check_DirezioneX.Size = New Size(89, 18)
        Check_DirezioneX.TabIndex = 0
        Check_DirezioneX.Tag = "3036"
        Check_DirezioneX.Text = "Direzione X"
        Check_DirezioneX.UseVisualStyleBackColor = True
        ' 
        ' Check_DirezioneY
        ' 
        Check_DirezioneY.AutoSize = True
        Check_DirezioneY.Checked = True
        Check_DirezioneY.CheckState = CheckState.Checked
        Check_DirezioneY.FlatStyle = FlatStyle.System
        Check_DirezioneY.Location = New Point(6, 44)
        Check_DirezioneY.Name = "Check_DirezioneY"
        Check_DirezioneY.Size = New Size(89, 18)
        Check_DirezioneY.TabIndex = 1
        Check_DirezioneY.Tag = "3037"
        Check_DirezioneY.Text = "Direzione Y"
        Check_DirezioneY.UseVisualStyleBackColor = True
        ' 
        ' B_Ok
        ' 
        B_Ok.Location = New Point(46, 207)
        B_Ok.Name = "B_Ok"
        B_Ok.Size = New Size(100, 23)
        B_Ok.TabIndex = 4
        B_Ok.Tag = "2005"
        B_Ok.Text = "Ok"
        B_Ok.UseVisualStyleBackColor = True
        ' 
        ' CB_FaseA
        ' 
        CB_FaseA.DropDownStyle = ComboBoxStyle.DropDownList
        CB_FaseA.FlatStyle = FlatStyle.System
        CB_FaseA.FormattingEnabled = True
        CB_FaseA.Location = New Point(102, 149)
        CB_FaseA.Name = "CB_FaseA"
        CB_FaseA.Size = New Size(150, 21)
        CB_FaseA.TabIndex = 5
        ' 
        ' CB_FaseB
        ' 
        CB_FaseB.DropDownStyle = ComboBoxStyle.DropDownList
        CB_FaseB.FlatStyle = FlatStyle.System
        CB_FaseB.FormattingEnabled = True
        CB_FaseB.Location = New Point(102, 176)
        CB_FaseB.Name = "CB_FaseB"
        CB_FaseB.Size = New Size(150, 21)
        CB_FaseB.TabIndex = 6
        ' 
        ' GB_NodiFissi
        ' 
        GB_NodiFissi.Controls.Add(Check_DirezioneX)
        GB_NodiFissi.Controls.Add(Check_DirezioneY)
        GB_NodiFissi.Location = New Point(12, 36)
        GB_NodiFissi.Name = "GB_NodiFissi"
        GB_NodiFissi.Size = New Size(240, 107)
        GB_NodiFissi.TabIndex = 7
        GB_NodiFissi.TabStop = False
        GB_NodiFissi.Tag = "3071"
        GB_NodiFissi.Text = "Nodi fissi"
        ' 
        ' GB_PrescribedDisplacements
        ' 
        GB_PrescribedDisplacements.Controls.Add(Label18)
        GB_PrescribedDisplacements.Controls.Add(Label10)
        GB_PrescribedDisplacements.Controls.Add(CB_DisplX)
        GB_PrescribedDisplacements.Controls.Add(Label15)
        GB_PrescribedDisplacements.Controls.Add(CB_DisplY)
        GB_PrescribedDisplacements.Controls.Add(Label2)
        GB_PrescribedDisplacements.Controls.Add(Label1)
        GB_PrescribedDisplacements.Controls.Add(TB_PresDispY)
        GB_PrescribedDisplacements.Controls.Add(TB_PresDispX)
        GB_PrescribedDisplacements.Location = New Point(315, 12)
        GB_PrescribedDisplacements.Name = "GB_PrescribedDisplacements"
        GB_PrescribedDisplacements.Size = New Size(240, 107)
        GB_PrescribedDisplacements.TabIndex = 8
        GB_PrescribedDisplacements.TabStop = False
        GB_PrescribedDisplacements.Tag = "3027"
        GB_PrescribedDisplacements.Text = "Spostamenti assegnati"
        ' 
        ' Label18
        ' 
        Label18.Font = New Font("Verdana", 8.25F, FontStyle.Italic, GraphicsUnit.Point, CByte(0))
        Label18.ForeColor = SystemColors.ControlDark
        Label18.Location = New Point(6, 73)
        Label18.Name = "Label18"
        Label18.Size = New Size(228, 31)
        Label18.TabIndex = 27
        Label18.Tag = "3107"
        Label18.Text = "Spostamento libero = 0"
        ' 
        ' Label10
        ' 
        Label10.AutoSize = True
        Label10.Location = New Point(108, 51)
        Label10.Name = "Label10"
        Label10.Size = New Size(16, 13)
        Label10.TabIndex = 28
        Label10.Tag = ""
        Label10.Text = "[m]"
        ' 
        ' CB_DisplX
        ' 
        CB_DisplX.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        CB_DisplX.AutoSize = True
        CB_DisplX.FlatStyle = FlatStyle.System
        CB_DisplX.Location = New Point(170, 24)
        CB_DisplX.Name = "CB_DisplX"
        CB_DisplX.Size = New Size(64, 18)
        CB_DisplX.TabIndex = 4
        CB_DisplX.Tag = "3075"
        CB_DisplX.Text = "Libero"
        CB_DisplX.UseVisualStyleBackColor = True
        ' 
        ' Label15
        ' 
        Label15.AutoSize = True
        Label15.Location = New Point(108, 24)
        Label15.Name = "Label15"
        Label15.Size = New Size(16, 13)
        Label15.TabIndex = 27
        Label15.Tag = ""
        Label15.Text = "[m]"
        ' 
        ' CB_DisplY
        ' 
        CB_DisplY.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        CB_DisplY.AutoSize = True
        CB_DisplY.FlatStyle = FlatStyle.System
        CB_DisplY.Location = New Point(170, 50)
        CB_DisplY.Name = "CB_DisplY"
        CB_DisplY.Size = New Size(64, 18)
        CB_DisplY.TabIndex = 5
        CB_DisplY.Tag = "3075"
        CB_DisplY.Text = "Libero"
        CB_DisplY.UseVisualStyleBackColor = True
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(9, 50)
        Label2.Name = "Label2"
        Label2.Size = New Size(12, 13)
        Label2.TabIndex = 3
        Label2.Tag = ""
        Label2.Text = "v:"
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(9, 24)
        Label1.Name = "Label1"
        Label1.Size = New Size(12, 13)
        Label1.TabIndex = 2
        Label1.Tag = ""
        Label1.Text = "u:"
        ' 
        ' TB_PresDispY
        ' 
        TB_PresDispY.Location = New Point(27, 47)
        TB_PresDispY.Name = "TB_PresDispY"
        TB_PresDispY.Size = New Size(75, 22)
        TB_PresDispY.TabIndex = 1
        TB_PresDispY.Text = "0"
        ' 
        ' TB_PresDispX
        ' 
        TB_PresDispX.Location = New Point(27, 21)
        TB_PresDispX.Name = "TB_PresDispX"
        TB_PresDispX.Size = New Size(75, 22)
        TB_PresDispX.TabIndex = 0
        TB_PresDispX.Text = "0"
        ' 
        ' GB_Springs
        ' 
        GB_Springs.Controls.Add(Label13)
        GB_Springs.Controls.Add(Label12)
        GB_Springs.Controls.Add(Label3)
        GB_Springs.Controls.Add(Label4)
        GB_Springs.Controls.Add(TB_SpringsY)
        GB_Springs.Controls.Add(TB_SpringsX)
        GB_Springs.Location = New Point(315, 125)
        GB_Springs.Name = "GB_Springs"
        GB_Springs.Size = New Size(240, 107)
        GB_Springs.TabIndex = 9
        GB_Springs.TabStop = False
        GB_Springs.Tag = "3044"
        GB_Springs.Text = "Molle"
        ' 
        ' Label13
        ' 
        Label13.AutoSize = True
        Label13.Location = New Point(189, 48)
        Label13.Name = "Label13"
        Label13.Size = New Size(34, 13)
        Label13.TabIndex = 24
        Label13.Tag = ""
        Label13.Text = "kN/m"
        ' 
        ' Label12
        ' 
        Label12.AutoSize = True
        Label12.Location = New Point(189, 22)
        Label12.Name = "Label12"
        Label12.Size = New Size(34, 13)
        Label12.TabIndex = 23
        Label12.Tag = ""
        Label12.Text = "kN/m"
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(6, 48)
        Label3.Name = "Label3"
        Label3.Size = New Size(64, 13)
        Label3.TabIndex = 3
        Label3.Tag = "3037"
        Label3.Text = "Direzione Y"
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(6, 22)
        Label4.Name = "Label4"
        Label4.Size = New Size(64, 13)
        Label4.TabIndex = 2
        Label4.Tag = "3036"
        Label4.Text = "Direzione X"
        ' 
        ' TB_SpringsY
        ' 
        TB_SpringsY.Location = New Point(108, 45)
        TB_SpringsY.Name = "TB_SpringsY"
        TB_SpringsY.Size = New Size(75, 22)
        TB_SpringsY.TabIndex = 1
        TB_SpringsY.Text = "0"
        ' 
        ' TB_SpringsX
        ' 
        TB_SpringsX.Location = New Point(108, 19)
        TB_SpringsX.Name = "TB_SpringsX"
        TB_SpringsX.Size = New Size(75, 22)
        TB_SpringsX.TabIndex = 0
        TB_SpringsX.Text = "0"
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(12, 12)
        Label5.Name = "Label5"
        Label5.Size = New Size(56, 13)
        Label5.TabIndex = 11
        Label5.Tag = "3001"
        Label5.Text = "Tipologia"
        ' 
        ' CB_Tipologia
        ' 
        CB_Tipologia.DropDownStyle = ComboBoxStyle.DropDownList
        CB_Tipologia.FlatStyle = FlatStyle.System
        CB_Tipologia.FormattingEnabled = True
        CB_Tipologia.Location = New Point(102, 9)
        CB_Tipologia.Name = "CB_Tipologia"
        CB_Tipologia.Size = New Size(150, 21)
        CB_Tipologia.TabIndex = 12
        ' 
        ' Label16
        ' 
        Label16.AutoSize = True
        Label16.Location = New Point(13, 152)
        Label16.Name = "Label16"
        Label16.Size = New Size(69, 13)
        Label16.TabIndex = 17
        Label16.Tag = "2040"
        Label16.Text = "Fase iniziale"
        ' 
        ' Label17
        ' 
        Label17.AutoSize = True
        Label17.Location = New Point(13, 179)
        Label17.Name = "Label17"
        Label17.Size = New Size(62, 13)
        Label17.TabIndex = 18
        Label17.Tag = "2041"
        Label17.Text = "Fase finale"
        ' 
        ' GB_Accel
        ' 
        GB_Accel.Controls.Add(CB_AccAssY)
        GB_Accel.Controls.Add(CB_AccAssX)
        GB_Accel.Controls.Add(Label6)
        GB_Accel.Controls.Add(Label7)
        GB_Accel.Location = New Point(315, 238)
        GB_Accel.Name = "GB_Accel"
        GB_Accel.Size = New Size(240, 107)
        GB_Accel.TabIndex = 10
        GB_Accel.TabStop = False
        GB_Accel.Tag = "3167"
        GB_Accel.Text = "Accelerazioni assegnate"
        ' 
        ' CB_AccAssY
        ' 
        CB_AccAssY.DropDownStyle = ComboBoxStyle.DropDownList
        CB_AccAssY.FlatStyle = FlatStyle.System
        CB_AccAssY.FormattingEnabled = True
        CB_AccAssY.Location = New Point(113, 48)
        CB_AccAssY.Name = "CB_AccAssY"
        CB_AccAssY.Size = New Size(121, 21)
        CB_AccAssY.TabIndex = 20
        ' 
        ' CB_AccAssX
        ' 
        CB_AccAssX.DropDownStyle = ComboBoxStyle.DropDownList
        CB_AccAssX.FlatStyle = FlatStyle.System
        CB_AccAssX.FormattingEnabled = True
        CB_AccAssX.Location = New Point(113, 21)
        CB_AccAssX.Name = "CB_AccAssX"
        CB_AccAssX.Size = New Size(121, 21)
        CB_AccAssX.TabIndex = 19
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Location = New Point(6, 51)
        Label6.Name = "Label6"
        Label6.Size = New Size(12, 13)
        Label6.TabIndex = 3
        Label6.Tag = ""
        Label6.Text = "v:"
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Location = New Point(6, 24)
        Label7.Name = "Label7"
        Label7.Size = New Size(12, 13)
        Label7.TabIndex = 2
        Label7.Tag = ""
        Label7.Text = "u:"
        ' 
        ' GB_Contorni
        ' 
        GB_Contorni.Controls.Add(CB_ContSmorzNormale)
        GB_Contorni.Controls.Add(Label8)
        GB_Contorni.Controls.Add(Label9)
        GB_Contorni.Controls.Add(Label11)
        GB_Contorni.Controls.Add(CB_ContSmorzY)
        GB_Contorni.Controls.Add(CB_ContSmorzX)
        GB_Contorni.Location = New Point(315, 351)
        GB_Contorni.Name = "GB_Contorni"
        GB_Contorni.Size = New Size(240, 107)
        GB_Contorni.TabIndex = 21
        GB_Contorni.TabStop = False
        GB_Contorni.Tag = "3170"
        GB_Contorni.Text = "Contorni smorzanti"
        ' 
        ' CB_ContSmorzNormale
        ' 
        CB_ContSmorzNormale.DropDownStyle = ComboBoxStyle.DropDownList
        CB_ContSmorzNormale.FlatStyle = FlatStyle.System
        CB_ContSmorzNormale.FormattingEnabled = True
        CB_ContSmorzNormale.Location = New Point(113, 75)
        CB_ContSmorzNormale.Name = "CB_ContSmorzNormale"
        CB_ContSmorzNormale.Size = New Size(121, 21)
        CB_ContSmorzNormale.TabIndex = 25
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Location = New Point(6, 78)
        Label8.Name = "Label8"
        Label8.Size = New Size(56, 13)
        Label8.TabIndex = 24
        Label8.Tag = "3149"
        Label8.Text = "Normainte"
        ' 
        ' Label9
        ' 
        Label9.AutoSize = True
        Label9.Location = New Point(6, 51)
        Label9.Name = "Label9"
        Label9.Size = New Size(12, 13)
        Label9.TabIndex = 23
        Label9.Tag = ""
        Label9.Text = "v:"
        ' 
        ' Label11
        ' 
        Label11.AutoSize = True
        Label11.Location = New Point(6, 24)
        Label11.Name = "Label11"
        Label11.Size = New Size(12, 13)
        Label11.TabIndex = 22
        Label11.Tag = ""
        Label11.Text = "u:"
        ' 
        ' CB_ContSmorzY
        ' 
        CB_ContSmorzY.DropDownStyle = ComboBoxStyle.DropDownList
        CB_ContSmorzY.FlatStyle = FlatStyle.System
        CB_ContSmorzY.FormattingEnabled = True
        CB_ContSmorzY.Location = New Point(113, 48)
        CB_ContSmorzY.Name = "CB_ContSmorzY"
        CB_ContSmorzY.Size = New Size(121, 21)
        CB_ContSmorzY.TabIndex = 20
        ' 
        ' CB_ContSmorzX
        ' 
        CB_ContSmorzX.DropDownStyle = ComboBoxStyle.DropDownList
        CB_ContSmorzX.FlatStyle = FlatStyle.System
        CB_ContSmorzX.FormattingEnabled = True
        CB_ContSmorzX.Location = New Point(113, 21)
        CB_ContSmorzX.Name = "CB_ContSmorzX"
        CB_ContSmorzX.Size = New Size(121, 21)
        CB_ContSmorzX.TabIndex = 19
        ' 
        ' B_Cancel
        ' 
        B_Cancel.FlatStyle = FlatStyle.System
        B_Cancel.Location = New Point(152, 207)
        B_Cancel.Name = "B_Cancel"
        B_Cancel.Size = New Size(100, 23)
        B_Cancel.TabIndex = 22
        B_Cancel.Tag = "2nj"
        B_Cancel.Text = "Cancel"
        B_Cancel.UseVisualStyleBackColor = True
        ' 
        ' GB_Idraulica
        ' 
        GB_Idraulica.Controls.Add(Label19)
        GB_Idraulica.Controls.Add(CheckBox1)
        GB_Idraulica.Controls.Add(TB_ValoreCaricoTotale)
        GB_Idraulica.Controls.Add(Label14)
        GB_Idraulica.Location = New Point(315, 464)
        GB_Idraulica.Name = "GB_Idraulica"
        GB_Idraulica.Size = New Size(240, 107)
        GB_Idraulica.TabIndex = 26
        GB_Idraulica.TabStop = False
        GB_Idraulica.Tag = "3040"
        GB_Idraulica.Text = "Idraulica"
        ' 
        ' Label19
        ' 
        Label19.AutoSize = True
        Label19.Location = New Point(218, 24)
        Label19.Name = "Label19"
        Label19.Size = New Size(16, 13)
        Label19.TabIndex = 28
        Label19.Tag = ""
        Label19.Text = "[m]"
        ' 
        ' CheckBox1
        ' 
        CheckBox1.AutoSize = True
        CheckBox1.FlatStyle = FlatStyle.System
        CheckBox1.Location = New Point(6, 49)
        CheckBox1.Name = "CheckBox1"
        CheckBox1.Size = New Size(143, 18)
        CheckBox1.TabIndex = 6
        CheckBox1.Tag = "3105"
        CheckBox1.Text = "Altezza piezometrica fissa"
        CheckBox1.UseVisualStyleBackColor = True
        ' 
        ' TB_ValoreCaricoTotale
        ' 
        TB_ValoreCaricoTotale.Location = New Point(159, 21)
        TB_ValoreCaricoTotale.Name = "TB_ValoreCaricoTotale"
        TB_ValoreCaricoTotale.Size = New Size(53, 22)
        TB_ValoreCaricoTotale.TabIndex = 26
        TB_ValoreCaricoTotale.Text = "0"
        ' 
        ' Label14
        ' 
        Label14.AutoSize = True
        Label14.Location = New Point(6, 24)
        Label14.Name = "Label14"
        Label14.Size = New Size(105, 13)
        Label14.TabIndex = 22
        Label14.Tag = "3078"
        Label14.Text = "Carico idraulico totale"
        ' 
        ' Form_Vincoli
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(565, 580)
        Controls.Add(GB_Idraulica)
        Controls.Add(B_Cancel)
        Controls.Add(GB_Contorni)
        Controls.Add(GB_Accel)
        Controls.Add(Label16)
        Controls.Add(Label17)
        Controls.Add(CB_Tipologia)
        Controls.Add(Label5)
        Controls.Add(GB_Springs)
        Controls.Add(GB_PrescribedDisplacements)
        Controls.Add(GB_NodiFissi)
        Controls.Add(CB_FaseB)
        Controls.Add(CB_FaseA)
        Controls.Add(B_Ok)
        Font = New Font("Verdana", 8.25F)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        Name = "Form_Vincoli"
        ShowIcon = False
        StartPosition = FormStartPosition.CenterParent
        Tag = "2911"
        Text = "Vincoli"
        GB_NodiFissi.ResumeLayout(False)
        GB_NodiFissi.PerformLayout()
        GB_PrescribedDisplacements.ResumeLayout(False)
        GB_PrescribedDisplacements.PerformLayout()
        GB_Springs.ResumeLayout(False)
        GB_Springs.PerformLayout()
        GB_Accel.ResumeLayout(False)
        GB_Accel.PerformLayout()
        GB_Contorni.ResumeLayout(False)
        GB_Contorni.PerformLayout()
        GB_Idraulica.ResumeLayout(False)
        GB_Idraulica.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents Check_DirezioneX As CheckBox
    Friend WithEvents Check_DirezioneY As CheckBox
    Friend WithEvents B_Ok As Button
    Friend WithEvents CB_FaseA As ComboBox
    Friend WithEvents CB_FaseB As ComboBox
    Friend WithEvents GB_NodiFissi As GroupBox
    Friend WithEvents GB_PrescribedDisplacements As GroupBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TB_PresDispY As TextBox
    Friend WithEvents TB_PresDispX As TextBox
    Friend WithEvents GB_Springs As GroupBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TB_SpringsY As TextBox
    Friend WithEvents TB_SpringsX As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents CB_Tipologia As ComboBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents GB_Accel As GroupBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents CB_AccAssX As ComboBox
    Friend WithEvents CB_AccAssY As ComboBox
    Friend WithEvents GB_Contorni As GroupBox
    Friend WithEvents CB_ContSmorzY As ComboBox
    Friend WithEvents CB_ContSmorzX As ComboBox
    Friend WithEvents B_Cancel As Button
    Friend WithEvents CB_DisplY As CheckBox
    Friend WithEvents CB_DisplX As CheckBox
    Friend WithEvents CB_ContSmorzNormale As ComboBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents GB_Idraulica As GroupBox
    Friend WithEvents Label14 As Label
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents TB_ValoreCaricoTotale As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label19 As Label
End Class
