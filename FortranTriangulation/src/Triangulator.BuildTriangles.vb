' Builds and edits a triangulation held in a links table with one column per triangle. FlipEdge
' and InsertVertex treat row 1 as a vertex, row 2 as a region, row 3 as the next triangle of a
' cycle and row 4 as the adjacent triangle, with coordinates in points. BuildTriangles carves the
' integer and real work arrays into segments and runs three stages in order, stopping once
' ErrorCode is nonzero. FlipEdge and InsertVertex append triangles at the end of the table and
' relink cycles, while LocateEdge, SortVertices and FindBestSplit only read it. CalibrateTolerance
' clears ErrorCode and sets the shared _pi and _tolerance that FindBestSplit and InsertVertex
' read.
Partial Friend Class Triangulator

    'Checks the sizes of the work arrays, splits them into segments and
    'builds the triangulation.
    Public Sub BuildTriangles(ByRef weighted As Boolean, ByRef factor1 As Double, ByRef factor2 As Double, ByRef factor3 As Double, ByRef factor4 As Double, ByRef factor5 As Double, ByRef size1 As Integer, ByRef size2 As Integer, ByRef size3 As Integer, ByRef size4 As Integer, ByRef size5 As Integer, ByRef size6 As Integer, ByRef size7 As Integer, ByRef size8 As Integer, ByRef intWorkSize As Integer, ByRef realWorkSize As Integer, ByRef points As Double(,), ByRef markers As Integer(), ByRef order As Integer(), ByRef links As Integer(,), ByRef areas As Double(), ByRef weights1 As Double(), ByRef weights2 As Double(), ByRef weights3 As Double(), ByRef intWork As Integer(), ByRef realWork As Double())

        Dim IntBase As Integer
        Dim IntSplit As Integer
        Dim IntLimit As Integer
        Dim RealBase As Integer
        Dim RealSplit As Integer
        Dim RealSplit2 As Integer
        Dim RealLimit As Integer
        Dim IntOffset1 As Integer
        Dim IntOffset2 As Integer
        Dim IntOffset3 As Integer
        Dim IntOffset4 As Integer
        Dim RealOffset1 As Integer
        Dim RealOffset2 As Integer
        Dim RealOffset3 As Integer
        Dim RealOffset4 As Integer

        'Integer work space.
        IntBase = 1
        ' The first segment holds size5 entries from index 1 and the second holds size4 entries
        ' after it. For example, size5 = 10 and size4 = 20 give IntSplit = 11 and IntLimit = 31.
        IntSplit = IntBase + size5
        IntLimit = IntSplit + size4
        ' IntLimit is one past the last index used, so the example needs intWorkSize of at least
        ' 31.
        If IntLimit > intWorkSize Then
            ErrorCode = 6
            Return
        End If

        'Real work space.
        RealBase = 1
        ' The weighted layout is three back-to-back real segments of size4, size5 and size3
        ' entries. For example, size4 = 20, size5 = 10 and size3 = 5 start them at 1, 21 and 31
        ' and give RealLimit = 35.
        If weighted Then
            RealSplit = RealBase + size4
            RealSplit2 = RealSplit + size5
            RealLimit = size4 + size5 + size3
            If RealLimit > realWorkSize Then
                ErrorCode = 7
                Return
            End If
        Else
            ' Without weights, all three real segments start at index 1 and RealLimit is 0, so the
            ' trailing segment at RealOffset4 = 1 covers the whole of realWork.
            RealSplit = 1
            RealSplit2 = 1
            RealLimit = 0
        End If

        IntOffset1 = IntBase
        IntOffset2 = IntSplit
        RealOffset1 = RealBase
        RealOffset2 = RealSplit
        RealOffset3 = RealSplit2
        ' The trailing real segment starts just past the fixed segments, and its length is passed
        ' as realWorkSize - RealLimit.
        RealOffset4 = RealLimit + 1
        Call PrepareTriangulation(weighted, size3, size4, realWorkSize - RealLimit, points, order, links, areas, intWork, IntOffset1, intWork, IntOffset2, realWork, RealOffset1, realWork, RealOffset2, realWork, RealOffset3, weights1, realWork, RealOffset4)

        ' Each later stage runs only while ErrorCode is still 0 after the stage before it.
        If ErrorCode = 0 Then
            ' RelaxWeights gets the integer space past IntLimit as a third segment, with
            ' intWorkSize - IntLimit entries.
            IntOffset3 = IntLimit + 1
            Call RelaxWeights(weighted, factor1, factor2, factor3, factor4, factor5, size1, size2, size3, size4, size5, size6, size7, size8, intWorkSize - IntLimit, realWorkSize - RealLimit, points, markers, order, links, areas, intWork, IntOffset1, intWork, IntOffset2, realWork, RealOffset1, realWork, RealOffset2, realWork, RealOffset3, weights1, weights2, intWork, IntOffset3, realWork, RealOffset4)
            If ErrorCode = 0 Then
                ' HeapSortWeights uses intWork again from the start as two blocks of size4
                ' entries, the second at size4 + 1, so this needs its own size check.
                If 2 * size4 > intWorkSize Then
                    ErrorCode = 6
                    Return
                End If
                IntOffset4 = size4 + 1
                Call HeapSortWeights(size2, size4, order, links, weights1, weights2, weights3, intWork, intWork, IntOffset4)
            End If
        End If

    End Sub

    'Finds the candidate with the largest area sum, or a better pair of
    'candidates on both sides of the given vertex.
    Public Sub FindBestSplit(ByRef threshold As Double, ByRef px As Double, ByRef py As Double, ByRef vertex As Integer, ByRef xValues As Double(), ByVal xOffset As Integer, ByRef yValues As Double(), ByVal yOffset As Integer, ByRef tags As Integer(), ByVal tagOffset As Integer, ByRef keys As Double(), ByVal keyOffset As Integer, ByRef lastIndex As Integer, ByRef order As Integer(), ByVal orderOffset As Integer, ByRef points As Double(,), ByRef links As Integer(,), ByRef areas As Double(), ByRef best As Double, ByRef first As Integer, ByRef second As Integer, ByRef scores As Double(), ByVal scoreOffset As Integer)

        Dim BestIndex As Integer
        Dim Score As Double
        Dim Upper As Integer
        Dim AboveCount As Integer
        Dim RightIndex As Integer
        Dim Candidate As Integer
        Dim Index As Integer = 0
        Dim J As Integer
        Dim BelowCount As Integer
        Dim Lower As Integer = -1
        Dim I As Integer
        Dim BestPair As Double
        ' The lower key bound is the vertex's key minus _pi, widened inward by _tolerance.
        Dim Limit As Double = keys(vertex + keyOffset - 1) - _pi + _tolerance

        'Lower end of the search range.
        Do While Lower < 0
            ' Lower is the first position, counting from 0, whose key reaches the bound. The loop
            ' has no end test, so some position must meet it or the index runs past the array.
            If keys(order(Index + orderOffset) + keyOffset - 1) >= Limit Then
                Lower = Index
            Else
                Index += 1
            End If
        Loop

        'Upper end of the search range.
        Index = lastIndex
        ' Upper is the last position, scanning down from lastIndex, whose key is at most _pi -
        ' _tolerance. As with Lower, some position must meet the test.
        Upper = -1
        Limit = _pi - _tolerance
        Do While Upper < 0
            If keys(order(Index + orderOffset) + keyOffset - 1) <= Limit Then
                Upper = Index
            Else
                Index -= 1
            End If
        Loop

        'Best single candidate.
        best = 0.0
        ' Each candidate between Lower and Upper is scored with ComputeAreaSum against the
        ' vertex's key.
        For Index = Lower To Upper
            Candidate = order(Index + orderOffset)
            Score = ComputeAreaSum(px, py, xValues(Candidate + xOffset - 1), yValues(Candidate + yOffset - 1), tags(Candidate + tagOffset), keys(Candidate + keyOffset - 1), keys(vertex + keyOffset - 1), points, links, areas)
            ' Strict comparison keeps the earliest of equal scores. If no score exceeds 0,
            ' BestIndex keeps its default of 0.
            If Score > best Then
                best = Score
                BestIndex = order(Index + orderOffset)
            End If
        Next
        ' BestPair starts at the single best, so a pair is chosen only if its score is strictly
        ' greater.
        BestPair = best

        ' The pair search runs only when the single best falls short of threshold.
        If Not (best >= threshold) Then
            AboveCount = 0
            BelowCount = 0
            For I = 0 To Lower - 1
                scores(I + scoreOffset - 1) = 0.0
                ' Only positions left of Lower whose key exceeds best are scored. Each score is
                ' kept by position in scores, and 0 marks a position that was not worth pairing.
                If keys(order(I + orderOffset) + keyOffset - 1) > best Then
                    Candidate = order(I + orderOffset)
                    Score = ComputeAreaSum(px, py, xValues(Candidate + xOffset - 1), yValues(Candidate + yOffset - 1), tags(Candidate + tagOffset), keys(Candidate + keyOffset - 1), keys(vertex + keyOffset - 1), points, links, areas)
                    If Score > best Then
                        AboveCount += 1
                        scores(I + scoreOffset - 1) = Score
                    End If
                End If
            Next

            ' The right side is scored only when the left side yielded a candidate, since a pair
            ' needs one from each side.
            If AboveCount <> 0 Then
                Limit = keys(vertex + keyOffset - 1) - best
                For J = Upper + 1 To lastIndex
                    scores(J + scoreOffset - 1) = 0.0
                    ' Right-side candidates must have a key below the vertex's key minus best.
                    If keys(order(J + orderOffset) + keyOffset - 1) < Limit Then
                        Candidate = order(J + orderOffset)
                        Score = ComputeAreaSum(px, py, xValues(Candidate + xOffset - 1), yValues(Candidate + yOffset - 1), tags(Candidate + tagOffset), keys(Candidate + keyOffset - 1), keys(vertex + keyOffset - 1), points, links, areas)
                        If Score > best Then
                            BelowCount += 1
                            scores(J + scoreOffset - 1) = Score
                        End If
                    End If
                Next

                'Best pair of candidates.
                If BelowCount <> 0 Then
                    ' RightIndex carries over between left positions and only moves down, so right
                    ' entries dropped for one left position stay dropped for later ones.
                    RightIndex = lastIndex
                    For I = Lower - 1 To 0 Step -1
                        If RightIndex > Upper And scores(I + scoreOffset - 1) > BestPair Then
                            Limit = keys(order(I + orderOffset) + keyOffset - 1)
                            ' Right entries are dropped while their score cannot beat BestPair or
                            ' their key lies more than _pi - _tolerance past the left key.
                            Do While RightIndex > Upper And (scores(RightIndex + scoreOffset - 1) <= BestPair Or keys(order(RightIndex + orderOffset) + keyOffset - 1) - Limit > _pi - _tolerance)
                                RightIndex -= 1
                            Loop
                            For J = Upper + 1 To RightIndex
                                If scores(J + scoreOffset - 1) > BestPair Then
                                    ' A pair scores the smallest of its key gap and its two
                                    ' scores. For example, gap 1.2 with scores 0.9 and 1.5 scores
                                    ' 0.9.
                                    Score = MinOf3(keys(order(J + orderOffset) + keyOffset - 1) - Limit, scores(I + scoreOffset - 1), scores(J + scoreOffset - 1))
                                    If Score > BestPair Then
                                        BestPair = Score
                                        first = order(I + orderOffset)
                                        second = order(J + orderOffset)
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        End If

        ' With no pair better than the single candidate, the single one is returned, and second =
        ' -1 marks that no partner exists.
        If BestPair <= best Then
            first = BestIndex
            second = -1
            Return
        End If
        ' best now reports the pair's score, and first and second hold the pair's entries from
        ' order.
        best = BestPair

    End Sub

    'Finds the triangles that hold the given vertex, searching backwards
    'from the start triangle.
    Public Sub LocateEdge(ByRef vertex As Integer, ByRef start As Integer, ByRef both As Boolean, ByRef links As Integer(,), ByVal linkCount As Integer, ByRef triangles As Integer(), ByRef positions As Integer())

        Dim Found As Integer
        Dim Position As Integer
        Dim Triangle As Integer

        ' Found tells which slot of triangles and positions the next match fills.
        Found = 1
        Position = 1
        Triangle = start
        Do
            ' Each triangle is checked in rows 1 to 3, and the search then moves to the next lower
            ' triangle number.
            If links(Position, Triangle) <> vertex Then
                Position += 1
                If Position <= 3 Then
                    Continue Do
                End If
                Position = 1
                Triangle -= 1
                If Triangle > 0 Then
                    Continue Do
                End If
                ' The search reached triangle 0 without any match, so nothing was stored.
                ErrorCode = 231
                Return
            End If

            triangles(Found) = Triangle
            positions(Found) = Position
            ' A second match in the backward search fills slot 2 and ends the search.
            If Found = 2 Then
                Return
            End If
            Found = 2
            ' When both is false, the second triangle is searched for forwards instead.
            If Not both Then
                Exit Do
            End If
            Position = 1
            Triangle -= 1
            If Triangle > 0 Then
                Continue Do
            End If
            ' The first triangle was found, but no second one lies below it.
            ErrorCode = 231
            Return
        Loop

        'Search forwards for the second triangle.
        Position = 1
        ' The forward search only covers triangles numbered below triangles(1) and fails on
        ' reaching that number.
        Triangle = 1
        Do
            If Triangle >= triangles(1) Then
                ErrorCode = 231
                Return
            End If
            Do
                ' The first match in row order fills slot 2.
                If links(Position, Triangle) = vertex Then
                    triangles(2) = Triangle
                    positions(2) = Position
                    Return
                End If
                Position += 1
            Loop While Position <= 3
            Position = 1
            Triangle += 1
        Loop

    End Sub

    'For each cycle of triangles, finds the highest and the lowest vertex
    'and sorts both lists.
    Public Sub SortVertices(ByRef count As Integer, ByRef points As Double(,), ByRef list As Integer(), ByVal listOffset As Integer, ByRef links As Integer(,), ByRef result As Integer())

        Dim Vertex As Integer
        Dim TopTri As Integer
        Dim BottomTri As Integer
        Dim TopY As Double
        Dim BottomX As Double
        Dim X As Double
        Dim TopX As Double
        Dim Y As Double
        Dim BottomY As Double
        Dim VertexRow As Integer = 1
        Dim NextRow As Integer = 3
        Dim Current As Integer
        Dim First As Integer
        Dim K As Integer
        Dim Slot As Integer
        Dim SecondStart As Integer

        For K = 1 To count
            ' Each cycle is followed through row 3 from its listed triangle until it returns
            ' there, and the row-1 vertex of each triangle is compared.
            First = list(K + listOffset - 1)
            Current = First
            Do
                Vertex = links(VertexRow, Current)
                ' The first triangle of a cycle seeds both the lowest and the highest vertex.
                If Current = First Then
                    BottomTri = Current
                    TopTri = Current
                    BottomX = points(1, Vertex)
                    BottomY = points(2, Vertex)
                    TopX = BottomX
                    TopY = BottomY
                Else
                    X = points(1, Vertex)
                    Y = points(2, Vertex)
                    ' The lowest vertex has the smallest y, with ties going to the smaller x.
                    ' Strict tests keep the earliest of identical points.
                    If Y < BottomY Or (Y = BottomY And X < BottomX) Then
                        BottomTri = Current
                        BottomX = X
                        BottomY = Y
                    ElseIf Y > TopY Or (Y = TopY And X > TopX) Then
                        TopTri = Current
                        TopX = X
                        TopY = Y
                    End If
                End If
                Current = links(NextRow, Current)
            Loop While Current <> First
            ' result holds triangles, not vertices: the highest-vertex triangles in 1 to count and
            ' the lowest-vertex triangles in count + 1 to 2 * count.
            result(K) = TopTri
            result(K + count) = BottomTri
        Next

        'Sort the highest vertices, highest first.
        For K = 2 To count
            ' Insertion sort moves each entry left past entries whose vertex is lower, and Slot
            ' never goes below 1.
            First = result(K)
            Vertex = links(VertexRow, First)
            X = points(1, Vertex)
            Y = points(2, Vertex)
            Slot = K
            Do
                Current = result(Slot - 1)
                Vertex = links(VertexRow, Current)
                ' The sort stops at the first entry whose vertex is at least as high, comparing y
                ' first and then x, so equal points keep their order.
                If Not (Y > points(2, Vertex) Or (Y = points(2, Vertex) And X > points(1, Vertex))) Then
                    Exit Do
                End If
                result(Slot) = Current
                Slot -= 1
            Loop While Slot > 1
            result(Slot) = First
        Next

        'Sort the lowest vertices, lowest first.
        SecondStart = count + 1
        ' The second half is sorted on its own, starting at its second entry, and Slot never goes
        ' below SecondStart, so the two halves never mix.
        For K = SecondStart + 1 To count + count
            First = result(K)
            Vertex = links(VertexRow, First)
            X = points(1, Vertex)
            Y = points(2, Vertex)
            Slot = K
            Do
                Current = result(Slot - 1)
                Vertex = links(VertexRow, Current)
                ' For two vertices at y = 2 with x = 1 and x = 3, the lowest list puts x = 1
                ' first, while the highest list puts x = 3 first.
                If Not (Y < points(2, Vertex) Or (Y = points(2, Vertex) And X < points(1, Vertex))) Then
                    Exit Do
                End If
                result(Slot) = Current
                Slot -= 1
            Loop While Slot > SecondStart
            result(Slot) = First
        Next

    End Sub

    'Sets the tolerance from the machine precision.
    Public Sub CalibrateTolerance(ByRef tolerance As Double)

        ' ErrorCode is cleared here, and _pi and _tolerance are set for later calls.
        ErrorCode = 0
        _pi = 3.1415927
        Dim Eps As Double = 1.0
        ' Halving stops at the first power of two that no longer changes 1.0 when added. For a
        ' Double under IEEE rounding this is 2^-53.
        Do
            Eps /= 2.0
        Loop While 1.0 + Eps > 1.0
        _tolerance = tolerance
        ' The caller's tolerance is raised to at least 100 * Eps, which is about 1.1e-14 for a
        ' Double.
        If tolerance < 100.0 * Eps Then
            tolerance = 100.0 * Eps
        End If
        ' _pendingCount starts from zero on each calibration.
        _pendingCount = 0

    End Sub

    'Splits two triangles into two new ones and gives the cycle of the
    'first new triangle a new region.
    Public Sub FlipEdge(ByRef triangle1 As Integer, ByRef triangle2 As Integer, ByRef regionCount As Integer, ByRef triangleCount As Integer, ByRef maxRegions As Integer, ByRef maxTriangles As Integer, ByRef points As Double(,), ByRef regionTags As Integer(), ByRef regionStart As Integer(), ByRef links As Integer(,), ByRef areas As Double())

        Dim NewTri1 As Integer
        Dim Vertex1 As Integer
        Dim Vertex2 As Integer
        Dim NewTri2 As Integer
        Dim Opposite As Integer
        Dim Current As Integer
        Dim VertexRow As Integer = 1
        Dim RegionRow As Integer = 2
        Dim NextRow As Integer = 3
        Dim AdjRow As Integer = 4

        ' ErrorCode 4 is set when there is no room for one more region, before anything changes.
        If regionCount >= maxRegions Then
            ErrorCode = 4
            Return
        End If
        ' ErrorCode 5 is set when there is no room for two more triangles, before anything
        ' changes.
        If triangleCount + 2 > maxTriangles Then
            ErrorCode = 5
            Return
        End If
        ' The new triangles take the last two numbers. For example, a count of 10 becomes 12, with
        ' NewTri1 = 11 and NewTri2 = 12.
        triangleCount = triangleCount + 2

        NewTri1 = triangleCount - 1
        NewTri2 = triangleCount
        Vertex1 = links(VertexRow, triangle1)
        Vertex2 = links(VertexRow, triangle2)
        links(VertexRow, NewTri1) = Vertex1
        links(VertexRow, NewTri2) = Vertex2
        links(RegionRow, NewTri2) = links(RegionRow, triangle1)
        ' The next links are crossed. If triangle1 and triangle2 share the cycle t1, a, t2, b, the
        ' result is two cycles: t1, NewTri2, b and t2, NewTri1, a.
        links(NextRow, NewTri1) = links(NextRow, triangle1)
        links(NextRow, NewTri2) = links(NextRow, triangle2)
        links(NextRow, triangle1) = NewTri2
        links(NextRow, triangle2) = NewTri1
        ' triangle1 and triangle2 become each other's adjacent. Each new triangle takes the old
        ' adjacent of its source, whose back link is repointed below when it is positive.
        links(AdjRow, NewTri1) = links(AdjRow, triangle1)
        links(AdjRow, NewTri2) = links(AdjRow, triangle2)
        links(AdjRow, triangle1) = triangle2
        links(AdjRow, triangle2) = triangle1
        If links(AdjRow, NewTri1) > 0 Then
            links(AdjRow, links(AdjRow, NewTri1)) = NewTri1
        End If
        If links(AdjRow, NewTri2) > 0 Then
            links(AdjRow, links(AdjRow, NewTri2)) = NewTri2
        End If

        'Areas of the new triangles.
        Opposite = links(VertexRow, links(NextRow, NewTri1))
        ' The new triangle's value comes from InteriorAngle at its own vertex and is taken out of
        ' its source triangle, so each pair keeps its sum.
        areas(NewTri1) = InteriorAngle(points(1, Vertex2), points(2, Vertex2), points(1, Vertex1), points(2, Vertex1), points(1, Opposite), points(2, Opposite))
        areas(triangle1) = areas(triangle1) - areas(NewTri1)
        Opposite = links(VertexRow, links(NextRow, NewTri2))
        areas(NewTri2) = InteriorAngle(points(1, Vertex1), points(2, Vertex1), points(1, Vertex2), points(2, Vertex2), points(1, Opposite), points(2, Opposite))
        areas(triangle2) = areas(triangle2) - areas(NewTri2)

        'New region.
        regionCount = regionCount + 1
        ' Every triangle on NewTri1's cycle gets the new region. In the shared-cycle example that
        ' is NewTri1, a and t2, while triangle1 keeps its old region.
        Current = NewTri1
        Do
            links(RegionRow, Current) = regionCount
            Current = links(NextRow, Current)
        Loop While Current <> NewTri1
        ' triangle1 becomes the start of the region it kept, and the new region starts at NewTri1
        ' and copies that region's tag.
        regionStart(links(RegionRow, triangle1)) = triangle1
        regionStart(regionCount) = NewTri1
        regionTags(regionCount) = regionTags(links(RegionRow, triangle1))

    End Sub

    'Adds a vertex and links new triangles for it after the given triangle
    'and its adjacent one.
    Public Sub InsertVertex(ByRef x As Double, ByRef y As Double, ByRef triangle As Integer, ByRef vertexCount As Integer, ByRef triangleCount As Integer, ByRef maxVertices As Integer, ByRef maxTriangles As Integer, ByRef points As Double(,), ByRef links As Integer(,), ByRef angles As Double(), ByRef newTriangle As Integer)

        Dim VertexRow As Integer
        Dim RegionRow As Integer
        Dim NextRow As Integer
        Dim AdjRow As Integer
        Dim NextTri As Integer
        Dim Adjacent As Integer
        Dim AdjNext As Integer
        Dim Extra As Integer

        VertexRow = 1
        RegionRow = 2
        NextRow = 3
        AdjRow = 4
        ' ErrorCode 3 is set when the point table is full, before anything changes.
        If vertexCount >= maxVertices Then
            ErrorCode = 3
            Return
        End If
        ' Room for two triangles is required even when triangle has no adjacent one and only one
        ' triangle is added.
        If triangleCount + 2 > maxTriangles Then
            ErrorCode = 5
            Return
        End If

        ' The new point is appended as the last vertex.
        vertexCount = vertexCount + 1
        points(1, vertexCount) = x
        points(2, vertexCount) = y

        ' The new triangle is spliced into the cycle right after triangle, taking its region and
        ' its adjacent.
        NextTri = links(NextRow, triangle)
        triangleCount = triangleCount + 1
        newTriangle = triangleCount
        links(VertexRow, newTriangle) = vertexCount
        links(RegionRow, newTriangle) = links(RegionRow, triangle)
        links(NextRow, triangle) = newTriangle
        links(NextRow, newTriangle) = NextTri
        ' The new triangle's angle starts at _pi.
        angles(newTriangle) = _pi
        links(AdjRow, newTriangle) = links(AdjRow, triangle)

        'The adjacent triangle gets a new triangle too.
        If 0 < links(AdjRow, triangle) Then
            ' A matching triangle is spliced after the adjacent one, and the adjacency pairs are
            ' crossed. For example, triangle 5 with adjacent 8 and a count of 20 adds 21 after 5
            ' and 22 after 8, leaving the pairs 5 with 22 and 21 with 8.
            Adjacent = links(AdjRow, triangle)
            AdjNext = links(NextRow, Adjacent)
            triangleCount = triangleCount + 1
            Extra = triangleCount
            links(VertexRow, Extra) = vertexCount
            links(RegionRow, Extra) = links(RegionRow, Adjacent)
            links(NextRow, Adjacent) = Extra
            links(NextRow, Extra) = AdjNext
            angles(Extra) = _pi
            links(AdjRow, triangle) = Extra
            links(AdjRow, Extra) = triangle
            links(AdjRow, Adjacent) = newTriangle
        End If

    End Sub
End Class
