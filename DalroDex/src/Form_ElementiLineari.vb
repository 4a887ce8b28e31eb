' Dialog that turns an ordered list of node indices into a chain of ElementoLineare entries added
' to the shared elementiLineari collection. The constructor fills the material, phase and type
' lists, and the OK handler builds the elements from the three selections.
Option Strict Off

Imports System.Runtime.Versioning

<SupportedOSPlatform("windows")>
Public Class Form_ElementiLineari
    Private ReadOnly indici As List(Of Integer)
    Public Sub New(ByVal indici As List(Of Integer), ByVal faseCorrente As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        TranslateForm(Me)
        Me.indici = indici
        With CB_Materiali.Items
            For i = 0 To materialiBeam.Count - 1
                ' Labels count from 1, but the stored material is the zero-based SelectedIndex, so
                ' item "1 - X" maps to materialiBeam(0).
                .Add((i + 1).ToString & " - " & materialiBeam(i).Name & "")
            Next
        End With
        CB_Materiali.SelectedIndex = 0

        With CB_FaseA.Items
            For i = 1 To fasi.Count
                .Add(String.Format(Lr(1099, ""), i))
            Next
        End With

        ' faseCorrente is used as a zero-based position in fasi.
        CB_FaseA.SelectedIndex = faseCorrente

        With CB_Tipologia.Items
            .Add(df.sf(14919))
            .Add(df.sf(14920))
        End With
        CB_Tipologia.SelectedIndex = 0

    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        ' When this returns False nothing is added and the dialog stays open.
        If MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then

            ' Each consecutive pair of indices becomes one element, so n indices give n-1
            ' elements: {3,7,9} yields 3-7 and 7-9, and fewer than two indices add nothing.
            For i = 1 To indici.Count - 1
                ' Type index 0 maps to Timoshenko and any other index maps to Bernoulli.
                elementiLineari.Add(New ElementoLineare(indici(i - 1), indici(i), CB_Materiali.SelectedIndex, CB_FaseA.SelectedIndex, If(CB_Tipologia.SelectedIndex = 0, ElementoLineare.Tipi.Timoshenko, ElementoLineare.Tipi.Bernoulli)))
            Next

            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click

        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub Form_ElementiLineari_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub
End Class
