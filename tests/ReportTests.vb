Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DalroDex
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing

''' <summary>
''' The Word report of a 1 x 2 m block of 1 x 2 cells (two triangles each) in Module_Dati, base fixed, sides on rollers,
''' a load on the top and no accelerogram (a DalroDex project), solved by the program's own path (Module_Calcolo.CreaSolver,
''' Calcola, GeneraRisultati, RisultatiEstesi), written by ReportXMLGenerator.GeneraRelazione with the drawing tab open and read back.
''' </summary>
<Collection("UI")>
Public Class ReportTests
    <Fact>
    Public Sub RelazioneDiUnModelloAnalizzato()
        Dim file = Path.Combine(Path.GetTempPath(), "relazione_prova.docx")
        Using mdi As New MdiForm1
            Modello(mdi, 1, 2)
            datiGenerali.Progettista = "Ing. Rossi"
            Analizza(0)

            ' Asked for: cover, theory (no file here: left out), the nodes table of the input data, the settings, the
            ' plots, and every numeric result the results window lists, as the settings form ticks them by default.
            Dim scelta As New Form_ReportSetting.RobaStampabile With {.Copertina = True, .CenniTeorici = True, .DatiInput = True,
                .ImpostazioniAnalisi = True, .PlotRisultati = True, .RisultatiNumerici = True}
            scelta.Nodi_DatiInput.AddRange({"Nodi", "Elenco"})
            Using f As New Form_RisultatiNumerici(risultati.RisultatiCore, Nothing)
                Dim albero As TreeView = Membro(f, "TreeView1")
                scelta.Nodi_RisultatiNumerici.AddRange(albero.Nodes.Cast(Of TreeNode).SelectMany(Function(n) n.Nodes.Cast(Of TreeNode).Prepend(n)).Select(Function(n) n.Text))
            End Using
            Dim disegno As Form = Membro(mdi, "Form_Disegno")
            disegno.Show()
            Call New ReportXMLGenerator(file, scelta).GeneraRelazione(CancellationToken.None)
            disegno.Close()
        End Using

        Using doc = WordprocessingDocument.Open(file, False)
            Dim corpo = doc.MainDocumentPart.Document.Body
            Dim titoli = corpo.Elements(Of W.Paragraph).Where(Function(p) p.ParagraphProperties?.ParagraphStyleId IsNot Nothing).
                Select(Function(p) p.ParagraphProperties.ParagraphStyleId.Val.Value & ":" & p.InnerText).ToList
            Assert.Equal({"Heading1:Dati", "Heading1:Analisi Lineare"}, titoli.Where(Function(t) t.StartsWith("Heading1")))
            Assert.Equal({"Heading2:Impostazioni comuni", "Heading2:Plot risultati", "Heading2:Risultati numerici", "Heading3:Tensioni", "Heading4:TensioniAiPuntiDiGauss",
                          "Heading3:Deformazioni", "Heading4:DeformazioneAiPuntiDiGauss", "Heading3:Spostamenti", "Heading4:SpostamentiElementiPiani"},
                         titoli.SkipWhile(Function(t) t <> "Heading1:Analisi Lineare").Skip(1))
            Assert.Contains("Heading3:Nodi", titoli)
            Assert.DoesNotContain(titoli, Function(t) t.Contains("Cenni teorici"))
            Assert.Contains("Ing. Rossi", corpo.InnerText)
            Dim tabelle = corpo.Descendants(Of W.Table).Select(Function(t) t.Elements(Of W.TableRow).Select(Function(r) r.Elements(Of W.TableCell).Select(Function(c) c.InnerText).ToArray).ToArray).ToList
            ' The nodes: number, x, y; the Gauss-point stresses: two header rows, then element 1's sigma x and sigma y.
            Assert.Contains(tabelle, Function(t) t.Length = nodi.Count + 1 AndAlso nodi.Select(Function(n, i) String.Join(";", t(i + 1).Take(3))).SequenceEqual(nodi.Select(Function(n, i) $"{i + 1};{n.X};{n.Y}")))
            Dim sg = risultati.RisultatiCore.Frm_GaussSTresses_VSFlexGrid1, tensioni = tabelle.First(Function(t) t(0)(0) = "Elemento piano")
            Assert.Equal(elementiPiani.Count + 2, tensioni.Length)
            Assert.Equal(CDbl(sg(2, 1)), Double.Parse(tensioni(2)(1), Globalization.CultureInfo.InvariantCulture), 2)
            Assert.Equal(CDbl(sg(2, 2)), Double.Parse(tensioni(2)(2), Globalization.CultureInfo.InvariantCulture), 2)
            ' The plot chapter holds the plots of the one analysis.
            Dim capitolo = corpo.Elements.SkipWhile(Function(e) e.InnerText <> "Plot risultati" OrElse TryCast(e, W.Paragraph)?.ParagraphProperties?.ParagraphStyleId Is Nothing).TakeWhile(Function(e) e.InnerText <> "Risultati numerici")
            Assert.NotEmpty(capitolo.SelectMany(Function(e) e.Descendants(Of W.Drawing)))
            ' Mesh, triangulation, stage and result plots, each placed once.
            Assert.True(doc.MainDocumentPart.ImageParts.Count > 4)
            Assert.Equal(doc.MainDocumentPart.ImageParts.Count, corpo.Descendants(Of W.Drawing).Count)
        End Using
    End Sub

    ''' <summary>
    ''' The report as the ribbon starts it (Form_ReportSetting's Genera, the save dialog answered, the report not opened after),
    ''' with Windows Forms' check on cross-thread use of controls on: every window, the save dialog and the hidden forms the
    ''' generator reads included, is made on the UI thread, no error is shown and the report is written.
    ''' </summary>
    <Fact>
    Public Sub RelazioneDalNastro()
        Dim file = Path.Combine(Path.GetTempPath(), "relazione_nastro.docx"), altroThread As New List(Of String), messaggi As New List(Of String), visti As New HashSet(Of Form)
        IO.File.Delete(file)
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            Using mdi As New MdiForm1, t = TimerDialoghi(Sub(f)
                                                            If f.InvokeRequired Then altroThread.Add(f.GetType.Name)
                                                            If Not f.Visible OrElse Not f.Modal OrElse Not visti.Add(f) Then Return
                                                            If TypeOf f Is Form_ReportSetting Then
                                                                f.BeginInvoke(Sub()
                                                                                  CType(Membro(f, "CheckBox1"), CheckBox).Checked = False
                                                                                  CType(Membro(f, "B_Calcola"), Button).PerformClick()
                                                                                  f.DialogResult = DialogResult.OK
                                                                              End Sub)
                                                            ElseIf f.GetType.Name = "DialogForm" Then
                                                                f.BeginInvoke(Sub()
                                                                                  Chiama(Membro(f, "owner"), "SetFileAndDirectory", file) ' folder and name, whatever folder the dialog last showed
                                                                                  CType(f.AcceptButton, Button).PerformClick()
                                                                              End Sub)
                                                            Else
                                                                messaggi.Add(f.Text) : f.Close()
                                                            End If
                                                        End Sub, True)
                Avvia(mdi)
                Modello(mdi, 1, 2)
                Analizza(0)
                Chiama(mdi, "RibbonExecute", Membro(mdi, "RB_Relazione"), EventArgs.Empty)
                mdi.Close()
            End Using
        Finally
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
        Assert.Single(messaggi) ' the licence stand-in's activation window
        Assert.Empty(altroThread)
        Assert.True(IO.File.Exists(file))
    End Sub
End Class
