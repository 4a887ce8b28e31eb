''' <summary>
''' Holds analysis settings that the solver modules share as module-level fields. The Solver
''' constructor writes them from its arguments, and Calcola, Scelta_Strategia and RunStep read them
''' later. RunStep also overwrites StageStart with 1. Reset returns every field to zero, False or
''' Nothing.
''' </summary>
Module ResultBuffers

    Public PseudoHorizontalAccelerationFactor As Double
    Public PseudoVerticalAccelerationFactor As Double
    Public SeismicForceEvaluation As Short
    Public NumberOfModes As Short
    Public SeismicModalShape As Short
    Public AverageInterfaces As Short
    ''' <summary>
    ''' Scelta_Strategia starts a solver for strategies 2, 3 and 6 only when this is 1 or 2. Any
    ''' other value runs nothing there.
    ''' </summary>
    Public WaterStrategy As Short
    Public WaterInfluence As Short
    Public PhiCReduction As Short
    Public UpdateStiffness As Short
    Public VonMisesReturnAlgorithm As Short
    Public MohrCoulombReturnAlgorithm As Short
    ''' <summary>
    ''' The constructor narrows its Integer argument with CShort, so values above 32767 overflow.
    ''' </summary>
    Public StageStart As Short
    Public GWTAnalysis As Boolean
    Public Buckets() As Integer
    Public Indices() As Integer
    Public ModelMassType As Short
    Public ElaTolerance As Double
    Public MaxIterationsTimeStep As Integer

    ''' <summary>
    ''' SeismicForceEvaluation returns to 0, which turns off the traction-force branch in RunStep until it is set to
    ''' 2.
    ''' </summary>
    Public Sub Reset()
        PseudoHorizontalAccelerationFactor = 0
        PseudoVerticalAccelerationFactor = 0
        SeismicForceEvaluation = 0
        NumberOfModes = 0
        SeismicModalShape = 0
        AverageInterfaces = 0
        WaterStrategy = 0
        WaterInfluence = 0
        PhiCReduction = 0
        UpdateStiffness = 0
        VonMisesReturnAlgorithm = 0
        MohrCoulombReturnAlgorithm = 0
        StageStart = 0
        GWTAnalysis = False
        ' Reset leaves these as Nothing rather than empty arrays, so UBound on them throws until
        ' they are allocated again.
        Buckets = Nothing
        Indices = Nothing
        ModelMassType = 0
        ElaTolerance = 0
        MaxIterationsTimeStep = 0
    End Sub

End Module
