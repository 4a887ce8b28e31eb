' Builds triangles for a region given by a closed list of node indices (hull) and a point set, and
' appends the new nodes and triangles after the counts already held in nodes and triangles.
' Triangulate runs the stages in order. When BuildConvexHull yields a contour, TraceContour fills
' it with rows of evenly spaced nodes joined by strip triangles and returns a ring of boundary
' nodes, and BuildNeighbors then zips that ring to the hull list. When there is no contour, the
' hull list is split at two extreme points into two chains, and BuildNeighbors zips those chains
' to each other. LinkNeighbors records each zipped triangle and its links, RotateIndices reorders
' the hull list so the zip starts at a chosen node, and ComputeEdgeFlag supplies a tolerant side
' test. Failures are reported through the shared ErrorCode, which Triangulate checks before moving
' to the next stage.
Partial Friend Class Triangulator

    Public Sub Triangulate(ByRef pointCount As Integer, ByRef xCoords() As Double, ByVal xOffset As Integer, ByRef yCoords() As Double, ByVal yOffset As Integer, ByRef spacing As Double, ByRef hullCount As Integer, ByRef hull() As Integer, ByVal hullOffset As Integer, ByRef mode As Integer, ByRef nodeCount As Integer, ByRef triangleCount As Integer, ByRef maxNodes As Integer, ByRef maxTriangles As Integer, ByRef workSize As Integer, ByRef bufferSize As Integer, ByRef nodes(,) As Double, ByRef triangles(,) As Integer, ByRef work() As Integer, ByVal workOffset As Integer, ByRef buffer() As Double, ByVal bufferOffset As Integer, ByRef neighbours(,) As Integer)
        Dim xIndex As Integer
        Dim yIndex As Integer
        Dim workIndex As Integer
        Dim contourCount As Integer
        Dim matchIndex As Integer
        Dim bestIndex As Integer
        Dim lowIndex As Integer
        Dim extremeA As Integer
        Dim extremeB As Integer
        Dim stackStart As Integer
        Dim stackSize As Integer
        Dim traceCount As Integer
        Dim cosAngle As Double
        Dim metric As Double
        Dim sinAngle As Double
        Dim threshold As Double
        Dim upperLinks(,) As Integer
        Dim lowerLinks(,) As Integer

        ' work must hold pointCount+1 entries, and buffer must hold two slices of pointCount+1
        ' plus one of pointCount; for example, pointCount 10 needs workSize 11 and bufferSize 32.
        If workSize < pointCount + 1 Then
            ErrorCode = 6
            Return
        End If
        If bufferSize < 3 * pointCount + 2 Then
            ErrorCode = 7
            Return
        End If

        Dim widthIndex As Integer
        Dim xNext As Integer
        Dim yNext As Integer
        Dim stackIndex As Integer
        Dim linkIndex As Integer
        Dim extraIndex As Integer
        Dim idx As Integer
        Dim workBase As Integer
        Dim edgeCount As Integer
        Dim xStart As Integer = 1
        Dim widthStart As Integer
        Dim linkStart As Integer
        ' Each slice starts pointCount+1 slots after the previous one, so with pointCount 10 the y
        ' slice starts at 12 and the width slice at 23, before bufferOffset is added.
        Dim yStart As Integer = xStart + pointCount + 1
        widthStart = yStart + pointCount + 1
        workBase = 1
        Dim px As Double
        Dim py As Double
        Dim bestDistance As Double
        Dim halfDiagonal As Double = spacing / Math.Sqrt(2)
        Dim startX As Double
        Dim startY As Double
        Dim hasContour As Boolean
        Dim block(,) As Integer
        Dim remaining As Integer
        Dim row As Integer
        Dim col As Integer

        ' Every point gets the same width, spacing/√2, so BuildConvexHull receives a uniform
        ' width; spacing 2 gives about 1.414.
        For idx = 0 To pointCount - 1
            buffer(widthStart + idx + bufferOffset - 1) = halfDiagonal
        Next
        widthIndex = widthStart + bufferOffset - 1

        xIndex = xStart + bufferOffset - 1
        yIndex = yStart + bufferOffset - 1
        workIndex = workBase + workOffset - 1
        ' BuildConvexHull writes contourCount points into the x and y slices. A count of zero
        ' selects the plain-polygon branch below.
        BuildConvexHull(pointCount, xCoords, xOffset, yCoords, yOffset, buffer, widthIndex, contourCount, buffer, xIndex, buffer, yIndex, work, workIndex)

        If ErrorCode = 0 Then
            hasContour = contourCount > 0

            If hasContour Then
                xNext = xStart + 1 + bufferOffset - 1
                yNext = yStart + 1 + bufferOffset - 1
                FindExtremePoints(contourCount, buffer, xNext, buffer, yNext, extremeA, extremeB, metric)
                If ErrorCode <> 0 Then
                    Return
                End If
                xIndex = xStart + bufferOffset - 1
                yIndex = yStart + bufferOffset - 1
                ' TraceContour later treats ys(0) as the top and ys(lowIndex) as the bottom of the
                ' rotated contour, so their difference is the height that is scanned in rows.
                RotatePoints(contourCount, buffer, xIndex, buffer, yIndex, extremeA, extremeB, lowIndex, cosAngle, sinAngle)
                ' Six stack slots are allowed per row. A height of 2.5*spacing gives Int(2.5)=2,
                ' so 3 rows and stackSize 18, and work must then hold 19 entries because the stack
                ' also uses slot 0.
                stackSize = CInt(6 * (1 + Int((buffer(yStart + bufferOffset - 1) - buffer(yStart + lowIndex + bufferOffset - 1)) / spacing)))
                If stackSize + 1 > workSize Then
                    ErrorCode = 6
                    Return
                End If

                stackStart = 1
                stackIndex = stackStart + workOffset - 1
                ' On return, work from stackStart holds a ring of traceCount+1 boundary node
                ' numbers whose last entry repeats the first.
                TraceContour(contourCount, buffer, xIndex, buffer, yIndex, spacing, lowIndex, cosAngle, sinAngle, mode, nodeCount, triangleCount, maxNodes, maxTriangles, stackSize, nodes, triangles, traceCount, work, stackIndex)
                If ErrorCode <> 0 Then
                    Return
                End If
                ' The first ring entry anchors the hull search. It is the first node of the top
                ' row, or the only row's last node when just one row was traced.
                startX = nodes(1, work(stackStart + workOffset - 1))
                startY = nodes(2, work(stackStart + workOffset - 1))
                If traceCount > 0 Then
                    ' sin*x + cos*y undoes the rotation TraceContour applied: with x = cos*p +
                    ' sin*L and y = cos*L - sin*p it equals L. The threshold is therefore the top
                    ' row's level.
                    threshold = sinAngle * startX + cosAngle * startY
                End If
                ' Only hull nodes strictly above the threshold are considered, or all of them when
                ' no ring was traced, and the closest one is kept. If none qualifies, bestIndex
                ' keeps its default of 0.
                bestDistance = 100000 * spacing ^ 2
                For idx = 0 To hullCount - 1
                    px = nodes(1, hull(idx + hullOffset))
                    py = nodes(2, hull(idx + hullOffset))
                    If traceCount <= 0 OrElse Not (sinAngle * px + cosAngle * py <= threshold) Then
                        metric = (px - startX) ^ 2 + (py - startY) ^ 2
                        If metric < bestDistance Then
                            bestDistance = metric
                            bestIndex = idx
                        End If
                    End If
                Next
                ' RotateIndices moves only entries 0..hullCount-1, so the closing slot hullCount
                ' is rewritten afterwards to repeat the new first node; BuildNeighbors reads one
                ' past the last hull entry through that slot.
                RotateIndices(hullCount, hull, hullOffset, bestIndex)
                hull(hullCount + hullOffset) = hull(0 + hullOffset)
                ' One triangle is made per hull edge and per ring edge, so 8 hull nodes and a
                ' 12-edge ring give 20. The work area for Dispatch begins just past the ring's
                ' traceCount+1 entries.
                edgeCount = hullCount + traceCount
                linkStart = stackStart + traceCount + 1
            Else
                ' Without a contour, the extremes come straight from the input coordinates, read
                ' from index 1. They are matched to hull entries by exact coordinate equality. If
                ' no entry matches, the index ends at hullCount, which RotateIndices treats as a
                ' rotation by zero.
                FindExtremePoints(pointCount, xCoords, 1 + xOffset, yCoords, 1 + yOffset, extremeA, extremeB, metric)
                If ErrorCode <> 0 Then
                    Return
                End If
                bestIndex = 0
                Do While bestIndex < hullCount
                    If xCoords(extremeA + xOffset) = nodes(1, hull(bestIndex + hullOffset)) And yCoords(extremeA + yOffset) = nodes(2, hull(bestIndex + hullOffset)) Then
                        Exit Do
                    End If
                    bestIndex = bestIndex + 1
                Loop
                RotateIndices(hullCount, hull, hullOffset, bestIndex)
                hull(hullCount + hullOffset) = hull(0 + hullOffset)
                ' The search for extremeB starts at position 1 because position 0 now holds
                ' extremeA; hull(0..matchIndex) then runs from A to B.
                matchIndex = 1
                Do While matchIndex < hullCount
                    If xCoords(extremeB + xOffset) = nodes(1, hull(matchIndex + hullOffset)) And yCoords(extremeB + yOffset) = nodes(2, hull(matchIndex + hullOffset)) Then
                        Exit Do
                    End If
                    matchIndex = matchIndex + 1
                Loop
                ' Entries matchIndex+1..hullCount-1 are reversed by swapping from both ends;
                ' hullCount 10 and matchIndex 3 swap 4↔9, 5↔8 and 6↔7. The second chain then
                ' starts at A's other neighbour, and once slot hullCount is set to B it ends at B,
                ' so both chains run from A to B.
                bestIndex = hullCount
                For idx = matchIndex + 1 To CInt(matchIndex + (hullCount - matchIndex - 1) / 2)
                    bestIndex = bestIndex - 1
                    extremeA = hull(idx + hullOffset)
                    hull(idx + hullOffset) = hull(bestIndex + hullOffset)
                    hull(bestIndex + hullOffset) = extremeA
                Next
                hull(hullCount + hullOffset) = hull(matchIndex + hullOffset)
                ' A polygon with hullCount vertices yields hullCount-2 triangles, and no ring
                ' entries are reserved in work ahead of them.
                edgeCount = hullCount - 2
                linkStart = 1
            End If

            If triangleCount + edgeCount > maxTriangles Then
                ErrorCode = 9
                Return
            End If
            ' One slot per triangle for the swap queue from extraIndex; the triangle links live in
            ' neighbours, not in work. For linkStart 1 and edgeCount 10, workSize must be at least 10.
            If workSize < linkStart + edgeCount - 1 Then
                ErrorCode = 6
                Return
            End If

            If hasContour Then
                stackIndex = stackStart + workOffset - 1
                linkIndex = linkStart + workOffset - 1
                ' The hull list is the left chain and the ring in work is the right chain. Their
                ' triangles are copied into triangles after the existing triangleCount columns,
                ' skipping row and column 0 because the arrays are used 1-based.
                BuildNeighbors(hasContour, hullCount, traceCount, hull, hullOffset, work, stackIndex, mode, nodes, upperLinks, neighbours)
                For row = 1 To upperLinks.GetLength(0) - 1
                    For col = 1 To upperLinks.GetLength(1) - 1
                        triangles(row, col + triangleCount) = upperLinks(row, col)
                    Next
                Next
            Else
                linkIndex = linkStart + workOffset - 1
                ' The right chain is the hull list viewed from matchIndex, so rightList(k) is
                ' hull(matchIndex+k), and entries 1..remaining run from A's other neighbour to B.
                remaining = hullCount - matchIndex
                BuildNeighbors(hasContour, matchIndex, remaining, hull, hullOffset, hull, matchIndex + hullOffset, mode, nodes, lowerLinks, neighbours)
                For row = 1 To lowerLinks.GetLength(0) - 1
                    For col = 1 To lowerLinks.GetLength(1) - 1
                        triangles(row, col + triangleCount) = lowerLinks(row, col)
                    Next
                Next
            End If

            If ErrorCode = 0 Then
                extraIndex = linkStart + workOffset - 1
                ' The new triangles are staged in block, sized 3 by edgeCount, for Dispatch. Its
                ' changes are copied back into the same columns before triangleCount advances.
                ReDim block(3, edgeCount)
                For row = 1 To block.GetLength(0) - 1
                    For col = 1 To block.GetLength(1) - 1
                        block(row, col) = triangles(row, col + triangleCount)
                    Next
                Next
                Dispatch(hasContour, mode, edgeCount, nodes, block, neighbours, linkIndex, work, extraIndex)
                For row = 1 To block.GetLength(0) - 1
                    For col = 1 To block.GetLength(1) - 1
                        triangles(row, col + triangleCount) = block(row, col)
                    Next
                Next
                triangleCount = triangleCount + edgeCount
            End If
        End If
    End Sub

    ''' <summary>
    ''' Zips two chains of node numbers into a strip of triangles, stepping along one chain at a
    ''' time as a merge steps along two lists. With checkSides, both chains are closed rings that
    ''' are walked completely, giving leftCount+rightCount triangles. Without it, the chains share
    ''' their first node, the first triangle is made up front, and leftCount+rightCount-2 triangles
    ''' result.
    ''' </summary>
    Public Sub BuildNeighbors(ByRef checkSides As Boolean, ByRef leftCount As Integer, ByRef rightCount As Integer, ByRef leftList() As Integer, ByVal leftOffset As Integer, ByRef rightList() As Integer, ByVal rightOffset As Integer, ByRef mode As Integer, ByRef nodes(,) As Double, ByRef links(,) As Integer, ByRef neighbours(,) As Integer)
        Dim rightEnd As Integer
        Dim secondFlag As Integer
        Dim rightPos As Integer
        Dim leftPos As Integer
        Dim firstFlag As Integer
        Dim leftEnd As Integer
        Dim rightY0 As Double
        Dim leftY0 As Double
        Dim rightX0 As Double
        Dim leftX1 As Double
        Dim rightX1 As Double
        Dim leftY1 As Double
        Dim rightY1 As Double
        Dim leftX0 As Double
        Dim offset As Double
        Dim side As Integer

        ' ReDim bounds are inclusive, so nextLink is one more than the triangle count; leftCount 8
        ' and rightCount 12 with checkSides give nextLink 21, stored as each triangle's outer
        ' link.
        ReDim links(3, leftCount + rightCount - If(checkSides, 0, 2))
        Dim nextLink As Integer = links.GetLength(1)
        Dim linkIndex As Integer = 0

        If checkSides Then
            leftEnd = leftCount
            rightEnd = rightCount
            leftPos = 0
            rightPos = 0
        Else
            ' The first triangle joins the shared start leftList(0) to the second node of each
            ' chain. Its backward link, 0 from LinkNeighbors, is replaced by nextLink.
            LinkNeighbors(True, leftList(1 + leftOffset), rightList(1 + rightOffset), leftList(0 + leftOffset), nextLink, linkIndex, links, neighbours)
            neighbours(2, 1) = nextLink
            ' Three or fewer nodes in total form only that one triangle.
            If leftCount + rightCount <= 3 Then
                Return
            End If
            leftEnd = leftCount - 1
            rightEnd = rightCount - 1
            leftPos = 1
            rightPos = 1
            firstFlag = 1
            secondFlag = 1
        End If

        ' Each pass adds one triangle on the current left edge and right edge, and stops as soon
        ' as either chain reaches its end.
        Do Until leftPos >= leftEnd Or rightPos >= rightEnd
            leftX0 = nodes(1, leftList(leftPos + leftOffset))
            leftY0 = nodes(2, leftList(leftPos + leftOffset))
            leftX1 = nodes(1, leftList(leftPos + 1 + leftOffset))
            leftY1 = nodes(2, leftList(leftPos + 1 + leftOffset))
            rightX0 = nodes(1, rightList(rightPos + rightOffset))
            rightY0 = nodes(2, rightList(rightPos + rightOffset))
            rightX1 = nodes(1, rightList(rightPos + 1 + rightOffset))
            rightY1 = nodes(2, rightList(rightPos + 1 + rightOffset))
            ' SwapTest receives the four corners of the quadrilateral between the two current
            ' edges.
            side = SwapTest(rightX1, rightY1, rightX0, rightY0, leftX0, leftY0, leftX1, leftY1)
            If checkSides Then
                offset = 0
                firstFlag = ComputeEdgeFlag(leftX0, leftY0, rightX0, rightY0, rightX1, rightY1, offset)
                offset = 0
                secondFlag = ComputeEdgeFlag(leftX1, leftY1, rightX0, rightY0, rightX1, rightY1, offset)
            End If
            ' And binds tighter than Or, so the left chain advances when SwapTest gives at most 0,
            ' or when both left nodes get a non-positive flag against the current right edge.
            ' Without checkSides both flags stay 1, and only SwapTest decides.
            If side <= 0 Or firstFlag <= 0 And secondFlag <= 0 Then
                LinkNeighbors(True, leftList(leftPos + 1 + leftOffset), rightList(rightPos + rightOffset), leftList(leftPos + leftOffset), nextLink, linkIndex, links, neighbours)
                leftPos = leftPos + 1
            Else
                LinkNeighbors(False, leftList(leftPos + leftOffset), rightList(rightPos + 1 + rightOffset), rightList(rightPos + rightOffset), nextLink, linkIndex, links, neighbours)
                rightPos = rightPos + 1
            End If
        Loop

        ' The chain that still has edges is drained, and each Do loop runs at least once. Without
        ' checkSides, that chain's end is raised by one when the other chain stopped exactly at
        ' its end, so the walk reaches its final node.
        If leftPos < leftEnd Then
            If Not checkSides And rightPos = rightEnd Then
                leftEnd = leftEnd + 1
            End If
            Do
                LinkNeighbors(True, leftList(leftPos + 1 + leftOffset), rightList(rightPos + rightOffset), leftList(leftPos + leftOffset), nextLink, linkIndex, links, neighbours)
                leftPos = leftPos + 1
            Loop While leftPos < leftEnd
        Else
            If Not checkSides And leftPos = leftEnd Then
                rightEnd = rightEnd + 1
            End If
            Do
                LinkNeighbors(False, leftList(leftPos + leftOffset), rightList(rightPos + 1 + rightOffset), rightList(rightPos + rightOffset), nextLink, linkIndex, links, neighbours)
                If checkSides Then
                    offset = 0
                    firstFlag = ComputeEdgeFlag(nodes(1, leftList(leftPos + leftOffset)), nodes(2, leftList(leftPos + leftOffset)), nodes(1, rightList(rightPos + 1 + rightOffset)), nodes(2, rightList(rightPos + 1 + rightOffset)), nodes(1, rightList(rightPos + rightOffset)), nodes(2, rightList(rightPos + rightOffset)), offset)
                End If
                rightPos = rightPos + 1
            Loop While rightPos < rightEnd
        End If

        ' The first triangle's backward link was 0 (count-1 for count 1), so it is pointed at the
        ' last triangle, number leftCount+rightCount, which closes the ring. Which slot holds that
        ' link depends on which chain the first triangle advanced.
        If checkSides Then
            If neighbours(2, 1) = 0 Then
                neighbours(2, 1) = leftCount + rightCount
            Else
                neighbours(3, 1) = leftCount + rightCount
            End If
        End If
    End Sub

    ''' <summary>
    ''' Classifies p against the line p1→p2 shifted by offset: cross divided by the segment length
    ''' is p's signed distance, positive on the right, plus offset. For p1 (0,0), p2 (1,0) and p
    ''' (0,-1), cross is 1, so the result is 1 whenever _tolerance times the largest absolute
    ''' component is below 1. Values within ±limit give 0.
    ''' </summary>
    Public Function ComputeEdgeFlag(ByRef px As Double, ByRef py As Double, ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef offset As Double) As Integer
        Dim result As Integer
        Dim cross As Double
        Dim dy As Double
        Dim ux As Double
        Dim uy As Double
        Dim limit As Double
        Dim dx As Double = x2 - x1
        dy = y2 - y1
        ux = px - x1
        uy = py - y1
        limit = _tolerance * MaxOf5(Math.Abs(dx), Math.Abs(dy), Math.Abs(ux), Math.Abs(uy), Math.Abs(offset))
        cross = dy * ux - dx * uy + offset * Math.Sqrt(dx * dx + dy * dy)
        If limit < cross Then
            result = 1
        ElseIf -limit <= cross Then
            result = 0
        Else
            result = -1
        End If
        Return result
    End Function

    ''' <summary>
    ''' Appends triangle count+1 with the three given vertices and stores in links its own number,
    ''' the previous triangle count-1 and outerLink. forward puts the previous triangle in slot 2;
    ''' otherwise it goes in slot 3.
    ''' </summary>
    Public Sub LinkNeighbors(ByRef forward As Boolean, ByRef first As Integer, ByRef second As Integer, ByRef third As Integer, ByRef outerLink As Integer, ByRef count As Integer, ByRef vertices(,) As Integer, ByRef links(,) As Integer)
        count = count + 1
        vertices(1, count) = first
        vertices(2, count) = second
        vertices(3, count) = third
        links(1, count) = count
        If forward Then
            links(2, count) = count - 1
            links(3, count) = outerLink
            Return
        End If
        links(2, count) = outerLink
        links(3, count) = count - 1
    End Sub

    ''' <summary>
    ''' Rotates indices(0..count-1) left in place, so entry i then holds old entry (i+shift) mod
    ''' count; count 6 and shift 2 turn a b c d e f into c d e f a b. Negative shifts are normalised
    ''' into range, and count must be positive because Mod by zero throws.
    ''' </summary>
    Public Sub RotateIndices(ByRef count As Integer, ByRef indices() As Integer, ByVal offset As Integer, ByRef shift As Integer)
        Dim target As Integer
        Dim cycleStart As Integer
        Dim cycleIndex As Integer
        Dim source As Integer
        Dim saved As Integer

        Dim steps As Integer = shift Mod count
        If steps < 0 Then
            steps = steps + count
        End If
        If steps <> 0 Then
            Dim cycleLength As Integer
            Dim divisor As Integer = count
            Dim remainder As Integer = steps
            Dim temp As Integer
            ' Euclid's algorithm leaves divisor at gcd(count, steps), and the rotation splits into
            ' that many cycles of count/gcd positions each. For count 6 and steps 2, two cycles
            ' 0←2←4 and 1←3←5 each take 2 moves before the saved value is put back.
            Do
                temp = divisor Mod remainder
                divisor = remainder
                remainder = temp
            Loop While temp > 0
            cycleLength = CInt(count / divisor - 1)
            For cycleStart = 0 To divisor - 1
                saved = indices(cycleStart + offset)
                target = cycleStart
                For cycleIndex = 1 To cycleLength
                    source = target + steps
                    If source >= count Then
                        source = source - count
                    End If
                    indices(target + offset) = indices(source + offset)
                    target = source
                Next
                indices(target + offset) = saved
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the rotated contour with rows of nodes spaced by spacing, top row first, and
    ''' triangulates each pair of adjacent rows as a strip. The left side is followed from contour
    ''' index 0 forward and the right side from pointCount backward. Boundary nodes go on a lower
    ''' stack growing up from slot 0 and an upper stack growing down from stackSize, and the two are
    ''' joined into one ring at the end.
    ''' </summary>
    Public Sub TraceContour(ByRef pointCount As Integer, ByRef xs() As Double, ByVal xOffset As Integer, ByRef ys() As Double, ByVal yOffset As Integer, ByRef spacing As Double, ByRef lowIndex As Integer, ByRef cosAngle As Double, ByRef sinAngle As Double, ByRef mode As Integer, ByRef nodeCount As Integer, ByRef triangleCount As Integer, ByRef maxNodes As Integer, ByRef maxTriangles As Integer, ByRef stackSize As Integer, ByRef nodes(,) As Double, ByRef triangles(,) As Integer, ByRef resultCount As Integer, ByRef stack() As Integer, ByVal stackOffset As Integer)
        Dim rightSeg As Integer
        Dim lowerPos As Integer
        Dim lastNode As Integer
        Dim prevFirst As Integer
        Dim row As Integer
        Dim firstNode As Integer
        Dim prevLast As Integer
        Dim leftSeg As Integer
        Dim stepCount As Integer
        Dim upperPos As Integer
        Dim rightX As Double
        Dim prevLeft As Double
        Dim position As Double
        Dim prevRight As Double
        Dim level As Double
        Dim curEnd As Integer
        Dim prevStart As Integer
        Dim curIdx As Integer
        Dim idx As Integer
        Dim curStart As Integer
        Dim apex As Integer
        Dim prevEnd As Integer
        Dim curPos As Double
        Dim levelCos As Double
        Dim maxLeft As Double
        Dim minRight As Double
        Dim levelSin As Double
        Dim prevPos As Double
        Dim leftX As Double

        ' Rows are centred vertically: a height of 2.5*spacing gives rowCount 2, which is three
        ' rows, with the first row 0.25*spacing below ys(0) and the same gap left above the
        ' bottom.
        Dim rowCount As Integer = CInt(Int((ys(0 + yOffset) - ys(lowIndex + yOffset)) / spacing))
        level = ys(0 + yOffset) - 0.5 * (ys(0 + yOffset) - ys(lowIndex + yOffset) - rowCount * spacing)
        leftSeg = 0
        rightSeg = pointCount

        For row = 0 To rowCount
            ' Segment pointers only move downward, so each contour edge is passed over once across
            ' all rows. Each side's x at the level comes from linear interpolation along its
            ' segment.
            Do While ys(leftSeg + 1 + yOffset) > level
                leftSeg = leftSeg + 1
            Loop
            Do While ys(rightSeg - 1 + yOffset) > level
                rightSeg = rightSeg - 1
            Loop
            leftX = xs(leftSeg + xOffset) + (xs(leftSeg + 1 + xOffset) - xs(leftSeg + xOffset)) * (level - ys(leftSeg + yOffset)) / (ys(leftSeg + 1 + yOffset) - ys(leftSeg + yOffset))
            rightX = xs(rightSeg + xOffset) + (xs(rightSeg - 1 + xOffset) - xs(rightSeg + xOffset)) * (level - ys(rightSeg + yOffset)) / (ys(rightSeg - 1 + yOffset) - ys(rightSeg + yOffset))
            ' Nodes are centred in the row: a width of 3.4*spacing gives stepCount 3 and four
            ' nodes, the first 0.2*spacing in from leftX.
            stepCount = CInt(Int((rightX - leftX) / spacing))
            position = leftX + 0.5 * (rightX - leftX - stepCount * spacing)
            If nodeCount + stepCount + 1 > maxNodes Then
                ErrorCode = 3
                Return
            End If

            ' Each node's row position and level are rotated back by the angle. leftX and rightX
            ' are then reset to the first and last nodes' positions, not the contour crossings.
            levelCos = cosAngle * level
            levelSin = sinAngle * level
            firstNode = nodeCount + 1
            leftX = position
            For idx = 0 To stepCount
                nodeCount = nodeCount + 1
                nodes(1, nodeCount) = cosAngle * position + levelSin
                nodes(2, nodeCount) = levelCos - sinAngle * position
                position += spacing
            Next
            lastNode = nodeCount
            rightX = position - spacing

            ' A single row yields no triangles, and the ring holds only its last node, with
            ' resultCount 0.
            If rowCount = 0 Then
                resultCount = 0
                stack(0 + stackOffset) = nodeCount
                Return
            End If

            ' The whole first row is boundary: its first node opens the lower stack, and all its
            ' nodes go on the upper stack, the first node at slot stackSize.
            If row = 0 Then
                lowerPos = 0
                stack(lowerPos + stackOffset) = firstNode
                upperPos = stackSize + 1
                For idx = firstNode To lastNode
                    upperPos = upperPos - 1
                    stack(upperPos + stackOffset) = idx
                Next
            Else
                maxLeft = MaxOf2(leftX, prevLeft)
                minRight = MinOf2(rightX, prevRight)
                ' The strip uses the overlap of the two row spans plus the nearest node lying
                ' outside it by more than _tolerance. A gap of 2.3 spacings picks node 2, a gap of
                ' exactly 2 picks node 1, and a negative index is clamped to 0.
                If prevLeft = maxLeft Then
                    prevStart = prevFirst
                    position = (prevLeft - leftX) / spacing
                    idx = CInt(Int(position + _tolerance))
                    If Math.Abs(position - idx) <= _tolerance Then
                        idx = idx - 1
                    End If
                    If idx < 0 Then
                        idx = 0
                    End If
                    curStart = firstNode + idx
                Else
                    curStart = firstNode
                    position = (leftX - prevLeft) / spacing
                    idx = CInt(Int(position + _tolerance))
                    If Math.Abs(position - idx) <= _tolerance Then
                        idx = idx - 1
                    End If
                    If idx < 0 Then
                        idx = 0
                    End If
                    prevStart = prevFirst + idx
                End If
                If prevRight = minRight Then
                    prevEnd = prevLast
                    position = (rightX - prevRight) / spacing
                    idx = CInt(Int(position + _tolerance))
                    If Math.Abs(position - idx) <= _tolerance Then
                        idx = idx - 1
                    End If
                    If idx < 0 Then
                        idx = 0
                    End If
                    curEnd = lastNode - idx
                Else
                    curEnd = lastNode
                    position = (prevRight - rightX) / spacing
                    idx = CInt(Int(position + _tolerance))
                    If Math.Abs(position - idx) <= _tolerance Then
                        idx = idx - 1
                    End If
                    If idx < 0 Then
                        idx = 0
                    End If
                    prevEnd = prevLast - idx
                End If

                ' The two row segments are merged like sorted lists. The step goes along the one
                ' with the smaller position, with the current row winning ties, and once one
                ' segment is exhausted only the other advances. Each step emits the previous-row
                ' node, the node just passed and the current-row node.
                If prevStart < prevEnd Or curStart < curEnd Then
                    idx = prevStart
                    curIdx = curStart
                    prevPos = prevLeft + (idx - prevFirst) * spacing
                    curPos = leftX + (curIdx - firstNode) * spacing
                    Do
                        If curIdx < curEnd And (curPos <= prevPos Or idx = prevEnd) Then
                            apex = curIdx
                            curIdx = curIdx + 1
                            curPos += spacing
                        Else
                            apex = idx
                            idx = idx + 1
                            prevPos += spacing
                        End If
                        triangleCount = triangleCount + 1
                        If triangleCount > maxTriangles Then
                            ErrorCode = 9
                            Return
                        End If
                        triangles(1, triangleCount) = idx
                        triangles(2, triangleCount) = apex
                        triangles(3, triangleCount) = curIdx
                    Loop While idx < prevEnd Or curIdx < curEnd
                End If

                ' Nodes left of the strip are boundary. These are prevFirst+1..prevStart when the
                ' previous row reaches further left, otherwise curStart down to firstNode; in both
                ' cases firstNode is the last node pushed on the lower stack.
                If prevLeft < leftX Then
                    For idx = prevFirst + 1 To prevStart
                        lowerPos = lowerPos + 1
                        stack(lowerPos + stackOffset) = idx
                    Next
                    lowerPos = lowerPos + 1
                    stack(lowerPos + stackOffset) = firstNode
                Else
                    For idx = curStart To firstNode Step -1
                        lowerPos = lowerPos + 1
                        stack(lowerPos + stackOffset) = idx
                    Next
                End If

                ' The right side mirrors this on the upper stack, and lastNode is always its last
                ' push.
                If prevRight > rightX Then
                    For idx = prevLast - 1 To prevEnd Step -1
                        upperPos = upperPos - 1
                        stack(upperPos + stackOffset) = idx
                    Next
                    upperPos = upperPos - 1
                    stack(upperPos + stackOffset) = lastNode
                Else
                    For idx = curEnd To lastNode
                        upperPos = upperPos - 1
                        stack(upperPos + stackOffset) = idx
                    Next
                End If
            End If

            ' The next row lies one spacing lower, and this row becomes the previous one.
            level -= spacing
            prevFirst = firstNode
            prevLast = lastNode
            prevLeft = leftX
            prevRight = rightX
        Next

        ' The last row closes the bottom. Its interior nodes go on the lower stack, because its
        ' firstNode and lastNode are already on the two stacks. A one-node last row sits on both
        ' stacks, so its upper copy is dropped.
        If stepCount = 0 Then
            upperPos = upperPos + 1
        Else
            For idx = firstNode + 1 To lastNode - 1
                lowerPos = lowerPos + 1
                stack(lowerPos + stackOffset) = idx
            Next
        End If
        ' The two stacks must not meet; if they do, ErrorCode 10 is set.
        If upperPos <= lowerPos Then
            ErrorCode = 10
            Return
        End If
        ' Reading the upper stack from its newest entry lists the right side from bottom to top,
        ' then the first row from right to left. It ends with the first row's first node, so the
        ' ring's last entry repeats stack(0).
        For idx = upperPos To stackSize
            lowerPos = lowerPos + 1
            stack(lowerPos + stackOffset) = stack(idx + stackOffset)
        Next
        resultCount = lowerPos
    End Sub
End Class
