Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports C1.Win.FlexGrid
Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad.GeoStruCad.Objects

''' <summary>
''' Drawing, grids, canvas tools and mesh files of the mesh editor. Punti and Regioni are the data;
''' the grids and the canvas show them and write user changes back into them.
''' </summary>
Partial Public Class Form_GenerazioneMesh

    ''' <summary>Empty grid rows kept below the data, to type or paste new points and regions into.</summary>
    Private Const RigheLibere As Integer = 50
    ''' <summary>Title line of a mesh file, as the section title of the project file.</summary>
    Private Const IntestazioneFileMesh As String = "MESH"

    ''' <summary>Where the left or right button went down, or Nothing for a pan or zoom window.</summary>
    Private puntoPremuto As Point?
    Private immagineRaster As Image
    Private datiImmagineRaster As Byte()

#Region "Disegno"

    ''' <summary>
    ''' Draws the regions filled with their material colour (holes white, on top), optionally their
    ''' numbers, the points, the rows selected in the grid with focus and the clicks of the tool in
    ''' use. zoomTutto fits the drawing into the view.
    ''' </summary>
    Friend Sub Redraw(zoomTutto As Boolean)
        If sospendiDisegno Then Exit Sub
        Dim puntiSelezionati As List(Of Integer) = RigheSelezionate(Fg_Points, Punti.Count)
        Dim regioniSelezionate As List(Of Integer) = RigheSelezionate(Fg_Regions, Regioni.Count)
        With Canvas1.ActiveDocument
            .SetAsDefaultCad()
            .Cls()
            For Each i As Integer In Enumerable.Range(0, Regioni.Count).OrderBy(Function(k) Regioni(k).IsHole)
                Dim r As Regione = Regioni(i)
                Dim v As List(Of PointF) = Vertici(r)
                If v.Count < 3 Then Continue For
                Dim riempimento As Color = If(r.IsHole, Color.White, If(r.IDMaterial < materiali.Count, materiali(r.IDMaterial).Colore, Color.Gray))
                Dim selezionata As Boolean = regioniSelezionate.Contains(i)
                Dim poligono As GCadPoligon = .dwPolyGon(v.Select(Function(p) CDbl(p.X)).ToArray, v.Select(Function(p) CDbl(p.Y)).ToArray, v.Count,
                                                         If(selezionata, Color.Red, Color.Black), riempimento, "")
                If selezionata Then poligono.BorderWidth = 3
                ' Over a reference image the regions are half transparent so that it shows through.
                If ImgRiferimento IsNot Nothing Then poligono.Transparency = 50
                If mostraNumeroRegioni Then
                    Dim c As PointF = CalcolaCentroInterno(v)
                    .dwPrint((i + 1).ToString, c.X, c.Y, 12, 0, Color.Black).IsPixelFixed = True
                End If
            Next
            For i As Integer = 0 To Punti.Count - 1
                .dwPoint(Punti(i).X, Punti(i).Y, If(puntiSelezionati.Contains(i), Color.Red, Color.Blue), If(puntiSelezionati.Contains(i), 9, 6), 3, True)
            Next
            For Each p As PointF In TMPPoints
                .dwPoint(p.X, p.Y, Color.OrangeRed, 8, 3, True)
            Next
            If TMPPoints.Count > 1 Then .dwPolyLine(TMPPoints.Select(Function(p) CDbl(p.X)).ToArray, TMPPoints.Select(Function(p) CDbl(p.Y)).ToArray, TMPPoints.Count, Color.OrangeRed)
        End With
        If zoomTutto Then Canvas1.ZoomAll()
    End Sub

    ''' <summary>Data indices of the rows selected in a grid, only while the grid has the focus.</summary>
    Private Shared Function RigheSelezionate(fg As C1FlexGrid, n As Integer) As List(Of Integer)
        Dim s As CellRange = fg.Selection
        If Not fg.ContainsFocus Then Return New List(Of Integer)
        Return Enumerable.Range(0, n).Where(Function(i) i + 1 >= s.r1 AndAlso i + 1 <= s.r2).ToList
    End Function

    ''' <summary>The region's vertices, leaving out indices that name no point.</summary>
    Private Function Vertici(r As Regione) As List(Of PointF)
        Return r.IDPoints.Where(Function(k) k >= 0 AndAlso k < Punti.Count).Select(Function(k) Punti(k)).ToList
    End Function

    ''' <summary>
    ''' The reference image is painted under the entities: its lower-left corner at Posizione,
    ''' FattoreScala drawing units per image pixel.
    ''' </summary>
    Private Sub Canvas1_Paint(sender As Object, e As PaintEventArgs) Handles Canvas1.Paint
        If ImgRiferimento Is Nothing Then Exit Sub
        DisegnaImmagineRiferimento(e.Graphics, Canvas1, ImgRiferimento, immagineRaster, datiImmagineRaster)
    End Sub

