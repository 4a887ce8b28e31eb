' Draws a horizontal row of numbered circles joined by line segments to show progress through
' phases. PhaseCount, CurrentPhase and the three size properties clamp their input and call
' Invalidate. NextPhase and PreviousPhase move only within 1 to PhaseCount. Each change therefore
' leads to OnPaint, which recomputes the whole layout from the current fields. Circles up to the
' current phase are coloured and later ones are grey.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class StepProgressBar
    Inherits UserControl
    Private _phaseCount As Integer = 3
    Private _currentPhase As Integer = 1
    Private _circleDiameter As Integer = 40
    Private _lineThickness As Integer = 4
    Private _lineLength As Integer = 40

    <Category("Behavior"), Description("Numero di fasi da visualizzare")>
    Public Property PhaseCount As Integer
        Get
            Return _phaseCount
        End Get
        Set(value As Integer)
            If value < 1 Then value = 1
            _phaseCount = value
            ' Lowering the count pulls the current phase down too, so CurrentPhase never exceeds
            ' PhaseCount; e.g. setting the count to 3 while phase 4 is current leaves phase 3
            ' current.
            If _currentPhase > _phaseCount Then _currentPhase = _phaseCount
            Invalidate()
        End Set
    End Property

    <Category("Behavior"), Description("Fase attualmente attiva (1-based)")>
    Public Property CurrentPhase As Integer
        Get
            Return _currentPhase
        End Get
        Set(value As Integer)
            If value < 1 Then value = 1
            ' Out-of-range values are clamped rather than rejected: with three phases, 0 becomes 1
            ' and 7 becomes 3.
            If value > _phaseCount Then value = _phaseCount
            _currentPhase = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Diametro dei cerchi")>
    Public Property CircleDiameter As Integer
        Get
            Return _circleDiameter
        End Get
        Set(value As Integer)
            ' Values under 10 are raised to 10, so the radius used in OnPaint is at least 5.
            If value < 10 Then value = 10
            _circleDiameter = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Spessore dei segmenti")>
    Public Property LineThickness As Integer
        Get
            Return _lineThickness
        End Get
        Set(value As Integer)
            If value < 1 Then value = 1
            _lineThickness = value
            Invalidate()
        End Set
    End Property

    <Category("Appearance"), Description("Lunghezza dei segmenti")>
    Public Property LineLength As Integer
        Get
            Return _lineLength
        End Get
        Set(value As Integer)
            If value < 5 Then value = 5
            _lineLength = value
            Invalidate()
        End Set
    End Property

    ''' <summary>Passa alla fase successiva (se ne esiste una).</summary>
    Public Sub NextPhase()
        If _currentPhase < _phaseCount Then
            _currentPhase += 1
            Invalidate()
        End If
    End Sub

    ''' <summary> Torna alla fase precedente (se ne esiste una). </summary>
    Public Sub PreviousPhase()
        ' The colon keeps Invalidate inside the single-line If, so the control repaints only when
        ' the phase actually changes.
        If _currentPhase > 1 Then _currentPhase -= 1 : Invalidate()
    End Sub

    Public Sub New()
        DoubleBuffered = True
        ' ResizeRedraw repaints on every resize, because the row is centred on the current Width
        ' and Height.
        SetStyle(ControlStyles.ResizeRedraw, True)
        Size = New Size(300, 80)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g = e.Graphics
        g.SmoothingMode = SmoothingMode.AntiAlias

        '--- geometry ---------------------------------------------------------
        Dim r = _circleDiameter \ 2
        ' With 3 phases, diameter 40 and length 40, the row is 3*40 + 2*40 = 200 wide, so a
        ' 300-pixel control gives leftX 50 and centres at 70, 150 and 230. A control narrower than
        ' the row gives a negative leftX and clips both ends.
        Dim connW = _phaseCount * _circleDiameter + (_phaseCount - 1) * _lineLength
        Dim leftX = (Width - connW) \ 2
        Dim centerY = Height \ 2

        '--- centres ----------------------------------------------------------
        Dim pts As New List(Of Point)
        For i As Integer = 0 To _phaseCount - 1
            Dim cx = leftX + i * (_circleDiameter + _lineLength) + r
            Dim cy = centerY
            pts.Add(New Point(cx, cy))
        Next

        '--- connectors -------------------------------------------------------
        For i As Integer = 0 To pts.Count - 2
            Dim p1 = pts(i), p2 = pts(i + 1)
            ' A segment is blue only once the phase after it is reached: with current phase 2, the
            ' segment between circles 1 and 2 is blue and the one between 2 and 3 is grey.
            Dim active = (i + 1 <= _currentPhase) AndAlso (i + 2 <= _currentPhase)
            Dim col = If(active, Color.CornflowerBlue, Color.LightGray)
            Using pen As New Pen(col, _lineThickness)
                ' Offsetting by r runs each segment from the edge of one circle to the edge of the
                ' next.
                g.DrawLine(pen, p1.X + r, p1.Y, p2.X - r, p2.Y)
            End Using
        Next

        '--- circles & numbers ------------------------------------------------
        For i As Integer = 0 To pts.Count - 1
            Dim active = (i + 1 <= _currentPhase)
            Dim bg = If(active, Color.CornflowerBlue, Color.LightGray)
            Dim fg = If(active, Color.White, Color.Black)

            Dim rect = New Rectangle(pts(i).X - r, pts(i).Y - r, _circleDiameter, _circleDiameter)

            ' -- disegna il cerchio
            Using br As New SolidBrush(bg)
                g.FillEllipse(br, rect)
            End Using

            ' -- disegna il numero di fase al centro
            Using sf As New StringFormat() With {
            .Alignment = StringAlignment.Center,
            .LineAlignment = StringAlignment.Center
        }
            Using br As New SolidBrush(fg)
                ' Centre alignment around the point places the 1-based number in the middle of its
                ' circle.
                g.DrawString((i + 1).ToString(), Font, br, pts(i), sf)
            End Using
            End Using
        Next
    End Sub
End Class
