Imports DaltaBex
''' <summary>
''' Every value except CriterioRottura is read-only, so changing any other property means building a
''' new Materiale.
''' </summary>
Public Class Materiale 'Deve rappresentare tutti i tipi di materiali anche quelli dinamici e geosinteci
    Private _Name As String

    ''' <summary>
    ''' Colore utilizzato nelle visualizazioni
    ''' </summary>
    Private _Colore As Color

    ''' <summary>
    ''' Modulo elastico del materiale
    ''' </summary>
    Private _ModuloElastico As Single

    ''' <summary>
    ''' Coefficiente possione del materiale.
    ''' </summary>
    Private _CoeffPoisson As Single

    ''' <summary>
    ''' Spessore del materiale. In caso di sola geometria diventa solo una informazione.
    ''' </summary>
    Private _Spessore As Single

    ''' <summary>
    ''' Peso unitario del materiale.
    ''' </summary>
    Private _PesoUnitVolume As Single

    ''' <summary>
    ''' Coeff di spinta a riposo.
    ''' </summary>
    Private _CoeffSpintaRiposo As Single

    ''' <summary>
    ''' Massa di rayleigh che conrtibuisce alla formulazione della dissipazione associata alla matrice di rigidezza.
    ''' </summary>
    Private _RayleighMass As Single 'alpha R

    ''' <summary>
    ''' Rigidezza di rayleigh che contribuisce alla formulazione della dissipazione associata alla matrice di rigidezza.
    ''' </summary>
    Private _RigidezzaRayleigh As Single ' Beta R stiffness

    ''' <summary>
    ''' Taglio massimo a cui le curve di decay sono associate.
    ''' </summary>
    Private _GMax As Single

    Private _G0 As Single ' Reference shear strain at small strains associated to the degradation curves (usually 1 x 10-6)%
    Private _RapportoSmorzamento As Single
    Private _OndeDiTaglioVS As Single
    Private _OndeDiCompressioneVP As Single
    ''' <summary>
    ''' Stored and returned exactly as given; this class does not parse it.
    ''' </summary>
    Private _DynamicProperties As String

    ''' <summary>
    ''' Consente l'anaàlisi in campo non drenato.
    ''' </summary>
    Private _CoesioneNonDrenata As Single
    ''' <summary>
    ''' COesione per il caso drenato.
    ''' </summary>
    Private _Coesione As Single
    ''' <summary>
    ''' Angolo di attrito del materiale.
    ''' </summary>
    Private _AngoloAttrito As Single
    Private _AngoloDilatanza As Single

    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

    Public ReadOnly Property Colore As Color
        Get
            Return _Colore
        End Get
    End Property

    Public ReadOnly Property ModuloElastico As Single
        Get
            Return _ModuloElastico
        End Get
    End Property

    Public ReadOnly Property CoeffPoisson As Single
        Get
            Return _CoeffPoisson
        End Get
    End Property

    Public ReadOnly Property Spessore As Single
        Get
            Return _Spessore
        End Get
    End Property

    Public ReadOnly Property PesoUnitVolume As Single
        Get
            Return _PesoUnitVolume
        End Get
    End Property

    Public ReadOnly Property CoeffSpintaRiposo As Single
        Get
            Return _CoeffSpintaRiposo
        End Get
    End Property

    ''' <summary>
    ''' Rayleigh damping builds the damping matrix as alpha R times the mass matrix plus beta R
    ''' times the stiffness matrix. This property is alpha R.
    ''' </summary>
    Public ReadOnly Property RayleighMass As Single
        Get
            Return _RayleighMass
        End Get
    End Property

    ''' <summary>
    ''' Beta R, the factor applied to the stiffness matrix.
    ''' </summary>
    Public ReadOnly Property RigidezzaRayleigh As Single
        Get
            Return _RigidezzaRayleigh
        End Get
    End Property

    Public ReadOnly Property GMax As Single
        Get
            Return _GMax
        End Get
    End Property

    Public ReadOnly Property G0 As Single
        Get
            Return _G0
        End Get
    End Property

    Public ReadOnly Property RapportoSmorzamento As Single
        Get
            Return _RapportoSmorzamento
        End Get
    End Property

    Public ReadOnly Property OndeDiTaglioVS As Single
        Get
            Return _OndeDiTaglioVS
        End Get
    End Property

    Public ReadOnly Property OndeDiCompressioneVP As Single
        Get
            Return _OndeDiCompressioneVP
        End Get
    End Property

    Public ReadOnly Property DynamicProperties As String
        Get
            Return _DynamicProperties
        End Get
    End Property

    Public ReadOnly Property CoesioneNonDrenata As Single
        Get
            Return _CoesioneNonDrenata
        End Get
    End Property

    Public ReadOnly Property Coesione As Single
        Get
            Return _Coesione
        End Get
    End Property

    Public ReadOnly Property AngoloAttrito As Single
        Get
            Return _AngoloAttrito
        End Get
    End Property

    Public ReadOnly Property AngoloDilatanza As Single
        Get
            Return _AngoloDilatanza
        End Get
    End Property

    ''' <summary>
    ''' The only settable member, so the failure criterion can be switched on an existing material.
    ''' </summary>
    Public Property CriterioRottura As CriteriDiRottura
    ''' <summary>
    ''' Separate X and Y values allow a different permeability in each direction.
    ''' </summary>
    Private _PermeabilityX As Single
    Public ReadOnly Property PermeabilityX As Single
        Get
            Return _PermeabilityX
        End Get
    End Property

    Private _PermeabilityY As Single
    Public ReadOnly Property PermeabilityY As Single
        Get
            Return _PermeabilityY
        End Get
    End Property

    ''' <summary>
    ''' Arguments are positional and most are Single, so a swapped pair still compiles. Keep every
    ''' call site in this exact order.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal color As Color, ByVal elasticityModulus As Single, ByVal poissonRatio As Single, ByVal thickness As Single, pesoUnitVolume As Single, coeffSpintaRiposo As Single, ByVal rayleighMass As Single, ByVal rayleighStiffness As Single, ByVal gMax As Single, g0 As Single, ByVal dampingRatio As Single, ByVal shearVelocityVS As Single, ByVal compressionVelocitiVP As Single, ByVal dynamicProperties As String, coesioneNonDrenata As Single, coesione As Single, angoloAttrito As Single, angoloDilatanza As Single, criterioRottura As CriteriDiRottura, ByVal permeabilityX As Single, ByVal permeabilityY As Single)
        _Name = name
        _Colore = color
        _ModuloElastico = elasticityModulus
        _CoeffPoisson = poissonRatio
        _Spessore = thickness
        _PesoUnitVolume = pesoUnitVolume
        _CoeffSpintaRiposo = coeffSpintaRiposo
        _RayleighMass = rayleighMass
        _RigidezzaRayleigh = rayleighStiffness
        _GMax = gMax
        _G0 = g0
        _RapportoSmorzamento = dampingRatio
        _OndeDiTaglioVS = shearVelocityVS
        _OndeDiCompressioneVP = compressionVelocitiVP
        _DynamicProperties = dynamicProperties
        _CoesioneNonDrenata = coesioneNonDrenata
        _Coesione = coesione
        _AngoloAttrito = angoloAttrito
        _AngoloDilatanza = angoloDilatanza
        Me.CriterioRottura = criterioRottura
        _PermeabilityX = permeabilityX
        _PermeabilityY = permeabilityY
    End Sub

    ''' <summary>
    ''' The declared order fixes the underlying integers, from EquivalentElastic = 0 to
    ''' Drucker_Prager = 4. Inserting a member shifts all the later ones.
    ''' </summary>
    Public Enum CriteriDiRottura
        EquivalentElastic
        Elastic
        Mohr_Coulomb
        Von_Misses
        Drucker_Prager
    End Enum

End Class
