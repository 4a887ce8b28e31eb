' Holds an image as its raw file bytes, together with a position and a scale factor, and decodes
' it to an Image only on request.
Imports System.IO
Public Class ImmagineRaster

    Public Property ImgData() As Byte()
    Public Posizione As PointF
    Public FattoreScala As Single


    Public Sub New(path As String)
        Me.ImgData = IO.File.ReadAllBytes(path)
        FattoreScala = 1
    End Sub
    Public Sub New(posizione As PointF, fattoreScala As Single, imgData() As Byte)
        Me.Posizione = posizione
        Me.FattoreScala = fattoreScala
        Me.ImgData = imgData
    End Sub

    Public Function GetImage() As Image
        ' The stream must stay open for the lifetime of the returned image.
        Dim ms As New IO.MemoryStream(ImgData)
        Return Image.FromStream(ms)
    End Function

    Friend Sub Ricalibra(distanzaMisurata As Single, distanzaReale As Single)
        ' Multiplies by real over measured distance: factor 1, measured 200 and real 50 give 0.25.
        Me.FattoreScala *= (distanzaReale / distanzaMisurata)
    End Sub
End Class
