<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_OpzioniDisegnoPlot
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RB_Contorno = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RB_Isolinee = New System.Windows.Forms.RadioButton()
        Me.CB_Perimetro = New System.Windows.Forms.CheckBox()
        Me.CB_Mesh = New System.Windows.Forms.CheckBox()
        Me.CB_Livelli = New System.Windows.Forms.CheckBox()
        Me.CB_Aste = New System.Windows.Forms.CheckBox()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me._pic1_0 = New System.Windows.Forms.Button()
        Me.Piccolor = New System.Windows.Forms.PictureBox()
        Me._pic1_1 = New System.Windows.Forms.Button()
        Me._pic1_2 = New System.Windows.Forms.Button()
        Me.B_Cancel = New System.Windows.Forms.Button()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.TB_FattoreScalaVettori = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TB_FattoreScalaDeformata = New System.Windows.Forms.TextBox()
        Me.CB_ZeroLevelValue = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Check_DisegnaForzeInterne = New System.Windows.Forms.CheckBox()
        Me.GB_OpzioniForzeInterne = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Check_N = New System.Windows.Forms.RadioButton()
        Me.Check_T = New System.Windows.Forms.RadioButton()
        Me.Check_M = New System.Windows.Forms.RadioButton()
        Me.Check_Snervati = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Check_Geogriglie = New System.Windows.Forms.CheckBox()
        Me.Check_Ancoraggi = New System.Windows.Forms.CheckBox()
        Me.Check_Chiodi = New System.Windows.Forms.CheckBox()
        Me.Check_ElemLineari = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TB_FattScalaForzeInterne = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TB_NumStazioni = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.Piccolor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GB_OpzioniForzeInterne.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = df.sf(8609)
        Me.Label1.Size = New System.Drawing.Size(90, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = df.sf(9812)
        Me.Label1.Text = df.sf(9849)
        '
        'RB_Contorno
        '
        Me.RB_Contorno.AutoSize = True
        Me.RB_Contorno.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Contorno.Location = New System.Drawing.Point(6, 19)
        Me.RB_Contorno.Name = df.sf(10041)
        Me.RB_Contorno.Size = New System.Drawing.Size(81, 18)
        Me.RB_Contorno.TabIndex = 2
        Me.RB_Contorno.TabStop = True
        Me.RB_Contorno.Tag = df.sf(10207)
        Me.RB_Contorno.Text = df.sf(10202)
        Me.RB_Contorno.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RB_Isolinee)
        Me.GroupBox1.Controls.Add(Me.RB_Contorno)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 34)
        Me.GroupBox1.Name = df.sf(10189)
        Me.GroupBox1.Size = New System.Drawing.Size(189, 73)
        Me.GroupBox1.TabIndex = 3
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = df.sf(10212)
        Me.GroupBox1.Text = df.sf(10211)
        '
        'RB_Isolinee
        '
        Me.RB_Isolinee.AutoSize = True
        Me.RB_Isolinee.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Isolinee.Location = New System.Drawing.Point(6, 42)
        Me.RB_Isolinee.Name = df.sf(10133)
        Me.RB_Isolinee.Size = New System.Drawing.Size(71, 18)
        Me.RB_Isolinee.TabIndex = 3
        Me.RB_Isolinee.TabStop = True
        Me.RB_Isolinee.Tag = df.sf(10137)
        Me.RB_Isolinee.Text = df.sf(10116)
        Me.RB_Isolinee.UseVisualStyleBackColor = True
        '
        'CB_Perimetro
        '
        Me.CB_Perimetro.AutoSize = True
        Me.CB_Perimetro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Perimetro.Location = New System.Drawing.Point(8, 113)
        Me.CB_Perimetro.Name = df.sf(10127)
        Me.CB_Perimetro.Size = New System.Drawing.Size(127, 18)
        Me.CB_Perimetro.TabIndex = 6
        Me.CB_Perimetro.Tag = df.sf(9593)
        Me.CB_Perimetro.Text = df.sf(9572)
        Me.CB_Perimetro.UseVisualStyleBackColor = True
        '
        'CB_Mesh
        '
        Me.CB_Mesh.AutoSize = True
        Me.CB_Mesh.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Mesh.Location = New System.Drawing.Point(8, 137)
        Me.CB_Mesh.Name = df.sf(9494)
        Me.CB_Mesh.Size = New System.Drawing.Size(104, 18)
        Me.CB_Mesh.TabIndex = 7
        Me.CB_Mesh.Tag = df.sf(9498)
        Me.CB_Mesh.Text = df.sf(55357)
        Me.CB_Mesh.UseVisualStyleBackColor = True
        '
        'CB_Livelli
        '
        Me.CB_Livelli.AutoSize = True
        Me.CB_Livelli.Enabled = False
        Me.CB_Livelli.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Livelli.Location = New System.Drawing.Point(8, 161)
        Me.CB_Livelli.Name = df.sf(55328)
        Me.CB_Livelli.Size = New System.Drawing.Size(90, 18)
        Me.CB_Livelli.TabIndex = 8
        Me.CB_Livelli.Tag = df.sf(55509)
        Me.CB_Livelli.Text = df.sf(55504)
        Me.CB_Livelli.UseVisualStyleBackColor = True
        '
        'CB_Aste
        '
        Me.CB_Aste.AutoSize = True
        Me.CB_Aste.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Aste.Location = New System.Drawing.Point(8, 185)
        Me.CB_Aste.Name = df.sf(55489)
        Me.CB_Aste.Size = New System.Drawing.Size(98, 18)
        Me.CB_Aste.TabIndex = 9
        Me.CB_Aste.Tag = df.sf(55497)
        Me.CB_Aste.Text = df.sf(55540)
        Me.CB_Aste.UseVisualStyleBackColor = True
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(122, 6)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {50, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NumericUpDown1.Name = df.sf(56399)
        Me.NumericUpDown1.Size = New System.Drawing.Size(75, 22)
        Me.NumericUpDown1.TabIndex = 10
        Me.NumericUpDown1.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TableLayoutPanel1)
        Me.GroupBox2.Location = New System.Drawing.Point(203, 6)
        Me.GroupBox2.Name = df.sf(56351)
        Me.GroupBox2.Size = New System.Drawing.Size(130, 284)
        Me.GroupBox2.TabIndex = 11
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = df.sf(51659)
        Me.GroupBox2.Text = df.sf(49986)
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me._pic1_0, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Piccolor, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me._pic1_1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me._pic1_2, 0, 0)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 18)
        Me.TableLayoutPanel1.Name = df.sf(49957)
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 33.33333!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(124, 263)
        Me.TableLayoutPanel1.TabIndex = 24
        '
        '_pic1_0
        '
        Me._pic1_0.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._pic1_0.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._pic1_0.Location = New System.Drawing.Point(3, 237)
        Me._pic1_0.Name = df.sf(50141)
        Me._pic1_0.Size = New System.Drawing.Size(23, 23)
        Me._pic1_0.TabIndex = 21
        Me._pic1_0.UseVisualStyleBackColor = True
        '
        'Piccolor
        '
        Me.Piccolor.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Piccolor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Piccolor.Location = New System.Drawing.Point(32, 3)
        Me.Piccolor.Name = df.sf(50161)
        Me.TableLayoutPanel1.SetRowSpan(Me.Piccolor, 3)
        Me.Piccolor.Size = New System.Drawing.Size(89, 257)
        Me.Piccolor.TabIndex = 22
        Me.Piccolor.TabStop = False
        '
        '_pic1_1
        '
        Me._pic1_1.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me._pic1_1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._pic1_1.Location = New System.Drawing.Point(3, 119)
        Me._pic1_1.Name = df.sf(49318)
        Me._pic1_1.Size = New System.Drawing.Size(23, 23)
        Me._pic1_1.TabIndex = 19
        Me._pic1_1.UseVisualStyleBackColor = True
        '
        '_pic1_2
        '
        Me._pic1_2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me._pic1_2.Location = New System.Drawing.Point(3, 3)
        Me._pic1_2.Name = df.sf(50182)
        Me._pic1_2.Size = New System.Drawing.Size(23, 23)
        Me._pic1_2.TabIndex = 17
        Me._pic1_2.UseVisualStyleBackColor = True
        '
        'B_Cancel
        '
        Me.B_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Cancel.Location = New System.Drawing.Point(257, 346)
        Me.B_Cancel.Name = df.sf(50224)
        Me.B_Cancel.Size = New System.Drawing.Size(100, 23)
        Me.B_Cancel.TabIndex = 17
        Me.B_Cancel.Tag = df.sf(50214)
        Me.B_Cancel.Text = df.sf(50393)
        Me.B_Cancel.UseVisualStyleBackColor = True
        '
        'B_Ok
        '
        Me.B_Ok.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Ok.Location = New System.Drawing.Point(151, 346)
        Me.B_Ok.Name = df.sf(50379)
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 18
        Me.B_Ok.Tag = df.sf(50408)
        Me.B_Ok.Text = df.sf(50329)
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'TB_FattoreScalaVettori
        '
        Me.TB_FattoreScalaVettori.Location = New System.Drawing.Point(145, 240)
        Me.TB_FattoreScalaVettori.Name = df.sf(50358)
        Me.TB_FattoreScalaVettori.Size = New System.Drawing.Size(52, 22)
        Me.TB_FattoreScalaVettori.TabIndex = 19
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 243)
        Me.Label2.Name = df.sf(50514)
        Me.Label2.Size = New System.Drawing.Size(108, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Tag = df.sf(50451)
        Me.Label2.Text = df.sf(50646)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 271)
        Me.Label3.Name = df.sf(50591)
        Me.Label3.Size = New System.Drawing.Size(128, 13)
        Me.Label3.TabIndex = 22
        Me.Label3.Tag = df.sf(50563)
        Me.Label3.Text = df.sf(50603)
        '
        'TB_FattoreScalaDeformata
        '
        Me.TB_FattoreScalaDeformata.Location = New System.Drawing.Point(145, 268)
        Me.TB_FattoreScalaDeformata.Name = df.sf(64049)
        Me.TB_FattoreScalaDeformata.Size = New System.Drawing.Size(52, 22)
        Me.TB_FattoreScalaDeformata.TabIndex = 21
        '
        'CB_ZeroLevelValue
        '
        Me.CB_ZeroLevelValue.AutoSize = True
        Me.CB_ZeroLevelValue.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_ZeroLevelValue.Location = New System.Drawing.Point(8, 209)
        Me.CB_ZeroLevelValue.Name = df.sf(64435)
        Me.CB_ZeroLevelValue.Size = New System.Drawing.Size(111, 18)
        Me.CB_ZeroLevelValue.TabIndex = 23
        Me.CB_ZeroLevelValue.Tag = df.sf(64430)
        Me.CB_ZeroLevelValue.Text = df.sf(65470)
        Me.CB_ZeroLevelValue.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = df.sf(64596)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(349, 328)
        Me.TabControl1.TabIndex = 24
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.NumericUpDown1)
        Me.TabPage1.Controls.Add(Me.CB_ZeroLevelValue)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.TB_FattoreScalaDeformata)
        Me.TabPage1.Controls.Add(Me.CB_Perimetro)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.CB_Mesh)
        Me.TabPage1.Controls.Add(Me.TB_FattoreScalaVettori)
        Me.TabPage1.Controls.Add(Me.CB_Livelli)
        Me.TabPage1.Controls.Add(Me.CB_Aste)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Margin = New System.Windows.Forms.Padding(5)
        Me.TabPage1.Name = df.sf(64828)
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(341, 302)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = df.sf(61904)
        Me.TabPage1.Text = df.sf(63065)
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Check_DisegnaForzeInterne)
        Me.TabPage2.Controls.Add(Me.GB_OpzioniForzeInterne)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = df.sf(63040)
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage2.Size = New System.Drawing.Size(341, 302)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Tag = df.sf(63073)
        Me.TabPage2.Text = df.sf(62996)
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Check_DisegnaForzeInterne
        '
        Me.Check_DisegnaForzeInterne.AutoSize = True
        Me.Check_DisegnaForzeInterne.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_DisegnaForzeInterne.Location = New System.Drawing.Point(8, 8)
        Me.Check_DisegnaForzeInterne.Name = df.sf(62977)
        Me.Check_DisegnaForzeInterne.Size = New System.Drawing.Size(143, 18)
        Me.Check_DisegnaForzeInterne.TabIndex = 17
        Me.Check_DisegnaForzeInterne.Tag = df.sf(62770)
        Me.Check_DisegnaForzeInterne.Text = df.sf(62756)
        Me.Check_DisegnaForzeInterne.UseVisualStyleBackColor = True
        '
        'GB_OpzioniForzeInterne
        '
        Me.GB_OpzioniForzeInterne.Controls.Add(Me.GroupBox3)
        Me.GB_OpzioniForzeInterne.Controls.Add(Me.Check_Snervati)
        Me.GB_OpzioniForzeInterne.Controls.Add(Me.GroupBox4)
        Me.GB_OpzioniForzeInterne.Controls.Add(Me.Label5)
        Me.GB_OpzioniForzeInterne.Controls.Add(Me.TB_FattScalaForzeInterne)
        Me.GB_OpzioniForzeInterne.Controls.Add(Me.Label4)
        Me.GB_OpzioniForzeInterne.Controls.Add(Me.TB_NumStazioni)
        Me.GB_OpzioniForzeInterne.Location = New System.Drawing.Point(8, 32)
        Me.GB_OpzioniForzeInterne.Name = df.sf(62939)
        Me.GB_OpzioniForzeInterne.Size = New System.Drawing.Size(325, 262)
        Me.GB_OpzioniForzeInterne.TabIndex = 16
        Me.GB_OpzioniForzeInterne.TabStop = False
        Me.GB_OpzioniForzeInterne.Tag = df.sf(59617)
        Me.GB_OpzioniForzeInterne.Text = df.sf(59521)
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Check_N)
        Me.GroupBox3.Controls.Add(Me.Check_T)
        Me.GroupBox3.Controls.Add(Me.Check_M)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 21)
        Me.GroupBox3.Name = df.sf(60985)
        Me.GroupBox3.Size = New System.Drawing.Size(127, 101)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = df.sf(60968)
        Me.GroupBox3.Text = df.sf(61138)
        '
        'Check_N
        '
        Me.Check_N.AutoSize = True
        Me.Check_N.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_N.Location = New System.Drawing.Point(6, 69)
        Me.Check_N.Name = df.sf(61135)
        Me.Check_N.Size = New System.Drawing.Size(62, 18)
        Me.Check_N.TabIndex = 10
        Me.Check_N.Tag = ""
        Me.Check_N.Text = df.sf(61175)
        Me.Check_N.UseVisualStyleBackColor = True
        '
        'Check_T
        '
        Me.Check_T.AutoSize = True
        Me.Check_T.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_T.Location = New System.Drawing.Point(6, 45)
        Me.Check_T.Name = df.sf(61155)
        Me.Check_T.Size = New System.Drawing.Size(60, 18)
        Me.Check_T.TabIndex = 9
        Me.Check_T.Tag = ""
        Me.Check_T.Text = df.sf(61250)
        Me.Check_T.UseVisualStyleBackColor = True
        '
        'Check_M
        '
        Me.Check_M.AutoSize = True
        Me.Check_M.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_M.Location = New System.Drawing.Point(6, 21)
        Me.Check_M.Name = df.sf(61307)
        Me.Check_M.Size = New System.Drawing.Size(73, 18)
        Me.Check_M.TabIndex = 8
        Me.Check_M.Tag = ""
        Me.Check_M.Text = df.sf(58222)
        Me.Check_M.UseVisualStyleBackColor = True
        '
        'Check_Snervati
        '
        Me.Check_Snervati.AutoSize = True
        Me.Check_Snervati.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_Snervati.Location = New System.Drawing.Point(6, 185)
        Me.Check_Snervati.Name = df.sf(58170)
        Me.Check_Snervati.Size = New System.Drawing.Size(158, 18)
        Me.Check_Snervati.TabIndex = 15
        Me.Check_Snervati.Tag = ""
        Me.Check_Snervati.Text = df.sf(58322)
        Me.Check_Snervati.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Check_Geogriglie)
        Me.GroupBox4.Controls.Add(Me.Check_Ancoraggi)
        Me.GroupBox4.Controls.Add(Me.Check_Chiodi)
        Me.GroupBox4.Controls.Add(Me.Check_ElemLineari)
        Me.GroupBox4.Location = New System.Drawing.Point(139, 21)
        Me.GroupBox4.Name = df.sf(59195)
        Me.GroupBox4.Size = New System.Drawing.Size(180, 101)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Tag = df.sf(59369)
        Me.GroupBox4.Text = df.sf(59318)
        '
        'Check_Geogriglie
        '
        Me.Check_Geogriglie.AutoSize = True
        Me.Check_Geogriglie.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_Geogriglie.Location = New System.Drawing.Point(6, 69)
        Me.Check_Geogriglie.Name = df.sf(58489)
        Me.Check_Geogriglie.Size = New System.Drawing.Size(86, 18)
        Me.Check_Geogriglie.TabIndex = 14
        Me.Check_Geogriglie.Tag = ""
        Me.Check_Geogriglie.Text = df.sf(58398)
        Me.Check_Geogriglie.UseVisualStyleBackColor = True
        '
        'Check_Ancoraggi
        '
        Me.Check_Ancoraggi.AutoSize = True
        Me.Check_Ancoraggi.Enabled = False
        Me.Check_Ancoraggi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_Ancoraggi.Location = New System.Drawing.Point(6, 137)
        Me.Check_Ancoraggi.Name = df.sf(39356)
        Me.Check_Ancoraggi.Size = New System.Drawing.Size(85, 18)
        Me.Check_Ancoraggi.TabIndex = 13
        Me.Check_Ancoraggi.Tag = ""
        Me.Check_Ancoraggi.Text = df.sf(40552)
        Me.Check_Ancoraggi.UseVisualStyleBackColor = True
        '
        'Check_Chiodi
        '
        Me.Check_Chiodi.AutoSize = True
        Me.Check_Chiodi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_Chiodi.Location = New System.Drawing.Point(6, 45)
        Me.Check_Chiodi.Name = df.sf(40652)
        Me.Check_Chiodi.Size = New System.Drawing.Size(66, 18)
        Me.Check_Chiodi.TabIndex = 12
        Me.Check_Chiodi.Tag = ""
        Me.Check_Chiodi.Text = df.sf(40190)
        Me.Check_Chiodi.UseVisualStyleBackColor = True
        '
        'Check_ElemLineari
        '
        Me.Check_ElemLineari.AutoSize = True
        Me.Check_ElemLineari.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_ElemLineari.Location = New System.Drawing.Point(6, 21)
        Me.Check_ElemLineari.Name = df.sf(40161)
        Me.Check_ElemLineari.Size = New System.Drawing.Size(111, 18)
        Me.Check_ElemLineari.TabIndex = 11
        Me.Check_ElemLineari.Tag = ""
        Me.Check_ElemLineari.Text = df.sf(37492)
        Me.Check_ElemLineari.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 159)
        Me.Label5.Name = df.sf(37404)
        Me.Label5.Size = New System.Drawing.Size(104, 13)
        Me.Label5.TabIndex = 5
        Me.Label5.Text = df.sf(37390)
        '
        'TB_FattScalaForzeInterne
        '
        Me.TB_FattScalaForzeInterne.Location = New System.Drawing.Point(219, 128)
        Me.TB_FattScalaForzeInterne.Name = df.sf(37420)
        Me.TB_FattScalaForzeInterne.Size = New System.Drawing.Size(100, 22)
        Me.TB_FattScalaForzeInterne.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 131)
        Me.Label4.Name = df.sf(37576)
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = df.sf(38422)
        '
        'TB_NumStazioni
        '
        Me.TB_NumStazioni.Location = New System.Drawing.Point(219, 156)
        Me.TB_NumStazioni.Name = df.sf(38414)
        Me.TB_NumStazioni.Size = New System.Drawing.Size(100, 22)
        Me.TB_NumStazioni.TabIndex = 3
        '
        'Form_OpzioniDisegnoPlot
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(368, 378)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.B_Ok)
        Me.Controls.Add(Me.B_Cancel)
        Me.Font = New System.Drawing.Font(df.sf(38638), 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = df.sf(38534)
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = df.sf(38569)
        Me.Text = df.sf(38724)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.Piccolor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GB_OpzioniForzeInterne.ResumeLayout(False)
        Me.GB_OpzioniForzeInterne.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents RB_Contorno As RadioButton
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RB_Isolinee As RadioButton
    Friend WithEvents CB_Perimetro As CheckBox
    Friend WithEvents CB_Mesh As CheckBox
    Friend WithEvents CB_Livelli As CheckBox
    Friend WithEvents CB_Aste As CheckBox
    Friend WithEvents NumericUpDown1 As NumericUpDown
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Piccolor As PictureBox
    Friend WithEvents _pic1_0 As Button
    Friend WithEvents _pic1_1 As Button
    Friend WithEvents _pic1_2 As Button
    Friend WithEvents B_Cancel As Button
    Friend WithEvents B_Ok As Button
    Friend WithEvents TB_FattoreScalaVettori As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TB_FattoreScalaDeformata As TextBox
    Friend WithEvents CB_ZeroLevelValue As CheckBox
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Check_Ancoraggi As CheckBox
    Friend WithEvents Check_Chiodi As CheckBox
    Friend WithEvents Check_ElemLineari As CheckBox
    Friend WithEvents Check_N As RadioButton
    Friend WithEvents Check_T As RadioButton
    Friend WithEvents Check_M As RadioButton
    Friend WithEvents Check_Snervati As CheckBox
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TB_NumStazioni As TextBox
    Friend WithEvents TB_FattScalaForzeInterne As TextBox
    Friend WithEvents Check_Geogriglie As CheckBox
    Friend WithEvents Check_DisegnaForzeInterne As CheckBox
    Friend WithEvents GB_OpzioniForzeInterne As GroupBox
End Class
