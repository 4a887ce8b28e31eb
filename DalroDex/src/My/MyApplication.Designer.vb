Option Strict On
Option Explicit On


Namespace My

    Partial Friend Class MyApplication

        Public Sub New()
            Me.EnableVisualStyles = True
            Me.SaveMySettingsOnExit = True
        End Sub

        ' The main window is MdiForm1's default instance (My.Forms), as other code reaches it by "MdiForm1.".
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.DalroDex.MdiForm1
        End Sub
    End Class
End Namespace
