' Draws analysis results on the active CAD document: labelled squares at monitored nodes, the
' continuum mesh as material-coloured polygons or as outlines, and the liner, geosynthetic and
' bolt items as displaced lines. The stage being shown is found by matching testoFase against a
' text built from a fixed prefix plus a stage number. That stage number sets the column offset
' into the displacement grids, and in the mesh routines it also picks which regions are drawn.
' Each displaced point is a node coordinate plus the grid value times 0.01 times a scale factor.
' The wrappers pass PlotResult_ScalaMeshDeformata times 10000 and the drawing routines divide it
' back, so the plotted offset uses the plain scale option.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
Imports Dormeto.xDirectCad
Imports Dormeto.xDirectCad.DormeToCad
Imports DalroDex.DaltaBex

Partial Public Class DisegnoRisultati

#Region "Funzioni Disegno Risultati"

    ''' <summary>
    ''' Disegna i nodi monitorizzati
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisegnaNodimonitorizzati()

        ' Daree only chooses between two square sizes; while it is False the half-side is half of
        ' DimensionePunti.
        Dim raggio As Single, Daree As Boolean
        If MonitorisedNodes Is Nothing = False Then

            ' Reads entries from index 1 onward, and each entry is a node number used as an index
            ' into G_Nodes.
            For i As Integer = 1 To MonitorisedNodes.Count - 1

                raggio = opzioniDisegno.DimensionePunti
                ' Worked example: DimensionePunti 0.2 with Daree False gives raggio 0.1, so the
                ' square spans node.x±0.1 and node.Y±0.1.
                raggio *= If(Daree = True, 0.75!, 0.5!)
                ' The polygon corners go counter-clockwise from the lower left: (x−r,y−r),
                ' (x+r,y−r), (x+r,y+r), (x−r,y+r).
                Dim nd = G_Nodes(MonitorisedNodes(i))
                ' Disegno Nodo monitorizzato
                cad.ActiveDocument.dwPolyGon(New Double() {nd.x - raggio, nd.x + raggio, nd.x + raggio, nd.x - raggio},
                                             New Double() {nd.Y - raggio, nd.Y - raggio, nd.Y + raggio, nd.Y + raggio},
                                             4, Color.Black, opzioniDisegno.ColoreNodimonitorizzati, "")
                ' The label is the prefix text followed by the node number, first anchored at the
                ' node's x and at the bottom edge of the square.
                Dim t = cad.ActiveDocument.dwPrint(sf(7048) & MonitorisedNodes(i).ToString, nd.x, nd.Y - raggio, opzioniDisegno.AltezzaTesti, 0.0F, Color.Black)
                ' Moves the insertion point left by half the text width so the label is centred
                ' horizontally on the node.
                t.insertPoint.x -= (cad.ActiveDocument.TextWidth(t.Text, opzioniDisegno.AltezzaTesti) * 0.5R)
                ' Moves the label down by one text height so it sits below the square instead of
                ' overlapping it.
                t.insertPoint.y -= (cad.ActiveDocument.TextHeight(opzioniDisegno.AltezzaTesti))
            Next

        End If
    End Sub

    ''' <summary>
    ''' Disegna la mesh deformata ed il colore indica la fase.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeformedColoured()
        ' The undeformed mesh is drawn first with fill style 7, so that the deformed mesh drawn
        ' next lies on top of it.
        DisegnaDeformataColorata(0.0R, 7)
        ' Passing the scale times 10000 means vd inside DisegnaDeformataColorata comes back to the
        ' plain scale option.
        DisegnaDeformataColorata(opzDis().PlotResult_ScalaMeshDeformata * 10000.0F, 0)
    End Sub

    ''' <summary>
    ''' Disegna la mesh indeformata colorata secondo la fase.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UndeformedColoured()
        ' A factor of 0 makes vd 0, so every vertex stays at its original node coordinate.
        DisegnaDeformataColorata(0D, 0)
    End Sub

    ''' <summary>
    ''' Disegna la mesh deformata con spostamenti custom. 
    ''' Questi spostamenti vengono utilizzati nella finestra 'Animazione rivoluzionaria'
    ''' </summary>
    ''' <param name="spostamentiCustom"></param>
    ''' <remarks></remarks>
    Public Sub DisegnaDeformataCustom(spostamentiCustom As PointF())
        ' The custom displacements replace the grid values but get the same 0.01 multiplier and
        ' the same scale as the grid path.
        DisegnaDeformataColorata(opzDis().PlotResult_ScalaMeshDeformata * 10000.0F, 0, spostamentiCustom)
    End Sub


    ''' <summary>
    ''' Disegna la mesh deformata con il fattore di scala scelta dall'utente. Il colore indica la fase.
    ''' </summary>
    ''' <param name="FactorDeformata"></param>
    ''' <param name="FillStyle"></param>
    ''' <remarks></remarks>
    Private Sub DisegnaDeformataColorata(ByRef FactorDeformata As Double, ByRef FillStyle As Integer, Optional spostamentiCustom As PointF() = Nothing)

        Dim kk As Short
        Dim i As Integer, j As Integer, jj As Short
        Dim X1 As Double, y1 As Double, x2 As Double, y2 As Double
        Dim x3 As Double, y3 As Double, x4 As Double, y4 As Double
        Dim xt As Double, yt As Double, x2t As Double, y2t As Double
        Dim x3t As Double, y3t As Double, x4t As Double, y4t As Double, y4_vd As Double, x4_vd As Double
        Dim xx2, xx3, xx4 As Double, yy2, yy3, yy4 As Double
        Dim xp4 As Double, yp4 As Double, Xx As Double, Yy As Double
        Dim tmpColor As String
        Dim help_Renamed As String
        Dim ConsideraElementoo As Boolean
        Dim rettang As Boolean
        Dim Regioni() As Short
        Dim Co_Ro As Short
        Dim vd As Double
        Dim Stagee As Short
        Dim xs, ys, CoordinatePrisma, CoordinateQuad As Object
        ' The stage text is copied once, and every stage comparison below uses this copy.
        help_Renamed = testoFase

        ' With Resume Next in force, a failing grid read or index leaves the previous x2/y2 values
        ' in place, and drawing continues.
        On Error Resume Next

        ' Example: scale 2 gives FactorDeformata 20000 and vd 2; a grid value of 5 becomes x2 =
        ' 0.05, so the vertex is drawn at node.x + 0.1.
        vd = FactorDeformata / 10000.0R

        ' Finds the stage whose text matches, then gathers into Regioni the region numbers that
        ' the stage flags with the marker text. Regioni is filled from index 1.
        For i = 1 To UBound(G_StageConstruction)

            If help_Renamed = sf(7414) & i Then
                Stagee = i
                kk = 0
                For j = 1 To NoRegions
                    If G_StageConstruction(i).Region(j) = sf(7403) Then
                        kk = kk + 1
                        ' ReDim Preserve grows Regioni one slot at a time and keeps earlier
                        ' entries; slot 0 is never filled.
                        ReDim Preserve Regioni(kk)
                        Regioni(kk) = j
                    End If
                Next
            End If
        Next

        ' For the null-phase text the region filter is skipped and every element is drawn.
        ' Otherwise an element is drawn only if its RegionType appears in Regioni.
        For i = 1 To NrElemente
            If help_Renamed = sf(7298) Then 'SI STA VISUALIZZANDO IL RISULTATO DELLA FASE NULLA
            Else
                ConsideraElementoo = False

                rettang = True
                Dim ub As Short
                ' If no stage matched, Regioni was never allocated and UBound raises an error. The
                ' handler at L0 then clears rettang, so the element is left out.
                On Error GoTo L0
                ub = UBound(Regioni)
                GoTo 1
