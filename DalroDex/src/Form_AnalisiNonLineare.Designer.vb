<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_AnalisiNonLineare
    Inherits Form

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_AnalisiNonLineare))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CB_FattoreSicurezza = New System.Windows.Forms.ComboBox()
        Me.Radio_AnalisiFattSicurezza = New System.Windows.Forms.RadioButton()
        Me.Radio_AnalisiCapPortante = New System.Windows.Forms.RadioButton()
        Me.Radio_FaseCostruzione = New System.Windows.Forms.RadioButton()
        Me.CB_ControlloAnalisi = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TB_IncrCarico = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TB_MaxNumIteraz = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TB_TollConverg = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TB_MaxNumPassi = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TB_FattSicIniz = New System.Windows.Forms.TextBox()
        Me.Check_AggiustAutomFattCarico = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TB_NIterazDesiderato = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Check_TensMedInterfacc = New System.Windows.Forms.CheckBox()
        Me.RB_SCP = New System.Windows.Forms.RadioButton()
        Me.RB_EstrapolazioneTensioniGauss = New System.Windows.Forms.RadioButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CB_MohrCoulomb = New System.Windows.Forms.ComboBox()
        Me.TB_MaxNPassoPlastico = New System.Windows.Forms.TextBox()
        Me.CB_VonMisses = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TB_TollErrore = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CB_RigidTangente = New System.Windows.Forms.ComboBox()
        Me.Radio_RigidTangente = New System.Windows.Forms.RadioButton()
        Me.Radio_MetodoDefViscoplastica = New System.Windows.Forms.RadioButton()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.CB_TensioneGeostaticaIniziale = New System.Windows.Forms.ComboBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.CB_AcquaDelTerreno = New System.Windows.Forms.ComboBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CB_FaseIniziale = New System.Windows.Forms.ComboBox()
        Me.CB_ReimpostaSpostamentiNulli = New System.Windows.Forms.CheckBox()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.CB_FormeModali = New System.Windows.Forms.ComboBox()
        Me.fg = New C1.Win.FlexGrid.C1FlexGrid()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TB_Kh = New System.Windows.Forms.TextBox()
        Me.TB_Kv = New System.Windows.Forms.TextBox()
        Me.CB_ForzeSismiche = New System.Windows.Forms.ComboBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.B_Chiudi = New System.Windows.Forms.Button()
        Me.B_Calcola = New System.Windows.Forms.Button()
        Me.ProgressBarFrmAnalysis1 = New DalroDex.ProgressBarFrmAnalysis()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.FlowLayoutPanel1.SuspendLayout()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CB_FattoreSicurezza)
        Me.GroupBox1.Controls.Add(Me.Radio_AnalisiFattSicurezza)
        Me.GroupBox1.Controls.Add(Me.Radio_AnalisiCapPortante)
        Me.GroupBox1.Controls.Add(Me.Radio_FaseCostruzione)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(424, 94)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "783"
        Me.GroupBox1.Text = "Tipo analisi"
        '
        'CB_FattoreSicurezza
        '
        Me.CB_FattoreSicurezza.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FattoreSicurezza.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_FattoreSicurezza.FormattingEnabled = True
        Me.CB_FattoreSicurezza.Location = New System.Drawing.Point(297, 64)
        Me.CB_FattoreSicurezza.Name = "CB_FattoreSicurezza"
        Me.CB_FattoreSicurezza.Size = New System.Drawing.Size(121, 21)
        Me.CB_FattoreSicurezza.TabIndex = 6
        '
        'Radio_AnalisiFattSicurezza
        '
        Me.Radio_AnalisiFattSicurezza.AutoSize = True
        Me.Radio_AnalisiFattSicurezza.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_AnalisiFattSicurezza.Location = New System.Drawing.Point(6, 65)
        Me.Radio_AnalisiFattSicurezza.Name = "Radio_AnalisiFattSicurezza"
        Me.Radio_AnalisiFattSicurezza.Size = New System.Drawing.Size(187, 18)
        Me.Radio_AnalisiFattSicurezza.TabIndex = 2
        Me.Radio_AnalisiFattSicurezza.TabStop = True
        Me.Radio_AnalisiFattSicurezza.Tag = "522"
        Me.Radio_AnalisiFattSicurezza.Text = "Analisi con fattore di sicurezza"
        Me.Radio_AnalisiFattSicurezza.UseVisualStyleBackColor = True
        '
        'Radio_AnalisiCapPortante
        '
        Me.Radio_AnalisiCapPortante.AutoSize = True
        Me.Radio_AnalisiCapPortante.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_AnalisiCapPortante.Location = New System.Drawing.Point(6, 42)
        Me.Radio_AnalisiCapPortante.Name = "Radio_AnalisiCapPortante"
        Me.Radio_AnalisiCapPortante.Size = New System.Drawing.Size(171, 18)
        Me.Radio_AnalisiCapPortante.TabIndex = 1
        Me.Radio_AnalisiCapPortante.TabStop = True
        Me.Radio_AnalisiCapPortante.Tag = "551"
        Me.Radio_AnalisiCapPortante.Text = "Analisi per capacità portante"
        Me.Radio_AnalisiCapPortante.UseVisualStyleBackColor = True
        '
        'Radio_FaseCostruzione
        '
        Me.Radio_FaseCostruzione.AutoSize = True
        Me.Radio_FaseCostruzione.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_FaseCostruzione.Location = New System.Drawing.Point(6, 19)
        Me.Radio_FaseCostruzione.Name = "Radio_FaseCostruzione"
        Me.Radio_FaseCostruzione.Size = New System.Drawing.Size(130, 18)
        Me.Radio_FaseCostruzione.TabIndex = 0
        Me.Radio_FaseCostruzione.TabStop = True
        Me.Radio_FaseCostruzione.Tag = "514"
        Me.Radio_FaseCostruzione.Text = "Analisi fase-costruzione"
        Me.Radio_FaseCostruzione.UseVisualStyleBackColor = True
        '
        'CB_ControlloAnalisi
        '
        Me.CB_ControlloAnalisi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_ControlloAnalisi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_ControlloAnalisi.FormattingEnabled = True
        Me.CB_ControlloAnalisi.Location = New System.Drawing.Point(305, 108)
        Me.CB_ControlloAnalisi.Name = "CB_ControlloAnalisi"
        Me.CB_ControlloAnalisi.Size = New System.Drawing.Size(121, 21)
        Me.CB_ControlloAnalisi.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 111)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(92, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Tag = "941"
        Me.Label1.Text = "Controllo Analisi"
        '
        'TB_IncrCarico
        '
        Me.TB_IncrCarico.Location = New System.Drawing.Point(332, 8)
        Me.TB_IncrCarico.Name = "TB_IncrCarico"
        Me.TB_IncrCarico.Size = New System.Drawing.Size(100, 22)
        Me.TB_IncrCarico.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(107, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Tag = "1074"
        Me.Label3.Text = "Incremento di carico"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 39)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(159, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Tag = "851"
        Me.Label4.Text = "Massimo numero iterazioni"
        '
        'TB_MaxNumIteraz
        '
        Me.TB_MaxNumIteraz.Location = New System.Drawing.Point(332, 36)
        Me.TB_MaxNumIteraz.Name = "TB_MaxNumIteraz"
        Me.TB_MaxNumIteraz.Size = New System.Drawing.Size(100, 22)
        Me.TB_MaxNumIteraz.TabIndex = 8
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(8, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(154, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Tag = "835"
        Me.Label5.Text = "Tolleranza di convergenza"
        '
        'TB_TollConverg
        '
        Me.TB_TollConverg.Location = New System.Drawing.Point(332, 64)
        Me.TB_TollConverg.Name = "TB_TollConverg"
        Me.TB_TollConverg.Size = New System.Drawing.Size(100, 22)
        Me.TB_TollConverg.TabIndex = 10
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(8, 95)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(137, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Tag = "864"
        Me.Label6.Text = "Massimo numero di passi"
        '
        'TB_MaxNumPassi
        '
        Me.TB_MaxNumPassi.Location = New System.Drawing.Point(332, 92)
        Me.TB_MaxNumPassi.Name = "TB_MaxNumPassi"
        Me.TB_MaxNumPassi.Size = New System.Drawing.Size(100, 22)
        Me.TB_MaxNumPassi.TabIndex = 12
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 123)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(145, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Tag = "860"
        Me.Label7.Text = "fattore di sicurezza iniziale"
        '
        'TB_FattSicIniz
        '
        Me.TB_FattSicIniz.Location = New System.Drawing.Point(332, 120)
        Me.TB_FattSicIniz.Name = "TB_FattSicIniz"
        Me.TB_FattSicIniz.Size = New System.Drawing.Size(100, 22)
        Me.TB_FattSicIniz.TabIndex = 14
        '
        'Check_AggiustAutomFattCarico
        '
        Me.Check_AggiustAutomFattCarico.AutoSize = True
        Me.Check_AggiustAutomFattCarico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_AggiustAutomFattCarico.Location = New System.Drawing.Point(8, 151)
        Me.Check_AggiustAutomFattCarico.Name = "Check_AggiustAutomFattCarico"
        Me.Check_AggiustAutomFattCarico.Size = New System.Drawing.Size(275, 18)
        Me.Check_AggiustAutomFattCarico.TabIndex = 7
        Me.Check_AggiustAutomFattCarico.Tag = "813"
        Me.Check_AggiustAutomFattCarico.Text = "Aggiustamento automatico fattore di carico"
        Me.Check_AggiustAutomFattCarico.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 181)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(170, 13)
        Me.Label8.TabIndex = 17
        Me.Label8.Tag = "1252"
        Me.Label8.Text = "numero di iterazioni desiderato"
        '
        'TB_NIterazDesiderato
        '
        Me.TB_NIterazDesiderato.Location = New System.Drawing.Point(332, 178)
        Me.TB_NIterazDesiderato.Name = "TB_NIterazDesiderato"
        Me.TB_NIterazDesiderato.Size = New System.Drawing.Size(100, 22)
        Me.TB_NIterazDesiderato.TabIndex = 16
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(3, 3)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(450, 260)
        Me.TabControl1.TabIndex = 7
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.CB_ControlloAnalisi)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage1.Size = New System.Drawing.Size(442, 234)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "782"
        Me.TabPage1.Text = "Tipo analisi"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Check_TensMedInterfacc)
        Me.GroupBox3.Controls.Add(Me.RB_SCP)
        Me.GroupBox3.Controls.Add(Me.RB_EstrapolazioneTensioniGauss)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 135)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(424, 96)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = "371"
        Me.GroupBox3.Text = "Stress recovery"
        '
        'Check_TensMedInterfacc
        '
        Me.Check_TensMedInterfacc.AutoSize = True
        Me.Check_TensMedInterfacc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_TensMedInterfacc.Location = New System.Drawing.Point(6, 69)
        Me.Check_TensMedInterfacc.Name = "Check_TensMedInterfacc"
        Me.Check_TensMedInterfacc.Size = New System.Drawing.Size(180, 18)
        Me.Check_TensMedInterfacc.TabIndex = 2
        Me.Check_TensMedInterfacc.Tag = "1921"
        Me.Check_TensMedInterfacc.Text = "Tensioni medie di interfaccia"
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
        Me.RB_SCP.Tag = "1860"
        Me.RB_SCP.Text = "Stressrecovery con sottostrutture di calcolo"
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
        Me.RB_EstrapolazioneTensioniGauss.Tag = "11631"
        Me.RB_EstrapolazioneTensioniGauss.Text = "Estrapolazione tensioni di Gauss"
        Me.RB_EstrapolazioneTensioniGauss.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.TB_IncrCarico)
        Me.TabPage2.Controls.Add(Me.TB_NIterazDesiderato)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Check_AggiustAutomFattCarico)
        Me.TabPage2.Controls.Add(Me.TB_MaxNumIteraz)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.TB_FattSicIniz)
        Me.TabPage2.Controls.Add(Me.TB_TollConverg)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.TB_MaxNumPassi)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage2.Size = New System.Drawing.Size(442, 232)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Tag = "838"
        Me.TabPage2.Text = "Parametri analisi"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage3.Size = New System.Drawing.Size(442, 232)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Tag = "859"
        Me.TabPage3.Text = "Rigidezza/Legami costitutivi"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.Label12)
        Me.GroupBox4.Controls.Add(Me.CB_MohrCoulomb)
        Me.GroupBox4.Controls.Add(Me.TB_MaxNPassoPlastico)
        Me.GroupBox4.Controls.Add(Me.CB_VonMisses)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Controls.Add(Me.TB_TollErrore)
        Me.GroupBox4.Location = New System.Drawing.Point(8, 89)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(426, 137)
        Me.GroupBox4.TabIndex = 22
        Me.GroupBox4.TabStop = False
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(86, 13)
        Me.Label9.TabIndex = 6
        Me.Label9.Tag = "867"
        Me.Label9.Text = "Mohr Coulomb"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 106)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(234, 13)
        Me.Label12.TabIndex = 21
        Me.Label12.Tag = "1276"
        Me.Label12.Text = "Massimo numero iterazioni passo plastico"
        '
        'CB_MohrCoulomb
        '
        Me.CB_MohrCoulomb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_MohrCoulomb.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_MohrCoulomb.FormattingEnabled = True
        Me.CB_MohrCoulomb.Location = New System.Drawing.Point(297, 21)
        Me.CB_MohrCoulomb.Name = "CB_MohrCoulomb"
        Me.CB_MohrCoulomb.Size = New System.Drawing.Size(121, 21)
        Me.CB_MohrCoulomb.TabIndex = 5
        '
        'TB_MaxNPassoPlastico
        '
        Me.TB_MaxNPassoPlastico.Location = New System.Drawing.Point(318, 103)
        Me.TB_MaxNPassoPlastico.Name = "TB_MaxNPassoPlastico"
        Me.TB_MaxNPassoPlastico.Size = New System.Drawing.Size(100, 22)
        Me.TB_MaxNPassoPlastico.TabIndex = 20
        '
        'CB_VonMisses
        '
        Me.CB_VonMisses.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_VonMisses.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_VonMisses.FormattingEnabled = True
        Me.CB_VonMisses.Location = New System.Drawing.Point(297, 48)
        Me.CB_VonMisses.Name = "CB_VonMisses"
        Me.CB_VonMisses.Size = New System.Drawing.Size(121, 21)
        Me.CB_VonMisses.TabIndex = 7
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 78)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(93, 13)
        Me.Label11.TabIndex = 19
        Me.Label11.Tag = "1275"
        Me.Label11.Text = "Tolleranza errore"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 51)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 13)
        Me.Label10.TabIndex = 8
        Me.Label10.Tag = "878"
        Me.Label10.Text = "Von Misses"
        '
        'TB_TollErrore
        '
        Me.TB_TollErrore.Location = New System.Drawing.Point(318, 75)
        Me.TB_TollErrore.Name = "TB_TollErrore"
        Me.TB_TollErrore.Size = New System.Drawing.Size(100, 22)
        Me.TB_TollErrore.TabIndex = 18
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CB_RigidTangente)
        Me.GroupBox2.Controls.Add(Me.Radio_RigidTangente)
        Me.GroupBox2.Controls.Add(Me.Radio_MetodoDefViscoplastica)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(426, 75)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "980"
        Me.GroupBox2.Text = "Aggiornamento della matrice di rigidezza"
        '
        'CB_RigidTangente
        '
        Me.CB_RigidTangente.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_RigidTangente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_RigidTangente.FormattingEnabled = True
        Me.CB_RigidTangente.Location = New System.Drawing.Point(297, 44)
        Me.CB_RigidTangente.Name = "CB_RigidTangente"
        Me.CB_RigidTangente.Size = New System.Drawing.Size(121, 21)
        Me.CB_RigidTangente.TabIndex = 22
        '
        'Radio_RigidTangente
        '
        Me.Radio_RigidTangente.AutoSize = True
        Me.Radio_RigidTangente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_RigidTangente.Location = New System.Drawing.Point(6, 45)
        Me.Radio_RigidTangente.Name = "Radio_RigidTangente"
        Me.Radio_RigidTangente.Size = New System.Drawing.Size(130, 18)
        Me.Radio_RigidTangente.TabIndex = 2
        Me.Radio_RigidTangente.TabStop = True
        Me.Radio_RigidTangente.Tag = "1037"
        Me.Radio_RigidTangente.Text = "Rigidezza tangente"
        Me.Radio_RigidTangente.UseVisualStyleBackColor = True
        '
        'Radio_MetodoDefViscoplastica
        '
        Me.Radio_MetodoDefViscoplastica.AutoSize = True
        Me.Radio_MetodoDefViscoplastica.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Radio_MetodoDefViscoplastica.Location = New System.Drawing.Point(6, 21)
        Me.Radio_MetodoDefViscoplastica.Name = "Radio_MetodoDefViscoplastica"
        Me.Radio_MetodoDefViscoplastica.Size = New System.Drawing.Size(315, 18)
        Me.Radio_MetodoDefViscoplastica.TabIndex = 1
        Me.Radio_MetodoDefViscoplastica.TabStop = True
        Me.Radio_MetodoDefViscoplastica.Tag = "1033"
        Me.Radio_MetodoDefViscoplastica.Text = "Metodo di deformazione viscoplastico"
        Me.Radio_MetodoDefViscoplastica.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.CB_TensioneGeostaticaIniziale)
        Me.TabPage4.Controls.Add(Me.Label18)
        Me.TabPage4.Controls.Add(Me.CB_AcquaDelTerreno)
        Me.TabPage4.Controls.Add(Me.Label19)
        Me.TabPage4.Controls.Add(Me.Label13)
        Me.TabPage4.Controls.Add(Me.CB_FaseIniziale)
        Me.TabPage4.Controls.Add(Me.CB_ReimpostaSpostamentiNulli)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage4.Size = New System.Drawing.Size(442, 234)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Tag = "879"
        Me.TabPage4.Text = "Specifiche opzionali"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'CB_TensioneGeostaticaIniziale
        '
        Me.CB_TensioneGeostaticaIniziale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_TensioneGeostaticaIniziale.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_TensioneGeostaticaIniziale.FormattingEnabled = True
        Me.CB_TensioneGeostaticaIniziale.Location = New System.Drawing.Point(311, 35)
        Me.CB_TensioneGeostaticaIniziale.Name = "CB_TensioneGeostaticaIniziale"
        Me.CB_TensioneGeostaticaIniziale.Size = New System.Drawing.Size(121, 21)
        Me.CB_TensioneGeostaticaIniziale.TabIndex = 14
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 38)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(148, 13)
        Me.Label18.TabIndex = 13
        Me.Label18.Tag = "1317"
        Me.Label18.Text = "Tensione geostatica iniziale"
        '
        'CB_AcquaDelTerreno
        '
        Me.CB_AcquaDelTerreno.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_AcquaDelTerreno.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_AcquaDelTerreno.FormattingEnabled = True
        Me.CB_AcquaDelTerreno.Location = New System.Drawing.Point(311, 8)
        Me.CB_AcquaDelTerreno.Name = "CB_AcquaDelTerreno"
        Me.CB_AcquaDelTerreno.Size = New System.Drawing.Size(121, 21)
        Me.CB_AcquaDelTerreno.TabIndex = 12
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(8, 11)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(192, 13)
        Me.Label19.TabIndex = 11
        Me.Label19.Tag = "1316"
        Me.Label19.Text = "Acqua del terreno si comporta come"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(8, 87)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(86, 13)
        Me.Label13.TabIndex = 10
        Me.Label13.Tag = "1181"
        Me.Label13.Text = "Fase iniziale"
        '
        'CB_FaseIniziale
        '
        Me.CB_FaseIniziale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FaseIniziale.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_FaseIniziale.FormattingEnabled = True
        Me.CB_FaseIniziale.Location = New System.Drawing.Point(311, 84)
        Me.CB_FaseIniziale.Name = "CB_FaseIniziale"
        Me.CB_FaseIniziale.Size = New System.Drawing.Size(121, 21)
        Me.CB_FaseIniziale.TabIndex = 9
        '
        'CB_ReimpostaSpostamentiNulli
        '
        Me.CB_ReimpostaSpostamentiNulli.AutoSize = True
        Me.CB_ReimpostaSpostamentiNulli.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_ReimpostaSpostamentiNulli.Location = New System.Drawing.Point(8, 61)
        Me.CB_ReimpostaSpostamentiNulli.Name = "CB_ReimpostaSpostamentiNulli"
        Me.CB_ReimpostaSpostamentiNulli.Size = New System.Drawing.Size(178, 18)
        Me.CB_ReimpostaSpostamentiNulli.TabIndex = 8
        Me.CB_ReimpostaSpostamentiNulli.Tag = "744"
        Me.CB_ReimpostaSpostamentiNulli.Text = "Reimposta spostamenti nulli"
        Me.CB_ReimpostaSpostamentiNulli.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.CB_FormeModali)
        Me.TabPage5.Controls.Add(Me.fg)
        Me.TabPage5.Controls.Add(Me.Label14)
        Me.TabPage5.Controls.Add(Me.Label15)
        Me.TabPage5.Controls.Add(Me.Label16)
        Me.TabPage5.Controls.Add(Me.TB_Kh)
        Me.TabPage5.Controls.Add(Me.TB_Kv)
        Me.TabPage5.Controls.Add(Me.CB_ForzeSismiche)
        Me.TabPage5.Controls.Add(Me.Label17)
        Me.TabPage5.Location = New System.Drawing.Point(4, 24)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPage5.Size = New System.Drawing.Size(442, 232)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Tag = "881"
        Me.TabPage5.Text = "Analisi sismica"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'CB_FormeModali
        '
        Me.CB_FormeModali.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_FormeModali.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_FormeModali.FormattingEnabled = True
        Me.CB_FormeModali.Location = New System.Drawing.Point(140, 35)
        Me.CB_FormeModali.Name = "CB_FormeModali"
        Me.CB_FormeModali.Size = New System.Drawing.Size(121, 21)
        Me.CB_FormeModali.TabIndex = 24
        '
        'fg
        '
        Me.fg.BackColor = System.Drawing.Color.White
        Me.fg.ColumnInfo = resources.GetString("fg.ColumnInfo")
        Me.fg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer), CType(CType(68, Byte), Integer))
        Me.fg.Location = New System.Drawing.Point(8, 63)
        Me.fg.Name = "fg"
        Me.fg.Size = New System.Drawing.Size(424, 163)
        Me.fg.StyleInfo = resources.GetString("fg.StyleInfo")
        Me.fg.TabIndex = 23
        Me.C1ThemeController1.SetTheme(Me.fg, "VS2013Blue")
        Me.fg.Tree.LineColor = System.Drawing.Color.FromArgb(CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer), CType(CType(153, Byte), Integer))
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 38)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(126, 13)
        Me.Label14.TabIndex = 22
        Me.Label14.Tag = "1073"
        Me.Label14.Text = "Coefficente Sismico Base"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(351, 38)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(21, 13)
        Me.Label15.TabIndex = 21
        Me.Label15.Tag = ""
        Me.Label15.Text = "Kv"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(257, 38)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(23, 13)
        Me.Label16.TabIndex = 20
        Me.Label16.Tag = ""
        Me.Label16.Text = "Kh"
        '
        'TB_Kh
        '
        Me.TB_Kh.Location = New System.Drawing.Point(286, 35)
        Me.TB_Kh.Name = "TB_Kh"
        Me.TB_Kh.Size = New System.Drawing.Size(52, 22)
        Me.TB_Kh.TabIndex = 19
        '
        'TB_Kv
        '
        Me.TB_Kv.Location = New System.Drawing.Point(380, 35)
        Me.TB_Kv.Name = "TB_Kv"
        Me.TB_Kv.Size = New System.Drawing.Size(52, 22)
        Me.TB_Kv.TabIndex = 18
        '
        'CB_ForzeSismiche
        '
        Me.CB_ForzeSismiche.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_ForzeSismiche.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_ForzeSismiche.FormattingEnabled = True
        Me.CB_ForzeSismiche.Location = New System.Drawing.Point(311, 8)
        Me.CB_ForzeSismiche.Name = "CB_ForzeSismiche"
        Me.CB_ForzeSismiche.Size = New System.Drawing.Size(121, 21)
        Me.CB_ForzeSismiche.TabIndex = 17
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(8, 11)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(142, 13)
        Me.Label17.TabIndex = 16
        Me.Label17.Tag = "1129"
        Me.Label17.Text = "Valutazione forze sismiche"
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 1
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.FlowLayoutPanel1, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TabControl1, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.ProgressBarFrmAnalysis1, 0, 1)
        Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 3
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 53.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 34.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(456, 353)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.Controls.Add(Me.B_Chiudi)
        Me.FlowLayoutPanel1.Controls.Add(Me.B_Calcola)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(3, 322)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(450, 28)
        Me.FlowLayoutPanel1.TabIndex = 10
        Me.C1ThemeController1.SetTheme(Me.FlowLayoutPanel1, "(解决方案默认值)")
        '
        'B_Chiudi
        '
        Me.B_Chiudi.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.B_Chiudi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Chiudi.Location = New System.Drawing.Point(347, 3)
        Me.B_Chiudi.Name = "B_Chiudi"
        Me.B_Chiudi.Size = New System.Drawing.Size(100, 22)
        Me.B_Chiudi.TabIndex = 1
        Me.B_Chiudi.Tag = "1011"
        Me.B_Chiudi.Text = "Chiudi"
        Me.C1ThemeController1.SetTheme(Me.B_Chiudi, "(解决方案默认值)")
        Me.B_Chiudi.UseVisualStyleBackColor = True
        '
        'B_Calcola
        '
        Me.B_Calcola.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.B_Calcola.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Calcola.Location = New System.Drawing.Point(241, 3)
        Me.B_Calcola.Name = "B_Calcola"
        Me.B_Calcola.Size = New System.Drawing.Size(100, 22)
        Me.B_Calcola.TabIndex = 0
        Me.B_Calcola.Tag = "908"
        Me.B_Calcola.Text = "Calcola"
        Me.B_Calcola.UseVisualStyleBackColor = True
        '
        'ProgressBarFrmAnalysis1
        '
        Me.ProgressBarFrmAnalysis1.Location = New System.Drawing.Point(3, 269)
        Me.ProgressBarFrmAnalysis1.Name = "ProgressBarFrmAnalysis1"
        Me.ProgressBarFrmAnalysis1.Size = New System.Drawing.Size(450, 46)
        Me.ProgressBarFrmAnalysis1.TabIndex = 9
        '
        'Timer1
        '
        '
        'Form_AnalisiNonLineare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(456, 353)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font(df.sf(53797), 8.25!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_AnalisiNonLineare"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "775"
        Me.Text = "Analisi statica non lineare"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        CType(Me.fg, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.ResumeLayout(False)
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents Radio_AnalisiFattSicurezza As RadioButton
    Friend WithEvents Radio_AnalisiCapPortante As RadioButton
    Friend WithEvents Radio_FaseCostruzione As RadioButton
    Friend WithEvents CB_ControlloAnalisi As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents TB_TollConverg As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents TB_MaxNumIteraz As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TB_IncrCarico As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TB_MaxNumPassi As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TB_FattSicIniz As TextBox
    Friend WithEvents Check_AggiustAutomFattCarico As CheckBox
    Friend WithEvents Label8 As Label
    Friend WithEvents TB_NIterazDesiderato As TextBox
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents Label12 As Label
    Friend WithEvents TB_MaxNPassoPlastico As TextBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TB_TollErrore As TextBox
    Friend WithEvents Label10 As Label
    Friend WithEvents CB_VonMisses As ComboBox
    Friend WithEvents Label9 As Label
    Friend WithEvents CB_MohrCoulomb As ComboBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Radio_RigidTangente As RadioButton
    Friend WithEvents Radio_MetodoDefViscoplastica As RadioButton
    Friend WithEvents Label13 As Label
    Friend WithEvents CB_FaseIniziale As ComboBox
    Friend WithEvents CB_ReimpostaSpostamentiNulli As CheckBox
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents CB_FattoreSicurezza As ComboBox
    Friend WithEvents CB_RigidTangente As ComboBox
    Friend WithEvents CB_FormeModali As ComboBox
    Friend WithEvents fg As C1.Win.FlexGrid.C1FlexGrid
    Friend WithEvents Label14 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label16 As Label
    Friend WithEvents TB_Kh As TextBox
    Friend WithEvents TB_Kv As TextBox
    Friend WithEvents CB_ForzeSismiche As ComboBox
    Friend WithEvents Label17 As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Friend WithEvents CB_TensioneGeostaticaIniziale As ComboBox
    Friend WithEvents Label18 As Label
    Friend WithEvents CB_AcquaDelTerreno As ComboBox
    Friend WithEvents Label19 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Check_TensMedInterfacc As CheckBox
    Friend WithEvents RB_SCP As RadioButton
    Friend WithEvents RB_EstrapolazioneTensioniGauss As RadioButton
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents ProgressBarFrmAnalysis1 As ProgressBarFrmAnalysis
    Friend WithEvents Timer1 As Timer
    Friend WithEvents FlowLayoutPanel1 As FlowLayoutPanel
    Friend WithEvents B_Chiudi As Button
    Friend WithEvents B_Calcola As Button
End Class
