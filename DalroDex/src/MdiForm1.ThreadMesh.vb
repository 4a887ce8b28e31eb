' Rebuilds the planar triangle mesh with a FortranTriangulation solver and passes the solver's
' output to OperazioniPostTriangolazione. The first routine triangulates from the mesh definition.
' The other three load the current nodi and elementiPiani into a new solver, call
' PuliziaTriangolazione(True), and then raise the element order, refine the mesh or erase
' elements. Those three store any exception in their ByRef Errore argument instead of throwing it,
' so callers must check it.
Partial Public Class MdiForm1
    Inherits System.Windows.Forms.Form

#Region "Wizard dexf > Triangolatore"
    ''' <summary>
    ''' Triangulates the mesh geometry and fills the model from the solver output.
    ''' </summary>
    Private Sub ComputeTriangulation()
        ' Unlike the routines below, this one has no Try block, so a solver failure propagates to
        ' the caller.
        Dim solver As FortranTriangulation.Solver = CreaTriangulationSolver(mesh)
        solver.Calcola()
        OperazioniPostTriangolazione(solver.GetLSB, solver.GetNodes, solver.GetElements, mesh.ElementType)
    End Sub

    ''' <summary>
    ''' Converts the existing elements to six-node triangles. On failure Errore receives the
    ''' exception; otherwise it is left as it was passed in.
    ''' </summary>
    Private Sub ComputeHighOrderTriangulation(ByRef Errore As Exception)

        Try

            Dim SoloResult As New FortranTriangulation.Solver
            Dim i As Integer
            Dim Matr(,) As Integer

            ' Assegna a SoloResult i Nodi
            SoloResult.AssegnaNodi(nodi.ToArray)
            ' Element type 0 is passed as 0, and every other value is passed as 1.
            SoloResult.AssegnaElementType(If(CInt(mesh.ElementType) = 0, 0, 1))

            ' Each row packs one element: columns 0 to 2 hold corner node ids, columns 3 to 5 hold
            ' mid-side ids (filled only for six-node triangles), column 6 holds the material id
            ' and column 7 the region id.
            ReDim Matr(elementiPiani.Count, 7)
            i = 0
            For Each Elpi As ElementoPiano In elementiPiani

                Matr(i, 0) = Elpi.IdNodes(0)
                Matr(i, 1) = Elpi.IdNodes(1)
                Matr(i, 2) = Elpi.IdNodes(2)

                If mesh.ElementType = MeshClass.ElementTypes.TriangoloCon6Nodi Then
                    Matr(i, 3) = Elpi.IdNodes(3)
                    Matr(i, 4) = Elpi.IdNodes(4)
                    Matr(i, 5) = Elpi.IdNodes(5)
                End If

                Matr(i, 6) = Elpi.IdMaterial
                Matr(i, 7) = Elpi.IdRegione
                i += 1
            Next

            ' Assegna a SoloResult gli elementi piani
            SoloResult.AssegnaElementi(Matr)

            ' The solver is loaded before PuliziaTriangolazione(True) runs, and the
            ' post-processing call that follows refills the model from the solver output.
            PuliziaTriangolazione(True)

            ' mesh is recreated with TriangoloCon6Nodi before post-processing, so
            ' OperazioniPostTriangolazione receives the six-node type even though Matr was built
            ' with the old one.
            mesh = New MeshClass(mesh.Punti, mesh.Regioni, mesh.MeshType, MeshClass.ElementTypes.TriangoloCon6Nodi, mesh.FattoreGradazione, mesh.NElementiApprossimativo, mesh.ImmagineDiRiferimento)

            SoloResult.ToHigherOrder()
            OperazioniPostTriangolazione(SoloResult.GetLSB, SoloResult.GetNodes, SoloResult.GetElements, mesh.ElementType)


        Catch ex As Exception
            Errore = ex
        End Try


    End Sub

    ''' <summary>
    ''' Refines the current elements. mesh is not recreated, so post-processing uses the existing
    ''' element type.
    ''' </summary>
    Private Sub RefineMesh(ByRef Errore As Exception)


        Try

            Dim SoloResultOrdinarioRTZ As New FortranTriangulation.Solver
            Dim i As Integer
            Dim Matr(,) As Integer

            ' Assegna a SoloResult i Nodi
            SoloResultOrdinarioRTZ.AssegnaNodi(nodi.ToArray)
            SoloResultOrdinarioRTZ.AssegnaElementType(If(CInt(mesh.ElementType) = 0, 0, 1))

            ReDim Matr(elementiPiani.Count, 7)
            i = 0
            For Each Elpi As ElementoPiano In elementiPiani

                Matr(i, 0) = Elpi.IdNodes(0)
                Matr(i, 1) = Elpi.IdNodes(1)
                Matr(i, 2) = Elpi.IdNodes(2)

                If mesh.ElementType = MeshClass.ElementTypes.TriangoloCon6Nodi Then
                    Matr(i, 3) = Elpi.IdNodes(3)
                    Matr(i, 4) = Elpi.IdNodes(4)
                    Matr(i, 5) = Elpi.IdNodes(5)
                End If

                Matr(i, 6) = Elpi.IdMaterial
                Matr(i, 7) = Elpi.IdRegione
                i += 1
            Next

            ' Assegna a SoloResult gli elementi piani
            SoloResultOrdinarioRTZ.AssegnaElementi(Matr)

            PuliziaTriangolazione(True)
            SoloResultOrdinarioRTZ.Refine()

            OperazioniPostTriangolazione(SoloResultOrdinarioRTZ.GetLSB, SoloResultOrdinarioRTZ.GetNodes, SoloResultOrdinarioRTZ.GetElements, mesh.ElementType)


        Catch ex As Exception
            Errore = ex
        End Try

    End Sub

    ''' <summary>
    ''' Removes the elements listed in ElementiDaEliminare. mesh is recreated with unchanged
    ''' settings, including its element type, before the solver erases them.
    ''' </summary>
    Private Sub EliminaElementoThread(ByVal ElementiDaEliminare As List(Of Integer), ByRef Errore As Exception)

        Try

            Dim SoloResult As New FortranTriangulation.Solver
            Dim i As Integer
            Dim Matr(,) As Integer

            ' Assegna a SoloResult i Nodi
            SoloResult.AssegnaNodi(nodi.ToArray)
            SoloResult.AssegnaElementType(If(CInt(mesh.ElementType) = 0, 0, 1))

            ReDim Matr(elementiPiani.Count, 7)
            i = 0
            For Each Elpi As ElementoPiano In elementiPiani

                Matr(i, 0) = Elpi.IdNodes(0)
                Matr(i, 1) = Elpi.IdNodes(1)
                Matr(i, 2) = Elpi.IdNodes(2)

                If mesh.ElementType = MeshClass.ElementTypes.TriangoloCon6Nodi Then
                    Matr(i, 3) = Elpi.IdNodes(3)
                    Matr(i, 4) = Elpi.IdNodes(4)
                    Matr(i, 5) = Elpi.IdNodes(5)
                End If

                Matr(i, 6) = Elpi.IdMaterial
                Matr(i, 7) = Elpi.IdRegione
                i += 1
            Next

            ' Assegna a SoloResult gli elementi piani
            SoloResult.AssegnaElementi(Matr)

            PuliziaTriangolazione(True)

            mesh = New MeshClass(mesh.Punti, mesh.Regioni, mesh.MeshType, mesh.ElementType, mesh.FattoreGradazione, mesh.NElementiApprossimativo, mesh.ImmagineDiRiferimento)

            SoloResult.EraseElements(ElementiDaEliminare)
            OperazioniPostTriangolazione(SoloResult.GetLSB, SoloResult.GetNodes, SoloResult.GetElements, mesh.ElementType)


        Catch ex As Exception
            Errore = ex
        End Try

    End Sub

#End Region

End Class
