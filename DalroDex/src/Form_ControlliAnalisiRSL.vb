''' <summary>
''' Runs a fixed series of checks on shared model data (fasi, nodiFissi, accelerazioniAssegnate,
''' spostamentiAssegnati, contorniSmorzanti, carichiGravitazionali, materials of the mesh regions,
''' nodiMonitorizzati) and adds one row for each failed check, with an icon and a message. The icon
''' puts the row in one of three groups: fixable error, unfixable error or suggestion. Three
''' counters, kept in step with those icons, fill the summary labels and the correction button
''' caption. The correction button rewrites only the fixable cases in the shared collections, then
''' rebuilds the rows by running the same checks again. The three check boxes filter rows by the
''' icon each row was given when it was added.
''' </summary>
Public Class Form_ControlliAnalisiRSL

    Sub New()

        ' Chiamata richiesta dalla progettazione
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Call TranslateForm(Me)

        ' The rows are filled here, after InitializeComponent and TranslateForm, because the
        ' checks write into controls that InitializeComponent creates.
        Call RiempiGriglia()

    End Sub

#Region "RIEMPI GRID"

    Private Sub RiempiGriglia()

        ' Resetting the row count to zero makes each call rebuild the rows from scratch, so the
        ' call made after a correction does not append to the previous rows. Zero fixed rows means
        ' there is no header row.
        fg.Rows.Count = 0
        fg.Rows.Fixed = 0
        fg.Cols.Count = 2
        fg.Cols.Fixed = 0

        fg.AllowEditing = False
        fg.ExtendLastCol = True
        ' Column 0 holds only the status icon, and the last column stretches to hold the message.
        fg.Cols(0).Width = 18

        ' Each counter is paired with one icon: warning rows count in nErrore (fixable), error
        ' rows in nErroreNonRisolvibile, and info rows in nSuggerimento. Every block below must
        ' keep that pairing, or the filter and the labels will disagree.
        Dim nErrore As Integer = 0
        Dim nErroreNonRisolvibile As Integer = 0
        Dim nSuggerimento As Integer = 0

        ' Each block adds one row at index Rows.Count - 1, sets the icon in column 0 and the
        ' message in column 1, and increments the counter that belongs to that icon.
        If Not Check_NumeroStage() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageWarning.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1650, "Modificato il numero di stage")
            nErrore += 1
        End If

        If Not Check_NodiFissiPresenti() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageError.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1651, "Nessun nodo fisso definito")
            nErroreNonRisolvibile += 1
        End If

        If Not Check_NodiFissiPrimoStage() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageWarning.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1652, "Modificata la fase di attivazione di almeno un nodo fisso")
            nErrore += 1
        End If

        If Not Check_DisposizioneNodiFissi() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageInfo.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1653, "Sono presenti dei nodi fissi disposti sugli elementi")
            nSuggerimento += 1
        End If

        If Not Check_AccelerazioniPresenti() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageError.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1654, "Nessuna accelerazione assegnata")
            nErroreNonRisolvibile += 1
        End If

        If Not Check_AccelerazioniSecondoStage() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageWarning.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1655, "Modificata la fase di attivazione di almeno un'accelerazione")
            nErrore += 1
        End If

        If Not Check_DisposizioneAccelerazioni() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageInfo.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1656, "Sono presenti delle accelerazioni disposte sugli elementi")
            nSuggerimento += 1
        End If

        If Not Check_SpostamentiPresenti() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageError.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1657, "Nessuno spostamento imposto")
            nErroreNonRisolvibile += 1
        End If

        If Not Check_SpostamentiSoloSecondoStage() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageWarning.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1658, "Modificata la fase di attivazione di almeno uno spostamento")
            nErrore += 1
        End If

        If Not Check_DisposizioneSpostamenti() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageInfo.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1659, "Sono presenti degli spostamenti disposti sugli elementi")
            nSuggerimento += 1
        End If


        If Not Check_ContorniPresenti() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageError.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1660, "Nessun contorno smorzante assegnata")
            nErroreNonRisolvibile += 1
        End If

        If Not Check_ContorniSmorzantiSoloSecondoStage() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageWarning.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1661, "Modificata la fase di attivazione di almeno un contorno smorzante")
            nErrore += 1
        End If

        If Not Check_DisposizioneContorniSmorzanti() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageInfo.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1662, "Sono presenti dei contorni smorzanti disposti sugli elementi")
            nSuggerimento += 1
        End If

        If Not Check_CarichiGravitazionaliSoloPrimoStage() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageWarning.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1663, "Carichi gravitazionali non modificati al primo stage.")
            nErrore += 1
        End If

        If Not Check_DatiMateriali() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageError.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1664, "Dati materiali non completi.")
            nErroreNonRisolvibile += 1
        End If

        If Not Check_ComportamentoMateriali() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageInfo.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1665, "Dati sul comportamento dei materiali non completi.")
            nSuggerimento += 1
        End If

        If Not Check_NodiMonitorizzatiPresenti() Then
            fg.Rows.Count += 1
            fg.SetCellImage(fg.Rows.Count - 1, 0, ImageInfo.Image)
            fg(fg.Rows.Count - 1, 1) = Lr(1666, "Non sono presenti punti di monitoraggio.")
            nSuggerimento += 1
        End If

        ' Row heights are fitted only after every row exists. The filter runs next, so the new
        ' rows follow the current check box states.
        fg.AutoSizeRows()

        Call MostraNascondiInGriglia()

        ' With no fixable errors, rows 3 and 4 of the layout panel collapse to zero height;
        ' otherwise they size to their content.
        If nErrore > 0 Then
            TableLayoutPanel1.RowStyles(3).SizeType = System.Windows.Forms.SizeType.AutoSize
            TableLayoutPanel1.RowStyles(4).SizeType = System.Windows.Forms.SizeType.AutoSize
        Else
            TableLayoutPanel1.RowStyles(3).SizeType = System.Windows.Forms.SizeType.Absolute
            TableLayoutPanel1.RowStyles(3).Height = 0
            TableLayoutPanel1.RowStyles(4).SizeType = System.Windows.Forms.SizeType.Absolute
            TableLayoutPanel1.RowStyles(4).Height = 0
        End If

        L_Risolvibili.Text = String.Format("{0}", nErrore)
        L_NonRisolvibili.Text = String.Format("{0}", nErroreNonRisolvibile)
        L_Suggerimenti.Text = String.Format("{0}", nSuggerimento)
        ' The caption is a format string that takes the fixable count; with nErrore = 3 the
        ' pattern "Correggi {0} Errori" gives "Correggi 3 Errori".
        B_CorreggiErrori.Text = String.Format(Lr(B_CorreggiErrori.Tag, "Correggi {0} Errori"), nErrore)

    End Sub

    Private Shared Function Check_NumeroStage() As Boolean
        ' Passes only with exactly two stages; one stage and three stages both fail.
        Return fasi.Count = 2
    End Function

    Private Shared Function Check_NodiFissiPresenti() As Boolean
        Return (nodiFissi.Count > 0)
    End Function

    Private Shared Function Check_NodiFissiPrimoStage() As Boolean
        ' Every fixed node must have both FaseInizio and FaseFine at 0 or below; a value above 0
        ' in either field fails. An empty collection passes.
        For Each nf As NodoFisso In nodiFissi
            If nf.FaseInizio > 0 OrElse nf.FaseFine > 0 Then Return False
        Next
        Return True
    End Function

    Private Shared Function Check_DisposizioneNodiFissi() As Boolean
        Return False
    End Function

    Private Shared Function Check_AccelerazioniPresenti() As Boolean
        Return (accelerazioniAssegnate.Count > 0)
    End Function

    Private Shared Function Check_AccelerazioniSecondoStage() As Boolean
        For Each accelerazioneAssegnata In accelerazioniAssegnate
            ' Each assigned acceleration must start in stage 1 and end in stage 1 or later. For
            ' example, start 0 with end 1 fails, and so does start 1 with end 0.
            If accelerazioneAssegnata.FaseInizio <> 1 OrElse accelerazioneAssegnata.FaseFine < 1 Then Return False
        Next
        Return True
    End Function

    Private Shared Function Check_DisposizioneAccelerazioni() As Boolean
        Return False
    End Function

    Private Shared Function Check_SpostamentiPresenti() As Boolean
        Return spostamentiAssegnati.Count > 0
    End Function

    Private Shared Function Check_SpostamentiSoloSecondoStage() As Boolean
        ' Uses the same rule as the acceleration check: FaseInizio = 1 and FaseFine >= 1.
        For Each spostamento In spostamentiAssegnati
            If spostamento.FaseInizio <> 1 OrElse spostamento.FaseFine < 1 Then Return False
        Next
        Return True
    End Function

    Private Shared Function Check_DisposizioneSpostamenti() As Boolean
        Return False
    End Function

    Private Shared Function Check_ContorniPresenti() As Boolean
        Return contorniSmorzanti.Count > 0
    End Function

    Private Shared Function Check_ContorniSmorzantiSoloSecondoStage() As Boolean
        ' Uses the same stage-1 rule as the accelerations and displacements.
        For Each contornoSmorzante In contorniSmorzanti
            If contornoSmorzante.FaseInizio <> 1 OrElse contornoSmorzante.FaseFine < 1 Then Return False
        Next
        Return True
    End Function

    Private Shared Function Check_DisposizioneContorniSmorzanti() As Boolean
        Return False
    End Function

    Private Shared Function Check_CarichiGravitazionaliSoloPrimoStage() As Boolean
        ' Entry 0 must be all True and every later entry all False. For example, with entries
        ' {True, True} and {False, True}, the True at index 1 of entry 1 fails the check. An empty
        ' list passes.
        For i As Integer = 0 To carichiGravitazionali.Count - 1
            Dim carico As Boolean() = carichiGravitazionali(i)
            For Each element As Boolean In carico
                If i = 0 AndAlso Not element Then
                    Return False
                ElseIf i > 0 Then
                    If element Then Return False
                End If
            Next
        Next
        Return True
    End Function

    Private Shared Function Check_DatiMateriali() As Boolean
        ' Material ids are gathered once each from the regions. A material shared by several
        ' regions is checked only once, and materials no region uses are not checked at all.
        Dim idMateriali As New List(Of Integer)
        For Each regione As Regione In mesh.Regioni
            If Not idMateriali.Contains(regione.IDMaterial) Then idMateriali.Add(regione.IDMaterial)
        Next
        For Each idMateriale As Integer In idMateriali
            ' materiali is indexed directly by the region's IDMaterial. A zero in any of these
            ' numeric properties, or a blank DynamicProperties, fails the whole check.
            With materiali(idMateriale)
                If .ModuloElastico = 0 OrElse
                        .PesoUnitVolume = 0 OrElse
                        .GMax = 0 OrElse
                        .G0 = 0 OrElse
                        .RapportoSmorzamento = 0 OrElse
                        .OndeDiCompressioneVP = 0 OrElse
                        .OndeDiTaglioVS = 0 OrElse
                        String.IsNullOrWhiteSpace(.DynamicProperties) Then Return False
            End With
        Next
        Return True
    End Function

    Private Shared Function Check_ComportamentoMateriali() As Boolean
        Return False
    End Function

    Private Shared Function Check_NodiMonitorizzatiPresenti() As Boolean
        Return (nodiMonitorizzati.Count > 0)
    End Function

    ''' <summary>
    ''' Corrects only the fixable (warning) cases and leaves unfixable errors and suggestions as
    ''' they are. The stage count is corrected first, so the later steps that assign stage 1 work on
    ''' a model that has a second stage.
    ''' </summary>
    Private Sub B_CorreggiErrori_Click(sender As Object, e As EventArgs) Handles B_CorreggiErrori.Click

        If Not Check_NumeroStage() Then
            ' With one stage, a second Fase is added with a StatoRegione array sized to the region
            ' count, each entry left at its default. Stages beyond two are removed from the end.
            ' With zero stages neither branch runs, but the call below still runs.
            If fasi.Count = 1 Then
                Dim stati(mesh.Regioni.Count - 1) As StatoRegione
                fasi.Add(New Fase(stati))
            ElseIf fasi.Count > 2 Then
                Do While fasi.Count > 2
                    fasi.RemoveAt(fasi.Count - 1)
                Loop
            End If
            MdiForm1.CorrezioneDatiDopoModificaFasi(False)
        End If

        If Not Check_NodiFissiPrimoStage() Then
            For Each nf As NodoFisso In nodiFissi
                nf.FaseInizio = 0
                nf.FaseFine = 0
            Next
        End If

        ' Setting both start and end to 1 satisfies the check, which accepts any end of 1 or
        ' later; the same holds for the two blocks that follow.
        If Not Check_AccelerazioniSecondoStage() Then
            For Each accelerazioneAssegnata In accelerazioniAssegnate
                accelerazioneAssegnata.FaseInizio = 1
                accelerazioneAssegnata.FaseFine = 1
            Next
        End If

        If Not Check_SpostamentiSoloSecondoStage() Then
            For Each spostamento In spostamentiAssegnati
                spostamento.FaseInizio = 1
                spostamento.FaseFine = 1
            Next
        End If

        If Not Check_ContorniSmorzantiSoloSecondoStage() Then
            For Each contornoSmorzante In contorniSmorzanti
                contornoSmorzante.FaseInizio = 1
                contornoSmorzante.FaseFine = 1
            Next
        End If

        ' Writes True into every element of entry 0 and False into every later entry, which is
        ' exactly the pattern the gravitational load check requires.
        If Not Check_CarichiGravitazionaliSoloPrimoStage() Then
            For i As Integer = 0 To carichiGravitazionali.Count - 1
                For j As Integer = 0 To carichiGravitazionali(i).Count - 1
                    carichiGravitazionali(i)(j) = (i = 0)
                Next
            Next
        End If

        ' Running the checks again refreshes the rows, the counters, the panel rows and the button
        ' caption from the corrected data.
        Call RiempiGriglia()

    End Sub

    Private Sub CB_CheckedChanged(sender As Object, e As EventArgs) Handles CB_ErroriRisolvibili.CheckedChanged, CB_ErroriNonRisolvibili.CheckedChanged, CB_Suggerimenti.CheckedChanged
        Call MostraNascondiInGriglia()
    End Sub

    Private Sub MostraNascondiInGriglia()

        For i As Integer = 0 To fg.Rows.Count - 1
            ' Rows are matched by reference to the same Image objects used when the rows were
            ' added, so each row's visibility follows the check box for its group.
            If fg.GetCellImage(i, 0) Is ImageWarning.Image Then fg.Rows(i).Visible = CB_ErroriRisolvibili.Checked
            If fg.GetCellImage(i, 0) Is ImageError.Image Then fg.Rows(i).Visible = CB_ErroriNonRisolvibili.Checked
            If fg.GetCellImage(i, 0) Is ImageInfo.Image Then fg.Rows(i).Visible = CB_Suggerimenti.Checked
        Next

    End Sub

#End Region

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        ' When the form is shown as a modal dialog, setting DialogResult closes it and returns
        ' Cancel. Corrections already applied to the shared collections are not undone here.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        ' When the form is shown modally, this closes it and returns OK to the caller.
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
