''' <summary>
''' Connects a point on element IDElementA with a point on element IDElementB, carrying a material
''' id, a Modelli choice of FullyBounded or Anchored, and a Comportamenti value. It belongs to a
''' single stage through IConFaseSingola, unlike the load classes, which have a start and end phase.
''' </summary>
Public Class Chiodo
    Implements IConFaseSingola

    Public Enum Modelli
        FullyBounded
        Anchored
    End Enum

    Public ReadOnly Property IDElementA As Integer
    Public ReadOnly Property PointA As PointF
    Public ReadOnly Property IDElementB As Integer
    Public ReadOnly Property PointB As PointF
    Public ReadOnly Property IdMaterial As Integer
    Public ReadOnly Property Modello As Modelli
    Public ReadOnly Property Comportamento As Comportamenti

    ''' <summary>
    ''' The single stage is exposed through IConFaseSingola.IDStage.
    ''' </summary>
    Public Property IDStage As Integer Implements IConFaseSingola.IDStage

    ''' <summary>
    ''' Only IDStage can change after construction; every other value is read-only.
    ''' </summary>
    Public Sub New(iDElementA As Integer, pointA As PointF, iDElementB As Integer, pointB As PointF, idMaterial As Integer, modello As Modelli, comportamento As Comportamenti, stage As Integer)
        _IDElementA = iDElementA
        _PointA = pointA
        _IDElementB = iDElementB
        _PointB = pointB
        _IdMaterial = idMaterial
        _Modello = modello
        _Comportamento = comportamento
        Me.IDStage = stage
    End Sub

End Class
