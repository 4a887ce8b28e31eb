Imports DaltaBex
''' <summary>
''' Elastic spring support at one node, with separate stiffness along X and Y, active over the stage
''' window FaseInizio to FaseFine.
''' </summary>
Public Class MollaElastica
    Implements IConFaseDoppia

    Private _NodeId As Integer
    ''' <summary>
    ''' Rigidezza in direzione X
    ''' </summary>
    Private _RigidezzaX As Single
    ''' <summary>
    ''' Rigidezza in direzione Y
    ''' </summary>
    Private _RigidezzaY As Single
    Public ReadOnly Property NodeId As Integer
        Get
            Return _NodeId
        End Get
    End Property
    Public ReadOnly Property RigidezzaX As Single
        Get
            Return _RigidezzaX
        End Get
    End Property
    Public ReadOnly Property RigidezzaY As Single
        Get
            Return _RigidezzaY
        End Get
    End Property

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


    ''' <summary>
    ''' The direzioneX and direzioneY arguments are the stiffness values stored in RigidezzaX and
    ''' RigidezzaY.
    ''' </summary>
    Public Sub New(ByVal NodeId As Integer, ByVal direzioneX As Single, ByVal direzioneY As Single, ByVal faseInizio As Integer, faseFine As Integer)
        _NodeId = NodeId
        Me._RigidezzaX = direzioneX
        Me._RigidezzaY = direzioneY
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub
End Class
