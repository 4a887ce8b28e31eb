Imports System.Linq
Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad.GeoStruCad.Objects
Imports Tipologie = DalroDex.Form_SceltaSelezione.Tipologie

''' <summary>
''' Mouse, keyboard and context menu of the drawing tab: each tool collects its clicks here and
''' hands them to the dialog or list that stores the object. A right click (or ESC) ends the tool.
''' </summary>
Partial Public Class Form_Disegno

  ''' <summary>Free points clicked (water table, polygon, distance, nails).</summary>
  Private ReadOnly puntiClick As New List(Of PointF)
  ''' <summary>Nodes clicked (distributed loads, linear elements, geosynthetics).</summary>
  Private ReadOnly nodiClick As New List(Of Integer)
  ''' <summary>Plane element under each nail point, parallel to puntiClick.</summary>
  Private ReadOnly elementiClick As New List(Of Integer)
  Private angoloRettangolo As PointF?
  Private pixelAngoloRettangolo As Point
  Private nodoFaldaInModifica As Integer = -1
  Private ReadOnly menuContestuale As New ContextMenuStrip
  Private immagineRaster As Image
  Private datiImmagineRaster As Byte()

  Private Function NomeTool(t As Tools) As String
    Select Case t
      Case Tools.T_Distanza : Return mdi.RTB_Distanza.Text
      Case Tools.T_SelezioneGenericaPoligono : Return mdi.RTB_SelezionaPolilinea.Text
      Case Tools.T_SelezionaNodoSingolo : Return mdi.RTB_SelezionaNodoSingolo.Text
      Case Tools.T_SelezionaNodiRettangolo : Return mdi.RTB_SelezionaGruppoDiNodi.Text
      Case Tools.T_Falda : Return mdi.RTB_AggiungiFalda.Text
      Case Tools.T_FaldaEdit : Return Lr("ModificaFalda", "Modifica falda")
      Case Tools.T_Chiodo : Return mdi.RTB_AggiungiChiodi.Text
      Case Tools.T_CarichiDistribuiti : Return mdi.RTB_AggiungiCarichiDistribuiti.Text
      Case Tools.T_Geosintetico : Return mdi.RTB_AggiungiGeosintetici.Text
      Case Tools.T_ElementoLiner : Return mdi.RTB_AggiungiElementiLineari.Text
      Case Tools.T_ZoomFineStra : Return Lr("ZoomFinestra", "Zoom finestra")
      Case Else : Return ""
    End Select
  End Function

#Region "Mouse"

  Private Function PuntoCad(e As MouseEventArgs) As PointF
    Return New PointF(CSng(GetCadTransposedMouseX(Canvas1, e)), CSng(GetCadTransposedMouseY(Canvas1, e)))
  End Function

  Private Sub Canvas1_MouseEnter(sender As Object, e As EventArgs) Handles Canvas1.MouseEnter
    Canvas1.ActiveDocument.SetAsDefaultCad()
  End Sub

  Private Sub Canvas1_MouseDown(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseDown
    ' The middle button and Shift+left belong to the canvas (pan, zoom window).
    If e.Button = MouseButtons.Middle OrElse (e.Button = MouseButtons.Left AndAlso ModifierKeys = Keys.Shift) Then Exit Sub
    If e.Button = MouseButtons.Right Then
      If Tool = Tools.T_None Then
        MostraContextMenu()
      ElseIf Tool <> Tools.T_ZoomFineStra Then
        ' The zoom window ends on the button's release, after the canvas has zoomed.
        Concludi()
      End If
      Exit Sub
    End If
    If e.Button <> MouseButtons.Left Then Exit Sub

    Dim p As PointF = PuntoCad(e)
    Dim nodo As Integer
    Select Case Tool
      Case Tools.T_SelezionaNodoSingolo
        ' A click on a selected node deselects it.
        nodo = CercaNodo(p)
        If nodo < 0 Then Exit Sub
        If Not selezioneGenerica(Tipologie.Nodi).Remove(nodo) Then selezioneGenerica(Tipologie.Nodi).Add(nodo)
        Redraw(False)

      Case Tools.T_SelezionaNodiRettangolo
        ' Two clicks or a drag: the second corner comes from the next click or the release.
        If angoloRettangolo.HasValue Then
          SelezionaRettangolo(p)
        Else
          angoloRettangolo = p
          pixelAngoloRettangolo = e.Location
        End If

      Case Tools.T_SelezioneGenericaPoligono
        puntiClick.Add(p)

      Case Tools.T_Falda, Tools.T_Distanza
        ' Points snap to a node within the pick tolerance.
        nodo = CercaNodo(p)
        puntiClick.Add(If(nodo >= 0, nodi(nodo), p))
        If Tool = Tools.T_Distanza AndAlso puntiClick.Count = 2 Then
          MostraDistanza(puntiClick(0), puntiClick(1), NomeTool(Tools.T_Distanza))
          puntiClick.Clear()
        End If

      Case Tools.T_CarichiDistribuiti, Tools.T_ElementoLiner, Tools.T_Geosintetico
        nodo = CercaNodo(p)
        If nodo < 0 OrElse (nodiClick.Count > 0 AndAlso nodiClick.Last = nodo) Then Exit Sub
        nodiClick.Add(nodo)
        If Tool = Tools.T_CarichiDistribuiti AndAlso nodiClick.Count = 2 Then AggiungiCaricoDistribuito()

      Case Tools.T_Chiodo
        ' Both ends of a nail lie inside plane elements shown in the current stage.
        Dim elemento As Integer = CercaElemento(p)
        If elemento < 0 Then Exit Sub
        puntiClick.Add(p)
        elementiClick.Add(elemento)

      Case Tools.T_FaldaEdit
        nodoFaldaInModifica = CercaPuntoFalda(p)
    End Select
    If Tool <> Tools.T_None Then MostraTemporanei(p)
  End Sub

  Private Sub Canvas1_MouseUp(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseUp
    Dim p As PointF = PuntoCad(e)
    Select Case Tool
      Case Tools.T_ZoomFineStra
        If e.Button = MouseButtons.Right Then Tool = Tools.T_None
      Case Tools.T_SelezionaNodiRettangolo
        If e.Button = MouseButtons.Left AndAlso angoloRettangolo.HasValue AndAlso
          (Math.Abs(e.X - pixelAngoloRettangolo.X) > 4 OrElse Math.Abs(e.Y - pixelAngoloRettangolo.Y) > 4) Then SelezionaRettangolo(p)
      Case Tools.T_FaldaEdit
        If nodoFaldaInModifica < 0 Then Exit Sub
        Dim i As Integer = nodoFaldaInModifica
        nodoFaldaInModifica = -1
        If MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then
          falda(i).X = p.X
          falda(i).Y = p.Y
        End If
        Redraw(False)
    End Select
  End Sub

  Private Sub Canvas1_MouseMove(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseMove
    Dim p As PointF = PuntoCad(e)
    mdi.AggiornaCoordinateStatusBar(p.X, p.Y)
    If Tool <> Tools.T_None AndAlso Tool <> Tools.T_ZoomFineStra Then MostraTemporanei(p)
  End Sub

  ''' <summary>
  ''' Rubber band of the tool in progress up to the pointer, and the node under the pointer for the
  ''' tools that pick nodes. Each dw call adds to the drawing, so the object is taken off again at
  ''' once and lives only as a temporary object of the canvas.
  ''' </summary>
  Private Sub MostraTemporanei(p As PointF)
    Dim doc As DirectCAD = Canvas1.ActiveDocument
    Dim temp As New List(Of GCadObjBase)
    Dim linea = Sub(a As PointF, b As PointF)
                  temp.Add(doc.dwLine(a.X, a.Y, b.X, b.Y, Color.Red, Drawing2D.DashStyle.Dash))
                  doc.RemoveLastObject()
                End Sub
    Dim catena = Sub(pts As IList(Of PointF), chiusa As Boolean)
                   For k As Integer = 1 To pts.Count - 1
                     linea(pts(k - 1), pts(k))
                   Next
                   If pts.Count > 0 Then linea(pts.Last, p)
                   If chiusa AndAlso pts.Count > 1 Then linea(p, pts(0))
                 End Sub

    Select Case Tool
      Case Tools.T_SelezioneGenericaPoligono : catena(puntiClick, True)
      Case Tools.T_Falda, Tools.T_Distanza : catena(puntiClick, False)
      Case Tools.T_CarichiDistribuiti, Tools.T_ElementoLiner, Tools.T_Geosintetico
        catena(nodiClick.Select(Function(n) nodi(n)).ToList, False)
      Case Tools.T_Chiodo
        For k As Integer = 1 To puntiClick.Count - 1 Step 2
          linea(puntiClick(k - 1), puntiClick(k))
        Next
        If puntiClick.Count Mod 2 = 1 Then linea(puntiClick.Last, p)
      Case Tools.T_SelezionaNodiRettangolo
        If angoloRettangolo.HasValue Then
          Dim a As PointF = angoloRettangolo.Value
          catena({a, New PointF(p.X, a.Y)}, False)
          catena({a, New PointF(a.X, p.Y)}, False)
        End If
      Case Tools.T_FaldaEdit
        If nodoFaldaInModifica >= 0 Then linea(New PointF(falda(nodoFaldaInModifica).X, falda(nodoFaldaInModifica).Y), p)
    End Select

    Canvas1.Cursor = Cursors.Cross
    Select Case Tool
      Case Tools.T_SelezionaNodoSingolo, Tools.T_CarichiDistribuiti, Tools.T_ElementoLiner, Tools.T_Geosintetico
        Dim nodo As Integer = CercaNodo(p)
        If nodo >= 0 Then
          Dim marcatore As GCadPoint = doc.dwPoint(nodi(nodo).X, nodi(nodo).Y, Color.OrangeRed, 9, 3, False)
          marcatore.IsWidthPixel = True
          doc.RemoveLastObject()
          temp.Add(marcatore)
          Canvas1.Cursor = Cursors.Hand
        End If
    End Select
    Canvas1.dwTempObject(temp)
  End Sub

  ''' <summary>
  ''' Right click in a tool: the tools that collect a sequence hand it on, then the tool ends.
  ''' </summary>
  Private Sub Concludi()
    Select Case Tool
      Case Tools.T_SelezioneGenericaPoligono
        If puntiClick.Count > 2 Then SelezionaPoligono()
      Case Tools.T_Falda
        If puntiClick.Count > 1 Then
          Using f As New Form_Falda(New List(Of PointF)(puntiClick), FaseDialogo())
            f.ShowDialog(mdi)
          End Using
        End If
      Case Tools.T_ElementoLiner
        If nodiClick.Count > 1 Then
          Using f As New Form_ElementiLineari(Percorso(nodiClick), FaseDialogo())
            f.ShowDialog(mdi)
          End Using
        End If
      Case Tools.T_Geosintetico
        If nodiClick.Count > 1 Then AggiungiGeosintetici()
      Case Tools.T_Chiodo
        If puntiClick.Count > 1 Then AggiungiChiodi()
    End Select
    Tool = Tools.T_None
    Redraw(False)
  End Sub

#End Region

#Region "Strumenti"

  Private Sub SelezionaRettangolo(p As PointF)
    Dim a As PointF = angoloRettangolo.Value
    Dim l As List(Of Integer) = selezioneGenerica(Tipologie.Nodi)
    For i As Integer = 0 To nodi.Count - 1
      If nodi(i).X >= Math.Min(a.X, p.X) AndAlso nodi(i).X <= Math.Max(a.X, p.X) AndAlso
         nodi(i).Y >= Math.Min(a.Y, p.Y) AndAlso nodi(i).Y <= Math.Max(a.Y, p.Y) AndAlso Not l.Contains(i) Then l.Add(i)
    Next
    angoloRettangolo = Nothing
    Redraw(False)
  End Sub

  ''' <summary>
  ''' Adds to the selection the objects of the type chosen in form_SceltaSelezione that are shown and
  ''' whose centre lies inside the clicked polygon.
  ''' </summary>
  Private Sub SelezionaPoligono()
    Dim t As Tipologie = Form_SceltaSelezione.Tipologia
    Dim l As List(Of Integer) = selezioneGenerica(t)
    For i As Integer = 0 To Lista(t).Count - 1
      If Attivo(Lista(t)(i)) AndAlso Not l.Contains(i) AndAlso Module_Math.IsPointInPolygon(Centro(Geometria(t, i)), puntiClick) Then l.Add(i)
    Next
  End Sub

  ''' <summary>
  ''' The two clicked boundary nodes bound the loaded side; Form_Carichi generates the loads.
  ''' </summary>
  Private Sub AggiungiCaricoDistribuito()
    Using f As New Form_Carichi(Form_Carichi.Tipologie.Distribuiti, nodiClick.ToArray, FaseDialogo())
      If f.ShowDialog(mdi) = DialogResult.OK Then Redraw(False)
    End Using
    nodiClick.Clear()
  End Sub

  ''' <summary>
  ''' Nearest water-table point shown in the current stage, within the pick tolerance, or -1.
  ''' </summary>
  Private Function CercaPuntoFalda(p As PointF) As Integer
    Dim soglia As Double = GetCadTolerance(Canvas1)
    Dim trovato As Integer = -1
    For i As Integer = 0 To falda.Count - 1
      Dim d As Double = Distanza(falda(i).X, falda(i).Y, p.X, p.Y)
      If d < soglia AndAlso Attivo(falda(i)) Then soglia = d : trovato = i
    Next
    Return trovato
  End Function

  ''' <summary>
  ''' The clicked nodes with the mesh nodes lying between each pair.
  ''' </summary>
  Private Function Percorso(sequenza As List(Of Integer)) As List(Of Integer)
    Dim risultato As New List(Of Integer) From {sequenza(0)}
    For k As Integer = 1 To sequenza.Count - 1
      risultato.AddRange(NodiSulSegmento(sequenza(k - 1), sequenza(k)).Skip(1))
    Next
    Return risultato
  End Function

  Private Sub AggiungiGeosintetici()
    Dim idMateriale, fase As Integer, modello As Chiodo.Modelli, comportamento As Comportamenti
    If Not ChiediProprieta(NomeTool(Tools.T_Geosintetico), False, idMateriale, fase, modello, comportamento) Then Exit Sub
    If Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then Exit Sub
    Dim nodiGeosintetico As List(Of Integer) = Percorso(nodiClick)
    For k As Integer = 1 To nodiGeosintetico.Count - 1
      geosintetici.Add(New Geosintetico(nodiGeosintetico(k - 1), nodiGeosintetico(k), idMateriale, fase, comportamento))
    Next
  End Sub

  ''' <summary>
  ''' Each two clicked points make one nail; an unpaired last point is dropped.
  ''' </summary>
  Private Sub AggiungiChiodi()
    Dim idMateriale, fase As Integer, modello As Chiodo.Modelli, comportamento As Comportamenti
    If Not ChiediProprieta(NomeTool(Tools.T_Chiodo), True, idMateriale, fase, modello, comportamento) Then Exit Sub
    If Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then Exit Sub
    For k As Integer = 1 To puntiClick.Count - 1 Step 2
      chiodi.Add(New Chiodo(elementiClick(k - 1), puntiClick(k - 1), elementiClick(k), puntiClick(k), idMateriale, modello, comportamento, fase))
    Next
  End Sub

  ''' <summary>
  ''' Asks the beam material, the stage of placement and, for nails, their model and behaviour.
  ''' Returns False on cancel.
  ''' </summary>
  Private Function ChiediProprieta(titolo As String, conModello As Boolean, ByRef idMateriale As Integer, ByRef fase As Integer, ByRef modello As Chiodo.Modelli, ByRef comportamento As Comportamenti) As Boolean
    Using f As New Form With {.Text = titolo, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False,
                              .MinimizeBox = False, .MaximizeBox = False, .AutoSize = True, .AutoSizeMode = AutoSizeMode.GrowAndShrink}
      Dim griglia As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
      f.Controls.Add(griglia)
      Dim riga = Function(etichetta As String, voci As IEnumerable(Of String), indice As Integer) As ComboBox
                   Dim cb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
                   cb.Items.AddRange(voci.ToArray)
                   cb.SelectedIndex = indice
                   griglia.Controls.Add(New Label With {.Text = etichetta, .AutoSize = True, .Anchor = AnchorStyles.Left})
                   griglia.Controls.Add(cb)
                   Return cb
                 End Function
      Dim cbMateriale As ComboBox = riga(Lr("Materiale", "Materiale"), materialiBeam.Select(Function(m, i) (i + 1).ToString & " - " & m.Name), 0)
      Dim cbFase As ComboBox = riga(Lr("Fase", "Fase"), Enumerable.Range(1, fasi.Count).Select(Function(i) String.Format(Lr(1099, "Fase {0}"), i)), FaseDialogo())
      Dim cbModello As ComboBox = If(conModello, riga(Lr("Modello", "Modello"), [Enum].GetNames(GetType(Chiodo.Modelli)), 0), Nothing)
      Dim cbComportamento As ComboBox = riga(Lr("Comportamento", "Comportamento"), [Enum].GetNames(GetType(Comportamenti)), 0)
      Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
      Dim annulla As New Button With {.Text = Lr("Annulla", "Annulla"), .DialogResult = DialogResult.Cancel}
      griglia.Controls.Add(ok)
      griglia.Controls.Add(annulla)
      f.AcceptButton = ok
      f.CancelButton = annulla
      If f.ShowDialog(mdi) <> DialogResult.OK Then Return False
      idMateriale = cbMateriale.SelectedIndex
      fase = cbFase.SelectedIndex
      If conModello Then modello = CType(cbModello.SelectedIndex, Chiodo.Modelli)
      comportamento = CType(cbComportamento.SelectedIndex, Comportamenti)
      Return True
    End Using
  End Function

#End Region

#Region "Tastiera e menu"

  Private Sub Canvas1_KeyDown(sender As Object, e As KeyEventArgs) Handles Canvas1.KeyDown
    If mdi.ShortcutDisegno.ContainsKey(e.KeyData) Then
      ' A throwaway button carrying the shortcut's tag sends the key through the ribbon's dispatch.
      Dim btn As New C1.Win.Ribbon.RibbonButton With {.Tag = mdi.ShortcutDisegno(e.KeyData)}
      mdi.RibbonExecute(btn, EventArgs.Empty)
      e.Handled = True
    End If
  End Sub

  ''' <summary>
  ''' Rebuilt on every right click: the commands on the selection, the drawing options, zoom, and
  ''' the two tools that have no ribbon button (zoom window, water-table editing).
  ''' </summary>
  Private Sub MostraContextMenu()
    With menuContestuale.Items
      .Clear()
      .Add(New ToolStripButton With {.Text = Lr(TAG_Deseleziona, "Deseleziona"), .Tag = TAG_Deseleziona})
      For Each b As C1.Win.Ribbon.RibbonButton In {mdi.RB_EliminaSelezione, mdi.RB_AggiungiVincoli, mdi.RB_AggiungiCarichiNodali, mdi.RB_AggiungiNodimonitorizzati}
        If b.Visible Then AddRibbonItemToContextItems(b, menuContestuale.Items)
      Next
      .Add(New ToolStripSeparator)
      AddRibbonItemToContextItems(mdi.RB_OpzioniDisegno, menuContestuale.Items)
      If falda.Count > 0 Then .Add(New ToolStripButton With {.Text = NomeTool(Tools.T_FaldaEdit), .Tag = Tools.T_FaldaEdit})
      .Add(New ToolStripSeparator)
      AddRibbonItemToContextItems(mdi.RB_ZoomAll, menuContestuale.Items)
      AddRibbonItemToContextItems(mdi.RB_ZoomIn, menuContestuale.Items)
      AddRibbonItemToContextItems(mdi.RB_ZoomOut, menuContestuale.Items)
      .Add(New ToolStripButton With {.Text = NomeTool(Tools.T_ZoomFineStra), .Tag = Tools.T_ZoomFineStra})
      For Each voce As ToolStripItem In menuContestuale.Items
        AddHandler voce.Click, AddressOf VoceMenu_Click
      Next
    End With
    menuContestuale.Show(MousePosition)
  End Sub

  Private Sub VoceMenu_Click(sender As Object, e As EventArgs)
    menuContestuale.Close()
    If TypeOf sender.Tag Is Tools Then
      Tool = CType(sender.Tag, Tools)
    Else
      mdi.RibbonExecute(sender, e)
    End If
  End Sub

#End Region

#Region "Immagine di riferimento"

  ''' <summary>
  ''' The mesh's reference image is painted under the entities: its lower-left corner at Posizione,
  ''' FattoreScala drawing units per image pixel.
  ''' </summary>
  Private Sub Canvas1_Paint(sender As Object, e As PaintEventArgs) Handles Canvas1.Paint
    If mesh Is Nothing OrElse mesh.ImmagineDiRiferimento Is Nothing Then Exit Sub
    DisegnaImmagineRiferimento(e.Graphics, Canvas1, mesh.ImmagineDiRiferimento, immagineRaster, datiImmagineRaster)
  End Sub

#End Region

End Class
