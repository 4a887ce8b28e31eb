' Holds the point-grid and region-grid editing commands of a partial form, plus the geometry that
' splits one region into two along a segment. Row ranges selected in Fg_Points and Fg_Regions are
' mapped to positions in the Punti and Regioni lists, with row 0 treated as a header.
' CercaProiezione and CalcolaProiezione snap a clicked position onto the nearest side of a region.
' DividiRegioni uses them to cut a region between two positions, builds the two halves from the
' vertex order, and adds the new points to the neighbouring regions that share the cut sides.
' After each edit the grid is refreshed with DataToGrid and the drawing with Redraw.
Imports System.Numerics
Imports C1.Win.FlexGrid
Imports df = ExtraData.ClassDefaultValues

Partial Public Class Form_GenerazioneMesh
    Inherits System.Windows.Forms.Form

#Region "EVENT HANDLERS"

    Private Sub EliminaPuntiGriglia(sender As Object, e As EventArgs)

        'identifica il rango selezionato
        Dim start As Integer = Fg_Points.Selection.r1 - 1
        Dim [end] As Integer = Fg_Points.Selection.r2 - 1

        ' Grid row 0 is a header, so rows map to Punti positions minus one; both ends are clamped
        ' into the valid range of Punti, and an empty or reversed range yields no indices.
        If start < 0 Then start = 0
        If [end] >= Punti.Count Then [end] = Punti.Count - 1

        'crea la lista degli indici dei punti da eliminare
        Dim ListaIndiciDaEliminare As New List(Of Integer)

        If [end] - start + 1 > 0 Then
            For i As Integer = start To [end]
                ListaIndiciDaEliminare.Add(i)
            Next
        End If

        Me.DataToGrid()

        Me.Redraw(False)

        ' The indices are built before the removal, so they still refer to the point order that
        ' was shown in the grid.
        Me.RimuoviPunti(ListaIndiciDaEliminare)

        Me.Tool = Tools.T_None

        DataToGrid()
        Redraw(False)

    End Sub

    Private Sub CopiaPunti(sender As Object, e As EventArgs)

        ' Scans from row 1 to find where the filled rows end; the selection made below covers rows
        ' 1 to rr-1 across all columns, so if row 1 is already empty the selection spans rows 1 to
        ' 0.
        Dim rr As Integer = 1
        ' Stops at the first row whose first cell is Nothing or has ValR 0; the rows before it
        ' are copied.
        While rr <= Fg_Points.Rows.Count - 1
            If Fg_Points(rr, 0) Is Nothing OrElse ValR(Fg_Points(rr, 0)) = 0 Then
                Exit While
            End If
            rr += 1
        End While
        Fg_Points.Select(1, 0, rr - 1, Fg_Points.Cols.Count - 1)
        Flex_Copia_Incolla_Seleziona(Fg_Points, OPERAZIONEFLEX.FLxCOPIA, False)

    End Sub

    Private Sub IncollaPunti(sender As Object, e As EventArgs)
        ' The flag stays raised while the grid is cleared and refilled from the clipboard, and is
        ' lowered again before GrigliaInPunti and the full redraw run.
        sospendiDisegno = True

        ' Clears every data row but keeps header row 0, so the pasted data starts at row 1.
        Fg_Points.Clear(ClearFlags.All, 1, 0, Fg_Points.Rows.Count - 1, Fg_Points.Cols.Count - 1)

        Flex_Copia_Incolla_Seleziona(Fg_Points, OPERAZIONEFLEX.flxINCOLLA, False)
        Fg_Points.Select(1, 0)
        'adatta le dimensioni delle colonne
        SetFGridColWidth(Fg_Points, True, 2.0F)
        sospendiDisegno = False
        GrigliaInPunti()
        Redraw(True)
    End Sub

    Private Sub Canvas1_MouseEnter(sender As Object, e As EventArgs) Handles Canvas1.MouseEnter
        ' Makes the canvas's own document the default CAD document whenever the mouse enters it.
        Canvas1.ActiveDocument.SetAsDefaultCad()
    End Sub

    Friend Function GetCadImage(w As Integer, h As Integer) As Image
        ' Renders the canvas's current view into a bitmap of the requested width and height.
        Return Me.Canvas1.GetBitmapCurrentView(w, h)
    End Function

