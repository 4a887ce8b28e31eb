' Shows the numeric results of one finished analysis as tables, plus one chart, inside a single
' form. The constructor builds a two-level tree from the results it is given. Each leaf's Tag
' holds a Views value, and a result kind gets a leaf only when HaDati finds its array. Selecting a
' node runs TreeView1_AfterSelect, which empties fg, rebuilds its headers from the phase count and
' copies the chosen array into it, or puts Chart1 in the grid's place for the load curve.
' GetTabella and GetGrafico let other code select a node and take back the filled control, and a
' right click on fg opens a copy / select-all menu.
Imports C1.Win.FlexGrid
Imports DaltaBex.Solver

Public Class Form_RisultatiNumerici

    ''' <summary>
    ''' Every branch node is added with KEY_PARENT and every leaf with KEY_CHILD, so these keys
    ''' never tell two nodes apart; GetNodeFromView finds nodes by their Tag instead.
    ''' </summary>
    Private Const KEY_PARENT As String = "Parent"
    Private Const KEY_CHILD As String = "Child"
    ''' <summary>
    ''' Set once in New; every selection reads its two-dimensional array from here again, so the
    ''' form keeps no copy of the values between selections.
    ''' </summary>
    Private risultati As RisultatiAnalisi

    ''' <summary>
    ''' Created in New and emptied and refilled by ShowContextMenu on each right click on fg, so its
    ''' items always belong to the latest click.
    ''' </summary>
    Public ContextMenuStrip As System.Windows.Forms.ContextMenuStrip

    ''' <summary>
    ''' Taken from fasi.Count in New and used as the number of column blocks whose headers the
    ''' phased views write, e.g. 3 gives blocks headed FASE 1, FASE 2 and FASE 3.
    ''' </summary>
    Private uBound_G_StageConstruction As Integer

    ''' <summary>
    ''' Leaves store one of these values in Tag and AfterSelect switches on it; branch nodes store
    ''' None, which only shows a notice. GetViewFromNode returns the same Tag, so changing a value's
    ''' meaning changes both places.
    ''' </summary>
    Public Enum Views
        None = 0
        TensioniAiPuntiDiGauss
        TensioniMedieAiNodi
        SforziElementiLineari
        SforziChiodi
        SforziGeogriglia
        SforziAncoraggi
        SpostamentiElementiPiani
        Flussi
        SpostamentiElementiLineari
        SpostamentiChiodi
        SpostamentiGeogriglie
        SpostamentiAncoraggi
        FormeModali
        ForzeSismiche
        TimeHistorySpostamenti
        DeformazioneAiPuntiDiGauss
        DeformazioniMedieAiNodi
        RelazioneAnalisiNonLineare
        Grafico
    End Enum
    ''' <summary>
    ''' Shows the results of one analysis: one tree branch per kind of result, one leaf per view.
    ''' The images (grey, green) mark the selected leaf; Nothing leaves the tree without images.
    ''' </summary>
    Public Sub New(risultati As RisultatiAnalisi, immagini As ImageList)
        InitializeComponent()
        ' Must be stored before the loop below, because HaDati reads this field to decide which
        ' leaves to add.
        Me.risultati = risultati
        ' Read only here; later selections reuse this count even if fasi changes while the form is
        ' open.
        uBound_G_StageConstruction = fasi.Count
        ContextMenuStrip = New System.Windows.Forms.ContextMenuStrip
        TreeView1.ImageList = immagini
        ' Index 1 of the image list is drawn on whichever node is selected; nodes added below set
        ' no ImageIndex, so unselected nodes use the list's default index.
        TreeView1.SelectedImageIndex = 1
        ' Each array holds the branch text first and then the views in the order their leaves
        ' appear; the tree order is set here, not by the enum order.
        For Each ramo As Object() In {New Object() {"Tensioni", Views.TensioniAiPuntiDiGauss, Views.TensioniMedieAiNodi},
                                      New Object() {"Deformazioni", Views.DeformazioneAiPuntiDiGauss, Views.DeformazioniMedieAiNodi},
                                      New Object() {"Spostamenti", Views.SpostamentiElementiPiani, Views.SpostamentiElementiLineari, Views.SpostamentiChiodi, Views.SpostamentiGeogriglie, Views.SpostamentiAncoraggi, Views.TimeHistorySpostamenti},
                                      New Object() {"Sforzi", Views.SforziElementiLineari, Views.SforziChiodi, Views.SforziGeogriglia, Views.SforziAncoraggi},
                                      New Object() {"Flussi", Views.Flussi},
                                      New Object() {"Analisi modale", Views.FormeModali, Views.ForzeSismiche},
                                      New Object() {"Analisi non lineare", Views.RelazioneAnalisiNonLineare, Views.Grafico}}
            ' The same text goes to Lr as both arguments, and the branch is tagged None so that
            ' selecting it shows the notice of AfterSelect.
            Dim n As TreeNode = TreeView1.Nodes.Add(KEY_PARENT, Lr(ramo(0), ramo(0)))
            n.Tag = Views.None
            ' Skip(1) drops the branch text and yields Objects, which For Each converts back to
            ' Views.
            For Each v As Views In ramo.Skip(1)
                ' Views without data are skipped here, so AfterSelect's own Nothing checks only
                ' matter when the array is cleared after the form is built.
                If Not HaDati(v) Then Continue For
                ' The time histories get a leaf a record, whose ToolTipText is the record's 1-based index AfterSelect reads.
                Dim storie = If(v = Views.TimeHistorySpostamenti, risultati.frm_TimeHistoryNodes_Grids_ind0.Count, 1)
                ' For every view but the time histories storie is 1, so the loop runs once, adds
                ' no number to the text and stores "1" as ToolTipText. With 3 records it adds
                ' leaves ending in " 1", " 2" and " 3".
                For k = 1 To storie
                    With n.Nodes.Add(KEY_CHILD, Lr(v.ToString, v.ToString) & If(storie > 1, " " & k, ""))
                        .Tag = v : .ToolTipText = k.ToString
                    End With
                Next
            Next
            ' A branch whose views all lack data would be empty, so it is removed instead of being
            ' shown with no leaves.
            If n.Nodes.Count = 0 Then n.Remove()
        Next
        ' All branches open at once, since the tree has only two levels and few leaves.
        TreeView1.ExpandAll()
    End Sub

    ''' <summary>
    ''' Whether the array(s) the view reads in AfterSelect exist (the nonlinear report's also holds a cell that is not empty,
    ''' which a linear or seismic run's does not). As in the plot tree of Form_Risultati, views without
    ''' results get no leaf, so the report's tables are never the 1x1 notice.
    ''' </summary>
    Private Function HaDati(v As Views) As Boolean
        ' The array numbering does not follow the enum: SforziChiodi reads grid 3 and
        ' SforziElementiLineari grid 4. AfterSelect reads the same pairs, so a change here needs
        ' the same change there.
        Select Case v
            Case Views.TensioniAiPuntiDiGauss : Return risultati.Frm_GaussSTresses_VSFlexGrid1 IsNot Nothing
            Case Views.TensioniMedieAiNodi : Return risultati.Frm_GaussSTresses_VSFlexGrid2 IsNot Nothing
            Case Views.SforziChiodi : Return risultati.Frm_GaussSTresses_VSFlexGrid3 IsNot Nothing
            Case Views.SforziElementiLineari : Return risultati.Frm_GaussSTresses_VSFlexGrid4 IsNot Nothing
            Case Views.SforziGeogriglia : Return risultati.Frm_GaussSTresses_VSFlexGrid5 IsNot Nothing
            Case Views.SforziAncoraggi : Return risultati.Frm_GaussSTresses_VSFlexGrid6 IsNot Nothing
            Case Views.SpostamentiElementiPiani : Return risultati.Frm_Displacements_VSFlexGrid1 IsNot Nothing
            Case Views.Flussi : Return risultati.Frm_Displacements_VSFlexGrid2 IsNot Nothing
            Case Views.SpostamentiElementiLineari : Return risultati.Frm_Displacements_VSFlexGrid3 IsNot Nothing
            Case Views.SpostamentiChiodi : Return risultati.Frm_Displacements_VSFlexGrid4 IsNot Nothing
            Case Views.SpostamentiGeogriglie : Return risultati.Frm_Displacements_VSFlexGrid5 IsNot Nothing
            Case Views.SpostamentiAncoraggi : Return risultati.Frm_Displacements_VSFlexGrid6 IsNot Nothing
            Case Views.FormeModali : Return risultati.Frm_ModalShapes_VSFlexGrid1 IsNot Nothing
            Case Views.ForzeSismiche : Return risultati.Frm_SeismicForces_VSFlexGrid1 IsNot Nothing
            ' The time histories need at least one record because the constructor adds one leaf
            ' per record.
            Case Views.TimeHistorySpostamenti : Return risultati.frm_TimeHistoryNodes_Grids_ind0 IsNot Nothing AndAlso risultati.frm_TimeHistoryNodes_Grids_ind0.Count > 0
            Case Views.DeformazioneAiPuntiDiGauss : Return risultati.Frm_Strains_VSFlexGrid1 IsNot Nothing
            Case Views.DeformazioniMedieAiNodi : Return risultati.Frm_Strains_VSFlexGrid2 IsNot Nothing
            ' CStr turns a Nothing cell into "", so the check is true only when some cell holds
            ' non-empty text. The chart leaf shares this test because it draws from the same
            ' array.
            Case Views.RelazioneAnalisiNonLineare, Views.Grafico : Return risultati.Frm_NonlinearRepot_VSFlexGrid1 IsNot Nothing AndAlso risultati.Frm_NonlinearRepot_VSFlexGrid1.Cast(Of Object).Any(Function(c) CStr(c) <> "")
        End Select
        ' Reached for None and any value not listed above, which therefore never gets a leaf.
        Return False
    End Function

    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) _
                                Handles TreeView1.AfterSelect
        Try
            ' These three lines undo the Grafico case (and GetGrafico) on every selection: the
            ' chart is detached and the filter bar and fg return to the layout panel. They run
            ' before the Nothing check so the grid comes back even when nothing is selected.
            Chart1.Parent = Nothing
            FlexGridFilterBar1.Parent = TableLayoutPanel1
            fg.Parent = TableLayoutPanel1
            If TreeView1.SelectedNode Is Nothing Then Exit Sub

            ' Setting the row count to 0 and then 1 clears every row the previous view filled,
            ' leaving one blank header row and one column for the case below to resize.
            fg.Rows.Count = 0
            fg.Rows.Count = 1
            fg.Cols.Count = 1

            ' These reset the layout left by the previous view, including ExtendLastCol, which
            ' AvvisoInTabella turns on.
            fg.Rows.Fixed = 1
            fg.Cols.Fixed = 0
            fg.ExtendLastCol = False

            ' Shared column offset: the phased views set it to the first column before a phase
            ' block, minus one.
            Dim i As Integer

            ' The Tag set in New is an Object; CType converts it back to Views.
            Select Case CType(TreeView1.SelectedNode.Tag, Views)
                Case Views.None : AvvisoInTabella(Lr(1095, "Nessun argomento selezionato"))
                Case Views.TensioniAiPuntiDiGauss
                    ' Each table case starts with a Nothing check, so a cleared array shows the
                    ' notice instead of failing in GetLength.
                    If risultati.Frm_GaussSTresses_VSFlexGrid1 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    ' fg takes the size of the source array, so the array must already include its
                    ' two header rows and its element-number column.
                    fg.Rows.Count = risultati.Frm_GaussSTresses_VSFlexGrid1.GetLength(0)
                    fg.Cols.Count = risultati.Frm_GaussSTresses_VSFlexGrid1.GetLength(1)
                    ' Each phase gets a block of 8 columns when Stare is 3 and 7 otherwise, after
                    ' the element column 0. Example: Stare = 3 and t = 2 give i = 8, so phase 2
                    ' fills columns 9 to 16.
                    For t = 1 To uBound_G_StageConstruction
                        If risultati.Stare = 3 Then
                            i = 8 * t - 8
                            ' Row 1 holds the quantity and its unit on two lines; row 0 repeats
                            ' the phase text over the whole block so that row merging joins it
                            ' into one caption.
                            fg(1, 1 + i) = "Sig x prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 2 + i) = "Sig y prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 3 + i) = "Tau xy prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 4 + i) = "Sig x tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 5 + i) = "Sig y tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 6 + i) = "Tau xy tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 7 + i) = "Sig 3" & Environment.NewLine & "Kg/cmq"
                            fg(1, 8 + i) = "Rot." & Environment.NewLine & "Kg/cmq"
                            fg(0, 1 + i) = "FASE " & t
                            fg(0, 2 + i) = "FASE " & t
                            fg(0, 3 + i) = "FASE " & t
                            fg(0, 4 + i) = "FASE " & t
                            fg(0, 5 + i) = "FASE " & t
                            fg(0, 6 + i) = "FASE " & t
                            fg(0, 7 + i) = "FASE " & t
                            fg(0, 8 + i) = "FASE " & t
                        Else
                            ' The 7-column block has no "Sig x tot" column, so with Stare other
                            ' than 3 the phase blocks start 7 columns apart, e.g. phase 2 at
                            ' column 8.
                            i = 7 * t - 7
                            fg(1, 1 + i) = "Sig x prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 2 + i) = "Sig y prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 3 + i) = "Tau xy prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 4 + i) = "Sig y tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 5 + i) = "Tau xy tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 6 + i) = "Sig 3" & Environment.NewLine & "Kg/cmq"
                            fg(1, 7 + i) = "Rot." & Environment.NewLine & "Kg/cmq"
                            fg(0, 1 + i) = "FASE " & t
                            fg(0, 2 + i) = "FASE " & t
                            fg(0, 3 + i) = "FASE " & t
                            fg(0, 4 + i) = "FASE " & t
                            fg(0, 5 + i) = "FASE " & t
                            fg(0, 6 + i) = "FASE " & t
                            fg(0, 7 + i) = "FASE " & t
                        End If
                    Next
                    ' Copying starts at row 2 so the headers written above are kept; all columns
                    ' are copied, including column 0 with the element numbers.
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_GaussSTresses_VSFlexGrid1(ii, iii)
                        Next
                    Next
                    ' Both header cells of column 0 get the same text so that column merging shows
                    ' it once across the two fixed rows.
                    fg(0, 0) = Lr(1171, "Elemento piano")
                    fg(1, 0) = Lr(1171, "Elemento piano")
                    ' Column 0 is left out so the element numbers show without the two-decimal N2
                    ' format.
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    ' Two fixed rows and one fixed column keep the headers and element numbers
                    ' visible while scrolling, and give the filter bar its header rows.
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    ' Merging is turned on only for row 0 and column 0, where neighbouring cells
                    ' repeat the same text on purpose.
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    ' The column and both header rows are resized after all text is written,
                    ' because the two-line headers need the taller rows.
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.TensioniMedieAiNodi
                    If risultati.Frm_GaussSTresses_VSFlexGrid2 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_GaussSTresses_VSFlexGrid2.GetLength(0)
                    fg.Cols.Count = risultati.Frm_GaussSTresses_VSFlexGrid2.GetLength(1)
                    ' Averages at the nodes use one column fewer per phase than the Gauss points:
                    ' 7 with Stare = 3 and 6 otherwise, so phase 3 with Stare = 3 starts at column
                    ' 15.
                    For t = 1 To uBound_G_StageConstruction
                        If risultati.Stare = 3 Then
                            i = 7 * t - 7
                            fg(1, 1 + i) = "Sig x prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 2 + i) = "Sig y prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 3 + i) = "Tau xy prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 4 + i) = "Sig x tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 5 + i) = "Sig y tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 6 + i) = "Tau xy tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 7 + i) = "Rot." & Environment.NewLine & "Kg/cmq"
                            fg(0, 1 + i) = "FASE " & t
                            fg(0, 2 + i) = "FASE " & t
                            fg(0, 3 + i) = "FASE " & t
                            fg(0, 4 + i) = "FASE " & t
                            fg(0, 5 + i) = "FASE " & t
                            fg(0, 6 + i) = "FASE " & t
                            fg(0, 7 + i) = "FASE " & t
                        Else
                            i = 6 * t - 6
                            fg(1, 1 + i) = "Sig x prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 2 + i) = "Sig y prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 3 + i) = "Tau xy prec" & Environment.NewLine & "Kg/cmq"
                            fg(1, 4 + i) = "Sig y tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 5 + i) = "Tau xy tot" & Environment.NewLine & "Kg/cmq"
                            fg(1, 6 + i) = "Rot." & Environment.NewLine & "Kg/cmq"
                            fg(0, 1 + i) = "FASE " & t
                            fg(0, 2 + i) = "FASE " & t
                            fg(0, 3 + i) = "FASE " & t
                            fg(0, 4 + i) = "FASE " & t
                            fg(0, 5 + i) = "FASE " & t
                            fg(0, 6 + i) = "FASE " & t
                        End If
                    Next
                    ' As in the Gauss view, the source array supplies rows 2 onward and fg keeps
                    ' its own two header rows.
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_GaussSTresses_VSFlexGrid2(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1171, "Elemento piano")
                    fg(1, 0) = Lr(1171, "Elemento piano")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SforziElementiLineari
                    If risultati.Frm_GaussSTresses_VSFlexGrid4 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_GaussSTresses_VSFlexGrid4.GetLength(0)
                    fg.Cols.Count = risultati.Frm_GaussSTresses_VSFlexGrid4.GetLength(1)

                    ' Beam forces always use 6 columns per phase whatever Stare is: N, V, M and
                    ' then Ni, Vi, Mi. Phase 2 therefore covers columns 7 to 12.
                    For t = 1 To uBound_G_StageConstruction
                        i = 6 * t - 6
                        fg(1, 1 + i) = "N" & Environment.NewLine & "Kg"
                        fg(1, 2 + i) = "V" & Environment.NewLine & "Kg"
                        fg(1, 3 + i) = "M" & Environment.NewLine & "Kgm"
                        fg(1, 4 + i) = "Ni" & Environment.NewLine & "Kg"
                        fg(1, 5 + i) = "Vi" & Environment.NewLine & "Kg"
                        fg(1, 6 + i) = "Mi" & Environment.NewLine & "Kgm"
                        fg(0, 1 + i) = "FASE " & t
                        fg(0, 2 + i) = "FASE " & t
                        fg(0, 3 + i) = "FASE " & t
                        fg(0, 4 + i) = "FASE " & t
                        fg(0, 5 + i) = "FASE " & t
                        fg(0, 6 + i) = "FASE " & t
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            ' Only this view passes each copied cell through ValR before storing
                            ' it; the other views store the array values as they are.
                            fg(ii, iii) = ValR(risultati.Frm_GaussSTresses_VSFlexGrid4(ii, iii))
                        Next
                    Next
                    ' The header of column 0 is written after the copy, which also wrote column 0
                    ' but only from row 2 down.
                    fg(0, 0) = Lr(1136, "Elemento")
                    fg(1, 0) = Lr(1136, "Elemento")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SforziChiodi
                    If risultati.Frm_GaussSTresses_VSFlexGrid3 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_GaussSTresses_VSFlexGrid3.GetLength(0)
                    fg.Cols.Count = risultati.Frm_GaussSTresses_VSFlexGrid3.GetLength(1)

                    ' Same 6-column layout per phase as the beam forces, but the cells are copied
                    ' without ValR.
                    For t = 1 To uBound_G_StageConstruction
                        i = 6 * t - 6
                        fg(1, 1 + i) = "N" & Environment.NewLine & "Kg"
                        fg(1, 2 + i) = "V" & Environment.NewLine & "Kg"
                        fg(1, 3 + i) = "M" & Environment.NewLine & "Kgm"
                        fg(1, 4 + i) = "Ni" & Environment.NewLine & "Kg"
                        fg(1, 5 + i) = "Vi" & Environment.NewLine & "Kg"
                        fg(1, 6 + i) = "Mi" & Environment.NewLine & "Kgm"
                        fg(0, 1 + i) = "FASE " & t
                        fg(0, 2 + i) = "FASE " & t
                        fg(0, 3 + i) = "FASE " & t
                        fg(0, 4 + i) = "FASE " & t
                        fg(0, 5 + i) = "FASE " & t
                        fg(0, 6 + i) = "FASE " & t
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_GaussSTresses_VSFlexGrid3(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1132, "Chiodo")
                    fg(1, 0) = Lr(1132, "Chiodo")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SforziGeogriglia
                    If risultati.Frm_GaussSTresses_VSFlexGrid5 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_GaussSTresses_VSFlexGrid5.GetLength(0)
                    fg.Cols.Count = risultati.Frm_GaussSTresses_VSFlexGrid5.GetLength(1)

                    ' Two columns per phase, N and Ni, so phase 3 covers columns 5 and 6.
                    For t = 1 To uBound_G_StageConstruction
                        i = 2 * t - 2
                        fg(1, 1 + i) = "N" & Environment.NewLine & "Kg"
                        fg(1, 2 + i) = "Ni" & Environment.NewLine & "Kg"
                        fg(0, 1 + i) = "FASE " & t
                        fg(0, 2 + i) = "FASE " & t
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_GaussSTresses_VSFlexGrid5(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1415, "Geogriglia")
                    fg(1, 0) = Lr(1415, "Geogriglia")

                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SforziAncoraggi
                    If risultati.Frm_GaussSTresses_VSFlexGrid6 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_GaussSTresses_VSFlexGrid6.GetLength(0)
                    fg.Cols.Count = risultati.Frm_GaussSTresses_VSFlexGrid6.GetLength(1)

                    ' The anchor forces take their headers from the array itself: every row, 0
                    ' included, is copied and no fixed rows, merging or number format are set, so
                    ' the grid keeps the defaults set at the top of the handler.
                    For iii = 0 To fg.Rows.Count - 1
                        For ii = 0 To fg.Cols.Count - 1
                            fg(iii, ii) = risultati.Frm_GaussSTresses_VSFlexGrid6(iii, ii)
                        Next
                    Next

                Case Views.SpostamentiElementiPiani
                    If risultati.Frm_Displacements_VSFlexGrid1 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub

                    fg.Rows.Count = risultati.Frm_Displacements_VSFlexGrid1.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Displacements_VSFlexGrid1.GetLength(1)

                    ' Unlike the other phased views, each phase's header writes sit in their own
                    ' Try whose Catch does nothing, so an error in one phase skips that phase's
                    ' headers and the loop goes on with the next one instead of ending in the
                    ' outer message box.
                    For iii = 1 To uBound_G_StageConstruction
                        Try
                            i = 2 * iii - 2
                            fg(1, 1 + i) = "U" & Environment.NewLine & "cm"
                            fg(1, 2 + i) = "V" & Environment.NewLine & "cm"
                            fg(0, 1 + i) = "FASE " & iii
                            fg(0, 2 + i) = "FASE " & iii
                        Catch ex As Exception
                        End Try
                    Next

                    ' The bounds come from the source array, which sized fg just above, so they
                    ' match fg's row and column counts.
                    For ii = 2 To risultati.Frm_Displacements_VSFlexGrid1.GetLength(0) - 1
                        For iii = 0 To risultati.Frm_Displacements_VSFlexGrid1.GetLength(1) - 1
                            fg(ii, iii) = risultati.Frm_Displacements_VSFlexGrid1(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1096, "Nodo")
                    fg(1, 0) = Lr(1096, "Nodo")

                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.FormeModali
                    If risultati.Frm_ModalShapes_VSFlexGrid1 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_ModalShapes_VSFlexGrid1.GetLength(0)
                    fg.Cols.Count = risultati.Frm_ModalShapes_VSFlexGrid1.GetLength(1)

                    ' One block of 12 columns per phase, made of 6 modes with a u and a v column
                    ' each. Example: the second block starts at iii = 13, so mode 3 writes columns
                    ' 17 and 18, and 13 \ 12 + 1 gives phase 2.
                    For iii = 1 To fg.Cols.Count - 1 Step 2 * 6
                        For ii = 1 To 6
                            ' The phase caption is formatted once per pair and copied to the
                            ' second column of the pair, so row 0 reads the same across the whole
                            ' block.
                            fg(0, iii + ii * 2 - 2) = String.Format(Lr(1099, "Fase {0}"), iii \ (2 * 6) + 1)
                            fg(0, iii + ii * 2 - 1) = fg(0, iii + ii * 2 - 2)
                            fg(1, iii + ii * 2 - 2) = String.Format(Lr(1562, "Modo {0}"), ii)
                            fg(1, iii + ii * 2 - 1) = String.Format(Lr(1562, "Modo {0}"), ii)
                            fg(2, iii + ii * 2 - 2) = "u"
                            fg(2, iii + ii * 2 - 1) = "v"
                        Next
                    Next
                    ' This view has three header rows, so all three get the same text in column 0
                    ' for merging.
                    For i = 0 To 2
                        fg(i, 0) = Lr(1096, "Nodo")
                    Next
                    ' Data start at row 3, below the three header rows.
                    For ii = 3 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_ModalShapes_VSFlexGrid1(ii, iii)
                        Next
                    Next
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    ' Rows 1 and 2 also merge so that each mode caption spans its u and v pair;
                    ' the third header row keeps its default alignment and height.
                    fg.Rows.Fixed = 3
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Rows(1).AllowMerging = True
                    fg.Rows(2).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.ForzeSismiche
                    If risultati.Frm_SeismicForces_VSFlexGrid1 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub

                    fg.Rows.Count = risultati.Frm_SeismicForces_VSFlexGrid1.GetLength(0)
                    fg.Cols.Count = risultati.Frm_SeismicForces_VSFlexGrid1.GetLength(1)

                    ' Same 12-column layout as the modal shapes: 6 modes, each with u and v, one
                    ' block per phase derived from the column count.
                    For iii = 1 To fg.Cols.Count - 1 Step 2 * 6
                        For ii = 1 To 6
                            fg(0, iii + ii * 2 - 2) = String.Format(Lr(1099, "Fase {0}"), iii \ (2 * 6) + 1)
                            fg(0, iii + ii * 2 - 1) = fg(0, iii + ii * 2 - 2)
                            fg(1, iii + ii * 2 - 2) = String.Format(Lr(1337, "Forze modo {0}"), ii)
                            fg(1, iii + ii * 2 - 1) = String.Format(Lr(1337, "Forze modo {0}"), ii)
                            fg(2, iii + ii * 2 - 2) = "u"
                            fg(2, iii + ii * 2 - 1) = "v"
                        Next
                    Next

                    For i = 0 To 2
                        fg(i, 0) = Lr(1096, "Nodo")
                    Next

                    ' Rows 0 to 2 hold the headers written above, so the copy starts at row 3.
                    For ii = 3 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_SeismicForces_VSFlexGrid1(ii, iii)
                        Next
                    Next

                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 3
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Rows(1).AllowMerging = True
                    fg.Rows(2).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)

                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter

                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.Flussi
                    If risultati.Frm_Displacements_VSFlexGrid2 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_Displacements_VSFlexGrid2.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Displacements_VSFlexGrid2.GetLength(1)
                    ' Seven columns per phase for the flow results, so phase 2 covers columns 8 to
                    ' 14; the text for Pressione is written twice, into the third and fourth
                    ' column of each block.
                    For iii = 1 To uBound_G_StageConstruction
                        i = 7 * iii - 7
                        fg(1, 1 + i) = Lr(1644, "Portata")
                        fg(1, 2 + i) = Lr(1328, "Carico idraulico")
                        fg(1, 3 + i) = Lr(1556, "Pressione")
                        fg(1, 4 + i) = Lr(1556, "Pressione")
                        fg(1, 5 + i) = String.Format(Lr(1588, "Velocità {0}"), "x")
                        fg(1, 6 + i) = String.Format(Lr(1588, "Velocità {0}"), "y")
                        fg(1, 7 + i) = Lr(1645, "Gradiente")
                        ' Row 0 gets the phase caption in all seven columns of the block, as the
                        ' other views do with separate lines.
                        For ii = 1 To 7
                            fg(0, ii + i) = "FASE " & iii
                        Next
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_Displacements_VSFlexGrid2(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1096, "Nodo")
                    fg(1, 0) = Lr(1096, "Nodo")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SpostamentiElementiLineari
                    If risultati.Frm_Displacements_VSFlexGrid3 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_Displacements_VSFlexGrid3.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Displacements_VSFlexGrid3.GetLength(1)

                    ' Six columns per phase: the three j values and then the three i values, so
                    ' phase 2 covers columns 7 to 12.
                    For iii = 1 To uBound_G_StageConstruction
                        i = 6 * iii - 6
                        fg(1, 1 + i) = "Ux j" & Environment.NewLine & "cm"
                        fg(1, 2 + i) = "Uy j" & Environment.NewLine & "cm"
                        fg(1, 3 + i) = "Rz j" & Environment.NewLine & "rad"
                        fg(1, 4 + i) = "Ux i" & Environment.NewLine & "cm"
                        fg(1, 5 + i) = "Uy i" & Environment.NewLine & "cm"
                        fg(1, 6 + i) = "Rz i" & Environment.NewLine & "rad"
                        fg(0, 1 + i) = "FASE " & iii
                        fg(0, 2 + i) = "FASE " & iii
                        fg(0, 3 + i) = "FASE " & iii
                        fg(0, 4 + i) = "FASE " & iii
                        fg(0, 5 + i) = "FASE " & iii
                        fg(0, 6 + i) = "FASE " & iii
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_Displacements_VSFlexGrid3(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1136, "Elemento")
                    fg(1, 0) = Lr(1136, "Elemento")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SpostamentiChiodi
                    If risultati.Frm_Displacements_VSFlexGrid4 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_Displacements_VSFlexGrid4.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Displacements_VSFlexGrid4.GetLength(1)

                    ' Same 6-column layout as the beam displacements, with the nail number in
                    ' column 0.
                    For iii = 1 To uBound_G_StageConstruction
                        i = 6 * iii - 6
                        fg(1, 1 + i) = "Ux j" & Environment.NewLine & "cm"
                        fg(1, 2 + i) = "Uy j" & Environment.NewLine & "cm"
                        fg(1, 3 + i) = "Rz j" & Environment.NewLine & "rad"
                        fg(1, 4 + i) = "Ux i" & Environment.NewLine & "cm"
                        fg(1, 5 + i) = "Uy i" & Environment.NewLine & "cm"
                        fg(1, 6 + i) = "Rz i" & Environment.NewLine & "rad"
                        fg(0, 1 + i) = "FASE " & iii
                        fg(0, 2 + i) = "FASE " & iii
                        fg(0, 3 + i) = "FASE " & iii
                        fg(0, 4 + i) = "FASE " & iii
                        fg(0, 5 + i) = "FASE " & iii
                        fg(0, 6 + i) = "FASE " & iii
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_Displacements_VSFlexGrid4(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1132, "Chiodo")
                    fg(1, 0) = Lr(1132, "Chiodo")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SpostamentiGeogriglie
                    If risultati.Frm_Displacements_VSFlexGrid5 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_Displacements_VSFlexGrid5.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Displacements_VSFlexGrid5.GetLength(1)

                    ' Four columns per phase without rotations, so phase 2 covers columns 5 to 8.
                    For iii = 1 To uBound_G_StageConstruction
                        i = 4 * iii - 4
                        fg(1, 1 + i) = "Ux j" & Environment.NewLine & "cm"
                        fg(1, 2 + i) = "Uy j" & Environment.NewLine & "cm"
                        fg(1, 3 + i) = "Ux i" & Environment.NewLine & "cm"
                        fg(1, 4 + i) = "Uy i" & Environment.NewLine & "cm"
                        fg(0, 1 + i) = "FASE " & iii
                        fg(0, 2 + i) = "FASE " & iii
                        fg(0, 3 + i) = "FASE " & iii
                        fg(0, 4 + i) = "FASE " & iii
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_Displacements_VSFlexGrid5(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1415, "Geogriglia")
                    fg(1, 0) = Lr(1415, "Geogriglia")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.SpostamentiAncoraggi
                    If risultati.Frm_Displacements_VSFlexGrid6 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_Displacements_VSFlexGrid6.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Displacements_VSFlexGrid6.GetLength(1)

                    ' As with the anchor forces, the whole array is copied including its own
                    ' header rows, and the grid keeps the plain layout set at the top of the
                    ' handler.
                    For ii = 0 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_Displacements_VSFlexGrid6(ii, iii)
                        Next
                    Next

                Case Views.TimeHistorySpostamenti
                    ' OrElse stops before Count when the list is Nothing.
                    If risultati.frm_TimeHistoryNodes_Grids_ind0 Is Nothing OrElse risultati.frm_TimeHistoryNodes_Grids_ind0.Count = 0 Then
                        AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    End If

                    Dim ind As Integer
                    ' The leaf's ToolTipText holds the record's 1-based number from the
                    ' constructor, so leaf "… 2" reads record 1 of the list.
                    ind = ValR(TreeView1.SelectedNode.ToolTipText) - 1
                    ' In G the first index runs over rows of which 3 and above each belong to one
                    ' node, with the node number in column 0; the second index runs over groups of
                    ' 6 values per time step starting at 1, and row 1 holds the time at the start
                    ' of each group.
                    Dim G As Double(,) = risultati.frm_TimeHistoryNodes_Grids_ind0(ind)

                    ' One fg row per time step plus two header rows and 6 columns per node plus
                    ' the time column. Example: G sized 5 × 13 gives 2 nodes and 2 steps, so fg
                    ' gets 4 rows and 13 columns.
                    fg.Rows.Count = (G.GetLength(1) - 1) / 6 + 2
                    fg.Cols.Count = (G.GetLength(0) - 3) * 6 + 1

                    For iii = 3 To G.GetLength(0) - 1
                        ' Node row iii fills the block starting at column (iii − 3) × 6 + 1, so
                        ' the first node uses columns 1 to 6 and the second 7 to 12.
                        i = ((iii - 3) * 6) + 1
                        For ii = 0 To 5
                            fg(0, i + ii) = "Nodo " & G(iii, 0).ToString 'restituisce il numero del nodo
                        Next
                        fg(1, i + 0) = String.Format(Lr(1587, "Spostamento {0}"), "X") & Environment.NewLine & "Cm"
                        fg(1, i + 1) = String.Format(Lr(1587, "Spostamento {0}"), "Y") & Environment.NewLine & "Cm"
                        fg(1, i + 2) = String.Format(Lr(1588, "Velocità {0}"), "X") & Environment.NewLine & "cm/s"
                        fg(1, i + 3) = String.Format(Lr(1588, "Velocità {0}"), "Y") & Environment.NewLine & "cm/s"
                        fg(1, i + 4) = String.Format(Lr(1635, "Accelerazione {0}"), "X") & Environment.NewLine & "cm/s²"
                        fg(1, i + 5) = String.Format(Lr(1635, "Accelerazione {0}"), "Y") & Environment.NewLine & "cm/s²"
                    Next

                    ' i walks the first value of each time step (1, 7, 13, …); (i − 1) \ 6 + 2
                    ' turns it into the fg row, e.g. i = 7 gives row 3.
                    For i = 1 To G.GetLength(1) - 1 Step 6
                        Dim row = (i - 1) \ 6 + 2
                        fg(row, 0) = G(1, i)
                    Next
                    ' Each value moves to the row of its time step and to its position within the
                    ' step inside the node's block. Example: i = 8 for iii = 4 gives row 3 and
                    ' column 1 + 6 + 1 = 8, the second column of the second node.
                    For iii = 3 To G.GetLength(0) - 1
                        For i = 1 To G.GetLength(1) - 1
                            Dim row As Integer = Math.Floor((i - 1) / 6) + 2
                            Dim col = (i - 1) Mod 6 + 6 * (iii - 3) + 1
                            fg(row, col) = G(iii, i)
                        Next
                    Next

                    ' Unlike the other views the loop starts at column 0, so the time values also
                    ' use the N2 format.
                    For col As Integer = 0 To fg.Cols.Count - 1
                        fg.Cols(col).Format = "N2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Rows(0).AllowMerging = True
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)
                    ' The time header is written after the row autosizing above, into a column
                    ' that is resized below.
                    fg(0, 0) = Lr(1468, "Tempo") & Environment.NewLine & "s"
                    fg(1, 0) = Lr(1468, "Tempo") & Environment.NewLine & "s"
                    fg.Cols.Fixed = 1
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter

                Case Views.DeformazioneAiPuntiDiGauss
                    ' Strains use the same column layout as the stresses; only the header texts
                    ' and the number format differ.
                    If risultati.Frm_Strains_VSFlexGrid1 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_Strains_VSFlexGrid1.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Strains_VSFlexGrid1.GetLength(1)
                    For iii = 1 To uBound_G_StageConstruction
                        ' With Stare = 3 each phase has 8 columns and otherwise 7, as for the
                        ' Gauss stresses, so the copied array must follow the same block width.
                        If risultati.Stare = 3 Then
                            i = 8 * iii - 8
                            fg(1, 1 + i) = "X Tension"
                            fg(1, 2 + i) = "Y Tension"
                            fg(1, 3 + i) = "Compose Max"
                            fg(1, 4 + i) = "1 Tension"
                            fg(1, 5 + i) = "2 Tension"
                            fg(1, 6 + i) = "Tot. Tau xy"
                            fg(1, 7 + i) = "Sig 3" & Environment.NewLine & "Kg/cmq"
                            fg(1, 8 + i) = "Angle"
                            fg(0, 1 + i) = "FASE " & iii
                            fg(0, 2 + i) = "FASE " & iii
                            fg(0, 3 + i) = "FASE " & iii
                            fg(0, 4 + i) = "FASE " & iii
                            fg(0, 5 + i) = "FASE " & iii
                            fg(0, 6 + i) = "FASE " & iii
                            fg(0, 7 + i) = "FASE " & iii
                            fg(0, 8 + i) = "FASE " & iii
                        Else
                            i = 7 * iii - 7
                            fg(1, 1 + i) = "X Tension"
                            fg(1, 2 + i) = "Y Tension"
                            fg(1, 3 + i) = "Compose Max"
                            fg(1, 4 + i) = "2 Tension"
                            fg(1, 5 + i) = "Tot. Tau xy"
                            fg(1, 6 + i) = "Sig 3" & Environment.NewLine & "Kg/cmq"
                            fg(1, 7 + i) = "Angle"
                            fg(0, 1 + i) = "FASE " & iii
                            fg(0, 2 + i) = "FASE " & iii
                            fg(0, 3 + i) = "FASE " & iii
                            fg(0, 4 + i) = "FASE " & iii
                            fg(0, 5 + i) = "FASE " & iii
                            fg(0, 6 + i) = "FASE " & iii
                            fg(0, 7 + i) = "FASE " & iii
                        End If
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_Strains_VSFlexGrid1(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1136, "Elemento")
                    fg(1, 0) = Lr(1136, "Elemento")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        ' E2 writes each value in exponential notation with two decimals, so
                        ' 0.000123 shows as 1.23E-004.
                        fg.Cols(col).Format = "E2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.DeformazioniMedieAiNodi
                    If risultati.Frm_Strains_VSFlexGrid2 Is Nothing Then AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    fg.Rows.Count = risultati.Frm_Strains_VSFlexGrid2.GetLength(0)
                    fg.Cols.Count = risultati.Frm_Strains_VSFlexGrid2.GetLength(1)
                    ' Node-averaged strains use 7 columns per phase when Stare is 3 and 6
                    ' otherwise, like the node-averaged stresses.
                    For iii = 1 To uBound_G_StageConstruction
                        If risultati.Stare = 3 Then
                            i = 7 * iii - 7
                            fg(1, 1 + i) = "X Tension"
                            fg(1, 2 + i) = "Y Tension"
                            fg(1, 3 + i) = "Compose Max"
                            fg(1, 4 + i) = "1 Tension"
                            fg(1, 5 + i) = "2 Tension"
                            fg(1, 6 + i) = "Tot. Tau xy"
                            fg(1, 7 + i) = "Angle"
                            fg(0, 1 + i) = "FASE " & iii
                            fg(0, 2 + i) = "FASE " & iii
                            fg(0, 3 + i) = "FASE " & iii
                            fg(0, 4 + i) = "FASE " & iii
                            fg(0, 5 + i) = "FASE " & iii
                            fg(0, 6 + i) = "FASE " & iii
                            fg(0, 7 + i) = "FASE " & iii
                        Else
                            i = 6 * iii - 6
                            fg(1, 1 + i) = "X Tension"
                            fg(1, 2 + i) = "Y Tension"
                            fg(1, 3 + i) = "Compose Max"
                            fg(1, 4 + i) = "2 Tension"
                            fg(1, 5 + i) = "Tot. Tau xy"
                            fg(1, 6 + i) = "Angle"
                            fg(0, 1 + i) = "FASE " & iii
                            fg(0, 2 + i) = "FASE " & iii
                            fg(0, 3 + i) = "FASE " & iii
                            fg(0, 4 + i) = "FASE " & iii
                            fg(0, 5 + i) = "FASE " & iii
                            fg(0, 6 + i) = "FASE " & iii
                        End If
                    Next
                    For ii = 2 To fg.Rows.Count - 1
                        For iii = 0 To fg.Cols.Count - 1
                            fg(ii, iii) = risultati.Frm_Strains_VSFlexGrid2(ii, iii)
                        Next
                    Next
                    fg(0, 0) = Lr(1136, "Elemento")
                    fg(1, 0) = Lr(1136, "Elemento")
                    For col As Integer = 1 To fg.Cols.Count - 1
                        ' Exponential format again, as for the strains at the Gauss points.
                        fg.Cols(col).Format = "E2"
                    Next
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 1
                    fg.Rows(0).AllowMerging = True
                    fg.Cols(0).AllowMerging = True
                    fg.AutoSizeCol(0)
                    fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
                    fg.Rows(1).TextAlign = TextAlignEnum.CenterCenter
                    fg.AutoSizeRow(0)
                    fg.AutoSizeRow(1)

                Case Views.RelazioneAnalisiNonLineare

                    If risultati.Frm_NonlinearRepot_VSFlexGrid1 Is Nothing Then
                        AvvisoInTabella(Lr(1540, "Nessun risultato disponibile")) : Exit Sub
                    End If
                    fg.Rows.Count = risultati.Frm_NonlinearRepot_VSFlexGrid1.GetLength(0) + 1 'una in più è l'unità di misura che risulta aggiunta agli intestazioni in alto a sinistra nella bozza excel
                    fg.Cols.Count = risultati.Frm_NonlinearRepot_VSFlexGrid1.GetLength(1)

                    ' Four columns per phase: step, iterations, displacement and spring state.
                    ' Example: j = 6 gives 6 \ 4 + 1 = phase 2, and 6 Mod 4 = 2 picks the
                    ' displacement label.
                    For j = 0 To fg.Cols.Count - 1
                        i = j \ 4 + 1
                        fg(0, j) = String.Format(Lr(1099, "Fase {0}"), i)
                        Select Case j Mod 4
                            Case 0
                                fg(1, j) = Lr(1559, "Passo")
                            Case 1
                                fg(1, j) = Lr(1560, "Iterazioni")
                            Case 2
                                fg(1, j) = Lr(1394, "Spostamento") & Environment.NewLine & "cm"
                            Case 3
                                fg(1, j) = Lr(1561, "Stato molle")
                        End Select
                    Next

                    Dim fila As Integer
                    Dim col As Integer
                    ' Source row 0 is not copied; source row fila goes to fg row fila + 1.
                    ' Example: a 5-row source gives 6 fg rows and source rows 1 to 4 fill fg rows
                    ' 2 to 5.
                    For fila = 1 To fg.Rows.Count - 2
                        For col = 0 To fg.Cols.Count - 1
                            fg(fila + 1, col) = risultati.Frm_NonlinearRepot_VSFlexGrid1(fila, col)
                        Next
                    Next

                    ' No fixed column here, so column 0 holds the step numbers of phase 1 as
                    ' ordinary cells.
                    fg.Rows.Fixed = 2
                    fg.Cols.Fixed = 0
                    fg.AutoSizeCol(0)
                    fg.Rows(0).AllowMerging = True


                    ' Both header rows are centred and resized, row 1 for its two-line
                    ' displacement label.
                    For i = 0 To 1
                        fg.Rows(i).TextAlign = TextAlignEnum.CenterCenter
                        fg.AutoSizeRow(i)
                    Next

                Case Views.Grafico
                    ' The grid and filter bar are detached so that the chart takes the grid's cell in
                    ' the layout panel. The next selection reverses this at the top of the method.
                    FlexGridFilterBar1.Parent = Nothing
                    ' The chart takes cell (1, 1) of the layout panel that fg left.
                    fg.Parent = Nothing
                    TableLayoutPanel1.Controls.Add(Chart1, 1, 1)

                    ' The series are cleared on every selection so each series index below matches
                    ' its phase.
                    Chart1.Series.Clear()

                    Chart1.Font = Me.Font
                    Chart1.ChartAreas(0).AxisX.MajorGrid.LineColor = Color.LightGray
                    Chart1.ChartAreas(0).AxisY.MajorGrid.LineColor = Color.LightGray

                    Dim noColonne As Integer = risultati.Frm_NonlinearRepot_VSFlexGrid1.GetLength(1) \ 4

                    ' One series per full 4-column phase block; leftover columns of an incomplete
                    ' block are not drawn.
                    For i = 0 To risultati.Frm_NonlinearRepot_VSFlexGrid1.GetLength(1) \ 4 - 1

                        Chart1.Series.Add(String.Format(Lr(1099, "Fase {0}"), i + 1))
                        With Chart1.Series(i)
                            .ChartType = DataVisualization.Charting.SeriesChartType.Spline
                            .BorderWidth = 2
                            .MarkerStyle = DataVisualization.Charting.MarkerStyle.Circle
                            .MarkerSize = 10

                            .IsXValueIndexed = True 'l'asse X non ha più numerini legati al valore ma rappresenta l'indice di colonna
                            .LabelBackColor = Color.White
                            .LabelBorderColor = Color.Black

                            .Font = Me.Font

                            Dim fila As Integer
                            For fila = 1 To risultati.Frm_NonlinearRepot_VSFlexGrid1.GetLength(0) - 1
                                ' X comes from the block's step column (4i) and Y from its
                                ' displacement column (4i + 2), starting at source row 1 like the
                                ' table copy.
                                Chart1.Series(i).Points.AddXY(risultati.Frm_NonlinearRepot_VSFlexGrid1(fila, 0 + i * 4), risultati.Frm_NonlinearRepot_VSFlexGrid1(fila, 2 + i * 4))
                                With Chart1.Series(i).Points.Last
                                    ' Each point is labelled with its own Y value, the
                                    ' displacement.
                                    .Label = String.Format("{0}", .YValues(0))
                                End With
                            Next

                        End With

                    Next
                    ' The axis titles are set once after all series are added, since they do not
                    ' depend on the phase.
                    Chart1.ChartAreas(0).AxisX.Title = Lr(1393, "Passi")
                    Chart1.ChartAreas(0).AxisY.Title = Lr(1394, "Spostamento") & " (cm)"

            End Select

        Catch ex As Exception
            ' Any exception in any case lands here and stops the filling, leaving fg with whatever
            ' was written before it; the message text comes from FormattaErrore.
            System.Windows.Forms.MessageBox.Show(FormattaErrore(ex), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Shrinks fg to one cell holding the text; ExtendLastCol stretches that one column across the
    ''' control, and AfterSelect turns it off again at the next selection.
    ''' </summary>
    Private Sub AvvisoInTabella(testo As String)
        fg.Cols.Count = 1
        fg.Rows.Count = 1
        fg(0, 0) = testo
        fg.Rows(0).TextAlign = TextAlignEnum.CenterCenter
        fg.ExtendLastCol = True
        fg.AutoSizeRow(0)
    End Sub

    ''' <summary>
    ''' Returns Nothing-based results if the view has no leaf, since GetNodeFromView then returns
    ''' Nothing and that is what gets selected.
    ''' </summary>
    Friend Function GetTabella(view As Views) As C1FlexGrid
        Return GetTabella(GetNodeFromView(view))
    End Function

    ''' <summary>
    ''' Searches the two levels the constructor builds and returns the first match, so for the time
    ''' histories it finds the first record's leaf and for None the first branch node.
    ''' </summary>
    Private Function GetNodeFromView(view As Views) As TreeNode
        For Each n As TreeNode In TreeView1.Nodes
            ' Tag is an Object, so this comparison is resolved at run time against the enum value.
            If n.Tag = view Then
                Return n
            End If
            For Each nn As TreeNode In n.Nodes
                If nn.Tag = view Then
                    Return nn
                End If
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Setting SelectedNode raises AfterSelect, which fills fg before it is returned, so the caller
    ''' gets the table for that node.
    ''' </summary>
    Friend Function GetTabella(n As TreeNode) As C1FlexGrid
        TreeView1.SelectedNode = n
        Return fg
    End Function
    ''' <summary>
    ''' Returns the Views value stored in Tag by the constructor, None for branch nodes.
    ''' </summary>
    Public Function GetViewFromNode(n As TreeNode) As Views
        Return n.Tag
    End Function

    ''' <summary>
    ''' Selecting the node runs the Grafico case, which puts Chart1 in the layout panel; the lines
    ''' below then move it onto the form itself at a fixed 800 × 600 size.
    ''' </summary>
    Friend Function GetGrafico(n As TreeNode) As DataVisualization.Charting.Chart
        TreeView1.SelectedNode = n
        Chart1.Parent = Me
        Chart1.Dock = DockStyle.None
        Chart1.Width = 800
        Chart1.Height = 600

        ' Update makes the chart paint now, so the returned control already shows the new series.
        Chart1.Update()
        Return Chart1
    End Function
    Private Sub fg_MouseClick(sender As Object, e As MouseEventArgs) _
                                Handles fg.MouseClick
        ' Only the right button opens the menu; other clicks keep fg's own handling.
        If e.Button = Windows.Forms.MouseButtons.Right Then ShowContextMenu()
    End Sub
    Private Sub ShowContextMenu()
        ' Clearing the items first means each right click gets new items with one handler each,
        ' instead of adding duplicates to the old ones.
        ContextMenuStrip.Items.Clear()
        ContextMenuStrip.ShowItemToolTips = False
        ' Add returns the new item, so its Click handler is attached in the same statement.
        AddHandler ContextMenuStrip.Items.Add(Lr(1167, "Copia"), My.Resources.Copy).Click,
                                  AddressOf CopiaGriglia

        AddHandler ContextMenuStrip.Items.Add(Lr(1634, "Seleziona tutto")).Click,
                                  AddressOf SelezionaTuttoGriglia


        ' Control.MousePosition is in screen coordinates, which is what Show takes here, so the
        ' menu opens at the cursor.
        ContextMenuStrip.Show(Windows.Forms.Control.MousePosition)
    End Sub
    Private Sub SelezionaTuttoGriglia(sender As Object, e As EventArgs)
        ' Passes fg to the shared helper with the OPERAZIONEFLEX.flxSELEZIONATUTTO operation.
        Flex_Copia_Incolla_Seleziona(fg, OPERAZIONEFLEX.flxSELEZIONATUTTO, False)
    End Sub
    Private Sub CopiaGriglia(sender As Object, e As EventArgs)
        ' Hands fg to the shared Flex_CopiaRapida helper.
        Flex_CopiaRapida(fg)
    End Sub

End Class
