Imports System.Runtime.Versioning

''' <summary>
''' Holds the files last picked or dropped and raises FileListUpdated after each change. Each pick
''' or drop replaces the list rather than adding to it.
''' </summary>
Public Class DropArea
    Inherits UserControl

    ''' <summary>
    ''' Entries are compared with the lowercased extension including its leading dot, so they must
    ''' be written in that form.
    ''' </summary>
    Private estensioni As String() = {sf(23318), sf(23325), sf(23320), sf(23303), sf(23298)} ' Estensioni FILE ammissibili
    Private filtroEstensioni As String = sf(23332)  ' Filtro per il dialog dei file
    Private isDragging As Boolean = False
    Private ColoreEvidenziato As Color = Color.FromArgb(233, 248, 211)
    Public Testo1 = sf(22611)
    Public Testo2 = sf(22584)
    Public Testo3 = sf(22747)
    ' Dichiarazione dell'evento pubblico
    Public Event FileListUpdated As EventHandler

    ' Lista dei file (dichiarata come pubblica)
    Public File As New List(Of String)

    ' Costruttore
    Public Sub New()
        InitializeComponent()
        ' Refresh runs on every mouse move, so double buffering keeps the repaint from flickering.
        Me.DoubleBuffered = True
        Me.AllowDrop = True
    End Sub

    Private Sub DropArea_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        isDragging = True
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Without an effect the drop is refused and DragDrop never fires.
            e.Effect = DragDropEffects.Copy
        End If
        Refresh()
    End Sub

    Private Sub DropArea_DragLeave(sender As Object, e As EventArgs) Handles Me.DragLeave
        isDragging = False
        Refresh()
    End Sub

    Private Sub DropArea_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        'Aggiorno periodicamente
        Refresh()
    End Sub

    Private Sub DropArea_Click(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        ' Se la coordinata Y è maggiore di metà altezza => metà inferiore
        If e.Button = MouseButtons.Left AndAlso Me.PointToClient(Cursor.Position).Y > Me.Height \ 2 Then
            ' The list is emptied before the dialog opens, so cancelling leaves it empty and
            ' raises no event.
            File.Clear()  ' Svuota 
            ' Mostra il dialog per scegliere i file
            Using fileDialog As New OpenFileDialog()
                fileDialog.Filter = filtroEstensioni
                fileDialog.Multiselect = True
                If fileDialog.ShowDialog() = DialogResult.OK Then
                    For Each file_ In fileDialog.FileNames
                        File.Add(file_)
                    Next
                    RaiseEvent FileListUpdated(Me, EventArgs.Empty) ' Notifica il cambiamento della lista dei file
                End If
            End Using

        End If 'SX
        Refresh()
    End Sub
    ''' <summary>
    ''' Raccoglie solo i file che hanno le estensioni elencate in "estensioni" 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DropArea_DragDrop(sender As Object, e As DragEventArgs) Handles Me.DragDrop
        ' A drop where no file has an allowed extension still raises the event, with an empty
        ' list.
        File.Clear()
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())

            ' Filtra i file in base all'estensione
            For Each nomeFile As String In files
                If estensioni.Contains(IO.Path.GetExtension(nomeFile).ToLower) Then
                    File.Add(nomeFile)
                End If
            Next

            Task.Run(Sub()
                         Threading.Thread.Sleep(100)
                         ' Invoke brings the handlers back to the UI thread, and they run only
                         ' after DragDrop has returned.
                         Me.Invoke(Sub()
                                       RaiseEvent FileListUpdated(Me, EventArgs.Empty)
                                   End Sub)
                         'Aspetto per liberare il blocco FILE
                     End Sub)
        End If
        ' DragLeave does not follow a completed drop, so the highlight is cleared here.
        isDragging = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The upper half invites the drop (Testo1); the lower half, the one a click opens the file dialog from, shows Testo2,
    ''' or Testo3 underlined while the cursor is on it. The area takes the highlight colour while files are dragged over it.
    ''' </summary>
    Private Sub DropArea_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim meta = Height \ 2, cursore = PointToClient(Cursor.Position)
        Dim sulLink = ClientRectangle.Contains(cursore) AndAlso cursore.Y > meta
        e.Graphics.Clear(If(isDragging, ColoreEvidenziato, BackColor))
        Using bordo As New Pen(Color.Gray) With {.DashStyle = Drawing2D.DashStyle.Dash},
              centro As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              sottolineato As New Font(Font, FontStyle.Underline)
            e.Graphics.DrawRectangle(bordo, 0, 0, Width - 1, Height - 1)
            e.Graphics.DrawString(Testo1, Font, Brushes.Black, New RectangleF(0, 0, Width, meta), centro)
            e.Graphics.DrawString(If(sulLink, Testo3, Testo2), If(sulLink, sottolineato, Font), Brushes.RoyalBlue, New RectangleF(0, meta, Width, Height - meta), centro)
        End Using
    End Sub

    Private Sub DropArea_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Invalidate()
    End Sub

    Private Sub DropArea_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        Invalidate()
    End Sub

End Class
