' Keeps the ribbon buttons and tutorial text of a mesh-generation form in line with that form's
' state by polling it from a background thread. InitThread creates an instance bound to the main
' MDI form and the target form, sets the shared active flag and starts DoActionUpdate on a new
' thread. StopThread clears the flag and waits for that thread. Each loop pass compares control
' state with form state, sends only the differing assignments to the UI thread through mdi.Invoke,
' lets Tutorial refresh the hint text, then sleeps 20 ms.
Imports System.Threading
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.Logging

''' <summary>
''' Aggiornatore interfaccia della <see cref="Form_GenerazioneMesh"/>.<br/>
''' <see cref="Form_GenerazioneMesh"/>
''' </summary>
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Public Class Updater_GenerazioneMesh
#Region "Variabili private"
    ''' <summary>
    ''' Holds the thread started by the latest InitThread call, which is the one StopThread waits
    ''' on.
    ''' </summary>
    Private Shared t As Thread
    Private mdi As MdiForm1
    Private f As Form_GenerazioneMesh
    ''' <summary>
    ''' Loop condition for DoActionUpdate. InitThread sets it True before starting the thread, and
    ''' StopThread sets it False so the loop ends after its current pass.
    ''' </summary>
    Private Shared active As Boolean = True
#End Region
#Region "Variabili pubbliche"
    ''' <summary>
    ''' La variabile <b>UpdatingTextBoxes</b> indica se sta aggiornando asincronamente
    ''' le text box.
    ''' </summary>
    Public Shared Property UpdatingTextBoxes As Boolean
#End Region
    ''' <summary>
    ''' Throttle counter for Tutorial. It starts at -1, so the first pass brings it to 0 and writes
    ''' the text at once.
    ''' </summary>
    Private ciclo As Integer = -1 'Tutorial
    Friend Sub New(ByRef mdi As MdiForm1, ByRef f As Form_GenerazioneMesh)
        Me.mdi = mdi
        Me.f = f
    End Sub
#Region "Thread"
    ''' <summary>
    ''' Thread per aggiornamento enabled dei pulsanti
    ''' </summary>
    ''' <remarks>
    ''' Se utilizzo questo sub senza il Thread, in alcuni casi frequenti, l'applicativo non risponde più.
    ''' </remarks>
    Public Sub DoActionUpdate()
        ' Without a main form there is nothing to Invoke on, so the thread returns immediately and
        ' never loops.
        If mdi Is Nothing Then Exit Sub
        While active
            ' Control properties are read on this worker thread but written only through
            ' mdi.Invoke, which runs the assignment on the thread that owns the MDI window.
            ' Comparing first skips the blocking Invoke when nothing has changed.
            Try
                If f.RB_AggiungiImmagine.Visible <> (f.ImgRiferimento Is Nothing) Then
                    mdi.Invoke(Sub() f.RB_AggiungiImmagine.Visible = f.ImgRiferimento Is Nothing)
                End If
                If f.RB_RimuoviImmagine.Visible <> (f.ImgRiferimento IsNot Nothing) Then
                    mdi.Invoke(Sub() f.RB_RimuoviImmagine.Visible = (f.ImgRiferimento IsNot Nothing))
                End If
                If f.RB_CalibraImmagine.Enabled <> (f.ImgRiferimento IsNot Nothing) Then
                    mdi.Invoke(Sub() f.RB_CalibraImmagine.Enabled = (f.ImgRiferimento IsNot Nothing))
                End If
                If f.RTB_TraslaRispettoAUnPunto.Enabled <> (f.ImgRiferimento IsNot Nothing) Then
                    mdi.Invoke(Sub() f.RTB_TraslaRispettoAUnPunto.Enabled = (f.ImgRiferimento IsNot Nothing))
                End If
                ' These six toggles behave like a radio group. Only the button matching f.Tool can
                ' end up pressed, and any other tool value leaves all six unpressed.
                If f.RTB_Punto.Pressed <> (f.Tool = Form_GenerazioneMesh.Tools.T_Punto) Then
                    mdi.Invoke(Sub() f.RTB_Punto.Pressed = (f.Tool = Form_GenerazioneMesh.Tools.T_Punto))
                End If
                If f.RTB_Poligono.Pressed <> (f.Tool = Form_GenerazioneMesh.Tools.T_Poligono) Then
                    mdi.Invoke(Sub() f.RTB_Poligono.Pressed = (f.Tool = Form_GenerazioneMesh.Tools.T_Poligono))
                End If
                If f.RTB_Circonferenza.Pressed <> (f.Tool = Form_GenerazioneMesh.Tools.T_Circonferenza) Then
                    mdi.Invoke(Sub() f.RTB_Circonferenza.Pressed = (f.Tool = Form_GenerazioneMesh.Tools.T_Circonferenza))
                End If
                If f.RTB_CancellaPunti.Pressed <> (f.Tool = Form_GenerazioneMesh.Tools.T_CancellaPunti) Then
                    mdi.Invoke(Sub() f.RTB_CancellaPunti.Pressed = (f.Tool = Form_GenerazioneMesh.Tools.T_CancellaPunti))
                End If
                If f.RTB_Distanza.Pressed <> (f.Tool = Form_GenerazioneMesh.Tools.T_Distanza) Then
                    mdi.Invoke(Sub() f.RTB_Distanza.Pressed = (f.Tool = Form_GenerazioneMesh.Tools.T_Distanza))
                End If
                If f.RTB_DividiPoligono.Pressed <> (f.Tool = Form_GenerazioneMesh.Tools.T_DividiPoligono) Then
                    mdi.Invoke(Sub() f.RTB_DividiPoligono.Pressed = (f.Tool = Form_GenerazioneMesh.Tools.T_DividiPoligono))
                End If

                If f.RB_Salva.Enabled <> (f.CurrentFile IsNot Nothing) Then
                    mdi.Invoke(Sub() f.RB_Salva.Enabled = (f.CurrentFile IsNot Nothing))
                End If
                If f.RTB_NumeroRegioni.Pressed <> f.mostraNumeroRegioni Then
                    mdi.Invoke(Sub() f.RTB_NumeroRegioni.Pressed = f.mostraNumeroRegioni)
                End If
                If f.RTB_Snap.Pressed <> f.SnapGrid Then
                    mdi.Invoke(Sub() f.RTB_Snap.Pressed = f.SnapGrid)
                End If
                Tutorial()
                Thread.Sleep(20)
            Catch
                Thread.Sleep(20)
            End Try
        End While
    End Sub
