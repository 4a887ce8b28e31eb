''' <summary>
''' Triangular plane element holding node ids, material and region. Its geometry helpers receive the
''' coordinate list from the caller and index it by node id.
''' </summary>
Public Class ElementoPiano


    Private _IdNodes As List(Of Integer)

    ''' <summary>
    ''' Id dei nodi dell'elemento
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property IdNodes As List(Of Integer)
        Get
            ' The live list is returned, not a copy, so a caller that adds or removes ids changes
            ' the element.
            Return _IdNodes
        End Get
    End Property

    Private _IdMaterial As Integer
    Public ReadOnly Property IdMaterial As Integer
        Get
            Return _IdMaterial
        End Get
    End Property
    Private _IdRegione As Integer
    Public ReadOnly Property IdRegione As Integer
        Get
            Return _IdRegione
        End Get
    End Property

    ''' <summary>
    ''' Three-node layout.
    ''' </summary>
    Public Sub New(ByVal idNode1 As Integer, ByVal idNode2 As Integer, ByVal idNode3 As Integer, ByVal idMaterial As Integer, ByVal idRegione As Integer)
        _IdNodes = New List(Of Integer)
        IdNodes.Add(idNode1)
        IdNodes.Add(idNode2)
        IdNodes.Add(idNode3)
        Me._IdMaterial = idMaterial
        Me._IdRegione = idRegione
    End Sub
    ''' <summary>
    ''' Six-node layout. FindClosestSide reads only the first three ids.
    ''' </summary>
    Public Sub New(ByVal idNode1 As Integer, ByVal idNode2 As Integer, ByVal idNode3 As Integer, ByVal idNode4 As Integer, ByVal idNode5 As Integer, ByVal idNode6 As Integer, ByVal idMaterial As Integer, ByVal idRegione As Integer)
        _IdNodes = New List(Of Integer)
        IdNodes.Add(idNode1)
        IdNodes.Add(idNode2)
        IdNodes.Add(idNode3)
        IdNodes.Add(idNode4)
        IdNodes.Add(idNode5)
        IdNodes.Add(idNode6)
        Me._IdMaterial = idMaterial
        Me._IdRegione = idRegione
    End Sub
    ''' <summary>
    ''' Every id in IdNodes must be a valid index into nodi. The polygon is traced in IdNodes order,
    ''' so with six nodes all six points become vertices in that order.
    ''' </summary>
    Public Function IsPointInside(ByVal x As Single, ByVal y As Single, ByRef nodi As List(Of Drawing.PointF)) As Boolean
        Dim nodiList As New List(Of PointF)
        For Each nodo As Integer In IdNodes
            nodiList.Add(nodi(nodo))
        Next
        Return Module_Math.IsPointInPolygon(New Drawing.PointF(x, y), nodiList)
    End Function

    ' Funzione che controlla se due segmenti si intersecano
    Private Function Intersects(ByVal pointA1 As Drawing.PointF, pointA2 As Drawing.PointF, pointB1 As Drawing.PointF, pointB2 As Drawing.PointF) As Boolean
        ' Trova l'orientamento per tutti i punti
        Dim o1 As Integer = Orientation(pointA1, pointA2, pointB1)
        Dim o2 As Integer = Orientation(pointA1, pointA2, pointB2)
        Dim o3 As Integer = Orientation(pointB1, pointB2, pointA1)
        Dim o4 As Integer = Orientation(pointB1, pointB2, pointA2)

        ' Segmenti si intersecano se e solo se i seguenti due casi accadono
        If o1 <> o2 AndAlso o3 <> o4 Then
            Return True
        End If

        ' Casi speciali quando i punti sono allineati
        If o1 = 0 AndAlso OnSegment(pointA1, pointB1, pointA2) Then
            Return True
        End If

        If o2 = 0 AndAlso OnSegment(pointA1, pointB2, pointA2) Then
            Return True
        End If

        If o3 = 0 AndAlso OnSegment(pointB1, pointA1, pointB2) Then
            Return True
        End If

        If o4 = 0 AndAlso OnSegment(pointB1, pointA2, pointB2) Then
            Return True
        End If

        ' Altrimenti i segmenti non si intersecano
        Return False
    End Function

    ' Funzione che trova l'orientamento della terna di punti (p1, p2, p3)
    ' Restituisce:
    ' 0 - Punti collineari
    ' 1 - in senso orario
    ' 2 - senso anti-orario
    Public Function Orientation(p1 As Drawing.PointF, ByVal p2 As Drawing.PointF, ByVal p3 As Drawing.PointF) As Integer
        ' This is the sign of the cross product of p1→p2 and p2→p3. Example: (0,0),(1,0),(1,1)
        ' gives 0·0 − 1·1 = −1, so the result is 2; in a y-up frame that turn is
        ' counter-clockwise.
        Dim val As Single = (p2.Y - p1.Y) * (p3.X - p2.X) - (p2.X - p1.X) * (p3.Y - p2.Y)

        If val = 0 Then Return 0 ' Collineari
        If val > 0 Then Return 1 ' Orario
        Return 2 ' Antiorario
    End Function

    ' Funzione di supporto per verificare se il punto p2 è sul segmento p1-p3
    Public Function OnSegment(p1 As Drawing.PointF, ByVal p2 As Drawing.PointF, ByVal p3 As Drawing.PointF) As Boolean
        ' This is only a bounding-box check. It places p2 on the segment only when the three
        ' points are already known to be collinear.
        If (p2.X <= Math.Max(p1.X, p3.X) AndAlso p2.X >= Math.Min(p1.X, p3.X) AndAlso
            p2.Y <= Math.Max(p1.Y, p3.Y) AndAlso p2.Y >= Math.Min(p1.Y, p3.Y)) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Only the first three ids are read, and the ids of the nearest side's ends are returned. Ties
    ''' go to the earlier side in the order 0–1, 1–2, 2–0.
    ''' </summary>
    Public Function FindClosestSide(ByVal x As Single, ByVal y As Single, ByRef nodi As List(Of Drawing.PointF)) As (Integer, Integer)
        Dim n0 As Drawing.PointF = nodi.Item(IdNodes.Item(0))
        Dim n1 As Drawing.PointF = nodi.Item(IdNodes.Item(1))
        Dim n2 As Drawing.PointF = nodi.Item(IdNodes.Item(2))
        Dim dist1 As Single = CalculateDistance(x, y, n0.X, n0.Y, n1.X, n1.Y)
        Dim dist2 As Single = CalculateDistance(x, y, n1.X, n1.Y, n2.X, n2.Y)
        Dim dist3 As Single = CalculateDistance(x, y, n2.X, n2.Y, n0.X, n0.Y)

        Dim minDist As Single = Math.Min(dist1, Math.Min(dist2, dist3))

        If minDist = dist1 Then
            Return (IdNodes.Item(0), IdNodes.Item(1))
        ElseIf minDist = dist2 Then
            Return (IdNodes.Item(1), IdNodes.Item(2))
        Else
            Return (IdNodes.Item(2), IdNodes.Item(0))
        End If
    End Function

    Private Function CalculateDistance(ByVal x As Single, ByVal y As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single) As Single
        Dim dx As Single = x2 - x1
        Dim dy As Single = y2 - y1

        ' t is the projection of the point onto the segment's line: 0 at the first end, 1 at the
        ' second. Example: for segment (0,0)–(2,0) and point (1,1), t = 0.5, the nearest point is
        ' (1,0) and the distance is 1. For point (3,1), t = 1.5, so the distance to (2,0) is √2 ≈
        ' 1.414.
        Dim t As Single = ((x - x1) * dx + (y - y1) * dy) / (dx * dx + dy * dy)

        If t < 0 Then
            Return CSng(Math.Sqrt((x - x1) * (x - x1) + (y - y1) * (y - y1)))
        ElseIf t > 1 Then
            Return CSng(Math.Sqrt((x - x2) * (x - x2) + (y - y2) * (y - y2)))
        Else
            Dim nx As Single = x1 + t * dx
            Dim ny As Single = y1 + t * dy

            Return CSng(Math.Sqrt((x - nx) * (x - nx) + (y - ny) * (y - ny)))
        End If
    End Function

    ''' <summary>
    ''' Uses the same projection as CalculateDistance, but clamps t to [0,1] and returns the point
    ''' itself. Example: A=(0,0), B=(4,0), P=(5,2) gives t = 1.25, clamped to 1, so the result is
    ''' (4,0).
    ''' </summary>
    Public Function FindNearestPoint(ByVal x As Single, ByVal y As Single, ByVal pointA As Drawing.PointF, ByVal pointB As Drawing.PointF) As Drawing.PointF
        Dim vector As New Drawing.PointF(pointB.X - pointA.X, pointB.Y - pointA.Y) ' Vettore tra A e B
        Dim vecAP As New Drawing.PointF(x - pointA.X, y - pointA.Y) ' Vettore tra A e il punto di riferimento P
        ' Calcola il quadrato della lunghezza del vettore tra A e B
        Dim dotProduct As Single = vector.X * vector.X + vector.Y * vector.Y

        ' Calcola il parametro t della proiezione di AP su vector.
        Dim t As Single = (vector.X * vecAP.X + vector.Y * vecAP.Y) / dotProduct

        ' Trova il punto più vicino controllando se il parametro t è minore di 0 o maggiore di 1.
        If t < 0 Then
            t = 0
        ElseIf t > 1 Then
            t = 1
        End If

        ' Calcola le coordinate del punto più vicino sul segmento tra A e B.
        Dim closestX As Single = pointA.X + t * vector.X
        Dim closestY As Single = pointA.Y + t * vector.Y
        Return New Drawing.PointF(closestX, closestY)
    End Function

End Class
