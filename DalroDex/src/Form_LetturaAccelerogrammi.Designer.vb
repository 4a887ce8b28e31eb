<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_LetturaAccelerogrammi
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_LetturaAccelerogrammi))
        Me.Num_PrimaRiga = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CB_Separatore = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CB_UnitMisura = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CB_Passo = New System.Windows.Forms.Label()
        Me.TB_Passo = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.fg_output = New C1.Win.FlexGrid.C1FlexGrid()
        Me.fg_input = New C1.Win.FlexGrid.C1FlexGrid()
        Me.B_InfoPasso = New System.Windows.Forms.Button()
        Me.B_InfoScala = New System.Windows.Forms.Button()
        Me.TB_Scala = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.B_InfoFiltro = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TB_Filtro = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.B_Genera = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.Num_PrimaRiga, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fg_output, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fg_input, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Num_PrimaRiga
        '
        Me.Num_PrimaRiga.Location = New System.Drawing.Point(183, 12)
        Me.Num_PrimaRiga.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.Num_PrimaRiga.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Num_PrimaRiga.Name = "Num_PrimaRiga"
        Me.Num_PrimaRiga.Size = New System.Drawing.Size(120, 23)
        Me.Num_PrimaRiga.TabIndex = 0
        Me.Num_PrimaRiga.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(15, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 15)
        Me.Label1.TabIndex = 1
        Me.Label1.Tag = "249|#First row with data#"
        Me.Label1.Text = "Prima riga con dati"
        '
        'CB_Separatore
        '
        Me.CB_Separatore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Separatore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Separatore.FormattingEnabled = True
        Me.CB_Separatore.Location = New System.Drawing.Point(183, 41)
        Me.CB_Separatore.Name = "CB_Separatore"
        Me.CB_Separatore.Size = New System.Drawing.Size(120, 23)
        Me.CB_Separatore.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(15, 44)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Tag = "765|Separator"
        Me.Label2.Text = "Separatore"
        '
        'CB_UnitMisura
        '
        Me.CB_UnitMisura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_UnitMisura.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_UnitMisura.FormattingEnabled = True
        Me.CB_UnitMisura.Location = New System.Drawing.Point(183, 70)
        Me.CB_UnitMisura.Name = "CB_UnitMisura"
        Me.CB_UnitMisura.Size = New System.Drawing.Size(120, 23)
        Me.CB_UnitMisura.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(15, 73)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(87, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Tag = "798|Unit of measure"
        Me.Label3.Text = "Unità di misura"
        '
        'CB_Passo
        '
        Me.CB_Passo.AutoSize = True
        Me.CB_Passo.Location = New System.Drawing.Point(15, 102)
        Me.CB_Passo.Name = "CB_Passo"
        Me.CB_Passo.Size = New System.Drawing.Size(37, 15)
        Me.CB_Passo.TabIndex = 7
        Me.CB_Passo.Tag = "813|Sampling time step"
        Me.CB_Passo.Text = "Passo"
        '
        'TB_Passo
        '
        Me.TB_Passo.Location = New System.Drawing.Point(183, 99)
        Me.TB_Passo.Name = "TB_Passo"
        Me.TB_Passo.Size = New System.Drawing.Size(75, 23)
        Me.TB_Passo.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(264, 102)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 15)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "s"
        '
        'fg_output
        '
        Me.fg_output.BackColor = System.Drawing.Color.White
        Me.fg_output.ColumnInfo = resources.GetString("fg_output.ColumnInfo")
        Me.fg_output.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fg_output.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fg_output.Location = New System.Drawing.Point(3, 19)
        Me.fg_output.Name = "fg_output"
        Me.fg_output.Size = New System.Drawing.Size(335, 431)
        Me.fg_output.StyleInfo = resources.GetString("fg_output.StyleInfo")
        Me.fg_output.TabIndex = 14
        Me.C1ThemeController1.SetTheme(Me.fg_output, "(Default)")
        Me.fg_output.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'fg_input
        '
        Me.fg_input.BackColor = System.Drawing.Color.White
        Me.fg_input.ColumnInfo = resources.GetString("fg_input.ColumnInfo")
        Me.fg_input.Dock = System.Windows.Forms.DockStyle.Fill
        Me.fg_input.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fg_input.Location = New System.Drawing.Point(3, 3)
        Me.fg_input.Name = "fg_input"
        Me.fg_input.Size = New System.Drawing.Size(279, 225)
        Me.fg_input.StyleInfo = resources.GetString("fg_input.StyleInfo")
        Me.fg_input.TabIndex = 20
        Me.C1ThemeController1.SetTheme(Me.fg_input, "(Default)")
        Me.fg_input.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'B_InfoPasso
        '
        Me.B_InfoPasso.AutoSize = True
        Me.B_InfoPasso.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_InfoPasso.Image = CType(resources.GetObject("B_InfoPasso.Image"), System.Drawing.Image)
        Me.B_InfoPasso.Location = New System.Drawing.Point(154, 98)
        Me.B_InfoPasso.Name = "B_InfoPasso"
        Me.B_InfoPasso.Size = New System.Drawing.Size(24, 23)
        Me.B_InfoPasso.TabIndex = 22
        Me.C1ThemeController1.SetTheme(Me.B_InfoPasso, "(MDIParent)")
        Me.B_InfoPasso.UseVisualStyleBackColor = True
        '
        'B_InfoScala
        '
        Me.B_InfoScala.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_InfoScala.Image = CType(resources.GetObject("B_InfoScala.Image"), System.Drawing.Image)
        Me.B_InfoScala.Location = New System.Drawing.Point(154, 127)
        Me.B_InfoScala.Name = "B_InfoScala"
        Me.B_InfoScala.Size = New System.Drawing.Size(23, 23)
        Me.B_InfoScala.TabIndex = 26
        Me.C1ThemeController1.SetTheme(Me.B_InfoScala, "(MDIParent)")
        Me.B_InfoScala.UseVisualStyleBackColor = True
        '
        'TB_Scala
        '
        Me.TB_Scala.Location = New System.Drawing.Point(183, 128)
        Me.TB_Scala.Name = "TB_Scala"
        Me.TB_Scala.Size = New System.Drawing.Size(75, 23)
        Me.TB_Scala.TabIndex = 24
        Me.C1ThemeController1.SetTheme(Me.TB_Scala, "(MDIParent)")
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(15, 131)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 15)
        Me.Label6.TabIndex = 23
        Me.Label6.Tag = "886|Scale factor"
        Me.Label6.Text = "Fattore di scala"
        Me.C1ThemeController1.SetTheme(Me.Label6, "(MDIParent)")
        '
        'B_InfoFiltro
        '
        Me.B_InfoFiltro.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.B_InfoFiltro.Image = CType(resources.GetObject("B_InfoFiltro.Image"), System.Drawing.Image)
        Me.B_InfoFiltro.Location = New System.Drawing.Point(154, 156)
        Me.B_InfoFiltro.Name = "B_InfoFiltro"
        Me.B_InfoFiltro.Size = New System.Drawing.Size(23, 23)
        Me.B_InfoFiltro.TabIndex = 30
        Me.C1ThemeController1.SetTheme(Me.B_InfoFiltro, "(MDIParent)")
        Me.B_InfoFiltro.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(264, 160)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 15)
        Me.Label7.TabIndex = 29
        Me.Label7.Text = "Hertz"
        Me.C1ThemeController1.SetTheme(Me.Label7, "(MDIParent)")
        '
        'TB_Filtro
        '
        Me.TB_Filtro.Location = New System.Drawing.Point(183, 157)
        Me.TB_Filtro.Name = "TB_Filtro"
        Me.TB_Filtro.Size = New System.Drawing.Size(75, 23)
        Me.TB_Filtro.TabIndex = 28
        Me.C1ThemeController1.SetTheme(Me.TB_Filtro, "(MDIParent)")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(15, 160)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(34, 15)
        Me.Label8.TabIndex = 27
        Me.Label8.Tag = "907|Low pass filtre cut frequency"
        Me.Label8.Text = "Filtro"
        Me.C1ThemeController1.SetTheme(Me.Label8, "(MDIParent)")
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.fg_input, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 19)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 2
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(285, 261)
        Me.TableLayoutPanel1.TabIndex = 21
        Me.C1ThemeController1.SetTheme(Me.TableLayoutPanel1, "(MDIParent)")
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(3, 231)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(279, 30)
        Me.Label9.TabIndex = 21
        Me.Label9.Tag = "337|Enter the start and end cell#range courtesy of Tony Quan"
        Me.Label9.Text = "Incollare il campo ""Freq 1"" e ""Freq 2"" o il ""timeSeries"" estratto da USGS."
        Me.C1ThemeController1.SetTheme(Me.Label9, "(MDIParent)")
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(9, 471)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(320, 22)
        Me.ProgressBar1.TabIndex = 11
        '
        'B_Genera
        '
        Me.B_Genera.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Genera.Location = New System.Drawing.Point(335, 471)
        Me.B_Genera.Name = "B_Genera"
        Me.B_Genera.Size = New System.Drawing.Size(100, 22)
        Me.B_Genera.TabIndex = 12
        Me.B_Genera.Tag = "300|Preview"
        Me.B_Genera.Text = "Anteprima"
        Me.B_Genera.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.fg_output)
        Me.GroupBox1.Location = New System.Drawing.Point(309, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(341, 453)
        Me.GroupBox1.TabIndex = 15
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "429|Preview of series to be imported#"
        Me.GroupBox1.Text = "Anteprima della serie da importare:"
        '
        'B_Cancel
        '
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancel.Location = New System.Drawing.Point(547, 471)
        Me.B_Cancel.Name = "B_Cancel"
        Me.B_Cancel.Size = New System.Drawing.Size(100, 23)
        Me.B_Cancel.TabIndex = 19
        Me.B_Cancel.Tag = "1:ANNULLA"
        Me.B_Cancel.Text = "Annulla"
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'B_Ok
        '
        Me.B_Ok.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Ok.Location = New System.Drawing.Point(441, 471)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 18
        Me.B_Ok.Tag = "1:OK"
        Me.B_Ok.Text = "Ok"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 185)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(291, 283)
        Me.GroupBox2.TabIndex = 21
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "7:Richiamo dati"
        Me.GroupBox2.Text = "Richiamo dati dagli appunti"
        '
        'Form_LetturaAccelerogrammi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(659, 503)
        Me.Controls.Add(Me.B_InfoFiltro)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TB_Filtro)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.B_InfoScala)
        Me.Controls.Add(Me.TB_Scala)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.B_InfoPasso)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.B_Cancel)
        Me.Controls.Add(Me.B_Ok)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.B_Genera)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TB_Passo)
        Me.Controls.Add(Me.CB_Passo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CB_UnitMisura)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CB_Separatore)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Num_PrimaRiga)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_LetturaAccelerogrammi"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Form_LetturaAccelerogrammi"
        CType(Me.Num_PrimaRiga, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fg_output, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fg_input, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Num_PrimaRiga As NumericUpDown
    Friend WithEvents Label1 As Label
    Friend WithEvents CB_Separatore As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CB_UnitMisura As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents CB_Passo As Label
    Friend WithEvents TB_Passo As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents B_Genera As Button
    Friend WithEvents fg_output As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents B_Cancel As Button
    Friend WithEvents B_Ok As Button
    Friend WithEvents fg_input As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents B_InfoPasso As Button
    Friend WithEvents B_InfoScala As Button
    Friend WithEvents TB_Scala As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents B_InfoFiltro As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents TB_Filtro As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Label9 As Label
End Class
