''' <summary>
''' Plane geometry, small matrix products, mesh neighbour tables and number formats shared by the drawing and result code.
''' Element tables are 1-based as the solver writes them: TIL(node slot, element).
''' </summary>
Public Module Module_Math

    Public Function Distanza(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Double
        Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
    End Function

    Public Function PuntoMedio(a As PointF, b As PointF) As PointF
        Return New PointF((a.X + b.X) / 2, (a.Y + b.Y) / 2)
    End Function

    ''' <summary>Product c = a·b of 1-based matrices: a is righe × interne, b is interne × colonne.</summary>
    Public Sub ProdMat(a(,) As Double, b(,) As Double, righe As Integer, interne As Integer, colonne As Integer, ByRef c(,) As Double)
        For i = 1 To righe
            For j = 1 To colonne
                c(i, j) = 0
                For k = 1 To interne
                    c(i, j) += a(i, k) * b(k, j)
                Next
            Next
        Next
    End Sub

    ''' <summary>Transpose t of the 1-based 3 × 3 matrix a.</summary>
    Public Sub Transpusa3(a(,) As Double, ByRef t(,) As Double)
        For i = 1 To 3
            For j = 1 To 3
                t(j, i) = a(i, j)
            Next
        Next
    End Sub

    ''' <summary>Even-odd test of Form_Risultati.PtInPolygon on a list of vertices.</summary>
    Public Function IsPointInPolygon(p As PointF, poligono As List(Of PointF)) As Boolean
        Dim c As New Collection
        For Each v In poligono
            c.Add(v)
        Next
        Return Form_Risultati.PtInPolygon(c, p)
    End Function

    ''' <summary>
    ''' A point inside the polygon for its label: the area centroid, or, when that falls outside a
    ''' concave outline, the middle of the widest inside span of the horizontal line through it.
    ''' </summary>
    Public Function CalcolaCentroInterno(punti As List(Of PointF)) As PointF
        Dim a, cx, cy As Double
        For i = 0 To punti.Count - 1
            Dim p = punti(i), q = punti((i + 1) Mod punti.Count)
            Dim w As Double = p.X * q.Y - q.X * p.Y
            a += w : cx += (p.X + q.X) * w : cy += (p.Y + q.Y) * w
        Next
        If a = 0 Then Return If(punti.Count = 0, PointF.Empty, punti(0))
        Dim c As New PointF(CSng(cx / (3 * a)), CSng(cy / (3 * a)))
        If IsPointInPolygon(c, punti) Then Return c
        Dim xs As New List(Of Double)
        For i = 0 To punti.Count - 1
            Dim p = punti(i), q = punti((i + 1) Mod punti.Count)
            If (p.Y < c.Y) <> (q.Y < c.Y) Then xs.Add(p.X + (c.Y - p.Y) / (q.Y - p.Y) * (q.X - p.X))
        Next
        xs.Sort()
        Dim best As Integer = -1
        For i = 0 To xs.Count - 2 Step 2
            If best < 0 OrElse xs(i + 1) - xs(i) > xs(best + 1) - xs(best) Then best = i
        Next
        Return If(best < 0, c, New PointF(CSng((xs(best) + xs(best + 1)) / 2), c.Y))
    End Function

    ''' <summary>
    ''' Neighbour table of 3-node triangles: nbr(j, e) is the element across side j of e (side j joins
    ''' corner j to the next corner, the last side back to corner 1), or -1 on the mesh boundary.
    ''' </summary>
    Public Sub triangulation_order3_neighbor_triangles(nElementi As Integer, TIL(,) As Integer, ByRef nbr(,) As Object)
        VicinatoElementi(nElementi, TIL, nbr, 3)
    End Sub

    ''' <summary>As triangulation_order3_neighbor_triangles, for 4-node quadrilaterals.</summary>
    Public Sub Quad_order4_neighbor_quadrilaterals(nElementi As Integer, TIL(,) As Integer, ByRef nbr(,) As Object)
        VicinatoElementi(nElementi, TIL, nbr, 4)
    End Sub

    Private Sub VicinatoElementi(nElementi As Integer, TIL(,) As Integer, nbr(,) As Object, lati As Integer)
        Dim lato As New Dictionary(Of Long, Integer()) ' side key -> {element, side}
        For e = 1 To nElementi
            For j = 1 To lati
                Dim n1 As Long = CLng(TIL(j, e)), n2 As Long = CLng(TIL(If(j = lati, 1, j + 1), e))
                Dim k As Long = Math.Min(n1, n2) << 32 Or Math.Max(n1, n2)
                Dim altro As Integer() = Nothing
                If lato.TryGetValue(k, altro) Then
                    nbr(j, e) = altro(0) : nbr(altro(1), altro(0)) = e
                Else
                    nbr(j, e) = -1 : lato(k) = {e, j}
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Intersection of the plane a·x + b·y + c·z + d = 0 with the triangle (1, 2, 3): the corners
    ''' lying on the plane and the points where an edge crosses it, in xl/yl/zl(1..n).
    ''' </summary>
    Public Sub plane_imp_triangle_int_3d(x1 As Double, y1 As Double, z1 As Double, x2 As Double, y2 As Double, z2 As Double,
                                         x3 As Double, y3 As Double, z3 As Double, a As Double, b As Double, c As Double, d As Double,
                                         ByRef n As Integer, ByRef xl() As Double, ByRef yl() As Double, ByRef zl() As Double)
        Dim x = {x1, x2, x3}, y = {y1, y2, y3}, z = {z1, z2, z3}
        Dim s(2) As Double
        For i = 0 To 2
            s(i) = a * x(i) + b * y(i) + c * z(i) + d
        Next
        n = 0
        ReDim xl(3), yl(3), zl(3)
        For i = 0 To 2
            Dim j = (i + 1) Mod 3
            If s(i) = 0 Then
                n += 1 : xl(n) = x(i) : yl(n) = y(i) : zl(n) = z(i)
            End If
            If s(i) * s(j) < 0 Then
                Dim t = s(i) / (s(i) - s(j))
                n += 1 : xl(n) = x(i) + t * (x(j) - x(i)) : yl(n) = y(i) + t * (y(j) - y(i)) : zl(n) = z(i) + t * (z(j) - z(i))
            End If
        Next
    End Sub

    Public Function Formatta2Decimali(valore As Double) As String
        Return valore.ToString("0.00")
    End Function

    Public Function Formatta4Decimali(valore As Double) As String
        Return valore.ToString("0.0000")
    End Function

    ''' <summary>Legend values: two decimals, or exponent form for very small or large values.</summary>
    Public Function FormatNumberCustom(valore As Double) As String
        If valore <> 0 AndAlso (Math.Abs(valore) < 0.01 OrElse Math.Abs(valore) >= 100000) Then Return valore.ToString("0.00E+00")
        Return valore.ToString("0.00")
    End Function

End Module
