<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_AnalisiConFalda
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New ComponentModel.Container()
        GroupBox1 = New GroupBox()
        RB_GWT = New RadioButton()
        RB_AnalisiFlussoStazionario = New RadioButton()
        TB_PesoUniVolume = New TextBox()
        Label1 = New Label()
        Label2 = New Label()
        Label3 = New Label()
        TB_PenalValoreBC = New TextBox()
        GroupBox2 = New GroupBox()
        GroupBox3 = New GroupBox()
        RB_NonLinearAirElements = New RadioButton()
        Label4 = New Label()
        RB_TrueAirElements = New RadioButton()
        TB_Iterazioni = New TextBox()
        RB_FreeSurfaceSeepage = New RadioButton()
        RB_SoloFalda = New RadioButton()
        B_Calcola = New Button()
        ProgressBarFrmAnalysis1 = New ProgressBarFrmAnalysis()
        Timer1 = New Timer(components)
        FlowLayoutPanel1 = New FlowLayoutPanel()
        B_Chiudi = New Button()
        GroupBox1.SuspendLayout()
        GroupBox2.SuspendLayout()
        GroupBox3.SuspendLayout()
        FlowLayoutPanel1.SuspendLayout()
        SuspendLayout()
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(RB_GWT)
        GroupBox1.Controls.Add(RB_AnalisiFlussoStazionario)
        GroupBox1.Location = New Point(12, 12)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(373, 54)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        GroupBox1.Tag = "1496"
        GroupBox1.Text = "Tipologia simulazione"
        ' 
        ' RB_GWT
        ' 
        RB_GWT.AutoSize = True
        RB_GWT.FlatStyle = FlatStyle.System
        RB_GWT.Location = New Point(189, 21)
        RB_GWT.Name = "RB_GWT"
        RB_GWT.Size = New Size(166, 18)
        RB_GWT.TabIndex = 1
        RB_GWT.TabStop = True
        RB_GWT.Tag = "460"
        RB_GWT.Text = "Ground water table"
        RB_GWT.UseVisualStyleBackColor = True
        ' 
        ' RB_AnalisiFlussoStazionario
        ' 
        RB_AnalisiFlussoStazionario.AutoSize = True
        RB_AnalisiFlussoStazionario.FlatStyle = FlatStyle.System
        RB_AnalisiFlussoStazionario.Location = New Point(6, 21)
        RB_AnalisiFlussoStazionario.Name = "RB_AnalisiFlussoStazionario"
        RB_AnalisiFlussoStazionario.Size = New Size(159, 18)
        RB_AnalisiFlussoStazionario.TabIndex = 0
        RB_AnalisiFlussoStazionario.TabStop = True
        RB_AnalisiFlussoStazionario.Tag = "454"
        RB_AnalisiFlussoStazionario.Text = "Analisi flusso stazionario"
        RB_AnalisiFlussoStazionario.UseVisualStyleBackColor = True
        ' 
        ' TB_PesoUniVolume
        ' 
        TB_PesoUniVolume.Location = New Point(278, 72)
        TB_PesoUniVolume.Name = "TB_PesoUniVolume"
        TB_PesoUniVolume.Size = New Size(52, 22)
        TB_PesoUniVolume.TabIndex = 1
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(12, 75)
        Label1.Name = "Label1"
        Label1.Size = New Size(189, 13)
        Label1.TabIndex = 2
        Label1.Tag = "455"
        Label1.Text = df.sf(28956)
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(336, 75)
        Label2.Name = "Label2"
        Label2.Size = New Size(38, 13)
        Label2.TabIndex = 3
        Label2.Text = df.sf(29141)
        ' 
        ' Label3
        ' 
        Label3.AutoSize = True
        Label3.Location = New Point(12, 103)
        Label3.Name = "Label3"
        Label3.Size = New Size(237, 13)
        Label3.TabIndex = 5
        Label3.Tag = "562"
        Label3.Text = "Coeff. di instabilit"
        ' 
        ' TB_PenalValoreBC
        ' 
        TB_PenalValoreBC.Location = New Point(278, 100)
        TB_PenalValoreBC.Name = "TB_PenalValoreBC"
        TB_PenalValoreBC.Size = New Size(52, 22)
        TB_PenalValoreBC.TabIndex = 4
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(GroupBox3)
        GroupBox2.Controls.Add(RB_FreeSurfaceSeepage)
        GroupBox2.Controls.Add(RB_SoloFalda)
        GroupBox2.Location = New Point(12, 128)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(373, 141)
        GroupBox2.TabIndex = 6
        GroupBox2.TabStop = False
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(RB_NonLinearAirElements)
        GroupBox3.Controls.Add(Label4)
        GroupBox3.Controls.Add(RB_TrueAirElements)
        GroupBox3.Controls.Add(TB_Iterazioni)
        GroupBox3.Location = New Point(167, 21)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(200, 107)
        GroupBox3.TabIndex = 8
        GroupBox3.TabStop = False
        GroupBox3.Tag = "576"
        GroupBox3.Text = "Metodo di trattazione dei punti al fronte di surface seepage"
        ' 
        ' RB_NonLinearAirElements
        ' 
        RB_NonLinearAirElements.AutoSize = True
        RB_NonLinearAirElements.FlatStyle = FlatStyle.System
        RB_NonLinearAirElements.Location = New Point(6, 21)
        RB_NonLinearAirElements.Name = "RB_NonLinearAirElements"
        RB_NonLinearAirElements.Size = New Size(147, 18)
        RB_NonLinearAirElements.TabIndex = 4
        RB_NonLinearAirElements.Text = "Non linear air elements"
        RB_NonLinearAirElements.UseVisualStyleBackColor = True
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(6, 72)
        Label4.Name = "Label4"
        Label4.Size = New Size(112, 13)
        Label4.TabIndex = 7
        Label4.Tag = "577"
        Label4.Text = "Number of iterations"
        ' 
        ' RB_TrueAirElements
        ' 
        RB_TrueAirElements.AutoSize = True
        RB_TrueAirElements.FlatStyle = FlatStyle.System
        RB_TrueAirElements.Location = New Point(6, 45)
        RB_TrueAirElements.Name = "RB_TrueAirElements"
        RB_TrueAirElements.Size = New Size(118, 18)
        RB_TrueAirElements.TabIndex = 5
        RB_TrueAirElements.Tag = "5571"
        RB_TrueAirElements.Text = "True air elements"
        RB_TrueAirElements.UseVisualStyleBackColor = True
        ' 
        ' TB_Iterazioni
        ' 
        TB_Iterazioni.Location = New Point(143, 69)
        TB_Iterazioni.Name = "TB_Iterazioni"
        TB_Iterazioni.Size = New Size(52, 22)
        TB_Iterazioni.TabIndex = 6
        ' 
        ' RB_FreeSurfaceSeepage
        ' 
        RB_FreeSurfaceSeepage.AutoSize = True
        RB_FreeSurfaceSeepage.FlatStyle = FlatStyle.System
        RB_FreeSurfaceSeepage.Location = New Point(6, 45)
        RB_FreeSurfaceSeepage.Name = "RB_FreeSurfaceSeepage"
        RB_FreeSurfaceSeepage.Size = New Size(139, 18)
        RB_FreeSurfaceSeepage.TabIndex = 3
        RB_FreeSurfaceSeepage.TabStop = True
        RB_FreeSurfaceSeepage.Tag = "4575"
        RB_FreeSurfaceSeepage.Text = "Free surface seepage"
        RB_FreeSurfaceSeepage.UseVisualStyleBackColor = True
        ' 
        ' RB_SoloFalda
        ' 
        RB_SoloFalda.AutoSize = True
        RB_SoloFalda.FlatStyle = FlatStyle.System
        RB_SoloFalda.Location = New Point(6, 21)
        RB_SoloFalda.Name = "RB_SoloFalda"
        RB_SoloFalda.Size = New Size(83, 18)
        RB_SoloFalda.TabIndex = 2
        RB_SoloFalda.TabStop = True
        RB_SoloFalda.Tag = "572"
        RB_SoloFalda.Text = "Solo falda"
        RB_SoloFalda.UseVisualStyleBackColor = True
        ' 
        ' B_Calcola
        ' 
        B_Calcola.FlatStyle = FlatStyle.System
        B_Calcola.Location = New Point(164, 3)
        B_Calcola.Name = "B_Calcola"
        B_Calcola.Size = New Size(100, 22)
        B_Calcola.TabIndex = 8
        B_Calcola.Tag = "306"
        B_Calcola.Text = "Calcola"
        B_Calcola.UseVisualStyleBackColor = True
        ' 
        ' ProgressBarFrmAnalysis1
        ' 
        ProgressBarFrmAnalysis1.Location = New Point(12, 275)
        ProgressBarFrmAnalysis1.Name = "ProgressBarFrmAnalysis1"
        ProgressBarFrmAnalysis1.Size = New Size(373, 46)
        ProgressBarFrmAnalysis1.TabIndex = 9
        ' 
        ' Timer1
        ' 
        ' 
        ' FlowLayoutPanel1
        ' 
        FlowLayoutPanel1.Controls.Add(B_Chiudi)
        FlowLayoutPanel1.Controls.Add(B_Calcola)
        FlowLayoutPanel1.Location = New Point(12, 327)
        FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        FlowLayoutPanel1.RightToLeft = RightToLeft.Yes
        FlowLayoutPanel1.Size = New Size(373, 28)
        FlowLayoutPanel1.TabIndex = 10
        ' 
        ' B_Chiudi
        ' 
        B_Chiudi.Anchor = AnchorStyles.Right
        B_Chiudi.FlatStyle = FlatStyle.System
        B_Chiudi.Location = New Point(270, 3)
        B_Chiudi.Name = "B_Chiudi"
        B_Chiudi.Size = New Size(100, 22)
        B_Chiudi.TabIndex = 1
        B_Chiudi.Tag = "3539"
        B_Chiudi.Text = "Chiudi"
        B_Chiudi.UseVisualStyleBackColor = True
        ' 
        ' Form_AnalisiConFalda
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(394, 359)
        Controls.Add(FlowLayoutPanel1)
        Controls.Add(ProgressBarFrmAnalysis1)
        Controls.Add(GroupBox2)
        Controls.Add(Label3)
        Controls.Add(TB_PenalValoreBC)
        Controls.Add(Label2)
        Controls.Add(Label1)
        Controls.Add(TB_PesoUniVolume)
        Controls.Add(GroupBox1)
        Font = New Font("Verdana", 8F)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        Name = "Form_AnalisiConFalda"
        ShowIcon = False
        StartPosition = FormStartPosition.CenterParent
        Tag = "453"
        Text = "Analisi di infiltrazione in presenza di falda"
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        GroupBox2.ResumeLayout(False)
        GroupBox2.PerformLayout()
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        FlowLayoutPanel1.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RB_GWT As RadioButton
    Friend WithEvents RB_AnalisiFlussoStazionario As RadioButton
    Friend WithEvents TB_PesoUniVolume As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TB_PenalValoreBC As TextBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RB_FreeSurfaceSeepage As RadioButton
    Friend WithEvents RB_SoloFalda As RadioButton
    Friend WithEvents Label4 As Label
    Friend WithEvents TB_Iterazioni As TextBox
    Friend WithEvents RB_TrueAirElements As RadioButton
    Friend WithEvents RB_NonLinearAirElements As RadioButton
    Friend WithEvents B_Calcola As Button
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents ProgressBarFrmAnalysis1 As ProgressBarFrmAnalysis
    Friend WithEvents Timer1 As Timer
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents B_Chiudi As Button
End Class
