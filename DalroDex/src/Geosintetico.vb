Imports DaltaBex
Public Class Geosintetico
    Implements IConFaseSingola

    ''' <summary>
    ''' All members are writable. The constructor's behaviour argument is stored in Comportamento.
    ''' </summary>
    Public Property IdNodeA As Integer
    Public Property IdNodeB As Integer
    Public Property IdMaterial As Integer

    ''' <summary>
    ''' Because this property implements IConFaseSingola.IDStage, reading or writing it through the
    ''' interface or through the class touches the same value.
    ''' </summary>
    Public Property IDStage As Integer Implements IConFaseSingola.IDStage

    Public Property Comportamento As Module_CommonEnums.Comportamenti

    ''' <summary>
    ''' Arguments are assigned in order with no reordering, so swapping idNodeA and idNodeB swaps
    ''' the two ends.
    ''' </summary>
    Public Sub New(idNodeA As Integer, idNodeB As Integer, idMaterial As Integer, iDStage As Integer, behaviour As Module_CommonEnums.Comportamenti)
        Me.IdNodeA = idNodeA
        Me.IdNodeB = idNodeB
        Me.IdMaterial = idMaterial
        Me.IDStage = iDStage

        Me.Comportamento = behaviour
    End Sub

End Class
