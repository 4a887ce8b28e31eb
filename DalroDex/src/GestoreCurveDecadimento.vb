' Keeps an in-memory list of decay curves loaded from text files in a folder under the user's
' Documents directory. Construction calls CaricaDatabase, which makes sure the folder exists and
' reads each matching file into a CurvaDecadimento. If nothing valid was loaded, it writes a
' built-in set of curve files and reads the folder again. Invalid curves and exact duplicates are
' dropped while loading. The name lookups scan the list in order and return the first match.
Imports System.IO

Public Class GestoreDatabaseCurve

    Const Subfolder As String = "Decay curves"
    Public Curve As New List(Of CurvaDecadimento)

    Public Sub New()
        ' Loading runs at once, so the list is filled before the constructor returns. Errors from
        ' creating the folder or writing the default files are not caught here and reach the
        ' caller.
        CaricaDatabase()
    End Sub

    Public Shared Function GetDecayCurvesFolder() As String
        ' The path is the Documents folder followed by two more segments. Nothing is created here;
        ' CheckCartellaEsistente does that.
        Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), sf(22687), sf(22671))
    End Function

    ''' <summary>
    ''' With preserve True the current list is kept and file curves are appended, so a reload adds
    ''' only curves that CheckDuplicato does not match. With False the list is rebuilt from disk.
    ''' </summary>
    Public Sub CaricaDatabase(Optional preserve As Boolean = False)
        Dim curveFolder As String = GetDecayCurvesFolder()
        Call CheckCartellaEsistente(curveFolder)
        Call CaricaCurveDaFile(curveFolder, preserve)
        ' An empty result triggers one round of default files and a second read. This happens for
        ' an empty folder or when every file failed to load. There is no further retry if the
        ' second read still yields nothing.
        If Curve.Count = 0 Then
            Call CreaFilesCurveDiDefault()
            Call CaricaCurveDaFile(curveFolder, preserve)
        End If
    End Sub

    Private Sub CaricaCurveDaFile(path As String, preserve As Boolean)
        Dim files() As String

        If Directory.Exists(path) Then
            ' Only files matching the search pattern are read, in the order GetFiles returns them.
            ' That order decides which of two same-named curves the name lookups find first.
            files = Directory.GetFiles(path, sf(22706))
            ' The list is cleared only once the folder is known to exist, so a missing folder
            ' leaves it as it was.
            If Not preserve Then Curve.Clear()
            For Each File In files
                Dim Values() As String
                ' An exception while reading or parsing a file skips only that file. Curves
                ' already added stay, and the loop moves on to the next file.
                Try
                    Dim LinesFromFile() As String = System.IO.File.ReadAllLines(File)

                    ' A file needs at least three lines: the name line, a second line that is
                    ' never parsed, and data from the third line on. Shorter files are skipped.
                    If LinesFromFile.Count > 2 Then

                        ' The name is the first line with the data-row separator removed. A blank
                        ' result falls back to the file name without its extension, so a blank
                        ' first line in Sabbia.txt gives Sabbia.
                        Dim nome As String = LinesFromFile(0).Replace(sf(22858), "").Trim()
                        If String.IsNullOrWhiteSpace(nome) Then nome = IO.Path.GetFileNameWithoutExtension(File)
                        Dim curva As New CurvaDecadimento(nome)

                        For t As Integer = 2 To LinesFromFile.Count - 1
                            ' Salta le righe vuote
                            If Not String.IsNullOrWhiteSpace(LinesFromFile(t)) Then
                                'N.B. La prima colonna contiene il Khed e l'ultima il DampingRatio
                                Values = LinesFromFile(t).Split(sf(22858))
                                ' Rows with fewer than three fields are ignored. Beyond three
                                ' fields, only the first three are read, each converted with ValR.
                                If Values.Count > 2 Then
                                    curva.AddValue(ValR(Values(0)), ValR(Values(1)), ValR(Values(2)))
                                End If
                            End If
                        Next
                        ' A curve enters the list only if it passes its own validity check and is
                        ' not an exact copy of a curve already held.
                        If curva.CheckValidity AndAlso Not CheckDuplicato(curva) Then Me.Curve.Add(curva)
                    End If
                Catch ex As Exception

                End Try
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when an existing curve has the same name and the same strain, G_su_Gmax
    ''' and damping lists element by element. A same-named curve that differs in a single G_su_Gmax
    ''' point counts as distinct, and both are kept.
    ''' </summary>
    Private Function CheckDuplicato(curva As CurvaDecadimento) As Boolean
        For Each item In Me.Curve
            With item
                ' Equal counts are checked first so the index loops below never read past the end
                ' of the candidate's lists.
                If .Name = curva.Name AndAlso
                   .Dynamic_EffectiveShearStrain.Count = curva.Dynamic_EffectiveShearStrain.Count AndAlso
                   .G_su_Gmax.Count = curva.G_su_Gmax.Count AndAlso
                   .Dynamic_DampingRatio.Count = curva.Dynamic_DampingRatio.Count Then

                    ' Diverso stays True while every compared value matches and turns False at the
                    ' first difference. The G_su_Gmax loop runs regardless, but once Diverso is
                    ' False it cannot become True again.
                    Dim Diverso As Boolean = True
                    If Diverso Then
                        For i As Integer = 0 To .Dynamic_EffectiveShearStrain.Count - 1
                            If .Dynamic_EffectiveShearStrain(i) <> curva.Dynamic_EffectiveShearStrain(i) Then
                                Diverso = False
                                Exit For
                            End If
                        Next
                    End If
                    For i As Integer = 0 To .G_su_Gmax.Count - 1
                        If .G_su_Gmax(i) <> curva.G_su_Gmax(i) Then
                            Diverso = False
                            Exit For
                        End If
                    Next
                    If Diverso Then
                        For i As Integer = 0 To .Dynamic_DampingRatio.Count - 1
                            If .Dynamic_DampingRatio(i) <> curva.Dynamic_DampingRatio(i) Then
                                Diverso = False
                                Exit For
                            End If
                        Next
                    End If
                    If Diverso Then Return True
                End If
            End With
        Next
        Return False
    End Function

    Private Sub CheckCartellaEsistente(path As String)

        ' Verifica se la directory esiste
        If Not Directory.Exists(path) Then
            ' Crea la directory se non esiste
            Directory.CreateDirectory(path)
        End If

    End Sub

    ''' <summary>
    ''' Returns the index of the first curve with the given name, or -1 when none matches.
    ''' </summary>
    Friend Function GetCurveIndexFromName(name As String) As Integer
        For i = 0 To Me.Curve.Count - 1
            If Me.Curve(i).Name = name Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Does the same linear search as GetCurveIndexFromName but returns the curve itself, or
    ''' Nothing when no curve matches, so callers must handle Nothing.
    ''' </summary>
    Friend Function GetCurveFromName(Name As String) As CurvaDecadimento
        For i As Integer = 0 To Me.Curve.Count - 1
            If Me.Curve(i).Name = Name Then
                Return Me.Curve(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Writes twelve curve files into the folder, each named from a curve name plus a fixed suffix.
    ''' WriteAllText overwrites any file with the same name. The folder must already exist, which
    ''' CaricaDatabase ensures.
    ''' </summary>
    Private Sub CreaFilesCurveDiDefault()

        Dim folder As String = GestoreDatabaseCurve.GetDecayCurvesFolder()
        Dim nomeCurva As String
        Dim pathFileCurva As String
        Dim contenutoFile As String

        nomeCurva = sf(22907)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(22810)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '----------------------------------------------------
        nomeCurva = sf(24291)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(24198)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '----------------------------------------------------
        nomeCurva = sf(23576)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(23591)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '----------------------------------------------------
        nomeCurva = sf(23949)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(23968)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '----------------------------------------------------
        nomeCurva = sf(21305)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(21477)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '----------------------------------------------------
        nomeCurva = sf(20801)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(20839)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '----------------------------------------------------
        nomeCurva = sf(18639)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(18664)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '----------------------------------------------------
        nomeCurva = sf(20058)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(20026)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '-----
        nomeCurva = sf(20358)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(31503)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '-----
        nomeCurva = sf(30901)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(31059)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '-----
        nomeCurva = sf(32471)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(32412)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '-----
        nomeCurva = sf(29556)
        pathFileCurva = Path.Combine(folder, nomeCurva & sf(22815))
        contenutoFile = sf(29470)
        IO.File.WriteAllText(pathFileCurva, contenutoFile)
        '-----
    End Sub

End Class
