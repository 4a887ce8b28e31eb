<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_SceltaSelezione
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Radio_Elementilineari = New System.Windows.Forms.RadioButton()
        Me.Radio_ElementiPiani = New System.Windows.Forms.RadioButton()
        Me.Radio_Nodi = New System.Windows.Forms.RadioButton()
        Me.Radio_Chiodi = New System.Windows.Forms.RadioButton()
        Me.Radio_Geosintetici = New System.Windows.Forms.RadioButton()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.Radio_ContorniSmorzanti = New System.Windows.Forms.RadioButton()
        Me.Radio_AccelAssegnate = New System.Windows.Forms.RadioButton()
        Me.Radio_NodiFissi = New System.Windows.Forms.RadioButton()
        Me.Radio_SpostAssegnati = New System.Windows.Forms.RadioButton()
        Me.Radio_Molle = New System.Windows.Forms.RadioButton()
        Me.Radio_CarichiNodali = New System.Windows.Forms.RadioButton()
        Me.Radio_CarichiDistribuiti = New System.Windows.Forms.RadioButton()
        Me.Radio_VincoliIdraulici = New System.Windows.Forms.RadioButton()
        Me.Radio_Falda = New System.Windows.Forms.RadioButton()
        Me.Radio_CarichiDinamici = New System.Windows.Forms.RadioButton()
        Me.Radio_CarichiIdraulici = New System.Windows.Forms.RadioButton()
        Me.Radio_Nodimonitorizzati = New System.Windows.Forms.RadioButton()
        Me.FlowLayoutPanel2 = New System.Windows.Forms.FlowLayoutPanel()
        Me.FlowLayoutPanel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Radio_Elementilineari
        '
        Me.Radio_Elementilineari.AutoSize = True
        Me.Radio_Elementilineari.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_Elementilineari.Location = New System.Drawing.Point(3, 147)
        Me.Radio_Elementilineari.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_Elementilineari.Name = "Radio_Elementilineari"
        Me.Radio_Elementilineari.Size = New System.Drawing.Size(200, 18)
        Me.Radio_Elementilineari.TabIndex = 0
        Me.Radio_Elementilineari.TabStop = True
        Me.Radio_Elementilineari.Tag = "55"
        Me.Radio_Elementilineari.Text = "Linear elements"
        Me.Radio_Elementilineari.UseVisualStyleBackColor = True
        '
        'Radio_ElementiPiani
        '
        Me.Radio_ElementiPiani.AutoSize = True
        Me.Radio_ElementiPiani.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_ElementiPiani.Location = New System.Drawing.Point(209, 3)
        Me.Radio_ElementiPiani.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_ElementiPiani.Name = "Radio_ElementiPiani"
        Me.Radio_ElementiPiani.Size = New System.Drawing.Size(200, 18)
        Me.Radio_ElementiPiani.TabIndex = 1
        Me.Radio_ElementiPiani.TabStop = True
        Me.Radio_ElementiPiani.Tag = "11"
        Me.Radio_ElementiPiani.Text = "Plane elements"
        Me.Radio_ElementiPiani.UseVisualStyleBackColor = True
        '
        'Radio_Nodi
        '
        Me.Radio_Nodi.AutoSize = True
        Me.Radio_Nodi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_Nodi.Location = New System.Drawing.Point(3, 3)
        Me.Radio_Nodi.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_Nodi.Name = "Radio_Nodi"
        Me.Radio_Nodi.Size = New System.Drawing.Size(200, 18)
        Me.Radio_Nodi.TabIndex = 2
        Me.Radio_Nodi.TabStop = True
        Me.Radio_Nodi.Tag = "20"
        Me.Radio_Nodi.Text = "Nodes"
        Me.Radio_Nodi.UseVisualStyleBackColor = True
        '
        'Radio_Chiodi
        '
        Me.Radio_Chiodi.AutoSize = True
        Me.Radio_Chiodi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_Chiodi.Location = New System.Drawing.Point(3, 171)
        Me.Radio_Chiodi.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_Chiodi.Name = "Radio_Chiodi"
        Me.Radio_Chiodi.Size = New System.Drawing.Size(200, 18)
        Me.Radio_Chiodi.TabIndex = 3
        Me.Radio_Chiodi.TabStop = True
        Me.Radio_Chiodi.Tag = "95"
        Me.Radio_Chiodi.Text = "Nails/Anchors"
        Me.Radio_Chiodi.UseVisualStyleBackColor = True
        '
        'Radio_Geosintetici
        '
        Me.Radio_Geosintetici.AutoSize = True
        Me.Radio_Geosintetici.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_Geosintetici.Location = New System.Drawing.Point(209, 123)
        Me.Radio_Geosintetici.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_Geosintetici.Name = "Radio_Geosintetici"
        Me.Radio_Geosintetici.Size = New System.Drawing.Size(200, 18)
        Me.Radio_Geosintetici.TabIndex = 4
        Me.Radio_Geosintetici.TabStop = True
        Me.Radio_Geosintetici.Tag = "5254"
        Me.Radio_Geosintetici.Text = "Geosynthetic"
        Me.Radio_Geosintetici.UseVisualStyleBackColor = True
        '
        'B_Cancel
        '
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancel.Location = New System.Drawing.Point(324, 243)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(100, 23)
        Me.B_Cancel.TabIndex = 24
        Me.B_Cancel.Tag = "7105"
        Me.B_Cancel.Text = "Cancel"
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'B_Ok
        '
        Me.B_Ok.Location = New System.Drawing.Point(218, 243)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 23
        Me.B_Ok.Tag = "7111"
        Me.B_Ok.Text = "Ok"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'Radio_ContorniSmorzanti
        '
        Me.Radio_ContorniSmorzanti.AutoSize = True
        Me.Radio_ContorniSmorzanti.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_ContorniSmorzanti.Location = New System.Drawing.Point(3, 75)
        Me.Radio_ContorniSmorzanti.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_ContorniSmorzanti.Name = "Radio_ContorniSmorzanti"
        Me.Radio_ContorniSmorzanti.Size = New System.Drawing.Size(200, 18)
        Me.Radio_ContorniSmorzanti.TabIndex = 29
        Me.Radio_ContorniSmorzanti.TabStop = True
        Me.Radio_ContorniSmorzanti.Tag = "4122"
        Me.Radio_ContorniSmorzanti.Text = "Free field boundaries"
        Me.Radio_ContorniSmorzanti.UseVisualStyleBackColor = True
        '
        'Radio_AccelAssegnate
        '
        Me.Radio_AccelAssegnate.AutoSize = True
        Me.Radio_AccelAssegnate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_AccelAssegnate.Location = New System.Drawing.Point(209, 51)
        Me.Radio_AccelAssegnate.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_AccelAssegnate.Name = "Radio_AccelAssegnate"
        Me.Radio_AccelAssegnate.Size = New System.Drawing.Size(200, 18)
        Me.Radio_AccelAssegnate.TabIndex = 28
        Me.Radio_AccelAssegnate.TabStop = True
        Me.Radio_AccelAssegnate.Tag = "4129"
        Me.Radio_AccelAssegnate.Text = "Assigned accelerations"
        Me.Radio_AccelAssegnate.UseVisualStyleBackColor = True
        '
        'Radio_NodiFissi
        '
        Me.Radio_NodiFissi.AutoSize = True
        Me.Radio_NodiFissi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_NodiFissi.Location = New System.Drawing.Point(3, 27)
        Me.Radio_NodiFissi.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_NodiFissi.Name = "Radio_NodiFissi"
        Me.Radio_NodiFissi.Size = New System.Drawing.Size(200, 18)
        Me.Radio_NodiFissi.TabIndex = 27
        Me.Radio_NodiFissi.TabStop = True
        Me.Radio_NodiFissi.Tag = "4117"
        Me.Radio_NodiFissi.Text = "Fixed nodes"
        Me.Radio_NodiFissi.UseVisualStyleBackColor = True
        '
        'Radio_SpostAssegnati
        '
        Me.Radio_SpostAssegnati.AutoSize = True
        Me.Radio_SpostAssegnati.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_SpostAssegnati.Location = New System.Drawing.Point(3, 51)
        Me.Radio_SpostAssegnati.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_SpostAssegnati.Name = "Radio_SpostAssegnati"
        Me.Radio_SpostAssegnati.Size = New System.Drawing.Size(200, 18)
        Me.Radio_SpostAssegnati.TabIndex = 26
        Me.Radio_SpostAssegnati.TabStop = True
        Me.Radio_SpostAssegnati.Tag = "4123"
        Me.Radio_SpostAssegnati.Text = "Assigned displacements"
        Me.Radio_SpostAssegnati.UseVisualStyleBackColor = True
        '
        'Radio_Molle
        '
        Me.Radio_Molle.AutoSize = True
        Me.Radio_Molle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_Molle.Location = New System.Drawing.Point(209, 27)
        Me.Radio_Molle.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_Molle.Name = "Radio_Molle"
        Me.Radio_Molle.Size = New System.Drawing.Size(200, 18)
        Me.Radio_Molle.TabIndex = 25
        Me.Radio_Molle.TabStop = True
        Me.Radio_Molle.Tag = "4133"
        Me.Radio_Molle.Text = "Springs"
        Me.Radio_Molle.UseVisualStyleBackColor = True
        '
        'Radio_CarichiNodali
        '
        Me.Radio_CarichiNodali.AutoSize = True
        Me.Radio_CarichiNodali.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_CarichiNodali.Location = New System.Drawing.Point(209, 75)
        Me.Radio_CarichiNodali.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_CarichiNodali.Name = "Radio_CarichiNodali"
        Me.Radio_CarichiNodali.Size = New System.Drawing.Size(200, 18)
        Me.Radio_CarichiNodali.TabIndex = 30
        Me.Radio_CarichiNodali.TabStop = True
        Me.Radio_CarichiNodali.Tag = "4147"
        Me.Radio_CarichiNodali.Text = "Work Levels"
        Me.Radio_CarichiNodali.UseVisualStyleBackColor = True
        '
        'Radio_CarichiDistribuiti
        '
        Me.Radio_CarichiDistribuiti.AutoSize = True
        Me.Radio_CarichiDistribuiti.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_CarichiDistribuiti.Location = New System.Drawing.Point(209, 99)
        Me.Radio_CarichiDistribuiti.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_CarichiDistribuiti.Name = "Radio_CarichiDistribuiti"
        Me.Radio_CarichiDistribuiti.Size = New System.Drawing.Size(200, 18)
        Me.Radio_CarichiDistribuiti.TabIndex = 31
        Me.Radio_CarichiDistribuiti.TabStop = True
        Me.Radio_CarichiDistribuiti.Tag = "4151"
        Me.Radio_CarichiDistribuiti.Text = "Distributed loads"
        Me.Radio_CarichiDistribuiti.UseVisualStyleBackColor = True
        '
        'Radio_VincoliIdraulici
        '
        Me.Radio_VincoliIdraulici.AutoSize = True
        Me.Radio_VincoliIdraulici.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_VincoliIdraulici.Location = New System.Drawing.Point(3, 99)
        Me.Radio_VincoliIdraulici.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_VincoliIdraulici.Name = "Radio_VincoliIdraulici"
        Me.Radio_VincoliIdraulici.Size = New System.Drawing.Size(200, 18)
        Me.Radio_VincoliIdraulici.TabIndex = 32
        Me.Radio_VincoliIdraulici.TabStop = True
        Me.Radio_VincoliIdraulici.Tag = "4152"
        Me.Radio_VincoliIdraulici.Text = "Hydraulic constraints"
        Me.Radio_VincoliIdraulici.UseVisualStyleBackColor = True
        '
        'Radio_Falda
        '
        Me.Radio_Falda.AutoSize = True
        Me.Radio_Falda.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_Falda.Location = New System.Drawing.Point(209, 147)
        Me.Radio_Falda.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_Falda.Name = "Radio_Falda"
        Me.Radio_Falda.Size = New System.Drawing.Size(200, 18)
        Me.Radio_Falda.TabIndex = 33
        Me.Radio_Falda.TabStop = True
        Me.Radio_Falda.Tag = "11591"
        Me.Radio_Falda.Text = "Water table"
        Me.Radio_Falda.UseVisualStyleBackColor = True
        '
        'Radio_CarichiDinamici
        '
        Me.Radio_CarichiDinamici.AutoSize = True
        Me.Radio_CarichiDinamici.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_CarichiDinamici.Location = New System.Drawing.Point(3, 195)
        Me.Radio_CarichiDinamici.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_CarichiDinamici.Name = "Radio_CarichiDinamici"
        Me.Radio_CarichiDinamici.Size = New System.Drawing.Size(200, 18)
        Me.Radio_CarichiDinamici.TabIndex = 35
        Me.Radio_CarichiDinamici.TabStop = True
        Me.Radio_CarichiDinamici.Tag = "11598"
        Me.Radio_CarichiDinamici.Text = "Dynamic loads"
        Me.Radio_CarichiDinamici.UseVisualStyleBackColor = True
        '
        'Radio_CarichiIdraulici
        '
        Me.Radio_CarichiIdraulici.AutoSize = True
        Me.Radio_CarichiIdraulici.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_CarichiIdraulici.Location = New System.Drawing.Point(209, 171)
        Me.Radio_CarichiIdraulici.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_CarichiIdraulici.Name = "Radio_CarichiIdraulici"
        Me.Radio_CarichiIdraulici.Size = New System.Drawing.Size(200, 18)
        Me.Radio_CarichiIdraulici.TabIndex = 34
        Me.Radio_CarichiIdraulici.TabStop = True
        Me.Radio_CarichiIdraulici.Tag = "11547"
        Me.Radio_CarichiIdraulici.Text = "Hydraulic loads"
        Me.Radio_CarichiIdraulici.UseVisualStyleBackColor = True
        '
        'Radio_Nodimonitorizzati
        '
        Me.Radio_Nodimonitorizzati.AutoSize = True
        Me.Radio_Nodimonitorizzati.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_Nodimonitorizzati.Location = New System.Drawing.Point(3, 123)
        Me.Radio_Nodimonitorizzati.MinimumSize = New System.Drawing.Size(200, 0)
        Me.Radio_Nodimonitorizzati.Name = "Radio_Nodimonitorizzati"
        Me.Radio_Nodimonitorizzati.Size = New System.Drawing.Size(200, 18)
        Me.Radio_Nodimonitorizzati.TabIndex = 36
        Me.Radio_Nodimonitorizzati.TabStop = True
        Me.Radio_Nodimonitorizzati.Tag = "2392"
        Me.Radio_Nodimonitorizzati.Text = "Monitoring nodes"
        Me.Radio_Nodimonitorizzati.UseVisualStyleBackColor = True
        '
        'FlowLayoutPanel2
        '
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_Nodi)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_ElementiPiani)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_NodiFissi)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_Molle)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_SpostAssegnati)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_AccelAssegnate)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_ContorniSmorzanti)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_CarichiNodali)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_VincoliIdraulici)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_CarichiDistribuiti)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_Nodimonitorizzati)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_Geosintetici)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_Elementilineari)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_Falda)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_Chiodi)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_CarichiIdraulici)
        Me.FlowLayoutPanel2.Controls.Add(Me.Radio_CarichiDinamici)
        Me.FlowLayoutPanel2.Location = New System.Drawing.Point(12, 12)
        Me.FlowLayoutPanel2.Name = "FlowLayoutPanel2"
        Me.FlowLayoutPanel2.Size = New System.Drawing.Size(412, 225)
        Me.FlowLayoutPanel2.TabIndex = 38
        '
        'Form_SceltaSelezione
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(437, 281)
        Me.Controls.Add(Me.FlowLayoutPanel2)
        Me.Controls.Add(Me.B_Cancel)
        Me.Controls.Add(Me.B_Ok)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_SceltaSelezione"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "7104"
        Me.Text = "Seleziona gli elementi"
        Me.FlowLayoutPanel2.ResumeLayout(False)
        Me.FlowLayoutPanel2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Radio_Elementilineari As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_ElementiPiani As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_Nodi As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_Chiodi As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_Geosintetici As System.Windows.Forms.RadioButton
    Friend WithEvents B_Cancel As System.Windows.Forms.Button
    Friend WithEvents B_Ok As System.Windows.Forms.Button
    Friend WithEvents Radio_ContorniSmorzanti As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_AccelAssegnate As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_NodiFissi As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_SpostAssegnati As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_Molle As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_CarichiNodali As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_CarichiDistribuiti As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_VincoliIdraulici As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_Falda As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_CarichiDinamici As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_CarichiIdraulici As System.Windows.Forms.RadioButton
    Friend WithEvents Radio_Nodimonitorizzati As System.Windows.Forms.RadioButton
    Friend WithEvents FlowLayoutPanel2 As System.Windows.Forms.FlowLayoutPanel
End Class
