Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' Snapshot completo di un'analisi spettro di risposta calcolata.
''' Contiene tutti i parametri usati per il calcolo e tutti i risultati
''' numerici, i grafici e i valori normalizzati.
''' </summary>
Public Class SnapshotSpettroRSL

    ''' <summary>Smorzamento viscoso usato per il calcolo dello spettro.</summary>
    Public Property Smorzamento As Double
    ''' <summary>Numero di punti della risposta spettrale.</summary>
    Public Property nrPunti As Integer
    ''' <summary>Periodo massimo della risposta spettrale.</summary>
    Public Property PeriodoMax As Double
    ''' <summary>Passo di integrazione delle accelerazioni.</summary>
    Public Property PassoIntegrazione As Short

    ''' <summary>Frequenza fondamentale f0 dello spettro.</summary>
    Public Property F0spectrum As Single
    ''' <summary>Fattore amplificativo di sito calcolato.</summary>
    Public Property SoilFactor As Single
    ''' <summary>Periodo di inizio del tratto a accelerazione costante.</summary>
    Public Property TBSpectrum As Single
    ''' <summary>Periodo di inizio del tratto a velocità costante.</summary>
    Public Property TCSpectrum As Single
    ''' <summary>Periodo di inizio del tratto a spostamento costante.</summary>
    Public Property TDSpectrum As Single
    ''' <summary>Fattore di smorzamento viscoso dello spettro.</summary>
    Public Property ViscousDampingFactor As Single
    ''' <summary>Accelerazione gravitazionale di riferimento (ag) usata per il calcolo.</summary>
    Public Property DesignAG As Single

    ''' <summary>Determina se visualizzare la curva dello standard.</summary>
    Public Property chkDrawStandard As Boolean
    ''' <summary>Determina se visualizzare la curva calcolata da input.</summary>
    Public Property chkDrawOutput As Boolean
    ''' <summary>Determina se visualizzare la curva rispetto alla normativa scelta.</summary>
    Public Property chkDrawCode As Boolean
    ''' <summary>Determina se utilizzare la visualizzazione logaritmica.</summary>
    Public Property chkLogScale As Boolean

    ''' <summary>Standard utilizzato per il calcolo dell'analisi.</summary>
    Public Property Standard As Form_SpettriRSL.Standard_Types
    ''' <summary>Direzione di input dell'analisi.</summary>
    Public Property Direzione As Form_SpettriRSL.Direzioni

    ''' <summary>Grafico delle accelerazioni.</summary>
    Public Property ChartAccelerazione As Chart
    ''' <summary>Grafico delle velocità.</summary>
    Public Property ChartVelocit As Chart
    ''' <summary>Grafico degli spostamenti.</summary>
    Public Property ChartSpostamento As Chart

    ''' <summary>Valore normalizzato dell'andamento delle accelerazioni.</summary>
    Public Property fa_normalizzato As Single
    ''' <summary>Valore normalizzato dell'andamento delle velocità.</summary>
    Public Property fv_normalizzato As Single
    ''' <summary>Limite inferiore normalizzato dell'intervallo a accelerazione costante.</summary>
    Public Property tb_normalizzato As Single
    ''' <summary>Limite inferiore normalizzato dell'intervallo a velocità costante.</summary>
    Public Property tc_normalizzato As Single
    ''' <summary>Limite inferiore normalizzato dell'intervallo a spostamento costante.</summary>
    Public Property td_normalizzato As Single
    ''' <summary>Valore normalizzato dell'ordinata di accelerazione spettrale.</summary>
    Public Property sa_o_normalizzato As Single
    ''' <summary>Valore normalizzato dell'ordinata di accelerazione spettrale in Tb.</summary>
    Public Property sa_tb_normalizzato As Single
    ''' <summary>Accelerazione gravitazionale normalizzata utilizzata per il calcolo dello spettro.</summary>
    Public Property ag_normalizzato As Single
    ''' <summary>Accelerazione massima normalizzata utilizzata per il calcolo dello spettro.</summary>
    Public Property amax_normalizzato As Single
    ''' <summary>Frequenza fondamentale normalizzata f0 dello spettro.</summary>
    Public Property f0_normalizzato As Single
    ''' <summary>Fattore amplificativo di sito normalizzato calcolato.</summary>
    Public Property s_normalizzato As Single

    ''' <summary>Nome identificativo dello snapshot.</summary>
    Public Property Nome As String

    ''' <summary>
    ''' Costruttore che inizializza uno snapshot di un'analisi spettrale.
    ''' </summary>
    ''' <remarks>Tutti i valori devono essere comunicati individualmente.</remarks>
    Public Sub New(ByVal nome As String,
                    ByVal smorzamento As Double,
                    ByVal nrPunti As Integer,
                    ByVal periodoMax As Double,
                    ByVal passoIntegrazione As Short,
                    ByVal f0spectrum As Single,
                    ByVal soilFactor As Single,
                    ByVal tBSpectrum As Single,
                    ByVal tCSpectrum As Single,
                    ByVal tDSpectrum As Single,
                    ByVal viscousDampingFactor As Single,
                    ByVal designAG As Single,
                    ByVal chkDrawStandard As Boolean,
                    ByVal chkDrawOutput As Boolean,
                    ByVal chkDrawCode As Boolean,
                    ByVal chkLogScale As Boolean,
                    ByVal standard As Form_SpettriRSL.Standard_Types,
                    ByVal direzione As Form_SpettriRSL.Direzioni,
                    ByVal chartAccelerazione As DataVisualization.Charting.Chart,
                    ByVal chartVelocit As DataVisualization.Charting.Chart,
                    ByVal chartSpostamento As DataVisualization.Charting.Chart,
                    ByVal fa_normalizzato As Single,
                    ByVal fv_normalizzato As Single,
                    ByVal tb_normalizzato As Single,
                    ByVal tc_normalizzato As Single,
                    ByVal td_normalizzato As Single,
                    ByVal sa_o_normalizzato As Single,
                    ByVal sa_tb_normalizzato As Single,
                    ByVal ag_normalizzato As Single,
                    ByVal amax_normalizzato As Single,
                    ByVal f0_normalizzato As Single,
                    ByVal s_normalizzato As Single)
        ' Each argument is copied into the same-named property without any check, so Nothing
        ' strings, Nothing charts and zero or negative numbers are stored as given.
        Me.Nome = nome
        ' Me. is required here because VB ignores case, so each parameter hides the property with
        ' the same name; without it, nrPunti = nrPunti would assign the parameter to itself.
        Me.Smorzamento = smorzamento
        Me.nrPunti = nrPunti
        Me.PeriodoMax = periodoMax
        ' The integration step is a Short, so callers must fit it into -32768..32767 before
        ' calling.
        Me.PassoIntegrazione = passoIntegrazione
        ' The derived spectrum values are Single while the input parameters above are Double, so
        ' they keep only about 7 significant digits.
        Me.F0spectrum = f0spectrum
        Me.SoilFactor = soilFactor
        Me.TBSpectrum = tBSpectrum
        Me.TCSpectrum = tCSpectrum
        Me.TDSpectrum = tDSpectrum
        ' This is stored separately from Smorzamento, and nothing here requires the two to agree.
        Me.ViscousDampingFactor = viscousDampingFactor
        Me.DesignAG = designAG
        ' These four flags record the display options in effect at capture time, not computed
        ' results.
        Me.chkDrawStandard = chkDrawStandard
        Me.chkDrawOutput = chkDrawOutput
        Me.chkDrawCode = chkDrawCode
        Me.chkLogScale = chkLogScale
        ' Both values are enums of Form_SpettriRSL, so the snapshot depends on those enum
        ' definitions staying stable.
        Me.Standard = standard
        Me.Direzione = direzione
        ' Chart is a class, so the snapshot holds the same chart objects the caller passed in, and
        ' later changes to them are seen through these properties.
        Me.ChartAccelerazione = chartAccelerazione
        Me.ChartVelocit = chartVelocit
        Me.ChartSpostamento = chartSpostamento
        ' The normalized values are kept independently of their plain counterparts, for example
        ' tb_normalizzato and TBSpectrum; no relation between them is enforced.
        Me.fa_normalizzato = fa_normalizzato
        Me.fv_normalizzato = fv_normalizzato
        Me.tb_normalizzato = tb_normalizzato
        Me.tc_normalizzato = tc_normalizzato
        Me.td_normalizzato = td_normalizzato
        Me.sa_o_normalizzato = sa_o_normalizzato
        Me.sa_tb_normalizzato = sa_tb_normalizzato
        Me.ag_normalizzato = ag_normalizzato
        Me.amax_normalizzato = amax_normalizzato
        Me.f0_normalizzato = f0_normalizzato
        Me.s_normalizzato = s_normalizzato
    End Sub

End Class
