' Builds, for one shell entry that names two plane elements, the matrix Pᵀ·M·P, which carries a
' 4×4 matrix M over the x and y displacements of two points onto the nodal x and y displacements
' of both elements. Each point is first located inside its own element. Triangles use area
' coordinates directly. Quadrilaterals solve a quadratic for η and then a linear relation for ξ.
' The shape-function values at each point fill two rows of the interpolation matrix P: the first
' element uses rows 1–2 and the second uses rows 3–4. Node coordinates come from the shared
' ModelData tables and the element kind from SimulationState.ElementType. P is transposed first
' and then multiplied onto both sides of M; the first product must be complete before the second
' one reads it.
Imports System.Math

Partial Friend Module BoltSegmentSolver
#Region "Shell"
    ''' <summary>
    ''' Evaluates the shape functions of the two plane elements of shell ShellIndex, the first at
    ''' (XMedio1, YMedio1) and the second at (XMedio2, YMedio2). It then writes Pᵀ · InputMatrix · P
    ''' into ResultMatrix. SimulationState.ElementType chooses the element: 1 three-node triangle, 2 six-node
    ''' triangle, 3 four-node quadrilateral, 4 eight-node quadrilateral. Any other value leaves
    ''' ResultMatrix untouched. Arrays are used from index 1, and the scalar arguments are ByRef but
    ''' only read. The points must be in the same x–y coordinates as the nodes.
    ''' </summary>
    Public Sub BuildShapeFunctions(ByRef InputMatrix(,) As Double, ByRef ResultMatrix(,) As Double, ByRef ShellIndex As Integer, _
                     ByRef XMedio1 As Double, ByRef YMedio1 As Double, ByRef XMedio2 As Double, ByRef YMedio2 As Double)

        ' Interpolation matrix P. Row 1 gives the x displacement at the first point and row 2 the
        ' y displacement there; rows 3 and 4 do the same at the second point. Columns list the
        ' first element's nodal DOFs and then the second element's, as x,y pairs in the order of
        ' each element's Nodes list.
        Dim ProjectionMatrix(,) As Double
        ' Holds the intermediate product Pᵀ·InputMatrix, sized (number of DOFs, 4). It is the left
        ' operand of the second product.
        Dim TempProectionMatrix(,) As Double
        Dim TransposedProjectionMatrix(,) As Double
        ' Shape-function values. Row 1 belongs to the first element at the first point and row 2
        ' to the second element at the second point. Column k is node k of that element.
        Dim NTCM(,) As Double

#Region "Matrici Di Spostamento"
        ' x12_12 holds x coordinates and y34_12 holds y coordinates, both indexed (node, element).
        ' Element 1 is PlaneElement(1) and element 2 is PlaneElement(2).
        Dim x12_12(,) As Double
        Dim y34_12(,) As Double

        ' The two roots of the quadratic in η. At most one of them is kept.
        Dim root1 As Double
        Dim root2 As Double

        ' Natural coordinates of the first point inside the first element; the Bis variants hold
        ' the second point inside the second element. For triangles they are the area coordinates
        ' of nodes 1 and 2.
        Dim CsiAtt As Double
        Dim CsiAttBis As Double

        Dim EtaAtt As Double
        Dim EtaAttBis As Double

        ' Despite the letters, the Sigy values are built from x coordinates and the Sigx values
        ' from y coordinates. With them, 4·x = Sigy1 + η·Sigy2 + ξ·(Sigy3 + η·Sigy4), and the same
        ' holds for 4·y with Sigx.
        Dim Sigy1 As Double
        Dim Sigy2 As Double
        Dim Sigy3 As Double
        Dim Sigy4 As Double
        Dim Sigx1 As Double
        Dim Sigx2 As Double
        Dim Sigx3 As Double
        Dim Sigx4 As Double

        ' Coefficients of a2·η² + a1·η + a0 = 0. This equation is what remains after ξ is
        ' eliminated between the x and y relations.
        Dim a0 As Double
        Dim a1 As Double
        Dim a2 As Double

        Dim i As Short
        Dim j As Short
