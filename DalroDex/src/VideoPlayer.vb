''' <summary>
''' Plays a list of bitmaps in a PictureBox as a looping animation. Each timer tick shows the frame
''' at currentIndex and advances it, wrapping to 0 after the last, so three frames show 0, 1, 2, 0.
''' All controls share that timer and index.
''' </summary>
Public Class VideoPlayer
    Private images As New List(Of System.Drawing.Bitmap)()
    Private WithEvents timer As New System.Windows.Forms.Timer()
    Private currentIndex As Integer = 0
    Private frameRate As Integer = 30
    Private pictureBox As System.Windows.Forms.PictureBox

    Public Sub New(ByVal pictureBox As System.Windows.Forms.PictureBox, ByVal frameRate As Integer)
        Me.pictureBox = pictureBox
        Me.frameRate = frameRate
        ' The interval is rounded to whole milliseconds: at 30 fps, 1000/30 = 33.3 becomes 33 ms.
        timer.Interval = CInt(1000 / frameRate)
    End Sub

    Public Sub AvviaVideo()
        If images.Count > 0 Then
            currentIndex = 0
            timer.Start()
        End If
    End Sub

    Public Sub MettiInPausa()
        timer.Stop()
    End Sub

    Public Sub Ferma()
        timer.Stop()
        currentIndex = 0
        pictureBox.Image = Nothing
    End Sub

    Public Sub Riprendi()
        If images.Count > 0 Then
            timer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Out-of-range positions are ignored. The frame shows at once, and because the index is not
    ''' advanced, the next tick shows it again.
    ''' </summary>
    Public Sub VaiA(ByVal instante As Integer)
        If instante >= 0 AndAlso instante < images.Count Then
            currentIndex = instante
            SetImageSafe(images(currentIndex))
        End If
    End Sub

    Private Sub timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles timer.Tick
        If currentIndex < images.Count Then
            SetImageSafe(images(currentIndex))
            currentIndex += 1
        End If

        If currentIndex >= images.Count Then
            currentIndex = 0
        End If
    End Sub

    Public Sub CaricaImmagini(ByVal immagini As List(Of System.Drawing.Bitmap))
        ' Stores the caller's list itself and keeps currentIndex. A shrunken list is corrected by
        ' the next tick's reset.
        images = immagini
    End Sub

    Private Sub SetImageSafe(ByVal image As System.Drawing.Image)
        Try
            If image IsNot Nothing Then
                pictureBox.Image = image
            End If
        Catch ex As Exception
            MessageBox.Show("Error setting PictureBox image: " & ex.Message)
        End Try
    End Sub

End Class
