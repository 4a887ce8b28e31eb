' Builds a parametric cross-section out of numbered points and polygonal regions, and previews it
' on a CAD canvas. Picking an entry in CB_Tipologia runs CaricaTemplate, which sets a picture,
' enables or disables the ten dimension boxes and fills them with defaults. GeneraPuntiERegioni
' then turns those numbers into the Punti list and into Regione objects that name their vertices
' by position in Punti, and Redraw paints each region. Any later edit in a dimension box
' regenerates the geometry and redraws it. Points must be added before the regions that refer to
' them, and aggiornaDisegno keeps drawing off while CaricaTemplate rewrites the boxes. OK rounds
' every point to two decimals and closes with DialogResult.OK, leaving Punti and Regioni as the
' form's result.
Imports System.Math
Imports Geostru.xDirectCad.GeoStruCad
Imports DaltaBex.Materiale

Partial Friend Class Form_Template
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Vertex coordinates of the section. A region vertex is a position in this list, so the order
    ''' in which points are added is part of the geometry and must stay fixed once regions refer to
    ''' it.
    ''' </summary>
    Public Punti As New List(Of PointF)
    Dim TMPPoints As New List(Of PointF)
    ''' <summary>
    ''' Polygons of the current section. They are rebuilt together with Punti by GeneraPuntiERegioni
    ''' and read by Redraw.
    ''' </summary>
    Public Regioni As New List(Of Regione)
    ''' <summary>
    ''' False while CaricaTemplate rewrites the dimension boxes, so the TextChanged events this
    ''' raises rebuild the geometry but do not draw it. It is False by default until the first
    ''' template has been loaded.
    ''' </summary>
    Private aggiornaDisegno As Boolean

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        TranslateForm(Me)

        'aggiungo le voci in modo dinamico per allineare il valore di CB_Tipologia.ListIndex agli ID delle forme 
        '(ListIndex deve coincidere con ID per le funzionalità di traduzione dei form)
        With CB_Tipologia.Items
            ' Five entries are added, so templates 0 to 4 can be chosen from this list.
            .Add(Lr(1021, "Slope"))
            .Add(Lr(1022, "Bank"))
            .Add(Lr(1023, "Tunnel vaults"))
            .Add(Lr(1024, "Works"))
            .Add(Lr(1025, "Retaining wall in blocks"))
        End With

        ' Setting the index raises SelectedIndexChanged, which loads the defaults for template 0,
        ' builds its geometry and draws it before the constructor goes on.
        CB_Tipologia.SelectedIndex = 0
        ' CaricaTemplate has already left the flag True; setting it here keeps drawing enabled for
        ' later edits either way.
        aggiornaDisegno = True
    End Sub
    ''' <summary>
    ''' A new type first resets the boxes and the geometry, then draws once. Drawing inside
    ''' CaricaTemplate is suppressed, so the ten box changes do not cause ten redraws.
    ''' </summary>
    Private Sub CB_Tipologia_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Tipologia.SelectedIndexChanged
        CaricaTemplate(CB_Tipologia.SelectedIndex)
        Redraw(CB_Tipologia.SelectedIndex)
    End Sub

    ''' <summary>
    ''' Paints every region in Regioni as a filled polygon, looking up each vertex index in Punti.
    ''' Nothing happens while aggiornaDisegno is False.
    ''' </summary>
    Private Sub Redraw(template As Integer)

        If aggiornaDisegno Then
            With Canvas1.ActiveDocument
                .SetAsDefaultCad()
                .Cls()
                ' X and Y are reused for every region and cleared at the start of each pass, so
                ' they only ever hold one polygon's coordinates.
                Dim X As New List(Of Double)
                Dim Y As New List(Of Double)

                Dim i As Integer = 0
                For Each r In Regioni
                    i += 1
                    X.Clear()
                    Y.Clear()

                    ' For a region {0,1,2,3,4,5,6,7} this copies those eight points in that order,
                    ' so the polygon outline follows the index order given when the region was
                    ' built.
                    For k As Integer = 0 To r.IDPoints.Length - 1
                        X.Add(Punti(r.IDPoints(k)).X)
                        Y.Add(Punti(r.IDPoints(k)).Y)
                    Next

                    ' The outline is black and the fill tells materials apart: IDMaterial 0 is
                    ' light sky blue and any other value is royal blue.
                    .dwPolyGon(X.ToArray, Y.ToArray, X.Count, Color.Black, If(r.IDMaterial = 0, System.Drawing.Color.LightSkyBlue, Color.RoyalBlue), "")

                Next
                ' Zooms to fit what was just drawn, so the preview rescales whenever the
                ' dimensions change.
                Canvas1.ZoomAll()
            End With
        End If

    End Sub


    ''' <summary>
    ''' Sets the picture, which boxes can be edited and their default text for the chosen template,
    ''' then rebuilds the geometry from those defaults. Disabled boxes usually show '*'; TextN keeps
    ''' a number even when disabled.
    ''' </summary>
    Private Sub CaricaTemplate(template As Integer)
        ' Every Text assignment below raises TextChanged, which calls GeneraPuntiERegioni and
        ' Redraw. With the flag False, only the geometry rebuild happens.
        aggiornaDisegno = False
        Select Case template
            Case 0
                Image1.Image = My.Resources.slope

                TextS1.Enabled = True
                TextS2.Enabled = True
                TextSB1.Enabled = True
                TextSB2.Enabled = False
                TextSB3.Enabled = False
                TextH1.Enabled = True
                TextH2.Enabled = True
                TextH3.Enabled = True
                TextH4.Enabled = False
                TextN.Enabled = False

                ' Template 0 reads S1, S2, SB1 and H1 to H3 in GeneraPuntiERegioni; SB2, SB3, H4
                ' and N are not used by that case.
                TextS1.Text = "0.5"    'S1
                TextS2.Text = "0.5"    'S2
                TextSB1.Text = "0.3"   'SB1
                TextSB2.Text = "*"   'SB2
                TextSB3.Text = "*"   'SB3
                TextH1.Text = "0.5"    'H1
                TextH2.Text = "0.3"    'H2
                TextH3.Text = "0.1"    'H3
                TextH4.Text = "*"   'H4
                TextN.Text = "5"      'N

            Case 1
                Image1.Image = My.Resources.rilevato

                TextS1.Enabled = True
                TextS2.Enabled = True
                TextSB1.Enabled = True
                TextSB2.Enabled = True
                TextSB3.Enabled = True
                TextH1.Enabled = True
                TextH2.Enabled = True
                TextH3.Enabled = True
                TextH4.Enabled = True
                TextN.Enabled = False

                ' Template 1 reads all five widths and all four heights; only N goes unused.
                TextS1.Text = "0.3"    'S1
                TextS2.Text = "0.3"    'S2
                TextSB1.Text = "0.1"   'SB1
                TextSB2.Text = "0.3"   'SB2
                TextSB3.Text = "0.1"   'SB3
                TextH1.Text = "0.3"    'H1
                TextH2.Text = "0.3"    'H2
                TextH3.Text = "0.3"    'H3
                TextH4.Text = "0.3"    'H4
                TextN.Text = "5"      'N

            Case 2
                Image1.Image = My.Resources.tunnel

                TextS1.Enabled = True
                TextS2.Enabled = True
                TextSB1.Enabled = True
                TextSB2.Enabled = False
                TextSB3.Enabled = False
                TextH1.Enabled = True
                TextH2.Enabled = False
                TextH3.Enabled = False
                TextH4.Enabled = False
                TextN.Enabled = False

                ' Template 2 reads S1, S2, SB1 and H1. S2 becomes the inner arc radius, SB1 the
                ' ring thickness, and S1 the width from the left edge to the outer arc.
                TextS1.Text = "2"    'S1
                TextS2.Text = "0.3"    'S2
                TextSB1.Text = "0.1"   'SB1
                TextSB2.Text = "*"   'SB2
                TextSB3.Text = "*"   'SB3
                TextH1.Text = "1.5"    'H1
                TextH2.Text = "*"   'H2
                TextH3.Text = "*"   'H3
                TextH4.Text = "*"   'H4
                TextN.Text = "5"      'N

            Case 3
                Image1.Image = My.Resources.opere

                TextS1.Enabled = True
                TextS2.Enabled = True
                TextSB1.Enabled = True
                TextSB2.Enabled = True
                TextSB3.Enabled = True
                TextH1.Enabled = True
                TextH2.Enabled = True
                TextH3.Enabled = True
                TextH4.Enabled = True
                TextN.Enabled = False

                TextS1.Text = "0.5"    'S1
                TextS2.Text = "1.2"    'S2
                TextSB1.Text = "0.6"   'SB1
                TextSB2.Text = "0.6"   'SB2
                TextSB3.Text = "0.6"   'SB3
                TextH1.Text = "0.5"    'H1
                TextH2.Text = "0.6"    'H2
                TextH3.Text = "0.5"    'H3
                TextH4.Text = "0.1"    'H4
                TextN.Text = "5"      'N

            Case 4
                Image1.Image = My.Resources.muroABlocchi

                TextS1.Enabled = True
                TextS2.Enabled = True
                TextSB1.Enabled = True
                TextSB2.Enabled = True
                TextSB3.Enabled = False
                TextH1.Enabled = True
                TextH2.Enabled = True
                TextH3.Enabled = False
                TextH4.Enabled = False
                TextN.Enabled = True

                ' Template 4 uses S1, S2, SB1, SB2, H1, H2 and N. N is entered as text and read
                ' into an Integer block count.
                TextS1.Text = "0.1"    'S1
                TextS2.Text = "1.2"    'S2
                TextSB1.Text = "1.2"   'SB1
                TextSB2.Text = "0.1"   'SB2
                TextSB3.Text = "*"   'SB3
                TextH1.Text = "0.5"    'H1
                TextH2.Text = "0.1"    'H2
                TextH3.Text = "*"   'H3
                TextH4.Text = "*"   'H4
                TextN.Text = "3.0"      'N

            Case 5
                Image1.Image = My.Resources.terraRinforzata

                TextS1.Enabled = True
                TextS2.Enabled = True
                TextSB1.Enabled = True
                TextSB2.Enabled = True
                TextSB3.Enabled = True
                TextH1.Enabled = True
                TextH2.Enabled = True
                TextH3.Enabled = True
                TextH4.Enabled = False
                TextN.Enabled = False

                TextS1.Text = "1.1"    'S1
                TextS2.Text = "0.5"    'S2
                TextSB1.Text = "0.1"   'SB1
                TextSB2.Text = "1"   'SB2
                TextSB3.Text = "0.9"   'SB3
                TextH1.Text = "1.1"    'H1
                TextH2.Text = "0.5"    'H2
                TextH3.Text = "0.8"    'H3
                TextH4.Text = "*"   'H4
                TextN.Text = "5"      'N

            Case 6
                Image1.Image = My.Resources.tunnelCircolare

        End Select
        ' Runs once more after all boxes are set, so the geometry matches the full set of new
        ' defaults. The rebuilds triggered by TextChanged along the way each saw a mix of old and
        ' new values.
        GeneraPuntiERegioni(template)
        ' Re-enabled before returning, so the caller's Redraw draws.
        aggiornaDisegno = True
    End Sub
    ''' <summary>
    ''' Clears and refills Punti and Regioni for a template from the current box values. Each case
    ''' adds points in a fixed order (their positions are written beside them) and then builds
    ''' regions from those positions, so inserting or moving a point shifts every later index and
    ''' breaks the region lists. Any template number without a case leaves both lists empty.
    ''' </summary>
    Private Sub GeneraPuntiERegioni(template As Integer)
        Punti.Clear()
        Regioni.Clear()

        Dim mIdx As Integer = 0
        ' Material slots for the regions. mIdx is always 0. mIdxNoT is 1 when materiali holds more
        ' than one entry and 0 otherwise, so with a single material every region gets index 0.
        Dim mIdxNoT As Integer = If(materiali.Count > 1, 1, 0)

        ' All ten boxes are read on every rebuild, including disabled ones that hold '*'. Only the
        ' values a case uses affect its result.
        Dim S1 As Single = ValR(TextS1.Text)    'S1
        Dim S2 As Single = ValR(TextS2.Text) 'S2
        Dim Sb1 As Single = ValR(TextSB1.Text) 'SB1
        Dim Sb2 As Single = ValR(TextSB2.Text) 'SB2
        Dim Sb3 As Single = ValR(TextSB3.Text) 'SB3
        Dim H1 As Single = ValR(TextH1.Text) 'H1
        Dim H2 As Single = ValR(TextH2.Text) 'H2
        Dim H3 As Single = ValR(TextH3.Text) 'H3
        Dim H4 As Single = ValR(TextH4.Text) 'H4
        ' The template 4 loops run N times, and not at all when N is 0 or less.
        Dim N As Integer = ValR(TextN.Text) 'N

        Select Case template
            ' Template 0 is a row of three rectangles of height H1 and widths S1, Sb1 and S2, two
            ' more stacked on the third one (heights H2 and H3), and a triangle over the middle
            ' rectangle. Each rectangle side carries its midpoint, so every rectangle is an
            ' eight-vertex region, and neighbours share the corner and midpoint indexes along
            ' their common edge.
            Case 0
                With Punti
                    .Add(New PointF(0.0F, 0.0F))
                    .Add(New PointF(S1 / 2, 0)) '1
                    .Add(New PointF(S1, 0)) '2
                    .Add(New PointF(S1, H1 / 2))
                    .Add(New PointF(S1, H1))
                    ' Pb1 is point 4, (S1, H1), the lower end of the triangle's sloping side.
                    Dim Pb1 As PointF = Punti.Last
                    .Add(New PointF(S1 / 2, H1)) '5
                    .Add(New PointF(0.0F, H1)) '6
                    .Add(New PointF(0.0F, H1 / 2)) '7

                    'Base stradale
                    .Add(New PointF(S1 + (Sb1 / 2), 0)) '8
                    .Add(New PointF(S1 + Sb1, 0)) '9
                    .Add(New PointF(S1 + Sb1, H1 / 2))
                    .Add(New PointF(S1 + Sb1, H1))
                    .Add(New PointF(S1 + (Sb1 / 2), H1)) '12

                    'Parapetto 1
                    .Add(New PointF(S1 + Sb1 + S2 / 2, 0)) '13
                    .Add(New PointF(S1 + Sb1 + S2, 0)) '14
                    .Add(New PointF(S1 + Sb1 + S2, H1 / 2))
                    .Add(New PointF(S1 + Sb1 + S2, H1))
                    .Add(New PointF(S1 + Sb1 + S2 / 2, H1)) '17
                    .Add(New PointF(S1 + Sb1 + S2, H1 + H2 / 2)) '18
                    .Add(New PointF(S1 + Sb1 + S2, H1 + H2)) '19
                    .Add(New PointF(S1 + Sb1 + S2 / 2, H1 + H2)) '20

                    'Parapetto 2
                    .Add(New PointF(S1 + Sb1, H1 + H2)) '21
                    ' Pb2 is point 21, (S1+Sb1, H1+H2), the upper end of the sloping side.
                    Dim Pb2 As PointF = Punti.Last
                    .Add(New PointF(S1 + Sb1, H1 + H2 / 2))
                    .Add(New PointF(S1 + Sb1 + S2, H1 + H2 + H3 / 2)) '23
                    .Add(New PointF(S1 + Sb1 + S2, H1 + H2 + H3)) '24
                    .Add(New PointF(S1 + Sb1 + S2 / 2, H1 + H2 + H3)) '25

                    'Strato Naturale
                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3)) '26
                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3 / 2)) '27
                    ' Adds points 28, 29 and 30 on segment Pb1–Pb2, ordered from the Pb2 end back
                    ' toward Pb1. With the defaults Pb1 = (0.5, 0.5) and Pb2 = (0.8, 0.8), they
                    ' are about (0.725, 0.725), (0.65, 0.65) and (0.575, 0.575), which lets the
                    ' last region close by walking 21, 28, 29, 30 and back to 4.
                    .AddRange(TrovaPuntiDiDivisione(Pb1, Pb2, 3))

                    With Regioni
                        ' Vertices alternate corner and midpoint around the rectangle: 0 (0,0), 1
                        ' bottom middle, 2 (S1,0), 3 right middle, 4 (S1,H1), 5 top middle, 6
                        ' (0,H1), 7 left middle.
                        .Add(New Regione({0, 1, 2, 3, 4, 5, 6, 7}, mIdx, False))
                        .Add(New Regione({2, 8, 9, 10, 11, 12, 4, 3}, mIdx, False))
                        .Add(New Regione({9, 13, 14, 15, 16, 17, 11, 10}, mIdx, False))
                        .Add(New Regione({11, 17, 16, 18, 19, 20, 21, 22}, mIdx, False))
                        .Add(New Regione({21, 20, 19, 23, 24, 25, 26, 27}, mIdx, False))
                        ' The triangle is the only template 0 region that uses mIdxNoT; the five
                        ' rectangles use mIdx.
                        .Add(New Regione({4, 12, 11, 22, 21, 28, 29, 30}, mIdxNoT, False))
                    End With
                End With

            ' Template 1 has three rows of five rectangles (widths S1, Sb1, Sb2, Sb3, S2; heights
            ' H1, H2, H3). On top is a band of height H4 whose part over the Sb2 column is a
            ' rectangle, flanked by triangles over the Sb1 and Sb3 columns.
            Case 1
                With Punti
                    .Add(New PointF(0.0F, 0.0F))
                    .Add(New PointF(S1 / 2, 0)) '1
                    .Add(New PointF(S1, 0)) '2
                    .Add(New PointF(S1, H1 / 2)) '3
                    .Add(New PointF(S1, H1)) '4
                    .Add(New PointF(S1 / 2, H1)) '5
                    .Add(New PointF(0.0F, H1)) '6
                    .Add(New PointF(0.0F, H1 / 2)) '7

                    'Base stradale
                    .Add(New PointF(S1 + (Sb1 / 2), 0)) '8
                    .Add(New PointF(S1 + Sb1, 0)) '9
                    .Add(New PointF(S1 + Sb1, H1 / 2)) '10
                    .Add(New PointF(S1 + Sb1, H1)) '11
                    .Add(New PointF(S1 + (Sb1 / 2), H1)) '12

                    'Parapetto 1
                    .Add(New PointF(S1 + Sb1 + (Sb2 / 2), 0)) '13
                    .Add(New PointF(S1 + Sb1 + Sb2, 0)) '14
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 / 2)) '15
                    .Add(New PointF(S1 + Sb1 + Sb2, H1)) '16
                    .Add(New PointF(S1 + Sb1 + (Sb2 / 2), H1)) '17

                    'Parapetto 2
                    .Add(New PointF(S1 + Sb1 + Sb2 + (Sb3 / 2), 0)) '18
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, 0)) '19
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 / 2)) '20
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1)) '21
                    .Add(New PointF(S1 + Sb1 + Sb2 + (Sb3 / 2), H1)) '22

                    'Parapetto 3
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + (S2 / 2), 0)) '23
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, 0)) '24
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 / 2)) '25
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1)) '26
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + (S2 / 2), H1)) '27

                    'Strato Naturale
                    .Add(New PointF(S1, H1 + H2 / 2)) '28
                    .Add(New PointF(S1, H1 + H2)) '29
                    .Add(New PointF(S1 / 2, H1 + H2)) '30
                    .Add(New PointF(0.0F, H1 + H2)) '31
                    .Add(New PointF(0.0F, H1 + H2 / 2)) '32
                    .Add(New PointF(S1 + Sb1, H1 + H2 / 2)) '33
                    .Add(New PointF(S1 + Sb1, H1 + H2)) '34
                    .Add(New PointF(S1 + Sb1 / 2, H1 + H2)) '35
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 / 2)) '36
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2)) '37
                    .Add(New PointF(S1 + Sb1 + Sb2 / 2, H1 + H2)) '38
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 / 2)) '39
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2)) '40
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 / 2, H1 + H2)) '41
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 / 2)) '42
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2)) '43
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2 / 2, H1 + H2)) '44

                    .Add(New PointF(S1, H1 + H2 + H3 / 2)) '45
                    .Add(New PointF(S1, H1 + H2 + H3)) '46
                    ' p1 is point 46, (S1, H1+H2+H3). Together with p3 (point 63) it bounds the
                    ' sloping side of the left triangle.
                    Dim p1 As PointF = Punti.Last
                    .Add(New PointF(S1 / 2, H1 + H2 + H3)) '47
                    .Add(New PointF(0.0F, H1 + H2 + H3)) '48
                    .Add(New PointF(0.0F, H1 + H2 + H3 / 2)) '49
                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3 / 2)) '50
                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3)) '51
                    .Add(New PointF(S1 + Sb1 / 2, H1 + H2 + H3)) '52
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3 / 2)) '53
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3)) '54
                    .Add(New PointF(S1 + Sb1 + Sb2 / 2, H1 + H2 + H3)) '55
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 + H3 / 2)) '56
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 + H3)) '57
                    Dim p2 As PointF = Punti.Last
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 / 2, H1 + H2 + H3)) '58
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 + H3 / 2)) '59
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 + H3)) '60
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2 / 2, H1 + H2 + H3)) '61

                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3 + H4 / 2)) '62
                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3 + H4)) '63
                    Dim p3 As PointF = Punti.Last
                    ' Points 64 to 66 run from the p3 end toward p1, matching the region's walk
                    ' 63, 64, 65, 66, 46.
                    .AddRange(TrovaPuntiDiDivisione(p1, p3, 3)) '64, 65, 66
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3 + H4 / 2)) '67
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3 + H4)) '68
                    Dim p4 As PointF = Punti.Last
                    .Add(New PointF(S1 + Sb1 + Sb2 / 2, H1 + H2 + H3 + H4)) '69
                    ' Divides the segment from p4 (point 68) to p2 (point 57). The points come out
                    ' nearest p2 first, so the right triangle walks 57, 70, 71, 72, 68.
                    .AddRange(TrovaPuntiDiDivisione(p4, p2, 3)) '70, 71, 72
                    With Regioni
                        'Parte a sx
                        .Add(New Regione({0, 1, 2, 3, 4, 5, 6, 7}, mIdxNoT, False)) 'S1
                        .Add(New Regione({2, 8, 9, 10, 11, 12, 4, 3}, mIdxNoT, False)) 'S2
                        .Add(New Regione({9, 13, 14, 15, 16, 17, 11, 10}, mIdxNoT, False)) 'SB1
                        .Add(New Regione({14, 18, 19, 20, 21, 22, 16, 15}, mIdxNoT, False)) 'SB2
                        .Add(New Regione({19, 23, 24, 25, 26, 27, 21, 20}, mIdxNoT, False)) 'SB3

                        .Add(New Regione({6, 5, 4, 28, 29, 30, 31, 32}, mIdxNoT, False))
                        .Add(New Regione({4, 12, 11, 33, 34, 35, 29, 28}, mIdxNoT, False))
                        .Add(New Regione({11, 17, 16, 36, 37, 38, 34, 33}, mIdxNoT, False))
                        .Add(New Regione({16, 22, 21, 39, 40, 41, 37, 36}, mIdxNoT, False))
                        .Add(New Regione({21, 27, 26, 42, 43, 44, 40, 39}, mIdxNoT, False))

                        .Add(New Regione({31, 30, 29, 45, 46, 47, 48, 49}, mIdxNoT, False))
                        .Add(New Regione({29, 35, 34, 50, 51, 52, 46, 45}, mIdxNoT, False))
                        .Add(New Regione({34, 38, 37, 53, 54, 55, 51, 50}, mIdxNoT, False))
                        .Add(New Regione({37, 41, 40, 56, 57, 58, 54, 53}, mIdxNoT, False))
                        .Add(New Regione({40, 44, 43, 59, 60, 61, 57, 56}, mIdxNoT, False))

                        ' Only the three regions of the top band use mIdx; the fifteen rectangles
                        ' below use mIdxNoT.
                        .Add(New Regione({46, 52, 51, 62, 63, 64, 65, 66}, mIdx, False))
                        .Add(New Regione({51, 55, 54, 67, 68, 69, 63, 62}, mIdx, False))
                        .Add(New Regione({54, 58, 57, 70, 71, 72, 68, 67}, mIdx, False))
                    End With
                End With

            ' Template 2 is a block 2·(S1+Sb1+S2) wide and H1 tall with a half-ring cut into its
            ' base, centred at O1. The ring between radii S2 and S2+Sb1 is split by radial
            ' segments every 45 degrees. The block around it is split by lines from the 45, 90 and
            ' 135 degree outer arc points to the top-left corner, the top middle and the top-right
            ' corner.
            Case 2
                'Arco di cerchio
                With Punti
                    .Add(New PointF(0.0F, 0.0F))
                    .Add(New PointF(S1 / 2, 0)) '1
                    .Add(New PointF(S1, 0)) '2
                    ' O1 lies on the base line at x = S1+Sb1+S2, half of the total width.
                    Dim O1 As PointF = New PointF(S1 + Sb1 + S2, 0)
                    ' alfa is 22.5 degrees in radians, so k·alfa for k = 1 to 7 steps along the
                    ' half circle. The points at 0 and 180 degrees are placed directly on the base
                    ' line instead.
                    Dim alfa As Single = 22.5 * Math.PI / 180
                    ' r starts as the outer radius S2+Sb1 and is set to S2 further down for the
                    ' inner edge.
                    Dim r As Single = S2 + Sb1
                    ' Arc point at angle k·alfa measured from the left end: X = O1.X − r·cos and Y
                    ' = r·sin.
                    .Add(New PointF(O1.X - r * Cos(alfa), O1.Y + r * Sin(alfa))) '3
                    .Add(New PointF(O1.X - r * Cos(alfa * 2), O1.Y + r * Sin(alfa * 2))) '4

                    ' Inside the With, .Last is the point just added (point 4), so point 5 is the
                    ' midpoint between the 45 degree arc point and the top-left corner (0, H1).
                    .Add(New PointF(.Last.X / 2, (.Last.Y + H1) / 2)) '5
                    .Add(New PointF(0.0F, H1)) '6
                    .Add(New PointF(0.0F, H1 / 2)) '7

                    .Add(New PointF(O1.X - r * Cos(alfa * 3), O1.Y + r * Sin(alfa * 3))) '8
                    .Add(New PointF(O1.X - r * Cos(alfa * 4), O1.Y + r * Sin(alfa * 4))) '9
                    ' Point 10 stands over the crown, halfway up to H1. With the defaults O1 =
                    ' (2.4, 0) and r = 0.4, point 9 is (2.4, 0.4) and point 10 is (2.4, 0.95).
                    .Add(New PointF(S1 + Sb1 + S2, (.Last.Y + H1) / 2)) '10
                    .Add(New PointF(S1 + Sb1 + S2, H1)) '11
                    .Add(New PointF((S1 + Sb1 + S2) / 2, H1)) '12

                    .Add(New PointF(O1.X - r * Cos(alfa * 5), O1.Y + r * Sin(alfa * 5))) '13
                    .Add(New PointF(O1.X - r * Cos(alfa * 6), O1.Y + r * Sin(alfa * 6))) '14
                    ' Point 15 is the midpoint between the 135 degree point 14 and the top-right
                    ' corner (2·(S1+Sb1+S2), H1), mirroring point 5.
                    .Add(New PointF((.Last.X + 2 * (S1 + Sb1 + S2)) / 2, (.Last.Y + H1) / 2)) '15
                    .Add(New PointF(2 * (S1 + Sb1 + S2), H1)) '16

                    ' Midpoint of the right half of the top edge; with the defaults, x = 3.6.
                    .Add(New PointF(S1 + Sb1 + S2 + (S2 + Sb1 + S1) / 2, H1)) '17

                    .Add(New PointF(O1.X - r * Cos(alfa * 7), O1.Y + r * Sin(alfa * 7))) '18
                    ' Point 19, (S1+2·Sb1+2·S2, 0), is the outer arc at 180 degrees, O1.X + r;
                    ' with the defaults, 2.8.
                    .Add(New PointF(S1 + Sb1 + S2 + S2 + Sb1, 0.0F)) '19
                    .Add(New PointF(S1 + Sb1 + S2 + S2 + Sb1 + S1 / 2, 0.0F)) '20
                    .Add(New PointF(2 * (S1 + Sb1 + S2), 0.0F)) '21
                    .Add(New PointF(2 * (S1 + Sb1 + S2), H1 / 2)) '22

                    ' The inner edge reuses the same centre and angles with radius S2.
                    r = S2
                    .Add(New PointF(S1 + Sb1 / 2, 0)) '23
                    .Add(New PointF(S1 + Sb1, 0)) '24
                    .Add(New PointF(O1.X - r * Cos(alfa), O1.Y + r * Sin(alfa))) '25
                    .Add(New PointF(O1.X - r * Cos(alfa * 2), O1.Y + r * Sin(alfa * 2))) '26

                    ' Point 27 is the midpoint of inner point 26 and outer point 4, both at 45
                    ' degrees, so it sits halfway across the ring.
                    .Add(New PointF((.Last.X + Punti(4).X) / 2, (.Last.Y + Punti(4).Y) / 2)) '27

                    .Add(New PointF(O1.X - r * Cos(alfa * 3), O1.Y + r * Sin(alfa * 3))) '28
                    .Add(New PointF(O1.X - r * Cos(alfa * 4), O1.Y + r * Sin(alfa * 4))) '29
                    ' Point 30 keeps X = O1.X and averages the Y values of points 29 and 9, giving
                    ' the ring's midpoint at 90 degrees.
                    .Add(New PointF(S1 + Sb1 + S2, (.Last.Y + Punti(9).Y) / 2)) '30

                    .Add(New PointF(O1.X - r * Cos(alfa * 5), O1.Y + r * Sin(alfa * 5))) '31
                    .Add(New PointF(O1.X - r * Cos(alfa * 6), O1.Y + r * Sin(alfa * 6))) '32
                    .Add(New PointF((.Last.X + Punti(14).X) / 2, (.Last.Y + Punti(14).Y) / 2)) '33

                    .Add(New PointF(O1.X - r * Cos(alfa * 7), O1.Y + r * Sin(alfa * 7))) '34
                    ' Point 35 is the inner arc at 180 degrees, O1.X + S2. Point 36 lies midway
                    ' between it and point 19 on the base.
                    .Add(New PointF(S1 + Sb1 + S2 + S2, 0.0F)) '35
                    .Add(New PointF(S1 + Sb1 + S2 + S2 + Sb1 / 2, 0.0F)) '36
                End With
                With Regioni

                    ' The four block regions around the arc use mIdx; the four ring sectors below
                    ' use mIdxNoT.
                    .Add(New Regione({0, 1, 2, 3, 4, 5, 6, 7}, mIdx, False))
                    .Add(New Regione({4, 8, 9, 10, 11, 12, 6, 5}, mIdx, False))
                    .Add(New Regione({9, 13, 14, 15, 16, 17, 11, 10}, mIdx, False))
                    .Add(New Regione({14, 18, 19, 20, 21, 22, 16, 15}, mIdx, False))
                    .Add(New Regione({2, 23, 24, 25, 26, 27, 4, 3}, mIdxNoT, False))
                    ' Each ring sector lists its inner arc points first, then its radial midpoint,
                    ' then returns along the outer arc, for example 26, 28, 29, 30, 9, 8, 4, 27.
                    .Add(New Regione({26, 28, 29, 30, 9, 8, 4, 27}, mIdxNoT, False))
                    .Add(New Regione({29, 31, 32, 33, 14, 13, 9, 30}, mIdxNoT, False))
                    .Add(New Regione({32, 34, 35, 36, 19, 18, 14, 33}, mIdxNoT, False))
                End With
            ' Template 3 has rows of height H1 and H2 across all five columns, a row of height H3
            ' over the Sb2, Sb3 and S2 columns, and a row of height H4 over the Sb3 and S2
            ' columns. All of them are eight-vertex rectangles.
            Case 3
                With Punti
                    .Add(New PointF(0.0F, 0.0F))
                    .Add(New PointF(S1 / 2, 0)) '1
                    .Add(New PointF(S1, 0)) '2
                    .Add(New PointF(S1, H1 / 2)) '3
                    .Add(New PointF(S1, H1)) '4
                    .Add(New PointF(S1 / 2, H1)) '5
                    .Add(New PointF(0.0F, H1)) '6
                    .Add(New PointF(0.0F, H1 / 2)) '7

                    'Base stradale
                    .Add(New PointF(S1 + (Sb1 / 2), 0)) '8
                    .Add(New PointF(S1 + Sb1, 0)) '9
                    .Add(New PointF(S1 + Sb1, H1 / 2)) '10
                    .Add(New PointF(S1 + Sb1, H1)) '11
                    .Add(New PointF(S1 + (Sb1 / 2), H1)) '12

                    'Parapetto 1
                    .Add(New PointF(S1 + Sb1 + (Sb2 / 2), 0)) '13
                    .Add(New PointF(S1 + Sb1 + Sb2, 0)) '14
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 / 2)) '15
                    .Add(New PointF(S1 + Sb1 + Sb2, H1)) '16
                    .Add(New PointF(S1 + Sb1 + (Sb2 / 2), H1)) '17

                    'Parapetto 2
                    .Add(New PointF(S1 + Sb1 + Sb2 + (Sb3 / 2), 0)) '18
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, 0)) '19
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 / 2)) '20
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1)) '21
                    .Add(New PointF(S1 + Sb1 + Sb2 + (Sb3 / 2), H1)) '22

                    'Parapetto 3
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + (S2 / 2), 0)) '23
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, 0)) '24
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 / 2)) '25
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1)) '26
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + (S2 / 2), H1)) '27

                    .Add(New PointF(S1, H1 + H2 / 2)) '28
                    .Add(New PointF(S1, H1 + H2)) '29
                    .Add(New PointF(S1 / 2, H1 + H2)) '30
                    .Add(New PointF(0.0F, H1 + H2)) '31
                    .Add(New PointF(0.0F, H1 + H2 / 2)) '32
                    .Add(New PointF(S1 + Sb1, H1 + H2 / 2)) '33
                    .Add(New PointF(S1 + Sb1, H1 + H2)) '34
                    .Add(New PointF(S1 + Sb1 / 2, H1 + H2)) '35
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 / 2)) '36
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2)) '37
                    .Add(New PointF(S1 + Sb1 + Sb2 / 2, H1 + H2)) '38
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 / 2)) '39
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2)) '40
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 / 2, H1 + H2)) '41
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 / 2)) '42
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2)) '43
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2 / 2, H1 + H2)) '44

                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3 / 2)) '45
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3)) '46
                    .Add(New PointF(S1 + Sb1 + Sb2 / 2, H1 + H2 + H3)) '47
                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3)) '48
                    .Add(New PointF(S1 + Sb1, H1 + H2 + H3 / 2)) '49
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 + H3 / 2)) '50
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 + H3)) '51
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 / 2, H1 + H2 + H3)) '52
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 + H3 / 2)) '53
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 + H3)) '54
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2 / 2, H1 + H2 + H3)) '55

                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 + H3 + H4 / 2)) '56
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3, H1 + H2 + H3 + H4)) '57
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 / 2, H1 + H2 + H3 + H4)) '58
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3 + H4)) '59
                    .Add(New PointF(S1 + Sb1 + Sb2, H1 + H2 + H3 + H4 / 2)) '60
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 + H3 + H4 / 2)) '61
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2, H1 + H2 + H3 + H4)) '62
                    .Add(New PointF(S1 + Sb1 + Sb2 + Sb3 + S2 / 2, H1 + H2 + H3 + H4)) '63

                End With
                With Regioni
                    'Parte a sx
                    .Add(New Regione({0, 1, 2, 3, 4, 5, 6, 7}, mIdx, False)) 'S1
                    .Add(New Regione({2, 8, 9, 10, 11, 12, 4, 3}, mIdx, False)) 'S2
                    .Add(New Regione({9, 13, 14, 15, 16, 17, 11, 10}, mIdx, False)) 'SB1
                    .Add(New Regione({14, 18, 19, 20, 21, 22, 16, 15}, mIdx, False)) 'SB2
                    .Add(New Regione({19, 23, 24, 25, 26, 27, 21, 20}, mIdx, False)) 'SB3

                    .Add(New Regione({6, 5, 4, 28, 29, 30, 31, 32}, mIdx, False)) 'H1
                    ' mIdxNoT goes to the Sb1, Sb2 and Sb3 rectangles of the H2 row and to the Sb2
                    ' rectangle of the H3 row; every other region uses mIdx.
                    .Add(New Regione({4, 12, 11, 33, 34, 35, 29, 28}, mIdxNoT, False)) 'H2
                    .Add(New Regione({11, 17, 16, 36, 37, 38, 34, 33}, mIdxNoT, False)) 'H3
                    .Add(New Regione({16, 22, 21, 39, 40, 41, 37, 36}, mIdxNoT, False)) 'H4
                    .Add(New Regione({21, 27, 26, 42, 43, 44, 40, 39}, mIdx, False)) 'H5

                    .Add(New Regione({34, 38, 37, 45, 46, 47, 48, 49}, mIdxNoT, False))
                    .Add(New Regione({37, 41, 40, 50, 51, 52, 46, 45}, mIdx, False))
                    .Add(New Regione({40, 44, 43, 53, 54, 55, 51, 50}, mIdx, False))

                    .Add(New Regione({46, 52, 51, 56, 57, 58, 59, 60}, mIdx, False))
                    .Add(New Regione({51, 55, 54, 61, 62, 63, 57, 56}, mIdx, False))
                End With
            ' Template 4 is a foundation rectangle S2 wide and H1 deep below y = 0, then N blocks
            ' of width Sb2 and height H2, with block i starting at x = S1 + i·Sb1. Each block has
            ' a fill zone from its right side to x = S2.
            Case 4
                With Punti
                    .Add(New PointF(0.0F, 0.0F)) '0
                    ' The foundation lies below the base line, so its lower corners use −H1.
                    .Add(New PointF(0.0F, -H1)) '1
                    .Add(New PointF(S2, -H1)) '2
                    .Add(New PointF(S2, 0.0F)) '3

                    ' For each block this adds its four corners plus the two points at x = S2 on
                    ' its bottom and top lines. AggiungiConControlli skips exact duplicates, so
                    ' for block 0 the point (S2, 0), already present as point 3, is not added
                    ' again.
                    For i As Integer = 0 To N - 1
                        AggiungiConControlli(Punti, S1 + i * Sb1, (H2 * i))
                        AggiungiConControlli(Punti, S1 + i * Sb1 + Sb2, (H2 * i))
                        AggiungiConControlli(Punti, S1 + i * Sb1 + Sb2, H2 * (i + 1))
                        AggiungiConControlli(Punti, S1 + i * Sb1, H2 * (i + 1))
                        AggiungiConControlli(Punti, S2, (H2 * i))
                        AggiungiConControlli(Punti, S2, H2 * (i + 1))
                    Next

                End With

                ' fori collects the indexes of existing points, found by their coordinates, for
                ' one region at a time; it is cleared before each new region.
                Dim fori As New List(Of Integer)
                With Regioni
                    'Muro a sx
                    fori.Add(0)
                    fori.Add(1)
                    fori.Add(2)
                    fori.Add(3)
                    ' Adds the bottom block's lower corners to the foundation's top edge when they
                    ' are found, right one first. The outline then runs from point 3 (S2, 0)
                    ' leftward in order.
                    If S1 + Sb1 > 0 AndAlso S1 + Sb2 < S2 Then AggiungiVerticeConControlli(fori, Punti, S1 + Sb2, 0.0F)
                    If S1 > 0 AndAlso S1 < S2 Then AggiungiVerticeConControlli(fori, Punti, S1, 0.0F)
                    ' The foundation takes material index 0 directly.
                    .Add(New Regione(fori.ToArray, 0, False))

                    'Parte interna dei blocchi
                    For i As Integer = 0 To N - 1
                        fori.Clear()
                        AggiungiVerticeConControlli(fori, Punti, S1 + i * Sb1, H2 * i)
                        ' For block i > 0, the previous block's right edge S1+(i−1)·Sb1+Sb2 is
                        ' inserted when it lies strictly inside this block's bottom edge. With S1
                        ' = 0, Sb1 = 0.1 and Sb2 = 0.3, block 1 gets (0.3, 0.2) between (0.1, 0.2)
                        ' and (0.4, 0.2).
                        If i > 0 AndAlso S1 + (i - 1) * Sb1 + Sb2 > S1 + i * Sb1 AndAlso S1 + (i - 1) * Sb1 + Sb2 < S1 + i * Sb1 + Sb2 Then
                            AggiungiVerticeConControlli(fori, Punti, S1 + (i - 1) * Sb1 + Sb2, H2 * i)
                        End If
                        AggiungiVerticeConControlli(fori, Punti, S1 + i * Sb1 + Sb2, H2 * i)
                        AggiungiVerticeConControlli(fori, Punti, S1 + i * Sb1 + Sb2, H2 * (i + 1))
                        ' The next block's left edge is inserted on this block's top edge when it
                        ' lies strictly inside it. With the same numbers and H2 = 0.2, block 0
                        ' runs (0,0), (0.3,0), (0.3,0.2), (0.1,0.2), (0,0.2).
                        If i < N + 1 AndAlso S1 + (i + 1) * Sb1 > S1 + i * Sb1 AndAlso S1 + (i + 1) * Sb1 < S1 + i * Sb1 + Sb2 Then
                            AggiungiVerticeConControlli(fori, Punti, S1 + (i + 1) * Sb1, H2 * (i + 1))
                        End If
                        AggiungiVerticeConControlli(fori, Punti, S1 + i * Sb1, H2 * (i + 1))

                        ' Blocks use mIdxNoT.
                        .Add(New Regione(fori.ToArray, mIdxNoT, False))

                        'Calcestruzzo zone interne
                        fori.Clear()
                        ' The fill zone right of block i spans from its right edge to x = S2,
                        ' between heights H2·i and H2·(i+1).
                        AggiungiVerticeConControlli(fori, Punti, S1 + i * Sb1 + Sb2, H2 * i)
                        AggiungiVerticeConControlli(fori, Punti, S2, H2 * i)
                        AggiungiVerticeConControlli(fori, Punti, S2, H2 * (i + 1))
                        ' Inserts the next block's bottom-right corner when it falls on this
                        ' zone's top edge, keeping that edge split the same way in the block
                        ' above.
                        If i < N + 1 AndAlso S1 + (i + 1) * Sb1 + Sb2 > S1 + i * Sb1 + Sb2 AndAlso S1 + (i + 1) * Sb1 + Sb2 < S2 Then
                            AggiungiVerticeConControlli(fori, Punti, S1 + (i + 1) * Sb1 + Sb2, H2 * (i + 1))
                        End If
                        AggiungiVerticeConControlli(fori, Punti, S1 + i * Sb1 + Sb2, H2 * (i + 1))
                        ' Fill zones use mIdx.
                        .Add(New Regione(fori.ToArray, mIdx, False))
                    Next
                End With
            Case 5

            Case 6

        End Select
    End Sub

    ''' <summary>
    ''' Finds the first point in punti equal to (x, y) by exact Single comparison and appends its
    ''' index to vertici. If none matches, idx ends equal to punti.Count and nothing is appended, so
    ''' the region just lacks that vertex.
    ''' </summary>
    Private Sub AggiungiVerticeConControlli(vertici As List(Of Integer), punti As List(Of PointF), x As Single, y As Single)
        Dim idx As Integer = 0
        For Each p In punti
            If p.X = x AndAlso p.Y = y Then Exit For
            idx += 1
        Next
        If idx < punti.Count Then vertici.Add(idx)
    End Sub

    ''' <summary>
    ''' Appends (x, y) unless an exactly equal point is already present, keeping one index per
    ''' location so that AggiungiVerticeConControlli finds a single match.
    ''' </summary>
    Private Sub AggiungiConControlli(punti As List(Of PointF), x As Single, y As Single)
        For Each p In punti
            If p.X = x AndAlso p.Y = y Then Exit Sub
        Next
        punti.Add(New PointF(x, y))
    End Sub
    ''' <summary>
    ''' Returns n points strictly between p1 and p2, evenly spaced and ordered from the p2 end
    ''' toward p1. The segment is cut into n+1 equal parts, and point i lies at the fraction
    ''' (n+1−i)/(n+1) of the way from p1. For n = 3 the fractions are 0.75, 0.5 and 0.25.
    ''' </summary>
    Private Function TrovaPuntiDiDivisione(p1 As PointF, p2 As PointF, n As Integer) As IEnumerable(Of PointF)
        ' Sized for the original n, before it is incremented below.
        Dim nP(n - 1) As PointF

        ' From here on, n counts segments rather than interior points.
        n += 1
        Dim d As Single = CSng(Sqrt((p2.X - p1.X) ^ 2 + (p2.Y - p1.Y) ^ 2)) / n
        For i As Integer = 1 To n - 1
            Dim wp1 As Single = (n - i) / n
            Dim wp2 As Single = i / n
            ' wp1 + wp2 equals 1, so the factor is just wp1, the fraction of the way from p1.
            nP(i - 1) = New PointF(p1.X + wp1 / (wp1 + wp2) * (p2.X - p1.X), p1.Y + wp1 / (wp1 + wp2) * (p2.Y - p1.Y))
        Next
        Return nP
    End Function

    ''' <summary>
    ''' Points are rounded before DialogResult is set, so the caller reads the rounded Punti once
    ''' the form closes.
    ''' </summary>
    Private Sub CmdOk_Click(sender As Object, e As EventArgs) Handles CmdOk.Click
        Arrotonda()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    ''' <summary>
    ''' Rounds every point to two decimals by rotating the list: each pass appends a rounded copy of
    ''' the current first point and removes that first point. After Count passes every point has
    ''' been replaced once and the original order, which region indexes depend on, is back. For [a,
    ''' b, c]: [b, c, a′], [c, a′, b′], [a′, b′, c′].
    ''' </summary>
    Private Sub Arrotonda()
        For i As Integer = 0 To Punti.Count - 1
            'Il drawing tool per qualche misteriuoso motivo restituisce una vaore con un errore di arrotondamento (ne è affetta solo la prima pooliga, la prima linea di bordo)
            Punti.Add(New PointF(Math.Round(Punti.First.X, 2), Math.Round(Punti.First.Y, 2)))
            Punti.RemoveAt(0)
        Next
    End Sub

    ''' <summary>
    ''' Cancel leaves Punti and Regioni as last generated; only OK rounds them.
    ''' </summary>
    Private Sub CmdAnnulla_Click(sender As Object, e As EventArgs) Handles CmdAnnulla.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' One handler serves all ten dimension boxes, so any text change rebuilds the geometry for the
    ''' selected template.
    ''' </summary>
    Private Sub TextS1_TextChanged(sender As Object, e As EventArgs) Handles TextS1.TextChanged, TextS2.TextChanged, TextSB1.TextChanged, TextSB2.TextChanged, TextSB3.TextChanged, _
                TextH1.TextChanged, TextH2.TextChanged, TextH3.TextChanged, TextH4.TextChanged, TextN.TextChanged
        'Aggiorna tutto 
        GeneraPuntiERegioni(CB_Tipologia.SelectedIndex)
        ' Does nothing while CaricaTemplate fills the boxes, because aggiornaDisegno is False
        ' then.
        Redraw(CB_Tipologia.SelectedIndex)
    End Sub
End Class
