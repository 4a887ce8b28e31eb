' Stands in for the CAD library of namespace Geostru.xDirectCad, written from DalroDex's callers (Form_Disegno,
' Form_Risultati, Form_GenerazioneMesh, Form_ProgettoAutomatico, Form_FasiDiCostruzione, DisegnoRisultati,
' Modulo_CadInteractions, MdiForm1), not from the library: the Canvas control, its DirectCAD document, the GCad*
' entities, the print dialog and the DXF export. It keeps what the app draws, paints it with GDI+, zooms (all, in,
' out, window, wheel), pans, converts pixels to drawing units and renders the view to a bitmap.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.Text
Imports Geostru.xDirectCad.GeoStruCad
Imports Geostru.xDirectCad.GeoStruCad.Objects

Namespace Geostru.xDirectCad

    Public Enum xdcDrawStyle
        Solid
    End Enum

    Public Class DXStyle
        Public Enum DXCadStyle
            Continuos
        End Enum
    End Class

    ''' <summary>A view: pixel size, pixels per drawing unit and the drawing point at its centre (y upwards).</summary>
    Friend Class Vista
        Public W, H As Integer, S, Cx, Cy As Double
        Sub New(w As Integer, h As Integer, s As Double, cx As Double, cy As Double)
            Me.W = w : Me.H = h : Me.S = s : Me.Cx = cx : Me.Cy = cy
        End Sub
        ''' <summary>Pixel position, kept within a million pixels so that GDI+ never gets an overflowing coordinate.</summary>
        Function P(x As Double, y As Double) As PointF
            Return New PointF(CSng(Math.Max(-1000000.0, Math.Min(1000000.0, W / 2 + (x - Cx) * S))), CSng(Math.Max(-1000000.0, Math.Min(1000000.0, H / 2 - (y - Cy) * S))))
        End Function
    End Class

    Public Class Canvas
        Inherits Panel

        Public Enum StyleDraw
            Line
        End Enum

        Public ReadOnly Property ActiveDocument As DirectCAD
        Public Property License As String
        Public Property Trial As Boolean
        Public Property AllowMouseFunct As Boolean = True
        Public Property GuideLines As Boolean
        Public Property ZoomRWindow As Boolean
        Public Property AngleDistance As String
        Public Property DrawColor As Color = Color.Black
        Public Property DrawSmoothingMode As SmoothingMode = SmoothingMode.AntiAlias
        Public Property DrawStyle As Integer

        Friend Scala As Double = 1, Cx, Cy As Double
        Private temp As List(Of GCadObjBase)
        Private inizioPan, inizioFinestra As Point?, mouse As Point

        Public Sub New()
            ActiveDocument = New DirectCAD(Me)
            SetStyle(ControlStyles.Selectable Or ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint Or
                     ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Friend ReadOnly Property VistaCorrente As Vista
            Get
                Return New Vista(Math.Max(Width, 1), Math.Max(Height, 1), Scala, Cx, Cy)
            End Get
        End Property

        Public Sub ZoomAll()
            Dim r As RectangleF? = Nothing
            For Each o In ActiveDocument.GetObjectList()
                Dim e = o.Estensione()
                If e.HasValue Then r = If(r.HasValue, RectangleF.Union(r.Value, e.Value), e.Value)
            Next
            If r.HasValue Then ZoomRect(r.Value.Left, r.Value.Top, r.Value.Right, r.Value.Bottom) : vistaTotale = {Scala, Cx, Cy} Else Invalidate()
        End Sub

        ' The view ZoomAll left (scale, centre): a resize that finds it unchanged fits the drawing to the new size.
        Private vistaTotale As Double()
        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            If vistaTotale IsNot Nothing AndAlso vistaTotale.SequenceEqual({Scala, Cx, Cy}) Then ZoomAll()
        End Sub

        Public Sub ZoomIn()
            Scala *= 1.5 : Invalidate()
        End Sub

        Public Sub ZoomOut()
            Scala /= 1.5 : Invalidate()
        End Sub

        ''' <summary>Fits the drawing rectangle (x1, y1)-(x2, y2) into the control with a 5% margin.</summary>
        Private Sub ZoomRect(x1 As Double, y1 As Double, x2 As Double, y2 As Double)
            Dim v = VistaCorrente
            Dim dx = Math.Abs(x2 - x1), dy = Math.Abs(y2 - y1)
            If dx + dy = 0 Then dx = 1 : dy = 1
            dx = Math.Max(dx, 0.000000001) : dy = Math.Max(dy, 0.000000001)
            Scala = Math.Min(v.W / dx, v.H / dy) * 0.95
            Cx = (x1 + x2) / 2 : Cy = (y1 + y2) / 2
            Invalidate()
        End Sub

        Public Sub dwTempObject(oggetti As List(Of GCadObjBase))
            temp = oggetti
            Refresh()
        End Sub

        Public Function GetBitmapCurrentView(w As Integer, h As Integer) As Bitmap
            Dim v = VistaCorrente, bmp As New Bitmap(w, h)
            Using g = Graphics.FromImage(bmp)
                g.Clear(BackColor)
                Disegna(g, New Vista(w, h, Scala * Math.Min(w / v.W, h / v.H), Cx, Cy))
            End Using
            Return bmp
        End Function

        Friend Sub Disegna(g As Graphics, v As Vista)
            g.SmoothingMode = DrawSmoothingMode
            If ActiveDocument.ShowGrid OrElse ActiveDocument.ShowRulers Then DisegnaGriglia(g, v)
            For Each o In ActiveDocument.GetObjectList()
                o.Disegna(g, v)
            Next
        End Sub

        ''' <summary>Grid lines and ruler labels at a 1-2-5 step of 20 to 80 pixels.</summary>
        Private Sub DisegnaGriglia(g As Graphics, v As Vista)
            Dim passo = Math.Pow(10, Math.Floor(Math.Log10(40 / v.S)))
            If Not (passo > 0 AndAlso passo < Double.MaxValue) Then Exit Sub
            If passo * v.S < 20 Then passo *= 5 Else If passo * v.S < 40 Then passo *= 2
            Dim x0 = Math.Ceiling((v.Cx - v.W / 2 / v.S) / passo), y0 = Math.Ceiling((v.Cy - v.H / 2 / v.S) / passo)
            Using penna As New Pen(Color.FromArgb(40, DrawColor)), f As New Font(Font.FontFamily, 7)
                For k = 0 To CInt(v.W / v.S / passo)
                    Dim x = (x0 + k) * passo, p = v.P(x, 0)
                    If ActiveDocument.ShowGrid Then g.DrawLine(penna, p.X, 0, p.X, v.H)
                    If ActiveDocument.ShowRulers Then g.DrawString(x.ToString("G6"), f, Brushes.DimGray, p.X + 1, 1)
                Next
                For k = 0 To CInt(v.H / v.S / passo)
                    Dim y = (y0 + k) * passo, p = v.P(0, y)
                    If ActiveDocument.ShowGrid Then g.DrawLine(penna, 0, p.Y, v.W, p.Y)
                    If ActiveDocument.ShowRulers Then g.DrawString(y.ToString("G6"), f, Brushes.DimGray, 1, p.Y + 1)
                Next
            End Using
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim v = VistaCorrente
            Disegna(e.Graphics, v)
            If temp IsNot Nothing Then
                For Each o In temp
                    o.Disegna(e.Graphics, v)
                Next
                temp = Nothing
            End If
            If GuideLines Then
                e.Graphics.DrawLine(Pens.Gray, mouse.X, 0, mouse.X, Height)
                e.Graphics.DrawLine(Pens.Gray, 0, mouse.Y, Width, mouse.Y)
            End If
            If inizioFinestra.HasValue Then
                Using penna As New Pen(DrawColor) With {.DashStyle = DashStyle.Dash}
                    e.Graphics.DrawRectangle(penna, Rettangolo(inizioFinestra.Value, mouse))
                End Using
            End If
        End Sub

        Private Shared Function Rettangolo(a As Point, b As Point) As Rectangle
            Return Rectangle.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y))
        End Function

        ' Mouse functions: wheel zooms about the pointer, middle button pans, Shift+left (or right with
        ' ZoomRWindow) drags a zoom window.
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            mouse = e.Location
            If AllowMouseFunct Then
                If e.Button = MouseButtons.Middle Then inizioPan = e.Location
                If (e.Button = MouseButtons.Left AndAlso ModifierKeys = Keys.Shift) OrElse (e.Button = MouseButtons.Right AndAlso ZoomRWindow) Then inizioFinestra = e.Location
            End If
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            If inizioPan.HasValue Then
                Cx -= (e.X - mouse.X) / Scala : Cy += (e.Y - mouse.Y) / Scala
            End If
            mouse = e.Location
            If inizioPan.HasValue OrElse inizioFinestra.HasValue OrElse GuideLines Then Invalidate()
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If inizioFinestra.HasValue Then
                Dim r = Rettangolo(inizioFinestra.Value, e.Location)
                inizioFinestra = Nothing
                If r.Width > 3 AndAlso r.Height > 3 Then
                    ZoomRect(ActiveDocument.xPixToPt(r.Left), ActiveDocument.yPixToPt(r.Top), ActiveDocument.xPixToPt(r.Right), ActiveDocument.yPixToPt(r.Bottom))
                End If
                Invalidate()
            End If
            inizioPan = Nothing
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            If AllowMouseFunct Then
                Dim x = ActiveDocument.xPixToPt(e.X), y = ActiveDocument.yPixToPt(e.Y)
                Scala *= If(e.Delta > 0, 1.25, 0.8)
                Cx = x - (e.X - Width / 2) / Scala : Cy = y + (e.Y - Height / 2) / Scala
                Invalidate()
            End If
            MyBase.OnMouseWheel(e)
        End Sub
    End Class

    ''' <summary>Print dialog: a print preview of the canvas drawn as vectors into the page margins.</summary>
    Public Class GCadPrint
        Inherits PrintPreviewDialog

        Public Class GCadPrintSettings
            Public Orientation As Integer, ScaleXPercent, ScaleYPercent, Margin As Single, Copies, ColorMode As Integer
            ''' <summary>The language names the dialog's texts; the stand-in's print preview has none of its own.</summary>
            Sub New(language As String, orientation As Integer, scaleXPercent As Single, scaleYPercent As Single, margin As Single, copies As Integer, colorMode As Integer)
                Me.Orientation = orientation : Me.ScaleXPercent = scaleXPercent : Me.ScaleYPercent = scaleYPercent
                Me.Margin = margin : Me.Copies = copies : Me.ColorMode = colorMode
            End Sub
        End Class

        Private ReadOnly cad As Canvas, imp As GCadPrintSettings

        Public Sub New(documento As DirectCAD, impostazioni As GCadPrintSettings)
            cad = documento.Cad : imp = impostazioni
            Document = New PrintDocument()
            Document.DefaultPageSettings.Landscape = imp.Orientation <> 0
            Document.DefaultPageSettings.Color = imp.ColorMode <> 0
            Document.PrinterSettings.Copies = CShort(Math.Max(1, imp.Copies))
            AddHandler Document.PrintPage, AddressOf StampaPagina
        End Sub

        Private Sub StampaPagina(sender As Object, e As PrintPageEventArgs)
            Dim a = Rectangle.Inflate(e.MarginBounds, -CInt(imp.Margin), -CInt(imp.Margin))
            a.Size = New Size(CInt(a.Width * imp.ScaleXPercent / 100), CInt(a.Height * imp.ScaleYPercent / 100))
            Dim v = cad.VistaCorrente
            e.Graphics.SetClip(a)
            e.Graphics.TranslateTransform(a.X, a.Y)
            cad.Disegna(e.Graphics, New Vista(a.Width, a.Height, cad.Scala * Math.Min(a.Width / v.W, a.Height / v.H), cad.Cx, cad.Cy))
        End Sub
    End Class

