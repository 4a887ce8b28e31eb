' Drives a seismic response analysis from a WinForms dialog. The constructor fills the combo boxes
' and then loads the saved settings into the controls through DataToGui. The Calculate button
' writes the controls back through GuiToData, shows a check dialog, and then calls Calcola.
' Calcola runs the solver on a background thread and keeps the UI thread pumping messages until
' that thread ends. Meanwhile the solver's progress events reach six progress bars through
' handlers that marshal onto the UI thread. Clicking the same button again, Close, or closing the
' form cancels the run through a shared CancellationTokenSource.
Imports System.Threading
Imports DaltaBex
Imports DaltaBex.Model

<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class Form_AnalisiRispostaSismica

    ''' <summary>
    ''' These are the four lifecycle states of a run. Assigning StatoAnalisi updates the title, the
    ''' progress bars and the Calculate button together.
    ''' </summary>
    Private Enum StatiAnalisi
        NonAvviato
        AnalisiInCorso
        Errore
        AnalisiCompletata
    End Enum

    ''' <summary>
    ''' Holds the worker that runs the solver. B_Calcola_Click and InterrompiCalcolo use IsAlive to
    ''' tell whether a run is in progress, so this reference is kept after the thread ends.
    ''' </summary>
    Private threadCalcolo As Thread
    ''' <summary>
    ''' Calcola resets this flag at the start of each run and InterrompiCalcolo sets it. It stops a
    ''' second cancel request from showing the message again, and it suppresses the error dialog
    ''' when the run ends in an exception after the user asked to stop.
    ''' </summary>
    Private interruzioneManuale As Boolean
    ''' <summary>
    ''' Calcola creates a new source for every run, so a cancel from an earlier run never reaches a
    ''' later one.
    ''' </summary>
    Private cts As CancellationTokenSource ' Token di annullamento
    Private token As CancellationToken    ' Token associato al calcolo

    Private _statoAnalisi As StatiAnalisi
    ''' <summary>
    ''' The setter stores the value first, because the Select Case and the If tests below read it
    ''' back through the getter. It then rebuilds the title, recolours the bars, and switches the
    ''' button caption between Interrupt and Calculate.
    ''' </summary>
    Private Property StatoAnalisi As StatiAnalisi
        Get
            Return _statoAnalisi
        End Get
        Set(value As StatiAnalisi)
            _statoAnalisi = value
            ' The title prefix comes from Lr applied to the form's Tag, followed by "_:" and the
            ' localized state text.
            Dim s As String = Lr(Tag, "") & "_:"
            Select Case StatoAnalisi
                Case StatiAnalisi.NonAvviato
                    Me.Text = s & Lr(1214, "_Not started_")
                Case StatiAnalisi.AnalisiInCorso
                    Me.Text = s & Lr(1215, "_Analysis in progress_")
                Case StatiAnalisi.Errore
                    Me.Text = s & Lr(1011, "_Error_")
                Case StatiAnalisi.AnalisiCompletata
                    Me.Text = s & Lr(1291, "_Analysis completed_")
            End Select
            ' Lists all six bars, so the recolouring and resetting below treat them the same way.
            Dim arr() As CustomProgressBar = {PB_ProStage, PB_ProModalAnalysis, PB_ProEarthquake, PB_ProModalAnalysis2, PB_ProIteration, PB_ProTimeHistory}
            ' On completion the bars turn semi-transparent green, with alpha 200, and keep their
            ' last values, so the final progress stays visible. Every other state resets them
            ' below.
            If StatoAnalisi = StatiAnalisi.AnalisiCompletata Then
                For Each x As CustomProgressBar In arr
                    x.ColoreBarra = Color.FromArgb(200, Color.YellowGreen)
                    x.Refresh()
                Next
            Else
                ' These are placeholder captions. The solver's text events replace them with live
                ' values while a run is in progress.
                PB_ProStage.CustomText = "_Analysis effectiveness_"
                PB_ProModalAnalysis.CustomText = "_Cycle:_"
                PB_ProEarthquake.CustomText = "_Earthquake:_"
                PB_ProModalAnalysis2.CustomText = "_OK Eigen:_"
                PB_ProIteration.CustomText = "_Iteration:_"
                PB_ProTimeHistory.CustomText = "_Time:_"
                For Each x As CustomProgressBar In arr
                    x.ColoreBarra = Color.FromArgb(200, Color.CornflowerBlue)
                    ' Moving Value back to Min makes a new run, an error or the initial state
                    ' start from empty bars.
                    x.Value = x.Min
                    x.Refresh()
                Next
            End If
            ' The same button both starts and interrupts a run. B_Calcola_Click decides which by
            ' checking threadCalcolo, not this caption.
            If StatoAnalisi = StatiAnalisi.AnalisiInCorso Then
                B_Calcola.Text = Lr(1188, "_Interrupt_")
            Else
                B_Calcola.Text = Lr(1149, "_Calculate_")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order matters here. The state is set after InitializeComponent so that the bars exist. The
    ''' combo boxes are filled before DataToGui so that its SelectedIndex assignments are in range.
    ''' </summary>
    Sub New()
        InitializeComponent()
        TranslateForm(Me)

        ' At 20 ms the bars are repainted about 50 times a second while a run is in progress,
        ' because Timer1 is enabled only around Calcola's wait loop.
        Timer1.Interval = 20

        ' Opens the dialog on the second tab.
        TabControl1.SelectedIndex = 1
        StatoAnalisi = StatiAnalisi.NonAvviato

        ' The item order must follow the TipiAnalisi enum, because the selection handler casts
        ' SelectedIndex straight to that enum and GuiToData stores the raw index.
        CB_TipoAnalisi.Items.Add(Lr(1474, "_Equivalent non-linear_"))
        CB_TipoAnalisi.Items.Add(Lr(1475, "_Undamped linear with variable damping_"))
        CB_TipoAnalisi.Items.Add(Lr(1476, "_Undamped linear with constant damping_"))
        CB_TipoAnalisi.Items.Add(Lr(1477, "_Dynamic linear with variable damping_"))

        ' The damping choice is also stored as a bare index, so this item order is part of the
        ' saved settings.
        CB_Smorzamento.Items.Add(Lr(1478, "_Curvature_"))
        CB_Smorzamento.Items.Add(Lr(1479, "_Modified Rayleigh_"))

        ' Labels are 1-based, but the saved index is 0-based. For example, the first material,
        ' named "Rock", appears as "1-Rock_ (Geologico)_" and is stored as index 0.
        For i = 0 To materiali.Count - 1
            CB_MaterialeBedrock.Items.Add((i + 1).ToString & "-" & materiali(i).Name & "_ (Geologico)_")
        Next

        DataToGui()
        ' The time-history bar starts with a 0–1000 range. The solver may replace these bounds
        ' through ProTimeHistory_MinChanged and ProTimeHistory_MaxChanged.
        PB_ProTimeHistory.Min = 0
        PB_ProTimeHistory.Max = 1000
        PB_ProTimeHistory.InvalidateOnTextChanged = False
    End Sub


    ''' <summary>
    ''' Copies the shared settings object into the controls. Setting CB_TipoAnalisi.SelectedIndex
    ''' raises its SelectedIndexChanged handler, which also sets which groups are enabled.
    ''' </summary>
    Private Sub DataToGui()
        With Module_Dati.settaggi_FormAnalisiRispostaSismica

            CB_TipoAnalisi.SelectedIndex = .TipoAnalisi

            CB_Smorzamento.SelectedIndex = .Smorzamento
            TB_nSmorz.Text = .NumeroSmorzamento
            TB_TolleranzaAnalisiSismica.Text = .TolleranzaAnalisiSismica
            TB_nIterAnalisiSismica.Text = .NumeroIterazioniAnalisiSismica

            TB_CoefRidDef.Text = .CoefRidDef
            Check_AggiornaFrequenza.Checked = .AggiornFrequenzaOgniIterazione

            ' Each radio button is set from its own comparison, so a stored value matching neither
            ' option leaves both unchecked.
            RB_Puntuale.Checked = .TipoMatriceMassa = Settaggi_FormAnalisiRispostaSismica.TipiMatriceMassa.Puntuale
            RB_Consistente.Checked = .TipoMatriceMassa = Settaggi_FormAnalisiRispostaSismica.TipiMatriceMassa.Consistente
            TB_TolleranzaMatriceMassa.Text = .TolleranzaMatriceMassa
            TB_nIterMatriceMassa.Text = .NumeroIterazioniMatriceMassa

            TB_Theta.Text = .Theta
            TB_MassaRayleigh.Text = .MassaRayleigh
            TB_RigidezzaRayleigh.Text = .RigidezzaRayleigh

            TB_Beta.Text = .Beta
            TB_Gamma.Text = .Gamma

            RB_ForzeEquivalenti.Checked = .TipoInputSismico = Settaggi_FormAnalisiRispostaSismica.TipiInputSismico.ForzeEquivalenti
            RB_MetodoMassaAddizionale.Checked = .TipoInputSismico = Settaggi_FormAnalisiRispostaSismica.TipiInputSismico.MetodoMassaAddizionale
            ' Clamps a stored bedrock index that no longer fits the current material list. With 3
            ' materials, a stored 5 becomes 0. With no materials it becomes -1, which means no
            ' selection.
            Dim matL As Integer = .MaterialeBedrock
            If matL >= CB_MaterialeBedrock.Items.Count Then matL = If(CB_MaterialeBedrock.Items.Count = 0, -1, 0)
            CB_MaterialeBedrock.SelectedIndex = matL
            TB_PenalitMassa.Text = .PenalitMassa

            Check_SenzaSpostRigidi.Checked = .SenzaSpostamentiRigidi
            Check_SpostVelRelativi.Checked = .SpostamentiEVelocitRelativi
            Check_ReazSupporti.Checked = .ReazioneSupporti
        End With
    End Sub

    ''' <summary>
    ''' Writes the controls back into the shared settings object. B_Calcola_Click calls it before
    ''' the check dialog and the solver run, so both see the values currently on screen.
    ''' </summary>
    Private Sub GuiToData()
        With Module_Dati.settaggi_FormAnalisiRispostaSismica

            ' The raw index is stored, so -1 is saved when nothing is selected.
            .TipoAnalisi = CB_TipoAnalisi.SelectedIndex

            .Smorzamento = CB_Smorzamento.SelectedIndex
            ' Each numeric text box is converted through ValR before it is stored.
            .NumeroSmorzamento = ValR(TB_nSmorz.Text)
            .TolleranzaAnalisiSismica = ValR(TB_TolleranzaAnalisiSismica.Text)
            .NumeroIterazioniAnalisiSismica = ValR(TB_nIterAnalisiSismica.Text)
            .CoefRidDef = ValR(TB_CoefRidDef.Text)
            .AggiornFrequenzaOgniIterazione = Check_AggiornaFrequenza.Checked

            ' Any state other than Puntuale checked, including both radios unchecked, is saved as
            ' Consistente.
            If RB_Puntuale.Checked Then
                .TipoMatriceMassa = Settaggi_FormAnalisiRispostaSismica.TipiMatriceMassa.Puntuale
            Else
                .TipoMatriceMassa = Settaggi_FormAnalisiRispostaSismica.TipiMatriceMassa.Consistente
            End If

            .TolleranzaMatriceMassa = ValR(TB_TolleranzaMatriceMassa.Text)
            .NumeroIterazioniMatriceMassa = ValR(TB_nIterMatriceMassa.Text)

            .Theta = ValR(TB_Theta.Text)
            .MassaRayleigh = ValR(TB_MassaRayleigh.Text)
            .RigidezzaRayleigh = ValR(TB_RigidezzaRayleigh.Text)

            .Beta = ValR(TB_Beta.Text)
            .Gamma = ValR(TB_Gamma.Text)

            ' As with the mass matrix, everything except ForzeEquivalenti checked is saved as
            ' MetodoMassaAddizionale.
            If RB_ForzeEquivalenti.Checked Then
                .TipoInputSismico = Settaggi_FormAnalisiRispostaSismica.TipiInputSismico.ForzeEquivalenti
            Else
                .TipoInputSismico = Settaggi_FormAnalisiRispostaSismica.TipiInputSismico.MetodoMassaAddizionale
            End If
            ' This can be -1 when the material list is empty, matching the clamp in DataToGui.
            .MaterialeBedrock = CB_MaterialeBedrock.SelectedIndex
            .PenalitMassa = ValR(TB_PenalitMassa.Text)

            .SenzaSpostamentiRigidi = Check_SenzaSpostRigidi.Checked
            .SpostamentiEVelocitRelativi = Check_SpostVelRelativi.Checked
            .ReazioneSupporti = Check_ReazSupporti.Checked
        End With
    End Sub

    ''' <summary>
    ''' Enables or disables groups of options according to the analysis type. An index that matches
    ''' no case, such as -1, leaves the enabled states as they are.
    ''' </summary>
    Private Sub CB_TipoAnalisi_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_TipoAnalisi.SelectedIndexChanged
        Select Case CType(CB_TipoAnalisi.SelectedIndex, Settaggi_FormAnalisiRispostaSismica.TipiAnalisi)
            Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.NonLineareEquivalente
                GB_AnalisiSismica.Enabled = True
                GB_ParametriAnalisiNonLineare.Enabled = False
                GB_Integrazione.Enabled = True
                GB_InputSismico.Enabled = True
                Check_SenzaSpostRigidi.Enabled = True
                Check_SpostVelRelativi.Enabled = True
                Check_ReazSupporti.Enabled = True
                RB_ForzeEquivalenti.Enabled = True
                GB_MatriceMassa.Enabled = True
            Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoVariabile
                GB_AnalisiSismica.Enabled = True
                GB_ParametriAnalisiNonLineare.Enabled = False
                GB_Integrazione.Enabled = True
                GB_InputSismico.Enabled = True
                Check_SenzaSpostRigidi.Enabled = True
                Check_SpostVelRelativi.Enabled = True
                Check_ReazSupporti.Enabled = True
                RB_ForzeEquivalenti.Enabled = True
                GB_MatriceMassa.Enabled = True
            ' Constant damping disables the analysis and integration groups and enables the
            ' non-linear parameters group. It also forces the additional-mass input, checking that
            ' option before disabling the equivalent-forces alternative.
            Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoCostante
                GB_AnalisiSismica.Enabled = False
                GB_ParametriAnalisiNonLineare.Enabled = True
                GB_Integrazione.Enabled = False
                RB_MetodoMassaAddizionale.Checked = True
                RB_ForzeEquivalenti.Enabled = False
                GB_MatriceMassa.Enabled = True
                GB_InputSismico.Enabled = True
                Check_SenzaSpostRigidi.Enabled = True
                Check_SpostVelRelativi.Enabled = True
                Check_ReazSupporti.Enabled = True
            ' Dynamic analysis disables the seismic input group and its three output checkboxes,
            ' but keeps the analysis, integration and mass matrix groups enabled.
            Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.Dinamica
                GB_AnalisiSismica.Enabled = True
                GB_ParametriAnalisiNonLineare.Enabled = False
                GB_Integrazione.Enabled = True
                GB_InputSismico.Enabled = False
                Check_SenzaSpostRigidi.Enabled = False
                Check_SpostVelRelativi.Enabled = False
                Check_ReazSupporti.Enabled = False
                RB_ForzeEquivalenti.Enabled = True
                GB_MatriceMassa.Enabled = True
        End Select
    End Sub

    ''' <summary>
    ''' Either starts a run or interrupts the current one. During a run this handler is reached from
    ''' inside Calcola's DoEvents loop, so it executes nested within that earlier call.
    ''' </summary>
    Private Sub B_Calcola_Click(sender As Object, e As EventArgs) Handles B_Calcola.Click
        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            InterrompiCalcolo()
            Exit Sub
        End If
        ' Previous results are cleared before the check dialog, so cancelling the dialog still
        ' leaves no stale results.
        risultati = Nothing

        GuiToData()

        ' The run starts only if the check dialog returns something other than Cancel. The dialog
        ' is disposed as soon as it closes.
        Using X As New Form_ControlliAnalisiRSL
            If X.ShowDialog = DialogResult.Cancel Then Exit Sub
        End Using

        Calcola()
    End Sub

    ' Metodo per avviare il calcolo numerico
    Private Sub Calcola()
        ' Both locals are assigned inside the worker lambda and read here after the thread has
        ' finished. If CreaSolver throws, the solver stays Nothing and the error is set.
        Dim solverCalcolo As Solver
        Dim erroreCalcolo As Exception
        interruzioneManuale = False
        StatoAnalisi = StatiAnalisi.AnalisiInCorso
        risultati = Nothing
        ' Lets the new title, reset bars and Interrupt caption paint before the worker starts.
        Application.DoEvents()

        ' The token is kept in a field and passed to solver.Calcola. InterrompiCalcolo cancels it
        ' through cts.
        cts = New CancellationTokenSource()
        token = cts.Token

        ' The worker creates the solver, subscribes every progress event of its RSL event manager
        ' to the handlers below, and then runs the calculation.
        threadCalcolo = New Thread(Sub()
                                       Try
                                           solverCalcolo = CreaSolver(FinestreAvvioCalcolo.AnalisiRispostaSismica)
                                           With solverCalcolo.GetRSLEventManager
                                               AddHandler .ProTimeHistory_MinChanged_Event, AddressOf ProTimeHistory_MinChanged
                                               AddHandler .ProTimeHistory_MaxChanged_Event, AddressOf ProTimeHistory_MaxChanged
                                               AddHandler .ProTimeHistory_ValChanged_Event, AddressOf ProTimeHistory_ValChanged
                                               AddHandler .LblCycles_TextChanged_Event, AddressOf LblCycles_TextChanged
                                               AddHandler .LblTimeValue_TextChanged_Event, AddressOf LblTimeValue_TextChanged

                                               AddHandler .ProIteration_MinChanged_Event, AddressOf ProIteration_MinChanged
                                               AddHandler .ProIteration_MaxChanged_Event, AddressOf ProIteration_MaxChanged
                                               AddHandler .ProIteration_ValChanged_Event, AddressOf ProIteration_ValChanged
                                               AddHandler .LblIterValue_TextChanged_Event, AddressOf lblIterValue_TextChanged
                                               AddHandler .LblErrorValue_TextChanged_Event, AddressOf LblErrorValue_TextChanged

                                               AddHandler .ProModalAnalysis2_MinChanged_Event, AddressOf ProModalAnalysis2_MinChanged
                                               AddHandler .ProModalAnalysis2_MaxChanged_Event, AddressOf ProModalAnalysis2_MaxChanged
                                               AddHandler .ProModalAnalysis2_ValChanged_Event, AddressOf ProModalAnalysis2_ValChanged
                                               AddHandler .LblOKEigen_TextChanged_Event, AddressOf LblOKEigen_TextChanged

                                               AddHandler .ProEarthquake_MinChanged_Event, AddressOf ProEarthquake_MinChanged
                                               AddHandler .ProEarthquake_MaxChanged_Event, AddressOf ProEarthquake_MaxChanged
                                               AddHandler .ProEarthquake_ValChanged_Event, AddressOf ProEarthquake_ValChanged
                                               AddHandler .LblEarthquakeValue_TextChanged_Event, AddressOf LblEarthquakeValue_TextChanged

                                               AddHandler .ProModalAnalysis_MinChanged_Event, AddressOf ProModalAnalysis_MinChanged
                                               AddHandler .ProModalAnalysis_MaxChanged_Event, AddressOf ProModalAnalysis_MaxChanged
                                               AddHandler .ProModalAnalysis_ValChanged_Event, AddressOf ProModalAnalysis_ValChanged
                                               AddHandler .LblOKEigen1_TextChanged_Event, AddressOf LblOKEigen1_TextChanged

                                               AddHandler .ProStage_MinChanged_Event, AddressOf ProStage_MinChanged
                                               AddHandler .ProStage_MaxChanged_Event, AddressOf ProStage_MaxChanged
                                               AddHandler .ProStage_ValChanged_Event, AddressOf ProStage_ValChanged
                                               AddHandler .LblStageNumber_TextChanged_Event, AddressOf lblStageNumber_TextChanged
                                           End With
                                           ' Blocks the worker until the calculation returns or
                                           ' throws. Cancellation reaches the solver only through
                                           ' this token.
                                           solverCalcolo.Calcola(token)
                                       Catch ex As Exception
                                           ' The exception is caught and stored instead of
                                           ' escaping the thread, because an unhandled exception
                                           ' on a thread would end the whole process.
                                           erroreCalcolo = ex
                                       End Try
                                   End Sub)
        ' As a background thread, the worker does not keep the process alive if the application
        ' exits during a run.
        threadCalcolo.IsBackground = True
        threadCalcolo.Start()

        ' The UI thread spins here, pumping messages until the worker ends. The handlers' Invoke
        ' calls block the worker until this loop processes them, and clicks on Interrupt or Close
        ' are also handled from inside this loop.
        Timer1.Enabled = True
        Do While threadCalcolo.IsAlive
            Application.DoEvents()
        Loop
        Timer1.Enabled = False


        ' Any caught exception marks the run as failed. Otherwise the run counts as completed, so
        ' how cancellation shows up depends on whether solver.Calcola throws when the token is
        ' cancelled.
        If erroreCalcolo IsNot Nothing Then
            StatoAnalisi = StatiAnalisi.Errore
            ' When the user asked to stop, the error state is set without a message box.
            If interruzioneManuale = False Then MessageBox.Show(Lr(1217, "_An error occurred during this analysis_") + Environment.NewLine + Environment.NewLine + FormattaErrore(erroreCalcolo), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            risultati = Nothing
        Else
            StatoAnalisi = StatiAnalisi.AnalisiCompletata
            ' The solver's output is wrapped in RisultatiEstesi and published through risultati.
            risultati = New RisultatiEstesi(solverCalcolo.GeneraRisultati())
        End If


        ' The handlers are detached so the solver's event manager no longer references this form.
        ' If solver creation failed, nothing was subscribed and this step is skipped.
        If solverCalcolo IsNot Nothing Then
            With solverCalcolo.GetRSLEventManager
                RemoveHandler .ProTimeHistory_MinChanged_Event, AddressOf ProTimeHistory_MinChanged
                RemoveHandler .ProTimeHistory_MaxChanged_Event, AddressOf ProTimeHistory_MaxChanged
                RemoveHandler .ProTimeHistory_ValChanged_Event, AddressOf ProTimeHistory_ValChanged
                RemoveHandler .LblCycles_TextChanged_Event, AddressOf LblCycles_TextChanged
                RemoveHandler .LblTimeValue_TextChanged_Event, AddressOf LblTimeValue_TextChanged

                RemoveHandler .ProIteration_MinChanged_Event, AddressOf ProIteration_MinChanged
                RemoveHandler .ProIteration_MaxChanged_Event, AddressOf ProIteration_MaxChanged
                RemoveHandler .ProIteration_ValChanged_Event, AddressOf ProIteration_ValChanged
                RemoveHandler .LblIterValue_TextChanged_Event, AddressOf lblIterValue_TextChanged
                RemoveHandler .LblErrorValue_TextChanged_Event, AddressOf LblErrorValue_TextChanged

                RemoveHandler .ProModalAnalysis2_MinChanged_Event, AddressOf ProModalAnalysis2_MinChanged
                RemoveHandler .ProModalAnalysis2_MaxChanged_Event, AddressOf ProModalAnalysis2_MaxChanged
                RemoveHandler .ProModalAnalysis2_ValChanged_Event, AddressOf ProModalAnalysis2_ValChanged
                RemoveHandler .LblOKEigen_TextChanged_Event, AddressOf LblOKEigen_TextChanged

                RemoveHandler .ProEarthquake_MinChanged_Event, AddressOf ProEarthquake_MinChanged
                RemoveHandler .ProEarthquake_MaxChanged_Event, AddressOf ProEarthquake_MaxChanged
                RemoveHandler .ProEarthquake_ValChanged_Event, AddressOf ProEarthquake_ValChanged
                RemoveHandler .LblEarthquakeValue_TextChanged_Event, AddressOf LblEarthquakeValue_TextChanged

                RemoveHandler .ProModalAnalysis_MinChanged_Event, AddressOf ProModalAnalysis_MinChanged
                RemoveHandler .ProModalAnalysis_MaxChanged_Event, AddressOf ProModalAnalysis_MaxChanged
                RemoveHandler .ProModalAnalysis_ValChanged_Event, AddressOf ProModalAnalysis_ValChanged
                RemoveHandler .LblOKEigen1_TextChanged_Event, AddressOf LblOKEigen1_TextChanged

                RemoveHandler .ProStage_MinChanged_Event, AddressOf ProStage_MinChanged
                RemoveHandler .ProStage_MaxChanged_Event, AddressOf ProStage_MaxChanged
                RemoveHandler .ProStage_ValChanged_Event, AddressOf ProStage_ValChanged
                RemoveHandler .LblStageNumber_TextChanged_Event, AddressOf lblStageNumber_TextChanged
            End With
            ' Timer1 is already stopped, so these calls paint the final values the last events
            ' left on the bars.
            PB_ProTimeHistory.Refresh()
            PB_ProIteration.Refresh()
            PB_ProModalAnalysis.Refresh()
            PB_ProEarthquake.Refresh()
            PB_ProModalAnalysis2.Refresh()
            PB_ProStage.Refresh()
        End If

    End Sub


#Region "Calcola_FinestraProgress"


    ''' <summary>
    ''' This handler shows the pattern used by every progress handler below. Off the UI thread it
    ''' marshals through Invoke, skipping the update if the form's handle does not exist. Values are
    ''' capped at Max, so with Max 100 an event value of 130 shows as 100. There is no lower cap.
    ''' </summary>
    Private Sub ProIteration_ValChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProIteration.Value = If(e < PB_ProIteration.Max, e, PB_ProIteration.Max)
                                           End Sub)
        Else
            PB_ProIteration.Value = If(e < PB_ProIteration.Max, e, PB_ProIteration.Max)
        End If
    End Sub
    ''' <summary>
    ''' Replaces the iteration bar's upper bound. Value is not re-clamped here, but later ValChanged
    ''' events clamp against the new bound.
    ''' </summary>
    Private Sub ProIteration_MaxChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProIteration.Max = e
                                           End Sub)
        Else
            PB_ProIteration.Max = e
        End If
    End Sub
    ''' <summary>
    ''' Sets the iteration bar's lower bound. It is not checked against Max or Value.
    ''' </summary>
    Private Sub ProIteration_MinChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProIteration.Min = e
                                           End Sub)
        Else
            PB_ProIteration.Min = e
        End If
    End Sub

    ''' <summary>
    ''' These fields cache the last cycle text and time text. Each of the two events supplies only
    ''' its own half of the time-history caption, and the whole caption is rebuilt from both fields.
    ''' </summary>
    Dim ProTimeHistoryTXT1 As String
    Dim ProTimeHistoryTXT2 As String
    ''' <summary>
    ''' Stores the cycle text and rebuilds the time-history caption with the time text last
    ''' received.
    ''' </summary>
    Private Sub LblCycles_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               ProTimeHistoryTXT1 = e
                                               PB_ProTimeHistory.CustomText = CreaTestoProTileHistory(ProTimeHistoryTXT1, ProTimeHistoryTXT2)
                                           End Sub)
        Else
            ProTimeHistoryTXT1 = e
            PB_ProTimeHistory.CustomText = CreaTestoProTileHistory(ProTimeHistoryTXT1, ProTimeHistoryTXT2)
        End If
    End Sub

    ''' <summary>
    ''' Stores the time text and rebuilds the caption with the cycle text last received.
    ''' </summary>
    Private Sub LblTimeValue_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               ProTimeHistoryTXT2 = e
                                               PB_ProTimeHistory.CustomText = CreaTestoProTileHistory(ProTimeHistoryTXT1, ProTimeHistoryTXT2)
                                           End Sub)
        Else
            ProTimeHistoryTXT2 = e
            PB_ProTimeHistory.CustomText = CreaTestoProTileHistory(ProTimeHistoryTXT1, ProTimeHistoryTXT2)
        End If
    End Sub

    ''' <summary>
    ''' For example, the cycle text "3/10" and the time text "1.25 s" give "Time: 3/10 1.25 s". A
    ''' half not yet received is Nothing, which concatenates as an empty string.
    ''' </summary>
    Private Function CreaTestoProTileHistory(lblCyclesTXT1 As String, lblCyclesTXT2 As String) As String
        Return "Time: " & lblCyclesTXT1 & " " & lblCyclesTXT2
    End Function
    ''' <summary>
    ''' Moves the time-history bar, capped at its current Max. The constructor sets that Max to 1000
    ''' unless the solver changes it.
    ''' </summary>
    Private Sub ProTimeHistory_ValChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProTimeHistory.Value = If(e < PB_ProTimeHistory.Max, e, PB_ProTimeHistory.Max)
                                           End Sub)
        Else
            PB_ProTimeHistory.Value = If(e < PB_ProTimeHistory.Max, e, PB_ProTimeHistory.Max)
        End If
    End Sub
    ''' <summary>
    ''' The solver's range replaces the default 0–1000 set in the constructor.
    ''' </summary>
    Private Sub ProTimeHistory_MaxChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProTimeHistory.Max = e
                                           End Sub)
        Else
            PB_ProTimeHistory.Max = e
        End If
    End Sub
    Private Sub ProTimeHistory_MinChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProTimeHistory.Min = e
                                           End Sub)
        Else
            PB_ProTimeHistory.Min = e
        End If
    End Sub

    ''' <summary>
    ''' Returns True while a run is alive, so callers can refuse to close. Only the first call per
    ''' run cancels the token and shows the notice. Later calls return True straight away, and the
    ''' function returns False when nothing is running.
    ''' </summary>
    Private Function InterrompiCalcolo() As Boolean
        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            If interruzioneManuale Then Return True
            interruzioneManuale = True
            cts.Cancel()
            ' The notice appears right after the cancel request. It does not wait for the worker,
            ' which ends later and lets Calcola's loop finish.
            MessageBox.Show(Lr(1216, "_Running calculations are interrupting. Please wait a moment..._"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Closing is cancelled whenever a run is alive. The first attempt also requests cancellation,
    ''' so the user has to close again once the run has stopped.
    ''' </summary>
    Private Sub Form_AnalisiLineare_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If InterrompiCalcolo() Then
            Me.DialogResult = DialogResult.None
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' These fields cache the iteration-number text and the error text, which arrive through
    ''' separate events and share one caption on the iteration bar.
    ''' </summary>
    Dim ProIterationTXT1 As String
    Dim ProIterationTXT2 As String
    ''' <summary>
    ''' Stores the iteration-number text and rebuilds the iteration caption with the error text last
    ''' received.
    ''' </summary>
    Private Sub lblIterValue_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               ProIterationTXT1 = e
                                               PB_ProIteration.CustomText = CreaTestoProIteration(ProIterationTXT1, ProIterationTXT2)
                                           End Sub)
        Else
            ProIterationTXT1 = e
            PB_ProIteration.CustomText = CreaTestoProIteration(ProIterationTXT1, ProIterationTXT2)
        End If
    End Sub

    ''' <summary>
    ''' Stores the error text and rebuilds the iteration caption with the iteration-number text last
    ''' received.
    ''' </summary>
    Private Sub LblErrorValue_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               ProIterationTXT2 = e
                                               PB_ProIteration.CustomText = CreaTestoProIteration(ProIterationTXT1, ProIterationTXT2)
                                           End Sub)
        Else
            ProIterationTXT2 = e
            PB_ProIteration.CustomText = CreaTestoProIteration(ProIterationTXT1, ProIterationTXT2)
        End If
    End Sub

    ''' <summary>
    ''' For example, the texts "7" and "0.003" give "Iteration: 7 0.003".
    ''' </summary>
    Private Function CreaTestoProIteration(proIterationTXT1 As String, proIterationTXT2 As String) As String
        Return "Iteration: " & proIterationTXT1 & " " & proIterationTXT2
    End Function

    ''' <summary>
    ''' The LblOKEigen event feeds PB_ProModalAnalysis2. LblOKEigen1 feeds PB_ProModalAnalysis
    ''' further down.
    ''' </summary>
    Private Sub LblOKEigen_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis2.CustomText = "OK Eigen: " & e
                                           End Sub)
        Else
            PB_ProModalAnalysis2.CustomText = "OK Eigen: " & e
        End If
    End Sub
    ''' <summary>
    ''' Moves the PB_ProModalAnalysis2 bar, capped at its current Max.
    ''' </summary>
    Private Sub ProModalAnalysis2_ValChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis2.Value = If(e < PB_ProModalAnalysis2.Max, e, PB_ProModalAnalysis2.Max)
                                           End Sub)
        Else
            PB_ProModalAnalysis2.Value = If(e < PB_ProModalAnalysis2.Max, e, PB_ProModalAnalysis2.Max)
        End If
    End Sub
    Private Sub ProModalAnalysis2_MaxChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis2.Max = e
                                           End Sub)
        Else
            PB_ProModalAnalysis2.Max = e
        End If
    End Sub
    Private Sub ProModalAnalysis2_MinChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis2.Min = e
                                           End Sub)
        Else
            PB_ProModalAnalysis2.Min = e
        End If
    End Sub

    ''' <summary>
    ''' The earthquake handlers drive PB_ProEarthquake in the same way as the other bars: the value
    ''' is capped at Max, and Min and Max are set as received.
    ''' </summary>
    Private Sub ProEarthquake_ValChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProEarthquake.Value = If(e < PB_ProEarthquake.Max, e, PB_ProEarthquake.Max)
                                           End Sub)
        Else
            PB_ProEarthquake.Value = If(e < PB_ProEarthquake.Max, e, PB_ProEarthquake.Max)
        End If
    End Sub
    Private Sub ProEarthquake_MaxChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProEarthquake.Max = e
                                           End Sub)
        Else
            PB_ProEarthquake.Max = e
        End If
    End Sub
    Private Sub ProEarthquake_MinChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProEarthquake.Min = e
                                           End Sub)
        Else
            PB_ProEarthquake.Min = e
        End If
    End Sub
    ''' <summary>
    ''' Unlike the time and iteration captions, this caption depends on a single event, so no text
    ''' is cached.
    ''' </summary>
    Private Sub LblEarthquakeValue_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProEarthquake.CustomText = "Earthquake: " & e
                                           End Sub)
        Else
            PB_ProEarthquake.CustomText = "Earthquake: " & e
        End If
    End Sub

    ''' <summary>
    ''' The PB_ProModalAnalysis bar is driven by its own event trio and by LblOKEigen1_TextChanged.
    ''' </summary>
    Private Sub ProModalAnalysis_ValChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis.Value = If(e < PB_ProModalAnalysis.Max, e, PB_ProModalAnalysis.Max)
                                           End Sub)
        Else
            PB_ProModalAnalysis.Value = If(e < PB_ProModalAnalysis.Max, e, PB_ProModalAnalysis.Max)
        End If
    End Sub
    Private Sub ProModalAnalysis_MaxChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis.Max = e
                                           End Sub)
        Else
            PB_ProModalAnalysis.Max = e
        End If
    End Sub
    Private Sub ProModalAnalysis_MinChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis.Min = e
                                           End Sub)
        Else
            PB_ProModalAnalysis.Min = e
        End If
    End Sub
    ''' <summary>
    ''' Writes the caption of PB_ProModalAnalysis, not of the bar that LblOKEigen_TextChanged
    ''' updates.
    ''' </summary>
    Private Sub LblOKEigen1_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProModalAnalysis.CustomText = "OK Eigen: " & e
                                           End Sub)
        Else
            PB_ProModalAnalysis.CustomText = "OK Eigen: " & e
        End If
    End Sub

    ''' <summary>
    ''' The stage handlers follow the same cap-at-Max pattern, and their caption uses the "Stage: "
    ''' prefix.
    ''' </summary>
    Private Sub ProStage_ValChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProStage.Value = If(e < PB_ProStage.Max, e, PB_ProStage.Max)
                                           End Sub)
        Else
            PB_ProStage.Value = If(e < PB_ProStage.Max, e, PB_ProStage.Max)
        End If
    End Sub
    Private Sub ProStage_MaxChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProStage.Max = e
                                           End Sub)
        Else
            PB_ProStage.Max = e
        End If
    End Sub
    Private Sub ProStage_MinChanged(sender As Object, e As Integer)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProStage.Min = e
                                           End Sub)
        Else
            PB_ProStage.Min = e
        End If
    End Sub
    Private Sub lblStageNumber_TextChanged(sender As Object, e As String)
        If InvokeRequired Then
            If IsHandleCreated Then Invoke(Sub()
                                               PB_ProStage.CustomText = "Stage: " & e
                                           End Sub)
        Else
            PB_ProStage.CustomText = "Stage: " & e
        End If
    End Sub

    ''' <summary>
    ''' Forces a repaint of all six bars on each tick. Timer1 runs only while Calcola waits for the
    ''' worker.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        PB_ProTimeHistory.Refresh()
        PB_ProIteration.Refresh()
        PB_ProModalAnalysis.Refresh()
        PB_ProEarthquake.Refresh()
        PB_ProModalAnalysis2.Refresh()
        PB_ProStage.Refresh()
    End Sub

#End Region

    ''' <summary>
    ''' Requests cancellation if a run is alive, then tries to close. During a run, FormClosing
    ''' calls InterrompiCalcolo again, which now returns True without another message, so the form
    ''' stays open.
    ''' </summary>
    Private Sub B_Chiudi_Click(sender As Object, e As EventArgs) Handles B_Chiudi.Click
        InterrompiCalcolo()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' A single tooltip is shared by all six progress bars.
    ''' </summary>
    Friend WithEvents ToolTip1 As New ToolTip
    Private Sub ProgressBar1_MouseEnter(sender As Object, e As EventArgs) Handles PB_ProEarthquake.MouseEnter, PB_ProIteration.MouseEnter, PB_ProModalAnalysis.MouseEnter, PB_ProModalAnalysis2.MouseEnter, PB_ProStage.MouseEnter, PB_ProTimeHistory.MouseEnter
        ' Shows the bar's current caption, with each "_;_" in the text turned into a line break.
        ' The delay settings below are assigned after Show, so they take effect from the next
        ' tooltip.
        ToolTip1.Show(CType(sender, CustomProgressBar).CustomText.Replace("_;_", Environment.NewLine), sender)
        ToolTip1.AutoPopDelay = 3000
        ToolTip1.InitialDelay = 0
        ToolTip1.ReshowDelay = 0
        ToolTip1.ShowAlways = True
    End Sub

End Class
