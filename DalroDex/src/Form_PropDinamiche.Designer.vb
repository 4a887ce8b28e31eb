<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_PropDinamiche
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
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        ComboBox1 = New System.Windows.Forms.ComboBox()
        Label1 = New System.Windows.Forms.Label()
        B_Cancel = New System.Windows.Forms.Button()
        B_Ok = New System.Windows.Forms.Button()
        CType(Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' Chart1
        ' 
        ChartArea1.Name = "ChartArea1"
        Chart1.ChartAreas.Add(ChartArea1)
        Legend1.Name = "Legend1"
        Chart1.Legends.Add(Legend1)
        Chart1.Location = New Point(12, 41)
        Chart1.Name = "Chart1"
        Series1.ChartArea = "ChartArea1"
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Chart1.Series.Add(Series1)
        Chart1.Size = New Size(417, 216)
        Chart1.TabIndex = 0
        Chart1.Text = "Chart1"
        ' 
        ' ComboBox1
        ' 
        ComboBox1.DropDownStyle = ComboBoxStyle.DropDownList
        ComboBox1.FlatStyle = FlatStyle.System
        ComboBox1.FormattingEnabled = True
        ComboBox1.Location = New Point(125, 12)
        ComboBox1.Name = "ComboBox1"
        ComboBox1.Size = New Size(304, 23)
        ComboBox1.TabIndex = 1
        ' 
        ' Label1
        ' 
        Label1.AutoSize = True
        Label1.Location = New Point(12, 15)
        Label1.Name = "Label1"
        Label1.Size = New Size(56, 15)
        Label1.TabIndex = 2
        Label1.Tag = "1"
        Label1.Text = "Selection"
        ' 
        ' B_Cancel
        ' 
        B_Cancel.FlatStyle = FlatStyle.System
        B_Cancel.Location = New Point(329, 263)
        B_Cancel.Name = "B_Cancel"
        B_Cancel.Size = New Size(100, 23)
        B_Cancel.TabIndex = 19
        B_Cancel.Tag = "11-Annulla"
        B_Cancel.Text = "Cancel"
        B_Cancel.UseVisualStyleBackColor = True
        ' 
        ' B_Ok
        ' 
        B_Ok.FlatStyle = FlatStyle.System
        B_Ok.Location = New Point(223, 263)
        B_Ok.Name = "B_Ok"
        B_Ok.Size = New Size(100, 23)
        B_Ok.TabIndex = 18
        B_Ok.Tag = "010-Conferma"
        B_Ok.Text = "Ok"
        B_Ok.UseVisualStyleBackColor = True
        ' 
        ' Form_PropDinamiche
        ' 
        AutoScaleDimensions = New SizeF(7F, 15F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(441, 297)
        Controls.Add(B_Cancel)
        Controls.Add(B_Ok)
        Controls.Add(Label1)
        Controls.Add(ComboBox1)
        Controls.Add(Chart1)
        FormBorderStyle = FormBorderStyle.FixedSingle
        MaximizeBox = False
        MinimizeBox = False
        Name = "Form_PropDinamiche"
        ShowIcon = False
        StartPosition = FormStartPosition.CenterParent
        Tag = "341"
        Text = "Dynamic properties"
        CType(Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Chart1 As DataVisualization.Charting.Chart
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents B_Cancel As Button
    Friend WithEvents B_Ok As Button

End Class
