''' <summary>
''' Model data shared by Solver and TriangulationIO, all 1-based: the vertices, the elements, the
''' regions as read by the Solver constructor, the element type (1 = 3-node, 2 = 6-node, 3 = 4-node,
''' 4 = 8-node) and the band width found by the last renumbering. One mesh at a time per process.
''' </summary>
Friend Module Module_VariabiliPubbliche

    Public Structure VertexRecord
        Dim Name As Integer
        Dim X As Double
        Dim Y As Double
    End Structure

    Public Structure RegionRecord
        Dim Name As Integer
        ''' <summary>Comma list of the 1-based vertex names of the ring.</summary>
        Dim Description As String
        ''' <summary>Tmp2004 for a hole, Tmp2001 for a solid region.</summary>
        Dim LayerProp As String
        Dim MaterialType As Integer
    End Structure

    Public Structure ElementRecord
        Dim Name As Integer
        Dim Nodes() As Integer
        Dim MaterialType As Integer
        Dim RegionType As Integer

        Public Sub Initialize()
            ReDim Nodes(8)
        End Sub
    End Structure

    Public ListaVertici() As VertexRecord
    Public ElementiDXF() As ElementRecord
    Public Material() As RegionRecord
    Public Elements_Type As Integer
    Public LSB As Integer

    ' Hidden strings: opaque placeholder tokens, one per id.
    Public Const Tmp2001 As String = ChrW(&HE7D1)
    Public Const Tmp2002 As String = ChrW(&HE7D2)
    Public Const Tmp2004 As String = ChrW(&HE7D4)
    Public Const Tmp8002 As String = ChrW(&HEF42)
End Module
