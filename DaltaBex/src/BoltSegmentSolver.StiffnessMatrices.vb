Imports DaltaBex.Strutture

Partial Friend Module BoltSegmentSolver

    Public Segments() As BoltSegments

    Public Sub Reset()

        ' AssembleGlobal needs Segments assigned again after this.
        _elementType = Nothing
        Segments = Nothing

    End Sub
    ''' <summary>
    ''' Cuts every bolt that is not anchored (anchored bolts are bars between their two plane
    ''' elements) into one segment per host element it crosses, taking the host's first nCorners
    ''' nodes as a convex polygon, and fills Segments from index 1 with the bolt material's
    ''' constants.
    ''' </summary>
    Public Sub Initialize(Optional nCorners As Short = 3)
        Dim b, e, k As Integer
        Dim t0, t1, tk, num, den, area, dx, dy, ax, ay As Double
        Dim n As Integer = 0
        ReDim Segments(0)
        For b = 1 To UBound(ModelData.BoltElementTypes)
            With ModelData.BoltElementTypes(b)
                If .ModelType = StringTable.GetString(22847) Then Continue For
                dx = .x(2) - .x(1)
                dy = .Y(2) - .Y(1)
                If dx = 0 And dy = 0 Then Continue For
                For e = 1 To UBound(ModelData.ElementTypes)
                    ' The sign of the polygon's area puts "inside" on the same side of every edge.
                    area = 0
                    For k = 1 To nCorners
                        area += ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k)).x * ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k Mod nCorners + 1)).Y - ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k Mod nCorners + 1)).x * ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k)).Y
                    Next
                    t0 = 0
                    t1 = 1
                    For k = 1 To nCorners
                        ax = ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k Mod nCorners + 1)).x - ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k)).x
                        ay = ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k Mod nCorners + 1)).Y - ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k)).Y
                        num = Math.Sign(area) * (ax * (.Y(1) - ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k)).Y) - ay * (.x(1) - ModelData.NodeTypes(ModelData.ElementTypes(e).Nodes(k)).x))
                        den = Math.Sign(area) * (ax * dy - ay * dx)
                        If den = 0 Then
                            If num < 0 Then t1 = -1
                        Else
                            tk = -num / den
                            If den > 0 Then t0 = Math.Max(t0, tk) Else t1 = Math.Min(t1, tk)
                        End If
                    Next
                    If t1 - t0 > 0.000001 Then
                        n += 1
                        ReDim Preserve Segments(n)
                        Segments(n).PlaneElem = e
                        Segments(n).X1 = .x(1) + t0 * dx
                        Segments(n).Y1 = .Y(1) + t0 * dy
                        Segments(n).x2 = .x(1) + t1 * dx
                        Segments(n).y2 = .Y(1) + t1 * dy
                        Segments(n).lung = (t1 - t0) * Math.Sqrt(dx * dx + dy * dy)
                        Segments(n).Beta = Math.Atan(dy / dx)
                        Segments(n).YoungModulus = ModelData.BeamMaterialTypes(.MaterialType).YoungModulus
                        Segments(n).area = ModelData.BeamMaterialTypes(.MaterialType).area
                        Segments(n).ShearArea = ModelData.BeamMaterialTypes(.MaterialType).ShearArea
                        Segments(n).ShearModulus = ModelData.BeamMaterialTypes(.MaterialType).ShearModulus
                        Segments(n).InertialMoment = ModelData.BeamMaterialTypes(.MaterialType).InertialMoment
                        Segments(n).Stage = .Stage
                        Segments(n).MaterialType = .MaterialType
                        Segments(n).Behaviour = .Behaviour
                        Segments(n).Yielded = False
                    End If
                Next
            End With
        Next
    End Sub

    ''' <summary>
    ''' Truss stiffness of geosynthetic bar element between its two nodes, in global axes.
    ''' </summary>
    Public Sub AssembleBarElement(ByRef RMC(,) As Double, ByRef element As Integer)
        Dim x1, y1, x2, y2 As Double
        x1 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(element).Nodes(1)).x
        y1 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(element).Nodes(1)).Y
        x2 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(element).Nodes(2)).x
        y2 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(element).Nodes(2)).Y
        FillTrussStiffness(ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(element).MaterialType).YoungModulus, ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(element).MaterialType).area, Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2), Math.Atan((y2 - y1) / (x2 - x1)), RMC)
    End Sub

    'funzione per verificare i punti di intersezione tra gli elementi
    Public Function SegmentsIntersect(ByRef x1 As Double, ByRef y1 As Double, ByRef x2 As Double, ByRef y2 As Double, ByRef x3 As Double, ByRef y3 As Double, ByRef x4 As Double, ByRef y4 As Double) As Boolean

        ' si calcolano i parametri t e u delle due rette parametrizzate
        Dim t As Double
        Dim u As Double
        Dim dx21, dx13, dy13, dx43, dy21, dy43 As Double

        dx43 = (x4 - x3)
        dy43 = (y4 - y3)
        dx21 = (x2 - x1)
        dx13 = (x1 - x3)
        dy21 = (y2 - y1)
        dy13 = (y1 - y3)

        ' When the segments are parallel the shared denominator is zero, so t and u become
        ' infinite or NaN. Every comparison below then fails and the function returns False,
        ' collinear overlaps included.
        t = (dx43 * dy13 - dy43 * dx13) / (-dx43 * dy21 + dx21 * dy43)
        ' t and u are fractions of each segment's length, so the 1e-4 margin scales with the
        ' segments rather than being a fixed distance.
        u = (-dy21 * dx13 + dx21 * dy13) / (-dx43 * dy21 + dx21 * dy43)
        ' si verificano i casi in cui t e u sono compresi tra -1e-4 e 1.0001 poichè
        'non sempre riesce a ritornare un valore a 0; anche in questi casi le aste si intersecano

        If u >= -0.0001 And u <= 1.0001 And (t >= -0.0001 And t <= 1.0001) Then

            'se è verificata una intersezione allora la funzione ritorna un vero logico
            Return True
        End If

        'in caso contrario se non si verificano intersezioni allora la funzione ritorna un valore falso
        Return False

    End Function

    Public Sub AssembleGlobal(ByRef pianoSelezionato As Integer, ByRef Rsm As Double(,), ByRef stadioRisultato As Integer)

        Dim X1, Y1, X2, Y2 As Double
        Dim alfa As Double
        Dim i, j, nit As Short
        Dim meod As Short

        'azzera la matrice di rigidezza
        For i = 1 To CShort(UBound(Rsm, 1))
            For j = 1 To CShort(UBound(Rsm, 2))
                Rsm(i, j) = 0
            Next
        Next

        ' Segments is used from index 1, so element 0 is never read. CShort overflows above 32767
        ' segments.
        nit = CShort(UBound(Segments, 1))

        For i = 1 To nit
            'il primo tessuto del piano, attivo nello stadio e non plasticizzato, definisce la matrice
            If Segments(i).PlaneElem = pianoSelezionato And Segments(i).Stage <= stadioRisultato And Not Segments(i).Yielded Then

                Dim ris(4, 4) As Double

                X1 = Segments(i).X1
                Y1 = Segments(i).Y1
                X2 = Segments(i).x2
                Y2 = Segments(i).y2

                ' Atan returns an angle between -pi/2 and pi/2, so a bar pointing towards negative
                ' x gets its angle turned by pi. The truss matrix uses only cos², sin·cos and
                ' sin², which that turn leaves unchanged. A vertical bar gives ±Infinity in the
                ' division and Atan returns ±pi/2, while coincident ends give NaN.
                alfa = Math.Atan((Y2 - Y1) / (X2 - X1))

                FillTrussStiffness(Segments(i).YoungModulus, Segments(i).area, Segments(i).lung, alfa, ris)

                meod = SimulationState.ElementType
                Select Case meod

                    Case 1
                        ' pianoSelezionato is passed on as the index of the host element.
                        BuildLinearTriangle(ris, Rsm, pianoSelezionato, X1, Y1, X2, Y2)
                        ' Every branch returns, so only the first segment that passes the test is
                        ' assembled into Rsm. A ElementType other than 1 to 4 leaves Rsm all zero.
                        Return
                    Case 2
                        BuildQuadraticTriangle(ris, Rsm, pianoSelezionato, X1, Y1, X2, Y2)
                        Return
                    Case 3
                        AssembleQuad4Matrices(ris, Rsm, pianoSelezionato, X1, Y1, X2, Y2)
                        Return
                    Case 4
                        AssembleQuad8Matrices(ris, Rsm, pianoSelezionato, X1, Y1, X2, Y2)
                        Return

                End Select
                Return
            End If
        Next
    End Sub

    'matrice di rigidezza dell'asta bilatera nel sistema di riferimento cartesiano
    Public Sub FillTrussStiffness(ByRef YM As Double, ByRef rho0 As Double, ByRef L0 As Double, ByRef ALFA As Double, ByRef RMC(,) As Double)
        Dim stiff As Double

        ' This is the axial stiffness EA/L. For E=200000, A=0.001 and L=2 it gives 100, and at
        ' alfa=0 RMC(1,1)=100, RMC(1,3)=-100 and every sin term is 0. L0=0 gives infinite entries.
        stiff = YM * rho0 / L0

        RMC(1, 1) = stiff * Math.Pow(Math.Cos(ALFA), 2)
        RMC(1, 2) = stiff * Math.Sin(ALFA) * Math.Cos(ALFA)
        RMC(1, 3) = -stiff * Math.Pow(Math.Cos(ALFA), 2)
        RMC(1, 4) = -stiff * Math.Sin(ALFA) * Math.Cos(ALFA)
        RMC(2, 2) = stiff * Math.Pow(Math.Sin(ALFA), 2)
        RMC(2, 3) = -stiff * Math.Sin(ALFA) * Math.Cos(ALFA)
        RMC(2, 4) = -stiff * Math.Pow(Math.Sin(ALFA), 2)
        RMC(3, 3) = stiff * Math.Pow(Math.Cos(ALFA), 2)
        RMC(3, 4) = stiff * Math.Sin(ALFA) * Math.Cos(ALFA)
        RMC(4, 4) = stiff * Math.Pow(Math.Sin(ALFA), 2)

        'simmetrizza la matrice
        Dim I5, I6 As Short
        ' Each lower entry is written from the upper one before the reverse copy runs, so only the
        ' upper entries set above count. Any lower values RMC held on entry are overwritten.
        For I5 = 1 To 4
            For I6 = 1 To 4
                RMC(I6, I5) = RMC(I5, I6)
            Next I6
        Next I5
    End Sub

    Public Sub BuildLinearTriangle(ByRef cst(,) As Double, ByRef deriv(,) As Double, ByRef obcn As Integer, ByRef x As Double, ByRef y As Double, ByRef xp As Double, ByRef yp As Double)
        'interpola gli spostamenti degli estremi dell'asta sui nodi dell'elemento triangolare a 3 nodi
        'tramite le coordinate d'area e restituisce nella matrice deriv il prodotto Nt * cst * N

        Dim spf(4, 6) As Double
        Dim spft(6, 4), prod(6, 4) As Double
        Dim xij(3) As Double
        Dim yij(3) As Double
        Dim a(2, 3) As Double
        Dim l1, l2, l1p, l2p As Double

        xij(1) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(1)).x
        yij(1) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(1)).Y
        xij(2) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(2)).x
        yij(2) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(2)).Y
        xij(3) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(3)).x
        yij(3) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(3)).Y

        'coordinate d'area del primo estremo
        l1 = (-yij(2) * x + xij(3) * yij(2) + yij(3) * x + xij(2) * y - xij(2) * yij(3) - xij(3) * y) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))
        l2 = (yij(1) * x - xij(3) * yij(1) - yij(3) * x - xij(1) * y + xij(1) * yij(3) + xij(3) * y) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))
        ' The shared denominator is twice the signed area of the triangle, so a degenerate element
        ' divides by zero. A point on node 1 gives l1=1 and l2=0. Points outside the element give
        ' coordinates outside 0..1 and are extrapolated.
        a(1, 1) = l1
        a(1, 2) = l2
        a(1, 3) = 1 - l1 - l2

        ' Columns follow u1, v1, u2, v2, u3, v3 of the element nodes. Rows 1-2 are u and v of the
        ' first bar end and rows 3-4 those of the second, matching the order of cst.
        spf(1, 1) = a(1, 1)
        spf(1, 2) = 0
        spf(1, 3) = a(1, 2)
        spf(1, 4) = 0
        spf(1, 5) = a(1, 3)
        spf(1, 6) = 0
        spf(2, 1) = 0
        spf(2, 2) = a(1, 1)
        spf(2, 3) = 0
        spf(2, 4) = a(1, 2)
        spf(2, 5) = 0
        spf(2, 6) = a(1, 3)

        'coordinate d'area del secondo estremo
        l1p = (-yij(2) * xp + xij(3) * yij(2) + yij(3) * xp + xij(2) * yp - xij(2) * yij(3) - xij(3) * yp) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))
        l2p = (yij(1) * xp - xij(3) * yij(1) - yij(3) * xp - xij(1) * yp + xij(1) * yij(3) + xij(3) * yp) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))
        a(2, 1) = l1p
        a(2, 2) = l2p
        a(2, 3) = 1 - l1p - l2p

        spf(3, 1) = a(2, 1)
        spf(3, 2) = 0
        spf(3, 3) = a(2, 2)
        spf(3, 4) = 0
        spf(3, 5) = a(2, 3)
        spf(3, 6) = 0
        spf(4, 1) = 0
        spf(4, 2) = a(2, 1)
        spf(4, 3) = 0
        spf(4, 4) = a(2, 2)
        spf(4, 5) = 0
        spf(4, 6) = a(2, 3)

        TransposeCopy(spf, spft, 4, 6)
        MultiplyAccumulate(spft, cst, 6, 4, 4, prod)
        ' deriv receives Nᵀ·cst·N as a 6x6 block whose entries 1..6 are overwritten, so it holds
        ' only this bar's contribution.
        MultiplyAccumulate(prod, spf, 6, 4, 6, deriv)

    End Sub

    'copia nella matrice matT la trasposta della matrice mat
    Public Sub TransposeCopy(ByRef mat(,) As Double, ByRef matT(,) As Double, ByRef nr As Integer, ByRef nc As Integer)

        Dim i, j As Short

        For i = 1 To CShort(nr)
            For j = 1 To CShort(nc)
                ' matT must have at least nc rows and nr columns, and index 0 is never touched.
                matT(j, i) = mat(i, j)
            Next
        Next

    End Sub

    'fa il matrix product tra m1 (nr x nk) e m2 (nk x nc) e lo inserisce nella matrice out
    Public Sub MultiplyAccumulate(ByRef m1(,) As Double, ByRef m2(,) As Double, ByRef nr As Integer, ByRef nk As Integer, ByRef nc As Integer, ByRef out(,) As Double)

        Dim i, r, c As Int16

        For i = 1 To CShort(nr)
            For r = 1 To CShort(nc)
                ' Each entry is reset before summing, so out is replaced rather than added to. out
                ' must not be the same array as m1 or m2.
                out(i, r) = 0
                For c = 1 To CShort(nk)
                    out(i, r) = out(i, r) + m1(i, c) * m2(c, r)
                Next
            Next
        Next

    End Sub

    Public Sub BuildQuadraticTriangle(ByRef cst(,) As Double, ByRef deriv(,) As Double, ByRef obcn As Integer, ByRef x As Double, ByRef y As Double, ByRef xp As Double, ByRef yp As Double)
        'interpola gli spostamenti degli estremi dell'asta sui nodi dell'elemento triangolare a 6 nodi
        'tramite le funzioni di forma quadratiche e restituisce nella matrice deriv il prodotto Nt * cst * N

        Dim spf(4, 12) As Double
        Dim spft(12, 4), prod(12, 4) As Double
        Dim fq(2, 6) As Double
        Dim xij(3) As Double
        Dim yij(3) As Double
        Dim l1, l2, l1p, l2p As Double

        ' Only the three corner nodes are read, so the area coordinates treat the sides as
        ' straight.
        xij(1) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(1)).x
        yij(1) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(1)).Y
        xij(2) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(2)).x
        yij(2) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(2)).Y
        xij(3) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(3)).x
        yij(3) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(3)).Y

        'coordinate d'area del primo estremo
        l1 = (-yij(2) * x + xij(3) * yij(2) + yij(3) * x + xij(2) * y - xij(2) * yij(3) - xij(3) * y) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))
        l2 = (yij(1) * x - xij(3) * yij(1) - yij(3) * x - xij(1) * y + xij(1) * yij(3) + xij(3) * y) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))

        'funzioni di forma quadratiche nel primo estremo
        fq(1, 1) = l1 * (2 * l1 - 1)
        fq(1, 2) = l2 * (2 * l2 - 1)
        fq(1, 3) = (1 - l1 - l2) * (2 * (1 - l1 - l2) - 1)
        fq(1, 4) = 4 * l1 * l2
        fq(1, 5) = 4 * l2 * (1 - l1 - l2)
        fq(1, 6) = 4 * (1 - l1 - l2) * l1

        ' Nodes 4, 5 and 6 are the midsides 1-2, 2-3 and 3-1. At the midpoint of side 1-2,
        ' l1=l2=0.5 gives fq 4 = 1 and the corner terms 0. Columns follow u and v of nodes 1 to 6
        ' in turn.
        spf(1, 1) = fq(1, 1)
        spf(1, 2) = 0
        spf(1, 3) = fq(1, 2)
        spf(1, 4) = 0
        spf(1, 5) = fq(1, 3)
        spf(1, 6) = 0
        spf(1, 7) = fq(1, 4)
        spf(1, 8) = 0
        spf(1, 9) = fq(1, 5)
        spf(1, 10) = 0
        spf(1, 11) = fq(1, 6)
        spf(1, 12) = 0
        spf(2, 1) = 0
        spf(2, 2) = fq(1, 1)
        spf(2, 3) = 0
        spf(2, 4) = fq(1, 2)
        spf(2, 5) = 0
        spf(2, 6) = fq(1, 3)
        spf(2, 7) = 0
        spf(2, 8) = fq(1, 4)
        spf(2, 9) = 0
        spf(2, 10) = fq(1, 5)
        spf(2, 11) = 0
        spf(2, 12) = fq(1, 6)

        'coordinate d'area del secondo estremo
        l1p = (-yij(2) * xp + xij(3) * yij(2) + yij(3) * xp + xij(2) * yp - xij(2) * yij(3) - xij(3) * yp) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))
        l2p = (yij(1) * xp - xij(3) * yij(1) - yij(3) * xp - xij(1) * yp + xij(1) * yij(3) + xij(3) * yp) / (-xij(1) * yij(2) + xij(1) * yij(3) + xij(3) * yij(2) + xij(2) * yij(1) - xij(2) * yij(3) - xij(3) * yij(1))

        'funzioni di forma quadratiche nel secondo estremo
        fq(2, 1) = l1p * (2 * l1p - 1)
        fq(2, 2) = l2p * (2 * l2p - 1)
        fq(2, 3) = (1 - l1p - l2p) * (2 * (1 - l1p - l2p) - 1)
        fq(2, 4) = 4 * l1p * l2p
        fq(2, 5) = 4 * l2p * (1 - l1p - l2p)
        fq(2, 6) = 4 * (1 - l1p - l2p) * l1p

        spf(3, 1) = fq(2, 1)
        spf(3, 2) = 0
        spf(3, 3) = fq(2, 2)
        spf(3, 4) = 0
        spf(3, 5) = fq(2, 3)
        spf(3, 6) = 0
        spf(3, 7) = fq(2, 4)
        spf(3, 8) = 0
        spf(3, 9) = fq(2, 5)
        spf(3, 10) = 0
        spf(3, 11) = fq(2, 6)
        spf(3, 12) = 0
        spf(4, 1) = 0
        spf(4, 2) = fq(2, 1)
        spf(4, 3) = 0
        spf(4, 4) = fq(2, 2)
        spf(4, 5) = 0
        spf(4, 6) = fq(2, 3)
        spf(4, 7) = 0
        spf(4, 8) = fq(2, 4)
        spf(4, 9) = 0
        spf(4, 10) = fq(2, 5)
        spf(4, 11) = 0
        spf(4, 12) = fq(2, 6)

        TransposeCopy(spf, spft, 4, 12)
        MultiplyAccumulate(spft, cst, 12, 4, 4, prod)
        MultiplyAccumulate(prod, spf, 12, 4, 12, deriv)

    End Sub

    Public Sub AssembleQuad4Matrices(ByRef cst(,) As Double, ByRef deriv(,) As Double, ByRef obcn As Integer, ByRef x As Double, ByRef y As Double, ByRef xp As Double, ByRef yp As Double)
        AssembleQuadMatrices(cst, deriv, obcn, x, y, xp, yp, 4)
    End Sub

    Public Sub AssembleQuad8Matrices(ByRef cst(,) As Double, ByRef deriv(,) As Double, ByRef obcn As Integer, ByRef x As Double, ByRef y As Double, ByRef xp As Double, ByRef yp As Double)
        AssembleQuadMatrices(cst, deriv, obcn, x, y, xp, yp, 8)
    End Sub

    'interpola gli spostamenti degli estremi dell'asta sui nodi del quadrilatero a 4 o 8 nodi
    'e restituisce nella matrice deriv il prodotto Nt * cst * N, come BuildLinearTriangle
    Private Sub AssembleQuadMatrices(cst(,) As Double, deriv(,) As Double, obcn As Integer, x As Double, y As Double, xp As Double, yp As Double, nNodes As Integer)
        Dim spf(4, 2 * nNodes), spft(2 * nNodes, 4), prod(2 * nNodes, 4) As Double
        Dim px() As Double = {x, xp}
        Dim py() As Double = {y, yp}
        Dim xc(4), yc(4), jac(2, 2) As Double
        Dim ksi, eta, det, fx, fy, sf As Double
        Dim e, k, it As Integer
        For k = 1 To 4
            xc(k) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(k)).x
            yc(k) = ModelData.NodeTypes(ModelData.ElementTypes(obcn).Nodes(k)).Y
        Next
        For e = 0 To 1
            ' Newton on the bilinear map of the corners (straight sides), nodes 1-4 at (-1,-1),
            ' (1,-1), (1,1), (-1,1).
            ksi = 0
            eta = 0
            For it = 1 To 20
                fx = -px(e)
                fy = -py(e)
                jac = New Double(2, 2) {}
                For k = 1 To 4
                    sf = 0.25 * (1 + QuadSign(k, 1) * ksi) * (1 + QuadSign(k, 2) * eta)
                    fx += sf * xc(k)
                    fy += sf * yc(k)
                    jac(1, 1) += 0.25 * QuadSign(k, 1) * (1 + QuadSign(k, 2) * eta) * xc(k)
                    jac(1, 2) += 0.25 * QuadSign(k, 2) * (1 + QuadSign(k, 1) * ksi) * xc(k)
                    jac(2, 1) += 0.25 * QuadSign(k, 1) * (1 + QuadSign(k, 2) * eta) * yc(k)
                    jac(2, 2) += 0.25 * QuadSign(k, 2) * (1 + QuadSign(k, 1) * ksi) * yc(k)
                Next
                det = jac(1, 1) * jac(2, 2) - jac(1, 2) * jac(2, 1)
                ksi -= (jac(2, 2) * fx - jac(1, 2) * fy) / det
                eta -= (jac(1, 1) * fy - jac(2, 1) * fx) / det
            Next
            For k = 1 To nNodes
                If nNodes = 4 Then
                    sf = 0.25 * (1 + QuadSign(k, 1) * ksi) * (1 + QuadSign(k, 2) * eta)
                ElseIf k <= 4 Then
                    sf = 0.25 * (1 + QuadSign(k, 1) * ksi) * (1 + QuadSign(k, 2) * eta) * (QuadSign(k, 1) * ksi + QuadSign(k, 2) * eta - 1)
                ElseIf k Mod 2 = 1 Then
                    ' nodes 5 and 7 lie on eta = -1 and +1, nodes 6 and 8 on ksi = +1 and -1
                    sf = 0.5 * (1 - ksi * ksi) * (1 + If(k = 5, -1, 1) * eta)
                Else
                    sf = 0.5 * (1 - eta * eta) * (1 + If(k = 6, 1, -1) * ksi)
                End If
                spf(2 * e + 1, 2 * k - 1) = sf
                spf(2 * e + 2, 2 * k) = sf
            Next
        Next
        TransposeCopy(spf, spft, 4, 2 * nNodes)
        MultiplyAccumulate(spft, cst, 2 * nNodes, 4, 4, prod)
        MultiplyAccumulate(prod, spf, 2 * nNodes, 4, 2 * nNodes, deriv)
    End Sub

    ' segno di ksi (dir = 1) o di eta (dir = 2) nel nodo d'angolo k
    Private Function QuadSign(k As Integer, dir As Integer) As Integer
        Return If(dir = 1, If(k = 2 Or k = 3, 1, -1), If(k >= 3, 1, -1))
    End Function

End Module
