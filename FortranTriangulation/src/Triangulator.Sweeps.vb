' These routines walk a polygon boundary held in 1-based x/y arrays, shifted by xOff/yOff, and
' append points to the same arrays at OutputIndex. Each appended point gets a nabor code: a plain
' vertex index, that index plus EdgeCount, or a negative value for a computed crossing point. The
' four Triangulate sweeps share state through fields. Each reads and advances CurrentIndex and
' OutputIndex, reads or rewrites the Fraction/PivotY and Scale/TargetY point pairs, and reports
' through ResultCode or ErrorCode. LocateTriangle walks a mesh by barycentric weights, WrapIndex
' and PositiveModulo keep indexes cyclic, and SearchBestCandidate scans Cross areas for the vertex
' pair with the smallest squared distance.
Partial Friend Class Triangulator

    Public Sub TriangulateLeft(ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef nabor As Integer(), naborOff As Integer)
        Dim rightFlag, edgeFlag As Integer
        Dim crossed As Boolean
        Dim nextIndex As Integer
        ' caseNo stays 0 if no edge stops the scan. Otherwise it records which of three branches
        ' ended it; case 3 is handled first, then 1, and 2 falls through to the tail.
        Dim caseNo As Integer = 0
        Dim iout As Integer = CurrentIndex
        Dim flag As Integer

        Do
            ' If an edge ends exactly at the current output point, that edge and the next are
            ' skipped together by stepping two. The segment test then never runs on an edge that
            ' touches the output point.
            If x(iout + 1 + xOff) = x(OutputIndex + xOff) And y(iout + 1 + yOff) = y(OutputIndex + yOff) Then
                iout = iout + 2
            Else
                ' Scale and TargetY fill the slots where the other sweeps receive crossX/crossY,
                ' so the crossing found here is later written out as a point.
                SegmentsIntersect(1, Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), x(iout + xOff), y(iout + yOff), x(iout + 1 + xOff), y(iout + 1 + yOff), Scale, TargetY, crossed)
                If crossed Then
                    If ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), Fraction, PivotY, x(iout + xOff), y(iout + yOff), 0.0) = 1 Then
                        ' This compares squared distances from Fraction/PivotY to the output point
                        ' and to the crossing. For example, with the pivot at (0,0), the output
                        ' point at (3,4) and the crossing at (0,5), the values are 25 >= 25, which
                        ' selects case 1.
                        If (x(OutputIndex + xOff) - Fraction) ^ 2 + (y(OutputIndex + yOff) - PivotY) ^ 2 >= (Scale - Fraction) ^ 2 + (TargetY - PivotY) ^ 2 Then
                            ' When OutputIndex is 0, case 1 is refused and the scan moves on to
                            ' the next edge.
                            If OutputIndex > 0 Then
                                caseNo = 1
                                Exit Do
                            End If
                        Else
                            edgeFlag = ComputeEdgeFlag(x(iout + xOff), y(iout + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0)
                            If edgeFlag = -1 Then
                                caseNo = 2
                                Exit Do
                            End If
                        End If
                    Else
                        edgeFlag = ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0)
                        If edgeFlag = -1 Then
                            caseNo = 3
                            Exit Do
                        End If
                    End If
                End If
                iout = iout + 1
            End If
        Loop While iout < EdgeCount

        If caseNo = 0 Then
            ' The error leaves ResultCode, CurrentIndex and the output arrays untouched.
            ErrorCode = 207
            Return
        End If

        ' Case 3 appends two points. The first is vertex iout, coded iout+EdgeCount, when its flag
        ' is 0; otherwise it is the crossing in Scale/TargetY, coded -(iout+1+EdgeCount). The
        ' second is vertex iout+1, coded with its own index. For example, iout=4 and EdgeCount=10
        ' give 14 or -15, then 5.
        If caseNo = 3 Then
            ResultCode = 1
            CurrentIndex = iout + 1
            Dim side As Integer = ComputeEdgeFlag(x(iout + xOff), y(iout + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0)
            OutputIndex = OutputIndex + 1
            If side = 0 Then
                x(OutputIndex + xOff) = x(iout + xOff)
                y(OutputIndex + yOff) = y(iout + yOff)
                nabor(OutputIndex + naborOff) = iout + EdgeCount
            Else
                x(OutputIndex + xOff) = Scale
                y(OutputIndex + yOff) = TargetY
                nabor(OutputIndex + naborOff) = -(iout + 1 + EdgeCount)
            End If
            OutputIndex = OutputIndex + 1
            x(OutputIndex + xOff) = x(CurrentIndex + xOff)
            y(OutputIndex + yOff) = y(CurrentIndex + yOff)
            nabor(OutputIndex + naborOff) = CurrentIndex
            Return
        End If

        If caseNo = 1 Then
            CurrentIndex = iout + 1
            ' A flag of 1 for the new current vertex ends the call with ResultCode 2 and writes no
            ' output.
            If ComputeEdgeFlag(x(CurrentIndex + xOff), y(CurrentIndex + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0) = 1 Then
                ResultCode = 2
                Return
            End If
            nextIndex = CurrentIndex + 1
            edgeFlag = ComputeEdgeFlag(x(nextIndex + xOff), y(nextIndex + yOff), Fraction, PivotY, x(CurrentIndex + xOff), y(CurrentIndex + yOff), 0.0)
            rightFlag = ComputeEdgeFlag(x(nextIndex + xOff), y(nextIndex + yOff), x(iout + xOff), y(iout + yOff), x(CurrentIndex + xOff), y(CurrentIndex + yOff), 0.0)
            ' In this case nothing is appended. Vertex iout is kept in Scale/TargetY for a later
            ' sweep, and CurrentIndex jumps one past the crossed edge.
            If edgeFlag <= 0 And rightFlag = -1 Then
                ResultCode = 5
                Scale = x(iout + xOff)
                TargetY = y(iout + yOff)
                CurrentIndex = nextIndex
                Return
            End If
            If edgeFlag <> 0 Then
                flag = edgeFlag
            Else
                ' This loop steps over consecutive vertices whose flag is 0 and stops at the first
                ' nonzero one. nextIndex-1 is then the last vertex of that run.
                Do
                    nextIndex = nextIndex + 1
                    flag = ComputeEdgeFlag(x(nextIndex + xOff), y(nextIndex + yOff), Fraction, PivotY, x(CurrentIndex + xOff), y(CurrentIndex + yOff), 0.0)
                Loop While flag = 0
            End If
            If flag = 1 Then
                ResultCode = 2
            Else
                ResultCode = 1
                ' Two points are appended: the last zero-flag vertex, coded index+EdgeCount, and
                ' the first nonzero vertex, coded by its index. When edgeFlag was already nonzero,
                ' the first of these is simply vertex CurrentIndex.
                OutputIndex = OutputIndex + 1
                x(OutputIndex + xOff) = x(nextIndex - 1 + xOff)
                y(OutputIndex + yOff) = y(nextIndex - 1 + yOff)
                nabor(OutputIndex + naborOff) = nextIndex - 1 + EdgeCount
                OutputIndex = OutputIndex + 1
                x(OutputIndex + xOff) = x(nextIndex + xOff)
                y(OutputIndex + yOff) = y(nextIndex + yOff)
                nabor(OutputIndex + naborOff) = nextIndex
            End If
            CurrentIndex = nextIndex
            Return
        End If

        ' Case 2 ends with ResultCode 6. The stored point in Scale/TargetY is replaced by the new
        ' current vertex only when its flag is 0; otherwise the crossing from the scan remains.
        ResultCode = 6
        CurrentIndex = iout + 1
        If ComputeEdgeFlag(x(CurrentIndex + xOff), y(CurrentIndex + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0) = 0 Then
            Scale = x(CurrentIndex + xOff)
            TargetY = y(CurrentIndex + yOff)
        End If
    End Sub

    Public Sub TriangulateRight(ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef nabor As Integer(), naborOff As Integer)
        Dim crossX, crossY As Double
        Dim crossed As Boolean
        Dim iout, innerFlag As Integer
        ' limit is _tolerance times the squared distance from the output point to vertex
        ' EdgeCount. Crossings within that squared radius of the output point are ignored. For
        ' example, a tolerance of 0.000001 and a distance of 100 give a limit of 0.01, so
        ' crossings closer than 0.1 do not count.
        Dim limit As Double = _tolerance * ((x(EdgeCount + xOff) - x(OutputIndex + xOff)) ^ 2 + (y(EdgeCount + yOff) - y(OutputIndex + yOff)) ^ 2)
        iout = CurrentIndex
        ' The next vertex is tested directly, before any intersection scan, unless the last output
        ' point was a crossing (negative nabor) or that vertex is EdgeCount. Passing the test
        ' returns ResultCode 2; failing it starts the scan one edge later.
        If Not (nabor(OutputIndex + naborOff) < 0 Or iout + 1 = EdgeCount) Then
            Dim outerFlag As Integer = ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0)
            innerFlag = ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), x(OutputIndex - 1 + xOff), y(OutputIndex - 1 + yOff), x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0)
            If outerFlag = 1 And innerFlag = -1 Then
                ResultCode = 2
                CurrentIndex = iout + 1
                Return
            End If
            iout = iout + 1
        End If
        Do
            ' This check comes before the intersection test, so the edge ending at vertex
            ' EdgeCount is never tested. Reaching it appends that vertex, coded EdgeCount, and
            ' finishes with ResultCode 7.
            If iout + 1 = EdgeCount Then
                ResultCode = 7
                CurrentIndex = EdgeCount
                OutputIndex = OutputIndex + 1
                x(OutputIndex + xOff) = x(EdgeCount + xOff)
                y(OutputIndex + yOff) = y(EdgeCount + yOff)
                nabor(OutputIndex + naborOff) = EdgeCount
                Return
            End If
            ' The first edge scanned is taken to start from the stored Scale/TargetY point rather
            ' than from vertex iout. Later edges use real boundary vertices.
            If iout = CurrentIndex Then
                SegmentsIntersect(0, x(EdgeCount + xOff), y(EdgeCount + yOff), x(OutputIndex + xOff), y(OutputIndex + yOff), Scale, TargetY, x(iout + 1 + xOff), y(iout + 1 + yOff), crossX, crossY, crossed)
            Else
                SegmentsIntersect(0, x(EdgeCount + xOff), y(EdgeCount + yOff), x(OutputIndex + xOff), y(OutputIndex + yOff), x(iout + xOff), y(iout + yOff), x(iout + 1 + xOff), y(iout + 1 + yOff), crossX, crossY, crossed)
            End If
            If crossed AndAlso Not ((x(OutputIndex + xOff) - crossX) ^ 2 + (y(OutputIndex + yOff) - crossY) ^ 2 <= limit) Then
                If ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), Fraction, PivotY, x(EdgeCount + xOff), y(EdgeCount + yOff), 0.0) = 1 Then
                    ResultCode = 2
                    CurrentIndex = iout + 1
                    Return
                End If
            End If
            iout = iout + 1
        Loop While iout < EdgeCount
        ' This error is set only when the loop runs out without one of the returns above.
        ErrorCode = 208
    End Sub

    ''' <summary>
    ''' The anchor px/py is the vertex just before CurrentIndex. Edges are tested against the
    ''' segment from the anchor to the output point.
    ''' </summary>
    Public Sub TriangulateUpper(ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef nabor As Integer(), naborOff As Integer)
        Dim rightFlag, edgeFlag As Integer
        Dim crossX, crossY As Double
        Dim crossed As Boolean
        Dim iout, nextIndex, flag As Integer
        Dim py As Double
        Dim px As Double = x(CurrentIndex - 1 + xOff)
        py = y(CurrentIndex - 1 + yOff)
        iout = CurrentIndex
        Do
            ' Edges ending at the anchor are skipped. Edges starting at the anchor get the
            ' vertex-run treatment of TriangulateLeft case 1, with Scale/TargetY in place of
            ' vertex iout for rightFlag.
            If Not (x(iout + 1 + xOff) = px And y(iout + 1 + yOff) = py) Then
                If x(iout + xOff) = px And y(iout + yOff) = py Then
                    nextIndex = iout + 1
                    edgeFlag = ComputeEdgeFlag(x(nextIndex + xOff), y(nextIndex + yOff), Fraction, PivotY, px, py, 0.0)
                    rightFlag = ComputeEdgeFlag(x(nextIndex + xOff), y(nextIndex + yOff), Scale, TargetY, px, py, 0.0)
                    ' When edgeFlag <= 0 and rightFlag = -1 both hold, nothing is returned and the
                    ' scan continues with the next edge.
                    If Not (edgeFlag <= 0 And rightFlag = -1) Then
                        If edgeFlag <> 0 Then
                            flag = edgeFlag
                        Else
                            Do
                                nextIndex = nextIndex + 1
                                flag = ComputeEdgeFlag(x(nextIndex + xOff), y(nextIndex + yOff), Fraction, PivotY, px, py, 0.0)
                            Loop While flag = 0
                        End If
                        If flag = 1 Then
                            ResultCode = 2
                        Else
                            ResultCode = 1
                            OutputIndex = OutputIndex + 1
                            x(OutputIndex + xOff) = x(nextIndex - 1 + xOff)
                            y(OutputIndex + yOff) = y(nextIndex - 1 + yOff)
                            nabor(OutputIndex + naborOff) = nextIndex - 1 + EdgeCount
                            OutputIndex = OutputIndex + 1
                            x(OutputIndex + xOff) = x(nextIndex + xOff)
                            y(OutputIndex + yOff) = y(nextIndex + yOff)
                            nabor(OutputIndex + naborOff) = nextIndex
                        End If
                        CurrentIndex = nextIndex
                        Return
                    End If
                Else
                    SegmentsIntersect(0, px, py, x(OutputIndex + xOff), y(OutputIndex + yOff), x(iout + xOff), y(iout + yOff), x(iout + 1 + xOff), y(iout + 1 + yOff), crossX, crossY, crossed)
                    If crossed Then
                        edgeFlag = ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), Fraction, PivotY, px, py, 0.0)
                        ' ResultCode 2 only moves CurrentIndex to the end of the crossed edge and
                        ' appends nothing.
                        If edgeFlag = 1 Then
                            ResultCode = 2
                            CurrentIndex = iout + 1
                            Return
                        End If
                    End If
                End If
            End If
            iout = iout + 1
        Loop While iout < EdgeCount
        ' This error is set only when every edge up to EdgeCount was scanned without a return.
        ErrorCode = 209
    End Sub

    Public Sub TriangulateLower(ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef nabor As Integer(), naborOff As Integer)
        Dim crossX, crossY As Double
        Dim crossed As Boolean
        Dim rightFlag, iout As Integer
        Dim py As Double
        Dim px As Double = x(CurrentIndex - 1 + xOff)
        py = y(CurrentIndex - 1 + yOff)
        iout = CurrentIndex
        Do
            ' Each edge is tested against the segment from the stored Scale/TargetY point to the
            ' current output point.
            SegmentsIntersect(0, Scale, TargetY, x(OutputIndex + xOff), y(OutputIndex + yOff), x(iout + xOff), y(iout + yOff), x(iout + 1 + xOff), y(iout + 1 + yOff), crossX, crossY, crossed)
            If crossed Then
                Dim outerFlag As Integer = ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), Fraction, PivotY, x(iout + xOff), y(iout + yOff), 0.0)
                rightFlag = ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0)
                If outerFlag = -1 And rightFlag = -1 Then
                    ' An edge starting exactly at the stored point is passed over when its far
                    ' vertex gives -1 relative to the anchor px/py and the stored point.
                    If Not ((x(iout + xOff) = Scale And y(iout + yOff) = TargetY) AndAlso ComputeEdgeFlag(x(iout + 1 + xOff), y(iout + 1 + yOff), px, py, Scale, TargetY, 0.0) = -1) Then
                        ResultCode = 1
                        CurrentIndex = iout + 1
                        ' The append pattern matches TriangulateLeft case 3, except that the
                        ' crossing comes from crossX/crossY instead of Scale/TargetY.
                        Dim side As Integer = ComputeEdgeFlag(x(iout + xOff), y(iout + yOff), Fraction, PivotY, x(OutputIndex + xOff), y(OutputIndex + yOff), 0.0)
                        OutputIndex = OutputIndex + 1
                        If side = 0 Then
                            x(OutputIndex + xOff) = x(iout + xOff)
                            y(OutputIndex + yOff) = y(iout + yOff)
                            nabor(OutputIndex + naborOff) = iout + EdgeCount
                        Else
                            x(OutputIndex + xOff) = crossX
                            y(OutputIndex + yOff) = crossY
                            nabor(OutputIndex + naborOff) = -(iout + 1 + EdgeCount)
                        End If
                        OutputIndex = OutputIndex + 1
                        x(OutputIndex + xOff) = x(CurrentIndex + xOff)
                        y(OutputIndex + yOff) = y(CurrentIndex + yOff)
                        nabor(OutputIndex + naborOff) = CurrentIndex
                        Return
                    End If
                End If
            End If
            iout = iout + 1
        Loop While iout < EdgeCount
        ' This error is set when no edge passes all three tests.
        ErrorCode = 210
    End Sub

    ''' <summary>
    ''' Starting from triangle, the walk moves across neighbour links toward the point. On return,
    ''' triangle holds the last triangle visited. location is 0 for an interior point, 1-3 for a
    ''' point on an edge, 4-6 for a point near a vertex, and -1 to -3 for a point beyond a boundary
    ''' edge.
    ''' </summary>
    Public Sub LocateTriangle(ByRef px As Double, ByRef py As Double, ByRef maxSteps As Integer, ByRef coords As Double(,), ByRef vertices As Integer(,), ByRef neighbours As Integer(,), ByRef triangle As Integer, ByRef location As Integer)
        Dim v2, v3 As Integer
        Dim w1, w2, w3 As Double
        Dim steps As Integer = 0
        Dim neighbour As Integer
        Dim dx1, dy1, dx2, dy2, dxp, dyp, det As Double
        location = 0
        Do
            steps = steps + 1
            ' More than maxSteps triangles visited sets ErrorCode 226, with location still 0.
            If steps > maxSteps Then
                ErrorCode = 226
                Return
            End If
            Dim v1 As Integer = vertices(1, triangle)
            v2 = vertices(2, triangle)
            v3 = vertices(3, triangle)
            dx1 = coords(1, v1) - coords(1, v3)
            dy1 = coords(2, v1) - coords(2, v3)
            dx2 = coords(1, v2) - coords(1, v3)
            dy2 = coords(2, v2) - coords(2, v3)
            dxp = px - coords(1, v3)
            dyp = py - coords(2, v3)
            ' w1, w2 and w3 are the barycentric weights of v1, v2 and v3. For example, with
            ' v1=(1,0), v2=(0,1), v3=(0,0) and the point at (0.25,0.25), det is 1 and the weights
            ' are 0.25, 0.25 and 0.5, which is interior.
            det = dx1 * dy2 - dy1 * dx2
            w1 = (dxp * dy2 - dyp * dx2) / det
            w2 = (dx1 * dyp - dy1 * dxp) / det
            w3 = 1.0 - w1 - w2
            If w1 > _tolerance And w2 > _tolerance And w3 > _tolerance Then
                Exit Do
            End If
            ' The first weight below -_tolerance decides the move, checked in the order w1, w2,
            ' w3. Its opposite-edge neighbour is slots 2, 3 and 1 respectively, and a neighbour <=
            ' 0 means the point lies outside the mesh beyond that edge.
            If w1 < -_tolerance Then
                neighbour = neighbours(2, triangle)
                If neighbour <= 0 Then
                    location = -2
                    Return
                End If
            ElseIf w2 < -_tolerance Then
                neighbour = neighbours(3, triangle)
                If neighbour <= 0 Then
                    location = -3
                    Return
                End If
            ElseIf w3 < -_tolerance Then
                neighbour = neighbours(1, triangle)
                If neighbour <= 0 Then
                    location = -1
                    Return
                End If
            Else
                ' No weight is clearly negative here. Two weights within tolerance of zero put the
                ' point at the third vertex: 6 for v3, 5 for v2, 4 for v1. One such weight puts it
                ' on the opposite edge: 2, 3, or 1 when only w3 is near zero.
                If w1 <= _tolerance Then
                    If w2 <= _tolerance Then
                        location = 6
                        Return
                    End If
                    If w3 <= _tolerance Then
                        location = 5
                        Return
                    End If
                    location = 2
                    Return
                End If
                If w2 <= _tolerance Then
                    If w3 <= _tolerance Then
                        location = 4
                        Return
                    End If
                    location = 3
                    Return
                End If
                location = 1
                Return
            End If
            triangle = neighbour
        Loop
    End Sub

    ''' <summary>
    ''' The result is index mapped cyclically into low..high. For example, with low 1 and high 5,
    ''' index 6 gives 1 and index 0 gives 1+4=5. When high is low-1 the span is 0, so low is
    ''' returned and no division by zero occurs.
    ''' </summary>
    Public Function WrapIndex(ByRef index As Integer, ByRef low As Integer, ByRef high As Integer) As Integer
        Dim result As Integer
        Dim span As Integer = high + 1 - low
        If span = 0 Then
            result = low
        Else
            result = low + PositiveModulo(index - low, span)
        End If
        Return result
    End Function

    Public Function PositiveModulo(ByRef value As Integer, ByRef divisor As Integer) As Integer
        ' Visual Basic Mod takes the sign of the dividend, so -1 Mod 5 is -1. Adding Abs(divisor)
        ' makes it 4, keeping results in 0..|divisor|-1.
        Dim result As Integer = value Mod divisor
        If result < 0 Then
            result = result + Math.Abs(divisor)
        End If
        Return result
    End Function

    Public Sub SearchBestCandidate(ByRef count As Integer, ByRef x As Double(), xOff As Integer, ByRef y As Double(), yOff As Integer, ByRef bestA As Integer, ByRef bestB As Integer, ByRef bestDist As Double)
        Dim pivot, i, j As Integer
        Dim upper, dist, dy As Double
        Dim k, pointC, pointA, pointB, lastI As Integer
        Dim dx, area, prevArea As Double
        ' Area comparisons use the band lower..upper around 1, so areas within a relative
        ' _tolerance of each other count as equal.
        Dim lower As Double = 1.0 - _tolerance
        upper = 1.0 + _tolerance
        i = count
        pivot = 1
        j = 2
        ' Points are 1-based: point n sits at x(n + xOff - 1).
        prevArea = Cross(x(i + xOff - 1), y(i + yOff - 1), x(pivot + xOff - 1), y(pivot + yOff - 1), x(j + xOff - 1), y(j + yOff - 1))
        ' With i fixed at the last point and pivot at 1, j advances while the area still grows
        ' beyond the tolerance band. lastI then marks where i must end.
        Do
            area = Cross(x(i + xOff - 1), y(i + yOff - 1), x(pivot + xOff - 1), y(pivot + yOff - 1), x(j + 1 + xOff - 1), y(j + 1 + yOff - 1))
            If area <= prevArea * upper Then
                Exit Do
            End If
            prevArea = area
            j = j + 1
        Loop
        lastI = j
        ' bestDist of 0 means unset, so the first distance is always taken. A zero distance found
        ' later is also replaced by the next candidate.
        bestDist = 0.0
        prevArea = Cross(x(i + xOff - 1), y(i + yOff - 1), x(pivot + xOff - 1), y(pivot + yOff - 1), x(j + xOff - 1), y(j + yOff - 1))
        Do
            k = WrapIndex(j + 1, 1, count)
            area = Cross(x(i + xOff - 1), y(i + yOff - 1), x(pivot + xOff - 1), y(pivot + yOff - 1), x(k + xOff - 1), y(k + yOff - 1))
            ' Growing area advances only j, with i as pointA. Shrinking area advances i and pivot.
            ' A tie advances all three, and in both of those cases j is pointA.
            If area > prevArea * upper Then
                pointA = i
                pointB = j
                j = j + 1
                pointC = j
                ' pointC wraps to point 1 when j runs past count, matching the cyclic order used
                ' by WrapIndex.
                If pointC > count Then
                    pointC = 1
                End If
                prevArea = area
            ElseIf area < prevArea * lower Then
                pointA = j
                pointB = i
                pointC = pivot
                i = pivot
                pivot = i + 1
                prevArea = Cross(x(i + xOff - 1), y(i + yOff - 1), x(pivot + xOff - 1), y(pivot + yOff - 1), x(j + xOff - 1), y(j + yOff - 1))
            Else
                pointA = j
                pointB = i
                pointC = pivot
                j = j + 1
                i = pivot
                pivot = i + 1
                prevArea = Cross(x(i + xOff - 1), y(i + yOff - 1), x(pivot + xOff - 1), y(pivot + yOff - 1), x(j + xOff - 1), y(j + yOff - 1))
            End If
            ' The scan must end with i at lastI and j at count. Overshooting either sets ErrorCode
            ' 201 and leaves the best values found so far.
            If i > lastI Or j > count Then
                ErrorCode = 201
                Return
            End If
            dx = x(pointC + xOff - 1) - x(pointB + xOff - 1)
            dy = y(pointC + yOff - 1) - y(pointB + yOff - 1)
            ' dist is the squared perpendicular distance from pointA to the line through pointB
            ' and pointC, computed as the squared cross product over the squared length. For
            ' example, B=(0,0), C=(2,0) and A=(1,3) give (3*2-1*0)^2/4 = 9.
            dist = ((y(pointA + yOff - 1) - y(pointB + yOff - 1)) * dx - (x(pointA + xOff - 1) - x(pointB + xOff - 1)) * dy) ^ 2 / (dx ^ 2 + dy ^ 2)
            If dist < bestDist Or bestDist <= 0.0 Then
                bestDist = dist
                bestA = pointA
                bestB = pointB
            End If
        Loop While Not (i = lastI And j = count)
    End Sub

End Class
