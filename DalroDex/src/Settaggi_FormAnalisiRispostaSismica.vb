''' <summary>
''' Holds seismic response analysis options (analysis type, damping, mass matrix, time integration
''' and seismic input), each with a default value and no validation.
''' </summary>
Public Class Settaggi_FormAnalisiRispostaSismica

    Enum TipiAnalisi
        NonLineareEquivalente
        LineareConSmorzamentoVariabile
        LineareConSmorzamentoCostante
        Dinamica
    End Enum
    Enum Smorzamenti
        FrequenzaSingola
        FrequenzaDoppia
    End Enum

    Enum TipiMatriceMassa
        Puntuale
        Consistente
    End Enum
    Enum TipiInputSismico
        ForzeEquivalenti
        MetodoMassaAddizionale
    End Enum
    Public Property TipoAnalisi As TipiAnalisi = TipiAnalisi.NonLineareEquivalente
    Public Property Smorzamento As Smorzamenti = Smorzamenti.FrequenzaSingola
    Public Property NumeroSmorzamento As Integer = 10
    Public Property TolleranzaAnalisiSismica As Single = 0.01
    Public Property NumeroIterazioniAnalisiSismica As Integer = 10
    Public Property CoefRidDef As Single = 0.65
    Public Property AggiornFrequenzaOgniIterazione As Boolean = True
    Public Property TipoMatriceMassa As TipiMatriceMassa = TipiMatriceMassa.Puntuale
    ''' <summary>
    ''' The mass-matrix tolerance and iteration cap start at 0.00001 and 30, separate from the
    ''' seismic loop's 0.01 and 10 above.
    ''' </summary>
    Public Property TolleranzaMatriceMassa As Single = 0.00001
    Public Property NumeroIterazioniMatriceMassa As Integer = 30
    ''' <summary>
    ''' With Integer operands, / does floating division in VB, so 1 / 2 stores 0.5, and below 1 / 5
    ''' gives 0.2 and 1 / 4 gives 0.25, with none truncated to 0.
    ''' </summary>
    Public Property Theta As Single = 1 / 2
    Public Property MassaRayleigh As Single = 1 / 5
    Public Property RigidezzaRayleigh As Single = 1 / 5
    Public Property Beta As Single = 1 / 4
    Public Property Gamma As Single = 1 / 2
    Public Property TipoInputSismico As TipiInputSismico = TipiInputSismico.MetodoMassaAddizionale
    Public Property MaterialeBedrock As Integer = 0
    ''' <summary>
    ''' 10 ^ 20 is computed as a Double and then narrowed to Single, which fits because Single
    ''' reaches about 3.4E38.
    ''' </summary>
    Public Property PenalitMassa As Single = 10 ^ 20
    Public Property SenzaSpostamentiRigidi As Boolean = True
    Public Property SpostamentiEVelocitRelativi As Boolean = True
    Public Property ReazioneSupporti As Boolean = True
End Class