#End Region

#Region "MOUSE HANDLERS"

    Private Sub Fg_Regions_MouseClick(sender As Object, e As Windows.Forms.MouseEventArgs) Handles Fg_Regions.MouseClick

        ' Only a right click opens the menu; the menu is emptied each time, so the single remove
        ' item never piles up over repeated clicks.
        If e.Button <> MouseButtons.Right Then Exit Sub

        ContextMenuStrip.Items.Clear()

        Dim RemoveItem As New ToolStripMenuItem(Lr(1574, df.sf(65751)))

        AddHandler RemoveItem.Click, AddressOf CancellaRegioniSelezionate
        ContextMenuStrip.Items.Add(RemoveItem)

        ContextMenuStrip.Show(MousePosition)

    End Sub

    Private Sub CancellaRegioniSelezionate(sender As Object, e As EventArgs)

        'identifica il rango selezionato
        Dim start As Integer = Fg_Regions.Selection.r1 - 1

        ' Same header offset and clamping as for the points grid, applied to Regioni.
        Dim [end] As Integer = Fg_Regions.Selection.r2 - 1

        If start < 0 Then start = 0
        If [end] >= Regioni.Count Then [end] = Regioni.Count - 1

        'crea la lista delle regioni da eliminare
        Dim ListaRegioniDaEliminare As New List(Of Regione)

        ' The regions are collected as objects first and then removed by reference, because
        ' removing by index inside the loop would shift the later positions.
        If [end] - start + 1 > 0 Then
            For i As Integer = start To [end]
                ListaRegioniDaEliminare.Add(Regioni(i))
            Next
        End If
        'elimina tutte le regioni selezionate
        For Each reg In ListaRegioniDaEliminare
            Regioni.Remove(reg)
        Next
        'aggiorna grafica e griglie dati

        Me.DataToGrid()

        Me.Redraw(False)

    End Sub

#End Region

#Region "PLOT POINTS"

    Private Function CercaPuntoDivisione(x As Single, y As Single, tolleranza As Single) As PointF

        ' An existing point within tolerance wins over any projection onto a side.
        Dim idp As Integer = Form_ProgettoAutomatico.FindPoint(Me.Punti, x, y, tolleranza)
        If idp > -1 Then Return Me.Punti(idp)

        ' Otherwise the result is the projection onto the first region side found within
        ' tolerance; regions are checked in list order.
        Dim tmp As New PointF(x, y)
        For Each reg As Regione In Regioni
            Dim proiezione As Tuple(Of PointF, Integer, Integer) = CercaProiezione(reg, tmp, tolleranza)

            If proiezione Is Nothing Then Continue For

            Dim Proiezione2 As PointF = proiezione.Item1
            Dim vp1 As Integer = proiezione.Item2
            Dim vp2 As Integer = proiezione.Item3

            'se il punto è vicino a un lato
            If vp1 > -1 AndAlso vp2 > -1 Then
                Return Proiezione2
            End If
        Next
        ' wrongPoint is returned when nothing lies within tolerance, and callers compare against
        ' it.
        Return wrongPoint
    End Function

    Private Function CercaProiezione(r As Regione, puntoCorrente As PointF, tolleranza As Single) As Tuple(Of PointF, Integer, Integer)

        ' Walks each side from position i to position j; the last side closes the polygon by
        ' wrapping j back to 0.
        For i As Integer = 0 To r.IDPoints.Count - 1
            Dim j As Integer = i + 1
            If j = r.IDPoints.Count Then j = 0
            Dim dist As Single = DistanzaPuntoLinea(Punti(r.IDPoints(i)), Punti(r.IDPoints(j)), puntoCorrente)
            If dist < tolleranza Then
                Dim Proiezione As PointF = Me.CalcolaProiezione(Punti(r.IDPoints(i)), Punti(r.IDPoints(j)), puntoCorrente)
                ' Item2 and Item3 are positions inside IDPoints, not indices into Punti; for
                ' example, on a four-vertex region the closing side gives (projection, 3, 0).
                Return New Tuple(Of PointF, Integer, Integer)(Proiezione, i, j)
            End If
        Next
        Return Nothing

    End Function

    Public Function DistanzaPuntoLinea(LineA As PointF, LineB As PointF, P As PointF) As Single
        Dim dx As Single = LineB.X - LineA.X
        Dim dy As Single = LineB.Y - LineA.Y
        ' Coincident ends are handled here because CalcolaProiezione divides by the squared side
        ' length.
        If dx = 0 AndAlso dy = 0 Then
            Return CSng(Distanza(LineA.X, LineB.Y, P.X, P.Y))
        End If
        Dim Proiezione As PointF = CalcolaProiezione(LineA, LineB, P)
        Return CSng(Distanza(Proiezione.X, Proiezione.Y, P.X, P.Y))
    End Function

    Private Function CalcolaProiezione(lineA As PointF, lineB As PointF, p As PointF) As PointF
        Dim dx As Single = lineB.X - lineA.X
        Dim dy As Single = lineB.Y - lineA.Y
        ' t is the position of the foot of the perpendicular along A to B, where 0 is A and 1 is
        ' B.
        Dim t As Single = ((p.X - lineA.X) * dx + (p.Y - lineA.Y) * dy) / (dx * dx + dy * dy)
        ' Clamping keeps the result on the segment: for A(0,0), B(10,0) and P(15,3), t = 150/100 =
        ' 1.5, which is clamped to 1, giving (10,0).
        t = Math.Max(0.0F, Math.Min(1.0F, t))
        Return New PointF(lineA.X + t * dx, lineA.Y + t * dy)
    End Function

