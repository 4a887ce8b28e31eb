' Builds a Word report of a finite-element analysis from the global data in Module_Dati and from
' hidden copies of the data, numeric-results and results forms, writing every paragraph, table and
' image through the WordGenerator held in wg. GeneraRelazione is the only public entry: it checks
' for results, finds the open drawing form, creates the hidden forms, then runs
' GeneraContenutoRelazione, which calls the section generators in report order according to the
' flags in argomentiInclusi. The step events double as cancellation points, because the
' constructor hooks handlers that throw once the token is cancelled. Drawing sections swap
' Module_Dati.opzioniDisegno and the current phase for printing and restore them afterwards.
Imports System.Windows.Forms.DataVisualization.Charting
Imports C1.Win.FlexGrid
Imports Dormeto.DirectCad
Imports Geostru.Translation
Imports DaltaBex
Imports ReportXML
Imports JustificationValues = DocumentFormat.OpenXml.Wordprocessing.JustificationValues
Imports Table = DocumentFormat.OpenXml.Wordprocessing.Table
Imports TabStopValues = DocumentFormat.OpenXml.Wordprocessing.TabStopValues

''' <summary>
''' Restricted to Windows because it drives WinForms forms, GDI+ bitmaps and chart controls
''' throughout.
''' </summary>
<Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class ReportXMLGenerator

    ''' <summary>
    ''' The four events report progress to any subscriber, and every RaiseEvent in this class also
    ''' acts as a cancellation checkpoint through the handlers added in the constructor.
    ''' </summary>
    Public Event InitializationComplete_Event(sender As Object, count As Integer)
    Public Event StartingStep_Event(sender As Object, testo As String)
    Public Event EndingStep_Event(sender As Object)
    ''' <summary>
    ''' Raised only after the file has been closed and no error was caught, so a subscriber can
    ''' treat it as successful completion.
    ''' </summary>
    Public Event GenerationEnded_Event(sender As Object)

    ''' <summary>
    ''' Table widths in centimetres, passed to the table writers when a grid goes into a 4, 3 or 2
    ''' column page layout; 0 is passed elsewhere for the default width.
    ''' </summary>
    Private Const LarghezzaTabella_Layout4Cols As Single = 3 'calcolate in cm
    Private Const LarghezzaTabella_Layout3Cols As Single = 4.5
    Private Const LarghezzaTabella_Layout2Cols As Single = 7 '19-01-2024 Precedentemente: 9.5
    Private Const ColMaxLayout4Cols As Integer = 3
    Private Const ColMaxLayout3Cols As Integer = 4
    Private Const ColMaxLayout2Cols As Integer = 7 '19-01-2024 Precedentemente: 6
    ''' <summary>
    ''' A grid must have more than this many rows (13 or more) before it is put in a multi-column
    ''' layout; with exactly 12 rows it stays in the normal single-column flow.
    ''' </summary>
    Private Const righeMinimePerLayoutMultiCols As Integer = 12
    ''' <summary>
    ''' Created at the start of the Try in GeneraRelazione and closed in its Finally; every
    ''' generator method writes into it, so none of them can run before GeneraRelazione.
    ''' </summary>
    Private wg As WordGenerator
    Private fileName As String
    ''' <summary>
    ''' Selection made in the report settings: boolean flags choose whole sections, and
    ''' Nodi_DatiInput and Nodi_RisultatiNumerici hold the tree-node texts whose tables are printed.
    ''' </summary>
    Private argomentiInclusi As Form_ReportSetting.RobaStampabile


    ''' <summary>
    ''' The MDI parent and the three working forms are set in GeneraRelazione; fDisegno is the
    ''' already open drawing form, the other three are hidden instances closed again in the Finally.
    ''' </summary>
    Private mdi As MdiForm1
    Private fDati As Form_Dati
    Private fDisegno As Form_Disegno
    Private fRisultatiNumerici As Form_RisultatiNumerici
    Private fRisultati As Form_Risultati
    ''' <summary>
    ''' Stays the default token until GeneraRelazione stores the caller's one, and a default token
    ''' is never cancelled, so events raised before that never throw.
    ''' </summary>
    Private token As Threading.CancellationToken

    ''' <summary>
    ''' Stores the target path and selection; nothing is written here, the file is only opened by
    ''' GeneraRelazione.
    ''' </summary>
    Public Sub New(fileName As String, argomentiInclusi As Form_ReportSetting.RobaStampabile)
        MyBase.New()
        Me.fileName = fileName
        Me.argomentiInclusi = argomentiInclusi

        ' Added before any outside subscriber can attach, so in the delegate invocation order
        ' these checks run first and a cancelled run throws before other handlers see the event.
        ' Both two-argument events share the adapter, which ignores its second argument.
        AddHandler InitializationComplete_Event, AddressOf ControllaInterruzione2
        AddHandler StartingStep_Event, AddressOf ControllaInterruzione2
        AddHandler EndingStep_Event, AddressOf ControllaInterruzione
        AddHandler GenerationEnded_Event, AddressOf ControllaInterruzione
    End Sub

    ''' <summary>
    ''' Throws a plain Exception rather than OperationCanceledException, so callers cannot tell
    ''' cancellation from other failures by type, only by message.
    ''' </summary>
    Private Sub ControllaInterruzione(sender As Object)
        If token.IsCancellationRequested Then
            Throw New Exception(sf(21263)) '"Generazione annullata")
        End If
    End Sub

    ''' <summary>
    ''' Adapts the two-argument event signatures to the single cancellation check; count is taken As
    ''' Object so it fits both the Integer and the String event.
    ''' </summary>
    Private Sub ControllaInterruzione2(sender As Object, count As Object)
        ControllaInterruzione(sender)
    End Sub

    ''' <summary>
    ''' Runs the whole report synchronously on the calling thread, since it creates, shows and
    ''' closes forms. Any error, cancellation included, is rethrown as a new Exception carrying only
    ''' the original message.
    ''' </summary>
    Public Sub GeneraRelazione(token As Threading.CancellationToken)

        ' Precondition: results must exist; the check happens before the token is stored, so this
        ' failure cannot be a cancellation.
        If Module_Dati.risultati Is Nothing Then Throw New Exception(sf(21471)) 'Non ci sono risultati da esportare

        ' Stored before the first RaiseEvent so the handler sees the caller's token; a token
        ' already cancelled makes the InitializationComplete_Event below throw before any form is
        ' created.
        Me.token = token
        RaiseEvent InitializationComplete_Event(Me, GetNumeroArgomenti)

        ' Takes the first open form whose exact type is Form_Disegno; subclasses are not matched
        ' because the comparison is on GetType equality.
        For Each form As Object In Application.OpenForms()
            If form.GetType() = GetType(Form_Disegno) Then
                fDisegno = form
                Exit For
            End If
        Next

        If fDisegno Is Nothing Then Throw New Exception(sf(21450)) ' disegno non aperto

        ' The MDI parent taken from the drawing form is shared by the hidden forms and by
        ' GeneraDati, which changes and restores its FaseCorrente.
        mdi = fDisegno.GetMdi()

        ' Show followed by Hide makes the form run its Load logic and create its controls while
        ' staying off screen; the minimized state limits flicker. Its tree and grids are read
        ' later by GeneraContenutoFormDati and GeneraTriangolazione.
        fDati = New Form_Dati(mdi)
        fDati.WindowState = FormWindowState.Minimized
        fDati.Show()
        fDati.Hide()

        ' Built from the core results rather than from mdi; its TreeView and GetTabella/GetGrafico
        ' feed GeneraRisultatiNumerici.
        fRisultatiNumerici = New Form_RisultatiNumerici(Module_Dati.risultati.RisultatiCore, Nothing)
        fRisultatiNumerici.WindowState = FormWindowState.Minimized
        fRisultatiNumerici.Show()
        fRisultatiNumerici.Hide()

        ' Its tree and SetNodoFase_DisegnoForzato/GetCadImage drive the drawn result plots in
        ' GeneraRisultatiDisegno.
        fRisultati = New Form_Risultati(mdi)
        fRisultati.WindowState = FormWindowState.Minimized
        fRisultati.Show()
        fRisultati.Hide()


        ' Holds a caught exception until the Finally has closed the forms and the file, so cleanup
        ' always happens before the error surfaces.
        Dim Errmsg As Exception
        Try
            wg = New WordGenerator(fileName)
            GeneraContenutoRelazione()
        Catch ex As Exception
            Errmsg = ex
        Finally
            ' Runs on success, failure and cancellation alike; the file is closed only if the
            ' WordGenerator was created, so a failing constructor still lets the forms be closed.
            fDati.Close()
            fRisultatiNumerici.Close()
            fRisultati.Close()

            If wg IsNot Nothing Then
                wg.ChiudiFile()
                'siccome da fNuovaRelazione non possiamo chiudere questi form, lo facciamo qui (non mi piace ...)
            End If

        End Try

        ' GenerationEnded_Event is reached only without an error; because it is a checkpoint too,
        ' a cancellation arriving after the file was closed still throws here.
        If Not Errmsg Is Nothing Then Throw New Exception(Errmsg.Message)
        RaiseEvent GenerationEnded_Event(Me)

    End Sub

    ''' <summary>
    ''' Number of progress topics reported in InitializationComplete_Event: one per selected flag
    ''' plus one per selected input-data and numeric-result node. Example: cover, input data with 3
    ''' nodes and numeric results with 2 nodes give 1 + 1 + 3 + 1 + 2 = 8.
    ''' </summary>
    Private Function GetNumeroArgomenti() As Integer

        GetNumeroArgomenti = 0

        With argomentiInclusi

            If .Copertina Then GetNumeroArgomenti += 1
            If .CenniTeorici Then GetNumeroArgomenti += 1
            If .DatiInput Then GetNumeroArgomenti += 1
            GetNumeroArgomenti += .Nodi_DatiInput.Count
            If .ImpostazioniAnalisi Then GetNumeroArgomenti += 1
            If .PlotRisultati Then GetNumeroArgomenti += 1
            If .RisultatiNumerici Then GetNumeroArgomenti += 1
            GetNumeroArgomenti += .Nodi_RisultatiNumerici.Count
            If .SpettriRSL Then GetNumeroArgomenti += 1

        End With

    End Function
    ''' <summary>
    ''' Writes the document in fixed order: cover, table of contents, theory, input data, then
    ''' analysis settings and results. The table of contents is added whatever the selection.
    ''' </summary>
    Private Sub GeneraContenutoRelazione()

        If argomentiInclusi.Copertina Then
            ' This start event passes Nothing as sender, unlike the other calls that pass Me.
            RaiseEvent StartingStep_Event(Nothing, Lr(1529, "Copertina")) 'Genero la copertina
            GeneraCopertina()
            RaiseEvent EndingStep_Event(Me)
        End If

        ' Placed after the cover so the cover page stays ahead of the contents table.
        wg.AggiungiTOC(False, True) '2025-06-19

        If argomentiInclusi.CenniTeorici Then
            RaiseEvent StartingStep_Event(Me, Lr(1546, "Cenni teorici"))
            ' The theory text comes from an external file chosen by software mode and current
            ' language under the startup folder; if the file is missing the section is left out,
            ' and any exception while building the path or including the file is swallowed so the
            ' report goes on without it.
            Try
                Dim Path As String
                If Module_Main.SoftwareMode = SoftwareModes.DALRODEX Then
                    Path = sf(18624)
                Else
                    Path = sf(18657)
                End If
                Path &= sf(20056) & ClassTranslate.Translate().CurrentLanguage & sf(19473)       '2025-01-21

                Dim relazione As String = IO.Path.Combine(Application.StartupPath, sf(19676), Path)
                If IO.File.Exists(relazione) Then
                    wg.AggiungiSezione(Lr(1546, "Cenni teorici"), False, True, True, Nothing, 33)
                    wg.IncludiFile(relazione)
                End If
            Catch ex As Exception
                'nessun file manuale
            End Try
            RaiseEvent EndingStep_Event(Me)
        End If

        ' The input-data section is four chapters in a row, each followed by a page break:
        ' materials, decay curves, mesh, then data tables and drawings.
        If argomentiInclusi.DatiInput Then
            RaiseEvent StartingStep_Event(Me, Lr(1521, "Dati"))
            wg.AggiungiSezione(Lr(1521, "Dati"), True, True, True, Lr(1522, "Input"), 33)

            GeneraMateriali()
            wg.NuovaPagina()

            GeneraCurveDecadimento()
            wg.NuovaPagina()

            GeneraMesh()
            wg.NuovaPagina()
            GeneraDati()
            wg.NuovaPagina()
            RaiseEvent EndingStep_Event(Me)
        End If

        ' Always called: the analysis section heading is written even when neither settings nor
        ' results were selected.
        GeneraAnalisiERisultati()
        ' Returns to the one-column layout so the document does not end inside a multi-column
        ' layout left by a table writer.
        wg.ImpostaLayoutMulticolonna(1) ' non necessario ma ... sia mai ...

    End Sub

    ''' <summary>
    ''' Writes the analysis-type section heading, the optional settings for that type, then plot
    ''' results, numeric results and response spectra as selected. The start and end events for
    ''' settings are raised only if settings were selected, so the pair stays matched.
    ''' </summary>
    Private Sub GeneraAnalisiERisultati()

        Dim ImpostazioniAnalisi_IsSelected As Boolean
        ImpostazioniAnalisi_IsSelected = argomentiInclusi.ImpostazioniAnalisi

        If ImpostazioniAnalisi_IsSelected Then RaiseEvent StartingStep_Event(Me, Lr(1547, "Impostazioni analisi")) ' "Accodando in coda le stampe di ImpostazioniAnalisi_IsSelected più risultati/dati")
        Dim LabelImpostazioniAnalisi As String = Lr(1625, "Impostazioni di Analisi")    'titolo sezione impostazioni di analisi
        Dim LabelImpostazioniAnalisi_testo As String = Lr(1626, "Ecco le impostazioni scelte per l'analisi.")

        ' The settings page is chosen from the solver type of the stored results, not from the
        ' current dialog state; unknown types land on the linear page.
        Select Case GetFormAnalisi(Module_Dati.risultati.RisultatiCore.TipoAnalisi)

            Case Module_Calcolo.FinestreAvvioCalcolo.AnalisiLineare

                wg.AggiungiSezione(Lr(1211, "Analisi Lineare"), False, True, True, LabelImpostazioniAnalisi, 33)
                If ImpostazioniAnalisi_IsSelected Then
                    wg.AggiungiCapitolo(Lr(1537, "Impostazioni comuni"), True, True)
                    wg.AggiungiTesto(LabelImpostazioniAnalisi_testo, True)       '"Ecco le impostazioni scelte per l'analisi."
                    wg.AggiungiTesto("", True)
                    GeneraImpostazioniLinearAnalysis()
                End If

            Case Module_Calcolo.FinestreAvvioCalcolo.AnalisiNonLineare

                wg.AggiungiSezione(Lr(1212, "Analisi non lineare"), True, True, True, LabelImpostazioniAnalisi, 33)
                If ImpostazioniAnalisi_IsSelected Then
                    wg.AggiungiCapitolo(Lr(1537, "Impostazioni comuni"), True, True)
                    wg.AggiungiTesto(LabelImpostazioniAnalisi_testo, True) 'Ecco le impostazioni scelte per l'analisi),
                    wg.AggiungiTesto("", True)
                    GeneraImpostazioniNonLinearAnalysis()
                End If
            ' The water-table case reuses the non-linear section title but opens its settings with
            ' its own chapter instead of the common-settings chapter.
            Case Module_Calcolo.FinestreAvvioCalcolo.AnalisiConFalda

                wg.AggiungiSezione(Lr(1212, "Analisi non lineare"), True, True, True, LabelImpostazioniAnalisi, 33)

                If ImpostazioniAnalisi_IsSelected Then
                    wg.AggiungiCapitolo(Lr(1396, "Falda"), True, True)
                    wg.AggiungiTesto(LabelImpostazioniAnalisi_testo, True) ' Ecco le impostazioni scelte per l'analisi)
                    wg.AggiungiTesto("", True)
                    GeneraImpostazioniAnalisiConFalda()
                End If

            Case Module_Calcolo.FinestreAvvioCalcolo.AnalisiRispostaSismica

                wg.AggiungiSezione(Lr(1431, "Analisi sismica"), True, True, True, LabelImpostazioniAnalisi, 33)
                If ImpostazioniAnalisi_IsSelected Then
                    wg.AggiungiCapitolo(Lr(1537, "Impostazioni comuni"), True, True)
                    wg.AggiungiTesto(LabelImpostazioniAnalisi_testo, True) ' "Ecco le impostazioni scelte per l'analisi)
                    wg.AggiungiTesto("", True)
                    GeneraImpostazioniAnalisiRispostaSismica()
                End If
        End Select

        If ImpostazioniAnalisi_IsSelected Then RaiseEvent EndingStep_Event(Me)

        ' The page break comes after the analysis section even when no settings were printed.
        wg.NuovaPagina()

        If argomentiInclusi.PlotRisultati Then
            RaiseEvent StartingStep_Event(Me, Lr(1213, "Plot risultati")) ' "Generazione risultati grafici")
            GeneraRisultatiDisegno()
            RaiseEvent EndingStep_Event(Me)
        End If

        If argomentiInclusi.RisultatiNumerici Then
            RaiseEvent StartingStep_Event(Me, Lr(1351, "Risultati numerici")) ' "Generazione risultati numerici")
            GeneraRisultatiNumerici()
            wg.NuovaPagina()
            RaiseEvent EndingStep_Event(Me)
        End If

        If argomentiInclusi.SpettriRSL Then

            RaiseEvent StartingStep_Event(Me, Lr(1544, "Spettri di risposta")) ' "Generazione spettri risposta sismica locale")
            ' With no spectrum snapshots, the step is still reported and a page break added, but
            ' no spectra chapter is written.
            If Module_Dati.risultati.snapshotsSpettriRSL.Count > 0 Then GeneraSpettriRSL()
            wg.NuovaPagina()
            RaiseEvent EndingStep_Event(Me)
        End If


    End Sub
    ''' <summary>
    ''' Writes the water-table analysis settings as heading, separator string and value entries in a
    ''' 7 cm tab layout; the iteration sub-chapter lists the type and the maximum iteration count
    ''' only when the calculation type is not SoloFalda.
    ''' </summary>
    Private Sub GeneraImpostazioniAnalisiConFalda()

        wg.ImpostaTabStops(New CustomTabStop(7.0F, TabStopValues.Left)) 'rimozione delle tabulazioni Devo risettere Riga bianca come ultima riga x rimuovere
        With Module_Dati.settaggi_FormAnalisiConFalda

            wg.AggiungiSottoSottoCapitolo(Lr(1020, "Altro"), False, False)
            wg.AggiungiTesto(sf(16597), False)

            ' The GWT type prints as dynamic, every other type as static.
            If .Tipologia = Settaggi_FormAnalisiConFalda.Tipologie.GWT Then
                wg.AggiungiTesto(Lr(1397, "Dinamica"), True)
            Else
                wg.AggiungiTesto(Lr(1398, "Statica"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1399, "Peso unitario di volume del fluido"), False, False)
            wg.AggiungiTesto(sf(16597), False)
            wg.AggiungiTesto(.PesoUnitVolumeFluido.ToString & sf(16860), True) 'KN/mc

            wg.AggiungiSottoSottoCapitolo(Lr(1400, "Elementi non lineari"), False, False)
            wg.AggiungiTesto(sf(16597), False)
            wg.AggiungiTesto(.PenalValoreBCElemNonLineare, True)

            wg.AggiungiSottoCapitolo(Lr(1533, "Impostazioni iterative"), True, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1020, "Altro"), False, False)
            wg.AggiungiTesto(sf(16597), False)

            If .TipoCalcolo = Settaggi_FormAnalisiConFalda.TipiCalcolo.SoloFalda Then
                wg.AggiungiTesto(Lr(1402, "Nessuno"), True)
            Else
                wg.AggiungiTesto(Lr(1401, "Iterativa"), True)
                wg.AggiungiSottoSottoCapitolo(Lr(1406, "Tipo articolo"), False, False)
                wg.AggiungiTesto(sf(16597), False)
                If .TipoCalcolo = Settaggi_FormAnalisiConFalda.TipiCalcolo.SoloFalda Then
                    wg.AggiungiTesto(Lr(1402, "Nessuno"), True)
                Else
                    wg.AggiungiTesto(Lr(1401, "Iterativa"), True)
                End If

                wg.AggiungiSottoSottoCapitolo(Lr(1405, "Numero max iterazioni"), False, False)
                wg.AggiungiTesto(sf(16597), False)
                wg.AggiungiTesto(.NumeroIterazioni, True)

            End If

        End With

    End Sub
    ''' <summary>
    ''' Writes the non-linear settings as titled groups (general data, stress recovery, load-step
    ''' control, stiffness control, water, seismic actions) and ends with the staged-plot table.
    ''' Each entry uses the heading, separator, value pattern within a 7 cm tab stop.
    ''' </summary>
    Private Sub GeneraImpostazioniNonLinearAnalysis()
        wg.ImpostaTabStops(New CustomTabStop(7.0F, TabStopValues.Left)) 'rimozione delle tabulazioni Devo risettere Riga bianca come ultima riga x rimuovere
        With Module_Dati.settaggi_FormAnalisiNonLineare

            wg.AggiungiSottoCapitolo(Lr(1251, "Dati generali"), True, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1244, "Tipo analisi"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            ' Staged construction and bearing capacity print one label; every other type is
            ' treated as safety analysis and gets a second text naming the reduced parameter,
            ' written on the same line because the first call passes False.
            If .TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.FaseDiCostruzione Then
                wg.AggiungiTesto(Lr(1245, "Incremento di carico"), True)
            ElseIf .TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiCapacitàPortante Then
                wg.AggiungiTesto(Lr(1246, "Analisi di capacità portante"), True)
            Else 'If .TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiSicurezza Then
                wg.AggiungiTesto(Lr(1247, "Analisi di sicurezza"), False)

                If .TipoAnalisiFattSicurezza = Settaggi_FormAnalisiNonLineare.TipiAnalisiFattSicurezza.C_Phi Then
                    wg.AggiungiTesto(sf(27580) & Lr(1388, "HH"), True)
                ElseIf .TipoAnalisiFattSicurezza = Settaggi_FormAnalisiNonLineare.TipiAnalisiFattSicurezza.C Then
                    wg.AggiungiTesto(sf(27580) & Lr(1389, "C"), True)
                Else
                    wg.AggiungiTesto(sf(27580) & Lr(1390, "atg"), True)
                End If
            End If
            wg.AggiungiTesto("", True)

            wg.AggiungiSottoCapitolo(Lr(1225, "Modalità di calcolo delle tensioni accumulate"), True, False)

            ' Grey, non-bold text under the stress-recovery sub-chapter; the font name and size
            ' are copied from the generator's paragraph font so it matches body text.
            wg.AggiungiTesto(sf(27580) & Lr(1251, "Dati generali"), wg.FontParagrafo.Name, wg.FontParagrafo.Size, False, True, Color.Gray, Nothing, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1020, "Altro"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            If .StressRecovery = Settaggi_FormAnalisiNonLineare.StressRecovery_Types.EstrapolazioneTensioniGauss Then
                wg.AggiungiTesto(Lr(1226, "Valori totali in tutti i punti"), True)
            Else
                wg.AggiungiTesto(Lr(1227, "Valori accumulati all'ultima iterazione nel baricentro"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1228, "Tensioni all'interfaccia"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            ' Booleans are printed through the localized yes/no labels rather than as True/False.
            wg.AggiungiTesto(If(.TensioniMedieInterfaccia = False, Lr(1539, "No"), Lr(1538, "Si")), True)
            wg.AggiungiTesto("", True)

            wg.AggiungiSottoCapitolo(Lr(1252, "Controllo del passo di carico"), True, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1254, "Incrementi di carico"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.IncrementiDiCarico, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1255, "Numero massimo di iterazioni"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.NumeroMassimoIterazioni, True)


            wg.AggiungiSottoSottoCapitolo(Lr(1256, "Tolleranza di convergenza"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.TolleranzaConvergenza, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1267, "Numero massimo di passi"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.MassimoNumeroPassi, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1268, "Fattore di sicurezza iniziale"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.FattoreSicurezzaIniziale, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1269, "Modalità di controllo"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(If(.AggiustamentoAutomaticoFattoreCarico = False, Lr(1539, "No"), Lr(1538, "Si")), True)

            wg.AggiungiSottoSottoCapitolo(Lr(1270, "Numero di iterazioni desiderato"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.NumIterazioniDesiderato, True)
            wg.AggiungiTesto("", True)

            wg.AggiungiSottoCapitolo(Lr(1253, "Controllo della rigidezza"), True, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1271, "Aggiornamento matrice di rigidezza"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            ' With the viscoplastic strain method the update is reported as none; otherwise the
            ' label is followed on the same line by the update frequency, per iteration for
            ' Newton-Raphson and per step for the rest.
            If .AggiornamentoMatriceRigidezza = Settaggi_FormAnalisiNonLineare.AggiornamentiMatriceRigidezza.MatodoDeformazioneViscoplastica Then
                wg.AggiungiTesto(Lr(1272, "Nessuno"), True)
            Else
                wg.AggiungiTesto(Lr(1273, "ad ogni"), False)
                If .TipoRigidezzaTangente = Settaggi_FormAnalisiNonLineare.TipiRigidezzaTangente.NewtonRaphson Then
                    wg.AggiungiTesto(sf(27580) & Lr(1381, "Iterazione"), True)
                Else
                    wg.AggiungiTesto(sf(27580) & Lr(1382, "Passo"), True)
                End If
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1274, "Condizione di rottura Mohr-Coulomb"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            ' Only the shear-plane variant prints a value; other Mohr-Coulomb types leave the
            ' entry with its separator and no value.
            If .MohrCoulomb = Settaggi_FormAnalisiNonLineare.MohrCoulomb_Types.PianoDiTaglio Then
                wg.AggiungiTesto(Lr(1383, "Modificata"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1275, "Tipo di punto"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            If .VonMisses = Settaggi_FormAnalisiNonLineare.VonMisses_Types.ScartoRadiale Then
                wg.AggiungiTesto(Lr(1384, "Esterno"), True)
            ElseIf .VonMisses = Settaggi_FormAnalisiNonLineare.VonMisses_Types.ScartoConsistente Then
                wg.AggiungiTesto(Lr(1385, "Interno all'apice"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1276, "Tolleranza di errore"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.TolleranzaErrore, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1277, "Numero massimo di iterazioni del passo plastico"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(.MassimoNumeroIterazioniPassoPlastico, True)
            wg.AggiungiTesto("", True)


            wg.AggiungiSottoCapitolo(Lr(1229, "Gestione dell'acqua"), True, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1230, "Modo di trattare l'acqua"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            ' Three-way mapping: None prints free surfaces, GWT piezometric tubes, anything else
            ' x-y coordinates.
            If .AcquaDelTerreno = Settaggi_FormAnalisiNonLineare.AcquaDelTerreno_Types.None Then
                wg.AggiungiTesto(Lr(1236, "Superfici libere"), True)
            ElseIf .AcquaDelTerreno = Settaggi_FormAnalisiNonLineare.AcquaDelTerreno_Types.GWT Then
                wg.AggiungiTesto(Lr(1237, "Tubi piezometrici"), True)
            Else 'GWX
                wg.AggiungiTesto(Lr(1238, "Coordinate x-y"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1231, "Stato tensionale iniziale"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            If .TensioneGeostaticaIniziale = Settaggi_FormAnalisiNonLineare.TensioneGeostaticaIniziale_Types.None Then
                wg.AggiungiTesto(Lr(1236, "Superfici libere"), True)
            ElseIf .TensioneGeostaticaIniziale = Settaggi_FormAnalisiNonLineare.TensioneGeostaticaIniziale_Types.FEM Then
                wg.AggiungiTesto(Lr(1239, "FEM"), True)
            Else
                wg.AggiungiTesto(Lr(1240, "Differenziale superfici libere"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1232, "Configurazione iniziale"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            wg.AggiungiTesto(If(.ReimpostaSpostamentiNulli = False, Lr(1539, "No"), Lr(1538, "Si")), True)

            wg.AggiungiSottoSottoCapitolo(Lr(1278, "Fase iniziale"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            ' Phases are stored zero-based and shown one-based, so FaseIniziale 0 prints as 1.
            wg.AggiungiTesto(.FaseIniziale + 1, True)
            wg.AggiungiTesto("", True)

            wg.AggiungiSottoCapitolo(Lr(1233, "Azioni sismiche"), True, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1234, "Valutazione forze sismiche"), False, False)
            wg.AggiungiTesto(sf(29519), False)
            ' Pseudo-loads print the analytic coefficient with Kh and Kv formatted through a
            ' format string; any other choice prints modal analysis and the selected mode shape,
            ' again shifted by one.
            If .ValutazioneForzeSismiche = Settaggi_FormAnalisiNonLineare.ValutazioneForzeSismiche_Types.PseudoCarichi Then
                wg.AggiungiTesto(Lr(1241, "Coefficiente sismico (forma analitica)"), True)
                wg.AggiungiSottoSottoCapitolo(Lr(1235, "Coefficiente sismico") & sf(16227), False, False)
                wg.AggiungiTesto(sf(29519), False)
                wg.AggiungiTesto(String.Format(sf(16161), .Kh, .Kv), True)
            Else
                wg.AggiungiTesto(Lr(1242, "Analisi modale"), True)
                wg.AggiungiSottoSottoCapitolo(Lr(1243, "Forma modale"), False, False)
                wg.AggiungiTesto(sf(29519), False)
                wg.AggiungiTesto((.FormeModali + 1).ToString, True)

            End If

            ' Shared with the linear settings page, so the staged-plot table appears at the end of
            ' both.
            StampaAzioni()

        End With
    End Sub
    ''' <summary>
    ''' Table of intermediate plots: one header row plus one row per entry of
    ''' Module_Dati.stagedAnalysis, 2 columns, 7 cm wide. Row R shows R and a check for entry R - 1;
    ''' with 3 entries rows 1 to 3 read indices 0 to 2. An empty list gives just the header row.
    ''' </summary>
    Private Sub StampaAzioni()

        wg.AggiungiSottoSottoCapitolo(Lr(1637, "Plot intermedi"), False, True)

        With Module_Dati.stagedAnalysis
            Dim tavola As Table = wg.AggiungiTabella(.Count + 1, 2, 7)

            wg.SetTestoCellaHeader(tavola, 0, 0, Lr(1128, "Plot"))
            wg.SetTestoCellaHeader(tavola, 0, 1, Lr(1638, "Selezionato"))

            For R = 1 To .Count
                wg.SetTestoCella(tavola, R, 0, R.ToString)
                wg.SetCheckCella(tavola, R, 1, Module_Dati.stagedAnalysis(R - 1))
            Next
        End With
    End Sub
    ''' <summary>
    ''' Writes one sub-chapter per local-response spectrum snapshot: settings, a 7-row site table,
    ''' an 11-row normalized-parameter table, and the acceleration, velocity and displacement
    ''' charts. Called only when at least one snapshot exists, which the .Last comparison below
    ''' relies on.
    ''' </summary>
    Private Sub GeneraSpettriRSL()
        ' A right-aligned stop at 7 cm and a left stop just after it, so the separator and value
        ' written after each heading line up.
        wg.ImpostaTabStops(New CustomTabStop(7.0F, TabStopValues.Right), ' margine destro
                           New CustomTabStop(7.1F, TabStopValues.Left)) ' primo punto di tabulazione
        wg.AggiungiCapitolo(Lr(1544, "Spettri"), True, True)

        wg.AggiungiTesto(Lr(1629, "Di seguito sono riportati gli spettri di risposta elastica locale di tutte le analisi."), True)
        wg.AggiungiTesto("", True)

        For Each snapshot In Module_Dati.risultati.snapshotsSpettriRSL

            wg.AggiungiSottoCapitolo(snapshot.Nome, True, True)
            wg.AggiungiTesto("", True)

            wg.AggiungiSottoSottoCapitolo(Lr(1433, "Impostazioni"), False, False)
            wg.AggiungiTesto(sf(13938), False)
            wg.AggiungiTesto(snapshot.Smorzamento.ToString, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1495, "Numero di punti"), False, False)
            wg.AggiungiTesto(sf(13938), False)
            wg.AggiungiTesto(snapshot.nrPunti.ToString, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1496, "Periodo massimo"), False, False)
            wg.AggiungiTesto(sf(13938), False)
            wg.AggiungiTesto(snapshot.PeriodoMax.ToString & " " & "s", True)

            wg.AggiungiSottoSottoCapitolo(Lr(1497, "Passo"), False, False)
            wg.AggiungiTesto(sf(13938), False)
            wg.AggiungiTesto(snapshot.PassoIntegrazione, True)
            wg.AggiungiTesto("", True)


            wg.AggiungiSottoSottoCapitolo(Lr(1676, "Caratterizzazione del sito"), False, True)

            ' Rows are fixed at 7, one per parameter written below; the first column holds header
            ' cells, the second the snapshot value.
            Dim tavola As Table = wg.AggiungiTabella(7, 2, 7)
            wg.SetTestoCellaHeader(tavola, 0, 0, sf(14068)) ' Fo 
            wg.SetTestoCella(tavola, 0, 1, snapshot.F0spectrum)

            wg.SetTestoCellaHeader(tavola, 1, 0, sf(14065)) ' Ss
            wg.SetTestoCella(tavola, 1, 1, snapshot.SoilFactor)

            wg.SetTestoCellaHeader(tavola, 2, 0, sf(14073)) ' Tr
            wg.SetTestoCella(tavola, 2, 1, snapshot.TBSpectrum)

            wg.SetTestoCellaHeader(tavola, 3, 0, sf(14054)) ' Tc
            wg.SetTestoCella(tavola, 3, 1, snapshot.TCSpectrum)

            wg.SetTestoCellaHeader(tavola, 4, 0, sf(11119)) ' Ti
            wg.SetTestoCella(tavola, 4, 1, snapshot.TDSpectrum)

            wg.SetTestoCellaHeader(tavola, 5, 0, sf(11027)) 'ns
            wg.SetTestoCella(tavola, 5, 1, snapshot.ViscousDampingFactor)

            wg.SetTestoCellaHeader(tavola, 6, 0, sf(12131)) 'ag
            wg.SetTestoCella(tavola, 6, 1, snapshot.DesignAG)

            wg.AggiungiTesto("", True)

            wg.AggiungiSottoSottoCapitolo(Lr(1677, sf(12048)), False, True)

            ' Fixed at 11 rows, indices 0 to 10 below, and 14 cm wide so the longer labels fit;
            ' values pass through Formatta4Decimali.
            tavola = wg.AggiungiTabella(11, 2, 14)
            wg.SetTestoCellaHeader(tavola, 0, 0, Lr(1678, "Accelerogramma normalizzato") & sf(12273)) ' Sa(T)/ag 

            wg.SetTestoCella(tavola, 0, 1, Formatta4Decimali(snapshot.fa_normalizzato))

            wg.SetTestoCellaHeader(tavola, 1, 0, Lr(1679, "rispetto alla PGA") & sf(12167)) ' Sa_plateau(T)/ag
            wg.SetTestoCella(tavola, 1, 1, Formatta4Decimali(snapshot.fv_normalizzato))

            wg.SetTestoCellaHeader(tavola, 2, 0, sf(14073)) ' Tr
            wg.SetTestoCella(tavola, 2, 1, Formatta4Decimali(snapshot.tb_normalizzato))

            wg.SetTestoCellaHeader(tavola, 3, 0, sf(14054)) ' Tc
            wg.SetTestoCella(tavola, 3, 1, Formatta4Decimali(snapshot.tc_normalizzato))

            wg.SetTestoCellaHeader(tavola, 4, 0, sf(11119)) ' Ti
            wg.SetTestoCella(tavola, 4, 1, Formatta4Decimali(snapshot.td_normalizzato))

            wg.SetTestoCellaHeader(tavola, 5, 0, Lr(1680, "Accelerogramma normalizzato") & sf(11350)) ' Sa_o(T)/ag 
            wg.SetTestoCella(tavola, 5, 1, Formatta4Decimali(snapshot.sa_o_normalizzato))

            wg.SetTestoCellaHeader(tavola, 6, 0, Lr(1681, sf(11343)) & sf(11371)) ' plateau(T)/ag
            wg.SetTestoCella(tavola, 6, 1, Formatta4Decimali(snapshot.sa_tb_normalizzato))

            wg.SetTestoCellaHeader(tavola, 7, 0, sf(12131)) 'ag
            wg.SetTestoCella(tavola, 7, 1, Formatta4Decimali(snapshot.ag_normalizzato))

            wg.SetTestoCellaHeader(tavola, 8, 0, Lr(1682, "Accelerazione di picco") & sf(11496)) 'ag_max
            wg.SetTestoCella(tavola, 8, 1, Formatta4Decimali(snapshot.amax_normalizzato))

            wg.SetTestoCellaHeader(tavola, 9, 0, Lr(1683, "Fattore") & sf(11439)) ' Fo (o Foh o Fov o Fo_s)
            wg.SetTestoCella(tavola, 9, 1, Formatta4Decimali(snapshot.f0_normalizzato))

            wg.SetTestoCellaHeader(tavola, 10, 0, sf(14065)) 'Ss
            wg.SetTestoCella(tavola, 10, 1, Formatta4Decimali(snapshot.s_normalizzato))

            wg.AggiungiTesto("", True)

            wg.AggiungiSottoSottoCapitolo(Lr(1636, "Accelerogramma normalizzato"), False, True)
            ' Each chart is painted into a bitmap of the chart control's own size, so the image
            ' resolution follows the control's current Width and Height.
            Dim ChartAcc As Chart = snapshot.ChartAccelerazione
            Dim ChartBMP As New Bitmap(ChartAcc.Width, ChartAcc.Height)
            ChartAcc.DrawToBitmap(ChartBMP, New Rectangle(0, 0, ChartBMP.Width, ChartBMP.Height))
            wg.AggiungiImmagine(ChartBMP, 0, Nothing, Nothing, True)
            ChartAcc = Nothing
            wg.AggiungiTesto("", True)

            wg.AggiungiSottoSottoCapitolo(Lr(1506, "Risposta in velocità"), False, True)
            Dim ChartVel As Chart = snapshot.ChartVelocit
            Dim ChartVelBMP As New Bitmap(ChartVel.Width, ChartVel.Height)
            ChartVel.DrawToBitmap(ChartVelBMP, New Rectangle(0, 0, ChartVelBMP.Width, ChartVelBMP.Height))
            wg.AggiungiImmagine(ChartVelBMP, 0, Nothing, Nothing, True)
            ChartVel = Nothing
            wg.AggiungiTesto("", True)

            wg.AggiungiSottoSottoCapitolo(Lr(1507, "Risposta in spostamento"), False, True)
            Dim ChartSpo As Chart = snapshot.ChartSpostamento
            Dim ChartSpoBMP As New Bitmap(ChartSpo.Width, ChartSpo.Height)
            ChartSpo.DrawToBitmap(ChartSpoBMP, New Rectangle(0, 0, ChartSpoBMP.Width, ChartSpoBMP.Height))
            wg.AggiungiImmagine(ChartSpoBMP, 0, Nothing, Nothing, True)
            ChartSpo = Nothing

            ' Compares references with the last snapshot so a page break separates snapshots but
            ' none follows the final one.
            If snapshot IsNot Module_Dati.risultati.snapshotsSpettriRSL.Last Then wg.NuovaPagina()

        Next


    End Sub


    ''' <summary>
    ''' Prints every result plot of the results tree for each accelerogram and phase, then optional
    ''' internal-force diagrams for moment, shear and axial force. The drawing options are cloned
    ''' first and the saved object is put back at the end, whether the loops finish or throw.
    ''' </summary>
    Private Sub GeneraRisultatiDisegno()

        ' Internal forces are switched off so the ordinary plots do not include them; the force
        ' section below switches them on again on the same live object.
        Dim opzioniDisegnoAccantonate As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno.Clone
        Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne = False

        ' Any exception inside, including the cancellation thrown by the event handlers, ends the
        ' plot section early and is swallowed here; a pending cancellation is thrown again by the
        ' EndingStep_Event raised right after this method returns.
        Try
            wg.AggiungiCapitolo(Lr(1213, "Plot risultati"), True, True)
            wg.AggiungiTesto(Lr(1627, "Di seguito sono riportati i risultati grafici di tutte le analisi."), True)
            wg.AggiungiTesto("", True)

            ' Without accelerograms the loop runs once, at -1: setSisma then selects the no-earthquake
            ' entry, as the results tab shows a non-seismic analysis, and the titles read 0.
            For sisma = Math.Min(0, Module_Dati.accelerogrammi.Count - 1) To Module_Dati.accelerogrammi.Count - 1

                ' Resetting the counter per accelerogram and again per tree node means each group
                ' starts its own page pairing, as traced in ControllaDisegniA2.
                disegniPlottati = -1

                wg.AggiungiSegnalibro(3)
                If sisma >= 0 Then wg.AggiungiTesto(Lr(10050, "Analisi") & " " & Module_Dati.accelerogrammi(sisma).Nome, sf(54237), 13, False, True, wg.coloreSezione, JustificationValues.Left, True)
                ' Must run before the tree is walked because the plots drawn below depend on the
                ' selected accelerogram.
                fRisultati.setSisma(sisma) ' selezione acceleorgramma

                'stampa di tutti i nodi albero
                For Each Node As TreeNode In fRisultati.TreeView1.Nodes

                    'titolo capitolo 
                    wg.AggiungiSottoCapitolo(Node.Text, False, True)
                    disegniPlottati = -1

                    For Each NodoFase As TreeNode In Node.Nodes               'stampo la z per tutte le stampe successive

                        'stampa di TUTTE le fasi x ogni nodo dell'albero
                        For fase = 0 To Module_Dati.fasi.Count - 1

                            ' Effective-stress nodes exit the phase loop at its first iteration,
                            ' so those nodes add no title and no image.
                            If NodoFase.Text.Contains(Lr(1365, "tensioni efficaci")) Then Exit For
                            Dim enumPlot As DisegnoRisultati.EPLOTRESULT_TYPE = fRisultati.GetViewFromNode(NodoFase)

                            ' The title combines the plot label, node text, analysis number sisma
                            ' + 1 and phase fase + 1; for the second accelerogram and the first
                            ' phase the numbers read 2 and 1.
                            Dim titoloNodoFase As String = Lr(1213, "Plot risultati") & sf(51875) & NodoFase.Text & sf(51887) & Lr(10050, "Analisi") & " " & (sisma + 1).ToString & sf(52048) & String.Format(Lr(1099, "Fase {0}"), (fase + 1)) & sf(52039)
                            RaiseEvent StartingStep_Event(Me, titoloNodoFase)

                            'creo sottocapitolo Nodo/fase
                            wg.AggiungiSottoSottoCapitolo(titoloNodoFase, False, True)


                            ' Forces the results form to draw this node for this phase before the
                            ' image is captured; the capture is 1024 by 720 pixels and placed 11.5
                            ' wide.
                            fRisultati.SetNodoFase_DisegnoForzato(NodoFase, fase)

                            Dim im As Image = fRisultati.GetCadImage(1024, 720)
                            wg.AggiungiImmagine(im, 11.5, Nothing, Nothing, False)
                            im.Dispose()

                            ' A colour legend is added after every plot except the four geometry
                            ' views, plain or coloured, deformed or undeformed.
                            If Not {DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_INDEFORMATA,
                                DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DEFORMATA,
                                DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_INDEFORMATACOLORATA,
                                DisegnoRisultati.EPLOTRESULT_TYPE.ID_PLOTRESULT_DEFORMATACOLORATA}.Contains(enumPlot) Then

                                im = fRisultati.GetLegenda
                                wg.AggiungiImmagine(im, 2, Nothing, Nothing, False)
                                im.Dispose()
                            End If

                            ' When no page break was inserted, two empty paragraphs separate this
                            ' plot from the next one on the same page.
                            If Not ControllaDisegniA2() Then
                                wg.AggiungiTesto("", True)
                                wg.AggiungiTesto("", True)
                            End If


                            ' A full collection after each plot frees the memory of the large
                            ' bitmaps before the next one is rendered in these nested loops.
                            GC.Collect()

                        Next

                    Next

                    ' Each top-level node of the tree ends on its own page.
                    wg.NuovaPagina()

                Next

                'stampe delle forze interne
                If argomentiInclusi.PlotRisultati_ForzeInterne Then

                    wg.AggiungiSottoCapitolo(Lr(1591, "Forze interne"), False, True)

                    ' The force diagrams all use the first child of the first top-level node; an
                    ' empty tree makes this throw, which the outer Catch swallows.
                    Dim TreeNodeFase As TreeNode = fRisultati.TreeView1.Nodes(0).Nodes(0) ' prendo il nodo della prima fase

                    'disegno assiale
                    Module_Dati.opzioniDisegno.PlotResult_DisegnaForzeInterne = True
                    ' These flags stay on for the three passes; only the M, T and N reaction flags
                    ' change between passes, so exactly one of them is set in each.
                    Module_Dati.opzioniDisegno.PlotResult_Ancoraggi = True
                    Module_Dati.opzioniDisegno.PlotResult_Chiodi = True
                    Module_Dati.opzioniDisegno.PlotResult_ElementiLineari = True
                    Module_Dati.opzioniDisegno.PlotResult_Geogriglie = True
                    Module_Dati.opzioniDisegno.PlotResult_MostraElemSnervati = True

                    'disegno momento
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniM = True
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniT = False
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniN = False

                    ' One moment diagram per phase, paired two per page by ControllaDisegniA2; the
                    ' shear pass below uses the same pattern.
                    For fase = 0 To Module_Dati.fasi.Count - 1
                        Dim titoloNodoFase As String = Lr(1591, "Forze interne") & sf(64029) & String.Format(Lr(1099, "Fase {0}"), fase + 1) & sf(52039)
                        RaiseEvent StartingStep_Event(Me, titoloNodoFase)
                        wg.AggiungiSottoSottoCapitolo(titoloNodoFase, False, True)

                        fRisultati.SetNodoFase_DisegnoForzato(TreeNodeFase, fase)
                        Dim imMomento As Bitmap = fRisultati.GetCadImage(1024, 720)
                        wg.AggiungiImmagine(imMomento, 11.5, Nothing, Nothing, True)

                        imMomento.Dispose()
                        ControllaDisegniA2()
                    Next

                    'disegno taglio
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniM = False
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniT = True
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniN = False
                    For fase = 0 To Module_Dati.fasi.Count - 1
                        Dim titoloNodoFase As String = Lr(1591, "Forze interne") & sf(64024) & String.Format(Lr(1099, "Fase {0}"), fase + 1) & sf(52039)
                        RaiseEvent StartingStep_Event(Me, titoloNodoFase)
                        wg.AggiungiSottoSottoCapitolo(titoloNodoFase, False, True)

                        fRisultati.SetNodoFase_DisegnoForzato(TreeNodeFase, fase)
                        Dim imTaglio As Bitmap = fRisultati.GetCadImage(1024, 720)
                        wg.AggiungiImmagine(imTaglio, 11.5, Nothing, Nothing, True)

                        imTaglio.Dispose()
                        ControllaDisegniA2()
                    Next

                    'disegno assiale

                    Module_Dati.opzioniDisegno.PlotResult_ReazioniM = False
                    ' The axial pass writes one image per phase without the page-pairing check.
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniT = False
                    Module_Dati.opzioniDisegno.PlotResult_ReazioniN = True

                    For fase = 0 To Module_Dati.fasi.Count - 1
                        Dim titoloNodoFase As String = Lr(1591, "Forze interne") & sf(64002) & String.Format(Lr(1099, "Fase {0}"), fase + 1) & sf(52039)
                        RaiseEvent StartingStep_Event(Me, titoloNodoFase)
                        wg.AggiungiSottoSottoCapitolo(titoloNodoFase, False, True)
                        fRisultati.SetNodoFase_DisegnoForzato(TreeNodeFase, fase)
                        Dim imAssiale As Bitmap = fRisultati.GetCadImage(1024, 720)
                        wg.AggiungiImmagine(imAssiale, 11.5, Nothing, Nothing, False)
                        imAssiale.Dispose()

                    Next


                End If

                ' Each accelerogram ends with a page break.
                wg.NuovaPagina()

            Next

            RaiseEvent EndingStep_Event(Me)

        Catch ex As Exception

        End Try

        ' Replaces the module object with the clone saved on entry, so changes made to the live
        ' options during plotting are discarded.
        Module_Dati.opzioniDisegno = opzioniDisegnoAccantonate

    End Sub

    ''' <summary>
    ''' Counts plots on the current page: -1 means a fresh page, 0 means one plot already placed.
    ''' </summary>
    Dim disegniPlottati As Integer = -1
    ''' <summary>
    ''' Two plots per page: starting at -1, the first call moves to 0 and returns False so the
    ''' caller adds spacing; the second reaches 1, inserts a page break, resets to -1 and returns
    ''' True.
    ''' </summary>
    Private Function ControllaDisegniA2() As Boolean

        disegniPlottati += 1
        If disegniPlottati = 1 Then
            disegniPlottati = -1
            wg.NuovaPagina()
            ControllaDisegniA2 = True
        Else
            ControllaDisegniA2 = False
        End If

    End Function
    ''' <summary>
    ''' For each top-level node of the numeric-results tree whose text is selected, writes a
    ''' sub-chapter and then every child view, either as a chart image or as tables split by
    ''' FlexGrid_To_TXTextTables with a page layout chosen from the grid's size.
    ''' </summary>
    Private Sub GeneraRisultatiNumerici()

        wg.AggiungiCapitolo(Lr(1351, "Risultati numerici"), True, True)
        wg.AggiungiTesto(Lr(1628, "Di seguito sono riportati i risultati numerici di tutte le analisi."), True)
        wg.AggiungiTesto("", True)

        For Each Node As TreeNode In fRisultatiNumerici.TreeView1.Nodes
            ' Only top-level nodes are filtered by Nodi_RisultatiNumerici; all children of a
            ' selected node are printed.
            If Not argomentiInclusi.Nodi_RisultatiNumerici.Contains(Node.Text) Then Continue For

            RaiseEvent StartingStep_Event(Me, Node.Text)
            wg.AggiungiSottoCapitolo(Node.Text, True, True)
            RaiseEvent EndingStep_Event(Me)

            For Each NodoFase As TreeNode In Node.Nodes
                RaiseEvent StartingStep_Event(Me, NodoFase.Text)
                fRisultatiNumerici.GetViewFromNode(NodoFase)
                wg.AggiungiSottoSottoCapitolo(NodoFase.Text, True, False)

                If fRisultatiNumerici.GetViewFromNode(NodoFase) = Form_RisultatiNumerici.Views.Grafico Then

                    Dim c1_grafico As Chart = fRisultatiNumerici.GetGrafico(NodoFase)
                    Dim ChartBMP As New Bitmap(c1_grafico.Width, c1_grafico.Height)
                    c1_grafico.DrawToBitmap(ChartBMP, New Rectangle(0, 0, ChartBMP.Width, ChartBMP.Height))
                    wg.AggiungiImmagine(ChartBMP, 0, Nothing, Nothing, True)

                    c1_grafico = Nothing

                Else

                    Dim c1_table As C1FlexGrid = fRisultatiNumerici.GetTabella(NodoFase)

                    ' At least one fixed column is forced so the table writers always have a
                    ' header column to repeat in each split table.
                    If c1_table.Cols.Fixed = 0 Then c1_table.Cols.Fixed = 1
                    ' Cols.Count includes the fixed column. A 3-column grid with 20 rows is
                    ' written at 4.5 cm between switches to 1 and then 3 columns; with 10 rows it
                    ' is written at 5 cm in the current flow.
                    If c1_table.Cols.Count < 4 Then
                        If c1_table.Rows.Count > righeMinimePerLayoutMultiCols Then
                            wg.ImpostaLayoutMulticolonna(1)
                            FlexGrid_To_TXTextTables(wg, c1_table, LarghezzaTabella_Layout3Cols)
                            wg.ImpostaLayoutMulticolonna(3)
                        Else
                            FlexGrid_To_TXTextTables(wg, c1_table, 5)
                        End If

                        'una delle colonne che possono andare divise è la colonna dei nomi e non vogliamo dividerla dal valore . se sposto la prima colonna su di un'altra riga, questa rimane unita ala propria e non cambia l'aspetto
                        '8-9-2024

                    ElseIf c1_table.Cols.Count >= 4 AndAlso c1_table.Cols.Count < 7 AndAlso c1_table.Rows.Count > righeMinimePerLayoutMultiCols Then

                        wg.ImpostaLayoutMulticolonna(1)
                        FlexGrid_To_TXTextTables(wg, c1_table, LarghezzaTabella_Layout2Cols)
                        wg.ImpostaLayoutMulticolonna(2)

                    Else
                        ' Grids of 7 or more columns, or 4 to 6 columns with 12 rows or fewer, are
                        ' written at the default width.
                        FlexGrid_To_TXTextTables(wg, c1_table)
                    End If

                    wg.AggiungiTesto("", True)

                    RaiseEvent EndingStep_Event(Me)

                End If
            Next
        Next


    End Sub
    ''' <summary>
    ''' Several solver types share one settings page. NonlinearAnalysis_StagedConstruction,
    ''' NonlinearAnalysis_SlopeStability and NonlinearAnalysis_BearingCapacity map to AnalisiNonLineare. The
    ''' three sismic types map to AnalisiRispostaSismica, and the three GWT types map to
    ''' AnalisiConFalda.
    ''' </summary>
    Private Function GetFormAnalisi(tipoAnalisi As DaltaBex.Solver.TipiAnalisi) As Module_Calcolo.FinestreAvvioCalcolo

        Select Case Module_Dati.risultati.RisultatiCore.TipoAnalisi

            Case Solver.TipiAnalisi.LinearAnalysis
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiLineare
            Case Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiNonLineare
            Case Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiNonLineare
            Case Solver.TipiAnalisi.NonlinearAnalysis_BearingCapacity
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiNonLineare
            Case Solver.TipiAnalisi.SeismicAnalysis_VariableDamping
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiRispostaSismica
            Case Solver.TipiAnalisi.SeismicAnalysis_ConstantDamping
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiRispostaSismica
            Case Solver.TipiAnalisi.DynamicAnalysis
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiRispostaSismica
            Case Solver.TipiAnalisi.SteadyStateAnalisys_OnlyGWT
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiConFalda
            Case Solver.TipiAnalisi.SteadyStateAnalisys_7
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiConFalda
            Case Solver.TipiAnalisi.SteadyStateAnalisys_4
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiConFalda
            ' Any solver type not listed falls back to the linear settings page.
            Case Else
                GetFormAnalisi = Module_Calcolo.FinestreAvvioCalcolo.AnalisiLineare
        End Select

    End Function
    ''' <summary>
    ''' Writes the seismic-response settings; which sub-chapters appear depends on the analysis
    ''' type. For example, constant-damping linear gives type, transient stiffness, Rayleigh damping
    ''' and local response definition, while the dynamic type gives type, non-linear soil
    ''' characterization, transient stiffness and Wilson-Newmark parameters but no local response
    ''' definition.
    ''' </summary>
    Private Sub GeneraImpostazioniAnalisiRispostaSismica()
        wg.ImpostaTabStops(New CustomTabStop(7.0F, TabStopValues.Left)) 'rimozione delle tabulazioni Devo risettere Riga bianca come ultima riga x rimuovere
        With Module_Dati.settaggi_FormAnalisiRispostaSismica

            wg.AggiungiSottoSottoCapitolo(Lr(1244, "Tipo analisi"), False, False)
            wg.AggiungiTesto(sf(64494), False)
            ' A type outside these four leaves the entry with its separator and no value.
            If .TipoAnalisi = Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.NonLineareEquivalente Then
                wg.AggiungiTesto(Lr(1474, "Analisi modificata non lineare punto per punto"), True)
            ElseIf .TipoAnalisi = Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoVariabile Then
                wg.AggiungiTesto(Lr(1475, "Analisi lineare equivalente (smorzamento variabile)"), True)
            ElseIf .TipoAnalisi = Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoCostante Then
                wg.AggiungiTesto(Lr(1476, "Analisi lineare equivalente (smorzamento costante)"), True)
            ElseIf .TipoAnalisi = Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.Dinamica Then
                wg.AggiungiTesto(Lr(1477, "Analisi dinamica"), True)
            End If

            ' Non-linear soil characterization is printed for every type except constant-damping
            ' linear, which instead gets the Rayleigh block further down.
            If .TipoAnalisi <> Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoCostante Then

                wg.AggiungiTesto("", True)
                wg.AggiungiSottoCapitolo(Lr(1432, "Caratterizzazione non lineare dei terreni"), False, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1433, "Impostazioni"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                If .Smorzamento = Settaggi_FormAnalisiRispostaSismica.Smorzamenti.FrequenzaSingola Then
                    wg.AggiungiTesto(Lr(1478, "Smorzamento iterativo"), True)
                Else
                    wg.AggiungiTesto(Lr(1479, "Smorzamento secondo Rampello"), True)
                End If

                wg.AggiungiSottoSottoCapitolo(Lr(1434, "Tolleranza"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.TolleranzaAnalisiSismica, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1435, "Coeff. riduzione del modulo di deformazione"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.CoefRidDef, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1436, "Numero massimo di smorzamento"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.NumeroSmorzamento, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1437, "Numero massimo di iterazioni"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.NumeroIterazioniAnalisiSismica, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1438, "Modifica frequenza"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(If(.AggiornFrequenzaOgniIterazione = False, Lr(1539, "No"), Lr(1538, "Si")), True)

            End If

            wg.AggiungiTesto("", True)
            wg.AggiungiSottoCapitolo(Lr(1439, "Rigidezza e smorzamento per analisi transiente"), False, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1020, "Altro"), False, False)
            wg.AggiungiTesto(sf(64494), False)
            If .TipoMatriceMassa = Settaggi_FormAnalisiRispostaSismica.TipiMatriceMassa.Puntuale Then
                wg.AggiungiTesto(Lr(1440, "Concentrata"), True)
            Else
                wg.AggiungiTesto(Lr(1441, "Coerente"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1434, "Tolleranza"), False, False)
            wg.AggiungiTesto(sf(64494), False)
            wg.AggiungiTesto(.TolleranzaMatriceMassa, True)

            wg.AggiungiSottoSottoCapitolo(Lr(1437, "Numero massimo di iterazioni"), False, False)
            wg.AggiungiTesto(sf(64494), False)
            wg.AggiungiTesto(.NumeroIterazioniMatriceMassa, True)


            If .TipoAnalisi = Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoCostante Then
                wg.AggiungiTesto("", True)
                wg.AggiungiSottoCapitolo(Lr(1443, "Smorzamento di Rayleigh"), False, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1442, "Smorzamento critico"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.Theta, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1444, "a - massa"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.MassaRayleigh, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1445, "b - rigidezza"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.RigidezzaRayleigh, True)
            End If

            If .TipoAnalisi <> Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoCostante Then

                wg.AggiungiTesto("", True)
                wg.AggiungiSottoCapitolo(Lr(1446, "Parametri di Wilson e Newmark"), False, True)


                wg.AggiungiSottoSottoCapitolo(Lr(1449, "Coeff. di Newmark 1 - beta"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.Beta, True)

                wg.AggiungiSottoSottoCapitolo(Lr(1450, "Fattore moltiplicativo"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(.Gamma, True)

            End If

            ' The local seismic response block is skipped only for the dynamic type.
            If .TipoAnalisi <> Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.Dinamica Then

                wg.AggiungiTesto("", True)

                wg.AggiungiSottoCapitolo(Lr(1451, "Definizione riposta sismica locale"), False, True)
                wg.AggiungiSottoSottoCapitolo(Lr(1020, "Altro"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                ' Equivalent forces report the bedrock material shown one-based; otherwise the
                ' mass penalty value is reported.
                If .TipoInputSismico = Settaggi_FormAnalisiRispostaSismica.TipiInputSismico.ForzeEquivalenti Then
                    wg.AggiungiTesto(Lr(1452, "Sisma rigido"), True)

                    wg.AggiungiSottoSottoCapitolo(Lr(1453, "Strato di ancoraggio"), False, False)
                    wg.AggiungiTesto(sf(64494), False)
                    wg.AggiungiTesto(.MaterialeBedrock + 1, True)
                Else
                    wg.AggiungiTesto(Lr(1454, "Penalità di massa"), True)
                    wg.AggiungiSottoSottoCapitolo(Lr(1455, "Peso o masse di riferimento"), False, False)
                    wg.AggiungiTesto(sf(64494), False)
                    wg.AggiungiTesto(.PenalitMassa, True)

                End If

                wg.AggiungiTesto("", True)
                wg.AggiungiSottoCapitolo(Lr(1550, "Altri parametri"), False, True)
                wg.AggiungiSottoSottoCapitolo(Lr(1456, "Mantieni plateau"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(If(.AggiornFrequenzaOgniIterazione = False, Lr(1539, "No"), Lr(1538, "Si")), True)

                wg.AggiungiSottoSottoCapitolo(Lr(1457, "Impedenza in R^2"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(If(.AggiornFrequenzaOgniIterazione = False, Lr(1539, "No"), Lr(1538, "Si")), True)

                wg.AggiungiSottoSottoCapitolo(Lr(1458, "Fattore amplificazione"), False, False)
                wg.AggiungiTesto(sf(64494), False)
                wg.AggiungiTesto(If(.AggiornFrequenzaOgniIterazione = False, Lr(1539, "No"), Lr(1538, "Si")), True)
            End If

        End With
    End Sub
    ''' <summary>
    ''' Writes the linear-analysis settings: element state, solution method, stress recovery, water,
    ''' initial state and seismic actions, ending with the staged-plot table. Enum values not
    ''' matched by an If chain print nothing after the separator.
    ''' </summary>
    Private Sub GeneraImpostazioniLinearAnalysis()

        wg.ImpostaTabStops(New CustomTabStop(7.0F, TabStopValues.Left)) 'rimozione delle tabulazioni Devo risettere Riga bianca come ultima riga x rimuovere

        With Module_Dati.settaggi_FormAnalisiLineare

            wg.AggiungiSottoSottoCapitolo(Lr(1218, "Elemento"), False, False)
            wg.AggiungiTesto(sf(38420), False)

            If .StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.TensionePiana Then
                wg.AggiungiTesto(Lr(1219, "Tensione piana"), True)
            ElseIf .StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.DeformazionePiana Then
                wg.AggiungiTesto(Lr(1220, "Deformazione piana"), True)
            ElseIf .StatoElemento = Settaggi_FormAnalisiLineare.StatiElemento.Assialsimmetrico Then
                wg.AggiungiTesto(Lr(1221, "Assialsimmetrico"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1222, "Metodo di risoluzione"), False, False)
            wg.AggiungiTesto(sf(38420), False)
            If .MetodoSoluzione = Settaggi_FormAnalisiLineare.MetodiSoluzione.GaussBandwidth Then
                wg.AggiungiTesto(Lr(1223, "Banda"), True)
            ElseIf .MetodoSoluzione = Settaggi_FormAnalisiLineare.MetodiSoluzione.CholeskySkyline Then
                wg.AggiungiTesto(Lr(1224, "Cholesky skyline"), True)
            End If

            wg.AggiungiTesto("", True)

            wg.AggiungiSottoCapitolo(Lr(1225, "Modalità di calcolo delle tensioni accumulate"), False, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1020, "Altro"), False, False)
            wg.AggiungiTesto(sf(38420), False)
            If .StressRecovery = Settaggi_FormAnalisiLineare.StressRecovery_Types.EstrapolazioneTensioniGauss Then
                wg.AggiungiTesto(Lr(1226, "Valori totali in tutti i punti"), True)
            ElseIf .StressRecovery = Settaggi_FormAnalisiLineare.StressRecovery_Types.SCP Then
                wg.AggiungiTesto(Lr(1227, "Valori accumulati all'ultima iterazione nel baricentro"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1228, "Tensioni all'interfaccia"), False, False)
            wg.AggiungiTesto(sf(38420), False)
            ' Unlike the non-linear page, the condition here is tested directly, with yes first;
            ' the printed result is the same mapping.
            wg.AggiungiTesto(If(.TensioniMedieInterfaccia, Lr(1538, "Si"), Lr(1539, "No")), True)

            wg.AggiungiTesto("", True)

            wg.AggiungiSottoCapitolo(Lr(1229, "Gestione dell'acqua"), False, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1230, "Modo di trattare l'acqua"), False, False)
            wg.AggiungiTesto(sf(38420), False)
            If .AcquaDelTerreno = Settaggi_FormAnalisiLineare.AcquaDelTerreno_Types.None Then
                wg.AggiungiTesto(Lr(1236, "Superfici libere"), True)
            ElseIf .AcquaDelTerreno = Settaggi_FormAnalisiLineare.AcquaDelTerreno_Types.GWT Then
                wg.AggiungiTesto(Lr(1237, "Tubi piezometrici"), True)
            Else 'GWX
                wg.AggiungiTesto(Lr(1238, "Coordinate x-y"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1231, "Stato tensionale iniziale"), False, False)
            wg.AggiungiTesto(sf(38420), False)
            If .TensioneGeostaticaIniziale = Settaggi_FormAnalisiLineare.TensioneGeostaticaIniziale_Types.None Then
                wg.AggiungiTesto(Lr(1236, "Superfici libere"), True)
            ElseIf .TensioneGeostaticaIniziale = Settaggi_FormAnalisiLineare.TensioneGeostaticaIniziale_Types.FEM Then
                wg.AggiungiTesto(Lr(1239, "FEM"), True)
            Else
                wg.AggiungiTesto(Lr(1240, "Differenziale superfici libere"), True)
            End If

            wg.AggiungiSottoSottoCapitolo(Lr(1232, "Configurazione iniziale"), False, False)
            wg.AggiungiTesto(sf(38420), False)
            wg.AggiungiTesto(If(.ReimpostaSpostamentiNulli, Lr(1538, "Si"), Lr(1539, "No")), True)
            wg.AggiungiTesto("", True)


            wg.AggiungiSottoCapitolo(Lr(1233, "Azioni sismiche"), False, True)
            wg.AggiungiSottoSottoCapitolo(Lr(1234, "Valutazione forze sismiche"), False, False)
            wg.AggiungiTesto(sf(38420), False)
            ' Pseudo-loads print Kh and Kv through a format string; modal analysis prints the mode
            ' shape one-based.
            If .ValutazioneForzeSismiche = Settaggi_FormAnalisiLineare.ValutazioneForzeSismiche_Types.PseudoCarichi Then
                wg.AggiungiTesto(Lr(1241, "Coefficiente sismico (forma analitica)"), True)
                wg.AggiungiSottoSottoCapitolo(Lr(1235, "Coefficiente sismico") & sf(84349), False, False) ' θ)
                wg.AggiungiTesto(sf(38420), False)
                wg.AggiungiTesto(String.Format(sf(84249), .Kh, .Kv), True)
            Else
                wg.AggiungiTesto(Lr(1242, "Analisi modale"), True)
                wg.AggiungiSottoSottoCapitolo(Lr(1243, "Forma modale"), False, False)
                wg.AggiungiTesto((.FormeModali + 1).ToString, True)
            End If

            StampaAzioni()

        End With

    End Sub

    ''' <summary>
    ''' Writes the data chapter: triangulation, the selected data-form tables, the phase table and
    ''' one drawing per phase. The current phase and the drawing options are saved on entry and
    ''' restored at the end because the drawing steps change both.
    ''' </summary>
    Private Sub GeneraDati()

        Dim fas As Integer = mdi.FaseCorrente
        ' Only the reference is kept, not a clone; this is enough because the drawing helpers
        ' assign new cloned option objects instead of editing this one.
        Dim opzid As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno

        wg.AggiungiCapitolo(Lr(1094, "Dati"), True, True)
        wg.AggiungiTesto(Lr(1623, "Di seguito sono riportati i dati utilizzati per l'analisi."), True)
        wg.AggiungiTesto("", True) ' riga vuota


        GeneraTriangolazione(mdi, fDisegno)
        wg.AggiungiTesto("", True) ' riga vuota

        GeneraContenutoFormDati(fDati)

        GeneraFasi()

        wg.AggiungiTesto("", True) ' riga vuota
        GeneraDisegniFasi(mdi, fDisegno)
        wg.AggiungiTesto("", True) ' riga vuota

        ' Restore order matters: phase and options are set back before the redraw so the drawing
        ' form shows the user's original view again.
        mdi.FaseCorrente = fas
        Module_Dati.opzioniDisegno = opzid

        fDisegno.Redraw(True)    'ripristino plot originale

    End Sub

    ''' <summary>
    ''' Writes one sub-chapter per selected top-level node of the data tree and one table per
    ''' selected child; unlike the numeric results, both levels must appear in Nodi_DatiInput.
    ''' </summary>
    Private Sub GeneraContenutoFormDati(fDati As Form_Dati)

        For Each Node As TreeNode In fDati.TreeView1.Nodes
            If Not argomentiInclusi.Nodi_DatiInput.Contains(Node.Text) Then Continue For

            RaiseEvent StartingStep_Event(Me, Node.Text)
            wg.AggiungiSottoCapitolo(Node.Text, True, True)
            RaiseEvent EndingStep_Event(Me)

            For Each NodoFase As TreeNode In Node.Nodes
                If Not argomentiInclusi.Nodi_DatiInput.Contains(NodoFase.Text) Then Continue For

                RaiseEvent StartingStep_Event(Me, NodoFase.Text)
                fDati.GetViewFromNode(NodoFase)
                wg.AggiungiSottoSottoCapitolo(NodoFase.Text, True, False)

                Dim c1_table As C1FlexGrid = fDati.GetTabella(NodoFase)

                ' Forces a header column so the first column is always written as header cells.
                If c1_table.Cols.Fixed = 0 Then c1_table.Cols.Fixed = 1

                ' Layout by column count, fixed column included. Example: 2 columns and 30 rows go
                ' into a 4-column layout at 3 cm; exactly 3 columns with 30 rows into 3 columns at
                ' 4.5 cm; 5 columns with 30 rows into 2 columns at 7 cm; wider or shorter grids
                ' use the default width.
                If c1_table.Cols.Count < 3 Then
                    If c1_table.Rows.Count > righeMinimePerLayoutMultiCols Then
                        wg.ImpostaLayoutMulticolonna(1)
                        FlexGrid_To_TXTextTable(wg, c1_table, LarghezzaTabella_Layout4Cols)
                        wg.ImpostaLayoutMulticolonna(4)
                    Else
                        FlexGrid_To_TXTextTable(wg, c1_table, 4)
                    End If
                ElseIf c1_table.Cols.Count >= 3 AndAlso c1_table.Cols.Count < 4 Then
                    If c1_table.Rows.Count > righeMinimePerLayoutMultiCols Then
                        wg.ImpostaLayoutMulticolonna(1)
                        FlexGrid_To_TXTextTable(wg, c1_table, LarghezzaTabella_Layout3Cols)
                        wg.ImpostaLayoutMulticolonna(3)
                    Else
                        FlexGrid_To_TXTextTable(wg, c1_table, 5)
                    End If
                ElseIf c1_table.Cols.Count >= 4 AndAlso c1_table.Cols.Count < 7 AndAlso c1_table.Rows.Count > righeMinimePerLayoutMultiCols Then
                    wg.ImpostaLayoutMulticolonna(1)
                    FlexGrid_To_TXTextTable(wg, c1_table, LarghezzaTabella_Layout2Cols)
                    wg.ImpostaLayoutMulticolonna(2)
                Else
                    FlexGrid_To_TXTextTable(wg, c1_table)
                End If

                wg.AggiungiTesto("", True)

                RaiseEvent EndingStep_Event(Me)
            Next

        Next
    End Sub

    ''' <summary>
    ''' Draws the model once per phase with boundary conditions, loads, reinforcements and water
    ''' shown, node markers and regions hidden. The options and FaseCorrente are left changed;
    ''' GeneraDati restores them afterwards.
    ''' </summary>
    Private Sub GeneraDisegniFasi(mdi As MdiForm1, f As Form_Disegno)

        wg.AggiungiSottoCapitolo(Lr(1536, "Griglie"), True, True)
        wg.AggiungiTesto("", True)
        Dim opzidisegno As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno.Clone ' salvo lo stato opzioni originali
        opzidisegno.OD_Nodi = False
        opzidisegno.OD_TestiNodi = False
        opzidisegno.OD_ElementiPiani = True
        opzidisegno.OD_TestiElementiPiani = False
        opzidisegno.OD_NodiFissi = True
        opzidisegno.OD_VincoliIdraulici = True
        opzidisegno.OD_SpostamentiAssegnati = True
        opzidisegno.OD_MolleElastiche = True
        opzidisegno.OD_AccelAssegnate = True
        opzidisegno.OD_ContSmorzanti = True
        opzidisegno.OD_Geosintetici = True
        opzidisegno.OD_Chiodi = True
        opzidisegno.OD_ElementiLineari = True
        opzidisegno.OD_CarichiNodali = True
        opzidisegno.OD_CarichiDistribuiti = True
        opzidisegno.OD_CarichiIdraulici = True
        opzidisegno.OD_CarichiDinamici = True
        opzidisegno.OD_Falda = True
        opzidisegno.OD_NodiMonitorizzati = True
        opzidisegno.OD_Regioni = False

        ' The clone replaces the module object, so the saved original object is left untouched.
        Module_Dati.opzioniDisegno = opzidisegno


        ' Each phase is selected on the MDI parent and the form redrawn before capture; without
        ' the redraw the canvas would still show the previous phase.
        For fase = 0 To Module_Dati.fasi.Count - 1
            wg.AggiungiSottoSottoCapitolo(String.Format(Lr(1099, "Fase {0}"), fase + 1), False, True)
            mdi.FaseCorrente = fase
            f.Redraw(True)
            Dim im As Image = f.GetCanvas().GetBitmapCurrentView(1024, 720)
            wg.AggiungiImmagine(im, 10, Nothing, Nothing, True)
            im.Dispose()

            wg.AggiungiTesto("", False)
            wg.AggiungiTesto("", False)
        Next

    End Sub

    ''' <summary>
    ''' Draws the mesh with only plane elements and their labels, then writes the element count and
    ''' the element list from the data form's plane-element view.
    ''' </summary>
    Private Sub GeneraTriangolazione(mdi As MdiForm1, f As Form_Disegno)

        wg.AggiungiSottoCapitolo(Lr(1535, "Triangolazione e lista elementi piani"), True, True)
        wg.AggiungiTesto(Lr(1624, "Di seguito viene riportata la triangolazione delle regioni realizzata dal programma."), True)
        wg.AggiungiTesto("", True) ' riga vuota

        wg.AggiungiSottoSottoCapitolo(Lr(1523, "Triangolazione"), False, True)
        ' Works on a clone so the user's options object is not changed; GeneraDati reinstates the
        ' saved reference later.
        Dim opzid As OpzioniDisegnoLavagna = Module_Dati.opzioniDisegno.Clone ' salvo lo stato opzioni originali

        'GESTIONE OPZIONI STAMPA/DISEGNO VALORE TRASPARENZA SFONDO = CHIARO
        opzid.OD_Nodi = False
        opzid.OD_TestiNodi = False
        opzid.OD_ElementiPiani = True
        opzid.OD_TestiElementiPiani = True

        opzid.OD_NodiFissi = False
        opzid.OD_VincoliIdraulici = False
        opzid.OD_SpostamentiAssegnati = False
        opzid.OD_MolleElastiche = False
        opzid.OD_AccelAssegnate = False
        opzid.OD_ContSmorzanti = False
        opzid.OD_Geosintetici = False
        opzid.OD_Chiodi = False
        opzid.OD_ElementiLineari = False
        opzid.OD_CarichiNodali = False
        opzid.OD_CarichiDistribuiti = False
        opzid.OD_CarichiIdraulici = False
        opzid.OD_CarichiDinamici = False
        opzid.OD_Falda = False
        opzid.OD_NodiMonitorizzati = False

        opzid.OD_Regioni = False

        ' The drawing is captured with phase -1 instead of an index of Module_Dati.fasi;
        ' GeneraDati puts the saved phase back.
        mdi.FaseCorrente = -1
        Module_Dati.opzioniDisegno = opzid

        f.Redraw(True)

        Dim im As Image = f.GetCanvas().GetBitmapCurrentView(1024, 720)
        wg.AggiungiImmagine(im, 10, Nothing, Nothing, True)
        im.Dispose()

        wg.AggiungiTesto("", False)
        wg.AggiungiTesto("", False)

        wg.ImpostaTabStops(New CustomTabStop(7.0F, TabStopValues.Left)) 'rimozione delle tabulazioni Devo risettere Riga bianca come ultima riga x rimuovere

        wg.AggiungiSottoSottoCapitolo(Lr(1532, "Numero elementi"), False, False)
        wg.AggiungiTesto(sf(82082), False)
        wg.AggiungiTesto(Module_Dati.elementiPiani.Count.ToString, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1533, "Elenco elementi"), False, True)
        ' Read from the hidden data form by view rather than by tree node, so it is printed
        ' whatever the input-node selection.
        Dim cflex = fDati.GetTabella(Form_Dati.Views.ElementiPiani)

        If cflex.Cols.Fixed = 0 Then cflex.Cols.Fixed = 1

        ' This list uses its own threshold: more than 20 rows go into a 2-column layout at 7 cm,
        ' otherwise the default width.
        If cflex.Rows.Count > 20 Then
            wg.ImpostaLayoutMulticolonna(1)
            FlexGrid_To_TXTextTable(wg, cflex, 7)
            wg.ImpostaLayoutMulticolonna(2)
        Else
            FlexGrid_To_TXTextTable(wg, cflex)
        End If

        wg.AggiungiTesto("", True)

    End Sub
    ''' <summary>
    ''' Copies a C1FlexGrid into one report table of the same size and returns it. Fixed rows and
    ''' columns become header cells, cells with a check state become check cells, the rest text. If
    ''' several leading data columns share the same row-0 header, those header cells are merged.
    ''' </summary>
    Private Function FlexGrid_To_TXTextTable(wg As WordGenerator, fg As C1FlexGrid, Optional width As Single = 0) As Table

        ' segue counts the data columns from the first non-fixed one whose row-0 text equals that
        ' column's. Example with Fixed = 1 and headers "Pos", "X", "X", "Y": columns 1 and 2
        ' match, column 3 stops the loop, so segue = 2 and row 0 columns 1 to 2 are merged under
        ' "X".
        Dim MaxValue As String = fg.GetDataDisplay(0, fg.Cols.Fixed)
        Dim segue As Integer, tavola As Table

        For col = fg.Cols.Fixed To fg.Cols.Count - 1
            If fg.GetDataDisplay(0, col) = MaxValue Then
                segue += 1
            Else
                Exit For
            End If
        Next

        tavola = wg.AggiungiTabella(fg.Rows.Count, fg.Cols.Count, width)

        For R = 0 To fg.Rows.Count - 1
            For C = 0 To fg.Cols.Count - 1
                ' Fixed rows and columns are tested first, so a checkbox inside a header row is
                ' written as header text.
                If R < fg.Rows.Fixed OrElse C < fg.Cols.Fixed Then
                    wg.SetTestoCellaHeader(tavola, R, C, fg.GetDataDisplay(R, C))
                ElseIf fg.GetCellCheck(R, C) <> CheckEnum.None Then
                    wg.SetCheckCella(tavola, R, C, Flex_GetCheck(fg, R, C) = CheckEnum.Checked)
                Else
                    wg.SetTestoCella(tavola, R, C, fg.GetDataDisplay(R, C))
                End If
            Next
        Next

        ' With segue 1 there is nothing to merge; only the first run of equal headers is merged,
        ' later repeats keep separate cells.
        If segue > 1 Then
            wg.UnisciCelleRigaTabella(tavola, 0, fg.Cols.Fixed, fg.Cols.Fixed + segue - 1) ' unisci le prime n colonne
            wg.SetTestoCellaHeader(tavola, 0, fg.Cols.Fixed, fg.GetDataDisplay(0, fg.Cols.Fixed)) ' metto il testo nella prima cella
        End If

        FlexGrid_To_TXTextTable = tavola

    End Function
    ''' <summary>
    ''' Splits a grid into several narrower tables, each holding the fixed columns plus one group of
    ''' segue data columns, with the group header merged over the group and a repeated label in
    ''' column 0 merged down the rows that share it. Each table is followed by an empty paragraph.
    ''' </summary>
    Private Sub FlexGrid_To_TXTextTables(wg As WordGenerator, fg As C1FlexGrid, Optional larghezza As Single = 0)

        ' Group width comes from the run of equal row-0 headers starting at the first data column,
        ' counted as in FlexGrid_To_TXTextTable; at least one column whenever a data column
        ' exists.
        Dim MaxValue As String = fg.GetDataDisplay(0, fg.Cols.Fixed)
        Dim segue As Integer, fissi As Integer

        For col = fg.Cols.Fixed To fg.Cols.Count - 1
            If fg.GetDataDisplay(0, col) = MaxValue Then
                segue += 1
            Else
                Exit For
            End If
        Next

        ' fissi counts rows from the top whose column-0 text equals row 0's; with "Nodo" in rows 0
        ' and 1 and a value in row 2, fissi = 2 and those two header cells are merged.
        MaxValue = Nothing
        MaxValue = fg.GetDataDisplay(0, 0)
        For row = 0 To fg.Rows.Count - 1
            If fg.GetDataDisplay(row, 0) = MaxValue Then
                fissi += 1
            Else
                Exit For
            End If
        Next

        Dim c As Integer = fg.Cols.Fixed

        ' Example: Fixed = 1, 5 columns, segue = 2: c = 1 writes columns 1 to 2, c = 3 writes 3 to
        ' 4, and c = 5 stops since 5 + 2 > 5. Trailing columns that do not fill a whole group of
        ' segue are not written.
        Do While c + segue <= fg.Cols.Count
            Dim tavola As Table = wg.AggiungiTabella(fg.Rows.Count, segue + fg.Cols.Fixed, larghezza)

            For R = 0 To fg.Rows.Count - 1
                For colFissa = 0 To fg.Cols.Fixed - 1
                    wg.SetTestoCellaHeader(tavola, R, colFissa, fg.GetDataDisplay(R, colFissa))
                Next

                For c_temp = c To c + segue - 1

                    If R < fg.Rows.Fixed Then
                        ' Destination column c_temp - c + Fixed shifts each group to sit right
                        ' after the fixed columns; for c = 3 and Fixed = 1, grid column 3 goes to
                        ' table column 1.
                        wg.SetTestoCellaHeader(tavola, R, c_temp - c + fg.Cols.Fixed, fg.GetDataDisplay(R, c_temp))
                    ElseIf fg.GetCellCheck(R, c_temp) <> CheckEnum.None Then
                        wg.SetCheckCella(tavola, R, c_temp - c + fg.Cols.Fixed, Flex_GetCheck(fg, R, c_temp) = CheckEnum.Checked)
                    Else
                        wg.SetTestoCella(tavola, R, c_temp - c + fg.Cols.Fixed, fg.GetDataDisplay(R, c_temp))
                    End If
                Next

                ' The merge is done once row 1 has been written, and the merged cell takes the
                ' header of the group's first column c; a grid with a single row never reaches
                ' this merge.
                If R = 1 AndAlso segue > 1 Then
                    wg.UnisciCelleRigaTabella(tavola, 0, fg.Cols.Fixed, segue + fg.Cols.Fixed - 1) ' unisci le prime n colonne
                    wg.SetTestoCellaHeader(tavola, 0, fg.Cols.Fixed, fg.GetDataDisplay(0, c)) ' metto il testo nella prima cella
                End If
            Next

            If fissi > 1 Then
                wg.UnisciCelleColonnaTabella(tavola, 0, fissi - 1, 0)
                wg.SetTestoCellaHeader(tavola, 0, 0, fg.GetDataDisplay(0, 0)) ' metto il testo nella prima cella
            End If

            c += segue
            wg.AggiungiTesto("", True)

        Loop

    End Sub

    ''' <summary>
    ''' Writes a phase-by-region table: a merged title over the region columns, a row of one-based
    ''' region numbers, then one row per phase with each region's state code, followed by a legend
    ''' for the codes.
    ''' </summary>
    Private Sub GeneraFasi()

        wg.AggiungiSottoCapitolo(Lr(1098, "Fasi"), True, True)
        ' Size is phases + 2 rows by regions + 1 columns; 2 phases and 3 regions give a 4 by 4
        ' table whose title row merges columns 1 to 3.
        Dim t As Table = wg.AggiungiTabella(Module_Dati.fasi.Count + 2, Module_Dati.mesh.Regioni.Count + 1, 0)
        wg.UnisciCelleRigaTabella(t, 0, 1, Module_Dati.mesh.Regioni.Count)
        wg.SetTestoCellaHeader(t, 0, 1, Lr(1428, "Regioni"))

        For R = 0 To Module_Dati.mesh.Regioni.Count - 1
            wg.SetTestoCellaHeader(t, 1, R + 1, (R + 1).ToString)
        Next

        For Fase = 0 To Module_Dati.fasi.Count - 1
            wg.SetTestoCellaHeader(t, Fase + 2, 0, String.Format(Lr(1099, "Fase {0}"), Fase + 1))
        Next

        Dim s As String
        For Fase = 0 To Module_Dati.fasi.Count - 1
            For R = 0 To Module_Dati.mesh.Regioni.Count - 1
                ' StatiRegioni is indexed by region, so each phase must hold one state per region
                ' of the mesh.
                Select Case Module_Dati.fasi(Fase).StatiRegioni(R)
                    Case Module_Dati.StatoRegione.Attiva : s = sf(83651) '"attiva
                    Case Module_Dati.StatoRegione.Inattiva : s = sf(83589)   '"inattiva 
                    Case Module_Dati.StatoRegione.Scavata : s = sf(96553) ' "scavata
                End Select
                wg.SetTestoCella(t, Fase + 2, R + 1, s)
            Next
        Next
        wg.AggiungiTesto("", True)

        ' Legend lines reuse the paragraph font's name, size and bold setting, right-justified in
        ' black.
        With wg.FontParagrafo
            wg.AggiungiTesto(sf(96656) & Lr(1101, " attiva"), .Name, .Size, .Bold, True, Color.Black, JustificationValues.Right, True)
            wg.AggiungiTesto(sf(97722) & Lr(1102, " inattiva"), .Name, .Size, .Bold, True, Color.Black, JustificationValues.Right, True)
            wg.AggiungiTesto(sf(94785) & Lr(1103, " scavata"), .Name, .Size, .Bold, True, Color.Black, JustificationValues.Right, True)
        End With

    End Sub

    ''' <summary>
    ''' Writes the cover page: designer, uppercase title, description, place and date, centred with
    ''' fixed fonts and sizes, then a page break so the contents table starts on a new page.
    ''' </summary>
    Private Sub GeneraCopertina()

        For i = 1 To 4 : wg.AggiungiTesto("", True) : Next ' messi per avvicinare il titolo al logo
        wg.AggiungiTesto(Module_Dati.datiGenerali.Progettista, sf(92503), 20, False, False, wg.coloreSezione, JustificationValues.Center, True)
        wg.AggiungiTesto("", True)
        wg.AggiungiTesto(Lr(1530, "ANALISI").ToUpper, sf(92537), 48, False, False, wg.coloreSezione, JustificationValues.Center, False)

        ' Bookmark 0 is placed after the title; the plot section adds bookmark 3 for each
        ' accelerogram.
        wg.AggiungiSegnalibro(0)

        wg.AggiungiTesto("", True)
        wg.AggiungiTesto("", True)


        wg.AggiungiTesto(Module_Dati.datiGenerali.Descrizione, sf(93738), 12, False, True, Color.Black, JustificationValues.Center, True)
        wg.AggiungiTesto("", True)
        wg.AggiungiTesto("", True)
        wg.AggiungiTesto(Lr(1527, "Luogo") & sf(93950), sf(92503), 12, False, False, wg.coloreSezione, JustificationValues.Center, False)
        wg.AggiungiTesto(Module_Dati.datiGenerali.Luogo, sf(93738), 12, False, False, Color.Black, JustificationValues.Center, True)
        wg.AggiungiTesto(Lr(1528, "Data") & sf(93950), sf(92503), 12, False, False, wg.coloreSezione, JustificationValues.Center, False)
        wg.AggiungiTesto(Module_Dati.datiGenerali.Data.ToString, sf(93738), 12, False, False, Color.Black, JustificationValues.Center, True)

        wg.NuovaPagina()

    End Sub
    ''' <summary>
    ''' Writes the mesh chapter: an image from a temporary mesh form, the mesh settings, the list of
    ''' points and the list of regions with material, hole flag and point indices.
    ''' </summary>
    Private Sub GeneraMesh()

        wg.AggiungiCapitolo(Lr(1000, "Mesh"), True, True)
        wg.AggiungiTesto(Lr(1622, "Di seguito vengono riportate le impostazioni utilizzate per la generazione della mesh."), True)
        wg.AggiungiTesto("", True) ' riga vuota

        wg.AggiungiSottoCapitolo(Lr(1523, "Immagine della mesh"), False, True)

        Dim im As Image
        ' The form is shown and hidden only to let it draw; it is disposed when the Using block
        ' ends, while the captured image is kept and disposed after it has been added.
        Using fmesh As New Form_GenerazioneMesh(Nothing)
            fmesh.Show()
            fmesh.Hide()

            im = fmesh.GetCadImage(1024, 720)
            fmesh.Close()
        End Using
        wg.AggiungiImmagine(im, 10, Nothing, Nothing, True)
        im.Dispose()

        wg.AggiungiTesto("", True) ' riga vuota
        wg.AggiungiTesto("", True)

        wg.AggiungiSottoCapitolo(Lr(1107, "Impostazioni"), False, True)

        wg.ImpostaTabStops(New CustomTabStop(7.0F, TabStopValues.Left)) 'rimozione delle tabulazioni Devo risettere Riga bianca come ultima riga x rimuovere
        wg.AggiungiSottoSottoCapitolo(Lr(1108, "Tipo"), False, False)
        wg.AggiungiTesto(sf(93435), False)
        wg.AggiungiTesto(Module_Dati.mesh.MeshType.ToString, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1109, "Elementi"), False, False)
        wg.AggiungiTesto(sf(93435), False)
        wg.AggiungiTesto(Module_Dati.mesh.ElementType.ToString, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1110, "Gradazione"), False, False)
        wg.AggiungiTesto(sf(93435), False)
        wg.AggiungiTesto(Module_Dati.mesh.FattoreGradazione.ToString, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1111, "Numero stimato elementi"), False, False)
        wg.AggiungiTesto(sf(93435), False)
        wg.AggiungiTesto(Module_Dati.mesh.NElementiApprossimativo.ToString, True)

        wg.AggiungiTesto("", True)
        wg.AggiungiTesto("", True)

        ' The tab stop moves from 7 to 5 cm for the points and regions entries.
        wg.ImpostaTabStops(New CustomTabStop(5.0F, TabStopValues.Left)) 'rimozione delle tabulazioni Devo risettere Riga bianca come ultima riga x rimuovere
        wg.AggiungiSottoCapitolo(Lr(1017, "Punti"), False, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1532, "Numero punti"), False, False)
        wg.AggiungiTesto(sf(93435), False)
        wg.AggiungiTesto(Module_Dati.mesh.Punti.Count.ToString, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1533, "Elenco punti"), False, True)


        ' More than 12 points put the table in a single-column switch first and a 4-column layout
        ' after it, matching the 3 cm table width.
        If Module_Dati.mesh.Punti.Count > righeMinimePerLayoutMultiCols Then wg.ImpostaLayoutMulticolonna(1)

        Dim t As Table = wg.AggiungiTabella(Module_Dati.mesh.Punti.Count + 1, 3, LarghezzaTabella_Layout4Cols)

        wg.SetTestoCellaHeader(t, 0, 0, Lr(1015, "Punto"))
        wg.SetTestoCellaHeader(t, 0, 1, sf(93505) & Environment.NewLine & sf(93507))
        wg.SetTestoCellaHeader(t, 0, 2, sf(93519) & Environment.NewLine & sf(93507))

        For i = 0 To Module_Dati.mesh.Punti.Count - 1
            wg.SetTestoCellaHeader(t, i + 1, 0, i + (1).ToString)
            wg.SetTestoCella(t, i + 1, 1, CStr(Module_Dati.mesh.Punti(i).X))
            wg.SetTestoCella(t, i + 1, 2, CStr(Module_Dati.mesh.Punti(i).Y))
        Next

        If Module_Dati.mesh.Punti.Count > righeMinimePerLayoutMultiCols Then wg.ImpostaLayoutMulticolonna(4)

        wg.AggiungiTesto("", True)
        wg.AggiungiTesto("", True)
        wg.AggiungiSottoCapitolo(Lr(1428, "Regioni"), False, True)


        wg.AggiungiSottoSottoCapitolo(Lr(1532, "Numero punti"), False, False)
        wg.AggiungiTesto(sf(93435), False)
        wg.AggiungiTesto(Module_Dati.mesh.Regioni.Count.ToString, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1533, "Elenco punti"), False, True)


        t = wg.AggiungiTabella(Module_Dati.mesh.Regioni.Count + 1, 4, 0)

        wg.SetTestoCellaHeader(t, 0, 0, Lr(1104, "Regione"))
        wg.SetTestoCellaHeader(t, 0, 1, Lr(1007, "Materiale"))
        wg.SetTestoCellaHeader(t, 0, 2, Lr(1016, "Buco"))
        wg.SetTestoCellaHeader(t, 0, 3, Lr(1017, "Punti"))

        For i = 1 To Module_Dati.mesh.Regioni.Count

            Dim st As String = ""

            wg.SetTestoCella(t, i, 0, i.ToString)

            Dim r As Regione = Module_Dati.mesh.Regioni(i - 1)

            ' Material and point indices are stored zero-based and printed one-based, consistent
            ' with the numbering used in the tables above.
            wg.SetTestoCella(t, i, 1, CStr(r.IDMaterial + 1))           '"8-2022" materiale 1 based
            wg.SetCheckCella(t, i, 2, r.IsHole)     '"8-2022 check

            ' Point indices are joined with " - " and no trailing separator; IDPoints {0, 1, 4}
            ' gives "1 - 2 - 5".
            For j = 0 To r.IDPoints.Count - 1
                st += (r.IDPoints(j) + 1).ToString
                If j < r.IDPoints.Count - 1 Then st += " - "
            Next

            wg.SetTestoCella(t, i, 3, st)

            r = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Writes one table and one chart per distinct decay curve used by the materials. The strain,
    ''' G/Gmax and damping lists are read with the same index up to the strain count, so the other
    ''' two lists need at least as many entries.
    ''' </summary>
    Private Sub GeneraCurveDecadimento()

        wg.AggiungiCapitolo(Lr(1583, "Curve"), True, True)
        wg.AggiungiTesto(Lr(1621, "Di seguito vengono riportate le impostazioni delle curve di decadimento per materiale utilizzato nell'analisi."), True)
        wg.AggiungiTesto("", True) ' riga vuota

        ' Collects curve names in first-seen order without duplicates, so a curve shared by
        ' several materials is printed once.
        Dim listaCurve As New List(Of String)
        For Each mat In Module_Dati.materiali
            If Not listaCurve.Contains(mat.DynamicProperties) Then
                listaCurve.Add(mat.DynamicProperties)
            End If
        Next

        For Each NomeCurva As String In listaCurve

            Dim Curva As CurvaDecadimento = Module_Dati.gestoreCurveDecadimento.GetCurveFromName(NomeCurva)
            wg.AggiungiSottoSottoCapitolo(NomeCurva, False, False)

            With wg.Tabelle_Font
                Dim tavola As Table = wg.AggiungiTabella(Curva.Dynamic_EffectiveShearStrain.Count + 1, 3, 0)
                wg.SetTestoCellaHeader(tavola, 0, 0, sf(90353)) ' taglio di deformazione
                wg.SetTestoCellaHeader(tavola, 0, 1, sf(90355))       ' modulo
                wg.SetTestoCellaHeader(tavola, 0, 2, sf(90339))       ' smorzam
                For i = 0 To Curva.Dynamic_EffectiveShearStrain.Count - 1
                    wg.SetTestoCella(tavola, i + 1, 0, Curva.Dynamic_EffectiveShearStrain(i))
                    wg.SetTestoCella(tavola, i + 1, 1, Curva.G_su_Gmax(i))
                    wg.SetTestoCella(tavola, i + 1, 2, Curva.Dynamic_DampingRatio(i))
                Next
            End With

            wg.AggiungiTesto("", True)
            ' A temporary properties form is opened for the curve's index so its chart can be
            ' painted to a bitmap; the form is disposed when the Using ends.
            Using chartCurve As New Form_PropDinamiche(Module_Dati.gestoreCurveDecadimento.GetCurveIndexFromName(Curva.Name))
                Dim ChartAcc As Chart = chartCurve.Chart1
                Dim ChartBMP As New Bitmap(ChartAcc.Width, ChartAcc.Height)
                ChartAcc.DrawToBitmap(ChartBMP, New Rectangle(0, 0, ChartBMP.Width, ChartBMP.Height))
                wg.AggiungiImmagine(ChartBMP, 10, Nothing, Nothing, True)
                ChartAcc = Nothing
            End Using

        Next


    End Sub

    ''' <summary>
    ''' Writes the materials chapter: soil materials first, then beam materials, each followed by
    ''' two empty paragraphs.
    ''' </summary>
    Private Sub GeneraMateriali()

        wg.AggiungiCapitolo(Lr(1045, "Materiali"), True, True)
        wg.AggiungiTesto(Lr(1620, "Di seguito vengono riportate le impostazioni dei materiali utilizzati nell'analisi."), True)
        wg.AggiungiTesto("", True) ' riga vuota

        GeneraMaterialiTerreno()
        wg.AggiungiTesto("", True) ' riga vuota
        wg.AggiungiTesto("", True) 'passo riga
        GeneraMaterialiBeam()
        wg.AggiungiTesto("", True)
        wg.AggiungiTesto("", True) 'passo riga

    End Sub

    ''' <summary>
    ''' Writes three soil-material tables with one row per material: planar properties, mechanical
    ''' properties and hydraulic permeabilities. Row i shows material i - 1 of
    ''' Module_Dati.materiali.
    ''' </summary>
    Private Sub GeneraMaterialiTerreno()

        wg.AggiungiSottoCapitolo(Lr(1116, "Terreni"), True, True)

        wg.AggiungiSottoSottoCapitolo(Lr(1030, "Caratteristiche planari"), False, False)

        ' The table font is saved and replaced by a 7-point font so the 16-column table fits the
        ' page; it is restored after the first table, so the other two use the original font.
        Dim fScriptActual = wg.Tabelle_Font
        wg.Tabelle_Font = New System.Drawing.Font(sf(91814), 7)

        Dim t As Table = wg.AggiungiTabella(Module_Dati.materiali.Count + 1, 16, 0)
        wg.SetTestoCellaHeader(t, 0, 0, Lr(1015, "Proprieta"))
        wg.SetTestoCellaHeader(t, 0, 1, Lr(1028, "Nome"))
        wg.SetTestoCellaHeader(t, 0, 2, Lr(1029, "Colore"))
        wg.SetTestoCellaHeader(t, 0, 3, Lr(1033, "E") & System.Environment.NewLine & sf(91930))
        wg.SetTestoCellaHeader(t, 0, 4, Lr(1034, "ni"))
        wg.SetTestoCellaHeader(t, 0, 5, Lr(1035, "t") & System.Environment.NewLine & sf(91939))
        wg.SetTestoCellaHeader(t, 0, 6, Lr(1575, "g") & System.Environment.NewLine & sf(92101))
        wg.SetTestoCellaHeader(t, 0, 7, Lr(1037, "Ko"))
        wg.SetTestoCellaHeader(t, 0, 8, Lr(1038, "apha"))
        wg.SetTestoCellaHeader(t, 0, 9, Lr(1046, "beta)"))
        wg.SetTestoCellaHeader(t, 0, 10, Lr(1039, "Gmax") & System.Environment.NewLine & sf(91930))
        wg.SetTestoCellaHeader(t, 0, 11, Lr(1040, "Gocoll") & System.Environment.NewLine & sf(91930))
        wg.SetTestoCellaHeader(t, 0, 12, Lr(1041, "Damping") & System.Environment.NewLine & sf(91360))
        wg.SetTestoCellaHeader(t, 0, 13, Lr(1042, "Vs") & System.Environment.NewLine & sf(91272))
        wg.SetTestoCellaHeader(t, 0, 14, Lr(1043, "Vp") & System.Environment.NewLine & sf(91272))
        wg.SetTestoCellaHeader(t, 0, 15, Lr(1044, "alfaG"))

        For i = 1 To Module_Dati.materiali.Count
            Dim m As Materiale = Module_Dati.materiali(i - 1)
            wg.SetTestoCella(t, i, 0, CStr(i))
            wg.SetTestoCella(t, i, 1, m.Name)
            ' The colour column has no text; the cell background shows the material colour.
            wg.SetColoreSfondoCella(t, i, 2, m.Colore)
            wg.SetTestoCella(t, i, 3, CStr(m.ModuloElastico))
            wg.SetTestoCella(t, i, 4, CStr(m.CoeffPoisson))
            wg.SetTestoCella(t, i, 5, CStr(m.Spessore))
            wg.SetTestoCella(t, i, 6, CStr(m.PesoUnitVolume))
            wg.SetTestoCella(t, i, 7, CStr(m.CoeffSpintaRiposo))
            wg.SetTestoCella(t, i, 8, CStr(m.RayleighMass))
            wg.SetTestoCella(t, i, 9, CStr(m.RigidezzaRayleigh))
            wg.SetTestoCella(t, i, 10, CStr(m.GMax))
            wg.SetTestoCella(t, i, 11, CStr(m.G0))
            wg.SetTestoCella(t, i, 12, CStr(m.RapportoSmorzamento))
            wg.SetTestoCella(t, i, 13, CStr(m.OndeDiTaglioVS))
            wg.SetTestoCella(t, i, 14, CStr(m.OndeDiCompressioneVP))
            wg.SetTestoCella(t, i, 15, m.DynamicProperties.ToString)
            m = Nothing
        Next

        wg.Tabelle_Font = fScriptActual

        wg.AggiungiTesto("", True) ' riga vuota

        wg.AggiungiSottoSottoCapitolo(Lr(1031, "Caratteristiche meccaniche"), False, False)

        t = wg.AggiungiTabella(Module_Dati.materiali.Count + 1, 8, 0)
        wg.SetTestoCellaHeader(t, 0, 0, Lr(1015, "Proprieta"))
        wg.SetTestoCellaHeader(t, 0, 1, Lr(1028, "Nome"))
        wg.SetTestoCellaHeader(t, 0, 2, Lr(1029, "Colore"))
        wg.SetTestoCellaHeader(t, 0, 3, Lr(1052, "Cu") & System.Environment.NewLine & sf(91422))
        wg.SetTestoCellaHeader(t, 0, 4, Lr(1053, "C") & System.Environment.NewLine & sf(91422))
        wg.SetTestoCellaHeader(t, 0, 5, Lr(1047, "phi") & System.Environment.NewLine & sf(72545))
        wg.SetTestoCellaHeader(t, 0, 6, Lr(1048, "psi") & System.Environment.NewLine & sf(72545))
        wg.SetTestoCellaHeader(t, 0, 7, Lr(1049, "mod. di rott."))

        For i = 1 To Module_Dati.materiali.Count
            Dim m As Materiale = Module_Dati.materiali(i - 1)
            wg.SetTestoCella(t, i, 0, CStr(i))
            wg.SetTestoCella(t, i, 1, m.Name)
            wg.SetColoreSfondoCella(t, i, 2, m.Colore)
            wg.SetTestoCella(t, i, 3, CStr(m.CoesioneNonDrenata))
            wg.SetTestoCella(t, i, 4, CStr(m.Coesione))
            wg.SetTestoCella(t, i, 5, CStr(m.AngoloAttrito))
            wg.SetTestoCella(t, i, 6, CStr(m.AngoloDilatanza))
            wg.SetTestoCella(t, i, 7, m.CriterioRottura.ToString)
            m = Nothing
        Next

        wg.AggiungiTesto("", True) ' riga vuota

        wg.AggiungiSottoSottoCapitolo(Lr(1032, "Caratteristiche idrauliche"), False, False)
        t = wg.AggiungiTabella(Module_Dati.materiali.Count + 1, 5, 0)
        wg.SetTestoCellaHeader(t, 0, 0, Lr(1015, "Proprieta"))
        wg.SetTestoCellaHeader(t, 0, 1, Lr(1028, "Nome"))
        wg.SetTestoCellaHeader(t, 0, 2, Lr(1029, "Colore"))
        wg.SetTestoCellaHeader(t, 0, 3, Lr(1050, "Kx") & System.Environment.NewLine & sf(91272))
        wg.SetTestoCellaHeader(t, 0, 4, Lr(1051, "Ky") & System.Environment.NewLine & sf(91272))

        For i = 1 To Module_Dati.materiali.Count
            Dim m As Materiale = Module_Dati.materiali(i - 1)
            wg.SetTestoCella(t, i, 0, CStr(i))
            wg.SetTestoCella(t, i, 1, m.Name)
            wg.SetColoreSfondoCella(t, i, 2, m.Colore)
            wg.SetTestoCella(t, i, 3, CStr(m.PermeabilityX))
            wg.SetTestoCella(t, i, 4, CStr(m.PermeabilityY))
            m = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Writes one 12-column table of beam materials, one row per entry of
    ''' Module_Dati.materialiBeam, using a temporary 7-point table font restored at the end.
    ''' </summary>
    Private Sub GeneraMaterialiBeam()


        wg.AggiungiSottoCapitolo(Lr(1117, "Elementi lineari"), True, True)

        Dim fScriptActual = wg.Tabelle_Font
        wg.Tabelle_Font = New System.Drawing.Font(sf(71701), 7)

        Dim t As Table = wg.AggiungiTabella(Module_Dati.materialiBeam.Count + 1, 12, 0)
        wg.SetTestoCellaHeader(t, 0, 0, Lr(1015, "Proprieta"))
        wg.SetTestoCellaHeader(t, 0, 1, Lr(1028, "Nome"))
        wg.SetTestoCellaHeader(t, 0, 2, Lr(1029, "Colore"))
        wg.SetTestoCellaHeader(t, 0, 3, Lr(1033, "E") & System.Environment.NewLine & sf(71739))
        wg.SetTestoCellaHeader(t, 0, 4, Lr(1118, "A") & System.Environment.NewLine & sf(71724))
        wg.SetTestoCellaHeader(t, 0, 5, Lr(1119, "I") & System.Environment.NewLine & sf(71876))
        wg.SetTestoCellaHeader(t, 0, 6, Lr(1120, "G") & System.Environment.NewLine & sf(71739))
        wg.SetTestoCellaHeader(t, 0, 7, Lr(1121, "A*") & System.Environment.NewLine & sf(71724))
        wg.SetTestoCellaHeader(t, 0, 8, Lr(1036, "g") & System.Environment.NewLine & sf(71871))
        wg.SetTestoCellaHeader(t, 0, 9, Lr(1122, "Rs") & System.Environment.NewLine & sf(72054))
        ' These two headers use literal Greek letters as default labels, while the soil table
        ' builds its labels differently.
        wg.SetTestoCellaHeader(t, 0, 10, Lr(1123, "α"))
        wg.SetTestoCellaHeader(t, 0, 11, Lr(1124, "β"))

        For i = 1 To Module_Dati.materialiBeam.Count
            Dim m As MaterialeBeam = Module_Dati.materialiBeam(i - 1)
            wg.SetTestoCella(t, i, 0, CStr(i))
            wg.SetTestoCella(t, i, 1, m.Name)
            wg.SetColoreSfondoCella(t, i, 2, m.Colore)
            wg.SetTestoCella(t, i, 3, CStr(m.ModuloElastico))
            wg.SetTestoCella(t, i, 4, CStr(m.Area))
            wg.SetTestoCella(t, i, 5, CStr(m.MomentoInerzia))
            wg.SetTestoCella(t, i, 6, CStr(m.ModuloDiTaglio))
            wg.SetTestoCella(t, i, 7, CStr(m.AreaDiTaglio))
            wg.SetTestoCella(t, i, 8, CStr(m.PesoUnitVolume))
            wg.SetTestoCella(t, i, 9, CStr(m.ResistenzaSnervamento))
            wg.SetTestoCella(t, i, 10, CStr(m.AlphaReynolds))
            wg.SetTestoCella(t, i, 11, CStr(m.BetaReynolds))
            m = Nothing
        Next

        wg.Tabelle_Font = fScriptActual

    End Sub

End Class
