' Computes axial loads in bar-like segments during a staged analysis, handling one segment w at
' stage f per call. Both routines rotate the end displacements C through the block-diagonal matrix
' G built from Beta, and take the axial force as E·A/lung times J(1,1)−J(3,1). UpdateBoltLoads
' adds that force to Pe and writes the tables. ComputeBoltReactions reads Pe without changing it
' and fills C2. Segments with Stage above f are skipped.
Imports DaltaBex.Strutture

Partial Friend Module BoltSegmentSolver

    Public Sub UpdateBoltLoads(ByRef H(,) As Double, ByRef f As Integer, ByRef w As Integer, ByRef ii As Integer, ByRef C(,) As Double, ByRef Pe(,) As Double)

        Dim Rs(2, 2) As Double 'Matrice di rotazione
        If Segments(w).Stage <= f Then

            ModelData.Displacements4(w + 1, 0) = w

            ' G holds the same rotation by Beta twice on its diagonal, one copy for each end node.
            Dim G(4, 4) As Double
            Dim J(4, 1) As Double
            Dim Beta As Double = Segments(w).Beta
            G(1, 1) = Math.Cos(Beta)
            G(1, 2) = Math.Sin(Beta)
            G(2, 1) = -Math.Sin(Beta)
            G(2, 2) = Math.Cos(Beta)
            G(3, 3) = Math.Cos(Beta)
            G(3, 4) = Math.Sin(Beta)
            G(4, 3) = -Math.Sin(Beta)
            G(4, 4) = Math.Cos(Beta)
            G(1, 3) = 0
            G(1, 4) = 0
            G(2, 3) = 0
            G(2, 4) = 0
            G(3, 1) = 0
            G(3, 2) = 0
            G(4, 1) = 0
            G(4, 2) = 0

            ' Each stage owns a six-column block starting at column 6·(f−1)+1, so for f=2 the
            ' values go to columns 7, 8, 10 and 11.
            ModelData.Displacements4(w + 1, 1 + (6 * f) - 6) = H(1, 1) * 100
            ModelData.Displacements4(w + 1, 2 + (6 * f) - 6) = H(2, 1) * 100
            ModelData.Displacements4(w + 1, 4 + (6 * f) - 6) = H(3, 1) * 100
            ModelData.Displacements4(w + 1, 5 + (6 * f) - 6) = H(4, 1) * 100

            'Verifica del vincolo
            Dim L0 As Double
            Dim L As Double
            ' L0 is the undeformed length. L moves the first end by H(1),H(2) and the second end
            ' by H(3),H(4).
            L0 = Math.Sqrt(((Segments(w).x2 - Segments(w).X1) ^ 2 + (Segments(w).y2 - Segments(w).Y1) ^ 2))
            L = Math.Sqrt(((Segments(w).x2 + H(3, 1) - Segments(w).X1 - H(1, 1)) ^ 2 + (Segments(w).y2 + H(4, 1) - Segments(w).Y1 - H(2, 1)) ^ 2))
            MultiplyAccumulate(G, C, 4, 4, 1, J)
            If Segments(w).Yielded = False Then
                Dim eff(2) As Double
                ' With E·A/lung = 1000 and J(1,1)−J(3,1) = 0.002, the increment is 2, so a Pe of 5
                ' becomes 7. eff(2) equals eff(1).
                eff(1) = Segments(w).YoungModulus * Segments(w).area / Segments(w).lung * (J(1, 1) - J(3, 1)) 'Vettore delle forze di contatto
                eff(2) = Segments(w).YoungModulus * Segments(w).area / Segments(w).lung * (J(1, 1) - J(3, 1)) 'Vettore delle forze di contatto
                Pe(w, 1) = Pe(w, 1) + eff(1) 'Aggiorno la matrice dei carichi
                Pe(w, 2) = Pe(w, 2) + eff(2) 'Aggiorno la matrice dei carichi
                ModelData.GaussStresses3(w + 1, 0) = w
                ' A lengthened or unchanged segment gets a negative first column and a positive
                ' fourth column. A shortened segment gets the reverse.
                If L >= L0 Then
                    ModelData.GaussStresses3(w + 1, 1 + (6 * f) - 6) = -Math.Abs(Pe(w, 1))
                    ModelData.GaussStresses3(w + 1, 4 + (6 * f) - 6) = Math.Abs(Pe(w, 2))
                Else
                    ModelData.GaussStresses3(w + 1, 1 + (6 * f) - 6) = Math.Abs(Pe(w, 1))
                    ModelData.GaussStresses3(w + 1, 4 + (6 * f) - 6) = -Math.Abs(Pe(w, 2))
                End If
            Else
                ' A yielded segment shows asterisks instead of numbers, and its Pe stays
                ' unchanged.
                ModelData.GaussStresses3(w + 1, 0) = w
                ModelData.GaussStresses3(w + 1, 1 + (6 * f) - 6) = "******"
                ModelData.GaussStresses3(w + 1, 4 + (6 * f) - 6) = "******"
            End If
        End If
    End Sub

    Public Sub ComputeBoltReactions(ByRef H(,) As Double, ByRef f As Integer, ByRef w As Integer, ByRef ii As Integer, ByRef C(,) As Double, ByRef Pe(,) As Double, ByRef C2(,) As Double)

        Dim Rs(2, 2) As Double

        If Segments(w).Stage <= f And Segments(w).Yielded = False Then
            Dim G(4, 4) As Double
            Dim J(4, 1) As Double
            Dim eff(2) As Double
            Dim Beta As Double = Segments(w).Beta
            G(1, 1) = Math.Cos(Beta)
            G(1, 2) = Math.Sin(Beta)
            G(2, 1) = -Math.Sin(Beta)
            G(2, 2) = Math.Cos(Beta)
            G(3, 3) = Math.Cos(Beta)
            G(3, 4) = Math.Sin(Beta)
            G(4, 3) = -Math.Sin(Beta)
            G(4, 4) = Math.Cos(Beta)
            G(1, 3) = 0
            G(1, 4) = 0
            G(2, 3) = 0
            G(2, 4) = 0
            G(3, 1) = 0
            G(3, 2) = 0
            G(4, 1) = 0
            G(4, 2) = 0
            MultiplyAccumulate(G, C, 4, 4, 1, J)

            eff(1) = Segments(w).YoungModulus * Segments(w).area / Segments(w).lung * (J(1, 1) - J(3, 1))
            eff(2) = Segments(w).YoungModulus * Segments(w).area / Segments(w).lung * (J(1, 1) - J(3, 1))
            ' With Pe = 5 and eff = 2, C2 gets −7 at the first end and 7 at the second, and Pe is
            ' not altered.
            C2(w, 1) = -(Pe(w, 1) + eff(1))
            C2(w, 2) = Pe(w, 2) + eff(2)

        End If
    End Sub
End Module