End Namespace

Namespace Geostru.xDirectCad.GeoStruCad

    ''' <summary>The drawing held by a canvas: its entities and the pixel/drawing-unit conversions.</summary>
    Public Class DirectCAD
        Friend ReadOnly Cad As Canvas
        Private ReadOnly oggetti As New List(Of GCadObjBase)
        Public Shared Property DefaultCad As DirectCAD
        Public Property TollerancePixel As Integer = 5
        Public Property ShowGrid As Boolean
        Public Property ShowRulers As Boolean

        Friend Sub New(cad As Canvas)
            Me.Cad = cad
        End Sub

        Private Function Aggiungi(Of T As GCadObjBase)(o As T) As T
            oggetti.Add(o)
            Return o
        End Function

        Public Function dwLine(x1 As Double, y1 As Double, x2 As Double, y2 As Double, colore As Color, Optional stile As DashStyle? = Nothing) As GCadLine
            Return Aggiungi(New GCadLine With {.X1 = x1, .Y1 = y1, .X2 = x2, .Y2 = y2, .Colore = colore, .Stile = If(stile, CType(Cad.DrawStyle, DashStyle))})
        End Function

        Public Function dwPolyGon(x() As Double, y() As Double, n As Integer, bordo As Color, riempimento As Color, Optional etichetta As String = "") As GCadPoligon
            Return Aggiungi(New GCadPoligon(x, y, n) With {.BorderColor = bordo, .FillColor = riempimento, .Label = etichetta, .Chiuso = True})
        End Function

        Public Function dwPolyLine(x() As Double, y() As Double, n As Integer, colore As Color) As GCadPoligon
            Return Aggiungi(New GCadPoligon(x, y, n) With {.BorderColor = colore, .IsPolyLine = True})
        End Function

        Public Function dwCircle(x As Double, y As Double, raggio As Double, bordo As Color, riempimento As Color) As GCadCircle
            Return Aggiungi(New GCadCircle With {.X = x, .Y = y, .Raggio = raggio, .Colore = bordo, .FillColor = riempimento})
        End Function

        Public Function dwPoint(x As Double, y As Double, colore As Color, dimensione As Integer, stile As Integer, pixel As Boolean) As GCadPoint
            Return Aggiungi(New GCadPoint(CSng(x), CSng(y), 0) With {.Colore = colore, .Size = dimensione, .Style = stile, .IsWidthPixel = pixel})
        End Function

        Public Function dwPrint(testo As String, x As Double, y As Double, altezza As Double, angolo As Double, colore As Color) As GCadText
            Return Aggiungi(New GCadText With {.Text = testo, .insertPoint = New GCadPoint(CSng(x), CSng(y), 0), .Height = altezza, .Angle = angolo, .Colore = colore})
        End Function

        Public Sub Cls()
            oggetti.Clear()
            Cad.Invalidate()
        End Sub

        Public Sub DrawAll()
            Cad.Invalidate()
        End Sub

        Public Sub SetAsDefaultCad()
            DefaultCad = Me
        End Sub

        Public Sub RemoveLastObject()
            If oggetti.Count > 0 Then oggetti.RemoveAt(oggetti.Count - 1)
        End Sub

        Public Function GetObjectList() As List(Of GCadObjBase)
            Return oggetti
        End Function

        Public Function TextHeight(altezza As Single) As Single
            Return altezza
        End Function

        ''' <summary>Width in drawing units of a text whose height is altezza drawing units.</summary>
        Public Function TextWidth(testo As String, altezza As Single) As Single
            Using bmp As New Bitmap(1, 1), g = Graphics.FromImage(bmp), f As New Font(FontFamily.GenericSansSerif, 100, GraphicsUnit.Pixel)
                Return g.MeasureString(testo, f, PointF.Empty, StringFormat.GenericTypographic).Width / 100 * altezza
            End Using
        End Function

        Public Function xPixToPt(px As Integer) As Double
            Dim v = Cad.VistaCorrente
            Return v.Cx + (px - v.W / 2) / v.S
        End Function

        Public Function yPixToPt(py As Integer) As Double
            Dim v = Cad.VistaCorrente
            Return v.Cy - (py - v.H / 2) / v.S
        End Function

        ''' <summary>Writes the entities as a plain DXF ENTITIES section; with no name a save dialog asks for one.</summary>
        Public Sub DXFExportGUI(nomeFile As String)
            If String.IsNullOrEmpty(nomeFile) Then
                Using d As New SaveFileDialog With {.Filter = "DXF (*.dxf)|*.dxf", .DefaultExt = "dxf"}
                    If d.ShowDialog() <> DialogResult.OK Then Exit Sub
                    nomeFile = d.FileName
                End Using
            End If
            Dim sb As New StringBuilder("0" & vbCrLf & "SECTION" & vbCrLf & "2" & vbCrLf & "ENTITIES" & vbCrLf)
            For Each o In oggetti
                o.Dxf(sb)
            Next
            sb.Append("0" & vbCrLf & "ENDSEC" & vbCrLf & "0" & vbCrLf & "EOF" & vbCrLf)
            IO.File.WriteAllText(nomeFile, sb.ToString())
        End Sub
    End Class

End Namespace

Namespace Geostru.xDirectCad.GeoStruCad.Objects

    Public MustInherit Class GCadObjBase
        Public Property Label As String = ""
        Public Property Tag As Object
        Public Property Colore As Color = Color.Black

        Public Overridable ReadOnly Property PerimeterPoits As List(Of PointF)
            Get
                Return New List(Of PointF)
            End Get
        End Property

        Friend MustOverride Sub Disegna(g As Graphics, v As Vista)
        ''' <summary>Drawing-unit bounds for ZoomAll, or Nothing.</summary>
        Friend MustOverride Function Estensione() As RectangleF?
        Friend MustOverride Sub Dxf(sb As StringBuilder)

        Friend Shared Sub Entita(sb As StringBuilder, tipo As String, ParamArray codiciValori() As Object)
            sb.Append("0" & vbCrLf & tipo & vbCrLf & "8" & vbCrLf & "0" & vbCrLf)
            For i = 0 To codiciValori.Length - 1 Step 2
                sb.Append(codiciValori(i) & vbCrLf & Convert.ToString(codiciValori(i + 1), CultureInfo.InvariantCulture) & vbCrLf)
            Next
        End Sub

        Friend Shared Function Rett(x1 As Double, y1 As Double, x2 As Double, y2 As Double) As RectangleF?
            Return RectangleF.FromLTRB(CSng(Math.Min(x1, x2)), CSng(Math.Min(y1, y2)), CSng(Math.Max(x1, x2)), CSng(Math.Max(y1, y2)))
        End Function
    End Class

    Public Class GCadLine
        Inherits GCadObjBase
        Public X1, Y1, X2, Y2 As Double, Stile As DashStyle
        Public Property LineWidth As Integer = 1
        Public Property IsPixelWidth As Boolean

        Friend Overrides Sub Disegna(g As Graphics, v As Vista)
            Using p As New Pen(Colore, If(IsPixelWidth, Math.Max(1, LineWidth), 1)) With {.DashStyle = Stile}
                g.DrawLine(p, v.P(X1, Y1), v.P(X2, Y2))
            End Using
        End Sub

        Friend Overrides Function Estensione() As RectangleF?
            Return Rett(X1, Y1, X2, Y2)
        End Function

        Friend Overrides Sub Dxf(sb As StringBuilder)
            Entita(sb, "LINE", 10, X1, 20, Y1, 11, X2, 21, Y2)
        End Sub
    End Class

    Public Class GCadPoligon
        Inherits GCadObjBase
        Public ReadOnly X(), Y() As Double
        Public Property BorderColor As Color
        Public Property FillColor As Color
        Public Property BorderWidth As Integer = 1
        ''' <summary>Fill transparency in percent.</summary>
        Public Property Transparency As Integer
        Public Property IsPolyLine As Boolean
        Friend Chiuso As Boolean

        Friend Sub New(x() As Double, y() As Double, n As Integer)
            Me.X = x.Take(n).ToArray() : Me.Y = y.Take(n).ToArray()
        End Sub

        Public Sub ClosePolygon()
            Chiuso = True
        End Sub

        Public Overrides ReadOnly Property PerimeterPoits As List(Of PointF)
            Get
                Return X.Select(Function(xi, i) New PointF(CSng(xi), CSng(Y(i)))).ToList()
            End Get
        End Property

        Friend Overrides Sub Disegna(g As Graphics, v As Vista)
            If X.Length < 2 Then Exit Sub
            Dim pts = X.Select(Function(xi, i) v.P(xi, Y(i))).ToArray()
            If Not IsPolyLine AndAlso X.Length > 2 Then
                Using b As New SolidBrush(Color.FromArgb(CInt(FillColor.A * (100 - Math.Min(Math.Max(Transparency, 0), 100)) / 100), FillColor))
                    g.FillPolygon(b, pts)
                End Using
            End If
            Using p As New Pen(BorderColor, Math.Max(1, BorderWidth))
                If Chiuso Then g.DrawPolygon(p, pts) Else g.DrawLines(p, pts)
            End Using
        End Sub

        Friend Overrides Function Estensione() As RectangleF?
            If X.Length = 0 Then Return Nothing
            Return Rett(X.Min, Y.Min, X.Max, Y.Max)
        End Function

        Friend Overrides Sub Dxf(sb As StringBuilder)
            Dim n = X.Length - If(Chiuso, 0, 1)
            For i = 0 To n - 1
                Dim j = (i + 1) Mod X.Length
                Entita(sb, "LINE", 10, X(i), 20, Y(i), 11, X(j), 21, Y(j))
            Next
        End Sub
    End Class

    Public Class GCadCircle
        Inherits GCadObjBase
        Public X, Y, Raggio As Double
        Public Property FillColor As Color

        Friend Overrides Sub Disegna(g As Graphics, v As Vista)
            Dim c = v.P(X, Y), r = CSng(Raggio * v.S)
            Using b As New SolidBrush(FillColor), p As New Pen(Colore)
                g.FillEllipse(b, c.X - r, c.Y - r, 2 * r, 2 * r)
                g.DrawEllipse(p, c.X - r, c.Y - r, 2 * r, 2 * r)
            End Using
        End Sub

        Friend Overrides Function Estensione() As RectangleF?
            Return Rett(X - Raggio, Y - Raggio, X + Raggio, Y + Raggio)
        End Function

        Friend Overrides Sub Dxf(sb As StringBuilder)
            Entita(sb, "CIRCLE", 10, X, 20, Y, 40, Raggio)
        End Sub
    End Class

    ''' <summary>A point: a drawn marker, and the x, y, z triple the app reads from DXF files.</summary>
    Public Class GCadPoint
        Inherits GCadObjBase
        Public x, y, z As Single
        Public Property Size As Integer = 3
        ''' <summary>3 draws a round marker, any other value a square one.</summary>
        Public Property Style As Integer
        Public Property IsWidthPixel As Boolean

        Public Sub New(x As Single, y As Single, z As Single)
            Me.x = x : Me.y = y : Me.z = z
        End Sub

        Friend Overrides Sub Disegna(g As Graphics, v As Vista)
            Dim c = v.P(x, y), r = CSng(If(IsWidthPixel, Size, Size * v.S) / 2)
            Using b As New SolidBrush(Colore)
                If Style = 3 Then g.FillEllipse(b, c.X - r, c.Y - r, 2 * r, 2 * r) Else g.FillRectangle(b, c.X - r, c.Y - r, 2 * r, 2 * r)
            End Using
        End Sub

        Friend Overrides Function Estensione() As RectangleF?
            Return Rett(x, y, x, y)
        End Function

        Friend Overrides Sub Dxf(sb As StringBuilder)
            Entita(sb, "POINT", 10, x, 20, y, 30, z)
        End Sub
    End Class

    ''' <summary>A text anchored at its bottom-left corner; Height is in drawing units, or pixels when IsPixelFixed.</summary>
    Public Class GCadText
        Inherits GCadObjBase
        Public insertPoint As GCadPoint
        Public Property Text As String
        Public Property Height As Double
        Public Property Angle As Double
        Public Property IsPixelFixed As Boolean

        Friend Overrides Sub Disegna(g As Graphics, v As Vista)
            Dim px = CSng(Math.Min(Math.Max(If(IsPixelFixed, Height, Height * v.S), 1), 1000))
            Dim c = v.P(insertPoint.x, insertPoint.y), stato = g.Save()
            Using f As New Font(FontFamily.GenericSansSerif, px, GraphicsUnit.Pixel), b As New SolidBrush(Colore)
                g.TranslateTransform(c.X, c.Y)
                g.RotateTransform(CSng(-Angle))
                g.DrawString(Text, f, b, 0, -g.MeasureString(Text, f).Height)
            End Using
            g.Restore(stato)
        End Sub

        Friend Overrides Function Estensione() As RectangleF?
            Return Rett(insertPoint.x, insertPoint.y, insertPoint.x, insertPoint.y)
        End Function

        Friend Overrides Sub Dxf(sb As StringBuilder)
            Entita(sb, "TEXT", 10, insertPoint.x, 20, insertPoint.y, 40, Height, 50, Angle, 1, Text)
        End Sub
    End Class

End Namespace
