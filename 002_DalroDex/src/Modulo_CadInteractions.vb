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

End Module
