' Fills contour cells of a result plot, draws polygons and lines onto the CAD document, builds
' tables of OLE color integers and moves 3D points for display. DrawNetwork averages a cell's
' vertex values and orders the vertices around their centroid when there are more than three. It
' then picks a band color from the level table and passes the arrays to PolygonFill. PolygonFill
' packs the 1-based coordinate arrays (index 0 unused) into 0-based pairs for VDDrawPolygon.
' DrawNetwork reads the level count NLiv and Rotire3D reads the angle RotireY from the class.
Imports System.Drawing.Imaging
Imports System.Math
Imports Dormeto.DirectCad.NET8

Partial Public Class DisegnoRisultati


    Private Structure zLbl_Type
        Dim lblW As Double
        Dim LblH As Double
        Dim X1 As Single
        Dim x2 As Single
        Dim Y1 As Single
        Dim y2 As Single
        Dim OK As Boolean
    End Structure

#Region "Plot Results"
    ''' <summary>
    ''' XV and YV are ByRef, so any reordering below changes the caller's arrays as well as the
    ''' polygon that gets drawn.
    ''' </summary>
    Private Sub DrawNetwork(ByRef XV() As Double, ByRef YV() As Double, ByRef ZV() As Double, ByRef ZLin() As LineLevell_Type, ByRef FactorScala As Single)
        Dim I, IR As Integer
        Dim vZ As Double
        Dim ColR As Integer
        Dim VT() As Double, NV As Integer, XM, YM As Double

        ' Only elements 1..NV are used. With NV = 0 the average is 0/0 = NaN, no band comparison
        ' holds, and the top level's color is used.
        NV = UBound(XV)

        'Centro Morfologico del Poligono
        For I = 1 To NV
            vZ += ZV(I)
        Next I
        vZ = vZ / NV

        ' Cells with three or fewer vertices keep their given order.
        If NV > 3 Then
            XM = 0
            YM = 0
            For I = 1 To NV
                XM += XV(I)
                YM += YV(I)
            Next I
            XM /= NV
            YM /= NV

            ReDim VT(NV)
            For I = 1 To NV
                ' Atan2 gives each vertex's direction from the centroid in (-π, π], for example
                ' π/4 for offset (1,1) and π for (-1,0). These angles are passed with XV and YV to
                ' QuickSort3V over the range 1..NV.
                VT(I) = Math.Atan2(YV(I) - YM, XV(I) - XM)
            Next I
            QuickSort3V(VT, XV, YV, 1, NV, 1)
        End If

        ' The top level's color is the default. The loop chooses band IR when ZLin(IR).dLinVal <=
        ' vZ < ZLin(IR+1).dLinVal. With levels 0, 10, 20 (NLiv = 3), vZ = 12 takes level 2's color
        ' and vZ = 25 keeps level 3's.
        ColR = ZLin(NLiv).lLinCol
        For IR = 1 To NLiv - 1
            If ZLin(IR).dLinVal <= vZ And vZ < ZLin(IR + 1).dLinVal Then
                ColR = ZLin(IR).lLinCol
                Exit For
            End If
        Next IR
        Me.PolygonFill(XV, YV, ColR, FactorScala)
    End Sub

    ''' <summary>
    ''' Fill Polygon
    ''' </summary>
    Public Sub PolygonFill(ByRef XV() As Double, ByRef YV() As Double, FillColor As Integer, ByRef FactorScalaR As Single)
        Dim I As Integer, NV As Integer

        NV = UBound(XV)
        Dim vt(UBound(XV) - 1) As Object
        For I = 1 To NV
            vt(I - 1) = New Object() {XV(I), YV(I)}
        Next I
        Me.VDDrawPolygon(cad.ActiveDocument, vt, FillColor, 0, Nothing, False)
    End Sub


    ''' <summary>
    ''' Draw Polygon
    ''' </summary>
    Public Function VDDrawPolygon(ByRef Vd As Geostru.xDirectCad.GeoStruCad.DirectCAD, ByRef arr() As Object, ByRef color As Integer, ByRef fill As Short, Optional ByRef LineWeight As Object = Nothing, Optional ByRef DrawEdges As Boolean = True) As Geostru.xDirectCad.GeoStruCad.Objects.GCadPoligon
        ' Each arr element must be a two-item array holding x then y. The arrays are copied into
        ' parallel arrays of the same length.
        Dim PolX() As Double, PolY() As Double

        ReDim PolX(arr.Length - 1)
        ReDim PolY(arr.Length - 1)

        For i = 0 To arr.Length - 1
            PolX(i) = arr(i)(0)
            PolY(i) = arr(i)(1)
        Next

        ' The border starts black and the fill is converted from the OLE integer color.
        Dim Tpoly As Geostru.xDirectCad.GeoStruCad.Objects.GCadPoligon = Vd.dwPolyGon(PolX, PolY, PolX.Length(), System.Drawing.Color.Black, ColorTranslator.FromOle(color), "")
        ' Only fill values -1 and 7 turn the shape into a closed polyline. Any other value leaves
        ' it as dwPolyGon built it.
        If fill = -1 Then
            Tpoly.IsPolyLine = True
            Tpoly.ClosePolygon()
        ElseIf fill = 7 Then
            Tpoly.IsPolyLine = True
            Tpoly.ClosePolygon()
        End If

        Tpoly.BorderWidth = LineWeight
        ' Matching the border to the fill hides the cell edges, so adjacent filled cells show no
        ' outline between them.
        If DrawEdges = False Then
            Tpoly.BorderColor = ColorTranslator.FromOle(color)
        End If
        Return Tpoly

    End Function

    ''' <summary>
    ''' Unlike VDDrawPolygon, the color here is already a Color rather than an OLE integer, and the
    ''' dash style is always solid.
    ''' </summary>
    Public Function VDDrawLine(ByRef Vd As Geostru.xDirectCad.GeoStruCad.DirectCAD, ByRef X1 As Double, ByRef Y1 As Double, ByRef x2 As Double, ByRef y2 As Double, color As Color) As Geostru.xDirectCad.GeoStruCad.Objects.GCadLine
        Dim Tline As Geostru.xDirectCad.GeoStruCad.Objects.GCadLine = Vd.dwLine(X1, Y1, x2, y2, color, System.Drawing.Drawing2D.DashStyle.Solid)
        Return Tline
    End Function

    ''' <summary>
    ''' Returns NCol OLE color integers. Only the sizes 2, 16, 256, 1280 and 1792 get values. Any
    ''' other size returns an array of zeros.
    ''' </summary>
    Public Function ColorTable(NCol As Integer) As Integer()
        Dim CTab() As Integer, icc, Icog, IR, IB, Ig, IV As Integer
        ReDim CTab(NCol - 1)
        Select Case NCol
            Case 2
                CTab(0) = ColorTranslator.ToOle(Color.White)
                CTab(1) = ColorTranslator.ToOle(Color.Gray)
            ' The stored entries are QBColor indices 0 to 15.
            Case 16
                For icc = 0 To 15
                    Icog = 255 * (Math.Sqrt(icc) / Math.Sqrt(15))
                    If icc < 8 Then
                        Ig = 255 * (Math.Sqrt(icc) / Math.Sqrt(7))
                    Else
                        Ig = 255 * (Math.Sqrt(15 - icc) / Math.Sqrt(7))
                    End If
                    IB = 255 * (1 - Math.Sqrt(icc) / Math.Sqrt(15))
                    CTab(icc) = RGB(Icog, Ig, IB)
                    CTab(icc) = QBColor(icc)
                Next icc

            Case 256
                For icc = 0 To 255
                    ' Red rises and blue falls with the square root of icc, and green peaks at the
                    ' middle. Index 0 is (0,0,255), index 255 is (255,0,0) and index 127 is about
                    ' (180,255,75).
                    Icog = 255 * (Math.Sqrt(icc) / Math.Sqrt(255))
                    If icc < 128 Then
                        Ig = 255 * (Math.Sqrt(icc) / Math.Sqrt(127))
                    Else
                        Ig = 255 * (Math.Sqrt(255 - icc) / Math.Sqrt(127))
                    End If
                    IB = 255 * (1 - Math.Sqrt(icc) / Math.Sqrt(255))
                    CTab(icc) = RGB(Icog, Ig, IB)
                Next icc

            Case 256 * 5
                ' Five 256-step ramps run magenta→blue→cyan→green→yellow→red, with index = IR*256
                ' + IV. For example index 600 gives IR = 2, IV = 88, which is (0,255,167).
                ' Interaction.Switch returns the value paired with the first true test.
                icc = 0
                For IR = 0 To 4
                    For IV = 0 To 255
                        Icog = Interaction.Switch(IR = 0, 255 - IV, IR = 1, 0, IR = 2, 0, IR = 3, IV, IR = 4, 255)
                        Ig = Interaction.Switch(IR = 0, 0, IR = 1, IV, IR = 2, 255, IR = 3, 255, IR = 4, 255 - IV)
                        IB = Interaction.Switch(IR = 0, 255, IR = 1, 255, IR = 2, 255 - IV, IR = 3, 0, IR = 4, 0)
                        CTab(icc) = RGB(Icog, Ig, IB)
                        icc += 1
                    Next IV

                Next IR

            ' icc starts at the zero that Dim gives it. Seven ramps run
            ' white→magenta→blue→cyan→green→yellow→red→black.
            Case 256 * 7
                For IR = 0 To 6
                    For IV = 0 To 255
                        Icog = Interaction.Switch(IR = 0, 255, IR = 1, 255 - IV, IR = 2, 0, IR = 3, 0, IR = 4, IV, IR = 5, 255, IR = 6, 255 - IV)
                        Ig = Interaction.Switch(IR = 0, 255 - IV, IR = 1, 0, IR = 2, IV, IR = 3, 255, IR = 4, 255, IR = 5, 255 - IV, IR = 6, 0)
                        IB = Interaction.Switch(IR = 0, 255, IR = 1, 255, IR = 2, 255, IR = 3, 255 - IV, IR = 4, 0, IR = 5, 0, IR = 6, 0)
                        CTab(icc) = RGB(Icog, Ig, IB)
                        icc += 1
                    Next IV
                Next IR

        End Select

        Return CTab
    End Function

    ''' <summary>
    ''' Holds one contour level. DrawNetwork reads entries 1..NLiv by dLinVal and lLinCol and
    ''' expects the values in ascending order.
    ''' </summary>
    Structure LineLevell_Type
        Dim dLinVal As Double   'Line Value
        Dim lLinCol As Integer  'Line Color
        Dim lLinSps As Integer  'Line Spacings
        Dim sLblTes As String   'Label Text
        Dim lLblCol As Integer  'Label Color
        Dim lLblFSz As Integer  'Label Font Size
    End Structure

    ''' <summary>
    ''' AngB is π/2 rounded through Single, so its cosine is about -4e-8 and X barely moves. Y
    ''' shifts by -0.5·Z and Z is negated, so (2,3,4) becomes about (2,1,-4).
    ''' </summary>
    Public Sub ProiectieOblica(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double)
        Dim AngB As Double
        Dim Lproiez As Double = 0.5
        AngB = CSng(PI / 2)
        X1 = X1 - Lproiez * Math.Cos(AngB) * Z1
        Y1 = Y1 - Lproiez * Math.Sin(AngB) * Z1
        Z1 = -Z1
    End Sub
    ''' <summary>
    ''' With AngA and ThrD at zero the matrix reduces to a rotation about Y by RotireY radians: X' =
    ''' cos·X − sin·Z, Y' = Y, Z' = sin·X + cos·Z. For RotireY = π/2, (1,0,0) becomes (0,0,1).
    ''' </summary>
    Public Sub Rotire3D(ByRef X1 As Double, ByRef Y1 As Double, ByRef Z1 As Double)
        Dim AngA, AngB, ThrD As Double
        Dim X, Y, Z As Double
        AngA = 0.0
        AngB = RotireY
        ThrD = 0.0

        ' The original values are copied first because X1 and Y1 are overwritten before the later
        ' formulas use all three inputs.
        X = X1
        Y = Y1
        Z = Z1

        X1 = Math.Cos(ThrD) * Math.Cos(AngB) * X + (Math.Sin(ThrD) * Math.Cos(AngA) + Math.Cos(ThrD) * Math.Sin(AngB) * Math.Sin(AngA)) * Y + (Math.Sin(ThrD) * Math.Sin(AngA) - Math.Cos(ThrD) * Math.Sin(AngB) * Math.Cos(AngA)) * Z
        Y1 = -Math.Cos(AngB) * Math.Sin(ThrD) * X + (Math.Cos(ThrD) * Math.Cos(AngA) - Math.Sin(ThrD) * Math.Sin(AngB) * Math.Sin(AngA)) * Y + (Math.Cos(ThrD) * Math.Sin(AngA) + Math.Sin(ThrD) * Math.Sin(AngB) * Math.Cos(AngA)) * Z
        Z1 = Math.Sin(AngB) * X - Math.Cos(AngB) * Math.Sin(AngA) * Y + Math.Cos(AngB) * Math.Cos(AngA) * Z

    End Sub

    ''' <summary>
    ''' The IDs come in numbered families. The INIT/END pairs mark the inclusive ranges 1000–1999
    ''' and 2000–2999.
    ''' </summary>
    Public Enum EPLOTRESULT_TYPE
        ' Results for shell elements
        ID_PLOTRESULT_NODALSTRESSES = 10

        ID_PLOTRESULT_SIGMAX = 11
        ID_PLOTRESULT_SIGMAY = 12
        ID_PLOTRESULT_SIGMAXY = 13

        ID_PLOTRESULT_SIGMA1 = 14
        ID_PLOTRESULT_SIGMA2 = 15

        ID_PLOTRESULT_VONMISES = 16

        ID_PLOTRESULT_STRAINS = 20

        ID_PLOTRESULT_EPSILONX = 21
        ID_PLOTRESULT_EPSILONY = 22
        ID_PLOTRESULT_EPSILONXY = 23

        ID_PLOTRESULT_EPSILON1 = 24
        ID_PLOTRESULT_EPSILON2 = 25

        ID_PLOTRESULT_MAXSHEAR = 26

        ' Results for seepage input
        ID_PLOTRESULT_DISPLACEMENTS = 30

        ID_PLOTRESULT_DISPX = 31
        ID_PLOTRESULT_DISPy = 32
        ID_PLOTRESULT_DISPTOT = 33

        ID_PLOTRESULT_TOTALHEAD = 34

        ID_PLOTRESULT_FLOWS = 35
        ID_PLOTRESULT_POREPRESSURE = 36

        ID_PLOTRESULT_GWT = 37
        ID_PLOTRESULT_PRESSUREHEADS = 38
        ID_PLOTRESULT_FLOWRATE = 39

        ID_PLOTRESULT_TOTALVELOCITY = 40
        ID_PLOTRESULT_VELOCITYVECTOR = 41

        ID_PLOTRESULT_ELEMENTSTRESS = 42
        ID_PLOTRESULT_MSHAPE = 43
        ID_PLOTRESULT_SSHAPE = 44
        ID_PLOTRESULT_DISPLVECT = 45
        ID_PLOTRESULT_ESIGMAX = 46
        ID_PLOTRESULT_ESIGMAy = 47

        ID_PLOTRESULT_ESIGMAXY = 48
        ID_PLOTRESULT_ESIGMA1 = 49
        ID_PLOTRESULT_ESIGMA2 = 50
        ID_PLOTRESULT_EVONMISSES = 51
        ' New in Version 12
        ID_PLOTRESULT_MODALSHAPE = 52

        ID_PLOTRESULT_SEISMICFORCES = 53
        ID_PLOTRESULT_NODALSTRAINTS = 54

        ID_MODE_SHAPE_INIT = 1000
        ID_MODE_SHAPE_END = 1999

        ID_SEISMIC_SHAPE_INIT = 2000
        ID_SEISMIC_SHAPE_END = 2999

        ID_SHOW_ELEMENTINFO = 3000
        ID_SHOW_NODEINFO = 3001
        ID_SHOW_NODESPECTRA = 3002
        ID_SHOW_NODERESPONSE = 3003
        ID_SHOW_STRUCTUREINFO = 3004

        ID_PLOTRESULT_INDEFORMATA = 3005
        ID_PLOTRESULT_DEFORMATA = 3006
        ID_PLOTRESULT_INDEFORMATACOLORATA = 3007
        ID_PLOTRESULT_DEFORMATACOLORATA = 3008
    End Enum

#End Region

End Class
