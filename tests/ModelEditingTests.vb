Imports System.Windows.Forms
Imports C1.Win.FlexGrid
Imports DalroDex
Imports Tipologie = DalroDex.Form_SceltaSelezione.Tipologie

''' <summary>
''' Model editing on the drawing tab as the program does it: ribbon commands through MdiForm1.RibbonExecute, the tools
''' driven by mouse and key events raised on the tab's canvas, every dialog filled and confirmed with its own OK button
''' (PerformClick) by a timer while it is modal. The meshed model is a 4 x 2 block of unit cells (two triangles each) in
''' two regions (x &lt; 2 and x &gt; 2), one stage, as the mesher leaves it. Message boxes are closed and counted.
''' </summary>
<Collection("UI")>
Public Class ModelEditingTests
    Private ReadOnly messaggi As New List(Of String)
    Private ReadOnly passi As New Queue(Of Action(Of Form))
    Private mdi As MdiForm1, disegno As Form_Disegno

    Private Shared Function Ctl(f As Control, nome As String) As Object
        Return f.Controls.Find(nome, True)(0)
    End Function

    ''' <summary>A ribbon command (a Module_Tag constant); each dialog it opens takes the next step, message boxes are closed.</summary>
    Private Sub Comando(tag As String, ParamArray dialoghi As Action(Of Form)())
        Dim valore = GetType(MdiForm1).Assembly.GetType("DalroDex.Module_Tag").GetField(tag, Tutti).GetValue(Nothing)
        ConDialoghi(Sub() Chiama(mdi, "RibbonExecute", New Button With {.Tag = valore}, EventArgs.Empty), dialoghi)
    End Sub

    Private Sub ConDialoghi(lavoro As Action, dialoghi As Action(Of Form)())
        Array.ForEach(dialoghi, AddressOf passi.Enqueue)
        Dim visti As New HashSet(Of Form)
        Using TimerDialoghi(Sub(f)
                                If Not f.Visible OrElse Not visti.Add(f) Then Return
                                ' Run from the message loop, not in the tick: a dialog opened by a step is served by the same timer.
                                If f.GetType.DeclaringType Is GetType(MessageBox) Then
                                    messaggi.Add(f.Text) : f.Close()
                                Else
                                    Dim passo = passi.Dequeue()
                                    f.BeginInvoke(Sub() passo(f))
                                End If
                            End Sub)
            lavoro()
        End Using
        Assert.Empty(passi)
    End Sub

    Private Shared Sub Ok(f As Form)
        CType(If(f.AcceptButton, Ctl(f, "B_Ok")), IButtonControl).PerformClick()
    End Sub

    ''' <summary>Pixel of a drawing point on the tab's canvas.</summary>
    Private Function Pixel(x As Double, y As Double) As Point
        With disegno.GetCanvas.ActiveDocument
            Return New Point(CInt((x - .xPixToPt(0)) / (.xPixToPt(1) - .xPixToPt(0))), CInt((y - .yPixToPt(0)) / (.yPixToPt(1) - .yPixToPt(0))))
        End With
    End Function

    ''' <summary>Clicks at drawing points (x0, y0, x1, y1, ...), then a right click when concludi; dialogs take the steps.</summary>
    Private Sub Clic(concludi As Boolean, punti As Double(), ParamArray dialoghi As Action(Of Form)())
        Dim c = disegno.GetCanvas
        ConDialoghi(Sub()
                        For k = 0 To punti.Length + If(concludi, 1, -1) Step 2
                            Dim p = If(k < punti.Length, Pixel(punti(k), punti(k + 1)), Point.Empty)
                            Dim b = If(k < punti.Length, MouseButtons.Left, MouseButtons.Right)
                            Chiama(c, "OnMouseDown", New MouseEventArgs(b, 1, p.X, p.Y, 0))
                            Chiama(c, "OnMouseUp", New MouseEventArgs(b, 1, p.X, p.Y, 0))
                        Next
                    End Sub, dialoghi)
    End Sub

    Private Function Disegnati(Of T)() As Integer
        Return disegno.GetCanvas.ActiveDocument.GetObjectList.OfType(Of T).Count
    End Function

    ''' <summary>The main window (not shown: its Load would start the demo countdown), its ribbon wired as Load wires it.</summary>
    Private Function Modello() As MdiForm1
        mdi = New MdiForm1
        disegno = Membro(mdi, "Form_Disegno")
        Dim ribbon = GetType(MdiForm1).Assembly.GetType("DalroDex.Module_Ribbon")
        ribbon.GetMethod("AddRibbonHandler").Invoke(Nothing, {Membro(mdi, "C1Ribbon1"), [Delegate].CreateDelegate(GetType(EventHandler), mdi, "RibbonExecute")})
        Chiama(mdi, "CreateShortcuts")
        Chiama(mdi, "NuovoProgetto", True, False)
        For j = 0 To 2
            For i = 0 To 4
                nodi.Add(New PointF(i, j))
            Next
        Next
        For j = 0 To 1
            For i = 0 To 3
                Dim n = j * 5 + i
                elementiPiani.AddRange({New ElementoPiano(n, n + 1, n + 6, i \ 2, i \ 2), New ElementoPiano(n, n + 6, n + 5, i \ 2, i \ 2)})
            Next
        Next
        mesh = New MeshClass(nodi.ToList, New List(Of Regione) From {New Regione({0, 2, 12, 10}, 0, False), New Regione({2, 4, 14, 12}, 1, False)}, 0, 0, 0.5, 16, Nothing)
        LSB = 14
        fasi.Add(New Fase({StatoRegione.Attiva, StatoRegione.Attiva}))
        carichiGravitazionali.Add({True, True})
        stagedAnalysis.Add(True)
        Chiama(mdi, "CaricaFasiNellaRibbon")
        mdi.FaseCorrente = 0
        disegno.Redraw(True)
        Return mdi
    End Function

    <Fact>
    Public Sub MaterialiDatiGeneraliEFasi()
        Using Modello()
        Dim curva = gestoreCurveDecadimento.Curve.Last.Name
        Comando("TAG_ArchivioMateriali", Sub(f)
                                             Ctl(f, "B_Aggiungi").PerformClick()
                                             Ctl(f, "fgMateriali").Select(3, 1)
                                             Ctl(f, "B_Curva").PerformClick()
                                             Ctl(f, "TabControl1").SelectedIndex = 1
                                             Ctl(f, "B_Aggiungi").PerformClick()
                                             Ok(f)
                                         End Sub, Sub(f)
                                                      Ctl(f, "ComboBox1").SelectedIndex = gestoreCurveDecadimento.Curve.Count - 1
                                                      Ok(f)
                                                  End Sub)
        Assert.Equal({3, 3}, {materiali.Count, materialiBeam.Count})
        Assert.Equal(curva, materiali(2).DynamicProperties)

        Comando("TAG_DatiGenerali", Sub(f)
                                        f.Controls(0).Controls(1).Text = "Ing. Bianchi"
                                        Ok(f)
                                    End Sub)
        Assert.Equal("Ing. Bianchi", datiGenerali.Progettista)

        ' A second stage in which region 2 is not there: its four elements are no longer drawn there.
        Comando("TAG_FasiDiCostruzione", Sub(f)
                                             Ctl(f, "B_Add").PerformClick()
                                             Ctl(f, "ListBox1").SelectedIndex = 1
                                             Dim fg As C1FlexGrid = Ctl(f, "fg")
                                             fg(3, 1) = StatoRegione.Inattiva
                                             Chiama(f, "fg_AfterEdit", fg, New RowColEventArgs(3, 1))
                                             Ok(f)
                                         End Sub)
        Assert.Equal({StatoRegione.Attiva, StatoRegione.Inattiva}, fasi(1).StatiRegioni)
        Assert.Equal(2, carichiGravitazionali.Count)
        Dim tutti = Disegnati(Of Geostru.xDirectCad.GeoStruCad.Objects.GCadPoligon)()
        Membro(mdi, "RCB_Fase").SelectedIndex = 2
        Assert.Equal(1, mdi.FaseCorrente)
        Assert.Equal(tutti - 8, Disegnati(Of Geostru.xDirectCad.GeoStruCad.Objects.GCadPoligon)())
        Chiama(disegno.GetCanvas, "OnKeyDown", New KeyEventArgs(Keys.PageUp))
        Assert.Equal(0, mdi.FaseCorrente)
        Assert.Equal(tutti, Disegnati(Of Geostru.xDirectCad.GeoStruCad.Objects.GCadPoligon)())
        End Using
    End Sub

    <Fact>
    Public Sub VincoliCarichiNodiMonitorizzatiSuNodiSelezionati()
        Using Modello()
        ' Nodes of the base by rectangle; the first OK with both directions free is refused.
        Comando("TAG_SelezionaGruppoNodi")
        Clic(False, {-0.2, -0.2, 4.2, 0.2})
        Assert.Equal({0, 1, 2, 3, 4}, disegno.selezioneGenerica(Tipologie.Nodi))
        Comando("TAG_AggiungiVincoli", Sub(f)
                                           Ctl(f, "Check_DirezioneX").Checked = False
                                           Ctl(f, "Check_DirezioneY").Checked = False
                                           Ok(f)
                                           Ctl(f, "Check_DirezioneY").Checked = True
                                           Ok(f)
                                       End Sub)
        Assert.Single(messaggi)
        Assert.Equal({0, 1, 2, 3, 4}, nodiFissi.Select(Function(n) n.NodeId))
        Assert.True(nodiFissi.All(Function(n) n.direzioneY))
        Assert.Empty(disegno.selezioneGenerica(Tipologie.Nodi))

        ' A top corner by a single click: a nodal load, then the same node monitored.
        Comando("TAG_SelezionaNodoSingolo")
        Clic(False, {4, 2})
        Comando("TAG_AggiungiCarichiNodali", Sub(f)
                                                 Ctl(f, "TB_Distr2").Text = "-100"
                                                 Ok(f)
                                             End Sub)
        Assert.Equal(14, carichiNodali.Single.NodeId)
        Assert.Equal(-100.0F, carichiNodali.Single.Y)
        Comando("TAG_SelezionaNodoSingolo")
        Clic(False, {4, 2})
        Comando("TAG_AggiungiNodimonitorizzati")
        Assert.Equal({14}, nodiMonitorizzati)
        Assert.Single(messaggi)
        End Using
    End Sub

    ''' <summary>Imposed accelerations and damping boundaries on the base nodes, the left one deleted: the rest share the base.</summary>
    <Fact>
    Public Sub EliminazioneAccelerazioniEContorniSmorzanti()
        Using Modello()
        accelerazioniAssegnate.AddRange(Enumerable.Range(0, 5).Select(Function(i) New AccelerazioneAssegnata(i, AccelerazioneAssegnata.TipiAccelerazione.Load, AccelerazioneAssegnata.TipiAccelerazione.Free, 0, 0)))
        contorniSmorzanti.AddRange(Enumerable.Range(0, 5).Select(Function(i) New ContornoSmorzante(i, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.Normali.Verticale, 0, 0)))
        For Each radio In {"Radio_AccelAssegnate", "Radio_ContorniSmorzanti"}
            Comando("TAG_SelezionaPolilinea", Sub(f)
                                                  Ctl(f, radio).Checked = True
                                                  Ok(f)
                                              End Sub)
            Clic(True, {-0.5, -0.5, 0.5, -0.5, 0.5, 0.5, -0.5, 0.5})
            Comando("TAG_EliminaSelezione")
        Next
        Assert.Equal({3.0F, 3.0F}, {accelerazioniAssegnate.Sum(Function(a) a.TributaryLength), contorniSmorzanti.Sum(Function(c) c.TributaryLength)})
        End Using
    End Sub

    <Fact>
    Public Sub StrumentiSulDisegno()
        Using Modello()
        Dim conferma As Action(Of Form) = AddressOf Ok
        Comando("TAG_AggiungiCarichiDistribuiti")
        Clic(False, {0, 2, 4, 2}, Sub(f)
                                      Ctl(f, "TB_Distr1").Text = "-10"
                                      Ctl(f, "TB_Distr2").Text = "-30"
                                      Ok(f)
                                  End Sub)
        Assert.Equal(4, carichiDistribuiti.Count)
        Dim q = carichiDistribuiti.Single(Function(c) nodi(c.NodeA).X + nodi(c.NodeB).X = 3)
        Assert.Equal(-35.0, q.qA + q.qB, 3)
        ' The drawing options confirmed unchanged keep the arrows' factor of the distributed loads.
        Dim fattore = opzioniDisegno.FattoreCarichiDistribuiti
        Comando("TAG_OpzioniDisegno", conferma)
        Assert.Equal(fattore, opzioniDisegno.FattoreCarichiDistribuiti)

        Comando("TAG_AggiungiFalda")
        Clic(True, {0, 1.5, 2.5, 1.3, 4, 1.2}, conferma)
        Assert.Equal(3, falda.Count)

        Comando("TAG_AggiungiElementiLineari")
        Clic(True, {0, 0, 4, 0}, conferma)
        Assert.Equal({0, 1, 2, 3}, elementiLineari.Select(Function(e) e.IdNodeA))

        Comando("TAG_AggiungiChiodi")
        Clic(True, {0.5, 0.4, 2.5, 0.6}, conferma)
        Assert.InRange(chiodi.Single.PointB.X, 2.45F, 2.55F)
        Assert.Equal({0, 2}, {chiodi.Single.IDElementA \ 2, chiodi.Single.IDElementB \ 2})

        Comando("TAG_AggiungiGeosintetici")
        Clic(True, {0, 1, 4, 1}, conferma)
        Assert.Equal({5, 6, 7, 8}, geosintetici.Select(Function(g) g.IdNodeA))
        Assert.Empty(messaggi)
        End Using
    End Sub

    <Fact>
    Public Sub SelezionePerPoligonoEEliminazione()
        Using Modello()
        nodiFissi.AddRange(Enumerable.Range(0, 5).Select(Function(i) New NodoFisso(i, True, True, 0, 0)))
        carichiNodali.Add(New CaricoNodale(12, 0, -10, 0, 0))
        ' Fixed nodes inside a polygon around the left half of the base.
        Comando("TAG_SelezionaPolilinea", Sub(f)
                                              Ctl(f, "Radio_NodiFissi").Checked = True
                                              Ok(f)
                                          End Sub)
        Clic(True, {-0.5, -0.5, 1.5, -0.5, 1.5, 0.5, -0.5, 0.5})
        Assert.Equal({0, 1}, disegno.selezioneGenerica(Tipologie.NodiFissi))
        ' With a node also selected nothing is deleted and a message says so.
        Comando("TAG_SelezionaNodoSingolo")
        Clic(False, {4, 2})
        Comando("TAG_EliminaSelezione")
        Assert.Single(messaggi)
        Assert.Equal(5, nodiFissi.Count)
        Clic(False, {4, 2})
        Comando("TAG_EliminaSelezione")
        Assert.Equal({2, 3, 4}, nodiFissi.Select(Function(n) n.NodeId))
        Assert.Single(carichiNodali)
        End Using
    End Sub

    <Fact>
    Public Sub TabelleDatiECarichiGravitazionali()
        Using Modello()
        falda.Add(New NodoFalda(0, 1.5, 0, 0))
        Comando("TAG_CarichiGravitazionali", Sub(f)
                                                 Chiama(Ctl(f, "fg"), "ToggleCheck", 2, 1)
                                                 Ok(f)
                                             End Sub)
        Assert.Equal({True, False}, carichiGravitazionali(0))
        Comando("TAG_Dati", Sub(f)
                                Dim albero As TreeView = Ctl(f, "TreeView1"), fg As C1FlexGrid = Ctl(f, "fg")
                                albero.SelectedNode = albero.Nodes.Cast(Of TreeNode).First(Function(n) n.Tag = Form_Dati.Views.Falda)
                                fg(1, 2) = "1.8"
                                Chiama(f, "fg_AfterEdit", fg, New RowColEventArgs(1, 2))
                                Ok(f)
                            End Sub)
        Assert.Equal(1.8F, falda.Single.Y)
        End Using
    End Sub
End Class
