''' <summary>
''' Runs a staged modal and response-spectrum calculation on a 2D finite element model. ModelState
''' drives it one stage at a time: it numbers the active nodes and DOFs, calls BuildMatrices to
''' assemble banded stiffness and mass from solid, bolt, geosynthetic and liner elements, scales the
''' stiffness by the lumped masses and repacks it as a skyline profile, then obtains eigenvalues.
''' For each requested mode it solves a shifted profile system in GlobalSettings to get the shape.
''' ElementMatrices spreads the shape onto nodes and liner DOFs, VectorOps normalizes it into
''' ModalShapes and TableAO, and ComputeStrainEnergy with ComputeSpectralFactor turns it into nodal
''' forces that WriteNodeLocations stores in SeismicForces. BuildMatrices leaves the liner and
''' geosynthetic DOF tables in SimulationState.Reserve and Backup, and later steps read them by row
''' order, so every loop over those elements must use the same stage filter.
''' </summary>
Module FiniteElementModule

    Public Sub ModelState(ByRef massType As Short, ByRef tolerance As Double, ByRef modeCount As Short)
        Dim period As Double
        Dim elementCount As Integer
        Dim nodeCount As Integer
        Dim firstStage As Short
        Dim lastStage As Short
        Dim maxDisplacement As Double
        Dim jdx As Integer
        Dim idx As Integer
        Dim profileSize As Integer
        Dim dofX() As Integer
        Dim dofY() As Integer
        Dim stiffness(,) As Double
        Dim mass(,) As Double
        Dim connectivity(,) As Integer
        Dim gaussPoints As Short
        Dim bandwidth As Integer
        Dim extraDofs As Short
        Dim linerNode As Short
        Dim stage As Short
        Dim modalForces() As Double
        Dim shift As Double = SimulationState.PenaltyMass
        Dim scale() As Double
        Dim diagonal() As Double
        Dim massDiagonal() As Double
        Dim modeVector() As Double
        Dim columnHeights() As Integer
        Dim errorFlag As Integer
        Dim limit As Integer
        Dim height As Short
        Dim equationCount As Integer
        Dim halfBand As Integer
        Dim displacements() As Double
        Dim linerRotations(,) As Double
        Dim linerDisplacements(,) As Double
        Dim shifted() As Double
        Dim skyline() As Double

        ' Connectivity gets one column per element DOF, two per node, so 3, 6, 4 or 8 nodes give
        ' 6, 12, 8 or 16 columns. gaussPoints is the integration point count that BuildMatrices
        ' passes on to FormElementStiffness.
        Select Case SimulationState.ElementType
            Case 1
                ReDim connectivity(SimulationState.NumberOfElements, 6)
                gaussPoints = 1
            Case 2
                ReDim connectivity(SimulationState.NumberOfElements, 12)
                gaussPoints = 3
            Case 3
                ReDim connectivity(SimulationState.NumberOfElements, 8)
                gaussPoints = 4
            Case 4
                ReDim connectivity(SimulationState.NumberOfElements, 16)
                gaussPoints = 4
        End Select

        ' These two vectors are sized for the whole model rather than for one stage's active
        ' nodes, because ElementMatrices, ComputeStrainEnergy and WriteNodeLocations index them by
        ' model node as 2*node-1 for x and 2*node for y.
        equationCount = 2 * SimulationState.NumberOfNodes
        ReDim displacements(equationCount)
        ReDim modalForces(equationCount)

        ' One specific spectrum name runs every stage from 1 to the last staged type. Any other
        ' name is compared with a prefix followed by a stage number, and the first match limits
        ' the run to that stage; a match at stage 3 sets both firstStage and lastStage to 3.
        If SpectrumSettings.SpectrumName = StringTable.a(24017) Then
            firstStage = 1
            lastStage = UBound(ModelData.StagedTypes)
        Else
            For jdx = 1 To UBound(ModelData.StagedTypes)
                If SpectrumSettings.SpectrumName = StringTable.a(24535) & CStr(jdx) Then
                    firstStage = jdx
                    lastStage = jdx
                    Exit For
                End If
            Next
        End If

        ' Element types 1 and 2 initialize BoltSegmentSolver, and types 3 and 4 initialize
        ' ElementGeometry. This happens once, before the stage loop, and is not repeated for each
        ' stage.
        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            BoltSegmentSolver.Initialize()
        Else
            ElementGeometry.Initialize()
        End If

        ' Each pass rebuilds numbering, DOF map, matrices and the eigen-solution for one stage.
        ' Results go into columns offset by stage, so stages do not overwrite each other's output.
        For stage = firstStage To lastStage
            FiniteElementKernels.ClearVector(displacements, 2 * SimulationState.NumberOfNodes)
            FiniteElementKernels.ClearVector(modalForces, 2 * SimulationState.NumberOfNodes)
            DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseTextChanged(StringTable.a(24514) & CStr(stage))
            ' NodeNums is reallocated empty before BuildLocalNumbering fills it, so local names
            ' from the previous stage are gone. A LocalName left at 0 is what the liner DOF count
            ' below tests for.
            ReDim ModelData.NodeNums(SimulationState.NumberOfNodes)
            ExcavationStageSolver.BuildLocalNumbering(stage, nodeCount, elementCount)
            ReDim dofX(nodeCount)
            ReDim dofY(nodeCount)
            ' This is two DOFs per active node; the restraint and index calls that follow work on
            ' this count before any liner DOFs are added.
            equationCount = 2 * nodeCount
            ExcavationStageSolver.ClearFixedDisplacements(nodeCount, SimulationState.NumberOfFixedNodes, dofX, dofY, stage)
            ExcavationStageSolver.AssignDofIndices(nodeCount, equationCount, dofX, dofY)
            ' Epoch receives the equation count as AssignDofIndices leaves it, before liner DOFs
            ' are appended, and BuildGlobalDofMap reads that value.
            SimulationState.Epoch = equationCount
            ExcavationStageSolver.BuildGlobalDofMap(SimulationState.Epoch, dofX, dofY)
            extraDofs = 0

            ' Counts the extra DOFs needed by liner nodes that belong to a liner active by this
            ' stage. A liner node gets 3 DOFs when its global node lies beyond NodeTypes or has no
            ' local name in this stage, and 1 otherwise. For example, a single liner with one end
            ' on an active solid node and the other end free adds 1 + 3 = 4 DOFs.
            For idx = 1 To UBound(ModelData.NodeLinerTypes)
                linerNode = ModelData.NodeLinerTypes(idx).LocalNode
                For jdx = 1 To UBound(ModelData.LinerElementTypes)
                    If ModelData.LinerElementTypes(jdx).Stage <= stage Then
                        If linerNode = ModelData.LinerElementTypes(jdx).LNodes(1) Or linerNode = ModelData.LinerElementTypes(jdx).LNodes(2) Then
                            If ModelData.NodeLinerTypes(idx).GlobalNode > UBound(ModelData.NodeTypes) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(idx).GlobalNode).LocalName = 0 Then
                                extraDofs += 3
                            Else
                                extraDofs += 1
                            End If
                            ' Leaving the inner loop after the first active liner that uses this
                            ' node means a node shared by several liners is counted only once.
                            Exit For
                        End If
                    End If
                Next
            Next

            ' Liner DOFs are numbered after the solid DOFs, so every per-equation array below is
            ' sized to include them.
            equationCount += extraDofs
            ReDim linerRotations(UBound(ModelData.LinerElementTypes), 2)
            ReDim linerDisplacements(UBound(ModelData.LinerElementTypes), 4)
            ReDim scale(equationCount)
            ReDim diagonal(equationCount)
            ReDim massDiagonal(equationCount)
            ReDim modeVector(equationCount)
            ReDim columnHeights(equationCount)

            ' With massType 2, BuildMatrices accumulates the lumped masses into diagonal. It turns
            ' columnHeights into running totals whose last entry is the profile length, and it
            ' returns the largest DOF spread of any element as bandwidth.
            BuildMatrices(gaussPoints, elementCount, equationCount, stiffness, mass, diagonal, columnHeights, connectivity, dofX, dofY, stage, massType, bandwidth)
            ' The springs are added after assembly and before the mass scaling, so their terms are
            ' scaled together with the element stiffness.
            StiffnessAssembler.ApplyNodalLoads(SimulationState.NumberOfSprings, stiffness, dofX, dofY)

            ' columnHeights(equationCount) is the running total of all column heights, which is
            ' the length of the skyline profile.
            ReDim shifted(columnHeights(equationCount))
            ReDim skyline(columnHeights(equationCount))

            ' The eigen routines later overwrite diagonal with eigenvalues, which the mode loop
            ' reads as diagonal(idx), so the masses are saved first for ComputeStrainEnergy. Index
            ' 0 is never copied and stays 0, which is the mass a restrained DOF (number 0) reads.
            For idx = 1 To equationCount
                massDiagonal(idx) = diagonal(idx)
            Next

            ' Each scale factor is 1 over the square root of the DOF's mass, so a mass of 4 gives
            ' 0.5. It is applied on both sides of the stiffness below and again to the solved
            ' vector in GlobalSettings, moving between mass-weighted and physical coordinates.
            For idx = 1 To equationCount
                scale(idx) = 1 / Math.Sqrt(diagonal(idx))
            Next

            ' stiffness(i, j) holds the entry in row i and column i+j-1, so the band is cut short
            ' near the end of the matrix. With 10 equations and bandwidth 3, row 8 uses limit 3
            ' (columns 8 to 10) while row 5 uses 4. Each entry becomes K/sqrt(m_i*m_j), so K = 8
            ' with masses 2 and 8 becomes 2.
            For idx = 1 To equationCount
                If idx <= equationCount - bandwidth Then
                    limit = bandwidth + 1
                Else
                    limit = equationCount - idx + 1
                End If
                For jdx = 1 To limit
                    stiffness(idx, jdx) = stiffness(idx, jdx) * scale(idx) * scale(idx + jdx - 1)
                Next
            Next

            ' This copies the upper band column by column into the skyline, from the top of each
            ' column down to its diagonal, so the diagonal of column i lands at columnHeights(i).
            ' For a column 5 of height 3, rows 3, 4 and 5 come from stiffness(3,3), stiffness(4,2)
            ' and stiffness(5,1). The copy assumes the first column holds only its diagonal.
            skyline(1) = stiffness(1, 1)
            limit = 1
            For idx = 2 To equationCount
                height = columnHeights(idx) - columnHeights(idx - 1)
                For jdx = 1 To height
                    limit += 1
                    skyline(limit) = stiffness(idx + jdx - height, 1 - jdx + height)
                Next
            Next

            DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseMaxChanged(3)
            DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseTextChanged(StringTable.a(24479))
            DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseValChanged(1)
            ' halfBand counts the diagonal plus the off-diagonals, which matches the second
            ' dimension of stiffness.
            halfBand = bandwidth + 1
            MatrixSolvers.ApplyGivensRotations(stiffness, diagonal, modeVector, equationCount, halfBand)
            ' errorFlag is set to 1 before the eigenvalue call, and that call is expected to
            ' change it. If it is still 1 afterwards, Exit For leaves the stage loop: this stage
            ' writes no modes and later stages are not run.
            errorFlag = 1
            DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseValChanged(2)
            MatrixSolvers.TridiagonalEigenvalues(diagonal, modeVector, tolerance, errorFlag, equationCount, ResultBuffers.MaxIterationsTimeStep)
            If errorFlag = 1 Then Exit For

            DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseMaxChanged(modeCount)
            ' modeCount modes are extracted per stage, and mode idx uses the idx-th entry of
            ' diagonal as its eigenvalue.
            For idx = 1 To modeCount
                DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseValChanged(idx)
                DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseTextChanged(StringTable.a(24455) & CStr(idx))
                ' The profile is copied fresh from skyline for each mode, so neither the shift nor
                ' the solve ever changes skyline.
                For jdx = 1 To columnHeights(equationCount)
                    shifted(jdx) = skyline(jdx)
                Next
                ' columnHeights(j) is the address of the j-th diagonal in the profile, so this
                ' subtracts the current eigenvalue from every diagonal and leaves the off-diagonal
                ' entries untouched.
                For jdx = 1 To UBound(columnHeights)
                    shifted(columnHeights(jdx)) = shifted(columnHeights(jdx)) - diagonal(idx)
                Next
                ' The penalty value, read once from SimulationState.PenaltyMass at the top, is
                ' added only to the first diagonal entry.
                shifted(1) = shifted(1) + shift
                For jdx = 1 To equationCount
                    modeVector(jdx) = 0
                Next
                ' The right-hand side is zero except in the first equation, where it equals the
                ' shifted and penalized first diagonal. This gives the near-singular shifted
                ' system a definite solution whose direction is the mode shape.
                modeVector(1) = shifted(1)

                ' profileSize is the full profile length. GlobalSettings then reads shifted as a
                ' triangular profile with its diagonals at columnHeights and returns modeVector
                ' already multiplied back by scale.
                profileSize = UBound(shifted)
                MatrixSolvers.MultiplyProfileMatrix(shifted, columnHeights, equationCount, profileSize)
                GlobalSettings(shifted, modeVector, columnHeights, equationCount, profileSize, scale)
                ' The peak is taken over every equation, liner DOFs included, and VectorOps
                ' divides by it. The largest component across nodes and liner DOFs therefore comes
                ' out as ±1.
                FindMaxAbs(modeVector, maxDisplacement)
                ElementMatrices(displacements, linerRotations, linerDisplacements, modeVector, SimulationState.NumberOfNodes, dofX, dofY, stage)
                VectorOps(SimulationState.NumberOfNodes, dofX, dofY, displacements, linerRotations, linerDisplacements, maxDisplacement, idx, stage, diagonal)
                ' The period is a constant divided by the square root of the eigenvalue; an
                ' eigenvalue of 100 gives 0.62831854.
                period = 6.2831854 / Math.Sqrt(diagonal(idx))
                ' The masses saved before the eigen-solution supply both the participation terms
                ' and the force magnitudes. The period chooses the spectral ordinate.
                ComputeStrainEnergy(massDiagonal, period, displacements, dofX, dofY, SimulationState.NumberOfNodes, modalForces)
                WriteNodeLocations(SimulationState.NumberOfNodes, dofX, dofY, modalForces, idx, stage)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Solves the profile system in place. Forward elimination and back substitution use profile as
    ''' the upper triangle, with each column stored from its top entry down to its diagonal at
    ''' heights(column). The loop bound n is UBound(heights), the equation count. The array
    ''' parameters are passed ByVal, but element writes to vector still reach the caller's
    ''' modeVector, and profile itself is only read.
    ''' </summary>
    Public Sub GlobalSettings(ByVal profile() As Double, ByVal vector() As Double, ByVal heights() As Integer, ByVal equationCount As Integer, ByVal profileSize As Integer, ByVal scale() As Double)
        Dim row As Integer
        Dim position As Integer
        Dim offset As Integer
        Dim index As Integer
        Dim start As Integer
        Dim factor As Double
        Dim idx As Integer
        Dim col As Integer
        Dim n As Integer = UBound(heights)
        Dim count As Integer
        Dim pivot As Double
        Dim sum As Double
        Dim last As Integer = n - 1

        ' For each pivot column col, the entry in row col and column row sits at heights(row) -
        ' (row - col). It exists only if that address is above the previous column's end. With
        ' heights(3) = 6 and heights(4) = 9, the pair col 2, row 4 reads address 7, while col 1,
        ' row 4 gives address 6, which belongs to column 3 and is skipped.
        For col = 1 To last
            pivot = profile(heights(col))
            offset = 0
            For row = col + 1 To n
                offset += 1
                position = heights(row) - offset
                If position - heights(row - 1) > 0 Then
                    factor = profile(position) / pivot
                    vector(row) = vector(row) - factor * vector(col)
                End If
            Next
        Next

        ' Back substitution starts from the last equation, which by then depends only on its own
        ' diagonal.
        vector(n) = vector(n) / profile(heights(n))

        ' Each row subtracts the already solved later unknowns, using the same address rule taken
        ' column by column, and then divides by its own diagonal.
        For row = n - 1 To 1 Step -1
            count = 0
            sum = 0
            For col = row + 1 To n
                count += 1
                index = heights(row + count) - count
                start = heights(row + count - 1)
                If index - start > 0 Then
                    sum += profile(index) * vector(col)
                End If
            Next
            vector(row) = (vector(row) - sum) / profile(heights(row))
        Next

        ' The loop starts at index 0, where scale is never set in ModelState and stays 0. This
        ' forces vector(0) to 0, and that is the value ElementMatrices reads when a Reserve entry
        ' is 0.
        For idx = 0 To UBound(vector)
            vector(idx) = scale(idx) * vector(idx)
        Next
    End Sub

    ''' <summary>
    ''' Assembles one stage's global matrices. It first builds DOF connectivity for solid, bolt,
    ''' geosynthetic and liner elements, recording column heights and the widest DOF spread as
    ''' bandwidth. It then allocates stiffness and mass with bandwidth+1 columns and adds each
    ''' element's contribution. massType 1 uses the full element mass and AssembleStiffness.
    ''' massType 2 sends the mass diagonal into lumpedMass and the stiffness into the upper band
    ''' through AssembleSymmetric. Reserve and Backup are rebuilt here and must keep the same row
    ''' order as the later loops that read them.
    ''' </summary>
    Public Sub BuildMatrices(ByRef gaussPoints As Short, ByRef elementCount As Integer, ByRef equationCount As Integer, ByRef stiffness(,) As Double, ByRef mass(,) As Double, ByRef lumpedMass() As Double, ByRef columnHeights() As Integer, ByRef connectivity(,) As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stage As Short, ByRef massType As Short, ByRef bandwidth As Integer)
        Dim dofCount As Short
        Dim nodesPerElement As Short
        Dim elementStiffness(,) As Double
        Dim elementMass(,) As Double
        Dim coordinates(,) As Double
        Dim extraStiffness(,) As Double
        Dim boltStiffness(,) As Double
        Dim boltConnectivity(,) As Integer
        Dim node As Integer
        Dim col As Short
        Dim element As Integer
        Dim boltCount As Short
        Dim linerStiffness(,) As Double
        Dim barStiffness(,) As Double
        Dim boltIndex As Short
        Dim geoCount As Short
        Dim linerCount As Short

        ' Reserve is cleared here and rebuilt further down from this stage's active liners.
        SimulationState.Reserve = Nothing

        Select Case SimulationState.ElementType
            Case 1
                dofCount = 6
                nodesPerElement = 3
                ReDim coordinates(3, 2)
                ReDim elementStiffness(6, 6)
                ReDim elementMass(6, 6)
                ReDim extraStiffness(6, 6)
                ReDim boltStiffness(12, 12)
            Case 2
                dofCount = 12
                nodesPerElement = 6
                ReDim coordinates(6, 2)
                ReDim elementStiffness(12, 12)
                ReDim elementMass(12, 12)
                ReDim extraStiffness(12, 12)
                ReDim boltStiffness(24, 24)
            Case 3
                dofCount = 8
                nodesPerElement = 4
                ReDim coordinates(4, 2)
                ReDim elementStiffness(8, 8)
                ReDim elementMass(8, 8)
                ReDim extraStiffness(8, 8)
                ReDim boltStiffness(16, 16)
            Case 4
                dofCount = 16
                nodesPerElement = 8
                ReDim coordinates(8, 2)
                ReDim elementStiffness(16, 16)
                ReDim elementMass(16, 16)
                ReDim extraStiffness(16, 16)
                ReDim boltStiffness(32, 32)
        End Select

        ' The heights are reset so nothing carries over from the previous stage. The element loops
        ' below add per-column heights, and the running-total step near the end turns them into
        ' profile addresses.
        For node = 1 To equationCount
            columnHeights(node) = 0
        Next

        bandwidth = 0
        For element = 1 To elementCount
            For node = 1 To nodesPerElement
                ' In each connectivity row, column 2k-1 holds the x DOF of the element's k-th node
                ' and column 2k holds its y DOF, so node 3 fills columns 5 and 6. A restrained
                ' direction carries DOF 0.
                connectivity(element, 2 * node - 1) = dofX(ModelData.LocalElements(element).Nodes(node))
                connectivity(element, 2 * node) = dofY(ModelData.LocalElements(element).Nodes(node))
            Next
            StiffnessAssembler.ComputeColumnHeights(columnHeights, connectivity, dofCount, element)
            ' The bandwidth ends up as the largest spread between the highest and lowest nonzero
            ' DOF found in any element's connectivity row.
            If bandwidth < ArrayHelpers(connectivity, element, dofCount) Then
                bandwidth = ArrayHelpers(connectivity, element, dofCount)
            End If
        Next

        boltCount = 0
        ' The first pass only counts the active bolts of the matching model type in order to size
        ' boltConnectivity. The second pass applies the same filter, so the bolt assembly loop
        ' further down can reuse its running index as the row number.
        For element = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(element).ModelType = StringTable.a(24097) And ModelData.BoltElementTypes(element).Stage <= stage Then
                boltCount += 1
            End If
        Next

        Select Case SimulationState.ElementType
            Case 1
                ReDim boltConnectivity(boltCount, 12)
            Case 2
                ReDim boltConnectivity(boltCount, 24)
            Case 3
                ReDim boltConnectivity(boltCount, 16)
            Case 4
                ReDim boltConnectivity(boltCount, 32)
        End Select

        boltCount = 0
        For element = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(element).ModelType = StringTable.a(24097) And ModelData.BoltElementTypes(element).Stage <= stage Then
                boltCount += 1

                ' A bolt's connectivity joins the DOFs of its two plane elements, one after the
                ' other. Each node is looked up through NodeNums(global node).LocalName and then
                ' dofX or dofY. Type 1 uses 3 nodes per element, type 2 uses 6, type 3 uses 4 and
                ' type 4 uses 8, giving 12, 24, 16 or 32 columns.
                If SimulationState.ElementType = 1 Then
                    boltConnectivity(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltConnectivity, 12, boltCount)
                    If bandwidth < ArrayHelpers(boltConnectivity, boltCount, 12) Then
                        bandwidth = ArrayHelpers(boltConnectivity, boltCount, 12)
                    End If
                End If

                If SimulationState.ElementType = 2 Then
                    boltConnectivity(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(6)).LocalName)
                    boltConnectivity(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(6)).LocalName)
                    boltConnectivity(boltCount, 13) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 14) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 15) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 16) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 17) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 18) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 19) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 20) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 21) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 22) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 23) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(6)).LocalName)
                    boltConnectivity(boltCount, 24) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(6)).LocalName)
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltConnectivity, 24, boltCount)
                    If bandwidth < ArrayHelpers(boltConnectivity, boltCount, 24) Then
                        bandwidth = ArrayHelpers(boltConnectivity, boltCount, 24)
                    End If
                End If

                If SimulationState.ElementType = 3 Then
                    boltConnectivity(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 13) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 14) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 15) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 16) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(4)).LocalName)
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltConnectivity, 16, boltCount)
                    If bandwidth < ArrayHelpers(boltConnectivity, boltCount, 16) Then
                        bandwidth = ArrayHelpers(boltConnectivity, boltCount, 16)
                    End If
                End If

                If SimulationState.ElementType = 4 Then
                    boltConnectivity(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(6)).LocalName)
                    boltConnectivity(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(6)).LocalName)
                    boltConnectivity(boltCount, 13) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(7)).LocalName)
                    boltConnectivity(boltCount, 14) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(7)).LocalName)
                    boltConnectivity(boltCount, 15) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(8)).LocalName)
                    boltConnectivity(boltCount, 16) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(1)).Nodes(8)).LocalName)
                    boltConnectivity(boltCount, 17) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 18) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(1)).LocalName)
                    boltConnectivity(boltCount, 19) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 20) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(2)).LocalName)
                    boltConnectivity(boltCount, 21) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 22) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(3)).LocalName)
                    boltConnectivity(boltCount, 23) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 24) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(4)).LocalName)
                    boltConnectivity(boltCount, 25) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 26) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(5)).LocalName)
                    boltConnectivity(boltCount, 27) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(6)).LocalName)
                    boltConnectivity(boltCount, 28) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(6)).LocalName)
                    boltConnectivity(boltCount, 29) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(7)).LocalName)
                    boltConnectivity(boltCount, 30) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(7)).LocalName)
                    boltConnectivity(boltCount, 31) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(8)).LocalName)
                    boltConnectivity(boltCount, 32) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(element).PlaneElement(2)).Nodes(8)).LocalName)
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltConnectivity, 32, boltCount)
                    If bandwidth < ArrayHelpers(boltConnectivity, boltCount, 32) Then
                        bandwidth = ArrayHelpers(boltConnectivity, boltCount, 32)
                    End If
                End If
            End If
        Next

        geoCount = 0
        ' Backup is sized to the active geosynthetic count with 4 columns: x and y DOF of the
        ' first node, then of the second. A node without a DOF in that direction stores 0.
        For element = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(element).Stage <= stage Then
                geoCount += 1
            End If
        Next

        ReDim SimulationState.Backup(geoCount, 4)
        geoCount = 0
        For element = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(element).Stage <= stage Then
                geoCount += 1
                For node = 1 To 2
                    If dofX(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(element).Nodes(node)).LocalName) = 0 Then
                        SimulationState.Backup(geoCount, 2 * node - 1) = 0
                    Else
                        SimulationState.Backup(geoCount, 2 * node - 1) = dofX(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(element).Nodes(node)).LocalName)
                    End If
                    If dofY(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(element).Nodes(node)).LocalName) = 0 Then
                        SimulationState.Backup(geoCount, 2 * node) = 0
                    Else
                        SimulationState.Backup(geoCount, 2 * node) = dofY(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(element).Nodes(node)).LocalName)
                    End If
                Next
                StiffnessAssembler.ComputeColumnHeights(columnHeights, SimulationState.Backup, 4, geoCount)
            End If
        Next

        linerCount = 0
        For element = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(element).Stage <= stage Then
                linerCount += 1
            End If
        Next

        ' Each Reserve row holds, for the liner's first and then second node, the values of Ids,
        ' Lows and Highs at that liner node. ElementMatrices reads columns 1, 2, 4 and 5 as
        ' translations and columns 3 and 6 as rotations.
        ReDim SimulationState.Reserve(linerCount, 6)
        linerCount = 0
        For element = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(element).Stage <= stage Then
                linerCount += 1
                For node = 1 To 2
                    SimulationState.Reserve(linerCount, 3 * node - 2) = SimulationState.Ids(ModelData.LinerElementTypes(element).LNodes(node))
                    SimulationState.Reserve(linerCount, 3 * node - 1) = SimulationState.Lows(ModelData.LinerElementTypes(element).LNodes(node))
                    SimulationState.Reserve(linerCount, 3 * node) = SimulationState.Highs(ModelData.LinerElementTypes(element).LNodes(node))
                Next
                StiffnessAssembler.ComputeColumnHeights(columnHeights, SimulationState.Reserve, 6, linerCount)
                If bandwidth < ArrayHelpers(SimulationState.Reserve, linerCount, 6) Then
                    bandwidth = ArrayHelpers(SimulationState.Reserve, linerCount, 6)
                End If
            End If
        Next

        ' Running totals turn each column height into the profile address of that column's
        ' diagonal. Heights 1, 2, 2, 3 become 1, 3, 5, 8, so the profile length is 8.
        For node = 2 To equationCount
            columnHeights(node) = columnHeights(node) + columnHeights(node - 1)
        Next

        ' The column count covers the diagonal plus bandwidth off-diagonals. Both matrices are
        ' then cleared explicitly, together with lumpedMass.
        ReDim stiffness(equationCount, bandwidth + 1)
        ReDim mass(equationCount, bandwidth + 1)

        For node = 1 To equationCount
            lumpedMass(node) = 0
            For col = 1 To bandwidth + 1
                stiffness(node, col) = 0
                mass(node, col) = 0
            Next
        Next

        For element = 1 To elementCount
            DaltaBex.Solver.FrmAnalysisModalEventManager.RaiseValChanged(1)
            For node = 1 To nodesPerElement
                coordinates(node, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(element).GlobalName).Nodes(node)).x
                coordinates(node, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(element).GlobalName).Nodes(node)).Y
            Next
            ' Coordinates come from the element's global record. Material rows 1 to 3 for its
            ' material type go to the kernel, which returns the element stiffness.
            ' BoltSegmentSolver and AddMatrixBlock then combine the extra stiffness for this
            ' element with it.
            FiniteElementKernels.ProcessElementMaterial(SimulationState.ElementType, gaussPoints, ModelData.LocalElements(element).GlobalName, SimulationState.PlaneState, coordinates, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(element).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(element).GlobalName).MaterialType), SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(element).GlobalName).MaterialType), elementStiffness)
            BoltSegmentSolver.AssembleGlobal(ModelData.LocalElements(element).GlobalName, extraStiffness, stage)
            StiffnessAssembler.AddMatrixBlock(dofCount, elementStiffness, extraStiffness)
            ' Row 4 of the material grid (unit weight) divided by 10 is the density of the element mass, as in
            ' StructuralSolver.BuildConnectivityMatrices.
            FormElementStiffness(SimulationState.ElementType, gaussPoints, element, coordinates, SimulationState.MaterialProperties(4, ModelData.ElementTypes(ModelData.LocalElements(element).GlobalName).MaterialType) / 10, elementMass, massType)
            ' With massType 1 the element mass and stiffness both go into the lower-band layout of
            ' AssembleStiffness. With massType 2 only the mass diagonal is accumulated into
            ' lumpedMass, and the stiffness goes into the upper band.
            Select Case massType
                Case 1
                    AssembleStiffness(mass, elementMass, connectivity, element)
                    AssembleStiffness(stiffness, elementStiffness, connectivity, element)
                Case 2
                    StructuralSolver.AddDiagonalToVector(lumpedMass, elementMass, connectivity, element)
                    AssembleSymmetric(stiffness, elementStiffness, connectivity, element)
            End Select
        Next

        linerCount = 0
        For element = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(element).Stage <= stage Then
                linerCount += 1
                ' Liners add mass here, while their stiffness is added in the last loop. The two
                ' node positions go into the first two rows of coordinates, and a fresh 6x6 matrix
                ' is used for each liner. Its rows follow the six Reserve columns.
                ReDim elementMass(6, 6)
                coordinates(1, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(element).LNodes(1)).x
                coordinates(1, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(element).LNodes(1)).Y
                coordinates(2, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(element).LNodes(2)).x
                coordinates(2, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(element).LNodes(2)).Y
                Select Case massType
                    Case 1
                        FillQuadMatrix(elementMass, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(element).MaterialType).Density, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(element).MaterialType).area, coordinates)
                        AssembleStiffness(mass, elementMass, SimulationState.Reserve, linerCount)
                    Case 2
                        FillShellMatrix(elementMass, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(element).MaterialType).Density, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(element).MaterialType).area, coordinates)
                        StructuralSolver.AddDiagonalToVector(lumpedMass, elementMass, SimulationState.Reserve, linerCount)
                End Select
            End If
        Next

        ' This uses the same model type and stage filter as the connectivity passes, so boltIndex
        ' points at the matching boltConnectivity row. All four element-type branches make the
        ' same call.
        boltIndex = 0
        For element = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(element).ModelType = StringTable.a(24097) And ModelData.BoltElementTypes(element).Stage <= stage Then
                boltIndex += 1
                Select Case SimulationState.ElementType
                    Case 1
                        ElementGeometry.ComputeProperties(boltStiffness, element)
                        Select Case massType
                            Case 1
                                AssembleStiffness(stiffness, boltStiffness, boltConnectivity, boltIndex)
                            Case 2
                                AssembleSymmetric(stiffness, boltStiffness, boltConnectivity, boltIndex)
                        End Select
                    Case 2
                        ElementGeometry.ComputeProperties(boltStiffness, element)
                        Select Case massType
                            Case 1
                                AssembleStiffness(stiffness, boltStiffness, boltConnectivity, boltIndex)
                            Case 2
                                AssembleSymmetric(stiffness, boltStiffness, boltConnectivity, boltIndex)
                        End Select
                    Case 3
                        ElementGeometry.ComputeProperties(boltStiffness, element)
                        Select Case massType
                            Case 1
                                AssembleStiffness(stiffness, boltStiffness, boltConnectivity, boltIndex)
                            Case 2
                                AssembleSymmetric(stiffness, boltStiffness, boltConnectivity, boltIndex)
                        End Select
                    Case 4
                        ElementGeometry.ComputeProperties(boltStiffness, element)
                        Select Case massType
                            Case 1
                                AssembleStiffness(stiffness, boltStiffness, boltConnectivity, boltIndex)
                            Case 2
                                AssembleSymmetric(stiffness, boltStiffness, boltConnectivity, boltIndex)
                        End Select
                End Select
            End If
        Next

        geoCount = 0
        For element = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(element).Stage <= stage Then
                geoCount += 1
                ' Each bar gets a fresh 4x4 matrix, matched to its Backup row through geoCount,
                ' which advances under the same stage filter as when Backup was filled.
                ReDim barStiffness(4, 4)
                BoltSegmentSolver.AssembleBarElement(barStiffness, element)
                Select Case massType
                    Case 1
                        AssembleStiffness(stiffness, barStiffness, SimulationState.Backup, geoCount)
                    Case 2
                        AssembleSymmetric(stiffness, barStiffness, SimulationState.Backup, geoCount)
                End Select
            End If
        Next

        linerCount = 0
        For element = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(element).Stage <= stage Then
                linerCount += 1
                ' Each liner gets a fresh 6x6 stiffness matrix, assembled against the same Reserve
                ' row that its mass used.
                ReDim linerStiffness(6, 6)
                BoltSegmentSolver.BuildLocalMatrix(element, linerStiffness)
                Select Case massType
                    Case 1
                        AssembleStiffness(stiffness, linerStiffness, SimulationState.Reserve, linerCount)
                    Case 2
                        AssembleSymmetric(stiffness, linerStiffness, SimulationState.Reserve, linerCount)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the spread between the largest DOF in a connectivity row and the smallest positive
    ''' one, ignoring restrained zeros. The row 0, 12, 5, 7, 0, 9 gives 12 - 5 = 7, and a row of all
    ''' zeros gives 0.
    ''' </summary>
    Public Function ArrayHelpers(ByRef table(,) As Integer, ByRef row As Integer, ByRef columns As Integer) As Integer
        Dim col As Integer
        Dim highest As Integer = 0
        Dim lowest As Integer

        For col = 1 To columns
            If table(row, col) > highest Then
                highest = table(row, col)
            End If
        Next

        lowest = highest
        For col = 1 To columns
            If table(row, col) < lowest And table(row, col) > 0 Then
                lowest = table(row, col)
            End If
        Next

        Return highest - lowest
    End Function

    ''' <summary>
    ''' Builds the element mass matrix by Gauss integration of N·Nᵀ times detJ, weight and density.
    ''' With massType 2 it then lumps the result onto the diagonal. The rows and columns follow the
    ''' connectivity order, x then y for each node.
    ''' </summary>
    Public Sub FormElementStiffness(ByRef elementType As Integer, ByRef gaussPoints As Integer, ByRef element As Integer, ByRef coordinates(,) As Double, ByRef density As Single, ByRef result(,) As Double, ByRef massType As Integer)
        Dim determinant As Double
        Dim dofCount As Short
        Dim nodeCount As Short
        Dim derivatives(,) As Double
        Dim shape() As Double
        Dim dy1 As Double
        Dim dy2 As Double
        Dim dy3 As Double
        Dim diagonalSum As Double
        Dim area As Double
        Dim totalMass As Double
        Dim pointMatrix(,) As Double
        Dim weightFactor As Double
        Dim jacobian(2, 2) As Double
        Dim inverse(2, 2) As Double
        Dim idx As Short
        Dim dimension As Short
        Dim rows As Short = 2
        Dim points(,) As Double
        Dim weights() As Double
        Dim col As Integer

        Select Case elementType
            Case 1
                ReDim derivatives(2, 3)
                ReDim shape(3)
                nodeCount = 3
                dofCount = 6
            Case 2
                ReDim derivatives(2, 6)
                ReDim shape(6)
                nodeCount = 6
                dofCount = 12
            Case 3
                ReDim derivatives(2, 4)
                ReDim shape(4)
                nodeCount = 4
                dofCount = 8
            Case 4
                ReDim derivatives(2, 8)
                ReDim shape(8)
                nodeCount = 8
                dofCount = 16
        End Select

        ReDim pointMatrix(dofCount, dofCount)
        dimension = 2
        ReDim points(gaussPoints, 2)
        ReDim weights(gaussPoints)
        FiniteElementKernels.ZeroMatrixRange(result, dofCount, dofCount)

        ' Triangles (types 1 and 2) use the kernel's own rule, and quadrilaterals use GaussTables.
        ' Both fill points and weights for gaussPoints points.
        If elementType = 1 Or elementType = 2 Then
            FiniteElementKernels.SetQuadratureRule(points, weights, gaussPoints)
        Else
            GaussTables.FillGaussRule(points, weights, gaussPoints)
        End If

        For idx = 1 To gaussPoints
            Select Case elementType
                Case 1
                    FiniteElementKernels.ComputeLinearShapeDerivatives(derivatives, shape, points, idx)
                Case 2
                    FiniteElementKernels.ComputeQuadraticShapeDerivatives(derivatives, shape, points, idx)
                Case 3
                    GaussTables.FillQuadShapeFunctions(derivatives, shape, points, idx)
                Case 4
                    FiniteElementKernels.ComputeSerendipityDerivatives(derivatives, shape, points, idx)
            End Select
            FiniteElementKernels.MultiplyMatrices(derivatives, coordinates, jacobian, dimension, nodeCount, dimension)
            FiniteElementKernels.InvertMatrix2x2(jacobian, inverse, determinant)
            ExpandVector(pointMatrix, shape, dofCount, rows)
            ' Triangle weights carry an extra factor of 0.5 here, while quadrilateral weights are
            ' used as given.
            If elementType = 1 Or elementType = 2 Then
                weightFactor = 0.5 * determinant * weights(idx) * density
            Else
                weightFactor = determinant * weights(idx) * density
            End If
            FiniteElementKernels.ScaleMatrixEntries(pointMatrix, weightFactor, dofCount, dofCount)
            FiniteElementKernels.AddMatrices(result, pointMatrix, dofCount, dofCount)
        Next

        ' Lumping works from the element area computed from the corner coordinates. Triangles use
        ' rows 1 to 3. Quadrilaterals are split into triangles 1-2-3 and 1-3-4, so a unit square
        ' with corners (0,0), (1,0), (1,1), (0,1) gives 0.5 + 0.5 = 1.
        If massType = 2 Then
            If elementType = 1 Or elementType = 2 Then
                dy1 = coordinates(2, 2) - coordinates(3, 2)
                dy2 = coordinates(3, 2) - coordinates(1, 2)
                dy3 = coordinates(1, 2) - coordinates(2, 2)
                area = 0.5 * Math.Abs(coordinates(1, 1) * dy1 + coordinates(2, 1) * dy2 + coordinates(3, 1) * dy3)
            End If
            If elementType = 3 Or elementType = 4 Then
                dy1 = coordinates(2, 2) - coordinates(3, 2)
                dy2 = coordinates(3, 2) - coordinates(1, 2)
                dy3 = coordinates(1, 2) - coordinates(2, 2)
                area = 0.5 * Math.Abs(coordinates(1, 1) * dy1 + coordinates(2, 1) * dy2 + coordinates(3, 1) * dy3)
                dy1 = coordinates(3, 2) - coordinates(4, 2)
                dy2 = coordinates(4, 2) - coordinates(1, 2)
                dy3 = coordinates(1, 2) - coordinates(3, 2)
                area += 0.5 * Math.Abs(coordinates(1, 1) * dy1 + coordinates(3, 1) * dy2 + coordinates(4, 1) * dy3)
            End If

            ' The odd diagonal entries are the x DOFs, so the sum covers one direction only. Every
            ' diagonal entry is rescaled so that this direction totals density*area. With density
            ' 2, area 1 and an x sum of 1.5, each diagonal entry is multiplied by 2/1.5.
            totalMass = density * area
            diagonalSum = 0
            For idx = 1 To UBound(result) Step 2
                diagonalSum += result(idx, idx)
            Next
            For idx = 1 To UBound(result)
                result(idx, idx) = result(idx, idx) * totalMass / diagonalSum
            Next
            ' After rescaling, the off-diagonal terms are dropped, leaving a purely diagonal
            ' element mass for AddDiagonalToVector.
            For idx = 1 To dofCount
                For col = 1 To dofCount
                    If idx <> col Then
                        result(idx, col) = 0
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds N·Nᵀ expanded to DOFs. The result holds Ni·Nj where both DOFs point in the same
    ''' direction and 0 between x and y. For three nodes, result(1,3) = N1·N2 and result(1,2) = 0.
    ''' nodeCount is dofCount divided by rows.
    ''' </summary>
    Public Sub ExpandVector(ByRef result(,) As Double, ByRef shape() As Double, ByRef dofCount As Integer, ByRef rows As Integer)
        Dim transposed(,) As Double
        Dim row As Short
        Dim col As Short
        Dim nodeCount As Short
        Dim expanded(dofCount, rows) As Double

        ReDim transposed(rows, dofCount)
        nodeCount = CShort(dofCount / rows)

        For row = 1 To dofCount
            For col = 1 To rows
                expanded(row, col) = 0
            Next
        Next

        For row = 1 To rows
            For col = 1 To dofCount
                transposed(row, col) = 0
            Next
        Next

        For row = 1 To nodeCount
            For col = 1 To rows
                expanded((row - 1) * rows + col, col) = shape(row)
                transposed(col, (row - 1) * rows + col) = shape(row)
            Next
        Next

        FiniteElementKernels.MultiplyMatrices(expanded, transposed, result, dofCount, rows, dofCount)
    End Sub

    ''' <summary>
    ''' Adds an element matrix into a lower-band layout. The diagonal sits in column halfBand+1,
    ''' where halfBand is the target's width minus 1, and row r, column c goes to band column c - r
    ''' + halfBand + 1. Only pairs with c ≤ r are kept, and zero DOFs are skipped. With halfBand 3,
    ''' row DOF 7 and column DOF 5 add into target(7,2).
    ''' </summary>
    Public Sub AssembleStiffness(ByRef target(,) As Double, ByRef element(,) As Double, ByRef connectivity(,) As Integer, ByRef elementIndex As Integer)
        Dim halfBand As Integer
        Dim i As Short
        Dim j As Short
        Dim band As Short
        Dim size As Short = UBound(element)

        halfBand = UBound(target, 2) - 1
        For i = 1 To size
            If connectivity(elementIndex, i) > 0 Then
                For j = 1 To size
                    If connectivity(elementIndex, j) > 0 Then
                        band = connectivity(elementIndex, j) - connectivity(elementIndex, i) + halfBand + 1
                        If band - halfBand - 1 <= 0 Then
                            target(connectivity(elementIndex, i), band) = target(connectivity(elementIndex, i), band) + element(i, j)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds an element matrix into the upper-band layout that ModelState scales and repacks: row r,
    ''' column c goes to band column c - r + 1. Only pairs with c ≥ r are kept, and zero DOFs are
    ''' skipped. Row DOF 5 and column DOF 7 land at target(5,3).
    ''' </summary>
    Public Sub AssembleSymmetric(ByRef target(,) As Double, ByRef element(,) As Double, ByRef connectivity(,) As Integer, ByRef elementIndex As Integer)
        Dim band As Short
        Dim i As Short
        Dim j As Short
        Dim size As Short = UBound(element)

        For i = 1 To size
            If connectivity(elementIndex, i) <> 0 Then
                For j = 1 To size
                    If connectivity(elementIndex, j) <> 0 Then
                        band = connectivity(elementIndex, j) - connectivity(elementIndex, i) + 1
                        If band >= 1 Then
                            target(connectivity(elementIndex, i), band) = target(connectivity(elementIndex, i), band) + element(i, j)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills a symmetric 6x6 liner mass in global axes from the element length and direction. The
    ''' order is x, y and rotation for the first node, then the same for the second. Every
    ''' upper-triangle entry is set, then scaled by density*area*length/420 and mirrored; density 2,
    ''' area 0.5 and length 4.2 give a factor of 0.01.
    ''' </summary>
    Public Sub FillQuadMatrix(ByRef matrix(,) As Double, ByRef density As Double, ByRef area As Double, ByRef coordinates(,) As Double)
        Dim y1 As Double
        Dim y2 As Double
        Dim length As Double
        Dim cosine As Double
        Dim sine As Double
        Dim factor As Double
        Dim row As Short
        Dim col As Short
        Dim x1 As Double = coordinates(1, 1)

        y1 = coordinates(1, 2)
        Dim x2 As Double = coordinates(2, 1)
        y2 = coordinates(2, 2)
        length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        cosine = (x2 - x1) / length
        sine = (y2 - y1) / length
        matrix(1, 1) = 140 * cosine * cosine + 156 * sine * sine
        matrix(4, 4) = matrix(1, 1)
        matrix(2, 2) = 156 * cosine * cosine + 140 * sine * sine
        matrix(5, 5) = matrix(2, 2)
        matrix(3, 3) = 4 * length * length
        matrix(6, 6) = matrix(3, 3)
        matrix(1, 2) = -16 * cosine * sine
        matrix(4, 5) = matrix(1, 2)
        matrix(1, 5) = -matrix(1, 2)
        matrix(2, 4) = -matrix(1, 2)
        matrix(1, 3) = -22 * length * sine
        matrix(4, 6) = -matrix(1, 3)
        matrix(2, 3) = 22 * length * cosine
        matrix(5, 6) = -matrix(2, 3)
        matrix(1, 4) = 70 * cosine * cosine + 54 * sine * sine
        matrix(1, 6) = 13 * length * sine
        matrix(3, 4) = -matrix(1, 6)
        matrix(2, 5) = 54 * cosine * cosine + 70 * sine * sine
        matrix(2, 6) = -13 * length * cosine
        matrix(3, 5) = -matrix(2, 6)
        matrix(3, 6) = -3 * length * length

        factor = density * area * length / 420
        For row = 1 To 6
            For col = row To 6
                matrix(row, col) = matrix(row, col) * factor
                matrix(col, row) = matrix(row, col)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Builds a diagonal 6x6 liner mass. Translations get 1 and rotations get length²/12, all
    ''' scaled by density*area*length/2. With density 1, area 1 and length 2, translations get 1 and
    ''' rotations get 1/3.
    ''' </summary>
    Public Sub FillShellMatrix(ByRef matrix(,) As Double, ByRef density As Double, ByRef area As Double, ByRef coordinates(,) As Double)
        Dim y1 As Double
        Dim y2 As Double
        Dim length As Double
        Dim factor As Double
        Dim row As Short
        Dim col As Short
        Dim x1 As Double = coordinates(1, 1)

        y1 = coordinates(1, 2)
        Dim x2 As Double = coordinates(2, 1)
        y2 = coordinates(2, 2)
        length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)

        For row = 1 To 6
            For col = 1 To 6
                matrix(row, col) = 0
            Next
        Next

        matrix(1, 1) = 1
        matrix(4, 4) = 1
        matrix(2, 2) = 1
        matrix(5, 5) = 1
        matrix(3, 3) = length * length / 12
        matrix(6, 6) = matrix(3, 3)

        factor = density * area * length / 2
        For row = 1 To 6
            For col = 1 To 6
                matrix(row, col) = matrix(row, col) * factor
                matrix(col, row) = matrix(row, col)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Starts from 0 and looks at indices 1 upward, so index 0 is ignored and an all-zero vector
    ''' gives 0.
    ''' </summary>
    Public Sub FindMaxAbs(ByRef values() As Double, ByRef maximum As Double)
        Dim idx As Integer

        maximum = 0
        For idx = 1 To UBound(values)
            If maximum < Math.Abs(values(idx)) Then
                maximum = Math.Abs(values(idx))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the solved vector into model-node displacements, x at 2*node-1 and y at 2*node. The
    ''' lookup goes from NodeNums(node).LocalName to dofX or dofY, and a restrained direction (DOF
    ''' 0) gets 0.
    ''' </summary>
    Public Sub ElementMatrices(ByRef displacements() As Double, ByRef rotations(,) As Double, ByRef linerDisplacements(,) As Double, ByRef vector() As Double, ByRef nodeCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stage As Integer)
        Dim node As Integer
        Dim linerIndex As Short
        Dim element As Short
        Dim lastElement As Short

        For node = 1 To nodeCount
            If dofX(ModelData.NodeNums(node).LocalName) <> 0 Then
                displacements(2 * node - 1) = vector(dofX(ModelData.NodeNums(node).LocalName))
            Else
                displacements(2 * node - 1) = 0
            End If
            If dofY(ModelData.NodeNums(node).LocalName) <> 0 Then
                displacements(2 * node) = vector(dofY(ModelData.NodeNums(node).LocalName))
            Else
                displacements(2 * node) = 0
            End If
        Next

        ' Liner results are stored by the liner's model index, but Reserve rows are taken in order
        ' of active liners, so linerIndex advances under the same stage filter that built Reserve.
        ' A Reserve entry of 0 reads vector(0), which GlobalSettings has set to 0.
        linerIndex = 0
        lastElement = UBound(ModelData.LinerElementTypes)
        For element = 1 To lastElement
            If ModelData.LinerElementTypes(element).Stage <= stage Then
                linerIndex += 1
                linerDisplacements(element, 1) = vector(SimulationState.Reserve(linerIndex, 1))
                linerDisplacements(element, 2) = vector(SimulationState.Reserve(linerIndex, 2))
                linerDisplacements(element, 3) = vector(SimulationState.Reserve(linerIndex, 4))
                linerDisplacements(element, 4) = vector(SimulationState.Reserve(linerIndex, 5))
                rotations(element, 1) = vector(SimulationState.Reserve(linerIndex, 3))
                rotations(element, 2) = vector(SimulationState.Reserve(linerIndex, 6))
            End If
        Next
    End Sub

    Public Sub VectorOps(ByRef nodeCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef displacements() As Double, ByRef rotations(,) As Double, ByRef linerDisplacements(,) As Double, ByRef maxValue As Double, ByRef mode As Integer, ByRef stage As Integer, ByRef eigenValues() As Double)
        Dim linerIndex As Integer
        Dim idx As Integer
        Dim lastLiner As Integer
        ' Each mode takes two columns and each stage takes 2 * ResultBuffers.NumberOfModes columns after
        ' column 0. Node rows start at row 3. Example: Index 5, stage 2, mode 3 gives offset 14,
        ' so columns 15 and 16. Modes beyond ResultBuffers.NumberOfModes land in the next stage's columns.
        Dim offset As Short = 2 * mode - 2 + 2 * ResultBuffers.NumberOfModes * (stage - 1)

        For idx = 1 To nodeCount
            ModelData.ModalShapes(idx + 2, 0) = idx
            ModelData.ModalShapes(idx + 2, 1 + offset) = displacements(2 * idx - 1) / maxValue
            ModelData.ModalShapes(idx + 2, 2 + offset) = displacements(2 * idx) / maxValue
        Next

        ' The row just after the last node holds a label in the first column of this mode and the
        ' eigenvalue in the second.
        ModelData.ModalShapes(nodeCount + 3, 1 + offset) = StringTable.a(22828)
        ModelData.ModalShapes(nodeCount + 3, 2 + offset) = eigenValues(mode)

        ' Liner output uses six columns per mode: x, y and rotation for the first node, then for
        ' the second. It follows the same stage stride as ModalShapes. With 3 modes per stage,
        ' mode 2 of stage 1 has offset 6 and fills columns 7 to 12.
        offset = 6 * mode - 6 + 6 * ResultBuffers.NumberOfModes * (stage - 1)
        linerIndex = 0
        lastLiner = UBound(ModelData.LinerElementTypes)
        For idx = 1 To lastLiner
            If ModelData.LinerElementTypes(idx).Stage <= stage Then
                linerIndex += 1
                ModelData.TableAO(idx + 2, 0) = idx
                ' Each entry is divided by the same peak as the node shapes, and a DOF whose
                ' Reserve number is 0 is written as 0.
                If SimulationState.Reserve(linerIndex, 1) = 0 Then
                    ModelData.TableAO(idx + 2, 1 + offset) = 0
                Else
                    ModelData.TableAO(idx + 2, 1 + offset) = linerDisplacements(idx, 1) / maxValue
                End If
                If SimulationState.Reserve(linerIndex, 2) = 0 Then
                    ModelData.TableAO(idx + 2, 2 + offset) = 0
                Else
                    ModelData.TableAO(idx + 2, 2 + offset) = linerDisplacements(idx, 2) / maxValue
                End If
                If SimulationState.Reserve(linerIndex, 3) = 0 Then
                    ModelData.TableAO(idx + 2, 3 + offset) = 0
                Else
                    ModelData.TableAO(idx + 2, 3 + offset) = rotations(idx, 1) / maxValue
                End If
                If SimulationState.Reserve(linerIndex, 4) = 0 Then
                    ModelData.TableAO(idx + 2, 4 + offset) = 0
                Else
                    ModelData.TableAO(idx + 2, 4 + offset) = linerDisplacements(idx, 3) / maxValue
                End If
                If SimulationState.Reserve(linerIndex, 5) = 0 Then
                    ModelData.TableAO(idx + 2, 5 + offset) = 0
                Else
                    ModelData.TableAO(idx + 2, 5 + offset) = linerDisplacements(idx, 4) / maxValue
                End If
                If SimulationState.Reserve(linerIndex, 6) = 0 Then
                    ModelData.TableAO(idx + 2, 6 + offset) = 0
                Else
                    ModelData.TableAO(idx + 2, 6 + offset) = rotations(idx, 2) / maxValue
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns one mode shape into nodal forces. Using the saved masses, it forms modalMass = Σ m·φ²
    ''' and x and y participation = Σ m·φ / modalMass. Each force is the spectral ordinate times φ
    ''' times the combined participation sqrt(px² + py²) times the DOF's mass. Restrained DOFs read
    ''' massDiagonal(0), which is 0.
    ''' </summary>
    Public Sub ComputeStrainEnergy(ByRef massDiagonal() As Double, ByRef period As Double, ByRef displacements() As Double, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef nodeCount As Integer, ByRef forces() As Double)
        Dim participationY As Double
        Dim rotation As Double
        Dim value As Double
        Dim node As Short
        Dim participationX As Double
        Dim amplitude As Double
        Dim modalMass As Double = 0
        Dim sumX As Double
        Dim sumY As Double

        ' The masses are looked up through the node's local DOF numbers, while the displacements
        ' use model-node positions, matching how ElementMatrices filled them.
        For node = 1 To nodeCount
            modalMass += massDiagonal(dofX(ModelData.NodeNums(node).LocalName)) * displacements(2 * node - 1) ^ 2 + massDiagonal(dofY(ModelData.NodeNums(node).LocalName)) * displacements(2 * node) ^ 2
        Next

        participationX = 0
        participationY = 0
        For node = 1 To nodeCount
            participationX += massDiagonal(dofX(ModelData.NodeNums(node).LocalName)) * displacements(2 * node - 1)
            participationY += massDiagonal(dofY(ModelData.NodeNums(node).LocalName)) * displacements(2 * node)
        Next

        participationX /= modalMass
        participationY /= modalMass

        rotation = 0
        For node = 1 To nodeCount
            rotation = rotation + massDiagonal(dofX(ModelData.NodeNums(node).LocalName)) * -ModelData.NodeTypes(node).x * displacements(2 * node - 1) + massDiagonal(dofY(ModelData.NodeNums(node).LocalName)) * -ModelData.NodeTypes(node).Y * displacements(2 * node)
        Next

        sumX = 0
        sumY = 0
        ' Take a single node with mass 2, φx = 1 and φy = 0. Then modalMass is 2, px is 1, py is 0
        ' and the amplitude is 1, so the x force is the spectral ordinate times 2 and the y force
        ' is 0.
        For node = 1 To nodeCount
            amplitude = Math.Sqrt(participationX ^ 2 + participationY ^ 2)
            value = displacements(2 * node - 1) * amplitude
            forces(2 * node - 1) = ComputeSpectralFactor(period) * value * massDiagonal(dofX(ModelData.NodeNums(node).LocalName))
            sumX += forces(2 * node - 1)
            value = displacements(2 * node) * amplitude
            forces(2 * node) = ComputeSpectralFactor(period) * value * massDiagonal(dofY(ModelData.NodeNums(node).LocalName))
            sumY += forces(2 * node)
        Next
    End Sub

    ''' <summary>
    ''' Evaluates a piecewise spectral ordinate from period using the SpectrumSettings factors. It
    ''' is scaled by Factor6*Factor1 and by a damping term built from Factor5.
    ''' </summary>
    Public Function ComputeSpectralFactor(ByRef period As Double) As Double
        Dim factor As Double
        Dim damping As Double

        ' Any spectrum type other than 0 or ENTC throws NotImplementedException. This happens
        ' after VectorOps has already written the mode shape to ModalShapes.
        If SpectrumSettings.SpectrumType <> 0 AndAlso SpectrumSettings.SpectrumType <> DaltaBex.Strutture.ESpectrumType.ENTC Then
            Throw New NotImplementedException(StringTable.a(22801))
        End If

        ' The damping term is sqrt(10/(5 + Factor5)) with a floor of 0.55. Factor5 = 5 gives 1,
        ' Factor5 = 25 gives about 0.577, and very large values stop at 0.55.
        damping = Math.Sqrt(10 / (5 + SpectrumSettings.Factor5))
        If damping < 0.55 Then
            damping = 0.55
        End If

        ' Up to Factor2 the ordinate rises linearly from Factor6*Factor1 to the plateau
        ' Factor6*Factor1*damping*Tolerance. It stays flat up to Factor3, falls as Factor3/period
        ' up to Factor4, and as Factor3*Factor4/period² beyond that. For example, Factor6 1,
        ' Factor1 0.3, damping 1, Tolerance 2.5, Factor3 0.5 and a period of 1 inside the third
        ' range gives 0.375.
        If period <= SpectrumSettings.Factor2 Then
            factor = SpectrumSettings.Factor6 * SpectrumSettings.Factor1 * (1 + period / SpectrumSettings.Factor2 * (damping * SpectrumSettings.Tolerance - 1))
        End If
        If period > SpectrumSettings.Factor2 And period <= SpectrumSettings.Factor3 Then
            factor = SpectrumSettings.Factor6 * SpectrumSettings.Factor1 * damping * SpectrumSettings.Tolerance
        End If
        If period > SpectrumSettings.Factor3 And period <= SpectrumSettings.Factor4 Then
            factor = SpectrumSettings.Factor6 * SpectrumSettings.Factor1 * damping * SpectrumSettings.Tolerance * (SpectrumSettings.Factor3 / period)
        End If
        If period > SpectrumSettings.Factor4 Then
            factor = SpectrumSettings.Factor6 * SpectrumSettings.Factor1 * damping * SpectrumSettings.Tolerance * (SpectrumSettings.Factor3 * SpectrumSettings.Factor4 / period ^ 2)
        End If

        Return factor
    End Function

    ''' <summary>
    ''' Writes the nodal forces into SeismicForces using the same column layout as the mode shapes in
    ''' ModalShapes.
    ''' </summary>
    Public Sub WriteNodeLocations(ByRef nodeCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef forces() As Double, ByRef mode As Integer, ByRef stage As Integer)
        Dim node As Integer
        ' With mode 1 of stage 1 the offset is 0, so the x and y forces go to columns 1 and 2, and
        ' column 0 receives the node number.
        Dim offset As Short = 2 * mode - 2 + 2 * ResultBuffers.NumberOfModes * (stage - 1)

        For node = 1 To nodeCount
            ModelData.SeismicForces(node + 2, 0) = node
            ModelData.SeismicForces(node + 2, 1 + offset) = forces(2 * node - 1)
            ModelData.SeismicForces(node + 2, 2 + offset) = forces(2 * node)
        Next
    End Sub

End Module
