''' <summary>
''' Converts strings and numeric values to Double. ParseDouble accepts a comma as the decimal
''' separator, the typed helpers simply widen their argument, and ObjectToDouble picks a path from
''' the runtime type of a boxed value.
''' </summary>
Module NumericConverter
    ' Convert values into a Double.
    Public Function ParseDouble(ByVal value As String) As Double
        ' Swapping the comma for a period lets Val read "3,5" as 3.5. Val reads leading numeric
        ' characters, stops at the first one it cannot parse, and gives 0 when there are none.
        Return Val(Replace(value, ",", "."))
    End Function
    Public Function DoubleToDouble(ByVal value As Double) As Double
        Return value
    End Function
    Public Function ShortToDouble(ByVal value As Short) As Double
        Return value
    End Function
    Public Function IntToDouble(ByVal value As Integer) As Double
        Return value
    End Function

    Public Function LongToDouble(ByVal value As Long) As Double
        Return value
    End Function

    Public Function FloatToDouble(ByVal value As Single) As Double
        Return value
    End Function


    ''' <summary>
    ''' Strings go through ParseDouble and numeric primitives through CDbl, while Nothing, Boolean,
    ''' Char, Date and other types return 0.0.
    ''' </summary>
    Public Function ObjectToDouble(ByVal value As Object) As Double
        If TypeOf value Is String Then
            ' Parse the value as a string.
            Return ParseDouble(CStr(value))
        ElseIf TypeOf value Is Double Then
            ' Return the value as a double.
            Return CDbl(value)
        ElseIf TypeOf value Is Byte OrElse
           TypeOf value Is SByte OrElse
           TypeOf value Is Int16 OrElse
           TypeOf value Is UInt16 OrElse
           TypeOf value Is Int32 OrElse
           TypeOf value Is UInt32 OrElse
           TypeOf value Is Int64 OrElse
           TypeOf value Is UInt64 OrElse
           TypeOf value Is Single OrElse
           TypeOf value Is [Decimal] Then
            ' Return the value as a double.
            Return CDbl(value)
        Else
            ' Return zero.
            Return 0.0
        End If
    End Function

End Module
