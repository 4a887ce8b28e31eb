' Hosts forms as pages of a tab control. BindForm turns a form into a borderless, docked child and
' routes its show, hide, caption and dispose events to FormVisibilityChanged, which adds or
' selects a page keyed by the form's Tag, or removes that page. Each tab is owner-drawn with a
' shortened caption and, from index Fixed on, a coloured close box that MouseDown turns into a
' Close call on the hosted form. Resizing or switching tabs makes the hosted form lay itself out
' again to fit the page.
Option Strict Off
Imports System.Windows.Forms

<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class ClosableTabControl
    Inherits TabControl

    Public Property CloseButtonGap As Integer
    Public Property CloseButtonColor As Color
    Public Property DefaultTabColor As Color
    Public Property SelectedTabBackColor As Color
    Public Property SelectedTabForeColor As Color
    Public Property NewPagesAutoSelection As Boolean
    ''' <summary>
    ''' Count of leading tabs without a close box; DrawItem and MouseDown compare tab indexes
    ''' against it, so with the default of 1 only tab 0 is unclosable.
    ''' </summary>
    Public Property Fixed As Integer

    ''' <summary>Values for Fixed: how many leading tabs have no close box.</summary>
    Public Enum FixTabs
        None
        SingleLine
    End Enum

    Public Sub New()
        MyBase.New()
        Me.CloseButtonGap = 2
        Me.CloseButtonColor = Color.Tomato
        Me.DefaultTabColor = Color.FromKnownColor(Drawing.KnownColor.Control)
        Me.SelectedTabBackColor = Color.FromKnownColor(Drawing.KnownColor.ControlLightLight)
        Me.SelectedTabForeColor = Color.Black
        Me.NewPagesAutoSelection = True
        Me.Fixed = 1
        Me.DrawMode = TabDrawMode.OwnerDrawFixed
        Me.SizeMode = TabSizeMode.Normal
        Me.ItemSize = New Size(150, MyBase.ItemSize.Height)
    End Sub

    ''' <summary>
    ''' Removes every page, so call it before binding forms; a zero height is replaced by the font
    ''' height plus 7.
    ''' </summary>
    Public Sub Initialize()
        Me.TabPages.Clear()
        ' Windows takes the designer's zero tab height as the default height, Mono literally.
        If Me.ItemSize.Height = 0 Then Me.ItemSize = New Size(Me.ItemSize.Width, Me.Font.Height + 7)
    End Sub

    ''' <summary>
    ''' Call before the form is shown: setting TopLevel to False is what lets a form be added to a
    ''' page's Controls, and every show, hide, caption change or dispose then reaches
    ''' FormVisibilityChanged.
    ''' </summary>
    Public Sub BindForm(f As Form)
        AddHandler f.TextChanged, AddressOf FormVisibilityChanged
        AddHandler f.VisibleChanged, AddressOf FormVisibilityChanged
        AddHandler f.Shown, AddressOf FormVisibilityChanged ' Mono raises no VisibleChanged for a form that is not top-level
        AddHandler f.Disposed, AddressOf FormVisibilityChanged ' nor on closing it: Close disposes it
        f.TopLevel = False
        f.ControlBox = False
        f.Dock = DockStyle.Fill
        f.FormBorderStyle = FormBorderStyle.None
        f.MinimizeBox = False
        f.MaximizeBox = False
    End Sub
    ''' <summary>
    ''' Pages are keyed by the form's Tag: an empty Tag gets no page, and a Tag already on a page
    ''' just selects that page, which is also what a caption change on a shown form does.
    ''' </summary>
    Private Sub FormShowed(sender As Object, e As EventArgs)
        Dim form As Form = DirectCast(sender, Form)
        If Not String.IsNullOrEmpty(form.Tag) Then
            For Each p As TabPage In TabPages
                If p.Tag = form.Tag Then
                    SelectedTab = p
                    Return
                End If
            Next
            TabPages.Add(df.sf(23281))
            form.FormBorderStyle = FormBorderStyle.None
            Dim newPage As TabPage = TabPages(TabCount - 1)
            If NewPagesAutoSelection Then
                SelectedTab = newPage
            End If
            newPage.Tag = form.Tag
            ' The form must end up as Controls(0), which MouseDown and the resize handler cast
            ' back to Form.
            newPage.Controls.Clear()
            newPage.Controls.Add(form)
            newPage.Text = Lr(form.Tag, "")
            form.WindowState = FormWindowState.Maximized
        End If
    End Sub

    Private Sub FormVisibilityChanged(sender As Object, e As EventArgs)
        Dim form As Form = DirectCast(sender, Form)
        If Not form.Visible OrElse form.IsDisposed Then
            Dim p As TabPage = Nothing
            ' Leaves p on the page whose Tag matches; reaching the last page without a match
            ' clears it, e.g. tags A, B, C with form tag X give Nothing, while form tag C exits
            ' before the clearing.
            For Each p In TabPages
                If p.Tag = form.Tag Then Exit For
                If p Is TabPages(TabPages.Count - 1) Then
                    p = Nothing
                End If
            Next
            ' Removing the form before disposing the page keeps the page's disposal from disposing
            ' the form along with it.
            If p IsNot Nothing AndAlso Not String.IsNullOrEmpty(p.Text.Trim()) Then
                TabPages.Remove(p)
                p.Controls.Remove(form)
                p.Dispose()
            End If
        Else
            FormShowed(sender, e)
        End If
        form = Nothing
    End Sub

    Private Sub Me_DrawItem(sender As Object, e As DrawItemEventArgs) Handles Me.DrawItem
        Try
            Dim Tabs As TabPage = TabPages(e.Index)
            Dim r As Rectangle = GetTabRect(e.Index)
            If (e.State And DrawItemState.Selected) <> 0 Then
                Using b As SolidBrush = New SolidBrush(Control.DefaultBackColor)
                    b.Color = Me.SelectedTabBackColor
                    r.Inflate(2, 2)
                    e.Graphics.FillRectangle(b, r)
                    r.Inflate(-2, -2)
                End Using
            End If
            Using s As StringFormat = New StringFormat()
                s.Alignment = StringAlignment.Near
                s.LineAlignment = StringAlignment.Center
                Using b As SolidBrush = New SolidBrush(If((e.State And DrawItemState.Selected) <> 0, Me.SelectedTabForeColor, Tabs.ForeColor))
                    ' GetText is given the room left of the close box: a 150 by 20 tab at x 0 with
                    ' gap 2 leaves 126 pixels.
                    e.Graphics.DrawString(GetText(Tabs.Text, ItemToCloseBounds(r).Left - r.Left, e.Graphics, e.Font), e.Font, b, New Rectangle(r.X + 3, r.Y, r.Width - 3, r.Height), s)
                End Using
            End Using
            If e.Index > Me.Fixed - 1 Then
                r = ItemToCloseBounds(r)
                Using b As SolidBrush = New SolidBrush(Me.CloseButtonColor)
                    e.Graphics.FillRectangle(b, r)
                End Using
                r.Inflate(-2, -2)
                Using p As Pen = New Pen(Color.White, 1.75F)
                    ' After shrinking, a 22 by 16 box is 18 by 12, and each stroke starts 6 pixels
                    ' (18 \ 3) in from a side.
                    e.Graphics.DrawLine(p, r.Left + r.Width \ 3, r.Top, r.Right - r.Width \ 3, r.Bottom)
                    e.Graphics.DrawLine(p, r.Left + r.Width \ 3, r.Bottom, r.Right - r.Width \ 3, r.Top)
                End Using
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the text as is when it fits in w; otherwise joins lines with spaces and drops
    ''' trailing characters until the text plus '..' fits, keeping at least one character, and
    ''' returns an empty string when w is 0.
    ''' </summary>
    Private Function GetText(text As String, w As Integer, gr As Graphics, f As Font) As String
        Dim t As String
        If text.Length = 0 OrElse gr.MeasureString(text, f).Width <= w Then
            t = text
        Else
            If w = 0 Then
                Return ""
            End If
            t = text
            If t.Contains(Environment.NewLine) Then
                t = text.Replace(Environment.NewLine, " ")
            End If
            Do While gr.MeasureString(t + "..", f).Width > w
                If t.Length = 1 Then
                    Exit Do
                End If
                t = t.Substring(0, t.Length - 1)
            Loop
            t = t + ".."
        End If
        Return t
    End Function

    ''' <summary>
    ''' Only the selected tab's close box is tested, and only from index Fixed on; closing the
    ''' hosted form reaches FormVisibilityChanged, which drops its page.
    ''' </summary>
    Private Sub Me_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        If Me.SelectedIndex >= Me.Fixed Then
            Dim r As Rectangle = GetTabRect(Me.SelectedIndex)
            If ItemToCloseBounds(r).Contains(e.Location) Then
                DirectCast(Me.SelectedTab.Controls(0), Form).Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The box is Height + gap wide and Height - 2 * gap high, set in from the right edge by one
    ''' gap: for a 150 by 20 tab at the origin, x = 150 - 2 - 20 - 2 = 126, y = 2, size 22 by 16.
    ''' </summary>
    Private Function ItemToCloseBounds(r As Rectangle) As Rectangle
        Dim x As Integer = (r.Right - Me.CloseButtonGap - r.Height - Me.CloseButtonGap)
        Dim y As Integer = (r.Top + Me.CloseButtonGap)
        Dim w As Integer = r.Right - Me.CloseButtonGap - x
        Dim h As Integer = r.Bottom - Me.CloseButtonGap - y
        Return New Rectangle(x, y, w, h)
    End Function

    ''' <summary>
    ''' Cycling the hosted form through Normal and back to Maximized, after a one-pixel width change
    ''' and DoEvents, makes it lay itself out again to the page's size; tab switches run this too.
    ''' </summary>
    Private Sub MyBase_Resize(sender As Object, e As EventArgs) Handles Me.SizeChanged
        Dim t As TabPage = MyBase.SelectedTab
        If MyBase.SelectedTab IsNot Nothing Then
            If t.Controls.Count > 0 AndAlso t.Controls(0) IsNot Nothing Then
                Dim f As Form = DirectCast(t.Controls(0), Form)
                f.Size = New Size(f.Size.Width - 1, f.Size.Height)
                f.WindowState = FormWindowState.Normal
                System.Windows.Forms.Application.DoEvents()
                f.WindowState = FormWindowState.Maximized
                f.Dock = DockStyle.Fill
                f = Nothing
            End If
        End If
        t = Nothing
    End Sub

    Private Sub MyBase_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Me.SelectedIndexChanged
        MyBase_Resize(sender, e)
    End Sub

End Class
