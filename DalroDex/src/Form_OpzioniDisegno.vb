''' <summary>
''' Dialog that edits the shared drawing options held in Module_Dati.opzioniDisegno: which model
''' items are drawn, text and symbol sizes, the distributed-load scale factor and the colour of each
''' item type. The constructor translates the form, disables the two numbering checkboxes and then
''' loads the current option values into the controls. OK copies every control back into the
''' options, keeps each size positive and flags the current file as modified. Cancel only closes the
''' dialog, so the options stay as they were. Each colour swatch keeps its colour in its own
''' BackColor until OK copies it back.
''' </summary>
Public Class Form_OpzioniDisegno

    Sub New()
        '     Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        Call TranslateForm(Me)

        '     Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        CB_NumeroNodi.Enabled = False
        ' Both boxes start disabled. Setting CB_Nodi or CB_ElementiPiani in DataToGui raises
        ' CheckedChanged only if the value actually changes, and only that event enables them
        ' again.
        CB_NumeroElementiPiani.Enabled = False
        Call DataToGui()
    End Sub
    Private Sub DataToGui()
        Dim opzD As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno
        With opzD
            CB_Nodi.Checked = .OD_Nodi
            CB_NumeroNodi.Checked = .OD_TestiNodi
            CB_ElementiPiani.Checked = .OD_ElementiPiani
            CB_NumeroElementiPiani.Checked = .OD_TestiElementiPiani
            CB_NodiFissi.Checked = .OD_NodiFissi
            CB_VincoliIdraulici.Checked = .OD_VincoliIdraulici
            CB_SpostamentiAssegnati.Checked = .OD_SpostamentiAssegnati
            CB_MolleElastiche.Checked = .OD_MolleElastiche
            CB_AccelerazioniAssegnate.Checked = .OD_AccelAssegnate
            CB_Geosintetici.Checked = .OD_Geosintetici
            CB_Chiodi.Checked = .OD_Chiodi
            CB_ElementiLineari.Checked = .OD_ElementiLineari
            CB_CarichiNodali.Checked = .OD_CarichiNodali
            CB_CarichiDistribuiti.Checked = .OD_CarichiDistribuiti
            CB_CarichiIdraulici.Checked = .OD_CarichiIdraulici
            CB_Falda.Checked = .OD_Falda
            CB_Nodimonitorizzati.Checked = .OD_NodiMonitorizzati

            ' "n2" shows two decimals with the current culture's separators, so 1234.5 appears as
            ' "1,234.50" under en-US.
            TB_AltezzaTesti.Text = .AltezzaTesti.ToString("n2")
            TB_DiametroCerchi.Text = .DimensionePunti.ToString("n2")
            TB_LungFrecce.Text = .LunghezzaFrecce.ToString("n2")
            TB_GrandFrecce.Text = .GrandezzaFrecce.ToString("n2")
            ' "g" keeps the factor's significant digits instead of rounding them to two decimals
            ' like the sizes above.
            TB_FattoreCarichiDistribuiti.Text = .FattoreCarichiDistribuiti.ToString("g")
            CB_EvidenziaRegioni.Checked = .OD_Regioni

            Color_NodiFissi.BackColor = .ColoreNodiFissi
            Color_SpostamentiAssegnati.BackColor = .ColoreSpostamentiAssegnati
            Color_MolleElastiche.BackColor = .ColoreMolleElastiche
            Color_AccAssegnate.BackColor = .ColoreAccelerazioniAssegnate
            Color_ContorniSmorzanti.BackColor = .ColoreContorniSmorzanti
            Color_VincoliIdraulici.BackColor = .ColoreVincoliIdraulici
            Color_CarichiNodali.BackColor = .ColoreCarichiNodali
            Color_CarichiDistribuiti.BackColor = .ColoreCarichiDistribuiti
            Color_CarichiDinamici.BackColor = .ColoreCarichiDinamici
            Color_CarichiIdraulici.BackColor = .ColoreCarichiIdraulici
            Color_Nodimonitorizzati.BackColor = .ColoreNodimonitorizzati
        End With
        ' Clears only the local variable.
        opzD = Nothing
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        ' Set whenever OK is pressed, even if no value was changed.
        MdiForm1.gestoreFileCorrente.FileModificato = True
        Dim opzD As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno
        With opzD
            .OD_Nodi = CB_Nodi.Checked
            .OD_TestiNodi = CB_NumeroNodi.Checked
            .OD_ElementiPiani = CB_ElementiPiani.Checked
            .OD_TestiElementiPiani = CB_NumeroElementiPiani.Checked
            .OD_NodiFissi = CB_NodiFissi.Checked
            .OD_VincoliIdraulici = CB_VincoliIdraulici.Checked
            .OD_SpostamentiAssegnati = CB_SpostamentiAssegnati.Checked
            .OD_MolleElastiche = CB_MolleElastiche.Checked
            .OD_AccelAssegnate = CB_AccelerazioniAssegnate.Checked
            .OD_Geosintetici = CB_Geosintetici.Checked
            .OD_Chiodi = CB_Chiodi.Checked
            .OD_ElementiLineari = CB_ElementiLineari.Checked
            .OD_CarichiNodali = CB_CarichiNodali.Checked
            .OD_CarichiDistribuiti = CB_CarichiDistribuiti.Checked
            .OD_CarichiIdraulici = CB_CarichiIdraulici.Checked
            .OD_Falda = CB_Falda.Checked
            .OD_NodiMonitorizzati = CB_Nodimonitorizzati.Checked

            .AltezzaTesti = ValR(TB_AltezzaTesti.Text)
            ' A size of zero or less is replaced by 0.1. For example, "0" or "-3" becomes 0.1,
            ' while "0.05" is kept.
            If .AltezzaTesti <= 0 Then .AltezzaTesti = 0.1F
            .DimensionePunti = ValR(TB_DiametroCerchi.Text)
            If .DimensionePunti <= 0 Then .DimensionePunti = 0.1F
            .LunghezzaFrecce = ValR(TB_LungFrecce.Text)
            If .LunghezzaFrecce <= 0 Then .LunghezzaFrecce = 0.1F
            .GrandezzaFrecce = ValR(TB_GrandFrecce.Text)
            If .GrandezzaFrecce <= 0 Then .GrandezzaFrecce = 0.1F
            ' The same floor of 0.1 applies to the load factor, so it can never be zero or
            ' negative.
            .FattoreCarichiDistribuiti = ValR(TB_FattoreCarichiDistribuiti.Text)
            If .FattoreCarichiDistribuiti <= 0 Then .FattoreCarichiDistribuiti = 0.1F
            .OD_Regioni = CB_EvidenziaRegioni.Checked

            .ColoreNodiFissi = Color_NodiFissi.BackColor
            .ColoreSpostamentiAssegnati = Color_SpostamentiAssegnati.BackColor
            .ColoreMolleElastiche = Color_MolleElastiche.BackColor
            .ColoreAccelerazioniAssegnate = Color_AccAssegnate.BackColor
            .ColoreContorniSmorzanti = Color_ContorniSmorzanti.BackColor
            .ColoreVincoliIdraulici = Color_VincoliIdraulici.BackColor
            .ColoreCarichiNodali = Color_CarichiNodali.BackColor
            .ColoreCarichiDistribuiti = Color_CarichiDistribuiti.BackColor
            .ColoreCarichiDinamici = Color_CarichiDinamici.BackColor
            .ColoreCarichiIdraulici = Color_CarichiIdraulici.BackColor
            .ColoreNodimonitorizzati = Color_Nodimonitorizzati.BackColor
        End With
        opzD = Nothing
        ' Assigning DialogResult closes a form shown with ShowDialog and returns OK to the caller.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub B_Annulla_Click(sender As Object, e As EventArgs) Handles B_Annulla.Click
        ' Nothing has been written to the options yet, so cancelling leaves them unchanged.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub CB_Nodi_CheckedChanged(sender As Object, e As EventArgs) Handles CB_Nodi.CheckedChanged
        ' Numbering is only offered when the nodes themselves are drawn. A disabled box keeps its
        ' checked state, and OK still writes that state back.
        CB_NumeroNodi.Enabled = CB_Nodi.Checked
    End Sub

    Private Sub CB_ElementiPiani_CheckedChanged(sender As Object, e As EventArgs) Handles CB_ElementiPiani.CheckedChanged
        CB_NumeroElementiPiani.Enabled = CB_ElementiPiani.Checked
    End Sub

    ''' <summary>
    ''' A single handler serves all eleven colour swatches. sender is used late-bound, so every
    ''' control listed here must expose BackColor.
    ''' </summary>
    Private Sub Color_NodiFissi_Click(sender As Object, e As EventArgs) Handles Color_CarichiDistribuiti.Click, Color_CarichiDinamici.Click, Color_CarichiIdraulici.Click, Color_CarichiNodali.Click, Color_SpostamentiAssegnati.Click, Color_VincoliIdraulici.Click, Color_NodiFissi.Click, Color_MolleElastiche.Click, Color_ContorniSmorzanti.Click, Color_AccAssegnate.Click, Color_Nodimonitorizzati.Click
        Using ColorD As New ColorDialog
            ' The dialog opens on the swatch's current colour. If the user cancels, that colour is
            ' left as it was.
            ColorD.Color = sender.BackColor
            If ColorD.ShowDialog = DialogResult.OK Then sender.BackColor = ColorD.Color
        End Using
    End Sub
End Class
