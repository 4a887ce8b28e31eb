' Averages element results at nodes for one construction stage. For each element whose region is
' "Inactive" in the stage, AssembleElements calls EvaluateShapeValues, which reads that element's
' sampled values from GaussStresses1 and Strains1 and extrapolates them to its nodes in eps1 and
' gam1. AssembleElements then sums those nodal values per node, or per node and material, divides
' by the contribution count, and writes the quotients into one row per element node of
' GaussStresses2 and Strains2. Both routines derive their column blocks from the stage number and
' skip column Nmax-1 of every block. Both also size their node arrays from
' SimulationState.ElementType, so the two must agree on that setting.
Imports DaltaBex.Solver

Module ElementAssembler

    ''' <summary>
    ''' Averages per-element values, extrapolated to nodes, over the elements of regions marked
    ''' "Inactive" in stage Intervallo, then writes them back per element node into GaussStresses2 and
    ''' Strains2. AverageInterfaces 1 averages over all such elements at a node; AverageInterfaces 2 averages per node and
    ''' material. Any other AverageInterfaces only writes the row labels.
    ''' </summary>
    Public Sub AssembleElements(ByRef ElemType As Short, ByRef SnapIndex As Integer, ByRef Intervallo As Short, Optional ByRef IntervalloOffset As Short = 0)

        'calcolo parametri medi nei nodi **************************************
        Dim UnAtCount() As Short
        ' UnAt and UnAtN hold per-node sums, and later averages, of the stress and strain values
        ' for AverageInterfaces 1; UnAtCount counts the inactive elements touching each node.
        Dim UnAt(,) As Double
        Dim UnAtN(,) As Double
        ' UnAtmk, UnAtm and UnAtmN are the AverageInterfaces 2 counterparts with a trailing
        ' material index, so a node shared by elements of two materials keeps two separate
        ' averages.
        Dim UnAtmk(,) As Short
        Dim UnAtm(,,) As Double
        Dim UnAtmN(,,) As Double

        ' eps1 and gam1 receive from EvaluateShapeValues one row per element node and one column
        ' per result component; they are reused for every element.
        Dim eps1(,) As Double
        Dim gam1(,) As Double

        Dim i As Integer
        Dim j As Short
        Dim k As Integer
        Dim n As Integer
        Dim nodo As Integer
        Dim Elem As Integer
        Dim Nmax As Short
        Dim NODIEL As Short
        Dim cont As Integer
        Dim nvar As Short

        ' ElemType fixes Nmax, the component count per stage, and nvar, the first output column
        ' minus one. Output blocks are Nmax-1 wide because one component is dropped: with Nmax 7,
        ' stage 1 writes columns 1 to 6 and stage 3 writes columns 13 to 18 (nvar 12).
        Select Case ElemType
            Case 1
                Nmax = 7
                nvar = (6 * Intervallo) - 6
            Case 2

                Nmax = 7

                ' For strategies 8 and 10 the stage index is shifted by IntervalloOffset before
                ' the block is chosen; Intervallo 2 with offset 3 gives nvar 6*4-6 = 18.
                ' EvaluateShapeValues applies the same shift on the input side.
                If SimulationState.AnalysisStrategy = 8 Or SimulationState.AnalysisStrategy = 10 Then
                    nvar = (6 * (Intervallo + IntervalloOffset - 1)) - 6
                Else
                    nvar = (6 * Intervallo) - 6
                End If
            Case 3
                ' Nmax 8 gives 7-column output blocks, so stage 2 starts after column 7 (nvar 7).
                Nmax = 8
                nvar = (7 * Intervallo) - 7
        End Select
        ' NODIEL, the nodes per element, must match each element's node list and the counts used
        ' in EvaluateShapeValues: 3, 6, 4 or 8 for element types 1 to 4.
        Select Case SimulationState.ElementType
            Case 1
                NODIEL = 3
                ReDim eps1(NODIEL, Nmax)
                ReDim gam1(NODIEL, Nmax)
            Case 2
                NODIEL = 6
                ReDim eps1(NODIEL, Nmax)
                ReDim gam1(NODIEL, Nmax)
            Case 3
                NODIEL = 4
                ReDim eps1(NODIEL, Nmax)
                ReDim gam1(NODIEL, Nmax)
            Case 4
                NODIEL = 8
                ReDim eps1(NODIEL, Nmax)
                ReDim gam1(NODIEL, Nmax)
        End Select

        ' inizializza At(num_nodi,numvar,nummat)=0
        ' inizializza UnAt(num_nodi,numvar,nummat)=0
        ' num_nodi = numero di nodi nella mesh elastica
        If ResultBuffers.AverageInterfaces = 2 Then
            ' The material dimension is sized by the upper bound of MaterialTypes, so every
            ' element's MaterialType must lie within it.
            ReDim UnAtmk(SimulationState.NumberOfNodes, UBound(ModelData.MaterialTypes, 1))
            ReDim UnAtm(SimulationState.NumberOfNodes, Nmax, UBound(ModelData.MaterialTypes, 1))
            ReDim UnAtmN(SimulationState.NumberOfNodes, Nmax, UBound(ModelData.MaterialTypes, 1))
            For i = 1 To SimulationState.NumberOfNodes
                For j = 1 To UBound(ModelData.MaterialTypes, 1)
                    For k = 1 To Nmax
                        UnAtm(i, k, j) = 0
                        UnAtmN(i, k, j) = 0
                    Next k
                    UnAtmk(i, j) = 0
                Next j
            Next i
        End If

        If ResultBuffers.AverageInterfaces = 1 Then
            ' ReDim leaves the counts at zero, so UnAtCount starts each call from zero without a
            ' reset loop.
            ReDim UnAtCount(SimulationState.NumberOfNodes)
            ReDim UnAt(SimulationState.NumberOfNodes, Nmax)
            ReDim UnAtN(SimulationState.NumberOfNodes, Nmax)
            For i = 1 To SimulationState.NumberOfNodes
                For k = 1 To Nmax
                    UnAt(i, k) = 0
                    UnAtN(i, k) = 0
                Next k
            Next i
        End If

        ' loop sugli elementi
        cont = 1
        'fine inizializzazione######################################################
        For Elem = 1 To SimulationState.NumberOfElements 'loop elementi
            ' Only elements whose region the stage marks "Inactive" are labelled, evaluated and
            ' averaged. The others leave their rows untouched but still advance cont below.
            If ModelData.StagedTypes(Intervallo).Region(ModelData.ElementTypes(Elem).RegionType) = "Inactive" Then

                Select Case SimulationState.ElementType
                    Case 1

                        ' Column 0 of each element-node row gets the label "element,node". Element
                        ' 2 with nodes 5, 9, 7 labels rows 5 to 7 as "2,5", "2,9" and "2,7".
                        ModelData.GaussStresses2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.GaussStresses2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.GaussStresses2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))

                        ModelData.Strains2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.Strains2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.Strains2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))

                    Case 2
                        ModelData.GaussStresses2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.GaussStresses2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.GaussStresses2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))
                        ModelData.GaussStresses2(Elem + cont + 3, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(4))
                        ModelData.GaussStresses2(Elem + cont + 4, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(5))
                        ModelData.GaussStresses2(Elem + cont + 5, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(6))

                        ModelData.Strains2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.Strains2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.Strains2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))
                        ModelData.Strains2(Elem + cont + 3, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(4))
                        ModelData.Strains2(Elem + cont + 4, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(5))
                        ModelData.Strains2(Elem + cont + 5, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(6))
                    Case 3
                        ModelData.GaussStresses2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.GaussStresses2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.GaussStresses2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))
                        ModelData.GaussStresses2(Elem + cont + 3, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(4))

                        ModelData.Strains2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.Strains2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.Strains2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))
                        ModelData.Strains2(Elem + cont + 3, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(4))
                    Case 4
                        ModelData.GaussStresses2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.GaussStresses2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.GaussStresses2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))
                        ModelData.GaussStresses2(Elem + cont + 3, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(4))
                        ModelData.GaussStresses2(Elem + cont + 4, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(5))
                        ModelData.GaussStresses2(Elem + cont + 5, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(6))
                        ModelData.GaussStresses2(Elem + cont + 6, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(7))
                        ModelData.GaussStresses2(Elem + cont + 7, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(8))

                        ModelData.Strains2(Elem + cont, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(1))
                        ModelData.Strains2(Elem + cont + 1, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(2))
                        ModelData.Strains2(Elem + cont + 2, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(3))
                        ModelData.Strains2(Elem + cont + 3, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(4))
                        ModelData.Strains2(Elem + cont + 4, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(5))
                        ModelData.Strains2(Elem + cont + 5, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(6))
                        ModelData.Strains2(Elem + cont + 6, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(7))
                        ModelData.Strains2(Elem + cont + 7, 0) = CStr(Elem) & "," & CStr(ModelData.ElementTypes(Elem).Nodes(8))

                End Select

                ' The arguments map to etype, ele, reg, Val, Val1, nodo and nodo1. SnapIndex only
                ' sets the progress bar maximum, Elem selects the source rows, and the stage
                ' number and offset select the source columns.
                EvaluateShapeValues(ElemType, SnapIndex, Elem, eps1, gam1, Intervallo, IntervalloOffset)

                If ResultBuffers.AverageInterfaces = 1 Then
                    ' Each element adds its own extrapolated value at node n, so a node on k
                    ' inactive elements ends up with the sum of k possibly different values.
                    For n = 1 To NODIEL
                        nodo = ModelData.ElementTypes(Elem).Nodes(n)
                        For k = 1 To Nmax
                            ' Component Nmax-1 is never accumulated, matching the column
                            ' EvaluateShapeValues leaves unread.
                            If k <> Nmax - 1 Then
                                UnAt(nodo, k) = UnAt(nodo, k) + eps1(n, k)
                                UnAtN(nodo, k) = UnAtN(nodo, k) + gam1(n, k)
                            End If
                        Next k
                        ' The count goes up once per element at the node, not once per component,
                        ' because all the other components are added together.
                        UnAtCount(nodo) = UnAtCount(nodo) + 1
                    Next n
                End If
                If ResultBuffers.AverageInterfaces = 2 Then
                    For n = 1 To NODIEL
                        nodo = ModelData.ElementTypes(Elem).Nodes(n)
                        For k = 1 To Nmax
                            If k <> Nmax - 1 Then
                                ' The material index routes the contribution into its own bin, so
                                ' values from different materials meeting at a node are never
                                ' mixed.
                                UnAtm(nodo, k, ModelData.ElementTypes(Elem).MaterialType) = UnAtm(nodo, k, ModelData.ElementTypes(Elem).MaterialType) + eps1(n, k)
                                UnAtmN(nodo, k, ModelData.ElementTypes(Elem).MaterialType) = UnAtmN(nodo, k, ModelData.ElementTypes(Elem).MaterialType) + gam1(n, k)
                            End If
                        Next k
                        UnAtmk(nodo, ModelData.ElementTypes(Elem).MaterialType) = UnAtmk(nodo, ModelData.ElementTypes(Elem).MaterialType) + 1
                    Next n
                End If
            End If
            ' cont grows by NODIEL-1 for every element, active or not, so element Elem always owns
            ' rows (Elem-1)*NODIEL+2 to Elem*NODIEL+1; with NODIEL 6, element 3 owns rows 14 to
            ' 19.
            cont = cont + NODIEL - 1
        Next Elem

        ' Each node-material bin is divided by its own count. Bins that no inactive element
        ' reached have count zero, but the write-back below reads only the bin of an inactive
        ' element's node and material, which has a count of at least one.
        If ResultBuffers.AverageInterfaces = 2 Then     '*** determina il valore parametrico medio su ogni nodo    *****

            For i = 1 To SimulationState.NumberOfNodes      '*** Pesi = numero degli elementi da cui arriva il contributo  *****
                For j = 1 To UBound(ModelData.MaterialTypes, 1)
                    For k = 1 To Nmax
                        If k <> Nmax - 1 Then
                            ' A node shared by two inactive elements of one material with values
                            ' 10 and 14 averages to 12.
                            UnAtm(i, k, j) = UnAtm(i, k, j) / UnAtmk(i, j)
                            UnAtmN(i, k, j) = UnAtmN(i, k, j) / UnAtmk(i, j)
                        End If
                    Next k
                Next j
            Next i
        End If
        ' The same division applies to the material-free averages: a node with count 3 and sum 30
        ' gets 10.
        If ResultBuffers.AverageInterfaces = 1 Then
            For i = 1 To SimulationState.NumberOfNodes
                For k = 1 To Nmax
                    If k <> Nmax - 1 Then
                        UnAt(i, k) = UnAt(i, k) / UnAtCount(i)
                        UnAtN(i, k) = UnAtN(i, k) / UnAtCount(i)
                    End If
                Next k
            Next i
        End If

        '*** scrive i parametri all'interno degli elementi finiti       *****

        If ResultBuffers.AverageInterfaces = 2 Then
            ' The write-back recomputes row positions with the same cont stepping as the labelling
            ' loop, so values land on the rows labelled above.
            cont = 1
            For Elem = 1 To SimulationState.NumberOfElements
                If ModelData.StagedTypes(Intervallo).Region(ModelData.ElementTypes(Elem).RegionType) = "Inactive" Then
                    For i = 1 To Nmax
                        ' Component Nmax-1 is skipped and component Nmax is written one column
                        ' left to close the gap. With Nmax 7 and nvar 0, components 1 to 5 go to
                        ' columns 1 to 5 and component 7 goes to column 6.
                        If i <> Nmax - 1 Then
                            For k = 0 To NODIEL - 1
                                If i <> Nmax Then
                                    ' Each node of the element reads the average for the element's
                                    ' own material, so an interface node carries a different value
                                    ' in each adjoining element's rows.
                                    ModelData.GaussStresses2(Elem + cont + k, i + nvar) = UnAtm(ModelData.ElementTypes(Elem).Nodes(k + 1), i, ModelData.ElementTypes(Elem).MaterialType)
                                    ModelData.Strains2(Elem + cont + k, i + nvar) = UnAtmN(ModelData.ElementTypes(Elem).Nodes(k + 1), i, ModelData.ElementTypes(Elem).MaterialType)
                                Else
                                    ModelData.GaussStresses2(Elem + cont + k, i - 1 + nvar) = UnAtm(ModelData.ElementTypes(Elem).Nodes(k + 1), i, ModelData.ElementTypes(Elem).MaterialType)
                                    ModelData.Strains2(Elem + cont + k, i - 1 + nvar) = UnAtmN(ModelData.ElementTypes(Elem).Nodes(k + 1), i, ModelData.ElementTypes(Elem).MaterialType)
                                End If
                            Next k
                        End If
                    Next i
                End If
                ' This must advance exactly as in the labelling loop, including for elements that
                ' are not inactive.
                cont = cont + NODIEL - 1
            Next Elem
        End If


        ' This write-back serves AverageInterfaces 1 and reads node averages that ignore material,
        ' so every inactive element's rows at a node receive the same value.
        If ResultBuffers.AverageInterfaces = 1 Then
            cont = 1
            For Elem = 1 To SimulationState.NumberOfElements
                If ModelData.StagedTypes(Intervallo).Region(ModelData.ElementTypes(Elem).RegionType) = "Inactive" Then
                    For i = 1 To Nmax
                        If i <> Nmax - 1 Then
                            For k = 0 To NODIEL - 1
                                If i <> Nmax Then
                                    ModelData.GaussStresses2(Elem + cont + k, i + nvar) = UnAt(ModelData.ElementTypes(Elem).Nodes(k + 1), i)
                                    ModelData.Strains2(Elem + cont + k, i + nvar) = UnAtN(ModelData.ElementTypes(Elem).Nodes(k + 1), i)
                                Else
                                    ModelData.GaussStresses2(Elem + cont + k, i - 1 + nvar) = UnAt(ModelData.ElementTypes(Elem).Nodes(k + 1), i)
                                    ModelData.Strains2(Elem + cont + k, i - 1 + nvar) = UnAtN(ModelData.ElementTypes(Elem).Nodes(k + 1), i)
                                End If
                            Next k
                        End If
                    Next i
                End If
                cont = cont + NODIEL - 1
            Next Elem
        End If

    End Sub

    ''' <summary>
    ''' Loads the corner values of element reg for one stage from GaussStresses1 and Strains1, then spreads
    ''' them to the element nodes in Val and Val1. Here nodo receives the stage number and nodo1 the
    ''' stage offset from AssembleElements.
    ''' </summary>
    Public Sub EvaluateShapeValues(ByRef etype As Integer, ByRef ele As Integer, ByRef reg As Integer, ByRef Val As Double(,), ByRef Val1 As Double(,), ByRef nodo As Integer, Optional ByRef nodo1 As Integer = 0)

        '*** calcolo parametri in intorno di raggio unitario *****************
        Dim uu As Double() = New Double(8) {}
        ' uu and Rad hold, for each element node, the two coordinates at which the sample values
        ' are evaluated; index 0 is unused.
        Dim Rad As Double() = New Double(8) {}
        ' U and U1 hold the element's NCORNER sampled stress and strain rows, indexed by sample
        ' and then by component.
        Dim U(,) As Double
        Dim U1(,) As Double
        Dim w1 As Double
        Dim w2 As Double
        Dim w3 As Double
        Dim w4 As Double
        Dim NCORNER As Short
        Dim NODIEL As Short
        Dim Nmax As Short
        Dim i As Integer
        Dim j As Short

        Dim ct As Integer
        Dim ct1 As Short

        ' The input block per stage is Nmax wide, one wider than the output block in
        ' AssembleElements, because the source keeps component Nmax-1 in place. Stage 3 with Nmax
        ' 7 reads from column offset 14.
        Select Case etype
            Case 1
                Nmax = 7
                ct1 = (7 * nodo) - 7

            Case 2
                Nmax = 7
                If SimulationState.AnalysisStrategy = 8 Or SimulationState.AnalysisStrategy = 10 Then
                    ' This is the same stage shift as the nvar calculation for strategies 8 and
                    ' 10; nodo 2 with offset 3 reads columns from offset 21.
                    ct1 = (7 * (nodo + nodo1 - 1)) - 7
                Else
                    ct1 = (7 * nodo) - 7
                End If

            Case 3
                Nmax = 8
                ct1 = (8 * nodo) - 8

        End Select

        ' This sets the progress maximum to the SnapIndex value, and the event below sets the
        ' position to the element number; both events fire once per evaluated element.
        FrmAnalysisEventManager.RaiseProgressBar1MaxChanged(ele)

        ' Source rows: ct+1 to ct+NCORNER. ElementType 2 steps 4 rows per element for 3 values, so
        ' element 1 uses rows 2 to 4. Variants 3 and 4 step 5 rows for 4 values, so rows 2 to 5.
        ' ElementType 1 uses row reg+1.
        Select Case SimulationState.ElementType
            Case 1
                NCORNER = 1
                NODIEL = 3
                ct = reg - 1 + 1
                ReDim U(NCORNER, Nmax)
                ReDim U1(NCORNER, Nmax)
            Case 2
                NCORNER = 3
                NODIEL = 6
                ct = (reg - 1) * 4 + 1
                ReDim U(NCORNER, Nmax)
                ReDim U1(NCORNER, Nmax)
            Case 3
                NCORNER = 4
                NODIEL = 4
                ct = (reg - 1) * 5 + 1
                ReDim U(NCORNER, Nmax)
                ReDim U1(NCORNER, Nmax)
            Case 4
                NCORNER = 4
                NODIEL = 8
                ct = (reg - 1) * 5 + 1
                ReDim U(NCORNER, Nmax)
                ReDim U1(NCORNER, Nmax)
        End Select

        FrmAnalysisEventManager.RaiseProgressBar1ValChanged(reg)

        'carica parametri
        For i = 1 To NCORNER
            For j = 1 To Nmax
                If j <> Nmax - 1 Then
                    ' Source cells are converted with CDbl, so each must hold text or a number
                    ' that converts to Double. Column Nmax-1 keeps the zero that ReDim put there.
                    U(i, j) = CDbl(ModelData.GaussStresses1(i + ct, j + ct1))
                    U1(i, j) = CDbl(ModelData.Strains1(i + ct, j + ct1))
                End If
            Next j
        Next i

        Select Case SimulationState.ElementType
            Case 1
                For i = 1 To NODIEL
                    For j = 1 To Nmax
                        If j <> Nmax - 1 Then
                            ' The single sample is copied unchanged to all three nodes.
                            Val(i, j) = U(1, j)
                            Val1(i, j) = U1(1, j)
                        End If
                    Next j
                Next i

            Case 2
                ' Each node's weights are (uu, Rad, 1-uu-Rad), which sum to 1. Node 1 gets 5/3,
                ' -1/3 and -1/3 of samples 1 to 3, node 4 gets 2/3, -1/3 and 2/3, and node 3 gets
                ' -1/3, -1/3 and 5/3. A uniform value of 10 at all three samples therefore gives
                ' 10 at every node.
                uu(1) = 1.6666666666666667
                Rad(1) = -1.0 / 3.0
                uu(2) = -1.0 / 3.0
                Rad(2) = 1.6666666666666667
                uu(3) = -1.0 / 3.0
                Rad(3) = -1.0 / 3.0
                uu(4) = 0.6666666666666667
                Rad(4) = -1.0 / 3.0
                uu(5) = 0.6666666666666667
                Rad(5) = 0.6666666666666667
                uu(6) = -1.0 / 3.0
                Rad(6) = 0.6666666666666667

                For i = 1 To 6
                    w1 = uu(i)
                    w2 = Rad(i)
                    w3 = 1.0 - uu(i) - Rad(i)
                    For j = 1 To Nmax
                        ' This loop does not skip component Nmax-1. That column comes out as zero
                        ' because U and U1 hold zero there, and AssembleElements never reads it.
                        Val(i, j) = w1 * U(1, j) + w2 * U(2, j) + w3 * U(3, j)
                        Val1(i, j) = w1 * U1(1, j) + w2 * U1(2, j) + w3 * U1(3, j)
                    Next j
                Next i

            Case 3
                ' Nodes sit at ±√3 in a frame where the four samples lie at ±1, in the order
                ' (-,-), (+,-), (+,+), (-,+).
                uu(1) = -1 * Math.Sqrt(3)
                Rad(1) = -1 * Math.Sqrt(3)
                uu(2) = 1 * Math.Sqrt(3)
                Rad(2) = -1 * Math.Sqrt(3)
                uu(3) = 1 * Math.Sqrt(3)
                Rad(3) = 1 * Math.Sqrt(3)
                uu(4) = -1 * Math.Sqrt(3)
                Rad(4) = 1 * Math.Sqrt(3)

                For i = 1 To 4
                    ' These are bilinear weights for samples 1 to 4. For node 1 at (-√3,-√3) they
                    ' are about 1.866, -0.5, 0.134 and -0.5, which sum to 1; the sample nearest
                    ' the node weighs most and the opposite one least.
                    w1 = 0.25 * (1.0 - uu(i)) * (1.0 - Rad(i))
                    w2 = 0.25 * (1.0 + uu(i)) * (1.0 - Rad(i))
                    w3 = 0.25 * (1.0 + uu(i)) * (1.0 + Rad(i))
                    w4 = 0.25 * (1.0 - uu(i)) * (1.0 + Rad(i))
                    For j = 1 To Nmax
                        If j <> Nmax - 1 Then
                            Val(i, j) = w1 * U(1, j) + w2 * U(2, j) + w3 * U(3, j) + w4 * U(4, j)
                            Val1(i, j) = w1 * U1(1, j) + w2 * U1(2, j) + w3 * U1(3, j) + w4 * U1(4, j)
                        End If
                    Next j
                Next i

            Case 4
                uu(1) = -1 * Math.Sqrt(3)
                Rad(1) = -1 * Math.Sqrt(3)
                uu(2) = 1 * Math.Sqrt(3)
                Rad(2) = -1 * Math.Sqrt(3)
                uu(3) = 1 * Math.Sqrt(3)
                Rad(3) = 1 * Math.Sqrt(3)
                uu(4) = -1 * Math.Sqrt(3)
                Rad(4) = 1 * Math.Sqrt(3)
                ' Nodes 5 to 8 are the mid-sides at (0,-√3), (√3,0), (0,√3) and (-√3,0). Node 5's
                ' weights are about 0.683, 0.683, -0.183 and -0.183.
                uu(5) = 0 * Math.Sqrt(3)
                Rad(5) = -1 * Math.Sqrt(3)
                uu(6) = 1 * Math.Sqrt(3)
                Rad(6) = 0 * Math.Sqrt(3)
                uu(7) = 0 * Math.Sqrt(3)
                Rad(7) = 1 * Math.Sqrt(3)
                uu(8) = -1 * Math.Sqrt(3)
                Rad(8) = 0 * Math.Sqrt(3)

                For i = 1 To 8
                    ' These are the same bilinear weights as in the four-node case, applied to all
                    ' eight nodes from the same four samples.
                    w1 = 0.25 * (1.0 - uu(i)) * (1.0 - Rad(i))
                    w2 = 0.25 * (1.0 + uu(i)) * (1.0 - Rad(i))
                    w3 = 0.25 * (1.0 + uu(i)) * (1.0 + Rad(i))
                    w4 = 0.25 * (1.0 - uu(i)) * (1.0 + Rad(i))
                    For j = 1 To Nmax
                        If j <> Nmax - 1 Then
                            Val(i, j) = w1 * U(1, j) + w2 * U(2, j) + w3 * U(3, j) + w4 * U(4, j)
                            Val1(i, j) = w1 * U1(1, j) + w2 * U1(2, j) + w3 * U1(3, j) + w4 * U1(4, j)
                        End If
                    Next j
                Next i
        End Select

    End Sub

End Module
