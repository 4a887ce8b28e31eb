''' <summary>
''' Decides which side of the directed line from (fx1,fy1) to (fx2,fy2) the point (gx,gy) lies on.
''' It uses the sign of a 2D cross product, compared against a tolerance scaled by the largest input
''' magnitude from MaxOfFive.
''' </summary>
Module GeometryUtils
    Function ClassifySegmentSide(ByRef gx As Double, ByRef gy As Double, ByRef fx1 As Double, ByRef fy1 As Double, ByRef fx2 As Double,
                      ByRef fy2 As Double) As Short

        Dim side As Short = 0
        Dim det As Double
        Dim eps As Double

        Dim u1 As Double
        Dim v1 As Double
        Dim u2 As Double
        Dim v2 As Double

        eps = 1 * 10 ^ -60
        u2 = fx2 - fx1
        v2 = fy2 - fy1
        u1 = gx - fx1
        v1 = gy - fy1

        Dim m01 As Double
        Dim m02 As Double = Math.Abs(u2)
        Dim m03 As Double = Math.Abs(v2)
        Dim m04 As Double = Math.Abs(u1)
        Dim m05 As Double = Math.Abs(v1)
        Dim m06 As Double = Math.Abs(det)
        ' With eps at 1E-60 the band is tiny, so in practice only a det of exactly zero is
        ' reported as 0.
        m01 = eps * MaxOfFive(m02, m03, m04, m05, m06)

        ' Example: for the line from (0,0) to (1,0), point (0,1) gives det = -1 and side -1, while
        ' point (0,-1) gives det = 1 and side 1.
        det = v2 * u1 - u2 * v1

        If (det > m01) Then
            side = 1
        ElseIf (det >= -m01) Then
            side = 0
        Else
            side = -1
        End If
        Return side

    End Function
    Function MaxOfFive(ByRef h1 As Double, ByRef h2 As Double, ByRef h3 As Double, ByRef h4 As Double, ByRef h5 As Double) As Double
        Dim m As Double
        m = h1
        If (h2 >= m) Then
            m = h2
        End If
        If (h3 >= m) Then
            m = h3
        End If
        If (h4 >= m) Then
            m = h4
        End If
        If (h5 >= m) Then
            m = h5
        End If

        Return m
    End Function

End Module
