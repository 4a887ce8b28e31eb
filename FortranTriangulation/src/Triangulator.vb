' Drives a multi-stage planar triangulation. Triangulate checks capacity limits and builds a
' boundary front, either from loops or from segments. It then runs node elimination, reflex-angle
' accumulation, triangle building, node ordering and adjacency building in turn, passing the same
' fixed-size work arrays by reference from stage to stage. Stages share status through ErrorCode,
' whose setter throws on any nonzero value, so a failing stage raises an exception while checks
' for zero gate the later stages. Small helpers give a prime hash capacity, a cyclic weighted
' difference sum, a 2D cross product, even subdivision of loop edges, and maxima or minima of
' several doubles.
Partial Class Triangulator

    ''' <summary>
    ''' Equals the spacing between 1.0 and the next larger double (2^-52). Triangulate sets
    ''' _tolerance to 100 times this value.
    ''' </summary>
    Const MachineEpsilon As Double = 2.220446049250313E-16
    Dim _pi As Double = Math.PI
    ''' <summary>
    ''' Slack used when comparing front angles against pi; Triangulate assigns it before any stage
    ''' runs.
    ''' </summary>
    Dim _tolerance As Double
    Dim _statusCode As Integer
    Dim _pendingCount As Integer
    Public CurrentIndex As Integer
    Public EdgeCount As Integer
    Public ResultCode As Integer
    Public OutputIndex As Integer
    Public Fraction As Double
    Public Scale As Double
    Public PivotY As Double
    Public TargetY As Double
    Public IsConverged As Boolean
    ''' <summary>
    ''' A 4 by 10001 integer table kept at class level and handed to OrderNodes on each call to
    ''' Triangulate.
    ''' </summary>
    Dim _adjacency(3, 10000) As Integer

    ''' <summary>
    ''' The backing field is written first, so a nonzero code stays readable even though the setter
    ''' then throws. Assigning 0 clears it quietly; assigning any other value, such as 3 from
    ''' BuildEdges, raises an exception carrying that number.
    ''' </summary>
    Private Property ErrorCode As Integer
        Get
            Return _statusCode
        End Get
        Set(ByVal value As Integer)
            _statusCode = value
            If value = 0 Then
                Return
            End If
            Throw New System.Exception("Invalid Error Code " & value.ToString)
        End Set
    End Property

    ''' <summary>
    ''' Inputs are ByRef, so the caller's minAngle and maxAngle come back converted to radians and
    ''' nodeCount grows as stages add nodes. On a capacity overflow the method returns with no
    ''' result and no error. An inputMode other than 1 or 2 builds no front, which leaves lastLoop
    ''' and segmentCount at 0.
    ''' </summary>
    Public Sub Triangulate(ByRef nodeCount As Integer, ByRef coordinates(,) As Double, ByRef triangleCount As Integer, ByRef triangles(,) As Integer, ByRef meshSize As Double,
                           ByRef minAngle As Double, ByRef maxAngle As Double, ByRef smoothing As Double, ByRef gradation As Double, ByRef iterationLimit As Integer,
                           ByRef smoothingPasses As Integer, ByRef boundaryCount As Integer, ByRef boundaryNodeCounts() As Integer, ByRef boundaryTypes() As Integer,
                           ByRef boundaryFlags() As Integer, ByRef inputMode As Integer, ByRef nodeFlags() As Integer, ByRef nodeList() As Integer, ByRef boundaryNodeCount As Integer)
        Dim maxElements As Integer = 10000
        Dim maxHash As Integer = 1201
        Dim maxLoopNodes As Integer = 350
        Dim maxFrontNodes As Integer = 900
        Dim maxLoops As Integer = 30
        Dim maxSegments As Integer = 400
        Dim maxEdges As Integer = 2000
        Dim maxTriangles As Integer = 8000
        Dim maxNodes As Integer = 5000
        Dim maxWork As Integer = 1500
        Dim hashTable(4, maxHash) As Integer
        Dim hashIndex(maxHash - 1) As Integer
        Dim loopStart(maxLoopNodes) As Integer
        Dim frontNodes(maxFrontNodes) As Integer
        Dim loopIndex(maxLoops) As Integer
        Dim edges(4, maxEdges) As Integer
        Dim triangleLinks(3, maxTriangles) As Integer
        Dim edgeOrder(maxEdges) As Integer
        Dim edgeMap(maxEdges) As Integer
        Dim nodeWeights(maxLoopNodes) As Double
        Dim nodeLengths(maxLoopNodes) As Double
        Dim angles(maxEdges) As Double
        Dim nodeWork(maxLoopNodes) As Double
        Dim workBuffer(maxWork) As Double
        Dim segmentCount As Integer, lastLoop As Integer, frontCount As Integer
        Dim relaxation As Double
        Dim smoothNodes As Boolean
        Dim firstNewNode As Integer
        Dim index As Integer, hashSize As Integer, fixedNodes As Integer, initialNodeCount As Integer, markedCount As Integer, totalNodes As Integer

        relaxation = 1.0
        _tolerance = 2.220446049250313E-14
        ' Converted once here so every later stage compares angles in radians, e.g. 30 degrees
        ' becomes about 0.5236.
        minAngle = minAngle * _pi / 180.0
        maxAngle = maxAngle * _pi / 180.0
        ' Smoothing is enabled only for a factor inside the closed range 0 to 1; a negative value
        ' or one above 1 turns it off.
        smoothNodes = smoothing >= 0.0 And smoothing <= 1.0
        ' More than 5000 input nodes, or more than 30 boundaries, ends the run before any array is
        ' touched.
        If maxNodes < nodeCount Then
            Return
        End If
        If maxLoops < boundaryCount Then
            Return
        End If
        If inputMode = 1 Then
            ' Mode 1 describes closed loops; lastLoop is the zero-based index of the final loop.
            lastLoop = boundaryCount - 1
            BuildFrontFromLoops(lastLoop, boundaryNodeCounts, coordinates, maxLoopNodes, maxEdges, maxFrontNodes, nodeCount, boundaryNodeCount, frontCount, segmentCount,
                                nodeList, loopStart, edges, angles, frontNodes)
        ElseIf inputMode = 2 Then
            ' Mode 2 describes boundary segments; their node counts are summed and must fit within
            ' 400.
            totalNodes = 0
            For index = 1 To boundaryCount
                totalNodes = totalNodes + boundaryNodeCounts(index)
            Next
            If maxSegments < totalNodes Then
                Return
            End If
            ' Negative flags are counted and halved, so each counted pair yields one entry. CInt
            ' rounds halves to even: 5 becomes 2 and 7 becomes 4.
            markedCount = 0
            For index = 1 To totalNodes
                If boundaryFlags(index) < 0 Then
                    markedCount = markedCount + 1
                End If
            Next
            markedCount = CInt(markedCount / 2)
            If maxHash < markedCount Then
                Return
            End If
            ' Sizes the segment hash at about half the marked count. For example, 10 negative
            ' flags give 5 pairs, Int(5/2) = 2, and FindPrimeAtLeast(2) returns 17. The result is
            ' then capped at maxHash.
            hashSize = FindPrimeAtLeast(CInt(Int(markedCount / 2)))
            If hashSize > maxHash Then
                hashSize = maxHash
            End If
            BuildFrontFromSegments(nodeCount, coordinates, maxElements, boundaryCount, boundaryNodeCounts, boundaryTypes, boundaryFlags, maxLoopNodes, maxEdges, maxFrontNodes,
                                   boundaryNodeCount, frontCount, lastLoop, segmentCount, nodeList, loopStart, edges, angles, frontNodes, hashSize, markedCount, hashIndex,
                                   hashTable, loopIndex, ErrorCode)
        End If
        If ErrorCode = 0 Then
            initialNodeCount = nodeCount
            ' Nodes created while building the front, two per loop past the first plus one per
            ' segment, are treated as fixed. EliminateNodes gets that much less front capacity.
            fixedNodes = lastLoop * 2 + segmentCount
            firstNewNode = fixedNodes
            EliminateNodes(minAngle, maxAngle, nodeCount, boundaryNodeCount, frontCount, lastLoop, segmentCount, maxNodes, maxLoopNodes, maxEdges, maxFrontNodes - fixedNodes,
                           maxWork, frontNodes, coordinates, nodeList, loopStart, edges, angles, frontNodes, firstNewNode, workBuffer)
            ' Runs after elimination on the same front, splitting vertices whose angle exceeds pi.
            Accumulate(minAngle, maxAngle, nodeCount, boundaryNodeCount, frontCount, maxNodes, maxLoopNodes, maxEdges, maxFrontNodes, maxWork, coordinates, nodeList,
                       loopStart, edges, angles, frontNodes, workBuffer)
            If ErrorCode = 0 Then
                BuildTriangles(smoothNodes, relaxation, smoothing, minAngle, maxAngle, gradation, iterationLimit, smoothingPasses, nodeCount, boundaryNodeCount, frontCount,
                               maxNodes, maxLoopNodes, maxEdges, maxFrontNodes, maxWork, coordinates, nodeList, loopStart, edges, angles, nodeWeights, nodeWork, nodeLengths,
                               frontNodes, workBuffer)
                If ErrorCode = 0 Then
                    ' Adjacency uses a separate hash sized from the node count before elimination.
                    ' For example, 300 nodes give 600, which becomes 613; 700 nodes give 1400,
                    ' which becomes 1433, then is capped to 1201.
                    hashSize = CInt(MinOf2(FindPrimeAtLeast(initialNodeCount * 2), maxHash))
                    OrderNodes(nodeCount, boundaryNodeCount, frontCount, maxNodes, maxTriangles, maxFrontNodes, maxWork, nodeLengths, coordinates, loopStart, edges, angles,
                               triangleCount, triangles, edgeMap, edgeOrder, nodeFlags, frontNodes, workBuffer, _adjacency)
                    If ErrorCode = 0 Then
                        BuildAdjacency(nodeCount, triangleCount, triangles, triangleLinks, hashSize, maxHash, hashIndex, hashTable)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the smallest table entry that is at least value, clamped to the table ends; value is
    ''' only read.
    ''' </summary>
    Public Function FindPrimeAtLeast(ByRef value As Integer) As Integer
        Const tableSize As Integer = 150
        Dim result As Integer
        Dim primes As Integer(), middle As Integer, low As Integer, high As Integer

        ' Entries are stored at indexes 1 through 150 in ascending order; index 0 is left at zero
        ' and never read.
        ReDim primes(tableSize)

        primes(1) = 17
        primes(2) = 31
        primes(3) = 47
        primes(4) = 61
        primes(5) = 79
        primes(6) = 97
        primes(7) = 113
        primes(8) = 127
        primes(9) = 149
        primes(10) = 163
        primes(11) = 179
        primes(12) = 193
        primes(13) = 211
        primes(14) = 227
        primes(15) = 241
        primes(16) = 257
        primes(17) = 271
        primes(18) = 293
        primes(19) = 307
        primes(20) = 331
        primes(21) = 353
        primes(22) = 379
        primes(23) = 401
        primes(24) = 431
        primes(25) = 457
        primes(26) = 479
        primes(27) = 503
        primes(28) = 541
        primes(29) = 563
        primes(30) = 587
        primes(31) = 613
        primes(32) = 641
        primes(33) = 673
        primes(34) = 701
        primes(35) = 727
        primes(36) = 751
        primes(37) = 773
        primes(38) = 797
        primes(39) = 821
        primes(40) = 853
        primes(41) = 877
        primes(42) = 907
        primes(43) = 929
        primes(44) = 953
        primes(45) = 977
        primes(46) = 1009
        primes(47) = 1049
        primes(48) = 1087
        primes(49) = 1123
        primes(50) = 1163
        primes(51) = 1201
        primes(52) = 1237
        primes(53) = 1277
        primes(54) = 1319
        primes(55) = 1361
        primes(56) = 1399
        primes(57) = 1433
        primes(58) = 1471
        primes(59) = 1511
        primes(60) = 1543
        primes(61) = 1579
        primes(62) = 1613
        primes(63) = 1657
        primes(64) = 1699
        primes(65) = 1741
        primes(66) = 1783
        primes(67) = 1831
        primes(68) = 1873
        primes(69) = 1931
        primes(70) = 1973
        primes(71) = 2017
        primes(72) = 2069
        primes(73) = 2129
        primes(74) = 2203
        primes(75) = 2267
        primes(76) = 2333
        primes(77) = 2389
        primes(78) = 2441
        primes(79) = 2503
        primes(80) = 2557
        primes(81) = 2609
        primes(82) = 2663
        primes(83) = 2719
        primes(84) = 2789
        primes(85) = 2851
        primes(86) = 2917
        primes(87) = 2999
        primes(88) = 3061
        primes(89) = 3137
        primes(90) = 3209
        primes(91) = 3299
        primes(92) = 3371
        primes(93) = 3449
        primes(94) = 3527
        primes(95) = 3613
        primes(96) = 3697
        primes(97) = 3779
        primes(98) = 3863
        primes(99) = 3947
        primes(100) = 4049
        primes(101) = 4211
        primes(102) = 4421
        primes(103) = 4621
        primes(104) = 4813
        primes(105) = 5011
        primes(106) = 5227
        primes(107) = 5413
        primes(108) = 5623
        primes(109) = 5813
        primes(110) = 6011
        primes(111) = 6211
        primes(112) = 6421
        primes(113) = 6619
        primes(114) = 6823
        primes(115) = 7013
        primes(116) = 7211
        primes(117) = 7411
        primes(118) = 7621
        primes(119) = 7817
        primes(120) = 8011
        primes(121) = 8219
        primes(122) = 8419
        primes(123) = 8623
        primes(124) = 8819
        primes(125) = 9011
        primes(126) = 9221
        primes(127) = 9413
        primes(128) = 9613
        primes(129) = 9811
        primes(130) = 10037
        primes(131) = 10211
        primes(132) = 10427
        primes(133) = 10613
        primes(134) = 10831
        primes(135) = 11027
        primes(136) = 11213
        primes(137) = 11411
        primes(138) = 11617
        primes(139) = 11813
        primes(140) = 12011
        primes(141) = 12211
        primes(142) = 12413
        primes(143) = 12611
        primes(144) = 12821
        primes(145) = 13033
        primes(146) = 13217
        primes(147) = 13411
        primes(148) = 13613
        primes(149) = 13829
        primes(150) = 14011
        ' Values at or below 17 return 17, and values at or above 14011 return 14011. This keeps
        ' the search strictly inside the table.
        If value <= primes(1) Then
            result = primes(1)
        ElseIf value >= primes(tableSize) Then
            result = primes(tableSize)
        Else
            low = 1
            high = tableSize
            Do
                ' The / operator yields a Double that CInt-style conversion rounds to even, e.g.
                ' (1+150)/2 = 75.5 becomes 76. Middle still stays within low..high.
                middle = (low + high) / 2
                If value < primes(middle) Then
                    high = middle - 1
                ElseIf value > primes(middle) Then
                    low = middle + 1
                Else
                    Return primes(middle)
                End If
            Loop While low <= high
            ' With no exact match the loop ends with high one below low, where primes(high) <
            ' value < primes(low). For 600 that is 587 and 613, so 613 is returned.
            result = primes(high + 1)
        End If
        FindPrimeAtLeast = result
    End Function

    ''' <summary>
    ''' Computes the cyclic sum of w(i)*(v(i+1) - v(i-1)) over count entries starting at the two
    ''' offsets, wrapping at both ends. With x coordinates as weights and y coordinates as values,
    ''' this is twice a closed polygon's signed area.
    ''' </summary>
    Public Function ComputeWeightedSum(ByRef count As Integer, ByRef weights() As Double, weightOffset As Integer, ByRef values() As Double, valueOffset As Integer) As Double
        Dim index As Integer, sum As Double
        ' The first and last terms are written out to handle the wraparound. For the square
        ' (0,0),(1,0),(1,1),(0,1) these two terms are 0 and the loop adds 1+1, giving 2, twice the
        ' counterclockwise area.
        sum = weights(weightOffset) * (values(valueOffset + 1) - values(valueOffset + count - 1)) + weights(weightOffset + count - 1) * (values(valueOffset) - values(count - 2 + valueOffset))
        For index = 2 To count - 1
            sum = sum + weights(weightOffset + index - 1) * (values(index + valueOffset) - values(index - 2 + valueOffset))
        Next
        ComputeWeightedSum = sum
    End Function

    ''' <summary>
    ''' Z-component of (p2-p1) x (p3-p1). It is positive when p3 lies left of the directed line p1
    ''' to p2; for (0,0),(1,0),(0,1) it is 1.
    ''' </summary>
    Public Function Cross(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double, ByRef y3 As Double) As Double
        Cross = (x2 - x1) * (y3 - y1) - (x3 - x1) * (y2 - y1)
    End Function

    ''' <summary>
    ''' Edges are columns of edges(): row 1 holds the start node, row 2 the owning loop, row 3 the
    ''' next edge in the loop's ring, and row 4 the twin edge (0 or negative for none). New nodes
    ''' are appended to coordinates after nodeCount.
    ''' </summary>
    Public Sub BuildEdges(ByRef nodeCount As Integer, ByRef loopCount As Integer, ByRef edgeTotal As Integer, ByRef maxNodes As Integer, ByRef spacing() As Double,
                          ByRef coordinates(,) As Double, ByRef firstEdge() As Integer, ByRef edges(,) As Integer, ByRef firstInsertedNode() As Integer, ByRef insertedCount() As Integer)
        Dim nodeRow As Integer = 1
        Dim loopRow As Integer = 2
        Dim nextRow As Integer = 3
        Dim twinRow As Integer = 4
        Dim startNode As Integer, endNode As Integer, nextEdge As Integer, edge As Integer, twin As Integer, loopIndex As Integer, stepIndex As Integer, segments As Integer
        Dim x As Double, y As Double, dx As Double, dy As Double, size As Double, length As Double
        ' -1 marks an edge not yet subdivided; 0 or a node index marks it done.
        For edge = 1 To edgeTotal
            firstInsertedNode(edge) = -1
        Next
        ' Each loop's edges form a ring walked from firstEdge until it is reached again.
        For loopIndex = 1 To loopCount
            edge = firstEdge(loopIndex)
            Do
                nextEdge = edges(nextRow, edge)
                If firstInsertedNode(edge) = -1 Then
                    startNode = edges(nodeRow, edge)
                    endNode = edges(nodeRow, nextEdge)
                    x = coordinates(1, startNode)
                    y = coordinates(2, startNode)
                    length = Math.Sqrt((coordinates(1, endNode) - x) ^ 2 + (coordinates(2, endNode) - y) ^ 2)
                    ' A shared edge uses the geometric mean of both loops' spacings, so both sides
                    ' agree on one subdivision. A boundary edge uses its own loop's spacing.
                    twin = edges(twinRow, edge)
                    If twin <= 0 Then
                        size = spacing(loopIndex)
                    Else
                        size = Math.Sqrt(spacing(loopIndex) * spacing(edges(loopRow, twin)))
                    End If
                    ' The segment count is rounded up when the fractional part exceeds n/(2n+1).
                    ' With length 10 and size 3 the fraction 0.333 is below 3/7, giving 3
                    ' segments. With length 11 the fraction 0.667 is above 3/7, giving 4 segments.
                    segments = CInt(Int(length / size))
                    If length / size - segments > segments / (2 * segments + 1) Then
                        segments = segments + 1
                    End If
                    ' One segment or fewer inserts nothing; firstInsertedNode 0 still marks the
                    ' edge as processed.
                    If segments <= 1 Then
                        firstInsertedNode(edge) = 0
                        insertedCount(edge) = 0
                    Else
                        dx = (coordinates(1, endNode) - x) / segments
                        dy = (coordinates(2, endNode) - y) / segments
                        segments = segments - 1
                        ' Only the interior points, segments minus one, are appended, and they
                        ' must fit within maxNodes.
                        If nodeCount + segments > maxNodes Then
                            ErrorCode = 3
                            Return
                        End If
                        firstInsertedNode(edge) = nodeCount + 1
                        insertedCount(edge) = segments
                        For stepIndex = 1 To segments
                            x += dx
                            y += dy
                            nodeCount = nodeCount + 1
                            coordinates(1, nodeCount) = x
                            coordinates(2, nodeCount) = y
                        Next
                    End If
                    ' The twin reuses the same nodes. The negated count lets it read them in
                    ' reverse order, and its entry no longer being -1 stops it from being
                    ' subdivided a second time.
                    If twin > 0 Then
                        firstInsertedNode(twin) = firstInsertedNode(edge)
                        insertedCount(twin) = -insertedCount(edge)
                    End If
                End If
                edge = nextEdge
            Loop Until edge = firstEdge(loopIndex)
        Next
    End Sub

    ''' <summary>
    ''' Scans the front in order and, for each vertex whose angle exceeds pi plus _tolerance, calls
    ''' SolveBlock and then FlipEdge on the returned edges.
    ''' </summary>
    Public Sub Accumulate(ByRef minAngle As Double, ByRef maxAngle As Double, ByRef nodeCount As Integer, ByRef boundaryNodeCount As Integer, ByRef frontCount As Integer,
                          ByRef maxNodes As Integer, ByRef maxLoopNodes As Integer, ByRef maxEdges As Integer, ByRef maxFrontNodes As Integer, ByRef maxWork As Integer,
                          ByRef coordinates(,) As Double, ByRef nodeList() As Integer, ByRef loopStart() As Integer, ByRef edges(,) As Integer, ByRef angles() As Double,
                          ByRef frontNodes() As Integer, ByRef workBuffer() As Double)
        Dim newEdge As Integer, otherEdge As Integer, mode As Integer
        Dim index As Integer
        Dim limit As Double = _pi + _tolerance
        index = 1
        ' frontCount is ByRef and re-read on every pass, so front entries added by the calls below
        ' are scanned too.
        Do While index <= frontCount
            If limit < angles(index) Then
                mode = 0
                ' Mode 0 is passed each time. SolveBlock returns newEdge, and otherEdge when it is
                ' positive; each is then given to FlipEdge.
                SolveBlock(index, minAngle, maxAngle, nodeCount, frontCount, maxNodes, maxEdges, maxFrontNodes, maxWork, coordinates, edges, angles, newEdge, otherEdge,
                           frontNodes, mode, workBuffer)
                ' Any nonzero status stops the whole scan instead of moving to the next vertex.
                If ErrorCode <> 0 Then
                    Exit Do
                End If
                FlipEdge(index, newEdge, boundaryNodeCount, frontCount, maxLoopNodes, maxEdges, coordinates, nodeList, loopStart, edges, angles)
                If ErrorCode <> 0 Then
                    Exit Do
                End If
                If otherEdge > 0 Then
                    FlipEdge(index, otherEdge, boundaryNodeCount, frontCount, maxLoopNodes, maxEdges, coordinates, nodeList, loopStart, edges, angles)
                End If
                If ErrorCode <> 0 Then
                    Exit Do
                End If
            End If
            index = index + 1
        Loop
    End Sub

    ''' <summary>
    ''' Walks count consecutive items starting at offset in chain. Each item is linked to the next
    ''' one through LocateEdge and LinkEdges, seeded from firstEdge.
    ''' </summary>
    Public Sub Dispatch(ByRef closed As Boolean, ByRef nodeCount As Integer, ByRef count As Integer, ByRef coordinates(,) As Double, ByRef edges(,) As Integer, ByRef links(,) As Integer,
                        ByVal firstEdge As Integer, ByRef chain() As Integer, ByVal offset As Integer)
        Dim index As Integer, target As Integer, previous As Integer, current As Integer, startEdge As Integer
        Dim result(2) As Integer
        Dim found(2) As Integer
        Dim forward As Boolean = True
        ' -1 marks items not yet visited.
        For index = 1 To count
            chain(index + offset - 1) = -1
        Next
        For index = 1 To count
            target = index + 1
            ' The final item is linked only for a closed chain; it uses target = count and the
            ' reverse direction. An open chain returns here.
            If index = count Then
                If Not closed Then
                    Return
                End If
                target = count
                forward = False
            End If
            current = index
            ' The current item's entry is set to 0 before the walk. The loop therefore ends after
            ' one LocateEdge and LinkEdges pass unless that call leaves current positive.
            chain(index + offset - 1) = 0
            startEdge = firstEdge
            Do
                previous = current
                current = chain(previous + offset - 1)
                LocateEdge(previous, target, forward, links, startEdge, found, result)
                ' A nonzero status from LocateEdge ends the dispatch before LinkEdges runs.
                If ErrorCode <> 0 Then
                    Return
                End If
                LinkEdges(found, result, index, current, nodeCount, coordinates, edges, links, chain, offset)
            Loop While current > 0
        Next
    End Sub

    ''' <summary>
    ''' Math.Max returns NaN when either argument is NaN, and the wider helpers below pass that on.
    ''' </summary>
    Public Function MaxOf2(ByVal first As Double, ByVal second As Double) As Double
        Return Math.Max(first, second)
    End Function

    ''' <summary>
    ''' Returns the largest of three values by nesting MaxOf2 inside Math.Max; MaxOf4 and MaxOf5
    ''' extend the same chain.
    ''' </summary>
    Public Function ErrorMessages(ByVal first As Double, ByVal second As Double, ByVal third As Double) As Double
        Return Math.Max(MaxOf2(first, second), third)
    End Function

    Public Function MaxOf4(ByVal first As Double, ByVal second As Double, ByVal third As Double, ByVal fourth As Double) As Double
        Return Math.Max(ErrorMessages(first, second, third), fourth)
    End Function

    Public Function MaxOf5(ByVal first As Double, ByVal second As Double, ByVal third As Double, ByVal fourth As Double, ByVal fifth As Double) As Double
        Return Math.Max(MaxOf4(first, second, third, fourth), fifth)
    End Function

    ''' <summary>
    ''' Math.Min gives NaN if either argument is NaN, which also flows through MinOf3 and MinOf4.
    ''' Triangulate converts its result back to Integer when sizing the hash.
    ''' </summary>
    Public Function MinOf2(ByVal first As Double, ByVal second As Double) As Double
        Return Math.Min(first, second)
    End Function

    Public Function MinOf3(ByVal first As Double, ByVal second As Double, ByVal third As Double) As Double
        Return Math.Min(MinOf2(first, second), third)
    End Function

    Public Function MinOf4(ByVal first As Double, ByVal second As Double, ByVal third As Double, ByVal fourth As Double) As Double
        Return Math.Min(MinOf3(first, second, third), fourth)
    End Function

End Class
