' Provides 2D geometry helpers that intersect a segment or half line with a side, and that
' intersect two lines after optional parallel offsets, plus a module that renumbers the shared
' mesh nodes to narrow the bandwidth. RefreshMesh must run before RebuildTriangulation, because
' the rebuild reads only the counts it caches and returns False while the node count is zero. The
' rebuild copies vertices and element connectivity from Module_VariabiliPubbliche into local
' 1-based arrays and builds neighbour and per-node adjacency tables with the routines matching
' Elements_Type. It then computes a node permutation and writes renumbered vertices, connectivity
' and LSB back to the same shared tables.
Partial Friend Class Triangulator

    '----------------------------------------------------------------------
    Public Sub SegmentsIntersect(ByRef mode As Integer, ByRef x1 As Double,
                                 ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double,
                                 ByRef x3 As Double, ByRef y3 As Double, ByRef x4 As Double,
                                 ByRef y4 As Double, ByRef xi As Double, ByRef yi As Double,
                                 ByRef Discon As Boolean)
        '=======================================================================
        '     PURPOSE
        '     Check whether the segment (x1,y1)-(x2,y2) intersects the side
        '     (x3,y3)-(x4,y4) and find the coordinates of the intersection.
        '=======================================================================
        '     ----------------------------------------------------------------------
        '       Input parameters:
        '           -> mode = 0: the intersection must lie on the segment,
        '                     otherwise on the half line from (x1,y1) through (x2,y2)
        '       Output parameters:
        '           -> (xi,yi) = coordinates of the intersection point
        '           -> Discon = "True" if the segment and the side are intersected
        '     ----------------------------------------------------------------------
        Dim t, dy1, dx1, denom, dx2, dy2, tol As Double

        ' Discon starts False so every early return reports no intersection, and xi and yi keep
        ' their incoming values when the return comes before they are computed.
        Discon = False
        dx1 = x2 - x1
        dy1 = y2 - y1
        dx2 = x4 - x3
        dy2 = y4 - y3
        ' The parallel test is scaled by the largest direction component so it stays relative to
        ' the size of the geometry, while the parameter checks below use _tolerance unscaled
        ' because t is dimensionless.
        tol = _tolerance * MaxOf4(Math.Abs(dx1), Math.Abs(dy1), Math.Abs(dx2), Math.Abs(dy2))
        denom = dy1 * dx2 - dx1 * dy2
        ' Parallel lines and a zero-length segment both give denom 0 and leave here, which also
        ' keeps the division below from being by zero.
        If (Math.Abs(denom) <= tol) Then
            Return
        End If

        ' t is the parameter along the side from (x3,y3) to (x4,y4), solved with cross products;
        ' for segment (0,0)-(2,0) and side (1,-1)-(1,1), denom is -4 and t is -2/-4 = 0.5, giving
        ' the point (1,0).
        t = (dy1 * (x1 - x3) - dx1 * (y1 - y3)) / denom
        If (t < -_tolerance Or t > 1.0 + _tolerance) Then
            Return
        End If

        xi = x3 + t * dx2
        yi = y3 + t * dy2
        ' The parameter along the segment is recovered from whichever component of the segment is
        ' larger, so the divisor is never the near-zero one; it cannot be zero because denom was
        ' nonzero.
        If (Math.Abs(dx1) >= Math.Abs(dy1)) Then
            t = (xi - x1) / dx1
        Else
            t = (yi - y1) / dy1
        End If

        ' If the point on the side misses the segment (mode 0) or lies behind (x1,y1) (other
        ' modes), Discon stays False even though xi and yi were already overwritten.
        If (mode = 0) Then
            If (t >= -_tolerance And t <= 1.0 + _tolerance) Then
                Discon = True
                Return
            End If
        ElseIf (t >= -_tolerance) Then
            Discon = True
        End If
    End Sub


    '----------------------------------------------------------------------
    Public Sub ComputeIntersection(ByRef x1 As Double, ByRef y1 As Double,
                                   ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double,
                                   ByRef y3 As Double, ByRef x4 As Double, ByRef y4 As Double,
                                   ByRef offset1 As Double, ByRef offset2 As Double,
                                   ByRef xi As Double, ByRef yi As Double, ByRef Parallel As Boolean)
        '=======================================================================
        '     PURPOSE
        '     This subroutine finds the intersection point of two lines, each
        '     given by two points and optionally shifted by an offset.
        '=======================================================================
        '     ----------------------------------------------------------------------
        '        Input parameters:
        '            -> (x1,y1), (x2,y2) = two points of the first line
        '            -> (x3,y3), (x4,y4) = two points of the second line
        '            -> offset1, offset2 = offsets of the two lines
        '        Output parameters:
        '            -> (xi,yi) = coordinates of the intersection point
        '            -> Parallel = "True" if the lines are parallel
        '     ----------------------------------------------------------------------
        Dim det, c1, b2, a1, b1, a2, tol As Double
        Dim c2 As Double

        ' Parallel starts True so the early return reports parallel lines, with xi and yi left
        ' unchanged.
        Parallel = True
        ' Each line is held as a*x + b*y = c with normal (a,b) = (y2-y1, x1-x2), which is the
        ' travel direction turned clockwise.
        a1 = y2 - y1
        b1 = x1 - x2
        a2 = y4 - y3
        b2 = x3 - x4
        tol = _tolerance * MaxOf4(Math.Abs(a1), Math.Abs(b1), Math.Abs(a2), Math.Abs(b2))
        det = a1 * b2 - a2 * b1
        If (Math.Abs(det) <= tol) Then
            Return
        End If

        c1 = x1 * a1 + y1 * b1
        If (offset1 <> 0.0) Then
            ' Subtracting offset times the normal length moves the line by offset to the left of
            ' travel; for (0,0)-(1,0) and offset1 = 1, c1 becomes -1, so the line becomes y = 1.
            c1 -= offset1 * Math.Sqrt(a1 ^ 2 + b1 ^ 2)
        End If
        c2 = x3 * a2 + y3 * b2
        If (offset2 <> 0.0) Then
            c2 -= offset2 * Math.Sqrt(a2 ^ 2 + b2 ^ 2)
        End If
        xi = (c1 * b2 - c2 * b1) / det
        yi = (c2 * a1 - c1 * a2) / det
        Parallel = False
    End Sub


    ''' <summary>
    ''' Math.Atan2 takes y first and returns radians in the range -pi to pi.
    ''' </summary>
    Private Function ComputeAngle(y As Double, x As Double) As Double
        Return Math.Atan2(y, x)
    End Function
End Class

Friend Module TriangulationIO

    ''' <summary>
    ''' Both counts are cached by RefreshMesh and read only at the start of RebuildTriangulation.
    ''' </summary>
    Private _nodeCount As Integer
    Private _elementCount As Integer

    ''' <summary>
    ''' Takes the node and element counts from the shared tables; RebuildTriangulation works on them.
    ''' </summary>
    Public Sub RefreshMesh()
        ' UBound gives the highest index; the rebuild loops from 1, so this is the count of used
        ' entries with index 0 left unused.
        _nodeCount = UBound(FortranTriangulation.Module_VariabiliPubbliche.ListaVertici)
        _elementCount = UBound(FortranTriangulation.Module_VariabiliPubbliche.ElementiDXF)
    End Sub

    '----------------------------------------------------------------------
    Public Function RebuildTriangulation() As Boolean
        '=======================================================================
        '     PURPOSE
        '     Renumber the nodes of the mesh to reduce the bandwidth and
        '     update coordinates and element connectivity.
        '=======================================================================
        Dim coords(,) As Double
        Dim conn(,) As Integer
        Dim neighbours(,) As Integer
        Dim pointers() As Integer
        Dim adjacency() As Integer
        Dim perm() As Integer
        Dim invPerm() As Integer
        Dim nodeCount, elementCount, bandwidth, adjCount As Integer
        Dim nodesPerElement As Short
        Dim dims As Short = 2
        Dim i, j, oldNode As Integer

        If (_nodeCount = 0) Then
            Return False
        End If

        nodeCount = _nodeCount
        elementCount = _elementCount

        ' The corner count follows the element type: 3 and 6 nodes for types 1 and 2, 4 and 8
        ' nodes for types 3 and 4.
        Select Case FortranTriangulation.Module_VariabiliPubbliche.Elements_Type
            Case 1
                nodesPerElement = 3
            Case 2
                nodesPerElement = 6
            Case 3
                nodesPerElement = 4
            Case 4
                nodesPerElement = 8
        End Select

        ' Row and column 0 are unused so that node i sits at column i, matching the 1-based shared
        ' tables.
        ReDim coords(dims, nodeCount)
        For i = 1 To nodeCount
            coords(1, i) = FortranTriangulation.Module_VariabiliPubbliche.ListaVertici(i).X
            coords(2, i) = FortranTriangulation.Module_VariabiliPubbliche.ListaVertici(i).Y
        Next

        ReDim conn(nodesPerElement, elementCount)
        For i = 1 To elementCount
            For j = 1 To nodesPerElement
                conn(j, i) = FortranTriangulation.Module_VariabiliPubbliche.ElementiDXF(i).Nodes(j)
            Next
        Next

        Select Case FortranTriangulation.Module_VariabiliPubbliche.Elements_Type
            Case 1
                ' The neighbour table gets one row per corner side: 3 for types 1 and 2, 4 for
                ' types 3 and 4.
                ReDim neighbours(3, elementCount)
                TriangleTables.BuildNeighbourTable(elementCount, conn, neighbours)
            Case 2
                ReDim neighbours(3, elementCount)
                EdgeTables.BuildEdgeTable(elementCount, conn, neighbours)
            Case 3
                ReDim neighbours(4, elementCount)
                TriangleAdjacency.BuildNeighbourTable(elementCount, conn, neighbours)
            Case 4
                ReDim neighbours(4, elementCount)
                TriangleAdjacency.BuildNeighbourTable(elementCount, conn, neighbours)
        End Select

        ' The counting pass must run before the fill pass because it yields adjCount, which sizes
        ' adjacency; pointers has one slot more than the node count.
        ReDim pointers(nodeCount + 1)
        Select Case FortranTriangulation.Module_VariabiliPubbliche.Elements_Type
            Case 1
                TriangleTables.CountTriangleNeighbours(nodeCount, elementCount, conn, neighbours, adjCount, pointers)
            Case 2
                EdgeTables.CountEdgeDegrees(nodeCount, elementCount, conn, neighbours, adjCount, pointers)
            Case 3
                QuadTables.CountQuadNeighbours(nodeCount, elementCount, conn, neighbours, adjCount, pointers)
            Case 4
                TriangleAdjacency.CountTriangleEdges(nodeCount, elementCount, conn, neighbours, adjCount, pointers)
        End Select

        ReDim adjacency(adjCount)
        Select Case FortranTriangulation.Module_VariabiliPubbliche.Elements_Type
            Case 1
                TriangleTables.FillNeighbourLists(nodeCount, elementCount, conn, neighbours, adjCount, pointers, adjacency)
            Case 2
                EdgeTables.FillEdgeNeighbours(nodeCount, elementCount, conn, neighbours, adjCount, pointers, adjacency)
            Case 3
                QuadTables.FillQuadNeighbours(nodeCount, elementCount, conn, neighbours, adjCount, pointers, adjacency)
            Case 4
                TriangleAdjacency.BuildTriangleIndex(nodeCount, elementCount, conn, neighbours, adjCount, pointers, adjacency)
        End Select

        ReDim perm(nodeCount)
        ' perm comes from the adjacency built above, and invPerm is derived from it, so both must
        ' be computed before connectivity is remapped.
        NodeRenumbering.ComputeOrdering(nodeCount, adjCount, pointers, adjacency, perm)
        ReDim invPerm(nodeCount)
        NodeRenumbering.InvertPermutation(nodeCount, perm, invPerm)
        bandwidth = NodeRenumbering.ComputeBandwidth(nodeCount, adjCount, pointers, adjacency, perm, invPerm)
        ' After this call column i of coords holds the vertex now numbered i, which the loop below
        ' writes back in order.
        NodeRenumbering.ReorderCoordinates(nodeCount, coords, perm)

        For i = 1 To nodeCount
            ' Name is reset so that it matches the new position of the point.
            FortranTriangulation.Module_VariabiliPubbliche.ListaVertici(i).Name = i
            FortranTriangulation.Module_VariabiliPubbliche.ListaVertici(i).X = coords(1, i)
            FortranTriangulation.Module_VariabiliPubbliche.ListaVertici(i).Y = coords(2, i)
        Next

        ' Each connectivity entry is remapped exactly once from its old node number to the new one
        ' through invPerm, so the loop order does not matter.
        For i = 1 To nodesPerElement
            For j = 1 To elementCount
                oldNode = conn(i, j)
                conn(i, j) = invPerm(oldNode)
                FortranTriangulation.Module_VariabiliPubbliche.ElementiDXF(j).Nodes(i) = conn(i, j)
            Next
        Next

        ' LSB stores the bandwidth reported for the new numbering, plus one.
        FortranTriangulation.Module_VariabiliPubbliche.LSB = bandwidth + 1

        ' The local work arrays are released here; only the shared tables keep the renumbered
        ' result.
        Erase coords
        Erase conn
        Erase pointers
        Erase adjacency
        Erase perm
        Erase invPerm

        Return True
    End Function
End Module
