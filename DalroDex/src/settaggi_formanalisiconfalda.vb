''' <summary>
''' Holds the settings for a groundwater analysis as auto-implemented public properties, whose
''' initializers give the defaults each new instance starts with. Nothing here validates the values
''' or links one property to another.
''' </summary>
Public Class Settaggi_FormAnalisiConFalda

    Public Enum Tipologie
        FlussoStazionario = 0
        GWT = 1
    End Enum
    Public Enum TipiCalcolo
        SoloFalda = 0
        FreeSurfaceSeepage = 1
    End Enum

    Public Property Tipologia As DalroDex.Settaggi_FormAnalisiConFalda.Tipologie = DalroDex.Settaggi_FormAnalisiConFalda.Tipologie.FlussoStazionario
    Public Property PesoUnitVolumeFluido As Single = 10.0
    ''' <summary>
    ''' 10.0 ^ 20 is computed as the Double 1E20 and then stored in a Single.
    ''' </summary>
    Public Property PenalValoreBCElemNonLineare As Single = 10.0 ^ 20
    Public Property TipoCalcolo As DalroDex.Settaggi_FormAnalisiConFalda.TipiCalcolo = DalroDex.Settaggi_FormAnalisiConFalda.TipiCalcolo.SoloFalda
    Public Property NonLinearAirElements As Boolean = True
    Public Property TrueAirElements As Boolean = False
    Public Property NumeroIterazioni As Integer = 30


End Class
