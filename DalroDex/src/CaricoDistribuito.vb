''' <summary>
''' Describes a load on element Elemento, with value qA at NodeA and qB at NodeB, active from
''' FaseInizio to FaseFine through IConFaseDoppia.
''' </summary>
Public Class CaricoDistribuito
    Implements IConFaseDoppia

    Public Property Elemento As Integer
    Public Property NodeA As Integer
    Public Property qA As Single
    Public Property NodeB As Integer
    Public Property qB As Single
    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine

    ''' <summary>
    ''' The empty constructor lets the properties be set one by one afterwards, since all of them
    ''' are writable.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(elemento As Integer, nodeA As Integer, qA As Single, nodeB As Integer, qB As Single, faseInizio As Integer, faseFine As Integer)
        Me.Elemento = elemento
        Me.NodeA = nodeA
        Me.qA = qA
        Me.NodeB = nodeB
        Me.qB = qB
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub
End Class
