' Assembles the stiffness matrix and right-hand side of a two-dimensional finite element system in
' two storage forms. AnalysisState, ApplyNodalLoads and ApplyBoundaryPenalties work on a
' rectangular band KT(equation, offset) whose column 1 is the diagonal. AssembleGlobalSystem,
' ApplyStageForces, ApplyPointLoads and AccumulateDistributedLoads work on a one-dimensional
' skyline KT addressed through MaxA. On the skyline path, AssembleGlobalSystem fills connectivity
' rows and column heights with ComputeColumnHeights, turns the heights into diagonal positions,
' allocates KT and then scatters element matrices with ScatterElementVector. The spring and
' penalty routines index KT(MaxA(eq)), so they must run after that assembly; all routines read
' geometry, materials and stage data from the shared ModelData and SimulationState.
Imports DaltaBex.Solver

Module StiffnessAssembler
#Region "Generazione matrice K per piastre N x N"
    ''' <summary>
    ''' Assembles the banded stiffness for NumElements elements. KT is cleared, each element's
    ''' equation numbers are written into row NumCombination of C, and the element matrix from
    ''' ProcessElementMaterial is added into the upper band. Equation numbers come from K1 and K2
    ''' per node, and 0 marks an equation that takes no part. BandWidth must be at least the largest
    ''' equation span inside any element plus 1, or the column offset runs past KT. Q is not cleared
    ''' here, so the caller's starting values are kept.
    ''' </summary>
    Public Sub AnalysisState(ByRef IndMKT As Short, ByRef Material As Short, ByRef NumElements As Integer, ByRef NumDOF As Integer, ByRef BandWidth As Integer, ByRef KT As Double(,), ByRef Q As Double(), ByRef C As Integer(,), ByRef K1 As Integer(), ByRef K2 As Integer(), ByRef FlagReissnerMindlin As Boolean, ByRef Ms As Double(,,), ByRef NumNodesForGDL As Short)
        Dim nGDL As Short
        Dim nNodes As Short
        Dim KPS As Double(,)
        Dim Q_M As Double()
        Dim Element_Coord As Double(,)
        Dim NumCombination As Integer
        Dim i As Integer
        Dim j As Integer
        Dim IndRow As Integer
        Dim IndCol As Integer

        ' Each element type fixes its node count and two equations per node: type 1 has 3 nodes
        ' and 6 DOFs, type 2 has 6 and 12, type 3 has 4 and 8, and type 4 has 8 and 16. The arrays
        ' are used from index 1, and any other ElementType value leaves them unallocated.
        Select Case SimulationState.ElementType
            Case 1
                nGDL = 6
                nNodes = 3
                KPS = New Double(nGDL, nGDL) {} 'Matrice di rigidezza "master" dell'elemento (insieme degli strati

                Q_M = New Double(nGDL) {}

                Element_Coord = New Double(nNodes, 2) {}
            Case 2
                nGDL = 12
                nNodes = 6
                KPS = New Double(nGDL, nGDL) {} 'Matrice di rigidezza "master" dell'elemento (insieme degli strati

                Q_M = New Double(nGDL) {}

                Element_Coord = New Double(nNodes, 2) {}
            Case 3
                nGDL = 8
                nNodes = 4
                KPS = New Double(nGDL, nGDL) {} 'Matrice di rigidezza "master" dell'elemento (insieme degli strati

                Q_M = New Double(nGDL) {}

                Element_Coord = New Double(nNodes, 2) {}
            Case 4
                nGDL = 16
                nNodes = 8
                KPS = New Double(nGDL, nGDL) {} 'Matrice di rigidezza "master" dell'elemento (insieme degli strati

                Q_M = New Double(nGDL) {}

                Element_Coord = New Double(nNodes, 2) {}
        End Select

        ' Only rows 1 to NumDOF and offsets 1 to BandWidth are cleared; row and column 0 keep
        ' whatever they held.
        For i = 1 To NumDOF
            For j = 1 To BandWidth
                KT(i, j) = 0
            Next
        Next

        ' Progress goes to FrmAnalysisEventManager once per element, with the maximum set to the
        ' element count.
        Call FrmAnalysisEventManager.RaiseProgressBar1MaxChanged(NumElements)
        For NumCombination = 1 To NumElements
            Call FrmAnalysisEventManager.RaiseProgressBar1ValChanged(NumCombination)

            'Lettura delle coordinate del 1°elemento e posizionamento della "maschera" di assemblaggio della K (KP,NCOM) all'interno della K (KT,N)
            'la maschera fornisce la diposizione spaziale dei nodi nella singola piastra

            For i = 1 To nNodes
                ' Coordinates are read by global node number straight from ElementTypes. Column
                ' 2i-1 of C gets the node's K1 equation and column 2i its K2 equation, and
                ' KPS(i,j) is scattered through these same columns, so the element matrix must use
                ' this interleaved DOF order.
                Element_Coord(i, 1) = ModelData.NodeTypes(ModelData.ElementTypes(NumCombination).Nodes(i)).x
                Element_Coord(i, 2) = ModelData.NodeTypes(ModelData.ElementTypes(NumCombination).Nodes(i)).Y

                C(NumCombination, 2 * i - 1) = K1(ModelData.ElementTypes(NumCombination).Nodes(i))
                C(NumCombination, 2 * i) = K2(ModelData.ElementTypes(NumCombination).Nodes(i))
            Next i

            'Calcolo della matrice elementare KP
            Call FiniteElementKernels.ProcessElementMaterial(SimulationState.ElementType, IndMKT, NumCombination, Material, Element_Coord, SimulationState.MaterialProperties(1, ModelData.ElementTypes(NumCombination).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(NumCombination).MaterialType), SimulationState.MaterialProperties(3, ModelData.ElementTypes(NumCombination).MaterialType), KPS)

            ' Only the upper triangle is stored: entry (row, col) with col ≥ row goes to KT(row,
            ' col − row + 1), so the diagonal lands in column 1. For example, equations 5 and 7
            ' put KPS(i,j) at KT(5, 3). When IndRow is 0, Exit For leaves just the j loop, which
            ' skips that whole KPS row. A column equation of 0, or one below the row, is skipped
            ' entry by entry.
            For i = 1 To nGDL
                For j = 1 To nGDL
                    IndRow = C(NumCombination, i)
                    IndCol = C(NumCombination, j)
                    If IndRow = 0 Then Exit For
                    If Not (IndCol = 0 Or IndCol < IndRow) Then
                        KT(IndRow, IndCol - IndRow + 1) = KT(IndRow, IndCol - IndRow + 1) + KPS(i, j)
                    End If
                Next j
            Next i

            ' In this mode IntegrateStiffnessMatrix receives NumNodesForGDL as its last argument.
            ' Its Q_M result is added to Q through row NumCombination of C, so Q must already
            ' reach NumDOF.
            If FlagReissnerMindlin Then
                Call FiniteElementKernels.IntegrateStiffnessMatrix(IndMKT, Element_Coord, Q_M, NumNodesForGDL)
                For i = 1 To nGDL
                    IndRow = C(NumCombination, i)
                    If IndRow <> 0 Then
                        ' The kernel's nodal vector is scaled by entries 4 and 3 of this element's
                        ' material column in MaterialProperties and then subtracted. Only free equations receive
                        ' it.
                        Q(IndRow) = Q(IndRow) - Q_M(i) * SimulationState.MaterialProperties(4, ModelData.ElementTypes(NumCombination).MaterialType) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(NumCombination).MaterialType)
                    End If
                Next i
            End If
        Next NumCombination
    End Sub

    ''' <summary>
    ''' Adds spring stiffness to the banded KT. For each of the first NumSprings springs, x goes
    ''' onto the diagonal of the node's K1 equation and Y onto its K2 equation. The spring's Name is
    ''' used directly as the K1/K2 index, without the NodeNums mapping of the skyline routines. Only
    ''' column 1 changes, so no band offset is involved, and Q is untouched.
    ''' </summary>
    Public Sub ApplyNodalLoads(ByRef NumSprings As Short, ByRef KT As Double(,), ByRef K1 As Integer(), ByRef K2 As Integer())
        Dim i As Short
        Dim Node As Short
        Dim Kx As Double
        Dim Ky As Double

        For i = 1 To NumSprings
            Node = ModelData.Springs(i).Name
            Kx = ModelData.Springs(i).x
            Ky = ModelData.Springs(i).Y
            KT(K1(Node), 1) = KT(K1(Node), 1) + Kx
            KT(K2(Node), 1) = KT(K2(Node), 1) + Ky
        Next i
    End Sub

    ''' <summary>
    ''' Imposes prescribed displacements on the banded system by the penalty method. A component is
    ''' constrained only when its text differs from StringTable entry 23637, and CDbl then raises an
    ''' exception for text it cannot convert. For example, a diagonal of 2e5 with Ux = 0.01 becomes
    ''' about 1e20, Q grows by about 1e18, and the solve returns u ≈ 0.01.
    ''' </summary>
    Public Sub ApplyBoundaryPenalties(ByRef NumPrescribed As Short, ByRef KT As Double(,), ByRef K1 As Integer(), ByRef K2 As Integer(), ByRef Q As Double())
        Dim i As Short
        Dim Node As Short
        Dim Ux As Double
        Dim Uy As Double

        For i = 1 To NumPrescribed
            Node = ModelData.PrescribedDisplacements(i).Name
            If ModelData.PrescribedDisplacements(i).X <> StringTable.a(23637) Then
                KT(K1(Node), 1) = KT(K1(Node), 1) + 1.0E+20
                Ux = CDbl(ModelData.PrescribedDisplacements(i).X)
                ' Q uses the diagonal after the 1e20 is added, not 1e20 alone. That keeps
                ' Q/diagonal equal to the prescribed value even with the element stiffness already
                ' on the diagonal.
                Q(K1(Node)) = Q(K1(Node)) + KT(K1(Node), 1) * Ux
            End If
            If ModelData.PrescribedDisplacements(i).Y <> StringTable.a(23637) Then
                KT(K2(Node), 1) = KT(K2(Node), 1) + 1.0E+20
                Uy = CDbl(ModelData.PrescribedDisplacements(i).Y)
                Q(K2(Node)) = Q(K2(Node)) + KT(K2(Node), 1) * Uy
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Builds the skyline system for CurrentStage. KT is re-dimensioned inside, so the caller's
    ''' array is replaced. The steps run in order: allocate per element type, reset MaxA, fill C and
    ''' column heights, and add connectivity rows for active plates (Matrix), geosynthetics (Backup)
    ''' and liners (Reserve). Then heights are prefix-summed, KT is allocated, element matrices and
    ''' gravity and pore-pressure loads are scattered, and finally the coupling matrices are added
    ''' when FlagReissnerMindlin is off. Active means Stage ≤ CurrentStage. Ms is only handed to
    ''' AssembleBodyLoads.
    ''' </summary>
    Public Sub AssembleGlobalSystem(ByRef IndMKT As Short, ByRef Material As Short, ByRef NumElements As Integer, ByRef NumDOF As Integer, ByRef KT As Double(), ByRef MaxA As Integer(), ByRef Q As Double(), ByRef C As Integer(,), ByRef K1 As Integer(), ByRef K2 As Integer(), ByRef FlagReissnerMindlin As Boolean, ByRef CurrentStage As Short, Optional ByRef Ms As Double(,) = Nothing)
        Dim IndMetodo As Short
        Dim i As Integer
        Dim j As Integer
        Dim nGDL As Short
        Dim nNodes As Short
        Dim NumDOF_Totali As Integer
        Dim Local_DOF As Integer
        Dim KPS As Double(,)
        Dim KPM As Double(,)
        Dim T As Double(,)
        Dim NumPiastre As Short
        Dim TBielle As Double(,)
        Dim TPrismi As Double(,)
        Dim NumPiastreAttive As Short
        Dim Q_M As Double()
        Dim Element_Coord As Double(,)
        Dim FiUniforme As Double()
        Dim NumPrismi As Short
        Dim NumBielle As Short

        ' In the default mode each node has two equations (nGDL = 2 × nNodes), and KPM, T and Q_M
        ' are allocated. T is twice nGDL because it spans two plane elements. With
        ' FlagReissnerMindlin each node has one equation (nGDL = nNodes), and only KPS is
        ' allocated.
        Select Case SimulationState.ElementType
            Case 1
                nGDL = 6
                nNodes = 3
                Element_Coord = New Double(3, 2) {}
                If Not FlagReissnerMindlin Then
                    KPS = New Double(6, 6) {}
                    KPM = New Double(6, 6) {}
                    T = New Double(12, 12) {}
                    Q_M = New Double(6) {}
                Else
                    nGDL = 3
                    KPS = New Double(3, 3) {}
                End If
            Case 2
                nGDL = 12
                nNodes = 6
                Element_Coord = New Double(6, 2) {}
                If Not FlagReissnerMindlin Then
                    KPS = New Double(12, 12) {}
                    KPM = New Double(12, 12) {}
                    T = New Double(24, 24) {}
                    Q_M = New Double(12) {}
                Else
                    nGDL = 6
                    KPS = New Double(6, 6) {}
                End If
            Case 3
                nGDL = 8
                nNodes = 4
                Element_Coord = New Double(4, 2) {}
                If Not FlagReissnerMindlin Then
                    KPS = New Double(8, 8) {}
                    KPM = New Double(8, 8) {}
                    T = New Double(16, 16) {}
                    Q_M = New Double(8) {}
                Else
                    nGDL = 4
                    KPS = New Double(4, 4) {}
                End If
            Case 4
                nGDL = 16
                nNodes = 8
                Element_Coord = New Double(8, 2) {}
                If Not FlagReissnerMindlin Then
                    KPS = New Double(16, 16) {}
                    KPM = New Double(16, 16) {}
                    T = New Double(32, 32) {}
                    Q_M = New Double(16) {}
                Else
                    nGDL = 8
                    KPS = New Double(8, 8) {}
                End If
        End Select
        ' FiUniforme holds one value per node and is allocated once, then refilled element by
        ' element.
        FiUniforme = New Double(nNodes) {}

        ' MaxA first collects, for each equation, its skyline column height: the rows from the
        ' topmost coupled equation down to the diagonal. Starting at 0 lets ComputeColumnHeights
        ' keep running maxima.
        For i = 1 To NumDOF
            MaxA(i) = 0
        Next i

        ' The default mode keeps the interleaved K1/K2 layout. With FlagReissnerMindlin only K1 is
        ' used, and column i is node i. Nodes come from LocalElements(j), so C rows follow the
        ' local element number.
        For j = 1 To NumElements
            For i = 1 To nNodes
                If Not FlagReissnerMindlin Then
                    C(j, 2 * i - 1) = K1(ModelData.LocalElements(j).Nodes(i))
                    C(j, 2 * i) = K2(ModelData.LocalElements(j).Nodes(i))
                Else
                    C(j, i) = K1(ModelData.LocalElements(j).Nodes(i))
                End If
            Next i
            Call ComputeColumnHeights(MaxA, C, nGDL, j)
        Next j

        ' Plates are counted first only to size SimulationState.Matrix. The fill loop below and
        ' the scatter loop at the end use the running count as the row index, so all three must
        ' use the same filter: ModelType equal to StringTable entry 22963 and Stage ≤
        ' CurrentStage.
        NumPiastre = 0
        For j = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(j).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(j).Stage <= CurrentStage Then
                NumPiastre += 1
            End If
        Next j

        ' Each row holds the equations of two plane elements side by side, so its width is twice
        ' the element DOFs: 12, 24, 16 or 32. Types 2 to 4 reserve one extra row; filled rows
        ' start at 1.
        Select Case SimulationState.ElementType
            Case 1
                ReDim SimulationState.Matrix(NumPiastre, 12)
            Case 2
                ReDim SimulationState.Matrix(NumPiastre + 1, 24)
            Case 3
                ReDim SimulationState.Matrix(NumPiastre + 1, 16)
            Case 4
                ReDim SimulationState.Matrix(NumPiastre + 1, 32)
        End Select

        NumPiastre = 0
        For j = 1 To UBound(ModelData.BoltElementTypes)

            If ModelData.BoltElementTypes(j).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(j).Stage <= CurrentStage Then

                NumPiastre += 1

                ' For type 1, columns 1 to 6 hold the K1/K2 pairs of PlaneElement(1)'s three nodes
                ' and columns 7 to 12 those of PlaneElement(2). Each global node is mapped to its
                ' local number through NodeNums(...).LocalName before K1 and K2 are read. The
                ' column heights then widen the skyline so the coupling between the two elements
                ' fits.
                If SimulationState.ElementType = 1 Then

                    SimulationState.Matrix(NumPiastre, 1) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 2) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 3) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 4) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 5) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 6) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)

                    SimulationState.Matrix(NumPiastre, 7) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 8) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 9) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 10) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 11) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 12) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)

                    Call ComputeColumnHeights(MaxA, SimulationState.Matrix, 12, NumPiastre)
                End If

                ' Type 2 uses the same layout with six nodes per element, giving columns 1 to 12
                ' and 13 to 24.
                If SimulationState.ElementType = 2 Then

                    SimulationState.Matrix(NumPiastre, 1) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 2) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 3) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 4) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 5) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 6) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 7) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 8) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 9) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 10) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 11) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(6)).LocalName)
                    SimulationState.Matrix(NumPiastre, 12) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(6)).LocalName)

                    SimulationState.Matrix(NumPiastre, 13) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 14) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 15) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 16) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 17) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 18) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 19) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 20) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 21) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 22) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 23) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(6)).LocalName)
                    SimulationState.Matrix(NumPiastre, 24) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(6)).LocalName)

                    Call ComputeColumnHeights(MaxA, SimulationState.Matrix, 24, NumPiastre)
                End If

                ' Type 3 uses four nodes per element, giving columns 1 to 8 and 9 to 16.
                If SimulationState.ElementType = 3 Then
                    SimulationState.Matrix(NumPiastre, 1) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 2) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 3) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 4) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 5) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 6) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 7) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 8) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(4)).LocalName)

                    SimulationState.Matrix(NumPiastre, 9) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 10) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 11) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 12) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 13) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 14) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 15) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 16) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(4)).LocalName)

                    Call ComputeColumnHeights(MaxA, SimulationState.Matrix, 16, NumPiastre)
                End If

                ' Type 4 uses eight nodes per element, giving columns 1 to 16 and 17 to 32.
                If SimulationState.ElementType = 4 Then

                    SimulationState.Matrix(NumPiastre, 1) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 2) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 3) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 4) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 5) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 6) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 7) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 8) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 9) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 10) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 11) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(6)).LocalName)
                    SimulationState.Matrix(NumPiastre, 12) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(6)).LocalName)
                    SimulationState.Matrix(NumPiastre, 13) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(7)).LocalName)
                    SimulationState.Matrix(NumPiastre, 14) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(7)).LocalName)
                    SimulationState.Matrix(NumPiastre, 15) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(8)).LocalName)
                    SimulationState.Matrix(NumPiastre, 16) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(1)).Nodes(8)).LocalName)

                    SimulationState.Matrix(NumPiastre, 17) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 18) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(1)).LocalName)
                    SimulationState.Matrix(NumPiastre, 19) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 20) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(2)).LocalName)
                    SimulationState.Matrix(NumPiastre, 21) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 22) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(3)).LocalName)
                    SimulationState.Matrix(NumPiastre, 23) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 24) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(4)).LocalName)
                    SimulationState.Matrix(NumPiastre, 25) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 26) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(5)).LocalName)
                    SimulationState.Matrix(NumPiastre, 27) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(6)).LocalName)
                    SimulationState.Matrix(NumPiastre, 28) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(6)).LocalName)
                    SimulationState.Matrix(NumPiastre, 29) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(7)).LocalName)
                    SimulationState.Matrix(NumPiastre, 30) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(7)).LocalName)
                    SimulationState.Matrix(NumPiastre, 31) = K1(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(8)).LocalName)
                    SimulationState.Matrix(NumPiastre, 32) = K2(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(j).PlaneElement(2)).Nodes(8)).LocalName)

                    Call ComputeColumnHeights(MaxA, SimulationState.Matrix, 32, NumPiastre)
                End If
            End If
        Next j

        'PRISMI
        NumPrismi = 0
        ' Active geosynthetics are counted to size Backup with four columns: K1 and K2 of each of
        ' the two end nodes. ReDim drops earlier contents, so Backup describes only the current
        ' stage.
        For j = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(j).Stage <= CurrentStage Then NumPrismi += 1
        Next j
        ReDim SimulationState.Backup(NumPrismi, 4)

        NumPrismi = 0
        For j = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(j).Stage <= CurrentStage Then
                NumPrismi += 1
                For i = 1 To 2
                    ' The If treats the integer equation number as a Boolean, so a non-zero number
                    ' is copied and 0 stays 0. The stored value is the same as a direct copy.
                    If K1(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(j).Nodes(i)).LocalName) Then
                        SimulationState.Backup(NumPrismi, 2 * i - 1) = K1(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(j).Nodes(i)).LocalName)
                    Else
                        SimulationState.Backup(NumPrismi, 2 * i - 1) = 0
                    End If
                    If K2(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(j).Nodes(i)).LocalName) Then
                        SimulationState.Backup(NumPrismi, 2 * i) = K2(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(j).Nodes(i)).LocalName)
                    Else
                        SimulationState.Backup(NumPrismi, 2 * i) = 0
                    End If
                Next i
                Call ComputeColumnHeights(MaxA, SimulationState.Backup, 4, NumPrismi)
            End If
        Next j

        'BIELLE
        NumBielle = 0
        ' Liners carry three equations per end node, from SimulationState.Ids, Lows and Highs,
        ' giving six columns per Reserve row. Those tables are indexed directly by LNodes(i),
        ' without the NodeNums mapping.
        For j = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(j).Stage <= CurrentStage Then NumBielle += 1
        Next j
        ReDim SimulationState.Reserve(NumBielle, 6)

        NumBielle = 0
        For j = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(j).Stage <= CurrentStage Then
                NumBielle += 1
                For i = 1 To 2
                    SimulationState.Reserve(NumBielle, 3 * i - 2) = SimulationState.Ids(ModelData.LinerElementTypes(j).LNodes(i))
                    SimulationState.Reserve(NumBielle, 3 * i - 1) = SimulationState.Lows(ModelData.LinerElementTypes(j).LNodes(i))
                    SimulationState.Reserve(NumBielle, 3 * i) = SimulationState.Highs(ModelData.LinerElementTypes(j).LNodes(i))
                Next i
                Call ComputeColumnHeights(MaxA, SimulationState.Reserve, 6, NumBielle)
            End If
        Next j

        ' The prefix sum turns heights into the 1-based position of each diagonal in KT: heights
        ' 1, 2, 3 become 1, 3, 6, and KT needs 6 entries. Every height, including those of plates,
        ' geosynthetics and liners, must be recorded before this step. A coupling added later
        ' would scatter outside its column.
        For i = 2 To NumDOF
            MaxA(i) = MaxA(i) + MaxA(i - 1)
        Next i
        NumDOF_Totali = MaxA(NumDOF)
        ' ReDim replaces KT with a fresh array of NumDOF_Totali + 1 entries. The skyline positions
        ' start at 1.
        ReDim KT(NumDOF_Totali)
        For i = 1 To NumDOF_Totali
            KT(i) = 0
        Next i

        Call FrmAnalysisEventManager.RaiseProgressBar1MaxChanged(NumElements)
        ' Coordinates and element matrices are taken for the element's GlobalName, while
        ' connectivity row j of C follows the local number j.
        For j = 1 To NumElements
            Call FrmAnalysisEventManager.RaiseProgressBar1ValChanged(j)

            For i = 1 To nNodes
                Element_Coord(i, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).Nodes(i)).x
                Element_Coord(i, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).Nodes(i)).Y
            Next i

            'Calcolo della matrice elementare KP
            If Not FlagReissnerMindlin Then
                ' In the default mode, the material stiffness from ProcessElementMaterial and the
                ' bolt contribution from BoltSegmentSolver.AssembleGlobal are summed into KPS
                ' before scattering.
                Call FiniteElementKernels.ProcessElementMaterial(SimulationState.ElementType, IndMKT, ModelData.LocalElements(j).GlobalName, Material, Element_Coord, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).MaterialType), SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).MaterialType), KPS)
                Call BoltSegmentSolver.AssembleGlobal(ModelData.LocalElements(j).GlobalName, KPM, CurrentStage)
                Call AddMatrixBlock(nGDL, KPS, KPM)
            Else
                ' In Reissner-Mindlin mode the element matrix comes from ElementMatrixBuilder with
                ' method index 1 and has nGDL = nNodes rows.
                IndMetodo = 1
                Call ElementMatrixBuilder.BuildElementMatrices(SimulationState.ElementType, IndMKT, ModelData.LocalElements(j).GlobalName, Element_Coord, KPS, IndMetodo)
            End If
            ' The element matrix enters the skyline through row j of C and the diagonal positions
            ' now held in MaxA.
            Call ScatterElementVector(KT, KPS, C, MaxA, nGDL, j)

            ' Self-weight is not applied in stage 1 when GeoStaticStress is 2. The region flag is compared
            ' after UCase, so the match ignores case.
            If Not (SimulationState.GeoStaticStress = 2 And CurrentStage = 1) Then
                ' The gravity flag is read per stage and per element region. Here
                ' IntegrateStiffnessMatrix gets CurrentStage as its last argument, where
                ' AnalysisState passes NumNodesForGDL.
                If UCase(ModelData.GravitationalLoads(CurrentStage).Region(ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).RegionType)) = StringTable.a(23722) And Not FlagReissnerMindlin Then
                    Call FiniteElementKernels.IntegrateStiffnessMatrix(IndMKT, Element_Coord, Q_M, CurrentStage)
                    For i = 1 To nGDL
                        Local_DOF = C(j, i)
                        If Local_DOF <> 0 Then
                            Q(Local_DOF) = Q(Local_DOF) - Q_M(i) * SimulationState.MaterialProperties(4, ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).MaterialType) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).MaterialType)
                        End If
                    Next i
                End If
            End If

            'Calcolo delle azioni distribuite (vettore Q_M)
            If SimulationState.PorePressureEffect Then
                ' WaterStrategy 1 folds the nodal values into Q, scaled by material entry 3. WaterStrategy 2
                ' passes them to AssembleBodyLoads together with Ms, which is handed on as given
                ' and is Nothing when the caller omits it.
                Select Case ResultBuffers.WaterStrategy
                    Case 1
                        If ResultBuffers.WaterInfluence = 2 Then
                            For i = 1 To nNodes
                                ' Table rows are the node number plus 1. Displacements2 uses column 4 ×
                                ' CurrentStage - 1, so stage 2 reads column 7, and GroundWaterTable2 uses
                                ' column CurrentStage.
                                FiUniforme(i) = NumericConverter.ObjectToDouble(ModelData.Displacements2(ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).Nodes(i) + 1, 4 * CurrentStage - 1))
                            Next i
                        ElseIf ResultBuffers.WaterInfluence = 1 Then
                            For i = 1 To nNodes
                                FiUniforme(i) = NumericConverter.ObjectToDouble(ModelData.GroundWaterTable2(ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).Nodes(i) + 1, CurrentStage))
                            Next i
                        End If
                        ' IntegrateElementResiduals turns the nodal values in FiUniforme into one
                        ' entry per element DOF in Q_M. Those entries then go through C, and
                        ' equations numbered 0 are skipped.
                        Call FiniteElementKernels.IntegrateElementResiduals(IndMKT, Element_Coord, FiUniforme, Q_M)
                        For i = 1 To nGDL
                            Local_DOF = C(j, i)
                            If Local_DOF <> 0 Then
                                Q(Local_DOF) = Q(Local_DOF) - Q_M(i) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).MaterialType)
                            End If
                        Next i

                    Case 2
                        If ResultBuffers.WaterInfluence = 2 Then
                            For i = 1 To nNodes
                                FiUniforme(i) = NumericConverter.ObjectToDouble(ModelData.Displacements2(ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).Nodes(i) + 1, 4 * CurrentStage - 1))
                            Next i
                        ElseIf ResultBuffers.WaterInfluence = 1 Then
                            For i = 1 To nNodes
                                FiUniforme(i) = NumericConverter.ObjectToDouble(ModelData.GroundWaterTable2(ModelData.ElementTypes(ModelData.LocalElements(j).GlobalName).Nodes(i) + 1, CurrentStage))
                            Next i
                        End If
                        ' This branch adds nothing to Q; only AssembleBodyLoads receives the nodal
                        ' values.
                        Call FiniteElementKernels.AssembleBodyLoads(IndMKT, FiUniforme, Ms, ModelData.LocalElements(j).GlobalName)
                End Select
            End If
        Next j

        ' Plates, geosynthetics and liners are scattered only in the default mode. Each uses the
        ' connectivity table filled above, so its counter restarts at 0 and follows the same Stage
        ' filter to land on the matching row.
        If Not FlagReissnerMindlin Then
            NumPiastreAttive = 0
            For j = 1 To UBound(ModelData.BoltElementTypes)
                If ModelData.BoltElementTypes(j).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(j).Stage <= CurrentStage Then
                    NumPiastreAttive += 1
                    ' Every variant builds T with ElementGeometry.ComputeProperties. T is reused from
                    ' plate to plate.
                    Select Case SimulationState.ElementType
                        Case 1
                            Call ElementGeometry.ComputeProperties(T, j)
                            ' Row NumPiastreAttive of Matrix was filled earlier for this same
                            ' plate, because both loops count with the same filter.
                            Call ScatterElementVector(KT, T, SimulationState.Matrix, MaxA, 12, NumPiastreAttive)
                        Case 2
                            Call ElementGeometry.ComputeProperties(T, j)
                            Call ScatterElementVector(KT, T, SimulationState.Matrix, MaxA, 24, NumPiastreAttive)
                        Case 3
                            Call ElementGeometry.ComputeProperties(T, j)
                            Call ScatterElementVector(KT, T, SimulationState.Matrix, MaxA, 16, NumPiastreAttive)
                        Case 4
                            Call ElementGeometry.ComputeProperties(T, j)
                            Call ScatterElementVector(KT, T, SimulationState.Matrix, MaxA, 32, NumPiastreAttive)
                    End Select
                End If
            Next j

            NumPrismi = 0
            For j = 1 To UBound(ModelData.GeosyntheticElementTypes)
                If ModelData.GeosyntheticElementTypes(j).Stage <= CurrentStage Then
                    NumPrismi += 1
                    ' TPrismi is a new zeroed 4 × 4 array for each geosynthetic.
                    ' BoltSegmentSolver.AssembleBarElement fills it for entry j, and it is
                    ' scattered with Backup row NumPrismi.
                    TPrismi = New Double(4, 4) {}
                    Call BoltSegmentSolver.AssembleBarElement(TPrismi, j)
                    Call ScatterElementVector(KT, TPrismi, SimulationState.Backup, MaxA, 4, NumPrismi)
                End If
            Next j

            NumBielle = 0
            For j = 1 To UBound(ModelData.LinerElementTypes)
                If ModelData.LinerElementTypes(j).Stage <= CurrentStage Then
                    NumBielle += 1
                    ' TBielle is a new zeroed 6 × 6 array for each liner, built by
                    ' BuildLocalMatrix and scattered with Reserve row NumBielle, three equations
                    ' per end node.
                    TBielle = New Double(6, 6) {}
                    Call BoltSegmentSolver.BuildLocalMatrix(j, TBielle)
                    Call ScatterElementVector(KT, TBielle, SimulationState.Reserve, MaxA, 6, NumBielle)
                End If
            Next j
        End If
    End Sub

#End Region

#Region "FUNZIONI/SUBROUTINES SPECIALI"
    ''' <summary>
    ''' Records skyline column heights for connectivity row NumElement of C, across NumGDL columns.
    ''' For each non-zero equation, the height is one plus its distance to the smallest non-zero
    ''' equation in the row, and at least 1 for the diagonal. MaxA keeps the largest height seen for
    ''' that equation over all calls. For example, equations 3, 7 and 8 give heights 1, 5 and 6.
    ''' Zero entries are skipped as rows and as columns, so an all-zero row changes nothing.
    ''' </summary>
    Public Sub ComputeColumnHeights(ByRef MaxA As Integer(), ByRef C As Integer(,), ByRef NumGDL As Integer, ByRef NumElement As Integer)
        Dim i As Short
        Dim j As Short
        Dim Row As Integer
        Dim Height As Integer
        Dim Diff As Integer

        For i = 1 To NumGDL
            Height = 1
            If C(NumElement, i) <> 0 Then
                For j = 1 To NumGDL
                    If C(NumElement, j) <> 0 Then
                        Diff = C(NumElement, i) - C(NumElement, j) + 1
                        If Diff > Height Then Height = Diff
                    End If
                Next j
                Row = C(NumElement, i)
                If Height > MaxA(Row) Then MaxA(Row) = Height
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Adds the stiffness of springs active at CurrentStage to the skyline diagonals KT(MaxA(eq));
    ''' both stage bounds are inclusive. For example, a spring with StageStart 2 and StageEnd 3 acts
    ''' in stages 2 and 3 only. The node's global name is mapped through NodeNums before K1 and K2.
    ''' MaxA must already hold the prefix-summed positions from AssembleGlobalSystem, not raw
    ''' heights.
    ''' </summary>
    Public Sub ApplyStageForces(ByRef NumSprings As Short, ByRef MaxA As Integer(), ByRef KT As Double(), ByRef K1 As Integer(), ByRef K2 As Integer(), ByRef CurrentStage As Short)
        Dim i As Short
        Dim Node As Short
        Dim Kx As Double
        Dim Ky As Double

        For i = 1 To NumSprings
            If ModelData.Springs(i).StageStart <= CurrentStage And ModelData.Springs(i).StageEnd >= CurrentStage Then
                Node = ModelData.Springs(i).Name
                Kx = ModelData.Springs(i).x
                Ky = ModelData.Springs(i).Y
                KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) = KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) + Kx
                KT(MaxA(K2(ModelData.NodeNums(Node).LocalName))) = KT(MaxA(K2(ModelData.NodeNums(Node).LocalName))) + Ky
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Skyline form of the penalty method for prescribed displacements active at CurrentStage. A
    ''' component is constrained unless its text equals StringTable entry 24232. The diagonal at
    ''' KT(MaxA(eq)) gets 1e20, and Q gets the raised diagonal times the value. For example, a value
    ''' of 0 adds 1e20 to the diagonal and nothing to Q, which pins that equation at zero.
    ''' </summary>
    Public Sub ApplyPointLoads(ByRef NumPrescribed As Integer, ByRef MaxA As Integer(), ByRef KT As Double(), ByRef K1 As Integer(), ByRef K2 As Integer(), ByRef Q As Double(), ByRef CurrentStage As Integer)
        Dim i As Short
        Dim Node As Short
        Dim Ux As Double
        Dim Uy As Double

        For i = 1 To NumPrescribed
            If ModelData.PrescribedDisplacements(i).StageStart <= CurrentStage And ModelData.PrescribedDisplacements(i).StageEnd >= CurrentStage Then
                Node = ModelData.PrescribedDisplacements(i).Name
                If ModelData.PrescribedDisplacements(i).X <> StringTable.a(24232) Then
                    KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) = KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) + 1.0E+20
                    Ux = CDbl(ModelData.PrescribedDisplacements(i).X)
                    Q(K1(ModelData.NodeNums(Node).LocalName)) = Q(K1(ModelData.NodeNums(Node).LocalName)) + KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) * Ux
                End If
                If ModelData.PrescribedDisplacements(i).Y <> StringTable.a(24232) Then
                    KT(MaxA(K2(ModelData.NodeNums(Node).LocalName))) = KT(MaxA(K2(ModelData.NodeNums(Node).LocalName))) + 1.0E+20
                    Uy = CDbl(ModelData.PrescribedDisplacements(i).Y)
                    Q(K2(ModelData.NodeNums(Node).LocalName)) = Q(K2(ModelData.NodeNums(Node).LocalName)) + KT(MaxA(K2(ModelData.NodeNums(Node).LocalName))) * Uy
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Adds KB into KA entry by entry over rows and columns 1 to NumGDL, changing KA in place.
    ''' Entries at index 0 or beyond NumGDL are left as they are.
    ''' </summary>
    Public Sub AddMatrixBlock(ByRef NumGDL As Integer, ByRef KA As Double(,), ByRef KB As Double(,))
        Dim i As Short
        Dim j As Short

        For i = 1 To NumGDL
            For j = 1 To NumGDL
                KA(i, j) = KA(i, j) + KB(i, j)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Computes R = A·V over NumRows × NumCols, from index 1. R(i) is rewritten after every term,
    ''' so it holds the full row sum once the inner loop ends. With NumCols below 1, R is not
    ''' written. A NaN in V raises ArgumentException with StringTable entry 22874 as soon as the
    ''' first row reaches it, which can leave R(1) holding a partial sum.
    ''' </summary>
    Public Sub MultiplyMatrixVector(ByRef A As Double(,), ByRef V As Double(), ByRef NumRows As Short, ByRef NumCols As Short, ByRef R As Double())
        Dim i As Short
        Dim j As Short
        Dim Sum As Double

        For i = 1 To NumRows
            Sum = 0
            For j = 1 To NumCols
                If Double.IsNaN(V(j)) Then Throw New ArgumentException(StringTable.a(22874))
                Sum += A(i, j) * V(j)
                R(i) = Sum
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Adds element matrix KE into skyline KT through connectivity row NumElement of C. An entry is
    ''' added only when both equations are non-zero and the partner equation is not above Row.
    ''' Equation Row's column has its diagonal at MaxA(Row), and the entry Diff rows above sits at
    ''' MaxA(Row) − Diff. For example, MaxA(7) = 20 with partner equation 3 gives Diff 4 and
    ''' position 16. MaxA must be prefix-summed, with heights of at least Diff + 1, which
    ''' ComputeColumnHeights ensures for the same row.
    ''' </summary>
    Public Sub ScatterElementVector(ByRef KT As Double(), ByRef KE As Double(,), ByRef C As Integer(,), ByRef MaxA As Integer(), ByRef NumGDL As Integer, ByRef NumElement As Integer)
        Dim i As Short
        Dim j As Short
        Dim Row As Integer
        Dim Diff As Integer
        Dim Pos As Integer

        For i = 1 To NumGDL
            Row = C(NumElement, i)
            If Row <> 0 Then
                For j = 1 To NumGDL
                    If C(NumElement, j) <> 0 Then
                        Diff = Row - C(NumElement, j)
                        If Diff >= 0 Then
                            Pos = MaxA(Row) - Diff
                            KT(Pos) = KT(Pos) + KE(i, j)
                        End If
                    End If
                Next j
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Applies fixed values active at CurrentStage by the same penalty scheme, on the node's K1
    ''' equation only after the NodeNums mapping. That equation gets 1e20 on its skyline diagonal,
    ''' and Q gets the raised diagonal times Val_Renamed. For example, Val_Renamed = 5 with a prior
    ''' diagonal d adds (d + 1e20)·5 to Q, so the solve returns about 5.
    ''' </summary>
    Public Sub AccumulateDistributedLoads(ByRef NumFixed As Integer, ByRef MaxA As Integer(), ByRef KT As Double(), ByRef K1 As Integer(), ByRef Q As Double(), ByRef CurrentStage As Integer)
        Dim i As Short
        Dim Node As Short
        Dim Valore As Double

        For i = 1 To NumFixed
            If ModelData.FixedPotentials(i).StageStart <= CurrentStage And ModelData.FixedPotentials(i).StageEnd >= CurrentStage Then
                Node = ModelData.FixedPotentials(i).Name
                KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) = KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) + 1.0E+20
                Valore = ModelData.FixedPotentials(i).Val_Renamed
                Q(K1(ModelData.NodeNums(Node).LocalName)) = Q(K1(ModelData.NodeNums(Node).LocalName)) + KT(MaxA(K1(ModelData.NodeNums(Node).LocalName))) * Valore
            End If
        Next i
    End Sub
#End Region
End Module