#End Region

    Private Sub DividiRegioni(p1 As PointF, p2 As PointF, tolleranza As Single)

        Try

            ' Each end is first snapped to an existing point; a snapped end is only accepted by
            ' regions whose vertex list contains that point.
            Dim IndiceP1 As Integer = Form_ProgettoAutomatico.FindPoint(Me.Punti, p1.X, p1.Y, tolleranza)
            Dim IndiceP2 As Integer = Form_ProgettoAutomatico.FindPoint(Me.Punti, p2.X, p2.Y, tolleranza)

            'True se il p1 corrisponde ad un punto inserito (vertice o intermedio)
            Dim TrovatoP1 As Boolean = IndiceP1 > -1
            Dim TrovatoP2 As Boolean = IndiceP2 > -1

            Dim Proiezione1 As PointF

            'determina tutte le regioni COMPRESE TRA p1 e p2
            For Each r As Regione In Me.Regioni

                Proiezione1 = wrongPoint
                Dim Proiezione2 As PointF = wrongPoint

                Dim VP3 As Integer = -1
                Dim VP4 As Integer = -1
                'identifica quando i punti sono contenuti nella regione
                'imposta i valori delle proiezioni su un vertice della regione se il punto è in comune con un vertice
                Dim VP1 As Integer = -1
                Dim VP2 As Integer = -1

                ' Integer.MaxValue marks a side position as satisfied by a vertex, so the check
                ' that both ends are found passes without a side.
                If TrovatoP1 Then
                    If Not r.IDPoints.Contains(IndiceP1) Then Continue For
                    Proiezione1 = Punti(IndiceP1)
                    VP1 = Integer.MaxValue
                    VP2 = Integer.MaxValue
                End If

                If TrovatoP2 Then
                    If Not r.IDPoints.Contains(IndiceP2) Then Continue For
                    Proiezione2 = Punti(IndiceP2)
                    VP3 = Integer.MaxValue
                    VP4 = Integer.MaxValue
                End If

                'cerca eventuali proiezioni del punto p1 sulla regione r 
                If Proiezione1.Equals(Me.wrongPoint) Then
                    ' An end that is not an existing point is projected onto the sides of the
                    ' current region, which gives its side positions.
                    Dim proiezione As Tuple(Of PointF, Integer, Integer) = CercaProiezione(r, p1, tolleranza)

                    If proiezione IsNot Nothing Then
                        Proiezione1 = proiezione.Item1
                        VP1 = proiezione.Item2
                        VP2 = proiezione.Item3
                    End If
                End If

                'cerca eventuali proiezioni del punto p2 sulla regione r 
                If Proiezione2.Equals(Me.wrongPoint) Then
                    Dim proiezione As Tuple(Of PointF, Integer, Integer) = CercaProiezione(r, p2, tolleranza)

                    If proiezione IsNot Nothing Then
                        Proiezione2 = proiezione.Item1
                        VP3 = proiezione.Item2
                        VP4 = proiezione.Item3
                    End If
                End If
                'se entrambe i limiti sono inclusi in qualche regione
                If VP1 > -1 AndAlso VP2 > -1 AndAlso VP3 > -1 AndAlso VP4 > -1 Then

                    Dim lista1 As New List(Of Integer)
                    Dim lista2 As New List(Of Integer)
                    Dim r1 As Regione
                    Dim r2 As Regione

                    ' Both ends are vertices: the region is cut along the chord between them.
                    If TrovatoP1 AndAlso TrovatoP2 Then

                        ' Consecutive positions share a side, and so do the first and the last (the
                        ' closing side), so there is nothing to cut.
                        If {1, r.IDPoints.Count - 1}.Contains(Math.Abs(Array.IndexOf(r.IDPoints, IndiceP1) - Array.IndexOf(r.IDPoints, IndiceP2))) Then
                            'i punti sono sullo stesso lato della regione. 
                            'if the points had been connected on a side no division should have been requested

                            Continue For

                        End If

                        ' After the swap IndiceP1 comes first in the vertex order. With positions
                        ' 0..5, and ends at 1 and 4, lista1 gets 0,1,4,5 and lista2 gets 1,2,3,4,
                        ' so both halves share the two cut vertices.
                        If Array.IndexOf(r.IDPoints, IndiceP1) > Array.IndexOf(r.IDPoints, IndiceP2) Then
                            Dim t As Integer = IndiceP2 : IndiceP2 = IndiceP1 : IndiceP1 = t
                        End If
                        'il secondo punto proiezione venga ora posto sempre con indice maggiore rispetto al primo se non lo è già

                        For i As Integer = 0 To Array.IndexOf(r.IDPoints, IndiceP1)
                            lista1.Add(r.IDPoints(i))
                        Next
                        For i As Integer = Array.IndexOf(r.IDPoints, IndiceP2) To r.IDPoints.Count - 1
                            lista1.Add(r.IDPoints(i))
                        Next

                        For i As Integer = Array.IndexOf(r.IDPoints, IndiceP1) To Array.IndexOf(r.IDPoints, IndiceP2)
                            lista2.Add(r.IDPoints(i))
                        Next

                    ElseIf TrovatoP1 Then
                        ' One end is a vertex and the other lies on a side; a False result means
                        ' the vertex is an end of that side, so there is nothing to cut.
                        If DivisioneVerticeEPunto(IndiceP1, VP3, VP4, Proiezione2, r, lista1, lista2) Then
                            GoTo Fine
                        Else
                            'i punti hanno proiezioni sullo stesso lato della regione. 

                            Continue For
                        End If
                    ElseIf TrovatoP2 Then

                        If DivisioneVerticeEPunto(IndiceP2, VP1, VP2, Proiezione1, r, lista1, lista2) Then

                            GoTo Fine
                        Else
                            'i punti hanno proiezioni sullo stesso lato della regione. 

                            Continue For
                        End If

                    Else
                        'i punti hanno proiezioni non in comune con punti inseriti
                        'sono contenuti sullo stesso lato?
                        Dim v() As Integer = {VP1, VP2}
                        ' Both ends project onto the same side, so the cut would run along it and
                        ' the region is skipped.
                        If v.Contains(VP3) AndAlso v.Contains(VP4) Then
                            Continue For
                        Else

                            ' The end on the earlier side is swapped into slot 1, so VP1 and VP2
                            ' come before VP3 and VP4 in the vertex order.
                            If VP3 < VP1 Then
                                Dim PT As PointF = Proiezione1
                                Dim v1 As Integer = VP1 : Dim v2 As Integer = VP2
                                Proiezione1 = Proiezione2 : VP1 = VP3 : VP2 = VP4
                                Proiezione2 = PT : VP3 = v1 : VP4 = v2
                            End If
                            '1 aggiungi i due punti proiezione alla lista dei punti
                            Punti.Add(Proiezione1)
                            Punti.Add(Proiezione2)
                            'creo le due regioni risultanti
                            For i As Integer = 0 To VP1
                                lista1.Add(r.IDPoints(i))
                            Next

                            ' The two new points were appended last, so Count-2 is Proiezione1 and
                            ' Count-1 is Proiezione2.
                            lista1.Add(Punti.Count - 2)
                            lista1.Add(Punti.Count - 1)

                            ' VP4 is 0 only on the closing side, where no vertices follow the
                            ' second new point; on a square with ends on sides 0-1 and 2-3, lista1
                            ' is id0,n1,n2,id3 and lista2 is n1,id1,id2,n2.
                            If VP4 <> 0 Then
                                For i As Integer = VP4 To r.IDPoints.Count - 1
                                    lista1.Add(r.IDPoints(i))
                                Next
                            End If

                            lista2.Add(Punti.Count - 2)
                            For i As Integer = VP2 To VP3
                                lista2.Add(r.IDPoints(i))
                            Next
                            lista2.Add(Punti.Count - 1)

                        End If

                    End If
