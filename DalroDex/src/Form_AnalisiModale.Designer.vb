<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_AnalisiModale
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
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_AnalisiModale))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RB_Assialsimmetrico = New System.Windows.Forms.RadioButton()
        Me.RB_DeformazionePiana = New System.Windows.Forms.RadioButton()
        Me.RB_TensionePiana = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RB_Consistente = New System.Windows.Forms.RadioButton()
        Me.RB_Concentrata = New System.Windows.Forms.RadioButton()
        Me.TB_TolleranzaIterazioni = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TB_MaxNumIterazioni = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TB_NumeroFormeModali = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.fg = New C1.Win.FlexGrid.C1FlexGrid()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CB_TipoTerreno = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CB_SpettroRispostaElastico = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.B_Altro = New System.Windows.Forms.Button()
        Me.CB_TipoSpettro = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.CustomProgressBar1 = New CustomProgressBar()
        Me.B_Calcola = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CB_Fase = New System.Windows.Forms.ComboBox()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.B_Chiudi = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(426, 405)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.TB_TolleranzaIterazioni)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.TB_MaxNumIterazioni)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.TB_NumeroFormeModali)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(418, 377)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "FormAnalisiModale_1"
        Me.TabPage1.Text = "Settaggi"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RB_Assialsimmetrico)
        Me.GroupBox2.Controls.Add(Me.RB_DeformazionePiana)
        Me.GroupBox2.Controls.Add(Me.RB_TensionePiana)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 175)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(406, 101)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "fisica"
        Me.GroupBox2.Text = "Stato dell'elemento"
        '
        'RB_Assialsimmetrico
        '
        Me.RB_Assialsimmetrico.AutoSize = True
        Me.RB_Assialsimmetrico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Assialsimmetrico.Location = New System.Drawing.Point(6, 72)
        Me.RB_Assialsimmetrico.Name = "RB_Assialsimmetrico"
        Me.RB_Assialsimmetrico.Size = New System.Drawing.Size(121, 20)
        Me.RB_Assialsimmetrico.TabIndex = 2
        Me.RB_Assialsimmetrico.TabStop = True
        Me.RB_Assialsimmetrico.Tag = "StatiElemento_Assialsimmetrico"
        Me.RB_Assialsimmetrico.Text = "Assialsimmetrico"
        Me.RB_Assialsimmetrico.UseVisualStyleBackColor = True
        '
        'RB_DeformazionePiana
        '
        Me.RB_DeformazionePiana.AutoSize = True
        Me.RB_DeformazionePiana.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_DeformazionePiana.Location = New System.Drawing.Point(6, 47)
        Me.RB_DeformazionePiana.Name = "RB_DeformazionePiana"
        Me.RB_DeformazionePiana.Size = New System.Drawing.Size(137, 20)
        Me.RB_DeformazionePiana.TabIndex = 1
        Me.RB_DeformazionePiana.TabStop = True
        Me.RB_DeformazionePiana.Tag = "StatiElemento_DeformazionePiana"
        Me.RB_DeformazionePiana.Text = "Deformazione piana"
        Me.RB_DeformazionePiana.UseVisualStyleBackColor = True
        '
        'RB_TensionePiana
        '
        Me.RB_TensionePiana.AutoSize = True
        Me.RB_TensionePiana.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_TensionePiana.Location = New System.Drawing.Point(6, 22)
        Me.RB_TensionePiana.Name = "RB_TensionePiana"
        Me.RB_TensionePiana.Size = New System.Drawing.Size(109, 20)
        Me.RB_TensionePiana.TabIndex = 0
        Me.RB_TensionePiana.TabStop = True
        Me.RB_TensionePiana.Tag = "StatiElemento_TensionePiana"
        Me.RB_TensionePiana.Text = "Tensione piana"
        Me.RB_TensionePiana.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RB_Consistente)
        Me.GroupBox1.Controls.Add(Me.RB_Concentrata)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 93)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(406, 76)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "MatriceMassa"
        Me.GroupBox1.Text = "Matrice massa"
        '
        'RB_Consistente
        '
        Me.RB_Consistente.AutoSize = True
        Me.RB_Consistente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Consistente.Location = New System.Drawing.Point(6, 47)
        Me.RB_Consistente.Name = "RB_Consistente"
        Me.RB_Consistente.Size = New System.Drawing.Size(93, 20)
        Me.RB_Consistente.TabIndex = 1
        Me.RB_Consistente.TabStop = True
        Me.RB_Consistente.Tag = "Consistente"
        Me.RB_Consistente.Text = "Consistente"
        Me.RB_Consistente.UseVisualStyleBackColor = True
        '
        'RB_Concentrata
        '
        Me.RB_Concentrata.AutoSize = True
        Me.RB_Concentrata.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Concentrata.Location = New System.Drawing.Point(6, 22)
        Me.RB_Concentrata.Name = "RB_Concentrata"
        Me.RB_Concentrata.Size = New System.Drawing.Size(96, 20)
        Me.RB_Concentrata.TabIndex = 0
        Me.RB_Concentrata.TabStop = True
        Me.RB_Concentrata.Tag = "Concentrata"
        Me.RB_Concentrata.Text = "Concentrata"
        Me.RB_Concentrata.UseVisualStyleBackColor = True
        '
        'TB_TolleranzaIterazioni
        '
        Me.TB_TolleranzaIterazioni.Location = New System.Drawing.Point(312, 64)
        Me.TB_TolleranzaIterazioni.Name = "TB_TolleranzaIterazioni"
        Me.TB_TolleranzaIterazioni.Size = New System.Drawing.Size(100, 23)
        Me.TB_TolleranzaIterazioni.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 67)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(137, 15)
        Me.Label3.TabIndex = 4
        Me.Label3.Tag = "TolleranzaIterazioni"
        Me.Label3.Text = "Tolleranza iterazioni"
        '
        'TB_MaxNumIterazioni
        '
        Me.TB_MaxNumIterazioni.Location = New System.Drawing.Point(312, 35)
        Me.TB_MaxNumIterazioni.Name = "TB_MaxNumIterazioni"
        Me.TB_MaxNumIterazioni.Size = New System.Drawing.Size(100, 23)
        Me.TB_MaxNumIterazioni.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(164, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Tag = "NumeroMassimoIterazioni"
        Me.Label2.Text = "Numero mass. iterazioni"
        '
        'TB_NumeroFormeModali
        '
        Me.TB_NumeroFormeModali.Location = New System.Drawing.Point(312, 6)
        Me.TB_NumeroFormeModali.Name = "TB_NumeroFormeModali"
        Me.TB_NumeroFormeModali.Size = New System.Drawing.Size(100, 23)
        Me.TB_NumeroFormeModali.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(139, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "NumeroFormeModali"
        Me.Label1.Text = "Numero forme modali"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Chart1)
        Me.TabPage2.Controls.Add(Me.fg)
        Me.TabPage2.Controls.Add(Me.GroupBox4)
        Me.TabPage2.Controls.Add(Me.GroupBox3)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(418, 377)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Tag = "FormAnalisiModale_TabPage2"
        Me.TabPage2.Text = "Spettro"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Chart1
        '
        ChartArea1.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Legend1.Name = "Legend1"
        Me.Chart1.Legends.Add(Legend1)
        Me.Chart1.Location = New System.Drawing.Point(6, 238)
        Me.Chart1.Name = "Chart1"
        Series1.ChartArea = "ChartArea1"
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Me.Chart1.Series.Add(Series1)
        Me.Chart1.Size = New System.Drawing.Size(406, 133)
        Me.Chart1.TabIndex = 5
        Me.Chart1.Text = "Chart1"
        '
        'fg
        '
        Me.fg.BackColor = System.Drawing.Color.White
        Me.fg.ColumnInfo = "5,1,0,0,0,85,Columns:0{Frozen:True;Wrap:True;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.fg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fg.Location = New System.Drawing.Point(3, 163)
        Me.fg.Name = "fg"
        Me.fg.Size = New System.Drawing.Size(409, 69)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 4
        Me.C1ThemeController1.SetTheme(Me.fg, "(none)")
        Me.fg.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CB_TipoTerreno)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.CB_SpettroRispostaElastico)
        Me.GroupBox4.Controls.Add(Me.Label5)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 71)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(406, 86)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Tag = "SpettroNTC"
        Me.GroupBox4.Text = "Spettro elastico"
        '
        'CB_TipoTerreno
        '
        Me.CB_TipoTerreno.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_TipoTerreno.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_TipoTerreno.FormattingEnabled = True
        Me.CB_TipoTerreno.Location = New System.Drawing.Point(238, 51)
        Me.CB_TipoTerreno.Name = "CB_TipoTerreno"
        Me.CB_TipoTerreno.Size = New System.Drawing.Size(121, 23)
        Me.CB_TipoTerreno.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 54)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(71, 15)
        Me.Label6.TabIndex = 2
        Me.Label6.Tag = "TipoTerreno"
        Me.Label6.Text = "Tipo terreno"
        '
        'CB_SpettroRispostaElastico
        '
        Me.CB_SpettroRispostaElastico.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_SpettroRispostaElastico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_SpettroRispostaElastico.FormattingEnabled = True
        Me.CB_SpettroRispostaElastico.Location = New System.Drawing.Point(238, 22)
        Me.CB_SpettroRispostaElastico.Name = "CB_SpettroRispostaElastico"
        Me.CB_SpettroRispostaElastico.Size = New System.Drawing.Size(121, 23)
        Me.CB_SpettroRispostaElastico.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 25)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(145, 15)
        Me.Label5.TabIndex = 0
        Me.Label5.Tag = "SpettroElastico"
        Me.Label5.Text = "Spettro risposta elastico"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.B_Altro)
        Me.GroupBox3.Controls.Add(Me.CB_TipoSpettro)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(406, 59)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "Spettro"
        Me.GroupBox3.Text = "Tipo di spettro"
        '
        'B_Altro
        '
        Me.B_Altro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Altro.Location = New System.Drawing.Point(365, 22)
        Me.B_Altro.Name = "B_Altro"
        Me.B_Altro.Size = New System.Drawing.Size(35, 23)
        Me.B_Altro.TabIndex = 2
        Me.B_Altro.Text = "..."
        Me.B_Altro.UseVisualStyleBackColor = True
        '
        'CB_TipoSpettro
        '
        Me.CB_TipoSpettro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_TipoSpettro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_TipoSpettro.FormattingEnabled = True
        Me.CB_TipoSpettro.Location = New System.Drawing.Point(238, 22)
        Me.CB_TipoSpettro.Name = "CB_TipoSpettro"
        Me.CB_TipoSpettro.Size = New System.Drawing.Size(121, 23)
        Me.CB_TipoSpettro.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(83, 15)
        Me.Label4.TabIndex = 0
        Me.Label4.Tag = "Spettro"
        Me.Label4.Text = "Tipo di spettro"
        '
        'CustomProgressBar1
        '
        Me.CustomProgressBar1.CustomText = "Avanzamento calcolo..."
        Me.CustomProgressBar1.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.CustomProgressBar1.InvalidateOnTextChanged = True
        Me.CustomProgressBar1.InvalidateOnValueChanged = False
        Me.CustomProgressBar1.Location = New System.Drawing.Point(12, 457)
        Me.CustomProgressBar1.Max = 0
        Me.CustomProgressBar1.Min = 0
        Me.CustomProgressBar1.Name = "CustomProgressBar1"
        Me.CustomProgressBar1.Size = New System.Drawing.Size(235, 22)
        Me.CustomProgressBar1.TabIndex = 6
        Me.C1ThemeController1.SetTheme(Me.CustomProgressBar1, "Office2010Silver")
        Me.CustomProgressBar1.Value = 0
        '
        'B_Calcola
        '
        Me.B_Calcola.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Calcola.Location = New System.Drawing.Point(253, 457)
        Me.B_Calcola.Name = "B_Calcola"
        Me.B_Calcola.Size = New System.Drawing.Size(100, 22)
        Me.B_Calcola.TabIndex = 1
        Me.B_Calcola.Tag = "Calcola"
        Me.B_Calcola.Text = "Calcola"
        Me.B_Calcola.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CB_Fase, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(12, 419)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(422, 32)
        Me.TableLayoutPanel1.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(3, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(30, 15)
        Me.Label7.TabIndex = 0
        Me.Label7.Tag = "Fase"
        Me.Label7.Text = "Fase"
        '
        'CB_Fase
        '
        Me.CB_Fase.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CB_Fase.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Fase.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Fase.FormattingEnabled = True
        Me.CB_Fase.Location = New System.Drawing.Point(39, 4)
        Me.CB_Fase.Name = "CB_Fase"
        Me.CB_Fase.Size = New System.Drawing.Size(380, 23)
        Me.CB_Fase.TabIndex = 3
        '
        'B_Chiudi
        '
        Me.B_Chiudi.Anchor = CType(System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.B_Chiudi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Chiudi.Location = New System.Drawing.Point(359, 457)
        Me.B_Chiudi.Name = "B_Chiudi"
        Me.B_Chiudi.Size = New System.Drawing.Size(75, 22)
        Me.B_Chiudi.TabIndex = 2
        Me.B_Chiudi.Tag = "DlgClose"
        Me.B_Chiudi.Text = "Chiudi"
        Me.C1ThemeController1.SetTheme(Me.B_Chiudi, "Office2010Silver")
        Me.B_Chiudi.UseVisualStyleBackColor = True
        '
        'Form_AnalisiModale
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(443, 487)
        Me.Controls.Add(Me.B_Chiudi)
        Me.Controls.Add(Me.CustomProgressBar1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.B_Calcola)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_AnalisiModale"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "STR_FormAnalisiModale"
        Me.Text = "Analisi modale"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RB_DeformazionePiana As RadioButton
    Friend WithEvents RB_TensionePiana As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RB_Consistente As RadioButton
    Friend WithEvents RB_Concentrata As RadioButton
    Friend WithEvents TB_TolleranzaIterazioni As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TB_MaxNumIterazioni As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TB_NumeroFormeModali As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents CB_TipoTerreno As ComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents B_Altro As Button
    Friend WithEvents CB_TipoSpettro As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents fg As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents B_Calcola As Button
    Friend WithEvents RB_Assialsimmetrico As RadioButton
    Friend WithEvents CB_SpettroRispostaElastico As ComboBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label7 As Label
    Friend WithEvents CB_Fase As ComboBox
    Friend WithEvents CustomProgressBar1 As CustomProgressBar
    Friend WithEvents Timer1 As Timer
    Friend WithEvents B_Chiudi As Button
End Class
