''' <summary>
''' Shows help text on a coloured panel that grows when the mouse enters and shrinks back when it
''' leaves. The mouse handlers set Stato, whose setter either calls AdjustHeight to fit the wrapped
''' text or restores the fixed height, then requests a repaint. OnPaint picks the text colour from
''' the same state.
''' </summary>
Public Class TutorialArea
    Inherits Panel

    Private inactiveTextColor As Color = Color.FromArgb(163, 192, 255)
    Private activeTextColor As Color = Color.White
    ''' <summary>
    ''' BackColor and Padding here, and Text below, hide the inherited Control members inside this
    ''' class, so painting and measuring use these values.
    ''' </summary>
    Private BackColor As Color = Color.FromArgb(43, 87, 154)
    Private Padding As Integer = 5
    Private altezzaPredefinita As Integer = 28

    Private textFont As New Font("Microsoft YaHei", 9)

    Public Enum Stati
        INATTIVO = 0
        ATTIVO = 1
    End Enum

    Private _stato As Stati
    Private _text As String = "Name the stage and select the procedure to follow: as all following sections, what you'll compute will always relate to the active stage."

    Public Property Stato As Stati
        Get
            Return _stato
        End Get
        Set(value As Stati)
            _stato = value

            Select Case value
                Case Stati.ATTIVO
                    AdjustHeight()
                    Invalidate()
                Case Else
                    ' Leaving the active state always restores the fixed 28-pixel height, whatever
                    ' AdjustHeight had set.
                    Size = New Size(Width, altezzaPredefinita)
                    Invalidate()
            End Select

        End Set
    End Property

    Public Property Text As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            _text = value
            Invalidate()
        End Set
    End Property

    Public Sub New()
        DoubleBuffered = True
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)

        Dim g As Graphics = e.Graphics
        Dim textColor As Color = If((CInt(Stato) = CInt(Stati.INATTIVO)), inactiveTextColor, activeTextColor)

        Using textBrush As New SolidBrush(textColor)
            Dim textRect As Rectangle = New Rectangle(Me.Padding, Me.Padding, Me.ClientSize.Width - 2 * Me.Padding, Me.ClientSize.Height - 2 * Me.Padding)

            Using sf As New StringFormat
                sf.Trimming = StringTrimming.EllipsisCharacter
                ' LineLimit lays out only whole lines that fit, and the ellipsis marks text that
                ' is cut off while the panel is collapsed.
                sf.FormatFlags = StringFormatFlags.LineLimit
                sf.LineAlignment = StringAlignment.Near
                sf.Alignment = StringAlignment.Near

                ' Disegna il colore di sfondo
                Using backgroundBrush As New SolidBrush(BackColor)
                    g.FillRectangle(backgroundBrush, ClientRectangle)
                End Using

                g.DrawString(Text, textFont, textBrush, textRect, sf)
            End Using
        End Using
    End Sub

    Private Sub TutorialArea_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter
        Stato = Stati.ATTIVO
    End Sub

    Private Sub TutorialArea_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        Stato = Stati.INATTIVO
    End Sub

    Private Sub AdjustHeight()
        Dim requiredHeight As Integer
        Dim textSize As SizeF
        Using g As Graphics = CreateGraphics()
            ' The width limit matches the drawing rectangle, so the text wraps here as it will
            ' when drawn, and the measured height covers every line.
            textSize = g.MeasureString(Text, textFont, ClientSize.Width - 2 * Padding)
        End Using
        requiredHeight = CInt(textSize.Height) + 2 * Padding
        ' The panel only grows here: text measured at 50 pixels needs 60, so a 28-pixel panel
        ' becomes 60 tall, while a taller panel is left unchanged.
        If requiredHeight > Height Then
            Size = New Size(Width, requiredHeight)
        End If
    End Sub
End Class
