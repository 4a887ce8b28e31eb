' Stands in for the updater library (namespace Geostru.Updater), for the program's update engine
' DalroDex.DalroDexUpdater and for the toast GeostruNotification, written from their callers in DalroDex
' (UpdaterFlow, Form_UpdateProgress, Module_Utility), not from the library. There is no update server: the
' licence stand-in finds no update, no version is newer, and there is nothing to download or hand over.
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
        Public ReadOnly Property CurrentVersion As String

        Public Sub New(baseUrl As String, versione As String, installDir As String)
            CurrentVersion = ThreeSegmentOf(versione)
        End Sub

        Public Shared Function DetectCurrentVersion() As String
            Return ThreeSegmentOf(Reflection.Assembly.GetEntryAssembly()?.GetName().Version?.ToString())
        End Function

        Public Shared Function DetectInstallDir() As String
            Return AppDomain.CurrentDomain.BaseDirectory
        End Function

        ''' <summary>No update is ever staged, so no earlier one left anything to remove.</summary>
        Public Shared Sub CleanupPreviousBackups()
        End Sub

        ''' <summary>"1.2.3.4" gives "1.2.3"; missing or non-numeric parts count as 0.</summary>
        Public Shared Function ThreeSegmentOf(versione As String) As String
            Dim parti = If(versione, "").Trim().Split("."c).Select(Function(p) CInt(Val(p)).ToString()).Concat({"0", "0", "0"})
            Return String.Join(".", parti.Take(3))
        End Function

        ''' <summary>With no update server no version is newer.</summary>
        Public Function IsNewer(versione As String) As Boolean
            Return False
        End Function

        Public Function IsMajorUpdate(versione As String) As Boolean
            Return False
        End Function

        ''' <summary>There is nothing to download: no installer is staged.</summary>
        Public Function DownloadAndStageAsync(versione As String, progresso As IProgress(Of DownloadProgress), token As CancellationToken) As Task(Of String)
            Return Task.FromResult(Of String)(Nothing)
        End Function

        ''' <summary>There is no installer to hand over to.</summary>
        Public Sub HandoffToUpdater(versione As String, exePath As String, appPath As String)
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
