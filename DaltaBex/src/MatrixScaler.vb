Module MatrixScaler
    'Divides the elements of the matrix by the given value
    Public Sub DivideMatrixElements(ByRef M(,) As Double, ByVal divisor As Double)
        Dim j, j1 As Integer
        ' The matrix is changed in place; a zero divisor gives Infinity or NaN entries, not an
        ' exception.
        For j = 0 To M.GetLength(0) - 1
            For j1 = 0 To M.GetLength(1) - 1
                M(j, j1) = M(j, j1) / divisor
            Next j1
        Next j
    End Sub
End Module
