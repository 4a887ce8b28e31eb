' Computes, for one construction stage, the nodal forces released by plastic yielding and adds
' them to NodalForces. For each plane element it builds trial stresses at the Gauss points from
' element displacements, the elasticity matrix and the stored stresses. It checks one of two yield
' functions, and where yield is reached it turns the excess into a plastic strain, accumulated in
' Stn, and a stress correction integrated into nodal forces. Bolt segments, shells and dampers
' that exceed their beam-material yield strength then add equal and opposite end forces along
' their axis. Their Yielded flags ensure each yield episode releases its force only once.
Option Strict Off
Option Explicit On
Imports System.Math

Partial Module ElementMath


    ''' <summary>
    ''' Every array is used from index 1, and the caller's Stn, Se, Ss and the Yielded flags carry
    ''' state from one call to the next. If ElementType is outside 1 to 4, no case matches, the
    ''' node, dof and Gauss-point counts stay zero, and the per-element dof and Gauss loops do
    ''' nothing.
    ''' </summary>
    Public Sub ComputeStageForces(ByRef Stage As Integer, ByRef InteractionForces() As Double, ByRef ElemNoneq As Integer,
                                  ByRef ElemConn(,) As Integer, ByRef Se(,,) As Double, ByRef Ss(,,) As Double,
                                  ByRef ElemCountBar As Integer, ByRef ElemCountBeam As Integer,
                                  ByRef ElemCountArch As Integer, ByRef NodalForces() As Double,
                                  ByRef Stn(,,) As Double, ByRef BarAForce(,) As Double,
                                  ByRef BeamForce(,) As Double, ByRef ArchForce(,) As Double,
                                  ByRef Vi(,) As Double)

        '===================================================================================================
        ' Description: This subroutine is responsible for obtaining
        ' - The plastic correction of the stresses at the Gauss points of the plane elements
        ' - The nodal forces carried by that correction, added to the global force vector
        ' - The nodal forces released by yielded bolts, shells and dampers
        '===================================================================================================

        '------------------------------------------------------------------------------------------------------------------
        ' VARIABLES NEEDED
        '------------------------------------------------------------------------------------------------------------------
        Dim YieldFunction As Double             'Value of the yield function at the Gauss point
        Dim LodeAngle As Double
        Dim ShellDof As Short                   'Number of degrees of freedom of a shell element
        Dim Coef1 As Double
        Dim Coef2 As Double
        Dim Coef3 As Double
        Dim MeanStress As Double
        Dim DeviatoricStress As Double
        Dim WXC() As Double                     'Weights of the Gauss points
        Dim DetXJ As Double                     'Determinant of the Jacobian Matrix XJ
        Dim Nj As Short
        Dim NoDofE As Short                     'Degrees of freedom of the element
        Dim NumberGaussPoints As Short
        Dim NodesPerElement As Short
        Dim XC(,) As Double                     'Coordinates of the Gauss points
        Dim FailCriterion As String
        Dim Angle As Double
        Dim ShellCount As Short
        Dim IntegrationWeight As Double
        Dim Compliance As Double
        Dim VIntNodal() As Double               'Nodal forces of the element
        Dim PlasticMatrix(4, 4) As Double
        Dim DummyVector(4) As Double
        Dim PlasticStrain(4) As Double
        Dim StressCorrection(4) As Double
        Dim DerivativeP(4, 4) As Double
        Dim DerivativeQ(4, 4) As Double
        Dim DerivativeTheta(4, 4) As Double
        Dim Row As Short
        Dim Col As Short
        Dim ElemDisplacements() As Double
        Dim FD(,) As Double                     'Derivative of the Shape Functions with respect to the local variables ksi, eta
        Dim FDGlobal(,) As Double               'Derivative of the Shape Functions with respect to the global variables
        Dim BTSigma() As Double
        Dim ElasticMatrix(4, 4) As Double
        Dim StrainIncrement(4) As Double
        Dim StressIncrement(4) As Double
        Dim Stresses() As Double
        Dim Strains() As Double
        Dim BarForces(,) As Double
        Dim LocalForces(,) As Double
        Dim NodeCoords(,) As Double
        Dim Fp() As Double                      'Shape Functions
        Dim XJ(2, 2) As Double                  'Jacobian Matrix
        Dim XJI(2, 2) As Double                 'Inverse Jacobian Matrix
        Dim Ni As Integer
        Dim ElemCount As Integer
        ' Four stress and strain components per Gauss point and two coordinates per node; these
        ' sizes fix the shapes of the B matrix and the Jacobian products.
        Dim NoStress As Short = 4
        Dim NoDim As Short = 2
        Dim BMatrix(,) As Double
        Dim BTMatrix(,) As Double
        '===================================================================================================

        ' Define the number of nodes and degrees of freedom depending on the type of element
        Select Case SimulationState.ElementType
            ' Each node carries two degrees of freedom, so NoDofE is always twice NodesPerElement,
            ' for example 8 nodes give 16.
            Case 1
                NodesPerElement = 3
                NoDofE = 6
            Case 2
                NodesPerElement = 6
                NoDofE = 12
            Case 3
                NodesPerElement = 4
                NoDofE = 8
            Case 4
                NodesPerElement = 8
                NoDofE = 16
        End Select

        ' Arrays are sized to the count and used from 1 to the count, leaving index 0 unused.
        ReDim Fp(NodesPerElement)
        ReDim NodeCoords(NodesPerElement, 2)
        ReDim ElemDisplacements(NoDofE)
        ReDim FD(2, NodesPerElement)
        ReDim FDGlobal(2, NodesPerElement)
        ReDim BTSigma(NoDofE)
        ReDim VIntNodal(NoDofE)
        ReDim BarForces(NoDofE, 1)
        ReDim LocalForces(4, 1)
        ReDim BMatrix(NoStress, NoDofE)
        ReDim BTMatrix(NoDofE, NoStress)

        ' Define the Gauss quadrature depending on the type of element
        Select Case SimulationState.ElementType
            ' One Gauss point for type 1, three for type 2 and four for types 3 and 4; types 1 and
            ' 2 take their rule from one provider and types 3 and 4 from another, and the same
            ' count drives the Gauss loop and the Se, Ss and Stn point index.
            Case 1
                NumberGaussPoints = 1
                ReDim XC(NumberGaussPoints, 2)
                ReDim WXC(NumberGaussPoints)
                FiniteElementKernels.SetQuadratureRule(XC, WXC, NumberGaussPoints)
            Case 2
                NumberGaussPoints = 3
                ReDim XC(NumberGaussPoints, 2)
                ReDim WXC(NumberGaussPoints)
                FiniteElementKernels.SetQuadratureRule(XC, WXC, NumberGaussPoints)
            Case 3
                NumberGaussPoints = 4
                ReDim XC(NumberGaussPoints, 2)
                ReDim WXC(NumberGaussPoints)
                GaussTables.FillGaussRule(XC, WXC, NumberGaussPoints)
            Case 4
                NumberGaussPoints = 4
                ReDim XC(NumberGaussPoints, 2)
                ReDim WXC(NumberGaussPoints)
                GaussTables.FillGaussRule(XC, WXC, NumberGaussPoints)
        End Select

        ReDim Stresses(4)
        ReDim Strains(4)

        '------------------------------------------------------------------------------------------------------------------
        ' PLANE ELEMENTS
        '------------------------------------------------------------------------------------------------------------------
        For ElemCount = 1 To ElemNoneq

            ' Initialize the Vector of Internal Forces
            FiniteElementKernels.ClearVector(VIntNodal, NoDofE)

            ' Compliance is 4(1+p2)/(3·p1) with p1 and p2 the element material's properties 1 and
            ' 2, the same pair that builds ElasticMatrix. For p1 = 30000 and p2 = 0.25 it is
            ' 5/90000, about 5.56e-5, and it scales the plastic strain in both yield branches.
            Compliance = 4 * (1 + SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType)) / (3 * SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType))
            FiniteElementKernels.BuildElasticityMatrixAxisymmetric(ElasticMatrix, SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType), SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType))

            ' Obtain the displacements of the element
            For Ni = 1 To NoDofE
                ' A zero equation number gives the dof a zero value here and also excludes it from
                ' the force assembly after the Gauss loop.
                If ElemConn(ElemCount, Ni) = 0 Then
                    ElemDisplacements(Ni) = 0
                Else
                    ' Element values are read from InteractionForces at the dof's equation number.
                    ElemDisplacements(Ni) = InteractionForces(ElemConn(ElemCount, Ni))
                End If
            Next Ni

            For Ni = 1 To NodesPerElement
                ' Coordinates are taken per element node and feed the Jacobian product below.
                NodeCoords(Ni, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).Nodes(Ni)).X
                NodeCoords(Ni, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).Nodes(Ni)).Y
            Next Ni

            ' Loop over Gauss Points
            For Ni = 1 To NumberGaussPoints

                ' Calculate the Shape Functions
                Select Case SimulationState.ElementType
                    Case 1
                        ' Each element type has its own routine that fills FD (local derivatives)
                        ' and Fp at Gauss point Ni from the rule set up earlier.
                        FiniteElementKernels.ComputeLinearShapeDerivatives(FD, Fp, XC, Ni)
                    Case 2
                        FiniteElementKernels.ComputeQuadraticShapeDerivatives(FD, Fp, XC, Ni)
                    Case 3
                        GaussTables.FillQuadShapeFunctions(FD, Fp, XC, Ni)
                    Case 4
                        FiniteElementKernels.ComputeSerendipityDerivatives(FD, Fp, XC, Ni)
                End Select

                ' Calculate Jacobian matrix
                FiniteElementKernels.MultiplyMatrices(FD, NodeCoords, XJ, NoDim, NodesPerElement, NoDim)
                ' DetXJ is kept for the integration weight, and XJI converts the local derivatives
                ' into global ones in the next product.
                FiniteElementKernels.InvertMatrix2x2(XJ, XJI, DetXJ)
                FiniteElementKernels.MultiplyMatrices(XJI, FD, FDGlobal, NoDim, NoDim, NodesPerElement)

                ' Strain matrix
                FiniteElementKernels.ZeroMatrixRange(BMatrix, NoStress, NoDofE)
                ' BMatrix is cleared and rebuilt at every Gauss point; BTMatrix, its transpose,
                ' later maps the stress correction back onto element dofs.
                FiniteElementKernels.TransposeStrainMatrix(BMatrix, FDGlobal, NodesPerElement)
                FiniteElementKernels.TransposeMatrixCopy(BTMatrix, BMatrix, NoStress, NoDofE)

                ' Calculate the strain increment
                StiffnessAssembler.MultiplyMatrixVector(BMatrix, ElemDisplacements, NoStress, NoDofE, StrainIncrement)
                ' Stn holds the plastic strain accumulated at this point in earlier calls, so it
                ' is removed from the increment before stresses are computed.
                For Nj = 1 To NoStress
                    StrainIncrement(Nj) = StrainIncrement(Nj) - Stn(Nj, Ni, ElemCount)
                Next Nj

                ' Total strains are the increment plus the stored Ss; they are written back to Ss
                ' only when the rebuild condition below holds.
                Strains(1) = StrainIncrement(1) + Ss(1, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                Strains(2) = StrainIncrement(2) + Ss(2, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                Strains(3) = StrainIncrement(3) + Ss(3, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                Strains(4) = StrainIncrement(4) + Ss(4, ModelData.LocalElements(ElemCount).GlobalName, Ni)

                ' Calculate the trial stresses
                StiffnessAssembler.MultiplyMatrixVector(ElasticMatrix, StrainIncrement, NoStress, NoStress, StressIncrement)
                ' Trial stress is ElasticMatrix times the increment plus the stored Se, with
                ' BarAForce for this point subtracted from components 1, 2 and 4 but not 3. For an
                ' increment of 10, Se of 100 and BarAForce of 5, component 1 is 105.
                Stresses(1) = StressIncrement(1) + Se(1, ModelData.LocalElements(ElemCount).GlobalName, Ni) - BarAForce(ModelData.LocalElements(ElemCount).GlobalName, Ni)
                Stresses(2) = StressIncrement(2) + Se(2, ModelData.LocalElements(ElemCount).GlobalName, Ni) - BarAForce(ModelData.LocalElements(ElemCount).GlobalName, Ni)
                Stresses(3) = StressIncrement(3) + Se(3, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                Stresses(4) = StressIncrement(4) + Se(4, ModelData.LocalElements(ElemCount).GlobalName, Ni) - BarAForce(ModelData.LocalElements(ElemCount).GlobalName, Ni)

                ' The three invariants computed here feed both yield checks and the second
                ' criterion's coefficient routine.
                ComputeStressInvariants(Stresses, MeanStress, DeviatoricStress, LodeAngle)

                ' The failure criterion string of the element's strength material selects the
                ' branch by comparison with two looked-up labels; it is also left in
                ' SimulationState.Label.
                SimulationState.Label = ModelData.StrengthMaterialTypes(ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType).FailureCriteria
                FailCriterion = SimulationState.Label

                If FailCriterion = StringTable.Lookup(23010) Then
                    ' Yield function is the deviatoric invariant minus √3 times material property
                    ' 5. With a deviatoric value of 200 and property 5 of 100, it is 200 − 173.2 =
                    ' 26.8, so the point yields.
                    YieldFunction = DeviatoricStress - Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType)

                    ' Under this condition the stresses are rebuilt with BarAForce added rather
                    ' than subtracted, and the full stress becomes StressCorrection, so the force
                    ' integration below, if the yield function is non-negative, uses the whole
                    ' stress.
                    If ElemCountBar = 1 Or ElemCountBeam = ElemCountArch Then
                        Stresses(1) = StressIncrement(1) + Se(1, ModelData.LocalElements(ElemCount).GlobalName, Ni) + BarAForce(ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        Stresses(2) = StressIncrement(2) + Se(2, ModelData.LocalElements(ElemCount).GlobalName, Ni) + BarAForce(ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        Stresses(3) = StressIncrement(3) + Se(3, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        Stresses(4) = StressIncrement(4) + Se(4, ModelData.LocalElements(ElemCount).GlobalName, Ni) + BarAForce(ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        FiniteElementKernels.CopyVectorRange(Stresses, StressCorrection, NoStress)
                    ElseIf YieldFunction >= 0 Then
                        Coef1 = 0
                        ' Only the DerivativeQ term survives because the other two coefficients
                        ' are zero; Coef2 is 1.5 divided by the deviatoric invariant.
                        Coef2 = 1.5 / DeviatoricStress
                        Coef3 = 0
                        BuildQuadShapeMatrices(Stresses, DerivativeP, DerivativeQ, DerivativeTheta)
                        For Row = 1 To NoStress
                            For Col = 1 To NoStress
                                ' The plastic matrix is the yield-function value times the
                                ' weighted sum of the three derivative matrices; multiplied by the
                                ' stresses and by Compliance it gives the plastic strain.
                                PlasticMatrix(Row, Col) = YieldFunction * (DerivativeP(Row, Col) * Coef1 + DerivativeQ(Row, Col) * Coef2 + DerivativeTheta(Row, Col) * Coef3)
                            Next Col
                        Next Row
                        StiffnessAssembler.MultiplyMatrixVector(PlasticMatrix, Stresses, NoStress, NoStress, DummyVector)
                        For Nj = 1 To NoStress
                            PlasticStrain(Nj) = DummyVector(Nj) * Compliance
                            ' Adding the plastic strain to Stn makes later calls subtract it from
                            ' this point's strain increment.
                            Stn(Nj, Ni, ElemCount) = Stn(Nj, Ni, ElemCount) + PlasticStrain(Nj)
                        Next Nj
                        ' The correction is the elastic matrix applied to the plastic strain, and
                        ' only it, not the full stress, is integrated into forces in this branch.
                        StiffnessAssembler.MultiplyMatrixVector(ElasticMatrix, PlasticStrain, NoStress, NoStress, StressCorrection)
                    End If

                ElseIf FailCriterion = StringTable.Lookup(23005) Then
                    ' For the second criterion, YieldFunction is produced by this call from
                    ' material properties 7 and 6 and the three invariants.
                    RotateStressComponents(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType), SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType), MeanStress, DeviatoricStress, LodeAngle, YieldFunction)

                    If ElemCountBar = 1 Or ElemCountBeam = ElemCountArch Then
                        ' Here the rebuild uses StressIncrement plus Se only, with no BarAForce
                        ' term in any component.
                        Stresses(1) = StressIncrement(1) + Se(1, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        Stresses(2) = StressIncrement(2) + Se(2, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        Stresses(3) = StressIncrement(3) + Se(3, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        Stresses(4) = StressIncrement(4) + Se(4, ModelData.LocalElements(ElemCount).GlobalName, Ni)
                        FiniteElementKernels.CopyVectorRange(Stresses, StressCorrection, NoStress)
                    ElseIf YieldFunction >= 0 Then
                        ' All three coefficients come from material property 8 and the invariants,
                        ' so every derivative matrix can contribute to the plastic matrix.
                        ComputeShearFactors(SimulationState.MaterialProperties(8, ModelData.ElementTypes(ModelData.LocalElements(ElemCount).GlobalName).MaterialType), DeviatoricStress, LodeAngle, Coef1, Coef2, Coef3)
                        BuildQuadShapeMatrices(Stresses, DerivativeP, DerivativeQ, DerivativeTheta)
                        For Row = 1 To NoStress
                            For Col = 1 To NoStress
                                PlasticMatrix(Row, Col) = YieldFunction * (DerivativeP(Row, Col) * Coef1 + DerivativeQ(Row, Col) * Coef2 + DerivativeTheta(Row, Col) * Coef3)
                            Next Col
                        Next Row
                        StiffnessAssembler.MultiplyMatrixVector(PlasticMatrix, Stresses, NoStress, NoStress, DummyVector)
                        For Nj = 1 To NoStress
                            PlasticStrain(Nj) = DummyVector(Nj) * Compliance
                            Stn(Nj, Ni, ElemCount) = Stn(Nj, Ni, ElemCount) + PlasticStrain(Nj)
                        Next Nj
                        StiffnessAssembler.MultiplyMatrixVector(ElasticMatrix, PlasticStrain, NoStress, NoStress, StressCorrection)
                    End If
                End If

                ' Numerical integration of the nodal forces
                If YieldFunction >= 0 Then
                    ' Nodal forces are BTMatrix times StressCorrection, scaled by DetXJ and the
                    ' Gauss weight. Types 1 and 2 take an extra factor 0.5, so DetXJ = 2 and
                    ' weight 1 give 2 for types 3 and 4 and 1 for types 1 and 2.
                    StiffnessAssembler.MultiplyMatrixVector(BTMatrix, StressCorrection, NoDofE, NoStress, BTSigma)
                    If SimulationState.ElementType = 3 Or SimulationState.ElementType = 4 Then
                        IntegrationWeight = DetXJ * WXC(Ni)
                    Else
                        IntegrationWeight = 0.5 * DetXJ * WXC(Ni)
                    End If
                    For Nj = 1 To NoDofE
                        VIntNodal(Nj) = VIntNodal(Nj) + BTSigma(Nj) * IntegrationWeight
                    Next Nj
                End If

                ' Under the same condition as the rebuilds above, the stored arrays Se and Ss for
                ' this point are overwritten with the rebuilt stresses and the strains.
                If ElemCountBar = 1 Or ElemCountBeam = ElemCountArch Then
                    ' These writes make the rebuilt stresses and total strains the stored state
                    ' read by the next call for this point.
                    Se(1, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Stresses(1)
                    Se(2, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Stresses(2)
                    Se(3, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Stresses(3)
                    Se(4, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Stresses(4)
                    Ss(1, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Strains(1)
                    Ss(2, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Strains(2)
                    Ss(3, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Strains(3)
                    Ss(4, ModelData.LocalElements(ElemCount).GlobalName, Ni) = Strains(4)
                End If

            Next Ni 'Ni loop for numerical integration

            ' Add the forces of the element to the global vector
            For Ni = 1 To NoDofE
                ' Element forces are scattered by equation number, and entries with zero equation
                ' numbers are dropped.
                If ElemConn(ElemCount, Ni) <> 0 Then
                    NodalForces(ElemConn(ElemCount, Ni)) = NodalForces(ElemConn(ElemCount, Ni)) + VIntNodal(Ni)
                End If
            Next Ni

            '--------------------------------------------------------------------------------------------------------------
            ' BOLTS WITHIN THE ELEMENT
            '--------------------------------------------------------------------------------------------------------------
            For Ni = 1 To UBound(BoltSegmentSolver.Segments, 1)
                If BoltSegmentSolver.Segments(Ni).Stage <= Stage Then
                    If BoltSegmentSolver.Segments(Ni).Behaviour = StringTable.Lookup(22986) And BoltSegmentSolver.Segments(Ni).PlaneElem = ModelData.LocalElements(ElemCount).GlobalName Then
                        ' The segment's axial force magnitude is compared with the yield strength
                        ' of its beam material.
                        If Abs(BeamForce(Ni, 1)) > ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(Ni).MaterialType).YieldStrength Then
                            If Not BoltSegmentSolver.Segments(Ni).Yielded Then
                                ' The yield-strength term is multiplied by 0.0, so the magnitude
                                ' is just the absolute force. Components are +|F|cosβ, +|F|sinβ at
                                ' one end and the negatives at the other; for β = 0 and F = −50
                                ' they are (50, 0, −50, 0).
                                LocalForces(1, 1) = Abs(Abs(BeamForce(Ni, 1)) - 0.0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(Ni).MaterialType).YieldStrength) * Cos(BoltSegmentSolver.Segments(Ni).Beta)
                                LocalForces(2, 1) = Abs(Abs(BeamForce(Ni, 1)) - 0.0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(Ni).MaterialType).YieldStrength) * Sin(BoltSegmentSolver.Segments(Ni).Beta)
                                LocalForces(3, 1) = -Abs(Abs(BeamForce(Ni, 1)) - 0.0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(Ni).MaterialType).YieldStrength) * Cos(BoltSegmentSolver.Segments(Ni).Beta)
                                LocalForces(4, 1) = -Abs(Abs(BeamForce(Ni, 1)) - 0.0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(Ni).MaterialType).YieldStrength) * Sin(BoltSegmentSolver.Segments(Ni).Beta)
                                ' BuildElementMatrices spreads the four end components over the
                                ' element dofs in BarForces, which is then added through the
                                ' element's equation numbers.
                                BuildElementMatrices(Ni, LocalForces, BarForces)
                                For Nj = 1 To NoDofE
                                    If ElemConn(ElemCount, Nj) <> 0 Then
                                        NodalForces(ElemConn(ElemCount, Nj)) = NodalForces(ElemConn(ElemCount, Nj)) + BarForces(Nj, 1)
                                    End If
                                Next Nj
                            End If
                            ' Yielded is set whether or not forces were applied this call, so
                            ' force is released only on the call where the segment first exceeds
                            ' yield. Dropping back below yield clears the flag and allows a later
                            ' release.
                            BoltSegmentSolver.Segments(Ni).Yielded = True
                        Else
                            BoltSegmentSolver.Segments(Ni).Yielded = False
                        End If
                    End If
                End If
            Next Ni

        Next ElemCount

        '------------------------------------------------------------------------------------------------------------------
        ' SHELL ELEMENTS
        '------------------------------------------------------------------------------------------------------------------
        ShellCount = 0
        ' Shells are scanned once after all plane elements, filtered by stage, behaviour label and
        ' model-type label.
        For Ni = 1 To UBound(ModelData.BoltElementTypes, 1)
            If ModelData.BoltElementTypes(Ni).Stage <= Stage Then
                If ModelData.BoltElementTypes(Ni).Behaviour = StringTable.Lookup(22986) And ModelData.BoltElementTypes(Ni).ModelType = StringTable.Lookup(22978) Then
                    ' ShellCount counts only shells that pass both filters. ArchForce rows follow
                    ' that count, not Ni, so the order of BoltElementTypes must match the row order
                    ' of ArchForce.
                    ShellCount = ShellCount + 1
                    ' The shell force magnitude is compared with the yield strength of the shell's
                    ' beam material.
                    If Abs(ArchForce(ShellCount, 1)) > ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(Ni).MaterialType).YieldStrength Then
                        If Not ModelData.BoltElementTypes(Ni).Yielded Then
                            ' A member with equal X ends is vertical and would divide by zero, so
                            ' it takes about plus or minus Pi/2 by the sign of the Y difference. Atan2
                            ' keeps the direction from the first end to the second, along which the
                            ' pairs below set the sign of the force.
                            If ModelData.BoltElementTypes(Ni).X(2) - ModelData.BoltElementTypes(Ni).X(1) <> 0 Then
                                Angle = Atan2(ModelData.BoltElementTypes(Ni).Y(2) - ModelData.BoltElementTypes(Ni).Y(1), ModelData.BoltElementTypes(Ni).X(2) - ModelData.BoltElementTypes(Ni).X(1))
                            Else
                                Angle = If(ModelData.BoltElementTypes(Ni).Y(2) - ModelData.BoltElementTypes(Ni).Y(1) < 0, -1.57079635, 1.57079635)
                            End If
                            ' Taking Abs twice equals taking it once; the four components put
                            ' equal and opposite forces of that magnitude at the two ends along
                            ' Angle.
                            LocalForces(1, 1) = Abs(Abs(ArchForce(ShellCount, 1))) * Cos(Angle)
                            LocalForces(2, 1) = Abs(Abs(ArchForce(ShellCount, 1))) * Sin(Angle)
                            LocalForces(3, 1) = -Abs(Abs(ArchForce(ShellCount, 1))) * Cos(Angle)
                            LocalForces(4, 1) = -Abs(Abs(ArchForce(ShellCount, 1))) * Sin(Angle)

                            ' Shell dof counts are twice the plane element's NoDofE, so 12, 24, 16
                            ' or 32 for types 1 to 4.
                            Select Case SimulationState.ElementType
                                Case 1
                                    ShellDof = 12
                                Case 2
                                    ShellDof = 24
                                Case 3
                                    ShellDof = 16
                                Case 4
                                    ShellDof = 32
                            End Select

                            ' BarForces is resized here, replacing the plane-element size; it is
                            ' sized again at the start of each call.
                            ReDim BarForces(ShellDof, 1)
                            ' AssembleElementMatrix spreads the four end components over the
                            ' shell's dofs for shell Ni.
                            AssembleElementMatrix(Ni, LocalForces, BarForces)
                            For Nj = 1 To ShellDof
                                ' Shell equation numbers come from SimulationState.Matrix row Ni, and zero
                                ' entries are skipped.
                                If SimulationState.Matrix(Ni, Nj) <> 0 Then
                                    NodalForces(SimulationState.Matrix(Ni, Nj)) = NodalForces(SimulationState.Matrix(Ni, Nj)) + BarForces(Nj, 1)
                                End If
                            Next Nj
                        End If
                        ModelData.BoltElementTypes(Ni).Yielded = True
                    Else
                        ModelData.BoltElementTypes(Ni).Yielded = False
                    End If
                End If
            End If
        Next Ni

        '------------------------------------------------------------------------------------------------------------------
        ' DAMPER ELEMENTS
        '------------------------------------------------------------------------------------------------------------------
        For Ni = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
            ' Dampers are filtered by stage and behaviour label only; Vi row Ni holds the force
            ' tested against yield.
            If ModelData.GeosyntheticElementTypes(Ni).Stage <= Stage Then
                If ModelData.GeosyntheticElementTypes(Ni).Behaviour = StringTable.Lookup(22986) Then
                    If Abs(Vi(Ni, 1)) > ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(Ni).MaterialType).YieldStrength Then
                        If Not ModelData.GeosyntheticElementTypes(Ni).Yielded Then
                            ' Angle runs from node 1 to node 2 of the damper, using the same
                            ' vertical-member rule as for shells.
                            If ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(2)).X - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(1)).X <> 0 Then
                                Angle = Atan2(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(1)).Y, ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(2)).X - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(1)).X)
                            Else
                                Angle = If(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(Ni).Nodes(1)).Y < 0, -1.57079635, 1.57079635)
                            End If
                            ' No element matrix is used here: the four end components are added
                            ' directly at the damper's equation numbers.
                            LocalForces(1, 1) = Abs(Vi(Ni, 1)) * Cos(Angle)
                            LocalForces(2, 1) = Abs(Vi(Ni, 1)) * Sin(Angle)
                            LocalForces(3, 1) = -Abs(Vi(Ni, 1)) * Cos(Angle)
                            LocalForces(4, 1) = -Abs(Vi(Ni, 1)) * Sin(Angle)
                            For Nj = 1 To 4
                                ' Dampers take their four equation numbers from SimulationState.Backup row
                                ' Ni, one for each LocalForces component.
                                If SimulationState.Backup(Ni, Nj) <> 0 Then
                                    NodalForces(SimulationState.Backup(Ni, Nj)) = NodalForces(SimulationState.Backup(Ni, Nj)) + LocalForces(Nj, 1)
                                End If
                            Next Nj
                        End If
                        ' As for bolts and shells, the flag limits the release to the first call
                        ' over yield and resets once the force drops to or below yield.
                        ModelData.GeosyntheticElementTypes(Ni).Yielded = True
                    Else
                        ModelData.GeosyntheticElementTypes(Ni).Yielded = False
                    End If
                End If
            End If
        Next Ni

    End Sub

    ''' <summary>
    ''' The result starts at |En(1)| and is replaced by any larger absolute value up to index m; for
    ''' En = (3, −7, 5) and m = 3, Ult is 7.
    ''' </summary>
    Public Sub FindMaxAbsValue(ByRef En() As Double, ByRef m As Integer, ByRef Ult As Double)

        '===================================================================================================
        'Description: This subroutine obtains the largest absolute value of the forces acting on a bar.
        '
        '   Input:
        '' m        -  number of values
        '' En(i)    -  normal forces acting on it.
        '   Output:
        '' Ult      -  largest absolute value
        '===================================================================================================
        'CALL List:
        '       No calls to other subroutines or functions
        '===================================================================================================

        Dim i As Integer
        '--------------------------------------------------------------------
        ' STRESSES-----------------------------------------------------------
        '    of the axial load
        Ult = Abs(En(1))
        ' When m is 1 or less the loop does not run and Ult is |En(1)|; En must still have an
        ' element at index 1.
        For i = 2 To m
            '        For each point of the normal force
            If Ult < Abs(En(i)) Then Ult = Abs(En(i))
        Next

    End Sub

End Module
