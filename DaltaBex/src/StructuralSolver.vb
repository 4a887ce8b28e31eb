' Assembles and loads the matrices of a two-dimensional finite-element dynamic analysis and turns
' solved values back into node, liner and integration-point results. BuildConnectivityMatrices
' produces banded stiffness and mass for a stage from soil elements, bolts, geosynthetic bars and
' liners. AssembleMaterialStiffness produces profile vectors for stiffness, mass and per-element
' Rayleigh damping, placed by cumulative column heights. ComputeTributaryLoads and
' ApplySupportPenalties add springs, added mass, boundary dashpots and penalties onto diagonal
' entries, while ComputePlasticStress and ApplyNodalForces write the load vector for a step from
' the ground-motion records. The remaining routines map equation values to nodes and liners, store
' time histories, accumulate stresses and update moduli from the curve tables, sharing the module
' fields and the liner rows kept in SimulationState.Reserve.
Option Explicit On

Module StructuralSolver

    Public IntegrationTheta As Double
    Public StiffnessDampingFactor As Double
    Public MassDampingFactor As Double
    Public TimeSteps() As Double
    ''' <summary>
    ''' StepCounts(recordIndex) fixes the width of the time-history tables that StoreElementResults
    ''' builds: six columns per step for nodes, and 6·StepCounts times UBound(StagedTypes) for
    ''' liners. It also sets the 2·StepCounts column shift that liner results take for each earlier
    ''' stage.
    ''' </summary>
    Public StepCounts() As Integer
    Public TimeStep As Double
    ''' <summary>
    ''' PGATime is indexed by recordIndex. When the record is not open, ComputePlasticStress and
    ''' ApplyNodalForces compare currentValue against it to set stopRequested.
    ''' </summary>
    Public PGATime() As Single
    ''' <summary>
    ''' GroundAccelerations is a zero-based List of per-record sample arrays read at stepIndex.
    ''' ComputePlasticStress picks GroundAccelerations(recordIndex), and ApplyNodalForces always picks
    ''' GroundAccelerations(1).
    ''' </summary>
    Public GroundAccelerations As List(Of Single())
    ''' <summary>
    ''' ShearModulusCurves(m, 0) holds the number of curve points for material m. Columns 1 to that count
    ''' hold modulus ratios, which ComputeFailureStrains multiplies by GMax.
    ''' </summary>
    Public ShearModulusCurves(,) As Double
    ''' <summary>
    ''' DampingCurves holds the damping values at the same points, in percent; ComputeFailureStrains
    ''' divides them by 100.
    ''' </summary>
    Public DampingCurves(,) As Double
    ''' <summary>
    ''' ShearStrainCurves holds the strain abscissae shared by both curves. It must be ascending for the
    ''' bracketing search to find an interval.
    ''' </summary>
    Public ShearStrainCurves(,) As Double

    ''' <summary>
    ''' Resets all module state. Assigning Nothing gives 0 for a Double and Nothing for the arrays
    ''' and the list, so PGATime, GroundAccelerations, StepCounts and the curve tables must be
    ''' filled again before the solver routines use them.
    ''' </summary>
    Public Sub AnalysisSettings()
        ' Only the module's own fields are cleared here; SimulationState and ModelData tables such
        ' as Reserve, Backup, TimeHistoryNodes and TableList are untouched and are rebuilt or
        ' extended by the routines below.
        IntegrationTheta = Nothing
        StiffnessDampingFactor = Nothing
        MassDampingFactor = Nothing
        TimeSteps = Nothing
        StepCounts = Nothing
        TimeStep = Nothing
        PGATime = Nothing
        GroundAccelerations = Nothing
        ShearModulusCurves = Nothing
        DampingCurves = Nothing
        ShearStrainCurves = Nothing
    End Sub

    ''' <summary>
    ''' Turns the stored integration-point stresses of every element into nodal forces and adds them
    ''' into loads, indexed by equation number through dofX and dofY. It adds rather than assigns,
    ''' so loads must be cleared, or already hold the other forces wanted, before the call.
    ''' gaussCount must equal the number of points the stresses array was filled for, because
    ''' AssembleElementStiffness reads stresses(component, element, point) for points 1 to
    ''' gaussCount.
    ''' </summary>
    Public Sub BuildElementLoads(ByRef mode As Integer, ByRef gaussCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stresses(,,) As Double, ByRef loads() As Double)
        Dim nodeName As Integer
        Dim nodeCount As Short
        Dim coordinates(,) As Double = Nothing
        Dim elementLoads() As Double = Nothing
        Dim elementIndex As Integer
        Dim nodeIndex As Short

        ' The four element variants differ in node count: 3, 6, 4 and 8 nodes, with two load
        ' entries per node. Arrays are dimensioned to the count because index 0 is left unused.
        ' Any other ElementType leaves the arrays Nothing, and the first write in the loop below
        ' raises an exception.
        Select Case SimulationState.ElementType
            Case 1
                nodeCount = 3
                coordinates = New Double(3, 2) {}
                elementLoads = New Double(6) {}
            Case 2
                nodeCount = 6
                coordinates = New Double(6, 2) {}
                elementLoads = New Double(12) {}
            Case 3
                nodeCount = 4
                coordinates = New Double(4, 2) {}
                elementLoads = New Double(8) {}
            Case 4
                nodeCount = 8
                coordinates = New Double(8, 2) {}
                elementLoads = New Double(16) {}
        End Select

        ' Elements are taken by global number from 1 to SimulationState.NumberOfElements, not through
        ' LocalElements.
        For elementIndex = 1 To SimulationState.NumberOfElements
            ' Coordinates are gathered in the element's own node order, which is the order in
            ' which the shape-function derivatives are multiplied against them when forming the
            ' Jacobian.
            For nodeIndex = 1 To nodeCount
                coordinates(nodeIndex, 1) = ModelData.NodeTypes(ModelData.ElementTypes(elementIndex).Nodes(nodeIndex)).x
                coordinates(nodeIndex, 2) = ModelData.NodeTypes(ModelData.ElementTypes(elementIndex).Nodes(nodeIndex)).Y
            Next
            ' AssembleElementStiffness clears elementLoads before integrating, so one buffer
            ' serves every element without being cleared here.
            AssembleElementStiffness(elementIndex, gaussCount, stresses, coordinates, elementLoads)
            For nodeIndex = 1 To nodeCount
                ' Node numbers reach equations in two steps: NodeNums(name).LocalName gives the
                ' local node and dofX or dofY gives its equation. Entry 2n − 1 of elementLoads is
                ' node n in x and entry 2n is node n in y. A direction whose equation number is 0
                ' adds into loads(0).
                nodeName = ModelData.NodeTypes(ModelData.ElementTypes(elementIndex).Nodes(nodeIndex)).Name
                loads(dofX(ModelData.NodeNums(nodeName).LocalName)) = loads(dofX(ModelData.NodeNums(nodeName).LocalName)) + elementLoads(2 * nodeIndex - 1)
                loads(dofY(ModelData.NodeNums(nodeName).LocalName)) = loads(dofY(ModelData.NodeNums(nodeName).LocalName)) + elementLoads(2 * nodeIndex)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Computes the force vector of one element: the sum over gaussCount points of the stored
    ''' stress row times the strain matrix, scaled by the point weight. The result lands in
    ''' elementLoads(1 to dofCount) in the x, y pair order BuildElementLoads expects. The fourth
    ''' stress component is read, but it meets a strain-matrix row that stays zero after
    ''' ZeroMatrixRange and TransposeStrainMatrix, so it adds nothing.
    ''' </summary>
    Public Sub AssembleElementStiffness(ByRef elementIndex As Integer, ByRef gaussCount As Integer, ByRef stresses(,,) As Double, ByRef coordinates(,) As Double, ByRef elementLoads() As Double)
        Dim stressProduct(,) As Double
        Dim integrated() As Double
        Dim componentIndex As Short
        Dim gaussPoint As Short
        Dim dimensions As Short
        Dim componentCount As Short
        Dim nodeCount As Short
        Dim weightFactor As Short
        Dim jacobian(2, 2) As Double
        Dim inverseJacobian(2, 2) As Double
        Dim determinant As Double
        Dim weight As Double
        Dim localDerivatives(,) As Double = Nothing
        Dim globalDerivatives(,) As Double = Nothing
        Dim shapeValues() As Double = Nothing
        Dim dofCount As Short
        Dim gaussPoints(gaussCount, 2) As Double
        Dim gaussWeights(gaussCount) As Double
        Dim strainMatrix(,) As Double
        Dim stressRow(,) As Double

        dimensions = 2
        Select Case SimulationState.ElementType
            Case 1
                localDerivatives = New Double(2, 3) {}
                globalDerivatives = New Double(2, 3) {}
                shapeValues = New Double(3) {}
                nodeCount = 3
                dofCount = 6
            Case 2
                localDerivatives = New Double(2, 6) {}
                globalDerivatives = New Double(2, 6) {}
                shapeValues = New Double(6) {}
                nodeCount = 6
                dofCount = 12
            Case 3
                localDerivatives = New Double(2, 4) {}
                globalDerivatives = New Double(2, 4) {}
                shapeValues = New Double(4) {}
                nodeCount = 4
                dofCount = 8
            Case 4
                localDerivatives = New Double(2, 8) {}
                globalDerivatives = New Double(2, 8) {}
                shapeValues = New Double(8) {}
                nodeCount = 8
                dofCount = 16
        End Select

        ' componentCount is fixed at 4 here, while plane analyses in ComputeElementForces use 3,
        ' so stresses must provide four component slots per point.
        componentCount = 4
        stressProduct = New Double(1, dofCount) {}
        integrated = New Double(dofCount) {}
        strainMatrix = New Double(componentCount, dofCount) {}
        stressRow = New Double(1, componentCount) {}
        ' Triangle variants 1 and 2 take their points and weights from SetQuadratureRule and
        ' quadrilaterals from FillGaussRule; the chosen rule must supply gaussCount points to fill
        ' the arrays sized above.
        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            FiniteElementKernels.SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        ' Clearing the three accumulators makes the result independent of what the caller's buffer
        ' held; after the final loop elementLoads equals integrated.
        For componentIndex = 1 To dofCount
            elementLoads(componentIndex) = 0
            stressProduct(1, componentIndex) = 0
            integrated(componentIndex) = 0
        Next

        For gaussPoint = 1 To gaussCount
            For componentIndex = 1 To componentCount
                ' Stresses are laid out as (component, element, point), with the element number as
                ' BuildElementLoads passes it: the global element number from 1 to
                ' NumberOfElements.
                stressRow(1, componentIndex) = stresses(componentIndex, elementIndex, gaussPoint)
            Next
            Select Case SimulationState.ElementType
                Case 1
                    FiniteElementKernels.ComputeLinearShapeDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 2
                    FiniteElementKernels.ComputeQuadraticShapeDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 3
                    GaussTables.FillQuadShapeFunctions(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 4
                    FiniteElementKernels.ComputeSerendipityDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
            End Select
            ' The Jacobian is the 2 × nodeCount matrix of local derivatives times the nodeCount ×
            ' 2 coordinates. Its inverse maps local derivatives to x and y derivatives, and its
            ' determinant scales the weight of the point.
            FiniteElementKernels.MultiplyMatrices(localDerivatives, coordinates, jacobian, dimensions, nodeCount, dimensions)
            FiniteElementKernels.InvertMatrix2x2(jacobian, inverseJacobian, determinant)
            FiniteElementKernels.MultiplyMatrices(inverseJacobian, localDerivatives, globalDerivatives, dimensions, dimensions, nodeCount)
            FiniteElementKernels.ZeroMatrixRange(strainMatrix, componentCount, dofCount)
            FiniteElementKernels.TransposeStrainMatrix(strainMatrix, globalDerivatives, nodeCount)
            weightFactor = 1
            ' A 1 × 4 stress row times the 4 × dofCount strain matrix yields one row of dofCount
            ' forces for this point.
            FiniteElementKernels.MultiplyMatrices(stressRow, strainMatrix, stressProduct, 1, componentCount, dofCount)
            ' Triangle variants carry an extra 0.5 on top of the rule's weight; quadrilaterals use
            ' determinant times weight directly. With a determinant of 4 and a rule weight of 1, a
            ' triangle point adds its force row times 2 and a quadrilateral point adds it times 4.
            ' weightFactor is 1 and leaves the product unchanged.
            If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
                weight = 0.5 * determinant * gaussWeights(gaussPoint) * weightFactor
            Else
                weight = determinant * gaussWeights(gaussPoint) * weightFactor
            End If
            For componentIndex = 1 To dofCount
                integrated(componentIndex) = integrated(componentIndex) + stressProduct(1, componentIndex) * weight
            Next
        Next

        For componentIndex = 1 To dofCount
            elementLoads(componentIndex) = elementLoads(componentIndex) + integrated(componentIndex)
        Next
    End Sub

    ''' <summary>
    ''' Copies source into target only at equations tied to supports: the x or y equation of each
    ''' spring whose x or y value is nonzero, and of each fixed-node entry whose DX or DY equals
    ''' StringTable.a(22975). All other target entries keep their values, so the caller decides what
    ''' the rest of target holds. springCount and fixedCount bound the loops and must not exceed the
    ''' sizes of Springs and FixedNodes.
    ''' </summary>
    Public Sub RestoreNodalValues(ByRef springCount As Short, ByRef fixedCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef source() As Double, ByRef target() As Double)
        Dim nodeName As Integer
        Dim index As Short

        For index = 1 To springCount
            nodeName = ModelData.Springs(index).Name
            If ModelData.Springs(index).x <> 0 Then
                target(dofX(ModelData.NodeNums(nodeName).LocalName)) = source(dofX(ModelData.NodeNums(nodeName).LocalName))
            End If
            If ModelData.Springs(index).Y <> 0 Then
                target(dofY(ModelData.NodeNums(nodeName).LocalName)) = source(dofY(ModelData.NodeNums(nodeName).LocalName))
            End If
        Next

        For index = 1 To fixedCount
            nodeName = ModelData.FixedNodes(index).Name
            If ModelData.FixedNodes(index).DX = StringTable.a(22975) Then
                target(dofX(ModelData.NodeNums(nodeName).LocalName)) = source(dofX(ModelData.NodeNums(nodeName).LocalName))
            End If
            If ModelData.FixedNodes(index).DY = StringTable.a(22975) Then
                target(dofY(ModelData.NodeNums(nodeName).LocalName)) = source(dofY(ModelData.NodeNums(nodeName).LocalName))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the banded global stiffness and mass for the given stage from soil elements, bolts,
    ''' geosynthetic bars and liners. Each part first gets rows of equation numbers (locationMatrix,
    ''' a local bolt table, SimulationState.Backup and SimulationState.Reserve), which feed the
    ''' column heights and bandWidth; only then are the band arrays sized equationCount by bandWidth
    ''' + 1 and filled. storageMode 1 assembles a full mass into the band; storageMode 2 adds mass
    ''' diagonals into lumpedMass and assembles stiffness with AssembleSymmetric.
    ''' </summary>
    Public Sub BuildConnectivityMatrices(ByRef analysisKind As Integer, ByRef elementCount As Integer, ByRef equationCount As Integer, ByRef stiffness(,) As Double, ByRef mass(,) As Double, ByRef lumpedMass() As Double, ByRef columnHeights() As Integer, ByRef locationMatrix(,) As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stage As Integer, ByRef storageMode As Integer, ByRef bandWidth As Integer, ByRef moduli() As Double)
        Dim index As Integer
        Dim column As Short
        Dim elementIndex As Integer
        Dim dofCount As Short
        Dim nodeCount As Short
        Dim elementStiffness(,) As Double = Nothing
        Dim elementMass(,) As Double = Nothing
        Dim coordinates(,) As Double = Nothing
        Dim stageMatrix(,) As Double = Nothing
        Dim boltStiffness(,) As Double = Nothing
        Dim boltCount As Short
        Dim boltDofs(,) As Integer = Nothing
        Dim linerStiffness(,) As Double
        Dim barStiffness(,) As Double
        Dim boltIndex As Short
        Dim geosyntheticCount As Short
        Dim linerCount As Short

        ' Reserve is cleared on entry and rebuilt for the active liners further down, so on return
        ' its rows match this stage.
        SimulationState.Reserve = Nothing
        ' Bolt arrays are twice the element size in each direction because a bolt ties together
        ' the nodes of two plane elements.
        Select Case SimulationState.ElementType
            Case 1
                dofCount = 6
                nodeCount = 3
                coordinates = New Double(3, 2) {}
                elementStiffness = New Double(6, 6) {}
                elementMass = New Double(6, 6) {}
                stageMatrix = New Double(6, 6) {}
                boltStiffness = New Double(12, 12) {}
            Case 2
                dofCount = 12
                nodeCount = 6
                coordinates = New Double(6, 2) {}
                elementStiffness = New Double(12, 12) {}
                elementMass = New Double(12, 12) {}
                stageMatrix = New Double(12, 12) {}
                boltStiffness = New Double(24, 24) {}
            Case 3
                dofCount = 8
                nodeCount = 4
                coordinates = New Double(4, 2) {}
                elementStiffness = New Double(8, 8) {}
                elementMass = New Double(8, 8) {}
                stageMatrix = New Double(8, 8) {}
                boltStiffness = New Double(16, 16) {}
            Case 4
                dofCount = 16
                nodeCount = 8
                coordinates = New Double(8, 2) {}
                elementStiffness = New Double(16, 16) {}
                elementMass = New Double(16, 16) {}
                stageMatrix = New Double(16, 16) {}
                boltStiffness = New Double(32, 32) {}
        End Select

        ' Column heights are rebuilt from zero on each call, so the profile reflects only the
        ' parts active at this stage.
        For index = 1 To equationCount
            columnHeights(index) = 0
        Next
        bandWidth = 0
        For elementIndex = 1 To elementCount
            For index = 1 To nodeCount
                ' Each locationMatrix row lists, per node, the x equation in column 2n − 1 and the
                ' y equation in column 2n. Here LocalElements(e).Nodes values index dofX and dofY
                ' directly, while the coordinate loop further down reaches the nodes through
                ' ElementTypes(GlobalName).
                locationMatrix(elementIndex, 2 * index - 1) = dofX(ModelData.LocalElements(elementIndex).Nodes(index))
                locationMatrix(elementIndex, 2 * index) = dofY(ModelData.LocalElements(elementIndex).Nodes(index))
            Next
            StiffnessAssembler.ComputeColumnHeights(columnHeights, locationMatrix, dofCount, elementIndex)
            ' bandWidth keeps the largest value ArrayHelpers reports over all equation rows seen,
            ' and that maximum later sets the column count of the stiffness and mass arrays.
            If bandWidth < FiniteElementModule.ArrayHelpers(locationMatrix, elementIndex, dofCount) Then
                bandWidth = FiniteElementModule.ArrayHelpers(locationMatrix, elementIndex, dofCount)
            End If
        Next

        ' Bolts are counted first so boltDofs can be sized exactly, then counted again while
        ' filling. The filter is the same in both passes, a ModelType equal to
        ' StringTable.a(22963) and a stage at or before the current one, so row k of boltDofs
        ' belongs to the k-th qualifying bolt.
        boltCount = 0
        For elementIndex = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(elementIndex).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(elementIndex).Stage <= stage Then
                boltCount += 1
            End If
        Next
        Select Case SimulationState.ElementType
            Case 1
                boltDofs = New Integer(boltCount, 12) {}
            Case 2
                boltDofs = New Integer(boltCount, 24) {}
            Case 3
                boltDofs = New Integer(boltCount, 16) {}
            Case 4
                boltDofs = New Integer(boltCount, 32) {}
        End Select

        ' The second pass restarts the count so that boltCount names the row being filled for each
        ' qualifying bolt.
        boltCount = 0
        For elementIndex = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(elementIndex).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(elementIndex).Stage <= stage Then
                boltCount += 1
                ' Each bolt row lists the x and y equations of the nodes of PlaneElement(1), then
                ' those of PlaneElement(2), in node order and through NodeNums(...).LocalName. Row
                ' widths are 12, 24, 16 and 32 for the four variants, twice the degrees of freedom
                ' of one element.
                If SimulationState.ElementType = 1 Then
                    boltDofs(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    ' Each bolt row extends the column heights and may widen the band, just as a
                    ' soil element row does.
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltDofs, 12, boltCount)
                    If bandWidth < FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 12) Then
                        bandWidth = FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 12)
                    End If
                End If
                If SimulationState.ElementType = 2 Then
                    boltDofs(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(6)).LocalName)
                    boltDofs(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(6)).LocalName)
                    boltDofs(boltCount, 13) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 14) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 15) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 16) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 17) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 18) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 19) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 20) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 21) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 22) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 23) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(6)).LocalName)
                    boltDofs(boltCount, 24) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(6)).LocalName)
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltDofs, 24, boltCount)
                    If bandWidth < FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 24) Then
                        bandWidth = FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 24)
                    End If
                End If
                If SimulationState.ElementType = 3 Then
                    boltDofs(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 13) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 14) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 15) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 16) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(4)).LocalName)
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltDofs, 16, boltCount)
                    If bandWidth < FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 16) Then
                        bandWidth = FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 16)
                    End If
                End If
                If SimulationState.ElementType = 4 Then
                    boltDofs(boltCount, 1) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 2) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 3) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 4) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 5) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 6) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 7) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 8) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 9) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 10) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 11) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(6)).LocalName)
                    boltDofs(boltCount, 12) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(6)).LocalName)
                    boltDofs(boltCount, 13) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(7)).LocalName)
                    boltDofs(boltCount, 14) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(7)).LocalName)
                    boltDofs(boltCount, 15) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(8)).LocalName)
                    boltDofs(boltCount, 16) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(1)).Nodes(8)).LocalName)
                    boltDofs(boltCount, 17) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 18) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(1)).LocalName)
                    boltDofs(boltCount, 19) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 20) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(2)).LocalName)
                    boltDofs(boltCount, 21) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 22) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(3)).LocalName)
                    boltDofs(boltCount, 23) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 24) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(4)).LocalName)
                    boltDofs(boltCount, 25) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 26) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(5)).LocalName)
                    boltDofs(boltCount, 27) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(6)).LocalName)
                    boltDofs(boltCount, 28) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(6)).LocalName)
                    boltDofs(boltCount, 29) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(7)).LocalName)
                    boltDofs(boltCount, 30) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(7)).LocalName)
                    boltDofs(boltCount, 31) = dofX(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(8)).LocalName)
                    boltDofs(boltCount, 32) = dofY(ModelData.NodeNums(ModelData.ElementTypes(ModelData.BoltElementTypes(elementIndex).PlaneElement(2)).Nodes(8)).LocalName)
                    StiffnessAssembler.ComputeColumnHeights(columnHeights, boltDofs, 32, boltCount)
                    If bandWidth < FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 32) Then
                        bandWidth = FiniteElementModule.ArrayHelpers(boltDofs, boltCount, 32)
                    End If
                End If
            End If
        Next

        ' Geosynthetic bars have two nodes, so each row of SimulationState.Backup holds four
        ' equations: x and y of node 1, then x and y of node 2. A counting pass sizes the table
        ' and a second pass with the same stage filter fills it, so row k matches the k-th active
        ' bar in the assembly loop further down.
        geosyntheticCount = 0
        For elementIndex = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(elementIndex).Stage <= stage Then
                geosyntheticCount += 1
            End If
        Next
        SimulationState.Backup = New Integer(geosyntheticCount, 4) {}
        geosyntheticCount = 0
        For elementIndex = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(elementIndex).Stage <= stage Then
                geosyntheticCount += 1
                For index = 1 To 2
                    If dofX(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(elementIndex).Nodes(index)).LocalName) = 0 Then
                        SimulationState.Backup(geosyntheticCount, 2 * index - 1) = 0
                    Else
                        SimulationState.Backup(geosyntheticCount, 2 * index - 1) = dofX(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(elementIndex).Nodes(index)).LocalName)
                    End If
                    If dofY(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(elementIndex).Nodes(index)).LocalName) = 0 Then
                        SimulationState.Backup(geosyntheticCount, 2 * index) = 0
                    Else
                        SimulationState.Backup(geosyntheticCount, 2 * index) = dofY(ModelData.NodeNums(ModelData.GeosyntheticElementTypes(elementIndex).Nodes(index)).LocalName)
                    End If
                Next
                ' ComputeColumnHeights reads the four equations of this bar's Backup row to extend
                ' the profile.
                StiffnessAssembler.ComputeColumnHeights(columnHeights, SimulationState.Backup, 4, geosyntheticCount)
            End If
        Next

        ' Liner rows in SimulationState.Reserve hold three equations per end node, taken from
        ' SimulationState.Ids, Lows and Highs of that liner node. MapDisplacementsToElements reads
        ' columns 1, 2, 4 and 5 as translations and columns 3 and 6 as rotations, so the column
        ' order must stay as built here.
        linerCount = 0
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
            End If
        Next
        SimulationState.Reserve = New Integer(linerCount, 6) {}
        linerCount = 0
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
                For index = 1 To 2
                    ' End node n fills columns 3n − 2, 3n − 1 and 3n, so LNodes(1) takes columns 1
                    ' to 3 and LNodes(2) columns 4 to 6.
                    SimulationState.Reserve(linerCount, 3 * index - 2) = SimulationState.Ids(ModelData.LinerElementTypes(elementIndex).LNodes(index))
                    SimulationState.Reserve(linerCount, 3 * index - 1) = SimulationState.Lows(ModelData.LinerElementTypes(elementIndex).LNodes(index))
                    SimulationState.Reserve(linerCount, 3 * index) = SimulationState.Highs(ModelData.LinerElementTypes(elementIndex).LNodes(index))
                Next
                StiffnessAssembler.ComputeColumnHeights(columnHeights, SimulationState.Reserve, 6, linerCount)
                If bandWidth < FiniteElementModule.ArrayHelpers(SimulationState.Reserve, linerCount, 6) Then
                    bandWidth = FiniteElementModule.ArrayHelpers(SimulationState.Reserve, linerCount, 6)
                End If
            End If
        Next

        ' The running sum turns per-equation heights into cumulative positions: heights 1, 2 and 3
        ' become 1, 3 and 6.
        For index = 2 To equationCount
            columnHeights(index) = columnHeights(index) + columnHeights(index - 1)
        Next

        ' The band arrays are reallocated on each call with bandWidth + 1 columns per equation.
        ' lumpedMass is cleared but not resized, so the caller must pass it with at least
        ' equationCount entries.
        stiffness = New Double(equationCount, bandWidth + 1) {}
        mass = New Double(equationCount, bandWidth + 1) {}
        For index = 1 To equationCount
            lumpedMass(index) = 0
            For column = 1 To bandWidth + 1
                stiffness(index, column) = 0
                mass(index, column) = 0
            Next
        Next

        ' For soil elements, the stiffness from ProcessElementMaterial is combined with the stage
        ' matrix from BoltSegmentSolver before assembly. Mass uses MaterialProperties row 4 divided by 10 as
        ' density, the same scaling used in AssembleMaterialStiffness and ComputeTributaryLoads.
        For elementIndex = 1 To elementCount
            For index = 1 To nodeCount
                coordinates(index, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).Nodes(index)).x
                coordinates(index, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).Nodes(index)).Y
            Next
            ' moduli is indexed by local element number and supplies the modulus for
            ' ProcessElementMaterial, together with MaterialProperties rows 2 and 3 of the
            ' element's material.
            FiniteElementKernels.ProcessElementMaterial(SimulationState.ElementType, analysisKind, ModelData.LocalElements(elementIndex).GlobalName, SimulationState.PlaneState, coordinates, moduli(elementIndex), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType), SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType), elementStiffness)
            BoltSegmentSolver.AssembleGlobal(ModelData.LocalElements(elementIndex).GlobalName, stageMatrix, stage)
            StiffnessAssembler.AddMatrixBlock(dofCount, elementStiffness, stageMatrix)
            ' FormElementStiffness fills elementMass from the scaled density and also receives
            ' storageMode.
            FiniteElementModule.FormElementStiffness(SimulationState.ElementType, analysisKind, elementIndex, coordinates, SimulationState.MaterialProperties(4, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType) / 10, elementMass, storageMode)
            ' storageMode picks both the mass form and the stiffness assembler. A value other than
            ' 1 or 2 assembles nothing for this element.
            Select Case storageMode
                Case 1
                    FiniteElementModule.AssembleStiffness(mass, elementMass, locationMatrix, elementIndex)
                    FiniteElementModule.AssembleStiffness(stiffness, elementStiffness, locationMatrix, elementIndex)
                Case 2
                    AddDiagonalToVector(lumpedMass, elementMass, locationMatrix, elementIndex)
                    FiniteElementModule.AssembleSymmetric(stiffness, elementStiffness, locationMatrix, elementIndex)
            End Select
        Next

        ' Liner mass follows the soil loop. Only rows 1 and 2 of coordinates are overwritten; the
        ' soil-sized array is reused because every variant has at least three rows. elementMass is
        ' replaced by a fresh 6 × 6 array, and the soil-sized buffer is not used again in this
        ' call.
        linerCount = 0
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
                elementMass = New Double(6, 6) {}
                coordinates(1, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(1)).x
                coordinates(1, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(1)).Y
                coordinates(2, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(2)).x
                coordinates(2, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(2)).Y
                Select Case storageMode
                    Case 1
                        ' Both branches take density and area from the liner's beam material and
                        ' the two end coordinates; storageMode 1 assembles the full matrix through
                        ' the Reserve row, storageMode 2 adds only its diagonal into lumpedMass.
                        FiniteElementModule.FillQuadMatrix(elementMass, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).Density, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).area, coordinates)
                        FiniteElementModule.AssembleStiffness(mass, elementMass, SimulationState.Reserve, linerCount)
                    Case 2
                        FiniteElementModule.FillShellMatrix(elementMass, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).Density, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).area, coordinates)
                        AddDiagonalToVector(lumpedMass, elementMass, SimulationState.Reserve, linerCount)
                End Select
            End If
        Next

        ' boltIndex counts only qualifying bolts, so it picks the boltDofs row filled for this
        ' bolt, while elementIndex remains the bolt's own number for ComputeProperties.
        boltIndex = 0
        For elementIndex = 1 To UBound(ModelData.BoltElementTypes)
            If ModelData.BoltElementTypes(elementIndex).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(elementIndex).Stage <= stage Then
                boltIndex += 1
                ' Every variant builds bolt stiffness with ElementGeometry.ComputeProperties.
                Select Case SimulationState.ElementType
                    Case 1
                        ElementGeometry.ComputeProperties(boltStiffness, elementIndex)
                        Select Case storageMode
                            Case 1
                                FiniteElementModule.AssembleStiffness(stiffness, boltStiffness, boltDofs, boltIndex)
                            Case 2
                                FiniteElementModule.AssembleSymmetric(stiffness, boltStiffness, boltDofs, boltIndex)
                        End Select
                    Case 2
                        ElementGeometry.ComputeProperties(boltStiffness, elementIndex)
                        Select Case storageMode
                            Case 1
                                FiniteElementModule.AssembleStiffness(stiffness, boltStiffness, boltDofs, boltIndex)
                            Case 2
                                FiniteElementModule.AssembleSymmetric(stiffness, boltStiffness, boltDofs, boltIndex)
                        End Select
                    Case 3
                        ElementGeometry.ComputeProperties(boltStiffness, elementIndex)
                        Select Case storageMode
                            Case 1
                                FiniteElementModule.AssembleStiffness(stiffness, boltStiffness, boltDofs, boltIndex)
                            Case 2
                                FiniteElementModule.AssembleSymmetric(stiffness, boltStiffness, boltDofs, boltIndex)
                        End Select
                    Case 4
                        ElementGeometry.ComputeProperties(boltStiffness, elementIndex)
                        Select Case storageMode
                            Case 1
                                FiniteElementModule.AssembleStiffness(stiffness, boltStiffness, boltDofs, boltIndex)
                            Case 2
                                FiniteElementModule.AssembleSymmetric(stiffness, boltStiffness, boltDofs, boltIndex)
                        End Select
                End Select
            End If
        Next

        ' Each active bar gets a fresh 4 × 4 stiffness from AssembleBarElement and is assembled
        ' through its Backup row; the count restarts at zero so it follows the rows in the order
        ' they were built.
        geosyntheticCount = 0
        For elementIndex = 1 To UBound(ModelData.GeosyntheticElementTypes)
            If ModelData.GeosyntheticElementTypes(elementIndex).Stage <= stage Then
                geosyntheticCount += 1
                barStiffness = New Double(4, 4) {}
                BoltSegmentSolver.AssembleBarElement(barStiffness, elementIndex)
                Select Case storageMode
                    Case 1
                        FiniteElementModule.AssembleStiffness(stiffness, barStiffness, SimulationState.Backup, geosyntheticCount)
                    Case 2
                        FiniteElementModule.AssembleSymmetric(stiffness, barStiffness, SimulationState.Backup, geosyntheticCount)
                End Select
            End If
        Next

        ' Liner stiffness comes after liner mass; both passes use the same stage filter, so
        ' linerCount selects the same Reserve row in each.
        linerCount = 0
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
                linerStiffness = New Double(6, 6) {}
                BoltSegmentSolver.BuildLocalMatrix(elementIndex, linerStiffness)
                Select Case storageMode
                    Case 1
                        FiniteElementModule.AssembleStiffness(stiffness, linerStiffness, SimulationState.Reserve, linerCount)
                    Case 2
                        FiniteElementModule.AssembleSymmetric(stiffness, linerStiffness, SimulationState.Reserve, linerCount)
                End Select
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds stiffness, mass and damping as profile vectors instead of band arrays. Column heights
    ''' come from soil elements and active liners only; their running sum sets the profile length,
    ''' and element matrices are scattered at offsets taken from those heights. Each soil element
    ''' gets its own damping alpha·M + beta·K, with alpha and beta chosen by dampingMode and
    ''' SimulationState.DampingMethod. elementModuli supplies each element's modulus, while moduli
    ''' supplies the ratio used for damping.
    ''' </summary>
    Public Sub AssembleMaterialStiffness(ByRef dampingMode As Short, ByRef gaussCount As Short, ByRef elementCount As Integer, ByRef equationCount As Integer, ByRef stiffness() As Double, ByRef mass() As Double, ByRef damping() As Double, ByRef workVector() As Double, ByRef columnHeights() As Integer, ByRef locationMatrix(,) As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stage As Integer, ByRef massMode As Short, ByRef moduli() As Double, ByRef frequency As Double, ByRef elementModuli() As Double)
        Dim alpha As Double
        Dim beta As Double
        Dim secondFrequency As Double
        Dim index As Integer
        Dim elementIndex As Integer
        Dim profileLength As Integer
        Dim linerCount As Short
        Dim dofCount As Short
        Dim nodeCount As Short
        Dim elementStiffness(,) As Double = Nothing
        Dim elementMass(,) As Double = Nothing
        Dim elementDamping(,) As Double = Nothing
        Dim coordinates(,) As Double = Nothing
        Dim linerStiffness(,) As Double

        Select Case SimulationState.ElementType
            Case 1
                dofCount = 6
                nodeCount = 3
                coordinates = New Double(3, 2) {}
                elementStiffness = New Double(6, 6) {}
                elementMass = New Double(6, 6) {}
                elementDamping = New Double(6, 6) {}
            Case 2
                dofCount = 12
                nodeCount = 6
                coordinates = New Double(6, 2) {}
                elementStiffness = New Double(12, 12) {}
                elementMass = New Double(12, 12) {}
                elementDamping = New Double(12, 12) {}
            Case 3
                dofCount = 8
                nodeCount = 4
                coordinates = New Double(4, 2) {}
                elementStiffness = New Double(8, 8) {}
                elementMass = New Double(8, 8) {}
                elementDamping = New Double(8, 8) {}
            Case 4
                dofCount = 16
                nodeCount = 8
                coordinates = New Double(8, 2) {}
                elementStiffness = New Double(16, 16) {}
                elementMass = New Double(16, 16) {}
                elementDamping = New Double(16, 16) {}
        End Select

        For index = 1 To equationCount
            columnHeights(index) = 0
        Next
        For elementIndex = 1 To elementCount
            For index = 1 To nodeCount
                ' Rows follow the same layout as in BuildConnectivityMatrices: x equation in
                ' column 2n − 1 and y in 2n.
                locationMatrix(elementIndex, 2 * index - 1) = dofX(ModelData.LocalElements(elementIndex).Nodes(index))
                locationMatrix(elementIndex, 2 * index) = dofY(ModelData.LocalElements(elementIndex).Nodes(index))
            Next
            StiffnessAssembler.ComputeColumnHeights(columnHeights, locationMatrix, dofCount, elementIndex)
        Next

        linerCount = 0
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
            End If
        Next
        ' Reserve is rebuilt with the same layout as in BuildConnectivityMatrices, so whichever
        ' assembly ran last for a stage defines the liner rows that MapDisplacementsToElements and
        ' StoreElementResults read.
        SimulationState.Reserve = New Integer(linerCount, 6) {}
        linerCount = 0
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
                For index = 1 To 2
                    SimulationState.Reserve(linerCount, 3 * index - 2) = SimulationState.Ids(ModelData.LinerElementTypes(elementIndex).LNodes(index))
                    SimulationState.Reserve(linerCount, 3 * index - 1) = SimulationState.Lows(ModelData.LinerElementTypes(elementIndex).LNodes(index))
                    SimulationState.Reserve(linerCount, 3 * index) = SimulationState.Highs(ModelData.LinerElementTypes(elementIndex).LNodes(index))
                Next
                StiffnessAssembler.ComputeColumnHeights(columnHeights, SimulationState.Reserve, 6, linerCount)
            End If
        Next

        For index = 2 To equationCount
            columnHeights(index) = columnHeights(index) + columnHeights(index - 1)
        Next
        ' The last cumulative height is the total profile length; the three vectors are
        ' reallocated to it and used from index 1. Heights 1, 2 and 3 give a length of 6.
        profileLength = columnHeights(equationCount)
        stiffness = New Double(profileLength) {}
        mass = New Double(profileLength) {}
        damping = New Double(profileLength) {}
        For index = 1 To profileLength
            stiffness(index) = 0
            mass(index) = 0
            damping(index) = 0
        Next

        For elementIndex = 1 To elementCount
            For index = 1 To nodeCount
                coordinates(index, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).Nodes(index)).x
                coordinates(index, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).Nodes(index)).Y
            Next
            ' Soil stiffness takes its modulus from elementModuli and rows 2 and 3 of
            ' MaterialProperties; the mass call passes row 4 divided by 10 and massMode, which
            ' makes CondenseStiffness lump the matrix when it is 2.
            ComputeElementForces(SimulationState.ElementType, gaussCount, ModelData.LocalElements(elementIndex).GlobalName, SimulationState.PlaneState, coordinates, elementModuli(elementIndex), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType), SimulationState.MaterialProperties(3, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType), elementStiffness)
            CondenseStiffness(SimulationState.ElementType, gaussCount, elementIndex, coordinates, SimulationState.MaterialProperties(4, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType) / 10, elementMass, massMode)
            ' dampingMode 1 takes alpha and beta directly from MaterialProperties rows 9 and 10 of the element's
            ' material.
            If dampingMode = 1 Then
                alpha = SimulationState.MaterialProperties(9, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType)
                beta = SimulationState.MaterialProperties(10, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType)
            Else
                ' Single-frequency form: alpha is the ratio times the frequency and beta the ratio
                ' divided by it, so 0.05 at frequency 10 gives alpha 0.5 and beta 0.005. If
                ' DampingMethod matches neither listed entry, alpha and beta keep the previous
                ' element's values, or 0 for the first element, because they are not reset per
                ' element.
                If SimulationState.DampingMethod = StringTable.a(22652) Then
                    alpha = moduli(elementIndex) * frequency
                    beta = moduli(elementIndex) / frequency
                End If
                ' Two-frequency Rayleigh form. The second frequency is FrequencyRatio times the first, and
                ' the ratio equals moduli(e) at both frequencies. With 0.05, 10 and FrequencyRatio 3 the
                ' second frequency is 30, alpha = 2·0.05·10·30/40 = 0.75 and beta = 0.1/40 =
                ' 0.0025. At 30 this gives 0.75/60 + 0.0025·15 = 0.05.
                If SimulationState.DampingMethod = StringTable.a(22618) Then
                    secondFrequency = SimulationState.FrequencyRatio * frequency
                    alpha = 2 * moduli(elementIndex) * frequency * secondFrequency / (frequency + secondFrequency)
                    beta = 2 * moduli(elementIndex) * 1 / (frequency + secondFrequency)
                End If
            End If
            ' Damping is formed only after the element's mass and stiffness are ready;
            ' CombineMatrices sizes its loop from elementStiffness, which has the same size as
            ' elementMass for every variant.
            CombineMatrices(alpha, beta, elementMass, elementStiffness, elementDamping)
            ' ScatterElementVector places each element matrix into its profile vector using the
            ' location row and the cumulative column heights, so columnHeights must stay unchanged
            ' between sizing and scattering.
            StiffnessAssembler.ScatterElementVector(mass, elementMass, locationMatrix, columnHeights, dofCount, elementIndex)
            StiffnessAssembler.ScatterElementVector(stiffness, elementStiffness, locationMatrix, columnHeights, dofCount, elementIndex)
            StiffnessAssembler.ScatterElementVector(damping, elementDamping, locationMatrix, columnHeights, dofCount, elementIndex)
        Next

        ' Liners add mass, stiffness and damping in one pass. Both massMode branches scatter the
        ' whole 6 × 6 mass matrix, whereas BuildConnectivityMatrices adds only liner mass
        ' diagonals in its lumped mode. A massMode other than 1 or 2 leaves elementMass as its
        ' fresh zero array.
        linerCount = 0
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
                elementMass = New Double(6, 6) {}
                linerStiffness = New Double(6, 6) {}
                elementDamping = New Double(6, 6) {}
                coordinates(1, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(1)).x
                coordinates(1, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(1)).Y
                coordinates(2, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(2)).x
                coordinates(2, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(elementIndex).LNodes(2)).Y
                Select Case massMode
                    Case 1
                        FiniteElementModule.FillQuadMatrix(elementMass, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).Density, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).area, coordinates)
                    Case 2
                        FiniteElementModule.FillShellMatrix(elementMass, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).Density, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).area, coordinates)
                End Select
                StiffnessAssembler.ScatterElementVector(mass, elementMass, SimulationState.Reserve, columnHeights, 6, linerCount)
                BoltSegmentSolver.BuildLocalMatrix(elementIndex, linerStiffness)
                StiffnessAssembler.ScatterElementVector(stiffness, linerStiffness, SimulationState.Reserve, columnHeights, 6, linerCount)
                ' Liner damping uses AlfaR and BetaR of the beam material directly; dampingMode
                ' and DampingMethod do not affect liners.
                CombineMatrices(ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).AlfaR, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(elementIndex).MaterialType).BetaR, elementMass, linerStiffness, elementDamping)
                StiffnessAssembler.ScatterElementVector(damping, elementDamping, SimulationState.Reserve, columnHeights, 6, linerCount)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Forms the element stiffness as the sum over points of transposed strain matrix times
    ''' elasticity times strain matrix. Each point is scaled by determinant, weight, radius factor
    ''' and thickness. AssembleMaterialStiffness passes MaterialProperties rows 2 and 3 as poisson and thickness.
    ''' </summary>
    Public Sub ComputeElementForces(ByRef elementKind As Integer, ByRef gaussCount As Integer, ByRef elementName As Integer, ByRef analysisType As Integer, ByRef coordinates(,) As Double, ByRef modulus As Double, ByRef poisson As Single, ByRef thickness As Single, ByRef elementMatrix(,) As Double)
        Dim weight As Double
        Dim jacobian(2, 2) As Double
        Dim inverseJacobian(2, 2) As Double
        Dim determinant As Double
        Dim gaussPoint As Short
        Dim componentCount As Short
        Dim dofCount As Short
        Dim nodeCount As Short
        Dim dimensions As Short
        Dim localDerivatives(,) As Double = Nothing
        Dim globalDerivatives(,) As Double = Nothing
        Dim elasticity(,) As Double = Nothing
        Dim shapeValues() As Double = Nothing
        Dim radiusFactor As Double
        Dim gaussPoints(,) As Double
        Dim gaussWeights() As Double
        Dim strainMatrix(,) As Double
        Dim transposed(,) As Double
        Dim product(,) As Double
        Dim pointMatrix(,) As Double

        Select Case elementKind
            Case 1
                localDerivatives = New Double(2, 3) {}
                globalDerivatives = New Double(2, 3) {}
                shapeValues = New Double(3) {}
                nodeCount = 3
                dofCount = 6
            Case 2
                localDerivatives = New Double(2, 6) {}
                globalDerivatives = New Double(2, 6) {}
                shapeValues = New Double(6) {}
                nodeCount = 6
                dofCount = 12
            Case 3
                localDerivatives = New Double(2, 4) {}
                globalDerivatives = New Double(2, 4) {}
                shapeValues = New Double(4) {}
                nodeCount = 4
                dofCount = 8
            Case 4
                localDerivatives = New Double(2, 8) {}
                globalDerivatives = New Double(2, 8) {}
                shapeValues = New Double(8) {}
                nodeCount = 8
                dofCount = 16
        End Select

        dimensions = 2
        ' analysisType chooses the elasticity matrix and the number of strain components: three
        ' for types 1 and 2, four for type 3. Any other value leaves elasticity Nothing, and the
        ' first multiplication by it fails.
        Select Case analysisType
            Case 1
                componentCount = 3
                elasticity = New Double(componentCount, componentCount) {}
                FiniteElementKernels.BuildElasticityMatrixTriangle(elasticity, modulus, poisson)
            Case 2
                componentCount = 3
                elasticity = New Double(componentCount, componentCount) {}
                FiniteElementKernels.BuildElasticityMatrixQuad(elasticity, modulus, poisson)
            Case 3
                componentCount = 4
                elasticity = New Double(componentCount, componentCount) {}
                FiniteElementKernels.BuildElasticityMatrixAxisymmetric(elasticity, modulus, poisson)
        End Select

        gaussPoints = New Double(gaussCount, 2) {}
        gaussWeights = New Double(gaussCount) {}
        strainMatrix = New Double(componentCount, dofCount) {}
        transposed = New Double(dofCount, componentCount) {}
        product = New Double(componentCount, dofCount) {}
        pointMatrix = New Double(dofCount, dofCount) {}
        ' elementMatrix is cleared first because each point's matrix is added onto it.
        FiniteElementKernels.ZeroMatrixRange(elementMatrix, dofCount, dofCount)
        If elementKind = 1 Or elementKind = 2 Then
            FiniteElementKernels.SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        For gaussPoint = 1 To gaussCount
            Select Case elementKind
                Case 1
                    FiniteElementKernels.ComputeLinearShapeDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 2
                    FiniteElementKernels.ComputeQuadraticShapeDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 3
                    GaussTables.FillQuadShapeFunctions(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 4
                    FiniteElementKernels.ComputeSerendipityDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
            End Select
            ' Each point repeats the Jacobian steps of AssembleElementStiffness; here the
            ' determinant also carries thickness and radiusFactor into the weight.
            FiniteElementKernels.MultiplyMatrices(localDerivatives, coordinates, jacobian, dimensions, nodeCount, dimensions)
            FiniteElementKernels.InvertMatrix2x2(jacobian, inverseJacobian, determinant)
            FiniteElementKernels.MultiplyMatrices(inverseJacobian, localDerivatives, globalDerivatives, dimensions, dimensions, nodeCount)
            FiniteElementKernels.ZeroMatrixRange(strainMatrix, componentCount, dofCount)
            Select Case analysisType
                Case 1
                    FiniteElementKernels.TransposeStrainMatrix(strainMatrix, globalDerivatives, nodeCount)
                    radiusFactor = 1
                Case 2
                    FiniteElementKernels.TransposeStrainMatrix(strainMatrix, globalDerivatives, nodeCount)
                    radiusFactor = 1
                Case 3
                    ' Axisymmetric elements use the radius-dependent strain matrix only when
                    ' SimulationState.AnalysisStrategy is 1, and ComputeLoadVector then sets radiusFactor.
                    ' Otherwise the plane strain matrix is used with radiusFactor 1, and the
                    ' fourth row stays zero from the clearing above.
                    If SimulationState.AnalysisStrategy = 1 Then
                        FiniteElementKernels.ComputeLoadVector(strainMatrix, globalDerivatives, shapeValues, coordinates, radiusFactor, nodeCount)
                    Else
                        FiniteElementKernels.TransposeStrainMatrix(strainMatrix, globalDerivatives, nodeCount)
                        radiusFactor = 1
                    End If
            End Select
            ' Each point forms D·B and then Bᵀ·(D·B), a dofCount × dofCount matrix for that point.
            FiniteElementKernels.MultiplyMatrices(elasticity, strainMatrix, product, componentCount, componentCount, dofCount)
            FiniteElementKernels.TransposeMatrixCopy(transposed, strainMatrix, componentCount, dofCount)
            FiniteElementKernels.MultiplyMatrices(transposed, product, pointMatrix, dofCount, componentCount, dofCount)
            ' Triangle variants carry an extra 0.5. A quadrilateral point with determinant 0.25,
            ' rule weight 1, radiusFactor 1 and thickness 1 adds its point matrix times 0.25; the
            ' same values on a triangle add it times 0.125.
            If elementKind = 1 Or elementKind = 2 Then
                weight = 0.5 * determinant * gaussWeights(gaussPoint) * radiusFactor * thickness
            Else
                weight = determinant * gaussWeights(gaussPoint) * radiusFactor * thickness
            End If
            FiniteElementKernels.ScaleMatrixEntries(pointMatrix, weight, dofCount, dofCount)
            FiniteElementKernels.AddMatrices(elementMatrix, pointMatrix, dofCount, dofCount)
        Next
    End Sub

    ''' <summary>
    ''' Forms the element mass matrix by integrating the shape functions, expanded to x and y DOFs,
    ''' scaled by density. massMode 2 then lumps it. In AssembleMaterialStiffness, density arrives
    ''' as MaterialProperties row 4 divided by 10.
    ''' </summary>
    Public Sub CondenseStiffness(ByRef elementKind As Integer, ByRef gaussCount As Integer, ByRef elementIndex As Integer, ByRef coordinates(,) As Double, ByRef density As Single, ByRef massMatrix(,) As Double, ByRef massMode As Integer)
        Dim column As Integer
        Dim pointMatrix(,) As Double
        Dim weight As Double
        Dim jacobian(2, 2) As Double
        Dim inverseJacobian(2, 2) As Double
        Dim determinant As Double
        Dim gaussPoint As Short
        Dim row As Short
        Dim dofCount As Short
        Dim nodeCount As Short
        Dim dimensions As Short
        Dim localDerivatives(,) As Double = Nothing
        Dim shapeValues() As Double = Nothing
        Dim vectorWidth As Short = 2
        Dim gaussPoints(,) As Double
        Dim gaussWeights() As Double
        Dim differenceA As Double
        Dim differenceB As Double
        Dim differenceC As Double
        Dim diagonalSum As Double
        Dim area As Double
        Dim totalMass As Double

        Select Case elementKind
            Case 1
                localDerivatives = New Double(2, 3) {}
                shapeValues = New Double(3) {}
                nodeCount = 3
                dofCount = 6
            Case 2
                localDerivatives = New Double(2, 6) {}
                shapeValues = New Double(6) {}
                nodeCount = 6
                dofCount = 12
            Case 3
                localDerivatives = New Double(2, 4) {}
                shapeValues = New Double(4) {}
                nodeCount = 4
                dofCount = 8
            Case 4
                localDerivatives = New Double(2, 8) {}
                shapeValues = New Double(8) {}
                nodeCount = 8
                dofCount = 16
        End Select

        pointMatrix = New Double(dofCount, dofCount) {}
        dimensions = 2
        gaussPoints = New Double(gaussCount, 2) {}
        gaussWeights = New Double(gaussCount) {}
        ' massMatrix is cleared before the points are added, and it must be at least dofCount in
        ' both directions.
        FiniteElementKernels.ZeroMatrixRange(massMatrix, dofCount, dofCount)
        If elementKind = 1 Or elementKind = 2 Then
            FiniteElementKernels.SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        For gaussPoint = 1 To gaussCount
            Select Case elementKind
                Case 1
                    FiniteElementKernels.ComputeLinearShapeDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 2
                    FiniteElementKernels.ComputeQuadraticShapeDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 3
                    GaussTables.FillQuadShapeFunctions(localDerivatives, shapeValues, gaussPoints, gaussPoint)
                Case 4
                    FiniteElementKernels.ComputeSerendipityDerivatives(localDerivatives, shapeValues, gaussPoints, gaussPoint)
            End Select
            FiniteElementKernels.MultiplyMatrices(localDerivatives, coordinates, jacobian, dimensions, nodeCount, dimensions)
            FiniteElementKernels.InvertMatrix2x2(jacobian, inverseJacobian, determinant)
            ' ExpandVector turns the shape-function values into a dofCount × dofCount point matrix
            ' with two degrees of freedom per node (vectorWidth 2); of the Jacobian, only its
            ' determinant enters the mass weight.
            FiniteElementModule.ExpandVector(pointMatrix, shapeValues, dofCount, vectorWidth)
            If elementKind = 1 Or elementKind = 2 Then
                weight = 0.5 * determinant * gaussWeights(gaussPoint) * density
            Else
                weight = determinant * gaussWeights(gaussPoint) * density
            End If
            FiniteElementKernels.ScaleMatrixEntries(pointMatrix, weight, dofCount, dofCount)
            FiniteElementKernels.AddMatrices(massMatrix, pointMatrix, dofCount, dofCount)
        Next

        ' Lumping replaces the integrated matrix by a scaled diagonal. The element area comes from
        ' the shoelace formula on nodes 1, 2 and 3, and quadrilateral variants add the triangle of
        ' nodes 1, 3 and 4. For the unit square (0,0), (1,0), (1,1), (0,1) each triangle gives 0.5
        ' and the area is 1. Only the first three or four nodes enter, whatever the variant's node
        ' count.
        If massMode = 2 Then
            If elementKind = 1 Or elementKind = 2 Then
                differenceA = coordinates(2, 2) - coordinates(3, 2)
                differenceB = coordinates(3, 2) - coordinates(1, 2)
                differenceC = coordinates(1, 2) - coordinates(2, 2)
                area = 0.5 * Math.Abs(coordinates(1, 1) * differenceA + coordinates(2, 1) * differenceB + coordinates(3, 1) * differenceC)
            End If
            If elementKind = 3 Or elementKind = 4 Then
                differenceA = coordinates(2, 2) - coordinates(3, 2)
                differenceB = coordinates(3, 2) - coordinates(1, 2)
                differenceC = coordinates(1, 2) - coordinates(2, 2)
                area = 0.5 * Math.Abs(coordinates(1, 1) * differenceA + coordinates(2, 1) * differenceB + coordinates(3, 1) * differenceC)
                differenceA = coordinates(3, 2) - coordinates(4, 2)
                differenceB = coordinates(4, 2) - coordinates(1, 2)
                differenceC = coordinates(1, 2) - coordinates(3, 2)
                area += 0.5 * Math.Abs(coordinates(1, 1) * differenceA + coordinates(3, 1) * differenceB + coordinates(4, 1) * differenceC)
            End If
            totalMass = density * area
            diagonalSum = 0
            ' The sum covers odd rows only, the x-direction diagonals, and every diagonal is then
            ' multiplied by totalMass / diagonalSum, so the odd-row entries add up to density
            ' times area. With density 2, area 0.5 and an odd-row sum of 0.25, each diagonal is
            ' multiplied by 4. A zero odd-row sum gives non-finite entries.
            For row = 1 To UBound(massMatrix, 1) Step 2
                diagonalSum += massMatrix(row, row)
            Next
            For row = 1 To UBound(massMatrix, 1)
                massMatrix(row, row) = massMatrix(row, row) * totalMass / diagonalSum
            Next
            ' Clearing the off-diagonal entries leaves a purely diagonal mass matrix over the
            ' dofCount block.
            For row = 1 To dofCount
                For column = 1 To dofCount
                    If row <> column Then
                        massMatrix(row, column) = 0
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Forms result = alpha·first + beta·second entry by entry over rows and columns 1 to the first
    ''' bound of second, so first and result must be at least that size. With alpha 0.5 and beta
    ''' 0.01, entries 2 and 100 give 1 + 1 = 2.
    ''' </summary>
    Public Sub CombineMatrices(ByRef alpha As Double, ByRef beta As Double, ByRef first(,) As Double, ByRef second(,) As Double, ByRef result(,) As Double)
        Dim row As Short
        Dim column As Short
        Dim size As Short = UBound(second, 1)

        For row = 1 To size
            For column = 1 To size
                result(row, column) = alpha * first(row, column) + beta * second(row, column)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds boundary terms onto the diagonals of the profile stiffness, mass and damping vectors;
    ''' diagonalIndex maps an equation number to the position of its diagonal in those vectors.
    ''' Three parts run in order: spring stiffness for springs active in this stage, added mass for
    ''' prescribed-acceleration nodes under SeismicInput 2, and dashpots on absorbent boundary
    ''' nodes. Every part adds, so calling the routine twice on the same vectors doubles these
    ''' terms.
    ''' </summary>
    Public Sub ComputeTributaryLoads(ByRef springCount As Integer, ByRef diagonalIndex() As Integer, ByRef stiffness() As Double, ByRef mass() As Double, ByRef damping() As Double, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stage As Integer, ByRef addedMass As Double)
        Dim nodesPerElement As Integer
        Dim sharedCount As Short
        Dim shearVelocity As Double
        Dim density As Double
        Dim compressionVelocity As Double
        Dim elementIndex As Short
        Dim index As Short
        Dim nodeIndex As Short
        Dim boundaryIndex As Short
        Dim nodeName As Short
        Dim springX As Double
        Dim springY As Double

        For index = 1 To springCount
            ' A spring is active when stage lies from StageStart to StageEnd, both ends included;
            ' its x and y values are added to the x and y diagonals even when one of them is zero.
            If ModelData.Springs(index).StageStart <= stage And ModelData.Springs(index).StageEnd >= stage Then
                nodeName = ModelData.Springs(index).Name
                springX = ModelData.Springs(index).x
                springY = ModelData.Springs(index).Y
                ' Only diagonal entries change, so each spring ties its node's direction to a
                ' fixed point rather than to another node.
                stiffness(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) = stiffness(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) + springX
                stiffness(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) = stiffness(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) + springY
            End If
        Next

        ' With ground-motion input SeismicInput 2, every prescribed-acceleration node gets addedMass on
        ' its x diagonal, whatever its stage range. The matching force is written by ComputePlasticStress.
        If SimulationState.SeismicInput = 2 Then
            For index = 1 To UBound(ModelData.PrescribedAccelerations)
                nodeName = ModelData.PrescribedAccelerations(index).Name
                mass(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) = mass(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) + addedMass
            Next
        End If

        ' nodesPerElement limits the node scan below to the nodes the current variant uses.
        Select Case SimulationState.ElementType
            Case 1
                nodesPerElement = 3
            Case 2
                nodesPerElement = 6
            Case 3
                nodesPerElement = 4
            Case 4
                nodesPerElement = 8
        End Select

        ' For each boundary entry, the inner loop applies every entry that names the same node,
        ' not only the current one.
        For index = 1 To UBound(ModelData.AbsorbentBoundaries)
            nodeName = ModelData.AbsorbentBoundaries(index).Name
            ' Density and both wave speeds are averaged over every element slot that contains the
            ' node. A node shared by three elements takes one third of each sum. Density uses MaterialProperties
            ' row 4 divided by 10, the same scaling as mass assembly.
            sharedCount = 0
            density = 0
            shearVelocity = 0
            compressionVelocity = 0
            For elementIndex = 1 To UBound(ModelData.LocalElements)
                For nodeIndex = 1 To nodesPerElement
                    If ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).Nodes(nodeIndex) = nodeName Then
                        sharedCount += 1
                        density += SimulationState.MaterialProperties(4, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType) / 10
                        shearVelocity += SimulationState.MaterialProperties(14, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType)
                        compressionVelocity += SimulationState.MaterialProperties(15, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType)
                    End If
                Next
            Next
            ' A boundary node found in no LocalElements entry leaves sharedCount at 0, and these
            ' divisions then give NaN.
            density /= sharedCount
            shearVelocity /= sharedCount
            compressionVelocity /= sharedCount

            For boundaryIndex = 1 To UBound(ModelData.AbsorbentBoundaries)
                If ModelData.AbsorbentBoundaries(boundaryIndex).Name = nodeName Then
                    Select Case ModelData.AbsorbentBoundaries(boundaryIndex).Dirrection
                        ' Under this direction the x diagonal gets density × compression speed ×
                        ' tributary length and the y diagonal density × shear speed × tributary
                        ' length; the x and y flags choose x alone, y alone or both. With density
                        ' 2, speed 200 and length 0.5, a dashpot of 200 is added.
                        Case StringTable.a(22771)
                            If ModelData.AbsorbentBoundaries(boundaryIndex).x = StringTable.a(22759) And ModelData.AbsorbentBoundaries(boundaryIndex).Y = StringTable.a(22748) Then
                                damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) + density * compressionVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                            End If
                            If ModelData.AbsorbentBoundaries(boundaryIndex).x = StringTable.a(22748) And ModelData.AbsorbentBoundaries(boundaryIndex).Y = StringTable.a(22759) Then
                                damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) + density * shearVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                            End If
                            If ModelData.AbsorbentBoundaries(boundaryIndex).x = StringTable.a(22759) And ModelData.AbsorbentBoundaries(boundaryIndex).Y = StringTable.a(22759) Then
                                damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) + density * compressionVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                                damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) + density * shearVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                            End If
                        ' Under the second direction value the properties come from
                        ' MaterialTypes(SimulationState.MaterialBedRock) instead of the averages. The roles
                        ' also swap: x takes the shear speed and y the compression speed. These
                        ' assignments replace the averaged values for the rest of this node's
                        ' entries.
                        Case StringTable.a(22764)
                            density = ModelData.MaterialTypes(SimulationState.MaterialBedRock).Density
                            shearVelocity = ModelData.MaterialTypes(SimulationState.MaterialBedRock).ShearVelocity
                            compressionVelocity = ModelData.MaterialTypes(SimulationState.MaterialBedRock).CompressionVelocity
                            If ModelData.AbsorbentBoundaries(boundaryIndex).x = StringTable.a(22759) And ModelData.AbsorbentBoundaries(boundaryIndex).Y = StringTable.a(22748) Then
                                damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) + density * shearVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                            End If
                            If ModelData.AbsorbentBoundaries(boundaryIndex).x = StringTable.a(22748) And ModelData.AbsorbentBoundaries(boundaryIndex).Y = StringTable.a(22759) Then
                                damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) + density * compressionVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                            End If
                            If ModelData.AbsorbentBoundaries(boundaryIndex).x = StringTable.a(22759) And ModelData.AbsorbentBoundaries(boundaryIndex).Y = StringTable.a(22759) Then
                                damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) + density * shearVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                                damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) = damping(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) + density * compressionVelocity * ModelData.AbsorbentBoundaries(boundaryIndex).TributaryLength
                            End If
                    End Select
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' For each prescribed displacement active in this stage, adds 1e20 to the x or y diagonal
    ''' unless that direction's flag equals StringTable.a(22737). The penalty outweighs the other
    ''' terms of the row, so the solved value of that equation is close to its load divided by 1e20,
    ''' near zero when no such load is applied. count must not exceed the size of
    ''' PrescribedDisplacements, and repeated calls stack the penalty because it is added.
    ''' </summary>
    Public Sub ApplySupportPenalties(ByRef count As Integer, ByRef diagonalIndex() As Integer, ByRef stiffness() As Double, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stage As Integer)
        Dim index As Short
        Dim nodeName As Short

        For index = 1 To count
            If ModelData.PrescribedDisplacements(index).StageStart <= stage And ModelData.PrescribedDisplacements(index).StageEnd >= stage Then
                nodeName = ModelData.PrescribedDisplacements(index).Name
                If ModelData.PrescribedDisplacements(index).X <> StringTable.a(22737) Then
                    stiffness(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) = stiffness(diagonalIndex(dofX(ModelData.NodeNums(nodeName).LocalName))) + 1.0E+20
                End If
                If ModelData.PrescribedDisplacements(index).Y <> StringTable.a(22737) Then
                    stiffness(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) = stiffness(diagonalIndex(dofY(ModelData.NodeNums(nodeName).LocalName))) + 1.0E+20
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets stopRequested when the record is not open and currentValue has reached
    ''' PGATime(recordIndex). It then writes the input force for stepIndex into the x equation
    ''' of each prescribed-acceleration node active in this stage. Stopping is only flagged; the
    ''' loads are still written on this call.
    ''' </summary>
    Public Sub ComputePlasticStress(ByRef stage As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef loads() As Double, ByRef stepIndex As Integer, ByRef factor As Double, ByRef recordIndex As Integer, ByRef interval As Double, ByRef material As Integer, ByRef stopRequested As Boolean, ByRef currentValue As Double)
        Dim index As Short
        Dim record() As Single
        Dim stepNumber As Integer
        Dim nodeName As Short
        Dim density As Double
        Dim shearVelocity As Double

        If Not SimulationState.IsOpen AndAlso currentValue >= PGATime(recordIndex) Then
            stopRequested = True
        End If

        ' stepIndex 0 writes no loads, so the caller's values stand for that step.
        If stepIndex <> 0 Then
            For index = 1 To UBound(ModelData.PrescribedAccelerations)
                ' Entries outside their stage range leave their load entry untouched.
                If ModelData.PrescribedAccelerations(index).StageStart <= stage And ModelData.PrescribedAccelerations(index).StageEnd >= stage Then
                    nodeName = ModelData.PrescribedAccelerations(index).Name
                    record = GroundAccelerations(recordIndex)
                    ' SeismicInput 2 pairs with the added mass placed by ComputeTributaryLoads: the
                    ' force is factor times the negated record sample. If factor equals that added
                    ' mass, the node's acceleration follows the record. Both branches assign
                    ' rather than add, so any other load already on that x equation is replaced.
                    If SimulationState.SeismicInput = 2 Then
                        loads(dofX(ModelData.NodeNums(nodeName).LocalName)) = factor * -record(stepIndex)
                    ElseIf SimulationState.SeismicInput = 1 Then
                        ' SeismicInput 1 integrates the record with the trapezoid rule from sample
                        ' 1 to stepIndex, scales by interval, and turns the result into a force of
                        ' minus the integral times density, shear speed and tributary length of
                        ' the given material. Samples 0, 2 and 4 at indices 1 to 3 with interval
                        ' 0.01 give 0.01 + 0.03 = 0.04; with density 2, shear speed 100 and length
                        ' 1 the load is −8. The sum restarts from sample 1 on each call, so its
                        ' cost grows with stepIndex.
                        loads(dofX(ModelData.NodeNums(nodeName).LocalName)) = 0
                        For stepNumber = 2 To stepIndex
                            loads(dofX(ModelData.NodeNums(nodeName).LocalName)) = loads(dofX(ModelData.NodeNums(nodeName).LocalName)) + 0.5 * (record(stepNumber - 1) + record(stepNumber)) * interval
                        Next
                        density = ModelData.MaterialTypes(material).Density
                        shearVelocity = ModelData.MaterialTypes(material).ShearVelocity
                        loads(dofX(ModelData.NodeNums(nodeName).LocalName)) = -loads(dofX(ModelData.NodeNums(nodeName).LocalName)) * density * shearVelocity * ModelData.PrescribedAccelerations(index).TributaryLength
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same stop test as ComputePlasticStress. Each active load entry sets its node's x
    ''' and y loads to the stored amplitudes times sample stepIndex of GroundAccelerations(1), replacing
    ''' what was there. stepIndex 0 writes nothing.
    ''' </summary>
    Public Sub ApplyNodalForces(ByRef count As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef loads() As Double, ByRef stage As Integer, ByRef stepIndex As Integer, ByRef stopRequested As Boolean, ByRef currentValue As Double, ByRef recordIndex As Integer)
        Dim index As Integer
        Dim nodeName As Integer

        If Not SimulationState.IsOpen AndAlso currentValue >= PGATime(recordIndex) Then
            stopRequested = True
        End If

        If stepIndex <> 0 Then
            For index = 1 To count
                ' Each active entry overwrites both x and y loads, so when two entries name the
                ' same node the later one decides. Amplitude 3 with a sample of 0.5 writes 1.5.
                If ModelData.DynamicLoads(index).StageStart <= stage And ModelData.DynamicLoads(index).StageEnd >= stage Then
                    nodeName = ModelData.DynamicLoads(index).Name
                    loads(dofX(ModelData.NodeNums(nodeName).LocalName)) = ModelData.DynamicLoads(index).x * GroundAccelerations(1)(stepIndex)
                    loads(dofY(ModelData.NodeNums(nodeName).LocalName)) = ModelData.DynamicLoads(index).Y * GroundAccelerations(1)(stepIndex)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the solver's equation-indexed displacements, velocities and accelerations into
    ''' node-ordered arrays, entry 2n − 1 for x and 2n for y of node n, writing 0 where a direction
    ''' has no equation. Liner results are read through SimulationState.Reserve, so an assembly for
    ''' the same stage must have built its rows first.
    ''' </summary>
    Public Sub MapDisplacementsToElements(ByRef displacements() As Double, ByRef velocities() As Double, ByRef accelerations() As Double, ByRef linerDisplacements(,) As Double, ByRef linerVelocities(,) As Double, ByRef linerAccelerations(,) As Double, ByRef linerRotations(,) As Double, ByRef linerAngularVelocities(,) As Double, ByRef linerAngularAccelerations(,) As Double, ByRef nodeDisplacements() As Double, ByRef nodeVelocities() As Double, ByRef nodeAccelerations() As Double, ByRef nodeCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef stage As Integer)
        Dim index As Integer
        Dim linerCount As Short
        Dim elementIndex As Short

        For index = 1 To nodeCount
            ' Node numbers 1 to nodeCount go through NodeNums(n).LocalName before the equation
            ' lookup, and the output arrays must hold at least 2·nodeCount entries.
            If dofX(ModelData.NodeNums(index).LocalName) <> 0 Then
                displacements(2 * index - 1) = nodeDisplacements(dofX(ModelData.NodeNums(index).LocalName))
                velocities(2 * index - 1) = nodeVelocities(dofX(ModelData.NodeNums(index).LocalName))
                accelerations(2 * index - 1) = nodeAccelerations(dofX(ModelData.NodeNums(index).LocalName))
            Else
                displacements(2 * index - 1) = 0
                velocities(2 * index - 1) = 0
                accelerations(2 * index - 1) = 0
            End If
            If dofY(ModelData.NodeNums(index).LocalName) <> 0 Then
                displacements(2 * index) = nodeDisplacements(dofY(ModelData.NodeNums(index).LocalName))
                velocities(2 * index) = nodeVelocities(dofY(ModelData.NodeNums(index).LocalName))
                accelerations(2 * index) = nodeAccelerations(dofY(ModelData.NodeNums(index).LocalName))
            Else
                displacements(2 * index) = 0
                velocities(2 * index) = 0
                accelerations(2 * index) = 0
            End If
        Next

        linerCount = 0
        ' Liner outputs are indexed by liner element number, while Reserve rows follow the count
        ' of active liners; the same stage filter as the assembly keeps the two in step. A Reserve
        ' entry of 0 reads entry 0 of the solution arrays, and StoreElementResults writes 0 for
        ' those slots instead.
        For elementIndex = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(elementIndex).Stage <= stage Then
                linerCount += 1
                linerDisplacements(elementIndex, 1) = nodeDisplacements(SimulationState.Reserve(linerCount, 1))
                linerDisplacements(elementIndex, 2) = nodeDisplacements(SimulationState.Reserve(linerCount, 2))
                linerVelocities(elementIndex, 1) = nodeVelocities(SimulationState.Reserve(linerCount, 1))
                linerVelocities(elementIndex, 2) = nodeVelocities(SimulationState.Reserve(linerCount, 2))
                linerAccelerations(elementIndex, 1) = nodeAccelerations(SimulationState.Reserve(linerCount, 1))
                linerAccelerations(elementIndex, 2) = nodeAccelerations(SimulationState.Reserve(linerCount, 2))
                linerDisplacements(elementIndex, 3) = nodeDisplacements(SimulationState.Reserve(linerCount, 4))
                linerDisplacements(elementIndex, 4) = nodeDisplacements(SimulationState.Reserve(linerCount, 5))
                linerVelocities(elementIndex, 3) = nodeVelocities(SimulationState.Reserve(linerCount, 4))
                linerVelocities(elementIndex, 4) = nodeVelocities(SimulationState.Reserve(linerCount, 5))
                linerAccelerations(elementIndex, 3) = nodeAccelerations(SimulationState.Reserve(linerCount, 4))
                linerAccelerations(elementIndex, 4) = nodeAccelerations(SimulationState.Reserve(linerCount, 5))
                linerRotations(elementIndex, 1) = nodeDisplacements(SimulationState.Reserve(linerCount, 3))
                linerRotations(elementIndex, 2) = nodeDisplacements(SimulationState.Reserve(linerCount, 6))
                linerAngularVelocities(elementIndex, 1) = nodeVelocities(SimulationState.Reserve(linerCount, 3))
                linerAngularVelocities(elementIndex, 2) = nodeVelocities(SimulationState.Reserve(linerCount, 6))
                linerAngularAccelerations(elementIndex, 1) = nodeAccelerations(SimulationState.Reserve(linerCount, 3))
                linerAngularAccelerations(elementIndex, 2) = nodeAccelerations(SimulationState.Reserve(linerCount, 6))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Writes one time step of node and liner results into per-record tables in ModelData:
    ''' TimeHistoryNodes for nodes and TableList for liners. Each step fills six columns per row, so
    ''' step s starts at column 6s − 5. Tables are created on first use for a record and then
    ''' reused, so all steps of a record share the size chosen on that first call.
    ''' </summary>
    Public Sub StoreElementResults(ByRef nodeCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef displacements() As Double, ByRef velocities() As Double, ByRef accelerations() As Double, ByRef linerDisplacements(,) As Double, ByRef linerVelocities(,) As Double, ByRef linerAccelerations(,) As Double, ByRef linerRotations(,) As Double, ByRef linerAngularVelocities(,) As Double, ByRef linerAngularAccelerations(,) As Double, ByRef time As Double, ByRef stepIndex As Integer, ByRef stage As Integer, ByRef recordIndex As Integer)
        Dim linerCount As Integer
        Dim index As Integer
        Dim columnOffset As Integer
        Dim nodeIndex As Integer
        Dim rowCount As Integer
        Dim columnCount As Integer
        Dim table(,) As Double
        Dim lastRow As Integer
        Dim lastLiner As Integer
        Dim objectTable(,) As Object

        If ModelData.TimeHistoryNodes Is Nothing Then
            ModelData.TimeHistoryNodes = New List(Of Double(,))
        End If
        ' A table is created only on the first call for a recordIndex and keeps that size; later
        ' calls reuse it. TimeHistoryNodes is zero-based, hence recordIndex − 1.
        If ModelData.TimeHistoryNodes.Count < recordIndex Then
            ' Rows cover the MonitorisedNodes, or every node when UBound(MonitorisedNodes) is 0. With 10
            ' nodes, rowCount is 10 + 10 − 9 = 11, so the array runs to row 12, the row of node
            ' 10.
            rowCount = If(UBound(SimulationState.MonitorisedNodes) = 0, nodeCount + 10, UBound(SimulationState.MonitorisedNodes) + 10)
            ' columnCount becomes 6·StepCounts − 7 and the array runs one column past it. With
            ' StepCounts 100 the last column is 594, so step 99 writes columns 589 to 594 and is
            ' the highest step that fits.
            columnCount = 6 * StepCounts(recordIndex) + 1
            rowCount = rowCount - 9
            columnCount = columnCount - 8
            ' The loop adds tables until the list holds recordIndex entries, so records skipped
            ' over get tables sized for this record.
            Do While ModelData.TimeHistoryNodes.Count < recordIndex
                table = New Double(rowCount + 1, columnCount + 1) {}
                ModelData.TimeHistoryNodes.Add(table)
            Loop
        End If

        columnOffset = 6 * stepIndex - 6
        ' Row 1 holds the time, repeated across the six columns of the step.
        ModelData.TimeHistoryNodes(recordIndex - 1)(1, 1 + columnOffset) = time
        ModelData.TimeHistoryNodes(recordIndex - 1)(1, 2 + columnOffset) = time
        ModelData.TimeHistoryNodes(recordIndex - 1)(1, 3 + columnOffset) = time
        ModelData.TimeHistoryNodes(recordIndex - 1)(1, 4 + columnOffset) = time
        ModelData.TimeHistoryNodes(recordIndex - 1)(1, 5 + columnOffset) = time
        ModelData.TimeHistoryNodes(recordIndex - 1)(1, 6 + columnOffset) = time

        ' Rows written here must fit the table sized on the first call for this record, so
        ' MonitorisedNodes should keep its size for the whole record.
        lastRow = If(UBound(SimulationState.MonitorisedNodes) = 0, nodeCount, UBound(SimulationState.MonitorisedNodes))
        For index = 1 To lastRow
            ' With MonitorisedNodes listed, only those nodes are written, in their order; otherwise nodes 1 to
            ' nodeCount are written.
            nodeIndex = If(UBound(SimulationState.MonitorisedNodes) = 0, index, SimulationState.MonitorisedNodes(index))
            ' Row index + 2 holds one node: column 0 its number, then x and y displacement, x and
            ' y velocity, and x and y acceleration. The input arrays must be node-ordered as
            ' MapDisplacementsToElements writes them.
            ModelData.TimeHistoryNodes(recordIndex - 1)(index + 2, 0) = nodeIndex
            ModelData.TimeHistoryNodes(recordIndex - 1)(index + 2, 1 + columnOffset) = displacements(2 * nodeIndex - 1)
            ModelData.TimeHistoryNodes(recordIndex - 1)(index + 2, 2 + columnOffset) = displacements(2 * nodeIndex)
            ModelData.TimeHistoryNodes(recordIndex - 1)(index + 2, 3 + columnOffset) = velocities(2 * nodeIndex - 1)
            ModelData.TimeHistoryNodes(recordIndex - 1)(index + 2, 4 + columnOffset) = velocities(2 * nodeIndex)
            ModelData.TimeHistoryNodes(recordIndex - 1)(index + 2, 5 + columnOffset) = accelerations(2 * nodeIndex - 1)
            ModelData.TimeHistoryNodes(recordIndex - 1)(index + 2, 6 + columnOffset) = accelerations(2 * nodeIndex)
        Next

        ' Liner columns also shift by stage: 2·StepCounts(recordIndex) columns per earlier
        ' stage, on top of the six columns per step.
        columnOffset = 6 * stepIndex - 6 + 2 * StepCounts(recordIndex) * (stage - 1)
        ' With StepCounts 50 at stage 2 and step 1, the liner offset is 0 + 100, so the liner
        ' values land in columns 101 to 106.
        linerCount = 0
        lastLiner = UBound(ModelData.LinerElementTypes)
        For index = 1 To lastLiner
            If ModelData.LinerElementTypes(index).Stage <= stage Then
                linerCount += 1
                ' TableList and its tables are created only when at least one active liner is met,
                ' so a record with no active liners adds nothing here.
                If ModelData.TableList Is Nothing Then
                    ModelData.TableList = New List(Of Object(,))
                End If
                Do While ModelData.TableList.Count < recordIndex
                    If UBound(ModelData.LinerElementTypes) = 0 Then
                        objectTable = New Object(1, 5) {}
                    Else
                        ' Liner tables have a row per liner element plus three, and
                        ' 6·StepCounts·UBound(StagedTypes) columns to cover every step of every
                        ' staged type.
                        objectTable = New Object(UBound(ModelData.LinerElementTypes) + 3, 6 * StepCounts(recordIndex) * UBound(ModelData.StagedTypes)) {}
                    End If
                    ModelData.TableList.Add(objectTable)
                Loop
                ModelData.TableList(recordIndex - 1)(index + 2, 0) = index
                ' Liner columns follow Reserve in order: x, y and rotation of the first end node,
                ' then of the second; a zero equation number writes 0 instead of the mapped value.
                ' Column 0 holds the liner element number.
                If SimulationState.Reserve(linerCount, 1) = 0 Then
                    ModelData.TableList(recordIndex - 1)(index + 2, 1 + columnOffset) = 0
                Else
                    ModelData.TableList(recordIndex - 1)(index + 2, 1 + columnOffset) = linerDisplacements(index, 1)
                End If
                If SimulationState.Reserve(linerCount, 2) = 0 Then
                    ModelData.TableList(recordIndex - 1)(index + 2, 2 + columnOffset) = 0
                Else
                    ModelData.TableList(recordIndex - 1)(index + 2, 2 + columnOffset) = linerDisplacements(index, 2)
                End If
                If SimulationState.Reserve(linerCount, 3) = 0 Then
                    ModelData.TableList(recordIndex - 1)(index + 2, 3 + columnOffset) = 0
                Else
                    ModelData.TableList(recordIndex - 1)(index + 2, 3 + columnOffset) = linerRotations(index, 1)
                End If
                If SimulationState.Reserve(linerCount, 4) = 0 Then
                    ModelData.TableList(recordIndex - 1)(index + 2, 4 + columnOffset) = 0
                Else
                    ModelData.TableList(recordIndex - 1)(index + 2, 4 + columnOffset) = linerDisplacements(index, 3)
                End If
                If SimulationState.Reserve(linerCount, 5) = 0 Then
                    ModelData.TableList(recordIndex - 1)(index + 2, 5 + columnOffset) = 0
                Else
                    ModelData.TableList(recordIndex - 1)(index + 2, 5 + columnOffset) = linerDisplacements(index, 4)
                End If
                If SimulationState.Reserve(linerCount, 6) = 0 Then
                    ModelData.TableList(recordIndex - 1)(index + 2, 6 + columnOffset) = 0
                Else
                    ModelData.TableList(recordIndex - 1)(index + 2, 6 + columnOffset) = linerRotations(index, 2)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the stress and strain increments produced by displacements to the totals kept per
    ''' element and integration point. When writeTables is True it also writes totals, centre values
    ''' and principal values to GaussStresses1 (stresses) and Strains1 (strains). It always tracks the
    ''' largest average shear per element. displacements must hold only the increment since the
    ''' previous call; passing totals again would count them twice.
    ''' </summary>
    Public Sub AccumulateStressResults(ByRef stageOffset As Integer, ByRef analysisType As Integer, ByRef displacements() As Double, ByRef dofX() As Integer, ByRef dofY() As Integer, ByRef elementCount As Integer, ByRef locationMatrix(,) As Integer, ByRef strains(,,) As Double, ByRef stresses(,,) As Double, ByRef stage As Integer, ByRef maxShearStrains() As Double, ByRef maxShearStresses() As Double, ByRef writeTables As Boolean)
        Dim averageShearStrain As Double
        Dim xi As Double
        Dim eta As Double
        Dim weight3 As Double
        Dim weight1 As Double
        Dim weight2 As Double
        Dim weight4 As Double
        Dim radius As Double
        Dim columnOffset As Short
        Dim elementDisplacements() As Double
        Dim localDerivatives(,) As Double
        Dim globalDerivatives(,) As Double
        Dim elasticity(,) As Double
        Dim strainVector() As Double
        Dim stressVector() As Double
        Dim principal(,) As Double
        Dim gaussWeights() As Double = Nothing
        Dim stressesAtPoints(,) As Double = Nothing
        Dim strainsAtPoints(,) As Double = Nothing
        Dim coordinates(,) As Double
        Dim shapeValues() As Double
        Dim jacobian(2, 2) As Double
        Dim inverseJacobian(2, 2) As Double
        Dim determinant As Double
        Dim index As Integer
        Dim elementIndex As Integer
        Dim component As Short
        Dim componentCount As Short
        Dim dofCount As Short
        Dim pointCount As Short
        Dim nodeCount As Short
        Dim dimensions As Short = 2
        Dim strainMatrix(,) As Double
        Dim gaussPoints(,) As Double = Nothing
        Dim averageShearStress As Double

        ' Each stage owns a block of columns: three stress components plus four principal values
        ' for analysisTypes 1 and 2, four components plus four principal values for type 3.
        ' analysisType 1 at stage 3 has offset 14, so its values land in columns 15 to 21; type 2
        ' moves the stage on by stageOffset − 1.
        Select Case analysisType
            Case 1
                componentCount = 3
                columnOffset = 7 * stage - 7
            Case 2
                componentCount = 3
                columnOffset = 7 * (stage + stageOffset - 1) - 7
            Case 3
                componentCount = 4
                columnOffset = 8 * stage - 8
        End Select
        elasticity = New Double(componentCount, componentCount) {}
        strainVector = New Double(componentCount) {}
        stressVector = New Double(componentCount) {}

        Select Case SimulationState.ElementType
            Case 1
                nodeCount = 3
                dofCount = 6
            Case 2
                nodeCount = 6
                dofCount = 12
            Case 3
                nodeCount = 4
                dofCount = 8
            Case 4
                nodeCount = 8
                dofCount = 16
        End Select
        shapeValues = New Double(nodeCount) {}
        coordinates = New Double(nodeCount, 2) {}
        elementDisplacements = New Double(dofCount) {}
        localDerivatives = New Double(2, nodeCount) {}
        globalDerivatives = New Double(2, nodeCount) {}
        strainMatrix = New Double(componentCount, dofCount) {}

        ' Point counts are 1, 3, 4 and 4 for the four variants. These must match the points used
        ' when the stored stresses and strains were filled, since points are matched by index.
        Select Case SimulationState.ElementType
            Case 1
                pointCount = 1
                stressesAtPoints = New Double(pointCount, componentCount) {}
                strainsAtPoints = New Double(pointCount, componentCount) {}
                gaussPoints = New Double(pointCount, 2) {}
                gaussWeights = New Double(pointCount) {}
                FiniteElementKernels.SetQuadratureRule(gaussPoints, gaussWeights, pointCount)
            Case 2
                pointCount = 3
                stressesAtPoints = New Double(pointCount, componentCount) {}
                strainsAtPoints = New Double(pointCount, componentCount) {}
                gaussPoints = New Double(pointCount, 2) {}
                gaussWeights = New Double(pointCount) {}
                FiniteElementKernels.SetQuadratureRule(gaussPoints, gaussWeights, pointCount)
            Case 3
                pointCount = 4
                stressesAtPoints = New Double(pointCount, componentCount) {}
                strainsAtPoints = New Double(pointCount, componentCount) {}
                gaussPoints = New Double(pointCount, 2) {}
                gaussWeights = New Double(pointCount) {}
                GaussTables.FillGaussRule(gaussPoints, gaussWeights, pointCount)
            Case 4
                pointCount = 4
                stressesAtPoints = New Double(pointCount, componentCount) {}
                strainsAtPoints = New Double(pointCount, componentCount) {}
                gaussPoints = New Double(pointCount, 2) {}
                gaussWeights = New Double(pointCount) {}
                GaussTables.FillGaussRule(gaussPoints, gaussWeights, pointCount)
        End Select
        principal = New Double(4, pointCount) {}

        For elementIndex = 1 To elementCount
            ' An element's rows start at (GlobalName − 1)·(pointCount + 1) + 2: one row per point
            ' plus a centre row. ElementType 1 has a single point and no centre row, so its block is
            ' pointCount rows long. Element 5 of variant 3 occupies rows 22 to 26, and row 26 is
            ' the centre.
            If writeTables Then
                Select Case SimulationState.ElementType
                    Case 1
                        ' Variant 1 has one row per element with a bare number as its label, so
                        ' element 5 gets row 6.
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * pointCount + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * pointCount + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName)
                    Case 2
                        ' Variant 2 uses four rows per element, three points and a centre, each
                        ' labelled with the global number plus a StringTable suffix; element 5
                        ' takes rows 18 to 21.
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22725)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22714)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22719)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22708)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22725)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22714)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22719)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22708)
                    Case 3
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22725)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22714)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22719)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22700)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22708)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22725)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22714)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22719)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22700)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22708)
                    Case 4
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22725)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22714)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22719)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22700)
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22708)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22725)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22714)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22719)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22700)
                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName) & StringTable.a(22708)
                End Select
            End If

            ' The elasticity here is rebuilt for each element from MaterialProperties rows 1 and 2
            ' of its material.
            Select Case analysisType
                Case 1
                    FiniteElementKernels.BuildElasticityMatrixTriangle(elasticity, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType))
                Case 2
                    FiniteElementKernels.BuildElasticityMatrixQuad(elasticity, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType))
                Case 3
                    FiniteElementKernels.BuildElasticityMatrixAxisymmetric(elasticity, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).MaterialType))
            End Select

            ' Element displacements are gathered from the increment vector through locationMatrix;
            ' an equation number of 0 gives 0.
            For index = 1 To dofCount
                If locationMatrix(elementIndex, index) = 0 Then
                    elementDisplacements(index) = 0
                Else
                    elementDisplacements(index) = displacements(locationMatrix(elementIndex, index))
                End If
            Next
            For index = 1 To nodeCount
                coordinates(index, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).Nodes(index)).x
                coordinates(index, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elementIndex).GlobalName).Nodes(index)).Y
            Next

            For index = 1 To pointCount
                Select Case SimulationState.ElementType
                    Case 1
                        FiniteElementKernels.ComputeLinearShapeDerivatives(localDerivatives, shapeValues, gaussPoints, index)
                    Case 2
                        FiniteElementKernels.ComputeQuadraticShapeDerivatives(localDerivatives, shapeValues, gaussPoints, index)
                    Case 3
                        GaussTables.FillQuadShapeFunctions(localDerivatives, shapeValues, gaussPoints, index)
                    Case 4
                        FiniteElementKernels.ComputeSerendipityDerivatives(localDerivatives, shapeValues, gaussPoints, index)
                End Select
                FiniteElementKernels.MultiplyMatrices(localDerivatives, coordinates, jacobian, dimensions, nodeCount, dimensions)
                FiniteElementKernels.InvertMatrix2x2(jacobian, inverseJacobian, determinant)
                FiniteElementKernels.MultiplyMatrices(inverseJacobian, localDerivatives, globalDerivatives, dimensions, dimensions, nodeCount)
                FiniteElementKernels.ZeroMatrixRange(strainMatrix, componentCount, dofCount)
                Select Case analysisType
                    Case 1
                        FiniteElementKernels.TransposeStrainMatrix(strainMatrix, globalDerivatives, nodeCount)
                    Case 2
                        FiniteElementKernels.TransposeStrainMatrix(strainMatrix, globalDerivatives, nodeCount)
                    Case 3
                        ' For analysisType 3 the radius-dependent strain matrix is used here
                        ' without checking AnalysisStrategy, and the returned radius is not needed
                        ' because no integration weight is formed.
                        FiniteElementKernels.ComputeLoadVector(strainMatrix, globalDerivatives, shapeValues, coordinates, radius, nodeCount)
                End Select
                ' The strain increment is B·d and the stress increment D·(B·d); both are added to
                ' the stored totals for the element's global number and point, and the totals are
                ' written back so the next call starts from them.
                StiffnessAssembler.MultiplyMatrixVector(strainMatrix, elementDisplacements, componentCount, dofCount, strainVector)
                StiffnessAssembler.MultiplyMatrixVector(elasticity, strainVector, componentCount, componentCount, stressVector)
                For component = 1 To componentCount
                    strainsAtPoints(index, component) = strainVector(component) + strains(component, ModelData.LocalElements(elementIndex).GlobalName, index)
                    strains(component, ModelData.LocalElements(elementIndex).GlobalName, index) = strainsAtPoints(index, component)
                Next
                For component = 1 To componentCount
                    stressesAtPoints(index, component) = stressVector(component) + stresses(component, ModelData.LocalElements(elementIndex).GlobalName, index)
                    stresses(component, ModelData.LocalElements(elementIndex).GlobalName, index) = stressesAtPoints(index, component)
                Next
            Next

            ' Table rows follow the block layout above; the componentCount columns after the stage
            ' offset hold each point's total components.
            If writeTables Then
                For index = 1 To componentCount
                    For component = 0 To pointCount - 1
                        If SimulationState.ElementType <> 1 Then
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + component, index + columnOffset) = stressesAtPoints(component + 1, index)
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + component, index + columnOffset) = strainsAtPoints(component + 1, index)
                        Else
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * pointCount + 2 + component, index + columnOffset) = stressesAtPoints(component + 1, index)
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * pointCount + 2 + component, index + columnOffset) = strainsAtPoints(component + 1, index)
                        End If
                    Next
                Next

                ' Centre rows: variant 2 weighs its three points one third each, and the
                ' quadrilateral variants evaluate bilinear weights at xi = eta = 0, which are 0.25
                ' each. Point values 10, 20, 30 and 40 give a centre value of 25. Variant 1 has no
                ' centre row.
                Select Case SimulationState.ElementType
                    Case 2
                        xi = 1 / 3
                        eta = 1 / 3
                        For index = 1 To componentCount
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, index + columnOffset) = xi * stressesAtPoints(1, index) + eta * stressesAtPoints(2, index) + (1 - xi - eta) * stressesAtPoints(3, index)
                        Next
                        For index = 1 To componentCount
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 3, index + columnOffset) = xi * strainsAtPoints(1, index) + eta * strainsAtPoints(2, index) + (1 - xi - eta) * strainsAtPoints(3, index)
                        Next
                    Case 3
                        xi = 0
                        eta = 0
                        weight1 = 0.25 * (1 - xi) * (1 - eta)
                        weight2 = 0.25 * (1 + xi) * (1 - eta)
                        weight3 = 0.25 * (1 + xi) * (1 + eta)
                        weight4 = 0.25 * (1 - xi) * (1 + eta)
                        For index = 1 To componentCount
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, index + columnOffset) = weight1 * stressesAtPoints(1, index) + weight2 * stressesAtPoints(2, index) + weight3 * stressesAtPoints(3, index) + weight4 * stressesAtPoints(4, index)
                        Next
                        For index = 1 To componentCount
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, index + columnOffset) = weight1 * strainsAtPoints(1, index) + weight2 * strainsAtPoints(2, index) + weight3 * strainsAtPoints(3, index) + weight4 * strainsAtPoints(4, index)
                        Next
                    Case 4
                        xi = 0
                        eta = 0
                        weight1 = 0.25 * (1 - xi) * (1 - eta)
                        weight2 = 0.25 * (1 + xi) * (1 - eta)
                        weight3 = 0.25 * (1 + xi) * (1 + eta)
                        weight4 = 0.25 * (1 - xi) * (1 + eta)
                        For index = 1 To componentCount
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, index + columnOffset) = weight1 * stressesAtPoints(1, index) + weight2 * stressesAtPoints(2, index) + weight3 * stressesAtPoints(3, index) + weight4 * stressesAtPoints(4, index)
                        Next
                        For index = 1 To componentCount
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + 4, index + columnOffset) = weight1 * strainsAtPoints(1, index) + weight2 * strainsAtPoints(2, index) + weight3 * strainsAtPoints(3, index) + weight4 * strainsAtPoints(4, index)
                        Next
                End Select

                ' Principal stress values take the first three components as x, y and shear: the
                ' two principal stresses, the angle of the first in degrees, and sqrt(σx² + σy² −
                ' σxσy + 3τ²). With σx 100, σy 0 and τ 0 these are 100, 0, 0 and 100. The angle is
                ' set to 0 when σx equals σy, and the four values go into the columns after the
                ' components.
                For component = 1 To pointCount
                    principal(1, component) = (stressesAtPoints(component, 1) + stressesAtPoints(component, 2)) / 2 + 0.5 * Math.Sqrt((stressesAtPoints(component, 1) - stressesAtPoints(component, 2)) ^ 2 + 4 * stressesAtPoints(component, 3) ^ 2)
                    principal(2, component) = (stressesAtPoints(component, 1) + stressesAtPoints(component, 2)) / 2 - 0.5 * Math.Sqrt((stressesAtPoints(component, 1) - stressesAtPoints(component, 2)) ^ 2 + 4 * stressesAtPoints(component, 3) ^ 2)
                    If stressesAtPoints(component, 1) - stressesAtPoints(component, 2) <> 0 Then
                        principal(3, component) = 0.5 * Math.Atan(2 * stressesAtPoints(component, 3) / (stressesAtPoints(component, 1) - stressesAtPoints(component, 2))) * 180 / 3.1415927
                    Else
                        principal(3, component) = 0
                    End If
                    principal(4, component) = Math.Sqrt((stressesAtPoints(component, 1) + stressesAtPoints(component, 2)) ^ 2 - 3 * (stressesAtPoints(component, 1) * stressesAtPoints(component, 2) - stressesAtPoints(component, 3) ^ 2))
                    If SimulationState.ElementType <> 1 Then
                        For index = 1 To 4
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + component - 1, componentCount + index + columnOffset) = principal(index, component)
                        Next
                    Else
                        For index = 1 To 4
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * pointCount + 2 + component - 1, componentCount + index + columnOffset) = principal(index, component)
                        Next
                    End If
                Next

                ' Centre principal values are averaged from the point values with the same weights
                ' as the components, not computed from averaged stresses.
                Select Case SimulationState.ElementType
                    Case 2
                        xi = 1 / 3
                        eta = 1 / 3
                        For index = 1 To 4
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + pointCount + 1 - 1, componentCount + index + columnOffset) = xi * principal(index, 1) + eta * principal(index, 2) + (1 - xi - eta) * principal(index, 3)
                        Next
                    Case 3
                        xi = 0
                        eta = 0
                        weight1 = 0.25 * (1 - xi) * (1 - eta)
                        weight2 = 0.25 * (1 + xi) * (1 - eta)
                        weight3 = 0.25 * (1 + xi) * (1 + eta)
                        weight4 = 0.25 * (1 - xi) * (1 + eta)
                        For index = 1 To 4
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + pointCount + 1 - 1, componentCount + index + columnOffset) = weight1 * principal(index, 1) + weight2 * principal(index, 2) + weight3 * principal(index, 3) + weight4 * principal(index, 4)
                        Next
                    Case 4
                        xi = 0
                        eta = 0
                        weight1 = 0.25 * (1 - xi) * (1 - eta)
                        weight2 = 0.25 * (1 + xi) * (1 - eta)
                        weight3 = 0.25 * (1 + xi) * (1 + eta)
                        weight4 = 0.25 * (1 - xi) * (1 + eta)
                        For index = 1 To 4
                            ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + pointCount + 1 - 1, componentCount + index + columnOffset) = weight1 * principal(index, 1) + weight2 * principal(index, 2) + weight3 * principal(index, 3) + weight4 * principal(index, 4)
                        Next
                End Select

                ' For strains the fourth value is half the difference of the two principal values,
                ' in place of the stress-based combination.
                For component = 1 To pointCount
                    principal(1, component) = (strainsAtPoints(component, 1) + strainsAtPoints(component, 2)) / 2 + 0.5 * Math.Sqrt((strainsAtPoints(component, 1) - strainsAtPoints(component, 2)) ^ 2 + 4 * strainsAtPoints(component, 3) ^ 2)
                    principal(2, component) = (strainsAtPoints(component, 1) + strainsAtPoints(component, 2)) / 2 - 0.5 * Math.Sqrt((strainsAtPoints(component, 1) - strainsAtPoints(component, 2)) ^ 2 + 4 * strainsAtPoints(component, 3) ^ 2)
                    If strainsAtPoints(component, 1) - strainsAtPoints(component, 2) <> 0 Then
                        principal(3, component) = 0.5 * Math.Atan(2 * strainsAtPoints(component, 3) / (strainsAtPoints(component, 1) - strainsAtPoints(component, 2))) * 180 / 3.1415927
                    Else
                        principal(3, component) = 0
                    End If
                    principal(4, component) = 0.5 * Math.Sqrt((strainsAtPoints(component, 1) - strainsAtPoints(component, 2)) ^ 2 + 4 * strainsAtPoints(component, 3) ^ 2)
                    If SimulationState.ElementType <> 1 Then
                        For index = 1 To 4
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + component - 1, componentCount + index + columnOffset) = principal(index, component)
                        Next
                    Else
                        For index = 1 To 4
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * pointCount + 2 + component - 1, componentCount + index + columnOffset) = principal(index, component)
                        Next
                    End If
                Next

                Select Case SimulationState.ElementType
                    Case 2
                        xi = 1 / 3
                        eta = 1 / 3
                        For index = 1 To 4
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + pointCount + 1 - 1, componentCount + index + columnOffset) = xi * principal(index, 1) + eta * principal(index, 2) + (1 - xi - eta) * principal(index, 3)
                        Next
                    Case 3
                        xi = 0
                        eta = 0
                        weight1 = 0.25 * (1 - xi) * (1 - eta)
                        weight2 = 0.25 * (1 + xi) * (1 - eta)
                        weight3 = 0.25 * (1 + xi) * (1 + eta)
                        weight4 = 0.25 * (1 - xi) * (1 + eta)
                        For index = 1 To 4
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + pointCount + 1 - 1, componentCount + index + columnOffset) = weight1 * principal(index, 1) + weight2 * principal(index, 2) + weight3 * principal(index, 3) + weight4 * principal(index, 4)
                        Next
                    Case 4
                        xi = 0
                        eta = 0
                        weight1 = 0.25 * (1 - xi) * (1 - eta)
                        weight2 = 0.25 * (1 + xi) * (1 - eta)
                        weight3 = 0.25 * (1 + xi) * (1 + eta)
                        weight4 = 0.25 * (1 - xi) * (1 + eta)
                        For index = 1 To 4
                            ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (pointCount + 1) + 2 + pointCount + 1 - 1, componentCount + index + columnOffset) = weight1 * principal(index, 1) + weight2 * principal(index, 2) + weight3 * principal(index, 3) + weight4 * principal(index, 4)
                        Next
                End Select
            End If

            ' principal(4) is recomputed from strains even when tables are skipped, because the
            ' shear tracking below reads it.
            For component = 1 To pointCount
                principal(4, component) = 0.5 * Math.Sqrt((strainsAtPoints(component, 1) - strainsAtPoints(component, 2)) ^ 2 + 4 * strainsAtPoints(component, 3) ^ 2)
            Next
            averageShearStrain = 0
            averageShearStress = 0
            ' The averages are plain means over the points, so strain shears of 0.001 and 0.003
            ' give 0.002. The maxima are kept with <=; maxShearStrains is indexed by local element
            ' number and must already hold elementCount entries, while maxShearStresses is grown
            ' by ReDim Preserve when it is too short.
            For component = 1 To pointCount
                averageShearStrain += principal(4, component)
                averageShearStress += Math.Abs(stressesAtPoints(component, 3))
            Next
            averageShearStrain /= pointCount
            averageShearStress /= pointCount
            If maxShearStrains(elementIndex) <= averageShearStrain Then
                maxShearStrains(elementIndex) = averageShearStrain
            End If
            If maxShearStresses Is Nothing OrElse UBound(maxShearStresses) < elementIndex Then
                ReDim Preserve maxShearStresses(elementIndex)
            End If
            If maxShearStresses(elementIndex) <= averageShearStress Then
                maxShearStresses(elementIndex) = averageShearStress
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds the equation-indexed increments, scaled by 100, onto node-ordered totals at 2n − 1 and
    ''' 2n; directions without an equation keep their value. An increment of 0.002 adds 0.2.
    ''' </summary>
    Public Sub AddDisplacementIncrements(ByRef displacements() As Double, ByRef increments() As Double, ByRef nodeCount As Integer, ByRef dofX() As Integer, ByRef dofY() As Integer)
        Dim index As Integer

        For index = 1 To nodeCount
            If dofX(ModelData.NodeNums(index).LocalName) <> 0 Then
                displacements(2 * index - 1) = displacements(2 * index - 1) + increments(dofX(ModelData.NodeNums(index).LocalName)) * 100
            End If
            If dofY(ModelData.NodeNums(index).LocalName) <> 0 Then
                displacements(2 * index) = displacements(2 * index) + increments(dofY(ModelData.NodeNums(index).LocalName)) * 100
            End If
        Next
    End Sub

    ''' <summary>
    ''' Updates each element's shear modulus and damping ratio from its material's curves at strain
    ''' × factor, and records in changes how far the modulus moved. Between two curve points both
    ''' are interpolated linearly: points (0.001, 0.8, 2) and (0.01, 0.4, 6) at strain 0.0055 give
    ''' ratio 0.6, a modulus of 0.6·GMax (60 for GMax 100) and damping of 4 percent, stored as 0.04.
    ''' Elements are taken by global number 1 to elementCount.
    ''' </summary>
    Public Sub ComputeFailureStrains(ByRef elementCount As Integer, ByRef strains() As Double, ByRef factor As Double, ByRef shearModuli() As Double, ByRef dampingRatios() As Double, ByRef youngModuli() As Double, ByRef changes() As Double)
        Dim effectiveStrains(elementCount) As Double
        Dim material As Short
        Dim point As Short
        Dim element As Short
        Dim previousModulus As Double

        For element = 1 To elementCount
            effectiveStrains(element) = strains(element) * factor
        Next

        For element = 1 To elementCount
            previousModulus = shearModuli(element)
            ' Materials whose FailureCriteria equals StringTable.a(23405) keep their current
            ' modulus, damping and change entries.
            If ModelData.StrengthMaterialTypes(ModelData.ElementTypes(element).MaterialType).FailureCriteria <> StringTable.a(23405) Then
                material = ModelData.ElementTypes(element).MaterialType
                ' Every interval is tested without stopping, so a strain exactly on an inner curve
                ' point matches two intervals, and both give that point's own values. A one-point
                ' curve skips this loop and relies on the two end tests below.
                For point = 1 To ShearModulusCurves(material, 0) - 1
                    If effectiveStrains(element) >= ShearStrainCurves(material, point) And effectiveStrains(element) <= ShearStrainCurves(material, point + 1) Then
                        shearModuli(element) = ShearModulusCurves(material, point) + (ShearModulusCurves(material, point + 1) - ShearModulusCurves(material, point)) * (effectiveStrains(element) - ShearStrainCurves(material, point)) / (ShearStrainCurves(material, point + 1) - ShearStrainCurves(material, point))
                        shearModuli(element) = shearModuli(element) * ModelData.MaterialTypes(ModelData.ElementTypes(element).MaterialType).GMax
                        changes(element) = Math.Abs(previousModulus - shearModuli(element))
                        dampingRatios(element) = DampingCurves(material, point) + (DampingCurves(material, point + 1) - DampingCurves(material, point)) * (effectiveStrains(element) - ShearStrainCurves(material, point)) / (ShearStrainCurves(material, point + 1) - ShearStrainCurves(material, point))
                        dampingRatios(element) = dampingRatios(element) / 100
                    End If
                Next
                ' Below the first strain point the first ratio and damping apply, and above the
                ' last point the last ones, so the results stay within the curve's range.
                If effectiveStrains(element) < ShearStrainCurves(material, 1) Then
                    shearModuli(element) = ShearModulusCurves(material, 1)
                    shearModuli(element) = shearModuli(element) * ModelData.MaterialTypes(ModelData.ElementTypes(element).MaterialType).GMax
                    changes(element) = Math.Abs(previousModulus - shearModuli(element))
                    dampingRatios(element) = DampingCurves(material, 1)
                    dampingRatios(element) = dampingRatios(element) / 100
                End If
                If effectiveStrains(element) > ShearStrainCurves(material, CInt(ShearModulusCurves(material, 0))) Then
                    shearModuli(element) = ShearModulusCurves(material, CInt(ShearModulusCurves(material, 0)))
                    shearModuli(element) = shearModuli(element) * ModelData.MaterialTypes(ModelData.ElementTypes(element).MaterialType).GMax
                    changes(element) = Math.Abs(previousModulus - shearModuli(element))
                    dampingRatios(element) = DampingCurves(material, CInt(ShearModulusCurves(material, 0)))
                    dampingRatios(element) = dampingRatios(element) / 100
                End If
            End If
            ' Young's modulus follows from the shear modulus for every element, excluded or not,
            ' as E = 2G(1 + ν); G 60 with ν 0.3 gives 156.
            youngModuli(element) = shearModuli(element) * 2 * (1 + ModelData.MaterialTypes(ModelData.ElementTypes(element).MaterialType).PoissonRatio)
        Next
    End Sub

    ''' <summary>
    ''' Returns True when the Euclidean norm of residual entries 1 onward is strictly below
    ''' tolerance, and always hands that norm back through norm. A residual of 0.3 and 0.4 has norm
    ''' 0.5, which fails a tolerance of 0.5. Entry 0 is left out.
    ''' </summary>
    Public Function IsConverged(ByRef residual() As Double, ByRef reference() As Double, ByRef tolerance As Double, ByRef norm As Double) As Boolean
        Dim index As Integer
        Dim sum As Double = 0

        For index = 1 To UBound(residual)
            sum += residual(index) ^ 2
        Next
        If Math.Sqrt(sum) < tolerance Then
            IsConverged = True
        Else
            IsConverged = False
        End If
        norm = Math.Sqrt(sum)
    End Function

    ''' <summary>
    ''' Adds each diagonal entry of an element matrix onto target at the equation in the same column
    ''' of the element's locationMatrix row. The matrix's first bound sets how many columns are
    ''' read, so the row must be at least that wide; an equation of 0 adds into target(0).
    ''' </summary>
    Public Sub AddDiagonalToVector(ByRef target() As Double, ByRef matrix(,) As Double, ByRef locationMatrix(,) As Integer, ByRef elementIndex As Integer)
        Dim index As Short

        For index = 1 To UBound(matrix, 1)
            target(locationMatrix(elementIndex, index)) = target(locationMatrix(elementIndex, index)) + matrix(index, index)
        Next
    End Sub

End Module
