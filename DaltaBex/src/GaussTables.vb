'--------------METODI SHAPE FUNCTION--------------------
Friend Module GaussTables


    '---------------QUADRANGLE SHAPE FUNCTION------------------------
    Public Sub FillGaussRule(ByRef Shape_function(,) As Double, ByRef Deriv_shape_funct() As Double, ByRef NFunz As Integer)


        ' Writes the NFunz-point integration rule for the square [-1,1]x[-1,1]: point coordinates
        ' go into Shape_function (column 1 xi, column 2 eta) and the matching weights into
        ' Deriv_shape_funct. Any other NFunz leaves both arrays untouched. Indexing starts at 1,
        ' so both arrays must allow index NFunz.
        Select Case NFunz

            'Linear Quadrangle
            Case 1
                ' A single point at the centre carries the whole reference area, so its weight is
                ' 4.
                Shape_function(1, 1) = 0
                Shape_function(1, 2) = 0
                Deriv_shape_funct(1) = 4

                'Quadratic quadrangle
            Case 4
                ' Points sit at ±1/√3 ≈ ±0.577, ordered counterclockwise from (-,-), each with
                ' weight 1, which sums to the area 4.
                Shape_function(1, 1) = -1 / Math.Sqrt(3)
                Shape_function(1, 2) = -1 / Math.Sqrt(3)
                Shape_function(2, 1) = 1 / Math.Sqrt(3)
                Shape_function(2, 2) = -1 / Math.Sqrt(3)
                Shape_function(3, 1) = 1 / Math.Sqrt(3)
                Shape_function(3, 2) = 1 / Math.Sqrt(3)
                Shape_function(4, 1) = -1 / Math.Sqrt(3)
                Shape_function(4, 2) = 1 / Math.Sqrt(3)
                Deriv_shape_funct(1) = 1
                Deriv_shape_funct(2) = 1
                Deriv_shape_funct(3) = 1
                Deriv_shape_funct(4) = 1


                'Biquadratic quadrangle
            Case 9
                ' Points are at ±√(3/5) ≈ ±0.775 and 0, with corners 1–4, edge midpoints 5–8 and
                ' the centre 9.
                Shape_function(1, 1) = -Math.Sqrt(3 / 5)
                Shape_function(1, 2) = -Math.Sqrt(3 / 5)
                Shape_function(2, 1) = Math.Sqrt(3 / 5)
                Shape_function(2, 2) = -Math.Sqrt(3 / 5)
                Shape_function(3, 1) = Math.Sqrt(3 / 5)
                Shape_function(3, 2) = Math.Sqrt(3 / 5)
                Shape_function(4, 1) = -Math.Sqrt(3 / 5)
                Shape_function(4, 2) = Math.Sqrt(3 / 5)
                Shape_function(5, 1) = 0
                Shape_function(5, 2) = -Math.Sqrt(3 / 5)
                Shape_function(6, 1) = Math.Sqrt(3 / 5)
                Shape_function(6, 2) = 0
                Shape_function(7, 1) = 0
                Shape_function(7, 2) = Math.Sqrt(3 / 5)
                Shape_function(8, 1) = -Math.Sqrt(3 / 5)
                Shape_function(8, 2) = 0
                Shape_function(9, 1) = 0
                Shape_function(9, 2) = 0
                ' Each weight is a product of the 1D weights 5/9 and 8/9. For example, a corner
                ' gets 5/9·5/9 = 25/81, and the total is (4·25+4·40+64)/81 = 324/81 = 4.
                Deriv_shape_funct(1) = 25 / 81
                Deriv_shape_funct(2) = 25 / 81
                Deriv_shape_funct(3) = 25 / 81
                Deriv_shape_funct(4) = 25 / 81
                Deriv_shape_funct(5) = 40 / 81
                Deriv_shape_funct(6) = 40 / 81
                Deriv_shape_funct(7) = 40 / 81
                Deriv_shape_funct(8) = 40 / 81
                Deriv_shape_funct(9) = 64 / 81

        End Select
    End Sub

    '----------------DERIVATE SHAPE FUNCTION---------------------
    Public Sub FillQuadShapeFunctions(ByRef Deriv_shape_funct_F(,) As Double, ByRef Shape_funct() As Double, ByRef Coord_sistema_isop(,) As Double, ByRef I As Integer)

        Dim Eta As Double, Meno_eta As Double, Piu_eta As Double, Meno_xi As Double, Piu_xi As Double
        Dim Xi As Double = Coord_sistema_isop(I, 1)

        '-------caso 4 nodi------------------------------------
        Eta = Coord_sistema_isop(I, 2)
        ' Each factor carries 0.25, so it already equals a derivative term of a bilinear shape
        ' function.
        Meno_eta = 0.25 * (1 - Eta)
        Piu_eta = 0.25 * (1 + Eta)
        Meno_xi = 0.25 * (1 - Xi)
        Piu_xi = 0.25 * (1 + Xi)

        ' A product of two factors carries 1/16, so ×4 restores N = (1±xi)(1±eta)/4. At xi = eta =
        ' 0, each N is 0.25.
        Shape_funct(1) = 4 * Meno_xi * Meno_eta
        Shape_funct(2) = 4 * Piu_xi * Meno_eta
        Shape_funct(3) = 4 * Piu_xi * Piu_eta
        Shape_funct(4) = 4 * Meno_xi * Piu_eta

        ' Row 1 holds dN/dxi for nodes 1..4, counterclockwise from (-1,-1). For example, dN1/dxi =
        ' -(1-eta)/4.
        Deriv_shape_funct_F(1, 1) = -Meno_eta
        Deriv_shape_funct_F(1, 2) = Meno_eta
        Deriv_shape_funct_F(1, 3) = Piu_eta
        Deriv_shape_funct_F(1, 4) = -Piu_eta
        ' Row 2 holds dN/deta. For example, dN2/deta = -(1+xi)/4.
        Deriv_shape_funct_F(2, 1) = -Meno_xi
        Deriv_shape_funct_F(2, 2) = -Piu_xi
        Deriv_shape_funct_F(2, 3) = Piu_xi
        Deriv_shape_funct_F(2, 4) = Meno_xi

    End Sub
    '--------------------------------------------------------------

End Module
