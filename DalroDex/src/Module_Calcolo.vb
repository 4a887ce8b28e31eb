' Turns the in-memory model and the settings of one analysis window into the argument set of a
' DaltaBex.Solver, then builds that solver. CreaSolver reads only the settings object of the
' chosen window and converts it into numeric codes and flags, then converts each model collection
' (nodes, elements, materials, constraints, loads, phases, water table points, accelerograms) into
' arrays through the GeneraG helpers and inline loops. These arrays are 1-based: slot 0 stays
' empty and 0-based model ids are shifted up by one. The decay-curve helpers at the end first size
' three matrices from the longest curve, then fill one row per material.
Imports DaltaBex
Imports DaltaBex.Strutture
Friend Module Module_Calcolo
#Region "Tipo di Analisi"
    ''' <summary>
    ''' One member per analysis window. CreaSolver's Select Case reads only the settings object that
    ''' matches the member it receives.
    ''' </summary>
    Public Enum FinestreAvvioCalcolo
        AnalisiLineare
        AnalisiNonLineare
        AnalisiConFalda
        AnalisiRispostaSismica
        AnalisiModale
    End Enum
#End Region

    ''' <summary>
    ''' Builds the solver for one run. Any local that the chosen branch does not set keeps its
    ''' default value (0, False or Nothing) and is still passed on, so the Solver always receives a
    ''' complete argument list whatever the analysis.
    ''' </summary>
    Public Function CreaSolver(finestraAvvioCalcolo As FinestreAvvioCalcolo) As DaltaBex.Solver

        Dim solverTipoAnalisi As Solver.TipiAnalisi
        Dim singleTimeAnalysis As Boolean
        Dim initialStageStart As Short
        Dim structuralAnalysisMode As Short
        Dim solutionMode As Short
        Dim tipoRisultatiInterfaccia As Short
        Dim initialGeostaticStress As Short

        Dim calcInitialGWT As Boolean
        Dim selfWeight As Short
        Dim initialGWT As Boolean
        Dim GTipoAcquaDelTerreno As Short
        Dim GMultipleModalAcceleration As Short

        Dim G_Kh As Double
        Dim G_kv As Double
        Dim formaModale As Short
        Dim If_SafetyFactor_SetPhi As Boolean
        Dim StrainIncrement As Double

        Dim MaxNumberOfLoadSteps As Short
        Dim MaxNumberOfIterationsStep As Short
        Dim convTolerance As Single
        Dim ErrorTolerance As Double
        Dim MaxNumberOfIterationsPlasticStep As Short

        Dim initialSafetyFactor As Single
        Dim G_DesiredLoadMultiplier As Short
        Dim SafetyFactorType As Short
        Dim TangentStiffness As Short
        Dim VonMises As Short
        Dim MohrCoulomb As Short

        Dim peso_unit_Acqua As Double
        Dim penalValoreBC As Double
        Dim SaveNthIteration As Integer
        Dim GSafetyFactor As Short
        Dim supportReaction_Existing As Boolean
        Dim seismicMass_start As Double
        Dim GroundMotionType As Short
        Dim seismic_NumberOfRecords As Short
        Dim seismicRecordsCount As Integer
        Dim seismicDisplacementRelativeOption As Boolean
        Dim seismic_AbsoluteDisplacementOption As Boolean
        Dim seismic_MassType As Short
        Dim seismicDispRelCaseType As Short
        Dim seismicNewmarkIterActive As Boolean
        Dim seismicNewmarkMaxIter As Integer
        Dim seismicNewmarkTol As Double
        Dim SubdivisonFactor As Double
        Dim seismicScalingFactor As String
        Dim seismicAmplification As Single
        Dim seismicNewmarkLMITD As Double
        Dim seismicMassMatrixIter As Integer
        Dim seismicNewmarkBeta, seismicNewmarkGamma, seism_Theta As Double
        Dim seismicRay_K, seismicRay_M As Double
        Dim G_DeactivateLoadMultiplierLimit As Boolean
        Dim GWT As Boolean
        ' Stays 6 unless the modal branch replaces it with the chosen number of mode shapes.
        Dim MODAL_DeformationMode As Short = 6
        Dim spectrumtype As DaltaBex.Strutture.ESpectrumType
        Dim seismicHorizontalAcceleration As Single
        Dim SsSsT_SoilFactor, Tb, Tc, Td, ModalDamping, seismicMagnitude As Double
        Dim solution_Name As String
        Dim spectrumFileName As String
        Dim tipoTerreno As Short

        Dim MODALDynamicAccelerations As List(Of Single())
        Dim seismicPointsEffectiveShearStrainGmax(,) As Double
        Dim seismicPointsEffectiveShearStrain(,) As Double
        Dim seismicPointsModalDampunitRatio(,) As Double
        Dim PrescribedAcceleration() As PrescribedAccelerations_Type
        Dim AbsorbentBoundarys() As AbsorbentBoundary_Type
        Dim Staged_Loads() As Loads_Type
        Dim Dynamic_Loads() As Loads_Type
        Dim monitoredNodes() As Short

        ' Exactly one branch runs, and each of the five enum members has its own Case.
        Select Case finestraAvvioCalcolo
            Case FinestreAvvioCalcolo.AnalisiLineare
                solverTipoAnalisi = Solver.TipiAnalisi.LinearAnalysis

                ' Linear analysis always starts from the first phase; phase numbers sent to the
                ' solver are 1-based.
                initialStageStart = 1

                singleTimeAnalysis = False
                With Module_Dati.settaggi_FormAnalisiLineare
                    ' Settings indexes are 0-based and the solver codes start at 1, so a first
                    ' choice of 0 becomes code 1.
                    structuralAnalysisMode = .StatoElemento + 1

                    solutionMode = .MetodoSoluzione + 1

                    ' Code 1 when mean interface stresses are requested, otherwise 2.
                    tipoRisultatiInterfaccia = If(.TensioniMedieInterfaccia = True, 1, 2)

                    ' The setting goes through CInt and is narrowed into a Short, so its enum
                    ' value becomes the code unchanged.
                    initialGeostaticStress = CInt(.TensioneGeostaticaIniziale)
                    calcInitialGWT = .ReimpostaSpostamentiNulli
                    ' Any positive groundwater choice turns on the initial water table. Without
                    ' one, the stored groundwater table backup is dropped, and that Nothing is
                    ' what the last Solver argument then receives.
                    initialGWT = .AcquaDelTerreno > 0
                    If Not initialGWT Then backup_Frm_GroundWaterTable_VSFlexGrid2 = Nothing
                    ' With no groundwater the code stays 0 here, unlike the non-linear branch,
                    ' which gives 2 in that case.
                    If .AcquaDelTerreno > 0 Then
                        GTipoAcquaDelTerreno = If(.AcquaDelTerreno = Settaggi_FormAnalisiLineare.AcquaDelTerreno_Types.GWT, 1, 2)
                    End If
                    ' Linear runs always pass code 1 in the selfWeight slot.
                    selfWeight = 1
                    ' The Gauss-band solver reads no region gravity flags: it applies self-weight only when
                    ' the Solver's GravityLoads slot, the one If_SafetyFactor_SetPhi fills, is True.
                    If_SafetyFactor_SetPhi = carichiGravitazionali.Any(Function(fase) fase.Contains(True))
                    ' Code 1 when the seismic force evaluation choice is 0, otherwise 2.
                    GMultipleModalAcceleration = If(.ValutazioneForzeSismiche = 0, 1, 2)
                    G_Kh = .Kh
                    G_kv = .Kv

                    ' The mode shape choice is 0-based in the settings and 1-based for the solver.
                    formaModale = .FormeModali + 1

                End With

            Case FinestreAvvioCalcolo.AnalisiNonLineare
                singleTimeAnalysis = False

                With Module_Dati.settaggi_FormAnalisiNonLineare
                    ' Nonlinear runs first copy the load increment, the step and iteration limits
                    ' and the two tolerances, then pick one of three solver types from the
                    ' analysis kind.
                    StrainIncrement = .IncrementiDiCarico
                    MaxNumberOfLoadSteps = .MassimoNumeroPassi
                    MaxNumberOfIterationsStep = .NumeroMassimoIterazioni
                    convTolerance = .TolleranzaConvergenza
                    ErrorTolerance = .TolleranzaErrore
                    MaxNumberOfIterationsPlasticStep = .MassimoNumeroIterazioniPassoPlastico

                    'Dati della Finestra Analisi
                    If .TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiCapacitàPortante Then
                        ' Bearing capacity is checked first. The safety factor kind also takes the
                        ' initial safety factor and sets If_SafetyFactor_SetPhi to True. Any other
                        ' kind runs as staged construction.
                        solverTipoAnalisi = Solver.TipiAnalisi.NonlinearAnalysis_BearingCapacity
                    ElseIf .TipoAnalisi = Settaggi_FormAnalisiNonLineare.TipiAnalisi.AnalisiFattoreSicurezza Then
                        solverTipoAnalisi = Solver.TipiAnalisi.NonlinearAnalysis_SlopeStability
                        initialSafetyFactor = .FattoreSicurezzaIniziale
                        If_SafetyFactor_SetPhi = True
                    Else
                        solverTipoAnalisi = Solver.TipiAnalisi.NonlinearAnalysis_StagedConstruction
                    End If

                    tipoRisultatiInterfaccia = If(.TensioniMedieInterfaccia = True, 1, 2)

                    'Dati della Finestra Da Eseguire
                    If .TensioneGeostaticaIniziale = Settaggi_FormAnalisiNonLineare.TensioneGeostaticaIniziale_Types.FEM Then
                        ' FEM gives 1, K0 gives 2 and any other choice 0. This differs from the
                        ' linear branch, which passes its enum value as it is.
                        initialGeostaticStress = 1
                    ElseIf .TensioneGeostaticaIniziale = Settaggi_FormAnalisiNonLineare.TensioneGeostaticaIniziale_Types.K0 Then
                        initialGeostaticStress = 2
                    Else : initialGeostaticStress = 0 : End If
                    ' FaseIniziale is 0-based, and the solver expects 1-based phase numbers.
                    initialStageStart = .FaseIniziale + 1
                    calcInitialGWT = .ReimpostaSpostamentiNulli
                    ' The desired iteration count is passed only when automatic load factor
                    ' adjustment is on, otherwise it stays 0. The same flag also goes to
                    ' G_DeactivateLoadMultiplierLimit.
                    If .AggiustamentoAutomaticoFattoreCarico Then
                        G_DesiredLoadMultiplier = .NumIterazioniDesiderato
                    End If
                    G_DeactivateLoadMultiplierLimit = .AggiustamentoAutomaticoFattoreCarico

                    ' C_Phi gives 1, C gives 2 and any other reduction type 3.
                    If .TipoAnalisiFattSicurezza = Settaggi_FormAnalisiNonLineare.TipiAnalisiFattSicurezza.C_Phi Then
                        SafetyFactorType = 1
                    ElseIf .TipoAnalisiFattSicurezza = Settaggi_FormAnalisiNonLineare.TipiAnalisiFattSicurezza.C Then
                        SafetyFactorType = 2
                    Else : SafetyFactorType = 3 : End If

                    ' Newton-Raphson gives 1; any other tangent stiffness choice gives 0.
                    If .TipoRigidezzaTangente = Settaggi_FormAnalisiNonLineare.TipiRigidezzaTangente.NewtonRaphson Then
                        TangentStiffness = 1
                    Else : TangentStiffness = 0 : End If

                    ' Radial return gives 1, otherwise 2.
                    If .VonMisses = Settaggi_FormAnalisiNonLineare.VonMisses_Types.ScartoRadiale Then
                        VonMises = 1
                    Else : VonMises = 2 : End If

                    ' Only the shear plane option sets 1. Otherwise, and in every other analysis,
                    ' the code stays 0.
                    If .MohrCoulomb = Settaggi_FormAnalisiNonLineare.MohrCoulomb_Types.PianoDiTaglio Then
                        MohrCoulomb = 1
                    End If

                    G_Kh = .Kh
                    G_kv = .Kv
                    ' Any choice other than None counts as initial groundwater.
                    initialGWT = .AcquaDelTerreno <> Settaggi_FormAnalisiNonLineare.AcquaDelTerreno_Types.None
                    If Not initialGWT Then backup_Frm_GroundWaterTable_VSFlexGrid2 = Nothing
                    ' Every choice other than GWT, None included, gives code 2.
                    If .AcquaDelTerreno = Settaggi_FormAnalisiNonLineare.AcquaDelTerreno_Types.GWT Then
                        GTipoAcquaDelTerreno = 1
                    Else : GTipoAcquaDelTerreno = 2 : End If
                    formaModale = .FormeModali + 1

                    ' Here the selfWeight slot carries the stiffness matrix update choice: 1 for
                    ' tangent stiffness, 2 otherwise.
                    If .AggiornamentoMatriceRigidezza = Settaggi_FormAnalisiNonLineare.AggiornamentiMatriceRigidezza.RigidezzaTangente Then
                        selfWeight = 1
                    Else : selfWeight = 2 : End If

                End With
            Case FinestreAvvioCalcolo.AnalisiConFalda

                With Module_Dati.settaggi_FormAnalisiConFalda
                    ' Groundwater runs set GWT for the water table typology and pass the fluid
                    ' unit weight, the penalty value for nonlinear element boundary conditions,
                    ' and the iteration interval.
                    GWT = .Tipologia = Settaggi_FormAnalisiConFalda.Tipologie.GWT
                    peso_unit_Acqua = .PesoUnitVolumeFluido
                    penalValoreBC = .PenalValoreBCElemNonLineare
                    SaveNthIteration = .NumeroIterazioni

                    If .TipoCalcolo = Settaggi_FormAnalisiConFalda.TipiCalcolo.SoloFalda Then
                        ' A static analysis of the initial groundwater table runs once as a flow
                        ' analysis. Other static choices run as steady-state seepage analyses, which
                        ' the solver also assembles with one head per node (singleTimeAnalysis).
                        If .Tipologia = Settaggi_FormAnalisiConFalda.Tipologie.GWT Then
                            singleTimeAnalysis = True
                            solverTipoAnalisi = Solver.TipiAnalisi.SteadyStateAnalisys_OnlyGWT
                        Else
                            singleTimeAnalysis = True
                            solverTipoAnalisi = Solver.TipiAnalisi.SteadyStateAnalisys_4
                        End If
                    Else
                        ' Every groundwater branch sets singleTimeAnalysis to True. The coupled
                        ' choice also passes GSafetyFactor as 2 when air elements are enabled,
                        ' otherwise 1. The SoloFalda branches leave GSafetyFactor at 0.
                        singleTimeAnalysis = True
                        solverTipoAnalisi = Solver.TipiAnalisi.SteadyStateAnalisys_7
                        GSafetyFactor = If(.TrueAirElements, 2, 1)
                    End If

                End With
            Case FinestreAvvioCalcolo.AnalisiRispostaSismica
                With Module_Dati.settaggi_FormAnalisiRispostaSismica
                    supportReaction_Existing = .ReazioneSupporti
                    seismicMass_start = .PenalitMassa

                    ' Equivalent forces give 1; any other seismic input gives 2.
                    If .TipoInputSismico = Settaggi_FormAnalisiRispostaSismica.TipiInputSismico.ForzeEquivalenti Then
                        GroundMotionType = 1
                    Else : GroundMotionType = 2 : End If
                    ' The bedrock material index is 0-based. The slot named for the number of
                    ' records receives it shifted up by one.
                    seismic_NumberOfRecords = .MaterialeBedrock + 1
                    ' Used to bound the accelerogram loop further down. Outside this branch it
                    ' stays 0, so g_Talpha and g_Nalpha remain all zero for every other analysis.
                    seismicRecordsCount = accelerogrammi.Count

                    ' Seismic response always uses code 2, the same value the modal branch gives
                    ' for plane strain.
                    structuralAnalysisMode = 2
                    seismicDisplacementRelativeOption = .SenzaSpostamentiRigidi
                    seismic_AbsoluteDisplacementOption = .SpostamentiEVelocitRelativi

                    ' These are two independent checks, so any mass type other than Puntuale or
                    ' Consistente leaves the code at 0.
                    If .TipoMatriceMassa = Settaggi_FormAnalisiRispostaSismica.TipiMatriceMassa.Puntuale Then
                        seismic_MassType = 2
                    End If
                    If .TipoMatriceMassa = Settaggi_FormAnalisiRispostaSismica.TipiMatriceMassa.Consistente Then
                        seismic_MassType = 1
                    End If

                    ' Equivalent nonlinear and linear variable-damping both use the
                    ' variable-damping solver type, and only seismicDispRelCaseType (2 versus 1)
                    ' tells them apart. Constant damping gives 3 and dynamic analysis gives 2. A
                    ' TipoAnalisi outside these four leaves both values at their defaults.
                    Select Case .TipoAnalisi
                        Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.NonLineareEquivalente
                            seismicDispRelCaseType = 2
                            'equivalente
                            solverTipoAnalisi = Solver.TipiAnalisi.SeismicAnalysis_VariableDamping
                        Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoVariabile
                            seismicDispRelCaseType = 1
                            solverTipoAnalisi = Solver.TipiAnalisi.SeismicAnalysis_VariableDamping
                        Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.LineareConSmorzamentoCostante

                            '###Senza Iterazioni###
                            seismicDispRelCaseType = 3
                            solverTipoAnalisi = Solver.TipiAnalisi.SeismicAnalysis_ConstantDamping
                        Case Settaggi_FormAnalisiRispostaSismica.TipiAnalisi.Dinamica
                            seismicDispRelCaseType = 2
                            solverTipoAnalisi = Solver.TipiAnalisi.DynamicAnalysis

                    End Select

                    seismicNewmarkIterActive = .AggiornFrequenzaOgniIterazione
                    seismicNewmarkMaxIter = .NumeroIterazioniAnalisiSismica
                    seismicNewmarkTol = .TolleranzaAnalisiSismica

                    SubdivisonFactor = .CoefRidDef
                    ' Double-frequency damping picks one of two df.sf strings for
                    ' seismicScalingFactor; every other damping choice picks the other.
                    If .Smorzamento = Settaggi_FormAnalisiRispostaSismica.Smorzamenti.FrequenzaDoppia Then
                        seismicScalingFactor = df.sf(61075)
                    Else : seismicScalingFactor = df.sf(61267) : End If

                    seismicAmplification = .NumeroSmorzamento
                    ' The mass matrix tolerance and iteration count share locals with the modal
                    ' branch, which fills them from its own iteration settings.
                    seismicNewmarkLMITD = .TolleranzaMatriceMassa
                    seismicMassMatrixIter = .NumeroIterazioniMatriceMassa

                    ' The Newmark beta, gamma and theta values are copied straight from the
                    ' settings.
                    seismicNewmarkBeta = .Beta
                    seismicNewmarkGamma = .Gamma
                    seism_Theta = .Theta

                    ' The Rayleigh stiffness and mass coefficients are copied straight from the
                    ' settings.
                    seismicRay_K = .RigidezzaRayleigh
                    seismicRay_M = .MassaRayleigh
                End With

            Case FinestreAvvioCalcolo.AnalisiModale

                With Module_Dati.settaggi_FormAnalisiModale

                    ' Plane stress gives 1, plane strain gives 2 and any other element state gives
                    ' 3.
                    If .StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.TensionePiana Then
                        structuralAnalysisMode = 1
                    ElseIf .StatoElemento = Settaggi_FormAnalisiModale.StatiElemento.DeformazionePiana Then
                        structuralAnalysisMode = 2
                    Else
                        structuralAnalysisMode = 3
                    End If

                    ' Modal runs reuse the seismic locals for the iteration tolerance and the
                    ' maximum number of iterations, so these settings reach the Solver in the same
                    ' argument positions.
                    seismicNewmarkLMITD = .TolleranzaIterazioni
                    ' Replaces the default of 6 with the chosen number of mode shapes.
                    MODAL_DeformationMode = .NumeroFormeModali

                    seismicMassMatrixIter = .MassimoNumeroIterazioni

                    solverTipoAnalisi = Solver.TipiAnalisi.ModalAnalysis

                    ' Consistent gives 1 and every other choice gives 2, so, unlike in the seismic
                    ' branch, the mass type here is never left at 0.
                    If .TipoMatriceMassa = Settaggi_FormAnalisiModale.TipiMatriceMassa.Consistente Then
                        seismic_MassType = 1
                    Else
                        seismic_MassType = 2
                    End If
                    seismicHorizontalAcceleration = .F0
                    seismicMagnitude = .Ag_DesignAg
                    ModalDamping = .Csi_ViscousDampingFactor

                    ' EC8, NTC and Custom map to the three spectrum kinds; any other value leaves
                    ' spectrumtype at its default.
                    If .TipoSpettro = Settaggi_FormAnalisiModale.TipiSpettro.EC8 Then
                        spectrumtype = ESpectrumType.Eurocode8
                    Else
                        If .TipoSpettro = Settaggi_FormAnalisiModale.TipiSpettro.NTC Then
                            spectrumtype = ESpectrumType.ENTC
                        Else
                            If .TipoSpettro = Settaggi_FormAnalisiModale.TipiSpettro.Custom Then
                                spectrumtype = ESpectrumType.ECustom
                            End If
                        End If
                    End If

                    spectrumFileName = .SpettroRispostaElastico
                    ' The soil type is 0-based in the settings and 1-based for the solver.
                    tipoTerreno = .TipoTerreno + 1
                    SsSsT_SoilFactor = .SsSsT_SoilFactor
                    Tb = .TB
                    Tc = .TC
                    Td = .TD

                    If .Fase = -1 Then
                        solution_Name = df.sf(61290) 'si è scelto la fine della costruzione
                    Else
                        ' The name is a df.sf string followed by the 1-based phase number, so Fase
                        ' 2 yields that string plus "3".
                        solution_Name = df.sf(61191) & CType(.Fase + 1, String)
                    End If
                End With
        End Select

        ' The node array is built before the liner helpers because GeneraG_LinerNodes reads node
        ' coordinates from it.
        Dim G_Nodes() As Node_Type = GeneraG_Nodes()

        Dim G_Elements() As Element_Type = GeneraG_Elements()

        Dim G_Material() As Material_Type = GeneraG_Material()

        ' Declaring the bound as materiali.Count gives Count+1 slots. Slot 0 stays empty and
        ' material i-1 goes to slot i, so with 3 materials, slots 1 to 3 are filled. The same
        ' pattern is used for every array below.
        Dim G_Strenght_Material(materiali.Count) As Strength_Material_Type
        Dim tmpMaterial As Materiale
        For i = 1 To UBound(G_Strenght_Material)

            tmpMaterial = materiali(i - 1)
            With G_Strenght_Material(i)
                .UndrainedCohesion = tmpMaterial.CoesioneNonDrenata
                .Cohesion = tmpMaterial.Coesione
                .FrictionAngle = tmpMaterial.AngoloAttrito
                .DilatationAngle = tmpMaterial.AngoloDilatanza
                .Number = CInt(i)
                .Name = tmpMaterial.Name
                ' ColorTranslator.ToOle turns the System.Drawing color into the OLE color integer
                ' that the structure stores.
                .color = ColorTranslator.ToOle(tmpMaterial.Colore)

                ' Equivalent elastic and Mohr-Coulomb get df.sf strings, while the other three use
                ' their enum names. A criterion outside these five leaves FailureCriteria unset.
                Select Case tmpMaterial.CriterioRottura
                    Case Materiale.CriteriDiRottura.EquivalentElastic : .FailureCriteria = df.sf(61195)
                    Case Materiale.CriteriDiRottura.Elastic : .FailureCriteria = Materiale.CriteriDiRottura.Elastic.ToString
                    Case Materiale.CriteriDiRottura.Mohr_Coulomb : .FailureCriteria = df.sf(61218)
                    Case Materiale.CriteriDiRottura.Von_Misses : .FailureCriteria = Materiale.CriteriDiRottura.Von_Misses.ToString
                    Case Materiale.CriteriDiRottura.Drucker_Prager : .FailureCriteria = Materiale.CriteriDiRottura.Drucker_Prager.ToString
                End Select


            End With
        Next

        ' Hydraulic materials use the same numbering as the strength materials, so material i has
        ' the same index here, in G_Strenght_Material and in G_Material.
        Dim G_Hydraulic_Material(materiali.Count) As Hydraulic_Material_Type
        For i = 1 To UBound(G_Hydraulic_Material)

            With G_Hydraulic_Material(i)
                .Number = i
                .Name = materiali(i - 1).Name
                .Permeability_X = materiali(i - 1).PermeabilityX
                .Permeability_Y = materiali(i - 1).PermeabilityY
                .color = ColorTranslator.ToOle(materiali(i - 1).Colore)
            End With
        Next
        Dim G_BeamMaterial As BeamMaterial_Type() = GeneraG_BeamMaterial()

        Dim G_Staged_Type As Staged_Type() = GeneraG_StageConstruction()

        Dim G_Geosynthetic_Element As Geosynthetic_Element_Type() = GeneraG_Geosynthetics()

        Dim G_BOLT_ELEMENT As Bolt_Element_Type() = GeneraG_BoltElements()

        Dim G_NodeLiner As NodeLiner_Type() = GeneraG_LinerNodes(G_Nodes)

        Dim G_LinerElement As Liner_Element_Type() = GeneraG_LinerElements(G_NodeLiner)

        Dim G_Fixed_Nodes(nodiFissi.Count) As FixedNodes_Type
        For i = 1 To UBound(G_Fixed_Nodes)

            With G_Fixed_Nodes(i)
                ' Each restrained direction becomes one of two df.sf strings, chosen by its flag.
                ' The node id and the phase bounds are shifted to 1-based numbering.
                .DX = If(nodiFissi(i - 1).DirezioneX = True, df.sf(61378), df.sf(61401))
                .DY = If(nodiFissi(i - 1).direzioneY = True, df.sf(61378), df.sf(61401))
                .Name = nodiFissi(i - 1).NodeId + 1
                .StageStart = nodiFissi(i - 1).FaseInizio + 1
                .StageEnd = nodiFissi(i - 1).FaseFine + 1

            End With
        Next


        Dim G_Fixed_Potentials(vincoliIdraulici.Count) As FixedPotentials_Type
        For i = 1 To UBound(G_Fixed_Potentials)

            With G_Fixed_Potentials(i)
                ' The code is 1 for fixed (Fisso) heads and 2 for variable ones.
                .Tip = If(vincoliIdraulici(i - 1).Tipologia = VincoloIdraulico.Tipologie.Fisso, 1, 2)

                ' The head value is copied as it is; the node id and the phase span are shifted to
                ' 1-based numbering.
                .Val_Renamed = vincoliIdraulici(i - 1).Valore
                .Name = vincoliIdraulici(i - 1).NodeID + 1
                .StageStart = vincoliIdraulici(i - 1).FaseInizio + 1
                .StageEnd = vincoliIdraulici(i - 1).FaseFine + 1

            End With
        Next

        Dim G_Prescribed_Displacements(spostamentiAssegnati.Count) As PrescribedDisplacements_Type
        For i = 1 To UBound(G_Prescribed_Displacements)

            With G_Prescribed_Displacements(i)
                ' A free direction is written as a df.sf string instead of a number, so X and Y
                ' hold either that marker or the prescribed displacement as text from ToString.
                .X = If(spostamentiAssegnati(i - 1).XFree = True, df.sf(61429), spostamentiAssegnati(i - 1).X.ToString)
                .Y = If(spostamentiAssegnati(i - 1).YFree = True, df.sf(61429), spostamentiAssegnati(i - 1).Y.ToString)
                .Name = spostamentiAssegnati(i - 1).NodeId + 1
                .StageStart = spostamentiAssegnati(i - 1).FaseInizio + 1
                .StageEnd = spostamentiAssegnati(i - 1).FaseFine + 1

            End With
        Next

        Dim G_Elastic_Springs(molleElastiche.Count) As Springs_Type
        For i = 1 To UBound(G_Elastic_Springs)

            With G_Elastic_Springs(i)
                ' The spring stiffness in each direction is copied per node, with a 1-based node
                ' id and phase span.
                .x = molleElastiche(i - 1).RigidezzaX
                .y = molleElastiche(i - 1).RigidezzaY
                .Name = molleElastiche(i - 1).NodeId + 1
                .StageStart = molleElastiche(i - 1).FaseInizio + 1
                .StageEnd = molleElastiche(i - 1).FaseFine + 1

            End With
        Next

        ' One entry per phase. Name is the 1-based phase number, and Action turns that phase's
        ' stagedAnalysis flag into the same pair of df.sf strings used for fixed nodes.
        Dim G_Staged_Construction_Seismic(stagedAnalysis.Count) As Staged_Construction_Seismic


        ' Length - 1 equals UBound here, so the loop covers slots 1 to Count like the other loops.
        For i = 1 To G_Staged_Construction_Seismic.Length - 1

            With G_Staged_Construction_Seismic(i)
                .Name = i
                .Action = If(stagedAnalysis.Item(i - 1) = True, df.sf(61378), df.sf(61401))
            End With
        Next

        ' Staged_Loads was declared earlier and is sized here. Each nodal load keeps its X and Y
        ' components, with a 1-based node id and phase span.
        ReDim Staged_Loads(carichiNodali.Count)
        For i = 1 To UBound(Staged_Loads)
            Staged_Loads(i).Name = carichiNodali(i - 1).NodeId + 1


            Staged_Loads(i).x = carichiNodali(i - 1).X
            Staged_Loads(i).y = carichiNodali(i - 1).Y
            Staged_Loads(i).StageStart = carichiNodali(i - 1).FaseInizio + 1
            Staged_Loads(i).StageEnd = carichiNodali(i - 1).FaseFine + 1
        Next


        ' Name holds the 1-based element number, NODE1 and NODE2 hold the two end nodes, and q1
        ' and q2 hold the values at those ends.
        Dim G_DistributedLoads(carichiDistribuiti.Count) As Distributed_Loads_Type
        For i = 1 To UBound(G_DistributedLoads)


            G_DistributedLoads(i).q1 = carichiDistribuiti(i - 1).qA
            G_DistributedLoads(i).q2 = carichiDistribuiti(i - 1).qB
            G_DistributedLoads(i).NODE1 = carichiDistribuiti(i - 1).NodeA + 1
            G_DistributedLoads(i).NODE2 = carichiDistribuiti(i - 1).NodeB + 1
            G_DistributedLoads(i).Name = carichiDistribuiti(i - 1).Elemento + 1
            G_DistributedLoads(i).StageStart = carichiDistribuiti(i - 1).FaseInizio + 1
            G_DistributedLoads(i).StageEnd = carichiDistribuiti(i - 1).FaseFine + 1

        Next

        ' A nested structure with one entry per phase. Each entry has a 1-based Region array
        ' holding one df.sf flag string per region, so phase j, region i comes from
        ' carichiGravitazionali(j-1)(i-1).
        Dim G_GravitationalLoadsRegion(carichiGravitazionali.Count) As GravitationalLoads
        For j = 1 To UBound(G_GravitationalLoadsRegion)
            With G_GravitationalLoadsRegion(j)
                .Name = j

                ReDim .Region(carichiGravitazionali(j - 1).Count)
                For i = 1 To UBound(.Region)
                    .Region(i) = If(carichiGravitazionali(j - 1)(i - 1) = True, df.sf(61378), df.sf(61401))
                Next
            End With
        Next

        Dim G_Sink_Loads(carichiIdraulici.Count) As SinkLoads_Type
        For i = 1 To UBound(G_Sink_Loads)

            With G_Sink_Loads(i)
                ' Each sink load keeps its constant reduction value, with a 1-based node id and
                ' phase span.
                .Name = carichiIdraulici(i - 1).NodeID + 1
                .Val_Renamed = carichiIdraulici(i - 1).RiduzioneCaricoCostante
                .StageStart = carichiIdraulici(i - 1).FaseInizio + 1
                .StageEnd = carichiIdraulici(i - 1).FaseFine + 1

            End With
        Next

        Dim GWT_Point(falda.Count) As GWT_Type
        ' Water table points are numbered by their position in falda and keep their active phase
        ' span.
        For i = 1 To UBound(GWT_Point)

            With GWT_Point(i)
                .Name = i
                .x = falda(i - 1).X
                .y = falda(i - 1).Y
                .StageStart = falda(i - 1).FaseInizio + 1
                .StageEnd = falda(i - 1).FaseFine + 1
            End With

        Next

        ' Rows 1 to 16 hold one property each, and columns 1 to Count hold one material each; row
        ' 0 and column 0 stay zero. Every value is converted to Single when it is stored.
        Dim G_Material_Values(16, materiali.Count) As Single
        For i = 1 To materiali.Count
            G_Material_Values(1, i) = materiali(i - 1).ModuloElastico
            G_Material_Values(2, i) = materiali(i - 1).CoeffPoisson
            G_Material_Values(3, i) = materiali(i - 1).Spessore
            G_Material_Values(4, i) = materiali(i - 1).PesoUnitVolume
            G_Material_Values(5, i) = materiali(i - 1).CoesioneNonDrenata
            G_Material_Values(6, i) = materiali(i - 1).Coesione
            G_Material_Values(7, i) = materiali(i - 1).AngoloAttrito
            G_Material_Values(8, i) = materiali(i - 1).AngoloDilatanza
            G_Material_Values(9, i) = materiali(i - 1).RayleighMass
            G_Material_Values(10, i) = materiali(i - 1).RigidezzaRayleigh
            G_Material_Values(11, i) = materiali(i - 1).GMax
            G_Material_Values(12, i) = materiali(i - 1).G0
            G_Material_Values(13, i) = materiali(i - 1).RapportoSmorzamento
            G_Material_Values(14, i) = materiali(i - 1).OndeDiTaglioVS
            G_Material_Values(15, i) = materiali(i - 1).OndeDiCompressioneVP
            ' Row 16 stores the index of the decay curve found by name, shifted up by one.
            G_Material_Values(16, i) = (gestoreCurveDecadimento.GetCurveIndexFromName(materiali(i - 1).DynamicProperties) + 1)
        Next

        Dim g_LSB As Integer
        g_LSB = LSB
        Dim g_ElementType As Short
        ' Code 1 for 3-node triangles; any other element type, including 6-node triangles, gives
        ' 2.
        g_ElementType = If(mesh.ElementType = MeshClass.ElementTypes.TriangoloCon3Nodi, 1, 2)
        Dim g_RegionCount As Integer = mesh.Regioni.Count
        'Accelerogrammi
        Dim g_Talpha() As Double
        Dim g_Nalpha() As Integer
        ' Both arrays are sized from the accelerogram count but filled only up to
        ' seismicRecordsCount, which is nonzero only in seismic response analysis.
        ReDim g_Talpha(accelerogrammi.Count)
        ReDim g_Nalpha(accelerogrammi.Count)
        For v = 1 To seismicRecordsCount
            g_Talpha(v) = accelerogrammi.Item(v - 1).Passo
            g_Nalpha(v) = accelerogrammi.Item(v - 1).NumeroRecords()
        Next
        'PGA
        Dim g_PGA_TIME As Single()
        ReDim g_PGA_TIME(accelerogrammi.Count)
        ' Peak ground acceleration times are copied for every accelerogram, whatever the analysis
        ' type.
        For i = 1 To accelerogrammi.Count
            g_PGA_TIME(i) = accelerogrammi.Item(i - 1).PGA_Time
        Next


        ' A list indexed from 1 with one acceleration array per accelerogram; see
        ' GeneraGroundAccelerations for the layout.
        MODALDynamicAccelerations = GeneraGroundAccelerations()


        ''transcrizione degli smorzamento delle curve
        RiempiStruttureDinamiche(seismicPointsEffectiveShearStrainGmax, seismicPointsEffectiveShearStrain, seismicPointsModalDampunitRatio, G_Material)

        ReDim PrescribedAcceleration(accelerazioniAssegnate.Count)
        Dim accTemp As AccelerazioneAssegnata
        ' Prescribed accelerations mark a free direction with one df.sf string and an active
        ' direction with another. Each also carries a tributary length and a 1-based node id and
        ' phase span.
        For j = 1 To accelerazioniAssegnate.Count
            accTemp = accelerazioniAssegnate.Item(j - 1)
            PrescribedAcceleration(j).Name = accTemp.NodeId + 1
            PrescribedAcceleration(j).x = If(accTemp.DirezioneX = AccelerazioneAssegnata.TipiAccelerazione.Free, df.sf(61429), df.sf(61331))
            PrescribedAcceleration(j).y = If(accTemp.DirezioneY = AccelerazioneAssegnata.TipiAccelerazione.Free, df.sf(61429), df.sf(61331))
            PrescribedAcceleration(j).TributaryLength = accTemp.TributaryLength
            PrescribedAcceleration(j).StageStart = accTemp.FaseInizio + 1
            PrescribedAcceleration(j).StageEnd = accTemp.FaseFine + 1
            ' Clearing accTemp only drops the local reference; the list item is left unchanged.
            accTemp = Nothing
        Next

        ReDim AbsorbentBoundarys(contorniSmorzanti.Count)
        Dim contTemp As ContornoSmorzante
        ' Absorbent boundaries use the same free/active string pair and the same 1-based numbering
        ' as prescribed accelerations.
        For j = 1 To contorniSmorzanti.Count
            contTemp = contorniSmorzanti.Item(j - 1)
            AbsorbentBoundarys(j).Name = contTemp.NodeId + 1
            AbsorbentBoundarys(j).x = If(contTemp.DirezioneX = ContornoSmorzante.TipiContorno.Free, df.sf(61429), df.sf(61331))
            AbsorbentBoundarys(j).y = If(contTemp.DirezioneY = ContornoSmorzante.TipiContorno.Free, df.sf(61429), df.sf(61331))
            AbsorbentBoundarys(j).TributaryLength = contTemp.TributaryLength
            AbsorbentBoundarys(j).StageStart = contTemp.FaseInizio + 1
            AbsorbentBoundarys(j).StageEnd = contTemp.FaseFine + 1
            'normale
            AbsorbentBoundarys(j).Dirrection = If(contTemp.Normale = ContornoSmorzante.Normali.Orizzontale, df.sf(57402), df.sf(60503))
            contTemp = Nothing
        Next
        ReDim Dynamic_Loads(carichiDinamici.Count)
        Dim curCarDin As CaricoDinamico
        ' Dynamic loads pass the X and Y amplitudes with a 1-based node id and phase span.
        For j = 1 To carichiDinamici.Count
            curCarDin = carichiDinamici.Item(j - 1)
            Dynamic_Loads(j).Name = curCarDin.NodeId + 1
            Dynamic_Loads(j).x = curCarDin.AmplitudeX
            Dynamic_Loads(j).y = curCarDin.AmplitudeY
            Dynamic_Loads(j).StageStart = curCarDin.FaseInizio + 1
            Dynamic_Loads(j).StageEnd = curCarDin.FaseFine + 1
            curCarDin = Nothing
        Next

        ' A 1-based list of monitored nodes; see GeneraMonitorisedNodes.
        monitoredNodes = GeneraMonitorisedNodes()

        ' The arguments are positional, and many share a type (Short, Double, Boolean), so their
        ' order must match the Solver constructor exactly. Swapping two locals of the same type
        ' still compiles but silently swaps their meaning.
        Return New Solver(solverTipoAnalisi, G_Nodes, G_Elements, G_Material, G_Hydraulic_Material, G_Strenght_Material, G_BeamMaterial, G_Staged_Type, G_Geosynthetic_Element,
G_BOLT_ELEMENT, G_NodeLiner, G_LinerElement, G_Fixed_Nodes, G_Fixed_Potentials, G_Prescribed_Displacements, G_Elastic_Springs,
G_Staged_Construction_Seismic, Staged_Loads, G_DistributedLoads, G_GravitationalLoadsRegion, G_Sink_Loads, GWT_Point, G_Material_Values, g_RegionCount, g_LSB, g_ElementType,
initialGeostaticStress, solutionMode, structuralAnalysisMode, If_SafetyFactor_SetPhi, singleTimeAnalysis, penalValoreBC, GSafetyFactor, initialGWT, calcInitialGWT, G_Kh, G_kv, GMultipleModalAcceleration, MODAL_DeformationMode, formaModale,
tipoRisultatiInterfaccia, selfWeight, GTipoAcquaDelTerreno, SafetyFactorType, StrainIncrement, MaxNumberOfIterationsStep, convTolerance, MaxNumberOfLoadSteps, initialSafetyFactor, G_DeactivateLoadMultiplierLimit, G_DesiredLoadMultiplier,
TangentStiffness, MohrCoulomb, VonMises, ErrorTolerance, MaxNumberOfIterationsPlasticStep, initialStageStart, GWT, peso_unit_Acqua, SaveNthIteration, supportReaction_Existing, seismicMass_start,
GroundMotionType, seismic_NumberOfRecords, seismicRecordsCount, seismicDisplacementRelativeOption, seismic_AbsoluteDisplacementOption, seismic_MassType, seismicNewmarkIterActive,
seismicNewmarkMaxIter, seismicNewmarkTol, SubdivisonFactor, seismicScalingFactor, seismicAmplification, seismicNewmarkLMITD, seismicMassMatrixIter, seismicNewmarkBeta, seismicNewmarkGamma, seism_Theta, seismicRay_K, seismicRay_M, g_Talpha, g_Nalpha, seismicDispRelCaseType,
g_PGA_TIME, MODALDynamicAccelerations, seismicPointsEffectiveShearStrainGmax, seismicPointsEffectiveShearStrain, seismicPointsModalDampunitRatio,
PrescribedAcceleration, AbsorbentBoundarys, Dynamic_Loads, monitoredNodes, spectrumtype, solution_Name, seismicHorizontalAcceleration, SsSsT_SoilFactor, Tb, Tc, Td, ModalDamping, seismicMagnitude, backup_Frm_GroundWaterTable_VSFlexGrid2)

    End Function

#Region "GeneraG"
    ''' <summary>
    ''' Copies each beam material into slot i with Number = i. It takes the elastic and shear
    ''' moduli, area, shear area, moment of inertia, density, yield strength, the AlphaReynolds and
    ''' BetaReynolds values, and the color as an OLE integer.
    ''' </summary>
    Function GeneraG_BeamMaterial() As BeamMaterial_Type()

        Dim g(materialiBeam.Count) As BeamMaterial_Type
        For i = 1 To UBound(g)

            With g(i)
                .Number = i
                .Name = materialiBeam.Item(i - 1).Name
                .YoungModulus = materialiBeam.Item(i - 1).ModuloElastico
                .area = materialiBeam.Item(i - 1).Area
                .InertialMoment = materialiBeam.Item(i - 1).MomentoInerzia
                .ShearModulus = materialiBeam.Item(i - 1).ModuloDiTaglio
                .ShearArea = materialiBeam.Item(i - 1).AreaDiTaglio
                .Density = materialiBeam.Item(i - 1).PesoUnitVolume
                .YieldStrength = materialiBeam.Item(i - 1).ResistenzaSnervamento
                .AlfaR = materialiBeam.Item(i - 1).AlphaReynolds
                .BetaR = materialiBeam.Item(i - 1).BetaReynolds
                .color = ColorTranslator.ToOle(materialiBeam.Item(i - 1).Colore)
            End With
        Next

        Return g
    End Function

    ''' <summary>
    ''' Each bolt gets its two plane-element ends, its material and its stage shifted to 1-based
    ''' ids, plus its end coordinates as Double. Initialize is called before the indexed
    ''' PlaneElement, x and Y entries are written, and Yielded starts as False.
    ''' </summary>
    Function GeneraG_BoltElements() As Bolt_Element_Type()
        Dim g(chiodi.Count) As Bolt_Element_Type
        For j = 1 To UBound(g)
            With g(j)
                .Initialize()
                .PlaneElement(1) = chiodi(j - 1).IDElementA + 1
                .PlaneElement(2) = chiodi(j - 1).IDElementB + 1

                .MaterialType = CShort(chiodi(j - 1).IdMaterial + 1)
                .Name = CInt(j)
                ' The model and the behaviour are each stored as one of two df.sf strings, chosen
                ' by the enum value.
                .ModelType = If(chiodi(j - 1).Modello = Chiodo.Modelli.Anchored, df.sf(38135), df.sf(37983))
                .x(1) = CDbl(chiodi(j - 1).PointA.X)
                .x(2) = CDbl(chiodi(j - 1).PointB.X)
                .Y(1) = CDbl(chiodi(j - 1).PointA.Y)
                .Y(2) = CDbl(chiodi(j - 1).PointB.Y)
                .Stage = CShort(chiodi(j - 1).IDStage + 1)
                .Behaviour = If(chiodi(j - 1).Comportamento = Comportamenti.Randomica, df.sf(38346), df.sf(38181))
                .Yielded = False
            End With
        Next
        Return g
    End Function

    ''' <summary>
    ''' Geosynthetics follow the bolt pattern: Initialize first, then two 1-based end nodes,
    ''' material and stage, a behaviour string, and Yielded as False.
    ''' </summary>
    Function GeneraG_Geosynthetics() As Geosynthetic_Element_Type()
        Dim g(geosintetici.Count) As Geosynthetic_Element_Type
        For j = 1 To UBound(g)
            With g(j)
                .Initialize()
                .Name = CInt(j)
                .Nodes(1) = geosintetici(j - 1).IdNodeA + 1
                .Nodes(2) = geosintetici(j - 1).IdNodeB + 1
                .MaterialType = CShort(geosintetici(j - 1).IdMaterial + 1)
                .Stage = CShort(geosintetici(j - 1).IDStage + 1)
                .Behaviour = If(geosintetici(j - 1).Comportamento = Comportamenti.Randomica, df.sf(32940), df.sf(32951))
                .Yielded = False
            End With
        Next
        Return g
    End Function

    ''' <summary>
    ''' Collects the distinct end nodes of all linear elements in first-seen order; a node's
    ''' position in that list, counted from 1, is its local liner node number. For example, elements
    ''' (5,7) and (7,2) give the list 5,7,2, so global node 8 becomes local node 2. Coordinates are
    ''' read from g_Nodes at the 1-based global index.
    ''' </summary>
    Function GeneraG_LinerNodes(ByVal g_Nodes As Node_Type()) As NodeLiner_Type()
        Dim tmpNodes As New List(Of Integer)
        For Each elem As ElementoLineare In elementiLineari
            If tmpNodes.Contains(elem.IdNodeA) = False Then tmpNodes.Add(elem.IdNodeA)
            If tmpNodes.Contains(elem.IdNodeB) = False Then tmpNodes.Add(elem.IdNodeB)
        Next

        Dim allLinerNodes(tmpNodes.Count) As NodeLiner_Type
        For i As Integer = 1 To UBound(allLinerNodes)
            With allLinerNodes(i)
                .LocalNode = i
                .GlobalNode = tmpNodes(i - 1) + 1
                .x = g_Nodes(.GlobalNode).x
                .y = g_Nodes(.GlobalNode).y
            End With
        Next

        Return allLinerNodes
    End Function

    ''' <summary>
    ''' Rebuilds the same first-seen node list as GeneraG_LinerNodes, walking elementiLineari in the
    ''' same order, so IndexOf+1 matches the LocalNode numbers built there; the two walks must stay
    ''' identical. Continuing that example, element (7,2) gets Nodes 8,3 and LNodes 2,3.
    ''' </summary>
    Function GeneraG_LinerElements(ByVal G_LinerNodes As NodeLiner_Type()) As Liner_Element_Type()

        Dim tmpNodes As New List(Of Integer)

        For Each elem As ElementoLineare In elementiLineari
            If tmpNodes.Contains(elem.IdNodeA) = False Then tmpNodes.Add(elem.IdNodeA)
            If tmpNodes.Contains(elem.IdNodeB) = False Then tmpNodes.Add(elem.IdNodeB)
        Next

        Dim allLinerElements(elementiLineari.Count) As Liner_Element_Type
        For i As Integer = 1 To UBound(allLinerElements)
            With allLinerElements(i)
                .Initialize()
                .Nodes(1) = elementiLineari.Item(i - 1).IdNodeA + 1
                .Nodes(2) = elementiLineari.Item(i - 1).IdNodeB + 1

                .LNodes(1) = tmpNodes.IndexOf(elementiLineari.Item(i - 1).IdNodeA) + 1
                .LNodes(2) = tmpNodes.IndexOf(elementiLineari.Item(i - 1).IdNodeB) + 1

                .Name = i
                .Stage = elementiLineari.Item(i - 1).IDStage + 1
                .MaterialType = elementiLineari.Item(i - 1).IdMaterial + 1
                ' Timoshenko elements get one df.sf string; every other type gets the other.
                .ElementType = If(elementiLineari.Item(i - 1).Tipo = ElementoLineare.Tipi.Timoshenko, df.sf(34136), df.sf(33102))
            End With
        Next

        Return allLinerElements
    End Function
    ''' <summary>
    ''' Returns monitored node ids shifted to 1-based numbering in slots 1 to Count; slot 0 stays 0.
    ''' </summary>
    Function GeneraMonitorisedNodes() As Short()

        Dim nodeArray(nodiMonitorizzati.Count) As Short

        For j = 1 To nodiMonitorizzati.Count
            nodeArray(j) = nodiMonitorizzati.Item(j - 1) + 1
        Next
        Return nodeArray
    End Function

    ''' <summary>
    ''' Slot 0 of the list is Nothing, so accelerogram i sits at index i. Each array is prefixed
    ''' with a 0, so sample k (0-based) sits at index k+1; index 1, the first recorded sample, is
    ''' then set to zero. For example, samples 0.3 and 0.5 become 0, 0, 0.5.
    ''' </summary>
    Function GeneraGroundAccelerations() As List(Of Single())
        Dim cloneGA As New List(Of Single())
        cloneGA.Add(Nothing)


        Dim x As Single() = {0}

        For i = 1 To accelerogrammi.Count
            cloneGA.Add(Enumerable.Concat(x, accelerogrammi.Item(i - 1).GroundAcceleration).ToArray())
            cloneGA(i)(1) = 0.0F
        Next
        Return cloneGA
    End Function
    ''' <summary>
    ''' Copies each plane element with 1-based node, material and region ids. Nodes 4 to 6 are
    ''' filled only for 6-node triangles and are 0 otherwise. The region color is taken from the
    ''' element's material, indexed with the 0-based IdMaterial.
    ''' </summary>
    Function GeneraG_Elements() As Element_Type()
        Dim g(elementiPiani.Count) As Element_Type
        For j = 1 To UBound(g)
            With g(j)
                .Initialize()
                .Name = CInt(j)
                .Nodes(1) = CInt(elementiPiani.Item(j - 1).IdNodes(0) + 1)
                .Nodes(2) = CInt(elementiPiani.Item(j - 1).IdNodes(1) + 1)
                .Nodes(3) = CInt(elementiPiani.Item(j - 1).IdNodes(2) + 1)

                .Nodes(4) = If(mesh.ElementType = MeshClass.ElementTypes.TriangoloCon6Nodi, CInt(elementiPiani.Item(j - 1).IdNodes(3) + 1), CInt(0))
                .Nodes(5) = If(mesh.ElementType = MeshClass.ElementTypes.TriangoloCon6Nodi, CInt(elementiPiani.Item(j - 1).IdNodes(4) + 1), CInt(0))
                .Nodes(6) = If(mesh.ElementType = MeshClass.ElementTypes.TriangoloCon6Nodi, CInt(elementiPiani.Item(j - 1).IdNodes(5) + 1), CInt(0))

                .MaterialType = CShort(elementiPiani.Item(j - 1).IdMaterial + 1)
                .RegionType = CShort(elementiPiani.Item(j - 1).IdRegione + 1)

                .RegionColor = ColorTranslator.ToOle(materiali(elementiPiani.Item(j - 1).IdMaterial).Colore)
            End With
        Next


        Return g
    End Function

    ''' <summary>
    ''' Nodes are numbered by position, and each coordinate passes through ToString and ValR before
    ''' it is stored.
    ''' </summary>
    Function GeneraG_Nodes() As Node_Type()
        Dim g(nodi.Count) As Node_Type
        For j = 1 To UBound(g)
            With g(j)
                .Name = CInt(j)

                .x = ValR(nodi.Item(j - 1).X.ToString)
                .y = ValR(nodi.Item(j - 1).Y.ToString)
            End With
        Next
        Return g
    End Function

    ''' <summary>
    ''' Copies each material's elastic, weight, K0, Rayleigh and dynamic properties into slot j with
    ''' Number = j, keeping the decay curve name in DynamicProperties for the curve fill later on.
    ''' </summary>
    Function GeneraG_Material() As Material_Type()
        Dim g(materiali.Count) As Material_Type
        For j = 1 To UBound(g)
            With g(j)
                .Number = j
                .Name = materiali.Item(j - 1).Name
                .YoungModulus = materiali.Item(j - 1).ModuloElastico
                .PoissonRatio = materiali.Item(j - 1).CoeffPoisson
                .Thickness = materiali.Item(j - 1).Spessore
                .Density = materiali.Item(j - 1).PesoUnitVolume
                .K0 = materiali.Item(j - 1).CoeffSpintaRiposo
                .RayleighMass = materiali.Item(j - 1).RayleighMass
                .RayleighStiffness = materiali.Item(j - 1).RigidezzaRayleigh
                .GMax = materiali.Item(j - 1).GMax
                .G0 = materiali.Item(j - 1).G0
                .DampingRatio = materiali.Item(j - 1).RapportoSmorzamento
                .ShearVelocity = materiali.Item(j - 1).OndeDiTaglioVS
                .CompressionVelocity = materiali.Item(j - 1).OndeDiCompressioneVP
                .DynamicProperties = materiali.Item(j - 1).DynamicProperties
                .color = ColorTranslator.ToOle(materiali.Item(j - 1).Colore)
            End With
        Next
        Return g
    End Function

    ''' <summary>
    ''' For each phase, the state of region i (0-based in StatiRegioni) goes to Region(i+1). Active
    ''' and inactive regions get their own df.sf strings, and any other state gets a third.
    ''' </summary>
    Function GeneraG_StageConstruction() As Staged_Type()
        Dim g(fasi.Count) As Staged_Type
        Dim tmpString As String
        For j = 1 To UBound(g)
            With g(j)
                .Initialize()
                .Name = j

                For i = 0 To fasi.Item(j - 1).StatiRegioni.Count - 1

                    Select Case fasi.Item(j - 1).StatiRegioni(i)
                        Case Module_Dati.StatoRegione.Attiva
                            tmpString = df.sf(34100)
                        Case Module_Dati.StatoRegione.Inattiva
                            tmpString = df.sf(34092)
                        Case Else
                            tmpString = df.sf(34266)
                    End Select

                    .Region(i + 1) = tmpString
                Next


            End With

        Next
        Return g
    End Function

#End Region
    ''' <summary>
    ''' Duplica le Strutture G_Gmax_Su_Smorzamento e G_EffectiveShearStrain tanto quanto il materiale selezionato, es:<para/>inserisco prima acciaio, poi calcestruzzo, poi argilla, infine duplica le curve tanto quanto il più grande quindi 2 volte.<para/>hp La curva maggiore è prima, poi le sovrascriverò così il vettore pesa di meno.
    ''' </summary>
    ''' <param name="g_su_Gmax"></param>
    ''' <param name="dynamic_DampingRatio"></param>
    ''' <param name="dynamic_EffectiveShearStrain"></param>
    ''' <param name="g_Material"></param>
    Private Sub RiempiStruttureDinamiche(ByRef g_su_Gmax As Double(,), ByRef dynamic_DampingRatio As Double(,), ByRef dynamic_EffectiveShearStrain As Double(,), Optional ByRef g_Material As DaltaBex.Strutture.Material_Type() = Nothing)
        ' Sizing must come first, because the fill writes into rows 1 to UBound(g_Material) and
        ' into columns up to the longest curve length, which only the resized matrices hold.
        RidimensionaStruttureDinamiche(g_su_Gmax, dynamic_DampingRatio, dynamic_EffectiveShearStrain, g_Material)

        ' Row i is filled from the curve named by material i; row 0 is left at zero.
        For i As Integer = 1 To UBound(g_Material)
            RiempiStruttureDinamiche(dynamic_EffectiveShearStrain, g_su_Gmax, dynamic_DampingRatio, g_Material(i).DynamicProperties, i)
        Next

    End Sub

    ''' <summary>
    ''' Ridimensiona le Strutture
    ''' </summary>
    ''' <param name="g_su_Gmax"></param>
    ''' <param name="dynamic_DampingRatio"></param>
    ''' <param name="dynamic_EffectiveShearStrain"></param>
    ''' <param name="g_Material"></param>
    Public Sub RidimensionaStruttureDinamiche(ByRef g_su_Gmax As Double(,), ByRef dynamic_DampingRatio As Double(,), ByRef dynamic_EffectiveShearStrain As Double(,), Optional ByRef g_Material As DaltaBex.Strutture.Material_Type() = Nothing)
        'Trova il numero maggiore di curve
        Dim curvaPifGrande As Integer = Integer.MinValue
        ' The column count is the largest strain point count over all curves, so every curve fits
        ' after the reserved column 0.
        For Each curvaCorrente As CurvaDecadimento In gestoreCurveDecadimento.Curve
            If curvaCorrente.Dynamic_EffectiveShearStrain.Count > curvaPifGrande Then
                curvaPifGrande = curvaCorrente.Dynamic_EffectiveShearStrain.Count
            End If
        Next

        ' Without a material array only row 0 exists, which is the row the standalone fill uses by
        ' default.
        Dim LimiteMateriale As Integer = 0
        If g_Material IsNot Nothing Then LimiteMateriale = UBound(g_Material)

        ' Each matrix gets rows 0 to LimiteMateriale and columns 0 to the longest count; for 3
        ' materials and a longest curve of 12 points, that is 4 by 13.
        g_su_Gmax = New Double(LimiteMateriale, curvaPifGrande) {}
        dynamic_DampingRatio = New Double(LimiteMateriale, curvaPifGrande) {}
        dynamic_EffectiveShearStrain = New Double(LimiteMateriale, curvaPifGrande) {}
    End Sub

    ''' <summary>
    ''' Riempie le Strutture G_su_Gmax, dynamic_DampingRatio, dynamic_EffectiveShearStrain
    ''' </summary>
    ''' <param name="caso">Nome della curva che voglio usare</param>
    ''' <param name="selectedMaterial">Numero della riga corrente</param>
    Public Sub RiempiStruttureDinamiche(ByRef dynamic_EffectiveShearStrain As Double(,), ByRef g_su_Gmax As Double(,), ByRef dynamic_DampingRatio As Double(,), ByVal caso As String, Optional ByVal selectedMaterial As Integer = -1)
        ' -1 means no material row was given, so row 0 is used, which matches a matrix sized
        ' without materials.
        If selectedMaterial = -1 Then selectedMaterial = 0

        Dim curvaCorrente As CurvaDecadimento = gestoreCurveDecadimento.GetCurveFromName(caso)
        ' Column 0 of g_su_Gmax records how many points follow, so readers know where the row's
        ' data ends; for a 10-point curve, columns 1 to 10 hold data and column 0 holds 10. The
        ' other two matrices leave column 0 at zero.
        g_su_Gmax(selectedMaterial, 0) = curvaCorrente.Dynamic_EffectiveShearStrain.Count
        ' All three curve lists are read with the same index, so the G_su_Gmax and damping lists
        ' must be at least as long as the strain list.
        For i As Integer = 1 To curvaCorrente.Dynamic_EffectiveShearStrain.Count
            dynamic_EffectiveShearStrain(selectedMaterial, i) = curvaCorrente.Dynamic_EffectiveShearStrain(i - 1)
            g_su_Gmax(selectedMaterial, i) = curvaCorrente.G_su_Gmax(i - 1)
            dynamic_DampingRatio(selectedMaterial, i) = curvaCorrente.Dynamic_DampingRatio(i - 1)
        Next


    End Sub


End Module
