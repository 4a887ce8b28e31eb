Partial Friend Class Triangulator

    ''' <summary>
    ''' Interior angle at b of the corner a-b-c, measured counterclockwise from the direction b-&gt;c
    ''' to the direction b-&gt;a, in [0, 2 pi). For a counterclockwise polygon with predecessor a and
    ''' successor c this is the angle on the inside; (0,0), (1,0), (1,1) gives pi/2. A zero-length
    ''' side gives 0.
    ''' </summary>
    Public Function InteriorAngle(ByRef xa As Double, ByRef ya As Double, ByRef xb As Double, ByRef yb As Double, ByRef xc As Double, ByRef yc As Double) As Double
        Dim ux As Double = xa - xb
        Dim uy As Double = ya - yb
        Dim vx As Double = xc - xb
        Dim vy As Double = yc - yb
        Dim limit As Double = _tolerance * MaxOf4(Math.Abs(ux), Math.Abs(uy), Math.Abs(vx), Math.Abs(vy))
        If (Math.Abs(ux) <= limit And Math.Abs(uy) <= limit) Or (Math.Abs(vx) <= limit And Math.Abs(vy) <= limit) Then
            Return 0.0
        End If
        Dim result As Double = ComputeAngle(uy, ux) - ComputeAngle(vy, vx)
        If result < 0.0 Then
            result = result + 2.0 * _pi
        End If
        Return result
    End Function

    ''' <summary>
    ''' Chooses the diagonal of the counterclockwise quadrilateral 0-1-2-3 by the empty circle test:
    ''' 1 when 0-2 is chosen (3 lies outside the circle through 0, 1, 2), -1 when 1-3 is chosen and 0
    ''' when the four points are cocircular within the tolerance. The angles at 0 and 2 decide: if
    ''' their sum is below pi the diagonal 1-3 is the better one.
    ''' </summary>
    Public Function SwapTest(ByRef x0 As Double, ByRef y0 As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double, ByRef y3 As Double) As Integer
        Dim dx10 As Double = x1 - x0, dy10 As Double = y1 - y0, dx30 As Double = x3 - x0, dy30 As Double = y3 - y0
        Dim dx12 As Double = x1 - x2, dy12 As Double = y1 - y2, dx32 As Double = x3 - x2, dy32 As Double = y3 - y2
        Dim limitA As Double = _tolerance * MaxOf4(Math.Abs(dx10), Math.Abs(dy10), Math.Abs(dx30), Math.Abs(dy30))
        Dim limitB As Double = _tolerance * MaxOf4(Math.Abs(dx12), Math.Abs(dy12), Math.Abs(dx32), Math.Abs(dy32))
        ' Cosines (scaled) of the angles at 0 and 2.
        Dim cosA As Double = dx10 * dx30 + dy10 * dy30
        Dim cosB As Double = dx12 * dx32 + dy12 * dy32
        If cosA > limitA And cosB > limitB Then
            Return -1
        End If
        If cosA < -limitA And cosB < -limitB Then
            Return 1
        End If
        ' Otherwise the sign of sin(A + B) decides, with the scaled sines of both angles.
        Dim sinA As Double = dx10 * dy30 - dx30 * dy10
        Dim sinB As Double = dx32 * dy12 - dx12 * dy32
        Dim sinSum As Double = sinA * cosB + sinB * cosA
        Dim limit As Double = _tolerance * MaxOf4(Math.Abs(sinA), Math.Abs(cosB), Math.Abs(sinB), Math.Abs(cosA)) ^ 2
        If sinSum > limit Then
            Return -1
        ElseIf sinSum < -limit Then
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Diameter of the points 1..count: the pair firstIndex, secondIndex (1-based) farthest apart
    ''' and their squared distance. x and y are read at index + offset - 1. Fewer than two points
    ''' set ErrorCode 200.
    ''' </summary>
    Public Sub FindExtremePoints(ByRef count As Integer, ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef firstIndex As Integer, ByRef secondIndex As Integer, ByRef distanceSq As Double)
        Dim i, j As Integer
        Dim dist As Double
        If count < 2 Then
            ErrorCode = 200
            Return
        End If
        distanceSq = -1.0
        For i = 1 To count - 1
            For j = i + 1 To count
                dist = (x(j + xOff - 1) - x(i + xOff - 1)) ^ 2 + (y(j + yOff - 1) - y(i + yOff - 1)) ^ 2
                If dist > distanceSq Then
                    distanceSq = dist
                    firstIndex = i
                    secondIndex = j
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Looks up the edge a-b (either order) in a hash table with direct chaining. records(1..4, r)
    ''' hold the smaller end, the larger end, the stored id and the chain link. A found record gives
    ''' its id in match, leaves its chain and goes onto the free list headed by chainHead; a new
    ''' edge is stored with edgeId and match is 0. Running out of records sets ErrorCode 1.
    ''' </summary>
    Public Sub HashEdge(ByRef a As Integer, ByRef b As Integer, ByRef edgeId As Integer, ByRef vertexCount As Integer, ByRef hashSize As Integer, ByRef recordCapacity As Integer, ByRef chainHead As Integer,
                        ByRef recordCount As Integer, ByRef hashTable() As Integer, ByRef records(,) As Integer, ByRef match As Integer)
        Dim low As Integer = Math.Min(a, b)
        Dim high As Integer = Math.Max(a, b)
        Dim slot As Integer = CInt((CLng(low) * vertexCount + high) Mod hashSize)
        Dim record As Integer = hashTable(slot)
        Dim previous As Integer = 0
        Do While record <> 0
            If records(1, record) = low And records(2, record) = high Then
                match = records(3, record)
                If previous = 0 Then
                    hashTable(slot) = records(4, record)
                Else
                    records(4, previous) = records(4, record)
                End If
                records(4, record) = chainHead
                chainHead = record
                Return
            End If
            previous = record
            record = records(4, record)
        Loop
        If chainHead <> 0 Then
            record = chainHead
            chainHead = records(4, record)
        Else
            If recordCount >= recordCapacity Then
                ErrorCode = 1
                Return
            End If
            recordCount = recordCount + 1
            record = recordCount
        End If
        records(1, record) = low
        records(2, record) = high
        records(3, record) = edgeId
        records(4, record) = hashTable(slot)
        hashTable(slot) = record
        match = 0
    End Sub

    ''' <summary>
    ''' Interior angles of the count consecutive entries from head, which form one cycle.
    ''' </summary>
    Private Sub SetCycleAngles(ByVal head As Integer, ByVal count As Integer, ByRef coords(,) As Double, ByRef edges(,) As Integer, ByRef angles() As Double)
        Dim entry, previous, nextEntry As Integer
        For entry = head To head + count - 1
            previous = If(entry = head, head + count - 1, entry - 1)
            nextEntry = edges(3, entry)
            angles(entry) = InteriorAngle(coords(1, edges(1, previous)), coords(2, edges(1, previous)), coords(1, edges(1, entry)), coords(2, edges(1, entry)),
                                          coords(1, edges(1, nextEntry)), coords(2, edges(1, nextEntry)))
        Next
    End Sub

    ''' <summary>
    ''' One region with an outer boundary and lastLoop holes, whose vertices are 1..nodeCount in
    ''' curve order (outer counterclockwise, holes clockwise). Every edge row is the start vertex,
    ''' polygon 1, the next entry and 0 (no twin). The holes' top and bottom entries go to
    ''' holeVertices, tops first.
    ''' </summary>
    Public Sub BuildFrontFromLoops(ByRef lastLoop As Integer, ByRef curveNodeCounts() As Integer, ByRef coords(,) As Double, ByRef maxLoopNodes As Integer, ByRef maxEdges As Integer,
                                   ByRef maxFrontNodes As Integer, ByRef nodeCount As Integer, ByRef polygonCount As Integer, ByRef vertexCount As Integer, ByRef attachedCount As Integer,
                                   ByRef regionNumbers() As Integer, ByRef loopStart() As Integer, ByRef edges(,) As Integer, ByRef angles() As Double, ByRef holeVertices() As Integer)
        Dim curve, entry As Integer
        nodeCount = 0
        For curve = 1 To lastLoop + 1
            nodeCount = nodeCount + curveNodeCounts(curve)
        Next
        polygonCount = 1
        vertexCount = nodeCount
        attachedCount = 0
        regionNumbers(1) = 1
        If lastLoop + 1 > maxLoopNodes Then
            ErrorCode = 4
            Return
        End If
        If nodeCount > maxEdges Then
            ErrorCode = 5
            Return
        End If
        If 2 * lastLoop > maxFrontNodes Then
            ErrorCode = 6
            Return
        End If
        entry = 1
        For curve = 1 To lastLoop + 1
            loopStart(curve) = entry
            For entry = entry To entry + curveNodeCounts(curve) - 1
                edges(1, entry) = entry
                edges(2, entry) = 1
                edges(3, entry) = entry + 1
                edges(4, entry) = 0
            Next
            edges(3, entry - 1) = loopStart(curve)
            SetCycleAngles(loopStart(curve), curveNodeCounts(curve), coords, edges, angles)
        Next
        If lastLoop > 0 Then
            SortVertices(lastLoop, coords, loopStart, 2, edges, holeVertices)
        End If
    End Sub

    ''' <summary>
    ''' Builds the polygon lists from boundary curves. curveTypes(c) is 0 for the outer boundary of
    ''' a subregion, +K for a hole inside curve K and -K for a nested subregion (hole interface)
    ''' inside curve K. curveNodes holds each curve's vertices in turn; a negative entry marks the
    ''' edge to the next vertex as shared with another curve, and such edges are paired through the
    ''' hash table (an unpaired one sets error 215). Subregions are stored counterclockwise, holes
    ''' clockwise, whatever the input direction; a nested subregion is stored twice, as a polygon
    ''' and as a hole of its container, the two copies being each other's twins. regionNumbers gives
    ''' each polygon its curve, curvePolygon each curve its polygon. increment is not needed here.
    ''' </summary>
    Public Sub BuildFrontFromSegments(ByRef nodeCount As Integer, ByRef coords(,) As Double, ByRef increment As Integer, ByRef curveCount As Integer, ByRef curveNodeCounts() As Integer,
                                      ByRef curveTypes() As Integer, ByRef curveNodes() As Integer, ByRef maxLoopNodes As Integer, ByRef maxEdges As Integer, ByRef maxFrontNodes As Integer,
                                      ByRef polygonCount As Integer, ByRef vertexCount As Integer, ByRef holeCount As Integer, ByRef attachedCount As Integer, ByRef regionNumbers() As Integer,
                                      ByRef loopStart() As Integer, ByRef edges(,) As Integer, ByRef angles() As Double, ByRef holeVertices() As Integer, ByRef hashSize As Integer,
                                      ByRef recordCapacity As Integer, ByRef hashTable() As Integer, ByRef records(,) As Integer, ByRef curvePolygon() As Integer, ByRef errorValue As Integer)
        Dim curve, first, count, copy, m, node, edge, polygon, hole, match, chainHead, recordCount, unpaired, a, b As Integer
        Dim area As Double
        Dim reverse As Boolean
        errorValue = 0
        polygonCount = 0
        holeCount = 0
        attachedCount = 0
        vertexCount = 0
        For curve = 1 To curveCount
            If curveTypes(curve) <= 0 Then
                polygonCount = polygonCount + 1
                curvePolygon(curve) = polygonCount
                regionNumbers(polygonCount) = curve
            End If
            If curveTypes(curve) <> 0 Then
                holeCount = holeCount + 1
            End If
        Next
        If polygonCount + holeCount > maxLoopNodes Then
            errorValue = 4
            Return
        End If
        If 2 * holeCount > maxFrontNodes Then
            errorValue = 6
            Return
        End If
        For m = 0 To hashSize - 1
            hashTable(m) = 0
        Next
        chainHead = 0
        recordCount = 0
        unpaired = 0
        hole = polygonCount
        first = 1
        For curve = 1 To curveCount
            count = curveNodeCounts(curve)
            ' Twice the signed area of the curve as given, positive when counterclockwise.
            area = 0.0
            For m = 0 To count - 1
                a = Math.Abs(curveNodes(first + m))
                b = Math.Abs(curveNodes(first + (m + 1) Mod count))
                area = area + coords(1, a) * coords(2, b) - coords(1, b) * coords(2, a)
            Next
            ' edgeEntry(k) is the polygon-copy entry of input edge k, the twin of the hole copy's.
            Dim edgeEntry(count - 1) As Integer
            For copy = 1 To 2
                If copy = 1 Then
                    If curveTypes(curve) > 0 Then Continue For
                    polygon = curvePolygon(curve)
                    reverse = area < 0.0
                    loopStart(polygon) = vertexCount + 1
                Else
                    If curveTypes(curve) = 0 Then Exit For
                    polygon = curvePolygon(Math.Abs(curveTypes(curve)))
                    reverse = area > 0.0
                    hole = hole + 1
                    loopStart(hole) = vertexCount + 1
                End If
                If vertexCount + count > maxEdges Then
                    errorValue = 5
                    Return
                End If
                For m = 0 To count - 1
                    ' Entry m stands at input node m, or at node count - m when the curve is
                    ' reversed; its edge is then input edge count - m - 1 run backwards.
                    node = If(reverse, (count - m) Mod count, m)
                    edges(1, vertexCount + 1 + m) = Math.Abs(curveNodes(first + node))
                    edges(2, vertexCount + 1 + m) = polygon
                    edges(3, vertexCount + 1 + m) = If(m = count - 1, vertexCount + 1, vertexCount + 2 + m)
                    edges(4, vertexCount + 1 + m) = 0
                Next
                For m = 0 To count - 1
                    edge = If(reverse, (count - m - 1) Mod count, m)
                    If copy = 2 And curveTypes(curve) < 0 Then
                        edges(4, vertexCount + 1 + m) = edgeEntry(edge)
                        edges(4, edgeEntry(edge)) = vertexCount + 1 + m
                    ElseIf curveNodes(first + edge) < 0 Then
                        HashEdge(edges(1, vertexCount + 1 + m), edges(1, edges(3, vertexCount + 1 + m)), vertexCount + 1 + m, nodeCount, hashSize, recordCapacity, chainHead,
                                 recordCount, hashTable, records, match)
                        If match > 0 Then
                            edges(4, vertexCount + 1 + m) = match
                            edges(4, match) = vertexCount + 1 + m
                            unpaired = unpaired - 1
                        Else
                            unpaired = unpaired + 1
                        End If
                    End If
                    If copy = 1 Then edgeEntry(edge) = vertexCount + 1 + m
                Next
                SetCycleAngles(vertexCount + 1, count, coords, edges, angles)
                vertexCount = vertexCount + count
            Next
            first = first + count
        Next
        If unpaired <> 0 Then
            errorValue = 215
            Return
        End If
        If holeCount > 0 Then
            SortVertices(holeCount, coords, loopStart, polygonCount + 1, edges, holeVertices)
        End If
    End Sub

    ''' <summary>
    ''' Lists the vertices of every convex polygon (vertexList from listStart(p), with
    ''' listStart(polygonCount + 1) one past the end) and its area. When weighted it also gives the
    ''' squared width of each polygon, the squared length of the edge that leaves each listed vertex
    ''' and, for each vertex, the smallest of these over all edges that meet it. work needs room for
    ''' the x and y values of the largest polygon's strictly convex corners, or ErrorCode 7 is set.
    ''' </summary>
    Public Sub PrepareTriangulation(ByRef weighted As Boolean, ByRef nodeCount As Integer, ByRef polygonCount As Integer, ByRef workSize As Integer, ByRef coords(,) As Double,
                                    ByRef loopStart() As Integer, ByRef edges(,) As Integer, ByRef angles() As Double, ByRef vertexList() As Integer, vertexOffset As Integer,
                                    ByRef listStart() As Integer, startOffset As Integer, ByRef widthSq() As Double, widthOffset As Integer, ByRef edgeSize() As Double, edgeOffset As Integer,
                                    ByRef nodeSize() As Double, nodeOffset As Integer, ByRef areas() As Double, ByRef work() As Double, workOffset As Integer)
        Dim polygon, entry, position, corners, maxCorners, firstPos, lastPos, a, b, widthA, widthB As Integer
        Dim length As Double
        Dim limit As Double = _pi - _tolerance
        position = 0
        maxCorners = 0
        For polygon = 1 To polygonCount
            listStart(polygon + startOffset - 1) = position + 1
            corners = 0
            entry = loopStart(polygon)
            Do
                position = position + 1
                vertexList(position + vertexOffset - 1) = edges(1, entry)
                If angles(entry) < limit Then corners = corners + 1
                entry = edges(3, entry)
            Loop While entry <> loopStart(polygon)
            maxCorners = Math.Max(maxCorners, corners)
        Next
        listStart(polygonCount + 1 + startOffset - 1) = position + 1
        If 2 * maxCorners > workSize Then
            ErrorCode = 7
            Return
        End If
        For polygon = 1 To polygonCount
            ' Straight corners (angle pi) are left out, so the width search sees a strictly convex
            ' polygon; they do not change the area.
            corners = 0
            entry = loopStart(polygon)
            Do
                If angles(entry) < limit Then
                    work(workOffset + corners) = coords(1, edges(1, entry))
                    corners = corners + 1
                End If
                entry = edges(3, entry)
            Loop While entry <> loopStart(polygon)
            corners = 0
            Do
                If angles(entry) < limit Then
                    work(workOffset + maxCorners + corners) = coords(2, edges(1, entry))
                    corners = corners + 1
                End If
                entry = edges(3, entry)
            Loop While entry <> loopStart(polygon)
            areas(polygon) = 0.5 * ComputeWeightedSum(corners, work, workOffset, work, workOffset + maxCorners)
            If weighted Then
                SearchBestCandidate(corners, work, workOffset, work, workOffset + maxCorners, widthA, widthB, widthSq(polygon + widthOffset - 1))
                If ErrorCode <> 0 Then Return
            End If
        Next
        If Not weighted Then Return
        For a = 1 To nodeCount
            nodeSize(a + nodeOffset - 1) = Double.MaxValue
        Next
        For polygon = 1 To polygonCount
            firstPos = listStart(polygon + startOffset - 1)
            lastPos = listStart(polygon + 1 + startOffset - 1) - 1
            For position = firstPos To lastPos
                a = vertexList(position + vertexOffset - 1)
                b = vertexList(If(position = lastPos, firstPos, position + 1) + vertexOffset - 1)
                length = (coords(1, b) - coords(1, a)) ^ 2 + (coords(2, b) - coords(2, a)) ^ 2
                edgeSize(position + edgeOffset - 1) = length
                nodeSize(a + nodeOffset - 1) = MinOf2(nodeSize(a + nodeOffset - 1), length)
                nodeSize(b + nodeOffset - 1) = MinOf2(nodeSize(b + nodeOffset - 1), length)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Visibility polygon from the eye (xEye, yEye), a vertex of a counterclockwise polygon whose
    ''' other vertices are 0..vertexCount, 0 following the eye. The boundary is swept in angle
    ''' order, keeping the visible part as a stack written over x, y from index 0; ResultCode picks
    ''' the next step (1 left, 2 right, 3 to 6 the scans, 7 done). On return x, y(0..visibleCount)
    ''' hold the visible polygon and visible(i) is k for input vertex k, or -k for a point inside
    ''' the edge from k-1 to k.
    ''' </summary>
    Public Sub BuildVisiblePolygon(ByRef xEye As Double, ByRef yEye As Double, ByRef vertexCount As Integer, ByRef x() As Double, xOff As Integer, ByRef y() As Double, yOff As Integer,
                                   ByRef visibleCount As Integer, ByRef visible() As Integer, visibleOff As Integer)
        Dim index As Integer
        Dim steps As Integer = 0
        Fraction = xEye
        PivotY = yEye
        EdgeCount = vertexCount
        ' Set when the eye is a vertex of the polygon, the first and last vertex then differing.
        IsConverged = x(xOff) <> x(vertexCount + xOff) Or y(yOff) <> y(vertexCount + yOff)
        visible(visibleOff) = 0
        OutputIndex = 0
        CurrentIndex = 1
        If ComputeEdgeFlag(x(1 + xOff), y(1 + yOff), xEye, yEye, x(xOff), y(yOff), 0.0) = -1 Then
            OutputIndex = 1
            visible(1 + visibleOff) = 1
            ResultCode = 1
        Else
            ResultCode = 3
        End If
        Do While ResultCode <> 7
            ' The steps move CurrentIndex on, so more of them than this mean a polygon that is
            ' not simple.
            steps = steps + 1
            If steps > 4 * vertexCount + 10 Then
                ErrorCode = 206
                Return
            End If
            Select Case ResultCode
                Case 1
                    VisibleLeft(x, xOff, y, yOff, visible, visibleOff)
                Case 2
                    VisibleRight(x, xOff, y, yOff, visible, visibleOff)
                Case 3
                    TriangulateLeft(x, xOff, y, yOff, visible, visibleOff)
                Case 4
                    TriangulateRight(x, xOff, y, yOff, visible, visibleOff)
                Case 5
                    TriangulateUpper(x, xOff, y, yOff, visible, visibleOff)
                Case 6
                    TriangulateLower(x, xOff, y, yOff, visible, visibleOff)
            End Select
            If ErrorCode <> 0 Then Return
        Loop
        visibleCount = OutputIndex
        ' The scans tag entries by vertexCount; the tags are removed here.
        For index = 0 To visibleCount
            If visible(index + visibleOff) > vertexCount Then
                visible(index + visibleOff) = visible(index + visibleOff) - vertexCount
            ElseIf visible(index + visibleOff) < -vertexCount Then
                visible(index + visibleOff) = visible(index + visibleOff) + vertexCount
            End If
        Next
    End Sub

    ''' <summary>
    ''' Where the boundary goes after vertex c, reached along an edge through p, as seen from the
    ''' eye: 1 when the next vertex n lies further counterclockwise, 2 when it comes back clockwise
    ''' in front of the edge p-c (the eye's side), 3 when it goes behind that edge or straight away
    ''' from the eye past c.
    ''' </summary>
    Private Function NextSweepStep(ByVal xn As Double, ByVal yn As Double, ByVal xp As Double, ByVal yp As Double, ByVal xc As Double, ByVal yc As Double) As Integer
        Select Case ComputeEdgeFlag(xn, yn, Fraction, PivotY, xc, yc, 0.0)
            Case -1
                Return 1
            Case 0
                Return If((xn - Fraction) * (xc - Fraction) + (yn - PivotY) * (yc - PivotY) > (xc - Fraction) ^ 2 + (yc - PivotY) ^ 2, 3, 2)
        End Select
        Return If(ComputeEdgeFlag(xn, yn, xp, yp, xc, yc, 0.0) = -1, 2, 3)
    End Function

    ''' <summary>
    ''' Sweep step while the boundary turns left around the eye: the top of the stack is vertex
    ''' CurrentIndex and the entry below it lies on the edge that reaches it. Vertices are pushed
    ''' while the angle grows. A turn back goes to the right step (2) when it comes in front of the
    ''' last edge, else to the scan behind the top (3). Crossing the ray from the eye through the
    ''' last vertex pushes the crossing and goes to the scan outside the eye's corner (4).
    ''' </summary>
    Public Sub VisibleLeft(ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef nabor As Integer(), naborOff As Integer)
        Dim nextIndex, side As Integer
        Dim crossX, crossY As Double
        Dim crossed As Boolean
        Do
            If CurrentIndex = EdgeCount Then
                ResultCode = 7
                Return
            End If
            nextIndex = CurrentIndex + 1
            side = NextSweepStep(x(nextIndex + xOff), y(nextIndex + yOff), x(OutputIndex - 1 + xOff), y(OutputIndex - 1 + yOff), x(CurrentIndex + xOff), y(CurrentIndex + yOff))
            If side <> 1 Then
                ResultCode = side
                CurrentIndex = nextIndex
                Return
            End If
            If IsConverged And nextIndex < EdgeCount Then
                SegmentsIntersect(1, Fraction, PivotY, x(EdgeCount + xOff), y(EdgeCount + yOff), x(CurrentIndex + xOff), y(CurrentIndex + yOff), x(nextIndex + xOff), y(nextIndex + yOff),
                                  crossX, crossY, crossed)
                side = ComputeEdgeFlag(x(nextIndex + xOff), y(nextIndex + yOff), Fraction, PivotY, x(EdgeCount + xOff), y(EdgeCount + yOff), 0.0)
                If crossed And side = 0 Then
                    ' The next vertex lies on that ray: it is kept and the scan starts after it.
                    CurrentIndex = nextIndex
                    OutputIndex = OutputIndex + 1
                    x(OutputIndex + xOff) = x(CurrentIndex + xOff)
                    y(OutputIndex + yOff) = y(CurrentIndex + yOff)
                    nabor(OutputIndex + naborOff) = CurrentIndex
                    ResultCode = 4
                    Return
                ElseIf crossed And side = -1 Then
                    ' The crossing is pushed and may overwrite the next vertex, so that vertex, where
                    ' the scan goes on, is kept in Scale/TargetY.
                    Scale = x(nextIndex + xOff)
                    TargetY = y(nextIndex + yOff)
                    OutputIndex = OutputIndex + 1
                    x(OutputIndex + xOff) = crossX
                    y(OutputIndex + yOff) = crossY
                    nabor(OutputIndex + naborOff) = -nextIndex
                    CurrentIndex = nextIndex
                    ResultCode = 4
                    Return
                End If
            End If
            CurrentIndex = nextIndex
            OutputIndex = OutputIndex + 1
            x(OutputIndex + xOff) = x(CurrentIndex + xOff)
            y(OutputIndex + yOff) = y(CurrentIndex + yOff)
            nabor(OutputIndex + naborOff) = CurrentIndex
        Loop
    End Sub

    ''' <summary>
    ''' Sweep step while the edge that ends at vertex CurrentIndex runs back clockwise in front of
    ''' the stack. Entries hidden by it are popped down to the stack segment that the ray from the
    ''' eye through the vertex meets; the point hit there and the vertex are pushed. If the edge
    ''' passes through a stack segment into the pocket behind it, the stack keeps the segment's near
    ''' end, the crossing goes to Scale/TargetY and the scan for the way out (6) follows; a vertex
    ''' behind a stack vertex, or behind vertex 0 once the whole stack is popped, leads to the scan
    ''' behind the top (3).
    ''' </summary>
    Public Sub VisibleRight(ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef nabor As Integer(), naborOff As Integer)
        Dim j, edgeIndex, keep As Integer
        Dim px, py, cx, cy, xA, yA, xB, yB, ux, uy, t, denom As Double
        Dim crossed, onStack, goLeft, behind As Boolean
        Do
            cx = x(CurrentIndex + xOff)
            cy = y(CurrentIndex + yOff)
            px = x(CurrentIndex - 1 + xOff)
            py = y(CurrentIndex - 1 + yOff)
            ' A crossing pushed by the left step over the vertex before this one: that vertex is
            ' in Scale/TargetY.
            If OutputIndex = CurrentIndex - 1 AndAlso nabor(OutputIndex + naborOff) < 0 Then
                px = Scale
                py = TargetY
            End If
            j = OutputIndex
            Do
                If j = 0 Then
                    OutputIndex = 0
                    ResultCode = 3
                    Return
                End If
                xA = x(j - 1 + xOff)
                yA = y(j - 1 + yOff)
                xB = x(j + xOff)
                yB = y(j + yOff)
                ' A proper crossing of the edge p-c with the stack segment a-b.
                If ComputeEdgeFlag(xA, yA, px, py, cx, cy, 0.0) * ComputeEdgeFlag(xB, yB, px, py, cx, cy, 0.0) = -1 AndAlso
                   ComputeEdgeFlag(px, py, xA, yA, xB, yB, 0.0) * ComputeEdgeFlag(cx, cy, xA, yA, xB, yB, 0.0) = -1 Then
                    denom = (cx - px) * (yB - yA) - (cy - py) * (xB - xA)
                    t = ((xA - px) * (yB - yA) - (yA - py) * (xB - xA)) / denom
                    OutputIndex = j - 1
                    Scale = px + t * (cx - px)
                    TargetY = py + t * (cy - py)
                    ResultCode = 6
                    Return
                End If
                If ComputeEdgeFlag(xA, yA, Fraction, PivotY, cx, cy, 0.0) >= 0 Then Exit Do
                j = j - 1
            Loop
            ' The ray from the eye through c meets a-b at u: a or b itself when it lies on the ray,
            ' which then stays on the stack (up to keep), else a point inside the segment.
            ux = xA
            uy = yA
            keep = j - 1
            onStack = True
            If ComputeEdgeFlag(xA, yA, Fraction, PivotY, cx, cy, 0.0) = 1 Then
                If ComputeEdgeFlag(xB, yB, Fraction, PivotY, cx, cy, 0.0) = 0 Then
                    ux = xB
                    uy = yB
                    keep = j
                Else
                    SegmentsIntersect(1, Fraction, PivotY, cx, cy, xA, yA, xB, yB, ux, uy, crossed)
                    onStack = Not crossed
                    If onStack Then
                        ux = xA
                        uy = yA
                    End If
                End If
            End If
            If (cx - Fraction) ^ 2 + (cy - PivotY) ^ 2 > ((ux - Fraction) ^ 2 + (uy - PivotY) ^ 2) * (1.0 + _tolerance) Then
                ' c lies behind u, the edge having passed an end of the segment: behind a stack
                ' vertex (scan behind the top, 3) or in the pocket behind the point u (6).
                If onStack Then
                    OutputIndex = keep
                    ResultCode = 3
                Else
                    OutputIndex = j - 1
                    Scale = ux
                    TargetY = uy
                    ResultCode = 6
                End If
                Return
            End If
            ' c is in front. If the boundary turns counterclockwise at c it faces the eye again and
            ' the left step follows, unless it turns behind the edge p-c, which faces away from
            ' the eye: then c stays off the stack and the scan of the pocket between c and the
            ' stack top follows (5), with p in Scale/TargetY. Otherwise this step goes on.
            goLeft = CurrentIndex = EdgeCount
            behind = False
            If Not goLeft Then
                goLeft = ComputeEdgeFlag(x(CurrentIndex + 1 + xOff), y(CurrentIndex + 1 + yOff), Fraction, PivotY, cx, cy, 0.0) = -1
                behind = goLeft AndAlso ComputeEdgeFlag(x(CurrentIndex + 1 + xOff), y(CurrentIndex + 1 + yOff), px, py, cx, cy, 0.0) = -1
            End If
            OutputIndex = keep
            If Not onStack Then
                edgeIndex = nabor(j + naborOff)
                If edgeIndex > EdgeCount Then
                    edgeIndex = edgeIndex - EdgeCount
                ElseIf edgeIndex < -EdgeCount Then
                    edgeIndex = edgeIndex + EdgeCount
                End If
                OutputIndex = OutputIndex + 1
                x(OutputIndex + xOff) = ux
                y(OutputIndex + yOff) = uy
                nabor(OutputIndex + naborOff) = -Math.Abs(edgeIndex)
            End If
            If behind Then
                Scale = px
                TargetY = py
                CurrentIndex = CurrentIndex + 1
                ResultCode = 5
                Return
            End If
            OutputIndex = OutputIndex + 1
            x(OutputIndex + xOff) = cx
            y(OutputIndex + yOff) = cy
            nabor(OutputIndex + naborOff) = CurrentIndex
            If goLeft Then
                ResultCode = 1
                Return
            End If
            CurrentIndex = CurrentIndex + 1
        Loop
    End Sub

    ''' <summary>
    ''' Adds points along the visible polygon's boundary edges so that no edge subtends more than
    ''' spacing at the eye, up to lastIndex + 1 points in all. x, y(0..visibleCount) are read at
    ''' index + offset - 1 and visible(i) at i + offset, and all three are rewritten with the
    ''' result, 0..newCount. angles(i) gets the angle at the eye from point 0 to point i. An added
    ''' point is tagged -k for the input edge from k-1 to k; an edge that does not lie along one
    ''' input edge (a ray from the eye) gets none.
    ''' </summary>
    Public Sub InsertSpacedPoints(ByRef spacing As Double, ByRef xEye As Double, ByRef yEye As Double, ByRef visibleCount As Integer, ByRef x() As Double, xOff As Integer,
                                  ByRef y() As Double, yOff As Integer, ByRef visible() As Integer, visibleOff As Integer, ByRef lastIndex As Integer, ByRef newCount As Integer,
                                  ByRef angles() As Double, angleOff As Integer)
        Dim px As New List(Of Double), py As New List(Of Double), tags As New List(Of Integer), theta As New List(Of Double)
        Dim i, k, parts, edge As Integer
        Dim qx, qy, ox, oy, dx, dy, sweep, angle, dirX, dirY, s As Double
        px.Add(x(xOff - 1))
        py.Add(y(yOff - 1))
        tags.Add(visible(visibleOff))
        theta.Add(0.0)
        For i = 1 To visibleCount
            ox = x(i - 1 + xOff - 1) - xEye
            oy = y(i - 1 + yOff - 1) - yEye
            qx = x(i + xOff - 1) - xEye
            qy = y(i + yOff - 1) - yEye
            ' The visible polygon is swept in angle order, so each sweep is taken as non-negative.
            sweep = MaxOf2(Math.Atan2(ox * qy - oy * qx, ox * qx + oy * qy), 0.0)
            edge = Math.Abs(visible(i + visibleOff))
            If sweep > spacing And (visible(i - 1 + visibleOff) = edge - 1 Or visible(i - 1 + visibleOff) = -edge) Then
                parts = CInt(Math.Ceiling(sweep / spacing))
                parts = Math.Max(1, Math.Min(parts, lastIndex - px.Count - visibleCount + i + 1))
                dx = qx - ox
                dy = qy - oy
                For k = 1 To parts - 1
                    angle = k * sweep / parts
                    dirX = ox * Math.Cos(angle) - oy * Math.Sin(angle)
                    dirY = ox * Math.Sin(angle) + oy * Math.Cos(angle)
                    s = (oy * dirX - ox * dirY) / (dirY * dx - dirX * dy)
                    px.Add(xEye + ox + s * dx)
                    py.Add(yEye + oy + s * dy)
                    tags.Add(-edge)
                    theta.Add(theta(theta.Count - 1) + sweep / parts)
                Next
                theta.Add(theta(theta.Count - 1) + sweep / parts)
            Else
                theta.Add(theta(theta.Count - 1) + sweep)
            End If
            px.Add(x(i + xOff - 1))
            py.Add(y(i + yOff - 1))
            tags.Add(visible(i + visibleOff))
        Next
        newCount = px.Count - 1
        For i = 0 To newCount
            x(i + xOff - 1) = px(i)
            y(i + yOff - 1) = py(i)
            visible(i + visibleOff) = tags(i)
            angles(i + angleOff - 1) = theta(i)
        Next
    End Sub

    ''' <summary>
    ''' Voronoi neighbours of the eye among the points 0..count, which are in increasing angle
    ''' order around it: the points whose bisector with the eye bounds the eye's Voronoi cell
    ''' within that sweep. Their indices go to neighbours(0..neighbourCount) in angle order;
    ''' xCell, yCell (read at index + offset - 1) hold the cell's corners, relative to the eye.
    ''' </summary>
    Public Sub ComputeAngles(ByRef xEye As Double, ByRef yEye As Double, ByRef count As Integer, ByRef x() As Double, xOff As Integer, ByRef y() As Double, yOff As Integer,
                             ByRef neighbourCount As Integer, ByRef neighbours() As Integer, neighbourOff As Integer, ByRef xCell() As Double, xCellOff As Integer,
                             ByRef yCell() As Double, yCellOff As Integer)
        Dim i, top As Integer
        Dim qx, qy, rq, ax, ay, ra, det, limit As Double
        ' A cell corner at infinity (bisectors that never meet within the sweep) is never removed.
        Dim atInfinity(count) As Boolean
        top = 0
        neighbours(neighbourOff) = 0
        For i = 1 To count
            qx = x(i + xOff - 1) - xEye
            qy = y(i + yOff - 1) - yEye
            ' The half-plane of the eye against point q is x.q <= rq.
            rq = (qx * qx + qy * qy) / 2.0
            Do
                If top >= 1 AndAlso Not atInfinity(top) AndAlso xCell(top + xCellOff - 1) * qx + yCell(top + yCellOff - 1) * qy >= rq * (1.0 - _tolerance) Then
                    top = top - 1
                    Continue Do
                End If
                ax = x(neighbours(top + neighbourOff) + xOff - 1) - xEye
                ay = y(neighbours(top + neighbourOff) + yOff - 1) - yEye
                ra = (ax * ax + ay * ay) / 2.0
                det = ax * qy - ay * qx
                limit = _tolerance * (ax * ax + ay * ay + qx * qx + qy * qy)
                If Math.Abs(det) <= limit And ax * qx + ay * qy > 0.0 Then
                    ' Same direction: only the nearer point can be a neighbour.
                    If rq >= ra Then Exit Do
                    If top = 0 Then
                        neighbours(neighbourOff) = i
                        Exit Do
                    End If
                    top = top - 1
                    Continue Do
                End If
                top = top + 1
                neighbours(top + neighbourOff) = i
                atInfinity(top) = det <= limit
                If Not atInfinity(top) Then
                    xCell(top + xCellOff - 1) = (ra * qy - rq * ay) / det
                    yCell(top + yCellOff - 1) = (ax * rq - qx * ra) / det
                End If
                Exit Do
            Loop
        Next
        neighbourCount = top
    End Sub

End Class
