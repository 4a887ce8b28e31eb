''' <summary>
''' Command identifiers for ribbon buttons, grouped by ribbon area rather than by value. Keep every
''' value distinct so one number always names one command.
''' </summary>
Module Module_Tag


#Region "InizializzoTagPulsanti"

    ''' <summary>
    ''' The four file commands take consecutive values, 1059 to 1062. These fields are ReadOnly
    ''' rather than Const, so none of them can appear where VB needs a constant expression, such as
    ''' a Const declaration or an attribute argument.
    ''' </summary>
    Public ReadOnly TAG_Nuovo As Integer = 1059
    Public ReadOnly TAG_Apri As Integer = 1060
    Public ReadOnly TAG_Salva As Integer = 1061
    Public ReadOnly TAG_SalvaConNome As Integer = 1062

    ''' <summary>
    ''' Values in this group follow no order: 1000 for mesh generation sits beside 1524 and 1045. A
    ''' command's neighbour in this list says nothing about its number.
    ''' </summary>
    Public ReadOnly TAG_DatiGenerali As Integer = 1524
    Public ReadOnly TAG_ArchivioMateriali As Integer = 1045
    Public ReadOnly TAG_GenerazioneMesh As Integer = 1000
    Public ReadOnly TAG_InfittimentoMesh As Integer = 1285
    Public ReadOnly TAG_TrasfElemOrdSUp As Integer = 1286
    Public ReadOnly TAG_Dati As Integer = 1094

    Public ReadOnly TAG_FasiDiCostruzione As Integer = 1098
    Public ReadOnly TAG_FaseCorrente As Integer = 1106

    ''' <summary>
    ''' The selection commands fill 1173 to 1185 with no gaps, but declaration order differs from
    ''' value order: 1179 is declared after 1181. Check the numbers, not the line order, before
    ''' picking a new value.
    ''' </summary>
    Public ReadOnly TAG_SelezionaPolilinea As Integer = 1173
    Public ReadOnly TAG_SelezionaNodoSingolo As Integer = 1174
    Public ReadOnly TAG_SelezionaGruppoNodi As Integer = 1175
    Public ReadOnly TAG_SelezionaElementoSingolo As Integer = 1176
    Public ReadOnly TAG_SelezionaGruppoDiElementi As Integer = 1177
    Public ReadOnly TAG_SelezionaSingoloElementoLineare As Integer = 1178
    Public ReadOnly TAG_SelezionaSingoloChiodo As Integer = 1180
    Public ReadOnly TAG_SelezionaSingoloGeosintetico As Integer = 1181
    Public ReadOnly TAG_SelezionaElementiLineari As Integer = 1179
    Public ReadOnly TAG_SelezionaChiodi As Integer = 1182
    Public ReadOnly TAG_SelezionaGeosintetici As Integer = 1183
    Public ReadOnly TAG_SelezionaElementiDiContorno As Integer = 1184
    Public ReadOnly TAG_SelezionaRegione As Integer = 1185

    ''' <summary>
    ''' This group mixes scattered values, from 1092 to 1481, with the block 1189 to 1195 for the
    ''' linear-element and sort commands. The value right after that block, 1196, is taken by
    ''' TAG_Shortcut.
    ''' </summary>
    Public ReadOnly TAG_AggiungiVincoli As Integer = 1139
    Public ReadOnly TAG_AggiungiCarichiNodali As Integer = 1155
    Public ReadOnly TAG_AggiungiCarichiDistribuiti As Integer = 1156
    Public ReadOnly TAG_AggiungiChiodi As Integer = 1130
    Public ReadOnly TAG_AggiungiFalda As Integer = 1135
    Public ReadOnly TAG_CarichiGravitazionali As Integer = 1092
    Public ReadOnly TAG_AggiungiNodiLineari As Integer = 1190
    Public ReadOnly TAG_AggiungiFrames As Integer = 1191
    Public ReadOnly TAG_AggiungiElementiLineari As Integer = 1189
    Public ReadOnly TAG_LinersSortByX As Integer = 1192
    Public ReadOnly TAG_LinersSortByY As Integer = 1193
    Public ReadOnly TAG_AggiungiGeosintetici As Integer = 1125
    Public ReadOnly TAG_GridSortByX As Integer = 1194
    Public ReadOnly TAG_GridSortByY As Integer = 1195
    Public ReadOnly TAG_AggiungiNodimonitorizzati As Integer = 1481
    Public ReadOnly TAG_EliminaSelezione As Integer = 1378

    ''' <summary>
    ''' Only 1211 to 1213 are consecutive here; the other analysis values are scattered between 1351
    ''' and 1509.
    ''' </summary>
    Public ReadOnly TAG_AnalisiLineare As Integer = 1211
    Public ReadOnly TAG_AnalisiNonLineare As Integer = 1212
    Public ReadOnly TAG_AnalisiConFalda As Integer = 1396
    Public ReadOnly TAG_AnalisiModale As Integer = 1509
    Public ReadOnly TAG_Accelerogrammi As Integer = 1473
    Public ReadOnly TAG_AnalisiRispostaSismica As Integer = 1431
    Public ReadOnly TAG_PlotRisultati As Integer = 1213
    Public ReadOnly TAG_RisultatiNumerici As Integer = 1351

    ''' <summary>
    ''' The zoom values run from 1067 to 1069 but are declared as All, In, Out, so TAG_ZoomAll holds
    ''' the largest of the three. The next value, 1070, belongs to TAG_Distanza.
    ''' </summary>
    Public ReadOnly TAG_OpzioniDisegno As Integer = 1166
    Public ReadOnly TAG_ZoomAll As Integer = 1069
    Public ReadOnly TAG_ZoomIn As Integer = 1067
    Public ReadOnly TAG_ZoomOut As Integer = 1068
    Public ReadOnly TAG_Stampa As Integer = 1158
    Public ReadOnly TAG_EvidenziaRegioni As Integer = 1414
    Public ReadOnly TAG_CopiaImmagine As Integer = 1386
    Public ReadOnly TAG_DXF As Integer = 1596
    Public ReadOnly TAG_Relazione As Integer = 1520

    ''' <summary>
    ''' 1639 to 1642 are consecutive, while 1196, 1387 and 1675 stand apart.
    ''' </summary>
    Public ReadOnly TAG_Shortcut As Integer = 1196
    Public ReadOnly TAG_CambiaLingua As Integer = 1387
    Public ReadOnly TAG_Supporto As Integer = 1639
    Public ReadOnly TAG_Help As Integer = 1640
    Public ReadOnly TAG_Registrazione As Integer = 1641
    Public ReadOnly TAG_InfoSoftware As Integer = 1642
    Public ReadOnly TAG_ControllaAggiornamenti As Integer = 1675

    ''' <summary>
    ''' 1065 lies just past the file group's 1059 to 1062, though it is declared far from it.
    ''' </summary>
    Public ReadOnly TAG_ApriCartellaPrincipale As Integer = 1065


    ''' <summary>
    ''' These four fields have no As clause. Module fields get no type inference, so they are typed
    ''' Object and each holds a boxed Integer.
    ''' </summary>
    Public ReadOnly TAG_AggiungiImmagine = 1563
    ''' <summary>
    ''' The image commands span 1563 to 1567. The value between them, 1565, is TAG_MostraImmagine,
    ''' declared further down, so this band has no free value.
    ''' </summary>
    Public ReadOnly TAG_RimuoviImmagine = 1564
    Public ReadOnly TAG_TraslaRispettoAUnPunto = 1566
    Public ReadOnly TAG_CalibraImmagine = 1567

    ''' <summary>
    ''' 1008 and 1013 share the low range with TAG_GenerazioneMesh's 1000.
    ''' </summary>
    Public ReadOnly TAG_Punto As Integer = 1013
    Public ReadOnly TAG_Poligono As Integer = 1632
    Public ReadOnly TAG_Circonferenza As Integer = 1008
    Public ReadOnly TAG_Distanza As Integer = 1070
    Public ReadOnly TAG_CancellaPunti As Integer = 1573
    Public ReadOnly TAG_Snap As Integer = 1585

    Public ReadOnly TAG_Template As Integer = 1018
    Public ReadOnly TAG_ImpostazioniMesh As Integer = 1107
    Public ReadOnly TAG_MostraNumeroRegioni As Integer = 1309

    ''' <summary>
    ''' This field has no As clause, so it is typed Object like the image commands above.
    ''' </summary>
    Public ReadOnly TAG_MostraImmagine = 1565

    Public ReadOnly TAG_Importa As Integer = 1310
    Public ReadOnly TAG_MostraSpettro As Integer = 1494
    Public ReadOnly TAG_ForzeInterne As Integer = 1591

    ''' <summary>
    ''' Copy and paste take 1167 and 1168, directly after TAG_OpzioniDisegno's 1166.
    ''' </summary>
    Public ReadOnly TAG_Copia As Integer = 1167
    Public ReadOnly TAG_Incolla As Integer = 1168
    Public ReadOnly TAG_Deseleziona As Integer = 1199

    Public ReadOnly TAG_ModelloCompleto As Integer = 1208
    Public ReadOnly TAG_FasePrecedente As Integer = 1209
    Public ReadOnly TAG_FaseSuccessiva As Integer = 1210

    Public ReadOnly TAG_FileRecenti As Integer = 1411

    Public ReadOnly TAG_Chiudi As Integer = 1417

    ''' <summary>
    ''' These two values sit outside the band used by the other commands. Any new identifier must
    ''' not collide with them either.
    ''' </summary>
    Public ReadOnly TAG_DividiPoligono As Integer = 9999
    ''' <summary>
    ''' Apart from 9999, every other value in this module lies between 1000 and 1675.
    ''' </summary>
    Public ReadOnly TAG_Sisma As Integer = 10050
#End Region


End Module
