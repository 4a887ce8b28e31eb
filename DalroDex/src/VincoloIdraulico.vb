''' <summary>
''' Binds a node to a constraint type, Fisso or Variabile, with a value and the phase range it
''' applies in. The parameterless constructor leaves NodeID 0, Tipologia Fisso and Valore 0. These
''' are read-only, so only the phases can be set later.
''' </summary>
Public Class VincoloIdraulico
    Implements IConFaseDoppia

    Public ReadOnly Property NodeID As Integer
    Public ReadOnly Property Tipologia As Tipologie
    Public ReadOnly Property Valore As Single

    Public Property FaseInizio As Integer Implements IConFaseDoppia.FaseInizio
    Public Property FaseFine As Integer Implements IConFaseDoppia.FaseFine

    Public Enum Tipologie
        Fisso

        Variabile

    End Enum

    Public Sub New()
    End Sub
    Public Sub New(nodeID As Integer, tipologia As Tipologie, valore As Single, faseInizio As Integer, faseFine As Integer)
        Me._NodeID = nodeID
        Me._Tipologia = tipologia
        Me._Valore = valore
        Me.FaseInizio = faseInizio
        Me.FaseFine = faseFine
    End Sub

End Class
