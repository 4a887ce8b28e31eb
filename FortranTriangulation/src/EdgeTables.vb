''' <summary>
''' Builds node-to-node adjacency for a mesh of six-node triangles and stores it as one packed list.
''' BuildEdgeTable finds, from the corner nodes, which triangle lies across each side and stores it
''' in triangleNeighbor. CountEdgeDegrees uses that table to size each node's list and turns the
''' sizes into start offsets in adjCol. FillEdgeNeighbours then writes the neighbors into adj at
''' those offsets. The calls must run in that order on the same triangle tables, and adj must hold
''' at least adjNum entries.
''' </summary>
Module EdgeTables

    ''' <summary>
    ''' On return, adjCol(k) is where node k's list starts in adj, adjCol(nodeNum+1) is one past the
    ''' last slot, and adjNum is the total, so adjCol must be indexable up to nodeNum+1. Rows 1-3 of
    ''' triangleNode are corners; rows 4, 5 and 6 are the nodes the code groups with side 1 (n1-n2),
    ''' side 2 (n2-n3) and side 3 (n3-n1).
    ''' </summary>
    Public Sub CountEdgeDegrees(ByRef nodeNum As Integer, ByRef triangleNum As Integer, ByRef triangleNode As Integer(,), ByRef triangleNeighbor As Integer(,), ByRef adjNum As Integer, ByRef adjCol As Integer())
        Dim node As Integer, triangle As Integer, neighbor As Integer
        Dim n1 As Integer, n2 As Integer, n3 As Integer, n4 As Integer, n5 As Integer, n6 As Integer
        Dim adjCopy(nodeNum) As Integer

        adjNum = 0
        For node = 1 To nodeNum
            adjCol(node) = 0
        Next node

        For triangle = 1 To triangleNum
            n1 = triangleNode(1, triangle)
            n2 = triangleNode(2, triangle)
            n3 = triangleNode(3, triangle)
            n4 = triangleNode(4, triangle)
            n5 = triangleNode(5, triangle)
            n6 = triangleNode(6, triangle)

            ' These six pairs (n3-n4, n1-n5, n4-n5, n2-n6, n4-n6, n5-n6) lie inside the triangle,
            ' so no other triangle yields them, and each is counted unconditionally, once at each
            ' end.
            adjCol(n3) = adjCol(n3) + 1
            adjCol(n4) = adjCol(n4) + 1
            adjCol(n1) = adjCol(n1) + 1
            adjCol(n5) = adjCol(n5) + 1
            adjCol(n4) = adjCol(n4) + 1
            adjCol(n5) = adjCol(n5) + 1
            adjCol(n2) = adjCol(n2) + 1
            adjCol(n6) = adjCol(n6) + 1
            adjCol(n4) = adjCol(n4) + 1
            adjCol(n6) = adjCol(n6) + 1
            adjCol(n5) = adjCol(n5) + 1
            adjCol(n6) = adjCol(n6) + 1

            ' A side's three pairs are counted only if the side is on the boundary (neighbor -1)
            ' or this triangle has the smaller index of the two sharing it, so a shared side
            ' counts once. Example: triangle 1's side 2 is triangle 2's side 1; triangle 1 counts
            ' it (1 < 2), triangle 2 skips it (2 < 1 fails).
            neighbor = triangleNeighbor(1, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adjCol(n1) = adjCol(n1) + 1
                adjCol(n2) = adjCol(n2) + 1
                adjCol(n1) = adjCol(n1) + 1
                adjCol(n4) = adjCol(n4) + 1
                adjCol(n2) = adjCol(n2) + 1
                adjCol(n4) = adjCol(n4) + 1
            End If

            neighbor = triangleNeighbor(2, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adjCol(n2) = adjCol(n2) + 1
                adjCol(n3) = adjCol(n3) + 1
                adjCol(n2) = adjCol(n2) + 1
                adjCol(n5) = adjCol(n5) + 1
                adjCol(n3) = adjCol(n3) + 1
                adjCol(n5) = adjCol(n5) + 1
            End If

            neighbor = triangleNeighbor(3, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adjCol(n1) = adjCol(n1) + 1
                adjCol(n3) = adjCol(n3) + 1
                adjCol(n1) = adjCol(n1) + 1
                adjCol(n6) = adjCol(n6) + 1
                adjCol(n3) = adjCol(n3) + 1
                adjCol(n6) = adjCol(n6) + 1
            End If
        Next triangle

        ' The counts are copied first because the upward shift below overwrites adjCol in place.
        ' Reading adjCol(node-1) directly would pick up a value that was already moved.
        For node = 1 To nodeNum
            adjCopy(node) = adjCol(node)
        Next node

        ' Moves each count up one place, so adjCol(k+1) holds node k's count and adjCol(1) is free
        ' for the first start offset.
        For node = 2 To nodeNum + 1
            adjCol(node) = adjCopy(node - 1)
        Next node

        ' A running sum turns the shifted counts into start offsets. For three nodes with counts
        ' 2, 3 and 1, adjCol becomes 1, 3, 6, 7. Node 2 then owns slots 3-5, and adjNum is 6.
        adjCol(1) = 1
        For node = 2 To nodeNum + 1
            adjCol(node) = adjCol(node - 1) + adjCol(node)
        Next node

        adjNum = adjCol(nodeNum + 1) - 1
    End Sub

    ''' <summary>
    ''' Every write here matches one increment in CountEdgeDegrees, so both must see the same
    ''' nodeNum, triangleNode and triangleNeighbor. Otherwise one node's entries spill into the next
    ''' node's slots. adjCol is left unchanged, and each list is in triangle order, not sorted.
    ''' </summary>
    Public Sub FillEdgeNeighbours(ByRef nodeNum As Integer, ByRef triangleNum As Integer, ByRef triangleNode As Integer(,), ByRef triangleNeighbor As Integer(,), ByRef adjNum As Integer, ByRef adjCol As Integer(), ByRef adj As Integer())
        Dim n1 As Integer, n2 As Integer, n3 As Integer, n4 As Integer, n5 As Integer, n6 As Integer
        Dim neighbor As Integer, triangle As Integer, index As Integer
        Dim adjCopy(nodeNum) As Integer

        ' Slots start at -1. When the counts match the writes, every slot is overwritten, so any
        ' -1 left marks a slot that no pair filled.
        For index = 1 To adjNum
            adj(index) = -1
        Next index

        ' adjCopy holds each node's next free slot, starting at its offset and advancing after
        ' each write. Working on a copy keeps adjCol intact as the start index for readers.
        For index = 1 To nodeNum
            adjCopy(index) = adjCol(index)
        Next index

        For triangle = 1 To triangleNum
            n1 = triangleNode(1, triangle)
            n2 = triangleNode(2, triangle)
            n3 = triangleNode(3, triangle)
            n4 = triangleNode(4, triangle)
            n5 = triangleNode(5, triangle)
            n6 = triangleNode(6, triangle)

            ' These are the same six interior pairs counted in CountEdgeDegrees, each stored in
            ' both directions.
            adj(adjCopy(n3)) = n4
            adjCopy(n3) = adjCopy(n3) + 1
            adj(adjCopy(n4)) = n3
            adjCopy(n4) = adjCopy(n4) + 1

            adj(adjCopy(n1)) = n5
            adjCopy(n1) = adjCopy(n1) + 1
            adj(adjCopy(n5)) = n1
            adjCopy(n5) = adjCopy(n5) + 1

            adj(adjCopy(n4)) = n5
            adjCopy(n4) = adjCopy(n4) + 1
            adj(adjCopy(n5)) = n4
            adjCopy(n5) = adjCopy(n5) + 1

            adj(adjCopy(n2)) = n6
            adjCopy(n2) = adjCopy(n2) + 1
            adj(adjCopy(n6)) = n2
            adjCopy(n6) = adjCopy(n6) + 1

            adj(adjCopy(n4)) = n6
            adjCopy(n4) = adjCopy(n4) + 1
            adj(adjCopy(n6)) = n4
            adjCopy(n6) = adjCopy(n6) + 1

            adj(adjCopy(n5)) = n6
            adjCopy(n5) = adjCopy(n5) + 1
            adj(adjCopy(n6)) = n5
            adjCopy(n6) = adjCopy(n6) + 1

            ' This owner test must stay identical to the one in CountEdgeDegrees, or the slot
            ' counts and the writes diverge.
            neighbor = triangleNeighbor(1, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adj(adjCopy(n1)) = n2
                adjCopy(n1) = adjCopy(n1) + 1
                adj(adjCopy(n2)) = n1
                adjCopy(n2) = adjCopy(n2) + 1
                adj(adjCopy(n1)) = n4
                adjCopy(n1) = adjCopy(n1) + 1
                adj(adjCopy(n4)) = n1
                adjCopy(n4) = adjCopy(n4) + 1
                adj(adjCopy(n2)) = n4
                adjCopy(n2) = adjCopy(n2) + 1
                adj(adjCopy(n4)) = n2
                adjCopy(n4) = adjCopy(n4) + 1
            End If

            neighbor = triangleNeighbor(2, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adj(adjCopy(n2)) = n3
                adjCopy(n2) = adjCopy(n2) + 1
                adj(adjCopy(n3)) = n2
                adjCopy(n3) = adjCopy(n3) + 1
                adj(adjCopy(n2)) = n5
                adjCopy(n2) = adjCopy(n2) + 1
                adj(adjCopy(n5)) = n2
                adjCopy(n5) = adjCopy(n5) + 1
                adj(adjCopy(n3)) = n5
                adjCopy(n3) = adjCopy(n3) + 1
                adj(adjCopy(n5)) = n3
                adjCopy(n5) = adjCopy(n5) + 1
            End If

            neighbor = triangleNeighbor(3, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adj(adjCopy(n1)) = n3
                adjCopy(n1) = adjCopy(n1) + 1
                adj(adjCopy(n3)) = n1
                adjCopy(n3) = adjCopy(n3) + 1
                adj(adjCopy(n1)) = n6
                adjCopy(n1) = adjCopy(n1) + 1
                adj(adjCopy(n6)) = n1
                adjCopy(n6) = adjCopy(n6) + 1
                adj(adjCopy(n3)) = n6
                adjCopy(n3) = adjCopy(n3) + 1
                adj(adjCopy(n6)) = n3
                adjCopy(n6) = adjCopy(n6) + 1
            End If
        Next triangle
    End Sub

    ''' <summary>
    ''' Sets triangleNeighbor(s, t) to the triangle sharing side s of triangle t, or -1 if there is
    ''' none. Only corner rows 1-3 are read. Side 1 joins corners 1-2, side 2 joins corners 2-3, and
    ''' side 3 joins corners 3-1.
    ''' </summary>
    Public Sub BuildEdgeTable(ByRef triangleNum As Integer, ByRef triangleNode As Integer(,), ByRef triangleNeighbor As Integer(,))
        Dim n1 As Integer, n2 As Integer, n3 As Integer
        Dim col(3 * triangleNum, 4) As Integer
        Dim side1 As Integer, side2 As Integer, triangle As Integer, tri1 As Integer, tri2 As Integer
        Dim i As Integer, j As Integer, icol As Integer

        ' Each triangle fills rows 3(t-1)+1 to 3(t-1)+3 of col with its side's corner pair in
        ' ascending order, the side number and the triangle. Putting the smaller node first gives
        ' both triangles on a side the same key, whichever way each triangle walks it.
        For triangle = 1 To triangleNum
            n1 = triangleNode(1, triangle)
            n2 = triangleNode(2, triangle)
            n3 = triangleNode(3, triangle)

            If n1 < n2 Then
                col(3 * (triangle - 1) + 1, 1) = n1
                col(3 * (triangle - 1) + 1, 2) = n2
                col(3 * (triangle - 1) + 1, 3) = 1
                col(3 * (triangle - 1) + 1, 4) = triangle
            Else
                col(3 * (triangle - 1) + 1, 1) = n2
                col(3 * (triangle - 1) + 1, 2) = n1
                col(3 * (triangle - 1) + 1, 3) = 1
                col(3 * (triangle - 1) + 1, 4) = triangle
            End If

            If n2 < n3 Then
                col(3 * (triangle - 1) + 2, 1) = n2
                col(3 * (triangle - 1) + 2, 2) = n3
                col(3 * (triangle - 1) + 2, 3) = 2
                col(3 * (triangle - 1) + 2, 4) = triangle
            Else
                col(3 * (triangle - 1) + 2, 1) = n3
                col(3 * (triangle - 1) + 2, 2) = n2
                col(3 * (triangle - 1) + 2, 3) = 2
                col(3 * (triangle - 1) + 2, 4) = triangle
            End If

            If n3 < n1 Then
                col(3 * (triangle - 1) + 3, 1) = n3
                col(3 * (triangle - 1) + 3, 2) = n1
                col(3 * (triangle - 1) + 3, 3) = 3
                col(3 * (triangle - 1) + 3, 4) = triangle
            Else
                col(3 * (triangle - 1) + 3, 1) = n1
                col(3 * (triangle - 1) + 3, 2) = n3
                col(3 * (triangle - 1) + 3, 3) = 3
                col(3 * (triangle - 1) + 3, 4) = triangle
            End If
        Next triangle

        ' The pairing loop below relies on this call leaving rows with the same node pair next to
        ' each other.
        mysort(3 * triangleNum, 4, col)

        ' Every side starts at -1, which is the value a side found in only one row keeps.
        For i = 1 To 3
            For j = 1 To triangleNum
                triangleNeighbor(i, j) = -1
            Next j
        Next i

        ' Example: triangles 1 = (1,2,3) and 2 = (3,2,4) give keys 1-2, 2-3, 1-3 and 2-3, 2-4,
        ' 3-4. The two 2-3 rows become adjacent, giving triangleNeighbor(2,1) = 2 and
        ' triangleNeighbor(1,2) = 1. The loop stops before the last row so that icol + 1 stays in
        ' range.
        icol = 1
        Do While icol < 3 * triangleNum
            If col(icol, 1) <> col(icol + 1, 1) Or col(icol, 2) <> col(icol + 1, 2) Then
                icol = icol + 1
            Else
                side1 = col(icol, 3)
                tri1 = col(icol, 4)
                side2 = col(icol + 1, 3)
                tri2 = col(icol + 1, 4)
                triangleNeighbor(side1, tri1) = tri2
                triangleNeighbor(side2, tri2) = tri1
                ' A matched pair uses up both rows, so the scan resumes after them.
                icol = icol + 2
            End If
        Loop
    End Sub

End Module
