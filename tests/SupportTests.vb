Imports System.Reflection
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

    Private Const Interni = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Shared Function Membro(o As Object, nome As String) As Object
        Dim p = o.GetType.GetProperty(nome, Interni)
        Return If(p IsNot Nothing, p.GetValue(o), o.GetType.GetField(nome, Interni).GetValue(o))
    End Function

    <Fact>
    Public Sub ElencoShortcutDellaFinestraPrincipale()
        Dim righe As New List(Of String)
        Using mdi As New MdiForm1, t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       If TypeOf f Is Form_Shortcut Then righe.AddRange(f.Controls.OfType(Of ListView).Single.Items.Cast(Of ListViewItem).Select(Function(i) i.Text & "=" & i.SubItems(1).Text))
                                       f.Close()
                                   Next
                               End Sub
            t.Start()
            Try
                mdi.Show()
            Finally
                DirectCast(Membro(mdi, "TimerDemo"), Timer).Stop()
            End Try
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
        Using holder As New Form, t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       Dim lingue = f.Controls.OfType(Of ComboBox).FirstOrDefault
                                       If lingue IsNot Nothing Then lingue.SelectedItem = If(prima = "Inglese", "Spagnolo", "Inglese")
                                       viste.Add(f.Text)
                                       f.DialogResult = If(lingue Is Nothing, DialogResult.No, DialogResult.OK) ' OK in the language window, No to the restart
                                   Next
                               End Sub
            t.Start()
            Try
                Dim utility = GetType(MdiForm1).Assembly.GetType("DalroDex.Module_Utility") ' a Friend module
                utility.GetMethod("CambiaLingua").Invoke(Nothing, {holder, utility.GetMethod("GetProductName").Invoke(Nothing, Nothing)})
                Dim scelta = If(prima = "Inglese", "Spagnolo", "Inglese")
                Assert.Equal({"Lingua", scelta}, viste)
                Assert.Equal(scelta, ClassTranslate.Translate().CurrentLanguage)
                Assert.Equal(scelta, New ClassTranslate().CurrentLanguage) ' as the restarted program reads it
            Finally
                ClassTranslate.Translate().CurrentLanguage = prima
            End Try
        End Using
    End Sub
End Class
