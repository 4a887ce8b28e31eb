' Turns a set of polygonal regions into a triangle mesh, and later loads, exports, refines and
' prunes that mesh. The parameterised constructor checks the regions and stores them as Material
' records and as outlines in DXFREGION. It works out which outline encloses which, turns every
' ring counterclockwise and flags edges shared by two regions. Calcola then hands these arrays to
' the triangulator and copies the result into the ListaVertici and ElementiDXF records. The other
' public members read or rewrite those same records directly, shifting between 0-based arrays and
' 1-based records, so Calcola needs the parameterised constructor to have run first.
Imports System.Drawing

Partial Public Class Solver
    ''' <summary>
    ''' The triangulator instance, used only by Calcola.
    ''' </summary>
    Private fMain As New Triangulator
    ''' <summary>
    ''' This constant and the others down to PowerOfBasisFunction are passed unchanged as fixed
    ''' arguments to fMain.Triangulate in Calcola.
    ''' </summary>
    Private Const FatalError As Double = 0.0000000001
    Private Const AssumedTemperatureForResistance As Double = 30
    Private Const AvgTemperature As Double = 20
    Private Const AvgHeatConvectionCoeff As Double = 0.3
    Private Const DefaultNumElements As Integer = 10
    Private Const PowerOfBasisFunction As Integer = 2
    Private NumNodes As Integer
    ''' <summary>
    ''' Row 1 holds X and row 2 holds Y, and the column is the 1-based node number, so row 0 and
    ''' column 0 stay unused. Calcola trims the array to NumNodes after triangulation.
    ''' </summary>
    Private Coordinate(2, 30000) As Double
    Private FinenessFactor As Double
    Private NumElements As Integer
    Private NumRegions As Integer
    Private RegionNumNodes() As Integer
    ''' <summary>
    ''' Filled from FindStartingLine's enclosing-outline codes, one per region, and passed to the
    ''' triangulator.
    ''' </summary>
    Private RegionNumElements() As Integer
    ''' <summary>
    ''' Every region's ring is concatenated here in region order, without the closing repeat. A node
    ''' number is stored negated when the ring edge that starts at it is shared with another region.
    ''' </summary>
    Private TMPNodes() As Integer
    Private NumTriangles As Integer
    ''' <summary>
    ''' Rows 1 to 3 hold the corner nodes of each triangle, and the column is the triangle number,
    ''' as filled by Triangulate.
    ''' </summary>
    Private ElementNodes(3, 30000) As Integer
    ''' <summary>
    ''' RegionFirstNodes(k) is the first triangle of output region k, and RegionOrder(k) is the
    ''' input region number it maps to. Calcola treats each output region's triangles as one
    ''' contiguous run.
    ''' </summary>
    Private RegionFirstNodes(1000) As Integer
    Private RegionOrder(1000) As Integer
    Private NumRegionsOut As Integer
    ''' <summary>
    ''' Only entry 0 is used; its PolyLines hold one outline per region at index region number minus
    ''' 1.
    ''' </summary>
    Private DXFREGION() As CadBlock
    ''' <summary>
    ''' TMPColl and Z are scratch state shared by TestIncluded and CheckPoint.
    ''' </summary>
    Private TMPColl As Collection
    Private Z As CoordinatePoint
    Private RegionsColl() As RegionBoundary
    ''' <summary>
    ''' NodeIndices spans 0 to MAX_NODES, with slot 0 unused and one slot taken by the closing
    ''' repeat, so a ring holds at most 999 distinct nodes.
    ''' </summary>
    Private Const MAX_NODES As Short = 1000

    Public Structure CADLayer
        Dim Id As Short
        Dim Name As String
        Dim color As Integer
        Dim width As Short
        Dim Style As Short
        Dim Mode As Short
        Dim FontName As String
        Dim Frozen As Boolean
        Dim Locked As Boolean
        Dim Hidden As Boolean
    End Structure

    Public Structure CadPoint
        Dim X As Double
        Dim Y As Double
        Dim Layer As CADLayer
    End Structure

    Public Structure CadLine
        Dim Start2 As CadPoint
        Dim [End] As CadPoint
        Dim Layer As CADLayer
    End Structure

    Public Structure CadEllipse
        Dim Focus1 As CadPoint
        Dim Focus2 As CadPoint
        Dim Center2 As CadPoint
        Dim Angle1 As Single
        Dim Angle2 As Single
        Dim NumPoints As Short
        Dim Layer As CADLayer
        Dim Index As String
    End Structure

    Public Structure CadArc
        Dim Center As CadPoint
        Dim radius As Single
        Dim Angle1 As Single
        Dim Angle2 As Single
        Dim NumPoints As Short
        Dim Layer As CADLayer
        Dim Index As String
    End Structure

    Public Structure CadPolyLine
        Dim Vertex() As CadPoint
        Dim Layer As CADLayer
        Dim Index As String
    End Structure

    Public Structure CadText
        Dim Start As CadPoint
        Dim Size As Single
        Dim Angle As Single
        Dim text As String
        Dim Length As Single
        Dim Layer As CADLayer
    End Structure

    Public Structure CadInsert
        Dim Name As String
        Dim ScaleX As Single
        Dim ScaleY As Single
        Dim Angle As Single
        Dim Base As CadPoint
        Dim Layer As CADLayer
    End Structure

    Public Structure CadSpline
        Dim Vertex() As CadPoint
        Dim Layer As CADLayer
    End Structure

    Public Structure CadFace
        <VBFixedArray(2)> Dim Vertex() As CadPoint
        Dim Layer As CADLayer

        Public Sub Initialize()
            ReDim Vertex(2)
        End Sub
    End Structure

    Private Class CoordinatePoint
        Public X As Double
        Public Y2 As Double
        Public Index2 As Integer
    End Class

    ''' <summary>
    ''' NodeIndices(1..NodeCount) is a closed ring whose last entry repeats the first. The
    ''' constructor calls Initialize on each entry, because the VBFixedArray attribute alone
    ''' allocates nothing.
    ''' </summary>
    Private Structure RegionBoundary
        Dim NodeCount As Short
        <VBFixedArray(MAX_NODES)> Dim NodeIndices() As Short

        Public Sub Initialize()
            ReDim NodeIndices(MAX_NODES)
        End Sub
    End Structure

    Public Enum ElementTypes As Integer
        Triangolo3Nodi = 0
        Triangolo6Nodi = 1
    End Enum

    Public Enum TipiMesh As Integer
        Graduato = 0
        Uniforme = 1
    End Enum

    Private Structure CadBlock
        Dim Name2 As String
        Dim Points() As CadPoint
        Dim Lines() As CadLine
        Dim Arcs() As CadArc
        Dim Ellipses() As CadEllipse
        Dim Splines() As CadSpline
        Dim PolyLines() As CadPolyLine
        Dim Texts() As CadText
        Dim Inserts() As CadInsert
        Dim Faces() As CadFace
    End Structure

    ''' <summary>
    ''' Passed ends True only when every vertex of outline PolT lies inside outline PolS according
    ''' to CheckPoint. The loop stops at the first vertex found outside. TMPColl and Z are
    ''' overwritten on each call.
    ''' </summary>
    Public Sub TestIncluded(ByRef PolS As Short, ByRef PolT As Short, ByRef Passed As Boolean)
        Dim j As Short
        Dim Vertices As Short
        Dim k As Short
        Dim TmpPoint As CoordinatePoint
        TMPColl = New Collection
        ' The outline's closing vertex is included as well. The zero-length edge it forms never
        ' straddles a point's Y, so it adds no crossing in CheckPoint.
        For j = 0 To UBound(DXFREGION(0).PolyLines(PolS).Vertex)
            Z = New CoordinatePoint
            Z.X = DXFREGION(0).PolyLines(PolS).Vertex(j).X
            Z.Y2 = DXFREGION(0).PolyLines(PolS).Vertex(j).Y
            TMPColl.Add(Z)
        Next j
        Passed = False
        Vertices = UBound(DXFREGION(0).PolyLines(PolT).Vertex)
        For k = 0 To Vertices
            TmpPoint = New CoordinatePoint
            TmpPoint.X = DXFREGION(0).PolyLines(PolT).Vertex(k).X
            TmpPoint.Y2 = DXFREGION(0).PolyLines(PolT).Vertex(k).Y
            If CheckPoint(TMPColl, TmpPoint) Then
                Passed = True
            Else
                Passed = False
                Exit For
            End If
        Next k
        Z = New CoordinatePoint
        TmpPoint = New CoordinatePoint
    End Sub

    ''' <summary>
    ''' Punti and Regioni are 1-based. Points are copied into the 0-based DXFREGION(0).Points. Each
    ''' region with a description becomes PolyLines(i - 1), whose Index carries LayerProp, so
    ''' FindStartingLine can tell holes apart. Vertex positions are found by a linear search
    ''' matching Punti(k).Name against the node numbers.
    ''' </summary>
    Private Sub ConvertDxftoCrashShape(ByRef Punti() As Module_VariabiliPubbliche.VertexRecord, ByRef Regioni() As Module_VariabiliPubbliche.RegionRecord)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim Nodi() As Short
        Dim Found As Integer
        Dim Last As Integer
        ' Shifted down one place, because Punti(0) holds no point.
        Dim Tmp(UBound(Punti) - 1) As CadPoint
        ReDim DXFREGION(0)
        DXFREGION(0).Points = New CadPoint(UBound(Punti) - 1) {}
        For i = 0 To UBound(Punti) - 1
            Tmp(i).X = Punti(i + 1).X
            Tmp(i).Y = Punti(i + 1).Y
            Tmp(i).Layer.width = 1
            Tmp(i).Layer.color = ColorTranslator.ToOle(Color.Blue)
            DXFREGION(0).Points(i) = Tmp(i)
        Next i
        For i = 1 To UBound(Regioni)
            ' A region with an empty description gets no outline.
            If Len(Regioni(i).Description) > 0 Then
                ExplodeString(Regioni(i).Description, Nodi)
                ReDim Preserve DXFREGION(0).PolyLines(i - 1)
                DXFREGION(0).PolyLines(i - 1).Layer.width = 1
                DXFREGION(0).PolyLines(i - 1).Layer.color = ColorTranslator.ToOle(Color.Blue)
                DXFREGION(0).PolyLines(i - 1).Index = Regioni(i).LayerProp
                ' One slot per node plus a final closing slot at UBound(Nodi).
                ReDim Preserve DXFREGION(0).PolyLines(i - 1).Vertex(UBound(Nodi))
                For j = 0 To UBound(Nodi) - 1
                    Last = -1
                    For k = 1 To UBound(Punti)
                        If Punti(k).Name = Nodi(j + 1) Then
                            Found = k
                            If Last = -1 Then Last = k
                            Exit For
                        End If
                    Next k
                    DXFREGION(0).PolyLines(i - 1).Vertex(j).X = Punti(Found).X
                    DXFREGION(0).PolyLines(i - 1).Vertex(j).Y = Punti(Found).Y
                Next j
                DXFREGION(0).PolyLines(i - 1).Vertex(UBound(Nodi)).X = Punti(Last).X
                DXFREGION(0).PolyLines(i - 1).Vertex(UBound(Nodi)).Y = Punti(Last).Y
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Builds no regions; AssegnaNodi and AssegnaElementi can then load an existing mesh into the
    ''' shared records.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' vertici is 0-based, and each region lists 0-based vertex indices in indexNodes. The
    ''' constructor throws with Tmp2002 when there are no regions, when a region has fewer than two
    ''' nodes, or when a region's area is zero.
    ''' </summary>
    Public Sub New(ByVal vertici() As PointF, ByVal regioni() As Region, ByVal tipoMesh As TipiMesh, ByVal gradationFactor As Double, ByVal nApprossElementi As Integer, ByVal elemType As ElementTypes)
        Dim Vero As Integer
        Dim TMPArea As Double
        Dim Ordine() As Short
        Dim TMP_X() As Double
        Dim TMP_Y() As Double
        Dim TMPCol() As Short
        Dim TMPInv() As Integer
        ReDim Material(regioni.Count)
        Dim j As Integer
        For j = 1 To regioni.Count
            With regioni(j - 1)
                ' Material is 1-based, and Description stores the node numbers shifted to 1-based,
                ' e.g. indexNodes {0,3,5} gives "1,4,6".
                Material(j).Name = j
                Dim lastLayer As String = ""
                For i As Integer = 0 To .indexNodes.Count - 1
                    lastLayer &= (.indexNodes(i) + 1).ToString
                    If i < .indexNodes.Count - 1 Then lastLayer &= ","
                Next i
                Material(j).Description = lastLayer
                ' LayerProp marks holes; FindStartingLine compares it with Tmp2004.
                Material(j).LayerProp = If(.isHole, Tmp2004, Tmp2001)
                Material(j).MaterialType = .tipoMateriale + 1
            End With
        Next j

        Dim TmpVertici(vertici.Count) As Module_VariabiliPubbliche.VertexRecord
        For j = 1 To vertici.Count
            With vertici(j - 1)
                ' Name equals the array position, so a later search by name lands on index j.
                TmpVertici(j).Name = j
                TmpVertici(j).X = .X
                TmpVertici(j).Y = .Y
            End With
        Next j

        For i As Integer = 1 To UBound(Material)
            Dim Tmp() As String = Split(Trim(Material(i).Description), ",")
            ' A ring listed closed loses its final copy, e.g. "1,4,6,1" becomes "1,4,6". The ring
            ' is closed again later at NodeCount + 1.
            If Tmp(0) = Tmp(UBound(Tmp)) Then
                Material(i).Description = ""
                For j = 0 To UBound(Tmp) - 1
                    Material(i).Description &= Tmp(j) & ","
                Next j
                Material(i).Description = Left(Material(i).Description, Len(Material(i).Description) - 1)
            End If
        Next i
        If UBound(Material) = 0 Then
            Throw New Exception(Tmp2002)
        End If

        ' Must come before FindStartingLine, which reads the outlines built here.
        ConvertDxftoCrashShape(TmpVertici, Material)

        NumNodes = vertici.Count
        For i As Integer = 1 To NumNodes
            Coordinate(1, i) = vertici(i - 1).X
            Coordinate(2, i) = vertici(i - 1).Y
        Next i
        ' A uniform mesh forces a fineness of 1; a graded mesh takes the caller's factor.
        Select Case tipoMesh
            Case TipiMesh.Graduato
                FinenessFactor = gradationFactor
            Case TipiMesh.Uniforme
                FinenessFactor = 1.0#
        End Select
        ' Elements_Type 1 means 3-node triangles and 2 means 6-node triangles. Calcola, Refine,
        ' ToHigherOrder and EraseElements branch on it.
        If elemType = ElementTypes.Triangolo3Nodi Then
            Elements_Type = 1
        Else
            Elements_Type = 2
        End If
        NumElements = nApprossElementi
        NumRegions = regioni.Count
        ReDim RegionsColl(NumRegions)
        ReDim RegionNumElements(NumRegions)
        ReDim RegionNumNodes(NumRegions)
        For i As Integer = 1 To NumRegions
            RegionsColl(i).Initialize()
        Next i
        Dim TMPNodi(UBound(Material)) As Short
        FindStartingLine(Material, TMPNodi)
        For i As Integer = 1 To UBound(Material)
            ExplodeString(Material(i).Description, TMPCol)
            ' A region with fewer than two nodes is rejected here. A two-node region passes this
            ' check, but its area comes out zero below.
            If UBound(TMPCol) < 2 Then
                Throw New Exception(Tmp2002)
            End If
            RegionNumNodes(i) = UBound(TMPCol)
            RegionNumElements(i) = TMPNodi(i)
            RegionsColl(i).NodeCount = RegionNumNodes(i)
            ReDim Ordine(RegionsColl(i).NodeCount)
            ReDim TMP_X(RegionsColl(i).NodeCount)
            ReDim TMP_Y(RegionsColl(i).NodeCount)
            For j = 1 To RegionNumNodes(i)
                For k As Integer = 1 To UBound(TmpVertici)
                    If TmpVertici(k).Name = TMPCol(j) Then
                        Vero = k
                        Exit For
                    End If
                Next k
                RegionsColl(i).NodeIndices(j) = Vero
                Ordine(j) = j
                TMP_X(j) = TmpVertici(RegionsColl(i).NodeIndices(j)).X
                TMP_Y(j) = TmpVertici(RegionsColl(i).NodeIndices(j)).Y
            Next j
            ' Closes the ring by repeating the first node at position n + 1, so AreaPoligono
            ' receives n + 1 as its count.
            RegionsColl(i).NodeCount = RegionNumNodes(i) + 1
            RegionsColl(i).NodeIndices(RegionNumNodes(i) + 1) = RegionsColl(i).NodeIndices(1)
            ' Ordine is the identity order, and a positive area means counterclockwise. The unit
            ' square (0,0),(1,0),(1,1),(0,1) gives 1.
            TMPArea = AreaPoligono(TMP_X, TMP_Y, RegionsColl(i).NodeCount, Ordine)
            ' A clockwise ring is rewritten in reverse and closed again, so every stored ring runs
            ' counterclockwise.
            If TMPArea < 0 Then
                ReDim TMPInv(UBound(RegionsColl(i).NodeIndices))
                For k As Integer = 1 To RegionNumNodes(i)
                    TMPInv(k) = RegionsColl(i).NodeIndices(k)
                Next k
                Dim Pos As Short = 1
                For k As Integer = RegionNumNodes(i) To 1 Step -1
                    RegionsColl(i).NodeIndices(Pos) = TMPInv(k)
                    Pos += 1
                Next k
                RegionsColl(i).NodeCount = RegionNumNodes(i) + 1
                RegionsColl(i).NodeIndices(RegionNumNodes(i) + 1) = RegionsColl(i).NodeIndices(1)
            End If
            ' Collinear or two-node rings give zero and are rejected. Reversing a ring only flips
            ' the sign, so this check is unaffected.
            If TMPArea = 0 Then
                Throw New Exception(Tmp2002)
            End If
        Next i

        Dim TMPNumNodes As Integer = 0
        For i As Integer = 1 To NumRegions
            TMPNumNodes += RegionNumNodes(i)
        Next i

        ReDim TMPNodes(TMPNumNodes)

        ' TMPREG(K, node) = 1 marks ring membership. BubbleSortREGION then sets -1 where the edge
        ' starting at that node is shared.
        Dim TMPREG(NumRegions, NumNodes) As Short
        For K As Integer = 1 To NumRegions
            For M As Integer = 1 To RegionsColl(K).NodeCount - 1
                TMPREG(K, RegionsColl(K).NodeIndices(M)) = 1
            Next M
        Next K

        Call BubbleSortREGION(NumRegions, TMPREG)

        Dim RegionNodes As Integer = 0

        For K As Integer = 1 To NumRegions
            For I As Integer = 1 To RegionsColl(K).NodeCount - 1
                RegionNodes += 1
                ' The product gives the node number, or its negative for a shared edge start.
                TMPNodes(RegionNodes) = RegionsColl(K).NodeIndices(I) * TMPREG(K, RegionsColl(K).NodeIndices(I))
            Next I
        Next K

        For K As Integer = 1 To NumNodes
            Coordinate(1, K) = TmpVertici(K).X
            Coordinate(2, K) = TmpVertici(K).Y
        Next K


    End Sub
    ''' <summary>
    ''' Needs the parameterised constructor to have filled the region arrays. The counts Triangulate
    ''' leaves in NumNodes, NumTriangles and NumRegionsOut size every array trimmed below.
    ''' </summary>
    Public Sub Calcola()
        fMain.Triangulate(NumNodes, Coordinate, NumTriangles, ElementNodes, FatalError, AssumedTemperatureForResistance, AvgTemperature, FinenessFactor, AvgHeatConvectionCoeff, DefaultNumElements, NumElements, NumRegions, RegionNumNodes, RegionNumElements, TMPNodes, PowerOfBasisFunction, RegionFirstNodes, RegionOrder, NumRegionsOut)
        ReDim Preserve RegionFirstNodes(NumRegionsOut)
        ReDim Preserve RegionOrder(NumRegionsOut)
        ReDim Preserve Coordinate(2, NumNodes)
        ReDim Preserve ElementNodes(3, NumTriangles)
        ReDim Preserve ListaVertici(NumNodes)
        Dim K As Integer
        For K = 1 To NumNodes
            ListaVertici(K).Name = K
            ListaVertici(K).X = Coordinate(1, K)
            ListaVertici(K).Y = Coordinate(2, K)
        Next K

        ReDim Preserve ElementiDXF(NumTriangles)
        Dim K1 As Integer
        Dim K2 As Integer
        ' With first triangles 1, 41 and 97 and 120 triangles in all, region 1 owns triangles 1 to
        ' 40 and region 2 owns 41 to 96. The loop after this one gives 97 to 120 to the last
        ' region.
        For K1 = 1 To NumRegionsOut - 1
            For K2 = RegionFirstNodes(K1) To (RegionFirstNodes(K1 + 1) - 1)
                ' Nodes is allocated only when missing, so records from an earlier mesh are
                ' reused.
                If ElementiDXF(K2).Nodes Is Nothing Then ElementiDXF(K2).Initialize()
                ElementiDXF(K2).Name = K2
                ElementiDXF(K2).Nodes(1) = ElementNodes(1, K2)
                ElementiDXF(K2).Nodes(2) = ElementNodes(2, K2)
                ElementiDXF(K2).Nodes(3) = ElementNodes(3, K2)
                ElementiDXF(K2).RegionType = RegionOrder(K1)
                ElementiDXF(K2).MaterialType = Material(RegionOrder(K1)).MaterialType
            Next K2
        Next K1
        For K2 = RegionFirstNodes(NumRegionsOut) To NumTriangles
            If ElementiDXF(K2).Nodes Is Nothing Then ElementiDXF(K2).Initialize()
            ElementiDXF(K2).Name = K2
            ElementiDXF(K2).Nodes(1) = ElementNodes(1, K2)
            ElementiDXF(K2).Nodes(2) = ElementNodes(2, K2)
            ElementiDXF(K2).Nodes(3) = ElementNodes(3, K2)
            ElementiDXF(K2).RegionType = RegionOrder(NumRegionsOut)
            ElementiDXF(K2).MaterialType = Material(RegionOrder(NumRegionsOut)).MaterialType
        Next K2
        ' The conversion runs on the finished linear mesh. Refresh, rebuild and refresh then
        ' follow for both element types.
        If Elements_Type = 2 Then
            ElementConversion.ConvertToParabolic()
            TriangulationIO.RefreshMesh()
        End If
        TriangulationIO.RefreshMesh()
        TriangulationIO.RebuildTriangulation()
        TriangulationIO.RefreshMesh()

    End Sub
    ''' <summary>
    ''' Replaces all vertex records. Position i - 1 of the input becomes node i, whose Name is i.
    ''' </summary>
    Public Sub AssegnaNodi(ByVal vertici() As PointF)
        ReDim ListaVertici(vertici.Count)
        For i As Integer = 1 To vertici.Count
            With vertici(i - 1)
                ListaVertici(i).Name = i
                ListaVertici(i).X = .X
                ListaVertici(i).Y = .Y
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Each row holds six node indices in columns 0 to 5, the material in column 6 and the region
    ''' in column 7, all 0-based. Each is stored plus 1 in ElementiDXF(i + 1), so every row needs
    ''' eight columns.
    ''' </summary>
    Public Sub AssegnaElementi(ByVal elementi(,) As Integer)
        ReDim ElementiDXF(elementi.GetLength(0) - 1)
        For i As Integer = 0 To UBound(ElementiDXF) - 1
            With ElementiDXF(i + 1)
                .Initialize()
                .Nodes(1) = elementi(i, 0) + 1
                .Nodes(2) = elementi(i, 1) + 1
                .Nodes(3) = elementi(i, 2) + 1
                .Nodes(4) = elementi(i, 3) + 1
                .Nodes(5) = elementi(i, 4) + 1
                .Nodes(6) = elementi(i, 5) + 1
                .MaterialType = elementi(i, 6) + 1
                .RegionType = elementi(i, 7) + 1
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Types 1 and 2 both call RefineElements and type 3 throws. Type 4 or any other value does
    ''' nothing.
    ''' </summary>
    Public Sub Refine()
        Select Case Elements_Type
            Case 1
                MeshRefinement.RefineElements()
            Case 2
                MeshRefinement.RefineElements()
            Case 3
                Throw New NotImplementedException()
            Case 4
        End Select
    End Sub
    ''' <summary>
    ''' Mirrors AssegnaElementi by subtracting 1 from each value. All six node slots are exported
    ''' whatever Elements_Type is.
    ''' </summary>
    Public Function GetElements() As Integer(,)
        Dim ELems(UBound(ElementiDXF) - 1, 7) As Integer
        For i As Integer = 0 To UBound(ElementiDXF) - 1
            With ElementiDXF(i + 1)
                ELems(i, 0) = .Nodes(1) - 1
                ELems(i, 1) = .Nodes(2) - 1
                ELems(i, 2) = .Nodes(3) - 1
                ELems(i, 3) = .Nodes(4) - 1
                ELems(i, 4) = .Nodes(5) - 1
                ELems(i, 5) = .Nodes(6) - 1
                ELems(i, 6) = .MaterialType - 1
                ELems(i, 7) = .RegionType - 1
            End With
        Next i
        Return ELems
    End Function

    ''' <summary>
    ''' Nodes 0-based, the inverse of AssegnaNodi.
    ''' </summary>
    Public Function GetNodes() As PointF()
        Dim Nodi(UBound(ListaVertici) - 1) As PointF
        For i As Integer = 1 To UBound(ListaVertici)
            Nodi(i - 1) = New PointF(ListaVertici(i).X, ListaVertici(i).Y)
        Next i
        Return Nodi
    End Function

    ''' <summary>
    ''' Returns LSB as it stands; nothing in this class sets it.
    ''' </summary>
    Public Function GetLSB() As Integer
        Return LSB
    End Function


    ''' <summary>
    ''' For each outline s, finds an outline i that encloses it and records the result in b(s + 1).
    ''' An enclosed outline is stored as the positive number i + 1 when s is a hole and as -(i + 1)
    ''' otherwise. A zero means no outline encloses s. Any outline found inside a hole raises
    ''' Tmp8002.
    ''' </summary>
    Private Sub FindStartingLine(ByRef Regioni() As Module_VariabiliPubbliche.RegionRecord, ByRef b() As Short)
        Dim i As Short
        Dim s As Short
        Dim r As Short
        Dim Passed As Boolean
        For s = 0 To CShort(UBound(DXFREGION(0).PolyLines))
            For i = 0 To CShort(UBound(DXFREGION(0).PolyLines))
                If i = s Then Continue For
                TestIncluded(i, s, Passed)
                If Passed Then
                    If Regioni(i + 1).LayerProp = Tmp2004 Then
                        Throw New Exception(Tmp8002)
                    End If
                    ' When s already has an enclosing outline r, i is skipped if r lies inside i,
                    ' because r is the tighter fit.
                    If b(s + 1) <> 0 Then
                        r = CShort(Math.Abs(b(s + 1)) - 1)
                        TestIncluded(i, r, Passed)
                        If Passed Then Continue For
                    End If
                    ' Example: hole region 2 inside region 1 gives b(2) = 1, and solid region 3
                    ' inside region 1 gives b(3) = -1.
                    If Regioni(s + 1).LayerProp = Tmp2004 Then
                        b(s + 1) = CType(i + 1, Short)
                    Else
                        b(s + 1) = CType(-(i + 1), Short)
                    End If
                End If
            Next i
        Next s
    End Sub

    ''' <summary>
    ''' Parses comma-separated numbers into Rezult from index 1, leaving index 0 unused. "3,7,9"
    ''' gives Rezult(1..3) = 3, 7, 9 with UBound 3.
    ''' </summary>
    Public Sub ExplodeString(ByRef Sir As String, ByRef Rezult() As Short)
        Dim i As Short
        Dim Dim_Sir As Short
        Dim Cnt As Short
        Dim c As String
        Dim Rezulat As String = ""
        Dim_Sir = Len(Sir)
        Cnt = 0
        For i = 1 To Dim_Sir
            c = Mid(Sir, i, 1)
            If c <> "," Then
                Rezulat = Rezulat & c
            Else
                Cnt = CType(Cnt + 1, Short)
                ReDim Preserve Rezult(Cnt)
                ' Int truncates any fraction. An empty token such as in "3,,9" makes CDbl throw.
                Rezult(Cnt) = CType(Int(CDbl(Rezulat)), Short)
                Rezulat = ""
            End If
        Next i
        ' The trailing token is appended only after at least one comma, so a single number with no
        ' comma leaves Rezult unchanged.
        If Rezulat <> "" And Cnt > 0 Then
            ReDim Preserve Rezult(Cnt + 1)
            Rezult(Cnt + 1) = CType(Int(CDbl(Rezulat)), Short)
        End If
    End Sub
    ''' <summary>
    ''' Even-odd ray test: each edge crossing the point's Y to the left of the point toggles Result.
    ''' For the square (0,0),(2,0),(2,2),(0,2) and the point (1,1), only the edge at x = 0
    ''' qualifies, so the result is True.
    ''' </summary>
    Private Function CheckPoint(ByRef Coll As Collection, ByRef Point As CoordinatePoint) As Boolean
        Dim PrevPoint As CoordinatePoint
        Dim Temp As CoordinatePoint
        Dim i As Short
        Dim Vertices As Short
        Dim Result As Boolean
        Result = False
        Vertices = CType(Coll.Count, Short)
        For i = 1 To Vertices
            PrevPoint = CType(Coll(i), CoordinatePoint)
            Temp = CType(Coll(IIf((i + 1) > Coll.Count, 1, i + 1)), CoordinatePoint)
            ' One endpoint lies strictly below and the other at or above. Horizontal edges never
            ' qualify, so the division below never has a zero denominator.
            If ((PrevPoint.Y2 < Point.Y2) And (Temp.Y2 >= Point.Y2) Or (Temp.Y2 < Point.Y2) And (PrevPoint.Y2 >= Point.Y2)) Then
                If (PrevPoint.X + (Point.Y2 - PrevPoint.Y2) / (Temp.Y2 - PrevPoint.Y2) * (Temp.X - PrevPoint.X) < Point.X) Then
                    Result = Not Result
                End If
            End If
        Next i
        CheckPoint = Result

    End Function
    ''' <summary>
    ''' Trapezoid (shoelace) sum over the edges from Indices(NumVertices - 1) through
    ''' Indices(1..NumVertices - 1). NumVertices counts the closing repeat, and the result is
    ''' positive for counterclockwise rings. Fewer than three returns 0.
    ''' </summary>
    Private Function AreaPoligono(ByRef X() As Double, ByRef Y() As Double, ByRef NumVertices As Short, ByRef Indices() As Short) As Double
        Dim i As Short
        Dim Prev As Short
        Dim TotArea As Double
        Dim Tmp As Double

        TotArea = 0.0#
        If NumVertices < 3 Then
            Tmp = 0.0#
        Else
            Dim Curr As Short = Indices(NumVertices - 1)
            For i = 1 To NumVertices - 1
                Prev = Curr
                Curr = Indices(i)
                TotArea += (X(Curr) - X(Prev)) * (Y(Prev) + Y(Curr))
            Next i

            Tmp = -TotArea / 2.0#
        End If

        AreaPoligono = Tmp

    End Function

    ''' <summary>
    ''' Runs CompareRegions for every ordered pair i ≠ j, so a shared edge is flagged in both
    ''' regions' rows. No reordering takes place.
    ''' </summary>
    Private Sub BubbleSortREGION(ByRef NumReg As Integer, ByRef Table(,) As Short)
        Dim i As Short
        Dim j As Short
        For i = 1 To NumReg
            For j = 1 To NumReg
                If j <> i Then
                    CompareRegions(i, j, Table)
                End If
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Marks with -1 in Table(i, v) each edge v -> next of region i's ring that is also an edge of
    ''' region j, so that the triangulator treats it as an interface between the two regions.
    ''' </summary>
    Private Sub CompareRegions(ByVal i As Short, ByVal j As Short, ByRef Table(,) As Short)
        For m As Integer = 1 To RegionsColl(i).NodeCount - 1
            Dim a As Short = RegionsColl(i).NodeIndices(m), z As Short = RegionsColl(i).NodeIndices(m + 1)
            For n As Integer = 1 To RegionsColl(j).NodeCount - 1
                Dim p As Short = RegionsColl(j).NodeIndices(n), q As Short = RegionsColl(j).NodeIndices(n + 1)
                If (a = p And z = q) Or (a = q And z = p) Then Table(i, a) = -1
            Next n
        Next m
    End Sub

    ''' <summary>
    ''' Any value other than Triangolo3Nodi selects 2.
    ''' </summary>
    Public Sub AssegnaElementType(ByVal elemType As Integer)
        Elements_Type = If(elemType = ElementTypes.Triangolo3Nodi, 1, 2)
    End Sub

    ''' <summary>
    ''' Linear meshes are converted and rebuilt. Meshes already at type 2 only show a message, and
    ''' types 3 and 4 throw.
    ''' </summary>
    Public Sub ToHigherOrder()
        Select Case Elements_Type
            Case 1
                ElementConversion.ConvertToParabolic()
                TriangulationIO.RefreshMesh()
                TriangulationIO.RebuildTriangulation()
                TriangulationIO.RefreshMesh()
            Case 2
                MsgBox(Tmp2004, MsgBoxStyle.ApplicationModal)
            Case 3, 4
                Throw New NotImplementedException()
        End Select
    End Sub

    ''' <summary>
    ''' Removes the listed element numbers and any node no surviving element uses. The survivors are
    ''' then renumbered contiguously from 1, in their original order.
    ''' </summary>
    Public Sub EraseElements(ByVal Selectate As List(Of Integer))
        Dim i As Short
        Dim j As Short
        Dim k As Integer
        Dim Prima As Integer
        Dim Dopo As Integer
        Dim Vecchia(,) As Double
        Dim NumNodsEle As Short
        Dim Vecchio(,) As Short
        Dim FlagsELEDEL() As Boolean
        Dim FlagsNodDEL() As Boolean
        Dim Convert() As Short
        ' The coordinates and connectivity are copied first, because both record arrays are
        ' compacted in place below.
        Dim NumVert As Short = CShort(UBound(ListaVertici))
        Dim NumEle As Short
        NumEle = CShort(UBound(ElementiDXF))
        ReDim Vecchia(2, NumVert)
        ReDim FlagsELEDEL(NumEle)
        ReDim FlagsNodDEL(NumVert)
        ReDim Convert(NumVert)
        ' Any other Elements_Type leaves Vecchio unallocated.
        Select Case Elements_Type
            Case 1
                NumNodsEle = 3
                ReDim Vecchio(3, NumEle)
            Case 2
                NumNodsEle = 6
                ReDim Vecchio(6, NumEle)
            Case 3
                NumNodsEle = 4
                ReDim Vecchio(4, NumEle)
            Case 4
                NumNodsEle = 8
                ReDim Vecchio(8, NumEle)
        End Select
        For i = 1 To NumVert
            Vecchia(1, i) = ListaVertici(i).X
            Vecchia(2, i) = ListaVertici(i).Y
        Next i
        For i = 1 To NumEle
            For j = 1 To NumNodsEle
                Vecchio(j, i) = CType(ElementiDXF(i).Nodes(j), Short)
            Next j
        Next i
        For i = 1 To Selectate.Count - 1
            FlagsELEDEL(Selectate(i)) = True
        Next i
        ' Every node starts flagged for deletion, and any kept element that references a node
        ' clears its flag.
        For i = 1 To NumVert
            FlagsNodDEL(i) = True
        Next i
        For k = 1 To NumEle
            If Not FlagsELEDEL(k) Then
                For j = 1 To NumNodsEle
                    Prima = Vecchio(j, k)
                    FlagsNodDEL(Prima) = False
                Next j
            End If
        Next k
        For i = 1 To NumVert
            Convert(i) = -1
        Next i
        Prima = 0
        ' With four nodes and node 2 unused, Convert becomes 1, -1, 2, 3.
        For k = 1 To NumVert
            If Not FlagsNodDEL(k) Then
                Prima = Prima + 1
                Convert(k) = Prima
            End If
        Next k
        Dopo = 0
        ' Writing in place works because Dopo never exceeds k, and the node numbers are read from
        ' the Vecchio snapshot.
        For k = 1 To NumEle
            If Not FlagsELEDEL(k) Then
                Dopo += 1
                ElementiDXF(Dopo).Name = Dopo
                ElementiDXF(Dopo).MaterialType = ElementiDXF(k).MaterialType
                ElementiDXF(Dopo).RegionType = ElementiDXF(k).RegionType
                For j = 1 To NumNodsEle
                    ElementiDXF(Dopo).Nodes(j) = Convert(Vecchio(j, k))
                Next j
            End If
        Next k
        ' When nothing survives, a single blank element remains.
        If Dopo <> 0 Then
            ReDim Preserve ElementiDXF(Dopo)
        Else
            ReDim ElementiDXF(1)
            ElementiDXF(1).Initialize()
        End If
        Dopo = 0
        For k = 1 To NumVert
            If Not FlagsNodDEL(k) Then
                Dopo += 1
                ' Convert numbered the kept nodes in this same order, so Prima equals Dopo.
                Prima = Convert(k)
                ListaVertici(Prima).Name = Prima
                ListaVertici(Prima).X = Vecchia(1, k)
                ListaVertici(Prima).Y = Vecchia(2, k)
            End If
        Next k
        If Dopo <> 0 Then
            ReDim Preserve ListaVertici(Dopo)
        Else
            ReDim ListaVertici(1)
        End If
        ' The mesh is rebuilt only when the selection is non-empty.
        If Selectate.Count <> 0 Then
            TriangulationIO.RefreshMesh()
            TriangulationIO.RebuildTriangulation()
            TriangulationIO.RefreshMesh()
        End If
    End Sub

End Class
