Option Explicit On

Imports DaltaBex.Solver

Module LinearSolver
    ''' <summary>
    ''' In-place Cholesky on skyline storage, 1-based. ij(i) is the position in A of diagonal (i,i),
    ''' so A(ij(i)-i+j) is entry (j,i). The matrix must be positive definite; a non-positive pivot
    ''' gives NaN or infinity, not an exception.
    ''' </summary>
    Public Sub DecomposeCholesky(ByRef A() As Double, ByRef n As Integer, ByRef ij() As Integer)
        '***************************************************************************************************
        '* FINITE ELEMENTS                                                                                 *
        '* Cholesky factorization A=L*Ut of the coefficient matrix of the linear system Ax=b, where L is a *
        '* lower triangular matrix. The variable A represents, initially, the matrix of coefficient        *
        '* while at output the Cholesky factorization. The elements of A are returned at the columnwise    *
        '* scheme.                                                                                         *
        '*-------------------------------------------------------------------------------------------------*
        '* INPUT:  A -=> Matrix A in the Creole form                                                       *
        '*         N -=> NumberOfElements of the problem                                                          *
        '*        Ij -=> Pointer to the degrees of freedom on the main diagonal                            *
        Dim i As Integer, j As Integer, js As Integer, k As Integer
        Dim kk As Integer, nn As Integer, mi As Integer
        Dim c As Double
        '
        'Calcolo dell'elemento (1,1).
        A(1) = Math.Sqrt(A(1))
        For i = 2 To n
            mi = ij(i) - i
            ' nn is the first stored row of column i; entries above it are zero and never read.
            nn = ij(i - 1) - mi + 1
            For j = nn To i
                c = A(mi + j)
                js = ij(j) - j
                ' Column 1 has no rows above its diagonal, and this check keeps ij(0) from being
                ' read.
                If j <> 1 Then
                    kk = ij(j - 1) - js + 1
                    ' The dot product runs only over rows stored in both column i and column j.
                    If nn > kk Then kk = nn
                    If kk <> j Then
                        For k = kk To j - 1
                            c = c - A(mi + k) * A(js + k)
                        Next
                    End If
                End If
                ' When j = i this writes a temporary value that the square root below overwrites.
                A(mi + j) = c / A(js + j)
            Next
            A(mi + i) = Math.Sqrt(c)
        Next
        '
    End Sub


    ''' <summary>
    ''' A must already be factorized by DecomposeCholesky with the same n and ij. b is overwritten
    ''' with x.
    ''' </summary>
    Public Sub SubstituteTriangular(ByRef A() As Double, ByRef b() As Double, ByRef n As Integer,
                             ByRef ij() As Integer)
        '***************************************************************************************************
        '* FINITE ELEMENTS                                                                                 *
        '* Solution of the linear system (L*Ut)x=b. The vector x, which is the solution of the system,    *
        '* replaces the vector b. From is given the Cholesky factorization A=L*Ut, where L is a lower      *
        '* triangular matrix.                                                                              *
        '*-------------------------------------------------------------------------------------------------*
        '* INPUT:  A -=> Cholesky factorization matrix                                                     *
        '*         b -=> The vector of the constant terms                                                  *
        '*         N -=> NumberOfElements of the problem                                                          *
        '*        Ij -=> Pointer to the degrees of freedom on the main diagonal                            *
        Dim i As Integer, js As Integer, ks As Integer
        Dim ih As Integer, k As Integer, nn As Integer
        Dim C As Double

        'Ricerca del vettore y tale che Ly=b.
        Call FrmAnalysisEventManager.RaiseProgressBar3MaxChanged(n)
        Call FrmAnalysisEventManager.RaiseProgressBar3MinChanged(0)
        b(1) = b(1) / A(1)
        For i = 2 To n
            Call FrmAnalysisEventManager.RaiseProgressBar3ValChanged(i)
            '
            'Calcolo dell'elemento (i,1).
            js = ij(i) - i
            nn = ij(i - 1) - js + 1
            C = b(i)
            ' nn = i means column i holds only its diagonal, so there is nothing to subtract.
            If nn <> i Then
                ih = i - 1
                For k = nn To ih
                    C = C - A(js + k) * b(k)
                Next
            End If
            'Calcolo degli altri elementi della matrice.
            b(i) = C / A(js + i)
        Next

        'Ricerca di x tale che (Ut)x=y.
        For ks = 2 To n
            ' i runs from n down to 2. Row 1 is finished after the loop.
            i = n + 2 - ks
            js = ij(i) - i
            C = b(i) / A(js + i)
            b(i) = C
            nn = ij(i - 1) - js + 1
            If nn = i Then GoTo 300
            ih = i - 1
            For k = nn To ih
                ' Column-oriented back substitution: once x(i) is known, its share is removed from
                ' every stored row above it.
                b(k) = b(k) - C * A(js + k)
            Next
300:    Next
        '
        b(1) = b(1) / A(1)
        '
    End Sub

End Module
