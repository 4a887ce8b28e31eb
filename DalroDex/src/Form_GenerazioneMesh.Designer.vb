Partial Class Form_GenerazioneMesh
    Inherits System.Windows.Forms.Form

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_GenerazioneMesh))
        C1Ribbon1 = New C1.Win.Ribbon.C1Ribbon()
        RibbonApplicationMenu1 = New C1.Win.Ribbon.RibbonApplicationMenu()
        RB_Nuovo = New C1.Win.Ribbon.RibbonButton()
        RB_Apri = New C1.Win.Ribbon.RibbonButton()
        RB_ApriCartellaPrincipale = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator5 = New C1.Win.Ribbon.RibbonSeparator()
        RB_Importa = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator6 = New C1.Win.Ribbon.RibbonSeparator()
        RB_Salva = New C1.Win.Ribbon.RibbonButton()
        RB_SalvaConNome = New C1.Win.Ribbon.RibbonButton()
        RibbonBottomToolBar1 = New C1.Win.Ribbon.RibbonBottomToolBar()
        RibbonConfigToolBar1 = New C1.Win.Ribbon.RibbonConfigToolBar()
        RibbonQat1 = New C1.Win.Ribbon.RibbonQat()
        RibbonTab1 = New C1.Win.Ribbon.RibbonTab()
        RibbonGroup3 = New C1.Win.Ribbon.RibbonGroup()
        RB_AggiungiImmagine = New C1.Win.Ribbon.RibbonButton()
        RB_RimuoviImmagine = New C1.Win.Ribbon.RibbonButton()
        RB_CalibraImmagine = New C1.Win.Ribbon.RibbonButton()
        RTB_TraslaRispettoAUnPunto = New C1.Win.Ribbon.RibbonToggleButton()
        RibbonGroup1 = New C1.Win.Ribbon.RibbonGroup()
        RTB_Punto = New C1.Win.Ribbon.RibbonToggleButton()
        RTB_Poligono = New C1.Win.Ribbon.RibbonToggleButton()
        RTB_Circonferenza = New C1.Win.Ribbon.RibbonToggleButton()
        RibbonSeparator3 = New C1.Win.Ribbon.RibbonSeparator()
        RTB_Distanza = New C1.Win.Ribbon.RibbonToggleButton()
        RTB_CancellaPunti = New C1.Win.Ribbon.RibbonToggleButton()
        RibbonSeparator4 = New C1.Win.Ribbon.RibbonSeparator()
        RTB_Snap = New C1.Win.Ribbon.RibbonToggleButton()
        RTB_DividiPoligono = New C1.Win.Ribbon.RibbonToggleButton()
        RibbonGroup4 = New C1.Win.Ribbon.RibbonGroup()
        RB_ZoomIn = New C1.Win.Ribbon.RibbonButton()
        RB_ZoomOut = New C1.Win.Ribbon.RibbonButton()
        RB_ZoomAll = New C1.Win.Ribbon.RibbonButton()
        RibbonSeparator2 = New C1.Win.Ribbon.RibbonSeparator()
        RTB_NumeroRegioni = New C1.Win.Ribbon.RibbonToggleButton()
        RibbonGroup2 = New C1.Win.Ribbon.RibbonGroup()
        RB_Template = New C1.Win.Ribbon.RibbonButton()
        RB_ImpostazioniMesh = New C1.Win.Ribbon.RibbonButton()
        RibbonTopToolBar1 = New C1.Win.Ribbon.RibbonTopToolBar()
        C1StatusBar1 = New C1.Win.Ribbon.C1StatusBar()
        RL_MouseCoord = New C1.Win.Ribbon.RibbonLabel()
        RibbonSeparator1 = New C1.Win.Ribbon.RibbonSeparator()
        Label_Regione = New C1.Win.Ribbon.RibbonLabel()
        TableLayoutPanel1 = New TableLayoutPanel()
        Fg_Points = New C1.Win.FlexGrid.C1FlexGrid()
        Fg_Regions = New C1.Win.FlexGrid.C1FlexGrid()
        FlowLayoutPanel1 = New FlowLayoutPanel()
        B_Annulla = New Button()
        B_Genera = New Button()
        Canvas1 = New Geostru.xDirectCad.Canvas()
        TutorialArea1 = New TutorialArea()
        C1ThemeController1 = New C1.Win.Themes.C1ThemeController()
        CType(C1Ribbon1, ComponentModel.ISupportInitialize).BeginInit()
        CType(C1StatusBar1, ComponentModel.ISupportInitialize).BeginInit()
        TableLayoutPanel1.SuspendLayout()
        CType(Fg_Points, ComponentModel.ISupportInitialize).BeginInit()
        CType(Fg_Regions, ComponentModel.ISupportInitialize).BeginInit()
        FlowLayoutPanel1.SuspendLayout()
        Canvas1.SuspendLayout()
        CType(C1ThemeController1, ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' C1Ribbon1
        ' 
        C1Ribbon1.ApplicationMenuHolder = RibbonApplicationMenu1
        C1Ribbon1.BottomToolBarHolder = RibbonBottomToolBar1
        C1Ribbon1.ConfigToolBarHolder = RibbonConfigToolBar1
        C1Ribbon1.Location = New Point(0, 0)
        C1Ribbon1.Name = "C1Ribbon1"
        C1Ribbon1.QatHolder = RibbonQat1
        C1Ribbon1.Size = New Size(1008, 127)
        C1Ribbon1.Tabs.Add(RibbonTab1)
        C1ThemeController1.SetTheme(C1Ribbon1, "Office2010Blue")
        C1Ribbon1.ToolTipSettings.AutomaticDelay = 0
        C1Ribbon1.TopToolBarHolder = RibbonTopToolBar1
        ' 
        ' RibbonApplicationMenu1
        ' 
        RibbonApplicationMenu1.DropDownWidth = 230
        RibbonApplicationMenu1.LeftPaneItems.Add(RB_Nuovo)
        RibbonApplicationMenu1.LeftPaneItems.Add(RB_Apri)
        RibbonApplicationMenu1.LeftPaneItems.Add(RB_ApriCartellaPrincipale)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonSeparator5)
        RibbonApplicationMenu1.LeftPaneItems.Add(RB_Importa)
        RibbonApplicationMenu1.LeftPaneItems.Add(RibbonSeparator6)
        RibbonApplicationMenu1.LeftPaneItems.Add(RB_Salva)
        RibbonApplicationMenu1.LeftPaneItems.Add(RB_SalvaConNome)
        RibbonApplicationMenu1.Name = "RibbonApplicationMenu1"
        RibbonApplicationMenu1.Tag = "ApplicationMenu"
        RibbonApplicationMenu1.Text = "Menu"
        ' 
        ' RB_Nuovo
        ' 
        RB_Nuovo.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_Nuovo.Icon"), Drawing.Image)))
        RB_Nuovo.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_Nuovo.Icon1"), Drawing.Image)))
        RB_Nuovo.Name = "RB_Nuovo"
        RB_Nuovo.Tag = TAG_Nuovo
        RB_Nuovo.Text = "Nuovo"
        ' 
        ' RB_Apri
        ' 
        RB_Apri.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_Apri.Icon"), Drawing.Image)))
        RB_Apri.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_Apri.Icon1"), Drawing.Image)))
        RB_Apri.Name = "RB_Apri"
        RB_Apri.Tag = TAG_Apri
        RB_Apri.Text = "Apri"
        ' 
        ' RB_ApriCartellaPrincipale
        ' 
        RB_ApriCartellaPrincipale.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_ApriCartellaPrincipale.Icon"), Drawing.Image)))
        RB_ApriCartellaPrincipale.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_ApriCartellaPrincipale.Icon1"), Drawing.Image)))
        RB_ApriCartellaPrincipale.Name = "RB_ApriCartellaPrincipale"
        RB_ApriCartellaPrincipale.Tag = TAG_ApriCartellaPrincipale
        RB_ApriCartellaPrincipale.Text = "Cartella principale"
        ' 
        ' RibbonSeparator5
        ' 
        RibbonSeparator5.Name = "RibbonSeparator5"
        ' 
        ' RB_Importa
        ' 
        RB_Importa.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_Importa.Icon"), Drawing.Image)))
        RB_Importa.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_Importa.Icon1"), Drawing.Image)))
        RB_Importa.Name = "RB_Importa"
        RB_Importa.Tag = TAG_Importa
        RB_Importa.Text = "Importa"
        ' 
        ' RibbonSeparator6
        ' 
        RibbonSeparator6.Name = "RibbonSeparator6"
        ' 
        ' RB_Salva
        ' 
        RB_Salva.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_Salva.Icon"), Drawing.Image)))
        RB_Salva.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_Salva.Icon1"), Drawing.Image)))
        RB_Salva.Name = "RB_Salva"
        RB_Salva.Tag = TAG_Salva
        RB_Salva.Text = "Salva"
        ' 
        ' RB_SalvaConNome
        ' 
        RB_SalvaConNome.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_SalvaConNome.Icon"), Drawing.Image)))
        RB_SalvaConNome.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_SalvaConNome.Icon1"), Drawing.Image)))
        RB_SalvaConNome.Name = "RB_SalvaConNome"
        RB_SalvaConNome.Tag = TAG_SalvaConNome
        RB_SalvaConNome.Text = "Salva con nome"
        ' 
        ' RibbonBottomToolBar1
        ' 
        RibbonBottomToolBar1.Name = "RibbonBottomToolBar1"
        RibbonBottomToolBar1.Visible = False
        ' 
        ' RibbonConfigToolBar1
        ' 
        RibbonConfigToolBar1.Name = "RibbonConfigToolBar1"
        RibbonConfigToolBar1.Visible = False
        ' 
        ' RibbonQat1
        ' 
        RibbonQat1.Name = "RibbonQat1"
        RibbonQat1.Visible = False
        ' 
        ' RibbonTab1
        ' 
        RibbonTab1.Groups.Add(RibbonGroup3)
        RibbonTab1.Groups.Add(RibbonGroup1)
        RibbonTab1.Groups.Add(RibbonGroup4)
        RibbonTab1.Groups.Add(RibbonGroup2)
        RibbonTab1.Name = "RibbonTab1"
        RibbonTab1.Tag = "HomeTab"
        RibbonTab1.Text = "Home"
        ' 
        ' RibbonGroup3
        ' 
        RibbonGroup3.Items.Add(RB_AggiungiImmagine)
        RibbonGroup3.Items.Add(RB_RimuoviImmagine)
        RibbonGroup3.Items.Add(RB_CalibraImmagine)
        RibbonGroup3.Items.Add(RTB_TraslaRispettoAUnPunto)
        RibbonGroup3.Name = "RibbonGroup3"
        RibbonGroup3.Tag = "DxfGroup"
        RibbonGroup3.Text = "DXF"
        ' 
        ' RB_AggiungiImmagine
        ' 
        RB_AggiungiImmagine.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_AggiungiImmagine.Icon"), Drawing.Image)))
        RB_AggiungiImmagine.Name = "RB_AggiungiImmagine"
        RB_AggiungiImmagine.Tag = TAG_AggiungiImmagine
        RB_AggiungiImmagine.Text = "Aggiungi immagine"
        ' 
        ' RB_RimuoviImmagine
        ' 
        RB_RimuoviImmagine.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_RimuoviImmagine.Icon"), Drawing.Image)))
        RB_RimuoviImmagine.Name = "RB_RimuoviImmagine"
        RB_RimuoviImmagine.Tag = TAG_RimuoviImmagine
        RB_RimuoviImmagine.Text = "Rimuovi immagine"
        ' 
        ' RB_CalibraImmagine
        ' 
        RB_CalibraImmagine.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_CalibraImmagine.Icon"), Drawing.Image)))
        RB_CalibraImmagine.Name = "RB_CalibraImmagine"
        RB_CalibraImmagine.Tag = TAG_CalibraImmagine
        RB_CalibraImmagine.Text = "Calibra immagine"
        ' 
        ' RTB_TraslaRispettoAUnPunto
        ' 
        RTB_TraslaRispettoAUnPunto.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_TraslaRispettoAUnPunto.Icon"), Drawing.Image)))
        RTB_TraslaRispettoAUnPunto.Name = "RTB_TraslaRispettoAUnPunto"
        RTB_TraslaRispettoAUnPunto.Tag = TAG_TraslaRispettoAUnPunto
        RTB_TraslaRispettoAUnPunto.Text = "Trasla rispetto ad un punto"
        ' 
        ' RibbonGroup1
        ' 
        RibbonGroup1.Items.Add(RTB_Punto)
        RibbonGroup1.Items.Add(RTB_Poligono)
        RibbonGroup1.Items.Add(RTB_Circonferenza)
        RibbonGroup1.Items.Add(RibbonSeparator3)
        RibbonGroup1.Items.Add(RTB_Distanza)
        RibbonGroup1.Items.Add(RTB_CancellaPunti)
        RibbonGroup1.Items.Add(RibbonSeparator4)
        RibbonGroup1.Items.Add(RTB_Snap)
        RibbonGroup1.Items.Add(RTB_DividiPoligono)
        RibbonGroup1.Name = "RibbonGroup1"
        RibbonGroup1.Tag = "DrawGroup"
        RibbonGroup1.Text = "Disegna"
        ' 
        ' RTB_Punto
        ' 
        RTB_Punto.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_Punto.Icon"), Drawing.Image)))
        RTB_Punto.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RTB_Punto.Icon1"), Drawing.Image)))
        RTB_Punto.Name = "RTB_Punto"
        RTB_Punto.Tag = TAG_Punto
        RTB_Punto.Text = "Punto"
        ' 
        ' RTB_Poligono
        ' 
        RTB_Poligono.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_Poligono.Icon"), Drawing.Image)))
        RTB_Poligono.Name = "RTB_Poligono"
        RTB_Poligono.Tag = TAG_Poligono
        RTB_Poligono.Text = "Poligono"
        ' 
        ' RTB_Circonferenza
        ' 
        RTB_Circonferenza.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_Circonferenza.Icon"), Drawing.Image)))
        RTB_Circonferenza.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RTB_Circonferenza.Icon1"), Drawing.Image)))
        RTB_Circonferenza.Name = "RTB_Circonferenza"
        RTB_Circonferenza.Tag = TAG_Circonferenza
        RTB_Circonferenza.Text = "Circonferenza"
        ' 
        ' RibbonSeparator3
        ' 
        RibbonSeparator3.Name = "RibbonSeparator3"
        ' 
        ' RTB_Distanza
        ' 
        RTB_Distanza.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_Distanza.Icon"), Drawing.Image)))
        RTB_Distanza.Name = "RTB_Distanza"
        RTB_Distanza.Tag = TAG_Distanza
        RTB_Distanza.Text = "Distanza"
        ' 
        ' RTB_CancellaPunti
        ' 
        RTB_CancellaPunti.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_CancellaPunti.Icon"), Drawing.Image)))
        RTB_CancellaPunti.Name = "RTB_CancellaPunti"
        RTB_CancellaPunti.Tag = TAG_CancellaPunti
        RTB_CancellaPunti.Text = "Cancella"
        ' 
        ' RibbonSeparator4
        ' 
        RibbonSeparator4.Name = "RibbonSeparator4"
        ' 
        ' RTB_Snap
        ' 
        RTB_Snap.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_Snap.Icon"), Drawing.Image)))
        RTB_Snap.Name = "RTB_Snap"
        RTB_Snap.Tag = TAG_Snap
        RTB_Snap.Text = "Snap"
        ' 
        ' RTB_DividiPoligono
        ' 
        RTB_DividiPoligono.IconSet.Add(New C1.Framework.C1BitmapIcon("", New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_DividiPoligono.Icon"), Drawing.Image)))
        RTB_DividiPoligono.Name = "RTB_DividiPoligono"
        RTB_DividiPoligono.Tag = TAG_DividiPoligono
        RTB_DividiPoligono.Text = "Dividi poligono"
        ' 
        ' RibbonGroup4
        ' 
        RibbonGroup4.Items.Add(RB_ZoomIn)
        RibbonGroup4.Items.Add(RB_ZoomOut)
        RibbonGroup4.Items.Add(RB_ZoomAll)
        RibbonGroup4.Items.Add(RibbonSeparator2)
        RibbonGroup4.Items.Add(RTB_NumeroRegioni)
        RibbonGroup4.Name = "RibbonGroup4"
        RibbonGroup4.Tag = "ZoomGroup"
        RibbonGroup4.Text = "Zoom"
        ' 
        ' RB_ZoomIn
        ' 
        RB_ZoomIn.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_ZoomIn.Icon"), Drawing.Image)))
        RB_ZoomIn.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_ZoomIn.Icon1"), Drawing.Image)))
        RB_ZoomIn.Name = "RB_ZoomIn"
        RB_ZoomIn.Tag = TAG_ZoomIn
        RB_ZoomIn.Text = "Ingrandisci"
        ' 
        ' RB_ZoomOut
        ' 
        RB_ZoomOut.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_ZoomOut.Icon"), Drawing.Image)))
        RB_ZoomOut.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_ZoomOut.Icon1"), Drawing.Image)))
        RB_ZoomOut.Name = "RB_ZoomOut"
        RB_ZoomOut.Tag = TAG_ZoomOut
        RB_ZoomOut.Text = "Rimpicciolisci"
        ' 
        ' RB_ZoomAll
        ' 
        RB_ZoomAll.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_ZoomAll.Icon"), Drawing.Image)))
        RB_ZoomAll.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_ZoomAll.Icon1"), Drawing.Image)))
        RB_ZoomAll.Name = "RB_ZoomAll"
        RB_ZoomAll.Tag = TAG_ZoomAll
        RB_ZoomAll.Text = "Modello completo"
        ' 
        ' RibbonSeparator2
        ' 
        RibbonSeparator2.Name = "RibbonSeparator2"
        ' 
        ' RTB_NumeroRegioni
        ' 
        RTB_NumeroRegioni.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RTB_NumeroRegioni.Icon"), Drawing.Image)))
        RTB_NumeroRegioni.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RTB_NumeroRegioni.Icon1"), Drawing.Image)))
        RTB_NumeroRegioni.Name = "RTB_NumeroRegioni"
        RTB_NumeroRegioni.Tag = TAG_MostraNumeroRegioni
        RTB_NumeroRegioni.Text = "Numero delle regioni"
        ' 
        ' RibbonGroup2
        ' 
        RibbonGroup2.Items.Add(RB_Template)
        RibbonGroup2.Items.Add(RB_ImpostazioniMesh)
        RibbonGroup2.Name = "RibbonGroup2"
        RibbonGroup2.Tag = "HomeTab"
        RibbonGroup2.Text = "Impostazioni"
        ' 
        ' RB_Template
        ' 
        RB_Template.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_Template.Icon"), Drawing.Image)))
        RB_Template.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_Template.Icon1"), Drawing.Image)))
        RB_Template.Name = "RB_Template"
        RB_Template.Tag = TAG_Template
        RB_Template.Text = "Modelli"
        ' 
        ' RB_ImpostazioniMesh
        ' 
        RB_ImpostazioniMesh.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(32, 32), Color.Transparent, CType(resources.GetObject("RB_ImpostazioniMesh.Icon"), Drawing.Image)))
        RB_ImpostazioniMesh.IconSet.Add(New C1.Framework.C1BitmapIcon(Nothing, New Size(16, 16), Color.Transparent, CType(resources.GetObject("RB_ImpostazioniMesh.Icon1"), Drawing.Image)))
        RB_ImpostazioniMesh.Name = "RB_ImpostazioniMesh"
        RB_ImpostazioniMesh.Tag = TAG_ImpostazioniMesh
        RB_ImpostazioniMesh.Text = "Impostazioni"
        ' 
        ' RibbonTopToolBar1
        ' 
        RibbonTopToolBar1.Name = "RibbonTopToolBar1"
        RibbonTopToolBar1.Visible = False
        ' 
        ' C1StatusBar1
        ' 
        C1StatusBar1.LeftPaneItems.Add(RL_MouseCoord)
        C1StatusBar1.LeftPaneItems.Add(RibbonSeparator1)
        C1StatusBar1.LeftPaneItems.Add(Label_Regione)
        C1StatusBar1.Location = New Point(0, 659)
        C1StatusBar1.Name = "C1StatusBar1"
        C1StatusBar1.Size = New Size(1008, 22)
        ' 
        ' RL_MouseCoord
        ' 
        RL_MouseCoord.MinTextWidth = 75
        RL_MouseCoord.Name = "RL_MouseCoord"
        RL_MouseCoord.Text = "RibbonLabel2"
        ' 
        ' RibbonSeparator1
        ' 
        RibbonSeparator1.Name = "RibbonSeparator1"
        ' 
        ' Label_Regione
        ' 
        Label_Regione.Name = "Label_Regione"
        Label_Regione.Text = "Regione"
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.ColumnCount = 2
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 300F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TableLayoutPanel1.Controls.Add(Fg_Points, 0, 0)
        TableLayoutPanel1.Controls.Add(Fg_Regions, 1, 1)
        TableLayoutPanel1.Controls.Add(FlowLayoutPanel1, 1, 2)
        TableLayoutPanel1.Controls.Add(Canvas1, 1, 0)
        TableLayoutPanel1.Dock = DockStyle.Fill
        TableLayoutPanel1.Location = New Point(0, 127)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 3
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Percent, 100F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 200F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 40F))
        TableLayoutPanel1.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        TableLayoutPanel1.Size = New Size(1008, 532)
        TableLayoutPanel1.TabIndex = 2
        ' 
        ' Fg_Points
        ' 
        Fg_Points.BackColor = Color.White
        Fg_Points.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Fg_Points.Dock = DockStyle.Fill
        Fg_Points.ForeColor = Color.FromArgb(CByte(68), CByte(68), CByte(68))
        Fg_Points.Location = New Point(3, 3)
        Fg_Points.Name = "Fg_Points"
        TableLayoutPanel1.SetRowSpan(Fg_Points, 2)
        Fg_Points.Size = New Size(294, 486)
        Fg_Points.StyleInfo = resources.GetString("Fg_Points.StyleInfo")
        Fg_Points.TabIndex = 0
        C1ThemeController1.SetTheme(Fg_Points, "Office2010Blue")
        Fg_Points.Tree.LineColor = Color.FromArgb(CByte(153), CByte(153), CByte(153))
        Fg_Points.UseCompatibleTextRendering = True
        ' 
        ' Fg_Regions
        ' 
        Fg_Regions.BackColor = Color.White
        Fg_Regions.ColumnInfo = "10,1,0,0,0,85,Columns:"
        Fg_Regions.Dock = DockStyle.Fill
        Fg_Regions.ForeColor = Color.FromArgb(CByte(68), CByte(68), CByte(68))
        Fg_Regions.Location = New Point(303, 295)
        Fg_Regions.Name = "Fg_Regions"
        Fg_Regions.Size = New Size(702, 194)
        Fg_Regions.StyleInfo = resources.GetString("Fg_Regions.StyleInfo")
        Fg_Regions.TabIndex = 1
        C1ThemeController1.SetTheme(Fg_Regions, "Office2010Blue")
        Fg_Regions.Tree.LineColor = Color.FromArgb(CByte(153), CByte(153), CByte(153))
        ' 
        ' FlowLayoutPanel1
        ' 
        FlowLayoutPanel1.Controls.Add(B_Annulla)
        FlowLayoutPanel1.Controls.Add(B_Genera)
        FlowLayoutPanel1.Dock = DockStyle.Fill
        FlowLayoutPanel1.FlowDirection = FlowDirection.RightToLeft
        FlowLayoutPanel1.Location = New Point(303, 495)
        FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        FlowLayoutPanel1.Size = New Size(702, 34)
        FlowLayoutPanel1.TabIndex = 2
        ' 
        ' B_Annulla
        ' 
        B_Annulla.FlatStyle = FlatStyle.System
        B_Annulla.Location = New Point(599, 3)
        B_Annulla.Name = "B_Annulla"
        B_Annulla.Size = New Size(100, 23)
        B_Annulla.TabIndex = 1
        B_Annulla.Tag = "Cancel"
        B_Annulla.Text = "Annulla"
        B_Annulla.UseVisualStyleBackColor = True
        ' 
        ' B_Genera
        ' 
        B_Genera.FlatStyle = FlatStyle.System
        B_Genera.Location = New Point(493, 3)
        B_Genera.Name = "B_Genera"
        B_Genera.Size = New Size(100, 23)
        B_Genera.TabIndex = 0
        B_Genera.Tag = "Generate"
        B_Genera.Text = "Genera"
        B_Genera.UseVisualStyleBackColor = True
        ' 
        ' Canvas1
        ' 
        Canvas1.AllowMouseFunct = True
        Canvas1.AngleDistance = "5"
        Canvas1.BackColor = Color.White
        Canvas1.Controls.Add(TutorialArea1)
        Canvas1.Cursor = Cursors.Cross
        Canvas1.Dock = DockStyle.Fill
        Canvas1.DrawColor = Color.Black
        Canvas1.DrawSmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        Canvas1.DrawStyle = 0
        Canvas1.ForeColor = Color.Black
        Canvas1.GuideLines = False
        Canvas1.License = "Geostru"
        Canvas1.Location = New Point(304, 3)
        Canvas1.Margin = New Padding(4, 3, 4, 3)
        Canvas1.Name = "Canvas1"
        Canvas1.Size = New Size(700, 286)
        Canvas1.TabIndex = 3
        Canvas1.Trial = False
        Canvas1.ZoomRWindow = False
        ' 
        ' TutorialArea1
        ' 
        TutorialArea1.AutoScroll = True
        TutorialArea1.Location = New Point(26, 26)
        TutorialArea1.Name = "TutorialArea1"
        TutorialArea1.Size = New Size(129, 24)
        TutorialArea1.Stato = TutorialArea.Stati.INATTIVO
        TutorialArea1.TabIndex = 4
        C1ThemeController1.SetTheme(TutorialArea1, "Office2010Black")
        ' 
        ' Form_GenerazioneMesh
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(1008, 681)
        Controls.Add(TableLayoutPanel1)
        Controls.Add(C1StatusBar1)
        Controls.Add(C1Ribbon1)
        Font = New Font("Segoe UI", 8.25F)
        MinimizeBox = False
        MinimumSize = New Size(660, 500)
        Name = "Form_GenerazioneMesh"
        ShowIcon = False
        StartPosition = FormStartPosition.CenterParent
        Tag = "GenerationMesh"
        Text = "Generazione chunk delle asse"
        CType(C1Ribbon1, ComponentModel.ISupportInitialize).EndInit()
        CType(C1StatusBar1, ComponentModel.ISupportInitialize).EndInit()
        TableLayoutPanel1.ResumeLayout(False)
        CType(Fg_Points, ComponentModel.ISupportInitialize).EndInit()
        CType(Fg_Regions, ComponentModel.ISupportInitialize).EndInit()
        FlowLayoutPanel1.ResumeLayout(False)
        Canvas1.ResumeLayout(False)
        CType(C1ThemeController1, ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
