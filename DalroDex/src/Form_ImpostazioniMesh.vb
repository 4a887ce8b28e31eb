Imports Utility = DalroDex.Module_Utility

Partial Public Class Form_ImpostazioniMesh
    ''' <summary>
    ''' These fields keep the constructor values until OK is pressed, so after Cancel they still
    ''' hold the values passed in.
    ''' </summary>
    Public FattoreGradazione As Single
    Public NumeroElementiApprossimativo As Integer
    Public TipoMesh As MeshClass.MeshTypes
    Public TipoElementi As MeshClass.ElementTypes


    ''' <summary>
    ''' Dialog interno al programma che comunica le impostazioni della mesh con i rispettivi valori di default
    ''' </summary>
    ''' <param name="tipoMesh"></param>
    ''' <param name="tipoElementi"></param>
    ''' <param name="fattoreGradazione">Attualmente non viene utilizzato a causa di problemi col Rivara</param>
    ''' <param name="numeroElementiApprossimativo">
    ''' Ottengo quello reale*2, costruisco la mesh approssimata e, dopo la sua costruzione, viene generata la mesh reale
    ''' </param>
    Public Sub New(ByVal tipoMesh As MeshClass.MeshTypes,
                   ByVal tipoElementi As MeshClass.ElementTypes,
                   ByVal fattoreGradazione As Single,
                   ByVal numeroElementiApprossimativo As Integer)

        ' Questa chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()
        Utility.TranslateForm(Me)
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        Me.FattoreGradazione = fattoreGradazione
        Me.NumeroElementiApprossimativo = numeroElementiApprossimativo
        Me.TipoMesh = tipoMesh
        Me.TipoElementi = tipoElementi

        CB_TipoMesh.Items.Add(Utility.Lr(1113, "Regular triangular mesh"))
        CB_TipoMesh.Items.Add(Utility.Lr(1114, "Irregular triangular mesh"))
        ' Setting the index after the items are added raises SelectedIndexChanged, which sets the
        ' initial enabled state of the grading box. The regular entry is the graded mesh, the only
        ' type the gradation factor applies to; any other value selects the irregular entry.
        CB_TipoMesh.SelectedIndex = If(tipoMesh = MeshClass.MeshTypes.Graduato, 0, 1)
        CB_TipoElementi.Items.Add(String.Format(Utility.Lr(1115, "linear {0} nodes elements"), 3))
        CB_TipoElementi.Items.Add(String.Format(Utility.Lr(1115, "linear {0} nodes elements"), 6))
        CB_TipoElementi.SelectedIndex = If(tipoElementi = MeshClass.ElementTypes.TriangoloCon3Nodi, 0, 1)
        TB_FattoreGradazione.Text = fattoreGradazione.ToString()
        TB_NAppElementi.Text = numeroElementiApprossimativo.ToString
    End Sub

    Private Sub B_Ok_Click(ByVal sender As System.Object,
                           ByVal e As System.EventArgs) Handles _
        B_Ok.Click
        Dim numeroElementi As Integer
        Try
            numeroElementi = CInt(TB_NAppElementi.Text)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            TB_NAppElementi.Focus()
            Exit Sub
        End Try
        ' Index 0 and 1 must match the order of the Items.Add calls in the constructor.
        Me.TipoMesh = DirectCast(If(CB_TipoMesh.SelectedIndex = 0, MeshClass.MeshTypes.Graduato, MeshClass.MeshTypes.Uniforme), MeshClass.MeshTypes)
        Me.TipoElementi = DirectCast(If(CB_TipoElementi.SelectedIndex = 0, MeshClass.ElementTypes.TriangoloCon3Nodi, MeshClass.ElementTypes.TriangoloCon6Nodi), MeshClass.ElementTypes)
        Me.FattoreGradazione = CSng(ValR(TB_FattoreGradazione.Text))
        ' Empty or non-numeric text was rejected above, before any field was overwritten; the
        ' dialog stays open with the box focused.
        Me.NumeroElementiApprossimativo = numeroElementi
        ' Neither button has a DialogResult of its own, so this line is what closes the modal
        ' dialog.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub B_Annulla_Click(ByVal sender As System.Object,
                                ByVal e As System.EventArgs) Handles _
        B_Annulla.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub CB_TipoMesh_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_TipoMesh.SelectedIndexChanged
        TB_FattoreGradazione.Enabled = CB_TipoMesh.SelectedIndex = 0
    End Sub
End Class
