#Region "Imports"

Imports C1.Win.C1FlexGrid
Imports Dormeto
Imports Dormeto.Translation
Imports DalroDex.OutClass
Imports DalroDex.Risultati

#End Region

Partial Public Class DisegnoRisultati

#Region "Forze Interne"
    ''' <summary>
    ''' Draws the moment (red), shear (green) and axial (blue) diagrams of liners, nails, anchors
    ''' and geogrids for the stage named in testoFase. Only elements whose Stage is not later than
    ''' that stage are drawn. Yielded nails, anchors and geogrids are also marked in red when
    ''' requested.
    ''' </summary>
    Private Sub DisegnaForzeInterne()

        Dim Xa, Ya, x_appoggio, y_appoggio, x_appoggio_f, y_appoggio_f As Double
        ' The selected stage number, found from testoFase by the loop below. It is used in two
        ' ways throughout the method: as the upper bound of every Stage filter and, through
        ' contatorel, to choose which block of grid columns is read.
        Dim LoadCase_Stage As Short

        ' Y rotation is forced to 0 so Rotire3D tilts the diagrams only about the other axes. The
        ' saved value is put back as the method's last step; an early exit between here and there
        ' would leave it at 0.
        Dim rPart_Old As Single = RotireY
        RotireY = 0

        ' Each option is read once into a local at entry, so every block below works from the same
        ' settings for the whole call. part becomes Steps, the half-count of stations per element.
        Dim part As Integer = opzioniDisegno.Plot_Result_NumeroStazioni
        ' fatx becomes FattoreS. It multiplies each ordinate only when the point is transformed
        ' for drawing, after Sk has already been normalised, so it stretches every diagram alike
        ' without changing which element sets the peak.
        Dim fatx As Single = opzioniDisegno.Plot_Result_FattoreScalaForzeInterne
        ' M, T and N select the moment, shear and axial blocks through Pr1, Pr2 and Pr3. They are
        ' independent, so any combination can be drawn in one call, each in its own colour over
        ' the same elements.
        Dim M As Boolean = opzioniDisegno.PlotResult_ReazioniM
        Dim T As Boolean = opzioniDisegno.PlotResult_ReazioniT
        Dim N As Boolean = opzioniDisegno.PlotResult_ReazioniN
        ' The element switches become 0/1 integers, and each block tests a pair such as Pr1 = 1
        ' And mostraEL = 1. mostraEL gates liners, mostraCH nail segments, mostraAC anchor
        ' elements and mostraGE geogrids. Moment and shear blocks exist only for liners and nail
        ' segments.
        Dim mostraEL As Integer = If(opzioniDisegno.PlotResult_ElementiLineari, 1, 0)
        Dim mostraCH As Integer = If(opzioniDisegno.PlotResult_Chiodi, 1, 0)
        Dim mostraAC As Integer = If(opzioniDisegno.PlotResult_Ancoraggi, 1, 0)
        Dim mostraGE As Integer = If(opzioniDisegno.PlotResult_Geogriglie, 1, 0)
        ' When this switch is on, the yield marking runs for nail segments, anchor elements and
        ' geogrids whatever M, T and N say. It is not gated by mostraCH, mostraAC or mostraGE.
        Dim mostraELsnevrati As Integer = If(opzioniDisegno.PlotResult_MostraElemSnervati, 1, 0)

        ' These are used as normalisers rather than for what their names suggest: xi_oriz holds
        ' the largest liner end moment, yi_oriz the largest liner end shear, and lung_oriz the
        ' largest axial force across all element families. pendenza carries the third component of
        ' a transformed point.
        Dim xi_oriz, yi_oriz, lung_oriz, pendenza As Double
        ' Working coordinates. xi, Yi, ZI and xf, yf, zf first hold an element's ends for the
        ' direction cosines. They are then reassigned to each line's endpoints before Rotire3D and
        ' ProiectieOblica, so no value carries from one drawn line to the next. xo, yo, zo and
        ' xIni, Yini hold the transformed points.
        Dim xi, Yi, ZI, xf, yf, zf, xIni, Yini, xo, yo, zo As Double
        ' Set to 3, 3 and 1 immediately before every ProdMat call. They are passed alongside the
        ' 3x3 matrix and the 3x1 column it multiplies.
        Dim RIGA, index_righe, index_colonne As Short

        ' Declared 0 to 3, but only indices 1 to 3 are used. TBorder has the local axes as rows,
        ' TBorder_t is its transpose, TGlobal_rel_loc holds one local point in column 1, and
        ' TRel_t receives the product.
        Dim TBorder(3, 3), TBorder_t(3, 3), TGlobal_rel_loc(3, 3), TRel_t(3, 3) As Double
        ' lato_sx_x, lato_sx_y and lato_sx_z form the vector from an element's first end to its
        ' second. Dividing that vector by lung gives the direction cosines CosA, CosB and CosG.
        Dim lato_sx_x, lato_sx_y, lato_sx_z, lung, CosA, CosB, CosG, Cosi As Double
        ' Per-element values read from the result grids. In the bending blocks Qm and Qt come from
        ' columns 2 and 5, but Qm is reused for the column 1 axial force in the axial blocks. MI
        ' is the angle fed to every Cos and Sin in the matrix and is set to 0 for each element.
        Dim Qm, Qt, HP, VP, MI As Double
        ' Saved first end of the current anchor element. It is the origin of every drawn anchor
        ' point.
        Dim xi_appo, yi_appo As Double
        '------------------------------------------------------------------------------
        Dim Steps As Short = part
        Dim FattoreS As Double = fatx

        ' contatorel is the column offset of the selected stage, and jf indexes elements. ij2
        ' indexes stations in the drawing loops, but it also indexes stages in the stage search
        ' and geogrids in the final yield loop.
        Dim contatorel, jf, ij2 As Short
        ' Guarded upper bounds for the geogrid, anchor and nail-segment arrays. A value of 0 makes
        ' every loop bounded by it run no iterations.
        Dim nGeo, nBoltEl, nBoltSeg As Short

        ' UBound raises an error when the array has never been dimensioned. The handler sets the
        ' count to 0, and Resume Next continues at the GoTo after the failing line, so nGeo,
        ' nBoltEl and nBoltSeg are 0 for an empty model instead of stopping the method. The same
        ' pattern repeats for the next two arrays.
        On Error GoTo ErroreGeo
        nGeo = UBound(G_Geosynthetics)
        ' When UBound succeeds, this jump skips the handler. Without it, control would fall into
        ' ErroreGeo and set nGeo to 0 for a valid array.
        GoTo 11
ErroreGeo:
        nGeo = 0
        Resume Next
11:
        ' Each array has its own handler and label, so a failure on one count leaves the counts
        ' already read untouched.
        On Error GoTo ErroreAncoraggi
        nBoltEl = UBound(G_BoltElements)
        GoTo 22
ErroreAncoraggi:
        nBoltEl = 0
        Resume Next
22:
        On Error GoTo ErroreSegmenti
        nBoltSeg = UBound(G_BoltSegments)
        GoTo 33
ErroreSegmenti:
        nBoltSeg = 0
        Resume Next
