''' <summary>
''' Shows the progress of a solver run on four custom progress bars by listening to events raised by
''' the solver's event manager. Inizializza must run first: it stores that manager and attaches
''' handlers for each bar's minimum, maximum and value, and for the caption text of bars 2, 3 and 4.
''' Each handler moves the update onto the UI thread when needed and then sets the bar. Completed
''' detaches the same handlers from the stored manager and repaints. ResetProgressbar and
''' SetProgressColor restore captions, values and colour between runs.
''' </summary>
<System.Runtime.Versioning.SupportedOSPlatform("Windows")>
Public Class ProgressBarFrmAnalysis


    ''' <summary>
    ''' Kept after Inizializza so that Completed can detach its handlers from the same manager
    ''' instance that Inizializza subscribed to.
    ''' </summary>
    Private FrmAnalysisEventManager As DaltaBex.FrmAnalysis_EventManager

    ''' <summary>
    ''' Every AddHandler here has a matching RemoveHandler in Completed. Calling this twice without
    ''' Completed in between attaches each handler twice, so every event would update the bar twice.
    ''' </summary>
    Friend Sub Inizializza(solver As DaltaBex.Solver)
        FrmAnalysisEventManager = solver.GetFrmAnalysis_EventManager
        ' This starting caption only lasts until the first Label4 event, which replaces it with a
        ' caption that starts with "Stato limite".
        ProgressBar4.CustomText = "Calcolo stato limite"
        ProgressBar2.CustomText = "Calcolo stato limite"
        AddHandler FrmAnalysisEventManager.ProgressBar4_MaxChanged_Event, AddressOf ProgressBar4_MaxChanged
        AddHandler FrmAnalysisEventManager.ProgressBar4_MinChanged_Event, AddressOf ProgressBar4_MinChanged
        AddHandler FrmAnalysisEventManager.ProgressBar4_ValChanged_Event, AddressOf ProgressBar4_ValChanged
        AddHandler FrmAnalysisEventManager.Label4_TextChanged_Event, AddressOf Label4_TextChanged
        AddHandler FrmAnalysisEventManager.ProgressBar1_MaxChanged_Event, AddressOf ProgressBar1_MaxChanged
        AddHandler FrmAnalysisEventManager.ProgressBar1_MinChanged_Event, AddressOf ProgressBar1_MinChanged
        AddHandler FrmAnalysisEventManager.ProgressBar1_ValChanged_Event, AddressOf ProgressBar1_ValChanged
        AddHandler FrmAnalysisEventManager.ProgressBar2_MaxChanged_Event, AddressOf ProgressBar2_MaxChanged
        AddHandler FrmAnalysisEventManager.ProgressBar2_MinChanged_Event, AddressOf ProgressBar2_MinChanged
        AddHandler FrmAnalysisEventManager.ProgressBar2_ValChanged_Event, AddressOf ProgressBar2_ValChanged
        AddHandler FrmAnalysisEventManager.Label2_TextChanged_Event, AddressOf Label2_TextChanged
        AddHandler FrmAnalysisEventManager.ProgressBar3_MaxChanged_Event, AddressOf ProgressBar3_MaxChanged
        AddHandler FrmAnalysisEventManager.ProgressBar3_MinChanged_Event, AddressOf ProgressBar3_MinChanged
        AddHandler FrmAnalysisEventManager.ProgressBar3_ValChanged_Event, AddressOf ProgressBar3_ValChanged
        AddHandler FrmAnalysisEventManager.Label3_TextChanged_Event, AddressOf Label3_TextChanged

    End Sub

    'aggiorna barra di avanzamento
    Private Sub ProgressBar1_ValChanged(sender As Object, e As Integer)
        ' The solver can raise events from a worker thread. Invoke runs the update on the UI
        ' thread and blocks the caller until the update is done. If the window handle does not
        ' exist yet or has been destroyed, the update is dropped instead of being marshalled.
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ' Values above the current Max are capped. For example, with Max
                              ' 100, an event carrying 120 sets Value to 100, and one carrying 40
                              ' sets 40. Values below Min pass through unchanged.
                              ProgressBar1.Value = If(e < ProgressBar1.Max, e, ProgressBar1.Max)
                          End Sub)
            End If

        Else
            ' Already on the UI thread, so the same capped assignment runs directly.
            ProgressBar1.Value = If(e < ProgressBar1.Max, e, ProgressBar1.Max)
        End If
    End Sub


    ''' <summary>
    ''' Min and Max are assigned exactly as received. If the manager sends Max before Min for a new
    ''' range, the bar briefly holds that intermediate pair.
    ''' </summary>
    Private Sub ProgressBar1_MinChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar1.Min = e
                          End Sub)
            End If

        Else
            ProgressBar1.Min = e
        End If
    End Sub


    ''' <summary>
    ''' The Max set here is the one that later ValChanged events are capped against, so a Max event
    ''' has to arrive before values near the top of a new range.
    ''' </summary>
    Private Sub ProgressBar1_MaxChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar1.Max = e
                          End Sub)
            End If

        Else
            ProgressBar1.Max = e
        End If
    End Sub


    ''' <summary>
    ''' Same thread handling and cap as ProgressBar1_ValChanged, applied to the limit-state bar.
    ''' </summary>
    Private Sub ProgressBar4_ValChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar4.Value = If(e < ProgressBar4.Max, e, ProgressBar4.Max)
                          End Sub)
            End If

        Else
            ProgressBar4.Value = If(e < ProgressBar4.Max, e, ProgressBar4.Max)
        End If
    End Sub


    ''' <summary>
    ''' Same thread handling as ProgressBar1_MinChanged, applied to ProgressBar4.
    ''' </summary>
    Private Sub ProgressBar4_MinChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar4.Min = e
                          End Sub)
            End If

        Else
            ProgressBar4.Min = e
        End If
    End Sub


    ''' <summary>
    ''' Same thread handling as ProgressBar1_MaxChanged, applied to ProgressBar4.
    ''' </summary>
    Private Sub ProgressBar4_MaxChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar4.Max = e
                          End Sub)
            End If

        Else
            ProgressBar4.Max = e
        End If
    End Sub


    ''' <summary>
    ''' The string from the event is shown on a second caption line under a fixed heading. The event
    ''' text is read with e.Length, so the event has to carry a string rather than Nothing.
    ''' </summary>
    Private Sub Label4_TextChanged(sender As Object, e As String)
        'aggiorna la progress bar
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ' With e = "X", the caption becomes "Stato limite", a line break,
                              ' then "X". An empty e leaves just "Stato limite" with no extra
                              ' line.
                              ProgressBar4.CustomText = "Stato limite" & If(e.Length > 0, vbNewLine & e, "")
                          End Sub)
            End If

        Else
            ProgressBar4.CustomText = "Stato limite" & If(e.Length > 0, vbNewLine & e, "")
        End If

    End Sub

    ''' <summary>
    ''' Same thread handling and cap as ProgressBar1_ValChanged, applied to ProgressBar2.
    ''' </summary>
    Private Sub ProgressBar2_ValChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar2.Value = If(e < ProgressBar2.Max, e, ProgressBar2.Max)
                          End Sub)
            End If

        Else
            ProgressBar2.Value = If(e < ProgressBar2.Max, e, ProgressBar2.Max)
        End If
    End Sub


    ''' <summary>
    ''' Same thread handling as ProgressBar1_MinChanged, applied to ProgressBar2.
    ''' </summary>
    Private Sub ProgressBar2_MinChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar2.Min = e
                          End Sub)
            End If

        Else
            ProgressBar2.Min = e
        End If
    End Sub


    ''' <summary>
    ''' Same thread handling as ProgressBar1_MaxChanged, applied to ProgressBar2.
    ''' </summary>
    Private Sub ProgressBar2_MaxChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar2.Max = e
                          End Sub)
            End If

        Else
            ProgressBar2.Max = e
        End If
    End Sub


    ''' <summary>
    ''' Builds the ProgressBar2 caption the same way as Label4_TextChanged, but under the heading
    ''' "Analisi in corso".
    ''' </summary>
    Private Sub Label2_TextChanged(sender As Object, e As String)
        'aggiorna la progress bar
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar2.CustomText = "Analisi in corso" & If(e.Length > 0, vbNewLine & e, "")
                          End Sub)
            End If

        Else
            ProgressBar2.CustomText = "Analisi in corso" & If(e.Length > 0, vbNewLine & e, "")
        End If

    End Sub


    ''' <summary>
    ''' Same thread handling and cap as ProgressBar1_ValChanged, applied to ProgressBar3.
    ''' </summary>
    Private Sub ProgressBar3_ValChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar3.Value = If(e < ProgressBar3.Max, e, ProgressBar3.Max)
                          End Sub)
            End If

        Else
            ProgressBar3.Value = If(e < ProgressBar3.Max, e, ProgressBar3.Max)
        End If
    End Sub


    ''' <summary>
    ''' Same thread handling as ProgressBar1_MinChanged, applied to ProgressBar3.
    ''' </summary>
    Private Sub ProgressBar3_MinChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar3.Min = e
                          End Sub)
            End If

        Else
            ProgressBar3.Min = e
        End If
    End Sub


    ''' <summary>
    ''' Same thread handling as ProgressBar1_MaxChanged, applied to ProgressBar3.
    ''' </summary>
    Private Sub ProgressBar3_MaxChanged(sender As Object, e As Integer)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar3.Max = e
                          End Sub)
            End If

        Else
            ProgressBar3.Max = e
        End If
    End Sub


    ''' <summary>
    ''' Builds the ProgressBar3 caption the same way as Label4_TextChanged, but under the heading
    ''' "Calcolo sisma".
    ''' </summary>
    Private Sub Label3_TextChanged(sender As Object, e As String)
        'aggiorna la progress bar
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then
                Me.Invoke(Sub()
                              ProgressBar3.CustomText = "Calcolo sisma" & If(e.Length > 0, vbNewLine & e, "")
                          End Sub)
            End If

        Else
            ProgressBar3.CustomText = "Calcolo sisma" & If(e.Length > 0, vbNewLine & e, "")
        End If
    End Sub

    ''' <summary>
    ''' Depends on Inizializza having set FrmAnalysisEventManager. After this runs, later solver
    ''' events no longer reach this control, so the bars keep their last values.
    ''' </summary>
    Friend Sub Completed()
        RemoveHandler FrmAnalysisEventManager.ProgressBar4_MaxChanged_Event, AddressOf ProgressBar4_MaxChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar4_MinChanged_Event, AddressOf ProgressBar4_MinChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar4_ValChanged_Event, AddressOf ProgressBar4_ValChanged
        RemoveHandler FrmAnalysisEventManager.Label4_TextChanged_Event, AddressOf Label4_TextChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar1_MaxChanged_Event, AddressOf ProgressBar1_MaxChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar1_MinChanged_Event, AddressOf ProgressBar1_MinChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar1_ValChanged_Event, AddressOf ProgressBar1_ValChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar2_MaxChanged_Event, AddressOf ProgressBar2_MaxChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar2_MinChanged_Event, AddressOf ProgressBar2_MinChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar2_ValChanged_Event, AddressOf ProgressBar2_ValChanged
        RemoveHandler FrmAnalysisEventManager.Label2_TextChanged_Event, AddressOf Label2_TextChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar3_MaxChanged_Event, AddressOf ProgressBar3_MaxChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar3_MinChanged_Event, AddressOf ProgressBar3_MinChanged
        RemoveHandler FrmAnalysisEventManager.ProgressBar3_ValChanged_Event, AddressOf ProgressBar3_ValChanged
        RemoveHandler FrmAnalysisEventManager.Label3_TextChanged_Event, AddressOf Label3_TextChanged

        ' Forces a final repaint so the last values and captions are drawn once the event flow has
        ' stopped.
        Aggiorna()
    End Sub

    ''' <summary>
    ''' Sets the captions and values directly, without Invoke, so it must be called on the UI
    ''' thread. Each value goes back to its bar's current Min, whatever range the last run left.
    ''' </summary>
    Friend Sub ResetProgressbar()

        ProgressBar1.CustomText = "Efficienze di progetto"
        ProgressBar2.CustomText = "Stratigrafia"
        ProgressBar3.CustomText = "Coefficiente sismici"
        ProgressBar4.CustomText = "Stato limite"

        ProgressBar1.Value = ProgressBar1.Min
        ProgressBar2.Value = ProgressBar2.Min
        ProgressBar3.Value = ProgressBar3.Min
        ProgressBar4.Value = ProgressBar4.Min

        ' Alpha 200 out of 255 makes the default bar colour slightly translucent CornflowerBlue.
        SetProgressColor(Color.FromArgb(200, Color.CornflowerBlue))
    End Sub


    ''' <summary>
    ''' Applies one colour to all four bars at once. Refresh is called so the change is drawn
    ''' immediately rather than at the next paint.
    ''' </summary>
    Friend Sub SetProgressColor(c As Color)
        ProgressBar1.ColoreBarra = c
        ProgressBar2.ColoreBarra = c
        ProgressBar3.ColoreBarra = c
        ProgressBar4.ColoreBarra = c

        ProgressBar1.Refresh()
        ProgressBar2.Refresh()
        ProgressBar3.Refresh()
        ProgressBar4.Refresh()

    End Sub

    ''' <summary>
    ''' Repaints all four bars. It does not invoke, so it must also run on the UI thread.
    ''' </summary>
    Friend Sub Aggiorna()
        ProgressBar1.Refresh()
        ProgressBar2.Refresh()
        ProgressBar3.Refresh()
        ProgressBar4.Refresh()
    End Sub

    ''' <summary>
    ''' A single tooltip is shared by all four bars and is reused on every hover.
    ''' </summary>
    Friend WithEvents ToolTip1 As New ToolTip

    ''' <summary>
    ''' The cast to CustomProgressBar means only bars of that type may be wired to this handler. The
    ''' tooltip shows the bar's current caption, with each " - " turned into a line break, so "A -
    ''' B" appears on two lines.
    ''' </summary>
    Private Sub ProgressBarX_MouseEnter(sender As Object, e As EventArgs) Handles ProgressBar1.MouseEnter, ProgressBar2.MouseEnter, ProgressBar3.MouseEnter, ProgressBar4.MouseEnter
        ToolTip1.Show(CType(sender, CustomProgressBar).CustomText.Replace(" - ", Environment.NewLine), CType(sender, IWin32Window))
        ' These timing settings are assigned again on every hover, after Show has already been
        ' called for that hover.
        ToolTip1.AutoPopDelay = 3000
        ToolTip1.InitialDelay = 0
        ToolTip1.ReshowDelay = 0
        ToolTip1.ShowAlways = True
    End Sub
End Class
