' Runs a step-by-step wizard that sets up an analysis from the current mesh. The constructor
' detaches every tab page and shows one at a time. B_Avanti_Click advances faseCorrente, and
' CambioFase runs the work for each step. In the first step the user picks four boundary points on
' meshTMP, and a path through them is found by breadth-first search over edges used by only one
' region. After triangulation the same picks are located among nodi, and the path, rebuilt from
' the triangulated elements, drives the fixed nodes, loads, damping boundaries, a new Fase and the
' failure criteria. puntiSelezionati must keep the four picks through steps 1 and 2; step 3 clears
' it and reuses it for the monitored nodes that step 4 stores.
Imports C1.Win.FlexGrid
Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad.GeoStruCad.Objects

Public Class Form_ProgettoAutomatico

    Private Const MouseRoundValue As Integer = 6
    ''' <summary>
    ''' Index into pagine of the visible wizard page. It is declared as Object, so += and the
    ''' comparisons on it are resolved at run time on the boxed Integer.
    ''' </summary>
    Private faseCorrente As Object = 0
    ''' <summary>
    ''' Holds every designer tab page, because only the current page stays attached to TabControl1.
    ''' </summary>
    Private pagine As List(Of TabPage)

    ''' <summary>
    ''' Built from a new point list and new vertex arrays copied from the global mesh, so picks and
    ''' drawing in the first step use this form's own lists.
    ''' </summary>
    Private meshTMP As MeshClass
    ''' <summary>
    ''' Picked indices: into meshTMP.Punti in the first step (at most four), then into nodi from the
    ''' monitoring step onward.
    ''' </summary>
    Private puntiSelezionati As New List(Of Integer)
    ''' <summary>
    ''' Boundary path through the four picks in meshTMP indices, in the order given by
    ''' Get4PuntiOrdinati. It is empty unless four picks produced a valid path.
    ''' </summary>
    Private contornoCorrente As New List(Of Integer)

    Private ReadOnly mdi As MdiForm1

    Public Sub New(ByVal mdi As MdiForm1)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TranslateForm(Me)

        ' Moves all pages into pagine and leaves only page 0 attached; B_Avanti_Click swaps pages
        ' the same way.
        pagine = New List(Of TabPage)
        For Each pagina In TabControl1.TabPages
            pagine.Add(pagina)
        Next
        TabControl1.TabPages.Clear()
        TabControl1.TabPages.Add(pagine(faseCorrente))

        ' Points are PointF values and each vertex array is copied, so later edits to these lists
        ' do not reach mesh.
        Dim nuoviPunti As List(Of PointF) = New List(Of PointF)
        nuoviPunti.AddRange(mesh.Punti)

        Dim nuoveRegioni As New List(Of Regione)
        For Each regioneCorrente In mesh.Regioni
            Dim vertici(regioneCorrente.IDPoints.Count - 1) As Integer
            Array.Copy(regioneCorrente.IDPoints, vertici, vertici.Length)
            nuoveRegioni.Add(New Regione(vertici, regioneCorrente.IDMaterial, regioneCorrente.IsHole))
        Next

        meshTMP = New MeshClass(nuoviPunti, nuoveRegioni, mesh.MeshType, mesh.ElementType, mesh.FattoreGradazione, mesh.NElementiApprossimativo, mesh.ImmagineDiRiferimento)

        Me.mdi = mdi

        ' Next stays disabled until Canvas1_MouseDown builds a contour from four picks.
        B_Avanti.Enabled = False

        ToolTip1.SetToolTip(B_Zoom1, Lr(1069, "Zoom: adatta disegno."))
        ToolTip1.SetToolTip(B_Reset1, Lr(10019, "Reinizializzazione: cancella la selezione"))

        ToolTip1.SetToolTip(B_Zoom2, Lr(1069, "Zoom: adatta disegno."))
        ToolTip1.SetToolTip(B_Reset2, Lr(10019, "Reinizializzazione: cancella la selezione"))

    End Sub

    ''' <summary>
    ''' With N pages, the click that reaches index N-1 relabels the button "Termina" and disables
    ''' Button1. The next click gives N, which closes with OK before pagine is indexed. Example with
    ''' 6 pages: reaching 5 relabels, the following click closes.
    ''' </summary>
    Private Sub B_Avanti_Click(sender As Object, e As EventArgs) Handles B_Avanti.Click

        faseCorrente += 1

        If faseCorrente = pagine.Count - 1 Then
            B_Avanti.Text = Lr(1149, "Termina")
            Button1.Enabled = False
        End If
        If faseCorrente = pagine.Count Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
            Exit Sub
        End If

        StepProgressBar1.NextPhase()
        TabControl1.TabPages.Clear()
        TabControl1.TabPages.Add(pagine(faseCorrente))
        ' Runs the step work after the new page is attached, so its controls exist when they are
        ' filled.
        CambioFase()

    End Sub

    ''' <summary>
    ''' Runs the work for the page just shown. Any exception is reported in a message box, and the
    ''' wizard stays on that page.
    ''' </summary>
    Private Sub CambioFase()

        Try
            Select Case faseCorrente
                Case 0
                    DisegnaMesh(True)
                Case 1
                    ' Triangola fills nodi and elementiPiani. If it produces no nodes, the form
                    ' closes without DialogResult set to OK.
                    mdi.Triangola()
                    If nodi.Count = 0 Then
                        Close()
                        Exit Sub
                    End If
                    mdi.Form_Disegno.Redraw(True)
                    ' ApplicaCorrezioni needs the triangulated nodes and the four meshTMP picks
                    ' that are still in puntiSelezionati.
                    PreparaGriglia()
                    ApplicaCorrezioni()
                Case 2
                    ' Uses the nodiFissi added by ApplicaCorrezioni in the previous step.
                    CorrezioneDimensioneElementi()
                    ' Still reads the four meshTMP picks and contornoCorrente; the picks are
                    ' cleared only in the next step.
                    MostraCriteriDiRottura()
                    mdi.Form_Disegno.Redraw(True)
                Case 3
                    ' From here on the selection holds nodi indices for monitoring.
                    puntiSelezionati.Clear()
                    DisegnaTriangolato(True)
                Case 4
                    SalvaMonitorizzati()
                    ' Next needs at least one accelerogram; Button5_Click re-evaluates this after
                    ' the list is edited.
                    B_Avanti.Enabled = accelerogrammi.Count > 0
                    AggiornaNumAccelerogrammi()
                Case 5
                    Exit Select
            End Select
        Catch ex As Exception
            MessageBox.Show(Lr(10015, "Si è scatenato il seguente errore:") + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the contents of nodiMonitorizzati with the nodes picked in the monitoring step, in
    ''' pick order.
    ''' </summary>
    Private Sub SalvaMonitorizzati()

        nodiMonitorizzati.Clear()

        For Each indice As Integer In puntiSelezionati
            nodiMonitorizzati.Add(indice)
        Next

    End Sub

    ''' <summary>
    ''' Sets every material used by a region touching the middle contour stretch to Elastic and
    ''' every other material to EquivalentElastic, then lists all materials in fg2. Example: with
    ''' materials 0, 1 and 2, if only regions of material 1 touch the stretch, material 1 becomes
    ''' Elastic and materials 0 and 2 become EquivalentElastic.
    ''' </summary>
    Private Sub MostraCriteriDiRottura()
        Dim regioniPercorsoSelezionato As New HashSet(Of Regione)
        Dim contorno As New List(Of Integer)
        ' Takes the contour stretch from the second to the third sorted corner of puntiSelezionati,
        ' both ends included. Example: contour [a,b,c,d,e] with those points at b and d gives [b,c,d].
        Dim puntiOrdinati As Integer() = Get4PuntiOrdinati(puntiSelezionati, meshTMP.Punti)
        contorno.AddRange(contornoCorrente.GetRange(contornoCorrente.IndexOf(puntiOrdinati(1)), contornoCorrente.IndexOf(puntiOrdinati(2)) - contornoCorrente.IndexOf(puntiOrdinati(1)) + 1))
        ' Indices in contorno refer to meshTMP.Punti, which was filled from mesh.Punti in the same
        ' order.
        For Each regioneCorrente In mesh.Regioni
            For Each pointIndex In contorno
                If regioneCorrente.IDPoints.Contains(pointIndex) Then
                    regioniPercorsoSelezionato.Add(regioneCorrente)
                    ' One shared point is enough to select a region; the HashSet keeps each region
                    ' once.
                    Exit For
                End If
            Next
        Next

        Dim materialiRegioniSelezionate As New HashSet(Of Integer)
        For Each regione In regioniPercorsoSelezionato
            materialiRegioniSelezionate.Add(regione.IDMaterial)
        Next

        ' A region's IDMaterial is used as a position in materiali.
        For idMateriale = 0 To materiali.Count - 1
            If materialiRegioniSelezionate.Contains(idMateriale) Then
                materiali(idMateriale).CriterioRottura = Materiale.CriteriDiRottura.Elastic
            Else
                materiali(idMateriale).CriterioRottura = Materiale.CriteriDiRottura.EquivalentElastic
            End If
        Next

        'fg Materiali
        SetFGridProperties(fg2, True)
        fg2.Cols.Count = 4
        fg2.Cols.Fixed = 1
        fg2.Rows.Fixed = 1
        ' One header row plus one row per material; row i shows materiali(i - 1).
        fg2.Rows.Count = (materiali.Count) + 1
        fg2(0, 0) = Lr(1015, "N°")
        fg2(0, 1) = Lr(1028, "Definizione")
        fg2(0, 2) = Lr(1029, "Colore")
        fg2(0, 3) = Lr(1049, "Criterio Rottura")
        'per ora definitivamente disabilitato
        fg2.AllowEditing = False
        SetFGridColWidth(fg2, True, 4)
        For i = 1 To materiali.Count
            Dim current As Materiale = materiali(i - 1)
            fg2(i, 0) = i
            fg2(i, 1) = current.Name
            Flex_AssegnaColore(fg2, i, 2, current.Colore)
            fg2(i, 3) = If(current.CriterioRottura = Materiale.CriteriDiRottura.Elastic, "Elastic", "Equivalent Elastic")
            current = Nothing
        Next

        fg2.AutoSizeRows()

    End Sub

    ''' <summary>
    ''' Scales arrow size, arrow length, text height and point size to the smallest gap between
    ''' consecutive entries of nodiFissi, taken in list order rather than by geometric nearness.
    ''' Example: a smallest gap of 2.0 gives 0.6, 1.2, 0.6 and 0.4. With fewer than two fixed nodes
    ''' the minimum stays Single.MaxValue and the options are left unchanged.
    ''' </summary>
    Private Sub CorrezioneDimensioneElementi()
        Dim minDistanzaNodi As Single = Single.MaxValue
        For i As Integer = 1 To nodiFissi.Count - 1
            Dim currentPoint As PointF = nodi(nodiFissi(i).NodeId)
            Dim previousPoint As PointF = nodi(nodiFissi(i - 1).NodeId)
            Dim distanzaCorrente As Single = Distanza(currentPoint.X, currentPoint.Y, previousPoint.X, previousPoint.Y)
            If distanzaCorrente < minDistanzaNodi Then
                minDistanzaNodi = distanzaCorrente
            End If
        Next
        If minDistanzaNodi < Single.MaxValue Then
            With opzioniDisegno
                .GrandezzaFrecce = Math.Round(minDistanzaNodi * 0.3, 2)
                .LunghezzaFrecce = Math.Round(minDistanzaNodi * 0.6, 2)
                .AltezzaTesti = Math.Round(minDistanzaNodi * 0.3, 2)
                .DimensionePunti = Math.Round(minDistanzaNodi * 0.2, 2)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Fills fg with the fixed checklist, one message per row. Because Rows.Fixed is 0, the first
    ''' message is in row 0, and row r is numbered r + 1 in fixed column 0.
    ''' </summary>
    Private Sub PreparaGriglia()
        SetFGridProperties(fg, True)

        fg.Cols.Count = 2
        fg.Cols.Fixed = 1
        fg.Rows.Fixed = 0
        fg.Rows.Count = 0

        ' Only the text column is locked; column 0 is fixed and carries the numbers.
        fg.Cols(1).AllowEditing = False

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1650, "Per ogni coppia di nodi verificare ordine dei vincoli applicati.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1652, "Verificare la presenza di eventuali nodi fissi o punti all'applicazione dei cedimenti vincolati.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1653, "Assicurarsi di inserire tutte le regioni a meno che non siano state tagliate.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1655, "Verificare che siano correttamente definti i tecnologicaimenti applicati al perimetro ed agli elementi interni.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1656, "Verificare che tutti i punti siano connessi linearmente a meno che interrotte da riflettori  o abbiano macrocaratteristiche differenti.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1658, "Verificare che  per ogni punto smorzante siano elementi connessi al medesimo in tutte le direzioni.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1659, "Completare la definizione dei punti smorzanti verificando l'applicazione delle forze gravitazionali e le direzioni del tecnologicaimento.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1661, "Tutti i bordi devono essere orietati antioraro")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1662, "Verificare perimetri e ambiente in cui siano inserite tutte le regioni con opportuni bordi esterni.")

        fg.Rows.Count += 1
        fg(fg.Rows.Count - 1, 1) = Lr(1663, "Verificare materiali accelerogrammi e segnalazione di eventuali passaggi di suolo non tollerati.")

        For i = 1 To fg.Rows.Count
            fg(i - 1, 0) = i.ToString()
        Next

        SetFGridColWidth(fg, True, 1)
        fg.AutoSizeRows()

    End Sub

    ''' <summary>
    ''' Maps the four picks to triangulated nodes and splits the boundary path into three stretches
    ''' that get boundary conditions. Example: a contour of 10 entries with the second corner at
    ''' index 3 and the third at 6 gives stretch 0 as indices 0 to 2, stretch 1 as 3 to 6 and
    ''' stretch 2 as 7 to 9, so the ranges do not overlap.
    ''' </summary>
    Private Sub ApplicaCorrezioni()
        ' A pick is found only if a node lies within 1e-6 of it. Otherwise -1 is passed on,
        ' indexing nodi throws, and CambioFase reports the error.
        Dim tolleranza As Single = 0.000001
        'Determino i 4 punti selezionati
        Dim point0Selezionato As Integer = FindPoint(nodi, meshTMP.Punti(puntiSelezionati(0)).X, meshTMP.Punti(puntiSelezionati(0)).Y, tolleranza)
        Dim point1Selezionato As Integer = FindPoint(nodi, meshTMP.Punti(puntiSelezionati(1)).X, meshTMP.Punti(puntiSelezionati(1)).Y, tolleranza)
        Dim point2Selezionato As Integer = FindPoint(nodi, meshTMP.Punti(puntiSelezionati(2)).X, meshTMP.Punti(puntiSelezionati(2)).Y, tolleranza)
        Dim point3Selezionato As Integer = FindPoint(nodi, meshTMP.Punti(puntiSelezionati(3)).X, meshTMP.Punti(puntiSelezionati(3)).Y, tolleranza)
        'Trovo il contorno del percorso
        Dim contornoCorrente As List(Of Integer) = TrovaContornoAntiorarioTriangolato(New List(Of Integer) From {point0Selezionato, point1Selezionato, point2Selezionato, point3Selezionato})
        ' Only the second and third corners are needed, because the contour starts at the first
        ' corner and ends at the fourth.
        Dim puntiOrdinati As Integer() = Get4PuntiOrdinati(New List(Of Integer) From {point0Selezionato, point1Selezionato, point2Selezionato, point3Selezionato}, nodi)
        point1Selezionato = puntiOrdinati(1)
        point2Selezionato = puntiOrdinati(2)
        'Divido i punti fissi sui due perimetri(li chiudo)
        Dim punti0PerimetroLittle As New List(Of Integer) From {}
        Dim punti1PerimetroLittle As New List(Of Integer) From {}
        Dim punti2PerimetroLittle As New List(Of Integer) From {}

        punti0PerimetroLittle = contornoCorrente.GetRange(0, contornoCorrente.IndexOf(point1Selezionato))
        punti1PerimetroLittle = contornoCorrente.GetRange(contornoCorrente.IndexOf(point1Selezionato), contornoCorrente.IndexOf(point2Selezionato) - contornoCorrente.IndexOf(point1Selezionato) + 1)
        punti2PerimetroLittle = contornoCorrente.GetRange(contornoCorrente.IndexOf(point2Selezionato) + 1, contornoCorrente.Count - contornoCorrente.IndexOf(point2Selezionato) - 1)

        'Creo nuova fase (assumo ipotesi di freee field)
        fasi.Add(New Fase(DirectCast(fasi(0).StatiRegioni.Clone, Module_Dati.StatoRegione())))
        ' The ribbon and the phase-dependent data are refreshed as soon as fasi has grown.
        mdi.CaricaFasiNellaRibbon()
        If (faseCorrente > fasi.Count - 1) Then faseCorrente = fasi.Count - 1
        MdiForm1.CorrezioneDatiDopoModificaFasi(True)

        ' Both outer stretches get NodoFisso flags True, False; the middle stretch below gets
        ' True, True.
        For Each puntoPer0Little In punti0PerimetroLittle
            nodiFissi.Add(New NodoFisso(puntoPer0Little, True, False, 0, 0))
        Next
        For Each puntoPer1Little In punti1PerimetroLittle
            nodiFissi.Add(New NodoFisso(puntoPer1Little, True, True, 0, 0))
        Next
        For Each puntoPer0Little In punti2PerimetroLittle
            nodiFissi.Add(New NodoFisso(puntoPer0Little, True, False, 0, 0))
        Next

        For Each puntoPer1Little In punti1PerimetroLittle
            ' Accelerations go only on the middle stretch. Tributary lengths are recomputed once,
            ' after all of them are added.
            accelerazioniAssegnate.Add(New AccelerazioneAssegnata(puntoPer1Little, AccelerazioneAssegnata.TipiAccelerazione.Load, AccelerazioneAssegnata.TipiAccelerazione.Free, 1, 1))
        Next
        RicalcolaTributaryLengthAccelerazioni()
        For Each puntoPer1Little In punti1PerimetroLittle
            spostamentiAssegnati.Add(New SpostamentoAssegnato(puntoPer1Little, True, 0, False, 0, 1, 1))
        Next

        ' Damping boundaries use a horizontal normal on the outer stretches and a vertical normal
        ' on the middle stretch.
        For Each puntoPer0Little In punti0PerimetroLittle
            contorniSmorzanti.Add(New ContornoSmorzante(puntoPer0Little, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.Normali.Orizzontale, 1, 1))
        Next
        For Each puntoPer1Little In punti1PerimetroLittle
            contorniSmorzanti.Add(New ContornoSmorzante(puntoPer1Little, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.Normali.Verticale, 1, 1))
        Next
        For Each puntoPer0Little In punti2PerimetroLittle
            contorniSmorzanti.Add(New ContornoSmorzante(puntoPer0Little, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.TipiContorno.Load, ContornoSmorzante.Normali.Orizzontale, 1, 1))
        Next
        RicalcolaTributaryLengthContorniSmorzanti()
        ' Requires at least two gravity sets: every entry of the first becomes True and every
        ' entry of the second becomes False.
        For i = 0 To carichiGravitazionali(0).Count - 1
            carichiGravitazionali(0)(i) = True
        Next
        For i = 0 To carichiGravitazionali(1).Count - 1
            carichiGravitazionali(1)(i) = False
        Next
    End Sub

    ''' <summary>
    ''' The constructor draws nothing, so step 0 is rendered here once the form loads.
    ''' </summary>
    Private Sub ProgettoAutomatico_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TranslateForm(Me)
        CambioFase()
    End Sub

    ''' <summary>
    ''' Redraws meshTMP on Canvas1 with regions, numbered points, region labels, the picks and the
    ''' current contour. Any failure is replaced by a placeholder square and a message.
    ''' </summary>
    Private Sub DisegnaMesh(zoomAll As Boolean)
        Dim docCurrent As DirectCAD = Canvas1.ActiveDocument

        'Preparo e pulisco disegno ============ 
        docCurrent.SetAsDefaultCad()
        docCurrent.Cls()

        Try
            Dim pointXList As New List(Of Double)
            Dim pointYList As New List(Of Double)
            Dim count As Integer = 0
            'Disegno le basi delle regioni 
            For Each regione In meshTMP.Regioni
                count += 1
                pointXList.Clear()
                pointYList.Clear()
                For indexPoint = 0 To regione.IDPoints.Length - 1
                    pointXList.Add(meshTMP.Punti(regione.IDPoints(indexPoint)).X)
                    pointYList.Add(meshTMP.Punti(regione.IDPoints(indexPoint)).Y)
                Next
                ' Holes are filled white, and other regions use their material colour. The
                ' "REGION" label and 1-based Tag let the later loop find and name these polygons.
                Dim polyGonCurr As Objects.GCadPoligon = docCurrent.dwPolyGon(pointXList.ToArray, pointYList.ToArray, pointXList.Count, Color.Black, If(regione.IsHole, Color.White, materiali(regione.IDMaterial).Colore), "")
                If Not polyGonCurr Is Nothing Then
                    polyGonCurr.Label = "REGION"
                    polyGonCurr.Tag = count
                End If
            Next

            'echo punti
            count = 0
            For Each puntoCurrente As PointF In meshTMP.Punti
                count += 1
                ' Picked points get an extra size-9 blue mark as well as the size-3 red dot drawn
                ' for every point.
                If puntiSelezionati.Contains(meshTMP.Punti.IndexOf(puntoCurrente)) Then
                    docCurrent.dwPoint(puntoCurrente.X, puntoCurrente.Y, Color.CornflowerBlue, 9, 3, True)
                End If
                docCurrent.dwPoint(puntoCurrente.X, puntoCurrente.Y, Color.Tomato, 3, 3, True)
                ' Labels are 1-based, so label n is index n - 1 in meshTMP.Punti.
                docCurrent.dwPrint(count.ToString, puntoCurrente.X, puntoCurrente.Y, 12, 0, Color.Black).IsPixelFixed = True
            Next

            Dim puntCenter As PointF
            Dim puntText As String
            ' ToArray takes a snapshot, because dwPrint adds objects to the document while the
            ' loop runs.
            For Each puntoCurrente As GCadObjBase In docCurrent.GetObjectList.ToArray
                If puntoCurrente.Label = "REGION" Then
                    puntCenter = CalcolaCentroInterno(puntoCurrente.PerimeterPoits)
                    puntText = "Reg " & puntoCurrente.Tag.ToString
                    docCurrent.dwPrint(puntText, puntCenter.X, puntCenter.Y, 12, 0, Color.Red).IsPixelFixed = True
                End If
            Next

            If contornoCorrente.Count > 0 Then
                Dim puntiX As New List(Of Double)
                Dim puntiY As New List(Of Double)
                For Each punto As Integer In contornoCorrente
                    Dim puntoNodo As PointF = meshTMP.Punti(punto)
                    puntiX.Add(puntoNodo.X)
                    puntiY.Add(puntoNodo.Y)
                Next
                ' The polyline is left open: it runs from the first corner to the fourth without
                ' closing.
                docCurrent.dwPolyLine(puntiX.ToArray, puntiY.ToArray, puntiX.Count, Color.CornflowerBlue).BorderWidth = 3
            End If
            If zoomAll Then
                Canvas1.ZoomAll()
                Canvas1.ZoomAll()
            Else
                Canvas1.ActiveDocument.DrawAll()
            End If
        Catch ex As Exception
            ' On error the canvas shows a 100 by 100 white square with the message at its centre.
            docCurrent.Cls()
            docCurrent.dwPolyGon({0, 100, 100, 0}, {0, 0, 100, 100}, 4, Color.White, Color.White, "")
            docCurrent.dwPrint(Lr(1055, "Non è possibile verificare l'ambiente poichè non è valida la discretizzazione."), 50, 50, 10, 0, Color.Black).IsPixelFixed = True
            Canvas1.ZoomAll()
            Exit Sub
        End Try

    End Sub

    Private Sub Canvas1_MouseMove(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseMove

        Dim X As Single = Math.Round(GetCadTransposedMouseX(Canvas1, e), MouseRoundValue)
        Dim Y As Single = Math.Round(GetCadTransposedMouseY(Canvas1, e), MouseRoundValue)
        'Cerco un nodo
        Dim tolleranza As Single = Math.Abs(Canvas1.ActiveDocument.xPixToPt(Canvas1.ActiveDocument.TollerancePixel) - Canvas1.ActiveDocument.xPixToPt(0))
        ' Only a Hand cursor is reset to Cross, so other cursors are left alone; Hand is set again
        ' when a point is within tolerance.
        If Canvas1.Cursor = Cursors.Hand Then Canvas1.Cursor = Cursors.Cross
        If FindPoint(meshTMP.Punti, X, Y, tolleranza) > -1 Then Canvas1.Cursor = Cursors.Hand

    End Sub

    ''' <summary>
    ''' Returns the first index whose distance is strictly below tolerance, or -1 when none is found
    ''' or the list is empty. The ByRef arguments are not changed.
    ''' </summary>
    Friend Shared Function FindPoint(ByRef punti As List(Of PointF), ByRef x As Single, ByRef Y As Single, tolleranza As Single) As Integer
        For i As Integer = 0 To punti.Count - 1
            Dim ptNodo As PointF = punti(i)
            If Distanza(x, Y, ptNodo.X, ptNodo.Y) < tolleranza Then
                Return i
            End If
        Next
        Return -1
    End Function


    ''' <summary>
    ''' Toggles a point in the selection. Removing one invalidates the contour; adding the fourth
    ''' builds the contour.
    ''' </summary>
    Private Sub Canvas1_MouseDown(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseDown

        Dim X As Single = Math.Round(GetCadTransposedMouseX(Canvas1, e), MouseRoundValue)
        Dim Y As Single = Math.Round(GetCadTransposedMouseY(Canvas1, e), MouseRoundValue)
        'Cerco un nodo
        Dim tolleranza As Single = Math.Abs(Canvas1.ActiveDocument.xPixToPt(Canvas1.ActiveDocument.TollerancePixel) - Canvas1.ActiveDocument.xPixToPt(0))
        'cerco il punto
        Dim indexNodo As Integer = FindPoint(meshTMP.Punti, X, Y, tolleranza)
        'Se e un nodo
        If indexNodo > -1 Then
            ' Removing any pick clears the contour, so Next is disabled until four picks are valid
            ' again.
            If puntiSelezionati.Contains(indexNodo) Then
                puntiSelezionati.Remove(indexNodo)
                contornoCorrente.Clear()
                B_Avanti.Enabled = False
            Else
                ' A fifth pick is ignored, and the canvas is not redrawn.
                If puntiSelezionati.Count >= 4 Then
                    Exit Sub
                End If
                puntiSelezionati.Add(indexNodo)
                If puntiSelezionati.Count = 4 Then
                    ' If the path fails, all four picks are dropped. contornoCorrente stays empty
                    ' because the assignment never ran.
                    Try
                        'Trovo il contorno del percorso
                        contornoCorrente = TrovaContornoAntiorario()
                        B_Avanti.Enabled = True
                    Catch ex As Exception
                        MessageBox.Show(Lr(10016, "Impossibile selezionare il percorso inserito."), GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        puntiSelezionati.Clear()
                    End Try


                End If
            End If
            DisegnaMesh(False)
        End If

    End Sub

    ''' <summary>
    ''' Finds the outer boundary of meshTMP and joins shortest boundary paths between consecutive
    ''' sorted corners, 0 to 1, 1 to 2 and 2 to 3.
    ''' </summary>
    Private Function TrovaContornoAntiorario() As List(Of Integer)
        Dim puntiSelezionatiOrdinati As Integer() = Get4PuntiOrdinati(puntiSelezionati, meshTMP.Punti)
        Dim contornoAntiorario As New List(Of Integer)

        ' 1. Costruzione Grafo e Estrazione Perimetro (Bordo solo su un lato)
        ' Usiamo un Dictionary che mappa un indice (Vertice) a una List (Vertici Adiacenti)
        Dim grafo As New Dictionary(Of Integer, List(Of Integer))
        ' Maps the undirected edge key to the edge as first met, in region vertex order.
        Dim bordi As New Dictionary(Of String, Tuple(Of Integer, Integer))

        For Each regione In meshTMP.Regioni
            Dim vertici As Integer() = regione.IDPoints
            For i = 0 To vertici.Length - 1
                Dim v1 As Integer = vertici(i)
                Dim v2 As Integer = vertici((i + 1) Mod vertici.Length)
                ' Both directions give the same key; for example 7 to 3 and 3 to 7 both give
                ' "3-7".
                Dim chiave As String = If(v1 < v2, $"{v1}-{v2}", $"{v2}-{v1}")

                ' An edge found a second time is shared by two regions and is removed, so the
                ' edges left are the ones used once.
                If bordi.ContainsKey(chiave) Then
                    bordi.Remove(chiave)
                Else
                    bordi(chiave) = System.Tuple.Create(v1, v2)
                End If
            Next
        Next

        ' Ricostruiamo il grafo (lista di adiacenza) solo per gli indici del perimetro
        For Each bordo In bordi.Values
            Dim u = bordo.Item1
            Dim v = bordo.Item2

            ' Adjacency is stored both ways, so the search can walk the boundary in either
            ' direction.
            If Not grafo.ContainsKey(u) Then grafo(u) = New List(Of Integer)
            If Not grafo.ContainsKey(v) Then grafo(v) = New List(Of Integer)

            grafo(u).Add(v)
            grafo(v).Add(u)
        Next
        'Ora ho trovato il bordo del perimetro esterno
        For index As Integer = 0 To 2

            Dim source As Integer = puntiSelezionatiOrdinati(index)
            Dim destination As Integer = puntiSelezionatiOrdinati(index + 1)
            Dim esclusi As New HashSet(Of Integer)(puntiSelezionatiOrdinati)
            esclusi.Remove(source)
            esclusi.Remove(destination)
            Dim percorso As List(Of Integer) = TrovaPercorsoDijkstra(grafo, source, destination, esclusi)
            ' Canvas1_MouseDown catches this and drops the picks.
            If percorso Is Nothing Then Throw New Exception($"Impossibile trovare un percorso dal nodo {source} al nodo {destination} senza attraversare il vincolo {String.Join("-", esclusi)}.")

            If contornoAntiorario.Count > 0 Then
                percorso.RemoveAt(0) 'Rimuovo il primo elemento perchè è un elemento già inserito dal percorso precedente
            End If
            contornoAntiorario.AddRange(percorso)
        Next

        Return contornoAntiorario
    End Function

    ''' <summary>
    ''' Dijkstra a sorgente singola su grafo non pesato (BFS).
    ''' Trova il percorso più breve tra sorgente e destinazione,
    ''' escludendo il vincolo (diretto o indiretto) richiesto.
    ''' </summary>
    Private Function TrovaPercorsoDijkstra(grafo As Dictionary(Of Integer, List(Of Integer)), sorgente As Integer, destinazione As Integer, esclusi As HashSet(Of Integer)) As List(Of Integer)
        Dim coda As New Queue(Of Integer)
        Dim visitati As New HashSet(Of Integer)
        Dim padre As New Dictionary(Of Integer, Integer)

        coda.Enqueue(sorgente)
        visitati.Add(sorgente)

        While coda.Count > 0
            Dim corr As Integer = coda.Dequeue()
            ' Stops when the destination is dequeued; its parent was already recorded when it was
            ' enqueued.
            If corr = destinazione Then Exit While

            For Each adiacente In grafo(corr)
                If Not visitati.Contains(adiacente) AndAlso Not esclusi.Contains(adiacente) Then
                    visitati.Add(adiacente)
                    padre(adiacente) = corr
                    coda.Enqueue(adiacente)
                End If
            Next
        End While

        ' The destination was never reached, or it equals the source, which never gets a parent.
        If Not padre.ContainsKey(destinazione) Then Return Nothing

        ' Ricostruisci percorso
        Dim percorso As New List(Of Integer)
        Dim p As Integer = destinazione
        ' Walks parents from the destination back to the source, then reverses the list into
        ' source-to-destination order.
        While p <> sorgente
            percorso.Add(p)
            p = padre(p)
        End While
        percorso.Add(sorgente)
        percorso.Reverse()
        Return percorso
    End Function

    ''' <summary>
    ''' Sorts the four points by Y, then X. The two with the smaller Y fill the middle positions by
    ''' ascending X, and the two with the larger Y fill the ends. Example: ids 5 (0,10), 1 (0,0), 2
    ''' (20,0), 7 (20,10) give {5, 1, 2, 7}.
    ''' </summary>
    Private Function Get4PuntiOrdinati(puntiSelezionati As List(Of Integer), punti As List(Of PointF)) As Integer()

        If puntiSelezionati.Count <> 4 Then
            Throw New Exception("Il parametro puntiSelezionati deve contenere esattamente 4 interi.")
        End If

        Dim tuplaPunti As New List(Of (Single, Single, Integer))
        For Each id In puntiSelezionati
            Dim pt = punti(id)
            ' Y is placed first so the tuple sort compares Y before X.
            tuplaPunti.Add((pt.Y, pt.X, id))
        Next

        tuplaPunti.Sort(Function(a, b)
                            Dim c = a.Item1.CompareTo(b.Item1)
                            Return If(c = 0, a.Item2.CompareTo(b.Item2), c)
                        End Function)

        Dim primi2 = tuplaPunti.GetRange(0, 2)
        Dim ultimi2 = tuplaPunti.GetRange(2, 2)

        ultimi2.Sort(Function(a, b) a.Item2.CompareTo(b.Item2))

        primi2.Sort(Function(a, b) a.Item2.CompareTo(b.Item2))

        Return {ultimi2(0).Item3, primi2(0).Item3, primi2(1).Item3, ultimi2(1).Item3}
    End Function

    ''' <summary>
    ''' Same boundary search as TrovaContornoAntiorario, but over elementiPiani, with the result in
    ''' nodi indices.
    ''' </summary>
    Private Function TrovaContornoAntiorarioTriangolato(puntiSelezionati As List(Of Integer)) As List(Of Integer)
        Dim puntiSelezionatiOrdinati As Integer() = Get4PuntiOrdinati(puntiSelezionati, nodi)
        Dim contornoAntiorario As New List(Of Integer)

        ' 1. Costruzione Grafo e Estrazione Perimetro (Bordo solo su un lato)
        ' Usiamo un Dictionary che mappa un indice (Vertice) a una List (Vertici Adiacenti)
        Dim grafo As New Dictionary(Of Integer, List(Of Integer))
        Dim bordi As New Dictionary(Of String, Tuple(Of Integer, Integer))

        For Each elementoPiano In elementiPiani
            Dim vertici As List(Of Integer) = elementoPiano.IdNodes
            For i = 0 To vertici.Count - 1
                Dim v1 As Integer = vertici(i)
                Dim v2 As Integer = vertici((i + 1) Mod vertici.Count)
                Dim chiave As String = If(v1 < v2, $"{v1}-{v2}", $"{v2}-{v1}")

                If bordi.ContainsKey(chiave) Then
                    bordi.Remove(chiave)
                Else
                    bordi(chiave) = System.Tuple.Create(v1, v2)
                End If
            Next
        Next

        ' Ricostruiamo il grafo (lista di adiacenza) solo per gli indici del perimetro
        For Each bordo In bordi.Values
            Dim u = bordo.Item1
            Dim v = bordo.Item2

            If Not grafo.ContainsKey(u) Then grafo(u) = New List(Of Integer)
            If Not grafo.ContainsKey(v) Then grafo(v) = New List(Of Integer)

            grafo(u).Add(v)
            grafo(v).Add(u)
        Next
        'Ora ho trovato il bordo del perimetro esterno
        For index As Integer = 0 To 2

            Dim source As Integer = puntiSelezionatiOrdinati(index)
            Dim destination As Integer = puntiSelezionatiOrdinati(index + 1)
            Dim esclusi As New HashSet(Of Integer)(puntiSelezionatiOrdinati)
            esclusi.Remove(source)
            esclusi.Remove(destination)
            Dim percorso As List(Of Integer) = TrovaPercorsoDijkstra(grafo, source, destination, esclusi)
            If percorso Is Nothing Then Throw New Exception($"Impossibile trovare un percorso dal nodo {source} al nodo {destination} senza attraversare il vincolo {String.Join("-", esclusi)}.")

            If contornoAntiorario.Count > 0 Then
                percorso.RemoveAt(0) 'Rimuovo il primo elemento perchè è un elemento già inserito dal percorso precedente
            End If
            contornoAntiorario.AddRange(percorso)
        Next

        Return contornoAntiorario
    End Function

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles B_Zoom1.Click
        Canvas1.ZoomAll()
    End Sub

    ''' <summary>
    ''' Clears both the picks and the contour. Next is disabled until four points are valid again.
    ''' </summary>
    Private Sub ButtonReset_Click(sender As Object, e As EventArgs) Handles B_Reset1.Click
        puntiSelezionati.Clear()
        contornoCorrente.Clear()
        B_Avanti.Enabled = False
        DisegnaMesh(True)
    End Sub

    ''' <summary>
    ''' Closes without OK; it is disabled once the last page is reached.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' After the accelerogram dialog closes, Next and the count label are updated from the edited
    ''' list.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Using form_ As New Form_Accelerogrammi(accelerogrammi)
            form_.ShowDialog(Me)
        End Using
        B_Avanti.Enabled = accelerogrammi.Count > 0
        AggiornaNumAccelerogrammi()
    End Sub

    Private Sub AggiornaNumAccelerogrammi()
        Label6.Text = String.Format(Lr(10017, "Accelerogrammi caricati: {0}"), accelerogrammi.Count)
    End Sub

    ''' <summary>
    ''' Redraws the triangulated elements and the nodes on Canvas2. On failure it shows the message
    ''' together with the error details.
    ''' </summary>
    Public Sub DisegnaTriangolato(zoomAll As Boolean)
        Try
            'Preparo e pulisco disegno ============
            Canvas2.ActiveDocument.SetAsDefaultCad()
            Canvas2.ActiveDocument.Cls()
            DisegnaElementiPiani()
            DisegnaNodi()
        Catch ex As Exception
            'Preparo e pulisco disegno ============
            Canvas2.ActiveDocument.SetAsDefaultCad()
            Canvas2.ActiveDocument.Cls()
            Canvas2.ActiveDocument.dwPolyGon({0, 100, 100, 0}, {0, 0, 100, 100}, 4, Color.White, Color.White, "")
            Canvas2.ActiveDocument.dwPrint(Lr(1055, "Non è possibile verificare l'ambiente poichè non è valida la discretizzazione.") + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), 0, 0, 10, 0, Color.Black)
            Canvas2.ZoomAll()
            Canvas2.ZoomAll()
            Return
        End Try
        If zoomAll Then
            Canvas2.ZoomAll()
        Else
            Canvas2.ActiveDocument.DrawAll()
        End If
    End Sub

    ''' <summary>
    ''' Draws only the first three nodes of each element and skips elements with fewer than three.
    ''' </summary>
    Private Sub DisegnaElementiPiani()

        Dim points_X As New List(Of Double)
        Dim points_Y As New List(Of Double)
        Dim count As Integer = 0
        Dim idElementoPiano As Integer = 0
        For Each elementoPiano As ElementoPiano In elementiPiani
            If elementoPiano.IdNodes.Count >= 3 Then
                points_X.Clear()
                points_Y.Clear()
                count = 0
                For Each index As Integer In elementoPiano.IdNodes
                    If count = 3 Then Exit For
                    Dim puntoMesh As PointF = nodi(index)
                    points_X.Add(puntoMesh.X)
                    points_Y.Add(puntoMesh.Y)
                    count += 1
                Next
                ' With OD_Regioni set, elements are filled white; otherwise they use their
                ' material colour.
                Canvas2.ActiveDocument.dwPolyGon(points_X.ToArray, points_Y.ToArray, points_X.Count, opzioniDisegno.ColoreBordoElementiPiani, If(opzioniDisegno.OD_Regioni, Color.White, materiali(elementoPiano.IdMaterial).Colore), "").Transparency = 50
            End If
            idElementoPiano += 1
        Next

    End Sub

    ''' <summary>
    ''' Picked nodes are drawn larger in red with their 1-based number; other nodes are drawn as
    ''' small black points.
    ''' </summary>
    Private Sub DisegnaNodi()
        Dim count As Integer = 0
        For Each puntoMesh As PointF In nodi
            count += 1

            If puntiSelezionati.Contains(count - 1) Then
                Canvas2.ActiveDocument.dwPoint(puntoMesh.X, puntoMesh.Y, Color.Red, 4, 3, False).IsWidthPixel = True
                Canvas2.ActiveDocument.dwPrint(count.ToString, puntoMesh.X, puntoMesh.Y, 15, 0, Color.Black).IsPixelFixed = True
            Else
                Canvas2.ActiveDocument.dwPoint(puntoMesh.X, puntoMesh.Y, Color.Black, 2, 3, False).IsWidthPixel = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Unlike on Canvas1, the coordinates here are not rounded.
    ''' </summary>
    Private Sub Canvas2_MouseMove(sender As Object, e As MouseEventArgs) Handles Canvas2.MouseMove

        Dim X As Single = GetCadTransposedMouseX(Canvas2, e)
        Dim Y As Single = GetCadTransposedMouseY(Canvas2, e)
        'Cerco un nodo
        Dim tolleranza As Single = Math.Abs(Canvas2.ActiveDocument.xPixToPt(Canvas2.ActiveDocument.TollerancePixel) - Canvas2.ActiveDocument.xPixToPt(0))
        If Canvas2.Cursor = Cursors.Hand Then Canvas2.Cursor = Cursors.Cross
        If FindPoint(nodi, X, Y, tolleranza) > -1 Then Canvas2.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Toggles a node in the monitoring selection; there is no limit on how many nodes can be
    ''' picked.
    ''' </summary>
    Private Sub Canvas2_MouseDown(sender As Object, e As MouseEventArgs) Handles Canvas2.MouseDown
        Dim X As Single = GetCadTransposedMouseX(Canvas2, e)
        Dim Y As Single = GetCadTransposedMouseY(Canvas2, e)

        'Cerco un nodo
        Dim tolleranza As Single = Math.Abs(Canvas2.ActiveDocument.xPixToPt(Canvas2.ActiveDocument.TollerancePixel) - Canvas2.ActiveDocument.xPixToPt(0))

        If Canvas2.Cursor = Cursors.Hand Then Canvas2.Cursor = Cursors.Cross

        Dim indexNodo As Integer = FindPoint(nodi, X, Y, tolleranza)

        If indexNodo > -1 Then
            If puntiSelezionati.Contains(indexNodo) Then
                puntiSelezionati.Remove(indexNodo)
            Else
                puntiSelezionati.Add(indexNodo)
            End If
        End If

        DisegnaTriangolato(False)
    End Sub

    Private Sub B_Zoom2_Click(sender As Object, e As EventArgs) Handles B_Zoom2.Click
        Canvas2.ZoomAll()
    End Sub

    ''' <summary>
    ''' Clears only the monitoring picks; the step 0 contour is not affected.
    ''' </summary>
    Private Sub B_Reset2_Click(sender As Object, e As EventArgs) Handles B_Reset2.Click
        puntiSelezionati.Clear()
        DisegnaTriangolato(True)
    End Sub

End Class
