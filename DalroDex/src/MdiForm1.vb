' Extends the main MDI form's ribbon. It declares the ribbon controls as WithEvents fields, and on
' form load it shows a bar and then inserts one extra button into RibbonGroup8. The button's name,
' tag and text are integers, each built by packing two 16-bit values and then converted to text.
' The name also serves as the duplicate check, so repeated loads leave a single button. The icon
' and the click handler come from DalroDex.DormetoAI.Promo.
Imports C1.Win.Ribbon

Partial Public Class MdiForm1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets procedures bind to these ribbon controls' events through Handles clauses.
    ''' </summary>
    Friend WithEvents RG_Analisi As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RibbonGroup11 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RB_AnalisiLineare As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_AnalisiNonLineare As C1.Win.Ribbon.RibbonButton
    Friend WithEvents ContextualTabRisultati As C1.Win.Ribbon.RibbonContextualTabGroup
    Friend WithEvents RibbonTab6 As C1.Win.Ribbon.RibbonTab
    Friend WithEvents RibbonGroup12 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents cRCB_Fase As C1.Win.Ribbon.RibbonComboBox
    Friend WithEvents RB_OpzioniDisegno_plotrisultati As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_PlotRisultati As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_Infittimento As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_AggiungiCarichiGravitazionali As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_OrdineSuperiore As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonLabel4 As C1.Win.Ribbon.RibbonLabel
    Friend WithEvents RibbonSeparator12 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonGroup3 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RB_ZoomAll_plotrisultati As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_ZoomIn_plotrisultati As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_ZoomOut_plotrisultati As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator13 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RB_RisultatiNumerici As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RG_Elimina As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RB_EliminaSelezione As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_CopiaImmagine As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator3 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RB_CambiaLingua As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator5 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator6 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RB_AnalisiFalda As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonLabel1 As C1.Win.Ribbon.RibbonLabel
    Friend WithEvents ClosableTabControl1 As ClosableTabControl
    Friend WithEvents C1ThemeController1 As C1.Win.Themes.C1ThemeController
    Friend WithEvents RB_Chiudi As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RG_Nascosto As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RB_AnalisiRispostaSismica As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_AggiungiNodimonitorizzati As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RG_RSL As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RTB_MostraSpettro As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents RB_Accelerogrammi As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_AnalisiModale As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator14 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator15 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RB_Relazione As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_DatiGenerali As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator16 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonGroup5 As C1.Win.Ribbon.RibbonGroup
    Friend WithEvents RibbonButton2 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RTB_Distanza As C1.Win.Ribbon.RibbonToggleButton
    Friend WithEvents RibbonButton1 As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonSeparator17 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RibbonSeparator18 As C1.Win.Ribbon.RibbonSeparator
    Friend WithEvents RB_Supporto As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_Help As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_InfoSoftware As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_Registrazione As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RB_ControllaAggiornamenti As C1.Win.Ribbon.RibbonButton
    Friend WithEvents PaneInformazioniVersione As C1.Win.Ribbon.RibbonButton
    Friend WithEvents PaneInformazioniVersioneWarning As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RibbonLabelCounter As C1.Win.Ribbon.RibbonLabel
    Friend WithEvents RB_ApriCartellaPrincipale As C1.Win.Ribbon.RibbonButton
    Friend WithEvents RCB_Sisma As C1.Win.Ribbon.RibbonComboBox

    ''' <summary>
    ''' Packs two values into one Integer: the first is masked to 16 bits and shifted into the high
    ''' half, and the second is masked into the low half. The Integer is then returned as its
    ''' decimal text.
    ''' </summary>
    Private Function ProductKeyAI() As String
        ' A nonzero SoftwareMode selects the first pair of values; zero selects the second pair.
        If SoftwareMode <> 0 Then
            Return (4864 And &HFFFF) << 16 Or (31 And &HFFFF)
        Else
            Return (4859 And &HFFFF) << 16 Or (89 And &HFFFF)
        End If
    End Function

    ''' <summary>
    ''' Runs on each Load event, showing the bar before the button is added.
    ''' </summary>
    Private Sub DormetoAI_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        MostraBarraDormetoAI()
        AggiungiBottoneDormetoAI()
    End Sub

    Private Sub AggiungiBottoneDormetoAI()
        ' The empty Catch means any failure leaves the ribbon without the button and shows no
        ' message, so form loading carries on.
        Try
            ' If the group does not exist, no button is added and nothing else happens.
            If RibbonGroup8 Is Nothing Then Exit Sub

            ' Evita duplicati
            For Each itm In RibbonGroup8.Items
                ' TryCast yields Nothing for labels, separators and other non-button items, so
                ' they are skipped.
                Dim btn = TryCast(itm, RibbonButton)
                ' This must match the value assigned to Name below; if the two differ, the check
                ' never fires and each load adds another button. CStr is needed because Name is a
                ' String.
                If btn IsNot Nothing AndAlso btn.Name = CStr((1297 And &HFFFF) << 16 Or (54 And &HFFFF)) Then Exit Sub
            Next

            Dim b As New RibbonButton
            ' Integer values are converted implicitly to String for Name, Tag and Text, using the
            ' same high/low packing as ProductKeyAI.
            b.Name = (1297 And &HFFFF) << 16 Or (54 And &HFFFF)
            b.Tag = (1297 And &HFFFF) << 16 Or (65 And &HFFFF)
            b.Text = (1297 And &HFFFF) << 16 Or (71 And &HFFFF)

            With b
                ' The icon may be Nothing, in which case the button keeps its default images and
                ' shows only its text.
                Dim icona = DalroDex.DormetoAI.Promo.Icon()

                If icona IsNot Nothing Then
                    .LargeImage = icona
                    .SmallImage = icona
                End If
            End With
            ' The handler is attached before the button is added, so it is already wired when the
            ' button first appears.
            AddHandler b.Click, AddressOf DormetoAI.Promo.OpenSite
            ' Adding last means an exception in any earlier step leaves the group unchanged.
            RibbonGroup8.Items.Add(b)
        Catch

        End Try
    End Sub

End Class
