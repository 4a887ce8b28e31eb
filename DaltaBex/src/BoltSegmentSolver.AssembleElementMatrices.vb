Partial Module BoltSegmentSolver
    ''' <summary>
    ''' For every active anchor, interpolates values at its two ends inside their host soil elements
    ''' and passes the results on. flag = 1 goes to AssembleFrameElement and any other flag to
    ''' ComputeElementEndForces. An anchor is active when ModelType is StringTable.a(22963) and Stage is at most
    ''' serv. SimulationState.ElementType selects the element shape functions: 1 three-node
    ''' triangle, 2 six-node triangle, 3 four-node quadrilateral, 4 eight-node quadrilateral. Any
    ''' other value matches no case and nothing is passed on.
    ''' </summary>
    Public Sub AssembleElementMatrices(ByRef serv As Integer, ByRef nodi() As Double, ByRef F As Double(,), ByRef flag As Integer, Optional ByRef HH As Double(,) = Nothing)
        ' IKSI is the column offset into Displacements1 for stage serv, computed the same way in
        ' every branch. Being Short, it holds 2*serv-2 only while serv is at most 16384. serv = 0
        ' would give IKSI = -2 and a first column index of -1.
        Dim IKSI As Short
        ' B holds the shape-function weights, one row per anchor end and one column per element
        ' node. Each branch re-dimensions it to its own node count: 3, 6, 4 or 8 columns.
        Dim B(,), G(,), o(,) As Double
        ' For triangles, Fi1 and Fi2 are the area coordinates of nodes 1 and 2 at end 1, and Fi3
        ' and Fi4 the same at end 2. The third coordinate is always formed as 1 minus the pair.
        ' For quadrilaterals, Fi3 and Fi4 hold end 2's ξ and η.
        Dim Fi1, Fi2, Fi3, Fi4 As Double
        ' Last indexes BoltElementTypes and reaches both callees as the anchor's table index.
        ' Being Short, it cannot count past 32767.
        Dim Last As Short
        ' IKS is also Short. It grows by at most one per pass of the loop, so it never exceeds
        ' Last.
        Dim IKS As Short
        ' A is the interpolation matrix, and X and N are column vectors gathered from
        ' Displacements1 and nodi. V and u receive the products of A with X and with N. All five
        ' are re-dimensioned for each active anchor, so no values carry over from one anchor to
        ' the next.
        Dim X(,), A(,), V(,), N(,), u(,) As Double
        ' KI and j only drive the loops that clear A: KI over its four rows and j over its
        ' columns.
        Dim KI, j As Short
        ' XI1, Y1, XI2 and Y2 are compared against NodeTypes x and Y in every weight formula, so
        ' both must share one origin and unit.
        Dim XI1, Y1, XI2, Y2 As Double
        ' Fi11 to Fi14 are the x coefficients and Fi21 to Fi24 the y coefficients of the bilinear
        ' map used by the quadrilateral cases. They are overwritten for end 2 once end 1's weights
        ' are in A. The triangle cases never read them.
        Dim Fi11, Fi12, Fi13, Fi14, Fi21, Fi22, Fi23, Fi24 As Double
        ' A1, B1 and C1 are the coefficients of the quadratic in η, and Fi2a and Fi2b are its two
        ' roots before one is chosen. Both quadrilateral ends reuse these variables.
        Dim A1, B1, C1, Fi2a, Fi2b As Double
        ' tt, LJP and IKSJ carry the dimensions handed to MultiplyAccumulate. LJP always equals
        ' the length of X and N for the element type: 12, 24, 16 or 32.
        Dim tt, LJP, IKSJ As Integer
        ' IKS is the 1-based ordinal of the anchor among those passing the filter, in
        ' BoltElementTypes order, and both callees receive it. Changing the filter or the loop order
        ' renumbers every later anchor.
        IKS = 0
        ' Index 0 of BoltElementTypes is never visited. With only index 0 present, the body does not
        ' run.
        For Last = 1 To UBound(ModelData.BoltElementTypes)
            ' End 1 lies in PlaneElement(1) and end 2 in PlaneElement(2). These coordinates are
            ' read for every anchor, including ones the stage filter then skips.
            XI1 = ModelData.BoltElementTypes(Last).x(1)
            Y1 = ModelData.BoltElementTypes(Last).Y(1)
            ' End 2 uses index 2 of the same arrays, so every anchor's x and Y must have at least
            ' two entries.
            XI2 = ModelData.BoltElementTypes(Last).x(2)
            Y2 = ModelData.BoltElementTypes(Last).Y(2)
            ' ElementType is read again for each anchor but applies to both host elements alike.
            ' The chosen branch assumes that PlaneElement(1) and PlaneElement(2) both have that
            ' many nodes, in the order it expects.
            Select Case SimulationState.ElementType
                ' Three-node triangle: linear weights taken directly from area coordinates, with
                ' two values per node and six per element.
                Case 1
                    ' And evaluates both sides. Stage <= serv keeps an anchor active in every
                    ' stage from its installation stage on.
                    If ModelData.BoltElementTypes(Last).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(Last).Stage <= serv Then
                        ' ReDim without Preserve gives fresh arrays whose entries start at zero.
                        ' Index 0 of each dimension exists but is never written here. Positions 1
                        ' to 12 hold three nodes of each element, two values per node.
                        ReDim X(12, 1)
                        ' A has one row per output value and one column per entry of X, so its 12
                        ' columns line up with the 12 rows of X and N.
                        ReDim A(4, 12)
                        ' V and u get one entry per row of A.
                        ReDim V(4, 1)
                        ReDim N(12, 1)
                        ReDim u(4, 1)
                        ' Every entry of A outside the interpolation weights must be zero, because
                        ' each row of A is multiplied against the full nodal vector of both
                        ' elements.
                        For KI = 1 To 4
                            ' j stops at 12, the last column of A. Column 0 is left as ReDim made
                            ' it.
                            For j = 1 To 12
                                A(KI, j) = 0.0#
                            Next
                        Next
                        ' Incremented before the geometry work, so IKS already holds this anchor's
                        ' ordinal when the callee runs.
                        IKS = IKS + 1
                        ' B has one row per end and three columns, one weight per triangle node.
                        ReDim B(2, 3)
                        ' G and o have one row per corner and one column per end.
                        ReDim G(3, 2)
                        ReDim o(3, 2)
                        ' G holds node x and o holds node y. The first index is the local node;
                        ' the second selects end 1 or end 2.
                        G(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).x
                        ' Each lookup goes anchor, then host element, then node number, then node.
                        ' A node number outside NodeTypes fails here, before Displacements1 or
                        ' nodi is read.
                        o(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).Y
                        G(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).x
                        o(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).Y
                        G(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).x
                        o(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).Y
                        ' The second column repeats the lookup for PlaneElement(2). When both ends
                        ' lie in one element the two columns are identical, yet each end still
                        ' gets its own weights from its own coordinates.
                        G(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).x
                        o(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).Y
                        G(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).x
                        o(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).Y
                        G(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).x
                        o(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).Y
                        ' Area coordinates of end 1 come from Cramer's rule. The shared
                        ' denominator is x1(y3-y2) + x2(y1-y3) + x3(y2-y1), a signed double area,
                        ' so the weights do not depend on whether the nodes run clockwise. A
                        ' degenerate triangle makes it zero and, with Double division, yields
                        ' Infinity or NaN rather than an exception. Example: corners
                        ' (0,0),(1,0),(0,1) with end (0.25,0.25) give denominator -1, Fi1 = 0.5,
                        ' Fi2 = 0.25.
                        Fi1 = (-o(2, 1) * XI1 + G(3, 1) * o(2, 1) + o(3, 1) * XI1 + G(2, 1) * Y1 - G(2, 1) * o(3, 1) - G(3, 1) * Y1) / (-G(1, 1) * o(2, 1) + G(1, 1) * o(3, 1) + G(3, 1) * o(2, 1) + G(2, 1) * o(1, 1) - G(2, 1) * o(3, 1) - G(3, 1) * o(1, 1))
                        ' Fi2 is the weight of node 2. It equals 1 when end 1 sits on node 2 and 0
                        ' anywhere on the edge from node 1 to node 3. Only the numerator differs
                        ' from Fi1's; the denominator is the same expression.
                        Fi2 = (o(1, 1) * XI1 - G(3, 1) * o(1, 1) - o(3, 1) * XI1 - G(1, 1) * Y1 + G(1, 1) * o(3, 1) + G(3, 1) * Y1) / (-G(1, 1) * o(2, 1) + G(1, 1) * o(3, 1) + G(3, 1) * o(2, 1) + G(2, 1) * o(1, 1) - G(2, 1) * o(3, 1) - G(3, 1) * o(1, 1))
                        ' Row 1 of B keeps end 1's weights in node order 1, 2, 3, the same order
                        ' that A's columns and X's rows follow.
                        B(1, 1) = Fi1
                        B(1, 2) = Fi2
                        ' The third weight closes the sum to 1, so constants are interpolated
                        ' exactly. Nothing checks that the end lies inside the element; outside it
                        ' a weight turns negative and values are extrapolated. Example continued:
                        ' 1 - 0.5 - 0.25 = 0.25.
                        B(1, 3) = 1 - Fi1 - Fi2
                        ' Row 1 of A interpolates x-components (odd columns) and row 2
                        ' y-components (even columns). Columns 1 to 6 belong to PlaneElement(1),
                        ' and this column order must match the order in which X and N are filled
                        ' below.
                        A(1, 1) = B(1, 1)
                        ' Each node takes two adjacent columns, so node k of PlaneElement(1) uses
                        ' columns 2k-1 and 2k. Node 2 therefore starts at column 3.
                        A(1, 3) = B(1, 2)
                        A(1, 5) = B(1, 3)
                        ' Row 2 reuses the same weights in the even columns, so both values at end
                        ' 1 are interpolated with identical weights.
                        A(2, 2) = B(1, 1)
                        A(2, 4) = B(1, 2)
                        A(2, 6) = B(1, 3)
                        ' Same area-coordinate formulas for end 2, using the second column of G
                        ' and o.
                        Fi3 = (-o(2, 2) * XI2 + G(3, 2) * o(2, 2) + o(3, 2) * XI2 + G(2, 2) * Y2 - G(2, 2) * o(3, 2) - G(3, 2) * Y2) / (-G(1, 2) * o(2, 2) + G(1, 2) * o(3, 2) + G(3, 2) * o(2, 2) + G(2, 2) * o(1, 2) - G(2, 2) * o(3, 2) - G(3, 2) * o(1, 2))
                        ' Example: for the triangle (0,0),(1,0),(0,1) with end 2 at (0,0.5), the
                        ' denominator is -1, Fi3 = 0.5 and Fi4 = 0. The third weight is then 0.5,
                        ' which splits end 2 evenly between nodes 1 and 3 on their shared edge.
                        Fi4 = (o(1, 2) * XI2 - G(3, 2) * o(1, 2) - o(3, 2) * XI2 - G(1, 2) * Y2 + G(1, 2) * o(3, 2) + G(3, 2) * Y2) / (-G(1, 2) * o(2, 2) + G(1, 2) * o(3, 2) + G(3, 2) * o(2, 2) + G(2, 2) * o(1, 2) - G(2, 2) * o(3, 2) - G(3, 2) * o(1, 2))
                        B(2, 1) = Fi3
                        B(2, 2) = Fi4
                        B(2, 3) = 1 - Fi3 - Fi4
                        ' Rows 3 and 4 serve end 2 and read columns 7 to 12, the nodes of
                        ' PlaneElement(2).
                        A(3, 7) = B(2, 1)
                        ' Node k of PlaneElement(2) uses columns 2k+5 and 2k+6, so its node 2
                        ' lands in columns 9 and 10.
                        A(3, 9) = B(2, 2)
                        A(3, 11) = B(2, 3)
                        ' Row 4 takes end 2's weights in the even columns 8, 10 and 12.
                        A(4, 8) = B(2, 1)
                        A(4, 10) = B(2, 2)
                        A(4, 12) = B(2, 3)
                        ' Stage serv reads Displacements1 columns 2*serv-1 and 2*serv; serv = 3 reads
                        ' columns 5 and 6.
                        IKSI = 2 * serv - 2
                        ' Displacements1 rows are offset by one from node numbers, so node k is row k+1.
                        ' Every value is divided by 100 before interpolation; a stored 250 enters
                        ' as 2.5.
                        X(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        ' Displacements1 must have a row for every node number plus one, and at
                        ' least 2*serv columns. An element node beyond those bounds fails here.
                        X(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        ' Rows 7 to 12 read PlaneElement(2)'s nodes from the same stage columns,
                        ' 1+IKSI and 2+IKSI.
                        X(7, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        X(8, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(9, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(10, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(11, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(12, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        ' nodi stores two entries per node, 2k-1 then 2k, in the same component
                        ' order as A's odd and even columns. Node 7 uses entries 13 and 14.
                        N(1, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) - 1)
                        ' Unlike Displacements1, nodi carries no offset, so node numbers must
                        ' start at 1; node 0 would index nodi(-1). nodi needs at least twice the
                        ' largest node number of the two elements.
                        N(2, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1))
                        N(3, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) - 1)
                        N(4, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2))
                        N(5, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) - 1)
                        N(6, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3))
                        ' Entries 7 to 12 come from PlaneElement(2) in the same node order as X,
                        ' so u and V share one layout.
                        N(7, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) - 1)
                        N(8, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1))
                        N(9, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) - 1)
                        N(10, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2))
                        N(11, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) - 1)
                        N(12, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3))
                        ' Both products pass 4 rows, the column count of A, and 1 column; only the
                        ' variables carrying these values are shuffled between the calls. V and u
                        ' were just ReDim'd to zero, so they hold the product whether the routine
                        ' adds into or overwrites its target.
                        tt = 4
                        ' LJP is the shared inner dimension: the columns of A and the rows of X.
                        LJP = 12
                        ' IKSJ = 1 is the single column of X and V.
                        IKSJ = 1
                        ' V(1,1) and V(2,1) are the interpolated Displacements1 components at end 1, and
                        ' V(3,1) and V(4,1) those at end 2.
                        MultiplyAccumulate(A, X, tt, LJP, IKSJ, V)
                        ' All three are reassigned, LJP included even though it stays 12, so the
                        ' second call does not depend on what the first call left in these
                        ' variables.
                        IKSJ = 4
                        LJP = 12
                        tt = 1
                        ' u holds the interpolated nodi values at the two ends, in the same
                        ' four-row layout as V.
                        MultiplyAccumulate(A, N, IKSJ, LJP, tt, u)
                        ' HH reaches only ComputeElementEndForces; with flag = 1 it is not used.
                        If flag = 1 Then
                            ' F is neither read nor written here. It is handed on for each active
                            ' anchor in turn, so anything that builds up in it across anchors
                            ' comes from the callee. The callee gets both Last and IKS, and they
                            ' differ once any earlier anchor has been skipped.
                            AssembleFrameElement(V, serv, Last, IKS, u, F)
                        Else
                            ' HH is passed on as received. When the caller omits it, the callee
                            ' receives Nothing.
                            ComputeElementEndForces(V, serv, Last, IKS, u, F, HH)
                        End If
                    End If
                ' Six-node triangle: the same steps as the three-node case, but with quadratic
                ' weights and 12 values per element.
                Case 2
                    ' The filter is identical in all four cases, so for element types 1 to 4 the
                    ' same anchors count toward IKS.
                    If ModelData.BoltElementTypes(Last).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(Last).Stage <= serv Then
                        ' Six nodes per element give 12 entries per element and 24 for the pair.
                        ReDim X(24, 1)
                        ' A widens to 24 columns to match X and N.
                        ReDim A(4, 24)
                        ReDim V(4, 1)
                        ReDim N(24, 1)
                        ReDim u(4, 1)
                        ' Same clearing as in Case 1, now across 24 columns.
                        For KI = 1 To 4
                            For j = 1 To 24
                                A(KI, j) = 0.0#
                            Next
                        Next
                        ' Incremented at the same point as in Case 1, so an anchor gets the same
                        ' ordinal whichever element type is chosen.
                        IKS = IKS + 1
                        ' Six weights per end, in node order: three corners, then three midside
                        ' nodes.
                        ReDim B(2, 6)
                        ' G and o keep the Case 1 size of three corners by two ends.
                        ReDim G(3, 2)
                        ReDim o(3, 2)
                        G(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).x
                        o(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).Y
                        G(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).x
                        o(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).Y
                        G(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).x
                        o(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).Y
                        G(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).x
                        o(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).Y
                        G(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).x
                        o(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).Y
                        G(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).x
                        o(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).Y
                        ' Area coordinates come from the three corner nodes only. The quadratic
                        ' interpolation is therefore exact only when Nodes(4) to Nodes(6) sit at
                        ' the edge midpoints.
                        Fi1 = (-o(2, 1) * XI1 + G(3, 1) * o(2, 1) + o(3, 1) * XI1 + G(2, 1) * Y1 - G(2, 1) * o(3, 1) - G(3, 1) * Y1) / (-G(1, 1) * o(2, 1) + G(1, 1) * o(3, 1) + G(3, 1) * o(2, 1) + G(2, 1) * o(1, 1) - G(2, 1) * o(3, 1) - G(3, 1) * o(1, 1))
                        ' As in Case 1, Fi1 and Fi2 are the area coordinates of nodes 1 and 2.
                        ' Here they are not the weights themselves but inputs to the quadratic
                        ' functions below.
                        Fi2 = (o(1, 1) * XI1 - G(3, 1) * o(1, 1) - o(3, 1) * XI1 - G(1, 1) * Y1 + G(1, 1) * o(3, 1) + G(3, 1) * Y1) / (-G(1, 1) * o(2, 1) + G(1, 1) * o(3, 1) + G(3, 1) * o(2, 1) + G(2, 1) * o(1, 1) - G(2, 1) * o(3, 1) - G(3, 1) * o(1, 1))
                        ' Six-node triangle functions. Corners use L(2L-1); B(1,4), B(1,5) and
                        ' B(1,6) belong to the midside nodes on edges 1-2, 2-3 and 3-1, so
                        ' Nodes(4), Nodes(5) and Nodes(6) must follow that order. At the centroid
                        ' each corner gets -1/9 and each midside 4/9, summing to 1.
                        B(1, 1) = Fi1 * (2 * Fi1 - 1)
                        ' B(1,2) is 1 at node 2 and 0 at the other five nodes. Each of the six
                        ' functions vanishes at every node but its own.
                        B(1, 2) = Fi2 * (2 * Fi2 - 1)
                        ' The third area coordinate is formed inline as 1 - Fi1 - Fi2 rather than
                        ' stored.
                        B(1, 3) = (1 - Fi1 - Fi2) * (2 * (1 - Fi1 - Fi2) - 1)
                        ' Example: at the midpoint of edge 1-2, Fi1 = Fi2 = 0.5 and the third
                        ' coordinate is 0. That gives B(1,4) = 4·0.5·0.5 = 1, and every corner
                        ' weight is 0.5·(2·0.5-1) = 0 or 0·(-1) = 0.
                        B(1, 4) = 4 * Fi1 * Fi2
                        B(1, 5) = 4 * Fi2 * (1 - Fi1 - Fi2)
                        B(1, 6) = 4 * (1 - Fi1 - Fi2) * Fi1
                        ' Odd columns 1 to 11 take the x-components of the six nodes of
                        ' PlaneElement(1), and even columns 2 to 12 the y-components.
                        A(1, 1) = B(1, 1)
                        ' Node k of PlaneElement(1) again takes columns 2k-1 and 2k, so midside
                        ' node 4 uses columns 7 and 8.
                        A(1, 3) = B(1, 2)
                        A(1, 5) = B(1, 3)
                        ' Columns 7, 9 and 11 carry the midside weights, matching X rows 7, 9 and
                        ' 11, which are filled from Nodes(4), Nodes(5) and Nodes(6).
                        A(1, 7) = B(1, 4)
                        A(1, 9) = B(1, 5)
                        A(1, 11) = B(1, 6)
                        ' Row 2 uses the same six weights in the even columns 2 to 12.
                        A(2, 2) = B(1, 1)
                        A(2, 4) = B(1, 2)
                        A(2, 6) = B(1, 3)
                        A(2, 8) = B(1, 4)
                        A(2, 10) = B(1, 5)
                        A(2, 12) = B(1, 6)
                        ' End 2's area coordinates come from PlaneElement(2)'s three corners and
                        ' XI2, Y2.
                        Fi3 = (-o(2, 2) * XI2 + G(3, 2) * o(2, 2) + o(3, 2) * XI2 + G(2, 2) * Y2 - G(2, 2) * o(3, 2) - G(3, 2) * Y2) / (-G(1, 2) * o(2, 2) + G(1, 2) * o(3, 2) + G(3, 2) * o(2, 2) + G(2, 2) * o(1, 2) - G(2, 2) * o(3, 2) - G(3, 2) * o(1, 2))
                        Fi4 = (o(1, 2) * XI2 - G(3, 2) * o(1, 2) - o(3, 2) * XI2 - G(1, 2) * Y2 + G(1, 2) * o(3, 2) + G(3, 2) * Y2) / (-G(1, 2) * o(2, 2) + G(1, 2) * o(3, 2) + G(3, 2) * o(2, 2) + G(2, 2) * o(1, 2) - G(2, 2) * o(3, 2) - G(3, 2) * o(1, 2))
                        ' Row 2 of B repeats the six quadratic functions with Fi3, Fi4 and 1 - Fi3
                        ' - Fi4 in place of end 1's coordinates.
                        B(2, 1) = Fi3 * (2 * Fi3 - 1)
                        B(2, 2) = Fi4 * (2 * Fi4 - 1)
                        B(2, 3) = (1 - Fi3 - Fi4) * (2 * (1 - Fi3 - Fi4) - 1)
                        ' Example: if end 2 lies on node 1 of PlaneElement(2), Fi3 = 1 and Fi4 =
                        ' 0. Then B(2,1) = 1, and every other weight, B(2,4) = 4·1·0 included, is
                        ' 0.
                        B(2, 4) = 4 * Fi3 * Fi4
                        B(2, 5) = 4 * Fi4 * (1 - Fi3 - Fi4)
                        B(2, 6) = 4 * (1 - Fi3 - Fi4) * Fi3
                        ' End 2 starts at column 13, after the 12 entries of PlaneElement(1).
                        A(3, 13) = B(2, 1)
                        ' Node k of PlaneElement(2) uses columns 2k+11 and 2k+12, so its node 2
                        ' lands in columns 15 and 16.
                        A(3, 15) = B(2, 2)
                        A(3, 17) = B(2, 3)
                        A(3, 19) = B(2, 4)
                        A(3, 21) = B(2, 5)
                        A(3, 23) = B(2, 6)
                        ' Row 4 takes the even columns 14 to 24.
                        A(4, 14) = B(2, 1)
                        A(4, 16) = B(2, 2)
                        A(4, 18) = B(2, 3)
                        A(4, 20) = B(2, 4)
                        A(4, 22) = B(2, 5)
                        A(4, 24) = B(2, 6)
                        ' Same offset as in Case 1. serv = 1 gives IKSI = 0, so stage 1 reads
                        ' columns 1 and 2.
                        IKSI = 2 * serv - 2
                        ' This case adds Nodes(4) to Nodes(6) of each element, so Displacements1
                        ' must also have rows for the midside node numbers.
                        X(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        X(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        ' Rows 7 to 12 hold the midside nodes of PlaneElement(1), which A weights
                        ' with B(1,4) to B(1,6).
                        X(7, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) + 1, 1 + IKSI)) / 100.0#
                        X(8, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) + 1, 2 + IKSI)) / 100.0#
                        X(9, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5) + 1, 1 + IKSI)) / 100.0#
                        X(10, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5) + 1, 2 + IKSI)) / 100.0#
                        X(11, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6) + 1, 1 + IKSI)) / 100.0#
                        X(12, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6) + 1, 2 + IKSI)) / 100.0#
                        ' Row 13 begins PlaneElement(2), the same position where end 2's weights
                        ' start in A.
                        X(13, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        X(14, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(15, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(16, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(17, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(18, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        X(19, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) + 1, 1 + IKSI)) / 100.0#
                        X(20, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) + 1, 2 + IKSI)) / 100.0#
                        X(21, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5) + 1, 1 + IKSI)) / 100.0#
                        X(22, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5) + 1, 2 + IKSI)) / 100.0#
                        X(23, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6) + 1, 1 + IKSI)) / 100.0#
                        X(24, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6) + 1, 2 + IKSI)) / 100.0#
                        ' nodi is read in the same 2k-1, 2k layout and must cover the midside node
                        ' numbers too.
                        N(1, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) - 1)
                        N(2, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1))
                        N(3, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) - 1)
                        N(4, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2))
                        N(5, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) - 1)
                        N(6, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3))
                        N(7, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) - 1)
                        N(8, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4))
                        N(9, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5) - 1)
                        N(10, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5))
                        N(11, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6) - 1)
                        N(12, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6))
                        ' Entries 13 to 24 come from PlaneElement(2)'s six nodes, in the order
                        ' used for X.
                        N(13, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) - 1)
                        N(14, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1))
                        N(15, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) - 1)
                        N(16, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2))
                        N(17, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) - 1)
                        N(18, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3))
                        N(19, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) - 1)
                        N(20, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4))
                        N(21, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5) - 1)
                        N(22, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5))
                        N(23, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6) - 1)
                        N(24, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6))
                        ' First product: tt = 4 rows, LJP = 24 shared, IKSJ = 1 column.
                        tt = 4
                        LJP = 24
                        IKSJ = 1
                        MultiplyAccumulate(A, X, tt, LJP, IKSJ, V)
                        ' Second product: IKSJ and tt swap roles as in Case 1, and LJP is again
                        ' 24.
                        IKSJ = 4
                        LJP = 24
                        tt = 1
                        MultiplyAccumulate(A, N, IKSJ, LJP, tt, u)
                        ' V and u have the bounds (4, 1) in every case, so both callees receive
                        ' the same shapes whatever the element type. Only the weights behind the
                        ' values differ.
                        If flag = 1 Then
                            AssembleFrameElement(V, serv, Last, IKS, u, F)
                        Else
                            ComputeElementEndForces(V, serv, Last, IKS, u, F, HH)
                        End If
                    End If
                ' Four-node quadrilateral: the weights come from natural coordinates ξ and η,
                ' found by inverting the bilinear map rather than from a closed formula as for
                ' triangles.
                Case 3
                    ' Same filter as in the triangle cases.
                    If ModelData.BoltElementTypes(Last).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(Last).Stage <= serv Then
                        ' Four nodes per element give 8 entries per element and 16 for the pair.
                        ReDim X(16, 1)
                        ' A gets 16 columns to match X and N.
                        ReDim A(4, 16)
                        ReDim V(4, 1)
                        ReDim N(16, 1)
                        ReDim u(4, 1)
                        ' Clears all 16 columns of A.
                        For KI = 1 To 4
                            For j = 1 To 16
                                A(KI, j) = 0.0#
                            Next
                        Next
                        ' Incremented at the same point as in the other cases.
                        IKS = IKS + 1
                        ' Four weights per end, one per corner.
                        ReDim B(2, 4)
                        ' G and o now need a fourth corner row, which the triangle sizes lack.
                        ReDim G(4, 2)
                        ReDim o(4, 2)
                        ' Nodes(1) to Nodes(4) must run around the element in turn, matching the
                        ' corner order given for the inverse map below.
                        G(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).x
                        o(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).Y
                        G(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).x
                        o(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).Y
                        G(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).x
                        o(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).Y
                        G(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4)).x
                        o(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4)).Y
                        G(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).x
                        o(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).Y
                        G(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).x
                        o(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).Y
                        G(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).x
                        o(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).Y
                        G(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4)).x
                        o(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4)).Y
                        ' Inverse bilinear map for end 1. With x = (Fi11 + ξ·Fi13 + η·Fi12 +
                        ' ξη·Fi14) / 4, nodes 1 to 4 map to the natural corners (-1,-1), (1,-1),
                        ' (1,1), (-1,1). In this case Fi1 and Fi2 hold ξ and η, not area
                        ' coordinates.
                        Fi11 = G(1, 1) + G(2, 1) + G(3, 1) + G(4, 1)
                        ' Fi12 is the η coefficient of x: nodes 3 and 4 on the top edge minus
                        ' nodes 1 and 2 on the bottom edge.
                        Fi12 = -G(1, 1) - G(2, 1) + G(3, 1) + G(4, 1)
                        ' Fi13 is the ξ coefficient of x: nodes 2 and 3 at ξ = 1 minus nodes 1 and
                        ' 4.
                        Fi13 = -G(1, 1) + G(2, 1) + G(3, 1) - G(4, 1)
                        ' Fi14 is the ξη coefficient of x. It is zero when opposite corners have
                        ' equal x sums, x1 + x3 = x2 + x4.
                        Fi14 = G(1, 1) - G(2, 1) + G(3, 1) - G(4, 1)
                        ' Fi21 is the sum of the corner y values, so Fi21/4 is the y value at ξ =
                        ' η = 0.
                        Fi21 = o(1, 1) + o(2, 1) + o(3, 1) + o(4, 1)
                        Fi23 = -o(1, 1) - o(2, 1) + o(3, 1) + o(4, 1)
                        ' For y the naming is crossed. Fi22 is the ξ coefficient and Fi23 the η
                        ' coefficient, the reverse of Fi13 and Fi12 for x. A1, B1 and C1 depend on
                        ' this pairing.
                        Fi22 = -o(1, 1) + o(2, 1) + o(3, 1) - o(4, 1)
                        ' Fi24 is the ξη coefficient of y, playing the same role as Fi14 for x.
                        Fi24 = o(1, 1) - o(2, 1) + o(3, 1) - o(4, 1)
                        ' Eliminating ξ from the x and y equations leaves A1·η² + B1·η + C1 = 0.
                        ' Example: unit square (0,0),(1,0),(1,1),(0,1) with end (0.75,0.25) gives
                        ' A1 = 0, B1 = 4, C1 = 2, so η = -0.5.
                        A1 = Fi14 * Fi23 - Fi24 * Fi12
                        ' B1 and C1 carry the end's coordinates XI1 and Y1. A1 depends only on the
                        ' corners, so it is the same for every point in that element.
                        B1 = Fi21 * Fi14 + Fi13 * Fi23 - Fi12 * Fi22 + 4 * XI1 * Fi24 - Fi11 * Fi24 - 4 * Y1 * Fi14
                        C1 = Fi21 * Fi13 + 4 * Fi22 * XI1 - Fi22 * Fi11 - 4 * Y1 * Fi13
                        ' A1 is zero when Fi14 and Fi24 both vanish, as in a parallelogram. The
                        ' equation is then linear in η.
                        If Math.Abs(A1) >= 0.0000000001 Then
                            ' A negative discriminant makes Math.Sqrt return NaN. Both range tests
                            ' then fail and NaN reaches the weights.
                            Fi2a = (-B1 + Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            ' Fi2a takes +√ and Fi2b takes −√. Which of the two is larger depends
                            ' on the sign of A1, so Fi2a is not always the upper root.
                            Fi2b = (-B1 - Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            ' The root inside [-1, 1] is preferred. Otherwise the other root is
                            ' taken with no range check, so an end outside the element yields an
                            ' extrapolated coordinate.
                            If Fi2a >= -1 And Fi2a <= 1 Then Fi2 = Fi2a Else Fi2 = Fi2b
                        Else
                            ' Reached when A1 is zero or negligibly small, where the equation reduces to
                            ' B1·η + C1 = 0. B1 = 0 would give Infinity or NaN.
                            If Math.Abs(A1) < 0.0000000001 Then
                                Fi2 = -C1 / B1
                            End If
                        End If
                        ' ξ comes from the x equation. A zero denominator Fi13 + η·Fi14 gives
                        ' Infinity or NaN. Example continued: (3 - 2) / 2 = 0.5.
                        Fi1 = (4 * XI1 - (Fi11 + Fi2 * Fi12)) / (Fi13 + Fi2 * Fi14)
                        ' Bilinear weights. VB's / is floating-point division, so 1 / 4 is 0.25,
                        ' not 0. Example continued: ξ = 0.5 and η = -0.5 give 0.1875, 0.5625,
                        ' 0.1875 and 0.0625, which sum to 1.
                        B(1, 1) = 1 / 4 * (1 - Fi1) * (1 - Fi2)
                        ' Each bilinear weight is 1 at its own corner and 0 at the other three.
                        ' B(1,2) is 1 at ξ = 1, η = -1, node 2's corner.
                        B(1, 2) = 1 / 4 * (1 + Fi1) * (1 - Fi2)
                        B(1, 3) = 1 / 4 * (1 + Fi1) * (1 + Fi2)
                        B(1, 4) = 1 / 4 * (1 - Fi1) * (1 + Fi2)
                        ' Same column layout as the triangles: node k of PlaneElement(1) in
                        ' columns 2k-1 and 2k, now for k = 1 to 4.
                        A(1, 1) = B(1, 1)
                        A(1, 3) = B(1, 2)
                        A(1, 5) = B(1, 3)
                        A(1, 7) = B(1, 4)
                        ' Row 2 reuses the four weights in the even columns 2 to 8.
                        A(2, 2) = B(1, 1)
                        A(2, 4) = B(1, 2)
                        A(2, 6) = B(1, 3)
                        A(2, 8) = B(1, 4)
                        ' Same inverse map for end 2. The results go to Fi3 (ξ) and Fi4 (η),
                        ' leaving end 1's Fi1 and Fi2 untouched.
                        Fi11 = G(1, 2) + G(2, 2) + G(3, 2) + G(4, 2)
                        ' Fi11 to Fi24 are overwritten here with PlaneElement(2)'s corners. End
                        ' 1's weights already sit in rows 1 and 2 of A, so nothing later needs the
                        ' old values.
                        Fi12 = -G(1, 2) - G(2, 2) + G(3, 2) + G(4, 2)
                        Fi13 = -G(1, 2) + G(2, 2) + G(3, 2) - G(4, 2)
                        Fi14 = G(1, 2) - G(2, 2) + G(3, 2) - G(4, 2)
                        Fi21 = o(1, 2) + o(2, 2) + o(3, 2) + o(4, 2)
                        Fi23 = -o(1, 2) - o(2, 2) + o(3, 2) + o(4, 2)
                        Fi22 = -o(1, 2) + o(2, 2) + o(3, 2) - o(4, 2)
                        Fi24 = o(1, 2) - o(2, 2) + o(3, 2) - o(4, 2)
                        ' A1, B1 and C1 are rebuilt in the same way from end 2's element and from
                        ' XI2 and Y2.
                        A1 = Fi14 * Fi23 - Fi24 * Fi12
                        B1 = Fi21 * Fi14 + Fi13 * Fi23 - Fi12 * Fi22 + 4 * XI2 * Fi24 - Fi11 * Fi24 - 4 * Y2 * Fi14
                        C1 = Fi21 * Fi13 + 4 * Fi22 * XI2 - Fi22 * Fi11 - 4 * Y2 * Fi13
                        ' The threshold is absolute. A1 is a product of coordinate differences, so
                        ' it scales with the square of element size: the same shape with every
                        ' coordinate ten times smaller has an A1 one hundred times smaller.
                        If Math.Abs(A1) >= 0.0000000001 Then
                            Fi2a = (-B1 + Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            Fi2b = (-B1 - Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            ' The root is chosen by the same rule as for end 1, so an end 2
                            ' outside its element is handled the same way.
                            If Fi2a >= -1 And Fi2a <= 1 Then Fi4 = Fi2a Else Fi4 = Fi2b
                        Else
                            If Math.Abs(A1) < 0.0000000001 Then
                                Fi4 = -C1 / B1
                            End If
                        End If
                        ' Back-substitution into the x equation, as for end 1, now with Fi4 as η;
                        ' Fi3 receives ξ.
                        Fi3 = (4 * XI2 - (Fi11 + Fi4 * Fi12)) / (Fi13 + Fi4 * Fi14)
                        ' These four weights follow end 1's corner order, now evaluated at end 2's
                        ' ξ and η.
                        B(2, 1) = 1 / 4 * (1 - Fi3) * (1 - Fi4)
                        B(2, 2) = 1 / 4 * (1 + Fi3) * (1 - Fi4)
                        B(2, 3) = 1 / 4 * (1 + Fi3) * (1 + Fi4)
                        B(2, 4) = 1 / 4 * (1 - Fi3) * (1 + Fi4)
                        ' End 2 starts at column 9, after the 8 entries of PlaneElement(1).
                        A(3, 9) = B(2, 1)
                        ' Node k of PlaneElement(2) uses columns 2k+7 and 2k+8, so its node 2
                        ' lands in columns 11 and 12.
                        A(3, 11) = B(2, 2)
                        A(3, 13) = B(2, 3)
                        A(3, 15) = B(2, 4)
                        ' Row 4 takes the even columns 10 to 16.
                        A(4, 10) = B(2, 1)
                        A(4, 12) = B(2, 2)
                        A(4, 14) = B(2, 3)
                        A(4, 16) = B(2, 4)
                        ' Same stage offset as in the other cases.
                        IKSI = 2 * serv - 2
                        ' The 16 rows of X follow nodes 1 to 4 of PlaneElement(1), then nodes 1 to
                        ' 4 of PlaneElement(2).
                        X(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        X(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        X(7, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) + 1, 1 + IKSI)) / 100.0#
                        X(8, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) + 1, 2 + IKSI)) / 100.0#
                        ' Row 9 begins PlaneElement(2), matching the column where rows 3 and 4 of
                        ' A start.
                        X(9, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        X(10, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(11, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(12, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(13, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(14, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        X(15, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) + 1, 1 + IKSI)) / 100.0#
                        X(16, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) + 1, 2 + IKSI)) / 100.0#
                        ' nodi is read in the same 2k-1, 2k layout; entries 9 to 16 come from
                        ' PlaneElement(2).
                        N(1, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) - 1)
                        N(2, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1))
                        N(3, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) - 1)
                        N(4, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2))
                        N(5, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) - 1)
                        N(6, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3))
                        N(7, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) - 1)
                        N(8, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4))
                        N(9, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) - 1)
                        N(10, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1))
                        N(11, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) - 1)
                        N(12, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2))
                        N(13, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) - 1)
                        N(14, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3))
                        N(15, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) - 1)
                        N(16, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4))
                        ' First product dimensions: 4 rows, 16 shared, 1 column.
                        tt = 4
                        LJP = 16
                        IKSJ = 1
                        MultiplyAccumulate(A, X, tt, LJP, IKSJ, V)
                        ' Second product with the carriers swapped as in the other cases, and LJP
                        ' again 16.
                        IKSJ = 4
                        LJP = 16
                        tt = 1
                        MultiplyAccumulate(A, N, IKSJ, LJP, tt, u)
                        ' Dispatch is the same as in the triangle cases. Only the way the weights
                        ' were derived differs.
                        If flag = 1 Then
                            AssembleFrameElement(V, serv, Last, IKS, u, F)
                        Else
                            ComputeElementEndForces(V, serv, Last, IKS, u, F, HH)
                        End If
                    End If
                ' Eight-node quadrilateral: ξ and η are found from the four corners exactly as in
                ' Case 3, then fed into quadratic serendipity functions for eight nodes.
                Case 4
                    ' Same filter as in every other case.
                    If ModelData.BoltElementTypes(Last).ModelType = StringTable.a(22963) And ModelData.BoltElementTypes(Last).Stage <= serv Then
                        ' Eight nodes per element give 16 entries per element and 32 for the pair.
                        ReDim X(32, 1)
                        ' A gets 32 columns to match the 32 rows of X and N.
                        ReDim A(4, 32)
                        ReDim V(4, 1)
                        ReDim N(32, 1)
                        ReDim u(4, 1)
                        ' Clears all 32 columns of A.
                        For KI = 1 To 4
                            For j = 1 To 32
                                A(KI, j) = 0.0#
                            Next
                        Next
                        ' Incremented at the same point as in every other case.
                        IKS = IKS + 1
                        ' Eight weights per end: corners 1 to 4, then midside nodes 5 to 8.
                        ReDim B(2, 8)
                        ' G and o use the same four-corner size as in Case 3.
                        ReDim G(4, 2)
                        ReDim o(4, 2)
                        ' Nodes(1) to Nodes(4) must be the corners, in the order Case 3 expects.
                        ' Nodes(5) onward are the midside nodes.
                        G(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).x
                        o(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1)).Y
                        G(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).x
                        o(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2)).Y
                        G(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).x
                        o(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3)).Y
                        G(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4)).x
                        o(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4)).Y
                        G(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).x
                        o(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1)).Y
                        G(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).x
                        o(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2)).Y
                        G(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).x
                        o(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3)).Y
                        G(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4)).x
                        o(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4)).Y
                        ' Natural coordinates come from the four corner nodes only. The eight-node
                        ' interpolation is therefore exact only for straight edges with Nodes(5)
                        ' to Nodes(8) at their midpoints.
                        Fi11 = G(1, 1) + G(2, 1) + G(3, 1) + G(4, 1)
                        ' The coefficient formulas are those of Case 3, so the crossed naming of
                        ' Fi22 and Fi23 holds here as well.
                        Fi12 = -G(1, 1) - G(2, 1) + G(3, 1) + G(4, 1)
                        Fi13 = -G(1, 1) + G(2, 1) + G(3, 1) - G(4, 1)
                        Fi14 = G(1, 1) - G(2, 1) + G(3, 1) - G(4, 1)
                        Fi21 = o(1, 1) + o(2, 1) + o(3, 1) + o(4, 1)
                        Fi23 = -o(1, 1) - o(2, 1) + o(3, 1) + o(4, 1)
                        Fi22 = -o(1, 1) + o(2, 1) + o(3, 1) - o(4, 1)
                        Fi24 = o(1, 1) - o(2, 1) + o(3, 1) - o(4, 1)
                        ' Same quadratic setup as in Case 3 for end 1's η.
                        A1 = Fi14 * Fi23 - Fi24 * Fi12
                        B1 = Fi21 * Fi14 + Fi13 * Fi23 - Fi12 * Fi22 + 4 * XI1 * Fi24 - Fi11 * Fi24 - 4 * Y1 * Fi14
                        C1 = Fi21 * Fi13 + 4 * Fi22 * XI1 - Fi22 * Fi11 - 4 * Y1 * Fi13
                        ' Same absolute threshold on A1 as in Case 3.
                        If Math.Abs(A1) >= 0.0000000001 Then
                            Fi2a = (-B1 + Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            Fi2b = (-B1 - Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            If Fi2a >= -1 And Fi2a <= 1 Then Fi2 = Fi2a Else Fi2 = Fi2b
                        Else
                            If Math.Abs(A1) < 0.0000000001 Then
                                Fi2 = -C1 / B1
                            End If
                        End If
                        ' ξ comes from the x equation as in Case 3. Fi1 and Fi2 then feed the
                        ' eight-node functions instead of the bilinear ones.
                        Fi1 = (4 * XI1 - (Fi11 + Fi2 * Fi12)) / (Fi13 + Fi2 * Fi14)
                        ' Corner functions of the eight-node quadrilateral. At the element centre
                        ' each corner weight is -0.25 and each midside weight 0.5, summing to 1.
                        B(1, 1) = 1 / 4 * (1 - Fi1) * (Fi2 - 1) * (1 + Fi1 + Fi2)
                        ' The factor (Fi2 - 1) in place of (1 - Fi2) carries the leading minus
                        ' sign of the usual corner function. Example: at node 1, where ξ = η = -1,
                        ' B(1,1) = 1/4·2·(-2)·(-1) = 1.
                        B(1, 2) = 1 / 4 * (1 + Fi1) * (Fi2 - 1) * (1 - Fi1 + Fi2)
                        ' At node 3, where ξ = η = 1, B(1,3) = 1/4·2·2·1 = 1.
                        B(1, 3) = 1 / 4 * (1 + Fi1) * (Fi2 + 1) * (-1 + Fi1 + Fi2)
                        ' At node 4, where ξ = -1 and η = 1, B(1,4) = 1/4·(-2)·2·(-1) = 1.
                        B(1, 4) = 1 / 4 * (Fi1 - 1) * (Fi2 + 1) * (Fi1 - Fi2 + 1)
                        ' Midside functions: B(1,5) is edge η = -1 (nodes 1-2), B(1,6) is ξ = 1
                        ' (2-3), B(1,7) is η = 1 (3-4) and B(1,8) is ξ = -1 (4-1). Nodes(5) to
                        ' Nodes(8) must follow that order.
                        B(1, 5) = 1 / 2 * (1 - Fi2) * (1 - Math.Pow(Fi1, 2))
                        ' Example: at midside node 5, where ξ = 0 and η = -1, B(1,5) = 1/2·2·1 = 1
                        ' while B(1,1) = 1/4·1·(-2)·0 = 0. Likewise B(1,6) is 1 at ξ = 1, η = 0.
                        B(1, 6) = 1 / 2 * (1 + Fi1) * (1 - Math.Pow(Fi2, 2))
                        B(1, 7) = 1 / 2 * (1 + Fi2) * (1 - Math.Pow(Fi1, 2))
                        B(1, 8) = 1 / 2 * (1 - Fi1) * (1 - Math.Pow(Fi2, 2))
                        ' Node k of PlaneElement(1) again uses columns 2k-1 and 2k. The corners
                        ' fill columns 1 to 8 and the midside weights columns 9 to 16.
                        A(1, 1) = B(1, 1)
                        A(1, 3) = B(1, 2)
                        A(1, 5) = B(1, 3)
                        A(1, 7) = B(1, 4)
                        A(1, 9) = B(1, 5)
                        A(1, 11) = B(1, 6)
                        A(1, 13) = B(1, 7)
                        A(1, 15) = B(1, 8)
                        ' Row 2 uses the eight weights in the even columns 2 to 16.
                        A(2, 2) = B(1, 1)
                        A(2, 4) = B(1, 2)
                        A(2, 6) = B(1, 3)
                        A(2, 8) = B(1, 4)
                        A(2, 10) = B(1, 5)
                        A(2, 12) = B(1, 6)
                        A(2, 14) = B(1, 7)
                        A(2, 16) = B(1, 8)
                        ' End 2's corner coefficients overwrite end 1's, which are no longer
                        ' needed once rows 1 and 2 of A are filled.
                        Fi11 = G(1, 2) + G(2, 2) + G(3, 2) + G(4, 2)
                        Fi12 = -G(1, 2) - G(2, 2) + G(3, 2) + G(4, 2)
                        Fi13 = -G(1, 2) + G(2, 2) + G(3, 2) - G(4, 2)
                        Fi14 = G(1, 2) - G(2, 2) + G(3, 2) - G(4, 2)
                        Fi21 = o(1, 2) + o(2, 2) + o(3, 2) + o(4, 2)
                        Fi23 = -o(1, 2) - o(2, 2) + o(3, 2) + o(4, 2)
                        Fi22 = -o(1, 2) + o(2, 2) + o(3, 2) - o(4, 2)
                        Fi24 = o(1, 2) - o(2, 2) + o(3, 2) - o(4, 2)
                        ' A1 to C1 now describe end 2's element and end point.
                        A1 = Fi14 * Fi23 - Fi24 * Fi12
                        B1 = Fi21 * Fi14 + Fi13 * Fi23 - Fi12 * Fi22 + 4 * XI2 * Fi24 - Fi11 * Fi24 - 4 * Y2 * Fi14
                        C1 = Fi21 * Fi13 + 4 * Fi22 * XI2 - Fi22 * Fi11 - 4 * Y2 * Fi13
                        ' Same absolute threshold on A1 as for end 1.
                        If Math.Abs(A1) >= 0.0000000001 Then
                            Fi2a = (-B1 + Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            Fi2b = (-B1 - Math.Sqrt(Math.Pow(B1, 2) - 4 * A1 * C1)) / (2 * A1)
                            ' End 2's η goes to Fi4, as in Case 3.
                            If Fi2a >= -1 And Fi2a <= 1 Then Fi4 = Fi2a Else Fi4 = Fi2b
                        Else
                            If Math.Abs(A1) < 0.0000000001 Then
                                Fi4 = -C1 / B1
                            End If
                        End If
                        ' End 2's ξ goes to Fi3, found from the x equation with Fi4 as η.
                        Fi3 = (4 * XI2 - (Fi11 + Fi4 * Fi12)) / (Fi13 + Fi4 * Fi14)
                        ' The same eight functions as for end 1, evaluated at Fi3 and Fi4.
                        B(2, 1) = 1 / 4 * (1 - Fi3) * (Fi4 - 1) * (1 + Fi3 + Fi4)
                        B(2, 2) = 1 / 4 * (1 + Fi3) * (Fi4 - 1) * (1 - Fi3 + Fi4)
                        B(2, 3) = 1 / 4 * (1 + Fi3) * (Fi4 + 1) * (-1 + Fi3 + Fi4)
                        B(2, 4) = 1 / 4 * (Fi3 - 1) * (Fi4 + 1) * (Fi3 - Fi4 + 1)
                        ' End 2's midside weights, in the order Nodes(5) to Nodes(8) of
                        ' PlaneElement(2).
                        B(2, 5) = 1 / 2 * (1 - Fi4) * (1 - Math.Pow(Fi3, 2))
                        B(2, 6) = 1 / 2 * (1 + Fi3) * (1 - Math.Pow(Fi4, 2))
                        B(2, 7) = 1 / 2 * (1 + Fi4) * (1 - Math.Pow(Fi3, 2))
                        B(2, 8) = 1 / 2 * (1 - Fi3) * (1 - Math.Pow(Fi4, 2))
                        ' End 2 starts at column 17, after the 16 entries of PlaneElement(1).
                        A(3, 17) = B(2, 1)
                        ' Node k of PlaneElement(2) uses columns 2k+15 and 2k+16, so node 5, the
                        ' first midside node, lands in columns 25 and 26.
                        A(3, 19) = B(2, 2)
                        A(3, 21) = B(2, 3)
                        A(3, 23) = B(2, 4)
                        A(3, 25) = B(2, 5)
                        A(3, 27) = B(2, 6)
                        A(3, 29) = B(2, 7)
                        A(3, 31) = B(2, 8)
                        ' Row 4 takes the even columns 18 to 32.
                        A(4, 18) = B(2, 1)
                        A(4, 20) = B(2, 2)
                        A(4, 22) = B(2, 3)
                        A(4, 24) = B(2, 4)
                        A(4, 26) = B(2, 5)
                        A(4, 28) = B(2, 6)
                        A(4, 30) = B(2, 7)
                        A(4, 32) = B(2, 8)
                        ' Same stage offset as in every other case.
                        IKSI = 2 * serv - 2
                        ' The 32 rows of X hold PlaneElement(1)'s nodes 1 to 8, then
                        ' PlaneElement(2)'s. Displacements1 needs rows for the midside node
                        ' numbers as well.
                        X(1, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        X(2, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(3, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(4, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(5, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(6, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        X(7, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) + 1, 1 + IKSI)) / 100.0#
                        X(8, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) + 1, 2 + IKSI)) / 100.0#
                        ' Rows 9 to 16 hold the midside nodes of PlaneElement(1), weighted by
                        ' B(1,5) to B(1,8).
                        X(9, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5) + 1, 1 + IKSI)) / 100.0#
                        X(10, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5) + 1, 2 + IKSI)) / 100.0#
                        X(11, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6) + 1, 1 + IKSI)) / 100.0#
                        X(12, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6) + 1, 2 + IKSI)) / 100.0#
                        X(13, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(7) + 1, 1 + IKSI)) / 100.0#
                        X(14, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(7) + 1, 2 + IKSI)) / 100.0#
                        X(15, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(8) + 1, 1 + IKSI)) / 100.0#
                        X(16, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(8) + 1, 2 + IKSI)) / 100.0#
                        ' Row 17 begins PlaneElement(2), matching the column where end 2's weights
                        ' start in A.
                        X(17, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 1 + IKSI)) / 100.0#
                        X(18, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) + 1, 2 + IKSI)) / 100.0#
                        X(19, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 1 + IKSI)) / 100.0#
                        X(20, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) + 1, 2 + IKSI)) / 100.0#
                        X(21, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 1 + IKSI)) / 100.0#
                        X(22, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) + 1, 2 + IKSI)) / 100.0#
                        X(23, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) + 1, 1 + IKSI)) / 100.0#
                        X(24, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) + 1, 2 + IKSI)) / 100.0#
                        X(25, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5) + 1, 1 + IKSI)) / 100.0#
                        X(26, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5) + 1, 2 + IKSI)) / 100.0#
                        X(27, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6) + 1, 1 + IKSI)) / 100.0#
                        X(28, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6) + 1, 2 + IKSI)) / 100.0#
                        X(29, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(7) + 1, 1 + IKSI)) / 100.0#
                        X(30, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(7) + 1, 2 + IKSI)) / 100.0#
                        X(31, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(8) + 1, 1 + IKSI)) / 100.0#
                        X(32, 1) = NumericConverter.DoubleToDouble(ModelData.Displacements1(ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(8) + 1, 2 + IKSI)) / 100.0#
                        ' nodi is read in the same 2k-1, 2k layout and must reach twice the
                        ' largest node number, midside nodes included.
                        N(1, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1) - 1)
                        N(2, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(1))
                        N(3, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2) - 1)
                        N(4, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(2))
                        N(5, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3) - 1)
                        N(6, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(3))
                        N(7, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4) - 1)
                        N(8, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(4))
                        N(9, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5) - 1)
                        N(10, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(5))
                        N(11, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6) - 1)
                        N(12, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(6))
                        N(13, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(7) - 1)
                        N(14, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(7))
                        N(15, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(8) - 1)
                        N(16, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(1)).Nodes(8))
                        ' Entries 17 to 32 come from PlaneElement(2), in the node order used for
                        ' X.
                        N(17, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1) - 1)
                        N(18, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(1))
                        N(19, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2) - 1)
                        N(20, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(2))
                        N(21, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3) - 1)
                        N(22, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(3))
                        N(23, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4) - 1)
                        N(24, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(4))
                        N(25, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5) - 1)
                        N(26, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(5))
                        N(27, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6) - 1)
                        N(28, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(6))
                        N(29, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(7) - 1)
                        N(30, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(7))
                        N(31, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(8) - 1)
                        N(32, 1) = nodi(2 * ModelData.ElementTypes(ModelData.BoltElementTypes(Last).PlaneElement(2)).Nodes(8))
                        ' First product dimensions: 4 rows, 32 shared, 1 column.
                        tt = 4
                        LJP = 32
                        IKSJ = 1
                        MultiplyAccumulate(A, X, tt, LJP, IKSJ, V)
                        ' Second product with the carriers swapped as before, and LJP again 32.
                        IKSJ = 4
                        LJP = 32
                        tt = 1
                        MultiplyAccumulate(A, N, IKSJ, LJP, tt, u)
                        ' V and u leave here with the same (4, 1) bounds and four-value layout as
                        ' in the other cases, so the callees cannot tell which element type
                        ' produced them.
                        If flag = 1 Then
                            AssembleFrameElement(V, serv, Last, IKS, u, F)
                        Else
                            ComputeElementEndForces(V, serv, Last, IKS, u, F, HH)
                        End If
                    End If
            End Select
        Next
    End Sub
End Module
