' Runs a staged nonlinear analysis. For each construction stage it renumbers the active nodes and
' degrees of freedom, assembles and factors a banded stiffness matrix, and applies the stage's
' loads in steps, iterating each step until the convergence check passes or the iteration limit is
' reached. Three helpers move solver vectors into per-node and per-liner arrays: CopyMappedValues
' overwrites them, AccumulateFlows adds a scaled copy to running totals, and FillIndexTable writes
' node totals into the stage's two columns of Displacements1. Initializer drives the whole run and
' records each step's load factor, iteration count, largest total and status in NonlinearReport. A
' step that uses up the iteration limit stops the analysis once that stage's results have been
' stored.
Imports DaltaBex.Strutture
Imports DaltaBex.Solver

Partial Module ElementMath
    ''' <summary>
    ''' Adds one solved increment into running totals. Node i owns slot 2i-1 (through Spost_N) and
    ''' slot 2i (through Spost_J), both looked up by the node's LocalName. A zero dof index leaves
    ''' that slot unchanged. For example, an N index whose increment value is 0.002 adds 0.2 to
    ''' char_res(2i-1), because translations are scaled by 100.
    ''' </summary>
    Public Sub AccumulateFlows(ByRef char_res() As Double, ByRef res_M_T() As Double, ByRef N_el As Integer, ByRef Spost_N As Integer(), ByRef Spost_J As Integer(), ByRef stadio As Integer, ByRef res_Rot(,) As Double, ByRef res_Tra(,) As Double)
        Dim k As Short
        Dim kt As Short

        For i = 1 To N_el
            If Spost_N(ModelData.NodeNums(i).LocalName) <> 0 Then
                char_res(2 * i - 1) = char_res(2 * i - 1) + res_M_T(Spost_N(ModelData.NodeNums(i).LocalName)) * 100.0#
            End If

            If Spost_J(ModelData.NodeNums(i).LocalName) <> 0 Then
                char_res(2 * i) = char_res(2 * i) + res_M_T(Spost_J(ModelData.NodeNums(i).LocalName)) * 100.0#
            End If
        Next i

        ' kt counts only the liners active by stage stadio, so it indexes Reserve rows in active
        ' order while k indexes the full liner list. For example, if liner 2 is not yet active,
        ' liner 3 reads Reserve row 2.
        kt = 0
        For k = 1 To UBound(ModelData.LinerElementTypes, 1)
            If ModelData.LinerElementTypes(k).Stage > stadio Then GoTo e_u
            kt = kt + 1

            ' Reserve columns 1, 2, 4 and 5 feed the four res_Tra entries scaled by 100, while
            ' columns 3 and 6 feed res_Rot without scaling.
            res_Tra(k, 1) = res_Tra(k, 1) + res_M_T(SimulationState.Reserve(kt, 1)) * 100.0#
            res_Tra(k, 2) = res_Tra(k, 2) + res_M_T(SimulationState.Reserve(kt, 2)) * 100.0#
            res_Tra(k, 3) = res_Tra(k, 3) + res_M_T(SimulationState.Reserve(kt, 4)) * 100.0#
            res_Tra(k, 4) = res_Tra(k, 4) + res_M_T(SimulationState.Reserve(kt, 5)) * 100.0#
            res_Rot(k, 1) = res_Rot(k, 1) + res_M_T(SimulationState.Reserve(kt, 3))
            res_Rot(k, 2) = res_Rot(k, 2) + res_M_T(SimulationState.Reserve(kt, 6))
