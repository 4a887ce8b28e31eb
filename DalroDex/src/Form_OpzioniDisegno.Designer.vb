<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows")>
Partial Class Form_OpzioniDisegno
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
        Me.CB_Nodi = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.CB_Nodimonitorizzati = New System.Windows.Forms.CheckBox()
        Me.CB_Falda = New System.Windows.Forms.CheckBox()
        Me.CB_CarichiIdraulici = New System.Windows.Forms.CheckBox()
        Me.CB_CarichiNodali = New System.Windows.Forms.CheckBox()
        Me.CB_CarichiDistribuiti = New System.Windows.Forms.CheckBox()
        Me.CB_AccelerazioniAssegnate = New System.Windows.Forms.CheckBox()
        Me.CB_MolleElastiche = New System.Windows.Forms.CheckBox()
        Me.CB_SpostamentiAssegnati = New System.Windows.Forms.CheckBox()
        Me.CB_VincoliIdraulici = New System.Windows.Forms.CheckBox()
        Me.CB_NodiFissi = New System.Windows.Forms.CheckBox()
        Me.CB_ElementiLineari = New System.Windows.Forms.CheckBox()
        Me.CB_Chiodi = New System.Windows.Forms.CheckBox()
        Me.CB_Geosintetici = New System.Windows.Forms.CheckBox()
        Me.CB_NumeroElementiPiani = New System.Windows.Forms.CheckBox()
        Me.CB_ElementiPiani = New System.Windows.Forms.CheckBox()
        Me.CB_NumeroNodi = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TB_FattoreCarichiDistribuiti = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CB_EvidenziaRegioni = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TB_GrandFrecce = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TB_LungFrecce = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TB_DiametroCerchi = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TB_AltezzaTesti = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.B_Ok = New System.Windows.Forms.Button()
        Me.B_Annulla = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Color_Nodimonitorizzati = New System.Windows.Forms.Button()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Color_CarichiDinamici = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Color_ContorniSmorzanti = New System.Windows.Forms.Button()
        Me.Color_AccAssegnate = New System.Windows.Forms.Button()
        Me.Color_MolleElastiche = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Color_SpostamentiAssegnati = New System.Windows.Forms.Button()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Color_VincoliIdraulici = New System.Windows.Forms.Button()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Color_NodiFissi = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Color_CarichiIdraulici = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Color_CarichiDistribuiti = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Color_CarichiNodali = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'CB_Nodi
        '
        Me.CB_Nodi.AutoSize = True
        Me.CB_Nodi.Location = New System.Drawing.Point(6, 19)
        Me.CB_Nodi.Name = "CB_Nodi"
        Me.CB_Nodi.Size = New System.Drawing.Size(51, 17)
        Me.CB_Nodi.TabIndex = 0
        Me.CB_Nodi.Tag = "1398"
        Me.CB_Nodi.Text = "Nodi"
        Me.CB_Nodi.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CB_Nodimonitorizzati)
        Me.GroupBox1.Controls.Add(Me.CB_Falda)
        Me.GroupBox1.Controls.Add(Me.CB_CarichiIdraulici)
        Me.GroupBox1.Controls.Add(Me.CB_CarichiNodali)
        Me.GroupBox1.Controls.Add(Me.CB_CarichiDistribuiti)
        Me.GroupBox1.Controls.Add(Me.CB_AccelerazioniAssegnate)
        Me.GroupBox1.Controls.Add(Me.CB_MolleElastiche)
        Me.GroupBox1.Controls.Add(Me.CB_SpostamentiAssegnati)
        Me.GroupBox1.Controls.Add(Me.CB_VincoliIdraulici)
        Me.GroupBox1.Controls.Add(Me.CB_NodiFissi)
        Me.GroupBox1.Controls.Add(Me.CB_ElementiLineari)
        Me.GroupBox1.Controls.Add(Me.CB_Chiodi)
        Me.GroupBox1.Controls.Add(Me.CB_Geosintetici)
        Me.GroupBox1.Controls.Add(Me.CB_NumeroElementiPiani)
        Me.GroupBox1.Controls.Add(Me.CB_ElementiPiani)
        Me.GroupBox1.Controls.Add(Me.CB_NumeroNodi)
        Me.GroupBox1.Controls.Add(Me.CB_Nodi)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(345, 231)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Tag = "1897"
        Me.GroupBox1.Text = "Opzioni disegno"
        '
        'CB_Nodimonitorizzati
        '
        Me.CB_Nodimonitorizzati.AutoSize = True
        Me.CB_Nodimonitorizzati.Location = New System.Drawing.Point(215, 180)
        Me.CB_Nodimonitorizzati.Name = "CB_Nodimonitorizzati"
        Me.CB_Nodimonitorizzati.Size = New System.Drawing.Size(121, 17)
        Me.CB_Nodimonitorizzati.TabIndex = 16
        Me.CB_Nodimonitorizzati.Tag = "2612"
        Me.CB_Nodimonitorizzati.Text = "Nodi monitorizzati"
        Me.CB_Nodimonitorizzati.UseVisualStyleBackColor = True
        '
        'CB_Falda
        '
        Me.CB_Falda.AutoSize = True
        Me.CB_Falda.Location = New System.Drawing.Point(215, 157)
        Me.CB_Falda.Name = "CB_Falda"
        Me.CB_Falda.Size = New System.Drawing.Size(54, 17)
        Me.CB_Falda.TabIndex = 15
        Me.CB_Falda.Tag = "2734"
        Me.CB_Falda.Text = "Falda"
        Me.CB_Falda.UseVisualStyleBackColor = True
        '
        'CB_CarichiIdraulici
        '
        Me.CB_CarichiIdraulici.AutoSize = True
        Me.CB_CarichiIdraulici.Location = New System.Drawing.Point(215, 134)
        Me.CB_CarichiIdraulici.Name = "CB_CarichiIdraulici"
        Me.CB_CarichiIdraulici.Size = New System.Drawing.Size(105, 17)
        Me.CB_CarichiIdraulici.TabIndex = 14
        Me.CB_CarichiIdraulici.Tag = "3170"
        Me.CB_CarichiIdraulici.Text = "Carichi idraulici"
        Me.CB_CarichiIdraulici.UseVisualStyleBackColor = True
        '
        'CB_CarichiNodali
        '
        Me.CB_CarichiNodali.AutoSize = True
        Me.CB_CarichiNodali.Location = New System.Drawing.Point(215, 88)
        Me.CB_CarichiNodali.Name = "CB_CarichiNodali"
        Me.CB_CarichiNodali.Size = New System.Drawing.Size(97, 17)
        Me.CB_CarichiNodali.TabIndex = 13
        Me.CB_CarichiNodali.Tag = "229"
        Me.CB_CarichiNodali.Text = "Carichi nodali"
        Me.CB_CarichiNodali.UseVisualStyleBackColor = True
        '
        'CB_CarichiDistribuiti
        '
        Me.CB_CarichiDistribuiti.AutoSize = True
        Me.CB_CarichiDistribuiti.Location = New System.Drawing.Point(215, 111)
        Me.CB_CarichiDistribuiti.Name = "CB_CarichiDistribuiti"
        Me.CB_CarichiDistribuiti.Size = New System.Drawing.Size(114, 17)
        Me.CB_CarichiDistribuiti.TabIndex = 12
        Me.CB_CarichiDistribuiti.Tag = "14775"
        Me.CB_CarichiDistribuiti.Text = "Carichi distribuiti"
        Me.CB_CarichiDistribuiti.UseVisualStyleBackColor = True
        '
        'CB_AccelerazioniAssegnate
        '
        Me.CB_AccelerazioniAssegnate.AutoSize = True
        Me.CB_AccelerazioniAssegnate.Location = New System.Drawing.Point(6, 203)
        Me.CB_AccelerazioniAssegnate.Name = "CB_AccelerazioniAssegnate"
        Me.CB_AccelerazioniAssegnate.Size = New System.Drawing.Size(148, 17)
        Me.CB_AccelerazioniAssegnate.TabIndex = 11
        Me.CB_AccelerazioniAssegnate.Tag = "15767"
        Me.CB_AccelerazioniAssegnate.Text = "Accelerazioni assegnate"
        Me.CB_AccelerazioniAssegnate.UseVisualStyleBackColor = True
        '
        'CB_MolleElastiche
        '
        Me.CB_MolleElastiche.AutoSize = True
        Me.CB_MolleElastiche.Location = New System.Drawing.Point(6, 180)
        Me.CB_MolleElastiche.Name = "CB_MolleElastiche"
        Me.CB_MolleElastiche.Size = New System.Drawing.Size(103, 17)
        Me.CB_MolleElastiche.TabIndex = 10
        Me.CB_MolleElastiche.Tag = "13147"
        Me.CB_MolleElastiche.Text = "Molle elastiche"
        Me.CB_MolleElastiche.UseVisualStyleBackColor = True
        '
        'CB_SpostamentiAssegnati
        '
        Me.CB_SpostamentiAssegnati.AutoSize = True
        Me.CB_SpostamentiAssegnati.Location = New System.Drawing.Point(6, 157)
        Me.CB_SpostamentiAssegnati.Name = "CB_SpostamentiAssegnati"
        Me.CB_SpostamentiAssegnati.Size = New System.Drawing.Size(142, 17)
        Me.CB_SpostamentiAssegnati.TabIndex = 9
        Me.CB_SpostamentiAssegnati.Tag = "13085"
        Me.CB_SpostamentiAssegnati.Text = "Spostamenti assegnati"
        Me.CB_SpostamentiAssegnati.UseVisualStyleBackColor = True
        '
        'CB_VincoliIdraulici
        '
        Me.CB_VincoliIdraulici.AutoSize = True
        Me.CB_VincoliIdraulici.Location = New System.Drawing.Point(6, 134)
        Me.CB_VincoliIdraulici.Name = "CB_VincoliIdraulici"
        Me.CB_VincoliIdraulici.Size = New System.Drawing.Size(105, 17)
        Me.CB_VincoliIdraulici.TabIndex = 8
        Me.CB_VincoliIdraulici.Tag = "13587"
        Me.CB_VincoliIdraulici.Text = "Vincoli idraulici"
        Me.CB_VincoliIdraulici.UseVisualStyleBackColor = True
        '
        'CB_NodiFissi
        '
        Me.CB_NodiFissi.AutoSize = True
        Me.CB_NodiFissi.Location = New System.Drawing.Point(6, 111)
        Me.CB_NodiFissi.Name = "CB_NodiFissi"
        Me.CB_NodiFissi.Size = New System.Drawing.Size(74, 17)
        Me.CB_NodiFissi.TabIndex = 7
        Me.CB_NodiFissi.Tag = "13776"
        Me.CB_NodiFissi.Text = "Nodi fissi"
        Me.CB_NodiFissi.UseVisualStyleBackColor = True
        '
        'CB_ElementiLineari
        '
        Me.CB_ElementiLineari.AutoSize = True
        Me.CB_ElementiLineari.Location = New System.Drawing.Point(215, 65)
        Me.CB_ElementiLineari.Name = "CB_ElementiLineari"
        Me.CB_ElementiLineari.Size = New System.Drawing.Size(105, 17)
        Me.CB_ElementiLineari.TabIndex = 6
        Me.CB_ElementiLineari.Tag = "13709"
        Me.CB_ElementiLineari.Text = "Elementi lineari"
        Me.CB_ElementiLineari.UseVisualStyleBackColor = True
        '
        'CB_Chiodi
        '
        Me.CB_Chiodi.AutoSize = True
        Me.CB_Chiodi.Location = New System.Drawing.Point(215, 42)
        Me.CB_Chiodi.Name = "CB_Chiodi"
        Me.CB_Chiodi.Size = New System.Drawing.Size(60, 17)
        Me.CB_Chiodi.TabIndex = 5
        Me.CB_Chiodi.Tag = "10852"
        Me.CB_Chiodi.Text = "Chiodi"
        Me.CB_Chiodi.UseVisualStyleBackColor = True
        '
        'CB_Geosintetici
        '
        Me.CB_Geosintetici.AutoSize = True
        Me.CB_Geosintetici.Location = New System.Drawing.Point(215, 19)
        Me.CB_Geosintetici.Name = "CB_Geosintetici"
        Me.CB_Geosintetici.Size = New System.Drawing.Size(87, 17)
        Me.CB_Geosintetici.TabIndex = 4
        Me.CB_Geosintetici.Tag = "11099"
        Me.CB_Geosintetici.Text = "Geosintetici"
        Me.CB_Geosintetici.UseVisualStyleBackColor = True
        '
        'CB_NumeroElementiPiani
        '
        Me.CB_NumeroElementiPiani.AutoSize = True
        Me.CB_NumeroElementiPiani.Location = New System.Drawing.Point(6, 88)
        Me.CB_NumeroElementiPiani.Name = "CB_NumeroElementiPiani"
        Me.CB_NumeroElementiPiani.Size = New System.Drawing.Size(172, 17)
        Me.CB_NumeroElementiPiani.TabIndex = 3
        Me.CB_NumeroElementiPiani.Tag = "11087"
        Me.CB_NumeroElementiPiani.Text = "Numero elementi piani e cunei"
        Me.CB_NumeroElementiPiani.UseVisualStyleBackColor = True
        '
        'CB_ElementiPiani
        '
        Me.CB_ElementiPiani.AutoSize = True
        Me.CB_ElementiPiani.Location = New System.Drawing.Point(6, 65)
        Me.CB_ElementiPiani.Name = "CB_ElementiPiani"
        Me.CB_ElementiPiani.Size = New System.Drawing.Size(99, 17)
        Me.CB_ElementiPiani.TabIndex = 2
        Me.CB_ElementiPiani.Tag = "10443"
        Me.CB_ElementiPiani.Text = "Elementi piani"
        Me.CB_ElementiPiani.UseVisualStyleBackColor = True
        '
        'CB_NumeroNodi
        '
        Me.CB_NumeroNodi.AutoSize = True
        Me.CB_NumeroNodi.Location = New System.Drawing.Point(6, 42)
        Me.CB_NumeroNodi.Name = "CB_NumeroNodi"
        Me.CB_NumeroNodi.Size = New System.Drawing.Size(113, 17)
        Me.CB_NumeroNodi.TabIndex = 1
        Me.CB_NumeroNodi.Tag = "10583"
        Me.CB_NumeroNodi.Text = "Numero elementi"
        Me.CB_NumeroNodi.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TB_FattoreCarichiDistribuiti)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.CB_EvidenziaRegioni)
        Me.GroupBox2.Controls.Add(Me.Label7)
        Me.GroupBox2.Controls.Add(Me.TB_GrandFrecce)
        Me.GroupBox2.Controls.Add(Me.Label8)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.TB_LungFrecce)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.TB_DiametroCerchi)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.TB_AltezzaTesti)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Location = New System.Drawing.Point(11, 249)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(345, 194)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Tag = "11670"
        Me.GroupBox2.Text = "Grandezze caratteristiche"
        '
        'TB_FattoreCarichiDistribuiti
        '
        Me.TB_FattoreCarichiDistribuiti.Location = New System.Drawing.Point(157, 131)
        Me.TB_FattoreCarichiDistribuiti.Name = "TB_FattoreCarichiDistribuiti"
        Me.TB_FattoreCarichiDistribuiti.Size = New System.Drawing.Size(75, 22)
        Me.TB_FattoreCarichiDistribuiti.TabIndex = 18
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 134)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(133, 13)
        Me.Label10.TabIndex = 17
        Me.Label10.Tag = "9089"
        Me.Label10.Text = "Fattore carichi distribuiti"
        '
        'CB_EvidenziaRegioni
        '
        Me.CB_EvidenziaRegioni.AutoSize = True
        Me.CB_EvidenziaRegioni.Location = New System.Drawing.Point(9, 160)
        Me.CB_EvidenziaRegioni.Name = "CB_EvidenziaRegioni"
        Me.CB_EvidenziaRegioni.Size = New System.Drawing.Size(114, 17)
        Me.CB_EvidenziaRegioni.TabIndex = 16
        Me.CB_EvidenziaRegioni.Tag = "8218"
        Me.CB_EvidenziaRegioni.Text = "Evidenzia regioni"
        Me.CB_EvidenziaRegioni.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(238, 106)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(93, 13)
        Me.Label7.TabIndex = 11
        Me.Label7.Tag = "8409"
        Me.Label7.Text = "Centimetri (cm)"
        '
        'TB_GrandFrecce
        '
        Me.TB_GrandFrecce.Location = New System.Drawing.Point(157, 103)
        Me.TB_GrandFrecce.Name = "TB_GrandFrecce"
        Me.TB_GrandFrecce.Size = New System.Drawing.Size(75, 22)
        Me.TB_GrandFrecce.TabIndex = 10
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 106)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(94, 13)
        Me.Label8.TabIndex = 9
        Me.Label8.Tag = "9352"
        Me.Label8.Text = "Grandezza frecce"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(238, 78)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Tag = "8409"
        Me.Label5.Text = "Centimetri (cm)"
        '
        'TB_LungFrecce
        '
        Me.TB_LungFrecce.Location = New System.Drawing.Point(157, 75)
        Me.TB_LungFrecce.Name = "TB_LungFrecce"
        Me.TB_LungFrecce.Size = New System.Drawing.Size(75, 22)
        Me.TB_LungFrecce.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 78)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(95, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Tag = "8385"
        Me.Label6.Text = "Lunghezza frecce"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(238, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Tag = "8409"
        Me.Label3.Text = "Centimetri (cm)"
        '
        'TB_DiametroCerchi
        '
        Me.TB_DiametroCerchi.Location = New System.Drawing.Point(157, 47)
        Me.TB_DiametroCerchi.Name = "TB_DiametroCerchi"
        Me.TB_DiametroCerchi.Size = New System.Drawing.Size(75, 22)
        Me.TB_DiametroCerchi.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(87, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Tag = "56578"
        Me.Label4.Text = "Dimensione punti"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(238, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(93, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Tag = "8409"
        Me.Label2.Text = "Centimetri (cm)"
        '
        'TB_AltezzaTesti
        '
        Me.TB_AltezzaTesti.Location = New System.Drawing.Point(157, 19)
        Me.TB_AltezzaTesti.Name = "TB_AltezzaTesti"
        Me.TB_AltezzaTesti.Size = New System.Drawing.Size(75, 22)
        Me.TB_AltezzaTesti.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Tag = "49417"
        Me.Label1.Text = "Altezza testi"
        '
        'B_Ok
        '
        Me.B_Ok.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Ok.Location = New System.Drawing.Point(363, 449)
        Me.B_Ok.Name = "B_Ok"
        Me.B_Ok.Size = New System.Drawing.Size(100, 23)
        Me.B_Ok.TabIndex = 3
        Me.B_Ok.Tag = "49653"
        Me.B_Ok.Text = "&OK"
        Me.B_Ok.UseVisualStyleBackColor = True
        '
        'B_Annulla
        '
        Me.B_Annulla.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.B_Annulla.Location = New System.Drawing.Point(469, 449)
        Me.B_Annulla.Name = "B_Annulla"
        Me.B_Annulla.Size = New System.Drawing.Size(100, 23)
        Me.B_Annulla.TabIndex = 4
        Me.B_Annulla.Tag = "50523"
        Me.B_Annulla.Text = "Annulla"
        Me.B_Annulla.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Color_Nodimonitorizzati)
        Me.GroupBox3.Controls.Add(Me.Label20)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.Color_CarichiDinamici)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.Color_ContorniSmorzanti)
        Me.GroupBox3.Controls.Add(Me.Color_AccAssegnate)
        Me.GroupBox3.Controls.Add(Me.Color_MolleElastiche)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.Color_SpostamentiAssegnati)
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.Color_VincoliIdraulici)
        Me.GroupBox3.Controls.Add(Me.Label14)
        Me.GroupBox3.Controls.Add(Me.Color_NodiFissi)
        Me.GroupBox3.Controls.Add(Me.Label13)
        Me.GroupBox3.Controls.Add(Me.Color_CarichiIdraulici)
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.Color_CarichiDistribuiti)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.Color_CarichiNodali)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Location = New System.Drawing.Point(363, 12)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(206, 431)
        Me.GroupBox3.TabIndex = 16
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Tag = ""
        Me.GroupBox3.Text = "Colore simboli"
        '
        'Color_Nodimonitorizzati
        '
        Me.Color_Nodimonitorizzati.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_Nodimonitorizzati.Location = New System.Drawing.Point(149, 311)
        Me.Color_Nodimonitorizzati.Name = "Color_Nodimonitorizzati"
        Me.Color_Nodimonitorizzati.Size = New System.Drawing.Size(42, 23)
        Me.Color_Nodimonitorizzati.TabIndex = 39
        Me.Color_Nodimonitorizzati.UseVisualStyleBackColor = True
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(6, 316)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(102, 13)
        Me.Label20.TabIndex = 38
        Me.Label20.Tag = "2612"
        Me.Label20.Text = "Nodi monitorizzati"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(6, 142)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(106, 13)
        Me.Label19.TabIndex = 37
        Me.Label19.Tag = "61633"
        Me.Label19.Text = "Contorni smorzanti"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 113)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(129, 13)
        Me.Label18.TabIndex = 36
        Me.Label18.Tag = "15767"
        Me.Label18.Text = "Accelerazioni assegnate"
        '
        'Color_CarichiDinamici
        '
        Me.Color_CarichiDinamici.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_CarichiDinamici.Location = New System.Drawing.Point(149, 253)
        Me.Color_CarichiDinamici.Name = "Color_CarichiDinamici"
        Me.Color_CarichiDinamici.Size = New System.Drawing.Size(42, 23)
        Me.Color_CarichiDinamici.TabIndex = 35
        Me.Color_CarichiDinamici.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 258)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(88, 13)
        Me.Label17.TabIndex = 34
        Me.Label17.Tag = "62998"
        Me.Label17.Text = "Carichi dinamici"
        '
        'Color_ContorniSmorzanti
        '
        Me.Color_ContorniSmorzanti.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_ContorniSmorzanti.Location = New System.Drawing.Point(149, 137)
        Me.Color_ContorniSmorzanti.Name = "Color_ContorniSmorzanti"
        Me.Color_ContorniSmorzanti.Size = New System.Drawing.Size(42, 23)
        Me.Color_ContorniSmorzanti.TabIndex = 33
        Me.Color_ContorniSmorzanti.UseVisualStyleBackColor = True
        '
        'Color_AccAssegnate
        '
        Me.Color_AccAssegnate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_AccAssegnate.Location = New System.Drawing.Point(149, 108)
        Me.Color_AccAssegnate.Name = "Color_AccAssegnate"
        Me.Color_AccAssegnate.Size = New System.Drawing.Size(42, 23)
        Me.Color_AccAssegnate.TabIndex = 32
        Me.Color_AccAssegnate.UseVisualStyleBackColor = True
        '
        'Color_MolleElastiche
        '
        Me.Color_MolleElastiche.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_MolleElastiche.Location = New System.Drawing.Point(149, 79)
        Me.Color_MolleElastiche.Name = "Color_MolleElastiche"
        Me.Color_MolleElastiche.Size = New System.Drawing.Size(42, 23)
        Me.Color_MolleElastiche.TabIndex = 31
        Me.Color_MolleElastiche.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 84)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(84, 13)
        Me.Label16.TabIndex = 30
        Me.Label16.Tag = "13147"
        Me.Label16.Text = "Molle elastiche"
        '
        'Color_SpostamentiAssegnati
        '
        Me.Color_SpostamentiAssegnati.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_SpostamentiAssegnati.Location = New System.Drawing.Point(149, 50)
        Me.Color_SpostamentiAssegnati.Name = "Color_SpostamentiAssegnati"
        Me.Color_SpostamentiAssegnati.Size = New System.Drawing.Size(42, 23)
        Me.Color_SpostamentiAssegnati.TabIndex = 29
        Me.Color_SpostamentiAssegnati.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(6, 55)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(123, 13)
        Me.Label15.TabIndex = 28
        Me.Label15.Tag = "13085"
        Me.Label15.Text = "Spostamenti assegnati"
        '
        'Color_VincoliIdraulici
        '
        Me.Color_VincoliIdraulici.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_VincoliIdraulici.Location = New System.Drawing.Point(149, 166)
        Me.Color_VincoliIdraulici.Name = "Color_VincoliIdraulici"
        Me.Color_VincoliIdraulici.Size = New System.Drawing.Size(42, 23)
        Me.Color_VincoliIdraulici.TabIndex = 27
        Me.Color_VincoliIdraulici.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(6, 171)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(86, 13)
        Me.Label14.TabIndex = 26
        Me.Label14.Tag = "13587"
        Me.Label14.Text = "Vincoli idraulici"
        '
        'Color_NodiFissi
        '
        Me.Color_NodiFissi.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_NodiFissi.Location = New System.Drawing.Point(149, 21)
        Me.Color_NodiFissi.Name = "Color_NodiFissi"
        Me.Color_NodiFissi.Size = New System.Drawing.Size(42, 23)
        Me.Color_NodiFissi.TabIndex = 25
        Me.Color_NodiFissi.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(6, 26)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(55, 13)
        Me.Label13.TabIndex = 24
        Me.Label13.Tag = "13776"
        Me.Label13.Text = "Nodi fissi"
        '
        'Color_CarichiIdraulici
        '
        Me.Color_CarichiIdraulici.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_CarichiIdraulici.Location = New System.Drawing.Point(149, 282)
        Me.Color_CarichiIdraulici.Name = "Color_CarichiIdraulici"
        Me.Color_CarichiIdraulici.Size = New System.Drawing.Size(42, 23)
        Me.Color_CarichiIdraulici.TabIndex = 23
        Me.Color_CarichiIdraulici.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(6, 287)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(86, 13)
        Me.Label12.TabIndex = 22
        Me.Label12.Tag = "3170"
        Me.Label12.Text = "Carichi idraulici"
        '
        'Color_CarichiDistribuiti
        '
        Me.Color_CarichiDistribuiti.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_CarichiDistribuiti.Location = New System.Drawing.Point(149, 224)
        Me.Color_CarichiDistribuiti.Name = "Color_CarichiDistribuiti"
        Me.Color_CarichiDistribuiti.Size = New System.Drawing.Size(42, 23)
        Me.Color_CarichiDistribuiti.TabIndex = 21
        Me.Color_CarichiDistribuiti.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(6, 229)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(95, 13)
        Me.Label11.TabIndex = 20
        Me.Label11.Tag = "14775"
        Me.Label11.Text = "Carichi distribuiti"
        '
        'Color_CarichiNodali
        '
        Me.Color_CarichiNodali.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Color_CarichiNodali.Location = New System.Drawing.Point(149, 195)
        Me.Color_CarichiNodali.Name = "Color_CarichiNodali"
        Me.Color_CarichiNodali.Size = New System.Drawing.Size(42, 23)
        Me.Color_CarichiNodali.TabIndex = 19
        Me.Color_CarichiNodali.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(6, 200)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(78, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Tag = "229"
        Me.Label9.Text = "Carichi nodali"
        '
        'Form_OpzioniDisegno
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 483)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.B_Annulla)
        Me.Controls.Add(Me.B_Ok)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_OpzioniDisegno"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Tag = "57500"
        Me.Text = "Opzioni disegno"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CB_Nodi As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CB_NumeroNodi As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ElementiPiani As System.Windows.Forms.CheckBox
    Friend WithEvents CB_NumeroElementiPiani As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Geosintetici As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Chiodi As System.Windows.Forms.CheckBox
    Friend WithEvents CB_ElementiLineari As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TB_DiametroCerchi As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TB_AltezzaTesti As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents B_Ok As System.Windows.Forms.Button
    Friend WithEvents B_Annulla As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TB_GrandFrecce As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TB_LungFrecce As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CB_NodiFissi As System.Windows.Forms.CheckBox
    Friend WithEvents CB_AccelerazioniAssegnate As System.Windows.Forms.CheckBox
    Friend WithEvents CB_MolleElastiche As System.Windows.Forms.CheckBox
    Friend WithEvents CB_SpostamentiAssegnati As System.Windows.Forms.CheckBox
    Friend WithEvents CB_VincoliIdraulici As System.Windows.Forms.CheckBox
    Friend WithEvents CB_CarichiDistribuiti As System.Windows.Forms.CheckBox
    Friend WithEvents CB_CarichiNodali As System.Windows.Forms.CheckBox
    Friend WithEvents CB_Falda As System.Windows.Forms.CheckBox
    Friend WithEvents CB_CarichiIdraulici As System.Windows.Forms.CheckBox
    Friend WithEvents CB_EvidenziaRegioni As System.Windows.Forms.CheckBox
    Friend WithEvents TB_FattoreCarichiDistribuiti As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Color_NodiFissi As System.Windows.Forms.Button
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Color_CarichiIdraulici As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Color_CarichiDistribuiti As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Color_CarichiNodali As System.Windows.Forms.Button
    Friend WithEvents Color_MolleElastiche As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Color_SpostamentiAssegnati As System.Windows.Forms.Button
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Color_VincoliIdraulici As System.Windows.Forms.Button
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Color_CarichiDinamici As System.Windows.Forms.Button
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Color_ContorniSmorzanti As System.Windows.Forms.Button
    Friend WithEvents Color_AccAssegnate As System.Windows.Forms.Button
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents CB_Nodimonitorizzati As System.Windows.Forms.CheckBox
    Friend WithEvents Color_Nodimonitorizzati As System.Windows.Forms.Button
    Friend WithEvents Label20 As System.Windows.Forms.Label
End Class
