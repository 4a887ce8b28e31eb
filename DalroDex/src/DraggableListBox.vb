' List box whose items are reordered by dragging from a 15-pixel grip strip on the left, drawn as
' two columns of dots. MouseMove starts a move drag of the selected item from the strip, DragOver
' tracks the item under the pointer, and DragDrop reinserts the item there and raises Dragged.
' While the left button is down, DrawItem marks the drop side with a blue line. isDragging,
' indexStartDrag and indexUnderMouse carry the drag state between these handlers; MouseUp and
' DragDrop reset it.
Imports System.Windows.Forms
<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class DraggableListBox
    Inherits ListBox

    ''' <summary>
    ''' Raised after a drop has reordered the items, passing on the drop's sender and DragEventArgs.
    ''' </summary>
    Public Event Dragged As EventHandler
    ''' <summary>
    ''' True from drag start until the drop or a mouse-up; DragOver refuses drops while it is false,
    ''' so data dragged in from elsewhere is rejected.
    ''' </summary>
    Private isDragging As Boolean = False
    Private indexUnderMouse As Integer = -1
    Private indexStartDrag As Integer = -1

    Public Sub New()
        MyBase.New()
        Me.AllowDrop = True
        Me.DrawMode = DrawMode.OwnerDrawVariable
    End Sub

    Private Sub me_mouseMove(sender As Object, e As MouseEventArgs) Handles MyBase.MouseMove
        ' The cursor doubles as the grip test: the drag below starts only while it shows SizeAll.
        If e.X < 15 Then
            Me.Cursor = Cursors.SizeAll
        Else
            Me.Cursor = Cursors.Default
        End If
        'se viene premuto il pulsante sinistro inizio il DragAndDrop
        If e.Button = MouseButtons.Left AndAlso Not isDragging AndAlso Me.Cursor = Cursors.SizeAll Then
            Dim index As Integer = Me.IndexFromPoint(e.Location)
            indexUnderMouse = index
            indexStartDrag = index
            isDragging = True
            If Not Me.SelectedItem Is Nothing Then
                ' DoDragDrop blocks until the drag ends, so DragOver and DragDrop run before it
                ' returns.
                Me.DoDragDrop(Me.SelectedItem, DragDropEffects.Move)
            End If
        End If
    End Sub

    Private Sub me_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        isDragging = False
        indexUnderMouse = -1
        indexStartDrag = -1
    End Sub

    Private Sub me_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        ' Right-click selects the item under the pointer; a click below the last item gives -1 and
        ' clears the selection.
        If e.Button = MouseButtons.Right Then
            Dim p As Point = Me.PointToClient(Control.MousePosition)
            Dim index As Integer = IndexFromPoint(p)
            If Not Me.SelectedIndex = index Then
                Me.SelectedIndex = index
            End If
        End If
    End Sub

    Private Sub Me_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragOver
        Dim p As Point = Me.PointToClient(Control.MousePosition)
        Dim index As Integer = IndexFromPoint(p)
        If Not index = indexUnderMouse Then
            indexUnderMouse = index
            Refresh()
        End If
        If index = -1 OrElse Not isDragging Then
            e.Effect = DragDropEffects.None
        Else
            e.Effect = DragDropEffects.Move
        End If
    End Sub

    Private Sub Me_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        Try
            Dim p As Point = Me.PointToClient(Control.MousePosition)
            Dim index As Integer = IndexFromPoint(p)
            ' A drop below the last item moves it to the end: with 5 items the index becomes 4,
            ' the final slot once the item is removed.
            If index < 0 Then
                index = Me.Items.Count - 1
            End If
            Dim data As Object = Me.SelectedItem
            ' Removal comes first, so the item lands at the pointed index of the shortened list:
            ' moving B in A, B, C, D, E onto index 3 gives A, C, D, B, E.
            Me.Items.Remove(data)
            Me.Items.Insert(index, data)
            Me.SelectedIndex = index
            RaiseEvent Dragged(sender, e)
        Catch ex As Exception
        Finally
            Me.Refresh()
            isDragging = False
        End Try
    End Sub

    Private Sub Me_DrawItem(sender As Object, e As DrawItemEventArgs) Handles MyBase.DrawItem
        e.DrawBackground()
        e.DrawFocusRectangle()
        If Me.Items.Count > 0 Then
            If Not e.Index < 0 Then
                Dim leftMargin As Integer = 4
                Dim colorFG As Color = Me.ForeColor
                Dim colorAccent As Color = Color.FromArgb(&H67, &H85, &HED)
                Dim ellipseWidth As Integer = 3
                Dim ellipseXOffset As Integer = 5
                Dim itemText As String = Me.Items.Item(e.Index).ToString
                Dim txtRect As New Rectangle(e.Bounds.X + leftMargin + ellipseXOffset * 2, e.Bounds.Y, e.Bounds.Width - leftMargin - ellipseXOffset * 2, e.Bounds.Width)
                Using brush As SolidBrush = New SolidBrush(colorFG)
                    e.Graphics.DrawString(itemText, Me.Font, brush, txtRect.Location)
                End Using

                Using accentBrush As SolidBrush = New SolidBrush(colorAccent)
                    Dim Y1, Y2, Y3 As Integer
                    ' Dot rows sit at one, two and three times a fifth of the item height less 2,
                    ' rounded up: a 15-pixel row gives 3, 6 and 9.
                    Y1 = CInt(Math.Ceiling((e.Bounds.Height - 2) / 5))
                    Y2 = CInt(Math.Ceiling((e.Bounds.Height - 2) / 5) * 2)
                    Y3 = CInt(Math.Ceiling((e.Bounds.Height - 2) / 5) * 3)
                    Dim Y() As Integer = {Y1, Y2, Y3}
                    For i As Integer = 0 To Y.Count - 1
                        e.Graphics.FillEllipse(accentBrush, e.Bounds.Left + ellipseXOffset, e.Bounds.Top + Y(i), ellipseWidth, ellipseWidth)
                        e.Graphics.FillEllipse(accentBrush, e.Bounds.Left + ellipseXOffset + leftMargin, e.Bounds.Top + Y(i), ellipseWidth, ellipseWidth)
                    Next
                End Using
                ' While the left button is held, the item under the pointer gets a line on its top
                ' edge when the drag started below it, and on its bottom edge otherwise, showing
                ' where the dragged item will land.
                If Control.MouseButtons = MouseButtons.Left Then
                    Dim p As Point = Me.PointToClient(Control.MousePosition)
                    Dim index As Integer = IndexFromPoint(p)
                    If index = e.Index Then
                        Dim lineY As Integer = If(indexStartDrag > index, e.Bounds.Top + 1, e.Bounds.Bottom - 1)
                        Using pen As New Pen(Brushes.CornflowerBlue, 2)
                            e.Graphics.DrawLine(pen, e.Bounds.Left, lineY, e.Bounds.Right, lineY)
                        End Using
                    End If
                End If
            End If
        End If
    End Sub

End Class
