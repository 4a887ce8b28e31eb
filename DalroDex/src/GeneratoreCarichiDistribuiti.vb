' Turns a linearly varying load between two mesh nodes into one edge load per triangle of a plane
' mesh. Genera reads the segment ends from Nodi and calls DetermineBoundaryElements_T, which fills
' the shared Selectate collection with the triangle edges lying on that segment. Genera then
' interpolates the load at each edge's two nodes and writes it to CarichiDistribuiti. Selectate is
' cleared at the start of every Genera call, so the selection must run after that clear and before
' the load loop.
Partial Public Class GeneratoreCarichiDistribuiti

    Private SelectareElement As clsSelectare
    ''' <summary>
    ''' Holds the clsSelectare edges found by the scan. A VB Collection is 1-based, which is why
    ''' Genera loops from 1 to Count.
    ''' </summary>
    Private Selectate As New Collection


    Public ReadOnly Property MeshType As MeshClass.MeshTypes
    Public ReadOnly Property CarichiDistribuiti As List(Of CaricoDistribuito)
    Public ReadOnly Property Nodi As List(Of PointF)
    Public ReadOnly Property Elementi As List(Of ElementoPiano)


    ''' <summary>
    ''' The lists are stored by reference, so loads that Genera adds or changes appear in the
    ''' caller's own list.
    ''' </summary>
    Public Sub New(meshType As MeshClass.MeshTypes,
                   carichiDistribuiti As List(Of CaricoDistribuito),
                   nodi As List(Of PointF),
                   elementi As List(Of ElementoPiano))
        Me._MeshType = meshType
        Me._CarichiDistribuiti = carichiDistribuiti
        Me._Nodi = nodi
        _Elementi = elementi
    End Sub

    ''' <summary>
    ''' puntoA and puntoB are indices into Nodi, and q1 and q2 are the load values at those two
    ''' nodes. The stage range is written onto every load produced.
    ''' </summary>
    Public Sub Genera(puntoA As Integer, puntoB As Integer, q1 As Single, q2 As Single, stageStart As Integer, stageEnd As Integer)

        Selectate.Clear()

        Dim x1 As Single = Me.Nodi(puntoA).X
        Dim y1 As Single = Me.Nodi(puntoA).Y
        Dim x2 As Single = Me.Nodi(puntoB).X
        Dim y2 As Single = Me.Nodi(puntoB).Y

        ' Both mesh types (Graduato, Uniforme) are made of triangles.
        DetermineBoundaryElements_T(x1, y1, x2, y2)

        ' If a load already exists on the same element, it is overwritten. Otherwise a new load is
        ' appended, so each element keeps at most one load from here.
        For i = 1 To Selectate.Count
            Dim found As Boolean = False
            Dim k As Integer
            For k = 0 To Me.CarichiDistribuiti.Count - 1
                If Me.CarichiDistribuiti(k).Elemento = Selectate(i).Element Then
                    found = True
                    Dim ifasect2 As Integer = Me.CarichiDistribuiti(k).Elemento
                    Exit For
                End If
            Next
            Dim ifasect As Integer = Selectate(i).Element
            Dim Nodea As Integer = Selectate(i).NODE1
            Dim Nodeb As Integer = Selectate(i).NODE2
            Dim qya As Single
            Dim qyb As Single

            ' The load is interpolated by X, or by Y when the segment is vertical, which avoids
            ' dividing by zero. Example: x1=0, x2=10, q1=2, q2=4, and a node at X=5 gets
            ' 2+2*5/10=3.
            If x1 = x2 Then
                qya = q1 + (q2 - q1) * (Me.Nodi(Nodea).Y - y1) / (y2 - y1)
                qyb = q1 + (q2 - q1) * (Me.Nodi(Nodeb).Y - y1) / (y2 - y1)
            Else
                qya = q1 + (q2 - q1) * (Me.Nodi(Nodea).X - x1) / (x2 - x1)
                qyb = q1 + (q2 - q1) * (Me.Nodi(Nodeb).X - x1) / (x2 - x1)
            End If

            Dim carico As CaricoDistribuito
            If found = False Then
                carico = New CaricoDistribuito()
                Me.CarichiDistribuiti.Add(carico)
            Else
                ' k still points at the match, because the search loop exited early.
                carico = Me.CarichiDistribuiti(k)
            End If
            carico.Elemento = ifasect
            carico.NodeA = Nodea
            carico.qA = qya
            carico.NodeB = Nodeb
            carico.qB = qyb
            carico.FaseInizio = stageStart
            carico.FaseFine = stageEnd

        Next

    End Sub

    ''' <summary>
    ''' Tests each triangle's edges in the order 0-1, 1-2, 2-0 and records the first edge whose two
    ''' nodes lie on the segment from (X1,Y1) to (x2,y2), in either direction. That edge is tagged
    ''' Edge 1, 2 or 3.
    ''' </summary>
    Public Sub DetermineBoundaryElements_T(ByRef X1, ByRef Y1, ByRef x2, ByRef y2)

        On Error Resume Next
        Dim i As Integer
        Dim PZT As Double
        Dim pzt1 As Double
        Dim NODE1 As Integer
        Dim NODE2 As Integer
        Dim Edge As Short
        Dim areaT As Double
        Dim areaE As Double
        Dim Dim_ As Short
        For i = 0 To Elementi.Count - 1
            ' Dim_ is reset before every edge test, so the code at label 1 records an element only
            ' if the edge just tested matched.
            Dim_ = 0
            PZT = Nodi.Item(Elementi(i).IdNodes(0)).X
            pzt1 = Nodi.Item(Elementi(i).IdNodes(0)).Y
            areaT = Nodi.Item(Elementi(i).IdNodes(1)).X
            areaE = Nodi.Item(Elementi(i).IdNodes(1)).Y
            ' For a vertical segment, both nodes need X equal to X1 and a Y between Y1 and y2.
            If X1 = x2 Then
                If PZT = X1 And areaT = X1 And ((pzt1 >= Y1 And pzt1 <= y2) And (areaE >= Y1 And areaE <= y2) Or (pzt1 >= y2 And pzt1 <= Y1) And (areaE >= y2 And areaE <= Y1)) Then
                    Dim_ = Dim_ + 1
                    Edge = 1
                    NODE1 = Elementi(i).IdNodes(0)
                    NODE2 = Elementi(i).IdNodes(1)
                    ' The jump skips the element's remaining edges, so the first matching edge
                    ' wins.
                    GoTo 1
                End If
            Else
                ' Both nodes must be within 0.01 in Y of the line y=m*x+c, with m=(y2-Y1)/(x2-X1)
                ' and c=(x2*Y1-X1*y2)/(x2-X1), and their X must lie between X1 and x2. Example:
                ' for the segment (0,0)-(10,5), m=0.5 and c=0, so node (4,2) passes.
                If Math.Abs(pzt1 - ((y2 - Y1) / (x2 - X1) * PZT) - ((x2 * Y1 - X1 * y2) / (x2 - X1))) < 0.01 And Math.Abs(areaE - ((y2 - Y1) / (x2 - X1) * areaT) - ((x2 * Y1 - X1 * y2) / (x2 - X1))) < 0.01 And ((PZT >= X1 And PZT <= x2) And (areaT >= X1 And areaT <= x2) Or (PZT >= x2 And PZT <= X1) And (areaT >= x2 And areaT <= X1)) Then
                    Dim_ = Dim_ + 1
                    Edge = 1
                    NODE1 = Elementi(i).IdNodes(0)
                    NODE2 = Elementi(i).IdNodes(1)
                    GoTo 1
                End If
            End If
            Dim_ = 0
            PZT = Nodi.Item(Elementi(i).IdNodes(1)).X
            pzt1 = Nodi.Item(Elementi(i).IdNodes(1)).Y
            areaT = Nodi.Item(Elementi(i).IdNodes(2)).X
            areaE = Nodi.Item(Elementi(i).IdNodes(2)).Y
            If X1 = x2 Then
                If PZT = X1 And areaT = X1 And ((pzt1 >= Y1 And pzt1 <= y2) And (areaE >= Y1 And areaE <= y2) Or (pzt1 >= y2 And pzt1 <= Y1) And (areaE >= y2 And areaE <= Y1)) Then
                    Dim_ = Dim_ + 1
                    Edge = 2
                    NODE1 = Elementi(i).IdNodes(1)
                    NODE2 = Elementi(i).IdNodes(2)
                    GoTo 1
                End If
            Else
                If Math.Abs(pzt1 - ((y2 - Y1) / (x2 - X1) * PZT) - ((x2 * Y1 - X1 * y2) / (x2 - X1))) < 0.01 And Math.Abs(areaE - ((y2 - Y1) / (x2 - X1) * areaT) - ((x2 * Y1 - X1 * y2) / (x2 - X1))) < 0.01 And ((PZT >= X1 And PZT <= x2) And (areaT >= X1 And areaT <= x2) Or (PZT >= x2 And PZT <= X1) And (areaT >= x2 And areaT <= X1)) Then
                    Dim_ = Dim_ + 1
                    Edge = 2
                    NODE1 = Elementi(i).IdNodes(1)
                    NODE2 = Elementi(i).IdNodes(2)
                    GoTo 1
                End If
            End If
            Dim_ = 0
            PZT = Nodi.Item(Elementi(i).IdNodes(2)).X
            pzt1 = Nodi.Item(Elementi(i).IdNodes(2)).Y
            areaT = Nodi.Item(Elementi(i).IdNodes(0)).X
            areaE = Nodi.Item(Elementi(i).IdNodes(0)).Y
            If X1 = x2 Then
                If PZT = X1 And areaT = X1 And ((pzt1 >= Y1 And pzt1 <= y2) And (areaE >= Y1 And areaE <= y2) Or (pzt1 >= y2 And pzt1 <= Y1) And (areaE >= y2 And areaE <= Y1)) Then
                    Dim_ = Dim_ + 1
                    Edge = 3
                    NODE1 = Elementi(i).IdNodes(2)
                    NODE2 = Elementi(i).IdNodes(0)
                End If
            Else
                If Math.Abs(pzt1 - ((y2 - Y1) / (x2 - X1) * PZT) - ((x2 * Y1 - X1 * y2) / (x2 - X1))) < 0.01 And Math.Abs(areaE - ((y2 - Y1) / (x2 - X1) * areaT) - ((x2 * Y1 - X1 * y2) / (x2 - X1))) < 0.01 And ((PZT >= X1 And PZT <= x2) And (areaT >= X1 And areaT <= x2) Or (PZT >= x2 And PZT <= X1) And (areaT >= x2 And areaT <= X1)) Then
                    Dim_ = Dim_ + 1
                    Edge = 3
                    NODE1 = Elementi(i).IdNodes(2)
                    NODE2 = Elementi(i).IdNodes(0)
                End If
            End If
1:          If Dim_ = 1 Then
                ' A new object is created for each match, because the Collection stores
                ' references.
                SelectareElement = New clsSelectare
                SelectareElement.Element = i
                SelectareElement.Edge = Edge
                SelectareElement.NODE1 = NODE1
                SelectareElement.NODE2 = NODE2
                Selectate.Add(SelectareElement)
            End If
        Next

    End Sub


    ''' <summary>
    ''' One selected edge: the zero-based element index, the edge number, and the edge's end nodes
    ''' in the element's own order.
    ''' </summary>
    Private Class clsSelectare
        Public Element As Integer
        Public Edge As Short
        Public NODE1 As Integer
        Public NODE2 As Integer
    End Class


End Class
