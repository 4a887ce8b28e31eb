' Shows and edits the settings for a nonlinear analysis, and runs the solver from the same window.
' The constructor fills the option lists, and then DataToGui copies the values from
' Module_Dati.settaggi_FormAnalisiNonLineare and the stagedAnalysis list into the controls.
' Clicking B_Calcola calls GuiToData to store the controls back, then Calcola starts the solver on
' a background thread and pumps UI messages until that thread ends, while Timer1 refreshes the
' progress bar. The thread, its CancellationTokenSource and the interruzioneManuale flag are
' shared with InterrompiCalcolo, which B_Calcola, B_Chiudi and FormClosing all call to stop a run.
' The StatoAnalisi setter keeps the title, the progress bar and the button caption in step with
' the run.
Imports System.Threading
Imports C1.Win.FlexGrid
Imports DaltaBex

Partial Public Class Form_AnalisiNonLineare
    ''' <summary>
    ''' Background thread running the solver; its IsAlive state is how the click and close handlers
    ''' tell whether a run is active.
    ''' </summary>
    Private threadCalcolo As Thread
    ''' <summary>
    ''' Reset at the start of each run and set by InterrompiCalcolo, so a second stop request shows
    ''' no second message and Calcola does not show the error box when a cancelled run ends in an
    ''' exception.
    ''' </summary>
    Private interruzioneManuale As Boolean
    ''' <summary>
    ''' A new source is created for each run in Calcola; its token goes to solutore.Calcola, and
    ''' InterrompiCalcolo cancels it.
    ''' </summary>
    Private cts As CancellationTokenSource
    Private token As CancellationToken
    Private _statoAnalisi As StatiAnalisi

    Private Enum StatiAnalisi
        NonAvviato
        AnalisiInCorso
        Errore
        AnalisiCompletata
    End Enum

    ''' <summary>
    ''' Setting the state rebuilds the whole UI status, so callers only assign StatoAnalisi and
    ''' never touch the title or caption themselves.
    ''' </summary>
    Private Property StatoAnalisi As StatiAnalisi
        Get
            Return _statoAnalisi
        End Get
        Set(value As StatiAnalisi)
            _statoAnalisi = value

            ' Select Case reads the getter, which already returns the value just stored above.
            Dim titolo As String = Lr(Tag) & df.sf(51235)
            Select Case StatoAnalisi
                Case StatiAnalisi.NonAvviato
                    Text = titolo & 1214.Lr
                Case StatiAnalisi.AnalisiInCorso
                    Text = titolo & 1215.Lr

                Case StatiAnalisi.Errore
                    Text = titolo & 1011.Lr

                Case StatiAnalisi.AnalisiCompletata
                    Text = titolo & 1291.Lr
                    System.Media.SystemSounds.Exclamation.Play()

            End Select

            ' Only a completed run tints the bar; every other state resets it, so an error or a
            ' new run clears the previous progress.
            If StatoAnalisi = StatiAnalisi.AnalisiCompletata Then
                ProgressBarFrmAnalysis1.SetProgressColor(Color.FromArgb(200, Color.YellowGreen))
            Else
                ProgressBarFrmAnalysis1.ResetProgressbar()
            End If

            ' B_Calcola doubles as the stop button while a run is active, matching the IsAlive
            ' check in its click handler.
            If StatoAnalisi = StatiAnalisi.AnalisiInCorso Then
                B_Calcola.Text = 1188.Lr
            Else
                B_Calcola.Text = 1149.Lr
            End If


        End Set
    End Property
    ''' <summary>
    ''' The combo items must be added before DataToGui runs, because it assigns stored SelectedIndex
    ''' values, and an index past the item count makes the ComboBox throw.
    ''' </summary>
    Sub New()

        ' 调用"InitializeComponent"。
        InitializeComponent()
        TranslateForm(Me)
        ' 在 InitializeComponent() 调用之后加入任何初试设定

        Timer1.Interval = 20
        Me.CB_ControlloAnalisi.Enabled = False
        RB_EstrapolazioneTensioniGauss.Enabled = False
        RB_EstrapolazioneTensioniGauss.Checked = True
        RB_SCP.Enabled = False
        ' CB_FormeModali is placed over TB_Kv with its right edge aligned to TB_Kv, and starts
        ' hidden; CB_ForzeSismiche_SelectedIndexChanged shows one or the other, so the two share
        ' that spot.
        CB_FormeModali.Left = TB_Kv.Right - CB_FormeModali.Width
        CB_FormeModali.Top = TB_Kv.Top
        CB_FormeModali.Visible = False

        ' Sets the initial title and the B_Calcola caption through the setter.
        StatoAnalisi = StatiAnalisi.NonAvviato

        CB_FattoreSicurezza.Items.Add(1388.Lr)
        CB_FattoreSicurezza.Items.Add(1389.Lr)
        CB_FattoreSicurezza.Items.Add(1390.Lr)


        CB_ControlloAnalisi.Items.Add(1380.Lr)
        CB_ControlloAnalisi.Items.Add(1380.Lr)

        CB_ControlloAnalisi.SelectedIndex = 0

        CB_RigidTangente.Items.Add(1381.Lr)
        CB_RigidTangente.Items.Add(1382.Lr)

        CB_MohrCoulomb.Items.Add(1383.Lr)

        CB_VonMisses.Items.Add(1384.Lr)
        CB_VonMisses.Items.Add(1385.Lr)

        CB_AcquaDelTerreno.Items.Add(1236.Lr)
        CB_AcquaDelTerreno.Items.Add(1237.Lr)
        CB_AcquaDelTerreno.Items.Add(1238.Lr)

        CB_TensioneGeostaticaIniziale.Items.Add(1236.Lr)
        CB_TensioneGeostaticaIniziale.Items.Add(1239.Lr)
        CB_TensioneGeostaticaIniziale.Items.Add(1240.Lr)


        With CB_FaseIniziale.Items

            ' One entry per phase in fasi, numbered from 1; with 3 phases the items are indexes 0
            ' to 2, formatted with 1, 2 and 3, so FaseIniziale is a zero-based phase index.
            For i As Integer = 0 To fasi.Count - 1
                .Add(String.Format(1099.Lr, (i + 1).ToString()))
            Next
        End With

        CB_ForzeSismiche.Items.Add(1241.Lr)
        CB_ForzeSismiche.Items.Add(1242.Lr)


        ' Column 0 is a fixed column holding the stage number, and column 1 holds one check box
        ' per entry of stagedAnalysis.
        SetFGridProperties(fg, True)
        fg.Cols.Count = 2
        fg.Cols.Fixed = 1
        fg(0, 0) = 1128.Lr
        fg(0, 1) = 1197.Lr

        With CB_FormeModali.Items
            .Clear()
            For c As Integer = 1 To 6
                .Add(String.Format(1337.Lr, c))
            Next c
        End With

        ' The enabled states are first taken from the radios' current values; DataToGui may change
        ' them again through the CheckedChanged handlers.
        CB_FattoreSicurezza.Enabled = Radio_AnalisiFattSicurezza.Checked
        CB_RigidTangente.Enabled = Radio_RigidTangente.Checked
        GroupBox4.Enabled = Radio_RigidTangente.Checked

        ' carica i dati sulla maschera
        DataToGui()
    End Sub

    Private Sub B_Calcola_Click(sender As Object, e As EventArgs) Handles B_Calcola.Click
        ' A True result stops the click with no run and no settings saved.
        If ClassRegistrazione.VersioneDiprovaGPA_WP("") Then
            Exit Sub
        End If



        ' While a run is active, the same button requests cancellation instead of starting a
        ' second thread.
        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            InterrompiCalcolo()
            Exit Sub
        End If

        'eseguo il backupdelle tabelle della tensione di falda e degli spostamenti prima di calcolare e sovrascriverle
        If risultati IsNot Nothing AndAlso risultati.RisultatiCore IsNot Nothing Then
            ' Keeps the ground water table and displacement tables of the previous results,
            ' because Calcola sets risultati to Nothing before solving.
            backup_Frm_GroundWaterTable_VSFlexGrid2 = risultati.RisultatiCore.Frm_GroundWaterTable_VSFlexGrid2
            backup_frm_Displacements_VSFlexGrid2 = risultati.RisultatiCore.Frm_Displacements_VSFlexGrid2
        End If

        ' A False result aborts before anything in the settings is changed.
        If Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then Exit Sub
        GuiToData()
        Calcola()
    End Sub

    ''' <summary>
    ''' Returns only when the solver thread has ended, because of the message loop below, so the
    ''' code after it sees the final error or solver state.
    ''' </summary>
    Private Sub Calcola()
        interruzioneManuale = False
        StatoAnalisi = StatiAnalisi.AnalisiInCorso
        ' Old results are dropped up front; if the run fails they stay Nothing.
        risultati = Nothing
        ' Lets the new title and button caption repaint before the thread starts.
        System.Windows.Forms.Application.DoEvents()

        Dim solutore As Solver
        Dim Errore As Exception

        ' A new source per run, so a cancel requested during an earlier run cannot affect this
        ' one.
        cts = New CancellationTokenSource()
        token = cts.Token

        ' The lambda writes the local variables solutore and Errore; every exception, including
        ' one raised on cancellation, is caught and stored in Errore, and these variables are read
        ' only after the thread has ended.
        threadCalcolo = New Thread(Sub()
                                       Try

                                           solutore = CreaSolver(FinestreAvvioCalcolo.AnalisiNonLineare)
                                           ProgressBarFrmAnalysis1.Inizializza(solutore)
                                           solutore.Calcola(token)

                                       Catch ex As Exception
                                           Errore = ex
                                       End Try

                                   End Sub) With {.IsBackground = True}

        threadCalcolo.Start()

        ' At 20 ms per tick, Timer1_Tick runs inside the DoEvents loop below and refreshes the
        ' progress bar.
        Timer1.Enabled = True

        'This loop let the UI thread be able to accomplish system events made by user,
        'such as waiting the user to click on the close button of the wait form while calc is being executed
        While threadCalcolo.IsAlive
            ' Clicks on B_Calcola or B_Chiudi and close requests are handled here, so
            ' InterrompiCalcolo and FormClosing run while Calcola is still on the stack.
            Windows.Forms.Application.DoEvents()
        End While

        Timer1.Enabled = False

        ' If cancellation raised an exception, the user has already seen the stop message, so only
        ' the error state is set. If the solver instead returns normally after a cancel, the run
        ' counts as completed and its results are generated.
        If Errore IsNot Nothing Then
            StatoAnalisi = StatiAnalisi.Errore

            If Not interruzioneManuale Then
                MessageBox.Show(1217.Lr + Environment.NewLine + Environment.NewLine + FormattaErrore(Errore), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            risultati = Nothing
        Else
            StatoAnalisi = StatiAnalisi.AnalisiCompletata

            Dim r As Solver.RisultatiAnalisi = solutore.GeneraRisultati()

            risultati = New RisultatiEstesi(r)
        End If


        ' Runs on both paths, after the state has been set.
        ProgressBarFrmAnalysis1.Completed()


    End Sub

    ''' <summary>
    ''' Each radio button compares the stored TipoAnalisi with its own value, so at most one of them
    ''' is checked. Each combo SelectedIndex takes the stored integer directly: -1 clears the
    ''' selection, and a value past the item count throws.
    ''' </summary>
    Private Sub DataToGui()
        Dim Temp As Settaggi_FormAnalisiNonLineare

        Temp = Module_Dati.settaggi_FormAnalisiNonLineare

        Radio_FaseCostruzione.Checked = Temp.TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.FaseDiCostruzione
        Radio_AnalisiCapPortante.Checked = Temp.TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiCapacitàPortante
        Radio_AnalisiFattSicurezza.Checked = Temp.TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiFattoreSicurezza

        CB_FattoreSicurezza.SelectedIndex = Temp.TipoAnalisiFattSicurezza
        CB_ControlloAnalisi.SelectedIndex = Temp.ControlloAnalisi
        RB_EstrapolazioneTensioniGauss.Checked = Temp.StressRecovery = Settaggi_FormAnalisiNonLineare.StressRecovery_Types.EstrapolazioneTensioniGauss
        RB_SCP.Checked = Temp.StressRecovery = Settaggi_FormAnalisiNonLineare.StressRecovery_Types.SCP
        Check_TensMedInterfacc.Checked = Temp.TensioniMedieInterfaccia
        TB_IncrCarico.Text = Temp.IncrementiDiCarico
        TB_MaxNumIteraz.Text = Temp.NumeroMassimoIterazioni
        TB_TollConverg.Text = Temp.TolleranzaConvergenza
        TB_MaxNumPassi.Text = Temp.MassimoNumeroPassi
        TB_FattSicIniz.Text = Temp.FattoreSicurezzaIniziale
        Check_AggiustAutomFattCarico.Checked = Temp.AggiustamentoAutomaticoFattoreCarico
        TB_NIterazDesiderato.Text = Temp.NumIterazioniDesiderato
        Radio_MetodoDefViscoplastica.Checked = Temp.AggiornamentoMatriceRigidezza = Settaggi_FormAnalisiNonLineare.AggiornamentiMatriceRigidezza.MatodoDeformazioneViscoplastica
        Radio_RigidTangente.Checked = Temp.AggiornamentoMatriceRigidezza = Settaggi_FormAnalisiNonLineare.AggiornamentiMatriceRigidezza.RigidezzaTangente
        CB_RigidTangente.SelectedIndex = Temp.TipoRigidezzaTangente
        CB_MohrCoulomb.SelectedIndex = Temp.MohrCoulomb
        CB_VonMisses.SelectedIndex = Temp.VonMisses
        TB_TollErrore.Text = Temp.TolleranzaErrore
        TB_MaxNPassoPlastico.Text = Temp.MassimoNumeroIterazioniPassoPlastico
        CB_TensioneGeostaticaIniziale.SelectedIndex = Temp.TensioneGeostaticaIniziale
        CB_AcquaDelTerreno.SelectedIndex = Temp.AcquaDelTerreno
        CB_ReimpostaSpostamentiNulli.Checked = Temp.ReimpostaSpostamentiNulli
        CB_FaseIniziale.SelectedIndex = Temp.FaseIniziale
        CB_ForzeSismiche.SelectedIndex = Temp.ValutazioneForzeSismiche
        TB_Kh.Text = Temp.Kh
        TB_Kv.Text = Temp.Kv
        CB_FormeModali.SelectedIndex = Temp.FormeModali

        ' Clears only the local reference.
        Temp = Nothing

        ' One header row plus one row per stage; with 4 entries the grid has 5 rows, and row r
        ' shows number r with the check taken from entry r-1.
        fg.Rows.Count = stagedAnalysis.Count + 1
        Dim r As Integer = 1
        For Each b In stagedAnalysis
            fg(r, 0) = r
            Flex_Check(fg, r, 1, If(b, CheckEnum.Checked, CheckEnum.Unchecked))
            r += 1
        Next

        fg.Select(0, 0)
    End Sub

    ''' <summary>
    ''' The reverse of DataToGui. If neither of the first two radio buttons is checked, the analysis
    ''' type is recorded as the safety-factor analysis.
    ''' </summary>
    Private Sub GuiToData()
        Dim Temp As Settaggi_FormAnalisiNonLineare = Module_Dati.settaggi_FormAnalisiNonLineare


        If Radio_FaseCostruzione.Checked Then
            Temp.TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.FaseDiCostruzione
        ElseIf Radio_AnalisiCapPortante.Checked Then
            Temp.TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiCapacitàPortante
        Else
            Temp.TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiFattoreSicurezza
        End If

        Temp.TipoAnalisiFattSicurezza = CB_FattoreSicurezza.SelectedIndex
        Temp.ControlloAnalisi = CB_ControlloAnalisi.SelectedIndex

        If RB_EstrapolazioneTensioniGauss.Checked Then
            Temp.StressRecovery = Settaggi_FormAnalisiNonLineare.StressRecovery_Types.EstrapolazioneTensioniGauss
        Else
            Temp.StressRecovery = Settaggi_FormAnalisiNonLineare.StressRecovery_Types.SCP
        End If

        Temp.TensioniMedieInterfaccia = Check_TensMedInterfacc.Checked
        Temp.IncrementiDiCarico = ValR(TB_IncrCarico.Text)
        Temp.NumeroMassimoIterazioni = ValR(TB_MaxNumIteraz.Text)
        Temp.TolleranzaConvergenza = ValR(TB_TollConverg.Text)
        Temp.MassimoNumeroPassi = ValR(TB_MaxNumPassi.Text)
        Temp.FattoreSicurezzaIniziale = ValR(TB_FattSicIniz.Text)
        Temp.AggiustamentoAutomaticoFattoreCarico = Check_AggiustAutomFattCarico.Checked
        Temp.NumIterazioniDesiderato = ValR(TB_NIterazDesiderato.Text)

        If Radio_MetodoDefViscoplastica.Checked Then
            Temp.AggiornamentoMatriceRigidezza = Settaggi_FormAnalisiNonLineare.AggiornamentiMatriceRigidezza.MatodoDeformazioneViscoplastica
        Else
            Temp.AggiornamentoMatriceRigidezza = Settaggi_FormAnalisiNonLineare.AggiornamentiMatriceRigidezza.RigidezzaTangente
        End If



        Temp.TipoRigidezzaTangente = CB_RigidTangente.SelectedIndex
        Temp.MohrCoulomb = CB_MohrCoulomb.SelectedIndex
        Temp.VonMisses = CB_VonMisses.SelectedIndex
        Temp.TolleranzaErrore = ValR(TB_TollErrore.Text)
        Temp.MassimoNumeroIterazioniPassoPlastico = ValR(TB_MaxNPassoPlastico.Text)
        Temp.TensioneGeostaticaIniziale = CB_TensioneGeostaticaIniziale.SelectedIndex
        Temp.AcquaDelTerreno = CB_AcquaDelTerreno.SelectedIndex
        Temp.ReimpostaSpostamentiNulli = CB_ReimpostaSpostamentiNulli.Checked
        Temp.FaseIniziale = CB_FaseIniziale.SelectedIndex
        Temp.ValutazioneForzeSismiche = CB_ForzeSismiche.SelectedIndex
        Temp.Kh = ValR(TB_Kh.Text)
        Temp.Kv = ValR(TB_Kv.Text)
        Temp.FormeModali = CB_FormeModali.SelectedIndex

        Temp = Nothing

        ' Row i is written back to stagedAnalysis(i - 1); this relies on the row count set in
        ' DataToGui still matching the list.
        For i = 1 To fg.Rows.Count - 1
            stagedAnalysis(i - 1) = Flex_GetCheck(fg, i, 1) = CheckEnum.Checked
        Next

    End Sub


    ''' <summary>
    '''interrompi il calcolo in corso 
    ''' </summary>
    Private Function InterrompiCalcolo() As Boolean
        ' Returns True whenever a run is active, so callers know a stop is pending. A repeat call
        ' during the same run returns True without cancelling again or showing the message. Cancel
        ' only signals the token, and the thread ends when the solver observes it.
        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            If interruzioneManuale Then Return True
            interruzioneManuale = True ' interruzione fatta dall'utente richiamando la funzione oppure chiudendo il form
            cts.Cancel() ' Richiede l'interruzione

            MessageBox.Show(1216.Lr, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' While a run is active, closing is refused; the user can close once the thread has ended.
    ''' </summary>
    Private Sub Form_AnalisiNonLineare_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Richiede l'interruzione
        If InterrompiCalcolo() Then 'se ho premuto il bottone interrompi calcolo, non permetto la chiusura del form, l'annullamento lo gestisco con il thread che terminerà alla fine

            ' Clears the DialogResult that B_Chiudi set, so the cancelled close leaves no result
            ' on the form.
            DialogResult = DialogResult.None
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Index 0 shows the Kh and Kv boxes and their labels; index 1 hides them and shows
    ''' CB_FormeModali in the same place; Label14 changes its text to match.
    ''' </summary>
    Private Sub CB_ForzeSismiche_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_ForzeSismiche.SelectedIndexChanged
        CB_FormeModali.Visible = CB_ForzeSismiche.SelectedIndex = 1
        Label15.Visible = CB_ForzeSismiche.SelectedIndex = 0
        Label16.Visible = CB_ForzeSismiche.SelectedIndex = 0
        TB_Kv.Visible = CB_ForzeSismiche.SelectedIndex = 0
        TB_Kh.Visible = CB_ForzeSismiche.SelectedIndex = 0
        Label14.Text = If(CB_ForzeSismiche.SelectedIndex = 0, 1235.Lr, 1243.Lr)
    End Sub

    ''' <summary>
    ''' The safety-factor analysis offers only two initial geostatic options. The previous index is
    ''' kept when it still fits, otherwise it becomes 0; for example, index 2 of the three-item list
    ''' becomes 0 in the two-item list. An index of -1 stays -1.
    ''' </summary>
    Private Sub Radio_AnalisiFattSicurezza_CheckedChanged(sender As Object, e As EventArgs) Handles Radio_AnalisiFattSicurezza.CheckedChanged
        CB_FattoreSicurezza.Enabled = Radio_AnalisiFattSicurezza.Checked

        Dim oldSelectedIndex As Integer = CB_TensioneGeostaticaIniziale.SelectedIndex
        If Radio_AnalisiFattSicurezza.Checked Then
            With CB_TensioneGeostaticaIniziale.Items
                .Clear()
                .Add(1236.Lr)
                .Add(1240.Lr)
                If oldSelectedIndex >= .Count Then oldSelectedIndex = 0
            End With
        Else
            With CB_TensioneGeostaticaIniziale.Items
                .Clear()
                .Add(1236.Lr)
                .Add(1239.Lr)
                .Add(1240.Lr)
            End With

        End If

        CB_TensioneGeostaticaIniziale.SelectedIndex = oldSelectedIndex


        ' CB_ReimpostaSpostamentiNulli, and through its own handler CB_FaseIniziale, is enabled
        ' only for the safety-factor analysis.
        CB_ReimpostaSpostamentiNulli.Enabled = Radio_AnalisiFattSicurezza.Checked

    End Sub

    ''' <summary>
    ''' Wired to Radio_RigidTangente.CheckedChanged, which also fires when that radio is unchecked,
    ''' so both directions of the switch update the tangent stiffness controls.
    ''' </summary>
    Private Sub Radio_MetodoDefViscoplastica_CheckedChanged(sender As Object, e As EventArgs) Handles Radio_RigidTangente.CheckedChanged
        CB_RigidTangente.Enabled = Radio_RigidTangente.Checked
        GroupBox4.Enabled = Radio_RigidTangente.Checked
    End Sub


    ''' <summary>
    ''' Runs only while Timer1 is enabled, that is, while Calcola is pumping messages for an active
    ''' run.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ProgressBarFrmAnalysis1.Aggiorna()


    End Sub

    Private Sub Label10_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' With no active run the form closes with Cancel. During a run, FormClosing refuses the close
    ''' and clears the DialogResult, so the form stays open until the thread has ended.
    ''' </summary>
    Private Sub B_Chiudi_Click(sender As Object, e As EventArgs) Handles B_Chiudi.Click
        'La gestione dell'interruzione del thread bel bottone B_Chiudi avviene tramite la sua propria funzione

        InterrompiCalcolo()

        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub Check_AggiustAutomFattCarico_CheckedChanged(sender As Object, e As EventArgs) Handles Check_AggiustAutomFattCarico.CheckedChanged
        ' The desired iteration count is editable only when automatic load factor adjustment is
        ' checked.
        TB_NIterazDesiderato.Enabled = Check_AggiustAutomFattCarico.Checked
    End Sub

    Private Sub CB_ReimpostaSpostamentiNulli_CheckedChanged(sender As Object, e As EventArgs) Handles CB_ReimpostaSpostamentiNulli.CheckedChanged
        ' The initial phase can be chosen only when resetting displacements to zero is checked.
        CB_FaseIniziale.Enabled = CB_ReimpostaSpostamentiNulli.Checked
    End Sub

End Class
