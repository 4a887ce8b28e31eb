' Helpers for C1FlexGrid controls: sizing rows and columns, styling the header row and the
' selection, writing text, bold, colours, check boxes and images over rectangles of cells, and
' clipboard, clear and select actions chosen by an OPERAZIONEFLEX value. The Flex_LetCell* range
' routines take a start cell and an optional end cell, where -1 collapses the end onto the start,
' and call the single-cell routines once per cell. The colour and bold routines add a style to the
' grid's Styles collection named after the start row number as text, then assign it to the cells.
' Clear and select-all work from row 1 and column 1, so row 0 and column 0 keep their content.
Imports C1.Win.FlexGrid

Module Module_FlexC1
    ''' <summary>
    ''' Operation codes read by Flex_Copia_Incolla_Seleziona's Select Case.
    ''' </summary>
    Public Enum OPERAZIONEFLEX
        FLxCANCELLASELEZIONE
        flxCANCELLATUTTO
        FLxCOPIA
        flxINCOLLA
        flxSELEZIONATUTTO
        FLxtaglia
    End Enum

    ''' <summary>
    ''' Copies the current cell's value (Row, Col) into every row from Row through RowSel in the
    ''' same column, only if that value is greater than zero. For example, with Row 2, RowSel 5 and
    ''' value 3, rows 2 to 5 of that column become 3. If RowSel is above Row, the loop runs zero
    ''' times. Under On Error Resume Next, a failing statement is skipped without notice.
    ''' </summary>
    Public Sub Flex_AssegnaTutti(ByRef gr18 As C1FlexGrid)
        On Error Resume Next
        Dim c1 As Short = gr18.Col
        Dim r As Short = gr18.Row
        Dim r1 As Short = gr18.RowSel
        Dim n = gr18.GetData(r, c1)
        If n > 0 Then
            For r = r To r1
                gr18.SetData(r, c1, n)
            Next
        End If
    End Sub

    Public Sub Flex_SetRows(ByRef Grid As C1FlexGrid, ByRef Rows As Integer)
        Grid.Rows.Count = Rows
    End Sub
    Public Sub Flex_SetCols(ByRef Grid As C1FlexGrid, ByRef Cols As Integer)
        Grid.Cols.Count = Cols
    End Sub
    ''' <summary>
    ''' Fixed rows and columns form the header band. The clear and select-all helpers here begin at
    ''' index 1, which matches one fixed row and one fixed column.
    ''' </summary>
    Public Sub Flex_SetFixedRows(ByRef Grid As C1FlexGrid, ByRef Rows As Integer)
        Grid.Rows.Fixed = Rows
    End Sub
    Public Sub Flex_SetFixedCols(ByRef Grid As C1FlexGrid, ByRef Cols As Integer)
        Grid.Cols.Fixed = Cols
    End Sub

    Public Sub Flex_salvaE(ByRef FgE As C1FlexGrid, ByRef NomefileGrid As String)

    End Sub
    ''' <summary>
    ''' Shows a save dialog filtered to .txt files, then passes its FileName to Flex_salvaE.
    ''' </summary>
    Public Sub Flex_SaveGrid(ByRef Grid As C1FlexGrid)
        Dim a As New SaveFileDialog
        a.Filter = "Text files(*.txt)|*.txt|All files(*.*)|*.*"
        a.ShowDialog()
        Flex_salvaE(Grid, a.FileName)
    End Sub

    Public Sub Flex_LoadGrid()

    End Sub
    Public Sub Flex_PrintSelection(ByRef Fg As C1FlexGrid, ByRef Row1 As Integer, ByRef col1 As Integer, ByRef Row2 As Integer, ByRef col2 As Integer)
    End Sub
    ''' <summary>
    ''' Takes the existing style named "x1" and changes its alignment and word wrap. Every cell
    ''' using that style is affected, not only row 0. The style is then assigned to each cell of row
    ''' 0, sorting is turned off, and the header height defaults to 80.
    ''' </summary>
    Public Sub Flex_HeaderGriglia(ByVal Gr As C1FlexGrid, ByVal al As TextAlignEnum, Optional ByVal H As Integer = 80)
        Gr.Rows(0).Height = H
        Gr.AllowSorting = AllowSortingEnum.None
        Dim x1 As CellStyle
        Dim a1 As Integer
        x1 = Gr.Styles("x1")
        x1.TextAlign = al
        x1.WordWrap = True
        For a1 = 0 To Gr.Cols.Count - 1
            Gr.SetCellStyle(0, a1, x1)
        Next
        Gr.Styles.EmptyArea.BackColor = Color.FromArgb(156, 189, 232)
    End Sub
    ''' <summary>
    ''' Exits when the grid has no current row (Row &lt; 0). Otherwise it aligns and word-wraps the
    ''' selected rectangle through its StyleNew, then sets border, last-column stretch and the same
    ''' empty-area blue used by Flex_HeaderGriglia.
    ''' </summary>
    Public Sub Flex_Body(ByVal Gr As C1FlexGrid, ByVal al As TextAlignEnum)
        If Gr.Row < 0 Then Exit Sub
        Dim x1 As CellRange
        x1 = Gr.GetCellRange(Gr.Row, Gr.Col, Gr.RowSel, Gr.ColSel)
        x1.StyleNew.TextAlign = al
        x1.StyleNew.WordWrap = True
        Gr.BorderStyle = C1.Win.FlexGrid.Util.BaseControls.BorderStyleEnum.Light3D
        Gr.ExtendLastCol = True
        Gr.Styles.EmptyArea.BackColor = Color.FromArgb(156, 189, 232)

    End Sub
    ''' <summary>
    ''' Empties all text from (1,1) to the last cell. It then gives each of those cells a
    ''' white-background, black-text style named "x" and removes its image.
    ''' </summary>
    Public Sub Flex_CancellaTutto(ByVal fg2 As C1FlexGrid)
        Dim r1 As CellRange
        Dim s As CellStyle
        Dim r, c As Integer
        r1 = fg2.GetCellRange(1, 1, fg2.Rows.Count - 1, fg2.Cols.Count - 1)
        r1.Data = ""
        s = fg2.Styles.Add("x")
        s.BackColor = Color.White
        s.ForeColor = Color.Black
        For r = 1 To fg2.Rows.Count - 1
            For c = 1 To fg2.Cols.Count - 1
                fg2.SetCellStyle(r, c, s)
                fg2.SetCellImage(r, c, Nothing)
            Next
        Next
    End Sub
    ''' <summary>
    ''' b goes straight to Visible, so True shows the column and False hides it.
    ''' </summary>
    Public Sub Flex_ColHidden(fg2 As C1FlexGrid, col As Integer, b As Boolean)
        fg2.Cols(col).Visible = b
    End Sub
    ''' <summary>
    ''' Clears the same text range as the other overload, but resets colour and background image
    ''' only for column col.
    ''' </summary>
    Public Sub Flex_CancellaTutto(ByVal fg2 As C1FlexGrid, ByVal col As Integer)
        Dim r1 As CellRange
        r1 = fg2.GetCellRange(1, 1, fg2.Rows.Count - 1, fg2.Cols.Count - 1)
        r1.Data = ""
        fg2.Cols(col).StyleNew.BackColor = Color.White
        fg2.Cols(col).StyleNew.BackgroundImage = Nothing
    End Sub

    ''' <summary>
    ''' The style name is the row number, so calls for different columns of the same row use the
    ''' same style name.
    ''' </summary>
    Public Sub Flex_AssegnaColore(ByRef FG As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, ByVal col As Color)
        Dim x As CellStyle
        x = FG.Styles.Add(r.ToString)
        x.BackColor = col
        FG.SetCellStyle(r, c, x)
    End Sub
    Public Sub Flex_AssegnaForeColor(ByRef FG As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, ByVal col As Color)
        Dim x As CellStyle
        x = FG.Styles.Add(r.ToString)
        x.ForeColor = col
        FG.SetCellStyle(r, c, x)
    End Sub
    ''' <summary>
    ''' Example: r=2, c=1, c1=3, r1 omitted: cells (2,1), (2,2) and (2,3) receive s. With s omitted,
    ''' the cells are set to an empty string.
    ''' </summary>
    Public Sub Flex_LetCellText(ByRef fg As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, Optional ByVal r1 As Integer = -1, Optional c1 As Integer = -1, Optional ByVal s As String = "")
        If r1 = -1 Then r1 = r
        If c1 = -1 Then c1 = c
        For i = r To r1
            For j = c To c1
                fg(i, j) = s
            Next
        Next
    End Sub

    Public Sub Flex_LetCellGrassetto(ByRef fg As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, Optional ByVal r1 As Integer = -1, Optional c1 As Integer = -1, Optional ByVal b As Boolean = False)
        If r1 = -1 Then r1 = r
        If c1 = -1 Then c1 = c
        For i = r To r1
            For j = c To c1
                Flex_Grassetto(fg, i, j, b)
            Next
        Next
    End Sub
    ''' <summary>
    ''' An omitted Color arrives as the empty Color structure, which the first line turns into
    ''' black. Flex_LetCellBackColor does the same but falls back to white.
    ''' </summary>
    Public Sub Flex_LetCellForeColor(ByRef fg As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, Optional ByVal r1 As Integer = -1, Optional c1 As Integer = -1, Optional ByVal colore As Color = Nothing)
        If colore = Nothing Then colore = Color.Black
        If r1 = -1 Then r1 = r
        If c1 = -1 Then c1 = c
        For i = r To r1
            For j = c To c1
                Flex_AssegnaForeColor(fg, i, j, colore)
            Next
        Next
    End Sub
    Public Sub Flex_LetCellBackColor(ByRef fg As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, Optional ByVal r1 As Integer = -1, Optional c1 As Integer = -1, Optional ByVal colore As Color = Nothing)
        If colore = Nothing Then colore = Color.White
        If r1 = -1 Then r1 = r
        If c1 = -1 Then c1 = c
        For i = r To r1
            For j = c To c1
                Flex_AssegnaColore(fg, i, j, colore)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Builds a new Font from the style's current name and size with only Bold or Regular. Any
    ''' italic or underline on that font is dropped.
    ''' </summary>
    Public Sub Flex_Grassetto(ByRef FG As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, ByVal b As Boolean)
        Dim x As CellStyle
        x = FG.Styles.Add(r.ToString)
        Dim f As FontStyle
        If b Then
            f = FontStyle.Bold
        Else
            f = FontStyle.Regular
        End If
        x.Font = New Font(x.Font.Name, x.Font.Size, f)
        FG.SetCellStyle(r, c, x)
    End Sub

    ''' <summary>
    ''' Each cell goes through Flex_Check, so cells beyond the grid's bounds are skipped rather than
    ''' raising an error.
    ''' </summary>
    Public Sub Flex_LetCellChecked(ByRef fg As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, Optional ByVal r1 As Integer = -1, Optional c1 As Integer = -1, Optional check As CheckEnum = CheckEnum.Checked)
        If r1 = -1 Then r1 = r
        If c1 = -1 Then c1 = c
        For i = r To r1
            For j = c To c1
                Flex_Check(fg, i, j, check)
            Next
        Next
    End Sub
    ''' <summary>
    ''' Only the upper bounds are tested; negative indices reach SetCellCheck unchanged.
    ''' </summary>
    Public Sub Flex_Check(ByVal fg As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, ByVal check As CheckEnum)

        If r < fg.Rows.Count AndAlso c < fg.Cols.Count Then
            fg.SetCellCheck(r, c, check)
        End If
    End Sub
    Public Function Flex_GetCheck(ByVal fg As C1FlexGrid, ByVal r As Integer, ByVal c As Integer) As C1.Win.FlexGrid.CheckEnum
        Return fg.GetCellCheck(r, c)
    End Function

    ''' <summary>
    ''' Same naming as the single-cell overload, over the rectangle r..r1, c..c1. An exception ends
    ''' the loop at the failing cell and is swallowed, so the cells already styled keep the colour.
    ''' </summary>
    Public Sub Flex_AssegnaColore(ByRef FG As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, ByVal r1 As Integer, ByVal c1 As Integer, ByVal col As Color)
        Dim x As CellStyle
        Dim I, J As Integer
        x = FG.Styles.Add(r.ToString)
        x.BackColor = col
        Try
            For I = r To r1
                For J = c To c1
                    FG.SetCellStyle(I, J, x)
                Next
            Next
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets both back and fore colour. There is no Try here, so an out-of-range cell raises an
    ''' error to the caller.
    ''' </summary>
    Public Sub Flex_AssegnaColore(ByRef FG As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, ByVal r1 As Integer, ByVal c1 As Integer, ByVal ColBk As Color, ByVal ColFor As Color)
        Dim x As CellStyle
        Dim I, J As Integer
        x = FG.Styles.Add(r.ToString)
        x.BackColor = ColBk
        x.ForeColor = ColFor
        For I = r To r1
            For J = c To c1
                FG.SetCellStyle(I, J, x)
            Next
        Next
    End Sub
    Public Sub Flex_AssegnaRetino(ByRef FG As C1FlexGrid, ByVal r As Integer, ByVal c As Integer, ByVal img As Image)
        FG.SetCellImage(r, c, img)
    End Sub

    ''' <summary>
    ''' Returns white both when the cell has no style of its own and when reading it throws.
    ''' </summary>
    Public Function Flex_Get_Colore(ByRef FG As C1FlexGrid, ByVal r As Integer, ByVal c As Integer) As Color
        Try
            If FG.GetCellStyle(r, c) Is Nothing Then
                Flex_Get_Colore = Color.White
            Else
                Flex_Get_Colore = FG.GetCellStyle(r, c).BackColor
            End If
        Catch ex As System.Exception
            Flex_Get_Colore = Color.White
        End Try
    End Function
    Public Sub Flex_CopiaRapida(ByVal fg As C1FlexGrid)
        fg.ClipboardCopyMode = ClipboardCopyModeEnum.None
        fg.Copy()
    End Sub
    ''' <summary>
    ''' On Error Resume Next lets a failing step be skipped while the remaining statements still
    ''' run. A Nothing grid returns at once.
    ''' </summary>
    Public Sub Flex_Copia_Incolla_Seleziona(ByRef gr1x As C1FlexGrid, ByRef op As OPERAZIONEFLEX, Optional ByRef Intestazione As Boolean = False)
        On Error Resume Next
        If gr1x Is Nothing Then Exit Sub
        Dim s, st As String
        Dim c As Short

        Dim r, cl As Integer
        Dim rng As CellRange
        st = ""
        With gr1x
            Select Case op
                Case OPERAZIONEFLEX.FLxCANCELLASELEZIONE
                    'cancella la selezione
                    rng = gr1x.GetCellRange(gr1x.Row, gr1x.Col, gr1x.RowSel, gr1x.ColSel)
                    rng.Data = ""
                Case OPERAZIONEFLEX.flxCANCELLATUTTO
                    'cancella tutto
                    rng = gr1x.GetCellRange(1, 1, gr1x.Rows.Count - 1, gr1x.Cols.Count - 1)
                    rng.Data = ""

                Case OPERAZIONEFLEX.FLxCOPIA
                    'copia tutto
                    If Intestazione Then

                        s = ""
                        Clipboard.Clear()
                        For c = 1 To gr1x.Cols.Count - 1
                            If c <> gr1x.Cols.Count - 1 Then
                                s = s & Replace(gr1x(0, c), vbCrLf, " ") & vbTab
                            Else
                                s = s & Replace(gr1x(0, c), vbCrLf, " ") & vbCrLf
                            End If
                        Next
                        Clipboard.SetText(s & gr1x.Selection.Clip)


                    Else
                        ' Without a header, the text is built cell by cell over Row..RowSel and
                        ' Col..ColSel. Every cell, including the last of each row, is followed by
                        ' a tab, and each row ends with CRLF. Passing False to SetDataObject means
                        ' the text does not stay on the clipboard after the application exits.
                        Clipboard.Clear()
                        For r = gr1x.Row To gr1x.RowSel
                            For cl = gr1x.Col To gr1x.ColSel
                                st = st & gr1x(r, cl) & vbTab
                            Next
                            st = st + vbCrLf

                        Next
                        Clipboard.SetDataObject(st, False)
                    End If
                ' Cut and paste are left to the grid's own Cut and Paste methods.
                Case OPERAZIONEFLEX.FLxtaglia
                    gr1x.Cut()
                Case OPERAZIONEFLEX.flxINCOLLA
                    gr1x.Paste()

                Case OPERAZIONEFLEX.flxSELEZIONATUTTO
                    ' Selects everything from (1,1) to the last cell, leaving the fixed row 0 and
                    ' column 0 out.
                    rng = gr1x.GetCellRange(1, 1, gr1x.Rows.Count - 1, gr1x.Cols.Count - 1)
                    gr1x.Select(rng)
            End Select
        End With
    End Sub





End Module
