' Maps the two end points of one bolt segment into the plane element that holds it, and uses the
' result to turn four point values into nodal values for that element. For each end point it finds
' the element's local coordinates from its corner-node positions, using a closed form on triangles
' and a quadratic solve on quadrilaterals. It then evaluates the shape functions at those
' coordinates and lays them into a 4-row interpolation matrix. Finally,
' BoltSegmentSolver.TransposeCopy and MultiplyAccumulate apply that matrix's transpose to
' pointValues. Node positions come from ModelData, and segment geometry comes from
' BoltSegmentSolver.Segments.
Imports System.Math

Partial Module ElementMath
    ''' <summary>
    ''' Builds the shape-function matrix at both end points of a beam segment lying in a plane
    ''' element. It then passes pointValues (x1, y1, x2, y2 components) through its transpose into
    ''' nodalValues. The element type is taken from SimulationState.ElementType rather than from
    ''' the element itself.
    ''' </summary>
    Public Sub BuildElementMatrices(ByRef elementNo As Integer, ByRef pointValues As Double(,), ByRef nodalValues As Double(,))
        Dim shapeTransposed As Double(,)
        ' Row 1 holds the shape-function values at segment point 1 and row 2 those at point 2,
        ' with one column per element node.
        Dim shapeValues As Double(,)
        ' Corner-node coordinates, used 1-based; the quadratic and eight-node cases read only the
        ' corner nodes, so their geometry is mapped as if the sides were straight.
        Dim X As Double()
        Dim Y As Double()
        Dim r2, r1, s1, s2, x2, x1, y1, y2 As Double
        ' CShort throws an OverflowException when elementNo is outside the Short range, before any
        ' case runs.
        Dim idx As Short = CShort(elementNo)
        ' Rows 1 and 2 are the x and y directions at point 1, and rows 3 and 4 the same at point
        ' 2. Node k owns columns 2k-1 (x) and 2k (y), so the column count is twice the node count.
        Dim shapeMatrix As Double(,)
        ' The cx and cy terms are the bilinear expansion coefficients of the quadrilateral's
        ' corner coordinates; qa, qb and qc are the coefficients of the quadratic in s that is
        ' solved to invert that mapping.
        Dim qb, qa, qc, cy1, cy0, cx1, cx0, cx2, cx3, cy2, cy3, root1, root2 As Double
        Dim i, j As Short

        ' An element type other than 1 to 4 matches no Case, so nothing is computed and
        ' nodalValues is not passed to any call.
        Select Case SimulationState.ElementType
            ' Three-node linear triangle with six degrees of freedom.
            Case 1
                ' ReDim sets upper bounds, and all indexing below starts at 1, so row and column 0
                ' stay unused.
                ReDim shapeMatrix(4, 6)
                ReDim shapeTransposed(6, 4)
                ReDim shapeValues(2, 3)
                ReDim X(3)
                ReDim Y(3)
                ' Each coordinate is read through the segment's PlaneElem, then that element's
                ' node list, then the node table, so node order in ElementTypes decides which
                ' column each shape value lands in.
                X(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).x
                Y(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).Y
                X(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).x
                Y(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).Y
                X(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).x
                Y(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).Y
                x1 = BoltSegmentSolver.Segments(idx).X1
                y1 = BoltSegmentSolver.Segments(idx).Y1
                x2 = BoltSegmentSolver.Segments(idx).x2
                y2 = BoltSegmentSolver.Segments(idx).y2
                ' r1 is the ratio of the signed area of (point, node 2, node 3) to that of (node
                ' 1, node 2, node 3), giving node 1's area coordinate; s1 is node 2's. For nodes
                ' (0,0), (1,0), (0,1) and point (0.25,0.25), the denominator is -1, r1 is 0.5 and
                ' s1 is 0.25. A zero-area triangle makes the denominator zero, and Double division
                ' then yields non-finite values rather than throwing.
                r1 = (-Y(2) * x1 + X(3) * Y(2) + Y(3) * x1 + X(2) * y1 - X(2) * Y(3) - X(3) * y1) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                s1 = (Y(1) * x1 - X(3) * Y(1) - Y(3) * x1 - X(1) * y1 + X(1) * Y(3) + X(3) * y1) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                shapeValues(1, 1) = r1
                shapeValues(1, 2) = s1
                ' Area coordinates sum to one, so node 3's weight is the remainder; in the example
                ' it is 0.25, and 0.5*(0,0)+0.25*(1,0)+0.25*(0,1) recovers the point.
                shapeValues(1, 3) = 1 - r1 - s1
                ' The x row takes shape values in the odd columns and the y row takes them in the
                ' even columns, so x and y values never mix.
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
                ' This is the same area-coordinate formula applied to the second end point; its
                ' values fill rows 3 and 4.
                r2 = (-Y(2) * x2 + X(3) * Y(2) + Y(3) * x2 + X(2) * y2 - X(2) * Y(3) - X(3) * y2) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                s2 = (Y(1) * x2 - X(3) * Y(1) - Y(3) * x2 - X(1) * y2 + X(1) * Y(3) + X(3) * y2) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                shapeValues(2, 1) = r2
                shapeValues(2, 2) = s2
                shapeValues(2, 3) = 1 - r2 - s2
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

                ' The 4x6 matrix is transposed to 6x4 and multiplied by the 4x1 pointValues,
                ' giving one value per triangle degree of freedom.
                Call BoltSegmentSolver.TransposeCopy(shapeMatrix, shapeTransposed, 4, 6)
                Call BoltSegmentSolver.MultiplyAccumulate(shapeTransposed, pointValues, 6, 4, 1, nodalValues)

            ' Six-node quadratic triangle; local coordinates come from the three corner nodes
            ' exactly as in the linear case.
            Case 2
                ReDim shapeMatrix(4, 12)
                ReDim shapeTransposed(12, 4)
                ReDim shapeValues(2, 6)
                ReDim X(3)
                ReDim Y(3)
                X(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).x
                Y(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).Y
                X(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).x
                Y(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).Y
                X(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).x
                Y(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).Y
                x1 = BoltSegmentSolver.Segments(idx).X1
                y1 = BoltSegmentSolver.Segments(idx).Y1
                x2 = BoltSegmentSolver.Segments(idx).x2
                y2 = BoltSegmentSolver.Segments(idx).y2
                ' r1 and s1 are the area coordinates of nodes 1 and 2, as in the linear triangle.
                r1 = (-Y(2) * x1 + X(3) * Y(2) + Y(3) * x1 + X(2) * y1 - X(2) * Y(3) - X(3) * y1) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                s1 = (Y(1) * x1 - X(3) * Y(1) - Y(3) * x1 - X(1) * y1 + X(1) * Y(3) + X(3) * y1) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                ' Corner function L(2L-1) is 1 at its own corner and 0 at the other nodes. At the
                ' centroid (r=s=1/3) each corner gets -1/9 and each midside 4/9, which sum to 1.
                shapeValues(1, 1) = r1 * (2 * r1 - 1)
                shapeValues(1, 2) = s1 * (2 * s1 - 1)
                shapeValues(1, 3) = (1 - r1 - s1) * (2 * (1 - r1 - s1) - 1)
                ' Midside functions are 4 times the product of two area coordinates, so node 4
                ' must lie between nodes 1 and 2, node 5 between 2 and 3, and node 6 between 3 and
                ' 1.
                shapeValues(1, 4) = 4 * r1 * s1
                shapeValues(1, 5) = 4 * s1 * (1 - r1 - s1)
                shapeValues(1, 6) = 4 * (1 - r1 - s1) * r1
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
                r2 = (-Y(2) * x2 + X(3) * Y(2) + Y(3) * x2 + X(2) * y2 - X(2) * Y(3) - X(3) * y2) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                s2 = (Y(1) * x2 - X(3) * Y(1) - Y(3) * x2 - X(1) * y2 + X(1) * Y(3) + X(3) * y2) / (-X(1) * Y(2) + X(1) * Y(3) + X(3) * Y(2) + X(2) * Y(1) - X(2) * Y(3) - X(3) * Y(1))
                shapeValues(2, 1) = r2 * (2 * r2 - 1)
                shapeValues(2, 2) = s2 * (2 * s2 - 1)
                shapeValues(2, 3) = (1 - r2 - s2) * (2 * (1 - r2 - s2) - 1)
                shapeValues(2, 4) = 4 * r2 * s2
                shapeValues(2, 5) = 4 * s2 * (1 - r2 - s2)
                shapeValues(2, 6) = 4 * (1 - r2 - s2) * r2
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

                ' The 12x4 transpose times 4x1 pointValues gives twelve nodal values.
                Call BoltSegmentSolver.TransposeCopy(shapeMatrix, shapeTransposed, 4, 12)
                Call BoltSegmentSolver.MultiplyAccumulate(shapeTransposed, pointValues, 12, 4, 1, nodalValues)

            ' Four-node bilinear quadrilateral, where the local coordinates (r,s) in [-1,1] must
            ' be found by inverting the isoparametric map.
            Case 3
                ReDim shapeMatrix(4, 8)
                ReDim shapeTransposed(8, 4)
                ReDim shapeValues(2, 4)
                ReDim X(4)
                ReDim Y(4)
                X(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).x
                Y(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).Y
                X(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).x
                Y(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).Y
                X(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).x
                Y(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).Y
                X(4) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(4)).x
                Y(4) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(4)).Y
                x1 = BoltSegmentSolver.Segments(idx).X1
                y1 = BoltSegmentSolver.Segments(idx).Y1
                x2 = BoltSegmentSolver.Segments(idx).x2
                y2 = BoltSegmentSolver.Segments(idx).y2
                ' Expanding the bilinear shape functions gives 4x = cx0 + cx1*r + cx2*s + cx3*r*s,
                ' and the same form in cy for 4y.
                cx0 = X(1) + X(2) + X(3) + X(4)
                cx2 = -X(1) - X(2) + X(3) + X(4)
                cx1 = -X(1) + X(2) + X(3) - X(4)
                cx3 = X(1) - X(2) + X(3) - X(4)
                cy0 = Y(1) + Y(2) + Y(3) + Y(4)
                cy2 = -Y(1) - Y(2) + Y(3) + Y(4)
                cy1 = -Y(1) + Y(2) + Y(3) - Y(4)
                cy3 = Y(1) - Y(2) + Y(3) - Y(4)
                ' Solving the x equation for r and substituting into the y equation gives qa*s^2 +
                ' qb*s + qc = 0; qa depends only on element shape and is zero for a parallelogram.
                qa = cx3 * cy2 - cy3 * cx2
                qb = cy0 * cx3 + cx1 * cy2 - cx2 * cy1 + 4 * x1 * cy3 - cx0 * cy3 - 4 * y1 * cx3
                qc = cy0 * cx1 + 4 * cy1 * x1 - cy1 * cx0 - 4 * y1 * cx1
                ' Of the two roots, root1 is kept when it lies in [-1,1], otherwise root2 is used
                ' without a range check. A negative discriminant makes Sqrt return NaN, which
                ' fails the test and carries NaN forward.
                If qa <> 0 Then
                    root1 = (-qb + Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                    root2 = (-qb - Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                    Dim choice As Integer
                    If root1 >= -1 And root1 <= 1 Then
                        choice = 0
                    Else
                        choice = 1
                    End If
                    If choice = 0 Then
                        s1 = root1
                    Else
                        s1 = root2
                    End If
                End If
                ' When qa is near zero the equation is linear. For corners (0,0), (2,0), (2,2),
                ' (0,2) and point (1.5,0.5), qa=0, qb=16 and qc=8, so s1=-0.5 and the next line
                ' gives r1=0.5.
                If Abs(qa) < 0.0000000001 Then
                    s1 = -qc / qb
                End If
                ' Back-substitution into the x equation; in the square example (6-4)/4 = 0.5.
                r1 = (4 * x1 - (cx0 + s1 * cx2)) / (cx1 + s1 * cx3)
                ' Bilinear functions, each 1 at its own corner. In the example (r=0.5, s=-0.5)
                ' they are 0.1875, 0.5625, 0.1875 and 0.0625, summing to 1.
                shapeValues(1, 1) = 0.25 * (1 - r1) * (1 - s1)
                shapeValues(1, 2) = 0.25 * (1 + r1) * (1 - s1)
                shapeValues(1, 3) = 0.25 * (1 + r1) * (1 + s1)
                shapeValues(1, 4) = 0.25 * (1 - r1) * (1 + s1)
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
                ' qa is unchanged from point 1; only qb and qc depend on the end-point
                ' coordinates.
                qa = cx3 * cy2 - cy3 * cx2
                qb = cy0 * cx3 + cx1 * cy2 - cx2 * cy1 + 4 * x2 * cy3 - cx0 * cy3 - 4 * y2 * cx3
                qc = cy0 * cx1 + 4 * cy1 * x2 - cy1 * cx0 - 4 * y2 * cx1
                ' These roots are computed before qa is tested. If qa is exactly zero, the
                ' divisions give non-finite Double values without throwing, and the linear branch
                ' below then sets s2.
                root1 = (-qb + Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                root2 = (-qb - Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                If qa <> 0 Then
                    Dim choice As Integer
                    If root1 >= -1 And root1 <= 1 Then
                        choice = 0
                    Else
                        choice = 1
                    End If
                    If choice = 0 Then
                        s2 = root1
                    Else
                        s2 = root2
                    End If
                End If
                If Abs(qa) < 0.0000000001 Then
                    s2 = -qc / qb
                End If
                ' The x equation is inverted for point 2, as it was for point 1.
                r2 = (4 * x2 - (cx0 + s2 * cx2)) / (cx1 + s2 * cx3)
                shapeValues(2, 1) = 0.25 * (1 - r2) * (1 - s2)
                shapeValues(2, 2) = 0.25 * (1 + r2) * (1 - s2)
                shapeValues(2, 3) = 0.25 * (1 + r2) * (1 + s2)
                shapeValues(2, 4) = 0.25 * (1 - r2) * (1 + s2)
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

                ' The 8x4 transpose times 4x1 pointValues gives eight nodal values.
                Call BoltSegmentSolver.TransposeCopy(shapeMatrix, shapeTransposed, 4, 8)
                Call BoltSegmentSolver.MultiplyAccumulate(shapeTransposed, pointValues, 8, 4, 1, nodalValues)

            ' Eight-node quadrilateral with corners 1 to 4 and midside nodes 5 to 8. Only the
            ' corners define the geometry, so (r,s) is found exactly as for the four-node quad.
            Case 4
                ReDim shapeMatrix(4, 16)
                ReDim shapeTransposed(16, 4)
                ReDim shapeValues(2, 8)
                ReDim X(4)
                ReDim Y(4)
                X(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).x
                Y(1) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(1)).Y
                X(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).x
                Y(2) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(2)).Y
                X(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).x
                Y(3) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(3)).Y
                X(4) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(4)).x
                Y(4) = ModelData.NodeTypes(ModelData.ElementTypes(BoltSegmentSolver.Segments(idx).PlaneElem).Nodes(4)).Y
                x1 = BoltSegmentSolver.Segments(idx).X1
                y1 = BoltSegmentSolver.Segments(idx).Y1
                x2 = BoltSegmentSolver.Segments(idx).x2
                y2 = BoltSegmentSolver.Segments(idx).y2
                cx0 = X(1) + X(2) + X(3) + X(4)
                cx2 = -X(1) - X(2) + X(3) + X(4)
                cx1 = -X(1) + X(2) + X(3) - X(4)
                cx3 = X(1) - X(2) + X(3) - X(4)
                cy0 = Y(1) + Y(2) + Y(3) + Y(4)
                cy2 = -Y(1) - Y(2) + Y(3) + Y(4)
                cy1 = -Y(1) + Y(2) + Y(3) - Y(4)
                cy3 = Y(1) - Y(2) + Y(3) - Y(4)
                ' Only non-zero entries are written below, so every other entry relies on this
                ' clearing.
                For i = 1 To 4
                    For j = 1 To 16
                        shapeMatrix(i, j) = 0
                    Next
                Next
                qa = cx3 * cy2 - cy3 * cx2
                qb = cy0 * cx3 + cx1 * cy2 - cx2 * cy1 + 4 * x1 * cy3 - cx0 * cy3 - 4 * y1 * cx3
                qc = cy0 * cx1 + 4 * cy1 * x1 - cy1 * cx0 - 4 * y1 * cx1
                ' The quadratic formula is used only when qa clearly exceeds the tolerance;
                ' otherwise the linear solve applies.
                If Abs(qa) > 0.0000000001 Then
                    root1 = (-qb + Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                    root2 = (-qb - Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                    Dim choice As Integer
                    If root1 >= -1 And root1 <= 1 Then
                        choice = 0
                    Else
                        choice = 1
                    End If
                    If choice = 0 Then
                        s1 = root1
                    Else
                        s1 = root2
                    End If
                ElseIf Abs(qa) < 0.0000000001 Then
                    s1 = -qc / qb
                End If
                ' This is the same back-substitution for r as in the bilinear case.
                r1 = (4 * x1 - (cx0 + s1 * cx2)) / (cx1 + s1 * cx3)
                ' Corner functions of the eight-node element are each zero at the other corners
                ' and at all midsides. At the centre (r=s=0) each corner gives -0.25.
                shapeValues(1, 1) = 0.25 * (1 - r1) * (s1 - 1) * (1 + r1 + s1)
                shapeValues(1, 2) = 0.25 * (1 + r1) * (s1 - 1) * (1 - r1 + s1)
                shapeValues(1, 3) = 0.25 * (1 + r1) * (s1 + 1) * (-1 + r1 + s1)
                shapeValues(1, 4) = 0.25 * (r1 - 1) * (s1 + 1) * (r1 - s1 + 1)
                ' Midside functions: node 5 lies on edge s=-1, node 6 on r=1, node 7 on s=1 and
                ' node 8 on r=-1. Each is 0.5 at the centre, so the total there is -1+2=1.
                shapeValues(1, 5) = 0.5 * (1 - s1) * (1 - r1 ^ 2)
                shapeValues(1, 6) = 0.5 * (1 + r1) * (1 - s1 ^ 2)
                shapeValues(1, 7) = 0.5 * (1 + s1) * (1 - r1 ^ 2)
                shapeValues(1, 8) = 0.5 * (1 - r1) * (1 - s1 ^ 2)
                ' Point 1's x row fills the odd columns and its y row the even columns; the
                ' cleared entries remain zero.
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
                qa = cx3 * cy2 - cy3 * cx2
                qb = cy0 * cx3 + cx1 * cy2 - cx2 * cy1 + 4 * x2 * cy3 - cx0 * cy3 - 4 * y2 * cx3
                qc = cy0 * cx1 + 4 * cy1 * x2 - cy1 * cx0 - 4 * y2 * cx1
                ' The second end point is solved with the same tolerance logic, using qb and qc
                ' built from x2 and y2.
                If Abs(qa) > 0.0000000001 Then
                    root1 = (-qb + Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                    root2 = (-qb - Sqrt(qb ^ 2 - 4 * qa * qc)) / (2 * qa)
                    Dim choice As Integer
                    If root1 >= -1 And root1 <= 1 Then
                        choice = 0
                    Else
                        choice = 1
                    End If
                    If choice = 0 Then
                        s2 = root1
                    Else
                        s2 = root2
                    End If
                ElseIf Abs(qa) < 0.0000000001 Then
                    s2 = -qc / qb
                End If
                ' r2 follows from the x equation once s2 is known.
                r2 = (4 * x2 - (cx0 + s2 * cx2)) / (cx1 + s2 * cx3)
                shapeValues(2, 1) = 0.25 * (1 - r2) * (s2 - 1) * (1 + r2 + s2)
                shapeValues(2, 2) = 0.25 * (1 + r2) * (s2 - 1) * (1 - r2 + s2)
                shapeValues(2, 3) = 0.25 * (1 + r2) * (s2 + 1) * (-1 + r2 + s2)
                shapeValues(2, 4) = 0.25 * (r2 - 1) * (s2 + 1) * (r2 - s2 + 1)
                shapeValues(2, 5) = 0.5 * (1 - s2) * (1 - r2 ^ 2)
                shapeValues(2, 6) = 0.5 * (1 + r2) * (1 - s2 ^ 2)
                shapeValues(2, 7) = 0.5 * (1 + s2) * (1 - r2 ^ 2)
                shapeValues(2, 8) = 0.5 * (1 - r2) * (1 - s2 ^ 2)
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

                ' The 16x4 transpose times 4x1 pointValues gives sixteen nodal values.
                Call BoltSegmentSolver.TransposeCopy(shapeMatrix, shapeTransposed, 4, 16)
                Call BoltSegmentSolver.MultiplyAccumulate(shapeTransposed, pointValues, 16, 4, 1, nodalValues)

        End Select
    End Sub
End Module
