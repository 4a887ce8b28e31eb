' Sets up the mesh-editing form, runs its ribbon commands and imports geometry from text profiles
' or DXF files. The constructor builds the point and region grids, then either copies the current
' mesh or applies default mesh settings. RibbonExecute sends each ribbon button, by its Tag, to a
' file, reference-image, drawing-tool, zoom or settings action. An import parses the file into
' lists of polylines, and CopiaNelleStrutture merges their vertices into Punti and turns each
' polyline into a Regione of indices into that list. After an import or a template load,
' DataToGrid and Redraw bring the grids and the canvas up to date.
Imports System.IO
Imports C1.Win.FlexGrid
Imports C1.Win.Ribbon
Imports Dormeto
Imports Dormeto.Ribbon.Win
Imports Dormeto.xDirectCad
Imports Dormeto.xDirectCad.DormeToCad
Imports Geostru.xDirectCad.GeoStruCad.Objects

Partial Public Class Form_GenerazioneMesh
    Inherits System.Windows.Forms.Form

    Dim ContextMenuStrip As New ContextMenuStrip

    Private wrongPoint As PointF = New PointF(Single.MinValue, Single.MinValue)

    ''' <summary>
    ''' Regions refer to points by position in this list, as CopiaNelleStrutture shows, so removing
    ''' or reordering points changes which vertices every Regione uses.
    ''' </summary>
    Public Punti As New List(Of PointF)
    Public Regioni As New List(Of Regione)


    Private TMPPoints As New List(Of PointF)

    Private filtroApriSalva As String = ""

    ''' <summary>
    ''' The order matters here: the grid headers and the material map are set before DataToGrid
    ''' fills the rows, and Redraw runs only after the data has been loaded or defaulted.
    ''' </summary>
    Public Sub New(MdiForm1 As MdiForm1)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Traduzione
        TranslateForm(Me)

        'Gestione Ribbon
        Me.MdiForm1 = MdiForm1
        CreateRibbon()

        Fg_Points.Cols.Count = 3
        SetFGridProperties(Fg_Points, True)
        Fg_Points(0, 0) = Lr(1015)
        Fg_Points(0, 1) = "x" & Environment.NewLine & "[mm]"
        Fg_Points(0, 2) = "y" & Environment.NewLine & "[mm]"
        SetFGridColWidth(Fg_Points, True, 2)

        Fg_Regions.Cols.Count = 4
        SetFGridProperties(Fg_Regions, True)
        Fg_Regions(0, 0) = Lr(1015)
        Fg_Regions(0, 1) = Lr(1007)
        Fg_Regions(0, 2) = Lr(1016)
        Fg_Regions(0, 3) = Lr(1017) & " [m³]"
        SetFGridColWidth(Fg_Regions, True, 5)
        For r As Integer = 1 To Fg_Regions.Rows.Count - 1
            Flex_Check(Fg_Regions, r, 2, CheckEnum.Unchecked)
        Next

        ' The DataMap keys are indices into materiali, so the material column stores an integer
        ' index and shows the material's name; an imported region's material 0 is the first entry.
        Dim items As New Dictionary(Of Int32, String)()
        For i As Integer = 0 To materiali.Count - 1
            items.Add(i, materiali(i).Name)
        Next
        Fg_Regions.Cols(1).DataMap = items


        Canvas1.ActiveDocument.TollerancePixel = 10
        Canvas1.ActiveDocument.ShowRulers = True
        Canvas1.ActiveDocument.ShowGrid = True
        Canvas1.ActiveDocument.DrawAll() 'gridpoints

        Label_Regione.Text = ""

        ' New Regione objects are built and points are added to this form's own lists, so adding
        ' or removing entries here does not change the membership of mesh.Punti or mesh.Regioni.
        If Not mesh Is Nothing Then
            ' carica mesh corrente
            For Each p As PointF In mesh.Punti
                Punti.Add(New PointF(p.X, p.Y))
            Next
            For Each r As Regione In mesh.Regioni
                Regioni.Add(New Regione(r.IDPoints, r.IDMaterial, r.IsHole))
            Next
            TipoMesh = mesh.MeshType
            TipoElementi = mesh.ElementType
            FattoreGradazione = mesh.FattoreGradazione
            NumeroElementiApprossimativo = mesh.NElementiApprossimativo
            ImgRiferimento = mesh.ImmagineDiRiferimento
        Else
            ' imposta mesh di default
            TipoElementi = MeshClass.ElementTypes.TriangoloCon3Nodi
            TipoMesh = MeshClass.MeshTypes.Graduato
            FattoreGradazione = 0.25F
            NumeroElementiApprossimativo = 1000
        End If

        DataToGrid()

        ' With no points there is nothing to draw, so the first Redraw is skipped.
        If Punti.Count > 0 Then
            Redraw(True)
        End If

    End Sub

