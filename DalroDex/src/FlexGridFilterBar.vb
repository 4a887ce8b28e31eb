' A filter bar for a C1FlexGrid: the user types text and picks a column number, and the bar turns
' these into a "contains" condition filter on that one column. Assigning the Grid property
' subscribes to the grid's AfterRowColChange event, which keeps the column list matched to the
' grid's column count. Typing in the text box and changing the selected column both lead to Cerca,
' which rebuilds the filter each time.
Imports System.Drawing

Imports C1.Win.FlexGrid
''' <summary>
''' Control per i filtraggi della <see cref="C1FlexGrid"/>
''' </summary>
Public Class FlexGridFilterBar
    Inherits Panel
    Private _grid As C1FlexGrid

    Public Property Grid As C1FlexGrid
        Get
            Return _grid
        End Get

        Set(value As C1FlexGrid)
            ' The previous grid is unhooked first, so it stops driving this bar once it is
            ' replaced.
            If _grid IsNot Nothing Then RemoveHandler _grid.AfterRowColChange, AddressOf AggiornaNColonne
            _grid = value
            ' This runs before the new grid is hooked, so the combo is filled at once. When the
            ' value is Nothing it returns immediately.
            AggiornaNColonne(Me, New RangeEventArgs(Nothing, Nothing))
            If value IsNot Nothing Then AddHandler _grid.AfterRowColChange, AddressOf AggiornaNColonne
        End Set
    End Property

    Private _SearchText As String = sf(23249)
    Private _ColText As String = sf(23656)

    Public Property SearchText As String
        Get
            Return _SearchText
        End Get
        Set(value As String)
            _SearchText = value
            LabelFind.Text = value
        End Set
    End Property

    Public Property ColText As String
        Get
            Return _ColText
        End Get
        Set(value As String)
            _ColText = value
            LabelCols.Text = value
        End Set
    End Property

    Private WithEvents LabelFind As Label = New Label() With {.Text = _SearchText}
    Private WithEvents LabelCols As Label = New Label() With {.Text = _ColText}

    Private WithEvents TestoDaCercare As New TextBox With {.Font = New Font(sf(23569), 8)}
    Private WithEvents Colonna As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .FlatStyle = FlatStyle.System, .Font = New Font(sf(23569), 8)}

    Private RicercaSospesa As Boolean = False

    Public Sub New()
        MyBase.New()
        MinimumSize = New Size(200, 30)
        ' A width of 0 leaves the width unbounded, so only the height is fixed at 30.
        MaximumSize = New Size(0, 30)
        Size = New Size(500, 30)

        LabelFind.ForeColor = Color.White
        LabelCols.ForeColor = Color.White
        LabelFind.Anchor = AnchorStyles.Left
        LabelCols.Anchor = AnchorStyles.Left


        LabelFind.AutoSize = True
        LabelCols.AutoSize = True

        TestoDaCercare.Anchor = AnchorStyles.Left
        Colonna.Anchor = AnchorStyles.Left
        TestoDaCercare.Dock = DockStyle.Fill
        Colonna.Dock = DockStyle.Fill

        Dim Pannello As New TableLayoutPanel()
        Pannello.RowCount = 1
        Pannello.ColumnCount = 5

        Pannello.ColumnStyles.Clear()

        Pannello.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ' The layout is an auto-sized label, a 200-pixel text box, an auto-sized label, a 75-pixel
        ' combo, then a filler column taking the remaining width.
        Pannello.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute) With {.Width = 200})
        Pannello.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        Pannello.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute) With {.Width = 75})
        Pannello.ColumnStyles.Add(New ColumnStyle(SizeType.Percent) With {.Width = 100})

        Pannello.Controls.Add(LabelFind, 0, 0)
        Pannello.Controls.Add(TestoDaCercare, 1, 0)
        Pannello.Controls.Add(LabelCols, 2, 0)
        Pannello.Controls.Add(Colonna, 3, 0)
        Me.Controls.Add(Pannello)
        Pannello.Dock = DockStyle.Fill
        Pannello.BackColor = ColorTranslator.FromHtml(sf(23615))

        AddHandler TestoDaCercare.TextChanged, AddressOf CercaWEvents
        AddHandler Colonna.SelectedIndexChanged, AddressOf CercaWEvents
    End Sub

    Private Sub CercaWEvents(sender As Object, e As EventArgs)
        Cerca()
    End Sub

    Private Sub Cerca()
        If Grid Is Nothing Then Return
        If Colonna.SelectedIndex < 0 Then Return
        ' Every column is set to no filtering before the chosen one is enabled, so at most one
        ' column allows a condition filter at a time.
        For i = 0 To Grid.Cols.Count - 1
            Grid.Cols(i).AllowFiltering = AllowFiltering.None
        Next
        ' The combo index is used directly as the grid column index, fixed columns included. With
        ' four columns the items read "1" to "4", and choosing "3" filters Cols(2).
        Grid.Cols(Colonna.SelectedIndex).AllowFiltering = AllowFiltering.ByCondition

        Dim cond1 As New C1.Win.FlexGrid.ConditionFilter()
        cond1.Condition1.Operator = C1.Win.FlexGrid.ConditionOperator.Contains
        cond1.Condition1.Parameter = Me.TestoDaCercare.Text

        ' A new filter object replaces the column's previous one on every keystroke or selection
        ' change.
        Grid.Cols(Colonna.SelectedIndex).Filter = cond1
        Grid.ApplyFilters()
    End Sub

    Private Sub AggiornaNColonne(sender As Object, e As RangeEventArgs)
        If Grid Is Nothing Then Return
        ' The list is rebuilt only when the column count differs, so ordinary cursor moves leave
        ' the user's selection and text untouched.
        If Colonna.Items.Count <> Grid.Cols.Count Then
            RicercaSospesa = True
            Colonna.Items.Clear()
            For i = 0 To Grid.Cols.Count - 1
                Colonna.Items.Add((i + 1).ToString)
            Next
            ' Setting the selection and clearing the text can raise the events wired to
            ' CercaWEvents, so Cerca may run more than once here before the final explicit call.
            If Colonna.Items.Count > 0 Then Colonna.SelectedIndex = 0
            TestoDaCercare.Text = ""
            RicercaSospesa = False
            Cerca()
        End If
    End Sub
End Class
