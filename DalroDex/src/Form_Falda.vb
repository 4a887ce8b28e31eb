' Dialog that turns a list of points into NodoFalda entries added to the shared falda collection.
' Each entry carries a start phase and an end phase, picked from two lists built from fasi.
Option Strict Off

Imports System.Runtime.Versioning

<SupportedOSPlatform("windows")>
Public Class Form_Falda
    Private points As List(Of PointF)
    Public Sub New(ByVal points As List(Of PointF), ByVal faseCorrente As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        TranslateForm(Me)

        Me.points = points

        ' DropDownList blocks typed text, so SelectedIndex always names a listed phase.
        CB_FaseA.DropDownStyle = ComboBoxStyle.DropDownList
        CB_FaseB.DropDownStyle = ComboBoxStyle.DropDownList

        With CB_FaseA.Items
            For i = 1 To fasi.Count
                .Add(String.Format(Lr(1099, ""), i))
            Next
        End With

        With CB_FaseB.Items
            For i = 1 To fasi.Count
                .Add(String.Format(Lr(1099, ""), i))
            Next
        End With

        CB_FaseA.SelectedIndex = faseCorrente
        ' The second phase defaults to the last one, and the first starts at the current phase.
        CB_FaseB.SelectedIndex = CB_FaseB.Items.Count - 1

    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click

        If MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then

            ' Every point gets the same pair of zero-based phase indices.
            For Each p In points
                falda.Add(New NodoFalda(p.X, p.Y, CB_FaseA.SelectedIndex, CB_FaseB.SelectedIndex))
            Next

            Me.DialogResult = DialogResult.OK
        End If

    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click

        Me.DialogResult = DialogResult.Cancel
    End Sub

End Class
