' Fills the per-node array ZD with one chosen result quantity and then redraws the contour plot
' from it. SmoothStresses_Displacements first compares testoFase with each block's label to find
' the block shown, collects the regions active in it, and works out, for every block, the grid
' column that holds the chosen stress or strain component. Stress and strain values are copied
' from per-element Gauss rows onto the element's nodes, only for elements in active regions.
' Displacement, pore pressure, groundwater and mode-shape values are copied node by node. Every
' value written also widens the shared Zmin/Zmax range, and ZD, Zmin and Zmax must be final when
' ColorScale and DrawLevelCurves are called at the end.
Partial Public Class DisegnoRisultati

    ''' <summary>
    ''' Parameter picks the quantity by equality with df.sf labels. A value that matches none leaves
    ''' ZD freshly re-dimensioned and Zmin/Zmax at their sentinels. The exception is Analysis 8 with
    ''' no earthquake selected, where both bounds are reset to 0.
    ''' </summary>
    Public Sub SmoothStresses_Displacements(Optional ByRef Parameter As Object = Nothing)

        ' The range starts inverted so the first value written sets both bounds. The earthquake
        ' branch further down tests for these exact values to tell that nothing was read.
        Zmin = 1.0E+38 : Zmax = -1.0E+38

        ' From here any runtime error, such as a grid index out of range, skips only the failing
        ' statement. A failed read therefore leaves that ZD entry as it was instead of stopping
        ' the plot.
        On Error Resume Next

        ' ReDim without Preserve discards the previous call's values. Nodes not written below,
        ' such as nodes only of elements outside active regions, keep the array's default value.
        ReDim ZD(NrNoduri)

        Dim Idx As Integer
        ' Righe(block) is the grid column of the chosen stress or strain component for that block.
        ' The loop fills indexes from 1, so index 0 is never set.
        Dim Righe() As Short
        ' The shown block's label. Below it is compared with each block's label to find
        ' SismaToChoose and the active regions.
        Dim Fase As String = testoFase
        Dim i As Short
        Dim j As Short
        Dim k As Short
        ' reg(1..k) lists the active region numbers of the shown block. reg(0) is only a
        ' placeholder, and the membership loops skip it by starting at 1.
        Dim reg() As Short = New Short() {0}
        ' Set per element by the membership loops. If reg holds only its placeholder, those loops
        ' never run, so this stays False and no element is drawn.
        Dim SiNo_Reg As Boolean = False
        Dim Col As Short
        Dim SismaToChoose As Short 'selected coloumn for sismic load 
        'VETTORE DELLE COLONNE DA USARE NEL CASO DI MESH COLLAPSE (RESTITUISCE LE COLONNE)
        Dim MaxStage As Short ' (0 iniziale/ 1 aggiunti elementi/2 shakedown/3 reazioni)

        ' With Analysis 8 the result grids carry one extra column block per additional earthquake
        ' record after the last stage, and Righe is sized to cover them. Example:
        ' UBound(G_StageConstruction) = 4 and 3 earthquakes give MaxStage = 6 and Righe(0..6).
        If Analysis = 8 Then

            ReDim Righe(UBound(G_StageConstruction) + Number_OF_EARTHQUAKES - 1)
            MaxStage = UBound(G_StageConstruction) + Number_OF_EARTHQUAKES - 1

        Else

            ReDim Righe(UBound(G_StageConstruction))
            MaxStage = UBound(G_StageConstruction)

        End If

        On Error Resume Next

        ' Every block gets its Righe column. Only the block whose label equals Fase sets
        ' SismaToChoose and the active regions.
        For Idx = 1 To MaxStage
            ' The label is df.sf(13496) followed by the block number, so at most one Idx matches.
            ' If none matches, SismaToChoose keeps its default 0 and reg keeps only its
            ' placeholder.
            If Fase = df.sf(13496) & CStr(Idx) Then
                SismaToChoose = Idx
                ' k counts the active regions found, and each one adds a slot to reg through ReDim
                ' Preserve.
                k = 0

                'REGIONI ATTIVE
                For j = 1 To NoRegions
                    ' In earthquake analysis, when the bedrock is hidden, the region whose number
                    ' equals frm_ResultsPlot_FlaRegionBedRock_Text is left out of reg. Its
                    ' elements then get no stress or strain values.
                    If Analysis = 8 Then
                        If Not ResultsPlot_ShowBedRock Then
                            If j = frm_ResultsPlot_FlaRegionBedRock_Text Then GoTo salta1
                        End If
                    End If
                    ' A region counts as active in this block only when its entry equals
                    ' df.sf(13656).
                    If G_StageConstruction(Idx).Region(j) = df.sf(13656) Then
                        k = k + 1
                        ReDim Preserve reg(k)
                        reg(k) = j
                    End If
salta1:
                Next j
            End If

            ' For Stare 1 and 2 each block has six columns, and each group of six labels maps to
            ' offsets 1 to 6 in order. Example: block 3 gives Col = 12, and df.sf(13592) or
            ' df.sf(13794) selects column 14.
            If Stare = 1 Or Stare = 2 Then
                Col = 6 * Idx - 6
                If Parameter = df.sf(13671) Then Righe(Idx) = 1 + Col
                If Parameter = df.sf(13592) Then Righe(Idx) = 2 + Col
                If Parameter = df.sf(13568) Then Righe(Idx) = 3 + Col
                If Parameter = df.sf(13622) Then Righe(Idx) = 4 + Col
                If Parameter = df.sf(13608) Then Righe(Idx) = 5 + Col
                If Parameter = df.sf(13767) Then Righe(Idx) = 6 + Col
                If Parameter = df.sf(13815) Then Righe(Idx) = 1 + Col
                If Parameter = df.sf(13794) Then Righe(Idx) = 2 + Col
                If Parameter = df.sf(13759) Then Righe(Idx) = 3 + Col
                If Parameter = df.sf(13738) Then Righe(Idx) = 4 + Col
                If Parameter = df.sf(10776) Then Righe(Idx) = 5 + Col
                If Parameter = df.sf(12022) Then Righe(Idx) = 6 + Col
            End If

            ' For Stare 3 each block has seven columns and offset 4 is never chosen, so the fourth
            ' to sixth labels of each group go to offsets 5, 6 and 7. Example: block 2 gives Col =
            ' 7, and df.sf(13622) selects column 12.
            If Stare = 3 Then
                Col = 7 * Idx - 7
                If Parameter = df.sf(13671) = True Then Righe(Idx) = 1 + Col
                If Parameter = df.sf(13592) = True Then Righe(Idx) = 2 + Col
                If Parameter = df.sf(13568) = True Then Righe(Idx) = 3 + Col
                If Parameter = df.sf(13622) = True Then Righe(Idx) = 5 + Col
                If Parameter = df.sf(13608) = True Then Righe(Idx) = 6 + Col
                If Parameter = df.sf(13767) = True Then Righe(Idx) = 7 + Col
                If Parameter = df.sf(13815) = True Then Righe(Idx) = 1 + Col
                If Parameter = df.sf(13794) = True Then Righe(Idx) = 2 + Col
                If Parameter = df.sf(13759) = True Then Righe(Idx) = 3 + Col
                If Parameter = df.sf(13738) = True Then Righe(Idx) = 5 + Col
                If Parameter = df.sf(10776) = True Then Righe(Idx) = 6 + Col
                If Parameter = df.sf(12022) = True Then Righe(Idx) = 7 + Col
            End If
        Next

        ' In earthquake analysis the stress and strain column comes from Righe at the selected
        ' earthquake's block: the solver writes record r of the last stage in block stage + r - 1.
        If Analysis = 8 Then SismaToChoose = Math.Max(1, UBound(G_StageConstruction) + SismaSelezionato - 1)

        ' The first group of six labels reads the Gauss stress grid, at column
        ' Righe(SismaToChoose).
        If Parameter = df.sf(13671) Or Parameter = df.sf(13592) Or Parameter = df.sf(13568) Or
           Parameter = df.sf(13622) Or Parameter = df.sf(13608) Or Parameter = df.sf(13767) Then

            ' ElementType fixes both the nodes per element and the grid rows per element: 3 for
            ' type 1, 6 for type 2, 4 for type 3 and 8 for type 4. Node m of element Idx is read
            ' from row n*Idx - n + m + 1, where the +1 steps over the grid's first row.
            Select Case ElementType

                Case 1
                    ' ZD is indexed by node, so a node shared by several elements ends with the
                    ' value of the last element that writes it. No averaging takes place.
                    For Idx = 1 To NrElemente

                        'estraggo i dati 
                        For i = 1 To UBound(reg)
                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If
                        Next

                        If SiNo_Reg = True Then
                            ' Type 1 clears the node first and reads only when Righe, the row and
                            ' the column are all in range, so a missing cell gives 0 rather than
                            ' an older value. Example: element 2, node 1 reads row (6 - 2) + 1 =
                            ' 5.
                            ZD(G_Elements(Idx).Nodes(1)) = 0
                            ' GetLength counts from 0, so an index is valid only when it is
                            ' strictly below it.
                            If Righe.Length > SismaToChoose AndAlso
                                frm_GaussSTresses_VSFlexGrid2.GetLength(0) > (3 * (Idx) - 2) + 1 AndAlso
                                frm_GaussSTresses_VSFlexGrid2.GetLength(1) > Righe(SismaToChoose) Then
                                ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_GaussSTresses_VSFlexGrid2((3 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            End If

                            ' The range follows each value as written. A node overwritten later
                            ' can leave Zmin or Zmax at a value no longer in ZD.
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = 0
                            If Righe.Length > SismaToChoose AndAlso
                                frm_GaussSTresses_VSFlexGrid2.GetLength(0) > (3 * (Idx) - 1) + 1 AndAlso
                                frm_GaussSTresses_VSFlexGrid2.GetLength(1) > Righe(SismaToChoose) Then
                                ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_GaussSTresses_VSFlexGrid2((3 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            End If

                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = 0
                            If Righe.Length > SismaToChoose AndAlso
                                frm_GaussSTresses_VSFlexGrid2.GetLength(0) > (3 * (Idx)) + 1 AndAlso
                                frm_GaussSTresses_VSFlexGrid2.GetLength(1) > Righe(SismaToChoose) Then
                                ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_GaussSTresses_VSFlexGrid2((3 * (Idx)) + 1, Righe(SismaToChoose)))
                            End If

                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                        End If
                    Next

                ' Types 2 to 4 make no bounds check. A read outside the grid raises an error that
                ' On Error Resume Next skips, leaving the node's earlier ZD value, and that value
                ' still enters the range.
                Case 2

                    For Idx = 1 To NrElemente

                        For i = 1 To UBound(reg)
                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If
                        Next

                        If SiNo_Reg = True Then

                            ' Six rows per element. Example: element 2, node 1 reads row (12 - 5)
                            ' + 1 = 8 and node 6 reads row 13.
                            ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_GaussSTresses_VSFlexGrid2((6 * (Idx) - 5) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_GaussSTresses_VSFlexGrid2((6 * (Idx) - 4) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_GaussSTresses_VSFlexGrid2((6 * (Idx) - 3) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                            ZD(G_Elements(Idx).Nodes(4)) = ValR(frm_GaussSTresses_VSFlexGrid2((6 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(4)) Then Zmin = ZD(G_Elements(Idx).Nodes(4))
                            If Zmax < ZD(G_Elements(Idx).Nodes(4)) Then Zmax = ZD(G_Elements(Idx).Nodes(4))

                            ZD(G_Elements(Idx).Nodes(5)) = ValR(frm_GaussSTresses_VSFlexGrid2((6 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(5)) Then Zmin = ZD(G_Elements(Idx).Nodes(5))
                            If Zmax < ZD(G_Elements(Idx).Nodes(5)) Then Zmax = ZD(G_Elements(Idx).Nodes(5))

                            ZD(G_Elements(Idx).Nodes(6)) = ValR(frm_GaussSTresses_VSFlexGrid2((6 * (Idx)) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(6)) Then Zmin = ZD(G_Elements(Idx).Nodes(6))
                            If Zmax < ZD(G_Elements(Idx).Nodes(6)) Then Zmax = ZD(G_Elements(Idx).Nodes(6))

                        End If

                    Next

                Case 3
                    For Idx = 1 To NrElemente

                        For i = 1 To UBound(reg)
                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If
                        Next

                        If SiNo_Reg = True Then

                            ' Four rows per element. Example: element 3, node 1 reads row (12 - 3)
                            ' + 1 = 10 and node 4 reads row 13.
                            ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_GaussSTresses_VSFlexGrid2((4 * (Idx) - 3) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_GaussSTresses_VSFlexGrid2((4 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_GaussSTresses_VSFlexGrid2((4 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                            ZD(G_Elements(Idx).Nodes(4)) = ValR(frm_GaussSTresses_VSFlexGrid2((4 * (Idx)) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(4)) Then Zmin = ZD(G_Elements(Idx).Nodes(4))
                            If Zmax < ZD(G_Elements(Idx).Nodes(4)) Then Zmax = ZD(G_Elements(Idx).Nodes(4))

                        End If

                    Next

                Case 4

                    For Idx = 1 To NrElemente

                        For i = 1 To UBound(reg)
                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If
                        Next

                        If SiNo_Reg = True Then

                            ' Eight rows per element. Example: element 1, node 1 reads row (8 - 7)
                            ' + 1 = 2 and node 8 reads row 9.
                            ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx) - 7) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx) - 6) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx) - 5) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                            ZD(G_Elements(Idx).Nodes(4)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx) - 4) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(4)) Then Zmin = ZD(G_Elements(Idx).Nodes(4))
                            If Zmax < ZD(G_Elements(Idx).Nodes(4)) Then Zmax = ZD(G_Elements(Idx).Nodes(4))

                            ZD(G_Elements(Idx).Nodes(5)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx) - 3) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(5)) Then Zmin = ZD(G_Elements(Idx).Nodes(5))
                            If Zmax < ZD(G_Elements(Idx).Nodes(5)) Then Zmax = ZD(G_Elements(Idx).Nodes(5))

                            ZD(G_Elements(Idx).Nodes(6)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(6)) Then Zmin = ZD(G_Elements(Idx).Nodes(6))
                            If Zmax < ZD(G_Elements(Idx).Nodes(6)) Then Zmax = ZD(G_Elements(Idx).Nodes(6))

                            ZD(G_Elements(Idx).Nodes(7)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(7)) Then Zmin = ZD(G_Elements(Idx).Nodes(7))
                            If Zmax < ZD(G_Elements(Idx).Nodes(7)) Then Zmax = ZD(G_Elements(Idx).Nodes(7))

                            ZD(G_Elements(Idx).Nodes(8)) = ValR(frm_GaussSTresses_VSFlexGrid2((8 * (Idx)) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(8)) Then Zmin = ZD(G_Elements(Idx).Nodes(8))
                            If Zmax < ZD(G_Elements(Idx).Nodes(8)) Then Zmax = ZD(G_Elements(Idx).Nodes(8))

                        End If

                    Next

            End Select

        End If

        ' The second group of six labels uses the same row layout and the same Righe column, but
        ' reads the strain grid.
        If Parameter = df.sf(13815) Or Parameter = df.sf(13794) Or Parameter = df.sf(13759) Or
            Parameter = df.sf(13738) Or Parameter = df.sf(10776) Or Parameter = df.sf(12022) Then

            Select Case ElementType

                ' Unlike the stress branch, type 1 here neither clears the node nor checks bounds,
                ' so it behaves like the other types.
                Case 1
                    For Idx = 1 To NrElemente

                        For i = 1 To UBound(reg)

                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If

                        Next

                        If SiNo_Reg = True Then

                            ' Example: element 4, node 2 reads row (12 - 1) + 1 = 12.
                            ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_Strains_VSFlexGrid2((3 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_Strains_VSFlexGrid2((3 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_Strains_VSFlexGrid2((3 * (Idx)) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                        End If

                    Next

                Case 2

                    For Idx = 1 To NrElemente

                        For i = 1 To UBound(reg)
                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If
                        Next

                        If SiNo_Reg = True Then

                            ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_Strains_VSFlexGrid2((6 * (Idx) - 5) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_Strains_VSFlexGrid2((6 * (Idx) - 4) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_Strains_VSFlexGrid2((6 * (Idx) - 3) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                            ZD(G_Elements(Idx).Nodes(4)) = ValR(frm_Strains_VSFlexGrid2((6 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(4)) Then Zmin = ZD(G_Elements(Idx).Nodes(4))
                            If Zmax < ZD(G_Elements(Idx).Nodes(4)) Then Zmax = ZD(G_Elements(Idx).Nodes(4))

                            ZD(G_Elements(Idx).Nodes(5)) = ValR(frm_Strains_VSFlexGrid2((6 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(5)) Then Zmin = ZD(G_Elements(Idx).Nodes(5))
                            If Zmax < ZD(G_Elements(Idx).Nodes(5)) Then Zmax = ZD(G_Elements(Idx).Nodes(5))

                            ZD(G_Elements(Idx).Nodes(6)) = ValR(frm_Strains_VSFlexGrid2((6 * (Idx)) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(6)) Then Zmin = ZD(G_Elements(Idx).Nodes(6))
                            If Zmax < ZD(G_Elements(Idx).Nodes(6)) Then Zmax = ZD(G_Elements(Idx).Nodes(6))

                        End If

                    Next

                Case 3
                    For Idx = 1 To NrElemente

                        For i = 1 To UBound(reg)

                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If
                        Next

                        If SiNo_Reg = True Then

                            ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_Strains_VSFlexGrid2((4 * (Idx) - 3) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_Strains_VSFlexGrid2((4 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_Strains_VSFlexGrid2((4 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                            ZD(G_Elements(Idx).Nodes(4)) = ValR(frm_Strains_VSFlexGrid2((4 * (Idx)) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(4)) Then Zmin = ZD(G_Elements(Idx).Nodes(4))
                            If Zmax < ZD(G_Elements(Idx).Nodes(4)) Then Zmax = ZD(G_Elements(Idx).Nodes(4))

                        End If

                    Next

                Case 4

                    For Idx = 1 To NrElemente

                        For i = 1 To UBound(reg)

                            If G_Elements(Idx).RegionType = reg(i) Then
                                SiNo_Reg = True : Exit For
                            Else
                                SiNo_Reg = False
                            End If
                        Next

                        If SiNo_Reg = True Then

                            ZD(G_Elements(Idx).Nodes(1)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx) - 7) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(1)) Then Zmin = ZD(G_Elements(Idx).Nodes(1))
                            If Zmax < ZD(G_Elements(Idx).Nodes(1)) Then Zmax = ZD(G_Elements(Idx).Nodes(1))

                            ZD(G_Elements(Idx).Nodes(2)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx) - 6) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(2)) Then Zmin = ZD(G_Elements(Idx).Nodes(2))
                            If Zmax < ZD(G_Elements(Idx).Nodes(2)) Then Zmax = ZD(G_Elements(Idx).Nodes(2))

                            ZD(G_Elements(Idx).Nodes(3)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx) - 5) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(3)) Then Zmin = ZD(G_Elements(Idx).Nodes(3))
                            If Zmax < ZD(G_Elements(Idx).Nodes(3)) Then Zmax = ZD(G_Elements(Idx).Nodes(3))

                            ZD(G_Elements(Idx).Nodes(4)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx) - 4) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(4)) Then Zmin = ZD(G_Elements(Idx).Nodes(4))
                            If Zmax < ZD(G_Elements(Idx).Nodes(4)) Then Zmax = ZD(G_Elements(Idx).Nodes(4))

                            ZD(G_Elements(Idx).Nodes(5)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx) - 3) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(5)) Then Zmin = ZD(G_Elements(Idx).Nodes(5))
                            If Zmax < ZD(G_Elements(Idx).Nodes(5)) Then Zmax = ZD(G_Elements(Idx).Nodes(5))

                            ZD(G_Elements(Idx).Nodes(6)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx) - 2) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(6)) Then Zmin = ZD(G_Elements(Idx).Nodes(6))
                            If Zmax < ZD(G_Elements(Idx).Nodes(6)) Then Zmax = ZD(G_Elements(Idx).Nodes(6))

                            ZD(G_Elements(Idx).Nodes(7)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx) - 1) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(7)) Then Zmin = ZD(G_Elements(Idx).Nodes(7))
                            If Zmax < ZD(G_Elements(Idx).Nodes(7)) Then Zmax = ZD(G_Elements(Idx).Nodes(7))

                            ZD(G_Elements(Idx).Nodes(8)) = ValR(frm_Strains_VSFlexGrid2((8 * (Idx)) + 1, Righe(SismaToChoose)))
                            If Zmin > ZD(G_Elements(Idx).Nodes(8)) Then Zmin = ZD(G_Elements(Idx).Nodes(8))
                            If Zmax < ZD(G_Elements(Idx).Nodes(8)) Then Zmax = ZD(G_Elements(Idx).Nodes(8))

                        End If

                    Next

            End Select

        End If

        ' With Analysis 8 and no earthquake selected, control jumps straight to drawing, so none
        ' of the nodal quantities below are read. If no stress or strain value was read either,
        ' the sentinels become 0 so the scale spans 0 to 0.
        If Analysis = 8 Then

            If SismaSelezionato = 0 Then

                If Zmin = 1.0E+38 AndAlso
                    Zmax = -1.0E+38 Then
                    Zmin = 0
                    Zmax = 0
                    GoTo definisc_livelli
                Else
                    GoTo definisc_livelli
                End If

            End If

            ' The nodal grids are indexed here by earthquake number, not by the combined block
            ' used for stresses. Example: earthquake 2 gives Col = 2.
            SismaToChoose = SismaSelezionato
            Col = 2 * SismaToChoose - 2

        Else

            ' Outside earthquake analysis SismaToChoose is still the block whose label matched
            ' Fase. frm_Displacements_VSFlexGrid1 has two columns per block, so block 3 gives Col
            ' = 4 and reads columns 5 and 6.
            Col = 2 * SismaToChoose - 2

        End If

        ' Nodal rows are Idx + 1, with one header row above node 1. This label plots the length of
        ' the two-column pair: cells 3 and 4 give 5.
        If Parameter = df.sf(12081) Then

            For Idx = 1 To NrNoduri

                Dim x As Double = ValR(frm_Displacements_VSFlexGrid1(Idx + 1, 1 + Col))
                Dim y As Double = ValR(frm_Displacements_VSFlexGrid1(Idx + 1, 2 + Col))
                ZD(Idx) = Math.Sqrt(Math.Pow(x, 2) + Math.Pow(y, 2))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        ' Only the first column of the pair is read.
        If Parameter = df.sf(12207) Then

            For Idx = 1 To NrNoduri

                ZD(Idx) = ValR(frm_Displacements_VSFlexGrid1(Idx + 1, 1 + Col))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        ' Only the second column of the pair is read.
        If Parameter = df.sf(11360) Then

            For Idx = 1 To NrNoduri

                ZD(Idx) = ValR(frm_Displacements_VSFlexGrid1(Idx + 1, 2 + Col))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        ' frm_Displacements_VSFlexGrid2 has seven columns per block. Block 2 gives Col = 7, so
        ' offset 1 is column 8 and offset 7 is column 14.
        Col = 7 * SismaToChoose - 7

        ' Each label below reads a single offset of the block: 1, 3, 4, 2 and 7, in the order they
        ' appear.
        If Parameter = df.sf(11265) Then

            For Idx = 1 To NrNoduri

                ZD(Idx) = ValR(frm_Displacements_VSFlexGrid2(Idx + 1, 1 + Col))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        If Parameter = df.sf(8431) Then

            For Idx = 1 To NrNoduri

                ZD(Idx) = ValR(frm_Displacements_VSFlexGrid2(Idx + 1, 3 + Col))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        If Parameter = df.sf(8369) Then

            For Idx = 1 To NrNoduri

                ' The groundwater grid is indexed by SismaToChoose itself, one column per block
                ' with no offset.
                ZD(Idx) = ValR(frm_GroundWaterTable_VSFlexGrid2(Idx + 1, SismaToChoose))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)

                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        If Parameter = df.sf(8377) Then ' PORE WATER PRESSURE

            For Idx = 1 To NrNoduri

                ZD(Idx) = ValR(frm_Displacements_VSFlexGrid2(Idx + 1, 4 + Col))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)

                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        If Parameter = df.sf(8567) Then

            For Idx = 1 To NrNoduri

                ZD(Idx) = ValR(frm_Displacements_VSFlexGrid2(Idx + 1, 2 + Col))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        If Parameter = df.sf(9265) Then

            For Idx = 1 To NrNoduri

                ZD(Idx) = ValR(frm_Displacements_VSFlexGrid2(Idx + 1, 7 + Col))

                If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

            Next

        End If

        ' Mode labels are df.sf(55547) followed by the mode number. The grid holds two columns per
        ' mode and 2*NMODES columns per block.
        For j = 1 To NMODES

            If Parameter = df.sf(55547) & CStr(j) Then

                ' Example: NMODES = 3, mode 2 and block 2 give Col = 2 + 6 = 8, so columns 9 and
                ' 10 are read.
                Col = 2 * (j) - 2 + 2 * NMODES * (SismaToChoose - 1)

                ' Rows here start at Idx + 2, with two rows above node 1. As for the displacement
                ' magnitude, the value plotted is the length of the x,y pair.
                For Idx = 1 To NrNoduri 'x,y

                    Dim x As Double = ValR(frm_ModalShapes_VSFlexGrid1(Idx + 2, 1 + Col))
                    Dim y As Double = ValR(frm_ModalShapes_VSFlexGrid1(Idx + 2, 2 + Col))
                    ZD(Idx) = Math.Sqrt(Math.Pow(x, 2) + Math.Pow(y, 2))

                    If Zmin > ZD(Idx) Then Zmin = ZD(Idx)
                    If Zmax < ZD(Idx) Then Zmax = ZD(Idx)

                Next

            End If

        Next

' Reached at the end of the method, or from the earthquake branch when no earthquake is selected.
definisc_livelli:

        ' NLiv takes the option's level count before ColorScale is called with the same count and
        ' the down, centre and up colours. DrawLevelCurves follows once the scale has been set.
        NLiv = opzDis.PlotResult_NumeroLivelli : Call ColorScale(opzDis.PlotResult_NumeroLivelli, opzDis.PlotResult_ColoreDOWN, opzDis.PlotResult_ColoreCENTER, opzDis.PlotResult_ColoreUP) : Call DrawLevelCurves()

    End Sub

End Class
