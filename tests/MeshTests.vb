Imports FortranTriangulation

''' <summary>
''' The mesher driven as DalroDex drives it (MdiForm1.Mesh.vb CreaTriangulationSolver, MdiForm1.ThreadMesh.vb).
''' The model: a 10 x 10 square (region 0) with a square hole 4..6 (region 1, given clockwise) and a
''' 6 x 10 region (region 2) sharing the side 1-2 with region 0. The library keeps one mesh per
''' process, so each result is read before the next Solver works.
''' </summary>
Public Class MeshTests
    Private Shared ReadOnly Punti As PointF() = {New PointF(0, 0), New PointF(10, 0), New PointF(10, 10), New PointF(0, 10),
        New PointF(4, 4), New PointF(6, 4), New PointF(6, 6), New PointF(4, 6), New PointF(16, 0), New PointF(16, 10)}
    Private Shared ReadOnly Anelli As Integer()() = {New Integer() {0, 1, 2, 3, 0}, New Integer() {4, 7, 6, 5}, New Integer() {1, 8, 9, 2}}
    Private Shared ReadOnly Buchi As Boolean() = {False, True, False}
    Private Shared ReadOnly Materiali As Integer() = {2, 0, 1}

    Private Shared Function Genera(tipo As Solver.TipiMesh, elem As Solver.ElementTypes, Optional n As Integer = 300) As Solver
        Dim regioni = Enumerable.Range(0, 3).Select(Function(r) New FortranTriangulation.Region(Anelli(r), Buchi(r), Materiali(r))).ToArray()
        Dim s As New Solver(Punti, regioni, tipo, 0.25, n, elem)
        s.Calcola()
        Return s
    End Function

    ''' <summary>A new Solver fed with a mesh the way MdiForm1.ThreadMesh.vb feeds it (one spare row).</summary>
    Private Shared Function Riassegna(nodi As PointF(), el As Integer(,), sei As Boolean) As Solver
        Dim s As New Solver
        s.AssegnaNodi(nodi)
        s.AssegnaElementType(If(sei, 1, 0))
        Dim matr(el.GetLength(0), 7) As Integer
        For i = 0 To el.GetLength(0) - 1
            For j = 0 To 7
                matr(i, j) = If(j >= 3 AndAlso j <= 5 AndAlso Not sei, 0, el(i, j))
            Next
        Next
        s.AssegnaElementi(matr)
        Return s
    End Function

    Private Shared Function Area(nodi As PointF(), el As Integer(,), i As Integer) As Double
        Dim a = nodi(el(i, 0)), b = nodi(el(i, 1)), c = nodi(el(i, 2))
        Return (CDbl(b.X - a.X) * (c.Y - a.Y) - CDbl(c.X - a.X) * (b.Y - a.Y)) / 2
    End Function

    Private Shared Function Dentro(x As Double, y As Double, anello As Integer()) As Boolean
        Dim d = False
        For k = 0 To anello.Length - 1
            Dim p = Punti(anello(k)), q = Punti(anello((k + 1) Mod anello.Length))
            If (p.Y > y) <> (q.Y > y) AndAlso x < p.X + (y - p.Y) / (q.Y - p.Y) * (q.X - p.X) Then d = Not d
        Next
        Return d
    End Function

    ''' <summary>Largest node-number spread inside one element.</summary>
    Private Shared Function Banda(el As Integer(,), nNodi As Integer) As Integer
        Dim b = 0
        For i = 0 To el.GetLength(0) - 1
            Dim riga = i
            Dim ids = Enumerable.Range(0, nNodi).Select(Function(j) el(riga, j)).ToArray()
            b = Math.Max(b, ids.Max() - ids.Min())
        Next
        Return b
    End Function

    ''' <summary>
    ''' Every element counter-clockwise, in a solid region, of that region's material, with its
    ''' centroid inside the region and outside the hole; areas add up to each region's area; 6-node
    ''' midside nodes at the middle of their sides; LSB the 2-dof half band of the numbering.
    ''' </summary>
    Private Shared Sub Controlla(s As Solver, sei As Boolean, aree As Double())
        Dim nodi = s.GetNodes(), el = s.GetElements()
        Dim somma(2) As Double
        For i = 0 To el.GetLength(0) - 1
            Dim r = el(i, 7), a = Area(nodi, el, i)
            Assert.True(a > 0)
            Assert.False(Buchi(r))
            Assert.Equal(Materiali(r), el(i, 6))
            Dim gx = (CDbl(nodi(el(i, 0)).X) + nodi(el(i, 1)).X + nodi(el(i, 2)).X) / 3
            Dim gy = (CDbl(nodi(el(i, 0)).Y) + nodi(el(i, 1)).Y + nodi(el(i, 2)).Y) / 3
            Assert.True(Dentro(gx, gy, Anelli(r)))
            Assert.False(Dentro(gx, gy, Anelli(1)))
            somma(r) += a
            If sei Then
                For k = 0 To 2
                    Dim p = nodi(el(i, k)), q = nodi(el(i, (k + 1) Mod 3)), m = nodi(el(i, k + 3))
                    Assert.Equal((p.X + q.X) / 2, m.X, 0.0001)
                    Assert.Equal((p.Y + q.Y) / 2, m.Y, 0.0001)
                Next
            End If
        Next
        For r = 0 To 2
            Assert.Equal(aree(r), somma(r), 2)
        Next
        Assert.Equal(2 * (Banda(el, If(sei, 6, 3)) + 1), s.GetLSB())
    End Sub

    ''' <summary>The uniform mesh type differs only by its fineness factor: its mesh is checked under ToHigherOrder.</summary>
    <Theory>
    <InlineData(Solver.ElementTypes.Triangolo3Nodi, 4000)>
    <InlineData(Solver.ElementTypes.Triangolo6Nodi, 300)>
    Public Sub Calcola_MeshaLeRegioniSenzaIlBuco(elem As Solver.ElementTypes, n As Integer)
        Dim s = Genera(Solver.TipiMesh.Graduato, elem, n)
        Assert.InRange(s.GetElements().GetLength(0), n \ 2, 2 * n)
        Controlla(s, elem = Solver.ElementTypes.Triangolo6Nodi, {96, 0, 60})
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub Refine_DivideOgniTriangoloInQuattro(sei As Boolean)
        Dim m = Genera(Solver.TipiMesh.Graduato, If(sei, Solver.ElementTypes.Triangolo6Nodi, Solver.ElementTypes.Triangolo3Nodi))
        Dim el = m.GetElements()
        Dim s = Riassegna(m.GetNodes(), el, sei)
        s.Refine()
        Assert.Equal(4 * el.GetLength(0), s.GetElements().GetLength(0))
        Controlla(s, sei, {96, 0, 60})
    End Sub

    <Fact>
    Public Sub ToHigherOrder_UnNodoInPiuPerLato()
        Dim m = Genera(Solver.TipiMesh.Uniforme, Solver.ElementTypes.Triangolo3Nodi)
        Dim el = m.GetElements(), nodi = m.GetNodes()
        Dim lati As New HashSet(Of Long)
        For i = 0 To el.GetLength(0) - 1
            For k = 0 To 2
                lati.Add(CLng(Math.Min(el(i, k), el(i, (k + 1) Mod 3))) << 32 Or Math.Max(el(i, k), el(i, (k + 1) Mod 3)))
            Next
        Next
        Dim s = Riassegna(nodi, el, False)
        s.ToHigherOrder()
        Assert.Equal(nodi.Length + lati.Count, s.GetNodes().Length)
        Controlla(s, True, {96, 0, 60})
    End Sub

    ''' <summary>
    ''' Region 2 is erased from a mesh whose node numbers were shuffled: its elements and the nodes
    ''' only they used go, and the renumbered band is no wider than the shuffled one.
    ''' </summary>
    <Fact>
    Public Sub EraseElements_TogliElementiENodiERinumera()
        Dim m = Genera(Solver.TipiMesh.Graduato, Solver.ElementTypes.Triangolo3Nodi)
        Dim nodi = m.GetNodes(), el = m.GetElements()
        Dim rnd As New Random(7)
        Dim ordine = Enumerable.Range(0, nodi.Length).OrderBy(Function(k) rnd.Next()).ToArray()
        Dim nuovo(nodi.Length - 1) As Integer
        For k = 0 To ordine.Length - 1
            nuovo(ordine(k)) = k
        Next
        Dim nodiMisti = ordine.Select(Function(k) nodi(k)).ToArray()
        Dim elMisti = CType(el.Clone(), Integer(,))
        Dim togli As New List(Of Integer) From {0}
        Dim restano As New List(Of Integer)
        For i = 0 To el.GetLength(0) - 1
            For k = 0 To 2
                elMisti(i, k) = nuovo(el(i, k))
            Next
            If el(i, 7) = 2 Then togli.Add(i + 1) Else restano.Add(i)
        Next
        Dim bandaMista = restano.Max(Function(i) Enumerable.Range(0, 3).Max(Function(k) elMisti(i, k)) - Enumerable.Range(0, 3).Min(Function(k) elMisti(i, k)))
        Dim s = Riassegna(nodiMisti, elMisti, False)
        s.EraseElements(togli)
        Dim dopo = s.GetElements()
        Assert.Equal(restano.Count, dopo.GetLength(0))
        Assert.Equal(Enumerable.Range(0, s.GetNodes().Length), Enumerable.Range(0, dopo.GetLength(0)).SelectMany(Function(i) {dopo(i, 0), dopo(i, 1), dopo(i, 2)}).Distinct().OrderBy(Function(k) k))
        Assert.InRange(Banda(dopo, 3), 1, bandaMista)
        Controlla(s, False, {96, 0, 0})
    End Sub
End Class
