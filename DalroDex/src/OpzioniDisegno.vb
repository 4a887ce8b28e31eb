' Holds every option that controls how the drawing board renders the model and the result plots.
' Most options are per-element visibility flags, colours and sizes, each stored in a private field
' and exposed through a plain property, while the result-plot options are public fields. The
' constructor sets every default, and Clone builds a fresh instance and then copies each settable
' option into it, so the copy shares nothing mutable with the source. A few read-only colours and
' sizes, plus the region palette, are fixed by field initializers and marked XmlIgnore where
' needed, so only the settable options travel through XML serialization.
Imports System.Xml.Serialization
Imports DaltaBex
Imports C1.Win.FlexGrid
Imports System.Drawing

''' <summary>
''' Opzioni di disegno lavagna.
''' </summary>
Public Class OpzioniDisegnoLavagna
    ''' <summary>
    ''' Backing fields for the OD_ visibility flags. They are reached only through the matching
    ''' properties, and the constructor gives them their starting values.
    ''' </summary>
    Private _OD_Nodi As Boolean
    Private _OD_TestiNodi As Boolean
    Private _OD_ElementiPiani As Boolean
    Private _OD_TestiElementiPiani As Boolean
    Private _OD_NodiFissi As Boolean
    Private _OD_VincoliIdraulici As Boolean
    Private _OD_SpostamentiAssegnati As Boolean
    Private _OD_MolleElastiche As Boolean
    Private _OD_AccelAssegnate As Boolean
    Private _OD_ContSmorzanti As Boolean
    Private _OD_Geosintetici As Boolean
    Private _OD_Chiodi As Boolean
    Private _OD_ElementiLineari As Boolean
    Private _OD_CarichiNodali As Boolean
    Private _OD_CarichiDistribuiti As Boolean
    Private _OD_CarichiIdraulici As Boolean
    Private _OD_CarichiDinamici As Boolean
    Private _OD_Falda As Boolean
    Private _OD_NodiMonitorizzati As Boolean
    Private _OD_Regioni As Boolean
    ''' <summary>
    ''' Backing fields for the per-category colours. Color is a value type, so assigning or
    ''' returning one copies it, and two instances never share a colour.
    ''' </summary>
    Private _ColoreNodiFissi As System.Drawing.Color
    Private _ColoreSpostamentiAssegnati As System.Drawing.Color
    Private _ColoreMolleElastiche As System.Drawing.Color
    Private _ColoreAccelerazioniAssegnate As System.Drawing.Color
    Private _ColoreContorniSmorzanti As System.Drawing.Color
    Private _ColoreVincoliIdraulici As System.Drawing.Color
    Private _ColoreCarichiNodali As System.Drawing.Color
    Private _ColoreCarichiDistribuiti As System.Drawing.Color
    Private _ColoreCarichiDinamici As System.Drawing.Color
    Private _ColoreCarichiIdraulici As System.Drawing.Color
    Private _ColoreNodimonitorizzati As System.Drawing.Color
    ''' <summary>
    ''' Backing fields for the drawing sizes. The setters accept any Single, including zero or
    ''' negative values, so callers must keep these in a usable range.
    ''' </summary>
    Private _AltezzaTesti As Single
    Private _DimensionePunti As Single
    Private _LunghezzaFrecce As Single
    Private _GrandezzaFrecce As Single
    ''' <summary>
    ''' Backing field for the multiplier applied to distributed loads. The constructor sets it to
    ''' 0.001.
    ''' </summary>
    Private _FattoreCarichiDistribuiti As Single

    ''' <summary>
    ''' A Const without As takes its type from the literal, so these are Strings. Being constants
    ''' they are shared by the type rather than held per instance, and neither Clone nor
    ''' serialization deals with them.
    ''' </summary>
    Public Const Sigla_Chiodi = "N"
    Public Const Sigla_ElementiLineari = "LE"
    Public Const Sigla_Geosintetici = "GS"
    Public Const Sigla_NodiMonitorizzati = "M"

    'Opzioni plot result
    Public PlotResult_NumeroLivelli As Integer
    ''' <summary>
    ''' Selects between the two members of PlotResult_Tipologie. The constructor sets it to
    ''' Contorno.
    ''' </summary>
    Public PlotResult_Tipologia As PlotResult_Tipologie
    ''' <summary>
    ''' These result-plot options are public fields rather than properties. XmlSerializer still
    ''' writes public read/write fields, so they are saved alongside the properties.
    ''' </summary>
    Public PlotResult_ZeroLevelValue As Boolean
    Public PlotResult_DisegnaPerimetro As Boolean
    Public PlotResult_DisegnaTriangoli As Boolean 'Disegna i triangoli
    Public PlotResult_DisegnaValori As Boolean  'Disegna i valori nodali
    Public PlotResult_DisegnaAste As Boolean 'Disegna le aste nel caso di mesh di soli triangoli
    ''' <summary>
    ''' The default for PlotResult_ColoreUP is the same RGB triple as the first entry in the region
    ''' palette further down.
    ''' </summary>
    Public PlotResult_ColoreUP As System.Drawing.Color
    Public PlotResult_ColoreCENTER As System.Drawing.Color
    Public PlotResult_ColoreDOWN As System.Drawing.Color
    ''' <summary>
    ''' Both scale factors default to 1.
    ''' </summary>
    Public PlotResult_ScalaVettori As Single
    Public PlotResult_ScalaMeshDeformata As Single
    Public PlotResult_DisegnaForzeInterne As Boolean
    ''' <summary>
    ''' Of the three reaction flags, only the M flag is on by default.
    ''' </summary>
    Public PlotResult_ReazioniM As Boolean
    Public PlotResult_ReazioniT As Boolean
    Public PlotResult_ReazioniN As Boolean
    Public PlotResult_ElementiLineari As Boolean
    Public PlotResult_Chiodi As Boolean
    Public PlotResult_Ancoraggi As Boolean
    Public PlotResult_Geogriglie As Boolean
    ''' <summary>
    ''' These two fields use the prefix Plot_Result_ with an extra underscore, unlike their
    ''' neighbours. Any code or saved data that refers to them must use these exact names. Their
    ''' defaults are 0.5 and 5.
    ''' </summary>
    Public Plot_Result_FattoreScalaForzeInterne As Single
    Public Plot_Result_NumeroStazioni As Integer
    Public PlotResult_MostraElemSnervati As Boolean

    ''' <summary>
    ''' Field initializers, such as the fixed colours and the region palette, run before this body.
    ''' The body then assigns every settable option through its property. Clone depends on this: its
    ''' New call first yields a fully defaulted object, and the initializer list then overwrites it.
    ''' </summary>
    Public Sub New()
        'Sets the default values
        OD_Nodi = False
        OD_TestiNodi = False

        ' By default plane elements are drawn, while nodes and all text labels stay hidden.
        OD_ElementiPiani = True
        OD_TestiElementiPiani = False

        ' Every constraint-type category starts visible.
        OD_NodiFissi = True
        OD_VincoliIdraulici = True
        OD_SpostamentiAssegnati = True
        OD_MolleElastiche = True
        OD_AccelAssegnate = True
        OD_ContSmorzanti = True
        OD_Geosintetici = True
        OD_Chiodi = True
        OD_ElementiLineari = True

        ' Every load category starts visible.
        OD_CarichiNodali = True
        OD_CarichiDistribuiti = True
        OD_CarichiIdraulici = True
        OD_CarichiDinamici = True

        ' Regions are the only entity in this group that starts hidden.
        OD_Falda = True
        OD_NodiMonitorizzati = True
        OD_Regioni = False

        ' ColorTranslator.FromHtml parses HTML colour notation, such as a hex code or a known
        ' colour name, and turns it into a Color. It throws if the text cannot be parsed, so a bad
        ' value here makes the constructor fail.
        ColoreNodiFissi = ColorTranslator.FromHtml(df.sf(33231))
        ColoreSpostamentiAssegnati = ColorTranslator.FromHtml(df.sf(33266))
        ColoreMolleElastiche = ColorTranslator.FromHtml(df.sf(33173))
        ColoreAccelerazioniAssegnate = ColorTranslator.FromHtml(df.sf(33208))
        ColoreContorniSmorzanti = ColorTranslator.FromHtml(df.sf(33192))
        ColoreVincoliIdraulici = ColorTranslator.FromHtml(df.sf(34399))
        ColoreCarichiNodali = ColorTranslator.FromHtml(df.sf(34381))
        ColoreCarichiDistribuiti = ColorTranslator.FromHtml(df.sf(34428))
        ColoreCarichiDinamici = ColorTranslator.FromHtml(df.sf(34323))
        ColoreCarichiIdraulici = ColorTranslator.FromHtml(df.sf(34331))
        ColoreNodimonitorizzati = ColorTranslator.FromHtml(df.sf(34307))

        ' The defaults are 0.1 for text height and 0.125 for the three point and arrow sizes.
        ' These are raw numbers, and this class applies no unit conversion.
        AltezzaTesti = 0.1
        DimensionePunti = 0.125
        LunghezzaFrecce = 0.125
        GrandezzaFrecce = 0.125

        ' The default factor of 0.001 scales a distributed load of 1000 down to 1.
        FattoreCarichiDistribuiti = 0.001

        'Sets the default values
        PlotResult_NumeroLivelli = 15
        ' With NumeroLivelli set to 15 above, a contour or isoline plot starts with fifteen
        ' levels.
        PlotResult_Tipologia = PlotResult_Tipologie.Contorno
        PlotResult_ZeroLevelValue = True
        PlotResult_DisegnaPerimetro = True
        PlotResult_DisegnaTriangoli = False
        PlotResult_DisegnaValori = False
        PlotResult_DisegnaAste = False
        ' Only the CENTER colour uses a named colour; the UP and DOWN colours are explicit RGB
        ' triples.
        PlotResult_ColoreUP = Color.FromArgb(249, 65, 68)
        PlotResult_ColoreCENTER = Color.Yellow
        PlotResult_ColoreDOWN = Color.FromArgb(39, 125, 161)
        PlotResult_ScalaVettori = 1
        PlotResult_ScalaMeshDeformata = 1
        PlotResult_DisegnaForzeInterne = False
        PlotResult_ReazioniM = True
        PlotResult_ReazioniT = False
        PlotResult_ReazioniN = False
        PlotResult_ElementiLineari = True
        PlotResult_Chiodi = True
        PlotResult_Ancoraggi = True
        PlotResult_Geogriglie = True
        ' The internal-force scale starts at 0.5, and the station count starts at 5.
        Plot_Result_FattoreScalaForzeInterne = 0.5
        Plot_Result_NumeroStazioni = 5
        PlotResult_MostraElemSnervati = True
    End Sub

    ''' <summary>
    ''' No values are given explicitly, so Contorno is 0 and Isolinee is 1. Reordering or inserting
    ''' members would change what existing stored numbers mean.
    ''' </summary>
    Public Enum PlotResult_Tipologie
        Contorno
        Isolinee
    End Enum

    ''' <summary>
    ''' Returns an independent copy. The new instance starts from constructor defaults, and the
    ''' initializer list then replaces each settable option with this instance's value. Every copied
    ''' member is a value type, so later edits to one object never show in the other. The read-only
    ''' colours and the region palette are not copied. The clone gets them from its own field
    ''' initializers, including a new palette array, so any element changes made through
    ''' coloriRegioni on the source are not carried over.
    ''' </summary>
    Public Function Clone() As OpzioniDisegnoLavagna
        Return New OpzioniDisegnoLavagna With {
            .OD_Nodi = Me.OD_Nodi,
            .OD_TestiNodi = Me.OD_TestiNodi,
            .OD_ElementiPiani = Me.OD_ElementiPiani,
            .OD_TestiElementiPiani = Me.OD_TestiElementiPiani,
            .OD_NodiFissi = Me.OD_NodiFissi,
            .OD_VincoliIdraulici = Me.OD_VincoliIdraulici,
            .OD_SpostamentiAssegnati = Me.OD_SpostamentiAssegnati,
            .OD_MolleElastiche = Me.OD_MolleElastiche,
            .OD_AccelAssegnate = Me.OD_AccelAssegnate,
            .OD_ContSmorzanti = Me.OD_ContSmorzanti,
            .OD_Geosintetici = Me.OD_Geosintetici,
            .OD_Chiodi = Me.OD_Chiodi,
            .OD_ElementiLineari = Me.OD_ElementiLineari,
            .OD_CarichiNodali = Me.OD_CarichiNodali,
            .OD_CarichiDistribuiti = Me.OD_CarichiDistribuiti,
            .OD_CarichiIdraulici = Me.OD_CarichiIdraulici,
            .OD_CarichiDinamici = Me.OD_CarichiDinamici,
            .OD_Falda = Me.OD_Falda,
            .OD_NodiMonitorizzati = Me.OD_NodiMonitorizzati,
            .OD_Regioni = Me.OD_Regioni,
            .ColoreNodiFissi = Me.ColoreNodiFissi,
            .ColoreSpostamentiAssegnati = Me.ColoreSpostamentiAssegnati,
            .ColoreMolleElastiche = Me.ColoreMolleElastiche,
            .ColoreAccelerazioniAssegnate = Me.ColoreAccelerazioniAssegnate,
            .ColoreContorniSmorzanti = Me.ColoreContorniSmorzanti,
            .ColoreVincoliIdraulici = Me.ColoreVincoliIdraulici,
            .ColoreCarichiNodali = Me.ColoreCarichiNodali,
            .ColoreCarichiDistribuiti = Me.ColoreCarichiDistribuiti,
            .ColoreCarichiDinamici = Me.ColoreCarichiDinamici,
            .ColoreCarichiIdraulici = Me.ColoreCarichiIdraulici,
            .ColoreNodimonitorizzati = Me.ColoreNodimonitorizzati,
            .AltezzaTesti = Me.AltezzaTesti,
            .DimensionePunti = Me.DimensionePunti,
            .LunghezzaFrecce = Me.LunghezzaFrecce,
            .GrandezzaFrecce = Me.GrandezzaFrecce,
            .FattoreCarichiDistribuiti = Me.FattoreCarichiDistribuiti,
            .PlotResult_NumeroLivelli = Me.PlotResult_NumeroLivelli,
            .PlotResult_Tipologia = Me.PlotResult_Tipologia,
            .PlotResult_ZeroLevelValue = Me.PlotResult_ZeroLevelValue,
            .PlotResult_DisegnaPerimetro = Me.PlotResult_DisegnaPerimetro,
            .PlotResult_DisegnaTriangoli = Me.PlotResult_DisegnaTriangoli,
            .PlotResult_DisegnaValori = Me.PlotResult_DisegnaValori,
            .PlotResult_DisegnaAste = Me.PlotResult_DisegnaAste,
            .PlotResult_ColoreUP = Me.PlotResult_ColoreUP,
            .PlotResult_ColoreCENTER = Me.PlotResult_ColoreCENTER,
            .PlotResult_ColoreDOWN = Me.PlotResult_ColoreDOWN,
            .PlotResult_ScalaVettori = Me.PlotResult_ScalaVettori,
            .PlotResult_ScalaMeshDeformata = Me.PlotResult_ScalaMeshDeformata,
            .PlotResult_DisegnaForzeInterne = Me.PlotResult_DisegnaForzeInterne,
            .PlotResult_ReazioniM = Me.PlotResult_ReazioniM,
            .PlotResult_ReazioniT = Me.PlotResult_ReazioniT,
            .PlotResult_ReazioniN = Me.PlotResult_ReazioniN,
            .PlotResult_ElementiLineari = Me.PlotResult_ElementiLineari,
            .PlotResult_Chiodi = Me.PlotResult_Chiodi,
            .PlotResult_Ancoraggi = Me.PlotResult_Ancoraggi,
            .PlotResult_Geogriglie = Me.PlotResult_Geogriglie,
            .Plot_Result_FattoreScalaForzeInterne = Me.Plot_Result_FattoreScalaForzeInterne,
            .Plot_Result_NumeroStazioni = Me.Plot_Result_NumeroStazioni,
            .PlotResult_MostraElemSnervati = Me.PlotResult_MostraElemSnervati
        }
    End Function

    ''' <summary>
    ''' A plain pass-through property with no validation or change notification; the other OD_
    ''' properties follow the same pattern. By default XmlSerializer uses the member name as the
    ''' element name, so renaming a property makes previously saved values load as the default
    ''' instead.
    ''' </summary>
    Public Property OD_Nodi As Boolean
        Get
            Return _OD_Nodi
        End Get
        Set(value As Boolean)
            _OD_Nodi = value
        End Set
    End Property
    Public Property OD_TestiNodi As Boolean
        Get
            Return _OD_TestiNodi
        End Get
        Set(value As Boolean)
            _OD_TestiNodi = value
        End Set
    End Property
    Public Property OD_ElementiPiani As Boolean
        Get
            Return _OD_ElementiPiani
        End Get
        Set(value As Boolean)
            _OD_ElementiPiani = value
        End Set
    End Property
    Public Property OD_TestiElementiPiani As Boolean
        Get
            Return _OD_TestiElementiPiani
        End Get
        Set(value As Boolean)
            _OD_TestiElementiPiani = value
        End Set
    End Property
    Public Property OD_NodiFissi As Boolean
        Get
            Return _OD_NodiFissi
        End Get
        Set(value As Boolean)
            _OD_NodiFissi = value
        End Set
    End Property
    Public Property OD_VincoliIdraulici As Boolean
        Get
            Return _OD_VincoliIdraulici
        End Get
        Set(value As Boolean)
            _OD_VincoliIdraulici = value
        End Set
    End Property
    Public Property OD_SpostamentiAssegnati As Boolean
        Get
            Return _OD_SpostamentiAssegnati
        End Get
        Set(value As Boolean)
            _OD_SpostamentiAssegnati = value
        End Set
    End Property
    Public Property OD_MolleElastiche As Boolean
        Get
            Return _OD_MolleElastiche
        End Get
        Set(value As Boolean)
            _OD_MolleElastiche = value
        End Set
    End Property
    Public Property OD_AccelAssegnate As Boolean
        Get
            Return _OD_AccelAssegnate
        End Get
        Set(value As Boolean)
            _OD_AccelAssegnate = value
        End Set
    End Property
    Public Property OD_ContSmorzanti As Boolean
        Get
            Return _OD_ContSmorzanti
        End Get
        Set(value As Boolean)
            _OD_ContSmorzanti = value
        End Set
    End Property
    Public Property OD_Geosintetici As Boolean
        Get
            Return _OD_Geosintetici
        End Get
        Set(value As Boolean)
            _OD_Geosintetici = value
        End Set
    End Property
    Public Property OD_Chiodi As Boolean
        Get
            Return _OD_Chiodi
        End Get
        Set(value As Boolean)
            _OD_Chiodi = value
        End Set
    End Property
    Public Property OD_ElementiLineari As Boolean
        Get
            Return _OD_ElementiLineari
        End Get
        Set(value As Boolean)
            _OD_ElementiLineari = value
        End Set
    End Property
    Public Property OD_CarichiNodali As Boolean
        Get
            Return _OD_CarichiNodali
        End Get
        Set(value As Boolean)
            _OD_CarichiNodali = value
        End Set
    End Property
    Public Property OD_CarichiDistribuiti As Boolean
        Get
            Return _OD_CarichiDistribuiti
        End Get
        Set(value As Boolean)
            _OD_CarichiDistribuiti = value
        End Set
    End Property
    Public Property OD_CarichiIdraulici As Boolean
        Get
            Return _OD_CarichiIdraulici
        End Get
        Set(value As Boolean)
            _OD_CarichiIdraulici = value
        End Set
    End Property
    Public Property OD_CarichiDinamici As Boolean
        Get
            Return _OD_CarichiDinamici
        End Get
        Set(value As Boolean)
            _OD_CarichiDinamici = value
        End Set
    End Property
    Public Property OD_Falda As Boolean
        Get
            Return _OD_Falda
        End Get
        Set(value As Boolean)
            _OD_Falda = value
        End Set
    End Property
    Public Property OD_NodiMonitorizzati As Boolean
        Get
            Return _OD_NodiMonitorizzati
        End Get
        Set(value As Boolean)
            _OD_NodiMonitorizzati = value
        End Set
    End Property
    Public Property OD_Regioni As Boolean
        Get
            Return _OD_Regioni
        End Get
        Set(value As Boolean)
            _OD_Regioni = value
        End Set
    End Property
    ''' <summary>
    ''' The colour properties return and accept copies of the Color value. Changing a colour
    ''' therefore means assigning a whole new Color, not editing the returned one.
    ''' </summary>
    Public Property ColoreNodiFissi As System.Drawing.Color
        Get
            Return _ColoreNodiFissi
        End Get
        Set(value As System.Drawing.Color)
            _ColoreNodiFissi = value
        End Set
    End Property
    Public Property ColoreSpostamentiAssegnati As System.Drawing.Color
        Get
            Return _ColoreSpostamentiAssegnati
        End Get
        Set(value As System.Drawing.Color)
            _ColoreSpostamentiAssegnati = value
        End Set
    End Property
    Public Property ColoreMolleElastiche As System.Drawing.Color
        Get
            Return _ColoreMolleElastiche
        End Get
        Set(value As System.Drawing.Color)
            _ColoreMolleElastiche = value
        End Set
    End Property
    Public Property ColoreAccelerazioniAssegnate As System.Drawing.Color
        Get
            Return _ColoreAccelerazioniAssegnate
        End Get
        Set(value As System.Drawing.Color)
            _ColoreAccelerazioniAssegnate = value
        End Set
    End Property
    Public Property ColoreContorniSmorzanti As System.Drawing.Color
        Get
            Return _ColoreContorniSmorzanti
        End Get
        Set(value As System.Drawing.Color)
            _ColoreContorniSmorzanti = value
        End Set
    End Property
    Public Property ColoreVincoliIdraulici As System.Drawing.Color
        Get
            Return _ColoreVincoliIdraulici
        End Get
        Set(value As System.Drawing.Color)
            _ColoreVincoliIdraulici = value
        End Set
    End Property
    Public Property ColoreCarichiNodali As System.Drawing.Color
        Get
            Return _ColoreCarichiNodali
        End Get
        Set(value As System.Drawing.Color)
            _ColoreCarichiNodali = value
        End Set
    End Property
    Public Property ColoreCarichiDistribuiti As System.Drawing.Color
        Get
            Return _ColoreCarichiDistribuiti
        End Get
        Set(value As System.Drawing.Color)
            _ColoreCarichiDistribuiti = value
        End Set
    End Property
    Public Property ColoreCarichiDinamici As System.Drawing.Color
        Get
            Return _ColoreCarichiDinamici
        End Get
        Set(value As System.Drawing.Color)
            _ColoreCarichiDinamici = value
        End Set
    End Property
    Public Property ColoreCarichiIdraulici As System.Drawing.Color
        Get
            Return _ColoreCarichiIdraulici
        End Get
        Set(value As System.Drawing.Color)
            _ColoreCarichiIdraulici = value
        End Set
    End Property
    Public Property ColoreNodimonitorizzati As System.Drawing.Color
        Get
            Return _ColoreNodimonitorizzati
        End Get
        Set(value As System.Drawing.Color)
            _ColoreNodimonitorizzati = value
        End Set
    End Property
    ''' <summary>
    ''' Stored as given. Nothing here clamps the size values or rejects non-positive ones.
    ''' </summary>
    Public Property AltezzaTesti As Single
        Get
            Return _AltezzaTesti
        End Get
        Set(value As Single)
            _AltezzaTesti = value
        End Set
    End Property
    Public Property DimensionePunti As Single
        Get
            Return _DimensionePunti
        End Get
        Set(value As Single)
            _DimensionePunti = value
        End Set
    End Property
    Public Property LunghezzaFrecce As Single
        Get
            Return _LunghezzaFrecce
        End Get
        Set(value As Single)
            _LunghezzaFrecce = value
        End Set
    End Property
    Public Property GrandezzaFrecce As Single
        Get
            Return _GrandezzaFrecce
        End Get
        Set(value As Single)
            _GrandezzaFrecce = value
        End Set
    End Property
    ''' <summary>
    ''' A value of 0 would be kept as it is, which scales every distributed load to zero wherever
    ''' the factor is applied as a multiplier.
    ''' </summary>
    Public Property FattoreCarichiDistribuiti As Single
        Get
            Return _FattoreCarichiDistribuiti
        End Get
        Set(value As Single)
            _FattoreCarichiDistribuiti = value
        End Set
    End Property

    'Alcuni menu grafici sono scritti in modo da tenere conto solo dai valori di default. Non serve quindi, che vengano serializzati
    <XmlIgnore>
    Public ReadOnly Property DimensioneLineeInEvidenza As Integer
        Get
            ' There is no setter, and nothing in this class writes the field after its
            ' initializer, so every instance reports 3.
            Return _DimensioneLineeInEvidenza
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property ColoreTestoNodi As System.Drawing.Color
        Get
            ' Fixed at black by the field initializer. XmlIgnore keeps it out of saved files, so
            ' loading a file cannot change it.
            Return _ColoreTestoNodi
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property ColoreBordoNodi As System.Drawing.Color
        Get
            Return _ColoreBordoNodi
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property ColoreNodi As System.Drawing.Color
        Get
            ' Fixed at white. Together with the black border and black text colours above, it
            ' gives the default node appearance.
            Return _ColoreNodi
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property ColoreElementiPianiScavati As System.Drawing.Color
        Get
            ' Reports a grey with alpha 10 out of 255, which is about 4 percent opacity.
            Return _ColoreElementiPianiScavati
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property ColoreBordoElementiPiani As System.Drawing.Color
        Get
            Return _ColoreBordoElementiPiani
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property ColoreTestoElementiPiani As System.Drawing.Color
        Get
            Return _ColoreTestoElementiPiani
        End Get
    End Property
    <XmlIgnore>
    Public ReadOnly Property ColoreAcqua As System.Drawing.Color
        Get
            ' Fixed at CornflowerBlue and excluded from serialization, like the other read-only
            ' colours.
            Return _ColoreAcqua
        End Get
    End Property

    ''' <summary>
    ''' These initializers run for every new instance before the constructor body. They are the only
    ''' place these values are set, so changing a default here changes it for every instance,
    ''' including clones.
    ''' </summary>
    Private _DimensioneLineeInEvidenza As Integer = 3 'Dimensione della linea evidenziata (nodo mouse hovering)
    Private _ColoreTestoNodi As System.Drawing.Color = Color.Black
    Private _ColoreBordoNodi As System.Drawing.Color = Color.Black
    Private _ColoreNodi As System.Drawing.Color = Color.White

    ''' <summary>
    ''' FromArgb(alpha, baseColor) keeps the RGB of Gray and replaces only the alpha, here with 10.
    ''' </summary>
    Private _ColoreElementiPianiScavati As Color = Color.FromArgb(10, Color.Gray)
    Private _ColoreBordoElementiPiani As System.Drawing.Color = Color.Black
    Private _ColoreTestoElementiPiani As System.Drawing.Color = Color.Black

    ''' <summary>
    ''' Fixed water colour, returned by ColoreAcqua.
    ''' </summary>
    Private _ColoreAcqua As Color = Color.CornflowerBlue

    ''' <summary>
    ''' Seven fixed palette colours. Each instance gets its own array because the initializer runs
    ''' once per construction.
    ''' </summary>
    Private _coloriRegioni() As Color = New Color() {
            Color.FromArgb(249, 65, 68),
            Color.FromArgb(243, 114, 44),
            Color.FromArgb(248, 150, 30),
            Color.FromArgb(249, 199, 79),
            Color.FromArgb(144, 190, 109),
            Color.FromArgb(67, 170, 139),
            Color.FromArgb(87, 117, 144)
        }

    ''' <summary>
    ''' Returns the array itself, not a copy, so callers can overwrite its elements on this
    ''' instance. It has no setter and no XmlIgnore.
    ''' </summary>
    Public ReadOnly Property coloriRegioni() As System.Drawing.Color()
        Get
            Return _coloriRegioni
        End Get
    End Property
End Class
