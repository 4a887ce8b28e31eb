' Walks a C1Ribbon's tabs, groups and application-menu panes to apply one operation to each item:
' attaching or detaching a shared event handler, replacing captions with the text Lr returns for
' each Tag, promoting large images to the small slot, and copying ribbon items into tool strip
' collections. Each public entry point gathers the top-level item collections and hands them to a
' per-collection walker. The walker dispatches on the item's exact runtime type, and some walkers
' recurse into menus or split buttons. The module keeps no state of its own, and every walk
' changes the ribbon items in place.
Option Explicit On
Option Infer Off

Imports System.Collections.Generic
Imports System.Windows.Forms
Imports C1.Win.Ribbon

Partial Module Module_Ribbon

    ''' <summary>
    ''' Covers the items of every group on the regular tabs and in the three application-menu panes;
    ''' tabs inside contextual tab groups are not visited here, unlike in the text and icon walks.
    ''' Calling it twice on the same ribbon attaches the handler twice, so it then fires twice per
    ''' event.
    ''' </summary>
    Public Sub AddRibbonHandler(ByRef ribbon As C1Ribbon, ByVal ExecuteRibbon As EventHandler)

        For Each t As RibbonTab In ribbon.Tabs
            For Each g As RibbonGroup In t.Groups
                AddItemHandler(g.Items, ExecuteRibbon)
            Next
        Next

        AddItemHandler(ribbon.ApplicationMenu.LeftPaneItems, ExecuteRibbon)
        AddItemHandler(ribbon.ApplicationMenu.RightPaneItems, ExecuteRibbon)
        AddItemHandler(ribbon.ApplicationMenu.BottomPaneItems, ExecuteRibbon)

    End Sub

    ''' <summary>
    ''' Attaches by event per item type, as RemoveItemHandler detaches: Click for buttons, toggles
    ''' and check boxes, SelectedIndexChanged for combo boxes, TextChanged for text and numeric
    ''' boxes. Menus are entered, so the items they hold reach the handler too.
    ''' </summary>
    Public Sub AddItemHandler(ByRef Items As RibbonItemCollection, ByVal ExecuteRibbon As EventHandler)

        ' The type tests compare with GetType exactly, so a subclass of a listed type matches no
        ' branch and gets no handler, and unlisted types such as galleries or split buttons are
        ' skipped silently.
        For Each x As RibbonItem In Items
            If x.GetType Is GetType(RibbonToggleButton) Then
                AddHandler DirectCast(x, RibbonToggleButton).Click, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonComboBox) Then
                AddHandler DirectCast(x, RibbonComboBox).SelectedIndexChanged, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonButton) Then
                AddHandler DirectCast(x, RibbonButton).Click, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonTextBox) Then
                AddHandler DirectCast(x, RibbonTextBox).TextChanged, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonCheckBox) Then
                AddHandler DirectCast(x, RibbonCheckBox).Click, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonNumericBox) Then
                AddHandler DirectCast(x, RibbonNumericBox).TextChanged, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonMenu) Then
                ' The menu itself gets no handler; only the items nested inside it, at any depth,
                ' do.
                AddItemHandler(DirectCast(x, RibbonMenu).Items, ExecuteRibbon)
            End If
        Next

    End Sub

    ''' <summary>
    ''' For the six leaf types it mirrors AddItemHandler branch for branch, so passing an equal
    ''' delegate detaches what was attached; delegate equality compares target and method, so a new
    ''' delegate to the same method also matches.
    ''' </summary>
    Public Sub RemoveItemHandler(ByRef Items As RibbonItemCollection, ByVal ExecuteRibbon As EventHandler)

        For Each x As RibbonItem In Items
            If x.GetType Is GetType(RibbonToggleButton) Then
                RemoveHandler DirectCast(x, RibbonToggleButton).Click, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonComboBox) Then
                RemoveHandler DirectCast(x, RibbonComboBox).SelectedIndexChanged, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonButton) Then
                RemoveHandler DirectCast(x, RibbonButton).Click, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonTextBox) Then
                RemoveHandler DirectCast(x, RibbonTextBox).TextChanged, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonCheckBox) Then
                RemoveHandler DirectCast(x, RibbonCheckBox).Click, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonNumericBox) Then
                RemoveHandler DirectCast(x, RibbonNumericBox).TextChanged, ExecuteRibbon
            ElseIf x.GetType Is GetType(RibbonToolBar) Then
                Throw New NotImplementedException
            ElseIf x.GetType Is GetType(RibbonSplitButton) Then
                Throw New NotImplementedException
            ElseIf x.GetType Is GetType(RibbonMenu) Then
                Throw New NotImplementedException
            ElseIf x.GetType Is GetType(RibbonGallery) Then
                Throw New NotImplementedException
            ElseIf x.GetType Is GetType(RibbonFontComboBox) Then
                Throw New NotImplementedException
            End If
        Next

    End Sub

    ''' <summary>
    ''' Contextual tabs are gathered into one list after the regular tabs so both get the same
    ''' caption pass. A tab or group caption is replaced only when its Tag is non-empty; otherwise
    ''' the designer text stays.
    ''' </summary>
    Public Sub SetRibbonTextByLanguage(ByRef ribbon As C1Ribbon)

        Dim Tabs As New List(Of RibbonTab)
        For Each t As RibbonTab In ribbon.Tabs
            Tabs.Add(t)
        Next

        For Each q As RibbonContextualTabGroup In ribbon.ContextualTabGroups
            For Each t As RibbonTab In q.Tabs
                Tabs.Add(t)
            Next
        Next

        For Each t As RibbonTab In Tabs
            If t.Tag IsNot Nothing AndAlso Not String.IsNullOrEmpty(t.Tag.ToString) Then
                ' Lr receives the Tag and the current caption, and whatever it returns becomes the
                ' new caption.
                t.Text = Lr(t.Tag, t.Text)
            End If

            For Each g As RibbonGroup In t.Groups
                If g.Tag IsNot Nothing AndAlso g.Tag <> "" Then
                    g.Text = Lr(g.Tag, g.Text)
                End If

                ' Items are still processed when the group's own Tag is empty.
                SetItemTextByLanguage(g.Items)
            Next
        Next

        SetItemTextByLanguage(ribbon.ApplicationMenu.LeftPaneItems)
        SetItemTextByLanguage(ribbon.ApplicationMenu.RightPaneItems)
        SetItemTextByLanguage(ribbon.ApplicationMenu.BottomPaneItems)

    End Sub

    ''' <summary>
    ''' Unlike tabs and groups, items call Lr without checking Tag, so a Nothing or empty Tag is
    ''' passed straight through with the current text. Split buttons and menus get their own caption
    ''' and then their children recursively; other types, including subclasses of the listed ones,
    ''' are left untouched.
    ''' </summary>
    Private Sub SetItemTextByLanguage(ByRef Items As RibbonItemCollection)

        For Each x As RibbonItem In Items
            If x.GetType Is GetType(RibbonButton) Then
                Dim button As RibbonButton = DirectCast(x, RibbonButton)
                button.Text = Lr(x.Tag, button.Text)

            ElseIf x.GetType Is GetType(RibbonTextBox) Then
                Dim textBox As RibbonTextBox = DirectCast(x, RibbonTextBox)
                textBox.Text = Lr(x.Tag, textBox.Text)

            ElseIf x.GetType Is GetType(RibbonCheckBox) Then
                Dim Check As RibbonCheckBox = DirectCast(x, RibbonCheckBox)
                Check.Text = Lr(x.Tag, Check.Text)

            ElseIf x.GetType Is GetType(RibbonNumericBox) Then
                Dim NumericBox As RibbonNumericBox = DirectCast(x, RibbonNumericBox)
                NumericBox.Text = Lr(x.Tag, NumericBox.Text)

            ElseIf x.GetType Is GetType(RibbonSplitButton) Then
                Dim button As RibbonSplitButton = DirectCast(x, RibbonSplitButton)
                button.Text = Lr(x.Tag, button.Text)
                SetItemTextByLanguage(button.Items)

            ElseIf x.GetType Is GetType(RibbonMenu) Then
                Dim button As RibbonMenu = DirectCast(x, RibbonMenu)
                button.Text = Lr(x.Tag, button.Text)
                SetItemTextByLanguage(button.Items)

            ElseIf x.GetType Is GetType(RibbonToggleButton) Then
                Dim buttonToggle As RibbonToggleButton = DirectCast(x, RibbonToggleButton)
                buttonToggle.Text = Lr(x.Tag, buttonToggle.Text)

            ElseIf x.GetType Is GetType(RibbonComboBox) Then
                Dim combot As RibbonComboBox = DirectCast(x, RibbonComboBox)
                combot.Text = Lr(x.Tag, combot.Text)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Walks the same tabs as SetRibbonTextByLanguage, contextual ones included. When setTooltip is
    ''' True, the tooltip copies Text as it stands at call time, so running this after the caption
    ''' pass gives tooltips the replaced text.
    ''' </summary>
    Public Sub Set32IconRibbon(ByRef ribbon As C1Ribbon, Optional setTooltip As Boolean = False)
        Dim Tabs As New List(Of RibbonTab)
        For Each t As RibbonTab In ribbon.Tabs
            Tabs.Add(t)
        Next

        For Each q As RibbonContextualTabGroup In ribbon.ContextualTabGroups
            For Each t As RibbonTab In q.Tabs
                Tabs.Add(t)
            Next
        Next

        For Each t As RibbonTab In Tabs
            For Each g As RibbonGroup In t.Groups
                Sett32IconItem(g.Items, setTooltip)
            Next
        Next
        Sett32IconItem(ribbon.ApplicationMenu.LeftPaneItems, setTooltip)
        Sett32IconItem(ribbon.ApplicationMenu.RightPaneItems, setTooltip)
        Sett32IconItem(ribbon.ApplicationMenu.BottomPaneItems, setTooltip)

    End Sub

    ''' <summary>
    ''' Only plain buttons and toggle buttons change, and menus are not entered. An item without a
    ''' LargeImage keeps its SmallImage, while the tooltip is overwritten even when Text is empty.
    ''' </summary>
    Private Sub Sett32IconItem(Items As RibbonItemCollection, Optional setTooltip As Boolean = False)

        For Each x As RibbonItem In Items
            If x.GetType Is GetType(RibbonToggleButton) Then
                If DirectCast(x, RibbonToggleButton).LargeImage IsNot Nothing Then
                    DirectCast(x, RibbonToggleButton).SmallImage = DirectCast(x, RibbonToggleButton).LargeImage
                End If
                If setTooltip Then
                    DirectCast(x, RibbonToggleButton).ToolTip = DirectCast(x, RibbonToggleButton).Text
                End If

            ElseIf x.GetType Is GetType(RibbonButton) Then
                If DirectCast(x, RibbonButton).LargeImage IsNot Nothing Then
                    DirectCast(x, RibbonButton).SmallImage = DirectCast(x, RibbonButton).LargeImage
                End If
                If setTooltip Then
                    DirectCast(x, RibbonButton).ToolTip = DirectCast(x, RibbonButton).Text
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Aggiungi un item di ribbon alla categoria contestual select del data grid 
    ''' </summary>
    Public Function AddRibbonItemToContextItems(ByVal b As RibbonButton, ByVal m As ToolStripItemCollection) As ToolStripButton

        ' Builds a one-time snapshot: Text, image, Enabled and Tag are copied once, so later
        ' changes to the ribbon button do not reach the tool strip item. A button with no caption
        ' gets the text Lr returns for its Tag, with an empty fallback.
        AddRibbonItemToContextItems = New ToolStripButton
        With AddRibbonItemToContextItems
            .Text = b.Text
            If .Text.Length = 0 Then .Text = Lr(b.Tag, "")
            ' SmallImage may already hold the large image if Set32IconRibbon ran first.
            .Image = b.SmallImage
            .Enabled = b.Enabled
            .Tag = b.Tag
        End With

        ' The new item is appended at the end of m and also returned to the caller.
        m.Add(AddRibbonItemToContextItems)

    End Function
    Public Function AddRibbonItemToContextItems(ByVal b As RibbonToggleButton, ByVal m As ToolStripItemCollection) As ToolStripButton

        AddRibbonItemToContextItems = New ToolStripButton
        With AddRibbonItemToContextItems
            .Text = b.Text
            If .Text.Length = 0 Then .Text = Lr(b.Tag, "")
            .Image = b.SmallImage
            .Enabled = b.Enabled
            ' Pressed maps to Checked, so the copy starts in the same toggle state but does not
            ' follow later presses.
            .Checked = b.Pressed
            .Tag = b.Tag
        End With

        m.Add(AddRibbonItemToContextItems)

    End Function
    Public Function AddRibbonItemToContextItems(ByVal b As RibbonGroup, ByVal m As ToolStripItemCollection) As ToolStripDropDownButton

        ' Produces a drop-down button with no image and no child entries; the group's items are
        ' not copied into DropDownItems here.
        AddRibbonItemToContextItems = New ToolStripDropDownButton
        With AddRibbonItemToContextItems
            .Text = b.Text
            If .Text.Length = 0 Then .Text = Lr(b.Tag, "")
            .Enabled = b.Enabled
            .Tag = b.Tag
        End With

        m.Add(AddRibbonItemToContextItems)

    End Function
    Public Function AddRibbonItemToContextItems(ByVal b As RibbonMenu, ByVal m As ToolStripItemCollection) As ToolStripDropDownButton

        ' Same as the group overload: only caption, Enabled and Tag are copied, and the menu's
        ' items are not carried into the drop-down.
        AddRibbonItemToContextItems = New ToolStripDropDownButton
        With AddRibbonItemToContextItems
            .Text = b.Text
            If .Text.Length = 0 Then .Text = Lr(b.Tag, "")
            .Enabled = b.Enabled
            .Tag = b.Tag
        End With

        m.Add(AddRibbonItemToContextItems)

    End Function

End Module
