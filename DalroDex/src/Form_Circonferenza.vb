''' <summary>
''' Dialog for a circle from two points: the first point is the centre and Distanza between the
''' points gives the radius. The dialog closes with OK only when the radius is positive and the
''' division count is at least 3.
''' </summary>
Public Class Form_Circonferenza
    Public Sub New(p1 As PointF, p2 As PointF)

        InitializeComponent()
        TranslateForm(Me)
        For Each mt As Materiale In materiali
            CB_Material.Items.Add(mt.Name)
        Next
        TB_x.Text = Math.Round(p1.X, 2).ToString
        TB_y.Text = Math.Round(p1.Y, 2).ToString
        TB_Raggio.Text = Math.Round(Distanza(p1.X, p1.Y, p2.X, p2.Y), 2).ToString
        TB_Divisioni.Text = sf(10701)
        ' If materiali is empty, setting index 0 on the empty list throws.
        CB_Material.SelectedIndex = 0
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        If ValR(TB_Raggio.Text) <= 0 Then
            MessageBox.Show(Lr(1010, "Inserire una Valore Positivo."), Lr(1011, "Errore"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If ValR(TB_Divisioni.Text) < 3 Then
            MessageBox.Show(Lr(1012, "Inserire un numero maggiore o uguale a 3"), Lr(1011, "Errore"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If


        ' Setting DialogResult closes the modal dialog; the caller reads the text boxes
        ' afterwards.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