#Region "Ribbon"


    Private Sub CreateRibbon()
        AddRibbonHandler(C1Ribbon1, AddressOf RibbonExecute)
        SetRibbonTextByLanguage(C1Ribbon1)
        Set32IconRibbon(C1Ribbon1, True)
        Updater_GenerazioneMesh.InitThread(MdiForm1, Me)
    End Sub

    Private Sub RibbonExecute(sender As Object, e As EventArgs)
        ' sender.Tag is read late-bound, so any control whose Tag equals one of the TAG_ constants
        ' is handled here.
        Select Case sender.Tag
            Case TAG_Nuovo
                NuovaMesh()
            Case TAG_Apri
                ApriMesh(False)
            Case TAG_ApriCartellaPrincipale
                ApriMesh(True)
            Case TAG_Importa
                Importa()
            Case TAG_Salva
                SalvaMesh(CurrentFile)
            Case TAG_SalvaConNome
                SalvaMesh(Nothing)
            Case TAG_AggiungiImmagine
                Using openFileDialog As OpenFileDialog = New OpenFileDialog()
                    openFileDialog.Filter = Lr(1562) & " (JPG, PNG, BMP)|*.jpg;*.jpeg;*.png;*.bmp"
                    If openFileDialog.ShowDialog = vbOK Then
                        Try
                            Dim fi As FileInfo = New FileInfo(openFileDialog.FileName)
                            ' The limit is 1024 * 1024 = 1,048,576 bytes. If the user answers No,
                            ' Exit Sub leaves before the image loads, but the Finally block still
                            ' calls Redraw.
                            If fi.Length > (1024 * 1024) Then
                                If MessageBox.Show(Lr(1684), "", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = vbNo Then
                                    Exit Sub
                                End If
                            End If
                            ImgRiferimento = New ImmagineRaster(openFileDialog.FileName)

                        Catch ex As Exception
                            ' If loading fails, the reference image is cleared so that no half-set
                            ' image is left.
                            MessageBox.Show(Lr(1064) + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011), MessageBoxButtons.OK, MessageBoxIcon.Error)
                            ImgRiferimento = Nothing
                        Finally
                            Redraw(True)
                        End Try
                    End If
                End Using
            Case TAG_RimuoviImmagine
                ImgRiferimento = Nothing
                Redraw(True)
            Case TAG_CalibraImmagine
                Using calibraRasterForm = New Form_CalibraRaster()
                    If calibraRasterForm.ShowDialog() = vbOK Then
                        ImgRiferimento.Ricalibra(calibraRasterForm.DistanzaMisurata, calibraRasterForm.DistanzaReale)
                        Redraw(True)
                    End If
                End Using

            Case TAG_TraslaRispettoAUnPunto
                ' Each tool button works as a toggle: pressing the active tool's button again sets
                ' Tool back to T_None. The polygon-split button below sets its tool without
                ' toggling.
                Tool = If(Tool = Tools.T_TraslaImmagine, Tools.T_None, Tools.T_TraslaImmagine)
                If Tool = Tools.T_TraslaImmagine Then
                    MessageBox.Show(Lr(1571), GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Case TAG_Punto
                Tool = If(Tool = Tools.T_Punto, Tools.T_None, Tools.T_Punto)
            Case TAG_Poligono
                Tool = If(Tool = Tools.T_Poligono, Tools.T_None, Tools.T_Poligono)
            Case TAG_Circonferenza
                Tool = If(Tool = Tools.T_Circonferenza, Tools.T_None, Tools.T_Circonferenza)
            Case TAG_Distanza
                Tool = If(Tool = Tools.T_Distanza, Tools.T_None, Tools.T_Distanza)
            Case TAG_CancellaPunti
                Tool = If(Tool = Tools.T_CancellaPunti, Tools.T_None, Tools.T_CancellaPunti)
            Case TAG_Snap
                SnapGrid = Not SnapGrid
            Case TAG_DividiPoligono
                Tool = Tools.T_DividiPoligono
            Case TAG_ZoomIn
                Canvas1.ZoomIn()
            Case TAG_ZoomOut
                Canvas1.ZoomOut()
            Case TAG_ZoomAll
                Canvas1.ZoomAll()
                Canvas1.ZoomAll()
            Case TAG_MostraNumeroRegioni
                ' The flag follows the pressed state of the ribbon toggle button, so it stays in
                ' step with the button instead of being flipped on its own.
                mostraNumeroRegioni = RTB_NumeroRegioni.Pressed
                Redraw(False)

            Case TAG_Template
                Tool = Tools.T_None
                Using template = New Form_Template()
                    If template.ShowDialog(Me) = vbOK Then
                        ' The form's point and region lists are replaced by the ones the template
                        ' returns, and the grids and canvas are rebuilt from them.
                        Punti = template.Punti
                        Regioni = template.Regioni
                        DataToGrid()
                        Redraw(True)
                    End If
                End Using

            Case TAG_ImpostazioniMesh
                Tool = Tools.T_None
                ' The dialog starts with the current settings, and they are written back only when
                ' it closes with OK.
                Using impostazioni = New Form_ImpostazioniMesh(TipoMesh, TipoElementi, FattoreGradazione, NumeroElementiApprossimativo)
                    If impostazioni.ShowDialog(Me) = vbOK Then
                        TipoMesh = impostazioni.TipoMesh
                        TipoElementi = impostazioni.TipoElementi
                        FattoreGradazione = impostazioni.FattoreGradazione
                        NumeroElementiApprossimativo = impostazioni.NumeroElementiApprossimativo
                    End If
                End Using

        End Select

    End Sub

#End Region
    Private Sub Importa()
        Using openFileDialog As OpenFileDialog = New OpenFileDialog()
            openFileDialog.Filter = "All files (*.*)|*.*|Profilo (*.txt)|*.txt|DXF (*.dxf)|*.dxf"
            If openFileDialog.ShowDialog() = vbOK Then

                ' InStr returns the 1-based position of ".txt", or 0 if it is absent, and any
                ' nonzero value counts as True. For example, "profilo.txt" gives a position above
                ' 0 and goes to SlopeImport, while "pianta.dxf" gives 0 and goes to the DXF
                ' parser, as does any other extension.
                If InStr(openFileDialog.FileName, ".txt") Then
                    SlopeImport(openFileDialog.FileName)
                Else
                    DXFImport(openFileDialog.FileName)
                End If

                ' This refresh runs whether or not the import succeeded, so after a failure the
                ' grids show what the error branch left behind.
                DataToGrid()
                Redraw(True)

            End If
        End Using
    End Sub

    Private Sub DXFImport(fileName As String)
        ' NuovaMesh, the same call the New ribbon command uses, runs before parsing and again on
        ' failure, so an import starts from the New state and a failed one returns to it.
        NuovaMesh()
        Try
            'importa il dxf
            Dim polilinee As New List(Of List(Of GCadPoint))
            Dim pLiberi As New List(Of GCadPoint)
            CaricaPuntiDXF(fileName, polilinee, pLiberi, True)
            CopiaNelleStrutture(polilinee, pLiberi)

        Catch ex As Exception
            MessageBox.Show(Lr(1064) + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011), MessageBoxButtons.OK, MessageBoxIcon.Error)
            NuovaMesh()
        End Try
    End Sub

    Private Sub SlopeImport(fileName As String)
        NuovaMesh()
        Try
            'importa slope
            Dim polilinee As List(Of List(Of GCadPoint)) = CaricaPuntiSlope(fileName)
            CopiaNelleStrutture(polilinee, Nothing)

        Catch ex As Exception
            MessageBox.Show(Lr(1064) + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011), MessageBoxButtons.OK, MessageBoxIcon.Error)
            NuovaMesh()
        End Try
    End Sub

    ''' <summary>
    ''' Each vertex is found in Punti by exact X/Y equality. When no match exists, idx ends equal to
    ''' Punti.Count, which is the index the appended point then takes. For example, with Punti
    ''' empty, (0,0),(10,0),(10,5),(0,0) gives indices 0,1,2,0. The closing repeat is dropped,
    ''' leaving 0,1,2. A second polyline that passes through (10,0) reuses index 1. Only X and Y are
    ''' kept, and every region gets material 0 and is not a hole.
    ''' </summary>
    Private Sub CopiaNelleStrutture(polilinee As List(Of List(Of GCadPoint)), pLiberi As List(Of GCadPoint))
        Dim regione As New List(Of Integer)
        For Each polilinea As List(Of GCadPoint) In polilinee
            regione.Clear()
            For Each pf As GCadPoint In polilinea
                Dim idx As Integer = 0
                For Each p As PointF In Punti
                    If p.X = pf.x AndAlso p.Y = pf.y Then
                        Exit For
                    End If
                    idx += 1
                Next
                If idx >= Punti.Count Then
                    Dim p As New PointF(pf.x, pf.y)
                    Punti.Add(p)
                End If
                regione.Add(idx)
            Next
            ' A closed polyline repeats its first vertex at the end, and the region keeps that
            ' vertex only once. This check runs before consecutive duplicates are removed, so
            ' 0,1,2,2,0 becomes 0,1,2,2 and then 0,1,2.
            If regione.Last = regione.First Then
                regione.RemoveAt(regione.Count - 1)
            End If
            'Eliminazione punti consecutivi
            EliminaIndiciConsecutiviUguali(regione)

            ' ToArray copies the indices, so reusing and clearing regione on the next polyline
            ' leaves the stored region untouched.
            Dim newRegione As New Regione(regione.ToArray, 0, False)
            Regioni.Add(newRegione)

        Next


    End Sub
    ''' <summary>
    ''' The caller's list is replaced through ByRef with a new list, keeping the first of each run
    ''' of equal neighbours. For example, 0,1,1,1,2 becomes 0,1,2. Equal values that are not
    ''' adjacent, such as the first and last, are kept.
    ''' </summary>
    Public Sub EliminaIndiciConsecutiviUguali(ByRef lista As List(Of Integer))
        Dim newList As New List(Of Integer)
        ' The nullable starts with no value, so the first index is always kept.
        Dim prec? As Integer = Nothing
        For Each idx In lista
            If Not prec.HasValue OrElse idx <> prec Then
                newList.Add(idx)
            End If
            prec = idx
        Next
        lista = newList
    End Sub


    ''' <summary>
    ''' DXF text comes in pairs of lines: a group code (voidLine), then its value (line), which is
    ''' trimmed and upper-cased. Only the ENTITIES section is read, with 10/20/30 as X/Y/Z and 0 as
    ''' the start of the next entity. The minimum of each axis is taken only over points that are
    ''' stored.
    ''' </summary>
    Private Sub CaricaPuntiDXF(percorso As String, ByRef polilinee As List(Of List(Of GCadPoint)), ByRef puntiLiberi As List(Of GCadPoint), origine0 As Boolean)

        Dim polilineaChiusa As Boolean = False
        Dim verticiPolilinea As Boolean = False
        Dim puntoLibero As Boolean = False
        Dim entitySection As Boolean = False

        Dim voidLine As String = ""
        Dim line As String
        Dim p As GCadPoint = Nothing
        Dim pl As List(Of GCadPoint) = Nothing


        Dim minX As Single = Single.MaxValue
        Dim minY As Single = Single.MaxValue
        Dim minZ As Single = Single.MaxValue

        ' apertura in lettura di un file
        Using sr As New StreamReader(percorso)
            While True
                voidLine = sr.ReadLine
                If voidLine Is Nothing Then
                    Exit While
                End If
                voidLine = voidLine.Trim()
                line = sr.ReadLine
                If line Is Nothing Then
                    ' A group code with no value line means the pairs are out of step, and the
                    ' IOException ends the import through the caller's error handler.
                    Throw New IOException
                End If
                line = line.Trim().ToUpper()
                If voidLine = "2" AndAlso line = "ENTITIES" Then
                    entitySection = True
                End If
                If entitySection Then
                    Select Case voidLine
                        ' Code 10 starts a new point. Inside a polyline, the point built so far is
                        ' complete, so it is stored first.
                        Case "10"
                            If polilineaChiusa AndAlso p IsNot Nothing Then
                                pl.Add(p)
                                If p.x < minX Then
                                    minX = p.x
                                End If
                                If p.y < minY Then
                                    minY = p.y
                                End If
                                If p.z < minZ Then
                                    minZ = p.z
                                End If
                            End If
                            p = New GCadPoint(CSng(Math.Round(ValR(line), 8)), 0, 0)
                        Case "20"
                            ' GCadPoint is rebuilt so that only Y changes; code 30 does the same
                            ' for Z.
                            p = New GCadPoint(p.x, CSng(Math.Round(ValR(line), 8)), p.z)
                        Case "30"
                            p = New GCadPoint(p.x, p.y, CSng(Math.Round(ValR(line), 8)))
                        Case "0"
                            ' An old-style POLYLINE gives its vertices as VERTEX entities. The point
                            ' read before the first is the header's, not a vertex; each vertex is
                            ' stored when the next one's code 10 or the closing SEQEND comes.
                            If polilineaChiusa AndAlso line = "VERTEX" Then
                                If Not verticiPolilinea Then p = Nothing
                                verticiPolilinea = True
                                Exit Select
                            End If
                            ' Any other entity start ends the one before: a pending polyline gets
                            ' its last vertex and is added only if it has a point pending, and a
                            ' POINT entity adds its single coordinate.
                            If polilineaChiusa AndAlso p IsNot Nothing Then
                                pl.Add(p)
                                If p.x < minX Then
                                    minX = p.x
                                End If
                                If p.y < minY Then
                                    minY = p.y
                                End If
                                If p.z < minZ Then
                                    minZ = p.z
                                End If
                                polilinee.Add(pl)
                                pl = Nothing
                            ElseIf puntoLibero Then
                                puntiLiberi.Add(p)
                                If p.x < minX Then
                                    minX = p.x
                                End If
                                If p.y < minY Then
                                    minY = p.y
                                End If
                                If p.z < minZ Then
                                    minZ = p.z
                                End If
                            End If
                            polilineaChiusa = False
                            verticiPolilinea = False
                            puntoLibero = False
                            p = Nothing
                            ' Contains matches both POLYLINE and LWPOLYLINE. Every such entity
                            ' becomes a region whatever its closed flag, since group code 70 is
                            ' never read.
                            If line.Contains("POLYLINE") Then
                                polilineaChiusa = True
                                pl = New List(Of GCadPoint)
                            ElseIf line = "POINT" Then
                                puntoLibero = True
                            ElseIf line = "ENDSEC" Then
                                entitySection = False
                            End If
                    End Select
                End If
            End While
        End Using
        ' Each axis is shifted by its minimum so that the lowest stored coordinate becomes 0. For
        ' example, x values 105 and 120 become 0 and 15. Fields are changed in place, which works
        ' because GCadPoint is a reference type.
        If origine0 Then
            ' Setta l'origine in modo che parta da x=0 y=0
            For Each point As GCadPoint In puntiLiberi
                point.x -= minX
                point.y -= minY
                point.z -= minZ
            Next
            For Each poly As List(Of GCadPoint) In polilinee
                For Each point As GCadPoint In poly
                    point.x -= minX
                    point.y -= minY
                    point.z -= minZ
                Next
            Next
        End If
    End Sub

End Class
