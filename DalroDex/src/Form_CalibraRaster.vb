''' <summary>
''' Dialog that reads a measured and a real distance through ValR and closes with OK only when both
''' are above zero.
''' </summary>
Public Class Form_CalibraRaster
    Public Property DistanzaMisurata As Single
    Public Property DistanzaReale As Single
    Private Sub B_Ok_Click(sender As System.Object, e As System.EventArgs) Handles B_Ok.Click
        DistanzaMisurata = ValR(TB_DistanzaMisurata.Text)
        DistanzaReale = ValR(TB_DistanzaReale.Text)
        ' Zero or negative input in either box shows the warning and leaves the dialog open, so OK
        ' from this button always carries two positive distances.
        If DistanzaMisurata <= 0 OrElse DistanzaReale <= 0 Then
            MessageBox.Show(Lr(1570, "Missing calibration points !"), GetProductName(), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Setting DialogResult closes a modally shown form, returning OK from ShowDialog.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub B_Cancel_Click(sender As System.Object, e As System.EventArgs) Handles B_Cancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
