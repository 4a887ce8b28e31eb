''' <summary>
''' Holds the settings for a linear analysis as six enums and a set of public properties whose
''' initializers supply the defaults. Every value can be changed freely after construction. No
''' property is checked against another, so for example Kh and Kv keep their values whichever
''' ValutazioneForzeSismiche option is chosen.
''' </summary>
Public Class Settaggi_FormAnalisiLineare

    ''' <summary>
    ''' Each enum member has an explicit integer value, so casting an enum to or from Integer always
    ''' gives the same number, even if members are reordered.
    ''' </summary>
    Public Enum AcquaDelTerreno_Types
        None = 0
        GWT = 1
        Filtrazione = 2
    End Enum
    Public Enum MetodiSoluzione
        GaussBandwidth = 0
        CholeskySkyline = 1
    End Enum
    ''' <summary>
    ''' This enum is a different type from Settaggi_FormAnalisiModale.StatiElemento, even though its
    ''' members and values match. Moving a value between the two needs a cast through the shared
    ''' integer.
    ''' </summary>
    Public Enum StatiElemento
        TensionePiana = 0
        DeformazionePiana = 1
        Assialsimmetrico = 2
    End Enum
    Public Enum StressRecovery_Types
        EstrapolazioneTensioniGauss = 0
        SCP = 1
    End Enum
    Public Enum TensioneGeostaticaIniziale_Types
        None = 0
        FEM = 1
        K0 = 2
    End Enum
    Public Enum ValutazioneForzeSismiche_Types
        PseudoCarichi = 0
        CarichiModali = 1
    End Enum

    Public Property StatoElemento As StatiElemento = StatiElemento.DeformazionePiana
    Public Property MetodoSoluzione As MetodiSoluzione = MetodiSoluzione.CholeskySkyline
    Public Property StressRecovery As StressRecovery_Types = StressRecovery_Types.EstrapolazioneTensioniGauss
    Public Property TensioniMedieInterfaccia As Boolean = False
    Public Property AcquaDelTerreno As AcquaDelTerreno_Types = AcquaDelTerreno_Types.GWT
    Public Property TensioneGeostaticaIniziale As TensioneGeostaticaIniziale_Types = TensioneGeostaticaIniziale_Types.FEM
    Public Property ReimpostaSpostamentiNulli As Boolean = False
    Public Property ValutazioneForzeSismiche As ValutazioneForzeSismiche_Types = ValutazioneForzeSismiche_Types.PseudoCarichi
    ''' <summary>
    ''' Kh and Kv are Single values that start at 0.0. FormeModali is an Integer that starts at 0.
    ''' </summary>
    Public Property Kh As Single = 0.0
    Public Property Kv As Single = 0.0
    Public Property FormeModali As Integer = 0


End Class
