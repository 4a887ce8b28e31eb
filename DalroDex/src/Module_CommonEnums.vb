''' <summary>
''' Enumerations and interfaces shared by the model's data classes.
''' </summary>
Public Module Module_CommonEnums

    ''' <summary>Behaviour of nails and geosynthetics, stored in the project file as its integer.</summary>
    Public Enum Comportamenti
        Lineare
        Randomica
    End Enum

End Module

''' <summary>Objects active from FaseInizio to FaseFine (phase indices).</summary>
Public Interface IConFaseDoppia
    Property FaseInizio As Integer
    Property FaseFine As Integer
End Interface

''' <summary>Objects placed in one phase.</summary>
Public Interface IConFaseSingola
    Property IDStage As Integer
End Interface

''' <summary>Boundary objects weighted by the length of boundary each node stands for.</summary>
Public Interface IConTributaryLength
    Property TributaryLength As Single
End Interface
