' Maintains a polygon mesh stored in parallel arrays: edges(1,e) is the start node of edge e,
' edges(2,e) its face, edges(3,e) the next edge around that face, and edges(4,e) its twin (0 when
' there is none). faceEdge gives a first edge per face, coords holds node x and y, and angles(e)
' is the corner angle at e's start node. BuildTriangulation cuts a face by the horizontal line
' through a node, lets SolveBlock choose a partner edge, and splices in a diagonal pair.
' RelaxWeights weights and flags faces, then splits flagged faces through InsertVertex and
' FlipEdge until none stays flagged; ComputeAreaSum scores a candidate cut by its sharpest angle.
' LinkEdges works on a separate triangle table and swaps the shared side of two triangles when
' SwapTest returns 1, queueing neighbours on a linked stack; failures in all of these are reported
' through ErrorCode.
Partial Friend Class Triangulator

    ''' <summary>
    ''' Cuts the face of edge along the horizontal line through the edge's start node and passes the
    ''' resulting scratch loop to SolveBlock. It then restores the face's links and, on success,
    ''' inserts a diagonal pair between that node and node(splitEdge). Edge slots edgeCount+1 and +2
    ''' are left for the permanent pair, so the scratch cut uses edge slots +3 to +5 and node slots
    ''' +2 and +3, none of which are counted.
    ''' </summary>
    Public Sub BuildTriangulation(ByRef edge As Integer, ByRef factorA As Double, ByRef factorB As Double, ByRef nodeCount As Integer, ByRef edgeCount As Integer, ByRef maxNodes As Integer, ByRef maxEdges As Integer, ByRef faceCount As Integer, ByRef maxFaces As Integer, ByRef coords(,) As Double, ByRef faceEdge() As Integer, ByRef edges(,) As Integer, ByRef angles() As Double, ByRef work() As Integer, workOffset As Integer, ByRef buffer() As Double)
        Dim splitNode As Integer
        Dim splitEdge As Integer
        Dim backEdge As Integer
        Dim forwardEdge As Integer
        Dim leftSlope As Double
        Dim rightSlope As Double
        Dim rightY As Double
        Dim leftY As Double
        Dim nodeRow As Integer = 1
        Dim faceRow As Integer = 2
        Dim nextRow As Integer = 3
        Dim twinRow As Integer = 4
        Dim leftNext, node, nextEdge, rightEdge, leftEdge, firstEdge As Integer
        Dim current, thirdNode, rightNext, edgeC, edgeA, edgeB As Integer
        Dim xA, rightX, xCross, maxDy, slope, leftX As Double
        Dim xB, yA, yLow, yHigh, yB As Double

        ' Room is needed for the scratch nodes written at nodeCount+2 and nodeCount+3.
        If nodeCount + 3 > maxNodes Then
            ErrorCode = 3
            Return
        End If
        ' Five edge slots are needed: two permanent edges plus three scratch edges.
        If edgeCount + 5 > maxEdges Then
            ErrorCode = 5
            Return
        End If
        Dim face As Integer = edges(faceRow, edge)
        node = edges(nodeRow, edge)
        Dim x0 As Double = coords(1, node)
        Dim y0 As Double = coords(2, node)
        ' maxDy becomes the largest vertical step between consecutive face vertices, so the band
        ' below scales with the face's size.
        maxDy = 0
        firstEdge = faceEdge(face)
        current = firstEdge
        yA = coords(2, edges(nodeRow, current))
        Do
            current = edges(nextRow, current)
            yB = coords(2, edges(nodeRow, current))
            maxDy = MaxOf2(maxDy, Math.Abs(yB - yA))
            yA = yB
        Loop While current <> firstEdge
        ' Vertices inside this band count as lying on the cut line; for example, maxDy = 10 gives
        ' the band y0 ± 10·_tolerance.
        yLow = y0 - _tolerance * maxDy
        yHigh = y0 + _tolerance * maxDy
        leftEdge = 0
        rightEdge = 0
        leftX = 0
        rightX = 0
        firstEdge = faceEdge(face)
        current = firstEdge
        node = edges(nodeRow, current)
        xA = coords(1, node)
        yA = coords(2, node)
        ' A single pass over the boundary keeps the nearest hit right of x0 among edges rising
        ' through yHigh and the nearest hit left of x0 among edges falling through it. Each
        ' segment runs from node(current) to node(next).
        Do
            nextEdge = edges(nextRow, current)
            node = edges(nodeRow, nextEdge)
            xB = coords(1, node)
            yB = coords(2, node)
            If yA <= yHigh And yB > yHigh Then
                ' A rising edge whose lower end lies in the band is hit at that vertex itself, so
                ' the cut meets an existing node rather than a point a rounding error away from
                ' it.
                If yA >= yLow Then
                    If xA > x0 Then
                        If xA < rightX Or rightEdge = 0 Then
                            rightEdge = current
                            rightX = xA
                            rightY = yA
                            rightSlope = (xB - xA) / (yB - yA)
                        ElseIf xA = rightX Then
                            slope = (xB - xA) / (yB - yA)
                            If slope < rightSlope Then
                                rightEdge = current
                                rightY = yA
                                rightSlope = slope
                            End If
                        End If
                    End If
                Else
                    ' Otherwise the crossing with y = y0 is interpolated; for example, A = (2,0),
                    ' B = (6,4) and y0 = 1 give xCross = 1·4/4 + 2 = 3.
                    xCross = (y0 - yA) * (xB - xA) / (yB - yA) + xA
                    If xCross > x0 Then
                        If xCross < rightX Or rightEdge = 0 Then
                            rightEdge = current
                            rightX = xCross
                            rightY = y0
                        End If
                    End If
                End If
            ElseIf yA > yHigh And yB <= yHigh Then
                ' This mirrors the right-hand case: a falling edge is hit at its lower end B when
                ' B is in the band. It keeps the largest x left of x0, and on ties the larger
                ' dx/dy.
                If yB >= yLow Then
                    If xB < x0 Then
                        If xB > leftX Or leftEdge = 0 Then
                            leftEdge = current
                            leftX = xB
                            leftY = yB
                            leftSlope = (xB - xA) / (yB - yA)
                        ElseIf xB = leftX Then
                            slope = (xB - xA) / (yB - yA)
                            If slope > leftSlope Then
                                leftEdge = current
                                leftY = yB
                                leftSlope = slope
                            End If
                        End If
                    End If
                Else
                    xCross = (y0 - yA) * (xB - xA) / (yB - yA) + xA
                    If xCross < x0 Then
                        If xCross > leftX Or leftEdge = 0 Then
                            leftEdge = current
                            leftX = xCross
                            leftY = y0
                        End If
                    End If
                End If
            End If
            current = nextEdge
            xA = xB
            yA = yB
        Loop While current <> firstEdge
        ' Without a hit on both sides the line cannot be drawn across the face, so ErrorCode 218
        ' is set.
        If leftEdge = 0 Or rightEdge = 0 Then
            ErrorCode = 218
            Return
        End If
        ' The original successors are saved so the face can be relinked after SolveBlock has used
        ' the scratch loop.
        leftNext = edges(nextRow, leftEdge)
        rightNext = edges(nextRow, rightEdge)
        ' The two hit points become scratch nodes: nodeCount+2 on the left and nodeCount+3 on the
        ' right.
        coords(1, nodeCount + 2) = leftX
        coords(2, nodeCount + 2) = leftY
        coords(1, nodeCount + 3) = rightX
        coords(2, nodeCount + 3) = rightY
        edgeA = edgeCount + 3
        edgeB = edgeCount + 4
        edgeC = edgeCount + 5
        ' The cut must pass straight through the node, so the angle left-node-right has to lie
        ' within _tolerance of pi; otherwise ErrorCode 219 is set.
        angles(edgeB) = InteriorAngle(leftX, leftY, x0, y0, rightX, rightY)
        If angles(edgeB) < _pi - _tolerance Or _pi + _tolerance < angles(edgeB) Then
            ErrorCode = 219
            Return
        End If
        ' The scratch loop runs leftEdge → edgeA (from the left point) → edgeB (from the node) →
        ' edgeC (from the right point) → rightNext. Every face edge from rightNext round to
        ' leftEdge, plus the cut, therefore closes on the same face number. edgeC takes
        ' rightEdge's twin because it continues along that edge.
        edges(nodeRow, edgeA) = nodeCount + 2
        edges(faceRow, edgeA) = face
        edges(nextRow, edgeA) = edgeB
        edges(twinRow, edgeA) = 0
        edges(nodeRow, edgeB) = edges(nodeRow, edge)
        edges(faceRow, edgeB) = face
        edges(nextRow, edgeB) = edgeC
        edges(twinRow, edgeB) = 0
        edges(nodeRow, edgeC) = nodeCount + 3
        edges(faceRow, edgeC) = face
        edges(nextRow, edgeC) = rightNext
        edges(twinRow, edgeC) = edges(twinRow, rightEdge)
        edges(nextRow, leftEdge) = edgeA
        node = edges(nodeRow, leftEdge)
        ' The corners at the scratch points follow InteriorAngle(previous, vertex, next), matching
        ' angles(e) as the corner at e's start node.
        angles(edgeA) = InteriorAngle(coords(1, node), coords(2, node), leftX, leftY, x0, y0)
        node = edges(nodeRow, rightNext)
        angles(edgeC) = InteriorAngle(x0, y0, rightX, rightY, coords(1, node), coords(2, node))
        ' splitEdge is cleared before SolveBlock reports through it the edge whose start node the
        ' diagonal will reach.
        splitEdge = 0
        SolveBlock(edgeB, factorA, factorB, nodeCount, edgeCount, maxNodes, maxEdges, faceCount, maxFaces, coords, edges, angles, splitEdge, forwardEdge, work, workOffset, buffer)
        ' The scratch links are undone before ErrorCode is checked, so the face is restored even
        ' if SolveBlock failed. If splitEdge now directly follows leftEdge, splitEdge is relinked
        ' to leftNext; otherwise leftEdge gets leftNext back.
        If edges(nextRow, edgeC) <> splitEdge Then
            If edges(nextRow, leftEdge) = splitEdge Then
                edges(nextRow, splitEdge) = leftNext
            Else
                edges(nextRow, leftEdge) = leftNext
            End If
        Else
            ' When splitEdge follows edgeC, rightEdge is relinked to splitEdge and takes back
            ' edgeC's twin, and that twin's back-pointer is repaired if it exists.
            edges(nextRow, leftEdge) = leftNext
            edges(nextRow, rightEdge) = splitEdge
            edges(twinRow, rightEdge) = edges(twinRow, edgeC)
            If edges(twinRow, rightEdge) > 0 Then
                edges(twinRow, edges(twinRow, rightEdge)) = rightEdge
            End If
        End If
        ' On success edge becomes node→splitNode and splitEdge becomes splitNode→node, twins of
        ' each other. backEdge and forwardEdge take over the former successors and twins of edge
        ' and splitEdge. Both new edges carry the original face number, and no new face is
        ' numbered here.
        If ErrorCode = 0 Then
            edgeCount += 2
            backEdge = edgeCount - 1
            forwardEdge = edgeCount
            node = edges(nodeRow, edge)
            splitNode = edges(nodeRow, splitEdge)
            edges(nodeRow, backEdge) = node
            edges(nodeRow, forwardEdge) = splitNode
            edges(faceRow, backEdge) = face
            edges(faceRow, forwardEdge) = face
            edges(nextRow, backEdge) = edges(nextRow, edge)
            edges(nextRow, forwardEdge) = edges(nextRow, splitEdge)
            edges(nextRow, edge) = forwardEdge
            edges(nextRow, splitEdge) = backEdge
            edges(twinRow, backEdge) = edges(twinRow, edge)
            edges(twinRow, forwardEdge) = edges(twinRow, splitEdge)
            edges(twinRow, edge) = splitEdge
            edges(twinRow, splitEdge) = edge
            ' Twin back-pointers are rewritten only for values above 0, because 0 marks an edge
            ' without a twin.
            If edges(twinRow, backEdge) > 0 Then
                edges(twinRow, edges(twinRow, backEdge)) = backEdge
            End If
            If edges(twinRow, forwardEdge) > 0 Then
                edges(twinRow, edges(twinRow, forwardEdge)) = forwardEdge
            End If
            ' The corner at node is split in two: backEdge gets the part between splitNode and the
            ' old next vertex, and edge keeps the rest. The corner at splitNode is divided the
            ' same way between forwardEdge and splitEdge.
            thirdNode = edges(nodeRow, edges(nextRow, backEdge))
            angles(backEdge) = InteriorAngle(coords(1, splitNode), coords(2, splitNode), coords(1, node), coords(2, node), coords(1, thirdNode), coords(2, thirdNode))
            angles(edge) = angles(edge) - angles(backEdge)
            thirdNode = edges(nodeRow, edges(nextRow, forwardEdge))
            angles(forwardEdge) = InteriorAngle(coords(1, node), coords(2, node), coords(1, splitNode), coords(2, splitNode), coords(1, thirdNode), coords(2, thirdNode))
            angles(splitEdge) = angles(splitEdge) - angles(forwardEdge)
        End If
    End Sub

    ''' <summary>
    ''' Checks the side shared by tri(1) (position side(1)) and tri(2) (position side(2)) and, if
    ''' SwapTest returns 1, turns it. Corner next1 of tri(1) becomes tri(2)'s far vertex and corner
    ''' next2 of tri(2) becomes tri(1)'s far vertex. stack links triangles into a list headed by
    ''' stackTop, with -1 meaning not listed.
    ''' </summary>
    Public Sub LinkEdges(ByRef tri() As Integer, ByRef side() As Integer, ByRef triCount As Integer, ByRef stackTop As Integer, ByRef nodeCount As Integer, ByRef coords(,) As Double, ByRef vertices(,) As Integer, ByRef neighbours(,) As Integer, ByRef stack() As Integer, stackOffset As Integer)
        Dim next2, next1, neighbour, vNext1, vPrev1, v1, vPrev2, prev1, prev2 As Integer
        Dim k As Integer
        Dim adjacent As Integer = neighbours(side(1), tri(1))
        ' The triangle across side(1) is marked as not listed before the test, even when no swap
        ' follows.
        stack(adjacent + stackOffset - 1) = -1
        ' The positions before and after each shared side in the 1..3 corner cycle come from
        ' WrapIndex.
        prev1 = WrapIndex(side(1) - 1, 1, 3)
        next1 = WrapIndex(side(1) + 1, 1, 3)
        prev2 = WrapIndex(side(2) - 1, 1, 3)
        next2 = WrapIndex(side(2) + 1, 1, 3)
        v1 = vertices(side(1), tri(1))
        vNext1 = vertices(next1, tri(1))
        vPrev1 = vertices(prev1, tri(1))
        vPrev2 = vertices(prev2, tri(2))
        ' Any result other than 1 from SwapTest leaves both triangles unchanged.
        If SwapTest(coords(1, vPrev2), coords(2, vPrev2), coords(1, vNext1), coords(2, vNext1), coords(1, vPrev1), coords(2, vPrev1), coords(1, v1), coords(2, v1)) <> 1 Then
            Return
        End If
        ' The four outer neighbours, two per triangle, are pushed so their sides can be checked
        ' again. Indices above triCount and triangles already marked as listed are skipped.
        neighbour = neighbours(prev1, tri(1))
        For k = 1 To 4
            If k = 2 Then
                neighbour = neighbours(next1, tri(1))
            ElseIf k = 3 Then
                neighbour = neighbours(prev2, tri(2))
            ElseIf k = 4 Then
                neighbour = neighbours(next2, tri(2))
            End If
            If neighbour <= triCount AndAlso stack(neighbour + stackOffset - 1) = -1 Then
                stack(neighbour + stackOffset - 1) = stackTop
                stackTop = neighbour
            End If
        Next
        ' neighbours(side(2), tri(2)) reads neighbours(next1, tri(1)) before that slot is
        ' overwritten with adjacent, so these assignments must keep this order.
        vertices(next1, tri(1)) = vPrev2
        vertices(next2, tri(2)) = vPrev1
        neighbours(side(1), tri(1)) = neighbours(next2, tri(2))
        neighbours(side(2), tri(2)) = neighbours(next1, tri(1))
        neighbours(next1, tri(1)) = adjacent
        neighbours(next2, tri(2)) = adjacent
    End Sub

    ''' <summary>
    ''' Gives every face a weight and a moment through ComputeCentroidMoments and normalises the
    ''' weights. It flags faces whose moment is too large for their weight by negating the weight,
    ''' then splits each flagged face, and every face split off it, until none stays flagged.
    ''' realWork holds per-face moments in slots 1..faceCount in the first phase and is reused from
    ''' slot 1 in the splitting phase.
    ''' </summary>
    Public Sub RelaxWeights(ByRef useSizing As Boolean, ByRef factorA As Double, ByRef blend As Double, ByRef angleStep As Double, ByRef splitTolerance As Double, ByRef ratioLimit As Double, ByRef threshold As Integer, ByRef targetCount As Integer, ByRef nodeCount As Integer, ByRef faceCount As Integer, ByRef edgeCount As Integer, ByRef maxNodes As Integer, ByRef maxFaces As Integer, ByRef maxEdges As Integer, ByRef intWorkSize As Integer, ByRef realWorkSize As Integer, ByRef coords(,) As Double, ByRef nodeEdge() As Integer, ByRef faceEdge() As Integer, ByRef edges(,) As Integer, ByRef angles() As Double, ByRef indexList() As Integer, indexOffset As Integer, ByRef indexStart() As Integer, startOffset As Integer, ByRef sizes() As Double, sizeOffset As Integer, ByRef valuesX() As Double, valuesXOffset As Integer, ByRef valuesY() As Double, valuesYOffset As Integer, ByRef areas() As Double, ByRef weights() As Double, ByRef intWork() As Integer, intWorkOffset As Integer, ByRef realWork() As Double, realWorkOffset As Integer)
        Dim xOffset, yOffset, candOffset, momentOffset, markOffset As Integer
        Dim candidateCount, splitFrom, splitTo As Integer
        Dim weightOut, newWeight, newMoment, size As Double
        ' Row numbers are held as Double here and converted with CInt at each use.
        Dim nodeRow As Double = 1
        Dim nextRow As Double = 3
        Dim extraOffset, xOffset2, yOffset2, momentStart, index, entry, cursor, stepCount, face, stepIndex, markStart, current, candStart, capacity, candidateUsed, firstCandOffset, xStart, startVertex As Integer
        Dim count As Integer = 0
        Dim prevEdge, endVertex, yStart As Integer
        Dim cosA, scale, minGap, theta, areaTotal, shift, cx, cross, dyEdge, gap, cy, dxEdge, weightTotal, halfArea, angleB, sumY, radius, twoPi, sinA, sumX, angleA, prevY, prevX, curX, curY As Double

        ' count first becomes the largest number of index entries of any face, and it sizes the
        ' work regions checked next.
        For face = 1 To faceCount
            count = CInt(MaxOf2(count, indexStart(face + 1 + startOffset - 1) - indexStart(face + startOffset - 1)))
        Next
        If useSizing And 2 * count > intWorkSize Then
            ErrorCode = 6
            Return
        End If
        ' The realWork layout in this phase is faceCount moments, then x, y and moment regions of
        ' count+1 slots each; the extra slot repeats the first point to close the polygon.
        If faceCount + 3 * count + 2 > realWorkSize Then
            ErrorCode = 7
            Return
        End If
        candStart = 1
        xStart = faceCount + 1
        yStart = xStart + count + 1
        momentStart = yStart + count + 1
        areaTotal = 0
        weightTotal = 0
        ' candidateUsed starts at -1, so without sizing every face takes the polygon branch below.
        candidateUsed = -1
        firstCandOffset = candStart + intWorkOffset - 1
        For face = 1 To faceCount
            If useSizing Then
                size = sizes(face + sizeOffset - 1)
                SelectCandidates(face, size, indexList, indexOffset, indexStart, startOffset, valuesX, valuesXOffset, valuesY, valuesYOffset, candidateUsed, candidateCount, intWork, firstCandOffset)
            End If
            ' When SelectCandidates leaves candidateUsed at 0, the face gets weight 1/size and
            ' zero moment, and its weighted area still adds to weightTotal.
            If candidateUsed = 0 Then
                weights(face) = 1 / size
                realWork(face + realWorkOffset - 1) = 0
                weightOut = weights(face) * areas(face)
            Else
                ' Otherwise the face's listed nodes are copied, centred on their mean, and closed
                ' by repeating the first point at slot count.
                count = indexStart(face + 1 + startOffset - 1) - indexStart(face + startOffset - 1)
                current = indexStart(face + startOffset - 1)
                sumX = 0
                sumY = 0
                For cursor = 0 To count - 1
                    entry = indexList(current + indexOffset - 1)
                    realWork(xStart + cursor + realWorkOffset - 1) = coords(1, entry)
                    realWork(yStart + cursor + realWorkOffset - 1) = coords(2, entry)
                    sumX += realWork(xStart + cursor + realWorkOffset - 1)
                    sumY += realWork(yStart + cursor + realWorkOffset - 1)
                    current += 1
                Next
                cx = sumX / count
                cy = sumY / count
                For cursor = 0 To count - 1
                    realWork(xStart + cursor + realWorkOffset - 1) = realWork(xStart + cursor + realWorkOffset - 1) - cx
                    realWork(yStart + cursor + realWorkOffset - 1) = realWork(yStart + cursor + realWorkOffset - 1) - cy
                Next
                realWork(xStart + count + realWorkOffset - 1) = realWork(xStart + realWorkOffset - 1)
                realWork(yStart + count + realWorkOffset - 1) = realWork(yStart + realWorkOffset - 1)
                xOffset = xStart + realWorkOffset - 1
                yOffset = yStart + realWorkOffset - 1
                candOffset = candStart + intWorkOffset - 1
                momentOffset = momentStart + realWorkOffset - 1
                ComputeCentroidMoments(count, realWork, xOffset, realWork, yOffset, cx, cy, areas(face), useSizing, factorA, size, candidateUsed, candidateCount, intWork, candOffset, indexList, indexOffset, valuesX, valuesXOffset, valuesY, valuesYOffset, coords, weightOut, weights(face), realWork(face + realWorkOffset - 1), realWork, momentOffset)
            End If
            areaTotal += areas(face)
            weightTotal += weightOut
        Next
        If useSizing Then
            ' With sizing, weight·scale + shift mixes a (1 − blend) share of the normalised weight
            ' with a blend share spread by area. For example, blend = 0.25, weightTotal = 2 and
            ' areaTotal = 10 give scale = 0.375 and shift = 0.025, so a weight of 1 becomes 0.4.
            scale = (1 - blend) / weightTotal
            shift = blend / areaTotal
        Else
            scale = 1 / weightTotal
            shift = 0
        End If
        For face = 1 To faceCount
            weights(face) = weights(face) * scale + shift
            ' A face is flagged by a negative weight only when its scaled moment exceeds
            ' ratioLimit times its weight and targetCount·weight·area exceeds threshold.
            If scale * realWork(face + realWorkOffset - 1) > weights(face) * ratioLimit AndAlso targetCount * weights(face) * areas(face) > threshold Then
                weights(face) = -weights(face)
            End If
        Next
        ' stepCount is how many angleStep increments fit in a full turn, and minGap means a gap is
        ' subdivided only if at least two steps fit in it.
        minGap = 2 * angleStep
        twoPi = 2 * _pi
        stepCount = CInt(Int(twoPi / angleStep))
        candidateUsed = 0
        ' realWork is reused from slot 1 from here on, since the per-face moments stored there
        ' have already been read.
        xStart = 1
        ' VB evaluates the For bound once, so faces created by splitting are not reached by this
        ' loop; the Do walk below handles them instead.
        For face = 1 To faceCount
            If weights(face) < 0 Then
                If useSizing Then
                    size = sizes(face + sizeOffset - 1)
                    SelectCandidates(face, size, indexList, indexOffset, indexStart, startOffset, valuesX, valuesXOffset, valuesY, valuesYOffset, candidateUsed, candidateCount, intWork, candOffset)
                End If
                ' entry is the first face number a split of this face can produce. Once face
                ' itself settles, the walk goes from entry through each later face, including ones
                ' added meanwhile as faceCount grows.
                entry = faceCount + 1
                current = face
                Do
                    If current > faceCount Then
                        Exit Do
                    End If
                    ' A face is reworked while its weight is negative; after a split its weight is
                    ' negated again, so the reduced face is examined once more.
                    While True
                        If weights(current) >= 0 Then
                            Exit While
                        End If
                        count = 0
                        sumX = 0
                        sumY = 0
                        ' The first pass finds the vertex centroid and leaves cursor back at
                        ' faceEdge(current) for the second pass.
                        cursor = faceEdge(current)
                        Do
                            count += 1
                            index = edges(CInt(nodeRow), cursor)
                            sumX += coords(1, index)
                            sumY += coords(2, index)
                            cursor = edges(CInt(nextRow), cursor)
                        Loop While cursor <> faceEdge(current)
                        cx = sumX / count
                        cy = sumY / count
                        ' The inserted points total at most stepCount when the boundary winds once
                        ' around the centroid, so count + stepCount bounds the point list.
                        capacity = count + stepCount
                        If candidateUsed + capacity + 1 > intWorkSize Then
                            ErrorCode = 6
                            Return
                        End If
                        If 3 * capacity + 2 > realWorkSize Then
                            ErrorCode = 7
                            Return
                        End If
                        yStart = xStart + capacity + 1
                        momentStart = yStart + capacity + 1
                        markStart = candStart + candidateUsed
                        ' The second pass stores the vertices relative to the centroid, with slot
                        ' 0 as the first vertex and the last slot repeating it. It records in
                        ' intWork the edge each point came from.
                        count = 0
                        index = edges(CInt(nodeRow), cursor)
                        prevX = coords(1, index) - cx
                        prevY = coords(2, index) - cy
                        realWork(xStart + realWorkOffset - 1) = prevX
                        realWork(yStart + realWorkOffset - 1) = prevY
                        angleA = ComputeAngle(prevY, prevX)
                        prevEdge = cursor
                        intWork(markStart + intWorkOffset - 1) = cursor
                        Do
                            cursor = edges(CInt(nextRow), cursor)
                            index = edges(CInt(nodeRow), cursor)
                            curX = coords(1, index) - cx
                            curY = coords(2, index) - cy
                            angleB = ComputeAngle(curY, curX)
                            ' Angles are unwrapped so that they keep increasing around the
                            ' centroid.
                            If angleB < angleA Then
                                angleB += twoPi
                            End If
                            gap = angleB - angleA
                            ' Wide gaps get extra points where evenly spaced rays from the
                            ' centroid meet the edge. For example, gap = 0.5 and angleStep = 0.2
                            ' give index = 2 and a step of 0.25, adding one point at angleA +
                            ' 0.25.
                            If gap >= minGap Then
                                index = CInt(Int(gap / angleStep))
                                gap /= index
                                dxEdge = curX - prevX
                                dyEdge = curY - prevY
                                cross = prevX * dyEdge - prevY * dxEdge
                                theta = angleA
                                For stepIndex = 1 To index - 1
                                    theta += gap
                                    cosA = Math.Cos(theta)
                                    sinA = Math.Sin(theta)
                                    ' Solving prev + t·(dx, dy) = r·(cos, sin) with cross products
                                    ' gives r = (prev × d)/(cos·dy − sin·dx).
                                    radius = cross / (dyEdge * cosA - dxEdge * sinA)
                                    count += 1
                                    realWork(xStart + count + realWorkOffset - 1) = radius * cosA
                                    realWork(yStart + count + realWorkOffset - 1) = radius * sinA
                                    ' Inserted points are marked with the negated number of the
                                    ' edge they lie on, while real vertices carry their own edge
                                    ' number.
                                    intWork(markStart + count + intWorkOffset - 1) = -prevEdge
                                Next
                            End If
                            count += 1
                            realWork(xStart + count + realWorkOffset - 1) = curX
                            realWork(yStart + count + realWorkOffset - 1) = curY
                            prevX = curX
                            prevY = curY
                            angleA = angleB
                            prevEdge = cursor
                            intWork(markStart + count + intWorkOffset - 1) = cursor
                        Loop While cursor <> faceEdge(current)
                        xOffset = xStart + realWorkOffset - 1
                        yOffset = yStart + realWorkOffset - 1
                        candOffset = candStart + intWorkOffset - 1
                        momentOffset = momentStart + realWorkOffset - 1
                        ComputeCentroidMoments(count, realWork, xOffset, realWork, yOffset, cx, cy, areas(current), useSizing, factorA, size, candidateUsed, candidateCount, intWork, candOffset, indexList, indexOffset, valuesX, valuesXOffset, valuesY, valuesYOffset, coords, weightOut, newWeight, newMoment, realWork, momentOffset)
                        weights(current) = newWeight * scale + shift
                        ' If either split condition fails, the new non-negative weight ends the
                        ' While at its next check.
                        If Not (scale * newMoment > weights(current) * ratioLimit) Then
                            Continue While
                        End If
                        If Not (targetCount * weights(current) * areas(current) > threshold) Then
                            Continue While
                        End If
                        xOffset = xStart + realWorkOffset - 1
                        yOffset = yStart + realWorkOffset - 1
                        candOffset = candStart + intWorkOffset - 1
                        momentOffset = momentStart + realWorkOffset - 1
                        markOffset = markStart + intWorkOffset - 1
                        FindBoundaryEdge(splitTolerance, count, realWork, xOffset, realWork, yOffset, areas(current), newWeight, realWork, momentOffset, intWork, markOffset, angles, splitFrom, splitTo)
                        ' A negative splitFrom from FindBoundaryEdge means no cut was found.
                        ' SplitPolygon then gets extra realWork space after the y region and tries
                        ' again.
                        If splitFrom < 0 Then
                            If yStart + 3 * count > realWorkSize Then
                                ErrorCode = 7
                                Return
                            End If
                            extraOffset = yStart + count + 1 + realWorkOffset - 1
                            SplitPolygon(splitTolerance, count, realWork, xOffset, realWork, yOffset, intWork, markOffset, angles, splitFrom, splitTo, realWork, extraOffset)
                            If ErrorCode <> 0 Then
                                Return
                            End If
                        End If
                        If splitFrom < 0 Then
                            ErrorCode = 222
                            Return
                        End If
                        ' A negative mark means this end of the cut is an inserted point.
                        ' InsertVertex adds it on edge −mark at absolute coordinates, with the
                        ' centroid added back, and returns the new vertex in the same variable.
                        startVertex = intWork(markStart + splitFrom + intWorkOffset - 1)
                        If startVertex < 0 Then
                            InsertVertex(realWork(xStart + splitFrom + realWorkOffset - 1) + cx, realWork(yStart + splitFrom + realWorkOffset - 1) + cy, -startVertex, nodeCount, edgeCount, maxNodes, maxEdges, coords, edges, angles, startVertex)
                            If ErrorCode <> 0 Then
                                Return
                            End If
                        End If
                        endVertex = intWork(markStart + splitTo + intWorkOffset - 1)
                        If endVertex < 0 Then
                            InsertVertex(realWork(xStart + splitTo + realWorkOffset - 1) + cx, realWork(yStart + splitTo + realWorkOffset - 1) + cy, -endVertex, nodeCount, edgeCount, maxNodes, maxEdges, coords, edges, angles, endVertex)
                            If ErrorCode <> 0 Then
                                Return
                            End If
                        End If
                        ' FlipEdge joins the two ends, and the lines below treat the split-off
                        ' face as number faceCount afterwards.
                        FlipEdge(startVertex, endVertex, faceCount, edgeCount, maxFaces, maxEdges, coords, nodeEdge, faceEdge, edges, angles)
                        If ErrorCode <> 0 Then
                            Return
                        End If
                        ' The remaining face's area is recomputed from its new boundary as half of
                        ' ComputeWeightedSum over absolute coordinates. The new face receives the
                        ' rest of the old area.
                        count = 0
                        cursor = faceEdge(current)
                        Do
                            index = edges(CInt(nodeRow), cursor)
                            realWork(xStart + count + realWorkOffset - 1) = coords(1, index)
                            realWork(yStart + count + realWorkOffset - 1) = coords(2, index)
                            count += 1
                            cursor = edges(CInt(nextRow), cursor)
                        Loop While cursor <> faceEdge(current)
                        xOffset2 = xStart + realWorkOffset - 1
                        yOffset2 = yStart + realWorkOffset - 1
                        halfArea = ComputeWeightedSum(count, realWork, xOffset2, realWork, yOffset2) * 0.5
                        areas(faceCount) = areas(current) - halfArea
                        areas(current) = halfArea
                        ' Both parts get the negated, flagged weight, so current is re-examined
                        ' and the new face is picked up by the walk.
                        weights(current) = -weights(current)
                        weights(faceCount) = weights(current)
                    End While
                    ' After face settles the walk jumps to entry; otherwise it steps to the next
                    ' face, and it ends once current passes faceCount.
                    If current = face Then
                        current = entry
                    Else
                        current += 1
                    End If
                Loop
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scores a cut from (x2, y2) towards (x1, y1) as the smallest of lowerAngle, upperAngle −
    ''' lowerAngle, and the two parts into which the cut divides the corner at (x2, y2). A larger
    ''' result means no thin angle is created.
    ''' </summary>
    Public Function ComputeAreaSum(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef edge As Integer, ByRef lowerAngle As Double, ByRef upperAngle As Double, ByRef coords(,) As Double, ByRef edges(,) As Integer, ByRef angles() As Double) As Double
        Dim result As Double
        Dim nextRow As Integer
        Dim nextEdge As Integer
        Dim totalAngle As Double
        Dim partAngle As Double
        Dim nodeRow As Integer = 1
        Dim node As Integer
        nextRow = 3
        ' A positive edge means (x2, y2) is that edge's start node, with corner angles(edge). A
        ' negative edge marks a point inside edge −edge, matching the marks RelaxWeights stores,
        ' and its corner is the straight angle pi.
        If edge > 0 Then
            nextEdge = edges(nextRow, edge)
            totalAngle = angles(edge)
        Else
            nextEdge = edges(nextRow, -edge)
            totalAngle = _pi
        End If
        ' The third point is the start node of the following edge, which is the far end of the
        ' edge the point belongs to.
        node = edges(nodeRow, nextEdge)
        partAngle = InteriorAngle(x1, y1, x2, y2, coords(1, node), coords(2, node))
        result = MinOf4(lowerAngle, upperAngle - lowerAngle, totalAngle - partAngle, partAngle)
        Return result
    End Function
End Class
