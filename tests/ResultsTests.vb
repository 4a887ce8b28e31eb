Imports System.Windows.Forms
Imports System.Windows.Forms.DataVisualization.Charting
Imports DalroDex

''' <summary>
''' The results views on results computed by the program's own path (Module_Calcolo.CreaSolver, Calcola, GeneraRisultati,
''' RisultatiEstesi) from a small model in Module_Dati, on a main window that is made but not shown. Windows are made on the
''' test's thread and given a handle; dialogs the jobs open are closed by a timer and counted.
''' </summary>
<Collection("UI")>
Public Class ResultsTests
    Private dialoghi As New List(Of String)

    ''' <summary>Runs a job while every modal window it opens is closed (dialog result OK) and counted.</summary>
    Private Sub ConDialoghi(lavoro As Action)
        Using TimerDialoghi(Sub(f)
                                dialoghi.Add(f.GetType.Name) : f.DialogResult = DialogResult.OK : f.Close()
                            End Sub)
            lavoro()
        End Using
    End Sub

    ''' <summary>A 2 x 4 m block of 2 x 4 cells (two triangles each), base fixed, sides on rollers, a load on the top: linear analysis.</summary>
    Private Shared Sub AnalisiLineare(mdi As MdiForm1)
        Modello(mdi, 2, 4)
        Analizza(0)
    End Sub

    ''' <summary>
    ''' A soil column 1 m wide and 10 m high (5 cells), vertical motion held, the base moved by a 3 Hz record by the added-mass
    ''' method, base and top monitored: seismic response analysis with the window's defaults (equivalent linear).
    ''' </summary>
    Private Shared Sub AnalisiSismica(mdi As MdiForm1)
        Chiama(mdi, "NuovoProgetto", True, False)
        Const ny = 5
        materiali(0) = New Materiale("Terreno", Color.Peru, 208000, 0.3, 1, 20, 0.5, 0.2, 0.2, 80000, 80000, 5, 200, 374, gestoreCurveDecadimento.Curve(0).Name, 0, 0, 30, 0, Materiale.CriteriDiRottura.Elastic, 0, 0)
        For j = 0 To ny
            For i = 0 To 1
                nodi.Add(New PointF(i, 2 * j))
                nodiFissi.Add(New NodoFisso(nodi.Count - 1, False, True, 0, 0))
            Next
        Next
        For j = 0 To ny - 1
            Dim n = 2 * j
            elementiPiani.AddRange({New ElementoPiano(n, n + 1, n + 3, 0, 0), New ElementoPiano(n, n + 3, n + 2, 0, 0)})
        Next
        mesh = New MeshClass(nodi.ToList, New List(Of Regione) From {New Regione({0, 1, nodi.Count - 1, nodi.Count - 2}, 0, False)}, 0, 0, 0.5, 2 * ny, Nothing)
        LSB = 12
        fasi.Add(New Fase({StatoRegione.Attiva}))
        stagedAnalysis.Add(True)
        carichiGravitazionali.Add(New Boolean() {True})
        accelerogrammi.Add(New Accelerogramma("3 Hz", Enumerable.Range(0, 200).Select(Function(k) CSng(0.2 * Math.Sin(6 * Math.PI * k * 0.01))).ToArray, 0.01))
        For i = 0 To 1
            accelerazioniAssegnate.Add(New AccelerazioneAssegnata(i, AccelerazioneAssegnata.TipiAccelerazione.Load, AccelerazioneAssegnata.TipiAccelerazione.Free, 0, 0) With {.TributaryLength = 0.5})
        Next
        nodiMonitorizzati.AddRange({0, nodi.Count - 1})
        Analizza(3)
    End Sub

    ''' <summary>The results tab as RB_PlotRisultati opens it, with the leaf of the given plot type selected.</summary>
    Private Shared Function ApriPlot(mdi As MdiForm1, tipo As DisegnoRisultati.EPLOTRESULT_TYPE) As Form_Risultati
        Chiama(mdi, "RibbonExecute", Membro(mdi, "RB_PlotRisultati"), EventArgs.Empty)
        Dim f = Application.OpenForms.OfType(Of Form_Risultati).Single
        Dim albero As TreeView = Membro(f, "TreeView1")
        Dim h = albero.Handle
        albero.SelectedNode = albero.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).First(Function(n) CInt(n.Tag) = tipo)
        Return f
    End Function

    ''' <summary>The bounds of the colour scale the plot drew.</summary>
    Private Shared Function Scala(f As Form_Risultati) As Double()
        Dim disegno = Membro(f, "GeneratoreDisegno")
        Assert.NotNull(CType(Membro(f, "PictureBox_Legenda"), PictureBox).Image)
        Return {Membro(disegno, "Zmin"), Membro(disegno, "Zmax")}
    End Function

    ''' <summary>
    ''' Vertical displacements: the legend spans the nodes' values of the table; then the contextual ribbon (drawing options,
    ''' internal forces).
    ''' </summary>
    <Fact>
    Public Sub PlotRisultati()
        Using mdi As New MdiForm1
            AnalisiLineare(mdi)
            Dim r = risultati.RisultatiCore
            Using f = ApriPlot(mdi, DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPy)
                Dim uy = Enumerable.Range(2, r.NrNoduri).Select(Function(i) r.Frm_Displacements_VSFlexGrid1(i, 2)).ToList
                Assert.True(uy.Min < 0)
                Assert.Equal({uy.Min, uy.Max}, Scala(f))
                ' The first band takes the low colour of the drawing options.
                Dim giu = opzioniDisegno.PlotResult_ColoreDOWN
                Assert.Equal({CShort(giu.R), CShort(giu.G), CShort(giu.B)}, {DisegnoRisultati.RColor(1), DisegnoRisultati.GColor(1), DisegnoRisultati.BColor(1)})
                Dim canvas As Geostru.xDirectCad.Canvas = Membro(f, "Canvas1")
                ConDialoghi(Sub()
                                Chiama(f, "RibbonExecute", Membro(mdi, "RB_OpzioniDisegno_plotrisultati"), EventArgs.Empty)
                                Chiama(f, "Canvas1_KeyDown", canvas, New KeyEventArgs(Keys.F3))
                            End Sub)
                Assert.Contains("Form_OpzioniDisegnoPlot", dialoghi)
                Assert.True(canvas.ActiveDocument.GetObjectList().Count > 0)
            End Using
        End Using
    End Sub

    ''' <summary>A nail set in stage 2 of two is drawn over the results of stage 2, not of stage 1.</summary>
    <Fact>
    Public Sub ChiodoPerFase()
        Using mdi As New MdiForm1
            Modello(mdi, 2, 4)
            fasi.Add(New Fase({StatoRegione.Attiva})) : stagedAnalysis.Add(True) : carichiGravitazionali.Add(New Boolean() {True})
            chiodi.Add(New Chiodo(12, New PointF(0.75, 3.5), 0, New PointF(0.75, 0.5), 0, Chiodo.Modelli.FullyBounded, Comportamenti.Lineare, 1))
            Analizza(1)
            Using f = ApriPlot(mdi, DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPy)
                Dim canvas As Geostru.xDirectCad.Canvas = Membro(f, "Canvas1")
                Dim disegnato = Function(fase As Integer)
                                    f.SetFase(fase) : Chiama(f, "Redraw", False)
                                    Return canvas.ActiveDocument.GetObjectList().OfType(Of Geostru.xDirectCad.GeoStruCad.Objects.GCadLine).Any(Function(l) l.X1 = 0.75 AndAlso l.Y1 = 3.5)
                                End Function
                Assert.Equal({False, True}, {disegnato(0), disegnato(1)})
            End Using
        End Using
    End Sub

    ''' <summary>The results tab closed by its X leaves the drawing tab alone (the one tab the analyses want), and opens again.</summary>
    <Fact>
    Public Sub ChiudiRisultati()
        Using mdi As New MdiForm1, t = TimerDialoghi(Sub(f) f.Close())
            Avvia(mdi)
            AnalisiLineare(mdi)
            Dim schede As TabControl = Membro(mdi, "ClosableTabControl1")
            ApriPlot(mdi, DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPy)
            Dim x As Rectangle = Chiama(schede, "ItemToCloseBounds", schede.GetTabRect(1))
            Chiama(schede, "Me_MouseDown", schede, New MouseEventArgs(MouseButtons.Left, 1, x.X + 2, x.Y + 2, 0))
            Assert.Equal(1, schede.TabCount)
            Using f = ApriPlot(mdi, DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPy)
                Assert.Same(f, schede.SelectedTab.Controls(0))
            End Using
            mdi.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The displacement table of the numeric results against the solver's table (cm), strains as shown, and the tree without
    ''' the empty nonlinear report.
    ''' </summary>
    <Fact>
    Public Sub RisultatiNumerici()
        Using mdi As New MdiForm1
            AnalisiLineare(mdi)
            Dim r = risultati.RisultatiCore
            Using f As New Form_RisultatiNumerici(r, Nothing)
                Dim h = CType(Membro(f, "TreeView1"), TreeView).Handle
                Dim g = Chiama(f, "GetTabella", Form_RisultatiNumerici.Views.SpostamentiElementiPiani)
                Dim ultimo = r.NrNoduri + 1
                Assert.Equal(r.Frm_Displacements_VSFlexGrid1(ultimo, 2), CDbl(g(g.Rows.Count - 1, 2)), 6)
                ' Strains of order 1E-3 are shown as values, not as 0.00.
                g = Chiama(f, "GetTabella", Form_RisultatiNumerici.Views.DeformazioneAiPuntiDiGauss)
                Assert.InRange(CDbl(g.GetDataDisplay(2, 2)) / CDbl(r.Frm_Strains_VSFlexGrid1(2, 2)), 0.99, 1.01)
                ' The nonlinear report of a linear run holds only empty cells: no leaf.
                Dim viste = CType(Membro(f, "TreeView1"), TreeView).Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode)).Select(Function(n) CType(n.Tag, Form_RisultatiNumerici.Views))
                Assert.DoesNotContain(Form_RisultatiNumerici.Views.RelazioneAnalisiNonLineare, viste)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Seismic response: the horizontal displacement plot spans the nodes' values of the table; the spectrum at the top
    ''' node starts (T = 0) at the node's peak acceleration and can be kept as a snapshot; the animation has a frame a step.
    ''' </summary>
    <Fact>
    Public Sub RispostaSismica()
        SoftwareMode = SoftwareModes.RSL2D
        Try
            Using mdi As New MdiForm1
                AnalisiSismica(mdi)
                Dim r = risultati.RisultatiCore
                Using f = ApriPlot(mdi, DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPX)
                    Dim ux = Enumerable.Range(2, r.NrNoduri).Select(Function(i) r.Frm_Displacements_VSFlexGrid1(i, 1)).ToList
                    Assert.True(ux.Min < 0)
                    Assert.Equal({ux.Min, ux.Max}, Scala(f))
                End Using
                Dim storia = r.frm_TimeHistoryNodes_Grids_ind0(0)
                Dim picco = Enumerable.Range(0, (storia.GetLength(1) - 1) \ 6).Max(Function(k) Math.Abs(storia(4, 6 * k + 5)))
                Using s As New Form_SpettriRSL(2, True, False)
                    Dim sa = CType(Membro(s, "ChartAccelerazione"), Chart).Series.Cast(Of Series).First(Function(x) x.Name = "Calcolato").Points
                    Assert.Equal(picco / 981, sa(0).YValues(0), 6)
                    Assert.True(sa.Max(Function(p) p.YValues(0)) > sa(0).YValues(0))
                    Chiama(s, "SalvaSnapshot", "top")
                End Using
                Assert.Equal("top", risultati.snapshotsSpettriRSL.Single.Nome)
                Using a As New Form_Animazione(mdi)
                    ConDialoghi(Sub() Chiama(a, "Button1_Click", Nothing, EventArgs.Empty))
                    Dim fotogrammi As List(Of Bitmap) = Membro(a, "images")
                    Assert.Equal((storia.GetLength(1) - 1) \ 6 - 1, fotogrammi.Count)
                    Assert.NotEqual(Color.White.ToArgb, fotogrammi(0).GetPixel(300, 200).ToArgb)
                End Using
            End Using
        Finally
            SoftwareMode = SoftwareModes.DALRODEX
        End Try
    End Sub
End Class
