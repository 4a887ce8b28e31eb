' Builds an animation of the time-history displacement results and plays it in PictureBox1. A
' hidden form hosting a CAD canvas draws the deformed shape for each table row. Each drawing is
' captured as a 600x400 bitmap, and the frames go to a VideoPlayer running at 24 frames per
' second. The player is stopped before it is replaced and when the form closes, and the hidden
' canvas form is disposed at close.
Imports C1.Win.FlexGrid
Imports Geostru.xDirectCad
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Public Class Form_Animazione
    Public mdi As MdiForm1
    Private images As New List(Of Bitmap)
    Private player As VideoPlayer
    Private fcc As New FormConCad
    Sub New(mdi As MdiForm1)
        InitializeComponent()
        Me.mdi = mdi
    End Sub

    ''' <summary>
    ''' Off-screen host for the canvas, so frames can be drawn without being shown.
    ''' </summary>
    Private Class FormConCad
        Inherits Form
        Public WithEvents Canvas1 As New Canvas
        Sub New()
            Canvas1.License = df.sf(64121)
            Me.Controls.Add(Canvas1)
            Canvas1.Dock = DockStyle.Fill
        End Sub
    End Class

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Showing minimized and then hiding creates the form's window without leaving it visible.
        fcc.WindowState = FormWindowState.Minimized
        fcc.Show()
        fcc.Hide()
        Dim fnum As New Form_RisultatiNumerici(risultati.RisultatiCore, Nothing) With {.WindowState = FormWindowState.Minimized}
        fnum.Show()
        fnum.Hide()
        Dim tabella As C1FlexGrid = fnum.GetTabella(Form_RisultatiNumerici.Views.TimeHistorySpostamenti)
        Dim dis As New DisegnoRisultati(fcc.Canvas1, risultati.RisultatiCore, New PictureBox)
        Dim listaPoint As New List(Of PointF)
        images = New List(Of Bitmap)
        ' Frames start at row 3, so the earlier rows give no frame; each remaining row gives one
        ' frame.
        For i As Integer = 3 To tabella.Rows.Count - 1
            fcc.Canvas1.ActiveDocument.SetAsDefaultCad()
            fcc.Canvas1.ActiveDocument.Cls()
            listaPoint.Clear()
            ' Every frame starts with a fixed point at the origin, before the table points.
            listaPoint.Add(New PointF(0, 0))
            ' Columns are read in groups of 6, with x and y in the first two, so 13 columns give
            ' points from columns 1–2 and 7–8.
            For ic As Integer = 1 To tabella.Cols.Count - 1 Step 6
                listaPoint.Add(New PointF(CSng(tabella(i, ic)), CSng(tabella(i, ic + 1))))
            Next
            dis.DisegnaDeformataCustom(listaPoint.ToArray)
            fcc.Canvas1.ZoomAll()
            ' Wrapping the capture in a new Bitmap gives each frame its own bitmap object.
            images.Add(New Bitmap(fcc.Canvas1.GetBitmapCurrentView(600, 400)))
        Next
        fnum.Dispose()
        MessageBox.Show(df.sf(50574))
        ' Stops the previous animation before a new player takes over the same picture box.
        If player IsNot Nothing Then player.Ferma()
        player = New VideoPlayer(Me.PictureBox1, 24)
        player.CaricaImmagini(images)
        player.AvviaVideo()

    End Sub

    Private Sub Form_Animazione_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If player IsNot Nothing Then player.Ferma()
        fcc.Dispose()
    End Sub
End Class
