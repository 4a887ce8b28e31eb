' Keeps the main window's ribbon in step with the model by polling from one background thread.
' InitThread stops any earlier poller, builds an instance bound to the given main form and drawing
' form, and runs DoActionUpdate on a new background thread. StopThread clears the shared active
' flag and interrupts that thread. Each pass derives the wanted state from unqualified collections
' such as materiali, elementiPiani, fasi and risultati, plus fd.Tool, and compares it with each
' control's Enabled, Pressed or Visible value. It calls mdi.Invoke only when a value differs, then
' runs Tutorial and sleeps about 20 ms.
Option Explicit On

Imports System.Threading

<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Public Class Updater_Mdi

''' <summary>
''' The loop keeps running only while this field points at the thread executing it. When InitThread
''' assigns a new thread, an older loop exits at its next check, even if it missed the active flag.
''' </summary>
Private Shared t As Thread
Private mdi As MdiForm1
Private fd As Form_Disegno
Public Shared Property UpdatingTextBoxes As Boolean
''' <summary>
''' Counter that throttles Tutorial. It starts at -1 so that the first call brings it to 0 and fills
''' the tutorial text at once.
''' </summary>
Private ciclo As Integer
    ''' <summary>
    ''' Shared by all instances. It is written with Volatile.Write and read with Volatile.Read, so a
    ''' stop request set on another thread is seen by the poller on its next check.
    ''' </summary>
    Private Shared active As Boolean = True   ' flag di controllo

    ''' <summary>
    ''' ByRef here only copies the two references into fields; the constructor never reassigns the
    ''' caller's variables.
    ''' </summary>
    Friend Sub New(ByRef mdi As MdiForm1, ByRef fd As Form_Disegno)
        ciclo = -1
        Me.mdi = mdi
        Me.fd = fd
    End Sub

    Public Sub DoActionUpdate()
        ' Both conditions are checked again on every pass. The loop ends when StopThread clears
        ' active, or when InitThread has replaced t with another thread.
        While Volatile.Read(active) AndAlso Volatile.Read(t) Is Thread.CurrentThread
            Try
                ' Leaves the loop, and so ends the thread, once the main form is disposed or has
                ' no handle; every Invoke below needs a live handle.
                If mdi.IsDisposed OrElse Not mdi.IsHandleCreated Then Exit While

                ' True when elementiPiani has entries. It gates most of the buttons below that
                ' work on an existing mesh.
                Dim abilita_mesh As Boolean = elementiPiani.Count > 0

                ' Every block follows the same pattern. The current property is read from this
                ' worker thread, and Invoke, which blocks until the UI thread runs the lambda, is
                ' made only on a mismatch, so a pass with nothing to change makes no UI calls.
                ' Each lambda works out its condition again on the UI thread.
                If mdi.RB_GenerazioneMesh.Enabled <> (materiali.Count > 0) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_GenerazioneMesh.Enabled = materiali.Count > 0
                               End Sub)
                End If

                If mdi.RB_Infittimento.Enabled <> abilita_mesh Then
                    mdi.Invoke(Sub()
                                   mdi.RB_Infittimento.Enabled = abilita_mesh
                               End Sub)
                End If

                If mdi.RB_OrdineSuperiore.Enabled <> abilita_mesh Then
                    mdi.Invoke(Sub()
                                   mdi.RB_OrdineSuperiore.Enabled = abilita_mesh
                               End Sub)
                End If

                If mdi.RB_FasiDiCostruzione.Enabled <> abilita_mesh Then
                    mdi.Invoke(Sub()
                                   mdi.RB_FasiDiCostruzione.Enabled = abilita_mesh
                               End Sub)

                End If

                If mdi.RCB_Fase.Enabled <> (fasi.Count > 0) Then
                    mdi.Invoke(Sub()
                                   mdi.RCB_Fase.Enabled = fasi.Count > 0
                               End Sub)
                End If

                If mdi.RG_Selezione.Enabled <> abilita_mesh Then
                    mdi.Invoke(Sub()
                                   mdi.RG_Selezione.Enabled = abilita_mesh
                               End Sub)
                End If

                ' Each of these toggles is pressed only while fd.Tool equals its own tool value,
                ' so picking a different tool releases it on the next pass.
                If mdi.RTB_SelezionaPolilinea.Pressed <> (fd.Tool = Form_Disegno.Tools.T_SelezioneGenericaPoligono) Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_SelezionaPolilinea.Pressed = fd.Tool = Form_Disegno.Tools.T_SelezioneGenericaPoligono
                               End Sub)
                End If

                If mdi.RTB_SelezionaNodoSingolo.Pressed <> (fd.Tool = Form_Disegno.Tools.T_SelezionaNodoSingolo) Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_SelezionaNodoSingolo.Pressed = fd.Tool = Form_Disegno.Tools.T_SelezionaNodoSingolo
                               End Sub)
                End If

                If mdi.RTB_SelezionaGruppoDiNodi.Pressed <> (fd.Tool = Form_Disegno.Tools.T_SelezionaNodiRettangolo) Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_SelezionaGruppoDiNodi.Pressed = fd.Tool = Form_Disegno.Tools.T_SelezionaNodiRettangolo

                               End Sub)
                End If

                If mdi.RG_Aggiungi.Enabled <> abilita_mesh Then
                    mdi.Invoke(Sub()
                                   mdi.RG_Aggiungi.Enabled = abilita_mesh
                               End Sub)
                End If

                ' These node buttons depend on the node selection having entries.
                ' selezioneGenerica is called once for the test and again inside the lambda, so
                ' the value set is the one current when the UI thread runs.
                If mdi.RB_AggiungiVincoli.Enabled <> (fd.selezioneGenerica(Form_SceltaSelezione.Tipologie.Nodi).Count > 0) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AggiungiVincoli.Enabled = fd.selezioneGenerica(Form_SceltaSelezione.Tipologie.Nodi).Count > 0
                               End Sub)
                End If

                If mdi.RB_AggiungiCarichiNodali.Enabled <> (fd.selezioneGenerica(Form_SceltaSelezione.Tipologie.Nodi).Count > 0) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AggiungiCarichiNodali.Enabled = fd.selezioneGenerica(Form_SceltaSelezione.Tipologie.Nodi).Count > 0
                               End Sub)
                End If

                If mdi.RTB_AggiungiCarichiDistribuiti.Pressed <> (fd.Tool = Form_Disegno.Tools.T_CarichiDistribuiti) Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_AggiungiCarichiDistribuiti.Pressed = fd.Tool = Form_Disegno.Tools.T_CarichiDistribuiti
                               End Sub)
                End If

                If mdi.RTB_AggiungiChiodi.Pressed <> (fd.Tool = Form_Disegno.Tools.T_Chiodo) Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_AggiungiChiodi.Pressed = fd.Tool = Form_Disegno.Tools.T_Chiodo
                               End Sub)
                End If

                If mdi.RTB_AggiungiFalda.Pressed <> (fd.Tool = Form_Disegno.Tools.T_Falda) Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_AggiungiFalda.Pressed = fd.Tool = Form_Disegno.Tools.T_Falda
                               End Sub)
                End If

                If mdi.RB_AggiungiNodimonitorizzati.Enabled <> (fd.selezioneGenerica(Form_SceltaSelezione.Tipologie.Nodi).Count > 0) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AggiungiNodimonitorizzati.Enabled = fd.selezioneGenerica(Form_SceltaSelezione.Tipologie.Nodi).Count > 0
                               End Sub)
                End If

                If mdi.RTB_Distanza.Pressed <> (fd.Tool = Form_Disegno.Tools.T_Distanza) Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_Distanza.Pressed = fd.Tool = Form_Disegno.Tools.T_Distanza
                               End Sub)
                End If
                If mdi.RTB_Distanza.Enabled <> abilita_mesh Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_Distanza.Enabled = abilita_mesh
                               End Sub)

                End If
                If mdi.RB_EliminaSelezione.Enabled <> abilita_mesh Then
                    mdi.Invoke(Sub()
                                   mdi.RB_EliminaSelezione.Enabled = abilita_mesh
                               End Sub)

                End If

                ' Running an analysis needs a mesh and exactly one open tab page. The page count
                ' is read through Invoke, and AndAlso skips that call entirely when there is no
                ' mesh.
                Dim ar_ok As Boolean = abilita_mesh AndAlso
                            CBool(mdi.Invoke(New Func(Of Boolean)(Function() mdi.ClosableTabControl1.TabPages.Count = 1)))

                If mdi.RB_AnalisiLineare.Enabled <> ar_ok Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AnalisiLineare.Enabled = ar_ok
                               End Sub)
                End If

                If mdi.RB_AnalisiNonLineare.Enabled <> ar_ok Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AnalisiNonLineare.Enabled = ar_ok
                               End Sub)
                End If

                If mdi.RB_AnalisiModale.Enabled <> ar_ok Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AnalisiModale.Enabled = ar_ok
                               End Sub)
                End If


                ' Seismic response also needs at least one entry in accelerogrammi, on top of
                ' ar_ok.
                If mdi.RB_AnalisiRispostaSismica.Enabled <> (ar_ok AndAlso accelerogrammi.Count > 0) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AnalisiRispostaSismica.Enabled = ar_ok AndAlso accelerogrammi.Count > 0
                               End Sub)
                End If

                ' The result buttons depend only on risultati being set, whatever the mesh or tab
                ' state.
                If mdi.RB_PlotRisultati.Enabled <> (risultati IsNot Nothing) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_PlotRisultati.Enabled = risultati IsNot Nothing
                               End Sub)
                End If

                If mdi.RB_RisultatiNumerici.Enabled <> (risultati IsNot Nothing) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_RisultatiNumerici.Enabled = risultati IsNot Nothing
                               End Sub)
                End If

                ' ar_ok is narrowed only after the linear, nonlinear, modal and seismic buttons
                ' have taken its value. Only RB_AnalisiFalda sees the extra need for falda or
                ' vincoliIdraulici entries; moving this line earlier would gate those other
                ' buttons too.
                ar_ok = ar_ok AndAlso (falda.Count > 0 OrElse vincoliIdraulici.Count > 0)

                If mdi.RB_AnalisiFalda.Enabled <> ar_ok Then
                    mdi.Invoke(Sub()
                                   mdi.RB_AnalisiFalda.Enabled = ar_ok
                               End Sub)
                End If

                If mdi.RB_Relazione.Enabled <> (risultati IsNot Nothing) Then
                    mdi.Invoke(Sub()
                                   mdi.RB_Relazione.Enabled = risultati IsNot Nothing
                               End Sub)
                End If

                ' The results contextual tab is visible whenever more than one tab page is open.
                Dim contextRis As Boolean = CBool(mdi.Invoke(New Func(Of Boolean)(Function() mdi.ClosableTabControl1.TabCount > 1)))
                If mdi.ContextualTabRisultati.Visible <> contextRis Then
                    mdi.Invoke(Sub()
                                   mdi.ContextualTabRisultati.Visible = contextRis
                               End Sub)
                End If

                ' True only when the first tab page is selected; with no selection SelectedIndex
                ' is -1, which makes it False. The editing tabs and RG_Analisi follow it, while
                ' RibbonTab6 takes the opposite, so switching pages swaps which set is usable.
                Dim condition As Boolean = CBool(mdi.Invoke(New Func(Of Boolean)(Function() mdi.ClosableTabControl1.SelectedIndex = 0)))

                If mdi.RibbonTab1.Enabled <> condition Then
                    mdi.Invoke(Sub()
                                   mdi.RibbonTab1.Enabled = condition
                               End Sub)
                End If

                If mdi.RibbonTab2.Enabled <> condition Then
                    mdi.Invoke(Sub()
                                   mdi.RibbonTab2.Enabled = condition
                               End Sub)
                End If

                If mdi.RibbonTab4.Enabled <> condition Then
                    mdi.Invoke(Sub()
                                   mdi.RibbonTab4.Enabled = condition
                               End Sub)
                End If


                If mdi.RG_Analisi.Enabled <> condition Then
                    mdi.Invoke(Sub()
                                   mdi.RG_Analisi.Enabled = condition
                               End Sub)
                End If

                ' Mirrors the shared flag Form_Risultati.ResultsPlot_ShowSpectru into the toggle,
                ' whatever tab is selected.
                If mdi.RTB_MostraSpettro.Pressed <> Form_Risultati.ResultsPlot_ShowSpectru Then
                    mdi.Invoke(Sub()
                                   mdi.RTB_MostraSpettro.Pressed = Form_Risultati.ResultsPlot_ShowSpectru
                               End Sub)
                End If

                Dim condition2 As Boolean = Not condition

                If mdi.RibbonTab6.Enabled <> condition2 Then
                    mdi.Invoke(Sub()
                                   mdi.RibbonTab6.Enabled = condition2
                               End Sub)
                End If

                'Indicazioni tutorial
                Tutorial()
                ' The 20 ms pause sets the polling rate. An Interrupt from StopThread breaks this
                ' Sleep with ThreadInterruptedException; that exception is swallowed and the loop
                ' condition then sees active cleared.
                Thread.Sleep(20)
            Catch ex As ThreadInterruptedException
            Catch ex As Exception
                ' Any other exception, such as an Invoke racing the form's closing, is written to
                ' debug output and the loop goes on after a pause. That Sleep has its own Try
                ' because an interrupt can land there as well.
                Debug.WriteLine(ex)
                Try
                    Thread.Sleep(20)
                Catch
                End Try
            End Try

        End While
    End Sub

    Private Sub Tutorial()
        ' ciclo cycles 0..6, and text is rebuilt only when it is 0: -1 becomes 0 (refresh), then 1
        ' to 6 do nothing, then 7 resets to 0 (refresh). So the panel updates on one pass in
        ' seven.
        ciclo += 1

        If ciclo = 7 Then ciclo = 0

        If ciclo <= 0 Then
            Dim tutorial As String = ""
            ' The first matching branch wins. Missing materials come first, then a missing mesh,
            ' and only then the active tool, so tool hints appear only once both exist.
            If materiali.Count = 0 Then
                tutorial = Lr(1606, "Definizione dei materiali") '"Definizione dei materiali"

            ElseIf mesh Is Nothing Then
                tutorial = Lr(1607, "Generazione della mesh") '"Generazione della mesh"
            ElseIf fd.Tool = Form_Disegno.Tools.T_Geosintetico Then
                tutorial = Lr(1608, "Aggiunta di geosintetici") '"Aggiunta di geosintetici"

                tutorial = tutorial & Environment.NewLine & Environment.NewLine & Lr(1609, "Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere") '"Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere"
            ElseIf fd.Tool = Form_Disegno.Tools.T_Chiodo Then
                tutorial = Lr(1611, "Aggiunta di chiodi ins. obliquamente") '"Aggiunta di chiodi ins. obliquamente"

                tutorial = tutorial & Environment.NewLine & Environment.NewLine & Lr(1609, "Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere") '"Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere"
            ElseIf fd.Tool = Form_Disegno.Tools.T_ElementoLiner Then
                tutorial = Lr(1612, "Aggiunta di elementi strutturali") '"Aggiunta di elementi strutturali"
                tutorial = tutorial & Environment.NewLine & Environment.NewLine & Lr(1609, "Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere") '"Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere"
            ElseIf fd.Tool = Form_Disegno.Tools.T_SelezioneGenericaPoligono Then
                tutorial = Lr(1613, "Seleziona gli enti con un poligono chiuso") '"Seleziona gli enti con un poligono chiuso"

            ElseIf fd.Tool = Form_Disegno.Tools.T_SelezionaNodoSingolo Then
                tutorial = Lr(1614, "Seleziona i nodi della mesh o vincoli posti in corrispondenza di essi") '"Seleziona i nodi della mesh o vincoli posti in corrispondenza di essi"

            ElseIf fd.Tool = Form_Disegno.Tools.T_SelezionaNodiRettangolo Then
                tutorial = Lr(1615, "Seleziona nodi della mesh con una finestra grafica") '"Seleziona nodi della mesh con una finestra grafica"
            ElseIf fd.Tool = Form_Disegno.Tools.T_CarichiDistribuiti Then
                tutorial = Lr(1616, "Aggiungi carichi distribuiti lungo le frontiere") '"Aggiungi carichi distribuiti lungo le frontiere"
            ElseIf fd.Tool = Form_Disegno.Tools.T_Falda Then
                tutorial = Lr(1617, "Aggiungi ad un dominio la linea di falda") '"Aggiungi ad un dominio la linea di falda"

                tutorial = tutorial & Environment.NewLine & Environment.NewLine & Lr(1609, "Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere") '"Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere"

            ElseIf fd.Tool = Form_Disegno.Tools.T_FaldaEdit Then
                tutorial = Lr(1617, "Aggiungi ad un dominio la linea di falda") '"Aggiungi ad un dominio la linea di falda"
                tutorial = tutorial & Environment.NewLine & Environment.NewLine & Lr(1609, "Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere") '"Seleziona un punto, con il cursore viene visualizzato una linea di riferimento del geosintetico. Premi il tasto destro per concludere"

            ElseIf fd.Tool = Form_Disegno.Tools.T_Distanza Then
                tutorial = Lr(1602, "Restituisce la distanza tra due punti") '"Restituisce la distanza tra due punti"
            ElseIf fd.Tool = Form_Disegno.Tools.T_ZoomFineStra Then
                ' The same tool gives a results hint once risultati is set, and a hint about
                ' drawing circles before that.
                If risultati IsNot Nothing Then
                    tutorial = Lr(1618, "Visualizza i risultati della soluzione FEM") '"Visualizza i risultati della soluzione FEM"
                Else
                    tutorial = Lr(1619, "Disegna i cerchi per l'analisi all'equilibrio limite") '"Disegna i cerchi per l'analisi all'equilibrio limite"
                End If

            End If

            ' The closing line about ESC is added only when some hint was chosen. Otherwise the
            ' text stays empty and the panel is cleared.
            If tutorial.Length > 0 Then
                tutorial = tutorial & Environment.NewLine & Environment.NewLine & Lr(1605, "Premi ESC o il tasto destro del mouse per concludere qualsiasi richiesta in corso") ''Premi ESC o il tasto destro del mouse per concludere qualsiasi richiesta in corso"
            End If

            ' Follows the same change-only pattern: the text is compared on the worker thread and
            ' written through mdi.Invoke, even though the area belongs to fd.
            If fd.TutorialArea1.Text <> tutorial Then
                mdi.Invoke(Sub()
                               fd.TutorialArea1.Text = tutorial
                           End Sub)

            End If
        End If
    End Sub

    Friend Shared Sub InitThread(ByRef mdi As DalroDex.MdiForm1, ByRef fd As Form_Disegno)
        ' Makes sure at most one poller remains. Join waits at most 500 ms, but an older loop that
        ' is still alive also exits once t is replaced below.
        StopThread()   ' safety net: chiude eventuale thread precedente

        Dim updater As Updater_Mdi = New Updater_Mdi(mdi, fd)
        ' Must follow StopThread, which has just cleared the flag, and must come before Start so
        ' the new thread sees it set.
        Volatile.Write(active, True)
        t = New Thread(AddressOf updater.DoActionUpdate)
        ' A background thread does not keep the process alive when the application exits.
        t.IsBackground = True   ' così non "pende" se il processo esce
        t.Start()
    End Sub

    Public Shared Sub StopThread()
        ' Clearing the flag first means that, even if Interrupt or Join fail, the loop stops at
        ' its next check. Exceptions from Interrupt and Join are swallowed, so this method does
        ' not throw.
        Volatile.Write(active, False)
        Try
            If t IsNot Nothing AndAlso t.IsAlive Then
                t.Interrupt()          ' spezza Sleep o wait
                t.Join(500)            ' breve attesa di terminazione
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
