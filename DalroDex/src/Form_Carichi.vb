''' <summary>
''' Dialog that adds or replaces loads for the nodes selected by the caller and writes them straight
''' into the shared load collections. The constructor fills the type and phase combo boxes and
''' selects the type, which relabels the inputs through the type-change handler. OK checks the phase
''' range and values, then asks the current file manager whether editing may go on. It then replaces
''' any existing nodal, hydraulic or dynamic load on each node, or hands the first two nodes to the
''' distributed-load generator. Setting DialogResult closes the dialog.
''' </summary>
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Public Class Form_Carichi

	''' <summary>
	''' The constructor maps these values in order to CB_Tipologia indices 0 to 3, and the handlers
	''' below switch on those indices.
	''' </summary>
	Public Enum Tipologie
		Nodali
		Distribuiti
		Dinamici
		Idraulici
	End Enum

	''' <summary>
	''' Node ids the loads go on; the distributed case reads only the first two.
	''' </summary>
	Private selectedNodes As Integer()

	Sub New(tipologia As Tipologie, selectedNodes As Integer(), faseCorrente As Integer)
        InitializeComponent()
		TranslateForm(Me)
		' With no phases it returns before any combo box is filled or selected.
		If fasi.Count = 0 Then Return
        With CB_Tipologia.Items
            .Clear()
            .Add(Lr(1088, "Nodali"))
            .Add(Lr(1091, "Distribuiti"))
			.Add(Lr(1089, "Dinamici"))
		End With

        Me.selectedNodes = selectedNodes

        'Carica le fasi
        With CB_FaseA.Items
            ' Labels count from 1, but the stored phase is the zero-based SelectedIndex, so "Fase
            ' 1" is phase 0.
            For i As Integer = 1 To fasi.Count Step 1
                .Add(String.Format(Lr(1099, "Fase {0}"), i))
            Next
        End With
        CB_FaseA.SelectedIndex = faseCorrente

        With CB_FaseB.Items
            For i As Integer = 1 To fasi.Count Step 1
                .Add(String.Format(Lr(1099, "Fase {0}"), i))
            Next
        End With
        ' Defaults to the full phase range, e.g. 4 phases gives A = 0 and B = 3.
        CB_FaseA.SelectedIndex = 0
        CB_FaseB.SelectedIndex = CB_FaseB.Items.Count - 1
		' Setting SelectedIndex raises SelectedIndexChanged, which sets the input labels for that
		' type.
		Select Case tipologia
			Case Tipologie.Nodali
				CB_Tipologia.SelectedIndex = 0
			Case Tipologie.Distribuiti
				CB_Tipologia.SelectedIndex = 1
			Case Tipologie.Dinamici
				CB_Tipologia.SelectedIndex = 2
			Case Tipologie.Idraulici
				CB_Tipologia.SelectedIndex = 3
		End Select
    End Sub

	Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
		Dim s As String = Nothing
		Dim nCarico As Integer

		' Phases go from A to B inclusive, so A equal to B is allowed.
		If CB_FaseA.SelectedIndex > CB_FaseB.SelectedIndex Then
			s = Lr(1424, "La fase iniziale è maggiore della fase finale!")
		Else
			Select Case CB_Tipologia.SelectedIndex
				Case 0, 1, 3 'Nodali, distribuito, idraulico
					' Rejects input only when both boxes read zero; dynamic loads skip this check.
					If ValR(TB_Distr1.Text) = 0 AndAlso ValR(TB_Distr2.Text) = 0 Then
						s = Lr(1430, "Occorre inserire un valore valido.")
					End If
			End Select
		End If

		If s IsNot Nothing Then
			MessageBox.Show(s, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If

		' If this returns False, the dialog stays open and nothing is changed.
		If Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati Then Return

		nCarico = -1
		Select Case CB_Tipologia.SelectedIndex
			Case 0 'nodale
				For Each node As Integer In selectedNodes
					' The first load already on the node is removed, so a repeated OK replaces it
					' instead of adding a second one.
					nCarico = CercaCaricoNodale(node)
					If nCarico >= 0 Then
						'sovrascrive il carico
						carichiNodali.RemoveAt(nCarico)
					End If
					carichiNodali.Add(New CaricoNodale(node, ValR(TB_Distr1.Text), ValR(TB_Distr2.Text), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
				Next
			Case 1 'distribuito

				' With fewer than two nodes nothing is generated, yet the dialog still closes with
				' OK.
				If selectedNodes.Count > 1 Then
					Dim y1 As Single = ValR(TB_Distr1.Text)
					Dim y2 As Single = ValR(TB_Distr2.Text)
					Dim g As New GeneratoreCarichiDistribuiti(mesh.MeshType, carichiDistribuiti, nodi, elementiPiani)
					g.Genera(selectedNodes(0), selectedNodes(1), y1, y2, CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex)
				End If

			Case 3 'idraulico
				For Each node As Integer In selectedNodes
					nCarico = CercaCaricoIdraulico(node)
					If nCarico >= 0 Then
						'sovrascrive il carico
						carichiIdraulici.RemoveAt(nCarico)
					End If
					' Hydraulic loads store only the first value, since the second row is hidden.
					carichiIdraulici.Add(New CaricoIdraulico(node, ValR(TB_Distr1.Text), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
				Next

			Case 2 'dinamico
				For Each node As Integer In selectedNodes
					nCarico = CercaCaricoDinamico(node)
					If nCarico >= 0 Then
						'sovrascrive il carico
						carichiDinamici.RemoveAt(nCarico)
					End If
					carichiDinamici.Add(New CaricoDinamico(node, ValR(TB_Distr1.Text), ValR(TB_Distr2.Text), CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
				Next
		End Select

		' Setting DialogResult closes the modal dialog and reports success to the caller.
		Me.DialogResult = DialogResult.OK

	End Sub


	''' <summary>
	''' Returns the zero-based index of the first load on the node, or -1 if there is none; the
	''' counter starts at -1 so the first item gives 0.
	''' </summary>
	Private Function CercaCaricoDinamico(node As Integer) As Integer
		Dim nCarico As Integer = -1
		For Each car As CaricoDinamico In carichiDinamici
			nCarico += 1
			If car.NodeId = node Then Return nCarico
		Next
		Return -1
	End Function

	Private Function CercaCaricoIdraulico(node As Integer) As Integer
		Dim nCarico As Integer = -1
		For Each car As CaricoIdraulico In carichiIdraulici
			nCarico += 1
			If car.NodeID = node Then Return nCarico
		Next
		Return -1
	End Function

	Private Function CercaCaricoNodale(node As Integer) As Integer
		Dim nCarico As Integer = -1
		For Each car As CaricoNodale In carichiNodali
			nCarico += 1
			If car.NodeId = node Then Return nCarico
		Next
		Return -1
	End Function

	Private Sub CB_Tipologia_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Tipologia.SelectedIndexChanged
		Select Case CB_Tipologia.SelectedIndex
			Case 0 'Nodali
				TableLayoutPanel2.RowStyles(1).Height = 100
				labelA.Text = Lr(1151, "Fz")
				labelA2.Text = "kN"
				labelB.Text = Lr(1152, "Mz")
				labelB2.Text = "kN"
			Case 1 'distribuito
				TableLayoutPanel2.RowStyles(1).Height = 100
				labelA.Text = "y1"
				labelA2.Text = "kN/m"
				labelB.Text = "y2"
				labelB2.Text = "kN/m"
			Case 3 'idraulico
				' A height of 0 hides the second input row, because a hydraulic load takes a
				' single value.
				TableLayoutPanel2.RowStyles(1).Height = 0
				labelA.Text = Lr(1283, "Z")
				labelA2.Text = "m"
			Case 2 'dinamico
				TableLayoutPanel2.RowStyles(1).Height = 100
				labelA.Text = Lr(1281, "Kx")
				labelA2.Text = "kN"
				labelB.Text = Lr(1282, "Ky")
				labelB2.Text = "kN"
		End Select
	End Sub

	Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
		Me.DialogResult = Windows.Forms.DialogResult.Cancel
	End Sub
End Class