#End Region
#Region "Sub ausiliari"
    ''' <summary>
    ''' Gestisce il Tutorial nel programma
    ''' </summary>
    Private Sub Tutorial()
        ' Trace of the counter: -1 becomes 0 and the text is written. Values 1 to 6 skip the
        ' update. At 7 the counter is reset to 0 and the text is written again. The text is
        ' therefore checked once every seven passes.
        ciclo += 1
        If ciclo = 7 Then ciclo = 0

        If ciclo <= 0 Then
            Dim comando As String = ""
            If f.Tool = Form_GenerazioneMesh.Tools.T_Punto Then
                comando = Lr(1597, "Generazione Mesh: Inserire punti")
                comando &= StringaDiSeparazione & Lr(1598, "Clicca per inserire un punto.")
                comando &= StringaDiSeparazione & Lr(1599, "premere il tasto ESC per concludere.")
            ElseIf f.Tool = Form_GenerazioneMesh.Tools.T_Circonferenza Then
                comando = Lr(1600, "Generazione Mesh: Inserire una circonferenza di punti")
                comando &= StringaDiSeparazione & Lr(1610, "Il primo clic identifica il piano della circonferenza,")
                comando &= StringaDiSeparazione & Lr(1599, "premere il tasto ESC per concludere.")
            ElseIf f.Tool = Form_GenerazioneMesh.Tools.T_Poligono Then
                comando = Lr(1601, "Generazione Mesh: Inserire un poligono")
                comando &= StringaDiSeparazione & Lr(1609, "Inserisci il cursore su un punto esistente per selezionare il piano")
                comando &= StringaDiSeparazione & Lr(1598, "Clicca per inserire un punto.")
            ElseIf f.Tool = Form_GenerazioneMesh.Tools.T_Distanza Then
                comando = Lr(1602, "Generazione Mesh: Misura una distanza")
                comando &= StringaDiSeparazione & Lr(1598, "Clicca per inserire un punto.")
            ElseIf f.Tool = Form_GenerazioneMesh.Tools.T_CancellaPunti Then
                comando = Lr(1603, "Generazione Mesh: Cancella punti")
                comando &= StringaDiSeparazione & Lr(1599, "premere il tasto ESC per concludere.")
            Else
                ' T_DividiPoligono has no branch of its own, so it also lands here and shows the
                ' "none" message.
                comando = Lr(1604, "Current tool: none")
            End If

            If comando.Length > 0 Then comando &= Environment.NewLine & Environment.NewLine & Lr(1605, "Premere il tasto ESC per interrompere.")
            ' Writing only on change avoids a cross-thread call and a repaint on most passes. The
            ' lambda captures the local comando.
            If f.TutorialArea1.Text <> comando Then mdi.Invoke(Sub() f.TutorialArea1.Text = comando)
        End If
    End Sub
    ''' <summary>
    ''' Richiama il thread
    ''' </summary>
    ''' <param name="mdi">Form principale</param>
    ''' <param name="f">Form attivo</param>
    Friend Shared Sub InitThread(ByRef mdi As MdiForm1, ByRef f As Form_GenerazioneMesh)
        ' Each call makes a new instance, so ciclo starts again at -1 and the first pass shows the
        ' tutorial text.
        Dim u As New Updater_GenerazioneMesh(mdi, f)
        active = True
        t = New Thread(AddressOf u.DoActionUpdate)
        ' IsBackground keeps its default of False, so this thread keeps the process alive until
        ' StopThread ends the loop.
        t.Start()
    End Sub
    ''' <summary>
    ''' Ferma il thread
    ''' </summary>
    Public Shared Sub StopThread()
        active = False
        ' Join blocks the caller until the loop finishes its current pass, including the 20 ms
        ' sleep. Because t is not cleared, a repeated call simply joins the already finished
        ' thread.
        If t IsNot Nothing Then t.Join()
    End Sub
#End Region
End Class
