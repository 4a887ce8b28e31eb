Imports System.Threading
Imports DaltaBex

Public Class SolverStaticTests
    Private Shared Function Esegui(m As SolverModello, tipo As Solver.TipiAnalisi) As Solver.RisultatiAnalisi
        Dim s = m.Crea(tipo)
        s.Calcola(CancellationToken.None)
        Return s.GeneraRisultati()
    End Function

    Private Shared Sub Stampa(t As Object(,))
        If t Is Nothing Then Console.WriteLine("Nothing") : Return
        For r = 0 To t.GetLength(0) - 1
            Dim l = ""
            For c = 0 To t.GetLength(1) - 1
                l &= If(t(r, c) Is Nothing, ".", t(r, c).ToString) & " | "
            Next
            Console.WriteLine(l)
        Next
    End Sub

    <Fact>
    Public Sub CapacitaPortante()
        Const Cu As Double = 10
        For Each sw In {1S, 2S}
        Dim m As New SolverModello(4, 4, 4, 4, 1, True) With {.MaxNumberOfLoadSteps = 20, .selfWeight = sw}
        m.Materiale(10000, 0.3, 0, StringTable.a(24237), c:=Cu)
        Dim q = (2 + Math.PI) * Cu
        m.Carico(m.Nodo(0, 4), 0, -q / 6)
        m.Carico(m.Nodo(0, 4) + 1, 0, -q * 2 / 3)
        m.Carico(m.Nodo(1, 4), 0, -q / 6)
        Dim r = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_BearingCapacity)
        Stampa(r.Frm_NonlinearRepot_VSFlexGrid1)
        Next
    End Sub

    <Fact>
    Public Sub Pendio()
        Const C As Double = 24, Gamma As Double = 20, Hc As Double = 3
        For Each n In {1, 2, 4}
        Dim m As New SolverModello(2 * n, n, 6, Hc, 1, True) With {.If_SafetyFactor_SetPhi = True, .initialSafetyFactor = 1, .MaxNumberOfLoadSteps = 30, .selfWeight = 2}
        m.Materiale(10000, 0.3, Gamma, StringTable.a(24237), c:=C)
        For i = 1 To UBound(m.Nodi)
            If m.Nodi(i).x = m.B And m.Nodi(i).Y > 0 Then m.Vincoli(i).DX = ""
        Next
        Dim r = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability)
        Stampa(r.Frm_NonlinearRepot_VSFlexGrid1)
        Console.WriteLine("Taylor FS " & 3.83 * C / (Gamma * Hc))
        Next
    End Sub

    <Fact>
    Public Sub Fasi()
        For Each sw In {1S, 2S}
        Dim m As New SolverModello(4, 2, 4, 2, 2) With {.selfWeight = sw}
        m.Materiale(10000, 0.3, 20, StringTable.a(24237), c:=50, phi:=30)
        m.Regioni = 2
        For e = 9 To 16
            If e > 12 Then m.Elementi(e).RegionType = 2
        Next
        m.Fasi(2).Region(2) = "virtuale"
        For r = 1 To 2 : m.Gravita(2).Region(r) = StringTable.a(61401) : Next
        m.Carico(m.Nodo(0, 2), 0, -50, 2)
        m.MaterialiBeam = {Nothing, New Strutture.BeamMaterial_Type With {.Number = 1, .YoungModulus = 200000000.0, .area = 0.001, .InertialMoment = 0.000001, .ShearModulus = 80000000.0, .ShearArea = 0.001, .YieldStrength = 1000000.0}}
        Dim chiodo As New Strutture.Bolt_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 2, .ModelType = StringTable.a(37983), .Behaviour = StringTable.a(38181)}
        chiodo.Initialize()
        chiodo.x(1) = 0.25 : chiodo.Y(1) = 0.5 : chiodo.x(2) = 3.75 : chiodo.Y(2) = 0.5
        m.Chiodi = {Nothing, chiodo}
        Dim geo As New Strutture.Geosynthetic_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 2, .Behaviour = StringTable.a(32951)}
        geo.Initialize() : geo.Nodes(1) = m.Nodo(0, 1) : geo.Nodes(2) = m.Nodo(1, 1)
        m.Geosintetici = {Nothing, geo}
        m.NodiLiner = {Nothing, New Strutture.NodeLiner_Type With {.LocalNode = 1, .GlobalNode = m.Nodo(2, 1), .x = 2, .Y = 1}, New Strutture.NodeLiner_Type With {.LocalNode = 2, .GlobalNode = m.Nodo(2, 2), .x = 2, .Y = 2}}
        Dim liner As New Strutture.Liner_Element_Type With {.Name = 1, .MaterialType = 1, .Stage = 2, .ElementType = StringTable.a(34136)}
        liner.Initialize() : liner.Nodes(1) = m.Nodo(2, 1) : liner.Nodes(2) = m.Nodo(2, 2) : liner.LNodes(1) = 1 : liner.LNodes(2) = 2
        m.ElementiLiner = {Nothing, liner}
        Dim res = Esegui(m, Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction)
        Stampa(res.Frm_NonlinearRepot_VSFlexGrid1)
        Stampa(res.Frm_GaussSTresses_VSFlexGrid1)
        For Each t In {res.Frm_GaussSTresses_VSFlexGrid3, res.Frm_GaussSTresses_VSFlexGrid4, res.Frm_GaussSTresses_VSFlexGrid5, res.Frm_GaussSTresses_VSFlexGrid6, res.Frm_Displacements_VSFlexGrid3, res.Frm_Displacements_VSFlexGrid4, res.Frm_Displacements_VSFlexGrid5, res.Frm_Displacements_VSFlexGrid6}
            Console.WriteLine("----") : Stampa(t)
        Next
        Dim u = res.Frm_Displacements_VSFlexGrid1
        For Each nn In {7, 8}
            Console.WriteLine("U " & nn & ": " & u(nn, 0) & " " & u(nn, 1) & " " & u(nn, 2) & " " & u(nn, 3) & " " & u(nn, 4) & " " & u(nn + 1, 1))
        Next
        For Each sg In res.G_BoltSegments
            Console.WriteLine(sg.PlaneElem & " " & sg.X1 & "," & sg.Y1 & " - " & sg.x2 & "," & sg.y2 & " L=" & sg.lung & " st=" & sg.Stage)
        Next
        Next
    End Sub

    <Fact>
    Public Sub Falda()
        Dim m As New SolverModello(4, 2, 8, 4) With {.singleTimeAnalysis = True, .GWT = True, .peso_unit_Acqua = 10, .penalValoreBC = 1.0E+20, .SaveNthIteration = 30}
        m.Materiale(10000, 0.3, 20, "Elastic", k:=0.001)
        ReDim m.Falda(2)
        m.Falda(1) = New Strutture.GWT_Type With {.Name = 1, .x = 0, .Y = 3, .StageStart = 1, .StageEnd = 1}
        m.Falda(2) = New Strutture.GWT_Type With {.Name = 2, .x = 8, .Y = 3, .StageStart = 1, .StageEnd = 1}
        Dim res = Esegui(m, Solver.TipiAnalisi.SteadyStateAnalisys_OnlyGWT)
        Stampa(res.Frm_GroundWaterTable_VSFlexGrid2)
    End Sub

    <Fact>
    Public Sub Filtrazione()
        For Each n In {2, 4}
            Dim m As New SolverModello(2 * n, n, 8, 4) With {.peso_unit_Acqua = 10, .penalValoreBC = 1.0E+20, .SaveNthIteration = 30, .GSafetyFactor = 1, .singleTimeAnalysis = True}
            m.Materiale(10000, 0.3, 20, "Elastic", k:=0.001)
            For j = 0 To n
                m.Potenziale(m.Nodo(0, j), 4)
                Dim y = m.Nodi(m.Nodo(2 * n, j)).Y
                m.Potenziale(m.Nodo(2 * n, j), Math.Max(y, 2), If(y > 2, 2S, 1S))
            Next
            Dim res = Esegui(m, Solver.TipiAnalisi.SteadyStateAnalisys_7)
            Stampa(res.Frm_Displacements_VSFlexGrid2)
            Console.WriteLine("Dupuit " & 0.001 * (16 - 4) / 16)
        Next
    End Sub
End Class
