' Runs one staged nonlinear analysis. It sizes the result arrays, numbers the nodes and degrees of
' freedom active in the current stage, adds extra liner DOFs, then assembles, loads and factors
' the global banded stiffness once. It then walks a sequence of load factors, using either fixed
' increments or a bracketing search. For each factor it repeats solve, convergence check and
' element state update until convergence or the iteration limit, and logs the step in
' NonlinearReport. The last step's displacements then go to the flow, liner, bolt, geosynthetic
' and element stress writers, each of which reads arrays filled by the routines before it.
Partial Module ElementMath
    ''' <summary>
    ''' stepCount caps the number of load steps and maxIterations caps the equilibrium passes per
    ''' step; tolerance goes to CheckConvergence, and initialFactor is the starting load factor only
    ''' when AdjustLoadFactor is off.
    ''' </summary>
    Public Sub RunSolver(ByRef stepCount As Integer, ByRef tolerance As Double, ByRef maxIterations As Integer, ByRef initialFactor As Double)
        Dim segmentForces(,) As Double, segmentForcesTotal(,) As Double
        Dim linerResults(,) As Double, geoForces(,) As Double, geoForcesTotal(,) As Double
        Dim boltForces(,) As Double, boltForcesTotal(,) As Double
        Dim linerDisplacements(,) As Double, linerLoads(,) As Double, linerStresses(,) As Double
        Dim upperFactor, factorStep, lowerFactor, currentFactor As Double
        Dim gaussStresses(,,) As Double, gaussStrains(,,) As Double, stageStresses(,,) As Double
        Dim elementState(,) As Double
        Dim elementDofs(,) As Integer
        Dim nodeMap() As Integer, dofMap() As Integer, columnPointers() As Integer
        Dim nodalValues() As Double, flows() As Double, stiffness() As Double
        Dim residual() As Double, displacements() As Double, loads() As Double, previousDisplacements() As Double
        Dim loadFactors() As Double
        Dim elementCount, nodeCount, dofCount As Integer
        Dim maxDisplacement, factorIncrement, errorNorm As Double
        Dim gaussCount, convergedFlag, iteration, extraDofs, localNode, currentStage, stepIndex, boltCount As Short
        Dim i As Integer, j As Short

        ' The element type fixes the Gauss points per element (1, 3, 4, 4) and the second bound of
        ' elementDofs (6, 12, 8, 16); any other value leaves these arrays unallocated.
        Select Case SimulationState.ElementType
            Case 1 : gaussCount = 1 : ReDim elementDofs(SimulationState.NumberOfElements, 6) : ReDim elementState(SimulationState.NumberOfElements, gaussCount) : ReDim gaussStresses(4, SimulationState.NumberOfElements, gaussCount) : ReDim gaussStrains(4, SimulationState.NumberOfElements, gaussCount)
            Case 2 : gaussCount = 3 : ReDim elementDofs(SimulationState.NumberOfElements, 12) : ReDim elementState(SimulationState.NumberOfElements, gaussCount) : ReDim gaussStresses(4, SimulationState.NumberOfElements, gaussCount) : ReDim gaussStrains(4, SimulationState.NumberOfElements, gaussCount)
            Case 3 : gaussCount = 4 : ReDim elementDofs(SimulationState.NumberOfElements, 8) : ReDim elementState(SimulationState.NumberOfElements, gaussCount) : ReDim gaussStresses(4, SimulationState.NumberOfElements, gaussCount) : ReDim gaussStrains(4, SimulationState.NumberOfElements, gaussCount)
            Case 4 : gaussCount = 4 : ReDim elementDofs(SimulationState.NumberOfElements, 16) : ReDim elementState(SimulationState.NumberOfElements, gaussCount) : ReDim gaussStresses(4, SimulationState.NumberOfElements, gaussCount) : ReDim gaussStrains(4, SimulationState.NumberOfElements, gaussCount)
        End Select

        ' This first count covers every model node at two DOFs each; it is recomputed later for
        ' only the nodes active in the stage.
        dofCount = 2 * SimulationState.NumberOfNodes
        ReDim flows(dofCount) : FiniteElementKernels.ClearVector(flows, dofCount)
        ReDim nodalValues(dofCount) : FiniteElementKernels.ClearVector(nodalValues, dofCount)
        FiniteElementKernels.AssembleElementMatrices(gaussStresses, gaussStrains, gaussCount, SimulationState.NumberOfElements)
        ' These arrays are used from index 1, so index 0 is left untouched.
        For i = 1 To UBound(elementState, 1)
            For j = 1 To UBound(elementState, 2) : elementState(i, j) = 0 : Next
        Next
        ReDim linerResults(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1) : For j = 1 To 6 : linerResults(i, j) = 0 : Next : Next
        ReDim boltForces(UBound(ModelData.BoltElementTypes, 1), 2), boltForcesTotal(UBound(ModelData.BoltElementTypes, 1), 2)
        boltCount = 0
        ' Only bolts whose ModelType matches the table entry are counted, and their rows are
        ' filled from row 1 up, so rows follow match order rather than bolt index.
        For i = 1 To UBound(ModelData.BoltElementTypes, 1)
            If ModelData.BoltElementTypes(i).ModelType = StringTable.a(22637) Then boltCount += 1 : For j = 1 To 2 : boltForces(boltCount, j) = 0 : boltForcesTotal(boltCount, j) = 0 : Next
        Next
        ReDim geoForces(UBound(ModelData.GeosyntheticElementTypes, 1), 2), geoForcesTotal(UBound(ModelData.GeosyntheticElementTypes, 1), 2)
        For i = 1 To UBound(ModelData.GeosyntheticElementTypes, 1) : For j = 1 To 2 : geoForces(i, j) = 0 : geoForcesTotal(i, j) = 0 : Next : Next
        ReDim linerLoads(UBound(ModelData.LinerElementTypes, 1), 2)
        ReDim linerStresses(UBound(ModelData.LinerElementTypes, 1), 4)
        ReDim linerDisplacements(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1) : linerLoads(i, 1) = 0 : linerLoads(i, 2) = 0 : linerStresses(i, 1) = 0 : linerStresses(i, 2) = 0 : linerStresses(i, 3) = 0 : linerStresses(i, 4) = 0 : Next
        ModelData.GaussStresses3 = Nothing : ModelData.Displacements4 = Nothing
        currentStage = ResultBuffers.StageStart
        ' Element types 1 and 2 initialize the bolt segment solver, and types 3 and 4 initialize
        ' the element geometry; the segment yield reset that follows runs in both cases.
        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            BoltSegmentSolver.Initialize()
        Else
            ElementGeometry.Initialize()
        End If
        For i = 1 To UBound(BoltSegmentSolver.Segments, 1) : BoltSegmentSolver.Segments(i).Yielded = False : Next

        ' The segment force arrays are allocated only in stage 1; in later stages they stay
        ' Nothing when handed to the segment routines.
        If currentStage = 1 Then
            ReDim segmentForces(UBound(BoltSegmentSolver.Segments, 1), 6), segmentForcesTotal(UBound(BoltSegmentSolver.Segments, 1), 6)
            For i = 1 To UBound(BoltSegmentSolver.Segments, 1) : For j = 1 To 2 : segmentForces(i, j) = 0 : segmentForcesTotal(i, j) = 0 : Next : Next
        End If
        ' Both object tables get Segments + 2 rows and 6 × StagedTypes + 1 columns; with 10
        ' segments and 3 staged types that gives rows 0 to 11 and columns 0 to 18.
        ModelData.Displacements4 = New Object(UBound(BoltSegmentSolver.Segments, 1) + 2 - 1, 6 * UBound(ModelData.StagedTypes, 1) + 1 - 1) {}
        ModelData.GaussStresses3 = New Object(UBound(BoltSegmentSolver.Segments, 1) + 2 - 1, 6 * UBound(ModelData.StagedTypes, 1) + 1 - 1) {}
        ModelData.NodeNums = New DaltaBex.Strutture.NodeNum_Type(SimulationState.NumberOfNodes) {}

        ' The stage's local numbering gives the active node and element counts, which size the
        ' maps and the stress buffer and give the base 2 × nodeCount DOFs.
        ExcavationStageSolver.BuildLocalNumbering(currentStage, nodeCount, elementCount)
        ReDim nodeMap(nodeCount)
        ReDim dofMap(nodeCount)
        ReDim stageStresses(4, gaussCount, elementCount)
        dofCount = 2 * nodeCount
        ExcavationStageSolver.ClearFixedDisplacements(nodeCount, SimulationState.NumberOfFixedNodes, nodeMap, dofMap, currentStage)
        ExcavationStageSolver.AssignDofIndices(nodeCount, dofCount, nodeMap, dofMap)
        ' Epoch holds the base DOF count before the liner DOFs are added, and this count is what
        ' BuildGlobalDofMap receives.
        SimulationState.Epoch = dofCount
        ExcavationStageSolver.BuildGlobalDofMap(SimulationState.Epoch, nodeMap, dofMap)
        extraDofs = 0
        ' Each liner node is counted once, at the first liner element active by this stage that
        ' has it as an end node. It adds 3 DOFs if its global node lies past the node table or has
        ' LocalName 0, else 1, so one unmapped and one mapped node add 4.
        For i = 1 To UBound(ModelData.NodeLinerTypes, 1)
            localNode = CShort(ModelData.NodeLinerTypes(i).LocalNode)
            For j = 1 To UBound(ModelData.LinerElementTypes, 1)
                If ModelData.LinerElementTypes(j).Stage <= currentStage Then
                    If localNode = ModelData.LinerElementTypes(j).LNodes(1) Or localNode = ModelData.LinerElementTypes(j).LNodes(2) Then
                        If ModelData.NodeLinerTypes(i).GlobalNode > UBound(ModelData.NodeTypes, 1) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(i).GlobalNode).LocalName = 0 Then
                            extraDofs += 3
                        Else
                            extraDofs += 1
                        End If
                        Exit For
                    End If
                End If
            Next
        Next
        dofCount += extraDofs

        ' The solver vectors are sized only after the liner DOFs are added; loadFactors keeps
        ' entry 0 as the starting factor, plus one entry per step.
        ReDim residual(dofCount), displacements(dofCount), loads(dofCount), previousDisplacements(dofCount)
        ReDim loadFactors(stepCount + 1)
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(maxIterations)
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)
        FiniteElementKernels.ClearVector(loads, dofCount)
        FiniteElementKernels.ClearVector(previousDisplacements, dofCount)
        ReDim columnPointers(dofCount)
        SimulationState.PlaneState = 3
        ' Assembly, the load terms, and the spring and prescribed-displacement changes to
        ' stiffness must all come before the factorization, because the iteration loop only solves
        ' with the factored matrix.
        StiffnessAssembler.AssembleGlobalSystem(gaussCount, SimulationState.PlaneState, elementCount, dofCount, stiffness, columnPointers, loads, elementDofs, nodeMap, dofMap, SimulationState.SteadyState, currentStage, elementState)
        ExcavationStageSolver.ApplyExcavationLoads(currentStage, gaussCount, SimulationState.PlaneState, nodeMap, dofMap, gaussStresses, loads)
        ExcavationStageSolver.AccumulateStageLoads(SimulationState.NumberOfLoads, nodeMap, dofMap, loads, currentStage)
        ' And evaluates both sides, so StagedConstructionSeismic needs an entry for currentStage
        ' even when SeismicForceEvaluation is not 2.
        If ResultBuffers.SeismicForceEvaluation = 2 And ModelData.StagedConstructionSeismic(currentStage).Action = StringTable.a(22603) Then
            ExcavationStageSolver.AssembleTractionForces(ResultBuffers.NumberOfModes, currentStage, ResultBuffers.SeismicModalShape, nodeMap, dofMap, loads)
        End If
        ExcavationStageSolver.AccumulateElementStresses(SimulationState.NumberOfDistributedLoads, nodeMap, dofMap, loads, currentStage)
        StiffnessAssembler.ApplyStageForces(SimulationState.NumberOfSprings, columnPointers, stiffness, nodeMap, dofMap, currentStage)
        If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
            StiffnessAssembler.ApplyPointLoads(SimulationState.NumberOfPrescribedDisplacements, columnPointers, stiffness, nodeMap, dofMap, loads, currentStage)
        End If
        ' The stiffness is factored once per call, and every load step and iteration reuses it.
        MatrixSolvers.FactorCholeskyBand(stiffness, columnPointers, dofCount)
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(Integer.MaxValue)

        ' Example: LoadIncrement = 4 gives increments of 0.25, so initialFactor 0.5 yields 0.5, 0.75, 1.0.
        ' With LoadIncrement = 0 the Double division gives infinity instead of throwing.
        factorIncrement = 1 / SimulationState.LoadIncrement
        If Not SimulationState.AdjustLoadFactor Then loadFactors(0) = initialFactor Else loadFactors(0) = SimulationState.Lift * 10
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar4MaxChanged(stepCount)
        ' Sets up the bracketing search: with Lift 0.05 the step is 0.5, the bracket starts at
        ' -0.5 to 0, and the current factor at 0.
        If SimulationState.AdjustLoadFactor Then
            factorStep = 10 * SimulationState.Lift
            lowerFactor = -factorStep
            upperFactor = 0
            currentFactor = 0
        End If
        For stepIndex = 1 To stepCount
            ' A Lift above 0.999 falls back to fixed increments from 10 × Lift. Otherwise the
            ' bracket moves on iteration, which still holds the previous step's final count, so a
            ' count equal to maxIterations marks that step as failed.
            If SimulationState.AdjustLoadFactor Then
                If SimulationState.Lift > 0.999 Then
                    If stepIndex > 1 Then
                        loadFactors(stepIndex) = loadFactors(stepIndex - 1) + factorIncrement
                    Else
                        loadFactors(stepIndex) = loadFactors(stepIndex - 1)
                    End If
                    currentFactor = loadFactors(stepIndex)
                ElseIf iteration <> maxIterations Then
                    If currentFactor - lowerFactor > 0.999 * factorStep Then
                        currentFactor = upperFactor + factorStep : lowerFactor = upperFactor : upperFactor = currentFactor
                    Else
                        lowerFactor = currentFactor : currentFactor = 0.5 * (lowerFactor + upperFactor)
                    End If
                ElseIf currentFactor - lowerFactor > 0.999 * factorStep Then
                    currentFactor = 0.5 * (lowerFactor + upperFactor)
                Else
                    upperFactor = currentFactor : currentFactor = 0.5 * (lowerFactor + upperFactor)
                End If
                loadFactors(stepIndex) = currentFactor
            ElseIf stepIndex > 1 Then
                loadFactors(stepIndex) = loadFactors(stepIndex - 1) + factorIncrement
            Else
                loadFactors(stepIndex) = loadFactors(stepIndex - 1)
            End If
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar4ValChanged(stepIndex)
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel4TextChanged(StringTable.a(22607) & CStr(stepIndex) & StringTable.a(22576) & CStr(Math.Round(loadFactors(stepIndex), 5)))
            ' Each step restarts the iteration count, the residual and the stage stress buffer,
            ' and clears every yield flag, so yielding is judged afresh at the new factor.
            iteration = 0 : errorNorm = 0.0#
            FiniteElementKernels.ClearVector(residual, dofCount)
            ZeroTensor(stageStresses, 4, gaussCount, elementCount)

            For i = 1 To UBound(ModelData.GeosyntheticElementTypes, 1) : ModelData.GeosyntheticElementTypes(i).Yielded = False : Next
            For i = 1 To UBound(ModelData.BoltElementTypes, 1) : ModelData.BoltElementTypes(i).Yielded = False : Next
            For i = 1 To UBound(BoltSegmentSolver.Segments, 1) : BoltSegmentSolver.Segments(i).Yielded = False : Next

            Do
                iteration += 1
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(iteration)
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel3TextChanged(StringTable.a(22566) & CStr(iteration) & StringTable.a(22546) & CStr(Math.Round(errorNorm, 7)))
                ' The right-hand side is built in displacements from the stage loads plus the
                ' residual from the previous pass, and is then solved against the factored
                ' stiffness.
                FiniteElementKernels.SumVectorsSkipNaN(loads, residual, displacements, dofCount)
                MatrixSolvers.SolveCholeskyBand(stiffness, displacements, columnPointers, dofCount)
                CheckConvergence(displacements, previousDisplacements, dofCount, tolerance, convergedFlag, errorNorm)
                ' The first pass never counts as converged, so each step takes at least two passes
                ' unless maxIterations is 1.
                If iteration = 1 Then convergedFlag = 0
                ' On the last pass, UpdateElementStates receives a zeroed residual.
                If convergedFlag = 1 Or iteration = maxIterations Then FiniteElementKernels.ClearVector(residual, dofCount)
                ' Inside the loop the segment and bolt routines see Stage 2 together with the
                ' total arrays. After the loop they are called with Stage 1 and Nothing instead.
                SimulationState.Stage = 2
                ' Displacements are mapped back into nodalValues and liner displacements in node
                ' order before the segment and bolt routines read them.
                CopyMappedValues(nodalValues, linerDisplacements, displacements, SimulationState.NumberOfNodes, nodeMap, dofMap, currentStage)
                BoltSegmentSolver.BuildElementMatrices(currentStage, nodalValues, segmentForces, SimulationState.Stage, segmentForcesTotal)
                BoltSegmentSolver.AssembleElementMatrices(currentStage, nodalValues, boltForces, SimulationState.Stage, boltForcesTotal)
                BoltSegmentSolver.ComputeStageEndForces(UBound(ModelData.GeosyntheticElementTypes, 1), currentStage, displacements, geoForces, geoForcesTotal)
                ' UpdateElementStates receives the step's load factor and the member force totals,
                ' and fills the residual that the next pass adds to the loads.
                UpdateElementStates(currentStage, displacements, elementCount, elementDofs, convergedFlag, iteration, maxIterations, residual, stageStresses, loadFactors(stepIndex), gaussStresses, gaussStrains, elementState, segmentForcesTotal, boltForcesTotal, geoForcesTotal)
            Loop While convergedFlag <> 1 And iteration <> maxIterations
            ' The largest absolute displacement of the step is logged, scaled by 100.
            FindMaxAbsValue(displacements, dofCount, maxDisplacement)
            ' NonlinearReport takes stepIndex + 1 rows, keeping the rows it holds.
            Dim grownTable(stepIndex, ModelData.NonlinearReport.GetLength(1) - 1) As Object
            ' Copying only up to the smaller bound means a table that already has more rows is cut
            ' back to stepIndex + 1 rows.
            For i = 0 To Math.Min(stepIndex, ModelData.NonlinearReport.GetUpperBound(0)) : For j = 0 To ModelData.NonlinearReport.GetUpperBound(1) : grownTable(i, j) = ModelData.NonlinearReport(i, j) : Next : Next
            ModelData.NonlinearReport = grownTable
            ' The report columns are: 0, the load factor to 4 decimals; 1, the iterations used; 2,
            ' the maximum displacement × 100 to 6 decimals; 3, the status text.
            ModelData.NonlinearReport(stepIndex, 0) = Math.Round(loadFactors(stepIndex), 4) : ModelData.NonlinearReport(stepIndex, 2) = Math.Round(maxDisplacement * 100, 6) : ModelData.NonlinearReport(stepIndex, 1) = iteration
            ' A step succeeds only if it ended before the iteration limit. With fixed increments
            ' the first failure ends the run, while the bracketing search carries on and narrows.
            If iteration < maxIterations Then
                ModelData.NonlinearReport(stepIndex, 3) = StringTable.a(22777)
            Else
                ModelData.NonlinearReport(stepIndex, 3) = StringTable.a(22780) : If Not SimulationState.AdjustLoadFactor Then Exit For
            End If
            ' The search ends once the bracket is narrower than Lift; with Lift 0.05, a bracket of
            ' 0.75 to 0.875 (width 0.125) keeps going.
            If SimulationState.AdjustLoadFactor AndAlso upperFactor - lowerFactor < SimulationState.Lift Then Exit For
        Next

        ' Post-processing uses the displacements of the last step run, whether or not it
        ' converged, mapped the same way as inside the loop.
        AccumulateFlows(flows, displacements, SimulationState.NumberOfNodes, nodeMap, dofMap, currentStage, linerLoads, linerStresses)
        CopyMappedValues(nodalValues, linerDisplacements, displacements, SimulationState.NumberOfNodes, nodeMap, dofMap, currentStage)
        FillIndexTable(SimulationState.NumberOfNodes, nodeMap, dofMap, flows, currentStage)
        SimulationState.Stage = 1
        BoltSegmentSolver.BuildElementMatrices(currentStage, nodalValues, segmentForces, SimulationState.Stage, Nothing)
        BoltSegmentSolver.AssembleElementMatrices(currentStage, nodalValues, boltForces, SimulationState.Stage, Nothing)
        BoltSegmentSolver.StoreStageLoadResults(UBound(ModelData.LinerElementTypes, 1), flows, currentStage, linerLoads, linerStresses, displacements, linerResults)
        BoltSegmentSolver.StoreStageDisplacements(UBound(ModelData.GeosyntheticElementTypes, 1), flows, currentStage, displacements, geoForces)
        ' Element stresses are written from gaussStresses before that reference is dropped at the
        ' end.
        WriteElementStresses(SimulationState.ElementType, elementCount, gaussCount, gaussStresses, gaussStrains, currentStage)
        ElementAssembler.AssembleElements(SimulationState.PlaneState, SimulationState.NumberOfElements, currentStage, 0)
        gaussStresses = Nothing
    End Sub
End Module
