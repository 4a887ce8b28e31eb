''' <summary>
''' Recovers element stresses and strains from a solved displacement vector and writes them into the
''' result tables held by ModelData. ComputeStresses walks the local elements and gathers each
''' element's nodal displacements and coordinates. At each integration point it uses the shared
''' FiniteElementKernels routines to get a strain increment, turns it into a stress increment with
''' the material matrix, and adds both to the running totals kept per element and point. Totals,
''' centre values and principal values go into GaussStresses1 and Strains1, in a column block chosen
''' by the current stage, so each stage's results sit beside earlier ones. The six module-level
''' doubles are shared state that ProjectState and ComputeStresses both reset to zero.
''' </summary>
Module StressRecovery

    ''' <summary>
    ''' Module-level values that ProjectState sets to zero, and that ComputeStresses sets to zero
    ''' again on entry; nothing else in this module assigns them.
    ''' </summary>
    Private UO As Double
    Private VO As Double
    Private WO As Double
    Private X1O As Double
    Private Y1O As Double
    Private Z1O As Double

    '''### Reinitialize Variables
    Public Sub ProjectState()
        UO = 0
        VO = 0
        WO = 0
        X1O = 0
        Y1O = 0
        Z1O = 0
    End Sub

    ''' <summary>
    ''' Recovers the stresses and strains at the integration points of each element
    ''' </summary>
    Public Sub ComputeStresses(ByRef ModelAnalysisDimension As Short, ByRef Displacements() As Double, ByRef ColumnHeights() As Integer,
        ByRef DiagonalPointers() As Integer, ByRef NumberOfModelElements As Integer, ByRef NNoEle(,) As Integer,
        ByRef StressMat(,,) As Double, ByRef Strains(,,) As Double, ByRef CurrentStage As Integer, ByRef NodalResults(,) As Double)

        ' Arrays are used 1-based, with index 0 of each dimension left unused. Displacements is
        ' indexed by the equation numbers stored in NNoEle. StressMat and Strains hold accumulated
        ' totals indexed as (component, global element name, integration point) and are updated in
        ' place. CurrentStage selects the column block written in the output tables.
        Dim XO(1, 3) As Double
        Dim Radius As Double
        Dim maxTopArrayDimension As Short
        Dim SigmaGlobal(,) As Double
        Dim EpsilonGlobal(,) As Double
        Dim DetJacobMat As Double
        Dim ModelOrder As Short
        Dim DofPerElement As Short
        Dim NumberOfGaussPoints As Short
        Dim NodesPerElement As Short
        Dim GaussPoints(,) As Double
        Dim ar, dr, Lx, Ly, Lz, Distance As Double
        Dim U() As Double
        Dim ShapeFcnDeriv(,) As Double
        Dim ShapeFcnDerivXY(,) As Double
        Dim CMat(,) As Double
        Dim Epsilon() As Double
        Dim Sigma() As Double
        Dim PrincipalValues(,) As Double
        Dim GaussWeights() As Double
        Dim ShapeFcn() As Double
        Dim JacobMat(2, 2) As Double
        Dim InvJacobMat(2, 2) As Double
        Dim I, ElmntNo As Integer
        Dim J As Short
        ' There are two natural coordinates, so the Jacobian is 2 by 2; this value is passed as
        ' the row count and inner size of the matrix products below.
        Dim NumberOfRowsInJ As Short = 2
        Dim BMat(,) As Double
        Dim BMatT(,) As Double
        Dim DMatB(,) As Double
        Dim KMat(,) As Double

        ' ModelOrder is the number of stress or strain components: three for dimensions 1 and 2,
        ' four for dimension 3. maxTopArrayDimension is the column offset of this stage's block,
        ' since each stage uses ModelOrder component columns plus four principal-value columns.
        ' For dimension 1 at stage 2 the offset is 7*2-7 = 7, so components go in columns 8 to 10
        ' and principal values in 11 to 14; stage 1 starts at column 1.
        Select Case ModelAnalysisDimension

            Case 1
                ModelOrder = 3
                maxTopArrayDimension = 7 * CurrentStage - 7
            Case 2
                ModelOrder = 3
                maxTopArrayDimension = 7 * CurrentStage - 7
            Case 3
                ModelOrder = 4
                maxTopArrayDimension = 8 * CurrentStage - 8
        End Select
        ' These sizes come from ModelOrder, so they must follow the dimension switch.
        ReDim CMat(ModelOrder, ModelOrder)
        ReDim Epsilon(ModelOrder)
        ReDim Sigma(ModelOrder)

        '''>Nodes and degrees of freedom per element
        Select Case SimulationState.ElementType
            Case 1
                NodesPerElement = 3
                DofPerElement = 6
            Case 2
                NodesPerElement = 6
                DofPerElement = 12
            Case 3
                NodesPerElement = 4
                DofPerElement = 8
            Case 4
                NodesPerElement = 8
                DofPerElement = 16
        End Select
        ' Every per-element work array is sized from the node and DOF counts set above, and
        ' DofPerElement is twice the node count for each type. The ReDim of XO replaces its
        ' declared size with one row per node and two coordinate columns.
        ReDim ShapeFcn(NodesPerElement)
        ReDim XO(NodesPerElement, 2)
        ReDim U(DofPerElement)
        ' There is one row of derivatives per natural coordinate and one column per node;
        ' ShapeFcnDerivXY holds the same derivatives after they are mapped to x and y.
        ReDim ShapeFcnDeriv(2, NodesPerElement)
        ReDim ShapeFcnDerivXY(2, NodesPerElement)
        ReDim BMat(ModelOrder, DofPerElement)
        ReDim BMatT(DofPerElement, ModelOrder)
        ReDim DMatB(ModelOrder, DofPerElement)
        ReDim KMat(DofPerElement, DofPerElement)

        'initialize the old stresses to zero
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar1MaxChanged(NumberOfModelElements)

        ' This is the same reset as ProjectState, done before the element loop so no value from an
        ' earlier call carries into this one.
        UO = 0
        VO = 0
        WO = 0
        X1O = 0
        Y1O = 0
        Z1O = 0

        '''>Integration points
        Select Case SimulationState.ElementType
            ' The integration rule depends on the element type: one point for type 1, three for
            ' type 2 and four for types 3 and 4. The point count sets the rows of SigmaGlobal and
            ' EpsilonGlobal, and it also sets how many output rows each element owns.
            Case 1
                NumberOfGaussPoints = 1
                ReDim SigmaGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim EpsilonGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim GaussPoints(NumberOfGaussPoints, 2)
                ReDim GaussWeights(NumberOfGaussPoints)
                Call FiniteElementKernels.SetQuadratureRule(GaussPoints, GaussWeights, NumberOfGaussPoints)
            Case 2
                NumberOfGaussPoints = 3
                ReDim SigmaGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim EpsilonGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim GaussPoints(NumberOfGaussPoints, 2)
                ReDim GaussWeights(NumberOfGaussPoints)
                Call FiniteElementKernels.SetQuadratureRule(GaussPoints, GaussWeights, NumberOfGaussPoints)
            Case 3
                NumberOfGaussPoints = 4
                ReDim SigmaGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim EpsilonGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim GaussPoints(NumberOfGaussPoints, 2)
                ReDim GaussWeights(NumberOfGaussPoints)
                ' Types 3 and 4 take their four-point rule from GaussTables, while types 1 and 2
                ' take theirs from FiniteElementKernels.
                Call GaussTables.FillGaussRule(GaussPoints, GaussWeights, NumberOfGaussPoints)
            Case 4
                NumberOfGaussPoints = 4
                ReDim SigmaGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim EpsilonGlobal(NumberOfGaussPoints, ModelOrder)
                ReDim GaussPoints(NumberOfGaussPoints, 2)
                ReDim GaussWeights(NumberOfGaussPoints)
                Call GaussTables.FillGaussRule(GaussPoints, GaussWeights, NumberOfGaussPoints)
        End Select
        ' Rows 1 to 4 hold the two principal values, the angle and a fourth derived value, with
        ' one column per integration point. The array is filled first for the stresses and then
        ' overwritten for the strains of the same element.
        ReDim PrincipalValues(4, NumberOfGaussPoints)

        'solve individually for each element
        For ElmntNo = 1 To NumberOfModelElements

            '''>Elasticity matrix of the element material
            Select Case ModelAnalysisDimension
                ' The constitutive matrix depends only on ModelAnalysisDimension, not on the
                ' element layout chosen by SimulationState.ElementType.
                Case 1
                    ' Material properties 1 and 2 of the element's material type are looked up
                    ' through its global name, so LocalElements must map each local index to a
                    ' valid global element.
                    Call FiniteElementKernels.BuildElasticityMatrixTriangle(CMat, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).MaterialType))
                Case 2
                    Call FiniteElementKernels.BuildElasticityMatrixQuad(CMat, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).MaterialType))
                Case 3
                    Call FiniteElementKernels.BuildElasticityMatrixAxisymmetric(CMat, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).MaterialType))
            End Select

            '''>Prepare Results for Counter
            'write the element name and the element number
            Select Case SimulationState.ElementType

                Case 1
                    ' Type 1 has a single point and no centre row, so each element owns exactly
                    ' one row; for example, element 5 writes its name into row (5-1)*1+2 = 6.
                    ' Column 0 holds the row label in both tables.
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * NumberOfGaussPoints + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * NumberOfGaussPoints + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName)

                Case 2
                    ' For the other types each element owns NumberOfGaussPoints+1 rows, one per
                    ' point plus one for the centre, and element 1 starts at row 2. For type 2
                    ' with three points, element 4 uses rows (4-1)*4+2 = 14 to 17, with row 17 as
                    ' the centre row. Each label is the element name followed by a string-table
                    ' suffix.
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23981)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23626)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23631)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24140)

                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23981)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23626)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23631)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24140)

                Case 3
                    ' Four-point types get five rows per element; element 3 uses rows (3-1)*5+2 =
                    ' 12 to 16, and its centre label goes in row 16.
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23981)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23626)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23631)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24132)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24140)

                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23981)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23626)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23631)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24132)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24140)

                Case 4
                    ' This is the same five-row layout and label set as type 3.
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23981)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23626)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23631)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24132)
                    ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24140)

                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23981)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 1, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23626)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 2, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(23631)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24132)
                    ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, 0) = CStr(ModelData.LocalElements(ElmntNo).GlobalName) & StringTable.GetString(24140)

            End Select

            'start counter
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar1ValChanged(ElmntNo)

            'assign the value for U associated with each degree of freedom
            For I = 1 To DofPerElement
                ' An NNoEle entry of zero means the DOF has no equation number, so its
                ' displacement is taken as zero; any other entry indexes the solved Displacements
                ' vector. The entries are read in element DOF order, which must match the column
                ' order of BMat.
                If NNoEle(ElmntNo, I) = 0 Then
                    U(I) = 0.0#
                Else
                    U(I) = Displacements(NNoEle(ElmntNo, I))
                End If
            Next

            'assign each of the node coordinates
            For I = 1 To NodesPerElement
                ' Coordinates come from the element's node list by global element name. Only x and
                ' y are read, giving a NodesPerElement-by-2 matrix for the Jacobian product.
                XO(I, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).Nodes(I)).x
                XO(I, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(ElmntNo).GlobalName).Nodes(I)).Y
            Next

            '''>Loop for Stress and Strain at the integration points
            For I = 1 To NumberOfGaussPoints

                ' This fills the natural-coordinate derivatives and shape function values at point
                ' I. The routine chosen must match the element's node count and node ordering.
                Select Case SimulationState.ElementType
                    Case 1
                        Call FiniteElementKernels.ComputeLinearShapeDerivatives(ShapeFcnDeriv, ShapeFcn, GaussPoints, I)
                    Case 2
                        Call FiniteElementKernels.ComputeQuadraticShapeDerivatives(ShapeFcnDeriv, ShapeFcn, GaussPoints, I)
                    Case 3
                        Call GaussTables.FillQuadShapeFunctions(ShapeFcnDeriv, ShapeFcn, GaussPoints, I)
                    Case 4
                        Call FiniteElementKernels.ComputeSerendipityDerivatives(ShapeFcnDeriv, ShapeFcn, GaussPoints, I)
                End Select

                'obtain the jacobian and its inverse
                Call FiniteElementKernels.MultiplyMatrices(ShapeFcnDeriv, XO, JacobMat, NumberOfRowsInJ, NodesPerElement, NumberOfRowsInJ)
                ' The Jacobian is the 2-by-NodesPerElement derivative matrix times the
                ' NodesPerElement-by-2 coordinate matrix. Its inverse then maps the natural
                ' derivatives to x and y derivatives.
                Call FiniteElementKernels.InvertMatrix2x2(JacobMat, InvJacobMat, DetJacobMat)

                'compute the shape function derivatives in X and Y
                Call FiniteElementKernels.MultiplyMatrices(InvJacobMat, ShapeFcnDeriv, ShapeFcnDerivXY, NumberOfRowsInJ, NumberOfRowsInJ, NodesPerElement)

                ' BMat is reused across points and elements, so it is cleared first. This keeps
                ' any entry from the previous point from surviving where the fill routine writes
                ' nothing.
                Call FiniteElementKernels.ZeroMatrixRange(BMat, ModelOrder, DofPerElement)
                ' Dimensions 1 and 2 share one strain-displacement layout. Dimension 3 uses a
                ' routine that also takes the shape function values, node coordinates and Radius,
                ' and it fills the fourth row of BMat.
                Select Case ModelAnalysisDimension
                    Case 1
                        Call FiniteElementKernels.TransposeStrainMatrix(BMat, ShapeFcnDerivXY, NodesPerElement)
                    Case 2
                        Call FiniteElementKernels.TransposeStrainMatrix(BMat, ShapeFcnDerivXY, NodesPerElement)
                    Case 3
                        Call FiniteElementKernels.ComputeLoadVector(BMat, ShapeFcnDerivXY, ShapeFcn, XO, Radius, NodesPerElement)
                End Select

                '''>Compute the Strain : Strain = {B} * {u}, and the Stress : Stress = {C} * Strain
                Call StiffnessAssembler.MultiplyMatrixVector(BMat, U, ModelOrder, DofPerElement, Epsilon)
                ' The stress increment is CMat times the strain increment just computed, so this
                ' call must follow the strain product; both vectors are ModelOrder long.
                Call StiffnessAssembler.MultiplyMatrixVector(CMat, Epsilon, ModelOrder, ModelOrder, Sigma)

                ' The strain from this solve is an increment: it is added to the running total
                ' stored in Strains for this component, element and point, and the sum is written
                ' back. A stored 0.001 plus an increment of 0.0005 leaves 0.0015 in both Strains
                ' and EpsilonGlobal, so calling the routine twice on the same displacements adds
                ' the increment twice.
                For J = 1 To ModelOrder
                    EpsilonGlobal(I, J) = Epsilon(J) + Strains(J, ModelData.LocalElements(ElmntNo).GlobalName, I)
                    Strains(J, ModelData.LocalElements(ElmntNo).GlobalName, I) = EpsilonGlobal(I, J)
                Next

                ' Stresses accumulate the same way in StressMat, and SigmaGlobal keeps the totals
                ' for the output written below.
                For J = 1 To ModelOrder
                    SigmaGlobal(I, J) = Sigma(J) + StressMat(J, ModelData.LocalElements(ElmntNo).GlobalName, I)
                    StressMat(J, ModelData.LocalElements(ElmntNo).GlobalName, I) = SigmaGlobal(I, J)
                Next

            Next

            '''>Store the stresses and strains at the integration points
            For I = 1 To ModelOrder
                For J = 0 To NumberOfGaussPoints - 1
                    ' Type 1 blocks are one row tall, so the row base for type 1 leaves out the +1
                    ' for a centre row.
                    If SimulationState.ElementType <> 1 Then
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + J, I + maxTopArrayDimension) = SigmaGlobal(J + 1, I)
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + J, I + maxTopArrayDimension) = EpsilonGlobal(J + 1, I)
                    Else
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * NumberOfGaussPoints + 2 + J, I + maxTopArrayDimension) = SigmaGlobal(J + 1, I)
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * NumberOfGaussPoints + 2 + J, I + maxTopArrayDimension) = EpsilonGlobal(J + 1, I)
                    End If
                Next
            Next

            '''>Store the stresses and strains at the element centre
            Select Case SimulationState.ElementType
                ' The type 2 centre value gives one third of the weight to each of the three point
                ' values, since 1-ar-dr is also one third. It is written to the fourth row of the
                ' block, after the three point rows.
                Case 2
                    ar = (1 / 3)
                    dr = (1 / 3)
                    For I = 1 To ModelOrder
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, I + maxTopArrayDimension) = ar * SigmaGlobal(1, I) + dr * SigmaGlobal(2, I) + (1 - ar - dr) * SigmaGlobal(3, I)
                    Next
                    For I = 1 To ModelOrder
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 3, I + maxTopArrayDimension) = ar * EpsilonGlobal(1, I) + dr * EpsilonGlobal(2, I) + (1 - ar - dr) * EpsilonGlobal(3, I)
                    Next
                Case 3
                    ' For types 3 and 4 the four bilinear weights are evaluated at the natural
                    ' centre ar = dr = 0, and each comes to 1/4*1*1 = 0.25. The centre value is
                    ' therefore the plain mean of the four point values, written to the fifth row.
                    ' Lz and Distance are simply the third and fourth weights.
                    ar = 0.0#
                    dr = 0.0#
                    Lx = 1 / 4 * (1 - ar) * (1 - dr)
                    Ly = 1 / 4 * (1 + ar) * (1 - dr)
                    Lz = 1 / 4 * (1 + ar) * (1 + dr)
                    Distance = 1 / 4 * (1 - ar) * (1 + dr)
                    For I = 1 To ModelOrder
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, I + maxTopArrayDimension) = Lx * SigmaGlobal(1, I) + Ly * SigmaGlobal(2, I) + Lz * SigmaGlobal(3, I) + Distance * SigmaGlobal(4, I)
                    Next
                    For I = 1 To ModelOrder
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, I + maxTopArrayDimension) = Lx * EpsilonGlobal(1, I) + Ly * EpsilonGlobal(2, I) + Lz * EpsilonGlobal(3, I) + Distance * EpsilonGlobal(4, I)
                    Next
                Case 4
                    ' Type 4 uses the same centre weighting and row as type 3.
                    ar = 0.0#
                    dr = 0.0#
                    Lx = 1 / 4 * (1 - ar) * (1 - dr)
                    Ly = 1 / 4 * (1 + ar) * (1 - dr)
                    Lz = 1 / 4 * (1 + ar) * (1 + dr)
                    Distance = 1 / 4 * (1 - ar) * (1 + dr)
                    For I = 1 To ModelOrder
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, I + maxTopArrayDimension) = Lx * SigmaGlobal(1, I) + Ly * SigmaGlobal(2, I) + Lz * SigmaGlobal(3, I) + Distance * SigmaGlobal(4, I)
                    Next
                    For I = 1 To ModelOrder
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + 4, I + maxTopArrayDimension) = Lx * EpsilonGlobal(1, I) + Ly * EpsilonGlobal(2, I) + Lz * EpsilonGlobal(3, I) + Distance * EpsilonGlobal(4, I)
                    Next
                ' Type 1 has no centre row, so nothing is written.
                Case 1
            End Select

            '''>Principal stresses
            For J = 1 To NumberOfGaussPoints
                ' Components 1 and 2 act as the normal stresses and component 3 as the shear. The
                ' principal values are their mean plus and minus the Mohr circle radius; for 100,
                ' 0 and shear 0 the radius is 50, giving 100 and 0.
                PrincipalValues(1, J) = (SigmaGlobal(J, 1) + SigmaGlobal(J, 2)) / 2 + 1 / 2 * Math.Sqrt((SigmaGlobal(J, 1) - SigmaGlobal(J, 2)) ^ 2 + 4 * SigmaGlobal(J, 3) ^ 2)
                PrincipalValues(2, J) = (SigmaGlobal(J, 1) + SigmaGlobal(J, 2)) / 2 - 1 / 2 * Math.Sqrt((SigmaGlobal(J, 1) - SigmaGlobal(J, 2)) ^ 2 + 4 * SigmaGlobal(J, 3) ^ 2)

                ' The angle is half the arctangent of twice the shear over the normal difference,
                ' converted to degrees, so it lies between -45 and 45. Equal normal stresses would
                ' divide by zero, so the angle is set to 0 instead.
                If SigmaGlobal(J, 1) - SigmaGlobal(J, 2) <> 0 Then
                    PrincipalValues(3, J) = 1 / 2 * Math.Atan(2.0# * SigmaGlobal(J, 3) / (SigmaGlobal(J, 1) - SigmaGlobal(J, 2))) * 180 / 3.1415927
                Else
                    PrincipalValues(3, J) = 0
                End If

                ' This expands to the square root of s1² - s1·s2 + s2² + 3τ², the plane-stress von
                ' Mises equivalent; for 100, 0 and shear 0 it gives 100. The fourth component used
                ' by dimension 3 enters none of the four principal values.
                PrincipalValues(4, J) = Math.Sqrt((SigmaGlobal(J, 1) + SigmaGlobal(J, 2)) ^ 2 - 3 * (SigmaGlobal(J, 1) * SigmaGlobal(J, 2) - SigmaGlobal(J, 3) ^ 2))

                ' Principal values go into the four columns after the stage's components,
                ' ModelOrder+1 to ModelOrder+4 shifted by the stage offset, on the same row as the
                ' point's components.
                If SimulationState.ElementType <> 1 Then
                    For I = 1 To 4
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + J - 1, ModelOrder + I + maxTopArrayDimension) = PrincipalValues(I, J)
                    Next
                Else
                    For I = 1 To 4
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * NumberOfGaussPoints + 2 + J - 1, ModelOrder + I + maxTopArrayDimension) = PrincipalValues(I, J)
                    Next
                End If
            Next

            ' Centre principal values are weighted averages of the point principal values, using
            ' the same weights as the components; they are not recomputed from the centre stress.
            ' The row offset NumberOfGaussPoints+1-1 is the centre row used above.
            Select Case SimulationState.ElementType
                Case 2
                    ar = (1 / 3)
                    dr = (1 / 3)
                    For I = 1 To 4
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + NumberOfGaussPoints + 1 - 1, ModelOrder + I + maxTopArrayDimension) = ar * PrincipalValues(I, 1) + dr * PrincipalValues(I, 2) + (1 - ar - dr) * PrincipalValues(I, 3)
                    Next
                Case 3
                    ar = 0.0#
                    dr = 0.0#
                    Lx = 1 / 4 * (1 - ar) * (1 - dr)
                    Ly = 1 / 4 * (1 + ar) * (1 - dr)
                    Lz = 1 / 4 * (1 + ar) * (1 + dr)
                    Distance = 1 / 4 * (1 - ar) * (1 + dr)
                    For I = 1 To 4
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + NumberOfGaussPoints + 1 - 1, ModelOrder + I + maxTopArrayDimension) = Lx * PrincipalValues(I, 1) + Ly * PrincipalValues(I, 2) + Lz * PrincipalValues(I, 3) + Distance * PrincipalValues(I, 4)
                    Next
                ' Type 4 uses the same four weights of 0.25 as type 3.
                Case 4
                    ar = 0.0#
                    dr = 0.0#
                    Lx = 1 / 4 * (1 - ar) * (1 - dr)
                    Ly = 1 / 4 * (1 + ar) * (1 - dr)
                    Lz = 1 / 4 * (1 + ar) * (1 + dr)
                    Distance = 1 / 4 * (1 - ar) * (1 + dr)
                    For I = 1 To 4
                        ModelData.GaussStresses1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + NumberOfGaussPoints + 1 - 1, ModelOrder + I + maxTopArrayDimension) = Lx * PrincipalValues(I, 1) + Ly * PrincipalValues(I, 2) + Lz * PrincipalValues(I, 3) + Distance * PrincipalValues(I, 4)
                    Next
                Case 1
            End Select

            '''>Principal strains
            For J = 1 To NumberOfGaussPoints
                ' Principal strains use the same Mohr formula, with component 3 as the shear term.
                ' PrincipalValues is overwritten here, so the stress centre values above must
                ' already be written.
                PrincipalValues(1, J) = (EpsilonGlobal(J, 1) + EpsilonGlobal(J, 2)) / 2 + 1 / 2 * Math.Sqrt((EpsilonGlobal(J, 1) - EpsilonGlobal(J, 2)) ^ 2 + 4 * EpsilonGlobal(J, 3) ^ 2)
                PrincipalValues(2, J) = (EpsilonGlobal(J, 1) + EpsilonGlobal(J, 2)) / 2 - 1 / 2 * Math.Sqrt((EpsilonGlobal(J, 1) - EpsilonGlobal(J, 2)) ^ 2 + 4 * EpsilonGlobal(J, 3) ^ 2)

                If EpsilonGlobal(J, 1) - EpsilonGlobal(J, 2) <> 0 Then
                    PrincipalValues(3, J) = 1 / 2 * Math.Atan(2.0# * EpsilonGlobal(J, 3) / (EpsilonGlobal(J, 1) - EpsilonGlobal(J, 2))) * 180 / 3.1415927
                Else
                    PrincipalValues(3, J) = 0
                End If

                ' The fourth strain value is the Mohr radius, half the difference between the two
                ' principal strains; for 0.002, 0 and shear 0 it is 0.001. The stress table holds
                ' the equivalent stress in this column instead.
                PrincipalValues(4, J) = 1 / 2 * Math.Sqrt((EpsilonGlobal(J, 1) - EpsilonGlobal(J, 2)) ^ 2 + 4 * EpsilonGlobal(J, 3) ^ 2)

                ' This uses the same row and column layout as the principal stresses, but in
                ' Strains1.
                If SimulationState.ElementType <> 1 Then
                    For I = 1 To 4
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + J - 1, ModelOrder + I + maxTopArrayDimension) = PrincipalValues(I, J)
                    Next
                Else
                    For I = 1 To 4
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * NumberOfGaussPoints + 2 + J - 1, ModelOrder + I + maxTopArrayDimension) = PrincipalValues(I, J)
                    Next
                End If
            Next

            ' Centre principal strains are averaged with the same weights as the principal
            ' stresses, into the element's centre row.
            Select Case SimulationState.ElementType
                Case 2
                    ar = (1 / 3)
                    dr = (1 / 3)
                    For I = 1 To 4
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + NumberOfGaussPoints + 1 - 1, ModelOrder + I + maxTopArrayDimension) = ar * PrincipalValues(I, 1) + dr * PrincipalValues(I, 2) + (1 - ar - dr) * PrincipalValues(I, 3)
                    Next
                Case 3
                    ar = 0.0#
                    dr = 0.0#
                    Lx = 1 / 4 * (1 - ar) * (1 - dr)
                    Ly = 1 / 4 * (1 + ar) * (1 - dr)
                    Lz = 1 / 4 * (1 + ar) * (1 + dr)
                    Distance = 1 / 4 * (1 - ar) * (1 + dr)
                    For I = 1 To 4
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + NumberOfGaussPoints + 1 - 1, ModelOrder + I + maxTopArrayDimension) = Lx * PrincipalValues(I, 1) + Ly * PrincipalValues(I, 2) + Lz * PrincipalValues(I, 3) + Distance * PrincipalValues(I, 4)
                    Next
                Case 4
                    ar = 0.0#
                    dr = 0.0#
                    Lx = 1 / 4 * (1 - ar) * (1 - dr)
                    Ly = 1 / 4 * (1 + ar) * (1 - dr)
                    Lz = 1 / 4 * (1 + ar) * (1 + dr)
                    Distance = 1 / 4 * (1 - ar) * (1 + dr)
                    For I = 1 To 4
                        ModelData.Strains1((ModelData.LocalElements(ElmntNo).GlobalName - 1) * (NumberOfGaussPoints + 1) + 2 + NumberOfGaussPoints + 1 - 1, ModelOrder + I + maxTopArrayDimension) = Lx * PrincipalValues(I, 1) + Ly * PrincipalValues(I, 2) + Lz * PrincipalValues(I, 3) + Distance * PrincipalValues(I, 4)
                    Next
                Case 1
            End Select

        Next

        ' After all elements are processed, the first column of TableY records the node count,
        ' element count and half bandwidth from SimulationState.
        ModelData.TableY(1, 1) = SimulationState.NumberOfNodes
        ModelData.TableY(2, 1) = SimulationState.NumberOfElements
        ModelData.TableY(3, 1) = SimulationState.HalfBandWidth

    End Sub

End Module
