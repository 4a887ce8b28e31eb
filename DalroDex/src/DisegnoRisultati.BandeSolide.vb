Partial Public Class DisegnoRisultati

    ''' <summary>
    ''' Filled contours, the sibling of DELLIV_Lines: each element of the current stage (a
    ''' quadrilateral split along its 2-4 diagonal, as there) is cut into the bands between
    ''' consecutive levels, and DrawNetwork fills each piece with its band's colour. DELLIV_Lines
    ''' then draws the level lines, their labels, the mesh and the perimeter over the fill.
    ''' </summary>
    Public Sub DELLIV_Solid(ByRef ZD() As Double,
                            ByRef ZLin() As LineLevell_Type,
                            ByRef FactorScalaR As Double,
                            Optional ByRef Msg As String = "",
                            Optional DrawMesh As Boolean = False,
                            Optional DrawPerimeter As Boolean = False,
                            Optional ByRef fStop As Boolean = False)
        Dim regioniFase As New List(Of Integer)
        For j = 1 To UBound(G_StageConstruction)
            If testoFase = df.sf(60126) & j Then
                For r = 1 To NoRegions
                    If G_StageConstruction(j).Region(r) = df.sf(61104) Then regioniFase.Add(r)
                Next
            End If
        Next
        Dim triangoli = If(ElementType = 1 Or ElementType = 2, {New Integer() {1, 2, 3}}, {New Integer() {1, 2, 4}, New Integer() {4, 2, 3}})
        For e = 1 To NrElemente
            Dim elemento = G_Elements(e)
            If Not regioniFase.Contains(elemento.RegionType) Then Continue For
            For Each t In triangoli
                For l = 1 To UBound(ZLin) - 1
                    Dim pezzo = TagliaBanda((From k In t Select elemento.Nodes(k)).ToArray, ZD, ZLin(l).dLinVal, ZLin(l + 1).dLinVal)
                    If pezzo.Count < 3 Then Continue For
                    Dim xv(pezzo.Count), yv(pezzo.Count), zv(pezzo.Count) As Double
                    For k = 1 To pezzo.Count
                        xv(k) = pezzo(k - 1)(0) : yv(k) = pezzo(k - 1)(1) : zv(k) = pezzo(k - 1)(2)
                    Next
                    DrawNetwork(xv, yv, zv, ZLin, CSng(FactorScalaR))
                Next
            Next
        Next
        DELLIV_Lines(ZD, ZLin, FactorScalaR, Msg, DrawMesh, DrawPerimeter, fStop)
    End Sub

    ''' <summary>The part of triangle (nodes, value ZD) whose value lies in [da, a], as {x, y, z} vertices in order.</summary>
    Private Function TagliaBanda(nodi As Integer(), ZD() As Double, da As Double, a As Double) As List(Of Double())
        Dim poli = (From n In nodi Select New Double() {G_Nodes(n).x, G_Nodes(n).Y, ZD(n)}).ToList
        For lato = 0 To 1
            Dim limite = If(lato = 0, da, a), segno = If(lato = 0, 1, -1)
            Dim dentro As New List(Of Double())
            For i = 0 To poli.Count - 1
                Dim p = poli(i), q = poli((i + 1) Mod poli.Count)
                Dim dp = segno * (p(2) - limite), dq = segno * (q(2) - limite)
                If dp >= 0 Then dentro.Add(p)
                If dp * dq < 0 Then
                    Dim f = dp / (dp - dq)
                    dentro.Add({p(0) + f * (q(0) - p(0)), p(1) + f * (q(1) - p(1)), limite})
                End If
            Next
            poli = dentro
        Next
        Return poli
    End Function

End Class