e_u:
        Next k

    End Sub

    'INGRANAGGI: Crazione Array vettore char n da propagare su sub di scrittura risultati
    Public Sub CopyMappedValues(ByRef char_res() As Double, ByRef res_M_gen(,) As Double, ByRef res_M_T() As Double, ByRef N_el As Integer, ByRef Spost_N As Integer(), ByRef Spost_J As Integer(), ByRef stadio As Integer)
        ' Uses the same node and liner mapping as AccumulateFlows, but overwrites instead of
        ' adding and applies no scaling. Entries whose index is zero or out of range are not
        ' written, so they keep whatever the caller's arrays already held.
        Dim k As Short
        Dim kt As Short

        For i = 1 To N_el
            If Spost_N(ModelData.NodeNums(i).LocalName) <> 0 Then 'controllo che lo spostamento del nodo di "i" sia "in lista" per l'estrazione dei valori di char dallo spostamento e loro assegnazione al ".molla_N"
                ' Count is UBound+1 for this zero-based vector, so any index up to its last
                ' element passes. For example, a vector of length 11 accepts indices 1 to 10.
                If Spost_N(ModelData.NodeNums(i).LocalName) < Enumerable.Count(res_M_T) Then
                    char_res(2 * i - 1) = res_M_T(Spost_N(ModelData.NodeNums(i).LocalName))
                End If
            End If

            If Spost_J(ModelData.NodeNums(i).LocalName) <> 0 Then 'controllo che lo spostamento del nodo di "i" sia "in lista" per l'estrazione dei valori di char dallo spostamento e loro assegnazione al ".molla_J"
                If Spost_J(ModelData.NodeNums(i).LocalName) < Enumerable.Count(res_M_T) Then
                    char_res(2 * i) = res_M_T(Spost_J(ModelData.NodeNums(i).LocalName))
                End If
            End If
        Next i

        kt = 0
        ' Inactive liners are skipped entirely, so their res_M_gen rows keep their previous
        ' contents and kt stays aligned with Reserve's active-order rows.
        For k = 1 To UBound(ModelData.LinerElementTypes, 1)
            If ModelData.LinerElementTypes(k).Stage > stadio Then GoTo e_u
            kt = kt + 1

            For z = 1 To 6
                ' Each of the six components is checked on its own, so one out-of-range Reserve
                ' index drops only that component.
                If SimulationState.Reserve(kt, z) < Enumerable.Count(res_M_T) Then
                    res_M_gen(k, z) = res_M_T(SimulationState.Reserve(kt, z))
                End If
            Next z
