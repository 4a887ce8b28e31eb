' Modal dialog in which the user picks one category of model items with radio buttons. Pressing OK
' writes the choice to the shared Tipologia field and closes the dialog with DialogResult.OK. The
' constructor resets that field to Nodi and hides options that do not fit the current
' SoftwareMode, so a caller reading Tipologia after ShowDialog gets Nodi unless OK was pressed
' with another option checked.
Imports Geostru.Translation.Core

<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Public Class Form_SceltaSelezione

    ''' <summary>
    ''' Each member has an explicit value, so its number stays fixed even if members are reordered.
    ''' </summary>
    Public Enum Tipologie
        Nodi = 0
        ElementiPiani = 1
        NodiFissi = 2
        SpostamentiAssegnati = 3
        Molle = 4
        AccelerazioniAssegnate = 5
        ContorniSmorzanti = 6
        VincoliIdraulici = 7
        CarichiNodali = 8
        CarichiDistribuiti = 9
        CarichiDinamici = 10
        CarichiIdraulici = 11
        Chiodi = 12
        Falda = 13
        ElementiLineari = 14
        Geosintetici = 15
        Nodimonitorizzati = 16
    End Enum

    ''' <summary>
    ''' Shared, so one value serves all instances, and each new dialog overwrites it with Nodi.
    ''' </summary>
    Public Shared Tipologia As Tipologie

    Sub New()
        InitializeComponent()
        Module_Utility.TranslateForm(Me)
        ' The field and the default radio button agree, so pressing OK straight away yields Nodi.
        Tipologia = Tipologie.Nodi
        Me.Radio_Nodi.Checked = True

        Radio_CarichiIdraulici.Visible = False

        ' In RSL2D mode the Chiodi, Elementilineari and Geosintetici buttons are hidden; in any
        ' other mode Nodimonitorizzati is hidden instead.
        If SoftwareMode = SoftwareModes.RSL2D Then
            Radio_Chiodi.Visible = False
            Radio_Elementilineari.Visible = False
            Radio_Geosintetici.Visible = False
        Else
            Radio_Nodimonitorizzati.Visible = False
        End If
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click

        ' The first checked button in this chain wins; if none is checked, Tipologia keeps its
        ' earlier value.
        If Me.Radio_Nodi.Checked Then
            Tipologia = Tipologie.Nodi
        ElseIf Me.Radio_ElementiPiani.Checked Then
            Tipologia = Tipologie.ElementiPiani
        ElseIf Me.Radio_NodiFissi.Checked Then
            Tipologia = Tipologie.NodiFissi
        ElseIf Me.Radio_SpostAssegnati.Checked Then
            Tipologia = Tipologie.SpostamentiAssegnati
        ElseIf Me.Radio_Molle.Checked Then
            Tipologia = Tipologie.Molle
        ElseIf Me.Radio_AccelAssegnate.Checked Then
            Tipologia = Tipologie.AccelerazioniAssegnate
        ElseIf Me.Radio_ContorniSmorzanti.Checked Then
            Tipologia = Tipologie.ContorniSmorzanti
        ElseIf Me.Radio_VincoliIdraulici.Checked Then
            Tipologia = Tipologie.VincoliIdraulici
        ElseIf Me.Radio_CarichiNodali.Checked Then
            Tipologia = Tipologie.CarichiNodali
        ElseIf Me.Radio_CarichiDistribuiti.Checked Then
            Tipologia = Tipologie.CarichiDistribuiti
        ElseIf Me.Radio_CarichiDinamici.Checked Then
            Tipologia = Tipologie.CarichiDinamici
        ElseIf Me.Radio_CarichiIdraulici.Checked Then
            Tipologia = Tipologie.CarichiIdraulici
        ElseIf Me.Radio_Chiodi.Checked Then
            Tipologia = Tipologie.Chiodi
        ElseIf Me.Radio_Falda.Checked Then
            Tipologia = Tipologie.Falda
        ElseIf Me.Radio_Elementilineari.Checked Then
            Tipologia = Tipologie.ElementiLineari
        ElseIf Me.Radio_Geosintetici.Checked Then
            Tipologia = Tipologie.Geosintetici
        ElseIf Me.Radio_Nodimonitorizzati.Checked Then
            Tipologia = Tipologie.Nodimonitorizzati
        End If

        ' Setting DialogResult on a modal form closes it and makes ShowDialog return OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        ' Cancel leaves Tipologia untouched, so it stays at the Nodi value set by the constructor.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
End Class
