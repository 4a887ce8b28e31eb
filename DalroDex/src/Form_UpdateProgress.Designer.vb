Partial Class Form_UpdateProgress
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            _cts.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private _lblFile As Label
    Private _lblStats As Label
    Private _pbProgress As ProgressBar
    Private _btnCancel As Button

End Class
