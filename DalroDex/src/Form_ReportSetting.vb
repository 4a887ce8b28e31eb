' Builds the report options dialog: a checkable tree of report sections, a grid of stored RSL
' spectra in RSL2D mode, and a button that starts or stops report generation. The constructor
' fills the tree, partly by opening the input and numeric-results forms hidden and copying their
' trees, then checks every node. On click, the checked nodes are collected into a RobaStampabile
' and passed with a save path and cancellation token to ReportXMLGenerator, whose events drive the
' progress bar. A second click while generation runs cancels it through InterrompiCalcolo, which
' shares threadGenerazione, cts and interruzioneManuale with the click handler.
Imports System.Threading
Imports DalroDex.Module_Utility
Imports C1
Imports C1.Win.FlexGrid

''' <summary>
''' Finestra di opzioni per personalizzare la generazione del report.
''' </summary>
Public Class Form_ReportSetting
    Private threadGenerazione As Threading.Thread
    Private interruzioneManuale As Boolean
    ''' <summary>
    ''' Replaced on every run, so each generation has its own token; InterrompiCalcolo cancels the
    ''' current one.
    ''' </summary>
    Private cts As CancellationTokenSource
    Private token As CancellationToken
    ''' <summary>
    ''' Rebuilt on each right click over the spectra grid, so it only ever holds the delete item.
    ''' </summary>
    Private ContextMenuStrip As New ContextMenuStrip

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        Module_Utility.TranslateForm(Me)
        CheckBox1.Checked = True
        CustomProgressBar1.CustomText = Lr(Tag)

        ' If the main MDI form is not open, the input and numeric-results sections get no
        ' subtopics.
        Dim Mainform As MdiForm1 = Nothing
        For Each frm In Application.OpenForms
            If frm.GetType() = GetType(MdiForm1) Then
                Mainform = frm
                Exit For
            End If
        Next

        'Aggiugno le categorie principali della relazione
        With CustomTreeView1.Nodes
            ' TreeNodeCollection.Add(key, text) sets Name to the key, so every top section is
            ' named "Relazione" and B_Calcola_Click tells them apart only by their translated
            ' Text.
            .Add("Relazione", Lr(1529))
            .Add("Relazione", Lr(1546))
            Dim n As TreeNode = .Add("Relazione", Lr(1521))

            'Aggiungo argomenti dentro Dati input
            If Mainform IsNot Nothing Then
                ' Show raises the form's Load event before its tree and tables are read; the form
                ' is then closed and disposed once copied.
                Dim sap As New Form_Dati(Mainform)
                sap.WindowState = FormWindowState.Minimized
                sap.Show()
                sap.Hide()

                For Each nodo As TreeNode In sap.TreeView1.Nodes
                    Dim ch As TreeNode = n.Nodes.Add("Relazione(child)", nodo.Text)

                    For Each nodo1 As TreeNode In nodo.Nodes
                        Dim g = sap.GetTabella(nodo1)
                        ' Only subtopics with data rows are listed: a table with 3 rows of which 1
                        ' is fixed has 2 data rows and is added, one with only its header is
                        ' skipped.
                        If (g.Rows.Count - g.Rows.Fixed) > 0 Then
                            ch.Nodes.Add("Relazione(child)", nodo1.Text)
                        End If
                        g = Nothing
                    Next
                Next
                sap.Close()
                sap.Dispose()
            End If

            .Add("Relazione", Lr(1547))
            n = .Add("Relazione", Lr(1213))
            ' The internal-forces child exists only when the model has at least one geosynthetic,
            ' nail or linear element, so this section has zero or one child.
            If (geosintetici.Count + chiodi.Count + elementiLineari.Count) > 0 Then
                n.Nodes.Add("Relazione(child)", Lr(1591))
            End If

            n = .Add("Relazione", Lr(1351))
            If Mainform IsNot Nothing Then
                Dim sar As New Form_RisultatiNumerici(risultati.RisultatiCore, Nothing)
                sar.WindowState = FormWindowState.Minimized
                sar.Show()
                sar.Hide()

                For Each nodo As TreeNode In sar.TreeView1.Nodes
                    Dim ch As TreeNode = n.Nodes.Add("Relazione(child child)", nodo.Text)

                    For Each nodo1 As TreeNode In nodo.Nodes
                        ch.Nodes.Add("Relazione(child child)", nodo1.Text)
                    Next
                Next
                sar.Close()
                sar.Dispose()
            End If

            ' The spectra section and its grid exist only in RSL2D mode; otherwise the grid's row
            ' is collapsed to zero height.
            If SoftwareMode = SoftwareModes.RSL2D Then
                .Add("Relazione", Lr(1544))
                CaricaSpettriRSL()
            Else
                TableLayoutPanel1.RowStyles(1).Height = 0
            End If
        End With
        CustomTreeView1.ExpandAll()
        CustomTreeView1.CheckBoxes = True
        CustomTreeView1.HideSelection = True
        ' Every node starts checked, so the default is the complete report.
        CheckAllNodes(CustomTreeView1.Nodes)
    End Sub

    Private Sub CaricaSpettriRSL()
        ' Resetting to the header row first clears old data rows before the grid is resized, which
        ' lets RimuoviSpettroRSL reload the grid after a deletion.
        fgSpettri.Rows.Count = 1
        SetFGridProperties(fgSpettri, True)
        ' One header row plus one per spectrum: 4 snapshots give 5 rows, with row r showing
        ' snapshot r - 1.
        fgSpettri.Rows.Count = risultati.snapshotsSpettriRSL.Count + 1
        fgSpettri.Cols.Count = 2

        fgSpettri(0, 0) = Lr(1015)
        fgSpettri(0, 1) = Lr(1028)

        For r = 1 To risultati.snapshotsSpettriRSL.Count
            fgSpettri(r, 0) = r
            fgSpettri(r, 1) = risultati.snapshotsSpettriRSL(r - 1).Nome
        Next

        fgSpettri.SelectionMode = SelectionModeEnum.Row
        fgSpettri.Cols.Fixed = 1
        fgSpettri.AllowEditing = False
    End Sub

    Private Sub B_Calcola_Click(sender As Object, e As EventArgs) Handles B_Calcola.Click
        ' The same button starts and stops; while a run is alive, a click cancels it instead.
        If threadGenerazione IsNot Nothing AndAlso threadGenerazione.IsAlive Then
            InterrompiCalcolo()
            Exit Sub
        End If

        B_Calcola.Text = Lr(1188)
        interruzioneManuale = False

        Dim cosaGeneriamo As New RobaStampabile

        'Controllo cosa è stato richiesto che generi
        For Each nodo As TreeNode In CustomTreeView1.Nodes
            ' The Text comparisons must use the same Lr ids as the constructor, or a section is
            ' silently ignored and its flag stays False.
            If nodo.Name = "Relazione" Then
                Dim nn = nodo.Text
                If nn = Lr(1529) Then
                    cosaGeneriamo.Copertina = nodo.Checked
                ElseIf nn = Lr(1546) Then
                    cosaGeneriamo.CenniTeorici = nodo.Checked
                ElseIf nn = Lr(1521) Then 'dati input
                    cosaGeneriamo.DatiInput = nodo.Checked
                    If nodo.Checked Then
                        For Each childNodo As TreeNode In nodo.Nodes
                            If childNodo.Checked Then
                                ' Nodi_DatiInput is flat: each checked section's text is followed
                                ' by the texts of its checked subtopics, and unchecked sections
                                ' contribute nothing even if their children are checked.
                                cosaGeneriamo.Nodi_DatiInput.Add(childNodo.Text)
                                For Each scs As TreeNode In childNodo.Nodes
                                    If scs.Checked Then cosaGeneriamo.Nodi_DatiInput.Add(scs.Text)
                                Next
                            End If
                        Next
                    End If
                ElseIf nn = Lr(1547) Then 'impostazioni analisi
                    cosaGeneriamo.ImpostazioniAnalisi = nodo.Checked
                ElseIf nn = Lr(1213) Then 'plot risultati
                    cosaGeneriamo.PlotRisultati = nodo.Checked
                    If nodo.Checked Then
                        For Each childNodo As TreeNode In nodo.Nodes
                            ' The last child's state wins; the constructor adds at most one child
                            ' here, so this is just the internal-forces node.
                            cosaGeneriamo.PlotRisultati_ForzeInterne = childNodo.Checked
                        Next
                    End If
                ElseIf nn = Lr(1351) Then 'risultati numerici
                    cosaGeneriamo.RisultatiNumerici = nodo.Checked
                    If nodo.Checked Then
                        For Each childNodo As TreeNode In nodo.Nodes
                            If childNodo.Checked Then
                                cosaGeneriamo.Nodi_RisultatiNumerici.Add(childNodo.Text)
                                For Each scs As TreeNode In childNodo.Nodes
                                    If scs.Checked Then cosaGeneriamo.Nodi_RisultatiNumerici.Add(scs.Text)
                                Next
                            End If
                        Next
                    End If
                ElseIf nn = Lr(1544) Then 'spettri rsl
                    cosaGeneriamo.SpettriRSL = nodo.Checked
                End If
            End If
        Next

        cts = New CancellationTokenSource()
        token = cts.Token

        Dim sbraIt As String = Nothing
        Dim sbraEN As ReportXMLGenerator
        Dim Errore As Exception
        ' The save dialog and the report generation both run on the UI thread, invoked from this one:
        ' Mono's Windows Forms is not safe for controls made or used elsewhere. Any exception is kept
        ' in Errore and reported once the loop ends.
        threadGenerazione = New Threading.Thread(Sub() Invoke(Sub()
                                                     Try
                                                         Using sfd As New SaveFileDialog
                                                             sfd.Filter = Lr(1530) & "|*.docx"
                                                             If sfd.ShowDialog = DialogResult.OK Then
                                                                 sbraIt = sfd.FileName
                                                             Else
                                                                 ' Leaving the lambda here keeps sbraIt Nothing, so
                                                                 ' no report is generated and no file is opened
                                                                 ' afterwards.
                                                                 Exit Sub
                                                             End If
                                                         End Using

                                                         If sbraIt IsNot Nothing Then
                                                             'STAMPA RELAZIONE
                                                             sbraEN = New ReportXMLGenerator(sbraIt, cosaGeneriamo)
                                                             ' InitializationComplete sets the bar's maximum to
                                                             ' the step count, StartingStep shows the step name,
                                                             ' EndingStep advances by one, GenerationEnded fills
                                                             ' the bar.
                                                             AddHandler sbraEN.InitializationComplete_Event, AddressOf ReportInizializzato
                                                             AddHandler sbraEN.StartingStep_Event, AddressOf InizioGenerazioneArgomento
                                                             AddHandler sbraEN.EndingStep_Event, AddressOf FineGenerazioneArgomento
                                                             AddHandler sbraEN.GenerationEnded_Event, AddressOf FineReport
                                                             sbraEN.GeneraRelazione(token)
                                                         End If
                                                     Catch ex As Exception
                                                         Errore = ex
                                                     End Try
                                                 End Sub))
        threadGenerazione.IsBackground = True
        ' IsBackground lets the process exit even if generation is still running.
        threadGenerazione.SetApartmentState(ApartmentState.STA)
        ' The worker thread only marshals the work onto the UI thread through Invoke and waits
        ' there until it returns, so the thread ends when generation ends.
        threadGenerazione.Start()

        'Aspetto che il thread muoia
        While threadGenerazione.IsAlive
            ' Pumping messages is what lets the Invoke call run on the UI thread; blocking here
            ' instead would leave the worker waiting on a thread that never processes its request.
            ' It also keeps the button clickable so a run can be cancelled.
            Application.DoEvents()
        End While

        ' After a manual stop InterrompiCalcolo has already reset the button and progress bar and
        ' told the user, so nothing more is done here.
        If Not interruzioneManuale Then
            If sbraEN IsNot Nothing Then
                ' Handlers are detached so the generator no longer references this form's methods.
                RemoveHandler sbraEN.InitializationComplete_Event, AddressOf ReportInizializzato
                RemoveHandler sbraEN.StartingStep_Event, AddressOf InizioGenerazioneArgomento
                RemoveHandler sbraEN.EndingStep_Event, AddressOf FineGenerazioneArgomento
                RemoveHandler sbraEN.GenerationEnded_Event, AddressOf FineReport
            End If

            If Errore IsNot Nothing AndAlso Not interruzioneManuale Then
                ' On failure the button is restored and the dialog stays open, so the user can
                ' change options and retry.
                MessageBox.Show((Lr(1541) & Environment.NewLine & Environment.NewLine) + FormattaErrore(Errore), Nothing, MessageBoxButtons.OK, MessageBoxIcon.Error)
                B_Calcola.Text = Lr(B_Calcola.Tag)
                B_Calcola.Enabled = True
            Else
                If CheckBox1.Checked AndAlso sbraIt IsNot Nothing Then
                    Dim pi = New Diagnostics.ProcessStartInfo(sbraIt)
                    ' Shell execution opens the .docx with its associated application instead of
                    ' trying to run it as a program.
                    pi.UseShellExecute = True
                    Diagnostics.Process.Start(pi)
                End If

                ' DialogResult is set to OK on every path that reaches here without an error,
                ' including when the save dialog was cancelled.
                DialogResult = DialogResult.OK
            End If
        End If
    End Sub

    Private Sub FineGenerazioneArgomento(sender As Object)
        ' Counts up to the Max set in ReportInizializzato, one unit per finished step.
        CustomProgressBar1.Value += 1
    End Sub

    Private Sub FineReport(sender As Object)
        CustomProgressBar1.Value = CustomProgressBar1.Max
        CustomProgressBar1.CustomText = "Generazione completata"
    End Sub

    Private Sub InizioGenerazioneArgomento(sender As Object, e As String)
        CustomProgressBar1.CustomText = e
    End Sub

    Private Sub ReportInizializzato(sender As Object, e As Integer)
        CustomProgressBar1.Min = 0
        CustomProgressBar1.Max = e
        CustomProgressBar1.CustomText = "Avvio generazione report..."
    End Sub

    ''' <summary>
    ''' Carries the user's choices from the tree to ReportXMLGenerator: one flag per top section
    ''' plus flat lists of subtopic texts for input data and numeric results.
    ''' </summary>
    Public Class RobaStampabile
        Public Property Copertina As Boolean
        Public Property CenniTeorici As Boolean

        Public Property DatiInput As Boolean

        Public Nodi_DatiInput As New List(Of String)

        Public Property ImpostazioniAnalisi As Boolean

        Public Property PlotRisultati As Boolean
        Public Property PlotRisultati_ForzeInterne As Boolean

        Public Property RisultatiNumerici As Boolean
        Public Nodi_RisultatiNumerici As New List(Of String)

        Public Property SpettriRSL As Boolean
    End Class

    Private Sub fgSpettri_MouseClick(sender As Object, e As MouseEventArgs) Handles fgSpettri.MouseClick
        If e.Button = MouseButtons.Right Then
            ContextMenuStrip.Items.Clear()

            'TASTO ELIMINA
            Dim btn As New ToolStripMenuItem With {.Text = Lr(1470)}
            ' Delete is disabled when no grid row is selected.
            btn.Enabled = fgSpettri.Selection.IsValid
            AddHandler btn.Click, AddressOf RimuoviSpettroRSL
            ContextMenuStrip.Items.Add(btn)

            ContextMenuStrip.Show(MousePosition)
        End If
    End Sub

    Private Sub RimuoviSpettroRSL(sender As Object, e As EventArgs)
        ' Grid row r shows snapshot r - 1 because row 0 is the header: deleting row 3 removes
        ' index 2. The grid is then rebuilt from the remaining list.
        risultati.snapshotsSpettriRSL.RemoveAt(fgSpettri.Selection.r1 - 1)
        CaricaSpettriRSL()
    End Sub

    ''' <summary>
    ''' Recursive, so every depth of the tree is checked.
    ''' </summary>
    Private Sub CheckAllNodes(nodes As TreeNodeCollection)
        For Each node As TreeNode In nodes
            node.Checked = True
            If node.Nodes.Count > 0 Then
                CheckAllNodes(node.Nodes) ' Controllo ricorsivo dei figli
            End If
        Next
    End Sub

    ''' <summary>
    ''' Interrompe il calcolo se in corso.
    ''' </summary>
    ''' <returns>True se ha interrotto, false se il calcolo già non è in corso.</returns>
    Private Function InterrompiCalcolo() As Boolean
        If threadGenerazione IsNot Nothing AndAlso threadGenerazione.IsAlive Then
            'C'è un calcolo in corso --> lo interrompiamo
            B_Calcola.Enabled = False
            ' Set before cancelling so the click handler still waiting in its message loop sees it
            ' once the thread ends and skips its own completion and error handling.
            interruzioneManuale = True
            cts.Cancel()

            ' Aspetta che il thread finisca per evitare stati intermedi
            threadGenerazione.Join()
            B_Calcola.Text = Lr(B_Calcola.Tag)
            B_Calcola.Enabled = True
            ' Clears progress from the interrupted run before the next one starts.
            CustomProgressBar1.Value = 0
            Dim msg = Lr(1216)
            CustomProgressBar1.CustomText = msg
            MessageBox.Show(msg, Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        Else
            ' Nothing is running, so no state is changed.
            Return False
        End If
    End Function
End Class
