' Lets the user set the options for a linear analysis, saves them to the shared settings and runs
' the solver on a background thread while the form stays responsive. The constructor fills the
' combo boxes and the grid, then DataToGUI copies the stored settings into the controls. Clicking
' B_Calcola either cancels a running thread or calls GuiToData and then Calcola. Calcola pumps
' messages while the thread runs and Timer1 refreshes the progress bar. InterrompiCalcolo and
' Calcola share the thread, the cancellation source and the manual-stop flag.
Imports System.Threading
Imports C1.Win.FlexGrid
Imports DaltaBex

<System.Runtime.Versioning.SupportedOSPlatform("windows")> Public Class Form_AnalisiLineare
	Private Enum StatiAnalisi
		NonAvviato
		AnalisiInCorso
		Errore
		AnalisiCompletata
	End Enum

	''' <summary>
	''' The setter updates the caption (the Tag translation plus the state text), the progress bar
	''' and the button text, so assigning this property is how the form's visible state changes.
	''' </summary>
	Private Property StatoAnalisi() As StatiAnalisi
		Get
			Return _statoAnalisi
		End Get
		Set(ByVal value As StatiAnalisi)
			_statoAnalisi = value
			Dim testo As String
			testo = Lr(Tag, "") & " - "
			Select Case StatoAnalisi
				Case StatiAnalisi.NonAvviato
					Text = testo & Lr(1214)
				Case StatiAnalisi.AnalisiInCorso
					Text = testo & Lr(1215)
				Case StatiAnalisi.Errore
					Text = testo & Lr(1011)
				Case StatiAnalisi.AnalisiCompletata
					Text = testo & Lr(1291)
					Media.SystemSounds.Exclamation.Play()
			End Select
			' Only a completed run leaves the bar coloured; every other state resets it.
			If StatoAnalisi = StatiAnalisi.AnalisiCompletata Then
				ProgressBarFrmAnalysis1.SetProgressColor(Color.FromArgb(200, Color.YellowGreen))
			Else
				ProgressBarFrmAnalysis1.ResetProgressbar()
			End If
			' The button's label changes while a run is active because the same button also stops
			' the run (see B_Calcola_Click).
			If StatoAnalisi = StatiAnalisi.AnalisiInCorso Then
				B_Calcola.Text = Lr(1188)
			Else
				B_Calcola.Text = Lr(1149)
			End If
		End Set
	End Property

	Private _statoAnalisi As StatiAnalisi
	Private threadCalcolo As Thread
	''' <summary>
	''' Set when the user stops a run, and read by Calcola after the thread ends so that a failure
	''' after a manual stop shows no error box.
	''' </summary>
	Private interruzioneManuale As Boolean
	Private cts As CancellationTokenSource
	Private token As CancellationToken

	Public Sub New()
		InitializeComponent()
		TranslateForm(Me)
		Timer1.Interval = 20

		' These options cannot be changed here, but DataToGUI still sets their Checked state from
		' the settings.
		RB_GaussBandwith.Enabled = False
		RB_EstrapolazioneTensioniGauss.Enabled = False
		RB_SCP.Enabled = False

		' CB_FormeModali sits where TB_Kv is; CB_ForzeSismiche_SelectedIndexChanged shows either
		' it or the Kh/Kv boxes.
		CB_FormeModali.Left = TB_Kv.Right - CB_FormeModali.Width
		CB_FormeModali.Top = TB_Kv.Top
		CB_FormeModali.Visible = False

		' Assigned through the property so that the caption and the button text are set from the
		' start.
		StatoAnalisi = StatiAnalisi.NonAvviato

		' The order of the items matters because the settings store each choice as a
		' SelectedIndex, not as text.
		With CB_AcquaDelTerreno.Items
			.Clear()
			.Add(Lr(1236))
			.Add(Lr(1237))
			.Add(Lr(1238))
		End With
		With CB_TensioneGeostaticaIniziale.Items
			.Clear()
			.Add(Lr(1236))
			.Add(Lr(1239))
			.Add(Lr(1240))
		End With
		With CB_ForzeSismiche.Items
			.Clear()
			.Add(Lr(1241))
			.Add(Lr(1242))
		End With
		With CB_FormeModali.Items
			.Clear()
			' Six items, so FormeModali holds an index from 0 to 5.
			For m = 1 To 6
				.Add(String.Format(Lr(1337), m))
			Next
		End With

		SetFGridProperties(fg, True)
		fg.Cols.Count = 2
		fg.Cols.Fixed = 1
		fg(0, 0) = Lr(1128)
		fg(0, 1) = Lr(1197)

		DataToGUI()
	End Sub

	Private Sub DataToGUI()
		Dim sa As Settaggi_FormAnalisiLineare
		sa = Module_Dati.settaggi_FormAnalisiLineare

		With sa
			RB_TensionePiana.Checked = (.StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.TensionePiana)
			RB_DeformazionePiana.Checked = (.StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.DeformazionePiana)
			RB_Assiialsimmetrico.Checked = (.StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.Assialsimmetrico)

			RB_GaussBandwith.Checked = (.MetodoSoluzione = Settaggi_FormAnalisiLineare.MetodiSoluzione.GaussBandwidth)
			RB_CholeskySkyline.Checked = (.MetodoSoluzione = Settaggi_FormAnalisiLineare.MetodiSoluzione.CholeskySkyline)

			RB_EstrapolazioneTensioniGauss.Checked = (.StressRecovery = Settaggi_FormAnalisiLineare.StressRecovery_Types.EstrapolazioneTensioniGauss)
			RB_SCP.Checked = (.StressRecovery = Settaggi_FormAnalisiLineare.StressRecovery_Types.SCP)

			Check_TensMedInterfacc.Checked = .TensioniMedieInterfaccia

			CB_AcquaDelTerreno.SelectedIndex = .AcquaDelTerreno
			CB_TensioneGeostaticaIniziale.SelectedIndex = .TensioneGeostaticaIniziale
			Check_ReimpostaSpostNulli.Checked = .ReimpostaSpostamentiNulli

			' Assigning the index raises SelectedIndexChanged, which sets which seismic controls
			' are visible.
			CB_ForzeSismiche.SelectedIndex = .ValutazioneForzeSismiche
			TB_Kh.Text = .Kh
			TB_Kv.Text = .Kv
			CB_FormeModali.SelectedIndex = .FormeModali
		End With
		' disegna grid
		fg.Rows.Count = stagedAnalysis.Count + 1
		' Grid row r shows stage r-1: column 0 holds the number and column 1 the checkbox.
		Dim r As Integer = 1
		For Each u In stagedAnalysis
			fg(r, 0) = r
			Flex_Check(fg, r, 1, If(u, CheckEnum.Checked, CheckEnum.Unchecked))
			r += 1
		Next

		fg.Select(0, 0)

	End Sub

	Private Sub GuiToData()
		Dim sa As Settaggi_FormAnalisiLineare

		sa = Module_Dati.settaggi_FormAnalisiLineare

		With sa
			' If neither of the first two buttons is checked, the element state falls back to
			' Assialsimmetrico.
			If RB_TensionePiana.Checked Then
				.StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.TensionePiana
			ElseIf RB_DeformazionePiana.Checked Then
				.StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.DeformazionePiana
			Else
				.StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.Assialsimmetrico
			End If

			If RB_GaussBandwith.Checked Then
				.MetodoSoluzione = Settaggi_FormAnalisiLineare.MetodiSoluzione.GaussBandwidth
			Else
				.MetodoSoluzione = Settaggi_FormAnalisiLineare.MetodiSoluzione.CholeskySkyline
			End If

			If RB_EstrapolazioneTensioniGauss.Checked Then
				.StressRecovery = Settaggi_FormAnalisiLineare.StressRecovery_Types.EstrapolazioneTensioniGauss
			Else
				.StressRecovery = Settaggi_FormAnalisiLineare.StressRecovery_Types.SCP
			End If

			.TensioniMedieInterfaccia = Check_TensMedInterfacc.Checked

			.AcquaDelTerreno = CB_AcquaDelTerreno.SelectedIndex
			.TensioneGeostaticaIniziale = CB_TensioneGeostaticaIniziale.SelectedIndex
			.ReimpostaSpostamentiNulli = Check_ReimpostaSpostNulli.Checked

			.ValutazioneForzeSismiche = CB_ForzeSismiche.SelectedIndex
			.Kh = ValR(TB_Kh.Text)
			.Kv = ValR(TB_Kv.Text)

			.FormeModali = CB_FormeModali.SelectedIndex
		End With


		' Each row is written back to index r-1, which relies on stagedAnalysis having the same
		' count it had when DataToGUI built the grid.
		For r As Integer = 1 To fg.Rows.Count - 1
			stagedAnalysis(r - 1) = (Flex_GetCheck(fg, r, 1) = CheckEnum.Checked)
		Next

	End Sub

	Private Sub B_Calcola_Click(sender As Object, e As EventArgs) Handles B_Calcola.Click

		' While a run is active, a click stops it instead of starting a new one.
		If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
			InterrompiCalcolo()
		Else
			' Keeps the previous results' grids before Calcola sets risultati to Nothing.
			If risultati IsNot Nothing AndAlso risultati.RisultatiCore IsNot Nothing Then
				backup_Frm_GroundWaterTable_VSFlexGrid2 = risultati.RisultatiCore.Frm_GroundWaterTable_VSFlexGrid2
				backup_frm_Displacements_VSFlexGrid2 = risultati.RisultatiCore.Frm_Displacements_VSFlexGrid2
			End If

			' The analysis starts only when this check returns True.
			If MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then
				' The settings are saved first, so the solver is built from what the form
				' currently shows.
				GuiToData()
				Calcola()
			End If
		End If
	End Sub

	Private Sub Calcola()
		Dim solver1 As Solver
		Dim eccezionePrecedente As Exception

		interruzioneManuale = False
		StatoAnalisi = StatiAnalisi.AnalisiInCorso

		risultati = Nothing
		' Lets the caption repaint before the worker starts.
		Application.DoEvents()

		cts = New CancellationTokenSource()
		token = cts.Token
		' The lambda writes solver1 and eccezionePrecedente; the UI thread reads them only after
		' IsAlive turns False.
		threadCalcolo = New Thread(
			Sub()
				Try
					solver1 = CreaSolver(FinestreAvvioCalcolo.AnalisiLineare)
					ProgressBarFrmAnalysis1.Inizializza(solver1)
					solver1.Calcola(token)
				Catch ex As Exception
					eccezionePrecedente = ex
				End Try
			End Sub)
		threadCalcolo.IsBackground = True
		threadCalcolo.Start()
		Timer1.Enabled = True
		' A busy loop that keeps the UI responsive; a click during it re-enters B_Calcola_Click,
		' sees the thread alive and cancels.
		While threadCalcolo.IsAlive
			Application.DoEvents()
		End While
		Timer1.Enabled = False
		' Any exception, including one after a manual stop, ends in the Errore state with no
		' results.
		If eccezionePrecedente IsNot Nothing Then
			StatoAnalisi = StatiAnalisi.Errore
			If Not interruzioneManuale Then MessageBox.Show(Lr(1217) + Environment.NewLine + Environment.NewLine + FormattaErrore(eccezionePrecedente), Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
			risultati = Nothing
		Else
			StatoAnalisi = StatiAnalisi.AnalisiCompletata
			risultati = New RisultatiEstesi(solver1.GeneraRisultati())
		End If
		ProgressBarFrmAnalysis1.Completed()
	End Sub

	''' <returns>True se è stato effettuato l'interruzione del calcolo, False altrimenti.</returns>
	Private Function InterrompiCalcolo() As Boolean
		If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
			' A second stop request while one is pending returns True without showing the message
			' again.
			If interruzioneManuale Then Return True
			interruzioneManuale = True
			cts.Cancel()
			MessageBox.Show(Lr(1216), Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
			Return True
		End If
		Return False
	End Function

	Private Sub Form_AnalisiLineare_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
		' Closing during a run cancels it and sets the dialog result; the close itself is not
		' blocked.
		If InterrompiCalcolo() Then
			DialogResult = DialogResult.Cancel
		End If
	End Sub

	Private Sub CB_ForzeSismiche_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_ForzeSismiche.SelectedIndexChanged
		' Index 1 shows the modal-shape choice; index 0 shows the Kh and Kv inputs.
		CB_FormeModali.Visible = CB_ForzeSismiche.SelectedIndex = 1
		Label4.Visible = CB_ForzeSismiche.SelectedIndex = 0
		Label5.Visible = CB_ForzeSismiche.SelectedIndex = 0
		TB_Kv.Visible = CB_ForzeSismiche.SelectedIndex = 0
		TB_Kh.Visible = CB_ForzeSismiche.SelectedIndex = 0
		Label6.Text = If(CB_ForzeSismiche.SelectedIndex <> 0, Lr(1243), Lr(1235))
	End Sub

	''' <summary>
	''' The timer runs only while Calcola waits for the thread.
	''' </summary>
	Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
		ProgressBarFrmAnalysis1.Aggiorna()
	End Sub

	Private Sub B_Chiudi_Click(sender As Object, e As EventArgs) Handles B_Chiudi.Click
		' Stops any active run before the form closes.
		InterrompiCalcolo()
		DialogResult = DialogResult.Cancel
		Close()
	End Sub

End Class
