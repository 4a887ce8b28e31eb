' Solves symmetric linear systems and computes eigenvalues for matrices held in compact 1-based
' storage, overwriting the input arrays in place. ForwardEliminate and ApplyGivensRotations read a
' band table whose column 1 is the diagonal and whose column c holds the entry c-1 places right of
' it. FactorCholeskyBand and SolveCholeskyBand share a skyline vector a with diagonal pointers ja,
' and the factor call must run first. ApplyGivensRotations leaves DD and DL in the layout that
' TridiagonalEigenvalues shifts on entry, so those two run in that order.
Option Strict On
Option Explicit On
Option Infer Off

Friend Module MatrixSolvers

    ''' <summary>
    '''  Risolve il sistema a banda "Sa=f" con il metodo di eliminazione di Gauss
    ''' </summary>
    Public Sub ForwardEliminate(
        ByRef m As Integer, 'semibanda
        ByRef n As Integer, 'numero delle equazioni
        ByRef S(,) As Double, 'matrice dei coefficienti
        ByRef f() As Double) 'vettore termini noti

        'processo di eliminazione
        Dim nEq As Integer = n
        ' Only the upper half is stored: row i holds A(i,i) in column 1 and A(i,i+c-1) in column
        ' c, so nBand counts the diagonal plus the upper off-diagonals.
        Dim nBand As Integer = m
        Dim nLast As Integer = nEq - 1
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2MaxChanged(nLast)
        Dim k, row, col, j, src, i As Integer
        Dim factor As Double

        For k = 1 To nLast
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(k)
            row = k + 1
            ' Column col of pivot row k drives row k+col-1. With nBand=3 and k=1, col=2 updates
            ' row 2 by S(1,2)/S(1,1), and col=3 updates row 3 by S(1,3)/S(1,1).
            For col = 2 To nBand
                ' Symmetry lets S(k,col), above the diagonal, stand for the eliminated entry
                ' A(row,k) below it.
                factor = S(k, col) / S(k, 1)
                src = col
                For j = 1 To nBand
                    ' Row column j lines up with pivot column j+col-1. Once that passes the band
                    ' nothing is left to subtract, so for col=3 of nBand=3 only S(row,1) changes.
                    If src <= nBand Then
                        S(row, j) = S(row, j) - factor * S(k, src)
                        src = src + 1
                    End If
                Next j
                f(row) = f(row) - factor * f(k)
                row = row + 1
                ' Near the last equation fewer rows remain below the pivot, so the loop stops
                ' before indexing past nEq.
                If row > nEq Then Exit For
            Next col
        Next k

        'processo di sostituzione all'indietro
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(nEq)
        For k = 1 To nEq
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(nEq - 1)
            src = nEq + 1
            ' Rows run from nEq down to 1. Later unknowns were already removed from f(row), so
            ' dividing by the unscaled pivot gives the unknown.
            row = src - k
            f(row) = f(row) / S(row, 1)
            For i = 1 To row - 1
                col = row + 1 - i
                ' The solved unknown is pushed up its column: row i couples to it through
                ' S(i,row-i+1), which exists only inside the band.
                If col <= nBand Then
                    f(i) = f(i) - S(i, col) * f(row)
                End If
            Next i
        Next k
    End Sub

    ''' <summary>
    '''  Fattorizzazione di Cholesky di una matrice memorizzata a sky-line
    ''' </summary>
    ''' <param name="a">matrice trattata da Cholesky</param>
    ''' <param name="ja">vettore che individua i termini diagonali</param>
    ''' <param name="n">numero equazioni</param>
    Public Sub FactorCholeskyBand(ByRef a() As Double, ByRef ja() As Integer, ByRef n As Integer)
        ' Each column of the upper triangle sits in a from its profile top down to its diagonal,
        ' and ja(j) is the index of A(j,j). With ja = 1,3,6, a(2) and a(3) are A(1,2) and A(2,2).
        ' U, with A = U^T U, overwrites a in place.
        Dim j, i, k, kj, ki, first, lo As Integer
        Dim c As Double

        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2MaxChanged(n)
        a(1) = Math.Sqrt(a(1))
        For j = 2 To n
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar2ValChanged(j)
            ' kj makes a(kj+i) equal A(i,j), and first is the top row stored in column j. For
            ' column 3 with ja(2)=3 and ja(3)=6, kj=3 and first=1.
            kj = ja(j) - j
            first = ja(j - 1) - kj + 1
            For i = first To j
                c = a(kj + i)
                ki = ja(i) - i
                If i <> 1 Then
                    ' The dot product covers only rows stored in both columns, starting at the
                    ' lower of their two profile tops. Rows above either top are zero in U.
                    lo = ja(i - 1) - ki + 1
                    If first > lo Then
                        lo = first
                    End If
                    If lo <> i Then
                        For k = lo To i - 1
                            c = c - a(kj + k) * a(ki + k)
                        Next k
                    End If
                End If
                a(kj + i) = c / a(ki + i)
            Next i
            ' c still holds A(j,j) minus the squares above it, from the pass with i=j. It must be
            ' positive, otherwise Sqrt gives NaN.
            a(kj + j) = Math.Sqrt(c)
        Next j
    End Sub

    ''' <summary>
    '''  Sostituzione in avanti e all'indietro per la matrice fattorizzata a sky-line
    ''' </summary>
    ''' <param name="a">matrice trattata da Cholesky</param>
    ''' <param name="b">termine noto con A*x=b</param>
    ''' <param name="ja">vettore che individua i termini diagonali</param>
    ''' <param name="n">numero equazioni</param>
    Public Sub SolveCholeskyBand(ByRef a() As Double, ByRef b() As Double, ByRef ja() As Integer, ByRef n As Integer)
        Dim k, kb, kj, lm, i As Integer
        Dim c As Double

        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)
        DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(n)

        'sostituzione in avanti
        b(1) = b(1) / a(1)
        ' The forward pass solves U^T y = b, using stored column k as row k of U^T over its
        ' profile rows lm..k-1.
        For k = 2 To n
            DaltaBex.Solver.FrmAnalysisEventManager.RaiseProgressBar3ValChanged(k)
            kj = ja(k) - k
            lm = ja(k - 1) - kj + 1
            c = b(k)
            If lm <> k Then
                For i = lm To k - 1
                    c = c - a(kj + i) * b(i)
                Next i
            End If
            b(k) = c / a(kj + k)
        Next k

        'sostituzione all'indietro
        For kb = 2 To n
            ' The back pass solves U x = y by columns from n down to 2. Each x(k), times column k
            ' of U, is subtracted from the earlier rows in that column's profile.
            k = n + 2 - kb
            kj = ja(k) - k
            c = b(k) / a(kj + k)
            b(k) = c
            lm = ja(k - 1) - kj + 1
            If lm <> k Then
                For i = lm To k - 1
                    b(i) = b(i) - c * a(kj + i)
                Next i
            End If
        Next kb
        ' Column 1 has nothing above its diagonal, so only the division remains. b now holds x.
        b(1) = b(1) / a(1)
    End Sub

    ''' <summary>
    '''  Riduzione della matrice memorizzata a profilo
    ''' </summary>
    ''' <param name="a">matrice a sky-line</param>
    ''' <param name="ja">vettore che individua i termini diagonali</param>
    Public Sub MultiplyProfileMatrix(ByRef a() As Double, ByRef ja() As Integer, ByRef n As Integer, ByRef m As Integer)
        ' The equation count comes from the upper bound of ja, so ja must be sized exactly to the
        ' equations.
        Dim nd As Integer = UBound(ja)
        Dim i, j, k, ik, kk, jk, jk1, jp, off As Integer
        Dim piv, fac As Double

        ' This is Gaussian elimination on the profile-stored upper triangle, in the same a/ja
        ' layout. Pivot i reduces each lower row j across columns k >= j.
        For i = 1 To nd - 1
            piv = a(ja(i))
            off = 0
            For j = i + 1 To nd
                off = off + 1
                ' off is j-i, so ik points to A(i,j), off places above column j's diagonal. It is
                ' inside the profile only while it lies past the end of column j-1.
                ik = ja(j) - off
                If ik - ja(j - 1) > 0 Then
                    fac = a(ik) / piv
                    jp = -1
                    For k = j To nd
                        jp = jp + 1
                        ' For column k = j+jp, kk points to A(j,k), and jk points to A(i,k), off
                        ' rows higher.
                        kk = ja(j + jp) - jp
                        jk = kk - off
                        jk1 = ja(j + jp - 1)
                        ' Only A(i,k) is tested, because a profile holds every row from its top
                        ' down. If row i is stored, the lower row j is stored too.
                        If jk - jk1 > 0 Then
                            a(kk) = a(kk) - fac * a(jk)
                        End If
                    Next k
                End If
            Next j
        Next i
    End Sub

    ''' <summary>
    '''  Autovalori di una matrice simmetrica tridiagonale con il metodo QL
    ''' </summary>
    ''' <param name="DD">diagonale; in uscita gli autovalori ordinati</param>
    ''' <param name="DL">sotto-diagonale</param>
    ''' <param name="c">tolleranza</param>
    ''' <param name="K">indicatore d'errore (1 se si supera il numero massimo di iterazioni)</param>
    ''' <param name="m">numero massimo di iterazioni</param>
    Public Sub TridiagonalEigenvalues(ByRef DD() As Double, ByRef DL() As Double, ByRef c As Double, ByRef K As Integer, ByRef n As Integer, ByRef m As Integer)
        Dim i As Integer
        Dim il As Integer = UBound(DD)
        Dim j, l, cont, lp, ie, ii, found As Integer
        Dim p, d, bbk, c1, g, r, s, b As Double

        ' On entry DL(j) couples rows j-1 and j. Shifting down makes it couple j and j+1, and the
        ' zero in DL(il) makes the split search below stop by il at the latest.
        If il <> 1 Then
            For j = 2 To il
                DL(j - 1) = DL(j)
            Next j
        End If
        DL(il) = 0.0
        p = 0.0
        d = 0.0

        For l = 1 To il
            cont = 0
            ' p is a running maximum of c times the size of row l, so the negligibility threshold
            ' never shrinks.
            bbk = c * (Math.Abs(DD(l)) + Math.Abs(DL(l)))
            If p < bbk Then
                p = bbk
            End If

            ' i is the first row from l whose coupling is negligible, which splits off block l..i.
            ' If i=l, DD(l)+d is already an eigenvalue.
            For i = l To il
                If Math.Abs(DL(i)) <= p Then
                    Exit For
                End If
            Next i

            If i <> l Then
                Do
                    ' After m iterations on one l the routine returns with K=1, leaving DD partly
                    ' converged and unsorted beyond l.
                    If cont = m Then
                        K = 1
                        Exit Sub
                    End If
                    cont = cont + 1
                    c1 = DD(l)
                    bbk = DD(l + 1) - c1
                    ' Both branches give the same value, written so the larger magnitude is
                    ' divided by. For example, DD(l)=1, DD(l+1)=3, DL(l)=1 takes the second branch
                    ' with g=1 and r=√2, giving 0.414. That makes the shift 0.586, the eigenvalue
                    ' 2-√2 of that 2x2 block.
                    If Math.Abs(bbk) < Math.Abs(DL(l)) Then
                        g = bbk * 0.5 / DL(l)
                        r = Math.Sqrt(g * g + 1.0)
                        bbk = g + r
                        If g < 0.0 Then
                            bbk = g - r
                        End If
                        DD(l) = DL(l) / bbk
                    Else
                        g = 2.0 * DL(l) / bbk
                        r = Math.Sqrt(g * g + 1.0)
                        DD(l) = DL(l) * g / (1.0 + r)
                    End If
                    ' The shift is subtracted from every diagonal below l, and d sums all shifts
                    ' so that DD(l)+d recovers an original eigenvalue.
                    bbk = c1 - DD(l)
                    lp = l + 1
                    If lp <= il Then
                        For j = lp To il
                            DD(j) = DD(j) - bbk
                        Next j
                    End If
                    d = d + bbk
                    g = DD(i)
                    s = 1.0
                    b = 0.0
                    ie = i - 1
                    ' The QL sweep runs j from i-1 down to l with plane rotations. Each branch
                    ' divides by the larger of g and DL(j), so the square root argument stays at
                    ' most 2.
                    For ii = l To ie
                        j = ie - ii + l
                        c1 = s * DL(j)
                        bbk = s * g
                        If Math.Abs(g) >= Math.Abs(DL(j)) Then
                            s = DL(j) / g
                            r = Math.Sqrt(s * s + 1.0)
                            DL(j + 1) = b * g * r
                            b = s / r
                            s = 1.0 / r
                        Else
                            s = g / DL(j)
                            r = Math.Sqrt(s * s + 1.0)
                            DL(j + 1) = b * DL(j) * r
                            b = 1.0 / r
                            s = s / r
                        End If
                        g = s * DD(j) - b * c1
                        DD(j + 1) = bbk + b * (s * c1 + b * DD(j))
                    Next ii
                    DL(l) = b * g
                    DD(l) = s * g
                Loop Until Math.Abs(DL(l)) <= p
            End If

            'ordinamento degli autovalori
            g = DD(l) + d
            ' The loop inserts g into DD(1..l-1), which is kept ascending: larger entries move up
            ' one place until one not larger is met.
            found = 0
            If l <> 1 Then
                For ii = 2 To l
                    j = l - ii + 2
                    If g >= DD(j - 1) Then
                        found = 1
                        If found <> 0 Then Exit For
                    End If
                    DD(j) = DD(j - 1)
                Next ii
            End If
            If found = 0 Then
                j = 1
            End If
            DD(j) = g
            K = 0
        Next l
    End Sub

    ''' <summary>
    '''  Riduzione di una matrice simmetrica a banda in forma tridiagonale con rotazioni di Givens
    ''' </summary>
    ''' <param name="a">matrice a banda</param>
    ''' <param name="DD">in uscita la diagonale</param>
    ''' <param name="DL">in uscita la sotto-diagonale</param>
    Public Sub ApplyGivensRotations(ByRef a(,) As Double, ByRef DD() As Double, ByRef DL() As Double, ByRef neq As Integer, ByRef semiband As Integer)
        Dim i, k, kmax, lb, jj, ic, first, p, q, r0, rEnd, t, col, lc As Integer
        Dim xc, g, beta, sn, s2, c2, sc, t1, t2 As Double
        Dim nn As Integer = UBound(a, 1)
        Dim mb As Integer
        ' mb is the number of off-diagonals in the band table, and nn is the order.
        mb = UBound(a, 2) - 1
        ' The last two rows are already tridiagonal.
        kmax = nn - 2

        If kmax >= 1 Then
            For k = 1 To kmax
                DaltaBex.Solver.ControlloInterruzione()
                lb = mb
                If nn - k < mb Then
                    lb = nn - k
                End If
                For jj = 2 To lb
                    ' ic falls from lb to 2, zeroing A(k,k+ic) against A(k,k+ic-1) by rotating
                    ' planes p-1 and p. For example, mb=2 and k=1 zeroes A(1,3) by rotating planes
                    ' 2 and 3.
                    ic = 2 + lb - jj
                    first = k + ic
                    ' Each rotation spills an entry xc just outside the band, and p steps by mb to
                    ' chase it off the matrix. In the example, A(2,5) appears and is removed at
                    ' p=5 against A(2,4).
                    For p = first To nn Step mb
                        If p <> first Then
                            ' An entry already below the threshold needs no rotation, and neither
                            ' does the rest of its chase.
                            If Math.Abs(xc) < 1.1754943508222875E-38 Then
                                Exit For
                            End If
                            q = p - mb
                            g = -a(q - 1, mb + 1) / xc
                            r0 = p - mb
                        Else
                            If Math.Abs(a(k, ic + 1)) < 1.1754943508222875E-38 Then
                                Exit For
                            End If
                            g = -a(k, ic) / a(k, ic + 1)
                            r0 = k
                        End If
                        beta = 1.0 / Math.Sqrt(1.0 + g * g)
                        sn = g * beta
                        s2 = sn * sn
                        c2 = beta * beta
                        sc = sn * beta
                        ' The rotated 2x2 diagonal block is computed into t1 and t2 first, because
                        ' all three new values need the old a(p-1,1) and a(p,1).
                        t1 = s2 * a(p - 1, 1) - 2.0 * sc * a(p - 1, 2) + c2 * a(p, 1)
                        t2 = c2 * a(p - 1, 1) + 2.0 * sc * a(p - 1, 2) + s2 * a(p, 1)
                        a(p - 1, 2) = sc * (a(p - 1, 1) - a(p, 1)) + (s2 - c2) * a(p - 1, 2)
                        a(p - 1, 1) = t1
                        a(p, 1) = t2
                        rEnd = p - 2
                        For t = r0 To rEnd
                            ' Row t's entry in column p-1 sits at offset p-1-t, so the column pair
                            ' is col and col+1.
                            col = p - t
                            t1 = sn * a(t, col) - beta * a(t, col + 1)
                            a(t, col + 1) = beta * a(t, col) + sn * a(t, col + 1)
                            a(t, col) = t1
                        Next t
                        q = p - mb
                        If p <> first Then
                            a(q - 1, mb + 1) = sn * a(q - 1, mb + 1) - beta * xc
                        End If
                        lc = mb - 1
                        ' Row pairs right of the block are rotated too, at most mb-1 of them and
                        ' none past column nn.
                        If nn - p < mb - 1 Then
                            lc = nn - p
                        End If
                        If lc > 0 Then
                            For t = 1 To lc
                                t1 = sn * a(p - 1, t + 2) - beta * a(p, t + 1)
                                a(p, t + 1) = beta * a(p - 1, t + 2) + sn * a(p, t + 1)
                                a(p - 1, t + 2) = t1
                            Next t
                        End If
                        ' Rotating row p-1 against row p spills into A(p-1,p+mb), one beyond the
                        ' band. That value becomes xc for the next p.
                        If p + mb <= nn Then
                            xc = -beta * a(p, mb + 1)
                            a(p, mb + 1) = sn * a(p, mb + 1)
                        End If
                    Next p
                Next jj
            Next k
        End If

        'diagonale e sotto-diagonale
        DL(1) = 0.0
        ' DD gets the diagonal and DL(i) the coupling of rows i-1 and i, which is the layout
        ' TridiagonalEigenvalues expects.
        For i = 1 To nn
            DD(i) = a(i, 1)
        Next i
        If 2 <= nn Then
            For i = 2 To nn
                DL(i) = a(i - 1, 2)
            Next i
        End If
    End Sub

End Module
