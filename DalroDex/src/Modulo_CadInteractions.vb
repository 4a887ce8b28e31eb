Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad

Module Modulo_CadInteractions

    ''' <summary>
    ''' Converts a pixel position into the active document's drawing units.
    ''' </summary>
    Function GetCadTransposedMouseX(vd As Canvas, eventArgs As MouseEventArgs) As Double
        Return vd.ActiveDocument.xPixToPt(eventArgs.X)
    End Function

    Function GetCadTransposedMouseY(vd As Canvas, eventArgs As MouseEventArgs) As Double
        Return vd.ActiveDocument.yPixToPt(eventArgs.Y)
    End Function

    ''' <summary>
    ''' The canvas pick tolerance in drawing units: xPixToPt maps positions, so the image of pixel 0 is
    ''' subtracted.
    ''' </summary>
    Function GetCadTolerance(vd As Canvas) As Single
        With vd.ActiveDocument
            Return CSng(Math.Abs(.xPixToPt(.TollerancePixel) - .xPixToPt(0)))
        End With
    End Function

    ''' <summary>
    ''' Paints the reference image r under the entities: its lower-left corner at Posizione,
    ''' FattoreScala drawing units per image pixel. immagine caches r's picture, decoded again only
    ''' when r's data (kept in dati) change.
    ''' </summary>
    Sub DisegnaImmagineRiferimento(g As Graphics, vd As Canvas, r As ImmagineRaster, ByRef immagine As Image, ByRef dati As Byte())
        If r.ImgData IsNot dati Then
            If immagine IsNot Nothing Then immagine.Dispose()
            immagine = r.GetImage()
            dati = r.ImgData
        End If
        With vd.ActiveDocument
            Dim x0 As Double = .xPixToPt(0), y0 As Double = .yPixToPt(0)
            Dim pixelPerUnitaX As Double = 1 / (.xPixToPt(1) - x0), pixelPerUnitaY As Double = 1 / (y0 - .yPixToPt(1))
            Dim larghezza As Double = immagine.Width * r.FattoreScala, altezza As Double = immagine.Height * r.FattoreScala
            g.DrawImage(immagine, CSng((r.Posizione.X - x0) * pixelPerUnitaX), CSng((y0 - r.Posizione.Y - altezza) * pixelPerUnitaY),
                        CSng(larghezza * pixelPerUnitaX), CSng(altezza * pixelPerUnitaY))
        End With
    End Sub

    ''' <summary>Shows the distance between two picked points and its x and y components.</summary>
    Sub MostraDistanza(a As PointF, b As PointF, titolo As String)
        MessageBox.Show(String.Format("d = {0}" & vbCrLf & "dx = {1}" & vbCrLf & "dy = {2}", Formatta2Decimali(Distanza(a.X, a.Y, b.X, b.Y)),
                                      Formatta2Decimali(b.X - a.X), Formatta2Decimali(b.Y - a.Y)), titolo, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

End Module
