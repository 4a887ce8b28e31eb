<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Partial Class Form_AnalisiRispostaSismica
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
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CB_MaterialeBedrock = New System.Windows.Forms.ComboBox()
        Me.TB_TolleranzaAnalisiSismica = New System.Windows.Forms.TextBox()
        Me.CB_TipoAnalisi = New System.Windows.Forms.ComboBox()
        Me.GB_InputSismico = New System.Windows.Forms.GroupBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.RB_MetodoMassaAddizionale = New System.Windows.Forms.RadioButton()
        Me.RB_ForzeEquivalenti = New System.Windows.Forms.RadioButton()
        Me.TB_PenalitMassa = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Check_ReazSupporti = New System.Windows.Forms.CheckBox()
        Me.GB_Integrazione = New System.Windows.Forms.GroupBox()
        Me.TB_Gamma = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TB_Beta = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Check_SpostVelRelativi = New System.Windows.Forms.CheckBox()
        Me.GB_ParametriAnalisiNonLineare = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TB_Theta = New System.Windows.Forms.TextBox()
        Me.TB_RigidezzaRayleigh = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TB_MassaRayleigh = New System.Windows.Forms.TextBox()
        Me.Check_SenzaSpostRigidi = New System.Windows.Forms.CheckBox()
        Me.GB_MatriceMassa = New System.Windows.Forms.GroupBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.RB_Consistente = New System.Windows.Forms.RadioButton()
        Me.RB_Puntuale = New System.Windows.Forms.RadioButton()
        Me.TB_nIterMatriceMassa = New System.Windows.Forms.TextBox()
        Me.TB_TolleranzaMatriceMassa = New System.Windows.Forms.TextBox()
        Me.GB_AnalisiSismica = New System.Windows.Forms.GroupBox()
        Me.Check_AggiornaFrequenza = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TB_CoefRidDef = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TB_nIterAnalisiSismica = New System.Windows.Forms.TextBox()
        Me.TB_nSmorz = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CB_Smorzamento = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.B_Calcola = New System.Windows.Forms.Button()
        Me.PB_ProTimeHistory = New DalroDex.CustomProgressBar()
        Me.PB_ProModalAnalysis = New DalroDex.CustomProgressBar()
        Me.PB_ProEarthquake = New DalroDex.CustomProgressBar()
        Me.PB_ProStage = New DalroDex.CustomProgressBar()
        Me.PB_ProIteration = New DalroDex.CustomProgressBar()
        Me.PB_ProModalAnalysis2 = New DalroDex.CustomProgressBar()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.B_Chiudi = New System.Windows.Forms.Button()
        Me.GB_InputSismico.SuspendLayout()
        Me.GB_Integrazione.SuspendLayout()
        Me.GB_ParametriAnalisiNonLineare.SuspendLayout()
        Me.GB_MatriceMassa.SuspendLayout()
        Me.GB_AnalisiSismica.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(66, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "_Materiale"
        Me.Label1.Text = "Materiale:"
        '
        'CB_MaterialeBedrock
        '
        Me.CB_MaterialeBedrock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_MaterialeBedrock.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_MaterialeBedrock.FormattingEnabled = True
        Me.CB_MaterialeBedrock.Location = New System.Drawing.Point(149, 48)
        Me.CB_MaterialeBedrock.Name = "CB_MaterialeBedrock"
        Me.CB_MaterialeBedrock.Size = New System.Drawing.Size(121, 23)
        Me.CB_MaterialeBedrock.TabIndex = 1
        '
        'TB_TolleranzaAnalisiSismica
        '
        Me.TB_TolleranzaAnalisiSismica.Location = New System.Drawing.Point(135, 51)
        Me.TB_TolleranzaAnalisiSismica.Name = "TB_TolleranzaAnalisiSismica"
        Me.TB_TolleranzaAnalisiSismica.Size = New System.Drawing.Size(100, 23)
        Me.TB_TolleranzaAnalisiSismica.TabIndex = 2
        Me.TB_TolleranzaAnalisiSismica.Tag = ""
        '
        'CB_TipoAnalisi
        '
        Me.CB_TipoAnalisi.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_TipoAnalisi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_TipoAnalisi.FormattingEnabled = True
        Me.CB_TipoAnalisi.Location = New System.Drawing.Point(120, 6)
        Me.CB_TipoAnalisi.Name = "CB_TipoAnalisi"
        Me.CB_TipoAnalisi.Size = New System.Drawing.Size(440, 23)
        Me.CB_TipoAnalisi.TabIndex = 13
        '
        'GB_InputSismico
        '
        Me.GB_InputSismico.Controls.Add(Me.Label17)
        Me.GB_InputSismico.Controls.Add(Me.RB_MetodoMassaAddizionale)
        Me.GB_InputSismico.Controls.Add(Me.RB_ForzeEquivalenti)
        Me.GB_InputSismico.Controls.Add(Me.TB_PenalitMassa)
        Me.GB_InputSismico.Controls.Add(Me.Label16)
        Me.GB_InputSismico.Controls.Add(Me.CB_MaterialeBedrock)
        Me.GB_InputSismico.Location = New System.Drawing.Point(284, 297)
        Me.GB_InputSismico.Name = "GB_InputSismico"
        Me.GB_InputSismico.Size = New System.Drawing.Size(276, 145)
        Me.GB_InputSismico.TabIndex = 16
        Me.GB_InputSismico.TabStop = False
        Me.GB_InputSismico.Tag = "_ParametriInputSismico"
        Me.GB_InputSismico.Text = "Parametri Input Sismico"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(34, 51)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(102, 15)
        Me.Label17.TabIndex = 13
        Me.Label17.Tag = "_TipoModelloSuolo"
        Me.Label17.Text = "Tipo modello suolo"
        '
        'RB_MetodoMassaAddizionale
        '
        Me.RB_MetodoMassaAddizionale.AutoSize = True
        Me.RB_MetodoMassaAddizionale.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_MetodoMassaAddizionale.Location = New System.Drawing.Point(6, 77)
        Me.RB_MetodoMassaAddizionale.Name = "RB_MetodoMassaAddizionale"
        Me.RB_MetodoMassaAddizionale.Size = New System.Drawing.Size(177, 20)
        Me.RB_MetodoMassaAddizionale.TabIndex = 15
        Me.RB_MetodoMassaAddizionale.TabStop = True
        Me.RB_MetodoMassaAddizionale.Tag = "_MetodoMassaAddizionale"
        Me.RB_MetodoMassaAddizionale.Text = "Metodo massa addizionale"
        Me.RB_MetodoMassaAddizionale.UseVisualStyleBackColor = True
        '
        'RB_ForzeEquivalenti
        '
        Me.RB_ForzeEquivalenti.AutoSize = True
        Me.RB_ForzeEquivalenti.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_ForzeEquivalenti.Location = New System.Drawing.Point(6, 22)
        Me.RB_ForzeEquivalenti.Name = "RB_ForzeEquivalenti"
        Me.RB_ForzeEquivalenti.Size = New System.Drawing.Size(120, 20)
        Me.RB_ForzeEquivalenti.TabIndex = 13
        Me.RB_ForzeEquivalenti.TabStop = True
        Me.RB_ForzeEquivalenti.Tag = "_ForzeEquivalenti"
        Me.RB_ForzeEquivalenti.Text = "Forze equivalenti"
        Me.RB_ForzeEquivalenti.UseVisualStyleBackColor = True
        '
        'TB_PenalitMassa
        '
        Me.TB_PenalitMassa.Location = New System.Drawing.Point(170, 103)
        Me.TB_PenalitMassa.Name = "TB_PenalitMassa"
        Me.TB_PenalitMassa.Size = New System.Drawing.Size(100, 23)
        Me.TB_PenalitMassa.TabIndex = 14
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(34, 106)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(85, 15)
        Me.Label16.TabIndex = 13
        Me.Label16.Tag = "_PenalitàMassa"
        Me.Label16.Text = "Penalità Massa"
        '
        'Check_ReazSupporti
        '
        Me.Check_ReazSupporti.AutoSize = True
        Me.Check_ReazSupporti.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_ReazSupporti.Location = New System.Drawing.Point(6, 448)
        Me.Check_ReazSupporti.Name = "Check_ReazSupporti"
        Me.Check_ReazSupporti.Size = New System.Drawing.Size(126, 20)
        Me.Check_ReazSupporti.TabIndex = 15
        Me.Check_ReazSupporti.Tag = "_ReazioneSuiSupporti"
        Me.Check_ReazSupporti.Text = "Reazione sui supporti"
        Me.Check_ReazSupporti.UseVisualStyleBackColor = True
        '
        'GB_Integrazione
        '
        Me.GB_Integrazione.Controls.Add(Me.TB_Gamma)
        Me.GB_Integrazione.Controls.Add(Me.Label15)
        Me.GB_Integrazione.Controls.Add(Me.TB_Beta)
        Me.GB_Integrazione.Controls.Add(Me.Label13)
        Me.GB_Integrazione.Location = New System.Drawing.Point(6, 297)
        Me.GB_Integrazione.Name = "GB_Integrazione"
        Me.GB_Integrazione.Size = New System.Drawing.Size(272, 88)
        Me.GB_Integrazione.TabIndex = 15
        Me.GB_Integrazione.TabStop = False
        Me.GB_Integrazione.Tag = "_IntegrazioneTimeHistory"
        Me.GB_Integrazione.Text = "Integrazione Time History"
        '
        'TB_Gamma
        '
        Me.TB_Gamma.Location = New System.Drawing.Point(135, 51)
        Me.TB_Gamma.Name = "TB_Gamma"
        Me.TB_Gamma.Size = New System.Drawing.Size(100, 23)
        Me.TB_Gamma.TabIndex = 14
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 54)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(49, 15)
        Me.Label15.TabIndex = 13
        Me.Label15.Tag = "_gamma"
        Me.Label15.Text = "γ (gamma)"
        '
        'TB_Beta
        '
        Me.TB_Beta.Location = New System.Drawing.Point(135, 22)
        Me.TB_Beta.Name = "TB_Beta"
        Me.TB_Beta.Size = New System.Drawing.Size(100, 23)
        Me.TB_Beta.TabIndex = 10
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 25)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(30, 15)
        Me.Label13.TabIndex = 9
        Me.Label13.Tag = "_beta"
        Me.Label13.Text = "β (beta)"
        '
        'Check_SpostVelRelativi
        '
        Me.Check_SpostVelRelativi.AutoSize = True
        Me.Check_SpostVelRelativi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_SpostVelRelativi.Location = New System.Drawing.Point(6, 422)
        Me.Check_SpostVelRelativi.Name = "Check_SpostVelRelativi"
        Me.Check_SpostVelRelativi.Size = New System.Drawing.Size(185, 20)
        Me.Check_SpostVelRelativi.TabIndex = 14
        Me.Check_SpostVelRelativi.Tag = "_AbilitaSpostVelRelativi"
        Me.Check_SpostVelRelativi.Text = "Spostamenti e velocità relativi"
        Me.Check_SpostVelRelativi.UseVisualStyleBackColor = True
        '
        'GB_ParametriAnalisiNonLineare
        '
        Me.GB_ParametriAnalisiNonLineare.Controls.Add(Me.Label11)
        Me.GB_ParametriAnalisiNonLineare.Controls.Add(Me.TB_Theta)
        Me.GB_ParametriAnalisiNonLineare.Controls.Add(Me.TB_RigidezzaRayleigh)
        Me.GB_ParametriAnalisiNonLineare.Controls.Add(Me.Label7)
        Me.GB_ParametriAnalisiNonLineare.Controls.Add(Me.Label9)
        Me.GB_ParametriAnalisiNonLineare.Controls.Add(Me.TB_MassaRayleigh)
        Me.GB_ParametriAnalisiNonLineare.Location = New System.Drawing.Point(284, 166)
        Me.GB_ParametriAnalisiNonLineare.Name = "GB_ParametriAnalisiNonLineare"
        Me.GB_ParametriAnalisiNonLineare.Size = New System.Drawing.Size(276, 125)
        Me.GB_ParametriAnalisiNonLineare.TabIndex = 14
        Me.GB_ParametriAnalisiNonLineare.TabStop = False
        Me.GB_ParametriAnalisiNonLineare.Tag = "_ParametriAnalisiNonLineare"
        Me.GB_ParametriAnalisiNonLineare.Text = "Parametri Analisi Non Lineare"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 25)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(36, 15)
        Me.Label11.TabIndex = 12
        Me.Label11.Tag = "_theta"
        Me.Label11.Text = "θ (theta)"
        '
        'TB_Theta
        '
        Me.TB_Theta.Location = New System.Drawing.Point(135, 22)
        Me.TB_Theta.Name = "TB_Theta"
        Me.TB_Theta.Size = New System.Drawing.Size(100, 23)
        Me.TB_Theta.TabIndex = 11
        '
        'TB_RigidezzaRayleigh
        '
        Me.TB_RigidezzaRayleigh.Location = New System.Drawing.Point(135, 80)
        Me.TB_RigidezzaRayleigh.Name = "TB_RigidezzaRayleigh"
        Me.TB_RigidezzaRayleigh.Size = New System.Drawing.Size(100, 23)
        Me.TB_RigidezzaRayleigh.TabIndex = 10
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 83)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(104, 15)
        Me.Label7.TabIndex = 9
        Me.Label7.Tag = "_RigidezzaRayleigh"
        Me.Label7.Text = "Rigidezza Rayleigh"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 54)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(88, 15)
        Me.Label9.TabIndex = 5
        Me.Label9.Tag = "_MassaRayleigh"
        Me.Label9.Text = "Massa Rayleigh"
        '
        'TB_MassaRayleigh
        '
        Me.TB_MassaRayleigh.Location = New System.Drawing.Point(135, 51)
        Me.TB_MassaRayleigh.Name = "TB_MassaRayleigh"
        Me.TB_MassaRayleigh.Size = New System.Drawing.Size(100, 23)
        Me.TB_MassaRayleigh.TabIndex = 2
        '
        'Check_SenzaSpostRigidi
        '
        Me.Check_SenzaSpostRigidi.AutoSize = True
        Me.Check_SenzaSpostRigidi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_SenzaSpostRigidi.Location = New System.Drawing.Point(6, 396)
        Me.Check_SenzaSpostRigidi.Name = "Check_SenzaSpostRigidi"
        Me.Check_SenzaSpostRigidi.Size = New System.Drawing.Size(160, 20)
        Me.Check_SenzaSpostRigidi.TabIndex = 13
        Me.Check_SenzaSpostRigidi.Tag = "_AbilitaRimozioneSpostRigidi"
        Me.Check_SenzaSpostRigidi.Text = "Senza spostamenti rigidi"
        Me.Check_SenzaSpostRigidi.UseVisualStyleBackColor = True
        '
        'GB_MatriceMassa
        '
        Me.GB_MatriceMassa.Controls.Add(Me.Label10)
        Me.GB_MatriceMassa.Controls.Add(Me.Label8)
        Me.GB_MatriceMassa.Controls.Add(Me.RB_Consistente)
        Me.GB_MatriceMassa.Controls.Add(Me.RB_Puntuale)
        Me.GB_MatriceMassa.Controls.Add(Me.TB_nIterMatriceMassa)
        Me.GB_MatriceMassa.Controls.Add(Me.TB_TolleranzaMatriceMassa)
        Me.GB_MatriceMassa.Location = New System.Drawing.Point(6, 166)
        Me.GB_MatriceMassa.Name = "GB_MatriceMassa"
        Me.GB_MatriceMassa.Size = New System.Drawing.Size(272, 125)
        Me.GB_MatriceMassa.TabIndex = 13
        Me.GB_MatriceMassa.TabStop = False
        Me.GB_MatriceMassa.Tag = "_MatriceMassa"
        Me.GB_MatriceMassa.Text = "Matrice Massa"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 83)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(65, 15)
        Me.Label10.TabIndex = 13
        Me.Label10.Tag = "_iterazioni"
        Me.Label10.Text = "Iterazioni:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 54)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 15)
        Me.Label8.TabIndex = 13
        Me.Label8.Tag = "_tolleranza"
        Me.Label8.Text = "Tolleranza"
        '
        'RB_Consistente
        '
        Me.RB_Consistente.AutoSize = True
        Me.RB_Consistente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Consistente.Location = New System.Drawing.Point(135, 22)
        Me.RB_Consistente.Name = "RB_Consistente"
        Me.RB_Consistente.Size = New System.Drawing.Size(93, 20)
        Me.RB_Consistente.TabIndex = 12
        Me.RB_Consistente.TabStop = True
        Me.RB_Consistente.Tag = "_Konsistent"
        Me.RB_Consistente.Text = "Konsistent"
        Me.RB_Consistente.UseVisualStyleBackColor = True
        '
        'RB_Puntuale
        '
        Me.RB_Puntuale.AutoSize = True
        Me.RB_Puntuale.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.RB_Puntuale.Location = New System.Drawing.Point(6, 22)
        Me.RB_Puntuale.Name = "RB_Puntuale"
        Me.RB_Puntuale.Size = New System.Drawing.Size(78, 20)
        Me.RB_Puntuale.TabIndex = 11
        Me.RB_Puntuale.TabStop = True
        Me.RB_Puntuale.Tag = "_puntuale"
        Me.RB_Puntuale.Text = "Puntuale"
        Me.RB_Puntuale.UseVisualStyleBackColor = True
        '
        'TB_nIterMatriceMassa
        '
        Me.TB_nIterMatriceMassa.Location = New System.Drawing.Point(135, 80)
        Me.TB_nIterMatriceMassa.Name = "TB_nIterMatriceMassa"
        Me.TB_nIterMatriceMassa.Size = New System.Drawing.Size(100, 23)
        Me.TB_nIterMatriceMassa.TabIndex = 10
        '
        'TB_TolleranzaMatriceMassa
        '
        Me.TB_TolleranzaMatriceMassa.Location = New System.Drawing.Point(135, 51)
        Me.TB_TolleranzaMatriceMassa.Name = "TB_TolleranzaMatriceMassa"
        Me.TB_TolleranzaMatriceMassa.Size = New System.Drawing.Size(100, 23)
        Me.TB_TolleranzaMatriceMassa.TabIndex = 2
        '
        'GB_AnalisiSismica
        '
        Me.GB_AnalisiSismica.Controls.Add(Me.Check_AggiornaFrequenza)
        Me.GB_AnalisiSismica.Controls.Add(Me.Label6)
        Me.GB_AnalisiSismica.Controls.Add(Me.TB_CoefRidDef)
        Me.GB_AnalisiSismica.Controls.Add(Me.Label5)
        Me.GB_AnalisiSismica.Controls.Add(Me.TB_nIterAnalisiSismica)
        Me.GB_AnalisiSismica.Controls.Add(Me.TB_nSmorz)
        Me.GB_AnalisiSismica.Controls.Add(Me.Label4)
        Me.GB_AnalisiSismica.Controls.Add(Me.Label3)
        Me.GB_AnalisiSismica.Controls.Add(Me.CB_Smorzamento)
        Me.GB_AnalisiSismica.Controls.Add(Me.Label2)
        Me.GB_AnalisiSismica.Controls.Add(Me.TB_TolleranzaAnalisiSismica)
        Me.GB_AnalisiSismica.Location = New System.Drawing.Point(6, 35)
        Me.GB_AnalisiSismica.Name = "GB_AnalisiSismica"
        Me.GB_AnalisiSismica.Size = New System.Drawing.Size(554, 125)
        Me.GB_AnalisiSismica.TabIndex = 3
        Me.GB_AnalisiSismica.TabStop = False
        Me.GB_AnalisiSismica.Tag = "_AnalisiSismica"
        Me.GB_AnalisiSismica.Text = "Analisi Sismica"
        '
        'Check_AggiornaFrequenza
        '
        Me.Check_AggiornaFrequenza.AutoSize = True
        Me.Check_AggiornaFrequenza.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Check_AggiornaFrequenza.Location = New System.Drawing.Point(289, 83)
        Me.Check_AggiornaFrequenza.Name = "Check_AggiornaFrequenza"
        Me.Check_AggiornaFrequenza.Size = New System.Drawing.Size(233, 20)
        Me.Check_AggiornaFrequenza.TabIndex = 12
        Me.Check_AggiornaFrequenza.Tag = "_AggiornaFrequenzaOgniIterazione"
        Me.Check_AggiornaFrequenza.Text = "Aggiorna la frequenza fondamentale"
        Me.Check_AggiornaFrequenza.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(78, 15)
        Me.Label6.TabIndex = 11
        Me.Label6.Tag = "_coeffidiridduzioneG"
        Me.Label6.Text = "Coeff. ridT_dut"
        '
        'TB_CoefRidDef
        '
        Me.TB_CoefRidDef.Location = New System.Drawing.Point(135, 80)
        Me.TB_CoefRidDef.Name = "TB_CoefRidDef"
        Me.TB_CoefRidDef.Size = New System.Drawing.Size(100, 23)
        Me.TB_CoefRidDef.TabIndex = 10
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(289, 57)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 15)
        Me.Label5.TabIndex = 9
        Me.Label5.Tag = "_iterazioni"
        Me.Label5.Text = "Iterazioni:"
        '
        'TB_nIterAnalisiSismica
        '
        Me.TB_nIterAnalisiSismica.Location = New System.Drawing.Point(416, 54)
        Me.TB_nIterAnalisiSismica.Name = "TB_nIterAnalisiSismica"
        Me.TB_nIterAnalisiSismica.Size = New System.Drawing.Size(100, 23)
        Me.TB_nIterAnalisiSismica.TabIndex = 8
        '
        'TB_nSmorz
        '
        Me.TB_nSmorz.Location = New System.Drawing.Point(416, 22)
        Me.TB_nSmorz.Name = "TB_nSmorz"
        Me.TB_nSmorz.Size = New System.Drawing.Size(100, 23)
        Me.TB_nSmorz.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(289, 25)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(91, 15)
        Me.Label4.TabIndex = 6
        Me.Label4.Tag = "_numeroSmorzamenti"
        Me.Label4.Text = "Num. smorzam.:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 54)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(59, 15)
        Me.Label3.TabIndex = 5
        Me.Label3.Tag = "_tolleranza"
        Me.Label3.Text = "Tolleranza"
        '
        'CB_Smorzamento
        '
        Me.CB_Smorzamento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Smorzamento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CB_Smorzamento.FormattingEnabled = True
        Me.CB_Smorzamento.Location = New System.Drawing.Point(114, 22)
        Me.CB_Smorzamento.Name = "CB_Smorzamento"
        Me.CB_Smorzamento.Size = New System.Drawing.Size(121, 23)
        Me.CB_Smorzamento.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 15)
        Me.Label2.TabIndex = 4
        Me.Label2.Tag = "_Smorzamento"
        Me.Label2.Text = "Smorzamento"
        '
        'B_Calcola
        '
        Me.B_Calcola.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Calcola.Location = New System.Drawing.Point(376, 594)
        Me.B_Calcola.Name = "B_Calcola"
        Me.B_Calcola.Size = New System.Drawing.Size(100, 22)
        Me.B_Calcola.TabIndex = 17
        Me.B_Calcola.Tag = "_Calculate"
        Me.B_Calcola.Text = "Calcola"
        Me.B_Calcola.UseVisualStyleBackColor = True
        '
        'PB_ProTimeHistory
        '
        Me.PB_ProTimeHistory.CustomText = "Time: 10:40:12"
        Me.PB_ProTimeHistory.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.PB_ProTimeHistory.InvalidateOnTextChanged = True
        Me.PB_ProTimeHistory.InvalidateOnValueChanged = False
        Me.PB_ProTimeHistory.Location = New System.Drawing.Point(300, 570)
        Me.PB_ProTimeHistory.Max = 0
        Me.PB_ProTimeHistory.Min = 0
        Me.PB_ProTimeHistory.Name = "PB_ProTimeHistory"
        Me.PB_ProTimeHistory.Size = New System.Drawing.Size(282, 17)
        Me.PB_ProTimeHistory.TabIndex = 18
        Me.PB_ProTimeHistory.Value = 0
        '
        'PB_ProModalAnalysis
        '
        Me.PB_ProModalAnalysis.CustomText = "Cycle: 10:40:12"
        Me.PB_ProModalAnalysis.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.PB_ProModalAnalysis.InvalidateOnTextChanged = True
        Me.PB_ProModalAnalysis.InvalidateOnValueChanged = False
        Me.PB_ProModalAnalysis.Location = New System.Drawing.Point(12, 547)
        Me.PB_ProModalAnalysis.Max = 0
        Me.PB_ProModalAnalysis.Min = 0
        Me.PB_ProModalAnalysis.Name = "PB_ProModalAnalysis"
        Me.PB_ProModalAnalysis.Size = New System.Drawing.Size(282, 17)
        Me.PB_ProModalAnalysis.TabIndex = 19
        Me.PB_ProModalAnalysis.Value = 0
        '
        'PB_ProEarthquake
        '
        Me.PB_ProEarthquake.CustomText = "Earthquake: 10"
        Me.PB_ProEarthquake.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.PB_ProEarthquake.InvalidateOnTextChanged = True
        Me.PB_ProEarthquake.InvalidateOnValueChanged = False
        Me.PB_ProEarthquake.Location = New System.Drawing.Point(12, 570)
        Me.PB_ProEarthquake.Max = 0
        Me.PB_ProEarthquake.Min = 0
        Me.PB_ProEarthquake.Name = "PB_ProEarthquake"
        Me.PB_ProEarthquake.Size = New System.Drawing.Size(282, 17)
        Me.PB_ProEarthquake.TabIndex = 19
        Me.PB_ProEarthquake.Value = 0
        '
        'PB_ProStage
        '
        Me.PB_ProStage.CustomText = "Analysis effectiveness"
        Me.PB_ProStage.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.PB_ProStage.InvalidateOnTextChanged = True
        Me.PB_ProStage.InvalidateOnValueChanged = False
        Me.PB_ProStage.Location = New System.Drawing.Point(12, 524)
        Me.PB_ProStage.Max = 0
        Me.PB_ProStage.Min = 0
        Me.PB_ProStage.Name = "PB_ProStage"
        Me.PB_ProStage.Size = New System.Drawing.Size(282, 17)
        Me.PB_ProStage.TabIndex = 22
        Me.PB_ProStage.Value = 0
        '
        'PB_ProIteration
        '
        Me.PB_ProIteration.CustomText = "Iteration: 10"
        Me.PB_ProIteration.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.PB_ProIteration.InvalidateOnTextChanged = True
        Me.PB_ProIteration.InvalidateOnValueChanged = False
        Me.PB_ProIteration.Location = New System.Drawing.Point(300, 547)
        Me.PB_ProIteration.Max = 0
        Me.PB_ProIteration.Min = 0
        Me.PB_ProIteration.Name = "PB_ProIteration"
        Me.PB_ProIteration.Size = New System.Drawing.Size(282, 17)
        Me.PB_ProIteration.TabIndex = 21
        Me.PB_ProIteration.Value = 0
        '
        'PB_ProModalAnalysis2
        '
        Me.PB_ProModalAnalysis2.CustomText = "OK Eigen: Cycle 1"
        Me.PB_ProModalAnalysis2.Font = New System.Drawing.Font("Segoe UI", 8.0!, System.Drawing.FontStyle.Italic)
        Me.PB_ProModalAnalysis2.InvalidateOnTextChanged = True
        Me.PB_ProModalAnalysis2.InvalidateOnValueChanged = False
        Me.PB_ProModalAnalysis2.Location = New System.Drawing.Point(300, 524)
        Me.PB_ProModalAnalysis2.Max = 0
        Me.PB_ProModalAnalysis2.Min = 0
        Me.PB_ProModalAnalysis2.Name = "PB_ProModalAnalysis2"
        Me.PB_ProModalAnalysis2.Size = New System.Drawing.Size(282, 17)
        Me.PB_ProModalAnalysis2.TabIndex = 20
        Me.PB_ProModalAnalysis2.Value = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.CB_TipoAnalisi)
        Me.TabPage1.Controls.Add(Me.GB_InputSismico)
        Me.TabPage1.Controls.Add(Me.Check_ReazSupporti)
        Me.TabPage1.Controls.Add(Me.GB_Integrazione)
        Me.TabPage1.Controls.Add(Me.Check_SpostVelRelativi)
        Me.TabPage1.Controls.Add(Me.GB_ParametriAnalisiNonLineare)
        Me.TabPage1.Controls.Add(Me.Check_SenzaSpostRigidi)
        Me.TabPage1.Controls.Add(Me.GB_MatriceMassa)
        Me.TabPage1.Controls.Add(Me.GB_AnalisiSismica)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(567, 482)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Tag = "_Generali"
        Me.TabPage1.Text = "Generali"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Location = New System.Drawing.Point(12, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(575, 510)
        Me.TabControl1.TabIndex = 3
        '
        'Timer1
        '
        '
        'B_Chiudi
        '
        Me.B_Chiudi.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.B_Chiudi.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Chiudi.Location = New System.Drawing.Point(482, 594)
        Me.B_Chiudi.Name = "B_Chiudi"
        Me.B_Chiudi.Size = New System.Drawing.Size(100, 22)
        Me.B_Chiudi.TabIndex = 23
        Me.B_Chiudi.Tag = "_Chiudi_"
        Me.B_Chiudi.Text = "Chiudi"
        Me.B_Chiudi.UseVisualStyleBackColor = True
        '
        'Form_AnalisiRispostaSismica
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(595, 628)
        Me.Controls.Add(Me.B_Chiudi)
        Me.Controls.Add(Me.PB_ProStage)
        Me.Controls.Add(Me.PB_ProIteration)
        Me.Controls.Add(Me.PB_ProModalAnalysis2)
        Me.Controls.Add(Me.PB_ProEarthquake)
        Me.Controls.Add(Me.PB_ProModalAnalysis)
        Me.Controls.Add(Me.PB_ProTimeHistory)
        Me.Controls.Add(Me.B_Calcola)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_AnalisiRispostaSismica"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "_Dati Analisi Risposta Sismica_"
        Me.Text = "Form_AnalisiRispostaSismica"
        Me.GB_InputSismico.ResumeLayout(False)
        Me.GB_InputSismico.PerformLayout()
        Me.GB_Integrazione.ResumeLayout(False)
        Me.GB_Integrazione.PerformLayout()
        Me.GB_ParametriAnalisiNonLineare.ResumeLayout(False)
        Me.GB_ParametriAnalisiNonLineare.PerformLayout()
        Me.GB_MatriceMassa.ResumeLayout(False)
        Me.GB_MatriceMassa.PerformLayout()
        Me.GB_AnalisiSismica.ResumeLayout(False)
        Me.GB_AnalisiSismica.PerformLayout()
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents CB_MaterialeBedrock As ComboBox
    Friend WithEvents TB_TolleranzaAnalisiSismica As TextBox
    Friend WithEvents GB_AnalisiSismica As GroupBox
    Friend WithEvents Check_AggiornaFrequenza As CheckBox
    Friend WithEvents Label6 As Label
    Friend WithEvents TB_CoefRidDef As TextBox
    Friend WithEvents Label5 As Label
    Friend WithEvents TB_nIterAnalisiSismica As TextBox
    Friend WithEvents TB_nSmorz As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents CB_Smorzamento As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents GB_ParametriAnalisiNonLineare As GroupBox
    Friend WithEvents Label11 As Label
    Friend WithEvents TB_Theta As TextBox
    Friend WithEvents TB_RigidezzaRayleigh As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents TB_MassaRayleigh As TextBox
    Friend WithEvents GB_MatriceMassa As GroupBox
    Friend WithEvents RB_Consistente As RadioButton
    Friend WithEvents RB_Puntuale As RadioButton
    Friend WithEvents TB_nIterMatriceMassa As TextBox
    Friend WithEvents TB_TolleranzaMatriceMassa As TextBox
    Friend WithEvents GB_InputSismico As GroupBox
    Friend WithEvents RB_ForzeEquivalenti As RadioButton
    Friend WithEvents TB_PenalitMassa As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents GB_Integrazione As GroupBox
    Friend WithEvents TB_Gamma As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents TB_Beta As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents RB_MetodoMassaAddizionale As RadioButton
    Friend WithEvents Check_SenzaSpostRigidi As CheckBox
    Friend WithEvents Check_SpostVelRelativi As CheckBox
    Friend WithEvents Check_ReazSupporti As CheckBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents CB_TipoAnalisi As ComboBox
    Friend WithEvents B_Calcola As Button
    Friend WithEvents PB_ProTimeHistory As CustomProgressBar
    Friend WithEvents PB_ProModalAnalysis As CustomProgressBar
    Friend WithEvents PB_ProEarthquake As CustomProgressBar
    Friend WithEvents PB_ProStage As CustomProgressBar
    Friend WithEvents PB_ProIteration As CustomProgressBar
    Friend WithEvents PB_ProModalAnalysis2 As CustomProgressBar
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents Timer1 As Timer
    Friend WithEvents B_Chiudi As Button
End Class
