''' <summary>
''' Holds a dynamic load on one node, with X and Y amplitudes fixed at construction and a start and
''' end phase exposed through IConFaseDoppia that stay writable.
''' </summary>
Public Class CaricoDinamico
    Implements IConFaseDoppia

    Public ReadOnly Property NodeId As Integer
    Public ReadOnly Property AmplitudeX As Single
    Public ReadOnly Property AmplitudeY As Single
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine

    Public Sub New(nodeId As Integer, x As Single, y As Single, faseInizio As Integer, faseFine As Integer)
        _NodeId = nodeId
        _AmplitudeX = x
        _AmplitudeY = y
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub

End Class
