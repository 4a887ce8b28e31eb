' Draws finite-element analysis results on a CAD canvas and paints a matching colour legend into a
' picture box. The constructor copies counts and result grids from a RisultatiAnalisi and builds
' the model arrays through the GeneraG_* calls. Each Disegna call then clears the document and
' picks a plot routine from the plot type. It adds the liner, bolt and geosynthetic overlays the
' drawing options ask for, filtered by construction stage, then redraws and draws the legend.
' Zmin, Zmax and testoFase are shared fields: the legend reads the range left by the chosen
' branch, and the overlays read the phase text that Disegna last set.
Imports System.Security.Permissions
Imports Geostru
Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad.GeoStruCad.Objects
Imports System.Runtime.Versioning
Imports DaltaBex.Strutture

<SupportedOSPlatform("windows")>
Partial Public Class DisegnoRisultati

#Region "Costanti"
    Const RotireX As Single = 0
    ''' <summary>
    ''' RotireY is a field, not a Const like its neighbours, so it can be reassigned; it starts at
    ''' -π/2.
    ''' </summary>
    Private RotireY As Single = -Math.PI / 2
    Const RotireZ As Single = 0
    Const AlfaOblic As Single = Math.PI / 2
    ''' <summary>
    ''' VB's "/" is floating-point division, so this is 0.5, not 0.
    ''' </summary>
    Const RazaOblic As Single = 1 / 2
#End Region

#Region "Variabili"
    Private NrNoduri As Integer
    Private NoRegions As Short
    Private NrElemente As Integer
    Private ElementType As Short
    Private Analysis As Short
    Private Number_OF_EARTHQUAKES As Short
    Private Stare As Short
    ''' <summary>
    ''' Result grids are filled once by the constructor and read by the plot routines on every
    ''' Disegna call.
    ''' </summary>
    Private frm_GaussSTresses_VSFlexGrid2(,) As Object
    Private frm_Strains_VSFlexGrid2(,) As Object
    Private frm_Displacements_VSFlexGrid1(,) As Double
    Private frm_GroundWaterTable_VSFlexGrid2(,) As Object
    Private frm_GaussSTresses_VSFlexGrid1(,) As Object

    Private NMODES As Short
    Private frm_ModalShapes_VSFlexGrid1(,) As Object

    ''' <summary>
    ''' Model arrays are built once by the constructor; the overlay loops run from index 1, so entry
    ''' 0 of each array is never drawn.
    ''' </summary>
    Private G_StageConstruction() As Staged_Type
    Private G_Material() As Material_Type
    Private G_Nodes() As Node_Type
    Private G_Elements() As Element_Type
    Private G_LinerNodes() As NodeLiner_Type ' Nodes of the liner elments
    Private G_LinerElements() As Liner_Element_Type ' liner elements
    Private G_Geosynthetics() As Geosynthetic_Element_Type
    Private G_BoltElements() As Bolt_Element_Type
    Private G_BoltSegments() As DaltaBex.Strutture.BoltSegments
    Private G_BeamMaterial() As BeamMaterial_Type
    Private MonitorisedNodes() As Short

    ''' <summary>
    ''' Value range of the current plot. Disegna hands them to DrawColorScale after the chosen
    ''' branch has run, so the legend shows whatever range that branch left here.
    ''' </summary>
    Dim Zmin, Zmax As Double
    Dim ZD() As Double
    Dim ResultsPlot_ShowBedRock As Boolean
    Private SismaSelezionato As Integer
    ''' <summary>
    ''' Reset to 0 by the constructor as well as here.
    ''' </summary>
    Private frm_ResultsPlot_FlaRegionBedRock_Text As Double = 0
    Private NLiv As Integer
    ''' <summary>
    ''' Starting phase text; Disegna replaces it on every call before any overlay reads it.
    ''' </summary>
    Dim testoFase As String = sf(22663) ' solo soluzioni
    Dim zLbl() As zLbl_Type

#End Region

#Region "Variabili di Classe Ereditate"
    Public TIL(,) As Integer
    Private cad As Geostru.xDirectCad.Canvas
    Private piccolor As Windows.Forms.PictureBox
    Const NTCol As Integer = 256

    ''' <summary>
    ''' Shared, so every instance and every legend sees the same three 201-entry tables (indices 0
    ''' to 200); Disegna passes all three to DrawColorScale.
    ''' </summary>
    Public Shared RColor(0 To 200) As Short, GColor(0 To 200) As Short, BColor(0 To 200) As Short
#End Region

#Region "costruttore e metodi pubblici"
    ''' <summary>
    ''' Returns the same module-level options object that Disegna also reads directly as
    ''' Module_Dati.opzioniDisegno.
    ''' </summary>
    Private Function opzDis() As OpzioniDisegnoLavagna
        Return Module_Dati.opzioniDisegno
    End Function

    ''' <summary>
    ''' Takes the canvas to draw on, the analysis results to show and the picture box that receives
    ''' the colour legend.
    ''' </summary>
    Public Sub New(ByVal cad As Geostru.xDirectCad.Canvas, ByVal risultati As DaltaBex.Solver.RisultatiAnalisi, ByVal piccolor As Windows.Forms.PictureBox)

        Me.cad = cad
        Me.piccolor = piccolor

        NrNoduri = risultati.NrNoduri
        NoRegions = risultati.NoRegions
        NrElemente = risultati.NrElemente
        ElementType = risultati.ElementType
        Analysis = risultati.Analysis
        ' The earthquake count comes from the module's accelerogram list, not from the results
        ' object.
        Number_OF_EARTHQUAKES = Module_Dati.accelerogrammi.Count
        Stare = risultati.Stare
        frm_GaussSTresses_VSFlexGrid2 = risultati.Frm_GaussSTresses_VSFlexGrid2
        frm_Strains_VSFlexGrid2 = risultati.Frm_Strains_VSFlexGrid2
        frm_Displacements_VSFlexGrid1 = risultati.Frm_Displacements_VSFlexGrid1
        frm_Displacements_VSFlexGrid2 = risultati.Frm_Displacements_VSFlexGrid2
        frm_GaussSTresses_VSFlexGrid1 = risultati.Frm_GaussSTresses_VSFlexGrid1
        frm_GroundWaterTable_VSFlexGrid2 = risultati.Frm_GroundWaterTable_VSFlexGrid2
        frm_ModalShapes_VSFlexGrid1 = risultati.Frm_ModalShapes_VSFlexGrid1
        NMODES = risultati.NMODES

        ' Order matters: G_Nodes must exist before G_LinerNodes is built from it, and G_LinerNodes
        ' before G_LinerElements.
        G_StageConstruction = GeneraG_StageConstruction()
        G_Material = GeneraG_Material()
        G_Nodes = GeneraG_Nodes()
        G_Elements = GeneraG_Elements()
        G_LinerNodes = GeneraG_LinerNodes(G_Nodes)
        G_LinerElements = GeneraG_LinerElements(G_LinerNodes)
        G_Geosynthetics = GeneraG_Geosynthetics()
        G_BoltElements = GeneraG_BoltElements()
        ' Bolt segments come straight from the results; the other element arrays are generated.
        G_BoltSegments = risultati.G_BoltSegments
        G_BeamMaterial = GeneraG_BeamMaterial()
        MonitorisedNodes = GeneraMonitorisedNodes()

        SismaSelezionato = 0
        frm_ResultsPlot_FlaRegionBedRock_Text = 0

    End Sub

    ''' <summary>
    ''' Draws one plot of the given type for phase fase. It sets the phase text used by the
    ''' overlays, runs the matching plot branch, adds the optional overlays, internal forces and
    ''' monitored nodes, refreshes the view and finally draws the legend.
    ''' </summary>
    Public Sub Disegna(ByRef PlotType As EPLOTRESULT_TYPE, caption As String, fase As Integer, sismaSelezionato As Integer, zoomAll As Boolean)
        Dim NODO As Node_Type


        ' Makes this canvas the default drawing target and clears the previous plot, so each call
        ' starts from an empty document.
        cad.ActiveDocument.SetAsDefaultCad()
        cad.ActiveDocument.Cls()


        Me.SismaSelezionato = sismaSelezionato
        ' This replaces the phase text on every call; the liner, bolt and geosynthetic overlays
        ' compare it with each stage label to choose the visible stage.
        testoFase = df.sf(22868) & fase.ToString  ' solo fase

        Dim captiontext As String = ""

        ' Select Case takes the first matching branch, so the order of the range tests below
        ' decides which codes reach which branch.
        Select Case PlotType
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_INDEFORMATA
                ' Plain mesh plots have no value range; with Zmin = Zmax = 0 the legend step
                ' passed to DrawColorScale is 0.
                Zmin = 0
                Zmax = 0
                ColorScale(Zmin, Zmax)
                UndeformedNormal()
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_DEFORMATA
                Zmin = 0
                Zmax = 0
                ColorScale(Zmin, Zmax)
                DeformedNormal()
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_INDEFORMATACOLORATA
                Zmin = 0
                Zmax = 0
                ColorScale(Zmin, Zmax)
                UndeformedColoured()
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_DEFORMATACOLORATA
                Zmin = 0
                Zmax = 0
                ColorScale(Zmin, Zmax)
                DeformedColoured()
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMAX
                ' Stress, pore-pressure and water-table captions append sf(22877) to the caller's
                ' caption.
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(22874)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMAY
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(22850)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMAXY
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(22896)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMA1
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(20382)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMA2
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(20384)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_VONMISES
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(19533)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILONX
                ' Strain captions replace the caller's caption with the component label instead of
                ' appending to it.
                captiontext = sf(19557)
                Dim Str As Object = sf(19557)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILONY
                captiontext = sf(19567)
                Dim Str As Object = sf(19567)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILONXY
                captiontext = sf(19487)
                Dim Str As Object = sf(19487)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILON1
                captiontext = sf(19653)
                Dim Str As Object = sf(19653)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILON2
                captiontext = sf(19836)
                Dim Str As Object = sf(19836)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_MAXSHEAR
                ' Maximum shear keeps the caller's caption unchanged.
                captiontext = caption
                Dim Str As Object = sf(17802)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPX
                captiontext = caption & sf(17830)
                Dim Str As Object = sf(17836)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPy
                captiontext = caption & sf(17830)
                Dim Str As Object = sf(31319)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPTOT
                captiontext = caption & sf(17830)
                Dim Str As Object = sf(31326)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_TOTALHEAD
                captiontext = caption & sf(31335)
                Dim Str As Object = sf(29293)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_POREPRESSURE
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(28910)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_GWT
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(30319)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_PRESSUREHEADS
                captiontext = caption & sf(22877)
                Dim Str As Object = sf(30238)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_FLOWRATE
                captiontext = caption & sf(30400)
                Dim Str As Object = sf(30408)
                SmoothStresses_Displacements(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_TOTALVELOCITY
                captiontext = caption & sf(30450)
                Dim Str As Object = sf(30459)
                SmoothStresses_Displacements(Str)

            ' Velocity vectors reuse the displacement-vector routine with their own label.
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_VELOCITYVECTOR
                captiontext = caption & sf(30450)
                DrawDisplVectors(sf(30529))

            ' Must stay before the "> 1000" test, or codes above 2000 would be caught there.
            ' Example: PlotType 2005 gives ID 5 for DrawSeismicVectors.
            Case Is > 2000

                Dim ID As Short = PlotType - 2000


                captiontext = caption


                DrawSeismicVectors(ID)

            ' Example: PlotType 1003 gives ID 3, and the smoothed plot is labelled sf(30569)
            ' followed by "3".
            Case Is > 1000

                Dim ID As Short = PlotType - 1000

                captiontext = caption

                Dim Str As Object = sf(30569) & ID
                SmoothStresses_Displacements(Str)

            ' This and the named cases after it are only reached when their values are 1000 or
            ' below, because the range tests above come first.
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPLVECT

                captiontext = caption & sf(26674) & Lr(52594, sf(26687)) & sf(26658)
                DrawDisplVectors(sf(26668))

            ' Element-centre stress plots pass a String label to StressesAtCenter_New instead of
            ' the Object used by the smoothed plots.
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMAX
                captiontext = caption & sf(22877)
                Dim Str As String = sf(26830)
                StressesAtCenter_New(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMAy
                captiontext = caption & sf(22877)
                Dim Str As String = sf(28626)
                StressesAtCenter_New(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMAXY
                captiontext = caption & sf(22877)
                Dim Str As String = sf(28607)
                StressesAtCenter_New(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMA1
                captiontext = caption & sf(22877)
                Dim Str As String = sf(28587)
                StressesAtCenter_New(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMA2
                captiontext = caption & sf(22877)
                Dim Str As String = sf(27739)
                StressesAtCenter_New(Str)
            Case EPLOTRESULT_TYPE.ID_PLOTRESULT_EVONMISSES
                captiontext = caption & sf(22877)
                Dim Str As String = sf(27954)
                StressesAtCenter_New(Str)

        End Select

        ' Overlays are drawn after the main plot so they sit on top of it; the argument 1 selects
        ' the 1000 multiplier inside each routine.
        If Module_Dati.opzioniDisegno.OD_ElementiLineari Then ViewLinerElements(1) '«vedo gli elementi lineari
        If Module_Dati.opzioniDisegno.OD_Chiodi Then ViewBoltElements(1)
        If Module_Dati.opzioniDisegno.OD_Geosintetici Then ViewGeosynthetics(1)

        ' When internal forces are drawn, the overlays skip their element labels.
        If Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne Then
            DisegnaForzeInterne()
        End If
        ' Monitored nodes depend on a flag of the results form, not on the drawing options.
        If Form_Risultati.ResultsPlot_ShowSpectru Then DisegnaNodimonitorizzati()

        ' ZoomAll refits the view to the whole drawing; otherwise the document is redrawn with
        ' DrawAll.
        If zoomAll Then cad.ZoomAll() Else cad.ActiveDocument.DrawAll()

        ' Legend step = range / (levels - 1). Example: Zmin 0, Zmax 100 and 11 levels give a step
        ' of 10.
        DrawColorScale(captiontext, piccolor, opzDis().PlotResult_NumeroLivelli, RColor, GColor, BColor, True, Zmin, (Zmax - Zmin) / (opzDis().PlotResult_NumeroLivelli - 1))

        ' Lets pending window messages run before the legend box is repainted.
        Windows.Forms.Application.DoEvents()
        Try
            ' Any exception from refreshing the legend box is ignored, so a failed repaint does
            ' not abort the drawing.
            piccolor.Refresh()
        Catch ex As Exception

        End Try

    End Sub
#End Region

#Region "elementi aggiuntivi"

    ''' <summary>
    ''' Draws each geosynthetic whose stage is visible as a thick line between its two mesh nodes,
    ''' taken from G_Nodes. Unless internal forces are shown, it labels each line with its index at
    ''' the midpoint.
    ''' </summary>
    Public Sub ViewGeosynthetics(ByRef Forma As Double)
        Dim Scala As Single = 1
        Dim Mostra As Integer = 1
        Dim Xs As Double, Ys As Double
        Dim X2 As Double, Y2 As Double, X1 As Double, Y1 As Double, Colore As String
        Dim Offset_Origine_Sezione_X As Double, Offset_Origine_Sezione_Y As Double
        Dim R(0 To 2) As PointF
        Dim P(0 To 2) As Point
        Dim Moltiplicatore As Double
        Static Str As String
        ' Forma 2 keeps scale 1; any other value, including the 1 passed by Disegna, scales by
        ' 1000.
        If Forma = 2 Then Moltiplicatore = Scala Else Moltiplicatore = 1000


        Dim stop_nodo As Boolean = False

        Dim VisibleLinerStage As Short = 0


        ' Geosintetici
        On Error Resume Next

        ' Looks for a stage whose label matches the phase text. The loop does not stop early, so
        ' if several match, the last one wins; if none match, VisibleLinerStage stays 0.
        For FaseCostruttivaDestra = 1 To UBound(G_StageConstruction)


            If TestoFase = sf(25251) & FaseCostruttivaDestra Then VisibleLinerStage = FaseCostruttivaDestra


        Next


        For I As Integer = 1 To UBound(G_Geosynthetics)

            ' A single entry with both node indices 0 means no geosynthetic is defined, so nothing
            ' is drawn.
            If UBound(G_Geosynthetics) = 1 And G_Geosynthetics(I).Nodes(1) = 0 And G_Geosynthetics(I).Nodes(2) = 0 Then Exit Sub ' non è attivato alcun geosintetico

            ' Stage 0 (no match) shows every element. Otherwise only elements up to that stage
            ' show: with stage 3 matched, elements of stages 1 to 3 are drawn and stage 4 is
            ' skipped.
            If G_Geosynthetics(I).Stage <= VisibleLinerStage Or VisibleLinerStage = 0 Then
                stop_nodo = True
            Else
                stop_nodo = False
            End If

            If stop_nodo Then

                ' When MaterialType is 0, Colore is not assigned and keeps the colour of the
                ' previous drawn element.
                If G_Geosynthetics(I).MaterialType <> 0 And Mostra = 1 Then Colore = G_BeamMaterial(G_Geosynthetics(I).MaterialType).color

                On Error Resume Next
                X1 = G_Nodes(G_Geosynthetics(I).Nodes(1)).x * Moltiplicatore
                Y1 = G_Nodes(G_Geosynthetics(I).Nodes(1)).Y * Moltiplicatore
                X2 = G_Nodes(G_Geosynthetics(I).Nodes(2)).x * Moltiplicatore
                Y2 = G_Nodes(G_Geosynthetics(I).Nodes(2)).Y * Moltiplicatore

                ' A non-positive node index zeroes the scaled coordinates instead of using them.
                If G_Geosynthetics(I).Nodes(1) > 0 And G_Geosynthetics(I).Nodes(2) > 0 Then
                Else
                    X1 = 0
                    Y1 = 0
                    X2 = 0
                    Y2 = 0
                End If

                ' The CAD line and its label use these unscaled node coordinates.
                Dim XN As Double = G_Nodes(G_Geosynthetics(I).Nodes(1)).x
                Dim YN As Double = G_Nodes(G_Geosynthetics(I).Nodes(1)).Y
                Dim XT As Double = G_Nodes(G_Geosynthetics(I).Nodes(2)).x
                Dim YT As Double = G_Nodes(G_Geosynthetics(I).Nodes(2)).Y

                ' The first call writes into Xs/Ys, and the second writes into X1/Y1, overwriting
                ' the first endpoint's scaled values.
                SchimbaCoordonate(X1, Y1, Xs, Ys, Offset_Origine_Sezione_X, Offset_Origine_Sezione_Y)
                SchimbaCoordonate(X2, Y2, X1, Y1, Offset_Origine_Sezione_X, Offset_Origine_Sezione_Y)

                With cad.ActiveDocument

                    .SetAsDefaultCad()

                    R(1).X = Xs
                    R(1).Y = Ys
                    R(2).X = X1
                    R(2).Y = Y1

                    ' The ValR result is read as an OLE colour; the line width is set in pixels,
                    ' so it stays constant when zooming.
                    Dim l As Objects.GCadLine = cad.ActiveDocument.dwLine(XN, YN, XT, YT, ColorTranslator.FromOle(ValR(Colore)), Drawing2D.DashStyle.Solid)

                    l.LineWidth = Module_Dati.opzioniDisegno.DimensioneLineeInEvidenza

                    l.IsPixelWidth = True
                    l = Nothing
                    ' The label is the sf(25430) prefix plus the element index, placed at the
                    ' segment midpoint.
                    If Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne = False Then cad.ActiveDocument.dwPrint(sf(25430) & I.ToString, PuntoMedio(New PointF(XN, YN), New PointF(XT, YT)).X, PuntoMedio(New PointF(XN, YN), New PointF(XT, YT)).Y, Module_Dati.opzioniDisegno.AltezzaTesti, 0, Color.Black)

                End With

            End If

        Next I

    End Sub

    ''' <summary>
    ''' Draws each bolt whose stage is visible, using the end coordinates stored on the bolt itself
    ''' rather than node indices. Visibility follows the same stage rule as geosynthetics, and each
    ''' bolt is labelled with its index.
    ''' </summary>
    Private Sub ViewBoltElements(ByRef Forma As Double)
        Dim Scala As Single = 1
        Dim Mostra As Integer = 1
        Dim Xs As Double, Ys As Double
        Dim X2 As Double, Y2 As Double, X1 As Double, Y1 As Double, Colore As String = ""
        Dim Offset_Origine_Sezione_X As Double, Offset_Origine_Sezione_Y As Double
        Dim R(0 To 2) As PointF
        Dim P(0 To 2) As Point
        Dim Moltiplicatore As Double
        Static Str As String
        If Forma = 2 Then Moltiplicatore = Scala Else Moltiplicatore = 1000

        Dim stop_nodo As Boolean = False

        Dim VisibleLinerStage As Short = 0

        stop_nodo = False


        On Error Resume Next

        ' Matches the phase text against the bolt stage prefix sf(25381); no match leaves stage 0,
        ' which shows all bolts.
        For FaseCostruttivaDestra = 1 To UBound(G_StageConstruction)
            If TestoFase = sf(25381) & FaseCostruttivaDestra Then VisibleLinerStage = FaseCostruttivaDestra
        Next

        For I As Integer = 1 To UBound(G_BoltElements)

            If G_BoltElements(I).Stage <= VisibleLinerStage Or VisibleLinerStage = 0 Then
                stop_nodo = True
            Else
                stop_nodo = False
            End If

            If stop_nodo Then

                ' Colore starts as "", so bolts before the first one with a material use that
                ' value's colour; later ones reuse the last assigned colour.
                If G_BoltElements(I).MaterialType <> 0 And Mostra = 1 Then Colore = G_BeamMaterial(G_BoltElements(I).MaterialType).color

                On Error Resume Next
                ' Bolt ends are read from x(1)/Y(1) and x(2)/Y(2) of the element.
                X1 = G_BoltElements(I).x(1)
                Y1 = G_BoltElements(I).Y(1)
                X2 = G_BoltElements(I).x(2)
                Y2 = G_BoltElements(I).Y(2)

                Dim XN As Double = G_BoltElements(I).x(1)
                Dim YN As Double = G_BoltElements(I).Y(1)
                Dim XT As Double = G_BoltElements(I).x(2)
                Dim YT As Double = G_BoltElements(I).Y(2)

                ' Only these scaled copies go through SchimbaCoordonate; the drawn line uses
                ' XN..YT.
                X1 *= Moltiplicatore
                Y1 *= Moltiplicatore
                X2 *= Moltiplicatore
                Y2 *= Moltiplicatore

                SchimbaCoordonate(X1, Y1, Xs, Ys, Offset_Origine_Sezione_X, Offset_Origine_Sezione_Y)
                SchimbaCoordonate(X2, Y2, X1, Y1, Offset_Origine_Sezione_X, Offset_Origine_Sezione_Y)


                With cad.ActiveDocument

                    .SetAsDefaultCad()

                    R(1).X = Xs
                    R(1).Y = Ys
                    R(2).X = X1
                    R(2).Y = Y1


                    ' Same styling as the other overlays: material colour, highlight width,
                    ' pixel-based.
                    Dim l As Objects.GCadLine = cad.ActiveDocument.dwLine(XN, YN, XT, YT, ColorTranslator.FromOle(ValR(Colore)), Drawing2D.DashStyle.Solid)
                    l.LineWidth = Module_Dati.opzioniDisegno.DimensioneLineeInEvidenza
                    l.IsPixelWidth = True
                    l = Nothing

                    ' The label is the sf(25564) prefix plus the bolt index at the midpoint, shown
                    ' only when internal forces are off.
                    If Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne = False Then cad.ActiveDocument.dwPrint(sf(25564) & I.ToString, PuntoMedio(New PointF(XN, YN), New PointF(XT, YT)).X, PuntoMedio(New PointF(XN, YN), New PointF(XT, YT)).Y, Module_Dati.opzioniDisegno.AltezzaTesti, 0, Color.Black)

                End With

            End If

        Next I

    End Sub


    ''' <summary>
    ''' Draws each liner element whose stage is visible, as a line between its two liner nodes
    ''' looked up in G_LinerNodes, and labels it with its index unless internal forces are shown.
    ''' </summary>
    Public Sub ViewLinerElements(ByRef Forma As Double)

        Dim Mostra As Integer = 1
        Dim Scala As Single = 1
        Dim Xs As Double, Ys As Double, X1 As Double, Y1 As Double, X2 As Double, Y2 As Double, Colore As String
        Dim Offset_Origine_Sezione_X As Double, Offset_Origine_Sezione_Y As Double
        Dim R(0 To 2) As PointF
        Dim P(0 To 2) As Point
        Dim Moltiplicatore As Double
        Static Str As String

        If Forma = 2 Then Moltiplicatore = Scala Else Moltiplicatore = 1000


        ' Liners take the phase text set by Disegna.
        Dim TestoFase As String = Me.testoFase


        Dim stop_nodo As Boolean = False

        Dim VisibleLinerStage As Short = 0

        ' liner
        On Error Resume Next

        ' Liner stage labels use the prefix sf(24887); no match leaves stage 0, which shows all
        ' liners.
        For FaseCostruttivaDestra = 1 To UBound(G_StageConstruction)

            If TestoFase = sf(24887) & FaseCostruttivaDestra Then VisibleLinerStage = FaseCostruttivaDestra

        Next

        ' The default canvas is set once here for all liners, whereas the other overlays set it
        ' once per element.
        With cad.ActiveDocument
            .SetAsDefaultCad()

            For I As Integer = 1 To UBound(G_LinerElements)


                ' Same visibility rule as bolts and geosynthetics: stage 0 shows all, otherwise
                ' stages up to the matched one.
                If G_LinerElements(I).Stage <= VisibleLinerStage Or VisibleLinerStage = 0 Then
                    stop_nodo = True
                Else
                    stop_nodo = False
                End If


                If stop_nodo Then

                    ' Colore is not initialised, so liners without a material reuse the last
                    ' assigned colour.
                    If G_LinerElements(I).MaterialType <> 0 And Mostra = 1 Then Colore = G_BeamMaterial(G_LinerElements(I).MaterialType).color

                    On Error Resume Next
                    ' Here the first liner node goes into X2/Y2 and the second into X1/Y1, the
                    ' reverse of the geosynthetic routine.
                    X2 = G_LinerNodes(G_LinerElements(I).LNodes(1)).x * Moltiplicatore
                    Y2 = G_LinerNodes(G_LinerElements(I).LNodes(1)).Y * Moltiplicatore
                    X1 = G_LinerNodes(G_LinerElements(I).LNodes(2)).x * Moltiplicatore
                    Y1 = G_LinerNodes(G_LinerElements(I).LNodes(2)).Y * Moltiplicatore

                    Dim XN As Double = G_LinerNodes(G_LinerElements(I).LNodes(1)).x
                    Dim YN As Double = G_LinerNodes(G_LinerElements(I).LNodes(1)).Y

                    Dim XT As Double = G_LinerNodes(G_LinerElements(I).LNodes(2)).x
                    Dim YT As Double = G_LinerNodes(G_LinerElements(I).LNodes(2)).Y

                    SchimbaCoordonate(X2, Y2, Xs, Ys, Offset_Origine_Sezione_X, Offset_Origine_Sezione_Y)
                    SchimbaCoordonate(X1, Y1, X2, Y2, Offset_Origine_Sezione_X, Offset_Origine_Sezione_Y)

                    R(1).X = Xs
                    R(1).Y = Ys
                    R(2).X = X2
                    R(2).Y = Y2

                    ' The drawn line runs from the first liner node (XN, YN) to the second (XT,
                    ' YT).
                    Dim l As Objects.GCadLine = cad.ActiveDocument.dwLine(XN, YN, XT, YT, ColorTranslator.FromOle(ValR(Colore)), Drawing2D.DashStyle.Solid)
                    l.LineWidth = Module_Dati.opzioniDisegno.DimensioneLineeInEvidenza
                    l.IsPixelWidth = True
                    l = Nothing

                    ' The label is the sf(25036) prefix plus the liner index at the midpoint,
                    ' shown only when internal forces are off.
                    If Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne = False Then cad.ActiveDocument.dwPrint(sf(25036) & I.ToString, PuntoMedio(New PointF(XN, YN), New PointF(XT, YT)).X, PuntoMedio(New PointF(XN, YN), New PointF(XT, YT)).Y, Module_Dati.opzioniDisegno.AltezzaTesti, 0, Color.Black)

                End If

            Next i


        End With

    End Sub

#End Region

End Class
