' Splits edge loops at high-angle corners, triangulates polygons, links neighbouring triangles and
' turns node weights into target spacings. Edges are columns of an integer table: row 3 is the
' next edge of the same loop and row 4 is the twin edge. Errors go through the shared ErrorCode
' field, with 6 meaning the integer workspace is too small and 7 the real one, and every caller
' stops as soon as it is nonzero. EliminateNodes calls SolveBlock to pick split points and then
' FlipEdge to apply them, while OrderNodes hands each polygon to Triangulate. HeapSortWeights
' relies on SiftDown and SiftUpIndex, which keep heap and heapPosition as inverse permutations.
Partial Friend Class Triangulator

    ''' <summary>
    ''' Chooses one or two vertices to connect to the start vertex of startEdge across its loop,
    ''' inserting new vertices on loop edges when the chosen points are not existing vertices. The
    ''' choice comes back in primaryVertex and secondaryVertex, with secondaryVertex set to 0 when
    ''' there is none.
    ''' </summary>
    Public Sub SolveBlock(ByRef startEdge As Integer, ByRef spacing As Double, ByRef angleTolerance As Double, ByRef vertexCount As Integer, ByRef vertexCapacity As Integer,
                          ByRef edgeCount As Integer, ByRef edgeCapacity As Integer, ByRef intWorkSize As Integer, ByRef realWorkSize As Integer, ByRef coords(,) As Double,
                          ByRef edges(,) As Integer, ByRef edgeValues() As Double, ByRef primaryVertex As Integer, ByRef secondaryVertex As Integer, ByRef intWork() As Integer,
                          ByVal intOffset As Integer, ByRef realWork() As Double)

        Dim vertexRow As Integer = 1
        Dim nextRow As Integer = 3
        Dim loopLength As Integer = 0
        Dim visibleCount, bestStart, bestEnd, candidateCount, newCount As Integer
        Dim bestAngle As Double
        Dim vertex, entry, index, intBase, mapBase, flagBase, pointCount, xBase, yBase As Integer
        Dim valueBase, angleBase, weightBase, scratchBase As Integer
        Dim baseX, baseY As Double
        Dim edge As Integer = startEdge
        ' Counts the other edges of the loop, so a triangle loop gives loopLength 2.
        Do
            edge = edges(nextRow, edge)
            If edge = startEdge Then Exit Do
            loopLength = loopLength + 1
        Loop
        ' Makes a size estimate for the work arrays: the loop's edges plus the whole part of
        ' startEdge's value divided by spacing.
        pointCount = CInt(loopLength + Int(edgeValues(startEdge) / spacing))
        vertex = edges(vertexRow, startEdge)
        baseX = coords(1, vertex)
        baseY = coords(2, vertex)
        If pointCount + loopLength > intWorkSize Then
            ErrorCode = 6
            Exit Sub
        End If
        If pointCount + pointCount > realWorkSize Then
            ErrorCode = 7
            Exit Sub
        End If
        ' Integer workspace holds the point-to-edge entries from intBase and a map of loop edges
        ' from mapBase; real workspace holds x from xBase and y from yBase.
        intBase = 1
        mapBase = intBase + pointCount
        xBase = 1
        yBase = xBase + pointCount
        ' Copies the loop's vertices in order, starting after startEdge, and records in the map
        ' which edge each one starts.
        edge = edges(nextRow, startEdge)
        For index = 0 To loopLength - 1
            vertex = edges(vertexRow, edge)
            realWork(xBase + index) = coords(1, vertex)
            realWork(yBase + index) = coords(2, vertex)
            intWork(intOffset + mapBase + index) = edge
            edge = edges(nextRow, edge)
        Next
        BuildVisiblePolygon(baseX, baseY, loopLength - 1, realWork, xBase, realWork, yBase, visibleCount, intWork, intOffset + intBase)
        If ErrorCode = 0 Then
            ' Recomputes the point count from the visible polygon's size, so later areas are laid
            ' out for what BuildVisiblePolygon actually kept.
            pointCount = pointCount - loopLength + visibleCount + 1
            valueBase = yBase + pointCount
            If valueBase + pointCount - 1 > realWorkSize Then
                ErrorCode = 7
                Exit Sub
            End If
            InsertSpacedPoints(spacing, baseX, baseY, visibleCount, realWork, xBase + 1, realWork, yBase + 1, intWork, intOffset + intBase, pointCount - 1, newCount, realWork, valueBase + 1)
            realWork(valueBase + newCount) = edgeValues(startEdge)
            ' Turns map indices into edge numbers. An entry of 2 becomes map slot 2. A negative
            ' entry e becomes the negated edge in map slot -e-1, so -1 becomes minus the edge in
            ' slot 0; the sign survives and later means the point must be inserted on that edge.
            For index = intBase To intBase + newCount
                entry = intWork(intOffset + index)
                If entry >= 0 Then
                    intWork(intOffset + index) = intWork(intOffset + mapBase + entry)
                Else
                    intWork(intOffset + index) = -intWork(intOffset + mapBase - entry - 1)
                End If
            Next
            ' Flags, angles and weights are placed directly after the used part of each workspace.
            flagBase = intBase + newCount + 1
            angleBase = valueBase + newCount + 1
            weightBase = angleBase + newCount + 1
            If flagBase + newCount > intWorkSize Then
                ErrorCode = 6
                Exit Sub
            End If
            If weightBase + newCount > realWorkSize Then
                ErrorCode = 7
                Exit Sub
            End If
            ComputeAngles(baseX, baseY, newCount, realWork, xBase + 1, realWork, yBase + 1, candidateCount, intWork, intOffset + flagBase, realWork, angleBase + 1, realWork, weightBase + 1)
            If ErrorCode = 0 Then
                ' The angle area is reused as scratch for FindBestSplit, so the angles must not be
                ' needed after ComputeAngles.
                scratchBase = angleBase
                ' Drops the last candidate if it is the final point and the first if it is point
                ' 0, so the two loop neighbours of the base vertex are never chosen.
                If intWork(intOffset + flagBase + candidateCount) = newCount Then
                    candidateCount = candidateCount - 1
                End If
                If intWork(intOffset + flagBase) = 0 Then
                    flagBase = flagBase + 1
                    candidateCount = candidateCount - 1
                End If
                FindBestSplit(angleTolerance + angleTolerance, baseX, baseY, newCount, realWork, xBase + 1, realWork, yBase + 1, intWork, intOffset + intBase,
                              realWork, valueBase + 1, candidateCount, intWork, intOffset + flagBase, coords, edges, edgeValues, bestAngle, bestEnd, bestStart,
                              realWork, scratchBase + 1)
                ' If the best angle from the filtered candidates is still below tolerance,
                ' searches again with every interior point 1 to newCount-1 as a candidate.
                If bestAngle < angleTolerance Then
                    mapBase = intBase + newCount + 1
                    For index = 1 To newCount - 1
                        intWork(intOffset + mapBase + index - 1) = index
                    Next
                    FindBestSplit(angleTolerance + angleTolerance, baseX, baseY, newCount, realWork, xBase + 1, realWork, yBase + 1, intWork, intOffset + intBase,
                                  realWork, valueBase + 1, newCount - 2, intWork, intOffset + mapBase, coords, edges, edgeValues, bestAngle, bestEnd, bestStart,
                                  realWork, scratchBase + 1)
                End If
                ' A bestStart of -1 means a single connection suffices. A negative entry means the
                ' point lies inside an edge, so a vertex is inserted there first. Otherwise the
                ' stored value is used directly.
                If bestStart = -1 Then
                    secondaryVertex = 0
                ElseIf intWork(intOffset + intBase + bestStart) < 0 Then
                    InsertVertex(realWork(xBase + bestStart), realWork(yBase + bestStart), -intWork(intOffset + intBase + bestStart), vertexCount, vertexCapacity,
                                 edgeCount, edgeCapacity, coords, edges, edgeValues, secondaryVertex)
                    If ErrorCode <> 0 Then Exit Sub
                Else
                    secondaryVertex = intWork(intOffset + intBase + bestStart)
                End If
                If intWork(intOffset + intBase + bestEnd) < 0 Then
                    InsertVertex(realWork(xBase + bestEnd), realWork(yBase + bestEnd), -intWork(intOffset + intBase + bestEnd), vertexCount, vertexCapacity,
                                 edgeCount, edgeCapacity, coords, edges, edgeValues, primaryVertex)
                Else
                    primaryVertex = intWork(intOffset + intBase + bestEnd)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs BuildTriangulation on the first firstCount listed edges. It then splits every later
    ''' listed edge whose value exceeds π plus tolerance, and when extraCount is zero it repeatedly
    ''' splits the loops of each boundary.
    ''' </summary>
    Public Sub EliminateNodes(ByRef spacing As Double, ByRef angleTolerance As Double, ByRef vertexCount As Integer, ByRef boundaryCount As Integer, ByRef vertexCapacity As Integer,
                              ByRef firstCount As Integer, ByRef extraCount As Integer, ByRef edgeCount As Integer, ByRef linkCount As Integer, ByRef edgeCapacity As Integer,
                              ByRef intWorkSize As Integer, ByRef realWorkSize As Integer, ByRef edgeList() As Integer, ByRef coords(,) As Double, ByRef vertexLinks() As Integer,
                              ByRef boundaryStart() As Integer, ByRef edges(,) As Integer, ByRef edgeValues() As Double, ByRef intWork() As Integer, ByVal intOffset As Integer, ByRef realWork() As Double)

        Dim polygonRow As Integer = 2
        Dim nextRow As Integer = 3
        Dim twinRow As Integer = 4
        Dim edge, current, nextEdge, splitEdge, boundary, firstVertex, secondVertex As Integer
        Dim reflexLimit As Double = _pi + _tolerance
        Dim previousInside, currentInside, found As Boolean

        For edge = 1 To firstCount
            BuildTriangulation(edgeList(edge), spacing, angleTolerance, vertexCount, vertexCapacity, edgeCount, edgeCapacity, intWorkSize, realWorkSize, coords,
                               boundaryStart, edges, edgeValues, intWork, intOffset, realWork)
            If ErrorCode <> 0 Then Exit Sub
        Next
        ' The second range of edgeList is firstCount+extraCount long, starting right after the
        ' first firstCount entries.
        For edge = firstCount + 1 To firstCount + firstCount + extraCount
            splitEdge = edgeList(edge)
            If edgeValues(splitEdge) > reflexLimit Then
                SolveBlock(splitEdge, spacing, angleTolerance, vertexCount, vertexCapacity, edgeCount, edgeCapacity, intWorkSize, realWorkSize, coords,
                           edges, edgeValues, firstVertex, secondVertex, intWork, intOffset, realWork)
                If ErrorCode <> 0 Then Exit Sub
                ' The first connection is always applied; the second is applied only when
                ' SolveBlock returned a positive secondaryVertex.
                FlipEdge(splitEdge, firstVertex, boundaryCount, vertexCapacity, linkCount, edgeCapacity, coords, vertexLinks, boundaryStart, edges, edgeValues)
                If ErrorCode <> 0 Then Exit Sub
                If secondVertex > 0 Then
                    FlipEdge(splitEdge, secondVertex, boundaryCount, vertexCapacity, linkCount, edgeCapacity, coords, vertexLinks, boundaryStart, edges, edgeValues)
                End If
                If ErrorCode <> 0 Then Exit Sub
            End If
        Next
        If extraCount = 0 Then
            boundary = 1
            ' The boundary counter advances only when a full walk finds no edge whose twin lies in
            ' the same boundary, so each boundary is reprocessed after every split until none
            ' remain.
            Do While boundary <= boundaryCount
                current = boundaryStart(boundary)
                found = True
                Do While edges(polygonRow, edges(twinRow, current)) <> boundary
                    current = edges(nextRow, current)
                    If current = boundaryStart(boundary) Then
                        boundary = boundary + 1
                        found = False
                        Exit Do
                    End If
                Loop
                If found Then
                    previousInside = True
                    ' Walks on from that edge to the first edge above the angle limit that
                    ' follows, or is, an edge whose twin is in the same boundary.
                    Do
                        nextEdge = edges(nextRow, current)
                        currentInside = (edges(polygonRow, edges(twinRow, nextEdge)) = boundary)
                        If (previousInside Or currentInside) And edgeValues(nextEdge) > reflexLimit Then Exit Do
                        current = nextEdge
                        previousInside = currentInside
                    Loop
                    splitEdge = nextEdge
                    SolveBlock(splitEdge, spacing, angleTolerance, vertexCount, vertexCapacity, edgeCount, edgeCapacity, intWorkSize, realWorkSize, coords,
                               edges, edgeValues, firstVertex, secondVertex, intWork, intOffset, realWork)
                    If ErrorCode <> 0 Then Exit Sub
                    FlipEdge(splitEdge, firstVertex, boundaryCount, vertexCapacity, linkCount, edgeCapacity, coords, vertexLinks, boundaryStart, edges, edgeValues)
                    If ErrorCode <> 0 Then Exit Sub
                    If secondVertex > 0 Then
                        FlipEdge(splitEdge, secondVertex, boundaryCount, vertexCapacity, linkCount, edgeCapacity, coords, vertexLinks, boundaryStart, edges, edgeValues)
                    End If
                    If ErrorCode <> 0 Then Exit Sub
                End If
            Loop
        End If

    End Sub

    ''' <summary>
    ''' Fills neighbours(corner, triangle) with the triangle across the side from that corner to the
    ''' next corner, pairing sides through the hash table in HashEdge.
    ''' </summary>
    Public Sub BuildAdjacency(ByRef vertexCount As Integer, ByRef triangleCount As Integer, ByRef triangles(,) As Integer, ByRef neighbours(,) As Integer, ByRef hashSize As Integer, ByRef recordCapacity As Integer,
                              ByRef hashTable() As Integer, ByRef records(,) As Integer)
        Dim slot, triangle, corner, baseIndex, edgeId, match, neighbour, edgeSide As Integer
        Dim chainHead, recordCount, lastSlot As Integer
        ' Maps each corner to the next one cyclically, so side c runs from corner c to corner c
        ' mod 3 + 1.
        Dim nextCorner(3) As Integer
        nextCorner(1) = 2
        nextCorner(2) = 3
        nextCorner(3) = 1
        chainHead = 0
        recordCount = 0
        lastSlot = hashSize - 1
        For slot = 0 To lastSlot
            hashTable(slot) = 0
        Next

        For triangle = 1 To triangleCount
            ' Side ids are 3·triangle + corner − 1. For example, triangle 4 corner 2 gives 13,
            ' which decodes as 13 \ 3 = 4 and 13 Mod 3 + 1 = 2.
            baseIndex = triangle * 3
            For corner = 1 To 3
                edgeId = baseIndex + corner - 1
                HashEdge(triangles(corner, triangle), triangles(nextCorner(corner), triangle), edgeId, vertexCount, hashSize, recordCapacity, chainHead, recordCount, hashTable, records, match)
                If ErrorCode <> 0 Then Exit Sub
                ' A positive match is the id of a side already recorded with the same vertex pair,
                ' so both triangles are set as each other's neighbours.
                If match > 0 Then
                    neighbour = match \ 3     '三角形編號
                    edgeSide = match Mod 3 + 1
                    neighbours(edgeSide, neighbour) = triangle
                    neighbours(corner, triangle) = neighbour
                End If
            Next
        Next
        ' Clears field 1 of each record on the chain linked through field 4 and starting at
        ' chainHead, so the next pass skips those records.
        Do While chainHead <> 0
            records(1, chainHead) = 0
            chainHead = records(4, chainHead)
        Loop

        ' Sets the neighbour to 0 for each record still marked in field 1, giving that triangle
        ' side no neighbour.
        For slot = 1 To recordCount
            If records(1, slot) <> 0 Then
                neighbour = records(3, slot) \ 3
                edgeSide = records(3, slot) Mod 3 + 1
                neighbours(edgeSide, neighbour) = 0
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the polygon edges, then triangulates each polygon in turn. Triangulate gets the
    ''' coordinates of the corners whose value is below π minus tolerance, plus the full closed list
    ''' of boundary nodes. triangleStart records each polygon's first triangle.
    ''' </summary>
    Public Sub OrderNodes(ByRef vertexCount As Integer, ByRef polygonCount As Integer, ByRef edgeCount As Integer, ByRef vertexCapacity As Integer, ByRef triangleCapacity As Integer,
                          ByRef intWorkSize As Integer, ByRef realWorkSize As Integer, ByRef polygonSpacing() As Double, ByRef coords(,) As Double, ByRef polygonStart() As Integer,
                          ByRef edges(,) As Integer, ByRef edgeValues() As Double, ByRef triangleCount As Integer, ByRef triangles(,) As Integer,
                          ByRef pointOffset() As Integer, ByRef pointCount() As Integer, ByRef triangleStart() As Integer, ByRef intWork() As Integer, ByRef realWork() As Double,
                          ByRef neighbours(,) As Integer)

        Dim vertexRow As Integer = 1
        Dim nextRow As Integer = 3
        Dim polygon, edge, point, reflexCount, nodeCount, xIndex, yIndex, nodeIndex As Integer
        Dim angleLimit As Double
        triangleCount = 0
        angleLimit = _pi - _tolerance
        BuildEdges(vertexCount, polygonCount, edgeCount, vertexCapacity, polygonSpacing, coords, polygonStart, edges, pointOffset, pointCount)
        If ErrorCode <> 0 Then Exit Sub

        For polygon = 1 To polygonCount
            reflexCount = 0
            nodeCount = 0
            edge = polygonStart(polygon)
            Do
                If edgeValues(edge) < angleLimit Then
                    reflexCount = reflexCount + 1
                End If
                ' Each edge contributes its start vertex plus the points placed along it; the sign
                ' of pointCount gives only the direction.
                nodeCount = nodeCount + 1 + Math.Abs(pointCount(edge))
                edge = edges(nextRow, edge)
            Loop While edge <> polygonStart(polygon)
            ' The integer list needs one extra slot and each coordinate array one extra slot,
            ' because the lists are closed by repeating their first entry.
            If nodeCount + 1 > intWorkSize Then
                ErrorCode = 6
                Exit Sub
            End If
            If 2 * reflexCount + 2 > realWorkSize Then
                ErrorCode = 7
                Exit Sub
            End If
            xIndex = 1
            ' The y array starts right after the x array and its closing slot, at position
            ' reflexCount + 2.
            yIndex = xIndex + reflexCount + 1
            nodeIndex = 1
            Do
                point = edges(vertexRow, edge)
                If edgeValues(edge) < angleLimit Then
                    realWork(xIndex) = coords(1, point)
                    realWork(yIndex) = coords(2, point)
                    xIndex = xIndex + 1
                    yIndex = yIndex + 1
                End If
                intWork(nodeIndex) = point
                nodeIndex = nodeIndex + 1
                ' A negative pointCount lists the edge's points in reverse. For example, offset 10
                ' with count −3 gives 12, 11, 10.
                If pointCount(edge) > 0 Then
                    For point = pointOffset(edge) To pointOffset(edge) + pointCount(edge) - 1
                        intWork(nodeIndex) = point
                        nodeIndex = nodeIndex + 1
                    Next
                Else
                    For point = pointOffset(edge) - pointCount(edge) - 1 To pointOffset(edge) Step -1
                        intWork(nodeIndex) = point
                        nodeIndex = nodeIndex + 1
                    Next
                End If
                edge = edges(nextRow, edge)
            Loop While edge <> polygonStart(polygon)
            ' Closes the x, y and node lists by copying their first entries to the end.
            realWork(xIndex) = realWork(1)
            realWork(yIndex) = realWork(reflexCount + 2)
            intWork(nodeIndex) = intWork(1)
            xIndex = 1
            yIndex = xIndex + reflexCount + 1
            nodeIndex = 1
            triangleStart(polygon) = triangleCount + 1
            ' The rest of both workspaces, after the lists built here, is handed on as
            ' Triangulate's own workspace with correspondingly smaller sizes.
            Triangulate(reflexCount, realWork, xIndex, realWork, yIndex, polygonSpacing(polygon), nodeCount, intWork, nodeIndex, 2,
                        vertexCount, triangleCount, vertexCapacity, triangleCapacity, intWorkSize - nodeCount - 1, realWorkSize - 2 * reflexCount - 2,
                        coords, triangles, intWork, nodeCount + 2, realWork, 2 * reflexCount + 3, neighbours)
            If ErrorCode <> 0 Then Exit Sub
        Next
    End Sub

