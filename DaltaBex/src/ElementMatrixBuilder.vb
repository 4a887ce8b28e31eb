''' <summary>
''' Assembles the Ndof×Ndof element matrix EK for 2D seepage over one element by Gauss quadrature.
''' ImType picks the 3-, 6-, 4- or 8-node element, the array sizes, and which quadrature table and
''' shape-derivative routine are used. At each point the derivatives in B are mapped through the
''' inverse of B·Coord, combined with the diagonal permeability C_K as Bz^T·C_K·Bz, weighted, and
''' summed into EK. Coord must hold Nnod rows of x,y node coordinates.
''' </summary>
Module ElementMatrixBuilder
    Sub BuildElementMatrices(ByRef ImType As Integer, ByRef Nrg_int As Integer,
        ByRef i As Integer, ByRef Coord(,) As Double,
        ByRef EK(,) As Double, ByRef IPlane As Integer)
        '+++++++++++++++++++++++++++++++++++++++++++++++++++
        'This subroutine computes the local stiffness matrix
        '+++++++++++++++++++++++++++++++++++++++++++++++++++


        Dim W As Double
        Dim Delta_x21(2, 2) As Double
        Dim Delta_inv(2, 2) As Double
        Dim Delta_jj As Double


        Dim kg As Short
        Dim jj As Short
        Dim Nnod As Short
        Dim Ndof As Short
        Dim Ndim As Short


        Dim B(,) As Double
        Dim Bz(,) As Double
        Dim PHI() As Double
        Dim Thick As Double


        Dim CB(,) As Double
        Dim Bt(,) As Double
        Dim CD_K(,) As Double

        Dim C_K(2, 2) As Double

        Dim EG_pts(,) As Double
        Dim EG_int() As Double

        ' The off-diagonal terms stay zero, so permeability is treated as aligned with the x and y
        ' axes.
        For kg = 1 To 2
            For jj = 1 To 2
                C_K(kg, jj) = 0
            Next jj
        Next kg

        ' With IPlane = 1 the permeabilities are used as given. Otherwise they are divided by
        ' SimulationState.PenaltySeepage only in phase 1, and any other phase yields an all-zero EK.
        If (IPlane = 1) Then
            C_K(1, 1) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(i).MaterialType).Permeability_X
            C_K(2, 2) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(i).MaterialType).Permeability_Y
        ElseIf (SimulationState.AirType = 1) Then
            ' Example: Permeability_X = 1E-5 with PenaltySeepage = 1000 gives C_K(1,1) = 1E-8.
            C_K(1, 1) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(i).MaterialType).Permeability_X / SimulationState.PenaltySeepage
            C_K(2, 2) = ModelData.HydraulicMaterialTypes(ModelData.ElementTypes(i).MaterialType).Permeability_Y / SimulationState.PenaltySeepage
        Else
            C_K(1, 1) = 0
            C_K(2, 2) = 0
        End If

        ' Ndof equals Nnod for every element type, so EK is square with one row per node.
        Select Case ImType
            Case 1
                ReDim B(2, 3)
                ReDim Bz(2, 3)
                ReDim CB(2, 3)
                ReDim Bt(3, 2)
                ReDim CD_K(3, 3)
                ReDim PHI(3)
                Nnod = 3
                Ndof = 3
            Case 2
                ReDim B(2, 6)
                ReDim Bz(2, 6)
                ReDim CB(2, 6)
                ReDim Bt(6, 2)
                ReDim CD_K(6, 6)
                ReDim PHI(6)
                Nnod = 6
                Ndof = 6
            Case 3
                ReDim B(2, 4)
                ReDim Bz(2, 4)
                ReDim CB(2, 4)
                ReDim Bt(4, 2)
                ReDim CD_K(4, 4)
                ReDim PHI(4)
                Nnod = 4
                Ndof = 4
            Case 4
                ReDim B(2, 8)
                ReDim Bz(2, 8)
                ReDim CB(2, 8)
                ReDim Bt(8, 2)
                ReDim CD_K(8, 8)
                ReDim PHI(8)
                Nnod = 8
                Ndof = 8
        End Select
        Ndim = 2

        'Set Gauss integration scheme
        ReDim EG_pts(Nrg_int, 2)
        ReDim EG_int(Nrg_int)

        ' EK is cleared here, so the loop sums into a fresh matrix instead of adding to the
        ' caller's previous contents.
        Call FiniteElementKernels.ZeroMatrixRange(EK, Ndof, Ndof)

        If (ImType = 1 Or ImType = 2) Then
            Call FiniteElementKernels.SetQuadratureRule(EG_pts, EG_int, Nrg_int)
        Else
            Call GaussTables.FillGaussRule(EG_pts, EG_int, Nrg_int)
        End If

        For kg = 1 To Nrg_int

            Select Case ImType
                Case 1
                    'Linear triangle
                    Call FiniteElementKernels.ComputeLinearShapeDerivatives(B, PHI, EG_pts, kg)
                Case 2
                    'Quadratic triangle
                    Call FiniteElementKernels.ComputeQuadraticShapeDerivatives(B, PHI, EG_pts, kg)
                Case 3
                    Call GaussTables.FillQuadShapeFunctions(B, PHI, EG_pts, kg)
                Case 4
                    Call FiniteElementKernels.ComputeSerendipityDerivatives(B, PHI, EG_pts, kg)
            End Select

            ' Delta_x21 = B·Coord is the 2×2 Jacobian of global x,y with respect to the local
            ' coordinates at point kg.
            Call FiniteElementKernels.MultiplyMatrices(B, Coord, Delta_x21, Ndim, Nnod, Ndim)

            Call FiniteElementKernels.InvertMatrix2x2(Delta_x21, Delta_inv, Delta_jj)

            ' Bz holds the shape derivatives with respect to x and y.
            Call FiniteElementKernels.MultiplyMatrices(Delta_inv, B, Bz, Ndim, Ndim, Nnod)

            Call FiniteElementKernels.MultiplyMatrices(C_K, Bz, CB, Ndim, Ndim, Nnod)

            Call FiniteElementKernels.TransposeMatrixCopy(Bt, Bz, Ndim, Nnod)

            ' CD_K = Bz^T·C_K·Bz, the Nnod×Nnod contribution of this point.
            Call FiniteElementKernels.MultiplyMatrices(Bt, CB, CD_K, Nnod, Ndim, Nnod)

            Thick = 1

            ' Triangle weights get an extra 0.5, the reference triangle's area. For example,
            ' Delta_jj = 4 and EG_int(kg) = 1 give W = 2 for a triangle and W = 4 for a quad.
            If (ImType = 1 Or ImType = 2) Then
                W = 0.5 * Delta_jj * EG_int(kg) * Thick
            Else
                W = Delta_jj * EG_int(kg) * Thick
            End If

            Call FiniteElementKernels.ScaleMatrixEntries(CD_K, W, Nnod, Nnod)

            ' Summing over all Nrg_int points completes the integral, and EK is returned with no
            ' further scaling.
            Call FiniteElementKernels.AddMatrices(EK, CD_K, Nnod, Nnod)
        Next kg
    End Sub

End Module
