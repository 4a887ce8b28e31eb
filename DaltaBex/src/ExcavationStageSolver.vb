' Prepares one construction stage of a two-dimensional finite-element model and assembles its
' right-hand side. BuildLocalNumbering drops elements whose stage region matches one string-table
' entry and renumbers the surviving nodes and elements. It writes the global-to-local map into
' NodeNums.LocalName, which every later load routine reads to reach a node's equations.
' ClearFixedDisplacements writes 1/0 free flags in the form AssignDofIndices turns into equation
' numbers, and BuildGlobalDofMap adds three numbers per liner node, reusing solid numbers where a
' liner sits on a live node. The other methods each add one kind of load into a TotalForceVector:
' stage point loads, SeismicForces table columns, linear edge loads, forces released from elements
' of a second region kind, and single-equation SinkLoads.
Imports DaltaBex.Strutture

Module ExcavationStageSolver

    ''' <summary>
    ''' For CurrentStage, drops elements in regions marked 34092 (Inattiva, Module_Calcolo). It then numbers
    ''' the remaining nodes and elements consecutively and writes the maps into NodeNums and
    ''' LocalElements.
    ''' </summary>
    Public Sub BuildLocalNumbering(ByRef CurrentStage As Integer, ByRef ActiveNodeCount As Integer, ByRef ActiveElementCount As Integer)
        Dim TotalNodes As Short
        Dim TotalElements As Short
        Dim NodalCoordinates(,) As Double
        Dim ElementNodes(,) As Short
        Dim NodesPerElement As Short
        Dim ExcludedElements() As Boolean
        Dim UnusedNodes() As Boolean
        Dim LocalNodeNumbers() As Short
        Dim ElementOrder As Short
        Dim ExcludedRegions() As Short
        Dim ExcludedRegionCount As Short
        Dim OuterIndex As Short
        Dim InnerIndex As Short
        Dim RegionIndex As Short
        Dim ElementIndex As Integer
        Dim NodeIndex As Integer
        Dim LiveNodes As Integer
        Dim LiveElements As Integer

        ' Node and element totals come from the first column of TableY rows 1 and 2 and are
        ' narrowed to Short, so each must fit in 32767; a larger value makes CShort throw an
        ' OverflowException.
        TotalNodes = CShort(ModelData.TableY(1, 1))
        TotalElements = CShort(ModelData.TableY(2, 1))
        ReDim NodalCoordinates(2, TotalNodes)
        ' Every array here is used from index 1; slot 0 stays unused.
        ReDim ExcludedElements(SimulationState.NumberOfElements)
        ReDim UnusedNodes(TotalNodes)
        ReDim LocalNodeNumbers(TotalNodes)
        ElementOrder = SimulationState.ElementType

        ' ElementType picks the element family: 1 is three-node, 2 six-node, 3 four-node and 4
        ' eight-node. Any other value leaves NodesPerElement at 0, so no connectivity is read.
        Select Case ElementOrder
            Case 1
                NodesPerElement = 3
                ReDim ElementNodes(3, TotalElements)
            Case 2
                NodesPerElement = 6
                ReDim ElementNodes(6, TotalElements)
            Case 3
                NodesPerElement = 4
                ReDim ElementNodes(4, TotalElements)
            Case 4
                NodesPerElement = 8
                ReDim ElementNodes(8, TotalElements)
        End Select

        For OuterIndex = 1 To TotalNodes
            NodalCoordinates(1, OuterIndex) = ModelData.NodeTypes(OuterIndex).x
            NodalCoordinates(2, OuterIndex) = ModelData.NodeTypes(OuterIndex).Y
        Next

        ' Copies connectivity into ElementNodes(slot, element) as global node numbers; the
        ' surviving-element passes below read node numbers from this copy rather than from
        ' ElementTypes.
        For OuterIndex = 1 To TotalElements
            For InnerIndex = 1 To NodesPerElement
                ElementNodes(InnerIndex, OuterIndex) = CShort(ModelData.ElementTypes(OuterIndex).Nodes(InnerIndex))
            Next
        Next

        ' ExcludedRegions starts with only slot 0, so its UBound is 0 and the exclusion loop below
        ' runs no times when no region of CurrentStage matches string 34092.
        ReDim ExcludedRegions(0)
        ' Every stage index is scanned, but only the one equal to CurrentStage is examined; a
        ' CurrentStage below 1 or above UBound(StagedTypes) leaves ExcludedRegions empty and keeps
        ' every element.
        For OuterIndex = 1 To UBound(ModelData.StagedTypes)
            If OuterIndex = CurrentStage Then
                ExcludedRegionCount = 0
                For InnerIndex = 1 To SimulationState.NumberOfRegions
                    ' Region entries are compared as strings with StringTable entry 34092, and a
                    ' match stores the region's index: regions 2 and 5 matching give
                    ' ExcludedRegions(1) = 2, ExcludedRegions(2) = 5 and a count of 2.
                    If ModelData.StagedTypes(OuterIndex).Region(InnerIndex) = StringTable.GetString(34092) Then
                        ExcludedRegionCount = ExcludedRegionCount + 1
                        ReDim Preserve ExcludedRegions(ExcludedRegionCount)
                        ExcludedRegions(ExcludedRegionCount) = InnerIndex
                    End If
                Next
            End If
        Next

        ' An element ends flagged True once its RegionType equals any stored index, because Exit
        ' For stops at the first hit; the False written after each miss only stands when no later
        ' region matches. With no excluded regions the inner loop is skipped and the flag keeps
        ' its default False.
        For OuterIndex = 1 To SimulationState.NumberOfElements
            For RegionIndex = 1 To UBound(ExcludedRegions)
                If ModelData.ElementTypes(OuterIndex).RegionType = ExcludedRegions(RegionIndex) Then
                    ExcludedElements(OuterIndex) = True
                    Exit For
                End If
                ExcludedElements(OuterIndex) = False
            Next
        Next

        ' Nodes start as unused; the next pass clears the flag for every node that at least one
        ' kept element references, so a node shared by a dropped and a kept element stays live.
        For OuterIndex = 1 To TotalNodes
            UnusedNodes(OuterIndex) = True
        Next

        For ElementIndex = 1 To TotalElements
            If Not ExcludedElements(ElementIndex) Then
                For InnerIndex = 1 To NodesPerElement
                    ' Each node number read from connectivity indexes UnusedNodes, so it must lie
                    ' in 1..TotalNodes.
                    NodeIndex = ElementNodes(InnerIndex, ElementIndex)
                    UnusedNodes(NodeIndex) = False
                Next
            End If
        Next

        ' -1 marks nodes with no local number; kept elements only reference live nodes, so -1 is
        ' never copied into LocalElements.
        For OuterIndex = 1 To TotalNodes
            LocalNodeNumbers(OuterIndex) = -1
        Next

        LiveNodes = 0
        ' Live nodes get consecutive local numbers in ascending global order. Example: with nodes
        ' 2, 3 and 4 live out of 4, node 2 becomes 1, node 3 becomes 2 and node 4 becomes 3, and
        ' NodeNums(1..3).GlobalName holds 2, 3, 4. Nodes that are not live get no LocalName write
        ' here.
        For NodeIndex = 1 To TotalNodes
            If Not UnusedNodes(NodeIndex) Then
                LiveNodes = LiveNodes + 1
                LocalNodeNumbers(NodeIndex) = CShort(LiveNodes)
                ' NodeNums serves both directions: LocalName is stored at the global index and
                ' GlobalName at the local index, so the two fields of one entry usually describe
                ' different nodes.
                ModelData.NodeNums(NodeIndex).LocalName = LiveNodes
                ModelData.NodeNums(LiveNodes).GlobalName = NodeIndex
            End If
        Next

        ' With no live node, the map falls back to identity over NumberOfNodes.
        If LiveNodes <> 0 Then
            ActiveNodeCount = LiveNodes
        Else
            ActiveNodeCount = SimulationState.NumberOfNodes
            For OuterIndex = 1 To SimulationState.NumberOfNodes
                ModelData.NodeNums(OuterIndex).LocalName = OuterIndex
                ModelData.NodeNums(OuterIndex).GlobalName = OuterIndex
            Next
        End If

        ' Kept elements are packed into LocalElements from 1 in global order. Each ReDim Preserve
        ' sizes the array to the current count, so it ends sized to LiveElements, and Initialize
        ' runs only for slots whose Nodes array is not yet allocated.
        LiveElements = 0
        For ElementIndex = 1 To TotalElements
            If Not ExcludedElements(ElementIndex) Then
                LiveElements = LiveElements + 1
                ReDim Preserve ModelData.LocalElements(LiveElements)
                If ModelData.LocalElements(LiveElements).Nodes Is Nothing Then ModelData.LocalElements(LiveElements).Initialize()
                ModelData.LocalElements(LiveElements).Name = LiveElements
                ModelData.LocalElements(LiveElements).GlobalName = ElementIndex
                ' Node slots are rewritten through LocalNodeNumbers, so LocalElements holds only
                ' local node numbers, matching the NodeNums map built above.
                For InnerIndex = 1 To NodesPerElement
                    ModelData.LocalElements(LiveElements).Nodes(InnerIndex) = LocalNodeNumbers(ElementNodes(InnerIndex, ElementIndex))
                Next
            End If
        Next

        ' A kept element marks its nodes live, so with a known element family LiveElements = 0
        ' implies LiveNodes = 0. Both identity fallbacks then apply together, and the global node
        ' numbers copied below agree with the identity node map.
        If LiveElements <> 0 Then
            ActiveElementCount = LiveElements
        Else
            ' With no live element, all NumberOfElements elements are taken with identity numbering.
            ' Eight node slots are copied whatever the element family.
            ActiveElementCount = SimulationState.NumberOfElements
            ReDim Preserve ModelData.LocalElements(ActiveElementCount)
            For OuterIndex = 1 To ActiveElementCount
                ModelData.LocalElements(OuterIndex).GlobalName = OuterIndex
                ModelData.LocalElements(OuterIndex).Name = OuterIndex
                If ModelData.LocalElements(OuterIndex).Nodes Is Nothing Then ModelData.LocalElements(OuterIndex).Initialize()
                For InnerIndex = 1 To 8
                    ModelData.LocalElements(OuterIndex).Nodes(InnerIndex) = ModelData.ElementTypes(OuterIndex).Nodes(InnerIndex)
                Next
            Next
        End If

        NodalCoordinates = Nothing
        ElementNodes = Nothing
    End Sub

    ''' <summary>
    ''' Builds per-node free flags for the stage, indexed by local node number: 1 means free and 0
    ''' fixed. AssignDofIndices renumbers nonzero entries and counts zeros as fixed. FreeX and FreeY
    ''' must reach up to NodeTotal and up to every LocalName that an active fixed node maps to.
    ''' </summary>
    Public Sub ClearFixedDisplacements(ByRef NodeTotal As Integer, ByRef FixedCount As Integer, ByRef FreeX() As Integer, ByRef FreeY() As Integer, ByRef CurrentStage As Integer)
        Dim FixIndex As Integer
        Dim NodeName As Integer

        ' Every direction starts free, so a node with no active fixed-node record keeps both of
        ' its equations.
        For FixIndex = 1 To NodeTotal
            FreeX(FixIndex) = 1
            FreeY(FixIndex) = 1
        Next

        For FixIndex = 1 To FixedCount
            ' A record counts when CurrentStage lies in StageStart..StageEnd inclusive, so
            ' StageStart 2 and StageEnd 4 apply in stages 2, 3 and 4. Records only ever clear
            ' flags, so overlapping records on one node cannot make a fixed direction free again.
            If ModelData.FixedNodes(FixIndex).StageStart <= CurrentStage And ModelData.FixedNodes(FixIndex).StageEnd >= CurrentStage Then
                NodeName = ModelData.FixedNodes(FixIndex).Name
                ' The fixed flag in DX or DY marks that direction as fixed; any other value leaves
                ' it free.
                If ModelData.FixedNodes(FixIndex).DX = StringTable.a(22975) Then FreeX(ModelData.NodeNums(NodeName).LocalName) = 0
                If ModelData.FixedNodes(FixIndex).DY = StringTable.a(22975) Then FreeY(ModelData.NodeNums(NodeName).LocalName) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' Turns the free flags into equation numbers in place. A free X or Y direction of node n gets
    ''' 2n − 1 or 2n minus the count of fixed directions met before it, and fixed entries stay 0.
    ''' Example: two nodes with only node 1's X fixed give DofX = {0, 2} and DofY = {1, 3}.
    ''' EquationCount drops by 1 there, so it has to arrive holding the count before removal, e.g. 4
    ''' becoming 3.
    ''' </summary>
    Public Sub AssignDofIndices(ByRef NodeTotal As Integer, ByRef EquationCount As Integer, ByRef DofX() As Integer, ByRef DofY() As Integer)
        Dim NodeIndex As Integer
        Dim FixedCount As Integer = 0

        ' X is tested before Y for each node, so numbers interleave X and Y node by node, and a
        ' fixed X already shifts the same node's Y number down by one.
        For NodeIndex = 1 To NodeTotal
            If DofX(NodeIndex) <> 0 Then
                DofX(NodeIndex) = 2 * NodeIndex - 1 - FixedCount
            Else
                FixedCount = FixedCount + 1
            End If
            If DofY(NodeIndex) <> 0 Then
                DofY(NodeIndex) = 2 * NodeIndex - FixedCount
            Else
                FixedCount = FixedCount + 1
            End If
        Next
        EquationCount = EquationCount - FixedCount
    End Sub

    ''' <summary>
    ''' Gives each liner node three equation numbers in Ids, Lows and Highs, indexed by liner
    ''' number. A liner sitting on a live solid node reuses that node's DofX and DofY for its first
    ''' two numbers and takes only a fresh third. PointCounter counts the reused numbers so that the
    ''' fresh numbers stay consecutive after DofOffset.
    ''' </summary>
    Public Sub BuildGlobalDofMap(ByRef DofOffset As Integer, ByRef DofX() As Integer, ByRef DofY() As Integer)
        Dim LinerIndex As Short
        Dim PointCounter As Short

        ReDim SimulationState.Ids(UBound(ModelData.NodeLinerTypes))
        ReDim SimulationState.Lows(UBound(ModelData.NodeLinerTypes))
        ReDim SimulationState.Highs(UBound(ModelData.NodeLinerTypes))
        ' Worked example with DofOffset 10: liner 1 on no live node gets 11, 12, 13; liner 2 on a
        ' solid node with DofX 3 and DofY 4 gets 3, 4 and 3·2 − 2 + 10 = 14; liner 3, free again,
        ' gets 15, 16, 17.
        PointCounter = 0
        For LinerIndex = 1 To UBound(ModelData.NodeLinerTypes)
            ' A liner node has three dofs. If its GlobalNode is not a live solid node (LocalName
            ' 0, or a number beyond the solid node table), all three are fresh numbers after
            ' DofOffset. The table bound is tested first, as NodeNums has no entry past it.
            If ModelData.NodeLinerTypes(LinerIndex).GlobalNode > UBound(ModelData.NodeTypes) OrElse ModelData.NodeNums(ModelData.NodeLinerTypes(LinerIndex).GlobalNode).LocalName = 0 Then
                SimulationState.Ids(LinerIndex) = 3 * LinerIndex - 2 - PointCounter + DofOffset
                SimulationState.Lows(LinerIndex) = 3 * LinerIndex - 1 - PointCounter + DofOffset
                SimulationState.Highs(LinerIndex) = 3 * LinerIndex - PointCounter + DofOffset
            Else
                PointCounter = PointCounter + 2
                ' This branch reads DofX and DofY through LocalName, so the solid equation
                ' numbering has to be finished first; a fixed solid direction carries 0 there, and
                ' the liner takes that 0 as well.
                SimulationState.Ids(LinerIndex) = DofX(ModelData.NodeNums(ModelData.NodeLinerTypes(LinerIndex).GlobalNode).LocalName)
                SimulationState.Lows(LinerIndex) = DofY(ModelData.NodeNums(ModelData.NodeLinerTypes(LinerIndex).GlobalNode).LocalName)
                SimulationState.Highs(LinerIndex) = 3 * LinerIndex - PointCounter + DofOffset
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds stage-active point loads (x, Y) into TotalForceVector. Names up to UBound(NodeTypes)
    ''' are solid nodes, reached through LocalName and DofX/DofY. Larger names are liner nodes,
    ''' whose equation slots come from the Ids and Lows arrays filled by BuildGlobalDofMap.
    ''' </summary>
    Public Sub AccumulateStageLoads(ByRef LoadCount As Short, ByRef DofX() As Integer, ByRef DofY() As Integer, ByRef TotalForceVector() As Double, ByRef CurrentStage As Short)
        Dim LoadIndex As Integer
        Dim NodeName As Integer
        Dim LinerIndex As Short

        For LoadIndex = 1 To LoadCount
            ' StageStart and StageEnd are inclusive bounds, the same test that is used for fixed
            ' nodes.
            If ModelData.Loads(LoadIndex).StageStart <= CurrentStage And ModelData.Loads(LoadIndex).StageEnd >= CurrentStage Then
                NodeName = ModelData.Loads(LoadIndex).Name
                If NodeName > UBound(ModelData.NodeTypes) Then
                    ' Every liner whose GlobalNode matches receives the load, so a name shared by
                    ' two liners adds it twice. Ids and Lows are looked up by that liner's
                    ' LocalNode, not by LinerIndex, and the third number in Highs receives no
                    ' load.
                    For LinerIndex = 1 To UBound(ModelData.NodeLinerTypes)
                        If ModelData.NodeLinerTypes(LinerIndex).GlobalNode = NodeName Then
                            TotalForceVector(SimulationState.Ids(ModelData.NodeLinerTypes(LinerIndex).LocalNode)) = TotalForceVector(SimulationState.Ids(ModelData.NodeLinerTypes(LinerIndex).LocalNode)) + ModelData.Loads(LoadIndex).x
                            TotalForceVector(SimulationState.Lows(ModelData.NodeLinerTypes(LinerIndex).LocalNode)) = TotalForceVector(SimulationState.Lows(ModelData.NodeLinerTypes(LinerIndex).LocalNode)) + ModelData.Loads(LoadIndex).Y
                        End If
                    Next
                Else
                    ' A solid direction that is fixed has DofX or DofY equal to 0, so its share
                    ' goes to TotalForceVector(0), outside the equation range that starts at 1.
                    TotalForceVector(DofX(ModelData.NodeNums(NodeName).LocalName)) = TotalForceVector(DofX(ModelData.NodeNums(NodeName).LocalName)) + ModelData.Loads(LoadIndex).x
                    TotalForceVector(DofY(ModelData.NodeNums(NodeName).LocalName)) = TotalForceVector(DofY(ModelData.NodeNums(NodeName).LocalName)) + ModelData.Loads(LoadIndex).Y
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Adds one pair of columns of the SeismicForces table to the X and Y equations of every solid
    ''' node. ColumnOffset picks the pair from DOFNumber, NodeX and AxialElementCount, and node 1
    ''' starts at row 3.
    ''' </summary>
    Public Sub AssembleTractionForces(ByRef NodeX As Integer, ByRef AxialElementCount As Integer, ByRef DOFNumber As Integer, ByRef DofX() As Integer, ByRef DofY() As Integer, ByRef TotalForceVector() As Double)
        Dim ColumnOffset As Short
        Dim NodeCounter As Short
        Dim ForceX As Double
        Dim ForceY As Double

        ' Example: DOFNumber 2, NodeX 5 and AxialElementCount 3 give 2·2 − 2 + 2·5·2 = 22, so
        ' columns 23 and 24 are read. DOFNumber 1 with AxialElementCount 1 gives 0, which selects
        ' columns 1 and 2. The result is narrowed to Short and must stay within 32767.
        ColumnOffset = CShort(2 * DOFNumber - 2 + 2 * NodeX * (AxialElementCount - 1))
        For NodeCounter = 1 To SimulationState.NumberOfNodes
            ' Solid node n sits in row n + 2 of SeismicForces. Every node from 1 to NumberOfNodes is read
            ' and placed through its LocalName.
            ForceX = ModelData.SeismicForces(NodeCounter + 2, 1 + ColumnOffset)
            ForceY = ModelData.SeismicForces(NodeCounter + 2, 2 + ColumnOffset)
            ' Only rows for nodes 1..NumberOfNodes are read, so liner nodes receive nothing from
            ' this table.
            TotalForceVector(DofX(ModelData.NodeNums(NodeCounter).LocalName)) = TotalForceVector(DofX(ModelData.NodeNums(NodeCounter).LocalName)) + ForceX
            TotalForceVector(DofY(ModelData.NodeNums(NodeCounter).LocalName)) = TotalForceVector(DofY(ModelData.NodeNums(NodeCounter).LocalName)) + ForceY
        Next
    End Sub

    ''' <summary>
    ''' MassNodeX and MassNodeY are indexed by local node number and give equation slots, as DofX
    ''' and DofY do elsewhere. The index variables are not reset between loads, so NodeFirstCounter,
    ''' NodeThirdCounter, MidsideCounter and OppositeNode keep earlier values when a search finds no
    ''' match.
    ''' </summary>
    Public Sub AccumulateElementStresses(ByRef LoadCount As Integer, ByRef MassNodeX() As Integer, ByRef MassNodeY() As Integer, ByRef TotalForceVector() As Double, ByRef CurrentStage As Integer)
        Dim ElementCounter As Integer
        Dim ActiveElement As Integer
        Dim NodeFirstCounter As Integer
        Dim NodeThirdCounter As Integer
        Dim MidsideCounter As Integer
        Dim NodeSecondCounter As Short
        Dim OppositeNode As Integer
        Dim ElementFamilyType As Short
        Dim ElementDistanceX As Double
        Dim RadiusNodalDistance As Double
        Dim SideLength As Double
        Dim FirstNodeDistance As Double
        Dim SecondNodeDistance As Double
        Dim AreaConstant As Double
        Dim Projection As Double
        Dim NormalX As Double
        Dim NormalY As Double
        Dim NormalLength As Double
        Dim CoSeno1 As Double
        Dim SinSeno1 As Double
        Dim CoSeno2 As Double
        Dim SinSeno2 As Double
        Dim ElementAreaMB As Double

        ' Adds edge loads varying linearly from q1 at NODE1 to q2 at NODE2 to that edge's nodes.
        ' Only loads active in CurrentStage count, and only on elements whose region equals string
        ' 24066 of the table in that stage.
        For ElementCounter = 1 To LoadCount
            ' Name here is an element number, not a node; NODE1 and NODE2 give the global numbers
            ' of the loaded edge's end nodes.
            If ModelData.DistributedLoads(ElementCounter).StageStart <= CurrentStage And ModelData.DistributedLoads(ElementCounter).StageEnd >= CurrentStage Then
                ActiveElement = ModelData.DistributedLoads(ElementCounter).Name
                If ModelData.StagedTypes(CurrentStage).Region(ModelData.ElementTypes(ActiveElement).RegionType) = StringTable.GetString(24066) Then
                    ' ElementFamilyType follows SimulationState.ElementType; values outside 1 to 4
                    ' match no case and add nothing.
                    ElementFamilyType = SimulationState.ElementType
                    Select Case ElementFamilyType
                        Case 1
                            For NodeSecondCounter = 1 To 3
                                ' NODE1 and NODE2 are located by slot position, and these
                                ' positions, not the node numbers, drive the geometry and the
                                ' midside choice below.
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE1 Then
                                    NodeFirstCounter = NodeSecondCounter
                                ElseIf ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE2 Then
                                    NodeThirdCounter = NodeSecondCounter
                                End If
                            Next
                            For NodeSecondCounter = 1 To 3
                                ' OppositeNode is a corner that is not on the loaded edge; a
                                ' triangle has exactly one. It only decides which side of the edge
                                ' the normal points to.
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE1 AndAlso ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE2 Then OppositeNode = ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter)
                            Next
                            ' Edge vector e runs from NODE1 to NODE2, and SideLength is its length
                            ' L. NODE1 and NODE2 need distinct coordinates, otherwise L is 0 and
                            ' the divisions give NaN.
                            ElementDistanceX = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            RadiusNodalDistance = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            SideLength = Math.Sqrt(ElementDistanceX ^ 2 + RadiusNodalDistance ^ 2)
                            CoSeno1 = ElementDistanceX / SideLength
                            SinSeno1 = RadiusNodalDistance / SideLength
                            FirstNodeDistance = ModelData.NodeTypes(OppositeNode).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            SecondNodeDistance = ModelData.NodeTypes(OppositeNode).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            AreaConstant = SideLength * SideLength
                            ' The normal is the part of d (NODE1 to OppositeNode) perpendicular to
                            ' e, scaled by L²: L²·d − (e·d)·e. Example: e = (2, 0) and d = (1, 1)
                            ' give L² = 4, e·d = 2 and normal (0, 4), so CoSeno2 = 0 and SinSeno2
                            ' = 1, pointing from the edge toward OppositeNode's side.
                            Projection = ElementDistanceX * FirstNodeDistance + RadiusNodalDistance * SecondNodeDistance
                            NormalX = AreaConstant * FirstNodeDistance - Projection * ElementDistanceX
                            NormalY = AreaConstant * SecondNodeDistance - Projection * RadiusNodalDistance
                            NormalLength = Math.Sqrt(NormalX * NormalX + NormalY * NormalY)
                            CoSeno2 = NormalX / NormalLength
                            SinSeno2 = NormalY / NormalLength
                            ' For linear edges, each end node gets half of L·t·q1 plus a share of
                            ' q2 − q1, all scaled by MaterialProperties(3, material). With q1 = q2 = q, L = 2
                            ' and t = 1, each end gets q before that factor. In VB, 1 / 6 and 1 /
                            ' 3 are floating-point divisions, not zero.
                            ElementAreaMB = 0.5 * SideLength * ModelData.MaterialTypes(ModelData.ElementTypes(ActiveElement).MaterialType).Thickness
                            ' Each line multiplies by one normal component and
                            ' MaterialProperties(3, material). Example with L = 2, t = 1, q1 = 0
                            ' and q2 = 3: ElementAreaMB = 1, so NODE1 gets (1/3)·1·3 = 1 and NODE2
                            ' gets (2/3)·1·3 = 2. The total of 3 equals L·(q1 + q2)/2.
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 2 / 3 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 2 / 3 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                        Case 2
                            ' The six-node element searches all six slots for NODE1 and NODE2, but
                            ' the opposite-node search looks only at corners 1 to 3.
                            For NodeSecondCounter = 1 To 6
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE1 Then
                                    NodeFirstCounter = NodeSecondCounter
                                ElseIf ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE2 Then
                                    NodeThirdCounter = NodeSecondCounter
                                End If
                            Next
                            For NodeSecondCounter = 1 To 3
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE1 AndAlso ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE2 Then OppositeNode = ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter)
                            Next
                            ' The midside slot follows the corner order 1-2→4, 2-3→5, 3-1→6. Only
                            ' these ordered pairs set MidsideCounter, so NODE1 and NODE2 given the
                            ' other way round leave it at its earlier value.
                            If NodeFirstCounter = 1 And NodeThirdCounter = 2 Then MidsideCounter = 4
                            If NodeFirstCounter = 2 And NodeThirdCounter = 3 Then MidsideCounter = 5
                            If NodeFirstCounter = 3 And NodeThirdCounter = 1 Then MidsideCounter = 6
                            ElementDistanceX = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            RadiusNodalDistance = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            SideLength = Math.Sqrt(ElementDistanceX ^ 2 + RadiusNodalDistance ^ 2)
                            CoSeno1 = ElementDistanceX / SideLength
                            SinSeno1 = RadiusNodalDistance / SideLength
                            FirstNodeDistance = ModelData.NodeTypes(OppositeNode).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            SecondNodeDistance = ModelData.NodeTypes(OppositeNode).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            AreaConstant = SideLength * SideLength
                            Projection = ElementDistanceX * FirstNodeDistance + RadiusNodalDistance * SecondNodeDistance
                            NormalX = AreaConstant * FirstNodeDistance - Projection * ElementDistanceX
                            NormalY = AreaConstant * SecondNodeDistance - Projection * RadiusNodalDistance
                            NormalLength = Math.Sqrt(NormalX * NormalX + NormalY * NormalY)
                            CoSeno2 = NormalX / NormalLength
                            SinSeno2 = NormalY / NormalLength
                            ' Quadratic edges use the full L·t: corners take 1/6 and the midside
                            ' 2/3 of the q1 part. With L = 3, t = 1 and a uniform load of 6, the
                            ' corners get 3 each and the midside 12, totalling 18 before the MaterialProperties
                            ' factor.
                            ElementAreaMB = SideLength * ModelData.MaterialTypes(ModelData.ElementTypes(ActiveElement).MaterialType).Thickness
                            ' The NODE1 corner takes only the q1 part. The q2 − q1 part goes 1/6
                            ' to the NODE2 corner and 1/3 to the midside. Example with L = 3, t =
                            ' 1, q1 = 0 and q2 = 6: the corners get 0 and 3 and the midside 6,
                            ' totalling 9 = L·(q1 + q2)/2.
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + 1 / 6 * ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + 1 / 6 * ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + 1 / 6 * ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 6 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + 1 / 6 * ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 6 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) + 2 / 3 * ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) + 2 / 3 * ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                        Case 3
                            ' Four-node quads search all four corners for NODE1 and NODE2. Two
                            ' corners lie off the edge, and OppositeNode ends as the later of them
                            ' in slot order.
                            For NodeSecondCounter = 1 To 4
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE1 Then
                                    NodeFirstCounter = NodeSecondCounter
                                ElseIf ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE2 Then
                                    NodeThirdCounter = NodeSecondCounter
                                End If
                            Next
                            For NodeSecondCounter = 1 To 4
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE1 AndAlso ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE2 Then OppositeNode = ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter)
                            Next
                            ElementDistanceX = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            RadiusNodalDistance = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            SideLength = Math.Sqrt(ElementDistanceX ^ 2 + RadiusNodalDistance ^ 2)
                            CoSeno1 = ElementDistanceX / SideLength
                            SinSeno1 = RadiusNodalDistance / SideLength
                            FirstNodeDistance = ModelData.NodeTypes(OppositeNode).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            SecondNodeDistance = ModelData.NodeTypes(OppositeNode).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            AreaConstant = SideLength * SideLength
                            Projection = ElementDistanceX * FirstNodeDistance + RadiusNodalDistance * SecondNodeDistance
                            NormalX = AreaConstant * FirstNodeDistance - Projection * ElementDistanceX
                            NormalY = AreaConstant * SecondNodeDistance - Projection * RadiusNodalDistance
                            NormalLength = Math.Sqrt(NormalX * NormalX + NormalY * NormalY)
                            CoSeno2 = NormalX / NormalLength
                            SinSeno2 = NormalY / NormalLength
                            ' Each end gets ElementAreaMB·q1 as in the three-node case, then NODE1
                            ' adds 1/6 and NODE2 adds 1/3 of ElementAreaMB·(q2 − q1). Example with
                            ' L = 2, t = 1, q1 = 1 and q2 = 4: NODE1 gets 1 + 0.5 = 1.5 and NODE2
                            ' gets 1 + 1 = 2, before the direction and MaterialProperties factors.
                            ElementAreaMB = 0.5 * SideLength * ModelData.MaterialTypes(ModelData.ElementTypes(ActiveElement).MaterialType).Thickness
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 6 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 6 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                        Case 4
                            ' Eight-node quads search all eight slots for NODE1 and NODE2; corners
                            ' 1 to 4 supply OppositeNode, again the later of the two corners off
                            ' the edge.
                            For NodeSecondCounter = 1 To 8
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE1 Then
                                    NodeFirstCounter = NodeSecondCounter
                                ElseIf ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) = ModelData.DistributedLoads(ElementCounter).NODE2 Then
                                    NodeThirdCounter = NodeSecondCounter
                                End If
                            Next
                            For NodeSecondCounter = 1 To 4
                                If ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE1 AndAlso ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter) <> ModelData.DistributedLoads(ElementCounter).NODE2 Then OppositeNode = ModelData.ElementTypes(ActiveElement).Nodes(NodeSecondCounter)
                            Next
                            ' Midside slots follow the ordered corner pairs 1-2→5, 2-3→6, 3-4→7
                            ' and 4-1→8; as in the six-node case, a reversed pair sets no midside.
                            If NodeFirstCounter = 1 And NodeThirdCounter = 2 Then MidsideCounter = 5
                            If NodeFirstCounter = 2 And NodeThirdCounter = 3 Then MidsideCounter = 6
                            If NodeFirstCounter = 3 And NodeThirdCounter = 4 Then MidsideCounter = 7
                            If NodeFirstCounter = 4 And NodeThirdCounter = 1 Then MidsideCounter = 8
                            ElementDistanceX = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            RadiusNodalDistance = ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            SideLength = Math.Sqrt(ElementDistanceX ^ 2 + RadiusNodalDistance ^ 2)
                            CoSeno1 = ElementDistanceX / SideLength
                            SinSeno1 = RadiusNodalDistance / SideLength
                            FirstNodeDistance = ModelData.NodeTypes(OppositeNode).x - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).x
                            SecondNodeDistance = ModelData.NodeTypes(OppositeNode).Y - ModelData.NodeTypes(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).Y
                            AreaConstant = SideLength * SideLength
                            Projection = ElementDistanceX * FirstNodeDistance + RadiusNodalDistance * SecondNodeDistance
                            NormalX = AreaConstant * FirstNodeDistance - Projection * ElementDistanceX
                            NormalY = AreaConstant * SecondNodeDistance - Projection * RadiusNodalDistance
                            NormalLength = Math.Sqrt(NormalX * NormalX + NormalY * NormalY)
                            CoSeno2 = NormalX / NormalLength
                            SinSeno2 = NormalY / NormalLength
                            ' This uses the same split as the six-node case. With a uniform load
                            ' of 1 on L = 6 and t = 0.5, L·t = 3, so each corner gets 0.5 and the
                            ' midside 2, totalling 3.
                            ElementAreaMB = SideLength * ModelData.MaterialTypes(ModelData.ElementTypes(ActiveElement).MaterialType).Thickness
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + 1 / 6 * ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeFirstCounter)).LocalName)) + 1 / 6 * ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + 1 / 6 * ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 6 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(NodeThirdCounter)).LocalName)) + 1 / 6 * ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 6 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) + 2 / 3 * ElementAreaMB * CoSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * CoSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                            TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(ModelData.ElementTypes(ActiveElement).Nodes(MidsideCounter)).LocalName)) + 2 / 3 * ElementAreaMB * SinSeno2 * ModelData.DistributedLoads(ElementCounter).q1 * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType) + 1 / 3 * ElementAreaMB * SinSeno2 * (ModelData.DistributedLoads(ElementCounter).q2 - ModelData.DistributedLoads(ElementCounter).q1) * SimulationState.MaterialProperties(3, ModelData.ElementTypes(ActiveElement).MaterialType)
                    End Select
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Releases the forces carried by elements whose region is 34266 (Scavata, Module_Calcolo) in this stage. Each
    ''' such element's nodal forces, from its Gauss-point stresses and density, are added at its
    ''' nodes.
    ''' </summary>
    Public Sub ApplyExcavationLoads(ByRef CurrentStage As Integer, ByRef GaussPointCount As Integer, ByRef LoadMode As Integer, ByRef MassNodeX() As Integer, ByRef MassNodeY() As Integer, ByRef Stresses(,,) As Double, ByRef TotalForceVector() As Double)
        ' Slot 0 of RemovedLoads is never filled; entries are appended from 1, one per node of
        ' each released element. A node shared by two released elements appears twice, and both
        ' forces are added later.
        Dim RemovedLoads(0) As ExcavatedLoads
        Dim RemovedNodeNumber As Short
        Dim NodeCounter As Integer
        Dim ElementCounter As Integer
        Dim LocalNode As Short
        Dim NodesPerElement As Short
        Dim NodeCoordinates(,) As Double
        Dim ElementForces() As Double

        ' NodeCoordinates is indexed (node, axis), and ElementForces holds X then Y per node, at
        ' entries 2k − 1 and 2k for local node k. An ElementType outside 1 to 4 leaves both
        ' unallocated.
        Select Case SimulationState.ElementType
            Case 1
                NodesPerElement = 3
                ReDim NodeCoordinates(3, 2)
                ReDim ElementForces(6)
            Case 2
                NodesPerElement = 6
                ReDim NodeCoordinates(6, 2)
                ReDim ElementForces(12)
            Case 3
                NodesPerElement = 4
                ReDim NodeCoordinates(4, 2)
                ReDim ElementForces(8)
            Case 4
                NodesPerElement = 8
                ReDim NodeCoordinates(8, 2)
                ReDim ElementForces(16)
        End Select

        RemovedNodeNumber = 0
        For ElementCounter = 1 To SimulationState.NumberOfElements
            ' The region test runs over the full element table by global number, so released
            ' elements are found even when BuildLocalNumbering has dropped them from the local
            ' numbering.
            If ModelData.StagedTypes(CurrentStage).Region(ModelData.ElementTypes(ElementCounter).RegionType) = StringTable.GetString(34266) Then
                For LocalNode = 1 To NodesPerElement
                    NodeCoordinates(LocalNode, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ElementCounter).Nodes(LocalNode)).x
                    NodeCoordinates(LocalNode, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ElementCounter).Nodes(LocalNode)).Y
                Next
                ' ComputeLocalStiffness clears and refills ElementForces with this element's nodal
                ' forces, a stress part plus a body part scaled by the Density of the element's
                ' material. Stresses must hold this element's Gauss-point values at index
                ' ElementCounter.
                ComputeLocalStiffness(ElementCounter, GaussPointCount, LoadMode, Stresses, NodeCoordinates, ModelData.MaterialTypes(ModelData.ElementTypes(ElementCounter).MaterialType).Density, ElementForces)
                For LocalNode = 1 To NodesPerElement
                    RemovedNodeNumber = RemovedNodeNumber + 1
                    ReDim Preserve RemovedLoads(RemovedNodeNumber)
                    RemovedLoads(RemovedNodeNumber).Name = ModelData.ElementTypes(ElementCounter).Nodes(LocalNode)
                    RemovedLoads(RemovedNodeNumber).XCoordinate = ElementForces(2 * LocalNode - 1)
                    RemovedLoads(RemovedNodeNumber).YCoordinate = ElementForces(2 * LocalNode)
                Next
            End If
        Next

        ' Forces are placed through LocalName, so every released node needs a valid local number
        ' covered by MassNodeX and MassNodeY. With no released element, UBound is 0 and nothing is
        ' added.
        For LocalNode = 1 To UBound(RemovedLoads)
            NodeCounter = RemovedLoads(LocalNode).Name
            TotalForceVector(MassNodeX(ModelData.NodeNums(NodeCounter).LocalName)) = TotalForceVector(MassNodeX(ModelData.NodeNums(NodeCounter).LocalName)) + RemovedLoads(LocalNode).XCoordinate
            TotalForceVector(MassNodeY(ModelData.NodeNums(NodeCounter).LocalName)) = TotalForceVector(MassNodeY(ModelData.NodeNums(NodeCounter).LocalName)) + RemovedLoads(LocalNode).YCoordinate
        Next
        RemovedLoads = Nothing
    End Sub

    ''' <summary>
    ''' Integrates an element's nodal force vector from its stored stresses. At each Gauss point it
    ''' forms the Jacobian, the x-y shape derivatives and a strain operator. It then adds stress
    ''' times operator times weight to StressForces and shape value times weight to the Y entries of
    ''' BodyForces. NodalForces finally receives BodyForces·Density + StressForces; no stiffness
    ''' matrix is formed.
    ''' </summary>
    Public Sub ComputeLocalStiffness(ByRef ElementIndex As Integer, ByRef GaussPointCount As Integer, ByRef LoadMode As Integer, ByRef Stresses(,,) As Double, ByRef NodeCoordinates(,) As Double, ByRef Density As Double, ByRef NodalForces() As Double)
        Dim WeightedStress(,) As Double
        Dim StressForces() As Double
        Dim BodyForces() As Double
        Dim Counter As Short
        Dim GaussIndex As Short
        Dim MatrixSize As Short
        Dim StressComponents As Short
        Dim NodesPerElement As Short
        Dim LoadFactor As Short
        Dim Jacobian(2, 2) As Double
        Dim InverseJacobian(2, 2) As Double
        Dim Determinant As Double
        Dim IntegrationWeight As Double
        Dim LocalDerivatives(,) As Double
        Dim GlobalDerivatives(,) As Double
        Dim ShapeValues() As Double
        Dim DofCount As Short
        ' The Gauss tables are sized from GaussPointCount and are filled by whichever rule routine
        ' the element family selects below.
        Dim GaussPoints(GaussPointCount, 2) As Double
        Dim GaussWeights(GaussPointCount) As Double
        Dim StrainOperator(,) As Double
        Dim StressRow(,) As Double

        ' MatrixSize 2 is the plane dimension used in every matrix product. StressComponents 4
        ' means Stresses carries four components per point, read as Stresses(component, element,
        ' point).
        MatrixSize = 2
        Select Case SimulationState.ElementType
            Case 1
                ReDim LocalDerivatives(2, 3)
                ReDim GlobalDerivatives(2, 3)
                ReDim ShapeValues(3)
                NodesPerElement = 3
                DofCount = 6
            Case 2
                ReDim LocalDerivatives(2, 6)
                ReDim GlobalDerivatives(2, 6)
                ReDim ShapeValues(6)
                NodesPerElement = 6
                DofCount = 12
            Case 3
                ReDim LocalDerivatives(2, 4)
                ReDim GlobalDerivatives(2, 4)
                ReDim ShapeValues(4)
                NodesPerElement = 4
                DofCount = 8
            Case 4
                ReDim LocalDerivatives(2, 8)
                ReDim GlobalDerivatives(2, 8)
                ReDim ShapeValues(8)
                NodesPerElement = 8
                DofCount = 16
        End Select
        StressComponents = 4

        ' WeightedStress and StressRow are single-row matrices, so that the generic
        ' MultiplyMatrices can form the 1×4 by 4×DofCount product.
        ReDim WeightedStress(1, DofCount)
        ReDim StressForces(DofCount)
        ReDim BodyForces(DofCount)
        ReDim StrainOperator(StressComponents, DofCount)
        ReDim StressRow(1, StressComponents)

        ' Triangle families (1 and 2) take their rule from SetQuadratureRule and quadrilaterals
        ' from FillGaussRule; GaussPointCount must be a count that the chosen routine fills.
        If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
            FiniteElementKernels.SetQuadratureRule(GaussPoints, GaussWeights, GaussPointCount)
        Else
            GaussTables.FillGaussRule(GaussPoints, GaussWeights, GaussPointCount)
        End If

        ' NodalForces is cleared first, so the caller's array is overwritten rather than added to;
        ' it must hold at least DofCount entries.
        For Counter = 1 To DofCount
            NodalForces(Counter) = 0.0
            BodyForces(Counter) = 0.0
            WeightedStress(1, Counter) = 0.0
            StressForces(Counter) = 0.0
        Next

        For GaussIndex = 1 To GaussPointCount
            For Counter = 1 To StressComponents
                StressRow(1, Counter) = Stresses(Counter, ElementIndex, GaussIndex)
            Next

            Select Case SimulationState.ElementType
                Case 1
                    FiniteElementKernels.ComputeLinearShapeDerivatives(LocalDerivatives, ShapeValues, GaussPoints, GaussIndex)
                Case 2
                    FiniteElementKernels.ComputeQuadraticShapeDerivatives(LocalDerivatives, ShapeValues, GaussPoints, GaussIndex)
                Case 3
                    GaussTables.FillQuadShapeFunctions(LocalDerivatives, ShapeValues, GaussPoints, GaussIndex)
                Case 4
                    FiniteElementKernels.ComputeSerendipityDerivatives(LocalDerivatives, ShapeValues, GaussPoints, GaussIndex)
            End Select

            ' Jacobian = local derivatives (2×n) times node coordinates (n×2), and its inverse
            ' maps the local derivatives to x-y derivatives. Determinant then scales each point's
            ' integration weight.
            FiniteElementKernels.MultiplyMatrices(LocalDerivatives, NodeCoordinates, Jacobian, MatrixSize, NodesPerElement, MatrixSize)
            FiniteElementKernels.InvertMatrix2x2(Jacobian, InverseJacobian, Determinant)
            FiniteElementKernels.MultiplyMatrices(InverseJacobian, LocalDerivatives, GlobalDerivatives, MatrixSize, MatrixSize, NodesPerElement)
            ' The strain operator is cleared at every point before one of the builders below fills
            ' it.
            FiniteElementKernels.ZeroMatrixRange(StrainOperator, StressComponents, DofCount)

            ' A LoadMode outside 1 to 3 sets neither the operator nor LoadFactor. LoadFactor then
            ' stays at its initial 0, which makes every weight, and so NodalForces, zero.
            Select Case LoadMode
                Case 1
                    FiniteElementKernels.TransposeStrainMatrix(StrainOperator, GlobalDerivatives, NodesPerElement)
                    LoadFactor = 1
                Case 2
                    FiniteElementKernels.TransposeStrainMatrix(StrainOperator, GlobalDerivatives, NodesPerElement)
                    LoadFactor = 1
                Case 3
                    ' With LoadMode 3 and AnalysisStrategy 1, ComputeLoadVector builds the operator.
                    ' LoadFactor is not assigned here on this path, so it keeps whatever that call
                    ' or an earlier Gauss point left.
                    If SimulationState.AnalysisStrategy = 1 Then
                        FiniteElementKernels.ComputeLoadVector(StrainOperator, GlobalDerivatives, ShapeValues, NodeCoordinates, LoadFactor, NodesPerElement)
                    Else
                        FiniteElementKernels.TransposeStrainMatrix(StrainOperator, GlobalDerivatives, NodesPerElement)
                        LoadFactor = 1
                    End If
            End Select

            ' WeightedStress = σᵀ·B, a single row of DofCount entries that projects this point's
            ' stress onto each element dof.
            FiniteElementKernels.MultiplyMatrices(StressRow, StrainOperator, WeightedStress, 1, StressComponents, DofCount)

            If SimulationState.ElementType = 1 Or SimulationState.ElementType = 2 Then
                ' Triangle families (ElementType 1 and 2) take an extra factor 0.5 on each weight;
                ' quadrilaterals use the weights as given.
                IntegrationWeight = 0.5 * Determinant * GaussWeights(GaussIndex) * LoadFactor
            Else
                IntegrationWeight = Determinant * GaussWeights(GaussIndex) * LoadFactor
            End If

            ' Example for a three-node triangle with Determinant 2, a weight of 1/3 and LoadFactor
            ' 1: IntegrationWeight = 0.5·2·(1/3) = 1/3, which multiplies each WeightedStress
            ' entry.
            For Counter = 1 To DofCount
                StressForces(Counter) = StressForces(Counter) + WeightedStress(1, Counter) * IntegrationWeight
            Next
            ' Body forces go only to the even entries, the Y dof of node Counter/2; entry 4, for
            ' instance, takes ShapeValues(2). X entries get none, so Density acts along Y only.
            For Counter = 2 To DofCount Step 2
                BodyForces(Counter) = BodyForces(Counter) + ShapeValues(CInt(Counter / 2)) * IntegrationWeight
            Next
        Next

        ' Density scales only the body part; StressForces enters unscaled.
        For Counter = 1 To DofCount
            NodalForces(Counter) = NodalForces(Counter) + BodyForces(Counter) * Density + StressForces(Counter)
        Next
    End Sub

    ''' <summary>
    ''' Adds the scalar Val_Renamed of each stage-active SinkLoads record to one equation per node,
    ''' the one DofIndex gives for that node's local number. DofIndex alone decides which direction
    ''' receives it, and several records on one node add up.
    ''' </summary>
    Public Sub AccumulateUniformLoads(ByRef LoadCount As Integer, ByRef DofIndex() As Integer, ByRef TotalForceVector() As Double, ByRef CurrentStage As Integer)
        Dim LoadIndex As Integer
        Dim NodeName As Integer

        For LoadIndex = 1 To LoadCount
            ' This uses the same inclusive StageStart..StageEnd test as the other load loops, so a
            ' record with StageStart 3 and StageEnd 3 applies only in stage 3.
            If ModelData.SinkLoads(LoadIndex).StageStart <= CurrentStage And ModelData.SinkLoads(LoadIndex).StageEnd >= CurrentStage Then
                NodeName = ModelData.SinkLoads(LoadIndex).Name
                TotalForceVector(DofIndex(ModelData.NodeNums(NodeName).LocalName)) = TotalForceVector(DofIndex(ModelData.NodeNums(NodeName).LocalName)) + ModelData.SinkLoads(LoadIndex).Val_Renamed
            End If
        Next
    End Sub

End Module
