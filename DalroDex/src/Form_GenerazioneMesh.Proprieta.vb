' Holds form state: a snap flag, the active tool, whose change resets temporary points and the
' cursor, and the current file name, which is mirrored in the window title.
Imports System.Drawing.Drawing2D
Imports C1.Win.FlexGrid
Imports Dormeto
Imports Dormeto.WinForms
Imports Dormeto.xDirectCad

Partial Public Class Form_GenerazioneMesh
    Inherits System.Windows.Forms.Form

    Public Property SnapGrid As Boolean = False

    Friend Property Tool As Tools
        Set(value As Tools)
            ' Any points collected under the previous tool are discarded on every assignment, even
            ' if the same tool is set again.
            TMPPoints.Clear()
            Canvas1.Cursor = Cursors.Cross
            _tool = value
        End Set
        Get
            Return _tool
        End Get
    End Property

    Public Property CurrentFile As String
        Get
            Return _currentFile
        End Get
        Set(value As String)
            _currentFile = value
            ' With Nothing, the title is just the Lr text; otherwise " - " and the file name are
            ' appended.
            If value Is Nothing Then
                Me.Text = Lr(Me.Tag, "DALRODEX")
            Else
                Me.Text = Lr(Me.Tag, "DALRODEX") & " - " & value
            End If
        End Set
    End Property
End Class
