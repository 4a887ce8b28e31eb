' Loads a saved project into the main form's shared state by reading a strictly line-based text
' file from top to bottom. ApriProgetto first offers to save pending changes, gets a path from the
' caller or an open dialog, and resets the project with NuovoProgetto. It then fills the decay
' curves, materials, mesh, model entities, loads, accelerograms, analysis settings, drawing
' options and optional results in the same fixed order the file holds them. Each section starts
' with a title line that is discarded, and most go on with a count line. Any exception during
' parsing is reported and the project is reset; only a full read records the path as the current
' file.
Imports System.Runtime.CompilerServices
Imports Dormeto.PdfUtils
Imports DalroDex.Geometria

Partial Public Class MdiForm1
    Inherits Form


    ''' <summary>
    ''' Opens a project either from the given path or, when path is Nothing, from a file the user
    ''' picks; mainFolder only changes where the dialog starts.
    ''' </summary>
    Private Sub ApriProgetto(Optional mainFolder As Boolean = False, Optional path As String = Nothing)

        ' Runs before anything else, so declining to discard pending changes leaves the current
        ' project untouched.
        If CheckSalvataggioModifiche() = False Then Exit Sub

        If path Is Nothing Then
            Using salva_dialog As New OpenFileDialog
                With salva_dialog
                    .Filter = filtroApriSalva

                    If mainFolder Then
                        ' The dialog starts in the examples subfolder only when mainFolder is
                        ' True; otherwise the dialog chooses its own starting folder.
                        .InitialDirectory = IO.Path.Combine(GetPercorsoSottocartella(sf(127864)), ExamplesFolder)
                    End If

                    If .ShowDialog() = DialogResult.OK Then
                        path = .FileName
                        ' Only a path chosen in the dialog is added to the recent list; a path
                        ' passed in by the caller is not.
                        AggiungiRecente(path)
                    Else
                        ' Cancelling returns before NuovoProgetto, so the open project is kept.
                        Exit Sub
                    End If
                End With
            End Using
        End If

        ' Called outside the Try, before reading starts; every section below appends with Add, so
        ' the shared collections start from the state NuovoProgetto leaves them in.
        NuovoProgetto(False, False)

        ' From here on every read depends on position: one line too many or too few in any section
        ' shifts every later field, and the resulting parse or index errors land in the Catch
        ' below.
        Try
            Using reader As New CustomStreamReader(path)
                Dim contenutoTemp As String

                Dim arr() As String
                Dim statoRegione() As StatoRegione

                ' The header line is read but its content is not checked.
                contenutoTemp = reader.ReadLine ' intestazione

                ' The version drives later branches: files below version 4 have no tributary
                ' length fields and get their results dropped in some cases, and the version is
                ' also passed to RisultatiEstesi.ApriRisultati.
                Dim versione = CInt(ValR(reader.ReadLine))

                ' Thrown inside the Try, so an unsupported version is reported through the same
                ' message box as any other read error.
                If versione < 1 Then Throw New Exception(sf(127843)) ' versione non supportata

                contenutoTemp = reader.ReadLine ' settaggi dati generali
                datiGenerali = New Settaggi_DatiGeneraliProgetto With {
                    .Progettista = reader.ReadLine,
                    .Descrizione = reader.ReadLine,
                    .Luogo = reader.ReadLine
                }

                Dim data As Date
                ' The date is parsed with the invariant culture and the exact format from
                ' sf(127763); if the line does not match, the project date falls back to the
                ' current date and time rather than failing the load.
                If Date.TryParseExact(reader.ReadLine, sf(127763), System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, data) Then
                    datiGenerali.Data = data.Date
                Else
                    datiGenerali.Data = Date.Now
                End If

                ' The curve list is cleared explicitly here, so only curves from the file plus
                ' what CaricaDatabase adds are present afterwards.
                gestoreCurveDecadimento.Curve.Clear()

                Dim contenutoFileDB As New List(Of String)

                contenutoTemp = reader.ReadLine ' 1) curve di decadimento
                ' In a VB For loop the upper bound is evaluated once, so the count line is read
                ' exactly once before the loop body runs; a count of 0 skips the section and reads
                ' no further lines.
                For j As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    Dim line As String = reader.ReadLine

                    ' A curve name line that contains the sf(127748) text is kept raw in
                    ' contenutoFileDB and then stripped of that text before it names the curve;
                    ' that list is later handed to LeggiMaterialeDaFile.
                    If line.Contains(sf(127748)) Then
                        contenutoFileDB.Add(line)
                        line = line.Replace(sf(127748), "")
                    End If

                    Dim curva As New CurvaDecadimento(line)

                    ' Each point line is split on sf(127748) and must have at least three fields;
                    ' a shorter line raises an index error that aborts the whole load.
                    For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                        arr = reader.ReadLine.Split(sf(127748))
                        curva.AddValue(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)))
                    Next

                    ' A single invalid curve rejects the entire file, not just that curve.
                    If Not curva.CheckValidity() Then Throw New Exception(sf(127750)) ' curva non valida

                    gestoreCurveDecadimento.Curve.Add(curva)
                Next

                ' Called only after all curves from the file are in the list.
                gestoreCurveDecadimento.CaricaDatabase(True)

                contenutoTemp = reader.ReadLine ' 2) materiali
                For j As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    ' The reader is passed along, so LeggiMaterialeDaFile consumes the exact
                    ' number of lines of one material and leaves the stream at the next entry.
                    materiali.Add(Form_ArchivioMateriali.LeggiMaterialeDaFile(reader, contenutoFileDB))
                Next

                ' Checked after all materials are read: every material's DynamicProperties must
                ' match the name of a curve loaded above, otherwise the load fails.
                For Each m As Materiale In materiali
                    If gestoreCurveDecadimento.GetCurveFromName(m.DynamicProperties) Is Nothing Then Throw New Exception(sf(127805)) ' curva decadimento non esistente
                Next

                contenutoTemp = reader.ReadLine ' 3) materiali beam
                For j As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    materialiBeam.Add(Form_ArchivioMateriali.LeggiMaterialeBeamDaFile(reader))
                Next

                contenutoTemp = reader.ReadLine ' 4) mesh 
                ' The mesh section is only present when this line equals sf(127959); otherwise no
                ' further lines are consumed and the next line read is the title of section 5.
                If reader.ReadLine = sf(127959) Then
                    Dim tempPoints As New List(Of PointF)
                    Dim tempRegions As New List(Of Regione)

                    ' Points come first with their own count, then regions with theirs; both are
                    ' read through the Form_GenerazioneMesh helpers, which advance the shared
                    ' reader.
                    For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                        tempPoints.Add(Form_GenerazioneMesh.LeggiPuntoDaFile(reader))
                    Next

                    For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                        tempRegions.Add(Form_GenerazioneMesh.LeggiRegioneDaFile(reader))
                    Next

                    ' The mesh and element types are stored as integers and converted to the enums
                    ' without any range check.
                    Dim type As MeshClass.MeshTypes = CInt(ValR(reader.ReadLine))
                    Dim elementType As MeshClass.ElementTypes = CInt(ValR(reader.ReadLine))

                    Dim maxLenght As Single = ValR(reader.ReadLine)
                    Dim min_DivisioniTriangoloOttimale As Integer = CInt(ValR(reader.ReadLine))

                    Dim raster As ImmagineRaster = Nothing

                    ' When the raster flag is 1, three more lines follow: an offset with two
                    ' fields, a scale, and the image bytes as one Base64 line; a malformed Base64
                    ' line throws and aborts the load.
                    If ValR(reader.ReadLine) = 1 Then ' esiste un'immagine raster per la mesh
                        arr = reader.ReadLine.Split(sf(127748))
                        Dim d As New PointF(CSng(ValR(arr(0))), CSng(ValR(arr(1))))
                        Dim s As Single = CSng(ValR(reader.ReadLine))
                        Dim bytes = Convert.FromBase64String(reader.ReadLine)
                        raster = New ImmagineRaster(d, s, bytes)
                    End If

                    ' The mesh is rebuilt from the read values only in the branch where the
                    ' section is present.
                    mesh = New MeshClass(tempPoints, tempRegions, type, elementType, maxLenght, min_DivisioniTriangoloOttimale, raster)
                End If

                contenutoTemp = reader.ReadLine ' 5) Livello di Sovra resistenza della bedrock

                LSB = CInt(ValR(reader.ReadLine))

                contenutoTemp = reader.ReadLine ' 6) nodi
                ' Nodes use the same point format as the mesh points above.
                For j As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    nodi.Add(Form_GenerazioneMesh.LeggiPuntoDaFile(reader))
                Next

                contenutoTemp = reader.ReadLine ' 7) elementi piani 
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))

                    ' The first field picks the element shape: 3 uses fields 1 to 5, while any
                    ' other value, for example 6, uses fields 1 to 8, so such a line needs at
                    ' least nine fields.
                    If CInt(ValR(arr(0))) = 3 Then
                        elementiPiani.Add(New ElementoPiano(ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4)), ValR(arr(5))))
                    Else
                        elementiPiani.Add(New ElementoPiano(ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4)), ValR(arr(5)), ValR(arr(6)), ValR(arr(7)), ValR(arr(8))))
                    End If
                Next

                contenutoTemp = reader.ReadLine ' 8) fasi
                For j As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    ' ReDim without Preserve allocates a new array on each pass, so each Fase
                    ' keeps its own state array; its length equals the number of fields on that
                    ' phase's line.
                    ReDim statoRegione(arr.Count - 1)

                    For k As Integer = 0 To statoRegione.Length - 1
                        statoRegione(k) = CInt(ValR(arr(k)))
                    Next

                    fasi.Add(New Fase(statoRegione))
                Next

                contenutoTemp = reader.ReadLine ' 9) geosintetici 
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    geosintetici.Add(New Geosintetico(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4))))
                Next

                contenutoTemp = reader.ReadLine ' 10) chiodi
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    chiodi.Add(New Chiodo(ValR(arr(0)), New PointF(CSng(ValR(arr(1))), CSng(ValR(arr(2)))), ValR(arr(3)), New PointF(CSng(ValR(arr(4))), CSng(ValR(arr(5)))), ValR(arr(6)), ValR(arr(7)), ValR(arr(8)), ValR(arr(9))))
                Next


                contenutoTemp = reader.ReadLine ' 11) elementi lineari
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    elementiLineari.Add(New ElementoLineare(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4))))
                Next

                contenutoTemp = reader.ReadLine ' 12) nodi fissi
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    ' Fields 1 and 2 become booleans by comparison with 1; fields 0, 3 and 4 are
                    ' passed as numbers.
                    nodiFissi.Add(New NodoFisso(ValR(arr(0)), ValR(arr(1)) = 1, ValR(arr(2)) = 1, ValR(arr(3)), ValR(arr(4))))
                Next

                contenutoTemp = reader.ReadLine ' 13) vincoli idraulici
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    vincoliIdraulici.Add(New VincoloIdraulico(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4))))
                Next

                contenutoTemp = reader.ReadLine ' 14) spostamenti assegnati
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    ' Fields 1 and 3 are flags compared with 1, and the remaining five fields are
                    ' numeric.
                    spostamentiAssegnati.Add(New SpostamentoAssegnato(ValR(arr(0)), ValR(arr(1)) = 1, ValR(arr(2)), ValR(arr(3)) = 1, ValR(arr(4)), ValR(arr(5)), ValR(arr(6))))
                Next

                contenutoTemp = reader.ReadLine ' 15) molle elastiche
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    molleElastiche.Add(New MollaElastica(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4))))
                Next

                contenutoTemp = reader.ReadLine ' 16) staged analysis
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    ' Only the first field of each line is used; each entry is a single flag.
                    stagedAnalysis.Add(ValR(arr(0)) = 1)
                Next

                contenutoTemp = reader.ReadLine ' 17) carichi nodali 
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    carichiNodali.Add(New CaricoNodale(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4))))
                Next

                contenutoTemp = reader.ReadLine ' 18) carichi distribuiti  
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    carichiDistribuiti.Add(New CaricoDistribuito(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4)), ValR(arr(5)), ValR(arr(6))))
                Next

                ' Gravity loads are nested: for each entry, a phase count line is followed by one
                ' line per phase holding a single flag.
                contenutoTemp = reader.ReadLine ' 18) carichi gravitazionali

                For j As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    Dim numFasi As Integer = ValR(reader.ReadLine)
                    ' With numFasi equal to 0 the declaration gives an empty array and the inner
                    ' loop reads nothing, so the entry adds no lines.
                    Dim temp(numFasi - 1) As Boolean

                    For k As Integer = 0 To numFasi - 1
                        ' Only "True" (which ValR reads as 1) or the value 1 reads as True. Anything
                        ' else is False. The same rule applies to every "= 1" flag in this method.
                        temp(k) = ValR(reader.ReadLine) = 1
                    Next

                    carichiGravitazionali.Add(temp)
                Next

                contenutoTemp = reader.ReadLine ' 19) carichi idraulici
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    carichiIdraulici.Add(New CaricoIdraulico(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3))))
                Next

                contenutoTemp = reader.ReadLine ' 20) falda
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    falda.Add(New NodoFalda(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3))))
                Next

                contenutoTemp = reader.ReadLine ' 21) accelerogrammi

                Dim acc As Accelerogramma
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    ' Each accelerogram opens with its own title line, which is discarded like the
                    ' section titles.
                    contenutoTemp = reader.ReadLine
                    acc = New Accelerogramma
                    acc.Nome = reader.ReadLine
                    acc.Passo = CSng(ValR(reader.ReadLine))
                    acc.GroundAcceleration_PGA = CSng(ValR(reader.ReadLine))
                    acc.PGA_Time = CSng(ValR(reader.ReadLine))
                    ' Quante sets both array sizes; each sample line holds a time and an
                    ' acceleration split on sf(127748). With Quante equal to 3, three lines are
                    ' read and both arrays get three values at indexes 0 to 2.
                    Dim Quante As Integer = CInt(ValR(reader.ReadLine))
                    Dim ValoriT(Quante - 1) As Single
                    Dim ValoriA(Quante - 1) As Single

                    For k As Integer = 0 To Quante - 1
                        arr = reader.ReadLine.Split(sf(127748))
                        ValoriT(k) = ValR(arr(0))
                        ValoriA(k) = ValR(arr(1))
                    Next
                    acc.AccelerogramTime = ValoriT
                    acc.GroundAcceleration = ValoriA
                    accelerogrammi.Add(acc)
                Next

                ' Called only after every accelerogram from the file is in the list and before the
                ' monitored nodes are read.
                ApplicaLimiteAccelerogrammiVersioneProva()

                contenutoTemp = reader.ReadLine ' 22) nodi monitorizzati
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    ' Each monitored node takes one line holding a single number.
                    nodiMonitorizzati.Add(ValR(reader.ReadLine))
                Next

                contenutoTemp = reader.ReadLine ' 23) accelerazioni assegnate
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    accelerazioniAssegnate.Add(New AccelerazioneAssegnata(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4))))

                    ' From version 4 on, a sixth field holds the tributary length; Last refers to
                    ' the item just added on the line above.
                    If versione >= 4 Then accelerazioniAssegnate.Last.TributaryLength = CSng(ValR(arr(5)))
                Next

                ' For older files the tributary lengths are recomputed once, after the full list
                ' is read, instead of per item.
                If versione < 4 Then Module_Dati.RicalcolaTributaryLengthAccelerazioni()

                contenutoTemp = reader.ReadLine ' 24) contorni smorzanti
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    contorniSmorzanti.Add(New ContornoSmorzante(CInt(ValR(arr(0))), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4)), ValR(arr(5))))
                    ' Same versioning as the assigned accelerations: the seventh field exists only
                    ' from version 4 on.
                    If versione >= 4 Then contorniSmorzanti.Last.TributaryLength = CSng(ValR(arr(6)))
                Next

                ' Recomputed only for files below version 4, after all damping boundaries are
                ' loaded.
                If versione < 4 Then Module_Dati.RicalcolaTributaryLengthContorniSmorzanti()


                contenutoTemp = reader.ReadLine ' 25) carichi dinamici
                For i As Integer = 0 To CInt(ValR(reader.ReadLine)) - 1
                    arr = reader.ReadLine.Split(sf(127748))
                    carichiDinamici.Add(New CaricoDinamico(ValR(arr(0)), ValR(arr(1)), ValR(arr(2)), ValR(arr(3)), ValR(arr(4))))
                Next

                ' A new settings object replaces the previous one, so no linear analysis option
                ' from the old project survives.
                contenutoTemp = reader.ReadLine ' 26) settaggi ANALISI lineare
                ' Eleven lines in this exact order. Booleans are stored as True or False.
                Module_Dati.settaggi_FormAnalisiLineare = New Settaggi_FormAnalisiLineare With {
                    .StatoElemento = CInt(ValR(reader.ReadLine)),
                    .MetodoSoluzione = CInt(ValR(reader.ReadLine)),
                    .StressRecovery = CInt(ValR(reader.ReadLine)),
                    .TensioniMedieInterfaccia = ValR(reader.ReadLine) = 1,
                    .AcquaDelTerreno = CInt(ValR(reader.ReadLine)),
                    .TensioneGeostaticaIniziale = CInt(ValR(reader.ReadLine)),
                    .ReimpostaSpostamentiNulli = ValR(reader.ReadLine) = 1,
                    .ValutazioneForzeSismiche = CInt(ValR(reader.ReadLine)),
                    .Kh = ValR(reader.ReadLine),
                    .Kv = ValR(reader.ReadLine),
                    .FormeModali = CInt(ValR(reader.ReadLine))
                }

                contenutoTemp = reader.ReadLine ' 27) settaggi ANALISI NON lineare
                ' Twenty-six lines follow in this exact order; flags are compared with 1, counts
                ' and choices go through CInt, and tolerances and factors are kept as read.
                Module_Dati.settaggi_FormAnalisiNonLineare = New Settaggi_FormAnalisiNonLineare With {
                    .TipoAnalisi = CInt(ValR(reader.ReadLine)),
                    .TipoAnalisiFattSicurezza = CInt(ValR(reader.ReadLine)),
                    .ControlloAnalisi = CInt(ValR(reader.ReadLine)),
                    .StressRecovery = CInt(ValR(reader.ReadLine)),
                    .TensioniMedieInterfaccia = ValR(reader.ReadLine) = 1,
                    .IncrementiDiCarico = ValR(reader.ReadLine),
                    .NumeroMassimoIterazioni = CInt(ValR(reader.ReadLine)),
                    .TolleranzaConvergenza = ValR(reader.ReadLine),
                    .MassimoNumeroPassi = CInt(ValR(reader.ReadLine)),
                    .FattoreSicurezzaIniziale = ValR(reader.ReadLine),
                    .AggiustamentoAutomaticoFattoreCarico = ValR(reader.ReadLine) = 1,
                    .NumIterazioniDesiderato = CInt(ValR(reader.ReadLine)),
                    .AggiornamentoMatriceRigidezza = CInt(ValR(reader.ReadLine)),
                    .TipoRigidezzaTangente = CInt(ValR(reader.ReadLine)),
                    .MohrCoulomb = CInt(ValR(reader.ReadLine)),
                    .VonMisses = CInt(ValR(reader.ReadLine)),
                    .TolleranzaErrore = ValR(reader.ReadLine),
                    .MassimoNumeroIterazioniPassoPlastico = CInt(ValR(reader.ReadLine)),
                    .AcquaDelTerreno = CInt(ValR(reader.ReadLine)),
                    .TensioneGeostaticaIniziale = CInt(ValR(reader.ReadLine)),
                    .ReimpostaSpostamentiNulli = ValR(reader.ReadLine) = 1,
                    .FaseIniziale = CInt(ValR(reader.ReadLine)),
                    .ValutazioneForzeSismiche = CInt(ValR(reader.ReadLine)),
                    .Kh = ValR(reader.ReadLine),
                    .Kv = ValR(reader.ReadLine),
                    .FormeModali = CInt(ValR(reader.ReadLine))
                }

                contenutoTemp = reader.ReadLine ' 28) settaggi ANALISI CON FALDA
                ' Seven lines; the two air element options are flags and the rest are numeric.
                Module_Dati.settaggi_FormAnalisiConFalda = New Settaggi_FormAnalisiConFalda With {
                    .Tipologia = CInt(ValR(reader.ReadLine)),
                    .PesoUnitVolumeFluido = ValR(reader.ReadLine),
                    .PenalValoreBCElemNonLineare = ValR(reader.ReadLine),
                    .TipoCalcolo = CInt(ValR(reader.ReadLine)),
                    .NonLinearAirElements = ValR(reader.ReadLine) = 1,
                    .TrueAirElements = ValR(reader.ReadLine) = 1,
                    .NumeroIterazioni = CInt(ValR(reader.ReadLine))
                }

                contenutoTemp = reader.ReadLine ' 29) settaggi ANALISI MODALE
                ' Unlike the other settings sections, this one writes into the existing object, so
                ' any property not read here keeps its previous value.
                With Module_Dati.settaggi_FormAnalisiModale
                    .NumeroFormeModali = CInt(ValR(reader.ReadLine))
                    .MassimoNumeroIterazioni = CInt(ValR(reader.ReadLine))
                    .TolleranzaIterazioni = ValR(reader.ReadLine)
                    .TipoMatriceMassa = CInt(ValR(reader.ReadLine))
                    .StatoElemento = CInt(ValR(reader.ReadLine))
                    .TipoSpettro = CInt(ValR(reader.ReadLine))
                    .SpettroRispostaElastico = CInt(ValR(reader.ReadLine))
                    .TipoTerreno = CInt(ValR(reader.ReadLine))
                    .F0 = ValR(reader.ReadLine)
                    .SsSsT_SoilFactor = ValR(reader.ReadLine)
                    .TB = ValR(reader.ReadLine)
                    .TC = ValR(reader.ReadLine)
                    .TD = ValR(reader.ReadLine)
                    .Csi_ViscousDampingFactor = ValR(reader.ReadLine)
                    .Ag_DesignAg = ValR(reader.ReadLine)
                    .Fase = CInt(ValR(reader.ReadLine))
                End With

                contenutoTemp = reader.ReadLine ' 30) settaggi ANALISI RISPOSTA SISMICA
                ' Twenty-one lines; tolerances and factors are narrowed to Single with CSng, and
                ' the last three lines are flags.
                Module_Dati.settaggi_FormAnalisiRispostaSismica = New Settaggi_FormAnalisiRispostaSismica With {
                    .TipoAnalisi = CInt(ValR(reader.ReadLine)),
                    .Smorzamento = CInt(ValR(reader.ReadLine)),
                    .NumeroSmorzamento = CInt(ValR(reader.ReadLine)),
                    .TolleranzaAnalisiSismica = CSng(ValR(reader.ReadLine)),
                    .NumeroIterazioniAnalisiSismica = CInt(ValR(reader.ReadLine)),
                    .CoefRidDef = CSng(ValR(reader.ReadLine)),
                    .AggiornFrequenzaOgniIterazione = ValR(reader.ReadLine) = 1,
                    .TipoMatriceMassa = CInt(ValR(reader.ReadLine)),
                    .TolleranzaMatriceMassa = CSng(ValR(reader.ReadLine)),
                    .NumeroIterazioniMatriceMassa = CInt(ValR(reader.ReadLine)),
                    .Theta = CSng(ValR(reader.ReadLine)),
                    .MassaRayleigh = CSng(ValR(reader.ReadLine)),
                    .RigidezzaRayleigh = CSng(ValR(reader.ReadLine)),
                    .Beta = CSng(ValR(reader.ReadLine)),
                    .Gamma = CSng(ValR(reader.ReadLine)),
                    .TipoInputSismico = CInt(ValR(reader.ReadLine)),
                    .MaterialeBedrock = CInt(ValR(reader.ReadLine)),
                    .PenalitMassa = CSng(ValR(reader.ReadLine)),
                    .SenzaSpostamentiRigidi = ValR(reader.ReadLine) = 1,
                    .SpostamentiEVelocitRelativi = ValR(reader.ReadLine) = 1,
                    .ReazioneSupporti = ValR(reader.ReadLine) = 1
                }

                ' This section has no count line: it is a fixed list of flags, OLE colors and
                ' sizes that must match the writer line for line.
                contenutoTemp = reader.ReadLine ' settaggi opzioni disegno

                opzioniDisegno = New OpzioniDisegnoLavagna
                With opzioniDisegno
                    .OD_Nodi = ValR(reader.ReadLine) = 1
                    .OD_TestiNodi = ValR(reader.ReadLine) = 1
                    .OD_ElementiPiani = ValR(reader.ReadLine) = 1
                    .OD_TestiElementiPiani = ValR(reader.ReadLine) = 1
                    .OD_NodiFissi = ValR(reader.ReadLine) = 1
                    .OD_VincoliIdraulici = ValR(reader.ReadLine) = 1
                    .OD_SpostamentiAssegnati = ValR(reader.ReadLine) = 1
                    .OD_MolleElastiche = ValR(reader.ReadLine) = 1
                    .OD_AccelAssegnate = ValR(reader.ReadLine) = 1
                    .OD_ContSmorzanti = ValR(reader.ReadLine) = 1
                    .OD_Geosintetici = ValR(reader.ReadLine) = 1
                    .OD_Chiodi = ValR(reader.ReadLine) = 1
                    .OD_ElementiLineari = ValR(reader.ReadLine) = 1
                    .OD_CarichiNodali = ValR(reader.ReadLine) = 1
                    .OD_CarichiDistribuiti = ValR(reader.ReadLine) = 1
                    .OD_CarichiIdraulici = ValR(reader.ReadLine) = 1
                    .OD_CarichiDinamici = ValR(reader.ReadLine) = 1
                    .OD_Falda = ValR(reader.ReadLine) = 1
                    .OD_NodiMonitorizzati = ValR(reader.ReadLine) = 1
                    .OD_Regioni = ValR(reader.ReadLine) = 1
                    ' ColorTranslator.FromOle reads the integer as an OLE color with red in the
                    ' low byte, so 255 becomes pure red.
                    .ColoreNodiFissi = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreSpostamentiAssegnati = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreMolleElastiche = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreAccelerazioniAssegnate = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreContorniSmorzanti = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreVincoliIdraulici = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreCarichiNodali = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreCarichiDistribuiti = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreCarichiDinamici = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreCarichiIdraulici = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .ColoreNodimonitorizzati = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .AltezzaTesti = ValR(reader.ReadLine)
                    .DimensionePunti = ValR(reader.ReadLine)
                    .LunghezzaFrecce = ValR(reader.ReadLine)
                    .GrandezzaFrecce = ValR(reader.ReadLine)
                    .FattoreCarichiDistribuiti = ValR(reader.ReadLine)
                    .PlotResult_NumeroLivelli = CInt(ValR(reader.ReadLine))
                    .PlotResult_Tipologia = CInt(ValR(reader.ReadLine))
                    .PlotResult_ZeroLevelValue = ValR(reader.ReadLine) = 1
                    .PlotResult_DisegnaPerimetro = ValR(reader.ReadLine) = 1
                    .PlotResult_DisegnaTriangoli = ValR(reader.ReadLine) = 1
                    .PlotResult_DisegnaValori = ValR(reader.ReadLine) = 1
                    .PlotResult_DisegnaAste = ValR(reader.ReadLine) = 1
                    .PlotResult_ColoreUP = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .PlotResult_ColoreCENTER = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .PlotResult_ColoreDOWN = ColorTranslator.FromOle(ValR(reader.ReadLine))
                    .PlotResult_ScalaVettori = ValR(reader.ReadLine)
                    .PlotResult_ScalaMeshDeformata = ValR(reader.ReadLine)
                    .PlotResult_DisegnaForzeInterne = ValR(reader.ReadLine) = 1
                    .PlotResult_ReazioniM = ValR(reader.ReadLine) = 1
                    .PlotResult_ReazioniT = ValR(reader.ReadLine) = 1
                    .PlotResult_ReazioniN = ValR(reader.ReadLine) = 1
                    .PlotResult_ElementiLineari = ValR(reader.ReadLine) = 1
                    .PlotResult_Chiodi = ValR(reader.ReadLine) = 1
                    .PlotResult_Ancoraggi = ValR(reader.ReadLine) = 1
                    .PlotResult_Geogriglie = ValR(reader.ReadLine) = 1
                    .Plot_Result_FattoreScalaForzeInterne = ValR(reader.ReadLine)
                    .Plot_Result_NumeroStazioni = CInt(ValR(reader.ReadLine))
                    .PlotResult_MostraElemSnervati = ValR(reader.ReadLine) = 1
                End With


                contenutoTemp = reader.ReadLine ' risultati
                ' A flag of 1 means results follow; ApriRisultati reads them from the same reader
                ' and gets the file version so it can match the older layouts.
                If ValR(reader.ReadLine) = 1 Then
                    risultati = RisultatiEstesi.ApriRisultati(versione, reader)
                End If

                ' For files below version 4, stored results are dropped when any assigned
                ' accelerations or damping boundaries exist, the two lists whose tributary lengths
                ' were recomputed above instead of read.
                If versione < 4 AndAlso risultati IsNot Nothing Then
                    If accelerazioniAssegnate.Count + contorniSmorzanti.Count > 0 Then
                        risultati = Nothing
                    End If
                End If

                reader.Close()
            End Using

            ' Runs only after the whole file has been read without an exception.
            CaricaFasiNellaRibbon()

            ' The current phase becomes the first one when phases exist, and -1 otherwise, so an
            ' empty phase list has no selected phase.
            If fasi.Count > 0 Then
                FaseCorrente = 0
            Else
                FaseCorrente = -1
            End If

            ' The drawing is refreshed before the zoom-all command runs, so the zoom works on the
            ' newly loaded model.
            Form_Disegno.Redraw(True)

            RibbonExecute(RB_ZoomAll, EventArgs.Empty)

            ' Set last, so the current file path changes only after a complete, successful load.
            gestoreFileCorrente.CurrentFile = path
        Catch ex As Exception
            MessageBox.Show(Lr(1064, sf(127953)) + Environment.NewLine + Environment.NewLine +
                            FormattaErrore(ex),
                            Lr(1011, sf(127977)), MessageBoxButtons.OK, MessageBoxIcon.Error)
            NuovoProgetto(True, True)
        End Try

    End Sub

End Class
