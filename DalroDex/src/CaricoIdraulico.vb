''' <summary>
''' Holds a constant reduction value for node NodeID, with its start and end phase exposed through
''' IConFaseDoppia.
''' </summary>
Public Class CaricoIdraulico
    Implements IConFaseDoppia

    Public Property NodeID As Integer
    Public Property RiduzioneCaricoCostante As Single
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine

    ''' <summary>
    ''' The empty constructor lets the properties be filled in afterwards, since all of them are
    ''' writable.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(nodeId As Integer, riduzioneCaricoCostante As Single, faseInizio As Integer, faseFine As Integer)
        Me.NodeID = nodeId
        Me.RiduzioneCaricoCostante = riduzioneCaricoCostante
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub
End Class
