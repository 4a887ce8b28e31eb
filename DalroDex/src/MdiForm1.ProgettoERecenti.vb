' Handles the project lifecycle of the main MDI form: starting a new project, confirming unsaved
' changes before a reset or close, deleting the drawing's current selection, keeping the
' recent-projects menu, and updating the status bar. NuovoProgetto and the FormClosing handler
' both depend on CheckSalvataggioModifiche, which reads gestoreFileCorrente and may save through
' SalvaProgetto. Deletion reads Form_Disegno.selezioneGenerica, a map from each Tipologie category
' to a list of indices into the matching model collection. Plane elements are deleted on a worker
' thread behind a modal progress form, and every other category is removed in place on the UI
' thread. AggiungiRecente appends the newest path to My.Settings.Recenti, and GetRecentiChecked
' reverses that order so the newest project is listed first.
Imports C1.Win.Ribbon
Imports System.Threading
Imports System.Linq

Partial Public Class MdiForm1
    Inherits Form

#Region "Gestione Progetto"

    ''' <summary>
    ''' Resets the form to an empty project. When called from another thread it re-posts itself to
    ''' the UI thread. When checkModifiche is False, unsaved changes are dropped without a prompt.
    ''' When caricaMaterialiDefault is False, the project starts with no default materials.
    ''' </summary>
    Private Sub NuovoProgetto(Optional caricaMaterialiDefault As Boolean = True, Optional checkModifiche As Boolean = True)
        If Me.InvokeRequired Then
            ' BeginInvoke only queues the call, so a background caller returns at once and does
            ' not wait for the reset to finish.
            Me.BeginInvoke(New Action(Of Boolean, Boolean)(AddressOf NuovoProgetto), New Object() {caricaMaterialiDefault, checkModifiche})
            Exit Sub
        End If

        ' The check short-circuits, so the save prompt is skipped when checkModifiche is False. If
        ' the user cancels or the save fails, nothing below runs and the open project is left as
        ' it was.
        If Not checkModifiche OrElse CheckSalvataggioModifiche() Then
            gestoreFileCorrente.CurrentFile = Nothing
            Me.C1Ribbon1.SelectedTabIndex = 0

            Dim formsDaChiudere As New Queue(Of Form)
            ' Matching forms are collected into a queue first and closed afterwards, because
            ' closing a form removes it from Application.OpenForms while that collection is being
            ' walked.
            For Each formCorrente As Form In Application.OpenForms.Cast(Of Form).ToList
                ' The test compares exact runtime types. Only forms whose type is exactly
                ' Form_Disegno or MdiForm1 stay open, and every other open form is queued for
                ' closing.
                If Not formCorrente.GetType Is GetType(Form_Disegno) AndAlso Not formCorrente.GetType Is GetType(MdiForm1) Then
                    formsDaChiudere.Enqueue(formCorrente)
                End If
            Next

            Do While formsDaChiudere.Count > 0
                'per chiudere gli eventuali form figli e le sottomaschere lasciate aperte separatamente
                Try
                    ' Any exception from Close is swallowed, so one form that fails to close does
                    ' not stop the rest of the queue from closing.
                    formsDaChiudere.Dequeue.Close()
                Catch
                End Try
            Loop

            ' The drawing tool and the generic selection are reset before Clear, so no active tool
            ' or selected indices carry over into the new project.
            Me.Form_Disegno.Tool = Form_Disegno.Tools.T_None
            Me.Form_Disegno.ClearSelezioneGenerica()

            Clear()

            If caricaMaterialiDefault Then
                'carica materiali di default
                CaricaMaterialiDiDefault()
            End If

            ' The current file is cleared a second time, after Clear and the default-material load
            ' have run, so the new project has no file name when phases are loaded.
            gestoreFileCorrente.CurrentFile = Nothing

            'carica fasi
            CaricaFasiNellaRibbon()
            FaseCorrente = -1
            Me.Form_Disegno.Redraw(True)
        End If
    End Sub

    ''' <summary>
    ''' The close is cancelled when the user picks Cancel or the save fails. The updater thread is
    ''' stopped only when the close actually goes ahead.
    ''' </summary>
    Private Sub MdiForm1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        e.Cancel = Not CheckSalvataggioModifiche()
        If Not e.Cancel Then
            Updater_Mdi.StopThread()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the caller may discard the current state: there are no changes, the user
    ''' answered No, or the save succeeded. Returns False on Cancel or when SalvaProgetto returns
    ''' False. Closing the dialog box with its close button also counts as Cancel.
    ''' </summary>
    Private Function CheckSalvataggioModifiche() As Boolean
        If gestoreFileCorrente.FileModificato Then
            ' With a current file, the prompt shows its name and the save goes to that same path.
            ' Without one, a generic prompt is shown and SalvaProgetto receives Nothing.
            If Not gestoreFileCorrente.CurrentFile Is Nothing Then
                Dim r As DialogResult = MessageBox.Show(String.Format(Lr(1429, "Il progetto è stato modificato. Salvare le modifiche apportate a '{0}'?"), gestoreFileCorrente.CurrentFile), Me.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If r = Windows.Forms.DialogResult.Yes Then
                    If SalvaProgetto(gestoreFileCorrente.CurrentFile) = False Then Return False
                ElseIf r = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            Else
                Dim r As DialogResult = MessageBox.Show(Lr(1555, "Il progetto è stato modificato. Salvare le modifiche?"), Me.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                If r = Windows.Forms.DialogResult.Yes Then
                    If SalvaProgetto(Nothing) = False Then Return False
                ElseIf r = Windows.Forms.DialogResult.Cancel Then
                    Return False
                End If
            End If
        End If
        Return True
    End Function

#End Region

#Region "Elimina Selezione"

    ''' <summary>
    ''' Deletes the selected items. Plane elements go first, through EliminaElementiSelezionati.
    ''' Then, unless FileModificato_ConCheckRisultati returns False, each other category is removed.
    ''' The method always ends at the Fine label, which resets the tool and redraws.
    ''' </summary>
    Private Sub EliminaSelezione()
        Dim numElementi As Integer
        For Each key As Form_SceltaSelezione.Tipologie In Me.Form_Disegno.selezioneGenerica.Keys
            numElementi += Me.Form_Disegno.selezioneGenerica(key).Count
        Next
        ' If any node is selected, the same "nothing to delete" message appears and nothing is
        ' deleted, even when items of other categories are also selected.
        If numElementi = 0 OrElse Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Nodi).Count > 0 Then
            MessageBox.Show(Lr(1379, "Non ci sono elementi selezionati da cancellare."), GetProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.ElementiPiani).Count > 0 Then EliminaElementiSelezionati(Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.ElementiPiani))

        ' A False result jumps straight to Fine, so no category after the plane elements is
        ' removed.
        If gestoreFileCorrente.FileModificato_ConCheckRisultati() = False Then
            GoTo Fine
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.NodiFissi).Count > 0 Then
            'NODI FISSI
            Dim nodiFissiDaEliminare As New List(Of NodoFisso)

            ' Every category below uses two passes: it first turns the selected indices into
            ' object references, then removes by reference. Removing by index would shift later
            ' items; for example, with indices {1,3}, removing item 1 first would move the old
            ' item 3 to position 2.
            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.NodiFissi)
                nodiFissiDaEliminare.Add(nodiFissi.Item(index))
            Next
            For Each nodoFisso As NodoFisso In nodiFissiDaEliminare
                nodiFissi.Remove(nodoFisso)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.SpostamentiAssegnati).Count > 0 Then
            'SPOSTAMENTI ASSEGNATI
            Dim spostamentiAssegnatiDaEliminare As New List(Of SpostamentoAssegnato)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.SpostamentiAssegnati)
                spostamentiAssegnatiDaEliminare.Add(spostamentiAssegnati.Item(index))
            Next
            For Each spostamentoAssegnato As SpostamentoAssegnato In spostamentiAssegnatiDaEliminare
                spostamentiAssegnati.Remove(spostamentoAssegnato)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Molle).Count > 0 Then
            'MOLLE
            Dim molleDaEliminare As New List(Of MollaElastica)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Molle)
                molleDaEliminare.Add(molleElastiche.Item(index))
            Next
            For Each molla As MollaElastica In molleDaEliminare
                molleElastiche.Remove(molla)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.AccelerazioniAssegnate).Count > 0 Then
            'ACCELERAZIONI
            Dim accelerazioniDaEliminare As New List(Of AccelerazioneAssegnata)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.AccelerazioniAssegnate)
                accelerazioniDaEliminare.Add(accelerazioniAssegnate.Item(index))
            Next
            For Each accelerazione As AccelerazioneAssegnata In accelerazioniDaEliminare
                accelerazioniAssegnate.Remove(accelerazione)
            Next

            ' Once accelerations are removed, the tributary lengths of the remaining accelerations
            ' are recomputed.
            RicalcolaTributaryLengthAccelerazioni()
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.ContorniSmorzanti).Count > 0 Then
            'CONTORNI SMORZANTI
            Dim contorniSmorzantiDaEliminare As New List(Of ContornoSmorzante)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.ContorniSmorzanti)
                contorniSmorzantiDaEliminare.Add(contorniSmorzanti.Item(index))
            Next
            For Each contornosmorzante As ContornoSmorzante In contorniSmorzantiDaEliminare
                contorniSmorzanti.Remove(contornosmorzante)
            Next

            ' The remaining damping boundaries also get their tributary lengths recomputed after
            ' removal.
            RicalcolaTributaryLengthContorniSmorzanti()
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.VincoliIdraulici).Count > 0 Then
            'VINCOLI IDRAULICI
            Dim vincoliIdrauliciDaEliminare As New List(Of VincoloIdraulico)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.VincoliIdraulici)
                vincoliIdrauliciDaEliminare.Add(vincoliIdraulici.Item(index))
            Next
            For Each vincoloIdraulico As VincoloIdraulico In vincoliIdrauliciDaEliminare
                vincoliIdraulici.Remove(vincoloIdraulico)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiNodali).Count > 0 Then
            'CARICHI NODALI
            Dim carichiNodaliDaEliminare As New List(Of CaricoNodale)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiNodali)
                carichiNodaliDaEliminare.Add(carichiNodali.Item(index))
            Next
            For Each caricoNodale As CaricoNodale In carichiNodaliDaEliminare
                carichiNodali.Remove(caricoNodale)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiDistribuiti).Count > 0 Then
            'CARICHI DISTRIBUITI
            Dim carichiDistribuitiDaEliminare As New List(Of CaricoDistribuito)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiDistribuiti)
                carichiDistribuitiDaEliminare.Add(carichiDistribuiti.Item(index))
            Next
            For Each caricoDistribuito As CaricoDistribuito In carichiDistribuitiDaEliminare
                carichiDistribuiti.Remove(caricoDistribuito)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiDinamici).Count > 0 Then
            'CARICHI DINAMICI
            Dim carichiDinamiciDaEliminare As New List(Of CaricoDinamico)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiDinamici)
                carichiDinamiciDaEliminare.Add(carichiDinamici.Item(index))
            Next
            For Each caricoDinamico As CaricoDinamico In carichiDinamiciDaEliminare
                carichiDinamici.Remove(caricoDinamico)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiIdraulici).Count > 0 Then
            'CARICHI IDRAULICI
            Dim carichiIdrauliciDaEliminare As New List(Of CaricoIdraulico)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.CarichiIdraulici)
                carichiIdrauliciDaEliminare.Add(carichiIdraulici.Item(index))
            Next
            For Each caricoIdraulico As CaricoIdraulico In carichiIdrauliciDaEliminare
                carichiIdraulici.Remove(caricoIdraulico)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Chiodi).Count > 0 Then
            'CHIODI
            Dim chiodiDaEliminare As New List(Of Chiodo)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Chiodi)
                chiodiDaEliminare.Add(chiodi.Item(index))
            Next
            For Each chiodo As Chiodo In chiodiDaEliminare
                chiodi.Remove(chiodo)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Falda).Count > 0 Then
            'FALDA
            Dim nodiFaldaDaEliminare As New List(Of NodoFalda)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Falda)
                nodiFaldaDaEliminare.Add(falda.Item(index))
            Next
            For Each nodoFalda As NodoFalda In nodiFaldaDaEliminare
                falda.Remove(nodoFalda)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.ElementiLineari).Count > 0 Then
            'ELEMENTI LINEARI
            Dim elementoDaEliminare As New List(Of ElementoLineare)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.ElementiLineari)
                elementoDaEliminare.Add(elementiLineari.Item(index))
            Next
            For Each elemento As ElementoLineare In elementoDaEliminare
                elementiLineari.Remove(elemento)
            Next
        End If

        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Geosintetici).Count > 0 Then
            'GEOSINTETICI
            Dim geosintetiediDaEliminare As New List(Of Geosintetico)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Geosintetici)
                geosintetiediDaEliminare.Add(geosintetici.Item(index))
            Next
            For Each geosintetico As Geosintetico In geosintetiediDaEliminare
                geosintetici.Remove(geosintetico)
            Next
        End If

        ' Monitored nodes are stored as plain integers. List.Remove drops the first entry equal to
        ' each collected value, not the entry at the selected position.
        If Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Nodimonitorizzati).Count > 0 Then
            'NODI MONITORIZZATI
            Dim nodiDaEliminare As New List(Of Integer)

            For Each index As Integer In Me.Form_Disegno.selezioneGenerica.Item(Form_SceltaSelezione.Tipologie.Nodimonitorizzati)
                nodiDaEliminare.Add(nodiMonitorizzati.Item(index))
            Next
            For Each nodo As Integer In nodiDaEliminare
                nodiMonitorizzati.Remove(nodo)
            Next
        End If

Fine:
        ' Both the normal path and the early jump end here, so the tool is always reset and the
        ' drawing redrawn.
        Me.Form_Disegno.Tool = Form_Disegno.Tools.T_None
        Me.Form_Disegno.DeselezionaSelezioneGenerica(Form_SceltaSelezione.Tipologie.Nodi)
        Me.Form_Disegno.Redraw(False)

    End Sub

#End Region

#Region "Buttons"

    ''' <summary>
    ''' Asks for confirmation, then runs EliminaElementoThread on a new thread while Form_Loading is
    ''' shown modally. The generic plane-element selection is cleared afterwards. An error reported
    ''' by the worker is shown in a message box, followed by PuliziaTriangolazione(True).
    ''' </summary>
    Private Sub EliminaElementiSelezionati(indiciElementiSelezionati As List(Of Integer))
        'ELEMENTI
        If ChiediConfermaCancellazioneDati() Then
            ' The list passed to the worker starts with 0, followed by each selected index plus
            ' one. For example, selection {2,5} becomes {0,3,6}.
            Dim elementiDaEliminare As New List(Of Integer)
            elementiDaEliminare.Add(0)
            For i = 0 To indiciElementiSelezionati.Count - 1
                elementiDaEliminare.Add(indiciElementiSelezionati.Item(i) + 1)
            Next

            Try
                Dim emessoErrore As Exception = Nothing
                Dim th As New Thread(Sub() EliminaElementoThread(elementiDaEliminare, emessoErrore))
                Dim th2Avanzamento As New Form_Loading(th)
                ' ShowDialog blocks until the progress form closes, so the clear and the error
                ' check below run only after the worker is done.
                th2Avanzamento.ShowDialog(Me)
                ' The selection is cleared before the error check, so it is emptied whether the
                ' worker succeeded or failed.
                Me.Form_Disegno.selezioneGenerica(Form_SceltaSelezione.Tipologie.ElementiPiani).Clear()
                ' The exception captured by the lambda is rethrown here on the UI thread, so
                ' worker errors reach the same catch block as local ones.
                If emessoErrore IsNot Nothing Then Throw emessoErrore
            Catch ex As Exception
                MessageBox.Show(Lr(1202, sf(126997)) + Environment.NewLine + Environment.NewLine + FormattaErrore(ex), Lr(1011, sf(127185)), MessageBoxButtons.OK, MessageBoxIcon.Error)
                PuliziaTriangolazione(True)
            End Try

            Me.Form_Disegno.Redraw(True)
        End If
    End Sub

#End Region

#Region "Recent"

    ''' <summary>
    ''' Rebuilds the right pane on every drop-down. It adds a disabled heading, then one item per
    ''' recent file that still exists, newest first. Each item shows the file name, carries the full
    ''' path as its tooltip and is tagged as a recent file.
    ''' </summary>
    Private Sub RibbonApplicationMenu1_DropDown(sender As Object, e As EventArgs) Handles RibbonApplicationMenu1.DropDown
        Me.RibbonApplicationMenu1.RightPaneItems.Clear()

        Dim p As New RibbonListItem(New RibbonButton(Lr(1411, "Progetti recenti")))
        Me.RibbonApplicationMenu1.RightPaneItems.Add(p)

        p.Enabled = False

        For Each recentFile As String In GetRecentiChecked()
            Dim f As New RibbonListItem(New RibbonButton(System.IO.Path.GetFileName(recentFile)))
            f.ToolTip = recentFile
            f.Tag = Module_Tag.TAG_FileRecenti
            p = f

            ' Clicks go through RecentClick to RibbonExecute, which gets the clicked item as
            ' sender.
            AddHandler p.Click, AddressOf RecentClick
            Me.RibbonApplicationMenu1.RightPaneItems.Add(p)
        Next

    End Sub

    Private Sub RecentClick(sender As Object, e As EventArgs)
        RibbonExecute(sender, e)
    End Sub

    ''' <summary>
    ''' Returns the saved recent paths that still exist, newest first. Each check waits at most
    ''' about 200 ms, so ten unreachable paths can delay the menu by about two seconds. An empty
    ''' setting gives an empty array.
    ''' </summary>
    Public Function GetRecentiChecked() As String()
        If My.Settings.Recenti Is Nothing Then My.Settings.Recenti = New System.Collections.Specialized.StringCollection

        Dim l(-1) As String

        For Each fp As String In My.Settings.Recenti
            Dim s As New CancellationTokenSource
            ' The token cancels the task only if it has not started yet. Once FileExists is
            ' running, only Wait(200) limits how long the caller waits.
            s.CancelAfter(200)
            ' The existence check runs as a task. A check that faults, is cancelled or does not
            ' finish within the wait is left out.
            Dim t = Task(Of Boolean).Run(Function()
                                             Return My.Computer.FileSystem.FileExists(fp)
                                         End Function, s.Token)
            Try
                If t.Wait(200) AndAlso t.Result Then
                    ' Grows the array by one slot per existing path. For example, the starting
                    ' l(-1) has length 0, so ReDim l(0) gives length 1, and the path is stored at
                    ' index 0.
                    ReDim Preserve l(l.Length)
                    l(l.Length - 1) = fp
                End If
            Catch ex As Exception
            End Try
        Next

        ' AggiungiRecente appends, so the settings hold paths oldest first. Reversing the array
        ' puts the most recent first.
        Array.Reverse(l)

        Return l

    End Function

    ''' <summary>
    ''' Records a path as the most recent project and saves the settings at once. For a full list
    ''' A–J, adding K drops A and appends K. Adding C removes C and appends it again, so the count
    ''' stays at 10. StringCollection.Contains compares strings case-sensitively.
    ''' </summary>
    Public Sub AggiungiRecente(path As String)
        If My.Settings.Recenti Is Nothing Then My.Settings.Recenti = New System.Collections.Specialized.StringCollection
        With My.Settings.Recenti
            If .Count = 10 AndAlso Not .Contains(path) Then
                .RemoveAt(0)
            End If
            If .Contains(path) Then
                .Remove(path)
            End If
            .Add(path)
        End With
        My.Settings.Save()
    End Sub

#End Region

#Region "Altro"

    Friend Sub AggiornaCoordinateStatusBar(x As Single, y As Single)
        ' The two coordinates are formatted with one numeric format string and placed into a
        ' template. Both strings come from sf.
        Me.Status_Coords.Text = String.Format(sf(127181), x.ToString(sf(127218)), y.ToString(sf(127218)))
    End Sub

    Friend Sub AggiornaToolStatusBar(toolName As String)
        Me.Status_Tool.Text = toolName
    End Sub

    Private Sub RibbonButton2_Click(sender As Object, e As EventArgs) Handles RibbonButton2.Click
        With New Form_Animazione(Me)
            .ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' When the newly selected tab holds a drawing or results form as its first control, focus
    ''' moves to that form's canvas so it receives keyboard input.
    ''' </summary>
    Private Sub ClosableTabControl1_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Not ClosableTabControl1.SelectedTab Is Nothing Then

            With ClosableTabControl1.SelectedTab
                If Not .Controls Is Nothing AndAlso .Controls.Count > 0 Then
                    If TypeOf .Controls(0) Is Form_Disegno Then
                        DirectCast(.Controls(0), Form_Disegno).Canvas1.Focus()
                    ElseIf TypeOf .Controls(0) Is Form_Risultati Then
                        DirectCast(.Controls(0), Form_Risultati).Canvas1.Focus()
                    End If
                End If
            End With

        End If
    End Sub

    ''' <summary>
    ''' After the main form closes, every MDI child except the drawing form is closed explicitly.
    ''' </summary>
    Private Sub MdiForm1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        For Each mdiChild As Form In Me.MdiChildren
            If Not mdiChild Is Me.Form_Disegno Then
                mdiChild.Close()
            End If
        Next
    End Sub

#End Region

End Class
