' Runs the interactive update check for DALRODEX. CheckAndOfferAsync has the license object
' contact the update service on a background task, then reads its result fields and picks one of
' three outcomes: offer the version the user is entitled to, warn that a newer release needs a
' renewed subscription, or report that the install is current. An accepted offer either opens the
' link in the browser or goes through RunUpdateAsync. That method downloads and stages the package
' behind a progress form, rechecks the license for major upgrades, hands off to the updater and
' ends the process. The Msg* helpers choose text by the language code's prefix and fall back to
' English.
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Geostru.Updater
Imports Geostru.Updater.UpdaterStrings
Imports Geostru.Translation
Imports DalroDex.DalroDexUpdater

Public Module UpdaterFlow

    Private Function MsgCheckUnavailable(lang As String) As String
        ' A null language counts as English. Matching is by prefix, so "it-IT" and "IT" both
        ' select Italian, and any unknown code gets the English text.
        Dim upper As String = (If(lang, "EN")).ToUpper()
        Select Case True
            Case upper.StartsWith("IT") : Return "Impossibile verificare gli aggiornamenti. Controlla la connessione e riprova."
            Case upper.StartsWith("TR") : Return "GÇ£ê~Ç n~üncellemeler kontrol edilemedi. Ç fleti~üim ba~üllant~ü~üü› deönetlerinikikontrol edin ve tekrar deneyin."
            Case upper.StartsWith("ES") : Return "No se pudo verificar las actualizaciones. Comprueba la conexi¢n e int‚ntalo de nuevo."
            Case Else : Return "Unable to check for updates. Check your internet connection and try again."
        End Select
    End Function

    ''' <summary>
    ''' Shown when the check returned the literal result ERROR, as opposed to returning no result at
    ''' all.
    ''' </summary>
    Private Function MsgCheckError(lang As String) As String
        Dim upper As String = (If(lang, "EN")).ToUpper()
        Select Case True
            Case upper.StartsWith("IT") : Return "Impossibile verificare gli aggiornamenti. Riprova più tardi."
            Case upper.StartsWith("TR") : Return "Gü ncellemeler kontrol edilemedi. Daha sonra tekrar deneyin."
            Case upper.StartsWith("ES") : Return "Error al verificar actualizaciones. Int‚ntalo ms tarde."
            Case Else : Return "Unable to check for updates. Please try again later."
        End Select
    End Function

    ''' <summary>
    ''' Only these three endings send the update through the in-app downloader. Any other link,
    ''' including a blank one, goes to the browser instead. Case and surrounding spaces are ignored,
    ''' so " Setup.EXE " qualifies.
    ''' </summary>
    Private Function IsManifestInstaller(url As String) As Boolean
        If String.IsNullOrWhiteSpace(url) Then Return False
        Dim lower As String = url.Trim().ToLowerInvariant()
        Return lower.EndsWith(".exe") OrElse lower.EndsWith(".json") OrElse lower.EndsWith(".msi")
    End Function


    Private Sub OpenInBrowser(url As String)
        If String.IsNullOrWhiteSpace(url) Then Exit Sub
        Try
            ' UseShellExecute lets the operating system open the link with its default handler. A
            ' failure to launch is ignored, so nothing visible happens.
            Process.Start(New ProcessStartInfo(url) With {.UseShellExecute = True})
        Catch
        End Try
    End Sub

    Private Function MsgUpToDate(lang As String, ver As String) As String
        Dim upper As String = (If(lang, "EN")).ToUpper()
        Select Case True
            Case upper.StartsWith("IT") : Return "DALRODEX è già all'ultima versione: " & ver & "."
            Case upper.StartsWith("TR") : Return "DALRODEX zaten en güncel sürümde: " & ver & "."
            Case upper.StartsWith("ES") : Return "DALRODEX ya est  actualizado: " & ver & "."
            Case Else : Return "DALRODEX is already up to date: " & ver & "."
        End Select
    End Function

    ''' <summary>
    ''' Builds the warning for an update the license does not cover. A non-blank availVersion makes
    ''' the message name both versions; otherwise it only states the expiry. The date sentence is
    ''' added only when the date could be read.
    ''' </summary>
    Private Function MsgRenewal(lang As String, latestVersion As String, availVersion As String, lic As Object) As String
        Dim upper As String = (If(lang, "EN")).ToUpper()
        Dim expText As String = ""
        ' lic is late-bound, so a missing member, a null lic or an unconvertible value throws here
        ' and just leaves expText empty.
        Try
            Dim expDate As Date = CDate(lic.LicenseEXPDate())
            If expDate > New Date(2000, 1, 1) Then expText = expDate.ToString("dd/MM/yyyy")
        Catch : End Try
        Dim hasNew As Boolean = Not String.IsNullOrWhiteSpace(availVersion)
        Select Case True

            Case upper.StartsWith("IT")
                If hasNew Then
                    Dim m As String = "Versione " & availVersion & " disponibile (installata: " & latestVersion & "). Il tuo abbonamento Ë scaduto."
                    If expText <> "" Then m &= " Licenza scaduta il: " & expText & "."
                    Return m & " Per usare il nuovo aggiornamento è necessario rinnovare il piano. Vuoi farlo ora?"
                Else
                    Dim m As String = "Il tuo abbonamento Ë scaduto."
                    If expText <> "" Then m &= " Licenza scaduta il: " & expText & "."
                    Return m & " Vuoi rinnovare il tuo abbonamento ora?"
                End If

            Case upper.StartsWith("TR")
                If hasNew Then
                    Dim m As String = "Yeni sürüm " & availVersion & " mevcut (kurulu: " & latestVersion & "). Abonamanzn s üresi dolmu."
                    If expText <> "" Then m &= " Lisansn›z süresi " & expText & "."
                    Return m & " Yeni güncellemeyi kullanmak için planı yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. Planla yeniden süresi dolmu. ?"
                Else
                    Dim m As String = "Abonamanzn süresi dolmu."
                    If expText <> "" Then m &= " Lisansn›z süresi " & expText & "."
                    Return m & " yenilemek ister misiniz?"
                End If

            Case upper.StartsWith("ES")
                If hasNew Then
                    Dim m As String = "Versi¢n " & availVersion & " disponible (instalada: " & latestVersion & "). Tu suscripci¢n ha vencido."
                    If expText <> "" Then m &= " Tu licencia venci¢ el: " & expText & "."
                    Return m & " Para usar la nueva actualizaci¢n, debes renovar el plan. ¢Quieres hacerlo ahora?"
                Else
                    Dim m As String = "Tu suscripci¢n ha vencido."
                    If expText <> "" Then m &= " Tu licencia venci¢ el: " & expText & "."
                    Return m & " ¢Quieres renovar tu suscripci¢n ahora?"
                End If

            Case Else
                If hasNew Then
                    Dim m As String = "Version " & availVersion & " is available (installed: " & latestVersion & "). Your subscription has expired."
                    If expText <> "" Then m &= " Your license expired on: " & expText & "."
                    Return m & " To use the new update you need to renew your plan. Do you want to renew now?"
                Else
                    Dim m As String = "Your subscription has expired."
                    If expText <> "" Then m &= " Your license expired on: " & expText & "."
                    Return m & " Do you want to renew your subscription now?"
                End If
        End Select
    End Function

    ''' <summary>
    ''' Any failure of the translation service yields "EN", which the Msg* helpers also treat as the
    ''' default.
    ''' </summary>
    Private Function CurrentLanguage() As String
        Try
            Return ClassTranslate.Translate().CurrentLanguage
        Catch
            Return "EN"
        End Try
    End Function

    Public Sub CleanupPreviousBackups()
        DalroDexUpdater.CleanupPreviousBackups()
    End Sub

    ''' <summary>
    ''' Keeps everything up to and including the last slash of the last check response, so
    ''' "a/b/manifest.json" becomes "a/b/". A blank response, one without a slash, one whose only
    ''' slash is at position 0, or one that throws gives the fixed fallback below.
    ''' </summary>
    Private Function DeriveBaseUrl(lic As Object) As String
        Try
            Dim resp As String = TryCast(lic.LastCheckRespose(), String)
            If Not String.IsNullOrWhiteSpace(resp) Then
                Dim lastSlash As Integer = resp.LastIndexOf("/"c)
                If lastSlash > 0 Then
                    Return resp.Substring(0, lastSlash) & "/"
                End If
            End If
        Catch
        End Try
        Return "https://www.software-vendor.example/help/files/"
    End Function


    Public Async Function CheckAndOfferAsync() As Task
        ' Without a license object there is nothing to query, so the check ends silently.
        Dim lic As RenbeRel.Class_WPActivation = ClassRegistrazione.LicenzaGPA_WP
        If lic Is Nothing Then Exit Function

        Dim lang As String = CurrentLanguage()
        Dim title As String = Tr("Check for updates", lang)
        Dim prevCursor As Cursor = Cursor.Current
        Cursor.Current = Cursors.WaitCursor
        Try
            Try
                ' CheckUpdates runs off the UI thread, and the wait cursor is restored even if it
                ' throws. Its exceptions are swallowed because the outcome is read afterwards from
                ' LastCheckResult.
                Await Task.Run(Sub() lic.CheckUpdates())
            Catch
            End Try
        Finally
            Cursor.Current = prevCursor
        End Try

        Dim hasUpdate As Boolean = False
        Dim checkResult As String = ""
        Try : checkResult = lic.LastCheckResult : Catch : checkResult = "" : End Try
        ' An empty result is treated as a connection problem. The exact text ERROR, in any case,
        ' is reported separately as a failed check.
        If String.IsNullOrEmpty(checkResult) Then
            MessageBox.Show(MsgCheckUnavailable(lang), title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If
        If String.Equals(checkResult, "ERROR", StringComparison.OrdinalIgnoreCase) Then
            MessageBox.Show(MsgCheckError(lang), title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        ' latestVersion is the newest release overall and availVersion the newest the license
        ' allows. Version detection is used only when lic.version is Nothing; an empty string is
        ' passed through.
        Dim latestVersion As String = lic.UpdateVersion
        Dim availVersion As String = lic.UpdateVersionForUser
        Dim installedVersion As String = lic.version
        Dim updater As New DalroDexUpdater(DeriveBaseUrl(lic), If(installedVersion, DalroDexUpdater.DetectCurrentVersion()), DalroDexUpdater.DetectInstallDir())

        ' hasUpdate is consulted only when there is no newer entitled version. Example: installed
        ' 1.2.0, latest 1.4.0 and entitled 1.2.0 give no offer, but hasUpdate is True, so the
        ' renewal warning appears. If latest is also 1.2.0, the up-to-date message appears.
        hasUpdate = (lic.UpdateAvailable AndAlso
                     Not String.IsNullOrWhiteSpace(latestVersion) AndAlso
                     updater.IsNewer(latestVersion))

        Dim isMajorAvail As Boolean = False
        ' A newer entitled version takes priority over the renewal path. The major-upgrade note is
        ' added only when IsMajorUpdate says so.
        If Not String.IsNullOrWhiteSpace(availVersion) AndAlso updater.IsNewer(availVersion) Then
            isMajorAvail = updater.IsMajorUpdate(availVersion)
            Dim sb As New System.Text.StringBuilder()
            sb.AppendFormat(Tr("New version {0} available. You are currently on version {1}.", lang),
                            availVersion, updater.CurrentVersion).AppendLine().AppendLine()
            If isMajorAvail Then
                sb.AppendLine(Tr("This is a major upgrade. Setup will need to be redistributed to all users via a new installer file regardless of your license status; a full reinstallation will follow.", lang)).AppendLine()
            End If
            sb.Append(Tr("Download and install now?", lang))
            Dim diag As DialogResult = MessageBox.Show(sb.ToString(), title,
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
            If diag <> DialogResult.Yes Then Exit Function

            Dim updateUrl As String = lic.UpdateLinkExe
            ' Links that are neither an installer nor a manifest are handed to the browser, and
            ' the in-app flow stops here.
            If Not IsManifestInstaller(updateUrl) Then
                OpenInBrowser(updateUrl)
                Exit Function
            End If
            Await RunUpdateAsync(updater, ThreeSegmentOf(availVersion), lic, isMajorAvail)
            Exit Function
        End If

        If hasUpdate Then
            MessageBox.Show(MsgRenewal(lang, latestVersion, availVersion, lic), title,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            MessageBox.Show(MsgUpToDate(lang, updater.CurrentVersion), title,
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Function

    Public Async Function RunUpdateAsync(updater As DalroDexUpdater, targetVersionThreeSeg As String,
                                        Optional lic As Object = Nothing,
                                        Optional isMajor As Boolean = False) As Task
        ' The form is non-modal. DoEvents lets it paint before the first await.
        Dim progress As New Form_UpdateProgress()
        progress.Show()
        Application.DoEvents()

        Try
            ' A Progress created here captures the UI context, so ReportProgress runs on the UI
            ' thread. Cancelling from the form surfaces as OperationCanceledException below.
            Dim ipc As IProgress(Of DownloadProgress) = New Progress(Of DownloadProgress)(AddressOf progress.ReportProgress)
            Dim exePath As String = Await updater.DownloadAndStageAsync(targetVersionThreeSeg, ipc, progress.CancellationToken)

            ' For major upgrades the license is checked after staging and before handoff. An
            ' exception or a False result stops the update and leaves the installed version
            ' running.
            If isMajor AndAlso lic IsNot Nothing Then
                Dim lang As String = CurrentLanguage()
                Dim usefulLic As Boolean
                Try
                    usefulLic = CBool(lic.IsLicenseUseful())
                Catch expCheck As Exception
                    ' Exit Function still runs the outer Finally, and the IsDisposed checks keep
                    ' the form from being closed twice.
                    If Not progress.IsDisposed Then progress.Close()
                    MessageBox.Show(String.Format(Tr("Could not verify license: {0}", lang), expCheck.Message),
                                    Tr("Update error", lang), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Function
                End Try
                If Not usefulLic Then
                    If Not progress.IsDisposed Then progress.Close()
                    MessageBox.Show(Tr("Your subscription has expired.", lang),
                                    Tr("Update error", lang), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Function
                End If
            End If

            ' The form shows completion for 800 ms before the handoff.
            progress.MarkComplete()
            Await Task.Delay(800)
            updater.HandoffToUpdater(targetVersionThreeSeg, exePath, Application.ExecutablePath)
            ' Environment.Exit ends the process so the updater can take over. The Finally below
            ' does not run on this path.
            Environment.Exit(0)

        Catch cancelEx As OperationCanceledException
        Catch setupEx As SetupReinstallRequiredException
            ' Cancellation ends silently through the empty handler above. This handler must stay
            ' ahead of the general Exception handler, which would otherwise catch it. It names
            ' SetupUrl when one is supplied.
            Dim lang As String = CurrentLanguage()
            Dim msg As String = Tr("A major version is available. Please download and run the new University setup installer.", lang) & Environment.NewLine & Environment.NewLine
            If String.IsNullOrWhiteSpace(setupEx.SetupUrl) Then
                msg &= Tr("Contact Geostru support for the setup download link.", lang)
            Else
                msg &= String.Format(Tr("Download: {0}", lang), setupEx.SetupUrl)
            End If
            MessageBox.Show(msg, Tr("Update error", lang), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch exeEx As Exception
            ' Any other failure, from download, staging or handoff, shows the exception message
            ' under a generic instruction.
            Dim lang As String = CurrentLanguage()
            MessageBox.Show(Tr("Update could not be completed. Please close DALRODEX and run the updated installer you download.", lang) &
                            Environment.NewLine & Environment.NewLine & exeEx.Message,
                            Tr("Update error", lang), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' Runs on every exit except the Environment.Exit path, so the form closes after
            ' cancellation, errors or a failed license check.
            If Not progress.IsDisposed Then progress.Close()
        End Try
    End Function

End Module
