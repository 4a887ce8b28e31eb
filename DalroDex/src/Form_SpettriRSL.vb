Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' Spettro di risposta elastico al nodo monitorato di un'analisi di risposta sismica locale: l'oscillatore
''' semplice smorzato è integrato (Newmark, accelerazione media costante) sulla storia delle accelerazioni del
''' nodo, per ogni periodo fino al periodo massimo. Il risultato è confrontato con lo spettro elastico di
''' normativa e con lo spettro normalizzato (stessa forma della normativa, parametri ricavati dal calcolato);
''' ogni spettro può essere salvato come SnapshotSpettroRSL nei risultati.
''' </summary>
Public Class Form_SpettriRSL

    Public Enum Standard_Types
        NTC2018 = 0
        Eurocode8 = 1
    End Enum

    Public Enum Direzioni
        X = 0
        Y = 1
    End Enum

    ' The monitored-node histories are in cm, cm/s and cm/s²; spectral accelerations are shown in g.
    Private Const g As Double = 981
    ' Amplification factors are the ratios of the computed and code spectra over these period ranges [s].
    Private Shared ReadOnly IntervalloFA As Double() = {0.1, 0.5}
    Private Shared ReadOnly IntervalloFV As Double() = {0.5, 1.5}
    ' Defaults of the fields in the order of Campi: damping, points, max period, sub-steps, F0, S, TB, TC, TD, ξ, ag.
    Private Shared ReadOnly Predefiniti As String() = {"5", "200", "4", "1", "2.5", "1", "0.15", "0.4", "2", "5", "0.15"}
    Private Shared ReadOnly NomiNormalizzati As String() = {"FA (Sa / Sa normativa, 0.1-0.5 s)", "FV (Sa / Sa normativa, 0.5-1.5 s)",
        "TB [s]", "TC [s]", "TD [s]", "Sa(0) / ag", "Sa(TB) / ag", "ag [g]", "amax [g]", "F0", "S"}

    ' Row of the node in each time-history table: row 1 holds the time, monitored node k sits in row k + 2.
    Private ReadOnly indiceNodo As Integer
    Private ReadOnly autolock As Boolean
    ' Last computed spectrum: periods [s], absolute acceleration [g], relative velocity [cm/s] and displacement [cm].
    Private periodi, sa, sv, sd As Double()
    ' fa, fv, tb, tc, td, sa_o, sa_tb, ag, amax, f0, s: the order of SnapshotSpettroRSL's constructor.
    Private normalizzati(10) As Single

    ''' <summary>
    ''' nodeIndex: the node's position among the monitored nodes (its number when every node is recorded);
    ''' showSpectrum computes the spectrum on opening; autolock keeps the code parameters on the normalised ones.
    ''' </summary>
    Public Sub New(nodeIndex As Integer, showSpectrum As Boolean, autolock As Boolean)
        InitializeComponent()
        TranslateForm(Me)
        indiceNodo = nodeIndex
        Me.autolock = autolock

        Dim storie = StorieNodi()
        For i = 0 To If(storie Is Nothing, 0, storie.Count) - 1
            CB_Sisma.Items.Add((i + 1).ToString & ") " & If(i < Module_Dati.accelerogrammi.Count, Module_Dati.accelerogrammi(i).Nome, ""))
        Next
        If CB_Sisma.Items.Count > 0 Then CB_Sisma.SelectedIndex = 0
        CB_Direzione.Items.AddRange({"X", "Y"})
        CB_Standard.Items.AddRange({"NTC 2018", "Eurocode 8"})
        For Each t In {TB_F0, TB_S, TB_TB, TB_TC, TB_TD}
            t.ReadOnly = autolock
        Next
        CaricaParametri()
        If storie IsNot Nothing AndAlso storie.Count > 0 AndAlso indiceNodo + 2 < storie(0).GetLength(0) Then
            Text &= " - Nodo " & storie(0)(indiceNodo + 2, 0).ToString
        End If
        If showSpectrum Then Calcola() Else Disegna()
    End Sub

    ''' <summary>The auxiliary rows of the designer: a caption and its field, 28 pixels apart.</summary>
    Private Shared Sub AggiungiRiga(box As GroupBox, riga As Integer, testo As String, campo As Control)
        box.Controls.Add(New Label With {.Text = testo, .AutoSize = True, .Location = New Point(10, 24 + 28 * riga)})
        campo.Location = New Point(170, 20 + 28 * riga)
        campo.Size = New Size(120, 21)
        box.Controls.Add(campo)
    End Sub

