' Keeps the caller's StatoRegione array by reference, not a copy.
Imports DaltaBex
Public Class Fase
    Public StatiRegioni() As Module_Dati.StatoRegione

    Public Sub New(ByVal statiRegioni() As Module_Dati.StatoRegione)
        Me.StatiRegioni = statiRegioni

    End Sub
End Class
