Imports System.Threading
Imports DaltaBex
Imports DaltaBex.Strutture
Imports ExtraData

''' <summary>
''' The static analyses of Solver.Calcola other than the linear one, each on a small SolverModello built as
''' Module_Calcolo.CreaSolver builds it and checked against a hand value. The nonlinear ones run with both stiffness
''' updates the analysis window offers (selfWeight 1: tangent, AnalysisRunner/NonlinearSolver; 2: ElementMath), the
''' two solver paths.
''' </summary>
Public Class SolverStaticTests
    Private Shared Function Esegui(m As SolverModello, tipo As Solver.TipiAnalisi) As Solver.RisultatiAnalisi
        Dim s = m.Crea(tipo)
        s.Calcola(CancellationToken.None)
        Return s.GeneraRisultati()
    End Function

    ''' <summary>Last load factor of the nonlinear report (column 0) reached in fewer than maxIter iterations (column 1).</summary>
    Private Shared Function UltimoConvergente(t As Object(,), maxIter As Integer) As Double
        Dim ultimo = 0.0
        For r = 1 To t.GetLength(0) - 1
            If t(r, 0) Is Nothing OrElse CInt(t(r, 1)) >= maxIter Then Exit For
            ultimo = CDbl(t(r, 0))
        Next
        Return ultimo
    End Function

    ''' <summary>
    ''' Half of a strip footing (half-width 1) on weightless undrained clay, loaded up to twice Prandtl's collapse
    ''' pressure q = (2 + pi) cu. The settlement (the report's largest displacement) grows linearly up to the first
    ''' yield, at pi cu (0.61 q), then faster, the step up to q over three times the first;
    ''' the last converged load lies within 30% above q.
    ''' </summary>
    <Fact>
    Public Sub CapacitaPortanteFondazioneNastriforme()
        Const Cu As Double = 10
        Dim q = (2 + Math.PI) * Cu
        For Each rigidezza In {1S, 2S}
            Dim m As New SolverModello(4, 4, 4, 4, 1, True) With {.MaxNumberOfLoadSteps = 20, .selfWeight = rigidezza}
            m.Materiale(10000, 0.3, 0, StringTable.a(24237), c:=Cu)
            ' Consistent nodal forces of the 6-node edge under the footing: 1/6, 2/3, 1/6.
            m.Carico(m.Nodo(0, 4), 0, -q / 6)
            m.Carico(m.Nodo(0, 4) + 1, 0, -q * 2 / 3)
            m.Carico(m.Nodo(1, 4), 0, -q / 6)
            Dim t = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_BearingCapacity).Frm_NonlinearRepot_VSFlexGrid1
            Dim u1 = CDbl(t(1, 2))
            Assert.Equal(0.1, CDbl(t(1, 0)), 6)
            Assert.Equal(5, CDbl(t(5, 2)) / u1, 1)
            Assert.True(CDbl(t(10, 2)) - CDbl(t(9, 2)) > 3 * u1)
            Dim collasso = UltimoConvergente(t, m.MaxNumberOfIterationsStep)
            Assert.InRange(collasso, 0.9, 1.3)
        Next
    End Sub

    ''' <summary>
    ''' A vertical cut 3 m high in clay (c 24 kPa, phi 0, gamma 20): Taylor's stability number 3.83 gives
    ''' FS = 3.83 c / (gamma H) = 1.53. The strength reduction, from 1 in steps of 0.1, must stop within 25% of it.
    ''' </summary>
    <Fact>
    Public Sub FattoreDiSicurezzaScavoVerticale()
        Const C As Double = 24, Gamma As Double = 20, Hc As Double = 3
        For Each rigidezza In {1S, 2S}
            Dim m As New SolverModello(8, 4, 6, Hc, 1, True) With {.If_SafetyFactor_SetPhi = True, .initialSafetyFactor = 1, .MaxNumberOfLoadSteps = 20, .selfWeight = rigidezza}
            m.Materiale(10000, 0.3, Gamma, StringTable.a(24237), c:=C)
            For i = 1 To UBound(m.Nodi)
                If m.Nodi(i).x = m.B And m.Nodi(i).Y > 0 Then m.Vincoli(i).DX = ""
            Next
            Dim t = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability).Frm_NonlinearRepot_VSFlexGrid1
            Assert.InRange(UltimoConvergente(t, m.MaxNumberOfIterationsStep) / (3.83 * C / (Gamma * Hc)), 0.75, 1.25)
        Next
    End Sub
    ''' <summary>
    ''' A six-node column 1 x 4 m, sides on rollers, under its own weight with the window's default failure criterion
    ''' (EquivalentElastic, which adds no internal force): the top settles gamma H^2 / (2 M), M = E (1 - nu) / ((1 + nu)
    ''' (1 - 2 nu)) the oedometric modulus, which six-node triangles give exactly, with each stiffness update; so does the
    ''' strength reduction's tangent update (NonlinearSolver) on a Mohr-Coulomb column too strong to yield.
    ''' </summary>
    <Fact>
    Public Sub ColonnaSeiNodiSottoPesoProprio()
        Const E As Double = 10000, Nu As Double = 0.3, Gamma As Double = 20, H As Double = 4
        Dim cedimento = -Gamma * H ^ 2 / (2 * E * (1 - Nu) / ((1 + Nu) * (1 - 2 * Nu))) * 100
        For Each rigidezza In {1S, 2S}
            Dim m As New SolverModello(1, 4, 1, H, 1, True) With {.selfWeight = rigidezza}
            m.Materiale(E, Nu, Gamma, ClassDefaultValues.sf(61195))
            Dim r = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction)
            Assert.Equal(cedimento, r.Frm_Displacements_VSFlexGrid1(m.Nodo(0, 4) + 1, 2), 4)
            ' The report's last row gives the largest displacement, the top's.
            Assert.Equal(-cedimento, CDbl(r.Frm_NonlinearRepot_VSFlexGrid1(r.Frm_NonlinearRepot_VSFlexGrid1.GetLength(0) - 1, 2)), 4)
        Next
        Dim fs As New SolverModello(1, 4, 1, H, 1, True) With {.If_SafetyFactor_SetPhi = True, .initialSafetyFactor = 1, .MaxNumberOfLoadSteps = 3}
        fs.Materiale(E, Nu, Gamma, StringTable.a(24237), c:=100, phi:=30)
        Dim rfs = Esegui(fs, Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability)
        Assert.Equal(cedimento, rfs.Frm_Displacements_VSFlexGrid1(fs.Nodo(0, 4) + 1, 2), 4)
        Assert.Equal(-cedimento, CDbl(rfs.Frm_NonlinearRepot_VSFlexGrid1(rfs.Frm_NonlinearRepot_VSFlexGrid1.GetLength(0) - 1, 2)), 4)
    End Sub

    ''' <summary>
    ''' The viscoplastic update (selfWeight 2) on the same column keeps strains in the strain table: at the first point of
    ''' the first element (row 2, columns as in the stress table) eps_y = sigma_y / M, eps_x nil.
    ''' </summary>
    <Fact>
    Public Sub DeformazioniViscoplastiche()
        Dim m As New SolverModello(1, 4, 1, 4, 1, True) With {.selfWeight = 2}
        m.Materiale(10000, 0.3, 20, ClassDefaultValues.sf(61195))
        Dim r = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction)
        Assert.Equal(CDbl(r.Frm_GaussSTresses_VSFlexGrid1(2, 2)) / (10000 * 0.7 / (1.3 * 0.4)), CDbl(r.Frm_Strains_VSFlexGrid1(2, 2)), 9)
        Assert.Equal(0, CDbl(r.Frm_Strains_VSFlexGrid1(2, 1)), 9)
    End Sub

    ''' <summary>
    ''' A 4 x 2 m block in two layers; in stage 2 the upper right quarter (region 2) is taken out, a load goes on the
    ''' top left corner and a nail (yielding), a geosynthetic and a liner enter, each stage in one load step and in the
    ''' window's ten. Stage 1 is
    ''' geostatic (sigma_y = -gamma depth, as a layer mean); the excavated elements carry no stress in stage 2; the nail
    ''' is cut into one segment per host triangle, together as long as the nail, none over its yield force; the geosynthetic, absent in stage 1,
    ''' carries N = EA (u2 - u1) / L from its end nodes' horizontal displacements in stage 2 (cm in the tables).
    ''' </summary>
    <Fact>
    Public Sub FasiCostruttiveConScavoChiodoGeosinteticoRivestimento()
        Const Gamma As Double = 20, EA As Double = 200000, Fy As Double = 10
        For Each caso As (rigidezza As Short, passi As Integer) In {(1S, 1), (2S, 1), (1S, 10), (2S, 10)}
            Dim m As New SolverModello(4, 2, 4, 2, 2) With {.selfWeight = caso.rigidezza, .StrainIncrement = caso.passi}
            m.Materiale(10000, 0.3, Gamma, StringTable.a(24237), c:=50, phi:=30)
            m.Regioni = 2
            For e = 13 To 16
                m.Elementi(e).RegionType = 2
            Next
            m.Fasi(2).Region(2) = StringTable.a(34092)
            m.Gravita(2).Region(1) = StringTable.a(61401)
            m.Gravita(2).Region(2) = StringTable.a(61401)
            m.Carico(m.Nodo(0, 2), 0, -50, 2)
            m.MaterialiBeam = {Nothing, New BeamMaterial_Type With {.Number = 1, .YoungModulus = EA * 1000, .area = 0.001, .InertialMoment = 0.000001, .ShearModulus = 80000000.0, .ShearArea = 0.001, .YieldStrength = Fy}}
            Dim chiodo As New Bolt_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 2, .ModelType = StringTable.a(37983), .Behaviour = StringTable.a(38346)}
            chiodo.Initialize()
            chiodo.x(1) = 0.25 : chiodo.Y(1) = 0.5 : chiodo.x(2) = 3.75 : chiodo.Y(2) = 0.5
            m.Chiodi = {Nothing, chiodo}
            Dim geo As New Geosynthetic_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 2, .Behaviour = StringTable.a(32951)}
            geo.Initialize() : geo.Nodes(1) = m.Nodo(0, 1) : geo.Nodes(2) = m.Nodo(1, 1)
            m.Geosintetici = {Nothing, geo}
            m.NodiLiner = {Nothing, New NodeLiner_Type With {.LocalNode = 1, .GlobalNode = m.Nodo(2, 1), .x = 2, .Y = 1}, New NodeLiner_Type With {.LocalNode = 2, .GlobalNode = m.Nodo(2, 2), .x = 2, .Y = 2}}
            Dim liner As New Liner_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 2, .ElementType = StringTable.a(34136)}
            liner.Initialize() : liner.Nodes(1) = m.Nodo(2, 1) : liner.Nodes(2) = m.Nodo(2, 2) : liner.LNodes(1) = 1 : liner.LNodes(2) = 2
            m.ElementiLiner = {Nothing, liner}
            Dim r = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction)

            ' Stress rows are element + 1, eight columns a stage: sigma_x, sigma_y, ...
            Dim sg = r.Frm_GaussSTresses_VSFlexGrid1
            For strato = 0 To 1
                Dim media = Enumerable.Range(8 * strato + 1, 8).Average(Function(e) CDbl(sg(e + 1, 2)))
                Assert.Equal(-Gamma * (1.5 - strato), media, 0)
            Next
            For e = 1 To 16
                Assert.Equal(e > 12, sg(e + 1, 10) Is Nothing)
            Next
            Dim segmenti = r.G_BoltSegments.Skip(1).ToArray()
            Assert.Equal(8, segmenti.Length)
            Assert.Equal(3.5, segmenti.Sum(Function(s) s.lung), 9)
            For Each s In segmenti
                Dim nodi = m.Elementi(s.PlaneElem).Nodes.Skip(1).Take(3).Select(Function(n) m.Nodi(n)).ToArray()
                Assert.Equal(0.5, s.Y1, 9)
                Assert.InRange((s.X1 + s.x2) / 2, nodi.Min(Function(n) n.x), nodi.Max(Function(n) n.x))
                Assert.Equal(2, s.Stage)
            Next
            ' Force rows are segment + 1, six columns a stage; a yielded segment shows asterisks.
            For w = 2 To segmenti.Length + 1
                Dim n = r.Frm_GaussSTresses_VSFlexGrid3(w, 7)
                Assert.True(CStr(n) = "******" OrElse Math.Abs(CDbl(n)) <= Fy)
            Next
            Assert.Null(r.Frm_GaussSTresses_VSFlexGrid3(2, 1))
            Assert.NotNull(r.Frm_GaussSTresses_VSFlexGrid3(3, 7))
            Assert.Null(r.Frm_GaussSTresses_VSFlexGrid4(2, 1))
            Assert.NotNull(r.Frm_GaussSTresses_VSFlexGrid4(2, 7))
            Assert.Null(r.Frm_GaussSTresses_VSFlexGrid5(2, 1))
            ' Displacement rows are node + 1, two columns a stage.
            Dim u = r.Frm_Displacements_VSFlexGrid1
            Dim du = Function(n As Integer) (u(n + 1, 3) - u(n + 1, 1)) / 100
            Assert.Equal(EA * (du(geo.Nodes(2)) - du(geo.Nodes(1))), CDbl(r.Frm_GaussSTresses_VSFlexGrid5(2, 3)), 6)
        Next
    End Sub

    ''' <summary>
    ''' The staged analyses that share out a distributed load or keep the nail tables a stage at a time: the linear one (as its
    ''' window sets it) and the nonlinear one with both stiffness updates.
    ''' </summary>
    Private Shared ReadOnly Analisi As (tipo As Solver.TipiAnalisi, rigidezza As Short)() = {
        (Solver.TipiAnalisi.LinearAnalysis, 1S), (Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction, 1S), (Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction, 2S)}

    Private Shared Function Blocco(caso As (tipo As Solver.TipiAnalisi, rigidezza As Short), nx As Integer, ny As Integer, nFasi As Integer, gamma As Double) As SolverModello
        Dim m As New SolverModello(nx, ny, nx, ny, nFasi) With {.selfWeight = caso.rigidezza}
        If caso.tipo = Solver.TipiAnalisi.LinearAnalysis Then
            m.initialGeostaticStress = 1 : m.solutionMode = 2 : m.structuralAnalysisMode = 2 : m.GMultipleModalAcceleration = 1 : m.tipoRisultatiInterfaccia = 1 : m.GTipoAcquaDelTerreno = 0
        End If
        m.Materiale(1000, 0.3, gamma, If(caso.tipo = Solver.TipiAnalisi.LinearAnalysis, "Elastic", ClassDefaultValues.sf(61195)))
        Return m
    End Function

    ''' <summary>
    ''' A load growing from 0 to 60 kPa along the 1 m top edge of a weightless cell moves the top as the consistent nodal
    ''' forces L (2 q1 + q2) / 6 = 10 and L (q1 + 2 q2) / 6 = 20 kN do.
    ''' </summary>
    <Fact>
    Public Sub CaricoDistribuitoTrapezoidale()
        For Each caso In Analisi
            Dim m = Blocco(caso, 1, 1, 1, 0)
            m.Distribuiti = {Nothing, New Distributed_Loads_Type With {.Name = 2, .NODE1 = m.Nodo(0, 1), .NODE2 = m.Nodo(1, 1), .q1 = 0, .q2 = 60, .StageStart = 1, .StageEnd = 1}}
            Dim nodali = Blocco(caso, 1, 1, 1, 0)
            nodali.Carico(m.Nodo(0, 1), 0, -10)
            nodali.Carico(m.Nodo(1, 1), 0, -20)
            Dim u = Esegui(m, caso.tipo).Frm_Displacements_VSFlexGrid1, atteso = Esegui(nodali, caso.tipo).Frm_Displacements_VSFlexGrid1
            For Each n In {m.Nodo(0, 1), m.Nodo(1, 1)}
                Assert.Equal(CDbl(atteso(n + 1, 2)), CDbl(u(n + 1, 2)), 6)
            Next
        Next
    End Sub

    ''' <summary>A nail set in stage 1 keeps its stage 1 forces (columns 1 to 6) after stage 2 has run.</summary>
    <Fact>
    Public Sub ChiodoDellaPrimaFase()
        For Each caso In Analisi
            Dim m = Blocco(caso, 4, 2, 2, 20)
            m.MaterialiBeam = {Nothing, New BeamMaterial_Type With {.Number = 1, .YoungModulus = 200000000.0, .area = 0.001, .InertialMoment = 0.000001, .ShearModulus = 80000000.0, .ShearArea = 0.001, .YieldStrength = 1000000.0}}
            Dim chiodo As New Bolt_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 1, .ModelType = StringTable.a(37983), .Behaviour = StringTable.a(38346)}
            chiodo.Initialize()
            chiodo.x(1) = 0.25 : chiodo.Y(1) = 0.5 : chiodo.x(2) = 3.75 : chiodo.Y(2) = 0.5
            m.Chiodi = {Nothing, chiodo}
            Dim forze = Esegui(m, caso.tipo).Frm_GaussSTresses_VSFlexGrid3
            Assert.NotNull(forze(2, 1))
            Assert.NotNull(forze(2, 7))
            ' The strength reduction started at stage 2 runs with the nail.
            If caso.rigidezza = 1 AndAlso caso.tipo <> Solver.TipiAnalisi.LinearAnalysis Then
                m.initialStageStart = 2 : m.If_SafetyFactor_SetPhi = True : m.initialSafetyFactor = 1 : m.MaxNumberOfLoadSteps = 2
                Assert.NotNull(Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability).Frm_NonlinearRepot_VSFlexGrid1(1, 2))
            End If
        Next
    End Sub

    ''' <summary>With the viscoplastic update a yielding geosynthetic moves the block alike whichever of its ends is given first.</summary>
    <Fact>
    Public Sub GeosinteticoSnervatoInEntrambiIVersi()
        Dim u(1)(,) As Double
        For verso = 0 To 1
            Dim m = Blocco(Analisi(2), 4, 2, 1, 20)
            m.MaterialiBeam = {Nothing, New BeamMaterial_Type With {.Number = 1, .YoungModulus = 200000000.0, .area = 0.001, .InertialMoment = 0.000001, .ShearModulus = 80000000.0, .ShearArea = 0.001, .YieldStrength = 0.001}}
            Dim geo As New Geosynthetic_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 1, .Behaviour = StringTable.a(38346)}
            geo.Initialize() : geo.Nodes(1 + verso) = m.Nodo(0, 1) : geo.Nodes(2 - verso) = m.Nodo(2, 1)
            m.Geosintetici = {Nothing, geo}
            u(verso) = Esegui(m, Analisi(2).tipo).Frm_Displacements_VSFlexGrid1
        Next
        For n = 1 To 15
            Assert.Equal(u(0)(n + 1, 1), u(1)(n + 1, 1), 6)
        Next
    End Sub

    ''' <summary>
    ''' A spring on the loaded top node holds it alike with the full and the modified Newton-Raphson update (TangentStiffness
    ''' 1 and 0), in the staged analysis and in the strength reduction.
    ''' </summary>
    <Fact>
    Public Sub MollaConNewtonRaphsonModificato()
        For Each tipo In {Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction, Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability}
            Dim u(1) As Double
            For Each k In {0S, 1S}
                Dim m As New SolverModello(2, 2, 2, 2) With {.TangentStiffness = k, .If_SafetyFactor_SetPhi = True, .initialSafetyFactor = 1, .MaxNumberOfLoadSteps = 2}
                m.Materiale(1000, 0.3, 20, StringTable.a(24237), c:=100, phi:=30)
                m.Carico(m.Nodo(1, 2), 10, -10)
                m.Molle = {Nothing, New Springs_Type With {.Name = m.Nodo(1, 2), .x = 1000, .Y = 1000, .StageStart = 1, .StageEnd = 1}}
                u(k) = Esegui(m, tipo).Frm_Displacements_VSFlexGrid1(m.Nodo(1, 2) + 1, 2)
            Next
            Assert.Equal(u(1), u(0), 4)
        Next
    End Sub

    ''' <summary>Water table flat at y = 3 over a 4 m deep block: u = -gamma_w (3 - y) below it, nothing above.</summary>
    <Fact>
    Public Sub FaldaPiana()
        Dim m As New SolverModello(4, 4, 8, 4) With {.singleTimeAnalysis = True, .GWT = True, .peso_unit_Acqua = 10, .penalValoreBC = 1.0E+20, .SaveNthIteration = 30}
        m.Materiale(10000, 0.3, 20, "Elastic", k:=0.001)
        m.Falda = {Nothing, New GWT_Type With {.Name = 1, .x = 0, .Y = 3, .StageStart = 1, .StageEnd = 1}, New GWT_Type With {.Name = 2, .x = 8, .Y = 3, .StageStart = 1, .StageEnd = 1}}
        Dim p = Esegui(m, Solver.TipiAnalisi.SteadyStateAnalisys_OnlyGWT).Frm_GroundWaterTable_VSFlexGrid2
        For i = 1 To UBound(m.Nodi)
            Assert.Equal(i, CInt(p(i + 1, 0)))
            Assert.Equal(-10 * Math.Max(0, 3 - m.Nodi(i).Y), CDbl(p(i + 1, 1)), 9)
        Next
    End Sub

    ''' <summary>
    ''' Confined flow through an 8 m long, 4 m high block (k = 0.001 m/s), head 4 m upstream and 2 m downstream:
    ''' Darcy gives q = k i A = 0.001 x 2/8 x 4 = 0.001 m3/s per metre, heads linear in x.
    ''' </summary>
    <Fact>
    Public Sub FiltrazioneConfinata()
        ' The seepage window passes the steady flag only for its other choices (Module_Calcolo.CreaSolver); the
        ' flow assembly needs it (one head per node).
        Dim m As New SolverModello(4, 2, 8, 4) With {.singleTimeAnalysis = True, .peso_unit_Acqua = 10, .penalValoreBC = 1.0E+20, .SaveNthIteration = 30}
        m.Materiale(10000, 0.3, 20, "Elastic", k:=0.001)
        For j = 0 To 2
            m.Potenziale(m.Nodo(0, j), 4)
            m.Potenziale(m.Nodo(4, j), 2)
        Next
        Dim t = Esegui(m, Solver.TipiAnalisi.SteadyStateAnalisys_4).Frm_Displacements_VSFlexGrid2
        For i = 1 To UBound(m.Nodi)
            Assert.Equal(4 - m.Nodi(i).x / 4, CDbl(t(i + 1, 1)), 9)
        Next
        Assert.Equal(0.001, CDbl(t(UBound(m.Nodi) + 2, 2)), 9)
        Assert.Equal(-0.001, CDbl(t(UBound(m.Nodi) + 3, 2)), 9)
    End Sub

    ''' <summary>
    ''' The same block with a free surface: water 4 m upstream, 2 m downstream, seepage face above. Dupuit's
    ''' q = k (h1^2 - h2^2) / (2 L) = 0.00075 m3/s per metre; the coarse mesh must come within 20%.
    ''' </summary>
    <Fact>
    Public Sub FiltrazioneASuperficieLibera()
        Dim m As New SolverModello(8, 4, 8, 4) With {.singleTimeAnalysis = True, .GSafetyFactor = 1, .peso_unit_Acqua = 10, .penalValoreBC = 1.0E+20, .SaveNthIteration = 30}
        m.Materiale(10000, 0.3, 20, "Elastic", k:=0.001)
        For j = 0 To 4
            m.Potenziale(m.Nodo(0, j), 4)
            Dim y = m.Nodi(m.Nodo(8, j)).Y
            m.Potenziale(m.Nodo(8, j), Math.Max(y, 2), If(y > 2, 2S, 1S))
        Next
        Dim t = Esegui(m, Solver.TipiAnalisi.SteadyStateAnalisys_7).Frm_Displacements_VSFlexGrid2
        Assert.InRange(CDbl(t(UBound(m.Nodi) + 2, 2)) / (0.001 * (16 - 4) / 16), 0.8, 1.2)
    End Sub
End Class
