' Panel that paints its own progress bar. OnPaint fills the client area with ColoreSfondo, draws a
' bar in ColoreBarra whose width is Value's share of Max, and writes CustomText at the left.
' Setting Value or CustomText repaints only when the matching Invalidate flag is on. Both flags
' are off by default, so callers otherwise invalidate or refresh the control themselves.
Imports System.Drawing.Drawing2D
<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class CustomProgressBar
    Inherits Panel
    ''' <summary>
    ''' Colours for background, bar and text, read on each paint; changing them does not repaint by
    ''' itself.
    ''' </summary>
    Public ColoreSfondo As Color
    Public ColoreBarra As Color
    Public ColoreTesto As Color

#Region " Declarations "

    Private _customText As String
    Public Property InvalidateOnTextChanged() As Boolean
        Get
            Return _InvalidateOnTextChanged
        End Get
        Set(ByVal value As Boolean)
            _InvalidateOnTextChanged = value
        End Set
    End Property
    Private _InvalidateOnTextChanged As Boolean

    Public Property InvalidateOnValueChanged() As Boolean
        Get
            Return _InvalidateOnValueChanged
        End Get
        Set(ByVal value As Boolean)
            _InvalidateOnValueChanged = value
        End Set
    End Property
    Private _InvalidateOnValueChanged As Boolean

    Public Property CustomText() As String
        Get
            Return _customText
        End Get
        Set(ByVal value As String)
            _customText = value
            If InvalidateOnTextChanged = True Then
                Me.Invalidate()
            End If
        End Set
    End Property
    Private _value As Integer

    Public Property Value() As Integer
        Get
            Return _value
        End Get
        Set(ByVal value As Integer)
            _value = value
            If InvalidateOnValueChanged = True Then
                Me.Invalidate()
            End If
        End Set
    End Property
    Private _max As Integer

    Public Property Max() As Integer
        Get
            Return _max
        End Get
        Set(ByVal value As Integer)
            _max = value
        End Set
    End Property
    Private _min As Integer

    Public Property Min() As Integer
        Get
            Return _min
        End Get
        Set(ByVal value As Integer)
            _min = value
        End Set
    End Property
#End Region

#Region " Constructors "

    Public Sub New()
        _customText = df.sf(23239)
        InvalidateOnTextChanged = False
        InvalidateOnValueChanged = False
        ColoreSfondo = Color.LightGray
        ColoreBarra = Color.FromArgb(200, Color.CornflowerBlue)
        ColoreTesto = Color.Black
        ' UserPaint with AllPaintingInWmPaint and double buffering routes all drawing through
        ' OnPaint and avoids flicker on repeated invalidations.
        MyBase.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        Me.DoubleBuffered = True
        Me.Font = New Font(df.sf(23363), 8, FontStyle.Italic)
    End Sub


#End Region

#Region " Overridden Methods "

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        Dim rec As Rectangle = Me.ClientRectangle
        Dim gr As Graphics = e.Graphics

        Using backColorBrush As Brush = New SolidBrush(Me.ColoreSfondo)
            gr.FillRectangle(backColorBrush, rec)
        End Using
        ' The bar is drawn only when both Value and Max are positive, which also keeps the
        ' division away from zero; Min plays no part. Its width is Value * Width / Max, e.g. Value
        ' 30 and Max 120 on a 200-pixel panel give 50 pixels.
        If Me.Value > 0 AndAlso Me.Max > 0 Then
            Dim rect As Rectangle = New Rectangle(rec.X, CInt(rec.Y / 2), CInt(Me.Value * CSng(rec.Width) / Me.Max), rec.Height)
            Using ValueBrush As Brush = New SolidBrush(Me.ColoreBarra)
                gr.FillRectangle(ValueBrush, rect)
            End Using
        End If
        Dim TextSize As SizeF = gr.MeasureString(Me.CustomText, Me.Font)
        ' Centres the text vertically, shifted 2 pixels down: height 20 and text height 12 give y
        ' = 10 - 6 + 2 = 6.
        Dim TextLocation As Point = New Point(2, CInt(rec.Height / 2 - TextSize.Height / 2 + 2))
        Using ForeBrush As Brush = New SolidBrush(ColoreTesto)
            gr.DrawString(Me.CustomText, Me.Font, ForeBrush, TextLocation)
        End Using
    End Sub

#End Region

End Class
