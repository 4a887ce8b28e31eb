Imports DaltaBex
''' <summary>
''' Section and material data for beam elements. Every member is read-only and set only by the
''' constructor.
''' </summary>
Public Class MaterialeBeam
    ''' <summary>
    ''' The name is stored exactly as passed, with no check for Nothing, empty or duplicate names
    ''' across materials.
    ''' </summary>
    Private _Name As String
    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property
    ''' <summary>
    ''' Color is a structure, so the constructor keeps its own copy of the value the caller passed.
    ''' </summary>
    Private _Colore As Color
    Public ReadOnly Property Colore As Color
        Get
            Return _Colore
        End Get
    End Property
    ''' <summary>
    ''' None of the Single fields is range-checked, so zero or negative values are kept as given and
    ''' reach whatever reads them.
    ''' </summary>
    Private _ModuloElastico As Single

    Public ReadOnly Property ModuloElastico As Single
        Get
            Return _ModuloElastico
        End Get
    End Property

    Private _Area As Single
    Public ReadOnly Property Area As Single
        Get
            Return _Area
        End Get
    End Property
    Private _MomentoInerzia As Single
    Public ReadOnly Property MomentoInerzia As Single
        Get
            Return _MomentoInerzia
        End Get
    End Property
    Private _ModuloDiTaglio As Single
    Public ReadOnly Property ModuloDiTaglio As Single
        Get
            Return _ModuloDiTaglio
        End Get
    End Property
    ''' <summary>
    ''' Kept apart from Area, and the class derives neither one from the other.
    ''' </summary>
    Private _AreaDiTaglio As Single
    Public ReadOnly Property AreaDiTaglio As Single
        Get
            Return _AreaDiTaglio
        End Get
    End Property
    Private _PesoUnitVolume As Single
    Public ReadOnly Property PesoUnitVolume As Single
        Get
            Return _PesoUnitVolume
        End Get
    End Property

    Private _ResistenzaSnervamento As Single

    Public ReadOnly Property ResistenzaSnervamento As Single
        Get
            Return _ResistenzaSnervamento
        End Get
    End Property

    ''' <summary>
    ''' AlphaReynolds and BetaReynolds are stored independently, and no relation between them is
    ''' enforced here.
    ''' </summary>
    Private _AlphaReynolds As Single
    Public ReadOnly Property AlphaReynolds As Single
        Get
            Return _AlphaReynolds
        End Get
    End Property
    Private _BetaReynolds As Single
    Public ReadOnly Property BetaReynolds As Single
        Get
            Return _BetaReynolds
        End Get
    End Property

    ''' <summary>
    ''' Eleven positional arguments, nine of them Single. Keep the order: name, colore,
    ''' moduloElastico, area, momentoInerzia, moduloDiTaglio, areaDiTaglio, pesoUnitVolume,
    ''' resistenzaSnervamento, alphaReynolds, betaReynolds.
    ''' </summary>
    Public Sub New(name As String, colore As Color, moduloElastico As Single, area As Single, momentoInerzia As Single, moduloDiTaglio As Single, areaDiTaglio As Single, pesoUnitVolume As Single, resistenzaSnervamento As Single, alphaReynolds As Single, betaReynolds As Single)
        ' Each argument goes one to one to the field of the same name. Nine parameters share the
        ' Single type, so a call with two of them swapped still compiles and stores the wrong
        ' values.
        _Name = name
        _Colore = colore
        _ModuloElastico = moduloElastico
        _Area = area
        _MomentoInerzia = momentoInerzia
        _ModuloDiTaglio = moduloDiTaglio
        _AreaDiTaglio = areaDiTaglio
        _PesoUnitVolume = pesoUnitVolume
        _ResistenzaSnervamento = resistenzaSnervamento
        _AlphaReynolds = alphaReynolds
        ' ModuloDiTaglio is likewise not computed from ModuloElastico, and each value comes only
        ' from its own argument.
        _BetaReynolds = betaReynolds
    End Sub

End Class
