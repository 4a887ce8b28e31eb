' Maps the two ends of a bolt element onto the nodes of the plane elements that contain them. For
' each end, it reads the end point from ModelData.BoltElementTypes and the node coordinates of its
' host element through ModelData.ElementTypes and ModelData.NodeTypes. It then solves the
' element's coordinate mapping backwards to get the natural coordinates of that point, and
' evaluates the element's shape functions there. The shape values are scattered into a 4-row
' matrix whose columns cover the x and y degrees of freedom of both host elements. That matrix is
' transposed and combined with Bloc through BoltSegmentSolver to fill Dt. Both host elements are
' read with the node count set by SimulationState.ElementType, so both must be of that type.
Partial Friend Module ElementMath
	''' <summary>
	''' Builds a four-row interpolation matrix for one bolt element. Rows 1 and 2 give the x and y
	''' of end 1 from the nodes of PlaneElement(1), and rows 3 and 4 give end 2 from
	''' PlaneElement(2). SimulationState.ElementType picks the plane element shape: 1 is a three-node
	''' triangle, 2 a six-node triangle, 3 a four-node quad and 4 an eight-node quad. Any other
	''' value leaves Dt untouched.
	''' </summary>
	Public Sub AssembleElementMatrix(ByRef pElemento As Integer, ByRef Bloc As Double(,), ByRef Dt As Double(,))
		' Node coordinates of the two host elements: the first index is the node number within the
		' element, and the second is 1 for PlaneElement(1) (end 1) or 2 for PlaneElement(2) (end
		' 2).
		Dim XLocSupporto(,), YLocSupporto(,) As Double
		' ksi and eta are the natural coordinates of end 1 inside PlaneElement(1); ksi2 and eta2
		' are those of end 2 inside PlaneElement(2).
		Dim ksi, eta, ksi2, eta2 As Double
		Dim Jacob(,), JacobInv(,) As Double
		' CShort narrows the ByRef index, so a value outside the Short range raises an
		' OverflowException before any model data is read.
		Dim elemento As Short = CShort(pElemento)
		Dim i, j As Short
		' End 1 of the bolt is (x, y) and end 2 is (xi, yi). These must be in the same frame as
		' the node coordinates, because they are fed straight into the inverse mapping of the host
		' elements.
		Dim x As Double = ModelData.BoltElementTypes(elemento).x(1)
		Dim y As Double = ModelData.BoltElementTypes(elemento).Y(1)
		Dim xi As Double = ModelData.BoltElementTypes(elemento).x(2)
		Dim yi As Double = ModelData.BoltElementTypes(elemento).Y(2)
		' Row 1 holds the shape-function values for end 1 and row 2 those for end 2, with one
		' column per element node. Only indices from 1 are written.
		Dim ASsupporto(,) As Double
		' Each case sizes its arrays for the node count of the chosen element type. Under Option
		' Strict Off or On, a type number not listed matches no case and returns with no arrays
		' built.
		Select Case SimulationState.ElementType
			Case 1 '5,13
				' Four rows by 2 x 2 x 3 = 12 columns. Columns 1 to 6 belong to the three nodes of
				' PlaneElement(1) and columns 7 to 12 to those of PlaneElement(2). Node k uses
				' column 2k-1 for x and 2k for y. ReDim gives bounds 0 to 4 and 0 to 12, and row
				' and column 0 stay zero.
				ReDim Jacob(4, 12), JacobInv(12, 4)
				' Clears every entry from index 1, so that only the shape-function slots written
				' below are nonzero.
				For i = 1 To 4
					For j = 1 To 12
						Jacob(i, j) = 0
					Next
				Next
				ReDim ASsupporto(2, 3)
				ReDim XLocSupporto(3, 2), YLocSupporto(3, 2)
				' Copies the three corner coordinates of each host element. The node number is
				' looked up through the element's Nodes list and then the node table.
				XLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).x
				YLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).Y
				XLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).x
				YLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).Y
				XLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).x
				YLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).Y
				XLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).x
				YLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).Y
				XLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).x
				YLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).Y
				XLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).x
				YLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).Y

				' Closed-form area coordinate of node 1 by Cramer's rule: the signed area of the
				' sub-triangle (point, node 2, node 3) over the whole triangle's signed area. For
				' nodes (0,0), (1,0), (0,1) and the point (0.2, 0.3), the numerator is -0.5 and
				' the denominator is -1, so ksi = 0.5. Three collinear nodes make the denominator
				' zero.
				ksi = (-YLocSupporto(2, 1) * x + XLocSupporto(3, 1) * YLocSupporto(2, 1) + YLocSupporto(3, 1) * x + XLocSupporto(2, 1) * y - XLocSupporto(2, 1) * YLocSupporto(3, 1) - XLocSupporto(3, 1) * y) / (-XLocSupporto(1, 1) * YLocSupporto(2, 1) + XLocSupporto(1, 1) * YLocSupporto(3, 1) + XLocSupporto(3, 1) * YLocSupporto(2, 1) + XLocSupporto(2, 1) * YLocSupporto(1, 1) - XLocSupporto(2, 1) * YLocSupporto(3, 1) - XLocSupporto(3, 1) * YLocSupporto(1, 1))
				' The same construction for node 2 with the same denominator. In the example, the
				' numerator is -0.2, so eta = 0.2.
				eta = (YLocSupporto(1, 1) * x - XLocSupporto(3, 1) * YLocSupporto(1, 1) - YLocSupporto(3, 1) * x - XLocSupporto(1, 1) * y + XLocSupporto(1, 1) * YLocSupporto(3, 1) + XLocSupporto(3, 1) * y) / (-XLocSupporto(1, 1) * YLocSupporto(2, 1) + XLocSupporto(1, 1) * YLocSupporto(3, 1) + XLocSupporto(3, 1) * YLocSupporto(2, 1) + XLocSupporto(2, 1) * YLocSupporto(1, 1) - XLocSupporto(2, 1) * YLocSupporto(3, 1) - XLocSupporto(3, 1) * YLocSupporto(1, 1))
				ASsupporto(1, 1) = ksi
				ASsupporto(1, 2) = eta
				' The node 3 weight completes the set, so the three values sum to 1. In the
				' example, this gives 0.3. A point outside the triangle gives at least one
				' negative value.
				ASsupporto(1, 3) = 1 - ksi - eta
				' Row 1 interpolates x, so it fills only the odd (x) columns of the three
				' PlaneElement(1) nodes.
				Jacob(1, 1) = ASsupporto(1, 1)
				Jacob(1, 3) = ASsupporto(1, 2)
				Jacob(1, 5) = ASsupporto(1, 3)

				' Row 2 interpolates y from the even columns with the same weights.
				Jacob(2, 2) = ASsupporto(1, 1)
				Jacob(2, 4) = ASsupporto(1, 2)
				Jacob(2, 6) = ASsupporto(1, 3)

				' Repeats the area-coordinate formulas for end 2 using the second column of the
				' coordinate tables, that is, the nodes of PlaneElement(2).
				ksi2 = (-YLocSupporto(2, 2) * xi + XLocSupporto(3, 2) * YLocSupporto(2, 2) + YLocSupporto(3, 2) * xi + XLocSupporto(2, 2) * yi - XLocSupporto(2, 2) * YLocSupporto(3, 2) - XLocSupporto(3, 2) * yi) / (-XLocSupporto(1, 2) * YLocSupporto(2, 2) + XLocSupporto(1, 2) * YLocSupporto(3, 2) + XLocSupporto(3, 2) * YLocSupporto(2, 2) + XLocSupporto(2, 2) * YLocSupporto(1, 2) - XLocSupporto(2, 2) * YLocSupporto(3, 2) - XLocSupporto(3, 2) * YLocSupporto(1, 2))
				eta2 = (YLocSupporto(1, 2) * xi - XLocSupporto(3, 2) * YLocSupporto(1, 2) - YLocSupporto(3, 2) * xi - XLocSupporto(1, 2) * yi + XLocSupporto(1, 2) * YLocSupporto(3, 2) + XLocSupporto(3, 2) * yi) / (-XLocSupporto(1, 2) * YLocSupporto(2, 2) + XLocSupporto(1, 2) * YLocSupporto(3, 2) + XLocSupporto(3, 2) * YLocSupporto(2, 2) + XLocSupporto(2, 2) * YLocSupporto(1, 2) - XLocSupporto(2, 2) * YLocSupporto(3, 2) - XLocSupporto(3, 2) * YLocSupporto(1, 2))
				ASsupporto(2, 1) = ksi2
				ASsupporto(2, 2) = eta2
				ASsupporto(2, 3) = 1 - ksi2 - eta2

				' End 2 columns are shifted by 6, the width of one three-node element, so they
				' never overlap end 1's columns.
				Jacob(3, 7) = ASsupporto(2, 1)
				Jacob(3, 9) = ASsupporto(2, 2)
				Jacob(3, 11) = ASsupporto(2, 3)

				Jacob(4, 8) = ASsupporto(2, 1)
				Jacob(4, 10) = ASsupporto(2, 2)
				Jacob(4, 12) = ASsupporto(2, 3)


				' The 4 x 12 matrix is transposed into the 12 x 4 JacobInv, which is then passed
				' with Bloc and the sizes 12, 4 and 1 to fill Dt.
				BoltSegmentSolver.TransposeCopy(Jacob, JacobInv, 4, 12)
				BoltSegmentSolver.MultiplyAccumulate(JacobInv, Bloc, 12, 4, 1, Dt)
			Case 2 '5,25

				' Six nodes per element give 2 x 2 x 6 = 24 columns: 1 to 12 for PlaneElement(1)
				' and 13 to 24 for PlaneElement(2).
				ReDim Jacob(4, 24), JacobInv(24, 4)
				For i = 1 To 4
					For j = 1 To 24
						Jacob(i, j) = 0
					Next
				Next
				ReDim ASsupporto(2, 6)
				' Only nodes 1 to 3 are read, so the point is located with the straight-sided
				' linear mapping. Midside node positions do not affect ksi and eta.
				ReDim XLocSupporto(3, 2), YLocSupporto(3, 2)
				XLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).x
				YLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).Y
				XLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).x
				YLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).Y
				XLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).x
				YLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).Y
				XLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).x
				YLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).Y
				XLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).x
				YLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).Y
				XLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).x
				YLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).Y

				ksi = (-YLocSupporto(2, 1) * x + XLocSupporto(3, 1) * YLocSupporto(2, 1) + YLocSupporto(3, 1) * x + XLocSupporto(2, 1) * y - XLocSupporto(2, 1) * YLocSupporto(3, 1) - XLocSupporto(3, 1) * y) / (-XLocSupporto(1, 1) * YLocSupporto(2, 1) + XLocSupporto(1, 1) * YLocSupporto(3, 1) + XLocSupporto(3, 1) * YLocSupporto(2, 1) + XLocSupporto(2, 1) * YLocSupporto(1, 1) - XLocSupporto(2, 1) * YLocSupporto(3, 1) - XLocSupporto(3, 1) * YLocSupporto(1, 1))
				eta = (YLocSupporto(1, 1) * x - XLocSupporto(3, 1) * YLocSupporto(1, 1) - YLocSupporto(3, 1) * x - XLocSupporto(1, 1) * y + XLocSupporto(1, 1) * YLocSupporto(3, 1) + XLocSupporto(3, 1) * y) / (-XLocSupporto(1, 1) * YLocSupporto(2, 1) + XLocSupporto(1, 1) * YLocSupporto(3, 1) + XLocSupporto(3, 1) * YLocSupporto(2, 1) + XLocSupporto(2, 1) * YLocSupporto(1, 1) - XLocSupporto(2, 1) * YLocSupporto(3, 1) - XLocSupporto(3, 1) * YLocSupporto(1, 1))
				' Quadratic corner functions built from the area coordinates. At ksi 0.5, eta 0.2
				' and a third coordinate of 0.3, corners 1 to 3 give 0, -0.12 and -0.12.
				ASsupporto(1, 1) = ksi * (2 * ksi - 1)
				ASsupporto(1, 2) = eta * (2 * eta - 1)
				ASsupporto(1, 3) = (1 - ksi - eta) * (2 * (1 - ksi - eta) - 1)
				' Midside functions, each equal to 1 halfway between two corners. In the example,
				' they give 0.4, 0.24 and 0.6, and the six values sum to 1.
				ASsupporto(1, 4) = 4 * ksi * eta
				ASsupporto(1, 5) = 4 * eta * (1 - ksi - eta)
				ASsupporto(1, 6) = 4 * (1 - ksi - eta) * ksi
				' The six weights go to the x columns 1, 3, ..., 11 in row 1 and to the matching y
				' columns in row 2.
				Jacob(1, 1) = ASsupporto(1, 1)
				Jacob(1, 3) = ASsupporto(1, 2)
				Jacob(1, 5) = ASsupporto(1, 3)
				Jacob(1, 7) = ASsupporto(1, 4)
				Jacob(1, 9) = ASsupporto(1, 5)
				Jacob(1, 11) = ASsupporto(1, 6)
				Jacob(2, 2) = ASsupporto(1, 1)
				Jacob(2, 4) = ASsupporto(1, 2)
				Jacob(2, 6) = ASsupporto(1, 3)
				Jacob(2, 8) = ASsupporto(1, 4)
				Jacob(2, 10) = ASsupporto(1, 5)
				Jacob(2, 12) = ASsupporto(1, 6)

				ksi2 = (-YLocSupporto(2, 2) * xi + XLocSupporto(3, 2) * YLocSupporto(2, 2) + YLocSupporto(3, 2) * xi + XLocSupporto(2, 2) * yi - XLocSupporto(2, 2) * YLocSupporto(3, 2) - XLocSupporto(3, 2) * yi) / (-XLocSupporto(1, 2) * YLocSupporto(2, 2) + XLocSupporto(1, 2) * YLocSupporto(3, 2) + XLocSupporto(3, 2) * YLocSupporto(2, 2) + XLocSupporto(2, 2) * YLocSupporto(1, 2) - XLocSupporto(2, 2) * YLocSupporto(3, 2) - XLocSupporto(3, 2) * YLocSupporto(1, 2))
				eta2 = (YLocSupporto(1, 2) * xi - XLocSupporto(3, 2) * YLocSupporto(1, 2) - YLocSupporto(3, 2) * xi - XLocSupporto(1, 2) * yi + XLocSupporto(1, 2) * YLocSupporto(3, 2) + XLocSupporto(3, 2) * yi) / (-XLocSupporto(1, 2) * YLocSupporto(2, 2) + XLocSupporto(1, 2) * YLocSupporto(3, 2) + XLocSupporto(3, 2) * YLocSupporto(2, 2) + XLocSupporto(2, 2) * YLocSupporto(1, 2) - XLocSupporto(2, 2) * YLocSupporto(3, 2) - XLocSupporto(3, 2) * YLocSupporto(1, 2))
				ASsupporto(2, 1) = ksi2 * (2 * ksi2 - 1)
				ASsupporto(2, 2) = eta2 * (2 * eta2 - 1)
				ASsupporto(2, 3) = (1 - ksi2 - eta2) * (2 * (1 - ksi2 - eta2) - 1)
				ASsupporto(2, 4) = 4 * ksi2 * eta2
				ASsupporto(2, 5) = 4 * eta2 * (1 - ksi2 - eta2)
				ASsupporto(2, 6) = 4 * (1 - ksi2 - eta2) * ksi2
				' End 2 columns start at 13, after the 12 columns of PlaneElement(1).
				Jacob(3, 13) = ASsupporto(2, 1)
				Jacob(3, 15) = ASsupporto(2, 2)
				Jacob(3, 17) = ASsupporto(2, 3)
				Jacob(3, 19) = ASsupporto(2, 4)
				Jacob(3, 21) = ASsupporto(2, 5)
				Jacob(3, 23) = ASsupporto(2, 6)
				Jacob(4, 14) = ASsupporto(2, 1)
				Jacob(4, 16) = ASsupporto(2, 2)
				Jacob(4, 18) = ASsupporto(2, 3)
				Jacob(4, 20) = ASsupporto(2, 4)
				Jacob(4, 22) = ASsupporto(2, 5)
				Jacob(4, 24) = ASsupporto(2, 6)


				' Transposes to 24 x 4 and combines with Bloc using the sizes 24, 4 and 1.
				BoltSegmentSolver.TransposeCopy(Jacob, JacobInv, 4, 24)
				BoltSegmentSolver.MultiplyAccumulate(JacobInv, Bloc, 24, 4, 1, Dt)
			Case 3 '5,17
				' Four nodes per element give 16 columns: 1 to 8 for PlaneElement(1) and 9 to 16
				' for PlaneElement(2).
				ReDim Jacob(4, 16), JacobInv(16, 4)
				For i = 1 To 4
					For j = 1 To 16
						Jacob(i, j) = 0
					Next
				Next
				' Quad tables have four node rows per host element.
				ReDim ASsupporto(2, 4), XLocSupporto(4, 2), YLocSupporto(4, 2)
				XLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).x
				YLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).Y
				XLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).x
				YLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).Y
				XLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).x
				YLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).Y
				XLocSupporto(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(4)).x
				YLocSupporto(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(4)).Y
				XLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).x
				YLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).Y
				XLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).x
				YLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).Y
				XLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).x
				YLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).Y
				XLocSupporto(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(4)).x
				YLocSupporto(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(4)).Y

				' These helpers are declared inside this Case block, so Case 4 declares its own.
				' They are reused for end 2 after end 1 is finished.
				Dim c1, c2, c3, c4, d1, d2, d3, d4, a2, b1, b2, eta1a, eta2a As Double

				' Expanding the bilinear map gives 4x = c1 + c2*eta + c3*ksi + c4*ksi*eta for node
				' order (-1,-1), (1,-1), (1,1), (-1,1). c1 to c4 are these four coefficients.
				c1 = XLocSupporto(1, 1) + XLocSupporto(2, 1) + XLocSupporto(3, 1) + XLocSupporto(4, 1)
				c2 = -XLocSupporto(1, 1) - XLocSupporto(2, 1) + XLocSupporto(3, 1) + XLocSupporto(4, 1)
				c3 = -XLocSupporto(1, 1) + XLocSupporto(2, 1) + XLocSupporto(3, 1) - XLocSupporto(4, 1)
				c4 = XLocSupporto(1, 1) - XLocSupporto(2, 1) + XLocSupporto(3, 1) - XLocSupporto(4, 1)
				' The same coefficients for y: 4y = d1 + d2*eta + d3*ksi + d4*ksi*eta.
				d1 = YLocSupporto(1, 1) + YLocSupporto(2, 1) + YLocSupporto(3, 1) + YLocSupporto(4, 1)
				d2 = -YLocSupporto(1, 1) - YLocSupporto(2, 1) + YLocSupporto(3, 1) + YLocSupporto(4, 1)
				d3 = -YLocSupporto(1, 1) + YLocSupporto(2, 1) + YLocSupporto(3, 1) - YLocSupporto(4, 1)
				d4 = YLocSupporto(1, 1) - YLocSupporto(2, 1) + YLocSupporto(3, 1) - YLocSupporto(4, 1)

				' Solving the x equation for ksi and substituting it into the y equation gives
				' a2*eta^2 + b1*eta + b2 = 0. a2 vanishes when the x and y twist terms are
				' proportional, as in a parallelogram.
				a2 = c4 * d2 - d4 * c2
				b1 = d1 * c4 + c3 * d2 - c2 * d3 + 4 * x * d4 - c1 * d4 - 4 * y * c4
				b2 = d1 * c3 + 4 * d3 * x - d3 * c1 - 4 * y * c3
				' Above the 1e-10 threshold, the quadratic formula gives both roots. A negative
				' discriminant makes Math.Sqrt return NaN.
				If Math.Abs(a2) >= 10 ^ (-10) Then
					eta1a = (-b1 + Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					eta2a = (-b1 - Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					Dim test As Integer
					' The + root is kept whenever it lies in [-1, 1]; otherwise the - root is used
					' as it is, without its own range check.
					If (eta1a >= -1 And eta1a <= 1) = True Then
						test = 0
					Else
						test = 1
					End If
					If test = 0 Then
						eta = eta1a
					Else
						eta = eta2a
					End If
				Else
					' A near-zero a2 leaves a linear equation. For the square (0,0), (2,0), (2,2),
					' (0,2) and the point (1.5, 0.5), the values are c1 = 4, c3 = 4, d1 = 4 and d2
					' = 4, and the others are 0. This gives b1 = 16, b2 = 8 and eta = -0.5.
					If Math.Abs(a2) < 10 ^ (-10) Then
						eta = -b2 / b1
					End If
				End If

				' Back-substitutes eta into the x equation. In the square example, ksi = (6 - 4) /
				' 4 = 0.5, matching x = 1 + ksi.
				ksi = (4 * x - (c1 + eta * c2)) / (c3 + eta * c4)
				' Bilinear corner functions. At ksi 0.5 and eta -0.5, they give 0.1875, 0.5625,
				' 0.1875 and 0.0625, which sum to 1.
				ASsupporto(1, 1) = 0.25 * (1 - ksi) * (1 - eta)
				ASsupporto(1, 2) = 0.25 * (1 + ksi) * (1 - eta)
				ASsupporto(1, 3) = 0.25 * (1 + ksi) * (1 + eta)
				ASsupporto(1, 4) = 0.25 * (1 - ksi) * (1 + eta)
				' Row 1 takes the four weights in x columns 1, 3, 5 and 7, and row 2 takes them in
				' y columns 2, 4, 6 and 8.
				Jacob(1, 1) = ASsupporto(1, 1)
				Jacob(1, 3) = ASsupporto(1, 2)
				Jacob(1, 5) = ASsupporto(1, 3)
				Jacob(1, 7) = ASsupporto(1, 4)

				Jacob(2, 2) = ASsupporto(1, 1)
				Jacob(2, 4) = ASsupporto(1, 2)
				Jacob(2, 6) = ASsupporto(1, 3)
				Jacob(2, 8) = ASsupporto(1, 4)

				' Recomputes the coefficients from PlaneElement(2)'s corners, overwriting the
				' values used for end 1.
				c1 = XLocSupporto(1, 2) + XLocSupporto(2, 2) + XLocSupporto(3, 2) + XLocSupporto(4, 2)
				c2 = -XLocSupporto(1, 2) - XLocSupporto(2, 2) + XLocSupporto(3, 2) + XLocSupporto(4, 2)
				c3 = -XLocSupporto(1, 2) + XLocSupporto(2, 2) + XLocSupporto(3, 2) - XLocSupporto(4, 2)
				c4 = XLocSupporto(1, 2) - XLocSupporto(2, 2) + XLocSupporto(3, 2) - XLocSupporto(4, 2)
				d1 = YLocSupporto(1, 2) + YLocSupporto(2, 2) + YLocSupporto(3, 2) + YLocSupporto(4, 2)
				d2 = -YLocSupporto(1, 2) - YLocSupporto(2, 2) + YLocSupporto(3, 2) + YLocSupporto(4, 2)
				d3 = -YLocSupporto(1, 2) + YLocSupporto(2, 2) + YLocSupporto(3, 2) - YLocSupporto(4, 2)
				d4 = YLocSupporto(1, 2) - YLocSupporto(2, 2) + YLocSupporto(3, 2) - YLocSupporto(4, 2)

				' The same quadratic with end 2's point (xi, yi).
				a2 = c4 * d2 - d4 * c2
				b1 = d1 * c4 + c3 * d2 - c2 * d3 + 4 * xi * d4 - c1 * d4 - 4 * yi * c4
				b2 = d1 * c3 + 4 * d3 * xi - d3 * c1 - 4 * yi * c3
				' The same root choice as for end 1, stored in eta2.
				If Math.Abs(a2) >= 10 ^ (-10) Then
					eta1a = (-b1 + Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					eta2a = (-b1 - Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					Dim test As Integer
					If (eta1a >= -1 And eta1a <= 1) = True Then
						test = 0
					Else
						test = 1
					End If
					If test = 0 Then
						eta2 = eta1a
					Else
						eta2 = eta2a
					End If
				Else
					If Math.Abs(a2) < 10 ^ (-10) Then
						eta2 = -b2 / b1
					End If
				End If

				' Back-substitution for end 2.
				ksi2 = (4 * xi - (c1 + eta2 * c2)) / (c3 + eta2 * c4)
				ASsupporto(2, 1) = 0.25 * (1 - ksi2) * (1 - eta2)
				ASsupporto(2, 2) = 0.25 * (1 + ksi2) * (1 - eta2)
				ASsupporto(2, 3) = 0.25 * (1 + ksi2) * (1 + eta2)
				ASsupporto(2, 4) = 0.25 * (1 - ksi2) * (1 + eta2)
				' End 2 columns start at 9, after the 8 columns of PlaneElement(1).
				Jacob(3, 9) = ASsupporto(2, 1)
				Jacob(3, 11) = ASsupporto(2, 2)
				Jacob(3, 13) = ASsupporto(2, 3)
				Jacob(3, 15) = ASsupporto(2, 4)
				Jacob(4, 10) = ASsupporto(2, 1)
				Jacob(4, 12) = ASsupporto(2, 2)
				Jacob(4, 14) = ASsupporto(2, 3)
				Jacob(4, 16) = ASsupporto(2, 4)

				' Transposes to 16 x 4 and combines with Bloc using the sizes 16, 4 and 1.
				BoltSegmentSolver.TransposeCopy(Jacob, JacobInv, 4, 16)
				BoltSegmentSolver.MultiplyAccumulate(JacobInv, Bloc, 16, 4, 1, Dt)
			Case 4 '5,33
				' Eight nodes per element give 32 columns: 1 to 16 for PlaneElement(1) and 17 to
				' 32 for PlaneElement(2).
				ReDim Jacob(4, 32), JacobInv(32, 4)
				For i = 1 To 4
					For j = 1 To 32
						Jacob(i, j) = 0
					Next
				Next
				' Only the four corner nodes are read, so midside nodes 5 to 8 do not affect where
				' the point is located.
				ReDim ASsupporto(2, 8), XLocSupporto(4, 2), YLocSupporto(4, 2)
				XLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).x
				YLocSupporto(1, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(1)).Y
				XLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).x
				YLocSupporto(2, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(2)).Y
				XLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).x
				YLocSupporto(3, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(3)).Y
				XLocSupporto(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(4)).x
				YLocSupporto(4, 1) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(1)).Nodes(4)).Y
				XLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).x
				YLocSupporto(1, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(1)).Y
				XLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).x
				YLocSupporto(2, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(2)).Y
				XLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).x
				YLocSupporto(3, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(3)).Y
				XLocSupporto(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(4)).x
				YLocSupporto(4, 2) = ModelData.NodeTypes(ModelData.ElementTypes(ModelData.BoltElementTypes(elemento).PlaneElement(2)).Nodes(4)).Y
				Dim c1, c2, c3, c4, d1, d2, d3, d4, a2, b1, b2, eta1a, eta2a As Double

				' The same bilinear inverse mapping from the corners as in Case 3.
				c1 = XLocSupporto(1, 1) + XLocSupporto(2, 1) + XLocSupporto(3, 1) + XLocSupporto(4, 1)
				c2 = -XLocSupporto(1, 1) - XLocSupporto(2, 1) + XLocSupporto(3, 1) + XLocSupporto(4, 1)
				c3 = -XLocSupporto(1, 1) + XLocSupporto(2, 1) + XLocSupporto(3, 1) - XLocSupporto(4, 1)
				c4 = XLocSupporto(1, 1) - XLocSupporto(2, 1) + XLocSupporto(3, 1) - XLocSupporto(4, 1)
				d1 = YLocSupporto(1, 1) + YLocSupporto(2, 1) + YLocSupporto(3, 1) + YLocSupporto(4, 1)
				d2 = -YLocSupporto(1, 1) - YLocSupporto(2, 1) + YLocSupporto(3, 1) + YLocSupporto(4, 1)
				d3 = -YLocSupporto(1, 1) + YLocSupporto(2, 1) + YLocSupporto(3, 1) - YLocSupporto(4, 1)
				d4 = YLocSupporto(1, 1) - YLocSupporto(2, 1) + YLocSupporto(3, 1) - YLocSupporto(4, 1)

				a2 = c4 * d2 - d4 * c2
				b1 = d1 * c4 + c3 * d2 - c2 * d3 + 4 * x * d4 - c1 * d4 - 4 * y * c4
				b2 = d1 * c3 + 4 * d3 * x - d3 * c1 - 4 * y * c3
				' The same root rule as in Case 3: the + root is used if it is in [-1, 1],
				' otherwise the - root.
				If Math.Abs(a2) >= 10 ^ (-10) Then
					eta1a = (-b1 + Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					eta2a = (-b1 - Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					Dim test As Integer
					If (eta1a >= -1 And eta1a <= 1) = True Then
						test = 0
					Else
						test = 1
					End If
					If test = 0 Then
						eta = eta1a
					Else
						eta = eta2a
					End If
				Else
					If Math.Abs(a2) < 10 ^ (-10) Then
						eta = -b2 / b1
					End If
				End If

				ksi = (4 * x - (c1 + eta * c2)) / (c3 + eta * c4)
				' Eight-node corner functions. At the centre (ksi = eta = 0), each corner gives
				' -0.25.
				ASsupporto(1, 1) = 0.25 * (1 - ksi) * (eta - 1) * (1 + ksi + eta)
				ASsupporto(1, 2) = 0.25 * (1 + ksi) * (eta - 1) * (1 - ksi + eta)
				ASsupporto(1, 3) = 0.25 * (1 + ksi) * (eta + 1) * (-1 + ksi + eta)
				ASsupporto(1, 4) = 0.25 * (ksi - 1) * (eta + 1) * (ksi - eta + 1)
				' Midside functions for nodes 5 to 8. At the centre, each gives 0.5, so the eight
				' values sum to -1 + 2 = 1.
				ASsupporto(1, 5) = 0.5 * (1 - eta) * (1 - ksi ^ 2)
				ASsupporto(1, 6) = 0.5 * (1 + ksi) * (1 - eta ^ 2)
				ASsupporto(1, 7) = 0.5 * (1 + eta) * (1 - ksi ^ 2)
				ASsupporto(1, 8) = 0.5 * (1 - ksi) * (1 - eta ^ 2)
				' Row 1 uses the x columns 1 to 15 (odd), and row 2 the y columns 2 to 16 (even).
				Jacob(1, 1) = ASsupporto(1, 1)
				Jacob(1, 3) = ASsupporto(1, 2)
				Jacob(1, 5) = ASsupporto(1, 3)
				Jacob(1, 7) = ASsupporto(1, 4)
				Jacob(1, 9) = ASsupporto(1, 5)
				Jacob(1, 11) = ASsupporto(1, 6)
				Jacob(1, 13) = ASsupporto(1, 7)
				Jacob(1, 15) = ASsupporto(1, 8)
				Jacob(2, 2) = ASsupporto(1, 1)
				Jacob(2, 4) = ASsupporto(1, 2)
				Jacob(2, 6) = ASsupporto(1, 3)
				Jacob(2, 8) = ASsupporto(1, 4)
				Jacob(2, 10) = ASsupporto(1, 5)
				Jacob(2, 12) = ASsupporto(1, 6)
				Jacob(2, 14) = ASsupporto(1, 7)
				Jacob(2, 16) = ASsupporto(1, 8)

				' Coefficients for PlaneElement(2), replacing end 1's values.
				c1 = XLocSupporto(1, 2) + XLocSupporto(2, 2) + XLocSupporto(3, 2) + XLocSupporto(4, 2)
				c2 = -XLocSupporto(1, 2) - XLocSupporto(2, 2) + XLocSupporto(3, 2) + XLocSupporto(4, 2)
				c3 = -XLocSupporto(1, 2) + XLocSupporto(2, 2) + XLocSupporto(3, 2) - XLocSupporto(4, 2)
				c4 = XLocSupporto(1, 2) - XLocSupporto(2, 2) + XLocSupporto(3, 2) - XLocSupporto(4, 2)
				d1 = YLocSupporto(1, 2) + YLocSupporto(2, 2) + YLocSupporto(3, 2) + YLocSupporto(4, 2)
				d2 = -YLocSupporto(1, 2) - YLocSupporto(2, 2) + YLocSupporto(3, 2) + YLocSupporto(4, 2)
				d3 = -YLocSupporto(1, 2) + YLocSupporto(2, 2) + YLocSupporto(3, 2) - YLocSupporto(4, 2)
				d4 = YLocSupporto(1, 2) - YLocSupporto(2, 2) + YLocSupporto(3, 2) - YLocSupporto(4, 2)

				a2 = c4 * d2 - d4 * c2
				' Quadratic terms for end 2's point (xi, yi).
				b1 = d1 * c4 + c3 * d2 - c2 * d3 + 4 * xi * d4 - c1 * d4 - 4 * yi * c4
				b2 = d1 * c3 + 4 * d3 * xi - d3 * c1 - 4 * yi * c3
				If Math.Abs(a2) >= 10 ^ (-10) Then
					eta1a = (-b1 + Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					eta2a = (-b1 - Math.Sqrt(Math.Pow(b1, 2) - 4 * a2 * b2)) / (2 * a2)
					Dim test As Integer
					If (eta1a >= -1 And eta1a <= 1) = True Then
						test = 0
					Else
						test = 1
					End If
					If test = 0 Then
						eta2 = eta1a
					Else
						eta2 = eta2a
					End If
				Else
					If Math.Abs(a2) < 10 ^ (-10) Then
						eta2 = -b2 / b1
					End If
				End If

				' Back-substitution for end 2 in the eight-node case.
				ksi2 = (4 * xi - (c1 + eta2 * c2)) / (c3 + eta2 * c4)
				ASsupporto(2, 1) = 0.25 * (1 - ksi2) * (eta2 - 1) * (1 + ksi2 + eta2)
				ASsupporto(2, 2) = 0.25 * (1 + ksi2) * (eta2 - 1) * (1 - ksi2 + eta2)
				ASsupporto(2, 3) = 0.25 * (1 + ksi2) * (eta2 + 1) * (-1 + ksi2 + eta2)
				ASsupporto(2, 4) = 0.25 * (ksi2 - 1) * (eta2 + 1) * (ksi2 - eta2 + 1)
				ASsupporto(2, 5) = 0.5 * (1 - eta2) * (1 - ksi2 ^ 2)
				ASsupporto(2, 6) = 0.5 * (1 + ksi2) * (1 - eta2 ^ 2)
				ASsupporto(2, 7) = 0.5 * (1 + eta2) * (1 - ksi2 ^ 2)
				ASsupporto(2, 8) = 0.5 * (1 - ksi2) * (1 - eta2 ^ 2)
				' End 2 columns start at 17, after the 16 columns of PlaneElement(1).
				Jacob(3, 17) = ASsupporto(2, 1)
				Jacob(3, 19) = ASsupporto(2, 2)
				Jacob(3, 21) = ASsupporto(2, 3)
				Jacob(3, 23) = ASsupporto(2, 4)
				Jacob(3, 25) = ASsupporto(2, 5)
				Jacob(3, 27) = ASsupporto(2, 6)
				Jacob(3, 29) = ASsupporto(2, 7)
				Jacob(3, 31) = ASsupporto(2, 8)
				Jacob(4, 18) = ASsupporto(2, 1)
				Jacob(4, 20) = ASsupporto(2, 2)
				Jacob(4, 22) = ASsupporto(2, 3)
				Jacob(4, 24) = ASsupporto(2, 4)
				Jacob(4, 26) = ASsupporto(2, 5)
				Jacob(4, 28) = ASsupporto(2, 6)
				Jacob(4, 30) = ASsupporto(2, 7)
				Jacob(4, 32) = ASsupporto(2, 8)


				' Transposes to 32 x 4 and combines with Bloc using the sizes 32, 4 and 1.
				BoltSegmentSolver.TransposeCopy(Jacob, JacobInv, 4, 32)
				BoltSegmentSolver.MultiplyAccumulate(JacobInv, Bloc, 32, 4, 1, Dt)
		End Select
	End Sub


End Module
