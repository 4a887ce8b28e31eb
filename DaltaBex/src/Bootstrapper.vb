''' <summary>
''' AnalysisConstants calls seven routines on other modules in a fixed order, most of them named as
''' resets of that module's state.
''' </summary>
Module Bootstrapper

    Public Sub AnalysisConstants()
        BoltSegmentSolver.Reset()
        StructuralSolver.AnalysisSettings()
        ModelData.ResetData()
        SimulationState.ResetAll()
        ResultBuffers.Reset()
        StressRecovery.ProjectState()
        SpectrumSettings.ResetSpectrumSettings()
    End Sub

End Module