Fine:
                    ' Both halves keep the material and hole flag of the region they replace.
                    r1 = New Regione(lista1.ToArray, r.IDMaterial, r.IsHole)
                    r2 = New Regione(lista2.ToArray, r.IDMaterial, r.IsHole)

                    Me.Tool = Tools.T_None

                    ' r is removed here but the loop below still reads its vertex list to locate
                    ' the cut sides.
                    Regioni.Remove(r)
                    Regioni.Add(r1)
                    Regioni.Add(r2)

                    ' Changes are collected first and applied after the loop, since Regioni is
                    ' being enumerated.
                    Dim ListRegToRemove As New List(Of Regione)
                    Dim ListRegToAdd As New List(Of Regione)
                    'individua le regioni interne da modificare (basta controllare i vertici)
                    For Each a As Regione In Regioni
                        If a IsNot r Then
                            ' The Not Trovato test must run first: when that end was snapped its
                            ' positions hold Integer.MaxValue and indexing with them would fail.
                            If Not TrovatoP1 AndAlso a.IDPoints.Contains(r.IDPoints(VP1)) AndAlso a.IDPoints.Contains(r.IDPoints(VP2)) Then
                                ListRegToRemove.Add(a)
                                Dim lista As New List(Of Integer)
                                lista.AddRange(a.IDPoints)
                                ' The new point goes between the two shared vertices; for a
                                ' neighbour [a,b,c,d] sharing the closing side d-a, min is 0 and
                                ' max is 3, so it is inserted at 0, which lies between d and a
                                ' cyclically.
                                Dim i As Integer = Math.Max(lista.IndexOf(r.IDPoints(VP2)), lista.IndexOf(r.IDPoints(VP1)))
                                If Math.Min(lista.IndexOf(r.IDPoints(VP2)), lista.IndexOf(r.IDPoints(VP1))) = 0 AndAlso i = lista.Count - 1 Then
                                    i = 0
                                End If

                                ' The projection is located by value, so the first equal entry in
                                ' Punti supplies the index.
                                lista.Insert(i, Punti.IndexOf(Proiezione1))
                                Dim tmp As New Regione(lista.ToArray, a.IDMaterial, a.IsHole)
                                ListRegToAdd.Add(tmp)
                            End If

                            ' The same insertion for the side cut by the second end; a neighbour
                            ' touching both cut sides is removed only once but gets one new region
                            ' per side.
                            If Not TrovatoP2 AndAlso a.IDPoints.Contains(r.IDPoints(VP3)) AndAlso a.IDPoints.Contains(r.IDPoints(VP4)) Then
                                If Not ListRegToRemove.Contains(a) Then ListRegToRemove.Add(a)
                                Dim lista As New List(Of Integer)
                                lista.AddRange(a.IDPoints)
                                Dim i As Integer = Math.Max(lista.IndexOf(r.IDPoints(VP4)), lista.IndexOf(r.IDPoints(VP3)))
                                If Math.Min(lista.IndexOf(r.IDPoints(VP4)), lista.IndexOf(r.IDPoints(VP3))) = 0 AndAlso i = lista.Count - 1 Then
                                    i = 0
                                End If

                                lista.Insert(i, Punti.IndexOf(Proiezione2))
                                Dim tmp As New Regione(lista.ToArray, a.IDMaterial, a.IsHole)
                                ListRegToAdd.Add(tmp)
                            End If
                        End If
                    Next

                    For Each rg As Regione In ListRegToRemove
                        Regioni.Remove(rg)
                    Next
                    For Each rg As Regione In ListRegToAdd
                        Regioni.Add(rg)
                    Next
                    Me.DataToGrid()

                    Me.Redraw(False)

                    ' Only the first region that qualifies is split on each call.
                    Exit Sub

                End If
            Next

            ' Reached when no region contained both ends.
            Canvas1.Invalidate()

        Catch ex As Exception
            ' Any exception is reported as a localized message with the formatted error, and the
            ' canvas is repainted.
            Dim msg As String = Lr(1687, df.sf(65771)) & Environment.NewLine & Environment.NewLine

            msg += FormattaErrore(ex)

            MessageBox.Show(msg, Lr(1011, df.sf(65883)), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Canvas1.Invalidate()

        End Try

    End Sub

    ''' <summary>
    ''' indice1 is a Punti index of the snapped end; pprec2 and pseg2 are the positions of the side
    ''' on which the other end Proj2 projects.
    ''' </summary>
    Private Function DivisioneVerticeEPunto(indice1 As Integer, pprec2 As Integer, pseg2 As Integer, Proj2 As PointF, r As Regione, lista1 As List(Of Integer), lista2 As List(Of Integer)) As Boolean
        Dim k As Integer = Array.IndexOf(r.IDPoints, indice1)
        ' The vertex lies at an end of the target side, so the cut would follow an existing side
        ' and the region is left unchanged.
        If k = pprec2 OrElse k = pseg2 Then Return False
        ' The projection is appended to Punti before the lists are built, so Count-1 refers to it
        ' in both branches.
        Punti.Add(Proj2)
        ' The vertex comes before the side: for positions 0..5 with k=1 and side 3-4, lista1 is
        ' 0,1,new,4,5 and lista2 is 1,2,3,new.
        If k < pprec2 Then
            For i As Integer = 0 To k
                lista1.Add(r.IDPoints(i))
            Next
            lista1.Add(Punti.Count - 1)
            ' On the closing edge pseg2 is 0: nothing follows the new point.
            If pseg2 <> 0 Then
                For i As Integer = pseg2 To r.IDPoints.Count - 1
                    lista1.Add(r.IDPoints(i))
                Next
            End If
            For i As Integer = k To pprec2
                lista2.Add(r.IDPoints(i))
            Next
            lista2.Add(Punti.Count - 1)
        Else
            ' The vertex comes after the side: with k=4 and side 1-2, lista1 is 0,1,new,4,5 and
            ' lista2 is new,2,3,4.
            For i As Integer = 0 To pprec2
                lista1.Add(r.IDPoints(i))
            Next
            lista1.Add(Punti.Count - 1)

            For i As Integer = k To r.IDPoints.Count - 1
                lista1.Add(r.IDPoints(i))
            Next
            lista2.Add(Punti.Count - 1)

            For i As Integer = pseg2 To k
                lista2.Add(r.IDPoints(i))
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Me.Tool is reset to T_None after points are deleted and after a region is split.
    ''' </summary>
    Friend Enum Tools
        T_None = 0
        T_Punto = 1
        T_Poligono = 2
        T_Circonferenza = 3
        T_Distanza = 4
        T_TraslaImmagine = 5
        T_CancellaPunti = 6
        T_DividiPoligono = 7
    End Enum

End Class
