' Declares the plain value types that hold a model's input: node coordinates, elements with up to
' nine node slots, property sets for solid, hydraulic, strength and beam materials, point and
' distributed loads, boundary and fixity records, and bolt, liner and geosynthetic members. Many
' records carry a StageStart and StageEnd pair alongside a numeric Name. Structures with array
' fields must have Initialize called before those arrays are indexed, because an array field
' starts as Nothing. Option Strict On forces explicit conversions, so assigning an Integer to a
' Short field such as StageStart needs CShort.
Option Strict On

''' <summary>
''' Types declared in a module can be used by name wherever DaltaBex is imported, without the module
''' name.
''' </summary>
Public Module Strutture

#Region "INPUT DATA STRUCTURES"
    Public Structure Node_Type
        Dim x As Double
        Dim Y As Double
        Dim Name As Integer
    End Structure

    Public Structure Element_Type
        ''' <summary>
        ''' VBFixedArray(8) declares an upper bound of 8, giving indices 0 through 8, nine slots,
        ''' but the attribute does not allocate anything; only Initialize creates the array.
        ''' </summary>
        <VBFixedArray(8)> Dim Nodes() As Integer
        Dim MaterialType As Short
        Dim RegionType As Short
        Dim Name As Integer
        Dim RegionColor As Integer
        ''' <summary>
        ''' Replaces Nodes with a new nine-slot array of zeros, so calling it on a filled element
        ''' discards its node numbers. A copy of the structure made earlier still points to the old
        ''' array, since copying a structure copies the array reference, not the elements.
        ''' </summary>
        Public Sub Initialize()
            ReDim Nodes(8)
        End Sub
    End Structure

    Public Structure Material_Type
        Dim YoungModulus As Double
        Dim PoissonRatio As Double
        Dim Thickness As Double
        Dim Density As Double
        Dim K0 As Double
        Dim RayleighMass As Double
        Dim RayleighStiffness As Double
        Dim GMax As Double
        Dim G0 As Double
        Dim DampingRatio As Double
        Dim ShearVelocity As Double
        Dim CompressionVelocity As Double
        Dim DynamicProperties As String
        Dim Number As Short
        Dim Name As String
        Dim color As Integer
    End Structure
    Public Structure Hydraulic_Material_Type
        Dim Permeability_X As Double
        Dim Permeability_Y As Double
        Dim Number As Short
        Dim Name As String
        Dim color As Integer
    End Structure

    Public Structure Strength_Material_Type
        Dim UndrainedCohesion As Double
        Dim Cohesion As Double
        Dim FrictionAngle As Double
        Dim DilatationAngle As Double
        Dim Number As Short
        Dim Name As String
        Dim color As Integer
        Dim FailureCriteria As String
    End Structure

    Public Structure BeamMaterial_Type
        Dim YoungModulus As Double
        Dim area As Double
        Dim InertialMoment As Double
        Dim Density As Double
        Dim ShearModulus As Double
        Dim ShearArea As Double
        Dim Number As Short
        Dim Name As String
        Dim color As Integer
        Dim YieldStrength As Double
        Dim AlfaR As Double
        Dim BetaR As Double
    End Structure

#Region "INERTS"
    Public Structure PrescribedDisplacements_Type
        ''' <summary>
        ''' Unlike the Double fields of Loads_Type, these coordinates are Strings, so under Option
        ''' Strict they need an explicit conversion before any arithmetic.
        ''' </summary>
        Dim x As String
        Dim Y As String
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
    End Structure
    Public Structure PrescribedAccelerations_Type
        Dim x As String
        Dim Y As String
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
        Dim TributaryLength As Double
    End Structure
    Public Structure Staged_Construction_Seismic
        Dim Name As Short
        Dim Action As String
    End Structure

    ''' <summary>
    ''' Each member has an explicit value, so reordering the members does not change their integers,
    ''' and a newly declared ESpectrumType variable holds 0, which is Eurocode8.
    ''' </summary>
    Public Enum ESpectrumType As Integer
        Eurocode8 = 0
        ECustom = 1
        ENTC = 2
    End Enum
#End Region

#Region "LOADS"
    Public Structure Loads_Type
        Dim x As Double
        Dim Y As Double
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
    End Structure

    Public Structure Distributed_Loads_Type
        Dim q1 As Double
        Dim q2 As Double
        Dim NODE1 As Integer
        Dim NODE2 As Integer
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
    End Structure

    Public Structure GravitationalLoads
        Dim Name As Short
        ''' <summary>
        ''' After Initialize, Region has indices 0 through 100, 101 slots, and every slot is Nothing
        ''' until assigned, because ReDim fills a String array with Nothing.
        ''' </summary>
        <VBFixedArray(100)> Dim Region() As String
        Public Sub Initialize()
            ReDim Region(100)
        End Sub
    End Structure

    Public Structure Staged_Type
        Dim Name As Short
        ''' <summary>
        ''' Same layout as GravitationalLoads: a Short Name plus a 101-slot Region array that exists
        ''' only once Initialize has run.
        ''' </summary>
        <VBFixedArray(100)> Dim Region() As String
        Public Sub Initialize()
            ReDim Region(100)
        End Sub
    End Structure

    ''' <summary>
    ''' Has no array fields, so it is usable straight after declaration, with its coordinates at 0.
    ''' </summary>
    Public Structure ExcavatedLoads
        Dim Name As Integer
        Dim XCoordinate As Double
        Dim YCoordinate As Double
    End Structure
