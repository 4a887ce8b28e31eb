Imports System.Windows.Forms
Imports DalroDex
Imports Geostru.Translation

''' <summary>
''' The ribbon's support jobs. The shortcut list is opened from its ribbon button on the started main window (whose Load
''' makes the shortcut tables); the language change runs with a timer on this thread that picks English in the language
''' window and answers No to the restart, so the test host is not restarted.
''' </summary>
<Collection("UI")>
Public Class SupportTests

    <Fact>
    Public Sub ElencoShortcutDellaFinestraPrincipale()
        Dim righe As New List(Of String)
        Using mdi As New MdiForm1, t = TimerDialoghi(Sub(f)
                                                        If TypeOf f Is Form_Shortcut Then righe.AddRange(f.Controls.OfType(Of ListView).Single.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "=" & i.SubItems(1).Text))
                                                        f.Close()
                                                    End Sub)
            Avvia(mdi)
            DirectCast(Membro(mdi, "RB_Shortcuts"), C1.Win.Ribbon.RibbonButton).PerformClick()
            Dim tasti As New KeysConverter
            Dim attese = mdi.ShortcutDisegno.Concat(mdi.ShortcutPlotRisultati).Select(Function(v) tasti.ConvertToString(v.Key) & "=" & v.Value.Lr).ToList
            Assert.Equal(28, attese.Count)
            Assert.Equal(attese, righe)
            Assert.Contains("Ctrl+S=Salva", righe)
            Assert.Contains("F1=Shortcut", righe)
            mdi.Close()
        End Using
    End Sub

    <Fact>
    Public Sub CambiaLinguaMemorizzaLaLingua()
        Dim prima = ClassTranslate.Translate().CurrentLanguage, viste As New List(Of String)
        Using holder As New Form, t = TimerDialoghi(Sub(f)
                                                       Dim lingue = f.Controls.OfType(Of ComboBox).FirstOrDefault
                                                       If lingue IsNot Nothing Then lingue.SelectedItem = If(prima = "Inglese", "Spagnolo", "Inglese")
                                                       viste.Add(f.Text)
                                                       f.DialogResult = If(lingue Is Nothing, DialogResult.No, DialogResult.OK) ' OK in the language window, No to the restart
                                                   End Sub)
            Try
                Dim utility = GetType(MdiForm1).Assembly.GetType("DalroDex.Module_Utility") ' a Friend module
                utility.GetMethod("CambiaLingua").Invoke(Nothing, {holder, utility.GetMethod("GetProductName").Invoke(Nothing, Nothing)})
                Dim scelta = If(prima = "Inglese", "Spagnolo", "Inglese")
                Assert.Equal({"Lingua", scelta}, viste)
                Assert.Equal(scelta, ClassTranslate.Translate().CurrentLanguage)
            Finally
                ClassTranslate.Translate().CurrentLanguage = prima
            End Try
        End Using
    End Sub
End Class
