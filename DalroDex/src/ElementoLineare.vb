Imports DaltaBex
''' <summary>
''' Rappresenta una linea che unisce due nodi tramite un beam.
''' </summary>
Public Class ElementoLineare
    Implements IConFaseSingola

    ''' <summary>
    ''' Node ids, material and type are fixed at construction. Only IDStage is writable, through
    ''' IConFaseSingola.
    ''' </summary>
    Private _IdNodeA As Integer

    Private _IdNodeB As Integer

    Private _IdMaterial As Integer

    Private _IDStage As Integer

    Private _Tipo As Tipi

    Public ReadOnly Property IdNodeA As Integer
        Get
            Return _IdNodeA
        End Get
    End Property

    Public ReadOnly Property IdNodeB As Integer
        Get
            Return _IdNodeB
        End Get
    End Property

    Public ReadOnly Property IdMaterial As Integer
        Get
            Return _IdMaterial
        End Get
    End Property

    Public Property IDStage As Integer Implements IConFaseSingola.IDStage
        Get
            Return _IDStage
        End Get
        Set(value As Integer)
            _IDStage = value
        End Set
    End Property

    Public ReadOnly Property Tipo As Tipi
        Get
            Return _Tipo
        End Get
    End Property

    Public Sub New(ByVal idNodeA As Integer, ByVal idNodeB As Integer, ByVal idMaterial As Integer, ByVal iDStage As Integer, ByVal tipo As Tipi)
        _IdNodeA = idNodeA
        _IdNodeB = idNodeB
        _IdMaterial = idMaterial
        Me.IDStage = iDStage
        _Tipo = tipo
    End Sub

    ''' <summary>
    ''' Rappresenta i tipi di elementi lineare che possono essere utilizzate.
    ''' </summary>
    Public Enum Tipi
        ''' <summary>
        ''' Un elemento che segue la teoria di Timoshenko è in grado di prendere in considerazione l'effetto del taglio.
        ''' Pertanto questo deve avere spessore.
        ''' </summary>
        Timoshenko
        ''' <summary>
        ''' The declared order fixes the underlying values: Timoshenko is 0 and Bernoulli is 1.
        ''' </summary>
        Bernoulli
    End Enum
End Class