#Region "Parametri"
    Private Function Campi() As TextBox()
        Return {TB_Smorzamento, TB_NrPunti, TB_PeriodoMax, TB_Passo, TB_F0, TB_S, TB_TB, TB_TC, TB_TD, TB_Csi, TB_Ag}
    End Function

    ''' <summary>My.Settings.ParametriSpettriRSL holds the fields of Campi, then standard, direction and the four checks.</summary>
    Private Sub CaricaParametri()
        Dim p = My.Settings.ParametriSpettriRSL
        Dim caselle = Campi()
        Dim salvati = p IsNot Nothing AndAlso p.Count = caselle.Length + 6
        For i = 0 To caselle.Length - 1
            caselle(i).Text = If(salvati, p(i), Predefiniti(i))
        Next
        Dim n = caselle.Length
        CB_Standard.SelectedIndex = If(salvati, CInt(ValR(p(n))), Standard_Types.NTC2018)
        CB_Direzione.SelectedIndex = If(salvati, CInt(ValR(p(n + 1))), Direzioni.X)
        CK_Output.Checked = Not salvati OrElse p(n + 2) = True.ToString
        CK_Standard.Checked = Not salvati OrElse p(n + 3) = True.ToString
        CK_Code.Checked = Not salvati OrElse p(n + 4) = True.ToString
        CK_Log.Checked = salvati AndAlso p(n + 5) = True.ToString
    End Sub

    Private Sub SalvaParametri()
        Dim p As New Specialized.StringCollection
        For Each t In Campi()
            p.Add(t.Text)
        Next
        p.AddRange({CB_Standard.SelectedIndex.ToString, CB_Direzione.SelectedIndex.ToString, CK_Output.Checked.ToString,
                    CK_Standard.Checked.ToString, CK_Code.Checked.ToString, CK_Log.Checked.ToString})
        My.Settings.ParametriSpettriRSL = p
    End Sub

    Private Sub Form_SpettriRSL_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        SalvaParametri()
    End Sub

    Private Sub CB_Standard_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Standard.SelectedIndexChanged
        ' Eurocode 8 fixes the plateau amplification at 2.5; NTC takes F0 from the site hazard.
        If CB_Standard.SelectedIndex = Standard_Types.Eurocode8 Then TB_F0.Text = "2.5"
        TB_F0.Enabled = CB_Standard.SelectedIndex = Standard_Types.NTC2018
    End Sub

    Private Sub Opzioni_CheckedChanged(sender As Object, e As EventArgs) Handles CK_Output.CheckedChanged, CK_Standard.CheckedChanged, CK_Code.CheckedChanged, CK_Log.CheckedChanged
        Disegna()
    End Sub
#End Region

#Region "Calcolo"
    Private Shared Function StorieNodi() As List(Of Double(,))
        If Module_Dati.risultati Is Nothing OrElse Module_Dati.risultati.RisultatiCore Is Nothing Then Return Nothing
        Return Module_Dati.risultati.RisultatiCore.frm_TimeHistoryNodes_Grids_ind0
    End Function

    ''' <summary>
    ''' The node's acceleration history [cm/s²] in the chosen direction for the chosen earthquake, and its time step.
    ''' Each step of a table takes six columns from column 1: displacement x, y, velocity x, y, acceleration x, y.
    ''' </summary>
    Private Function StoriaAccelerazioni(ByRef dt As Double) As Double()
        Dim storie = StorieNodi()
        If storie Is Nothing OrElse CB_Sisma.SelectedIndex < 0 OrElse CB_Sisma.SelectedIndex >= storie.Count Then Return Nothing
        Dim tabella = storie(CB_Sisma.SelectedIndex)
        Dim riga = indiceNodo + 2
        Dim passi = (tabella.GetLength(1) - 1) \ 6
        If riga < 3 OrElse riga >= tabella.GetLength(0) OrElse passi < 2 Then Return Nothing
        dt = tabella(1, 7) - tabella(1, 1)
        Dim colonna = If(CB_Direzione.SelectedIndex = Direzioni.Y, 6, 5)
        Return Enumerable.Range(0, passi).Select(Function(s) tabella(riga, 6 * s + colonna)).ToArray()
    End Function

    Private Sub B_Calcola_Click(sender As Object, e As EventArgs) Handles B_Calcola.Click
        Calcola()
    End Sub

    Private Sub Calcola()
        Dim dt As Double
        Dim acc = StoriaAccelerazioni(dt)
        If acc Is Nothing OrElse dt <= 0 Then
            periodi = Nothing
            Disegna()
            MsgBox(Lr(1540, "Nessun risultato disponibile"), MsgBoxStyle.Information, Text)
            Return
        End If
        Dim csi = ValR(TB_Smorzamento.Text) / 100
        Dim n = Math.Max(2, CInt(ValR(TB_NrPunti.Text)))
        Dim tMax = ValR(TB_PeriodoMax.Text)
        Dim passo = Math.Max(1, CInt(ValR(TB_Passo.Text)))
        ReDim periodi(n), sa(n), sv(n), sd(n)
        ' T = 0 is the rigid oscillator: it moves with the node, so Sa is the peak acceleration.
        sa(0) = acc.Max(Function(a) Math.Abs(a)) / g
        For j = 1 To n
            periodi(j) = tMax * j / n
            RispostaOscillatore(acc, dt, periodi(j), csi, passo, sd(j), sv(j), sa(j))
        Next
        Normalizza()
        Disegna()
    End Sub

    ''' <summary>
    ''' Peak response of the damped oscillator of period T to the base acceleration acc [cm/s²] sampled every dt:
    ''' relative displacement [cm], relative velocity [cm/s] and absolute acceleration [g]. Newmark with constant
    ''' average acceleration (γ = 1/2, β = 1/4, unconditionally stable), each dt split in passo sub-steps along
    ''' which the base acceleration varies linearly.
    ''' </summary>
    Private Shared Sub RispostaOscillatore(acc As Double(), dt As Double, T As Double, csi As Double, passo As Integer,
                                          ByRef sdMax As Double, ByRef svMax As Double, ByRef saMax As Double)
        Dim w = 2 * Math.PI / T, h = dt / passo
        Dim k = w * w, c = 2 * csi * w
        Dim kEff = k + 2 * c / h + 4 / (h * h)
        Dim ag0 = acc(0)
        Dim u As Double = 0, v As Double = 0, a As Double = -ag0
        sdMax = 0 : svMax = 0 : saMax = Math.Abs(a + ag0)
        For i = 1 To acc.Length - 1
            For s = 1 To passo
                Dim ag1 = acc(i - 1) + (acc(i) - acc(i - 1)) * s / passo
                ' Incremental form: the load on the relative motion is -m·ag.
                Dim du = (-(ag1 - ag0) + (4 / h + 2 * c) * v + 2 * a) / kEff
                Dim dv = 2 * du / h - 2 * v
                a += 4 * du / (h * h) - 4 * v / h - 2 * a
                u += du : v += dv : ag0 = ag1
                sdMax = Math.Max(sdMax, Math.Abs(u))
                svMax = Math.Max(svMax, Math.Abs(v))
                saMax = Math.Max(saMax, Math.Abs(a + ag1))
            Next
        Next
        saMax /= g
    End Sub

    ''' <summary>
    ''' Elastic spectrum of the code [g] (NTC 2018 §3.2.3.2.1; Eurocode 8 §3.2.2.2 has the same form with F0 = 2.5).
    ''' </summary>
    Private Shared Function SpettroNormativa(T As Double, ag As Double, S As Double, eta As Double, F0 As Double, TB As Double, TC As Double, TD As Double) As Double
        If T < TB Then Return ag * S * eta * F0 * (T / TB + (1 - T / TB) / (eta * F0))
        If T < TC Then Return ag * S * eta * F0
        If T < TD Then Return ag * S * eta * F0 * TC / T
        Return ag * S * eta * F0 * TC * TD / (T * T)
    End Function

    Private Function Normativa(T As Double) As Double
        ' η = sqrt(10 / (5 + ξ)) with ξ in %, not below 0.55.
        Dim eta = Math.Max(0.55, Math.Sqrt(10 / (5 + ValR(TB_Csi.Text))))
        Return SpettroNormativa(T, ValR(TB_Ag.Text), ValR(TB_S.Text), eta, ValR(TB_F0.Text), ValR(TB_TB.Text), ValR(TB_TC.Text), ValR(TB_TD.Text))
    End Function

    Private Function Standard(T As Double) As Double
        Dim ag = normalizzati(7)
        Return SpettroNormativa(T, ag, normalizzati(10), 1, normalizzati(9), normalizzati(2), normalizzati(3), normalizzati(4))
    End Function

    ''' <summary>
    ''' The normalised spectrum has the code's shape fitted to the computed one: the plateau SA is the mean Sa
    ''' between 0.5 and 1.5 times the period of the peak, SV the mean pseudo-velocity between 0.8 and 1.2 times the
    ''' period of its peak, TC = 2π SV / SA, TB = TC / 3, TD = 4 amax / g + 1.6 s, F0 = SA / amax, S = amax / ag.
    ''' </summary>
    Private Sub Normalizza()
        Dim ag = ValR(TB_Ag.Text)
        Dim amax = sa(0)
        Dim psv = periodi.Select(Function(t, j) sa(j) * g * t / (2 * Math.PI)).ToArray()
        Dim ta = periodi(Array.IndexOf(sa, sa.Max())), tv = periodi(Array.IndexOf(psv, psv.Max()))
        Dim saPlateau = Media(sa, 0.5 * ta, 1.5 * ta)
        Dim svPlateau = Media(psv, 0.8 * tv, 1.2 * tv)
        Dim tc = 2 * Math.PI * svPlateau / (saPlateau * g)
        Dim tb = tc / 3
        Dim td = 4 * amax + 1.6
        If autolock Then
            TB_F0.Text = Formatta4Decimali(saPlateau / amax) : TB_S.Text = Formatta4Decimali(amax / ag)
            TB_TB.Text = Formatta4Decimali(tb) : TB_TC.Text = Formatta4Decimali(tc) : TB_TD.Text = Formatta4Decimali(td)
        End If
        normalizzati = {CSng(Rapporto(IntervalloFA)), CSng(Rapporto(IntervalloFV)), CSng(tb), CSng(tc), CSng(td), CSng(amax / ag),
                        CSng(Interpola(tb) / ag), CSng(ag), CSng(amax), CSng(saPlateau / amax), CSng(amax / ag)}
    End Sub

    ''' <summary>Mean of the values whose period lies in [t1, t2]; the value at t1 when no period does.</summary>
    Private Function Media(valori As Double(), t1 As Double, t2 As Double) As Double
        Dim scelti = Enumerable.Range(0, periodi.Length).Where(Function(j) periodi(j) >= t1 AndAlso periodi(j) <= t2).Select(Function(j) valori(j)).ToList()
        Return If(scelti.Count > 0, scelti.Average(), valori(Array.FindIndex(periodi, Function(t) t >= t1)))
    End Function

    ''' <summary>Ratio of the areas below the computed and the code acceleration spectra over the interval.</summary>
    Private Function Rapporto(intervallo As Double()) As Double
        Dim j = Enumerable.Range(0, periodi.Length).Where(Function(i) periodi(i) >= intervallo(0) AndAlso periodi(i) <= intervallo(1)).ToList()
        Dim codice = j.Sum(Function(i) Normativa(periodi(i)))
        Return If(codice > 0, j.Sum(Function(i) sa(i)) / codice, 0)
    End Function

    Private Function Interpola(T As Double) As Double
        Dim j = Array.FindIndex(periodi, Function(p) p >= T)
        If j <= 0 Then Return sa(Math.Max(j, 0))
        Return sa(j - 1) + (sa(j) - sa(j - 1)) * (T - periodi(j - 1)) / (periodi(j) - periodi(j - 1))
    End Function
#End Region

#Region "Grafici"
    ''' <summary>Value of chart k (0 acceleration [g], 1 velocity [cm/s], 2 displacement [cm]) from Sa through the pseudo-spectra.</summary>
    Private Shared Function Pseudo(saT As Double, T As Double, k As Integer) As Double
        Return saT * If(k = 0, 1, g * (T / (2 * Math.PI)) ^ k)
    End Function

    Private Sub Disegna()
        Dim grafici = {ChartAccelerazione, ChartVelocita, ChartSpostamento}
        Dim assi = {"Sa [g]", "Sv [cm/s]", "Sd [cm]"}
        Dim calcolati = {sa, sv, sd}
        For k = 0 To 2
            PreparaChart(grafici(k), assi(k))
            If periodi Is Nothing Then Continue For
            ' A logarithmic axis cannot show T = 0.
            Dim j0 = If(CK_Log.Checked, 1, 0)
            Dim kk = k
            If CK_Output.Checked Then AggiungiSerie(grafici(k), "Calcolato", Color.Red, ChartDashStyle.Solid, j0, Function(j) calcolati(kk)(j))
            If CK_Standard.Checked Then AggiungiSerie(grafici(k), "Normalizzato", Color.RoyalBlue, ChartDashStyle.Dash, j0, Function(j) Pseudo(Standard(periodi(j)), periodi(j), kk))
            If CK_Code.Checked Then AggiungiSerie(grafici(k), "Normativa", Color.Black, ChartDashStyle.Solid, j0, Function(j) Pseudo(Normativa(periodi(j)), periodi(j), kk))
        Next
        LV_Normalizzati.Items.Clear()
        If periodi Is Nothing Then Return
        For i = 0 To NomiNormalizzati.Length - 1
            LV_Normalizzati.Items.Add(NomiNormalizzati(i)).SubItems.Add(Formatta4Decimali(normalizzati(i)))
        Next
    End Sub

    Private Sub PreparaChart(c As Chart, titoloY As String)
        c.Series.Clear() : c.ChartAreas.Clear() : c.Legends.Clear()
        With c.ChartAreas.Add("spettro")
            For Each asse In {.AxisX, .AxisY}
                asse.LabelStyle.Format = "F2"
                asse.MajorGrid.LineColor = Color.LightGray
                asse.MajorGrid.LineDashStyle = ChartDashStyle.Dot
            Next
            .AxisX.Title = "T [s]"
            .AxisY.Title = titoloY
            .AxisX.IsLogarithmic = CK_Log.Checked AndAlso periodi IsNot Nothing
            If Not .AxisX.IsLogarithmic Then .AxisX.Minimum = 0
        End With
        c.Legends.Add("legenda").Docking = Docking.Top
    End Sub

    Private Sub AggiungiSerie(c As Chart, nome As String, colore As Color, tratto As ChartDashStyle, j0 As Integer, valore As Func(Of Integer, Double))
        With c.Series.Add(nome)
            .ChartType = SeriesChartType.Line
            .Color = colore
            .BorderDashStyle = tratto
            .BorderWidth = 2
            For j = j0 To periodi.Length - 1
                .Points.AddXY(periodi(j), valore(j))
            Next
        End With
    End Sub

    ''' <summary>A detached copy of the chart (first area, legend and every series), kept by the snapshot after the form closes.</summary>
    Private Shared Function CopiaChart(c As Chart) As Chart
        Dim copia As New Chart With {.Size = c.Size}
        Dim area = copia.ChartAreas.Add(c.ChartAreas(0).Name)
        For Each coppia In {({c.ChartAreas(0).AxisX, area.AxisX}), ({c.ChartAreas(0).AxisY, area.AxisY})}
            coppia(1).Title = coppia(0).Title
            coppia(1).LabelStyle.Format = coppia(0).LabelStyle.Format
            coppia(1).MajorGrid.LineColor = coppia(0).MajorGrid.LineColor
            coppia(1).MajorGrid.LineDashStyle = coppia(0).MajorGrid.LineDashStyle
            coppia(1).IsLogarithmic = coppia(0).IsLogarithmic
            coppia(1).Minimum = coppia(0).Minimum
        Next
        copia.Legends.Add("legenda").Docking = Docking.Top
        For Each s In c.Series
            With copia.Series.Add(s.Name)
                .ChartType = s.ChartType : .Color = s.Color : .BorderDashStyle = s.BorderDashStyle : .BorderWidth = s.BorderWidth
                For Each p In s.Points
                    .Points.AddXY(p.XValue, p.YValues(0))
                Next
            End With
        Next
        Return copia
    End Function
#End Region

#Region "Snapshot"
    Private Sub B_Salva_Click(sender As Object, e As EventArgs) Handles B_Salva.Click
        If periodi Is Nothing Then Calcola()
        If periodi Is Nothing Then Return
        Dim nome = InputBox("Nome dello spettro", Text, Text & " - " & CB_Sisma.Text & " - " & CB_Direzione.Text)
        If nome <> "" Then SalvaSnapshot(nome)
    End Sub

    ''' <summary>Adds the spectrum on screen, its parameters, charts and normalised values to the results' snapshots.</summary>
    Friend Sub SalvaSnapshot(nome As String)
        Dim v = normalizzati
        Module_Dati.risultati.snapshotsSpettriRSL.Add(New SnapshotSpettroRSL(nome, ValR(TB_Smorzamento.Text), CInt(ValR(TB_NrPunti.Text)),
            ValR(TB_PeriodoMax.Text), CShort(ValR(TB_Passo.Text)), ValR(TB_F0.Text), ValR(TB_S.Text), ValR(TB_TB.Text), ValR(TB_TC.Text),
            ValR(TB_TD.Text), ValR(TB_Csi.Text), ValR(TB_Ag.Text), CK_Standard.Checked, CK_Output.Checked, CK_Code.Checked, CK_Log.Checked,
            CType(CB_Standard.SelectedIndex, Standard_Types), CType(CB_Direzione.SelectedIndex, Direzioni),
            CopiaChart(ChartAccelerazione), CopiaChart(ChartVelocita), CopiaChart(ChartSpostamento),
            v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10)))
    End Sub
#End Region

End Class
