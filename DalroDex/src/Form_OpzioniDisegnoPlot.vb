' A dialog that edits the result-plot settings kept in the shared opzioniDisegno object. The
' constructor copies each setting into its controls, and B_Ok_Click copies them back and flags the
' current file as modified. Cancel leaves opzioniDisegno untouched, because values are written
' only on OK. While the dialog is open, changing the level count or any of the three colour
' buttons redraws the colour-scale preview in Piccolor through AggiornaDisegno.
Imports DalroDex.DisegnoRisultati
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Public Class Form_OpzioniDisegnoPlot
    Public Sub New()
        ' Translation runs after InitializeComponent, because the controls it works on must
        ' already exist.
        Me.InitializeComponent() : TranslateForm(Me)
        With opzioniDisegno
            Me.NumericUpDown1.Value = .PlotResult_NumeroLivelli
            Me.RB_Contorno.Checked = .PlotResult_Tipologia = OpzioniDisegnoLavagna.PlotResult_Tipologie.Contorno
            Me.RB_Isolinee.Checked = .PlotResult_Tipologia = OpzioniDisegnoLavagna.PlotResult_Tipologie.Isolinee
            Me.CB_Perimetro.Checked = .PlotResult_DisegnaPerimetro
            Me.CB_Mesh.Checked = .PlotResult_DisegnaTriangoli
            Me.CB_Livelli.Checked = .PlotResult_DisegnaValori
            Me.CB_Aste.Checked = .PlotResult_DisegnaAste
            Me.CB_ZeroLevelValue.Checked = .PlotResult_ZeroLevelValue
            Me._pic1_0.BackColor = .PlotResult_ColoreDOWN
            Me._pic1_1.BackColor = .PlotResult_ColoreCENTER
            Me._pic1_2.BackColor = .PlotResult_ColoreUP
            Me.TB_FattoreScalaVettori.Text = .PlotResult_ScalaVettori
            Me.TB_FattoreScalaDeformata.Text = .PlotResult_ScalaMeshDeformata
            Me.Check_DisegnaForzeInterne.Checked = .PlotResult_DisegnaForzeInterne
            Me.Check_M.Checked = .PlotResult_ReazioniM
            Me.Check_T.Checked = .PlotResult_ReazioniT
            Me.Check_N.Checked = .PlotResult_ReazioniN
            Me.Check_ElemLineari.Checked = .PlotResult_ElementiLineari
            Me.Check_Chiodi.Checked = .PlotResult_Chiodi
            Me.Check_Ancoraggi.Checked = .PlotResult_Ancoraggi
            Me.Check_Geogriglie.Checked = .PlotResult_Geogriglie
            Me.TB_FattScalaForzeInterne.Text = .Plot_Result_FattoreScalaForzeInterne
            Me.TB_NumStazioni.Text = .Plot_Result_NumeroStazioni
            Me.Check_Snervati.Checked = .PlotResult_MostraElemSnervati
        End With
        ' Draws the preview once, so it matches the loaded colours and level count before the user
        ' changes anything.
        Me.AggiornaDisegno()
    End Sub

    Private Sub AggiornaDisegno()
        ' ColorScale runs first with the current level count and the three colours, and only then
        ' are RColor, GColor and BColor passed to DrawColorScale.
        ColorScale(Me.NumericUpDown1.Value, Me._pic1_0.BackColor, Me._pic1_1.BackColor, Me._pic1_2.BackColor)
        DrawColorScale(Nothing, Me.Piccolor, Me.NumericUpDown1.Value,
                       RColor, GColor, BColor, False, 0, 1)
        ' Lets pending window messages be processed before the preview and the form are refreshed.
        Application.DoEvents()
        Me.Piccolor.Refresh()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' One handler serves all three colour buttons, and sender tells which one was clicked: _pic1_0
    ''' is the low colour, _pic1_1 the centre and _pic1_2 the high.
    ''' </summary>
    Private Sub _pic1_0_Click(sender As Object, e As EventArgs) Handles _pic1_0.Click, _pic1_1.Click, _pic1_2.Click
        Using colorDialog1 As New ColorDialog()
            ' The dialog opens on the button's current colour, so confirming without a change
            ' keeps that colour.
            colorDialog1.Color = CType(sender, Button).BackColor
            If colorDialog1.ShowDialog() <> DialogResult.None Then
                CType(sender, Button).BackColor = colorDialog1.Color
                Me.AggiornaDisegno()
            End If
        End Using
    End Sub

    Private Sub NumericUpDown1_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown1.ValueChanged
        Me.AggiornaDisegno()
    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        ' The file is marked modified whenever OK is pressed, even if no value changed.
        MdiForm1.gestoreFileCorrente.FileModificato = True
        With opzioniDisegno
            .PlotResult_NumeroLivelli = Me.NumericUpDown1.Value
            ' Only RB_Contorno is tested, so any state other than Contorno checked is stored as
            ' Isolinee.
            .PlotResult_Tipologia = If(Me.RB_Contorno.Checked, OpzioniDisegnoLavagna.PlotResult_Tipologie.Contorno, OpzioniDisegnoLavagna.PlotResult_Tipologie.Isolinee)
            .PlotResult_DisegnaPerimetro = Me.CB_Perimetro.Checked
            .PlotResult_DisegnaTriangoli = Me.CB_Mesh.Checked
            .PlotResult_DisegnaValori = Me.CB_Livelli.Checked
            .PlotResult_DisegnaAste = Me.CB_Aste.Checked
            .PlotResult_ZeroLevelValue = Me.CB_ZeroLevelValue.Checked
            .PlotResult_ColoreUP = Me._pic1_2.BackColor
            .PlotResult_ColoreCENTER = Me._pic1_1.BackColor
            .PlotResult_ColoreDOWN = Me._pic1_0.BackColor
            ' A parsed scale of zero or below, for example 0 or -2, is replaced with 1, so vectors
            ' and the deformed mesh always get a positive factor.
            .PlotResult_ScalaVettori = ValR(Me.TB_FattoreScalaVettori.Text)
            If .PlotResult_ScalaVettori <= 0 Then : .PlotResult_ScalaVettori = 1 : End If
            .PlotResult_ScalaMeshDeformata = ValR(Me.TB_FattoreScalaDeformata.Text)
            If .PlotResult_ScalaMeshDeformata <= 0 Then : .PlotResult_ScalaMeshDeformata = 1 : End If
            .PlotResult_DisegnaForzeInterne = Me.Check_DisegnaForzeInterne.Checked
            .PlotResult_ReazioniM = Me.Check_M.Checked
            .PlotResult_ReazioniT = Me.Check_T.Checked
            .PlotResult_ReazioniN = Me.Check_N.Checked
            .PlotResult_ElementiLineari = Me.Check_ElemLineari.Checked
            .PlotResult_Chiodi = Me.Check_Chiodi.Checked
            .PlotResult_Ancoraggi = Me.Check_Ancoraggi.Checked
            .PlotResult_Geogriglie = Me.Check_Geogriglie.Checked
            ' These two values get no fallback, so whatever ValR returns is stored as it is.
            .Plot_Result_FattoreScalaForzeInterne = ValR(Me.TB_FattScalaForzeInterne.Text)
            .Plot_Result_NumeroStazioni = ValR(Me.TB_NumStazioni.Text)
            .PlotResult_MostraElemSnervati = Me.Check_Snervati.Checked
        End With
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Check_DisegnaForzeInterne_CheckedChanged(sender As Object, e As EventArgs) Handles Check_DisegnaForzeInterne.CheckedChanged
        ' The internal-force options can be edited only while drawing internal forces is enabled.
        Me.GB_OpzioniForzeInterne.Enabled = Me.Check_DisegnaForzeInterne.Checked
    End Sub

    Private Sub Check_N_CheckedChanged(sender As Object, e As EventArgs) Handles Check_N.CheckedChanged, Check_T.CheckedChanged, Check_M.CheckedChanged
        ' This handler runs when N, T or M changes, but only Check_N decides whether the geogrid
        ' option is enabled.
        Me.Check_Geogriglie.Enabled = Me.Check_N.Checked
    End Sub
End Class
