''' <summary>
''' Reverse Cuthill-McKee renumbering of the mesh nodes. The node graph comes in CSR form, 1-based:
''' the neighbours of node i are adj(adjRow(i)) .. adj(adjRow(i + 1) - 1).
''' </summary>
Friend Module NodeRenumbering

    ''' <summary>
    ''' perm(k) = old number of the node that gets number k. Each connected part starts from a
    ''' pseudo-peripheral node, is numbered breadth first (unnumbered neighbours by rising degree)
    ''' and is then reversed.
    ''' </summary>
    Public Sub ComputeOrdering(ByRef n As Integer, ByRef adjNum As Integer, ByRef adjRow() As Integer, ByRef adj() As Integer, ByRef perm() As Integer)
        Dim riga = adjRow, vicini = adj
        Dim grado As Func(Of Integer, Integer) = Function(v) riga(v + 1) - riga(v)
        Dim numerato(n) As Boolean
        Dim conta As Integer = 0
        For inizio As Integer = 1 To n
            If numerato(inizio) Then Continue For
            Dim primo As Integer = conta + 1
            conta += 1
            perm(conta) = RadicePeriferica(inizio, riga, vicini, numerato, grado)
            numerato(perm(conta)) = True
            Dim testa As Integer = primo
            Do While testa <= conta
                Dim nuovi As New List(Of Integer)
                For k As Integer = riga(perm(testa)) To riga(perm(testa) + 1) - 1
                    If Not numerato(vicini(k)) Then
                        numerato(vicini(k)) = True
                        nuovi.Add(vicini(k))
                    End If
                Next k
                For Each v In nuovi.OrderBy(grado)
                    conta += 1
                    perm(conta) = v
                Next v
                testa += 1
            Loop
            Array.Reverse(perm, primo, conta - primo + 1)
        Next inizio
    End Sub

    ''' <summary>
    ''' Starting from inizio, moves to a node of least degree in the deepest level of the level
    ''' structure as long as that makes the structure deeper.
    ''' </summary>
    Private Function RadicePeriferica(ByVal inizio As Integer, ByVal riga() As Integer, ByVal vicini() As Integer, ByVal numerato() As Boolean, ByVal grado As Func(Of Integer, Integer)) As Integer
        Dim ultimo As List(Of Integer) = Nothing
        Dim radice As Integer = inizio
        Dim profondita As Integer = Livelli(radice, riga, vicini, numerato, ultimo)
        Do
            Dim candidato As Integer = ultimo.OrderBy(grado).First()
            Dim altro As List(Of Integer) = Nothing
            Dim p As Integer = Livelli(candidato, riga, vicini, numerato, altro)
            If p <= profondita Then Return radice
            radice = candidato
            profondita = p
            ultimo = altro
        Loop
    End Function

    ''' <summary>
    ''' Number of breadth-first levels from radice over the nodes not yet numbered; the deepest level
    ''' is left in ultimo.
    ''' </summary>
    Private Function Livelli(ByVal radice As Integer, ByVal riga() As Integer, ByVal vicini() As Integer, ByVal numerato() As Boolean, ByRef ultimo As List(Of Integer)) As Integer
        Dim visto As New HashSet(Of Integer) From {radice}
        ultimo = New List(Of Integer) From {radice}
        Dim profondita As Integer = 1
        Do
            Dim prossimo As New List(Of Integer)
            For Each v In ultimo
                For k As Integer = riga(v) To riga(v + 1) - 1
                    If Not numerato(vicini(k)) AndAlso visto.Add(vicini(k)) Then prossimo.Add(vicini(k))
                Next k
            Next v
            If prossimo.Count = 0 Then Return profondita
            ultimo = prossimo
            profondita += 1
        Loop
    End Function

    Public Sub InvertPermutation(ByRef n As Integer, ByRef perm() As Integer, ByRef invPerm() As Integer)
        For k As Integer = 1 To n
            invPerm(perm(k)) = k
        Next k
    End Sub

    ''' <summary>
    ''' Band width of the node graph in the new numbering: lower band + upper band + 1.
    ''' </summary>
    Public Function ComputeBandwidth(ByRef n As Integer, ByRef adjNum As Integer, ByRef adjRow() As Integer, ByRef adj() As Integer, ByRef perm() As Integer, ByRef invPerm() As Integer) As Integer
        Dim sotto As Integer = 0, sopra As Integer = 0
        For i As Integer = 1 To n
            For k As Integer = adjRow(perm(i)) To adjRow(perm(i) + 1) - 1
                sotto = Math.Max(sotto, i - invPerm(adj(k)))
                sopra = Math.Max(sopra, invPerm(adj(k)) - i)
            Next k
        Next i
        Return sotto + 1 + sopra
    End Function

    ''' <summary>
    ''' Node k takes the coordinates of old node perm(k).
    ''' </summary>
    Public Sub ReorderCoordinates(ByRef n As Integer, ByRef coords(,) As Double, ByRef perm() As Integer)
        Dim vecchie = CType(coords.Clone(), Double(,))
        For k As Integer = 1 To n
            coords(1, k) = vecchie(1, perm(k))
            coords(2, k) = vecchie(2, perm(k))
        Next k
    End Sub
End Module
