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

    ''' <summary>Types the block's six points and two regions into the editor's grids.</summary>
    Private Shared Sub Blocco(f As Form)
        Dim pt As C1FlexGrid = Membro(f, "Fg_Points"), rg As C1FlexGrid = Membro(f, "Fg_Regions")
        Dim x = {0, 10, 10, 0, 10, 0}, y = {0, 0, 5, 5, 8, 8}
        For i = 0 To 5
            Scrivi(pt, i + 1, 1, x(i))
            Scrivi(pt, i + 1, 2, y(i))
        Next
        Scrivi(rg, 1, 3, "1 2 3 4")
        Scrivi(rg, 2, 1, 1)
        Scrivi(rg, 2, 3, "4-3-5-6")
    End Sub

    ''' <summary>Presses a button of f after the tick: Mono has no nested ticks.</summary>
    Private Shared Sub Premi(f As Form, nome As String)
        f.BeginInvoke(New MethodInvoker(Sub() Membro(f, nome).PerformClick()))
    End Sub

    ''' <summary>
    ''' The mesh job from the ribbon: a timer hands each window to passo; one it does not take (False), and any after
    ''' that but Form_Loading, is closed and counted. Returns the count.
    ''' </summary>
    Private Shared Function Genera(mdi As MdiForm1, passo As Func(Of Form, Boolean)) As Integer
        Dim altre As Integer
        Using t = TimerDialoghi(Sub(f)
                                    If altre = 0 AndAlso passo(f) OrElse TypeOf f Is Form_Loading Then Return
                                    altre += 1 : f.Close()
                                End Sub, True)
            Chiama(mdi, "GenerazioneMesh")
        End Using
        Return altre
    End Function

    ''' <summary>
    ''' The block typed, then lavoro on the editor, and Genera two ticks later, once the editor's updater thread has shown
    ''' the changes (FormClosing waits for it); caricamento runs on Form_Loading.
    ''' </summary>
    Private Shared Function GeneraBlocco(mdi As MdiForm1, Optional lavoro As Action(Of Form) = Nothing, Optional caricamento As Action = Nothing) As Integer
        Dim tick As Integer
        Chiama(mdi, "NuovoProgetto", True, False)
        Return Genera(mdi, Function(f)
                               If TypeOf f Is Form_Loading Then caricamento?.Invoke()
                               If Not TypeOf f Is Form_GenerazioneMesh Then Return False
                               tick += 1
                               If tick = 1 Then Blocco(f) : lavoro?.Invoke(f)
                               If tick = 3 Then Premi(f, "B_Genera")
                               Return True
                           End Function)
    End Function

    <Fact>
    Public Sub DalleRegioniDigitateAllaMeshRaffinata()
        Using mdi As New MdiForm1
            Assert.Equal(0, GeneraBlocco(mdi))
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
        End Using
    End Sub

    ''' <summary>A cut from the upper region's bottom side (x 4) to its top side keeps its last vertex: full area.</summary>
    <Fact>
    Public Sub DividiPoligonoTieneTuttiIVertici()
        Dividi(New PointF(4, 5), New PointF(4, 8))
        Assert.Equal({3, 6, 7, 5}, mesh.Regioni(0).IDPoints)
        Assert.Equal({1, 1, 0}, mesh.Regioni.Select(Function(r) r.IDMaterial)) ' the lower region, given the cut's point, keeps its material
    End Sub

    ''' <summary>The cut from a to b on the upper region's sides, then Genera (full area): returns the areas of the regions after the first.</summary>
    Private Shared Function Dividi(a As PointF, b As PointF) As Double()
        Using mdi As New MdiForm1
            Assert.Equal(0, GeneraBlocco(mdi, Sub(f)
                                                  Membro(f, "RB_ZoomAll").PerformClick()
                                                  Membro(f, "RTB_DividiPoligono").PerformClick()
                                                  Chiama(f, "Clic", a)
                                                  Chiama(f, "Clic", b)
                                              End Sub))
            Assert.Equal(80, elementiPiani.Sum(Function(e) Area(e)), 3)
            ' Each piece's area by the shoelace rule over its points.
            Return mesh.Regioni.Skip(1).Select(Function(r)
                                                   Dim p = r.IDPoints.Select(Function(k) mesh.Punti(k)).ToArray
                                                   Return Math.Abs(p.Select(Function(q, i) CDbl(q.X) * p((i + 1) Mod p.Length).Y - CDbl(p((i + 1) Mod p.Length).X) * q.Y).Sum()) / 2
                                               End Function).ToArray
        End Using
    End Function

    ''' <summary>Vertex (10;5), whose point id is the top edge's position, to the top edge's middle.</summary>
    <Fact>
    Public Sub DividiDalVerticeConIdUgualeAllaPosizioneDelLato()
        Assert.Equal({22.5, 7.5}, Dividi(New PointF(10, 5), New PointF(5, 8)))
    End Sub

    ''' <summary>A cut from the upper region's first vertex (0;5) to its last (0;8), the closing edge, leaves it whole.</summary>
    <Fact>
    Public Sub DividiLungoIlLatoDiChiusuraNonTaglia()
        Assert.Equal({30.0}, Dividi(New PointF(0, 5), New PointF(0, 8)))
    End Sub

    ''' <summary>Vertex (10;5) to the middle of the closing edge (0;8)-(0;5).</summary>
    <Fact>
    Public Sub DividiDalVerticeAlLatoDiChiusura()
        Assert.Equal({7.5, 22.5}, Dividi(New PointF(10, 5), New PointF(0, 6.5F)))
    End Sub

    ''' <summary>An edit that leaves the first empty row empty adds no point; copying the points takes the rows before it.</summary>
    <Fact>
    Public Sub RigaVuotaNonAggiungePunti()
        Dim copiate As Integer
        Using mdi As New MdiForm1
            Assert.Equal(0, GeneraBlocco(mdi, Sub(f)
                                                  Scrivi(Membro(f, "Fg_Points"), 7, 1, Nothing)
                                                  Chiama(f, "DataToGrid")
                                                  Chiama(f, "CopiaPunti", Nothing, EventArgs.Empty)
                                                  copiate = Membro(f, "Fg_Points").Selection.Clip.Split({vbCrLf}, StringSplitOptions.None).Length
                                              End Sub))
            Assert.Equal(6, mesh.Punti.Count)
            Assert.Equal(6, copiate)
        End Using
    End Sub

    ''' <summary>
    ''' The retaining wall in blocks and the works, with the templates' own fields, mesh; each of the works' regions
    ''' has eight distinct points, four corners and four side middles.
    ''' </summary>
    <Fact>
    Public Sub MuroABlocchiEOpereDelModelloSiGenerano()
        For Each opera In {(indice:=4, regioni:=7), (indice:=3, regioni:=15)}
            Dim passo As Integer = 0
            Using mdi As New MdiForm1
                Chiama(mdi, "NuovoProgetto", True, False)
                Assert.Equal(0, Genera(mdi, Function(f)
                                                If f.Name = "Form_Template" AndAlso passo = 1 Then
                                                    passo = 2
                                                    DirectCast(Membro(f, "CB_Tipologia"), ComboBox).SelectedIndex = opera.indice
                                                    Membro(f, "CmdOk").PerformClick()
                                                ElseIf TypeOf f Is Form_GenerazioneMesh AndAlso (passo = 0 OrElse passo = 2) Then
                                                    Premi(f, If(passo = 0, "RB_Template", "B_Genera"))
                                                    passo += 1
                                                End If
                                                Return TypeOf f Is Form_GenerazioneMesh OrElse f.Name = "Form_Template"
                                            End Function))
                Assert.Equal(opera.regioni, mesh.Regioni.Count)
                Assert.True(elementiPiani.Count > 0)
                If opera.indice = 3 Then Assert.All(mesh.Regioni, Sub(r) Assert.Equal({8, 8}, {r.IDPoints.Length, r.IDPoints.Distinct().Count()}))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' A DXF whose polyline gives its corners as VERTEX entities after the header's point (old style), imported by the
    ''' editor over the typed block: one region of the four corners, moved to the origin, meshed whole.
    ''' </summary>
    <Fact>
    Public Sub ImportaDxfConPolilineaAVertici()
        Dim dxf = IO.Path.GetTempFileName()
        Dim righe As New List(Of String) From {"0", "SECTION", "2", "ENTITIES", "0", "POLYLINE", "8", "0", "66", "1", "10", "0", "20", "0", "30", "0", "70", "1"}
        For Each v In {(2, 1), (12, 1), (12, 9), (2, 9)}
            righe.AddRange({"0", "VERTEX", "8", "0", "10", v.Item1.ToString, "20", v.Item2.ToString, "30", "0"})
        Next
        righe.AddRange({"0", "SEQEND", "0", "ENDSEC", "0", "EOF"})
        IO.File.WriteAllLines(dxf, righe)
        Using mdi As New MdiForm1
            Assert.Equal(0, GeneraBlocco(mdi, Sub(f) Chiama(f, "DXFImport", dxf)))
            Assert.Equal({New PointF(0, 0), New PointF(10, 0), New PointF(10, 8), New PointF(0, 8)}, mesh.Punti)
            Assert.Single(mesh.Regioni)
            Assert.Equal(80, elementiPiani.Sum(Function(e) Area(e)), 3)
        End Using
        IO.File.Delete(dxf)
    End Sub

    ''' <summary>A paint of the editor's canvas while the mesh is generated, after the editor held a reference image.</summary>
    <Fact>
    Public Sub ImmagineChiusaNonSiRidisegna()
        Dim canvas As Control = Nothing, dipinto As Boolean, errore As Exception = Nothing, png As New IO.MemoryStream
        Using b As New Bitmap(4, 4) : b.Save(png, Imaging.ImageFormat.Png) : End Using
        Dim dipingi = Sub() canvas.DrawToBitmap(New Bitmap(20, 20), New Rectangle(0, 0, 20, 20))
        Using mdi As New MdiForm1
            Assert.Equal(0, GeneraBlocco(mdi, Sub(f)
                                                  DirectCast(f, Form_GenerazioneMesh).ImgRiferimento = New ImmagineRaster(PointF.Empty, 1, png.ToArray)
                                                  canvas = Membro(f, "Canvas1")
                                                  dipingi()
                                              End Sub, Sub()
                                                           If dipinto Then Return
                                                           dipinto = True
                                                           Try : dipingi() : Catch ex As Exception : errore = ex : End Try
                                                       End Sub))
            Assert.True(dipinto)
            Assert.Null(errore)
        End Using
    End Sub
End Class
