Imports System.Collections
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports DalroDex
Imports DaltaBex

''' <summary>
''' The project file through the program's own code, on a main window that is made but not shown (its Load would start
''' the demo countdown): a small model in Module_Dati, with the results of a real linear run, is saved by SalvaProgetto,
''' a new project is started (NuovoProgetto) and the file is dropped on the window (MdiForm1_DragDrop, the path the
''' command line and the recent list share: ApriProgetto with a file name). Every field of Module_Dati is compared as text.
''' Any message box is closed at once and counted.
''' </summary>
<Collection("UI")>
Public Class ProjectFileTests
    Private messaggi As Integer

    Private Shared Sub Trascina(mdi As MdiForm1, file As String)
        Chiama(mdi, "MdiForm1_DragDrop", mdi, New DragEventArgs(New DataObject(DataFormats.FileDrop, {file}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
    End Sub

    ''' <summary>Runs a job while every window other than the main one and the drawing tab is closed and counted.</summary>
    Private Sub ChiudendoMessaggi(lavoro As Action)
        Using TimerDialoghi(Sub(f)
                                messaggi += 1 : f.Close()
                            End Sub, True)
            lavoro()
        End Using
    End Sub

    ''' <summary>Public fields and properties, one level of objects after another; numbers to 6 digits, colours as ARGB.</summary>
    Private Shared Function Testo(o As Object, Optional livello As Integer = 0) As String
        If o Is Nothing Then Return "-"
        Dim t = o.GetType
        If TypeOf o Is Double OrElse TypeOf o Is Single Then Return CDbl(o).ToString("G6")
        If TypeOf o Is Color Then Return DirectCast(o, Color).ToArgb.ToString
        If TypeOf o Is String OrElse t.IsPrimitive OrElse t.IsEnum OrElse TypeOf o Is Date OrElse livello > 6 Then Return o.ToString
        If TypeOf o Is IEnumerable Then Return "[" & String.Join(",", DirectCast(o, IEnumerable).Cast(Of Object).Select(Function(x) Testo(x, livello + 1))) & "]"
        If t.Namespace.StartsWith("System") Then Return o.ToString
        Const pub = BindingFlags.Public Or BindingFlags.Instance
        Return "{" & String.Join(";", t.GetFields(pub).Select(Function(f) f.Name & "=" & Testo(f.GetValue(o), livello + 1)).Concat(
            t.GetProperties(pub).Where(Function(p) p.GetIndexParameters.Length = 0).Select(Function(p) p.Name & "=" & Testo(p.GetValue(o), livello + 1)))) & "}"
    End Function

    Private Shared Function Modello() As Dictionary(Of String, String)
        Return GetType(Module_Dati).GetFields(BindingFlags.Public Or BindingFlags.Static).ToDictionary(Function(f) f.Name, Function(f) Testo(f.GetValue(Nothing)))
    End Function

    ''' <summary>A 1 x 1 square of two triangles, two stages, one of everything the project file holds.</summary>
    Private Shared Sub CostruisciModello()
        datiGenerali = New Settaggi_DatiGeneraliProgetto With {.Progettista = "Ing. Rossi", .Descrizione = "Prova", .Luogo = "Roma", .Data = New Date(2024, 3, 5)}
        materialiBeam.Add(New MaterialeBeam("B_2", Color.Teal, 2.1E+8, 0.02, 0.0001, 8.1E+7, 0.015, 78.5, 235, 0.1, 0.01))
        Dim png As New MemoryStream
        Using b As New Bitmap(2, 2) : b.Save(png, Imaging.ImageFormat.Png) : End Using
        nodi.AddRange({New PointF(0, 0), New PointF(1, 0), New PointF(1, 1), New PointF(0, 1)})
        mesh = New MeshClass(nodi.ToList, New List(Of Regione) From {New Regione({0, 1, 2, 3}, 1, False)}, 1, 0, 0.5, 2, New ImmagineRaster(New PointF(0.5, -1.5), 2.5, png.ToArray))
        LSB = 3
        elementiPiani.AddRange({New ElementoPiano(0, 1, 2, 1, 0), New ElementoPiano(0, 2, 3, 1, 0)})
        fasi.AddRange({New Fase({StatoRegione.Attiva}), New Fase({StatoRegione.Scavata})})
        geosintetici.Add(New Geosintetico(2, 3, 0, 1, Comportamenti.Randomica))
        chiodi.Add(New Chiodo(0, New PointF(0.25, 0.5), 1, New PointF(0.75, 0.5), 0, Chiodo.Modelli.Anchored, Comportamenti.Randomica, 1))
        elementiLineari.Add(New ElementoLineare(3, 2, 0, 0, 1))
        nodiFissi.AddRange({New NodoFisso(0, True, True, 0, 1), New NodoFisso(1, False, True, 0, 1)})
        vincoliIdraulici.Add(New VincoloIdraulico(2, VincoloIdraulico.Tipologie.Variabile, 1.5, 0, 1))
        spostamentiAssegnati.Add(New SpostamentoAssegnato(3, True, 0, False, -0.25, 1, 1))
        molleElastiche.Add(New MollaElastica(2, 100, 250, 0, 1))
        stagedAnalysis.AddRange({True, False})
        carichiNodali.Add(New CaricoNodale(2, 0, -50, 0, 1))
        carichiDistribuiti.Add(New CaricoDistribuito(1, 2, -10, 3, -12.5, 0, 1))
        carichiGravitazionali.AddRange({New Boolean() {True, False}, New Boolean() {False, True}})
        carichiIdraulici.Add(New CaricoIdraulico(3, 0.5, 1, 1))
        falda.AddRange({New NodoFalda(0, 0.75, 0, 1), New NodoFalda(1, 0.5, 0, 1)})
        accelerogrammi.Add(New Accelerogramma("acc", New Single() {0, 0.01, 0.02}, New Single() {0, 0.2, -0.1}, 0.01))
        nodiMonitorizzati.AddRange({2, 3})
        accelerazioniAssegnate.Add(New AccelerazioneAssegnata(0, 0, 1, 0, 1) With {.TributaryLength = 0.5})
        contorniSmorzanti.Add(New ContornoSmorzante(1, 0, 1, 1, 0, 1) With {.TributaryLength = 0.5})
        carichiDinamici.Add(New CaricoDinamico(2, 1, 0.5, 0, 1))
        Module_Dati.settaggi_FormAnalisiLineare.Kh = 0.1 : Module_Dati.settaggi_FormAnalisiLineare.ReimpostaSpostamentiNulli = True
        Module_Dati.settaggi_FormAnalisiNonLineare.AggiustamentoAutomaticoFattoreCarico = True
        Module_Dati.settaggi_FormAnalisiConFalda.TrueAirElements = True
        Module_Dati.settaggi_FormAnalisiRispostaSismica.ReazioneSupporti = True
        Module_Dati.opzioniDisegno.OD_TestiNodi = Not Module_Dati.opzioniDisegno.OD_TestiNodi
        Module_Dati.opzioniDisegno.PlotResult_MostraElemSnervati = True

        ' The results of the linear analysis of the same square, built as the solver tests build it.
        Dim m As New SolverModello(1, 1, 1, 1) With {.initialGeostaticStress = 1, .solutionMode = 2, .structuralAnalysisMode = 2,
            .GMultipleModalAcceleration = 1, .tipoRisultatiInterfaccia = 1, .GTipoAcquaDelTerreno = 0}
        m.Materiale(20000, 0.3, 18, "Elastic")
        m.Carico(m.Nodo(1, 1), 0, -50)
        Dim s = m.Crea(Solver.TipiAnalisi.LinearAnalysis)
        s.Calcola(CancellationToken.None)
        risultati = New RisultatiEstesi(s.GeneraRisultati())
    End Sub

    <Fact>
    Public Sub SalvaNuovoRiapri()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & estensioneFiles)
        Using mdi As New MdiForm1
            ChiudendoMessaggi(Sub()
                                  Chiama(mdi, "NuovoProgetto", True, False)
                                  CostruisciModello()
                                  Dim prima = Modello()
                                  Assert.True(CBool(Chiama(mdi, "SalvaProgetto", file)))
                                  Assert.Equal(file, MdiForm1.gestoreFileCorrente.CurrentFile)

                                  Chiama(mdi, "NuovoProgetto", False, True)
                                  Assert.Empty(nodi)
                                  Assert.Null(risultati)

                                  Trascina(mdi, file)
                                  Dim dopo = Modello()
                                  For Each k In prima.Keys
                                      Assert.Equal(k & "=" & prima(k), k & "=" & dopo(k))
                                  Next
                                  Assert.Equal(file, MdiForm1.gestoreFileCorrente.CurrentFile)
                              End Sub)
        End Using
        IO.File.Delete(file)
        Assert.Equal(0, messaggi)
    End Sub

    ''' <summary>
    ''' A dropped file of another extension is left alone; a file with the project extension that holds no project is
    ''' reported (one message) and leaves a new project with the default materials and no current file.
    ''' </summary>
    <Fact>
    Public Sub FileNonProgetto()
        Dim testo = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N") & ".txt"), falso = Path.ChangeExtension(testo, estensioneFiles)
        IO.File.WriteAllLines(testo, {"uno", "due", "tre"})
        IO.File.Copy(testo, falso, True)
        Using mdi As New MdiForm1
            ChiudendoMessaggi(Sub()
                                  Chiama(mdi, "NuovoProgetto", True, False)
                                  nodi.Add(New PointF(1, 2))
                                  Trascina(mdi, testo)
                                  Assert.Single(nodi)
                                  Assert.Equal(0, messaggi)

                                  Trascina(mdi, falso)
                                  Assert.Empty(nodi)
                                  Assert.Equal(2, materiali.Count)
                                  Assert.Null(MdiForm1.gestoreFileCorrente.CurrentFile)
                              End Sub)
        End Using
        IO.File.Delete(testo) : IO.File.Delete(falso)
        Assert.Equal(1, messaggi)
    End Sub
End Class
