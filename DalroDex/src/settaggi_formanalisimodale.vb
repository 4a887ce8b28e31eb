''' <summary>
''' Holds the settings for a modal analysis: enums for the spectrum, ground type, mass matrix and
''' element state, plus numeric iteration and spectrum parameters. Each is a mutable property with
''' an initialized default. Fase is the only public field rather than a property.
''' </summary>
Public Class Settaggi_FormAnalisiModale

    Public Enum SpettriRispostaElastici
        Type1 = 0
        Type2 = 1
    End Enum
    ''' <summary>
    ''' This enum is the same in members and values as the one in Settaggi_FormAnalisiLineare but is
    ''' a separate type, so assigning between them needs an explicit cast.
    ''' </summary>
    Public Enum StatiElemento
        TensionePiana = 0
        DeformazionePiana = 1
        Assialsimmetrico = 2
    End Enum
    Public Enum TipiMatriceMassa
        Concentrata = 0
        Consistente = 1
    End Enum
    Public Enum TipiSpettro
        EC8 = 0
        NTC = 1
        Custom = 2
    End Enum
    Public Enum TipiTerreno
        A = 0
        B = 1
        C = 2
        D = 3
        E = 4
    End Enum

    Public Property NumeroFormeModali As Integer = 6
    Public Property MassimoNumeroIterazioni As Integer = 40
    ''' <summary>
    ''' Math.Pow returns a Double, so 1.0 * 10^-6 gives 1E-6, which is then narrowed to the nearest
    ''' Single.
    ''' </summary>
    Public Property TolleranzaIterazioni As Single = 1.0 * Math.Pow(10, -6)
    Public Property TipoMatriceMassa As TipiMatriceMassa = TipiMatriceMassa.Concentrata
    Public Property StatoElemento As StatiElemento = StatiElemento.DeformazionePiana
    Public Property TipoSpettro As TipiSpettro = TipiSpettro.EC8
    Public Property SpettroRispostaElastico As SpettriRispostaElastici = SpettriRispostaElastici.Type1
    Public Property TipoTerreno As TipiTerreno = TipiTerreno.A
    Public Property F0 As Single = 2.5
    Public Property SsSsT_SoilFactor As Single = 1.00
    Public Property TB As Single = 0.15
    Public Property TC As Single = 0.4
    Public Property TD As Single = 2.0
    Public Property Csi_ViscousDampingFactor As Single = 5.0
    Public Property Ag_DesignAg As Single = 3.83
    ''' <summary>
    ''' Fase is a plain field initialized to -1 rather than a property, so it is not treated like
    ''' the other settings by code that works only on properties.
    ''' </summary>
    Public Fase As Integer = -1

End Class
