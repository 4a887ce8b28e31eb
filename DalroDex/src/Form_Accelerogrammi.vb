''' <summary>
''' Collects, previews, reorders, renames and removes time-acceleration records before they are
''' committed to Module_Dati. The constructor copies the incoming records into a private list. Every
''' edit works on that list, and the list box keeps one entry per record at the same index. Dropped
''' files are sent by extension to a reading dialog, and its records are merged by Nome before the
''' list box and layout are rebuilt. Selecting an entry plots that record, and only the OK button
''' writes the private list back.
''' </summary>
Public Class Form_Accelerogrammi
    Private accelerogrammi As New List(Of Accelerogramma)
    Private ContextMenuStrip As New ContextMenuStrip
    Private dimDropArea As Size

    Public Sub New(accelerogrammi As List(Of Accelerogramma))
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Effettuare le aggiunte possibili dopo la chiamata a InitializeComponent().

        TranslateForm(Me)

        ' Stores the designer sizes of the drop-area column and row before any layout change,
        ' because the empty-list layout overwrites those styles and RicalcolaLayoutAccelerogrammi
        ' must restore them.
        dimDropArea = New Size(CInt(TableLayoutPanel1.ColumnStyles(1).Width), CInt(TableLayoutPanel1.RowStyles(0).Height))
        ' Copies the given records into the still-empty private list and sets the layout; adding,
        ' removing and reordering then leave the caller's list untouched until GuiToData.
        AggiornaAccellerogrammi(Me.accelerogrammi, accelerogrammi)
        DropArea1.Testo1 = String.Format(Lr(10021, "Trascina {0} o"), "")
        DropArea1.Testo2 = Lr(10022, "Sfoglia")
        DropArea1.Testo3 = Lr(10023, "Sfoglia")
        DraggableListBox1.Items.Clear()
        ' This loop reads the parameter, which shadows the field; it still matches the private
        ' list entry for entry, since that list started empty and every record was appended.
        For Each a In accelerogrammi
            DraggableListBox1.Items.Add(IO.Path.GetFileNameWithoutExtension(a.Nome))
        Next
        ' Selects the first entry when there is one, so the SelectedIndexChanged handler can draw
        ' its chart.
        DraggableListBox1.SelectedIndex = If(DraggableListBox1.Items.Count = 0, -1, 0)
    End Sub

    Private Sub GuiToData()
        ' Replaces the contents rather than the list object, so code holding
        ' Module_Dati.accelerogrammi sees the new records.
        Module_Dati.accelerogrammi.Clear()
        Module_Dati.accelerogrammi.AddRange(Me.accelerogrammi)
    End Sub

    Private Sub DropArea1_FileListUpdated(ByVal sender As Object, ByVal e As EventArgs) Handles DropArea1.FileListUpdated
        If DropArea1.File.Count <= 0 Then
            Exit Sub
        End If
        Dim fileRaw As New List(Of String)
        Dim fileRexel As New List(Of String)
        Dim fileCAEsAR As New List(Of String)
        For Each file In DropArea1.File
            ' Extensions are compared lower-cased, so ".DAT" counts as raw; any other extension is
            ' ignored.
            Dim lcase As String = IO.Path.GetExtension(file).ToLower()
            If {".dat", ".asc"}.Contains(lcase) Then
                fileRaw.Add(file)
            ElseIf {".itr", ".zip"}.Contains(lcase) Then
                fileRexel.Add(file)
            ElseIf {".txt"}.Contains(lcase) Then
                fileCAEsAR.Add(file)
            End If
        Next
        ' Only one group is read per drop, in the order raw, Rexel, CAEsAR: dropping a.dat with
        ' b.txt reads only a.dat.
        If fileRaw.Count > 0 Then
            Using a As Form_LetturaAccelerogrammi = New Form_LetturaAccelerogrammi(fileRaw.ToArray, Form_LetturaAccelerogrammi.TipologieAccelerogrammi.Raw)
                ' Records are merged only on OK; cancelling the reading dialog leaves the list as
                ' it was.
                If a.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    AggiornaAccellerogrammi(accelerogrammi, a.Accelerogrammi)
                End If
            End Using
        ElseIf fileRexel.Count > 0 Then
            Using a As Form_LetturaAccelerogrammi = New Form_LetturaAccelerogrammi(fileRexel.ToArray, Form_LetturaAccelerogrammi.TipologieAccelerogrammi.Rexel)
                If a.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    AggiornaAccellerogrammi(accelerogrammi, a.Accelerogrammi)
                End If
            End Using
        ElseIf fileCAEsAR.Count > 0 Then
            Using a As Form_LetturaAccelerogrammi = New Form_LetturaAccelerogrammi(fileCAEsAR.ToArray, Form_LetturaAccelerogrammi.TipologieAccelerogrammi.CAEsAR)
                If a.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                    AggiornaAccellerogrammi(accelerogrammi, a.Accelerogrammi)
                End If
            End Using
        End If

        ' The list box is rebuilt even when nothing was read, showing names without extensions.
        DraggableListBox1.Items.Clear()
        For Each a In accelerogrammi
            DraggableListBox1.Items.Add(IO.Path.GetFileNameWithoutExtension(a.Nome))
        Next
        DraggableListBox1.SelectedIndex = If(DraggableListBox1.Items.Count = 0, -1, 0)
    End Sub

    ''' <summary>
    ''' Appends each record of b whose Nome is not yet in a, in b's order, then recomputes the
    ''' layout. Names are compared only with a's existing entries, so equal names within b are all
    ''' added. Example: a holds "s1" and b holds "s1" and "s2", so only "s2" is appended.
    ''' </summary>
    Private Sub AggiornaAccellerogrammi(ByVal a As List(Of Accelerogramma), ByVal b() As Accelerogramma)
        Dim daInserire As New List(Of Accelerogramma)
        Dim esiste As Boolean
        For Each x In b
            esiste = False
            For Each y In a
                If x.Nome = y.Nome Then
                    esiste = True
                    Exit For
                End If
            Next
            If Not esiste Then
                daInserire.Add(x)
            End If
        Next

        a.AddRange(daInserire)

        RicalcolaLayoutAccelerogrammi()
    End Sub

    ''' <summary>
    ''' With records present, column 1 and row 0 take the stored drop-area size and column 0 and row
    ''' 1 fill the rest. With none, column 0 and row 1 collapse to zero and column 1 and row 0 take
    ''' all the space. Suspending layout makes the eight style changes cause one relayout.
    ''' </summary>
    Private Sub RicalcolaLayoutAccelerogrammi()
        TableLayoutPanel1.SuspendLayout()
        If accelerogrammi.Count > 0 Then
            TableLayoutPanel1.ColumnStyles(0).SizeType = Windows.Forms.SizeType.Percent
            TableLayoutPanel1.ColumnStyles(0).Width = 100
            TableLayoutPanel1.ColumnStyles(1).SizeType = Windows.Forms.SizeType.Absolute
            TableLayoutPanel1.ColumnStyles(1).Width = dimDropArea.Width
            TableLayoutPanel1.RowStyles(0).SizeType = Windows.Forms.SizeType.Absolute
            TableLayoutPanel1.RowStyles(0).Height = dimDropArea.Height
            TableLayoutPanel1.RowStyles(1).SizeType = Windows.Forms.SizeType.Percent
            TableLayoutPanel1.RowStyles(1).Height = 100
        Else
            TableLayoutPanel1.ColumnStyles(0).SizeType = Windows.Forms.SizeType.Absolute
            TableLayoutPanel1.ColumnStyles(0).Width = 0
            TableLayoutPanel1.ColumnStyles(1).SizeType = Windows.Forms.SizeType.Percent
            TableLayoutPanel1.ColumnStyles(1).Width = 100
            TableLayoutPanel1.RowStyles(0).SizeType = Windows.Forms.SizeType.Percent
            TableLayoutPanel1.RowStyles(0).Height = 100
            TableLayoutPanel1.RowStyles(1).SizeType = Windows.Forms.SizeType.Absolute
            TableLayoutPanel1.RowStyles(1).Height = 0
        End If
        TableLayoutPanel1.ResumeLayout()
    End Sub

    Private Sub DraggableListBox1_MouseLeave(sender As Object, e As EventArgs) Handles DraggableListBox1.MouseLeave
        If DraggableListBox1.SelectedIndex > -1 Then
            DisegnaChart(accelerogrammi(DraggableListBox1.SelectedIndex), DraggableListBox1.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Runs on mouse-up; a right button rebuilds the shared menu from scratch, discarding the items
    ''' created by an earlier right-click.
    ''' </summary>
    Private Sub ListBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DraggableListBox1.MouseUp
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            ContextMenuStrip.Items.Clear()

            Dim toolstripmenuitem As New ToolStripMenuItem
            With toolstripmenuitem
                .Text = Lr(1470, "Rimuovi accelerogramma")
                ' Entries remain visible but disabled without a selection; their handlers still
                ' check for -1.
                .Enabled = DraggableListBox1.SelectedIndex > -1
            End With
            AddHandler toolstripmenuitem.Click, AddressOf RimuoviAccelerogramma
            ContextMenuStrip.Items.Add(toolstripmenuitem)

            Dim toolstripmenuitem1 As New ToolStripMenuItem
            With toolstripmenuitem1
                .Text = Lr(1485, "Rinomina accelerogramma")
                .Enabled = DraggableListBox1.SelectedIndex > -1
            End With
            AddHandler toolstripmenuitem1.Click, AddressOf RinominaAccelerogramma
            ContextMenuStrip.Items.Add(toolstripmenuitem1)

            ContextMenuStrip.Show(MousePosition)
        End If
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DraggableListBox1.SelectedIndexChanged
        ' The upper bound keeps the lookup in range whenever the list box holds more entries than
        ' the record list.
        If DraggableListBox1.SelectedIndex > -1 AndAlso DraggableListBox1.SelectedIndex < accelerogrammi.Count Then
            DisegnaChart(accelerogrammi(DraggableListBox1.SelectedIndex), DraggableListBox1.SelectedIndex)
        End If
    End Sub

    Private Sub RinominaAccelerogramma(sender As Object, e As EventArgs)
        Dim item = DraggableListBox1.SelectedIndex
        If item = -1 Then
            Exit Sub
        End If
        ' InputBox returns an empty string on cancel, so cancelling and blank input both keep the
        ' old name.
        Dim nome = InputBox(Lr(1486, "Inserire un nome"))
        If Not String.IsNullOrWhiteSpace(nome) Then
            ' Nome takes the text as typed, and the entry is replaced at the same index so both
            ' lists stay aligned.
            accelerogrammi(item).Nome = nome
            DraggableListBox1.Items.RemoveAt(item)
            DraggableListBox1.Items.Insert(item, nome)
        End If
    End Sub

    Private Sub RimuoviAccelerogramma(sender As Object, e As EventArgs)
        Dim item = DraggableListBox1.SelectedIndex
        If item = -1 Then
            Exit Sub
        End If
        ' Selection moves to the previous entry before removal; removing the first entry leaves it
        ' at -1. Both lists then lose the saved index.
        DraggableListBox1.SelectedIndex -= 1
        DraggableListBox1.Items.RemoveAt(item)
        DraggableListBox1.Refresh()
        accelerogrammi.RemoveAt(item)
        RicalcolaLayoutAccelerogrammi()

    End Sub

    ''' <summary>
    ''' Rebuilds the record order from the list text. Items that match no Nome, with or without
    ''' extension, are left out. Each record is taken at most once.
    ''' </summary>
    Private Sub ListBox1_Dragged(ByVal sender As Object, ByVal e As EventArgs) Handles DraggableListBox1.Dragged
        Dim accelerogrammiNew As New List(Of Accelerogramma)
        ' Matched records leave this working copy, so two entries with equal text map to two
        ' different records.
        Dim rimanenti As New List(Of Accelerogramma)(accelerogrammi)

        For i = 0 To DraggableListBox1.Items.Count - 1
            Dim accelerogramma = cercaAccelerogramma(DraggableListBox1.Items(i).ToString, rimanenti)
            If accelerogramma IsNot Nothing Then
                accelerogrammiNew.Add(accelerogramma)
                rimanenti.Remove(accelerogramma)
            End If
        Next
        accelerogrammi.Clear()
        accelerogrammi.AddRange(accelerogrammiNew)
        ' Redraws the selection from the rebuilt order.
        If DraggableListBox1.SelectedIndex > -1 Then
            DisegnaChart(accelerogrammi(DraggableListBox1.SelectedIndex), DraggableListBox1.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first record whose Nome equals the text whole or without extension, so
    ''' "sisma1.dat" matches the entry "sisma1"; Nothing if none match.
    ''' </summary>
    Private Function cercaAccelerogramma(ByVal nome As String, ByVal accelerogrammi As List(Of Accelerogramma)) As Accelerogramma
        For Each accelerogramma In accelerogrammi
            If accelerogramma.Nome = nome OrElse IO.Path.GetFileNameWithoutExtension(accelerogramma.Nome) = nome Then
                Return accelerogramma
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Overload for list sources, used by the constructor; forwards the records as an array.
    ''' </summary>
    Private Sub AggiornaAccellerogrammi(ByVal a As List(Of Accelerogramma), ByVal b As List(Of Accelerogramma))
        AggiornaAccellerogrammi(a, b.ToArray)
    End Sub

    ''' <summary>
    ''' Replaces any previous series with one line series; indice only feeds the legend title.
    ''' </summary>
    Private Sub DisegnaChart(ByVal accelerogramma As Accelerogramma, ByVal indice As Integer)
        Chart1.Series.Clear()
        Dim serie As New DataVisualization.Charting.Series
        With serie
            .LegendText = accelerogramma.Nome
            .ChartType = DataVisualization.Charting.SeriesChartType.Line
            .Font = Font
            With accelerogramma
                ' Plots pairs up to the shorter array: 1000 times and 998 accelerations give 998
                ' points.
                For i = 0 To Math.Min(.AccelerogramTime.Length, .GroundAcceleration.Length) - 1
                    serie.Points.AddXY(.AccelerogramTime(i), .GroundAcceleration(i))
                Next
            End With
            Chart1.Series.Add(serie)
        End With
        With Chart1.Legends(0)
            ' indice is zero-based, so the first record is titled "n. 1".
            .Title() = String.Format(Lr(1471, "Accelerogramma n. {0}"), indice + 1)
            .Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Top
            .Alignment() = System.Drawing.StringAlignment.Center
            .Font = Font
        End With
        With Chart1.ChartAreas(0)
            .AxisX.LabelStyle.Format = "#,##0.0000"
            .AxisY.LabelStyle.Format = "#,##0.0000"
            ' Rescales after the new points so the axes fit this record, not the previous one.
            .RecalculateAxesScale()
            .AxisX.Title = "Tempo [sec]"
            .AxisY.Title = "Accelerazione [m/s²]"
        End With

    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        ' When this check returns True, every record after the first is dropped before saving.
        If ClassRegistrazione.VersioneDiprovaGPA_WP(Lr(1647, "caricare più di un accelerogramma")) Then
            While accelerogrammi.Count > 1
                accelerogrammi.Remove(accelerogrammi.Last)
            End While
        End If

        ' Results are discarded only after Yes; any other answer returns without saving and the
        ' dialog stays open.
        If risultati IsNot Nothing Then
            If MessageBox.Show(Lr(1554, "Modificando la geometria il programma elimina i risultati del calcolo" & vbCrLf & "Confermi?"), GetProductName(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Sub
            Else
                risultati = Nothing
            End If
        End If

        GuiToData()

        ' Setting DialogResult closes the modal dialog and reports OK to the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        ' Closes without calling GuiToData, so additions, removals and reorders made here are not
        ' written to Module_Dati.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
End Class
