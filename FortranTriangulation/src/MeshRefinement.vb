''' <summary>
''' Mesh refinement on the shared model data.
''' </summary>
Friend Module MeshRefinement

    ''' <summary>
    ''' Splits every triangle into four at the middles of its sides (the existing midside nodes of a
    ''' 6-node mesh, new ones for a 3-node mesh), keeping material, region and element type, then
    ''' renumbers the nodes as Calcola does.
    ''' </summary>
    Public Sub RefineElements()
        Dim seiNodi As Boolean = (Elements_Type = 2)
        If Not seiNodi Then ElementConversion.ConvertToParabolic()
        Dim figli = {{1, 4, 6}, {4, 2, 5}, {6, 5, 3}, {4, 5, 6}}
        Dim vecchi = ElementiDXF
        ReDim ElementiDXF(4 * UBound(vecchi))
        For e As Integer = 1 To UBound(vecchi)
            For f As Integer = 0 To 3
                With ElementiDXF(4 * e - 3 + f)
                    .Initialize()
                    .Name = 4 * e - 3 + f
                    For k As Integer = 0 To 2
                        .Nodes(k + 1) = vecchi(e).Nodes(figli(f, k))
                    Next k
                    .MaterialType = vecchi(e).MaterialType
                    .RegionType = vecchi(e).RegionType
                End With
            Next f
        Next e
        Elements_Type = 1
        If seiNodi Then ElementConversion.ConvertToParabolic()
        TriangulationIO.RefreshMesh()
        TriangulationIO.RebuildTriangulation()
        TriangulationIO.RefreshMesh()
    End Sub
End Module
