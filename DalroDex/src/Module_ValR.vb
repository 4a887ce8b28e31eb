Friend Module Module_ValR
    'ETRUSCAN 3.4.8 utilizzo ValR per correggere bug del "."
    Public Function ValR(ByVal Number As String) As Double
        ' Val reads only "." as a decimal point, whatever the culture, so commas are turned into
        ' points first: "1,5" gives 1.5. Val stops at the second point, so "1.234,5" gives 1.234.
        ' A flag written as "True" (the project file) reads as 1.
        If Number = "True" Then Return 1
        Return Val(Replace(Number, ",", "."))
    End Function
    Public Function ValR(ByVal Number As Double) As Double
        Return Number
    End Function
    Public Function ValR(ByVal Number As Short) As Double
        Return Number
    End Function
    Public Function ValR(ByVal Number As Integer) As Double
        Return Number
    End Function
    Public Function ValR(ByVal Number As Long) As Double
        Return Number
    End Function
    Public Function ValR(ByVal Number As Single) As Double
        Return Number
    End Function
    'ETRUSCAN 3.5.1 permetto anche le implicit e dovute modifiche.
    Public Function ValR(ByVal Number As Object) As Double
        If TypeOf Number Is String Then
            Return ValR(CStr(Number))
        ElseIf TypeOf Number Is Double Then
            Return CType(Number, Double)
        ElseIf TypeOf Number Is Byte OrElse TypeOf Number Is SByte OrElse TypeOf Number Is Short OrElse TypeOf Number Is UShort OrElse TypeOf Number Is Integer OrElse TypeOf Number Is UInteger OrElse TypeOf Number Is Long OrElse TypeOf Number Is ULong OrElse TypeOf Number Is Single OrElse TypeOf Number Is Decimal Then
            Return CType(Number, Double)
        Else
            Return 0
        End If
    End Function
End Module
