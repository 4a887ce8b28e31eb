' Holds the loaded model and its results as shared module-level state. This includes typed arrays
' of node, element, material, boundary and load records, two-dimensional tables of stresses,
' strains and displacements, and several lists and counters. Any code in the program can read or
' replace these fields directly, so they act as one global model store. ResetData empties that
' store before a new model is loaded, and the cleared fields stay Nothing until a caller allocates
' them again.
Imports System.Collections.Generic
Imports DaltaBex.Strutture

Module ModelData
    ''' <summary>
    ''' Because this is a constant, ResetData never touches it, and it keeps the value 100 across
    ''' models.
    ''' </summary>
    Public Const DefaultLimit As Short = 100
    Public NodeTypes As Node_Type()
    Public ElementTypes As Element_Type()
    Public GeosyntheticElementTypes As Geosynthetic_Element_Type()
    Public BoltElementTypes As Bolt_Element_Type()
    Public StagedTypes As Staged_Type()
    Public MaterialTypes As Material_Type()
    Public HydraulicMaterialTypes As Hydraulic_Material_Type()
    Public StrengthMaterialTypes As Strength_Material_Type()
    Public NodeLinerTypes As NodeLiner_Type()
    Public LinerElementTypes As Liner_Element_Type()
    Public BeamMaterialTypes As BeamMaterial_Type()
    Public FixedNodes As FixedNodes_Type()
    Public FixedPotentials As FixedPotentials_Type()
    Public Springs As Springs_Type()
    Public PrescribedDisplacements As PrescribedDisplacements_Type()
    Public Loads As Loads_Type()
    Public StagedConstructionSeismic As Staged_Construction_Seismic()
    Public DistributedLoads As Distributed_Loads_Type()
    Public GravitationalLoads As DaltaBex.Strutture.GravitationalLoads()
    Public SinkLoads As SinkLoads_Type()
    Public NodeNums As NodeNum_Type()
    Public LocalElements As Local_Element_Type()
    Public GroundwaterTypes As GWT_Type()
    ''' <summary>
    ''' These tables are declared As Object, so each cell may hold a value of any type;
    ''' ObjectToDouble turns such a cell into a Double, giving 0.0 for Nothing.
    ''' </summary>
    Public TableY(,), GaussStresses1(,), GaussStresses2(,), GaussStresses3(,), GaussStresses4(,), GaussStresses5(,) As Object
    Public GaussStresses6(,), Strains1(,), Strains2(,) As Object
    ''' <summary>
    ''' Unlike the neighbouring tables, these are typed As Double, so their cells hold numbers that
    ''' default to 0 when allocated.
    ''' </summary>
    Public SeismicForces(,), Displacements1(,) As Double
    Public Displacements2(,), Displacements3(,), Displacements4(,), Displacements5(,), Displacements6(,), TableAO(,) As Object
    Public GroundWaterTable2(,), ModalShapes(,) As Object
    Public VectorList As List(Of Double())
    Public CountAs As Integer
    Public CountAt As Integer
    Public CountAu As Integer
    Public CountAv As Integer
    Public CountAw As Integer
    Public NonlinearReport(,) As Object
    ''' <summary>
    ''' ResetData sets these lists back to Nothing rather than emptying them, so a caller must
    ''' create a new List before adding to it.
    ''' </summary>
    Public TimeHistoryNodes As List(Of Double(,))
    Public TableList As List(Of Object(,))
    Public PrescribedAccelerations As PrescribedAccelerations_Type()
    Public AbsorbentBoundaries As AbsorbentBoundary_Type()
    Public DynamicLoads As Loads_Type()

    ''' <summary>
    ''' Sets the model arrays, tables and lists to Nothing and the five counters to zero. Reading
    ''' any of those arrays afterwards, for example with GetLength, throws until it is allocated
    ''' again.
    ''' </summary>
    Friend Sub ResetData()
        NodeTypes = Nothing
        ElementTypes = Nothing
        GeosyntheticElementTypes = Nothing
        BoltElementTypes = Nothing
        StagedTypes = Nothing
        MaterialTypes = Nothing
        HydraulicMaterialTypes = Nothing
        StrengthMaterialTypes = Nothing
        NodeLinerTypes = Nothing
        LinerElementTypes = Nothing
        BeamMaterialTypes = Nothing
        FixedNodes = Nothing
        FixedPotentials = Nothing
        Springs = Nothing
        PrescribedDisplacements = Nothing
        Loads = Nothing
        StagedConstructionSeismic = Nothing
        DistributedLoads = Nothing
        GravitationalLoads = Nothing
        SinkLoads = Nothing
        NodeNums = Nothing
        LocalElements = Nothing
        GroundwaterTypes = Nothing
        TableY = Nothing
        GaussStresses1 = Nothing
        GaussStresses2 = Nothing
        GaussStresses3 = Nothing
        GaussStresses4 = Nothing
        GaussStresses5 = Nothing
        GaussStresses6 = Nothing
        Strains1 = Nothing
        Strains2 = Nothing
        SeismicForces = Nothing
        Displacements1 = Nothing
        Displacements2 = Nothing
        Displacements3 = Nothing
        Displacements4 = Nothing
        Displacements5 = Nothing
        Displacements6 = Nothing
        TableAO = Nothing
        GroundWaterTable2 = Nothing
        ModalShapes = Nothing
        CountAs = 0
        CountAt = 0
        CountAu = 0
        CountAv = 0
        CountAw = 0
        NonlinearReport = Nothing
        TimeHistoryNodes = Nothing
        TableList = Nothing
        PrescribedAccelerations = Nothing
        AbsorbentBoundaries = Nothing
        DynamicLoads = Nothing
    End Sub
End Module
