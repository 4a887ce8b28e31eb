''' <summary>
''' Turns the 3-node triangles of ElementiDXF into 6-node ones. Each side gets one midside node,
''' shared by the triangles on that side and appended to ListaVertici: node 4 is the middle of side
''' 1-2, node 5 of side 2-3 and node 6 of side 3-1.
''' </summary>
Friend Module ElementConversion

    Public Sub ConvertToParabolic()
        Dim medi As New Dictionary(Of Long, Integer)
        Dim n As Integer = UBound(ListaVertici)
        ReDim Preserve ListaVertici(n + 3 * UBound(ElementiDXF))
        For e As Integer = 1 To UBound(ElementiDXF)
            With ElementiDXF(e)
                For lato As Integer = 1 To 3
                    Dim a As Integer = .Nodes(lato), b As Integer = .Nodes(lato Mod 3 + 1)
                    Dim chiave As Long = CLng(Math.Min(a, b)) << 32 Or Math.Max(a, b)
                    Dim m As Integer
                    If Not medi.TryGetValue(chiave, m) Then
                        n += 1
                        m = n
                        medi.Add(chiave, m)
                        ListaVertici(m).Name = m
                        ListaVertici(m).X = (ListaVertici(a).X + ListaVertici(b).X) / 2
                        ListaVertici(m).Y = (ListaVertici(a).Y + ListaVertici(b).Y) / 2
                    End If
                    .Nodes(lato + 3) = m
                Next lato
            End With
        Next e
        ReDim Preserve ListaVertici(n)
        Elements_Type = 2
    End Sub
End Module