L0:
                rettang = False
                ' Resume Next returns to the statement after the UBound call, which is the jump to
                ' label 1.
                Resume Next
1:
                If rettang = True Then
                    ' Stops at the first matching region, so ConsideraElementoo ends True only on
                    ' a match.
                    For jj = 1 To UBound(Regioni)
                        If G_Elements(i).RegionType = Regioni(jj) Then
                            ConsideraElementoo = True
                            Exit For
                        Else
                            ConsideraElementoo = False
                        End If
                    Next jj
                End If
                ' rettang is reset so that the next element starts the allocation test afresh.
                rettang = True

                If ConsideraElementoo = False Then
                    GoTo continua
                End If
            End If

            ' The material colour is stored as text and is turned into an integer with Val when
            ' the polygon is drawn.
            tmpColor = G_Material(G_Elements(i).MaterialType).color
            ' Each stage takes two grid columns: stage 1 reads columns 1–2, and stage 3 reads
            ' columns 5–6 (Co_Ro 4). Grid rows are node number + 1.
            Co_Ro = 2 * Stagee - 2

            ' Goes back to Resume Next, because the L0 handler set earlier would otherwise catch
            ' errors in the drawing code.
            On Error Resume Next

            If spostamentiCustom Is Nothing = True Then
                ' The grid is read only when it has a row for this node and enough columns for the
                ' stage.
                If frm_Displacements_VSFlexGrid1.GetLength(0) > G_Elements(i).Nodes(1) + 1 AndAlso frm_Displacements_VSFlexGrid1.GetLength(1) > 1 + Co_Ro Then
                    x2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(1) + 1, 1 + Co_Ro)) * 0.01R
                    y2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(1) + 1, 2 + Co_Ro)) * 0.01R
                End If
            Else
                ' spostamentiCustom is indexed directly by node number, with no +1 row offset.
                x2 = spostamentiCustom(G_Elements(i).Nodes(1)).X * 0.01R
                y2 = spostamentiCustom(G_Elements(i).Nodes(1)).Y * 0.01R
            End If

            ' These values are the node coordinate times 1000 plus the displacement times the full
            ' factor, and they are passed to SchimbaCoordonate.
            x2t = G_Nodes(G_Elements(i).Nodes(1)).x * 1000.0R + (x2 * FactorDeformata)
            y2t = G_Nodes(G_Elements(i).Nodes(1)).Y * 1000.0R + (y2 * FactorDeformata)

            ' The drawn vertex for node 1 is the original coordinate plus the displacement times
            ' vd.
            x4_vd = G_Nodes(G_Elements(i).Nodes(1)).x + (x2 * vd)
            y4_vd = G_Nodes(G_Elements(i).Nodes(1)).Y + (y2 * vd)

            If spostamentiCustom Is Nothing = True Then
                If frm_Displacements_VSFlexGrid1.GetLength(0) > G_Elements(i).Nodes(2) + 1 AndAlso frm_Displacements_VSFlexGrid1.GetLength(1) > 1 + Co_Ro Then
                    x2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(2) + 1, 1 + Co_Ro)) * 0.01R
                    y2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(2) + 1, 2 + Co_Ro)) * 0.01R
                End If
            Else
                x2 = spostamentiCustom(G_Elements(i).Nodes(2)).X * 0.01R
                y2 = spostamentiCustom(G_Elements(i).Nodes(2)).Y * 0.01R
            End If

            x3t = G_Nodes(G_Elements(i).Nodes(2)).x * 1000.0R + (x2 * FactorDeformata)
            y3t = G_Nodes(G_Elements(i).Nodes(2)).Y * 1000.0R + (y2 * FactorDeformata)

            ' Node 2's drawn vertex goes into x4/y4, which feed ys below.
            x4 = G_Nodes(G_Elements(i).Nodes(2)).x + (x2 * vd)
            y4 = G_Nodes(G_Elements(i).Nodes(2)).Y + (y2 * vd)

            If spostamentiCustom Is Nothing = True Then
                If frm_Displacements_VSFlexGrid1.GetLength(0) > G_Elements(i).Nodes(3) + 1 AndAlso frm_Displacements_VSFlexGrid1.GetLength(1) > 1 + Co_Ro Then
                    x2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(3) + 1, 1 + Co_Ro)) * 0.01R
                    y2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(3) + 1, 2 + Co_Ro)) * 0.01R
                End If
            Else
                x2 = spostamentiCustom(G_Elements(i).Nodes(3)).X * 0.01R
                y2 = spostamentiCustom(G_Elements(i).Nodes(3)).Y * 0.01R
            End If


            x4t = G_Nodes(G_Elements(i).Nodes(3)).x * 1000.0R + (x2 * FactorDeformata)
            y4t = G_Nodes(G_Elements(i).Nodes(3)).Y * 1000.0R + (y2 * FactorDeformata)

            ' Node 3's drawn vertex goes into xx4/yy4, which feed CoordinatePrisma below.
            xx4 = G_Nodes(G_Elements(i).Nodes(3)).x + (x2 * vd)
            yy4 = G_Nodes(G_Elements(i).Nodes(3)).Y + (y2 * vd)

            ' The polygon vertex pairs are in node order: xs is node 1, ys is node 2, and
            ' CoordinatePrisma is node 3.
            xs = New Object() {x4_vd, y4_vd}
            ys = New Object() {x4, y4}
            CoordinatePrisma = New Object() {xx4, yy4}

            ' For element types 3 and 4, the fourth node reads the stage grid directly, with no
            ' size test, unless spostamentiCustom is given.
            If ElementType = 3 Or ElementType = 4 Then

                ' Node 4 comes from the custom array if one was given, and otherwise from the
                ' stage's grid columns.
                If spostamentiCustom Is Nothing = True Then
                    x2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(4) + 1, 1 + Co_Ro)) * 0.01R
                    y2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(4) + 1, 2 + Co_Ro)) * 0.01R
                Else
                    x2 = spostamentiCustom(G_Elements(i).Nodes(4)).X * 0.01R
                    y2 = spostamentiCustom(G_Elements(i).Nodes(4)).Y * 0.01R
                End If

                x3 = G_Nodes(G_Elements(i).Nodes(4)).x * 1000.0R + (x2 * FactorDeformata)
                y3 = G_Nodes(G_Elements(i).Nodes(4)).Y * 1000.0R + (y2 * FactorDeformata)

                ' Node 4's drawn vertex becomes the fourth polygon vertex.
                xx3 = G_Nodes(G_Elements(i).Nodes(4)).x + (x2 * vd)
                yy3 = G_Nodes(G_Elements(i).Nodes(4)).Y + (y2 * vd)


                CoordinateQuad = New Object() {xx3, yy3}

                SchimbaCoordonate(x3, y3, xt, yt, Xx, Yy)

            End If
            SchimbaCoordonate(x2t, y2t, X1, y1, Xx, Yy)
            SchimbaCoordonate(x3t, y3t, xx2, yy2, Xx, Yy)
            SchimbaCoordonate(x4t, y4t, xp4, yp4, Xx, Yy)

            ' ElementType 3 and 4 are four-node shapes (LG 4 in DisegnaDeformataVuota); 1 and 2
            ' use three nodes.
            If ElementType = 3 Or ElementType = 4 Then
                ' FillStyle is passed through unchanged, and the material colour text is converted
                ' with Val then CInt.
                VDDrawPolygon(cad.ActiveDocument, New Object() {xs, ys, CoordinatePrisma, CoordinateQuad}, CInt(Val(tmpColor)), CShort(FillStyle), Nothing, True)
            Else
                VDDrawPolygon(cad.ActiveDocument, New Object() {xs, ys, CoordinatePrisma}, CInt(Val(tmpColor)), CShort(FillStyle), Nothing, True)
            End If
