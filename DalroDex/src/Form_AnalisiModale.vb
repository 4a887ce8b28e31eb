' Collects modal-analysis and response-spectrum settings, previews the elastic acceleration
' spectrum in Chart1, and runs the solver on a background thread while the UI thread keeps pumping
' messages. The constructor fills the combos and fg, then DataToGui copies
' Module_Dati.settaggi_FormAnalisiModale into the controls. GuiToData copies them back just before
' Calcola starts. A spectrum or soil change rewrites row 1 of fg through
' CaricaSeismicDataNellaGriglia and redraws through DrawSpectrum, which samples
' SpectralAcceleration; its parameter getters re-read fg on every call. During a run the solver's
' events are marshalled onto the UI thread, and threadCalcolo, cts and interruzioneManuale are
' shared by Calcola, InterrompiCalcolo and the closing paths.
Imports DaltaBex.Solver

<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class Form_AnalisiModale
    ''' <summary>
    ''' Worker that runs the solver; while it is alive, the calculate button and every closing path
    ''' cancel the run instead of acting normally.
    ''' </summary>
    Private threadCalcolo As Threading.Thread
    ''' <summary>
    ''' Set by InterrompiCalcolo so a repeated request does not cancel twice, and read by Calcola to
    ''' suppress the error box for a user-requested stop; reset at the start of each run.
    ''' </summary>
    Private interruzioneManuale As Boolean
    ''' <summary>
    ''' Replaced by a new source in every Calcola; token below is its token and is what the solver
    ''' receives.
    ''' </summary>
    Private cts As Threading.CancellationTokenSource
    Private token As Threading.CancellationToken

    ''' <summary>
    ''' Drives the title suffix, progress-bar colour and button caption through the StatoAnalisi
    ''' setter.
    ''' </summary>
    Private Enum StatiAnalisi
        NonAvviato = 0
        AnalisiInCorso = 1
        Errore = 2
        AnalisiCompletata = 3
    End Enum
    Private _statoAnalisi As StatiAnalisi
    ''' <summary>
    ''' The setter has no equality check, so every assignment repaints the title, the bar and the
    ''' button, even when the state is unchanged.
    ''' </summary>
    Private Property StatoAnalisi As StatiAnalisi
        Get
            Return _statoAnalisi
        End Get
        Set(value As StatiAnalisi)
            _statoAnalisi = value

            '------------------ check dello stato
            Dim testo As String = Lr(Tag) & " - "

            ' The title is Lr(Tag) plus a state label; only the completed state also plays the
            ' system exclamation sound.
            Select Case StatoAnalisi
                Case StatiAnalisi.NonAvviato
                    Text = testo & Lr(1214, "Analisi non avviata")
                Case StatiAnalisi.AnalisiInCorso
                    Text = testo & Lr(1215, "Analisi in corso")
                Case StatiAnalisi.Errore
                    Text = testo & Lr(1011, "Errore")
                Case StatiAnalisi.AnalisiCompletata
                    Text = testo & Lr(1291, "Analisi completata")
                    Media.SystemSounds.Exclamation.Play()
            End Select

            ' Completion keeps the bar's current value and turns it green; every other state
            ' restores the label from Tag and resets the value to Min, so a new run or an error
            ' starts from an empty blue bar.
            If StatoAnalisi = StatiAnalisi.AnalisiCompletata Then
                CustomProgressBar1.ColoreBarra = Color.FromArgb(200, Color.YellowGreen)
                CustomProgressBar1.Refresh()
            Else
                CustomProgressBar1.CustomText = Lr(Tag)
                CustomProgressBar1.ColoreBarra = Color.FromArgb(200, Color.CornflowerBlue)
                CustomProgressBar1.Value = CustomProgressBar1.Min
                CustomProgressBar1.Refresh()
            End If

            ' While a run is in progress the same button acts as the stop control; see
            ' B_Calcola_Click.
            If StatoAnalisi = StatiAnalisi.AnalisiInCorso Then
                B_Calcola.Text = Lr(1188, "Interrompi")
            Else
                B_Calcola.Text = Lr(1149, "Calcola")
            End If
        End Set
    End Property

    ''' <summary>
    ''' These getters read row 1 of fg on every call, so SpectralAcceleration and GuiToData see
    ''' whatever the cells hold at that moment, including user edits.
    ''' </summary>
    Private Function F0spectrum() As Single
        Return ValR(fg.Item(1, 0))
    End Function

    Private Function SoilFactor() As Single
        Return ValR(fg.Item(1, 1))
    End Function

    Private Function TBSpectrum() As Single
        Return ValR(fg.Item(1, 2))
    End Function

    Private Function TCSpectrum() As Single
        Return ValR(fg.Item(1, 3))
    End Function

    Private Function TDSpectrum() As Single
        Return ValR(fg.Item(1, 4))
    End Function

    Private Function ViscousDampingFactor() As Single
        Dim d As Single = ValR(fg.Item(1, 5))
        ' A zero value falls back to 5 percent; with 5, eta = sqrt(10 / 10) = 1 in
        ' SpectralAcceleration.
        If d = 0 Then d = 5.0F
        Return d
    End Function

    Private Function DesignAG() As Single
        Dim a As Single = ValR(fg.Item(1, 6))
        ' A zero value falls back to 3.825, so the stored Ag and the plotted spectrum are not zero
        ' just because the cell holds zero.
        If a = 0 Then a = 3.825F
        Return a
    End Function

    Sub New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        TranslateForm(Me)

        ' 20 ms ticks make Timer1_Tick repaint the progress bar about 50 times a second during a
        ' run.
        Me.Timer1.Interval = 20

        ' Both controls stay disabled, so the mode count and the consistent-mass choice change
        ' only through DataToGui and are read back unchanged by GuiToData.
        TB_NumeroFormeModali.Enabled = False
        RB_Consistente.Enabled = False

        StatoAnalisi = StatiAnalisi.NonAvviato

        ' imposta le proprieta' e le colonne: before the combo boxes below, whose SelectedIndexChanged
        ' fills the seven value columns of row 1.
        fg.Cols.Count = 7
        fg.Rows.Count = 2

        With CB_TipoSpettro.Items
            .Add("NTC")
            .Add("Eurocode8")
        End With
        ' Setting SelectedIndex fires the SelectedIndexChanged handlers; the elastic-spectrum and
        ' soil handlers rewrite row 1 of fg and redraw the chart, which is why fg is sized first.
        CB_TipoSpettro.SelectedIndex = 0

        With CB_SpettroRispostaElastico.Items
            .Add("I")
            .Add("II")
        End With
        CB_SpettroRispostaElastico.SelectedIndex = 0

        With CB_TipoTerreno.Items
            .Add("A")
            .Add("B")
            .Add("C")
            .Add("D")
            .Add("E")
        End With
        CB_TipoTerreno.SelectedIndex = 0

        SetFGridProperties(fg, True)

        fg(0, 0) = "Spettro di risposta elastico"
        fg(0, 1) = "S * Ss"
        fg(0, 2) = "TB" + Environment.NewLine + "(s)"
        fg(0, 3) = "TC" + Environment.NewLine + "(s)"
        fg(0, 4) = "TD" + Environment.NewLine + "(s)"
        fg(0, 5) = "Csi" + Environment.NewLine + "(%)"
        fg(0, 6) = "Ag" + Environment.NewLine + "(m/s²)"

        ' Columns 0 to 4 come from the tables in CaricaSeismicDataNellaGriglia; only damping (5)
        ' and Ag (6) are typed by the user.
        For i As Integer = 0 To 4
            fg.Cols(i).AllowEditing = False
        Next

        Dim k As Integer = 0
        ' Seven equal widths: width minus 20 when scrollbars are shown, minus 1, divided by 7 and
        ' floored; for example, width 701 without scrollbars gives (701 - 1) / 7 = 100.
        Dim k2 As Integer = CInt(Math.Floor((fg.Width - k - If(fg.ScrollBarsVisible = System.Windows.Forms.ScrollBars.None, 0, 20) - 1) / 7))

        For i As Integer = 0 To fg.Cols.Count - 1
            fg.Cols(i).Width = k2
        Next

        fg.AutoSizeRow(0)

        'Carica elenco delle fasi
        With CB_Fase.Items
            .Clear()

            ' Item 0 is the last phase and item i is phase i, hence the plus-one and minus-one
            ' mapping in DataToGui and GuiToData; fasi is read only here, so the list reflects the
            ' phases present when the form is built.
            .Add(Lr(1553, "Ultima fase"))
            'Inserisce le fasi
            For i As Integer = 1 To fasi.Count
                .Add(String.Format(Lr(1099, "Fase {0}"), i))
            Next
        End With
        CB_Fase.SelectedIndex = 0

        DataToGui()
    End Sub

    Private Sub DataToGui()
        With Module_Dati.settaggi_FormAnalisiModale
            Me.TB_NumeroFormeModali.Text = .NumeroFormeModali
            Me.TB_MaxNumIterazioni.Text = .MassimoNumeroIterazioni
            Me.TB_TolleranzaIterazioni.Text = .TolleranzaIterazioni

            Me.RB_Concentrata.Checked = (.TipoMatriceMassa = Settaggi_FormAnalisiModale.TipiMatriceMassa.Concentrata)
            Me.RB_Consistente.Checked = (.TipoMatriceMassa = Settaggi_FormAnalisiModale.TipiMatriceMassa.Consistente)

            Me.RB_TensionePiana.Checked = (.StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.TensionePiana)
            Me.RB_DeformazionePiana.Checked = (.StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.DeformazionePiana)
            Me.RB_Assialsimmetrico.Checked = (.StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.Assialsimmetrico)

            ' The combos are set before the grid cells so that their change handlers, which
            ' recompute row 1, run first and the stored values written next take precedence; combo
            ' order must match the enum values.
            Me.CB_TipoSpettro.SelectedIndex = CType(.TipoSpettro, Int32)
            Me.CB_SpettroRispostaElastico.SelectedIndex = CType(.SpettroRispostaElastico, Int32)
            Me.CB_TipoTerreno.SelectedIndex = CType(.TipoTerreno, Int32)
            Me.fg.Item(1, 0) = .F0
            Me.fg.Item(1, 1) = .SsSsT_SoilFactor
            Me.fg.Item(1, 2) = .TB
            Me.fg.Item(1, 3) = .TC
            Me.fg.Item(1, 4) = .TD
            Me.fg.Item(1, 5) = .Csi_ViscousDampingFactor
            Me.fg.Item(1, 6) = .Ag_DesignAg

            ' Stored Fase -1 maps to item 0. With three phases (four items), Fase 2 selects item 3
            ' and Fase 3 fails the test and falls back to the last phase.
            If .Fase + 1 < CB_Fase.Items.Count Then
                CB_Fase.SelectedIndex = .Fase + 1
            Else
                CB_Fase.SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub GuiToData()
        With Module_Dati.settaggi_FormAnalisiModale
            ' Values are parsed with ValR and converted with CInt, which rounds to the nearest
            ' integer.
            .NumeroFormeModali = CInt(ValR(Me.TB_NumeroFormeModali.Text))
            .MassimoNumeroIterazioni = CInt(ValR(Me.TB_MaxNumIterazioni.Text))
            .TolleranzaIterazioni = ValR(Me.TB_TolleranzaIterazioni.Text)

            ' Radio groups map to enums with fallbacks: anything not Concentrata is stored as
            ' Consistente, and neither plane option checked means Assialsimmetrico.
            If Me.RB_Concentrata.Checked Then
                .TipoMatriceMassa = Settaggi_FormAnalisiModale.TipiMatriceMassa.Concentrata
            Else
                .TipoMatriceMassa = Settaggi_FormAnalisiModale.TipiMatriceMassa.Consistente
            End If

            If Me.RB_TensionePiana.Checked Then
                .StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.TensionePiana
            ElseIf Me.RB_DeformazionePiana.Checked Then
                .StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.DeformazionePiana
            Else
                .StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.Assialsimmetrico
            End If

            'Spettro
            .TipoSpettro = CType(CB_TipoSpettro.SelectedIndex, Settaggi_FormAnalisiModale.TipiSpettro)
            ' Combo indices are cast straight to the enums, so the item order added in the
            ' constructor must match the enum values.
            .SpettroRispostaElastico = CType(CB_SpettroRispostaElastico.SelectedIndex, Settaggi_FormAnalisiModale.SpettriRispostaElastici)
            .TipoTerreno = CType(CB_TipoTerreno.SelectedIndex, Settaggi_FormAnalisiModale.TipiTerreno)
            .F0 = F0spectrum()
            .SsSsT_SoilFactor = SoilFactor()
            .TB = TBSpectrum()
            .TC = TCSpectrum()
            .TD = TDSpectrum()
            ' The getters substitute 5 and 3.825 for zero, so zeros in those two cells are never
            ' saved.
            .Csi_ViscousDampingFactor = ViscousDampingFactor()
            .Ag_DesignAg = DesignAG()

            ' Item 0 (last phase) is stored as -1.
            .Fase = CB_Fase.SelectedIndex - 1
        End With
    End Sub

    Private Sub CB_TipoSpettro_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_TipoSpettro.SelectedIndexChanged
        ' GroupBox4 is enabled only for the first spectrum type and B_Altro only for index 2; row
        ' 1 of fg is not recomputed here.
        GroupBox4.Enabled = (CB_TipoSpettro.SelectedIndex = 0)
        B_Altro.Enabled = (CB_TipoSpettro.SelectedIndex = 2)
    End Sub

    Private Sub CB_SpettroRispostaElastico_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_SpettroRispostaElastico.SelectedIndexChanged
        ' Row 1 must be refilled before drawing because DrawSpectrum reads the spectrum parameters
        ' back from fg.
        CaricaSeismicDataNellaGriglia()
        DrawSpectrum()
    End Sub

    Private Sub CaricaSeismicDataNellaGriglia()
        ' Index 2 blanks all seven cells and returns before any table lookup.
        If CB_TipoSpettro.SelectedIndex = 2 Then
            fg.Item(1, 0) = ""
            fg.Item(1, 1) = ""
            fg.Item(1, 2) = ""
            fg.Item(1, 3) = ""
            fg.Item(1, 4) = ""
            fg.Item(1, 5) = ""
            fg.Item(1, 6) = ""
            Exit Sub
        End If

        ' Assegna i valori di base alle variabili
        fg.Item(1, 6) = DesignAG()                  'design/ag = Ag = peak ground acceleration
        fg.Item(1, 5) = ViscousDampingFactor()
        ' F0 is fixed at 2.5 for every table row.
        fg.Item(1, 0) = 2.5                         'F0spectrum

        ' The table is chosen by elastic spectrum I/II and soil A–E only, and both spectrum types
        ' share it. For example, spectrum II with soil C gives S 1.5, TB 0.1, TC 0.25 and TD 1.2.
        Select Case CB_SpettroRispostaElastico.SelectedIndex + 1
            Case 1
                ' Seleziona la cella corrispondente al terreno selezionato nella griglia
                Select Case CB_TipoTerreno.SelectedIndex + 1
                    Case 1
                        ' NTC 08  Table 3.2.IV-TerrenoA
                        fg.Item(1, 1) = 1.0         'SoilFactor
                        fg.Item(1, 2) = 0.15        'TBSpectrum
                        fg.Item(1, 3) = 0.4         'TCSpectrum
                        fg.Item(1, 4) = 2.0         'TDSpectrum

                    Case 2
                        ' NTC 08  Table 3.2.IV-TerrenoB
                        fg.Item(1, 1) = 1.2         'SoilFactor
                        fg.Item(1, 2) = 0.15        'TBSpectrum
                        fg.Item(1, 3) = 0.5         'TCSpectrum
                        fg.Item(1, 4) = 2.0         'TDSpectrum

                    Case 3
                        ' NTC 08  Table 3.2.IV-TerrenoC
                        fg.Item(1, 1) = 1.15        'SoilFactor
                        fg.Item(1, 2) = 0.2         'TBSpectrum
                        fg.Item(1, 3) = 0.6         'TCSpectrum
                        fg.Item(1, 4) = 2.0         'TDSpectrum

                    Case 4
                        ' NTC 08  Table 3.2.IV-TerrenoD
                        fg.Item(1, 1) = 1.35        'SoilFactor
                        fg.Item(1, 2) = 0.2         'TBSpectrum
                        fg.Item(1, 3) = 0.8         'TCSpectrum
                        fg.Item(1, 4) = 2.0         'TDSpectrum

                    Case 5
                        ' NTC 08  Table 3.2.IV-TerrenoE
                        fg.Item(1, 1) = 1.4         'SoilFactor
                        fg.Item(1, 2) = 0.15        'TBSpectrum
                        fg.Item(1, 3) = 0.5         'TCSpectrum
                        fg.Item(1, 4) = 2.0         'TDSpectrum
                End Select

            Case 2
                ' Seleziona la cella corrispondente al terreno selezionato nella griglia
                Select Case CB_TipoTerreno.SelectedIndex + 1
                    Case 1
                        ' NTC 08  Table 3.2.V-TerrenoA
                        fg.Item(1, 1) = 1.0         'SoilFactor
                        fg.Item(1, 2) = 0.05        'TBSpectrum
                        fg.Item(1, 3) = 0.25        'TCSpectrum
                        fg.Item(1, 4) = 1.2         'TDSpectrum

                    Case 2
                        ' NTC 08  Table 3.2.V-TerrenoB
                        fg.Item(1, 1) = 1.35        'SoilFactor
                        fg.Item(1, 2) = 0.05        'TBSpectrum
                        fg.Item(1, 3) = 0.25        'TCSpectrum
                        fg.Item(1, 4) = 1.2         'TDSpectrum

                    Case 3
                        ' NTC 08  Table 3.2.V-TerrenoC
                        fg.Item(1, 1) = 1.5         'SoilFactor
                        fg.Item(1, 2) = 0.1         'TBSpectrum
                        fg.Item(1, 3) = 0.25        'TCSpectrum
                        fg.Item(1, 4) = 1.2         'TDSpectrum

                    Case 4
                        ' NTC 08  Table 3.2.V-TerrenoD
                        fg.Item(1, 1) = 1.8         'SoilFactor
                        fg.Item(1, 2) = 0.1         'TBSpectrum
                        fg.Item(1, 3) = 0.3         'TCSpectrum
                        fg.Item(1, 4) = 1.2         'TDSpectrum

                    Case 5
                        ' NTC 08  Table 3.2.V-TerrenoE
                        fg.Item(1, 1) = 1.6         'SoilFactor
                        fg.Item(1, 2) = 0.05        'TBSpectrum
                        fg.Item(1, 3) = 0.25        'TCSpectrum
                        fg.Item(1, 4) = 1.2         'TDSpectrum
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Disegna lo spettro con inviluppo nel Chart
    ''' </summary>
    Private Sub DrawSpectrum()
        ' Everything is cleared and rebuilt on every call, so repeated combo changes leave one
        ' chart area, one legend and one series.
        With Chart1
            'Clear the plot and legend
            .ChartAreas.Clear()
            .Legends.Clear()
            .Series.Clear()

            'Add the new chart graphic 
            .ChartAreas.Add("spettro")
            .Font = New Drawing.Font("Arial", 12)

            'X axis
            .ChartAreas(0).AxisX.LabelStyle.Format = "F2"
            .ChartAreas(0).AxisX.TitleFont = .Font
            'Y axis
            .ChartAreas(0).AxisY.LabelStyle.Format = "F2"
            .ChartAreas(0).AxisY.TitleFont = .Font

            .ChartAreas(0).AxisX.ScaleView.Zoomable = True
            .ChartAreas(0).CursorX.AutoScroll = True

            Dim tr As Single = 0

            Dim xvalues As New Generic.List(Of Double)
            Dim yvalues As New Generic.List(Of Double)
            ' Periods run from 0 to about 4 s in 0.02 steps, roughly 200 samples; tr is a Single
            ' summed repeatedly, so whether a sample lands exactly at 4 depends on rounding.
            While tr <= 4
                xvalues.Add(tr)
                yvalues.Add(SpectralAcceleration(tr))
                tr += 0.02
            End While

            ' MSAddSeries adds the legend, so the legend block below finds one to style.
            MSAddSeries(Chart1, xvalues.ToArray, yvalues.ToArray, "Inviluppo")

            'set chart size
            .ChartAreas(0).Position.Width = 100
            .ChartAreas(0).Position.Height = 100

            'Set the legend box
            If .Legends.Count > 0 Then
                .Legends(0).BorderColor = System.Drawing.Color.Black
                .Legends(0).Docking = DataVisualization.Charting.Docking.Right
                .Legends(0).Title = ""
            End If
        End With
    End Sub

    ''' <summary>
    ''' Aggiunge una serie al grafico
    ''' </summary>
    Private Sub MSAddSeries(ByVal ChartControl As System.Windows.Forms.DataVisualization.Charting.Chart, _
                            ByRef xValues() As Double, _
                            ByRef yValues() As Double, _
                            ByVal SeriesName As String)

        With ChartControl

            ' The legend and the series share SeriesName; yValues needs at least as many entries
            ' as xValues, because points are paired by index.
            .Legends.Add(SeriesName)
            .Series.Add(SeriesName)
            With .Series(.Series.Count - 1)
                'Set each series chart type
                .ChartType = DataVisualization.Charting.SeriesChartType.SplineArea

                'Set the series color
                .Color = Color.FromArgb(180, Color.CornflowerBlue)

                'Add the points to the series
                For i As Integer = 0 To xValues.Length - 1
                    .Points.AddXY(xValues(i), yValues(i))
                Next

                'Set the series specific properties
                .IsVisibleInLegend = True
                .IsValueShownAsLabel = False
                .LabelFormat = "F2"

                .BorderWidth = 2
                .SetCustomProperty("PointWidth", "0.33")
            End With

        End With

    End Sub

    ''' <summary>
    ''' Piecewise elastic spectrum: a rising branch up to TB, a plateau Ag·S·eta·F0 up to TC, then
    ''' decay as 1/T up to TD and as 1/T² beyond. With Ag 3.825, S 1, F0 2.5, damping 5 (eta 1), TB
    ''' 0.15, TC 0.4 and TD 2, T=0 gives 3.825, the plateau is 9.5625, T=0.8 gives 4.78125 and T=4
    ''' gives 0.478125.
    ''' </summary>
    Public Function SpectralAcceleration(ByRef TR As Object) As Double
        ' A runtime error skips to the next statement instead of propagating, so a failing branch
        ' leaves aggs at whatever it already held; spectrum types other than the first two return
        ' 0.
        On Error Resume Next

        Dim aggs As Double

        If CB_TipoSpettro.SelectedIndex = 0 OrElse CB_TipoSpettro.SelectedIndex = 1 Then
            'NTC
            Dim eta As Double = Math.Sqrt(10 / (5 + ViscousDampingFactor()))
            ' The floor applies once damping exceeds about 28.06 percent, where 10 / 33.06 =
            ' 0.3025 and its square root is 0.55.
            If eta < 0.55 Then eta = 0.55

            ' TR is an Object, so comparisons and arithmetic are late-bound; when TB < TC < TD the
            ' four conditions split the period axis so each T matches exactly one branch.
            If TR <= TBSpectrum() Then
                aggs = DesignAG() * SoilFactor() * (1 + (TR / TBSpectrum()) * (eta * F0spectrum() - 1))
            End If

            If TR > TBSpectrum() And TR <= TCSpectrum() Then
                aggs = DesignAG() * SoilFactor() * eta * F0spectrum()
            End If

            If TR > TCSpectrum() And TR <= TDSpectrum() Then
                aggs = DesignAG() * SoilFactor() * eta * F0spectrum() * (TCSpectrum() / TR)
            End If

            If TR > TDSpectrum() Then
                aggs = DesignAG() * SoilFactor() * eta * F0spectrum() * ((TCSpectrum() * TDSpectrum()) / TR ^ 2)
            End If
        End If

        Return aggs
    End Function
    Private Sub CB_TipoTerreno_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_TipoTerreno.SelectedIndexChanged
        ' Same refresh as the elastic-spectrum handler; the soil class selects the table row.
        CaricaSeismicDataNellaGriglia()
        DrawSpectrum()
    End Sub

    Private Sub B_Calcola_Click(sender As Object, e As EventArgs) Handles B_Calcola.Click
        ' This branch runs re-entrantly from the DoEvents loop in Calcola, which is still lower on
        ' the stack; that loop waits until the solver stops after seeing the cancelled token.
        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            InterrompiCalcolo()

        ElseIf Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then
            Exit Sub
        Else
            ' A false result from the file check aborts before anything is stored; otherwise the
            ' settings go to Module_Dati first, so the run starts from what the form shows.
            GuiToData()
            Calcola()
        End If
    End Sub

    Private Sub Calcola()
        interruzioneManuale = False
        ' This resets the bar and turns the button into the stop control; DoEvents lets that
        ' repaint before the worker starts.
        StatoAnalisi = StatiAnalisi.AnalisiInCorso
        ' Previous results are dropped up front, so they stay Nothing if the run fails.
        risultati = Nothing
        Application.DoEvents()

        ' Inizializza il token di cancellazione
        cts = New Threading.CancellationTokenSource()
        ' A fresh source is needed for each run because a cancelled source cannot be reset; the
        ' worker reads the token field when it calls the solver.
        token = cts.Token

        ' Crea una variabile locale per salvare l'errore dal thread
        Dim ErroreCalcolo As Exception = Nothing

        ' Crea e avvia il thread
        Dim Gsolver As DaltaBex.Solver = Nothing
        ' Gsolver and ErroreCalcolo are locals captured by the lambda, so the worker's assignments
        ' are read here once the wait loop ends; an exception in CreaSolver leaves Gsolver as
        ' Nothing.
        threadCalcolo = New Threading.Thread(Sub()
                                                 Try
                                                     Gsolver = CreaSolver(FinestreAvvioCalcolo.AnalisiModale)

                                                     With Gsolver.GetFrmAnalysisModal_EventManager
                                                         ' The handlers are attached on the worker, so the
                                                         ' events fire there and the handlers must marshal to
                                                         ' the UI thread through Invoke.
                                                         AddHandler .ProgressBar1_MaxChanged_Event, AddressOf CustomProgressBar1_MaxChanged
                                                         AddHandler .ProgressBar1_MinChanged_Event, AddressOf CustomProgressBar1_MinChanged
                                                         AddHandler .ProgressBar1_ValChanged_Event, AddressOf CustomProgressBar1_ValChanged
                                                         AddHandler .Label1_TextChanged_Event, AddressOf Label1_TextChanged
                                                     End With

                                                     Gsolver.Calcola(token)

                                                 Catch ex As Exception
                                                     ' Cattura l'errore e lo salva nella variabile locale
                                                     ErroreCalcolo = ex
                                                 End Try
                                             End Sub)
        ' As a background thread, it does not keep the process alive on exit.
        threadCalcolo.IsBackground = True
        threadCalcolo.Start()

        ' Timer per monitorare il thread
        Timer1.Enabled = True

        ' Attende il completamento del thread (mantenendo la UI attiva)
        Do While threadCalcolo.IsAlive
            ' The wait pumps messages instead of joining, because the progress handlers block in
            ' Invoke until the UI thread runs them and the stop button must stay clickable. A
            ' blocking Join would deadlock, and this loop keeps the CPU busy until the thread
            ' ends.
            Application.DoEvents()
        Loop

        ' The timer is stopped only after the thread ends; the final repaint is done explicitly at
        ' the end of this method.
        Timer1.Enabled = False

        If ErroreCalcolo IsNot Nothing Then
            'Errore
            StatoAnalisi = StatiAnalisi.Errore
            ' A stop requested through InterrompiCalcolo already showed its own message, so an
            ' exception after that request is not reported again.
            If Not interruzioneManuale Then MessageBox.Show(Lr(1217, "Errore durante il calcolo") + Environment.NewLine + Environment.NewLine + FormattaErrore(ErroreCalcolo), Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            risultati = Nothing
        Else
            'Completato
            StatoAnalisi = StatiAnalisi.AnalisiCompletata
            ' This branch runs whenever the worker recorded no exception, including a cancelled
            ' run that returned normally.
            risultati = New RisultatiEstesi(Gsolver.GeneraRisultati())
        End If

        'Rimuove da Gsolver gli eventuali gestori aggiunti in precedenza
        If Gsolver IsNot Nothing Then
            ' Detaching keeps the solver's event manager from holding references to this form's
            ' handlers after the run.
            With Gsolver.GetFrmAnalysisModal_EventManager
                RemoveHandler .ProgressBar1_MaxChanged_Event, AddressOf CustomProgressBar1_MaxChanged
                RemoveHandler .ProgressBar1_MinChanged_Event, AddressOf CustomProgressBar1_MinChanged
                RemoveHandler .ProgressBar1_ValChanged_Event, AddressOf CustomProgressBar1_ValChanged
                RemoveHandler .Label1_TextChanged_Event, AddressOf Label1_TextChanged
            End With
        End If

        CustomProgressBar1.Refresh()
    End Sub

    Private Sub Label1_TextChanged(sender As Object, text As String)
        ' Invoke is synchronous, so the worker waits until the UI thread has applied the text;
        ' when the form has no handle, the update is dropped instead of invoked.
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(New Action(Sub() Me.CustomProgressBar1.CustomText = text))
            End If
        Else
            Me.CustomProgressBar1.CustomText = text
        End If
    End Sub

    Private Sub CustomProgressBar1_ValChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                ' Values are capped at Max: e = 120 with Max 100 shows 100.
                Me.Invoke(New Action(Sub() Me.CustomProgressBar1.Value = If(e < Me.CustomProgressBar1.Max, e, Me.CustomProgressBar1.Max)))
            End If
        Else
            Me.CustomProgressBar1.Value = If(e < Me.CustomProgressBar1.Max, e, Me.CustomProgressBar1.Max)
        End If
    End Sub

    Private Sub CustomProgressBar1_MinChanged(sender As Object, e As Integer)
        ' Same marshalling pattern as Label1_TextChanged.
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(New Action(Sub() Me.CustomProgressBar1.Min = e))
            End If
        Else
            Me.CustomProgressBar1.Min = e
        End If
    End Sub

    Private Sub CustomProgressBar1_MaxChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(New Action(Sub() Me.CustomProgressBar1.Max = e))
            End If
        Else
            Me.CustomProgressBar1.Max = e
        End If
    End Sub

    ''' <summary>
    ''' Returns True whenever a run is still alive, even on repeated calls; only the first call per
    ''' run cancels the token and shows the message box, which blocks the UI thread until it is
    ''' dismissed.
    ''' </summary>
    Private Function InterrompiCalcolo() As Boolean
        If threadCalcolo IsNot Nothing AndAlso threadCalcolo.IsAlive Then
            If interruzioneManuale Then Return True
            interruzioneManuale = True
            cts.Cancel()
            MessageBox.Show(Lr(1216, "Calcolo interrotto"), Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If
        Return False
    End Function

    Private Sub Form_AnalisiModale_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If InterrompiCalcolo() Then
            ' Closing is refused while the worker is alive; the first attempt also requests
            ' cancellation, so the user closes again after the run stops.
            e.Cancel = True
        End If
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        'Progress bar
        CustomProgressBar1.Refresh()
    End Sub

    Private Sub B_Chiudi_Click(sender As Object, e As EventArgs) Handles B_Chiudi.Click
        ' If the worker is still alive after the message box is dismissed, FormClosing refuses the
        ' Close below and the form stays open.
        InterrompiCalcolo()
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Friend WithEvents ToolTip1 As New ToolTip
    Private Sub ProgressBar1_MouseEnter(sender As Object, e As EventArgs) Handles CustomProgressBar1.MouseEnter
        ' Ellipses in the bar text become line breaks in the tip; the delays are assigned after
        ' Show, so they take effect only from later displays.
        ToolTip1.Show(CType(sender, CustomProgressBar).CustomText.Replace("...", Environment.NewLine), CType(sender, CustomProgressBar))
        ToolTip1.AutoPopDelay = 3000
        ToolTip1.InitialDelay = 0
        ToolTip1.ReshowDelay = 0
        ToolTip1.ShowAlways = True
    End Sub
End Class
