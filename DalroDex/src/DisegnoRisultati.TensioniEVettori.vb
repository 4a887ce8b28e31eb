' Draws finite-element results of the displayed construction stage in the CAD document. It
' produces a filled colour band per element for a chosen stress quantity, or an arrow per node for
' seismic force vectors over the light-grey mesh outline. Both paths find the stage whose caption
' equals sf(22868) followed by the stage number in testoFase. They then read result grid cells at
' row and column offsets derived from element type, stage and mode shape. Each value is scaled to
' a colour level from 1 to the level count, looked up in the shared RColor, GColor and BColor
' tables, and the range used is handed to ColorScale.
Imports System.DateTime
Imports Dormeto.Common
Imports Dormeto.xDirectCad
Imports System.Runtime.CompilerServices
Imports Dormeto.Common.Constants
Imports System.Xml.Serialization
Imports System.Windows.Forms.DataVisualization.Charting
Imports System.ComponentModel.DesignerCategoryAttribute
Imports Dormeto.Files
Imports DaltaBex
Imports DaltaBex.Strutture
Imports System.Drawing.Drawing2D
Imports Dormeto.xDirectCad.DormeToCad
Partial Public Class DisegnoRisultati


#Region "Declarations"

#End Region
#Region "Disegno punti di Gauss risultati"
    ''' <summary>
    ''' <para>Gestisce la visualizzazione delle fasce di colore sotto forma di puntini</para>
    ''' </summary>
    ''' <param name="Parameter">la variabile della quale vogliamo visualizzare le fasce di colore</param>
    Public Sub StressesAtCenter_New(Optional ByRef Parameter As String = Nothing) 'frm_GaussSTresses.VSFlexGrid1

#Region "Declarations"
        ' Fills ZD with the absolute value of the chosen stress for each element of the displayed
        ' stage's regions and tracks the range in Zmin and Zmax. It then draws each such element
        ' as a filled polygon coloured by its level. Parameter must equal one of the six captions
        ' tested below; any other text skips the value pass, so ZD stays zero.
        Dim I, Li, Nc, Di As Integer
        Dim NRLivelli As Short
        Dim ScaleV As Single
        ScaleV = opzDis.PlotResult_ScalaVettori
        NRLivelli = opzDis.PlotResult_NumeroLivelli
        Dim Xg, Yg, Xg1, Xg2, Yg1, Yg2, Xg3, Yg3 As Double
        Dim X4, Y4, X4a, Y4a As Double
        Dim Xp, Yp, Xp1, Yp1, Xp2, Yp2, Xp3, Yp3 As Double
        Dim Xp4, Yp4, Xp4a, Yp4a As Double
        Dim dX, dY As Double
        Dim pa, pb, pc, pd As Object
        Dim Zc As Short
        ' Sentinels of ±1e38 let the first value read replace both bounds; if no value is read
        ' they reach ColorScale unchanged.
        Zmin = 10 ^ 38
        Zmax = -(10 ^ 38)
        ' From here a failing statement is skipped and execution continues with the next one, so
        ' its target keeps its earlier value.
        On Error Resume Next
        ' ReDim without Preserve clears ZD on every call, so elements outside the displayed
        ' regions stay at zero.
        ReDim ZD(NrElemente)

        Dim intt, Gp, inc, i1 As Short
        Dim testoFase1 As String
        testoFase1 = testoFase
        Dim pto As Byte = 0

        Dim bool As Boolean = False
        Dim intK, w As Integer
        Dim intSTage As Integer
        Dim ByTypeSL_K() As Short
        Dim ByTypeSL_Num() As Short

        ' One grid column index per stage, filled for every stage, although only the entry of the
        ' matched stage Gp is read later.
        ReDim ByTypeSL_Num(0 To UBound(G_StageConstruction))
