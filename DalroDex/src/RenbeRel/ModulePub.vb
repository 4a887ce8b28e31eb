Imports DalroDex
Imports System.Drawing.Printing
Imports Microsoft.Win32

Namespace Global.RenbeRel
Module ModulePub
    ''' <summary>
    ''' One entry of the loaded text table: ID is the numeric key taken from the first field, and
    ''' Value is the text for the chosen language.
    ''' </summary>
    Structure ResCore
        Dim ID As Integer
        Dim Value As String
        Dim Value1 As String
    End Structure

    ''' <summary>
    ''' Text table that Lr searches. Res is filled from index 1 to Count, so element 0 stays empty
    ''' and Count equals the number of loaded entries.
    ''' </summary>
    Structure ResourceType
        Dim Lenguage As String
        Dim Res() As ResCore
        Dim Count As Integer

    End Structure

    ''' <summary>
    ''' Shared table written by LoadResourcesFromFile or LoadResourcesFromDictionary and read by Lr.
    ''' Each load overwrites Count and the entries from index 1 upward.
    ''' </summary>
    Public ResFile As ResourceType

    ''' <summary>
    ''' Raw entries of the built-in table, rebuilt on every call to LoadResourcesFromDictionary.
    ''' Each entry is split into an ID field and per-language fields.
    ''' </summary>
    Public LngDictionary As List(Of String)

    ''' <summary>
    ''' Standard WinINet values. Preconfigured access uses the system proxy settings. RELOAD fetches
    ''' from the server instead of the cache, KEEP_CONNECTION asks for a persistent connection, and
    ''' NO_CACHE_WRITE keeps the response out of the cache.
    ''' </summary>
    Public Const INTERNET_OPEN_TYPE_PRECONFIG As Short = 0 ' use registry configuration
    Public Const INTERNET_FLAG_RELOAD = &H80000000
    Public Const INTERNET_FLAG_KEEP_CONNECTION = &H400000
    Public Const INTERNET_FLAG_NO_CACHE_WRITE = &H4000000

    ''' <summary>
    ''' ANSI WinINet entry points with handles passed as Int32. Each handle from InternetOpen or
    ''' InternetOpenUrl must be released with InternetCloseHandle.
    ''' </summary>
    Public Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" _
       (ByVal lpszAgent As String, ByVal dwAccessType As Int32, ByVal _
       lpszProxyName As String, ByVal lpszProxyBypass As String, ByVal _
       dwFlags As Int32) As Int32


    Public Declare Function InternetOpenUrl Lib "wininet.dll" Alias "InternetOpenUrlA" _
            (ByVal hInet As Int32, ByVal lpszUrl As String, ByVal _
             lpszHeaders As String, ByVal dwHeadersLength As Int32, ByVal dwFlags _
             As Int32, ByVal dwContext As Int32) As Int32


    Public Declare Function InternetCloseHandle Lib "wininet.dll" _
     (ByVal hInet As Int32) As Int32

    ''' <summary>
    ''' Loads the table from a delimited text file beside the executable. Each line becomes a row,
    ''' and row 1 is a header naming a language in each column. Column 0 holds the numeric ID, and
    ''' the column whose header matches llanguage, ignoring case, supplies every Value. With no
    ''' match, column 2 is used; with no file, Count becomes 0. Returns True even when the file is
    ''' missing.
    ''' </summary>
    Public Function LoadResourcesFromFile(ByRef llanguage As String) As Boolean
        On Error Resume Next

        Dim RES_Path As String = Global.DalroDex.My.Application.Info.DirectoryPath & df.sf(80040)


        Dim sr As String
        Dim Lenguage As String
        Dim Key As String
        Dim Value As String
        Dim S(), A As String
        Dim J, I, X As Short
        Dim Row As Short
        Dim Code As String
        Dim ContRec As Integer
        ' Rows are 1-based by line number and columns are 0-based by field. The array starts at
        ' 200 by 10 and is widened by GrowPar when a line needs more room.
        Dim MyPar(200, 10) As String
        Dim S1 As String
        Dim P As Short

        ResFile.Count = 0

        Row = 0
        ' Default language column when no header cell matches.
        I = 2

        If FileExists(RES_Path) Then
            FileOpen(1, RES_Path, OpenMode.Input)
            Do While EOF(1) = False        ' Loop until end of file.

                Row = Row + 1

                S1 = LineInput(1)       ' Read line into variable.
                S = Split(S1, df.sf(80251))
                If Row > UBound(MyPar, 1) Or UBound(S) > UBound(MyPar, 2) Then
                    MyPar = GrowPar(MyPar, Math.Max(CInt(Row), UBound(MyPar, 1) * 2), Math.Max(UBound(S), UBound(MyPar, 2)))
                End If

                With ResFile

                    For J = 0 To UBound(S)
                        MyPar(Row, J) = S(J)
                    Next J
                End With

            Loop
            FileClose(1)

            'trovo in colonna 1 il nome del linguaggio

            For J = 1 To UBound(MyPar, 2)
                ' The header is row 1; column 0 is skipped because it holds the IDs.
                If UCase(MyPar(1, J)) = UCase(llanguage) Then
                    I = J
                    Exit For
                End If
            Next J


        End If

        ' Count includes the header line, so entry 1 carries the header's fields.
        ResFile.Count = Row

        ' Preserve keeps entries from an earlier load, but every index from 1 to Count is
        ' overwritten below.
        ReDim Preserve ResFile.Res(ResFile.Count)

        With ResFile
            For J = 1 To .Count
                ' Val reads the leading number of the field and gives 0 when there is none.
                .Res(J).ID = Val(MyPar(J, 0))
                .Res(J).Value = MyPar(J, I)

            Next J
        End With

        LoadResourcesFromFile = True

    End Function

    ''' <summary>
    ''' Returns a new array with the given upper bounds holding a copy of every cell of Src. Rows
    ''' and Cols must be at least Src's bounds, or the copy runs out of range.
    ''' </summary>
    Private Function GrowPar(ByVal Src(,) As String, ByVal Rows As Integer, ByVal Cols As Integer) As String(,)
        Dim Dst(Rows, Cols) As String
        For r As Integer = 0 To UBound(Src, 1)
            For c As Integer = 0 To UBound(Src, 2)
                Dst(r, c) = Src(r, c)
            Next c
        Next r
        Return Dst
    End Function

    ''' <summary>
    ''' Looks up text by ID with a linear scan from entry 1 and returns the trimmed Value of the
    ''' first match. When ID is 0 or negative, or no entry matches, the caller's substring comes
    ''' back unchanged; for example, Lr(5, "x") with no entry 5 returns "x".
    ''' </summary>
    Public Function Lr(ID As Integer, Optional ByRef substring As Object = "") As String
        On Error Resume Next

        Dim i As Short

        If ID <= 0 Then Lr = substring : Exit Function

        Lr = substring
        With ResFile
            For i = 1 To ResFile.Count
                If ResFile.Res(i).ID = ID Then

                    Lr = Trim(.Res(i).Value)
                    Exit For


                End If
            Next
        End With
    End Function

    ''' <summary>
    ''' Fills ResFile from a built-in list instead of a file. Lng is upper-cased in place, and
    ''' because it is ByRef the caller's variable changes too. When the first list entry contains
    ''' Lng, the Select picks which field of each entry becomes Value.
    ''' </summary>
    Public Sub LoadResourcesFromDictionary(ByRef Lng As String)

        Lng = Lng.ToUpper()

        LngDictionary = New List(Of String)

        LngDictionary.Add(df.sf(80128))
        LngDictionary.Add(df.sf(80167))
        LngDictionary.Add(df.sf(80379))
        LngDictionary.Add(df.sf(80267))
        LngDictionary.Add(df.sf(81486))
        LngDictionary.Add(df.sf(81439))
        LngDictionary.Add(df.sf(81025))
        LngDictionary.Add(df.sf(81240))
        LngDictionary.Add(df.sf(78574))
        LngDictionary.Add(df.sf(78474))
        LngDictionary.Add(df.sf(78683))
        LngDictionary.Add(df.sf(78688))
        LngDictionary.Add(df.sf(78593))
        LngDictionary.Add(df.sf(78830))
        LngDictionary.Add(df.sf(77939))
        LngDictionary.Add(df.sf(78170))
        LngDictionary.Add(df.sf(78289))
        LngDictionary.Add(df.sf(78266))
        LngDictionary.Add(df.sf(79483))
        LngDictionary.Add(df.sf(79510))
        LngDictionary.Add(df.sf(79696))
        LngDictionary.Add(df.sf(79661))
        LngDictionary.Add(df.sf(79795))
        LngDictionary.Add(df.sf(78852))
        LngDictionary.Add(df.sf(78898))
        LngDictionary.Add(df.sf(79054))
        LngDictionary.Add(df.sf(78979))
        LngDictionary.Add(df.sf(79176))
        LngDictionary.Add(df.sf(76337))
        LngDictionary.Add(df.sf(76517))
        LngDictionary.Add(df.sf(76630))
        LngDictionary.Add(df.sf(76743))
        LngDictionary.Add(df.sf(75881))
        LngDictionary.Add(df.sf(75831))
        LngDictionary.Add(df.sf(75959))
        LngDictionary.Add(df.sf(76154))
        LngDictionary.Add(df.sf(77397))
        LngDictionary.Add(df.sf(77319))
        LngDictionary.Add(df.sf(77470))
        LngDictionary.Add(df.sf(77641))
        LngDictionary.Add(df.sf(77811))
        LngDictionary.Add(df.sf(76882))
        LngDictionary.Add(df.sf(77076))
        LngDictionary.Add(df.sf(77238))
        LngDictionary.Add(df.sf(74299))
        LngDictionary.Add(df.sf(121242))
        LngDictionary.Add(df.sf(118852))
        LngDictionary.Add(df.sf(118295))

        ' Index of the field copied into Value. It stays 2 when Lng is absent from the first entry
        ' or matches none of the cases.
        Dim code As Integer = 2

        If LngDictionary(0).Contains(Lng) Then
            Select Case Lng.ToUpper()
                Case df.sf(115558)
                    code = 1
                Case df.sf(115555)
                    code = 2
                Case df.sf(115564)
                    code = 3
                Case df.sf(115561)
                    code = 4
            End Select
        End If

        With ResFile

            .Count = LngDictionary.Count

            ' Count is the number of list entries, and list entry k goes to Res(k), starting at 1.
            ReDim Preserve .Res(.Count)
        End With
        Dim counter As Integer = 0
        For Each ln In LngDictionary
            counter += 1

            ResFile.Res(counter).ID = Val(ln.Split(df.sf(115562))(0))
            ' An entry with fewer fields than code throws IndexOutOfRangeException, which is
            ' swallowed. That slot keeps whatever Value it already held.
            Try
                ResFile.Res(counter).Value = ln.Split(df.sf(115562))(code)
            Catch ex As Exception
            End Try

        Next


    End Sub

    ''' <summary>
    ''' Returns -1 when Dir finds the file and no error occurred, otherwise 0; an empty name returns
    ''' 0 at once. Example: a found file gives Err.Number 0 Or False = 0, and 0 = False is True,
    ''' which is stored as -1.
    ''' </summary>
    Public Function FileExists(ByRef FileName As String) As Short
        'Returns True/False depending on whether the named file
        'can be found on disk
        On Error Resume Next

        Dim FileNameLen As Short
        'UPGRADE_WARNING: Dir has a new behavior.
        If Len(FileName) = 0 Then Exit Function
        FileNameLen = Len(Dir(FileName))
        FileExists = (Err.Number Or FileNameLen = 0) = False
    End Function

End Module
End Namespace
