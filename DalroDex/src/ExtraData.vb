Namespace Global.ExtraData
    ''' <summary>
    ''' The program's table of the strings its code hides behind ids (df.sf, sf). It holds no text: each id gives one
    ''' opaque token, a character of Unicode's private use area (U+E000 on), so a value reads back and compares equal
    ''' under the same id and a token used as a Split separator splits as one character. Where the code writes a
    ''' value under one id and tests or reads it back under another, Pairs sends the second id to the first, so both
    ''' give one token. DaltaBex's StringTable uses the same rule and sends its ids to the ids written here by
    ''' Module_Calcolo. Uses that need a value of a given form get a neutral one of that form.
    ''' </summary>
    Public NotInheritable Class ClassDefaultValues
        ' Id tested or read back, id the value was written under: one pair a line, what it is, where written / where tested.
        Private Shared ReadOnly Pairs As Integer(,) = {
            {32940, 38346}, ' behaviour Randomica, the geosynthetic code written as the nail one (one solver id tests both): Module_Calcolo.vb:751 / Module_Calcolo.vb:732
            {32951, 38181}, ' behaviour Lineare, the geosynthetic code written as the nail one: Module_Calcolo.vb:751 / Module_Calcolo.vb:732
            {7403, 34100}, ' active region: Module_Calcolo.vb:938 / DisegnoRisultati.Deformate.vb:122
            {3449, 34100}, ' active region: Module_Calcolo.vb:938 / DisegnoRisultati.Deformate.vb:620
            {12845, 34100}, ' active region: Module_Calcolo.vb:938 / DisegnoRisultati.VettoriSpostamenti.vb:43
            {13656, 34100}, ' active region: Module_Calcolo.vb:938 / DisegnoRisultati.SmoothStresses.vb:72
            {61104, 34100}, ' active region: Module_Calcolo.vb:938 / DisegnoRisultati.CurveDiLivello.vb:262
            {5186, 38135}, ' anchored bolt: Module_Calcolo.vb:726 / DisegnoRisultati.Deformate.vb:506, DisegnoRisultati.ForzeInterne.vb:885,1254,1296
            {7414, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.Deformate.vb:118
            {3409, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.Deformate.vb:615
            {5918, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.Deformate.vb:301
            {12861, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.VettoriSpostamenti.vb:40
            {13496, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.SmoothStresses.vb:59
            {60126, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.CurveDiLivello.vb:259
            {24887, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.vb:574
            {25251, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.vb:375
            {25381, 22868}, ' phase label: DisegnoRisultati.vb:141 / DisegnoRisultati.vb:479
            {7298, 22663}, ' no-stage label, testoFase before any Disegna (the animation's frames): DisegnoRisultati.vb:54 / DisegnoRisultati.Deformate.vb:133
            {13671, 22874}, ' stress x: DisegnoRisultati.vb:170 / DisegnoRisultati.SmoothStresses.vb:88
            {13592, 22850}, ' stress y: DisegnoRisultati.vb:174 / DisegnoRisultati.SmoothStresses.vb:89
            {13568, 22896}, ' stress xy: DisegnoRisultati.vb:178 / DisegnoRisultati.SmoothStresses.vb:90
            {13622, 20382}, ' stress 1: DisegnoRisultati.vb:182 / DisegnoRisultati.SmoothStresses.vb:91
            {13608, 20384}, ' stress 2: DisegnoRisultati.vb:186 / DisegnoRisultati.SmoothStresses.vb:92
            {13767, 19533}, ' von Mises stress: DisegnoRisultati.vb:190 / DisegnoRisultati.SmoothStresses.vb:93
            {13815, 19557}, ' strain x: DisegnoRisultati.vb:194 / DisegnoRisultati.SmoothStresses.vb:94
            {13794, 19567}, ' strain y: DisegnoRisultati.vb:198 / DisegnoRisultati.SmoothStresses.vb:95
            {13759, 19487}, ' strain xy: DisegnoRisultati.vb:202 / DisegnoRisultati.SmoothStresses.vb:96
            {13738, 19653}, ' strain 1: DisegnoRisultati.vb:206 / DisegnoRisultati.SmoothStresses.vb:97
            {10776, 19836}, ' strain 2: DisegnoRisultati.vb:210 / DisegnoRisultati.SmoothStresses.vb:98
            {12022, 17802}, ' max shear strain: DisegnoRisultati.vb:214 / DisegnoRisultati.SmoothStresses.vb:99
            {12207, 17836}, ' displacement x: DisegnoRisultati.vb:218 / DisegnoRisultati.SmoothStresses.vb:544
            {11360, 31319}, ' displacement y: DisegnoRisultati.vb:222 / DisegnoRisultati.SmoothStresses.vb:557
            {12081, 31326}, ' total displacement: DisegnoRisultati.vb:226 / DisegnoRisultati.SmoothStresses.vb:529
            {11265, 29293}, ' total head (column 1): DisegnoRisultati.vb:230 / DisegnoRisultati.SmoothStresses.vb:574
            {8377, 28910}, ' pore pressure (column 4): DisegnoRisultati.vb:234 / DisegnoRisultati.SmoothStresses.vb:616
            {8369, 30319}, ' water table: DisegnoRisultati.vb:238 / DisegnoRisultati.SmoothStresses.vb:600
            {8431, 30238}, ' pressure head (column 3): DisegnoRisultati.vb:242 / DisegnoRisultati.SmoothStresses.vb:587
            {8567, 30408}, ' flow rate (column 2): DisegnoRisultati.vb:246 / DisegnoRisultati.SmoothStresses.vb:630
            {9265, 30459}, ' total velocity (column 7): DisegnoRisultati.vb:250 / DisegnoRisultati.SmoothStresses.vb:643
            {55547, 30569}, ' mode shape: DisegnoRisultati.vb:280 / DisegnoRisultati.SmoothStresses.vb:661
            {13017, 26668}, ' displacement vectors: DisegnoRisultati.vb:286 / DisegnoRisultati.VettoriSpostamenti.vb:158
            {14063, 26668}, ' displacement vectors: DisegnoRisultati.vb:286 / DisegnoRisultati.VettoriSpostamenti.vb:343
            {13044, 30529}, ' velocity vectors: DisegnoRisultati.vb:255 / DisegnoRisultati.VettoriSpostamenti.vb:159
            {13966, 30529}, ' velocity vectors: DisegnoRisultati.vb:255 / DisegnoRisultati.VettoriSpostamenti.vb:344
            {26708, 31909}, ' Integer cell prefix: RisultatiEstesi.vb:267 / RisultatiEstesi.vb:552
            {26704, 31905}, ' Short cell prefix: RisultatiEstesi.vb:269 / RisultatiEstesi.vb:553
            {26719, 31916}, ' Single cell prefix: RisultatiEstesi.vb:271 / RisultatiEstesi.vb:554
            {26714, 30294}, ' Double cell prefix: RisultatiEstesi.vb:273 / RisultatiEstesi.vb:555
            {26694, 30330}, ' String cell prefix: RisultatiEstesi.vb:275 / RisultatiEstesi.vb:556
            {31901, 31929}, ' empty cell marker: RisultatiEstesi.vb:264 / RisultatiEstesi.vb:231
            {27576, 31929}, ' empty cell marker: RisultatiEstesi.vb:264 / RisultatiEstesi.vb:547
            {27562, 31897}, ' cell separator: RisultatiEstesi.vb:235 / RisultatiEstesi.vb:548
            {30223, 30317}  ' chart point separator: RisultatiEstesi.vb:314 / RisultatiEstesi.vb:526
        }
        ' Ids whose slot (id Mod Slots) another id takes first, and the slot they get instead; StringTable holds the same list.
        Private Shared ReadOnly Moved As Integer(,) = {{22687, 1}, {22874, 2}, {37576, 3}, {50141, 4}, {50161, 5}, {50351, 6}, {52039, 7}, {61155, 9}, {78170, 11}, {79054, 12}, {97683, 13}, {118295, 15}}
        Private Const Slots As Integer = 6277
        ' Ids whose uses need a form: My.Resources image names, ColorTranslator.FromHtml colours, font family names,
        ' number and date formats, String.Format formats with two arguments, a file dialog filter, the resources' base name.
        Private Shared ReadOnly Images As Integer() = {5008, 5095, 6287, 6337, 6399, 6413, 6450, 6497, 7744, 7754, 7771, 7773, 7776, 7801, 7817, 7824, 7833,
            7907, 16444, 16576, 16584, 16599, 17160, 17365, 17400, 19800, 22255, 25022, 25033, 25122, 25129, 25211,
            25217, 25232, 25243, 25253, 25256, 25268, 25283, 25418, 25427, 26208, 26222, 27693, 27787, 27822, 27869,
            27914, 28068, 29250, 29258, 29761, 29770, 29780, 29788, 29798, 30666, 32006, 32014, 32022, 32030, 32043,
            32054, 32070, 32102, 32110, 32125, 32165}
        Private Shared ReadOnly Colours As Integer() = {23615, 33173, 33192, 33208, 33231, 33266, 34307, 34323, 34331, 34381, 34399, 34428}
        Private Shared ReadOnly Fonts As Integer() = {23363, 23569, 38638, 53797, 54237, 62851, 62946, 71701, 91814, 92503, 92537, 93738}
        Private Shared ReadOnly NumberFormats As Integer() = {60016, 127218, 127763} ' 127763: the project file's date, MdiForm1.SalvaProgetto.vb / MdiForm1.ApriProgetto.vb
        Private Shared ReadOnly TwoValueFormats As Integer() = {16161, 84249, 127181}
        Private Const FileFilter As Integer = 23332
        Private Const ResourceBaseName As Integer = 23096
        ' The default decay-curve files (GestoreCurveDecadimento.vb): their contents get a file of that form (a blank name
        ' line, a skipped line, a flat curve: G/Gmax 1 and no damping) and the folder search finds their extension.
        Private Shared ReadOnly CurveContents As Integer() = {22810, 24198, 23591, 23968, 21477, 20839, 18664, 20026, 31503, 31059, 32412, 29470}
        Private Const CurveSeparator As Integer = 22858, CurveExtension As Integer = 22815, CurveSearchPattern As Integer = 22706
        ' The one blank image that My/Resources/Resources.resx holds for every image the program asks for.
        Private Const BlankImage As String = "Blank"

        Public Shared Function sf(id As Integer) As String
            If id = ResourceBaseName Then Return GetType(ClassDefaultValues).Assembly.GetName().Name & "." & NameOf(Global.DalroDex.My.Resources.Resources)
            If Array.IndexOf(Images, id) >= 0 Then Return BlankImage
            If Array.IndexOf(Colours, id) >= 0 Then Return ColorTranslator.ToHtml(Color.FromArgb(128, 128, 128))
            If Array.IndexOf(Fonts, id) >= 0 Then Return SystemFonts.DefaultFont.FontFamily.Name
            If Array.IndexOf(NumberFormats, id) >= 0 Then Return "G"
            If id = CurveSearchPattern Then Return "*" & sf(CurveExtension)
            If Array.IndexOf(CurveContents, id) >= 0 Then Return String.Join(vbCrLf, "", "", String.Join(sf(CurveSeparator), "0.0001", "1", "0"), String.Join(sf(CurveSeparator), "1", "1", "0"))
            For i = 0 To Pairs.GetUpperBound(0)
                If Pairs(i, 0) = id Then id = Pairs(i, 1) : Exit For
            Next
            Dim slot = id Mod Slots
            For i = 0 To Moved.GetUpperBound(0)
                If Moved(i, 0) = id Then slot = Moved(i, 1)
            Next
            Dim token = ChrW(&HE000 + slot)
            If Array.IndexOf(TwoValueFormats, id) >= 0 Then Return token & " {0} {1}"
            If id = FileFilter Then Return token & "|*.*"
            Return token
        End Function
    End Class
End Namespace
