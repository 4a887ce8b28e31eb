Imports System.IO
Imports System.IO.Compression
Imports System.Windows.Forms
Imports DalroDex
Imports DaltaBex

''' <summary>
''' Each analysis window's own path on a small block in Module_Dati (nx x ny cells of two triangles, base fixed, sides on
''' rollers, one stage, gravity and a load on the top): the window's settings through GuiToData, Module_Calcolo.CreaSolver,
''' Calcola on its thread with the progress fed by the solver's events, GeneraRisultati and RisultatiEstesi. Where the trial
''' stops B_Calcola_Click, the code behind the check is called. Windows are made on the test's thread and given a handle, so
''' the progress handlers' Invoke is served by the window's own DoEvents loop; every message box is closed and counted.
''' </summary>
<Collection("UI")>
Public Class AnalysisFormsTests
    Private messaggi As New List(Of String)

    Private Shared Sub Clic(f As Form, bottone As String)
        Chiama(f, bottone & "_Click", Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Runs a job while every modal window goes to dialogo; those it leaves (default: all) are closed and counted.</summary>
    Private Sub ConDialoghi(lavoro As Action, Optional dialogo As Func(Of Form, Boolean) = Nothing)
        Using TimerDialoghi(Sub(f)
                                If dialogo Is Nothing OrElse Not dialogo(f) Then messaggi.Add(f.Text & ": " & String.Join(" ", f.Controls.Cast(Of Control).Select(Function(c) c.Text))) : f.Close()
                            End Sub)
            lavoro()
        End Using
    End Sub

    ''' <summary>Runs the window's calculation (B_Calcola_Click, or the method it would start) and checks what it kept.</summary>
    Private Function Calcola(f As Form, Optional metodo As String = "B_Calcola_Click", Optional dialogo As Func(Of Form, Boolean) = Nothing) As Solver.RisultatiAnalisi
        Dim h = f.Handle
        ConDialoghi(Sub()
                        If metodo = "Calcola" Then Chiama(f, "GuiToData")
                        Chiama(f, metodo, If(metodo = "Calcola", {}, {Nothing, EventArgs.Empty}))
                    End Sub, dialogo)
        Assert.True(messaggi.Count = 0, String.Join(vbLf, messaggi))
        Assert.NotNull(risultati)
        Return risultati.RisultatiCore
    End Function

    ''' <summary>The bars the solver's events moved, as the window shows them.</summary>
    Private Shared Function Avanzamento(contenitore As Control) As Integer
        Return contenitore.Controls.Cast(Of Control).Sum(Function(c) If(TypeOf c Is CustomProgressBar, CType(c, CustomProgressBar).Value, Avanzamento(c)))
    End Function

    <Fact>
    Public Sub AnalisiLineare()
        Using mdi As New MdiForm1, f As New Form_AnalisiLineare
            Modello(mdi)
            Membro(f, "RB_TensionePiana").Checked = True
            Dim r = Calcola(f)
            Assert.Equal(Solver.TipiAnalisi.LinearAnalysis, r.TipoAnalisi)
            Assert.Equal(1S, r.Stare)
            Assert.Equal(Settaggi_FormAnalisiLineare.StatiElemento.TensionePiana, Module_Dati.settaggi_FormAnalisiLineare.StatoElemento)
            Assert.True(r.Frm_Displacements_VSFlexGrid1(r.NrNoduri + 1, 2) < 0) ' the loaded top corner settles
            Assert.True(Avanzamento(Membro(f, "ProgressBarFrmAnalysis1")) > 0)
            Dim cedimento = r.Frm_Displacements_VSFlexGrid1(r.NrNoduri + 1, 2)
            Membro(f, "RB_GaussBandwith").Checked = True
            Assert.Equal(cedimento, Calcola(f, "Calcola").Frm_Displacements_VSFlexGrid1(r.NrNoduri + 1, 2), 6) ' the Gauss-band solver adds the same self-weight
        End Using
    End Sub

    ''' <summary>The linear analysis: a pressure of 100 on the top right edge settles the block as its nodal forces, 50 at each end, do.</summary>
    <Fact>
    Public Sub AnalisiLineareCaricoDistribuito()
        Using mdi As New MdiForm1, f As New Form_AnalisiLineare
            Modello(mdi)
            carichiNodali.AddRange({New CaricoNodale(7, 0, -50, 0, 0), New CaricoNodale(8, 0, -50, 0, 0)})
            Dim cedimento = Calcola(f).Frm_Displacements_VSFlexGrid1(10, 2)
            carichiNodali.RemoveRange(1, 2)
            carichiDistribuiti.Add(New CaricoDistribuito(7, 7, 100, 8, 100, 0, 0))
            Assert.Equal(cedimento, Calcola(f, "Calcola").Frm_Displacements_VSFlexGrid1(10, 2), 6)
        End Using
    End Sub

    <Theory>
    <InlineData("Radio_FaseCostruzione", Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction)>
    <InlineData("Radio_AnalisiCapPortante", Solver.TipiAnalisi.NonlinearAnalysis_BearingCapacity)>
    <InlineData("Radio_AnalisiFattSicurezza", Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability)>
    Public Sub AnalisiNonLineare(radio As String, tipo As Solver.TipiAnalisi)
        Using mdi As New MdiForm1, f As New Form_AnalisiNonLineare
            Modello(mdi)
            materiali(0).CriterioRottura = Materiale.CriteriDiRottura.Mohr_Coulomb
            Membro(f, radio).Checked = True
            Membro(f, "TB_MaxNumPassi").Text = "3"
            Membro(f, "TB_Kv").Text = "0"
            Dim r = Calcola(f, "Calcola")
            Assert.Equal(tipo, r.TipoAnalisi)
            Assert.Equal(3, Module_Dati.settaggi_FormAnalisiNonLineare.MassimoNumeroPassi)
            Assert.True(r.Frm_Displacements_VSFlexGrid1(r.NrNoduri + 1, 2) < 0)
            Assert.True(Avanzamento(Membro(f, "ProgressBarFrmAnalysis1")) > 0)
            Dim cedimento = r.Frm_Displacements_VSFlexGrid1(r.NrNoduri + 1, 2)
            Membro(f, "TB_Kv").Text = "0.5"
            Assert.True(Calcola(f, "Calcola").Frm_Displacements_VSFlexGrid1(r.NrNoduri + 1, 2) > cedimento) ' Kv lightens the seismic stage's weight
        End Using
    End Sub

    ''' <summary>
    ''' The staged analysis of the nonlinear window on a 10 x 10 block (Modello) whose upper half is region 1 and, with
    ''' scavo, its part right of x 5 region 2; supports in every stage, each stage's region states and gravity flags as
    ''' given, no load. Returns the displacements (rows node + 1, x and y in cm for each stage).
    ''' </summary>
    Private Function Costruzione(stati As StatoRegione()(), gravita As Boolean()(), scavo As Boolean) As Double(,)
        Using mdi As New MdiForm1
            Modello(mdi, 10, 10)
            carichiNodali.Clear() : fasi.Clear() : carichiGravitazionali.Clear() : stagedAnalysis.Clear()
            For k = 100 To 199
                Dim e = elementiPiani(k)
                elementiPiani(k) = New ElementoPiano(e.IdNodes(0), e.IdNodes(1), e.IdNodes(2), 0, If(scavo AndAlso k Mod 20 >= 10, 2, 1))
            Next
            mesh.Regioni.AddRange({mesh.Regioni(0), mesh.Regioni(0)})
            For j = 0 To stati.Length - 1
                fasi.Add(New Fase(stati(j))) : carichiGravitazionali.Add(gravita(j)) : stagedAnalysis.Add(True)
            Next
            nodiFissi.ForEach(Sub(n) n.FaseFine = fasi.Count - 1)
            Using f As New Form_AnalisiNonLineare
                Membro(f, "Radio_FaseCostruzione").Checked = True
                Dim u = Calcola(f, "Calcola").Frm_Displacements_VSFlexGrid1
                Chiama(mdi, "NuovoProgetto", True, False) ' one stage again for the next test's window, made before its model
                Return u
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The upper layer Inattiva in stage 1 and Attiva, with its weight, in stage 2: its top (5;10) stays out of stage 1
    ''' and then settles, as in 1D, three times the lower layer's own settlement at the contact (5;5).
    ''' </summary>
    <Fact>
    Public Sub FasiStratoCostruitoNellaSecondaFase()
        Dim u = Costruzione({New StatoRegione() {StatoRegione.Attiva, StatoRegione.Inattiva, StatoRegione.Inattiva}, New StatoRegione() {StatoRegione.Attiva, StatoRegione.Attiva, StatoRegione.Attiva}},
                     {New Boolean() {True, False, False}, New Boolean() {False, True, True}}, False)
        Assert.Equal(0.0, u(116, 2))
        Assert.Equal(3 * u(61, 2), u(116, 4), 2)
    End Sub

    ''' <summary>The upper right part Scavata in stage 2: the bottom of the excavation (10;5) heaves, in 1D by 2/3 of its settlement.</summary>
    <Fact>
    Public Sub FasiScavoSollevaIlFondo()
        Dim u = Costruzione({New StatoRegione() {StatoRegione.Attiva, StatoRegione.Attiva, StatoRegione.Attiva}, New StatoRegione() {StatoRegione.Attiva, StatoRegione.Attiva, StatoRegione.Scavata}},
                     {New Boolean() {True, True, True}, New Boolean() {False, False, False}}, True)
        Assert.InRange((u(66, 4) - u(66, 2)) / -u(66, 2), 0.5, 0.7)
    End Sub

    ''' <summary>
    ''' An anchored nail set in stage 1 of a staged analysis, with each stiffness update: its force comes back (row nail + 1,
    ''' two columns a stage), the same in the window's ten load steps as in one.
    ''' </summary>
    <Theory>
    <InlineData("Radio_RigidTangente")>
    <InlineData("Radio_MetodoDefViscoplastica")>
    Public Sub ChiodoAncorato(metodo As String)
        Using mdi As New MdiForm1
            Modello(mdi, 2, 4)
            chiodi.Add(New Chiodo(12, New PointF(0.75, 3.5), 0, New PointF(0.75, 0.5), 0, Chiodo.Modelli.Anchored, Comportamenti.Lineare, 0))
            Using f As New Form_AnalisiNonLineare
                Membro(f, "Radio_FaseCostruzione").Checked = True
                Membro(f, metodo).Checked = True
                Dim forze = Calcola(f, "Calcola").Frm_GaussSTresses_VSFlexGrid6
                Assert.NotNull(forze)
                Assert.True(CDbl(forze(2, 1)) < 0) ' the bar shortens with the loaded block
                Membro(f, "TB_IncrCarico").Text = "1"
                Assert.Equal(CDbl(forze(2, 1)), CDbl(Calcola(f, "Calcola").Frm_GaussSTresses_VSFlexGrid6(2, 1)), 6)
            End Using
        End Using
    End Sub

    <Theory>
    <InlineData("RB_AnalisiFlussoStazionario", Solver.TipiAnalisi.SteadyStateAnalisys_4, 1.5)>
    <InlineData("RB_GWT", Solver.TipiAnalisi.SteadyStateAnalisys_OnlyGWT, -12.5)>
    Public Sub AnalisiConFalda(radio As String, tipo As Solver.TipiAnalisi, atteso As Double)
        Using mdi As New MdiForm1, f As New Form_AnalisiConFalda
            Modello(mdi)
            vincoliIdraulici.AddRange({New VincoloIdraulico(0, VincoloIdraulico.Tipologie.Fisso, 2, 0, 0), New VincoloIdraulico(2, VincoloIdraulico.Tipologie.Fisso, 1, 0, 0)})
            falda.AddRange({New NodoFalda(0, 1.5, 0, 0), New NodoFalda(2, 1, 0, 0)})
            Membro(f, radio).Checked = True
            Membro(f, "RB_SoloFalda").Checked = True
            Dim r = Calcola(f, "Calcola")
            Assert.Equal(tipo, r.TipoAnalisi)
            ' The middle base node: head halfway between the fixed heads 2 and 1 / pressure under 1.25 m of water.
            Assert.Equal(atteso, CDbl(If(tipo = Solver.TipiAnalisi.SteadyStateAnalisys_4, r.Frm_Displacements_VSFlexGrid2, r.Frm_GroundWaterTable_VSFlexGrid2)(3, 1)), 6)
        End Using
    End Sub

    <Fact>
    Public Sub AnalisiModale()
        Using mdi As New MdiForm1, f As New Form_AnalisiModale
            Modello(mdi)
            Membro(f, "TB_NumeroFormeModali").Text = "3"
            Membro(f, "RB_TensionePiana").Checked = True
            Dim r = Calcola(f)
            Assert.Equal(Solver.TipiAnalisi.ModalAnalysis, r.TipoAnalisi)
            Assert.Equal(3S, r.NMODES)
            Assert.True(CDbl(r.Frm_ModalShapes_VSFlexGrid1(r.NrNoduri + 3, 2)) > 0) ' omega squared of mode 1
            Assert.Equal(1S, r.Stare)
            Assert.True(Avanzamento(f) > 0)
        End Using
    End Sub

    ''' <summary>
    ''' A record file as RexelManager reads it (64 header lines, the count at line 29, the unit at line 33, one value a
    ''' line in cm/s² after them), alone and inside a .zip, handed to the accelerogram window as its file dialog and drop
    ''' area hand them: the reading window fills its grid, Anteprima and Ok; the trial keeps only the first record.
    ''' </summary>
    <Fact>
    Public Sub LetturaAccelerogrammi()
        Dim itr = Path.Combine(Path.GetTempPath(), "registrazione.itr"), zip = Path.ChangeExtension(itr, ".zip")
        File.WriteAllLines(itr, Enumerable.Range(1, 64).Select(Function(i) If(i = 29, "numero punti: 6", If(i = 33, "molt-pisecondi", "-"))).Concat({"0", "50", "100", "-80", "30", "0"}))
        File.Delete(zip)
        Using z = ZipFile.Open(zip, ZipArchiveMode.Create) : z.CreateEntryFromFile(itr, "interna.itr") : End Using
        Using mdi As New MdiForm1
            Chiama(mdi, "NuovoProgetto", True, False)
            Using f As New Form_Accelerogrammi(Module_Dati.accelerogrammi)
                Dim area As DropArea = Membro(f, "DropArea1")
                area.File.AddRange({itr, zip})
                ConDialoghi(Sub() Chiama(f, "DropArea1_FileListUpdated", area, EventArgs.Empty),
                            Function(d)
                                If Not TypeOf d Is Form_LetturaAccelerogrammi Then Return False
                                If Membro(d, "fg_input").Cols.Count = 3 Then Clic(d, "B_Genera") : Clic(d, "B_Ok")
                                Return True
                            End Function)
                Dim lista As ListBox = Membro(f, "DraggableListBox1")
                Assert.Equal({"registrazione", "interna"}, lista.Items.Cast(Of String))
                ' Dragging swaps the records, whose names carry a path or an extension, and back.
                For Each ordine In {({"interna", "registrazione"}), ({"registrazione", "interna"})}
                    lista.Items.Clear() : lista.Items.AddRange(ordine) : lista.SelectedIndex = 0
                    Chiama(f, "ListBox1_Dragged", lista, EventArgs.Empty)
                    Assert.Equal(ordine, CType(Membro(f, "accelerogrammi"), List(Of Accelerogramma)).Select(Function(a) Path.GetFileNameWithoutExtension(a.Nome)))
                Next
                ConDialoghi(Sub() Clic(f, "B_Ok"))
            End Using
        End Using
        Assert.Single(messaggi)
        Assert.Equal(itr, Module_Dati.accelerogrammi.Single.Nome)
        Assert.Equal(0.01F, Module_Dati.accelerogrammi(0).Passo)
        Assert.Equal({0, 0.5F, 1, -0.8F, 0.3F, 0}, Module_Dati.accelerogrammi(0).GroundAcceleration)
        ' The preview of the paste window with nothing pasted shows no record.
        Using d As New Form_LetturaAccelerogrammi
            Clic(d, "B_Genera")
            Assert.Equal({2, 1}, {Membro(d, "fg_output").Rows.Count, Membro(d, "fg_output").Cols.Count})
        End Using
        ' A step finer than the samples' spacing, as typed in the reading window, still reaches the last sample.
        Assert.Equal(1.0F, New Accelerogramma("passo", {0, 0.02F, 0.04F}, {0, 0, 1}, 0.01F).GroundAcceleration.Last)
    End Sub

    ''' <summary>
    ''' The RSL2D set-up and analysis as the program chains them: the automatic design wizard on a 20 x 10 region (the four
    ''' corners picked on its drawing, left-top first, then triangulation, boundary conditions, a monitored node on the top,
    ''' a record in memory), then the site response window, whose pre-checks find the acceleration moved out of the
    ''' seismic stage, correct it, and let the run go with the window's analysis type (equivalent linear, whose first
    ''' natural frequency is taken with the supports held).
    ''' </summary>
    <Fact>
    Public Sub ProgettoAutomaticoERispostaSismica()
        Using mdi As New MdiForm1
            Chiama(mdi, "NuovoProgetto", True, False)
            mesh = New MeshClass(New List(Of PointF) From {New PointF(0, 0), New PointF(20, 0), New PointF(20, 10), New PointF(0, 10)},
                                 New List(Of Regione) From {New Regione({0, 1, 2, 3}, 0, False)}, 0, 0, 0.5, 40, Nothing)
            fasi.Add(New Fase({StatoRegione.Attiva}))
            Module_Dati.accelerogrammi.Add(New Accelerogramma("sisma", Enumerable.Range(0, 200).Select(Function(i) CSng(Math.Sin(i / 5))).ToArray, 0.01))
            Dim lascia = Function(d As Form) TypeOf d Is Form_Loading
            Using f As New Form_ProgettoAutomatico(mdi)
                Dim h = f.Handle
                Chiama(f, "ProgettoAutomatico_Load", f, EventArgs.Empty)
                Dim punta = Sub(tela As Control, evento As String, x As Single, y As Single)
                                Dim d = CType(tela, Object).ActiveDocument, s = d.xPixToPt(1) - d.xPixToPt(0)
                                Chiama(f, evento, tela, New MouseEventArgs(MouseButtons.Left, 1, CInt((x - d.xPixToPt(0)) / s), CInt((d.yPixToPt(0) - y) / s), 0))
                            End Sub
                For Each p In {New PointF(0, 10), New PointF(0, 0), New PointF(20, 0), New PointF(20, 10)}
                    punta(Membro(f, "Canvas1"), "Canvas1_MouseDown", p.X, p.Y)
                Next
                ConDialoghi(Sub()
                                For i = 1 To 3 : Clic(f, "B_Avanti") : Next
                                Dim cima = nodi.FindIndex(Function(n) n.Y = 10 AndAlso n.X > 5 AndAlso n.X < 15)
                                punta(Membro(f, "Canvas2"), "Canvas2_MouseDown", nodi(cima).X, nodi(cima).Y)
                                For i = 1 To 3 : Clic(f, "B_Avanti") : Next
                            End Sub, lascia)
                Assert.Equal(DialogResult.OK, f.DialogResult)
            End Using
            Assert.Equal(2, fasi.Count)
            Assert.Single(nodiMonitorizzati)
            Assert.All(accelerazioniAssegnate, Sub(a) Assert.Equal(0F, nodi(a.NodeId).Y))
            Assert.Equal(20, accelerazioniAssegnate.Sum(Function(a) a.TributaryLength), 3) ' the base's length, shared by its nodes
            Assert.All(contorniSmorzanti, Sub(c) Assert.True(c.TributaryLength > 0))
            accelerazioniAssegnate(0).FaseInizio = 0

            Dim controlli As New List(Of String)
            Using f As New Form_AnalisiRispostaSismica
                Dim r = Calcola(f, "B_Calcola_Click", Function(d)
                                                          If Not TypeOf d Is Form_ControlliAnalisiRSL Then Return lascia(d)
                                                          controlli.Add(Membro(d, "L_Risolvibili").Text & Membro(d, "L_NonRisolvibili").Text)
                                                          Clic(d, "B_CorreggiErrori")
                                                          controlli.Add(Membro(d, "L_Risolvibili").Text & Membro(d, "L_NonRisolvibili").Text)
                                                          Clic(d, "B_Ok")
                                                          Return True
                                                      End Function)
                Assert.Equal({"10", "00"}, controlli)
                Assert.Equal(1, accelerazioniAssegnate(0).FaseInizio)
                Assert.Equal(Solver.TipiAnalisi.SeismicAnalysis_VariableDamping, r.TipoAnalisi)
                Assert.Equal(1S, r.Number_OF_EARTHQUAKES)
                Assert.NotNull(r.frm_TimeHistoryNodes_Grids_ind0)
                Assert.True(Avanzamento(f) > 0)
                ' The first natural frequency, taken with the supports held (without them it comes out 0).
                Assert.True(CDbl(CStr(Membro(Membro(f, "PB_ProModalAnalysis2"), "CustomText")).Split(" "c).Last) > 0)
            End Using
            ' The report's settings name the window's analysis type, the equivalent non-linear one.
            Dim relazione = Path.Combine(Path.GetTempPath(), "relazione_sismica.docx")
            Dim disegno As Form = Membro(mdi, "Form_Disegno")
            disegno.Show()
            Call New ReportXMLGenerator(relazione, New Form_ReportSetting.RobaStampabile With {.ImpostazioniAnalisi = True}).GeneraRelazione(Threading.CancellationToken.None)
            disegno.Close()
            Using doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Open(relazione, False)
                Assert.Contains("Analisi modificata non lineare punto per punto", doc.MainDocumentPart.Document.Body.InnerText)
            End Using
        End Using
    End Sub

    ''' <summary>Calcola pressed again while the worker runs stops it: one notice, no error message, no results.</summary>
    <Fact>
    Public Sub InterruzioneCalcolo()
        Using mdi As New MdiForm1, f As New Form_AnalisiLineare, t As New Timer With {.Interval = 20}
            Modello(mdi, 60, 60)
            AddHandler t.Tick, Sub()
                                   If Membro(f, "threadCalcolo")?.IsAlive Then t.Stop() : Clic(f, "B_Calcola")
                               End Sub
            t.Start()
            Dim h = f.Handle
            ConDialoghi(Sub() Clic(f, "B_Calcola"))
            Assert.False(Membro(f, "threadCalcolo").IsAlive)
        End Using
        Assert.Single(messaggi)
        Assert.Null(risultati)
    End Sub
End Class
