''' <summary>
''' Holds a load on one node, with X and Y components fixed at construction and a start and end
''' phase exposed through IConFaseDoppia that remain writable.
''' </summary>
Public Class CaricoNodale
    Implements IConFaseDoppia

    Public ReadOnly Property NodeId As Integer
    Public ReadOnly Property X As Single
    Public ReadOnly Property Y As Single
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine

    Public Sub New(nodeId As Integer, x As Single, y As Single, faseInizio As Integer, faseFine As Integer)
        _NodeId = nodeId
        _X = x
        _Y = y
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub

End Class
