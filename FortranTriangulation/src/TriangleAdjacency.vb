''' <summary>
''' Builds node connectivity for a mesh of 8-node elements whose first four nodes are corners.
''' BuildNeighbourTable runs first: it matches element sides by their sorted corner pairs and fills
''' neighbours with the element across each side, or -1 where there is none. CountTriangleEdges then
''' counts, for each node, the entries produced by every node pair inside an element, and turns
''' those counts into 1-based start offsets in loc. BuildTriangleIndex walks the same pairs in the
''' same pattern and writes each partner node into those slots, giving a compressed adjacency list.
''' Both of the later methods read neighbours so that a side shared by two elements is emitted only
''' once.
''' </summary>
Module TriangleAdjacency

    Public Sub CountTriangleEdges(ByRef nvertices As Integer, ByRef ntriangles As Integer, ByRef triangles As Integer(,), ByRef neighbours As Integer(,), ByRef nentries As Integer, ByRef loc As Integer())

        Dim n1, n2, n3, n4, n5, n6, n7, n8, nb As Short
        Dim i, tri As Short
        ' counts keeps the raw per-node totals, because loc is overwritten with offsets below;
        ' index 0 is unused.
        Dim counts(nvertices) As Short

        ' loc first serves as a per-node counter. It needs at least nvertices+1 slots, because the
        ' offsets fill index nvertices+1.
        nentries = 0
        For i = 1 To nvertices
            loc(i) = 0
        Next

        For tri = 1 To ntriangles

            ' CShort throws OverflowException for node numbers above the Short range, and the
            ' Short loop variable limits ntriangles the same way.
            n1 = CShort(triangles(1, tri))
            n2 = CShort(triangles(2, tri))
            n3 = CShort(triangles(3, tri))
            n4 = CShort(triangles(4, tri))
            n5 = CShort(triangles(5, tri))
            n6 = CShort(triangles(6, tri))
            n7 = CShort(triangles(7, tri))
            n8 = CShort(triangles(8, tri))
            ' Each pair of increments matches one pair written by BuildTriangleIndex, with one
            ' entry for each end. These 16 pairs, such as corners n1-n3 and n2-n4, do not lie
            ' along a single side, so each element counts them unconditionally.
            loc(n3) += 1
            loc(n1) += 1
            loc(n4) += 1
            loc(n2) += 1
            loc(n5) += 1
            loc(n6) += 1
            loc(n5) += 1
            loc(n3) += 1
            loc(n5) += 1
            loc(n7) += 1
            loc(n5) += 1
            loc(n4) += 1
            loc(n5) += 1
            loc(n8) += 1
            loc(n6) += 1
            loc(n7) += 1
            loc(n6) += 1
            loc(n4) += 1
            loc(n6) += 1
            loc(n8) += 1
            loc(n6) += 1
            loc(n1) += 1
            loc(n7) += 1
            loc(n8) += 1
            loc(n7) += 1
            loc(n1) += 1
            loc(n7) += 1
            loc(n2) += 1
            loc(n8) += 1
            loc(n2) += 1
            loc(n8) += 1
            loc(n3) += 1

            ' Side 1 groups n1, n2 and n5. Its three pairs are counted only if the side has no
            ' neighbour (-1) or this element has the lower number. For example, a side shared by
            ' elements 3 and 7 is counted by element 3 alone.
            nb = CShort(neighbours(1, tri))
            If nb < 0 Or tri < nb Then
                loc(n1) += 1
                loc(n2) += 1
                loc(n1) += 1
                loc(n5) += 1
                loc(n2) += 1
                loc(n5) += 1
            End If

            nb = CShort(neighbours(2, tri))
            If nb < 0 Or tri < nb Then
                loc(n2) += 1
                loc(n3) += 1
                loc(n2) += 1
                loc(n6) += 1
                loc(n3) += 1
                loc(n6) += 1
            End If

            ' Side 3 groups n3, n4 and n7, and side 4 below groups n4, n1 and n8, in line with the
            ' corner sides c3-c4 and c1-c4 used by BuildNeighbourTable.
            nb = CShort(neighbours(3, tri))
            If nb < 0 Or tri < nb Then
                loc(n4) += 1
                loc(n3) += 1
                loc(n7) += 1
                loc(n3) += 1
                loc(n7) += 1
                loc(n4) += 1
            End If

            nb = CShort(neighbours(4, tri))
            If nb < 0 Or tri < nb Then
                loc(n4) += 1
                loc(n1) += 1
                loc(n8) += 1
                loc(n4) += 1
                loc(n8) += 1
                loc(n1) += 1
            End If
        Next

        For i = 1 To nvertices
            counts(i) = CShort(loc(i))
        Next

        ' Shifting by one slot makes loc(i) hold the count of node i-1, so the running sum below
        ' yields start positions rather than end positions.
        For i = 2 To nvertices + 1
            loc(i) = counts(i - 1)
        Next

        ' Example: counts 3, 2, 4 give loc = 1, 4, 6, 10. Node 2 then owns slots 4..5, and
        ' loc(4)-1 = 9 entries in all.
        loc(1) = 1
        For i = 2 To nvertices + 1
            loc(i) = loc(i - 1) + loc(i)
        Next

        nentries = loc(nvertices + 1) - 1

    End Sub

    ''' <summary>
    ''' loc and nentries must come from CountTriangleEdges run on the same triangles and neighbours.
    ''' adjacency needs slots 1..nentries.
    ''' </summary>
    Public Sub BuildTriangleIndex(ByRef nvertices As Integer, ByRef ntriangles As Integer, ByRef triangles As Integer(,), ByRef neighbours As Integer(,), ByRef nentries As Integer, ByRef loc As Integer(), ByRef adjacency As Integer())

        Dim n1, n2, n3, n4, n5, n6, n7, n8, nb As Short
        Dim pos(nvertices) As Integer
        Dim tri As Short
        Dim i As Integer

        ' A slot keeps -1 only if the writes below place fewer entries for a node than were
        ' counted for it.
        For i = 1 To nentries
            adjacency(i) = -1
        Next

        ' pos is each node's write cursor. When writes match counts, pos(i) ends equal to
        ' loc(i+1).
        For i = 1 To nvertices
            pos(i) = loc(i)
        Next

        For tri = 1 To ntriangles

            n1 = CShort(triangles(1, tri))
            n2 = CShort(triangles(2, tri))
            n3 = CShort(triangles(3, tri))
            n4 = CShort(triangles(4, tri))
            n5 = CShort(triangles(5, tri))
            n6 = CShort(triangles(6, tri))
            n7 = CShort(triangles(7, tri))
            n8 = CShort(triangles(8, tri))
            ' Every pair is stored in both directions, so n1 lists n3 and n3 lists n1. Each node
            ' must receive exactly as many writes as CountTriangleEdges counted, or its cursor
            ' runs into the next node's block.
            adjacency(pos(n1)) = n3
            pos(n1) += 1
            adjacency(pos(n3)) = n1
            pos(n3) += 1
            adjacency(pos(n2)) = n4
            pos(n2) += 1
            adjacency(pos(n4)) = n2
            pos(n4) += 1
            adjacency(pos(n5)) = n6
            pos(n5) += 1
            adjacency(pos(n6)) = n5
            pos(n6) += 1
            adjacency(pos(n5)) = n3
            pos(n5) += 1
            adjacency(pos(n3)) = n5
            pos(n3) += 1
            adjacency(pos(n5)) = n7
            pos(n5) += 1
            adjacency(pos(n7)) = n5
            pos(n7) += 1
            adjacency(pos(n5)) = n4
            pos(n5) += 1
            adjacency(pos(n4)) = n5
            pos(n4) += 1
            adjacency(pos(n5)) = n8
            pos(n5) += 1
            adjacency(pos(n8)) = n5
            pos(n8) += 1
            adjacency(pos(n6)) = n7
            pos(n6) += 1
            adjacency(pos(n7)) = n6
            pos(n7) += 1
            adjacency(pos(n6)) = n4
            pos(n6) += 1
            adjacency(pos(n4)) = n6
            pos(n4) += 1
            adjacency(pos(n6)) = n8
            pos(n6) += 1
            adjacency(pos(n8)) = n6
            pos(n8) += 1
            adjacency(pos(n6)) = n1
            pos(n6) += 1
            adjacency(pos(n1)) = n6
            pos(n1) += 1
            adjacency(pos(n7)) = n8
            pos(n7) += 1
            adjacency(pos(n8)) = n7
            pos(n8) += 1
            adjacency(pos(n7)) = n1
            pos(n7) += 1
            adjacency(pos(n1)) = n7
            pos(n1) += 1
            adjacency(pos(n7)) = n2
            pos(n7) += 1
            adjacency(pos(n2)) = n7
            pos(n2) += 1
            adjacency(pos(n8)) = n2
            pos(n8) += 1
            adjacency(pos(n2)) = n8
            pos(n2) += 1
            adjacency(pos(n8)) = n3
            pos(n8) += 1
            adjacency(pos(n3)) = n8
            pos(n3) += 1

            nb = CShort(neighbours(1, tri))
            ' Uses the same ownership test as the counting pass: a boundary side or a
            ' lower-numbered element writes the side's three pairs, so a shared side appears once.
            If nb < 0 Or tri < nb Then
                adjacency(pos(n1)) = n2
                pos(n1) += 1
                adjacency(pos(n2)) = n1
                pos(n2) += 1
                adjacency(pos(n1)) = n5
                pos(n1) += 1
                adjacency(pos(n5)) = n1
                pos(n5) += 1
                adjacency(pos(n2)) = n5
                pos(n2) += 1
                adjacency(pos(n5)) = n2
                pos(n5) += 1
            End If

            nb = CShort(neighbours(2, tri))
            If nb < 0 Or tri < nb Then
                adjacency(pos(n2)) = n3
                pos(n2) += 1
                adjacency(pos(n3)) = n2
                pos(n3) += 1
                adjacency(pos(n2)) = n6
                pos(n2) += 1
                adjacency(pos(n6)) = n2
                pos(n6) += 1
                adjacency(pos(n3)) = n6
                pos(n3) += 1
                adjacency(pos(n6)) = n3
                pos(n6) += 1
            End If

            nb = CShort(neighbours(3, tri))
            If nb < 0 Or tri < nb Then
                adjacency(pos(n4)) = n3
                pos(n4) += 1
                adjacency(pos(n3)) = n4
                pos(n3) += 1
                adjacency(pos(n7)) = n3
                pos(n7) += 1
                adjacency(pos(n3)) = n7
                pos(n3) += 1
                adjacency(pos(n7)) = n4
                pos(n7) += 1
                adjacency(pos(n4)) = n7
                pos(n4) += 1
            End If

            nb = CShort(neighbours(4, tri))
            If nb < 0 Or tri < nb Then
                adjacency(pos(n4)) = n1
                pos(n4) += 1
                adjacency(pos(n1)) = n4
                pos(n1) += 1
                adjacency(pos(n8)) = n4
                pos(n8) += 1
                adjacency(pos(n4)) = n8
                pos(n4) += 1
                adjacency(pos(n8)) = n1
                pos(n8) += 1
                adjacency(pos(n1)) = n8
                pos(n1) += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' neighbours(k, tri) receives the element across side k of element tri, or -1. Sides are
    ''' c1-c2, c2-c3, c3-c4 and c1-c4.
    ''' </summary>
    Public Sub BuildNeighbourTable(ByRef ntriangles As Integer, ByRef triangles As Integer(,), ByRef neighbours As Integer(,))

        Dim c1 As Short
        Dim row As Integer
        Dim c2, c3, c4 As Short
        ' Rows 4*(tri-1)+1 through 4*(tri-1)+4 hold sides 1 to 4 of element tri: smaller corner,
        ' larger corner, side number, element. Row 0 and column 0 are unused.
        Dim sides(4 * ntriangles, 4) As Integer
        Dim side1, side2 As Short
        Dim tri As Integer
        Dim tri1, tri2 As Short
        Dim k, j As Short

        For tri = 1 To ntriangles

            c1 = CShort(triangles(1, tri))
            c2 = CShort(triangles(2, tri))
            c3 = CShort(triangles(3, tri))
            c4 = CShort(triangles(4, tri))
            '!!!!! side c1 - c2 !!!!!
            If c1 < c2 Then
                ' Storing the smaller corner first gives both elements sharing a side the same
                ' key. For example, corners 9-5 in one element and 5-9 in another both become (5,
                ' 9).
                sides(4 * (tri - 1) + 1, 1) = c1
                sides(4 * (tri - 1) + 1, 2) = c2
                sides(4 * (tri - 1) + 1, 3) = 1
                sides(4 * (tri - 1) + 1, 4) = tri
            Else
                sides(4 * (tri - 1) + 1, 1) = c2
                sides(4 * (tri - 1) + 1, 2) = c1
                sides(4 * (tri - 1) + 1, 3) = 1
                sides(4 * (tri - 1) + 1, 4) = tri
            End If
            '!!!!! side c2 - c3 !!!!!
            If c2 < c3 Then
                sides(4 * (tri - 1) + 2, 1) = c2
                sides(4 * (tri - 1) + 2, 2) = c3
                sides(4 * (tri - 1) + 2, 3) = 2
                sides(4 * (tri - 1) + 2, 4) = tri
            Else
                sides(4 * (tri - 1) + 2, 1) = c3
                sides(4 * (tri - 1) + 2, 2) = c2
                sides(4 * (tri - 1) + 2, 3) = 2
                sides(4 * (tri - 1) + 2, 4) = tri
            End If
            '!!!!! side c3 - c4 !!!!!
            If c3 < c4 Then
                sides(4 * (tri - 1) + 3, 1) = c3
                sides(4 * (tri - 1) + 3, 2) = c4
                sides(4 * (tri - 1) + 3, 3) = 3
                sides(4 * (tri - 1) + 3, 4) = tri
            Else
                sides(4 * (tri - 1) + 3, 1) = c4
                sides(4 * (tri - 1) + 3, 2) = c3
                sides(4 * (tri - 1) + 3, 3) = 3
                sides(4 * (tri - 1) + 3, 4) = tri
            End If
            '!!!!! side c1 - c4 !!!!!
            If c1 < c4 Then
                sides(4 * (tri - 1) + 4, 1) = c1
                sides(4 * (tri - 1) + 4, 2) = c4
                sides(4 * (tri - 1) + 4, 3) = 4
                sides(4 * (tri - 1) + 4, 4) = tri
            Else
                sides(4 * (tri - 1) + 4, 1) = c4
                sides(4 * (tri - 1) + 4, 2) = c1
                sides(4 * (tri - 1) + 4, 3) = 4
                sides(4 * (tri - 1) + 4, 4) = tri
            End If
        Next

        ' The scan below pairs only equal corner pairs that sit in consecutive rows once this call
        ' returns.
        Call mysort(4 * ntriangles, 4, sides)

        ' Every side starts at -1, and only matched sides are overwritten. The builders above
        ' treat -1 as a side they own.
        For k = 1 To 4
            For j = 1 To ntriangles
                neighbours(k, j) = -1
            Next
        Next

        row = 1
        ' Stopping at row < 4*ntriangles keeps row+1 in range. With zero elements the loop never
        ' runs.
        Do While row < 4 * ntriangles
            ' Example: rows (5, 9, 2, 1) and (5, 9, 4, 3) match, so neighbours(2,1) = 3 and
            ' neighbours(4,3) = 1.
            If sides(row, 1) <> sides(row + 1, 1) Or sides(row, 2) <> sides(row + 1, 2) Then
                row += 1
            Else
                side1 = CShort(sides(row, 3))
                tri1 = CShort(sides(row, 4))
                side2 = CShort(sides(row + 1, 3))
                tri2 = CShort(sides(row + 1, 4))
                neighbours(side1, tri1) = tri2
                neighbours(side2, tri2) = tri1
                ' Both matched rows are skipped. If a corner pair appears three times, the third
                ' occurrence pairs with whatever follows it or stays at -1.
                row += 2
            End If
        Loop

    End Sub

End Module