continua:
        Next


    End Sub


    ''' <summary>
    ''' Draws liners, geosynthetics, bolt segments and bolt elements as lines between their two
    ''' displaced end points. Points are shifted by factorDeformata_vd, and each family reads its
    ''' own results grid.
    ''' </summary>
    Private Sub DisegnaElementi(ByVal factorDeformata As Double, ByVal factorDeformata_vd As Double)

        Dim ConsideraElementoo As Boolean
        Dim Co_Ro As Integer
        Dim nde(4) As PointF
        Dim ndele(4) As Point
        Dim n As Integer, colore As Integer
        Dim cambiato As Boolean
        Dim Stagee As Integer
        Dim X1 As Double, y1 As Double
        Dim x3 As Double, y3 As Double, x4 As Double, y4 As Double
        Dim xt As Double, yt As Double, x2t As Double, y2t As Double
        Dim x3t As Double, y3t As Double, x4t As Double, y4t As Double
        Dim Xx As Double, Yy As Double
        Dim vprime As Short

        'FACCIO IL SET DEI PUNTI PER I DISEGNI NEL DC7
        n = 1
        cambiato = False

        ' If no stage text matches, Stagee stays 0, and the filters below then accept every item
        ' whatever its Stage.
        Stagee = 0
        For i As Integer = 1 To UBound(G_StageConstruction)
            If testoFase = sf(5918) & i Then
                Stagee = i
            End If
        Next

        ' Liner elements are drawn if they are built at or before the shown stage.
        For i As Integer = 1 To UBound(G_LinerElements)

            If G_LinerElements(i).Stage <= Stagee Or Stagee = 0 Then
                ConsideraElementoo = True
            Else
                ConsideraElementoo = False
            End If


            If ConsideraElementoo = True Then

                ' Liner grids use six columns per stage. Stage 2 gives Co_Ro 6, so node 1 reads
                ' columns 7–8 and node 2 reads columns 10–11.
                Co_Ro = (6 * Stagee) - 6
                ' The colour changes only for items with a material; an item whose MaterialType is
                ' 0 keeps the previous item's colour.
                If G_LinerElements(i).MaterialType <> 0 And n = 1 Then
                    colore = G_BeamMaterial(G_LinerElements(i).MaterialType).color
                End If

                On Error Resume Next

                ' Liner grid rows are the liner element index + 1, and the two end points share
                ' the same row.
                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid3, Object(,))(i + 1, 1 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid3, Object(,))(i + 1, 2 + Co_Ro)) * 0.01R

                x3t = G_LinerNodes(G_LinerElements(i).LNodes(1)).x * 1000.0R + (X1 * factorDeformata)
                y3t = G_LinerNodes(G_LinerElements(i).LNodes(1)).Y * 1000.0R + (y1 * factorDeformata)

                ' The line is drawn from these _vd points; the *1000 values feed only
                ' SchimbaCoordonate.
                x3 = G_LinerNodes(G_LinerElements(i).LNodes(1)).x + (X1 * factorDeformata_vd)
                y3 = G_LinerNodes(G_LinerElements(i).LNodes(1)).Y + (y1 * factorDeformata_vd)

                ' The second end point reads columns 4 and 5 of the stage block.
                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid3, Object(,))(i + 1, 4 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid3, Object(,))(i + 1, 5 + Co_Ro)) * 0.01R

                x4t = G_LinerNodes(G_LinerElements(i).LNodes(2)).x * 1000.0R + (X1 * factorDeformata)
                y4t = G_LinerNodes(G_LinerElements(i).LNodes(2)).Y * 1000.0R + (y1 * factorDeformata)


                x4 = G_LinerNodes(G_LinerElements(i).LNodes(2)).x + (X1 * factorDeformata_vd)
                y4 = G_LinerNodes(G_LinerElements(i).LNodes(2)).Y + (y1 * factorDeformata_vd)


                SchimbaCoordonate(x3t, y3t, xt, yt, Xx, Yy)
                SchimbaCoordonate(x4t, y4t, x2t, y2t, Xx, Yy)

                nde(1).X = xt
                nde(1).Y = yt
                nde(2).X = x2t
                nde(2).Y = y2t

                ' Disegno deformata barre liner

                cad.ActiveDocument.dwLine(x3,
                                           y3,
                                           x4,
                                           y4,
                                           ColorTranslator.FromOle(colore), DashStyle.Solid)

                ' Each end point gets a circle of radius DimensionePunti, outlined in black and
                ' filled with the material colour.
                cad.ActiveDocument.dwCircle(x3, y3, opzioniDisegno.DimensionePunti, Color.Black, ColorTranslator.FromOle(colore))
                cad.ActiveDocument.dwCircle(x4, y4, opzioniDisegno.DimensionePunti, Color.Black, ColorTranslator.FromOle(colore))


            End If
        Next


        ' Geosynthetics use the shared G_Nodes table for their end points, unlike liners, which
        ' use G_LinerNodes.
        For i As Integer = 1 To UBound(G_Geosynthetics)

            If G_Geosynthetics(i).Stage <= Stagee Or Stagee = 0 Then
                ConsideraElementoo = True
            Else
                ConsideraElementoo = False
            End If


            If ConsideraElementoo = True Then

                ' Four columns per stage: columns 1–2 for the first end and 3–4 for the second.
                Co_Ro = (4 * Stagee) - 4

                If G_Geosynthetics(i).MaterialType <> 0 And n = 1 Then
                    colore = G_BeamMaterial(G_Geosynthetics(i).MaterialType).color
                End If
                ' Geosynthetic grid rows are the geosynthetic index + 1.
                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid5, Object(,))(i + 1, 1 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid5, Object(,))(i + 1, 2 + Co_Ro)) * 0.01R

                x3t = G_Nodes(G_Geosynthetics(i).Nodes(1)).x * 1000.0R + (X1 * factorDeformata)
                y3t = G_Nodes(G_Geosynthetics(i).Nodes(1)).Y * 1000.0R + (y1 * factorDeformata)

                x3 = G_Nodes(G_Geosynthetics(i).Nodes(1)).x + (X1 * factorDeformata_vd)
                y3 = G_Nodes(G_Geosynthetics(i).Nodes(1)).Y + (y1 * factorDeformata_vd)


                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid5, Object(,))(i + 1, 3 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid5, Object(,))(i + 1, 4 + Co_Ro)) * 0.01R

                x4t = G_Nodes(G_Geosynthetics(i).Nodes(2)).x * 1000.0R + (X1 * factorDeformata)
                y4t = G_Nodes(G_Geosynthetics(i).Nodes(2)).Y * 1000.0R + (y1 * factorDeformata)


                x4 = G_Nodes(G_Geosynthetics(i).Nodes(2)).x + (X1 * factorDeformata_vd)
                y4 = G_Nodes(G_Geosynthetics(i).Nodes(2)).Y + (y1 * factorDeformata_vd)

                SchimbaCoordonate(x3t, y3t, xt, yt, Xx, Yy)
                SchimbaCoordonate(x4t, y4t, x2t, y2t, Xx, Yy)

                nde(1).X = xt
                nde(1).Y = yt
                nde(2).X = x2t
                nde(2).Y = y2t

                cad.ActiveDocument.dwLine(x3,
                                          y3,
                                          x4,
                                          y4,
                                          ColorTranslator.FromOle(colore), DashStyle.Solid)


                cad.ActiveDocument.dwCircle(x3, y3, opzioniDisegno.DimensionePunti, Color.Black, ColorTranslator.FromOle(colore))
                cad.ActiveDocument.dwCircle(x4, y4, opzioniDisegno.DimensionePunti, Color.Black, ColorTranslator.FromOle(colore))
            End If
        Next


        ' Bolt segments take their end points from the segment's own X1/Y1 and x2/y2 fields, not
        ' from a node table.
        For i As Integer = 1 To UBound(G_BoltSegments)

            If G_BoltSegments(i).Stage <= Stagee Or Stagee = 0 Then
                ConsideraElementoo = True
            Else
                ConsideraElementoo = False
            End If


            If ConsideraElementoo = True Then

                ' Six columns per stage, as for liners: the end points read columns 1–2 and 4–5 of
                ' the block.
                Co_Ro = (6 * Stagee) - 6

                If G_BoltSegments(i).MaterialType <> 0 And n = 1 Then
                    colore = G_BeamMaterial(G_BoltSegments(i).MaterialType).color
                End If

                On Error Resume Next

                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid4, Object(,))(i + 1, 1 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid4, Object(,))(i + 1, 2 + Co_Ro)) * 0.01R

                x3t = G_BoltSegments(i).X1 * 1000.0R + (X1 * factorDeformata)
                y3t = G_BoltSegments(i).Y1 * 1000.0R + (y1 * factorDeformata)

                x3 = G_BoltSegments(i).X1 + (X1 * factorDeformata_vd)
                y3 = G_BoltSegments(i).Y1 + (y1 * factorDeformata_vd)

                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid4, Object(,))(i + 1, 4 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid4, Object(,))(i + 1, 5 + Co_Ro)) * 0.01R

                x4t = G_BoltSegments(i).x2 * 1000.0R + (X1 * factorDeformata)
                y4t = G_BoltSegments(i).y2 * 1000.0R + (y1 * factorDeformata)

                x4 = G_BoltSegments(i).x2 + (X1 * factorDeformata_vd)
                y4 = G_BoltSegments(i).y2 + (y1 * factorDeformata_vd)


                SchimbaCoordonate(x3t, y3t, xt, yt, Xx, Yy)
                SchimbaCoordonate(x4t, y4t, x2t, y2t, Xx, Yy)

                nde(1).X = xt
                nde(1).Y = yt
                nde(2).X = x2t
                nde(2).Y = y2t

                ' Bolt segments are drawn as a line only; no end-point circles are added.
                cad.ActiveDocument.dwLine(x3,
                                          y3,
                                          x4,
                                          y4,
                                          ColorTranslator.FromOle(colore), DashStyle.Solid)

            End If


        Next

        ' vprime counts only the bolt elements that pass both filters, and it is the grid row
        ' index for Frm_Displacements_VSFlexGrid6.
        vprime = 0

        For i As Integer = 1 To UBound(G_BoltElements)

            If G_BoltElements(i).Stage <= Stagee Or Stagee = 0 Then
                ConsideraElementoo = True
            Else
                ConsideraElementoo = False
            End If


            ' Only bolt elements whose ModelType equals the marker text are drawn and counted.
            ' Skipped elements do not use up a grid row.
            If ConsideraElementoo = True And G_BoltElements(i).ModelType = sf(5186) Then

                vprime = vprime + 1
                Co_Ro = 4 * Stagee - 4

                If G_BoltElements(i).MaterialType <> 0 And n = 1 Then
                    colore = G_BeamMaterial(G_BoltElements(i).MaterialType).color
                End If

                On Error Resume Next

                ' The row is vprime + 1, so the third matching bolt element reads row 4 whatever
                ' its index i.
                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid6, Object(,))(vprime + 1, 1 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid6, Object(,))(vprime + 1, 2 + Co_Ro)) * 0.01R
                ' The base coordinate is read first so that the drawn point can be built from it
                ' before x3t is overwritten with the *1000 value.
                x3t = G_BoltElements(i).x(1)
                y3t = G_BoltElements(i).Y(1)
                x3 = x3t + (X1 * factorDeformata_vd)
                y3 = y3t + (y1 * factorDeformata_vd)
                x3t = x3t * 1000.0R + (X1 * factorDeformata)
                y3t = y3t * 1000.0R + (y1 * factorDeformata)
                X1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid6, Object(,))(vprime + 1, 3 + Co_Ro)) * 0.01R
                y1 = ValR(CType(Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid6, Object(,))(vprime + 1, 4 + Co_Ro)) * 0.01R
                x4t = G_BoltElements(i).x(2)
                y4t = G_BoltElements(i).Y(2)
                x4 = x4t + (X1 * factorDeformata_vd)
                y4 = y4t + (y1 * factorDeformata_vd)
                x4t = x4t * 1000.0R + (X1 * factorDeformata)
                y4t = y4t * 1000.0R + (y1 * factorDeformata)
                SchimbaCoordonate(x3t, y3t, xt, yt, Xx, Yy)
                SchimbaCoordonate(x4t, y4t, x2t, y2t, Xx, Yy)

                nde(1).X = xt
                nde(1).Y = yt
                nde(2).X = x2t
                nde(2).Y = y2t

                cad.ActiveDocument.dwLine(x3,
                                          y3,
                                          x4,
                                          y4,
                                          ColorTranslator.FromOle(colore), DashStyle.Solid)

                ' Bolt elements get end-point circles, like liners and geosynthetics.
                cad.ActiveDocument.dwCircle(x3, y3, opzioniDisegno.DimensionePunti, Color.Black, ColorTranslator.FromOle(colore))
                cad.ActiveDocument.dwCircle(x4, y4, opzioniDisegno.DimensionePunti, Color.Black, ColorTranslator.FromOle(colore))

            End If
        Next


    End Sub

    ''' <summary>
    ''' Disegna la mesh deformata.
    ''' Viene chiamata quando l'utente sceglie dal Ribbon 
    ''' il pulsante Deformata
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DeformedNormal()
        ' Passing 2 runs both passes of DisegnaDeformataVuota: the black undeformed outline, then
        ' the blue deformed outline.
        DisegnaDeformataVuota(2)
    End Sub

    ''' <summary>
    ''' Disegna la mesh indeformata.
    ''' Viene chiamata quando l'utente sceglie dal Ribbon 
    ''' il pulsante Indeformata.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UndeformedNormal()
        ' Passing 1 runs only the first pass, so only the black undeformed outline is drawn.
        DisegnaDeformataVuota(1)
    End Sub

    '''<summary>
    ''' Disegna la mesh indeformata ed eventualmente la mesh deformata.
    '''</summary>
    '''<param name="frm_DeformedShape_HScroll1_Value">Disegna la mesh deformata
    ''' = 2 
    ''' oppure la mesh indeformata con = 1</param>
    '''<remarks></remarks>
    Private Sub DisegnaDeformataVuota(ByVal frm_DeformedShape_HScroll1_Value As Integer)

        Dim pl() As Short
        Dim Co_Ro As Short, v As Short
        Dim j As Integer, i As Integer, jj As Short
        Dim x2 As Double, y2 As Double
        Dim x3 As Double, y3 As Double
        Dim help_Renamed As String
        Dim ConsideraElementoo As Boolean
        Dim cord(,) As Double, cord2(,) As Double, Xx As Single, Yy As Single
        Dim Stagee As Short

        ' The shown stage is matched against this text, using prefix sf(3409) and a stage number.
        help_Renamed = testoFase

        Dim sskk() As Short

        ConsideraElementoo = False

        On Error Resume Next

        ReDim sskk(UBound(G_StageConstruction))

        For i = 1 To UBound(G_StageConstruction)

            ' Fills pl from index 1 with the region numbers that the matched stage flags with the
            ' marker text sf(3449).
            If help_Renamed = sf(3409) & i Then

                Stagee = i
                v = 0
                For j = 1 To NoRegions
                    If G_StageConstruction(i).Region(j) = sf(3449) Then
                        v = v + 1
                        ReDim Preserve pl(v)
                        pl(v) = j
                    End If
                Next
            End If

        Next

        ' Two grid columns per stage, as in DisegnaDeformataColorata: stage 2 reads columns 3–4.
        Co_Ro = (2 * Stagee) - 2

        Dim LG As Short
        ' VisNodes feeds the *1000 coordinates, while aggiuma_vd is the scale applied to the drawn
        ' outline. A grid value of 5 with scale 2 moves the point by 0.1.
        Dim VisNodes As Double = opzDis().PlotResult_ScalaMeshDeformata * 10000.0F
        Dim aggiuma_vd As Double = opzDis().PlotResult_ScalaMeshDeformata

        ' LG is the node count per element, 3 for types 1–2 and 4 for types 3–4. The cord arrays
        ' are sized so nodes 1..LG fit.
        Select Case ElementType
            Case 1
                LG = 3
                ReDim cord(LG, 2)
                ReDim cord2(LG, 2)
            Case 2
                LG = 3
                ReDim cord(LG, 2)
                ReDim cord2(LG, 2)
            Case 3
                LG = 4
                ReDim cord(LG, 2)
                ReDim cord2(LG, 2)
            Case 4
                LG = 4
                ReDim cord(LG, 2)
                ReDim cord2(LG, 2)
        End Select

        ' The pass number selects the shape: pass 1 uses zero displacement, and pass 2 uses the
        ' stage's grid.
        For nextDeformedShape As Short = 1 To CShort(frm_DeformedShape_HScroll1_Value)

            For i = 1 To NrElemente

                ' The element is kept only if its RegionType is one of the regions collected in
                ' pl.
                For jj = 1 To UBound(pl)
                    If G_Elements(i).RegionType = pl(jj) Then
                        ConsideraElementoo = True
                        Exit For
                    Else
                        ConsideraElementoo = False
                    End If
                Next

                If ConsideraElementoo = False Then
                    GoTo continua
                End If


                For j = 1 To LG

                    ' In the first pass every node keeps its original position, giving the
                    ' undeformed outline.
                    If nextDeformedShape = 1 Then
                        x2 = 0
                        y2 = 0
                    Else
                        ' If the grid has no row for the node or too few columns, the node is
                        ' drawn undisplaced.
                        If frm_Displacements_VSFlexGrid1.GetLength(0) > G_Elements(i).Nodes(j) + 1 AndAlso frm_Displacements_VSFlexGrid1.GetLength(1) > 1 + Co_Ro Then
                            x2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(j) + 1, 1 + Co_Ro)) * 0.01R
                            y2 = ValR(frm_Displacements_VSFlexGrid1(G_Elements(i).Nodes(j) + 1, 2 + Co_Ro)) * 0.01R
                        Else
                            x2 = 0
                            y2 = 0
                        End If
                    End If

                    x3 = G_Nodes(G_Elements(i).Nodes(j)).x * 1000.0R + (x2 * VisNodes)
                    y3 = G_Nodes(G_Elements(i).Nodes(j)).Y * 1000.0R + (y2 * VisNodes)
                    SchimbaCoordonate(x3, y3, cord(j, 1), cord(j, 2), Xx, Yy)
                    ' cord2 holds the points that are actually drawn: the node coordinate plus the
                    ' displacement times aggiuma_vd.
                    cord2(j, 1) = G_Nodes(G_Elements(i).Nodes(j)).x + (x2 * aggiuma_vd)
                    cord2(j, 2) = G_Nodes(G_Elements(i).Nodes(j)).Y + (y2 * aggiuma_vd)
                Next

                ' Deformed outlines are blue and undeformed outlines are black; both join nodes
                ' 1→2→…→LG in order.
                If nextDeformedShape <> 1 Then
                    For j = 1 To LG - 1
                        VDDrawLine(cad.ActiveDocument, cord2(j, 1), cord2(j, 2), cord2(j + 1, 1), cord2(j + 1, 2), Color.Blue)
                    Next

                    ' Closes the outline from the last node back to node 1; for LG 4 that is the
                    ' 4→1 edge.
                    VDDrawLine(cad.ActiveDocument, cord2(LG, 1), cord2(LG, 2), cord2(1, 1), cord2(1, 2), Color.Blue)

                    ' ei necessario per chiudere il rettangolo
                Else
                    For j = 1 To LG - 1
                        VDDrawLine(cad.ActiveDocument, cord2(j, 1), cord2(j, 2), cord2(j + 1, 1), cord2(j + 1, 2), Color.Black)
                    Next

                    VDDrawLine(cad.ActiveDocument, cord2(LG, 1), cord2(LG, 2), cord2(1, 1), cord2(1, 2), Color.Black)

                End If
continua:
            Next

        Next

    End Sub


#End Region

End Class