#End Region

#Region "Griglie"

    ''' <summary>
    ''' Fills the grids from Punti and Regioni: number, x, y; number, material, hole, points (one-based,
    ''' as in the report). Rows left from longer lists are emptied.
    ''' </summary>
    Friend Sub DataToGrid()
        Dim sospeso As Boolean = sospendiDisegno
        sospendiDisegno = True
        With Fg_Points
            .Rows.Count = Punti.Count + 1 + RigheLibere
            .Clear(ClearFlags.All, 1, 0, .Rows.Count - 1, .Cols.Count - 1)
            .Cols(0).AllowEditing = False
            For i As Integer = 0 To Punti.Count - 1
                .Item(i + 1, 0) = i + 1
                .Item(i + 1, 1) = Punti(i).X
                .Item(i + 1, 2) = Punti(i).Y
            Next
        End With
        With Fg_Regions
            .Rows.Count = Regioni.Count + 1 + RigheLibere
            .Clear(ClearFlags.All, 1, 0, .Rows.Count - 1, .Cols.Count - 1)
            .Cols(0).AllowEditing = False
            For i As Integer = 1 To .Rows.Count - 1
                Flex_Check(Fg_Regions, i, 2, If(i <= Regioni.Count AndAlso Regioni(i - 1).IsHole, CheckEnum.Checked, CheckEnum.Unchecked))
            Next
            For i As Integer = 0 To Regioni.Count - 1
                .Item(i + 1, 0) = i + 1
                .Item(i + 1, 1) = Regioni(i).IDMaterial
                .Item(i + 1, 3) = String.Join(" - ", Regioni(i).IDPoints.Select(Function(k) k + 1))
            Next
        End With
        sospendiDisegno = sospeso
    End Sub

    ''' <summary>
    ''' Reads the points back after a paste: every row holding a value is a point, in order. Regions
    ''' naming a point no longer present are dropped.
    ''' </summary>
    Private Sub GrigliaInPunti()
        Punti.Clear()
        For r As Integer = 1 To Fg_Points.Rows.Count - 1
            If Convert.ToString(Fg_Points(r, 1)) <> "" OrElse Convert.ToString(Fg_Points(r, 2)) <> "" Then
                Punti.Add(New PointF(CSng(ValR(Fg_Points(r, 1))), CSng(ValR(Fg_Points(r, 2)))))
            End If
        Next
        Regioni.RemoveAll(Function(g) g.IDPoints.Any(Function(k) k >= Punti.Count))
        DataToGrid()
    End Sub

    ''' <summary>An edit in a point row changes that point; one that leaves a value in an empty row below adds a point.</summary>
    Private Sub Fg_Points_AfterEdit(sender As Object, e As RowColEventArgs) Handles Fg_Points.AfterEdit
        Dim p As New PointF(CSng(ValR(Fg_Points(e.Row, 1))), CSng(ValR(Fg_Points(e.Row, 2))))
        If e.Row - 1 < Punti.Count Then
            Punti(e.Row - 1) = p
        ElseIf Convert.ToString(Fg_Points(e.Row, 1)) <> "" OrElse Convert.ToString(Fg_Points(e.Row, 2)) <> "" Then
            Punti.Add(p)
        End If
        DataToGrid()
        Redraw(False)
    End Sub

    ''' <summary>
    ''' An edit in a region row rebuilds that region from its row; in an empty row below, the region
    ''' is added once its points are typed (numbers as in the points grid, any separator).
    ''' </summary>
    Private Sub Fg_Regions_AfterEdit(sender As Object, e As RowColEventArgs) Handles Fg_Regions.AfterEdit
        Dim ids As Integer() = Regex.Split(Convert.ToString(Fg_Regions(e.Row, 3)), "\D+").Where(Function(s) s <> "").Select(Function(s) CInt(s) - 1).ToArray
        Dim regione As New Regione(ids, CInt(ValR(Fg_Regions(e.Row, 1))), Flex_GetCheck(Fg_Regions, e.Row, 2) = CheckEnum.Checked)
        If e.Row - 1 < Regioni.Count Then
            Regioni(e.Row - 1) = regione
        ElseIf ids.Length > 0 Then
            Regioni.Add(regione)
        Else
            ' Material or hole chosen before the points: kept in the row until they are typed.
            Exit Sub
        End If
        DataToGrid()
        Redraw(False)
    End Sub

    Private Sub Fg_Regions_SetupEditor(sender As Object, e As RowColEventArgs) Handles Fg_Regions.SetupEditor
        Dim editorCombo As ComboBox = TryCast(Fg_Regions.Editor, ComboBox)
        If e.Col = 1 AndAlso editorCombo IsNot Nothing Then
            editorCombo.DropDownStyle = ComboBoxStyle.DropDownList
            editorCombo.IntegralHeight = False
            editorCombo.DropDownHeight = 120
        End If
    End Sub

    Private Sub Fg_AfterRowColChange(sender As Object, e As RangeEventArgs) Handles Fg_Points.AfterRowColChange, Fg_Regions.AfterRowColChange
        Redraw(False)
    End Sub

    Private Sub Fg_Points_MouseClick(sender As Object, e As MouseEventArgs) Handles Fg_Points.MouseClick
        If e.Button <> MouseButtons.Right Then Exit Sub
        ContextMenuStrip.Items.Clear()
        AddHandler ContextMenuStrip.Items.Add(Lr(1167, "Copia")).Click, AddressOf CopiaPunti
        AddHandler ContextMenuStrip.Items.Add(Lr("Incolla", "Incolla")).Click, AddressOf IncollaPunti
        AddHandler ContextMenuStrip.Items.Add(Lr(1574, df.sf(65751))).Click, AddressOf EliminaPuntiGriglia
        ContextMenuStrip.Show(MousePosition)
    End Sub

    ''' <summary>
    ''' Removes the points and renumbers the regions' references; a region left with fewer than three
    ''' points is removed.
    ''' </summary>
    Friend Sub RimuoviPunti(indici As List(Of Integer))
        For Each i As Integer In indici.Distinct.OrderByDescending(Function(k) k)
            If i < 0 OrElse i >= Punti.Count Then Continue For
            Punti.RemoveAt(i)
            For k As Integer = Regioni.Count - 1 To 0 Step -1
                Dim r As Regione = Regioni(k)
                Dim ids As Integer() = r.IDPoints.Where(Function(id) id <> i).Select(Function(id) If(id > i, id - 1, id)).ToArray
                If ids.Length < 3 Then Regioni.RemoveAt(k) Else Regioni(k) = New Regione(ids, r.IDMaterial, r.IsHole)
            Next
        Next
    End Sub

#End Region

#Region "Strumenti sul disegno"

    ''' <summary>Pointer position in drawing units, on the grid step shown when snap is on.</summary>
    Private Function PuntoMouse(e As MouseEventArgs) As PointF
        Dim x As Double = GetCadTransposedMouseX(Canvas1, e), y As Double = GetCadTransposedMouseY(Canvas1, e)
        If SnapGrid Then
            ' A 1-2-5 step of 20 to 80 pixels at the current zoom.
            Dim pixelPerUnita As Double = 1 / Math.Abs(Canvas1.ActiveDocument.xPixToPt(1) - Canvas1.ActiveDocument.xPixToPt(0))
            GridX = CSng(Math.Pow(10, Math.Floor(Math.Log10(40 / pixelPerUnita))))
            If GridX * pixelPerUnita < 20 Then GridX *= 5 Else If GridX * pixelPerUnita < 40 Then GridX *= 2
            GridY = GridX
            x = Math.Round(x / GridX) * GridX
            y = Math.Round(y / GridY) * GridY
        End If
        Return New PointF(CSng(Math.Round(x, MouseRoundValue)), CSng(Math.Round(y, MouseRoundValue)))
    End Function

    ''' <summary>The existing point within the tolerance of p, else p.</summary>
    Private Function Aggancia(p As PointF) As PointF
        Dim i As Integer = Form_ProgettoAutomatico.FindPoint(Punti, p.X, p.Y, GetCadTolerance(Canvas1))
        Return If(i > -1, Punti(i), p)
    End Function

    Private Sub Canvas1_MouseDown(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseDown
        ' The middle button pans and Shift+left drags a zoom window: those belong to the canvas.
        puntoPremuto = Nothing
        If e.Button <> MouseButtons.Middle AndAlso ModifierKeys <> Keys.Shift Then puntoPremuto = e.Location
    End Sub

    ''' <summary>
    ''' A press and release at one place is a click. A right click closes the polygon being drawn, or
    ''' ends the tool as ESC does.
    ''' </summary>
    Private Sub Canvas1_MouseUp(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseUp
        If Not puntoPremuto.HasValue OrElse Math.Abs(e.X - puntoPremuto.Value.X) + Math.Abs(e.Y - puntoPremuto.Value.Y) > 4 Then Exit Sub
        puntoPremuto = Nothing
        If e.Button = MouseButtons.Left Then
            Clic(PuntoMouse(e))
        ElseIf e.Button = MouseButtons.Right Then
            If Tool = Tools.T_Poligono AndAlso TMPPoints.Count > 2 Then
                ChiudiPoligono()
            Else
                Tool = Tools.T_None
            End If
            Redraw(False)
        End If
    End Sub

    Private Sub Canvas1_MouseMove(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseMove
        Dim p As PointF = PuntoMouse(e)
        RL_MouseCoord.Text = String.Format("x: {0:0.###}  y: {1:0.###}", p.X, p.Y)
        ' The region under the pointer; the last one is drawn on top.
        Dim n As Integer = Regioni.FindLastIndex(Function(r) Vertici(r).Count > 2 AndAlso Module_Math.IsPointInPolygon(p, Vertici(r)))
        Label_Regione.Text = If(n < 0, "", Lr(1104, "Regione") & " " & (n + 1).ToString)
        If Tool = Tools.T_None Then Exit Sub

        ' Rubber band from the last click to the pointer. Each dw call adds to the drawing, so the
        ' object is taken off again at once and lives only as a temporary object of the canvas.
        Dim doc As DirectCAD = Canvas1.ActiveDocument
        Dim temp As New List(Of GCadObjBase)
        If TMPPoints.Count > 0 Then
            Dim a As PointF = TMPPoints.Last
            If Tool = Tools.T_Circonferenza Then
                temp.Add(doc.dwCircle(a.X, a.Y, Distanza(a.X, a.Y, p.X, p.Y), Color.Red, Color.Transparent))
            Else
                temp.Add(doc.dwLine(a.X, a.Y, p.X, p.Y, Color.Red, Drawing2D.DashStyle.Dash))
            End If
            doc.RemoveLastObject()
        End If
        ' The hand shows that a click picks an existing point.
        Canvas1.Cursor = If(Form_ProgettoAutomatico.FindPoint(Punti, p.X, p.Y, GetCadTolerance(Canvas1)) > -1, Cursors.Hand, Cursors.Cross)
        Canvas1.dwTempObject(temp)
    End Sub

    Private Sub Canvas1_KeyDown(sender As Object, e As KeyEventArgs) Handles Canvas1.KeyDown
        ' ESC ends the tool in use and drops the clicks it had collected.
        If e.KeyCode = Keys.Escape Then
            Tool = Tools.T_None
            Redraw(False)
        End If
    End Sub

    ''' <summary>One left click of the tool in use at p.</summary>
    Private Sub Clic(p As PointF)
        Select Case Tool
            Case Tools.T_Punto
                Punti.Add(p)
                DataToGrid()
            Case Tools.T_Poligono
                p = Aggancia(p)
                ' A click back on the first vertex closes the polygon.
                If TMPPoints.Count > 2 AndAlso Distanza(p.X, p.Y, TMPPoints(0).X, TMPPoints(0).Y) < GetCadTolerance(Canvas1) Then
                    ChiudiPoligono()
                Else
                    TMPPoints.Add(p)
                End If
            Case Tools.T_Circonferenza
                ' Centre, then a point of the circumference.
                TMPPoints.Add(p)
                If TMPPoints.Count = 2 Then AggiungiCirconferenza()
            Case Tools.T_Distanza
                TMPPoints.Add(Aggancia(p))
                If TMPPoints.Count = 2 Then
                    MostraDistanza(TMPPoints(0), TMPPoints(1), RTB_Distanza.Text)
                    TMPPoints.Clear()
                End If
            Case Tools.T_CancellaPunti
                Dim i As Integer = Form_ProgettoAutomatico.FindPoint(Punti, p.X, p.Y, GetCadTolerance(Canvas1))
                If i < 0 Then Exit Sub
                RimuoviPunti(New List(Of Integer) From {i})
                DataToGrid()
            Case Tools.T_DividiPoligono
                ' Both ends of the cut lie on a point or on a region side.
                p = CercaPuntoDivisione(p.X, p.Y, GetCadTolerance(Canvas1))
                If p.Equals(wrongPoint) Then Exit Sub
                TMPPoints.Add(p)
                If TMPPoints.Count = 2 Then
                    Dim a As PointF = TMPPoints(0), b As PointF = TMPPoints(1)
                    TMPPoints.Clear()
                    DividiRegioni(a, b, GetCadTolerance(Canvas1))
                End If
            Case Tools.T_TraslaImmagine
                TraslaImmagine(p)
            Case Else
                Exit Sub
        End Select
        Redraw(False)
    End Sub

    ''' <summary>The clicked vertices become a region of material 0; new vertices become points.</summary>
    Private Sub ChiudiPoligono()
        Dim ids As New List(Of Integer)
        For Each q As PointF In TMPPoints
            Dim i As Integer = Punti.IndexOf(q)
            If i < 0 Then
                Punti.Add(q)
                i = Punti.Count - 1
            End If
            ids.Add(i)
        Next
        TMPPoints.Clear()
        EliminaIndiciConsecutiviUguali(ids)
        If ids.Distinct.Count < 3 Then Exit Sub
        Regioni.Add(New Regione(ids.ToArray, 0, False))
        DataToGrid()
    End Sub

    ''' <summary>Form_Circonferenza confirms centre and radius; its divisions become the region's points.</summary>
    Private Sub AggiungiCirconferenza()
        Using f As New Form_Circonferenza(TMPPoints(0), TMPPoints(1))
            TMPPoints.Clear()
            If f.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim cx As Double = ValR(f.TB_x.Text), cy As Double = ValR(f.TB_y.Text), raggio As Double = ValR(f.TB_Raggio.Text)
            Dim n As Integer = CInt(ValR(f.TB_Divisioni.Text))
            Dim ids(n - 1) As Integer
            For k As Integer = 0 To n - 1
                Punti.Add(New PointF(CSng(cx + raggio * Math.Cos(2 * Math.PI * k / n)), CSng(cy + raggio * Math.Sin(2 * Math.PI * k / n))))
                ids(k) = Punti.Count - 1
            Next
            Regioni.Add(New Regione(ids, f.CB_Material.SelectedIndex, f.Check_Foro.Checked))
        End Using
        DataToGrid()
    End Sub

    ''' <summary>The clicked point of the image moves to the coordinates typed in Form_TraslaRaster.</summary>
    Private Sub TraslaImmagine(p As PointF)
        Using f As New Form_TraslaRaster
            If f.ShowDialog(Me) = DialogResult.OK Then
                ImgRiferimento.Posizione = New PointF(ImgRiferimento.Posizione.X + f.X - p.X, ImgRiferimento.Posizione.Y + f.Y - p.Y)
            End If
        End Using
        Tool = Tools.T_None
    End Sub

#End Region

#Region "File"

    Private Sub NuovaMesh()
        Tool = Tools.T_None
        Punti.Clear()
        Regioni.Clear()
        ImgRiferimento = Nothing
        CurrentFile = Nothing
        DataToGrid()
        Redraw(True)
    End Sub

    ''' <summary>
    ''' Mesh file: the title line, then the MESH block of the project file (points, regions, mesh
    ''' type, element type, gradation, approximate element count, image flag and image).
    ''' </summary>
    Private Sub ApriMesh(cartellaPrincipale As Boolean)
        Using d As New OpenFileDialog With {.Filter = filtroApriSalva}
            If cartellaPrincipale Then d.InitialDirectory = Path.Combine(GetPercorsoSottocartella(sf(127864)), ExamplesFolder)
            If d.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            NuovaMesh()
            Try
                Using reader As New CustomStreamReader(d.FileName)
                    If reader.ReadLine <> IntestazioneFileMesh Then Throw New InvalidDataException(d.FileName)
                    For i As Integer = 1 To CInt(ValR(reader.ReadLine))
                        Punti.Add(LeggiPuntoDaFile(reader))
                    Next
                    For i As Integer = 1 To CInt(ValR(reader.ReadLine))
                        Regioni.Add(LeggiRegioneDaFile(reader))
                    Next
                    TipoMesh = CInt(ValR(reader.ReadLine))
                    TipoElementi = CInt(ValR(reader.ReadLine))
                    FattoreGradazione = CSng(ValR(reader.ReadLine))
                    NumeroElementiApprossimativo = CInt(ValR(reader.ReadLine))
                    If CBool(reader.ReadLine) Then
                        Dim posizione As PointF = LeggiPuntoDaFile(reader)
                        Dim scala As Single = CSng(ValR(reader.ReadLine))
                        ImgRiferimento = New ImmagineRaster(posizione, scala, Convert.FromBase64String(reader.ReadLine))
                    End If
                End Using
                CurrentFile = d.FileName
            Catch ex As Exception
                MessageBox.Show(Lr(1064) + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011), MessageBoxButtons.OK, MessageBoxIcon.Error)
                NuovaMesh()
            End Try
        End Using
        DataToGrid()
        Redraw(True)
    End Sub

    ''' <summary>Writes the mesh file; with no path a dialog asks for one.</summary>
    Private Sub SalvaMesh(percorso As String)
        If percorso Is Nothing Then
            Using d As New SaveFileDialog With {.Filter = filtroApriSalva}
                If d.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                percorso = d.FileName
            End Using
        End If
        Try
            Using sw As New StreamWriter(percorso, False)
                sw.WriteLine(IntestazioneFileMesh)
                sw.WriteLine(Punti.Count)
                For Each p As PointF In Punti
                    SalvaPuntoSuFile(sw, p)
                Next
                sw.WriteLine(Regioni.Count)
                For Each r As Regione In Regioni
                    SalvaRegioneSuFile(sw, r)
                Next
                sw.WriteLine(CInt(TipoMesh))
                sw.WriteLine(CInt(TipoElementi))
                sw.WriteLine(FattoreGradazione)
                sw.WriteLine(NumeroElementiApprossimativo)
                sw.WriteLine(ImgRiferimento IsNot Nothing)
                If ImgRiferimento IsNot Nothing Then
                    SalvaPuntoSuFile(sw, ImgRiferimento.Posizione)
                    sw.WriteLine(ImgRiferimento.FattoreScala)
                    sw.WriteLine(Convert.ToBase64String(ImgRiferimento.ImgData))
                End If
            End Using
            CurrentFile = percorso
        Catch ex As Exception
            MessageBox.Show(FormattaErrore(ex), Lr(1011), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Slope profile: one "X Y" pair a line (space, tab or semicolon between, or a comma when no
    ''' other separator is there). A line without a pair ends the profile; the next pair starts another.
    ''' </summary>
    Private Function CaricaPuntiSlope(percorso As String) As List(Of List(Of GCadPoint))
        Dim polilinee As New List(Of List(Of GCadPoint))
        Dim polilinea As List(Of GCadPoint) = Nothing
        For Each riga As String In File.ReadAllLines(percorso)
            Dim campi() As String = riga.Split({" "c, ControlChars.Tab, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            If campi.Length < 2 Then campi = riga.Split(","c)
            Dim x, y As Double
            If campi.Length >= 2 AndAlso Double.TryParse(campi(0).Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, x) AndAlso
               Double.TryParse(campi(1).Replace(",", "."), NumberStyles.Float, CultureInfo.InvariantCulture, y) Then
                If polilinea Is Nothing Then
                    polilinea = New List(Of GCadPoint)
                    polilinee.Add(polilinea)
                End If
                polilinea.Add(New GCadPoint(CSng(x), CSng(y), 0))
            Else
                polilinea = Nothing
            End If
        Next
        Return polilinee
    End Function

    ''' <summary>One line: x and y joined by the project file's field separator.</summary>
    Public Shared Sub SalvaPuntoSuFile(sw As StreamWriter, p As PointF)
        sw.WriteLine(p.X.ToString & sf(127748) & p.Y.ToString)
    End Sub

    ''' <summary>One line: material, hole flag, then the point indices.</summary>
    Public Shared Sub SalvaRegioneSuFile(sw As StreamWriter, r As Regione)
        sw.WriteLine(r.IDMaterial.ToString & sf(127748) & r.IsHole.ToString & sf(127748) & String.Join(sf(127748), r.IDPoints))
    End Sub

    Public Shared Function LeggiPuntoDaFile(reader As CustomStreamReader) As PointF
        Dim arr() As String = reader.ReadLine.Split(sf(127748))
        Return New PointF(CSng(ValR(arr(0))), CSng(ValR(arr(1))))
    End Function

    Public Shared Function LeggiRegioneDaFile(reader As CustomStreamReader) As Regione
        Dim arr() As String = reader.ReadLine.Split(sf(127748))
        Return New Regione(arr.Skip(2).Select(Function(s) CInt(ValR(s))).ToArray, CInt(ValR(arr(0))), CBool(arr(1)))
    End Function

#End Region

#Region "Conferma"

    ''' <summary>Generation needs at least one region, each on three or more existing points.</summary>
    Private Sub B_Genera_Click(sender As Object, e As EventArgs) Handles B_Genera.Click
        Dim errore As String = Nothing
        If Regioni.Count = 0 Then errore = Lr("NessunaRegione", "Inserire almeno una regione.")
        For i As Integer = 0 To Regioni.Count - 1
            If Regioni(i).IDPoints.Distinct.Count < 3 OrElse Vertici(Regioni(i)).Count < Regioni(i).IDPoints.Length Then
                errore = String.Format(Lr("RegioneNonValida", "La regione {0} deve avere almeno tre punti esistenti."), i + 1)
                Exit For
            End If
        Next
        If errore IsNot Nothing Then
            MessageBox.Show(errore, Lr(1011, "Errore"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        DialogResult = DialogResult.OK
    End Sub

    Private Sub B_Annulla_Click(sender As Object, e As EventArgs) Handles B_Annulla.Click
        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub Form_GenerazioneMesh_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Updater_GenerazioneMesh.StopThread()
        If immagineRaster IsNot Nothing Then immagineRaster.Dispose()
        immagineRaster = Nothing
        datiImmagineRaster = Nothing
    End Sub

#End Region

End Class
