Option Strict Off
Option Explicit On


Imports System.Linq

''' <summary>
''' Holds the whole project state as module-level fields shared by the program. Clear resets it when
''' a project is closed or a new one is started.
''' </summary>
Public Module Module_Dati

    '-----------------------DATI GENERALI PROGETTO-------------------------------------
    Public datiGenerali As New Settaggi_DatiGeneraliProgetto
    '-----------------------GESTORE CURVE DI DECADIMENTO------------------------------
    Public gestoreCurveDecadimento As New GestoreDatabaseCurve
    '-----------------------MATERIALI--------------------------------------------------
    Public materiali As New List(Of Materiale)          'tutti i materiali del terreno (Mohr e NonLineare)
    Public materialiBeam As New List(Of MaterialeBeam)  'tutti i materiali di tipo Beam

    '-----------------------MESH CLASS----------------------------------------------
    Public mesh As MeshClass
    Public LSB As Integer
    '-------------------------------------------------------------------------------

    Public Enum Metodi
        GaussBandwidth
        CholeskySkyline
    End Enum
    '-----------------------GEOMETRIA--------------------------------------------------
    Public nodi As New List(Of PointF) 'tutti i nodi
    Public elementiPiani As New List(Of ElementoPiano) 'tutti gli elementi piani
    Public fasi As New List(Of Fase) 'tutte le fasi di calcolo

    '-----------------------OGGETTI NON GEOMETRICI E CONDIZIONI DI VINCOLO-------------
    Public geosintetici As New List(Of Geosintetico)
    Public chiodi As New List(Of Chiodo)
    Public elementiLineari As New List(Of ElementoLineare)        'BP, Surface Line e membrane
    Public nodiFissi As New List(Of NodoFisso)
    Public vincoliIdraulici As New List(Of VincoloIdraulico)      'Linee o gruppi di nodi con pressione idraulica imposta a zero (drenante)
    Public spostamentiAssegnati As New List(Of SpostamentoAssegnato)
    Public molleElastiche As New List(Of MollaElastica)
    Public stagedAnalysis As New List(Of Boolean)
    '-----------------------CARICHI--------------------------------------------------
    Public carichiNodali As New List(Of CaricoNodale)           'Carichi concentrati nodali
    Public carichiDistribuiti As New List(Of CaricoDistribuito) 'Carichi distribuiti
    Public carichiGravitazionali As New List(Of Boolean())      'carichi gravitazionali
    Public carichiIdraulici As New List(Of CaricoIdraulico)     'carichi idraulici
    '----------------------------------------------------------------------------------
    
    
    '-----------------------GROUND WATER TABLE----------------------------------------
    Public falda As New List(Of NodoFalda)
    '----------------------------------------------------------------------------------

    '-----------------------CONDIZIONI DINAMICHE--------------------------------------
    Public accelerogrammi As New List(Of Accelerogramma)        'Accelerogrammi caricati
    Public nodiMonitorizzati As New List(Of Integer)            'Nodi monitorizzati
    Public accelerazioniAssegnate As New List(Of AccelerazioneAssegnata) 'Assegnazione nodale delle accelerazioni
    Public contorniSmorzanti As New List(Of ContornoSmorzante) 'Array che definisce gli elementi lineari utilizzati come smorzatori a terra
    Public carichiDinamici As New List(Of CaricoDinamico)

    '-----------------------SETTAGGI DELLE VARIE FASI---------------------------------
    Public settaggi_FormAnalisiLineare As New Settaggi_FormAnalisiLineare
    Public settaggi_FormAnalisiNonLineare As New Settaggi_FormAnalisiNonLineare
    Public settaggi_FormAnalisiConFalda As New Settaggi_FormAnalisiConFalda
    Public settaggi_FormAnalisiModale As New Settaggi_FormAnalisiModale
    Public settaggi_FormAnalisiRispostaSismica As New Settaggi_FormAnalisiRispostaSismica
    '------------------------------------------------------------------------------
    Public opzioniDisegno As New OpzioniDisegnoLavagna
    '-----------------------RISULTATI ---------------------------------
    Public risultati As RisultatiEstesi
    '----------------------------------------------------------------------------------
    Public Const NMODI_AnalisiGenerica As Integer = 6
    Public backup_Frm_GroundWaterTable_VSFlexGrid2(,) As Object 'backup della griglia della Ground Water Table (GWT) 
    Public backup_frm_Displacements_VSFlexGrid2(,) As Object    'backup della griglia degli spostamenti applicati (BC)
    Public Enum StressGeostatici
        Nessuno
        FEM
        K0
    End Enum
    Public Enum StatoRegione
        Attiva
        Inattiva
        Scavata
    End Enum


    ''' <summary>
    ''' Lists are emptied in place, so any other reference to the same list sees it empty. Settings
    ''' objects are replaced, so a reference taken earlier still points at the old settings.
    ''' </summary>
    Friend Sub Clear()

        datiGenerali = New Settaggi_DatiGeneraliProgetto
        ' The curve manager is reloaded rather than replaced, so references to it stay valid.
        gestoreCurveDecadimento.CaricaDatabase(False)
        materiali.Clear()
        materialiBeam.Clear()
        mesh = Nothing
        ' Assigning Nothing to an Integer stores 0.
        LSB = Nothing
        nodi.Clear()
        elementiPiani.Clear()
        fasi.Clear()
        geosintetici.Clear()
        chiodi.Clear()
        elementiLineari.Clear()
        nodiFissi.Clear()
        vincoliIdraulici.Clear()
        spostamentiAssegnati.Clear()
        molleElastiche.Clear()
        stagedAnalysis.Clear()
        carichiNodali.Clear()
        carichiDistribuiti.Clear()
        carichiGravitazionali.Clear()
        carichiIdraulici.Clear()
        falda.Clear()
        accelerogrammi.Clear()
        nodiMonitorizzati.Clear()
        accelerazioniAssegnate.Clear()
        contorniSmorzanti.Clear()
        carichiDinamici.Clear()
        settaggi_FormAnalisiLineare = New Settaggi_FormAnalisiLineare
        settaggi_FormAnalisiNonLineare = New Settaggi_FormAnalisiNonLineare
        settaggi_FormAnalisiConFalda = New Settaggi_FormAnalisiConFalda
        settaggi_FormAnalisiRispostaSismica = New Settaggi_FormAnalisiRispostaSismica
        settaggi_FormAnalisiModale = New Settaggi_FormAnalisiModale
        opzioniDisegno = New OpzioniDisegnoLavagna
        risultati = Nothing
        'Backup griglie
        backup_Frm_GroundWaterTable_VSFlexGrid2 = Nothing
        backup_frm_Displacements_VSFlexGrid2 = Nothing

    End Sub
    ''' <summary>
    ''' In the trial version only the first accelerogram is kept, and any further ones are removed
    ''' from the end. The registration check runs only when there is more than one accelerogram.
    ''' </summary>
    Public Sub ApplicaLimiteAccelerogrammiVersioneProva()
        If Not accelerogrammi Is Nothing Then
            If accelerogrammi.Count > 1 Then
                If ClassRegistrazione.VersioneDiprovaGPA_WP(Lr(1647, "")) Then
                    While accelerogrammi.Count > 1
                        accelerogrammi.RemoveAt(accelerogrammi.Count - 1)
                    End While
                End If
            End If
        End If
    End Sub

    Friend Sub RicalcolaTributaryLengthAccelerazioni()
        RicalcolaTributaryLength(accelerazioniAssegnate)
    End Sub
    Friend Sub RicalcolaTributaryLengthContorniSmorzanti()
        RicalcolaTributaryLength(contorniSmorzanti)
    End Sub
    ''' <summary>
    ''' The parameter is untyped and Option Strict is Off, so the call is late-bound. Each item must
    ''' expose NodeId and TributaryLength and allow access by index. A mismatch fails at
    ''' run time, not at compile time. Every NodeId must be a valid index into nodi.
    ''' </summary>
    Private Sub RicalcolaTributaryLength(ByVal datiPartenza)
        Dim x, xp, d, dp As Single
        Dim listaId As New List(Of Integer)
        For Each rw In datiPartenza
            listaId.Add(rw.NodeId)
        Next
        ' Each node gets half the distance to its nearest neighbour on one side plus half the
        ' distance to its nearest on the other. For nodes at X = 0, 2, 6 with Y = 0 the results
        ' are 1, 3 and 2. The cost is quadratic in the number of nodes.
        For i = 0 To listaId.Count - 1
            'calcolo la distanza minima coi nodi a droita
            x = Single.MaxValue
            dp = Single.MaxValue
            For j = 0 To listaId.Count - 1
                If j <> i Then

                    ' The two tests are exact complements, so every other node falls on exactly
                    ' one side. The side is chosen by X and by |Y|, but the distance uses signed
                    ' Y. A node at identical coordinates lands in the x group with distance 0.
                    If nodi(listaId(i)).X - nodi(listaId(j)).X < 0 Or Math.Abs(nodi(listaId(i)).Y) - Math.Abs(nodi(listaId(j)).Y) < 0 Then
                        d = Math.Sqrt((nodi(listaId(i)).X - nodi(listaId(j)).X) ^ 2 + (nodi(listaId(i)).Y - nodi(listaId(j)).Y) ^ 2)
                        If d < dp Then dp = d
                    End If
                    If nodi(listaId(i)).X - nodi(listaId(j)).X >= 0 And Math.Abs(nodi(listaId(i)).Y) - Math.Abs(nodi(listaId(j)).Y) >= 0 Then
                        xp = Math.Sqrt((nodi(listaId(i)).X - nodi(listaId(j)).X) ^ 2 + (nodi(listaId(i)).Y - nodi(listaId(j)).Y) ^ 2)
                        If xp < x Then x = xp
                    End If
                End If
            Next
            Dim nodoId = CShort(listaId(i))
            ' When a side has no node it contributes zero, so an end node gets half of its only
            ' gap.
            If dp = Single.MaxValue Then dp = 0
            If x = Single.MaxValue Then x = 0
            ' The index i matches datiPartenza because listaId was filled in enumeration order.
            datiPartenza(i).TributaryLength = x / 2 + dp / 2
        Next
    End Sub
End Module
