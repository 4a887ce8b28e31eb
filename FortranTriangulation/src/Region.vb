''' <summary>
''' One region of the model as DalroDex hands it over: the 0-based ids of its boundary vertices (the
''' first may be repeated at the end), whether it is a hole, and its 0-based material.
''' </summary>
Public Class Region
    Public indexNodes As Integer()
    Public isHole As Boolean
    Public tipoMateriale As Integer

    Public Sub New(ByVal indexNodes As Integer(), ByVal isHole As Boolean, ByVal tipoMateriale As Integer)
        Me.indexNodes = indexNodes
        Me.isHole = isHole
        Me.tipoMateriale = tipoMateriale
    End Sub
End Class
