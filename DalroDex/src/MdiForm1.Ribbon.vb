' Routes every ribbon and toolbar command of the main MDI form to its action by comparing the
' numeric Tag of the sender control with TAG_ constants in one If/ElseIf chain. Most branches
' either open a modal dialog inside a Using block and redraw Form_Disegno when it returns OK, or
' arm a drawing tool on Form_Disegno. The branches read and change shared form state: the material
' lists and the element collections that index into them, the phase list fasi with FaseCorrente
' and the RCB_Fase combo, and the tab control that hosts the drawing and results forms.
' GetCurrentCad picks the canvas of whichever of those forms is on the selected tab, so print,
' image copy and DXF export act on the view the user is looking at.
Imports DalroDex.DatiGenerali.DaltaBex.Soil


Imports System.Drawing.Imaging
Imports Geostru.xDirectCad
Imports Geostru.Translation
Imports Geostru.Updater
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Imports C1.Calculator.Rpn
Imports Geostru.xDirectCad.xDirectCad_NET8
Imports DalroDex.Fire
Imports DalroDex.DalroDexNET8
Imports Geostru.Utility_NET8
Imports DalroDex.DatiGenerali.DaltaBex.Soil.SoilLayering

Partial Public Class MdiForm1
    Inherits Form

    ''' <summary>
    ''' Sub per eseguire richieste provenienti dalle griglie e dalle toolbar
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub RibbonExecute(sender As Object, e As EventArgs)

        ' sender is typed Object, so Tag and later ToolTip are resolved by late binding at run
        ' time; a sender without those members fails there.
        Dim senderTAG As Object = sender.Tag
        ' A missing or non-numeric Tag ends the call silently, so the numeric comparisons below
        ' always get a number-like value.
        If Not IsNumeric(senderTAG) Then Exit Sub

        ' The comparisons are tested in order and the first match wins, so two TAG_ constants with
        ' the same value would always reach only the earlier branch.
        If senderTAG = TAG_Nuovo Then
            NuovoProgetto(True, True)
        ElseIf senderTAG = TAG_Apri Then
            ApriProgetto(False, Nothing)
        ElseIf senderTAG = TAG_ApriCartellaPrincipale Then
            ApriProgetto(True, Nothing)
        ElseIf senderTAG = TAG_FileRecenti Then
            ' A recent-file entry passes its ToolTip text as the second argument, where the plain
            ' open commands pass Nothing.
            ApriProgetto(False, sender.ToolTip)
        ElseIf senderTAG = TAG_Salva Then
            ' Save and Save As differ only in the argument: the current file held by
            ' gestoreFileCorrente, or Nothing.
            SalvaProgetto(gestoreFileCorrente.CurrentFile)
        ElseIf senderTAG = TAG_SalvaConNome Then
            SalvaProgetto(Nothing)

        ElseIf senderTAG = TAG_DatiGenerali Then
            Using form_DatiGenerali As Form_DatiGenerali = New Form_DatiGenerali
                form_DatiGenerali.ShowDialog()
            End Using


        ElseIf senderTAG = TAG_ArchivioMateriali Then
            Using form_ArchivioMateriali As Form_ArchivioMateriali = New Form_ArchivioMateriali()
                ' After the material archive is confirmed, every element's IdMaterial is treated
                ' as an index into its material list, and any index at or past the end of that
                ' list is repaired below.
                If form_ArchivioMateriali.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Dim esistonoMaterialiElementi As Boolean = False
                    Dim elementiSenzaMateriale As New List(Of Integer)
                    For Each elementoPiano As ElementoPiano In elementiPiani
                        ' Only distinct out-of-range indices are collected; with materiali.Count =
                        ' 3 and elements using 3, 5 and 5, the list becomes {3, 5}.
                        If elementoPiano.IdMaterial >= materiali.Count Then
                            If Not elementiSenzaMateriale.Contains(elementoPiano.IdMaterial) Then
                                elementiSenzaMateriale.Add(elementoPiano.IdMaterial)
                            End If
                        End If
                    Next
                    If elementiSenzaMateriale.Count > 0 Then
                        ' The warning is shown once here, and the flag stops the beam-material
                        ' pass below from showing it a second time.
                        MessageBox.Show(Lr(1643, df.sf(129888)), Nothing, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        esistonoMaterialiElementi = True
                        For i As Integer = 0 To elementiSenzaMateriale.Count - 1
                            ' The list is padded with red placeholder materials until the index is
                            ' valid: for {3, 5} with Count 3, the first pass adds one item (Count
                            ' 4), the second adds two (Count 6), so indices 3, 4 and 5 all exist.
                            Do While materiali.Count <= elementiSenzaMateriale(i)
                            materiali.Add(New Materiale(df.sf(129965), Drawing.Color.Red, 100000, 0.3, 1, 25, 1, 0, 0, 3846.153, 3846.153, 0.02, 240, 240,
                                                    gestoreCurveDecadimento.Curve(0).Name, 100, 15, 36, 20, Materiale.CriteriDiRottura.EquivalentElastic, 0.000001, 0.000001))
                            Loop
                        Next
                    End If
                    ' The same list is reused for the beam-type materials, because geosintetici,
                    ' elementiLineari and chiodi all index into materialiBeam rather than
                    ' materiali.
                    elementiSenzaMateriale.Clear()
                    For Each geosintetico As Geosintetico In geosintetici
                        If geosintetico.IdMaterial >= materialiBeam.Count Then
                            If Not elementiSenzaMateriale.Contains(geosintetico.IdMaterial) Then
                                elementiSenzaMateriale.Add(geosintetico.IdMaterial)
                            End If
                        End If
                    Next
                    For Each elementolineare As ElementoLineare In elementiLineari
                        If elementolineare.IdMaterial >= materialiBeam.Count Then
                            If Not elementiSenzaMateriale.Contains(elementolineare.IdMaterial) Then
                                elementiSenzaMateriale.Add(elementolineare.IdMaterial)
                            End If
                        End If
                    Next
                    For Each chiodo As Chiodo In chiodi
                        If chiodo.IdMaterial >= materialiBeam.Count Then
                            If Not elementiSenzaMateriale.Contains(chiodo.IdMaterial) Then
                                elementiSenzaMateriale.Add(chiodo.IdMaterial)
                            End If
                        End If
                    Next
                    If elementiSenzaMateriale.Count > 0 Then
                        ' The warning appears only if the first pass did not already show it, so
                        ' the user sees at most one message per confirmation.
                        If esistonoMaterialiElementi = False Then MessageBox.Show(Lr(1643, df.sf(129888)), Nothing, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        For i As Integer = 0 To elementiSenzaMateriale.Count - 1
                            ' Same padding rule as above, with MaterialeBeam placeholders, so
                            ' every collected index becomes a valid position in materialiBeam.
                            Do While materialiBeam.Count <= elementiSenzaMateriale(i)
                            materialiBeam.Add(New MaterialeBeam(df.sf(129965), Drawing.Color.Red, 10000000, 0.01, 0.000675, 3846153.8, 0.0033333334, 25, 100, 0.2, 0.02))
                            Loop
                        Next
                    End If
                    ' The redraw happens only on OK; cancelling the archive leaves the lists and
                    ' the drawing untouched.
                    Me.Form_Disegno.Redraw(False)
                End If
            End Using

        ElseIf senderTAG = TAG_GenerazioneMesh Then
            GenerazioneMesh()
        ElseIf senderTAG = TAG_InfittimentoMesh Then
            ' The active tool is reset and the selection cleared before refining the mesh, and the
            ' same two steps come before the higher-order conversion below.
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_None
            Me.Form_Disegno.ClearSelezioneGenerica()
            InfittimentoMesh()
        ElseIf senderTAG = TAG_TrasfElemOrdSUp Then
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_None
            Me.Form_Disegno.ClearSelezioneGenerica()
            TrasformaElementiOrdineSuperiore()

        ElseIf senderTAG = TAG_Dati Then
            Using form_dati As Form_Dati = New Form_Dati(Me)
                If form_dati.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Me.Form_Disegno.Redraw(False)
                End If
            End Using


        ElseIf senderTAG = TAG_FasiDiCostruzione Then
            Using form_FasiDiCostruzione As Form_FasiDiCostruzione = New Form_FasiDiCostruzione(fasi)
                If form_FasiDiCostruzione.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    ' The edited phase list replaces fasi, and the ribbon combo is rebuilt from it
                    ' before FaseCorrente is checked.
                    fasi = form_FasiDiCostruzione.fasi
                    CaricaFasiNellaRibbon()
                    ' FaseCorrente is clamped to the last index: with 5 phases, current phase 4
                    ' and two phases deleted, it becomes 2; an empty list leaves it at -1.
                    If Me.FaseCorrente > fasi.Count - 1 Then Me.FaseCorrente = fasi.Count - 1
                    CorrezioneDatiDopoModificaFasi(True)
                    Me.Form_Disegno.Redraw(False)
                End If
            End Using

        ElseIf senderTAG = TAG_FaseCorrente Then
            ' The combo item index is one ahead of the phase index, so item 0 sets FaseCorrente to
            ' -1 and item 3 sets it to 2.
            Me.FaseCorrente = RCB_Fase.SelectedIndex - 1
            Me.Form_Disegno.Redraw(False)

        ElseIf senderTAG = TAG_FasePrecedente Then
            If RCB_Fase.SelectedIndex > 0 Then
                ' Previous and next only move RCB_Fase.SelectedIndex, stopping at the first and
                ' the last item; this branch itself sets neither FaseCorrente nor a redraw.
                RCB_Fase.SelectedIndex -= 1
            End If


        ElseIf senderTAG = TAG_FaseSuccessiva Then
            If RCB_Fase.SelectedIndex < RCB_Fase.Items.Count - 1 Then
                RCB_Fase.SelectedIndex += 1
            End If


        ElseIf senderTAG = TAG_SelezionaPolilinea Then
            ' The polygon selection tool is armed only if the selection-choice dialog returns OK.
            If Me.Form_Disegno.form_SceltaSelezione.ShowDialog(Me) = DialogResult.OK Then
                Me.Form_Disegno.Tool = Form_Disegno.Tools.T_SelezioneGenericaPoligono
            End If
        ElseIf senderTAG = TAG_SelezionaNodoSingolo Then
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_SelezionaNodoSingolo
        ElseIf senderTAG = TAG_SelezionaGruppoNodi Then
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_SelezionaNodiRettangolo
        ElseIf senderTAG = TAG_SelezionaElementiDiContorno Then
        ElseIf senderTAG = TAG_SelezionaRegione Then

        ElseIf senderTAG = TAG_AggiungiVincoli Then
            Me.Form_Disegno.AggiungiVincoli()

        ElseIf senderTAG = TAG_AggiungiCarichiNodali Then
            Me.Form_Disegno.AggiungiCarichi()

        ElseIf senderTAG = TAG_AggiungiCarichiDistribuiti Then
            ' The current tool and selection are cleared and the view redrawn before the
            ' distributed-load tool is armed, so no earlier selection stays on screen.
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_None
            Me.Form_Disegno.ClearSelezioneGenerica()
            Me.Form_Disegno.Redraw(False)
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_CarichiDistribuiti


        ElseIf senderTAG = TAG_AggiungiChiodi Then
            ' controlloMaterialiBeam gates the nail, linear-element and geosynthetic tools: each
            ' tool is armed only when it returns True.
            If controlloMaterialiBeam() Then
                Me.Form_Disegno.Tool = Form_Disegno.Tools.T_Chiodo
            End If

        ElseIf senderTAG = TAG_AggiungiFalda Then
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_Falda
            Me.Form_Disegno.Redraw(False)

        ElseIf senderTAG = TAG_CarichiGravitazionali Then
            Using f As Form_Dati = New Form_Dati(Me, Form_Dati.Views.CarichiGravitazionali)
                If f.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Me.Form_Disegno.Redraw(False)
                End If
            End Using
        ElseIf senderTAG = TAG_AggiungiNodiLineari OrElse senderTAG = TAG_AggiungiFrames Then
        ElseIf senderTAG = TAG_AggiungiElementiLineari Then
            If controlloMaterialiBeam() Then
                Me.Form_Disegno.Tool = Form_Disegno.Tools.T_ElementoLiner
            End If
        ElseIf senderTAG = TAG_LinersSortByX OrElse senderTAG = TAG_LinersSortByY Then

        ElseIf senderTAG = TAG_AggiungiGeosintetici Then
            If controlloMaterialiBeam() Then
                Me.Form_Disegno.Tool = Form_Disegno.Tools.T_Geosintetico
            End If
        ElseIf senderTAG = TAG_GridSortByX OrElse senderTAG = TAG_GridSortByY Then

        ElseIf senderTAG = TAG_AggiungiNodimonitorizzati Then
            Me.Form_Disegno.AggiungiNodimonitorizzati()

        ElseIf senderTAG = TAG_Distanza Then
            ' The distance tool toggles: a second click while it is active switches back to no
            ' tool.
            If Me.Form_Disegno.Tool <> Form_Disegno.Tools.T_Distanza Then
                Me.Form_Disegno.Tool = Form_Disegno.Tools.T_Distanza
            Else
                Me.Form_Disegno.Tool = Form_Disegno.Tools.T_None
            End If

        ElseIf senderTAG = TAG_EliminaSelezione Then
            EliminaSelezione()

        ElseIf senderTAG = TAG_AnalisiLineare Then
            ' Each analysis first calls ControllaDatiNecessari; a non-Nothing result is shown as a
            ' message and the analysis dialog is not opened.
            Dim DatiMancanti As String = ControllaDatiNecessari()
            If DatiMancanti IsNot Nothing Then
                MessageBox.Show(DatiMancanti, GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Using form_AnalisiLineare As Form_AnalisiLineare = New Form_AnalisiLineare
                form_AnalisiLineare.ShowDialog(Me)
            End Using

        ElseIf senderTAG = TAG_AnalisiNonLineare Then
            Dim DatiMancanti As String = ControllaDatiNecessari()
            If DatiMancanti IsNot Nothing Then
                MessageBox.Show(DatiMancanti, GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Using form_AnalisiNonLineare As Form_AnalisiNonLineare = New Form_AnalisiNonLineare
                form_AnalisiNonLineare.ShowDialog(Me)
            End Using

        ElseIf senderTAG = TAG_AnalisiConFalda Then
            Dim DatiMancanti As String = ControllaDatiNecessari()
            If DatiMancanti IsNot Nothing Then
                MessageBox.Show(DatiMancanti, GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Using form_AnalisiConFalda As Form_AnalisiConFalda = New Form_AnalisiConFalda
                form_AnalisiConFalda.ShowDialog(Me)
            End Using
        ElseIf senderTAG = TAG_AnalisiModale Then
            Dim DatiMancanti As String = ControllaDatiNecessari()
            If DatiMancanti IsNot Nothing Then
                MessageBox.Show(DatiMancanti, GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            Using form_AnalisiModale As Form_AnalisiModale = New Form_AnalisiModale
                form_AnalisiModale.ShowDialog(Me)
            End Using


        ElseIf senderTAG = TAG_Accelerogrammi Then

            Using form_Accelerogrammi As Form_Accelerogrammi = New Form_Accelerogrammi(accelerogrammi)
                form_Accelerogrammi.ShowDialog(Me)
            End Using

        ElseIf senderTAG = TAG_AnalisiRispostaSismica Then

            Using form_AnalisiRispostaSismica As Form_AnalisiRispostaSismica = New Form_AnalisiRispostaSismica()
                form_AnalisiRispostaSismica.ShowDialog(Me)
            End Using
            ' After the seismic response dialog the ribbon phases are reloaded and FaseCorrente
            ' clamped whatever the dialog returned, since that dialog is not checked for OK.
            CaricaFasiNellaRibbon()
            If Me.FaseCorrente > fasi.Count - 1 Then Me.FaseCorrente = fasi.Count - 1
            Me.Form_Disegno.Redraw(False)

        ElseIf senderTAG = TAG_PlotRisultati Then

            ' An existing results tab is reused: a tab whose first control is exactly of type
            ' Form_Risultati is selected together with the contextual ribbon tab, and no second
            ' results form is created.
            For Each Tab As TabPage In ClosableTabControl1.TabPages
                If Tab.Controls IsNot Nothing AndAlso Tab.Controls.Count > 0 AndAlso Tab.Controls(0).GetType = GetType(Form_Risultati) Then
                    ClosableTabControl1.SelectedTab = Tab
                    Me.C1Ribbon1.SelectedTab = ContextualTabRisultati.Tabs(0)
                    Exit Sub
                End If
            Next

            ' When no results tab exists, a new form is bound to the tab control, shown, and its
            ' contextual ribbon tab made visible and selected.
            Dim form_risultati As Form_Risultati = New Form_Risultati(Me)
            ClosableTabControl1.BindForm(form_risultati)
            form_risultati.Show()
            ContextualTabRisultati.Visible = True
            Me.C1Ribbon1.SelectedTab = ContextualTabRisultati.Tabs(0)

        ElseIf senderTAG = TAG_RisultatiNumerici Then
            ' With no results loaded, the command does nothing.
            If risultati IsNot Nothing Then
                Using form_RisultatiNumerici = New Form_RisultatiNumerici(risultati.RisultatiCore, ImmaginiTreeViews)
                    form_RisultatiNumerici.ShowDialog(Me)
                End Using
            End If

        ElseIf senderTAG = TAG_OpzioniDisegno Then
            Using form_OpzioniDiseg As Form_OpzioniDisegno = New Form_OpzioniDisegno
                If form_OpzioniDiseg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    Me.Form_Disegno.Redraw(False)
                End If
            End Using

        ElseIf senderTAG = TAG_EvidenziaRegioni Then
            ' Region highlighting is a toggle that flips a drawing option and redraws.
            opzioniDisegno.OD_Regioni = Not opzioniDisegno.OD_Regioni
            Me.Form_Disegno.Redraw(False)

        ElseIf senderTAG = TAG_ZoomAll Then
            Me.Form_Disegno.Canvas1.ZoomAll()

        ElseIf senderTAG = TAG_ZoomIn Then
            Me.Form_Disegno.Canvas1.ZoomIn()

        ElseIf senderTAG = TAG_ZoomOut Then
            Me.Form_Disegno.Canvas1.ZoomOut()

        ElseIf senderTAG = TAG_Stampa Then

            ' Printing, image copy and DXF export act on the canvas of the selected tab; when
            ' GetCurrentCad returns Nothing they do nothing.
            Dim Cad As Canvas = GetCurrentCad()
            If Cad IsNot Nothing Then
                ' The print settings receive the current interface language in upper case,
                ' followed by fixed numeric arguments.
                Dim stampa As New Geostru.xDirectCad.GCadPrint.GCadPrintSettings(Geostru.Translation.ClassTranslate.Translate().CurrentLanguage.ToUpper(), 0, 100, 100, 0, 1, 1)
                Using form_stampa As New Geostru.xDirectCad.GCadPrint(Cad.ActiveDocument, stampa)
                    form_stampa.ShowDialog(Me)
                End Using
            End If


        ElseIf senderTAG = TAG_CopiaImmagine Then
            Dim Cad As Canvas = GetCurrentCad()
            If Cad IsNot Nothing Then
                Using NotifyIconRegistrazione As New System.Windows.Forms.NotifyIcon
                    Clipboard.Clear()
                    ' The current view is rendered at 1920 by 1080 pixels, placed on the
                    ' clipboard, and the bitmap disposed when the Using block ends.
                    Using bmpVista = Cad.GetBitmapCurrentView(1920, 1080)
                        Clipboard.SetImage(bmpVista)
                    End Using
                    Notify(GetProductName(), Icon, df.sf(129116))
                End Using
            End If

        ElseIf senderTAG = TAG_DXF Then
            Dim Cad As Canvas = GetCurrentCad()
            If Cad IsNot Nothing Then
                ' The DXF export is started through its own interface with an empty string
                ' argument.
                Cad.ActiveDocument.DXFExportGUI("")
            End If

        ElseIf senderTAG = TAG_Relazione Then
            Me.Form_Disegno.CreaRelazione()

        ElseIf senderTAG = TAG_Shortcut Then

            Using form_shortcut As Form_Shortcut = New Form_Shortcut(ShortcutDisegno, ShortcutPlotRisultati)
                form_shortcut.ShowDialog(Me)
            End Using

        ElseIf senderTAG = TAG_CambiaLingua Then

            Module_Utility.CambiaLingua(Me, GetProductName())

        ElseIf senderTAG = TAG_Supporto Then

            ' UseShellExecute is set so the shell opens the target with its associated handler.
            Process.Start(New ProcessStartInfo(df.sf(129089)) With {.UseShellExecute = True})

        ElseIf senderTAG = TAG_Help Then

            ' Any failure to open the help file is caught and ignored, so the command then does
            ' nothing visible.
            Try
                Process.Start(New ProcessStartInfo(ClassPub.HelpFile) With {.UseShellExecute = True})
            Catch
            End Try

        ElseIf senderTAG = TAG_Registrazione Then

            ClassRegistrazione.MostraFinestraAttivazioneGPA_WP(Geostru.Translation.ClassTranslate.Translate().CurrentLanguage)
        ElseIf senderTAG = TAG_InfoSoftware Then

            ClassRegistrazione.MostraAbout()

        ElseIf senderTAG = TAG_ControllaAggiornamenti Then

            ' The update check is started without being awaited, so RibbonExecute returns before
            ' the check completes.
            UpdaterFlow.CheckAndOfferAsync()

        ElseIf senderTAG = TAG_Deseleziona Then

            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_None
            Me.Form_Disegno.ClearSelezioneGenerica()
            Me.Form_Disegno.Redraw(False)

        ElseIf senderTAG = TAG_Chiudi Then
            ' Closing the main form goes through its normal close sequence, as any other close
            ' request would.
            Me.Close()

        End If

    End Sub

    ''' <summary>
    ''' Returns the Canvas1 of the Form_Disegno or Form_Risultati hosted as the first control of the
    ''' selected tab, and Nothing when no tab is selected, the tab is empty, or it hosts another
    ''' kind of control.
    ''' </summary>
    Private Function GetCurrentCad() As Canvas
        If ClosableTabControl1.SelectedTab Is Nothing Then
            Return Nothing
        ElseIf ClosableTabControl1.SelectedTab.Controls.Count = 0 Then
            Return Nothing
        ElseIf TypeOf ClosableTabControl1.SelectedTab.Controls(0) Is Form_Disegno Then
            ' The assignment from Control to Form_Disegno is an implicit narrowing conversion,
            ' which cannot fail here because the TypeOf check above has already confirmed the
            ' type.
            Dim Form As Form_Disegno = ClosableTabControl1.SelectedTab.Controls(0)
            Return Form.Canvas1
        ElseIf TypeOf ClosableTabControl1.SelectedTab.Controls(0) Is Form_Risultati Then
            Dim Form As Form_Risultati = ClosableTabControl1.SelectedTab.Controls(0)
            Return Form.Canvas1
        Else
            Return Nothing
        End If
    End Function


End Class
