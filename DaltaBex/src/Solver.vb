' Sets up and runs one finite-element analysis through shared stores. The constructor puts its
' inputs into ModelData, SimulationState, ResultBuffers, StructuralSolver and SpectrumSettings,
' which are reached by name rather than through this instance, and sizes the result tables from
' node, element, stage and mode counts. Calcola stores the cancellation token, turns the chosen
' TipiAnalisi into an AnalysisStrategy code, and then either calls a modal or time-domain routine
' directly or goes through Scelta_Strategia, which dispatches on that code. After a normal return,
' Rilascio_Memoria sets each result table that holds no data to Nothing. GeneraRisultati then
' wraps the tables the stores still hold, so calls must run constructor, Calcola, GeneraRisultati,
' with no other Solver constructed in between.
Imports System.Threading
Imports DaltaBex.Strutture

''' <summary>
''' Apart from m_TipoAnalisi, everything the class reads or writes lives in shared fields or in the
''' stores reached by name. Two Solver objects therefore share one model, and the last constructor
''' to run decides what any later Calcola works on.
''' </summary>
Public Class Solver

    ''' <summary>
    ''' Calcola assigns this before any routine runs, and ControlloInterruzione reads it. Because it
    ''' is Shared, only the token of the most recent Calcola call is checked, whichever Solver made
    ''' that call.
    ''' </summary>
    Friend Shared CancelToken As CancellationToken  'controllo utilizzato per verificare se l'utente ha richiesto l'annullamento della procedura (CANCEL)
    ''' <summary>
    ''' The three event managers are created once, when the class is first used, and are not
    ''' replaced by the constructor. The instance properties below therefore return the same objects
    ''' for every Solver.
    ''' </summary>
    Friend Shared RslEventManager As RSL_EventManager = New RSL_EventManager()
    Friend Shared FrmAnalysisEventManager As FrmAnalysis_EventManager = New FrmAnalysis_EventManager()
    Friend Shared FrmAnalysisModalEventManager As frmAnalysisModal_EventManager = New frmAnalysisModal_EventManager()

    ''' <summary>
    ''' Set only by the constructor. Calcola reads it to choose the strategy, and GeneraRisultati
    ''' passes it on to RisultatiAnalisi.
    ''' </summary>
    Private m_TipoAnalisi As Solver.TipiAnalisi


    ''' <summary>
    ''' Returns the shared manager rather than a per-instance one, so handlers attached through one
    ''' Solver also receive events raised while another Solver runs.
    ''' </summary>
    Public ReadOnly Property GetRSLEventManager As RSL_EventManager
        Get
            Return RslEventManager
        End Get
    End Property

    Public ReadOnly Property GetFrmAnalysis_EventManager As FrmAnalysis_EventManager
        Get
            Return FrmAnalysisEventManager
        End Get
    End Property

    Public ReadOnly Property GetFrmAnalysisModal_EventManager As frmAnalysisModal_EventManager
        Get
            Return FrmAnalysisModalEventManager
        End Get
    End Property


    ''' <summary>
    ''' Every array argument that goes through UBound here must be non-null, or the VB runtime
    ''' throws ArgumentNullException. This covers nodes, elements, stages, geosynthetics, bolts,
    ''' liner elements, fixed nodes, springs, loads, prescribed and distributed loads, and DTIM.
    ''' Counts are taken as UBound rather than length, so index 0 of those arrays is not counted: a
    ''' node array with upper bound 50 gives NumberOfNodes = 50. The Yielded loops in
    ''' Scelta_Strategia likewise start at index 1.
    ''' </summary>
    Public Sub New(TipoAnalisi As Solver.TipiAnalisi, G_Nodes As Strutture.Node_Type(), G_Elements As Strutture.Element_Type(), G_Material As Strutture.Material_Type(), G_Hydraulic_Material As Strutture.Hydraulic_Material_Type(), G_Strength_Material As Strutture.Strength_Material_Type(), G_BeamMaterial As Strutture.BeamMaterial_Type(), G_StageConstruction As Strutture.Staged_Type(), G_Geosynthetics As Strutture.Geosynthetic_Element_Type(), G_BoltElements As Strutture.Bolt_Element_Type(), G_LinerNodes As Strutture.NodeLiner_Type(), G_LinerElements As Strutture.Liner_Element_Type(), G_FixedNodes As Strutture.FixedNodes_Type(), G_FixedPotentials As Strutture.FixedPotentials_Type(), G_PrescribedDisplacements As Strutture.PrescribedDisplacements_Type(), G_Springs As Strutture.Springs_Type(), G_Staged_Analysis As Strutture.Staged_Construction_Seismic(), G_Loads As Strutture.Loads_Type(), G_DistributedLoads As Strutture.Distributed_Loads_Type(), G_GravitationalLoads As Strutture.GravitationalLoads(), G_SinkLoads As Strutture.SinkLoads_Type(), G_GWT As Strutture.GWT_Type(), Prop As Single(,), NoRegions As Integer, LSB As Integer, ElementType As Short, GeoStaticStress As Short, SolutionType As Short, Stare As Short, GravityLoads As Boolean, SteadyState As Boolean, Penalty_Seepage As Double, Air_Type As Short, PorePressureEffect As Boolean, ResetDisplacementsToZero As Boolean, PseudoHorizontalAccelerationFactor As Double, PseudoVerticalAccelerationFactor As Double, SeismicForceEvaluation As Short, NMODES As Short, SeismicModalShape As Short, AverageInterfaces As Short, WaterStrategy As Short, WaterInfluence As Short, PHI_C_REDUCTION As Short, LoadIncrement As Double, MaxIter As Short, Tol As Single, NoIncrements As Short, InitFos As Single, AdjustLoadFactor As Boolean, ItersD As Short, UpdateStiffness As Short, MohrCoulomb_ReturnAlgorithm As Short, VonMisses_ReturnAlgorithm As Short, YieldSurfaceReturnErrorTolerance As Double, MaxPlasticIterations As Short, StageStart As Integer, GWTAnalysis As Boolean, UnitWeightPoreWater As Double, noIteration_FreeSurface As Integer, InsertReactions As Boolean, PenaltyMass As Double, SeismicInput As Short, MaterialBedRock As Short, Number_OF_EARTHQUAKES As Integer, RigidBodyDisplacements As Boolean, RelativeDisplacements As Boolean, MODEL_MASS_TYPE As Short, UpdateFrequency As Boolean, MAXITERATIONS_ELA As Integer, TOLERANCE_ELA As Double, ReducingFactor_ELA As Double, DampingMethod As String, nDamping As Single, ETOL As Double, MAX_ITER As Integer, Beta_W As Double, Gamma_W As Double, THETA As Double, fk As Double, fm As Double, DTIM As Double(), nStep As Integer(), SeismicTypeAnalysis As Short, PGATime As Single(), GroundAccelerations As List(Of Single()), G_su_Gmax As Double(,), Dynamic_DampingRatio As Double(,), Dynamic_EffectiveShearStrain As Double(,), G_PrescribedAccelerations As Strutture.PrescribedAccelerations_Type(), G_AbsorbentBoundaries As Strutture.AbsorbentBoundary_Type(), G_DynamicLoads As Strutture.Loads_Type(), MonitorisedNodes As Short(), SpectrumType As Strutture.ESpectrumType, frm_ModalAnalysis_Combo1_Text As String, F0spectrum As Single, SoilFactor As Double, TBSpectrum As Double, TCSpectrum As Double, TDSpectrum As Double, ViscousDampingFactor As Double, DesignAG As Double, backup_Frm_GroundWaterTable_VSFlexGrid2 As Object(,))

        Bootstrapper.AnalysisConstants()

        Me.m_TipoAnalisi = TipoAnalisi
        ' Arrays are stored as references, not copies, so the analysis reads and writes the
        ' caller's own arrays and the caller sees any changes made to them.
        ModelData.NodeTypes = G_Nodes
        ModelData.ElementTypes = G_Elements
        ModelData.MaterialTypes = G_Material
        ModelData.HydraulicMaterialTypes = G_Hydraulic_Material
        ModelData.StrengthMaterialTypes = G_Strength_Material
        ModelData.BeamMaterialTypes = G_BeamMaterial
        ModelData.StagedTypes = G_StageConstruction
        ModelData.GeosyntheticElementTypes = G_Geosynthetics
        ModelData.BoltElementTypes = G_BoltElements
        ModelData.NodeLinerTypes = G_LinerNodes
        ModelData.LinerElementTypes = G_LinerElements
        ModelData.FixedNodes = G_FixedNodes
        ModelData.FixedPotentials = G_FixedPotentials
        ModelData.Springs = G_Springs
        ModelData.PrescribedDisplacements = G_PrescribedDisplacements
        ModelData.Loads = G_Loads
        ModelData.StagedConstructionSeismic = G_Staged_Analysis
        ModelData.DistributedLoads = G_DistributedLoads
        ModelData.GravitationalLoads = G_GravitationalLoads
        ModelData.SinkLoads = G_SinkLoads
        ModelData.GroundwaterTypes = G_GWT
        SimulationState.MaterialProperties = Prop
        SimulationState.NumberOfNodes = SimulationState.NumberOfNodes
        SimulationState.NumberOfElements = SimulationState.NumberOfElements
        ' NumberOfRegions is taken straight from NoRegions, not from an array bound like the other
        ' counts.
        SimulationState.NumberOfRegions = NoRegions
        SimulationState.NumberOfFixedNodes = SimulationState.NumberOfFixedNodes
        SimulationState.NumberOfSprings = SimulationState.NumberOfSprings
        SimulationState.NumberOfLoads = SimulationState.NumberOfLoads
        SimulationState.NumberOfPrescribedDisplacements = SimulationState.NumberOfPrescribedDisplacements
        SimulationState.HalfBandWidth = LSB
        SimulationState.ElementType = ElementType
        SimulationState.GeoStaticStress = GeoStaticStress
        SimulationState.SolutionType = SolutionType
        SimulationState.PlaneState = Stare
        SimulationState.GravityLoads = GravityLoads
        SimulationState.SteadyState = SteadyState
        SimulationState.PenaltySeepage = Penalty_Seepage
        SimulationState.AirType = Air_Type
        SimulationState.PorePressureEffect = PorePressureEffect
        SimulationState.ResetDisplacementsToZero = ResetDisplacementsToZero
        ResultBuffers.PseudoHorizontalAccelerationFactor = PseudoHorizontalAccelerationFactor
        ResultBuffers.PseudoVerticalAccelerationFactor = PseudoVerticalAccelerationFactor
        ResultBuffers.SeismicForceEvaluation = SeismicForceEvaluation
        ResultBuffers.NumberOfModes = NMODES
        ResultBuffers.SeismicModalShape = SeismicModalShape
        ResultBuffers.AverageInterfaces = AverageInterfaces
        ResultBuffers.WaterStrategy = WaterStrategy
        ResultBuffers.WaterInfluence = WaterInfluence

        ' With PlaneState 3, each of these counts gets one more column per stage than in the other
        ' branch. Example: UBound(G_StageConstruction) = 2 gives CountAs 16 and CountAu 14,
        ' against 14 and 12 otherwise. The seismic and dynamic branch further down overwrites all
        ' four counts.
        If Stare = 3 Then
            ModelData.CountAs = 8 * UBound(G_StageConstruction)
            ModelData.CountAu = 7 * UBound(G_StageConstruction)
            ModelData.CountAt = 8 * UBound(G_StageConstruction)
            ModelData.CountAv = 7 * UBound(G_StageConstruction)
        Else
            ModelData.CountAs = 7 * UBound(G_StageConstruction)
            ModelData.CountAu = 6 * UBound(G_StageConstruction)
            ModelData.CountAt = 7 * UBound(G_StageConstruction)
            ModelData.CountAv = 6 * UBound(G_StageConstruction)
        End If

        ' CountAw is the last column index of Displacements1 below, giving two columns per stage plus
        ' column 0.
        ModelData.CountAw = 2 * UBound(G_StageConstruction)
        SimulationState.NumberOfRegions = NoRegions
        ResultBuffers.PhiCReduction = PHI_C_REDUCTION
        SimulationState.LoadIncrement = LoadIncrement
        SimulationState.MaxIterations = MaxIter
        SimulationState.Tolerance = Tol
        SimulationState.NumberOfIncrements = NoIncrements
        SimulationState.InitialSafetyFactor = InitFos
        SimulationState.AdjustLoadFactor = AdjustLoadFactor
        ' ItersD is stored twice, here as Slot and again below as Lift.
        SimulationState.Slot = ItersD
        ResultBuffers.UpdateStiffness = UpdateStiffness
        ResultBuffers.MohrCoulombReturnAlgorithm = MohrCoulomb_ReturnAlgorithm
        ResultBuffers.VonMisesReturnAlgorithm = VonMisses_ReturnAlgorithm
        SimulationState.YieldSurfaceReturnErrorTolerance = YieldSurfaceReturnErrorTolerance
        SimulationState.MaxPlasticIterations = MaxPlasticIterations
        ' CShort throws OverflowException for values above 32767, so StageStart, the free-surface
        ' iteration count and the array bounds converted below must fit in a Short.
        ResultBuffers.StageStart = CShort(StageStart)
        ResultBuffers.GWTAnalysis = GWTAnalysis
        SimulationState.UnitWeightPoreWater = UnitWeightPoreWater
        SimulationState.FreeSurfaceIterations = CShort(noIteration_FreeSurface)
        ' NumberOfNodes and NumberOfElements must be set here, before the tables below are sized from them.
        ' The earlier self-assignments leave the previous run's values in place until this point.
        SimulationState.NumberOfNodes = UBound(G_Nodes)
        SimulationState.NumberOfElements = UBound(G_Elements)
        ' These counts come from the array bounds as they are now, so entries the caller placed at
        ' index 0 are never counted. An array holding only index 0 gives a count of 0.
        SimulationState.NumberOfFixedNodes = CShort(UBound(G_FixedNodes))
        SimulationState.NumberOfSprings = CShort(UBound(G_Springs))
        SimulationState.NumberOfLoads = CShort(UBound(G_Loads))
        SimulationState.NumberOfPrescribedDisplacements = CShort(UBound(G_PrescribedDisplacements))
        SimulationState.NumberOfDistributedLoads = CShort(UBound(G_DistributedLoads))
        SimulationState.Lift = ItersD

        ' A table passed in from the caller is reused as it is. Otherwise an empty table is made
        ' with NumberOfNodes + 3 rows and one column per stage plus 2.
        If backup_Frm_GroundWaterTable_VSFlexGrid2 Is Nothing Then
            ' The table the caller passes is kept by reference, and its size is not checked
            ' against the current node or stage counts. Example of a new table: 100 nodes and
            ' stage upper bound 3 give New Object(102, 4), which is 103 rows by 5 columns.
            ModelData.GroundWaterTable2 = New Object(SimulationState.NumberOfNodes + 2, UBound(G_StageConstruction) + 1) {}
        Else
            ModelData.GroundWaterTable2 = backup_Frm_GroundWaterTable_VSFlexGrid2
        End If

        ' Fixed at 18 by 15 whatever the model size. Scelta_Strategia writes the node, element and
        ' half-bandwidth values into rows 1 to 3 of column 1.
        ModelData.TableY = New Object(17, 14) {}

        ' NumberOfNodes + 2 rows. The width follows CountAw unless the seismic branch below
        ' rebuilds the table.
        ModelData.Displacements1 = New Double(SimulationState.NumberOfNodes + 1, ModelData.CountAw) {}
        ' The "+ 2 - 1" and "+ 1 - 1" forms reduce to an upper bound of UBound + 1 rows and
        ' per-stage columns. Example: geosynthetic upper bound 4 and stage upper bound 3 give New
        ' Object(5, 12), which is 6 rows by 13 columns. The same pattern applies to the bolt and
        ' liner tables below.
        ModelData.Displacements5 = New Object(UBound(G_Geosynthetics) + 2 - 1, 4 * UBound(G_StageConstruction) + 1 - 1) {}
        ModelData.GaussStresses5 = New Object(UBound(G_Geosynthetics) + 2 - 1, 2 * UBound(G_StageConstruction) + 1 - 1) {}
        ModelData.Displacements6 = New Object(UBound(G_BoltElements) + 2 - 1, 4 * UBound(G_StageConstruction) + 1 - 1) {}
        ModelData.GaussStresses6 = New Object(UBound(G_BoltElements) + 2 - 1, 2 * UBound(G_StageConstruction) + 1 - 1) {}
        ' Nine more rows than nodes, with seven columns per stage. With stage upper bound 2 the
        ' column upper bound is 13.
        ModelData.Displacements2 = New Object(SimulationState.NumberOfNodes + 10 - 1, 7 * UBound(G_StageConstruction) + 1 - 1) {}
        ModelData.Displacements3 = New Object(UBound(G_LinerElements) + 2 - 1, 6 * UBound(G_StageConstruction) + 1 - 1) {}
        ModelData.GaussStresses4 = New Object(UBound(G_LinerElements) + 2 - 1, 6 * UBound(G_StageConstruction) + 1 - 1) {}
        ' Two rows, with four columns per stage. A stage array with upper bound 0 gives a column
        ' upper bound of -1, which is a zero-width table. Rilascio_Memoria does not examine this
        ' table, so GeneraRisultati always receives it as allocated here.
        ModelData.NonlinearReport = New Object(1, 4 * UBound(G_StageConstruction) - 1) {}

        ' Unlike CountAs and CountAt, these widths do not depend on PlaneState: eight columns per
        ' stage for GaussStresses1 and Strains1, and seven for the other two.
        Dim zColumns As Integer = 8 * UBound(G_StageConstruction)
        Dim afColumns As Integer = 8 * UBound(G_StageConstruction)
        Dim aaColumns As Integer = 7 * UBound(G_StageConstruction)
        Dim agColumns As Integer = 7 * UBound(G_StageConstruction)

        ' Row counts scale with NumberOfElements by a per-type factor. Any ElementType outside 0 to 4
        ' leaves these four tables as they were before this constructor ran.
        Select Case ElementType
            Case 0
                ' Case 0 allocates only two rows, whatever the element count.
                ModelData.GaussStresses1 = New Object(1, zColumns) {}
                ModelData.Strains1 = New Object(1, afColumns) {}
                ModelData.GaussStresses2 = New Object(1, aaColumns) {}
                ModelData.Strains2 = New Object(1, agColumns) {}
            Case 1
                ' One row per counted element plus two. Example: NumberOfElements = 10 gives upper
                ' bound 11, which is 12 rows.
                ModelData.GaussStresses1 = New Object(SimulationState.NumberOfElements + 2 - 1, zColumns) {}
                ModelData.Strains1 = New Object(SimulationState.NumberOfElements + 2 - 1, afColumns) {}
                ' The arithmetic gives whole numbers, so CInt rounds nothing. Example: NumberOfElements =
                ' 10 gives upper bound 3 * 10 + 1 = 31, which is 32 rows.
                ModelData.GaussStresses2 = New Object(CInt(3.0 * SimulationState.NumberOfElements + 2.0 - 1.0), aaColumns) {}
                ModelData.Strains2 = New Object(CInt(3.0 * SimulationState.NumberOfElements + 2.0 - 1.0), agColumns) {}
            Case 2
                ' Rows scale by 4 for the first pair and 6 for the second. With NumberOfElements =
                ' 10 the upper bounds are 41 and 61, which is 42 and 62 rows.
                ModelData.GaussStresses1 = New Object(CInt(4.0 * SimulationState.NumberOfElements + 2.0 - 1.0), zColumns) {}
                ModelData.Strains1 = New Object(CInt(4.0 * SimulationState.NumberOfElements + 2.0 - 1.0), afColumns) {}
                ModelData.GaussStresses2 = New Object(CInt(6.0 * SimulationState.NumberOfElements + 2.0 - 1.0), aaColumns) {}
                ModelData.Strains2 = New Object(CInt(6.0 * SimulationState.NumberOfElements + 2.0 - 1.0), agColumns) {}
            Case 3
                ' Same first-pair factor as case 4 (5). The second pair uses 4 here and 8 in case
                ' 4. Example: 10 elements give upper bound 41 for the second pair here and 81 in
                ' case 4.
                ModelData.GaussStresses1 = New Object(CInt(5.0 * SimulationState.NumberOfElements + 2.0 - 1.0), zColumns) {}
                ModelData.Strains1 = New Object(CInt(5.0 * SimulationState.NumberOfElements + 2.0 - 1.0), afColumns) {}
                ModelData.GaussStresses2 = New Object(CInt(4.0 * SimulationState.NumberOfElements + 2.0 - 1.0), aaColumns) {}
                ModelData.Strains2 = New Object(CInt(4.0 * SimulationState.NumberOfElements + 2.0 - 1.0), agColumns) {}
            Case 4
                ModelData.GaussStresses1 = New Object(CInt(5.0 * SimulationState.NumberOfElements + 2.0 - 1.0), zColumns) {}
                ModelData.Strains1 = New Object(CInt(5.0 * SimulationState.NumberOfElements + 2.0 - 1.0), afColumns) {}
                ModelData.GaussStresses2 = New Object(CInt(8.0 * SimulationState.NumberOfElements + 2.0 - 1.0), aaColumns) {}
                ModelData.Strains2 = New Object(CInt(8.0 * SimulationState.NumberOfElements + 2.0 - 1.0), agColumns) {}
        End Select

        ' The values from here to the spectrum block are stored for every analysis type. Only the
        ' time-domain, modal and spectrum routines called from Calcola are given them through the
        ' stores.
        SimulationState.InsertReactions = InsertReactions
        SimulationState.PenaltyMass = PenaltyMass
        SimulationState.SeismicInput = SeismicInput
        SimulationState.MaterialBedRock = MaterialBedRock
        SimulationState.NumberOfEarthquakes = CShort(Number_OF_EARTHQUAKES)
        SimulationState.RigidBodyDisplacements = RigidBodyDisplacements
        SimulationState.RelativeDisplacements = RelativeDisplacements
        ResultBuffers.ModelMassType = MODEL_MASS_TYPE
        SimulationState.UpdateFrequency = UpdateFrequency
        SimulationState.MaxIterationsEla = CShort(MAXITERATIONS_ELA)
        SimulationState.ToleranceEla = TOLERANCE_ELA
        SimulationState.ReducingFactorEla = ReducingFactor_ELA
        SimulationState.DampingMethod = DampingMethod
        SimulationState.FrequencyRatio = nDamping
        ResultBuffers.ElaTolerance = ETOL
        ResultBuffers.MaxIterationsTimeStep = MAX_ITER
        SimulationState.BetaW = Beta_W
        SimulationState.GammaW = Gamma_W
        ' The time-integration parameters and the ground-motion and curve tables go into
        ' StructuralSolver, whose RunTimeDomainAnalysis and RunConstantDampingAnalysis routines
        ' Calcola calls for the seismic and dynamic types.
        StructuralSolver.IntegrationTheta = THETA
        StructuralSolver.StiffnessDampingFactor = fk
        StructuralSolver.MassDampingFactor = fm
        StructuralSolver.TimeSteps = DTIM
        StructuralSolver.StepCounts = nStep
        SimulationState.SeismicTypeAnalysis = SeismicTypeAnalysis
        StructuralSolver.PGATime = PGATime
        StructuralSolver.GroundAccelerations = GroundAccelerations
        StructuralSolver.ShearModulusCurves = G_su_Gmax
        StructuralSolver.DampingCurves = Dynamic_DampingRatio
        StructuralSolver.ShearStrainCurves = Dynamic_EffectiveShearStrain
        ModelData.PrescribedAccelerations = G_PrescribedAccelerations
        ModelData.AbsorbentBoundaries = G_AbsorbentBoundaries
        ModelData.DynamicLoads = G_DynamicLoads
        SimulationState.MonitorisedNodes = MonitorisedNodes

        ' Drift is taken from index 1 only when DTIM reaches that index. With DTIM upper bound 0,
        ' Drift keeps whatever value it held before.
        If UBound(DTIM) > 0 Then SimulationState.Drift = DTIM(1)

        ' For the two seismic types and DynamicAnalysis, the four counts ignore PlaneState and add
        ' one block per earthquake beyond the first. Example: stage upper bound 3 and two
        ' earthquakes give CountAs = 7 * 4 = 28 and CountAu = 24.
        If TipoAnalisi = TipiAnalisi.SeismicAnalysis_ConstantDamping OrElse TipoAnalisi = TipiAnalisi.SeismicAnalysis_VariableDamping OrElse TipoAnalisi = TipiAnalisi.DynamicAnalysis Then
            ModelData.CountAs = 7 * (UBound(G_StageConstruction) + Number_OF_EARTHQUAKES - 1)
            ModelData.CountAu = 6 * (UBound(G_StageConstruction) + Number_OF_EARTHQUAKES - 1)
            ModelData.CountAt = 7 * (UBound(G_StageConstruction) + Number_OF_EARTHQUAKES - 1)
            ModelData.CountAv = 6 * (UBound(G_StageConstruction) + Number_OF_EARTHQUAKES - 1)
            ' This replaces the Displacements1 built earlier with one of 2 * Number_OF_EARTHQUAKES + 1
            ' columns, so its width no longer follows CountAw.
            ModelData.Displacements1 = New Double(SimulationState.NumberOfNodes + 1, 2 * Number_OF_EARTHQUAKES) {}
        End If

        ' Spectrum settings are stored for every analysis type, not only ModalAnalysis.
        SpectrumSettings.SpectrumType = SpectrumType
        SpectrumSettings.SpectrumName = frm_ModalAnalysis_Combo1_Text
        SpectrumSettings.Tolerance = F0spectrum
        SpectrumSettings.Factor1 = SoilFactor
        SpectrumSettings.Factor2 = TBSpectrum
        SpectrumSettings.Factor3 = TCSpectrum
        SpectrumSettings.Factor4 = TDSpectrum
        SpectrumSettings.Factor5 = ViscousDampingFactor
        SpectrumSettings.Factor6 = DesignAG

        If TipoAnalisi = TipiAnalisi.ModalAnalysis Then
            ' This simplifies to 2 * NMODES * (stage upper bound) - 2, so with the "2 +" below the
            ' column upper bound is 2 * NMODES * stages. Example: NMODES 3 and stage upper bound 2
            ' give modalColumnsAQ 10 and New Object(N + 3, 12), which is 13 columns. SeismicForces
            ' uses the same width with one row fewer.
            Dim modalColumnsAQ As Integer = 2 * NMODES - 2 + 2 * NMODES * (UBound(G_StageConstruction) - 1)
            ModelData.ModalShapes = New Object(SimulationState.NumberOfNodes + 3, 2 + modalColumnsAQ) {}
            Dim modalColumnsAH As Integer = 2 * NMODES - 2 + 2 * NMODES * (UBound(G_StageConstruction) - 1)
            ModelData.SeismicForces = New Double(SimulationState.NumberOfNodes + 2, 2 + modalColumnsAH) {}

            ' With no liner elements beyond index 0, three rows are kept. Otherwise UBound + 4 is
            ' the row upper bound, so a liner upper bound of 5 gives 10 rows. CShort means the
            ' liner array must have fewer than 32768 entries.
            Dim linerElementsCount As Short = CShort(UBound(G_LinerElements))
            Dim linerRows As Integer = 0
            If linerElementsCount = 0 Then
                linerRows = 2
            Else
                linerRows = UBound(G_LinerElements) + 4
            End If
            ' Six columns per mode per stage, plus one. NMODES 3 with stage upper bound 2 gives
            ' upper bound 37.
            Dim linerColumns As Integer = 6 * NMODES * UBound(G_StageConstruction) + 1
            ModelData.TableAO = New Object(linerRows, linerColumns) {}
        End If

        ' Each construction resets the bolt segments to a single default entry. GeneraRisultati
        ' passes on whatever the run stored there, or that single entry if nothing replaced it.
        BoltSegmentSolver.Segments = New Strutture.BoltSegments(0) {}

    End Sub


    ''' <summary>
    ''' There is no Try block here, so the exception thrown by ControlloInterruzione, or any failure
    ''' in a called routine, leaves Calcola before Rilascio_Memoria runs. Empty tables then stay
    ''' allocated, and the stores keep their partial results.
    ''' </summary>
    Public Sub Calcola(token As CancellationToken)

        ' Assigned first so that any call to ControlloInterruzione during this run sees this token
        ' and not one from an earlier run.
        CancelToken = token

        ' TimeHistoryNodes and TableList are cleared, and VectorList starts empty on every run. A second
        ' Calcola on the same Solver therefore does not keep the earlier lists.
        ModelData.TimeHistoryNodes = Nothing
        ModelData.TableList = Nothing
        ModelData.VectorList = New List(Of Double())()

        'Scelta della Strategia di Soluzione
        Select Case m_TipoAnalisi

            ' For the linear, bearing-capacity, slope-stability and staged-construction types, the
            ' strategy code equals the enum value (1, 2, 3, 6).
            Case TipiAnalisi.LinearAnalysis
                'Analisi Lineare
                SimulationState.AnalysisStrategy = 1
                Scelta_Strategia()

            Case TipiAnalisi.NonlinearAnalysis_BearingCapacity
                'Analisi non lineare per il calcolo della capacita' portante
                SimulationState.AnalysisStrategy = 2
                Scelta_Strategia()

            Case TipiAnalisi.NonlinearAnalysis_SlopeStability
                'Analisi non lineare per la stabilita' di un versante
                SimulationState.AnalysisStrategy = 3
                Scelta_Strategia()

            Case Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction
                'Phased Analysis
                SimulationState.AnalysisStrategy = 6

                Scelta_Strategia()

            ' ModalAnalysis bypasses Scelta_Strategia. The GeoStaticStress step, the Yielded
            ' resets and the TableY writes do not happen, so TableY stays empty and
            ' Rilascio_Memoria sets it to Nothing.
            Case Solver.TipiAnalisi.ModalAnalysis
                SimulationState.AnalysisStrategy = 7
                FiniteElementModule.ModelState(ResultBuffers.ModelMassType, ResultBuffers.ElaTolerance, ResultBuffers.NumberOfModes)


            ' VariableDamping and DynamicAnalysis call the same routine and differ only in AnalysisStrategy
            ' (8 or 10).
            Case Solver.TipiAnalisi.SeismicAnalysis_VariableDamping
                SimulationState.AnalysisStrategy = 8 ' VariableDamping_Algorithm 
                StructuralSolver.RunTimeDomainAnalysis(ResultBuffers.ModelMassType)

            ' Constant damping is the only seismic type sent to RunConstantDampingAnalysis. Its
            ' strategy code, 9, also equals its enum value.
            Case Solver.TipiAnalisi.SeismicAnalysis_ConstantDamping
                SimulationState.AnalysisStrategy = 9 ' ConstantDamping_Algorithm 
                StructuralSolver.RunConstantDampingAnalysis(ResultBuffers.ModelMassType)

            Case Solver.TipiAnalisi.DynamicAnalysis
                SimulationState.AnalysisStrategy = 10 ' TrasientAnalysis Algorithm
                StructuralSolver.RunTimeDomainAnalysis(ResultBuffers.ModelMassType)

            ' This enum value is 11 but maps to strategy 7 through Scelta_Strategia, which calls
            ' RunIterations. It does not share ModalAnalysis's path, even though both set AnalysisStrategy
            ' to 7.
            Case Solver.TipiAnalisi.SteadyStateAnalisys_7

                SimulationState.AnalysisStrategy = 7
                Scelta_Strategia()

            Case Solver.TipiAnalisi.SteadyStateAnalisys_4
                'Analisi in stato stazionario di filtrazione

                SimulationState.AnalysisStrategy = 4
                Scelta_Strategia()

            Case Solver.TipiAnalisi.SteadyStateAnalisys_OnlyGWT
                'Analisi in stato stazionario di filtrazione ( Solo GWT)

                SimulationState.AnalysisStrategy = 0
                Scelta_Strategia()

        End Select

        ' Reached only when the chosen routine returns normally.
        Call Rilascio_Memoria()


    End Sub
    ''' <summary>
    ''' Any table left without data becomes Nothing, so consumers of RisultatiAnalisi must treat
    ''' Nothing as "no results" for every table checked here. NonlinearReport, TimeHistoryNodes and
    ''' VectorList are not examined. GaussStresses3 and Displacements4 are never allocated by the
    ''' constructor, so they are Nothing here unless a routine filled them.
    ''' </summary>
    Private Sub Rilascio_Memoria()


        If ContieneDati(ModelData.TableY) = False Then ModelData.TableY = Nothing
        If ContieneDati(ModelData.TableY) = False Then ModelData.TableY = Nothing
        If ContieneDati(ModelData.GaussStresses1) = False Then ModelData.GaussStresses1 = Nothing


        If ContieneDati(ModelData.GaussStresses2) = False Then ModelData.GaussStresses2 = Nothing
        If ContieneDati(ModelData.GaussStresses3) = False Then ModelData.GaussStresses3 = Nothing
        If ContieneDati(ModelData.GaussStresses4) = False Then ModelData.GaussStresses4 = Nothing
        If ContieneDati(ModelData.GaussStresses5) = False Then ModelData.GaussStresses5 = Nothing

        If ContieneDati(ModelData.GaussStresses6) = False Then ModelData.GaussStresses6 = Nothing
        If ContieneDati(ModelData.Strains1) = False Then ModelData.Strains1 = Nothing
        If ContieneDati(ModelData.Strains2) = False Then ModelData.Strains2 = Nothing
        ' Double tables cannot hold Nothing, so they are tested for non-zero values instead. A run
        ' whose displacements are all exactly zero is therefore reported as Nothing.
        If ContieneValoriNonNulli(ModelData.SeismicForces) = False Then ModelData.SeismicForces = Nothing
        If ContieneValoriNonNulli(ModelData.Displacements1) = False Then ModelData.Displacements1 = Nothing
        If ContieneDati(ModelData.Displacements2) = False Then ModelData.Displacements2 = Nothing
        If ContieneDati(ModelData.Displacements3) = False Then ModelData.Displacements3 = Nothing
        If ContieneDati(ModelData.Displacements4) = False Then ModelData.Displacements4 = Nothing
        If ContieneDati(ModelData.Displacements5) = False Then ModelData.Displacements5 = Nothing

        If ContieneDati(ModelData.Displacements6) = False Then ModelData.Displacements6 = Nothing
        If ContieneDati(ModelData.TableAO) = False Then ModelData.TableAO = Nothing
        If ContieneDati(ModelData.GroundWaterTable2) = False Then ModelData.GroundWaterTable2 = Nothing

        If ContieneDati(ModelData.ModalShapes) = False Then ModelData.ModalShapes = Nothing


    End Sub


