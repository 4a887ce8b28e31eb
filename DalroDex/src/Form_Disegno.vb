#Region "Imports"
Imports System.Linq
Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad.GeoStruCad.Objects
Imports Tipologie = DalroDex.Form_SceltaSelezione.Tipologie

#End Region

''' <summary>
''' The drawing tab: the model drawn on Canvas1 for the current stage, the generic selection and the
''' tools that pick or add objects with the mouse (Form_Disegno.Mouse.vb).
''' </summary>
Partial Public Class Form_Disegno

  Public Enum Tools
    T_None
    T_Distanza
    T_SelezioneGenericaPoligono
    T_SelezionaNodoSingolo
    T_SelezionaNodiRettangolo
    T_Falda
    T_FaldaEdit
    T_Chiodo
    T_CarichiDistribuiti
    T_Geosintetico
    T_ElementoLiner
    T_ZoomFineStra
  End Enum

  Private ReadOnly mdi As MdiForm1
  Private _tool As Tools = Tools.T_None

  ''' <summary>
  ''' One list per object type, each holding indices into the matching Module_Dati list (for nodes
  ''' and plane elements, into nodi and elementiPiani). Every key is present from the start.
  ''' </summary>
  Public ReadOnly selezioneGenerica As New Dictionary(Of Tipologie, List(Of Integer))

  ''' <summary>
  ''' Kept for the life of the tab, so the type chosen last is offered again.
  ''' </summary>
  Public form_SceltaSelezione As New Form_SceltaSelezione

  Public Sub New(mdi As MdiForm1)
    ' La chiamata è richiesta da Progettazione Windows Form.
    InitializeComponent()
    Me.mdi = mdi
    Module_Utility.TranslateForm(Me)
    For Each t As Tipologie In [Enum].GetValues(GetType(Tipologie))
      selezioneGenerica.Add(t, New List(Of Integer))
    Next
  End Sub

#Region "Proprietà e interfaccia"

  ''' <summary>
  ''' Every assignment drops the clicks of the tool in progress, puts back the cross cursor and
  ''' shows the tool's name in the status bar.
  ''' </summary>
  Public Property Tool As Tools
    Get
      Return _tool
    End Get
    Set(value As Tools)
      puntiClick.Clear()
      nodiClick.Clear()
      elementiClick.Clear()
      angoloRettangolo = Nothing
      nodoFaldaInModifica = -1
      _tool = value
      ' The zoom window is the canvas's own right-button window, switched on only for this tool.
      Canvas1.ZoomRWindow = (value = Tools.T_ZoomFineStra)
      Canvas1.Cursor = Cursors.Cross
      mdi.AggiornaToolStatusBar(NomeTool(value))
      Canvas1.Invalidate()
    End Set
  End Property

  Public Sub ClearSelezioneGenerica()
    For Each l As List(Of Integer) In selezioneGenerica.Values
      l.Clear()
    Next
  End Sub

  ''' <summary>
  ''' Empties every selection list but the one of the given type. Its one caller (MdiForm1
  ''' EliminaSelezione) passes Nodi after removing the selected objects of the other types, whose
  ''' indices then no longer point at the same objects.
  ''' </summary>
  Public Sub DeselezionaSelezioneGenerica(tipologiaDaMantenere As Tipologie)
    For Each t As Tipologie In selezioneGenerica.Keys
      If t <> tipologiaDaMantenere Then selezioneGenerica(t).Clear()
    Next
  End Sub

  Public Function GetMdi() As MdiForm1
    Return mdi
  End Function

  Public Function GetCanvas() As Geostru.xDirectCad.Canvas
    Return Canvas1
  End Function

  ''' <summary>
  ''' Stage given to the dialogs: the current one, or the first when the whole model is shown.
  ''' </summary>
  Private Function FaseDialogo() As Integer
    Return Math.Max(0, Math.Min(mdi.FaseCorrente, fasi.Count - 1))
  End Function

  Public Sub AggiungiVincoli()
    Dim selezionati As List(Of Integer) = selezioneGenerica(Tipologie.Nodi)
    If selezionati.Count = 0 Then Exit Sub
    Using f As New Form_Vincoli(New List(Of Integer)(selezionati), FaseDialogo())
      If f.ShowDialog(mdi) = DialogResult.OK Then FineAggiuntaSuNodi()
    End Using
  End Sub

  Public Sub AggiungiCarichi()
    Dim selezionati As List(Of Integer) = selezioneGenerica(Tipologie.Nodi)
    If selezionati.Count = 0 Then Exit Sub
    Using f As New Form_Carichi(Form_Carichi.Tipologie.Nodali, selezionati.ToArray, FaseDialogo())
      If f.ShowDialog(mdi) = DialogResult.OK Then FineAggiuntaSuNodi()
    End Using
  End Sub

  ''' <summary>
  ''' Adds the selected nodes not yet monitored, in the order they were selected.
  ''' </summary>
  Public Sub AggiungiNodimonitorizzati()
    Dim nuovi As List(Of Integer) = selezioneGenerica(Tipologie.Nodi).Where(Function(n) Not nodiMonitorizzati.Contains(n)).Distinct.ToList
    If nuovi.Count = 0 Then Exit Sub
    If Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then Exit Sub
    nodiMonitorizzati.AddRange(nuovi)
    FineAggiuntaSuNodi()
  End Sub

  ''' <summary>
  ''' After an object is added on the selected nodes they are deselected and the model redrawn.
  ''' </summary>
  Private Sub FineAggiuntaSuNodi()
    Tool = Tools.T_None
    selezioneGenerica(Tipologie.Nodi).Clear()
    Redraw(False)
  End Sub

  ''' <summary>
  ''' The report dialog builds the Word report; ReportXMLGenerator finds this tab among the open
  ''' forms and redraws it for each picture.
  ''' </summary>
  Public Sub CreaRelazione()
    Tool = Tools.T_None
    Using f As New Form_ReportSetting
      f.ShowDialog(mdi)
    End Using
  End Sub

#End Region

#Region "Oggetti del modello"

  ''' <summary>
  ''' Model list behind each selection type.
  ''' </summary>
  Private Function Lista(t As Tipologie) As IList
    Select Case t
      Case Tipologie.Nodi : Return nodi
      Case Tipologie.ElementiPiani : Return elementiPiani
      Case Tipologie.NodiFissi : Return nodiFissi
      Case Tipologie.SpostamentiAssegnati : Return spostamentiAssegnati
      Case Tipologie.Molle : Return molleElastiche
      Case Tipologie.AccelerazioniAssegnate : Return accelerazioniAssegnate
      Case Tipologie.ContorniSmorzanti : Return contorniSmorzanti
      Case Tipologie.VincoliIdraulici : Return vincoliIdraulici
      Case Tipologie.CarichiNodali : Return carichiNodali
      Case Tipologie.CarichiDistribuiti : Return carichiDistribuiti
      Case Tipologie.CarichiDinamici : Return carichiDinamici
      Case Tipologie.CarichiIdraulici : Return carichiIdraulici
      Case Tipologie.Chiodi : Return chiodi
      Case Tipologie.Falda : Return falda
      Case Tipologie.ElementiLineari : Return elementiLineari
      Case Tipologie.Geosintetici : Return geosintetici
      Case Else : Return nodiMonitorizzati
    End Select
  End Function

  ''' <summary>
  ''' Points that place an object: one for what sits on a node or a water-table point, two for
  ''' segments, the three corners for a plane element. Objects on a node are read late-bound
  ''' through NodeId (NodeID on some classes; late binding ignores case).
  ''' </summary>
  Private Function Geometria(t As Tipologie, i As Integer) As PointF()
    Dim o As Object = Lista(t)(i)
    Select Case t
      Case Tipologie.Nodi : Return {nodi(i)}
      Case Tipologie.ElementiPiani : Return Vertici(elementiPiani(i))
      Case Tipologie.CarichiDistribuiti : Return {nodi(o.NodeA), nodi(o.NodeB)}
      Case Tipologie.Chiodi : Return {CType(o.PointA, PointF), CType(o.PointB, PointF)}
      Case Tipologie.Falda : Return {New PointF(o.X, o.Y)}
      Case Tipologie.ElementiLineari, Tipologie.Geosintetici : Return {nodi(o.IdNodeA), nodi(o.IdNodeB)}
      Case Tipologie.Nodimonitorizzati : Return {nodi(CInt(o))}
      Case Else : Return {nodi(o.NodeId)}
    End Select
  End Function

  Private Shared Function Vertici(el As ElementoPiano) As PointF()
    ' Six-node elements keep their three corners first, so the outline is always the first three.
    Return el.IdNodes.Take(3).Select(Function(n) nodi(n)).ToArray
  End Function

  Private Shared Function Centro(pts As IList(Of PointF)) As PointF
    Return New PointF(pts.Average(Function(p) p.X), pts.Average(Function(p) p.Y))
  End Function

  ''' <summary>
  ''' Stage drawn: the current one, or -1 (whole model) when none or one that no longer exists.
  ''' </summary>
  Private Function FaseDisegno() As Integer
    Return If(mdi.FaseCorrente < fasi.Count, mdi.FaseCorrente, -1)
  End Function

  ''' <summary>
  ''' Whether an object is shown in the stage drawn: in its stage range, from its stage on, a plane
  ''' element while its region is not inactive; the whole model shows everything.
  ''' </summary>
  Private Function Attivo(o As Object) As Boolean
    Return Form_Dati.Attivo(o, FaseDisegno())
  End Function

  Private Function StatoElemento(el As ElementoPiano) As StatoRegione
    Dim f As Integer = FaseDisegno()
    If f < 0 Then Return StatoRegione.Attiva
    Return fasi(f).StatiRegioni(el.IdRegione)
  End Function

  ''' <summary>
  ''' Index of the first node within the canvas pick tolerance, or -1.
  ''' </summary>
  Private Function CercaNodo(p As PointF) As Integer
    Return Form_ProgettoAutomatico.FindPoint(nodi, p.X, p.Y, GetCadTolerance(Canvas1))
  End Function

  ''' <summary>
  ''' Index of the first shown plane element that contains the point, or -1.
  ''' </summary>
  Private Function CercaElemento(p As PointF) As Integer
    For i As Integer = 0 To elementiPiani.Count - 1
      If Attivo(elementiPiani(i)) AndAlso Module_Math.IsPointInPolygon(p, Vertici(elementiPiani(i)).ToList) Then Return i
    Next
    Return -1
  End Function

  ''' <summary>
  ''' Mesh nodes lying on segment a-b, ordered from a to b (both included), so that a structural
  ''' element drawn between two far nodes follows the element sides.
  ''' </summary>
  Private Function NodiSulSegmento(a As Integer, b As Integer) As List(Of Integer)
    Dim pa As PointF = nodi(a), pb As PointF = nodi(b)
    Dim dx As Double = pb.X - pa.X, dy As Double = pb.Y - pa.Y, l2 As Double = dx * dx + dy * dy
    Dim scarto As Double = Math.Sqrt(l2) * 0.0001
    Dim trovati As New List(Of KeyValuePair(Of Double, Integer))
    For i As Integer = 0 To nodi.Count - 1
      Dim t As Double = ((nodi(i).X - pa.X) * dx + (nodi(i).Y - pa.Y) * dy) / l2
      If i = a OrElse i = b OrElse t <= 0 OrElse t >= 1 Then Continue For
      If Math.Abs((nodi(i).X - pa.X) * dy - (nodi(i).Y - pa.Y) * dx) / Math.Sqrt(l2) < scarto Then trovati.Add(New KeyValuePair(Of Double, Integer)(t, i))
    Next
    Dim percorso As New List(Of Integer) From {a}
    percorso.AddRange(trovati.OrderBy(Function(k) k.Key).Select(Function(k) k.Value))
    percorso.Add(b)
    Return percorso
  End Function

