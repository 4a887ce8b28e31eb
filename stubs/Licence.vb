' Stands in for the licence, registration, promotion and maintenance services the program reaches through
' ClassRegistrazione, RenbeRel.Class_WPActivation, ClassPub, DalroDexMan, DalroDex.DormetoAI and DalroDex.DormetoMaintenance,
' written from their callers in DalroDex (MdiForm1, UpdaterFlow, the trial checks of the forms), not from those services.
' There is no licence server here: no key is ever confirmed, so the licence always refuses, DEMO is True and every
' trial check stays in force; the update check finds no update; no promotion or maintenance bar is shown; nothing
' goes to the network.
Imports DalroDex

Public NotInheritable Class DalroDexMan
    Public Const PRODUCT_KEY As String = "DALRODEX"
    Public Const PRODUCT_KEY_RSL As String = "RSL2D"
End Class

Public NotInheritable Class ClassRegistrazione
    Public Shared ReadOnly Property LicenzaGPA_WP As New RenbeRel.Class_WPActivation

    Public Shared ReadOnly Property DEMO As Boolean
        Get
            Return Not LicenzaGPA_WP.IsLicenseUseful()
        End Get
    End Property

    ''' <summary>True in the demo, after telling the user that the feature needs a licence.</summary>
    Public Shared Function VersioneDiprovaGPA_WP(funzione As String) As Boolean
        If DEMO Then MessageBox.Show("Versione dimostrativa: funzione non disponibile" & If(String.IsNullOrEmpty(funzione), ".", " (" & funzione & ")."),
                                     Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Return DEMO
    End Function

    Public Shared Sub MostraAbout()
        MessageBox.Show(DalroDexMan.PRODUCT_KEY & Environment.NewLine & "Versione " & LicenzaGPA_WP.version & Environment.NewLine &
                        "Licenza non attiva: versione dimostrativa.", DalroDexMan.PRODUCT_KEY, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>The activation window: a key is asked for and handed to the licence, which refuses it.</summary>
    Public Shared Sub MostraFinestraAttivazioneGPA_WP(lingua As String)
        Using f As New Form With {.Text = "Attivazione licenza", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                  .ClientSize = New Size(320, 80), .MinimizeBox = False, .MaximizeBox = False, .ShowInTaskbar = False}
            Dim chiave As New TextBox With {.Location = New Point(10, 12), .Width = 300}
            Dim attiva As New Button With {.Text = "Attiva", .DialogResult = DialogResult.OK, .Location = New Point(154, 45)}
            Dim chiudi As New Button With {.Text = "Chiudi", .DialogResult = DialogResult.Cancel, .Location = New Point(235, 45)}
            f.Controls.AddRange({chiave, attiva, chiudi})
            f.AcceptButton = attiva : f.CancelButton = chiudi
            If f.ShowDialog() = DialogResult.OK AndAlso Not LicenzaGPA_WP.Attiva(chiave.Text) Then
                MessageBox.Show("Attivazione non riuscita: " & LicenzaGPA_WP.LastCheckResult, f.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        End Using
    End Sub
End Class

Public NotInheritable Class ClassPub
    Public Shared ReadOnly Property Aggiornamenti As New ControlloAggiornamenti

    Public Shared ReadOnly Property HelpFile As String
        Get
            Return IO.Path.ChangeExtension(Application.ExecutablePath, ".chm")
        End Get
    End Property

    ''' <summary>The start-up update check: the version pane shows the installed version, the warning pane an update.</summary>
    Public Class ControlloAggiornamenti
        Public Sub Start(paneVersione As Object, paneAvviso As Object, bottone As Object, lingua As String, form As Form)
            Dim lic = ClassRegistrazione.LicenzaGPA_WP
            lic.CheckUpdates()
            paneVersione.Text = "Versione " & lic.version & If(ClassRegistrazione.DEMO, " - DEMO", "")
            paneAvviso.Text = lic.UpdateVersion
            paneAvviso.Visible = lic.UpdateAvailable
        End Sub
    End Class
End Class

Namespace RenbeRel

    ''' <summary>The licence: no server confirms a key here, so it is never active and returns no expiry date.</summary>
    Public Class Class_WPActivation
        Public ReadOnly Property version As String = DalroDexUpdater.DetectCurrentVersion()
        Public ReadOnly Property ExpirationDateReturnedActivation As String = ""
        Public Property LastCheckResult As String = ""
        Public ReadOnly Property UpdateAvailable As Boolean
        Public Property UpdateVersion As String = ""
        Public ReadOnly Property UpdateVersionForUser As String = ""
        Public ReadOnly Property UpdateLinkExe As String = ""

        ''' <summary>Every key is refused: none can be confirmed here.</summary>
        Public Function Attiva(chiave As String) As Boolean
            LastCheckResult = If(String.IsNullOrWhiteSpace(chiave), "chiave mancante", "server di licenza non raggiungibile")
            Return False
        End Function

        Public Function LicenseEXPDate() As Date
            Return Date.MinValue
        End Function

        Public Function IsLicenseUseful() As Boolean
            Return False
        End Function

        ''' <summary>No update service is reached: the installed version is the latest one, and none is offered.</summary>
        Public Sub CheckUpdates()
            UpdateVersion = version
            LastCheckResult = "OK"
        End Sub

        Public Function LastCheckRespose() As String
            Return LastCheckResult
        End Function

        ''' <summary>g is 0 (no licence is activated here) and result False (the licence may not be used).</summary>
        Public Sub CheckUpdateUserCor(utente As String, ByRef g As Short, aggiorna As Boolean, ByRef result As Boolean)
            If aggiorna Then CheckUpdates()
            g = 0S
            result = IsLicenseUseful()
        End Sub
    End Class

End Namespace

Namespace DalroDex.DormetoAI

    Public Class AIPromoInfoBar
        Inherits Label
    End Class

    ''' <summary>The promotion comes from a web service that is not reached here, so there is none to show.</summary>
    Public NotInheritable Class Promo
        Public Shared Function ShouldShow(productKey As String) As Boolean
            Return False
        End Function

        Public Shared Function CreateInfoBar(productKey As String) As Control
            Return New AIPromoInfoBar With {.Text = productKey, .AutoSize = False, .Height = 24, .BackColor = SystemColors.Info}
        End Function

        ''' <summary>The promotion's art is not here: a blank placeholder.</summary>
        Public Shared Function Icon() As Image
            Return New Bitmap(32, 32)
        End Function

        Public Shared Sub OpenSite(sender As Object, e As EventArgs)
            MessageBox.Show("Servizio non disponibile in questa versione.", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Sub
    End Class

End Namespace

Namespace DalroDex.DormetoMaintenance

    Public Class MaintenanceInfoBar
        Inherits Label
    End Class

    ''' <summary>The licence gives no expiry date, so no maintenance bar or message is ever due.</summary>
    Public NotInheritable Class Maintenance
        Public Shared Function ShouldShow(productKey As String, scadenza As Date) As Boolean
            Return False
        End Function

        Public Shared Function IsExpired(productKey As String, scadenza As Date) As Boolean
            Return False
        End Function

        Public Shared Function CreateInfoBar(productKey As String, scadenza As Date) As Control
            Return New MaintenanceInfoBar
        End Function

        Public Shared Sub ShowExpiredFeatureMessage(owner As Form, scadenza As Date)
        End Sub
    End Class

End Namespace