#Region "HELPER FUNCTIONS"
    ''' <summary>
    ''' Scans row by row and returns True at the first cell that is not Nothing, so a boxed zero
    ''' already counts as data. A Nothing table, or one with a zero-length dimension, returns False.
    ''' A table with no data is scanned completely.
    ''' </summary>
    Private Function ContieneDati(matrice As Object(,)) As Boolean

        If Not matrice Is Nothing Then
            Dim riga, colonna As Integer
            For riga = 0 To matrice.GetLength(0) - 1
                For colonna = 0 To matrice.GetLength(1) - 1
                    If Not matrice(riga, colonna) Is Nothing Then Return True
                Next
            Next
        End If

        Return False

    End Function


    ''' <summary>
    ''' Returns True at the first cell that differs from zero. NaN compares unequal to 0, so a NaN
    ''' cell counts as data. A Nothing table returns False.
    ''' </summary>
    Private Function ContieneValoriNonNulli(matrice As Double(,)) As Boolean

        If Not matrice Is Nothing Then
            Dim riga, colonna As Integer
            For riga = 0 To matrice.GetLength(0) - 1
                For colonna = 0 To matrice.GetLength(1) - 1
                    If matrice(riga, colonna) <> 0 Then Return True
                Next
            Next

        End If

        Return False

    End Function

#End Region

    ''' <summary>
    ''' Runs preparation steps shared by every strategy that comes through here, then calls the
    ''' routine chosen by SimulationState.AnalysisStrategy, which Calcola set just before the call.
    ''' </summary>
    Private Sub Scelta_Strategia()

        ' i is a Short, so the loop bounds below, taken from UBound of the geosynthetic and bolt
        ' arrays, must stay within the Short range.
        Dim STRATEGY As Short, i As Short

        ' GeoStaticStress holds GeoStaticStress.
        If SimulationState.GeoStaticStress = 2 Then Call FiniteElementKernels.ComputeMaxRegionHeight(SimulationState.Ratio, ResultBuffers.StageStart)


        ' Clears every Yielded flag from index 1 upward, so each run starts with no geosynthetic
        ' or bolt element marked as yielded. Index 0 is left as it is.
        For i = 1 To UBound(ModelData.GeosyntheticElementTypes)
            ModelData.GeosyntheticElementTypes(i).Yielded = False
        Next

        For i = 1 To UBound(ModelData.BoltElementTypes)
            ModelData.BoltElementTypes(i).Yielded = False
        Next

        ' Needs the TableY allocated by the constructor. Once these three cells are filled,
        ' Rilascio_Memoria keeps the table.
        ModelData.TableY(1, 1) = SimulationState.NumberOfNodes
        ModelData.TableY(2, 1) = SimulationState.NumberOfElements
        ModelData.TableY(3, 1) = SimulationState.HalfBandWidth

        'Scelta della strategia di soluzione
        STRATEGY = SimulationState.AnalysisStrategy
        ' AnalysisStrategy codes are not the TipiAnalisi values. For example, SteadyStateAnalisys_4 (12)
        ' runs case 4, and SteadyStateAnalisys_OnlyGWT (13) runs case 0.
        Select Case STRATEGY
            ' Case 0 is reached only from SteadyStateAnalisys_OnlyGWT.
            Case 0
                'Calcolo GWT (Steady_State_Only_GWT)
                AnalysisRunner.ComputeInterfaceNodes()
            ' Case 1 is reached from LinearAnalysis and runs one RunStep with the stored
            ' SolutionType.
            Case 1
                SimulationState.RunStep(SimulationState.SolutionType)
            Case 2
                ' Only WaterStrategy 1 and 2 start a solver, and any other value
                ' leaves this case doing nothing.
                If ResultBuffers.WaterStrategy = 2 Then
                    ElementMath.Initializer(SimulationState.NumberOfIncrements, SimulationState.Tolerance, SimulationState.MaxIterations)
                ElseIf ResultBuffers.WaterStrategy = 1 Then
                    AnalysisRunner.AnalysisSettings(SimulationState.NumberOfIncrements, SimulationState.Tolerance, SimulationState.MaxIterations)
                End If
            ' Only the WaterStrategy 2 branch passes InitialSafetyFactor. Any WaterStrategy other
            ' than 1 or 2 runs nothing here.
            Case 3
                If ResultBuffers.WaterStrategy = 2 Then
                    ElementMath.RunSolver(SimulationState.NumberOfIncrements, SimulationState.Tolerance, SimulationState.MaxIterations, SimulationState.InitialSafetyFactor)
                ElseIf ResultBuffers.WaterStrategy = 1 Then
                    NonlinearSolver.AnalysisConfig(SimulationState.NumberOfIncrements, SimulationState.Tolerance, SimulationState.MaxIterations)
                End If
            ' Case 4 is reached from SteadyStateAnalisys_4.
            Case 4
                AnalysisRunner.InitializeModel()
            ' Calcola never sets code 5, so this case runs only if AnalysisStrategy was set
            ' elsewhere.
            Case 5
                AnalysisRunner.InitializeModel()
                SimulationState.RunStep(SimulationState.SolutionType)
            ' Makes the same calls as case 2. Staged construction and bearing capacity differ at
            ' this point only in the AnalysisStrategy value stored in SimulationState.
            Case 6
                If ResultBuffers.WaterStrategy = 2 Then
                    ElementMath.Initializer(SimulationState.NumberOfIncrements, SimulationState.Tolerance, SimulationState.MaxIterations)
                ElseIf ResultBuffers.WaterStrategy = 1 Then
                    AnalysisRunner.AnalysisSettings(SimulationState.NumberOfIncrements, SimulationState.Tolerance, SimulationState.MaxIterations)
                End If
            Case 7
                AnalysisRunner.RunIterations()

        End Select


    End Sub


    ''' <summary>
    ''' Shared so code without a Solver reference can check for cancellation. Before any Calcola the
    ''' token is the default CancellationToken, which never reports cancellation, so this method
    ''' does not throw.
    ''' </summary>
    Public Shared Sub ControlloInterruzione()

        If CancelToken.IsCancellationRequested Then
            Throw New Exception("")
        End If

    End Sub


    ''' <summary>
    ''' Reads the stores at call time, so it must follow Calcola and come before another Solver's
    ''' constructor replaces their contents. The result holds the same arrays the stores hold, not
    ''' copies. Tables that Rilascio_Memoria cleared arrive as Nothing.
    ''' </summary>
    Public Function GeneraRisultati() As Solver.RisultatiAnalisi

        ' The arguments map as follows: nrNoduri is NumberOfNodes (UBound of nodes), noRegions is
        ' NumberOfRegions, nrElemente is NumberOfElements (UBound of elements), and analysis is AnalysisStrategy, the
        ' strategy code rather than the TipiAnalisi value.
        Return New Solver.RisultatiAnalisi(Me.m_TipoAnalisi, SimulationState.NumberOfNodes, SimulationState.NumberOfRegions, SimulationState.NumberOfElements, SimulationState.ElementType, SimulationState.AnalysisStrategy, SimulationState.PlaneState, ModelData.GaussStresses1, ModelData.GaussStresses2, ModelData.GaussStresses3, ModelData.GaussStresses4, ModelData.GaussStresses5, ModelData.GaussStresses6, ModelData.Strains1, ModelData.Strains2, ModelData.Displacements1, ModelData.Displacements2, ModelData.Displacements3, ModelData.Displacements4, ModelData.Displacements5, ModelData.Displacements6, ModelData.GroundWaterTable2, ResultBuffers.NumberOfModes, ModelData.NonlinearReport, ModelData.TimeHistoryNodes, SimulationState.NumberOfEarthquakes, ModelData.SeismicForces, ModelData.ModalShapes, BoltSegmentSolver.Segments, ModelData.VectorList)

    End Function


    ''' <summary>
    ''' Holds one run's results as read-only properties. Only the references are fixed: the arrays
    ''' themselves can still be changed through the stores or by the caller.
    ''' </summary>
    Public Class RisultatiAnalisi

        ''' <summary>
        ''' Unlike the other values, this one is a public ReadOnly field rather than a property
        ''' backed by a private field.
        ''' </summary>
        Public ReadOnly TipoAnalisi As Solver.TipiAnalisi
        Private m_NrNoduri As Integer
        Private m_NoRegions As Integer
        Private m_NrElemente As Integer
        Private m_ElementType As Short
        Private m_Analysis As Short
        Private m_Stare As Short
        Private m_GaussStresses1 As Object(,)
        Private m_GaussStresses2 As Object(,)
        Private m_GaussStresses3 As Object(,)
        Private m_GaussStresses4 As Object(,)
        Private m_GaussStresses5 As Object(,)
        Private m_GaussStresses6 As Object(,)
        Private m_Strains1 As Object(,)
        Private m_Strains2 As Object(,)
        Private m_Displacements1 As Double(,)
        Private m_Displacements2 As Object(,)
        Private m_Displacements3 As Object(,)
        Private m_Displacements4 As Object(,)
        Private m_Displacements5 As Object(,)
        Private m_Displacements6 As Object(,)
        Private m_GroundWaterTable2 As Object(,)
        Private m_NModes As Short
        Private m_NonlinearReport1 As Object(,)
        Private m_TimeHistoryNodes As List(Of Double(,))
        Private m_NumberOfEarthquakes As Short
        Private m_SeismicForces1 As Double(,)
        Private m_ModalShapes1 As Object(,)
        Private m_BoltSegments As Strutture.BoltSegments()
        ''' <summary>
        ''' Receives ModelData.VectorList, which Calcola starts as an empty list on each run.
        ''' </summary>
        Private m_StageElementCSR As List(Of Double())

        ''' <summary>
        ''' All parameters except G_BoltSegments are ByRef, but none is assigned back, so the
        ''' caller's variables are left unchanged.
        ''' </summary>
        Public Sub New(ByRef TipoAnalisi As Solver.TipiAnalisi, ByRef nrNoduri As Integer, ByRef noRegions As Integer, ByRef nrElemente As Integer, ByRef elementType As Short, ByRef analysis As Short, ByRef stare As Short, ByRef frm_GaussSTresses_VSFlexGrid1 As Object(,), ByRef frm_GaussSTresses_VSFlexGrid2 As Object(,), ByRef frm_GaussSTresses_VSFlexGrid3 As Object(,), ByRef frm_GaussSTresses_VSFlexGrid4 As Object(,), ByRef frm_GaussSTresses_VSFlexGrid5 As Object(,), ByRef frm_GaussSTresses_VSFlexGrid6 As Object(,), ByRef frm_Strains_VSFlexGrid1 As Object(,), ByRef frm_Strains_VSFlexGrid2 As Object(,), ByRef frm_Displacements_VSFlexGrid1 As Double(,), ByRef frm_Displacements_VSFlexGrid2 As Object(,), ByRef frm_Displacements_VSFlexGrid3 As Object(,), ByRef frm_Displacements_VSFlexGrid4 As Object(,), ByRef frm_Displacements_VSFlexGrid5 As Object(,), ByRef frm_Displacements_VSFlexGrid6 As Object(,), ByRef frm_GroundWaterTable_VSFlexGrid2 As Object(,), ByRef nMODES As Short, ByRef Frm_NonlinearRepot_VSFlexGrid1 As Object(,), ByRef frm_TimeHistoryNodes_Grids_ind0 As List(Of Double(,)), ByRef Number_OF_EARTHQUAKES As Short, ByRef frm_SeismicForces_VSFlexGrid1 As Double(,), ByRef frm_ModalShapes_VSFlexGrid1 As Object(,), G_BoltSegments As Strutture.BoltSegments(), ByRef stageElementCSR As List(Of Double()))

            Me.TipoAnalisi = TipoAnalisi
            ' GeneraRisultati passes the strategy code here, not the TipiAnalisi value. For
            ' ModalAnalysis and SteadyStateAnalisys_7 both give 7.
            Me.m_Analysis = analysis
            m_NrNoduri = nrNoduri
            Me.m_NoRegions = noRegions
            Me.m_NrElemente = nrElemente
            Me.m_ElementType = elementType
            Me.m_Stare = stare
            Me.m_GaussStresses1 = frm_GaussSTresses_VSFlexGrid1
            Me.m_GaussStresses2 = frm_GaussSTresses_VSFlexGrid2
            Me.m_GaussStresses3 = frm_GaussSTresses_VSFlexGrid3
            Me.m_GaussStresses4 = frm_GaussSTresses_VSFlexGrid4
            Me.m_GaussStresses5 = frm_GaussSTresses_VSFlexGrid5
            Me.m_GaussStresses6 = frm_GaussSTresses_VSFlexGrid6
            Me.m_Strains1 = frm_Strains_VSFlexGrid1
            Me.m_Strains2 = frm_Strains_VSFlexGrid2
            ' Nothing when every displacement was exactly zero, because Rilascio_Memoria cleared
            ' it. After a seismic or dynamic run its width follows the earthquake count instead of
            ' the stage count.
            Me.m_Displacements1 = frm_Displacements_VSFlexGrid1
            Me.m_Displacements2 = frm_Displacements_VSFlexGrid2
            Me.m_Displacements3 = frm_Displacements_VSFlexGrid3
            Me.m_Displacements4 = frm_Displacements_VSFlexGrid4
            Me.m_Displacements5 = frm_Displacements_VSFlexGrid5
            Me.m_Displacements6 = frm_Displacements_VSFlexGrid6
            Me.m_GroundWaterTable2 = frm_GroundWaterTable_VSFlexGrid2
            Me.m_NModes = nMODES
            Me.m_NonlinearReport1 = Frm_NonlinearRepot_VSFlexGrid1
            Me.m_TimeHistoryNodes = frm_TimeHistoryNodes_Grids_ind0
            Me.m_NumberOfEarthquakes = Number_OF_EARTHQUAKES
            Me.m_SeismicForces1 = frm_SeismicForces_VSFlexGrid1
            Me.m_ModalShapes1 = frm_ModalShapes_VSFlexGrid1
            Me.m_BoltSegments = G_BoltSegments
            Me.m_StageElementCSR = stageElementCSR

        End Sub

        ''' <summary>
        ''' This is the upper bound of the node array given to the Solver constructor, which is one
        ''' less than its length.
        ''' </summary>
        Public ReadOnly Property NrNoduri As Integer
            Get
                Return m_NrNoduri
            End Get
        End Property

        Public ReadOnly Property NoRegions As Integer
            Get
                Return Me.m_NoRegions
            End Get
        End Property

        ''' <summary>
        ''' Likewise the upper bound of the element array, not its length.
        ''' </summary>
        Public ReadOnly Property NrElemente As Integer
            Get
                Return Me.m_NrElemente
            End Get
        End Property

        Public ReadOnly Property ElementType As Short
            Get
                Return Me.m_ElementType
            End Get
        End Property

        ''' <summary>
        ''' Holds the AnalysisStrategy code. Compare it with TipoAnalisi to tell apart types that
        ''' share a code.
        ''' </summary>
        Public ReadOnly Property Analysis As Short
            Get
                Return Me.m_Analysis
            End Get
        End Property

        Public ReadOnly Property Stare As Short
            Get
                Return Me.m_Stare
            End Get
        End Property

        Public ReadOnly Property Frm_GaussSTresses_VSFlexGrid1 As Object(,)
            Get
                Return Me.m_GaussStresses1
            End Get
        End Property

        Public ReadOnly Property Frm_GaussSTresses_VSFlexGrid2 As Object(,)
            Get
                Return Me.m_GaussStresses2
            End Get
        End Property

        Public ReadOnly Property Frm_GaussSTresses_VSFlexGrid3 As Object(,)
            Get
                Return Me.m_GaussStresses3
            End Get
        End Property

        Public ReadOnly Property Frm_GaussSTresses_VSFlexGrid4 As Object(,)
            Get
                Return Me.m_GaussStresses4
            End Get
        End Property

        Public ReadOnly Property Frm_GaussSTresses_VSFlexGrid5 As Object(,)
            Get
                Return Me.m_GaussStresses5
            End Get
        End Property

        Public ReadOnly Property Frm_GaussSTresses_VSFlexGrid6 As Object(,)
            Get
                Return Me.m_GaussStresses6
            End Get
        End Property

        Public ReadOnly Property Frm_Strains_VSFlexGrid1 As Object(,)
            Get
                Return Me.m_Strains1
            End Get
        End Property

        Public ReadOnly Property Frm_Strains_VSFlexGrid2 As Object(,)
            Get
                Return Me.m_Strains2
            End Get
        End Property

        Public ReadOnly Property Frm_Displacements_VSFlexGrid1 As Double(,)
            Get
                Return Me.m_Displacements1
            End Get
        End Property

        Public ReadOnly Property Frm_Displacements_VSFlexGrid2 As Object(,)
            Get
                Return Me.m_Displacements2
            End Get
        End Property

        Public ReadOnly Property Frm_Displacements_VSFlexGrid3 As Object(,)
            Get
                Return Me.m_Displacements3
            End Get
        End Property

        Public ReadOnly Property Frm_Displacements_VSFlexGrid4 As Object(,)
            Get
                Return Me.m_Displacements4
            End Get
        End Property

        Public ReadOnly Property Frm_Displacements_VSFlexGrid5 As Object(,)
            Get
                Return Me.m_Displacements5
            End Get
        End Property

        Public ReadOnly Property Frm_Displacements_VSFlexGrid6 As Object(,)
            Get
                Return Me.m_Displacements6
            End Get
        End Property

        Public ReadOnly Property Frm_GroundWaterTable_VSFlexGrid2 As Object(,)
            Get
                Return Me.m_GroundWaterTable2
            End Get
        End Property

        Public ReadOnly Property NMODES As Short
            Get
                Return Me.m_NModes
            End Get
        End Property

        Public ReadOnly Property Frm_NonlinearRepot_VSFlexGrid1 As Object(,)
            Get
                Return Me.m_NonlinearReport1
            End Get
        End Property

        ''' <summary>
        ''' Nothing unless the run filled it, because Calcola clears it first and Rilascio_Memoria
        ''' never replaces it.
        ''' </summary>
        Public ReadOnly Property frm_TimeHistoryNodes_Grids_ind0 As List(Of Double(,))
            Get
                Return Me.m_TimeHistoryNodes
            End Get
        End Property

        ''' <summary>
        ''' Number_OF_EARTHQUAKES as stored by the constructor after CShort conversion.
        ''' </summary>
        Public ReadOnly Property Number_OF_EARTHQUAKES As Short
            Get
                Return Me.m_NumberOfEarthquakes
            End Get
        End Property

        ''' <summary>
        ''' A Double table, so Rilascio_Memoria cleared it when every value was zero. Outside
        ''' ModalAnalysis the constructor does not allocate it.
        ''' </summary>
        Public ReadOnly Property Frm_SeismicForces_VSFlexGrid1 As Double(,)
            Get
                Return Me.m_SeismicForces1
            End Get
        End Property

        Public ReadOnly Property Frm_ModalShapes_VSFlexGrid1 As Object(,)
            Get
                Return Me.m_ModalShapes1
            End Get
        End Property

        ''' <summary>
        ''' The single default entry set by the Solver constructor unless the run replaced the
        ''' array.
        ''' </summary>
        Public ReadOnly Property G_BoltSegments As Strutture.BoltSegments()
            Get
                Return Me.m_BoltSegments
            End Get
        End Property

        ''' <summary>
        ''' The VectorList built during this run, empty if nothing was added.
        ''' </summary>
        Public ReadOnly Property StageElementCSR As List(Of Double())
            Get
                Return Me.m_StageElementCSR
            End Get
        End Property

    End Class


    ''' <summary>
    ''' Calcola handles every value except 4 and 5. ModalAnalysis, the two seismic types and
    ''' DynamicAnalysis also change how the constructor sizes tables.
    ''' </summary>
    Public Enum TipiAnalisi As Integer
        LinearAnalysis = 1
        NonlinearAnalysis_BearingCapacity = 2
        NonlinearAnalysis_SlopeStability = 3
        ''' <summary>
        ''' Calcola has no Case for this value or the next one.
        ''' </summary>
        NOT_IMPLEMENTED_4 = 4
        NOT_IMPLEMENTED_5 = 5
        NonlinearAnalysis_StagedConstruction = 6
        ModalAnalysis = 7
        SeismicAnalysis_VariableDamping = 8
        SeismicAnalysis_ConstantDamping = 9
        DynamicAnalysis = 10
        ''' <summary>
        ''' The numeric suffix of this name and of SteadyStateAnalisys_4 equals the AnalysisStrategy
        ''' code Calcola sets for it, not the enum value.
        ''' </summary>
        SteadyStateAnalisys_7 = 11
        SteadyStateAnalisys_4 = 12
        SteadyStateAnalisys_OnlyGWT = 13
    End Enum


End Class
