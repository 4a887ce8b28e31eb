''' <summary>
''' Provides two-dimensional finite-element kernels for elements with 3, 6, 4 or 8 nodes, chosen by
''' a type code of 1 to 4 that is read either from SimulationState.ElementType or from an argument.
''' Each Gauss-point routine first fills a quadrature rule: SetQuadratureRule for codes 1 and 2,
''' GaussTables.FillGaussRule otherwise. It then evaluates shape values and local derivatives at
''' each point with the matching shape routine. The three integrating routines then form the
''' Jacobian from node coordinates and weight each point by detJ times its weight, with an extra 0.5
''' for codes 1 and 2. On this path the module builds element stiffness as a sum of B-transpose
''' times D times B, nodal loads from shape-function integrals, pressure residuals, point
''' interpolations and initial geostatic stresses. Arrays are used from index 1 with index 0 left
''' alone, and much of the input comes from shared SimulationState, ModelData, ResultBuffers and
''' StringTable rather than from arguments.
''' </summary>
Module FiniteElementKernels

    ''' <summary>
    ''' Sets initial stresses and strains at every Gauss point of elements 1..elementCount, indexed
    ''' as (component 1..4, element, point). Depending on AnalysisStrategy and GeoStaticStress, a
    ''' point is either zeroed, or zeroed and then given a geostatic stress. That stress comes from
    ''' the point's interpolated y coordinate and the material's Density and K0. For element types 1
    ''' and 2 only gaussCount 1, 3 or 7 fills the rule; any other count leaves every point at the
    ''' zeros of the fresh array.
    ''' </summary>
    Public Sub AssembleElementMatrices(ByRef stress(,,) As Double, ByRef strain(,,) As Double, ByRef gaussCount As Integer, ByRef elementCount As Integer)
        Dim nodeCount As Short
        Dim shapeValues() As Double
        Dim nodeCoords(,) As Double
        Dim elem As Integer
        Dim dims, gp, node As Short
        Dim derivatives(,) As Double
        ' Rows and weights are dimensioned 0..gaussCount; only rows 1..gaussCount are filled and
        ' read.
        Dim gaussPoints(gaussCount, 2) As Double
        Dim gaussWeights(gaussCount) As Double
        Dim pointCoords(2) As Double

        ' The rule is filled once here and reused for every element and point in the loops below.
        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        ' Both tests below run for each point in turn; when neither holds, that point's stress and
        ' strain entries keep whatever the caller had in them.
        For elem = 1 To elementCount
            For gp = 1 To gaussCount
                ' In Visual Basic And binds tighter than Or, so this reads AnalysisStrategy = 3 Or AnalysisStrategy =
                ' 2 Or (AnalysisStrategy = 1 And GeoStaticStress = 1). GeoStaticStress is tested only when AnalysisStrategy = 1.
                If SimulationState.AnalysisStrategy = 3 Or SimulationState.AnalysisStrategy = 2 Or SimulationState.AnalysisStrategy = 1 And SimulationState.GeoStaticStress = 1 Then
                    stress(1, elem, gp) = 0
                    stress(2, elem, gp) = 0
                    stress(3, elem, gp) = 0
                    stress(4, elem, gp) = 0
                    strain(1, elem, gp) = 0
                    strain(2, elem, gp) = 0
                    strain(3, elem, gp) = 0
                    strain(4, elem, gp) = 0
                End If

                ' This test is independent of the one above: with AnalysisStrategy 3 and
                ' GeoStaticStress 2 both hold, so the point is zeroed twice before its stress is
                ' set. AnalysisStrategy 6 can reach this block but never the first one.
                If SimulationState.GeoStaticStress = 2 And (SimulationState.AnalysisStrategy = 3 Or SimulationState.AnalysisStrategy = 2 Or SimulationState.AnalysisStrategy = 1 Or SimulationState.AnalysisStrategy = 6) Then
                    stress(1, elem, gp) = 0
                    stress(2, elem, gp) = 0
                    stress(3, elem, gp) = 0
                    stress(4, elem, gp) = 0
                    strain(1, elem, gp) = 0
                    strain(2, elem, gp) = 0
                    strain(3, elem, gp) = 0
                    strain(4, elem, gp) = 0

                    ' The region is looked up in the stage indexed by ResultBuffers.StageStart, not
                    ' in a stage passed in.
                    If ModelData.StagedTypes(ResultBuffers.StageStart).Region(ModelData.ElementTypes(elem).RegionType) = StringTable.a(23993) Then
                        ' Only elements whose region matches table entry 23993 get a stress; the
                        ' others keep the zeros just written.
                        dims = 2
                        ' ReDim without Preserve gives fresh zeroed arrays at every point before
                        ' the shape routine fills them, and each case pairs its node count with
                        ' arrays sized for exactly that many nodes.
                        Select Case SimulationState.ElementType
                            Case 1
                                nodeCount = 3
                                ReDim shapeValues(3)
                                ReDim derivatives(2, 3)
                                ComputeLinearShapeDerivatives(derivatives, shapeValues, gaussPoints, gp)
                                ReDim nodeCoords(3, 2)
                            Case 2
                                nodeCount = 6
                                ReDim derivatives(2, 6)
                                ReDim shapeValues(6)
                                ComputeQuadraticShapeDerivatives(derivatives, shapeValues, gaussPoints, gp)
                                ReDim nodeCoords(6, 2)
                            Case 3
                                nodeCount = 4
                                ReDim derivatives(2, 4)
                                ReDim shapeValues(4)
                                GaussTables.FillQuadShapeFunctions(derivatives, shapeValues, gaussPoints, gp)
                                ReDim nodeCoords(4, 2)
                            Case 4
                                nodeCount = 8
                                ReDim derivatives(2, 8)
                                ReDim shapeValues(8)
                                ComputeSerendipityDerivatives(derivatives, shapeValues, gaussPoints, gp)
                                ReDim nodeCoords(8, 2)
                        End Select

                        ' Column 1 holds x and column 2 holds y for each node, read through the
                        ' element's node list; this is the same nodeCoords layout the integrating
                        ' routines expect from their callers.
                        For node = 1 To nodeCount
                            nodeCoords(node, 1) = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(node)).x
                            nodeCoords(node, 2) = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(node)).Y
                        Next

                        ' MultiplyMatrixVector sums shape value times node coordinate, so
                        ' pointCoords(1) is x and pointCoords(2) is y at the point. For a
                        ' three-node element on the one-point rule every shape value is 1/3, so y
                        ' is the mean of the three node y values.
                        MultiplyMatrixVector(shapeValues, nodeCoords, nodeCount, dims, pointCoords)

                        ' Vertical stress is (y - Ratio) times Density, and horizontal stress is
                        ' that times K0. Example: y = 2, Ratio = 10, Density = 18, K0 = 0.5 gives
                        ' stress(2) = -8 * 18 = -144 and stress(1) = -72. Points below Ratio get
                        ' negative values, and a point exactly at Ratio gets zero.
                        stress(2, elem, gp) = (pointCoords(2) - SimulationState.Ratio) * ModelData.MaterialTypes(ModelData.ElementTypes(elem).MaterialType).Density
                        stress(1, elem, gp) = (pointCoords(2) - SimulationState.Ratio) * ModelData.MaterialTypes(ModelData.ElementTypes(elem).MaterialType).Density * ModelData.MaterialTypes(ModelData.ElementTypes(elem).MaterialType).K0
                        ' Component 4 copies component 1 and component 3 is zero, while every
                        ' strain entry stays at the zeros written above.
                        stress(4, elem, gp) = stress(1, elem, gp)
                        stress(3, elem, gp) = 0
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Fills triangle quadrature points in area coordinates and their weights for pointCount 1, 3
    ''' or 7. Columns 1 and 2 hold two coordinates, and the third is 1 minus both. In each case the
    ''' weights add to 1, which is why callers scale triangle points by 0.5 * detJ. Any other count
    ''' matches no case and leaves both arrays untouched.
    ''' </summary>
    Public Sub SetQuadratureRule(ByRef points(,) As Double, ByRef weights() As Double, ByRef pointCount As Integer)
        Select Case pointCount
            Case 1
                ' One point at the centroid with the full weight.
                points(1, 1) = 1 / 3
                points(1, 2) = 1 / 3
                weights(1) = 1
            Case 3
                ' Three points, each with one area coordinate at 2/3 and the other two at 1/6,
                ' each weighted 1/3.
                points(1, 1) = 2 / 3
                points(1, 2) = 1 / 6
                points(2, 1) = 1 / 6
                points(2, 2) = 2 / 3
                points(3, 1) = 1 / 6
                points(3, 2) = 1 / 6
                weights(1) = 1 / 3
                weights(2) = weights(1)
                weights(3) = weights(1)
            Case 7
                ' Seven points: three built from one pair of constants by swapping coordinates,
                ' three more from a second pair, and the centroid. The weights 3 *
                ' 0.125939180544827 + 3 * 0.132394152788506 + 0.225 add to 1 within rounding.
                points(1, 1) = 0.797426985353087
                points(1, 2) = 0.101286507323456
                points(2, 1) = points(1, 2)
                points(2, 2) = points(1, 1)
                points(3, 1) = points(1, 2)
                points(3, 2) = points(1, 2)
                points(4, 1) = 0.4701420641051
                points(4, 2) = points(4, 1)
                points(5, 1) = 0.0597158717898
                points(5, 2) = points(4, 1)
                points(6, 1) = points(4, 1)
                points(6, 2) = points(5, 1)
                points(7, 1) = 1 / 3
                points(7, 2) = 1 / 3
                weights(1) = 0.125939180544827
                weights(2) = weights(1)
                weights(3) = weights(1)
                weights(4) = 0.132394152788506
                weights(5) = weights(4)
                weights(6) = weights(4)
                weights(7) = 0.225
        End Select
    End Sub

    ''' <summary>
    ''' Linear three-node shape functions: the first two equal the point's area coordinates and the
    ''' third is 1 minus both, so the three always add to 1. Derivatives are taken with respect to
    ''' those two coordinates.
    ''' </summary>
    Public Sub ComputeLinearShapeDerivatives(ByRef derivatives(,) As Double, ByRef shapeValues() As Double, ByRef points(,) As Double, ByRef pointIndex As Integer)
        shapeValues(1) = points(pointIndex, 1)
        shapeValues(2) = points(pointIndex, 2)
        shapeValues(3) = 1 - shapeValues(1) - shapeValues(2)

        ' These derivatives do not depend on the point, so every Gauss point of a three-node
        ' element sees the same Jacobian and the same B matrix.
        derivatives(1, 1) = 1
        derivatives(1, 2) = 0
        derivatives(1, 3) = -1
        derivatives(2, 1) = 0
        derivatives(2, 2) = 1
        derivatives(2, 3) = -1
    End Sub

    ''' <summary>
    ''' Six-node triangle shape functions in area coordinates l1, l2 and l3 = 1 - l1 - l2. Nodes 1
    ''' to 3 are corners, and nodes 4 to 6 lie between pairs 1-2, 2-3 and 3-1. Row 1 of derivatives
    ''' is with respect to l1 and row 2 with respect to l2.
    ''' </summary>
    Public Sub ComputeQuadraticShapeDerivatives(ByRef derivatives(,) As Double, ByRef shapeValues() As Double, ByRef points(,) As Double, ByRef pointIndex As Short)
        Dim l2, l3 As Double
        Dim l1 As Double = points(pointIndex, 1)

        l2 = points(pointIndex, 2)
        l3 = 1 - l1 - l2

        ' Corner values are (2l - 1) * l and midside values are 4 times a product of two
        ' coordinates. At the centroid each corner gets -1/9 and each midside 4/9, which together
        ' add to 1.
        shapeValues(1) = (2 * l1 - 1) * l1
        shapeValues(2) = (2 * l2 - 1) * l2
        shapeValues(3) = (2 * l3 - 1) * l3
        shapeValues(4) = 4 * l1 * l2
        shapeValues(5) = 4 * l2 * l3
        shapeValues(6) = 4 * l3 * l1

        ' Because l3 depends on both free coordinates, each l3 term picks up a factor -1 by the
        ' chain rule. For example dN3/dl1 = -(4 * l3 - 1), and dN6/dl1 = 4 * l3 - 4 * l1.
        derivatives(1, 1) = 4 * l1 - 1
        derivatives(1, 2) = 0
        derivatives(1, 3) = -(4 * l3 - 1)
        derivatives(1, 4) = 4 * l2
        derivatives(1, 5) = -4 * l2
        derivatives(1, 6) = 4 * (l3 - l1)
        derivatives(2, 1) = 0
        derivatives(2, 2) = 4 * l2 - 1
        derivatives(2, 3) = -(4 * l3 - 1)
        derivatives(2, 4) = 4 * l1
        derivatives(2, 5) = 4 * (l3 - l2)
        derivatives(2, 6) = -4 * l1
    End Sub

    ''' <summary>
    ''' Eight-node quadrilateral shape functions in xi and eta from -1 to 1. Nodes 1 to 4 are the
    ''' corners (-1,-1), (1,-1), (1,1) and (-1,1). Nodes 5 to 8 are midsides on eta = -1, xi = 1,
    ''' eta = 1 and xi = -1. Row 1 of derivatives is with respect to xi and row 2 with respect to
    ''' eta.
    ''' </summary>
    Public Sub ComputeSerendipityDerivatives(ByRef derivatives(,) As Double, ByRef shapeValues() As Double, ByRef points(,) As Double, ByRef pointIndex As Short)
        Dim eta, etaMinus, etaPlus, xiMinus, xiPlus As Double
        Dim xi As Double = points(pointIndex, 1)

        eta = points(pointIndex, 2)
        ' Each factor carries 0.25, so the multipliers below restore the usual scale: 4 * 0.25 *
        ' 0.25 = 0.25 for corners and 32 * 0.25^3 = 0.5 for midsides.
        etaMinus = 0.25 * (1 - eta)
        etaPlus = 0.25 * (1 + eta)
        xiMinus = 0.25 * (1 - xi)
        xiPlus = 0.25 * (1 + xi)

        ' Each corner function equals 1 at its own corner: for node 1 at xi = eta = -1 it is 4 *
        ' 0.5 * 0.5 * 1 = 1.
        shapeValues(1) = 4 * xiMinus * etaMinus * (-xi - eta - 1)
        shapeValues(2) = 4 * xiPlus * etaMinus * (xi - eta - 1)
        shapeValues(3) = 4 * xiPlus * etaPlus * (xi + eta - 1)
        shapeValues(4) = 4 * xiMinus * etaPlus * (-xi + eta - 1)
        ' Each midside function equals 1 at its own node: node 5 at (0,-1) gives 32 * 0.25 * 0.5 *
        ' 0.25 = 1.
        shapeValues(5) = 32 * xiMinus * etaMinus * xiPlus
        shapeValues(6) = 32 * xiPlus * etaMinus * etaPlus
        shapeValues(7) = 32 * xiMinus * etaPlus * xiPlus
        shapeValues(8) = 32 * xiMinus * etaMinus * etaPlus

        ' Derivatives follow from the products above; for corner 1, dN1/dxi = 0.25 * (1 - eta) *
        ' (2 * xi + eta).
        derivatives(1, 1) = etaMinus * (2 * xi + eta)
        derivatives(1, 2) = etaMinus * (2 * xi - eta)
        derivatives(1, 3) = etaPlus * (2 * xi + eta)
        derivatives(1, 4) = etaPlus * (2 * xi - eta)
        derivatives(1, 5) = -4 * etaMinus * xi
        derivatives(1, 6) = 8 * etaMinus * etaPlus
        derivatives(1, 7) = -4 * etaPlus * xi
        derivatives(1, 8) = -8 * etaMinus * etaPlus
        derivatives(2, 1) = xiMinus * (xi + 2 * eta)
        derivatives(2, 2) = xiPlus * (2 * eta - xi)
        derivatives(2, 3) = xiPlus * (xi + 2 * eta)
        derivatives(2, 4) = xiMinus * (2 * eta - xi)
        derivatives(2, 5) = -8 * xiMinus * xiPlus
        derivatives(2, 6) = -4 * xiPlus * eta
        derivatives(2, 7) = 8 * xiMinus * xiPlus
        derivatives(2, 8) = -4 * xiMinus * eta
    End Sub

    ''' <summary>
    ''' Computes result(j) = sum over i of matrix(i, j) * vector(i) for j = 1..cols, that is the
    ''' matrix transposed times the vector. With shape values as the vector and an n by 2 coordinate
    ''' table as the matrix, it interpolates x and y at a point.
    ''' </summary>
    Public Sub MultiplyMatrixVector(ByRef vector() As Double, ByRef matrix(,) As Double, ByRef rows As Short, ByRef cols As Short, ByRef result() As Double)
        Dim i, j As Short

        For j = 1 To cols
            result(j) = 0
            For i = 1 To rows
                result(j) = result(j) + matrix(i, j) * vector(i)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Zeroes entries 1..count only; index 0 and anything past count stay as they were.
    ''' </summary>
    Public Sub ClearVector(ByRef vector() As Double, ByRef count As Integer)
        Dim i As Integer

        For i = 1 To count
            vector(i) = 0
        Next
    End Sub

    ''' <summary>
    ''' Builds an element stiffness matrix by summing B-transpose * D * B over gaussCount points.
    ''' Each point is weighted by detJ, its quadrature weight, a radius factor and thickness.
    ''' elementKind picks the node count and shape routine, and materialModel picks D. nodeCoords
    ''' must hold x in column 1 and y in column 2 for each node. Unlike the other integrators, it
    ''' reads the element type from its argument rather than from SimulationState.
    ''' </summary>
    Public Sub ProcessElementMaterial(ByRef elementKind As Integer, ByRef gaussCount As Short, ByRef elementNumber As Integer, ByRef materialModel As Short, ByRef nodeCoords(,) As Double, ByRef young As Single, ByRef poisson As Single, ByRef thickness As Single, ByRef stiffness(,) As Double)
        Dim detJ As Double
        Dim strainCount, dofCount, nodeCount As Short
        Dim localDeriv(,), globalDeriv(,), elasticity(,) As Double
        Dim shapeValues() As Double
        Dim radiusFactor As Double
        Dim gaussWeights() As Double
        Dim strainMatrix(,), strainMatrixT(,), elasticityTimesB(,), localStiffness(,) As Double
        Dim factor As Double
        Dim jacobian(2, 2) As Double
        Dim invJacobian(2, 2) As Double
        Dim gp, dims As Short
        Dim gaussPoints(,) As Double

        ' There are two degrees of freedom per node: node n owns columns 2n - 1 and 2n of B and of
        ' the stiffness.
        Select Case elementKind
            Case 1
                ReDim localDeriv(2, 3)
                ReDim globalDeriv(2, 3)
                ReDim shapeValues(3)
                nodeCount = 3
                dofCount = 6
            Case 2
                ReDim localDeriv(2, 6)
                ReDim globalDeriv(2, 6)
                ReDim shapeValues(6)
                nodeCount = 6
                dofCount = 12
            Case 3
                ReDim localDeriv(2, 4)
                ReDim globalDeriv(2, 4)
                ReDim shapeValues(4)
                nodeCount = 4
                dofCount = 8
            Case 4
                ReDim localDeriv(2, 8)
                ReDim globalDeriv(2, 8)
                ReDim shapeValues(8)
                nodeCount = 8
                dofCount = 16
        End Select
        dims = 2

        ' Models 1 and 2 use three strain components and model 3 adds a fourth. ReDim leaves D
        ' zeroed, so any entry a builder does not set stays zero.
        Select Case materialModel
            Case 1
                strainCount = 3
                ReDim elasticity(strainCount, strainCount)
                BuildElasticityMatrixTriangle(elasticity, young, poisson)
            Case 2
                strainCount = 3
                ReDim elasticity(strainCount, strainCount)
                BuildElasticityMatrixQuad(elasticity, young, poisson)
            Case 3
                strainCount = 4
                ReDim elasticity(strainCount, strainCount)
                BuildElasticityMatrixAxisymmetric(elasticity, young, poisson)
        End Select

        ReDim gaussPoints(gaussCount, 2)
        ReDim gaussWeights(gaussCount)
        ReDim strainMatrix(strainCount, dofCount)
        ReDim strainMatrixT(dofCount, strainCount)
        ReDim elasticityTimesB(strainCount, dofCount)
        ReDim localStiffness(dofCount, dofCount)
        ' Only the dofCount by dofCount corner of the caller's matrix is cleared, so it must be at
        ' least that large; the point loop then accumulates into it.
        ZeroMatrixRange(stiffness, dofCount, dofCount)

        If elementKind = 1 Or elementKind = 2 Then
            SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        For gp = 1 To gaussCount
            Select Case elementKind
                Case 1
                    ComputeLinearShapeDerivatives(localDeriv, shapeValues, gaussPoints, gp)
                Case 2
                    ComputeQuadraticShapeDerivatives(localDeriv, shapeValues, gaussPoints, gp)
                Case 3
                    GaussTables.FillQuadShapeFunctions(localDeriv, shapeValues, gaussPoints, gp)
                Case 4
                    ComputeSerendipityDerivatives(localDeriv, shapeValues, gaussPoints, gp)
            End Select

            ' Jacobian J(r, c) = sum over nodes of dN/d(local r) times coordinate c. Example: a
            ' three-node element with nodes (1,0), (0,1), (0,0) gives J equal to the identity and
            ' detJ = 1.
            MultiplyMatrices(localDeriv, nodeCoords, jacobian, dims, nodeCount, dims)
            InvertMatrix2x2(jacobian, invJacobian, detJ)
            ' Multiplying by the inverse Jacobian turns local derivatives into derivatives with
            ' respect to x (row 1) and y (row 2).
            MultiplyMatrices(invJacobian, localDeriv, globalDeriv, dims, dims, nodeCount)
            ' B is cleared at each point because both fill routines write only nonzero entries;
            ' row 4, when present, stays zero unless ComputeLoadVector fills it.
            ZeroMatrixRange(strainMatrix, strainCount, dofCount)

            Select Case materialModel
                Case 1
                    TransposeStrainMatrix(strainMatrix, globalDeriv, nodeCount)
                    radiusFactor = 1
                Case 2
                    TransposeStrainMatrix(strainMatrix, globalDeriv, nodeCount)
                    radiusFactor = 1
                Case 3
                    ' Only when AnalysisStrategy = 1 does model 3 get the hoop row and the radius weighting.
                    ' Otherwise row 4 of B stays zero and the fourth component adds nothing.
                    If SimulationState.AnalysisStrategy = 1 Then
                        ComputeLoadVector(strainMatrix, globalDeriv, shapeValues, nodeCoords, radiusFactor, nodeCount)
                    Else
                        TransposeStrainMatrix(strainMatrix, globalDeriv, nodeCount)
                        radiusFactor = 1
                    End If
            End Select

            ' D * B is formed first, then B-transpose times that product, giving a dofCount square
            ' matrix that fully overwrites localStiffness at every point.
            MultiplyMatrices(elasticity, strainMatrix, elasticityTimesB, strainCount, strainCount, dofCount)
            TransposeMatrixCopy(strainMatrixT, strainMatrix, strainCount, dofCount)
            MultiplyMatrices(strainMatrixT, elasticityTimesB, localStiffness, dofCount, strainCount, dofCount)

            ' For triangle elements the point weights add to 1 while the reference triangle has
            ' area one half, hence the 0.5. With the identity-Jacobian example and one point,
            ' factor = 0.5 * 1 * 1 * 1 * thickness.
            If elementKind = 1 Or elementKind = 2 Then
                factor = 0.5 * detJ * gaussWeights(gp) * radiusFactor * thickness
            Else
                factor = detJ * gaussWeights(gp) * radiusFactor * thickness
            End If

            ' Scaling in place and then adding keeps the caller's stiffness as the running sum
            ' over points.
            ScaleMatrixEntries(localStiffness, factor, dofCount, dofCount)
            AddMatrices(stiffness, localStiffness, dofCount, dofCount)
        Next
    End Sub

    ''' <summary>
    ''' Builds a 3 by 3 D matrix in the plane-stress form, with factor E / (1 - nu^2). Example:
    ''' young = 1000 and poisson = 0.25 give D(1,1) = D(2,2) = 1066.67, D(1,2) = D(2,1) = 266.67 and
    ''' D(3,3) = 400. All nine entries are written.
    ''' </summary>
    Public Sub BuildElasticityMatrixTriangle(ByRef elasticity(,) As Double, ByRef young As Single, ByRef poisson As Single)
        Dim factor As Double

        factor = young / (1 - poisson ^ 2)
        elasticity(1, 1) = factor
        elasticity(2, 2) = factor
        elasticity(3, 3) = 0.5 * factor * (1 - poisson)
        elasticity(1, 2) = poisson * factor
        elasticity(2, 1) = poisson * factor
        elasticity(1, 3) = 0
        elasticity(3, 1) = 0
        elasticity(3, 2) = 0
        elasticity(2, 3) = 0
    End Sub

    ''' <summary>
    ''' Builds a 3 by 3 D matrix in the plane-strain form, with factor E / ((1 + nu)(1 - 2nu)).
    ''' Example: young = 1000 and poisson = 0.25 give factor 1600, D(1,1) = D(2,2) = 1200, D(1,2) =
    ''' 400 and D(3,3) = 400.
    ''' </summary>
    Public Sub BuildElasticityMatrixQuad(ByRef elasticity(,) As Double, ByRef young As Single, ByRef poisson As Single)
        Dim factor As Double
        Dim diagonal As Double = 1 - poisson

        factor = young / ((1 + poisson) * (1 - 2 * poisson))
        elasticity(1, 1) = diagonal * factor
        elasticity(2, 2) = diagonal * factor
        elasticity(3, 3) = 0.5 * factor * (1 - 2 * poisson)
        elasticity(1, 2) = poisson * factor
        elasticity(2, 1) = poisson * factor
        elasticity(1, 3) = 0
        elasticity(3, 1) = 0
        elasticity(2, 3) = 0
        elasticity(3, 2) = 0
    End Sub

    ''' <summary>
    ''' Builds a 4 by 4 D matrix whose rows and columns 1 to 3 match BuildElasticityMatrixQuad. The
    ''' fourth row and column hold (1 - nu) * factor on the diagonal and nu * factor coupling to
    ''' components 1 and 2, with no coupling to shear.
    ''' </summary>
    Public Sub BuildElasticityMatrixAxisymmetric(ByRef elasticity(,) As Double, ByRef young As Single, ByRef poisson As Single)
        Dim factor As Double
        Dim diagonal As Double = 1 - poisson

        ' When poisson is -1 or 0.5 the factor would divide by zero, so the matrix is left as
        ' passed. From ProcessElementMaterial that is the freshly zeroed array, which makes the
        ' element stiffness zero.
        If (1 + poisson) * (1 - 2 * poisson) = 0 Then Exit Sub

        factor = young / ((1 + poisson) * (1 - 2 * poisson))
        elasticity(1, 1) = diagonal * factor
        elasticity(2, 2) = diagonal * factor
        elasticity(3, 3) = 0.5 * factor * (1 - 2 * poisson)
        elasticity(4, 4) = diagonal * factor
        elasticity(1, 2) = poisson * factor
        elasticity(2, 1) = poisson * factor
        elasticity(1, 3) = 0
        elasticity(3, 1) = 0
        elasticity(1, 4) = poisson * factor
        elasticity(4, 1) = poisson * factor
        elasticity(2, 3) = 0
        elasticity(3, 2) = 0
        elasticity(2, 4) = poisson * factor
        elasticity(4, 2) = poisson * factor
        elasticity(4, 3) = 0
        elasticity(3, 4) = 0
    End Sub

    ''' <summary>
    ''' Clears rows 1..rows and columns 1..cols only; index 0 and any larger extent are untouched.
    ''' </summary>
    Public Sub ZeroMatrixRange(ByRef matrix(,) As Double, ByRef rows As Integer, ByRef cols As Integer)
        Dim row, col As Short

        For row = 1 To rows
            For col = 1 To cols
                matrix(row, col) = 0
            Next
        Next
    End Sub

    ''' <summary>
    ''' Computes result = matA * matB for a rows by inner times inner by cols product. Each result
    ''' entry in range is overwritten rather than added to, so callers need not clear result first;
    ''' with inner = 0 result is left untouched.
    ''' </summary>
    Public Sub MultiplyMatrices(ByRef matA(,) As Double, ByRef matB(,) As Double, ByRef result(,) As Double, ByRef rows As Integer, ByRef inner As Integer, ByRef cols As Integer)
        Dim col, row, k As Short
        Dim sum As Double

        For row = 1 To rows
            For col = 1 To cols
                sum = 0
                For k = 1 To inner
                    sum += matA(row, k) * matB(k, col)
                    ' The entry is written after every term, and only the value after the last
                    ' term remains.
                    result(row, col) = sum
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Inverts a 2 by 2 matrix as its adjugate divided by the determinant, and returns the
    ''' determinant through det, which every caller uses as detJ.
    ''' </summary>
    Public Sub InvertMatrix2x2(ByRef source(,) As Double, ByRef inverse(,) As Double, ByRef det As Double)
        Dim col, row As Short

        ' source and inverse must be different arrays: inverse(1,1) is written before source(1,1)
        ' is read two lines below, so passing one array twice would corrupt the result.
        det = source(1, 1) * source(2, 2) - source(1, 2) * source(2, 1)
        inverse(1, 1) = source(2, 2)
        inverse(1, 2) = -source(1, 2)
        inverse(2, 1) = -source(2, 1)
        inverse(2, 2) = source(1, 1)

        ' With det = 0 the Double division yields infinities or NaN rather than an exception, and
        ' these flow on into the derivatives.
        For row = 1 To 2
            For col = 1 To 2
                inverse(row, col) = inverse(row, col) / det
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes the nonzero entries of a B matrix from x and y derivatives. Row 1 holds dN/dx under
    ''' each node's x column, row 2 holds dN/dy under its y column, and row 3 holds both, crossed,
    ''' for shear. No other entries are touched, row 4 included, so callers clear B first.
    ''' </summary>
    Public Sub TransposeStrainMatrix(ByRef strainMatrix(,) As Double, ByRef derivatives(,) As Double, ByRef nodeCount As Integer)
        Dim node, col2, col1 As Short
        Dim dx, dy As Double

        For node = 1 To nodeCount
            ' Node 3, for example, maps to columns 5 (x) and 6 (y).
            col2 = CShort(2 * node)
            col1 = CShort(col2 - 1)
            dx = derivatives(1, node)
            strainMatrix(1, col1) = dx
            strainMatrix(3, col2) = dx
            dy = derivatives(2, node)
            strainMatrix(2, col2) = dy
            strainMatrix(3, col1) = dy
        Next
    End Sub

    ''' <summary>
    ''' Fills rows 1 to 3 like TransposeStrainMatrix, plus row 4 = N / r under each x column. It
    ''' returns r, the x coordinate interpolated at the point, through radius, and
    ''' ProcessElementMaterial uses that r in the integration weight.
    ''' </summary>
    Public Sub ComputeLoadVector(ByRef strainMatrix(,) As Double, ByRef derivatives(,) As Double, ByRef shapeValues() As Double, ByRef nodeCoords(,) As Double, ByRef radius As Double, ByRef nodeCount As Integer)
        Dim node As Short
        Dim n, col2, col1 As Short
        Dim dx, dy As Double

        ' r is the sum of N times column 1 of nodeCoords; with shape values of 1/3 and node x
        ' values 1, 2 and 3 it is 2. A point at r = 0 makes the division below give infinities or
        ' NaN.
        radius = 0
        For node = 1 To nodeCount
            radius = radius + shapeValues(node) * nodeCoords(node, 1)
        Next

        For n = 1 To nodeCount
            col2 = CShort(2 * n)
            col1 = CShort(col2 - 1)
            dx = derivatives(1, n)
            strainMatrix(1, col1) = dx
            strainMatrix(3, col2) = dx
            dy = derivatives(2, n)
            strainMatrix(2, col2) = dy
            strainMatrix(3, col1) = dy
            ' Only the x column of row 4 is set; y columns stay at the zero left by the caller's
            ' clearing.
            strainMatrix(4, col1) = shapeValues(n) / radius
        Next
    End Sub

    ''' <summary>
    ''' Writes target(col, row) = source(row, col) with rows and cols giving the source extent, so
    ''' target must be at least cols by rows.
    ''' </summary>
    Public Sub TransposeMatrixCopy(ByRef target(,) As Double, ByRef source(,) As Double, ByRef rows As Integer, ByRef cols As Integer)
        Dim row, col As Short

        For row = 1 To rows
            For col = 1 To cols
                target(col, row) = source(row, col)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Multiplies rows 1..rows and columns 1..cols in place by factor.
    ''' </summary>
    Public Sub ScaleMatrixEntries(ByRef matrix(,) As Double, ByRef factor As Double, ByRef rows As Integer, ByRef cols As Integer)
        Dim row, col As Short

        For row = 1 To rows
            For col = 1 To cols
                matrix(row, col) = matrix(row, col) * factor
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds source into target entry by entry over the same range, leaving the sum in target.
    ''' </summary>
    Public Sub AddMatrices(ByRef target(,) As Double, ByRef source(,) As Double, ByRef rows As Integer, ByRef cols As Integer)
        Dim row, col As Short

        For row = 1 To rows
            For col = 1 To cols
                target(row, col) = target(row, col) + source(row, col)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Integrates each shape function over one element into loads, using geometry from nodeCoords
    ''' and the element type from SimulationState. Even entries (y degrees of freedom) get the
    ''' integral of N, scaled in the seismic case. Odd entries get a horizontal part only in that
    ''' case. Entries 1..dofCount are overwritten.
    ''' </summary>
    Public Sub IntegrateStiffnessMatrix(ByRef gaussCount As Integer, ByRef nodeCoords(,) As Double, ByRef loads() As Double, ByRef stage As Integer)
        Dim dims, nodeCount As Short
        Dim detJ As Double
        Dim localDeriv(,) As Double
        Dim shapeValues() As Double
        Dim dofCount As Short
        Dim nodeIndex, i, j As Short
        Dim factor As Double
        Dim jacobian(2, 2) As Double
        Dim invJacobian(2, 2) As Double
        Dim gaussPoints(gaussCount, 2) As Double
        Dim gaussWeights(gaussCount) As Double

        dims = 2
        Select Case SimulationState.ElementType
            Case 1
                ReDim localDeriv(2, 3)
                ReDim shapeValues(3)
                nodeCount = 3
                dofCount = 6
            Case 2
                ReDim localDeriv(2, 6)
                ReDim shapeValues(6)
                nodeCount = 6
                dofCount = 12
            Case 3
                ReDim localDeriv(2, 4)
                ReDim shapeValues(4)
                nodeCount = 4
                dofCount = 8
            Case 4
                ReDim localDeriv(2, 8)
                ReDim shapeValues(8)
                nodeCount = 8
                dofCount = 16
        End Select

        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        ' loads is cleared first so the point loop can accumulate; only the first dofCount entries
        ' are touched.
        For i = 1 To dofCount
            loads(i) = 0
        Next

        For i = 1 To gaussCount
            Select Case SimulationState.ElementType
                Case 1
                    ComputeLinearShapeDerivatives(localDeriv, shapeValues, gaussPoints, i)
                Case 2
                    ComputeQuadraticShapeDerivatives(localDeriv, shapeValues, gaussPoints, i)
                Case 3
                    GaussTables.FillQuadShapeFunctions(localDeriv, shapeValues, gaussPoints, i)
                Case 4
                    ComputeSerendipityDerivatives(localDeriv, shapeValues, gaussPoints, i)
            End Select

            ' InvertMatrix2x2 is called for the determinant it returns; only detJ enters the loads
            ' below.
            MultiplyMatrices(localDeriv, nodeCoords, jacobian, dims, nodeCount, dims)
            InvertMatrix2x2(jacobian, invJacobian, detJ)

            ' Example: a three-node element with detJ = 1 on the one-point rule gives factor 0.5,
            ' so each y entry receives 1/3 * 0.5, a third of the element area.
            If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
                factor = 0.5 * detJ * gaussWeights(i)
            Else
                factor = detJ * gaussWeights(i)
            End If

            ' Entry j = 2n belongs to node n = j / 2, which is exact because j is even.
            For j = 2 To dofCount Step 2
                ' For the stage whose action matches table entry 24121, vertical load is scaled by
                ' (1 - ResultBuffers.PseudoVerticalAccelerationFactor). Horizontal entries also receive
                ' -ResultBuffers.PseudoHorizontalAccelerationFactor times the same integral. Other stages get only the plain
                ' vertical load.
                If ModelData.StagedConstructionSeismic(stage).Action = StringTable.a(24121) Then
                    loads(j) = loads(j) + shapeValues(CInt(j / 2)) * factor * (1 - ResultBuffers.PseudoVerticalAccelerationFactor)
                Else
                    loads(j) = loads(j) + shapeValues(CInt(j / 2)) * factor
                End If
            Next

            ' The stage test is repeated here so horizontal terms are added only for the matching
            ' stage.
            If ModelData.StagedConstructionSeismic(stage).Action = StringTable.a(24121) Then
                For j = 1 To dofCount Step 2
                    ' For odd j, j / 2 + 0.5 is exactly the node number: j = 5 gives node 3.
                    nodeIndex = CShort(j / 2 + 0.5)
                    loads(j) = loads(j) + shapeValues(nodeIndex) * factor * -ResultBuffers.PseudoHorizontalAccelerationFactor
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Integrates B-transpose times an interpolated pressure over one element. At each point p =
    ''' sum of N * pressures(k) is placed in components 1, 2 and 4, multiplied with B and weighted.
    ''' Row 4 of B stays zero here, so each node's x entry gets p * dN/dx and its y entry p * dN/dy.
    ''' residuals(1..dofCount) ends equal to the integral.
    ''' </summary>
    Public Sub IntegrateElementResiduals(ByRef gaussCount As Short, ByRef nodeCoords(,) As Double, ByRef pressures() As Double, ByRef residuals() As Double)
        Dim k As Short
        Dim nodeCount As Short
        Dim detJ As Double
        Dim localDeriv(,), globalDeriv(,) As Double
        Dim shapeValues() As Double
        Dim dofCount As Short
        Dim radiusFactor As Short
        Dim pressureStrain(,) As Double
        Dim accumulated() As Double
        Dim pressureRow(,) As Double
        Dim i, j, dims, strainCount As Short
        Dim jacobian(2, 2) As Double
        Dim invJacobian(2, 2) As Double
        Dim factor As Double
        Dim gaussPoints(gaussCount, 2) As Double
        Dim gaussWeights(gaussCount) As Double
        Dim strainMatrix(,) As Double

        dims = 2
        strainCount = 4

        Select Case SimulationState.ElementType
            Case 1
                ReDim localDeriv(2, 3)
                ReDim globalDeriv(2, 3)
                ReDim shapeValues(3)
                nodeCount = 3
                dofCount = 6
            Case 2
                ReDim localDeriv(2, 6)
                ReDim globalDeriv(2, 6)
                ReDim shapeValues(6)
                nodeCount = 6
                dofCount = 12
            Case 3
                ReDim localDeriv(2, 4)
                ReDim globalDeriv(2, 4)
                ReDim shapeValues(4)
                nodeCount = 4
                dofCount = 8
            Case 4
                ReDim localDeriv(2, 8)
                ReDim globalDeriv(2, 8)
                ReDim shapeValues(8)
                nodeCount = 8
                dofCount = 16
        End Select

        ' B gets four rows to match the 1 by 4 pressure row, though only rows 1 to 3 are ever
        ' filled.
        ReDim strainMatrix(strainCount, dofCount)
        ReDim pressureRow(1, strainCount)
        ReDim pressureStrain(1, dofCount)
        ReDim accumulated(dofCount)

        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        ' residuals is zeroed first, so the final add leaves it equal to the integral rather than
        ' adding to earlier contents.
        For i = 1 To dofCount
            residuals(i) = 0
            pressureStrain(1, i) = 0
            accumulated(i) = 0
        Next

        For i = 1 To gaussCount
            ' pressureRow accumulates over the nodes below, so it must restart from zero at each
            ' point.
            For j = 1 To strainCount
                pressureRow(1, j) = 0
            Next

            Select Case SimulationState.ElementType
                Case 1
                    ComputeLinearShapeDerivatives(localDeriv, shapeValues, gaussPoints, i)
                Case 2
                    ComputeQuadraticShapeDerivatives(localDeriv, shapeValues, gaussPoints, i)
                Case 3
                    GaussTables.FillQuadShapeFunctions(localDeriv, shapeValues, gaussPoints, i)
                Case 4
                    ComputeSerendipityDerivatives(localDeriv, shapeValues, gaussPoints, i)
            End Select

            MultiplyMatrices(localDeriv, nodeCoords, jacobian, dims, nodeCount, dims)
            InvertMatrix2x2(jacobian, invJacobian, detJ)
            MultiplyMatrices(invJacobian, localDeriv, globalDeriv, dims, dims, nodeCount)
            ZeroMatrixRange(strainMatrix, strainCount, dofCount)
            TransposeStrainMatrix(strainMatrix, globalDeriv, nodeCount)
            ' radiusFactor is fixed at 1, so no radius weighting enters this integral.
            radiusFactor = 1

            ' Example: nodes (1,0), (0,1), (0,0), one point and pressures all 10 give p = 10 and
            ' factor 0.5. The x entries become 5, 0 and -5, which add to zero as the x derivatives
            ' do.
            For k = 1 To nodeCount
                pressureRow(1, 1) = pressureRow(1, 1) + shapeValues(k) * pressures(k)
                pressureRow(1, 2) = pressureRow(1, 2) + shapeValues(k) * pressures(k)
                pressureRow(1, 4) = pressureRow(1, 4) + shapeValues(k) * pressures(k)
            Next

            ' A 1 by 4 row times the 4 by dofCount B gives a 1 by dofCount row; component 3 is
            ' zero, so the shear row of B adds nothing.
            MultiplyMatrices(pressureRow, strainMatrix, pressureStrain, 1, strainCount, dofCount)

            If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
                factor = 0.5 * detJ * gaussWeights(i) * radiusFactor
            Else
                factor = detJ * gaussWeights(i) * radiusFactor
            End If

            ' Weighted contributions are summed in accumulated, which was cleared once before the
            ' point loop.
            For k = 1 To dofCount
                accumulated(k) = accumulated(k) + pressureStrain(1, k) * factor
            Next
        Next

        For k = 1 To dofCount
            residuals(k) = residuals(k) + accumulated(k)
        Next
    End Sub

    ''' <summary>
    ''' Interpolates one element's nodal values at each Gauss point and adds the result into
    ''' gaussValues(row, gp). Nothing is cleared, so the sums land on top of whatever that row
    ''' already holds. The element type comes from SimulationState, and gaussCount must match the
    ''' rule filled below.
    ''' </summary>
    Public Sub AssembleBodyLoads(ByRef gaussCount As Short, ByRef nodalValues() As Double, ByRef gaussValues(,) As Double, ByRef row As Integer)
        Dim nodeCount As Short
        Dim localDeriv(,) As Double
        Dim shapeValues(), gaussWeights() As Double
        Dim gp, node As Short
        Dim gaussPoints(gaussCount, 2) As Double

        ReDim gaussWeights(gaussCount)

        Select Case SimulationState.ElementType
            Case 1
                ReDim localDeriv(2, 3)
                ReDim shapeValues(3)
                nodeCount = 3
            Case 2
                ReDim localDeriv(2, 6)
                ReDim shapeValues(6)
                nodeCount = 6
            Case 4
                ReDim localDeriv(2, 8)
                ReDim shapeValues(8)
                nodeCount = 8
            Case 3
                ReDim localDeriv(2, 4)
                ReDim shapeValues(4)
                nodeCount = 4
        End Select

        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        For gp = 1 To gaussCount
            Select Case SimulationState.ElementType
                Case 1
                    ComputeLinearShapeDerivatives(localDeriv, shapeValues, gaussPoints, gp)
                Case 2
                    ComputeQuadraticShapeDerivatives(localDeriv, shapeValues, gaussPoints, gp)
                Case 3
                    GaussTables.FillQuadShapeFunctions(localDeriv, shapeValues, gaussPoints, gp)
                Case 4
                    ComputeSerendipityDerivatives(localDeriv, shapeValues, gaussPoints, gp)
            End Select

            ' For types 1, 2 and 4, whose shape values add to 1, uniform nodal values of 5 add
            ' exactly 5 at each point.
            For node = 1 To nodeCount
                gaussValues(row, gp) = gaussValues(row, gp) + shapeValues(node) * nodalValues(node)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns through maxHeight the largest node y among elements whose region in the given stage
    ''' matches table entry 24125. The running maximum is a Single starting at 0, so the result is
    ''' never below 0. With no matching element, or only negative y values, it is 0, and stored
    ''' values carry Single rounding.
    ''' </summary>
    Public Sub ComputeMaxRegionHeight(ByRef maxHeight As Double, ByRef stage As Short)
        Dim elem As Integer
        Dim highest As Single = 0
        Dim y7, y5, y3, y1, y2, y4, y6, y8 As Double

        ' Scans elements 1..SimulationState.NumberOfElements.
        For elem = 1 To SimulationState.NumberOfElements
            If ModelData.StagedTypes(stage).Region(ModelData.ElementTypes(elem).RegionType) = StringTable.a(24125) Then
                ' Each case reads exactly the element's 3, 6, 4 or 8 nodes; an ElementType outside
                ' 1..4 contributes nothing.
                Select Case SimulationState.ElementType
                    Case 1
                        y1 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(1)).Y
                        If y1 > highest Then highest = CSng(y1)
                        y2 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(2)).Y
                        If y2 > highest Then highest = CSng(y2)
                        y3 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(3)).Y
                        If y3 > highest Then highest = CSng(y3)
                    Case 2
                        y1 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(1)).Y
                        If y1 > highest Then highest = CSng(y1)
                        y2 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(2)).Y
                        If y2 > highest Then highest = CSng(y2)
                        y3 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(3)).Y
                        If y3 > highest Then highest = CSng(y3)
                        y4 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(4)).Y
                        If y4 > highest Then highest = CSng(y4)
                        y5 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(5)).Y
                        If y5 > highest Then highest = CSng(y5)
                        y6 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(6)).Y
                        If y6 > highest Then highest = CSng(y6)
                    Case 3
                        y1 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(1)).Y
                        If y1 > highest Then highest = CSng(y1)
                        y2 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(2)).Y
                        If y2 > highest Then highest = CSng(y2)
                        y3 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(3)).Y
                        If y3 > highest Then highest = CSng(y3)
                        y4 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(4)).Y
                        If y4 > highest Then highest = CSng(y4)
                    Case 4
                        y1 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(1)).Y
                        If y1 > highest Then highest = CSng(y1)
                        y2 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(2)).Y
                        If y2 > highest Then highest = CSng(y2)
                        y3 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(3)).Y
                        If y3 > highest Then highest = CSng(y3)
                        y4 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(4)).Y
                        If y4 > highest Then highest = CSng(y4)
                        y5 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(5)).Y
                        If y5 > highest Then highest = CSng(y5)
                        y6 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(6)).Y
                        If y6 > highest Then highest = CSng(y6)
                        y7 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(7)).Y
                        If y7 > highest Then highest = CSng(y7)
                        y8 = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(8)).Y
                        If y8 > highest Then highest = CSng(y8)
                End Select
            End If
        Next

        maxHeight = highest
    End Sub

    ''' <summary>
    ''' Copies entries 1..count; index 0 is not copied.
    ''' </summary>
    Public Sub CopyVectorRange(ByRef source() As Double, ByRef target() As Double, ByRef count As Integer)
        Dim i As Integer

        For i = 1 To count
            target(i) = source(i)
        Next
    End Sub

    ''' <summary>
    ''' Adds first and second entry by entry into result, but stops at the first index where second
    ''' is NaN. That entry and all later ones in result keep their previous values. NaN in first is
    ''' not tested and passes into the sum. Example: second = (1, NaN, 2) writes only result(1).
    ''' </summary>
    Public Sub SumVectorsSkipNaN(ByRef first() As Double, ByRef second() As Double, ByRef result() As Double, ByRef count As Integer)
        Dim i As Integer

        For i = 1 To count
            If Double.IsNaN(second(i)) Then Exit For
            result(i) = first(i) + second(i)
        Next
    End Sub

    ''' <summary>
    ''' Performs the same geostatic setup as AssembleElementMatrices for every stage from 1 to the
    ''' upper bound of ModelData.StagedTypes, using stage as a fourth index of stress and strain.
    ''' Each stage's own region table is consulted and matched against table entry 24094 rather than
    ''' 23993. Stage 0 is skipped.
    ''' </summary>
    Public Sub AssembleElementMatrices3D(ByRef stress(,,,) As Double, ByRef strain(,,,) As Double, ByRef gaussCount As Short, ByRef elementCount As Integer)
        Dim nodeCount As Short
        Dim shapeValues() As Double
        Dim nodeCoords(,) As Double
        Dim elem As Integer
        Dim dims, gp, node As Short
        Dim derivatives(,) As Double
        Dim gaussPoints(gaussCount, 2) As Double
        Dim gaussWeights(gaussCount) As Double
        Dim pointCoords(2) As Double
        Dim stage As Short

        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            SetQuadratureRule(gaussPoints, gaussWeights, gaussCount)
        Else
            GaussTables.FillGaussRule(gaussPoints, gaussWeights, gaussCount)
        End If

        ' stress and strain must have a fourth dimension reaching the upper bound of
        ' ModelData.StagedTypes.
        For stage = 1 To UBound(ModelData.StagedTypes, 1)
            For elem = 1 To elementCount
                For gp = 1 To gaussCount
                    ' As above, And binds before Or, so GeoStaticStress is tested only together with AnalysisStrategy
                    ' = 1.
                    If SimulationState.AnalysisStrategy = 3 Or SimulationState.AnalysisStrategy = 2 Or SimulationState.AnalysisStrategy = 1 And SimulationState.GeoStaticStress = 1 Then
                        stress(1, elem, gp, stage) = 0
                        stress(2, elem, gp, stage) = 0
                        stress(3, elem, gp, stage) = 0
                        stress(4, elem, gp, stage) = 0
                        strain(1, elem, gp, stage) = 0
                        strain(2, elem, gp, stage) = 0
                        strain(3, elem, gp, stage) = 0
                        strain(4, elem, gp, stage) = 0
                    End If

                    If SimulationState.GeoStaticStress = 2 And (SimulationState.AnalysisStrategy = 3 Or SimulationState.AnalysisStrategy = 2 Or SimulationState.AnalysisStrategy = 1 Or SimulationState.AnalysisStrategy = 6) Then
                        stress(1, elem, gp, stage) = 0
                        stress(2, elem, gp, stage) = 0
                        stress(3, elem, gp, stage) = 0
                        stress(4, elem, gp, stage) = 0
                        strain(1, elem, gp, stage) = 0
                        strain(2, elem, gp, stage) = 0
                        strain(3, elem, gp, stage) = 0
                        strain(4, elem, gp, stage) = 0

                        ' Each stage's region table decides separately, so one element can be
                        ' stressed in some stages and left at zero in others.
                        If ModelData.StagedTypes(stage).Region(ModelData.ElementTypes(elem).RegionType) = StringTable.a(24094) Then
                            dims = 2
                            Select Case SimulationState.ElementType
                                Case 1
                                    nodeCount = 3
                                    ReDim shapeValues(3)
                                    ReDim derivatives(2, 3)
                                    ComputeLinearShapeDerivatives(derivatives, shapeValues, gaussPoints, gp)
                                    ReDim nodeCoords(3, 2)
                                Case 2
                                    nodeCount = 6
                                    ReDim derivatives(2, 6)
                                    ReDim shapeValues(6)
                                    ComputeQuadraticShapeDerivatives(derivatives, shapeValues, gaussPoints, gp)
                                    ReDim nodeCoords(6, 2)
                                Case 3
                                    nodeCount = 4
                                    ReDim derivatives(2, 4)
                                    ReDim shapeValues(4)
                                    GaussTables.FillQuadShapeFunctions(derivatives, shapeValues, gaussPoints, gp)
                                    ReDim nodeCoords(4, 2)
                                Case 4
                                    nodeCount = 8
                                    ReDim derivatives(2, 8)
                                    ReDim shapeValues(8)
                                    ComputeSerendipityDerivatives(derivatives, shapeValues, gaussPoints, gp)
                                    ReDim nodeCoords(8, 2)
                            End Select

                            For node = 1 To nodeCount
                                nodeCoords(node, 1) = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(node)).x
                                nodeCoords(node, 2) = ModelData.NodeTypes(ModelData.ElementTypes(elem).Nodes(node)).Y
                            Next

                            MultiplyMatrixVector(shapeValues, nodeCoords, nodeCount, dims, pointCoords)

                            ' Same formula as the single-stage routine: (y - Ratio) * Density
                            ' vertically, and that times K0 horizontally.
                            stress(2, elem, gp, stage) = (pointCoords(2) - SimulationState.Ratio) * ModelData.MaterialTypes(ModelData.ElementTypes(elem).MaterialType).Density
                            stress(1, elem, gp, stage) = (pointCoords(2) - SimulationState.Ratio) * ModelData.MaterialTypes(ModelData.ElementTypes(elem).MaterialType).Density * ModelData.MaterialTypes(ModelData.ElementTypes(elem).MaterialType).K0
                            stress(4, elem, gp, stage) = stress(1, elem, gp, stage)
                            stress(3, elem, gp, stage) = 0
                        End If
                    End If
                Next
            Next
        Next
    End Sub

End Module
