<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<System.Runtime.Versioning.SupportedOSPlatform("windows")> Partial Class Form_AnalisiLineare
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
    'Non modificarla con l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_AnalisiLineare))
        Me.B_Calcola = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CB_FormeModali = New System.Windows.Forms.ComboBox()
        Me.fg = New C1.Win.FlexGrid.C1FlexGrid()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TB_Kh = New System.Windows.Forms.TextBox()
        Me.TB_Kv = New System.Windows.Forms.TextBox()
        Me.CB_ForzeSismiche = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CB_TensioneGeostaticaIniziale = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CB_AcquaDelTerreno = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Check_ReimpostaSpostNulli = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Check_TensMedInterfacc = New System.Windows.Forms.CheckBox()
        Me.RB_SCP = New System.Windows.Forms.RadioButton()
        Me.RB_EstrapolazioneTensioniGauss = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.RB_CholeskySkyline = New System.Windows.Forms.RadioButton()
        Me.RB_GaussBandwith = New System.Windows.Forms.RadioButton()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RB_Assiialsimmetrico = New System.Windows.Forms.RadioButton()
        Me.RB_DeformazionePiana = New System.Windows.Forms.RadioButton()
        Me.RB_TensionePiana = New System.Windows.Forms.RadioButton()
        Me.B_Chiudi = New System.Windows.Forms.Button()
        Me.ProgressBarFrmAnalysis1 = New DalroDex.ProgressBarFrmAnalysis()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'B_Calcola
        '
        Me.B_Calcola.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.B_Calcola.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Calcola.Location = New System.Drawing.Point(498, 3)
        Me.B_Calcola.Name = "B_Calcola"
        Me.B_Calcola.Size = New System.Drawing.Size(100, 22)
        Me.B_Calcola.TabIndex = 0
        Me.B_Calcola.Tag = "L1149"
        Me.B_Calcola.Text = "Calcola"
        Me.B_Calcola.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBarFrmAnalysis1, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 2)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 52.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(713, 428)
        Me.TableLayoutPanel1.TabIndex = 1
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox5)
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Controls.Add(Me.GroupBox2)
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(707, 336)
        Me.Panel1.TabIndex = 5
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CB_FormeModali)
        Me.GroupBox5.Controls.Add(Me.fg)
        Me.GroupBox5.Controls.Add(Me.Label6)
        Me.GroupBox5.Controls.Add(Me.Label5)
        Me.GroupBox5.Controls.Add(Me.Label4)
        Me.GroupBox5.Controls.Add(Me.TB_Kh)
        Me.GroupBox5.Controls.Add(Me.TB_Kv)
        Me.GroupBox5.Controls.Add(Me.CB_ForzeSismiche)
        Me.GroupBox5.Controls.Add(Me.Label3)
        Me.GroupBox5.Location = New System.Drawing.Point(334, 114)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(364, 216)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Tag = "L27357"
        Me.GroupBox5.Text = "Forze sismiche"
        '
        'CB_FormeModali
        '
        Me.CB_FormeModali.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FormeModali.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_FormeModali.FormattingEnabled = True
        Me.CB_FormeModali.Location = New System.Drawing.Point(110, 1)
        Me.CB_FormeModali.Name = "CB_FormeModali"
        Me.CB_FormeModali.Size = New System.Drawing.Size(121, 21)
        Me.CB_FormeModali.TabIndex = 15
        '
        'fg
        '
        Me.fg.BackColor = System.Drawing.Color.White
        Me.fg.ColumnInfo = "4,1,0,0,0,95,Columns:"
        Me.fg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fg.Location = New System.Drawing.Point(6, 76)
        Me.fg.Name = "fg"
        Me.fg.Size = New System.Drawing.Size(352, 134)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 14
        Me.C1ThemeController1.SetTheme(Me.fg, "(none)")
        Me.fg.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 51)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(126, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Tag = "L7371"
        Me.Label6.Text = "Forme modali a seguire"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(277, 51)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 13)
        Me.Label5.TabIndex = 12
        Me.Label5.Tag = ""
        Me.Label5.Text = "Kv"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(183, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(23, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Tag = ""
        Me.Label4.Text = "Kh"
        '
        'TB_Kh
        '
        Me.TB_Kh.Location = New System.Drawing.Point(212, 48)
        Me.TB_Kh.Name = "TB_Kh"
        Me.TB_Kh.Size = New System.Drawing.Size(52, 22)
        Me.TB_Kh.TabIndex = 10
        '
        'TB_Kv
        '
        Me.TB_Kv.Location = New System.Drawing.Point(306, 48)
        Me.TB_Kv.Name = "TB_Kv"
        Me.TB_Kv.Size = New System.Drawing.Size(52, 22)
        Me.TB_Kv.TabIndex = 9
        '
        'CB_ForzeSismiche
        '
        Me.CB_ForzeSismiche.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_ForzeSismiche.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_ForzeSismiche.FormattingEnabled = True
        Me.CB_ForzeSismiche.Location = New System.Drawing.Point(237, 21)
        Me.CB_ForzeSismiche.Name = "CB_ForzeSismiche"
        Me.CB_ForzeSismiche.Size = New System.Drawing.Size(121, 21)
        Me.CB_ForzeSismiche.TabIndex = 8
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(142, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Tag = "L4259"
        Me.Label3.Text = "Valutazione forze sismiche"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CB_TensioneGeostaticaIniziale)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.CB_AcquaDelTerreno)
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.Check_ReimpostaSpostNulli)
        Me.GroupBox4.Location = New System.Drawing.Point(334, 9)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(364, 99)
        Me.GroupBox4.TabIndex = 4
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Tag = "L4415"
        Me.GroupBox4.Text = "Criteri non dello stage"
        '
        'CB_TensioneGeostaticaIniziale
        '
        Me.CB_TensioneGeostaticaIniziale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_TensioneGeostaticaIniziale.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_TensioneGeostaticaIniziale.FormattingEnabled = True
        Me.CB_TensioneGeostaticaIniziale.Location = New System.Drawing.Point(237, 47)
        Me.CB_TensioneGeostaticaIniziale.Name = "CB_TensioneGeostaticaIniziale"
        Me.CB_TensioneGeostaticaIniziale.Size = New System.Drawing.Size(121, 21)
        Me.CB_TensioneGeostaticaIniziale.TabIndex = 6
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(148, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Tag = "L4500"
        Me.Label2.Text = "Tensione Geostatica Iniziale"
        '
        'CB_AcquaDelTerreno
        '
        Me.CB_AcquaDelTerreno.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_AcquaDelTerreno.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_AcquaDelTerreno.FormattingEnabled = True
        Me.CB_AcquaDelTerreno.Location = New System.Drawing.Point(237, 20)
        Me.CB_AcquaDelTerreno.Name = "CB_AcquaDelTerreno"
        Me.CB_AcquaDelTerreno.Size = New System.Drawing.Size(121, 21)
        Me.CB_AcquaDelTerreno.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Tag = "L5463"
        Me.Label1.Text = "Valutazione peso dell'acqua del terreno"
        '
        'Check_ReimpostaSpostNulli
        '
        Me.Check_ReimpostaSpostNulli.AutoSize = True
        Me.Check_ReimpostaSpostNulli.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_ReimpostaSpostNulli.Location = New System.Drawing.Point(6, 75)
        Me.Check_ReimpostaSpostNulli.Name = "Check_ReimpostaSpostNulli"
        Me.Check_ReimpostaSpostNulli.Size = New System.Drawing.Size(178, 18)
        Me.Check_ReimpostaSpostNulli.TabIndex = 2
        Me.Check_ReimpostaSpostNulli.Tag = "L5602"
        Me.Check_ReimpostaSpostNulli.Text = "Reimposta spostamenti nulli"
        Me.Check_ReimpostaSpostNulli.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Check_TensMedInterfacc)
        Me.GroupBox3.Controls.Add(Me.RB_SCP)
        Me.GroupBox3.Controls.Add(Me.RB_EstrapolazioneTensioniGauss)
        Me.GroupBox3.Location = New System.Drawing.Point(9, 212)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(319, 112)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "L2922"
        Me.GroupBox3.Text = "Tensioni ridistribuite"
        '
        'Check_TensMedInterfacc
        '
        Me.Check_TensMedInterfacc.AutoSize = True
        Me.Check_TensMedInterfacc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_TensMedInterfacc.Location = New System.Drawing.Point(6, 69)
        Me.Check_TensMedInterfacc.Name = "Check_TensMedInterfacc"
        Me.Check_TensMedInterfacc.Size = New System.Drawing.Size(180, 18)
        Me.Check_TensMedInterfacc.TabIndex = 2
        Me.Check_TensMedInterfacc.Tag = "L3059"
        Me.Check_TensMedInterfacc.Text = "Tensioni medie all'interfaccia"
        Me.Check_TensMedInterfacc.UseVisualStyleBackColor = True
        '
        'RB_SCP
        '
        Me.RB_SCP.AutoSize = True
        Me.RB_SCP.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_SCP.Location = New System.Drawing.Point(6, 45)
        Me.RB_SCP.Name = "RB_SCP"
        Me.RB_SCP.Size = New System.Drawing.Size(259, 18)
        Me.RB_SCP.TabIndex = 1
        Me.RB_SCP.TabStop = True
        Me.RB_SCP.Tag = "L2094"
        Me.RB_SCP.Text = "Sforzi concentrati negli elementi discreti (SCP)"
        Me.RB_SCP.UseVisualStyleBackColor = True
        '
        'RB_EstrapolazioneTensioniGauss
        '
        Me.RB_EstrapolazioneTensioniGauss.AutoSize = True
        Me.RB_EstrapolazioneTensioniGauss.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_EstrapolazioneTensioniGauss.Location = New System.Drawing.Point(6, 21)
        Me.RB_EstrapolazioneTensioniGauss.Name = "RB_EstrapolazioneTensioniGauss"
        Me.RB_EstrapolazioneTensioniGauss.Size = New System.Drawing.Size(186, 18)
        Me.RB_EstrapolazioneTensioniGauss.TabIndex = 0
        Me.RB_EstrapolazioneTensioniGauss.TabStop = True
        Me.RB_EstrapolazioneTensioniGauss.Tag = "L2209"
        Me.RB_EstrapolazioneTensioniGauss.Text = "Estrapolazione tensioni di Gauss"
        Me.RB_EstrapolazioneTensioniGauss.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.RB_CholeskySkyline)
        Me.GroupBox2.Controls.Add(Me.RB_GaussBandwith)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 115)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(319, 91)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "L3610"
        Me.GroupBox2.Text = "Metodo di soluzione"
        '
        'RB_CholeskySkyline
        '
        Me.RB_CholeskySkyline.AutoSize = True
        Me.RB_CholeskySkyline.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_CholeskySkyline.Location = New System.Drawing.Point(6, 45)
        Me.RB_CholeskySkyline.Name = "RB_CholeskySkyline"
        Me.RB_CholeskySkyline.Size = New System.Drawing.Size(115, 18)
        Me.RB_CholeskySkyline.TabIndex = 4
        Me.RB_CholeskySkyline.TabStop = True
        Me.RB_CholeskySkyline.Tag = "L3145"
        Me.RB_CholeskySkyline.Text = "Cholesky Skyline"
        Me.RB_CholeskySkyline.UseVisualStyleBackColor = True
        '
        'RB_GaussBandwith
        '
        Me.RB_GaussBandwith.AutoSize = True
        Me.RB_GaussBandwith.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_GaussBandwith.Location = New System.Drawing.Point(6, 21)
        Me.RB_GaussBandwith.Name = "RB_GaussBandwith"
        Me.RB_GaussBandwith.Size = New System.Drawing.Size(115, 18)
        Me.RB_GaussBandwith.TabIndex = 3
        Me.RB_GaussBandwith.TabStop = True
        Me.RB_GaussBandwith.Tag = "L3307"
        Me.RB_GaussBandwith.Text = "Gauss Bandwidth"
        Me.RB_GaussBandwith.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RB_Assiialsimmetrico)
        Me.GroupBox1.Controls.Add(Me.RB_DeformazionePiana)
        Me.GroupBox1.Controls.Add(Me.RB_TensionePiana)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 9)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(319, 100)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "L3375"
        Me.GroupBox1.Text = "Stato"
        '
        'RB_Assiialsimmetrico
        '
        Me.RB_Assiialsimmetrico.AutoSize = True
        Me.RB_Assiialsimmetrico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Assiialsimmetrico.Location = New System.Drawing.Point(6, 69)
        Me.RB_Assiialsimmetrico.Name = "RB_Assiialsimmetrico"
        Me.RB_Assiialsimmetrico.Size = New System.Drawing.Size(115, 18)
        Me.RB_Assiialsimmetrico.TabIndex = 2
        Me.RB_Assiialsimmetrico.TabStop = True
        Me.RB_Assiialsimmetrico.Tag = "L749"
        Me.RB_Assiialsimmetrico.Text = "Assialsimmetrico"
        Me.RB_Assiialsimmetrico.UseVisualStyleBackColor = True
        '
        'RB_DeformazionePiana
        '
        Me.RB_DeformazionePiana.AutoSize = True
        Me.RB_DeformazionePiana.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_DeformazionePiana.Location = New System.Drawing.Point(6, 45)
        Me.RB_DeformazionePiana.Name = "RB_DeformazionePiana"
        Me.RB_DeformazionePiana.Size = New System.Drawing.Size(135, 18)
        Me.RB_DeformazionePiana.TabIndex = 1
        Me.RB_DeformazionePiana.TabStop = True
        Me.RB_DeformazionePiana.Tag = "L820"
        Me.RB_DeformazionePiana.Text = "Deformazione Piana"
        Me.RB_DeformazionePiana.UseVisualStyleBackColor = True
        '
        'RB_TensionePiana
        '
        Me.RB_TensionePiana.AutoSize = True
        Me.RB_TensionePiana.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_TensionePiana.Location = New System.Drawing.Point(6, 21)
        Me.RB_TensionePiana.Name = "RB_TensionePiana"
        Me.RB_TensionePiana.Size = New System.Drawing.Size(109, 18)
        Me.RB_TensionePiana.TabIndex = 0
        Me.RB_TensionePiana.TabStop = True
        Me.RB_TensionePiana.Tag = "L1119"
        Me.RB_TensionePiana.Text = "Tensione Piana"
        Me.RB_TensionePiana.UseVisualStyleBackColor = True
        '
        'B_Chiudi
        '
        Me.B_Chiudi.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.B_Chiudi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Chiudi.Location = New System.Drawing.Point(604, 3)
        Me.B_Chiudi.Name = "B_Chiudi"
        Me.B_Chiudi.Size = New System.Drawing.Size(100, 22)
        Me.B_Chiudi.TabIndex = 1
        Me.B_Chiudi.Tag = "L15249"
        Me.B_Chiudi.Text = "Chiudi"
        Me.C1ThemeController1.SetTheme(Me.B_Chiudi, "(none)")
        Me.B_Chiudi.UseVisualStyleBackColor = True
        '
        'ProgressBarFrmAnalysis1
        '
        Me.ProgressBarFrmAnalysis1.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBarFrmAnalysis1.Location = New System.Drawing.Point(3, 345)
        Me.ProgressBarFrmAnalysis1.Name = "ProgressBarFrmAnalysis1"
        Me.ProgressBarFrmAnalysis1.Size = New System.Drawing.Size(707, 46)
        Me.ProgressBarFrmAnalysis1.TabIndex = 6
        '
        'Timer1
        '
        Me.Timer1.Interval = 20
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.B_Chiudi)
        Me.FlowLayoutPanel1.Controls.Add(Me.B_Calcola)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 397)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(707, 28)
        Me.FlowLayoutPanel1.TabIndex = 7
        Me.C1ThemeController1.SetTheme(Me.FlowLayoutPanel1, "(none)")
        '
        'Form_AnalisiLineare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(713, 428)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_AnalisiLineare"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "L14673"
        Me.Text = "Risolutore"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents B_Calcola As Button
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents RB_Assiialsimmetrico As RadioButton
    Friend WithEvents RB_DeformazionePiana As RadioButton
    Friend WithEvents RB_TensionePiana As RadioButton
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents RB_CholeskySkyline As RadioButton
    Friend WithEvents RB_GaussBandwith As RadioButton
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents RB_SCP As RadioButton
    Friend WithEvents RB_EstrapolazioneTensioniGauss As RadioButton
    Friend WithEvents Check_TensMedInterfacc As CheckBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Check_ReimpostaSpostNulli As CheckBox
    Friend WithEvents CB_TensioneGeostaticaIniziale As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents CB_AcquaDelTerreno As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents CB_ForzeSismiche As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents TB_Kh As TextBox
    Friend WithEvents TB_Kv As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents fg As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents CB_FormeModali As ComboBox
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents ProgressBarFrmAnalysis1 As ProgressBarFrmAnalysis
    Friend WithEvents Timer1 As Timer
    Friend WithEvents B_Chiudi As Button
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
End Class
