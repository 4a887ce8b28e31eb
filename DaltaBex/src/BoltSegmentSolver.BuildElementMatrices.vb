' Interpolates nodal values of the plane mesh to both end points of each bolt segment and hands
' the results on, one segment at a time. For the element named by Segments(seg).PlaneElem, the
' code turns each end point's x and y into the element's natural coordinates, evaluates the shape
' functions there, and lays them into a matrix with one row per end point and direction.
' SimulationState.ElementType picks one of four element kinds: triangles with three or six nodes,
' or quadrilaterals with four or eight. That one matrix is applied through MultiplyAccumulate to
' two nodal vectors, one built from ModelData.Displacements1 and one from the displacements
' argument, and both results go to UpdateBoltLoads or ComputeBoltReactions. Apart from the
' arguments, every input comes from the module-level Segments, ModelData and SimulationState, so
' these must be filled before the call.
Imports System.Math
Partial Module BoltSegmentSolver
    ''' <summary>
    ''' Locates each segment's two endpoints inside its plane element, builds that element's shape
    ''' functions at both points, and interpolates two Displacements1 values and two displacements per
    ''' node to each point. mode = 1 sends the results to UpdateBoltLoads; any other mode sends them
    ''' to ComputeBoltReactions. reactions is handed on unchanged, as Nothing when the caller omits
    ''' it.
    ''' </summary>
    Public Sub BuildElementMatrices(ByRef stage As Integer, ByRef displacements() As Double, ByRef results(,) As Double, ByRef mode As Integer, Optional ByRef reactions(,) As Double = Nothing)
        ' seg walks the segment indices. subIndex is set to 1 for every segment, is never changed
        ' here, and is passed on to the callees as it stands.
        Dim seg As Short
        Dim subIndex As Short

        Dim row As Short
        Dim col As Short

        Dim segmentCount As Short
        ' shapeMatrix has four rows: x at end point 1, y at end point 1, x at end point 2, y at
        ' end point 2. Node k's x entry sits in column 2k-1 and its y entry in column 2k, so the
        ' column count is twice the node count. Index 0 of every array here is allocated but never
        ' used.
        Dim shapeMatrix(,) As Double
        Dim pointValues(,) As Double

        ' pointDisp, like pointValues, is a 4 by 1 result in shapeMatrix's row order. nodalValues
        ' and nodalDisp are column vectors holding two entries per node, in the same order as
        ' shapeMatrix's columns.
        Dim pointDisp(,) As Double
        Dim nodalValues(,) As Double
        Dim nodalDisp(,) As Double

        ' Row 1 of shapeValues holds the shape functions at end point 1 and row 2 holds them at
        ' end point 2, with one column per element node.
        Dim shapeValues(,) As Double

        ' For triangles, xi and eta are the weights of nodes 1 and 2, and they fall between 0 and
        ' 1 inside the element. For quadrilaterals they are the natural coordinates, running from
        ' -1 to 1 across the element.
        Dim xi1 As Double
        Dim eta1 As Double
        Dim xi2 As Double
        Dim eta2 As Double

        Dim xs() As Double
        Dim ys() As Double

        ' quadA, quadB and quadC are the coefficients of the quadratic in eta that a
        ' quadrilateral's inverse mapping reduces to.
        Dim quadA As Double
        Dim quadB As Double
        Dim quadC As Double

        ' These hold four times the bilinear mapping's coefficients, so that 4x = xSum + xi*xXi +
        ' eta*xEta + xi*eta*xCross, and the same with y.
        Dim xSum As Double
        Dim xEta As Double
        Dim xXi As Double
        Dim xCross As Double

        Dim ySum As Double
        Dim yEta As Double
        Dim yXi As Double
        Dim yCross As Double

        Dim root1 As Double
        Dim root2 As Double

        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double

        ' offset is stored as a Short and rebuilt inside each Case from stage.
        Dim offset As Short
        ' These only carry sizes into MultiplyAccumulate and are reset before each call.
        Dim dimA As Integer, dimB As Integer
        Dim dimC As Integer
        ' The loop runs from 1 to UBound, so Segments(0) is never visited. An upper bound above
        ' 32767 overflows CShort and throws, and a Segments array holding only element 0 makes the
        ' loop run zero times.
        segmentCount = CShort(UBound(Segments))
        For seg = 1 To segmentCount
            ' Reset on every pass, so each call further down receives 1 as subIndex.
            subIndex = 1

            ' ElementType is read afresh for each segment. A value other than 1 to 4 matches no
            ' Case, so that segment is skipped silently and neither callee runs.
            Select Case SimulationState.ElementType
                ' Three-node linear triangle. ReDim without Preserve allocates new zero-filled
                ' arrays, so no values carry over from the previous segment.
                Case 1
                    ReDim shapeMatrix(4, 6)
                    ReDim pointValues(4, 1)
                    ReDim pointDisp(4, 1)
                    ReDim nodalValues(6, 1)

                    ReDim nodalDisp(6, 1)

                    ReDim shapeValues(2, 3)
                    ReDim xs(3)
                    ReDim ys(3)
                    ' Only the node coordinates are read here; the node numbers from
                    ' ElementTypes(...).Nodes index NodeTypes directly.
                    xs(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).x
                    ys(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Y
                    xs(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).x
                    ys(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Y
                    xs(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).x
                    ys(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Y
                    ' The segment's end points must be in the same x and y system as the node
                    ' coordinates, because they are compared against those nodes directly.
                    x1 = Segments(seg).X1
                    y1 = Segments(seg).Y1
                    x2 = Segments(seg).x2
                    y2 = Segments(seg).y2
                    ' This solves point = xi*P1 + eta*P2 + (1-xi-eta)*P3 by Cramer's rule. The
                    ' shared denominator is plus or minus twice the triangle's area, so collinear
                    ' nodes make it zero and the Double division gives infinity or NaN instead of
                    ' throwing. Example: nodes (1,0), (0,1), (0,0) and point (0.25,0.5) give
                    ' denominator -1, xi numerator -0.25 and eta numerator -0.5, so xi = 0.25 and
                    ' eta = 0.5.
                    xi1 = (-ys(2) * x1 + xs(3) * ys(2) + ys(3) * x1 + xs(2) * y1 - xs(2) * ys(3) - xs(3) * y1) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    eta1 = (ys(1) * x1 - xs(3) * ys(1) - ys(3) * x1 - xs(1) * y1 + xs(1) * ys(3) + xs(3) * y1) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    ' The three weights always sum to 1. A point outside the triangle gives a
                    ' negative weight, which extrapolates rather than fails.
                    shapeValues(1, 1) = xi1
                    shapeValues(1, 2) = eta1
                    shapeValues(1, 3) = 1 - xi1 - eta1
                    ' Row 1 places the weights in the odd, x columns, and row 2 places them in the
                    ' even, y columns. A point's x value then draws only on nodal x entries, and
                    ' its y value only on nodal y entries.
                    shapeMatrix(1, 1) = shapeValues(1, 1)
                    shapeMatrix(1, 2) = 0
                    shapeMatrix(1, 3) = shapeValues(1, 2)
                    shapeMatrix(1, 4) = 0
                    shapeMatrix(1, 5) = shapeValues(1, 3)
                    shapeMatrix(1, 6) = 0
                    shapeMatrix(2, 1) = 0
                    shapeMatrix(2, 2) = shapeValues(1, 1)
                    shapeMatrix(2, 3) = 0

                    shapeMatrix(2, 4) = shapeValues(1, 2)
                    shapeMatrix(2, 5) = 0
                    shapeMatrix(2, 6) = shapeValues(1, 3)
                    ' This is the same solve for the second end point, with the same denominator,
                    ' since the element has not changed.
                    xi2 = (-ys(2) * x2 + xs(3) * ys(2) + ys(3) * x2 + xs(2) * y2 - xs(2) * ys(3) - xs(3) * y2) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    eta2 = (ys(1) * x2 - xs(3) * ys(1) - ys(3) * x2 - xs(1) * y2 + xs(1) * ys(3) + xs(3) * y2) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    shapeValues(2, 1) = xi2

                    shapeValues(2, 2) = eta2
                    shapeValues(2, 3) = 1 - xi2 - eta2
                    ' Rows 3 and 4 repeat the layout of rows 1 and 2 for end point 2.
                    shapeMatrix(3, 1) = shapeValues(2, 1)
                    shapeMatrix(3, 2) = 0
                    shapeMatrix(3, 3) = shapeValues(2, 2)
                    shapeMatrix(3, 4) = 0
                    shapeMatrix(3, 5) = shapeValues(2, 3)
                    shapeMatrix(3, 6) = 0
                    shapeMatrix(4, 1) = 0
                    shapeMatrix(4, 2) = shapeValues(2, 1)
                    shapeMatrix(4, 3) = 0
                    shapeMatrix(4, 4) = shapeValues(2, 2)
                    shapeMatrix(4, 5) = 0

                    shapeMatrix(4, 6) = shapeValues(2, 3)
                    ' stage selects a pair of Displacements1 columns. Stage 1 reads columns 1 and 2, and
                    ' stage 3 reads columns 5 and 6. A stage above 16384 overflows the Short and
                    ' throws.
                    offset = CShort(2 * stage - 2)
                    ' Here the Displacements1 row is the node number plus one. Every Displacements1 value is
                    ' divided by 100, while the displacements below are used unscaled.
                    nodalValues(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1) + 1, 1 + offset)) / 100
                    nodalValues(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1) + 1, 2 + offset)) / 100
                    nodalValues(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2) + 1, 1 + offset)) / 100
                    nodalValues(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2) + 1, 2 + offset)) / 100
                    nodalValues(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3) + 1, 1 + offset)) / 100
                    nodalValues(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3) + 1, 2 + offset)) / 100
                    ' In displacements, node n's x entry is at 2n-1 and its y entry at 2n; for
                    ' example, node 5 reads entries 9 and 10. In all four cases this index uses
                    ' the node number itself, not Name.
                    nodalDisp(1, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1) - 1)

                    nodalDisp(2, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1))

                    nodalDisp(3, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2) - 1)
                    nodalDisp(4, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2))
                    nodalDisp(5, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3) - 1)
                    nodalDisp(6, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3))
                    ' The sizes 4, 6 and 1 match shapeMatrix's 4 rows and 6 columns and
                    ' nodalValues's single column. The result goes to pointValues in shapeMatrix's
                    ' row order.
                    dimA = 4
                    dimB = 6
                    dimC = 1
                    MultiplyAccumulate(shapeMatrix, nodalValues, dimA, dimB, dimC, pointValues)
                    ' Because the variables are passed in swapped order, this call receives the
                    ' same sizes 4, 6 and 1 in the same positions as the call above.
                    dimC = 4
                    dimB = 6
                    dimA = 1
                    MultiplyAccumulate(shapeMatrix, nodalDisp, dimC, dimB, dimA, pointDisp)

                    ' Only the non-1 branch passes reactions on, so reactions matters only when
                    ' mode is not 1.
                    If mode = 1 Then

                        UpdateBoltLoads(pointValues, stage, seg, subIndex, pointDisp, results)
                    Else

                        ComputeBoltReactions(pointValues, stage, seg, subIndex, pointDisp, results, reactions)
                    End If

                ' Six-node quadratic triangle. Judging by the shape functions, nodes 4, 5 and 6
                ' are the midside nodes between corners 1 and 2, 2 and 3, and 3 and 1.
                Case 2
                    ReDim shapeMatrix(4, 12)
                    ReDim pointValues(4, 1)
                    ReDim nodalValues(12, 1)
                    ReDim pointDisp(4, 1)
                    ReDim nodalDisp(12, 1)

                    ReDim shapeValues(2, 6)
                    ReDim xs(3)
                    ReDim ys(3)
                    xs(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).x
                    ys(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Y
                    xs(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).x
                    ys(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Y
                    xs(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).x
                    ys(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Y
                    x1 = Segments(seg).X1
                    y1 = Segments(seg).Y1
                    x2 = Segments(seg).x2
                    y2 = Segments(seg).y2
                    ' xi and eta come from corners 1 to 3 alone, using the same linear solve as
                    ' the three-node case. The midside node coordinates are never read, so the
                    ' mapping treats the element as straight-sided.
                    xi1 = (-ys(2) * x1 + xs(3) * ys(2) + ys(3) * x1 + xs(2) * y1 - xs(2) * ys(3) - xs(3) * y1) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    eta1 = (ys(1) * x1 - xs(3) * ys(1) - ys(3) * x1 - xs(1) * y1 + xs(1) * ys(3) + xs(3) * y1) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    ' These are the quadratic shape functions in the weights xi, eta and 1-xi-eta.
                    ' At node 1 (xi=1, eta=0), N1 is 1 and the rest are 0. At the midpoint of edge
                    ' 1-2 (xi=eta=0.5), N4 = 4*0.25 = 1 and the rest are 0.
                    shapeValues(1, 1) = xi1 * (2 * xi1 - 1)
                    shapeValues(1, 2) = eta1 * (2 * eta1 - 1)
                    shapeValues(1, 3) = (1 - xi1 - eta1) * (2 * (1 - xi1 - eta1) - 1)

                    shapeValues(1, 4) = 4 * xi1 * eta1

                    shapeValues(1, 5) = 4 * eta1 * (1 - xi1 - eta1)
                    shapeValues(1, 6) = 4 * (1 - xi1 - eta1) * xi1
                    ' The layout is the same as in the linear case, but spread over 12 columns,
                    ' two for each of the six nodes.
                    shapeMatrix(1, 1) = shapeValues(1, 1)
                    shapeMatrix(1, 2) = 0
                    shapeMatrix(1, 3) = shapeValues(1, 2)
                    shapeMatrix(1, 4) = 0
                    shapeMatrix(1, 5) = shapeValues(1, 3)
                    shapeMatrix(1, 6) = 0
                    shapeMatrix(1, 7) = shapeValues(1, 4)
                    shapeMatrix(1, 8) = 0
                    shapeMatrix(1, 9) = shapeValues(1, 5)
                    shapeMatrix(1, 10) = 0
                    shapeMatrix(1, 11) = shapeValues(1, 6)
                    shapeMatrix(1, 12) = 0
                    shapeMatrix(2, 1) = 0
                    shapeMatrix(2, 2) = shapeValues(1, 1)
                    shapeMatrix(2, 3) = 0
                    shapeMatrix(2, 4) = shapeValues(1, 2)
                    shapeMatrix(2, 5) = 0
                    shapeMatrix(2, 6) = shapeValues(1, 3)
                    shapeMatrix(2, 7) = 0

                    shapeMatrix(2, 8) = shapeValues(1, 4)
                    shapeMatrix(2, 9) = 0
                    shapeMatrix(2, 10) = shapeValues(1, 5)
                    shapeMatrix(2, 11) = 0
                    shapeMatrix(2, 12) = shapeValues(1, 6)
                    ' The second end point goes through the same corner-only solve, and its shape
                    ' functions fill rows 3 and 4 below.
                    xi2 = (-ys(2) * x2 + xs(3) * ys(2) + ys(3) * x2 + xs(2) * y2 - xs(2) * ys(3) - xs(3) * y2) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    eta2 = (ys(1) * x2 - xs(3) * ys(1) - ys(3) * x2 - xs(1) * y2 + xs(1) * ys(3) + xs(3) * y2) / (-xs(1) * ys(2) + xs(1) * ys(3) + xs(3) * ys(2) + xs(2) * ys(1) - xs(2) * ys(3) - xs(3) * ys(1))
                    shapeValues(2, 1) = xi2 * (2 * xi2 - 1)

                    shapeValues(2, 2) = eta2 * (2 * eta2 - 1)
                    shapeValues(2, 3) = (1 - xi2 - eta2) * (2 * (1 - xi2 - eta2) - 1)
                    shapeValues(2, 4) = 4 * xi2 * eta2
                    shapeValues(2, 5) = 4 * eta2 * (1 - xi2 - eta2)
                    shapeValues(2, 6) = 4 * (1 - xi2 - eta2) * xi2
                    shapeMatrix(3, 1) = shapeValues(2, 1)
                    shapeMatrix(3, 2) = 0
                    shapeMatrix(3, 3) = shapeValues(2, 2)
                    shapeMatrix(3, 4) = 0
                    shapeMatrix(3, 5) = shapeValues(2, 3)
                    shapeMatrix(3, 6) = 0
                    shapeMatrix(3, 7) = shapeValues(2, 4)
                    shapeMatrix(3, 8) = 0

                    shapeMatrix(3, 9) = shapeValues(2, 5)
                    shapeMatrix(3, 10) = 0
                    shapeMatrix(3, 11) = shapeValues(2, 6)
                    shapeMatrix(3, 12) = 0
                    shapeMatrix(4, 1) = 0
                    shapeMatrix(4, 2) = shapeValues(2, 1)
                    shapeMatrix(4, 3) = 0
                    shapeMatrix(4, 4) = shapeValues(2, 2)
                    shapeMatrix(4, 5) = 0
                    shapeMatrix(4, 6) = shapeValues(2, 3)
                    shapeMatrix(4, 7) = 0
                    shapeMatrix(4, 8) = shapeValues(2, 4)
                    shapeMatrix(4, 9) = 0
                    shapeMatrix(4, 10) = shapeValues(2, 5)
                    shapeMatrix(4, 11) = 0
                    shapeMatrix(4, 12) = shapeValues(2, 6)
                    offset = CShort(2 * stage - 2)
                    ' From this variant on, the Displacements1 row is the node's Name plus one rather
                    ' than its node number plus one.
                    nodalValues(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Name + 1, 1 + offset)) / 100
                    nodalValues(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Name + 1, 2 + offset)) / 100
                    nodalValues(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Name + 1, 1 + offset)) / 100
                    nodalValues(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Name + 1, 2 + offset)) / 100
                    nodalValues(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Name + 1, 1 + offset)) / 100
                    nodalValues(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Name + 1, 2 + offset)) / 100
                    nodalValues(7, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Name + 1, 1 + offset)) / 100
                    nodalValues(8, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Name + 1, 2 + offset)) / 100
                    nodalValues(9, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5)).Name + 1, 1 + offset)) / 100
                    nodalValues(10, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5)).Name + 1, 2 + offset)) / 100
                    nodalValues(11, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6)).Name + 1, 1 + offset)) / 100
                    nodalValues(12, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6)).Name + 1, 2 + offset)) / 100
                    ' displacements is still indexed by node number here, even though
                    ' Displacements1 above is indexed through Name.
                    nodalDisp(1, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1) - 1)
                    nodalDisp(2, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1))
                    nodalDisp(3, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2) - 1)
                    nodalDisp(4, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2))
                    nodalDisp(5, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3) - 1)
                    nodalDisp(6, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3))
                    nodalDisp(7, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4) - 1)
                    nodalDisp(8, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4))
                    nodalDisp(9, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5) - 1)
                    nodalDisp(10, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5))
                    nodalDisp(11, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6) - 1)
                    nodalDisp(12, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6))
                    ' The sizes 4, 12 and 1 match shapeMatrix's 4 rows and 12 columns and the
                    ' single column of each nodal vector.
                    dimA = 4
                    dimB = 12
                    dimC = 1
                    MultiplyAccumulate(shapeMatrix, nodalValues, dimA, dimB, dimC, pointValues)
                    dimC = 4
                    dimB = 12
                    dimA = 1
                    MultiplyAccumulate(shapeMatrix, nodalDisp, dimC, dimB, dimA, pointDisp)

                    If mode = 1 Then
                        UpdateBoltLoads(pointValues, stage, seg, subIndex, pointDisp, results)
                    Else
                        ComputeBoltReactions(pointValues, stage, seg, subIndex, pointDisp, results, reactions)
                    End If

                ' Four-node bilinear quadrilateral. The shape functions place node 1 at (-1,-1),
                ' node 2 at (1,-1), node 3 at (1,1) and node 4 at (-1,1) in natural coordinates.
                Case 3
                    ReDim shapeMatrix(4, 8)
                    ReDim pointValues(4, 1)
                    ReDim nodalValues(8, 1)
                    ReDim pointDisp(4, 1)
                    ReDim nodalDisp(8, 1)
                    ReDim shapeValues(2, 4)
                    ReDim xs(4)
                    ReDim ys(4)
                    xs(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).x
                    ys(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Y
                    xs(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).x
                    ys(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Y
                    xs(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).x
                    ys(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Y
                    xs(4) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).x
                    ys(4) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Y
                    x1 = Segments(seg).X1
                    y1 = Segments(seg).Y1
                    x2 = Segments(seg).x2
                    y2 = Segments(seg).y2
                    ' These come from expanding the four bilinear shape functions. For example,
                    ' the xi coefficient of 4x is -x1 + x2 + x3 - x4, because 4*N1 = 1 - xi - eta
                    ' + xi*eta.
                    xSum = xs(1) + xs(2) + xs(3) + xs(4)
                    xEta = -xs(1) - xs(2) + xs(3) + xs(4)
                    xXi = -xs(1) + xs(2) + xs(3) - xs(4)
                    xCross = xs(1) - xs(2) + xs(3) - xs(4)
                    ySum = ys(1) + ys(2) + ys(3) + ys(4)
                    yEta = -ys(1) - ys(2) + ys(3) + ys(4)
                    yXi = -ys(1) + ys(2) + ys(3) - ys(4)
                    yCross = ys(1) - ys(2) + ys(3) - ys(4)
                    ' Solving the x equation for xi and substituting it into the y equation gives
                    ' quadA*eta^2 + quadB*eta + quadC = 0. quadA depends only on the element,
                    ' while quadB and quadC also depend on the point.
                    quadA = xCross * yEta - yCross * xEta
                    quadB = ySum * xCross + xXi * yEta - xEta * yXi + 4 * x1 * yCross - xSum * yCross - 4 * y1 * xCross
                    quadC = ySum * xXi + 4 * yXi * x1 - yXi * xSum - 4 * y1 * xXi
                    ' Root1 is taken if it lies in [-1,1]; otherwise root2 is taken without being
                    ' checked. A negative discriminant makes Sqrt return NaN, the range test then
                    ' fails, and eta1 becomes NaN.
                    If (quadA <> 0) Then
                        root1 = (-quadB + Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                        root2 = (-quadB - Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                        If root1 >= -1 And root1 <= 1 Then
                            eta1 = root1
                        Else
                            eta1 = root2
                        End If
                    End If
                    ' This is the near-linear case, which holds for parallelograms. A nonzero
                    ' quadA below 1e-10 first goes through the quadratic and is then replaced
                    ' here. Example: square (0,0), (2,0), (2,2), (0,2) gives quadA = 0, quadB = 16
                    ' and quadC = 16 - 16y, so point (1.5,0.5) yields eta = -8/16 = -0.5.
                    If (Abs(quadA) < 1.0E-10) Then eta1 = -quadC / quadB
                    ' Back-substitution into the x equation. For the square example this gives (6
                    ' - 4)/4 = 0.5, so point (1.5,0.5) maps to xi = 0.5, eta = -0.5. A zero
                    ' denominator gives infinity or NaN.
                    xi1 = (4 * x1 - (xSum + eta1 * xEta)) / (xXi + eta1 * xCross)
                    ' Bilinear shape functions. For xi = 0.5 and eta = -0.5 they are 0.1875,
                    ' 0.5625, 0.1875 and 0.0625, which sum to 1.
                    shapeValues(1, 1) = 0.25 * (1 - xi1) * (1 - eta1)
                    shapeValues(1, 2) = 0.25 * (1 + xi1) * (1 - eta1)
                    shapeValues(1, 3) = 0.25 * (1 + xi1) * (1 + eta1)
                    shapeValues(1, 4) = 0.25 * (1 - xi1) * (1 + eta1)
                    ' Same column layout as the triangles, over 8 columns for 4 nodes.
                    shapeMatrix(1, 1) = shapeValues(1, 1)
                    shapeMatrix(1, 2) = 0
                    shapeMatrix(1, 3) = shapeValues(1, 2)
                    shapeMatrix(1, 4) = 0
                    shapeMatrix(1, 5) = shapeValues(1, 3)
                    shapeMatrix(1, 6) = 0
                    shapeMatrix(1, 7) = shapeValues(1, 4)
                    shapeMatrix(1, 8) = 0
                    shapeMatrix(2, 1) = 0
                    shapeMatrix(2, 2) = shapeValues(1, 1)
                    shapeMatrix(2, 3) = 0
                    shapeMatrix(2, 4) = shapeValues(1, 2)
                    shapeMatrix(2, 5) = 0
                    shapeMatrix(2, 6) = shapeValues(1, 3)
                    shapeMatrix(2, 7) = 0
                    shapeMatrix(2, 8) = shapeValues(1, 4)

                    ' quadA is recomputed with the same value, since it depends only on the
                    ' element; quadB and quadC now use the second end point.
                    quadA = xCross * yEta - yCross * xEta
                    quadB = ySum * xCross + xXi * yEta - xEta * yXi + 4 * x2 * yCross - xSum * yCross - 4 * y2 * xCross
                    quadC = ySum * xXi + 4 * yXi * x2 - yXi * xSum - 4 * y2 * xXi
                    ' Here the roots are computed before the quadA test, so a zero quadA leaves
                    ' infinity or NaN in them. Those values go unused, because the guard skips
                    ' them and the linear branch below sets eta2.
                    root1 = (-quadB + Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                    root2 = (-quadB - Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                    If (quadA <> 0) Then
                        If (root1 >= -1 And root1 <= 1) Then
                            eta2 = root1
                        Else
                            eta2 = root2
                        End If
                    End If
                    If (Abs(quadA) < 1.0E-10) Then eta2 = -quadC / quadB
                    ' This uses the same back-substitution as end point 1, with eta2 in place of
                    ' eta1.
                    xi2 = (4 * x2 - (xSum + eta2 * xEta)) / (xXi + eta2 * xCross)
                    shapeValues(2, 1) = 0.25 * (1 - xi2) * (1 - eta2)
                    shapeValues(2, 2) = 0.25 * (1 + xi2) * (1 - eta2)
                    shapeValues(2, 3) = 0.25 * (1 + xi2) * (1 + eta2)
                    shapeValues(2, 4) = 0.25 * (1 - xi2) * (1 + eta2)

                    shapeMatrix(3, 1) = shapeValues(2, 1)
                    shapeMatrix(3, 2) = 0
                    shapeMatrix(3, 3) = shapeValues(2, 2)
                    shapeMatrix(3, 4) = 0
                    shapeMatrix(3, 5) = shapeValues(2, 3)
                    shapeMatrix(3, 6) = 0
                    shapeMatrix(3, 7) = shapeValues(2, 4)
                    shapeMatrix(3, 8) = 0
                    shapeMatrix(4, 1) = 0
                    shapeMatrix(4, 2) = shapeValues(2, 1)
                    shapeMatrix(4, 3) = 0
                    shapeMatrix(4, 4) = shapeValues(2, 2)
                    shapeMatrix(4, 5) = 0
                    shapeMatrix(4, 6) = shapeValues(2, 3)
                    shapeMatrix(4, 7) = 0
                    shapeMatrix(4, 8) = shapeValues(2, 4)

                    offset = CShort(2 * stage - 2)
                    nodalValues(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Name + 1, 1 + offset)) / 100
                    nodalValues(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Name + 1, 2 + offset)) / 100
                    nodalValues(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Name + 1, 1 + offset)) / 100
                    nodalValues(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Name + 1, 2 + offset)) / 100
                    nodalValues(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Name + 1, 1 + offset)) / 100
                    nodalValues(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Name + 1, 2 + offset)) / 100
                    nodalValues(7, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Name + 1, 1 + offset)) / 100
                    nodalValues(8, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Name + 1, 2 + offset)) / 100
                    ' Each node's pair of entries uses the same 2n-1 and 2n indexing into
                    ' displacements as in the triangle cases.
                    nodalDisp(1, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1) - 1)
                    nodalDisp(2, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1))

                    nodalDisp(3, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2) - 1)
                    nodalDisp(4, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2))
                    nodalDisp(5, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3) - 1)
                    nodalDisp(6, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3))
                    nodalDisp(7, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4) - 1)
                    nodalDisp(8, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4))
                    ' The sizes 4, 8 and 1 match shapeMatrix's 4 rows and 8 columns.
                    dimA = 4
                    dimB = 8
                    dimC = 1
                    MultiplyAccumulate(shapeMatrix, nodalValues, dimA, dimB, dimC, pointValues)
                    dimC = 4
                    dimB = 8
                    dimA = 1
                    MultiplyAccumulate(shapeMatrix, nodalDisp, dimC, dimB, dimA, pointDisp)
                    ' Dispatch works as in the other cases, so each segment triggers exactly one
                    ' callee.
                    If (mode = 1) Then
                        UpdateBoltLoads(pointValues, stage, seg, subIndex, pointDisp, results)
                    Else

                        ComputeBoltReactions(pointValues, stage, seg, subIndex, pointDisp, results, reactions)
                    End If

                ' Eight-node serendipity quadrilateral. Corners 1 to 4 are ordered as in the
                ' four-node case, and by the shape functions, nodes 5 to 8 sit midway along edges
                ' 1-2, 2-3, 3-4 and 4-1.
                Case 4
                    ReDim shapeMatrix(4, 16)
                    ReDim pointValues(4, 1)
                    ReDim nodalValues(16, 1)
                    ReDim pointDisp(4, 1)
                    ReDim nodalDisp(16, 1)
                    ReDim shapeValues(2, 8)
                    ReDim xs(4)
                    ReDim ys(4)
                    xs(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).x
                    ys(1) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Y
                    xs(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).x

                    ys(2) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Y
                    xs(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).x
                    ys(3) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Y
                    xs(4) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).x
                    ys(4) = ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Y
                    x1 = Segments(seg).X1
                    y1 = Segments(seg).Y1
                    x2 = Segments(seg).x2
                    y2 = Segments(seg).y2
                    ' Only corners 1 to 4 enter these coefficients, so the inverse mapping is the
                    ' bilinear one and the midside node coordinates are never read.
                    xSum = xs(1) + xs(2) + xs(3) + xs(4)
                    xEta = -xs(1) - xs(2) + xs(3) + xs(4)
                    xXi = -xs(1) + xs(2) + xs(3) - xs(4)
                    xCross = xs(1) - xs(2) + xs(3) - xs(4)
                    ySum = ys(1) + ys(2) + ys(3) + ys(4)
                    yEta = -ys(1) - ys(2) + ys(3) + ys(4)
                    yXi = -ys(1) + ys(2) + ys(3) - ys(4)
                    yCross = ys(1) - ys(2) + ys(3) - ys(4)

                    ' This clears rows 1 to 4 and columns 1 to 16, so the assignments below need
                    ' to write only the nonzero entries.
                    For row = 1 To 4
                        For col = 1 To 16
                            shapeMatrix(row, col) = 0
                        Next
                    Next
                    quadA = xCross * yEta - yCross * xEta
                    quadB = ySum * xCross + xXi * yEta - xEta * yXi + 4 * x1 * yCross - xSum * yCross - 4 * y1 * xCross
                    quadC = ySum * xXi + 4 * yXi * x1 - yXi * xSum - 4 * y1 * xXi
                    ' The quadratic path is used when |quadA| is strictly above 1e-10, and the
                    ' linear path when it is strictly below. Root choice and NaN behaviour are the
                    ' same as in the four-node case.
                    If (Abs(quadA) > 0.0000000001) Then
                        root1 = (-quadB + Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                        root2 = (-quadB - Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                        If root1 >= -1 And root1 <= 1 Then
                            eta1 = root1
                        Else
                            eta1 = root2
                        End If
                    ElseIf (Abs(quadA) < 0.0000000001) Then
                        eta1 = -quadC / quadB
                    End If
                    xi1 = (4 * x1 - (xSum + eta1 * xEta)) / (xXi + eta1 * xCross)
                    ' Corner functions take the serendipity form; for example, N1 at (-1,-1) is
                    ' 0.25*2*(-2)*(-1) = 1. Midside functions are 1 at their own node; for
                    ' example, N5 at (0,-1) is 0.5*2*1 = 1. Each function is 0 at the other seven
                    ' nodes.
                    shapeValues(1, 1) = 0.25 * (1 - xi1) * (eta1 - 1) * (1 + xi1 + eta1)
                    shapeValues(1, 2) = 0.25 * (1 + xi1) * (eta1 - 1) * (1 - xi1 + eta1)
                    shapeValues(1, 3) = 0.25 * (1 + xi1) * (eta1 + 1) * (-1 + xi1 + eta1)
                    shapeValues(1, 4) = 0.25 * (xi1 - 1) * (eta1 + 1) * (xi1 - eta1 + 1)
                    shapeValues(1, 5) = 0.5 * (1 - eta1) * (1 - xi1 ^ 2)
                    shapeValues(1, 6) = 0.5 * (1 + xi1) * (1 - eta1 ^ 2)
                    shapeValues(1, 7) = 0.5 * (1 + eta1) * (1 - xi1 ^ 2)
                    shapeValues(1, 8) = 0.5 * (1 - xi1) * (1 - eta1 ^ 2)
                    ' Only the nonzero entries are written: row 1 uses the odd columns 1 to 15,
                    ' and row 2 uses the even columns 2 to 16.
                    shapeMatrix(1, 1) = shapeValues(1, 1)
                    shapeMatrix(1, 3) = shapeValues(1, 2)
                    shapeMatrix(1, 5) = shapeValues(1, 3)
                    shapeMatrix(1, 7) = shapeValues(1, 4)
                    shapeMatrix(1, 9) = shapeValues(1, 5)
                    shapeMatrix(1, 11) = shapeValues(1, 6)
                    shapeMatrix(1, 13) = shapeValues(1, 7)
                    shapeMatrix(1, 15) = shapeValues(1, 8)
                    shapeMatrix(2, 2) = shapeValues(1, 1)
                    shapeMatrix(2, 4) = shapeValues(1, 2)
                    shapeMatrix(2, 6) = shapeValues(1, 3)
                    shapeMatrix(2, 8) = shapeValues(1, 4)
                    shapeMatrix(2, 10) = shapeValues(1, 5)
                    shapeMatrix(2, 12) = shapeValues(1, 6)
                    shapeMatrix(2, 14) = shapeValues(1, 7)
                    shapeMatrix(2, 16) = shapeValues(1, 8)

                    ' End point 2 goes through the same quadratic solve, and again only quadB and
                    ' quadC change.
                    quadA = xCross * yEta - yCross * xEta
                    quadB = ySum * xCross + xXi * yEta - xEta * yXi + 4 * x2 * yCross - xSum * yCross - 4 * y2 * xCross
                    quadC = ySum * xXi + 4 * yXi * x2 - yXi * xSum - 4 * y2 * xXi
                    If (Abs(quadA) > 0.0000000001) Then
                        root1 = (-quadB + Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                        root2 = (-quadB - Sqrt(quadB ^ 2 - 4 * quadA * quadC)) / (2 * quadA)
                        If root1 >= -1 And root1 <= 1 Then
                            eta2 = root1
                        Else
                            eta2 = root2
                        End If
                    ElseIf (Abs(quadA) < 0.0000000001) Then
                        eta2 = -quadC / quadB
                    End If
                    xi2 = (4 * x2 - (xSum + eta2 * xEta)) / (xXi + eta2 * xCross)
                    ' These are the same eight functions, evaluated at end point 2.
                    shapeValues(2, 1) = 0.25 * (1 - xi2) * (eta2 - 1) * (1 + xi2 + eta2)
                    shapeValues(2, 2) = 0.25 * (1 + xi2) * (eta2 - 1) * (1 - xi2 + eta2)
                    shapeValues(2, 3) = 0.25 * (1 + xi2) * (eta2 + 1) * (-1 + xi2 + eta2)
                    shapeValues(2, 4) = 0.25 * (xi2 - 1) * (eta2 + 1) * (xi2 - eta2 + 1)
                    shapeValues(2, 5) = 0.5 * (1 - eta2) * (1 - xi2 ^ 2)
                    shapeValues(2, 6) = 0.5 * (1 + xi2) * (1 - eta2 ^ 2)
                    shapeValues(2, 7) = 0.5 * (1 + eta2) * (1 - xi2 ^ 2)
                    shapeValues(2, 8) = 0.5 * (1 - xi2) * (1 - eta2 ^ 2)
                    ' Rows 3 and 4 hold end point 2, laid out like rows 1 and 2.
                    shapeMatrix(3, 1) = shapeValues(2, 1)
                    shapeMatrix(3, 3) = shapeValues(2, 2)
                    shapeMatrix(3, 5) = shapeValues(2, 3)
                    shapeMatrix(3, 7) = shapeValues(2, 4)
                    shapeMatrix(3, 9) = shapeValues(2, 5)
                    shapeMatrix(3, 11) = shapeValues(2, 6)

                    shapeMatrix(3, 13) = shapeValues(2, 7)
                    shapeMatrix(3, 15) = shapeValues(2, 8)
                    shapeMatrix(4, 2) = shapeValues(2, 1)
                    shapeMatrix(4, 4) = shapeValues(2, 2)
                    shapeMatrix(4, 6) = shapeValues(2, 3)
                    shapeMatrix(4, 8) = shapeValues(2, 4)
                    shapeMatrix(4, 10) = shapeValues(2, 5)
                    shapeMatrix(4, 12) = shapeValues(2, 6)
                    shapeMatrix(4, 14) = shapeValues(2, 7)
                    shapeMatrix(4, 16) = shapeValues(2, 8)
                    offset = CShort(2 * stage - 2)
                    ' There are two Displacements1 values per node for all eight nodes, in the same
                    ' order as the columns of shapeMatrix.
                    nodalValues(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Name + 1, 1 + offset)) / 100
                    nodalValues(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1)).Name + 1, 2 + offset)) / 100
                    nodalValues(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Name + 1, 1 + offset)) / 100
                    nodalValues(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2)).Name + 1, 2 + offset)) / 100
                    nodalValues(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Name + 1, 1 + offset)) / 100
                    nodalValues(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3)).Name + 1, 2 + offset)) / 100
                    nodalValues(7, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Name + 1, 1 + offset)) / 100
                    nodalValues(8, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4)).Name + 1, 2 + offset)) / 100
                    nodalValues(9, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5)).Name + 1, 1 + offset)) / 100
                    nodalValues(10, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5)).Name + 1, 2 + offset)) / 100
                    nodalValues(11, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6)).Name + 1, 1 + offset)) / 100
                    nodalValues(12, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6)).Name + 1, 2 + offset)) / 100

                    nodalValues(13, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(7)).Name + 1, 1 + offset)) / 100
                    nodalValues(14, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(7)).Name + 1, 2 + offset)) / 100
                    nodalValues(15, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(8)).Name + 1, 1 + offset)) / 100

                    nodalValues(16, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.NodeTypes(ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(8)).Name + 1, 2 + offset)) / 100
                    ' All eight nodes, midside ones included, supply an x and a y entry from
                    ' displacements, in column order.
                    nodalDisp(1, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1) - 1)
                    nodalDisp(2, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(1))
                    nodalDisp(3, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2) - 1)
                    nodalDisp(4, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(2))

                    nodalDisp(5, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3) - 1)
                    nodalDisp(6, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(3))
                    nodalDisp(7, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4) - 1)
                    nodalDisp(8, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(4))
                    nodalDisp(9, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5) - 1)
                    nodalDisp(10, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(5))

                    nodalDisp(11, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6) - 1)
                    nodalDisp(12, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(6))
                    nodalDisp(13, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(7) - 1)
                    nodalDisp(14, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(7))

                    nodalDisp(15, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(8) - 1)
                    nodalDisp(16, 1) = displacements(2 * ModelData.ElementTypes(Segments(seg).PlaneElem).Nodes(8))
                    ' The sizes 4, 16 and 1 match shapeMatrix's 4 rows and 16 columns.
                    dimA = 4
                    dimB = 16
                    dimC = 1
                    MultiplyAccumulate(shapeMatrix, nodalValues, dimA, dimB, dimC, pointValues)
                    dimC = 4
                    dimB = 16
                    dimA = 1
                    MultiplyAccumulate(shapeMatrix, nodalDisp, dimC, dimB, dimA, pointDisp)
                    ' Each callee runs once per segment, in increasing seg order, and results is
                    ' shared across all those calls.
                    If mode = 1 Then
                        UpdateBoltLoads(pointValues, stage, seg, subIndex, pointDisp, results)
                    Else
                        ComputeBoltReactions(pointValues, stage, seg, subIndex, pointDisp, results, reactions)
                    End If

            End Select

        Next

    End Sub
End Module
