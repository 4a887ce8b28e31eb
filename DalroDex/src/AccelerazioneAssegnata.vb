''' <summary>
''' Holds one node's acceleration assignment. For each of the X and Y directions, a
''' TipiAccelerazione value chooses Load or Free. It also carries a start and end phase through
''' IConFaseDoppia and a tributary length through IConTributaryLength. The node and directions are
''' fixed at construction, while the phases and length stay writable.
''' </summary>
Public Class AccelerazioneAssegnata
    Implements IConFaseDoppia, IConTributaryLength

    Public Enum TipiAccelerazione
        Load
        Free
    End Enum

    Public ReadOnly Property NodeId As Integer
    Public ReadOnly Property DirezioneX As TipiAccelerazione
    Public ReadOnly Property DirezioneY As TipiAccelerazione
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine
    Public Property TributaryLength As Single Implements IConTributaryLength.TributaryLength

    Public Sub New(nodeId As Integer, direzioneX As TipiAccelerazione, direzioneY As TipiAccelerazione, faseInizio As Integer, faseFine As Integer)
        _NodeId = nodeId
        _DirezioneX = direzioneX
        _DirezioneY = direzioneY
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub
End Class
