' Stands in for the updater library (namespace Geostru.Updater), for the program's update engine
' DalroDex.DalroDexUpdater and for the toast GeostruNotification, written from their callers in DalroDex
' (UpdaterFlow, Form_UpdateProgress, Module_Utility), not from the library. Nothing goes to the network: the
' licence stand-in finds no update, and an installer is staged only from a local folder.
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks
Imports Geostru.Updater

Namespace Geostru.Updater

    Public NotInheritable Class UpdaterStrings
        ''' <summary>The stand-in holds no other languages: the text is returned as written.</summary>
        Public Shared Function Tr(testo As String, lingua As String) As String
            Return testo
        End Function
    End Class

    Public Class DownloadProgress
        Public Property CurrentFile As String
        Public Property BytesDone As Long
        Public Property BytesTotal As Long
        Public Property FilesDone As Integer
        Public Property FilesTotal As Integer
    End Class

    ''' <summary>Caught by the app; never thrown here, as no setup server is reached.</summary>
    Public Class SetupReinstallRequiredException
        Inherits Exception
        Public ReadOnly Property SetupUrl As String
    End Class

End Namespace

Namespace DalroDex

    Public Class DalroDexUpdater
        Private ReadOnly baseUrl, installDir As String
        Public ReadOnly Property CurrentVersion As String
        Private Shared ReadOnly Staging As String = Path.Combine(Path.GetTempPath(), "DalroDexUpdate")

        Public Sub New(baseUrl As String, versione As String, installDir As String)
            Me.baseUrl = baseUrl : Me.installDir = installDir
            CurrentVersion = ThreeSegmentOf(versione)
        End Sub

        Public Shared Function DetectCurrentVersion() As String
            Return ThreeSegmentOf(Reflection.Assembly.GetEntryAssembly()?.GetName().Version?.ToString())
        End Function

        Public Shared Function DetectInstallDir() As String
            Return AppDomain.CurrentDomain.BaseDirectory
        End Function

        ''' <summary>Removes what an earlier update left in the staging folder.</summary>
        Public Shared Sub CleanupPreviousBackups()
            Try
                If Directory.Exists(Staging) Then Directory.Delete(Staging, True)
            Catch
            End Try
        End Sub

        ''' <summary>"1.2.3.4" gives "1.2.3"; missing or non-numeric parts count as 0.</summary>
        Public Shared Function ThreeSegmentOf(versione As String) As String
            Dim parti = If(versione, "").Trim().Split("."c).Select(Function(p) CInt(Val(p)).ToString()).Concat({"0", "0", "0"})
            Return String.Join(".", parti.Take(3))
        End Function

        Public Function IsNewer(versione As String) As Boolean
            Return New Version(ThreeSegmentOf(versione)) > New Version(CurrentVersion)
        End Function

        Public Function IsMajorUpdate(versione As String) As Boolean
            Return New Version(ThreeSegmentOf(versione)).Major > New Version(CurrentVersion).Major
        End Function

        ''' <summary>Copies the files of that version from baseUrl, when it is a local folder, into the staging
        ''' folder and returns the last one; a web address is not contacted.</summary>
        Public Async Function DownloadAndStageAsync(versione As String, progresso As IProgress(Of DownloadProgress), token As CancellationToken) As Task(Of String)
            Dim sorgente As New Uri(baseUrl)
            If Not sorgente.IsFile Then Throw New InvalidOperationException("Updates are staged from a local folder only: " & baseUrl)
            Dim files = Directory.GetFiles(sorgente.LocalPath, "*" & versione & "*")
            If files.Length = 0 Then Throw New FileNotFoundException(versione, sorgente.LocalPath)
            Directory.CreateDirectory(Staging)
            Dim totale = files.Sum(Function(f) New FileInfo(f).Length), fatti As Long, destinazione As String = Nothing
            For i = 0 To files.Length - 1
                destinazione = Path.Combine(Staging, Path.GetFileName(files(i)))
                Using a = File.OpenRead(files(i)), b = File.Create(destinazione)
                    Await a.CopyToAsync(b, 81920, token)
                End Using
                fatti += New FileInfo(files(i)).Length
                progresso?.Report(New DownloadProgress With {.CurrentFile = Path.GetFileName(files(i)), .BytesDone = fatti, .BytesTotal = totale, .FilesDone = i + 1, .FilesTotal = files.Length})
            Next
            Return destinazione
        End Function

        ''' <summary>Starts the staged installer with the install folder and the program to restart.</summary>
        Public Sub HandoffToUpdater(versione As String, exePath As String, appPath As String)
            Process.Start(New ProcessStartInfo(exePath, String.Format("/dir=""{0}"" /restart=""{1}"" /version={2}", installDir, appPath, versione)) With {.UseShellExecute = True})
        End Sub
    End Class

End Namespace

''' <summary>A toast: the message in a small window at the bottom right of the screen, closed after the given milliseconds.</summary>
Public NotInheritable Class GeostruNotification
    Public Shared Sub Notifica(messaggio As String, durata As Integer)
        Dim f As New Form With {.FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .TopMost = True, .StartPosition = FormStartPosition.Manual,
                                .Size = New Size(300, 70), .BackColor = SystemColors.Info}
        f.Controls.Add(New Label With {.Text = messaggio, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
        Dim area = Screen.PrimaryScreen.WorkingArea
        f.Location = New Point(area.Right - f.Width - 10, area.Bottom - f.Height - 10)
        Dim t As New System.Windows.Forms.Timer With {.Interval = Math.Max(1, durata)}
        AddHandler t.Tick, Sub()
                               t.Dispose()
                               f.Close()
                           End Sub
        f.Show()
        t.Start()
    End Sub
End Class
