''' <summary>
''' Node graph of 4-node quadrilaterals in the CSR form of TriangleTables: each corner is joined to
''' the other three (four sides and two diagonals). A side shared by two elements is listed only by
''' the lower-numbered one; sides are 1 = c1-c2, 2 = c2-c3, 3 = c3-c4, 4 = c4-c1, as in
''' TriangleAdjacency.BuildNeighbourTable.
''' </summary>
Module QuadTables

    Private Iterator Function Coppie(ByVal elementNum As Integer, ByVal quadNode As Integer(,), ByVal quadNeighbor As Integer(,)) As IEnumerable(Of Integer())
        For q As Integer = 1 To elementNum
            For side As Integer = 1 To 4
                If quadNeighbor(side, q) < 0 Or q < quadNeighbor(side, q) Then Yield {quadNode(side, q), quadNode(side Mod 4 + 1, q)}
            Next side
            Yield {quadNode(1, q), quadNode(3, q)}
            Yield {quadNode(2, q), quadNode(4, q)}
        Next q
    End Function

    Public Sub CountQuadNeighbours(ByRef nodeNum As Integer, ByRef elementNum As Integer, ByRef quadNode As Integer(,), ByRef quadNeighbor As Integer(,), ByRef adjNum As Integer, ByRef adjCol As Integer())
        Array.Clear(adjCol, 0, adjCol.Length)
        ' Counts go one slot up, so the running sum gives each node's start offset.
        For Each p In Coppie(elementNum, quadNode, quadNeighbor)
            adjCol(p(0) + 1) += 1
            adjCol(p(1) + 1) += 1
        Next p
        adjCol(1) = 1
        For node As Integer = 2 To nodeNum + 1
            adjCol(node) += adjCol(node - 1)
        Next node
        adjNum = adjCol(nodeNum + 1) - 1
    End Sub

    Public Sub FillQuadNeighbours(ByRef nodeNum As Integer, ByRef elementNum As Integer, ByRef quadNode As Integer(,), ByRef quadNeighbor As Integer(,), ByRef adjNum As Integer, ByRef adjCol As Integer(), ByRef adj As Integer())
        Dim cursore = CType(adjCol.Clone(), Integer())
        For Each p In Coppie(elementNum, quadNode, quadNeighbor)
            adj(cursore(p(0))) = p(1)
            cursore(p(0)) += 1
            adj(cursore(p(1))) = p(0)
            cursore(p(1)) += 1
        Next p
    End Sub
End Module
