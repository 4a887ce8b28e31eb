' Draws each node's displacement vector for one construction stage or seismic case onto the active
' CAD document, coloured by magnitude against a palette. Vector_Plot builds the element-node table
' TIL and a neighbour table from the mesh, and can outline the mesh boundary. It then picks the
' stage column block, reads two displacement components per node from one of two grids and draws a
' shaft plus two head strokes. MaxDisplacements scans the same grid block for the largest
' magnitude, which Vector_Plot uses as the top of the colour range before calling ColorScale.
Imports DaltaBex.Strutture
Imports Dormeto.xDirectCad

Partial Public Class DisegnoRisultati
    ''' <summary>
    ''' Grid of displacement text values, read with row node+1 and columns 5 and 6 shifted by 7 per
    ''' stage, each converted through ValR.
    ''' </summary>
    Private frm_Displacements_VSFlexGrid2 As Object(,)

    Sub Vector_Plot(ByRef ScaleV As Single, ByRef Levels As Short, ByRef RColor As Short(), ByRef GColor As Short(), ByRef BColor As Short(), ByRef Parameter As String)
        '-----------------------------------------------------------------
        Dim TT_NodiGauss(,) As Short
        '-----------------------------------------------------------------
        Dim X, Y As Double
        Dim X1, Y1, Z1, X2, Y2, Z2 As Double, JJ, Phase As Short
        Dim cS, sS As Double
        Dim En As Integer, i2 As Short, l As Short
        Dim x_p, y_p As Double
        Dim x_1, y_1, x_2, y_2, x_3, y_3, x_4, y_4, x_5, y_5, x_6, y_6, x_7, y_7, x_8, y_8, Z3, Z4 As Double
        Dim xa1, ya1, xa2, ya2 As Double
        Dim CatNeighbourElSYMM(,) As Object
        Dim jj4 As Integer
        Dim testo As String
        Dim NoReg() As Short
        Select Case ElementType
            Case 1 : ReDim TT_NodiGauss(3, NrElemente)
            Case 2 : ReDim TT_NodiGauss(3, NrElemente)
            Case 3 : ReDim TT_NodiGauss(4, NrElemente)
            Case 4 : ReDim TT_NodiGauss(4, NrElemente)
        End Select
        testo = testoFase
        '--
        'Determino Quale è la FASE
        On Error Resume Next

        ' For the stage whose label equals testo, collects into NoReg the numbers of the regions
        ' whose stage entry matches the marker string; under On Error Resume Next a failing
        ' statement is skipped and the loop goes on.
        For JJ = 1 To UBound(G_StageConstruction)
            If testo = df.sf(12861) & JJ Then
                l = 0
                For i2 = 1 To NoRegions
                    If G_StageConstruction(JJ).Region(i2) = df.sf(12845) Then
                        l = l + 1
                        ' NoReg grows by one slot per match with ReDim Preserve, so index 0 stays
                        ' unused and l ends as the count of matching regions.
                        ReDim Preserve NoReg(l)
                        NoReg(l) = i2
                    End If
                Next i2
            End If
        Next JJ
        '-- Select Case
        Select Case ElementType  'Costruisco la rubrica degli elementi del mesh


            Case 1 'elemento triangolare 3 nodi
                ' TIL holds one column per element with its node numbers by row; for both
                ' quadrilateral types only the first four node entries are copied.
                ReDim TIL(3, NrElemente)
                ReDim CatNeighbourElSYMM(3, NrElemente)
            Case 2 'elemento triangolare 3 nodi
                ReDim TIL(3, NrElemente)
                ReDim CatNeighbourElSYMM(3, NrElemente)
            Case 3 'elemento Quadrilatero a 8 nodi
                ReDim TIL(4, NrElemente)
                ReDim CatNeighbourElSYMM(4, NrElemente)
            Case 4 'elemento Quadrilatero a 8 nodi
                ReDim TIL(4, NrElemente)
                ReDim CatNeighbourElSYMM(4, NrElemente)
        End Select
        '
        If ElementType = 1 Or ElementType = 2 Then
            For JJ = 1 To NrElemente
                TIL(1, JJ) = G_Elements(JJ).Nodes(1) '  coloana elemento -- rigaNodoGlob !!
                TIL(2, JJ) = G_Elements(JJ).Nodes(2) 'coloana elemento -- rigaNodoGlob !!
                TIL(3, JJ) = G_Elements(JJ).Nodes(3) 'coloana elemento -- rigaNodoGlob !!
            Next

        Else
            For JJ = 1 To NrElemente
                TIL(1, JJ) = G_Elements(JJ).Nodes(1) '  coloana elemento -- rigaNodoGlob !!
                TIL(2, JJ) = G_Elements(JJ).Nodes(2) 'coloana elemento -- rigaNodoGlob !!
                TIL(3, JJ) = G_Elements(JJ).Nodes(3) 'coloana elemento -- rigaNodoGlob !!
                TIL(4, JJ) = G_Elements(JJ).Nodes(4) 'coloana elemento -- rigaNodoGlob !!
            Next
        End If

        '-------------------------------------------------------------------------

        If ElementType = 1 Or ElementType = 2 Then
            'CREAZIONE DELLA MATRICE CHE UNISCE GLI ELEMENTI DAL LATO 1 AL 2 DEL TRIANGOLO
            ReDim CatNeighbourElSYMM(3, NrElemente)
            ' Fills the neighbour table from TIL; the boundary loop below treats a negative entry
            ' as a side with no neighbouring element.
            triangulation_order3_neighbor_triangles(NrElemente, TIL, CatNeighbourElSYMM)
        Else
            ReDim CatNeighbourElSYMM(4, NrElemente)
            Quad_order4_neighbor_quadrilaterals(NrElemente, TIL, CatNeighbourElSYMM)
        End If

        '
        'DISEGNO IL PERIMETRO DELL'ELEMENTO MESH
        If opzDis.PlotResult_DisegnaPerimetro = True Then
            Dim n12 As Integer
            Dim ii5 As Short
            Dim jj12 As Short
            If ElementType = 1 Or ElementType = 2 Then
                n12 = 3
            Else
                n12 = 4
            End If
            Dim x1i, y1i As Double
            For ii5 = 1 To NrElemente   ' loop between all elements of the mesh

                ' Side jj12 runs from node jj12 to node jj4, wrapping the last side back to node
                ' 1, e.g. a triangle gives sides 1-2, 2-3 and 3-1.
                For jj12 = 1 To n12
                    En = CatNeighbourElSYMM(jj12, ii5)
                    jj4 = jj12 + 1 'nodo successivo
                    If jj4 > n12 Then jj4 = 1

                    ' A boundary side is drawn in gray straight from the model X,Y of its two end
                    ' nodes.
                    If En < 0 Then
                        'Devo disegnare il perimetro
                        x1i = G_Nodes(TIL(jj12, ii5)).X * 1000
                        y1i = G_Nodes(TIL(jj12, ii5)).Y * 1000
                        Call SchimbaCoordonate(x1i, y1i, xa1, ya1, cS, sS)
                        y1i = G_Nodes(TIL(jj4, ii5)).X * 1000
                        x1i = G_Nodes(TIL(jj4, ii5)).Y * 1000
                        Call SchimbaCoordonate(y1i, x1i, xa2, ya2, cS, sS)
                        VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(jj12, ii5)).X, G_Nodes(TIL(jj12, ii5)).Y, G_Nodes(TIL(jj4, ii5)).X, G_Nodes(TIL(jj4, ii5)).Y, Color.Gray)

                    End If
                Next jj12
            Next ii5
        End If
        '-----------------------------------------------------------------    
        'DETERMINO LA FASE GRAFICA
        On Error Resume Next
        ' Seismic analysis takes the phase from SismaSelezionato and leaves with no arrows drawn
        ' when it is 0; otherwise the phase is the first stage whose label equals testo, and stays
        ' 0 if none matches.
        If Analysis = 8 Then ' seismic
            If SismaSelezionato = 0 Then Exit Sub
            Phase = SismaSelezionato
        Else
            For JJ = 1 To UBound(G_StageConstruction)
                Select Case testo
                    Case df.sf(12861) & JJ
                        Phase = JJ
                        Exit For
                    Case Else
                End Select
            Next JJ
        End If
        'DETERMINO LA COLONNA CORRISPONDENTE AL MASSIMO VALORE
        Dim Qualecol As Short
        ' Column offset per phase: 2 columns in grid 1 and 7 in grid 2, e.g. phase 3 gives offset
        ' 4 (columns 5 and 6 in grid 1) or 14 (columns 19 and 20 in grid 2).
        If Parameter = df.sf(13017) Then Qualecol = 2 * Phase - 2
        If Parameter = df.sf(13044) Then Qualecol = 7 * Phase - 7
        Dim ValMax As Double
        ' ValMax gets the largest nodal magnitude for this phase and later becomes the top of the
        ' colour range.
        MaxDisplacements(ValMax, Phase, Parameter)
        'FINE PROCEDURA DEI PUNTI MASSIMI'-----------------------------------------
        '-----------------------------------------------------------------
        'CALCOLO DEL Min e Max della scala--------------------------------------
        '-----------------------------------------------------------------
        On Error Resume Next
        Dim a, b, Umod As Double, p1, p2 As Double
        Dim nnn As Short
        For nnn = 1 To NrNoduri
            X1 = G_Nodes(nnn).X * 1000 'X
            Y1 = G_Nodes(nnn).Y * 1000 'Y
            X = G_Nodes(nnn).X       'X
            Y = G_Nodes(nnn).Y      'Y
            Z1 = 0
            If Parameter = df.sf(13017) Then 'Displacements at points
                ' Grid 1 values are scaled by 0.01, as in MaxDisplacements, so Umod is on the same
                ' scale as ValMax.
                a = ValR(frm_Displacements_VSFlexGrid1(nnn + 1, 1 + Qualecol)) * 0.01
                b = ValR(frm_Displacements_VSFlexGrid1(nnn + 1, 2 + Qualecol)) * 0.01
            End If

            If Parameter = df.sf(13044) Then 'Displacements at points
                a = ValR(frm_Displacements_VSFlexGrid2(nnn + 1, 5 + Qualecol))
                b = ValR(frm_Displacements_VSFlexGrid2(nnn + 1, 6 + Qualecol))
            End If

            ' Umod is the vector length used only to choose the arrow colour.
            Umod = Math.Sqrt((a ^ 2 + b ^ 2))
            '--
            X2 = G_Nodes(nnn).X * 1000 + a * ScaleV * 1000 * 100 'X
            Y2 = G_Nodes(nnn).Y * 1000 + b * ScaleV * 1000 * 100 'Y

            ' Arrow tip in model units is the node plus the displacement times ScaleV times 100,
            ' e.g. a = 0.002 with ScaleV = 5 moves the tip 1.0 to the right.
            x_p = G_Nodes(nnn).X + a * ScaleV * 100      'X
            y_p = G_Nodes(nnn).Y + b * ScaleV * 100     'Y
            Z2 = 0


            'CALCOLO COORDS della FRECCIA
            p1 = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            p2 = Math.Sqrt((x_p - X) ^ 2 + (y_p - Y) ^ 2)
            'Lato "freccia"
            Dim aas As Double = 0.1
            Dim aas1 As Double = 0.1
            ' With aas = 0.1 the head side is sqrt(0.01 + 0.81) ≈ 0.906 of the shaft and inc1 =
            ' atan(0.1/0.9) ≈ 6.3°, so each head point lies 90% along the shaft and 10% of its
            ' length to one side.
            Dim p3 As Double = Math.Sqrt((aas ^ 2 + (1 - aas) ^ 2)) * p1
            Dim p4 As Double = Math.Sqrt((aas1 ^ 2 + (1 - aas1) ^ 2)) * p2
            Dim ang11 As Double
            Dim ang22 As Double

            ' A nonzero x difference gives the shaft angle from Atan; a zero difference takes 90°
            ' so no division by zero occurs.
            If X2 - X1 Then
                ang11 = Math.Atan((y_p - Y1) / (x_p - X1))
                ang22 = Math.Atan((y_p - Y) / (x_p - X))
            Else
                ang11 = 1.57079635 '90°
                ang22 = 1.57079635 '90°
            End If
            'Inclinazione della FRECCIA
            Dim inc1 As Double = Math.Atan(aas / (1 - aas))
            Dim inc2 As Double = Math.Atan(aas1 / (1 - aas1))
            '--
            If X2 - X1 > 0 Then
                x_2 = X1 + p3 * Math.Cos(ang11 - inc1) 'COS
                y_2 = Y1 + p3 * Math.Sin(ang11 - inc1) 'SIN
                x_6 = X + p4 * Math.Cos(ang22 - inc2)
                y_6 = Y + p4 * Math.Sin(ang22 - inc2)

                x_3 = X1 + p3 * Math.Cos(ang11 + inc1)
                y_3 = Y1 + p3 * Math.Sin(ang11 + inc1)
                x_7 = X + p4 * Math.Cos(ang22 + inc2)
                y_7 = Y + p4 * Math.Sin(ang22 + inc2)

            End If
            '--
            If X2 - X1 < 0 Then
                x_2 = X1 - p3 * Math.Cos(ang11 - inc1)
                y_2 = Y1 - p3 * Math.Sin(ang11 - inc1)
                x_6 = X - p4 * Math.Cos(ang22 - inc2)
                y_6 = Y - p4 * Math.Sin(ang22 - inc2)

                x_3 = X1 - p3 * Math.Cos(ang11 + inc1)
                y_3 = Y1 - p3 * Math.Sin(ang11 + inc1)
                x_7 = X - p4 * Math.Cos(ang22 + inc2)
                y_7 = Y - p4 * Math.Sin(ang22 + inc2)
            End If
            '--
            If X2 - X1 = 0 Then
                If Y2 > Y1 Then
                    x_2 = X1 + p3 * Math.Cos(ang11 - inc1)
                    y_2 = Y1 + p3 * Math.Sin(ang11 - inc1)
                    x_3 = X1 + p3 * Math.Cos(ang11 + inc1)
                    y_3 = Y1 + p3 * Math.Sin(ang11 + inc1)
                    '--
                    x_6 = X + p4 * Math.Cos(ang22 - inc2)
                    y_6 = Y + p4 * Math.Sin(ang22 - inc2)
                    x_7 = X + p4 * Math.Cos(ang22 + inc2)
                    y_7 = Y + p4 * Math.Sin(ang22 + inc2)
                Else
                    x_2 = X1 - p3 * Math.Cos(ang11 - inc1)
                    y_2 = Y1 - p3 * Math.Sin(ang11 - inc1)
                    x_3 = X1 - p3 * Math.Cos(ang11 + inc1)
                    y_3 = Y1 - p3 * Math.Sin(ang11 + inc1)
                    '--
                    x_6 = X - p4 * Math.Cos(ang22 - inc2)
                    y_6 = Y - p4 * Math.Sin(ang22 - inc2)
                    x_7 = X - p4 * Math.Cos(ang22 + inc2)
                    y_7 = Y - p4 * Math.Sin(ang22 + inc2)

                End If
            End If
            'Faccio ruotare i punti sul piano tridimensionale
            'calcolo della proiezione  sul sistema di riferimento  RC

            Call Rotire3D(X1, Y1, Z1)
            ' Each of the four millimetre-scaled points passes through Rotire3D, then
            ' ProiectieOblica, then SchimbaCoordonate, in that order.
            Call ProiectieOblica(X1, Y1, Z1)
            Call SchimbaCoordonate(X1, Y1, x_1, y_1, cS, sS)
            Call Rotire3D(X2, Y2, Z2)
            Call ProiectieOblica(X2, Y2, Z2)
            Call SchimbaCoordonate(X2, Y2, x_8, y_8, cS, sS)
            Call Rotire3D(x_2, y_2, Z3)
            Call ProiectieOblica(x_2, y_2, Z3)
            Call SchimbaCoordonate(x_2, y_2, x_5, y_5, cS, sS)
            Call Rotire3D(x_3, y_3, Z4)
            Call ProiectieOblica(x_3, y_3, Z4)
            Call SchimbaCoordonate(x_3, y_3, x_4, y_4, cS, sS)
            'FINE CALCOLO  COORDS della FRECCIA----------------------------------------------

            On Error Resume Next
            Zmin = 0
            ' A zero maximum ends the routine at the first node, before any arrow is drawn and
            ' before ColorScale, which also keeps the colour index below from dividing by zero.
            If ValMax = 0 Then Exit Sub
            Zmax = ValMax
            'DETERMINO IL VALORE DEI COLORI 
            Dim valkColor As Double
            ' Colour index scales the magnitude over Zmin..Zmax to 1..Levels, e.g. Umod at half of
            ' ValMax with Levels = 10 gives 5; a result of 0 is raised to 1 and anything above
            ' Levels is clamped.
            valkColor = CShort((Math.Abs(Umod) - Zmin) / (Zmax - Zmin) * Levels)
            If valkColor = 0 Then valkColor = 1
            If valkColor > Levels Then valkColor = Levels

            ' The shaft runs from the node to the tip and the two head strokes run from x_6,y_6
            ' and x_7,y_7 to the tip, all in model units and the same palette colour.
            VDDrawLine(cad.ActiveDocument, X, Y, x_p, y_p, Color.FromArgb(RColor(valkColor), GColor(valkColor), BColor(valkColor)))
            VDDrawLine(cad.ActiveDocument, x_6, y_6, x_p, y_p, Color.FromArgb(RColor(valkColor), GColor(valkColor), BColor(valkColor)))
            VDDrawLine(cad.ActiveDocument, x_7, y_7, x_p, y_p, Color.FromArgb(RColor(valkColor), GColor(valkColor), BColor(valkColor)))
        Next nnn
        'FINE PROCEDURA CALCOLO E PER COLORARE I TRIANGOLI
        '--------------------------------------------------------------------------------
        If (Parameter = df.sf(13017)) Then  'Displacements at points
            ' For grid 1 the range is multiplied by 100 before the legend is drawn, reversing the
            ' 0.01 applied when the values were read.
            Zmax *= 100
            Zmin *= 100
        End If
        ColorScale(Zmax, Zmin)
    End Sub

    ''' <summary>
    ''' Forwards the level count and the three palette colours held in opzDis to the four-argument
    ''' ColorScale; the min and max arguments are not passed on.
    ''' </summary>
    Private Sub ColorScale(min As Double, max As Double)

        With opzDis
            Call ColorScale(.PlotResult_NumeroLivelli, .PlotResult_ColoreDOWN, .PlotResult_ColoreCENTER, .PlotResult_ColoreUP)
        End With
    End Sub

    ''' <summary>
    ''' Returns through MAxDispl the largest sqrt(ux² + uy²) over all nodes for the given stage,
    ''' reading rows at node number plus one; when Parameter matches neither key the result stays 0.
    ''' </summary>
    Public Sub MaxDisplacements(ByRef MAxDispl As Double, ByRef Stage As Short, Optional ByRef Parameter As Object = Nothing)
        MAxDispl = 0
        'CALCOLO DEL VALORE DI MASSIMO DA INDICARE NEL DISEGNO--------------------------
        Dim i As Short
        Dim Displ As Double
        Dim uxrx As Double
        Dim uyry As Double
        Dim Qualecol As Short
        ' Same per-stage column offsets as Vector_Plot: 2 columns per stage in grid 1 and 7 in
        ' grid 2.
        If Parameter = df.sf(14063) Then Qualecol = 2 * Stage - 2
        If Parameter = df.sf(13966) Then Qualecol = 7 * Stage - 7
        ' A read that fails is skipped, so uxrx or uyry keeps its value from the previous node.
        On Error Resume Next
        If Parameter = df.sf(14063) Then 'Displacements at points

            For i = 1 To NrNoduri

                uxrx = ValR(frm_Displacements_VSFlexGrid1(i + 1, 1 + Qualecol)) * 0.01

                uyry = ValR(frm_Displacements_VSFlexGrid1(i + 1, 2 + Qualecol)) * 0.01


                Displ = Math.Sqrt(uxrx ^ 2 + uyry ^ 2)


                ' Because the maximum starts at 0 and only a strictly larger value replaces it,
                ' the result is never negative.
                If MAxDispl < Displ Then MAxDispl = Displ

            Next i

        End If

        If Parameter = df.sf(13966) Then 'Displacements at points


            For i = 1 To NrNoduri

                uxrx = ValR(frm_Displacements_VSFlexGrid2(i + 1, 5 + Qualecol))

                uyry = ValR(frm_Displacements_VSFlexGrid2(i + 1, 6 + Qualecol))

                Displ = Math.Sqrt(uxrx ^ 2 + uyry ^ 2)


                If MAxDispl < Displ Then MAxDispl = Displ

            Next i

        End If

    End Sub


    ' Variables, functions and procedures for managing the colour palette   
End Class
