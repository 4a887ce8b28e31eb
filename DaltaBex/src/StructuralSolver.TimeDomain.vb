Partial Module StructuralSolver

    ''' <summary>
    ''' Time-domain response of each construction stage to each record (AnalysisStrategy 8) or to the
    ''' dynamic loads (AnalysisStrategy 10), by Newmark's method; the tables keep the last stage's records.
    ''' Damping is Rayleigh damping at the model's first natural frequency (SimulationState.DampingMethod
    ''' picks the one- or two-frequency form). With SeismicTypeAnalysis 2 (equivalent linear) each record is run
    ''' again with the moduli and damping ratios read from the decay curves at ReducingFactorEla times the
    ''' largest shear strain of each element, until their relative change is below ToleranceEla or MaxIterationsEla
    ''' passes are made.
    ''' </summary>
    Public Sub RunTimeDomainAnalysis(ByRef nMassType As Short)
        RunRecords(nMassType, 2)
    End Sub

    ''' <summary>
    ''' As RunTimeDomainAnalysis in one pass per record, with each material's own Rayleigh
    ''' coefficients (MaterialProperties rows 9 and 10) and Young's modulus.
    ''' </summary>
    Public Sub RunConstantDampingAnalysis(ByRef nMassType As Short)
        RunRecords(nMassType, 1)
    End Sub

    Private Sub RunRecords(massType As Short, dampingMode As Short)
        Dim stage, block, nodeCount, elementCount, n, i, record, pass, passes, stepIndex, steps, gaussCount, dofCount As Integer
        Dim dofX(), dofY(), heights(), location(,) As Integer
        Dim k(), m(), c(), keff(), work() As Double
        Dim u(), v(), acc(), rhs(), tmp(), f(), du() As Double
        Dim nodeU(2 * SimulationState.NumberOfNodes), nodeV(2 * SimulationState.NumberOfNodes), nodeA(2 * SimulationState.NumberOfNodes) As Double
        Dim liners = UBound(ModelData.LinerElementTypes)
        Dim lU(liners, 4), lV(liners, 4), lA(liners, 4), lR(liners, 2), lRV(liners, 2), lRA(liners, 2) As Double
        Dim stresses(,,), strains(,,), maxShear(), maxShearStress() As Double
        Dim shear(SimulationState.NumberOfElements), damping(SimulationState.NumberOfElements), young(SimulationState.NumberOfElements), changes(SimulationState.NumberOfElements) As Double
        Dim frequency, dt, time, norm, a0, a1, a2, a3, a4, a5 As Double
        Dim beta As Double = SimulationState.BetaW, gamma As Double = SimulationState.GammaW
        Dim stopRequested, written As Boolean
        Dim rsl = DaltaBex.Solver.RslEventManager

        gaussCount = Choose(SimulationState.ElementType, 1, 3, 4, 4)
        dofCount = Choose(SimulationState.ElementType, 6, 12, 8, 16)
        ' Seven or eight result columns for every stage and every record after the first, as in
        ' SimulationState.RunStep. Record r of a stage fills block stage + r - 1, so the last stage's records
        ' follow the earlier stages, as ElementAssembler reads them for AnalysisStrategy 8 and 10; with AnalysisStrategy 9 it
        ' reads block stage, which every record then fills. Dynamic loads follow record 1 whatever the record
        ' (ApplyNodalForces), so AnalysisStrategy 10 runs record 1 alone.
        Dim records As Integer = If(SimulationState.AnalysisStrategy = 10, 1, SimulationState.NumberOfEarthquakes)
        ReDim ModelData.GaussStresses1(CInt(Choose(SimulationState.ElementType, 1, 4, 5, 5)) * SimulationState.NumberOfElements + 1, ModelData.CountAs)
        ReDim ModelData.Strains1(CInt(Choose(SimulationState.ElementType, 1, 4, 5, 5)) * SimulationState.NumberOfElements + 1, ModelData.CountAt)
        ReDim ModelData.GaussStresses2(CInt(Choose(SimulationState.ElementType, 3, 6, 4, 8)) * SimulationState.NumberOfElements + 1, ModelData.CountAu)
        ReDim ModelData.Strains2(CInt(Choose(SimulationState.ElementType, 3, 6, 4, 8)) * SimulationState.NumberOfElements + 1, ModelData.CountAv)

        rsl.RaiseProStageMinChanged(0)
        rsl.RaiseProStageMaxChanged(UBound(ModelData.StagedTypes))
        For stage = 1 To UBound(ModelData.StagedTypes)
            rsl.RaiseProStageValChanged(stage)
            rsl.RaiseLblStageNumberTextChanged(CStr(stage))
            ReDim ModelData.NodeNums(SimulationState.NumberOfNodes)
            ExcavationStageSolver.BuildLocalNumbering(stage, nodeCount, elementCount)
            ReDim dofX(nodeCount)
            ReDim dofY(nodeCount)
            n = 2 * nodeCount
            ExcavationStageSolver.ClearFixedDisplacements(nodeCount, SimulationState.NumberOfFixedNodes, dofX, dofY, stage)
            ExcavationStageSolver.AssignDofIndices(nodeCount, n, dofX, dofY)
            SimulationState.Epoch = n
            ExcavationStageSolver.BuildGlobalDofMap(SimulationState.Epoch, dofX, dofY)
            ' Liner nodes add 3 equations when their node has no local number, otherwise 1, as in
            ' FiniteElementModule.ModelState.
            For i = 1 To UBound(ModelData.NodeLinerTypes)
                For Each liner In ModelData.LinerElementTypes.Skip(1)
                    If liner.Stage <= stage And (ModelData.NodeLinerTypes(i).LocalNode = liner.LNodes(1) Or ModelData.NodeLinerTypes(i).LocalNode = liner.LNodes(2)) Then
                        n += If(ModelData.NodeLinerTypes(i).GlobalNode > UBound(ModelData.NodeTypes) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(i).GlobalNode).LocalName = 0, 3, 1)
                        Exit For
                    End If
                Next
            Next
            ReDim heights(n), location(SimulationState.NumberOfElements, dofCount)
            ReDim rhs(n), tmp(n), f(n), du(n)
            Dim inputs = ModelData.PrescribedAccelerations.Skip(1).Where(Function(p) p.StageStart <= stage And p.StageEnd >= stage).Select(Function(p) CInt(p.Name)).ToList()

            rsl.RaiseProEarthquakeMinChanged(0)
            rsl.RaiseProEarthquakeMaxChanged(records)
            For record = 1 To records
                block = If(SimulationState.AnalysisStrategy = 9, 1, record)
                rsl.RaiseProEarthquakeValChanged(record)
                rsl.RaiseLblEarthquakeValueTextChanged(CStr(record))
                ' Start values: Young's modulus and damping ratio from the material (constant damping),
                ' or modulus and damping at the start of the decay curves.
                ReDim maxShear(elementCount)
                For i = 1 To elementCount
                    young(i) = SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(i).GlobalName).MaterialType)
                    shear(i) = young(i) / (2 * (1 + SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(i).GlobalName).MaterialType)))
                    damping(i) = SimulationState.MaterialProperties(13, ModelData.ElementTypes(ModelData.LocalElements(i).GlobalName).MaterialType) / 100
                Next
                If dampingMode = 2 Then ComputeFailureStrains(elementCount, maxShear, 0, shear, damping, young, changes)
                passes = If(dampingMode = 2 And SimulationState.SeismicTypeAnalysis = 2, Math.Max(1, CInt(SimulationState.MaxIterationsEla)), 1)
                dt = TimeSteps(record)
                ' StoreElementResults sizes the history for StepCounts - 1 steps.
                steps = StepCounts(record) - 1
                a0 = 1 / (beta * dt * dt) : a1 = gamma / (beta * dt) : a2 = 1 / (beta * dt)
                a3 = 1 / (2 * beta) - 1 : a4 = gamma / beta - 1 : a5 = dt / 2 * (gamma / beta - 2)
                rsl.RaiseProIterationMinChanged(0)
                rsl.RaiseProIterationMaxChanged(passes)
                For pass = 1 To passes
                    rsl.RaiseProIterationValChanged(pass)
                    rsl.RaiseLblIterValueTextChanged(CStr(pass))
                    AssembleMaterialStiffness(dampingMode, gaussCount, elementCount, n, k, m, c, work, heights, location, dofX, dofY, stage, massType, damping, frequency, young)
                    If dampingMode = 2 And (pass = 1 Or SimulationState.UpdateFrequency) Then
                        frequency = FundamentalFrequency(k, m, heights, n, dofX, dofY, stage)
                        rsl.RaiseLblOKEigenTextChanged(CStr(Math.Round(frequency / (2 * Math.PI), 4)))
                        AssembleMaterialStiffness(dampingMode, gaussCount, elementCount, n, k, m, c, work, heights, location, dofX, dofY, stage, massType, damping, frequency, young)
                    End If
                    ComputeTributaryLoads(SimulationState.NumberOfSprings, heights, k, m, c, dofX, dofY, stage, SimulationState.PenaltyMass)
                    ApplySupportPenalties(UBound(ModelData.PrescribedDisplacements), heights, k, dofX, dofY, stage)
                    ReDim keff(UBound(k))
                    For i = 1 To UBound(k)
                        keff(i) = k(i) + a0 * m(i) + a1 * c(i)
                    Next
                    LinearSolver.DecomposeCholesky(keff, n, heights)

                    For i = 1 To SimulationState.NumberOfNodes
                        ModelData.Displacements1(i + 1, 2 * record - 1) = 0
                        ModelData.Displacements1(i + 1, 2 * record) = 0
                    Next
                    ReDim u(n), v(n), acc(n), stresses(4, SimulationState.NumberOfElements, gaussCount), strains(4, SimulationState.NumberOfElements, gaussCount), maxShear(elementCount)
                    maxShearStress = Nothing
                    stopRequested = False
                    written = False
                    rsl.RaiseProTimeHistoryMinChanged(0)
                    rsl.RaiseProTimeHistoryMaxChanged(steps)
                    For stepIndex = 1 To steps
                        time = (stepIndex - 1) * dt
                        rsl.RaiseProTimeHistoryValChanged(stepIndex)
                        rsl.RaiseLblTimeValueTextChanged(CStr(Math.Round(time, 4)))
                        rsl.RaiseLblCyclesTextChanged(stepIndex & "/" & steps)
                        ReDim f(n)
                        If SimulationState.AnalysisStrategy = 10 Then
                            ApplyNodalForces(UBound(ModelData.DynamicLoads), dofX, dofY, f, stage, stepIndex, stopRequested, time, record)
                        Else
                            ComputePlasticStress(stage, dofX, dofY, f, stepIndex, SimulationState.PenaltyMass, record, dt, SimulationState.MaterialBedRock, stopRequested, time)
                        End If
                        ' Newmark: Keff u(t+dt) = f + M (a0 u + a2 v + a3 a) + C (a1 u + a4 v + a5 a).
                        For i = 1 To n
                            tmp(i) = a0 * u(i) + a2 * v(i) + a3 * acc(i)
                        Next
                        ProfileProduct(m, heights, tmp, rhs, n)
                        For i = 1 To n
                            f(i) += rhs(i)
                            tmp(i) = a1 * u(i) + a4 * v(i) + a5 * acc(i)
                        Next
                        ProfileProduct(c, heights, tmp, rhs, n)
                        For i = 1 To n
                            rhs(i) += f(i)
                        Next
                        LinearSolver.SubstituteTriangular(keff, rhs, n, heights)
                        For i = 1 To n
                            du(i) = rhs(i) - u(i)
                            tmp(i) = a0 * du(i) - a2 * v(i) - a3 * acc(i)
                            v(i) += dt * ((1 - gamma) * acc(i) + gamma * tmp(i))
                            acc(i) = tmp(i)
                            u(i) = rhs(i)
                        Next
                        ' Stresses and strains are written once, at the step that reaches the record's
                        ' peak-acceleration time; the largest shear strains are tracked at every step.
                        AccumulateStressResults(block, SimulationState.PlaneState, du, dofX, dofY, elementCount, location, strains, stresses, stage, maxShear, maxShearStress, stopRequested And Not written)
                        written = written Or stopRequested
                        ' Histories in cm, cm/s and cm/s², and the largest displacements of the record.
                        For i = 1 To n
                            rhs(i) = u(i) * 100 : tmp(i) = v(i) * 100 : f(i) = acc(i) * 100
                        Next
                        MapDisplacementsToElements(nodeU, nodeV, nodeA, lU, lV, lA, lR, lRV, lRA, rhs, tmp, f, SimulationState.NumberOfNodes, dofX, dofY, stage)
                        ' Without the rigid motion of the input nodes (RigidBodyDisplacements), or relative to them
                        ' (RelativeDisplacements, velocities too).
                        If (SimulationState.RigidBodyDisplacements Or SimulationState.RelativeDisplacements) And inputs.Count > 0 Then
                            Dim baseU = inputs.Average(Function(p) nodeU(2 * p - 1)), baseV = inputs.Average(Function(p) nodeV(2 * p - 1))
                            For i = 1 To SimulationState.NumberOfNodes
                                If dofX(ModelData.NodeNums(i).LocalName) <> 0 Then
                                    nodeU(2 * i - 1) -= baseU
                                    If SimulationState.RelativeDisplacements Then nodeV(2 * i - 1) -= baseV
                                End If
                            Next
                        End If
                        StoreElementResults(SimulationState.NumberOfNodes, dofX, dofY, nodeU, nodeV, nodeA, lU, lV, lA, lR, lRV, lRA, time, stepIndex, stage, record)
                        For i = 1 To SimulationState.NumberOfNodes
                            ModelData.Displacements1(i + 1, 0) = i
                            If Math.Abs(nodeU(2 * i - 1)) > Math.Abs(ModelData.Displacements1(i + 1, 2 * record - 1)) Then ModelData.Displacements1(i + 1, 2 * record - 1) = nodeU(2 * i - 1)
                            If Math.Abs(nodeU(2 * i)) > Math.Abs(ModelData.Displacements1(i + 1, 2 * record)) Then ModelData.Displacements1(i + 1, 2 * record) = nodeU(2 * i)
                        Next
                    Next
                    If Not written Then AccumulateStressResults(block, SimulationState.PlaneState, New Double(n) {}, dofX, dofY, elementCount, location, strains, stresses, stage, maxShear, maxShearStress, True)
                    If passes = 1 Then Exit For
                    ' Equivalent-linear update from the largest shear strains of this pass.
                    ComputeFailureStrains(elementCount, maxShear, SimulationState.ReducingFactorEla, shear, damping, young, changes)
                    For i = 1 To elementCount
                        changes(i) = If(shear(i) = 0, 0, changes(i) / shear(i))
                    Next
                    Dim converged = IsConverged(changes, shear, SimulationState.ToleranceEla, norm)
                    rsl.RaiseLblErrorValueTextChanged(CStr(Math.Round(norm, 6)))
                    If converged Then Exit For
                Next
                ElementAssembler.AssembleElements(SimulationState.PlaneState, SimulationState.NumberOfElements, stage, block)
            Next
        Next
    End Sub

    ''' <summary>
    ''' First natural circular frequency by inverse iteration on K x = w² M x (skyline vectors),
    ''' with the supports and the x equations of the acceleration-input nodes held, at most ResultBuffers.MaxIterationsTimeStep
    ''' iterations, relative tolerance ResultBuffers.ElaTolerance.
    ''' </summary>
    Private Function FundamentalFrequency(k() As Double, m() As Double, heights() As Integer, n As Integer, dofX() As Integer, dofY() As Integer, stage As Integer) As Double
        Dim kk() As Double = CType(k.Clone(), Double())
        Dim x(n), mx(n), y(n) As Double
        Dim lambda, previous, ymx, ymy As Double
        Dim i, it As Integer
        For Each p In ModelData.PrescribedAccelerations.Skip(1)
            i = dofX(ModelData.NodeNums(p.Name).LocalName)
            If i <> 0 And p.StageStart <= stage And p.StageEnd >= stage Then kk(heights(i)) += 1.0E+20
        Next
        ApplySupportPenalties(UBound(ModelData.PrescribedDisplacements), heights, kk, dofX, dofY, stage)
        LinearSolver.DecomposeCholesky(kk, n, heights)
        For i = 1 To n
            x(i) = 1
        Next
        DaltaBex.Solver.RslEventManager.RaiseProModalAnalysisMinChanged(0)
        DaltaBex.Solver.RslEventManager.RaiseProModalAnalysisMaxChanged(ResultBuffers.MaxIterationsTimeStep)
        For it = 1 To ResultBuffers.MaxIterationsTimeStep
            DaltaBex.Solver.RslEventManager.RaiseProModalAnalysisValChanged(it)
            ProfileProduct(m, heights, x, mx, n)
            Array.Copy(mx, y, n + 1)
            LinearSolver.SubstituteTriangular(kk, y, n, heights)
            ' Rayleigh quotient: y = K⁻¹ M x, so w² ≈ (y·Mx) / (y·My).
            ProfileProduct(m, heights, y, x, n)
            ymx = 0 : ymy = 0
            For i = 1 To n
                ymx += y(i) * mx(i)
                ymy += y(i) * x(i)
            Next
            previous = lambda
            lambda = ymx / ymy
            For i = 1 To n
                x(i) = y(i) / Math.Sqrt(ymy)
            Next
            If it > 1 AndAlso Math.Abs(lambda - previous) <= ResultBuffers.ElaTolerance * lambda Then Exit For
        Next
        Return Math.Sqrt(lambda)
    End Function

    ''' <summary>
    ''' y = A x for the symmetric skyline matrix A, whose entry (i, j), i ≤ j, is at
    ''' A(heights(j) - j + i).
    ''' </summary>
    Private Sub ProfileProduct(a() As Double, heights() As Integer, x() As Double, y() As Double, n As Integer)
        Dim i, j As Integer
        For i = 1 To n
            y(i) = 0
        Next
        For j = 1 To n
            y(j) += a(heights(j)) * x(j)
            For i = j - (heights(j) - If(j = 1, 0, heights(j - 1))) + 1 To j - 1
                y(i) += a(heights(j) - j + i) * x(j)
                y(j) += a(heights(j) - j + i) * x(i)
            Next
        Next
    End Sub

End Module