#End Region
#Region "Colonna da disegnare"

        On Error Resume Next
        ' A single pass over the stages both finds the displayed stage and works out the column
        ' index of Parameter for each stage.
        For intSTage = 1 To UBound(G_StageConstruction)
            ' The stage is found only by an exact match of the caption text sf(22868) & n. Any
            ' other format of testoFase leaves Gp at 0 and ByTypeSL_K empty.
            If testoFase1 = sf(22868) & intSTage Then

                ' Gp keeps the matched stage. ByTypeSL_K collects, from index 1, the numbers of
                ' the regions flagged "Yes" for that stage, and the later loops accept an element
                ' only if its RegionType is in this list.
                Gp = intSTage
                intK = 0
                For Li = 1 To NoRegions
                    If G_StageConstruction(intSTage).Region(Li) = "Yes" Then
                        intK = intK + 1
                        ReDim Preserve ByTypeSL_K(intK)
                        ByTypeSL_K(intK) = Li
                    End If

                Next Li
            End If


            ' With Stare 1 or 2 each stage takes seven grid columns, so stage n starts after
            ' 7(n-1) of them; e.g. stage 2 with STRESS YY gives column 2 + 7 = 9. Offset 6 is
            ' never chosen here.
            If Stare = 1 Or Stare = 2 Then

                w = 7 * intSTage - 7

                If Parameter = "STRESS XX (N/m²)" Then 'COLONNA OF XX
                    ByTypeSL_Num(intSTage) = 1 + w

                End If

                If Parameter = "STRESS YY (N/m²)" Then 'COLONNA OF YY
                    ByTypeSL_Num(intSTage) = 2 + w

                End If

                If Parameter = "TAU XY (N/m²)" Then 'COLONNA OF TAU
                    ByTypeSL_Num(intSTage) = 3 + w

                End If

                ' This caption has two spaces before the unit and must match exactly, here and in
                ' the test that starts the value pass.
                If Parameter = "Major Principal Stress  (N/m²)" Then 'MAJOR PRINCIPAL STRESS
                    ByTypeSL_Num(intSTage) = 4 + w

                End If

                If Parameter = "Minor Principal Stress (N/m²)" Then 'Minor Principal STRESS
                    ByTypeSL_Num(intSTage) = 5 + w

                End If

                If Parameter = "Shear Max (N/m²)" Then 'SHEAR MAX
                    ByTypeSL_Num(intSTage) = 7 + w

                End If


            End If
            ' With Stare 3 each stage takes eight columns, and the principal and maximum shear
            ' values sit one column further than above; e.g. stage 2 with Major Principal Stress
            ' gives 5 + 8 = 13.
            If Stare = 3 Then

                w = 8 * intSTage - 8

                If Parameter = "STRESS XX (N/m²)" Then 'COLONNA OF XX
                    ByTypeSL_Num(intSTage) = 1 + w

                End If

                If Parameter = "STRESS YY (N/m²)" Then 'COLONNA OF YY
                    ByTypeSL_Num(intSTage) = 2 + w

                End If

                If Parameter = "TAU XY (N/m²)" Then 'COLONNA OF TAU
                    ByTypeSL_Num(intSTage) = 3 + w

                End If

                If Parameter = "Major Principal Stress  (N/m²)" Then 'MAJOR PRINCIPAL STRESS
                    ByTypeSL_Num(intSTage) = 5 + w

                End If

                If Parameter = "Minor Principal Stress (N/m²)" Then 'Minor Principal STRESS
                    ByTypeSL_Num(intSTage) = 6 + w

                End If
                If Parameter = "Shear Max (N/m²)" Then 'SHEAR MAX
                    ByTypeSL_Num(intSTage) = 8 + w

                End If

            End If

        Next intSTage


        ' Only the six captions above start the value pass. The row read for an element depends on
        ' how many grid rows each element type advances per element.
        If Parameter = "STRESS XX (N/m²)" Or Parameter = "STRESS YY (N/m²)" Or Parameter = "TAU XY (N/m²)" Or _
            Parameter = "Major Principal Stress  (N/m²)" Or Parameter = "Minor Principal Stress (N/m²)" Or _
            Parameter = "Shear Max (N/m²)" Then
            Select Case ElementType
                Case 1
                    'Line triangle
                    For I = 1 To NrElemente
                        ' bool ends True only when a match reaches Exit For; each mismatch before
                        ' it resets bool to False.
                        For Li = 1 To UBound(ByTypeSL_K)
                            If G_Elements(I).RegionType = ByTypeSL_K(Li) Then
                                bool = True

                                Exit For

                            Else

                                bool = False

                            End If
                        Next Li


                        If bool = True Then

                            ZD(I) = Math.Abs(ValR(frm_GaussSTresses_VSFlexGrid1((I - 1) * 1 + 2, ByTypeSL_Num(Gp)))) 'ByTypeSL_Num viene incrociata per i nodi col numero di colonna da scrivere nel VSFlexGrid1
                            If Zmin > ZD(I) Then Zmin = ZD(I)
                            If Zmax < ZD(I) Then Zmax = ZD(I)

                        End If
                    Next I


                Case 2
                    'Line quadrilateral
                    For I = 1 To NrElemente
                        For Li = 1 To UBound(ByTypeSL_K)
                            If G_Elements(I).RegionType = ByTypeSL_K(Li) Then
                                bool = True

                                Exit For

                            Else

                                bool = False

                            End If
                        Next Li


                        If bool = True Then

                            ' Rows advance by four per element with offset 5, so element 3 is read
                            ' from row 2·4 + 5 = 13.
                            ZD(I) = Math.Abs(ValR(frm_GaussSTresses_VSFlexGrid1((I - 1) * 4 + 2 + 3, ByTypeSL_Num(Gp))))
                            If Zmin > ZD(I) Then Zmin = ZD(I)
                            If Zmax < ZD(I) Then Zmax = ZD(I)

                        End If
                    Next I


                Case 3
                    'Qaud triangle
                    For I = 1 To NrElemente
                        For Li = 1 To UBound(ByTypeSL_K)
                            If G_Elements(I).RegionType = ByTypeSL_K(Li) Then
                                bool = True

                                Exit For

                            Else

                                bool = False

                            End If
                        Next Li


                        If bool = True Then


                            ' Rows advance by five per element with offset 6, so element 3 is read
                            ' from row 2·5 + 6 = 16.
                            ZD(I) = Math.Abs(ValR(frm_GaussSTresses_VSFlexGrid1((I - 1) * 5 + 2 + 4, ByTypeSL_Num(Gp))))
                            If Zmin > ZD(I) Then Zmin = ZD(I)
                            If Zmax < ZD(I) Then Zmax = ZD(I)

                        End If
                    Next I


                Case 4
                    'Qaud rectangular
                    For I = 1 To NrElemente
                        For Li = 1 To UBound(ByTypeSL_K)
                            If G_Elements(I).RegionType = ByTypeSL_K(Li) Then
                                bool = True

                                Exit For

                            Else

                                bool = False

                            End If
                        Next Li


                        If bool = True Then


                            ' Same row layout as element type 3.
                            ZD(I) = Math.Abs(ValR(frm_GaussSTresses_VSFlexGrid1((I - 1) * 5 + 2 + 4, ByTypeSL_Num(Gp))))
                            If Zmin > ZD(I) Then Zmin = ZD(I)
                            If Zmax < ZD(I) Then Zmax = ZD(I)

                        End If
                    Next I


            End Select
        End If