#Region "二元有序段落之排序"
    ''' <summary>
    ''' Repeatedly takes the largest remaining weight and raises each neighbour of that node to at
    ''' least a quarter of it, so weights drop by at most a factor of 4 per neighbour step. For
    ''' example, a node of weight 8 lifts a neighbour of weight 1 to 2. The weights are then
    ''' normalised and turned into spacings.
    ''' </summary>
    Public Sub HeapSortWeights(ByRef targetCount As Integer, ByRef nodeCount As Integer, ByRef firstEdge() As Integer, ByRef edges(,) As Integer, ByRef areas() As Double,
                               ByRef weights() As Double, ByRef spacing() As Double, ByRef heap() As Integer, ByRef heapPosition() As Integer, ByVal offset As Integer)

        Dim endRow As Integer = 2
        Dim nextRow As Integer = 3
        Dim twinRow As Integer = 4
        Dim index, node, edge, neighbour, last As Integer
        Dim ratio As Double = 0.25
        Dim total As Double
        ' heap holds node numbers and heapPosition(node + offset − 1) holds each node's place in
        ' heap; the two are kept as inverses throughout.
        For index = 1 To nodeCount
            heap(index) = index
            heapPosition(index + offset - 1) = index
        Next
        ' Builds the max-heap bottom-up from the last parent, floor(nodeCount / 2).
        For index = CInt(Int(nodeCount / 2)) To 1 Step -1
            SiftDown(index, nodeCount, weights, heap, heapPosition, offset)
        Next
        For last = nodeCount To 2 Step -1
            node = heap(1)
            heap(1) = heap(last)
            heapPosition(heap(1) + offset - 1) = 1
            SiftDown(1, last - 1, weights, heap, heapPosition, offset)
            edge = firstEdge(node)
            Do
                neighbour = edges(twinRow, edge)
                If neighbour > 0 Then
                    neighbour = edges(endRow, neighbour)
                    If weights(neighbour) < weights(node) * ratio Then
                        weights(neighbour) = weights(node) * ratio
                        ' A raised weight can only move its node towards the root, so sifting up
                        ' restores heap order.
                        SiftUpIndex(heapPosition(neighbour + offset - 1), weights, heap, heapPosition, offset)
                    End If
                End If
                edge = edges(nextRow, edge)
            Loop While edge <> firstEdge(node)
        Next
        total = 0
        For index = 1 To nodeCount
            total = total + weights(index) * areas(index)
        Next
        ' After dividing by total, the sum of weight × area is 1. Spacing s = sqrt(2 /
        ' (targetCount·w)) gives right triangles of area s²/2 = 1/(targetCount·w), so summing
        ' area/(s²/2) over nodes gives targetCount. For example, targetCount 100 and w 0.5 give s
        ' = 0.2.
        For index = 1 To nodeCount
            weights(index) = weights(index) / total
            spacing(index) = Math.Sqrt(2 / (targetCount * weights(index)))
        Next
    End Sub
