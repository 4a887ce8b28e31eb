' Geometric helpers for a polygon held as parallel x/y arrays with caller-supplied offsets. They
' rotate and renumber the ring, intersect edge lines into a closed chain, gather a cell's
' candidate entries, integrate a distance-based weight over the fan of triangles from the origin,
' and choose a splitting diagonal. FindBoundaryEdge and SplitPolygon each reduce that choice to
' two vertex pairs and hand them to UpdateNearestPairs, which keeps the best pair or reports -1.
' RotatePoints and SelectCandidates index from 1 while the others index from 0, and several
' methods read the entry one past the last vertex as a closing copy. Failures go through the
' shared ErrorCode (202 when ComputeIntersection fails), and SplitPolygon only proceeds when
' FindExtremePoints leaves it zero.
Partial Friend Class Triangulator

    ''' <summary>
    ''' Rotates every point about the origin, then cyclically renumbers the ring so pivot lands at
    ''' position count and copies it into position 0. first and second must lie in 1..count and
    ''' differ, since a pivot of 0 would reach Mod by zero. cosine and sine are returned so the
    ''' caller can undo the rotation, and start comes back renumbered.
    ''' </summary>
    Public Sub RotatePoints(ByRef count As Integer, ByRef x As Double(), ByVal xOffset As Integer, ByRef y As Double(), ByVal yOffset As Integer, ByRef first As Integer, ByRef second As Integer, ByRef start As Integer, ByRef cosine As Double, ByRef sine As Double)
        Dim pivot As Integer
        Dim angle As Double
        Dim index As Integer
        Dim tempX As Double
        Dim tempY As Double
        Dim remainderA As Integer
        Dim remainderB As Integer
        Dim remainder As Integer
        Dim shiftCount As Integer
        Dim position As Integer
        Dim nextPosition As Integer
        Dim stepIndex As Integer

        ' After the increment, index + xOffset - 1 equals index plus the caller's offset, so ring
        ' position 0 sits at the caller's offset and positions 1..count follow it.
        xOffset = xOffset + 1
        yOffset = yOffset + 1
        pivot = first
        start = second
        ' The point with the larger y becomes pivot and the other becomes start; when the y values
        ' tie, first stays pivot.
        If y(first + yOffset - 1) <> y(second + yOffset - 1) Then
            If y(first + yOffset - 1) < y(second + yOffset - 1) Then
                pivot = second
                start = first
            End If
            ' The turn is π/2 minus the angle ComputeAngle gives for the start-to-pivot
            ' difference; the tied branches below use the turn that sends that vector to +y.
            angle = _pi / 2.0 - ComputeAngle(y(pivot + yOffset - 1) - y(start + yOffset - 1), x(pivot + xOffset - 1) - x(start + xOffset - 1))
        ElseIf x(first + xOffset - 1) < x(second + xOffset - 1) Then
            ' With equal y and first left of second, start-to-pivot points along -x and a -π/2
            ' turn sends it to +y; otherwise it points along +x and +π/2 does the same.
            angle = -_pi / 2.0
        Else
            angle = _pi / 2.0
        End If
        cosine = Math.Cos(angle)
        sine = Math.Sin(angle)
        ' Counterclockwise rotation by angle; tempX keeps the old x because the y update still
        ' needs it after x is overwritten.
        For index = 1 To count
            tempX = x(index + xOffset - 1)
            x(index + xOffset - 1) = cosine * tempX - sine * y(index + yOffset - 1)
            y(index + yOffset - 1) = sine * tempX + cosine * y(index + yOffset - 1)
        Next
        ' Left-rotates the ring by pivot places with the cycle-leader method, so new position p
        ' receives old position p + pivot (wrapped) and pivot ends at position count without a
        ' second buffer.
        If pivot <> count Then
            remainderA = count
            remainderB = pivot
            ' Euclid's algorithm: remainderA ends as gcd(count, pivot), the number of independent
            ' cycles.
            Do
                remainder = remainderA Mod remainderB
                remainderA = remainderB
                remainderB = remainder
            Loop While remainder > 0
            ' Each cycle visits count/gcd positions, so it needs that many minus one moves before
            ' the saved value is placed. Example: count 6, pivot 4 gives gcd 2; cycle 1 does 1←5,
            ' 5←3, 3←old 1 and cycle 2 does 2←6, 6←4, 4←old 2.
            shiftCount = CInt(count / remainderA - 1.0)
            For index = 1 To remainderA
                tempX = x(index + xOffset - 1)
                tempY = y(index + yOffset - 1)
                position = index
                For stepIndex = 1 To shiftCount
                    nextPosition = position + pivot
                    If nextPosition > count Then
                        nextPosition = nextPosition - count
                    End If
                    x(position + xOffset - 1) = x(nextPosition + xOffset - 1)
                    y(position + yOffset - 1) = y(nextPosition + yOffset - 1)
                    position = nextPosition
                Next
                x(position + xOffset - 1) = tempX
                y(position + yOffset - 1) = tempY
            Next
            ' start is renumbered the same way; because it differs from pivot, a negative result
            ' is wrapped by count and zero cannot occur.
            start = start - pivot
            If start < 0 Then
                start = start + count
            End If
        End If
        ' Position 0 duplicates position count, now the pivot, so edge loops can read the closing
        ' edge without wrapping.
        x(0 + xOffset - 1) = x(count + xOffset - 1)
        y(0 + yOffset - 1) = y(count + yOffset - 1)
    End Sub

    ''' <summary>
    ''' Walks edge lines (edge k runs from point k to k+1 with edgeParams(k)) and keeps a deque of
    ''' lines in hullIndex from low to hullCount, where vertex k in hullX/hullY is where lines
    ''' hullIndex(k-1) and hullIndex(k) meet. On success the result is shifted to start at 0 and
    ''' hullCount indexes a closing copy of vertex 0; on any failure hullCount is 0.
    ''' </summary>
    Public Sub BuildConvexHull(ByRef count As Integer, ByRef x As Double(), ByVal xOffset As Integer, ByRef y As Double(), ByVal yOffset As Integer, ByRef edgeParams As Double(), ByVal edgeParamsOffset As Integer, ByRef hullCount As Integer, ByRef hullX As Double(), ByVal hullXOffset As Integer, ByRef hullY As Double(), ByVal hullYOffset As Integer, ByRef hullIndex As Integer(), ByVal hullIndexOffset As Integer)
        Dim baseAngle As Double
        Dim failed As Boolean
        Dim previous As Integer
        Dim current As Integer
        Dim low As Integer
        Dim turn As Double
        Dim firstPass As Boolean
        Dim lastIndex As Integer
        Dim fullTurn As Double = 2.0 * _pi

        ' Turns of later edges are measured relative to edge 0's direction.
        baseAngle = ComputeAngle(y(1 + yOffset) - y(0 + yOffset), x(1 + xOffset) - x(0 + xOffset))
        ComputeIntersection(x(0 + xOffset), y(0 + yOffset), x(1 + xOffset), y(1 + yOffset), x(1 + xOffset), y(1 + yOffset), x(2 + xOffset), y(2 + yOffset), edgeParams(0 + edgeParamsOffset), edgeParams(1 + edgeParamsOffset), hullX(1 + hullXOffset), hullY(1 + hullYOffset), failed)
        If failed Then
            ErrorCode = 202
        Else
            hullIndex(0 + hullIndexOffset) = 0
            hullIndex(1 + hullIndexOffset) = 1
            current = 2
            low = 0
            hullCount = 1
            firstPass = True
            Do
                ' The turn of edge current relative to edge 0 is made non-negative by adding 2π;
                ' for example, base 3.0 and edge -3.0 give -6.0 + 6.283 = 0.283.
                turn = ComputeAngle(y(current + 1 + yOffset) - y(current + yOffset), x(current + 1 + xOffset) - x(current + xOffset)) - baseAngle
                If turn < 0.0 Then
                    turn += fullTurn
                End If
                ' The first phase takes edges turned at most π plus tolerance from edge 0; the
                ' first edge beyond that passes to the second phase, where the front of the deque
                ' can also shrink.
                If turn > _pi + _tolerance Then
                    Exit Do
                End If
                ' Pops vertices from the back while ComputeEdgeFlag for the new edge is zero or
                ' positive; vertex 0 is never tested here, so hullX(0) can stay unset in this
                ' phase.
                Do
                    If ComputeEdgeFlag(hullX(hullCount + hullXOffset), hullY(hullCount + hullYOffset), x(current + xOffset), y(current + yOffset), x(current + 1 + xOffset), y(current + 1 + yOffset), edgeParams(current + edgeParamsOffset)) < 0 Then
                        Exit Do
                    End If
                    hullCount = hullCount - 1
                Loop While hullCount >= 1
                ' Emptying the chain with an edge antiparallel to edge 0 ends in failure, leaving
                ' ErrorCode unchanged.
                If hullCount < 1 And Math.Abs(turn - _pi) < _tolerance Then
                    GoTo Failure
                End If
                previous = hullIndex(hullCount + hullIndexOffset)
                hullCount = hullCount + 1
                ComputeIntersection(x(previous + xOffset), y(previous + yOffset), x(previous + 1 + xOffset), y(previous + 1 + yOffset), x(current + xOffset), y(current + yOffset), x(current + 1 + xOffset), y(current + 1 + yOffset), edgeParams(previous + edgeParamsOffset), edgeParams(current + edgeParamsOffset), hullX(hullCount + hullXOffset), hullY(hullCount + hullYOffset), failed)
                If failed Then
                    ErrorCode = 202
                    GoTo Failure
                End If
                hullIndex(hullCount + hullIndexOffset) = current
                current = current + 1
            Loop
            Do
                ' The first edge of this phase skips the front test, because hullX(low) at low 0
                ' is only written by the wrap-around step below.
                If firstPass Then
                    firstPass = False
                ElseIf ComputeEdgeFlag(hullX(low + hullXOffset), hullY(low + hullYOffset), x(current + xOffset), y(current + yOffset), x(current + 1 + xOffset), y(current + 1 + yOffset), edgeParams(current + edgeParamsOffset)) <= 0 Then
                    GoTo NextPoint
                End If
                Do
                    ' Popping down to low would empty the deque, which is treated as failure
                    ' without setting ErrorCode.
                    If hullCount <= low Then
                        GoTo Failure
                    End If
                    If ComputeEdgeFlag(hullX(hullCount + hullXOffset), hullY(hullCount + hullYOffset), x(current + xOffset), y(current + yOffset), x(current + 1 + xOffset), y(current + 1 + yOffset), edgeParams(current + edgeParamsOffset)) < 0 Then
                        Exit Do
                    End If
                    hullCount = hullCount - 1
                Loop
                previous = hullIndex(hullCount + hullIndexOffset)
                hullCount = hullCount + 1
                ComputeIntersection(x(previous + xOffset), y(previous + yOffset), x(previous + 1 + xOffset), y(previous + 1 + yOffset), x(current + xOffset), y(current + yOffset), x(current + 1 + xOffset), y(current + 1 + yOffset), edgeParams(previous + edgeParamsOffset), edgeParams(current + edgeParamsOffset), hullX(hullCount + hullXOffset), hullY(hullCount + hullYOffset), failed)
                If failed Then
                    ErrorCode = 202
                    GoTo Failure
                End If
                hullIndex(hullCount + hullIndexOffset) = current
                ' Drops front lines whose following vertex is not on the negative side of the
                ' current edge, then recomputes the front vertex as the meeting point of the front
                ' line and the current edge, closing the ring.
                Do
                    If ComputeEdgeFlag(hullX(low + 1 + hullXOffset), hullY(low + 1 + hullYOffset), x(current + xOffset), y(current + yOffset), x(current + 1 + xOffset), y(current + 1 + yOffset), edgeParams(current + edgeParamsOffset)) < 0 Then
                        Exit Do
                    End If
                    low = low + 1
                Loop
                previous = hullIndex(low + hullIndexOffset)
                ComputeIntersection(x(previous + xOffset), y(previous + yOffset), x(previous + 1 + xOffset), y(previous + 1 + yOffset), x(current + xOffset), y(current + yOffset), x(current + 1 + xOffset), y(current + 1 + yOffset), edgeParams(previous + edgeParamsOffset), edgeParams(current + edgeParamsOffset), hullX(low + hullXOffset), hullY(low + hullYOffset), failed)
                If failed Then
                    ErrorCode = 202
                    GoTo Failure
                End If
                ' Slot hullCount + 1 holds a copy of the front vertex and its line so the chain
                ' reads as closed; the next push overwrites it.
                hullX(hullCount + 1 + hullXOffset) = hullX(low + hullXOffset)
                hullY(hullCount + 1 + hullYOffset) = hullY(low + hullYOffset)
                hullIndex(hullCount + 1 + hullIndexOffset) = hullIndex(low + hullIndexOffset)