#End Region
        ' Drawing pass over the same elements selected by region membership as the value pass.
        On Error Resume Next
        For I = 1 To NrElemente
            For Li = 1 To UBound(ByTypeSL_K)
                If G_Elements(I).RegionType = ByTypeSL_K(Li) Then
                    bool = True

                    Exit For

                Else

                    bool = False

                End If
            Next Li


            If bool = True Then


                ' pa, pb and pc hold the node coordinates in model units, and these are the
                ' vertices passed to VDDrawPolygon.
                Xg1 = G_Nodes(G_Elements(I).Nodes(1)).X
                Yg1 = G_Nodes(G_Elements(I).Nodes(1)).Y
                Xg2 = G_Nodes(G_Elements(I).Nodes(2)).X
                Yg2 = G_Nodes(G_Elements(I).Nodes(2)).Y
                Xg3 = G_Nodes(G_Elements(I).Nodes(3)).X
                Yg3 = G_Nodes(G_Elements(I).Nodes(3)).Y
                Xp1 = G_Nodes(G_Elements(I).Nodes(1)).X
                Yp1 = G_Nodes(G_Elements(I).Nodes(1)).Y
                Xp2 = G_Nodes(G_Elements(I).Nodes(2)).X
                Yp2 = G_Nodes(G_Elements(I).Nodes(2)).Y
                Xp3 = G_Nodes(G_Elements(I).Nodes(3)).X
                Yp3 = G_Nodes(G_Elements(I).Nodes(3)).Y
                pa = New Object() {Xp1, Yp1}
                pb = New Object() {Xp2, Yp2}
                pc = New Object() {Xp3, Yp3}
                Xg1 = Xg1 * 1000
                Yg1 = Yg1 * 1000
                Xg2 = Xg2 * 1000
                Yg2 = Yg2 * 1000
                Xg3 = Xg3 * 1000
                Yg3 = Yg3 * 1000
                SchimbaCoordonate(Xg1, Yg1, Xg, Yg, dX, dY)
                SchimbaCoordonate(Xg2, Yg2, Xp, Yp, dX, dY)
                SchimbaCoordonate(Xg3, Yg3, Xp4a, Yp4a, dX, dY)
                ' Element types 3 and 4 add a fourth vertex pd taken from node 4.
                If ElementType = 3 Or ElementType = 4 Then
                    X4 = G_Nodes(G_Elements(I).Nodes(4)).X
                    Y4 = G_Nodes(G_Elements(I).Nodes(4)).Y

                    Xp4 = G_Nodes(G_Elements(I).Nodes(4)).X
                    Yp4 = G_Nodes(G_Elements(I).Nodes(4)).Y
                    pd = New Object() {Xp4, Yp4}

                    X4 = X4 * 1000
                    Y4 = Y4 * 1000
                    SchimbaCoordonate(X4, Y4, X4a, Y4a, dX, dY)
                End If


                ' The level is the element's share of the range times NRLivelli, rounded when
                ' stored in the Short Zc. With Zmin 0, Zmax 100, ZD 37 and 10 levels, 3.7 becomes
                ' 4.
                If Zmax - Zmin <> 0 Then
                    If Double.IsNaN(Zmax - Zmin) OrElse Double.IsNaN(ZD(I) - Zmin) OrElse (Zmax - Zmin = 0D) Then
                        Zc = 0
                    Else
                        Zc = (ZD(I) - Zmin) / (Zmax - Zmin) * NRLivelli
                    End If
                Else
                    Zc = 0
                End If
                ' A zero range, a NaN or a value near the minimum gives 0, which is mapped to
                ' level 1; with the clamp below, this keeps the colour index within 1 to
                ' NRLivelli.
                If Zc = 0 Then Zc = 1
                'SCEGLIAMO IL COLORE DELLA FASCIA IN BASE AL VALORE ASSUNTO DALLA VARIABILE FISICA
                If Zc > NRLivelli Then Zc = NRLivelli

                ' Types 1 and 2 are drawn with three vertices and types 3 and 4 with four, each
                ' filled with the RGB colour of its level.
                If ElementType = 1 Or ElementType = 2 Then
                    VDDrawPolygon(cad.ActiveDocument, New Object() {pa, pb, pc}, RGB(RColor(Zc), GColor(Zc), BColor(Zc)), 0, Nothing, True)
                Else
                    VDDrawPolygon(cad.ActiveDocument, New Object() {pa, pb, pc, pd}, RGB(RColor(Zc), GColor(Zc), BColor(Zc)), 0, Nothing, True)
                End If
            End If
        Next I


        ' The legend receives the same range that was used to compute the levels.
        Me.ColorScale(Zmax, Zmin)


    End Sub
