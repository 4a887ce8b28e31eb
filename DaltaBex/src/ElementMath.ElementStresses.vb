' Formats each element's nodal results into the shared tables ModelData.GaussStresses1 and
' ModelData.Strains1 and derives plane principal values from them. Separately, it reduces a
' four-component stress vector to a mean stress, an equivalent stress and a Lode-type angle.
' WriteElementStresses walks the local elements and places each element's block of rows by its
' GlobalName. For each node it copies the four raw components from the two value arrays, adds a
' center row for modes 2 to 4, and then computes principal values, an angle and a fourth derived
' quantity per node and at the center. The stress pass and the strain pass share one scratch
' array, so the stress center row must be written before the strain pass overwrites it.
' ComputeStressInvariants stands apart and works only on its own arguments.
Imports System.Math

Partial Module ElementMath

    ''' <summary>
    ''' Fills both tables for one load case: primaryValues feeds GaussStresses1 and secondaryValues
    ''' feeds Strains1, both indexed as (component 1-4, element GlobalName, node 1 to nodeCount).
    ''' Each element owns a contiguous block of rows starting at (GlobalName - 1) * stride + 2,
    ''' where stride is nodeCount in mode 1 and nodeCount + 1 otherwise; the extra row holds the
    ''' center value. Column 0 receives text labels and the numeric columns depend on the load case
    ''' offset.
    ''' </summary>
    Public Sub WriteElementStresses(ByRef mode As Integer, ByRef elementCount As Integer, ByRef nodeCount As Integer, ByRef primaryValues(,,) As Double, ByRef secondaryValues(,,) As Double, ByRef loadCase As Integer)

        Dim component As Short
        Dim nodeIndex As Short
        Dim elementIndex As Integer

        ' Scratch space for the four derived values per node, indexed (1-4, 1 to nodeCount); index
        ' 0 in both dimensions is left unused. It is refilled for each element, first from
        ' stresses and then from strains.
        Dim principal(4, nodeCount) As Double

        ' Each load case takes eight columns: 1-4 for the raw components and 5-8 for the derived
        ' values. loadCase 1 gives offset 0 and columns 1-8; loadCase 3 gives offset 16 and
        ' columns 17-24.
        Dim columnOffset As Short = CShort(8 * loadCase - 8)
        ' Number of raw components per node, and also the shift that puts the derived values right
        ' after them, at componentCount + 1 to componentCount + 4.
        Dim componentCount As Short = 4

        ' Clears six shared fields of SimulationState before the element loop; nothing else in
        ' this sub reads or writes them.
        SimulationState.Alpha = 0 : SimulationState.Beta = 0 : SimulationState.Gamma = 0 : SimulationState.Delta = 0 : SimulationState.Epsilon = 0 : SimulationState.Zeta = 0

        ' xi and eta are the natural coordinates at which the center value is interpolated, and n1
        ' to n4 are the bilinear weights evaluated there.
        Dim xi As Double
        Dim eta As Double
        Dim n3 As Double
        Dim n1 As Double
        Dim n2 As Double
        Dim n4 As Double
        Dim rowStride As Short

        ' Elements are visited in local order, but both the row placement and the value lookup use
        ' GlobalName, so table rows follow global numbering whatever order LocalElements holds.
        For elementIndex = 1 To (elementCount)

            'Eleman çıktıları tutuluyor.
            Select Case (mode)

                ' Mode 1 has no center row, so only the first row of the block is labeled with the
                ' bare GlobalName; this sub writes no label for the other node rows.
                Case 1

                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName)

                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount) + 2, 0) = CStr(ModelData.LocalElements(elementIndex).GlobalName)

                    rowStride = CShort(nodeCount)

                ' Mode 2 labels four rows with the suffixes -E, -S, -B and -K. The fourth row (+3)
                ' is the center row filled below, which fits three nodes plus one center row.
                Case 2

                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-E"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 1, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-S"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-B"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-K"

                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-E"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 1, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-S"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-B"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-K"

                    rowStride = CShort(nodeCount)

                ' Mode 3 labels five rows, and the fifth (+4, suffix -K) is the center row, which
                ' fits four nodes plus center. A mode outside 1-4 matches no case, so no labels
                ' are written for it.
                Case 3

                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-E"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 1, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-S"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-B"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-2"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-K"

                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-E"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 1, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-S"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-B"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-2"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-K"

                    rowStride = CShort(nodeCount + 1)

                ' Mode 4 uses exactly the same five-row labeling as mode 3.
                Case 4

                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-E"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 1, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-S"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-B"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-2"
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-K"

                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-E"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 1, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-S"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 2, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-B"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-2"
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, 0) = ModelData.LocalElements(elementIndex).GlobalName & "-K"

                    rowStride = CShort(nodeCount + 1)

            End Select

            ' Copies the four raw components of each node unchanged into columns 1-4 of the load
            ' case; node k of the value arrays (1-based) lands on row offset k - 1 within the
            ' block.
            For nodeIndex = 0 To (nodeCount - 1) Step 1

                ' Mode 1 uses stride nodeCount, and every other value, including modes outside
                ' 1-4, uses nodeCount + 1, so this row arithmetic must stay in step with the
                ' labeling above.
                If mode = 1 Then

                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 1 + columnOffset) = primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 2 + columnOffset) = primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 3 + columnOffset) = primaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 4 + columnOffset) = primaryValues(4, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)

                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 1 + columnOffset) = secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 2 + columnOffset) = secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 3 + columnOffset) = secondaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * nodeCount + 2 + nodeIndex, 4 + columnOffset) = secondaryValues(4, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)

                Else

                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 1 + columnOffset) = primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 2 + columnOffset) = primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 3 + columnOffset) = primaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 4 + columnOffset) = primaryValues(4, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)

                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 1 + columnOffset) = secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 2 + columnOffset) = secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 3 + columnOffset) = secondaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)
                    ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeIndex, 4 + columnOffset) = secondaryValues(4, ModelData.LocalElements(elementIndex).GlobalName, nodeIndex + 1)

                End If

            Next

            ' Center values for the raw components; mode 1 gets none.
            Select Case (mode)
                Case 2
                    ' At xi = eta = 1/3 the three linear triangle weights are each 1/3, so the
                    ' center is the plain average of nodes 1-3; nodal values 10, 20 and 30 give
                    ' 20.
                    xi = 1 / 3 : eta = 1 / 3
                    For component = 1 To componentCount Step +1

                        ' Written to row +3 of the block, the -K row labeled above, reading nodes
                        ' 1 to 3 only.
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, component + columnOffset) = xi * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 1) + eta * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 2) + (1 - xi - eta) * primaryValues(component, _
                        ModelData.LocalElements(elementIndex).GlobalName, 3)

                    Next
                    ' Same interpolation applied to the secondary values, written into Strains1.
                    For component = 1 To componentCount Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 3, component + columnOffset) = xi * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 1) + eta * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 2) + (1 - xi - eta) * secondaryValues(component, _
                        ModelData.LocalElements(elementIndex).GlobalName, 3)

                    Next
                Case 3
                    ' At xi = eta = 0 each bilinear weight n1 to n4 is 1/4, so the center is the
                    ' average of four nodes; nodal values 10, 20, 30 and 40 give 25.
                    xi = 0 : eta = 0
                    n1 = 1 / 4 * (1 - xi) * (1 - eta)
                    n2 = 1 / 4 * (1 + xi) * (1 - eta)
                    n3 = 1 / 4 * (1 + xi) * (1 + eta)
                    n4 = 1 / 4 * (1 - xi) * (1 + eta)
                    For component = 1 To componentCount Step +1

                        ' Written to row +4, the -K row, reading nodes 1 to 4.
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, component + columnOffset) = n1 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 1) + n2 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 2) + n3 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 3) + _
                        n4 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 4)

                    Next
                    For component = 1 To componentCount Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, component + columnOffset) = n1 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 1) + n2 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 2) + n3 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 3) + _
                        n4 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 4)

                    Next
                ' Mode 4 repeats the mode 3 center interpolation exactly.
                Case 4
                    xi = 0 : eta = 0
                    n1 = 1 / 4 * (1 - xi) * (1 - eta)
                    n2 = 1 / 4 * (1 + xi) * (1 - eta)
                    n3 = 1 / 4 * (1 + xi) * (1 + eta)
                    n4 = 1 / 4 * (1 - xi) * (1 + eta)
                    For component = 1 To componentCount Step +1

                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, component + columnOffset) = n1 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 1) + n2 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 2) + n3 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 3) + _
                        n4 * primaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 4)

                    Next
                    For component = 1 To componentCount Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + 4, component + columnOffset) = n1 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 1) + n2 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 2) + n3 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 3) + _
                        n4 * secondaryValues(component, ModelData.LocalElements(elementIndex).GlobalName, 4)

                    Next
                ' Mode 1 has no center row, so nothing is interpolated.
                Case 1
            End Select

            'Tüm elemanların asal kesit tesirlerinin hesabı için elemanlar sırayla taranıyor

            For nodeIndex = 1 To (nodeCount) Step +1

                ' Principal values treat components 1, 2 and 3 as normal x, normal y and shear,
                ' and component 4 is not used. Each is the mean of the two normals plus or minus
                ' the Mohr's circle radius; for 30, 10, 10 the mean is 20 and the radius 14.14,
                ' giving 34.14 and 5.86.
                principal(1, nodeIndex) = (primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) + primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) / 2 + 0.5 * Sqrt((primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) ^ 2 + 4 * (primaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) ^ 2))
                principal(2, nodeIndex) = (primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) + primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) / 2 - 0.5 * Sqrt((primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) ^ 2 + 4 * (primaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) ^ 2))

                ' When the two normal components are equal the tangent argument would divide by
                ' zero, so the angle is set to 0 instead.
                If primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) <> 0 Then

                    ' Principal direction in degrees, lying roughly within -45 to 45 because Atan
                    ' returns -pi/2 to pi/2 and the result is halved; 30, 10, 10 gives 0.5 * 45 =
                    ' 22.5. Pi is written as the literal 3.1415927.
                    principal(3, nodeIndex) = 0.5 * Atan(2 * primaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) / (primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)))) * 180 / 3.1415927

                Else

                    principal(3, nodeIndex) = 0

                End If

                ' Expands to sqrt(sx^2 - sx*sy + sy^2 + 3*txy^2), the plane-stress von Mises
                ' value; 30, 10, 10 gives sqrt(1600 - 3 * 200) = sqrt(1000) = 31.62.
                principal(4, nodeIndex) = Sqrt((primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) + primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) ^ 2 - 3 * (primaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) * primaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - _
                (primaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) ^ 2)))

                ' Derived values go to columns 5-8 (componentCount + 1 to componentCount + 4) of
                ' the same node row, using the same stride rule as the raw copy.
                If mode <> 1 Then

                    For component = 1 To (5 - 1) Step +1

                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + (nodeIndex - 1), (componentCount + component) + columnOffset) = principal(component, nodeIndex)

                    Next

                Else

                    For component = 1 To (5 - 1) Step +1

                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount) + 2 + (nodeIndex - 1), (componentCount + component) + columnOffset) = principal(component, nodeIndex)

                    Next

                End If

            Next

            ' Center row of the derived stress values, interpolated from the nodal derived values
            ' with the same weights as before. Because it averages the nodal results, it generally
            ' differs from the principal values of the averaged components in columns 1-4.
            Select Case (mode)
                Case 2
                    xi = 1 / 3 : eta = 1 / 3
                    For component = 1 To 5 - 1 Step +1

                        ' Row offset 2 + nodeCount is the last row of the block. For mode 2 it
                        ' equals the +3 center row only when nodeCount is 3, and for modes 3 and 4
                        ' it equals the +4 row only when nodeCount is 4.
                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeCount + 1 - 1, (componentCount + component) + columnOffset) = xi * principal(component, 1) + eta * principal(component, 2) + (1 - xi - eta) * principal(component, 3)

                    Next
                ' Four equal weights of 1/4, as in the raw-component center.
                Case 3
                    xi = 0 : eta = 0
                    n1 = 1 / 4 * (1 - xi) * (1 - eta)
                    n2 = 1 / 4 * (1 + xi) * (1 - eta)
                    n3 = 1 / 4 * (1 + xi) * (1 + eta)
                    n4 = 1 / 4 * (1 - xi) * (1 + eta)

                    For component = 1 To 5 - 1 Step +1

                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeCount + 1 - 1, (componentCount + component) + columnOffset) = n1 * principal(component, 1) + n2 * principal(component, 2) + n3 * principal(component, 3) + n4 * principal(component, 4)

                    Next
                ' Mode 4 again matches mode 3.
                Case 4
                    xi = 0 : eta = 0
                    n1 = 1 / 4 * (1 - xi) * (1 - eta)
                    n2 = 1 / 4 * (1 + xi) * (1 - eta)
                    n3 = 1 / 4 * (1 + xi) * (1 + eta)
                    n4 = 1 / 4 * (1 - xi) * (1 + eta)

                    For component = 1 To 5 - 1 Step +1

                        ModelData.GaussStresses1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeCount + 1 - 1, (componentCount + component) + columnOffset) = n1 * principal(component, 1) + n2 * principal(component, 2) + n3 * principal(component, 3) + n4 * principal(component, 4)

                    Next
                Case 1
            End Select

            ' Reuses principal for the strain pass, which overwrites the stress-derived values;
            ' this is why the stress center row above must be written first.
            For nodeIndex = 1 To (nodeCount) Step +1

                ' Same principal value and angle formulas as in the stress pass, applied to
                ' components 1, 2 and 3 of secondaryValues.
                principal(1, nodeIndex) = (secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) + secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) / 2 + 0.5 * Sqrt((secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) ^ 2 + 4 * (secondaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) ^ 2))
                principal(2, nodeIndex) = (secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) + secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) / 2 - 0.5 * Sqrt((secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) ^ 2 + 4 * (secondaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) ^ 2))

                If secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) <> 0 Then

                    principal(3, nodeIndex) = 0.5 * Atan(2 * secondaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) / (secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)))) * 180 / 3.1415927

                Else

                    principal(3, nodeIndex) = 0

                End If

                ' Unlike the stress pass, the fourth derived value here is the Mohr's circle
                ' radius, that is half of principal(1) minus principal(2); 30, 10, 10 gives 14.14.
                principal(4, nodeIndex) = 0.5 * Sqrt((secondaryValues(1, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) - secondaryValues(2, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex))) ^ 2 + 4 * (secondaryValues(3, ModelData.LocalElements(elementIndex).GlobalName, (nodeIndex)) ^ 2))

                ' Strain-derived values go to columns 5-8 of Strains1 under the same row rules.
                If mode <> 1 Then

                    For component = 1 To (5 - 1) Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + (nodeIndex - 1), (componentCount + component) + columnOffset) = principal(component, nodeIndex)

                    Next

                Else

                    For component = 1 To (5 - 1) Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount) + 2 + (nodeIndex - 1), (componentCount + component) + columnOffset) = principal(component, nodeIndex)

                    Next

                End If

            Next
            ' Center row of the strain-derived values, averaged from the nodal results that
            ' principal now holds.
            Select Case (mode)
                Case 2
                    xi = 1 / 3 : eta = 1 / 3
                    For component = 1 To 5 - 1 Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeCount + 1 - 1, (componentCount + component) + columnOffset) = xi * principal(component, 1) + eta * principal(component, 2) + (1 - xi - eta) * principal(component, 3)

                    Next
                Case 3
                    xi = 0 : eta = 0
                    n1 = 1 / 4 * (1 - xi) * (1 - eta)
                    n2 = 1 / 4 * (1 + xi) * (1 - eta)
                    n3 = 1 / 4 * (1 + xi) * (1 + eta)
                    n4 = 1 / 4 * (1 - xi) * (1 + eta)
                    For component = 1 To 5 - 1 Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeCount + 1 - 1, (componentCount + component) + columnOffset) = n1 * principal(component, 1) + n2 * principal(component, 2) + n3 * principal(component, 3) + n4 * principal(component, 4)

                    Next
                Case 4
                    xi = 0 : eta = 0
                    n1 = 1 / 4 * (1 - xi) * (1 - eta)
                    n2 = 1 / 4 * (1 + xi) * (1 - eta)
                    n3 = 1 / 4 * (1 + xi) * (1 + eta)
                    n4 = 1 / 4 * (1 - xi) * (1 + eta)
                    For component = 1 To 5 - 1 Step +1

                        ModelData.Strains1((ModelData.LocalElements(elementIndex).GlobalName - 1) * (nodeCount + 1) + 2 + nodeCount + 1 - 1, (componentCount + component) + columnOffset) = n1 * principal(component, 1) + n2 * principal(component, 2) + n3 * principal(component, 3) + n4 * principal(component, 4)

                    Next
                ' Mode 1 again writes no center row.
                Case 1
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Reduces one stress state to three outputs returned through ByRef: mv is the mean stress, eq
    ''' the von Mises equivalent stress and ThetaP a Lode-type angle in radians. stress is read
    ''' 1-based as x normal, y normal, xy shear and z normal; index 0 is not read, and xy is the
    ''' only shear that enters.
    ''' </summary>
    Public Sub ComputeStressInvariants(ByRef stress() As Double, ByRef mv As Double, ByRef eq As Double, ByRef ThetaP As Double)

        Dim sy As Double, txy As Double, sz As Double, sinArg As Double
        Dim sx As Double = stress(1)

        sy = stress(2)
        txy = stress(3)
        sz = stress(4)

        ' Mean (hydrostatic) stress of the three normal components. It is set before the early
        ' exit, so it holds a value even when eq is zero.
        mv = (sx + sy + sz) / 3

        ' Equivalent stress sqrt(((sx-sy)^2 + (sy-sz)^2 + (sz-sx)^2 + 6*txy^2) / 2); uniaxial sx =
        ' 100 with everything else 0 gives sqrt(20000) / sqrt(2) = 100.
        eq = Sqrt((sx - sy) ^ 2 + (sy - sz) ^ 2 + (sz - sx) ^ 2 + 6 * (txy ^ 2)) / Sqrt(2)

        ' A zero equivalent stress, such as a purely hydrostatic or all-zero state, would divide
        ' by zero below, so the angle is reported as 0.
        If eq = 0 Then

            ThetaP = 0
            Return

        End If

        Dim dev1, dev2, dev3 As Double
        Dim j3 As Double

        ' Deviatoric normal components, each equal to its normal stress minus mv; the uniaxial 100
        ' case gives 66.67, -33.33 and -33.33.
        dev1 = (2 * sx - sy - sz) / 3
        dev2 = (2 * sy - sz - sx) / 3
        dev3 = (2 * sz - sx - sy) / 3

        ' Third invariant of the deviatoric tensor when xy is the only shear, since its
        ' determinant expands to dev1*dev2*dev3 - dev3*txy^2. The uniaxial case gives 66.67 *
        ' 33.33 * 33.33 = 74074.
        j3 = dev1 * dev2 * dev3 - dev3 * (txy ^ 2)

        ' eq^3 equals (3*J2)^1.5, so -13.5*J3/eq^3 equals -(3*sqrt(3)/2)*J3/J2^1.5, which lies in
        ' [-1, 1] in exact arithmetic. The uniaxial case gives -13.5 * 74074 / 1000000 = -1.
        sinArg = -13.5 * j3 / (eq ^ 3)

        ' Rounding can push the ratio slightly outside [-1, 1], where Asin returns NaN, so it is
        ' clamped on both sides.
        If sinArg > 1 Then

            sinArg = 1

        End If

        If sinArg < -1 Then

            sinArg = -1

        End If

        ' The result lies between -pi/6 and pi/6 radians, and the uniaxial example gives -pi/6,
        ' about -0.5236. Unlike the degree angles in WriteElementStresses, this angle stays in
        ' radians.
        ThetaP = Asin(sinArg) / 3

    End Sub

End Module
