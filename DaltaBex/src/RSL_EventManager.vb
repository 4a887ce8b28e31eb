''' <summary>
''' Relays solver progress to any number of subscribers through twenty-six public events, grouped
''' into six analysis phases. Each phase has an integer minimum, maximum and current-value event,
''' plus one or two text events. Every event has exactly one Friend raiser, so only code in the same
''' assembly can fire them, while handlers may live anywhere. Each raiser fires its event
''' synchronously with Nothing as sender, then calls Solver.ControlloInterruzione once the handlers
''' have returned. No state is kept: values pass straight through, with no range checks and no
''' memory of earlier calls.
''' </summary>
Public Class RSL_EventManager

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ANALISI TEMPO--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Public Event ProTimeHistory_MinChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' Min, Max and Val events carry plain integers. This class never checks that Val lies between
    ''' the last Min and Max, so a Val of 12 sent after a Max of 10 reaches handlers as 12.
    ''' </summary>
    Public Event ProTimeHistory_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProTimeHistory_ValChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' Text events pass the string unchanged, including Nothing or an empty string, so any number
    ''' formatting must already be done by the caller.
    ''' </summary>
    Public Event LblCycles_TextChanged_Event(sender As Object, text As String)
    Public Event LblTimeValue_TextChanged_Event(sender As Object, text As String)

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ITERAZIONI--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Public Event ProIteration_MinChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' This group has the same Min/Max/Val shape as the time-history group. Its two text events are
    ''' independent, so raising one leaves subscribers of the other untouched.
    ''' </summary>
    Public Event ProIteration_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProIteration_ValChanged_Event(sender As Object, val As Integer)
    Public Event LblIterValue_TextChanged_Event(sender As Object, text As String)
    Public Event LblErrorValue_TextChanged_Event(sender As Object, text As String)

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ANALISI MODALE 2--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Public Event ProModalAnalysis2_MinChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' This group and the modal-analysis group further down use separate events. A subscriber to
    ''' one of them receives nothing when the other is raised.
    ''' </summary>
    Public Event ProModalAnalysis2_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProModalAnalysis2_ValChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' LblOKEigen belongs to this group and LblOKEigen1 to the later modal group; handlers must be
    ''' attached to the right one.
    ''' </summary>
    Public Event LblOKEigen_TextChanged_Event(sender As Object, text As String)

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------CARICO SISMICO--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Public Event ProEarthquake_MinChanged_Event(sender As Object, val As Integer)
    Public Event ProEarthquake_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProEarthquake_ValChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' The earthquake group has a single text event alongside its integer triple.
    ''' </summary>
    Public Event LblEarthquakeValue_TextChanged_Event(sender As Object, text As String)

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ANALISI MODALE--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Public Event ProModalAnalysis_MinChanged_Event(sender As Object, val As Integer)
    Public Event ProModalAnalysis_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProModalAnalysis_ValChanged_Event(sender As Object, val As Integer)
    Public Event LblOKEigen1_TextChanged_Event(sender As Object, text As String)

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------CARICHI PROGRESSIVI--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Public Event ProStage_MinChanged_Event(sender As Object, val As Integer)
    ''' <summary>
    ''' The stage group follows the same pattern: three integer events and one text event.
    ''' </summary>
    Public Event ProStage_MaxChanged_Event(sender As Object, val As Integer)
    Public Event ProStage_ValChanged_Event(sender As Object, val As Integer)
    Public Event LblStageNumber_TextChanged_Event(sender As Object, text As String)


    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------AZIONI PER SCATENARE L'EVENTO CUSTOM--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ANALISI TEMPO--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Friend Sub RaiseProTimeHistoryMinChanged(val As Integer)
        ' RaiseEvent with no subscribers does nothing, so the call below still runs. The sender is
        ' always Nothing, so a handler shared by several events must tell them apart by which
        ' event it is attached to, not by sender.
        RaiseEvent ProTimeHistory_MinChanged_Event(Nothing, val)
        ' Runs only after every handler has returned. If a handler throws, the exception leaves
        ' this method before this call is reached.
        Solver.ControlloInterruzione()
    End Sub

    Friend Sub RaiseProTimeHistoryMaxChanged(val As Integer)
        RaiseEvent ProTimeHistory_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' Handlers run on the caller's thread, so a slow handler delays both the caller and the call
    ''' that follows.
    ''' </summary>
    Friend Sub RaiseProTimeHistoryValChanged(val As Integer)
        RaiseEvent ProTimeHistory_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' Every raiser ends with the same Solver.ControlloInterruzione call, so each progress or text
    ''' update costs one such call.
    ''' </summary>
    Friend Sub RaiseLblCyclesTextChanged(text As String)
        RaiseEvent LblCycles_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' The order of these raisers is up to the caller. Nothing here requires Min and Max to come
    ''' before Val.
    ''' </summary>
    Friend Sub RaiseLblTimeValueTextChanged(text As String)
        RaiseEvent LblTimeValue_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ITERAZIONI--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Friend Sub RaiseProIterationMinChanged(val As Integer)
        ' Iteration Min is forwarded as given. A negative value or one above the last Max is not
        ' rejected.
        RaiseEvent ProIteration_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    Friend Sub RaiseProIterationMaxChanged(val As Integer)
        RaiseEvent ProIteration_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' Calling this with the same value twice raises the event twice. No comparison with the
    ''' previous value suppresses duplicates.
    ''' </summary>
    Friend Sub RaiseProIterationValChanged(val As Integer)
        RaiseEvent ProIteration_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    Friend Sub RaiseLblIterValueTextChanged(text As String)
        RaiseEvent LblIterValue_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' The error text arrives already formatted. This class neither parses it nor keeps the last
    ''' value.
    ''' </summary>
    Friend Sub RaiseLblErrorValueTextChanged(text As String)
        RaiseEvent LblErrorValue_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ANALISI MODALE 2--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Friend Sub RaiseProModalAnalysis2MinChanged(val As Integer)
        ' This raiser and RaiseProModalAnalysisMinChanged are independent, so raising one does not
        ' reset the other group's range.
        RaiseEvent ProModalAnalysis2_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    Friend Sub RaiseProModalAnalysis2MaxChanged(val As Integer)
        RaiseEvent ProModalAnalysis2_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' The value is passed as an Integer. A caller holding a fraction must round or truncate it
    ''' before calling.
    ''' </summary>
    Friend Sub RaiseProModalAnalysis2ValChanged(val As Integer)
        RaiseEvent ProModalAnalysis2_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' Only LblOKEigen_TextChanged_Event fires here. LblOKEigen1 subscribers see nothing.
    ''' </summary>
    Friend Sub RaiseLblOKEigenTextChanged(text As String)
        RaiseEvent LblOKEigen_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------CARICO SISMICO--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Friend Sub RaiseProEarthquakeMinChanged(val As Integer)
        ' The earthquake group's Min, Max and Val are raised independently. A Max of 0 followed by
        ' a Val of 5 still delivers 5.
        RaiseEvent ProEarthquake_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    Friend Sub RaiseProEarthquakeMaxChanged(val As Integer)
        RaiseEvent ProEarthquake_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' Because the sender is Nothing, handlers cannot use it to find the raising object.
    ''' </summary>
    Friend Sub RaiseProEarthquakeValChanged(val As Integer)
        RaiseEvent ProEarthquake_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' A single subscriber that throws prevents later subscribers from running and skips the call
    ''' below.
    ''' </summary>
    Friend Sub RaiseLblEarthquakeValueTextChanged(text As String)
        RaiseEvent LblEarthquakeValue_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------ANALISI MODALE--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Friend Sub RaiseProModalAnalysisMinChanged(val As Integer)
        ' This belongs to the modal group that pairs with LblOKEigen1, not with LblOKEigen.
        RaiseEvent ProModalAnalysis_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    Friend Sub RaiseProModalAnalysisMaxChanged(val As Integer)
        RaiseEvent ProModalAnalysis_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' The value is raised as received, with no clamping to the modal group's last Min or Max.
    ''' </summary>
    Friend Sub RaiseProModalAnalysisValChanged(val As Integer)
        RaiseEvent ProModalAnalysis_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' This is the last modal-group raiser. Like the others, it fires one event and then makes the
    ''' interruption call.
    ''' </summary>
    Friend Sub RaiseLblOKEigen1TextChanged(text As String)
        RaiseEvent LblOKEigen1_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

    '-----------------------------------------------------------------------------------------------------'
    '--------------------------------CARICHI PROGRESSIVI--------------------------------'
    '-----------------------------------------------------------------------------------------------------'

    Friend Sub RaiseProStageMinChanged(val As Integer)
        ' The stage range is sent as two separate events. Handlers briefly see a Min newer than
        ' the Max until RaiseProStageMaxChanged runs.
        RaiseEvent ProStage_MinChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    Friend Sub RaiseProStageMaxChanged(val As Integer)
        RaiseEvent ProStage_MaxChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' If Val is raised before any Min or Max, handlers receive it with no range sent yet. This
    ''' class supplies no defaults.
    ''' </summary>
    Friend Sub RaiseProStageValChanged(val As Integer)
        RaiseEvent ProStage_ValChanged_Event(Nothing, val)
        Solver.ControlloInterruzione()
    End Sub

    ''' <summary>
    ''' The stage number travels as text, separate from the integer Val. The two can disagree if the
    ''' caller sends different numbers.
    ''' </summary>
    Friend Sub RaiseLblStageNumberTextChanged(text As String)
        RaiseEvent LblStageNumber_TextChanged_Event(Nothing, text)
        Solver.ControlloInterruzione()
    End Sub

End Class
