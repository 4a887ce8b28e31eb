''' <summary>
''' Module-level state shared by the staged analysis. RunStep reads ElementType, NumberOfElements, NumberOfNodes,
''' HalfBandWidth, NumberOfFixedNodes, PlaneState and the load flags from here.
''' </summary>
Module SimulationState

    ''' <summary>
    ''' RunStep sets this to 1 at the start of each run and never changes it afterwards, so any
    ''' value assigned earlier is lost once RunStep begins.
    ''' </summary>
    Public Stage As Short
    Public ElementType As Short
    ''' <summary>
    ''' RunStep sizes flowVector and mappedVector as 2 * NumberOfNodes. It also sizes
    ''' ModelData.NodeNums with it on every stage.
    ''' </summary>
    Public NumberOfNodes As Integer
    Public NumberOfElements As Integer
    ''' <summary>
    ''' Used only when RunStep is called with solverKind 1, where it is the column count of the
    ''' banded stiffness array.
    ''' </summary>
    Public HalfBandWidth As Integer
    Public NumberOfRegions As Integer
    ''' <summary>
    ''' Passed unchanged to ExcavationStageSolver.ClearFixedDisplacements on every stage.
    ''' </summary>
    Public NumberOfFixedNodes As Short
    Public AnalysisStrategy As Short
    Public GeoStaticStress As Short
    Public SolutionType As Short
    Public Ratio As Double
    ''' <summary>
    ''' RunStep overwrites this on every stage with that stage's base dof count, which is 2 per
    ''' local node and excludes the liner extras.
    ''' </summary>
    Public Epoch As Integer
    Public Ids() As Integer
    Public Lows() As Integer
    Public Highs() As Integer
    Public PlaneState As Short
    ''' <summary>
    ''' Read only on the solverKind 1 path, where it is passed to StiffnessAssembler.AnalysisState.
    ''' </summary>
    Public GravityLoads As Boolean
    Public MaterialProperties(,) As Single
    Public NumberOfSprings As Short
    Public NumberOfLoads As Short
    Public NumberOfPrescribedDisplacements As Short
    ''' <summary>
    ''' Read only on the solverKind 2 path, where it is passed to
    ''' StiffnessAssembler.AssembleGlobalSystem.
    ''' </summary>
    Public SteadyState As Boolean
    Public NumberOfDistributedLoads As Short
    Public PenaltySeepage As Double
    Public AirType As Short
    Public PorePressureEffect As Boolean
    ''' <summary>
    ''' Checked together with stageIndex = 1, so it can only affect the first stage of RunStep.
    ''' </summary>
    Public ResetDisplacementsToZero As Boolean
    Public Matrix(,) As Integer
    Public Backup(,) As Integer
    Public Reserve(,) As Integer
    Public NumberOfIncrements As Short
    Public Tolerance As Single
    Public MaxIterations As Short
    Public LoadIncrement As Double
    Public AdjustLoadFactor As Boolean
    Public Slot As Short
    Public Label As String
    Public Alpha As Double
    Public Beta As Double
    Public Gamma As Double
    Public Delta As Double
    Public Epsilon As Double
    Public Zeta As Double
    Public InitialSafetyFactor As Single
    Public YieldSurfaceReturnErrorTolerance As Double
    Public MaxPlasticIterations As Short
    Public Lift As Double
    Public UnitWeightPoreWater As Double
    Public FreeSurfaceIterations As Short
    Public Cap As Short
    Public Drift As Double
    Public InsertReactions As Boolean
    Public PenaltyMass As Double
    Public SeismicInput As Short
    Public MaterialBedRock As Short
    Public NumberOfEarthquakes As Short
    Public RigidBodyDisplacements As Boolean
    Public RelativeDisplacements As Boolean
    Public UpdateFrequency As Boolean
    Public MaxIterationsEla As Short
    Public ToleranceEla As Double
    Public ReducingFactorEla As Double
    Public DampingMethod As String
    Public FrequencyRatio As Double
    Public BetaW As Double
    Public GammaW As Double
    Public SeismicTypeAnalysis As Short
    Public IsOpen As Boolean
    Public MonitorisedNodes() As Short

    ''' <summary>
    ''' Clears every field, so ElementType becomes 0. RunStep then matches no element case, leaving
    ''' connectivity unallocated and dofPerNode at 0 until ElementType is set again. ResultBuffers and
    ''' ModelData are not touched.
    ''' </summary>
    Public Sub ResetAll()
        Stage = 0
        ElementType = 0
        NumberOfNodes = 0
        NumberOfElements = 0
        HalfBandWidth = 0
        NumberOfRegions = 0
        NumberOfFixedNodes = 0
        AnalysisStrategy = 0
        GeoStaticStress = 0
        SolutionType = 0
        Ratio = 0
        Epoch = 0
        ' Arrays become Nothing rather than empty, so any code that indexes Ids, Lows, Highs,
        ' Matrix, Backup, Reserve or MonitorisedNodes after a reset must ReDim them first.
        Ids = Nothing
        Lows = Nothing
        Highs = Nothing
        PlaneState = 0
        GravityLoads = False
        MaterialProperties = Nothing
        NumberOfSprings = 0
        NumberOfLoads = 0
        NumberOfPrescribedDisplacements = 0
        SteadyState = False
        NumberOfDistributedLoads = 0
        PenaltySeepage = 0
        AirType = 0
        PorePressureEffect = False
        ResetDisplacementsToZero = False
        Matrix = Nothing
        Backup = Nothing
        Reserve = Nothing
        NumberOfIncrements = 0
        Tolerance = 0
        MaxIterations = 0
        LoadIncrement = 0
        AdjustLoadFactor = False
        Slot = 0
        Label = Nothing
        Alpha = 0
        Beta = 0
        Gamma = 0
        Delta = 0
        Epsilon = 0
        Zeta = 0
        InitialSafetyFactor = 0
        YieldSurfaceReturnErrorTolerance = 0
        MaxPlasticIterations = 0
        Lift = 0
        UnitWeightPoreWater = 0
        FreeSurfaceIterations = 0
        Cap = 0
        Drift = 0
        InsertReactions = False
        PenaltyMass = 0
        SeismicInput = 0
        MaterialBedRock = 0
        NumberOfEarthquakes = 0
        RigidBodyDisplacements = False
        RelativeDisplacements = False
        UpdateFrequency = False
        MaxIterationsEla = 0
        ToleranceEla = 0
        ReducingFactorEla = 0
        DampingMethod = Nothing
        FrequencyRatio = 0
        BetaW = 0
        GammaW = 0
        SeismicTypeAnalysis = 0
        IsOpen = False
        MonitorisedNodes = Nothing
    End Sub

    ''' <summary>
    ''' Runs a staged analysis. It sizes the element-type-dependent tables, zeroes per-element and
    ''' per-structure work arrays, then loops over ModelData.StagedTypes. Each stage renumbers
    ''' nodes, counts liner dofs, assembles and solves, then hands loadVector to stress recovery and
    ''' the bolt, liner and geosynthetic result routines. solverKind 1 uses banded storage with
    ''' forward elimination, and 2 uses profile storage with Cholesky factor and solve. Any other
    ''' value skips assembly, so recovery sees an all-zero loadVector.
    ''' </summary>
    Public Sub RunStep(ByRef solverKind As Short)
        Dim elementCount, localNodeCount As Integer
        Dim j As Short
        Dim dofStart(), dofEnd() As Integer
        Dim profile() As Double
        Dim connectivity(,) As Integer
        Dim dofPerNode As Short
        Dim segmentMatrix(,) As Double
        Dim extraDofs, localNode As Short
        Dim layerStress(,,), layerStrain(,,) As Double
        Dim nodeValues(,) As Double
        Dim flowVector(), mappedVector() As Double
        Dim mappedValues(,), flowPairs(,) As Double
        Dim stageIndex As Short
        Dim i, dofCount As Integer
        Dim loadVector() As Double
        Dim stiffness(,) As Double
        Dim columnHeights() As Integer
        Dim stageLoads(,), geoDisplacements(,), boltMatrix(,) As Double
        Dim boltCount As Short
        Dim flowQuads(,) As Double

        ' Stage and ResultBuffers.StageStart are fixed at 1 for the whole run. Stage is passed unchanged to the
        ' bolt routines on every stage.
        Stage = 1
        ResultBuffers.StageStart = 1
        ' Element variant sets connectivity width and dofs per node: 1→6/1, 2→12/3, 3→8/4, 4→16/4.
        ' Table row bounds scale with NumberOfElements, e.g. ElementType 2 with NumberOfElements 10 gives GaussStresses1
        ' rows 0..41.
        Select Case ElementType
            Case 1
                ReDim connectivity(NumberOfElements, 6)
                dofPerNode = 1
                ' The "+ 2 - 1" bound gives rows 0..NumberOfElements+1. For example,
                ' NumberOfElements 10 gives rows 0..11 here and rows 0..31 in the 3.0 *
                ' NumberOfElements tables.
                ReDim ModelData.GaussStresses1(NumberOfElements + 2 - 1, ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(3.0 * NumberOfElements + 2 - 1), ModelData.CountAu)
                ReDim ModelData.Strains1(NumberOfElements + 2 - 1, ModelData.CountAt)
                ReDim ModelData.Strains2(CInt(3.0 * NumberOfElements + 2 - 1), ModelData.CountAv)
            Case 2
                ReDim connectivity(NumberOfElements, 12)
                dofPerNode = 3
                ReDim ModelData.GaussStresses1(CInt(4.0 * NumberOfElements + 2 - 1), ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(6.0 * NumberOfElements + 2 - 1), ModelData.CountAu)
                ReDim ModelData.Strains1(CInt(4.0 * NumberOfElements + 2 - 1), ModelData.CountAt)
                ReDim ModelData.Strains2(CInt(6.0 * NumberOfElements + 2 - 1), ModelData.CountAv)
            Case 3
                ReDim connectivity(NumberOfElements, 8)
                dofPerNode = 4
                ReDim ModelData.GaussStresses1(CInt(5.0 * NumberOfElements + 2 - 1), ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(4.0 * NumberOfElements + 2 - 1), ModelData.CountAu)
                ReDim ModelData.Strains1(CInt(5.0 * NumberOfElements + 2 - 1), ModelData.CountAt)
                ReDim ModelData.Strains2(CInt(4.0 * NumberOfElements + 2 - 1), ModelData.CountAv)
            Case 4
                ReDim connectivity(NumberOfElements, 16)
                ReDim ModelData.GaussStresses1(CInt(5.0 * NumberOfElements + 2 - 1), ModelData.CountAs)
                ReDim ModelData.GaussStresses2(CInt(8.0 * NumberOfElements + 2 - 1), ModelData.CountAu)
                ReDim ModelData.Strains1(CInt(5.0 * NumberOfElements + 2 - 1), ModelData.CountAt)
                ReDim ModelData.Strains2(CInt(8.0 * NumberOfElements + 2 - 1), ModelData.CountAv)
                dofPerNode = 4
        End Select

        ' The first dimension spans 0..4, and the other two are sized from the chosen dofPerNode.
        ' An unmatched ElementType therefore gives a last bound of 0.
        ReDim layerStress(4, NumberOfElements, dofPerNode)
        ReDim layerStrain(4, NumberOfElements, dofPerNode)
        ReDim nodeValues(NumberOfElements, dofPerNode)
        FiniteElementKernels.AssembleElementMatrices(layerStress, layerStrain, dofPerNode, NumberOfElements)
        For i = 1 To NumberOfElements
            For j = 1 To dofPerNode
                nodeValues(i, j) = 0
            Next
        Next

        ' This full-mesh dof count sizes only flowVector and mappedVector, which keep this size
        ' for all stages. dofCount itself is reassigned per stage further down.
        dofCount = 2 * NumberOfNodes
        ReDim flowVector(dofCount)
        FiniteElementKernels.ClearVector(flowVector, dofCount)
        ReDim mappedVector(dofCount)
        FiniteElementKernels.ClearVector(mappedVector, dofCount)

        ' There is one row per liner element with six columns. The zeroing loops start at 1, so
        ' row 0 and column 0 are never written here.
        ReDim stageLoads(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1)
            For j = 1 To 6
                stageLoads(i, j) = 0
            Next
        Next

        ' The array is sized for every bolt element type, but rows are zeroed only up to
        ' boltCount. boltCount counts the types whose ModelType equals the looked-up string, so
        ' later rows keep whatever ReDim gave them.
        ReDim boltMatrix(UBound(ModelData.BoltElementTypes, 1), 2)
        boltCount = 0
        For i = 1 To UBound(ModelData.BoltElementTypes, 1)
            If ModelData.BoltElementTypes(i).ModelType = StringTable.Lookup(24055) Then
                boltCount = boltCount + 1
                For j = 1 To 2
                    boltMatrix(boltCount, j) = 0
                Next
            End If
        Next

        ReDim geoDisplacements(UBound(ModelData.GeosyntheticElementTypes, 1), 2)
        For i = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
            For j = 1 To 2
                geoDisplacements(i, j) = 0
            Next
        Next

        ReDim flowPairs(UBound(ModelData.LinerElementTypes, 1), 2)
        ReDim flowQuads(UBound(ModelData.LinerElementTypes, 1), 4)
        ' mappedValues is allocated but not zeroed here; its first use is in
        ' ElementMath.CopyMappedValues after each solve.
        ReDim mappedValues(UBound(ModelData.LinerElementTypes, 1), 6)
        For i = 1 To UBound(ModelData.LinerElementTypes, 1)
            flowPairs(i, 1) = 0
            flowPairs(i, 2) = 0
            flowQuads(i, 1) = 0
            flowQuads(i, 2) = 0
            flowQuads(i, 3) = 0
            flowQuads(i, 4) = 0
        Next

        ' Clearing both tables before the stage loop means the first ReDim Preserve below
        ' allocates them fresh. Without this, columns from an earlier run would be carried into
        ' this one.
        ModelData.GaussStresses3 = Nothing
        ModelData.Displacements4 = Nothing
        ' ElementType 1 and 2 initialize BoltSegmentSolver, and every other value initializes
        ' ElementGeometry. The stage loop still reads BoltSegmentSolver.Segments in both cases.
        If ElementType = 1 Or ElementType = 2 Then
            BoltSegmentSolver.Initialize()
        Else
            ElementGeometry.Initialize()
        End If

        ' If StagedTypes has no rows past index 0, the loop body never runs and only the label
        ' reset at the end takes effect.
        For stageIndex = 1 To CShort(UBound(ModelData.StagedTypes, 1))
            ' segmentMatrix is allocated once, on the first stage, so later stages receive the
            ' same array from BuildElementMatrices rather than a zeroed one.
            If stageIndex = 1 Then
                ReDim segmentMatrix(UBound(BoltSegmentSolver.Segments, 1), 6)
                For i = 1 To UBound(BoltSegmentSolver.Segments, 1)
                    For j = 1 To 6
                        segmentMatrix(i, j) = 0
                    Next
                Next
            End If
            ' Rows are segment count + 1 and columns are 6 per stage. For example, 10 segments and
            ' 3 stages give bounds (11, 18). Preserve keeps what earlier stages stored in these
            ' tables.
            ReDim Preserve ModelData.Displacements4(UBound(BoltSegmentSolver.Segments, 1) + 2 - 1, 6 * UBound(ModelData.StagedTypes, 1) + 1 - 1)
            ReDim Preserve ModelData.GaussStresses3(UBound(BoltSegmentSolver.Segments, 1) + 2 - 1, 6 * UBound(ModelData.StagedTypes, 1) + 1 - 1)
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel2TextChanged(StringTable.Lookup(24543) & CStr(CInt(stageIndex)))
            ' Reallocated every stage, so no node mapping from a previous stage survives into
            ' BuildLocalNumbering or the liner test below.
            ReDim ModelData.NodeNums(NumberOfNodes)

            ' From here on, localNodeCount and elementCount are read as this stage's counts, and
            ' elementCount is what the solverKind 2 assembly and stress recovery receive.
            ExcavationStageSolver.BuildLocalNumbering(stageIndex, localNodeCount, elementCount)
            ReDim dofStart(localNodeCount)
            ReDim dofEnd(localNodeCount)
            dofCount = 2 * localNodeCount
            ' Fixed displacements are cleared before dof numbers are assigned, and both steps fill
            ' the same dofStart and dofEnd arrays.
            ExcavationStageSolver.ClearFixedDisplacements(localNodeCount, NumberOfFixedNodes, dofStart, dofEnd, stageIndex)
            ExcavationStageSolver.AssignDofIndices(localNodeCount, dofCount, dofStart, dofEnd)
            Epoch = dofCount
            ExcavationStageSolver.BuildGlobalDofMap(Epoch, dofStart, dofEnd)

            ' Each liner node adds dofs only if some liner element active by this stage uses it as
            ' LNodes(1) or LNodes(2). Exit For makes each node count at most once. A node whose
            ' global index lies past NodeTypes or has LocalName 0 adds 3; otherwise it adds 1. For
            ' example, one such unmapped node and one mapped node give 4.
            extraDofs = 0
            For i = 1 To UBound(ModelData.NodeLinerTypes, 1)
                localNode = CShort(ModelData.NodeLinerTypes(i).LocalNode)
                For j = 1 To CShort(UBound(ModelData.LinerElementTypes, 1))
                    If ModelData.LinerElementTypes(j).Stage <= stageIndex Then
                        If localNode = ModelData.LinerElementTypes(j).LNodes(1) Or localNode = ModelData.LinerElementTypes(j).LNodes(2) Then
                            ' The table bound is tested first, as NodeNums has no entry past it.
                            If ModelData.NodeLinerTypes(i).GlobalNode > UBound(ModelData.NodeTypes, 1) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(i).GlobalNode).LocalName = 0 Then
                                extraDofs = extraDofs + 3
                            Else
                                extraDofs = extraDofs + 1
                            End If
                            Exit For
                        End If
                    End If
                Next
            Next

            ' Liner dofs follow the 2-per-node block. For example, 50 local nodes plus extraDofs 4
            ' gives dofCount 104.
            dofCount = dofCount + extraDofs
            ReDim loadVector(dofCount)
            For i = 1 To dofCount
                loadVector(i) = 0
            Next

            Select Case solverKind
                Case 1
                    ' Stiffness is stored as dofCount rows by HalfBandWidth columns. Springs,
                    ' stage loads and boundary penalties are added to it before ForwardEliminate
                    ' works on stiffness and loadVector together.
                    ReDim stiffness(dofCount, HalfBandWidth)
                    StiffnessAssembler.AnalysisState(dofPerNode, PlaneState, NumberOfElements, dofCount, HalfBandWidth, stiffness, loadVector, connectivity, dofStart, dofEnd, GravityLoads, layerStress, stageIndex)
                    StiffnessAssembler.ApplyNodalLoads(NumberOfSprings, stiffness, dofStart, dofEnd)
                    ExcavationStageSolver.AccumulateStageLoads(NumberOfLoads, dofStart, dofEnd, loadVector, stageIndex)
                    StiffnessAssembler.ApplyBoundaryPenalties(NumberOfPrescribedDisplacements, stiffness, dofStart, dofEnd, loadVector)
                    MatrixSolvers.ForwardEliminate(HalfBandWidth, dofCount, stiffness, loadVector)
                    ' Both progress bars are set to Integer.MaxValue once this stage's solve has
                    ' returned.
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(Integer.MaxValue)
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(Integer.MaxValue)
                Case 2
                    ' profile is passed unallocated on the first stage, and columnHeights gets one
                    ' entry per dof of this stage, liner extras included.
                    ReDim columnHeights(dofCount)
                    StiffnessAssembler.AssembleGlobalSystem(dofPerNode, PlaneState, elementCount, dofCount, profile, columnHeights, loadVector, connectivity, dofStart, dofEnd, SteadyState, stageIndex, nodeValues)
                    StiffnessAssembler.ApplyStageForces(NumberOfSprings, columnHeights, profile, dofStart, dofEnd, stageIndex)
                    ExcavationStageSolver.AccumulateStageLoads(NumberOfLoads, dofStart, dofEnd, loadVector, stageIndex)
                    ' And evaluates both sides, so StagedConstructionSeismic needs an entry for
                    ' every stage even when SeismicForceEvaluation is not 2.
                    If ResultBuffers.SeismicForceEvaluation = 2 And ModelData.StagedConstructionSeismic(stageIndex).Action = StringTable.Lookup(24526) Then
                        ' Only then are modal traction forces added, using
                        ' ResultBuffers.NumberOfModes and SeismicModalShape.
                        ExcavationStageSolver.AssembleTractionForces(ResultBuffers.NumberOfModes, stageIndex, ResultBuffers.SeismicModalShape, dofStart, dofEnd, loadVector)
                    End If
                    ExcavationStageSolver.AccumulateElementStresses(NumberOfDistributedLoads, dofStart, dofEnd, loadVector, stageIndex)
                    StiffnessAssembler.ApplyPointLoads(NumberOfPrescribedDisplacements, columnHeights, profile, dofStart, dofEnd, loadVector, stageIndex)
                    ' Excavation loads are added last, after the point loads, using the
                    ' layerStress values recovered in earlier stages.
                    ExcavationStageSolver.ApplyExcavationLoads(stageIndex, dofPerNode, PlaneState, dofStart, dofEnd, layerStress, loadVector)
                    ' Factorization must come before SolveCholeskyBand, which reuses the same
                    ' profile and columnHeights and writes its result into loadVector.
                    MatrixSolvers.FactorCholeskyBand(profile, columnHeights, dofCount)
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(Integer.MaxValue)
                    MatrixSolvers.SolveCholeskyBand(profile, loadVector, columnHeights, dofCount)
                    DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(Integer.MaxValue)
            End Select

            ' Recovery uses the stage-local elementCount, while AssembleElements on the next line
            ' is given the full NumberOfElements.
            StressRecovery.ComputeStresses(PlaneState, loadVector, dofStart, dofEnd, elementCount, connectivity, layerStress, layerStrain, stageIndex, nodeValues)
            ElementAssembler.AssembleElements(PlaneState, NumberOfElements, stageIndex, 0)
            ' When the flag is set, stage 1 clears the full 2 * NumberOfNodes accumulation instead
            ' of adding the first solution. Later stages then accumulate from zero.
            If ResetDisplacementsToZero And stageIndex = 1 Then
                FiniteElementKernels.ClearVector(flowVector, 2 * NumberOfNodes)
            Else
                ElementMath.AccumulateFlows(flowVector, loadVector, NumberOfNodes, dofStart, dofEnd, stageIndex, flowPairs, flowQuads)
            End If
            ' Runs after flowVector has been either cleared or accumulated. FillIndexTable then
            ' reads that updated flowVector.
            ElementMath.CopyMappedValues(mappedVector, mappedValues, loadVector, NumberOfNodes, dofStart, dofEnd, stageIndex)
            ElementMath.FillIndexTable(NumberOfNodes, dofStart, dofEnd, flowVector, stageIndex)
            ' Both bolt routines get Nothing as their last argument and receive Stage, which stays
            ' 1 on every stage.
            BoltSegmentSolver.BuildElementMatrices(stageIndex, mappedVector, segmentMatrix, Stage, Nothing)
            BoltSegmentSolver.AssembleElementMatrices(stageIndex, mappedVector, boltMatrix, Stage, Nothing)
            ' Liner results go into stageLoads together with flowPairs and flowQuads. Geosynthetic
            ' results go into geoDisplacements, and each call is bounded by its element table's
            ' upper index.
            BoltSegmentSolver.StoreStageLoadResults(UBound(ModelData.LinerElementTypes, 1), flowVector, stageIndex, flowPairs, flowQuads, loadVector, stageLoads)
            BoltSegmentSolver.StoreStageDisplacements(UBound(ModelData.GeosyntheticElementTypes, 1), flowVector, stageIndex, loadVector, geoDisplacements)
        Next
        ' Clears the stage label once every stage has run.
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseLabel2TextChanged("")
    End Sub

End Module
