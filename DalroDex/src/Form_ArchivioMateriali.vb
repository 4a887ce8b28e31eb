Imports System.IO
Imports C1.Win.FlexGrid

''' <summary>
''' Archive of the project's soil materials (Materiale) and beam materials (MaterialeBeam), one grid
''' row each. Column k of a grid holds argument k of the class constructor, so a row turns into a
''' material with the same constructor call that the project file uses. The grids work on copies:
''' Module_Dati.materiali and materialiBeam are replaced only on OK, in place, so other references
''' to the two lists stay valid. Element material ids are positions in these lists.
''' </summary>
<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Public Class Form_ArchivioMateriali

    ' Soil grid columns (argument number of the Materiale constructor).
    Private Const COL_COLORE As Integer = 2
    Private Const COL_CURVA As Integer = 15
    Private Const COL_CRITERIO As Integer = 20

    Private ReadOnly mats As New List(Of Materiale)(materiali)
    Private ReadOnly beams As New List(Of MaterialeBeam)(materialiBeam)

    Public Sub New()
        InitializeComponent()
        TranslateForm(Me)

        PreparaGriglia(fgMateriali, {Lr(1028, "Nome"), Lr(1029, "Colore"), Lr(1033, "E") & Environment.NewLine & sf(91930), Lr(1034, "ni"),
                                     Lr(1035, "t") & Environment.NewLine & sf(91939), Lr(1575, "g") & Environment.NewLine & sf(92101), Lr(1037, "Ko"),
                                     Lr(1038, "alpha"), Lr(1046, "beta"), Lr(1039, "Gmax") & Environment.NewLine & sf(91930),
                                     Lr(1040, "G0") & Environment.NewLine & sf(91930), Lr(1041, "Damping") & Environment.NewLine & sf(91360),
                                     Lr(1042, "Vs") & Environment.NewLine & sf(91272), Lr(1043, "Vp") & Environment.NewLine & sf(91272), Lr(1583, "Curve"),
                                     Lr(1052, "Cu") & Environment.NewLine & sf(91422), Lr(1053, "C") & Environment.NewLine & sf(91422),
                                     Lr(1047, "phi") & Environment.NewLine & sf(72545), Lr(1048, "psi") & Environment.NewLine & sf(72545),
                                     Lr(1049, "mod. di rott."), Lr(1050, "Kx") & Environment.NewLine & sf(91272), Lr(1051, "Ky") & Environment.NewLine & sf(91272)})
        PreparaGriglia(fgBeam, {Lr(1028, "Nome"), Lr(1029, "Colore"), Lr(1033, "E") & Environment.NewLine & sf(71739), Lr(1118, "A") & Environment.NewLine & sf(71724),
                                Lr(1119, "I") & Environment.NewLine & sf(71876), Lr(1120, "G") & Environment.NewLine & sf(71739),
                                Lr(1121, "A*") & Environment.NewLine & sf(71724), Lr(1036, "g") & Environment.NewLine & sf(71871),
                                Lr(1122, "Rs") & Environment.NewLine & sf(72054), Lr(1123, "α"), Lr(1124, "β")})

        Dim criteri As New Dictionary(Of Materiale.CriteriDiRottura, String)
        For Each c As Materiale.CriteriDiRottura In [Enum].GetValues(GetType(Materiale.CriteriDiRottura))
            criteri.Add(c, c.ToString.Replace("_", " "))
        Next
        fgMateriali.Cols(COL_CRITERIO).DataMap = criteri
        AggiornaMappaCurve()

        RiempiGriglia(fgMateriali)
        RiempiGriglia(fgBeam)
    End Sub

#Region "Griglie"

    ''' <summary>
    ''' One fixed column with the row number, then one column per constructor argument. The colour
    ''' column is never typed into: a double click opens the colour dialog.
    ''' </summary>
    Private Shared Sub PreparaGriglia(fg As C1FlexGrid, intestazioni As String())
        SetFGridProperties(fg)
        fg.Cols.Count = intestazioni.Length + 1
        fg.Cols.Fixed = 1
        fg.Rows.Fixed = 1
        fg.Rows.Count = 1
        fg(0, 0) = Lr(1015, "N°")
        For c As Integer = 1 To intestazioni.Length
            fg(0, c) = intestazioni(c - 1)
        Next
        fg.Cols(0).Width = 30
        fg.Cols(COL_COLORE).AllowEditing = False
        fg.AutoSizeRow(0)
    End Sub

    Private Sub AggiornaMappaCurve()
        Dim nomi As New Dictionary(Of String, String)
        For Each c As CurvaDecadimento In gestoreCurveDecadimento.Curve
            nomi(c.Name) = c.Name
        Next
        fgMateriali.Cols(COL_CURVA).DataMap = nomi
    End Sub

    Private Function Lista(fg As C1FlexGrid) As IList
        Return If(fg Is fgMateriali, DirectCast(mats, IList), beams)
    End Function

    Private Shared Function Campi(o As Object) As Object()
        Return If(TypeOf o Is Materiale, CampiMateriale(o), CampiBeam(o))
    End Function

    Private Sub RiempiGriglia(fg As C1FlexGrid)
        fg.Rows.Count = Lista(fg).Count + 1
        For r As Integer = 1 To fg.Rows.Count - 1
            RiempiRiga(fg, r)
        Next
        fg.AutoSizeCols()
        fg.AutoSizeRow(0)
    End Sub

    Private Sub RiempiRiga(fg As C1FlexGrid, r As Integer)
        Dim v As Object() = Campi(Lista(fg)(r - 1))
        fg(r, 0) = r
        For c As Integer = 1 To v.Length
            If c = COL_COLORE Then
                Flex_AssegnaColore(fg, r, c, v(c - 1))
            Else
                fg(r, c) = v(c - 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The edited row is turned back into a material: text typed in a number column is read with
    ''' ValR, so a value that is not a number becomes 0, as in the project file. The row is then shown
    ''' again from the new material.
    ''' </summary>
    Private Sub Griglia_AfterEdit(sender As Object, e As RowColEventArgs) Handles fgMateriali.AfterEdit, fgBeam.AfterEdit
        Dim fg As C1FlexGrid = sender
        If e.Row < fg.Rows.Fixed Then Exit Sub
        Dim v As Object() = Campi(Lista(fg)(e.Row - 1))
        For c As Integer = 1 To v.Length
            If c <> COL_COLORE Then v(c - 1) = fg(e.Row, c)
        Next
        AggiornaRiga(fg, e.Row, v)
    End Sub

    Private Sub AggiornaRiga(fg As C1FlexGrid, r As Integer, v As Object())
        Lista(fg)(r - 1) = If(fg Is fgMateriali, DirectCast(MaterialeDaCampi(v), Object), BeamDaCampi(v))
        RiempiRiga(fg, r)
    End Sub

    Private Sub Griglia_DoubleClick(sender As Object, e As EventArgs) Handles fgMateriali.DoubleClick, fgBeam.DoubleClick
        Dim fg As C1FlexGrid = sender
        If fg.Row < fg.Rows.Fixed OrElse fg.Col <> COL_COLORE Then Exit Sub
        Dim v As Object() = Campi(Lista(fg)(fg.Row - 1))
        Using cd As New ColorDialog With {.Color = v(COL_COLORE - 1), .FullOpen = True}
            If cd.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            v(COL_COLORE - 1) = cd.Color
        End Using
        AggiornaRiga(fg, fg.Row, v)
    End Sub

    Private Function GrigliaCorrente() As C1FlexGrid
        Return If(TabControl1.SelectedTab Is TP_Beam, fgBeam, fgMateriali)
    End Function

    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        B_Curva.Enabled = GrigliaCorrente() Is fgMateriali
    End Sub

