' Computes internal nodal forces of plane continuum elements from current displacements, with a
' plastic correction at each integration point, and adds them into residualForces through each
' element's dofMap row. Each point's strain comes from the B matrix minus stored plastic strain,
' and the resulting effective stress is tested against one of two string-selected yield criteria.
' On a final pass (calcMode 1 or iteration = lastIteration) the total stress is integrated and
' recorded instead of corrected. Plastic strains and the Yielded flags of bolt segments, bolt
' elements and geosynthetic elements persist between calls, so a member's force pair is added only
' on a call where it passes yield while flagged unyielded.
Imports System.Math

Partial Module ElementMath

    ''' <summary>
    ''' plasticStrains is indexed by the local element number elem, while stresses, strains and
    ''' porePressures are indexed by that element's GlobalName. boltForces and damperForces rows
    ''' follow their member's index, and shellForces rows follow a running count of qualifying bolt
    ''' elements. residualForces is added to, never cleared here, so the caller must zero it first.
    ''' </summary>
    Public Sub UpdateElementStates(ByRef stage As Integer, ByRef displacements() As Double, ByRef elementCount As Integer,
                                   ByRef dofMap(,) As Integer, ByRef calcMode As Integer, ByRef iteration As Integer,
                                   ByRef lastIteration As Integer, ByRef residualForces() As Double,
                                   ByRef plasticStrains(,,) As Double, ByRef reductionFactor As Double,
                                   ByRef stresses(,,) As Double, ByRef strains(,,) As Double, ByRef porePressures(,) As Double,
                                   ByRef boltForces(,) As Double, ByRef shellForces(,) As Double, ByRef damperForces(,) As Double)
        ' Counts only the bolt element types that pass the stage, behaviour and model-type tests,
        ' so it is the row of shellForces that belongs to the current one.
        Dim shellIndex As Short
        Dim angle As Double, yieldValue As Double, factor As Double, plasticFactor As Double, lodeAngle As Double
        Dim shellDofCount As Short
        Dim elementForces() As Double, nodalLoads(,) As Double, endForces(,) As Double
        Dim flowMatrix(4, 4) As Double, flowVector(4) As Double, strainIncrement(4) As Double, stressCorrection(4) As Double
        Dim coef1 As Double, coef2 As Double, coef3 As Double
        Dim m1(4, 4) As Double, m2(4, 4) As Double, m3(4, 4) As Double
        Dim row As Short, col As Short
        Dim meanStress As Double, devStress As Double
        Dim elemDispl() As Double, shapeDeriv(,) As Double, globalDeriv(,) As Double, bTimesSigma() As Double
        Dim elasticMatrix(4, 4) As Double, strain(4) As Double, stress(4) As Double
        Dim weights() As Double, coords(,) As Double, shapeValues() As Double
        Dim jacobian(2, 2) As Double, invJacobian(2, 2) As Double, detJ As Double
        Dim idx As Integer, elem As Integer
        Dim comp As Short, dofCount As Short, gaussCount As Short, nodeCount As Short
        ' Four stress and strain components per integration point, in a two-dimensional geometry
        ' (dims).
        Dim stressComp As Short = 4
        Dim dims As Short = 2
        Dim piValue As Double, tanPhi As Double, tanPsi As Double, phi As Double, psi As Double, sinPhi As Double, cohesion As Double
        Dim bMatrix(,) As Double, bTranspose(,) As Double, gaussPoints(,) As Double

        ' Two degrees of freedom per node, so dofCount is always twice nodeCount. Any other
        ' ElementType leaves both at zero, and no integration point is then processed.
        Select Case SimulationState.ElementType
            Case 1
                nodeCount = 3
                dofCount = 6
            Case 2
                nodeCount = 6
                dofCount = 12
            Case 3
                nodeCount = 4
                dofCount = 8
            Case 4
                nodeCount = 8
                dofCount = 16
        End Select

        ' All work arrays are used from index 1, so each is sized with its count as upper bound
        ' and index 0 stays unused.
        ReDim shapeValues(nodeCount)
        ReDim coords(nodeCount, 2)
        ReDim elemDispl(dofCount)
        ReDim shapeDeriv(2, nodeCount)
        ReDim globalDeriv(2, nodeCount)
        ReDim bTimesSigma(dofCount)
        ReDim elementForces(dofCount)
        ReDim nodalLoads(dofCount, 1)
        ' Four end-load components: x and y at one end, then x and y at the other. The array is
        ' reused for every yielded member below.
        ReDim endForces(4, 1)
        ReDim bMatrix(stressComp, dofCount)
        ReDim bTranspose(dofCount, stressComp)

        ' Types 1 and 2 take 1 and 3 points from SetQuadratureRule, types 3 and 4 take 4 points
        ' from GaussTables. gaussCount also fixes the second index range of plasticStrains,
        ' stresses, strains and porePressures.
        Select Case SimulationState.ElementType
            Case 1
                gaussCount = 1
                ReDim gaussPoints(gaussCount, 2)
                ReDim weights(gaussCount)
                FiniteElementKernels.SetQuadratureRule(gaussPoints, weights, gaussCount)
            Case 2
                gaussCount = 3
                ReDim gaussPoints(gaussCount, 2)
                ReDim weights(gaussCount)
                FiniteElementKernels.SetQuadratureRule(gaussPoints, weights, gaussCount)
            Case 3
                gaussCount = 4
                ReDim gaussPoints(gaussCount, 2)
                ReDim weights(gaussCount)
                GaussTables.FillGaussRule(gaussPoints, weights, gaussCount)
            Case 4
                gaussCount = 4
                ReDim gaussPoints(gaussCount, 2)
                ReDim weights(gaussCount)
                GaussTables.FillGaussRule(gaussPoints, weights, gaussCount)
        End Select

        For elem = 1 To elementCount
            ' elementForces is summed over the integration points, so it must start from zero for
            ' each element.
            FiniteElementKernels.ClearVector(elementForces, dofCount)
            ' Every degree–radian conversion uses this same value, so without reduction Atan
            ' undoes Tan and phi equals the stored angle, for example 30 in and 30 out.
            piValue = 3.1415926
            ' Material rows 7 and 8 hold the angles used for phi and psi, in degrees.
            tanPhi = Tan(SimulationState.MaterialProperties(7, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType) * piValue / 180)
            tanPsi = Tan(SimulationState.MaterialProperties(8, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType) * piValue / 180)
            ' WaterInfluence 1 or 3 reduces friction through its tangent. For example, 30° with
            ' reductionFactor 1.5 gives tan 0.577 / 1.5 = 0.385, so phi is about 21.1°.
            ' reductionFactor must be nonzero in these modes.
            If ResultBuffers.WaterInfluence = 1 Or ResultBuffers.WaterInfluence = 3 Then
                phi = Atan(tanPhi / reductionFactor) * 180 / piValue
                psi = Atan(tanPsi / reductionFactor) * 180 / piValue
            Else
                phi = Atan(tanPhi) * 180 / piValue
                psi = Atan(tanPsi) * 180 / piValue
            End If
            sinPhi = Sin(phi * piValue / 180)
            ' Step factor for the plastic strain increment, built from MaterialProperties rows 1 and 2 (the
            ' values passed to the elasticity matrix) and the reduced phi. Because it is computed
            ' after the reduction, it changes with reductionFactor.
            plasticFactor = 4 * (1 + SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType)) *
                (1 - 2 * SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType)) /
                (SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType) *
                (1 - 2 * SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType) + sinPhi ^ 2))
            ' WaterInfluence 1 or 2 divides cohesion by reductionFactor. So WaterInfluence 1 reduces both strength
            ' terms, 2 only cohesion, 3 only friction.
            If ResultBuffers.WaterInfluence = 1 Or ResultBuffers.WaterInfluence = 2 Then
                cohesion = SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType) / reductionFactor
            Else
                cohesion = SimulationState.MaterialProperties(6, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType)
            End If
            ' Rows 1 and 2 go in unreduced, so reductionFactor never changes elastic stiffness.
            FiniteElementKernels.BuildElasticityMatrixAxisymmetric(elasticMatrix,
                SimulationState.MaterialProperties(1, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType),
                SimulationState.MaterialProperties(2, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType))

            ' A zero dofMap entry marks a degree of freedom with no global equation. It reads as
            ' zero displacement here and is skipped when forces are scattered back.
            For idx = 1 To dofCount
                If dofMap(elem, idx) = 0 Then
                    elemDispl(idx) = 0
                Else
                    elemDispl(idx) = displacements(dofMap(elem, idx))
                End If
            Next

            For idx = 1 To nodeCount
                coords(idx, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).Nodes(idx)).x
                coords(idx, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).Nodes(idx)).Y
            Next

            For idx = 1 To gaussCount
                Select Case SimulationState.ElementType
                    Case 1
                        FiniteElementKernels.ComputeLinearShapeDerivatives(shapeDeriv, shapeValues, gaussPoints, idx)
                    Case 2
                        FiniteElementKernels.ComputeQuadraticShapeDerivatives(shapeDeriv, shapeValues, gaussPoints, idx)
                    Case 3
                        GaussTables.FillQuadShapeFunctions(shapeDeriv, shapeValues, gaussPoints, idx)
                    Case 4
                        FiniteElementKernels.ComputeSerendipityDerivatives(shapeDeriv, shapeValues, gaussPoints, idx)
                End Select
                ' Jacobian = local shape derivatives (2 × nodeCount) times node coordinates
                ' (nodeCount × 2). Its inverse maps the local derivatives to global ones, and detJ
                ' later scales the integration weight.
                FiniteElementKernels.MultiplyMatrices(shapeDeriv, coords, jacobian, dims, nodeCount, dims)
                FiniteElementKernels.InvertMatrix2x2(jacobian, invJacobian, detJ)
                FiniteElementKernels.MultiplyMatrices(invJacobian, shapeDeriv, globalDeriv, dims, dims, nodeCount)
                FiniteElementKernels.ZeroMatrixRange(bMatrix, stressComp, dofCount)
                ' bTranspose is kept so that forces can be formed as B transposed times a stress
                ' vector without transposing again at every use.
                FiniteElementKernels.TransposeStrainMatrix(bMatrix, globalDeriv, nodeCount)
                FiniteElementKernels.TransposeMatrixCopy(bTranspose, bMatrix, stressComp, dofCount)
                ' B times element displacements gives total strain. Subtracting the stored plastic
                ' strain leaves the elastic part that the elasticity matrix turns into stress.
                StiffnessAssembler.MultiplyMatrixVector(bMatrix, elemDispl, stressComp, dofCount, strain)
                For comp = 1 To stressComp
                    strain(comp) = strain(comp) - plasticStrains(comp, idx, elem)
                Next
                StiffnessAssembler.MultiplyMatrixVector(elasticMatrix, strain, stressComp, stressComp, stress)
                ' Pore pressure is taken off components 1, 2 and 4 only, so the yield checks see
                ' effective stress. Component 3 is never changed by pore pressure.
                stress(1) = stress(1) - porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                stress(2) = stress(2) - porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                stress(4) = stress(4) - porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                ComputeStressInvariants(stress, meanStress, devStress, lodeAngle)
                ' Label holds the material's failure-criteria string, and each Case compares it
                ' with a string from StringTable.
                SimulationState.Label = ModelData.StrengthMaterialTypes(ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType).FailureCriteria

                Select Case SimulationState.Label
                    Case StringTable.GetString(22672)
                        ' Yield is reached when devStress reaches Sqrt(3) times MaterialProperties row 5. Since
                        ' yieldValue >= 0 is required below, devStress is at least that value
                        ' before coef2 divides by it.
                        yieldValue = devStress - Sqrt(3) * SimulationState.MaterialProperties(5, ModelData.ElementTypes(ModelData.LocalElements(elem).GlobalName).MaterialType)
                        ' Final pass: pore pressure is added back and the whole total stress is
                        ' copied into stressCorrection, so the force integration below yields
                        ' B^T·σ for the full stress and plastic strain is not updated.
                        If calcMode = 1 Or iteration = lastIteration Then
                            stress(1) = stress(1) + porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                            stress(2) = stress(2) + porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                            stress(4) = stress(4) + porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                            FiniteElementKernels.CopyVectorRange(stress, stressCorrection, stressComp)
                        ElseIf yieldValue >= 0 Or (calcMode = 1 Or iteration = lastIteration) Then
                            coef1 = 0
                            ' For example, devStress = 30 gives coef2 = 0.05.
                            coef2 = 1.5 / devStress
                            coef3 = 0
                            BuildQuadShapeMatrices(stress, m1, m2, m3)
                            For row = 1 To stressComp
                                For col = 1 To stressComp
                                    flowMatrix(row, col) = yieldValue * (m1(row, col) * coef1 + m2(row, col) * coef2 + m3(row, col) * coef3)
                                Next
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(flowMatrix, stress, stressComp, stressComp, flowVector)
                            For comp = 1 To stressComp
                                strainIncrement(comp) = flowVector(comp) * plasticFactor
                                ' The accumulated plastic strain is subtracted from the total
                                ' strain at this point on the next call, so corrections build up
                                ' over the iterations.
                                plasticStrains(comp, idx, elem) = plasticStrains(comp, idx, elem) + strainIncrement(comp)
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(elasticMatrix, strainIncrement, stressComp, stressComp, stressCorrection)
                        End If

                    Case StringTable.GetString(22667)
                        ' yieldValue is formed from the reduced phi and cohesion together with the
                        ' three invariants, so strength reduction acts through this value.
                        RotateStressComponents(phi, cohesion, meanStress, devStress, lodeAngle, yieldValue)
                        If calcMode = 1 Or iteration = lastIteration Then
                            stress(1) = stress(1) + porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                            stress(2) = stress(2) + porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                            stress(4) = stress(4) + porePressures(ModelData.LocalElements(elem).GlobalName, idx)
                            FiniteElementKernels.CopyVectorRange(stress, stressCorrection, stressComp)
                        ElseIf yieldValue >= 0 Then
                            ' The flow coefficients take psi, while yieldValue was built with phi.
                            ComputeShearFactors(psi, devStress, lodeAngle, coef1, coef2, coef3)
                            BuildQuadShapeMatrices(stress, m1, m2, m3)
                            For row = 1 To stressComp
                                For col = 1 To stressComp
                                    flowMatrix(row, col) = yieldValue * (m1(row, col) * coef1 + m2(row, col) * coef2 + m3(row, col) * coef3)
                                Next
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(flowMatrix, stress, stressComp, stressComp, flowVector)
                            For comp = 1 To stressComp
                                strainIncrement(comp) = flowVector(comp) * plasticFactor
                                plasticStrains(comp, idx, elem) = plasticStrains(comp, idx, elem) + strainIncrement(comp)
                            Next
                            StiffnessAssembler.MultiplyMatrixVector(elasticMatrix, strainIncrement, stressComp, stressComp, stressCorrection)
                        End If
                End Select

                ' On a non-final pass a point below yield adds no force, because only corrections
                ' are integrated. On a final pass every point contributes its total stress.
                If yieldValue >= 0 Or (calcMode = 1 Or iteration = lastIteration) Then
                    StiffnessAssembler.MultiplyMatrixVector(bTranspose, stressCorrection, dofCount, stressComp, bTimesSigma)
                    ' Types 3 and 4 integrate with detJ times the weight, and types 1 and 2 with
                    ' half of that. For example, detJ 2 and weight 1 give factor 2 for a type 3
                    ' element and factor 1 for a type 1 element.
                    If SimulationState.ElementType = 3 Or SimulationState.ElementType = 4 Then
                        factor = detJ * weights(idx)
                    Else
                        factor = 0.5 * detJ * weights(idx)
                    End If
                    For comp = 1 To dofCount
                        elementForces(comp) = elementForces(comp) + bTimesSigma(comp) * factor
                    Next
                End If

                ' The recorded stress is total stress, since pore pressure was added back. The
                ' recorded strain is the elastic part, total minus plastic.
                If calcMode = 1 Or iteration = lastIteration Then
                    stresses(1, ModelData.LocalElements(elem).GlobalName, idx) = stress(1)
                    stresses(2, ModelData.LocalElements(elem).GlobalName, idx) = stress(2)
                    stresses(3, ModelData.LocalElements(elem).GlobalName, idx) = stress(3)
                    stresses(4, ModelData.LocalElements(elem).GlobalName, idx) = stress(4)
                    strains(1, ModelData.LocalElements(elem).GlobalName, idx) = strain(1)
                    strains(2, ModelData.LocalElements(elem).GlobalName, idx) = strain(2)
                    strains(3, ModelData.LocalElements(elem).GlobalName, idx) = strain(3)
                    strains(4, ModelData.LocalElements(elem).GlobalName, idx) = strain(4)
                End If
            Next

            ' The element's summed forces go to the global equations through the same dofMap row
            ' used to gather its displacements.
            For idx = 1 To dofCount
                If dofMap(elem, idx) <> 0 Then
                    residualForces(dofMap(elem, idx)) = residualForces(dofMap(elem, idx)) + elementForces(idx)
                End If
            Next

            ' Checks bolt segments active by this stage whose behaviour string matches and whose
            ' PlaneElem is this element. A segment above its yield strength adds an end-load pair
            ' only if it was unyielded, and the flag then follows whether the force is above
            ' yield.
            For idx = 1 To UBound(BoltSegmentSolver.Segments, 1)
                If BoltSegmentSolver.Segments(idx).Stage <= stage Then
                    If BoltSegmentSolver.Segments(idx).Behaviour = StringTable.GetString(23416) And BoltSegmentSolver.Segments(idx).PlaneElem = ModelData.LocalElements(elem).GlobalName Then
                        If Abs(boltForces(idx, 1)) > ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(idx).MaterialType).YieldStrength Then
                            If Not BoltSegmentSolver.Segments(idx).Yielded Then
                                ' The yield term is multiplied by zero, so the full axial
                                ' magnitude is used. For example, a force of −120 with yield 100
                                ' gives 120·cos(Beta) here.
                                endForces(1, 1) = Abs(Abs(boltForces(idx, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(idx).MaterialType).YieldStrength) * Cos(BoltSegmentSolver.Segments(idx).Beta)
                                endForces(2, 1) = Abs(Abs(boltForces(idx, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(idx).MaterialType).YieldStrength) * Sin(BoltSegmentSolver.Segments(idx).Beta)
                                endForces(3, 1) = -Abs(Abs(boltForces(idx, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(idx).MaterialType).YieldStrength) * Cos(BoltSegmentSolver.Segments(idx).Beta)
                                endForces(4, 1) = -Abs(Abs(boltForces(idx, 1)) - 0 * ModelData.BeamMaterialTypes(BoltSegmentSolver.Segments(idx).MaterialType).YieldStrength) * Sin(BoltSegmentSolver.Segments(idx).Beta)
                                ' nodalLoads still has the dofCount size from its first ReDim
                                ' here, because the bolt-element loop resizes it only after all
                                ' elements are done.
                                BuildElementMatrices(idx, endForces, nodalLoads)
                                For comp = 1 To dofCount
                                    If dofMap(elem, comp) <> 0 Then
                                        residualForces(dofMap(elem, comp)) = residualForces(dofMap(elem, comp)) + nodalLoads(comp, 1)
                                    End If
                                Next
                            End If
                            BoltSegmentSolver.Segments(idx).Yielded = True
                        Else
                            BoltSegmentSolver.Segments(idx).Yielded = False
                        End If
                    End If
                End If
            Next
        Next

        ' The counter restarts on each call, so shellForces rows are matched in the order of the
        ' qualifying bolt element types.
        shellIndex = 0
        For idx = 1 To UBound(ModelData.BoltElementTypes, 1)
            If ModelData.BoltElementTypes(idx).Stage <= stage Then
                If ModelData.BoltElementTypes(idx).Behaviour = StringTable.GetString(23416) And ModelData.BoltElementTypes(idx).ModelType = StringTable.GetString(23408) Then
                    shellIndex = shellIndex + 1
                    If Abs(shellForces(shellIndex, 1)) > ModelData.BeamMaterialTypes(ModelData.BoltElementTypes(idx).MaterialType).YieldStrength Then
                        If Not ModelData.BoltElementTypes(idx).Yielded Then
                            ' A zero x difference would divide by zero. Vertical members take
                            ' about plus or minus pi/2 instead, by the sign of the y difference.
                            If ModelData.BoltElementTypes(idx).x(2) - ModelData.BoltElementTypes(idx).x(1) <> 0 Then
                                ' Atan2 keeps the angle in the quadrant of the direction from the
                                ' first end to the second. The two ends get equal and opposite
                                ' loads from the force magnitude along that direction.
                                angle = Atan2(ModelData.BoltElementTypes(idx).Y(2) - ModelData.BoltElementTypes(idx).Y(1), ModelData.BoltElementTypes(idx).x(2) - ModelData.BoltElementTypes(idx).x(1))
                            Else
                                ' For example, if the second end lies 2 below the first, angle is
                                ' about −π/2. endForces then becomes about (0, −F, 0, F).
                                angle = If(ModelData.BoltElementTypes(idx).Y(2) - ModelData.BoltElementTypes(idx).Y(1) < 0, -1.57079635, 1.57079635)
                            End If
                            endForces(1, 1) = Abs(Abs(shellForces(shellIndex, 1))) * Cos(angle)
                            endForces(2, 1) = Abs(Abs(shellForces(shellIndex, 1))) * Sin(angle)
                            endForces(3, 1) = -Abs(Abs(shellForces(shellIndex, 1))) * Cos(angle)
                            endForces(4, 1) = -Abs(Abs(shellForces(shellIndex, 1))) * Sin(angle)
                            ' In each case this is twice the element's dofCount, for example 6 →
                            ' 12 for type 1. The force pair is spread over that many entries.
                            Select Case SimulationState.ElementType
                                Case 1
                                    shellDofCount = 12
                                Case 2
                                    shellDofCount = 24
                                Case 3
                                    shellDofCount = 16
                                Case 4
                                    shellDofCount = 32
                            End Select
                            ' The ReDim gives a zeroed array of the new size for each yielded
                            ' member before the matrix fills it.
                            ReDim nodalLoads(shellDofCount, 1)
                            AssembleElementMatrix(idx, endForces, nodalLoads)
                            For comp = 1 To shellDofCount
                                ' Equations come from SimulationState.Matrix row idx, the bolt
                                ' type's own index, not from the element dofMap. A zero entry is
                                ' skipped.
                                If SimulationState.Matrix(idx, comp) <> 0 Then
                                    residualForces(SimulationState.Matrix(idx, comp)) = residualForces(SimulationState.Matrix(idx, comp)) + nodalLoads(comp, 1)
                                End If
                            Next
                        End If
                        ModelData.BoltElementTypes(idx).Yielded = True
                    Else
                        ModelData.BoltElementTypes(idx).Yielded = False
                    End If
                End If
            End If
        Next

        ' Geosynthetic members follow the same yield and flag rules. Their direction comes from
        ' their two nodes, and the four end loads go straight to the equations in
        ' SimulationState.Backup row idx, with zero entries skipped and no element matrix.
        For idx = 1 To UBound(ModelData.GeosyntheticElementTypes, 1)
            If ModelData.GeosyntheticElementTypes(idx).Stage <= stage Then
                If ModelData.GeosyntheticElementTypes(idx).Behaviour = StringTable.GetString(23416) Then
                    If Abs(damperForces(idx, 1)) > ModelData.BeamMaterialTypes(ModelData.GeosyntheticElementTypes(idx).MaterialType).YieldStrength Then
                        If Not ModelData.GeosyntheticElementTypes(idx).Yielded Then
                            If ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(2)).x - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(1)).x <> 0 Then
                                angle = Atan2(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(1)).Y,
                                              ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(2)).x - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(1)).x)
                            Else
                                angle = If(ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(2)).Y - ModelData.NodeTypes(ModelData.GeosyntheticElementTypes(idx).Nodes(1)).Y < 0, -1.57079635, 1.57079635)
                            End If
                            endForces(1, 1) = Abs(damperForces(idx, 1)) * Cos(angle)
                            endForces(2, 1) = Abs(damperForces(idx, 1)) * Sin(angle)
                            endForces(3, 1) = -Abs(damperForces(idx, 1)) * Cos(angle)
                            endForces(4, 1) = -Abs(damperForces(idx, 1)) * Sin(angle)
                            For comp = 1 To 4
                                If SimulationState.Backup(idx, comp) <> 0 Then
                                    residualForces(SimulationState.Backup(idx, comp)) = residualForces(SimulationState.Backup(idx, comp)) + endForces(comp, 1)
                                End If
                            Next
                        End If
                        ModelData.GeosyntheticElementTypes(idx).Yielded = True
                    Else
                        ModelData.GeosyntheticElementTypes(idx).Yielded = False
                    End If
                End If
            End If
        Next
    End Sub

End Module
