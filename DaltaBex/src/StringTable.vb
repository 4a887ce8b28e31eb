''' <summary>
''' The solver's table of the strings its code hides behind ids; a, GetString and Lookup are one table under three
''' names. It holds no text: each id gives one opaque token, a character of Unicode's private use area (U+E000 on),
''' so a value reads back and compares equal under the same id. DalroDex's table (ExtraData.ClassDefaultValues.sf)
''' uses the same rule; where the app writes a model code under its id and the solver tests it under another,
''' Pairs sends the solver's id to the app's, so both sides give one token.
''' </summary>
Public NotInheritable Class StringTable
    ' Solver id, DalroDex id: one pair a line, with what it is, where it is written / where it is tested.
    Private Shared ReadOnly Pairs As Integer(,) = {
        {22975, 61378}, ' FixedNodes DX/DY fixed: Module_Calcolo.vb:436 / StructuralSolver.vb:257
        {22737, 61429}, ' PrescribedDisplacements X/Y free: Module_Calcolo.vb:468 / StructuralSolver.vb:1271
        {23637, 61429}, ' PrescribedDisplacements X/Y free: Module_Calcolo.vb:468 / StiffnessAssembler.vb:153
        {24232, 61429}, ' PrescribedDisplacements X/Y free: Module_Calcolo.vb:468 / StiffnessAssembler.vb:684
        {22748, 61429}, ' AbsorbentBoundary x/Y free: Module_Calcolo.vb:646 / StructuralSolver.vb:1223
        {22759, 61331}, ' AbsorbentBoundary x/Y dashpot: Module_Calcolo.vb:646 / StructuralSolver.vb:1223
        {22771, 57402}, ' AbsorbentBoundary normal x: Module_Calcolo.vb:652 / StructuralSolver.vb:1222
        {22764, 60503}, ' AbsorbentBoundary other normal: Module_Calcolo.vb:652 / StructuralSolver.vb:1238
        {22652, 61267}, ' damping, one frequency (FrequenzaSingola): Module_Calcolo.vb:297 / StructuralSolver.vb:804
        {22618, 61075}, ' damping, two frequencies (FrequenzaDoppia): Module_Calcolo.vb:296 / StructuralSolver.vb:812
        {22603, 61378}, ' stage seismic action: Module_Calcolo.vb:501 / ElementMath.RunSolver.vb:117
        {23592, 61378}, ' stage seismic action: Module_Calcolo.vb:501 / AnalysisRunner.vb:316
        {24121, 61378}, ' stage seismic action: Module_Calcolo.vb:501 / FiniteElementKernels.vb:709
        {24330, 61378}, ' stage seismic action: Module_Calcolo.vb:501 / NonlinearSolver.vb:301
        {24526, 61378}, ' stage seismic action: Module_Calcolo.vb:501 / SimulationState.vb:367
        {23722, 61378}, ' gravity region on: Module_Calcolo.vb:539 / StiffnessAssembler.vb:513
        {23993, 34100}, ' region active: Module_Calcolo.vb:938 / FiniteElementKernels.vb:58
        {24066, 34100}, ' region active: Module_Calcolo.vb:938 / ElementMath.LoadsAndConvergence.vb:95, ExcavationStageSolver.vb:340
        {24094, 34100}, ' region active: Module_Calcolo.vb:938 / FiniteElementKernels.vb:1050
        {24125, 34100}, ' region active: Module_Calcolo.vb:938 / FiniteElementKernels.vb:922
        {22667, 61218}, ' failure criterion Mohr-Coulomb: Module_Calcolo.vb:398 / ElementMath.UpdateElementStates.vb:217
        {23005, 61218}, ' failure criterion Mohr-Coulomb: Module_Calcolo.vb:398 / ElementMath.StageForces.vb:271
        {24237, 61218}, ' failure criterion Mohr-Coulomb: Module_Calcolo.vb:398 / AnalysisRunner.vb:850
        {24283, 61218}, ' failure criterion Mohr-Coulomb: Module_Calcolo.vb:398 / NonlinearSolver.vb:636
        {22637, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / ElementMath.RunSolver.vb:43
        {22847, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / AnalysisRunner.vb:1062
        {22963, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / StructuralSolver.vb:353, StiffnessAssembler.vb:279,300,573, BoltSegmentSolver.AssembleElementMatrices.vb:39,170,312,485
        {22978, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / ElementMath.StageForces.vb:386
        {23408, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / ElementMath.UpdateElementStates.vb:316
        {24036, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / AnalysisRunner.vb:132
        {24055, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / SimulationState.vb:250
        {24097, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / FiniteElementModule.vb:391
        {24256, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / NonlinearSolver.vb:793
        {24409, 38135}, ' bolt anchored: Module_Calcolo.vb:726 / NonlinearSolver.vb:100
        {22855, 38346}, ' behaviour Randomica (yielding): Module_Calcolo.vb:732,751 / AnalysisRunner.vb:1028
        {22986, 38346}, ' behaviour Randomica (yielding): Module_Calcolo.vb:732,751 / ElementMath.StageForces.vb:349
        {23416, 38346}, ' behaviour Randomica (yielding): Module_Calcolo.vb:732,751 / ElementMath.UpdateElementStates.vb:283
        {24264, 38346}, ' behaviour Randomica (yielding): Module_Calcolo.vb:732,751 / NonlinearSolver.vb:756
        {22905, 34136}, ' liner with shear: Module_Calcolo.vb:815 / BoltSegmentSolver.BeamStiffness.vb:70
        {24218, 33102}, ' liner without shear: Module_Calcolo.vb:815 / BoltSegmentSolver.BeamStiffness.vb:65
        {24017, 61290}, ' spectrum at end of construction: Module_Calcolo.vb:364 / FiniteElementModule.vb:66
        {24535, 61191}  ' spectrum of one phase: Module_Calcolo.vb:366 / FiniteElementModule.vb:71
    }
    ' Ids whose slot (id Mod Slots) another id takes first, and the slot they get instead; DalroDex holds the same list.
    Private Shared ReadOnly Moved As Integer(,) = {{22687, 1}, {22874, 2}, {37576, 3}, {50141, 4}, {50161, 5}, {50351, 6}, {52039, 7}, {61155, 9}, {78170, 11}, {79054, 12}, {97683, 13}, {118295, 15}}
    Private Const Slots As Integer = 6277

    Public Shared Function a(id As Integer) As String
        For i = 0 To Pairs.GetUpperBound(0)
            If Pairs(i, 0) = id Then id = Pairs(i, 1) : Exit For
        Next
        Dim slot = id Mod Slots
        For i = 0 To Moved.GetUpperBound(0)
            If Moved(i, 0) = id Then slot = Moved(i, 1)
        Next
        Return ChrW(&HE000 + slot)
    End Function

    Public Shared Function GetString(id As Integer) As String
        Return a(id)
    End Function

    Public Shared Function Lookup(id As Integer) As String
        Return a(id)
    End Function
End Class