e_u:
        Next k

    End Sub

    ''' <summary>
    ''' Writes node values into Displacements1 for one load set. Row i+1 holds node i, with column 0
    ''' its number and columns 2*cariche-1 and 2*cariche its two components. For example, cariche 2
    ''' puts node 5 in row 6, columns 3 and 4. Row 0 is never written, and the table must already be
    ''' large enough.
    ''' </summary>
    Public Sub FillIndexTable(ByRef indice_stato As Integer, ByRef Spost_N As Integer(), ByRef Spost_J As Integer(), ByRef [char]() As Double, ByRef cariche As Integer)
        Dim i As Integer

        For i = 1 To indice_stato
            ModelData.Displacements1(i + 1, 0) = i
            ModelData.Displacements1(i + 1, (1 + (2 * cariche) - 2)) = [char](2 * i - 1)
            ModelData.Displacements1(i + 1, (2 + (2 * cariche) - 2)) = [char](2 * i)
        Next i

    End Sub

    ''' <summary>
    ''' Runs every stage in order. N_passi sets the step count of the StageStart stage under
    ''' AnalysisStrategy 2, Toll goes to the convergence check, and N_iter_max caps the iterations
    ''' of each step. Reaching that cap ends the run after the current stage's results are stored.
    ''' </summary>
    Public Sub Initializer(ByRef N_passi As Integer, ByRef Toll As Single, ByRef N_iter_max As Integer)
        Dim maxValue As Double
        Dim linerForces(,) As Double
        Dim geoForces(,) As Double
        Dim segmentForces(,) As Double
        Dim boltForces(,) As Double
        Dim nodalValues() As Double
        Dim linerResults(,) As Double
        Dim linerDisp(,) As Double
        Dim segmentForcesPrev(,) As Double
        Dim boltForcesPrev(,) As Double
        Dim geoForcesPrev(,) As Double
        Dim stressState(,,) As Double
        Dim stressPrev(,,) As Double
        Dim plasticState(,) As Double
        Dim continueStages As Boolean
        Dim stepCount As Short
        Dim stageIndex As Short
        Dim activeElementCount As Integer
        Dim activeNodeCount As Integer
        Dim initialLoads() As Double
        Dim i As Integer
        Dim j As Short
        Dim dofCount As Integer
        Dim Spost_N() As Integer
        Dim Spost_J() As Integer
        Dim residual() As Double
        Dim increment() As Double
        Dim stageIncrement() As Double
        Dim stageIncrementSoFar() As Double
        Dim stressIncrement(,,) As Double
        Dim stiffness() As Double
        Dim columnHeights() As Integer
        Dim elementDofs(,) As Integer
        Dim gaussPoints As Short
        Dim converged As Short
        Dim iteration As Short
        Dim previousIncrement() As Double
        Dim nodalTotals() As Double
        Dim stepFactor As Double
        Dim loadFactor As Double
        Dim convergenceError As Double
        Dim stepIndex As Short
        Dim exponent As Single
        Dim pointLoads() As Double
        Dim boltCount As Short
        Dim linerLoads(,) As Double
        Dim extraDofs As Short
        Dim linerNode As Short

        ' ElementType fixes Gauss points and element dof width: 1 gives 1 and 6, 2 gives 3 and 12, 3
        ' gives 4 and 8, 4 gives 4 and 16. Any other value leaves these arrays unallocated and
        ' gaussPoints 0.
        Select Case SimulationState.ElementType
            Case 1
                gaussPoints = 1
                ReDim stressState(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim stressPrev(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim plasticState(SimulationState.NumberOfElements, gaussPoints)
                ReDim elementDofs(SimulationState.NumberOfElements, 6)
            Case 2
                gaussPoints = 3
                ReDim stressState(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim stressPrev(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim plasticState(SimulationState.NumberOfElements, gaussPoints)
                ReDim elementDofs(SimulationState.NumberOfElements, 12)
            Case 3
                gaussPoints = 4
                ReDim stressState(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim stressPrev(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim plasticState(SimulationState.NumberOfElements, gaussPoints)
                ReDim elementDofs(SimulationState.NumberOfElements, 8)
            Case 4
                gaussPoints = 4
                ReDim stressState(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim stressPrev(4, SimulationState.NumberOfElements, gaussPoints)
                ReDim plasticState(SimulationState.NumberOfElements, gaussPoints)
                ReDim elementDofs(SimulationState.NumberOfElements, 16)
        End Select

        ' Two dofs per node over all nodes gives the size of the model-wide totals. The per-stage
        ' dofCount is recomputed below from the active nodes only.
        dofCount = 2 * SimulationState.NumberOfNodes
        ReDim nodalTotals(dofCount)
        FiniteElementKernels.ClearVector(nodalTotals, dofCount)
        ReDim nodalValues(dofCount)
        FiniteElementKernels.ClearVector(nodalValues, dofCount)

        ' UBound needs an allocated array, so this loop requires ElementType 1 to 4 from the
        ' Select above.
        For i = 1 To UBound(plasticState, 1)
            For j = 1 To UBound(plasticState, 2)
                plasticState(i, j) = 0.0#
            Next j
        Next i

        FiniteElementKernels.AssembleElementMatrices(stressState, stressPrev, gaussPoints, SimulationState.NumberOfElements)

        ReDim linerForces(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1)
            For j = 1 To 6
                linerForces(i, j) = 0.0#
            Next j
        Next i

        ' Both bolt arrays are sized for every bolt record, but only the first boltCount rows are
        ' cleared in the loop below.
        ReDim boltForces(UBound(ModelData.BoltElementTypes, 1), 2)
        ReDim boltForcesPrev(UBound(ModelData.BoltElementTypes, 1), 2)
        boltCount = 0
        ' Only anchored bolts are counted, and they are packed from row 1 in order.
        For i = 1 To UBound(ModelData.BoltElementTypes, 1)
            If ModelData.BoltElementTypes(i).ModelType = StringTable.a(22637) Then
                boltCount = boltCount + 1
                For j = 1 To 2
                    boltForces(boltCount, j) = 0.0#
                    boltForcesPrev(boltCount, j) = 0.0#
                Next j
            End If
        Next i

        ReDim geoForces(UBound(ModelData.GeosyntheticElementTypes, 1), 2)
        ReDim geoForcesPrev(UBound(ModelData.GeosyntheticElementTypes, 1), 2)
        For i = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
            For j = 1 To 2
                geoForces(i, j) = 0.0#
                geoForcesPrev(i, j) = 0.0#
            Next j
        Next i

        ReDim linerDisp(UBound(ModelData.LinerElementTypes, 1), 2)
        ReDim linerLoads(UBound(ModelData.LinerElementTypes, 1), 4)
        ReDim linerResults(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1)
            linerDisp(i, 1) = 0.0#
            linerDisp(i, 2) = 0.0#
            linerLoads(i, 1) = 0.0#
            linerLoads(i, 2) = 0.0#
            linerLoads(i, 3) = 0.0#
            linerLoads(i, 4) = 0.0#
        Next i

        ' Clearing these makes the first stage's ReDim Preserve allocate them fresh instead of
        ' keeping cells from an earlier run.
        ModelData.GaussStresses3 = Nothing
        ModelData.Displacements4 = Nothing
        continueStages = True

        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            BoltSegmentSolver.Initialize()
        Else
            ElementGeometry.Initialize()
        End If

        ' Every segment starts the run unyielded, whichever initializer ran above.
        For i = 1 To UBound(BoltSegmentSolver.Segments, 1)
            BoltSegmentSolver.Segments(i).Yielded = False
        Next i

        For stageIndex = 1 To UBound(ModelData.StagedTypes, 1)
            If stageIndex = 1 Then
                ' Segment force arrays are allocated only in stage 1, so their contents carry over
                ' into later stages.
                ReDim segmentForces(UBound(BoltSegmentSolver.Segments, 1), 6)
                ReDim segmentForcesPrev(UBound(BoltSegmentSolver.Segments, 1), 6)
                For i = 1 To UBound(BoltSegmentSolver.Segments, 1)
                    For j = 1 To 2
                        segmentForces(i, j) = 0.0#
                        segmentForcesPrev(i, j) = 0.0#
                    Next j
                Next i
            End If

            ' Tables keep earlier stages' columns, six columns per stage.
            ReDim Preserve ModelData.Displacements4(UBound(BoltSegmentSolver.Segments, 1) + 1, 6 * UBound(ModelData.StagedTypes, 1))
            ReDim Preserve ModelData.GaussStresses3(UBound(BoltSegmentSolver.Segments, 1) + 1, 6 * UBound(ModelData.StagedTypes, 1))
            ' A fresh NodeNums each stage keeps the previous stage's local numbering from carrying
            ' over into this one.
            ModelData.NodeNums = New NodeNum_Type(SimulationState.NumberOfNodes) {}

            ' Numbering, fixed-dof clearing, dof assignment and the global map run in this order.
            ' Each call uses the counts and Spost arrays produced by the one before it.
            ExcavationStageSolver.BuildLocalNumbering(stageIndex, activeNodeCount, activeElementCount)
            ReDim Spost_N(activeNodeCount)
            ReDim Spost_J(activeNodeCount)
            ReDim stressIncrement(4, gaussPoints, activeElementCount)
            dofCount = 2 * activeNodeCount
            ExcavationStageSolver.ClearFixedDisplacements(activeNodeCount, SimulationState.NumberOfFixedNodes, Spost_N, Spost_J, stageIndex)
            ExcavationStageSolver.AssignDofIndices(activeNodeCount, dofCount, Spost_N, Spost_J)
            ' Epoch keeps the node-only dof count, 2 per active node, before the liner dofs are
            ' added.
            SimulationState.Epoch = dofCount
            ExcavationStageSolver.BuildGlobalDofMap(SimulationState.Epoch, Spost_N, Spost_J)
            extraDofs = 0

            ' Each liner node is counted once, against the first active liner element that uses
            ' it. It adds 3 dofs if its global node is outside NodeTypes or has no local number,
            ' and 1 otherwise. For example, one shared node and one detached node add 4.
            For i = 1 To UBound(ModelData.NodeLinerTypes, 1)
                linerNode = CShort(ModelData.NodeLinerTypes(i).LocalNode)
                For j = 1 To UBound(ModelData.LinerElementTypes, 1)
                    If ModelData.LinerElementTypes(j).Stage <= stageIndex Then
                        If linerNode = ModelData.LinerElementTypes(j).LNodes(1) Or linerNode = ModelData.LinerElementTypes(j).LNodes(2) Then
                            If ModelData.NodeLinerTypes(i).GlobalNode > UBound(ModelData.NodeTypes, 1) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(i).GlobalNode).LocalName = 0 Then
                                extraDofs = extraDofs + 3
                            Else
                                extraDofs = extraDofs + 1
                            End If
                            Exit For
                        End If
                    End If
                Next j
            Next i

            ' Liner dofs follow the node dofs, and every work vector below is sized to this
            ' combined count.
            dofCount = dofCount + extraDofs
            ReDim residual(dofCount)
            ReDim initialLoads(dofCount)
            ReDim increment(dofCount)
            ReDim stageIncrement(dofCount)
            ReDim stageIncrementSoFar(dofCount)
            ReDim previousIncrement(dofCount)
            FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(N_iter_max)
            FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)

            ' Without NumberOfPrescribedDisplacements, pointLoads has a single element.
            If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
                ReDim pointLoads(dofCount)
                FiniteElementKernels.ClearVector(pointLoads, dofCount)
            Else
                ReDim pointLoads(0)
            End If

            FiniteElementKernels.ClearVector(residual, dofCount)
            FiniteElementKernels.ClearVector(previousIncrement, dofCount)
            ReDim columnHeights(dofCount)
            SimulationState.PlaneState = 3
            ' PlaneState is set to 3 before assembly and keeps that value for the later calls in
            ' this stage.
            StiffnessAssembler.AssembleGlobalSystem(gaussPoints, SimulationState.PlaneState, activeElementCount, dofCount, stiffness, columnHeights, residual, elementDofs, Spost_N, Spost_J, SimulationState.SteadyState, stageIndex, plasticState)
            ExcavationStageSolver.ApplyExcavationLoads(stageIndex, gaussPoints, SimulationState.PlaneState, Spost_N, Spost_J, stressState, residual)
            ' initialLoads takes a copy of residual after assembly and excavation loads. Each
            ' iteration then works from this copy while residual is reused.
            FiniteElementKernels.CopyVectorRange(residual, initialLoads, dofCount)
            ' Springs and point loads change the stiffness before factoring, so they are included
            ' in every solve of this stage.
            StiffnessAssembler.ApplyStageForces(SimulationState.NumberOfSprings, columnHeights, stiffness, Spost_N, Spost_J, stageIndex)
            If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
                StiffnessAssembler.ApplyPointLoads(SimulationState.NumberOfPrescribedDisplacements, columnHeights, stiffness, Spost_N, Spost_J, pointLoads, stageIndex)
            End If
            UBound(stiffness, 1)
            ' The matrix is factored once per stage. Every iteration below only calls the band
            ' solve on these factors.
            MatrixSolvers.FactorCholeskyBand(stiffness, columnHeights, dofCount)

            ' loadFactor restarts at 0 each stage, so the report shows each stage's own cumulative
            ' factor.
            loadFactor = 0.0#
            ' With AnalysisStrategy 6 every stage runs LoadIncrement steps. With AnalysisStrategy 2, stages before
            ' ResultBuffers.StageStart run LoadIncrement steps, that stage runs N_passi, and later stages
            ' run none. Any other AnalysisStrategy keeps the previous stage's count, or 0 on the first
            ' stage.
            If SimulationState.AnalysisStrategy = 6 Then
                stepCount = CShort(SimulationState.LoadIncrement)
            End If
            If SimulationState.AnalysisStrategy = 2 Then
                If stageIndex < ResultBuffers.StageStart Then
                    stepCount = CShort(SimulationState.LoadIncrement)
                End If
                If stageIndex = ResultBuffers.StageStart Then
                    stepCount = CShort(N_passi)
                End If
                If stageIndex > ResultBuffers.StageStart Then
                    stepCount = 0
                End If
            End If

            ' When stepCount is 0 no step runs, but the stage-end writes after the loop still run.
            For stepIndex = 1 To stepCount
                If stepIndex = 1 Then
                    ' With N_passi 0, the step progress bar gets a maximum of 1 instead of
                    ' stepCount.
                    If N_passi <> 0 Then
                        FrmAnalysisEventManager.RaiseProgressBar4MaxChanged(stepCount)
                    Else
                        FrmAnalysisEventManager.RaiseProgressBar4MaxChanged(1)
                    End If
                End If

                ' This condition always holds inside the loop, so every step computes a new
                ' stepFactor.
                If stepIndex >= 1 Then
                    ' With AdjustLoadFactor, each step after the first scales the previous stepFactor by
                    ' the square root of Slot over the previous step's iteration count. For
                    ' example, Slot 8 after a 2-iteration step doubles it. Otherwise the step is a
                    ' constant 1/LoadIncrement, so LoadIncrement 10 gives 0.1 per step.
                    If SimulationState.AdjustLoadFactor Then
                        exponent = 0.5!
                        If stepIndex > 1 Then
                            stepFactor = (SimulationState.Slot / iteration) ^ exponent * stepFactor
                        Else
                            stepFactor = 1 / SimulationState.LoadIncrement
                        End If
                    Else
                        stepFactor = 1 / SimulationState.LoadIncrement
                    End If
                    loadFactor = loadFactor + stepFactor
                    FrmAnalysisEventManager.RaiseProgressBar4ValChanged(stepIndex)
                    FrmAnalysisEventManager.RaiseLabel4TextChanged(StringTable.GetString(23788) & stageIndex & StringTable.GetString(23765) & stepIndex & StringTable.GetString(23737) & Math.Round(loadFactor, 4))
                End If

                ' Each step starts from a cleared residual and stress increment and reports the
                ' error from its own iterations.
                iteration = 0
                convergenceError = 0.0#
                FiniteElementKernels.ClearVector(residual, dofCount)
                ZeroTensor(stressIncrement, 4, gaussPoints, activeElementCount)

                Do
                    iteration = iteration + 1
                    FrmAnalysisEventManager.RaiseProgressBar3ValChanged(iteration)
                    FrmAnalysisEventManager.RaiseLabel3TextChanged(StringTable.GetString(23697) & iteration & StringTable.GetString(23693) & Math.Round(convergenceError, 7))
                    FiniteElementKernels.ClearVector(increment, dofCount)
                    ' The increment is rebuilt from scratch on every iteration, starting from
                    ' initialLoads and the current stepFactor.
                    IndexHelper(increment, initialLoads, dofCount, stepFactor)
                    AccumulateLoads(SimulationState.NumberOfLoads, SimulationState.NumberOfPrescribedDisplacements, Spost_N, Spost_J, increment, pointLoads, stepFactor, stageIndex)
                    ' And evaluates both sides, so StagedConstructionSeismic must have an entry
                    ' for stageIndex even when SeismicForceEvaluation is not 2.
                    If ResultBuffers.SeismicForceEvaluation = 2 And ModelData.StagedConstructionSeismic(stageIndex).Action = StringTable.a(22603) Then
                        AddStiffnessTerms(ResultBuffers.NumberOfModes, stageIndex, ResultBuffers.SeismicModalShape, Spost_N, Spost_J, increment, stepFactor)
                    End If
                    ApplyElementFluxes(SimulationState.NumberOfDistributedLoads, Spost_N, Spost_J, increment, stageIndex, stepFactor)
                    ' The residual carried from the previous iteration is added to the step loads
                    ' before the solve.
                    FiniteElementKernels.SumVectorsSkipNaN(increment, residual, increment, dofCount)
                    MatrixSolvers.SolveCholeskyBand(stiffness, increment, columnHeights, dofCount)
                    ' CheckConvergence compares this solution with previousIncrement using Toll
                    ' and sets converged and convergenceError.
                    CheckConvergence(increment, previousIncrement, dofCount, Toll, converged, convergenceError)
                    ' The first iteration is never accepted, so each step takes at least two
                    ' iterations unless N_iter_max is 1.
                    If iteration = 1 Then
                        converged = 0
                    End If
                    ' On the last pass the residual is cleared before ComputeStageForces receives
                    ' it.
                    If converged = 1 Or iteration = N_iter_max Then
                        FiniteElementKernels.ClearVector(residual, dofCount)
                    End If
                    SimulationState.Stage = 2
                    ' During iterations Stage is 2 and the previous-force arrays are passed. At
                    ' stage end Stage is 1 and Nothing is passed instead.
                    ' The yield checks see the stage's increment so far, as the end of the stage writes it.
                    FiniteElementKernels.SumVectorsSkipNaN(stageIncrement, increment, stageIncrementSoFar, dofCount)
                    CopyMappedValues(nodalValues, linerResults, stageIncrementSoFar, SimulationState.NumberOfNodes, Spost_N, Spost_J, stageIndex)
                    BoltSegmentSolver.BuildElementMatrices(stageIndex, nodalValues, segmentForces, SimulationState.Stage, segmentForcesPrev)
                    BoltSegmentSolver.AssembleElementMatrices(stageIndex, nodalValues, boltForces, SimulationState.Stage, boltForcesPrev)
                    BoltSegmentSolver.ComputeStageEndForces(UBound(ModelData.GeosyntheticElementTypes, 1), stageIndex, stageIncrementSoFar, geoForces, geoForcesPrev)
                    ComputeStageForces(stageIndex, increment, activeElementCount, elementDofs, stressState, stressPrev, converged, iteration, N_iter_max, residual, stressIncrement, plasticState, segmentForcesPrev, boltForcesPrev, geoForcesPrev)
                    ' Exit For leaves the step loop, not just the Do loop, so with GeoStaticStress 2 stage
                    ' 1 ends after its first iteration and skips AccumulateFlows and the table
                    ' row.
                    If SimulationState.GeoStaticStress = 2 And stageIndex = 1 Then
                        Exit For
                    End If
                Loop Until converged = 1 Or iteration = N_iter_max

                ' Only the final iteration's increment is added to the stage total. stageIncrement
                ' was zeroed by its ReDim at the start of the stage.
                FiniteElementKernels.SumVectorsSkipNaN(stageIncrement, increment, stageIncrement, dofCount)
                ' nodalTotals and the liner arrays get the same increment, with translations
                ' scaled by 100, so maxValue below reflects that scale.
                AccumulateFlows(nodalTotals, increment, SimulationState.NumberOfNodes, Spost_N, Spost_J, stageIndex, linerDisp, linerLoads)
                ' With ResetDisplacementsToZero, totals from stage 1 are discarded, so later stages start from
                ' zero.
                If SimulationState.ResetDisplacementsToZero And stageIndex = 1 Then
                    FiniteElementKernels.ClearVector(nodalTotals, 2 * SimulationState.NumberOfNodes)
                End If
                ' The largest absolute value is taken over all 2*NumberOfNodes totals, including
                ' nodes inactive in this stage.
                FindMaxAbsValue(nodalTotals, 2 * SimulationState.NumberOfNodes, maxValue)

                ' NonlinearReport grows to at least stepIndex+1 rows while keeping existing cells, and each
                ' stage takes its own four columns, as in AnalysisRunner. NonlinearReport must
                ' already be allocated before entry.
                Dim oldTable(,) As Object = ModelData.NonlinearReport
                ' The upper row bound is the larger of stepIndex and the old bound. For example,
                ' an old table with rows 0 to 2 at step 5 becomes rows 0 to 5, while a longer
                ' table keeps its size.
                Dim newTable(Math.Max(stepIndex, oldTable.GetLength(0) - 1), ModelData.NonlinearReport.GetLength(1) - 1) As Object
                For row As Integer = 0 To Math.Min(newTable.GetLength(0), oldTable.GetLength(0)) - 1
                    For col As Integer = 0 To Math.Min(newTable.GetLength(1), oldTable.GetLength(1)) - 1
                        newTable(row, col) = oldTable(row, col)
                    Next col
                Next row
                ModelData.NonlinearReport = newTable
                oldTable = Nothing

                ' Each stage owns four columns holding load factor, iteration count, maximum total
                ' and status. For example, stage 3 writes columns 8 to 11.
                Dim column As Integer = 4 * (stageIndex - 1)
                ModelData.NonlinearReport(stepIndex, 0 + column) = Math.Round(loadFactor, 4)
                ModelData.NonlinearReport(stepIndex, 2 + column) = Math.Round(maxValue, 6)
                ModelData.NonlinearReport(stepIndex, 1 + column) = iteration
                ' A step that reaches N_iter_max iterations gets the second status even if it
                ' converged on that last iteration.
                If iteration < N_iter_max Then
                    ModelData.NonlinearReport(stepIndex, 3 + column) = StringTable.a(22777)
                Else
                    ModelData.NonlinearReport(stepIndex, 3 + column) = StringTable.a(22780)
                    continueStages = False
                    ' continueStages was just set to False, so this always leaves the step loop.
                    ' The stage-end results below are still written.
                    If Not continueStages Then Exit For
                End If
            Next stepIndex

            ' At stage end the node and liner arrays are overwritten from the stage's total
            ' increment, not from the running nodal totals.
            CopyMappedValues(nodalValues, linerResults, stageIncrement, SimulationState.NumberOfNodes, Spost_N, Spost_J, stageIndex)
            ' Passing stageIndex as cariche puts stage s in columns 2s-1 and 2s of Displacements1.
            FillIndexTable(SimulationState.NumberOfNodes, Spost_N, Spost_J, nodalTotals, stageIndex)
            SimulationState.Stage = 1
            ' Stage 1 and Nothing replace the iteration values of 2 and the previous-force arrays
            ' for the stage-end calls.
            BoltSegmentSolver.BuildElementMatrices(stageIndex, nodalValues, segmentForces, SimulationState.Stage, Nothing)
            BoltSegmentSolver.AssembleElementMatrices(stageIndex, nodalValues, boltForces, SimulationState.Stage, Nothing)
            BoltSegmentSolver.StoreStageLoadResults(UBound(ModelData.LinerElementTypes, 1), nodalTotals, stageIndex, linerDisp, linerLoads, stageIncrement, linerForces)
            BoltSegmentSolver.StoreStageDisplacements(UBound(ModelData.GeosyntheticElementTypes, 1), nodalTotals, stageIndex, stageIncrement, geoForces)
            WriteElementStresses(SimulationState.ElementType, activeElementCount, gaussPoints, stressState, stressPrev, stageIndex)
            ElementAssembler.AssembleElements(SimulationState.PlaneState, SimulationState.NumberOfElements, stageIndex, 0)
            ' After a step that hit the iteration limit, the remaining stages are skipped once
            ' this stage's results are stored.
            If Not continueStages Then Exit For
        Next stageIndex

        ' These per-run work arrays are released. The shared ModelData tables keep the results.
        increment = Nothing
        pointLoads = Nothing
        residual = Nothing
        stressIncrement = Nothing
        stressState = Nothing
    End Sub

End Module
