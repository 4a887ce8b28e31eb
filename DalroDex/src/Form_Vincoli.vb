''' <summary>
''' Dialog that assigns one kind of constraint to a set of nodes over a range of phases. The
''' constructor fills the type, direction and phase combo boxes with localized text. Choosing a type
''' moves its group box into view and parks the others out of sight. On OK the input is checked
''' first. Then, only if the file-modification check agrees, each selected node's existing entry of
''' that kind is replaced in the shared list, and tributary lengths are recomputed for accelerations
''' or damping boundaries. The type is always recovered from the displayed text, so the combo items
''' and GetTipoSelezionato must use the same Lr calls.
''' </summary>
Public Class Form_Vincoli

    ''' <summary>
    ''' I nodi coinvolti nella costruzione del vincolo
    ''' </summary>
    Private selectedNodes As List(Of Integer)

    ''' <summary>
    ''' faseCorrente is a zero-based phase index assigned directly to CB_FaseA.SelectedIndex, so it
    ''' must lie within 0 to fasi.Count - 1. selectedNodes holds node IDs, which B_Ok_Click also
    ''' uses as indices into nodi.
    ''' </summary>
    Public Sub New(selectedNodes As List(Of Integer), faseCorrente As Integer)
        InitializeComponent()
        ' Shrinks the 565x580 designer layout to the left column only, measured on the controls as
        ' scaled to the font, so that it fits at any scale. The one group box in use is brought into
        ' view by moving it to gPosition.
        Me.ClientSize = New Size(B_Cancel.Right + GB_NodiFissi.Left, B_Cancel.Bottom + GB_NodiFissi.Left)
        gPosition = New Point(GB_NodiFissi.Location.X, GB_NodiFissi.Location.Y) 'la posizione del griupbox nodi fissi, è quella da usare di default, in quanto è quella che si vede nella progettazione

        Call TranslateForm(Me)

        Me.selectedNodes = selectedNodes

        With CB_Tipologia.Items
            .Add(Lr(1080, "Nodi fissi"))
            .Add(Lr(1145, "Spostamenti assegnati"))
            .Add(Lr(1146, "Molle"))
            ' Accelerations and damping boundaries are offered only in RSL2D mode, so in any other
            ' mode GetTipoSelezionato never returns those two types.
            If SoftwareMode = SoftwareModes.RSL2D Then
                .Add(Lr(1085, "Accelerazioni assegnate"))
                .Add(Lr(1284, "Contorni smorzanti"))
            End If

            .Add(Lr(1407, "Idraulica"))
        End With
        ' Setting the index raises SelectedIndexChanged, which places the group box at gPosition,
        ' so gPosition must already be assigned above.
        CB_Tipologia.SelectedIndex = 0

        ' For every directional combo, index 0 means free and index 1 constrained; B_Ok_Click
        ' reads the index, not the text.
        With CB_AccAssX.Items
            .Add(Lr(1483, "Libero"))
            .Add(Lr(1484, "Vincolato"))
        End With
        CB_AccAssX.SelectedIndex = 0
        With CB_AccAssY.Items
            .Add(Lr(1483, "Libero"))
            .Add(Lr(1484, "Vincolato"))
        End With
        CB_AccAssY.SelectedIndex = 0

        With CB_ContSmorzX.Items
            .Add(Lr(1483, "Libero"))
            .Add(Lr(1484, "Vincolato"))
        End With
        CB_ContSmorzX.SelectedIndex = 0
        With CB_ContSmorzY.Items
            .Add(Lr(1483, "Libero"))
            .Add(Lr(1484, "Vincolato"))
        End With
        CB_ContSmorzY.SelectedIndex = 0
        ' In B_Ok_Click index 0 (Elastica) is stored as ContornoSmorzante.Normali.Verticale and
        ' index 1 as Orizzontale.
        With CB_ContSmorzNormale.Items
            .Add(Lr(1648, "Elastica"))
            .Add(Lr(1649, "Viscosa"))
        End With
        CB_ContSmorzNormale.SelectedIndex = 0


        ' Item i - 1 shows phase i, so with three phases the list reads Fase 1 to Fase 3 and the
        ' stored phase bounds are the zero-based indices 0 to 2.
        With CB_FaseA.Items
            For i As Integer = 1 To fasi.Count
                .Add(String.Format(Lr(1099, "Fase {0}"), i))
            Next
        End With


        With CB_FaseB.Items
            For i As Integer = 1 To fasi.Count
                .Add(String.Format(Lr(1099, "Fase {0}"), i))
            Next
        End With

        CB_FaseA.SelectedIndex = faseCorrente
        ' The end phase defaults to the last one, so a new constraint runs from the current phase
        ' through the last phase.
        CB_FaseB.SelectedIndex = CB_FaseB.Items.Count - 1
    End Sub

    ''' <summary>
    ''' Any validation error shows a message and returns, leaving the dialog open with every
    ''' constraint list unchanged.
    ''' </summary>
    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        'leggo il vincolo che risulta selezionato nelle combobox 
        Dim ris As String = Nothing
        Dim tipoVincolo As TipiVincoli = GetTipoSelezionato()

        'controllo se le fasi sono congruenti
        If CB_FaseA.SelectedIndex > CB_FaseB.SelectedIndex Then
            ris = Lr(1424, "L'insieme delle fasi selezionate non è valido!")
        Else
            'verifichiamo che il vincolo selezionato non sia completamente nullo
            Select Case tipoVincolo
                Case TipiVincoli.NodiFissi
                    If Check_DirezioneX.Checked = False AndAlso Check_DirezioneY.Checked = False Then
                        ris = Lr(1423, "Il vincolo non può essere completamente nullo")
                    End If
                Case TipiVincoli.Molle
                    ' Springs count as empty only when both stiffnesses evaluate to zero; one
                    ' non-zero direction is enough to pass.
                    If ValR(TB_SpringsX.Text) = 0 AndAlso ValR(TB_SpringsY.Text) = 0 Then
                        ris = Lr(1430, "Il vincolo non può essere completamente nullo")
                    End If
            End Select
        End If

        If ris IsNot Nothing Then
            MessageBox.Show(ris, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If



        ' Constraints change only when this returns True. Otherwise nothing is written and no
        ' DialogResult is set, so the dialog stays open.
        If MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then

            Dim posizione As Integer = -1
            ' Each node keeps at most one entry per type. Any existing entry is removed before the
            ' new one is appended, so re-assigning a node replaces its constraint and moves it to
            ' the end of the list.
            For Each singoloNodo As Integer In selectedNodes
                Select Case tipoVincolo
                    Case TipiVincoli.NodiFissi
                        posizione = CercaNodoFissoDaID(singoloNodo)
                        If posizione >= 0 Then
                            nodiFissi.RemoveAt(posizione)
                        End If
                        nodiFissi.Add(New NodoFisso(singoloNodo, Check_DirezioneX.Checked, Check_DirezioneY.Checked, CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
                    Case TipiVincoli.SpostamentiAssegnati
                        posizione = CercaSpostamentiAssegnatiDaID(singoloNodo)
                        If posizione >= 0 Then
                            spostamentiAssegnati.RemoveAt(posizione)
                        End If
                        spostamentiAssegnati.Add(New SpostamentoAssegnato(singoloNodo, CB_DisplX.Checked, ValR(TB_PresDispX.Text), CB_DisplY.Checked, ValR(TB_PresDispY.Text), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
                    Case TipiVincoli.Molle
                        posizione = CercaMolleDaID(singoloNodo)
                        If posizione >= 0 Then
                            molleElastiche.RemoveAt(posizione)
                        End If
                        molleElastiche.Add(New MollaElastica(singoloNodo, ValR(TB_SpringsX.Text), ValR(TB_SpringsY.Text), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
                    Case TipiVincoli.AccelerazioniAssegnate
                        posizione = CercaAcceAssegnataDaID(singoloNodo)
                        If posizione >= 0 Then
                            accelerazioniAssegnate.RemoveAt(posizione)
                        End If
                        ' Index 0 of each direction combo maps to Free and any other index maps to
                        ' Load.
                        accelerazioniAssegnate.Add(New AccelerazioneAssegnata(singoloNodo, If(CB_AccAssX.SelectedIndex = 0, AccelerazioneAssegnata.TipiAccelerazione.Free, AccelerazioneAssegnata.TipiAccelerazione.Load), If(CB_AccAssY.SelectedIndex = 0, AccelerazioneAssegnata.TipiAccelerazione.Free, AccelerazioneAssegnata.TipiAccelerazione.Load), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
                    Case TipiVincoli.ContorniSmorzanti
                        posizione = CercaContSmorzDaID(singoloNodo)
                        If posizione >= 0 Then
                            contorniSmorzanti.RemoveAt(posizione)
                        End If
                        contorniSmorzanti.Add(New ContornoSmorzante(singoloNodo, If(CB_ContSmorzX.SelectedIndex = 0, ContornoSmorzante.TipiContorno.Free, ContornoSmorzante.TipiContorno.Load), If(CB_ContSmorzY.SelectedIndex = 0, ContornoSmorzante.TipiContorno.Free, ContornoSmorzante.TipiContorno.Load), If(CB_ContSmorzNormale.SelectedIndex = 0, ContornoSmorzante.Normali.Verticale, ContornoSmorzante.Normali.Orizzontale), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
                    Case TipiVincoli.Idraulica
                        posizione = cercaVincoloIdraulicoDaID(singoloNodo)
                        If posizione >= 0 Then
                            vincoliIdraulici.RemoveAt(posizione)
                        End If
                        ' When checked, the hydraulic value is the node's own Y coordinate, typed
                        ' as Variabile; otherwise it is the number entered in the total head box,
                        ' typed as Fisso.
                        If CheckBox1.Checked = True Then
                            vincoliIdraulici.Add(New VincoloIdraulico(singoloNodo, VincoloIdraulico.Tipologie.Variabile, nodi(singoloNodo).Y, CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
                        Else
                            vincoliIdraulici.Add(New VincoloIdraulico(singoloNodo, VincoloIdraulico.Tipologie.Fisso, ValR(TB_ValoreCaricoTotale.Text), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
                        End If

                End Select
            Next

            ' Tributary lengths are recomputed once, after every selected node has been added, and
            ' only for the two types that use them.
            If tipoVincolo = TipiVincoli.AccelerazioniAssegnate Then
                Call RicalcolaTributaryLengthAccelerazioni()
            ElseIf tipoVincolo = TipiVincoli.ContorniSmorzanti Then
                Call RicalcolaTributaryLengthContorniSmorzanti()
            End If
            ' Setting DialogResult closes the modal dialog and reports OK to the caller.
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Linear scan that returns the zero-based position of the first entry for the node, or -1 when
    ''' none matches; the counter starts at -1 so that the first element yields 0.
    ''' </summary>
    Private Function CercaAcceAssegnataDaID(ByVal nodo As Integer) As Integer
        Dim i As Integer = -1
        For Each ac As AccelerazioneAssegnata In accelerazioniAssegnate
            i += 1
            If ac.NodeId = nodo Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same first-match scan, over contorniSmorzanti.
    ''' </summary>
    Private Function CercaContSmorzDaID(ByVal nodo As Integer) As Integer
        Dim i As Integer = -1
        For Each ac As ContornoSmorzante In contorniSmorzanti
            i += 1
            If ac.NodeId = nodo Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same first-match scan, over vincoliIdraulici.
    ''' </summary>
    Private Function cercaVincoloIdraulicoDaID(ByVal nodo As Integer) As Integer
        Dim i As Integer = -1
        For Each ac As VincoloIdraulico In vincoliIdraulici
            i += 1
            If ac.NodeID = nodo Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same first-match scan, over molleElastiche.
    ''' </summary>
    Private Function CercaMolleDaID(ByVal nodo As Integer) As Integer
        Dim i As Integer = -1
        For Each ac As MollaElastica In molleElastiche
            i += 1
            If ac.NodeId = nodo Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same first-match scan, over spostamentiAssegnati.
    ''' </summary>
    Private Function CercaSpostamentiAssegnatiDaID(ByVal nodo As Integer) As Integer
        Dim i As Integer = -1
        For Each ac As SpostamentoAssegnato In spostamentiAssegnati
            i += 1
            If ac.NodeId = nodo Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same first-match scan, over nodiFissi.
    ''' </summary>
    Private Function CercaNodoFissoDaID(ByVal nodo As Integer) As Integer
        Dim i As Integer = -1
        For Each ac As NodoFisso In nodiFissi
            i += 1
            If ac.NodeId = nodo Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Maps the displayed text back to a type by comparing it with the same Lr strings used to fill
    ''' the combo; any text that matches none of them falls back to NodiFissi.
    ''' </summary>
    Private Function GetTipoSelezionato() As TipiVincoli
        Select Case CB_Tipologia.Text
            Case Lr(1080, "Nodi fissi")
                Return TipiVincoli.NodiFissi
            Case Lr(1145, "Spostamenti assegnati")
                Return TipiVincoli.SpostamentiAssegnati
            Case Lr(1146, "Molle")
                Return TipiVincoli.Molle
            Case Lr(1085, "Accelerazioni assegnate")
                Return TipiVincoli.AccelerazioniAssegnate
            Case Lr(1284, "Contorni smorzanti")
                Return TipiVincoli.ContorniSmorzanti
            Case Lr(1407, "Idraulica")
                Return TipiVincoli.Idraulica
            Case Else
                Return TipiVincoli.NodiFissi
        End Select
    End Function

    ''' <summary>
    ''' The map is rebuilt on every change. Because the form was shrunk to the left column, a box
    ''' moved to 1000,1000 lies outside the client area and cannot be seen.
    ''' </summary>
    Private Sub CB_Tipologia_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Tipologia.SelectedIndexChanged

        'sposto le varie griupbox che compongono i vari tipi di vincolo in modo da averne visualizzato solo uno
        Dim groupBoxDict As New Dictionary(Of TipiVincoli, GroupBox)
        groupBoxDict.Add(TipiVincoli.NodiFissi, GB_NodiFissi)
        groupBoxDict.Add(TipiVincoli.SpostamentiAssegnati, GB_PrescribedDisplacements)
        groupBoxDict.Add(TipiVincoli.Molle, GB_Springs)
        groupBoxDict.Add(TipiVincoli.AccelerazioniAssegnate, GB_Accel)
        groupBoxDict.Add(TipiVincoli.ContorniSmorzanti, GB_Contorni)
        groupBoxDict.Add(TipiVincoli.Idraulica, GB_Idraulica)

        'visualizzo il group box corretto in modo da avere già il form ridimensionato considerando che mostri solo quel groupbox
        Dim selectedType As TipiVincoli = GetTipoSelezionato()
        For Each myKey As TipiVincoli In groupBoxDict.Keys
            If myKey = selectedType Then
                groupBoxDict(myKey).Location = gPosition
            Else
                groupBoxDict(myKey).Location = New Point(1000, 1000) 'inserisco una posizione inesistente.
            End If
        Next

    End Sub

    ''' <summary>
    ''' The type is resolved from text rather than from the combo index, so this order need not
    ''' match the combo items, whose count differs by software mode.
    ''' </summary>
    Private Enum TipiVincoli
        NodiFissi
        SpostamentiAssegnati
        Molle
        AccelerazioniAssegnate
        ContorniSmorzanti
        Idraulica
    End Enum

    ''' <summary>
    ''' La posizione originale del groupbox nodi fissi, utilizzata perchè sembra avere la posizione più "bella" secondo me.
    ''' </summary>
    Private gPosition As Point

    ''' <summary>
    ''' Closes the dialog without touching any constraint list.
    ''' </summary>
    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' A checked box disables the prescribed X value and blanks it; B_Ok_Click still reads the text
    ''' and passes it along with the flag.
    ''' </summary>
    Private Sub CB_DisplX_CheckedChanged(sender As Object, e As EventArgs) Handles CB_DisplX.CheckedChanged
        TB_PresDispX.Enabled = Not CB_DisplX.Checked
        If TB_PresDispX.Enabled = False Then TB_PresDispX.Text = ""
    End Sub

    ''' <summary>
    ''' Same rule for the Y direction.
    ''' </summary>
    Private Sub CB_DisplY_CheckedChanged(sender As Object, e As EventArgs) Handles CB_DisplY.CheckedChanged
        TB_PresDispY.Enabled = Not CB_DisplY.Checked
        If TB_PresDispY.Enabled = False Then TB_PresDispY.Text = ""
    End Sub

    ''' <summary>
    ''' Only disables the total head box; its text is kept, but B_Ok_Click ignores it while the box
    ''' is checked.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        TB_ValoreCaricoTotale.Enabled = Not CheckBox1.Checked
    End Sub

End Class
