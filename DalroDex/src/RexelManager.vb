' Reads Rexel accelerograms from .itr text files or from .zip archives and returns them as one
' array. The array overload checks every extension, then reads each path in turn, opening .itr
' entries straight from the archive and extracting inner .zip files to a temporary folder. Each
' text stream goes to LeggiAccelerogramma, which parses the fixed-line header and the samples.
Imports System.IO
Imports System.IO.Compression

<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class RexelManager

    ''' <summary>
    ''' Legge i dati di accelerogrammi Rexel da un file .itr o da un archivio .zip.
    ''' </summary>
    ''' <param name="f">File .itr o .zip contenente gli accelerogrammi</param>
    ''' <remarks>Ogni accelerogramma ha nel campo Name il nome del file da cui proviene</remarks>
    Public Function LeggiDati(f As String) As Accelerogramma()
        Return LeggiDati({f})
    End Function

    ''' <summary>
    ''' Legge i dati di accelerogrammi Rexel da file .itr o da archivi .zip (anche annidati).
    ''' </summary>
    ''' <param name="fs">File .itr o .zip da leggere</param>
    ''' <remarks>Ogni accelerogramma ha nel campo Name il nome del file da cui proviene</remarks>
    Public Function LeggiDati(fs As String()) As Accelerogramma()

        Dim errore As Exception = Nothing

        ' All extensions are validated before anything is read, so one bad path fails the call
        ' with nothing opened.
        For Each f In fs
            If Path.GetExtension(f).ToLower() <> ".zip" AndAlso
               Path.GetExtension(f).ToLower() <> ".itr" Then
                Throw New ArgumentException("I file o la cartella selezionati devono avere estensione .itr o .zip")
            End If
        Next

        Dim tmp As New List(Of Accelerogramma)

        For Each f In fs

            ' A loose .itr file is named with its full path, while entries from archives use only
            ' the entry's file name.
            If Path.GetExtension(f).ToLower() = ".itr" Then

                Using reader As New StreamReader(f)
                    tmp.Add(LeggiAccelerogramma(reader, f))
                End Using

            Else

                ' A fresh GUID folder per archive keeps extractions from different archives from
                ' colliding.
                Dim tempDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
                Directory.CreateDirectory(tempDir)

                Try
                    Using archive As ZipArchive = ZipFile.OpenRead(f)

                        For Each entry As ZipArchiveEntry In archive.Entries
                            If entry.FullName.ToLower().EndsWith(".zip") Then

                                ' Estrai il file .zip nella cartella temporanea
                                Dim baseDir As String = Path.GetFullPath(tempDir).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
                                Dim dest As String = Path.GetFullPath(Path.Combine(baseDir, entry.FullName))
                                ' Rejects entry names whose full path resolves outside the
                                ' temporary folder, such as ones containing ..\ segments.
                                If Not dest.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then
                                    Throw New InvalidDataException("Percorso non valido nell'archivio: " & entry.FullName)
                                End If
                                Directory.CreateDirectory(Path.GetDirectoryName(dest))
                                entry.ExtractToFile(dest)

                                ' Apri il file .zip estratto per la lettura
                                Using z As ZipArchive = ZipFile.OpenRead(dest)

                                    ' Only .itr entries of the inner archive are read; .zip files
                                    ' nested deeper are not opened.
                                    For Each itr As ZipArchiveEntry In z.Entries
                                        If itr.FullName.ToLower().EndsWith(".itr") Then

                                            Using reader As New StreamReader(itr.Open())
                                                tmp.Add(LeggiAccelerogramma(reader, itr.Name))
                                            End Using

                                        End If
                                    Next

                                End Using

                            ElseIf entry.FullName.ToLower().EndsWith(".itr") Then

                                Using reader As New StreamReader(entry.Open())
                                    tmp.Add(LeggiAccelerogramma(reader, entry.Name))
                                End Using

                            End If
                        Next

                    End Using

                Catch ex As Exception
                    ' The exception is kept rather than thrown here so the Finally block removes
                    ' the temporary folder first.
                    errore = ex

                Finally
                    ' Pulizia della cartella temporanea al termine
                    Directory.Delete(tempDir, True)
                End Try

            End If

            ' Rethrows after cleanup; accelerograms already read from earlier paths are discarded
            ' with the list.
            If errore IsNot Nothing Then Throw errore

        Next

        Return tmp.ToArray()

    End Function

    Private Function LeggiAccelerogramma(reader As StreamReader, name As String) As Accelerogramma

        ' i is the 1-based line number, because the format is recognised by fixed line positions.
        Dim i As Integer = 0
        Dim l As String
        Dim sa As Single, du As Single
        Dim tmp As New List(Of Single)

        Do Until reader.EndOfStream

            l = reader.ReadLine()
            i += 1

            If i = 29 Then
                If Not l.Contains("numero punti:") Then Throw New Exception("Errore di formattazione del file")
                sa = ValR(l.Replace("numero punti:", ""))
            ElseIf i = 33 Then
                If Not l.Contains("secondi") Then Throw New Exception("Errore di formattazione del file")
                If l.Replace("secondi", "").Equals("molt-pi") Then
                    du = 0.01
                End If
            End If
            ' Header checks run once, at the first data line, after both header lines have been
            ' seen.
            If i = 65 Then
                If sa <= 0 Then Throw New Exception("Errore nella lettura della lunghezza dei dati nel file")
                If du = 0 Then Throw New Exception("Errore nella lettura della precisione del file." & vbNewLine & "Impossibile leggere le accelerazioni")
            End If
            If i >= 65 Then
                ' Each data line is scaled by du, so a value of 12 with du = 0.01 is stored as
                ' 0.12.
                tmp.Add(ValR(l) * du)
            End If

        Loop

        Return New Accelerogramma(name, tmp.ToArray(), du)

    End Function

End Class
