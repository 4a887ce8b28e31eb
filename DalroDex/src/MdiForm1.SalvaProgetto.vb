' Saves the whole open project to a line-based text file. The file is a fixed sequence of titled
' sections, each holding either a count followed by that many records or a fixed list of setting
' values, one per line. Record fields are joined with the one separator string sep, enums are
' written as integers, and flags as the words True or False. Data comes from module-level
' collections and settings objects and from helper writers on Form_ArchivioMateriali,
' Form_GenerazioneMesh and risultati, all appending to the same StreamWriter. On success the path
' becomes gestoreFileCorrente.CurrentFile; any exception is shown in a message box and the
' function returns False.
Imports System.IO
Imports Microsoft.Win32

Partial Public Class MdiForm1



    ''' <summary>Salva il progetto in formato .dalrodex</summary>
    ''' <param name="path">Se non specificato viene visualizzata finestra di dialogo</param>
    ''' <returns>Restituisce True in caso di successo</returns>
    Private Function SalvaProgetto(Optional path As String = Nothing) As Boolean
        ' A path that is Nothing, blank or under five characters after trimming opens the save
        ' dialog. For example "a.gf" has four characters, so it prompts, while "a.dalrodex" is used as
        ' given.
        If path Is Nothing OrElse path.Trim.Length < 5 Then 'Visualizza il dialog per la scelta del nome
            ' The Using block disposes the dialog whether the user confirms or cancels, and
            ' filtroApriSalva sets the file types it offers.
            Using openFile As New SaveFileDialog
                openFile.Filter = filtroApriSalva
                ' AggiungiRecente is called with the chosen path before anything is written, so it
                ' has already run if the write below fails.
                If openFile.ShowDialog = DialogResult.OK Then
                    path = openFile.FileName
                    AggiungiRecente(path)
                Else
                    ' Cancelling returns False before any file is opened, and CurrentFile is left
                    ' unchanged.
                    Return False
                End If
            End Using
        End If


        ' Any exception from here on, including one raised while opening the path or inside a
        ' helper writer, ends in the Catch below, so callers only ever see True or False.
        Try
            ' With append set to False, StreamWriter creates the file or truncates an existing one
            ' and writes from the start, using its default UTF-8 encoding.
            Using sw As StreamWriter = New StreamWriter(path, False)

                ' ver is written as the format number in the header and passed again to
                ' risultati.SalvaRisultati at the end, so the results block is written for the
                ' same format number.
                Dim ver As Integer = 6
                Dim sep As String = sf(127748) ' the field separator ApriProgetto splits on

                ' After the FileForm line and the format number, nothing in the file is tagged by
                ' field name, so the order of writes in this method is the file layout.
                sw.WriteLine("FileForm")
                sw.WriteLine(ver) 'Numero versione del formato
                sw.WriteLine("Dati GENERALI")
                Dim datiGen As Settaggi_DatiGeneraliProgetto = DalroDex.datiGenerali
                ' Each text field goes out with a single WriteLine, so a value must fit on one
                ' line to stay one line in the file.
                sw.WriteLine(datiGen.Progettista)
                sw.WriteLine(datiGen.Descrizione)
                sw.WriteLine(datiGen.Luogo)
                ' The date uses the reader's fixed pattern and the invariant culture, so it does not
                ' depend on the user's settings.
                sw.WriteLine(datiGen.Data.ToString(sf(127763), Globalization.CultureInfo.InvariantCulture))
                ' Setting the local to Nothing only clears this variable and leaves
                ' DalroDex.datiGenerali as it was.
                datiGen = Nothing

                sw.WriteLine("CURVE DECADIMENTO")
                Dim gdc As GestoreDatabaseCurve = DalroDex.gestoreCurveDecadimento
                ' Curve count first, then for each curve its name, its point count and one line
                ' per point.
                sw.WriteLine(gdc.Curve.Count)
                For Each c As CurvaDecadimento In gdc.Curve
                    sw.WriteLine(c.Name)
                    sw.WriteLine(c.Dynamic_EffectiveShearStrain.Count)

                    ' The loop bound comes from the strain list, so G_su_Gmax and
                    ' Dynamic_DampingRatio need at least as many entries, or the indexing throws
                    ' and the save fails. For example, a curve with three strains writes the count
                    ' 3 and then three lines, each holding strain, G/Gmax and damping joined by
                    ' sep.
                    For i As Integer = 0 To c.Dynamic_EffectiveShearStrain.Count - 1
                        sw.WriteLine(c.Dynamic_EffectiveShearStrain(i).ToString & sep & c.G_su_Gmax(i).ToString & sep & c.Dynamic_DampingRatio(i).ToString)
                    Next
                Next
                gdc = Nothing

                'Materiali
                sw.WriteLine("ARCHIVIO MATERIALI")
                ' Each material's lines are whatever Form_ArchivioMateriali.SalvaMaterialeSuFile
                ' writes, so the per-material layout is defined there.
                sw.WriteLine(materiali.Count)
                For Each mat As Materiale In materiali
                    Form_ArchivioMateriali.SalvaMaterialeSuFile(sw, mat)
                Next

                'Materiali beam
                sw.WriteLine("ARCHIVIO MATERIALI BEAM")
                ' Beam materials follow the same count-then-records pattern through
                ' SalvaMaterialeBeamSuFile.
                sw.WriteLine(materialiBeam.Count)
                For Each mat As MaterialeBeam In materialiBeam
                    Form_ArchivioMateriali.SalvaMaterialeBeamSuFile(sw, mat)
                Next

                'Mesh
                sw.WriteLine("MESH")
                ' Presence flag for the mesh, the marker ApriProgetto tests. When it is "False", no
                ' mesh data follows and the next line is the "ARCO SISMICO" title.
                sw.WriteLine(If(mesh IsNot Nothing, sf(127959), "False"))
                ' Points, regions, mesh settings and the image flag are written only when a mesh
                ' exists, matching the presence line above.
                If Not (mesh Is Nothing) Then
                    sw.WriteLine(mesh.Punti.Count)
                    For Each p As PointF In mesh.Punti
                        ' Mesh points use the same SalvaPuntoSuFile writer as the NODI section, so
                        ' both lists share one point layout.
                        Form_GenerazioneMesh.SalvaPuntoSuFile(sw, p)
                    Next

                    ' Regions follow the points with their own count, each written by
                    ' SalvaRegioneSuFile.
                    sw.WriteLine(mesh.Regioni.Count)
                    For Each r As Regione In mesh.Regioni
                        Form_GenerazioneMesh.SalvaRegioneSuFile(sw, r)
                    Next

                    ' MeshType and ElementType are stored as their integer enum values, so
                    ' renumbering those enums changes the meaning of files already saved.
                    sw.WriteLine(CInt(mesh.MeshType).ToString)
                    sw.WriteLine(CInt(mesh.ElementType).ToString)
                    sw.WriteLine(mesh.FattoreGradazione.ToString)
                    ' The gradation factor and the approximate element count are single values,
                    ' one per line.
                    sw.WriteLine(mesh.NElementiApprossimativo.ToString)

                    ' A True or False line marks the reference image; only after True do the
                    ' position, scale and image data lines follow.
                    If Not (mesh.ImmagineDiRiferimento Is Nothing) Then 'E' presente l'immagine di rif
                        sw.WriteLine("True")
                        With mesh.ImmagineDiRiferimento
                            ' X and Y share one line, joined by sep.
                            sw.WriteLine(.Posizione.X.ToString & sep & .Posizione.Y.ToString)
                            sw.WriteLine(.FattoreScala.ToString)

                            'Converto l'array di byte in una stringa in formato base64
                            Dim base64 As String = Convert.ToBase64String(.ImgData)
                            ' Convert.ToBase64String inserts no line breaks, so the image takes
                            ' exactly one line whatever its size; if ImgData is Nothing it throws
                            ' and the save ends in the Catch.
                            sw.WriteLine(base64)
                        End With
                    Else
                        sw.WriteLine("False")

                    End If
                End If

                'Arco Sismico
                sw.WriteLine("ARCO SISMICO")
                ' The seismic section is one line holding the text form of LSB.
                sw.WriteLine(LSB)

                'Nodi
                sw.WriteLine("NODI")
                ' Nodes use the same point writer as the mesh points, preceded by their count.
                sw.WriteLine(nodi.Count)
                For Each n As PointF In nodi
                    Form_GenerazioneMesh.SalvaPuntoSuFile(sw, n)
                Next

                'Elementi piani
                sw.WriteLine("ELEMENTI PIANI")
                ' One line per plane element, with the element count first.
                sw.WriteLine(elementiPiani.Count)
                For Each ep As ElementoPiano In elementiPiani
                    ' The node count comes first because elements may have different numbers of
                    ' nodes. For example, nodes 4, 7 and 9 with material 2 and region 1 give
                    ' 3, 4, 7, 9, 2 and 1 joined by sep.
                    sw.Write(ep.IdNodes.Count.ToString)
                    sw.Write(sep)
                    ' Every node id is followed by sep, so the material id comes straight after
                    ' the last node without an extra separator.
                    For Each id As Integer In ep.IdNodes
                        sw.Write(id.ToString)
                        sw.Write(sep)
                    Next
                    sw.Write(ep.IdMaterial.ToString)
                    sw.Write(sep)
                    ' The region id ends the record with WriteLine, which closes the element's
                    ' line.
                    sw.WriteLine(ep.IdRegione.ToString)
                Next

                'Fasi
                sw.WriteLine("FASI")
                sw.WriteLine(fasi.Count)
                ' States are written as integers, so the enum values behind StatiRegioni fix their
                ' meaning in the file.
                For Each f As Fase In fasi
                    ' One line per phase, with region states as integers joined by sep. A phase with no region states
                    ' writes no line at all, so the line count can then differ from the phase
                    ' count.
                    For i As Integer = 0 To f.StatiRegioni.Count - 1
                        ' sep separates fields throughout. Numbers use ToString with the current
                        ' culture, so a decimal comma never collides with the separator.
                        If i < f.StatiRegioni.Count - 1 Then sw.Write(CInt(f.StatiRegioni(i)).ToString & sep)
                        ' Only the last state ends the line. For states 0, 1 and 2 the first two
                        ' are each followed by sep and the 2 ends the line, with no trailing
                        ' separator.
                        If i = f.StatiRegioni.Count - 1 Then sw.WriteLine(CInt(f.StatiRegioni(i)).ToString)
                    Next
                Next

                sw.WriteLine("GEOSINTETICI")
                sw.WriteLine(geosintetici.Count)
                ' Each geosynthetic is one line: node A, node B, material, stage and the
                ' Comportamento value as an integer.
                For Each g As Geosintetico In geosintetici
                    sw.Write(g.IdNodeA.ToString)
                    sw.Write(sep)
                    sw.Write(g.IdNodeB.ToString)
                    sw.Write(sep)
                    sw.Write(g.IdMaterial.ToString)
                    sw.Write(sep)
                    sw.Write(g.IDStage.ToString)
                    sw.Write(sep)
                    sw.WriteLine(CInt(g.Comportamento).ToString)
                Next

                'chiodi
                sw.WriteLine("CHIODI")
                sw.WriteLine(chiodi.Count)
                ' Each nail is one line of ten fields: element A with point A's X and Y, element B
                ' with point B's X and Y, then material, Modello and Comportamento as integers,
                ' and the stage last.
                For Each c As Chiodo In chiodi

                    sw.Write(c.IDElementA.ToString)
                    sw.Write(sep)
                    sw.Write(c.PointA.X.ToString)
                    sw.Write(sep)
                    sw.Write(c.PointA.Y.ToString)
                    sw.Write(sep)

                    sw.Write(c.IDElementB.ToString)
                    sw.Write(sep)
                    sw.Write(c.PointB.X.ToString)
                    sw.Write(sep)
                    sw.Write(c.PointB.Y.ToString)
                    sw.Write(sep)

                    sw.Write(c.IdMaterial.ToString)
                    sw.Write(sep)
                    sw.Write(CInt(c.Modello).ToString)
                    sw.Write(sep)
                    sw.Write(CInt(c.Comportamento).ToString)
                    sw.Write(sep)
                    sw.WriteLine(c.IDStage.ToString)
                Next

                sw.WriteLine("ELEMENTI LINEARI")
                sw.WriteLine(elementiLineari.Count)
                ' Linear elements use the geosynthetic layout, with Tipo as the final integer
                ' field.
                For Each el As ElementoLineare In elementiLineari
                    sw.Write(el.IdNodeA.ToString)
                    sw.Write(sep)
                    sw.Write(el.IdNodeB.ToString)
                    sw.Write(sep)
                    sw.Write(el.IdMaterial.ToString)
                    sw.Write(sep)
                    sw.Write(el.IDStage.ToString)
                    sw.Write(sep)
                    sw.WriteLine(CInt(el.Tipo).ToString)
                Next


                'Nodi fissi
                sw.WriteLine("NODI FISSI")
                sw.WriteLine(nodiFissi.Count)
                ' Fixed nodes: node id, the X and Y flags as True or False, then the start and end
                ' phases.
                For Each nf As NodoFisso In nodiFissi
                    sw.Write(nf.NodeId.ToString)
                    sw.Write(sep)
                    ' The If gives the same text Boolean.ToString would, so flags read the same in
                    ' every section.
                    sw.Write(If(nf.DirezioneX = True, "True", "False"))
                    sw.Write(sep)
                    sw.Write(If(nf.direzioneY = True, "True", "False"))
                    sw.Write(sep)
                    sw.Write(nf.FaseInizio.ToString) 'Inizio vincolo
                    sw.Write(sep)
                    sw.WriteLine(nf.FaseFine.ToString) 'Fine vincolo
                Next

                'Vincoli_idraulici
                sw.WriteLine("VINCOLI IDRAULICI")
                sw.WriteLine(vincoliIdraulici.Count)
                ' Hydraulic constraints: node id, Tipologia as an integer, the value, then start
                ' and end phases.
                For Each vi As VincoloIdraulico In vincoliIdraulici
                    sw.Write(vi.NodeID.ToString)
                    sw.Write(sep)
                    sw.Write(CInt(vi.Tipologia).ToString)
                    sw.Write(sep)
                    sw.Write(vi.Valore.ToString)
                    sw.Write(sep)
                    sw.Write(vi.FaseInizio.ToString) 'Inizio vincolo
                    sw.Write(sep)
                    sw.WriteLine(vi.FaseFine.ToString) 'Fine vincolo
                Next

                'Spostamenti assegnati
                sw.WriteLine("SPOSTAMENTI ASSEGNATI")
                sw.WriteLine(spostamentiAssegnati.Count)
                ' Each assigned displacement pairs a free flag with a value per axis, seven fields
                ' in all: node id, XFree, X, YFree, Y, start and end phase.
                For Each sa As SpostamentoAssegnato In spostamentiAssegnati
                    sw.Write(sa.NodeId.ToString)
                    sw.Write(sep)
                    sw.Write(If(sa.XFree = True, "True", "False"))
                    sw.Write(sep)
                    sw.Write(sa.X.ToString)
                    sw.Write(sep)
                    sw.Write(If(sa.YFree = True, "True", "False"))
                    sw.Write(sep)
                    sw.Write(sa.Y.ToString)
                    sw.Write(sep)
                    sw.Write(sa.FaseInizio.ToString) 'Inizio vincolo
                    sw.Write(sep)
                    sw.WriteLine(sa.FaseFine.ToString) 'Fine vincolo
                Next


                'Molle elastiche
                sw.WriteLine("MOLLE ELASTICHE")
                sw.WriteLine(molleElastiche.Count)
                ' [me] is bracketed because Me is a reserved word in Visual Basic.
                For Each [me] As MollaElastica In molleElastiche
                    sw.Write([me].NodeId.ToString)
                    sw.Write(sep)
                    sw.Write([me].RigidezzaX.ToString)
                    sw.Write(sep)
                    sw.Write([me].RigidezzaY.ToString)
                    sw.Write(sep)
                    sw.Write([me].FaseInizio.ToString) 'Inizio vincolo
                    sw.Write(sep)
                    sw.WriteLine([me].FaseFine.ToString) 'Fine vincolo
                Next

                'Analsi a stati di sollecitazione
                sw.WriteLine("STAGED ANALYSIS")
                sw.WriteLine(stagedAnalysis.Count)
                ' Staged analysis is a count followed by one True or False line per entry, with no
                ' sep-joined fields.
                For Each sa As Boolean In stagedAnalysis
                    sw.WriteLine(If(sa = True, "True", "False"))
                Next

                'Carichi nodali
                sw.WriteLine("CARICHI NODALI")
                sw.WriteLine(carichiNodali.Count)
                ' Nodal loads: node id, X and Y components, then start and end phases.
                For Each cn As CaricoNodale In carichiNodali
                    sw.Write(cn.NodeId.ToString)
                    sw.Write(sep)
                    sw.Write(cn.X.ToString)
                    sw.Write(sep)
                    sw.Write(cn.Y.ToString)
                    sw.Write(sep)
                    sw.Write(cn.FaseInizio.ToString) 'Inizio carico
                    sw.Write(sep)
                    sw.WriteLine(cn.FaseFine.ToString) 'Fine carico
                Next

                'Carichi distribuiti
                sw.WriteLine("CARICHI DISTRIBUITI")
                sw.WriteLine(carichiDistribuiti.Count)
                ' Distributed loads: element, node A with its value qA, node B with its value qB,
                ' then start and end phases.
                For Each cd As CaricoDistribuito In carichiDistribuiti
                    sw.Write(cd.Elemento.ToString)
                    sw.Write(sep)
                    sw.Write(cd.NodeA.ToString)
                    sw.Write(sep)
                    sw.Write(cd.qA.ToString)
                    sw.Write(sep)
                    sw.Write(cd.NodeB.ToString)
                    sw.Write(sep)
                    sw.Write(cd.qB.ToString)
                    sw.Write(sep)
                    sw.Write(cd.FaseInizio.ToString) 'Inizio carico
                    sw.Write(sep)
                    sw.WriteLine(cd.FaseFine.ToString) 'Fine carico
                Next

                'Carichi gravitazionali
                sw.WriteLine("CARICHI GRAVITAZIONALI")
                sw.WriteLine(carichiGravitazionali.Count)
                For Each cg() As Boolean In carichiGravitazionali
                    sw.WriteLine(cg.Length)
                    For i As Integer = 0 To cg.Length - 1
                        sw.WriteLine(If(cg(i) = True, "True", "False"))
                    Next
                Next

                'Carichi idraulici
                sw.WriteLine("CARICHI IDRAULICI")
                sw.WriteLine(carichiIdraulici.Count)
                ' Hydraulic loads: node id, RiduzioneCaricoCostante, then start and end phases.
                For Each ca As CaricoIdraulico In carichiIdraulici
                    sw.Write(ca.NodeID.ToString)
                    sw.Write(sep)
                    sw.Write(ca.RiduzioneCaricoCostante.ToString)
                    sw.Write(sep)
                    sw.Write(ca.FaseInizio.ToString) 'Inizio carico
                    sw.Write(sep)
                    sw.WriteLine(ca.FaseFine.ToString) 'Fine carico
                Next

                'Falda
                sw.WriteLine("FALDA")
                sw.WriteLine(falda.Count)
                ' Water table points are coordinates rather than node ids: X, Y, then start and
                ' end phases.
                For Each ca As NodoFalda In falda
                    sw.Write(ca.X.ToString)
                    sw.Write(sep)
                    sw.Write(ca.Y.ToString)
                    sw.Write(sep)
                    sw.Write(ca.FaseInizio.ToString) 'Inizio carico
                    sw.Write(sep)
                    sw.WriteLine(ca.FaseFine.ToString) 'Fine carico
                Next

                'Accelerogrammi
                sw.WriteLine("ACCELEROGRAMMI")
                sw.WriteLine(accelerogrammi.Count.ToString)
                For a As Integer = 0 To accelerogrammi.Count - 1
                    ' The header carries the zero-based index, so the first accelerogram is
                    ' introduced by the line ACCELEROGRAMMA 0 +.
                    sw.WriteLine("ACCELEROGRAMMA " & a.ToString & " +")
                    With accelerogrammi(a)
                        sw.WriteLine(.Nome)
                        ' Name, step, PGA, PGA time and the record count each take their own line
                        ' before the samples.
                        sw.WriteLine(.Passo.ToString)
                        sw.WriteLine(.GroundAcceleration_PGA.ToString)
                        sw.WriteLine(.PGA_Time.ToString)
                        sw.WriteLine(.NumeroRecords.ToString)
                        ' The sample count comes from NumeroRecords, not from the array lengths,
                        ' so AccelerogramTime and GroundAcceleration need at least that many
                        ' values. With NumeroRecords 0 the count line is the accelerogram's last
                        ' line.
                        For g As Integer = 0 To .NumeroRecords - 1
                            sw.WriteLine(.AccelerogramTime(g).ToString & sep & .GroundAcceleration(g).ToString)
                        Next
                    End With
                Next

                'Nodi monitorizzati
                sw.WriteLine("NODI MONITORIZZATI")
                sw.WriteLine(nodiMonitorizzati.Count.ToString)
                For a As Integer = 0 To nodiMonitorizzati.Count - 1
                    ' Each monitored node is written alone on its line, as its ToString text.
                    sw.WriteLine(nodiMonitorizzati(a).ToString)
                Next

                'Accelerazioni assegnate
                sw.WriteLine("ACCELERAZIONI ASSEGNATE")
                sw.WriteLine(accelerazioniAssegnate.Count.ToString)
                For a As Integer = 0 To accelerazioniAssegnate.Count - 1
                    With accelerazioniAssegnate(a)
                        sw.Write(.NodeId.ToString)
                        sw.Write(sep)
                        ' If DirezioneX and DirezioneY are Booleans, CInt writes -1 for True and 0
                        ' for False, unlike the True and False words used in other sections.
                        sw.Write(CInt(.DirezioneX).ToString)
                        sw.Write(sep)
                        sw.Write(CInt(.DirezioneY).ToString)
                        sw.Write(sep)
                        sw.Write(.FaseInizio.ToString)
                        sw.Write(sep)
                        sw.Write(.FaseFine.ToString)
                        sw.Write(sep)
                        ' TributaryLength is the last field and ends the line.
                        sw.WriteLine(.TributaryLength.ToString)
                    End With
                Next

                'Contorni smorzanti
                sw.WriteLine("CONTORNI SMORZANTI")
                sw.WriteLine(contorniSmorzanti.Count)
                ' Damping boundaries use the same layout as assigned accelerations, with Normale
                ' as an integer inserted after the two directions.
                For a As Integer = 0 To contorniSmorzanti.Count - 1
                    With contorniSmorzanti(a)
                        sw.Write(.NodeId.ToString)
                        sw.Write(sep)
                        sw.Write(CInt(.DirezioneX).ToString)
                        sw.Write(sep)
                        sw.Write(CInt(.DirezioneY).ToString)
                        sw.Write(sep)
                        sw.Write(CInt(.Normale).ToString)
                        sw.Write(sep)
                        sw.Write(.FaseInizio.ToString)
                        sw.Write(sep)
                        sw.Write(.FaseFine.ToString)
                        sw.Write(sep)
                        sw.WriteLine(.TributaryLength.ToString)
                    End With
                Next

                'Carichi dinamici
                sw.WriteLine("CARICHI DINAMICI")
                sw.WriteLine(carichiDinamici.Count)
                ' Dynamic loads: node id, X and Y amplitudes, then start and end phases.
                For a As Integer = 0 To carichiDinamici.Count - 1
                    With carichiDinamici(a)
                        sw.Write(.NodeId.ToString)
                        sw.Write(sep)
                        sw.Write(.AmplitudeX.ToString)
                        sw.Write(sep)
                        sw.Write(.AmplitudeY.ToString)
                        sw.Write(sep)
                        sw.Write(.FaseInizio.ToString)
                        sw.Write(sep)
                        sw.WriteLine(.FaseFine.ToString)
                    End With
                Next

                'Settaggi Form analisi lineare
                sw.WriteLine("SETTAGGI FORM ANALISI LINEARE")

                ' The settings blocks carry no count, one value per line, so adding, removing or
                ' reordering a line shifts every later value in the file, including the results
                ' block.
                With Module_Dati.settaggi_FormAnalisiLineare
                    ' Enum settings are cast to Integer, so the line holds the numeric value
                    ' rather than the member name.
                    sw.WriteLine(CInt(.StatoElemento))  'Stato Elemento
                    sw.WriteLine(CInt(.MetodoSoluzione))
                    sw.WriteLine(CInt(.StressRecovery))
                    sw.WriteLine(If(.TensioniMedieInterfaccia, "True", "False"))
                    sw.WriteLine(CInt(.AcquaDelTerreno))
                    sw.WriteLine(CInt(.TensioneGeostaticaIniziale))
                    sw.WriteLine(If(.ReimpostaSpostamentiNulli, "True", "False"))  'ReimpostaSpostamentiNulli
                    sw.WriteLine(CInt(.ValutazioneForzeSismiche)) 'ValutazioneForzeSismiche
                    sw.WriteLine(.Kh.ToString) 'Kh
                    sw.WriteLine(.Kv.ToString)
                    ' FormeModali closes the linear block, which writes eleven values in all.
                    sw.WriteLine(.FormeModali.ToString)  'Forme modali

                End With

                'Settaggi analisi non lineare
                sw.WriteLine("SETTAGGI FORM ANALISI NON LINEARE")

                ' The nonlinear block writes 26 values; the blank gaps in this code are not
                ' present in the file.
                With Module_Dati.settaggi_FormAnalisiNonLineare
                    sw.WriteLine(CInt(.TipoAnalisi))
                    sw.WriteLine(CInt(.TipoAnalisiFattSicurezza))
                    sw.WriteLine(CInt(.ControlloAnalisi))
                    sw.WriteLine(CInt(.StressRecovery))
                    sw.WriteLine(If(.TensioniMedieInterfaccia, "True", "False"))  'TensioniMedieInterfaccia

                    sw.WriteLine(.IncrementiDiCarico.ToString)
                    sw.WriteLine(.NumeroMassimoIterazioni.ToString)
                    sw.WriteLine(.TolleranzaConvergenza.ToString)
                    sw.WriteLine(.MassimoNumeroPassi.ToString)
                    sw.WriteLine(.FattoreSicurezzaIniziale.ToString)
                    sw.WriteLine(If(.AggiustamentoAutomaticoFattoreCarico, "True", "False"))
                    sw.WriteLine(.NumIterazioniDesiderato.ToString)
                    sw.WriteLine(CInt(.AggiornamentoMatriceRigidezza))
                    sw.WriteLine(CInt(.TipoRigidezzaTangente))
                    sw.WriteLine(CInt(.MohrCoulomb))
                    sw.WriteLine(CInt(.VonMisses))
                    sw.WriteLine(.TolleranzaErrore.ToString)
                    sw.WriteLine(.MassimoNumeroIterazioniPassoPlastico.ToString)

                    sw.WriteLine(CInt(.AcquaDelTerreno))
                    sw.WriteLine(CInt(.TensioneGeostaticaIniziale))
                    sw.WriteLine(If(.ReimpostaSpostamentiNulli, "True", "False"))
                    ' FaseIniziale sits between the water flags and the seismic values, so its
                    ' position is fixed within this block.
                    sw.WriteLine(.FaseIniziale.ToString)


                    sw.WriteLine(CInt(.ValutazioneForzeSismiche))
                    sw.WriteLine(.Kh.ToString)
                    sw.WriteLine(.Kv.ToString)
                    sw.WriteLine(.FormeModali.ToString)  'Forme modali
                End With

                'Settaggi analisi con falda
                sw.WriteLine("SETTAGGI FORM ANALISI CON FALDA")

                ' The water-table analysis block writes seven values, ending with the iteration
                ' count.
                With Module_Dati.settaggi_FormAnalisiConFalda
                    sw.WriteLine(CInt(.Tipologia))
                    sw.WriteLine(.PesoUnitVolumeFluido.ToString)
                    sw.WriteLine(.PenalValoreBCElemNonLineare.ToString) 'PenalValoreBCElemNonLineare
                    sw.WriteLine(CInt(.TipoCalcolo))
                    sw.WriteLine(If(.NonLinearAirElements, "True", "False"))
                    sw.WriteLine(If(.TrueAirElements, "True", "False"))
                    sw.WriteLine(.NumeroIterazioni.ToString)
                End With

                'Settaggi Analisi modale
                sw.WriteLine("SETTAGGI FORM ANALISI MODALE")
                ' The modal block writes sixteen values, with the spectrum parameters between the
                ' spectrum type and Fase.
                With Module_Dati.settaggi_FormAnalisiModale
                    sw.WriteLine(.NumeroFormeModali.ToString)
                    sw.WriteLine(.MassimoNumeroIterazioni.ToString)
                    sw.WriteLine(.TolleranzaIterazioni.ToString)
                    sw.WriteLine(CInt(.TipoMatriceMassa))
                    sw.WriteLine(CInt(.StatoElemento))
                    sw.WriteLine(CInt(.TipoSpettro))
                    sw.WriteLine(CInt(.SpettroRispostaElastico)) 'Tipo spettro di risposta
                    sw.WriteLine(CInt(.TipoTerreno))
                    sw.WriteLine(.F0.ToString)
                    sw.WriteLine(.SsSsT_SoilFactor.ToString)
                    sw.WriteLine(.TB.ToString)
                    sw.WriteLine(.TC.ToString)
                    sw.WriteLine(.TD.ToString)
                    sw.WriteLine(.Csi_ViscousDampingFactor.ToString)
                    sw.WriteLine(.Ag_DesignAg.ToString)
                    sw.WriteLine(.Fase.ToString)
                End With

                'Settaggi Form analisi risposta sismica
                sw.WriteLine("SETTAGGI FORM ANALISI RISPOSTA SISMICA")
                ' The seismic response block writes 21 values, closing with three True or False
                ' flags.
                With Module_Dati.settaggi_FormAnalisiRispostaSismica
                    sw.WriteLine(CInt(.TipoAnalisi))
                    sw.WriteLine(CInt(.Smorzamento))
                    sw.WriteLine(.NumeroSmorzamento.ToString)  'Numero forme smorzamento
                    sw.WriteLine(.TolleranzaAnalisiSismica.ToString) 'Tolleranza
                    sw.WriteLine(.NumeroIterazioniAnalisiSismica.ToString) 'Num iterazioni
                    sw.WriteLine(.CoefRidDef.ToString) 'Coef di riduzione
                    sw.WriteLine(If(.AggiornFrequenzaOgniIterazione, "True", "False"))  'Aggiorn freq ogni iterazione
                    sw.WriteLine(CInt(.TipoMatriceMassa))
                    sw.WriteLine(.TolleranzaMatriceMassa.ToString)
                    sw.WriteLine(.NumeroIterazioniMatriceMassa.ToString)
                    sw.WriteLine(.Theta.ToString)
                    sw.WriteLine(.MassaRayleigh.ToString) 'massa rayleigh
                    sw.WriteLine(.RigidezzaRayleigh.ToString)
                    sw.WriteLine(.Beta.ToString)
                    sw.WriteLine(.Gamma.ToString)
                    sw.WriteLine(CInt(.TipoInputSismico)) 'Tipo input sismico
                    sw.WriteLine(.MaterialeBedrock.ToString) 'Materiale bedrock
                    sw.WriteLine(.PenalitMassa.ToString)
                    sw.WriteLine(If(.SenzaSpostamentiRigidi, "True", "False"))
                    sw.WriteLine(If(.SpostamentiEVelocitRelativi, "True", "False"))
                    sw.WriteLine(If(.ReazioneSupporti, "True", "False"))


                End With

                'Settaggi Opzioni disegno
                sw.WriteLine("SETTAGGI OPZIONI DISEGNO")
                ' Drawing options start with 20 visibility flags in this order, followed by
                ' colours, sizes and the result-plot settings.
                With opzioniDisegno
                    sw.WriteLine(If(.OD_Nodi = True, "True", "False"))
                    sw.WriteLine(If(.OD_TestiNodi = True, "True", "False"))
                    sw.WriteLine(If(.OD_ElementiPiani = True, "True", "False"))
                    sw.WriteLine(If(.OD_TestiElementiPiani = True, "True", "False"))
                    sw.WriteLine(If(.OD_NodiFissi = True, "True", "False"))
                    sw.WriteLine(If(.OD_VincoliIdraulici = True, "True", "False"))
                    sw.WriteLine(If(.OD_SpostamentiAssegnati = True, "True", "False"))
                    sw.WriteLine(If(.OD_MolleElastiche = True, "True", "False"))
                    sw.WriteLine(If(.OD_AccelAssegnate = True, "True", "False"))
                    sw.WriteLine(If(.OD_ContSmorzanti = True, "True", "False"))
                    sw.WriteLine(If(.OD_Geosintetici = True, "True", "False"))
                    sw.WriteLine(If(.OD_Chiodi = True, "True", "False"))
                    sw.WriteLine(If(.OD_ElementiLineari = True, "True", "False"))
                    sw.WriteLine(If(.OD_CarichiNodali = True, "True", "False"))
                    sw.WriteLine(If(.OD_CarichiDistribuiti = True, "True", "False"))
                    sw.WriteLine(If(.OD_CarichiIdraulici = True, "True", "False"))
                    sw.WriteLine(If(.OD_CarichiDinamici = True, "True", "False"))
                    sw.WriteLine(If(.OD_Falda = True, "True", "False"))
                    sw.WriteLine(If(.OD_NodiMonitorizzati = True, "True", "False"))
                    sw.WriteLine(If(.OD_Regioni = True, "True", "False"))
                    ' ColorTranslator.ToOle turns each colour into one integer holding only red,
                    ' green and blue, so any alpha value is not saved.
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreNodiFissi))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreSpostamentiAssegnati))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreMolleElastiche))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreAccelerazioniAssegnate))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreContorniSmorzanti))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreVincoliIdraulici))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreCarichiNodali))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreCarichiDistribuiti))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreCarichiDinamici))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreCarichiIdraulici))
                    sw.WriteLine(ColorTranslator.ToOle(.ColoreNodimonitorizzati))
                    ' Text height, point size, arrow length and size, and the distributed-load
                    ' factor each take one line.
                    sw.WriteLine(.AltezzaTesti.ToString)
                    sw.WriteLine(.DimensionePunti.ToString)
                    sw.WriteLine(.LunghezzaFrecce.ToString)
                    sw.WriteLine(.GrandezzaFrecce.ToString)
                    sw.WriteLine(.FattoreCarichiDistribuiti.ToString)
                    sw.WriteLine(.PlotResult_NumeroLivelli.ToString)  'Numero di livelli
                    ' Only whether PlotResult_Tipologia is zero is saved: 0 writes False, while
                    ' both 1 and 2 write True.
                    sw.WriteLine(If(CInt(.PlotResult_Tipologia) = 0, "False", "True"))
                    sw.WriteLine(If(.PlotResult_ZeroLevelValue = True, "True", "False"))  'Livello di zero
                    sw.WriteLine(If(.PlotResult_DisegnaPerimetro = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_DisegnaTriangoli = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_DisegnaValori = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_DisegnaAste = True, "True", "False"))
                    ' The three plot colours use the same ToOle integer form as the colours above.
                    sw.WriteLine(ColorTranslator.ToOle(.PlotResult_ColoreUP))
                    sw.WriteLine(ColorTranslator.ToOle(.PlotResult_ColoreCENTER))
                    sw.WriteLine(ColorTranslator.ToOle(.PlotResult_ColoreDOWN))
                    sw.WriteLine(.PlotResult_ScalaVettori.ToString)
                    sw.WriteLine(.PlotResult_ScalaMeshDeformata.ToString)
                    sw.WriteLine(If(.PlotResult_DisegnaForzeInterne = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_ReazioniM = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_ReazioniT = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_ReazioniN = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_ElementiLineari = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_Chiodi = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_Ancoraggi = True, "True", "False"))
                    sw.WriteLine(If(.PlotResult_Geogriglie = True, "True", "False"))
                    ' These two values go straight to WriteLine without ToString, written in their
                    ' default text form.
                    sw.WriteLine(.Plot_Result_FattoreScalaForzeInterne)
                    sw.WriteLine(.Plot_Result_NumeroStazioni)
                    sw.WriteLine(If(.PlotResult_MostraElemSnervati, "True", "False"))
                End With

                'Risultati
                sw.WriteLine("RISULTATI")
                ' Results are optional: a True or False flag, and only after True does
                ' risultati.SalvaRisultati append its own block through the same writer.
                sw.WriteLine(If(risultati IsNot Nothing, "True", "False"))
                If risultati IsNot Nothing Then
                    risultati.SalvaRisultati(ver, sw)
                End If


                ' Close flushes the buffered text to disk before the Using ends.
                sw.Close()
            End Using
            ' CurrentFile changes only after the writer has closed without an exception, so a
            ' failed save leaves it at the previous file.
            gestoreFileCorrente.CurrentFile = path
        Catch ex As Exception
            ' The message includes FormattaErrore's text for the exception, and False tells the
            ' caller the project was not saved.
            MessageBox.Show(Lr(1063, "Error trying to save project.") & Environment.NewLine & Environment.NewLine & FormattaErrore(ex), Lr(1011, "Save project"), [MessageBoxButtons].OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' True is reached only after the file has been closed and CurrentFile updated.
        Return True
    End Function

End Class