#End Region

    ''' <summary>
    ''' Reads the vector scale and level count from opzDis and passes them, with the shared colour
    ''' tables, to Vector_Plot.
    ''' </summary>
    Private Sub DrawDisplVectors(ByVal Parameter As String)
        Dim ScaleV As Single
        Dim NRLivelli As Short
        ScaleV = opzDis.PlotResult_ScalaVettori
        NRLivelli = opzDis.PlotResult_NumeroLivelli
        Vector_Plot(ScaleV, NRLivelli, RColor, GColor, BColor, Parameter)

    End Sub

    ''' <summary>
    ''' Like DrawDisplVectors but for the seismic force vectors of the given mode shape, through
    ''' SeismicVector_Plot.
    ''' </summary>
    Public Sub DrawSeismicVectors(ByRef Shape As Object)

        Dim ScaleV As Single
        Dim NRLivelli As Short
        ScaleV = opzDis.PlotResult_ScalaVettori
        NRLivelli = opzDis.PlotResult_NumeroLivelli
        SeismicVector_Plot(ScaleV, NRLivelli, RColor, GColor, BColor, Shape)

    End Sub

    ''' <summary>
    ''' Draws the mesh boundary in light grey, then for each node an arrow of the seismic force for
    ''' mode Shape in the displayed stage. Each arrow is coloured by its magnitude relative to the
    ''' largest one returned by MaxSeismicForces. ScaleV converts a force into drawing length, and
    ''' Shape enters the column offset as a number.
    ''' </summary>
    Public Sub SeismicVector_Plot(ByRef ScaleV As Single, ByRef Levels As Short, ByRef RColor() As Short, ByRef GColor() As Short, _
    ByRef BColor() As Short, ByRef Shape As Object)

        Dim Xp, Yp, Xp1, Yp1, Xp2, Yp2, Xp3, Yp3 As Double
        Dim Ng, I, Node, I2 As Short
        Dim Grd As Double
        Dim L1, L2, L3, L4 As Double
        Dim Tg1, Tg2, Tg3, Tg4 As Double
        Dim La, Lb, Lc, Ld As Double
        Dim X, Y, X1, Y1, X2, Y2, X3, Y3, X4, Y4, X5, Y5 As Double
        Dim Xp4, Yp4, Xp5, Yp5, Xp6, Yp6 As Double
        Dim Xg, Yg, Xg1, Yg1 As Double
        Dim Zg, Z4, Z5 As Double
        Dim Tge1, ze1 As Double
        Dim Grd1, Grd2, Zc As Double
        Dim intSTage, Li, G_Stage As Short
        Dim ByTypeSL_K() As Short
        Dim NxL(,) As Object
        Dim intk, intt As Short
        Dim testoFase1 As String
        testoFase1 = testoFase
        Dim Zp As Double
        Dim Rx, Ry, Rz As Double
        Dim ug, vg, wg As Double
        Dim Tip As Double
        Dim Tge As Double
        Dim ze As Double
        Dim ub, vb As Double
        Dim ut, vt As Double  'freccia
        Dim ue, ve As Double  'romboide
        Dim ul, vl As Double
        Dim ur, vr As Double
        Dim value As Double
        Dim ip, t As Integer
        Dim m As Short
        Dim rr As Double
        Dim buco As Boolean
        Dim buco1 As String
        Dim TotalNumOfRegionsInStage As Short = 0

        Dim w, j, i1 As Integer

        'Geom^etria
        Dim dX, dY As Double
        Dim NRLivelli As Short
        Dim ScaleVex As Single
        Dim NR_Linee As Integer
        Dim NR_Colone As Integer

        Select Case ElementType
            Case 1
                'Line triangle
                Dim DUE(3, NrElemente + 1) As Short

            Case 2
                'Line quadrilateral
                Dim DUE(3, NrElemente + 1) As Short
            Case 3
                'Qaud triangle
                Dim DUE(4, NrElemente + 1) As Short

            Case 4
                'Qaud rectangular

                Dim DUE(4, NrElemente + 1) As Short

        End Select

        Dim Direction As String

        Dim testoFase2 As String

        testoFase2 = testoFase

        ' Collects the numbers of the regions flagged "Yes" for the stage whose caption matches
        ' testoFase.
        On Error Resume Next
        For intSTage = 1 To UBound(G_StageConstruction)

            If testoFase2 = sf(22868) & intSTage Then

                intK = 0
                For Li = 1 To NoRegions
                    If G_StageConstruction(intSTage).Region(Li) = "Yes" Then
                        intK = intK + 1
                        ReDim Preserve ByTypeSL_K(intK)
                        ByTypeSL_K(intK) = Li
                    End If
                Next Li
            End If
        Next intSTage
        ' TIL and NxL get rows 1 to 3 or 1 to 4 for the element corners and one column per element
        ' number.
        Select Case ElementType
            Case 1
                'Line triangle
                ReDim TIL(3, NrElemente + 1) 'tabella dei punti/nodi collegati a ciascun elemento
                ReDim NxL(3, NrElemente + 1)
            Case 2
                'Line quadrilateral
                ReDim TIL(3, NrElemente + 1) 'tabella dei punti/nodi collegati a ciascun elemento
                ReDim NxL(3, NrElemente + 1)
            Case 3
                'Qaud triangle
                ReDim TIL(4, NrElemente + 1) 'tabella dei punti/nodi collegati a ciascun elemento
                ReDim NxL(4, NrElemente + 1)
            Case 4
                'Qaud rectangular
                ReDim TIL(4, NrElemente + 1) 'tabella dei punti/nodi collegati a ciascun elemento
                ReDim NxL(4, NrElemente + 1)
        End Select


        'o costruiamo la tabella dei nodi
        If ElementType = 1 Or ElementType = 2 Then
            'line equations
            For I = 1 To NrElemente

                'stabilire la connettività elementi triangolari
                TIL(1, I) = G_Elements(I).Nodes(1)
                TIL(2, I) = G_Elements(I).Nodes(2)
                TIL(3, I) = G_Elements(I).Nodes(3)


            Next 'connettività

        Else
            'quadrilateral equations
            For I = 1 To NrElemente

                'stabilire la connettività elementi quadrilateri
                TIL(1, I) = G_Elements(I).Nodes(1)
                TIL(2, I) = G_Elements(I).Nodes(2)
                TIL(3, I) = G_Elements(I).Nodes(3)
                TIL(4, I) = G_Elements(I).Nodes(4)
            Next 'connettività

        End If

        '****************************************************************************************************
        '   Rete di connessione degli elementi bidimensionali
        '****************************************************************************************************


        If ElementType = 1 Or ElementType = 2 Then
            ' NxL is reallocated and then filled by the neighbour routine from TIL; the boundary
            ' pass reads a negative entry as a side with no neighbouring element.
            ReDim NxL(3, NrElemente + 1)

            triangulation_order3_neighbor_triangles(NrElemente, TIL, NxL)

        Else

            ReDim NxL(4, NrElemente + 1)

            ' Four-corner elements use the quadrilateral neighbour routine on the same two tables.
            Quad_order4_neighbor_quadrilaterals(NrElemente, TIL, NxL)

        End If

        'identifico gli elementi al bordo

        w = 3


        If ElementType = 1 Or ElementType = 2 Then
            w = 3
        Else
            w = 4
        End If
        ' Side j runs from corner j to the next corner, wrapping back to corner 1 after the last;
        ' for a quadrilateral, side 4 joins corners 4 and 1. Sides with a negative neighbour entry
        ' form the grey outline.
        For I = 1 To NrElemente
            NR_Colone = w
            For j = 1 To NR_Colone

                NR_Linee = NxL(j, I)

                If NR_Linee < 0 Then

                    i1 = j + 1
                    If i1 > w Then i1 = 1 'Stabiliamo quale lato triangolare controlleremo

                    SchimbaCoordonate(G_Nodes(TIL(j, I)).X * 1000, G_Nodes(TIL(j, I)).Y * 1000, X1, Y1, dX, dY)
                    SchimbaCoordonate(G_Nodes(TIL(i1, I)).X * 1000, G_Nodes(TIL(i1, I)).Y * 1000, X5, Y5, dX, dY)
                    ' The outline is drawn in model units, the same units as the arrows below.
                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(j, I)).X, G_Nodes(TIL(j, I)).Y, G_Nodes(TIL(i1, I)).X, G_Nodes(TIL(i1, I)).Y, Color.LightGray)

                End If
            Next j

        Next I


        On Error Resume Next
        ' G_Stage stays 0 if no caption matches, which shifts the column offset below back by
        ' 2·NMODES.
        For intSTage = 1 To UBound(G_StageConstruction)
            If testoFase2 = sf(22868) & intSTage Then
                G_Stage = intSTage
                Exit For

            End If
        Next intSTage

        ' Each stage holds 2·NMODES columns and each shape two of them, X then Y. With NMODES 3,
        ' Shape 2 and stage 2, Ng = 2 + 6 = 8, so the components come from columns 9 and 10;
        ' MaxSeismicForces uses the same formula.
        Ng = ((2 * Shape - 2) + (2 * NMODES * (G_Stage - 1)))


        ' Grd becomes the largest force magnitude over all nodes and is the top of the colour
        ' range.
        Call MaxSeismicForces(Grd, G_Stage, Shape)

        On Error Resume Next
        For I = 1 To NrNoduri

            'il calcolo della proiezione dei vettori li rimandiamo al momento della stampa della freccetta
            'ora occupiamoci solo degli angoli sfalsati

            Xp = G_Nodes(I).X * 1000
            Yp = G_Nodes(I).Y * 1000
            Zp = 0 * 1000

            Xp1 = G_Nodes(I).X
            Yp1 = G_Nodes(I).Y

            Rx = ValR(Module_Dati.risultati.RisultatiCore.Frm_SeismicForces_VSFlexGrid1(I + 2, 1 + Ng))
            Ry = ValR(Module_Dati.risultati.RisultatiCore.Frm_SeismicForces_VSFlexGrid1(I + 2, 2 + Ng))


            Tip = Math.Sqrt(Rx ^ 2 + Ry ^ 2)

            ' The arrow tip is the node plus the force times ScaleV, computed once scaled by 1000
            ' (Xg, Yg) and once in model units (Xg1, Yg1), which are the coordinates drawn.
            Xg = G_Nodes(I).X * 1000 + Rx * ScaleV * 1000
            Yg = G_Nodes(I).Y * 1000 + Ry * ScaleV * 1000
            Zg = 0 * 1000

            Xg1 = G_Nodes(I).X + Rx * ScaleV
            Yg1 = G_Nodes(I).Y + Ry * ScaleV

            'calcolo le freccie delle deformazioni
            L1 = Math.Sqrt((Xg - Xp) ^ 2 + (Yg - Yp) ^ 2) 'lunghezza dello spostamento
            L2 = Math.Sqrt((Xg1 - Xp1) ^ 2 + (Yg1 - Yp1) ^ 2) 'lunghezza dello spostamento
            ' With Tg1 = 0.1 each barb lies √(0.1² + 0.9²)·L ≈ 0.906·L from the base at
            ' atan(0.1/0.9) ≈ 0.111 rad off the shaft. That places it 90% along the shaft and 10%
            ' of the shaft length to one side.
            Tg1 = 0.1

            La = Math.Sqrt(Tg1 ^ 2 + (1 - Tg1) ^ 2) * L1
            Lc = Math.Sqrt(Tg1 ^ 2 + (1 - Tg1) ^ 2) * L2
            ' A vertical arrow has no finite slope, so its angle is set to about π/2.
            If (Xg - Xp) <> 0 Then
                Tge = Math.Atan((Yg - Yp) / (Xg - Xp))
                ze = Math.Atan((Yg1 - Yp1) / (Xg1 - Xp1))
            Else
                Tge = 1.57079635
                ze = 1.57079635
            End If

            Tge1 = Math.Atan(Tg1 / (1 - Tg1))
            ze1 = Math.Atan(Tg1 / (1 - Tg1))


            ' Atan only returns angles between -π/2 and π/2, so for a force toward negative X the
            ' offsets are subtracted, which turns the barbs by π.
            If (Xg - Xp) > 0 Then

                X4 = Xp + La * Math.Cos(Tge - Tge1)
                Y4 = Yp + La * Math.Sin(Tge - Tge1)
                X5 = Xp + La * Math.Cos(Tge + Tge1)
                Y5 = Yp + La * Math.Sin(Tge + Tge1)

                X2 = Xp1 + Lc * Math.Cos(ze - ze1)
                Y2 = Yp1 + Lc * Math.Sin(ze - ze1)
                X3 = Xp1 + Lc * Math.Cos(ze + ze1)
                Y3 = Yp1 + Lc * Math.Sin(ze + ze1)

            End If

            If (Xg - Xp) < 0 Then


                X4 = Xp - La * Math.Cos(Tge - Tge1)
                Y4 = Yp - La * Math.Sin(Tge - Tge1)
                X5 = Xp - La * Math.Cos(Tge + Tge1)
                Y5 = Yp - La * Math.Sin(Tge + Tge1)

                X2 = Xp1 - Lc * Math.Cos(ze - ze1)
                Y2 = Yp1 - Lc * Math.Sin(ze - ze1)
                X3 = Xp1 - Lc * Math.Cos(ze + ze1)
                Y3 = Yp1 - Lc * Math.Sin(ze + ze1)

            End If

            ' For a vertical arrow the sign of the Y component decides whether the barbs point up
            ' or down.
            If (Xg - Xp) = 0 Then
                If Yg > Yp Then


                    X4 = Xp + La * Math.Cos(Tge - Tge1)
                    Y4 = Yp + La * Math.Sin(Tge - Tge1)
                    X5 = Xp + La * Math.Cos(Tge + Tge1)
                    Y5 = Yp + La * Math.Sin(Tge + Tge1)

                    X2 = Xp1 + Lc * Math.Cos(ze - ze1)
                    Y2 = Yp1 + Lc * Math.Sin(ze - ze1)
                    X3 = Xp1 + Lc * Math.Cos(ze + ze1)
                    Y3 = Yp1 + Lc * Math.Sin(ze + ze1)
                Else

                    X4 = Xp - La * Math.Cos(Tge - Tge1)
                    Y4 = Yp - La * Math.Sin(Tge - Tge1)
                    X5 = Xp - La * Math.Cos(Tge + Tge1)
                    Y5 = Yp - La * Math.Sin(Tge + Tge1)

                    X2 = Xp1 - Lc * Math.Cos(ze - ze1)
                    Y2 = Yp1 - Lc * Math.Sin(ze - ze1)
                    X3 = Xp1 - Lc * Math.Cos(ze + ze1)
                    Y3 = Yp1 - Lc * Math.Sin(ze + ze1)
                End If
            End If


            Rotire3D(Xp, Yp, Zp)
            ProiectieOblica(Xp, Yp, Zp)
            SchimbaCoordonate(Xp, Yp, X, Y, dX, dY)
            Rotire3D(Xg, Yg, Zg)
            ProiectieOblica(Xg, Yg, Zg)
            SchimbaCoordonate(Xg, Yg, X1, Y1, dX, dY)

            Rotire3D(X4, Y4, Z4)
            ProiectieOblica(X4, Y4, Z4)
            SchimbaCoordonate(X4, Y4, Xp4, Yp4, dX, dY)

            Rotire3D(X5, Y5, Z5)
            ProiectieOblica(X5, Y5, Z5)
            SchimbaCoordonate(X5, Y5, Xp5, Yp5, dX, dY)

            ' linee freccia

            On Error Resume Next


            ' The level is Tip / Grd times Levels, rounded by CShort; Tip 2.5, Grd 10 and 8 levels
            ' give 2. A result of 0 becomes level 1, and anything above Levels is clamped to
            ' Levels.
            Grd1 = 0

            Grd2 = Grd

            Zc = CShort((Math.Abs(Tip) - Grd1) / (Grd2 - Grd1) * Levels)
            If Zc = 0 Then Zc = 1
            If Zc > Levels Then Zc = Levels
            ' The shaft runs from the node to the tip, then the two barbs run from (X2, Y2) and
            ' (X3, Y3) back to the tip.
            VDDrawLine(cad.ActiveDocument, Xp1, Yp1, Xg1, Yg1, Color.FromArgb(RColor(Zc), GColor(Zc), BColor(Zc)))
            VDDrawLine(cad.ActiveDocument, X2, Y2, Xg1, Yg1, Color.FromArgb(RColor(Zc), GColor(Zc), BColor(Zc)))
            VDDrawLine(cad.ActiveDocument, X3, Y3, Xg1, Yg1, Color.FromArgb(RColor(Zc), GColor(Zc), BColor(Zc)))

            'disegno colore valore della freccia 

        Next I

        ' The legend spans from 0 to the largest magnitude.
        Me.ColorScale(Grd2, Grd1)

    End Sub

    ''' <summary>
    ''' Returns in MAxDispl the largest X-Y magnitude of the seismic force over all nodes for the
    ''' given stage and shape. It reads the same rows and columns as SeismicVector_Plot.
    ''' </summary>
    Public Sub MaxSeismicForces(ByRef MAxDispl As Double, ByRef Stage As Short, ByRef Shape As Object) 'Calcola il valore massimo delle forze sismiche nei nodi
        Dim I As Short
        Dim Stx, Ng As Short
        Dim rx, ry, L As Double
        ' Starting at 0 means a grid with no readable values yields 0.
        MAxDispl = 0
        Ng = ((2 * Shape - 2) + (2 * NMODES * (Stage - 1)))

        On Error Resume Next 'Questo comando fa si che se la fase a cui sta dando accesso l'utente non ha associati risultati la Max displ venga posta per default a 0 senza bloccare il programma. Il messaggio "Non esistono risultati associati" compare all'utente dalla chiamata della Routine Form_Fase_Display_Results.DispRis 
        For I = 1 To NrNoduri
            rx = ValR(Module_Dati.risultati.RisultatiCore.Frm_SeismicForces_VSFlexGrid1(I + 2, 1 + Ng))
            ry = ValR(Module_Dati.risultati.RisultatiCore.Frm_SeismicForces_VSFlexGrid1(I + 2, 2 + Ng))

            L = Math.Sqrt(rx ^ 2 + ry ^ 2)
            If MAxDispl < L Then MAxDispl = L
        Next I
    End Sub

End Class
