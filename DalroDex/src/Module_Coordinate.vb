''' <summary>
''' Maps a point into a frame shifted by (Xc, Yc) with Y flipped. Since A is zero, x2 = X1 + Xc and
''' y2 = Yc - Y1.
''' </summary>
Module Module_Coordinate

#Region "SchimbaCoordinate"

    Public Sub SchimbaCoordonate(
       ByRef X1 As Double,
       ByRef Y1 As Double,
       ByRef x2 As Double,
       ByRef y2 As Double,
       ByRef Xc As Double,
       ByRef Yc As Double)


        Dim A As Double = 0

        x2 = System.Math.Cos(A) * X1 - System.Math.Sin(A) * Y1 + Xc
        y2 = -(System.Math.Sin(A) * X1 + System.Math.Cos(A) * Y1) + Yc


    End Sub

#End Region

End Module
