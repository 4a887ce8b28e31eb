''' <summary>
''' Row sort of the side tables (TriangleTables, EdgeTables, TriangleAdjacency).
''' </summary>
Friend Module RowSort

    ''' <summary>
    ''' Sorts rows 1..rows of the 1-based table a(rows, cols) into ascending order, comparing column 1
    ''' first, then column 2 and so on, so that rows with equal keys end up next to each other.
    ''' </summary>
    Public Sub mysort(ByVal rows As Integer, ByVal cols As Integer, ByRef a(,) As Integer)
        Dim copia = CType(a.Clone(), Integer(,))
        Dim ordine = Enumerable.Range(1, rows).ToArray()
        Array.Sort(ordine, Function(r, s)
                               For j As Integer = 1 To cols
                                   If copia(r, j) <> copia(s, j) Then Return copia(r, j).CompareTo(copia(s, j))
                               Next j
                               Return 0
                           End Function)
        For i As Integer = 1 To rows
            For j As Integer = 1 To cols
                a(i, j) = copia(ordine(i - 1), j)
            Next j
        Next i
    End Sub
End Module