33:
        ' Arrays run from 0 to 2·Steps, giving 2·Steps + 1 stations, both ends included. For
        ' example Steps = 5 gives stations at 0, L/10, ..., L.
        Dim Sk(2 * Steps) As Double
        ' Zk holds station distances along the element and Sk the matching ordinates. Both are
        ' shared by every block and every element. Each station loop rewrites all 2·Steps + 1
        ' entries before the drawing loop reads them.
        Dim Zk(2 * Steps) As Double

        ' Pr1, Pr2 and Pr3 are 0/1 copies of M, T and N.
        Dim Pr1 As Short = If(M = True, 1, 0)
        Dim Pr2 As Short = If(T = True, 1, 0)
        Dim Pr3 As Short = If(N = True, 1, 0)

        ' ============ FORZE INTERNE ===============

        For ij2 = 1 To UBound(G_StageConstruction)
            ' The stage number is matched against the caption text sf(22868) & n. If nothing
            ' matches, LoadCase_Stage stays 0, and only elements with Stage ≤ 0 pass the filters
            ' below.
            If testoFase = sf(22868) & ij2 Then LoadCase_Stage = ij2
        Next ij2

        '   --------momento----------

        If Pr1 = 1 And mostraEL = 1 Then
            ' From here a failing statement is skipped. A grid read that fails leaves Qm, Qt, HP
            ' or VP holding the previous element's value.
            On Error Resume Next
            ' Grids 3 and 4 hold six columns per stage, so stage n starts at column offset 6n - 6.
            ' Relative to that offset, column 1 is read as the axial force, columns 2 and 5 as Qm
            ' and Qt, and columns 3 and 6 as the end moments HP and VP. For stage 3 the offset is
            ' 12, so HP is in column 15. Element jf is always in row jf + 1.
            contatorel = 6 * LoadCase_Stage - 6

            ' The maximum starts at 0 and only grows, so once the scan ends it holds the largest
            ' |HP| or |VP| over active liners. For example, end moments 12, -30 and 8 leave 30.
            xi_oriz = 0
            For jf = 1 To UBound(G_LinerElements)
                If G_LinerElements(jf).Stage <= LoadCase_Stage Then

                    ' These reads only feed the maximum. The drawing pass reads the same four
                    ' cells again for each element.
                    HP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 3 + contatorel))
                    VP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 6 + contatorel))

                    ' xi_oriz collects the largest absolute end moment (columns 3 and 6) over
                    ' liners already built in this stage. It is the only normaliser for the liner
                    ' moment diagram, so elements from later stages never change the scale.
                    If xi_oriz < Math.Abs(HP) Then xi_oriz = Math.Abs(HP)
                    If xi_oriz < Math.Abs(VP) Then xi_oriz = Math.Abs(VP)
                End If

            Next jf

            'disegno scritture valori

            For jf = 1 To UBound(G_LinerElements)
                ' PuntoMedio computes the label position from the two liner nodes in model
                ' coordinates. The result goes to dwPrint without Rotire3D or ProiectieOblica,
                ' unlike every diagram point, so the text keeps the unrotated position.
                Dim punto_medio As PointF = PuntoMedio(New PointF(CSng(G_LinerNodes(G_LinerElements(jf).LNodes(1)).x), CSng(G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y)), New PointF(CSng(G_LinerNodes(G_LinerElements(jf).LNodes(2)).x), CSng(G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y)))
                ' The label is columns 2 and 5 joined by a slash, with the unit daN, written in
                ' blue at the element midpoint. It is written before the stage filter, so every
                ' liner gets a label.
                cad.ActiveDocument.dwPrint((Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 2 + contatorel))) & "/" & Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 5 + contatorel))) & " daN"), CDbl(punto_medio.X), CDbl(punto_medio.Y), CDbl(opzioniDisegno.AltezzaTesti), 0, System.Drawing.Color.Blue)
                ' Only liners built by the selected stage get a diagram. Later liners keep just
                ' the label printed above.
                If G_LinerElements(jf).Stage <= LoadCase_Stage Then

                    MI = 0
                    ' Columns 2 and 5 feed the (Qm - Qt) curvature term here. In the shear block
                    ' the same two columns also set the scale maximum.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 2 + contatorel)) 'so sx
                    Qt = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 5 + contatorel)) 'so dx
                    HP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 3 + contatorel))
                    VP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 6 + contatorel))

                    'asse locale x dalla proiezione dell'asse
                    xi = G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                    ' ZI and zf are set to 0, so the element is treated as lying in the plane z =
                    ' 0, and CosG below comes out as 0.
                    Yi = G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                    ZI = 0
                    xf = G_LinerNodes(G_LinerElements(jf).LNodes(2)).x
                    yf = G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y
                    zf = 0
                    ' The vector runs from LNodes(1) to LNodes(2), so node order fixes local x.
                    ' Every drawn point is offset from LNodes(1), so swapping the nodes makes the
                    ' stations run the other way.
                    lato_sx_x = xf - xi
                    lato_sx_y = yf - Yi
                    lato_sx_z = zf - ZI
                    ' This length only normalises the direction vector. The stations use the value
                    ' recomputed after the transpose.
                    lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                    CosA = lato_sx_x / lung
                    CosB = lato_sx_y / lung
                    CosG = lato_sx_z / lung
                    ' Every z coordinate here is 0, so CosG is 0 and Cosi equals |CosA|. Cosi is
                    ' zero only for a vertical element, and that case takes the second matrix
                    ' below. MI is always 0, so every sine term drops out.
                    Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)

                    'conta: matrice di trasformazione dal locale al globale 3x3
                    If Cosi <> 0 Then
                        ' Rows of TBorder are the local axes expressed in global coordinates. For
                        ' an element from (0,0) to (3,4): L = 5, CosA = 0.6, CosB = 0.8, and the
                        ' rows come out as (0.6, 0.8, 0), (-0.8, 0.6, 0) and (0, 0, 1). Local y is
                        ' therefore the element axis turned 90° anticlockwise, and a positive
                        ' ordinate is drawn on that side.
                        TBorder(1, 1) = CosA
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = CosG
                        ' With MI = 0 the second row reduces to (-CosA·CosB/Cosi, Cosi, 0). Its y
                        ' component Cosi is never negative, so local y never points downward. For
                        ' an element from (0,0) to (-3,4) the rows become (-0.6, 0.8, 0), (0.8,
                        ' 0.6, 0) and (0, 0, -1), so local y is then the axis turned clockwise,
                        ' not anticlockwise.
                        TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                        TBorder(2, 2) = Cosi * Math.Cos(MI)
                        TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                        TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                        TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                        ' TBorder(3,3) reduces to CosA/Cosi, which is +1 or -1. In both cases the
                        ' determinant stays +1, so the matrix is a pure rotation and its transpose
                        ' is its inverse.
                        TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                    End If

                    ' Vertical element. With MI = 0 the rows become (0, CosB, 0), (-CosB, 0, 0)
                    ' and (0, 0, 1). For an upward element (CosB = 1) local x points to global +y
                    ' and local y points to global -x. This matches the limit of the general
                    ' branch as CosA goes to 0. The two If blocks are mutually exclusive, so
                    ' exactly one of them fills TBorder.
                    If Cosi = 0 Then
                        TBorder(1, 1) = 0
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = 0
                        ' For a downward element (CosB = -1) the rows are (0, -1, 0), (1, 0, 0)
                        ' and (0, 0, 1). Local y then points to global +x, the opposite of the
                        ' upward case.
                        TBorder(2, 1) = -CosB * Math.Cos(MI)
                        TBorder(2, 2) = 0
                        TBorder(2, 3) = Math.Sin(MI)
                        TBorder(3, 1) = CosB * Math.Sin(MI)
                        TBorder(3, 2) = 0
                        TBorder(3, 3) = Math.Cos(MI)
                    End If
                    'conta: da coordinate globali a locali
                    Transpusa3(TBorder, TBorder_t)

                    ' This equals the lung used for the cosines because z is 0. It is taken again
                    ' straight from the node array, so the last station falls on LNodes(2).
                    lung = Math.Sqrt((G_LinerNodes(G_LinerElements(jf).LNodes(1)).x - G_LinerNodes(G_LinerElements(jf).LNodes(2)).x) ^ 2 + (G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y - G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y) ^ 2)
                    For ij2 = 0 To 2 * Steps
                        ' Stations are evenly spaced. For lung = 2 and Steps = 5 they are 0, 0.2,
                        ' 0.4, …, 2, with the midpoint at ij2 = 5.
                        Zk(ij2) = (ij2 * (lung)) / (2 * Steps)
                        ' Moment at station z follows M(z) = HP + (VP - HP + (Qm - Qt)·L/2)·z/L -
                        ' (Qm - Qt)/L·z²/2. At z = 0 it gives HP and at z = L it gives VP, so the
                        ' curve always passes through the two end values read from the grid; the
                        ' (Qm - Qt) term bends it into a parabola. For example HP = 10, VP = 20,
                        ' Qm - Qt = 4 and L = 2 give 10 + 14·0.5 - 2·0.5 = 16 at midspan, one unit
                        ' above the straight line between the ends (qL²/8 with q = 2). If Qm
                        ' equals Qt the diagram is a straight line.
                        Sk(ij2) = HP + (VP - HP + (Qm - Qt) * lung / 2) * Zk(ij2) / lung - (Qm - Qt) / lung * Zk(ij2) ^ 2 / 2
                        ' Dividing by the largest |moment| among active liners gives the peak
                        ' moment an ordinate of 10 before FattoreS is applied. For example M = 16
                        ' with xi_oriz = 20 plots at -8. The minus sign puts positive moments on
                        ' the local -y side.
                        Sk(ij2) = -Sk(ij2) / xi_oriz * 10
                    Next ij2
                    '     -----------Fine calcolo transv----------

                    '      Disegno
                    For ij2 = 0 To 2 * Steps
                        ' Each station draws up to two lines. From the second station on, an
                        ' outline segment joins the previous ordinate to the current one. A hatch
                        ' line from the axis to the ordinate is always drawn. With Steps = 5 that
                        ' is 11 hatches and 10 outline segments per element.
                        If (ij2 > 0) Then

                            ' The previous station's local point (distance, scaled ordinate, 0) is
                            ' transformed first. Together with the current station it gives one
                            ' outline segment.
                            TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                            TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ' TBorder_t is multiplied as a 3x3 matrix by the 3x1 column (station,
                            ' ordinate, 0). TRel_t(1..3, 1) is read back as the global offset from
                            ' the element's first node. Because TBorder is orthonormal, its
                            ' transpose is its inverse, so this maps local to global.
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            ' Adding LNodes(1) turns the rotated local offset into an absolute
                            ' model point. Every liner diagram point uses that same origin.
                            xIni = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                            Yini = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                            ' The third component is always 0 for these inputs, but it is passed
                            ' to Rotire3D as the z coordinate.
                            pendenza = TRel_t(3, 1) + 0

                            ' The current station's local point, which is the second end of the
                            ' outline segment.
                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                            yo = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            ' Both endpoints get the same rotation followed by the same
                            ' projection. Outline and hatch endpoints computed from the same
                            ' station therefore stay together after projection.
                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            ' Colour identifies the quantity: red for moment, green in the shear
                            ' blocks and blue in the axial blocks.
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(255, 0, 0))
                            ' The scaling by 1000 happens after VDDrawLine. It affects only the
                            ' values handed to SchimbaCoordonate, never the line already drawn.
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000
                            ' Called for the start point and then the end point, each time with
                            ' the same Xa and Ya arguments.
                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                        End If

                        ' The axis point is the station itself with zero ordinate, which
                        ' transforms to a point on the element line.
                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = 0
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xIni = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                        Yini = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                        pendenza = TRel_t(3, 1) + 0

                        ' The diagram point at the same station. The hatch runs from the axis
                        ' point to this point.
                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xo = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                        yo = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                        zo = TRel_t(3, 1) + 0

                        xi = xIni
                        Yi = Yini
                        ZI = pendenza

                        xf = xo
                        yf = yo
                        zf = zo

                        Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                        ' At ij2 = 0 and ij2 = 2·Steps these hatch lines close the diagram against
                        ' the element ends. Where Sk is 0, the hatch has zero length.
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(255, 0, 0))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    Next ij2

                End If
            Next jf
        End If

        '   --------chiodi - micropali - ancoraggi ------------
        If Pr1 = 1 And mostraCH = 1 Then
            ' Grid 3 holds nail segments in the same six-columns-per-stage layout as liner grid 4,
            ' so the same offset formula applies.
            contatorel = 6 * LoadCase_Stage - 6

            On Error Resume Next
            ' This loop is bounded by UBound(G_BoltSegments) directly. The axial and yield passes
            ' over the same array use nBoltSeg instead.
            For jf = 1 To UBound(G_BoltSegments)
                ' The label position comes from the segment's own stored end coordinates, not from
                ' a node array. Like the liner labels, it is neither rotated nor projected.
                Dim punto_medio As PointF = PuntoMedio(New PointF(CSng(G_BoltSegments(jf).X1), CSng(G_BoltSegments(jf).Y1)), New PointF(CSng(G_BoltSegments(jf).x2), CSng(G_BoltSegments(jf).y2)))
                cad.ActiveDocument.dwPrint((Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 2 + contatorel))) & "/" & Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 5 + contatorel))) & " daN"), CDbl(punto_medio.X), CDbl(punto_medio.Y), CDbl(opzioniDisegno.AltezzaTesti), 0, System.Drawing.Color.Blue)

                ' Only segments built by the selected stage get a diagram, while every segment
                ' still gets its label above.
                If G_BoltSegments(jf).Stage <= LoadCase_Stage Then

                    MI = 0

                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 2 + contatorel)) 'so sx
                    Qt = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 5 + contatorel)) 'so dx
                    ' HP and VP are the end moments that the straight-line nail diagram joins.
                    HP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 3 + contatorel))
                    VP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 6 + contatorel))

                    'asse locale x dalla proiezione dell'asse
                    xi = G_BoltSegments(jf).X1
                    Yi = G_BoltSegments(jf).Y1
                    ZI = 0
                    xf = G_BoltSegments(jf).x2
                    yf = G_BoltSegments(jf).y2
                    zf = 0
                    lato_sx_x = xf - xi
                    lato_sx_y = yf - Yi
                    lato_sx_z = zf - ZI
                    ' Here the length only gives the direction cosines. Station spacing uses the
                    ' stored length set below.
                    lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                    CosA = lato_sx_x / lung
                    CosB = lato_sx_y / lung
                    CosG = lato_sx_z / lung
                    Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)
                    'conta: matrice di trasformazione dal locale al globale 3x3
                    If Cosi <> 0 Then
                        TBorder(1, 1) = CosA
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = CosG
                        TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                        TBorder(2, 2) = Cosi * Math.Cos(MI)
                        TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                        TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                        TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                        TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                    End If
                    If Cosi = 0 Then
                        TBorder(1, 1) = 0
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = 0
                        TBorder(2, 1) = -CosB * Math.Cos(MI)
                        TBorder(2, 2) = 0
                        TBorder(2, 3) = Math.Sin(MI)
                        TBorder(3, 1) = CosB * Math.Sin(MI)
                        TBorder(3, 2) = 0
                        TBorder(3, 3) = Math.Cos(MI)
                    End If
                    'conta: da coordinate globali a locali
                    Transpusa3(TBorder, TBorder_t)

                    ' Stations are spaced on the stored segment length, not on the distance
                    ' between X1,Y1 and x2,y2. The last station reaches the far node only when the
                    ' two values agree.
                    lung = G_BoltSegments(jf).lung

                    ' Unlike the shear blocks, the nail and liner moment ordinates get no sign
                    ' change based on the element's direction. Every element puts positive moment
                    ' on its local -y side.
                    For ij2 = 0 To 2 * Steps
                        ' Stations split the stored segment length. With lung = 3 and Steps = 5
                        ' they are 0, 0.3, …, 3.
                        Zk(ij2) = (ij2 * (lung)) / (2 * Steps)
                        ' Nail moments are interpolated linearly between HP and VP, with no
                        ' distributed-load term, unlike liners.
                        Sk(ij2) = HP + (VP - HP) * Zk(ij2) / lung
                        ' Nail diagrams use a fixed divisor of 100 instead of a maximum over all
                        ' nails, so their size does not change with the other elements. For
                        ' example HP = 200 and VP = -100 give 50 at midspan, which plots at -0.5
                        ' before FattoreS.
                        Sk(ij2) = -Sk(ij2) / 100
                    Next ij2
                    '     -----------Fine calcolo transv----------
                    '      Disegno
                    For ij2 = 0 To 2 * Steps

                        If (ij2 > 0) Then
                            TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                            TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            ' Every nail diagram point is offset from X1, Y1, the segment's first
                            ' end.
                            xIni = TRel_t(1, 1) + G_BoltSegments(jf).X1
                            Yini = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                            pendenza = TRel_t(3, 1) + 0

                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + G_BoltSegments(jf).X1
                            yo = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            ' Nail moments use the same red as liner moments.
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(255, 0, 0))
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000
                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                        End If

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = 0
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xIni = TRel_t(1, 1) + G_BoltSegments(jf).X1
                        Yini = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                        pendenza = TRel_t(3, 1) + 0

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xo = TRel_t(1, 1) + G_BoltSegments(jf).X1
                        yo = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                        zo = TRel_t(3, 1) + 0

                        xi = xIni
                        Yi = Yini
                        ZI = pendenza

                        xf = xo
                        yf = yo
                        zf = zo

                        Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(255, 0, 0))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)
                    Next ij2

                End If

            Next jf
        End If

        '   --------taglio----------
        If Pr2 = 1 And mostraEL = 1 Then

            ' Liner grid 4 is read with the same six-column offset as in the moment block.
            contatorel = 6 * LoadCase_Stage - 6
            On Error Resume Next
            ' Starts at 0 and keeps the largest |Qm| or |Qt| over active liners, so every liner
            ' shear diagram is scaled against the same peak. For example, end shears 4, -9 and 6
            ' leave 9.
            yi_oriz = 0
            For jf = 1 To UBound(G_LinerElements)
                If G_LinerElements(jf).Stage <= LoadCase_Stage Then

                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 2 + contatorel))
                    Qt = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 5 + contatorel))

                    ' The shear scale comes from the grid end shears in columns 2 and 5, not from
                    ' the V(z) values actually drawn.
                    If yi_oriz < Math.Abs(Qm) Then yi_oriz = Math.Abs(Qm)
                    If yi_oriz < Math.Abs(Qt) Then yi_oriz = Math.Abs(Qt)
                End If
            Next jf

            'disegno scritture valori
            For jf = 1 To UBound(G_LinerElements)
                ' This is the same label as in the moment block, built from columns 2 and 5. When
                ' moment and shear are both on, each liner gets this text printed twice at the
                ' same spot.
                Dim punto_medio As PointF = PuntoMedio(New PointF(CSng(G_LinerNodes(G_LinerElements(jf).LNodes(1)).x), CSng(G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y)), New PointF(CSng(G_LinerNodes(G_LinerElements(jf).LNodes(2)).x), CSng(G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y)))
                cad.ActiveDocument.dwPrint((Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 2 + contatorel))) & "/" & Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 5 + contatorel))) & " daN"), CDbl(punto_medio.X), CDbl(punto_medio.Y), CDbl(opzioniDisegno.AltezzaTesti), 0, System.Drawing.Color.Blue)

                ' Diagrams are limited to liners built by the selected stage, as in the moment
                ' block.
                If G_LinerElements(jf).Stage <= LoadCase_Stage Then
                    MI = 0
                    ' HP and VP enter the shear through their difference over the length, and Qm
                    ' and Qt through the slope term.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 2 + contatorel)) 'so sx
                    Qt = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 5 + contatorel)) 'so dx
                    HP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 3 + contatorel))
                    VP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 6 + contatorel))

                    'asse locale x dalla proiezione dell'asse
                    xi = G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                    Yi = G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                    ZI = 0
                    xf = G_LinerNodes(G_LinerElements(jf).LNodes(2)).x
                    yf = G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y
                    zf = 0
                    ' Besides fixing local x, lato_sx_x and lato_sx_y also decide below which side
                    ' the shear is drawn on.
                    lato_sx_x = xf - xi
                    lato_sx_y = yf - Yi
                    lato_sx_z = zf - ZI
                    lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                    CosA = lato_sx_x / lung
                    CosB = lato_sx_y / lung
                    CosG = lato_sx_z / lung
                    Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)
                    'conta: matrice di trasformazione dal locale al globale 3x3
                    If Cosi <> 0 Then
                        TBorder(1, 1) = CosA
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = CosG
                        TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                        TBorder(2, 2) = Cosi * Math.Cos(MI)
                        TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                        TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                        TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                        TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                    End If
                    If Cosi = 0 Then
                        TBorder(1, 1) = 0
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = 0
                        TBorder(2, 1) = -CosB * Math.Cos(MI)
                        TBorder(2, 2) = 0
                        TBorder(2, 3) = Math.Sin(MI)
                        TBorder(3, 1) = CosB * Math.Sin(MI)
                        TBorder(3, 2) = 0
                        TBorder(3, 3) = Math.Cos(MI)
                    End If
                    'conta: da coordinate globali a locali
                    Transpusa3(TBorder, TBorder_t)

                    ' The plane length sets both the station spacing and the 1/lung factors in the
                    ' shear formula.
                    lung = Math.Sqrt((G_LinerNodes(G_LinerElements(jf).LNodes(1)).x - G_LinerNodes(G_LinerElements(jf).LNodes(2)).x) ^ 2 + (G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y - G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y) ^ 2)
                    For ij2 = 0 To 2 * Steps
                        Zk(ij2) = (ij2 * (lung)) / (2 * Steps)
                        ' Shear is the derivative of the moment parabola used above: V(z) = (VP -
                        ' HP + (Qm - Qt)·L/2)/L - (Qm - Qt)/L·z. With the same numbers (HP 10, VP
                        ' 20, Qm - Qt 4, L 2) it runs linearly from 7 at the start node to 3 at
                        ' the end node, with 5 at midspan. Any change to the moment formula needs
                        ' the matching change here, or the two diagrams stop agreeing.
                        Sk(ij2) = (VP - HP + (Qm - Qt) * lung / 2) / lung - (Qm - Qt) / lung * Zk(ij2)

                        'se le forze scendono il diagramma sta rivolto nel verso positivo
                        If lato_sx_x >= 0 And lato_sx_y >= 0 Then
                            ' The sign flips only when the element runs right and up, with both
                            ' components ≥ 0. For (0,0)→(3,4), V = 5 and yi_oriz = 10 give -5,
                            ' while the same V on (3,4)→(0,0) gives +5. Both elements have local y
                            ' (-0.8, 0.6), so their diagrams fall on opposite sides. A leftward
                            ' horizontal or downward vertical element also takes the unflipped
                            ' branch.
                            Sk(ij2) = -Sk(ij2) / yi_oriz * 10
                        Else
                            Sk(ij2) = Sk(ij2) / yi_oriz * 10
                        End If
                    Next ij2

                    ' The same two-lines-per-station drawing as in the moment block, here in
                    ' green.
                    For ij2 = 0 To 2 * Steps
                        If (ij2 > 0) Then '----------- disegna lista t------
                            TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                            TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xIni = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                            Yini = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                            pendenza = TRel_t(3, 1) + 0

                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                            yo = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 255, 0))
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000
                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                        End If
                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = 0
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xIni = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                        Yini = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                        pendenza = TRel_t(3, 1) + 0

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xo = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                        yo = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                        zo = TRel_t(3, 1) + 0

                        xi = xIni
                        Yi = Yini
                        ZI = pendenza

                        xf = xo
                        yf = yo
                        zf = zo

                        Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 255, 0))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    Next ij2

                End If

            Next jf
        End If

        If Pr2 = 1 And mostraCH = 1 Then
            ' Grid 3 is read with the six-column offset, as in the nail moment block.
            contatorel = 6 * LoadCase_Stage - 6
            On Error Resume Next

            ' Bounded by UBound directly, like the nail moment pass.
            For jf = 1 To UBound(G_BoltSegments)
                Dim punto_medio As PointF = PuntoMedio(New PointF(CSng(G_BoltSegments(jf).X1), CSng(G_BoltSegments(jf).Y1)), New PointF(CSng(G_BoltSegments(jf).x2), CSng(G_BoltSegments(jf).y2)))
                cad.ActiveDocument.dwPrint((Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 2 + contatorel))) & "/" & Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 5 + contatorel))) & " daN"), CDbl(punto_medio.X), CDbl(punto_medio.Y), CDbl(opzioniDisegno.AltezzaTesti), 0, System.Drawing.Color.Blue)

                If G_BoltSegments(jf).Stage <= LoadCase_Stage Then

                    MI = 0
                    On Error Resume Next
                    ' All four end values feed the nail shear formula below, whereas the nail
                    ' moment uses only HP and VP.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 2 + contatorel)) 'so sx
                    Qt = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 5 + contatorel)) 'so dx
                    HP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 3 + contatorel))
                    VP = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 6 + contatorel))

                    'asse locale x dalla proiezione dell'asse
                    xi = G_BoltSegments(jf).X1
                    Yi = G_BoltSegments(jf).Y1
                    ZI = 0
                    xf = G_BoltSegments(jf).x2
                    yf = G_BoltSegments(jf).y2
                    zf = 0
                    lato_sx_x = xf - xi
                    lato_sx_y = yf - Yi
                    lato_sx_z = zf - ZI
                    lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                    CosA = lato_sx_x / lung
                    CosB = lato_sx_y / lung
                    CosG = lato_sx_z / lung
                    Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)
                    'conta: matrice di trasformazione dal locale al globale 3x3
                    If Cosi <> 0 Then
                        TBorder(1, 1) = CosA
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = CosG
                        TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                        TBorder(2, 2) = Cosi * Math.Cos(MI)
                        TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                        TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                        TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                        TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                    End If
                    If Cosi = 0 Then
                        TBorder(1, 1) = 0
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = 0
                        TBorder(2, 1) = -CosB * Math.Cos(MI)
                        TBorder(2, 2) = 0
                        TBorder(2, 3) = Math.Sin(MI)
                        TBorder(3, 1) = CosB * Math.Sin(MI)
                        TBorder(3, 2) = 0
                        TBorder(3, 3) = Math.Cos(MI)
                    End If
                    'conta: da coordinate globali a locali
                    Transpusa3(TBorder, TBorder_t)

                    ' The stored length sets the station spacing and the 1/lung factors in the
                    ' shear formula, while the cosines above come from the coordinates.
                    lung = G_BoltSegments(jf).lung
                    For ij2 = 0 To 2 * Steps
                        Zk(ij2) = (ij2 * (lung)) / (2 * Steps)
                        ' Same derivative form as the liner shear, built from the nail's own end
                        ' values. For HP 0, VP 6, Qm - Qt 0 and lung 3 the shear is a constant 2,
                        ' which plots at -0.02 on a right-and-up segment before FattoreS.
                        Sk(ij2) = (VP - HP + (Qm - Qt) * lung / 2) / lung - (Qm - Qt) / lung * Zk(ij2)
                        'se le forze scendono il diagramma sta rivolto nel verso positivo
                        If lato_sx_x >= 0 And lato_sx_y >= 0 Then
                            ' Same orientation rule as the liner shear, but with the fixed divisor
                            ' of 100 used for nails.
                            Sk(ij2) = -Sk(ij2) / 100
                        Else
                            ' The unflipped branch, using the same fixed divisor of 100.
                            Sk(ij2) = Sk(ij2) / 100
                        End If
                    Next ij2
                    For ij2 = 0 To 2 * Steps
                        If (ij2 > 0) Then '----------- disegna lista t------
                            TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                            TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xIni = TRel_t(1, 1) + G_BoltSegments(jf).X1
                            Yini = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                            pendenza = TRel_t(3, 1) + 0

                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + G_BoltSegments(jf).X1
                            yo = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 255, 0))
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000

                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)
                        End If

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = 0
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xIni = TRel_t(1, 1) + G_BoltSegments(jf).X1
                        Yini = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                        pendenza = TRel_t(3, 1) + 0

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xo = TRel_t(1, 1) + G_BoltSegments(jf).X1
                        yo = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                        zo = TRel_t(3, 1) + 0

                        xi = xIni
                        Yi = Yini
                        ZI = pendenza

                        xf = xo
                        yf = yo
                        zf = zo

                        Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 255, 0))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    Next ij2

                End If

            Next jf
        End If

        ' The earlier blocks set On Error Resume Next only inside their own If. Without this line,
        ' a failure in the shared scan would jump to ErroreSegmenti, the last handler installed.
        On Error Resume Next
        ' lung_oriz is one maximum |N| taken over active liners, nail segments, sf(5186)
        ' anchors and geogrids together. All axial diagrams therefore share a single scale and can
        ' be compared directly. It is computed even when the axial plot is off.
        lung_oriz = 0
        ' Liners and nail segments use the six-column layout, so the offset is set to 6n - 6 for
        ' the first two scans.
        contatorel = 6 * LoadCase_Stage - 6
        ' Liners are scanned whatever mostraEL says, so hidden liners still affect the axial scale
        ' of the families that are drawn.
        For jf = 1 To UBound(G_LinerElements)

            If G_LinerElements(jf).Stage <= LoadCase_Stage Then
                On Error Resume Next
                ' Column 1 of each stage block holds the axial force.
                Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 1 + contatorel))
                If lung_oriz < Math.Abs(Qm) Then lung_oriz = Math.Abs(Qm)
            End If
        Next jf

        ' The loop uses the guarded count, so it is skipped when G_BoltSegments was never
        ' dimensioned.
        For jf = 1 To nBoltSeg

            ' Only segments built by the selected stage affect the shared scale.
            If G_BoltSegments(jf).Stage <= LoadCase_Stage Then
                On Error Resume Next
                Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 1 + contatorel))
                If lung_oriz < Math.Abs(Qm) Then lung_oriz = Math.Abs(Qm)
            End If
        Next jf

        ' Grids 5 and 6 (geogrids and anchors) hold only two columns per stage, so the offset
        ' switches to 2n - 2. For stage 3 the offset is 4 and the axial force is in column 5. Any
        ' block reading those grids must reset contatorel this way before use.
        contatorel = 2 * LoadCase_Stage - 2

        ' Anchor elements are read from grid 6 with the two-column offset set just above.
        For jf = 1 To nBoltEl

            ' Only elements whose ModelType is exactly sf(5186) contribute to the shared
            ' axial scale. Other bolt element types are ignored here and in the anchor blocks
            ' below.
            If G_BoltElements(jf).Stage <= LoadCase_Stage And G_BoltElements(jf).ModelType = sf(5186) Then
                On Error Resume Next
                Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid6(jf + 1, 1 + contatorel))
                If lung_oriz < Math.Abs(Qm) Then lung_oriz = Math.Abs(Qm)
            End If
        Next jf

        ' Geogrids are read from grid 5 with the same two-column offset.
        For jf = 1 To nGeo

            If G_Geosynthetics(jf).Stage <= LoadCase_Stage Then
                On Error Resume Next
                Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid5(jf + 1, 1 + contatorel))
                If lung_oriz < Math.Abs(Qm) Then lung_oriz = Math.Abs(Qm)
            End If
        Next jf

        If Pr3 = 1 And mostraEL = 1 Then
            ' The scan above left contatorel at the two-column value, so it is set back to 6n - 6
            ' before grid 4 is read. For stage 2 the offset becomes 6 instead of 2.
            contatorel = 6 * LoadCase_Stage - 6

            For jf = 1 To UBound(G_LinerElements)
                Dim punto_medio As PointF = PuntoMedio(New PointF(CSng(G_LinerNodes(G_LinerElements(jf).LNodes(1)).x), CSng(G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y)), New PointF(CSng(G_LinerNodes(G_LinerElements(jf).LNodes(2)).x), CSng(G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y)))
                ' The axial label shows column 1 alone, not the two-value form used for bending.
                cad.ActiveDocument.dwPrint(Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 1 + contatorel))) & " daN", CDbl(punto_medio.X), CDbl(punto_medio.Y), CDbl(opzioniDisegno.AltezzaTesti), 0, System.Drawing.Color.Blue)

                If G_LinerElements(jf).Stage <= LoadCase_Stage Then
                    MI = 0

                    ' Qm is reused here to hold the element's axial force.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid4(jf + 1, 1 + contatorel))
                    'asse locale x dalla proiezione dell'asse
                    xi = G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                    Yi = G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                    ZI = 0
                    xf = G_LinerNodes(G_LinerElements(jf).LNodes(2)).x
                    yf = G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y
                    zf = 0
                    lato_sx_x = xf - xi
                    lato_sx_y = yf - Yi
                    lato_sx_z = zf - ZI
                    lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                    CosA = lato_sx_x / lung
                    CosB = lato_sx_y / lung
                    CosG = lato_sx_z / lung
                    Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)
                    'conta: matrice di trasformazione dal locale al globale 3x3
                    If Cosi <> 0 Then
                        TBorder(1, 1) = CosA
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = CosG
                        TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                        TBorder(2, 2) = Cosi * Math.Cos(MI)
                        TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                        TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                        TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                        TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                    End If
                    If Cosi = 0 Then
                        TBorder(1, 1) = 0
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = 0
                        TBorder(2, 1) = -CosB * Math.Cos(MI)
                        TBorder(2, 2) = 0
                        TBorder(2, 3) = Math.Sin(MI)
                        TBorder(3, 1) = CosB * Math.Sin(MI)
                        TBorder(3, 2) = 0
                        TBorder(3, 3) = Math.Cos(MI)
                    End If
                    'conta: da coordinate globali a locali
                    Transpusa3(TBorder, TBorder_t)

                    ' Stations run along the plane length. Every ordinate is equal, so the outline
                    ' is a straight line parallel to the element.
                    lung = Math.Sqrt((G_LinerNodes(G_LinerElements(jf).LNodes(1)).x - G_LinerNodes(G_LinerElements(jf).LNodes(2)).x) ^ 2 + (G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y - G_LinerNodes(G_LinerElements(jf).LNodes(2)).Y) ^ 2)
                    For ij2 = 0 To 2 * Steps
                        Zk(ij2) = (ij2 * (lung)) / (2 * Steps)
                        ' Axial force is constant along the element, so every station gets the
                        ' same ordinate, with no sign flip. Tension and compression therefore fall
                        ' on opposite sides. For example N = -50 with lung_oriz = 200 plots at
                        ' -2.5.
                        Sk(ij2) = Qm / lung_oriz * 10
                    Next ij2

                    ' The same drawing pattern in blue. With a constant Sk, every hatch has the
                    ' same length.
                    For ij2 = 0 To 2 * Steps
                        If (ij2 > 0) Then
                            TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                            TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xIni = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                            Yini = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                            pendenza = TRel_t(3, 1) + 0

                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                            yo = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000
                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                        End If

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = 0
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xIni = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                        Yini = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                        pendenza = TRel_t(3, 1) + 0

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xo = TRel_t(1, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).x
                        yo = TRel_t(2, 1) + G_LinerNodes(G_LinerElements(jf).LNodes(1)).Y
                        zo = TRel_t(3, 1) + 0

                        xi = xIni
                        Yi = Yini
                        ZI = pendenza

                        xf = xo
                        yf = yo
                        zf = zo

                        Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    Next ij2

                End If
            Next jf
        End If

        '   --------snervamento chiodi----------
        If mostraELsnevrati = 1 Then
            ' If the liner axial block was skipped, contatorel may still hold 2n - 2 from the
            ' shared scan, so it is set again for grid 3.
            contatorel = 6 * LoadCase_Stage - 6
            On Error Resume Next
            ' Uses the guarded count, so the pass runs no iterations when nBoltSeg is 0.
            For jf = 1 To nBoltSeg

                If G_BoltSegments(jf).Stage <= LoadCase_Stage Then
                    MI = 0

                    ' Qm is read for the segment, but the yield test below compares the cell's
                    ' text directly.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 1 + contatorel))
                    ' A yielded element is marked by the text ZONA_DI_SNERVAMENTO in its axial
                    ' column. Such an element is redrawn along its axis in red, with no diagram.
                    If risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 1 + contatorel).ToString = "ZONA_DI_SNERVAMENTO" Then

                        ' A yielded segment is drawn from its own stored ends, the same points the
                        ' nail diagrams start from.
                        xi = G_BoltSegments(jf).X1
                        Yi = G_BoltSegments(jf).Y1
                        ZI = 0
                        xf = G_BoltSegments(jf).x2
                        yf = G_BoltSegments(jf).y2
                        zf = 0
                        ' Each end is rotated and then projected, in the same order as diagram
                        ' points.
                        Rotire3D(xi, Yi, ZI)
                        Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI)
                        ProiectieOblica(xf, yf, zf)

                        ' Full red, the same colour as the moment diagrams.
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(255, 0, 0))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000

                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)
                    End If

                End If
            Next jf
        End If

        If Pr3 = 1 And mostraCH = 1 Then
            ' Grid 3 is read with the six-column offset again, as in the yield pass above.
            contatorel = 6 * LoadCase_Stage - 6
            On Error Resume Next
            ' Bounded by nBoltSeg, like the nail yield pass.
            For jf = 1 To nBoltSeg
                Dim punto_medio As PointF = PuntoMedio(New PointF(CSng(G_BoltSegments(jf).X1), CSng(G_BoltSegments(jf).Y1)), New PointF(CSng(G_BoltSegments(jf).x2), CSng(G_BoltSegments(jf).y2)))
                ' The label is the axial force from column 1 alone.
                cad.ActiveDocument.dwPrint(Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 1 + contatorel))) & " daN", CDbl(punto_medio.X), CDbl(punto_medio.Y), CDbl(opzioniDisegno.AltezzaTesti), 0, System.Drawing.Color.Blue)

                If G_BoltSegments(jf).Stage <= LoadCase_Stage Then
                    MI = 0
                    ' The segment's axial force for the constant-ordinate diagram.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid3(jf + 1, 1 + contatorel))

                    'asse locale x dalla proiezione dell'asse
                    xi = G_BoltSegments(jf).X1
                    Yi = G_BoltSegments(jf).Y1
                    ZI = 0
                    xf = G_BoltSegments(jf).x2
                    yf = G_BoltSegments(jf).y2
                    zf = 0
                    lato_sx_x = xf - xi
                    lato_sx_y = yf - Yi
                    lato_sx_z = zf - ZI
                    lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                    CosA = lato_sx_x / lung
                    CosB = lato_sx_y / lung
                    CosG = lato_sx_z / lung
                    Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)
                    'conta: matrice di trasformazione dal locale al globale 3x3
                    If Cosi <> 0 Then
                        TBorder(1, 1) = CosA
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = CosG
                        TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                        TBorder(2, 2) = Cosi * Math.Cos(MI)
                        TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                        TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                        TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                        TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                    End If
                    If Cosi = 0 Then
                        TBorder(1, 1) = 0
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = 0
                        TBorder(2, 1) = -CosB * Math.Cos(MI)
                        TBorder(2, 2) = 0
                        TBorder(2, 3) = Math.Sin(MI)
                        TBorder(3, 1) = CosB * Math.Sin(MI)
                        TBorder(3, 2) = 0
                        TBorder(3, 3) = Math.Cos(MI)
                    End If
                    'conta: da coordinate globali a locali
                    Transpusa3(TBorder, TBorder_t)

                    ' The stored length sets the station spacing, as in the other nail blocks.
                    lung = G_BoltSegments(jf).lung
                    For ij2 = 0 To 2 * Steps
                        Zk(ij2) = (ij2 * (lung)) / (2 * Steps)
                        ' For axial force, nails share lung_oriz with liners, anchors and
                        ' geogrids, although their moment and shear use the fixed divisor 100. For
                        ' N = 40 and lung_oriz = 200 the ordinate is 2 before FattoreS.
                        Sk(ij2) = Qm / lung_oriz * 10
                    Next ij2

                    For ij2 = 0 To 2 * Steps
                        If (ij2 > 0) Then
                            TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                            TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xIni = TRel_t(1, 1) + G_BoltSegments(jf).X1
                            Yini = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                            pendenza = TRel_t(3, 1) + 0

                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + G_BoltSegments(jf).X1
                            yo = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            ' Blue, as for every axial diagram.
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000
                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                        End If

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = 0
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xIni = TRel_t(1, 1) + G_BoltSegments(jf).X1
                        Yini = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                        pendenza = TRel_t(3, 1) + 0

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xo = TRel_t(1, 1) + G_BoltSegments(jf).X1
                        yo = TRel_t(2, 1) + G_BoltSegments(jf).Y1
                        zo = TRel_t(3, 1) + 0

                        xi = xIni
                        Yi = Yini
                        ZI = pendenza

                        xf = xo
                        yf = yo
                        zf = zo

                        Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    Next ij2

                End If
            Next jf
        End If

        '   --------snervamento ancoraggi----------
        ' ##############################################
        If mostraELsnevrati = 1 Then
            ' Anchors use the two-column layout of grid 6, so the offset switches back to 2n - 2.
            ' For stage 3 the axial cell is column 5.
            contatorel = 2 * LoadCase_Stage - 2
            On Error Resume Next
            ' Guarded count, so nothing runs for an empty anchor array.
            For jf = 1 To nBoltEl
                ' The same ModelType test as in the shared scan, so only sf(5186) elements are
                ' checked for yield.
                If G_BoltElements(jf).Stage <= LoadCase_Stage And G_BoltElements(jf).ModelType = sf(5186) Then
                    MI = 0

                    ' In this pass the grid row follows the element index jf.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid6(jf + 1, 1 + contatorel))

                    ' From here, a runtime error jumps to label 1 and ends the anchor yield pass.
                    ' There the error is cleared and a failing statement is skipped again.
                    On Error GoTo 1
                    ' Matching rows are drawn as a single red line between the element's two ends,
                    ' with no diagram.
                    If risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid6(jf + 1, 1 + contatorel).ToString = "ZONA_DI_SNERVAMENTO" Then

                        ' Anchor ends come from positions 1 and 2 of the element's x and Y arrays.
                        xi = G_BoltElements(jf).x(1)
                        Yi = G_BoltElements(jf).Y(1)
                        ZI = 0
                        xf = G_BoltElements(jf).x(2)
                        yf = G_BoltElements(jf).Y(2)
                        zf = 0
                        Rotire3D(xi, Yi, ZI)
                        Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI)
                        ProiectieOblica(xf, yf, zf)

                        ' Full red, matching the nail and geogrid yield marks.
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(255, 0, 0))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    End If

                End If
            Next jf
        End If
