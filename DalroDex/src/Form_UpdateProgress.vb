' Shows a fixed-size progress dialog for a download and exposes a cancellation token that its
' Cancel button trips. The downloader reads CancellationToken, passes each DownloadProgress
' snapshot to ReportProgress from whatever thread it runs on, and calls MarkComplete at the end.
' Both calls move themselves onto the UI thread with BeginInvoke and do nothing once the form is
' disposed. Labels are looked up through UpdaterStrings.Tr with the current language, which falls
' back to "it" when the translator throws.
Imports Geostru.Updater

''' <summary>
''' Form modale che blocca DALRODEX durante il download del bundle BIN.
''' </summary>
Friend Class Form_UpdateProgress

    ''' <summary>
    ''' There is one source per form instance, and cancelling it cannot be undone, so once Cancel is
    ''' pressed the token stays cancelled for the life of this dialog.
    ''' </summary>
    Private ReadOnly _cts As New System.Threading.CancellationTokenSource()

    Public ReadOnly Property CancellationToken As Threading.CancellationToken
        Get
            Return _cts.Token
        End Get
    End Property

    Public Sub New()
        Me.BuildUi()
    End Sub

    Private Sub BuildUi()
        Dim lang As String = CurrentLanguage()

        ' The static captions are translated once, with the language read above; only the texts
        ' set later in ReportProgress, MarkComplete and OnCancelClicked look the language up
        ' again.
        Me.Text = UpdaterStrings.Tr("Telnedor — Aggiornamento", lang)
        Me.ClientSize = New System.Drawing.Size(500, 140)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.ShowInTaskbar = True

        _lblFile = New Label() With {
            .Location = New System.Drawing.Point(12, 12),
            .Size = New System.Drawing.Size(476, 20),
            .AutoEllipsis = True,
             .Text = UpdaterStrings.Tr("In attesa di download...", lang)
        }

        _pbProgress = New ProgressBar() With {
            .Location = New System.Drawing.Point(12, 38),
            .Size = New System.Drawing.Size(476, 22),
            .Style = ProgressBarStyle.Blocks,
            .Minimum = 0,
            .Maximum = 100
        }

        _lblStats = New Label() With {
            .Location = New System.Drawing.Point(12, 66),
            .Size = New System.Drawing.Size(476, 20),
            .Text = String.Empty
        }

        ' With DialogResult set to Cancel, clicking closes the dialog when it is shown modally,
        ' after OnCancelClicked has run; CancelButton below routes the Esc key to this same
        ' button.
        _btnCancel = New Button() With {
            .Text = UpdaterStrings.Tr("Annulla", lang),
            .Location = New System.Drawing.Point(403, 100),
            .Size = New System.Drawing.Size(85, 28),
            .DialogResult = Windows.Forms.DialogResult.Cancel
        }

        AddHandler _btnCancel.Click, AddressOf Me.OnCancelClicked

        Me.CancelButton = _btnCancel

        Me.Controls.AddRange(New Control() {_lblFile, _pbProgress, _lblStats, _btnCancel})
    End Sub

    ''' <summary>
    ''' Turning TopMost on and then straight off brings the dialog in front of other windows when it
    ''' first appears, without pinning it above them.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        Me.TopMost = True
        Me.Activate()
        Me.BringToFront()
        Me.TopMost = False
    End Sub

    ''' <summary>
    ''' The button is disabled first so it cannot be clicked again. The downloader learns of the
    ''' request only through the token, so the dialog keeps showing until the caller stops.
    ''' </summary>
    Private Sub OnCancelClicked(sender As Object, e As EventArgs)
        _btnCancel.Enabled = False
        _lblFile.Text = UpdaterStrings.Tr("Annullamento in corso...", CurrentLanguage())
        _cts.Cancel()
    End Sub

    ''' <summary>
    ''' Callback di avanzamento — thread-safe, callable da qualsiasi thread.
    ''' </summary>
    Public Sub ReportProgress(p As DownloadProgress)
        If Me.IsDisposed Then Return
        ' Off the UI thread the update is queued with BeginInvoke, so the worker never waits on
        ' the UI. If posting throws, for instance when the handle is gone just after the
        ' IsDisposed check, that one update is dropped silently.
        If Me.InvokeRequired Then
            Try
                Me.BeginInvoke(New Action(Sub() ReportProgress(p)))
            Catch
            End Try
            Return
        End If

        Dim lang As String = CurrentLanguage()
        _lblFile.Text = String.Format(UpdaterStrings.Tr("Download: {0}", lang), p.CurrentFile)

        ' If the total is unknown (zero or less), the bar keeps its last value. Example: 3,500,000
        ' of 10,000,000 bytes gives 350,000,000 \ 10,000,000 = 35. Math.Min keeps the value at 100
        ' if the bytes done pass the total.
        If p.BytesTotal > 0 Then
            _pbProgress.Value = CInt(Math.Min(100L, p.BytesDone * 100L \ p.BytesTotal))
        End If

        _lblStats.Text = String.Format(
            UpdaterStrings.Tr("{0} / {1} file — {2} / {3}", lang),
            p.FilesDone, p.FilesTotal, FormatBytes(p.BytesDone), FormatBytes(p.BytesTotal))
    End Sub

    ''' <summary>
    ''' Marca il download come completato.
    ''' </summary>
    Public Sub MarkComplete()
        If Me.IsDisposed Then Return
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(AddressOf MarkComplete))
            Return
        End If
        _lblFile.Text = UpdaterStrings.Tr("Aggiornamento completato.", CurrentLanguage())
        ' The bar is forced to 100 even if the last reported byte count fell short of the total.
        _pbProgress.Value = 100
        _btnCancel.Enabled = False
    End Sub

    Private Shared Function CurrentLanguage() As String
        Try
            Return Geostru.Translation.ClassTranslate.Translate().CurrentLanguage
        Catch
            Return "it"
        End Try
    End Function

    ''' <summary>
    ''' Uses 1024-based units, with one decimal up to MB and two for GB. Example: 1,572,864 is at
    ''' least 1024*1024 but below 1024*1024*1024, so it gives 1572864 / 1048576 = "1.5 MB". Negative
    ''' input falls into the first branch.
    ''' </summary>
    Private Shared Function FormatBytes(b As Long) As String
        If b < 1024 Then Return $"{b} B"
        If b < 1024 * 1024 Then Return $"{b / 1024.0:0.0} KB"
        If b < 1024 * 1024 * 1024 Then Return $"{b / (1024.0 * 1024):0.0} MB"
        Return $"{b / (1024.0 * 1024 * 1024):0.00} GB"
    End Function

End Class
