Imports System.Windows.Forms
Imports C1.Win.FlexGrid
Imports DalroDex

''' <summary>
''' The mesh job as the ribbon starts it (MdiForm1.GenerazioneMesh, on a main window made but not shown): a timer types a
''' 10 x 8 block of six points and two regions (y 0..5 Soil_1, y 5..8 Soil_2) into Form_GenerazioneMesh's grids, cell by
''' cell with the grid's AfterEdit, and presses Genera; Triangola then meshes behind Form_Loading. Refine, 6 nodes and
''' delete follow from the main window. Any other window (a message) is closed and counted, and the editor with it.
''' </summary>
<Collection("UI")>
Public Class MeshEditorTests
    Private Shared Sub Scrivi(fg As C1FlexGrid, r As Integer, c As Integer, v As Object)
        fg(r, c) = v
        DirectCast(GetType(C1FlexGrid).GetField("AfterEditEvent", Tutti).GetValue(fg), [Delegate]).DynamicInvoke(fg, New RowColEventArgs(r, c))
    End Sub

    Private Shared Function Area(e As ElementoPiano) As Double
        Dim a = nodi(e.IdNodes(0)), b = nodi(e.IdNodes(1)), c = nodi(e.IdNodes(2))
        Return Math.Abs(CDbl(b.X - a.X) * (c.Y - a.Y) - CDbl(c.X - a.X) * (b.Y - a.Y)) / 2
    End Function

    <Fact>
    Public Sub DalleRegioniDigitateAllaMeshRaffinata()
        Dim altre As Integer, scritto As Boolean
        Dim x = {0, 10, 10, 0, 10, 0}, y = {0, 0, 5, 5, 8, 8}
        Using mdi As New MdiForm1, t = TimerDialoghi(Sub(f)
                                                        If TypeOf f Is Form_GenerazioneMesh AndAlso Not scritto Then
                                                            scritto = True
                                                            Dim pt As C1FlexGrid = Membro(f, "Fg_Points"), rg As C1FlexGrid = Membro(f, "Fg_Regions")
                                                            For i = 0 To 5
                                                                Scrivi(pt, i + 1, 1, x(i))
                                                                Scrivi(pt, i + 1, 2, y(i))
                                                            Next
                                                            Scrivi(rg, 1, 3, "1 2 3 4")
                                                            Scrivi(rg, 2, 1, 1)
                                                            Scrivi(rg, 2, 3, "4-3-5-6")
                                                            f.BeginInvoke(New MethodInvoker(AddressOf DirectCast(Membro(f, "B_Genera"), Button).PerformClick)) ' after the tick: Mono has no nested ticks
                                                        ElseIf Not TypeOf f Is Form_Loading AndAlso Not (TypeOf f Is Form_GenerazioneMesh AndAlso altre = 0) Then
                                                            altre += 1 : f.Close()
                                                        End If
                                                    End Sub, True)
            Chiama(mdi, "NuovoProgetto", True, False)
            Chiama(mdi, "GenerazioneMesh")
            Assert.Equal(0, altre)
            Assert.Equal({3, 2, 4, 5}, mesh.Regioni(1).IDPoints)
            Dim n3 = elementiPiani.Count
            Assert.True(nodi.Count > 6 AndAlso n3 > 20)
            Assert.Equal(80, elementiPiani.Sum(Function(e) Area(e)), 3)
            ' Each element has the material of the region its centre is in.
            Assert.All(elementiPiani, Sub(e) Assert.Equal(If(e.IdNodes.Take(3).Average(Function(k) nodi(k).Y) < 5, 0, 1), e.IdMaterial))
            Assert.Single(fasi)

            Chiama(mdi, "InfittimentoMesh")
            Assert.True(elementiPiani.Count > n3)
            Assert.Equal(80, elementiPiani.Sum(Function(e) Area(e)), 3)
            Dim n = elementiPiani.Count, nn = nodi.Count
            Chiama(mdi, "TrasformaElementiOrdineSuperiore")
            Assert.Equal(n, elementiPiani.Count)
            Assert.True(nodi.Count > nn AndAlso elementiPiani.All(Function(e) e.IdNodes.Count = 6))
            Chiama(mdi, "EliminaElementiSelezionati", New List(Of Integer) From {0, 1})
            Assert.Equal(n - 2, elementiPiani.Count)
            Assert.Equal(0, altre)
        End Using
    End Sub
End Class
