''' <summary>
''' Relays progress updates from analysis code to any subscriber, as events for four progress bars
''' (minimum, maximum, value) and three labels (text). Each Friend Raise method fires exactly one
''' event with a Nothing sender and then calls Solver.ControlloInterruzione, so every progress
''' report also runs that call. The class keeps no state beyond its event handler lists, and the
''' order in which callers send minimum, maximum and value is left to them.
''' </summary>
Public Class FrmAnalysis_EventManager
    ''' <summary>
    ''' The sender argument is always Nothing when these events are raised here, so handlers cannot
    ''' tell instances apart by it.
    ''' </summary>
    Public Event ProgressBar1_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar1_MinChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar1_ValChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' Label events carry the text as given, including Nothing, with no formatting or trimming.
    ''' </summary>
    Public Event Label2_TextChanged_Event(sender As Object, text As String)
    Public Event ProgressBar2_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar2_MinChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar2_ValChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar3_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar3_MinChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar3_ValChanged_Event(sender As Object, val As Integer)
    Public Event Label3_TextChanged_Event(sender As Object, text As String)
    Public Event ProgressBar4_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar4_MinChanged_Event(sender As Object, val As Integer)
    Public Event ProgressBar4_ValChanged_Event(sender As Object, val As Integer)
    Public Event Label4_TextChanged_Event(sender As Object, text As String)

    ''' <summary>
    ''' RaiseEvent runs the attached handlers synchronously on the calling thread and does nothing
    ''' when none are attached, so any handler that touches controls runs on whichever thread called
    ''' this method.
    ''' </summary>
    Friend Sub RaiseProgressBar1MinChanged(val As Integer)
        RaiseEvent ProgressBar1_MinChanged_Event(Nothing, val)
        ' Runs only after every handler has returned; an exception thrown by a handler propagates
        ' out of this method and skips this call.
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar1MaxChanged(val As Integer)
        RaiseEvent ProgressBar1_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    ''' <summary>
    ''' The value is forwarded unchecked: nothing here clamps it between the last minimum and
    ''' maximum sent, so sending 150 after a maximum of 100 reaches handlers as 150.
    ''' </summary>
    Friend Sub RaiseProgressBar1ValChanged(val As Integer)
        RaiseEvent ProgressBar1_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar2MinChanged(val As Integer)
        RaiseEvent ProgressBar2_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar2MaxChanged(val As Integer)
        RaiseEvent ProgressBar2_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar2ValChanged(val As Integer)
        RaiseEvent ProgressBar2_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar3MinChanged(val As Integer)
        RaiseEvent ProgressBar3_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar3MaxChanged(val As Integer)
        RaiseEvent ProgressBar3_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar3ValChanged(val As Integer)
        RaiseEvent ProgressBar3_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar4MinChanged(val As Integer)
        RaiseEvent ProgressBar4_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar4MaxChanged(val As Integer)
        RaiseEvent ProgressBar4_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseProgressBar4ValChanged(val As Integer)
        RaiseEvent ProgressBar4_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' Same order as the progress raisers: handlers first, then the Solver call.
    ''' </summary>
    Friend Sub RaiseLabel2TextChanged(text As String)
        RaiseEvent Label2_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseLabel3TextChanged(text As String)
        RaiseEvent Label3_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub
    Friend Sub RaiseLabel4TextChanged(text As String)
        RaiseEvent Label4_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

End Class
