' Post-processes each construction stage's solution for one-dimensional members: bolts, liners and
' geosynthetics. Each routine gathers an element's global end displacements, either from an
' element vector passed in or from a solution vector through the equation-number tables
' SimulationState.Reserve and SimulationState.Backup. It rotates them onto the member axis and
' applies an axial E*A/length law, or a 6x6 beam stiffness for liners. The resulting end forces go
' into a caller-owned forces array. The Assemble and Store routines also write stage columns into
' ModelData result tables, using row i+1 for element i with the element number in column 0, while
' the two Compute...EndForces routines only rebuild forces from a previousForces array.
' ElementGeometry builds a bolt's truss stiffness from the same geometry and passes it to
' BuildShapeFunctions.
Option Strict Off
Option Explicit On
Partial Module BoltSegmentSolver
    ''' <summary>
    ''' Holds the ElementType of the liner element being processed; StoreStageLoadResults assigns it
    ''' just before each FillBeamStiffness call, so it names the current element for the length of
    ''' that call.
    ''' </summary>
    Private _elementType As String

    ''' <summary>
    ''' Records one bolt's four stage displacements from values(1..4, 1) and, unless the bolt has
    ''' yielded, adds its axial end forces to forces(row, 1..2) and records them in GaussStresses6.
    ''' It rotates elementVector into localVector with the 4x4 transform, then applies E*A/length
    ''' times the difference of the two axial displacements, with the opposite sign at end 2.
    ''' </summary>
    Public Sub AssembleFrameElement(ByRef values(,) As Double, ByRef stage As Integer, ByRef element As Integer, ByRef row As Integer, ByRef elementVector(,) As Double, ByRef forces(,) As Double)
        Dim x1, y1, x2, y2, length, angle As Double
        Dim localVector(,) As Double
        Dim axialForces() As Double
        Dim transform(4, 4) As Double
        ' Allocated fresh on every call and used from index 1 upward; index 0 of each dimension is
        ' left unused.
        localVector = New Double(4, 1) {}
        axialForces = New Double(2) {}
        ' Column 0 of the result row always holds the element number, yielded or not.
        ModelData.Displacements6(row + 1, 0) = element
        ' Each stage owns four Displacements6 columns: stage 1 uses 1 to 4, stage 2 uses 5 to 8. Values
        ' are stored times 100, and they are written for yielded bolts too.
        ModelData.Displacements6(row + 1, 1 + 4 * stage - 4) = values(1, 1) * 100
        ModelData.Displacements6(row + 1, 2 + 4 * stage - 4) = values(2, 1) * 100
        ModelData.Displacements6(row + 1, 3 + 4 * stage - 4) = values(3, 1) * 100
        ModelData.Displacements6(row + 1, 4 + 4 * stage - 4) = values(4, 1) * 100
        ' A yielded bolt contributes no force, so forces(row, ...) keeps whatever the caller
        ' passed in.
        If Not ModelData.BoltElementTypes(element).Yielded Then
            x1 = ModelData.BoltElementTypes(element).x(1)
            y1 = ModelData.BoltElementTypes(element).Y(1)
            x2 = ModelData.BoltElementTypes(element).x(2)
            y2 = ModelData.BoltElementTypes(element).Y(2)
            ' Coincident end points give length 0. The E*A/length factor below then becomes
            ' infinite or NaN, because Double division does not throw.
            length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            ' Atan of the slope returns an angle strictly between -π/2 and π/2. For a vertical
            ' bolt (x2 = x1, y2 ≠ y1), the Double division gives ±Infinity and Atan returns ±π/2,
            ' while coincident points give NaN.
            angle = Math.Atan((y2 - y1) / (x2 - x1))
            ' The block-diagonal rotation applies the same 2x2 cos/sin block to each end's (x, y)
            ' pair. After the multiply, localVector(1, 1) and localVector(3, 1) are the
            ' displacements along the bolt axis at ends 1 and 2.
            transform(1, 1) = Math.Cos(angle)
            transform(1, 2) = Math.Sin(angle)
            transform(1, 3) = 0
            transform(1, 4) = 0
            transform(2, 1) = -Math.Sin(angle)
            transform(2, 2) = Math.Cos(angle)
            transform(2, 3) = 0
            transform(2, 4) = 0
            transform(3, 1) = 0
            transform(3, 2) = 0
            transform(3, 3) = Math.Cos(angle)
            transform(3, 4) = Math.Sin(angle)
            transform(4, 1) = 0
            transform(4, 2) = 0
            transform(4, 3) = -Math.Sin(angle)
            transform(4, 4) = Math.Cos(angle)
            ' The local vector is the 4x4 transform times the 4x1 elementVector, with its result
            ' delivered through localVector.
            MultiplyAccumulate(transform, elementVector, 4, 4, 1, localVector)
            ' Worked example: for a horizontal bolt from (0, 0) to (2, 0), the angle is 0 and the
            ' transform is the identity. With E*A = 1000, u1 = 0.01 and u2 = 0, axialForces(1) =
            ' 1000 / 2 * 0.01 = 5, and the next line gives axialForces(2) = -5.
            axialForces(1) = ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).area / length * (localVector(1, 1) - localVector(3, 1))
            axialForces(2) = -ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).area / length * (localVector(1, 1) - localVector(3, 1))
            ' Adds in place, so forces(row, ...) must start at zero or at the running total from
            ' earlier stages.
            forces(row, 1) = forces(row, 1) + axialForces(1)
            forces(row, 2) = forces(row, 2) + axialForces(2)
            ModelData.GaussStresses6(row + 1, 0) = element
            ' Two GaussStresses6 columns per stage: stage 3 uses 5 and 6. The end 1 force is stored
            ' negated.
            ModelData.GaussStresses6(row + 1, 1 + 2 * stage - 2) = -forces(row, 1)
            ModelData.GaussStresses6(row + 1, 2 + 2 * stage - 2) = forces(row, 2)
        Else
            ' A yielded bolt keeps its row in GaussStresses6, but vbNullString goes into both of
            ' this stage's columns instead of forces.
            ModelData.GaussStresses6(row + 1, 0) = element
            ModelData.GaussStresses6(row + 1, 1 + 2 * stage - 2) = vbNullString
            ModelData.GaussStresses6(row + 1, 2 + 2 * stage - 2) = vbNullString
        End If
    End Sub

    ''' <summary>
    ''' Uses the same rotation and axial law as AssembleFrameElement, but writes no result tables
    ''' and overwrites forces(row, 1..2) from previousForces instead of adding in place. A yielded
    ''' bolt leaves forces(row, ...) untouched.
    ''' </summary>
    Public Sub ComputeElementEndForces(ByRef values(,) As Double, ByRef stage As Integer, ByRef element As Integer, ByRef row As Integer, ByRef elementVector(,) As Double, ByRef previousForces(,) As Double, ByRef forces(,) As Double)
        Dim x1, y1, x2, y2, length, angle As Double
        Dim transform(4, 4) As Double
        Dim localVector(4, 1) As Double
        Dim axialForces(2) As Double
        If Not ModelData.BoltElementTypes(element).Yielded Then
            x1 = ModelData.BoltElementTypes(element).x(1)
            y1 = ModelData.BoltElementTypes(element).Y(1)
            x2 = ModelData.BoltElementTypes(element).x(2)
            y2 = ModelData.BoltElementTypes(element).Y(2)
            length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
            angle = Math.Atan((y2 - y1) / (x2 - x1))
            transform(1, 1) = Math.Cos(angle)
            transform(1, 2) = Math.Sin(angle)
            transform(1, 3) = 0
            transform(1, 4) = 0
            transform(2, 1) = -Math.Sin(angle)
            transform(2, 2) = Math.Cos(angle)
            transform(2, 3) = 0
            transform(2, 4) = 0
            transform(3, 1) = 0
            transform(3, 2) = 0
            transform(3, 3) = Math.Cos(angle)
            transform(3, 4) = Math.Sin(angle)
            transform(4, 1) = 0
            transform(4, 2) = 0
            transform(4, 3) = -Math.Sin(angle)
            transform(4, 4) = Math.Cos(angle)
            MultiplyAccumulate(transform, elementVector, 4, 4, 1, localVector)
            axialForces(1) = ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).area / length * (localVector(1, 1) - localVector(3, 1))
            axialForces(2) = -ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).area / length * (localVector(1, 1) - localVector(3, 1))
            ' The whole end 1 sum is negated, not just the new part. For example,
            ' previousForces(row, 1) = 3 with axialForces(1) = 5 gives -8. End 2 with previous -3
            ' and axial -5 gives -8 unsigned.
            forces(row, 1) = -(previousForces(row, 1) + axialForces(1))
            forces(row, 2) = previousForces(row, 2) + axialForces(2)
        End If
    End Sub

    ''' <summary>
    ''' Liner elements have six degrees of freedom, in the order x, y and rotation at node 1, then
    ''' the same at node 2. End forces from the local stiffness are added to forces and written to
    ''' GaussStresses4.
    ''' </summary>
    Public Sub StoreStageLoadResults(ByRef count As Integer, ByRef values() As Double, ByRef stage As Integer, ByRef rotations(,) As Double, ByRef displacements(,) As Double, ByRef solution() As Double, ByRef forces(,) As Double)
        Dim i, k As Short
        Dim rotation(6, 6) As Double
        Dim coordinates(2, 2) As Double
        Dim stiffness(6, 6) As Double
        Dim localDisplacements(6, 1) As Double
        Dim stageDisplacements(6, 1) As Double
        Dim globalDisplacements(6, 1) As Double
        Dim endForces(6, 1) As Double
        ' active counts staged liners in loop order and selects the row of
        ' SimulationState.Reserve. Reserve rows therefore have to follow the same order, with
        ' elements whose Stage is above stage left out.
        Dim active As Short = 0
        ' Walks the full LinerElementTypes bound; count and values play no part in the loop.
        For i = 1 To UBound(ModelData.LinerElementTypes)
            If ModelData.LinerElementTypes(i).Stage <= stage Then
                active = active + 1
                ModelData.Displacements3(i + 1, 0) = i
                ' A zero in Reserve means this degree of freedom has no equation, so its global
                ' displacement and stored column are both 0. Any other value is an index into
                ' solution.
                If SimulationState.Reserve(active, 1) = 0 Then
                    stageDisplacements(1, 1) = 0
                    globalDisplacements(1, 1) = 0
                    ModelData.Displacements3(i + 1, 1 + 6 * stage - 6) = 0
                Else
                    ' Displacements3 receives displacements(i, 1) unchanged, while the stage copy
                    ' is divided by 100. Columns 1 to 4 of displacements feed degrees of freedom
                    ' 1, 2, 4 and 5.
                    stageDisplacements(1, 1) = displacements(i, 1) / 100
                    ModelData.Displacements3(i + 1, 1 + 6 * stage - 6) = displacements(i, 1)
                    globalDisplacements(1, 1) = solution(SimulationState.Reserve(active, 1))
                End If
                If SimulationState.Reserve(active, 2) = 0 Then
                    stageDisplacements(2, 1) = 0
                    ModelData.Displacements3(i + 1, 2 + 6 * stage - 6) = 0
                    globalDisplacements(2, 1) = 0
                Else
                    stageDisplacements(2, 1) = displacements(i, 2) / 100
                    ModelData.Displacements3(i + 1, 2 + 6 * stage - 6) = displacements(i, 2)
                    globalDisplacements(2, 1) = solution(SimulationState.Reserve(active, 2))
                End If
                If SimulationState.Reserve(active, 3) = 0 Then
                    stageDisplacements(3, 1) = 0
                    ModelData.Displacements3(i + 1, 3 + 6 * stage - 6) = 0
                    globalDisplacements(3, 1) = 0
                Else
                    ' Rotations come from rotations(i, 1) and rotations(i, 2), for degrees of
                    ' freedom 3 and 6, and are not divided by 100.
                    stageDisplacements(3, 1) = rotations(i, 1)
                    ModelData.Displacements3(i + 1, 3 + 6 * stage - 6) = rotations(i, 1)
                    globalDisplacements(3, 1) = solution(SimulationState.Reserve(active, 3))
                End If
                If SimulationState.Reserve(active, 4) = 0 Then
                    stageDisplacements(4, 1) = 0
                    ModelData.Displacements3(i + 1, 4 + 6 * stage - 6) = 0
                    globalDisplacements(4, 1) = 0
                Else
                    stageDisplacements(4, 1) = displacements(i, 3) / 100
                    ModelData.Displacements3(i + 1, 4 + 6 * stage - 6) = displacements(i, 3)
                    globalDisplacements(4, 1) = solution(SimulationState.Reserve(active, 4))
                End If
                If SimulationState.Reserve(active, 5) = 0 Then
                    stageDisplacements(5, 1) = 0
                    ModelData.Displacements3(i + 1, 5 + 6 * stage - 6) = 0
                    globalDisplacements(5, 1) = 0
                Else
                    stageDisplacements(5, 1) = displacements(i, 4) / 100
                    ModelData.Displacements3(i + 1, 5 + 6 * stage - 6) = displacements(i, 4)
                    globalDisplacements(5, 1) = solution(SimulationState.Reserve(active, 5))
                End If
                If SimulationState.Reserve(active, 6) = 0 Then
                    stageDisplacements(6, 1) = 0
                    ModelData.Displacements3(i + 1, 6 + 6 * stage - 6) = 0
                    globalDisplacements(6, 1) = 0
                Else
                    stageDisplacements(6, 1) = rotations(i, 2)
                    ModelData.Displacements3(i + 1, 6 + 6 * stage - 6) = rotations(i, 2)
                    globalDisplacements(6, 1) = solution(SimulationState.Reserve(active, 6))
                End If
                ' Coordinates come from NodeLinerTypes, one row per node with x in column 1 and y
                ' in column 2, not from the NodeTypes table the geosynthetic routines use.
                coordinates(1, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(i).LNodes(1)).x
                coordinates(1, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(i).LNodes(1)).Y
                coordinates(2, 1) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(i).LNodes(2)).x
                coordinates(2, 2) = ModelData.NodeLinerTypes(ModelData.LinerElementTypes(i).LNodes(2)).Y
                ' BuildRotationMatrix derives the 6x6 rotation from the two node positions. That
                ' rotation then maps the solution-based globalDisplacements, not the stage copy,
                ' into localDisplacements.
                BuildRotationMatrix(rotation, coordinates)
                MultiplyAccumulate(rotation, globalDisplacements, 6, 6, 1, localDisplacements)
                _elementType = ModelData.LinerElementTypes(i).ElementType
                ' The local beam stiffness depends on geometry plus E, A, I, shear modulus and
                ' shear area of the element's material. Multiplied by the local displacements, it
                ' gives six end forces.
                FillBeamStiffness(stiffness, coordinates, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(i).MaterialType).YoungModulus, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(i).MaterialType).area, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(i).MaterialType).InertialMoment, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(i).MaterialType).ShearModulus, ModelData.BeamMaterialTypes(ModelData.LinerElementTypes(i).MaterialType).ShearArea)
                MultiplyAccumulate(stiffness, localDisplacements, 6, 6, 1, endForces)
                ' All six components add in place, so forces(i, ...) carries the running total
                ' across stages.
                For k = 1 To 6
                    forces(i, k) = forces(i, k) + endForces(k, 1)
                Next k
                ModelData.GaussStresses4(i + 1, 0) = i
                ' Six GaussStresses4 columns per stage: stage 2 uses 7 to 12. Components 1, 3 and 5 are
                ' stored negated.
                ModelData.GaussStresses4(i + 1, 1 + 6 * stage - 6) = -forces(i, 1)
                ModelData.GaussStresses4(i + 1, 2 + 6 * stage - 6) = forces(i, 2)
                ModelData.GaussStresses4(i + 1, 3 + 6 * stage - 6) = -forces(i, 3)
                ModelData.GaussStresses4(i + 1, 4 + 6 * stage - 6) = forces(i, 4)
                ModelData.GaussStresses4(i + 1, 5 + 6 * stage - 6) = -forces(i, 5)
                ModelData.GaussStresses4(i + 1, 6 + 6 * stage - 6) = forces(i, 6)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Geosynthetic elements have four degrees of freedom, x and y at each node. Forces accumulate
    ''' whether or not the element has yielded; only the GaussStresses5 output differs.
    ''' </summary>
    Public Sub StoreStageDisplacements(ByRef count As Integer, ByRef displacements() As Double, ByRef stage As Integer, ByRef solution() As Double, ByRef forces(,) As Double)
        Dim x1, y1, x2, y2, length, angle As Double
        Dim i As Short
        Dim transform(4, 4) As Double
        Dim localDisplacements(4, 1) As Double
        Dim stageDisplacements(4, 1) As Double
        Dim globalDisplacements(4, 1) As Double
        Dim axialForces(2) As Double
        Dim active As Short = 0
        ' Runs over elements 1 to count, so count must not exceed the GeosyntheticElementTypes
        ' bound.
        For i = 1 To count
            If ModelData.GeosyntheticElementTypes(i).Stage <= stage Then
                ' Yielded elements still advance active here, so the Backup rows read by this
                ' routine follow every staged element in index order.
                active = active + 1
                ModelData.Displacements5(i + 1, 0) = i
                If SimulationState.Backup(active, 1) = 0 Then
                    stageDisplacements(1, 1) = 0
                    ModelData.Displacements5(i + 1, 1 + 4 * stage - 4) = 0
                    globalDisplacements(1, 1) = 0
                Else
                    ' displacements is a flat node-ordered vector in which node n's x sits at 2n-1
                    ' and its y at 2n. For example, node 5 reads entries 9 and 10.
                    stageDisplacements(1, 1) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(1) - 1) / 100
                    ModelData.Displacements5(i + 1, 1 + 4 * stage - 4) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(1) - 1)
                    globalDisplacements(1, 1) = solution(SimulationState.Backup(active, 1))
                End If
                If SimulationState.Backup(active, 2) = 0 Then
                    stageDisplacements(2, 1) = 0
                    ModelData.Displacements5(i + 1, 2 + 4 * stage - 4) = 0
                    globalDisplacements(2, 1) = 0
                Else
                    stageDisplacements(2, 1) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(1)) / 100
                    ModelData.Displacements5(i + 1, 2 + 4 * stage - 4) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(1))
                    globalDisplacements(2, 1) = solution(SimulationState.Backup(active, 2))
                End If
                If SimulationState.Backup(active, 3) = 0 Then
                    stageDisplacements(3, 1) = 0
                    ModelData.Displacements5(i + 1, 3 + 4 * stage - 4) = 0
                    globalDisplacements(3, 1) = 0
                Else
                    stageDisplacements(3, 1) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(2) - 1) / 100
                    ModelData.Displacements5(i + 1, 3 + 4 * stage - 4) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(2) - 1)
                    globalDisplacements(3, 1) = solution(SimulationState.Backup(active, 3))
                End If
                If SimulationState.Backup(active, 4) = 0 Then
                    stageDisplacements(4, 1) = 0
                    ModelData.Displacements5(i + 1, 4 + 4 * stage - 4) = 0
                    globalDisplacements(4, 1) = 0
                Else
                    stageDisplacements(4, 1) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(2)) / 100
                    ModelData.Displacements5(i + 1, 4 + 4 * stage - 4) = displacements(2 * ModelData.GeosyntheticElementTypes(i).Nodes(2))
                    globalDisplacements(4, 1) = solution(SimulationState.Backup(active, 4))
                End If
                x1 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).x
                y1 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).Y
                x2 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).x
                y2 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).Y
                length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
                ' There is no special case for x2 = x1 here; the Double division gives ±Infinity
                ' and Atan returns ±π/2.
                angle = Math.Atan((y2 - y1) / (x2 - x1))
                transform(1, 1) = Math.Cos(angle)
                transform(1, 2) = Math.Sin(angle)
                transform(1, 3) = 0
                transform(1, 4) = 0
                transform(2, 1) = -Math.Sin(angle)
                transform(2, 2) = Math.Cos(angle)
                transform(2, 3) = 0
                transform(2, 4) = 0
                transform(3, 1) = 0
                transform(3, 2) = 0
                transform(3, 3) = Math.Cos(angle)
                transform(3, 4) = Math.Sin(angle)
                transform(4, 1) = 0
                transform(4, 2) = 0
                transform(4, 3) = -Math.Sin(angle)
                transform(4, 4) = Math.Cos(angle)
                ' Only the solution-based globalDisplacements reach the force calculation; the
                ' stage values feed just the Displacements5 output above.
                MultiplyAccumulate(transform, globalDisplacements, 4, 4, 1, localDisplacements)
                ' Both ends get the same value here, and GaussStresses5 negates end 1 on output.
                ' For example, E*A = 2000, length = 4 and an axial difference of 0.002 give 1 at
                ' each end; from zero forces, the stored values are -1 and 1.
                axialForces(1) = ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).area / length * (localDisplacements(1, 1) - localDisplacements(3, 1))
                axialForces(2) = ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).area / length * (localDisplacements(1, 1) - localDisplacements(3, 1))
                forces(i, 1) = forces(i, 1) + axialForces(1)
                forces(i, 2) = forces(i, 2) + axialForces(2)
                If Not ModelData.GeosyntheticElementTypes(i).Yielded Then
                    ModelData.GaussStresses5(i + 1, 0) = i
                    ModelData.GaussStresses5(i + 1, 1 + 2 * stage - 2) = -forces(i, 1)
                    ModelData.GaussStresses5(i + 1, 2 + 2 * stage - 2) = forces(i, 2)
                Else
                    ModelData.GaussStresses5(i + 1, 0) = i
                    ModelData.GaussStresses5(i + 1, 1 + 2 * stage - 2) = vbNullString
                    ModelData.GaussStresses5(i + 1, 2 + 2 * stage - 2) = vbNullString
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Geosynthetic counterpart of ComputeElementEndForces: it reads global displacements from
    ''' solution through SimulationState.Backup and overwrites forces(i, 1..2) from previousForces,
    ''' writing no result tables.
    ''' </summary>
    Public Sub ComputeStageEndForces(ByRef count As Integer, ByRef stage As Integer, ByRef solution() As Double, ByRef previousForces(,) As Double, ByRef forces(,) As Double)
        Dim x1, y1, x2, y2, length, angle As Double
        ' Not initialized explicitly, so it starts at the default value 0.
        Dim active As Short
        Dim i As Short
        Dim transform(4, 4) As Double
        Dim localDisplacements(4, 1) As Double
        Dim globalDisplacements(4, 1) As Double
        Dim axialForces(2) As Double
        For i = 1 To count
            ' active counts only staged elements that have not yielded, so the Backup rows read
            ' here follow that narrower sequence. StoreStageDisplacements also counts yielded
            ' elements. A yielded element's forces(i, ...) are left as they were.
            If ModelData.GeosyntheticElementTypes(i).Stage <= stage And Not ModelData.GeosyntheticElementTypes(i).Yielded Then
                active = active + 1
                ' A zero Backup entry means no equation for that degree of freedom, so the
                ' displacement is taken as 0.
                If SimulationState.Backup(active, 1) = 0 Then
                    globalDisplacements(1, 1) = 0
                Else
                    globalDisplacements(1, 1) = solution(SimulationState.Backup(active, 1))
                End If
                If SimulationState.Backup(active, 2) = 0 Then
                    globalDisplacements(2, 1) = 0
                Else
                    globalDisplacements(2, 1) = solution(SimulationState.Backup(active, 2))
                End If
                If SimulationState.Backup(active, 3) = 0 Then
                    globalDisplacements(3, 1) = 0
                Else
                    globalDisplacements(3, 1) = solution(SimulationState.Backup(active, 3))
                End If
                If SimulationState.Backup(active, 4) = 0 Then
                    globalDisplacements(4, 1) = 0
                Else
                    globalDisplacements(4, 1) = solution(SimulationState.Backup(active, 4))
                End If
                x1 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).x
                y1 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(1)).Y
                x2 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).x
                y2 = ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(i).Nodes(2)).Y
                length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
                ' A vertical element takes a fixed angle constant instead of dividing by zero.
                ' Coincident nodes also take this branch, and their zero length still reaches the
                ' force formula.
                If x2 - x1 = 0 Then
                    angle = 1.57079635
                Else
                    angle = Math.Atan((y2 - y1) / (x2 - x1))
                End If
                transform(1, 1) = Math.Cos(angle)
                transform(1, 2) = Math.Sin(angle)
                transform(1, 3) = 0
                transform(1, 4) = 0
                transform(2, 1) = -Math.Sin(angle)
                transform(2, 2) = Math.Cos(angle)
                transform(2, 3) = 0
                transform(2, 4) = 0
                transform(3, 1) = 0
                transform(3, 2) = 0
                transform(3, 3) = Math.Cos(angle)
                transform(3, 4) = Math.Sin(angle)
                transform(4, 1) = 0
                transform(4, 2) = 0
                transform(4, 3) = -Math.Sin(angle)
                transform(4, 4) = Math.Cos(angle)
                MultiplyAccumulate(transform, globalDisplacements, 4, 4, 1, localDisplacements)
                axialForces(1) = ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).area / length * (localDisplacements(1, 1) - localDisplacements(3, 1))
                axialForces(2) = ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).YoungModulus * ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(i).MaterialType).area / length * (localDisplacements(1, 1) - localDisplacements(3, 1))
                ' The whole end 1 sum is negated, as in ComputeElementEndForces, while end 2 keeps
                ' the sign of previousForces(i, 2) + axialForces(2).
                forces(i, 1) = -(previousForces(i, 1) + axialForces(1))
                forces(i, 2) = previousForces(i, 2) + axialForces(2)
            End If
        Next i
    End Sub
