' Computes 4x4 matrices and scalar factors for quad shape element math from angles and strain-like
' components, returning all results through ByRef arguments. BuildQuadShapeMatrices fills three
' arrays indexed from 1 from a four-entry input vector. The other two routines each take an angle
' in degrees and one in radians and write their results into their last arguments. The routines
' share no state.
Imports System.Math

Partial Friend Module ElementMath

#Region "Routines"
    Public Sub BuildQuadShapeMatrices(ByRef a As Double(), ByRef b As Double(,), ByRef c As Double(,), ByRef d As Double(,))
        'variabili locali
        Dim i, j As Short

        Dim exx, eyy, exy, rotx, eq, ks, kz, sigm As Double

        'invio i parametri

        exx = a(1)
        eyy = a(2)
        exy = a(4)
        rotx = a(3)
        ' eq, ks and kz are deviations from the mean sigm; for example exx=3, eyy=0, exy=0 gives
        ' eq=2, ks=-1, kz=-1, sigm=1.
        eq = (2 * exx - eyy - exy) / 3
        ks = (2 * eyy - exy - exx) / 3
        kz = (2 * exy - exx - eyy) / 3
        sigm = (exx + eyy + exy) / 3

        'definizione degli operatori direzione
        For i = 1 To 4
            For j = 1 To 4
                b(i, j) = 0#
                c(i, j) = 0#
                d(i, j) = 0#
            Next j
        Next i

        'definizione degli operatori direzione
        b(1, 1) = 1.0#
        b(4, 1) = 1.0#
        b(2, 4) = 1.0#
        b(2, 2) = 1.0#
        b(1, 2) = 1.0#
        b(4, 4) = 1.0#
        b(1, 4) = 1.0#
        b(2, 1) = 1.0#
        b(4, 2) = 1.0#

        ' Divides every entry of b by 9*sigm, so with sigm=1 each unit entry becomes 1/9. If sigm
        ' is zero the routine returns here with b unscaled and c and d left all zero.
        For i = 1 To 4
            For j = 1 To 4
                If 9 * sigm = 0 Then Exit Sub
                b(i, j) = b(i, j) / (9 * sigm)
            Next j
        Next i

        c(1, 1) = 0.666666666666
        c(2, 2) = 0.666666666666
        c(4, 4) = 0.666666666666
        c(3, 3) = 2.0#
        c(2, 4) = -0.333333333333
        c(4, 2) = -0.333333333333
        c(1, 2) = -0.333333333333
        c(2, 1) = -0.333333333333
        c(1, 4) = -0.333333333333
        c(4, 1) = -0.333333333333

        d(3, 2) = rotx / 3
        d(4, 1) = ks / 3
        d(2, 4) = eq / 3
        d(4, 2) = eq / 3
        d(3, 3) = -kz
        d(3, 4) = -2 * rotx / 3
        d(1, 3) = rotx / 3
        d(4, 3) = -2 * rotx / 3
        d(1, 2) = kz / 3
        d(2, 1) = kz / 3
        d(3, 1) = rotx / 3
        d(2, 3) = rotx / 3
        d(2, 2) = ks / 3
        d(4, 4) = kz / 3
        d(1, 4) = ks / 3
        d(1, 1) = eq / 3

    End Sub

    Public Sub RotateStressComponents(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double, ByRef e As Double, ByRef f As Double)

        'variabili locali
        Dim ik, ge, sfr, dir, rh As Double

        'invio i parametri
        ge = a * 4.0# * Atan(1.0#) / 180.0#
        sfr = Sin(ge)
        dir = Cos(ge)

        ' e is used directly as radians, unlike a.
        ik = Cos(e)
        rh = Sin(e)

        'inserisce il risultato in f
        f = sfr * c + d * (ik / Sqrt(3.0#) - rh * sfr / 3.0#) - b * dir
    End Sub

    Public Sub ComputeShearFactors(ByRef a As Double, ByRef b As Double, ByRef c As Double, ByRef d As Double, ByRef e As Double, ByRef f As Double)

        'variabili locali
        Dim a1, a2, seng, aux, cosg, sin3x, den, a3, a4 As Double

        'invio i parametri
        aux = a * 4.0# * Atan(1.0#) / 180.0#
        a3 = Sin(c)
        cosg = Sin(aux)
        den = Sqrt(3.0#)
        d = cosg
        ' When |Sin(c)| exceeds 0.49, a4 carries its sign, e uses a closed form without Tan(3c),
        ' and f is set to zero.
        If Abs(a3) > 0.49 Then
            a4 = 1.0#
            If a3 < 0 Then a4 = -1.0#
            If b = 0.0 OrElse den = 0.0 Then Exit Sub
            e = (den * 0.5 - a4 * cosg * 0.5 / den) * den * 0.5 / b
            f = 0.0
            Exit Sub
        End If

        seng = Cos(c)
        sin3x = Cos(3.0 * c)
        a1 = Tan(3.0 * c)
        ' Each zero-divisor check returns early, leaving d already set but e and f as they were
        ' passed in.
        If seng = 0.0 Then Exit Sub
        a2 = a3 / seng
        If b = 0.0 Then Exit Sub
        If den = 0.0 Then Exit Sub
        e = den * seng / b * (1 + a2 * a1 + cosg * (a1 - a2) / den) * 0.5
        If (sin3x * b * b) = 0.0 Then Exit Sub
        f = 1.5 * (den * a3 + cosg * seng) / (sin3x * b * b)
    End Sub
#End Region

End Module