#End Region

#Region "Pulsanti"

    ''' <summary>
    ''' A new material takes the values of the default placeholders that MdiForm1 adds for missing
    ''' materials, a colour from a short cycle and the first decay curve.
    ''' </summary>
    Private Sub B_Aggiungi_Click(sender As Object, e As EventArgs) Handles B_Aggiungi.Click
        Dim fg As C1FlexGrid = GrigliaCorrente()
        Dim l As IList = Lista(fg)
        Dim colori As Color() = {Color.SandyBrown, Color.YellowGreen, Color.LightSkyBlue, Color.Khaki, Color.Plum, Color.LightSalmon, Color.Silver}
        Dim nome As String = String.Format(Lr("MaterialeNuovo", "Materiale {0}"), l.Count + 1)
        Dim colore As Color = colori(l.Count Mod colori.Length)
        If fg Is fgMateriali Then
            If gestoreCurveDecadimento.Curve.Count = 0 Then
                MessageBox.Show(Lr("NessunaCurva", "Nessuna curva di decadimento disponibile."), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
            mats.Add(New Materiale(nome, colore, 100000, 0.3, 1, 25, 1, 0, 0, 3846.153, 3846.153, 0.02, 240, 240,
                                   gestoreCurveDecadimento.Curve(0).Name, 100, 15, 36, 20, Materiale.CriteriDiRottura.EquivalentElastic, 0.000001, 0.000001))
        Else
            beams.Add(New MaterialeBeam(nome, colore, 10000000, 0.01, 0.000675, 3846153.8, 0.0033333334, 25, 100, 0.2, 0.02))
        End If
        RiempiGriglia(fg)
        fg.Select(fg.Rows.Count - 1, 1)
    End Sub

    ''' <summary>
    ''' Removes the selected rows. Materials after them move up one place; elements left pointing past
    ''' the end of the list get a placeholder material from MdiForm1 on OK.
    ''' </summary>
    Private Sub B_Elimina_Click(sender As Object, e As EventArgs) Handles B_Elimina.Click
        Dim fg As C1FlexGrid = GrigliaCorrente()
        Dim s As CellRange = fg.Selection
        If fg.Row < fg.Rows.Fixed Then Exit Sub
        For r As Integer = Math.Max(s.r1, s.r2) To Math.Max(fg.Rows.Fixed, Math.Min(s.r1, s.r2)) Step -1
            Lista(fg).RemoveAt(r - 1)
        Next
        RiempiGriglia(fg)
    End Sub

    ''' <summary>
    ''' Shows the decay curves with their chart, starting on the curve of the selected soil; the curve
    ''' confirmed becomes the curve of that soil.
    ''' </summary>
    Private Sub B_Curva_Click(sender As Object, e As EventArgs) Handles B_Curva.Click
        If gestoreCurveDecadimento.Curve.Count = 0 Then
            MessageBox.Show(Lr("NessunaCurva", "Nessuna curva di decadimento disponibile."), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim r As Integer = fgMateriali.Row
        Dim indice As Integer = If(r >= 1, gestoreCurveDecadimento.GetCurveIndexFromName(mats(r - 1).DynamicProperties), -1)
        Using f As New Form_PropDinamiche(indice)
            If f.ShowDialog(Me) <> DialogResult.OK OrElse r < 1 OrElse f.SelectedPropertyIndex < 0 Then Exit Sub
            Dim v As Object() = CampiMateriale(mats(r - 1))
            v(COL_CURVA - 1) = gestoreCurveDecadimento.Curve(f.SelectedPropertyIndex).Name
            AggiornaRiga(fgMateriali, r, v)
        End Using
    End Sub

    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        materiali.Clear()
        materiali.AddRange(mats)
        materialiBeam.Clear()
        materialiBeam.AddRange(beams)
        DialogResult = DialogResult.OK
    End Sub

#End Region

#Region "Record: campi e file di progetto"

    ''' <summary>The 22 constructor arguments of a soil material, in order.</summary>
    Private Shared Function CampiMateriale(m As Materiale) As Object()
        With m
            Return { .Name, .Colore, .ModuloElastico, .CoeffPoisson, .Spessore, .PesoUnitVolume, .CoeffSpintaRiposo, .RayleighMass, .RigidezzaRayleigh,
                     .GMax, .G0, .RapportoSmorzamento, .OndeDiTaglioVS, .OndeDiCompressioneVP, .DynamicProperties, .CoesioneNonDrenata, .Coesione,
                     .AngoloAttrito, .AngoloDilatanza, .CriterioRottura, .PermeabilityX, .PermeabilityY}
        End With
    End Function

    Private Shared Function MaterialeDaCampi(v As Object()) As Materiale
        Dim n = Function(i As Integer) CSng(ValR(v(i)))
        Return New Materiale(CStr(v(0)), CType(v(1), Color), n(2), n(3), n(4), n(5), n(6), n(7), n(8), n(9), n(10), n(11), n(12), n(13), CStr(v(14)),
                             n(15), n(16), n(17), n(18), CType(CInt(v(19)), Materiale.CriteriDiRottura), n(20), n(21))
    End Function

    ''' <summary>The 11 constructor arguments of a beam material, in order.</summary>
    Private Shared Function CampiBeam(m As MaterialeBeam) As Object()
        With m
            Return { .Name, .Colore, .ModuloElastico, .Area, .MomentoInerzia, .ModuloDiTaglio, .AreaDiTaglio, .PesoUnitVolume, .ResistenzaSnervamento,
                     .AlphaReynolds, .BetaReynolds}
        End With
    End Function

    Private Shared Function BeamDaCampi(v As Object()) As MaterialeBeam
        Dim n = Function(i As Integer) CSng(ValR(v(i)))
        Return New MaterialeBeam(CStr(v(0)), CType(v(1), Color), n(2), n(3), n(4), n(5), n(6), n(7), n(8), n(9), n(10))
    End Function

    ''' <summary>
    ''' One line per material, the constructor arguments joined by the field separator that the
    ''' project reader splits on. Numbers are written in round-trip form ("R") in the current culture
    ''' and read back with ValR; colours as their ARGB integer; the failure criterion as its integer.
    ''' </summary>
    Private Shared Sub ScriviRecord(sw As StreamWriter, v As Object())
        Dim testi As New List(Of String)
        For Each o As Object In v
            If TypeOf o Is Color Then
                testi.Add(DirectCast(o, Color).ToArgb.ToString)
            ElseIf TypeOf o Is Single Then
                testi.Add(DirectCast(o, Single).ToString("R"))
            ElseIf TypeOf o Is [Enum] Then
                testi.Add(CInt(o).ToString)
            Else
                testi.Add(CStr(o))
            End If
        Next
        sw.WriteLine(String.Join(sf(127748), testi))
    End Sub

    Private Shared Function LeggiRecord(reader As CustomStreamReader, Optional riga As String = Nothing) As Object()
        Dim v As Object() = If(riga, reader.ReadLine).Split(sf(127748)).Cast(Of Object).ToArray
        v(1) = Color.FromArgb(CInt(ValR(v(1))))
        Return v
    End Function

    Public Shared Sub SalvaMaterialeSuFile(sw As StreamWriter, m As Materiale)
        ScriviRecord(sw, CampiMateriale(m))
    End Sub

    Public Shared Sub SalvaMaterialeBeamSuFile(sw As StreamWriter, m As MaterialeBeam)
        ScriviRecord(sw, CampiBeam(m))
    End Sub

    ''' <summary>
    ''' contenutoFileDB holds the curve names of the file that contain the field separator, as written
    ''' (MdiForm1.ApriProgetto.vb). Such a name, stored whole in the material's curve field, would split into
    ''' several fields: it is first replaced by the name without separators, the name under which the
    ''' curve was loaded, so that the material refers to a loaded curve.
    ''' </summary>
    Public Shared Function LeggiMaterialeDaFile(reader As CustomStreamReader, contenutoFileDB As List(Of String)) As Materiale
        Dim riga As String = reader.ReadLine
        Dim sep As String = sf(127748)
        For Each nome As String In contenutoFileDB
            riga = riga.Replace(sep & nome & sep, sep & nome.Replace(sep, "") & sep)
        Next
        Return MaterialeDaCampi(LeggiRecord(reader, riga))
    End Function

    Public Shared Function LeggiMaterialeBeamDaFile(reader As CustomStreamReader) As MaterialeBeam
        Return BeamDaCampi(LeggiRecord(reader))
    End Function

#End Region

End Class
