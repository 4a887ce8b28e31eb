''' <summary>
''' Modal wait window for a worker thread: shown with ShowDialog, it starts the thread and closes
''' itself once the thread has ended.
''' </summary>
Public Class Form_Loading
    Inherits Form

    Private ReadOnly lavoro As System.Threading.Thread
    Private WithEvents controllo As New Timer With {.Interval = 50}

    Public Sub New(lavoro As System.Threading.Thread)
        Me.lavoro = lavoro
        Text = GetProductName()
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(300, 40)
        Controls.Add(New ProgressBar With {.Style = ProgressBarStyle.Marquee, .Dock = DockStyle.Fill})
    End Sub

    Private Sub Form_Loading_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        lavoro.Start()
        controllo.Start()
    End Sub

    Private Sub controllo_Tick(sender As Object, e As EventArgs) Handles controllo.Tick
        If lavoro.IsAlive Then Return
        controllo.Stop()
        Close()
    End Sub

End Class
