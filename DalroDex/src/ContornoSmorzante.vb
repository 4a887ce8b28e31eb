Imports DaltaBex
''' <summary>
''' Damping boundary at one mesh node. Each axis gets its own Load or Free choice, and the boundary
''' is active over the stage window FaseInizio to FaseFine.
''' </summary>
Public Class ContornoSmorzante
    Implements IConFaseDoppia
    Implements IConTributaryLength
    Private _NodeId As Integer

    Public Enum Normali
        Verticale
        Orizzontale
    End Enum
    ''' <summary>
    ''' I possibili tipi di contorno smorzante
    ''' </summary>
    Public Enum TipiContorno
        ''' <summary>
        ''' Viene applicato un carico
        ''' </summary>
        Load
        ''' <summary>
        ''' Viene lasciato un movimento libero
        ''' </summary>
        Free
    End Enum
    ''' <summary>
    ''' Direzione X del primo contorno
    ''' </summary>
    Private _DirezioneX As ContornoSmorzante.TipiContorno
    ''' <summary>
    ''' Direzione Y del secondo contorno
    ''' </summary>
    Private _DirezioneY As ContornoSmorzante.TipiContorno
    Private _Normale As ContornoSmorzante.Normali
    Public ReadOnly Property NodeId As Integer
        Get
            Return _NodeId
        End Get
    End Property
    Public ReadOnly Property DirezioneX As TipiContorno
        Get
            Return _DirezioneX
        End Get
    End Property
    Public ReadOnly Property DirezioneY As TipiContorno
        Get
            Return _DirezioneY
        End Get
    End Property
    Public ReadOnly Property Normale As Normali
        Get
            Return _Normale
        End Get
    End Property


    Private _FaseInizio As Integer
    Private _FaseFine As Integer
    ''' <summary>
    ''' The constructor does not set this, so it stays 0 until assigned through IConTributaryLength.
    ''' </summary>
    Private _TributaryLength As Single
    ''' <summary>
    ''' Seleccione the first phase where the point load will work.
    ''' </summary>
    ''' <returns></returns>
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
        Get
            Return _FaseInizio
        End Get
        Set
            _FaseInizio = Value
        End Set
    End Property
    ''' <summary>
    ''' Select last phase where the point load will work.
    ''' </summary>
    ''' <returns></returns>
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine
        Get
            Return _FaseFine
        End Get
        Set
            _FaseFine = Value
        End Set
    End Property

    Public Property TributaryLength As Single Implements IConTributaryLength.TributaryLength
        Get
            Return _TributaryLength
        End Get
        Set(value As Single)
            _TributaryLength = value
        End Set
    End Property

    ''' <summary>
    ''' Node, axis types and normal are fixed here and then exposed read-only. Only the stage window
    ''' and TributaryLength can change later.
    ''' </summary>
    Public Sub New(ByVal nodeId As Integer, ByVal direzioneX As TipiContorno, ByVal direzioneY As TipiContorno, ByVal normale As Normali, ByVal faseInizio As Integer, faseFine As Integer)
        Me._NodeId = nodeId
        Me._DirezioneX = direzioneX
        Me._DirezioneY = direzioneY
        Me._Normale = normale
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub
End Class
