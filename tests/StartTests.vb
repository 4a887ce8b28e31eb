Imports System.Reflection
Imports System.Windows.Forms
Imports DalroDex

''' <summary>
''' The start as the application framework makes it: the main form is shown, so its own Load runs (translation, new project,
''' drawing tab bound as a tab, ribbon, start-up file, licence state, demo countdown, updates). The licence stand-in refuses
''' and opens its activation window modal: a timer on this thread closes it, as a user's Chiudi does. The demo countdown's
''' timer is stopped as soon as Load has run, so its End never reaches the test host. Then the ribbon's New project.
''' </summary>
<Collection("UI")>
Public Class StartTests
    Private Const Interni = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared Function Membro(o As Object, nome As String) As Object
        Dim p = o.GetType.GetProperty(nome, Interni)
        Return If(p IsNot Nothing, p.GetValue(o), o.GetType.GetField(nome, Interni).GetValue(o))
    End Function

    <Fact>
    Public Sub AvvioENuovoProgetto()
        Dim chiuse As New List(Of String)
        Using mdi As New MdiForm1, t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       chiuse.Add(f.Text) : f.Close()
                                   Next
                               End Sub
            t.Start()
            Try
                mdi.Show()
            Finally
                DirectCast(Membro(mdi, "TimerDemo"), Timer).Stop()
            End Try
            Assert.Equal(1, chiuse.Count)

            Dim schede As TabControl = Membro(mdi, "ClosableTabControl1"), disegno As Form_Disegno = Membro(mdi, "Form_Disegno")
            Assert.Equal(1, schede.TabCount)
            Assert.Equal(0, schede.SelectedIndex)
            Assert.Same(disegno, schede.SelectedTab.Controls(0))

            ' A model on the canvas, then New project from its ribbon button.
            nodi.AddRange({New PointF(0, 0), New PointF(2, 0), New PointF(0, 1)})
            elementiPiani.Add(New ElementoPiano(0, 1, 2, 0, 0))
            disegno.Redraw(True)
            Dim entita = disegno.GetCanvas.ActiveDocument.GetObjectList
            Assert.NotEmpty(entita)
            DirectCast(Membro(mdi, "RB_Nuovo"), C1.Win.Ribbon.RibbonButton).PerformClick()

            Assert.Empty(nodi)
            Assert.Empty(elementiPiani)
            Assert.Null(mesh)
            Assert.Equal(2, materiali.Count)
            Assert.Empty(entita)
            Assert.Equal(1, chiuse.Count)
            mdi.Close()
        End Using
    End Sub
End Class
