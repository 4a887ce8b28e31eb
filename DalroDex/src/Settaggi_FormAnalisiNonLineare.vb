''' <summary>
''' Holds the choices for a nonlinear analysis as nested enumerations, plus properties that each
''' start at a default value. Nothing here runs logic or checks ranges: values are only stored, so
''' code that reads them must handle zero, negative or inconsistent combinations itself.
''' </summary>
Public Class Settaggi_FormAnalisiNonLineare
    ''' <summary>
    ''' Members get implicit Integer values starting at 0, so FaseDiCostruzione is 0, and inserting
    ''' a member shifts the value of every later one.
    ''' </summary>
    Enum TipiAnalisi
        FaseDiCostruzione
        AnalisiCapacitàPortante
        AnalisiFattoreSicurezza
    End Enum
    Enum TipiAnalisiFattSicurezza
        C_Phi
        C
        Phi
    End Enum
    Enum ControlliAnalisi
        ControlloDiForza
    End Enum

    Enum StressRecovery_Types
        EstrapolazioneTensioniGauss
        SCP
    End Enum

    Enum AggiornamentiMatriceRigidezza
        MatodoDeformazioneViscoplastica
        RigidezzaTangente
    End Enum
    Enum TipiRigidezzaTangente
        NewtonRaphson
        NewtonRaphsonModificato
    End Enum

    Enum MohrCoulomb_Types
        PianoDiTaglio
    End Enum

    Enum VonMisses_Types
        ScartoRadiale
        ScartoConsistente
    End Enum

    Enum AcquaDelTerreno_Types
        ''' <summary>
        ''' None is 0, the enum's default value, and it is also the explicit initial choice of the
        ''' property below.
        ''' </summary>
        None
        GWT
        Filtrazione
    End Enum

    Enum TensioneGeostaticaIniziale_Types
        None
        FEM
        K0
    End Enum

    Enum ValutazioneForzeSismiche_Types
        PseudoCarichi
        CarichiModali
    End Enum
    Public Property TipoAnalisi As TipiAnalisi = TipiAnalisi.FaseDiCostruzione
    Public Property TipoAnalisiFattSicurezza As TipiAnalisiFattSicurezza = TipiAnalisiFattSicurezza.C_Phi
    Public Property ControlloAnalisi As ControlliAnalisi = ControlliAnalisi.ControlloDiForza
    ''' <summary>
    ''' The fully qualified enum name resolves to the same nested type as the short form used by the
    ''' other properties.
    ''' </summary>
    Public Property StressRecovery As StressRecovery_Types = Settaggi_FormAnalisiNonLineare.StressRecovery_Types.EstrapolazioneTensioniGauss

    Public Property TensioniMedieInterfaccia As Boolean = False
    Public Property IncrementiDiCarico As Single = 10
    Public Property NumeroMassimoIterazioni As Integer = 200
    ''' <summary>
    ''' Single holds about seven significant digits, so 0.001 here and 0.00001 below are stored as
    ''' the nearest binary approximations, not exact decimals.
    ''' </summary>
    Public Property TolleranzaConvergenza As Single = 0.001
    Public Property MassimoNumeroPassi As Integer = 10

    Public Property FattoreSicurezzaIniziale As Single = 1
    Public Property AggiustamentoAutomaticoFattoreCarico As Boolean = False
    Public Property NumIterazioniDesiderato As Integer = 3

    Public Property AggiornamentoMatriceRigidezza As AggiornamentiMatriceRigidezza = AggiornamentiMatriceRigidezza.RigidezzaTangente
    Public Property TipoRigidezzaTangente As TipiRigidezzaTangente = TipiRigidezzaTangente.NewtonRaphson

    Public Property MohrCoulomb As MohrCoulomb_Types = Settaggi_FormAnalisiNonLineare.MohrCoulomb_Types.PianoDiTaglio
    Public Property VonMisses As VonMisses_Types = Settaggi_FormAnalisiNonLineare.VonMisses_Types.ScartoRadiale

    Public Property TolleranzaErrore As Single = 0.00001
    Public Property MassimoNumeroIterazioniPassoPlastico As Integer = 10

    ''' <summary>
    ''' Both settings start from None, so a fresh instance selects neither groundwater handling nor
    ''' an initial geostatic stress.
    ''' </summary>
    Public Property AcquaDelTerreno As AcquaDelTerreno_Types = AcquaDelTerreno_Types.None
    Public Property TensioneGeostaticaIniziale As TensioneGeostaticaIniziale_Types = TensioneGeostaticaIniziale_Types.None
    Public Property ReimpostaSpostamentiNulli As Boolean = False

    Public Property FaseIniziale As Integer = 0

    Public Property ValutazioneForzeSismiche As ValutazioneForzeSismiche_Types = ValutazioneForzeSismiche_Types.PseudoCarichi
    ''' <summary>
    ''' Kh and Kv both default to 0, so the pseudo-load seismic forces start with zero coefficients
    ''' unless they are set.
    ''' </summary>
    Public Property Kh As Single = 0
    Public Property Kv As Single = 0
    Public Property FormeModali As Integer = 0
End Class
