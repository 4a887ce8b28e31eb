Imports System.Reflection
Imports System.Windows.Forms
Imports DalroDex

''' <summary>
''' What the UI tests share: members reached by name (the forms' controls and handlers are not public), a timer on the
''' test's thread that hands the windows a job opens to the test, the main window started as the application framework
''' starts it, and a small meshed block in Module_Dati solved by the program's own path.
''' </summary>
Friend Module UiTest
    Friend Const Tutti = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static

    ''' <summary>Calls a method by name, declared on the object's type or on a base type.</summary>
    Function Chiama(o As Object, nome As String, ParamArray args As Object()) As Object
        Dim t = o.GetType
        While t.GetMember(nome, MemberTypes.Method, Tutti).Length = 0 : t = t.BaseType : End While
        Return t.InvokeMember(nome, BindingFlags.InvokeMethod Or Tutti, Nothing, o, args)
    End Function

    ''' <summary>A property or field by name.</summary>
    Function Membro(o As Object, nome As String) As Object
        Dim p = o.GetType.GetProperty(nome, Tutti)
        Return If(p IsNot Nothing, p.GetValue(o), o.GetType.GetField(nome, Tutti).GetValue(o))
    End Function

    ''' <summary>
    ''' A running timer that, until disposed, hands each modal window (with tutte every window but the main one and the
    ''' drawing tab) to dialogo, tick after tick while it stays open.
    ''' </summary>
    Function TimerDialoghi(dialogo As Action(Of Form), Optional tutte As Boolean = False) As Timer
        Dim t As New Timer With {.Interval = 50}, occupato = False
        AddHandler t.Tick, Sub()
                               If occupato Then Return
                               occupato = True
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) If(tutte, Not TypeOf x Is MdiForm1 AndAlso Not TypeOf x Is Form_Disegno, x.Modal)).ToList
                                   dialogo(f)
                               Next
                               occupato = False
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' Shows the main window, so its own Load runs (translation, new project, drawing tab, ribbon, licence state, demo
    ''' countdown); the countdown's timer is stopped as soon as Load has run, so its End never reaches the test host.
    ''' The licence stand-in refuses and opens its activation window modal: call it under TimerDialoghi.
    ''' </summary>
    Sub Avvia(mdi As MdiForm1)
        Try
            mdi.Show()
        Finally
            DirectCast(Membro(mdi, "TimerDemo"), Timer).Stop()
        End Try
    End Sub

    ''' <summary>
    ''' A new project holding an nx x ny block of unit cells (two triangles each), base fixed, sides on rollers, one
    ''' stage with gravity and a load of 100 down on the top right node.
    ''' </summary>
    Sub Modello(mdi As MdiForm1, Optional nx As Integer = 2, Optional ny As Integer = 2)
        Chiama(mdi, "NuovoProgetto", True, False)
        For j = 0 To ny
            For i = 0 To nx
                nodi.Add(New PointF(i, j))
                If j = 0 Or i = 0 Or i = nx Then nodiFissi.Add(New NodoFisso(nodi.Count - 1, True, j = 0, 0, 0))
            Next
        Next
        For j = 0 To ny - 1
            For i = 0 To nx - 1
                Dim n = j * (nx + 1) + i
                elementiPiani.AddRange({New ElementoPiano(n, n + 1, n + nx + 2, 0, 0), New ElementoPiano(n, n + nx + 2, n + nx + 1, 0, 0)})
            Next
        Next
        mesh = New MeshClass(nodi.ToList, New List(Of Regione) From {New Regione({0, nx, nodi.Count - 1, nodi.Count - nx - 1}, 0, False)}, 0, 0, 0.5, 2 * nx * ny, Nothing)
        LSB = 2 * (nx + 3) + 2
        fasi.Add(New Fase({StatoRegione.Attiva}))
        stagedAnalysis.Add(True)
        carichiGravitazionali.Add(New Boolean() {True})
        carichiNodali.Add(New CaricoNodale(nodi.Count - 1, 0, -100, 0, 0))
    End Sub

    ''' <summary>The model in Module_Dati solved as the given analysis window starts it (Module_Calcolo.CreaSolver), results kept.</summary>
    Sub Analizza(finestra As Integer)
        Dim calcolo = GetType(MdiForm1).Assembly.GetType("DalroDex.Module_Calcolo")
        Dim s As DaltaBex.Solver = calcolo.GetMethod("CreaSolver").Invoke(Nothing, {[Enum].ToObject(calcolo.GetNestedType("FinestreAvvioCalcolo"), finestra)})
        s.Calcola(Threading.CancellationToken.None)
        risultati = New RisultatiEstesi(s.GeneraRisultati())
    End Sub
End Module
