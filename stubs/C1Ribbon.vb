' Stand-in for the Ribbon and StatusBar controls for WinForms (namespace C1.Win.Ribbon), written
' from the calls DalroDex makes (MdiForm1, Form_GenerazioneMesh, Form_Risultati, Module_Ribbon,
' Updater_Mdi), not from the vendor's library. Plain owner-drawn Controls: the ribbon shows the
' application-menu button, the tabs (contextual ones too), the selected tab's groups and items and
' the quick-access items; the status bar shows its panes. Using an item raises its Click,
' SelectedIndexChanged or TextChanged; toggle buttons keep Pressed, combo boxes their items and
' SelectedIndex.
Imports System.ComponentModel
Imports C1.Framework

Namespace C1.Win.Ribbon

    ''' <summary>
    ''' Only DropDownList exists here, while the vendor's enum also offers DropDown, which lets the
    ''' user type into the box.
    ''' </summary>
    Public Enum RibbonComboBoxStyle : DropDownList : End Enum
    ''' <summary>
    ''' Only Green exists here, while the vendor's enum offers several colours; this stub never
    ''' reads a group's Color and draws every contextual tab in green shades.
    ''' </summary>
    Public Enum ContextualTabColor : Green : End Enum

    ''' <summary>A list of ribbon parts; adding or removing repaints the ribbons on screen.</summary>
    Public Class RibbonCollection(Of T)
        Inherits ObjectModel.Collection(Of T)
        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item) : RibbonItem.Touch()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index) : RibbonItem.Touch()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems() : RibbonItem.Touch()
        End Sub
    End Class

    Public Class RibbonItemCollection
        Inherits RibbonCollection(Of RibbonItem)
    End Class

    ''' <summary>Base of every ribbon part; a change of what is shown repaints the ribbons and status bars.</summary>
    Public Class RibbonItem
        Inherits Component
        Friend Shared Event Changed()
        Private _text As String = ""
        Private _enabled As Boolean = True
        Private _visible As Boolean = True
        Private _large, _small As Image
        Public Property Name As String
        Public Property Tag As Object
        Public Property ToolTip As String
        Public ReadOnly Property IconSet As New RibbonCollection(Of C1BitmapIcon)

        Friend Shared Sub Touch()
            RaiseEvent Changed()
        End Sub

        Public Overridable Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value : Touch()
            End Set
        End Property
        Public Property Enabled As Boolean
            Get
                Return _enabled
            End Get
            Set(value As Boolean)
                _enabled = value : Touch()
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return _visible
            End Get
            Set(value As Boolean)
                _visible = value : Touch()
            End Set
        End Property
        ''' <summary>The image set here, else the IconSet's 32-pixel icon.</summary>
        Public Property LargeImage As Image
            Get
                Return If(_large, IconSet.Where(Function(i) i.Size.Width >= 32).Select(Function(i) i.Image).FirstOrDefault())
            End Get
            Set(value As Image)
                _large = value : Touch()
            End Set
        End Property
        ''' <summary>The image set here, else the IconSet's small icon.</summary>
        Public Property SmallImage As Image
            Get
                Return If(_small, IconSet.Where(Function(i) i.Size.Width < 32).Select(Function(i) i.Image).FirstOrDefault())
            End Get
            Set(value As Image)
                _small = value : Touch()
            End Set
        End Property

        ''' <summary>What a click on the item does; p is where a drop-down opens, in owner coordinates.</summary>
        Friend Overridable Sub Use(owner As Control, p As Point)
        End Sub

        ''' <summary>The items as menu entries, for drop-downs and the application menu.</summary>
        Friend Shared Sub FillMenu(dest As ToolStripItemCollection, items As IEnumerable(Of RibbonItem), owner As Control)
            For Each it In items.Where(Function(x) x.Visible)
                If TypeOf it Is RibbonSeparator Then dest.Add(New ToolStripSeparator) : Continue For
                Dim mi As New ToolStripMenuItem(it.Text, If(it.SmallImage, it.LargeImage)) With {.Enabled = it.Enabled, .ToolTipText = it.ToolTip}
                If TypeOf it Is RibbonToggleButton Then mi.Checked = DirectCast(it, RibbonToggleButton).Pressed
                If TypeOf it Is RibbonMenu Then
                    FillMenu(mi.DropDownItems, DirectCast(it, RibbonMenu).Items, owner)
                Else
                    AddHandler mi.Click, Sub() it.Use(owner, Point.Empty)
                End If
                dest.Add(mi)
            Next
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonItem
        Public Event Click As EventHandler
        Public Sub New()
        End Sub
        Public Sub New(text As String)
            Me.Text = text
        End Sub
        Public Sub PerformClick()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
        Friend Overrides Sub Use(owner As Control, p As Point)
            PerformClick()
        End Sub
    End Class

    ''' <summary>A button that stays pressed: each click flips Pressed, then raises Click.</summary>
    Public Class RibbonToggleButton
        Inherits RibbonButton
        Private _pressed As Boolean
        Public Property Pressed As Boolean
            Get
                Return _pressed
            End Get
            Set(value As Boolean)
                _pressed = value : Touch()
            End Set
        End Property
        Friend Overrides Sub Use(owner As Control, p As Point)
            Pressed = Not Pressed
            MyBase.Use(owner, p)
        End Sub
    End Class

    Public Class RibbonCheckBox
        Inherits RibbonItem
        Public Event Click As EventHandler
        ''' <summary>
        ''' The vendor's check box keeps a Checked state that a click flips; this stub keeps no
        ''' checked state, and a click only raises Click.
        ''' </summary>
        Friend Overrides Sub Use(owner As Control, p As Point)
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A text field; TextChanged follows every change of Text.</summary>
    Public Class RibbonTextBox
        Inherits RibbonItem
        Public Event TextChanged As EventHandler
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                If value = MyBase.Text Then Return
                MyBase.Text = value
                RaiseEvent TextChanged(Me, EventArgs.Empty)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' The vendor's numeric box keeps a numeric Value; this stub adds nothing to the text box, so
    ''' only Text and TextChanged are available.
    ''' </summary>
    Public Class RibbonNumericBox
        Inherits RibbonTextBox
    End Class

    ''' <summary>A list of texts; choosing one sets SelectedIndex, which raises SelectedIndexChanged.</summary>
    Public Class RibbonComboBox
        Inherits RibbonItem
        Private _index As Integer = -1
        Public Event SelectedIndexChanged As EventHandler
        Public ReadOnly Property Items As New RibbonCollection(Of String)
        ''' <summary>
        ''' DropDownStyle is stored but never read here, so the box always acts as a pick list
        ''' opened as a menu, and the user cannot type into it.
        ''' </summary>
        Public Property DropDownStyle As RibbonComboBoxStyle
        Public Property Label As String
        Public Property TextAreaWidth As Integer = 100

        ''' <summary>-1 when nothing is chosen; an index outside the items is not taken.</summary>
        Public Property SelectedIndex As Integer
            Get
                Return If(_index < Items.Count, _index, -1)
            End Get
            Set(value As Integer)
                If value = SelectedIndex OrElse value < -1 OrElse value >= Items.Count Then Return
                _index = value : Touch()
                RaiseEvent SelectedIndexChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Overrides Sub Use(owner As Control, p As Point)
            Dim menu As New ContextMenuStrip
            For i = 0 To Items.Count - 1
                Dim k = i
                Dim mi = DirectCast(menu.Items.Add(Items(i)), ToolStripMenuItem)
                mi.Checked = (i = SelectedIndex)
                AddHandler mi.Click, Sub() SelectedIndex = k
            Next
            menu.Show(owner, p)
        End Sub
    End Class

    Public Class RibbonLabel
        Inherits RibbonItem
        Public Property MinTextWidth As Integer
    End Class

    Public Class RibbonSeparator
        Inherits RibbonItem
    End Class

    ''' <summary>A button that drops down its own items.</summary>
    Public Class RibbonMenu
        Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonItemCollection
        Friend Overrides Sub Use(owner As Control, p As Point)
            Dim menu As New ContextMenuStrip
            FillMenu(menu.Items, Items, owner)
            menu.Show(owner, p)
        End Sub
    End Class

    Public Class RibbonSplitButton
        Inherits RibbonMenu
    End Class

    ' Kinds the app only tells apart by type; none of them is placed on its ribbons.
    Public Class RibbonToolBar
        Inherits RibbonItem
    End Class
    ''' <summary>
    ''' The vendor's gallery holds a set of items to choose from; this one keeps no items, and using
    ''' it does nothing.
    ''' </summary>
    Public Class RibbonGallery
        Inherits RibbonItem
    End Class
    ''' <summary>
    ''' The vendor's font combo box lists installed fonts to pick from; this one keeps no list, and
    ''' using it does nothing.
    ''' </summary>
    Public Class RibbonFontComboBox
        Inherits RibbonItem
    End Class

    ''' <summary>An entry of the application menu's right pane, shown with the text of the item it wraps.</summary>
    Public Class RibbonListItem
        Inherits RibbonItem
        Public Event Click As EventHandler
        Public Sub New(item As RibbonItem)
            ' The wrapped item's text is copied only once, and its image and later changes of its
            ' text are not shown, whereas the vendor's list item holds and displays the items
            ' given to it.
            Text = item.Text
        End Sub
        Friend Overrides Sub Use(owner As Control, p As Point)
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class RibbonGroup
        Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonItemCollection
    End Class

    Public Class RibbonTab
        Inherits RibbonItem
        Public ReadOnly Property Groups As New RibbonCollection(Of RibbonGroup)
    End Class

    Public Class RibbonContextualTabGroup
        Inherits RibbonItem
        Public ReadOnly Property Tabs As New RibbonCollection(Of RibbonTab)
        Public Property Color As ContextualTabColor
    End Class

    ''' <summary>The File button's menu: DropDown is raised first, then the three panes are shown.</summary>
    Public Class RibbonApplicationMenu
        Inherits RibbonItem
        Public Event DropDown As EventHandler
        Public ReadOnly Property LeftPaneItems As New RibbonItemCollection
        Public ReadOnly Property RightPaneItems As New RibbonItemCollection
        Public ReadOnly Property BottomPaneItems As New RibbonItemCollection
        Public Property DropDownWidth As Integer

        Friend Overrides Sub Use(owner As Control, p As Point)
            RaiseEvent DropDown(Me, EventArgs.Empty)
            Dim menu As New ContextMenuStrip With {.MinimumSize = New Size(DropDownWidth, 0)}
            For Each pane In {LeftPaneItems, RightPaneItems, BottomPaneItems}
                If menu.Items.Count > 0 AndAlso pane.Count > 0 Then menu.Items.Add(New ToolStripSeparator)
                FillMenu(menu.Items, pane, owner)
            Next
            menu.Show(owner, p)
        End Sub
    End Class

    Public Class RibbonQat
        Inherits RibbonItem
        Public ReadOnly Property Items As New RibbonItemCollection
    End Class

    ' Tool bar holders the forms name but leave empty.
    Public Class RibbonTopToolBar
        Inherits RibbonItem
    End Class
    Public Class RibbonBottomToolBar
        Inherits RibbonItem
    End Class
    Public Class RibbonConfigToolBar
        Inherits RibbonItem
    End Class

    Public Class RibbonToolTipSettings
        Private ReadOnly _tip As ToolTip
        ''' <summary>
        ''' RoundedCorners, Shadow and UseFading are only stored here and never reach the tooltip,
        ''' unlike the vendor's settings, which shape how its tooltips look; only AutomaticDelay is
        ''' passed on to the WinForms ToolTip.
        ''' </summary>
        Public Property RoundedCorners As Boolean
        Public Property Shadow As Boolean
        Public Property UseFading As Boolean
        Friend Sub New(tip As ToolTip)
            _tip = tip
        End Sub
        Public Property AutomaticDelay As Integer
            Get
                Return _tip.AutomaticDelay
            End Get
            Set(value As Integer)
                _tip.AutomaticDelay = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' What the ribbon and the status bar share: drawing items, remembering where they were drawn,
    ''' and using the one clicked.
    ''' </summary>
    Public MustInherit Class RibbonHost
        Inherits Control
        Implements ISupportInitialize

        Private Structure Hit
            Public Rect As Rectangle
            Public Target As Object
            Public Enabled As Boolean
        End Structure

        Private ReadOnly _hits As New List(Of Hit)
        Private _hover As Object
        Protected ReadOnly Tip As New ToolTip

        Protected Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            AddHandler RibbonItem.Changed, AddressOf Repaint
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            RemoveHandler RibbonItem.Changed, AddressOf Repaint
            MyBase.Dispose(disposing)
        End Sub

        Private Sub Repaint()
            If IsHandleCreated AndAlso Not IsDisposed Then BeginInvoke(New MethodInvoker(AddressOf Invalidate))
        End Sub

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            _hits.Clear()
            e.Graphics.Clear(BackColor)
            Render(e.Graphics)
            MyBase.OnPaint(e)
        End Sub

        Protected MustOverride Sub Render(g As Graphics)

        ''' <summary>Records a clickable place; target is a RibbonItem or a tab.</summary>
        Protected Sub AddHit(r As Rectangle, target As Object, enabled As Boolean)
            _hits.Add(New Hit With {.Rect = r, .Target = target, .Enabled = enabled})
        End Sub

        Protected Function IsHover(target As Object) As Boolean
            Return target IsNot Nothing AndAlso target Is _hover
        End Function

        Protected Overridable Sub Activate(target As Object, r As Rectangle)
            DirectCast(target, RibbonItem).Use(Me, New Point(r.Left, r.Bottom))
        End Sub

        Private Function HitAt(p As Point) As Hit
            Return _hits.LastOrDefault(Function(h) h.Rect.Contains(p))
        End Function

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            Dim h = HitAt(e.Location)
            If h.Target IsNot _hover Then
                _hover = h.Target
                Tip.SetToolTip(Me, If(TryCast(_hover, RibbonItem)?.ToolTip, ""))
                Invalidate()
            End If
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            _hover = Nothing
            Invalidate()
            MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim h = HitAt(e.Location)
            If e.Button = MouseButtons.Left AndAlso h.Target IsNot Nothing AndAlso h.Enabled Then Activate(h.Target, h.Rect)
        End Sub

        Private Shared Function Caption(it As RibbonItem) As String
            If TypeOf it Is RibbonMenu Then Return it.Text & " ▾"
            Return it.Text
        End Function

        ''' <summary>Room an item takes: large ones show a 32-pixel icon over two lines of text.</summary>
        Protected Function ItemSize(it As RibbonItem, large As Boolean) As Size
            If TypeOf it Is RibbonSeparator Then Return New Size(7, 22)
            If TypeOf it Is RibbonComboBox Then
                Dim cb = DirectCast(it, RibbonComboBox)
                Return New Size(If(String.IsNullOrEmpty(cb.Label), 0, TextRenderer.MeasureText(cb.Label, Font).Width + 4) + cb.TextAreaWidth, 22)
            End If
            Dim tw = TextRenderer.MeasureText(Caption(it), Font).Width
            If TypeOf it Is RibbonLabel Then Return New Size(Math.Max(DirectCast(it, RibbonLabel).MinTextWidth, tw) + 6, 22)
            If large Then Return New Size(Math.Max(40, Math.Min(90, tw)) + 8, 66)
            Return New Size(tw + If(it.SmallImage Is Nothing AndAlso it.LargeImage Is Nothing, 8, 28), 22)
        End Function

        Protected Sub DrawItem(g As Graphics, it As RibbonItem, r As Rectangle, large As Boolean, enabled As Boolean)
            enabled = enabled AndAlso it.Enabled
            Dim fore = If(enabled, ForeColor, SystemColors.GrayText)
            If TypeOf it Is RibbonSeparator Then
                g.DrawLine(SystemPens.ControlDark, r.X + 3, r.Y + 2, r.X + 3, r.Bottom - 2)
                Return
            End If
            If TypeOf it Is RibbonLabel Then
                TextRenderer.DrawText(g, it.Text, Font, r, fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.Left Or TextFormatFlags.NoPrefix)
                Return
            End If
            AddHit(r, it, enabled)
            If TypeOf it Is RibbonComboBox Then
                Dim cb = DirectCast(it, RibbonComboBox)
                Dim box = New Rectangle(r.Right - cb.TextAreaWidth, r.Y + 1, cb.TextAreaWidth - 1, r.Height - 3)
                TextRenderer.DrawText(g, cb.Label, Font, New Rectangle(r.X, r.Y, box.X - r.X, r.Height), fore, TextFormatFlags.VerticalCenter)
                g.FillRectangle(If(IsHover(it), Brushes.AliceBlue, Brushes.White), box)
                g.DrawRectangle(SystemPens.ControlDark, box)
                TextRenderer.DrawText(g, If(cb.SelectedIndex >= 0, cb.Items(cb.SelectedIndex), "") & "", Font, New Rectangle(box.X + 2, box.Y, box.Width - 16, box.Height), fore, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                TextRenderer.DrawText(g, "▾", Font, New Rectangle(box.Right - 14, box.Y, 14, box.Height), fore, TextFormatFlags.VerticalCenter)
                Return
            End If
            Dim pressed = TypeOf it Is RibbonToggleButton AndAlso DirectCast(it, RibbonToggleButton).Pressed
            If pressed OrElse (enabled AndAlso IsHover(it)) Then
                Using b As New SolidBrush(If(pressed, Color.FromArgb(255, 220, 150), Color.FromArgb(225, 238, 252)))
                    g.FillRectangle(b, r)
                End Using
                g.DrawRectangle(If(pressed, Pens.DarkOrange, SystemPens.Highlight), New Rectangle(r.X, r.Y, r.Width - 1, r.Height - 1))
            End If
            Dim img = If(large, If(it.LargeImage, it.SmallImage), If(it.SmallImage, it.LargeImage))
            Dim s = If(large, 32, 16)
            Dim textRect As Rectangle
            If large Then
                If img IsNot Nothing Then g.DrawImage(img, New Rectangle(r.X + (r.Width - s) \ 2, r.Y + 3, s, s))
                textRect = New Rectangle(r.X + 2, r.Y + 37, r.Width - 4, r.Height - 38)
            Else
                If img IsNot Nothing Then g.DrawImage(img, New Rectangle(r.X + 4, r.Y + (r.Height - s) \ 2, s, s))
                textRect = New Rectangle(r.X + If(img Is Nothing, 4, 24), r.Y, r.Width - If(img Is Nothing, 4, 24), r.Height)
            End If
            Dim flags = TextFormatFlags.NoPrefix Or If(large, TextFormatFlags.HorizontalCenter Or TextFormatFlags.WordBreak, TextFormatFlags.VerticalCenter)
            TextRenderer.DrawText(g, Caption(it), Font, textRect, fore, flags)
        End Sub
    End Class

    ''' <summary>
    ''' The ribbon: a header line with the application-menu button, the tab captions and the
    ''' quick-access items, and below it the selected tab's groups. Items are drawn large (icon over
    ''' text) when they fit, else small and three to a column.
    ''' </summary>
    Public Class C1Ribbon
        Inherits RibbonHost
        Private Const HeaderHeight As Integer = 24
        Private _selected As RibbonTab
        Public ReadOnly Property Tabs As New RibbonCollection(Of RibbonTab)
        Public ReadOnly Property ContextualTabGroups As New RibbonCollection(Of RibbonContextualTabGroup)
        Public ReadOnly Property ToolTipSettings As RibbonToolTipSettings
        Public Property ApplicationMenuHolder As RibbonApplicationMenu
        Public Property QatHolder As RibbonQat
        Public Property TopToolBarHolder As RibbonTopToolBar
        Public Property BottomToolBarHolder As RibbonBottomToolBar
        Public Property ConfigToolBarHolder As RibbonConfigToolBar

        Public Sub New()
            ToolTipSettings = New RibbonToolTipSettings(Tip)
            Dock = DockStyle.Top
            Height = 130
            BackColor = Color.FromArgb(240, 244, 250)
        End Sub

        Public ReadOnly Property ApplicationMenu As RibbonApplicationMenu
            Get
                If ApplicationMenuHolder Is Nothing Then ApplicationMenuHolder = New RibbonApplicationMenu With {.Text = "File"}
                Return ApplicationMenuHolder
            End Get
        End Property

        Public ReadOnly Property Qat As RibbonQat
            Get
                If QatHolder Is Nothing Then QatHolder = New RibbonQat
                Return QatHolder
            End Get
        End Property

        ''' <summary>The visible tabs, then those of the visible contextual groups.</summary>
        Private Function ShownTabs() As List(Of RibbonTab)
            Dim list = Tabs.Where(Function(t) t.Visible).ToList()
            For Each q In ContextualTabGroups.Where(Function(x) x.Visible)
                list.AddRange(q.Tabs.Where(Function(t) t.Visible))
            Next
            Return list
        End Function

        Public Property SelectedTab As RibbonTab
            Get
                Dim shown = ShownTabs()
                Return If(shown.Contains(_selected), _selected, shown.FirstOrDefault())
            End Get
            Set(value As RibbonTab)
                _selected = value
                Invalidate()
            End Set
        End Property

        Public Property SelectedTabIndex As Integer
            Get
                Return ShownTabs().IndexOf(SelectedTab)
            End Get
            Set(value As Integer)
                SelectedTab = ShownTabs()(value)
            End Set
        End Property

        Protected Overrides Sub Activate(target As Object, r As Rectangle)
            If TypeOf target Is RibbonTab Then SelectedTab = DirectCast(target, RibbonTab) Else MyBase.Activate(target, r)
        End Sub

        Protected Overrides Sub Render(g As Graphics)
            ' Header: application menu, tab captions, quick-access items at the right.
            Dim am = ApplicationMenu
            Dim x = 2
            Dim w = Math.Min(160, TextRenderer.MeasureText(am.Text, Font).Width + 16)
            Dim r = New Rectangle(x, 2, w, HeaderHeight - 2)
            g.FillRectangle(If(IsHover(am), Brushes.RoyalBlue, Brushes.SteelBlue), r)
            TextRenderer.DrawText(g, am.Text, Font, r, Color.White, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix)
            AddHit(r, am, am.Enabled)
            x += w + 4
            Dim sel = SelectedTab
            For Each t In ShownTabs()
                Dim contextual = Not Tabs.Contains(t)
                w = TextRenderer.MeasureText(t.Text, Font).Width + 16
                r = New Rectangle(x, 4, w, HeaderHeight - 3)
                Dim back = If(t Is sel, Color.White, If(contextual, Color.FromArgb(214, 240, 214), If(IsHover(t), Color.FromArgb(225, 238, 252), BackColor)))
                Using b As New SolidBrush(back)
                    g.FillRectangle(b, r)
                End Using
                If t Is sel OrElse contextual Then g.DrawRectangle(If(contextual, Pens.SeaGreen, SystemPens.ControlDark), New Rectangle(r.X, r.Y, r.Width - 1, r.Height))
                TextRenderer.DrawText(g, t.Text, Font, r, If(t.Enabled, ForeColor, SystemColors.GrayText), TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPrefix)
                AddHit(r, t, t.Enabled)
                x += w + 2
            Next
            Dim qx = Width - 4
            For Each it In Qat.Items.Reverse().Where(Function(i) i.Visible)
                Dim sz = New Size(If(it.SmallImage Is Nothing AndAlso it.LargeImage Is Nothing, TextRenderer.MeasureText(it.Text, Font).Width + 8, 22), 22)
                qx -= sz.Width + 2
                If qx < x Then Exit For
                If sz.Width = 22 Then
                    AddHit(New Rectangle(qx, 1, 22, 22), it, it.Enabled)
                    If IsHover(it) Then g.FillRectangle(Brushes.AliceBlue, New Rectangle(qx, 1, 22, 22))
                    g.DrawImage(If(it.SmallImage, it.LargeImage), New Rectangle(qx + 3, 4, 16, 16))
                Else
                    DrawItem(g, it, New Rectangle(New Point(qx, 1), sz), False, True)
                End If
            Next
            Dim top = HeaderHeight + 1
            g.DrawLine(SystemPens.ControlDark, 0, top - 1, Width, top - 1)
            g.DrawLine(SystemPens.ControlDark, 0, Height - 1, Width, Height - 1)
            If sel Is Nothing Then Return
            ' Body: the selected tab's groups, large if the whole tab fits, else small.
            Dim groups = sel.Groups.Where(Function(gr) gr.Visible).ToList()
            Dim large = Height - top - 18 >= 66 AndAlso groups.Sum(Function(gr) GroupWidth(gr, True) + 6) <= Width
            x = 4
            For Each gr In groups
                Dim gw = GroupWidth(gr, large), cx = x
                For Each col In Columns(gr, large)
                    Dim y = top + 2
                    Dim cw = col.Max(Function(it) ItemSize(it, large).Width)
                    For Each it In col
                        Dim sz = ItemSize(it, large)
                        DrawItem(g, it, New Rectangle(cx, y, cw, If(TypeOf it Is RibbonSeparator AndAlso large, 66, sz.Height)), large, sel.Enabled AndAlso gr.Enabled)
                        y += sz.Height + 1
                    Next
                    cx += cw + 2
                Next
                TextRenderer.DrawText(g, gr.Text, Font, New Rectangle(x, Height - 18, gw, 16), SystemColors.GrayText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.NoPrefix)
                x += gw + 2
                g.DrawLine(SystemPens.ControlDark, x, top + 3, x, Height - 4)
                x += 4
            Next
        End Sub

        ''' <summary>The visible items of a group in columns: one item each when large, up to three when small.</summary>
        Private Function Columns(gr As RibbonGroup, large As Boolean) As List(Of List(Of RibbonItem))
            Dim cols As New List(Of List(Of RibbonItem))
            For Each it In gr.Items.Where(Function(i) i.Visible)
                If large OrElse TypeOf it Is RibbonSeparator OrElse cols.Count = 0 OrElse cols.Last().Count = 3 OrElse TypeOf cols.Last()(0) Is RibbonSeparator Then
                    cols.Add(New List(Of RibbonItem))
                End If
                cols.Last().Add(it)
            Next
            Return cols
        End Function

        Private Function ColumnsWidth(gr As RibbonGroup, large As Boolean) As Integer
            Return Columns(gr, large).Sum(Function(c) c.Max(Function(it) ItemSize(it, large).Width) + 2)
        End Function

        Private Function GroupWidth(gr As RibbonGroup, large As Boolean) As Integer
            Return Math.Max(ColumnsWidth(gr, large), TextRenderer.MeasureText(gr.Text, Font).Width + 8)
        End Function
    End Class

    ''' <summary>The status bar: left pane items from the left edge, right pane items from the right.</summary>
    Public Class C1StatusBar
        Inherits RibbonHost
        Public ReadOnly Property LeftPaneItems As New RibbonItemCollection
        Public ReadOnly Property RightPaneItems As New RibbonItemCollection

        Public Sub New()
            Dock = DockStyle.Bottom
            Height = 23
        End Sub

        Protected Overrides Sub Render(g As Graphics)
            g.DrawLine(SystemPens.ControlDark, 0, 0, Width, 0)
            Dim x = 2
            For Each it In LeftPaneItems.Where(Function(i) i.Visible)
                Dim sz = ItemSize(it, False)
                DrawItem(g, it, New Rectangle(x, 1, sz.Width, Height - 2), False, True)
                x += sz.Width + 2
            Next
            x = Width - 2
            For Each it In RightPaneItems.Reverse().Where(Function(i) i.Visible)
                Dim sz = ItemSize(it, False)
                x -= sz.Width + 2
                DrawItem(g, it, New Rectangle(x, 1, sz.Width, Height - 2), False, True)
            Next
        End Sub
    End Class

End Namespace
