' Builds a colour legend and draws level lines of a nodal scalar field over a finite-element mesh
' into the active CAD document. ColorScale fills the shared RColor, GColor and BColor arrays by
' interpolating through three colours. DrawColorScale paints those arrays as a legend in a
' PictureBox, and DrawLevelCurves reads them as the colour of each level. DrawLevelCurves spaces
' NLiv values evenly between Zmin and Zmax and hands them to DELLIV_Lines or DELLIV_Solid,
' depending on the plot type option. DELLIV_Lines cuts each triangle of the current stage,
' splitting quads into two triangles, with one horizontal plane per level, and calls ReadyLabel to
' reserve non-overlapping label boxes in the shared zLbl table.
Imports DalroDex.DisegnoRisultati
Partial Public Class DisegnoRisultati
    ''' <summary>
    ''' Multiplier applied to coordinates before SchimbaCoordonate; passed as the scale argument to
    ''' DELLIV_Lines and DELLIV_Solid.
    ''' </summary>
    Const FactorScalaR As Single = 1000


    'Creiamo la Scala dei colori
    Public Shared Sub ColorScale(ByVal livelli As Integer, ByVal colore1 As Color, ByVal colore2 As Color, ByVal colore3 As Color)


        ' Only slots 1 to 3 are filled; they hold the red, green and blue bytes of colore1,
        ' colore2 and colore3.
        Dim Rc(5), Gc(5), Bc(5) As Short

        Dim l As Short = livelli
        Dim n As Integer
        Dim i As Short
        Dim s As String
        ' i is the number of levels in the lower half. With livelli = 5, i = Int(2.5) = 2, so
        ' levels 1–2 run from colore1 towards colore2 and levels 3–5 run from colore2 towards
        ' colore3.
        i = Int(l / 2)

        For n = 0 To 2
            Select Case n
                Case 0
                    s = Hex(ColorTranslator.ToOle(colore1))
                Case 1
                    s = Hex(ColorTranslator.ToOle(colore2))
                Case 2
                    s = Hex(ColorTranslator.ToOle(colore3))
            End Select
            ' Hex drops leading zeros, so the string length shows how many low bytes of the OLE
            ' colour are non-zero. The two rightmost digits are always the red byte. An odd
            ' length is first padded with a leading zero.
            If Len(s) Mod 2 = 1 Then s = "0" & s
            ' Length 2 means only red is non-zero (e.g. "FF" gives R = 255); length 4 is GGRR with
            ' blue zero; length 6 is BBGGRR. Each two-digit group is converted by HextoDecimal.
            If Len(s) = 2 Then
                Gc(n + 1) = 0
                Bc(n + 1) = 0
                Rc(n + 1) = HextoDecimal(s)
            ElseIf Len(s) = 4 Then
                Gc(n + 1) = HextoDecimal(Left(s, 2))
                Bc(n + 1) = 0
                Rc(n + 1) = HextoDecimal(Right(s, 2))
            ElseIf Len(s) = 6 Then
                Gc(n + 1) = HextoDecimal(Mid(s, 3, 2))
                Bc(n + 1) = HextoDecimal(Left(s, 2))
                Rc(n + 1) = HextoDecimal(Right(s, 2))
            End If

        Next

        ' Level n of the lower half adds (n - 1)/(i + 1) of the colore1→colore2 difference, so
        ' level 1 is exactly colore1. With i = 2 and red going from 0 to 90, levels 1 and 2 get 0
        ' and 30. The Double result is rounded into the Short arrays.
        For n = 1 To i
            RColor(n) = (((n - 1) * (Rc(2) - Rc(1))) / (i + 1)) + Rc(1)
            GColor(n) = (((n - 1) * (Gc(2) - Gc(1))) / (i + 1)) + Gc(1)
            BColor(n) = (((n - 1) * (Bc(2) - Bc(1))) / (i + 1)) + Bc(1)


        Next
        ' m counts from 1 within the upper half and the divisor is l - i + 1. With l = 5, i = 2
        ' and red going from 90 to 170, levels 3, 4 and 5 get 110, 130 and 150.
        Dim m As Short = 0
        For n = i + 1 To l
            m += 1
            RColor(n) = (((m) * (Rc(3) - Rc(2))) / (l - i + 1)) + Rc(2)
            GColor(n) = (((m) * (Gc(3) - Gc(2))) / (l - i + 1)) + Gc(2)
            BColor(n) = (((m) * (Bc(3) - Bc(2))) / (l - i + 1)) + Bc(2)

        Next
        ' Raises any negative component to zero before the values are used as RGB bytes.
        For n = 1 To l
            If RColor(n) < 0 Then
                RColor(n) = 0
            End If
            If GColor(n) < 0 Then
                GColor(n) = 0
            End If
            If BColor(n) < 0 Then
                BColor(n) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Paints the legend into a new bitmap the size of Piccolor, with one band per level stacked
    ''' upwards from level 1 at the bottom, under an optional 32-pixel title strip. With showLabel,
    ''' a 25-pixel swatch is drawn and the value label_min + (l - 1) * label_factor is written to
    ''' its right; otherwise the band fills the width. The picture box keeps the bitmap, and its
    ''' previous image is disposed.
    ''' </summary>
    Public Shared Sub DrawColorScale(titolo As String, ByRef Piccolor As PictureBox, levels As Integer, ByRef RColor() As Short, ByRef GColor() As Short, ByRef BColor() As Short,
                              Optional showLabel As Boolean = False, Optional label_min As Double = 0, Optional label_factor As Double = 1)

        Dim htitle As Integer = If(titolo IsNot Nothing, 32, 0)

        Using font As New Font(df.sf(62946), 8)
            Dim padding As Integer = 2
            ' Each level gets an equal share of the height left after the title and two paddings.
            ' For example, a height of 200 with a title and 4 levels gives (200 - 32 - 4) / 4 = 41
            ' pixels.
            Dim cellHight As Single = (Piccolor.Height - htitle - 2 * padding) / levels

            Dim bm As New Bitmap(Piccolor.Width, Piccolor.Height)
            Using g As Graphics = Graphics.FromImage(bm)
                g.FillRectangle(Brushes.White, Piccolor.DisplayRectangle)
                If titolo IsNot Nothing Then
                    Using titleFont As New Font(df.sf(62851), 8)
                        Dim rt As New RectangleF(padding, padding, Piccolor.Width - 3 * padding, htitle - 2 * padding)
                        Dim sfTitle As New StringFormat() With {
                            .Alignment = StringAlignment.Center,
                            .LineAlignment = StringAlignment.Center
                        }
                        g.DrawString(titolo, titleFont, Brushes.Black, rt, sfTitle)

                        g.DrawLine(Pens.Black, rt.Left, rt.Bottom, rt.Right, rt.Bottom)
                    End Using
                End If
                For l = 1 To levels
                    Using brush As New SolidBrush(ColorTranslator.FromOle(RGB(RColor(l), GColor(l), BColor(l))))
                        If showLabel Then
                            ' Level l starts (levels - l) cells below the title, so level 1 is the
                            ' bottom band; with the numbers above it starts at 32 + 3 * 41 + 2 =
                            ' 157. Taking padding off the height leaves a gap between neighbouring
                            ' bands.
                            g.FillRectangle(brush, padding, htitle + (levels - l) * cellHight + padding, 25, cellHight - padding)

                            'scrittura legenda
                            Dim y As Single = htitle + cellHight * (levels - (l - 0.5F))
                            Dim s As String = FormatNumberCustom(label_min + (l - 1) * label_factor)
                            ' y first points at the middle of the band, (levels - l + 0.5) cells
                            ' below the title. Moving it up by half the measured text height
                            ' centres the label on that middle.
                            y -= g.MeasureString(s, font).Height * 0.5F
                            g.DrawString(s, font, Brushes.Black, New Point(25 + 2 * padding, y))
                        Else
                            g.FillRectangle(brush, padding, htitle + (levels - l) * cellHight + padding, bm.Width - 3 * padding, cellHight - padding)
                        End If
                    End Using
                Next
            End Using

            ' Each call creates a new bitmap, so the image being replaced is disposed here.
            If Piccolor.Image IsNot Nothing Then
                Piccolor.Image.Dispose()
            End If

            Piccolor.Image = bm
        End Using
    End Sub

    ''' <summary>
    ''' Builds NLiv levels from Zmin to Zmax, with colours and label texts set by the current
    ''' options, and passes them with ZD to the line or solid drawer chosen by PlotResult_Tipologia.
    ''' The colour arrays are read at indexes 1 to NLiv, so the colour scale has to be built for at
    ''' least that many levels first.
    ''' </summary>
    Private Sub DrawLevelCurves()

        Dim l As Integer
        Dim i As Double
        Dim ZLin(NLiv) As LineLevell_Type

        ' The spacing includes both ends. For example, Zmin = 0, Zmax = 10 and NLiv = 6 give a
        ' step of 2 and levels 0, 2, 4, 6, 8 and 10.
        i = (Zmax - Zmin) / (NLiv - 1)

        For l = 1 To NLiv

            ZLin(l).dLinVal = Zmin + (l - 1) * i
            ZLin(l).lLinCol = RGB(RColor(l), GColor(l), BColor(l))

            ZLin(l).lLinSps = 1
            ZLin(l).lLblCol = ZLin(l).lLinCol
            ' Label text is the formatted level value only when drawing values is enabled. With
            ' all texts empty, DELLIV_Lines finds no label width and places no labels.
            If opzDis.PlotResult_DisegnaValori Then
                ZLin(l).sLblTes = Format(ZLin(l).dLinVal, df.sf(60016))
            Else
                ZLin(l).sLblTes = ""
            End If

            ZLin(l).lLblFSz = 10
        Next


        Dim Msg As String

        If (opzDis.PlotResult_Tipologia = OpzioniDisegnoLavagna.PlotResult_Tipologie.Isolinee) Then

            If Not opzDis.PlotResult_ZeroLevelValue Then
                ' Moves the lowest and highest levels inside the data range by a tiny fraction of
                ' the step, so their planes do not sit exactly on the extreme nodal values.
                ZLin(1).dLinVal += (i * 0.0000000001)
                ZLin(NLiv).dLinVal -= (i * 0.0000000001)

                DELLIV_Lines(ZD, ZLin, FactorScalaR, Msg, opzDis.PlotResult_DisegnaTriangoli, opzDis.PlotResult_DisegnaPerimetro, fSTOP:=False)
            Else
                ' ReDim without Preserve drops the levels built above. The single remaining entry
                ' gets the value zero, while its colour, width and label fields keep their default
                ' values.
                ReDim ZLin(1)
                ZLin(1).dLinVal = 0
                DELLIV_Lines(ZD, ZLin, FactorScalaR, Msg, opzDis.PlotResult_DisegnaTriangoli, opzDis.PlotResult_DisegnaPerimetro, fSTOP:=False)

            End If

        ElseIf (opzDis.PlotResult_Tipologia = OpzioniDisegnoLavagna.PlotResult_Tipologie.Contorno) Then


            ' Filled contours receive the level table without the inward nudge applied in the
            ' isoline branch.
            DELLIV_Solid(ZD, ZLin, FactorScalaR, Msg, opzDis.PlotResult_DisegnaTriangoli, opzDis.PlotResult_DisegnaPerimetro, fSTOP:=False)

        End If


    End Sub

    ''' <summary>
    ''' Draw level lines
    ''' </summary>
    ''' <param name="ZD">Z coordinates</param>
    ''' <param name="ZLin">Level lines</param>
    ''' <param name="FactorScalaR">Scale factor</param>
    ''' <param name="Msg">Error description, empty when no error occurred</param>
    ''' <param name="DrawMesh">Boolean value for draw mesh elements.</param>
    ''' <param name="DrawPerimeter">Boolean value for draw perimeters.</param>
    ''' <param name="fStop">Boolean value for control status stop.</param>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.NoInlining Or Runtime.CompilerServices.MethodImplOptions.NoOptimization)>
    Public Sub DELLIV_Lines(ByRef ZD() As Double, _
                            ByRef ZLin() As LineLevell_Type, _
                            ByRef FactorScalaR As Double, _
                            Optional ByRef Msg As String = "", _
                            Optional DrawMesh As Boolean = False, _
                            Optional DrawPerimeter As Boolean = False, _
                            Optional ByRef fStop As Boolean = False)


        Dim Ne As Integer
        Dim i As Integer, l As Integer, J As Integer
        Dim Ns As Integer
        Dim NE1 As Integer

        Dim xl(), yl(), zl(), LxF(), LYF() As Double  '  coordinate delle linee , ovvero vertici eventuale poligono generato
        Dim LxOrg() As Double
        Dim LYOrg() As Double
        Dim xP1, yP1, xP2, yP2, xP3, yP3, xP4, yP4 As Double
        Dim x3, y3 As Double

        Dim ElePosFase() As Short
        Dim NRP As Short
        Dim NeighborMatrix(,) As Object

        On Error GoTo L1

        Dim Fase As String

        Fase = testoFase
        Dim e2 As Boolean
        Dim fs As Boolean = False
        Dim NumLin As Integer
        Dim IJ As Short
        Dim II As Short

        ' Resume Next replaces the GoTo L1 handler set above. A failing statement, including the
        ' Err.Raise checks below, therefore does not leave the method; execution continues, and
        ' Msg is filled at L1 from the Err state at that point.
        On Error Resume Next

        'cerchiamo gli elementi della fase corrente
        For J = 1 To UBound(G_StageConstruction)
            ' Picks the stage whose numbered name matches testoFase and collects, from index 1 of
            ' ElePosFase, the region numbers whose entry for that stage equals the marker string.
            ' Only elements in those regions are cut below.
            If Fase = df.sf(60126) & J Then
                NRP = 0
                For IJ = 1 To NoRegions
                    If G_StageConstruction(J).Region(IJ) = df.sf(61104) Then
                        NRP = NRP + 1
                        ReDim Preserve ElePosFase(NRP)
                        ElePosFase(NRP) = IJ
                    End If
                Next
            End If

        Next

        ' NLiv is overwritten with the size of the table passed in, which also sets the count that
        ' ReadyLabel loops over.
        NLiv = UBound(ZLin)

        If NLiv <= 1 Then
            Err.Raise(1001, df.sf(61100), Lr(52500, df.sf(61259)) & df.sf(58137) & CStr(NLiv))
        End If

        ' Level values must rise strictly; for example, 0, 2, 2 is reported at the pair 2–3.
        For l = 2 To NLiv
            If ZLin(l).dLinVal <= ZLin(l - 1).dLinVal Then
                Err.Raise(1001, df.sf(61100), Lr(52470, df.sf(58115)) & df.sf(58155) & CStr(l - 1) & df.sf(58357) & CStr(l) & df.sf(58342))
                Exit For
            End If
        Next


        ' The label boxes are recreated on each call, so boxes reserved during an earlier drawing
        ' do not block this one.
        ReDim zLbl(NLiv)

        'dimensiona le tabelle di collegamento tra vertici arbitrari 

        Select Case ElementType
            ' Types 1 and 2 are handled as 3-node triangles and types 3 and 4 as 4-node
            ' quadrilaterals. Rows of TIL are local node numbers and columns are elements.
            Case 1, 2 : ReDim TIL(3, NrElemente)
                ReDim NeighborMatrix(3, NrElemente)
            Case 3, 4 : ReDim TIL(4, NrElemente)
                ReDim NeighborMatrix(4, NrElemente)
        End Select


        Dim EleN As Integer = NrElemente

        If ElementType = 1 Or ElementType = 2 Then

            For J = 1 To NrElemente
                TIL(1, J) = G_Elements(J).Nodes(1)
                TIL(2, J) = G_Elements(J).Nodes(2)
                TIL(3, J) = G_Elements(J).Nodes(3)
            Next

        Else

            For J = 1 To NrElemente
                TIL(1, J) = G_Elements(J).Nodes(1)
                TIL(2, J) = G_Elements(J).Nodes(2)
                TIL(3, J) = G_Elements(J).Nodes(3)
                TIL(4, J) = G_Elements(J).Nodes(4)
            Next

        End If

        ' trova gli elementi adiacenti
        If DrawPerimeter Then

            ' Neighbours are only needed to find free edges for the perimeter, so the search runs
            ' only when the perimeter is requested.
            If ElementType = 1 Or ElementType = 2 Then
                ReDim NeighborMatrix(3, NrElemente)
                triangulation_order3_neighbor_triangles(NrElemente, TIL, NeighborMatrix)
            Else
                ReDim NeighborMatrix(4, NrElemente)
                Quad_order4_neighbor_quadrilaterals(NrElemente, TIL, NeighborMatrix)
            End If

        End If


        ' e2 becomes True as soon as any level has a non-blank label text; the extra 2 widens that
        ' level's box.
        For l = 1 To NLiv
            zLbl(l).lblW = Len(Trim(ZLin(l).sLblTes))
            If zLbl(l).lblW > 0 Then
                zLbl(l).lblW += 2
                e2 = True
            End If
        Next


        If e2 Then
            For l = 1 To NLiv
                If ZLin(l).lLblFSz < 8 Then ZLin(l).lLblFSz = 8

                ' With labels enabled, every level's box becomes a square one text height wide,
                ' replacing the character-count width computed above.
                zLbl(l).lblW = cad.ActiveDocument.TextHeight(opzDis.AltezzaTesti)
                zLbl(l).LblH = cad.ActiveDocument.TextHeight(opzDis.AltezzaTesti)
            Next
        End If

        For l = 1 To NLiv

            If ZLin(l).lLinSps < 1 Then ZLin(l).lLinSps = 1


            If ElementType = 1 Or ElementType = 2 Then

                For i = 1 To EleN

                    For II = 1 To UBound(ElePosFase)
                        If G_Elements(i).RegionType = ElePosFase(II) Then
                            fs = True
                            Exit For
                        Else
                            fs = False
                        End If
                    Next

                    If fs Then

                        ' Lifts the triangle to z = ZD at its nodes and cuts it with the plane 0·x
                        ' + 0·y + 1·z - value = 0, that is, z equal to the level value. NumLin
                        ' returns how many points were found in xl and yl, which are 1-based.
                        plane_imp_triangle_int_3d(G_Nodes(TIL(1, i)).x, G_Nodes(TIL(1, i)).Y, ZD(TIL(1, i)), _
                                                  G_Nodes(TIL(2, i)).x, G_Nodes(TIL(2, i)).Y, ZD(TIL(2, i)), _
                                                  G_Nodes(TIL(3, i)).x, G_Nodes(TIL(3, i)).Y, ZD(TIL(3, i)), _
                                                  0, 0, 1, _
                                                  -ZLin(l).dLinVal, _
                                                  NumLin, xl, yl, zl)

                        If NumLin >= 1 Then

                            ReDim LxOrg(0 To NumLin), LYOrg(0 To NumLin)

                            ' LxF and LYF keep the raw points, 0-based, for drawing. The scaled
                            ' copies are converted by SchimbaCoordonate into LxOrg and LYOrg,
                            ' 1-based, which are used only for label placement.
                            ReDim LxF(0 To NumLin - 1), LYF(0 To NumLin - 1)

                            For J = 1 To NumLin

                                LxF(J - 1) = xl(J)
                                LYF(J - 1) = yl(J)

                                xl(J) = xl(J) * FactorScalaR
                                yl(J) = yl(J) * FactorScalaR
                                Call SchimbaCoordonate(xl(J), yl(J), LxOrg(J), LYOrg(J), x3, y3)

                            Next J
                        End If


                        Select Case NumLin
                            ' Only a crossing with exactly two points draws a segment; any other
                            ' point count draws nothing. The label box is tried at the segment's
                            ' second point.
                            Case 2

                                VDDrawLine(cad.ActiveDocument, LxF(0), LYF(0), LxF(1), LYF(1), ColorTranslator.FromOle(ZLin(l).lLinCol))
                                If e2 Then ReadyLabel(ZLin, l, LxOrg(2), LYOrg(2))

                        End Select
                    End If

                Next i

            Else

                For i = 1 To EleN

                    For II = 1 To UBound(ElePosFase)
                        If G_Elements(i).RegionType = ElePosFase(II) Then
                            fs = True
                            Exit For
                        Else
                            fs = False
                        End If
                    Next
                    If fs Then
                        ' Quads are split along the diagonal from node 2 to node 4. This pass cuts
                        ' triangle 1-2-4 and the next pass cuts triangle 4-2-3, so together they
                        ' cover the element.
                        plane_imp_triangle_int_3d(G_Nodes(TIL(1, i)).x, G_Nodes(TIL(1, i)).Y, ZD(TIL(1, i)), _
                                                  G_Nodes(TIL(2, i)).x, G_Nodes(TIL(2, i)).Y, ZD(TIL(2, i)), _
                                                  G_Nodes(TIL(4, i)).x, G_Nodes(TIL(4, i)).Y, ZD(TIL(4, i)), _
                                                  0, 0, 1, _
                                                  -ZLin(l).dLinVal, _
                                                  NumLin, xl, yl, zl)


                        If NumLin >= 1 Then

                            ReDim LxF(0 To NumLin - 1), LYF(0 To NumLin - 1)
                            ReDim LxOrg(0 To NumLin), LYOrg(0 To NumLin)

                            For J = 1 To NumLin
                                LxF(J - 1) = xl(J)
                                LYF(J - 1) = yl(J)

                                xl(J) = xl(J) * FactorScalaR
                                yl(J) = yl(J) * FactorScalaR
                                Call SchimbaCoordonate(xl(J), yl(J), LxOrg(J), LYOrg(J), x3, y3)

                            Next J
                        End If

                        Select Case NumLin
                            Case 2

                                VDDrawLine(cad.ActiveDocument, LxF(0), LYF(0), LxF(1), LYF(1), ColorTranslator.FromOle(ZLin(l).lLinCol))
                                If e2 Then ReadyLabel(ZLin, l, LxOrg(2), LYOrg(2))

                        End Select

                    End If

                Next i

                For i = 1 To EleN

                    For II = 1 To UBound(ElePosFase)
                        If G_Elements(i).RegionType = ElePosFase(II) Then
                            fs = True
                            Exit For
                        Else
                            fs = False
                        End If
                    Next

                    If fs Then
                        plane_imp_triangle_int_3d(G_Nodes(TIL(4, i)).x, G_Nodes(TIL(4, i)).Y, ZD(TIL(4, i)), _
                                                    G_Nodes(TIL(2, i)).x, G_Nodes(TIL(2, i)).Y, ZD(TIL(2, i)), _
                                                    G_Nodes(TIL(3, i)).x, G_Nodes(TIL(3, i)).Y, ZD(TIL(3, i)), _
                                                    0, 0, 1, _
                                                    -ZLin(l).dLinVal, _
                                                    NumLin, xl, yl, zl)

                        If NumLin >= 1 Then

                            ReDim LxF(0 To NumLin - 1), LYF(0 To NumLin - 1)
                            ReDim LxOrg(0 To NumLin), LYOrg(0 To NumLin)

                            For J = 1 To NumLin
                                LxF(J - 1) = xl(J)
                                LYF(J - 1) = yl(J)

                                xl(J) = xl(J) * FactorScalaR
                                yl(J) = yl(J) * FactorScalaR
                                Call SchimbaCoordonate(xl(J), yl(J), LxOrg(J), LYOrg(J), x3, y3)

                            Next J
                        End If

                        Select Case NumLin
                            Case 2

                                VDDrawLine(cad.ActiveDocument, LxF(0), LYF(0), LxF(1), LYF(1), ColorTranslator.FromOle(ZLin(l).lLinCol))
                                If e2 Then ReadyLabel(ZLin, l, LxOrg(2), LYOrg(2))

                        End Select
                    End If

                Next i

            End If

            ' A stop request leaves the level loop and skips the mesh and perimeter drawing; Msg
            ' is still set at L1.
            If fStop Then GoTo L1

        Next


        If DrawMesh Then

            For i = 1 To EleN

                If ElementType = 1 Or ElementType = 2 Then

                    Call SchimbaCoordonate(G_Nodes(TIL(1, i)).x * FactorScalaR, G_Nodes(TIL(1, i)).Y * FactorScalaR, xP1, yP1, x3, y3)

                    Call SchimbaCoordonate(G_Nodes(TIL(2, i)).x * FactorScalaR, G_Nodes(TIL(2, i)).Y * FactorScalaR, xP2, yP2, x3, y3)

                    Call SchimbaCoordonate(G_Nodes(TIL(3, i)).x * FactorScalaR, G_Nodes(TIL(3, i)).Y * FactorScalaR, xP3, yP3, x3, y3)

                    ' Draws the three edges in grey from raw node coordinates, closing the outline
                    ' back at node 1.
                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(1, i)).x, G_Nodes(TIL(1, i)).Y, G_Nodes(TIL(2, i)).x, G_Nodes(TIL(2, i)).Y, Color.Gray)
                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(2, i)).x, G_Nodes(TIL(2, i)).Y, G_Nodes(TIL(3, i)).x, G_Nodes(TIL(3, i)).Y, Color.Gray)
                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(3, i)).x, G_Nodes(TIL(3, i)).Y, G_Nodes(TIL(1, i)).x, G_Nodes(TIL(1, i)).Y, Color.Gray)

                Else

                    Call SchimbaCoordonate(G_Nodes(TIL(1, i)).x * FactorScalaR, G_Nodes(TIL(1, i)).Y * FactorScalaR, xP1, yP1, x3, y3)

                    Call SchimbaCoordonate(G_Nodes(TIL(2, i)).x * FactorScalaR, G_Nodes(TIL(2, i)).Y * FactorScalaR, xP2, yP2, x3, y3)

                    Call SchimbaCoordonate(G_Nodes(TIL(3, i)).x * FactorScalaR, G_Nodes(TIL(3, i)).Y * FactorScalaR, xP3, yP3, x3, y3)

                    Call SchimbaCoordonate(G_Nodes(TIL(4, i)).x * FactorScalaR, G_Nodes(TIL(4, i)).Y * FactorScalaR, xP4, yP4, x3, y3)


                    ' Same outline for a quad: four edges, with the last one returning from node 4
                    ' to node 1.
                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(1, i)).x, G_Nodes(TIL(1, i)).Y, G_Nodes(TIL(2, i)).x, G_Nodes(TIL(2, i)).Y, Color.Gray)
                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(2, i)).x, G_Nodes(TIL(2, i)).Y, G_Nodes(TIL(3, i)).x, G_Nodes(TIL(3, i)).Y, Color.Gray)
                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(3, i)).x, G_Nodes(TIL(3, i)).Y, G_Nodes(TIL(4, i)).x, G_Nodes(TIL(4, i)).Y, Color.Gray)

                    VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(4, i)).x, G_Nodes(TIL(4, i)).Y, G_Nodes(TIL(1, i)).x, G_Nodes(TIL(1, i)).Y, Color.Gray)

                End If

            Next


        End If



        If DrawPerimeter Then

            If ElementType = 1 Or ElementType = 2 Then
                NE1 = 3
            Else
                NE1 = 4
            End If


            For i = 1 To EleN

                For J = 1 To NE1

                    ' A negative neighbour means edge J, running from node J to the next node, has
                    ' no adjacent element, so it lies on the outer boundary and is drawn. For a
                    ' triangle, J = 3 gives Ns = 4, which is reset to 1, so edge 3-1 is checked.
                    Ne = NeighborMatrix(J, i)
                    Ns = J + 1

                    If Ns > NE1 Then Ns = 1

                    If Ne < 0 Then

                        Call SchimbaCoordonate(G_Nodes(TIL(J, i)).x * FactorScalaR, G_Nodes(TIL(J, i)).Y * FactorScalaR, xP2, yP2, x3, y3)

                        Call SchimbaCoordonate(G_Nodes(TIL(Ns, i)).x * FactorScalaR, G_Nodes(TIL(Ns, i)).Y * FactorScalaR, xP3, yP3, x3, y3)

                        VDDrawLine(cad.ActiveDocument, G_Nodes(TIL(J, i)).x, G_Nodes(TIL(J, i)).Y, G_Nodes(TIL(Ns, i)).x, G_Nodes(TIL(Ns, i)).Y, Color.Gray)

                    End If

                Next J

            Next


        End If


L1:

        ' Msg is empty only when Err reports no error number.
        Msg = IIf(Err.Number = 0, "", Err.Description)

    End Sub

    ''' <summary>
    ''' Reserves one label box per level, spanning x to x + lblW and Y - LblH to Y. The first
    ''' offered point whose box does not overlap a box already reserved by another level is kept and
    ''' marked OK, and later points for the same level are then ignored.
    ''' </summary>
    Private Sub ReadyLabel(ByRef ZLin() As LineLevell_Type, ByVal l As Integer, ByVal x As Double, ByVal Y As Double)

        If zLbl(l).lblW > 0 And Not zLbl(l).OK Then
            Dim i As Integer
            For i = 1 To NLiv
                ' Two boxes overlap when they overlap on both axes. For example, a placed box x
                ' 0–4, y 0–4 blocks a new box at x = 3, Y = 6 with width and height 4, because 0 <
                ' 7, 3 < 4, 0 < 6 and 2 < 4.
                If i <> l And zLbl(i).OK And zLbl(i).X1 < x + zLbl(l).lblW And x < zLbl(i).x2 And zLbl(i).Y1 < Y And Y - zLbl(l).LblH < zLbl(i).y2 Then
                    Exit Sub
                End If
            Next
            zLbl(l).X1 = x
            zLbl(l).x2 = x + zLbl(l).lblW
            zLbl(l).Y1 = Y - zLbl(l).LblH
            zLbl(l).y2 = Y
            zLbl(l).OK = True

        End If
    End Sub


End Class
