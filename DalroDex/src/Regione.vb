''' <summary>
''' Records a region as point identifiers, a material identifier and a hole flag, all fixed at
''' construction. The array is kept as passed.
''' </summary>
Public Class Regione

    Public ReadOnly Property IDPoints() As Integer()
    Public ReadOnly Property IDMaterial() As Integer
    Public ReadOnly Property IsHole As Boolean

    Public Sub New(idPoints As Integer(), idMaterial As Integer, isHole As Boolean)
        Me._IDPoints = idPoints
        Me._IDMaterial = idMaterial
        Me._IsHole = isHole
    End Sub

End Class
