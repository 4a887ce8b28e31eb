''' <summary>
''' Runs a staged 2D finite-element model: load-stepped elastic-plastic equilibrium with structural
''' members, confined and unconfined steady seepage, and pore pressures from groundwater lines. Each
''' stage starts with BuildLocalNumbering refreshing NodeNums, then assembles and factorises a
''' skyline matrix. AnalysisSettings solves each load step repeatedly, calling ProcessElements to
''' return stresses to the yield surface with the 4×4 helpers, form internal forces and the
''' residual, and optionally rebuild kv. InitializeModel and RunIterations solve one head per active
''' node and recover flows and velocities. RunIterations repeats assembly and solve while
''' MapDegreesOfFreedom marks dry nodes. State passes through SimulationState, ModelData and
''' ResultBuffers.
''' </summary>
Module AnalysisRunner

    ''' <summary>
    ''' Runs the staged elastic-plastic analysis. For each construction stage it renumbers the
    ''' active mesh, assembles and factorises the stiffness, then applies the stage load in steps.
    ''' Each step iterates until the out-of-balance ratio drops below tolerance or maxIterations is
    ''' reached. Step results go to NonlinearReport.
    ''' </summary>
    Public Sub AnalysisSettings(ByRef stepCount As Short, ByRef tolerance As Single, ByRef maxIterations As Short)
        ' Largest absolute entry of totalDisp over the 2 × NumberOfNodes global DOFs. It is
        ' refreshed after each load step and goes into the report.
        Dim maxDisp As Double
        Dim segDisp(,) As Double
        Dim segForces(,) As Double
        Dim nn As Integer
        Dim nels As Integer
        Dim stresses(,,) As Double
        Dim strainState(,) As Double
        ' stageStresses keeps the stress at the end of each stage, indexed by component, element,
        ' integration point and stage, so ProcessElements can subtract the previous stage's state.
        ' oldStageStresses has the same shape.
        Dim stageStresses(,,,) As Double
        Dim oldStageStresses(,,,) As Double
        Dim loadSteps As Short
        Dim ndof As Short
        Dim nip As Short
        ' Loop flag for the equilibrium iterations: 0 while iterating, 1 once the residual ratio
        ' has passed the tolerance test.
        Dim converged As Short
        Dim kv() As Double
        Dim residualRatio As Double
        Dim oldStresses(,,) As Double
        Dim pointLoads() As Double
        Dim linerResults(,) As Double
        Dim geoDisp(,) As Double
        Dim boltDisp(,) As Double
        ' increments is sized for all 2 × NumberOfNodes global DOFs. CopyMappedValues maps the
        ' local stage vectors into it for the bolt and segment routines, which work in global
        ' numbering.
        Dim increments() As Double
        Dim linerValues(,) As Double
        Dim linerDisp(,) As Double
        ' stepDisp sums the solved increments of the current load step, stageDisp sums the
        ' finished steps of the current stage, and stageDispSoFar is their sum, rebuilt every
        ' iteration.
        Dim stepDisp() As Double
        Dim stageDisp() As Double
        Dim stageDispSoFar() As Double
        ' kdiag holds, for each equation, the position of its diagonal in the skyline vector kv.
        ' The factorise and solve routines both need it.
        Dim kdiag() As Integer
        ' steering maps each element DOF to an equation number, with 0 for a DOF that has no
        ' equation.
        Dim steering(,) As Integer
        Dim geoForces(,) As Double
        Dim boltForces(,) As Double
        ' Accumulated plastic multiplier per integration point and element, in that index order,
        ' which is the reverse of the order used by stresses.
        Dim plasticMultipliers(,) As Double
        ' Displacements summed over all stages in global DOF numbering.
        Dim totalDisp() As Double
        ' Keeps the stage's excavation load vector so every load step can take a scaled share of
        ' it.
        Dim initialLoads() As Double
        Dim proceed As Boolean
        Dim stage As Short
        Dim i, j As Integer
        Dim neq As Integer
        Dim iteration As Short
        Dim loadStep As Short
        Dim loadFactor As Double
        Dim stepFactor As Double
        Dim residual() As Double
        Dim internalForces() As Double
        Dim dispIncrement() As Double
        Dim externalLoads() As Double
        Dim boltCount As Short
        Dim linerForces(,) As Double
        Dim extraDofs As Short
        Dim linerNode As Short

        ' ElementType picks the element: 1 has 1 integration point and 6 unknowns, 2 has 3 and 12, 3
        ' has 4 and 8, 4 has 4 and 16. Any other value leaves nip and ndof at 0 and these arrays
        ' unallocated.
        Select Case SimulationState.ElementType
            Case 1
                nip = 1
                ndof = 6
                ReDim stresses(4, SimulationState.NumberOfElements, nip)
                ReDim oldStresses(4, SimulationState.NumberOfElements, nip)
                ReDim strainState(SimulationState.NumberOfElements, nip)
                ReDim stageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
                ReDim oldStageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
            Case 2
                nip = 3
                ndof = 12
                ReDim stresses(4, SimulationState.NumberOfElements, nip)
                ReDim oldStresses(4, SimulationState.NumberOfElements, nip)
                ReDim strainState(SimulationState.NumberOfElements, nip)
                ReDim stageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
                ReDim oldStageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
            Case 3
                nip = 4
                ndof = 8
                ReDim stresses(4, SimulationState.NumberOfElements, nip)
                ReDim oldStresses(4, SimulationState.NumberOfElements, nip)
                ' For element type 3, strainState gets one more point column than nip: five
                ' columns for four points. The other types use nip columns.
                ReDim strainState(SimulationState.NumberOfElements, nip + 1)
                ReDim stageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
                ReDim oldStageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
            Case 4
                nip = 4
                ndof = 16
                ReDim stresses(4, SimulationState.NumberOfElements, nip)
                ReDim oldStresses(4, SimulationState.NumberOfElements, nip)
                ReDim strainState(SimulationState.NumberOfElements, nip)
                ReDim stageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
                ReDim oldStageStresses(4, SimulationState.NumberOfElements, nip, UBound(ModelData.StagedTypes))
        End Select

        ' Zeroed once for the whole run, so a point's multiplier carries from stage to stage. Only
        ' the VonMisesReturnAlgorithm 2 branch of ProcessElements reads and writes it.
        ReDim plasticMultipliers(nip, SimulationState.NumberOfElements)
        For i = 1 To nip
            For j = 1 To SimulationState.NumberOfElements
                plasticMultipliers(i, j) = 0
            Next
        Next
        ReDim steering(SimulationState.NumberOfElements, ndof)
        ' Global equation count of two DOFs per node, used here to size totalDisp and increments.
        ' Each stage later resets neq to its own active count.
        neq = 2 * SimulationState.NumberOfNodes
        ReDim totalDisp(neq)
        FiniteElementKernels.ClearVector(totalDisp, neq)
        ReDim increments(neq)
        FiniteElementKernels.ClearVector(increments, neq)
        ' The kernels receive the stress arrays once, before any stage runs, so any values they
        ' place there are the starting stresses of stage 1.
        FiniteElementKernels.AssembleElementMatrices(stresses, oldStresses, nip, SimulationState.NumberOfElements)
        FiniteElementKernels.AssembleElementMatrices3D(stageStresses, oldStageStresses, nip, SimulationState.NumberOfElements)
        ' Loops start at 1 because every array here is used 1-based. Index 0 of each dimension is
        ' not touched.
        For i = 1 To UBound(strainState, 1)
            For j = 1 To UBound(strainState, 2)
                strainState(i, j) = 0
            Next
        Next

        ReDim linerResults(UBound(ModelData.LinerElementTypes), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes)
            For j = 1 To 6
                linerResults(i, j) = 0
            Next
        Next

        ReDim boltDisp(UBound(ModelData.BoltElementTypes), 2)
        ReDim boltForces(UBound(ModelData.BoltElementTypes), 2)
        ' boltCount numbers only the bolts whose ModelType matches StringTable 24036, so only the
        ' first boltCount rows are zeroed here.
        boltCount = 0
        For i = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(i).ModelType = StringTable.GetString(24036) Then
                boltCount += 1
                For j = 1 To 2
                    boltDisp(boltCount, j) = 0
                    boltForces(boltCount, j) = 0
                Next
            End If
        Next

        ReDim geoDisp(UBound(ModelData.GeosyntheticElementTypes), 2)
        ReDim geoForces(UBound(ModelData.GeosyntheticElementTypes), 2)
        For i = 1 To UBound(ModelData.GeosyntheticElementTypes)
            For j = 1 To 2
                geoDisp(i, j) = 0
                geoForces(i, j) = 0
            Next
        Next

        ReDim linerDisp(UBound(ModelData.LinerElementTypes), 2)
        ReDim linerForces(UBound(ModelData.LinerElementTypes), 4)
        ReDim linerValues(UBound(ModelData.LinerElementTypes), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes)
            linerDisp(i, 1) = 0
            linerDisp(i, 2) = 0
            linerForces(i, 1) = 0
            linerForces(i, 2) = 0
            linerForces(i, 3) = 0
            linerForces(i, 4) = 0
        Next

        ' Both tables are dropped so that the ReDim Preserve at the start of each stage builds
        ' them fresh for this run, rather than keeping rows from an earlier run.
        ModelData.GaussStresses3 = Nothing
        ModelData.Displacements4 = Nothing
        ' proceed turns False when a load step uses all maxIterations. That ends the step loop and
        ' then the stage loop.
        proceed = True

        ' Element types 1 and 2 prepare BoltSegmentSolver, and the others prepare ElementGeometry.
        ' BoltSegmentSolver.Segments is read right after for every type, so it must already be
        ' allocated whichever branch runs.
        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            BoltSegmentSolver.Initialize()
        Else
            ElementGeometry.Initialize()
        End If

        ' Segment yield flags are cleared once for the whole run, not per stage. ProcessElements
        ' then sets and clears them as segment forces cross yield.
        For i = 1 To UBound(BoltSegmentSolver.Segments)
            BoltSegmentSolver.Segments(i).Yielded = False
        Next

        ' One pass per construction stage. Each stage builds on the stresses, stageStresses,
        ' plastic multipliers and totalDisp left by the earlier ones.
        For stage = 1 To UBound(ModelData.StagedTypes)
            ' Segment displacement and force tables are created only in stage 1 and then carried
            ' through the later stages, so their values persist across stage boundaries.
            If stage = 1 Then
                ReDim segDisp(UBound(BoltSegmentSolver.Segments), 6)
                ReDim segForces(UBound(BoltSegmentSolver.Segments), 6)
                For i = 1 To UBound(BoltSegmentSolver.Segments)
                    For j = 1 To 2
                        segDisp(i, j) = 0
                        segForces(i, j) = 0
                    Next
                Next
            End If

            ' The dimensions are the same every stage (segment count + 1 rows, six columns per
            ' stage), so Preserve keeps the columns written by earlier stages.
            ReDim Preserve ModelData.Displacements4(UBound(BoltSegmentSolver.Segments) + 1, 6 * UBound(ModelData.StagedTypes))
            ReDim Preserve ModelData.GaussStresses3(UBound(BoltSegmentSolver.Segments) + 1, 6 * UBound(ModelData.StagedTypes))
            ' NodeNums is cleared before renumbering so no local name survives from the previous
            ' stage. A LocalName of 0 then marks a node that is inactive in this stage, as the
            ' liner DOF count below relies on.
            ReDim ModelData.NodeNums(SimulationState.NumberOfNodes)

            ' BuildLocalNumbering returns, by reference, the number of active nodes nn and active
            ' elements nels for this stage.
            ExcavationStageSolver.BuildLocalNumbering(stage, nn, nels)
            ReDim ResultBuffers.Buckets(nn)
            ReDim ResultBuffers.Indices(nn)
            ' Two displacement DOFs per active node. Liner DOFs are added further down.
            neq = 2 * nn
            ' ClearFixedDisplacements works on Buckets and Indices before AssignDofIndices and
            ' BuildGlobalDofMap read them to number the equations.
            ExcavationStageSolver.ClearFixedDisplacements(nn, SimulationState.NumberOfFixedNodes, ResultBuffers.Buckets, ResultBuffers.Indices, stage)
            ExcavationStageSolver.AssignDofIndices(nn, neq, ResultBuffers.Buckets, ResultBuffers.Indices)
            SimulationState.Epoch = neq
            ExcavationStageSolver.BuildGlobalDofMap(SimulationState.Epoch, ResultBuffers.Buckets, ResultBuffers.Indices)

            ' Each liner node adds DOFs once, for the first liner of an active stage that uses it.
            ' It adds 3 when its global node lies past NodeTypes or has LocalName 0 in this stage,
            ' otherwise 1. For example, one liner node on an active solid node and one off the
            ' mesh give extraDofs = 1 + 3 = 4.
            extraDofs = 0
            For i = 1 To UBound(ModelData.NodeLinerTypes)
                linerNode = CShort(ModelData.NodeLinerTypes(i).LocalNode)
                For j = 1 To UBound(ModelData.LinerElementTypes)
                    If ModelData.LinerElementTypes(j).Stage <= stage Then
                        If linerNode = ModelData.LinerElementTypes(j).LNodes(1) Or linerNode = ModelData.LinerElementTypes(j).LNodes(2) Then
                            If ModelData.NodeLinerTypes(i).GlobalNode > UBound(ModelData.NodeTypes) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(i).GlobalNode).LocalName = 0 Then
                                extraDofs += 3
                            Else
                                extraDofs += 1
                            End If
                            Exit For
                        End If
                    End If
                Next
            Next

            ' All work vectors are reallocated to the stage's full size. ReDim fills them with
            ' zeros, so stageDisp and stageDispSoFar start each stage at zero.
            neq = neq + extraDofs
            ReDim residual(neq)
            ReDim initialLoads(neq)
            ReDim internalForces(neq)
            ReDim dispIncrement(neq)
            ReDim externalLoads(neq)
            ReDim stepDisp(neq)
            ReDim stageDisp(neq)
            ReDim stageDispSoFar(neq)

            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(maxIterations)
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)

            ' pointLoads is created only when NumberOfPrescribedDisplacements is nonzero. Otherwise it stays Nothing and
            ' is passed as Nothing to AccumulateLoads.
            If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
                ReDim pointLoads(neq)
                FiniteElementKernels.ClearVector(pointLoads, neq)
            End If

            ' kv is not allocated here. AssembleGlobalSystem receives it by reference, together
            ' with kdiag, residual and steering, for this stage's active elements.
            ReDim kdiag(neq)
            SimulationState.PlaneState = 3
            ' PlaneState is fixed at 3 here and is read again by ApplyExcavationLoads and by
            ' AssembleElements at the end of the stage.
            StiffnessAssembler.AssembleGlobalSystem(nip, SimulationState.PlaneState, nels, neq, kv, kdiag, residual, steering, ResultBuffers.Buckets, ResultBuffers.Indices, SimulationState.SteadyState, stage, strainState)
            ' ApplyExcavationLoads works into residual, which is then copied to initialLoads. Each
            ' load step takes its share from that copy, not from residual.
            ExcavationStageSolver.ApplyExcavationLoads(stage, nip, SimulationState.PlaneState, ResultBuffers.Buckets, ResultBuffers.Indices, stresses, residual)
            FiniteElementKernels.CopyVectorRange(residual, initialLoads, neq)
            ' Spring and prescribed-displacement terms go into kv before the factorisation, so
            ' every solve in the stage includes them.
            StiffnessAssembler.ApplyStageForces(SimulationState.NumberOfSprings, kdiag, kv, ResultBuffers.Buckets, ResultBuffers.Indices, stage)
            If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
                StiffnessAssembler.ApplyPointLoads(SimulationState.NumberOfPrescribedDisplacements, kdiag, kv, ResultBuffers.Buckets, ResultBuffers.Indices, pointLoads, stage)
            End If
            ' The factorisation happens once per stage. The load steps reuse it unless UpdateStiffness is 1.
            MatrixSolvers.FactorCholeskyBand(kv, kdiag, neq)
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(Integer.MaxValue)

            ' Each step adds an equal fraction: LoadIncrement 4 gives load factors 0.25, 0.5, 0.75 and 1.0.
            ' The fraction stays 1/LoadIncrement even when stepCount steps are used, so LoadIncrement 10 with
            ' stepCount 4 stops that stage at 0.4 of its load.
            stepFactor = 1 / SimulationState.LoadIncrement
            ' loadFactor restarts at 0 in every stage, so each stage's factors run upward from
            ' stepFactor.
            loadFactor = 0
            ' loadSteps is never reset between stages. With an AnalysisStrategy other than 6 or 2, a stage
            ' repeats the previous stage's step count, and the first stage gets 0 steps.
            If SimulationState.AnalysisStrategy = 6 Then
                loadSteps = CShort(SimulationState.LoadIncrement)
            End If
            If SimulationState.AnalysisStrategy = 2 Then
                If stage < ResultBuffers.StageStart Then
                    loadSteps = CShort(SimulationState.LoadIncrement)
                End If
                If stage = ResultBuffers.StageStart Then
                    loadSteps = stepCount
                End If
                If stage > ResultBuffers.StageStart Then
                    loadSteps = 0
                End If
            End If

            ' With stepCount 0, the step progress bar gets a maximum of 1 instead of loadSteps.
            If stepCount <> 0 Then
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar4MaxChanged(loadSteps)
            Else
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar4MaxChanged(1)
            End If

            For loadStep = 1 To loadSteps
                ' loadFactor is a running sum, so after three steps of 1/3 it is only close to 1.
                ' Math.Round to four places hides that in the label and the report.
                loadFactor += stepFactor
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar4ValChanged(loadStep)
                DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel4TextChanged(StringTable.GetString(23788) & stage & StringTable.GetString(23765) & loadStep & StringTable.GetString(23737) & Math.Round(loadFactor, 4))
                ' These four vectors are cleared at every step, so each step's right-hand side and
                ' its step displacement start from zero.
                FiniteElementKernels.ClearVector(residual, neq)
                FiniteElementKernels.ClearVector(dispIncrement, neq)
                FiniteElementKernels.ClearVector(externalLoads, neq)
                FiniteElementKernels.ClearVector(stepDisp, neq)
                ' dispIncrement receives the step's share of the loads, scaled by stepFactor, and
                ' becomes the right-hand side of the first solve. externalLoads receives the total
                ' to date, scaled by loadFactor, which is the target for the residual. The point,
                ' seismic and distributed loads below follow the same split.
                ElementMath.IndexHelper(dispIncrement, initialLoads, neq, stepFactor)
                ElementMath.IndexHelper(externalLoads, initialLoads, neq, loadFactor)
                ElementMath.AccumulateLoads(SimulationState.NumberOfLoads, SimulationState.NumberOfPrescribedDisplacements, ResultBuffers.Buckets, ResultBuffers.Indices, dispIncrement, pointLoads, stepFactor, stage)
                ElementMath.AccumulateLoads(SimulationState.NumberOfLoads, SimulationState.NumberOfPrescribedDisplacements, ResultBuffers.Buckets, ResultBuffers.Indices, externalLoads, pointLoads, loadFactor, stage)

                ' Seismic terms are added only when SeismicForceEvaluation is 2 and this stage's action matches
                ' StringTable 23592. They are scaled the same two ways as the loads above.
                If ResultBuffers.SeismicForceEvaluation = 2 And ModelData.StagedConstructionSeismic(stage).Action = StringTable.GetString(23592) Then
                    ElementMath.AddStiffnessTerms(ResultBuffers.NumberOfModes, stage, ResultBuffers.SeismicModalShape, ResultBuffers.Buckets, ResultBuffers.Indices, dispIncrement, stepFactor)
                    ElementMath.AddStiffnessTerms(ResultBuffers.NumberOfModes, stage, ResultBuffers.SeismicModalShape, ResultBuffers.Buckets, ResultBuffers.Indices, externalLoads, loadFactor)
                End If

                ElementMath.ApplyElementFluxes(SimulationState.NumberOfDistributedLoads, ResultBuffers.Buckets, ResultBuffers.Indices, dispIncrement, stage, stepFactor)
                ElementMath.ApplyElementFluxes(SimulationState.NumberOfDistributedLoads, ResultBuffers.Buckets, ResultBuffers.Indices, externalLoads, stage, loadFactor)

                ' Equilibrium iterations for this step. The loop ends on convergence or when
                ' iteration reaches maxIterations.
                iteration = 0
                Do
                    iteration += 1
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(iteration)
                    ' The label shows residualRatio from the previous iteration, or from the last
                    ' step before this step's first iteration. It is 0 before any ratio has been
                    ' computed.
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel3TextChanged(StringTable.GetString(23697) & iteration & StringTable.GetString(23693) & Math.Round(residualRatio, 7))
                    ' On iteration 1, dispIncrement still holds the step load and residual is
                    ' zero, so the first solve uses the load increment. Later iterations clear
                    ' dispIncrement, and the solve uses the residual that ProcessElements left.
                    If iteration <> 1 Then
                        FiniteElementKernels.ClearVector(dispIncrement, neq)
                    End If
                    FiniteElementKernels.SumVectorsSkipNaN(dispIncrement, residual, dispIncrement, neq)
                    ' The solve overwrites dispIncrement with the displacement increment, using
                    ' the kv factorised most recently.
                    MatrixSolvers.SolveCholeskyBand(kv, dispIncrement, kdiag, neq)
                    ' ProcessElements adds into residual and internalForces, so both must start at
                    ' zero in each iteration.
                    FiniteElementKernels.ClearVector(residual, neq)
                    FiniteElementKernels.ClearVector(internalForces, neq)
                    ' With UpdateStiffness 1, kv is cleared here, rebuilt inside ProcessElements and
                    ' refactorised below, giving a new tangent every iteration. Otherwise the
                    ' matrix factorised at the start of the stage is reused.
                    If ResultBuffers.UpdateStiffness = 1 Then
                        FiniteElementKernels.ClearVector(kv, UBound(kv))
                    End If

                    ' SimulationState.Stage is 2 inside the iterations and 1 for the end-of-stage
                    ' calls. The bolt and segment routines receive it as an argument.
                    SimulationState.Stage = 2
                    ' The sum is capped at 2 × NumberOfNodes and at the upper bound of both arrays, so
                    ' it never goes past either vector. Entries above the cap are not accumulated.
                    Dim limit As Integer = 2 * SimulationState.NumberOfNodes
                    If stepDisp.Count() - 1 < limit Then
                        limit = stepDisp.Count() - 1
                    End If
                    If dispIncrement.Count() - 1 < limit Then
                        limit = dispIncrement.Count() - 1
                    End If
                    ' stepDisp gathers every increment of this step, so once the iterations end it
                    ' holds the step's full displacement.
                    FiniteElementKernels.SumVectorsSkipNaN(stepDisp, dispIncrement, stepDisp, limit)
                    ' The yield checks see the stage's increment so far, as the end of the stage writes it.
                    FiniteElementKernels.SumVectorsSkipNaN(stageDisp, stepDisp, stageDispSoFar, neq)
                    ' The member routines see stageDispSoFar mapped to global DOFs. They fill
                    ' segForces, boltForces and geoForces, which ProcessElements compares with
                    ' yield strength.
                    ElementMath.CopyMappedValues(increments, linerValues, stageDispSoFar, SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, stage)
                    BoltSegmentSolver.BuildElementMatrices(stage, increments, segDisp, SimulationState.Stage, segForces)
                    BoltSegmentSolver.AssembleElementMatrices(stage, increments, boltDisp, SimulationState.Stage, boltForces)
                    BoltSegmentSolver.ComputeStageEndForces(UBound(ModelData.GeosyntheticElementTypes), stage, stageDispSoFar, geoDisp, geoForces)

                    ' ProcessElements updates stresses, internalForces and residual for this
                    ' iterate. It also rebuilds kv when UpdateStiffness is 1.
                    ProcessElements(kv, kdiag, dispIncrement, nels, steering, stresses, converged, iteration, maxIterations, internalForces, stageStresses, stage, plasticMultipliers, residual, externalLoads, strainState, segForces, boltForces, geoForces)

                    ' Exit For here leaves the load-step loop, not just the Do. With GeoStaticStress 2,
                    ' stage 1 gets one equilibrium pass of its first step, with no convergence
                    ' check, no totalDisp accumulation and no NonlinearReport row.
                    If SimulationState.GeoStaticStress = 2 And stage = 1 Then
                        Exit For
                    End If

                    ' The matrix takes the springs and prescribed displacements and is refactorised
                    ' only when it was rebuilt in this iteration.
                    If ResultBuffers.UpdateStiffness = 1 Then
                        StiffnessAssembler.ApplyStageForces(SimulationState.NumberOfSprings, kdiag, kv, ResultBuffers.Buckets, ResultBuffers.Indices, stage)
                        If SimulationState.NumberOfPrescribedDisplacements <> 0 Then
                            StiffnessAssembler.ApplyPointLoads(SimulationState.NumberOfPrescribedDisplacements, kdiag, kv, ResultBuffers.Buckets, ResultBuffers.Indices, pointLoads, stage)
                        End If
                        MatrixSolvers.FactorCholeskyBand(kv, kdiag, neq)
                    End If

                    If iteration = 1 Then
                        converged = 0
                    End If
                    ' residualRatio is the Euclidean norm of residual divided by that of
                    ' externalLoads; for example, norms of 0.02 and 10 give 0.002. With an
                    ' all-zero externalLoads, the Double division gives Infinity or NaN, and
                    ' neither passes the tolerance test.
                    residualRatio = BranchRouter(residual, neq) / BranchRouter(externalLoads, neq)
                    ' The first iteration never counts as converged, so a step takes at least two
                    ' iterations unless maxIterations is 1. A maxIterations of 0 or less is never
                    ' matched, and the loop then runs until convergence.
                    If Not (iteration = 1) And residualRatio < tolerance Then
                        converged = 1
                    End If
                Loop While converged = 0 And Not (iteration = maxIterations)

                ' Only after the iterations is the step's displacement folded into stageDisp and,
                ' through AccumulateFlows, into the global totalDisp and the liner arrays.
                FiniteElementKernels.SumVectorsSkipNaN(stageDisp, stepDisp, stageDisp, neq)
                ElementMath.AccumulateFlows(totalDisp, stepDisp, SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, stage, linerDisp, linerForces)
                ' With ResetDisplacementsToZero, displacements from stage 1 are dropped after every step, so the
                ' totals of later stages start from zero at the end of stage 1.
                If SimulationState.ResetDisplacementsToZero And stage = 1 Then
                    FiniteElementKernels.ClearVector(totalDisp, 2 * SimulationState.NumberOfNodes)
                End If
                ' maxDisp is taken over the accumulated global totals, not over this step's
                ' change.
                ElementMath.FindMaxAbsValue(totalDisp, 2 * SimulationState.NumberOfNodes, maxDisp)

                ' NonlinearReport grows to at least loadStep + 1 rows and keeps its column count,
                ' and the rows already present are copied across. For example, rows 0..2 with
                ' loadStep 5 give rows 0..5. Its columns must already cover four per stage.
                Dim oldTable(,) As Object = ModelData.NonlinearReport
                Dim newTable(Math.Max(loadStep, oldTable.GetLength(0) - 1), ModelData.NonlinearReport.GetLength(1) - 1) As Object
                For r As Integer = 0 To Math.Min(newTable.GetLength(0), oldTable.GetLength(0)) - 1
                    For c As Integer = 0 To Math.Min(newTable.GetLength(1), oldTable.GetLength(1)) - 1
                        newTable(r, c) = oldTable(r, c)
                    Next
                Next
                ModelData.NonlinearReport = newTable
                oldTable = Nothing

                ' Each stage owns four columns: load factor, iteration count, maximum displacement
                ' and a status string. For example, stage 2 uses columns 4 to 7.
                Dim column As Integer = 4 * (stage - 1)
                ModelData.NonlinearReport(loadStep, 0 + column) = Math.Round(loadFactor, 4)
                ModelData.NonlinearReport(loadStep, 2 + column) = Math.Round(maxDisp, 6)
                ModelData.NonlinearReport(loadStep, 1 + column) = iteration
                ' Only the iteration count decides the status. A step that reaches maxIterations
                ' gets the second string and stops the run, whatever its last ratio was.
                If iteration < maxIterations Then
                    ModelData.NonlinearReport(loadStep, 3 + column) = StringTable.GetString(24427)
                Else
                    ModelData.NonlinearReport(loadStep, 3 + column) = StringTable.GetString(24416)
                    proceed = False
                    If Not proceed Then Exit For
                End If
            Next

            ' End-of-stage stresses are kept per stage. ProcessElements subtracts the previous
            ' stage's copy when forming internal forces, so this must run before the next stage
            ' starts. Every element up to NumberOfElements is copied, not only the active ones.
            CopyLayerState(stresses, stageStresses, nip, SimulationState.NumberOfElements, stage)
            ' The end-of-stage member updates use stageDisp, the finished stage displacement, with
            ' Stage set to 1 and no force arrays.
            ElementMath.CopyMappedValues(increments, linerValues, stageDisp, SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, stage)
            ' FillIndexTable receives the accumulated totalDisp for this stage.
            ElementMath.FillIndexTable(SimulationState.NumberOfNodes, ResultBuffers.Buckets, ResultBuffers.Indices, totalDisp, stage)
            SimulationState.Stage = 1
            BoltSegmentSolver.BuildElementMatrices(stage, increments, segDisp, SimulationState.Stage, Nothing)
            BoltSegmentSolver.AssembleElementMatrices(stage, increments, boltDisp, SimulationState.Stage, Nothing)
            BoltSegmentSolver.StoreStageLoadResults(UBound(ModelData.LinerElementTypes), totalDisp, stage, linerDisp, linerForces, stageDisp, linerResults)
            BoltSegmentSolver.StoreStageDisplacements(UBound(ModelData.GeosyntheticElementTypes), totalDisp, stage, stageDisp, geoDisp)
            ' WriteElementStresses and AssembleElements run last, after every stage vector has
            ' been updated. AssembleElements reads the PlaneState value fixed earlier in the
            ' stage.
            ElementMath.WriteElementStresses(SimulationState.ElementType, nels, nip, stresses, oldStresses, stage)
            ElementAssembler.AssembleElements(SimulationState.PlaneState, SimulationState.NumberOfElements, stage, 0)
            ' Leaves the stage loop after the step loop stopped on a step that used all its
            ' iterations, so the later stages are not run.
            If Not proceed Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' Forms the von Mises flow vector: the deviator of components 1, 2 and 4, with shear component
    ''' 3 doubled, all times 1.5 / dsbar. For example, stress (30, 0, 0, 0) with dsbar 30 has mean
    ''' 10 and gives (1, −0.5, 0, −0.5). A dsbar of 0 makes the division non-finite.
    ''' </summary>
    Public Sub ComputeDeviatoricStress(ByRef stress() As Double, ByRef dsbar As Double, ByRef result() As Double)
        Dim k As Short
        Dim mean As Double = (stress(1) + stress(2) + stress(4)) / 3
        result(1) = stress(1) - mean
        result(2) = stress(2) - mean
        result(3) = stress(3) * 2
        result(4) = stress(4) - mean
        For k = 1 To 4
            result(k) = result(k) * 1.5 / dsbar
        Next
    End Sub

    ''' <summary>
    ''' One equilibrium pass over the active elements. It turns the latest displacement increment
    ''' into strains and updates the stress at every integration point by the material's failure
    ''' criterion. It then accumulates internal forces, applies segment, bolt and geosynthetic
    ''' yielding, and writes the residual. With UpdateStiffness 1 it also rebuilds the global stiffness in kv.
    ''' </summary>
    Public Sub ProcessElements(ByRef kv() As Double, ByRef kdiag() As Integer, ByRef disps() As Double, ByRef nels As Integer, ByRef steering(,) As Integer, ByRef stresses(,,) As Double, ByRef converged As Short, ByRef iteration As Short, ByRef maxIterations As Short, ByRef internalForces() As Double, ByRef stageStresses(,,,) As Double, ByRef stage As Short, ByRef plasticMultipliers(,) As Double, ByRef residual() As Double, ByRef externalLoads() As Double, ByRef strainState(,) As Double, ByRef segmentForces(,) As Double, ByRef boltForces(,) As Double, ByRef geoForces(,) As Double)
        Dim kb(,) As Double
        Dim kBolt(,) As Double
        Dim kLiner(,) As Double
        Dim kBar(,) As Double
        Dim boltCount As Short
        Dim angle As Double
        Dim boltDofs As Short
        Dim nodalForces(,) As Double
        Dim endForces(,) As Double
        Dim dLambda As Double
        Dim denom As Double
        Dim fnew As Double
        Dim lambda As Double
        Dim fTrial As Double
        Dim diag As Short
        Dim factor As Double
        Dim tol As Double
        Dim bload() As Double
        Dim ddf(4, 4) As Double
        Dim dfA(4) As Double
        Dim dfB(4) As Double
        Dim resid(4) As Double
        Dim consMat(4, 4) As Double
        Dim outer(4, 4) As Double
        Dim prod(4, 4) As Double
        Dim hess(4, 4) As Double
        Dim corrA(4) As Double
        Dim corrB(4) As Double
        Dim dSigma(4) As Double
        Dim row(1, 4) As Double
        Dim rowA(4) As Double
        Dim proj As Double
        Dim dq1, dq2, dq3 As Double
        Dim rowB(4) As Double
        Dim m1(4, 4) As Double
        Dim m2(4, 4) As Double
        Dim m3(4, 4) As Double
        Dim ci, ri As Short
        Dim iters As Short
        Dim sigm, dsbar, lode As Double
        Dim km(,) As Double
        Dim flow(), dFlow() As Double
        Dim pl(,), plStrain(,) As Double
        Dim eld() As Double
        Dim der(,), deriv(,), forceRow(,) As Double
        Dim dee(4, 4) As Double
        Dim eps(4) As Double
        Dim sigmaInc(4) As Double
        Dim weights() As Double
        Dim sigma() As Double
        Dim sigmaRow(,), coord(,) As Double
        Dim fun() As Double
        Dim jac(2, 2) As Double
        Dim invJac(2, 2) As Double
        Dim det As Double
        Dim points(,) As Double
        Dim bee(,), beeT(,), dbee(,), btdb(,) As Double
        Dim ndof, nip, nod As Short
        Dim barCount, boltIndex, linerCount As Short

        ' tol is slightly negative, so points exactly on the yield surface, or just inside it,
        ' still count as plastic in the checks made before the increment.
        tol = -0.000001
        Dim k, iel As Integer
        Dim ni As Short
        ' Four stress components and two coordinates. The 4 × 4 tangent helpers below are fixed at
        ' this size.
        Dim nst As Short = 4
        Dim ndim As Short = 2
        ReDim flow(nst)
        ReDim dFlow(nst)
        ReDim plStrain(1, nst)
        ReDim pl(nst, nst)

        ' Nodes per element for each type. With two DOFs per node, ndof is twice nod.
        Select Case SimulationState.ElementType
            Case 1
                nod = 3
                ndof = 6
            Case 2
                nod = 6
                ndof = 12
            Case 3
                nod = 4
                ndof = 8
            Case 4
                nod = 8
                ndof = 16
        End Select

        ReDim fun(nod)
        ReDim coord(nod, 2)
        ReDim eld(ndof)
        ReDim der(2, nod)
        ReDim deriv(2, nod)
        ReDim forceRow(1, ndof)
        ReDim bload(ndof)
        ReDim nodalForces(ndof, 1)
        ReDim endForces(4, 1)
        ReDim bee(nst, ndof)
        ReDim beeT(ndof, nst)
        ReDim dbee(nst, ndof)
        ReDim btdb(ndof, ndof)

        ' Triangles take their points from SetQuadratureRule and quadrilaterals from
        ' FillGaussRule. kBolt is sized for twice the element's DOFs.
        Select Case SimulationState.ElementType
            Case 1
                nip = 1
                ReDim points(nip, 2)
                ReDim weights(nip)
                FiniteElementKernels.SetQuadratureRule(points, weights, nip)
                ReDim km(6, 6)
                ReDim kb(6, 6)
                ReDim kBolt(12, 12)
            Case 2
                nip = 3
                ReDim points(nip, 2)
                ReDim weights(nip)
                FiniteElementKernels.SetQuadratureRule(points, weights, nip)
                ReDim km(12, 12)
                ReDim kb(12, 12)
                ReDim kBolt(24, 24)
            Case 3
                nip = 4
                ReDim points(nip, 2)
                ReDim weights(nip)
                GaussTables.FillGaussRule(points, weights, nip)
                ReDim km(8, 8)
                ReDim kb(8, 8)
                ReDim kBolt(16, 16)
            Case 4
                nip = 4
                ReDim points(nip, 2)
                ReDim weights(nip)
                GaussTables.FillGaussRule(points, weights, nip)
                ReDim km(16, 16)
                ReDim kb(16, 16)
                ReDim kBolt(32, 32)
        End Select

        ReDim sigma(4)
        ReDim sigmaRow(1, 4)

        ' For each active element, displacements are gathered through steering, with 0 for DOFs
        ' that have no equation.
        For iel = 1 To nels
            FiniteElementKernels.ClearVector(bload, ndof)
            For k = 1 To ndof
                If steering(iel, k) <> 0 Then
                    eld(k) = disps(steering(iel, k))
                Else
                    eld(k) = 0
                End If
            Next
            For k = 1 To nod
                coord(k, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(k)).x
                coord(k, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(k)).Y
            Next
            ' km is rebuilt for every element, but its terms reach kv only when UpdateStiffness is
            ' 1.
            FiniteElementKernels.ZeroMatrixRange(km, ndof, ndof)

            For k = 1 To nip
                Select Case SimulationState.ElementType
                    Case 1
                        FiniteElementKernels.ComputeLinearShapeDerivatives(der, fun, points, k)
                    Case 2
                        FiniteElementKernels.ComputeQuadraticShapeDerivatives(der, fun, points, k)
                    Case 3
                        GaussTables.FillQuadShapeFunctions(der, fun, points, k)
                    Case 4
                        FiniteElementKernels.ComputeSerendipityDerivatives(der, fun, points, k)
                End Select
                ' jac = der × coord, and its inverse turns local derivatives into x and y
                ' derivatives. det scales the point's weight further down.
                FiniteElementKernels.MultiplyMatrices(der, coord, jac, ndim, nod, ndim)
                FiniteElementKernels.InvertMatrix2x2(jac, invJac, det)
                FiniteElementKernels.MultiplyMatrices(invJac, der, deriv, ndim, ndim, nod)
                FiniteElementKernels.ZeroMatrixRange(bee, nst, ndof)
                FiniteElementKernels.TransposeStrainMatrix(bee, deriv, nod)
                FiniteElementKernels.TransposeMatrixCopy(beeT, bee, nst, ndof)
                ' If the strain product throws, the whole pass ends here. Forces already added for
                ' earlier elements stay, and later elements add none.
                Try
                    StiffnessAssembler.MultiplyMatrixVector(bee, eld, nst, ndof, eps)
                Catch ex As Exception
                    Exit Sub
                End Try

                ' dee starts every point as the elastic matrix built from MaterialProperties(1)
                ' and (2). The branches below may replace it with a plastic tangent for this
                ' point's stiffness.
                FiniteElementKernels.BuildElasticityMatrixAxisymmetric(dee, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType))
                ' Label stays set after the point loop, so this element's criterion also decides
                ' how its forces are added after the loop.
                SimulationState.Label = ModelData.StrengthMaterialTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType).FailureCriteria

                Select Case SimulationState.Label
                    Case StringTable.GetString(24253)
                        Select Case ResultBuffers.VonMisesReturnAlgorithm
                            ' VonMisesReturnAlgorithm 1 uses a one-step return. dsbar of the trial stress is
                            ' compared with √3 × MaterialProperties(5); for example, MaterialProperties(5) = 10 gives a limit
                            ' of 17.32.
                            Case 1
                                ' Trial stress: the elastic increment D·ε added to the point's
                                ' stored stress.
                                StiffnessAssembler.MultiplyMatrixVector(dee, eps, nst, nst, sigmaInc)
                                sigma(1) = sigmaInc(1) + stresses(1, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(2) = sigmaInc(2) + stresses(2, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(3) = sigmaInc(3) + stresses(3, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(4) = sigmaInc(4) + stresses(4, ModelData.LocalElements(iel).GlobalName, k)
                                ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                                fnew = dsbar - Math.Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                                ' At or beyond yield, the trial stress is returned along D·a in
                                ' one step, with λ = f / (aᵀ·D·a). dee then becomes (D − D·a·aᵀ·D
                                ' / aᵀ·D·a), scaled by 1 − f / dsbar.
                                If fnew >= 0 Then
                                    ComputeDeviatoricStress(sigma, dsbar, flow)
                                    StiffnessAssembler.MultiplyMatrixVector(dee, flow, nst, nst, dFlow)
                                    denom = flow(1) * dFlow(1) + flow(2) * dFlow(2) + flow(3) * dFlow(3) + flow(4) * dFlow(4)
                                    lambda = fnew / denom
                                    sigma(1) = sigma(1) - dFlow(1) * lambda
                                    sigma(2) = sigma(2) - dFlow(2) * lambda
                                    sigma(3) = sigma(3) - dFlow(3) * lambda
                                    sigma(4) = sigma(4) - dFlow(4) * lambda
                                    BuildStrainMatrix(flow, dee, pl)
                                    ApplyRelaxation(dee, pl, denom, fnew, dsbar)
                                End If
                            ' VonMisesReturnAlgorithm 2 uses an iterative return that keeps each point's plastic
                            ' multiplier between passes.
                            Case 2
                                ' The check starts from the stored stress, before the increment. A
                                ' point already at yield (within tol) gets a consistent tangent
                                ' built with its stored multiplier, and that tangent also forms
                                ' the trial increment below.
                                sigma(1) = stresses(1, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(2) = stresses(2, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(3) = stresses(3, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(4) = stresses(4, ModelData.LocalElements(iel).GlobalName, k)
                                ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                                If dsbar - Math.Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType) > tol Then
                                    lambda = plasticMultipliers(k, ModelData.LocalElements(iel).GlobalName)
                                    ComputeDeviatoricStress(sigma, dsbar, flow)
                                    ' consMat = (I + λ·D·(P − a·aᵀ) / dsbar)⁻¹ · D, and then dee =
                                    ' consMat − consMat·a·aᵀ·consMat / (aᵀ·consMat·a).
                                    InvertFourByFour(flow, dsbar, lambda, dee, consMat)
                                    StiffnessAssembler.MultiplyMatrixVector(consMat, flow, nst, nst, dFlow)
                                    denom = flow(1) * dFlow(1) + flow(2) * dFlow(2) + flow(3) * dFlow(3) + flow(4) * dFlow(4)
                                    BuildStrainMatrix(flow, consMat, pl)
                                    SetDifferenceScaled(dee, consMat, pl, denom)
                                End If
                                StiffnessAssembler.MultiplyMatrixVector(dee, eps, nst, nst, sigmaInc)
                                sigma(1) = sigmaInc(1) + stresses(1, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(2) = sigmaInc(2) + stresses(2, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(3) = sigmaInc(3) + stresses(3, ModelData.LocalElements(iel).GlobalName, k)
                                sigma(4) = sigmaInc(4) + stresses(4, ModelData.LocalElements(iel).GlobalName, k)
                                ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                                fnew = dsbar - Math.Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                                fTrial = fnew
                                ' A positive trial value starts the return. dee is reset to
                                ' elastic, λ = f / (aᵀ·D·a) is the first estimate, and plStrain
                                ' holds the stress correction λ·D·a.
                                If fnew > 0 Then
                                    FiniteElementKernels.BuildElasticityMatrixAxisymmetric(dee, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType))
                                    ComputeDeviatoricStress(sigma, dsbar, flow)
                                    StiffnessAssembler.MultiplyMatrixVector(dee, flow, nst, nst, dFlow)
                                    denom = flow(1) * dFlow(1) + flow(2) * dFlow(2) + flow(3) * dFlow(3) + flow(4) * dFlow(4)
                                    lambda = fnew / denom
                                    plStrain(1, 1) = dFlow(1) * lambda
                                    plStrain(1, 2) = dFlow(2) * lambda
                                    plStrain(1, 3) = dFlow(3) * lambda
                                    plStrain(1, 4) = dFlow(4) * lambda
                                    sigma(1) = sigmaInc(1) + stresses(1, ModelData.LocalElements(iel).GlobalName, k) - plStrain(1, 1)
                                    sigma(2) = sigmaInc(2) + stresses(2, ModelData.LocalElements(iel).GlobalName, k) - plStrain(1, 2)
                                    sigma(3) = sigmaInc(3) + stresses(3, ModelData.LocalElements(iel).GlobalName, k) - plStrain(1, 3)
                                    sigma(4) = sigmaInc(4) + stresses(4, ModelData.LocalElements(iel).GlobalName, k) - plStrain(1, 4)
                                    ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                                    fnew = dsbar - Math.Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)

                                    iters = 0
                                    ' Each pass linearises σ = σ_old + Δσ_trial − λ·D·a together
                                    ' with the yield condition. It stops when f drops below YieldSurfaceReturnErrorTolerance
                                    ' or after MaxPlasticIterations + 1 passes, and the stress is accepted either
                                    ' way.
                                    Do
                                        iters += 1
                                        ComputeDeviatoricStress(sigma, dsbar, flow)
                                        StiffnessAssembler.MultiplyMatrixVector(dee, flow, nst, nst, dFlow)
                                        dFlow(1) = dFlow(1) * lambda
                                        dFlow(2) = dFlow(2) * lambda
                                        dFlow(3) = dFlow(3) * lambda
                                        dFlow(4) = dFlow(4) * lambda
                                        ' resid measures how far the current stress is from stored
                                        ' stress + trial increment − λ·D·a. The update below
                                        ' drives both it and the yield value towards zero.
                                        resid(1) = sigma(1) - (stresses(1, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(1) - dFlow(1))
                                        resid(2) = sigma(2) - (stresses(2, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(2) - dFlow(2))
                                        resid(3) = sigma(3) - (stresses(3, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(3) - dFlow(3))
                                        resid(4) = sigma(4) - (stresses(4, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(4) - dFlow(4))
                                        ' hess = I + λ·D·(P − a·aᵀ) / dsbar, the derivative of
                                        ' resid with respect to stress, and it is then inverted in
                                        ' place. For this 4 × 4 matrix, InvertThreeByThree takes
                                        ' its general branch.
                                        BuildOuterProduct(flow, outer)
                                        DivideMatrixInPlace(outer, dsbar)
                                        FiniteElementKernels.MultiplyMatrices(dee, outer, prod, nst, nst, nst)
                                        QuadratureRules(prod, lambda, hess)
                                        For diag = 1 To 4
                                            hess(diag, diag) = hess(diag, diag) + 1
                                        Next
                                        InvertThreeByThree(hess)
                                        row(1, 1) = flow(1)
                                        row(1, 2) = flow(2)
                                        row(1, 3) = flow(3)
                                        row(1, 4) = flow(4)
                                        FiniteElementKernels.MultiplyMatrices(row, hess, row, 1, nst, nst)
                                        rowA(1) = row(1, 1)
                                        rowA(2) = row(1, 2)
                                        rowA(3) = row(1, 3)
                                        rowA(4) = row(1, 4)
                                        ' proj is rowA dotted with resid, and denom is rowB dotted
                                        ' with the flow vector. Together they give dLambda = (f −
                                        ' proj) / denom.
                                        proj = rowA(1) * resid(1) + rowA(2) * resid(2) + rowA(3) * resid(3) + rowA(4) * resid(4)
                                        FiniteElementKernels.MultiplyMatrices(row, dee, row, 1, nst, nst)
                                        rowB(1) = row(1, 1)
                                        rowB(2) = row(1, 2)
                                        rowB(3) = row(1, 3)
                                        rowB(4) = row(1, 4)
                                        denom = rowB(1) * flow(1) + rowB(2) * flow(2) + rowB(3) * flow(3) + rowB(4) * flow(4)
                                        dLambda = (fnew - proj) / denom
                                        ' The stress update is dσ = −hess·resid −
                                        ' dLambda·hess·D·a, and λ grows by dLambda on each pass.
                                        MultiplyMatrixVector(hess, resid, corrA)
                                        MultiplyVectorAccumulate(hess, dee, flow, corrB)
                                        dSigma(1) = -corrA(1) - corrB(1) * dLambda
                                        dSigma(2) = -corrA(2) - corrB(2) * dLambda
                                        dSigma(3) = -corrA(3) - corrB(3) * dLambda
                                        dSigma(4) = -corrA(4) - corrB(4) * dLambda
                                        sigma(1) = sigma(1) + dSigma(1)
                                        sigma(2) = sigma(2) + dSigma(2)
                                        sigma(3) = sigma(3) + dSigma(3)
                                        sigma(4) = sigma(4) + dSigma(4)
                                        ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                                        fnew = dsbar - Math.Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                                        lambda = lambda + dLambda
                                    Loop Until fnew < SimulationState.YieldSurfaceReturnErrorTolerance Or iters > SimulationState.MaxPlasticIterations

                                    ' The final λ is stored for this point, so the next pass can
                                    ' build its consistent tangent before the increment.
                                    plasticMultipliers(k, ModelData.LocalElements(iel).GlobalName) = lambda
                                    ' plStrain now holds the whole correction: stored stress +
                                    ' trial increment − returned stress. Bᵀ times it, weighted,
                                    ' becomes the element's plastic body load.
                                    plStrain(1, 1) = stresses(1, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(1) - sigma(1)
                                    plStrain(1, 2) = stresses(2, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(2) - sigma(2)
                                    plStrain(1, 3) = stresses(3, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(3) - sigma(3)
                                    plStrain(1, 4) = stresses(4, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(4) - sigma(4)
                                    FiniteElementKernels.MultiplyMatrices(plStrain, bee, forceRow, 1, nst, ndof)
                                    If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
                                        factor = 0.5 * det * weights(k)
                                    Else
                                        factor = det * weights(k)
                                    End If
                                    For diag = 1 To ndof
                                        bload(diag) = bload(diag) + forceRow(1, diag) * factor
                                    Next
                                    ' The consistent tangent is then rebuilt at the returned
                                    ' stress with the final λ.
                                    ComputeDeviatoricStress(sigma, dsbar, flow)
                                    InvertFourByFour(flow, dsbar, lambda, dee, consMat)
                                    StiffnessAssembler.MultiplyMatrixVector(consMat, flow, nst, nst, dFlow)
                                    denom = flow(1) * dFlow(1) + flow(2) * dFlow(2) + flow(3) * dFlow(3) + flow(4) * dFlow(4)
                                    BuildStrainMatrix(flow, consMat, pl)
                                    SetDifferenceScaled(dee, consMat, pl, denom)
                                End If
                                ' A negative trial value resets dee to elastic. A trial value of
                                ' exactly 0 passes neither test and keeps the tangent from the
                                ' check made before the increment.
                                If fTrial < 0 Then
                                    FiniteElementKernels.BuildElasticityMatrixAxisymmetric(dee, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType))
                                End If
                        End Select
                    ' In this criterion dfA is built with MaterialProperties(7), the value
                    ' RotateStressComponents also reads, and dfB with MaterialProperties(8). The tangent pairs
                    ' them as D·dfB·dfAᵀ·D over a scalar denominator.
                    Case StringTable.GetString(24237)
                        sigma(1) = stresses(1, ModelData.LocalElements(iel).GlobalName, k)
                        sigma(2) = stresses(2, ModelData.LocalElements(iel).GlobalName, k)
                        sigma(3) = stresses(3, ModelData.LocalElements(iel).GlobalName, k)
                        sigma(4) = stresses(4, ModelData.LocalElements(iel).GlobalName, k)
                        ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                        ElementMath.RotateStressComponents(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), sigm, dsbar, lode, fnew)
                        ' At or near yield before the increment, the tangent is built from the
                        ' stored stress. dfA = ddf·σ uses the MaterialProperties(7) factors, dfB
                        ' is formed the same way with MaterialProperties(8), and the denominator
                        ' here is dfAᵀ·D·dfB.
                        If fnew >= tol Then
                            ElementMath.ComputeShearFactors(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), dsbar, lode, dq1, dq2, dq3)
                            ElementMath.BuildQuadShapeMatrices(sigma, m1, m2, m3)
                            For ri = 1 To nst
                                For ci = 1 To nst
                                    ddf(ri, ci) = m1(ri, ci) * dq1 + m2(ri, ci) * dq2 + m3(ri, ci) * dq3
                                Next
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(ddf, sigma, nst, nst, dfA)
                            ElementMath.ComputeShearFactors(SimulationState.MaterialProperties(8, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), dsbar, lode, dq1, dq2, dq3)
                            For ri = 1 To nst
                                For ci = 1 To nst
                                    ddf(ri, ci) = m1(ri, ci) * dq1 + m2(ri, ci) * dq2 + m3(ri, ci) * dq3
                                Next
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(ddf, sigma, nst, nst, dfB)
                            StiffnessAssembler.MultiplyMatrixVector(dee, dfB, nst, nst, dFlow)
                            denom = dfA(1) * dFlow(1) + dfA(2) * dFlow(2) + dfA(3) * dFlow(3) + dfA(4) * dFlow(4)
                            BuildTransformMatrices(dfB, dfA, dee, pl)
                            SubtractScaled(dee, pl, denom)
                        End If
                        ' The trial stress uses whichever dee the check left. dee then goes back
                        ' to elastic, so the return and the tangent that follows start from it.
                        StiffnessAssembler.MultiplyMatrixVector(dee, eps, nst, nst, sigmaInc)
                        sigma(1) = sigmaInc(1) + stresses(1, ModelData.LocalElements(iel).GlobalName, k)
                        sigma(2) = sigmaInc(2) + stresses(2, ModelData.LocalElements(iel).GlobalName, k)
                        sigma(3) = sigmaInc(3) + stresses(3, ModelData.LocalElements(iel).GlobalName, k)
                        sigma(4) = sigmaInc(4) + stresses(4, ModelData.LocalElements(iel).GlobalName, k)
                        ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                        FiniteElementKernels.BuildElasticityMatrixAxisymmetric(dee, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType))
                        ElementMath.RotateStressComponents(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), sigm, dsbar, lode, fnew)
                        ' Each pass moves the stress along D·dfA by f / (dfAᵀ·D·dfA) and
                        ' re-evaluates the yield value. It stops below YieldSurfaceReturnErrorTolerance or after MaxPlasticIterations + 1
                        ' passes.
                        If fnew >= 0 Then
                            dLambda = 0
                            iters = 0
                            Do
                                iters += 1
                                ElementMath.ComputeShearFactors(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), dsbar, lode, dq1, dq2, dq3)
                                ElementMath.BuildQuadShapeMatrices(sigma, m1, m2, m3)
                                For ri = 1 To nst
                                    For ci = 1 To nst
                                        ddf(ri, ci) = m1(ri, ci) * dq1 + m2(ri, ci) * dq2 + m3(ri, ci) * dq3
                                    Next
                                Next
                                StiffnessAssembler.MultiplyMatrixVector(ddf, sigma, nst, nst, dfA)
                                ElementMath.ComputeShearFactors(SimulationState.MaterialProperties(8, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), dsbar, lode, dq1, dq2, dq3)
                                ElementMath.BuildQuadShapeMatrices(sigma, m1, m2, m3)
                                For ri = 1 To nst
                                    For ci = 1 To nst
                                        ddf(ri, ci) = m1(ri, ci) * dq1 + m2(ri, ci) * dq2 + m3(ri, ci) * dq3
                                    Next
                                Next
                                StiffnessAssembler.MultiplyMatrixVector(ddf, sigma, nst, nst, dfB)
                                StiffnessAssembler.MultiplyMatrixVector(dee, dfA, nst, nst, dFlow)
                                denom = dfA(1) * dFlow(1) + dfA(2) * dFlow(2) + dfA(3) * dFlow(3) + dfA(4) * dFlow(4)
                                dLambda = fnew / denom
                                sigma(1) = sigma(1) - dFlow(1) * dLambda
                                sigma(2) = sigma(2) - dFlow(2) * dLambda
                                sigma(3) = sigma(3) - dFlow(3) * dLambda
                                sigma(4) = sigma(4) - dFlow(4) * dLambda
                                ElementMath.ComputeStressInvariants(sigma, sigm, dsbar, lode)
                                ElementMath.RotateStressComponents(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), sigm, dsbar, lode, fnew)
                            Loop Until fnew < SimulationState.YieldSurfaceReturnErrorTolerance Or iters > SimulationState.MaxPlasticIterations

                            ' After the return, the tangent is rebuilt at the new stress, this
                            ' time with dfAᵀ·D·dfA as the denominator, while the check before the
                            ' increment uses dfAᵀ·D·dfB.
                            ElementMath.ComputeShearFactors(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), dsbar, lode, dq1, dq2, dq3)
                            ElementMath.BuildQuadShapeMatrices(sigma, m1, m2, m3)
                            For ri = 1 To nst
                                For ci = 1 To nst
                                    ddf(ri, ci) = m1(ri, ci) * dq1 + m2(ri, ci) * dq2 + m3(ri, ci) * dq3
                                Next
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(ddf, sigma, nst, nst, dfA)
                            ElementMath.ComputeShearFactors(SimulationState.MaterialProperties(8, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType), dsbar, lode, dq1, dq2, dq3)
                            For ri = 1 To nst
                                For ci = 1 To nst
                                    ddf(ri, ci) = m1(ri, ci) * dq1 + m2(ri, ci) * dq2 + m3(ri, ci) * dq3
                                Next
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(ddf, sigma, nst, nst, dfB)
                            StiffnessAssembler.MultiplyMatrixVector(dee, dfA, nst, nst, dFlow)
                            denom = dfA(1) * dFlow(1) + dfA(2) * dFlow(2) + dfA(3) * dFlow(3) + dfA(4) * dFlow(4)
                            BuildTransformMatrices(dfB, dfA, dee, pl)
                            SubtractScaled(dee, pl, denom)
                        End If
                End Select

                ' MaterialProperties(3) of the material scales both the stiffness and the internal force of the
                ' point.
                If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
                    ' Triangle types take half of det × weight, and quadrilaterals take det ×
                    ' weight.
                    factor = 0.5 * det * weights(k) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                Else
                    factor = det * weights(k) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType)
                End If
                ' Bᵀ·D·B is formed at every point, but it is scaled and added to km only when kv
                ' is being rebuilt.
                FiniteElementKernels.MultiplyMatrices(dee, bee, dbee, nst, nst, ndof)
                FiniteElementKernels.TransposeMatrixCopy(beeT, bee, nst, ndof)
                FiniteElementKernels.MultiplyMatrices(beeT, dbee, btdb, ndof, nst, ndof)
                If ResultBuffers.UpdateStiffness = 1 Then
                    FiniteElementKernels.ScaleMatrixEntries(btdb, factor, ndof, ndof)
                    FiniteElementKernels.AddMatrices(km, btdb, ndof, ndof)
                End If

                ' In Visual Basic And binds tighter than Or, so this reads as the criterion from
                ' StringTable 24237, or the one from 24253 with VonMisesReturnAlgorithm 1. Changing the grouping
                ' would change which points store their stress and add internal force. The same
                ' parsing holds at the two later copies of this test.
                If SimulationState.Label = StringTable.GetString(24237) Or SimulationState.Label = StringTable.GetString(24253) And ResultBuffers.VonMisesReturnAlgorithm = 1 Then
                    stresses(1, ModelData.LocalElements(iel).GlobalName, k) = sigma(1)
                    stresses(2, ModelData.LocalElements(iel).GlobalName, k) = sigma(2)
                    stresses(3, ModelData.LocalElements(iel).GlobalName, k) = sigma(3)
                    stresses(4, ModelData.LocalElements(iel).GlobalName, k) = sigma(4)
                    For ni = 1 To nst
                        ' From stage 2 on, the force uses the stress minus the previous stage's
                        ' end stress, so only the change within this stage is balanced against
                        ' this stage's loads.
                        If stage > 1 Then
                            sigmaRow(1, ni) = sigma(ni) - stageStresses(ni, ModelData.LocalElements(iel).GlobalName, k, stage - 1)
                        Else
                            sigmaRow(1, ni) = sigma(ni)
                        End If
                    Next
                    FiniteElementKernels.MultiplyMatrices(sigmaRow, bee, forceRow, 1, nst, ndof)
                    For ni = 1 To ndof
                        bload(ni) = bload(ni) + forceRow(1, ni) * factor
                    Next
                End If

                ' VonMisesReturnAlgorithm 2 stores the trial stress less the plastic correction. Its plastic body
                ' load goes to the residual at the end of the element instead of to internal
                ' forces.
                If SimulationState.Label = StringTable.GetString(24253) And ResultBuffers.VonMisesReturnAlgorithm = 2 Then
                    stresses(1, ModelData.LocalElements(iel).GlobalName, k) = stresses(1, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(1) - plStrain(1, 1)
                    stresses(2, ModelData.LocalElements(iel).GlobalName, k) = stresses(2, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(2) - plStrain(1, 2)
                    stresses(3, ModelData.LocalElements(iel).GlobalName, k) = stresses(3, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(3) - plStrain(1, 3)
                    stresses(4, ModelData.LocalElements(iel).GlobalName, k) = stresses(4, ModelData.LocalElements(iel).GlobalName, k) + sigmaInc(4) - plStrain(1, 4)
                    sigma(1) = stresses(1, ModelData.LocalElements(iel).GlobalName, k)
                    sigma(2) = stresses(2, ModelData.LocalElements(iel).GlobalName, k)
                    sigma(3) = stresses(3, ModelData.LocalElements(iel).GlobalName, k)
                    sigma(4) = stresses(4, ModelData.LocalElements(iel).GlobalName, k)
                End If
            Next

            ' These residual entries are summed over the elements that share a DOF. The later
            ' overwrite with externalLoads − internalForces reaches only DOFs that also belong to
            ' elements of the other criteria.
            If SimulationState.Label = StringTable.GetString(24253) And ResultBuffers.VonMisesReturnAlgorithm = 2 Then
                For k = 1 To ndof
                    If steering(iel, k) <> 0 Then
                        residual(steering(iel, k)) = residual(steering(iel, k)) + bload(k)
                    End If
                Next
            End If

            ' Internal forces of the other criteria are scattered through steering and summed over
            ' the elements that share a DOF.
            If SimulationState.Label = StringTable.GetString(24237) Or SimulationState.Label = StringTable.GetString(24253) And ResultBuffers.VonMisesReturnAlgorithm = 1 Then
                For k = 1 To ndof
                    If steering(iel, k) <> 0 Then
                        internalForces(steering(iel, k)) = internalForces(steering(iel, k)) + bload(k)
                    End If
                Next
            End If

            ' Segments embedded in this element that are active and have behaviour 22855 are
            ' checked against their material's yield strength. The first pass past yield subtracts
            ' the axial force, at angle Beta, as four end forces. Later passes while still above
            ' yield add nothing, and falling back below yield clears Yielded. For example, a force
            ' of −150 with Beta 0 gives end forces (150, 0, −150, 0).
            For k = 1 To UBound(BoltSegmentSolver.Segments)
                If BoltSegmentSolver.Segments(k).Stage <= stage Then
                    If BoltSegmentSolver.Segments(k).Behaviour = StringTable.GetString(22855) And BoltSegmentSolver.Segments(k).PlaneElem = ModelData.LocalElements(iel).GlobalName Then
                        If Math.Abs(segmentForces(k, 1)) > ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(k).MaterialType).YieldStrength Then
                            If Not BoltSegmentSolver.Segments(k).Yielded Then
                                endForces(1, 1) = Math.Abs(Math.Abs(segmentForces(k, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(k).MaterialType).YieldStrength) * Math.Cos(BoltSegmentSolver.Segments(k).Beta)
                                endForces(2, 1) = Math.Abs(Math.Abs(segmentForces(k, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(k).MaterialType).YieldStrength) * Math.Sin(BoltSegmentSolver.Segments(k).Beta)
                                endForces(3, 1) = -Math.Abs(Math.Abs(segmentForces(k, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(k).MaterialType).YieldStrength) * Math.Cos(BoltSegmentSolver.Segments(k).Beta)
                                endForces(4, 1) = -Math.Abs(Math.Abs(segmentForces(k, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(k).MaterialType).YieldStrength) * Math.Sin(BoltSegmentSolver.Segments(k).Beta)
                                ' BuildElementMatrices spreads the four end forces over the
                                ' element's DOFs, which are then subtracted through steering.
                                ElementMath.BuildElementMatrices(k, endForces, nodalForces)
                                For ni = 1 To ndof
                                    If steering(iel, ni) <> 0 Then
                                        internalForces(steering(iel, ni)) = internalForces(steering(iel, ni)) - nodalForces(ni, 1)
                                    End If
                                Next
                            End If
                            BoltSegmentSolver.Segments(k).Yielded = True
                        Else
                            BoltSegmentSolver.Segments(k).Yielded = False
                        End If
                    End If
                End If
            Next

            ' With UpdateStiffness 1, the matrix from AssembleGlobal is added to km, and the sum
            ' is scattered into kv through steering.
            If ResultBuffers.UpdateStiffness = 1 Then
                BoltSegmentSolver.AssembleGlobal(ModelData.LocalElements(iel).GlobalName, kb, stage)
                StiffnessAssembler.AddMatrixBlock(ndof, km, kb)
                StiffnessAssembler.ScatterElementVector(kv, km, steering, kdiag, ndof, iel)
            End If
        Next

        ' boltCount numbers the active bolts with behaviour 22855 and ModelType 22847 in list
        ' order, and that number picks the row of boltForces.
        boltCount = 0
        For k = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(k).Stage <= stage Then
                If ModelData.BoltElementTypes(k).Behaviour = StringTable.GetString(22855) And ModelData.BoltElementTypes(k).ModelType = StringTable.GetString(22847) Then
                    boltCount += 1
                    If Math.Abs(boltForces(boltCount, 1)) > ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(k).MaterialType).YieldStrength Then
                        If Not ModelData.BoltElementTypes(k).Yielded Then
                            ' Math.Atan2 keeps the direction from the first end to the second.
                            ' Equal x values use about ±π/2, by the sign of the y difference.
                            If ModelData.BoltElementTypes(k).x(2) - ModelData.BoltElementTypes(k).x(1) <> 0 Then
                                angle = Math.Atan2(ModelData.BoltElementTypes(k).Y(2) - ModelData.BoltElementTypes(k).Y(1), ModelData.BoltElementTypes(k).x(2) - ModelData.BoltElementTypes(k).x(1))
                            Else
                                angle = If(ModelData.BoltElementTypes(k).Y(2) - ModelData.BoltElementTypes(k).Y(1) < 0, -1.57079635, 1.57079635)
                            End If
                            endForces(1, 1) = Math.Abs(Math.Abs(boltForces(boltCount, 1))) * Math.Cos(angle)
                            endForces(2, 1) = Math.Abs(Math.Abs(boltForces(boltCount, 1))) * Math.Sin(angle)
                            endForces(3, 1) = -Math.Abs(Math.Abs(boltForces(boltCount, 1))) * Math.Cos(angle)
                            endForces(4, 1) = -Math.Abs(Math.Abs(boltForces(boltCount, 1))) * Math.Sin(angle)
                            ' Bolt end forces are spread over twice the element's DOF count. Row k
                            ' of SimulationState.Matrix gives their equations, with 0 for none.
                            Select Case SimulationState.ElementType
                                Case 1
                                    boltDofs = 12
                                Case 2
                                    boltDofs = 24
                                Case 3
                                    boltDofs = 16
                                Case 4
                                    boltDofs = 32
                            End Select
                            ReDim nodalForces(boltDofs, 1)
                            ElementMath.AssembleElementMatrix(k, endForces, nodalForces)
                            For ni = 1 To boltDofs
                                If SimulationState.Matrix(k, ni) <> 0 Then
                                    internalForces(SimulationState.Matrix(k, ni)) = internalForces(SimulationState.Matrix(k, ni)) - nodalForces(ni, 1)
                                End If
                            Next
                        End If
                        ModelData.BoltElementTypes(k).Yielded = True
                    Else
                        ModelData.BoltElementTypes(k).Yielded = False
                    End If
                End If
            End If
        Next

        ' Geosynthetics follow the same first-yield rule, but their four end forces go straight to
        ' the equations in row k of SimulationState.Backup.
        For k = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(k).Stage <= stage Then
                If ModelData.GeosyntheticElementTypes(k).Behaviour = StringTable.GetString(22855) Then
                    If Math.Abs(geoForces(k, 1)) > ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(k).MaterialType).YieldStrength Then
                        If Not ModelData.GeosyntheticElementTypes(k).Yielded Then
                            If ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(2)).x - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(1)).x <> 0 Then
                                angle = Math.Atan2(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(1)).Y, ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(2)).x - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(1)).x)
                            Else
                                angle = If(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(k).Nodes(1)).Y < 0, -1.57079635, 1.57079635)
                            End If
                            endForces(1, 1) = Math.Abs(geoForces(k, 1)) * Math.Cos(angle)
                            endForces(2, 1) = Math.Abs(geoForces(k, 1)) * Math.Sin(angle)
                            endForces(3, 1) = -Math.Abs(geoForces(k, 1)) * Math.Cos(angle)
                            endForces(4, 1) = -Math.Abs(geoForces(k, 1)) * Math.Sin(angle)
                            For ni = 1 To 4
                                If SimulationState.Backup(k, ni) <> 0 Then
                                    internalForces(SimulationState.Backup(k, ni)) = internalForces(SimulationState.Backup(k, ni)) - endForces(ni, 1)
                                End If
                            Next
                        End If
                        ModelData.GeosyntheticElementTypes(k).Yielded = True
                    Else
                        ModelData.GeosyntheticElementTypes(k).Yielded = False
                    End If
                End If
            End If
        Next

        ' Residual entries are overwritten here, not summed. For DOFs of elements using criterion
        ' 24237, or 24253 with VonMisesReturnAlgorithm 1, residual = externalLoads −
        ' internalForces, and the member forces subtracted above enter through internalForces.
        For iel = 1 To nels
            SimulationState.Label = ModelData.StrengthMaterialTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).MaterialType).FailureCriteria
            If SimulationState.Label = StringTable.GetString(24237) Or SimulationState.Label = StringTable.GetString(24253) And ResultBuffers.VonMisesReturnAlgorithm = 1 Then
                For k = 1 To ndof
                    If steering(iel, k) <> 0 Then
                        residual(steering(iel, k)) = externalLoads(steering(iel, k)) - internalForces(steering(iel, k))
                    End If
                Next
            End If
        Next

        ' Structural stiffness is added only when kv is being rebuilt. Yielded bolts and
        ' geosynthetics are left out, and liners of active stages always go in. The counts pick the
        ' row of the DOF tables, which have one for every active member, yielded or not.
        If ResultBuffers.UpdateStiffness = 1 Then
            boltIndex = 0
            For iel = 1 To UBound(ModelData.BoltElementTypes)
                If ModelData.BoltElementTypes(iel).ModelType = StringTable.GetString(22847) And ModelData.BoltElementTypes(iel).Stage <= stage Then boltIndex += 1
                ' Only bolts that have not yielded add stiffness. kBolt comes from
                ' ElementGeometry.ComputeProperties and is scattered with twice the element DOF
                ' count.
                If ModelData.BoltElementTypes(iel).ModelType = StringTable.GetString(22847) And ModelData.BoltElementTypes(iel).Stage <= stage And Not ModelData.BoltElementTypes(iel).Yielded Then
                    Select Case SimulationState.ElementType
                        Case 1
                            ElementGeometry.ComputeProperties(kBolt, iel)
                            StiffnessAssembler.ScatterElementVector(kv, kBolt, SimulationState.Matrix, kdiag, 12, boltIndex)
                        Case 2
                            ElementGeometry.ComputeProperties(kBolt, iel)
                            StiffnessAssembler.ScatterElementVector(kv, kBolt, SimulationState.Matrix, kdiag, 24, boltIndex)
                        Case 3
                            ElementGeometry.ComputeProperties(kBolt, iel)
                            StiffnessAssembler.ScatterElementVector(kv, kBolt, SimulationState.Matrix, kdiag, 16, boltIndex)
                        Case 4
                            ElementGeometry.ComputeProperties(kBolt, iel)
                            StiffnessAssembler.ScatterElementVector(kv, kBolt, SimulationState.Matrix, kdiag, 32, boltIndex)
                    End Select
                End If
            Next

            barCount = 0
            For iel = 1 To UBound(ModelData.GeosyntheticElementTypes)
                If ModelData.GeosyntheticElementTypes(iel).Stage <= stage Then barCount += 1
                If ModelData.GeosyntheticElementTypes(iel).Stage <= stage And Not ModelData.GeosyntheticElementTypes(iel).Yielded Then
                    ' kBar is reallocated for every bar, so AssembleBarElement always starts from
                    ' a zero matrix.
                    ReDim kBar(4, 4)
                    BoltSegmentSolver.AssembleBarElement(kBar, iel)
                    StiffnessAssembler.ScatterElementVector(kv, kBar, SimulationState.Backup, kdiag, 4, barCount)
                End If
            Next

            linerCount = 0
            For iel = 1 To UBound(ModelData.LinerElementTypes)
                If ModelData.LinerElementTypes(iel).Stage <= stage Then
                    linerCount += 1
                    ' Each active liner gets a fresh 6 × 6 matrix, scattered through row
                    ' linerCount of SimulationState.Reserve.
                    ReDim kLiner(6, 6)
                    BoltSegmentSolver.BuildLocalMatrix(iel, kLiner)
                    StiffnessAssembler.ScatterElementVector(kv, kLiner, SimulationState.Reserve, kdiag, 6, linerCount)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Forms result = D·first·secondᵀ·D by two matrix products through a 4 × 1 column. For example,
    ''' with D as the identity, first = e1 and second = e2, the only nonzero entry is 1 at row 1,
    ''' column 2.
    ''' </summary>
    Public Sub BuildTransformMatrices(ByRef first() As Double, ByRef second() As Double, ByRef dee(,) As Double, ByRef result(,) As Double)
        Dim rows As Short
        Dim cols As Short
        Dim colVector(,) As Double
        Dim product(,) As Double
        Dim outer(,) As Double
        Dim i As Short
        Dim inner As Short
        Dim rowVector(1, 4) As Double
        ReDim colVector(4, 1)
        ReDim product(4, 1)
        ReDim outer(4, 4)
        For i = 1 To 4
            rowVector(1, i) = second(i)
        Next
        For i = 1 To 4
            colVector(i, 1) = first(i)
        Next
        rows = 4
        inner = 4
        cols = 1
        FiniteElementKernels.MultiplyMatrices(dee, colVector, product, rows, inner, cols)
        rows = 4
        inner = 1
        cols = 4
        FiniteElementKernels.MultiplyMatrices(product, rowVector, outer, rows, inner, cols)
        rows = 4
        inner = 4
        cols = 4
        FiniteElementKernels.MultiplyMatrices(outer, dee, result, rows, inner, cols)
    End Sub

    ''' <summary>
    ''' Subtracts source / divisor from target over 4 × 4. A divisor of 0 leaves target unchanged
    ''' instead of dividing.
    ''' </summary>
    Public Sub SubtractScaled(ByRef target(,) As Double, ByRef source(,) As Double, ByRef divisor As Double)
        Dim i As Short
        Dim j As Short
        For i = 1 To 4
            For j = 1 To 4
                If divisor <> 0 Then
                    target(i, j) = target(i, j) - source(i, j) / divisor
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Euclidean norm of values(1..count), leaving out index 0; for example, (3, 4) gives 5. count
    ''' goes through CShort, so a value above 32767 raises an overflow exception.
    ''' </summary>
    Public Function BranchRouter(ByRef values() As Double, ByRef count As Integer) As Double
        Dim i As Short
        Dim last As Short
        Dim result As Double
        Dim sum As Double = 0
        last = CShort(count)
        For i = 1 To last
            sum += values(i) ^ 2
        Next
        result = Math.Sqrt(sum)
        Return result
    End Function

    ''' <summary>
    ''' Copies source into slot stage of target. The element count to copy arrives as nels, and the
    ''' caller passes NumberOfElements.
    ''' </summary>
    Public Sub CopyLayerState(ByRef source(,,) As Double, ByRef target(,,,) As Double, ByRef nip As Integer, ByRef nels As Integer, ByRef stage As Integer)
        ' Copies all four stress components of every integration point of every element from 1 to
        ' nels.
        Dim point As Short
        Dim iel As Integer
        For iel = 1 To nels
            Dim last As Short = CShort(nip)
            For point = 1 To last
                target(1, iel, point, stage) = source(1, iel, point)
                target(2, iel, point, stage) = source(2, iel, point)
                target(3, iel, point, stage) = source(3, iel, point)
                target(4, iel, point, stage) = source(4, iel, point)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns (I + λ·D·(P − a·aᵀ) / dsbar)⁻¹ · D. P is the derivative of the 1.5-scaled deviator
    ''' that ComputeDeviatoricStress forms: 1.5 × 2/3 = 1 on the normal diagonals, 1.5 × (−1/3) =
    ''' −0.5 between normals, and 1.5 × 2 = 3 for the shear. With λ = 0 the result is D.
    ''' </summary>
    Public Sub InvertFourByFour(ByRef flow() As Double, ByRef dsbar As Double, ByRef lambda As Double, ByRef dee(,) As Double, ByRef result(,) As Double)
        Dim k As Short
        Dim outer(4, 4) As Double
        Dim product(4, 4) As Double
        Dim work(4, 4) As Double
        Dim projector(4, 4) As Double
        Dim pivot As Double
        Dim j As Short
        Dim i As Short
        For i = 1 To 4
            For j = 1 To 4
                projector(i, j) = 0
            Next
        Next
        projector(1, 1) = 1
        projector(1, 2) = -0.5
        projector(1, 4) = -0.5
        projector(2, 1) = -0.5
        projector(2, 2) = 1
        projector(2, 4) = -0.5
        projector(3, 3) = 3
        projector(4, 1) = -0.5
        projector(4, 2) = -0.5
        projector(4, 4) = 1
        For i = 1 To 4
            For j = 1 To 4
                outer(i, j) = flow(i) * flow(j)
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                outer(i, j) = (projector(i, j) - outer(i, j)) / dsbar
            Next
        Next
        FiniteElementKernels.MultiplyMatrices(dee, outer, product, 4, 4, 4)
        For i = 1 To 4
            For j = 1 To 4
                work(i, j) = product(i, j) * lambda
            Next
        Next
        For i = 1 To 4
            work(i, i) = work(i, i) + 1
        Next
        ' Gauss-Jordan inversion in place without row exchanges. A zero pivot gives non-finite
        ' entries.
        For i = 1 To 4
            pivot = work(i, i)
            work(i, i) = 1
            For j = 1 To 4
                work(i, j) = work(i, j) / pivot
            Next
            For j = 1 To 4
                If j <> i Then
                    pivot = work(j, i)
                    work(j, i) = 0
                    For k = 1 To 4
                        work(j, k) = work(j, k) - work(i, k) * pivot
                    Next
                End If
            Next
        Next
        FiniteElementKernels.MultiplyMatrices(work, dee, result, 4, 4, 4)
    End Sub

    ''' <summary>
    ''' Forms D·a·aᵀ·D, the symmetric case of BuildTransformMatrices with the same vector on both
    ''' sides.
    ''' </summary>
    Public Sub BuildStrainMatrix(ByRef flow() As Double, ByRef dee(,) As Double, ByRef result(,) As Double)
        Dim inner As Short
        Dim rows As Short
        Dim cols As Short
        Dim colVector(,) As Double
        Dim product(,) As Double
        Dim outer(,) As Double
        Dim i As Short
        Dim rowVector(1, 4) As Double
        ReDim colVector(4, 1)
        ReDim product(4, 1)
        ReDim outer(4, 4)
        For i = 1 To 4
            rowVector(1, i) = flow(i)
            colVector(i, 1) = flow(i)
        Next
        rows = 4
        inner = 4
        cols = 1
        FiniteElementKernels.MultiplyMatrices(dee, colVector, product, rows, inner, cols)
        rows = 4
        inner = 1
        cols = 4
        FiniteElementKernels.MultiplyMatrices(product, rowVector, outer, rows, inner, cols)
        rows = 4
        inner = 4
        cols = 4
        FiniteElementKernels.MultiplyMatrices(outer, dee, result, rows, inner, cols)
    End Sub

    ''' <summary>
    ''' target = (target − source / divisor) × (1 − f / dsbar). For example, f = 3 and dsbar = 20
    ''' scale the plastic tangent by 0.85.
    ''' </summary>
    Public Sub ApplyRelaxation(ByRef target(,) As Double, ByRef source(,) As Double, ByRef divisor As Double, ByRef yieldValue As Double, ByRef dsbar As Double)
        Dim i As Short
        Dim j As Short
        For i = 1 To 4
            For j = 1 To 4
                target(i, j) = (target(i, j) - source(i, j) / divisor) * (1 - yieldValue / dsbar)
            Next
        Next
    End Sub

    ''' <summary>
    ''' target = first − second / divisor, entry by entry over 4 × 4.
    ''' </summary>
    Public Sub SetDifferenceScaled(ByRef target(,) As Double, ByRef first(,) As Double, ByRef second(,) As Double, ByRef divisor As Double)
        Dim i As Short
        Dim j As Short
        For i = 1 To 4
            For j = 1 To 4
                target(i, j) = first(i, j) - second(i, j) / divisor
            Next
        Next
    End Sub

    ''' <summary>
    ''' result = P − a·aᵀ, with the same P as InvertFourByFour but not divided by dsbar. The caller
    ''' does that next with DivideMatrixInPlace.
    ''' </summary>
    Public Sub BuildOuterProduct(ByRef flow() As Double, ByRef result(,) As Double)
        Dim projector(4, 4) As Double
        Dim i As Short
        Dim j As Short
        For i = 1 To 4
            For j = 1 To 4
                projector(i, j) = 0
            Next
        Next
        projector(1, 1) = 1
        projector(1, 2) = -0.5
        projector(1, 4) = -0.5
        projector(2, 1) = -0.5
        projector(2, 2) = 1
        projector(2, 4) = -0.5
        projector(3, 3) = 3
        projector(4, 1) = -0.5
        projector(4, 2) = -0.5
        projector(4, 4) = 1
        For i = 1 To 4
            For j = 1 To 4
                result(i, j) = flow(i) * flow(j)
            Next
        Next
        For i = 1 To 4
            For j = 1 To 4
                result(i, j) = projector(i, j) - result(i, j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Divides all sixteen entries by divisor; ProcessElements passes dsbar.
    ''' </summary>
    Public Sub DivideMatrixInPlace(ByRef matrix(,) As Double, ByRef divisor As Double)
        Dim i As Short
        Dim j As Short
        For i = 1 To 4
            For j = 1 To 4
                matrix(i, j) = matrix(i, j) / divisor
            Next
        Next
    End Sub

    ''' <summary>
    ''' result = source × factor over 4 × 4. ProcessElements uses it with λ to scale D·(P −
    ''' a·aᵀ)/dsbar.
    ''' </summary>
    Public Sub QuadratureRules(ByRef source(,) As Double, ByRef factor As Double, ByRef result(,) As Double)
        Dim i As Short
        Dim j As Short
        For i = 1 To 4
            For j = 1 To 4
                result(i, j) = source(i, j) * factor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Inverts a in place, choosing the method from UBound(a, 1). Size 2 swaps the diagonal and
    ''' negates the off-diagonals before dividing by the determinant, size 3 divides the adjugate by
    ''' the determinant, and any other size uses Gauss-Jordan without row exchanges. For example,
    ''' [[2, 1], [1, 1]] has determinant 1 and becomes [[1, −1], [−1, 2]].
    ''' </summary>
    Public Sub InvertThreeByThree(ByRef a(,) As Double)
        Dim c33, c31, c22, c13, c11, c12, c21, c23, c32 As Double
        Dim det, pivot As Double
        Dim i As Short
        Dim n As Short = CShort(UBound(a, 1))
        Dim j, k As Short
        If n = 2 Then
            det = a(1, 1) * a(2, 2) - a(1, 2) * a(2, 1)
            c11 = a(1, 1)
            a(1, 1) = a(2, 2)
            a(2, 2) = c11
            a(1, 2) = -a(1, 2)
            a(2, 1) = -a(2, 1)
            MatrixScaler.DivideMatrixElements(a, det)
        ElseIf n = 3 Then
            det = a(1, 1) * (a(2, 2) * a(3, 3) - a(3, 2) * a(2, 3))
            det -= a(1, 2) * (a(2, 1) * a(3, 3) - a(3, 1) * a(2, 3))
            det += a(1, 3) * (a(2, 1) * a(3, 2) - a(3, 1) * a(2, 2))
            c11 = a(2, 2) * a(3, 3) - a(3, 2) * a(2, 3)
            c21 = -a(2, 1) * a(3, 3) + a(3, 1) * a(2, 3)
            c31 = a(2, 1) * a(3, 2) - a(3, 1) * a(2, 2)
            c12 = -a(1, 2) * a(3, 3) + a(3, 2) * a(1, 3)
            c22 = a(1, 1) * a(3, 3) - a(3, 1) * a(1, 3)
            c32 = -a(1, 1) * a(3, 2) + a(3, 1) * a(1, 2)
            c13 = a(1, 2) * a(2, 3) - a(2, 2) * a(1, 3)
            c23 = -a(1, 1) * a(2, 3) + a(2, 1) * a(1, 3)
            c33 = a(1, 1) * a(2, 2) - a(2, 1) * a(1, 2)
            a(1, 1) = c11
            a(1, 2) = c12
            a(1, 3) = c13
            a(2, 1) = c21
            a(2, 2) = c22
            a(2, 3) = c23
            a(3, 1) = c31
            a(3, 2) = c32
            a(3, 3) = c33
            MatrixScaler.DivideMatrixElements(a, det)
        Else
            For i = 1 To n
                pivot = a(i, i)
                a(i, i) = 1
                For j = 1 To n
                    a(i, j) = a(i, j) / pivot
                Next
                For j = 1 To n
                    If j <> i Then
                        pivot = a(j, i)
                        a(j, i) = 0
                        For k = 1 To n
                            a(j, k) = a(j, k) - a(i, k) * pivot
                        Next
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Multiplies a 4 × 4 matrix by a vector into result, which is cleared first.
    ''' </summary>
    Public Sub MultiplyMatrixVector(ByRef matrix(,) As Double, ByRef vector() As Double, ByRef result() As Double)
        Dim i As Short
        Dim j As Short
        For i = 1 To 4
            result(i) = 0
        Next
        For i = 1 To 4
            For j = 1 To 4
                result(i) = result(i) + matrix(i, j) * vector(j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' result = (first·second)·vector. ProcessElements passes hess and D to get hess·D·a.
    ''' </summary>
    Public Sub MultiplyVectorAccumulate(ByRef first(,) As Double, ByRef second(,) As Double, ByRef vector() As Double, ByRef result() As Double)
        Dim i, j As Short
        Dim product(4, 4) As Double
        For i = 1 To 4
            result(i) = 0
        Next
        FiniteElementKernels.MultiplyMatrices(first, second, product, 4, 4, 4)
        For i = 1 To 4
            For j = 1 To 4
                result(i) = result(i) + product(i, j) * vector(j)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Pore pressure at each element node from the groundwater line active in each stage. It is
    ''' written to GroundWaterTable2 at row node Name + 1, with the name in column 0 and the pressure in
    ''' column stage.
    ''' </summary>
    Public Sub ComputeInterfaceNodes()
        Dim seg As Short
        Dim lineB As Double
        Dim lineC As Double
        Dim nod As Short
        Dim found As Short
        Dim depth As Double
        Dim pressure As Double
        Dim inside As Boolean
        Dim mode As Short
        Dim segCount As Short
        Dim iel As Integer
        Dim k As Short
        Dim xs(), ys() As Double
        Dim lineA, slope As Double
        Dim stage As Short

        ' ReDim without Preserve clears GroundWaterTable2 first.
        ReDim ModelData.GroundWaterTable2(SimulationState.NumberOfNodes + 2, ModelData.GroundWaterTable2.GetLength(1))
        mode = SimulationState.ElementType
        Select Case mode
            Case 1
                nod = 3
            Case 2
                nod = 6
            Case 3
                nod = 4
            Case 4
                nod = 8
        End Select

        ' Every element in ElementTypes is visited for every stage, active or not, and each of its
        ' nodes is processed.
        For stage = 1 To UBound(ModelData.StagedTypes)
            For iel = 1 To UBound(ModelData.ElementTypes)
                ReDim xs(nod)
                ReDim ys(nod)
                For k = 1 To nod
                    xs(k) = ModelData.NodeTypes(ModelData.ElementTypes(iel).Nodes(k)).x
                    ys(k) = ModelData.NodeTypes(ModelData.ElementTypes(iel).Nodes(k)).Y
                    ' The node falls in the first groundwater segment whose two points are both
                    ' active in this stage and whose x range holds it. The test needs x(seg) ≤
                    ' x(seg + 1), so a segment running towards smaller x holds no node.
                    inside = False
                    segCount = UBound(ModelData.GroundwaterTypes) - 1
                    For seg = 1 To segCount
                        If ModelData.GroundwaterTypes(seg).StageStart <= stage And ModelData.GroundwaterTypes(seg).StageEnd >= stage And ModelData.GroundwaterTypes(seg + 1).StageStart <= stage And ModelData.GroundwaterTypes(seg + 1).StageEnd >= stage Then
                            If xs(k) >= ModelData.GroundwaterTypes(seg).x And xs(k) <= ModelData.GroundwaterTypes(seg + 1).x Then
                                found = seg
                                inside = True
                                If inside Then Exit For
                            End If
                        End If
                    Next
                    If inside Then
                        ' lineA·x + lineB·y + lineC = 0 is the line through the two points. The
                        ' perpendicular distance divided by slope (|dx| / length) is the vertical
                        ' distance to the line, and ClassifySegmentSide supplies the factor that
                        ' signs it. For a level line at y = 10 and a node at y = 4, distance 6 and
                        ' slope 1 give 6 before the sign.
                        lineA = ModelData.GroundwaterTypes(found + 1).Y - ModelData.GroundwaterTypes(found).Y
                        lineB = -(ModelData.GroundwaterTypes(found + 1).x - ModelData.GroundwaterTypes(found).x)
                        lineC = ModelData.GroundwaterTypes(found).Y * ModelData.GroundwaterTypes(found + 1).x - ModelData.GroundwaterTypes(found + 1).Y * ModelData.GroundwaterTypes(found).x
                        Dim distance As Double = Math.Abs(lineA * xs(k) + lineB * ys(k) + lineC) / Math.Sqrt(lineA ^ 2 + lineB ^ 2)
                        slope = Math.Abs(ModelData.GroundwaterTypes(found + 1).x - ModelData.GroundwaterTypes(found).x) / Math.Sqrt((ModelData.GroundwaterTypes(found + 1).x - ModelData.GroundwaterTypes(found).x) ^ 2 + (ModelData.GroundwaterTypes(found + 1).Y - ModelData.GroundwaterTypes(found).Y) ^ 2)
                        depth = distance / slope * GeometryUtils.ClassifySegmentSide(xs(k), ys(k), ModelData.GroundwaterTypes(found).x, ModelData.GroundwaterTypes(found).Y, ModelData.GroundwaterTypes(found + 1).x, ModelData.GroundwaterTypes(found + 1).Y)
                        ' A negative signed depth gives zero pressure. Otherwise pressure = −UnitWeightPoreWater
                        ' × depth; for example, UnitWeightPoreWater 10 and depth 6 give −60.
                        If depth < 0 Then
                            pressure = 0
                        Else
                            pressure = -SimulationState.UnitWeightPoreWater * depth
                        End If
                        ' Rows are keyed by node Name + 1. A node shared by several elements is
                        ' written once per element with the same value. A node under no active
                        ' segment keeps the cleared entry.
                        ModelData.GroundWaterTable2(ModelData.NodeTypes(ModelData.ElementTypes(iel).Nodes(k)).Name + 1, 0) = ModelData.NodeTypes(ModelData.ElementTypes(iel).Nodes(k)).Name
                        ModelData.GroundWaterTable2(ModelData.NodeTypes(ModelData.ElementTypes(iel).Nodes(k)).Name + 1, stage) = pressure
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Steady groundwater flow per stage, with one head unknown per active node. It assembles the
    ''' matrix, applies sinks and fixed potentials, solves for heads and recovers nodal flows. It
    ''' then writes seven columns per stage to Displacements2, plus inflow and outflow totals.
    ''' </summary>
    Public Sub InitializeModel()
        Dim column As Short
        Dim nels As Integer
        Dim nn As Integer
        Dim unusedMap() As Integer
        Dim kv() As Double
        Dim steering(,) As Integer
        Dim nodeDim As Short
        Dim stage As Short
        Dim i As Integer
        Dim neq As Integer
        Dim nodeMap() As Integer
        Dim heads(), kvCopy() As Double
        Dim kdiag() As Integer
        Dim flows(), vx(), vy(), vmag() As Double
        Dim inflow, outflow As Double

        ' nodeDim is the integration point count passed on as nip: 1, 3, 4 and 4 for the four
        ' types.
        Select Case SimulationState.ElementType
            Case 1
                ReDim steering(SimulationState.NumberOfElements, 6)
                nodeDim = 1
                ReDim ModelData.GaussStresses1(SimulationState.NumberOfElements, ModelData.GaussStresses1.GetLength(1) - 1)
                ReDim ModelData.GaussStresses1(CInt(3.0 * SimulationState.NumberOfElements), ModelData.GaussStresses1.GetLength(1) - 1)
            Case 2
                ReDim steering(SimulationState.NumberOfElements, 12)
                nodeDim = 3
                ReDim ModelData.GaussStresses1(CInt(4.0 * SimulationState.NumberOfElements), ModelData.GaussStresses1.GetLength(1) - 1)
                ReDim ModelData.GaussStresses2(CInt(6.0 * SimulationState.NumberOfElements), ModelData.GaussStresses2.GetLength(1) - 1)
            Case 3
                ReDim steering(SimulationState.NumberOfElements, 8)
                nodeDim = 4
                ReDim ModelData.GaussStresses1(CInt(5.0 * SimulationState.NumberOfElements), ModelData.GaussStresses1.GetLength(1) - 1)
                ReDim ModelData.GaussStresses2(CInt(4.0 * SimulationState.NumberOfElements), ModelData.GaussStresses2.GetLength(1) - 1)
            Case 4
                ReDim steering(SimulationState.NumberOfElements, 16)
                ReDim ModelData.GaussStresses1(CInt(5.0 * SimulationState.NumberOfElements), ModelData.GaussStresses1.GetLength(1) - 1)
                ReDim ModelData.GaussStresses2(CInt(8.0 * SimulationState.NumberOfElements), ModelData.GaussStresses2.GetLength(1) - 1)
                nodeDim = 4
        End Select

        For stage = 1 To UBound(ModelData.StagedTypes)
            ReDim ModelData.NodeNums(SimulationState.NumberOfNodes)
            ExcavationStageSolver.BuildLocalNumbering(stage, nn, nels)
            ReDim nodeMap(nn)
            ' One head per active node. BuildNodeIndex maps node i to equation i, and entry 0 of
            ' nodeMap stays 0.
            neq = 1 * nn
            BuildNodeIndex(nn, neq, nodeMap)
            ReDim heads(neq)
            ReDim flows(neq)
            ReDim vx(SimulationState.NumberOfNodes)
            ReDim vy(SimulationState.NumberOfNodes)
            ReDim vmag(SimulationState.NumberOfNodes)
            ' Cap is the upper bound of FixedPotentials, passed on as the count of fixed
            ' potentials to apply.
            SimulationState.Cap = CShort(UBound(ModelData.FixedPotentials))
            ReDim kdiag(neq)
            ' heads serves as the load vector during assembly and the solve. unusedMap is passed
            ' unallocated as the second map.
            StiffnessAssembler.AssembleGlobalSystem(nodeDim, SimulationState.PlaneState, nels, neq, kv, kdiag, heads, steering, nodeMap, unusedMap, SimulationState.SteadyState, stage, Nothing)
            ' kvCopy keeps the assembled matrix from before the sink loads, fixed potentials and
            ' factorisation, so SolveBandedSystem can later form nodal flows as kvCopy·heads.
            ReDim kvCopy(UBound(kv))
            FiniteElementKernels.CopyVectorRange(kv, kvCopy, UBound(kv))
            ' heads and flows are zeroed after assembly, so the load vector holds only the sink
            ' and fixed-potential terms added next.
            For i = 1 To neq
                heads(i) = 0
                flows(i) = 0
            Next

            ' Sink loads go into heads first, then the fixed potentials change kv and heads. The
            ' factorisation must come after both.
            ExcavationStageSolver.AccumulateUniformLoads(UBound(ModelData.SinkLoads), nodeMap, heads, stage)
            StiffnessAssembler.AccumulateDistributedLoads(SimulationState.Cap, kdiag, kv, nodeMap, heads, stage)
            MatrixSolvers.FactorCholeskyBand(kv, kdiag, neq)
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(Integer.MaxValue)
            MatrixSolvers.SolveCholeskyBand(kv, heads, kdiag, neq)
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(Integer.MaxValue)
            SolveBandedSystem(kvCopy, heads, flows, kdiag)
            ' ReDim without Preserve runs in every stage, so when a stage ends the table holds
            ' only that stage's values. The table has NumberOfNodes + 10 rows and keeps its column
            ' count.
            ReDim ModelData.Displacements2(SimulationState.NumberOfNodes + 10 - 1, ModelData.Displacements2.GetLength(1) - 1)
            BuildElementStiffness(SimulationState.ElementType, nels, SimulationState.NumberOfNodes, nodeDim, heads, vx, vy, vmag)
            ' Column offset of seven per stage: stage 1 writes columns 1 to 7 and stage 2 writes
            ' columns 8 to 14.
            column = 7 * stage - 7

            For i = 1 To SimulationState.NumberOfNodes
                ModelData.Displacements2(i + 1, 0) = i
                ' A LocalName of 0 reaches nodeMap(0), which stays 0, so the row is zeroed. Column
                ' 3 is UnitWeightPoreWater × (y − head) and column 4 is head − y; for example, head 12 at y 5
                ' with UnitWeightPoreWater 10 gives −70 and 7.
                If nodeMap(ModelData.NodeNums(i).LocalName) <> 0 Then
                    ModelData.Displacements2(i + 1, 1 + column) = heads(nodeMap(ModelData.NodeNums(i).LocalName))
                    ModelData.Displacements2(i + 1, 2 + column) = flows(nodeMap(ModelData.NodeNums(i).LocalName))
                    ModelData.Displacements2(i + 1, 3 + column) = SimulationState.UnitWeightPoreWater * (-heads(nodeMap(ModelData.NodeNums(i).LocalName)) + ModelData.NodeTypes(i).Y)
                    ModelData.Displacements2(i + 1, 4 + column) = heads(nodeMap(ModelData.NodeNums(i).LocalName)) - ModelData.NodeTypes(i).Y
                    ModelData.Displacements2(i + 1, 5 + column) = vx(i)
                    ModelData.Displacements2(i + 1, 6 + column) = vy(i)
                    ModelData.Displacements2(i + 1, 7 + column) = vmag(i)
                Else
                    ModelData.Displacements2(i + 1, 1 + column) = 0
                    ModelData.Displacements2(i + 1, 2 + column) = 0
                    ModelData.Displacements2(i + 1, 3 + column) = 0
                    ModelData.Displacements2(i + 1, 4 + column) = 0
                    ModelData.Displacements2(i + 1, 5 + column) = 0
                    ModelData.Displacements2(i + 1, 6 + column) = 0
                    ModelData.Displacements2(i + 1, 7 + column) = 0
                End If
            Next

            ' Positive nodal flows sum into inflow and all others into outflow, so outflow is zero
            ' or negative. For example, flows of 3, −1 and 0 give 3 and −1.
            inflow = 0
            outflow = 0
            For i = 1 To neq
                If flows(i) > 0 Then
                    inflow += flows(i)
                Else
                    outflow += flows(i)
                End If
            Next
            ModelData.Displacements2(SimulationState.NumberOfNodes + 2, 1 + column) = StringTable.GetString(22742)
            ModelData.Displacements2(SimulationState.NumberOfNodes + 2, 2 + column) = inflow
            ModelData.Displacements2(SimulationState.NumberOfNodes + 3, 1 + column) = StringTable.GetString(22733)
            ModelData.Displacements2(SimulationState.NumberOfNodes + 3, 2 + column) = outflow
        Next
    End Sub

    ''' <summary>
    ''' Identity map: equation i for node i, over 1..count. Entry 0 stays 0, which the writers use
    ''' to zero the rows of inactive nodes.
    ''' </summary>
    Public Sub BuildNodeIndex(ByRef count As Integer, ByRef neq As Integer, ByRef map() As Integer)
        Dim i As Integer
        For i = 1 To count
            map(i) = i
        Next
    End Sub

    ''' <summary>
    ''' Computes result = K·x for a symmetric skyline matrix whose column i is stored in kv(kdiag(i
    ''' − 1) + 1 .. kdiag(i)), ending at the diagonal. Each stored off-diagonal is used twice: once
    ''' in row i and once in the mirrored row. For example, kv = (4, 1, 3), kdiag = (1, 3) and x =
    ''' (x1, x2) give (4·x1 + x2, x1 + 3·x2). The size comes from UBound(x).
    ''' </summary>
    Public Sub SolveBandedSystem(ByRef kv() As Double, ByRef x() As Double, ByRef result() As Double, ByRef kdiag() As Integer)
        Dim first As Integer
        Dim i As Integer
        Dim last As Integer
        Dim n As Integer = UBound(x, 1)
        Dim k, idx As Integer
        Dim sum As Double
        For i = 1 To n
            result(i) = 0
        Next
        For i = 1 To n
            sum = 0
            last = kdiag(i)
            ' Row 1 holds only its diagonal, taken at kdiag(1).
            If i = 1 Then
                first = last
            End If
            If i <> 1 Then
                first = kdiag(i - 1) + 1
            End If
            For k = first To last
                sum += kv(k) * x(i + k - last)
            Next
            result(i) = sum
            ' last moves down by one so the mirrored loop skips the diagonal; idx = i + k −
            ' kdiag(i) is the row of entry kv(k).
            If i <> 1 Then
                last = last - 1
                For k = first To last
                    idx = i + k - last - 1
                    result(idx) = result(idx) + kv(k) * x(i)
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recovers Darcy velocities. At each point v = −K·∇h with a diagonal permeability; the point
    ''' values are extrapolated to the element's nodes, and the nodal values are averaged over the
    ''' elements that share a node. vmag is the length of (vx, vy).
    ''' </summary>
    Public Sub BuildElementStiffness(ByRef elementType As Short, ByRef nels As Integer, ByRef nn As Integer, ByRef nip As Integer, ByRef heads() As Double, ByRef vx() As Double, ByRef vy() As Double, ByRef vmag() As Double, Optional ByRef saturated() As Integer = Nothing)
        Dim n3, n2, n4, det As Double
        Dim nod As Short
        Dim der(,), deriv(,) As Double
        Dim fun() As Double
        Dim kderiv(,), coord(,) As Double
        Dim xi(8) As Double
        Dim eta(8) As Double
        Dim n1 As Double
        Dim jac(2, 2) As Double
        Dim invJac(2, 2) As Double
        Dim j, i, iel, ndim As Short
        Dim perm(2, 2) As Double
        Dim nodeVx(,), nodeVy(,), gaussVx(,), gaussVy(,), points(,) As Double
        Dim weights() As Double
        Dim counts() As Short

        Select Case elementType
            Case 1
                ReDim der(2, 3)
                ReDim deriv(2, 3)
                ReDim kderiv(2, 3)
                ReDim fun(3)
                nod = 3
                ReDim coord(3, 2)
            Case 2
                ReDim der(2, 6)
                ReDim deriv(2, 6)
                ReDim kderiv(2, 6)
                ReDim fun(6)
                nod = 6
                ReDim coord(6, 2)
            Case 3
                ReDim der(2, 4)
                ReDim deriv(2, 4)
                ReDim kderiv(2, 4)
                ReDim fun(4)
                nod = 4
                ReDim coord(4, 2)
            Case 4
                ReDim der(2, 8)
                ReDim deriv(2, 8)
                ReDim kderiv(2, 8)
                ReDim fun(8)
                nod = 8
                ReDim coord(8, 2)
        End Select

        ' nip is the point count from the caller, and points and weights are filled again for
        ' every element.
        ndim = 2
        ReDim points(nip, 2)
        ReDim weights(nip)
        ReDim nodeVx(nels, nod)
        ReDim nodeVy(nels, nod)
        ReDim gaussVx(nels, nip)
        ReDim gaussVy(nels, nip)

        For iel = 1 To nels
            For i = 1 To 2
                For j = 1 To 2
                    perm(i, j) = 0
                Next
            Next
            ' saturated is read unless AnalysisStrategy is 4, so a caller that omits it must have AnalysisStrategy 4.
            ' Flagged elements use full permeability. Otherwise, AirType 1 divides it by PenaltySeepage
            ' and any other AirType uses zero.
            If SimulationState.AnalysisStrategy = 4 OrElse saturated(iel) = 1 Then
                perm(1, 1) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(iel).MaterialType).Permeability_X
                perm(2, 2) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(iel).MaterialType).Permeability_Y
            ElseIf SimulationState.AirType = 1 Then
                perm(1, 1) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(iel).MaterialType).Permeability_X / SimulationState.PenaltySeepage
                perm(2, 2) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(iel).MaterialType).Permeability_Y / SimulationState.PenaltySeepage
            Else
                perm(1, 1) = 0
                perm(2, 2) = 0
            End If
            For i = 1 To nod
                coord(i, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(i)).x
                coord(i, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(i)).Y
            Next
            If elementType = 1 Or elementType = 2 Then
                FiniteElementKernels.SetQuadratureRule(points, weights, nip)
            Else
                GaussTables.FillGaussRule(points, weights, nip)
            End If
            For i = 1 To nip
                Select Case elementType
                    Case 1
                        FiniteElementKernels.ComputeLinearShapeDerivatives(der, fun, points, i)
                    Case 2
                        FiniteElementKernels.ComputeQuadraticShapeDerivatives(der, fun, points, i)
                    Case 3
                        GaussTables.FillQuadShapeFunctions(der, fun, points, i)
                    Case 4
                        FiniteElementKernels.ComputeSerendipityDerivatives(der, fun, points, i)
                End Select
                FiniteElementKernels.MultiplyMatrices(der, coord, jac, ndim, nod, ndim)
                FiniteElementKernels.InvertMatrix2x2(jac, invJac, det)
                FiniteElementKernels.MultiplyMatrices(invJac, der, deriv, ndim, ndim, nod)
                ' kderiv = perm·deriv, so each node's head times −kderiv adds that node's share of
                ' the point velocity.
                FiniteElementKernels.MultiplyMatrices(perm, deriv, kderiv, ndim, ndim, nod)
                gaussVx(iel, i) = 0
                gaussVy(iel, i) = 0
                For j = 1 To nod
                    ' A term is skipped when j or the node number falls outside Nodes or heads.
                    If j < ModelData.ElementTypes(iel).Nodes.Count() AndAlso heads.Count() > ModelData.ElementTypes(iel).Nodes(j) Then
                        gaussVx(iel, i) = gaussVx(iel, i) + -kderiv(1, j) * heads(ModelData.ElementTypes(iel).Nodes(j))
                        gaussVy(iel, i) = gaussVy(iel, i) + -kderiv(2, j) * heads(ModelData.ElementTypes(iel).Nodes(j))
                    End If
                Next
            Next

            ' Nodal values come from the point values. Type 1 copies its single point, and the
            ' other types use fixed weights that sum to 1 at every node.
            Select Case elementType
                Case 1
                    For i = 1 To nod
                        nodeVx(iel, i) = gaussVx(iel, 1)
                        nodeVy(iel, i) = gaussVy(iel, 1)
                    Next
                Case 2
                    ' Linear extrapolation from three points: node 1 gets 5/3·v1 − 1/3·v2 −
                    ' 1/3·v3, and node 4 gets 2/3·v1 − 1/3·v2 + 2/3·v3.
                    xi(1) = 1.6666666666666667
                    eta(1) = -0.3333333333333333
                    xi(2) = -0.3333333333333333
                    eta(2) = 1.6666666666666667
                    xi(3) = -0.3333333333333333
                    eta(3) = -0.3333333333333333
                    xi(4) = 0.6666666666666667
                    eta(4) = -0.3333333333333333
                    xi(5) = 0.6666666666666667
                    eta(5) = 0.6666666666666667
                    xi(6) = -0.3333333333333333
                    eta(6) = 0.6666666666666667
                    For i = 1 To 6
                        n1 = xi(i)
                        n2 = eta(i)
                        n3 = 1 - xi(i) - eta(i)
                        nodeVx(iel, i) = n1 * gaussVx(iel, 1) + n2 * gaussVx(iel, 2) + n3 * gaussVx(iel, 3)
                        nodeVy(iel, i) = n1 * gaussVy(iel, 1) + n2 * gaussVy(iel, 2) + n3 * gaussVy(iel, 3)
                    Next
                Case 3
                    ' Bilinear weights are evaluated at ξ, η = ±√3. At node 1 (−√3, −√3) they are
                    ' about 1.866, −0.5, 0.134 and −0.5, which sum to 1.
                    xi(1) = -1 * Math.Sqrt(3)
                    eta(1) = -1 * Math.Sqrt(3)
                    xi(2) = 1 * Math.Sqrt(3)
                    eta(2) = -1 * Math.Sqrt(3)
                    xi(3) = 1 * Math.Sqrt(3)
                    eta(3) = 1 * Math.Sqrt(3)
                    xi(4) = -1 * Math.Sqrt(3)
                    eta(4) = 1 * Math.Sqrt(3)
                    For i = 1 To 4
                        n1 = 0.25 * (1 - xi(i)) * (1 - eta(i))
                        n2 = 0.25 * (1 + xi(i)) * (1 - eta(i))
                        n3 = 0.25 * (1 + xi(i)) * (1 + eta(i))
                        n4 = 0.25 * (1 - xi(i)) * (1 + eta(i))
                        nodeVx(iel, i) = n1 * gaussVx(iel, 1) + n2 * gaussVx(iel, 2) + n3 * gaussVx(iel, 3) + n4 * gaussVx(iel, 4)
                        nodeVy(iel, i) = n1 * gaussVy(iel, 1) + n2 * gaussVy(iel, 2) + n3 * gaussVy(iel, 3) + n4 * gaussVy(iel, 4)
                    Next
                Case 4
                    xi(1) = -1 * Math.Sqrt(3)
                    eta(1) = -1 * Math.Sqrt(3)
                    xi(2) = 1 * Math.Sqrt(3)
                    eta(2) = -1 * Math.Sqrt(3)
                    xi(3) = 1 * Math.Sqrt(3)
                    eta(3) = 1 * Math.Sqrt(3)
                    xi(4) = -1 * Math.Sqrt(3)
                    eta(4) = 1 * Math.Sqrt(3)
                    ' Midside nodes use 0 and ±√3 with the same four point values; node 5 at (0,
                    ' −√3) gets about 0.683, 0.683, −0.183 and −0.183.
                    xi(5) = 0 * Math.Sqrt(3)
                    eta(5) = -1 * Math.Sqrt(3)
                    xi(6) = 1 * Math.Sqrt(3)
                    eta(6) = 0 * Math.Sqrt(3)
                    xi(7) = 0 * Math.Sqrt(3)
                    eta(7) = 1 * Math.Sqrt(3)
                    xi(8) = -1 * Math.Sqrt(3)
                    eta(8) = 0 * Math.Sqrt(3)
                    For i = 1 To 8
                        n1 = 0.25 * (1 - xi(i)) * (1 - eta(i))
                        n2 = 0.25 * (1 + xi(i)) * (1 - eta(i))
                        n3 = 0.25 * (1 + xi(i)) * (1 + eta(i))
                        n4 = 0.25 * (1 - xi(i)) * (1 + eta(i))
                        nodeVx(iel, i) = n1 * gaussVx(iel, 1) + n2 * gaussVx(iel, 2) + n3 * gaussVx(iel, 3) + n4 * gaussVx(iel, 4)
                        nodeVy(iel, i) = n1 * gaussVy(iel, 1) + n2 * gaussVy(iel, 2) + n3 * gaussVy(iel, 3) + n4 * gaussVy(iel, 4)
                    Next
            End Select
        Next

        ' Nodal averages over the first nels elements: each element adds its node values and a
        ' count. A node that no element touches is left with 0 / 0, which gives NaN.
        ReDim counts(nn)
        For i = 1 To nn
            counts(i) = 0
            vx(i) = 0
            vy(i) = 0
        Next
        For iel = 1 To nels
            For i = 1 To nod
                vx(ModelData.ElementTypes(iel).Nodes(i)) = vx(ModelData.ElementTypes(iel).Nodes(i)) + nodeVx(iel, i)
                vy(ModelData.ElementTypes(iel).Nodes(i)) = vy(ModelData.ElementTypes(iel).Nodes(i)) + nodeVy(iel, i)
                counts(ModelData.ElementTypes(iel).Nodes(i)) += 1
            Next
        Next
        For i = 1 To nn
            vx(i) = vx(i) / counts(i)
            vy(i) = vy(i) / counts(i)
        Next
        For i = 1 To nn
            vmag(i) = Math.Sqrt(vx(i) ^ 2 + vy(i) ^ 2)
        Next
    End Sub

    ''' <summary>
    ''' Unconfined steady flow per stage. It solves for heads, marks nodes whose head is below their
    ''' elevation as dry and elements with all nodes dry as inactive. It repeats until the dry count
    ''' settles twice or FreeSurfaceIterations cycles pass.
    ''' </summary>
    Public Sub RunIterations()
        Dim nels As Integer
        Dim nn As Integer
        Dim unusedMap() As Integer
        Dim kv() As Double
        Dim kvCopy() As Double
        Dim steering(,) As Integer
        Dim nodeDim As Short
        Dim column, stage As Short
        Dim i, neq As Integer
        Dim nodeMap() As Integer
        Dim heads(), loads() As Double
        Dim kdiag() As Integer
        Dim flows(), vx(), vy(), vmag() As Double
        Dim elementFlags(), nodeFlags() As Integer
        Dim changes, previousChanges As Integer
        Dim pass, cycle As Short
        Dim inflow, outflow As Double

        ' Sizes match those in InitializeModel, and nodeDim is again the point count given to
        ' BuildElementStiffness.
        Select Case SimulationState.ElementType
            Case 1
                ReDim steering(SimulationState.NumberOfElements, 6)
                nodeDim = 1
                ReDim ModelData.GaussStresses1(SimulationState.NumberOfElements - 1, ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(3.0 * SimulationState.NumberOfElements), ModelData.CountAu)
            Case 2
                ReDim steering(SimulationState.NumberOfElements, 12)
                nodeDim = 3
                ReDim ModelData.GaussStresses1(CInt(4.0 * SimulationState.NumberOfElements - 1), ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(6.0 * SimulationState.NumberOfElements - 1), ModelData.CountAu)
            Case 3
                ReDim steering(SimulationState.NumberOfElements, 8)
                nodeDim = 4
                ReDim ModelData.GaussStresses1(CInt(5.0 * SimulationState.NumberOfElements - 1), ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(4.0 * SimulationState.NumberOfElements - 1), ModelData.CountAu)
            Case 4
                ReDim steering(SimulationState.NumberOfElements, 16)
                ReDim ModelData.GaussStresses1(CInt(5.0 * SimulationState.NumberOfElements - 1), ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(8.0 * SimulationState.NumberOfElements - 1), ModelData.CountAu)
                nodeDim = 4
        End Select

        For stage = 1 To UBound(ModelData.StagedTypes)
            ReDim ModelData.NodeNums(SimulationState.NumberOfNodes)
            ExcavationStageSolver.BuildLocalNumbering(stage, nn, nels)
            ReDim nodeMap(nn)
            neq = 1 * nn
            BuildNodeIndex(nn, neq, nodeMap)
            ReDim heads(neq)
            ReDim flows(neq)
            ReDim loads(neq)
            SimulationState.Cap = CShort(UBound(ModelData.FixedPotentials))
            ' Every element and every node starts each stage as wet, with flag 1.
            ReDim elementFlags(nels)
            ReDim nodeFlags(nn)
            ReDim kdiag(neq)
            For i = 1 To nels
                elementFlags(i) = 1
            Next
            For i = 1 To nn
                nodeFlags(i) = 1
            Next
            ReDim vx(SimulationState.NumberOfNodes)
            ReDim vy(SimulationState.NumberOfNodes)
            ReDim vmag(SimulationState.NumberOfNodes)
            changes = 0
            For i = 1 To neq
                heads(i) = 0
                flows(i) = 0
                loads(i) = 0
            Next

            ' Pass 1 applies fixed potentials of Tip 1 or lower. Pass 2 is entered once the dry
            ' count first repeats.
            pass = 1
            cycle = 0
            Do
                cycle += 1
                ' heads is the load vector for the solve, so it is cleared before each reassembly.
                For i = 1 To neq
                    heads(i) = 0
                Next
                previousChanges = changes
                ' SetupElementNodes reallocates kv every cycle and passes the current element
                ' flags to every element matrix.
                SetupElementNodes(nodeDim, SimulationState.PlaneState, nels, neq, kv, kdiag, heads, steering, nodeMap, unusedMap, SimulationState.SteadyState, stage, elementFlags)
                ' kvCopy comes from the first cycle only, before any element is marked dry and
                ' before the boundary terms. It is used for the flows at the end.
                If cycle = 1 Then
                    ReDim kvCopy(UBound(kv))
                    FiniteElementKernels.CopyVectorRange(kv, kvCopy, UBound(kv))
                End If
                ExcavationStageSolver.AccumulateUniformLoads(UBound(ModelData.SinkLoads), nodeMap, heads, stage)
                ApplyBoundaryConditions(SimulationState.Cap, kdiag, kv, nodeMap, heads, stage, pass, nodeFlags)
                ' AirType 2 uses the local skyline routines, which return zero for unknowns with a
                ' zero pivot. AirType 1 uses MatrixSolvers.
                If SimulationState.AirType = 2 Then
                    FactorCholesky(kv, neq, kdiag)
                    SolveCholesky(kv, heads, neq, kdiag)
                End If
                ' With any AirType other than 1 or 2, no solve runs and heads keeps the load
                ' values.
                If SimulationState.AirType = 1 Then
                    MatrixSolvers.FactorCholeskyBand(kv, kdiag, neq)
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(Integer.MaxValue)
                    MatrixSolvers.SolveCholeskyBand(kv, heads, kdiag, neq)
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(Integer.MaxValue)
                End If
                ' The cycle limit is checked before the flags are updated, so the final heads come
                ' from the flags set in the previous cycle. A limit of 1 or less gives a single
                ' solve with no drying.
                If cycle >= SimulationState.FreeSurfaceIterations Then
                    Exit Do
                End If
                ' changes returns the number of dry nodes. A repeat of the previous count moves
                ' pass 1 to pass 2, and a repeat during pass 2 ends the loop. For example, counts
                ' 5, 7, 7, 7 switch at the third cycle and stop at the fourth. A first cycle with
                ' no dry nodes matches the starting 0 and switches at once.
                MapDegreesOfFreedom(nodeMap, heads, nels, changes, elementFlags, nodeFlags, nn)
                If changes = previousChanges Then
                    If pass <> 1 Then
                        Exit Do
                    End If
                    pass = 2
                End If
            Loop

            ' Flows use the first cycle's matrix with the final heads.
            SolveBandedSystem(kvCopy, heads, flows, kdiag)
            ReDim ModelData.Displacements2(SimulationState.NumberOfNodes + 10 - 1, ModelData.Displacements2.GetLength(1) - 1)
            BuildElementStiffness(SimulationState.ElementType, nels, SimulationState.NumberOfNodes, nodeDim, heads, vx, vy, vmag, elementFlags)
            column = 7 * stage - 7

            For i = 1 To SimulationState.NumberOfNodes
                ModelData.Displacements2(i + 1, 0) = i
                If nodeMap(ModelData.NodeNums(i).LocalName) <> 0 Then
                    ModelData.Displacements2(i + 1, 1 + column) = heads(nodeMap(ModelData.NodeNums(i).LocalName))
                    ModelData.Displacements2(i + 1, 2 + column) = flows(nodeMap(ModelData.NodeNums(i).LocalName))
                    ModelData.Displacements2(i + 1, 3 + column) = SimulationState.UnitWeightPoreWater * (-heads(nodeMap(ModelData.NodeNums(i).LocalName)) + ModelData.NodeTypes(i).Y)
                    ModelData.Displacements2(i + 1, 4 + column) = heads(nodeMap(ModelData.NodeNums(i).LocalName)) - ModelData.NodeTypes(i).Y
                    ModelData.Displacements2(i + 1, 5 + column) = vx(i)
                    ModelData.Displacements2(i + 1, 6 + column) = vy(i)
                    ModelData.Displacements2(i + 1, 7 + column) = vmag(i)
                Else
                    ModelData.Displacements2(i + 1, 1 + column) = 0
                    ModelData.Displacements2(i + 1, 2 + column) = 0
                    ModelData.Displacements2(i + 1, 3 + column) = 0
                    ModelData.Displacements2(i + 1, 4 + column) = 0
                    ModelData.Displacements2(i + 1, 5 + column) = 0
                    ModelData.Displacements2(i + 1, 6 + column) = 0
                    ModelData.Displacements2(i + 1, 7 + column) = 0
                End If
            Next

            ' Only wet nodes count in the totals. nodeFlags is indexed here by equation number,
            ' which equals the node number under the identity map.
            inflow = 0
            outflow = 0
            For i = 1 To neq
                If flows(i) > 0 Then
                    If nodeFlags(i) = 1 Then
                        inflow += flows(i)
                    End If
                ElseIf nodeFlags(i) = 1 Then
                    outflow += flows(i)
                End If
            Next
            ModelData.Displacements2(SimulationState.NumberOfNodes + 2, 1 + column) = StringTable.GetString(22689)
            ModelData.Displacements2(SimulationState.NumberOfNodes + 2, 2 + column) = inflow
            ModelData.Displacements2(SimulationState.NumberOfNodes + 3, 1 + column) = StringTable.GetString(22680)
            ModelData.Displacements2(SimulationState.NumberOfNodes + 3, 2 + column) = outflow
        Next
    End Sub

    ''' <summary>
    ''' Assembles the skyline matrix for the active elements. Steering comes from nodeMap, and also
    ''' from secondMap when there are two DOFs per node; column heights are summed into diagonal
    ''' pointers; then the element matrices are scattered in. singleDof halves ndof to one DOF per
    ''' node.
    ''' </summary>
    Public Sub SetupElementNodes(ByRef elementType As Integer, ByRef rank As Integer, ByRef nels As Integer, ByRef neq As Integer, ByRef kv() As Double, ByRef kdiag() As Integer, ByRef loads() As Double, ByRef steering(,) As Integer, ByRef nodeMap() As Integer, ByRef secondMap() As Integer, ByRef singleDof As Boolean, ByRef stage As Integer, ByRef flags() As Integer)
        Dim ndof As Short
        Dim nod As Short
        Dim km(,) As Double
        Dim coord(,) As Double
        Dim last As Integer
        Dim i, iel, total As Integer

        Select Case SimulationState.ElementType
            Case 1
                ndof = 6
                nod = 3
                ReDim coord(3, 2)
                If Not singleDof Then
                    ReDim km(6, 6)
                Else
                    ndof = 3
                    ReDim km(3, 3)
                End If
            Case 2
                ndof = 12
                nod = 6
                ReDim coord(6, 2)
                If Not singleDof Then
                    ReDim km(12, 12)
                Else
                    ndof = 6
                    ReDim km(6, 6)
                End If
            Case 3
                ndof = 8
                nod = 4
                ReDim coord(4, 2)
                If Not singleDof Then
                    ReDim km(8, 8)
                Else
                    ndof = 4
                    ReDim km(4, 4)
                End If
            Case 4
                ndof = 16
                nod = 8
                ReDim coord(8, 2)
                If Not singleDof Then
                    ReDim km(16, 16)
                Else
                    ndof = 8
                    ReDim km(8, 8)
                End If
        End Select

        ' kdiag is cleared, ComputeColumnHeights raises each entry to its column height, and the
        ' running sum turns heights into diagonal positions. For example, heights 1, 2, 2 give 1,
        ' 3, 5 and a kv of length 5.
        For i = 1 To neq
            kdiag(i) = 0
        Next
        For iel = 1 To nels
            For i = 1 To nod
                If Not singleDof Then
                    steering(iel, 2 * i - 1) = nodeMap(ModelData.LocalElements(iel).Nodes(i))
                    steering(iel, 2 * i) = secondMap(ModelData.LocalElements(iel).Nodes(i))
                Else
                    steering(iel, i) = nodeMap(ModelData.LocalElements(iel).Nodes(i))
                End If
            Next
            StiffnessAssembler.ComputeColumnHeights(kdiag, steering, ndof, iel)
        Next
        For i = 2 To neq
            kdiag(i) = kdiag(i) + kdiag(i - 1)
        Next
        last = kdiag(neq)
        ReDim kv(last)
        total = last
        For i = 1 To total
            kv(i) = 0
        Next

        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar1MaxChanged(nels)
        For iel = 1 To nels
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar1ValChanged(iel)
            For i = 1 To nod
                coord(i, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(i)).x
                coord(i, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(iel).GlobalName).Nodes(i)).Y
            Next
            ' flags(iel) is passed to ElementMatrixBuilder, which is how RunIterations' element
            ' flags reach each element matrix. The second argument is the elementType parameter,
            ' which callers pass as nodeDim.
            ElementMatrixBuilder.BuildElementMatrices(SimulationState.ElementType, elementType, ModelData.LocalElements(iel).GlobalName, coord, km, flags(iel))
            StiffnessAssembler.ScatterElementVector(kv, km, steering, kdiag, ndof, iel)
        Next
    End Sub

    ''' <summary>
    ''' Fixes heads by penalty: PenaltySeepage is added to the diagonal, and the load is set to the new
    ''' diagonal × value. For example, a diagonal of 5 + 1e20 with value 12 gives a load near 1.2e21
    ''' and a head near 12. kv is rebuilt every cycle, so the penalty does not pile up.
    ''' </summary>
    Public Sub ApplyBoundaryConditions(ByRef count As Integer, ByRef kdiag() As Integer, ByRef kv() As Double, ByRef nodeMap() As Integer, ByRef loads() As Double, ByRef stage As Integer, ByRef pass As Integer, ByRef flags() As Integer)
        Dim k As Short
        Dim value As Double
        Dim node As Short
        Dim last As Short = CShort(count)
        For k = 1 To last
            If ModelData.FixedPotentials(k).StageStart <= stage And ModelData.FixedPotentials(k).StageEnd >= stage Then
                ' node is the global node name. NodeNums and nodeMap turn it into the equation
                ' whose diagonal gets the penalty.
                node = CShort(ModelData.FixedPotentials(k).Name)
                value = ModelData.FixedPotentials(k).Val_Renamed
                If pass = 1 Then
                    If ModelData.FixedPotentials(k).Tip <= pass Then
                        kv(kdiag(nodeMap(ModelData.NodeNums(node).LocalName))) = kv(kdiag(nodeMap(ModelData.NodeNums(node).LocalName))) + SimulationState.PenaltySeepage
                        ' The load is set, not added, so any sink load on that equation is
                        ' replaced.
                        loads(nodeMap(ModelData.NodeNums(node).LocalName)) = kv(kdiag(nodeMap(ModelData.NodeNums(node).LocalName))) * value
                    End If
                End If
                If pass = 2 Then
                    ' And binds tighter than Or, so Tip 1 always applies in pass 2 and Tip 2
                    ' applies only where flags(node) is 1. Tip 2 never applies in pass 1.
                    If ModelData.FixedPotentials(k).Tip = 1 Or ModelData.FixedPotentials(k).Tip = 2 And flags(node) = 1 Then
                        kv(kdiag(nodeMap(ModelData.NodeNums(node).LocalName))) = kv(kdiag(nodeMap(ModelData.NodeNums(node).LocalName))) + SimulationState.PenaltySeepage
                        loads(nodeMap(ModelData.NodeNums(node).LocalName)) = kv(kdiag(nodeMap(ModelData.NodeNums(node).LocalName))) * value
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' In-place Cholesky factorisation of a symmetric skyline matrix, where kv(kdiag(i) − i + j) is
    ''' entry (i, j) and li is the first stored column of row i. A zero diagonal sets the entry to 0
    ''' instead of dividing. For example, [[4, 2], [2, 5]] stored as (4, 2, 5) with kdiag (1, 3)
    ''' becomes (2, 1, 2), the factor [[2, 0], [1, 2]].
    ''' </summary>
    Public Sub FactorCholesky(ByRef kv() As Double, ByRef neq As Integer, ByRef kdiag() As Integer)
        Dim j, i, kj, ki, li As Integer
        Dim x As Double
        Dim lj, last, stopAt, k As Integer
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2MaxChanged(neq)
        kv(1) = Math.Sqrt(kv(1))
        last = neq
        For i = 2 To last
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(i)
            ki = kdiag(i) - i
            li = kdiag(i - 1) - ki + 1
            For j = li To i
                x = kv(ki + j)
                kj = kdiag(j) - j
                If j <> 1 Then
                    lj = kdiag(j - 1) - kj + 1
                    If li > lj Then
                        lj = li
                    End If
                    If lj <> j Then
                        stopAt = j - 1
                        For k = lj To stopAt
                            ' x becomes K(i, j) minus the dot product of rows i and j over their
                            ' common stored columns.
                            x -= kv(ki + k) * kv(kj + k)
                        Next
                    End If
                End If
                If kv(kj + j) = 0 Then
                    kv(ki + j) = 0
                Else
                    kv(ki + j) = x / kv(kj + j)
                End If
            Next
            ' After the j = i pass, x is the diagonal less the squared row entries, and its square
            ' root is the pivot. A negative x gives NaN.
            kv(ki + i) = Math.Sqrt(x)
        Next
    End Sub

    ''' <summary>
    ''' Forward substitution with the factor, then backward substitution with its transpose, both in
    ''' place in loads. An unknown with a zero pivot is set to 0. Continuing the factor (2, 1, 2)
    ''' with loads (6, 9), the forward pass gives (3, 3) and the backward pass gives (0.75, 1.5).
    ''' </summary>
    Public Sub SolveCholesky(ByRef kv() As Double, ByRef loads() As Double, ByRef neq As Integer, ByRef kdiag() As Integer)
        Dim j, i, li, ki As Integer
        Dim x As Double
        Dim last As Integer
        Dim k, m As Integer
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(neq)
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)
        loads(1) = loads(1) / kv(1)
        last = neq
        For i = 2 To last
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(i)
            ki = kdiag(i) - i
            li = kdiag(i - 1) - ki + 1
            x = loads(i)
            If li <> i Then
                For j = li To i - 1
                    x -= kv(ki + j) * loads(j)
                Next
            End If
            If kv(ki + i) = 0 Then
                loads(i) = 0
            Else
                loads(i) = x / kv(ki + i)
            End If
        Next
        ' Backward pass from the last equation down to 2, subtracting each solved value from the
        ' rows above through the stored column. Equation 1 is divided last.
        For m = 2 To neq
            i = neq + 2 - m
            ki = kdiag(i) - i
            If kv(ki + i) <> 0 Then
                x = loads(i) / kv(ki + i)
            Else
                x = 0
            End If
            loads(i) = x
            li = kdiag(i - 1) - ki + 1
            If li <> i Then
                For k = li To i - 1
                    loads(k) = loads(k) - x * kv(ki + k)
                Next
            End If
        Next
        loads(1) = loads(1) / kv(1)
    End Sub

    ''' <summary>
    ''' A node is dry when its head lies below its Y coordinate, and an element becomes inactive
    ''' only when all nod of its nodes are dry, so three dry nodes out of four leave it active.
    ''' changes returns the number of dry nodes. Node flags are only ever set to 0 here, so a dry
    ''' node stays dry for the rest of the stage.
    ''' </summary>
    Public Sub MapDegreesOfFreedom(ByRef nodeMap() As Integer, ByRef heads() As Double, ByRef nels As Integer, ByRef changes As Integer, ByRef elementFlags() As Integer, ByRef nodeFlags() As Integer, ByRef nodeCount As Integer)
        Dim k As Short
        Dim nod As Integer
        Dim lastNode As Short
        Dim iel As Integer
        Dim dryCount As Short
        changes = 0
        Select Case SimulationState.ElementType
            Case 1
                nod = 3
            Case 2
                nod = 6
            Case 3
                nod = 4
            Case 4
                nod = 8
        End Select
        For iel = 1 To nels
            dryCount = 0
            lastNode = CShort(nod)
            For k = 1 To lastNode
                ' The bounds tests skip a node whose position, number or equation lies outside
                ' Nodes, nodeMap or heads.
                If k < ModelData.ElementTypes(iel).Nodes.Count() AndAlso nodeMap.Count() > ModelData.ElementTypes(iel).Nodes(k) AndAlso heads.Count() > nodeMap(ModelData.ElementTypes(iel).Nodes(k)) Then
                    If heads(nodeMap(ModelData.ElementTypes(iel).Nodes(k))) < ModelData.NodeTypes(ModelData.ElementTypes(iel).Nodes(k)).Y Then
                        dryCount += 1
                        nodeFlags(ModelData.ElementTypes(iel).Nodes(k)) = 0
                    End If
                End If
            Next
            If dryCount = nod Then
                elementFlags(iel) = 0
            Else
                elementFlags(iel) = 1
            End If
        Next
        For k = 1 To CShort(nodeCount)
            If nodeFlags(k) = 0 Then
                changes += 1
            End If
        Next
    End Sub

End Module