#End Region

#Region "BOUNDARY"
    Public Structure Springs_Type
        Dim x As Double
        Dim Y As Double
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
    End Structure


    Public Structure SinkLoads_Type
        Dim Val_Renamed As Double
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
    End Structure

    Public Structure GWT_Type
        Dim x As Double
        Dim Y As Double
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
    End Structure

    Public Structure FixedPotentials_Type
        Dim Val_Renamed As Double
        Dim Name As Integer
        Dim StageStart As Short
        Dim StageEnd As Short
        Dim Tip As Short
    End Structure

    Public Structure AbsorbentBoundary_Type
        Dim x As String
        Dim Y As String
        Dim Name As Integer
        Dim TributaryLength As Double
        Dim StageStart As Short
        Dim StageEnd As Short
        Dim Dirrection As String
    End Structure

#End Region

    ''' <summary>
    ''' DX and DY are Strings rather than Booleans or Doubles, so any test on them compares text.
    ''' </summary>
    Public Structure FixedNodes_Type
        Dim Name As Integer
        Dim DX As String
        Dim DY As String
        Dim StageStart As Short
        Dim StageEnd As Short
    End Structure

    ''' <summary>
    ''' Holds no arrays, so unlike Bolt_Element_Type it needs no Initialize call; Yielded starts as
    ''' False and Behaviour as Nothing.
    ''' </summary>
    Public Structure BoltSegments
        Dim PlaneElem As Integer
        Dim lung As Double
        Dim Beta As Double
        Dim YoungModulus As Double
        Dim area As Double
        Dim ShearArea As Double
        Dim ShearModulus As Double
        Dim InertialMoment As Double
        Dim X1 As Double
        Dim Y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        Dim Stage As Short
        Dim MaterialType As Short
        Dim Behaviour As String
        Dim Yielded As Boolean
    End Structure

    Public Structure NodeNum_Type
        Dim LocalName As Integer
        Dim GlobalName As Integer
    End Structure

    Public Structure NodeLiner_Type
        Dim LocalNode As Integer
        Dim GlobalNode As Integer
        Dim x As Double
        Dim Y As Double
    End Structure
    Public Structure Geosynthetic_Element_Type
        ''' <summary>
        ''' Initialize gives Nodes indices 0 through 2, three slots.
        ''' </summary>
        <VBFixedArray(2)> Dim Nodes() As Integer
        Dim MaterialType As Short
        Dim Name As Integer
        Dim Stage As Short
        Dim Behaviour As String
        Dim Yielded As Boolean
        Public Sub Initialize()
            ReDim Nodes(2)
        End Sub
    End Structure


    Public Structure Bolt_Element_Type
        <VBFixedArray(2)> Dim PlaneElement() As Integer
        Dim MaterialType As Short
        Dim Name As Integer
        Dim ModelType As String
        <VBFixedArray(2)> Dim x() As Double
        <VBFixedArray(2)> Dim Y() As Double
        Dim Stage As Short
        Dim Behaviour As String
        Dim Yielded As Boolean
        ''' <summary>
        ''' Allocates all three arrays together, each with indices 0 through 2; indexing
        ''' PlaneElement, x or Y before this call throws a NullReferenceException because the fields
        ''' are still Nothing.
        ''' </summary>
        Public Sub Initialize()
            ReDim PlaneElement(2)
            ReDim x(2)
            ReDim Y(2)
        End Sub
    End Structure

    ''' <summary>
    ''' LNodes and Nodes are sized identically by Initialize, so a matching index can be used across
    ''' both arrays.
    ''' </summary>
    Public Structure Liner_Element_Type
        <VBFixedArray(2)> Dim LNodes() As Integer
        <VBFixedArray(2)> Dim Nodes() As Integer
        Dim MaterialType As Short
        Dim Name As Integer
        Dim ElementType As String
        Dim Stage As Short
        Public Sub Initialize()

            ReDim LNodes(2)
            ReDim Nodes(2)
        End Sub
    End Structure

    Public Structure Local_Element_Type
        <VBFixedArray(8)> Dim Nodes() As Integer
        Dim Name As Integer
        Dim GlobalName As Integer
        ''' <summary>
        ''' Gives Nodes the same nine slots, indices 0 through 8, as Element_Type, so node lists can
        ''' be copied between the two types index by index.
        ''' </summary>
        Public Sub Initialize()
            ReDim Nodes(8)
        End Sub
    End Structure

#End Region

End Module
