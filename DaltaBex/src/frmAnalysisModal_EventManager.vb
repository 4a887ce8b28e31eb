''' <summary>
''' Each Raise method fires its event and then runs the stop check, so every progress update is also
''' a point where the analysis can be halted.
''' </summary>
Public Class frmAnalysisModal_EventManager
    ''' <summary>
    ''' Sender is always Nothing, so handlers must rely only on the val or text argument.
    ''' </summary>
    Public Event ProgressBar1_MinChanged_Event(ByVal sender As Object, ByVal val As Integer)
    Public Event ProgressBar1_MaxChanged_Event(ByVal sender As Object, ByVal val As Integer)
    Public Event ProgressBar1_ValChanged_Event(ByVal sender As Object, ByVal val As Integer)
    Public Event Label1_TextChanged_Event(ByVal sender As Object, ByVal text As String)

    '======================================================================
    '== ===================input ctrl==================================
    '== This function is used by DALRODEX Solver to set the minmum value of the progress bar
    '========================================================================
    Friend Sub RaiseMinChanged(ByVal val As Integer)
        ' Handlers run synchronously on the caller's thread, and nothing happens if none are
        ' attached. A handler called off the UI thread must marshal before touching controls.
        RaiseEvent ProgressBar1_MinChanged_Event(Nothing, val)
        ' The stop check comes after the handlers return, so the form already shows this update
        ' when it runs.
        Solver.ControlloInterruzione()
    End Sub
    '======================================================================
    '== ===================input ctrl==================================
    '== This function is used by DALRODEX Solver to set the maximum value of the progress bar
    '========================================================================
    Friend Sub RaiseMaxChanged(ByVal val As Integer)
        RaiseEvent ProgressBar1_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    '======================================================================
    '== ===================input ctrl==================================
    '== This function is used by DALRODEX Solver to set the value of the progress bar
    '========================================================================
    Friend Sub RaiseValChanged(ByVal val As Integer)
        RaiseEvent ProgressBar1_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    '======================================================================
    '== ===================input ctrl==================================
    '== This function is used by DALRODEX Solver to write a label 
    '========================================================================
    Friend Sub RaiseTextChanged(ByVal text As String)
        RaiseEvent Label1_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

End Class
