Imports DaltaBex
''' <summary>
''' Rappresenta un nodo fisso
''' </summary>
Public Class NodoFisso
    Implements IConFaseDoppia

    ''' <summary>
    ''' Each axis has its own flag, set independently at construction and read-only afterwards.
    ''' </summary>
    Private _NodeId As Integer
    ''' <summary>
    ''' Direzione X dello spostamento
    ''' </summary>
    Private _DirezioneX As Boolean
    ''' <summary>
    ''' Direzione Y dello spostamento
    ''' </summary>
    Private _direzioneY As Boolean
    Public ReadOnly Property NodeId As Integer
        Get
            Return _NodeId
        End Get
    End Property
    Public ReadOnly Property DirezioneX As Boolean
        Get
            Return _DirezioneX
        End Get
    End Property
    ''' <summary>
    ''' The name starts in lowercase, but Visual Basic names are case-insensitive, so DirezioneY
    ''' also resolves to this property.
    ''' </summary>
    Public ReadOnly Property direzioneY As Boolean
        Get
            Return _direzioneY
        End Get
    End Property

    ''' <summary>
    ''' Same stage window as the other IConFaseDoppia supports; both ends stay writable after
    ''' construction.
    ''' </summary>
    Private _FaseInizio As Integer
    Private _FaseFine As Integer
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


    Public Sub New(ByVal NodeId As Integer, ByVal direzioneX As Boolean, ByVal direzioneY As Boolean, ByVal faseInizio As Integer, faseFine As Integer)
        _NodeId = NodeId
        Me._DirezioneX = direzioneX
        Me._direzioneY = direzioneY
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub
End Class
