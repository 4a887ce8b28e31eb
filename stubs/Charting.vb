' Stand-in for System.Windows.Forms.DataVisualization.Charting (the chart control for Windows Forms),
' because Mono's assembly of that name is an unimplemented skeleton whose Chart throws while a form
' builds it. Written from DalroDex's callers (Form_AnalisiModale, Form_Accelerogrammi,
' Form_PropDinamiche, Form_RisultatiNumerici, Form_SpettriRSL, SnapshotSpettroRSL, RisultatiEstesi,
' ReportXMLGenerator), not from the library: a Control that paints its chart areas (axes with automatic
' or set limits, logarithmic scale, grid lines, a secondary Y axis, series as lines, splines, areas,
' columns or points with markers and labels, axis titles) and its legends; Control.DrawToBitmap
' paints the same into a bitmap.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Linq

Namespace System.Windows.Forms.DataVisualization.Charting

    ' Numbered as the library numbers them: RisultatiEstesi stores them as integers.
    Public Enum ChartDashStyle : NotSet = 0 : Dash = 1 : Dot = 4 : Solid = 5 : End Enum
    Public Enum SeriesChartType : Point = 0 : Line = 3 : Spline = 4 : Column = 10 : Area = 13 : SplineArea = 14 : End Enum
    Public Enum MarkerStyle : None = 0 : Circle = 2 : End Enum
    Public Enum Docking : Top = 0 : Right = 1 : End Enum
    Public Enum AxisType : Primary = 0 : Secondary = 1 : End Enum
    Public Enum AxisEnabled : Auto = 0 : [True] = 1 : End Enum

    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
        Friend Chart As Chart
    End Class

    ''' <summary>Areas, legends, series or titles of a chart; every change repaints the chart.</summary>
    Public Class ChartNamedElementCollection(Of T As {ChartNamedElement, New})
        Inherits Collection(Of T)
        Private ReadOnly proprietario As Chart

        Friend Sub New(proprietario As Chart)
            Me.proprietario = proprietario
        End Sub

        ''' <summary>Adds a new element with the given name and returns it.</summary>
        Public Overloads Function Add(name As String) As T
            Dim e As New T With {.Name = name}
            Add(e)
            Return e
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            ' An element added without a name gets the first free one of its kind: Series1, Series2...
            If item.Name = "" Then
                Dim n = 1
                While Me.Any(Function(x) x.Name = item.GetType.Name & n)
                    n += 1
                End While
                item.Name = item.GetType.Name & n
            End If
            item.Chart = proprietario
            MyBase.InsertItem(index, item)
            proprietario.Ridisegna()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            proprietario.Ridisegna()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            proprietario.Ridisegna()
        End Sub
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
        Public Property Label As String = ""

        Public Sub New(xValue As Double, yValue As Double)
            Me.XValue = xValue
            YValues = {yValue}
        End Sub
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)
        Private ReadOnly serie As Series

        Friend Sub New(serie As Series)
            Me.serie = serie
        End Sub

        ''' <summary>Adds a point and returns its index.</summary>
        Public Function AddXY(xValue As Double, yValue As Double) As Integer
            Add(New DataPoint(xValue, yValue))
            Return Count - 1
        End Function

        Protected Overrides Sub InsertItem(index As Integer, item As DataPoint)
            MyBase.InsertItem(index, item)
            serie.Chart?.Ridisegna()
        End Sub
    End Class

    Public Class Series
        Inherits ChartNamedElement
        ''' <summary>Name of the area and of the legend the series goes to; one that names none goes to the first.</summary>
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        Public Property LegendText As String = ""
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property Font As Font
        ''' <summary>Empty takes the palette's colour for the series' place in the chart.</summary>
        Public Property Color As Color = Color.Empty
        Public Property BorderWidth As Integer = 1
        Public Property BorderDashStyle As ChartDashStyle = ChartDashStyle.Solid
        Public Property MarkerStyle As MarkerStyle = MarkerStyle.None
        Public Property MarkerSize As Integer = 5
        ''' <summary>True places the points at 1, 2, 3... along X whatever their X values.</summary>
        Public Property IsXValueIndexed As Boolean
        Public Property LabelBackColor As Color = Color.Empty
        Public Property LabelBorderColor As Color = Color.Empty
        Public Property IsVisibleInLegend As Boolean = True
        ''' <summary>The app turns value labels off (a point shows its own Label only), so these two are kept, not drawn.</summary>
        Public Property IsValueShownAsLabel As Boolean
        Public Property LabelFormat As String = ""
        Public Property YAxisType As AxisType = AxisType.Primary
        Public ReadOnly Property Points As DataPointCollection
        Private ReadOnly proprieta As New Dictionary(Of String, String)

        Public Sub New()
            Points = New DataPointCollection(Me)
        End Sub

        ''' <summary>Custom properties; "PointWidth" (the share of the space between points a column takes) is read.</summary>
        Public Sub SetCustomProperty(name As String, propertyValue As String)
            proprieta(name) = propertyValue
        End Sub

        Friend Function LarghezzaColonna() As Double
            Dim v As Double
            Return If(proprieta.ContainsKey("PointWidth") AndAlso Double.TryParse(proprieta("PointWidth"), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, v), v, 0.8)
        End Function
    End Class

    Public Class LabelStyle
        ''' <summary>.NET format string of the axis labels ("F2", "#0.###"); empty shows up to six digits.</summary>
        Public Property Format As String = ""
    End Class

    Public Class Grid
        Public Property Enabled As Boolean = True
        Public Property LineColor As Color = Color.Black
        Public Property LineDashStyle As ChartDashStyle = ChartDashStyle.Solid
        ''' <summary>Spacing of the grid lines (decades on a logarithmic axis); NaN or 0 follows the labels.</summary>
        Public Property Interval As Double = Double.NaN
    End Class

    ' Settings the app gives for zooming and scrolling with the mouse. They act only where the user may
    ' select a range on the chart, which the app never allows, so the chart keeps them without use.
    Public Class AxisScaleView
        Public Property Zoomable As Boolean = True
    End Class

    Public Class Cursor
        Public Property AutoScroll As Boolean = True
    End Class

    ''' <summary>Size of a chart area in percent of the space left by the legends; 0 fills it.</summary>
    Public Class ElementPosition
        Public Property Width As Single
        Public Property Height As Single
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property TitleFont As Font
        Public ReadOnly Property LabelStyle As LabelStyle = New LabelStyle
        Public ReadOnly Property MajorGrid As Grid = New Grid
        Public ReadOnly Property ScaleView As AxisScaleView = New AxisScaleView
        ''' <summary>Spacing of the labels (decades on a logarithmic axis); 0 picks 1, 2 or 5 times a power of ten.</summary>
        Public Property Interval As Double
        Public Property IsLogarithmic As Boolean
        ''' <summary>Limits of the axis; NaN takes them from the data.</summary>
        Public Property Minimum As Double = Double.NaN
        Public Property Maximum As Double = Double.NaN
        ''' <summary>Auto shows the secondary Y axis only when a series uses it.</summary>
        Public Property Enabled As AxisEnabled = AxisEnabled.Auto

        ' The scale last worked out: limits and label step, in log10 units on a logarithmic axis.
        Friend Da As Double, A As Double = 1, Passo As Double = 1

        Friend Function Trasforma(v As Double) As Double
            Return If(IsLogarithmic, Math.Log10(v), v)
        End Function

        ''' <summary>Works out limits and step from the values shown on this axis.</summary>
        Friend Sub Scala(valori As IEnumerable(Of Double))
            Dim v = valori.Where(Function(x) Not Double.IsNaN(x) AndAlso (Not IsLogarithmic OrElse x > 0)).Select(AddressOf Trasforma).ToList()
            Dim autoDa = Double.IsNaN(Minimum), autoA = Double.IsNaN(Maximum)
            Da = If(autoDa, If(v.Count > 0, v.Min, 0), Trasforma(Minimum))
            A = If(autoA, If(v.Count > 0, v.Max, 1), Trasforma(Maximum))
            ' As in the library, a linear axis with automatic limits takes in zero.
            If Not IsLogarithmic AndAlso autoDa Then Da = Math.Min(Da, 0)
            If Not IsLogarithmic AndAlso autoA Then A = Math.Max(A, 0)
            If A <= Da Then
                If autoA OrElse Not autoDa Then A = Da + 1 Else Da = A - 1
            End If
            Passo = If(Interval > 0, Interval, If(IsLogarithmic, 1, Tondo((A - Da) / 5)))
            If autoDa Then Da = Math.Floor(Da / Passo + 0.000000001) * Passo
            If autoA Then A = Math.Ceiling(A / Passo - 0.000000001) * Passo
        End Sub

        ''' <summary>1, 2 or 5 times a power of ten, the nearest at or above x.</summary>
        Private Shared Function Tondo(x As Double) As Double
            Dim e = 10 ^ Math.Floor(Math.Log10(x)), f = x / e
            Return If(f <= 1, 1, If(f <= 2, 2, If(f <= 5, 5, 10))) * e
        End Function

        ''' <summary>The multiples of passo within the limits (log10 units on a logarithmic axis).</summary>
        Friend Function Tacche(passo As Double) As List(Of Double)
            Dim t As New List(Of Double)
            If Not passo > 0 Then Return t
            Dim primo = Math.Ceiling(Da / passo - 0.000000001) * passo
            For k = 0 To 200
                If primo + k * passo > A + passo * 0.000000001 Then Exit For
                t.Add(primo + k * passo)
            Next
            Return t
        End Function

        Friend Function Etichetta(t As Double) As String
            Dim x = Math.Round(If(IsLogarithmic, 10 ^ t, t), 12)
            Return x.ToString(If(LabelStyle.Format = "", "G6", LabelStyle.Format))
        End Function

        ''' <summary>Pixel of the scaled value t between the pixels of the lower and upper limits.</summary>
        Friend Function Pixel(t As Double, inizio As Single, fine As Single) As Single
            Return CSng(Math.Max(-100000, Math.Min(100000, inizio + (t - Da) / (A - Da) * (fine - inizio))))
        End Function
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public ReadOnly Property AxisX As Axis = New Axis
        Public ReadOnly Property AxisY As Axis = New Axis
        Public ReadOnly Property AxisY2 As Axis = New Axis With {.Enabled = AxisEnabled.Auto}
        Public ReadOnly Property Position As ElementPosition = New ElementPosition
        Public ReadOnly Property CursorX As Cursor = New Cursor

        ''' <summary>Works out the scale of the three axes from the area's series.</summary>
        Public Sub RecalculateAxesScale()
            Dim serie = SerieDellArea()
            AxisX.Scala(serie.SelectMany(Function(s) s.Points.Select(Function(p, i) If(s.IsXValueIndexed, i + 1, p.XValue))))
            AxisY.Scala(serie.Where(Function(s) s.YAxisType = AxisType.Primary).SelectMany(Function(s) s.Points.Select(Function(p) p.YValues(0))))
            AxisY2.Scala(serie.Where(Function(s) s.YAxisType = AxisType.Secondary).SelectMany(Function(s) s.Points.Select(Function(p) p.YValues(0))))
        End Sub

        Friend Function SerieDellArea() As List(Of Series)
            If Chart Is Nothing Then Return New List(Of Series)
            Dim prima = Chart.ChartAreas.IndexOf(Me) = 0
            Return Chart.Series.Where(Function(s) s.ChartArea = Name OrElse (prima AndAlso Not Chart.ChartAreas.Any(Function(a) a.Name = s.ChartArea))).ToList()
        End Function
    End Class

    Public Class Legend
        Inherits ChartNamedElement
        Public Property Title As String = ""
        Public Property Docking As Docking = Docking.Right
        ''' <summary>Place along the edge it is docked to.</summary>
        Public Property Alignment As StringAlignment = StringAlignment.Near
        Public Property Font As Font
        ''' <summary>Empty draws no border.</summary>
        Public Property BorderColor As Color = Color.Empty

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    ''' <summary>The app only clears the chart's titles, so a title holds nothing to draw.</summary>
    Public Class Title
        Inherits ChartNamedElement
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property ChartAreas As ChartNamedElementCollection(Of ChartArea)
        Public ReadOnly Property Legends As ChartNamedElementCollection(Of Legend)
        Public ReadOnly Property Series As ChartNamedElementCollection(Of Series)
        Public ReadOnly Property Titles As ChartNamedElementCollection(Of Title)
        Public Property BorderlineColor As Color = Color.Empty
        ''' <summary>NotSet draws no border around the chart.</summary>
        Public Property BorderlineDashStyle As ChartDashStyle = ChartDashStyle.NotSet
        Private inInizializzazione As Boolean
        Private Shared ReadOnly Tavolozza As Color() = {Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10),
            Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191), Color.FromArgb(26, 59, 105)}

        Public Sub New()
            ChartAreas = New ChartNamedElementCollection(Of ChartArea)(Me)
            Legends = New ChartNamedElementCollection(Of Legend)(Me)
            Series = New ChartNamedElementCollection(Of Series)(Me)
            Titles = New ChartNamedElementCollection(Of Title)(Me)
            SetStyle(ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        ''' <summary>The designer's changes between BeginInit and EndInit repaint once, at EndInit.</summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            inInizializzazione = True
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            inInizializzazione = False
            Ridisegna()
        End Sub

        Friend Sub Ridisegna()
            If Not inInizializzazione Then Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Disegna(e.Graphics, ClientRectangle)
        End Sub

        Private Function ColoreSerie(s As Series) As Color
            Return If(s.Color.IsEmpty, Tavolozza(Math.Max(0, Series.IndexOf(s)) Mod Tavolozza.Length), s.Color)
        End Function

        Private Shared Function Penna(colore As Color, larghezza As Integer, tratto As ChartDashStyle) As Pen
            Return New Pen(colore, larghezza) With {.DashStyle = If(tratto = ChartDashStyle.Dash, DashStyle.Dash, If(tratto = ChartDashStyle.Dot, DashStyle.Dot, DashStyle.Solid))}
        End Function

        Private Sub Disegna(g As Graphics, r As Rectangle)
            g.SmoothingMode = SmoothingMode.AntiAlias
            Using b As New SolidBrush(BackColor)
                g.FillRectangle(b, r)
            End Using
            If BorderlineDashStyle <> ChartDashStyle.NotSet Then
                Using p = Penna(If(BorderlineColor.IsEmpty, Color.Black, BorderlineColor), 1, BorderlineDashStyle)
                    g.DrawRectangle(p, r.X, r.Y, r.Width - 1, r.Height - 1)
                End Using
            End If
            r.Inflate(-4, -4)
            For Each l In Legends
                r = DisegnaLegenda(g, l, r)
            Next
            For i = 0 To ChartAreas.Count - 1
                ' Areas stacked one under the other, each sized by its Position.
                Dim a = ChartAreas(i), h = r.Height \ ChartAreas.Count
                DisegnaArea(g, a, New Rectangle(r.X, r.Y + i * h, If(a.Position.Width > 0, CInt(r.Width * Math.Min(a.Position.Width, 100) / 100), r.Width),
                                                If(a.Position.Height > 0, CInt(h * Math.Min(a.Position.Height, 100) / 100), h)))
            Next
        End Sub

        ''' <summary>Draws the legend at the top or right of r and returns what is left of r.</summary>
        Private Function DisegnaLegenda(g As Graphics, l As Legend, r As Rectangle) As Rectangle
            Dim prima = Legends.IndexOf(l) = 0
            Dim voci = Series.Where(Function(s) s.IsVisibleInLegend AndAlso (s.Legend = l.Name OrElse (prima AndAlso Not Legends.Any(Function(n) n.Name = s.Legend)))).ToList()
            If voci.Count = 0 AndAlso l.Title = "" Then Return r
            Dim f = If(l.Font, Font), hr = CInt(g.MeasureString("Ag", f).Height) + 2
            Dim testi = voci.Select(Function(s) If(s.LegendText <> "", s.LegendText, s.Name)).ToList()
            Dim larghezze = testi.Select(Function(t) CInt(g.MeasureString(t, f).Width) + 28).ToList()
            ' At the top the entries stand side by side, at the right one under the other.
            Dim inAlto = l.Docking = Docking.Top, titolo = If(l.Title = "", 0, hr)
            Dim w = Math.Min(Math.Max(If(inAlto, larghezze.Sum(), larghezze.DefaultIfEmpty(0).Max()), CInt(g.MeasureString(l.Title, f).Width)) + 8, r.Width)
            Dim h = Math.Min(titolo + If(inAlto, Math.Sign(voci.Count) * hr, voci.Count * hr) + 4, r.Height)
            Dim spazio = If(inAlto, r.Width - w, r.Height - h)
            Dim scarto = If(l.Alignment = StringAlignment.Center, spazio \ 2, If(l.Alignment = StringAlignment.Far, spazio, 0))
            Dim box = If(inAlto, New Rectangle(r.X + scarto, r.Y, w, h), New Rectangle(r.Right - w, r.Y + scarto, w, h))
            If Not l.BorderColor.IsEmpty Then
                Using p As New Pen(l.BorderColor)
                    g.DrawRectangle(p, box)
                End Using
            End If
            If titolo > 0 Then g.DrawString(l.Title, f, Brushes.Black, New RectangleF(box.X, box.Y + 2, box.Width, hr), New StringFormat With {.Alignment = StringAlignment.Center})
            Dim x = box.X + 4, y = box.Y + 2 + titolo
            For i = 0 To voci.Count - 1
                DisegnaSimbolo(g, voci(i), New Rectangle(x, y + 3, 20, hr - 6))
                g.DrawString(testi(i), f, Brushes.Black, x + 24, y + 1)
                If inAlto Then x += larghezze(i) Else y += hr
            Next
            Return If(inAlto, New Rectangle(r.X, r.Y + h + 2, r.Width, r.Height - h - 2), New Rectangle(r.X, r.Y, r.Width - w - 4, r.Height))
        End Function

        Private Sub DisegnaSimbolo(g As Graphics, s As Series, r As Rectangle)
            Dim colore = ColoreSerie(s)
            If s.ChartType = SeriesChartType.Area OrElse s.ChartType = SeriesChartType.SplineArea OrElse s.ChartType = SeriesChartType.Column Then
                Using b As New SolidBrush(colore)
                    g.FillRectangle(b, r)
                End Using
                Return
            End If
            If s.ChartType <> SeriesChartType.Point Then
                Using p = Penna(colore, s.BorderWidth, s.BorderDashStyle)
                    g.DrawLine(p, r.Left, r.Top + r.Height \ 2, r.Right, r.Top + r.Height \ 2)
                End Using
            End If
            DisegnaMarcatore(g, s, colore, New PointF(r.Left + r.Width / 2.0F, r.Top + r.Height / 2.0F))
        End Sub

        Private Shared Sub DisegnaMarcatore(g As Graphics, s As Series, colore As Color, q As PointF)
            If s.MarkerStyle = MarkerStyle.None AndAlso s.ChartType <> SeriesChartType.Point Then Return
            Using b As New SolidBrush(colore)
                g.FillEllipse(b, q.X - s.MarkerSize / 2.0F, q.Y - s.MarkerSize / 2.0F, s.MarkerSize, s.MarkerSize)
            End Using
        End Sub

        Private Sub DisegnaArea(g As Graphics, a As ChartArea, r As Rectangle)
            a.RecalculateAxesScale()
            Dim serie = a.SerieDellArea()
            Dim conY2 = a.AxisY2.Enabled = AxisEnabled.True OrElse serie.Any(Function(s) s.YAxisType = AxisType.Secondary)
            Dim hr = CInt(g.MeasureString("Ag", Font).Height)
            Dim altezzaTitolo = Function(asse As Axis) If(asse.Title = "", 0, CInt(g.MeasureString("Ag", If(asse.TitleFont, Font)).Height))
            Dim larghezzaY = Function(asse As Axis) asse.Tacche(asse.Passo).Select(Function(t) CInt(g.MeasureString(asse.Etichetta(t), Font).Width)).DefaultIfEmpty(0).Max() + 4 + altezzaTitolo(asse)
            Dim sinistra = larghezzaY(a.AxisY), destra = If(conY2, larghezzaY(a.AxisY2), hr)
            Dim p As New Rectangle(r.X + sinistra, r.Y + hr \ 2, r.Width - sinistra - destra, r.Height - hr - 4 - altezzaTitolo(a.AxisX) - hr \ 2)
            If p.Width < 10 OrElse p.Height < 10 Then Return
            DisegnaAsse(g, a.AxisX, p, r, True, False, hr)
            DisegnaAsse(g, a.AxisY, p, r, False, False, hr)
            If conY2 Then DisegnaAsse(g, a.AxisY2, p, r, False, True, hr)
            g.DrawRectangle(Pens.Black, p)
            Dim stato = g.Save()
            g.SetClip(p, CombineMode.Intersect)
            ' Lines and areas stay inside the plot; markers and labels may stand over its edge.
            For Each s In serie
                DisegnaSerie(g, s, a.AxisX, If(s.YAxisType = AxisType.Secondary, a.AxisY2, a.AxisY), p, False)
            Next
            g.Restore(stato)
            For Each s In serie
                DisegnaSerie(g, s, a.AxisX, If(s.YAxisType = AxisType.Secondary, a.AxisY2, a.AxisY), p, True)
            Next
        End Sub

        ''' <summary>Pixel of the scaled value t: along p's width for X, up p's height for Y.</summary>
        Private Shared Function Posizione(asse As Axis, t As Double, p As Rectangle, orizzontale As Boolean) As Single
            Return If(orizzontale, asse.Pixel(t, p.Left, p.Right), asse.Pixel(t, p.Bottom, p.Top))
        End Function

        ''' <summary>Grid lines, labels and title of one axis: X below p, Y at its left, the secondary Y at its right.</summary>
        Private Sub DisegnaAsse(g As Graphics, asse As Axis, p As Rectangle, r As Rectangle, orizzontale As Boolean, destra As Boolean, hr As Integer)
            Dim griglia = asse.MajorGrid
            If griglia.Enabled Then
                Using penna = Chart.Penna(griglia.LineColor, 1, griglia.LineDashStyle)
                    For Each t In asse.Tacche(If(griglia.Interval > 0, griglia.Interval, asse.Passo))
                        Dim q = Posizione(asse, t, p, orizzontale)
                        If orizzontale Then g.DrawLine(penna, q, p.Top, q, p.Bottom) Else g.DrawLine(penna, p.Left, q, p.Right, q)
                    Next
                End Using
            End If
            For Each t In asse.Tacche(asse.Passo)
                Dim q = Posizione(asse, t, p, orizzontale), testo = asse.Etichetta(t), m = g.MeasureString(testo, Font)
                If orizzontale Then
                    g.DrawString(testo, Font, Brushes.Black, q - m.Width / 2, p.Bottom + 2)
                Else
                    g.DrawString(testo, Font, Brushes.Black, If(destra, p.Right + 2, p.Left - 2 - m.Width), q - m.Height / 2)
                End If
            Next
            If asse.Title = "" Then Return
            Dim f = If(asse.TitleFont, Font), mt = g.MeasureString(asse.Title, f)
            If orizzontale Then
                g.DrawString(asse.Title, f, Brushes.Black, p.Left + (p.Width - mt.Width) / 2, p.Bottom + 4 + hr)
                Return
            End If
            ' Read upwards at the left edge, downwards at the right edge.
            Dim stato = g.Save()
            g.TranslateTransform(If(destra, r.Right, r.Left), p.Top + p.Height / 2.0F)
            g.RotateTransform(If(destra, 90, -90))
            g.DrawString(asse.Title, f, Brushes.Black, -mt.Width / 2, 0)
            g.Restore(stato)
        End Sub

        ''' <summary>The series' lines, areas or columns, or with etichette its markers and labels.</summary>
        Private Sub DisegnaSerie(g As Graphics, s As Series, ax As Axis, ay As Axis, p As Rectangle, etichette As Boolean)
            Dim punti As New List(Of PointF), valori As New List(Of DataPoint)
            For i = 0 To s.Points.Count - 1
                Dim dp = s.Points(i), x = If(s.IsXValueIndexed, i + 1, dp.XValue), y = dp.YValues(0)
                ' A logarithmic axis cannot show zero or less.
                If (ax.IsLogarithmic AndAlso x <= 0) OrElse (ay.IsLogarithmic AndAlso y <= 0) Then Continue For
                punti.Add(New PointF(Posizione(ax, ax.Trasforma(x), p, True), Posizione(ay, ay.Trasforma(y), p, False)))
                valori.Add(dp)
            Next
            If punti.Count = 0 Then Return
            Dim colore = ColoreSerie(s), vettore = punti.ToArray()
            If etichette Then
                DisegnaEtichette(g, s, colore, punti, valori, p)
                Return
            End If
            Dim base = Posizione(ay, If(ay.IsLogarithmic, ay.Da, Math.Max(ay.Da, Math.Min(0, ay.A))), p, False)
            Select Case s.ChartType
                Case SeriesChartType.Line, SeriesChartType.Spline
                    If punti.Count > 1 Then
                        Using penna = Chart.Penna(colore, s.BorderWidth, s.BorderDashStyle)
                            If s.ChartType = SeriesChartType.Spline Then g.DrawCurve(penna, vettore, 0.5F) Else g.DrawLines(penna, vettore)
                        End Using
                    End If
                Case SeriesChartType.Area, SeriesChartType.SplineArea
                    Using percorso As New GraphicsPath, b As New SolidBrush(colore)
                        If s.ChartType = SeriesChartType.SplineArea AndAlso punti.Count > 1 Then percorso.AddCurve(vettore, 0.5F) Else percorso.AddLines(vettore)
                        percorso.AddLine(punti.Last.X, base, punti(0).X, base)
                        g.FillPath(b, percorso)
                    End Using
                Case SeriesChartType.Column
                    ' Each column takes PointWidth of the narrowest space between neighbouring points.
                    Dim spazio = If(punti.Count > 1, Enumerable.Range(1, punti.Count - 1).Min(Function(i) Math.Abs(punti(i).X - punti(i - 1).X)), 0.0F)
                    If spazio <= 0 Then spazio = p.Width / (punti.Count + 1.0F)
                    Dim w = CSng(spazio * s.LarghezzaColonna())
                    Using b As New SolidBrush(colore)
                        For Each q In punti
                            g.FillRectangle(b, q.X - w / 2, Math.Min(q.Y, base), w, Math.Abs(base - q.Y))
                        Next
                    End Using
            End Select
        End Sub

        Private Sub DisegnaEtichette(g As Graphics, s As Series, colore As Color, punti As List(Of PointF), valori As List(Of DataPoint), p As Rectangle)
            Dim f = If(s.Font, Font)
            For i = 0 To punti.Count - 1
                If Not New RectangleF(p.X - 1, p.Y - 1, p.Width + 2, p.Height + 2).Contains(punti(i)) Then Continue For
                DisegnaMarcatore(g, s, colore, punti(i))
                If valori(i).Label = "" Then Continue For
                Dim testo = valori(i).Label
                Dim m = g.MeasureString(testo, f)
                Dim box As New RectangleF(punti(i).X - m.Width / 2, punti(i).Y - m.Height - s.MarkerSize, m.Width, m.Height)
                If Not s.LabelBackColor.IsEmpty Then
                    Using b As New SolidBrush(s.LabelBackColor)
                        g.FillRectangle(b, box)
                    End Using
                End If
                If Not s.LabelBorderColor.IsEmpty Then
                    Using pn As New Pen(s.LabelBorderColor)
                        g.DrawRectangle(pn, box.X, box.Y, box.Width, box.Height)
                    End Using
                End If
                g.DrawString(testo, f, Brushes.Black, box.Location)
            Next
        End Sub
    End Class

End Namespace