#End Region

        ' Each element contributes 2 DOFs per node, so P has 4 rows and 2·2·nodes columns: 12 for
        ' type 1, 24 for type 2, 16 for type 3 and 32 for type 4.
        Select Case SimulationState.ElementType
            Case 1
                ReDim ProjectionMatrix(4, 12)
                ReDim TransposedProjectionMatrix(12, 4)
                ReDim TempProectionMatrix(12, 4)
                ReDim NTCM(2, 3)

                ' Every entry except those set below must be zero. Each row then picks up only the
                ' x or only the y DOFs of its own element, and the other element's block
                ' contributes nothing to the products.
                For i = 1 To 4
                    For j = 1 To 12
                        ProjectionMatrix(i, j) = 0
                    Next
                Next

                ReDim x12_12(3, 2)
                ReDim y34_12(3, 2)

                ' Each coordinate is reached through the chain ShellIndex → PlaneElement(k) →
                ' Nodes(n) → NodeTypes. Only the three corner nodes of each triangle are read.
                x12_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).x
                y34_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).Y
                x12_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).x
                y34_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).Y
                x12_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).x
                y34_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).Y
                x12_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).x
                y34_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).Y
                x12_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).x
                y34_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).Y
                x12_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).x
                y34_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).Y

                ' This equals the area coordinate of node 1: the numerator and the denominator (−2
                ' × signed area) are both negated. Example: nodes (0,0), (1,0), (0,1) and point
                ' (0.25, 0.25) give a denominator of −1 and a numerator of −0.5, so CsiAtt = 0.5.
                ' The three nodes must not be collinear, because the denominator is then zero.
                CsiAtt = (-y34_12(2, 1) * XMedio1 + x12_12(3, 1) * y34_12(2, 1) + y34_12(3, 1) * XMedio1 + x12_12(2, 1) * YMedio1 - x12_12(2, 1) * y34_12(3, 1) - x12_12(3, 1) * YMedio1) / (-x12_12(1, 1) * y34_12(2, 1) + x12_12(1, 1) * y34_12(3, 1) + x12_12(3, 1) * y34_12(2, 1) + x12_12(2, 1) * y34_12(1, 1) - x12_12(2, 1) * y34_12(3, 1) - x12_12(3, 1) * y34_12(1, 1))
                ' Area coordinate of node 2, over the same denominator. In the example above the
                ' numerator is −0.25, so EtaAtt = 0.25, which matches the point's x distance from
                ' the edge opposite node 2.
                EtaAtt = (y34_12(1, 1) * XMedio1 - x12_12(3, 1) * y34_12(1, 1) - y34_12(3, 1) * XMedio1 - x12_12(1, 1) * YMedio1 + x12_12(1, 1) * y34_12(3, 1) + x12_12(3, 1) * YMedio1) / (-x12_12(1, 1) * y34_12(2, 1) + x12_12(1, 1) * y34_12(3, 1) + x12_12(3, 1) * y34_12(2, 1) + x12_12(2, 1) * y34_12(1, 1) - x12_12(2, 1) * y34_12(3, 1) - x12_12(3, 1) * y34_12(1, 1))

                NTCM(1, 1) = CsiAtt
                NTCM(1, 2) = EtaAtt
                ' The third area coordinate closes the set so that the three values sum to 1. In
                ' the example it is 0.25.
                NTCM(1, 3) = 1 - CsiAtt - EtaAtt

                ' Node k's value goes to column 2k−1 in the x row and to column 2k in the y row.
                ' This matches the interleaved x,y DOF order.
                ProjectionMatrix(1, 1) = NTCM(1, 1)
                ProjectionMatrix(1, 3) = NTCM(1, 2)
                ProjectionMatrix(1, 5) = NTCM(1, 3)
                ProjectionMatrix(2, 2) = NTCM(1, 1)
                ProjectionMatrix(2, 4) = NTCM(1, 2)
                ProjectionMatrix(2, 6) = NTCM(1, 3)

                ' Same area-coordinate formulas, applied to the second element's nodes and to the
                ' second point.
                CsiAttBis = (-y34_12(2, 2) * XMedio2 + x12_12(3, 2) * y34_12(2, 2) + y34_12(3, 2) * XMedio2 + x12_12(2, 2) * YMedio2 - x12_12(2, 2) * y34_12(3, 2) - x12_12(3, 2) * YMedio2) / (-x12_12(1, 2) * y34_12(2, 2) + x12_12(1, 2) * y34_12(3, 2) + x12_12(3, 2) * y34_12(2, 2) + x12_12(2, 2) * y34_12(1, 2) - x12_12(2, 2) * y34_12(3, 2) - x12_12(3, 2) * y34_12(1, 2))
                EtaAttBis = (y34_12(1, 2) * XMedio2 - x12_12(3, 2) * y34_12(1, 2) - y34_12(3, 2) * XMedio2 - x12_12(1, 2) * YMedio2 + x12_12(1, 2) * y34_12(3, 2) + x12_12(3, 2) * YMedio2) / (-x12_12(1, 2) * y34_12(2, 2) + x12_12(1, 2) * y34_12(3, 2) + x12_12(3, 2) * y34_12(2, 2) + x12_12(2, 2) * y34_12(1, 2) - x12_12(2, 2) * y34_12(3, 2) - x12_12(3, 2) * y34_12(1, 2))

                NTCM(2, 1) = CsiAttBis
                NTCM(2, 2) = EtaAttBis
                NTCM(2, 3) = 1 - CsiAttBis - EtaAttBis

                ' The second element's block starts at column 7, which is 2·3 + 1, right after the
                ' first element's six DOFs.
                ProjectionMatrix(3, 7) = NTCM(2, 1)
                ProjectionMatrix(3, 9) = NTCM(2, 2)
                ProjectionMatrix(3, 11) = NTCM(2, 3)
                ProjectionMatrix(4, 8) = NTCM(2, 1)
                ProjectionMatrix(4, 10) = NTCM(2, 2)
                ProjectionMatrix(4, 12) = NTCM(2, 3)

                ' TransposedProjectionMatrix receives Pᵀ (12×4). The first product is 12×4 times
                ' 4×4, giving 12×4; the second is 12×4 times 4×12, giving 12×12.
                TransposeCopy(ProjectionMatrix, TransposedProjectionMatrix, 4, 12)

                'Ottengo la matrice Proiezione (TempProectionMatrix) degli elementi con una multiplicazione riga per colonna
                MultiplyAccumulate(TransposedProjectionMatrix, InputMatrix, 12, 4, 4, TempProectionMatrix)
                ' Uses TempProectionMatrix from the previous line, so the two calls cannot change
                ' places.
                MultiplyAccumulate(TempProectionMatrix, ProjectionMatrix, 12, 4, 12, ResultMatrix)

            Case 2
                ReDim ProjectionMatrix(4, 24)
                ReDim TransposedProjectionMatrix(24, 4)
                ReDim TempProectionMatrix(24, 4)
                ReDim NTCM(2, 6)

                For i = 1 To 4
                    For j = 1 To 24
                        ProjectionMatrix(i, j) = 0
                    Next
                Next

                ' Only the three corner nodes are read. The point is therefore located as if the
                ' sides were straight, with midside nodes at their midpoints.
                ReDim x12_12(3, 2)
                ReDim y34_12(3, 2)

                x12_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).x
                y34_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).Y
                x12_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).x
                y34_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).Y
                x12_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).x
                y34_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).Y
                x12_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).x
                y34_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).Y
                x12_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).x
                y34_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).Y
                x12_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).x
                y34_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).Y

                CsiAtt = (-y34_12(2, 1) * XMedio1 + x12_12(3, 1) * y34_12(2, 1) + y34_12(3, 1) * XMedio1 + x12_12(2, 1) * YMedio1 - x12_12(2, 1) * y34_12(3, 1) - x12_12(3, 1) * YMedio1) / (-x12_12(1, 1) * y34_12(2, 1) + x12_12(1, 1) * y34_12(3, 1) + x12_12(3, 1) * y34_12(2, 1) + x12_12(2, 1) * y34_12(1, 1) - x12_12(2, 1) * y34_12(3, 1) - x12_12(3, 1) * y34_12(1, 1))
                EtaAtt = (y34_12(1, 1) * XMedio1 - x12_12(3, 1) * y34_12(1, 1) - y34_12(3, 1) * XMedio1 - x12_12(1, 1) * YMedio1 + x12_12(1, 1) * y34_12(3, 1) + x12_12(3, 1) * YMedio1) / (-x12_12(1, 1) * y34_12(2, 1) + x12_12(1, 1) * y34_12(3, 1) + x12_12(3, 1) * y34_12(2, 1) + x12_12(2, 1) * y34_12(1, 1) - x12_12(2, 1) * y34_12(3, 1) - x12_12(3, 1) * y34_12(1, 1))

                ' Quadratic triangle functions in area coordinates L1 = CsiAtt, L2 = EtaAtt and L3
                ' = 1 − L1 − L2. Corners use L(2L−1). Midsides use 4·L1·L2 (node 4, between nodes
                ' 1 and 2), 4·L2·L3 (node 5) and 4·L3·L1 (node 6). At the centroid each corner
                ' gives −1/9 and each midside 4/9; the six values sum to 1.
                NTCM(1, 1) = CsiAtt * (2 * CsiAtt - 1)
                NTCM(1, 2) = EtaAtt * (2 * EtaAtt - 1)
                NTCM(1, 3) = (1 - CsiAtt - EtaAtt) * (2 * (1 - CsiAtt - EtaAtt) - 1)
                NTCM(1, 4) = 4 * CsiAtt * EtaAtt
                NTCM(1, 5) = 4 * EtaAtt * (1 - CsiAtt - EtaAtt)
                NTCM(1, 6) = 4 * (1 - CsiAtt - EtaAtt) * CsiAtt

                ' Six nodes fill columns 1–12, x values on odd columns and y values on even ones.
                ProjectionMatrix(1, 1) = NTCM(1, 1)
                ProjectionMatrix(1, 3) = NTCM(1, 2)
                ProjectionMatrix(1, 5) = NTCM(1, 3)
                ProjectionMatrix(1, 7) = NTCM(1, 4)
                ProjectionMatrix(1, 9) = NTCM(1, 5)
                ProjectionMatrix(1, 11) = NTCM(1, 6)
                ProjectionMatrix(2, 2) = NTCM(1, 1)
                ProjectionMatrix(2, 4) = NTCM(1, 2)
                ProjectionMatrix(2, 6) = NTCM(1, 3)
                ProjectionMatrix(2, 8) = NTCM(1, 4)
                ProjectionMatrix(2, 10) = NTCM(1, 5)
                ProjectionMatrix(2, 12) = NTCM(1, 6)

                ' The second point is located inside the second element with the same corner-only
                ' formulas.
                CsiAttBis = (-y34_12(2, 2) * XMedio2 + x12_12(3, 2) * y34_12(2, 2) + y34_12(3, 2) * XMedio2 + x12_12(2, 2) * YMedio2 - x12_12(2, 2) * y34_12(3, 2) - x12_12(3, 2) * YMedio2) / (-x12_12(1, 2) * y34_12(2, 2) + x12_12(1, 2) * y34_12(3, 2) + x12_12(3, 2) * y34_12(2, 2) + x12_12(2, 2) * y34_12(1, 2) - x12_12(2, 2) * y34_12(3, 2) - x12_12(3, 2) * y34_12(1, 2))
                EtaAttBis = (y34_12(1, 2) * XMedio2 - x12_12(3, 2) * y34_12(1, 2) - y34_12(3, 2) * XMedio2 - x12_12(1, 2) * YMedio2 + x12_12(1, 2) * y34_12(3, 2) + x12_12(3, 2) * YMedio2) / (-x12_12(1, 2) * y34_12(2, 2) + x12_12(1, 2) * y34_12(3, 2) + x12_12(3, 2) * y34_12(2, 2) + x12_12(2, 2) * y34_12(1, 2) - x12_12(2, 2) * y34_12(3, 2) - x12_12(3, 2) * y34_12(1, 2))

                NTCM(2, 1) = CsiAttBis * (2 * CsiAttBis - 1)
                NTCM(2, 2) = EtaAttBis * (2 * EtaAttBis - 1)
                NTCM(2, 3) = (1 - CsiAttBis - EtaAttBis) * (2 * (1 - CsiAttBis - EtaAttBis) - 1)
                NTCM(2, 4) = 4 * CsiAttBis * EtaAttBis
                NTCM(2, 5) = 4 * EtaAttBis * (1 - CsiAttBis - EtaAttBis)
                NTCM(2, 6) = 4 * (1 - CsiAttBis - EtaAttBis) * CsiAttBis

                ' The second element's block starts at column 13, after the first element's twelve
                ' DOFs.
                ProjectionMatrix(3, 13) = NTCM(2, 1)
                ProjectionMatrix(3, 15) = NTCM(2, 2)
                ProjectionMatrix(3, 17) = NTCM(2, 3)
                ProjectionMatrix(3, 19) = NTCM(2, 4)
                ProjectionMatrix(3, 21) = NTCM(2, 5)
                ProjectionMatrix(3, 23) = NTCM(2, 6)
                ProjectionMatrix(4, 14) = NTCM(2, 1)
                ProjectionMatrix(4, 16) = NTCM(2, 2)
                ProjectionMatrix(4, 18) = NTCM(2, 3)
                ProjectionMatrix(4, 20) = NTCM(2, 4)
                ProjectionMatrix(4, 22) = NTCM(2, 5)
                ProjectionMatrix(4, 24) = NTCM(2, 6)

                ' Pᵀ is 24×4, the intermediate product is 24×4 and the result is 24×24.
                TransposeCopy(ProjectionMatrix, TransposedProjectionMatrix, 4, 24)

                'Ottengo la matrice Proiezione (TempProectionMatrix) degli elementi con una multiplicazione riga per colonna
                MultiplyAccumulate(TransposedProjectionMatrix, InputMatrix, 24, 4, 4, TempProectionMatrix)
                MultiplyAccumulate(TempProectionMatrix, ProjectionMatrix, 24, 4, 24, ResultMatrix)

            Case 3
                ReDim ProjectionMatrix(4, 16)
                ReDim TransposedProjectionMatrix(16, 4)
                ReDim TempProectionMatrix(16, 4)
                ReDim NTCM(2, 4)

                For i = 1 To 4
                    For j = 1 To 16
                        ProjectionMatrix(i, j) = 0
                    Next
                Next

                ' Four corner nodes per element. Their natural positions, as the shape functions
                ' below fix them, are (−1,−1), (1,−1), (1,1) and (−1,1).
                ReDim x12_12(4, 2)  'array con coordinate dei 4 nodi dei due elementi
                ReDim y34_12(4, 2)

                x12_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).x
                y34_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).Y
                x12_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).x
                y34_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).Y
                x12_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).x
                y34_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).Y
                x12_12(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(4)).x
                y34_12(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(4)).Y
                x12_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).x
                y34_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).Y
                x12_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).x
                y34_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).Y
                x12_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).x
                y34_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).Y
                x12_12(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(4)).x
                y34_12(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(4)).Y

                ' The signs match each node's natural coordinates: Sigy2 weights by ηi, Sigy3 by
                ' ξi and Sigy4 by ξi·ηi. So 4·x = Σ(1 + ξ·ξi + η·ηi + ξ·η·ξi·ηi)·xi, with the same
                ' pattern for y.
                Sigy1 = x12_12(1, 1) + x12_12(2, 1) + x12_12(3, 1) + x12_12(4, 1)
                Sigy2 = -x12_12(1, 1) - x12_12(2, 1) + x12_12(3, 1) + x12_12(4, 1)
                Sigy3 = -x12_12(1, 1) + x12_12(2, 1) + x12_12(3, 1) - x12_12(4, 1)
                Sigy4 = x12_12(1, 1) - x12_12(2, 1) + x12_12(3, 1) - x12_12(4, 1)
                Sigx1 = y34_12(1, 1) + y34_12(2, 1) + y34_12(3, 1) + y34_12(4, 1)
                Sigx2 = -y34_12(1, 1) - y34_12(2, 1) + y34_12(3, 1) + y34_12(4, 1)
                Sigx3 = -y34_12(1, 1) + y34_12(2, 1) + y34_12(3, 1) - y34_12(4, 1)
                Sigx4 = y34_12(1, 1) - y34_12(2, 1) + y34_12(3, 1) - y34_12(4, 1)

                'coefficienti equazione di secondo grado in EtaAtt
                a2 = Sigy4 * Sigx2 - Sigx4 * Sigy2
                ' The quadratic comes from setting (4X − Sigy1 − η·Sigy2)(Sigx3 + η·Sigx4) equal
                ' to (4Y − Sigx1 − η·Sigx2)(Sigy3 + η·Sigy4) and gathering powers of η. a2
                ' vanishes for any parallelogram, since Sigy4 and Sigx4 are then both zero.
                a1 = Sigx1 * Sigy4 + Sigy3 * Sigx2 - Sigy2 * Sigx3 + 4 * XMedio1 * Sigx4 - Sigy1 * Sigx4 - 4 * YMedio1 * Sigy4
                a0 = Sigx1 * Sigy3 + 4 * Sigx3 * XMedio1 - Sigx3 * Sigy1 - 4 * YMedio1 * Sigy3

                ' The quadratic branch runs only when a2 is not exactly zero. A tiny non-zero a2
                ' still comes here.
                If a2 <> 0 Then

                    ' The point should lie inside the element so that a real root in [−1, 1]
                    ' exists.
                    Dim D As Double = Pow(a1, 2) - 4 * a2 * a0

                    ' Each branch computes one root as 2·a0/(−a1 ∓ √D) and the other as (−a1 ∓
                    ' √D)/(2·a2). The sign of √D is chosen to match the sign of −a1, so the sum
                    ' adds magnitudes instead of cancelling. Both expressions are roots of the
                    ' same equation.
                    If a1 > 0 Then
                        root1 = 2 * a0 / (-a1 - Sqrt(D))
                        root2 = (-a1 - Sqrt(D)) / (2 * a2)
                    Else
                        root1 = (-a1 + Sqrt(D)) / (2 * a2)
                        root2 = 2 * a0 / (-a1 + Sqrt(D))
                    End If

                    Dim counter As Integer
                    ' root1 is kept when it lies in [−1, 1]; otherwise root2 is used without a
                    ' range check.
                    If root1 >= -1 And root1 <= 1 Then
                        counter = 0
                    Else : counter = 1
                    End If

                    If counter = 0 Then
                        EtaAtt = root1
                    Else : EtaAtt = root2
                    End If

                ElseIf Abs(a2) < 1.0E-10 Then          'discriminante lineare
                    ' This is reached whenever a2 is exactly zero. Example: rectangle (0,0),
                    ' (2,0), (2,1), (0,1) and point (1.5, 0.25) give Sigy1 = 4, Sigy2 = 0, Sigy3 =
                    ' 4, Sigy4 = 0, Sigx1 = 2, Sigx2 = 2, Sigx3 = 0 and Sigx4 = 0. That yields a1
                    ' = 8 and a0 = 4, so η = −0.5. a1 must not be zero here.
                    EtaAtt = -a0 / a1
                End If

                ' ξ is taken from the x or y relation, whichever has the larger ξ coefficient.
                ' Sigy3 + η·Sigy4 is zero when the ξ direction has no x extent, for example a
                ' rectangle numbered so that its node 1 to node 2 edge is vertical; the y relation
                ' is used then.
                If Abs(Sigy3 + EtaAtt * Sigy4) >= Abs(Sigx3 + EtaAtt * Sigx4) Then
                    ' Continuing the rectangle: |4| ≥ |0| selects the x relation, so ξ = (6 − 4)/4
                    ' = 0.5. That is the point's position across the width of 2.
                    CsiAtt = (4 * XMedio1 - (Sigy1 + EtaAtt * Sigy2)) / (Sigy3 + EtaAtt * Sigy4)
                Else
                    CsiAtt = (4 * YMedio1 - (Sigx1 + EtaAtt * Sigx2)) / (Sigx3 + EtaAtt * Sigx4)
                End If

                ' In VB, / always produces a Double, so 1 / 4 is 0.25. At ξ = 0.5 and η = −0.5 the
                ' four values are 0.1875, 0.5625, 0.1875 and 0.0625, which sum to 1.
                NTCM(1, 1) = 1 / 4 * (1 - CsiAtt) * (1 - EtaAtt)
                NTCM(1, 2) = 1 / 4 * (1 + CsiAtt) * (1 - EtaAtt)
                NTCM(1, 3) = 1 / 4 * (1 + CsiAtt) * (1 + EtaAtt)
                NTCM(1, 4) = 1 / 4 * (1 - CsiAtt) * (1 + EtaAtt)

                ' Node k goes to column 2k−1 (x row) and column 2k (y row), filling columns 1–8.
                ProjectionMatrix(1, 1) = NTCM(1, 1)
                ProjectionMatrix(1, 3) = NTCM(1, 2)
                ProjectionMatrix(1, 5) = NTCM(1, 3)
                ProjectionMatrix(1, 7) = NTCM(1, 4)

                ProjectionMatrix(2, 2) = NTCM(1, 1)
                ProjectionMatrix(2, 4) = NTCM(1, 2)
                ProjectionMatrix(2, 6) = NTCM(1, 3)
                ProjectionMatrix(2, 8) = NTCM(1, 4)

                ' The first element's Sigy, Sigx, a and root values are overwritten from here on.
                ' Everything needed from them is already stored in NTCM and P.
                Sigy1 = x12_12(1, 2) + x12_12(2, 2) + x12_12(3, 2) + x12_12(4, 2)
                Sigy2 = -x12_12(1, 2) - x12_12(2, 2) + x12_12(3, 2) + x12_12(4, 2)
                Sigy3 = -x12_12(1, 2) + x12_12(2, 2) + x12_12(3, 2) - x12_12(4, 2)
                Sigy4 = x12_12(1, 2) - x12_12(2, 2) + x12_12(3, 2) - x12_12(4, 2)
                Sigx1 = y34_12(1, 2) + y34_12(2, 2) + y34_12(3, 2) + y34_12(4, 2)
                Sigx2 = -y34_12(1, 2) - y34_12(2, 2) + y34_12(3, 2) + y34_12(4, 2)
                Sigx3 = -y34_12(1, 2) + y34_12(2, 2) + y34_12(3, 2) - y34_12(4, 2)
                Sigx4 = y34_12(1, 2) - y34_12(2, 2) + y34_12(3, 2) - y34_12(4, 2)

                ' Same coefficients, now taken with the second point and the second element's
                ' sums.
                a2 = Sigy4 * Sigx2 - Sigx4 * Sigy2
                a1 = Sigx1 * Sigy4 + Sigy3 * Sigx2 - Sigy2 * Sigx3 + 4 * XMedio2 * Sigx4 - Sigy1 * Sigx4 - 4 * YMedio2 * Sigy4
                a0 = Sigx1 * Sigy3 + 4 * Sigx3 * XMedio2 - Sigx3 * Sigy1 - 4 * YMedio2 * Sigy3

                If a2 <> 0 Then

                    Dim D As Double = Pow(a1, 2) - 4 * a2 * a0

                    If a1 > 0 Then
                        root1 = 2 * a0 / (-a1 - Sqrt(D))
                        root2 = (-a1 - Sqrt(D)) / (2 * a2)
                    Else
                        root1 = (-a1 + Sqrt(D)) / (2 * a2)
                        root2 = 2 * a0 / (-a1 + Sqrt(D))
                    End If

                    Dim counter As Integer
                    ' Same root selection as for the first element.
                    If root1 >= -1 And root1 <= 1 Then
                        counter = 0
                    Else : counter = 1
                    End If

                    If counter = 0 Then
                        EtaAttBis = root1
                    Else : EtaAttBis = root2
                    End If

                ElseIf Abs(a2) < 1.0E-10 Then          'discriminante lineare
                    EtaAttBis = -a0 / a1
                End If

                ' Same choice of the x or y relation for ξ as for the first element.
                If Abs(Sigy3 + EtaAttBis * Sigy4) >= Abs(Sigx3 + EtaAttBis * Sigx4) Then
                    CsiAttBis = (4 * XMedio2 - (Sigy1 + EtaAttBis * Sigy2)) / (Sigy3 + EtaAttBis * Sigy4)
                Else
                    CsiAttBis = (4 * YMedio2 - (Sigx1 + EtaAttBis * Sigx2)) / (Sigx3 + EtaAttBis * Sigx4)
                End If

                ' Bilinear functions of the second element at the second point.
                NTCM(2, 1) = 1 / 4 * (1 - CsiAttBis) * (1 - EtaAttBis)
                NTCM(2, 2) = 1 / 4 * (1 + CsiAttBis) * (1 - EtaAttBis)
                NTCM(2, 3) = 1 / 4 * (1 + CsiAttBis) * (1 + EtaAttBis)
                NTCM(2, 4) = 1 / 4 * (1 - CsiAttBis) * (1 + EtaAttBis)

                ' The second element fills columns 9–16, after the first element's eight DOFs.
                ProjectionMatrix(3, 9) = NTCM(2, 1)
                ProjectionMatrix(3, 11) = NTCM(2, 2)
                ProjectionMatrix(3, 13) = NTCM(2, 3)
                ProjectionMatrix(3, 15) = NTCM(2, 4)

                ProjectionMatrix(4, 10) = NTCM(2, 1)
                ProjectionMatrix(4, 12) = NTCM(2, 2)
                ProjectionMatrix(4, 14) = NTCM(2, 3)
                ProjectionMatrix(4, 16) = NTCM(2, 4)

                ' Pᵀ is 16×4, the intermediate product is 16×4 and the result is 16×16.
                TransposeCopy(ProjectionMatrix, TransposedProjectionMatrix, 4, 16)

                'Ottengo la matrice Proiezione (TempProectionMatrix) degli elementi con una multiplicazione riga per colonna
                MultiplyAccumulate(TransposedProjectionMatrix, InputMatrix, 16, 4, 4, TempProectionMatrix)
                MultiplyAccumulate(TempProectionMatrix, ProjectionMatrix, 16, 4, 16, ResultMatrix)

            Case 4
                ReDim ProjectionMatrix(4, 32)
                ReDim TransposedProjectionMatrix(32, 4)
                ReDim TempProectionMatrix(32, 4)
                ReDim NTCM(2, 8)

                For i = 1 To 4
                    For j = 1 To 32
                        ProjectionMatrix(i, j) = 0
                    Next
                Next

                ' Only the four corner nodes are read, so the point is located through the
                ' bilinear corner map. The element is thus treated as straight-sided with midside
                ' nodes at their midpoints.
                ReDim x12_12(4, 2)
                ReDim y34_12(4, 2)

                x12_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).x
                y34_12(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(1)).Y
                x12_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).x
                y34_12(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(2)).Y
                x12_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).x
                y34_12(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(3)).Y
                x12_12(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(4)).x
                y34_12(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(1)).Nodes(4)).Y
                x12_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).x
                y34_12(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(1)).Y
                x12_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).x
                y34_12(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(2)).Y
                x12_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).x
                y34_12(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(3)).Y
                x12_12(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(4)).x
                y34_12(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(ShellIndex).PlaneElement(2)).Nodes(4)).Y

                ' The same sums as for the four-node case, taken from the first element's corners.
                Sigy1 = x12_12(1, 1) + x12_12(2, 1) + x12_12(3, 1) + x12_12(4, 1)
                Sigy2 = -x12_12(1, 1) - x12_12(2, 1) + x12_12(3, 1) + x12_12(4, 1)
                Sigy3 = -x12_12(1, 1) + x12_12(2, 1) + x12_12(3, 1) - x12_12(4, 1)
                Sigy4 = x12_12(1, 1) - x12_12(2, 1) + x12_12(3, 1) - x12_12(4, 1)
                Sigx1 = y34_12(1, 1) + y34_12(2, 1) + y34_12(3, 1) + y34_12(4, 1)
                Sigx2 = -y34_12(1, 1) - y34_12(2, 1) + y34_12(3, 1) + y34_12(4, 1)
                Sigx3 = -y34_12(1, 1) + y34_12(2, 1) + y34_12(3, 1) - y34_12(4, 1)
                Sigx4 = y34_12(1, 1) - y34_12(2, 1) + y34_12(3, 1) - y34_12(4, 1)

                'coefficienti equazione di secondo grado in EtaAtt
                a2 = Sigy4 * Sigx2 - Sigx4 * Sigy2
                a1 = Sigx1 * Sigy4 + Sigy3 * Sigx2 - Sigy2 * Sigx3 + 4 * XMedio1 * Sigx4 - Sigy1 * Sigx4 - 4 * YMedio1 * Sigy4
                a0 = Sigx1 * Sigy3 + 4 * Sigx3 * XMedio1 - Sigx3 * Sigy1 - 4 * YMedio1 * Sigy3

                If a2 <> 0 Then      'discriminante generale

                    Dim D As Double = Pow(a1, 2) - 4 * a2 * a0

                    If a1 > 0 Then
                        root1 = 2 * a0 / (-a1 - Sqrt(D))
                        root2 = (-a1 - Sqrt(D)) / (2 * a2)
                    Else
                        root1 = (-a1 + Sqrt(D)) / (2 * a2)
                        root2 = 2 * a0 / (-a1 + Sqrt(D))
                    End If

                    Dim counter As Integer
                    If root1 >= -1 And root1 <= 1 Then           'preso il subset valido
                        counter = 0
                    Else : counter = 1
                    End If

                    If counter = 0 Then     'risolvo nei due casi
                        EtaAtt = root1
                    Else : EtaAtt = root2
                    End If

                ElseIf Abs(a2) < 1.0E-10 Then          'discriminante lineare
                    EtaAtt = -a0 / a1
                End If

                ' The ξ relation is chosen exactly as in the four-node case.
                If Abs(Sigy3 + EtaAtt * Sigy4) >= Abs(Sigx3 + EtaAtt * Sigx4) Then
                    CsiAtt = (4 * XMedio1 - (Sigy1 + EtaAtt * Sigy2)) / (Sigy3 + EtaAtt * Sigy4)
                Else
                    CsiAtt = (4 * YMedio1 - (Sigx1 + EtaAtt * Sigx2)) / (Sigx3 + EtaAtt * Sigx4)
                End If

                ' Serendipity corner functions. Each one equals ¼(1±ξ)(1±η)(±ξ ±η − 1), written
                ' with the sign moved into a factor. At the centre ξ = η = 0 each corner gives
                ' −0.25.
                NTCM(1, 1) = 0.25 * (1 - CsiAtt) * (EtaAtt - 1) * (1 + CsiAtt + EtaAtt)
                NTCM(1, 2) = 0.25 * (1 + CsiAtt) * (EtaAtt - 1) * (1 - CsiAtt + EtaAtt)
                NTCM(1, 3) = 0.25 * (1 + CsiAtt) * (EtaAtt + 1) * (-1 + CsiAtt + EtaAtt)
                NTCM(1, 4) = 0.25 * (CsiAtt - 1) * (EtaAtt + 1) * (CsiAtt - EtaAtt + 1)

                'secondo polinomio
                NTCM(1, 5) = 1 / 2 * (1 - EtaAtt) * (1 - Pow(CsiAtt, 2))
                ' Together with the N5 line above, these are the midside functions. N5 sits on the
                ' edge η = −1 (nodes 1–2), N6 on ξ = 1 (nodes 2–3), N7 on η = 1 (nodes 3–4) and N8
                ' on ξ = −1 (nodes 4–1). At the centre each gives 0.5, so all eight values sum to
                ' 1.
                NTCM(1, 6) = 1 / 2 * (1 + CsiAtt) * (1 - Pow(EtaAtt, 2))
                NTCM(1, 7) = 1 / 2 * (1 + EtaAtt) * (1 - Pow(CsiAtt, 2))
                NTCM(1, 8) = 1 / 2 * (1 - CsiAtt) * (1 - Pow(EtaAtt, 2))

                ' Eight nodes fill columns 1–16, x values on odd columns and y values on even
                ' ones.
                ProjectionMatrix(1, 1) = NTCM(1, 1)
                ProjectionMatrix(1, 3) = NTCM(1, 2)
                ProjectionMatrix(1, 5) = NTCM(1, 3)
                ProjectionMatrix(1, 7) = NTCM(1, 4)
                ProjectionMatrix(1, 9) = NTCM(1, 5)
                ProjectionMatrix(1, 11) = NTCM(1, 6)
                ProjectionMatrix(1, 13) = NTCM(1, 7)
                ProjectionMatrix(1, 15) = NTCM(1, 8)

                ProjectionMatrix(2, 2) = NTCM(1, 1)
                ProjectionMatrix(2, 4) = NTCM(1, 2)
                ProjectionMatrix(2, 6) = NTCM(1, 3)
                ProjectionMatrix(2, 8) = NTCM(1, 4)
                ProjectionMatrix(2, 10) = NTCM(1, 5)
                ProjectionMatrix(2, 12) = NTCM(1, 6)
                ProjectionMatrix(2, 14) = NTCM(1, 7)
                ProjectionMatrix(2, 16) = NTCM(1, 8)

                'rifaccio tutto sul secondo elemento (la seconda faccia)

                Sigy1 = x12_12(1, 2) + x12_12(2, 2) + x12_12(3, 2) + x12_12(4, 2)
                ' From here the same steps are repeated for the second element at the second
                ' point. The first element's intermediate values are replaced.
                Sigy2 = -x12_12(1, 2) - x12_12(2, 2) + x12_12(3, 2) + x12_12(4, 2)
                Sigy3 = -x12_12(1, 2) + x12_12(2, 2) + x12_12(3, 2) - x12_12(4, 2)
                Sigy4 = x12_12(1, 2) - x12_12(2, 2) + x12_12(3, 2) - x12_12(4, 2)
                Sigx1 = y34_12(1, 2) + y34_12(2, 2) + y34_12(3, 2) + y34_12(4, 2)
                Sigx2 = -y34_12(1, 2) - y34_12(2, 2) + y34_12(3, 2) + y34_12(4, 2)
                Sigx3 = -y34_12(1, 2) + y34_12(2, 2) + y34_12(3, 2) - y34_12(4, 2)
                Sigx4 = y34_12(1, 2) - y34_12(2, 2) + y34_12(3, 2) - y34_12(4, 2)

                a2 = Sigy4 * Sigx2 - Sigx4 * Sigy2
                a1 = Sigx1 * Sigy4 + Sigy3 * Sigx2 - Sigy2 * Sigx3 + 4 * XMedio2 * Sigx4 - Sigy1 * Sigx4 - 4 * YMedio2 * Sigy4
                a0 = Sigx1 * Sigy3 + 4 * Sigx3 * XMedio2 - Sigx3 * Sigy1 - 4 * YMedio2 * Sigy3

                If a2 <> 0 Then

                    Dim D As Double = Pow(a1, 2) - 4 * a2 * a0

                    If a1 > 0 Then
                        root1 = 2 * a0 / (-a1 - Sqrt(D))
                        root2 = (-a1 - Sqrt(D)) / (2 * a2)
                    Else
                        root1 = (-a1 + Sqrt(D)) / (2 * a2)
                        root2 = 2 * a0 / (-a1 + Sqrt(D))
                    End If

                    Dim counter As Integer
                    If root1 >= -1 And root1 <= 1 Then
                        counter = 0
                    Else : counter = 1
                    End If

                    If counter = 0 Then     'risolvo nei due casi
                        EtaAttBis = root1
                    Else : EtaAttBis = root2
                    End If

                ElseIf Abs(a2) < 1.0E-10 Then          'discriminante lineare
                    EtaAttBis = -a0 / a1
                End If

                If Abs(Sigy3 + EtaAttBis * Sigy4) >= Abs(Sigx3 + EtaAttBis * Sigx4) Then
                    CsiAttBis = (4 * XMedio2 - (Sigy1 + EtaAttBis * Sigy2)) / (Sigy3 + EtaAttBis * Sigy4)
                Else
                    CsiAttBis = (4 * YMedio2 - (Sigx1 + EtaAttBis * Sigx2)) / (Sigx3 + EtaAttBis * Sigx4)
                End If

                ' Serendipity corner functions of the second element at the second point.
                NTCM(2, 1) = 0.25 * (1 - CsiAttBis) * (EtaAttBis - 1) * (1 + CsiAttBis + EtaAttBis)
                NTCM(2, 2) = 0.25 * (1 + CsiAttBis) * (EtaAttBis - 1) * (1 - CsiAttBis + EtaAttBis)
                NTCM(2, 3) = 0.25 * (1 + CsiAttBis) * (EtaAttBis + 1) * (-1 + CsiAttBis + EtaAttBis)
                NTCM(2, 4) = 0.25 * (CsiAttBis - 1) * (EtaAttBis + 1) * (CsiAttBis - EtaAttBis + 1)

                'secondo polinomio
                NTCM(2, 5) = 1 / 2 * (1 - EtaAttBis) * (1 - Pow(CsiAttBis, 2))
                NTCM(2, 6) = 1 / 2 * (1 + CsiAttBis) * (1 - Pow(EtaAttBis, 2))
                NTCM(2, 7) = 1 / 2 * (1 + EtaAttBis) * (1 - Pow(CsiAttBis, 2))
                NTCM(2, 8) = 1 / 2 * (1 - CsiAttBis) * (1 - Pow(EtaAttBis, 2))

                ' The second element fills columns 17–32, after the first element's sixteen DOFs.
                ProjectionMatrix(3, 17) = NTCM(2, 1)
                ProjectionMatrix(3, 19) = NTCM(2, 2)
                ProjectionMatrix(3, 21) = NTCM(2, 3)
                ProjectionMatrix(3, 23) = NTCM(2, 4)
                ProjectionMatrix(3, 25) = NTCM(2, 5)
                ProjectionMatrix(3, 27) = NTCM(2, 6)
                ProjectionMatrix(3, 29) = NTCM(2, 7)
                ProjectionMatrix(3, 31) = NTCM(2, 8)

                ProjectionMatrix(4, 18) = NTCM(2, 1)
                ProjectionMatrix(4, 20) = NTCM(2, 2)
                ProjectionMatrix(4, 22) = NTCM(2, 3)
                ProjectionMatrix(4, 24) = NTCM(2, 4)
                ProjectionMatrix(4, 26) = NTCM(2, 5)
                ProjectionMatrix(4, 28) = NTCM(2, 6)
                ProjectionMatrix(4, 30) = NTCM(2, 7)
                ProjectionMatrix(4, 32) = NTCM(2, 8)

                ' Pᵀ is 32×4, the intermediate product is 32×4 and the result is 32×32.
                TransposeCopy(ProjectionMatrix, TransposedProjectionMatrix, 4, 32)

                'Ottengo la matrice Proiezione (TempProectionMatrix) degli elementi con una multiplicazione riga per colonna
                MultiplyAccumulate(TransposedProjectionMatrix, InputMatrix, 32, 4, 4, TempProectionMatrix)
                ' Like the other cases, this second product reads the intermediate matrix built on
                ' the line above.
                MultiplyAccumulate(TempProectionMatrix, ProjectionMatrix, 32, 4, 32, ResultMatrix)

        End Select

    End Sub
#End Region

End Module
