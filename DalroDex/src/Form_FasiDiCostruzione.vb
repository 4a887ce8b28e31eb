' Edits construction phases, where each phase holds one StatoRegione per mesh region. The phases
' are shown in a list, and the states of the selected phase in a grid whose second column maps
' each state to a localized label. A canvas redraws the regions to match. The constructor copies
' the phases and builds the grid, then AggiornaListaFasi selects the first phase, which fills the
' grid and draws. Grid edits write back into the selected phase and redraw, while the add and
' remove buttons work only at the end of the list.
Imports C1.Win.FlexGrid
Imports System.Drawing.Drawing2D

Public Class Form_FasiDiCostruzione

    Public fasi As List(Of Fase)
    Dim ContextMenuStrip As New ContextMenuStrip

    Public Sub New(ByVal fasi As List(Of Fase))
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        TranslateForm(Me)
        ' Copying into a new list means that adding or removing phases here leaves the caller's
        ' list untouched.
        Me.fasi = New List(Of Fase)
        For Each fase As Fase In fasi
            Me.fasi.Add(fase)
        Next
        fg.Cols.Count = 2
        fg.Cols.Fixed = 1

        fg.Cols(0).AllowEditing = False
        fg.Rows(0).AllowMerging = True

        ' Two fixed rows come first: row 0 holds the merged phase name and row 1 the column
        ' titles. Region i therefore sits on grid row i + 2.
        fg.Rows.Count = 2 + mesh.Regioni.Count

        fg.Rows.Fixed = 2

        fg.AllowMerging = AllowMergingEnum.RestrictColumns
        fg.AllowMergingFixed = AllowMergingEnum.RestrictColumns

        fg(1, 0) = Lr(1104, "Valore Iniziale")
        fg(1, 1) = Lr(1105, "Programmazione")

        Dim DataMap As New Dictionary(Of StatoRegione, String)
        DataMap.Add(StatoRegione.Attiva, Lr(1101, "Attiva"))
        DataMap.Add(StatoRegione.Scavata, Lr(1102, "Scavo"))
        DataMap.Add(StatoRegione.Inattiva, Lr(1103, "Scavo in presenza di foro"))

        ' Cells in column 1 store the enum value and show only its mapped text, so AfterEdit and
        ' AggiornaDisegno read StatoRegione values back from the grid.
        fg.Cols(1).DataMap = DataMap

        For i As Integer = 0 To mesh.Regioni.Count - 1
            fg(2 + i, 0) = String.Format(Lr(1100, "Regione nr. {0}"), i + 1)
        Next

        SetFGridProperties(fg, True)
        AggiornaListaFasi()
    End Sub


    Private Sub AggiornaListaFasi()
        ListBox1.Items.Clear()
        For i As Integer = 0 To fasi.Count - 1
            ListBox1.Items.Add(String.Format(Lr(1099, "Fase {0}"), i + 1))
        Next
        'i introduco la seguente perchè lattuale fix crash non fa altro che selezionare una fase
        'ma nel codice credo sia fatta una distruzione e la creazione del form per cui serve
        ListBox1.SelectedIndex = 0
    End Sub

    Private Sub B_Aggiungi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Add.Click
        ' The new array has one entry per region, and each entry takes the enum's zero default.
        Dim StatoRegione(mesh.Regioni.Count - 1) As StatoRegione
        fasi.Add(New Fase(StatoRegione))
        AggiornaListaFasi()
    End Sub

    Private Sub B_Rimuovi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Remove.Click
        ' The last remaining phase is never removed, which keeps the list non-empty for
        ' AggiornaListaFasi.
        If fasi.Count > 1 Then fasi.RemoveAt(fasi.Count - 1)
        AggiornaListaFasi()
    End Sub

    Private Sub B_Annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Annulla.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub B_Ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles B_Ok.Click
        ' The double negation reduces to the call's own result, so the dialog closes with OK only
        ' when the call returns True. Otherwise the form stays open.
        If Not CBool(Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati()) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        ' Both header cells get the same text, so the merge on row 0 shows the phase name across
        ' both columns.
        fg(0, 0) = ListBox1.SelectedItem.ToString
        fg(0, 1) = fg(0, 0)
        ' This assumes each phase has one state per region. For example, with 3 regions the states
        ' go to rows 2, 3 and 4.
        Dim sr() As StatoRegione = fasi(ListBox1.SelectedIndex).StatiRegioni
        For i As Integer = 0 To sr.Length - 1
            fg(2 + i, 1) = sr(i)
        Next
        AggiornaDisegno()
    End Sub

    ''' <summary>
    ''' States are read from grid column 1, not from fasi, so the grid must be filled before this
    ''' runs. Any exception during drawing is swallowed and leaves a partial drawing.
    ''' </summary>
    Private Sub AggiornaDisegno()
        Canvas1.ActiveDocument.SetAsDefaultCad()
        Canvas1.ActiveDocument.Cls()
        Try
            If mesh Is Nothing Then Exit Sub

            Dim coord_x As New List(Of Double)
            Dim coord_y As New List(Of Double)

            Dim i As Integer = 0 'contatore regioni
            For Each r As Regione In mesh.Regioni
                coord_x.Clear()
                coord_y.Clear()
                For Each idpoint As Integer In r.IDPoints
                    Dim pt As PointF = mesh.Punti(idpoint)
                    coord_x.Add(pt.X)
                    coord_y.Add(pt.Y)
                Next

                Dim p As Geostru.xDirectCad.GeoStruCad.Objects.GCadPoligon
                ' Inattiva and any other state fall through to Case Else, so those regions get no
                ' polygon and no label.
                Select Case fg(i + 2, 1)
                    Case StatoRegione.Attiva
                        ' Active regions are filled with the colour of their material, while
                        ' excavated regions use the single excavation colour.
                        p = Canvas1.ActiveDocument.dwPolyGon(coord_x.ToArray, coord_y.ToArray, coord_x.Count, opzioniDisegno.ColoreBordoElementiPiani, materiali(r.IDMaterial).Colore)
                        p.BorderWidth = 1

                    Case StatoRegione.Scavata
                        p = Canvas1.ActiveDocument.dwPolyGon(coord_x.ToArray, coord_y.ToArray, coord_x.Count, opzioniDisegno.ColoreBordoElementiPiani, opzioniDisegno.ColoreElementiPianiScavati)
                        p.BorderWidth = 1

                    Case Else
                        p = Nothing
                End Select

                If Not p Is Nothing Then
                    ' The label is placed at an interior point of the drawn polygon, and its
                    ' number is the region's position. For example, the third region gets "P:3".
                    Dim punto_centrale As PointF = CalcolaCentroInterno(p.PerimeterPoits)
                    Dim s As String = "P:" & (i + 1).ToString
                    Canvas1.ActiveDocument.dwPrint(s, punto_centrale.X, punto_centrale.Y, 12, 0, Color.Black).IsPixelFixed = True
                End If

                ' The counter advances for every region, including undrawn ones, so it stays
                ' aligned with the grid rows.
                i += 1
            Next
            Canvas1.ZoomAll()
            Canvas1.ZoomAll()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fg_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.FlexGrid.RowColEventArgs) Handles fg.AfterEdit
        If e.Col = 1 Then
            ' Subtracting the two fixed rows maps the grid row back to the region index. For
            ' example, row 4 maps to region 2.
            fasi(ListBox1.SelectedIndex).StatiRegioni(e.Row - 2) = fg(e.Row, e.Col)
        End If
        AggiornaDisegno()
    End Sub

    Private Sub FG_Regions_SetupEditor(ByVal sender As Object, ByVal e As C1.Win.FlexGrid.RowColEventArgs) Handles fg.SetupEditor
        ' The cast assumes column 1 gets a ComboBox editor, which follows from the DataMap set on
        ' that column.
        If e.Col = 1 Then
            Dim editorCombo As ComboBox
            editorCombo = DirectCast(fg.Editor, ComboBox)
            ' set the drop-down list style
            editorCombo.DropDownStyle = ComboBoxStyle.DropDownList
            ' turn IntegralHeight property to false
            editorCombo.IntegralHeight = False
            ' set the DropDownHeight to 120
            editorCombo.DropDownHeight = 120
        End If
    End Sub

    Private Sub Canvas1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Canvas1.MouseClick
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            MostraContextMenu()
        End If
    End Sub

    Private Sub MostraContextMenu()
        ' The menu is rebuilt on each right-click. Clearing first keeps only one zoom item in the
        ' menu.
        ContextMenuStrip.Items.Clear()
        Dim item As New System.Windows.Forms.ToolStripButton
        With item
            .Text = Lr(1069, "Dimensiona documento alle dimensioni del grafico")
            .Image = My.Resources.Zoom_tutto
            .Tag = 1069
        End With
        ContextMenuStrip.Items.Add(item)
        AddHandler item.Click, AddressOf FaiLoZoom
        ContextMenuStrip.AutoSize = True
        ContextMenuStrip.Show(MousePosition)
    End Sub

    Private Sub FaiLoZoom()
        Canvas1.ZoomAll()
    End Sub

End Class