#End Region
#Region "二元有序段落向上排序"
    ''' <summary>
    ''' Moves the item at start up while its key is larger than its parent's key, shifting parents
    ''' down and updating heapPosition for each moved item.
    ''' </summary>
    Public Sub SiftUpIndex(ByRef start As Integer, ByRef keys() As Double, ByRef heap() As Integer, ByRef heapPosition() As Integer, ByVal offset As Integer)
        Dim position As Integer = start
        Dim parent As Integer = CInt(Int(position / 2))
        Dim item As Integer = heap(position)
        Dim key As Double = keys(item)
        Do Until position <= 1 OrElse key <= keys(heap(parent))
            heap(position) = heap(parent)
            heapPosition(heap(position) + offset - 1) = position
            position = parent
            parent = CInt(Int(position / 2))
        Loop
        heap(position) = item
        heapPosition(item + offset - 1) = position
    End Sub
#End Region
#Region "二元列堆向下排序"
    ''' <summary>
    ''' Moves the item at start down a max-heap of count items, swapping in the larger child until
    ''' its key is at least that child's key.
    ''' </summary>
    Public Sub SiftDown(ByRef start As Integer, ByRef count As Integer, ByRef keys() As Double, ByRef heap() As Integer, ByRef heapPosition() As Integer, ByVal offset As Integer)
        Dim position As Integer = start
        Dim child As Integer = 2 * position
        Dim item As Integer = heap(position)
        Dim key As Double = keys(item)
        Do While child <= count
            ' Children are compared after rounding to 12 decimals, so near-equal keys choose the
            ' left child.
            If child < count AndAlso Math.Round(keys(heap(child)), 12) < Math.Round(keys(heap(child + 1)), 12) Then
                child = child + 1
            End If
            If key >= keys(heap(child)) Then Exit Do
            heap(position) = heap(child)
            heapPosition(heap(position) + offset - 1) = position
            position = child
            child = 2 * position '前往下一層
        Loop
        heap(position) = item
        heapPosition(item + offset - 1) = position
    End Sub
#End Region

End Class
