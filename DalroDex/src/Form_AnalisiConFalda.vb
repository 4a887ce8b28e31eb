' Runs the groundwater analysis from a settings dialog: the constructor loads stored settings into
' the controls, and the compute button writes them back and starts the solver on a background
' thread. While the solver runs, the UI thread keeps pumping messages so the timer can refresh the
' progress bar and a second click can request cancellation. StatoAnalisi drives the window title,
' the progress bar and the button caption. Closing is refused while the worker is alive.
Imports System.Runtime.Versioning
Imports System.Threading
Imports DaltaBex

<SupportedOSPlatform("windows")>
Public Class Form_AnalisiConFalda

    Private threadCalcolo As Threading.Thread
    Private interruzioneManuale As Boolean
    Private cts As CancellationTokenSource
    Private token As CancellationToken

    Public Sub New()
        InitializeComponent()
        TranslateForm(Me)
        ' A 20 ms interval gives about fifty progress refreshes per second while Timer1 is enabled
        ' during a run.
        Timer1.Interval = 20
        ' Disabled before DataToGUI runs; if the stored settings check RB_FreeSurfaceSeepage, its
        ' CheckedChanged handler enables the group again.
        GroupBox3.Enabled = False
        StatoAnalisi = StatiAnalisi.NonAvviato

        DataToGUI()
    End Sub

    Private Sub DataToGUI()

        With Module_Dati.settaggi_FormAnalisiConFalda
            RB_AnalisiFlussoStazionario.Checked = (.Tipologia = Settaggi_FormAnalisiConFalda.Tipologie.FlussoStazionario)
            RB_GWT.Checked = (.Tipologia = Settaggi_FormAnalisiConFalda.Tipologie.GWT)
            TB_PesoUniVolume.Text = .PesoUnitVolumeFluido
            TB_PenalValoreBC.Text = .PenalValoreBCElemNonLineare
            TB_Iterazioni.Text = .NumeroIterazioni
            RB_FreeSurfaceSeepage.Checked = (.TipoCalcolo = Settaggi_FormAnalisiConFalda.TipiCalcolo.FreeSurfaceSeepage)
            RB_SoloFalda.Checked = (.TipoCalcolo = Settaggi_FormAnalisiConFalda.TipiCalcolo.SoloFalda)
            RB_TrueAirElements.Checked = .TrueAirElements
            RB_NonLinearAirElements.Checked = .NonLinearAirElements
        End With

    End Sub

    ''' <summary>
    ''' Writes the controls back into the shared settings. Tipologia and TipoCalcolo are two-way
    ''' choices, so any state other than the first radio button being checked is stored as the
    ''' second option.
    ''' </summary>
    Private Sub GuiToData()

        With Module_Dati.settaggi_FormAnalisiConFalda
            If RB_AnalisiFlussoStazionario.Checked Then
                .Tipologia = Settaggi_FormAnalisiConFalda.Tipologie.FlussoStazionario
            Else
                .Tipologia = Settaggi_FormAnalisiConFalda.Tipologie.GWT
            End If

            .PesoUnitVolumeFluido = ValR(TB_PesoUniVolume.Text)
            .PenalValoreBCElemNonLineare = ValR(TB_PenalValoreBC.Text)
            If RB_FreeSurfaceSeepage.Checked Then
                .TipoCalcolo = Settaggi_FormAnalisiConFalda.TipiCalcolo.FreeSurfaceSeepage
            Else
                .TipoCalcolo = Settaggi_FormAnalisiConFalda.TipiCalcolo.SoloFalda
            End If
            .TrueAirElements = RB_TrueAirElements.Checked
            .NonLinearAirElements = RB_NonLinearAirElements.Checked
            .NumeroIterazioni = ValR(TB_Iterazioni.Text)
        End With

    End Sub

    Private Enum StatiAnalisi
        NonAvviato
        AnalisiInCorso
        Errore
        AnalisiCompletata
    End Enum

    Private _statoAnalisi As StatiAnalisi
    Private Property StatoAnalisi As StatiAnalisi
        Get
            Return _statoAnalisi
        End Get
        Set(value As StatiAnalisi)
            _statoAnalisi = value

            ' Every state shares this header, and the state-specific text is appended after it.
            Dim testoIntestazione As String = Lr(Tag) + df.sf(7383)

            Select Case StatoAnalisi
                Case StatiAnalisi.NonAvviato
                    Me.Text = testoIntestazione + Lr(1214, df.sf(7423))
                Case StatiAnalisi.AnalisiInCorso
                    Me.Text = testoIntestazione + Lr(1215, df.sf(7500))
                Case StatiAnalisi.Errore
                    Me.Text = testoIntestazione + Lr(1011, df.sf(7533))
                Case StatiAnalisi.AnalisiCompletata
                    Me.Text = testoIntestazione + Lr(1291, df.sf(7674))
                    Media.SystemSounds.Exclamation.Play()
            End Select

            If StatoAnalisi = StatiAnalisi.AnalisiCompletata Then
                ProgressBarFrmAnalysis1.SetProgressColor(Color.FromArgb(200, Color.YellowGreen))
            Else
                ProgressBarFrmAnalysis1.ResetProgressbar()
            End If

            ' The same button starts and stops a run, so its caption follows the state.
            If StatoAnalisi = StatiAnalisi.AnalisiInCorso Then
                B_Calcola.Text = Lr(1188, df.sf(7578))
            Else
                B_Calcola.Text = Lr(1149, df.sf(7567))
            End If
        End Set
    End Property

    Private Sub B_Calcola_Click(sender As Object, e As EventArgs) Handles B_Calcola.Click

        If ClassRegistrazione.VersioneDiprovaGPA_WP("") Then
            Return
        End If

        ' A click during a run is handled here: the message loop in Calcola lets this handler
        ' re-enter, and it requests cancellation instead of starting a second solver.
        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            InterrompiCalcolo()
            Return
        End If

        If MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then
            GuiToData()
            Calcola()
        End If

    End Sub

    Private Sub Calcola()

        interruzioneManuale = False

        StatoAnalisi = StatiAnalisi.AnalisiInCorso
        ' Earlier results are cleared before the run so that they are never kept after a failed or
        ' cancelled run.
        risultati = Nothing

        ' Lets the new title and caption paint before the worker thread starts.
        Application.DoEvents()

        'Creazione di un oggetto CancellationTokenSource
        cts = New CancellationTokenSource()
        token = cts.Token

        Dim solver As DaltaBex.Solver = Nothing
        Dim ex As Exception = Nothing

        ' The lambda captures solver and ex, so the UI thread reads the outcome after the thread
        ' ends. Any exception, including one from creating the solver, ends up in ex.
        threadCalcolo = New Threading.Thread(Sub()
                                                 Try
                                                     solver = CreaSolver(FinestreAvvioCalcolo.AnalisiConFalda)
                                                     ProgressBarFrmAnalysis1.Inizializza(solver)
                                                     solver.Calcola(token)
                                                 Catch ex1 As Exception
                                                     ex = ex1
                                                 End Try
                                             End Sub
        ) With {.IsBackground = True}
        threadCalcolo.Start()

        Timer1.Enabled = True

        ' Keeps the UI responsive without returning from the click handler, so the timer ticks and
        ' clicks are processed until the worker finishes.
        Do While threadCalcolo.IsAlive
            Application.DoEvents()
        Loop

        Timer1.Enabled = False

        If ex IsNot Nothing Then
            StatoAnalisi = StatiAnalisi.Errore
            ' After a user cancellation the error state is still set, but no message box is shown.
            If Not interruzioneManuale Then
                MessageBox.Show(Lr(1217, df.sf(7607)) + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            risultati = Nothing
        Else
            StatoAnalisi = StatiAnalisi.AnalisiCompletata
            risultati = New RisultatiEstesi(solver.GeneraRisultati())
        End If

        ProgressBarFrmAnalysis1.Completed()

    End Sub

    ''' <summary>
    ''' Returns True whenever a run is still alive, which callers treat as a reason not to close.
    ''' Only the first call in a run cancels the token and shows the notice; later calls return True
    ''' straight away.
    ''' </summary>
    Private Function InterrompiCalcolo() As Boolean

        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            If interruzioneManuale Then Return True
            interruzioneManuale = True
            cts.Cancel()
            MessageBox.Show(Lr(1216, df.sf(4735)), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If

        Return False

    End Function

    Private Sub Form_AnalisiLineare_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Example: B_Chiudi first calls InterrompiCalcolo, then Close raises this event. The
        ' second call sees interruzioneManuale set and returns True, so the close is cancelled and
        ' DialogResult is reset to None until the worker ends.
        If InterrompiCalcolo() Then
            Me.DialogResult = Windows.Forms.DialogResult.None
            e.Cancel = True
        End If

    End Sub

    Private Sub RB_FreeSurfaceSeepage_CheckedChanged(sender As Object, e As EventArgs) Handles RB_FreeSurfaceSeepage.CheckedChanged
        ' The options in GroupBox3 only apply to the free-surface seepage calculation.
        GroupBox3.Enabled = RB_FreeSurfaceSeepage.Checked
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        ProgressBarFrmAnalysis1.Aggiorna()
    End Sub

    Private Sub B_Chiudi_Click(sender As Object, e As EventArgs) Handles B_Chiudi.Click
        InterrompiCalcolo()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