1:
        ' Reached both by falling through after the anchor yield pass and by a jump to label 1. On
        ' Error GoTo -1 clears any exception still being handled, so the On Error Resume Next that
        ' follows takes effect for the rest of the method.
        On Error GoTo -1
        On Error Resume Next
        ' it0 starts at 0 and counts only active sf(5186) anchors in the pass below. It is not
        ' reset inside the loop.
        Dim it0 As Short = 0

        If Pr3 = 1 And mostraAC = 1 Then
            ' Grid 6 is read with the two-column offset, as in the anchor yield pass.
            contatorel = 2 * LoadCase_Stage - 2
            On Error Resume Next
            For jf = 1 To nBoltEl
                ' The stage and type tests are nested, and it0 advances only when both pass.
                If G_BoltElements(jf).Stage <= LoadCase_Stage Then
                    If G_BoltElements(jf).ModelType = sf(5186) Then

                        ' The grid row comes from it0, which counts only the stage-active
                        ' sf(5186) elements reached so far. Row it0 + 1 therefore belongs
                        ' to the it0-th drawn anchor, not to index jf.
                        it0 = it0 + 1
                        MI = 0

                        Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid6(it0 + 1, 1 + contatorel))

                        ' The anchor's first end comes from the element's x and Y arrays.
                        xi = G_BoltElements(jf).x(1)
                        Yi = G_BoltElements(jf).Y(1)
                        ZI = 0
                        ' The anchor start point is kept here because xi and Yi are overwritten
                        ' with projected coordinates inside the drawing loop. The other blocks
                        ' read their origin again from the node arrays instead.
                        xi_appo = xi
                        yi_appo = Yi
                        ' Together with xi_appo, the second end defines the anchor axis and its
                        ' direction.
                        xf = G_BoltElements(jf).x(2)
                        yf = G_BoltElements(jf).Y(2)
                        zf = 0
                        lato_sx_x = xf - xi
                        lato_sx_y = yf - Yi
                        lato_sx_z = zf - ZI
                        ' The 3D length used for the cosines. Because ZI and zf are 0, it equals
                        ' the plane length taken below.
                        lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                        CosA = lato_sx_x / lung
                        CosB = lato_sx_y / lung
                        CosG = lato_sx_z / lung

                        Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)
                        'conta: matrice di trasformazione dal locale al globale 3x3
                        If Cosi <> 0 Then
                            TBorder(1, 1) = CosA
                            TBorder(1, 2) = CosB
                            TBorder(1, 3) = CosG
                            TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                            TBorder(2, 2) = Cosi * Math.Cos(MI)
                            TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                            TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                            TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                            TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                        End If
                        If Cosi = 0 Then
                            TBorder(1, 1) = 0
                            TBorder(1, 2) = CosB
                            TBorder(1, 3) = 0
                            TBorder(2, 1) = -CosB * Math.Cos(MI)
                            TBorder(2, 2) = 0
                            TBorder(2, 3) = Math.Sin(MI)
                            TBorder(3, 1) = CosB * Math.Sin(MI)
                            TBorder(3, 2) = 0
                            TBorder(3, 3) = Math.Cos(MI)
                        End If
                        'conta: da coordinate globali a locali
                        Transpusa3(TBorder, TBorder_t)

                        ' Length is taken in the plane again, which equals lung above because z is
                        ' 0.
                        lung = Math.Sqrt((xf - xi) ^ 2 + (yf - Yi) ^ 2)
                        ' Stations run from the saved first end toward the second. lung was taken
                        ' while xi and Yi still held the first end, so the last station reaches
                        ' the second end.
                        For ij2 = 0 To 2 * Steps
                            Zk(ij2) = (ij2 * lung) / (2 * Steps)
                            ' Constant ordinate against the shared axial maximum. Anchors whose
                            ' type is not sf(5186) never reach this line and never enter
                            ' lung_oriz.
                            Sk(ij2) = Qm / lung_oriz * 10
                        Next ij2
                        '     -----------Fine calcolo transv----------

                        '      Disegno
                        For ij2 = 0 To 2 * Steps
                            If (ij2 > 0) Then
                                'xlocale y globale rispetto microp.
                                TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                                TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                                TGlobal_rel_loc(3, 1) = 0
                                RIGA = 3
                                index_righe = 3
                                index_colonne = 1
                                ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                                ' The origin is the saved start, because xi and Yi are reassigned
                                ' to transformed points later in the same loop.
                                xIni = TRel_t(1, 1) + xi_appo
                                Yini = TRel_t(2, 1) + yi_appo
                                pendenza = TRel_t(3, 1) + 0

                                TGlobal_rel_loc(1, 1) = Zk(ij2)
                                TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                                TGlobal_rel_loc(3, 1) = 0
                                RIGA = 3
                                index_righe = 3
                                index_colonne = 1
                                ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                                xo = TRel_t(1, 1) + xi_appo
                                yo = TRel_t(2, 1) + yi_appo
                                zo = TRel_t(3, 1) + 0

                                xi = xIni
                                Yi = Yini
                                ZI = pendenza

                                xf = xo
                                yf = yo
                                zf = zo

                                Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                                ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                                ' Blue, as for the other axial diagrams.
                                VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                                xi = xi * 1000
                                Yi = Yi * 1000
                                xf = xf * 1000
                                yf = yf * 1000
                                SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                                SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                            End If
                            'xlocale=ascissa e y locale zero e pendenza zero
                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = 0
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xIni = TRel_t(1, 1) + xi_appo
                            Yini = TRel_t(2, 1) + yi_appo
                            pendenza = TRel_t(3, 1) + 0

                            ' ascissa, ordinata e pendenza della sollecitazione t

                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + xi_appo
                            yo = TRel_t(2, 1) + yi_appo
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000
                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                        Next ij2

                    End If
                End If

            Next jf

        End If
        '############################################

        If Pr3 = 1 And mostraGE = 1 Then
            ' Grid 5 uses the two-column layout. For stage 2 the offset is 2, so the axial value
            ' is in column 3.
            contatorel = 2 * LoadCase_Stage - 2
            On Error Resume Next
            ' Guarded count, so the pass runs no iterations when nGeo is 0.
            For jf = 1 To nGeo

                ' Geogrids take their ends from the mesh node array G_Nodes, not from
                ' G_LinerNodes.
                Dim punto_medio As PointF = PuntoMedio(New PointF(CSng(G_Nodes(G_Geosynthetics(jf).Nodes(1)).x), CSng(G_Nodes(G_Geosynthetics(jf).Nodes(1)).Y)), New PointF(CSng(G_Nodes(G_Geosynthetics(jf).Nodes(2)).x), CSng(G_Nodes(G_Geosynthetics(jf).Nodes(2)).Y)))
                ' The label shows the column 1 value and is printed for every geogrid, before the
                ' stage filter below.
                cad.ActiveDocument.dwPrint(Formatta2Decimali(ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid5(jf + 1, 1 + contatorel))) & " daN", CDbl(punto_medio.X), CDbl(punto_medio.Y), CDbl(opzioniDisegno.AltezzaTesti), 0, System.Drawing.Color.Blue)
                ' Only geogrids built by the selected stage get a diagram.
                If G_Geosynthetics(jf).Stage <= LoadCase_Stage Then

                    MI = 0
                    ' The geogrid's axial force.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid5(jf + 1, 1 + contatorel))

                    'asse locale x dalla proiezione dell'asse
                    xi = G_Nodes(G_Geosynthetics(jf).Nodes(1)).x
                    ' Ends are looked up in G_Nodes through the element's Nodes(1) and Nodes(2).
                    Yi = G_Nodes(G_Geosynthetics(jf).Nodes(1)).Y
                    ZI = 0
                    xf = G_Nodes(G_Geosynthetics(jf).Nodes(2)).x
                    yf = G_Nodes(G_Geosynthetics(jf).Nodes(2)).Y
                    zf = 0
                    lato_sx_x = xf - xi
                    lato_sx_y = yf - Yi
                    lato_sx_z = zf - ZI
                    ' The plane length of the geogrid, used for the cosines.
                    lung = Math.Sqrt((xi - xf) ^ 2 + (Yi - yf) ^ 2 + (ZI - zf) ^ 2)
                    CosA = lato_sx_x / lung
                    CosB = lato_sx_y / lung
                    CosG = lato_sx_z / lung
                    Cosi = Math.Sqrt(CosA ^ 2 + CosG ^ 2)

                    If Cosi <> 0 Then
                        TBorder(1, 1) = CosA
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = CosG
                        TBorder(2, 1) = (-(CosA * CosB * Math.Cos(MI) + CosG * Math.Sin(MI))) / Cosi
                        TBorder(2, 2) = Cosi * Math.Cos(MI)
                        TBorder(2, 3) = (-(CosB * CosG * Math.Cos(MI) - CosA * Math.Sin(MI))) / Cosi
                        TBorder(3, 1) = (CosA * CosB * Math.Sin(MI) - CosG * Math.Cos(MI)) / Cosi
                        TBorder(3, 2) = (-(Cosi * Math.Sin(MI)))
                        TBorder(3, 3) = (CosB * CosG * Math.Sin(MI) + CosA * Math.Cos(MI)) / Cosi
                    End If

                    If Cosi = 0 Then
                        TBorder(1, 1) = 0
                        TBorder(1, 2) = CosB
                        TBorder(1, 3) = 0
                        TBorder(2, 1) = -CosB * Math.Cos(MI)
                        TBorder(2, 2) = 0
                        TBorder(2, 3) = Math.Sin(MI)
                        TBorder(3, 1) = CosB * Math.Sin(MI)
                        TBorder(3, 2) = 0
                        TBorder(3, 3) = Math.Cos(MI)
                    End If
                    'conta: da coordinate globali a locali
                    Transpusa3(TBorder, TBorder_t)

                    ' Recomputed from G_Nodes; it equals the value above because z is 0.
                    lung = Math.Sqrt((G_Nodes(G_Geosynthetics(jf).Nodes(1)).x - G_Nodes(G_Geosynthetics(jf).Nodes(2)).x) ^ 2 + (G_Nodes(G_Geosynthetics(jf).Nodes(1)).Y - G_Nodes(G_Geosynthetics(jf).Nodes(2)).Y) ^ 2)
                    For ij2 = 0 To 2 * Steps
                        Zk(ij2) = (ij2 * (lung)) / (2 * Steps)
                        ' Shared axial scale. The geogrid with the largest |N| among all active
                        ' families plots at ±10 before FattoreS.
                        Sk(ij2) = Qm / lung_oriz * 10
                    Next ij2
                    '     -----------Fine calcolo transv----------

                    '      Disegno
                    For ij2 = 0 To 2 * Steps

                        If (ij2 > 0) Then
                            TGlobal_rel_loc(1, 1) = Zk(ij2 - 1)
                            TGlobal_rel_loc(2, 1) = Sk(ij2 - 1) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            ' Every geogrid diagram point is offset from Nodes(1).
                            xIni = TRel_t(1, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).x
                            Yini = TRel_t(2, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).Y
                            pendenza = TRel_t(3, 1) + 0

                            TGlobal_rel_loc(1, 1) = Zk(ij2)
                            TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                            TGlobal_rel_loc(3, 1) = 0
                            RIGA = 3
                            index_righe = 3
                            index_colonne = 1
                            ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                            xo = TRel_t(1, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).x
                            yo = TRel_t(2, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).Y
                            zo = TRel_t(3, 1) + 0

                            xi = xIni
                            Yi = Yini
                            ZI = pendenza

                            xf = xo
                            yf = yo
                            zf = zo

                            Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                            ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                            ' Blue, as for the other axial diagrams.
                            VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                            xi = xi * 1000
                            Yi = Yi * 1000
                            xf = xf * 1000
                            yf = yf * 1000
                            SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                            SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                        End If

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = 0
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xIni = TRel_t(1, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).x
                        Yini = TRel_t(2, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).Y
                        pendenza = TRel_t(3, 1) + 0

                        TGlobal_rel_loc(1, 1) = Zk(ij2)
                        TGlobal_rel_loc(2, 1) = Sk(ij2) * FattoreS
                        TGlobal_rel_loc(3, 1) = 0
                        RIGA = 3
                        index_righe = 3
                        index_colonne = 1
                        ProdMat(TBorder_t, TGlobal_rel_loc, RIGA, index_righe, index_colonne, TRel_t)

                        xo = TRel_t(1, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).x
                        yo = TRel_t(2, 1) + G_Nodes(G_Geosynthetics(jf).Nodes(1)).Y
                        zo = TRel_t(3, 1) + 0

                        xi = xIni
                        Yi = Yini
                        ZI = pendenza

                        xf = xo
                        yf = yo
                        zf = zo

                        Rotire3D(xi, Yi, ZI) : Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI) : ProiectieOblica(xf, yf, zf)
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(0, 0, 255))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000
                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    Next ij2

                End If
            Next jf
        End If

        '  -----------------geogriglie plot snervate--------------
        If mostraELsnevrati = 1 Then

            ij2 = 0
            ' Grid 5 is read with the two-column offset, matching the geogrid axial block.
            contatorel = 2 * LoadCase_Stage - 2

            ' ij2 serves as the element index in this loop, and no On Error statement of its own
            ' is set here.
            For ij2 = 1 To nGeo

                ' Only geogrids active in the selected stage are checked.
                If G_Geosynthetics(ij2).Stage <= LoadCase_Stage Then
                    MI = 0
                    ' Row ij2 + 1, with ij2 serving as the geogrid index.
                    Qm = ValR(risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid5(ij2 + 1, 1 + contatorel))

                    ' Same yield marker as for nails, read from the geogrid grid with the
                    ' two-column stage offset.
                    If risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid5(ij2 + 1, 1 + contatorel).ToString = "ZONA_DI_SNERVAMENTO" Then

                        ' Ends come from G_Nodes, the same nodes used for the geogrid diagram.
                        xi = G_Nodes(G_Geosynthetics(ij2).Nodes(1)).x
                        Yi = G_Nodes(G_Geosynthetics(ij2).Nodes(1)).Y
                        ZI = 0
                        xf = G_Nodes(G_Geosynthetics(ij2).Nodes(2)).x
                        yf = G_Nodes(G_Geosynthetics(ij2).Nodes(2)).Y
                        zf = 0
                        Rotire3D(xi, Yi, ZI)
                        Rotire3D(xf, yf, zf)
                        ProiectieOblica(xi, Yi, ZI)
                        ProiectieOblica(xf, yf, zf)
                        ' Full red, matching the nail and anchor yield marks.
                        VDDrawLine(cad.ActiveDocument, xi, Yi, xf, yf, Color.FromArgb(255, 0, 0))
                        xi = xi * 1000
                        Yi = Yi * 1000
                        xf = xf * 1000
                        yf = yf * 1000

                        SchimbaCoordonate(xi, Yi, x_appoggio, y_appoggio, Xa, Ya)
                        SchimbaCoordonate(xf, yf, x_appoggio_f, y_appoggio_f, Xa, Ya)

                    End If

                End If

            Next ij2

        End If

        ' Ripristino dati originali
        RotireY = rPart_Old

    End Sub

#End Region

End Class
