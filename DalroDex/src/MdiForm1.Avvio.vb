' Startup part of the main MDI window. On Load it adapts the ribbon to the software mode,
' translates the form, starts a new project, fills the shortcut tables and shows the drawing form
' inside the tab control. It then opens a project named on the command line, checks activation and
' demo state, starts the update machinery and accepts dropped project files. Two optional info
' bars, an AI promotion and a maintenance notice, are docked at the top just under the ribbon. The
' same maintenance expiry check also decides, through ServiziWebBloccati, whether web features are
' refused. FaseCorrente keeps the phase combo box one index ahead of the stored phase.
Imports System.IO
Imports Dormeto.Updater
Imports Dormeto.Updater.MsiToasts
Imports Dormeto.Updater._8._25
Imports Geostru.Translation
Imports C1.Win.Ribbon

Partial Public Class MdiForm1
    Inherits System.Windows.Forms.Form

    Friend Form_Disegno As Form_Disegno
    ''' <summary>
    ''' Maps a Keys value, modifiers included, to a ribbon command tag. Integer literals convert to
    ''' Keys. A key can appear only once per dictionary, because Add throws on a duplicate.
    ''' </summary>
    Public ShortcutDisegno As New Dictionary(Of Keys, Integer)
    Public ShortcutPlotRisultati As New Dictionary(Of Keys, Integer)
    ''' <summary>
    ''' Filled in Load: index 0 holds My.Resources.puntoGrigio and index 1 holds
    ''' My.Resources.puntoVerde.
    ''' </summary>
    Public ImmaginiTreeViews As New ImageList
    ''' <summary>
    ''' Shared across instances, so each new MdiForm1 constructor overwrites the instance made by
    ''' the previous one.
    ''' </summary>
    Public Shared gestoreFileCorrente As GestoreFileCorrente
    Private _faseCorrente As Integer
    Private TimerDemo As New Timer



#Region "   FINESTRA DORMETO AI"

    ''' <summary>
    ''' Removes any existing promo bar before deciding whether to show a new one, so repeated calls
    ''' never stack bars. The loop walks backwards so that a removal does not shift indices still to
    ''' be visited. Any exception is swallowed and the form is simply left without a bar.
    ''' </summary>
    Friend Sub MostraBarraDormetoAI()
        Try
            For i As Integer = Controls.Count - 1 To 0 Step -1
                If TypeOf Controls(i) Is DalroDex.DormetoAI.AIPromoInfoBar Then
                    Dim ctrl As Control = Controls(i)
                    Controls.Remove(ctrl)
                    ctrl.Dispose()
                End If
            Next
            Dim productKey As String = ProductKeyAI()
            If Not DalroDex.DormetoAI.Promo.ShouldShow(productKey) Then Exit Sub
            Dim promoBar As System.Windows.Forms.Control = DalroDex.DormetoAI.Promo.CreateInfoBar(productKey)
            promoBar.Dock = DockStyle.Top
            Controls.Add(promoBar)
            ' Sending the ribbon to the back gives it the last child index, and the bar then takes
            ' the index just before it. WinForms docks higher indices first, so the ribbon sits on
            ' the top edge and the bar directly beneath it. For example, with 5 controls the
            ' ribbon ends at index 4 and the bar at index 3.
            C1Ribbon1.SendToBack()
            Controls.SetChildIndex(promoBar, Controls.Count - 2)
        Catch
        End Try
    End Sub

    '========================================= DORMETOMAINTENANCE =======================================================

    Private Function ProductKeyManut() As String
        ' Every mode other than DALRODEX uses the RSL product key.
        Return If(SoftwareMode <> Module_Main.SoftwareModes.DALRODEX, DalroDexMan.PRODUCT_KEY_RSL, DalroDexMan.PRODUCT_KEY)
    End Function

    Private Sub DormetoMaint_Load(sender As Object, e As EventArgs) Handles Me.Load
        MostraBarraManutenzione()
    End Sub

    ''' <summary>
    ''' Follows the same remove-then-recreate pattern as the promo bar. It shows nothing when there
    ''' is no license object or when the expiration value cannot be converted to a Date.
    ''' </summary>
    Private Sub MostraBarraManutenzione()
        Try
            For i As Integer = Controls.Count - 1 To 0 Step -1
                If TypeOf Controls(i) Is DalroDex.DormetoMaintenance.MaintenanceInfoBar Then
                    Dim ctrl As Control = Controls(i)
                    Controls.Remove(ctrl)
                    ctrl.Dispose()
                End If
            Next
            Dim wp = ClassRegistrazione.LicenzaGPA_WP
            If wp Is Nothing Then Exit Sub
            Dim expDate As Date
            ' CDate converts using the current culture. An unparsable value ends the method
            ' silently instead of reaching the outer Catch.
            Try : expDate = CDate(wp.ExpirationDateReturnedActivation) : Catch : Exit Sub : End Try
            Dim productKey As String = ProductKeyManut()
            If Not DalroDex.DormetoMaintenance.Maintenance.ShouldShow(productKey, expDate) Then Exit Sub
            Dim infoBar As System.Windows.Forms.Control = DalroDex.DormetoMaintenance.Maintenance.CreateInfoBar(productKey, expDate)
            infoBar.Dock = DockStyle.Top
            Controls.Add(infoBar)
            C1Ribbon1.SendToBack()
            ' Places the bar directly under the ribbon, using the same index arithmetic as the
            ' promo bar.
            Controls.SetChildIndex(infoBar, Controls.Count - 2)
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when maintenance has expired, after showing the expired-feature message
    ''' owned by this form. A missing license, an unparsable date or any exception all return False,
    ''' so callers go ahead with the web feature.
    ''' </summary>
    Friend Function ServiziWebBloccati() As Boolean
        Try
            Dim wp = ClassRegistrazione.LicenzaGPA_WP
            If wp Is Nothing Then Return False

            Dim expDate As Date
            Try : expDate = CDate(wp.ExpirationDateReturnedActivation) : Catch : Return False : End Try

            If DalroDex.DormetoMaintenance.Maintenance.IsExpired(ProductKeyManut(), expDate) Then
                DalroDex.DormetoMaintenance.Maintenance.ShowExpiredFeatureMessage(Me, expDate)
                Return True
            End If

            Return False
        Catch
            Return False
        End Try
    End Function

