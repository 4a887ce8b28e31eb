' Stand-in for the FlexGrid grid control for WinForms (namespace C1.Win.FlexGrid), written from the
' calls DalroDex makes (Module_FlexC1, Module_Utility, FlexGridFilterBar, the Form_* grids), not
' from the vendor's library. A plain editable grid Control: fixed rows and columns, cell values,
' styles, check boxes and images, merging of equal neighbouring cells, a text or list editor, and
' the events the forms handle (AfterEdit, SetupEditor, AfterRowColChange, Click, MouseClick).
Imports System.Collections
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Namespace C1.Win.FlexGrid

    ''' <summary>
    ''' Keeps each cell's value, style, image and check state in a per-row dictionary keyed by
    ''' column index, and creates a cell only when something is written to it. The look of a cell is
    ''' worked out by layering the base style, then the column, row and cell styles. Collections,
    ''' styles and cells report their changes through Changed, which holds back repaint while
    ''' BeginUpdate calls are open and marks the scroll layout for refitting. Painting, hit testing
    ''' and the in-place editor all work from the same list of on-screen spans, so fixed rows and
    ''' columns stay in place while the others scroll.
    ''' </summary>
    Public Enum TextAlignEnum : General : CenterTop : CenterCenter : End Enum
    Public Enum CheckEnum : None : Checked : Unchecked : End Enum
    Public Enum AllowMergingEnum : None : Free : RestrictColumns : FixedOnly : End Enum
    Public Enum AllowSortingEnum : None : End Enum
    Public Enum AllowDraggingEnum : None : End Enum
    Public Enum AllowFiltering : None : ByCondition : End Enum
    Public Enum ShowButtonsEnum : Always : End Enum
    Public Enum SelectionModeEnum : [Default] : Row : End Enum
    Public Enum ClipboardCopyModeEnum : None : End Enum
    Public Enum ClearFlags : All : End Enum
    Public Enum ConditionOperator : Contains : End Enum
    Public Delegate Sub RowColEventHandler(sender As Object, e As RowColEventArgs)
    Public Delegate Sub RangeEventHandler(sender As Object, e As RangeEventArgs)

    Public Class RowColEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public Sub New(row As Integer, col As Integer)
            _Row = row : _Col = col
        End Sub
    End Class

    ''' <summary>The app reads neither range: the event only tells that the cursor or the columns changed.</summary>
    Public Class RangeEventArgs
        Inherits EventArgs
        Public ReadOnly Property OldRange As CellRange
        Public ReadOnly Property NewRange As CellRange
        Public Sub New(oldRange As CellRange, newRange As CellRange)
            Me.OldRange = oldRange : Me.NewRange = newRange
        End Sub
    End Class

    ''' <summary>Tree settings; the grid shows no tree, the line colour is only kept.</summary>
    Public Class GridTree
        Public Property LineColor As Color
    End Class

    Public Class FilterCondition
        Public Property [Operator] As ConditionOperator
        Public Property Parameter As Object
        ''' <summary>
        ''' Operator is never read here, so every condition is a case-insensitive Contains test on
        ''' the displayed text. In the library, the operator chooses which test is applied.
        ''' </summary>
        Friend Function Apply(text As String) As Boolean
            ' Contains is the only operator the callers use.
            Return text.IndexOf(Convert.ToString(Parameter), StringComparison.CurrentCultureIgnoreCase) >= 0
        End Function
    End Class

    Public Class ConditionFilter
        Public ReadOnly Property Condition1 As New FilterCondition
    End Class

    ''' <summary>A style; empty colours, General alignment and no font mean "inherit".</summary>
    Public Class CellStyle
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
        Public Property TextAlign As TextAlignEnum
        Public Property WordWrap As Boolean
        ''' <summary>The app only clears it, so no style draws an image.</summary>
        Public Property BackgroundImage As Image

        ''' <summary>Lays the set parts of another style over this one.</summary>
        Friend Sub Overlay(s As CellStyle)
            If s Is Nothing Then Return
            If Not s.BackColor.IsEmpty Then BackColor = s.BackColor
            If Not s.ForeColor.IsEmpty Then ForeColor = s.ForeColor
            If s.Font IsNot Nothing Then Font = s.Font
            If s.TextAlign <> TextAlignEnum.General Then TextAlign = s.TextAlign
            WordWrap = WordWrap Or s.WordWrap
        End Sub
    End Class

    Public Class CellStyleCollection
        Private ReadOnly _grid As C1FlexGrid
        Private ReadOnly _all As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property Normal As CellStyle
        Public ReadOnly Property Fixed As CellStyle
        Public ReadOnly Property EmptyArea As CellStyle

        Friend Sub New(grid As C1FlexGrid)
            _grid = grid
            _Normal = Add("Normal")
            _Fixed = Add("Fixed")
            _Fixed.BackColor = SystemColors.Control
            _EmptyArea = Add("EmptyArea")
        End Sub

        ''' <summary>The named style, or Nothing when there is none by that name.</summary>
        Default Public ReadOnly Property Item(name As String) As CellStyle
            Get
                ' Only Normal, Fixed, EmptyArea and the names given to Add exist here, so a
                ' built-in name such as Highlight or Focus gives Nothing. The library's collection
                ' already holds those built-in styles.
                Dim s As CellStyle = Nothing
                _all.TryGetValue(name, s)
                Return s
            End Get
        End Property

        ''' <summary>Adds a style by name; a name already there gives back the existing style.</summary>
        Public Function Add(name As String) As CellStyle
            If Not _all.ContainsKey(name) Then _all(name) = New CellStyle With {.Font = _grid.Font}
            _grid.Changed(False)
            Return _all(name)
        End Function
    End Class

    ''' <summary>Common part of a grid row and column.</summary>
    Public Class RowCol
        Friend Grid As C1FlexGrid
        Friend Style As CellStyle
        Private _visible As Boolean = True
        Public Property AllowMerging As Boolean
        Public Property AllowEditing As Boolean = True

        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : Grid.Changed(True)
            End Set
        End Property

        ''' <summary>The row's or column's own style, made on first use.</summary>
        Public ReadOnly Property StyleNew As CellStyle
            Get
                If Style Is Nothing Then Style = New CellStyle
                Grid.Changed(False)
                Return Style
            End Get
        End Property
    End Class

    Public Class GridRow
        Inherits RowCol
        Friend ReadOnly Cells As New Dictionary(Of Integer, GridCell)
        Private _height As Integer = -1

        ''' <summary>Height in pixels; -1 uses Rows.DefaultSize.</summary>
        Public Property Height As Integer
            Get
                Return _height
            End Get
            Set(value As Integer)
                _height = value : Grid.Changed(True)
            End Set
        End Property
        Public Property TextAlign As TextAlignEnum
            Get
                Return StyleNew.TextAlign
            End Get
            Set(value As TextAlignEnum)
                StyleNew.TextAlign = value
            End Set
        End Property
    End Class

    Public Class GridColumn
        Inherits RowCol
        Private _width As Integer = -1
        ''' <summary>Format string for numeric values (for example "N2").</summary>
        Public Property Format As String
        ''' <summary>Keys are stored in the cells; their values are shown and offered by the editor.</summary>
        Public Property DataMap As IDictionary
        Public Property AllowFiltering As AllowFiltering
        Public Property Filter As ConditionFilter

        ''' <summary>Width in pixels; -1 uses Cols.DefaultSize.</summary>
        Public Property Width As Integer
            Get
                Return _width
            End Get
            Set(value As Integer)
                _width = value : Grid.Changed(True)
            End Set
        End Property
    End Class

    Friend Class GridCell
        Public Value As Object
        Public Style As CellStyle
        Public Image As Image
        Public Check As CheckEnum
    End Class

    Public MustInherit Class RowColCollection(Of T As {RowCol, New})
        Friend ReadOnly Grid As C1FlexGrid
        Friend ReadOnly List As New List(Of T)
        Private _fixed, _default As Integer

        Friend Sub New(grid As C1FlexGrid, defaultSize As Integer)
            Me.Grid = grid
            _default = defaultSize
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return List(index)
            End Get
        End Property

        Public Property Count As Integer
            Get
                Return List.Count
            End Get
            Set(value As Integer)
                value = Math.Max(0, value)
                If value = List.Count Then Return
                Grid.CancelEdit()
                While List.Count < value
                    List.Add(New T)
                    List(List.Count - 1).Grid = Grid
                End While
                If List.Count > value Then List.RemoveRange(value, List.Count - value)
                Resized()
            End Set
        End Property

        Public Property Fixed As Integer
            Get
                Return _fixed
            End Get
            Set(value As Integer)
                _fixed = Math.Max(0, value) : Grid.Changed(True)
            End Set
        End Property

        ''' <summary>Height of rows / width of columns that have none of their own.</summary>
        Public Property DefaultSize As Integer
            Get
                Return _default
            End Get
            Set(value As Integer)
                _default = value : Grid.Changed(True)
            End Set
        End Property

        Protected MustOverride Sub Resized()
    End Class

    Public Class GridRowCollection
        Inherits RowColCollection(Of GridRow)
        Friend Sub New(grid As C1FlexGrid)
            MyBase.New(grid, 20)
        End Sub
        Protected Overrides Sub Resized()
            Grid.CountChanged(False)
        End Sub
    End Class

    Public Class GridColumnCollection
        Inherits RowColCollection(Of GridColumn)
        Friend Sub New(grid As C1FlexGrid)
            MyBase.New(grid, 85)
        End Sub
        ''' <summary>Drops the cells of removed columns, so a column added again starts empty.</summary>
        Protected Overrides Sub Resized()
            For Each r In Grid.Rows.List
                For Each k In r.Cells.Keys.Where(Function(c) c >= List.Count).ToList()
                    r.Cells.Remove(k)
                Next
            Next
            Grid.CountChanged(True)
        End Sub
    End Class

    ''' <summary>A block of cells r1..r2 by c1..c2.</summary>
    Public Structure CellRange
        Private ReadOnly _g As C1FlexGrid
        Public r1, c1, r2, c2 As Integer

        Friend Sub New(g As C1FlexGrid, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            _g = g
            Me.r1 = Math.Min(r1, r2) : Me.r2 = Math.Max(r1, r2)
            Me.c1 = Math.Min(c1, c2) : Me.c2 = Math.Max(c1, c2)
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _g IsNot Nothing AndAlso r1 >= 0 AndAlso c1 >= 0 AndAlso r2 < _g.Rows.Count AndAlso c2 < _g.Cols.Count
            End Get
        End Property

        ''' <summary>Reads the first cell; writing fills every cell of the range.</summary>
        Public Property Data As Object
            Get
                Return _g(r1, c1)
            End Get
            Set(value As Object)
                For r = r1 To r2
                    For c = c1 To c2
                        _g(r, c) = value
                    Next
                Next
            End Set
        End Property

        ''' <summary>A new style given to every cell of the range.</summary>
        Public ReadOnly Property StyleNew As CellStyle
            Get
                Dim s As New CellStyle With {.Font = _g.Font}
                For r = r1 To r2
                    For c = c1 To c2
                        _g.SetCellStyle(r, c, s)
                    Next
                Next
                Return s
            End Get
        End Property

        ''' <summary>The cells as text: tab between cells, CR LF between rows.</summary>
        Public ReadOnly Property Clip As String
            Get
                Dim g = _g, a = c1, b = c2
                Return String.Join(vbCrLf, Enumerable.Range(r1, r2 - r1 + 1).Select(
                    Function(r) String.Join(vbTab, Enumerable.Range(a, b - a + 1).Select(Function(c) Convert.ToString(g(r, c))))))
            End Get
        End Property
    End Structure

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Private Structure Span
            Public Index, Pos, Size As Integer
            Public Fixed As Boolean
        End Structure

        Public Event AfterEdit As RowColEventHandler
        Public Event SetupEditor As RowColEventHandler
        Public Event AfterRowColChange As RangeEventHandler

        Private ReadOnly _vs As New VScrollBar With {.Dock = DockStyle.Right, .Visible = False}
        Private ReadOnly _hs As New HScrollBar With {.Dock = DockStyle.Bottom, .Visible = False}
        Private _editor As Control
        Private _er, _ec, _updating As Integer
        Private _dirty, _dragging As Boolean
        Private _columnInfo As String

        Public ReadOnly Property Rows As GridRowCollection
        Public ReadOnly Property Cols As GridColumnCollection
        Public ReadOnly Property Styles As CellStyleCollection
        Public ReadOnly Property Tree As New GridTree
        Public Property AllowEditing As Boolean = True
        Public Property AllowMerging As AllowMergingEnum = AllowMergingEnum.None
        Public Property AllowMergingFixed As AllowMergingEnum = AllowMergingEnum.Free
        Public Property AllowSorting As AllowSortingEnum
        Public Property AllowDragging As AllowDraggingEnum
        ''' <summary>
        ''' Nothing reads this value, so no drop-down button is ever drawn in a DataMap column; its
        ''' list appears only once the editor opens. In the library, Always draws a button in every
        ''' editable cell that has a list.
        ''' </summary>
        Public Property ShowButtons As ShowButtonsEnum
        Public Property ClipboardCopyMode As ClipboardCopyModeEnum
        ''' <summary>
        ''' Nothing reads this value: text is always measured and drawn with TextRenderer. In the
        ''' library, True switches the grid to GDI+ text drawing.
        ''' </summary>
        Public Property UseCompatibleTextRendering As Boolean
        Public Property ExtendLastCol As Boolean
        Public Property BorderStyle As Util.BaseControls.BorderStyleEnum
        Public Property SelectionMode As SelectionModeEnum
        ''' <summary>Kept as given; the stand-in takes its look from Styles.</summary>
        Public Property StyleInfo As String

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            Rows = New GridRowCollection(Me)
            Cols = New GridColumnCollection(Me)
            Styles = New CellStyleCollection(Me)
            _Row = -1 : _Col = -1 : _RowSel = -1 : _ColSel = -1
            Rows.Fixed = 1 : Cols.Fixed = 1
            Rows.Count = 50 : Cols.Count = 10
            _vs.SmallChange = 20 : _hs.SmallChange = 20
            AddHandler _vs.ValueChanged, AddressOf Scrolled
            AddHandler _hs.ValueChanged, AddressOf Scrolled
            Controls.Add(_vs) : Controls.Add(_hs)
        End Sub

        ''' <summary>
        ''' Layout text "cols,fixedCols,...,defaultWidth,Columns:i{Width:w;Wrap:True;}...": sets the
        ''' column count, fixed columns, default width and the widths given per column.
        ''' </summary>
        Public Property ColumnInfo As String
            Get
                ' Returns the text exactly as it was last set, so widths or counts changed
                ' afterwards do not appear in it. The library builds this text from the current
                ' columns.
                Return _columnInfo
            End Get
            Set(value As String)
                _columnInfo = value
                If String.IsNullOrEmpty(value) Then Return
                Dim head = value.Split(":"c)(0).Split(","c)
                Dim n As Integer
                If head.Length > 0 AndAlso Integer.TryParse(head(0), n) Then Cols.Count = n
                If head.Length > 1 AndAlso Integer.TryParse(head(1), n) Then Cols.Fixed = n
                If head.Length > 5 AndAlso Integer.TryParse(head(5), n) Then Cols.DefaultSize = n
                For Each m As Match In Regex.Matches(value, "(\d+)\{([^}]*)\}")
                    Dim c = CInt(m.Groups(1).Value)
                    If c >= Cols.Count Then Continue For
                    For Each kv As Match In Regex.Matches(m.Groups(2).Value, "(\w+):([^;]*);")
                        ' Only Width and Wrap are read. Any other per-column setting in the text
                        ' is ignored, whereas the library applies those settings as well.
                        Select Case kv.Groups(1).Value
                            Case "Width" : Cols(c).Width = CInt(kv.Groups(2).Value)
                            Case "Wrap" : Cols(c).StyleNew.WordWrap = (kv.Groups(2).Value = "True")
                        End Select
                    Next
                Next
            End Set
        End Property

        ''' <summary>Also the designer's BeginInit: no repaint until the matching EndUpdate.</summary>
        Public Sub BeginUpdate() Implements ISupportInitialize.BeginInit
            _updating += 1
        End Sub

        Public Sub EndUpdate() Implements ISupportInitialize.EndInit
            _updating = Math.Max(0, _updating - 1)
            Changed(True)
        End Sub

        Private Function CellAt(r As Integer, c As Integer, create As Boolean) As GridCell
            If c < 0 OrElse c >= Cols.Count Then Throw New ArgumentOutOfRangeException("col")
            Dim cells = Rows.List(r).Cells
            Dim x As GridCell = Nothing
            If Not cells.TryGetValue(c, x) AndAlso create Then
                x = New GridCell
                cells(c) = x
            End If
            Return x
        End Function

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Return CellAt(row, col, False)?.Value
            End Get
            Set(value As Object)
                CellAt(row, col, True).Value = value
                Changed(False)
            End Set
        End Property

        Public Function GetData(row As Integer, col As Integer) As Object
            Return Me(row, col)
        End Function

        Public Sub SetData(row As Integer, col As Integer, value As Object)
            Me(row, col) = value
        End Sub

        ''' <summary>The text shown in a cell: the DataMap entry for its key, or the value in the column's Format.</summary>
        Public Function GetDataDisplay(row As Integer, col As Integer) As String
            Dim v = Me(row, col)
            If v Is Nothing Then Return ""
            Dim k = Cols(col)
            If k.DataMap IsNot Nothing Then
                For Each de As DictionaryEntry In k.DataMap
                    If SameKey(de.Key, v) Then Return Convert.ToString(de.Value)
                Next
            End If
            If Not String.IsNullOrEmpty(k.Format) AndAlso TypeOf v IsNot String AndAlso TypeOf v Is IFormattable Then
                Return DirectCast(v, IFormattable).ToString(k.Format, Globalization.CultureInfo.CurrentCulture)
            End If
            Return Convert.ToString(v)
        End Function

        Private Shared Function SameKey(a As Object, b As Object) As Boolean
            If Equals(a, b) Then Return True
            Dim num = Function(x As Object) TypeOf x Is [Enum] OrElse (TypeOf x IsNot String AndAlso IsNumeric(x))
            Return num(a) AndAlso num(b) AndAlso Convert.ToDouble(a) = Convert.ToDouble(b)
        End Function

        Public Sub SetCellStyle(row As Integer, col As Integer, style As CellStyle)
            CellAt(row, col, True).Style = style
            Changed(False)
        End Sub

        ''' <summary>The cell's own style, or Nothing when it has none.</summary>
        Public Function GetCellStyle(row As Integer, col As Integer) As CellStyle
            Return CellAt(row, col, False)?.Style
        End Function

        Public Sub SetCellImage(row As Integer, col As Integer, image As Image)
            CellAt(row, col, True).Image = image
            Changed(False)
        End Sub

        Public Function GetCellImage(row As Integer, col As Integer) As Image
            Return CellAt(row, col, False)?.Image
        End Function

        Public Sub SetCellCheck(row As Integer, col As Integer, check As CheckEnum)
            CellAt(row, col, True).Check = check
            Changed(False)
        End Sub

        Public Function GetCellCheck(row As Integer, col As Integer) As CheckEnum
            Return If(CellAt(row, col, False)?.Check, CheckEnum.None)
        End Function

        Public Function GetCellRange(r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As CellRange
            Return New CellRange(Me, r1, c1, r2, c2)
        End Function

        ''' <summary>Empties the cells of the block (values, styles, images and check boxes).</summary>
        Public Sub Clear(flags As ClearFlags, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            For r = Math.Max(0, r1) To Math.Min(r2, Rows.Count - 1)
                For c = c1 To c2
                    Rows.List(r).Cells.Remove(c)
                Next
            Next
            Changed(False)
        End Sub

        ''' <summary>Shows only the scrollable rows that every filtered column accepts.</summary>
        Public Sub ApplyFilters()
            For r = Rows.Fixed To Rows.Count - 1
                Dim show = True
                For c = 0 To Cols.Count - 1
                    Dim k = Cols(c)
                    If k.AllowFiltering <> AllowFiltering.None AndAlso k.Filter IsNot Nothing AndAlso
                       Not k.Filter.Condition1.Apply(GetDataDisplay(r, c)) Then show = False
                Next
                Rows(r).Visible = show
            Next
        End Sub

        Private Function EffectiveStyle(r As Integer, c As Integer) As CellStyle
            Dim s As New CellStyle
            s.Overlay(If(IsFixed(r, c), Styles.Fixed, Styles.Normal))
            s.Overlay(Cols(c).Style)
            s.Overlay(Rows(r).Style)
            Dim x = CellAt(r, c, False)
            If x IsNot Nothing Then s.Overlay(x.Style)
            If s.BackColor.IsEmpty Then s.BackColor = BackColor
            If s.ForeColor.IsEmpty Then s.ForeColor = ForeColor
            If s.Font Is Nothing Then s.Font = Font
            Return s
        End Function

        Private Function IsFixed(r As Integer, c As Integer) As Boolean
            Return r < Rows.Fixed OrElse c < Cols.Fixed
        End Function

        Private Function Extent(isCol As Boolean, i As Integer) As Integer
            If isCol Then
                Dim k = Cols(i)
                Return If(Not k.Visible, 0, If(k.Width >= 0, k.Width, Cols.DefaultSize))
            End If
            Dim r = Rows(i)
            Return If(Not r.Visible, 0, If(r.Height >= 0, r.Height, Rows.DefaultSize))
        End Function

        Private Function Total(isCol As Boolean, fixedPart As Boolean) As Integer
            Dim n = If(isCol, Cols.Count, Rows.Count), f = Math.Min(n, If(isCol, Cols.Fixed, Rows.Fixed))
            Dim t = 0
            For i = If(fixedPart, 0, f) To If(fixedPart, f, n) - 1
                t += Extent(isCol, i)
            Next
            Return t
        End Function

        Private Sub Scrolled(sender As Object, e As EventArgs)
            CommitEdit(False)
            Invalidate()
        End Sub

        ''' <summary>Marks the grid for repaint; with layout it also refits the scroll bars.</summary>
        Friend Sub Changed(layout As Boolean)
            If layout Then _dirty = True
            If _updating = 0 Then Invalidate()
        End Sub

        Private Sub EnsureLayout()
            If Not _dirty Then Return
            _dirty = False
            Dim fw = Total(True, True), sw = Total(True, False), fh = Total(False, True), sh = Total(False, False)
            Dim needH = False, needV = False
            For pass = 1 To 2
                needV = fh + sh > ClientSize.Height - If(needH, _hs.Height, 0)
                needH = fw + sw > ClientSize.Width - If(needV, _vs.Width, 0)
            Next
            Fit(_vs, needV, sh, ClientSize.Height - fh - If(needH, _hs.Height, 0))
            Fit(_hs, needH, sw, ClientSize.Width - fw - If(needV, _vs.Width, 0))
        End Sub

        Private Shared Sub Fit(bar As ScrollBar, show As Boolean, content As Integer, view As Integer)
            bar.Visible = show
            If Not show Then bar.Value = 0 : Return
            bar.Maximum = Math.Max(0, content - 1)
            bar.LargeChange = Math.Max(1, view)
            bar.Value = Math.Max(0, Math.Min(bar.Value, content - bar.LargeChange))
        End Sub

        Public ReadOnly Property ScrollBarsVisible As ScrollBars
            Get
                EnsureLayout()
                Return If(_vs.Visible, ScrollBars.Vertical, ScrollBars.None) Or If(_hs.Visible, ScrollBars.Horizontal, ScrollBars.None)
            End Get
        End Property

        Private ReadOnly Property ViewSize As Size
            Get
                Return New Size(ClientSize.Width - If(_vs.Visible, _vs.Width, 0), ClientSize.Height - If(_hs.Visible, _hs.Height, 0))
            End Get
        End Property

        ''' <summary>The rows (or columns) on screen: the fixed ones, then the scrolled ones.</summary>
        Private Function Spans(isCol As Boolean) As List(Of Span)
            EnsureLayout()
            Dim list As New List(Of Span)
            Dim n = If(isCol, Cols.Count, Rows.Count), f = Math.Min(n, If(isCol, Cols.Fixed, Rows.Fixed))
            Dim view = If(isCol, ViewSize.Width, ViewSize.Height)
            Dim pos = 0, fixedEnd = Total(isCol, True)
            For i = 0 To n - 1
                If i = f Then pos = fixedEnd - If(isCol, _hs.Value, _vs.Value)
                Dim sz = Extent(isCol, i)
                If sz > 0 AndAlso pos + sz > If(i < f, 0, fixedEnd) Then list.Add(New Span With {.Index = i, .Pos = pos, .Size = sz, .Fixed = i < f})
                pos += sz
                If pos >= view Then Exit For
            Next
            If isCol AndAlso ExtendLastCol AndAlso list.Count > 0 Then
                Dim last = list(list.Count - 1)
                If last.Pos + last.Size < view Then last.Size = view - last.Pos : list(list.Count - 1) = last
            End If
            Return list
        End Function

        Private Function HitSpan(list As List(Of Span), p As Integer, fixedEnd As Integer) As Integer
            For Each s In list
                If p >= s.Pos AndAlso p < s.Pos + s.Size AndAlso (s.Fixed OrElse p >= fixedEnd) Then Return s.Index
            Next
            Return -1
        End Function

        Private Function HitCell(p As Point, ByRef r As Integer, ByRef c As Integer) As Boolean
            r = HitSpan(Spans(False), p.Y, Total(False, True))
            c = HitSpan(Spans(True), p.X, Total(True, True))
            Return r >= 0 AndAlso c >= 0
        End Function

        Private Function CellRect(r As Integer, c As Integer) As Rectangle
            Dim rs = Spans(False).Where(Function(s) s.Index = r).ToList()
            Dim cs = Spans(True).Where(Function(s) s.Index = c).ToList()
            If rs.Count = 0 OrElse cs.Count = 0 Then Return Rectangle.Empty
            Return New Rectangle(cs(0).Pos, rs(0).Pos, cs(0).Size, rs(0).Size)
        End Function

        ''' <summary>Scrolls so that a scrollable cell is wholly on screen.</summary>
        Private Sub ScrollIntoView(r As Integer, c As Integer)
            EnsureLayout()
            Reveal(_vs, False, r, ViewSize.Height)
            Reveal(_hs, True, c, ViewSize.Width)
        End Sub

        Private Sub Reveal(bar As ScrollBar, isCol As Boolean, i As Integer, view As Integer)
            Dim f = If(isCol, Cols.Fixed, Rows.Fixed)
            If Not bar.Visible OrElse i < f Then Return
            Dim pos = 0
            For k = f To i - 1
                pos += Extent(isCol, k)
            Next
            Dim room = view - Total(isCol, True)
            If pos < bar.Value Then
                bar.Value = pos
            ElseIf pos + Extent(isCol, i) > bar.Value + room Then
                bar.Value = Math.Min(bar.Maximum - bar.LargeChange + 1, Math.Max(0, pos + Extent(isCol, i) - room))
            End If
        End Sub

        Private Function ContentSize(r As Integer, c As Integer, maxWidth As Integer) As Size
            Dim st = EffectiveStyle(r, c)
            Dim x = CellAt(r, c, False)
            Dim extra = 0
            If x IsNot Nothing AndAlso x.Check <> CheckEnum.None Then extra += 16
            If x IsNot Nothing AndAlso x.Image IsNot Nothing Then extra += x.Image.Width + 2
            Dim flags = TextFormatFlags.NoPrefix Or If(st.WordWrap, TextFormatFlags.WordBreak, TextFormatFlags.Default)
            Dim sz = TextRenderer.MeasureText(GetDataDisplay(r, c), st.Font, New Size(Math.Max(1, maxWidth - extra), 100000), flags)
            Return New Size(sz.Width + extra, sz.Height)
        End Function

        Public Sub AutoSizeCol(col As Integer)
            Dim w = 8
            For r = 0 To Rows.Count - 1
                If Rows(r).Visible Then w = Math.Max(w, ContentSize(r, col, 100000).Width)
            Next
            Cols(col).Width = w + 6
        End Sub

        Public Sub AutoSizeRow(row As Integer)
            Dim h = Font.Height
            For c = 0 To Cols.Count - 1
                If Cols(c).Visible Then h = Math.Max(h, ContentSize(row, c, Extent(True, c) - 4).Height)
            Next
            Rows(row).Height = h + 4
        End Sub

        Public Sub AutoSizeCols()
            For c = 0 To Cols.Count - 1
                AutoSizeCol(c)
            Next
        End Sub

        Public Sub AutoSizeRows()
            For r = 0 To Rows.Count - 1
                AutoSizeRow(r)
            Next
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            _dirty = True
            MyBase.OnResize(e)
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property RowSel As Integer
        Public ReadOnly Property ColSel As Integer

        ''' <summary>The selected block; in row mode it spans every column of the selected rows.</summary>
        Public ReadOnly Property Selection As CellRange
            Get
                If SelectionMode = SelectionModeEnum.Row AndAlso _Row >= 0 Then Return New CellRange(Me, _Row, 0, _RowSel, Cols.Count - 1)
                Return New CellRange(Me, _Row, _Col, _RowSel, _ColSel)
            End Get
        End Property

        ''' <summary>Puts the cursor on (row, col); the selection runs to (rowSel, colSel) when given.</summary>
        Public Overloads Sub [Select](row As Integer, col As Integer, Optional rowSel As Integer = -1, Optional colSel As Integer = -1)
            MoveCursor(row, col, If(rowSel < 0, row, rowSel), If(colSel < 0, col, colSel))
        End Sub

        Public Overloads Sub [Select](range As CellRange)
            MoveCursor(range.r1, range.c1, range.r2, range.c2)
        End Sub

        Private Function InSelection(r As Integer, c As Integer) As Boolean
            Dim s = Selection
            Return _Row >= 0 AndAlso r >= s.r1 AndAlso r <= s.r2 AndAlso c >= s.c1 AndAlso c <= s.c2
        End Function

        Private Sub MoveCursor(r As Integer, c As Integer, rs As Integer, cs As Integer, Optional force As Boolean = False)
            Dim moved = r <> _Row OrElse c <> _Col
            _Row = r : _Col = c : _RowSel = rs : _ColSel = cs
            Changed(False)
            ' Both ranges are passed as Nothing here. The library fills in the old and new cursor
            ' ranges.
            If moved OrElse force Then RaiseEvent AfterRowColChange(Me, New RangeEventArgs(Nothing, Nothing))
        End Sub

        ''' <summary>Keeps the cursor inside the grid after a count change; a column change is always reported.</summary>
        Friend Sub CountChanged(columns As Boolean)
            Dim fit = Function(v As Integer, n As Integer, f As Integer) If(n = 0, -1, If(v < 0, If(f < n, f, 0), Math.Min(v, n - 1)))
            Dim r = fit(_Row, Rows.Count, Rows.Fixed), c = fit(_Col, Cols.Count, Cols.Fixed)
            Dim rs = If(_RowSel < 0, r, fit(_RowSel, Rows.Count, Rows.Fixed)), cs = If(_ColSel < 0, c, fit(_ColSel, Cols.Count, Cols.Fixed))
            _dirty = True
            MoveCursor(r, c, rs, cs, columns)
        End Sub

        ''' <summary>The editor control while a cell is being edited, otherwise Nothing.</summary>
        Public ReadOnly Property Editor As Control
            Get
                Return _editor
            End Get
        End Property

        Private Function CanEdit(r As Integer, c As Integer) As Boolean
            Return AllowEditing AndAlso r >= Rows.Fixed AndAlso c >= Cols.Fixed AndAlso r < Rows.Count AndAlso c < Cols.Count AndAlso
                   Rows(r).AllowEditing AndAlso Cols(c).AllowEditing
        End Function

        ''' <summary>Opens the editor on the cursor cell: a list for DataMap columns, else a text box.</summary>
        Private Sub StartEdit(initial As String)
            If _Row < 0 OrElse _Col < 0 OrElse Not CanEdit(_Row, _Col) OrElse GetCellCheck(_Row, _Col) <> CheckEnum.None Then Return
            ScrollIntoView(_Row, _Col)
            Dim rc = CellRect(_Row, _Col)
            If rc.IsEmpty Then Return
            _er = _Row : _ec = _Col
            Dim map = Cols(_Col).DataMap
            If map IsNot Nothing Then
                Dim cb As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                Dim keys As New List(Of Object)
                For Each de As DictionaryEntry In map
                    keys.Add(de.Key)
                    cb.Items.Add(Convert.ToString(de.Value))
                Next
                cb.Tag = keys
                cb.SelectedIndex = keys.FindIndex(Function(k) SameKey(k, Me(_er, _ec)))
                AddHandler cb.DropDownClosed, Sub() CommitEdit(True)
                _editor = cb
            Else
                _editor = New TextBox With {.Text = If(initial, Convert.ToString(Me(_er, _ec)))}
            End If
            _editor.Font = Font
            _editor.Bounds = rc
            AddHandler _editor.KeyDown, AddressOf EditorKeyDown
            AddHandler _editor.Leave, Sub() CommitEdit(False)
            Controls.Add(_editor)
            RaiseEvent SetupEditor(Me, New RowColEventArgs(_er, _ec))
            _editor.Focus()
            If TypeOf _editor Is TextBox Then
                DirectCast(_editor, TextBox).SelectionStart = _editor.Text.Length
            ElseIf initial Is Nothing Then
                DirectCast(_editor, ComboBox).DroppedDown = True
            End If
        End Sub

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Escape Then
                CancelEdit() : Focus() : e.Handled = True
            ElseIf e.KeyCode = Keys.Enter Then
                CommitEdit(True) : e.Handled = True : e.SuppressKeyPress = True
                If _Row + 1 < Rows.Count Then MoveCursor(_Row + 1, _Col, _Row + 1, _Col) : ScrollIntoView(_Row, _Col)
            End If
        End Sub

        ''' <summary>Closes the editor, storing the typed text (or the chosen DataMap key), then raises AfterEdit.</summary>
        Private Sub CommitEdit(refocus As Boolean)
            Dim ed = _editor
            If ed Is Nothing Then Return
            _editor = Nothing
            Dim value = CObj(ed.Text)
            If TypeOf ed Is ComboBox Then
                Dim cb = DirectCast(ed, ComboBox)
                value = If(cb.SelectedIndex >= 0, DirectCast(cb.Tag, List(Of Object))(cb.SelectedIndex), Me(_er, _ec))
            End If
            DropEditor(ed, refocus)
            If _er < Rows.Count AndAlso _ec < Cols.Count Then
                Me(_er, _ec) = value
                RaiseEvent AfterEdit(Me, New RowColEventArgs(_er, _ec))
            End If
        End Sub

        Friend Sub CancelEdit()
            Dim ed = _editor
            If ed Is Nothing Then Return
            _editor = Nothing
            DropEditor(ed, False)
        End Sub

        Private Sub DropEditor(ed As Control, refocus As Boolean)
            If refocus Then Focus()
            Controls.Remove(ed)
            If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf ed.Dispose)) Else ed.Dispose()
        End Sub

        Private Sub ToggleCheck(r As Integer, c As Integer)
            Dim x = CellAt(r, c, True)
            x.Check = If(x.Check = CheckEnum.Checked, CheckEnum.Unchecked, CheckEnum.Checked)
            Changed(False)
            RaiseEvent AfterEdit(Me, New RowColEventArgs(r, c))
        End Sub

        Private Function IsCheckCell(r As Integer, c As Integer) As Boolean
            Return r >= 0 AndAlso c >= 0 AndAlso CanEdit(r, c) AndAlso GetCellCheck(r, c) <> CheckEnum.None
        End Function

        ''' <summary>Copies the selected cells to the clipboard as tab-separated text.</summary>
        Public Sub Copy()
            If Selection.IsValid Then Clipboard.SetText(Selection.Clip & vbCrLf)
        End Sub

        Public Sub Cut()
            Copy()
            If Selection.IsValid Then Dim s = Selection : s.Data = Nothing
        End Sub

        ''' <summary>Writes tab-separated clipboard text from the cursor cell on, within the grid's size.</summary>
        Public Sub Paste()
            If _Row < 0 OrElse _Col < 0 OrElse Not Clipboard.ContainsText() Then Return
            Dim lines = Clipboard.GetText().Replace(vbCrLf, vbLf).TrimEnd(ChrW(10)).Split(ChrW(10))
            For i = 0 To lines.Length - 1
                Dim fields = lines(i).Split(ChrW(9))
                For j = 0 To fields.Length - 1
                    If _Row + i < Rows.Count AndAlso _Col + j < Cols.Count Then Me(_Row + i, _Col + j) = fields(j)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Dragging a column border does not resize the column here. By default, the library lets
        ''' the user resize columns that way.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            CommitEdit(False)
            Focus()
            Dim r, c As Integer
            If HitCell(e.Location, r, c) Then
                If e.Button = MouseButtons.Left Then
                    If ModifierKeys = Keys.Shift AndAlso _Row >= 0 Then MoveCursor(_Row, _Col, r, c) Else MoveCursor(r, c, r, c)
                    _dragging = True
                    If IsCheckCell(r, c) Then ToggleCheck(r, c)
                ElseIf Not InSelection(r, c) Then
                    MoveCursor(r, c, r, c)
                End If
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim r, c As Integer
            If _dragging AndAlso HitCell(e.Location, r, c) AndAlso (r <> _RowSel OrElse c <> _ColSel) Then MoveCursor(_Row, _Col, r, c)
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            _dragging = False
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnDoubleClick(e As EventArgs)
            MyBase.OnDoubleClick(e)
            StartEdit(Nothing)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If _vs.Visible Then _vs.Value = Math.Max(0, Math.Min(_vs.Maximum - _vs.LargeChange + 1, _vs.Value - Math.Sign(e.Delta) * 3 * Rows.DefaultSize))
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right : Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If _Row < 0 OrElse _Col < 0 Then Return
            Dim dr = 0, dc = 0
            Select Case e.KeyCode
                Case Keys.Up : dr = -1
                Case Keys.Down : dr = 1
                Case Keys.Left : dc = -1
                Case Keys.Right : dc = 1
                Case Keys.F2 : StartEdit(Nothing) : Return
                Case Keys.Space : If IsCheckCell(_Row, _Col) Then ToggleCheck(_Row, _Col)
                    Return
                ' Every other key is ignored, so Page Up, Page Down, Home and End do not move the
                ' cursor here as they do in the library.
                Case Else : Return
            End Select
            Dim r = Math.Max(0, Math.Min(Rows.Count - 1, If(e.Shift, _RowSel, _Row) + dr))
            Dim c = Math.Max(0, Math.Min(Cols.Count - 1, If(e.Shift, _ColSel, _Col) + dc))
            If e.Shift Then MoveCursor(_Row, _Col, r, c) Else MoveCursor(r, c, r, c)
            ScrollIntoView(r, c)
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not Char.IsControl(e.KeyChar) AndAlso e.KeyChar <> " "c Then StartEdit(e.KeyChar.ToString()) : e.Handled = True
        End Sub

        Private Function CanMerge(r As Integer, c As Integer) As Boolean
            If IsFixed(r, c) Then Return AllowMergingFixed <> AllowMergingEnum.None
            ' RestrictColumns is treated exactly like Free here: a cell merges with any equal
            ' neighbour in a row or column that allows merging. In the library, the Restrict
            ' settings add further conditions on the neighbouring cells.
            Return AllowMerging <> AllowMergingEnum.None AndAlso AllowMerging <> AllowMergingEnum.FixedOnly
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim empty = Styles.EmptyArea.BackColor
            g.Clear(If(empty.IsEmpty, BackColor, empty))
            Dim rs = Spans(False), cs = Spans(True)
            Dim fw = Total(True, True), fh = Total(False, True)
            Dim done(rs.Count - 1, cs.Count - 1) As Boolean
            For i = 0 To rs.Count - 1
                For j = 0 To cs.Count - 1
                    If done(i, j) Then Continue For
                    Dim r = rs(i).Index, c = cs(j).Index
                    Dim txt = GetDataDisplay(r, c)
                    Dim i2 = i, j2 = j
                    ' Equal neighbouring texts merge: along the row first, else down the column.
                    If txt <> "" AndAlso CanMerge(r, c) Then
                        If Rows(r).AllowMerging Then
                            While j2 + 1 < cs.Count AndAlso cs(j2 + 1).Fixed = cs(j).Fixed AndAlso cs(j2 + 1).Index = cs(j2).Index + 1 AndAlso
                                  Not done(i, j2 + 1) AndAlso CanMerge(r, cs(j2 + 1).Index) AndAlso GetDataDisplay(r, cs(j2 + 1).Index) = txt
                                j2 += 1
                            End While
                        End If
                        If j2 = j AndAlso Cols(c).AllowMerging Then
                            While i2 + 1 < rs.Count AndAlso rs(i2 + 1).Fixed = rs(i).Fixed AndAlso Not done(i2 + 1, j) AndAlso
                                  CanMerge(rs(i2 + 1).Index, c) AndAlso GetDataDisplay(rs(i2 + 1).Index, c) = txt
                                i2 += 1
                            End While
                        End If
                    End If
                    For a = i To i2
                        For b = j To j2
                            done(a, b) = True
                        Next
                    Next
                    Dim rc = New Rectangle(cs(j).Pos, rs(i).Pos, cs(j2).Pos + cs(j2).Size - cs(j).Pos, rs(i2).Pos + rs(i2).Size - rs(i).Pos)
                    g.SetClip(New Rectangle(If(cs(j).Fixed, 0, fw), If(rs(i).Fixed, 0, fh), 100000, 100000))
                    DrawCell(g, r, c, rc, txt)
                    g.ResetClip()
                Next
            Next
            If BorderStyle = Util.BaseControls.BorderStyleEnum.Light3D Then ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.SunkenOuter)
            MyBase.OnPaint(e)
        End Sub

        Private Sub DrawCell(g As Graphics, r As Integer, c As Integer, rc As Rectangle, txt As String)
            Dim st = EffectiveStyle(r, c)
            Dim fixedCell = IsFixed(r, c)
            Dim back = st.BackColor
            If Not fixedCell AndAlso InSelection(r, c) AndAlso Not (r = _Row AndAlso c = _Col AndAlso SelectionMode <> SelectionModeEnum.Row) Then
                back = Color.FromArgb((back.R + SystemColors.Highlight.R * 2) \ 3, (back.G + SystemColors.Highlight.G * 2) \ 3, (back.B + SystemColors.Highlight.B * 2) \ 3)
            End If
            Using b As New SolidBrush(back)
                g.FillRectangle(b, rc)
            End Using
            Dim x = rc.X + 2
            Dim cell = CellAt(r, c, False)
            If cell IsNot Nothing AndAlso cell.Check <> CheckEnum.None Then
                Dim bx = If(txt = "", rc.X + (rc.Width - 13) \ 2, x)
                ControlPaint.DrawCheckBox(g, bx, rc.Y + (rc.Height - 13) \ 2, 13, 13, If(cell.Check = CheckEnum.Checked, ButtonState.Checked, ButtonState.Normal))
                x += 16
            End If
            If cell IsNot Nothing AndAlso cell.Image IsNot Nothing Then
                Dim h = Math.Min(cell.Image.Height, rc.Height - 2)
                Dim w = If(cell.Image.Height = 0, 0, cell.Image.Width * h \ cell.Image.Height)
                g.DrawImage(cell.Image, New Rectangle(x, rc.Y + (rc.Height - h) \ 2, w, h))
                x += w + 2
            End If
            Dim flags = TextFormatFlags.NoPrefix Or If(st.WordWrap, TextFormatFlags.WordBreak, TextFormatFlags.EndEllipsis)
            Select Case st.TextAlign
                Case TextAlignEnum.CenterTop : flags = flags Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.Top
                Case TextAlignEnum.CenterCenter : flags = flags Or TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter
                Case Else
                    Dim v = Me(r, c)
                    flags = flags Or TextFormatFlags.VerticalCenter Or If(Cols(c).DataMap Is Nothing AndAlso v IsNot Nothing AndAlso TypeOf v IsNot String AndAlso IsNumeric(v), TextFormatFlags.Right, TextFormatFlags.Left)
            End Select
            TextRenderer.DrawText(g, txt, st.Font, New Rectangle(x, rc.Y + 1, rc.Right - x - 2, rc.Height - 2), st.ForeColor, flags)
            Using p As New Pen(If(fixedCell, SystemColors.ControlDark, Color.LightGray))
                g.DrawLine(p, rc.Right - 1, rc.Y, rc.Right - 1, rc.Bottom - 1)
                g.DrawLine(p, rc.X, rc.Bottom - 1, rc.Right - 1, rc.Bottom - 1)
            End Using
            If r = _Row AndAlso c = _Col Then ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(rc, -1, -1))
        End Sub

    End Class

End Namespace

Namespace C1.Win.FlexGrid.Util.BaseControls
    Public Enum BorderStyleEnum : None : Light3D : End Enum
End Namespace
