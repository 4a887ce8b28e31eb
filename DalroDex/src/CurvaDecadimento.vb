''' <summary>
''' Stores a named curve as three parallel lists, where index i of each list belongs to the same
''' point; AddValue appends points and CheckValidity checks that the lists line up and hold data.
''' </summary>
Public Class CurvaDecadimento
    Property Name As String
    Property Dynamic_EffectiveShearStrain As List(Of Double)
    Property G_su_Gmax As List(Of Double)
    Property Dynamic_DampingRatio As List(Of Double)
    Sub New(curveName As String)
        Name = curveName
        Dynamic_EffectiveShearStrain = New List(Of Double)
        G_su_Gmax = New List(Of Double)
        Dynamic_DampingRatio = New List(Of Double)
    End Sub
    Sub AddValue(shearStrain As Double, g_su_Gmax1 As Double, dampingRatio As Double)
        ' Points with zero or negative strain, or a strain already stored, are silently dropped,
        ' so adding 0.01 twice keeps only the first pair of ratios.
        If shearStrain > 0 AndAlso Not Dynamic_EffectiveShearStrain.Contains(shearStrain) Then
            Dynamic_EffectiveShearStrain.Add(shearStrain)
            G_su_Gmax.Add(g_su_Gmax1)
            Dynamic_DampingRatio.Add(dampingRatio)
        End If
    End Sub
    Friend Function CheckValidity() As Boolean
        ' The lists are public settable properties, so their lengths can drift apart outside
        ' AddValue.
        If Dynamic_EffectiveShearStrain.Count <> G_su_Gmax.Count OrElse G_su_Gmax.Count <> Dynamic_DampingRatio.Count Then
            Return False
        End If

        If Dynamic_EffectiveShearStrain.Count = 0 Then Return False

        Return True
    End Function
End Class
