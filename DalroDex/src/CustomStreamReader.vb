' Provides a StreamReader whose ReadLine throws when input ends instead of returning Nothing, so
' callers that expect a certain number of lines get an exception when the input runs out early.
' Every constructor forwards its arguments unchanged to the matching StreamReader constructor. The
' FileStreamOptions overloads are compiled only for NETCOREAPP targets, where that type exists.
Imports System.Text

Public Class CustomStreamReader
    Inherits IO.StreamReader

    Public Sub New(stream As IO.Stream)
        MyBase.New(stream)
    End Sub

    Public Sub New(path As String)
        MyBase.New(path)
    End Sub

    Public Sub New(stream As IO.Stream, detectEncodingFromByteOrderMarks As Boolean)
        MyBase.New(stream, detectEncodingFromByteOrderMarks)
    End Sub

    Public Sub New(stream As IO.Stream, encoding As Encoding)
        MyBase.New(stream, encoding)
    End Sub

    Public Sub New(path As String, detectEncodingFromByteOrderMarks As Boolean)
        MyBase.New(path, detectEncodingFromByteOrderMarks)
    End Sub

#If NETCOREAPP Then
    Public Sub New(path As String, options As IO.FileStreamOptions)
        MyBase.New(path, options)
    End Sub
#End If

    Public Sub New(path As String, encoding As Encoding)
        MyBase.New(path, encoding)
    End Sub

    Public Sub New(stream As IO.Stream, encoding As Encoding, detectEncodingFromByteOrderMarks As Boolean)
        MyBase.New(stream, encoding, detectEncodingFromByteOrderMarks)
    End Sub

    Public Sub New(path As String, encoding As Encoding, detectEncodingFromByteOrderMarks As Boolean)
        MyBase.New(path, encoding, detectEncodingFromByteOrderMarks)
    End Sub

    Public Sub New(stream As IO.Stream, encoding As Encoding, detectEncodingFromByteOrderMarks As Boolean, bufferSize As Integer)
        MyBase.New(stream, encoding, detectEncodingFromByteOrderMarks, bufferSize)
    End Sub

    Public Sub New(path As String, encoding As Encoding, detectEncodingFromByteOrderMarks As Boolean, bufferSize As Integer)
        MyBase.New(path, encoding, detectEncodingFromByteOrderMarks, bufferSize)
    End Sub

#If NETCOREAPP Then
    Public Sub New(path As String, encoding As Encoding, detectEncodingFromByteOrderMarks As Boolean, options As IO.FileStreamOptions)
        MyBase.New(path, encoding, detectEncodingFromByteOrderMarks, options)
    End Sub
#End If

    ''' <summary>
    ''' A call with only a stream binds to the one-parameter constructor, because Visual Basic
    ''' prefers overloads that need no omitted optional arguments.
    ''' </summary>
    Public Sub New(stream As IO.Stream, Optional encoding As Encoding = Nothing, Optional detectEncodingFromByteOrderMarks As Boolean = True, Optional bufferSize As Integer = -1, Optional leaveOpen As Boolean = False)
        MyBase.New(stream, encoding, detectEncodingFromByteOrderMarks, bufferSize, leaveOpen)
    End Sub

    ''' <summary>
    ''' A loop that stops when ReadLine returns Nothing never sees that value here and must catch
    ''' EndOfStreamException instead. Other reading methods, such as ReadToEnd and Peek, keep the
    ''' base behaviour.
    ''' </summary>
    Public Overrides Function ReadLine() As String
        Dim line = MyBase.ReadLine()
        If line Is Nothing Then
            Throw New IO.EndOfStreamException(df.sf(23305))
        End If
        Return line
    End Function

End Class