#End Region

#Region "Disegno"

  ''' <summary>
  ''' Draws the model for mdi.FaseCorrente (-1 = whole model) as the drawing options say, then the
  ''' selection on top.
  ''' </summary>
  Public Sub Redraw(zoomAll As Boolean)
    ' The report redraws from its worker thread; the canvas is only touched on the UI thread.
    If InvokeRequired Then
      Invoke(New Action(Of Boolean)(AddressOf Redraw), zoomAll)
      Return
    End If
    Dim opz As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno
    Dim doc As DirectCAD = Canvas1.ActiveDocument
    doc.SetAsDefaultCad()
    doc.Cls()

    DisegnaElementiPiani(opz)
    If opz.OD_Regioni Then DisegnaRegioni(opz)
    If opz.OD_Nodi Then
      For i As Integer = 0 To nodi.Count - 1
        doc.dwCircle(nodi(i).X, nodi(i).Y, opz.DimensionePunti / 2, opz.ColoreBordoNodi, opz.ColoreNodi)
        If opz.OD_TestiNodi Then Testo((i + 1).ToString, nodi(i), opz.ColoreTestoNodi)
      Next
    End If
    If opz.OD_Falda Then DisegnaFalda(opz)
    DisegnaRinforzi(opz)
    DisegnaVincoli(opz)
    DisegnaCarichi(opz)
    If opz.OD_NodiMonitorizzati Then
      For i As Integer = 0 To nodiMonitorizzati.Count - 1
        Dim p As PointF = nodi(nodiMonitorizzati(i))
        Quadrato(p, opz.DimensionePunti, Color.Black, opz.ColoreNodimonitorizzati)
        Testo(OpzioniDisegnoLavagna.Sigla_NodiMonitorizzati & (i + 1).ToString, New PointF(p.X + opz.DimensionePunti, p.Y - opz.DimensionePunti), Color.Black)
      Next
    End If
    DisegnaSelezione(opz)

    If zoomAll Then
      Canvas1.ZoomAll()
    Else
      doc.DrawAll()
    End If
  End Sub

  ''' <summary>
  ''' Active elements take their material colour (their region's colour when regions are
  ''' highlighted), excavated ones the faint excavation colour; inactive ones are not drawn. Over a
  ''' reference image they are half transparent so the image shows through.
  ''' </summary>
  Private Sub DisegnaElementiPiani(opz As OpzioniDisegnoLavagna)
    Dim conImmagine As Boolean = mesh IsNot Nothing AndAlso mesh.ImmagineDiRiferimento IsNot Nothing
    For i As Integer = 0 To elementiPiani.Count - 1
      Dim el As ElementoPiano = elementiPiani(i)
      Dim colore As Color
      Select Case StatoElemento(el)
        Case StatoRegione.Attiva
          If opz.OD_Regioni Then
            colore = opz.coloriRegioni(el.IdRegione Mod opz.coloriRegioni.Length)
          ElseIf el.IdMaterial < materiali.Count Then
            colore = materiali(el.IdMaterial).Colore
          Else
            colore = Color.LightGray
          End If
        Case StatoRegione.Scavata
          colore = opz.ColoreElementiPianiScavati
        Case Else
          Continue For
      End Select
      Dim v As PointF() = Vertici(el)
      If opz.OD_ElementiPiani Then
        Dim p As GCadPoligon = Poligono(v, opz.ColoreBordoElementiPiani, colore)
        If conImmagine Then p.Transparency = 50
      End If
      If opz.OD_TestiElementiPiani Then Testo((i + 1).ToString, Centro(v), opz.ColoreTestoElementiPiani)
    Next
  End Sub

  ''' <summary>
  ''' Thick outline and number of each mesh region (the elements take the region colours).
  ''' </summary>
  Private Sub DisegnaRegioni(opz As OpzioniDisegnoLavagna)
    If mesh Is Nothing Then Exit Sub
    For i As Integer = 0 To mesh.Regioni.Count - 1
      If mesh.Regioni(i).IsHole Then Continue For
      Dim p As GCadPoligon = Poligono(mesh.Regioni(i).IDPoints.Select(Function(k) mesh.Punti(k)).ToArray, opz.ColoreBordoElementiPiani, Color.Transparent)
      p.BorderWidth = 3
      Dim c As PointF = CalcolaCentroInterno(p.PerimeterPoits)
      Canvas1.ActiveDocument.dwPrint("R" & (i + 1).ToString, c.X, c.Y, 12, 0, Color.Black).IsPixelFixed = True
    Next
  End Sub

  ''' <summary>
  ''' Water-table points added together share their stage range: each run of consecutive points
  ''' with one range is one line.
  ''' </summary>
  Private Sub DisegnaFalda(opz As OpzioniDisegnoLavagna)
    Dim tratto As New List(Of PointF)
    For i As Integer = 0 To falda.Count
      Dim chiudi As Boolean = i = falda.Count OrElse (i > 0 AndAlso (falda(i).FaseInizio <> falda(i - 1).FaseInizio OrElse falda(i).FaseFine <> falda(i - 1).FaseFine))
      If chiudi Then
        If tratto.Count > 1 Then
          Dim l As GCadPoligon = Canvas1.ActiveDocument.dwPolyLine(tratto.Select(Function(p) CDbl(p.X)).ToArray, tratto.Select(Function(p) CDbl(p.Y)).ToArray, tratto.Count, opz.ColoreAcqua)
          l.BorderWidth = 2
        End If
        tratto.Clear()
      End If
      If i < falda.Count AndAlso Attivo(falda(i)) Then
        tratto.Add(New PointF(falda(i).X, falda(i).Y))
        Triangolo(tratto.Last, 0, -1, opz.DimensionePunti / 2, opz.ColoreAcqua)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Nails, geosynthetics and linear elements in their beam material's colour, with their label.
  ''' </summary>
  Private Sub DisegnaRinforzi(opz As OpzioniDisegnoLavagna)
    If opz.OD_Chiodi Then
      For i As Integer = 0 To chiodi.Count - 1
        If Not Attivo(chiodi(i)) Then Continue For
        Rinforzo(chiodi(i).PointA, chiodi(i).PointB, chiodi(i).IdMaterial, 2, OpzioniDisegnoLavagna.Sigla_Chiodi & (i + 1).ToString, opz)
        Canvas1.ActiveDocument.dwCircle(chiodi(i).PointA.X, chiodi(i).PointA.Y, opz.DimensionePunti / 4, Color.Black, Color.Black)
      Next
    End If
    If opz.OD_Geosintetici Then
      For i As Integer = 0 To geosintetici.Count - 1
        If Attivo(geosintetici(i)) Then Rinforzo(nodi(geosintetici(i).IdNodeA), nodi(geosintetici(i).IdNodeB), geosintetici(i).IdMaterial, 3, OpzioniDisegnoLavagna.Sigla_Geosintetici & (i + 1).ToString, opz)
      Next
    End If
    If opz.OD_ElementiLineari Then
      For i As Integer = 0 To elementiLineari.Count - 1
        If Attivo(elementiLineari(i)) Then Rinforzo(nodi(elementiLineari(i).IdNodeA), nodi(elementiLineari(i).IdNodeB), elementiLineari(i).IdMaterial, 4, OpzioniDisegnoLavagna.Sigla_ElementiLineari & (i + 1).ToString, opz)
      Next
    End If
  End Sub

  Private Sub Rinforzo(a As PointF, b As PointF, idMateriale As Integer, spessore As Integer, etichetta As String, opz As OpzioniDisegnoLavagna)
    Linea(a, b, If(idMateriale < materialiBeam.Count, materialiBeam(idMateriale).Colore, Color.DimGray), spessore)
    Testo(etichetta, PuntoMedio(a, b), Color.Black)
  End Sub

  ''' <summary>
  ''' Constraint symbols at their nodes: supports as triangles on the fixed sides, imposed
  ''' displacements and accelerations as arrows from the node, springs as zigzags, absorbing
  ''' boundaries as dashpots, hydraulic constraints as the water symbol.
  ''' </summary>
  Private Sub DisegnaVincoli(opz As OpzioniDisegnoLavagna)
    Dim d As Single = opz.DimensionePunti
    If opz.OD_NodiFissi Then
      For Each n As NodoFisso In nodiFissi.Where(AddressOf Attivo)
        If n.direzioneY Then Triangolo(nodi(n.NodeId), 0, 1, d, opz.ColoreNodiFissi)
        If n.DirezioneX Then Triangolo(nodi(n.NodeId), 1, 0, d, opz.ColoreNodiFissi)
      Next
    End If
    If opz.OD_SpostamentiAssegnati Then
      For Each s As SpostamentoAssegnato In spostamentiAssegnati.Where(AddressOf Attivo)
        Quadrato(nodi(s.NodeId), d / 2, opz.ColoreSpostamentiAssegnati, opz.ColoreSpostamentiAssegnati)
        If Not s.XFree Then Freccia(nodi(s.NodeId), If(s.X < 0, -1, 1), 0, opz.ColoreSpostamentiAssegnati, False)
        If Not s.YFree Then Freccia(nodi(s.NodeId), 0, If(s.Y < 0, -1, 1), opz.ColoreSpostamentiAssegnati, False)
      Next
    End If
    If opz.OD_MolleElastiche Then
      For Each m As MollaElastica In molleElastiche.Where(AddressOf Attivo)
        If m.RigidezzaX <> 0 Then Molla(nodi(m.NodeId), 1, 0, opz)
        If m.RigidezzaY <> 0 Then Molla(nodi(m.NodeId), 0, 1, opz)
      Next
    End If
    If opz.OD_AccelAssegnate Then
      For Each a As AccelerazioneAssegnata In accelerazioniAssegnate.Where(AddressOf Attivo)
        Dim p As PointF = nodi(a.NodeId)
        Poligono({New PointF(p.X - d / 2, p.Y), New PointF(p.X, p.Y - d / 2), New PointF(p.X + d / 2, p.Y), New PointF(p.X, p.Y + d / 2)}, Color.Black, opz.ColoreAccelerazioniAssegnate)
        If a.DirezioneX = AccelerazioneAssegnata.TipiAccelerazione.Load Then Freccia(p, 1, 0, opz.ColoreAccelerazioniAssegnate, False)
        If a.DirezioneY = AccelerazioneAssegnata.TipiAccelerazione.Load Then Freccia(p, 0, 1, opz.ColoreAccelerazioniAssegnate, False)
      Next
    End If
    If opz.OD_ContSmorzanti Then
      For Each c As ContornoSmorzante In contorniSmorzanti.Where(AddressOf Attivo)
        If c.Normale = ContornoSmorzante.Normali.Verticale Then Smorzatore(nodi(c.NodeId), 0, 1, opz) Else Smorzatore(nodi(c.NodeId), 1, 0, opz)
      Next
    End If
    If opz.OD_VincoliIdraulici Then
      For Each v As VincoloIdraulico In vincoliIdraulici.Where(AddressOf Attivo)
        Triangolo(nodi(v.NodeID), 0, -1, d, opz.ColoreVincoliIdraulici)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Nodal and dynamic loads as arrows onto the node, hydraulic loads as a marker with their value,
  ''' distributed loads as their diagram on the loaded side, scaled by FattoreCarichiDistribuiti.
  ''' </summary>
  Private Sub DisegnaCarichi(opz As OpzioniDisegnoLavagna)
    If opz.OD_CarichiNodali Then
      For Each c As CaricoNodale In carichiNodali.Where(AddressOf Attivo)
        Freccia(nodi(c.NodeId), c.X, c.Y, opz.ColoreCarichiNodali, True)
      Next
    End If
    If opz.OD_CarichiDinamici Then
      For Each c As CaricoDinamico In carichiDinamici.Where(AddressOf Attivo)
        Freccia(nodi(c.NodeId), c.AmplitudeX, c.AmplitudeY, opz.ColoreCarichiDinamici, True)
        Canvas1.ActiveDocument.dwCircle(nodi(c.NodeId).X, nodi(c.NodeId).Y, opz.DimensionePunti / 2, opz.ColoreCarichiDinamici, Color.Transparent)
      Next
    End If
    If opz.OD_CarichiIdraulici Then
      For Each c As CaricoIdraulico In carichiIdraulici.Where(AddressOf Attivo)
        Quadrato(nodi(c.NodeID), opz.DimensionePunti / 2, opz.ColoreCarichiIdraulici, opz.ColoreCarichiIdraulici)
        Testo(c.RiduzioneCaricoCostante.ToString, nodi(c.NodeID), opz.ColoreCarichiIdraulici)
      Next
    End If
    If opz.OD_CarichiDistribuiti Then
      For Each c As CaricoDistribuito In carichiDistribuiti.Where(AddressOf Attivo)
        Dim a As PointF = nodi(c.NodeA), b As PointF = nodi(c.NodeB)
        Dim nx As Double = a.Y - b.Y, ny As Double = b.X - a.X, l As Double = Math.Sqrt(nx * nx + ny * ny)
        If l = 0 Then Continue For
        nx /= l : ny /= l
        ' The diagram goes on the side away from the loaded element.
        If c.Elemento < elementiPiani.Count Then
          Dim g As PointF = Centro(Vertici(elementiPiani(c.Elemento)))
          If (a.X - g.X) * nx + (a.Y - g.Y) * ny < 0 Then nx = -nx : ny = -ny
        End If
        Dim f As Double = opz.FattoreCarichiDistribuiti
        Dim a2 As New PointF(CSng(a.X + nx * Math.Abs(c.qA) * f), CSng(a.Y + ny * Math.Abs(c.qA) * f))
        Dim b2 As New PointF(CSng(b.X + nx * Math.Abs(c.qB) * f), CSng(b.Y + ny * Math.Abs(c.qB) * f))
        Poligono({a, b, b2, a2}, opz.ColoreCarichiDistribuiti, Color.FromArgb(60, opz.ColoreCarichiDistribuiti))
        If c.qA <> 0 Then Linea(a2, a, opz.ColoreCarichiDistribuiti)
        If c.qB <> 0 Then Linea(b2, b, opz.ColoreCarichiDistribuiti)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Selected objects in red over the drawing: points as markers of fixed pixel size, segments as
  ''' thick lines, elements as their outline. Indices past the end of their list are skipped.
  ''' </summary>
  Private Sub DisegnaSelezione(opz As OpzioniDisegnoLavagna)
    For Each t As Tipologie In selezioneGenerica.Keys
      Dim n As Integer = Lista(t).Count
      For Each i As Integer In selezioneGenerica(t)
        If i >= n Then Continue For
        Dim g As PointF() = Geometria(t, i)
        If g.Length = 1 Then
          Canvas1.ActiveDocument.dwPoint(g(0).X, g(0).Y, Color.Red, 9, 3, False).IsWidthPixel = True
        ElseIf g.Length = 2 Then
          Linea(g(0), g(1), Color.Red, opz.DimensioneLineeInEvidenza + 2)
        Else
          Poligono(g, Color.Red, Color.Transparent).BorderWidth = opz.DimensioneLineeInEvidenza
        End If
      Next
    Next
  End Sub

#End Region

#Region "Primitive"

  Private Function Linea(a As PointF, b As PointF, colore As Color, Optional spessore As Integer = 1) As GCadLine
    Dim l As GCadLine = Canvas1.ActiveDocument.dwLine(a.X, a.Y, b.X, b.Y, colore, Drawing2D.DashStyle.Solid)
    If spessore > 1 Then
      l.LineWidth = spessore
      l.IsPixelWidth = True
    End If
    Return l
  End Function

  Private Function Poligono(pts As IList(Of PointF), bordo As Color, riempimento As Color) As GCadPoligon
    Return Canvas1.ActiveDocument.dwPolyGon(pts.Select(Function(p) CDbl(p.X)).ToArray, pts.Select(Function(p) CDbl(p.Y)).ToArray, pts.Count, bordo, riempimento, "")
  End Function

  Private Sub Testo(s As String, p As PointF, colore As Color)
    Canvas1.ActiveDocument.dwPrint(s, p.X, p.Y, Module_Dati.opzioniDisegno.AltezzaTesti, 0, colore)
  End Sub

  Private Sub Quadrato(p As PointF, lato As Single, bordo As Color, riempimento As Color)
    Dim h As Single = lato / 2
    Poligono({New PointF(p.X - h, p.Y - h), New PointF(p.X + h, p.Y - h), New PointF(p.X + h, p.Y + h), New PointF(p.X - h, p.Y + h)}, bordo, riempimento)
  End Sub

  ''' <summary>
  ''' Filled triangle with its apex on p, pointing along (ux, uy), its base one size back.
  ''' </summary>
  Private Sub Triangolo(p As PointF, ux As Single, uy As Single, dimensione As Single, colore As Color)
    Dim bx As Single = p.X - ux * dimensione, by As Single = p.Y - uy * dimensione, h As Single = dimensione / 2
    Poligono({p, New PointF(bx - uy * h, by + ux * h), New PointF(bx + uy * h, by - ux * h)}, Color.Black, colore)
  End Sub

  ''' <summary>
  ''' Arrow of length LunghezzaFrecce along (dx, dy): ending on p when verso il nodo (a load),
  ''' starting from p otherwise (an imposed motion).
  ''' </summary>
  Private Sub Freccia(p As PointF, dx As Double, dy As Double, colore As Color, versoIlNodo As Boolean)
    Dim l As Double = Math.Sqrt(dx * dx + dy * dy)
    If l = 0 Then Exit Sub
    Dim opz As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno
    Dim ux As Single = CSng(dx / l), uy As Single = CSng(dy / l)
    Dim punta As PointF = If(versoIlNodo, p, New PointF(p.X + ux * opz.LunghezzaFrecce, p.Y + uy * opz.LunghezzaFrecce))
    Linea(New PointF(punta.X - ux * opz.LunghezzaFrecce, punta.Y - uy * opz.LunghezzaFrecce), punta, colore)
    Triangolo(punta, ux, uy, opz.GrandezzaFrecce, colore)
  End Sub

  ''' <summary>
  ''' Zigzag spring leaving the node against (ux, uy), with its ground line at the far end.
  ''' </summary>
  Private Sub Molla(p As PointF, ux As Single, uy As Single, opz As OpzioniDisegnoLavagna)
    Dim lunghezza As Single = opz.LunghezzaFrecce, h As Single = opz.GrandezzaFrecce / 2
    Dim pts As New List(Of PointF) From {p}
    For k As Integer = 1 To 5
      Dim s As Single = lunghezza * k / 6, lato As Single = If(k Mod 2 = 0, -h, h)
      pts.Add(New PointF(p.X - ux * s - uy * lato, p.Y - uy * s + ux * lato))
    Next
    Dim fine As New PointF(p.X - ux * lunghezza, p.Y - uy * lunghezza)
    pts.Add(fine)
    Canvas1.ActiveDocument.dwPolyLine(pts.Select(Function(q) CDbl(q.X)).ToArray, pts.Select(Function(q) CDbl(q.Y)).ToArray, pts.Count, opz.ColoreMolleElastiche)
    Linea(New PointF(fine.X - uy * h * 2, fine.Y + ux * h * 2), New PointF(fine.X + uy * h * 2, fine.Y - ux * h * 2), opz.ColoreMolleElastiche)
  End Sub

  ''' <summary>
  ''' Dashpot leaving the node against (ux, uy): a rod into an open box.
  ''' </summary>
  Private Sub Smorzatore(p As PointF, ux As Single, uy As Single, opz As OpzioniDisegnoLavagna)
    Dim lunghezza As Single = opz.LunghezzaFrecce, h As Single = opz.GrandezzaFrecce / 2
    Dim m As New PointF(p.X - ux * lunghezza / 2, p.Y - uy * lunghezza / 2)
    Dim f As New PointF(p.X - ux * lunghezza, p.Y - uy * lunghezza)
    Linea(p, m, opz.ColoreContorniSmorzanti)
    Linea(New PointF(m.X - uy * h / 2, m.Y + ux * h / 2), New PointF(m.X + uy * h / 2, m.Y - ux * h / 2), opz.ColoreContorniSmorzanti)
    Dim box As PointF() = {New PointF(p.X - ux * lunghezza / 3 - uy * h, p.Y - uy * lunghezza / 3 + ux * h), New PointF(f.X - uy * h, f.Y + ux * h),
                           New PointF(f.X + uy * h, f.Y - ux * h), New PointF(p.X - ux * lunghezza / 3 + uy * h, p.Y - uy * lunghezza / 3 - ux * h)}
    Canvas1.ActiveDocument.dwPolyLine(box.Select(Function(q) CDbl(q.X)).ToArray, box.Select(Function(q) CDbl(q.Y)).ToArray, box.Length, opz.ColoreContorniSmorzanti)
  End Sub

#End Region

End Class
