Option Explicit On

Module NonlinearSolver

    ''' <summary>
    ''' Solves the current construction stage in load steps. Each step starts from zero displacement
    ''' and iterates until the residual ratio drops below Tolerance or MaxIterations is reached.
    ''' Each step also appends one row to ModelData.NonlinearReport.
    ''' </summary>
    Public Sub AnalysisConfig(ByRef StepCount As Short, ByRef Tolerance As Single, ByRef MaxIterations As Short)
        Dim MaxDisplacement As Double
        ' Force arrays come in pairs: the ...Total arrays go to the end-of-stage result calls,
        ' while the plain arrays are filled during iteration and are the ones RunState compares
        ' with each member's yield strength.
        Dim SegmentForcesTotal(,), SegmentForces(,) As Double
        ' These four values drive the bracketing search used when AdjustLoadFactor is set. They
        ' are locals of this call and keep their values from one step to the next, so each step's
        ' trial factor depends on the bracket left by the previous step.
        Dim UpperFactor, FactorStep, LowerFactor, TrialFactor As Double
        Dim ActiveNodes, ActiveElements As Integer
        Dim Stresses(,,) As Double
        Dim YieldState(,) As Double
        Dim j As Integer
        Dim Iter, PointsD, MaxQP, Converged As Short
        Dim StiffnessProfile() As Double
        Dim ErrorNorm As Double
        Dim StressesOld(,,) As Double
        Dim ExtraLoads() As Double
        Dim ExtraDofs, LinerNode As Short
        Dim LinerResults(,), GeoForcesTotal(,), BoltForcesTotal(,) As Double
        Dim NodeValues() As Double
        Dim LinerMap(,), LinerForces(,) As Double
        Dim TotalDisplacements() As Double
        Dim GeoForces(,), BoltForces(,) As Double
        Dim ColumnHeights() As Integer
        Dim ElementDofs(,) As Integer
        Dim NodeDisplacements(), InitialLoads() As Double
        Dim CurrentStage As Short
        Dim i, NumDofs, k As Integer
        Dim iStep As Short
        Dim StepIncrement As Double
        Dim Residual(), InternalForces(), DeltaDisp(), ExternalForces(), LoadFactors() As Double
        Dim BoltCount As Short
        Dim LinerMoments(,) As Double
        Dim CopyCount As Integer
        Dim OldTable(,), NewTable(,) As Object
        Dim Row, Col As Integer

        ' ElementType sets the quadrature points per element (MaxQP) and the element DOFs (PointsD,
        ' two per node). Any other ElementType leaves the stress arrays unallocated and PointsD at
        ' zero.
        Select Case SimulationState.ElementType
            Case 1
                MaxQP = 1
                PointsD = 6
                ReDim Stresses(4, SimulationState.NumberOfElements, MaxQP)
                ReDim StressesOld(4, SimulationState.NumberOfElements, MaxQP)
                ReDim YieldState(SimulationState.NumberOfElements, MaxQP)
            Case 2
                MaxQP = 3
                PointsD = 12
                ReDim Stresses(4, SimulationState.NumberOfElements, MaxQP)
                ReDim StressesOld(4, SimulationState.NumberOfElements, MaxQP)
                ReDim YieldState(SimulationState.NumberOfElements, MaxQP)
            Case 3
                MaxQP = 4
                PointsD = 8
                ReDim Stresses(4, SimulationState.NumberOfElements, MaxQP)
                ReDim StressesOld(4, SimulationState.NumberOfElements, MaxQP)
                ReDim YieldState(SimulationState.NumberOfElements, MaxQP)
            Case 4
                MaxQP = 4
                PointsD = 16
                ReDim Stresses(4, SimulationState.NumberOfElements, MaxQP)
                ReDim StressesOld(4, SimulationState.NumberOfElements, MaxQP)
                ReDim YieldState(SimulationState.NumberOfElements, MaxQP)
        End Select
        ' ElementDofs maps each element's local DOF 1..PointsD to a global equation number, and
        ' zero means the DOF has no equation. It is passed to AssembleGlobalSystem and then read
        ' by RunState and by the residual loop, which both skip zero entries.
        ReDim ElementDofs(SimulationState.NumberOfElements, PointsD)
        ' NumDofs first counts two DOFs for every node, to size the node-wide vectors. It is reset
        ' later from the active node count and then grows by the liner DOFs.
        NumDofs = 2 * SimulationState.NumberOfNodes
        ReDim NodeDisplacements(NumDofs)
        FiniteElementKernels.ClearVector(NodeDisplacements, NumDofs)
        ReDim NodeValues(NumDofs)
        FiniteElementKernels.ClearVector(NodeValues, NumDofs)
        ReDim TotalDisplacements(NumDofs)
        FiniteElementKernels.AssembleElementMatrices(Stresses, StressesOld, MaxQP, SimulationState.NumberOfElements)
        ' These zeroing loops, like most loops in this module, start at index 1, so index 0 of
        ' each dimension is allocated but not touched here.
        For i = 1 To UBound(YieldState, 1)
            For j = 1 To UBound(YieldState, 2)
                YieldState(i, j) = 0
            Next j
        Next i
        ' LinerResults holds six values per liner element. It starts at zero and is passed to
        ' StoreStageLoadResults once the step loop ends.
        ReDim LinerResults(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1)
            For j = 1 To 6
                LinerResults(i, j) = 0
            Next j
        Next i
        ReDim BoltForcesTotal(UBound(ModelData.BoltElementTypes, 1), 2)
        ReDim BoltForces(UBound(ModelData.BoltElementTypes, 1), 2)
        ' BoltCount compacts the rows: only bolts whose ModelType matches the table string get a
        ' row, so row n is the n-th matching bolt, not bolt n. The arrays are sized for all bolts,
        ' which leaves spare rows when some do not match.
        BoltCount = 0
        For i = 1 To UBound(ModelData.BoltElementTypes, 1)
            If ModelData.BoltElementTypes(i).ModelType = StringTable.GetString(24409) Then
                BoltCount += 1
                For j = 1 To 2
                    BoltForcesTotal(BoltCount, j) = 0
                    BoltForces(BoltCount, j) = 0
                Next j
            End If
        Next i
        ReDim GeoForcesTotal(UBound(ModelData.GeosyntheticElementTypes, 1), 2)
        ReDim GeoForces(UBound(ModelData.GeosyntheticElementTypes, 1), 2)
        For i = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
            For j = 1 To 2
                GeoForcesTotal(i, j) = 0
                GeoForces(i, j) = 0
            Next j
        Next i
        ReDim LinerForces(UBound(ModelData.LinerElementTypes, 1), 2)
        ReDim LinerMoments(UBound(ModelData.LinerElementTypes, 1), 4)
        ReDim LinerMap(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1)
            LinerForces(i, 1) = 0
            LinerForces(i, 2) = 0
            LinerMoments(i, 1) = 0
            LinerMoments(i, 2) = 0
            LinerMoments(i, 3) = 0
            LinerMoments(i, 4) = 0
        Next i
        ' Both result arrays are released here and reallocated further down, once
        ' BoltSegmentSolver.Segments can be read for their size.
        ModelData.GaussStresses3 = Nothing
        ModelData.Displacements4 = Nothing
        ' Entry 0 seeds the sequence and entries 1..StepCount hold each step's factor. The loop
        ' below writes no further entry.
        ReDim LoadFactors(StepCount + 1)
        ' CurrentStage is taken from ResultBuffers.StageStart. Throughout both methods, a member
        ' counts as active when its Stage is less than or equal to this value.
        CurrentStage = ResultBuffers.StageStart
        ' ElementTypes 1 and 2 use the three- and six-node elements and are prepared by
        ' BoltSegmentSolver, the other types by ElementGeometry. Segments is read straight after
        ' this call to size arrays, so the call stays ahead of those reads.
        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            BoltSegmentSolver.Initialize()
        Else
            ElementGeometry.Initialize()
        End If
        For i = 1 To UBound(BoltSegmentSolver.Segments, 1)
            BoltSegmentSolver.Segments(i).Yielded = False
        Next i
        ' These force arrays are allocated for the stage the run starts from.
        If CurrentStage = ResultBuffers.StageStart Then
            ReDim SegmentForcesTotal(UBound(BoltSegmentSolver.Segments, 1), 6)
            ReDim SegmentForces(UBound(BoltSegmentSolver.Segments, 1), 6)
            For i = 1 To UBound(BoltSegmentSolver.Segments, 1)
                For j = 1 To 2
                    SegmentForcesTotal(i, j) = 0
                    SegmentForces(i, j) = 0
                Next j
            Next i
        End If
        ' Each array gets one row per segment plus one and six columns per staged-construction
        ' entry.
        ReDim ModelData.Displacements4(UBound(BoltSegmentSolver.Segments, 1) + 1, 6 * UBound(ModelData.StagedTypes, 1))
        ReDim ModelData.GaussStresses3(UBound(BoltSegmentSolver.Segments, 1) + 1, 6 * UBound(ModelData.StagedTypes, 1))
        ReDim ModelData.NodeNums(SimulationState.NumberOfNodes)
        ' BuildLocalNumbering returns how many nodes and elements are active in this stage, and
        ' the equation system is built from these counts rather than from the whole mesh. For
        ' example, 80 active nodes give 160 DOFs before liner DOFs are added.
        ExcavationStageSolver.BuildLocalNumbering(CurrentStage, ActiveNodes, ActiveElements)
        ReDim ResultBuffers.Buckets(ActiveNodes)
        ReDim ResultBuffers.Indices(ActiveNodes)
        NumDofs = 2 * ActiveNodes
        ' Buckets and Indices are sized per active node and threaded through every assembly, load
        ' and mapping call that follows. ClearFixedDisplacements, AssignDofIndices and
        ' BuildGlobalDofMap run on them in this order.
        ExcavationStageSolver.ClearFixedDisplacements(ActiveNodes, SimulationState.NumberOfFixedNodes, ResultBuffers.Buckets, ResultBuffers.Indices, CurrentStage)
        ExcavationStageSolver.AssignDofIndices(ActiveNodes, NumDofs, ResultBuffers.Buckets, ResultBuffers.Indices)
        ' Epoch records the soil DOF count, which is taken before liner DOFs are added to NumDofs.
        SimulationState.Epoch = NumDofs
        ExcavationStageSolver.BuildGlobalDofMap(SimulationState.Epoch, ResultBuffers.Buckets, ResultBuffers.Indices)
        ExtraDofs = 0
        ' Each liner node adds DOFs once, at the first active liner element that uses it: one
        ' where it sits on a locally numbered soil node, and three where it does not. For example,
        ' two liner nodes, one on a soil node and one off it, give 1 + 3 = 4 extra DOFs. This
        ' check reads NodeNums, so it must stay after the numbering calls above.
        For i = 1 To UBound(ModelData.NodeLinerTypes, 1)
            LinerNode = CShort(ModelData.NodeLinerTypes(i).LocalNode)
            For j = 1 To UBound(ModelData.LinerElementTypes, 1)
                If ModelData.LinerElementTypes(j).Stage <= CurrentStage Then
                    If LinerNode = ModelData.LinerElementTypes(j).LNodes(1) Or LinerNode = ModelData.LinerElementTypes(j).LNodes(2) Then
                        ' OrElse matters here: when GlobalNode is past the NodeTypes bound,
                        ' NodeNums is never indexed and the node is counted as off the mesh.
                        If ModelData.NodeLinerTypes(i).GlobalNode > UBound(ModelData.NodeTypes, 1) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(i).GlobalNode).LocalName = 0 Then
                            ExtraDofs += 3
                        Else
                            ExtraDofs += 1
                        End If
                        Exit For
                    End If
                End If
            Next j
        Next i
        ' From here on NumDofs includes the liner DOFs, so every solver vector and ColumnHeights
        ' is sized for the full system.
        NumDofs = NumDofs + ExtraDofs
        ReDim Residual(NumDofs)
        ReDim InitialLoads(NumDofs)
        ReDim InternalForces(NumDofs)
        ReDim DeltaDisp(NumDofs)
        ReDim ExternalForces(NumDofs)
        ' Progress bar 3 tracks iterations within a step and bar 4 tracks steps. Their maxima are
        ' set once, before the step loop.
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(MaxIterations)
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)
        ' ExtraLoads is allocated only when NumberOfPrescribedDisplacements is nonzero.
        If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
            ReDim ExtraLoads(NumDofs)
            FiniteElementKernels.ClearVector(ExtraLoads, NumDofs)
        End If
        ReDim ColumnHeights(NumDofs)
        SimulationState.PlaneState = 3
        ' Assembly fills StiffnessProfile, ColumnHeights and Residual for the active elements
        ' using the current YieldState. ApplyExcavationLoads then adds the stage loads derived
        ' from Stresses into Residual, and that vector is copied to InitialLoads so that every
        ' step can start from it.
        StiffnessAssembler.AssembleGlobalSystem(MaxQP, SimulationState.PlaneState, ActiveElements, NumDofs, StiffnessProfile, ColumnHeights, Residual, ElementDofs, ResultBuffers.Buckets, ResultBuffers.Indices, SimulationState.SteadyState, CurrentStage, YieldState)
        ExcavationStageSolver.ApplyExcavationLoads(CurrentStage, MaxQP, SimulationState.PlaneState, ResultBuffers.Buckets, ResultBuffers.Indices, Stresses, Residual)
        FiniteElementKernels.CopyVectorRange(Residual, InitialLoads, NumDofs)
        ' Springs and prescribed displacements are applied after InitialLoads is copied, so they
        ' change the stiffness but not the saved load vector. The band matrix is then factored in
        ' place once, and every solve uses this factor unless UpdateStiffness is 1.
        StiffnessAssembler.ApplyStageForces(SimulationState.NumberOfSprings, ColumnHeights, StiffnessProfile, ResultBuffers.Buckets, ResultBuffers.Indices, CurrentStage)
        If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
            StiffnessAssembler.ApplyPointLoads(SimulationState.NumberOfPrescribedDisplacements, ColumnHeights, StiffnessProfile, ResultBuffers.Buckets, ResultBuffers.Indices, ExtraLoads, CurrentStage)
        End If
        MatrixSolvers.FactorCholeskyBand(StiffnessProfile, ColumnHeights, NumDofs)
        ' This is the fixed increment per step; for example, LoadIncrement = 20 gives 0.05. A zero LoadIncrement
        ' makes it infinite.
        StepIncrement = 1 / SimulationState.LoadIncrement
        ' The starting factor is InitialSafetyFactor normally and ten times Lift in bracketing mode.
        If Not SimulationState.AdjustLoadFactor Then
            LoadFactors(0) = SimulationState.InitialSafetyFactor
        Else
            LoadFactors(0) = SimulationState.Lift * 10
        End If
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar4MaxChanged(StepCount)
        ' In bracketing mode the bracket starts at -FactorStep to 0, so the first trial jumps
        ' straight to FactorStep. For example, with Lift = 0.1, FactorStep is 1 and step 1 tries 1
        ' with bounds 0 and 1.
        If SimulationState.AdjustLoadFactor Then
            FactorStep = 10 * SimulationState.Lift
            LowerFactor = -FactorStep
            UpperFactor = 0
            TrialFactor = 0
        End If
        ' Without AdjustLoadFactor, and in adjust mode when Lift exceeds 0.999, step 1 reuses
        ' LoadFactors(0) and each later step adds StepIncrement. Otherwise the factor comes from
        ' the bracket, steered by the previous step's outcome, where reaching MaxIterations counts
        ' as failure.
        For iStep = 1 To StepCount
            If SimulationState.AdjustLoadFactor Then
                If SimulationState.Lift > 0.999 Then
                    If iStep > 1 Then
                        LoadFactors(iStep) = LoadFactors(iStep - 1) + StepIncrement
                    Else
                        LoadFactors(iStep) = LoadFactors(iStep - 1)
                    End If
                    TrialFactor = LoadFactors(iStep)
                ElseIf Iter <> MaxIterations Then
                    If TrialFactor - LowerFactor > 0.999 * FactorStep Then
                        TrialFactor = UpperFactor + FactorStep
                        LowerFactor = UpperFactor
                        UpperFactor = TrialFactor
                    Else
                        LowerFactor = TrialFactor
                        TrialFactor = 0.5 * (LowerFactor + UpperFactor)
                    End If
                ElseIf TrialFactor - LowerFactor > 0.999 * FactorStep Then
                    TrialFactor = 0.5 * (LowerFactor + UpperFactor)
                Else
                    UpperFactor = TrialFactor
                    TrialFactor = 0.5 * (LowerFactor + UpperFactor)
                End If
                LoadFactors(iStep) = TrialFactor
            ElseIf iStep > 1 Then
                LoadFactors(iStep) = LoadFactors(iStep - 1) + StepIncrement
            Else
                LoadFactors(iStep) = LoadFactors(iStep - 1)
            End If
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar4ValChanged(iStep)
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel4TextChanged(StringTable.GetString(24406) & CStr(iStep) & StringTable.GetString(24356) & CStr(Math.Round(LoadFactors(iStep), 5)))
            FiniteElementKernels.ClearVector(Residual, NumDofs)
            FiniteElementKernels.ClearVector(DeltaDisp, NumDofs)
            FiniteElementKernels.ClearVector(ExternalForces, NumDofs)
            FiniteElementKernels.ClearVector(TotalDisplacements, 2 * SimulationState.NumberOfNodes)
            FiniteElementKernels.ClearVector(NodeDisplacements, 2 * SimulationState.NumberOfNodes)
            ' Yield flags for geosynthetics, bolts and segments are reset so that RunState's yield
            ' checks for this step start with no member marked yielded.
            For i = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
                ModelData.GeosyntheticElementTypes(i).Yielded = False
            Next i
            For i = 1 To UBound(ModelData.BoltElementTypes, 1)
                ModelData.BoltElementTypes(i).Yielded = False
            Next i
            For i = 1 To UBound(BoltSegmentSolver.Segments, 1)
                BoltSegmentSolver.Segments(i).Yielded = False
            Next i
            ' ExternalForces and DeltaDisp receive the same sequence of load calls. At iteration
            ' 1, therefore, DeltaDisp already holds the step's full load vector and serves as the
            ' first right-hand side.
            ElementMath.IndexHelper(ExternalForces, InitialLoads, NumDofs, 1)
            ElementMath.IndexHelper(DeltaDisp, InitialLoads, NumDofs, 1)
            ElementMath.AccumulateLoads(SimulationState.NumberOfLoads, SimulationState.NumberOfPrescribedDisplacements, ResultBuffers.Buckets, ResultBuffers.Indices, ExternalForces, ExtraLoads, 1, CurrentStage)
            ElementMath.AccumulateLoads(SimulationState.NumberOfLoads, SimulationState.NumberOfPrescribedDisplacements, ResultBuffers.Buckets, ResultBuffers.Indices, DeltaDisp, ExtraLoads, 1, CurrentStage)
            ' Seismic terms are added only when SeismicForceEvaluation is 2 and this stage's action matches the
            ' table entry.
            If ResultBuffers.SeismicForceEvaluation = 2 And ModelData.StagedConstructionSeismic(CurrentStage).Action = StringTable.GetString(24330) Then
                ElementMath.AddStiffnessTerms(ResultBuffers.NumberOfModes, CurrentStage, ResultBuffers.SeismicModalShape, ResultBuffers.Buckets, ResultBuffers.Indices, DeltaDisp, 1)
                ElementMath.AddStiffnessTerms(ResultBuffers.NumberOfModes, CurrentStage, ResultBuffers.SeismicModalShape, ResultBuffers.Buckets, ResultBuffers.Indices, ExternalForces, 1)
            End If
            ElementMath.ApplyElementFluxes(SimulationState.NumberOfDistributedLoads, ResultBuffers.Buckets, ResultBuffers.Indices, ExternalForces, CurrentStage, 1)
            ElementMath.ApplyElementFluxes(SimulationState.NumberOfDistributedLoads, ResultBuffers.Buckets, ResultBuffers.Indices, DeltaDisp, CurrentStage, 1)
            Iter = 0
            ' RunState overwrites Stresses in place on every iteration. This call, repeated before
            ' each step's iterations, sets the stress state the step starts from.
            FiniteElementKernels.AssembleElementMatrices(Stresses, StressesOld, MaxQP, SimulationState.NumberOfElements)
            Do
                Iter += 1
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(Iter)
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel3TextChanged(StringTable.GetString(24334) & CStr(Iter) & StringTable.GetString(24570) & CStr(Math.Round(ErrorNorm, 7)))
                ' Only iteration 1 keeps the assembled loads in DeltaDisp. Later iterations clear
                ' it, so the right-hand side formed with Residual is the out-of-balance force
                ' alone. At iteration 1, Residual is zero because it was cleared at the start of
                ' the step.
                If Iter <> 1 Then
                    FiniteElementKernels.ClearVector(DeltaDisp, NumDofs)
                End If
                FiniteElementKernels.SumVectorsSkipNaN(DeltaDisp, Residual, DeltaDisp, NumDofs)
                ' The solve overwrites DeltaDisp with this iteration's displacement increment,
                ' using whatever factor StiffnessProfile currently holds.
                MatrixSolvers.SolveCholeskyBand(StiffnessProfile, DeltaDisp, ColumnHeights, NumDofs)
                ' Residual and InternalForces are cleared after the solve because RunState and the
                ' residual loop below rebuild them from scratch.
                FiniteElementKernels.ClearVector(Residual, NumDofs)
                FiniteElementKernels.ClearVector(InternalForces, NumDofs)
                ' With UpdateStiffness = 1 the stiffness is rebuilt every iteration: it is cleared here,
                ' refilled by RunState, then refactored below. With any other UpdateStiffness the factor
                ' from before the loop is reused.
                If ResultBuffers.UpdateStiffness = 1 Then
                    FiniteElementKernels.ClearVector(StiffnessProfile, UBound(StiffnessProfile, 1))
                End If
                SimulationState.Stage = 2
                ' AccumulateFlows receives NodeDisplacements, the new increment and the liner
                ' force and moment arrays. NodeDisplacements is the vector later searched for the
                ' step's maximum displacement.
                ElementMath.AccumulateFlows(NodeDisplacements, DeltaDisp, SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, CurrentStage, LinerForces, LinerMoments)
                ' CopyCount is the smallest of the node-wide length and the upper bounds of both
                ' vectors. For example, 100 nodes, 80 of them active, and 6 liner DOFs give
                ' min(200, 200, 166) = 166.
                CopyCount = 2 * SimulationState.NumberOfNodes
                If TotalDisplacements.Count() - 1 < CopyCount Then
                    CopyCount = TotalDisplacements.Count() - 1
                End If
                If DeltaDisp.Count() - 1 < CopyCount Then
                    CopyCount = DeltaDisp.Count() - 1
                End If
                FiniteElementKernels.SumVectorsSkipNaN(TotalDisplacements, DeltaDisp, TotalDisplacements, CopyCount)
                ' NodeValues is refreshed from the running TotalDisplacements before the segment,
                ' bolt and geosynthetic calls. Those calls come before RunState because RunState
                ' reads SegmentForces, BoltForces and GeoForces for its yield checks.
                ElementMath.CopyMappedValues(NodeValues, LinerMap, TotalDisplacements, SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, CurrentStage)
                BoltSegmentSolver.BuildElementMatrices(CurrentStage, NodeValues, SegmentForcesTotal, SimulationState.Stage, SegmentForces)
                BoltSegmentSolver.AssembleElementMatrices(CurrentStage, NodeValues, BoltForcesTotal, SimulationState.Stage, BoltForces)
                BoltSegmentSolver.ComputeStageEndForces(UBound(ModelData.GeosyntheticElementTypes, 1), CurrentStage, TotalDisplacements, GeoForcesTotal, GeoForces)
                ' RunState updates Stresses and the member yield flags and fills InternalForces.
                ' When UpdateStiffness = 1 it also scatters the new stiffness.
                RunState(CurrentStage, StiffnessProfile, ColumnHeights, DeltaDisp, ActiveElements, ElementDofs, Stresses, Converged, Iter, MaxIterations, InternalForces, LoadFactors(iStep), YieldState, SegmentForces, BoltForces, GeoForces)
                ' Springs and prescribed displacements go into the rebuilt stiffness only; the factor
                ' kept otherwise already holds them.
                If ResultBuffers.UpdateStiffness = 1 Then
                    StiffnessAssembler.ApplyStageForces(SimulationState.NumberOfSprings, ColumnHeights, StiffnessProfile, ResultBuffers.Buckets, ResultBuffers.Indices, CurrentStage)
                    If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
                        StiffnessAssembler.ApplyPointLoads(SimulationState.NumberOfPrescribedDisplacements, ColumnHeights, StiffnessProfile, ResultBuffers.Buckets, ResultBuffers.Indices, ExtraLoads, CurrentStage)
                    End If
                    MatrixSolvers.FactorCholeskyBand(StiffnessProfile, ColumnHeights, NumDofs)
                End If
                ' The residual is external minus internal force at each DOF used by an active
                ' element. DOFs that no active element references, such as some liner DOFs, keep
                ' the zero written when Residual was cleared.
                For k = 1 To ActiveElements
                    For i = 1 To PointsD
                        If ElementDofs(k, i) <> 0 Then
                            Residual(ElementDofs(k, i)) = ExternalForces(ElementDofs(k, i)) - InternalForces(ElementDofs(k, i))
                        End If
                    Next i
                Next k
                ' Converged is forced to 0 on iteration 1, and the test below skips iteration 1.
                ' Every step therefore runs at least two iterations unless MaxIterations is 1.
                If Iter = 1 Then
                    Converged = 0
                End If
                ' ErrorNorm is the ratio of BranchRouter applied to the residual to BranchRouter
                ' applied to the external forces. If the denominator is zero, the Double result is
                ' infinite or NaN, and neither compares below Tolerance, so the step runs to
                ' MaxIterations.
                ErrorNorm = AnalysisRunner.BranchRouter(Residual, NumDofs) / AnalysisRunner.BranchRouter(ExternalForces, NumDofs)
                If Iter <> 1 And ErrorNorm < Tolerance Then
                    Converged = 1
                End If
            Loop While Converged = 0 And Iter <> MaxIterations
            ' MaxDisplacement is taken over every node's two entries of NodeDisplacements.
            ElementMath.FindMaxAbsValue(NodeDisplacements, 2 * SimulationState.NumberOfNodes, MaxDisplacement)
            ' ReDim Preserve can resize only the last dimension. The table therefore gains a row
            ' by copying into a new array of iStep + 1 rows with the same column count.
            ' ModelData.NonlinearReport must already be allocated.
            OldTable = ModelData.NonlinearReport
            NewTable = New Object(iStep, ModelData.NonlinearReport.GetLength(1) - 1) {}
            For Row = 0 To Math.Min(NewTable.GetLength(0), OldTable.GetLength(0)) - 1
                For Col = 0 To Math.Min(NewTable.GetLength(1), OldTable.GetLength(1)) - 1
                    NewTable(Row, Col) = OldTable(Row, Col)
                Next Col
            Next Row
            ModelData.NonlinearReport = NewTable
            OldTable = Nothing
            ' The columns hold the load factor to 4 decimals, the iteration count, the maximum
            ' displacement to 6 decimals, and a status string chosen by whether the step stopped
            ' before MaxIterations.
            ModelData.NonlinearReport(iStep, 0) = Math.Round(LoadFactors(iStep), 4)
            ModelData.NonlinearReport(iStep, 2) = Math.Round(MaxDisplacement, 6)
            ModelData.NonlinearReport(iStep, 1) = Iter
            ' A step that reaches MaxIterations ends the run in fixed-factor mode. In bracketing
            ' mode it only narrows the bracket on the next step, and the loop continues.
            If Iter < MaxIterations Then
                ModelData.NonlinearReport(iStep, 3) = StringTable.GetString(24545)
            Else
                ModelData.NonlinearReport(iStep, 3) = StringTable.GetString(24548)
                If Not SimulationState.AdjustLoadFactor Then
                    Exit For
                End If
            End If
            ' Bracketing ends once the bracket is narrower than Lift. For example, with Lift =
            ' 0.1, bounds of 1.5 and 1.5625 differ by 0.0625 and stop the loop. With Lift above
            ' 0.999 the bounds keep their starting values, 10 times Lift apart, so this test never
            ' ends the loop.
            If SimulationState.AdjustLoadFactor AndAlso UpperFactor - LowerFactor < SimulationState.Lift Then
                Exit For
            End If
        Next iStep
        ' After the last step, the final TotalDisplacements and NodeDisplacements go through the
        ' mapping and storing calls. Stage is set to 1, and the segment and bolt calls pass
        ' Nothing where the iterations passed the per-iteration force arrays.
        ElementMath.CopyMappedValues(NodeValues, LinerMap, TotalDisplacements, SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, CurrentStage)
        ElementMath.FillIndexTable(SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, NodeDisplacements, CurrentStage)
        SimulationState.Stage = 1
        BoltSegmentSolver.BuildElementMatrices(CurrentStage, NodeValues, SegmentForcesTotal, SimulationState.Stage, Nothing)
        BoltSegmentSolver.AssembleElementMatrices(CurrentStage, NodeValues, BoltForcesTotal, SimulationState.Stage, Nothing)
        BoltSegmentSolver.StoreStageLoadResults(UBound(ModelData.LinerElementTypes, 1), NodeDisplacements, CurrentStage, LinerForces, LinerMoments, TotalDisplacements, LinerResults)
        BoltSegmentSolver.StoreStageDisplacements(UBound(ModelData.GeosyntheticElementTypes, 1), NodeDisplacements, CurrentStage, TotalDisplacements, GeoForcesTotal)
        ' WriteElementStresses receives both Stresses and StressesOld for the active elements, and
        ' AssembleElements runs last with the same PlaneState used during assembly.
        ElementMath.WriteElementStresses(SimulationState.ElementType, ActiveElements, MaxQP, Stresses, StressesOld, CurrentStage)
        ElementAssembler.AssembleElements(SimulationState.PlaneState, SimulationState.NumberOfElements, CurrentStage, 0)
    End Sub

    ''' <summary>
    ''' One equilibrium pass. It integrates stresses from DeltaDisp at every Gauss point of the
    ''' active elements and updates Stresses in place. It adds element forces and yielded-member
    ''' forces into InternalForces, so the caller must clear that vector first. With UpdateStiffness = 1 it
    ''' also scatters element and member stiffness into StiffnessProfile.
    ''' </summary>
    Public Sub RunState(ByRef CurrentStage As Short, ByRef StiffnessProfile() As Double, ByRef ColumnHeights() As Integer, ByRef DeltaDisp() As Double, ByRef ActiveElements As Integer, ByRef ElementDofs(,) As Integer, ByRef Stresses(,,) As Double, ByRef Converged As Short, ByRef Iter As Short, ByRef MaxIterations As Short, ByRef InternalForces() As Double, ByRef LoadFactor As Double, ByRef YieldState(,) As Double, ByRef SegmentForces(,) As Double, ByRef BoltForces(,) As Double, ByRef GeoForces(,) As Double)
        Dim SegmentStiffness(,), BoltStiffness(,) As Double
        Dim BoltDofs As Short
        Dim YieldValue, Lode, FactorA, FactorB, FactorC, MeanStress, DevStress As Double
        Dim ElementStiffness(,) As Double
        Dim Weights() As Double
        Dim DetJ As Double
        Dim j, NDof, NGauss, NNodes As Short
        Dim GaussPoints(,) As Double
        Dim Criterion As String
        Dim Angle As Double
        Dim LinerStiffness(,), GeoStiffness(,) As Double
        Dim BoltIndex As Short
        Dim EndForces(,), AxialForces(,) As Double
        Dim PlasticMultiplier, Hardening, ReturnStep, WeightFactor, YieldTolerance As Double
        Dim ElementForces() As Double
        Dim PlasticMatrix(4, 4) As Double
        Dim FlowVector(4) As Double
        Dim DerivA(4, 4) As Double
        Dim DerivB(4, 4) As Double
        Dim DerivC(4, 4) As Double
        Dim Col, Row, ReturnIter As Short
        Dim DevVector(), DFlow() As Double
        Dim OuterMatrix(,) As Double
        Dim ElementDisp() As Double
        Dim ShapeDeriv(,), GlobalDeriv(,), NodalForceRow(,) As Double
        Dim DMatrix(4, 4) As Double
        Dim StrainInc(4) As Double
        Dim StressInc(4) As Double
        Dim Sigma() As Double
        Dim SigmaRow(,) As Double
        Dim PiValue, TanPhi, Phi, Cohesion As Double
        Dim Coords(,) As Double
        Dim ShapeValues() As Double
        Dim Jacobian(2, 2) As Double
        Dim JacobianInv(2, 2) As Double
        Dim i, iel As Integer
        Dim NStress As Short = 4
        Dim NDim As Short = 2
        Dim BMat(,), BMatT(,), DB(,), KLocal(,) As Double
        Dim GeoCount, BoltCount, LinerCount As Short

        ' This slightly negative tolerance lets the second criterion treat a start-of-increment
        ' stress lying up to 1e-6 inside the surface as already on it, so the tangent prediction
        ' is used.
        YieldTolerance = -0.000001
        ReDim DevVector(NStress)
        ReDim DFlow(NStress)
        ReDim OuterMatrix(NStress, NStress)
        ' Nodes and DOFs per element must match the ElementType used in AnalysisConfig.
        Select Case SimulationState.ElementType
            Case 1
                NNodes = 3
                NDof = 6
            Case 2
                NNodes = 6
                NDof = 12
            Case 3
                NNodes = 4
                NDof = 8
            Case 4
                NNodes = 8
                NDof = 16
        End Select
        ' EndForces is sized here for one element's DOFs for the segment loads. The bolt pass
        ' later in this call reallocates it to the bolt DOF count.
        ReDim EndForces(NDof, 1)
        ReDim AxialForces(4, 1)
        ReDim ShapeValues(NNodes)
        ReDim Coords(NNodes, 2)
        ReDim ElementDisp(NDof)
        ReDim ShapeDeriv(2, NNodes)
        ReDim GlobalDeriv(2, NNodes)
        ReDim NodalForceRow(1, NDof)
        ReDim ElementForces(NDof)
        ReDim BMat(NStress, NDof)
        ReDim BMatT(NDof, NStress)
        ReDim DB(NStress, NDof)
        ReDim KLocal(NDof, NDof)
        ' NGauss must not exceed the MaxQP that AnalysisConfig used to size Stresses, because the
        ' Gauss index addresses the third dimension of Stresses. The counts per ElementType match
        ' those there.
        Select Case SimulationState.ElementType
            Case 1
                NGauss = 1
                ReDim GaussPoints(NGauss, 2)
                ReDim Weights(NGauss)
                FiniteElementKernels.SetQuadratureRule(GaussPoints, Weights, NGauss)
                ReDim ElementStiffness(6, 6)
                ReDim SegmentStiffness(6, 6)
                ReDim BoltStiffness(12, 12)
            Case 2
                NGauss = 3
                ReDim GaussPoints(NGauss, 2)
                ReDim Weights(NGauss)
                FiniteElementKernels.SetQuadratureRule(GaussPoints, Weights, NGauss)
                ReDim ElementStiffness(12, 12)
                ReDim SegmentStiffness(12, 12)
                ReDim BoltStiffness(24, 24)
            Case 3
                NGauss = 4
                ReDim GaussPoints(NGauss, 2)
                ReDim Weights(NGauss)
                GaussTables.FillGaussRule(GaussPoints, Weights, NGauss)
                ReDim ElementStiffness(8, 8)
                ReDim SegmentStiffness(8, 8)
                ReDim BoltStiffness(16, 16)
            Case 4
                NGauss = 4
                ReDim GaussPoints(NGauss, 2)
                ReDim Weights(NGauss)
                GaussTables.FillGaussRule(GaussPoints, Weights, NGauss)
                ReDim ElementStiffness(16, 16)
                ReDim SegmentStiffness(16, 16)
                ReDim BoltStiffness(32, 32)
        End Select
        ReDim Sigma(4)
        ReDim SigmaRow(1, 4)

        ' Elements are visited in local order. LocalElements(iel).GlobalName gives the global
        ' element number used to index Stresses and ElementTypes and to match segments.
        For iel = 1 To ActiveElements
            FiniteElementKernels.ClearVector(ElementForces, NDof)
            PiValue = 3.1415926
            ' Material property 7 is read as a friction angle in degrees and converted with
            ' PiValue; property 6 is read as the cohesion.
            TanPhi = Math.Tan(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType) * PiValue / 180)
            ' PhiCReduction chooses which strength terms LoadFactor divides: 1 both, 2 cohesion only, 3
            ' friction only, anything else neither. Example: 30 degrees with a factor of 1.5 gives
            ' tan 30 = 0.577, divided to 0.385, so Phi is about 21 degrees.
            If ResultBuffers.PhiCReduction = 1 Or ResultBuffers.PhiCReduction = 3 Then
                Phi = Math.Atan(TanPhi / LoadFactor) * 180 / PiValue
            Else
                Phi = Math.Atan(TanPhi) * 180 / PiValue
            End If
            If ResultBuffers.PhiCReduction = 1 Or ResultBuffers.PhiCReduction = 2 Then
                Cohesion = SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType) / LoadFactor
            Else
                Cohesion = SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
            End If
            ' The element's share of the increment is gathered by DOF. A zero map entry has no
            ' equation, so its displacement is taken as zero.
            For i = 1 To NDof
                If ElementDofs(iel, i) = 0 Then
                    ElementDisp(i) = 0
                Else
                    ElementDisp(i) = DeltaDisp(ElementDofs(iel, i))
                End If
            Next i
            For i = 1 To NNodes
                Coords(i, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(i)).x
                Coords(i, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(i)).Y
            Next i
            ' ElementStiffness is cleared once per element and then sums the weighted
            ' contributions of its Gauss points.
            FiniteElementKernels.ZeroMatrixRange(ElementStiffness, NDof, NDof)
            For i = 1 To NGauss
                Select Case SimulationState.ElementType
                    Case 1
                        FiniteElementKernels.ComputeLinearShapeDerivatives(ShapeDeriv, ShapeValues, GaussPoints, i)
                    Case 2
                        FiniteElementKernels.ComputeQuadraticShapeDerivatives(ShapeDeriv, ShapeValues, GaussPoints, i)
                    Case 3
                        GaussTables.FillQuadShapeFunctions(ShapeDeriv, ShapeValues, GaussPoints, i)
                    Case 4
                        FiniteElementKernels.ComputeSerendipityDerivatives(ShapeDeriv, ShapeValues, GaussPoints, i)
                End Select
                ' The Jacobian is ShapeDeriv (2 by NNodes) times Coords (NNodes by 2). Its inverse
                ' maps local derivatives to global ones, and DetJ scales the integration weight
                ' further down.
                FiniteElementKernels.MultiplyMatrices(ShapeDeriv, Coords, Jacobian, NDim, NNodes, NDim)
                FiniteElementKernels.InvertMatrix2x2(Jacobian, JacobianInv, DetJ)
                FiniteElementKernels.MultiplyMatrices(JacobianInv, ShapeDeriv, GlobalDeriv, NDim, NDim, NNodes)
                FiniteElementKernels.ZeroMatrixRange(BMat, NStress, NDof)
                ' B has four strain rows built from the global derivatives. StrainInc is B times
                ' this iteration's element displacement increment.
                FiniteElementKernels.TransposeStrainMatrix(BMat, GlobalDeriv, NNodes)
                FiniteElementKernels.TransposeMatrixCopy(BMatT, BMat, NStress, NDof)
                StiffnessAssembler.MultiplyMatrixVector(BMat, ElementDisp, NStress, NDof, StrainInc)
                ' DMatrix is rebuilt as elastic at every Gauss point from properties 1 and 2. The
                ' branches below may turn it into a tangent matrix, and whatever it holds at the
                ' end of the point is what builds KLocal.
                FiniteElementKernels.BuildElasticityMatrixAxisymmetric(DMatrix, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType))
                SimulationState.Label = ModelData.StrengthMaterialTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType).FailureCriteria
                Criterion = SimulationState.Label
                ' In the first criterion branch, the update takes a single explicit step. The
                ' elastic trial stress is computed, and if DevStress exceeds sqrt(3) times
                ' property 5, one correction is made along D times the deviatoric direction,
                ' scaled by YieldValue over Hardening. For example, property 5 = 100 gives a limit
                ' of about 173.2, so a DevStress of 180 gives a YieldValue of 6.8.
                If Criterion = StringTable.GetString(24288) Then
                    StiffnessAssembler.MultiplyMatrixVector(DMatrix, StrainInc, NStress, NStress, StressInc)
                    Sigma(1) = StressInc(1) + Stresses(1, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(2) = StressInc(2) + Stresses(2, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(3) = StressInc(3) + Stresses(3, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(4) = StressInc(4) + Stresses(4, ModelData.LocalElements(iel).GlobalName, i)
                    ElementMath.ComputeStressInvariants(Sigma, MeanStress, DevStress, Lode)
                    YieldValue = DevStress - Math.Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                    If YieldValue >= 0 Then
                        AnalysisRunner.ComputeDeviatoricStress(Sigma, DevStress, DevVector)
                        StiffnessAssembler.MultiplyMatrixVector(DMatrix, DevVector, NStress, NStress, DFlow)
                        Hardening = DevVector(1) * DFlow(1) + DevVector(2) * DFlow(2) + DevVector(3) * DFlow(3) + DevVector(4) * DFlow(4)
                        PlasticMultiplier = YieldValue / Hardening
                        Sigma(1) = Sigma(1) - DFlow(1) * PlasticMultiplier
                        Sigma(2) = Sigma(2) - DFlow(2) * PlasticMultiplier
                        Sigma(3) = Sigma(3) - DFlow(3) * PlasticMultiplier
                        Sigma(4) = Sigma(4) - DFlow(4) * PlasticMultiplier
                        ' The outer-product term then alters DMatrix through BuildStrainMatrix and
                        ' ApplyRelaxation, so the stiffness built for this point reflects the
                        ' corrected state.
                        AnalysisRunner.BuildStrainMatrix(DevVector, DMatrix, OuterMatrix)
                        AnalysisRunner.ApplyRelaxation(DMatrix, OuterMatrix, Hardening, YieldValue, DevStress)
                    End If
                ElseIf Criterion = StringTable.GetString(24283) Then
                    Sigma(1) = Stresses(1, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(2) = Stresses(2, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(3) = Stresses(3, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(4) = Stresses(4, ModelData.LocalElements(iel).GlobalName, i)
                    ElementMath.ComputeStressInvariants(Sigma, MeanStress, DevStress, Lode)
                    ElementMath.RotateStressComponents(Phi, Cohesion, MeanStress, DevStress, Lode, YieldValue)
                    If YieldValue >= YieldTolerance Then
                        ElementMath.ComputeShearFactors(Phi, DevStress, Lode, FactorA, FactorB, FactorC)
                        ElementMath.BuildQuadShapeMatrices(Sigma, DerivA, DerivB, DerivC)
                        For Row = 1 To NStress
                            For Col = 1 To NStress
                                PlasticMatrix(Row, Col) = DerivA(Row, Col) * FactorA + DerivB(Row, Col) * FactorB + DerivC(Row, Col) * FactorC
                            Next Col
                        Next Row
                        StiffnessAssembler.MultiplyMatrixVector(PlasticMatrix, Sigma, NStress, NStress, FlowVector)
                        StiffnessAssembler.MultiplyMatrixVector(DMatrix, FlowVector, NStress, NStress, DFlow)
                        Hardening = FlowVector(1) * DFlow(1) + FlowVector(2) * DFlow(2) + FlowVector(3) * DFlow(3) + FlowVector(4) * DFlow(4)
                        AnalysisRunner.BuildStrainMatrix(FlowVector, DMatrix, OuterMatrix)
                        AnalysisRunner.SubtractScaled(DMatrix, OuterMatrix, Hardening)
                    End If
                    ' The trial stress adds the increment, computed with DMatrix as left above, to
                    ' the stored stress. DMatrix is then rebuilt as elastic, so the return and the
                    ' final tangent start from the elastic matrix.
                    StiffnessAssembler.MultiplyMatrixVector(DMatrix, StrainInc, NStress, NStress, StressInc)
                    Sigma(1) = StressInc(1) + Stresses(1, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(2) = StressInc(2) + Stresses(2, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(3) = StressInc(3) + Stresses(3, ModelData.LocalElements(iel).GlobalName, i)
                    Sigma(4) = StressInc(4) + Stresses(4, ModelData.LocalElements(iel).GlobalName, i)
                    ElementMath.ComputeStressInvariants(Sigma, MeanStress, DevStress, Lode)
                    FiniteElementKernels.BuildElasticityMatrixAxisymmetric(DMatrix, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType))
                    ElementMath.RotateStressComponents(Phi, Cohesion, MeanStress, DevStress, Lode, YieldValue)
                    ' The correction repeats until YieldValue drops below YieldSurfaceReturnErrorTolerance or more than MaxPlasticIterations
                    ' passes have run. For example, MaxPlasticIterations = 10 allows at most 11 passes.
                    If YieldValue >= 0 Then
                        ' Each pass moves Sigma along D times the flow vector by YieldValue over
                        ' Hardening and then re-evaluates YieldValue at the new stress. ReturnStep
                        ' is recomputed each pass, not summed.
                        ReturnStep = 0
                        ReturnIter = 0
                        Do
                            ReturnIter += 1
                            ElementMath.ComputeShearFactors(Phi, DevStress, Lode, FactorA, FactorB, FactorC)
                            ElementMath.BuildQuadShapeMatrices(Sigma, DerivA, DerivB, DerivC)
                            For Row = 1 To NStress
                                For Col = 1 To NStress
                                    PlasticMatrix(Row, Col) = DerivA(Row, Col) * FactorA + DerivB(Row, Col) * FactorB + DerivC(Row, Col) * FactorC
                                Next Col
                            Next Row
                            StiffnessAssembler.MultiplyMatrixVector(PlasticMatrix, Sigma, NStress, NStress, FlowVector)
                            StiffnessAssembler.MultiplyMatrixVector(DMatrix, FlowVector, NStress, NStress, DFlow)
                            Hardening = FlowVector(1) * DFlow(1) + FlowVector(2) * DFlow(2) + FlowVector(3) * DFlow(3) + FlowVector(4) * DFlow(4)
                            ReturnStep = YieldValue / Hardening
                            Sigma(1) = Sigma(1) - DFlow(1) * ReturnStep
                            Sigma(2) = Sigma(2) - DFlow(2) * ReturnStep
                            Sigma(3) = Sigma(3) - DFlow(3) * ReturnStep
                            Sigma(4) = Sigma(4) - DFlow(4) * ReturnStep
                            ElementMath.ComputeStressInvariants(Sigma, MeanStress, DevStress, Lode)
                            ElementMath.RotateStressComponents(Phi, Cohesion, MeanStress, DevStress, Lode, YieldValue)
                        Loop Until YieldValue < SimulationState.YieldSurfaceReturnErrorTolerance Or ReturnIter > SimulationState.MaxPlasticIterations
                        ' After the return, the plastic matrix is rebuilt at the corrected stress
                        ' and subtracted from the elastic DMatrix, giving the tangent used for
                        ' this point's stiffness.
                        ElementMath.ComputeShearFactors(Phi, DevStress, Lode, FactorA, FactorB, FactorC)
                        ElementMath.BuildQuadShapeMatrices(Sigma, DerivA, DerivB, DerivC)
                        For Row = 1 To NStress
                            For Col = 1 To NStress
                                PlasticMatrix(Row, Col) = DerivA(Row, Col) * FactorA + DerivB(Row, Col) * FactorB + DerivC(Row, Col) * FactorC
                            Next Col
                        Next Row
                        StiffnessAssembler.MultiplyMatrixVector(PlasticMatrix, Sigma, NStress, NStress, FlowVector)
                        StiffnessAssembler.MultiplyMatrixVector(DMatrix, FlowVector, NStress, NStress, DFlow)
                        Hardening = FlowVector(1) * DFlow(1) + FlowVector(2) * DFlow(2) + FlowVector(3) * DFlow(3) + FlowVector(4) * DFlow(4)
                        AnalysisRunner.BuildStrainMatrix(FlowVector, DMatrix, OuterMatrix)
                        AnalysisRunner.SubtractScaled(DMatrix, OuterMatrix, Hardening)
                    End If
                End If
                ' ElementTypes 1 and 2 carry an extra factor of 0.5. For example, with DetJ 2,
                ' weight 1 and property 3 equal to 1, WeightFactor is 1 for those types and 2 for
                ' types 3 and 4.
                If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
                    WeightFactor = 0.5 * DetJ * Weights(i) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                Else
                    WeightFactor = DetJ * Weights(i) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                End If
                ' KLocal, B transposed times D times B, is formed at every point but is scaled and
                ' added only when UpdateStiffness is 1. Otherwise ElementStiffness stays zero.
                FiniteElementKernels.MultiplyMatrices(DMatrix, BMat, DB, NStress, NStress, NDof)
                FiniteElementKernels.TransposeMatrixCopy(BMatT, BMat, NStress, NDof)
                FiniteElementKernels.MultiplyMatrices(BMatT, DB, KLocal, NDof, NStress, NDof)
                If ResultBuffers.UpdateStiffness = 1 Then
                    FiniteElementKernels.ScaleMatrixEntries(KLocal, WeightFactor, NDof, NDof)
                    FiniteElementKernels.AddMatrices(ElementStiffness, KLocal, NDof, NDof)
                End If
                ' The stress from this pass overwrites Stresses in place, so the next iteration of
                ' the same step adds its increment to this value.
                Stresses(1, ModelData.LocalElements(iel).GlobalName, i) = Sigma(1)
                Stresses(2, ModelData.LocalElements(iel).GlobalName, i) = Sigma(2)
                Stresses(3, ModelData.LocalElements(iel).GlobalName, i) = Sigma(3)
                Stresses(4, ModelData.LocalElements(iel).GlobalName, i) = Sigma(4)
                ' The internal force is Sigma as a 1 by 4 row times B, weighted and summed over
                ' the Gauss points. For example, a row entry of 10 with a WeightFactor of 0.5 adds
                ' 5 to ElementForces.
                For j = 1 To NStress
                    SigmaRow(1, j) = Sigma(j)
                Next j
                FiniteElementKernels.MultiplyMatrices(SigmaRow, BMat, NodalForceRow, 1, NStress, NDof)
                For j = 1 To NDof
                    ElementForces(j) = ElementForces(j) + NodalForceRow(1, j) * WeightFactor
                Next j
            Next i
            ' The scatter adds rather than assigns, so DOFs shared by neighbouring elements
            ' collect every element's contribution.
            For i = 1 To NDof
                If ElementDofs(iel, i) <> 0 Then
                    InternalForces(ElementDofs(iel, i)) = InternalForces(ElementDofs(iel, i)) + ElementForces(i)
                End If
            Next i
            ' Only active segments whose PlaneElem is this element and whose Behaviour matches the
            ' table string are checked. Their axial force from SegmentForces is compared with the
            ' beam material's yield strength.
            For i = 1 To UBound(BoltSegmentSolver.Segments, 1)
                If BoltSegmentSolver.Segments(i).Stage <= CurrentStage Then
                    If BoltSegmentSolver.Segments(i).Behaviour = StringTable.GetString(24264) And BoltSegmentSolver.Segments(i).PlaneElem = ModelData.LocalElements(iel).GlobalName Then
                        If Math.Abs(SegmentForces(i, 1)) > ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(i).MaterialType).YieldStrength Then
                            If Not BoltSegmentSolver.Segments(i).Yielded Then
                                ' The four components are equal and opposite at the two ends,
                                ' along the segment angle Beta. They are expanded to element DOFs
                                ' by BuildElementMatrices and subtracted from InternalForces.
                                AxialForces(1, 1) = Math.Abs(Math.Abs(SegmentForces(i, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(i).MaterialType).YieldStrength) * Math.Cos(BoltSegmentSolver.Segments(i).Beta)
                                AxialForces(2, 1) = Math.Abs(Math.Abs(SegmentForces(i, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(i).MaterialType).YieldStrength) * Math.Sin(BoltSegmentSolver.Segments(i).Beta)
                                AxialForces(3, 1) = -Math.Abs(Math.Abs(SegmentForces(i, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(i).MaterialType).YieldStrength) * Math.Cos(BoltSegmentSolver.Segments(i).Beta)
                                AxialForces(4, 1) = -Math.Abs(Math.Abs(SegmentForces(i, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(i).MaterialType).YieldStrength) * Math.Sin(BoltSegmentSolver.Segments(i).Beta)
                                ElementMath.BuildElementMatrices(i, AxialForces, EndForces)
                                For j = 1 To NDof
                                    If ElementDofs(iel, j) <> 0 Then
                                        InternalForces(ElementDofs(iel, j)) = InternalForces(ElementDofs(iel, j)) - EndForces(j, 1)
                                    End If
                                Next j
                            End If
                            ' The end forces are subtracted only in the pass where the flag goes
                            ' from False to True. Because InternalForces is rebuilt every
                            ' iteration, later iterations of the same step no longer include them.
                            BoltSegmentSolver.Segments(i).Yielded = True
                        Else
                            BoltSegmentSolver.Segments(i).Yielded = False
                        End If
                    End If
                End If
            Next i
            ' The segment stiffness for this element is added into ElementStiffness before the
            ' combined block is scattered, so both share one scatter through ElementDofs.
            If ResultBuffers.UpdateStiffness = 1 Then
                BoltSegmentSolver.AssembleGlobal(ModelData.LocalElements(iel).GlobalName, SegmentStiffness, CurrentStage)
                StiffnessAssembler.AddMatrixBlock(NDof, ElementStiffness, SegmentStiffness)
                StiffnessAssembler.ScatterElementVector(StiffnessProfile, ElementStiffness, ElementDofs, ColumnHeights, NDof, iel)
            End If
        Next iel

        ' BoltIndex counts only active bolts that match both table strings, and it selects the
        ' matching BoltForces row.
        BoltIndex = 0
        For i = 1 To UBound(ModelData.BoltElementTypes, 1)
            If ModelData.BoltElementTypes(i).Stage <= CurrentStage Then
                If ModelData.BoltElementTypes(i).Behaviour = StringTable.GetString(24264) And ModelData.BoltElementTypes(i).ModelType = StringTable.GetString(24256) Then
                    BoltIndex += 1
                    ' The yield test and the once-per-flag-change subtraction follow the same
                    ' pattern as the segments above.
                    If Math.Abs(BoltForces(BoltIndex, 1)) > ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(i).MaterialType).YieldStrength Then
                        If Not ModelData.BoltElementTypes(i).Yielded Then
                            ' A zero x span means a vertical member. An angle of about plus or minus pi/2
                            ' by the sign of the y difference avoids dividing by zero.
                            If ModelData.BoltElementTypes(i).x(2) - ModelData.BoltElementTypes(i).x(1) <> 0 Then
                                Angle = Math.Atan2(ModelData.BoltElementTypes(i).Y(2) - ModelData.BoltElementTypes(i).Y(1), ModelData.BoltElementTypes(i).x(2) - ModelData.BoltElementTypes(i).x(1))
                            Else
                                Angle = If(ModelData.BoltElementTypes(i).Y(2) - ModelData.BoltElementTypes(i).Y(1) < 0, -1.57079635, 1.57079635)
                            End If
                            ' For example, with an x span of 3 and a y span of 4, the angle gives
                            ' cos 0.6 and sin 0.8, so a force of 10 yields components 6, 8, -6 and
                            ' -8.
                            AxialForces(1, 1) = Math.Abs(Math.Abs(BoltForces(BoltIndex, 1))) * Math.Cos(Angle)
                            AxialForces(2, 1) = Math.Abs(Math.Abs(BoltForces(BoltIndex, 1))) * Math.Sin(Angle)
                            AxialForces(3, 1) = -Math.Abs(Math.Abs(BoltForces(BoltIndex, 1))) * Math.Cos(Angle)
                            AxialForces(4, 1) = -Math.Abs(Math.Abs(BoltForces(BoltIndex, 1))) * Math.Sin(Angle)
                            ' Bolt end forces span twice the element DOF count of the ElementType.
                            Select Case SimulationState.ElementType
                                Case 1
                                    BoltDofs = 12
                                Case 2
                                    BoltDofs = 24
                                Case 3
                                    BoltDofs = 16
                                Case 4
                                    BoltDofs = 32
                            End Select
                            ' BoltDofs is twice the element DOF count, and EndForces is
                            ' reallocated to match before AssembleElementMatrix fills it.
                            ReDim EndForces(BoltDofs, 1)
                            ElementMath.AssembleElementMatrix(i, AxialForces, EndForces)
                            For j = 1 To BoltDofs
                                ' End forces go to the global DOFs listed in row i of
                                ' SimulationState.Matrix. Zero entries have no equation and are
                                ' skipped.
                                If SimulationState.Matrix(i, j) <> 0 Then
                                    InternalForces(SimulationState.Matrix(i, j)) = InternalForces(SimulationState.Matrix(i, j)) - EndForces(j, 1)
                                End If
                            Next j
                        End If
                        ModelData.BoltElementTypes(i).Yielded = True
                    Else
                        ModelData.BoltElementTypes(i).Yielded = False
                    End If
                End If
            End If
        Next i

        For i = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
            If ModelData.GeosyntheticElementTypes(i).Stage <= CurrentStage Then
                If ModelData.GeosyntheticElementTypes(i).Behaviour = StringTable.GetString(24264) Then
                    If Math.Abs(GeoForces(i, 1)) > ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).YieldStrength Then
                        If Not ModelData.GeosyntheticElementTypes(i).Yielded Then
                            If ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).x - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).x <> 0 Then
                                Angle = Math.Atan2(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).Y, ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).x - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).x)
                            Else
                                Angle = If(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).Y < 0, -1.57079635, 1.57079635)
                            End If
                            ' Geosynthetics use the absolute force along the line joining their
                            ' two nodes, split into four components at two DOFs per end.
                            AxialForces(1, 1) = Math.Abs(GeoForces(i, 1)) * Math.Cos(Angle)
                            AxialForces(2, 1) = Math.Abs(GeoForces(i, 1)) * Math.Sin(Angle)
                            AxialForces(3, 1) = -Math.Abs(GeoForces(i, 1)) * Math.Cos(Angle)
                            AxialForces(4, 1) = -Math.Abs(GeoForces(i, 1)) * Math.Sin(Angle)
                            ' Row i of SimulationState.Backup lists the geosynthetic's four global
                            ' DOFs. Zero entries are skipped.
                            For j = 1 To 4
                                If SimulationState.Backup(i, j) <> 0 Then
                                    InternalForces(SimulationState.Backup(i, j)) = InternalForces(SimulationState.Backup(i, j)) - AxialForces(j, 1)
                                End If
                            Next j
                        End If
                        ModelData.GeosyntheticElementTypes(i).Yielded = True
                    Else
                        ModelData.GeosyntheticElementTypes(i).Yielded = False
                    End If
                End If
            End If
        Next i

        ' Yielded bolts and geosynthetics get no stiffness, while liners always do once active.
        ' Each running count selects the row of the DOF table passed to the scatter, and counts
        ' every active member, yielded or not, as the tables have a row for each.
        If ResultBuffers.UpdateStiffness = 1 Then
            BoltCount = 0
            For iel = 1 To UBound(ModelData.BoltElementTypes, 1)
                ' BoltCount increases before the yield test, so a yielded bolt still uses up its
                ' row and the bolts after it keep their row numbers in SimulationState.Matrix.
                If ModelData.BoltElementTypes(iel).ModelType = StringTable.GetString(24256) And ModelData.BoltElementTypes(iel).Stage <= CurrentStage Then BoltCount += 1
                If ModelData.BoltElementTypes(iel).ModelType = StringTable.GetString(24256) And ModelData.BoltElementTypes(iel).Stage <= CurrentStage And Not ModelData.BoltElementTypes(iel).Yielded Then
                    Select Case SimulationState.ElementType
                        Case 1
                            ElementGeometry.ComputeProperties(BoltStiffness, iel)
                            StiffnessAssembler.ScatterElementVector(StiffnessProfile, BoltStiffness, SimulationState.Matrix, ColumnHeights, 12, BoltCount)
                        Case 2
                            ElementGeometry.ComputeProperties(BoltStiffness, iel)
                            StiffnessAssembler.ScatterElementVector(StiffnessProfile, BoltStiffness, SimulationState.Matrix, ColumnHeights, 24, BoltCount)
                        Case 3
                            ElementGeometry.ComputeProperties(BoltStiffness, iel)
                            StiffnessAssembler.ScatterElementVector(StiffnessProfile, BoltStiffness, SimulationState.Matrix, ColumnHeights, 16, BoltCount)
                        Case 4
                            ElementGeometry.ComputeProperties(BoltStiffness, iel)
                            StiffnessAssembler.ScatterElementVector(StiffnessProfile, BoltStiffness, SimulationState.Matrix, ColumnHeights, 32, BoltCount)
                    End Select
                End If
            Next iel
            GeoCount = 0
            For iel = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
                If ModelData.GeosyntheticElementTypes(iel).Stage <= CurrentStage Then GeoCount += 1
                If ModelData.GeosyntheticElementTypes(iel).Stage <= CurrentStage And Not ModelData.GeosyntheticElementTypes(iel).Yielded Then
                    ' Each active geosynthetic that has not yielded gets a fresh 4 by 4 bar
                    ' matrix, scattered through the DOF rows in SimulationState.Backup.
                    ReDim GeoStiffness(4, 4)
                    BoltSegmentSolver.AssembleBarElement(GeoStiffness, iel)
                    StiffnessAssembler.ScatterElementVector(StiffnessProfile, GeoStiffness, SimulationState.Backup, ColumnHeights, 4, GeoCount)
                End If
            Next iel
            LinerCount = 0
            ' Liners are scattered with a 6 by 6 matrix through SimulationState.Reserve, and
            ' LinerCount picks the row.
            For iel = 1 To UBound(ModelData.LinerElementTypes, 1)
                If ModelData.LinerElementTypes(iel).Stage <= CurrentStage Then
                    LinerCount += 1
                    ReDim LinerStiffness(6, 6)
                    BoltSegmentSolver.BuildLocalMatrix(iel, LinerStiffness)
                    StiffnessAssembler.ScatterElementVector(StiffnessProfile, LinerStiffness, SimulationState.Reserve, ColumnHeights, 6, LinerCount)
                End If
            Next iel
        End If
    End Sub

End Module
