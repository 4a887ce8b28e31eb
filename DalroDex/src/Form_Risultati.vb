' Shows the results of a finished analysis. The result tree lists only the plot types whose result
' grids exist. The ribbon combos are filled with the phases and seismic records. Every drawing
' goes through Redraw, which passes the selected tree node's Tag, the current phase and the
' seismic index to DisegnoRisultati. Moving the mouse over the canvas hit-tests elements with
' FindElement and PtInPolygon, then highlights the element and writes its values to InfoBox. In
' spectrum mode a left click picks the nearest node and opens Form_SpettriRSL. Ribbon items all
' share one handler, eH, which is attached in the constructor and detached when the form closes.
#Region "Imports"
Imports System.Runtime.InteropServices
Imports C1.Win.Ribbon
Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad.GeoStruCad.Objects
Imports DaltaBex.Strutture

#End Region

Public Class Form_Risultati
  ''' <summary>
  ''' Local menu emptied and refilled by MostraContextMenu on every right click, so its items always
  ''' mirror the current visibility of the ribbon buttons.
  ''' </summary>
  Private ContextMenuStrip As New System.Windows.Forms.ContextMenuStrip
  Private MdiForm1 As MdiForm1
  Private GeneratoreDisegno As DisegnoRisultati
  Private Const KEY_PARENT As String = "Parent"
  Private Const KEY_CHILD As String = "Child"
  ''' <summary>
  ''' One delegate instance is kept, so the same object is passed both to AddItemHandler when the
  ''' form opens and to RemoveItemHandler when it closes.
  ''' </summary>
  Private eH As New EventHandler(AddressOf RibbonExecute)

  ''' <summary>
  ''' Zero-based phase index. Redraw passes it plus one, and UpdateInfoElementNew multiplies it by
  ''' the number of grid columns per phase.
  ''' </summary>
  Public Property FaseCorrente As Integer
    Get
      Return _faseCorrente
    End Get
    Set(ByVal fase As Integer)
      _faseCorrente = fase
      ' The combo is touched only when its index differs, so assigning a value the combo already
      ' shows does not re-select the same item.
      If (MdiForm1.cRCB_Fase.SelectedIndex <> fase) Then MdiForm1.cRCB_Fase.SelectedIndex = fase
    End Set
  End Property
  Private _faseCorrente As Integer

  Public Property LastSelectedNode As TreeNode
    Get
      Return _lastSelectedNode
    End Get
    Set(value As TreeNode)
      ' The tree stays disabled while the plot is redrawn, so no further selection can start
      ' mid-draw. It is re-enabled only when a non-Nothing node is assigned.
      TreeView1.Enabled = False
      _lastSelectedNode = value
      If Not value Is Nothing Then
        Redraw(True)
        TreeView1.Enabled = True
      End If
    End Set
  End Property
  Private _lastSelectedNode As TreeNode
  ''' <summary>
  ''' Shared spectrum-mode flag. TAG_MostraSpettro toggles it, and it is reset in the constructor
  ''' and after the spectrum dialog closes. While it is set, mouse handling looks for nodes instead
  ''' of opening the context menu.
  ''' </summary>
  Public Shared Property ResultsPlot_ShowSpectru As Boolean = False

  Public Sub New(MdiForm1 As MdiForm1)
    ' La chiamata è richiesta da Progettazione Windows Form.
    InitializeComponent()
    Me.MdiForm1 = MdiForm1

    ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
    Module_Utility.TranslateForm(Me)
    ' Phases are loaded before FaseCorrente is set, because the property setter reads and writes
    ' the combo's SelectedIndex.
    CaricaFasiNellaRibbon()
    FaseCorrente = 0
    CaricaSismiNellaRibbon()
    ' Index 0 of RCB_Sisma is the fixed first entry that CaricaSismiNellaRibbon adds before the
    ' records, so index 1 is the first record.
    If Module_Dati.accelerogrammi.Count > 0 Then
      MdiForm1.RCB_Sisma.SelectedIndex = 1
    End If
    Canvas1.Focus()
    CreaTreeView()
    CreateRibbon()

    ' init disegnoCad e legenda
    GeneratoreDisegno = New DisegnoRisultati(Canvas1, Module_Dati.risultati.RisultatiCore, Me.PictureBox_Legenda)
    ResultsPlot_ShowSpectru = False
    ' The Displacements group always gets its undeformed child unconditionally, so it survives the
    ' empty-group pruning and Nodes(0).Nodes(0) always exists.
    TreeView1.SelectedNode = TreeView1.Nodes(0).Nodes(0)

    ' These arrays are built only after the first draw. FindElement, FindNearestNode,
    ' EvidenziaElemento and the info box all index into them.
    MonitorisedNodes = Module_Calcolo.GeneraMonitorisedNodes()
    G_Elements = Module_Calcolo.GeneraG_Elements()
    G_Nodes = Module_Calcolo.GeneraG_Nodes()
    G_StageConstruction = Module_Calcolo.GeneraG_StageConstruction()
  End Sub

#Region "Form"
  ''' <summary>
  ''' Rebuilds the seismic combo as one fixed entry followed by the numbered records. For example,
  ''' two records give three items: the fixed entry, "1) name" and "2) name".
  ''' </summary>
  Private Sub CaricaSismiNellaRibbon()
    With MdiForm1.RCB_Sisma.Items
      .Clear()
      .Add(Lr(10051, ""))
      For i As Integer = 0 To Module_Dati.accelerogrammi.Count - 1
        .Add((i + 1).ToString + ") " + Module_Dati.accelerogrammi(i).Nome)
      Next
    End With
  End Sub

  ''' <summary>
  ''' Builds the result tree. Each group is added unconditionally, but its children only when the
  ''' matching result grid is not Nothing. Each child's Tag holds the plot type read by Redraw and
  ''' UpdateInfoElementNew. The names "Parent" and "Child" are what AfterSelect uses to reject
  ''' clicks on group headers.
  ''' </summary>
  Private Sub CreaTreeView()
    With TreeView1.Nodes
      With .Add("Parent", Lr(1112, "Displacements")).Nodes
        .Add("Child", Lr(1365, "Undeformed")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_INDEFORMATA
        If (Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid1 IsNot Nothing) Then
          .Add("Child", Lr(1366, "Deformed")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DEFORMATA
          .Add("Child", Lr(1367, "Undeformed and Colored")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_INDEFORMATACOLORATA
          .Add("Child", Lr(1368, "Deformed and colored")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DEFORMATACOLORATA
        End If
      End With
      With .Add("Parent", Lr(1314, "Porat")).Nodes
        If Not Module_Dati.risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid1 Is Nothing Then
          .Add("Child", Lr(1315, "Stresses X")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMAX
          .Add("Child", Lr(1316, "Stresses Y")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMAY
          .Add("Child", Lr(1317, "Stresses XY")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMAXY
          .Add("Child", Lr(1318, "Stresses 1")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMA1
          .Add("Child", Lr(1319, "Stresses 2")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMA2
          .Add("Child", Lr(1320, "Von Misses")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_VONMISES
        End If
      End With
      With .Add("Parent", Lr(1321, "Nodal Loads")).Nodes
        If (Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid1 IsNot Nothing) Then
          .Add("Child", Lr(1322, "Reactions X")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPX
          .Add("Child", Lr(1323, "Reactions Y")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPy
          .Add("Child", Lr(1324, "Reactions Total")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPTOT
          .Add("Child", Lr(1325, "Reactions vettor")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPLVECT
        End If
      End With
      With .Add("Parent", Lr(1326, "Water")).Nodes
        If (Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid2 IsNot Nothing) Then
          .Add("Child", Lr(1083, "Total Head")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_TOTALHEAD
          .Add("Child", Lr(1327, "Pore Pressure")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_POREPRESSURE
        End If
        If (Module_Dati.risultati.RisultatiCore.Frm_GroundWaterTable_VSFlexGrid2 IsNot Nothing) Then
          .Add("Child", Lr(1237, "Ground water table")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_GWT
        End If
        If (Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid2 IsNot Nothing) Then
          .Add("Child", Lr(1556, "Pressure heads")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_PRESSUREHEADS
          .Add("Child", Lr(1328, "Flow Rate")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_FLOWRATE
          .Add("Child", Lr(1329, "Total Velocity")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_TOTALVELOCITY
          .Add("Child", Lr(1330, "Velocity Vectors")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_VELOCITYVECTOR
        End If
      End With
      With .Add("Parent", Lr(1331, "Effective Stresses")).Nodes
        If Not Module_Dati.risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid1 Is Nothing Then
          .Add("Child", Lr(1332, "Effective Stresses X")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMAX
          .Add("Child", Lr(1333, "Effective Stresses Y")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMAy
          .Add("Child", Lr(1334, "Effective Stresses XY")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMAXY
          .Add("Child", Lr(1335, "Effective Stresses 1")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMA1
          .Add("Child", Lr(1336, "Effective Stresses 2")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_ESIGMA2
          .Add("Child", Lr(1320, "Von Misses")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_EVONMISSES
        End If
      End With
      ' Modal analyses get two extra groups of six entries each. Their Tags are plain integers:
      ' 1001 to 1006 for accelerations and 2001 to 2006 for displacements.
      If (Module_Dati.risultati.RisultatiCore.TipoAnalisi = DaltaBex.Solver.TipiAnalisi.ModalAnalysis) Then
        With .Add("Parent", Lr(1243, "Acc Max")).Nodes
          For i As Integer = 1 To 6
            .Add("Child", String.Format(Lr(1337, "Load acc. N. {0}"), i)).Tag = 1000 + i
          Next
        End With

        With .Add("Parent", Lr(1339, "Disp. Max")).Nodes
          For i As Integer = 1 To 6
            .Add("Child", String.Format(Lr(1338, "Load Disp. N. {0}"), i)).Tag = 2000 + i
          Next
        End With
      End If
      With .Add("Parent", Lr(1340, "Strains")).Nodes
        If Not Module_Dati.risultati.RisultatiCore.Frm_Strains_VSFlexGrid2 Is Nothing Then
          .Add("Child", Lr(1341, "Strains X")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILONX
          .Add("Child", Lr(1342, "Strains Y")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILONY
          .Add("Child", Lr(1343, "Strains XY")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILONXY
          .Add("Child", Lr(1344, "Strains 1")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILON1
          .Add("Child", Lr(1345, "Strains 2")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_EPSILON2
          .Add("Child", Lr(1346, "Max Shear")).Tag = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_MAXSHEAR
        End If
      End With
    End With

    ' Remove empty nodes
    Dim k As New List(Of TreeNode)
    ' Empty groups are first collected in a list and removed afterwards, because removing from
    ' TreeView1.Nodes while enumerating it would break the For Each.
    For Each nodo As TreeNode In TreeView1.Nodes
      If nodo.Nodes.Count = 0 Then k.Add(nodo)
    Next
    For Each nodo As TreeNode In k
      TreeView1.Nodes.Remove(nodo)
    Next

    TreeView1.ExpandAll()
    ' With the plus/minus glyphs hidden and BeforeCollapse always cancelled, the tree stays fully
    ' expanded.
    TreeView1.ShowPlusMinus = False
    TreeView1.ImageList = MdiForm1.ImmaginiTreeViews
    TreeView1.SelectedImageIndex = 1
    TreeView1.ImageIndex = 0
  End Sub

  ''' <summary>
  ''' Fills the phase combo with one-based labels, one per entry in Module_Dati.fasi. The combo
  ''' index stays zero-based, matching FaseCorrente.
  ''' </summary>
  Private Sub CaricaFasiNellaRibbon()
    MdiForm1.cRCB_Fase.Items.Clear()
    Dim numFasi As Integer = Module_Dati.fasi.Count
    For i As Integer = 1 To numFasi
      MdiForm1.cRCB_Fase.Items.Add(String.Format(Lr(1099, "Fase {0}"), i))
    Next
    MdiForm1.cRCB_Fase.SelectedIndex = 0
  End Sub

#End Region

#Region "RIBBON"
  Private Sub CreateRibbon()
    AggiungiHandlerRibbon()
  End Sub
#End Region

#Region "CANVAS"
  ''' <summary>
  ''' Runs on every mouse move. UpdateInfoElementNew and EvidenziaElemento both return early when
  ''' the element under the cursor has not changed, so repeated moves inside one element do little
  ''' work.
  ''' </summary>
  Private Sub Canvas1_MouseMove(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseMove
    Dim CadX As Double = GetCadTransposedMouseX(Canvas1, e)
    Dim CadY As Double = GetCadTransposedMouseY(Canvas1, e)

    ' pulisco il cursore hand, così come ero stato impostato in precedenza
    ' non la metto alla fine perchè voglio che abbia la priorità sul cursor
    If Canvas1.Cursor = Cursors.Hand Then Canvas1.Cursor = Cursors.Cross

    ' Returns a one-based element index, or -1 when the point lies in no element. The value -1
    ' clears the highlight and restores the default info text.
    Dim index As Integer = FindElement(CadX, CadY)
    UpdateInfoElementNew(index)
    EvidenziaElemento(index)

    ' solo se sto mostrando lo spettro : il mouse è in hand se passo sopra un nodo monitorato.
    If ResultsPlot_ShowSpectru Then
      Dim indexNode As Integer
      Dim dst As Single
      Dim trovato As Boolean = FindNearestNode(CadX, CadY, indexNode, dst)

      If trovato Then
        If (indexNode > -1) Then
          ' When there is no monitored-node list, or it has only slot 0, any node gets the hand
          ' cursor. Otherwise only nodes contained in MonitorisedNodes do. The same rule decides
          ' which nodes MouseDown opens.
          If MonitorisedNodes Is Nothing OrElse UBound(MonitorisedNodes) = 0 _
            OrElse (UBound(MonitorisedNodes) > 0 AndAlso MonitorisedNodes.Contains(indexNode)) Then
            Canvas1.Cursor = Cursors.Hand
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Draws a temporary highlight of the hovered element. Caching the last index, which starts at
  ''' -2, means the first call always runs, including a call with -1.
  ''' </summary>
  Private Sub EvidenziaElemento(indexElement As Integer)
    If ultimoEvidenziato = indexElement Then
      Return
    Else
      ultimoEvidenziato = indexElement
    End If

    If (indexElement = -1) Then
      ' With no element under the cursor, the canvas is only invalidated, so the previous
      ' temporary highlight is not drawn again.
      Canvas1.Invalidate()
    Else
      Dim fe As New List(Of Node_Type)
      Dim nn As Integer
      ' ElementType 1 elements use three nodes. Any other type uses six, read from Nodes(1) to
      ' Nodes(6) into the zero-based list fe.
      If Module_Dati.risultati.RisultatiCore.ElementType = 1 Then nn = 3 Else nn = 6

      For j As Integer = 1 To nn
        fe.Add(G_Nodes(G_Elements(indexElement).Nodes(j)))
      Next
      If Module_Dati.risultati.RisultatiCore.ElementType = 1 Then nn = 2 Else nn = 5

      Dim listObject As New List(Of GCadObjBase)
      For i As Integer = 0 To nn
        If (i < 3) Then
          ' Edges are drawn only for the first three nodes, closing the triangle with Mod 3. For
          ' example, i = 2 draws from fe(2) back to fe(0), because (2 + 1) Mod 3 = 0. The
          ' remaining nodes, if present, get labels only.
          listObject.Add(Canvas1.ActiveDocument.dwLine(fe(i).x, fe(i).Y, fe(((i + 1) Mod 3)).x, fe(((i + 1) Mod 3)).Y, Color.Red))
          ' Each dwLine or dwPrint call is followed by RemoveLastObject. The created object is
          ' then kept only in listObject and shown through dwTempObject.
          Canvas1.ActiveDocument.RemoveLastObject()
        End If
        Dim objCadText As GCadText = Canvas1.ActiveDocument.dwPrint(G_Elements(indexElement).Nodes(i + 1).ToString, fe(i).x, fe(i).Y, 9, 0, Color.Black)
        objCadText.IsPixelFixed = True
        listObject.Add(objCadText)
        Canvas1.ActiveDocument.RemoveLastObject()
      Next
      Canvas1.dwTempObject(listObject)
    End If

  End Sub

  ''' <summary>
  ''' Writes the values of the hovered element to InfoBox. It is skipped when both the index and the
  ''' custom text match the last call, so a new custom text alone forces an update. Plot types
  ''' outside the stress and reaction ranges leave InfoBox as it was, and any exception falls back
  ''' to the default text.
  ''' </summary>
  Private Sub UpdateInfoElementNew(indexElement As Integer, Optional customText As String = Nothing)
    If ultimoNodoInfo = indexElement AndAlso ultimoCustomText = customText Then Return

    ultimoNodoInfo = indexElement
    ultimoCustomText = customText
    Dim v = "Mouse over gauss's points and nodes to obtain results"

    ' A negative index shows the custom text if it is non-blank, otherwise the default hint.
    If (indexElement < 0) Then
      If Not String.IsNullOrWhiteSpace(customText) Then
        InfoBox.Text = customText
      Else
        InfoBox.Text = v
      End If

    Else
      ' Determino il tipo di vista 
      Dim k As DisegnoRisultati.EPLOTRESULT_TYPE = CType(LastSelectedNode.Tag, DisegnoRisultati.EPLOTRESULT_TYPE)
      Try
        If k >= DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_SIGMAX AndAlso k <= DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_VONMISES Then 			'VSFlexStress
          Dim VSFlexStress(,) As Object = Module_Dati.risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid1
          Dim row As Integer
          ' When Stare is 3 the stress grid holds eight values per phase, otherwise seven. The
          ' column offset is therefore the phase index times 8 or times 7, and column 0 holds the
          ' element label.
          If Module_Dati.risultati.RisultatiCore.Stare = 3 Then
            ' Cerco elemento 
            If Module_Dati.risultati.RisultatiCore.ElementType = 1 Then
              ' Grid rows start at 2. For ElementType 1 there is one row per element, so element 1
              ' is row 2. Otherwise each element spans four rows and its fourth row is read:
              ' element 1 is row 5 and element 2 is row 9.
              row = 2 + (indexElement - 1)
            Else
              row = 2 + ((indexElement - 1) * 4 + 3)
            End If

            ' Example: with FaseCorrente = 1, the eight values are read from columns 9 to 16.
            Dim col As Integer = FaseCorrente * 8
            ' Formatto la stringa
            InfoBox.Text = "Element: " + VSFlexStress(row, 0).ToString + vbCrLf _
                              + "SigmaX: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 1))) + " kPa" + vbCrLf _
                              + "SigmaY: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 2))) + " kPa" + vbCrLf _
                              + "SigmaZ: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 3))) + " kPa" + vbCrLf _
                              + "SigmaXY: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 4))) + " kPa" + vbCrLf _
                              + "Sigma1: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 5))) + " kPa" + vbCrLf _
                              + "Sigma2: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 6))) + " kPa" + vbCrLf _
                              + "Sigma3: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 7))) + " kPa " + vbCrLf _
                              + "Sigma4: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 8))) + " kPa" + vbCrLf

            ' The pore-pressure line is appended only when StageElementCSR exists, has an entry at
            ' index col, and that entry reaches index row. It is indexed with the same col and row
            ' used for the stress grid.
            If Module_Dati.risultati.RisultatiCore.StageElementCSR IsNot Nothing AndAlso
                           Module_Dati.risultati.RisultatiCore.StageElementCSR.Count > col AndAlso
                           UBound(Module_Dati.risultati.RisultatiCore.StageElementCSR(col)) >= row Then
              InfoBox.Text += "Pw: " + Formatta2Decimali(Module_Dati.risultati.RisultatiCore.StageElementCSR(col)(row)) + vbCrLf
            End If
          Else
            'Cerco elemento
            If Module_Dati.risultati.RisultatiCore.ElementType = 1 Then
              row = 2 + (indexElement - 1)
            Else
              row = 2 + ((indexElement - 1) * 4 + 3)
            End If
            ' Example: with seven columns per phase and FaseCorrente = 1, the values come from
            ' columns 8 to 14.
            Dim col As Integer = FaseCorrente * 7
            ' Formatto la stringa
            InfoBox.Text = "Element: " + VSFlexStress(row, 0).ToString + vbCrLf _
                                   + "SigmaX: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 1))) + " kPa" + vbCrLf _
                                   + "SigmaY: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 2))) + " kPa" + vbCrLf _
                                   + "SigmaZ: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 3))) + " kPa" + vbCrLf _
                                   + "Sigma1: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 4))) + " kPa" + vbCrLf _
                                   + "Sigma2: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 5))) + " kPa" + vbCrLf _
                                   + "Sigma3: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 6))) + " kPa " + vbCrLf _
                                   + "Sigma4: " + Formatta2Decimali(CSng(VSFlexStress(row, col + 7))) + " kPa" + vbCrLf

            If Module_Dati.risultati.RisultatiCore.StageElementCSR IsNot Nothing AndAlso
                                Module_Dati.risultati.RisultatiCore.StageElementCSR.Count > col AndAlso
                                UBound(Module_Dati.risultati.RisultatiCore.StageElementCSR(col)) >= row Then
              InfoBox.Text += "Pw: " + Formatta2Decimali(Module_Dati.risultati.RisultatiCore.StageElementCSR(col)(row)) + vbCrLf
            End If
          End If

        ElseIf k >= DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPX AndAlso k <= DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPTOT OrElse
               k = DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DISPLVECT Then 'LoadReaction
          ' The reaction grid holds two columns per phase, X then Y. Phase index 1 therefore reads
          ' columns 3 and 4.
          Dim aux As Integer = FaseCorrente * 2
          Dim VSFlexReactions(,) As Double
          VSFlexReactions = Module_Dati.risultati.RisultatiCore.Frm_Displacements_VSFlexGrid1

          Dim nmax As Integer
          Dim nodo As Integer
          Dim riga As Integer
          Dim s As String = ""
          s = "Element: " + indexElement.ToString + vbCrLf + vbCrLf

          If Module_Dati.risultati.RisultatiCore.ElementType = 1 Then
            nmax = 3
          Else
            nmax = 6
          End If

          For i As Integer = 1 To nmax
            If (i > 1) Then
              s += vbCrLf + vbCrLf
            End If
            nodo = G_Elements(indexElement).Nodes(i)
            ' Grid rows are offset by one from node numbers, so node 5 is read from row 6. Column
            ' 0 holds the node label.
            riga = 1 + nodo
            ' Formatto la stringa
            s = s + "Node: " + VSFlexReactions(riga, 0).ToString + vbCrLf _
            + "Reaction X: " + Formatta2Decimali(CSng(VSFlexReactions(riga, aux + 1))) + " kN" + vbCrLf _
            + "Reaction Y: " + Formatta2Decimali(CSng(VSFlexReactions(riga, aux + 2))) + " kN"

          Next

          InfoBox.Text = s
        End If
      Catch ex As Exception
        InfoBox.Text = v
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Tests elements 1 to UBound(G_Elements) in order and returns the first whose polygon contains
  ''' the point. Slot 0 is never tested, and -1 means no hit.
  ''' </summary>
  Public Function FindElement(ByRef x As Double, ByRef Y As Double) As Integer

    Dim nele As Integer
    Dim myX As Double
    Dim myY As Double
    Dim nno As Integer
    Dim n2 As Integer
    Dim n3 As Integer
    Dim n As Integer
    Dim p As PointF

    For nele = 1 To UBound(G_Elements)

      Dim mypoint As New Collection
      nno = G_Elements(nele).Nodes(1)
      n2 = G_Elements(nele).Nodes(2)
      n3 = G_Elements(nele).Nodes(3)

      ' For ElementType 3 or 4, node 4 is prepended, so the polygon is node 4, 1, 2, 3. Other
      ' types use only the triangle formed by nodes 1, 2 and 3.
      If Module_Dati.risultati.RisultatiCore.ElementType = 3 Or
           Module_Dati.risultati.RisultatiCore.ElementType = 4 Then
        n = G_Elements(nele).Nodes(4)
        myX = G_Nodes(n).x
        myY = G_Nodes(n).Y
        p = New PointF(myX, myY)
        mypoint.Add(p)
      End If

      p = New PointF(G_Nodes(nno).x, G_Nodes(nno).Y)
      mypoint.Add(p)

      p = New PointF(G_Nodes(n2).x, G_Nodes(n2).Y)
      mypoint.Add(p)

      p = New PointF(G_Nodes(n3).x, G_Nodes(n3).Y)
      mypoint.Add(p)

      If PtInPolygon(mypoint, New PointF(x, Y)) = True Then
        Return nele
      End If

    Next

    Return -1

  End Function

  ''' <summary>
  ''' Scans nodes 1 to UBound(G_Nodes) for the one closest to the point. The strict "&lt;" keeps the
  ''' earliest node on ties. It reports a hit only when that distance is below the pick tolerance.
  ''' On a miss, Index is set to -1 and dst to Single.MaxValue.
  ''' </summary>
  Public Function FindNearestNode(ByRef x As Single, ByRef Y As Single, ByRef Index As Integer, ByRef dst As Single) As Boolean
    Dim mydst As Single
    Dim mydstClosest As Single
    Dim nop As Integer = UBound(G_Nodes)
    Dim IndexClicest As Integer
    mydst = Single.MaxValue
    mydstClosest = mydst

    For nn As Integer = 1 To nop
      mydst = Math.Sqrt(Math.Pow(G_Nodes(nn).x - x, 2) + Math.Pow(G_Nodes(nn).Y - Y, 2))
      If mydst < mydstClosest Then
        mydstClosest = mydst
        IndexClicest = nn
      End If
    Next

    Dim tolleranza As Double = Canvas1.ActiveDocument.xPixToPt(Canvas1.ActiveDocument.TollerancePixel)
    ' The tolerance is converted to drawing units as the difference of two xPixToPt results, so
    ' any offset cancels and only the scale remains. Abs makes the result positive whatever the
    ' axis direction. For example, xPixToPt(0) = 10 and xPixToPt(5) = 12.5 give 2.5.
    Dim tolleranzaPt As Single = Math.Abs(tolleranza - Canvas1.ActiveDocument.xPixToPt(0))
    If mydstClosest < tolleranzaPt Then
      Index = IndexClicest
      dst = mydstClosest
      Return True
    Else
      Index = -1
      dst = Single.MaxValue
      Return False
    End If

  End Function

  ''' <summary>
  ''' Uses even-odd ray casting. Each edge, with the last point wrapping to the first of the
  ''' one-based Collection, that straddles Target.Y toggles the result when its crossing lies left
  ''' of Target.X. An odd number of crossings means the point is inside.
  ''' </summary>
  Public Shared Function PtInPolygon(ByRef Points As Collection, ByRef Target As PointF) As Boolean
    'Find if a Point lies within the boundaries of a polygon
    'Accepts corner points specified from lower left moving clockwise
    Dim iI As Short
    Dim iJ As Integer
    Dim p1 As PointF
    Dim p2 As PointF
    Dim bResult As Boolean

    bResult = False
    For iI = 1 To Points.Count
      p1 = CType(Points.Item(iI), PointF)
      iJ = CType(IIf((iI + 1 > Points.Count), 1, (iI + 1)), Integer)
      p2 = CType(Points.Item(iJ), PointF)
      ' The half-open test, one endpoint strictly below and the other at or above, counts a vertex
      ' lying exactly at the ray's height only once. It also never accepts a horizontal edge, so
      ' the division below never divides by zero.
      If (p1.Y < Target.Y And p2.Y >= Target.Y Or p2.Y < Target.Y And p1.Y >= Target.Y) Then
        ' Example: for the square (0,0), (0,2), (2,2), (2,0) and target (1,1), only edge
        ' (0,0)-(0,2) crosses left of x = 1. That gives one toggle, so the point is inside.
        If p1.X + (Target.Y - p1.Y) / (p2.Y - p1.Y) * (p2.X - p1.X) < Target.X Then
          bResult = Not bResult
        End If
      End If
    Next iI
    PtInPolygon = bResult
  End Function
#End Region

#Region "OCCUPATA"
  ''' <summary>
  ''' The ribbon items belong to MdiForm1 and outlive this form, so the handlers must be detached
  ''' before the form goes away.
  ''' </summary>
  Private Sub Form_Risultati_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    RimuoviHandlerRibbon()
  End Sub

  Private Sub AggiungiHandlerRibbon()
    For Each tab As RibbonTab In MdiForm1.ContextualTabRisultati.Tabs
      For Each group As RibbonGroup In tab.Groups
        Module_Ribbon.AddItemHandler(group.Items, eH)
      Next
    Next
  End Sub

  Private Sub RimuoviHandlerRibbon()
    For Each tab As RibbonTab In MdiForm1.ContextualTabRisultati.Tabs
      For Each group As RibbonGroup In tab.Groups
        Module_Ribbon.RemoveItemHandler(group.Items, eH)
      Next
    Next
  End Sub

  ''' <summary>
  ''' Central dispatcher for ribbon clicks, context-menu clicks and keyboard shortcuts. It chooses
  ''' an action from sender.Tag, read late-bound.
  ''' </summary>
  Private Sub RibbonExecute(sender As Object, e As EventArgs)
    Dim strHandler As Object = sender.Tag

      Select Case strHandler
        Case TAG_FaseCorrente
          ' Reads the phase back from the combo and redraws with zoom. The Nothing check covers
          ' calls made before the drawing generator exists.
          FaseCorrente = MdiForm1.cRCB_Fase.SelectedIndex
          If Not GeneratoreDisegno Is Nothing Then
            Redraw(True)
          End If

        Case TAG_FasePrecedente
          ' Previous and next only move the combo index within its bounds. No redraw is issued in
          ' these branches.
          If MdiForm1.cRCB_Fase.SelectedIndex > 0 Then
            MdiForm1.cRCB_Fase.SelectedIndex -= 1
          End If

        Case TAG_FaseSuccessiva
          If MdiForm1.cRCB_Fase.SelectedIndex < MdiForm1.cRCB_Fase.Items.Count - 1 Then
            MdiForm1.cRCB_Fase.SelectedIndex += 1
          End If

        Case TAG_OpzioniDisegno
          Using fr As New Form_OpzioniDisegnoPlot
            ' Redraws with zoom unless the dialog returns DialogResult.None.
            If fr.ShowDialog(Me) <> Windows.Forms.DialogResult.None Then
              Redraw(True)
            End If
          End Using

        Case TAG_ForzeInterne
          ' Toggles a global drawing option, then redraws without zooming so the current view is
          ' kept.
          Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne = Not Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne
          Redraw(False)

        Case TAG_ZoomAll
          Canvas1.ZoomAll()
        Case TAG_ZoomIn
          Canvas1.ZoomIn()
        Case TAG_ZoomOut
          Canvas1.ZoomOut()

        Case TAG_MostraSpettro
          ' Spectrum mode does nothing when SoftwareMode is 0.
          If (SoftwareMode = 0) Then
            ' Non fare niente
            Return
          End If
          ResultsPlot_ShowSpectru = Not ResultsPlot_ShowSpectru
          If ResultsPlot_ShowSpectru Then
            ' Passing -1 with a text routes the message through the same cache as hover updates.
            ' Turning the mode off passes Nothing, which restores the default hint.
            UpdateInfoElementNew(-1, Lr(1586, "Clicca su un nodo monitorato oppure usare: Ctrl + click sul mapp"))
          Else
            UpdateInfoElementNew(-1)
          End If
          Redraw(False)
        Case TAG_Shortcut
          MdiForm1.RibbonExecute(sender, e)
        Case TAG_Sisma
          Redraw(False)
      End Select

  End Sub

  ''' <summary>
  ''' Handles AfterSelect. Selecting a group header puts the selection back on the last child. A
  ''' selected child becomes LastSelectedNode, whose setter redraws. The legend is hidden for the
  ''' Displacements plots.
  ''' </summary>
  Private Sub TreeView1_NodeMouseClick(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect
    If e.Node Is Nothing OrElse e.Node.Name = "Parent" Then
      TreeView1.SelectedNode = LastSelectedNode
      Exit Sub
    Else
      Me.LastSelectedNode = e.Node
    End If

    ' The parent text is compared with the same translated label that CreaTreeView used for the
    ' Displacements group.
    If e.Node.Name = "Child" AndAlso e.Node.Parent.Text = Lr(1112, "Displacements") Then
      PictureBox_Legenda.Visible = False
    Else
      PictureBox_Legenda.Visible = True
      PictureBox_Legenda.BringToFront()
    End If


  End Sub

  Private Sub Redraw(zoomAll As Boolean)
    ' Tag is either a plot-type enum value or one of the modal integers (1001 and up, 2001 and
    ' up). The phase is passed one-based. The seismic index counts the fixed first combo entry as
    ' 0.
    GeneratoreDisegno.Disegna(LastSelectedNode.Tag, LastSelectedNode.Text, FaseCorrente + 1, MdiForm1.RCB_Sisma.SelectedIndex, zoomAll)
  End Sub

  Private Sub TreeView1_BeforeCollapse(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView1.BeforeCollapse
    ' Collapsing is always cancelled, so the tree stays fully expanded.
    e.Cancel = True
  End Sub

#End Region

#Region "KEYDOWN"
  Private Sub Canvas1_KeyDown(sender As Object, e As KeyEventArgs) Handles Canvas1.KeyDown
    Dim chiave As Keys = e.KeyData
    ' Keys found in the shortcut table are turned into a temporary RibbonButton carrying the
    ' mapped Tag, so the keystroke goes through the same RibbonExecute dispatch as a click.
    If MdiForm1.ShortcutPlotRisultati.ContainsKey(chiave) Then
      Dim btn As New C1.Win.Ribbon.RibbonButton With {.Tag = MdiForm1.ShortcutPlotRisultati(chiave)}
      RibbonExecute(btn, EventArgs.Empty)
    End If
  End Sub

  Private Sub TreeView1_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeView1.KeyDown
    If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse
                        e.KeyCode = Keys.Left OrElse
                        e.KeyCode = Keys.Right Then
      ' Arrow keys are swallowed, so the keyboard cannot move the tree selection. Only the mouse
      ' or code can change the plot.
      e.Handled = True
    End If
  End Sub
#End Region

  Private Sub Canvas1_MouseEnter(sender As Object, e As EventArgs) Handles Canvas1.MouseEnter
    Me.Canvas1.ActiveDocument.SetAsDefaultCad()
  End Sub

  ''' <summary>
  ''' A left click in spectrum mode picks a node. The right-button menu is reached only through the
  ''' ElseIf, that is, only when spectrum mode is off.
  ''' </summary>
  Private Sub Canvas1_MouseDown(sender As Object, e As MouseEventArgs) Handles Canvas1.MouseDown
    Dim CadX As Double = GetCadTransposedMouseX(Canvas1, e)
    Dim CadY As Double = GetCadTransposedMouseY(Canvas1, e)

    ' solo se sto mostrando lo spettro : il mouse è in hand se passo sopra un nodo monitorato.
    If ResultsPlot_ShowSpectru Then
      Dim indexNode As Integer
      Dim dst As Single
      If e.Button = Windows.Forms.MouseButtons.Left Then
        Dim trovato As Boolean = FindNearestNode(CadX, CadY, indexNode, dst)
        If trovato AndAlso (indexNode > -1) Then
          ' Without a monitored-node list, the dialog gets the node number itself.
          If MonitorisedNodes Is Nothing OrElse UBound(MonitorisedNodes) < 1 Then

            Canvas1.Cursor = Cursors.Hand
            Dim autolock = False ' sugli appoggi monitorati non posso avere cerniere.
            Using form = New Form_SpettriRSL(indexNode, ResultsPlot_ShowSpectru, autolock)
              form.ShowDialog(Me)
            End Using
            ResultsPlot_ShowSpectru = False
            Me.Redraw(False)
          ElseIf UBound(MonitorisedNodes) > 0 AndAlso MonitorisedNodes.Contains(indexNode) Then
            Canvas1.Cursor = Cursors.Hand
            Dim autolock = False ' sugli appoggi monitorati non posso avere cerniere.
            ' With a monitored-node list, the dialog gets the node's position in that list rather
            ' than its number. For example, with MonitorisedNodes = {0, 12, 30}, node 30 is passed
            ' as 2.
            Using form = New Form_SpettriRSL(MonitorisedNodes.ToList.IndexOf(indexNode), ResultsPlot_ShowSpectru, autolock)
              form.ShowDialog(Me)
            End Using
            ' Spectrum mode ends after one dialog, and the plot is redrawn without zoom.
            ResultsPlot_ShowSpectru = False
            Me.Redraw(False)
          End If

        End If

      End If
    ElseIf e.Button = Windows.Forms.MouseButtons.Right Then

      MostraContextMenu()
    End If


  End Sub

  ''' <summary>
  ''' Rebuilds the menu on each call from the ribbon buttons. Each item's Click is wired to
  ''' RibbonExecute, so menu choices dispatch by the same Tags as the ribbon. The spectrum item
  ''' appears only while the RSL group and its button are visible.
  ''' </summary>
  Private Sub MostraContextMenu()
    ContextMenuStrip.Items.Clear()
    ContextMenuStrip.ShowItemToolTips = False
    AddHandler (Module_Ribbon.AddRibbonItemToContextItems(MdiForm1.RB_OpzioniDisegno_plotrisultati, ContextMenuStrip.Items)).Click, AddressOf RibbonExecute
    ContextMenuStrip.Items.Add(New ToolStripSeparator)

    If MdiForm1.RG_RSL.Visible AndAlso MdiForm1.RTB_MostraSpettro.Visible Then ' sto in RSL

      AddHandler (AddRibbonItemToContextItems(MdiForm1.RTB_MostraSpettro, ContextMenuStrip.Items)).Click, AddressOf RibbonExecute

      ContextMenuStrip.Items.Add(New ToolStripSeparator)
    End If

    AddHandler (AddRibbonItemToContextItems(MdiForm1.RB_ZoomAll_plotrisultati, ContextMenuStrip.Items)).Click, AddressOf RibbonExecute
    AddHandler (AddRibbonItemToContextItems(MdiForm1.RB_ZoomIn_plotrisultati, ContextMenuStrip.Items)).Click, AddressOf RibbonExecute
    AddHandler (AddRibbonItemToContextItems(MdiForm1.RB_ZoomOut_plotrisultati, ContextMenuStrip.Items)).Click, AddressOf RibbonExecute

    ContextMenuStrip.Show(MousePosition)
  End Sub

#Region "Comunicazione form Plot con treeview"

  ''' <summary>
  ''' A node without a Tag maps to enum value 0, so callers always receive a plot type.
  ''' </summary>
  Friend Function GetViewFromNode(nodo2 As TreeNode) As DisegnoRisultati.EPLOTRESULT_TYPE
    If nodo2.Tag Is Nothing Then
      Return CType(0, DisegnoRisultati.EPLOTRESULT_TYPE)
    End If

    Return CType(nodo2.Tag, DisegnoRisultati.EPLOTRESULT_TYPE)
  End Function

  ''' <summary>
  ''' Sets phase and node together. Redraw(True) is called here only when both were already current.
  ''' When the node changes, the AfterSelect handler redraws through LastSelectedNode.
  ''' </summary>
  Public Sub SetNodoFase_DisegnoForzato(nodo2 As TreeNode, fase As Integer)
    Dim disegnoForzato As Boolean = FaseCorrente <> fase OrElse nodo2 IsNot TreeView1.SelectedNode
    FaseCorrente = fase
    TreeView1.SelectedNode = nodo2

    If Not disegnoForzato Then
      Redraw(True)
    End If
  End Sub
  ''' <summary>
  ''' Changes the phase and syncs the combo through the property, without redrawing.
  ''' </summary>
  Public Sub SetFase(fase As Integer)
    Dim precedente = FaseCorrente
    FaseCorrente = fase
  End Sub
  Friend Sub SetNodoSelezionato(nodo2 As TreeNode)
    TreeView1.SelectedNode = nodo2
  End Sub

#End Region

  Friend Function GetCadImage(w As Integer, h As Integer) As Image
    ' Renders the current canvas view to a bitmap of the requested size.
    Return Canvas1.GetBitmapCurrentView(w, h)
  End Function

  Friend Function GetLegenda() As Image
    Return PictureBox_Legenda.Image
  End Function

  Friend Sub setSisma(numSisma As Integer)
    ' Adds one because index 0 of the combo is the fixed entry placed before the numbered records.
    MdiForm1.RCB_Sisma.SelectedIndex = numSisma + 1
  End Sub

#Region "Spettro"


  ''' <summary>
  ''' When Nothing, or when only slot 0 exists, MouseMove and MouseDown accept any node instead of
  ''' checking membership.
  ''' </summary>
  Private MonitorisedNodes() As Short
  ''' <summary>
  ''' Element and node arrays are read from index 1. Node numbers stored in an element index G_Nodes
  ''' directly.
  ''' </summary>
  Private G_Elements() As Element_Type
  Private G_Nodes() As Node_Type
  Private G_StageConstruction() As Staged_Type
  ''' <summary>
  ''' The value -2 differs from -1 (no element) and from every valid index, so the first
  ''' EvidenziaElemento call never hits the cache.
  ''' </summary>
  Private ultimoEvidenziato As Integer = -2
  ''' <summary>
  ''' The value -2 makes the first UpdateInfoElementNew call always refresh InfoBox.
  ''' </summary>
  Private ultimoNodoInfo As Integer = -2
  Private ultimoCustomText As String = Nothing
#End Region

End Class
