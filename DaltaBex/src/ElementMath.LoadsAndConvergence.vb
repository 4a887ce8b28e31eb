' Builds and checks the global nodal force vector of a staged finite element solve. Element and
' load data come from the module-level ModelData and SimulationState, and Ni and Nj map a node's
' local name to the indexes of its x and y entries in the force vector. IndexHelper overwrites the
' force vector with a scaled copy of another vector. AccumulateLoads, AddStiffnessTerms and
' ApplyElementFluxes then add to whatever it already holds, so it must hold a base value before
' they run. Calling IndexHelper after them discards their sums. CheckConvergence compares
' successive vectors and rolls the previous one forward.
Imports System.Math

Partial Module ElementMath

    ''' <summary>
    ''' Sets GM(d1, d6, d2) to zero for every index from 1 up to ndof, ElEs and ElPl, leaving index
    ''' 0 and anything past those bounds as it was. Because d6 is a Short, an ElEs above 32767
    ''' overflows the loop counter.
    ''' </summary>
    Sub ZeroTensor(ByRef GM As Double(,,), ByRef ndof As Integer, ByRef ElEs As Integer, ByRef ElPl As Integer)
        'Set Variables
        Dim d1, d2 As Integer
        Dim d6 As Short
        For d1 = 1 To ndof
            For d6 = 1 To ElEs
                For d2 = 1 To ElPl
                    GM(d1, d6, d2) = 0
                Next
            Next
        Next
    End Sub


    ''' <summary>
    ''' Overwrites GF(1..Ndof) with xVet scaled by StartMove, so xVet(3) = 0.2 and StartMove = 5
    ''' give GF(3) = 1. Earlier contents of that range are lost, so this must run before any routine
    ''' that adds into GF.
    ''' </summary>
    Sub IndexHelper(ByRef GF() As Double, ByRef xVet() As Double, ByRef Ndof As Integer, ByRef StartMove As Double)
        'Set Variables
        Dim d1 As Integer
        For d1 = 1 To Ndof
            GF(d1) = xVet(d1) * StartMove
        Next

    End Sub


    Sub AccumulateLoads(ByRef NumLoads As Integer, ByRef NumPrescribed As Integer, ByRef Ni() As Integer, ByRef Nj() As Integer, ByRef GF() As Double, ByRef GL() As Double, ByRef GravDlog As Double, ByRef Stage As Integer)
        'Set Variables
        Dim d1, Nodo As Short
        ' The first pass copies GL into GF only at the entry Ni gives for each prescribed node;
        ' the Nj entry is not touched. Here the converted name indexes Ni directly, while the load
        ' pass below maps it through NodeNums(...).LocalName first.
        For d1 = 1 To NumPrescribed
            ' CShort throws when Name is not a number or falls outside the Short range.
            Nodo = CShort(ModelData.PrescribedDisplacements(d1).Name)
            GF(Ni(Nodo)) = GL(Ni(Nodo))
        Next

        ' The second pass uses only loads whose stage range holds Stage, inclusive at both ends,
        ' so StageStart 2 and StageEnd 4 apply in stages 2, 3 and 4. It adds after the copy above,
        ' so a load on a prescribed node lands on top of the GL value, and several loads on one
        ' node sum.
        For d1 = 1 To NumLoads
            If ModelData.Loads(d1).StageStart <= Stage And ModelData.Loads(d1).StageEnd >= Stage Then
                Nodo = CShort(ModelData.Loads(d1).Name)
                ' The x component goes to the node's Ni entry and the y component to its Nj entry,
                ' each scaled by GravDlog.
                GF(Ni(ModelData.NodeNums(Nodo).LocalName)) = GF(Ni(ModelData.NodeNums(Nodo).LocalName)) + ModelData.Loads(d1).x * GravDlog
                GF(Nj(ModelData.NodeNums(Nodo).LocalName)) = GF(Nj(ModelData.NodeNums(Nodo).LocalName)) + ModelData.Loads(d1).Y * GravDlog
            End If
        Next d1
    End Sub

    ''' <summary>
    ''' Adds, for each node, one x/y column pair of SeismicForces scaled by Factor into GF.
    ''' </summary>
    Sub AddStiffnessTerms(ByRef Width As Integer, ByRef TimeStep As Integer, ByRef Component As Integer, ByRef Ni() As Integer, ByRef Nj() As Integer, ByRef GF() As Double, ByRef Factor As Double)
        'Set Variables
        Dim d1 As Short
        Dim Fx, Fy As Double
        ' Each time step spans 2·Width columns and each component takes two of them. For example,
        ' Width = 3, TimeStep = 2 and Component = 2 give 2 + 6 = 8, so columns 9 and 10 are read.
        Dim ColOffset As Short = CShort(2 * Component - 2 + 2 * Width * (TimeStep - 1))
        For d1 = 1 To CShort(SimulationState.NumberOfNodes)
            ' Row d1 + 2 holds node d1, so the first two rows of SeismicForces are never read here.
            ' NumberOfNodes above 32767 overflows the Short conversion.
            Fx = NumericConverter.DoubleToDouble(ModelData.SeismicForces(d1 + 2, 1 + ColOffset))
            Fy = NumericConverter.DoubleToDouble(ModelData.SeismicForces(d1 + 2, 2 + ColOffset))
            ' Both lines add to GF, so calls for several components or time steps accumulate their
            ' forces.
            GF(Ni(ModelData.NodeNums(d1).LocalName)) = GF(Ni(ModelData.NodeNums(d1).LocalName)) + Fx * Factor
            GF(Nj(ModelData.NodeNums(d1).LocalName)) = GF(Nj(ModelData.NodeNums(d1).LocalName)) + Fy * Factor
        Next
    End Sub

    ''' <summary>
    ''' Turns each distributed edge load that is active in Stage into nodal forces. It only does so
    ''' when the element's region entry for that stage equals string-table entry 24066. It finds the
    ''' loaded edge inside the element, builds a unit normal toward the element's interior, and adds
    ''' the end and midside shares to gf. SimulationState.ElementType picks the node layout: 1 has
    ''' three nodes, 2 has six with midside nodes 4 to 6, 3 has four, and 4 has eight with midside
    ''' nodes 5 to 8. Any other value adds nothing.
    ''' </summary>
    Sub ApplyElementFluxes(ByRef NumDistLoads As Integer, ByRef Ni As Integer(), ByRef Nj As Integer(), ByRef gf As Double(), ByRef Stage As Integer, ByRef GravAccel As Double)
        Dim d6 As Short
        Dim Ax, Ay, d, x1, y1, Tk, ThickK, px, py, x, pDist, Lmn, Lmp, Dx, Dy As Double
        Dim d3, Nodo, Nodo_1, Nodo_2, Nodo_3, PL As Integer
        For d3 = 1 To NumDistLoads
            If ModelData.DistributedLoads(d3).StageStart <= Stage And ModelData.DistributedLoads(d3).StageEnd >= Stage Then
                ' A distributed load's Name is an element index, not a node number.
                Nodo = ModelData.DistributedLoads(d3).Name
                If ModelData.StagedTypes(Stage).Region(ModelData.ElementTypes(Nodo).RegionType) = StringTable.GetString(24066) Then
                    Select Case SimulationState.ElementType
                        Case 1
                            For d6 = 1 To 3
                                ' Nodo_1 and Nodo_2 are the positions of the edge ends within the
                                ' element's node list, not global node numbers; later lines reach
                                ' the nodes through Nodes(Nodo_1) and Nodes(Nodo_2).
                                If ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE1 Then
                                    Nodo_1 = d6
                                ElseIf ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE2 Then
                                    Nodo_2 = d6
                                End If
                            Next d6

                            For d6 = 1 To 3
                                If (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE1) AndAlso (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE2) Then
                                    ' Nodo_3 keeps the global node number of the corner that is
                                    ' off the edge, and with three corners exactly one remains.
                                    ' Later lines use it directly as the NodeTypes index.
                                    Nodo_3 = ModelData.ElementTypes(Nodo).Nodes(d6)
                                End If
                            Next d6

                            ' Lmn and py form the edge vector from NODE1 to NODE2, and Lmp is its
                            ' length. A zero-length edge makes the later divisions by Lmp and d
                            ' fail.
                            Lmn = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            py = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            Lmp = Sqrt(Lmn ^ 2 + py ^ 2)
                            Ax = Lmn / Lmp
                            Ay = py / Lmp
                            ' Dx and Dy form the vector from NODE1 to the off-edge node.
                            Dx = ModelData.NodeTypes(Nodo_3).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            Dy = ModelData.NodeTypes(Nodo_3).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            pDist = Lmp * Lmp
                            ' Tk and x give Lmp²·D minus (edge·D)·edge, which is D with its
                            ' along-edge part removed and scaled by Lmp². Normalising it gives the
                            ' unit normal (x1, y1), pointing from the edge toward the off-edge
                            ' node. For example, NODE1 (0,0), NODE2 (2,0) and a third node at
                            ' (0,1) give pDist = 4, px = 0, Tk = 0, x = 4 and d = 4, so (x1, y1) =
                            ' (0, 1).
                            px = Lmn * Dx + py * Dy
                            Tk = pDist * Dx - px * Lmn
                            x = pDist * Dy - px * py
                            ' If the off-edge node lies on the edge's line, d is zero and x1 and
                            ' y1 become NaN.
                            d = Sqrt(Tk * Tk + x * x)
                            x1 = Tk / d
                            y1 = x / d
                            ' Half of edge length times thickness. With q1 = q2 = q, each end node
                            ' receives 0.5·L·t·q scaled by GravAccel and MaterialProperties(3, material), so the
                            ' two shares add up to L·t·q.
                            ThickK = 0.5 * Lmp * ModelData.MaterialTypes(ModelData.ElementTypes(Nodo).MaterialType).Thickness

                            ' The q1 term is the end share. The (q2 − q1) term adds a slope part,
                            ' +1/3 at NODE1 and −1/3 at NODE2. Each line adds to gf, so several
                            ' loads on one node accumulate.
                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + ThickK * x1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * x1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + ThickK * y1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * y1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + ThickK * x1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) - 1 / 3 * ThickK * x1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + ThickK * y1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) - 1 / 3 * ThickK * y1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)

                        Case 2
                            ' Both edge ends may be any of the six nodes, but the off-edge node is
                            ' searched only among corners 1 to 3.
                            For d6 = 1 To 6
                                If ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE1 Then
                                    Nodo_1 = d6
                                ElseIf ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE2 Then
                                    Nodo_2 = d6
                                End If
                            Next d6

                            For d6 = 1 To 3
                                If (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE1) AndAlso (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE2) Then
                                    Nodo_3 = ModelData.ElementTypes(Nodo).Nodes(d6)
                                End If
                            Next d6

                            ' PL is the midside node of the loaded edge. Only the ordered pairs
                            ' 1→2, 2→3 and 3→1 set it, so ends given in the other order leave PL
                            ' as it was.
                            If (Nodo_1 = 1 And Nodo_2 = 2) Then
                                PL = 4
                            End If

                            If (Nodo_1 = 2 And Nodo_2 = 3) Then
                                PL = 5
                            End If

                            If (Nodo_1 = 3 And Nodo_2 = 1) Then
                                PL = 6
                            End If

                            Lmn = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            py = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            Lmp = Sqrt(Lmn ^ 2 + py ^ 2)
                            Ax = Lmn / Lmp
                            Ay = py / Lmp
                            Dx = ModelData.NodeTypes(Nodo_3).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            Dy = ModelData.NodeTypes(Nodo_3).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            pDist = Lmp * Lmp
                            px = Lmn * Dx + py * Dy
                            Tk = pDist * Dx - px * Lmn
                            x = pDist * Dy - px * py
                            d = Sqrt(Tk * Tk + x * x)
                            x1 = Tk / d
                            y1 = x / d
                            ' ThickK is the full edge length times thickness here, not half,
                            ' because the three-node shares are fractions of the whole. For q1 =
                            ' q2 = q each end gets 1/6 and the midside 2/3, which adds up to
                            ' ThickK·q, scaled by GravAccel and MaterialProperties(3, material).
                            ThickK = Lmp * ModelData.MaterialTypes(ModelData.ElementTypes(Nodo).MaterialType).Thickness

                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + 1 / 6 * ThickK * x1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + 1 / 6 * ThickK * y1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + 1 / 6 * ThickK * x1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + 1 / 6 * ThickK * y1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            ' For q1 = 0, q2 = 6 and ThickK = 1, the ends get 0 and 1 and the
                            ' midside gets 2/3·0 + 1/3·6 = 2. The total of 3 equals ThickK·(q1 +
                            ' q2)/2.
                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) + 2 / 3 * ThickK * x1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * x1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) + 2 / 3 * ThickK * y1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * y1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)

                        Case 3
                            ' With four corners, two lie off the edge and Nodo_3 keeps the later
                            ' one found. Either gives a normal on the same side when both lie on
                            ' the same side of the edge.
                            For d6 = 1 To 4
                                If ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE1 Then
                                    Nodo_1 = d6
                                ElseIf ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE2 Then
                                    Nodo_2 = d6
                                End If
                            Next d6

                            For d6 = 1 To 4
                                If (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE1) AndAlso (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE2) Then
                                    Nodo_3 = ModelData.ElementTypes(Nodo).Nodes(d6)
                                End If
                            Next d6

                            Lmn = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            py = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            Lmp = Sqrt(Lmn ^ 2 + py ^ 2)
                            Ax = Lmn / Lmp
                            Ay = py / Lmp
                            Dx = ModelData.NodeTypes(Nodo_3).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            Dy = ModelData.NodeTypes(Nodo_3).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            pDist = Lmp * Lmp
                            px = Lmn * Dx + py * Dy
                            Tk = pDist * Dx - px * Lmn
                            x = pDist * Dy - px * py
                            d = Sqrt(Tk * Tk + x * x)
                            x1 = Tk / d
                            y1 = x / d
                            ' Half the edge length times thickness, as in the three-node case.
                            ' With q1 = q2 = q the slope terms vanish and each end gets ThickK·q.
                            ' With q1 = 0, q2 = 3 and ThickK = 1, NODE1 gets 0.5 and NODE2 gets 3
                            ' + 1 = 4.
                            ThickK = 0.5 * Lmp * ModelData.MaterialTypes(ModelData.ElementTypes(Nodo).MaterialType).Thickness

                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + ThickK * x1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 6 * ThickK * x1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + ThickK * y1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 6 * ThickK * y1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + ThickK * x1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * x1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + ThickK * y1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * y1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)

                        Case 4
                            ' The edge ends are searched over all eight nodes, and the off-edge
                            ' node is searched only among corners 1 to 4.
                            For d6 = 1 To 8
                                If ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE1 Then
                                    Nodo_1 = d6
                                ElseIf ModelData.ElementTypes(Nodo).Nodes(d6) = ModelData.DistributedLoads(d3).NODE2 Then
                                    Nodo_2 = d6
                                End If
                            Next d6

                            For d6 = 1 To 4
                                If (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE1) AndAlso (ModelData.ElementTypes(Nodo).Nodes(d6) <> ModelData.DistributedLoads(d3).NODE2) Then
                                    Nodo_3 = ModelData.ElementTypes(Nodo).Nodes(d6)
                                End If
                            Next d6


                            ' The midside node is set only for the ordered pairs 1→2, 2→3, 3→4 and
                            ' 4→1; ends given the other way round leave PL as it was.
                            If (Nodo_1 = 1 And Nodo_2 = 2) Then
                                PL = 5
                            End If

                            If (Nodo_1 = 2 And Nodo_2 = 3) Then
                                PL = 6
                            End If

                            If (Nodo_1 = 3 And Nodo_2 = 4) Then
                                PL = 7
                            End If

                            If (Nodo_1 = 4 And Nodo_2 = 1) Then
                                PL = 8
                            End If

                            Lmn = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            py = ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            Lmp = Sqrt(Lmn ^ 2 + py ^ 2)
                            Ax = Lmn / Lmp
                            Ay = py / Lmp
                            Dx = ModelData.NodeTypes(Nodo_3).x - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).x
                            Dy = ModelData.NodeTypes(Nodo_3).Y - ModelData.NodeTypes(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).Y
                            pDist = Lmp * Lmp
                            px = Lmn * Dx + py * Dy
                            Tk = pDist * Dx - px * Lmn
                            x = pDist * Dy - px * py
                            d = Sqrt(Tk * Tk + x * x)
                            x1 = Tk / d
                            y1 = x / d
                            ' Full edge length times thickness, because the shares below are
                            ' fractions of the whole. For a uniform q they add up to 1/6 + 1/6 +
                            ' 2/3 = 1 times ThickK·q. With q1 = 0, q2 = 6 and ThickK = 1, NODE1
                            ' gets 0, NODE2 gets 1 + 1 = 2 and the midside node gets 2.
                            ThickK = Lmp * ModelData.MaterialTypes(ModelData.ElementTypes(Nodo).MaterialType).Thickness

                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + 1 / 6 * ThickK * x1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_1)).LocalName)) + 1 / 6 * ThickK * y1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + 1 / 6 * ThickK * x1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 6 * ThickK * x1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(Nodo_2)).LocalName)) + 1 / 6 * ThickK * y1 * ModelData.DistributedLoads(d3).q2 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 6 * ThickK * y1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) = gf(Ni(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) + 2 / 3 * ThickK * x1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * x1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)
                            gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) = gf(Nj(ModelData.NodeNums(ModelData.ElementTypes(Nodo).Nodes(PL)).LocalName)) + 2 / 3 * ThickK * y1 * ModelData.DistributedLoads(d3).q1 * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType) + 1 / 3 * ThickK * y1 * (ModelData.DistributedLoads(d3).q2 - ModelData.DistributedLoads(d3).q1) * GravAccel * SimulationState.MaterialProperties(3, ModelData.ElementTypes(Nodo).MaterialType)

                    End Select
                End If
            End If
        Next d3

    End Sub

    ''' <summary>
    ''' Compares Current with Previous over entries 1 to NDoF, returns the squared difference in
    ''' Norm, and sets Converged to 1 or 0. It also copies Current into Previous, so it is meant to
    ''' run once per iteration.
    ''' </summary>
    Sub CheckConvergence(ByRef Current As Double(), ByRef Previous As Double(), ByRef NDoF As Integer, ByRef Tolerance As Double, ByRef Converged As Integer, ByRef Norm As Double)
        Dim d1 As Integer
        ' This value is always replaced by the test at the end.
        Converged = 1
        Norm = 0
        For d1 = 1 To NDoF
            ' Norm sums the squared differences and is returned without taking the root. Previous
            ' is overwritten in the same loop, so a second call with an unchanged Current gives
            ' Norm = 0. NDoF = 0 also leaves Norm at 0.
            Norm = Norm + Abs(Current(d1) - Previous(d1)) ^ 2
            Previous(d1) = Current(d1)
        Next

        ' The test is strict. Differences of 0.3 and 0.4 give Norm = 0.25 and a root of 0.5, so a
        ' Tolerance of 0.5 yields Converged = 0. A Tolerance of 0 or less never converges.
        If Sqrt(Norm) < Tolerance Then
            Converged = 1
        Else
            Converged = 0
        End If

    End Sub


End Module