End Module

''' <summary>
''' Entry points for bolts in quadrilateral hosts, which pass the work to BoltSegmentSolver.
''' </summary>
Module ElementGeometry
    ''' <summary>
    ''' Bolt segments for quadrilateral hosts: the same cut as BoltSegmentSolver.Initialize, over
    ''' the four corner nodes.
    ''' </summary>
    Public Sub Initialize()
        ' The argument 4 is the number of corner nodes the segment cut works over.
        BoltSegmentSolver.Initialize(4)
    End Sub

    ''' <summary>
    ''' Builds one bolt's 4x4 truss stiffness from its own end coordinates, using the length and
    ''' Atan-based angle found as in the bolt routines above. It then hands the stiffness, matrix,
    ''' element and coordinates to BuildShapeFunctions; this routine writes nothing to matrix
    ''' itself.
    ''' </summary>
    Public Sub ComputeProperties(ByRef matrix(,) As Double, ByRef element As Integer)
        Dim x1, y1, x2, y2, length, angle As Double
        Dim stiffness(4, 4) As Double
        x1 = ModelData.BoltElementTypes(element).x(1)
        y1 = ModelData.BoltElementTypes(element).Y(1)
        x2 = ModelData.BoltElementTypes(element).x(2)
        y2 = ModelData.BoltElementTypes(element).Y(2)
        length = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
        ' Like AssembleFrameElement, this has no vertical guard, so x2 = x1 relies on the Double
        ' division giving ±Infinity and Atan returning ±π/2.
        angle = Math.Atan((y2 - y1) / (x2 - x1))
        ' FillTrussStiffness receives E and A of the bolt's material, the length and the angle,
        ' and fills the local stiffness array.
        BoltSegmentSolver.FillTrussStiffness(ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).YoungModulus, ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(element).MaterialType).area, length, angle, stiffness)
        BoltSegmentSolver.BuildShapeFunctions(stiffness, matrix, element, x1, y1, x2, y2)
    End Sub
End Module