#End Region

#Region "   PROPERTIES - INTERFACES"

    ''' <summary>
    ''' The combo box index is the phase plus one; for example, phase 0 selects item 1. The Set
    ''' writes SelectedIndex only when it differs from that value.
    ''' </summary>
    Public Property FaseCorrente As Integer
        Get
            Return _faseCorrente
        End Get
        Set(ByVal value As Integer)
            _faseCorrente = value
            If Not (RCB_Fase.SelectedIndex = value + 1) Then RCB_Fase.SelectedIndex = value + 1
        End Set
    End Property

#End Region ' PROPERTIES - INTERFACES

#Region "   EVENTS"

    Public Sub New()

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        gestoreFileCorrente = New GestoreFileCorrente(Me)
        ' The constructor creates a drawing form, but Load replaces it with a new instance. Only
        ' the one created in Load is bound to the tab control and shown.
        Me.Form_Disegno = New Form_Disegno(Me)
    End Sub

    ''' <summary>
    ''' Prefers an .ico file from the Image folder beside the executable and falls back to the
    ''' embedded resource named resName. If both fail, the current icon stays unchanged.
    ''' </summary>
    Private Sub SetWindowIcon(icoFile As String, resName As String)
        Try
            Dim applicationPath As String = System.Windows.Forms.Application.StartupPath
            Dim icoPath As String = Path.Combine(applicationPath, "Image", icoFile)
            If File.Exists(icoPath) Then
                Me.Icon = New Icon(icoPath)
                Exit Sub
            End If
        Catch
        End Try
        Try
            Me.Icon = CType(My.Resources.ResourceManager.GetObject(resName), Icon)
        Catch
        End Try
    End Sub

    Private Sub MdiForm1_Load(sender As Object, e As EventArgs) Handles Me.Load

        Me.ShowIcon = True
        ' Only the DALRODEX and RSL2D modes hide ribbon items here; any other mode keeps them all
        ' visible.
        Select Case SoftwareMode
            Case Module_Main.SoftwareModes.DALRODEX
                SetWindowIcon("DalroDexIcon32.ico", "DalroDexIcon32")
                RB_AnalisiRispostaSismica.Visible = False
                RB_Accelerogrammi.Visible = False
                RB_AggiungiNodimonitorizzati.Visible = False
                RCB_Sisma.Visible = False
            Case Module_Main.SoftwareModes.RSL2D
                SetWindowIcon("RSL2DIcon32.ico", "RSL2DIcon32")
                RB_AnalisiLineare.Visible = False
                RB_AnalisiNonLineare.Visible = False
                RibbonSeparator6.Visible = False
                RB_AnalisiFalda.Visible = False
                RB_AnalisiModale.Visible = False
                RibbonSeparator14.Visible = False
                RTB_AggiungiChiodi.Visible = False
                RM_ElementiLineari.Visible = False
                RM_Geosintetici.Visible = False
                RibbonSeparator10.Visible = False
        End Select

        ' These items are hidden or disabled whatever the software mode.
        RibbonButton2.Visible = False

        ' Hide
        RTB_SelezionaElementiDiContorno.Visible = False
        RTB_SelezionaRegione.Visible = False
        RibbonSeparator4.Visible = False
        RibbonLabel2.Visible = False

        ' Temporaneamente disabilitati
        RB_GridsSortByX.Enabled = False
        RB_GridsSortByY.Enabled = False
        RB_LinersSortX.Enabled = False
        RB_LinersSortY.Enabled = False
        RTB_AggiungiFrames.Enabled = False

        RibbonSeparator8.Visible = False
        RibbonSeparator9.Visible = False

        Me.ClosableTabControl1.Initialize()
        TranslateForm(Me)

        NuovoProgetto(True, True)

        CreateShortcuts()

        ImmaginiTreeViews.Images.Add(My.Resources.puntoGrigio)
        ImmaginiTreeViews.Images.Add(My.Resources.puntoVerde)

        ' Must exist before CreateRibbon, which hands this instance to Updater_Mdi.InitThread.
        Me.Form_Disegno = New Form_Disegno(Me)

        Me.ClosableTabControl1.BindForm(Me.Form_Disegno)
        Me.Form_Disegno.Show()

        CreateRibbon()

        ' Apri il file indicato da riga di comando
        ApriFileAvvio()

        ' Stato attivazione Licenza e Demo
        StatoAttivazione()
        ControllaDemo()
        InitAggiornamenti()

        ' Drag and drop is wired last, so drops are accepted only once loading has finished.
        Me.AllowDrop = True
        AddHandler Me.DragEnter, AddressOf MdiForm1_DragEnter
        AddHandler Me.DragDrop, AddressOf MdiForm1_DragDrop

    End Sub

    ''' <summary>
    ''' Offers a copy effect only for file drops; every other data format is refused.
    ''' </summary>
    Private Sub MdiForm1_DragEnter(sender As Object, e As DragEventArgs)
        If e.Data IsNot Nothing AndAlso e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Only the first dropped path is used. The extension from Path.GetExtension includes the dot
    ''' and is lower-cased, so estensioneFiles must be a lower-case extension with a leading dot to
    ''' match. Non-matching or missing files are ignored without a message.
    ''' </summary>
    Private Sub MdiForm1_DragDrop(sender As Object, e As DragEventArgs)
        If e.Data IsNot Nothing AndAlso e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim paths As String() = TryCast(e.Data.GetData(DataFormats.FileDrop), String())
            If paths IsNot Nothing AndAlso paths.Length > 0 Then
                Dim fn As String = paths(0)
                If File.Exists(fn) AndAlso Path.GetExtension(fn).ToLower = estensioneFiles Then ApriProgetto(False, fn)
            End If
        End If
    End Sub


