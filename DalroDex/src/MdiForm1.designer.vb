Partial Class MdiForm1
    Inherits System.Windows.Forms.Form


    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificare nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MdiForm1))
        Me.C1Ribbon1 = New C1.Win.Ribbon.C1Ribbon()
        Me.RibbonApplicationMenu1 = New C1.Win.Ribbon.RibbonApplicationMenu()
        Me.RibbonBottomToolBar1 = New C1.Win.Ribbon.RibbonBottomToolBar()
        Me.RibbonConfigToolBar1 = New C1.Win.Ribbon.RibbonConfigToolBar()
        Me.ContextualTabRisultati = New C1.Win.Ribbon.RibbonContextualTabGroup()
        Me.RibbonTab6 = New C1.Win.Ribbon.RibbonTab()
        Me.RibbonGroup12 = New C1.Win.Ribbon.RibbonGroup()
        Me.cRCB_Fase = New C1.Win.Ribbon.RibbonComboBox()
        Me.RB_OpzioniDisegno_plotrisultati = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonGroup3 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_ZoomAll_plotrisultati = New C1.Win.Ribbon.RibbonButton()
        Me.RB_ZoomIn_plotrisultati = New C1.Win.Ribbon.RibbonButton()
        Me.RB_ZoomOut_plotrisultati = New C1.Win.Ribbon.RibbonButton()
        Me.RG_RSL = New C1.Win.Ribbon.RibbonGroup()
        Me.RTB_MostraSpettro = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonButton2 = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonQat1 = New C1.Win.Ribbon.RibbonQat()
        Me.RibbonTab1 = New C1.Win.Ribbon.RibbonTab()
        Me.RibbonGroup2 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_Nuovo = New C1.Win.Ribbon.RibbonButton()
        Me.RB_Apri = New C1.Win.Ribbon.RibbonButton()
        Me.RB_Salva = New C1.Win.Ribbon.RibbonButton()
        Me.RB_SalvaConNome = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonGroup1 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_DatiGenerali = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator16 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_ArchivioMateriali = New C1.Win.Ribbon.RibbonButton()
        Me.RB_GenerazioneMesh = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator12 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_Infittimento = New C1.Win.Ribbon.RibbonButton()
        Me.RB_OrdineSuperiore = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonLabel4 = New C1.Win.Ribbon.RibbonLabel()
        Me.RibbonSeparator2 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_Dati = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonTab2 = New C1.Win.Ribbon.RibbonTab()
        Me.RibbonGroup6 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_FasiDiCostruzione = New C1.Win.Ribbon.RibbonButton()
        Me.RCB_Fase = New C1.Win.Ribbon.RibbonComboBox()
        Me.RG_Selezione = New C1.Win.Ribbon.RibbonGroup()
        Me.RTB_SelezionaPolilinea = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RTB_SelezionaNodoSingolo = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RTB_SelezionaGruppoDiNodi = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonSeparator4 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RTB_SelezionaElementiDiContorno = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RTB_SelezionaRegione = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonLabel2 = New C1.Win.Ribbon.RibbonLabel()
        Me.RG_Aggiungi = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_AggiungiVincoli = New C1.Win.Ribbon.RibbonButton()
        Me.RB_AggiungiCarichiNodali = New C1.Win.Ribbon.RibbonButton()
        Me.RTB_AggiungiCarichiDistribuiti = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonSeparator7 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RTB_AggiungiChiodi = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RTB_AggiungiFalda = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RB_AggiungiNodimonitorizzati = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator10 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_AggiungiCarichiGravitazionali = New C1.Win.Ribbon.RibbonButton()
        Me.RM_ElementiLineari = New C1.Win.Ribbon.RibbonMenu()
        Me.RTB_AggiungiFrames = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RTB_AggiungiElementiLineari = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonSeparator8 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_LinersSortX = New C1.Win.Ribbon.RibbonButton()
        Me.RB_LinersSortY = New C1.Win.Ribbon.RibbonButton()
        Me.RM_Geosintetici = New C1.Win.Ribbon.RibbonMenu()
        Me.RTB_AggiungiGeosintetici = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonSeparator9 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_GridsSortByX = New C1.Win.Ribbon.RibbonButton()
        Me.RB_GridsSortByY = New C1.Win.Ribbon.RibbonButton()
        Me.RG_Elimina = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_EliminaSelezione = New C1.Win.Ribbon.RibbonButton()
        Me.RTB_Distanza = New C1.Win.Ribbon.RibbonToggleButton()
        Me.RibbonTab5 = New C1.Win.Ribbon.RibbonTab()
        Me.RG_Analisi = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_AnalisiLineare = New C1.Win.Ribbon.RibbonButton()
        Me.RB_AnalisiNonLineare = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator6 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_AnalisiFalda = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator14 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_AnalisiModale = New C1.Win.Ribbon.RibbonButton()
        Me.RB_Accelerogrammi = New C1.Win.Ribbon.RibbonButton()
        Me.RB_AnalisiRispostaSismica = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonGroup11 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_PlotRisultati = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator13 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_RisultatiNumerici = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonTab4 = New C1.Win.Ribbon.RibbonTab()
        Me.RibbonGroup9 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_OpzioniDisegno = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator11 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_ZoomAll = New C1.Win.Ribbon.RibbonButton()
        Me.RB_ZoomIn = New C1.Win.Ribbon.RibbonButton()
        Me.RB_ZoomOut = New C1.Win.Ribbon.RibbonButton()
        Me.RT_Output = New C1.Win.Ribbon.RibbonTab()
        Me.RibbonGroup4 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_Stampa = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator3 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_CopiaImmagine = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator15 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RibbonButton1 = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator17 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_Relazione = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonTab3 = New C1.Win.Ribbon.RibbonTab()
        Me.RibbonGroup8 = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_Shortcuts = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator5 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_CambiaLingua = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonSeparator18 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RB_Supporto = New C1.Win.Ribbon.RibbonButton()
        Me.RB_Help = New C1.Win.Ribbon.RibbonButton()
        Me.RB_Registrazione = New C1.Win.Ribbon.RibbonButton()
        Me.RB_InfoSoftware = New C1.Win.Ribbon.RibbonButton()
        Me.RB_ControllaAggiornamenti = New C1.Win.Ribbon.RibbonButton()
        Me.RG_Nascosto = New C1.Win.Ribbon.RibbonGroup()
        Me.RB_Chiudi = New C1.Win.Ribbon.RibbonButton()
        Me.RB_ApriCartellaPrincipale = New C1.Win.Ribbon.RibbonButton()
        Me.RibbonTopToolBar1 = New C1.Win.Ribbon.RibbonTopToolBar()
        Me.C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        Me.RibbonLabelCounter = New C1.Win.Ribbon.RibbonLabel()
        Me.Status_Coords = New C1.Win.Ribbon.RibbonLabel()
        Me.RibbonSeparator1 = New C1.Win.Ribbon.RibbonSeparator()
        Me.RibbonLabel1 = New C1.Win.Ribbon.RibbonLabel()
        Me.Status_Tool = New C1.Win.Ribbon.RibbonLabel()
        Me.PaneInformazioniVersione = New C1.Win.Ribbon.RibbonButton()
        Me.PaneInformazioniVersioneWarning = New C1.Win.Ribbon.RibbonButton()
        Me.ClosableTabControl1 = New DalroDex.ClosableTabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        Me.RibbonGroup5 = New C1.Win.Ribbon.RibbonGroup()
        Me.RCB_Sisma = New C1.Win.Ribbon.RibbonComboBox()
        CType(Me.C1Ribbon1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ClosableTabControl1.SuspendLayout()
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'C1Ribbon1
        '
        Me.C1Ribbon1.ApplicationMenuHolder = Me.RibbonApplicationMenu1
        Me.C1Ribbon1.BottomToolBarHolder = Me.RibbonBottomToolBar1
        Me.C1Ribbon1.ConfigToolBarHolder = Me.RibbonConfigToolBar1
        Me.C1Ribbon1.ContextualTabGroups.Add(Me.ContextualTabRisultati)
        Me.C1Ribbon1.Location = New System.Drawing.Point(0, 0)
        Me.C1Ribbon1.Name = "C1Ribbon1"
        Me.C1Ribbon1.QatHolder = Me.RibbonQat1
        Me.C1Ribbon1.Size = New System.Drawing.Size(1184, 161)
        Me.C1Ribbon1.Tabs.Add(Me.RibbonTab1)
        Me.C1Ribbon1.Tabs.Add(Me.RibbonTab2)
        Me.C1Ribbon1.Tabs.Add(Me.RibbonTab5)
        Me.C1Ribbon1.Tabs.Add(Me.RibbonTab4)
        Me.C1Ribbon1.Tabs.Add(Me.RT_Output)
        Me.C1Ribbon1.Tabs.Add(Me.RibbonTab3)
        Me.C1ThemeController1.SetTheme(Me.C1Ribbon1, resources.GetString("C1Ribbon1.Theme"))
        Me.C1Ribbon1.ToolTipSettings.AutomaticDelay = 0
        Me.C1Ribbon1.ToolTipSettings.RoundedCorners = False
        Me.C1Ribbon1.ToolTipSettings.Shadow = True
        Me.C1Ribbon1.ToolTipSettings.UseFading = False
        Me.C1Ribbon1.TopToolBarHolder = Me.RibbonTopToolBar1
        '
        'RibbonApplicationMenu1
        '
        Me.RibbonApplicationMenu1.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource"), System.Drawing.Image)))
        Me.RibbonApplicationMenu1.Name = "RibbonApplicationMenu1"
        Me.RibbonApplicationMenu1.Text = "File"
        '
        'RibbonBottomToolBar1
        '
        Me.RibbonBottomToolBar1.Name = "RibbonBottomToolBar1"
        '
        'RibbonConfigToolBar1
        '
        Me.RibbonConfigToolBar1.Name = "RibbonConfigToolBar1"
        '
        'ContextualTabRisultati
        '
        Me.ContextualTabRisultati.Color = C1.Win.Ribbon.ContextualTabColor.Green
        Me.ContextualTabRisultati.Name = "ContextualTabRisultati"
        Me.ContextualTabRisultati.Tabs.Add(Me.RibbonTab6)
        '
        'RibbonTab6
        '
        Me.RibbonTab6.Groups.Add(Me.RibbonGroup12)
        Me.RibbonTab6.Groups.Add(Me.RibbonGroup3)
        Me.RibbonTab6.Groups.Add(Me.RG_RSL)
        Me.RibbonTab6.Name = "RibbonTab6"
        Me.RibbonTab6.Tag = "Risultati"
        Me.RibbonTab6.Text = "Plot Risultati"
        '
        'RibbonGroup12
        '
        Me.RibbonGroup12.Items.Add(Me.cRCB_Fase)
        Me.RibbonGroup12.Items.Add(Me.RB_OpzioniDisegno_plotrisultati)
        Me.RibbonGroup12.Name = "RibbonGroup12"
        '
        'cRCB_Fase
        '
        Me.cRCB_Fase.DropDownStyle = C1.Win.Ribbon.RibbonComboBoxStyle.DropDownList
        Me.cRCB_Fase.Label = "Altezza font"
        Me.cRCB_Fase.Name = "cRCB_Fase"
        Me.cRCB_Fase.Tag = TAG_FaseCorrente
        '
        'RB_OpzioniDisegno_plotrisultati
        '
        Me.RB_OpzioniDisegno_plotrisultati.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource1"), System.Drawing.Image)))
        Me.RB_OpzioniDisegno_plotrisultati.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource2"), System.Drawing.Image)))
        Me.RB_OpzioniDisegno_plotrisultati.Name = "RB_OpzioniDisegno_plotrisultati"
        Me.RB_OpzioniDisegno_plotrisultati.Tag = TAG_OpzioniDisegno
        Me.RB_OpzioniDisegno_plotrisultati.Text = "Opzioni disegno"
        '
        'RibbonGroup3
        '
        Me.RibbonGroup3.Items.Add(Me.RB_ZoomAll_plotrisultati)
        Me.RibbonGroup3.Items.Add(Me.RB_ZoomIn_plotrisultati)
        Me.RibbonGroup3.Items.Add(Me.RB_ZoomOut_plotrisultati)
        Me.RibbonGroup3.Name = "RibbonGroup3"
        Me.RibbonGroup3.Tag = "DB"
        Me.RibbonGroup3.Text = "Zoom"
        '
        'RB_ZoomAll_plotrisultati
        '
        Me.RB_ZoomAll_plotrisultati.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource3"), System.Drawing.Image)))
        Me.RB_ZoomAll_plotrisultati.Name = "RB_ZoomAll_plotrisultati"
        Me.RB_ZoomAll_plotrisultati.Tag = "finestratotale"
        Me.RB_ZoomAll_plotrisultati.Text = "Zoom totale"
        '
        'RB_ZoomIn_plotrisultati
        '
        Me.RB_ZoomIn_plotrisultati.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource4"), System.Drawing.Image)))
        Me.RB_ZoomIn_plotrisultati.Name = "RB_ZoomIn_plotrisultati"
        Me.RB_ZoomIn_plotrisultati.Tag = "ZoomIN"
        Me.RB_ZoomIn_plotrisultati.Text = "Zoom In"
        '
        'RB_ZoomOut_plotrisultati
        '
        Me.RB_ZoomOut_plotrisultati.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource5"), System.Drawing.Image)))
        Me.RB_ZoomOut_plotrisultati.Name = "RB_ZoomOut_plotrisultati"
        Me.RB_ZoomOut_plotrisultati.Text = "Zoom out"
        '
        'RG_RSL
        '
        Me.RG_RSL.Items.Add(Me.RCB_Sisma)
        Me.RG_RSL.Items.Add(Me.RTB_MostraSpettro)
        Me.RG_RSL.Items.Add(Me.RibbonButton2)
        Me.RG_RSL.Name = "RG_RSL"
        Me.RG_RSL.Tag = "RisultatiSL"
        Me.RG_RSL.Text = "Risultati SLU/SLE"
        '
        'RTB_MostraSpettro
        '
        Me.RTB_MostraSpettro.IconSet.Add(New C1.Framework.C1BitmapIcon("c:\GFASP\Icone\SpettroRS_Large.png", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource6"), String), -1))
        Me.RTB_MostraSpettro.Name = "RTB_MostraSpettro"
        Me.RTB_MostraSpettro.Tag = TAG_MostraSpettro
        Me.RTB_MostraSpettro.Text = "Risposta sismica"
        '
        'RibbonButton2
        '
        Me.RibbonButton2.IconSet.Add(New C1.Framework.C1BitmapIcon("c:\GFASP\Icone\RitornaAProgetto.png", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, "c:\GFASP\Icone\RitornaAProgetto.png", -1))
        Me.RibbonButton2.Name = "RibbonButton2"
        Me.RibbonButton2.Text = "Torna al progetto "
        '
        'RibbonQat1
        '
        Me.RibbonQat1.Name = "RibbonQat1"
        '
        'RibbonTab1
        '
        Me.RibbonTab1.Groups.Add(Me.RibbonGroup2)
        Me.RibbonTab1.Groups.Add(Me.RibbonGroup1)
        Me.RibbonTab1.Name = "RibbonTab1"
        Me.RibbonTab1.Tag = "homescreen"
        Me.RibbonTab1.Text = "Home"
        '
        'RibbonGroup2
        '
        Me.RibbonGroup2.Items.Add(Me.RB_Nuovo)
        Me.RibbonGroup2.Items.Add(Me.RB_Apri)
        Me.RibbonGroup2.Items.Add(Me.RB_Salva)
        Me.RibbonGroup2.Items.Add(Me.RB_SalvaConNome)
        Me.RibbonGroup2.Name = "RibbonGroup2"
        Me.RibbonGroup2.Tag = "progetto"
        Me.RibbonGroup2.Text = "Gestione file"
        '
        'RB_Nuovo
        '
        Me.RB_Nuovo.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource8"), System.Drawing.Image)))
        Me.RB_Nuovo.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource9"), System.Drawing.Image)))
        Me.RB_Nuovo.Name = "RB_Nuovo"
        Me.RB_Nuovo.Tag = TAG_Nuovo
        Me.RB_Nuovo.Text = "Nuovo"
        '
        'RB_Apri
        '
        Me.RB_Apri.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource10"), System.Drawing.Image)))
        Me.RB_Apri.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource11"), System.Drawing.Image)))
        Me.RB_Apri.Name = "RB_Apri"
        Me.RB_Apri.Tag = TAG_Apri
        Me.RB_Apri.Text = "Apri"
        '
        'RB_Salva
        '
        Me.RB_Salva.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource12"), System.Drawing.Image)))
        Me.RB_Salva.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource13"), System.Drawing.Image)))
        Me.RB_Salva.Name = "RB_Salva"
        Me.RB_Salva.Tag = TAG_Salva
        Me.RB_Salva.Text = "Salva"
        '
        'RB_SalvaConNome
        '
        Me.RB_SalvaConNome.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource14"), System.Drawing.Image)))
        Me.RB_SalvaConNome.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource1"), System.Drawing.Image)))
        Me.RB_SalvaConNome.Name = "RB_SalvaConNome"
        Me.RB_SalvaConNome.Tag = TAG_SalvaConNome
        Me.RB_SalvaConNome.Text = "Salva Come"
        '
        'RibbonGroup1
        '
        Me.RibbonGroup1.Items.Add(Me.RB_DatiGenerali)
        Me.RibbonGroup1.Items.Add(Me.RibbonSeparator16)
        Me.RibbonGroup1.Items.Add(Me.RB_ArchivioMateriali)
        Me.RibbonGroup1.Items.Add(Me.RB_GenerazioneMesh)
        Me.RibbonGroup1.Items.Add(Me.RibbonSeparator12)
        Me.RibbonGroup1.Items.Add(Me.RB_Infittimento)
        Me.RibbonGroup1.Items.Add(Me.RB_OrdineSuperiore)
        Me.RibbonGroup1.Items.Add(Me.RibbonLabel4)
        Me.RibbonGroup1.Items.Add(Me.RibbonSeparator2)
        Me.RibbonGroup1.Items.Add(Me.RB_Dati)
        Me.RibbonGroup1.Name = "RibbonGroup1"
        '
        'RB_DatiGenerali
        '
        Me.RB_DatiGenerali.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource15"), System.Drawing.Image)))
        Me.RB_DatiGenerali.Name = "RB_DatiGenerali"
        Me.RB_DatiGenerali.Tag = TAG_DatiGenerali
        Me.RB_DatiGenerali.Text = "Dati generali"
        '
        'RibbonSeparator16
        '
        Me.RibbonSeparator16.Name = "RibbonSeparator16"
        '
        'RB_ArchivioMateriali
        '
        Me.RB_ArchivioMateriali.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource16"), System.Drawing.Image)))
        Me.RB_ArchivioMateriali.Name = "RB_ArchivioMateriali"
        Me.RB_ArchivioMateriali.Tag = TAG_ArchivioMateriali
        Me.RB_ArchivioMateriali.Text = "Materiali"
        '
        'RB_GenerazioneMesh
        '
        Me.RB_GenerazioneMesh.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource17"), System.Drawing.Image)))
        Me.RB_GenerazioneMesh.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource18"), System.Drawing.Image)))
        Me.RB_GenerazioneMesh.Name = "RB_GenerazioneMesh"
        Me.RB_GenerazioneMesh.Tag = TAG_GenerazioneMesh
        Me.RB_GenerazioneMesh.Text = "Generazione Mesh"
        '
        'RibbonSeparator12
        '
        Me.RibbonSeparator12.Name = "RibbonSeparator12"
        '
        'RB_Infittimento
        '
        Me.RB_Infittimento.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource19"), System.Drawing.Image)))
        Me.RB_Infittimento.Name = "RB_Infittimento"
        Me.RB_Infittimento.Tag = TAG_InfittimentoMesh
        Me.RB_Infittimento.Text = "Infittimento passo Mesh"
        '
        'RB_OrdineSuperiore
        '
        Me.RB_OrdineSuperiore.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource20"), System.Drawing.Image)))
        Me.RB_OrdineSuperiore.Name = "RB_OrdineSuperiore"
        Me.RB_OrdineSuperiore.Tag = TAG_TrasfElemOrdSUp
        Me.RB_OrdineSuperiore.Text = "Aumento ordine superiore"
        '
        'RibbonLabel4
        '
        Me.RibbonLabel4.Name = "RibbonLabel4"
        Me.RibbonLabel4.Text = "Mesh"
        '
        'RibbonSeparator2
        '
        Me.RibbonSeparator2.Name = "RibbonSeparator2"
        '
        'RB_Dati
        '
        Me.RB_Dati.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource21"), System.Drawing.Image)))
        Me.RB_Dati.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource22"), System.Drawing.Image)))
        Me.RB_Dati.Name = "RB_Dati"
        Me.RB_Dati.Tag = TAG_Dati
        Me.RB_Dati.Text = "Calcolo"
        '
        'RibbonTab2
        '
        Me.RibbonTab2.Groups.Add(Me.RibbonGroup6)
        Me.RibbonTab2.Groups.Add(Me.RG_Selezione)
        Me.RibbonTab2.Groups.Add(Me.RG_Aggiungi)
        Me.RibbonTab2.Groups.Add(Me.RG_Elimina)
        Me.RibbonTab2.Name = "RibbonTab2"
        Me.RibbonTab2.Tag = "inserimento"
        Me.RibbonTab2.Text = "Disegno"
        '
        'RibbonGroup6
        '
        Me.RibbonGroup6.Items.Add(Me.RB_FasiDiCostruzione)
        Me.RibbonGroup6.Items.Add(Me.RCB_Fase)
        Me.RibbonGroup6.Name = "RibbonGroup6"
        Me.RibbonGroup6.Tag = "FasecontextualTab"
        Me.RibbonGroup6.Text = "Fasi di costruzione"
        '
        'RB_FasiDiCostruzione
        '
        Me.RB_FasiDiCostruzione.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource23"), System.Drawing.Image)))
        Me.RB_FasiDiCostruzione.Name = "RB_FasiDiCostruzione"
        Me.RB_FasiDiCostruzione.Tag = TAG_FasiDiCostruzione
        Me.RB_FasiDiCostruzione.Text = "Fasi"
        '
        'RCB_Fase
        '
        Me.RCB_Fase.DropDownStyle = C1.Win.Ribbon.RibbonComboBoxStyle.DropDownList
        Me.RCB_Fase.Label = "Altezza font"
        Me.RCB_Fase.Name = "RCB_Fase"
        Me.RCB_Fase.Tag = TAG_FaseCorrente
        '
        'RG_Selezione
        '
        Me.RG_Selezione.Items.Add(Me.RTB_SelezionaPolilinea)
        Me.RG_Selezione.Items.Add(Me.RTB_SelezionaNodoSingolo)
        Me.RG_Selezione.Items.Add(Me.RTB_SelezionaGruppoDiNodi)
        Me.RG_Selezione.Items.Add(Me.RibbonSeparator4)
        Me.RG_Selezione.Items.Add(Me.RTB_SelezionaElementiDiContorno)
        Me.RG_Selezione.Items.Add(Me.RTB_SelezionaRegione)
        Me.RG_Selezione.Items.Add(Me.RibbonLabel2)
        Me.RG_Selezione.Name = "RG_Selezione"
        Me.RG_Selezione.Tag = "GruppoSelezione"
        Me.RG_Selezione.Text = "Selezione"
        '
        'RTB_SelezionaPolilinea
        '
        Me.RTB_SelezionaPolilinea.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource24"), System.Drawing.Image)))
        Me.RTB_SelezionaPolilinea.Name = "RTB_SelezionaPolilinea"
        Me.RTB_SelezionaPolilinea.Tag = TAG_SelezionaPolilinea
        Me.RTB_SelezionaPolilinea.Text = "Selezione area"
        '
        'RTB_SelezionaNodoSingolo
        '
        Me.RTB_SelezionaNodoSingolo.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource25"), System.Drawing.Image)))
        Me.RTB_SelezionaNodoSingolo.Name = "RTB_SelezionaNodoSingolo"
        Me.RTB_SelezionaNodoSingolo.Tag = TAG_SelezionaNodoSingolo
        Me.RTB_SelezionaNodoSingolo.Text = "Singleo"
        '
        'RTB_SelezionaGruppoDiNodi
        '
        Me.RTB_SelezionaGruppoDiNodi.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource26"), System.Drawing.Image)))
        Me.RTB_SelezionaGruppoDiNodi.Name = "RTB_SelezionaGruppoDiNodi"
        Me.RTB_SelezionaGruppoDiNodi.Tag = TAG_SelezionaGruppoNodi
        Me.RTB_SelezionaGruppoDiNodi.Text = "Gruppo di nodi"
        '
        'RibbonSeparator4
        '
        Me.RibbonSeparator4.Name = "RibbonSeparator4"
        '
        'RTB_SelezionaElementiDiContorno
        '
        Me.RTB_SelezionaElementiDiContorno.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource27"), System.Drawing.Image)))
        Me.RTB_SelezionaElementiDiContorno.Name = "RTB_SelezionaElementiDiContorno"
        Me.RTB_SelezionaElementiDiContorno.Tag = TAG_SelezionaElementiDiContorno
        Me.RTB_SelezionaElementiDiContorno.Text = "Elementi di contorno"
        '
        'RTB_SelezionaRegione
        '
        Me.RTB_SelezionaRegione.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource28"), System.Drawing.Image)))
        Me.RTB_SelezionaRegione.Name = "RTB_SelezionaRegione"
        Me.RTB_SelezionaRegione.Tag = TAG_SelezionaRegione
        Me.RTB_SelezionaRegione.Text = "Selezione elementi"
        '
        'RibbonLabel2
        '
        Me.RibbonLabel2.Name = "RibbonLabel2"
        Me.RibbonLabel2.Text = "Gruppo di nodi"
        '
        'RG_Aggiungi
        '
        Me.RG_Aggiungi.Items.Add(Me.RB_AggiungiVincoli)
        Me.RG_Aggiungi.Items.Add(Me.RB_AggiungiCarichiNodali)
        Me.RG_Aggiungi.Items.Add(Me.RTB_AggiungiCarichiDistribuiti)
        Me.RG_Aggiungi.Items.Add(Me.RibbonSeparator7)
        Me.RG_Aggiungi.Items.Add(Me.RTB_AggiungiChiodi)
        Me.RG_Aggiungi.Items.Add(Me.RTB_AggiungiFalda)
        Me.RG_Aggiungi.Items.Add(Me.RB_AggiungiNodimonitorizzati)
        Me.RG_Aggiungi.Items.Add(Me.RibbonSeparator10)
        Me.RG_Aggiungi.Items.Add(Me.RB_AggiungiCarichiGravitazionali)
        Me.RG_Aggiungi.Items.Add(Me.RM_ElementiLineari)
        Me.RG_Aggiungi.Items.Add(Me.RM_Geosintetici)
        Me.RG_Aggiungi.Name = "RG_Aggiungi"
        Me.RG_Aggiungi.Tag = "GruppoAggiungi"
        Me.RG_Aggiungi.Text = "Aggiungi"
        '
        'RB_AggiungiVincoli
        '
        Me.RB_AggiungiVincoli.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource29"), System.Drawing.Image)))
        Me.RB_AggiungiVincoli.Name = "RB_AggiungiVincoli"
        Me.RB_AggiungiVincoli.Tag = TAG_AggiungiVincoli
        Me.RB_AggiungiVincoli.Text = "Vincoli"
        '
        'RB_AggiungiCarichiNodali
        '
        Me.RB_AggiungiCarichiNodali.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource30"), System.Drawing.Image)))
        Me.RB_AggiungiCarichiNodali.Name = "RB_AggiungiCarichiNodali"
        Me.RB_AggiungiCarichiNodali.Tag = TAG_AggiungiCarichiNodali
        Me.RB_AggiungiCarichiNodali.Text = "Carichi Concentrati"
        '
        'RTB_AggiungiCarichiDistribuiti
        '
        Me.RTB_AggiungiCarichiDistribuiti.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource31"), System.Drawing.Image)))
        Me.RTB_AggiungiCarichiDistribuiti.Name = "RTB_AggiungiCarichiDistribuiti"
        Me.RTB_AggiungiCarichiDistribuiti.Tag = TAG_AggiungiCarichiDistribuiti
        Me.RTB_AggiungiCarichiDistribuiti.Text = "Carichi distribuiti"
        '
        'RibbonSeparator7
        '
        Me.RibbonSeparator7.Name = "RibbonSeparator7"
        '
        'RTB_AggiungiChiodi
        '
        Me.RTB_AggiungiChiodi.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource32"), System.Drawing.Image)))
        Me.RTB_AggiungiChiodi.Name = "RTB_AggiungiChiodi"
        Me.RTB_AggiungiChiodi.Tag = TAG_AggiungiChiodi
        Me.RTB_AggiungiChiodi.Text = "Aggiungi chiodi"
        '
        'RTB_AggiungiFalda
        '
        Me.RTB_AggiungiFalda.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource33"), System.Drawing.Image)))
        Me.RTB_AggiungiFalda.Name = "RTB_AggiungiFalda"
        Me.RTB_AggiungiFalda.Tag = TAG_AggiungiFalda
        Me.RTB_AggiungiFalda.Text = "Aggiungi Falda"
        '
        'RB_AggiungiNodimonitorizzati
        '
        Me.RB_AggiungiNodimonitorizzati.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource34"), System.Drawing.Image)))
        Me.RB_AggiungiNodimonitorizzati.Name = "RB_AggiungiNodimonitorizzati"
        Me.RB_AggiungiNodimonitorizzati.Tag = TAG_AggiungiNodimonitorizzati
        Me.RB_AggiungiNodimonitorizzati.Text = "Nodi monitorizzati"
        '
        'RibbonSeparator10
        '
        Me.RibbonSeparator10.Name = "RibbonSeparator10"
        '
        'RB_AggiungiCarichiGravitazionali
        '
        Me.RB_AggiungiCarichiGravitazionali.Name = "RB_AggiungiCarichiGravitazionali"
        Me.RB_AggiungiCarichiGravitazionali.Tag = TAG_CarichiGravitazionali
        Me.RB_AggiungiCarichiGravitazionali.Text = "Carichi gravitazionali"
        '
        'RM_ElementiLineari
        '
        Me.RM_ElementiLineari.Items.Add(Me.RTB_AggiungiFrames)
        Me.RM_ElementiLineari.Items.Add(Me.RTB_AggiungiElementiLineari)
        Me.RM_ElementiLineari.Items.Add(Me.RibbonSeparator8)
        Me.RM_ElementiLineari.Items.Add(Me.RB_LinersSortX)
        Me.RM_ElementiLineari.Items.Add(Me.RB_LinersSortY)
        Me.RM_ElementiLineari.Name = "RM_ElementiLineari"
        Me.RM_ElementiLineari.Tag = "Aggiungi_Frames"
        Me.RM_ElementiLineari.Text = "Elementi lineari"
        '
        'RTB_AggiungiFrames
        '
        Me.RTB_AggiungiFrames.Name = "RTB_AggiungiFrames"
        Me.RTB_AggiungiFrames.Tag = TAG_AggiungiFrames
        Me.RTB_AggiungiFrames.Text = "Aggiungi elementi lineari MAT"
        '
        'RTB_AggiungiElementiLineari
        '
        Me.RTB_AggiungiElementiLineari.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource35"), System.Drawing.Image)))
        Me.RTB_AggiungiElementiLineari.Name = "RTB_AggiungiElementiLineari"
        Me.RTB_AggiungiElementiLineari.Tag = TAG_AggiungiElementiLineari
        Me.RTB_AggiungiElementiLineari.Text = "Aggiungi elementi lineari"
        '
        'RibbonSeparator8
        '
        Me.RibbonSeparator8.Name = "RibbonSeparator8"
        '
        'RB_LinersSortX
        '
        Me.RB_LinersSortX.Name = "RB_LinersSortX"
        Me.RB_LinersSortX.Tag = TAG_LinersSortByX
        Me.RB_LinersSortX.Text = "Sort by X"
        '
        'RB_LinersSortY
        '
        Me.RB_LinersSortY.Name = "RB_LinersSortY"
        Me.RB_LinersSortY.Tag = TAG_LinersSortByY
        Me.RB_LinersSortY.Text = "Sort by Y"
        '
        'RM_Geosintetici
        '
        Me.RM_Geosintetici.Items.Add(Me.RTB_AggiungiGeosintetici)
        Me.RM_Geosintetici.Items.Add(Me.RibbonSeparator9)
        Me.RM_Geosintetici.Items.Add(Me.RB_GridsSortByX)
        Me.RM_Geosintetici.Items.Add(Me.RB_GridsSortByY)
        Me.RM_Geosintetici.Name = "RM_Geosintetici"
        Me.RM_Geosintetici.Tag = "Aggiungi_Geosintetici"
        Me.RM_Geosintetici.Text = "Geosintetici"
        '
        'RTB_AggiungiGeosintetici
        '
        Me.RTB_AggiungiGeosintetici.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource36"), System.Drawing.Image)))
        Me.RTB_AggiungiGeosintetici.Name = "RTB_AggiungiGeosintetici"
        Me.RTB_AggiungiGeosintetici.Tag = TAG_AggiungiGeosintetici
        Me.RTB_AggiungiGeosintetici.Text = "Aggiungi geosintetici"
        '
        'RibbonSeparator9
        '
        Me.RibbonSeparator9.Name = "RibbonSeparator9"
        '
        'RB_GridsSortByX
        '
        Me.RB_GridsSortByX.Name = "RB_GridsSortByX"
        Me.RB_GridsSortByX.Tag = TAG_GridSortByX
        Me.RB_GridsSortByX.Text = "Sort by X"
        '
        'RB_GridsSortByY
        '
        Me.RB_GridsSortByY.Name = "RB_GridsSortByY"
        Me.RB_GridsSortByY.Tag = TAG_GridSortByY
        Me.RB_GridsSortByY.Text = "Sort by Y"
        '
        'RG_Elimina
        '
        Me.RG_Elimina.Items.Add(Me.RB_EliminaSelezione)
        Me.RG_Elimina.Items.Add(Me.RTB_Distanza)
        Me.RG_Elimina.Name = "RG_Elimina"
        Me.RG_Elimina.Tag = ""
        '
        'RB_EliminaSelezione
        '
        Me.RB_EliminaSelezione.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource37"), System.Drawing.Image)))
        Me.RB_EliminaSelezione.Name = "RB_EliminaSelezione"
        Me.RB_EliminaSelezione.Tag = TAG_EliminaSelezione
        Me.RB_EliminaSelezione.Text = "Elimina selezione"
        '
        'RTB_Distanza
        '
        Me.RTB_Distanza.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource38"), System.Drawing.Image)))
        Me.RTB_Distanza.Name = "RTB_Distanza"
        Me.RTB_Distanza.Tag = TAG_Distanza
        Me.RTB_Distanza.Text = "Distanza"
        '
        'RibbonTab5
        '
        Me.RibbonTab5.Groups.Add(Me.RG_Analisi)
        Me.RibbonTab5.Groups.Add(Me.RibbonGroup11)
        Me.RibbonTab5.Name = "RibbonTab5"
        Me.RibbonTab5.Tag = "Calculationcontextual"
        Me.RibbonTab5.Text = "Calcolo"
        '
        'RG_Analisi
        '
        Me.RG_Analisi.Items.Add(Me.RB_AnalisiLineare)
        Me.RG_Analisi.Items.Add(Me.RB_AnalisiNonLineare)
        Me.RG_Analisi.Items.Add(Me.RibbonSeparator6)
        Me.RG_Analisi.Items.Add(Me.RB_AnalisiFalda)
        Me.RG_Analisi.Items.Add(Me.RibbonSeparator14)
        Me.RG_Analisi.Items.Add(Me.RB_AnalisiModale)
        Me.RG_Analisi.Items.Add(Me.RB_Accelerogrammi)
        Me.RG_Analisi.Items.Add(Me.RB_AnalisiRispostaSismica)
        Me.RG_Analisi.Name = "RG_Analisi"
        Me.RG_Analisi.Tag = "RisultatiSLE"
        Me.RG_Analisi.Text = "Analisi"
        '
        'RB_AnalisiLineare
        '
        Me.RB_AnalisiLineare.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource39"), System.Drawing.Image)))
        Me.RB_AnalisiLineare.Name = "RB_AnalisiLineare"
        Me.RB_AnalisiLineare.Tag = TAG_AnalisiLineare
        Me.RB_AnalisiLineare.Text = "Lineare"
        '
        'RB_AnalisiNonLineare
        '
        Me.RB_AnalisiNonLineare.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource40"), System.Drawing.Image)))
        Me.RB_AnalisiNonLineare.Name = "RB_AnalisiNonLineare"
        Me.RB_AnalisiNonLineare.Tag = TAG_AnalisiNonLineare
        Me.RB_AnalisiNonLineare.Text = "Fasi"
        '
        'RibbonSeparator6
        '
        Me.RibbonSeparator6.Name = "RibbonSeparator6"
        '
        'RB_AnalisiFalda
        '
        Me.RB_AnalisiFalda.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource41"), System.Drawing.Image)))
        Me.RB_AnalisiFalda.Name = "RB_AnalisiFalda"
        Me.RB_AnalisiFalda.Tag = TAG_AnalisiConFalda
        Me.RB_AnalisiFalda.Text = "Falda"
        '
        'RibbonSeparator14
        '
        Me.RibbonSeparator14.Name = "RibbonSeparator14"
        '
        'RB_AnalisiModale
        '
        Me.RB_AnalisiModale.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource42"), System.Drawing.Image)))
        Me.RB_AnalisiModale.Name = "RB_AnalisiModale"
        Me.RB_AnalisiModale.Tag = TAG_AnalisiModale
        Me.RB_AnalisiModale.Text = "Sismica"
        '
        'RB_Accelerogrammi
        '
        Me.RB_Accelerogrammi.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource43"), System.Drawing.Image)))
        Me.RB_Accelerogrammi.Name = "RB_Accelerogrammi"
        Me.RB_Accelerogrammi.Tag = TAG_Accelerogrammi
        Me.RB_Accelerogrammi.Text = "Accel."
        '
        'RB_AnalisiRispostaSismica
        '
        Me.RB_AnalisiRispostaSismica.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource44"), System.Drawing.Image)))
        Me.RB_AnalisiRispostaSismica.Name = "RB_AnalisiRispostaSismica"
        Me.RB_AnalisiRispostaSismica.Tag = TAG_AnalisiRispostaSismica
        Me.RB_AnalisiRispostaSismica.Text = "Risposta sismica"
        '
        'RibbonGroup11
        '
        Me.RibbonGroup11.Items.Add(Me.RB_PlotRisultati)
        Me.RibbonGroup11.Items.Add(Me.RibbonSeparator13)
        Me.RibbonGroup11.Items.Add(Me.RB_RisultatiNumerici)
        Me.RibbonGroup11.Name = "RibbonGroup11"
        Me.RibbonGroup11.Tag = "DB"
        Me.RibbonGroup11.Text = "Output"
        '
        'RB_PlotRisultati
        '
        Me.RB_PlotRisultati.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource45"), System.Drawing.Image)))
        Me.RB_PlotRisultati.Name = "RB_PlotRisultati"
        Me.RB_PlotRisultati.Tag = TAG_PlotRisultati
        Me.RB_PlotRisultati.Text = "Plot Risultati"
        '
        'RibbonSeparator13
        '
        Me.RibbonSeparator13.Name = "RibbonSeparator13"
        '
        'RB_RisultatiNumerici
        '
        Me.RB_RisultatiNumerici.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource46"), System.Drawing.Image)))
        Me.RB_RisultatiNumerici.Name = "RB_RisultatiNumerici"
        Me.RB_RisultatiNumerici.Tag = TAG_RisultatiNumerici
        Me.RB_RisultatiNumerici.Text = "Risultati numerici"
        '
        'RibbonTab4
        '
        Me.RibbonTab4.Groups.Add(Me.RibbonGroup9)
        Me.RibbonTab4.Name = "RibbonTab4"
        Me.RibbonTab4.Tag = "DB"
        Me.RibbonTab4.Text = "Zoom"
        '
        'RibbonGroup9
        '
        Me.RibbonGroup9.Items.Add(Me.RB_OpzioniDisegno)
        Me.RibbonGroup9.Items.Add(Me.RibbonSeparator11)
        Me.RibbonGroup9.Items.Add(Me.RB_ZoomAll)
        Me.RibbonGroup9.Items.Add(Me.RB_ZoomIn)
        Me.RibbonGroup9.Items.Add(Me.RB_ZoomOut)
        Me.RibbonGroup9.Name = "RibbonGroup9"
        Me.RibbonGroup9.Tag = "DB"
        Me.RibbonGroup9.Text = "Zoom"
        '
        'RB_OpzioniDisegno
        '
        Me.RB_OpzioniDisegno.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource47"), System.Drawing.Image)))
        Me.RB_OpzioniDisegno.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource48"), System.Drawing.Image)))
        Me.RB_OpzioniDisegno.Name = "RB_OpzioniDisegno"
        Me.RB_OpzioniDisegno.Tag = TAG_OpzioniDisegno
        Me.RB_OpzioniDisegno.Text = "Opzioni disegno"
        '
        'RibbonSeparator11
        '
        Me.RibbonSeparator11.Name = "RibbonSeparator11"
        '
        'RB_ZoomAll
        '
        Me.RB_ZoomAll.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource49"), System.Drawing.Image)))
        Me.RB_ZoomAll.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource50"), System.Drawing.Image)))
        Me.RB_ZoomAll.Name = "RB_ZoomAll"
        Me.RB_ZoomAll.Tag = TAG_ZoomAll
        Me.RB_ZoomAll.Text = "Zoom totale"
        '
        'RB_ZoomIn
        '
        Me.RB_ZoomIn.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource51"), System.Drawing.Image)))
        Me.RB_ZoomIn.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource52"), System.Drawing.Image)))
        Me.RB_ZoomIn.Name = "RB_ZoomIn"
        Me.RB_ZoomIn.Tag = TAG_ZoomIn
        Me.RB_ZoomIn.Text = "Zoom In"
        '
        'RB_ZoomOut
        '
        Me.RB_ZoomOut.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource53"), System.Drawing.Image)))
        Me.RB_ZoomOut.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource54"), System.Drawing.Image)))
        Me.RB_ZoomOut.Name = "RB_ZoomOut"
        Me.RB_ZoomOut.Tag = TAG_ZoomOut
        Me.RB_ZoomOut.Text = "Zoom out"
        '
        'RT_Output
        '
        Me.RT_Output.Groups.Add(Me.RibbonGroup4)
        Me.RT_Output.Name = "RT_Output"
        Me.RT_Output.Tag = "Output"
        Me.RT_Output.Text = "Output"
        '
        'RibbonGroup4
        '
        Me.RibbonGroup4.Items.Add(Me.RB_Stampa)
        Me.RibbonGroup4.Items.Add(Me.RibbonSeparator3)
        Me.RibbonGroup4.Items.Add(Me.RB_CopiaImmagine)
        Me.RibbonGroup4.Items.Add(Me.RibbonSeparator15)
        Me.RibbonGroup4.Items.Add(Me.RibbonButton1)
        Me.RibbonGroup4.Items.Add(Me.RibbonSeparator17)
        Me.RibbonGroup4.Items.Add(Me.RB_Relazione)
        Me.RibbonGroup4.Name = "RibbonGroup4"
        Me.RibbonGroup4.Tag = "Output"
        Me.RibbonGroup4.Text = "Output"
        '
        'RB_Stampa
        '
        Me.RB_Stampa.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource55"), System.Drawing.Image)))
        Me.RB_Stampa.Name = "RB_Stampa"
        Me.RB_Stampa.Tag = TAG_Stampa
        Me.RB_Stampa.Text = "Stampa grafici"
        '
        'RibbonSeparator3
        '
        Me.RibbonSeparator3.Name = "RibbonSeparator3"
        '
        'RB_CopiaImmagine
        '
        Me.RB_CopiaImmagine.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource56"), System.Drawing.Image)))
        Me.RB_CopiaImmagine.Name = "RB_CopiaImmagine"
        Me.RB_CopiaImmagine.Tag = TAG_CopiaImmagine
        Me.RB_CopiaImmagine.Text = "Copia grafici"
        '
        'RibbonSeparator15
        '
        Me.RibbonSeparator15.Name = "RibbonSeparator15"
        '
        'RibbonButton1
        '
        Me.RibbonButton1.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource57"), System.Drawing.Image)))
        Me.RibbonButton1.Name = "RibbonButton1"
        Me.RibbonButton1.Tag = "ButtoneXporttoExcel"
        Me.RibbonButton1.Text = "Exporta tabelle"
        '
        'RibbonSeparator17
        '
        Me.RibbonSeparator17.Name = "RibbonSeparator17"
        '
        'RB_Relazione
        '
        Me.RB_Relazione.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource58"), System.Drawing.Image)))
        Me.RB_Relazione.Name = "RB_Relazione"
        Me.RB_Relazione.Tag = TAG_Relazione
        Me.RB_Relazione.Text = "Relazione"
        '
        'RibbonTab3
        '
        Me.RibbonTab3.Groups.Add(Me.RibbonGroup8)
        Me.RibbonTab3.Groups.Add(Me.RG_Nascosto)
        Me.RibbonTab3.Name = "RibbonTab3"
        Me.RibbonTab3.Text = "Supporto"
        '
        'RibbonGroup8
        '
        Me.RibbonGroup8.Items.Add(Me.RB_Shortcuts)
        Me.RibbonGroup8.Items.Add(Me.RibbonSeparator5)
        Me.RibbonGroup8.Items.Add(Me.RB_CambiaLingua)
        Me.RibbonGroup8.Items.Add(Me.RibbonSeparator18)
        Me.RibbonGroup8.Items.Add(Me.RB_Supporto)
        Me.RibbonGroup8.Items.Add(Me.RB_Help)
        Me.RibbonGroup8.Items.Add(Me.RB_Registrazione)
        Me.RibbonGroup8.Items.Add(Me.RB_InfoSoftware)
        Me.RibbonGroup8.Items.Add(Me.RB_ControllaAggiornamenti)
        Me.RibbonGroup8.Name = "RibbonGroup8"
        Me.RibbonGroup8.Text = "Supporto"
        '
        'RB_Shortcuts
        '
        Me.RB_Shortcuts.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource59"), System.Drawing.Image)))
        Me.RB_Shortcuts.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New System.Drawing.Size(16, 16), System.Drawing.Color.Transparent, CType(resources.GetObject("resource60"), System.Drawing.Image)))
        Me.RB_Shortcuts.Name = "RB_Shortcuts"
        Me.RB_Shortcuts.Tag = TAG_Shortcut
        Me.RB_Shortcuts.Text = "Shortcuts"
        '
        'RibbonSeparator5
        '
        Me.RibbonSeparator5.Name = "RibbonSeparator5"
        '
        'RB_CambiaLingua
        '
        Me.RB_CambiaLingua.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource61"), System.Drawing.Image)))
        Me.RB_CambiaLingua.Name = "RB_CambiaLingua"
        Me.RB_CambiaLingua.Tag = TAG_CambiaLingua
        Me.RB_CambiaLingua.Text = "Imposta Lingua"
        '
        'RibbonSeparator18
        '
        Me.RibbonSeparator18.Name = "RibbonSeparator18"
        '
        'RB_Supporto
        '
        Me.RB_Supporto.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource62"), System.Drawing.Image)))
        Me.RB_Supporto.Name = "RB_Supporto"
        Me.RB_Supporto.Tag = TAG_Supporto
        Me.RB_Supporto.Text = "Supporto"
        '
        'RB_Help
        '
        Me.RB_Help.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource63"), System.Drawing.Image)))
        Me.RB_Help.Name = "RB_Help"
        Me.RB_Help.Tag = TAG_Help
        Me.RB_Help.Text = "Apri Manuale"
        '
        'RB_Registrazione
        '
        Me.RB_Registrazione.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource64"), System.Drawing.Image)))
        Me.RB_Registrazione.Name = "RB_Registrazione"
        Me.RB_Registrazione.Tag = TAG_Registrazione
        Me.RB_Registrazione.Text = "Registrazione"
        '
        'RB_InfoSoftware
        '
        Me.RB_InfoSoftware.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource65"), System.Drawing.Image)))
        Me.RB_InfoSoftware.Name = "RB_InfoSoftware"
        Me.RB_InfoSoftware.Tag = TAG_InfoSoftware
        Me.RB_InfoSoftware.Text = "Info"
        '
        'RB_ControllaAggiornamenti
        '
        Me.RB_ControllaAggiornamenti.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource66"), System.Drawing.Image)))
        Me.RB_ControllaAggiornamenti.Name = "RB_ControllaAggiornamenti"
        Me.RB_ControllaAggiornamenti.Tag = TAG_ControllaAggiornamenti
        Me.RB_ControllaAggiornamenti.Text = "Aggiorna"
        '
        'RG_Nascosto
        '
        Me.RG_Nascosto.Items.Add(Me.RB_Chiudi)
        Me.RG_Nascosto.Items.Add(Me.RB_ApriCartellaPrincipale)
        Me.RG_Nascosto.Name = "RG_Nascosto"
        Me.RG_Nascosto.Text = "Gruppo_nascosto"
        '
        'RB_Chiudi
        '
        Me.RB_Chiudi.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource67"), System.Drawing.Image)))
        Me.RB_Chiudi.Name = "RB_Chiudi"
        Me.RB_Chiudi.Tag = TAG_Chiudi
        Me.RB_Chiudi.Text = "Chiudi"
        '
        'RB_ApriCartellaPrincipale
        '
        Me.RB_ApriCartellaPrincipale.IconSet.Add(New C1.Framework.C1BitmapIcon("", New System.Drawing.Size(32, 32), System.Drawing.Color.Transparent, CType(resources.GetObject("resource68"), System.Drawing.Image)))
        Me.RB_ApriCartellaPrincipale.Name = "RB_ApriCartellaPrincipale"
        Me.RB_ApriCartellaPrincipale.Tag = TAG_ApriCartellaPrincipale
        Me.RB_ApriCartellaPrincipale.Text = "Cartella Principale"
        '
        'RibbonTopToolBar1
        '
        Me.RibbonTopToolBar1.Name = "RibbonTopToolBar1"
        '
        'C1StatusBar1
        '
        Me.C1StatusBar1.LeftPaneItems.Add(Me.RibbonLabelCounter)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.Status_Coords)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.RibbonSeparator1)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.RibbonLabel1)
        Me.C1StatusBar1.LeftPaneItems.Add(Me.Status_Tool)
        Me.C1StatusBar1.Location = New System.Drawing.Point(0, 659)
        Me.C1StatusBar1.Name = "C1StatusBar1"
        Me.C1StatusBar1.RightPaneItems.Add(Me.PaneInformazioniVersioneWarning)
        Me.C1StatusBar1.RightPaneItems.Add(Me.PaneInformazioniVersione)
        Me.C1StatusBar1.Size = New System.Drawing.Size(1184, 22)
        Me.C1ThemeController1.SetTheme(Me.C1StatusBar1, resources.GetString("C1StatusBar1.Theme"))
        '
        'RibbonLabelCounter
        '
        Me.RibbonLabelCounter.Name = "RibbonLabelCounter"
        '
        'Status_Coords
        '
        Me.Status_Coords.MinTextWidth = 100
        Me.Status_Coords.Name = "Status_Coords"
        Me.Status_Coords.Text = "Coordinate"
        '
        'RibbonSeparator1
        '
        Me.RibbonSeparator1.Name = "RibbonSeparator1"
        '
        'RibbonLabel1
        '
        Me.RibbonLabel1.Name = "RibbonLabel1"
        Me.RibbonLabel1.Text = "Tool in uso:"
        '
        'Status_Tool
        '
        Me.Status_Tool.Name = "Status_Tool"
        Me.Status_Tool.Text = "Stato"
        '
        'PaneInformazioniVersione
        '
        Me.PaneInformazioniVersione.Name = "PaneInformazioniVersione"
        Me.PaneInformazioniVersione.Text = "info"
        '
        'PaneInformazioniVersioneWarning
        '
        Me.PaneInformazioniVersioneWarning.Name = "PaneInformazioniVersioneWarning"
        Me.PaneInformazioniVersioneWarning.Text = "Trial version"
        '
        'ClosableTabControl1
        '
        Me.ClosableTabControl1.CloseButtonColor = System.Drawing.Color.Tomato
        Me.ClosableTabControl1.CloseButtonGap = 2
        Me.ClosableTabControl1.Controls.Add(Me.TabPage1)
        Me.ClosableTabControl1.Controls.Add(Me.TabPage2)
        Me.ClosableTabControl1.DefaultTabColor = System.Drawing.SystemColors.Control
        Me.ClosableTabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ClosableTabControl1.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.ClosableTabControl1.Fixed = 1
        Me.ClosableTabControl1.ItemSize = New System.Drawing.Size(150, 0)
        Me.ClosableTabControl1.Location = New System.Drawing.Point(0, 161)
        Me.ClosableTabControl1.Name = "ClosableTabControl1"
        Me.ClosableTabControl1.NewPagesAutoSelection = True
        Me.ClosableTabControl1.SelectedIndex = 0
        Me.ClosableTabControl1.SelectedTabBackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClosableTabControl1.SelectedTabForeColor = System.Drawing.Color.Black
        Me.ClosableTabControl1.Size = New System.Drawing.Size(1184, 498)
        Me.ClosableTabControl1.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.ClosableTabControl1.TabIndex = 2
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1176, 472)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1176, 470)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'RibbonGroup5
        '
        Me.RibbonGroup5.Name = "RibbonGroup5"
        Me.RibbonGroup5.Text = "RisultatiSLE"
        '
        'RCB_Sisma
        '
        Me.RCB_Sisma.DropDownStyle = C1.Win.Ribbon.RibbonComboBoxStyle.DropDownList
        Me.RCB_Sisma.Label = "Altezza font"
        Me.RCB_Sisma.Name = "RCB_Sisma"
        Me.RCB_Sisma.Tag = TAG_Sisma
        Me.RCB_Sisma.TextAreaWidth = 200
        '
        'MdiForm1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1184, 681)
        Me.Controls.Add(Me.ClosableTabControl1)
        Me.Controls.Add(Me.C1StatusBar1)
        Me.Controls.Add(Me.C1Ribbon1)
        Me.Font = New System.Drawing.Font("Calibri", 8.25!)
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "MdiForm1"
        Me.Text = "DALRODEX - 2D Geotechnical Finite Element for Analysis of Underground Structures - F" &
    "ree soft"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.C1Ribbon1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.C1StatusBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ClosableTabControl1.ResumeLayout(False)
        CType(Me.C1ThemeController1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
