''' <summary>
''' Stores a ground-acceleration record resampled onto a uniform time grid. Each constructor
''' validates its input, settles the step Passo and passes times and accelerations to GeneraDati.
''' GeneraDati fills AccelerogramTime and GroundAcceleration as two arrays of equal length and
''' records the peak absolute value with its time. Filtra later removes small samples from both
''' arrays together, and NumeroRecords reports how many remain.
''' </summary>
Public Class Accelerogramma
    Public Nome As String
    Public Passo As Single
    Public AccelerogramTime() As Single
    Public GroundAcceleration() As Single
    Public GroundAcceleration_PGA As Single
    Public PGA_Time As Single

    Public Sub New()
    End Sub
    Public Sub New(nome As String, tempi As Single(), accelerazioni As Single(), passo As Single)
        ' Times and accelerations must both be present, hold at least two samples and have the
        ' same length; otherwise an ArgumentException with a message from df.sf is thrown.
        If tempi Is Nothing OrElse accelerazioni Is Nothing OrElse tempi.Count < 2 OrElse UBound(tempi) <> UBound(accelerazioni) Then
            Throw New ArgumentException(df.sf(23481))
        End If
        Me.Nome = nome
        ' A non-positive step is replaced by the gap between the first two times, e.g. times 0,
        ' 0.02, 0.04 give a step of 0.02.
        If passo <= 0 Then passo = Math.Abs(tempi(1) - tempi(0))
        Me.Passo = passo
        GeneraDati(tempi, accelerazioni, passo)
    End Sub
    Public Sub New(nome As String, tempi As Single(), accelerazioni As Single())
        Me.New(nome, tempi, accelerazioni, 0)
    End Sub
    Public Sub New(nome As String, accelerazioni As Single(), passo As Single)
        If accelerazioni Is Nothing OrElse accelerazioni.Count < 2 OrElse passo <= 0 Then
            Throw New ArgumentException(df.sf(22561))
        End If

        ' genera l’asse tempi
        Dim tempi(UBound(accelerazioni)) As Single
        For i = 0 To UBound(tempi)
            ' Multiplying in Decimal ties each time to the step without accumulated rounding, e.g.
            ' step 0.01 at i = 3 gives 0.03.
            tempi(i) = CSng(CDec(i) * CDec(passo))
        Next
        Me.Nome = nome
        Me.Passo = passo
        GeneraDati(tempi, accelerazioni, passo)
    End Sub

    Private Sub GeneraDati(T As Single(), acc As Single(), PasIntegrare As Single)
        'creazione dell'accelerogramma
        GroundAcceleration_PGA = 0
        Dim Num_sottopassi As Integer
        Dim Acc_time As Single
        Dim acc_Fase_time As Single
        ' The grid size is the span divided by the step, rounded by CInt, and the times must be
        ' ascending; e.g. times 0, 0.5, 1 with step 0.25 give four intervals and five samples.
        If PasIntegrare > 0 Then Num_sottopassi = CInt((T(UBound(T)) - T(0)) / PasIntegrare)
        ReDim GroundAcceleration(Num_sottopassi)
        ReDim AccelerogramTime(Num_sottopassi)
        Acc_time = T(0)
        AccelerogramTime(0) = Acc_time
        GroundAcceleration(0) = acc(0)
        For i = 1 To Num_sottopassi
            Acc_time = CSng(CDec(T(0)) + CDec(i) * CDec(PasIntegrare))
            ' Interpolates linearly between the input samples that bracket the grid time, e.g.
            ' 0.25 lies halfway between times 0 and 0.5, so the value is halfway between acc(0)
            ' and acc(1). A grid time past the last input time matches no j and keeps the previous
            ' value.
            For j = 1 To UBound(T)
                If Acc_time < T(j) Then
                    acc_Fase_time = acc(j - 1) + (Acc_time - T(j - 1)) / (T(j) - T(j - 1)) * (acc(j) - acc(j - 1))
                    Exit For
                ElseIf Acc_time = T(j) Then
                    acc_Fase_time = acc(j)
                    Exit For
                End If
            Next j
            GroundAcceleration(i) = acc_Fase_time
            AccelerogramTime(i) = Acc_time
            If Math.Abs(GroundAcceleration(i)) > GroundAcceleration_PGA Then
                GroundAcceleration_PGA = Math.Abs(GroundAcceleration(i))
                PGA_Time = Acc_time
            End If
        Next i
        ' 9.81 is standard gravity, so the peak becomes a multiple of g when the input is in m/s²;
        ' PGA_Time stays in time units.
        GroundAcceleration_PGA /= 9.81
    End Sub

    Friend Function NumeroRecords() As Integer
        Return AccelerogramTime.Count
    End Function

    ''' <summary>
    ''' Drops each sample whose absolute acceleration is below valore from both arrays, keeping
    ''' times and values paired; e.g. valore 0.1 on 0.05, -0.2, 0.08 keeps only -0.2. The peak
    ''' fields are not recomputed, and the remaining times need not be evenly spaced.
    ''' </summary>
    Friend Sub Filtra(valore As Single)
        Dim lista As New List(Of Integer)
        For i = 0 To GroundAcceleration.Count - 1
            If Math.Abs(GroundAcceleration(i)) < valore Then lista.Add(i)
        Next
        Dim listacc As New List(Of Single)
        Dim listaTim As New List(Of Single)
        For i = 0 To GroundAcceleration.Count - 1
            If Not lista.Contains(i) Then
                listacc.Add(GroundAcceleration(i))
                listaTim.Add(AccelerogramTime(i))
            End If
        Next
        GroundAcceleration = listacc.ToArray
        AccelerogramTime = listaTim.ToArray
    End Sub
End Class
