''' <summary>
''' Sorts a range of one Double array by quicksort while repeating every swap in two companion
''' arrays, so entries that share an index stay together. Errors are reported in a message box
''' rather than raised.
''' </summary>
Module ExModUtility

    ''' <summary>
    ''' Verso above zero sorts LOW to High ascending, and below zero (the default) sorts descending.
    ''' Zero returns at once. ValTab1 and ValTab2 need the same index range as ValTab.
    ''' </summary>
    Public Sub QuickSort3V(ByRef ValTab() As Double, ByRef ValTab1() As Double, ByRef ValTab2() As Double, ByVal LOW As Integer, ByVal High As Integer, Optional Verso As Integer = -1)
        Dim step1 As Integer, step2 As Integer, Middle As Integer
        Dim PVChar As Double
        Dim SupVal As Double

        On Error GoTo QuickSort3VErr

        '------------------------------------------------------
        'Ordina la tabella in modo crescente
        'se verso = 1 crescente
        'se verso = -1 decrescente
        '------------------------------------------------------

        If Verso = 0 Then Exit Sub
        If LOW >= High Then Exit Sub

        '--- faccio in modo che non ci siano solo 2 elementi
        If High - LOW = 1 Then
            ' A two-element range is settled by one compare-and-swap, with no pivot.
            If (Verso > 0 And ValTab(LOW) > ValTab(High)) Or (Verso < 0 And ValTab(LOW) < ValTab(High)) Then
                PVChar = ValTab(LOW)
                ValTab(LOW) = ValTab(High)
                ValTab(High) = PVChar

                PVChar = ValTab1(LOW)
                ValTab1(LOW) = ValTab1(High)
                ValTab1(High) = PVChar

                PVChar = ValTab2(LOW)
                ValTab2(LOW) = ValTab2(High)
                ValTab2(High) = PVChar
            End If

            Exit Sub
        End If

        '--------------------------------------
        Middle = (High + LOW) / 2

        ' Middle rounds to even, so LOW 0 and High 5 give 2, while High 7 gives 4. Its value moves
        ' to High and becomes SupVal, the pivot.
        PVChar = ValTab(High)
        ValTab(High) = ValTab(Middle)
        ValTab(Middle) = PVChar

        SupVal = ValTab(High)
        PVChar = ValTab1(High)
        ValTab1(High) = ValTab1(Middle)
        ValTab1(Middle) = PVChar

        PVChar = ValTab2(High)
        ValTab2(High) = ValTab2(Middle)
        ValTab2(Middle) = PVChar

        Do
            ' Each pass rescans from both ends of the range.
            step1 = LOW
            step2 = High

            '----------FASE AVANTI
            Do While (Verso > 0 And step1 < step2 And ValTab(step1) <= SupVal) Or (Verso < 0 And step1 < step2 And ValTab(step1) >= SupVal)
                step1 = step1 + 1
            Loop

            '----------FASE INDIETRO
            Do While (Verso > 0 And step2 > step1 And ValTab(step2) >= SupVal) Or (Verso < 0 And step2 > step1 And ValTab(step2) <= SupVal)
                step2 = step2 - 1
            Loop

            ' If the scans have not met, step1 and step2 hold values on the wrong side of the
            ' pivot, and these are exchanged in all three arrays.
            If step1 < step2 Then
                PVChar = ValTab(step1)
                ValTab(step1) = ValTab(step2)
                ValTab(step2) = PVChar

                PVChar = ValTab1(step1)
                ValTab1(step1) = ValTab1(step2)
                ValTab1(step2) = PVChar

                PVChar = ValTab2(step1)
                ValTab2(step1) = ValTab2(step2)
                ValTab2(step2) = PVChar
            End If
        Loop While step1 < step2
        ' The pivot kept at High moves to step1, where the scans met.
        PVChar = ValTab(step1)
        ValTab(step1) = ValTab(High)
        ValTab(High) = PVChar

        PVChar = ValTab1(step1)
        ValTab1(step1) = ValTab1(High)
        ValTab1(High) = PVChar

        PVChar = ValTab2(step1)
        ValTab2(step1) = ValTab2(High)
        ValTab2(High) = PVChar

        ' The shorter side is sorted first, and the pivot index is left out of both calls.
        If (step1 - LOW) < (High - step1) Then
            Call QuickSort3V(ValTab, ValTab1, ValTab2, LOW, step1 - 1, Verso)
            Call QuickSort3V(ValTab, ValTab1, ValTab2, step1 + 1, High, Verso)
        Else
            Call QuickSort3V(ValTab, ValTab1, ValTab2, step1 + 1, High, Verso)
            Call QuickSort3V(ValTab, ValTab1, ValTab2, LOW, step1 - 1, Verso)
        End If


        Exit Sub
' The handler shows the error number and description and returns without raising, so the range may
' be left partly sorted.
QuickSort3VErr:
        If Err.Number <> 0 Then MsgBox(Lr(52510, df.sf(63470)) + df.sf(63390) & Str(Err.Number) & df.sf(63384) & Err.Description, vbCritical + vbOKOnly, df.sf(63365))
    End Sub

End Module