#End Region ' EVENTS

#Region "   FORM"

    Private Sub InitAggiornamenti()

        ' The warning pane stays hidden until the update component chooses to show it; clicks on
        ' both panes go to StatusBar_PaneClick.
        PaneInformazioniVersioneWarning.Visible = False

        ClassPub.Aggiornamenti.Start(PaneInformazioniVersione, PaneInformazioniVersioneWarning, RB_ControllaAggiornamenti, ClassTranslate.Translate().CurrentLanguage, Me)

        RB_ControllaAggiornamenti.Enabled = True

        ' Pulizia cartelle temporanee
        UpdaterFlow.CleanupPreviousBackups()

        AddHandler PaneInformazioniVersione.Click, AddressOf StatusBar_PaneClick
        AddHandler PaneInformazioniVersioneWarning.Click, AddressOf StatusBar_PaneClick

    End Sub

    ''' <summary>
    ''' A click on the version pane opens the about box, while a click on the warning pane starts
    ''' the update check. CheckAndOfferAsync is not awaited, so the handler returns at once.
    ''' </summary>
    Public Sub StatusBar_PaneClick(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is PaneInformazioniVersione Then
            ClassRegistrazione.MostraAbout()
        ElseIf sender Is PaneInformazioniVersioneWarning Then
            UpdaterFlow.CheckAndOfferAsync()
        End If
    End Sub

    ''' <summary>
    ''' args(0) is the executable path, so args(1) is the first user argument and any further
    ''' arguments are ignored. Errors are swallowed.
    ''' </summary>
    Friend Sub ApriFileAvvio()
        Try
            Dim args As IReadOnlyList(Of String) = Environment.GetCommandLineArgs()
            If args.Count > 1 Then
                Dim fn As String = args(1)
                If File.Exists(fn) AndAlso Path.GetExtension(fn).ToLower = estensioneFiles Then ApriProgetto(False, fn)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' CheckUpdateUserCor fills g through its argument, and a value of 0 opens the activation
    ''' window. Unlike the maintenance checks, LicenzaGPA_WP is used here without a Nothing check.
    ''' </summary>
    Friend Sub StatoAttivazione()
        Dim result = False : Dim g As Short
        ClassRegistrazione.LicenzaGPA_WP.CheckUpdateUserCor("", g, False, result)
        If g = 0 Then
            ClassRegistrazione.MostraFinestraAttivazioneGPA_WP(ClassTranslate.Translate().CurrentLanguage)
        End If
    End Sub

    ''' <summary>
    ''' In DEMO mode, at the start there will be a waiting window. 
    ''' After 20 seconds the software closes.
    ''' </summary>
    Friend Sub ControllaDemo()
        If ClassRegistrazione.DEMO Then
            TimerDemo.Interval = 1000
            TimerDemo.Start()

            AddHandler TimerDemo.Tick, AddressOf TimerDemo_Tick
        Else
            TimerDemo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Milliseconds of demo time accumulated by TimerDemo_Tick.
    ''' </summary>
    Private pl As Integer

    ''' <summary>
    ''' Each tick adds 1000 to pl, and the label shows whole seconds. The value a drops by 10 per
    ''' tick (90 after the first tick) and is no longer applied once it reaches 0 at pl = 10000. End
    ''' runs on the first tick where pl exceeds 20000, that is at 21000, and terminates the process
    ''' at once.
    ''' </summary>
    Private Sub TimerDemo_Tick(ByVal sender As Object, ByVal e As EventArgs)
        pl += TimerDemo.Interval
        RibbonLabelCounter.Text = (pl / 1000).ToString
        Dim a As Integer = 100 - pl / 100
        If a > 0 Then Opacity = a
        If pl > 20000 Then End
    End Sub

    ''' <summary>
    ''' Both dictionaries are cleared first, so calling this again rebuilds them instead of throwing
    ''' on duplicate keys. The same key may map to different tags in the two tables.
    ''' </summary>
    Private Sub CreateShortcuts()

        ' FORM DISEGNO
        ShortcutDisegno.Clear()
        With ShortcutDisegno
            .Add(131155, TAG_Salva)
            .Add(196691, TAG_SalvaConNome)
            .Add(131149, TAG_ArchivioMateriali)
            .Add(131140, TAG_Dati)
            .Add(Keys.PageUp, TAG_FasePrecedente)
            .Add(Keys.PageDown, TAG_FaseSuccessiva)
            .Add(393287, TAG_SelezionaPolilinea)
            .Add(131143, TAG_SelezionaGruppoNodi)
            .Add(131138, TAG_AggiungiVincoli)
            .Add(Keys.Delete, TAG_EliminaSelezione)
            .Add(131151, TAG_OpzioniDisegno)
            .Add(Keys.F2, TAG_EvidenziaRegioni)
            .Add(Keys.F5, TAG_ZoomAll)
            .Add(131259, TAG_ZoomIn)
            .Add(131261, TAG_ZoomOut)
            .Add(Keys.Control Or Keys.P, TAG_Stampa)
            .Add(Keys.F12, TAG_CopiaImmagine)
            .Add(Keys.F1, TAG_Shortcut)
            .Add(Keys.Escape, TAG_Deseleziona) ' #9236
        End With

        ' FORM PLOT RISULTATI
        ShortcutPlotRisultati.Clear()
        With ShortcutPlotRisultati
            .Add(Keys.PageUp, TAG_FasePrecedente)
            .Add(Keys.PageDown, TAG_FaseSuccessiva)
            .Add(Keys.F3, TAG_ForzeInterne)
            .Add(Keys.F4, TAG_MostraSpettro)
            .Add(Keys.F5, TAG_ZoomAll)
            .Add(131259, TAG_ZoomIn)
            .Add(131261, TAG_ZoomOut)
            .Add(131151, TAG_OpzioniDisegno)
            .Add(Keys.F1, TAG_Shortcut)
        End With

    End Sub

#End Region ' FORM

#Region "   RIBBON"

    Friend Sub CreateRibbon()
        Me.RG_Nascosto.Visible = False
        ' The RSL group appears only in RSL2D mode.
        Me.RG_RSL.Visible = (SoftwareMode = Module_Main.SoftwareModes.RSL2D)
        Me.C1Ribbon1.ApplicationMenu.Text = GetProductName()
        AddRibbonHandler(Me.C1Ribbon1, AddressOf RibbonExecute)
        SetRibbonTextByLanguage(Me.C1Ribbon1)
        Set32IconRibbon(Me.C1Ribbon1, True)

        ' Vari items del Ribbon vanno tenuti nascosti per ragioni di interfaccia
        CorreggiDesignRibbon()


        Updater_Mdi.InitThread(Me, Me.Form_Disegno)


        ' RB_Salva is added both to the quick access toolbar and to the application menu's left
        ' pane.
        Me.C1Ribbon1.Qat.Items.Add(Me.RB_Shortcuts)
        Me.C1Ribbon1.Qat.Items.Add(Me.RB_Salva)
        Me.C1Ribbon1.Qat.Items.Add(Me.RB_OpzioniDisegno)
        Me.C1Ribbon1.Qat.Items.Add(Me.RB_ZoomAll)
        Me.C1Ribbon1.Qat.Items.Add(Me.RB_Stampa)

        Me.RibbonApplicationMenu1.LeftPaneItems.Add(Me.RB_Nuovo)
        Me.RibbonApplicationMenu1.LeftPaneItems.Add(Me.RB_Apri)
        Me.RibbonApplicationMenu1.LeftPaneItems.Add(Me.RB_ApriCartellaPrincipale)
        Me.RibbonApplicationMenu1.LeftPaneItems.Add(Me.RB_Salva)
        Me.RibbonApplicationMenu1.LeftPaneItems.Add(Me.RB_SalvaConNome)

        Me.RibbonApplicationMenu1.BottomPaneItems.Add(Me.RB_Chiudi)

        ' These plot-result buttons get the same tags that the zoom shortcuts map to.
        RB_ZoomAll_plotrisultati.Tag = TAG_ZoomAll
        RB_ZoomIn_plotrisultati.Tag = TAG_ZoomIn
        RB_ZoomOut_plotrisultati.Tag = TAG_ZoomOut

    End Sub

#Region "   Correzione del design del Ribbon che generatore"

    ''' <summary>
    ''' Vari items del Ribbon vanno tenuti nascosti per ragioni di interfaccia.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CorreggiDesignRibbon()

    End Sub

#End Region ' Correzione del design del Ribbon che generatore

#End Region ' RIBBON

#Region "   INPUT DATA"

    ''' <summary>
    ''' Replaces the contents of materiali and materialiBeam with two defaults each. Curve(0) is
    ''' read from gestoreCurveDecadimento, so at least one decay curve must already exist when this
    ''' runs.
    ''' </summary>
    Private Sub CaricaMaterialiDiDefault()
        With materiali
            .Clear()

            .Add(New Materiale("Soil_1", Color.LightGoldenrodYellow, 100000, 0.3, 1.0, 25.0, 1.0, 0.0, 0.0, 3846.153, 3846.153, 0.02, 240, 240, gestoreCurveDecadimento.Curve(0).Name, 100, 15, 36, 20, Materiale.CriteriDiRottura.EquivalentElastic, 0.000001, 0.000001))
            .Add(New Materiale("Soil_2", Color.LightBlue, 100000, 0.3, 1.0, 20.0, 1.0, 0.0, 0.0, 3846.153, 3846.153, 0.02, 240, 240, gestoreCurveDecadimento.Curve(0).Name, 100, 15, 36, 20, Materiale.CriteriDiRottura.EquivalentElastic, 0.0000020557, 0.0000020557))

        End With

        ' Materiali del contenitore timoscenko - da definire se si aggiungono altre proprieta.
        With materialiBeam
            .Clear()
            ' The two beam defaults differ only in name, color, the first numeric value and the
            ' value just before 100.0.
            .Add(New MaterialeBeam("B_1", System.Drawing.Color.Orange, 10000000, 0.01, 0.000675, 3846153.8461538, 0.00333333333333333, 25, 100.0, 0.2, 0.02))
            .Add(New MaterialeBeam("B_2", System.Drawing.Color.Salmon, 100000, 0.01, 0.000675, 3846153.8461538, 0.00333333333333333, 20, 100.0, 0.2, 0.02))
        End With

    End Sub

#End Region ' INPUT DATA

End Class
