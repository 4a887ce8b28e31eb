' Builds the 6x6 stiffness matrix of a two-node plane frame element and then applies its rotation.
' BuildLocalMatrix reads the element's end coordinates and material properties from ModelData and
' stores its type in the shared field _elementType. FillBeamStiffness reads that field to choose
' between plain bending terms and shear-deformable terms. BuildTransformation then builds the
' rotation from the same end coordinates and multiplies rotT by ke into temp, then temp by rot
' back into ke. All arrays are used from index 1, so index 0 is ignored.
Imports System.Math

Partial Module BoltSegmentSolver

    Sub BuildLocalMatrix(ByRef Ie As Integer, ByRef ke As Double(,))

        ' Row 1 holds the start node and row 2 the end node; column 1 is x and column 2 is y.
        Dim tt = New Double(2, 2) {}

        'Member end coordinates
        tt(1, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(Ie).LNodes(1)).x
        tt(1, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(Ie).LNodes(1)).Y
        tt(2, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(Ie).LNodes(2)).x
        tt(2, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(Ie).LNodes(2)).Y

        'Element type selects the beam theory
        _elementType = ModelData.LinerElementTypes(Ie).ElementType

        'Local stiffness matrix
        FillBeamStiffness(
                ke,
                tt,
                ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(Ie).MaterialType).YoungModulus,
                ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(Ie).MaterialType).area,
                ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(Ie).MaterialType).InertialMoment,
                ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(Ie).MaterialType).ShearModulus,
                ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(Ie).MaterialType).ShearArea
            )

        'Rotation to global coordinates
        BuildTransformation(ke, tt)

    End Sub

    Sub FillBeamStiffness(
            ByRef ke As Double(,),
            ByRef tt As Double(,),
            ByRef youngModulus As Double,
            ByRef area As Double,
            ByRef inertia As Double,
            ByRef shearModulus As Double,
            ByRef shearArea As Double
        )

        ' If _elementType matches neither Select Case branch, k4, k6, k12 and phi stay 0 and
        ' ke(3,3) and ke(3,6) are not written.
        Dim k4, k12, k6, phi As Double

        'Members end x- y- coordinates
        Dim x1 = tt(1, 1)
        Dim y1 = tt(1, 2)
        Dim x2 = tt(2, 1)

        'Element Length
        Dim Le = Sqrt((tt(2, 2) - y1) ^ 2 + (x2 - x1) ^ 2)

        'Axial stiffness
        Dim kAxial = youngModulus * area / Le

        Select Case _elementType
            Case StringTable.a(24218), StringTable.a(24201)
                'Bending without shear deformation
                k12 = 12 * youngModulus * inertia / Le ^ 3
                k4 = youngModulus * inertia / Le
                k6 = 6 * youngModulus * inertia / Le ^ 2
            Case StringTable.a(22905), StringTable.a(22889)
                'Bending with shear deformation
                phi = 12 * youngModulus * inertia / (shearModulus * shearArea * Le ^ 2)
                k12 = 12 * youngModulus * inertia / (Le ^ 3 * (1 + phi))
                k4 = youngModulus * inertia / (Le * (1 + phi))
                k6 = 6 * youngModulus * inertia / (Le ^ 2 * (1 + phi))
        End Select

        'Local stiffness matrix
        ke(1, 1) = kAxial
        ke(4, 4) = ke(1, 1)
        ke(1, 2) = 0
        ke(2, 1) = ke(1, 2)
        ke(4, 5) = ke(1, 2)
        ke(5, 4) = ke(4, 5)
        ke(1, 3) = 0
        ke(3, 1) = ke(1, 3)
        ke(1, 6) = ke(1, 3)
        ke(6, 1) = ke(1, 6)
        ke(3, 4) = 0
        ke(4, 3) = ke(3, 4)
        ke(4, 6) = ke(3, 4)
        ke(6, 4) = ke(4, 6)
        ke(1, 4) = -ke(1, 1)
        ke(4, 1) = ke(1, 4)
        ke(1, 5) = 0
        ke(5, 1) = ke(1, 5)
        ke(2, 4) = ke(1, 5)
        ke(4, 2) = ke(2, 4)
        ke(2, 2) = k12
        ke(5, 5) = ke(2, 2)
        ke(2, 5) = -ke(2, 2)
        ke(5, 2) = ke(2, 5)
        ke(2, 3) = k6
        ke(3, 2) = ke(2, 3)
        ke(2, 6) = ke(2, 3)
        ke(6, 2) = ke(2, 6)

        Select Case _elementType
            Case StringTable.a(24218), StringTable.a(24201)
                ke(3, 3) = 4 * k4
                ke(3, 6) = 2 * k4
            Case StringTable.a(22905), StringTable.a(22889)
                ' With phi = 0 these reduce to 4·k4 and 2·k4, the terms of the branch without
                ' shear.
                ke(3, 3) = (4 + phi) * k4
                ke(3, 6) = (2 - phi) * k4
        End Select

        ke(6, 6) = ke(3, 3)
        ke(3, 5) = -k6
        ke(5, 3) = ke(3, 5)
        ke(5, 6) = ke(3, 5)
        ke(6, 5) = ke(5, 6)
        ke(6, 3) = ke(3, 6)
    End Sub

    Sub BuildTransformation(ByRef ke As Double(,), ByRef tt As Double(,))

        ' These arrays are declared 0 to 6; only indices 1 to 6 are filled and read.
        Dim rot = New Double(6, 6) {}
        Dim rotT = New Double(6, 6) {}
        Dim temp = New Double(6, 6) {}
        Dim n1, n2, n3 As Short

        'Rotation matrix of the member
        BuildRotationMatrix(rot, tt)

        n1 = 6
        n2 = 6
        n3 = 6

        TransposeMatrix(rot, rotT)

        ' Both products rely on all three sizes being 6, matching the 6x6 blocks.
        MultiplyAccumulate(rotT, ke, n1, n2, n3, temp)
        MultiplyAccumulate(temp, rot, n1, n2, n3, ke)
    End Sub

    Sub BuildRotationMatrix(ByRef rot As Double(,), ByRef tt As Double(,))

        Dim x2, y1, Le, cy, cxz, dy, beta, dx, cx, cz As Double
        Dim x1 As Double

        For i As Short = 1 To 6
            For j As Short = 1 To 6
                rot(i, j) = 0
            Next
        Next

        'Members end x- y- coordinates
        x1 = tt(1, 1)
        y1 = tt(1, 2)
        x2 = tt(2, 1)
        Dim y2 = tt(2, 2)
        beta = 0
        dx = x2 - x1
        dy = y2 - y1

        'Element Length
        Le = Sqrt((y2 - y1) ^ 2 + (x2 - x1) ^ 2)

        'Direction cosines
        cx = dx / Le
        cy = dy / Le
        cz = 0
        cxz = Sqrt(cx ^ 2 + cz ^ 2)

        ' With cx = 0.6 and cy = 0.8 this gives rot(2,1) = -0.8, rot(2,2) = 0.6 and rot(3,3) = 1.
        If cxz <> 0 Then
            rot(1, 1) = cx
            rot(1, 2) = cy
            rot(1, 3) = 0
            rot(2, 1) = -(cx * cy) / cxz
            rot(2, 2) = cxz
            rot(2, 3) = 0
            rot(3, 1) = 0
            rot(3, 2) = 0
            rot(3, 3) = cx / cxz
        End If

        'Vertical member
        If cxz = 0 Then
            rot(1, 1) = 0
            rot(1, 2) = cy
            rot(1, 3) = 0
            rot(2, 1) = -cy * Cos(beta)
            rot(2, 2) = 0
            rot(2, 3) = Sin(beta)
            rot(3, 1) = cy * Sin(beta)
            rot(3, 2) = 0
            rot(3, 3) = Cos(beta)
        End If

        ' The end-node block repeats only these entries; rot(4,6), rot(5,6), rot(6,4) and rot(6,5)
        ' keep the 0 from the clearing loop.
        rot(4, 4) = rot(1, 1)
        rot(4, 5) = rot(1, 2)
        rot(5, 4) = rot(2, 1)
        rot(5, 5) = rot(2, 2)
        rot(6, 6) = rot(3, 3)
    End Sub

    ''' <summary>
    ''' Only rows and columns 1 to 6 are copied, so row 0 and column 0 of target are not written.
    ''' </summary>
    Sub TransposeMatrix(ByRef source As Double(,), ByRef target As Double(,))
        For i As Short = 1 To 6
            For j As Short = 1 To 6
                target(j, i) = source(i, j)
            Next
        Next
    End Sub

End Module