NextPoint:
                current = current + 1
            Loop While current < count
            ' Shifts entries low..hullCount+1 down to 0, and the final hullCount indexes the
            ' closing copy; low 2 and hullCount 7 give entries 0..6 and hullCount 6.
            If low > 0 Then
                lastIndex = hullCount + 1 - low
                For current = 0 To lastIndex
                    hullX(current + hullXOffset) = hullX(current + low + hullXOffset)
                    hullY(current + hullYOffset) = hullY(current + low + hullYOffset)
                    hullIndex(current + hullIndexOffset) = hullIndex(current + low + hullIndexOffset)
                Next
            End If
            hullCount = hullCount + 1 - low
            Return
        End If
Failure:
        hullCount = 0
    End Sub

    ''' <summary>
    ''' Scans a cell's slice, listStart(cell) through listStart(cell + 1) - 1, both 1-based. It
    ''' appends a negated edgeList value when that edge's edgeValues is below both nodeValues of the
    ''' position and its predecessor, and appends the position itself when its nodeValues is below
    ''' threshold, so the sign separates the two kinds.
    ''' </summary>
    Public Sub SelectCandidates(ByRef cell As Integer, ByRef threshold As Double, ByRef edgeList As Integer(), ByVal edgeListOffset As Integer, ByRef listStart As Integer(), ByVal listStartOffset As Integer, ByRef nodeValues As Double(), ByVal nodeValuesOffset As Integer, ByRef edgeValues As Double(), ByVal edgeValuesOffset As Integer, ByRef candidateCount As Integer, ByRef firstMatch As Integer, ByRef candidates As Integer(), ByVal candidatesOffset As Integer)
        Dim position As Integer
        Dim previous As Integer
        Dim lastPosition As Integer
        Dim edge As Integer

        firstMatch = 0
        candidateCount = 0
        ' previous starts at the slice's last position, so the first position pairs with the last
        ' as in a ring; an empty slice runs no iterations and returns no candidates.
        previous = listStart(cell + 1 + listStartOffset - 1) - 1
        lastPosition = previous
        For position = listStart(cell + listStartOffset - 1) To lastPosition
            edge = edgeList(position + edgeListOffset - 1)
            If edgeValues(edge + edgeValuesOffset - 1) < MinOf2(nodeValues(position + nodeValuesOffset - 1), nodeValues(previous + nodeValuesOffset - 1)) Then
                candidateCount = candidateCount + 1
                candidates(candidateCount + candidatesOffset - 1) = 0 - edge
            End If
            If nodeValues(position + nodeValuesOffset - 1) < threshold Then
                candidateCount = candidateCount + 1
                candidates(candidateCount + candidatesOffset - 1) = position
            End If
            previous = position
        Next
        ' firstMatch becomes the slice start only when the final position passed the threshold
        ' test, making it the last candidate; otherwise it stays 0.
        If candidateCount > 0 AndAlso candidates(candidateCount + candidatesOffset - 1) = lastPosition Then
            firstMatch = listStart(cell + listStartOffset - 1)
        End If
    End Sub

    ''' <summary>
    ''' Integrates a weight over the triangles formed by the origin and each edge (vertex,
    ''' vertex+1). It returns the integral in weightedSum, its mean and standard deviation over
    ''' totalArea, and each triangle's average in cellWeights. The weight is fixedWeight, or with
    ''' useDistances the reciprocal of the smallest clamped squared half-distance from the point,
    ''' shifted by shiftX and shiftY, to the listed items.
    ''' </summary>
    Public Sub ComputeCentroidMoments(ByRef count As Integer, ByRef x As Double(), ByVal xOffset As Integer, ByRef y As Double(), ByVal yOffset As Integer, ByRef shiftX As Double, ByRef shiftY As Double, ByRef totalArea As Double, ByRef useDistances As Boolean, ByRef fixedWeight As Double, ByRef maxDistance As Double, ByRef itemCount As Integer, ByRef closingEdge As Integer, ByRef items As Integer(), ByVal itemsOffset As Integer, ByRef edgeNodes As Integer(), ByVal edgeNodesOffset As Integer, ByRef edgeLimits As Double(), ByVal edgeLimitsOffset As Integer, ByRef nodeLimits As Double(), ByVal nodeLimitsOffset As Integer, ByRef coordinates As Double(,), ByRef weightedSum As Double, ByRef mean As Double, ByRef deviation As Double, ByRef cellWeights As Double(), ByVal cellWeightsOffset As Integer)
        Dim vertex As Integer
        Dim quadPoint As Integer
        Dim weightSum As Double
        Dim squareSum As Double
        Dim triangleArea As Double
        Dim distance As Double
        Dim weightSquareSum As Double
        Dim edgeDy As Double
        Dim edgeDx As Double
        Dim dx As Double
        Dim pointX As Double
        Dim dy As Double
        Dim pointY As Double
        Dim quadWeights As Double()
        Dim quadCoords As Double(,)
        Dim lastVertex As Integer
        Dim quadCount As Integer
        Dim pointCount As Integer = 3
        Dim item As Integer
        Dim itemIndex As Integer
        Dim nodeA As Integer
        Dim nextEdge As Integer
        Dim term As Double
        Dim minDistance As Double
        Dim weight As Double
        Dim px As Double
        Dim py As Double

        quadWeights = New Double(pointCount) {}
        quadCoords = New Double(3, pointCount) {}
        ' A three-point rule of equal weights at barycentric (2/3, 1/6, 1/6) and its permutations;
        ' the weights sum to 1, so weightSum is the triangle's average weight.
        quadWeights(1) = 0.333333333333333
        quadWeights(2) = 0.333333333333333
        quadWeights(3) = 0.333333333333333
        quadCoords(1, 1) = 0.666666666666667
        quadCoords(1, 2) = 0.166666666666667
        quadCoords(1, 3) = 0.166666666666667
        quadCoords(2, 1) = 0.166666666666667
        quadCoords(2, 2) = 0.666666666666667
        quadCoords(2, 3) = 0.166666666666667
        quadCoords(3, 1) = 0.166666666666667
        quadCoords(3, 2) = 0.166666666666667
        quadCoords(3, 3) = 0.666666666666667
        weightedSum = 0.0
        squareSum = 0.0
        lastVertex = count - 1
        For vertex = 0 To lastVertex
            ' Signed area of the triangle with the origin as third corner; clockwise edges
            ' contribute negatively.
            triangleArea = 0.5 * (x(vertex + xOffset) * y(vertex + 1 + yOffset) - x(vertex + 1 + xOffset) * y(vertex + yOffset))
            weightSum = 0.0
            weightSquareSum = 0.0
            quadCount = pointCount
            For quadPoint = 1 To quadCount
                ' The third barycentric coordinate belongs to the origin, which adds nothing;
                ' vertex (3,0), next (0,3) and the first rule point give (2, 0.5).
                pointX = quadCoords(1, quadPoint) * x(vertex + xOffset) + quadCoords(2, quadPoint) * x(vertex + 1 + xOffset)
                pointY = quadCoords(1, quadPoint) * y(vertex + yOffset) + quadCoords(2, quadPoint) * y(vertex + 1 + yOffset)
                If useDistances Then
                    px = pointX + shiftX
                    py = pointY + shiftY
                    ' maxDistance is the ceiling, so with no items the weight is 1/maxDistance.
                    minDistance = maxDistance
                    For itemIndex = 1 To itemCount
                        item = items(itemIndex + itemsOffset - 1)
                        ' A negative item is a single point in coordinates; 0.25 times its squared
                        ' distance is the squared half-distance, raised to at least
                        ' nodeLimits(item).
                        If item < 0 Then
                            item = 0 - item
                            distance = (coordinates(1, item) - px) ^ 2 + (coordinates(2, item) - py) ^ 2
                            distance = MaxOf2(0.25 * distance, nodeLimits(item + nodeLimitsOffset - 1))
                            minDistance = MinOf2(minDistance, distance)
                        Else
                            ' A non-negative item is the segment from edgeNodes(item) to
                            ' edgeNodes(item+1), except that the final item ends at closingEdge
                            ' when that is positive.
                            nextEdge = item + 1
                            If itemIndex = itemCount And closingEdge > 0 Then
                                nextEdge = closingEdge
                            End If
                            nodeA = edgeNodes(nextEdge + edgeNodesOffset - 1)
                            dx = px - coordinates(1, nodeA)
                            dy = py - coordinates(2, nodeA)
                            edgeDx = coordinates(1, edgeNodes(item + edgeNodesOffset - 1)) - coordinates(1, nodeA)
                            edgeDy = coordinates(2, edgeNodes(item + edgeNodesOffset - 1)) - coordinates(2, nodeA)
                            ' Nearest point on the segment: past nodeA uses the distance to nodeA,
                            ' past the other end uses the distance to that end, otherwise the
                            ' squared perpendicular cross²/length². Ends (0,0) and (2,0) with
                            ' point (1,1) give (2·1)²/4 = 1.
                            If dx * edgeDx + dy * edgeDy < 0.0 Then
                                distance = dx ^ 2 + dy ^ 2
                            Else
                                dx -= edgeDx
                                dy -= edgeDy
                                If dx * edgeDx + dy * edgeDy >= 0.0 Then
                                    distance = dx ^ 2 + dy ^ 2
                                Else
                                    distance = (edgeDx * dy - edgeDy * dx) ^ 2 / (edgeDx ^ 2 + edgeDy ^ 2)
                                End If
                            End If
                            distance = MaxOf2(0.25 * distance, edgeLimits(item + edgeLimitsOffset - 1))
                            minDistance = MinOf2(minDistance, distance)
                        End If
                    Next
                    ' A zero minDistance would make the weight infinite, so the limits or
                    ' maxDistance must keep it positive.
                    weight = 1.0 / minDistance
                Else
                    weight = fixedWeight
                End If
                term = quadWeights(quadPoint) * weight
                weightSum += term
                ' term * weight accumulates the rule applied to the squared weight, which the
                ' variance needs.
                weightSquareSum += term * weight
            Next
            cellWeights(vertex + cellWeightsOffset) = weightSum
            weightedSum = weightedSum + weightSum * triangleArea
            squareSum += weightSquareSum * triangleArea
        Next
        ' totalArea comes from the caller rather than the sum of triangle areas and must be
        ' nonzero.
        mean = weightedSum / totalArea
        deviation = squareSum / totalArea - mean ^ 2
        ' Round-off can make E[w²] − mean² slightly negative, so it is clamped at 0 before the
        ' square root.
        deviation = Math.Sqrt(MaxOf2(deviation, 0.0))
    End Sub

    ''' <summary>
    ''' Grows a window of edges outward from the highest vertex, each step taking the higher of the
    ''' two neighbours. It stops when that vertex falls below threshold or the summed cross products
    ''' exceed targetArea. The window ends and their outer neighbours become the pairs passed to
    ''' UpdateNearestPairs.
    ''' </summary>
    Public Sub FindBoundaryEdge(ByRef minAngle As Double, ByRef count As Integer, ByRef x As Double(), ByVal xOffset As Integer, ByRef y As Double(), ByVal yOffset As Integer, ByRef targetArea As Double, ByRef threshold As Double, ByRef heights As Double(), ByVal heightsOffset As Integer, ByRef links As Integer(), ByVal linksOffset As Integer, ByRef angles As Double(), ByRef firstIndex As Integer, ByRef secondIndex As Integer)
        Dim behind As Integer
        Dim top As Integer
        Dim pick As Integer
        Dim ahead As Integer
        Dim leftPair As Integer() = New Integer(2) {}
        Dim rightPair As Integer() = New Integer(2) {}
        Dim stepArea As Double
        Dim area As Double
        Dim limit As Double
        Dim originX As Double
        Dim originY As Double
        Dim last As Integer

        top = 0
        last = count - 1
        ' The strict comparison makes the first maximum win ties.
        For pick = 1 To last
            If heights(top + heightsOffset) < heights(pick + heightsOffset) Then
                top = pick
            End If
        Next
        ' area sums x·y' − x'·y per edge, twice each origin triangle's area, so targetArea is
        ' compared in these doubled units; edge count-1 reads position count as its end.
        area = x(top + xOffset) * y(top + 1 + yOffset) - x(top + 1 + xOffset) * y(top + yOffset)
        behind = top - 1
        If behind < 0 Then
            behind = count - 1
        End If
        ahead = top + 1
        If count <= ahead Then
            ahead = 0
        End If
        Do
            ' Ties in height go to behind.
            If heights(ahead + heightsOffset) <= heights(behind + heightsOffset) Then
                pick = behind
            Else
                pick = ahead
            End If
            If heights(pick + heightsOffset) < threshold Then
                Exit Do
            End If
            stepArea = x(pick + xOffset) * y(pick + 1 + yOffset) - x(pick + 1 + xOffset) * y(pick + yOffset)
            area += stepArea
            ' The edge that pushes area past targetArea is counted, but the window does not
            ' advance over it.
            If targetArea < area Then
                Exit Do
            End If
            If pick = behind Then
                behind = behind - 1
                If behind < 0 Then
                    behind = count - 1
                End If
            Else
                ahead = ahead + 1
                If count <= ahead Then
                    ahead = 0
                End If
            End If
        Loop
        ' behind was the next candidate on that side, so stepping forward makes it the window's
        ' first vertex; ahead is already its last.
        behind = behind + 1
        If count <= behind Then
            behind = 0
        End If
        limit = _pi
        originX = 0.0
        originY = 0.0
        ' When InteriorAngle at the origin, measured from ahead to behind, exceeds π, the two ends
        ' swap roles.
        If limit < InteriorAngle(x(ahead + xOffset), y(ahead + yOffset), originX, originY, x(behind + xOffset), y(behind + yOffset)) Then
            pick = behind
            behind = ahead
            ahead = pick
        End If
        ' Each pair holds a window end and its outer neighbour, wrapped into 0..count-1; element 0
        ' of each array is unused.
        leftPair(1) = behind
        leftPair(2) = behind - 1
        If leftPair(2) < 0 Then
            leftPair(2) = count - 1
        End If
        rightPair(1) = ahead
        rightPair(2) = ahead + 1
        If count <= rightPair(2) Then
            rightPair(2) = 0
        End If
        UpdateNearestPairs(minAngle, x, xOffset, y, yOffset, links, linksOffset, angles, leftPair, rightPair, firstIndex, secondIndex)
    End Sub

    ''' <summary>
    ''' Tries each diagonal from a leftPair vertex to a rightPair vertex, at most four, skipping
    ''' identical vertices. At each end the diagonal splits the vertex's limit (angles(link), or π
    ''' without a positive link) into the angle InteriorAngle returns and the remainder. The minimum
    ''' of the four parts is the score, and the highest score wins; limits π with angles 1.0 and 0.5
    ''' score 0.5.
    ''' </summary>
    Public Sub UpdateNearestPairs(ByRef minAngle As Double, ByRef x As Double(), ByVal xOffset As Integer, ByRef y As Double(), ByVal yOffset As Integer, ByRef links As Integer(), ByVal linksOffset As Integer, ByRef angles As Double(), ByRef leftPair As Integer(), ByRef rightPair As Integer(), ByRef firstIndex As Integer, ByRef secondIndex As Integer)
        Dim link As Integer
        Dim angleAtRight As Double
        Dim smallest As Double
        Dim leftLimit As Double
        Dim rightLimit As Double
        Dim leftIndex As Integer
        Dim rightPos As Integer
        Dim leftPos As Integer
        Dim rightIndex As Integer
        Dim best As Double = 0.0
        Dim angleAtLeft As Double

        For leftPos = 1 To 2
            leftIndex = leftPair(leftPos)
            link = links(leftIndex + linksOffset)
            If 0 >= link Then
                leftLimit = _pi
            Else
                leftLimit = angles(link)
            End If
            For rightPos = 1 To 2
                rightIndex = rightPair(rightPos)
                If leftIndex <> rightIndex Then
                    link = links(rightIndex + linksOffset)
                    If link <= 0 Then
                        rightLimit = _pi
                    Else
                        rightLimit = angles(link)
                    End If
                    angleAtLeft = InteriorAngle(x(rightIndex + xOffset), y(rightIndex + yOffset), x(leftIndex + xOffset), y(leftIndex + yOffset), x(leftIndex + 1 + xOffset), y(leftIndex + 1 + yOffset))
                    angleAtRight = InteriorAngle(x(leftIndex + xOffset), y(leftIndex + yOffset), x(rightIndex + xOffset), y(rightIndex + yOffset), x(rightIndex + 1 + xOffset), y(rightIndex + 1 + yOffset))
                    smallest = MinOf4(angleAtLeft, leftLimit - angleAtLeft, angleAtRight, rightLimit - angleAtRight)
                    ' With <= a later pair wins ties, and because best starts at 0, a score of
                    ' exactly 0 still sets the indices; if every score is negative the indices
                    ' keep the caller's values.
                    If best <= smallest Then
                        best = smallest
                        firstIndex = leftIndex
                        secondIndex = rightIndex
                    End If
                End If
            Next
        Next
        ' A firstIndex of -1 reports that no diagonal reaches minAngle, and secondIndex is then
        ' not meaningful.
        If best < minAngle Then
            firstIndex = -1
        End If
    End Sub

    ''' <summary>
    ''' Finds the pair FindExtremePoints returns among vertices with a linked angle below π −
    ''' tolerance and maps it back to ring indices. It then finds where the ring crosses the
    ''' perpendicular bisector of those two points on each side, and lets UpdateNearestPairs choose
    ''' a diagonal between the crossing edges.
    ''' </summary>
    Public Sub SplitPolygon(ByRef minAngle As Double, ByRef count As Integer, ByRef x As Double(), ByVal xOffset As Integer, ByRef y As Double(), ByVal yOffset As Integer, ByRef links As Integer(), ByVal linksOffset As Integer, ByRef angles As Double(), ByRef firstIndex As Integer, ByRef secondIndex As Integer, ByRef work As Double(), ByVal workOffset As Integer)
        Dim midX As Double
        Dim spanX As Double
        Dim measure As Double
        Dim midY As Double
        Dim link As Integer
        Dim index As Integer
        Dim selected As Integer
        Dim leftPair As Integer() = New Integer(2) {}
        Dim rightPair As Integer() = New Integer(2) {}
        Dim spanY As Double
        Dim limit As Double = _pi - _tolerance
        Dim yStart As Integer
        Dim last As Integer

        selected = 0
        last = count - 1
        For index = 0 To last
            link = links(index + linksOffset)
            If link > 0 AndAlso angles(link) < limit Then
                selected = selected + 1
                ' work holds the selected x values at 1..selected and the y values count places
                ' later, so it needs room up to index workOffset + 2·count.
                work(selected + workOffset) = x(index + xOffset)
                work(selected + count + workOffset) = y(index + yOffset)
            End If
        Next
        yStart = workOffset + count + 1
        ' FindExtremePoints sees two 1-based arrays carved out of work and returns 1-based indices
        ' into the selection.
        FindExtremePoints(selected, work, workOffset + 1, work, yStart, firstIndex, secondIndex, measure)
        If ErrorCode = 0 Then
            ' Ordering the pair lets the ring searches below run forward from the first point to
            ' the second.
            If firstIndex > secondIndex Then
                index = firstIndex
                firstIndex = secondIndex
                secondIndex = index
            End If
            spanY = work(secondIndex + count + workOffset) - work(firstIndex + count + workOffset)
            spanX = work(firstIndex + workOffset) - work(secondIndex + workOffset)
            ' The reference point is the midpoint shifted by half the segment turned a quarter
            ' turn. Since that shift is perpendicular, measure equals the dot product of (point −
            ' midpoint) with the segment direction; (0,0) and (2,0) give spanX -2, mid (1,1) and
            ' measure 2(x − 1).
            midX = 0.5 * (work(firstIndex + workOffset) + work(secondIndex + workOffset) - spanY)
            midY = 0.5 * (work(firstIndex + count + workOffset) + work(secondIndex + count + workOffset) - spanX)
            ' Selection index k came from a ring index of at least k-1, so scanning upward from
            ' there finds the vertex; exact equality holds because the coordinates were copied
            ' unchanged, and the first duplicate wins.
            index = firstIndex - 1
            Do
                If x(index + xOffset) = work(firstIndex + workOffset) And y(index + yOffset) = work(firstIndex + count + workOffset) Then
                    firstIndex = index
                    Exit Do
                End If
                index = index + 1
            Loop
            ' The second point lies after the first in the ring, so its search starts at the later
            ' of its own lower bound and firstIndex + 1.
            index = CInt(MaxOf2(secondIndex - 1, firstIndex + 1))
            Do
                If x(index + xOffset) = work(secondIndex + workOffset) And y(index + yOffset) = work(secondIndex + count + workOffset) Then
                    secondIndex = index
                    Exit Do
                End If
                index = index + 1
            Loop
            ' Walks forward to the first vertex on or past the bisector; the second point's
            ' measure is positive, so the walk stops by then, and leftPair is the crossing edge.
            index = firstIndex + 1
            Do
                measure = spanY * (y(index + yOffset) - midY) - spanX * (x(index + xOffset) - midX)
                If measure >= 0.0 Then
                    leftPair(1) = index - 1
                    leftPair(2) = index
                    Exit Do
                End If
                index = index + 1
            Loop
            ' Continues past the second point, wrapping at count, to the first vertex on or before
            ' the bisector; the first point's measure is negative, so the walk ends there at the
            ' latest, and index 0 takes count-1 as its predecessor.
            index = secondIndex + 1
            Do
                If index >= count Then
                    index = 0
                End If
                measure = spanY * (y(index + yOffset) - midY) - spanX * (x(index + xOffset) - midX)
                If measure <= 0.0 Then
                    rightPair(1) = index - 1
                    rightPair(2) = index
                    If index <= 0 Then
                        rightPair(1) = count - 1
                    End If
                    Exit Do
                End If
                index = index + 1
            Loop
            UpdateNearestPairs(minAngle, x, xOffset, y, yOffset, links, linksOffset, angles, leftPair, rightPair, firstIndex, secondIndex)
        End If
    End Sub
End Class
