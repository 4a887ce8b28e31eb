' Keeps the current spectrum settings as module state: a type, a name, a tolerance and six
' factors, which ResetSpectrumSettings returns to Eurocode8, Nothing and zeros.
Imports DaltaBex.Strutture

Module SpectrumSettings
    Public SpectrumType As ESpectrumType
    Public SpectrumName As String
    Public Tolerance As Single
    Public Factor1 As Double
    Public Factor2 As Double
    Public Factor3 As Double
    Public Factor4 As Double
    Public Factor5 As Double
    Public Factor6 As Double

    Friend Sub ResetSpectrumSettings()
        SpectrumType = ESpectrumType.Eurocode8
        SpectrumName = Nothing
        Tolerance = 0
        Factor1 = 0
        Factor2 = 0
        Factor3 = 0
        Factor4 = 0
        Factor5 = 0
        Factor6 = 0
    End Sub
End Module
