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
    <Fact>
    Public Sub AvvioENuovoProgetto()
        Dim chiuse As New List(Of String)
        Using mdi As New MdiForm1, t = TimerDialoghi(Sub(f)
                                                        chiuse.Add(f.Text) : f.Close()
                                                    End Sub)
            Avvia(mdi)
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
            ' The ribbon's one text-tagged button fits no branch and is ignored.
            DirectCast(Membro(mdi, "RibbonButton1"), C1.Win.Ribbon.RibbonButton).PerformClick()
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
