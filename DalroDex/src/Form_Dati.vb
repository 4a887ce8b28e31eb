Imports C1.Win.FlexGrid

''' <summary>
''' Input-data window: a tree of the model's input lists on the left (one branch per list, one leaf
''' per construction stage, or a single leaf for lists without stages) and a grid on the right. A
''' branch shows the whole list, a stage leaf the objects active in that stage. Cells of settable
''' values (stages, load values, water table points, behaviours, beam materials, gravity and staged
''' analysis flags) are edited in place on the model; Annulla undoes the edits, OK keeps them and the
''' caller redraws. The report reads the tree and the grids of a hidden instance.
''' </summary>
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Public Class Form_Dati

    Private Const KEY_PARENT As String = "Parent"
    Private Const KEY_CHILD As String = "Child"

    ''' <summary>
    ''' Stored in TreeNode.Tag of a branch and of its leaves; a leaf's stage is its index in the
    ''' branch.
    ''' </summary>
    Public Enum Views
        None = 0
        Nodi
        ElementiPiani
        Geosintetici
        Chiodi
        ElementiLineari
        NodiFissi
        VincoliIdraulici
        SpostamentiAssegnati
        MolleElastiche
        AnalisiPerFasi
        CarichiNodali
        CarichiDistribuiti
        CarichiGravitazionali
        CarichiIdraulici
        Falda
        NodiMonitorizzati
        AccelerazioniAssegnate
        ContorniSmorzanti
        CarichiDinamici
    End Enum

    ''' <summary>How a column shows its value and whether it may be edited.</summary>
    Private Enum Tipi
        Numero      ' number, editable when the property is settable
        Calcolato   ' number worked out by the program, never edited
        Indice      ' 0-based index shown from 1
        Fase        ' 0-based stage shown from 1, editable when settable
        Lista       ' enum, editable when settable
        Booleano    ' check box
        Nodi        ' list of node indices
        Stato       ' state of the element's region in the stage shown
        MatSuolo    ' soil material index, shown by name
        MatBeam     ' beam material index, shown by name, editable when settable
    End Enum

    Private Class Colonna
        Public Titolo, Percorso As String
        Public Tipo As Tipi
        Public Sub New(titolo As String, percorso As String, tipo As Tipi)
            Me.Titolo = titolo : Me.Percorso = percorso : Me.Tipo = tipo
        End Sub
    End Class

    Private Shared ReadOnly Testi As New Dictionary(Of Views, String) From {
        {Views.Nodi, "Nodi"}, {Views.ElementiPiani, "Elementi piani"}, {Views.Geosintetici, "Geosintetici"}, {Views.Chiodi, "Chiodi"},
        {Views.ElementiLineari, "Elementi lineari"}, {Views.NodiFissi, "Nodi fissi"}, {Views.VincoliIdraulici, "Vincoli idraulici"},
        {Views.SpostamentiAssegnati, "Spostamenti assegnati"}, {Views.MolleElastiche, "Molle elastiche"}, {Views.AnalisiPerFasi, "Analisi per fasi"},
        {Views.CarichiNodali, "Carichi nodali"}, {Views.CarichiDistribuiti, "Carichi distribuiti"}, {Views.CarichiGravitazionali, "Carichi gravitazionali"},
        {Views.CarichiIdraulici, "Carichi idraulici"}, {Views.Falda, "Falda"}, {Views.NodiMonitorizzati, "Nodi monitorizzati"},
        {Views.AccelerazioniAssegnate, "Accelerazioni assegnate"}, {Views.ContorniSmorzanti, "Contorni smorzanti"}, {Views.CarichiDinamici, "Carichi dinamici"}}

    ''' <summary>Views whose objects do not depend on the stage: their branch has one leaf.</summary>
    Private Shared ReadOnly SenzaFasi As Views() = {Views.Nodi, Views.NodiMonitorizzati, Views.AnalisiPerFasi}

    Private nodoCorrente As TreeNode
    Private colonne As Colonna()
    Private lista As IList
    ''' <summary>List index of each grid row (row r shows lista(righe(r - 1))).</summary>
    Private ReadOnly righe As New List(Of Integer)
    ''' <summary>Flag tables: the flag of a cell, and how to set it.</summary>
    Private leggiFlag As Func(Of Integer, Integer, Boolean)
    Private scriviFlag As Action(Of Integer, Integer, Boolean)
    ''' <summary>One entry per edit, undone in reverse order by Annulla.</summary>
    Private ReadOnly annullamenti As New Stack(Of Action)

    Public Sub New(mdi As MdiForm1)
        Me.New(mdi, Views.None)
    End Sub

    ''' <summary>The main window is not needed here: the caller redraws it on OK.</summary>
    Public Sub New(mdi As MdiForm1, view As Views)
        InitializeComponent()
        TranslateForm(Me)
        SetFGridProperties(fg)
        For Each kv As KeyValuePair(Of Views, String) In Testi
            Dim v As Views = kv.Key
            Dim n As TreeNode = TreeView1.Nodes.Add(KEY_PARENT, Lr(v.ToString, kv.Value))
            n.Tag = v
            If SenzaFasi.Contains(v) Then
                n.Nodes.Add(KEY_CHILD, Lr("Elenco", "Elenco")).Tag = v
            Else
                For i As Integer = 1 To fasi.Count
                    n.Nodes.Add(KEY_CHILD, String.Format(Lr(1099, "Fase {0}"), i)).Tag = v
                Next
            End If
        Next
        GetTabella(If(GetNodeFromView(view), TreeView1.Nodes(0)))
    End Sub

    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        If e.Node IsNot nodoCorrente Then Riempi(e.Node)
    End Sub

    Friend Function GetTabella(view As Views) As C1FlexGrid
        Return GetTabella(GetNodeFromView(view))
    End Function

    ''' <summary>
    ''' The grid returned is the form's own control, filled for the node; its content changes on the
    ''' next selection.
    ''' </summary>
    Friend Function GetTabella(n As TreeNode) As C1FlexGrid
        ' Not on the report's hidden instance (shown and hidden on the report's thread): there Mono's tree waits forever on its scroll.
        If Visible OrElse Not IsHandleCreated Then TreeView1.SelectedNode = n
        If n IsNot nodoCorrente Then Riempi(n)
        Return fg
    End Function

    Public Function GetViewFromNode(n As TreeNode) As Views
        Return n.Tag
    End Function

    ''' <summary>Root nodes first, so a view finds its branch (the whole list) before its leaves.</summary>
    Private Function GetNodeFromView(view As Views) As TreeNode
        For Each n As TreeNode In TreeView1.Nodes
            If n.Tag = view Then Return n
        Next
        Return Nothing
    End Function

#Region "Tabelle"

    ''' <summary>The model list behind a view, Nothing for the flag views.</summary>
    Private Shared Function Elenco(v As Views) As IList
        Select Case v
            Case Views.Nodi : Return nodi
            Case Views.ElementiPiani : Return elementiPiani
            Case Views.Geosintetici : Return geosintetici
            Case Views.Chiodi : Return chiodi
            Case Views.ElementiLineari : Return elementiLineari
            Case Views.NodiFissi : Return nodiFissi
            Case Views.VincoliIdraulici : Return vincoliIdraulici
            Case Views.SpostamentiAssegnati : Return spostamentiAssegnati
            Case Views.MolleElastiche : Return molleElastiche
            Case Views.CarichiNodali : Return carichiNodali
            Case Views.CarichiDistribuiti : Return carichiDistribuiti
            Case Views.CarichiIdraulici : Return carichiIdraulici
            Case Views.Falda : Return falda
            Case Views.NodiMonitorizzati : Return nodiMonitorizzati
            Case Views.AccelerazioniAssegnate : Return accelerazioniAssegnate
            Case Views.ContorniSmorzanti : Return contorniSmorzanti
            Case Views.CarichiDinamici : Return carichiDinamici
        End Select
        Return Nothing
    End Function

    Private Shared Function ColonneDi(v As Views, fase As Integer) As Colonna()
        Dim nodo As New Colonna(Lr(1096, "Nodo"), "NodeId", Tipi.Indice)
        Dim fasiDoppie As Colonna() = {New Colonna(Lr(1278, "Fase iniziale"), "FaseInizio", Tipi.Fase), New Colonna("Fase finale", "FaseFine", Tipi.Fase)}
        Dim l As New List(Of Colonna)
        Select Case v
            Case Views.Nodi : l.AddRange({New Colonna("X", "X", Tipi.Numero), New Colonna("Y", "Y", Tipi.Numero)})
            Case Views.ElementiPiani
                l.AddRange({New Colonna("Nodi", "IdNodes", Tipi.Nodi), New Colonna(Lr(1007, "Materiale"), "IdMaterial", Tipi.MatSuolo), New Colonna(Lr(1104, "Regione"), "IdRegione", Tipi.Indice)})
                If fase >= 0 Then l.Add(New Colonna("Stato", "IdRegione", Tipi.Stato))
            Case Views.Geosintetici
                l.AddRange({New Colonna("Nodo A", "IdNodeA", Tipi.Indice), New Colonna("Nodo B", "IdNodeB", Tipi.Indice), New Colonna(Lr(1007, "Materiale"), "IdMaterial", Tipi.MatBeam),
                            New Colonna("Fase", "IDStage", Tipi.Fase), New Colonna("Comportamento", "Comportamento", Tipi.Lista)})
            Case Views.Chiodi
                l.AddRange({New Colonna("Elemento A", "IDElementA", Tipi.Indice), New Colonna("X A", "PointA.X", Tipi.Numero), New Colonna("Y A", "PointA.Y", Tipi.Numero),
                            New Colonna("Elemento B", "IDElementB", Tipi.Indice), New Colonna("X B", "PointB.X", Tipi.Numero), New Colonna("Y B", "PointB.Y", Tipi.Numero),
                            New Colonna(Lr(1007, "Materiale"), "IdMaterial", Tipi.MatBeam), New Colonna("Modello", "Modello", Tipi.Lista),
                            New Colonna("Comportamento", "Comportamento", Tipi.Lista), New Colonna("Fase", "IDStage", Tipi.Fase)})
            Case Views.ElementiLineari
                l.AddRange({New Colonna("Nodo A", "IdNodeA", Tipi.Indice), New Colonna("Nodo B", "IdNodeB", Tipi.Indice), New Colonna(Lr(1007, "Materiale"), "IdMaterial", Tipi.MatBeam),
                            New Colonna(Lr(1108, "Tipo"), "Tipo", Tipi.Lista), New Colonna("Fase", "IDStage", Tipi.Fase)})
            Case Views.NodiFissi
                l.AddRange({nodo, New Colonna("Direzione X", "DirezioneX", Tipi.Booleano), New Colonna("Direzione Y", "direzioneY", Tipi.Booleano)})
            Case Views.VincoliIdraulici
                l.AddRange({New Colonna(Lr(1096, "Nodo"), "NodeID", Tipi.Indice), New Colonna(Lr(1108, "Tipo"), "Tipologia", Tipi.Lista), New Colonna("Valore", "Valore", Tipi.Numero)})
            Case Views.SpostamentiAssegnati
                l.AddRange({nodo, New Colonna("X libero", "XFree", Tipi.Booleano), New Colonna("X", "X", Tipi.Numero), New Colonna("Y libero", "YFree", Tipi.Booleano), New Colonna("Y", "Y", Tipi.Numero)})
            Case Views.MolleElastiche
                l.AddRange({nodo, New Colonna("Kx", "RigidezzaX", Tipi.Numero), New Colonna("Ky", "RigidezzaY", Tipi.Numero)})
            Case Views.CarichiNodali
                l.AddRange({nodo, New Colonna("Fx", "X", Tipi.Numero), New Colonna("Fy", "Y", Tipi.Numero)})
            Case Views.CarichiDistribuiti
                l.AddRange({New Colonna(Lr(1136, "Elemento"), "Elemento", Tipi.Indice), New Colonna("Nodo A", "NodeA", Tipi.Indice), New Colonna("qA", "qA", Tipi.Numero),
                            New Colonna("Nodo B", "NodeB", Tipi.Indice), New Colonna("qB", "qB", Tipi.Numero)})
            Case Views.CarichiIdraulici
                l.AddRange({New Colonna(Lr(1096, "Nodo"), "NodeID", Tipi.Indice), New Colonna("Riduzione carico", "RiduzioneCaricoCostante", Tipi.Numero)})
            Case Views.Falda : l.AddRange({New Colonna("X", "X", Tipi.Numero), New Colonna("Y", "Y", Tipi.Numero)})
            Case Views.NodiMonitorizzati : l.Add(New Colonna(Lr(1096, "Nodo"), "", Tipi.Indice))
            Case Views.AccelerazioniAssegnate
                l.AddRange({nodo, New Colonna("Direzione X", "DirezioneX", Tipi.Lista), New Colonna("Direzione Y", "DirezioneY", Tipi.Lista),
                            New Colonna("Lunghezza tributaria", "TributaryLength", Tipi.Calcolato)})
            Case Views.ContorniSmorzanti
                l.AddRange({nodo, New Colonna("Direzione X", "DirezioneX", Tipi.Lista), New Colonna("Direzione Y", "DirezioneY", Tipi.Lista),
                            New Colonna("Normale", "Normale", Tipi.Lista), New Colonna("Lunghezza tributaria", "TributaryLength", Tipi.Calcolato)})
            Case Views.CarichiDinamici
                l.AddRange({nodo, New Colonna("Ampiezza X", "AmplitudeX", Tipi.Numero), New Colonna("Ampiezza Y", "AmplitudeY", Tipi.Numero)})
        End Select
        If GetType(IConFaseDoppia).IsAssignableFrom(If(Elenco(v)?.GetType.GetGenericArguments(0), GetType(Object))) Then l.AddRange(fasiDoppie)
        Return l.ToArray
    End Function

    ''' <summary>
    ''' Whether an object is shown in a stage (fase below 0: the whole model): in its stage range, from
    ''' its stage on, or, for a plane element, while its region is not inactive. Form_Disegno draws by it too.
    ''' </summary>
    Friend Shared Function Attivo(o As Object, fase As Integer) As Boolean
        If fase < 0 Then Return True
        If TypeOf o Is IConFaseDoppia Then Return o.FaseInizio <= fase AndAlso fase <= o.FaseFine
        If TypeOf o Is IConFaseSingola Then Return o.IDStage <= fase
        If TypeOf o Is ElementoPiano Then Return fasi(fase).StatiRegioni(o.IdRegione) <> StatoRegione.Inattiva
        Return True
    End Function

    ''' <summary>The value at a property path ("X", "PointA.X"); an empty path is the object itself.</summary>
    Private Shared Function Valore(o As Object, percorso As String) As Object
        If percorso = "" Then Return o
        For Each p As String In percorso.Split("."c)
            o = CallByName(o, p, CallType.Get)
        Next
        Return o
    End Function

    ''' <summary>The settable property behind a column, Nothing when the column is read-only.</summary>
    Private Function Proprieta(c As Colonna) As Reflection.PropertyInfo
        If c.Tipo = Tipi.Calcolato OrElse c.Tipo = Tipi.Indice OrElse c.Tipo = Tipi.Nodi OrElse c.Tipo = Tipi.Stato OrElse c.Tipo = Tipi.MatSuolo OrElse c.Tipo = Tipi.Booleano Then Return Nothing
        Dim t As Type = lista.GetType.GetGenericArguments(0)
        If t.IsValueType OrElse c.Percorso.Contains(".") Then Return Nothing
        Dim p = t.GetProperty(c.Percorso)
        Return If(p IsNot Nothing AndAlso p.CanWrite, p, Nothing)
    End Function

    Private Function Fase(n As TreeNode) As Integer
        Return If(n.Parent Is Nothing OrElse SenzaFasi.Contains(GetViewFromNode(n)), -1, n.Index)
    End Function

    ''' <summary>
    ''' Fills the grid for a node: the flag tables for gravity loads and staged analysis, one row per
    ''' listed object (those active in the stage for a stage leaf) for every other view.
    ''' </summary>
    Private Sub Riempi(n As TreeNode)
        nodoCorrente = n
        fg.BeginUpdate()
        fg.Rows.Count = 0
        fg.Cols.Count = 0
        fg.Rows.Count = 1
        fg.Rows.Fixed = 1
        righe.Clear()
        colonne = Nothing
        lista = Nothing
        Dim v As Views = GetViewFromNode(n)
        Dim f As Integer = Fase(n)
        Select Case v
            Case Views.CarichiGravitazionali
                ' One row per mesh region, one column per stage (only the leaf's stage on a leaf).
                Dim fasiMostrate As Integer() = If(f < 0, Enumerable.Range(0, carichiGravitazionali.Count).ToArray, {f})
                RiempiFlag(If(carichiGravitazionali.Count > 0, carichiGravitazionali(0).Length, 0), Lr(1104, "Regione"),
                           fasiMostrate.Select(Function(i) String.Format(Lr(1099, "Fase {0}"), i + 1)).ToArray,
                           Function(r, c) carichiGravitazionali(fasiMostrate(c))(r),
                           Sub(r, c, b) carichiGravitazionali(fasiMostrate(c))(r) = b)
            Case Views.AnalisiPerFasi
                RiempiFlag(stagedAnalysis.Count, "Fase", {Testi(v)}, Function(r, c) stagedAnalysis(r), Sub(r, c, b) stagedAnalysis(r) = b)
            Case Else
                lista = Elenco(v)
                colonne = ColonneDi(v, f)
                fg.Cols.Count = colonne.Length + 1
                fg.Cols.Fixed = 1
                fg(0, 0) = Lr(1015, "N°")
                For c As Integer = 1 To colonne.Length
                    fg(0, c) = colonne(c - 1).Titolo
                    fg.Cols(c).AllowEditing = Proprieta(colonne(c - 1)) IsNot Nothing
                    fg.Cols(c).DataMap = Mappa(colonne(c - 1))
                Next
                For i As Integer = 0 To lista.Count - 1
                    If Attivo(lista(i), f) Then righe.Add(i)
                Next
                fg.Rows.Count = righe.Count + 1
                For r As Integer = 1 To righe.Count
                    MostraRiga(r, f)
                Next
        End Select
        fg.Cols(0).Width = 40
        fg.EndUpdate()
        fg.AutoSizeRow(0)
    End Sub

    ''' <summary>Combo entries: enum names, or material names by list position.</summary>
    Private Function Mappa(c As Colonna) As IDictionary
        Dim m As New Dictionary(Of Object, String)
        Select Case c.Tipo
            Case Tipi.Lista
                Dim t As Type = lista.GetType.GetGenericArguments(0).GetProperty(c.Percorso).PropertyType
                For Each e As Object In [Enum].GetValues(t)
                    m.Add(e, e.ToString)
                Next
            Case Tipi.MatSuolo, Tipi.MatBeam
                Dim nomi As IEnumerable(Of String) = If(c.Tipo = Tipi.MatSuolo, materiali.Select(Function(x) x.Name), materialiBeam.Select(Function(x) x.Name))
                For Each s As String In nomi
                    m.Add(m.Count, s)
                Next
            Case Else : Return Nothing
        End Select
        Return m
    End Function

    Private Sub MostraRiga(r As Integer, f As Integer)
        Dim o As Object = lista(righe(r - 1))
        fg(r, 0) = righe(r - 1) + 1
        For c As Integer = 1 To colonne.Length
            Dim x As Object = Valore(o, colonne(c - 1).Percorso)
            Select Case colonne(c - 1).Tipo
                Case Tipi.Indice, Tipi.Fase : fg(r, c) = x + 1
                Case Tipi.Nodi : fg(r, c) = String.Join(" - ", DirectCast(x, IEnumerable(Of Integer)).Select(Function(i) (i + 1).ToString))
                Case Tipi.Stato : fg(r, c) = fasi(f).StatiRegioni(x).ToString
                Case Tipi.Booleano : fg.SetCellCheck(r, c, If(x, CheckEnum.Checked, CheckEnum.Unchecked))
                Case Else : fg(r, c) = x
            End Select
        Next
    End Sub

    Private Sub RiempiFlag(nRighe As Integer, titoloRighe As String, titoli As String(), leggi As Func(Of Integer, Integer, Boolean), scrivi As Action(Of Integer, Integer, Boolean))
        leggiFlag = leggi
        scriviFlag = scrivi
        fg.Cols.Count = titoli.Length + 1
        fg.Cols.Fixed = 1
        fg.Rows.Count = nRighe + 1
        fg(0, 0) = titoloRighe
        For r As Integer = 1 To nRighe
            fg(r, 0) = r
        Next
        For c As Integer = 1 To titoli.Length
            fg(0, c) = titoli(c - 1)
            For r As Integer = 1 To nRighe
                fg.SetCellCheck(r, c, If(leggi(r - 1, c - 1), CheckEnum.Checked, CheckEnum.Unchecked))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Writes an edited cell into the model. Stages are typed from 1 and kept within the existing
    ''' stages; a stage range whose start follows its end is refused. Each change is pushed on the
    ''' undo stack.
    ''' </summary>
    Private Sub fg_AfterEdit(sender As Object, e As RowColEventArgs) Handles fg.AfterEdit
        If e.Row < fg.Rows.Fixed OrElse e.Col < fg.Cols.Fixed Then Exit Sub
        If colonne Is Nothing Then
            Dim r As Integer = e.Row - 1, c As Integer = e.Col - 1, scrivi = scriviFlag, vecchio As Boolean = leggiFlag(r, c)
            scrivi(r, c, fg.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked)
            annullamenti.Push(Sub() scrivi(r, c, vecchio))
            Exit Sub
        End If
        Dim col As Colonna = colonne(e.Col - 1)
        Dim o As Object = lista(righe(e.Row - 1))
        Dim p = Proprieta(col)
        If p Is Nothing Then MostraRiga(e.Row, Fase(nodoCorrente)) : Exit Sub
        Dim precedente As Object = p.GetValue(o)
        Dim nuovo As Object
        If col.Tipo = Tipi.Lista Then
            nuovo = [Enum].ToObject(p.PropertyType, CInt(fg(e.Row, e.Col)))
        ElseIf col.Tipo = Tipi.Fase Then
            nuovo = Math.Max(0, Math.Min(fasi.Count - 1, CInt(ValR(fg(e.Row, e.Col))) - 1))
        Else
            nuovo = Convert.ChangeType(ValR(fg(e.Row, e.Col)), p.PropertyType)
        End If
        p.SetValue(o, nuovo)
        If TypeOf o Is IConFaseDoppia AndAlso o.FaseInizio > o.FaseFine Then
            p.SetValue(o, precedente)
            MessageBox.Show(Lr(1424, "La fase iniziale è maggiore della fase finale!"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            annullamenti.Push(Sub() p.SetValue(o, precedente))
        End If
        MostraRiga(e.Row, Fase(nodoCorrente))
    End Sub

#End Region

    ''' <summary>
    ''' With edits, the data are marked as changed; when results exist the user is asked first, and a
    ''' refusal keeps the window open.
    ''' </summary>
    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        If annullamenti.Count > 0 AndAlso Not MdiForm1.gestoreFileCorrente.FileModificato_ConCheckRisultati() Then Exit Sub
        annullamenti.Clear()
        DialogResult = DialogResult.OK
    End Sub

    Private Sub Form_Dati_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        While annullamenti.Count > 0
            annullamenti.Pop().Invoke()
        End While
    End Sub

End Class
