''' <summary>
''' Dialog that reads two single-precision values from its text boxes into X and Y, and sets them
''' only when OK is pressed, so Cancel leaves both unchanged.
''' </summary>
Public Class Form_TraslaRaster

    Public Property X As Single
    Public Property Y As Single
    '---------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        X = ValR(TB_x.Text)
        Y = ValR(TB_Y.Text)
        ' When the form is shown with ShowDialog, setting DialogResult closes it and returns OK to
        ' the caller.
        DialogResult = DialogResult.OK
    End Sub
    '---------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
