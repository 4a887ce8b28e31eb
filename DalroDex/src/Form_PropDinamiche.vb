' Dialog that lists the decay curves from the shared curve manager in a combo box and plots the
' selected one. Each selection change first refills three shared arrays with strain, G/Gmax and
' damping values for that curve, then redraws the chart from them, so the fill must always run
' before the drawing. OK and Cancel only set DialogResult, and the caller reads
' SelectedPropertyIndex afterwards.
Imports System.Windows.Forms.DataVisualization.Charting

<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class Form_PropDinamiche
    ''' <summary>
    ''' GeneraDisegno reads element (0,0) of this array as the point count and reads points from
    ''' columns 1 to that count in row 0 of all three arrays.
    ''' </summary>
    Private G_su_Gmax(,) As Double
    Private Dynamic_DampingRatio(,) As Double
    Private Dynamic_EffectiveShearStrain(,) As Double
    Public ReadOnly Property SelectedPropertyIndex As Integer
        Get
            Return ComboBox1.SelectedIndex
        End Get
    End Property
    Public Sub New(selectedIndex As Integer)
        ' This call is required by the designer.
        InitializeComponent()

        TranslateForm(Me)



        For Each c As CurvaDecadimento In Module_Dati.gestoreCurveDecadimento.Curve
            ComboBox1.Items.Add(c.Name)
        Next
        ' A negative index falls back to the first curve, so at least one curve must exist. Moving
        ' the index off its initial -1 raises SelectedIndexChanged, so the chart is already drawn
        ' when construction ends.
        ComboBox1.SelectedIndex = If(selectedIndex > -1, selectedIndex, 0)
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        GeneraDatiDisegno()
        GeneraDisegno()
    End Sub

    ''' <summary>
    ''' The arrays are resized and then filled by looking up the curve through its displayed name.
    ''' </summary>
    Private Sub GeneraDatiDisegno()
        ' ridimensiono le strutture dati
        RidimensionaStruttureDinamiche(Dynamic_EffectiveShearStrain, G_su_Gmax, Dynamic_DampingRatio, Nothing)
        ' Riempio le strutture dati
        RiempiStruttureDinamiche(Dynamic_EffectiveShearStrain, G_su_Gmax, Dynamic_DampingRatio, ComboBox1.Text, -1)
    End Sub
    Public Sub GeneraDisegno()
        ' Everything is cleared first so that repeated redraws do not stack series, areas or
        ' legends, and the new chart area is always at index 0.
        Chart1.Series.Clear()
        Chart1.ChartAreas.Clear()
        Chart1.Legends.Clear()
        Chart1.Titles.Clear()

        ' crea la chart area
        Chart1.ChartAreas.Add(New ChartArea)
        Chart1.ChartAreas(0).AxisX.LabelStyle.Format = "#0.###"
        Dim myLegend = New Legend("LG1")
        Chart1.Legends.Add(myLegend)
        ' crea le serie
        Dim sg_Gmax As New Series
        Dim sDampingRatio As New Series
        sg_Gmax.Name = "G/Gmax"
        sDampingRatio.Name = "Damping Ratio"

        ' Starting at Single.MinValue lets the first point replace it. For strains from 0.0001 to
        ' 1, the X axis maximum ends at 1.
        Dim maxStrainEff As Single = Single.MinValue
        Dim [dim] As Integer = CInt(G_su_Gmax(0, 0))
        For i As Integer = 1 To [dim]

            sg_Gmax.Points.AddXY(Dynamic_EffectiveShearStrain(0, i), G_su_Gmax(0, i))
            sDampingRatio.Points.AddXY(Dynamic_EffectiveShearStrain(0, i), Dynamic_DampingRatio(0, i))
            If maxStrainEff < Dynamic_EffectiveShearStrain(0, i) Then maxStrainEff = CSng(Dynamic_EffectiveShearStrain(0, i))

        Next
        Chart1.Series.Add(sg_Gmax)
        Chart1.Series.Add(sDampingRatio)


        sg_Gmax.ChartType = DataVisualization.Charting.SeriesChartType.Area
        sg_Gmax.Color = Color.FromArgb(100, Color.Red)
        sDampingRatio.ChartType = DataVisualization.Charting.SeriesChartType.Area
        sDampingRatio.Color = Color.FromArgb(100, Color.Blue)

        Chart1.ChartAreas(0).AxisY.Title = "G/Gmax"
        Chart1.ChartAreas(0).AxisX.Title = "Effective Shear Strain"
        ' A logarithmic axis needs every plotted strain to be greater than zero.
        Chart1.ChartAreas(0).AxisX.IsLogarithmic = True
        Chart1.ChartAreas(0).AxisX.Maximum = maxStrainEff

        Chart1.ChartAreas(0).AxisX.MajorGrid.Enabled = True
        Chart1.ChartAreas(0).AxisX.MajorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dot
        Chart1.ChartAreas(0).AxisX.MajorGrid.LineColor = Color.LightGray
        Chart1.ChartAreas(0).AxisY.MajorGrid.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dot
        Chart1.ChartAreas(0).AxisY.MajorGrid.LineColor = Color.LightGray


        Chart1.ChartAreas(0).AxisY2.Enabled = DataVisualization.Charting.AxisEnabled.True
        Chart1.ChartAreas(0).AxisY2.Title = "Damping Ratio"
        Chart1.ChartAreas(0).AxisY2.MajorGrid.Enabled = False
        ' Damping is drawn against the secondary Y axis so its scale stays independent of G/Gmax.
        sDampingRatio.YAxisType = DataVisualization.Charting.AxisType.Secondary
        ' title
        Chart1.Legends(0).Title = ComboBox1.Text

        ' modifica legenda
        myLegend.Docking = DataVisualization.Charting.Docking.Top
        myLegend.Alignment = StringAlignment.Center

    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        ' Setting DialogResult on a modal form closes it with that result.
        DialogResult = DialogResult.OK
    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        DialogResult = DialogResult.Cancel
    End Sub
End Class
