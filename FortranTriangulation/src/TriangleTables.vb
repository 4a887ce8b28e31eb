''' <summary>
''' Builds corner-node adjacency for a triangle mesh, using the same packed offset-and-list layout.
''' BuildNeighbourTable records which triangle lies across each side. CountTriangleNeighbours uses
''' that table to count each node's incident sides once each and convert the counts into start
''' offsets. FillNeighbourLists then writes each node's neighbors into adj from those offsets. The
''' three calls run in that order on unchanged triangle tables.
''' </summary>
Module TriangleTables

    ''' <summary>
    ''' Reads only rows 1-3 of triangleNode. On return, adjCol(k) is node k's first slot in adj and
    ''' adjNum equals adjCol(nodeNum+1) - 1, so adjCol needs an entry at nodeNum+1.
    ''' </summary>
    Public Sub CountTriangleNeighbours(ByRef nodeNum As Integer, ByRef triangleNum As Integer, ByRef triangleNode As Integer(,), ByRef triangleNeighbor As Integer(,), ByRef adjNum As Integer, ByRef adjCol As Integer())
        Dim node As Integer, triangle As Integer, neighbor As Integer
        Dim n1 As Integer, n2 As Integer, n3 As Integer
        Dim adjCopy(nodeNum) As Integer

        adjNum = 0
        For node = 1 To nodeNum
            adjCol(node) = 0
        Next node

        For triangle = 1 To triangleNum
            n1 = triangleNode(1, triangle)
            n2 = triangleNode(2, triangle)
            n3 = triangleNode(3, triangle)

            neighbor = triangleNeighbor(1, triangle)
            ' A side adds one slot at each end only when its triangle owns it: the side is on the
            ' boundary or this triangle's index is the smaller one. Example: a lone triangle has
            ' three boundary sides, so each corner gets count 2.
            If neighbor < 0 Or triangle < neighbor Then
                adjCol(n1) = adjCol(n1) + 1
                adjCol(n2) = adjCol(n2) + 1
            End If

            neighbor = triangleNeighbor(2, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adjCol(n2) = adjCol(n2) + 1
                adjCol(n3) = adjCol(n3) + 1
            End If

            neighbor = triangleNeighbor(3, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adjCol(n1) = adjCol(n1) + 1
                adjCol(n3) = adjCol(n3) + 1
            End If
        Next triangle

        ' The upward shift below overwrites adjCol, so it reads the original counts from this copy
        ' instead.
        For node = 1 To nodeNum
            adjCopy(node) = adjCol(node)
        Next node

        For node = 2 To nodeNum + 1
            adjCol(node) = adjCopy(node - 1)
        Next node

        ' Counts 2, 2, 2 become offsets 1, 3, 5, 7, so node 3 owns slots 5-6 and adjNum is 6.
        adjCol(1) = 1
        For node = 2 To nodeNum + 1
            adjCol(node) = adjCol(node - 1) + adjCol(node)
        Next node

        adjNum = adjCol(nodeNum + 1) - 1
    End Sub

    ''' <summary>
    ''' Needs adjCol and adjNum from CountTriangleNeighbours on the same tables, so that the writes
    ''' per node exactly fill the counted slots.
    ''' </summary>
    Public Sub FillNeighbourLists(ByRef nodeNum As Integer, ByRef triangleNum As Integer, ByRef triangleNode As Integer(,), ByRef triangleNeighbor As Integer(,), ByRef adjNum As Integer, ByRef adjCol As Integer(), ByRef adj As Integer())
        Dim n1 As Integer, n2 As Integer, n3 As Integer
        Dim neighbor As Integer, triangle As Integer, index As Integer
        Dim adjCopy(nodeNum) As Integer

        For index = 1 To adjNum
            adj(index) = -1
        Next index

        ' The write cursors start at each node's offset and advance per entry, leaving adjCol
        ' holding the starts.
        For index = 1 To nodeNum
            adjCopy(index) = adjCol(index)
        Next index

        For triangle = 1 To triangleNum
            n1 = triangleNode(1, triangle)
            n2 = triangleNode(2, triangle)
            n3 = triangleNode(3, triangle)

            ' Each owned side is stored in both directions; side 1 puts n2 in n1's list and n1 in
            ' n2's list.
            neighbor = triangleNeighbor(1, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adj(adjCopy(n1)) = n2
                adjCopy(n1) = adjCopy(n1) + 1
                adj(adjCopy(n2)) = n1
                adjCopy(n2) = adjCopy(n2) + 1
            End If

            neighbor = triangleNeighbor(2, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adj(adjCopy(n2)) = n3
                adjCopy(n2) = adjCopy(n2) + 1
                adj(adjCopy(n3)) = n2
                adjCopy(n3) = adjCopy(n3) + 1
            End If

            neighbor = triangleNeighbor(3, triangle)
            If neighbor < 0 Or triangle < neighbor Then
                adj(adjCopy(n1)) = n3
                adjCopy(n1) = adjCopy(n1) + 1
                adj(adjCopy(n3)) = n1
                adjCopy(n3) = adjCopy(n3) + 1
            End If
        Next triangle
    End Sub

    ''' <summary>
    ''' Fills triangleNeighbor(side, triangle) with the triangle across that side, or -1. Side 1 is
    ''' corners 1-2, side 2 is corners 2-3, and side 3 is corners 3-1.
    ''' </summary>
    Public Sub BuildNeighbourTable(ByRef triangleNum As Integer, ByRef triangleNode As Integer(,), ByRef triangleNeighbor As Integer(,))
        Dim n1 As Integer, n2 As Integer, n3 As Integer
        ' One row per triangle side holds the sorted node pair, the side number and the triangle.
        ' CInt(3.0 * triangleNum) equals 3 * triangleNum for whole-number counts.
        Dim col(CInt(3.0 * triangleNum), 4) As Integer
        Dim side1 As Integer, side2 As Integer, triangle As Integer, tri1 As Integer, tri2 As Integer
        Dim i As Integer, j As Integer, icol As Integer

        For triangle = 1 To triangleNum
            n1 = triangleNode(1, triangle)
            n2 = triangleNode(2, triangle)
            n3 = triangleNode(3, triangle)

            ' Storing the smaller node first gives both triangles that share a side an identical
            ' key.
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

        ' The pairing scan below assumes rows with equal keys sit side by side after this call.
        mysort(3 * triangleNum, 4, col)

        For i = 1 To 3
            For j = 1 To triangleNum
                triangleNeighbor(i, j) = -1
            Next j
        Next i

        ' Two adjacent rows with equal keys link their triangles both ways and skip both rows,
        ' while an unmatched row leaves its side at -1. The scan stops at the second-to-last row
        ' so that icol + 1 stays in bounds.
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
                icol = icol + 2
            End If
        Loop
    End Sub

End Module
