' Turns the drawn geometry into a triangulated model and keeps the per-phase data in step with the
' number of phases. GenerazioneMesh builds a new MeshClass from its dialog and then calls
' Triangola. Triangola, TrasformaElementiOrdineSuperiore and InfittimentoMesh all run their
' computation on a worker thread behind a modal Form_Loading, then rethrow any captured exception
' on the UI thread for one shared error dialog. OperazioniPostTriangolazione loads the solver's
' nodes and elements into the shared lists and seeds a first phase, gravity flags and staged
' flags. CorrezioneDatiDopoModificaFasi and CorreggiFasiElementi realign the phase-indexed lists
' and element phase indices after phases change.
Imports System.Threading
Imports DalroDex.Module_Utility
Imports Dormeto

Partial Public Class MdiForm1
    Inherits System.Windows.Forms.Form

#Region "ATTRIBUTES"

#End Region

#Region "Proprietà e variabili"


#End Region

#Region "METODI PRIVATI"

    ''' <summary>
    ''' Brings carichiGravitazionali and stagedAnalysis to exactly fasi.Count entries, then clamps
    ''' element phases. For example, 3 phases with 1 gravity entry appends two arrays, while 2
    ''' phases with 4 entries drops entries 2 and 3.
    ''' </summary>
    Public Shared Sub CorrezioneDatiDopoModificaFasi(Optional mostraMessaggioCorrezione As Boolean = True)

        If fasi.Count > carichiGravitazionali.Count Then
            Do While carichiGravitazionali.Count < fasi.Count
                ' The inner loop adds exactly the missing number of entries, so the Do While
                ' condition is already false after one pass.
                For ii = 0 To (fasi.Count - carichiGravitazionali.Count) - 1
                    ' The upper bound is Regioni.Count - 1, so there is one flag per region, and
                    ' the array is empty when there are no regions.
                    Dim nuovoCarico(mesh.Regioni.Count - 1) As Boolean
                    For index2 = 0 To nuovoCarico.Length - 1
                        nuovoCarico(index2) = True
                    Next
                    ' Gravity is switched on for every region in each added phase.
                    carichiGravitazionali.Add(nuovoCarico)
                Next
            Loop
        ElseIf fasi.Count < carichiGravitazionali.Count Then
            ' Keeps the first fasi.Count entries, so data for the surviving phases is preserved
            ' and only the tail is dropped.
            carichiGravitazionali.RemoveRange(fasi.Count, carichiGravitazionali.Count - fasi.Count)
        End If

        If fasi.Count > stagedAnalysis.Count Then
            Do While stagedAnalysis.Count < fasi.Count
                ' Phases that are added have staged analysis enabled by default.
                stagedAnalysis.Add(True)
            Loop
        ElseIf fasi.Count < stagedAnalysis.Count Then
            stagedAnalysis.RemoveRange(fasi.Count, stagedAnalysis.Count - fasi.Count)
        End If

        ' The message appears only when clamping actually changed something, and passing False
        ' suppresses it.
        If CorreggiFasiElementi() Then
            If mostraMessaggioCorrezione Then MessageBox.Show(Lr(1491, "Due o più elementi non erogheranno il carico perchè sono attivi, ma eravamo già in una fase nella quale non possono esistere."), GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when any element referred to a phase past the last one and was moved onto the
    ''' last phase. With zero phases, every index that is 0 or more becomes -1.
    ''' </summary>
    Public Shared Function CorreggiFasiElementi() As Boolean
        Dim esistonoInconsistenze As Boolean = False

        'Impediamo che gli elementi siano attivi in una fase nella quale non possono essere attivi
        For Each listaElementi In {chiodi, elementiLineari, geosintetici}
            ' The For Each cast requires every item of these lists to implement IConFaseSingola,
            ' otherwise an InvalidCastException is raised.
            For Each elemento As IConFaseSingola In listaElementi
                If elemento.IDStage >= fasi.Count Then
                    elemento.IDStage = fasi.Count - 1
                    esistonoInconsistenze = True
                End If
            Next
        Next

        ' These items have a start and an end phase, and each bound is clamped on its own.
        For Each listaElementi In {accelerazioniAssegnate, carichiDinamici, carichiDistribuiti, carichiIdraulici, carichiNodali, contorniSmorzanti, molleElastiche, falda, nodiFissi, spostamentiAssegnati, vincoliIdraulici}
            For Each elemento As IConFaseDoppia In listaElementi
                ' Example: with phases cut from 5 to 3, FaseInizio 4 and FaseFine 4 both become 2.
                If elemento.FaseInizio >= fasi.Count Then
                    elemento.FaseInizio = fasi.Count - 1
                    esistonoInconsistenze = True
                End If
                If elemento.FaseFine >= fasi.Count Then
                    elemento.FaseFine = fasi.Count - 1
                    esistonoInconsistenze = True
                End If
            Next
        Next
        Return esistonoInconsistenze
    End Function

    ''' <summary>
    ''' Returns True when at least one beam material exists. Otherwise it shows an information
    ''' message and returns False.
    ''' </summary>
    Private Function controlloMaterialiBeam() As Boolean

        If materialiBeam.Count > 0 Then
            Return True
        Else
            Dim messaggio As String = Lr(1311, "Non è possibile avviare l'analisi perchè non è stato definito nessun materiale per gli elementi beam. É possibile definire i materiali beam tramite il menù 'Materiali'")
            Dim titoloFinestra As String = GetProductName()
            Dim response As DialogResult = MessageBox.Show(messaggio, titoloFinestra, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the message for the first missing item in this order, or Nothing when the model can
    ''' be analysed.
    ''' </summary>
    Private Function ControllaDatiNecessari() As String
        If nodi.Count = 0 Then
            Return Lr(1292, "Nessun nodo presente.")
        ElseIf elementiPiani.Count = 0 Then
            Return Lr(1293, "Nessun elemento piano presente.")
        ElseIf nodiFissi.Count + spostamentiAssegnati.Count + molleElastiche.Count = 0 Then
            Return Lr(1294, "Il modello non è vincolato.")
        ElseIf materiali.Count = 0 Then
            Return Lr(1295, "Nessun materiale citato.")
        Else
            Return Nothing
        End If
    End Function

    Private Sub GenerazioneMesh()
        Using form As New Form_GenerazioneMesh(Me)
            If form.ShowDialog(Me) = DialogResult.OK Then
                gestoreFileCorrente.FileModificato = True
                ' The mesh is replaced and the file marked modified only when the dialog returns
                ' OK.
                mesh = New MeshClass(form.Punti, form.Regioni, form.TipoMesh, form.TipoElementi, form.FattoreGradazione, form.NumeroElementiApprossimativo, form.ImgRiferimento)

                If SoftwareMode = SoftwareModes.RSL2D Then
                    ' In RSL2D mode, answering Yes opens the automatic project dialog. Exit Sub
                    ' then skips Triangola and the redraw whatever that dialog returns.
                    If MessageBox.Show(Lr(10018, "La mesh è stata generata. Si desidera ora triangolare la mesh e procedere con la definizione del processo di scavo?"), GetProductName(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                        Using formProgetto As New Form_ProgettoAutomatico(Me)
                            If formProgetto.ShowDialog = Windows.Forms.DialogResult.OK Then
                                C1Ribbon1.SelectedTab = RibbonTab5
                                ' Switches to the analysis tab and runs the seismic response
                                ' button's click handler.
                                RB_AnalisiRispostaSismica.PerformClick()
                            End If
                            Exit Sub
                        End Using
                    End If
                End If

                Triangola()

                Form_Disegno.Redraw(True)
            End If
        End Using
    End Sub

    ''' <summary>
    ''' All mesh-dependent data is cleared before the run, so the old model is gone even if
    ''' triangulation fails. The thread is only created here and handed to the modal Form_Loading,
    ''' and eccezione is read after ShowDialog returns.
    ''' </summary>
    Friend Sub Triangola()
        PuliziaTriangolazione()

        Try

            Dim eccezione As Exception = Nothing
            ' An exception inside the worker cannot reach this method's Catch, so it is stored in
            ' the captured variable instead.
            Dim triangolo As New Thread(Sub()
                                            Try
                                                ComputeTriangulation()
                                            Catch exThread As Exception
                                                eccezione = exThread
                                            End Try
                                        End Sub)

            Dim loading As New Form_Loading(triangolo)

            loading.ShowDialog(Me)

            If eccezione IsNot Nothing Then
                ' Rethrowing on the UI thread sends worker failures through the same Catch as
                ' local ones.
                Throw eccezione
            End If

        Catch ex As Exception
            MessageBox.Show(Lr(1202, "ATTENZIONE: si è verificato un problema durante la triangolazione") + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011, "Errore!"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' A second cleanup discards anything a failed run left in the lists.
            PuliziaTriangolazione()
        End Try

    End Sub

    ''' <summary>
    ''' Resets results, LSB and every list tied to the triangulated mesh, while the mesh field
    ''' itself is kept. stagedAnalysis is not cleared, so OperazioniPostTriangolazione reseeds it
    ''' only when it is already empty.
    ''' </summary>
    Private Sub PuliziaTriangolazione(Optional completa As Object = True)

        risultati = Nothing
        LSB = 0

        nodi.Clear()
        elementiPiani.Clear()

        fasi.Clear()

        carichiGravitazionali.Clear()

        'elementi 1D

        geosintetici.Clear()

        chiodi.Clear()

        elementiLineari.Clear()


        nodiFissi.Clear()

        spostamentiAssegnati.Clear()
        molleElastiche.Clear()

        accelerazioniAssegnate.Clear()

        contorniSmorzanti.Clear()


        carichiNodali.Clear()

        carichiDistribuiti.Clear()

        carichiDinamici.Clear()


        falda.Clear()
        carichiIdraulici.Clear()
        vincoliIdraulici.Clear()

        nodiMonitorizzati.Clear()


    End Sub

    ''' <summary>
    ''' Loads solver output: nodes are appended, and each row of elements becomes one plane element.
    ''' Columns 0 to 2 are the corner nodes. For 6-node triangles, columns 3 to 5 are added as well.
    ''' Columns 6 and 7 are passed as the last two arguments in both cases.
    ''' </summary>
    Private Sub OperazioniPostTriangolazione(valoreLsb As Integer, nodes() As PointF, elements(,) As Integer, elementType As MeshClass.ElementTypes)

        LSB = valoreLsb

        nodi.AddRange(nodes)

        For i = 0 To elements.GetLength(0) - 1
            If elementType = MeshClass.ElementTypes.TriangoloCon3Nodi Then
                elementiPiani.Add(New ElementoPiano(elements(i, 0), elements(i, 1), elements(i, 2), elements(i, 6), elements(i, 7)))
            Else 'elementType = MeshClass.ElementTypes.TriangoloCon6Nodi
                elementiPiani.Add(New ElementoPiano(elements(i, 0), elements(i, 1), elements(i, 2), elements(i, 3), elements(i, 4), elements(i, 5), elements(i, 6), elements(i, 7)))
            End If
        Next

        For Each element In elementiPiani
            For Each nodeID In element.IdNodes
                ' A node ID of -1 in any element aborts the load with an exception.
                If nodeID = -1 Then
                    Throw New Exception("Uno o più dei nodi degli elementi piani non mappati")
                End If
            Next
        Next

        ' After a cleanup, fasi is empty, so a phase zero is created with one default StatoRegione
        ' slot per region. The ribbon combo is then rebuilt and phase 0 selected.
        If fasi.Count = 0 Then
            Dim faseZero(mesh.Regioni.Count - 1) As StatoRegione
            fasi.Add(New Fase(faseZero))

            CaricaFasiNellaRibbon()

            FaseCorrente = 0
        End If

        If carichiGravitazionali.Count = 0 Then
            ' One all-True gravity array per phase, matching what CorrezioneDatiDopoModificaFasi
            ' adds for new phases.
            For ii = 0 To fasi.Count - 1
                Dim nuovoCarico(mesh.Regioni.Count - 1) As Boolean
                For index2 = 0 To nuovoCarico.Length - 1
                    nuovoCarico(index2) = True
                Next
                carichiGravitazionali.Add(nuovoCarico)
            Next
        End If

        If stagedAnalysis.Count = 0 Then
            For ii = 0 To fasi.Count - 1
                stagedAnalysis.Add(True)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Points and regions come from m, while mesh type, gradation factor, approximate element count
    ''' and element type are read from the shared mesh field.
    ''' </summary>
    Private Function CreaTriangulationSolver(m As MeshClass) As FortranTriangulation.Solver
        Dim nodes As PointF() = m.Punti.ToArray

        Dim regions As FortranTriangulation.Region() = New FortranTriangulation.Region(m.Regioni.Count - 1) {}
        For ii = 0 To m.Regioni.Count - 1
            Dim r As Regione = m.Regioni(ii)
            ' Copies the region's point IDs into a plain array, because the solver's Region takes
            ' Integer().
            Dim idPoints As Integer() = New Integer(r.IDPoints.Count - 1) {}
            For jj = 0 To r.IDPoints.Count - 1
                idPoints(jj) = r.IDPoints(jj)
            Next
            regions(ii) = New FortranTriangulation.Region(idPoints, r.IsHole, r.IDMaterial)
            r = Nothing
        Next

        ' DALRODEX meshes map to Graduato and any other type to Uniforme. 3-node elements map to Triangolo3Nodi and
        ' any other type to Triangolo6Nodi.
        Return New FortranTriangulation.Solver(nodes, regions, If(mesh.MeshType = MeshClass.MeshTypes.Graduato,
                                                           FortranTriangulation.Solver.TipiMesh.Graduato,
                                                           FortranTriangulation.Solver.TipiMesh.Uniforme), mesh.FattoreGradazione, mesh.NElementiApprossimativo, If(mesh.ElementType = MeshClass.ElementTypes.TriangoloCon3Nodi,
                                                           FortranTriangulation.Solver.ElementTypes.Triangolo3Nodi,
                                                           FortranTriangulation.Solver.ElementTypes.Triangolo6Nodi))


    End Function

    Private Sub TrasformaElementiOrdineSuperiore()
        ' A mesh that already has 6-node elements cannot be raised again, so the user is told to
        ' generate a new mesh.
        If mesh.ElementType = MeshClass.ElementTypes.TriangoloCon6Nodi Then
            MessageBox.Show(Lr(1288, "I triangoli già triangolati sono a 6 nodi. Per triangolare con 6 nodi la mesh generare una nuova mesh."), GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Unlike Triangola, no cleanup happens before the run; lists are cleared only if it fails.
        If ChiediConfermaCancellazioneDati() Then
            Try
                Dim eccezione As Exception = Nothing
                Dim triangolo As New Thread(Sub()
                                                Try
                                                    ComputeHighOrderTriangulation(eccezione)
                                                Catch exThread As Exception
                                                    eccezione = exThread
                                                End Try
                                            End Sub)

                Dim loading As New Form_Loading(triangolo)

                loading.ShowDialog(Me)

                If eccezione IsNot Nothing Then
                    Throw eccezione
                End If

            Catch ex As Exception
                MessageBox.Show(Lr(1202, "ATTENZIONE: si è verificato un problema durante la triangolazione") + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011, "Errore!"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                PuliziaTriangolazione()
            End Try
            ' The redraw runs whether the conversion succeeded or failed.
            Form_Disegno.Redraw(True)
        End If
    End Sub

    Private Sub InfittimentoMesh()

        ' Follows the same worker, Form_Loading and rethrow pattern as Triangola, with RefineMesh
        ' as the computation.
        If ChiediConfermaCancellazioneDati() Then
            Try

                Dim eccezione As Exception = Nothing
                Dim triangolo As New Thread(Sub()
                                                Try
                                                    RefineMesh(eccezione)
                                                Catch exThread As Exception
                                                    eccezione = exThread
                                                End Try
                                            End Sub)

                Dim loading As New Form_Loading(triangolo)

                loading.ShowDialog(Me)

                If eccezione IsNot Nothing Then
                    Throw eccezione
                End If

            Catch ex As Exception
                MessageBox.Show(Lr(1202, "ATTENZIONE: si è verificato un problema durante la triangolazione") + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011, "Errore!"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                PuliziaTriangolazione()
            End Try

            Form_Disegno.Redraw(True)
        End If
    End Sub

    Private Function ChiediConfermaCancellazioneDati() As Boolean

        ' One phase and one gravity entry count as the baseline, hence the two -1 terms. Example:
        ' 1 phase, 1 gravity entry, nothing else and no results gives 0, so there is no prompt. A
        ' second phase gives 1 and shows the prompt.
        If (fasi.Count - 1 + carichiGravitazionali.Count - 1 + geosintetici.Count + chiodi.Count + elementiLineari.Count + nodiFissi.Count + spostamentiAssegnati.Count + molleElastiche.Count + accelerazioniAssegnate.Count + contorniSmorzanti.Count + carichiNodali.Count + carichiDistribuiti.Count + carichiDinamici.Count + falda.Count + carichiIdraulici.Count + vincoliIdraulici.Count + nodiMonitorizzati.Count) <= 0 AndAlso risultati Is Nothing Then
            Return True
        Else
            Return MessageBox.Show(Lr(1287, "ATTENZIONE: l'operazione modificherà la mesh e cancellerà tutti i dati associati. Continuare?"), GetProductName(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes
        End If

    End Function

#End Region

    ''' <summary>
    ''' Item 0 is the complete model, and items 1 to n are labelled Fase 1 to n, so phase index k
    ''' sits at combo item k + 1.
    ''' </summary>
    Friend Sub CaricaFasiNellaRibbon()

        RCB_Fase.Items.Clear()
        RCB_Fase.Items.Add(Lr(Module_Tag.TAG_ModelloCompleto, "Modello completo"))
        For ii = 1 To fasi.Count
            RCB_Fase.Items.Add(String.Format(Lr(1099, "Fase {0}"), ii))
        Next

    End Sub

End Class
