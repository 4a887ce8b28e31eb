<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_SpettriRSL
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GB_Parametri = New System.Windows.Forms.GroupBox()
        Me.GB_Normativa = New System.Windows.Forms.GroupBox()
        Me.GB_Grafici = New System.Windows.Forms.GroupBox()
        Me.CB_Sisma = New System.Windows.Forms.ComboBox()
        Me.CB_Direzione = New System.Windows.Forms.ComboBox()
        Me.TB_Smorzamento = New System.Windows.Forms.TextBox()
        Me.TB_NrPunti = New System.Windows.Forms.TextBox()
        Me.TB_PeriodoMax = New System.Windows.Forms.TextBox()
        Me.TB_Passo = New System.Windows.Forms.TextBox()
        Me.CB_Standard = New System.Windows.Forms.ComboBox()
        Me.TB_F0 = New System.Windows.Forms.TextBox()
        Me.TB_S = New System.Windows.Forms.TextBox()
        Me.TB_TB = New System.Windows.Forms.TextBox()
        Me.TB_TC = New System.Windows.Forms.TextBox()
        Me.TB_TD = New System.Windows.Forms.TextBox()
        Me.TB_Csi = New System.Windows.Forms.TextBox()
        Me.TB_Ag = New System.Windows.Forms.TextBox()
        Me.CK_Output = New System.Windows.Forms.CheckBox()
        Me.CK_Standard = New System.Windows.Forms.CheckBox()
        Me.CK_Code = New System.Windows.Forms.CheckBox()
        Me.CK_Log = New System.Windows.Forms.CheckBox()
        Me.LV_Normalizzati = New System.Windows.Forms.ListView()
        Me.CH_Nome = New System.Windows.Forms.ColumnHeader()
        Me.CH_Valore = New System.Windows.Forms.ColumnHeader()
        Me.B_Calcola = New System.Windows.Forms.Button()
        Me.B_Salva = New System.Windows.Forms.Button()
        Me.B_Chiudi = New System.Windows.Forms.Button()
        Me.TC_Grafici = New System.Windows.Forms.TabControl()
        Me.TP_Accelerazione = New System.Windows.Forms.TabPage()
        Me.TP_Velocita = New System.Windows.Forms.TabPage()
        Me.TP_Spostamento = New System.Windows.Forms.TabPage()
        Me.ChartAccelerazione = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.ChartVelocita = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.ChartSpostamento = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.GB_Parametri.SuspendLayout()
        Me.GB_Normativa.SuspendLayout()
        Me.GB_Grafici.SuspendLayout()
        Me.TC_Grafici.SuspendLayout()
        CType(Me.ChartAccelerazione, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChartVelocita, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChartSpostamento, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GB_Parametri
        '
        Me.GB_Parametri.Location = New System.Drawing.Point(8, 8)
        Me.GB_Parametri.Name = "GB_Parametri"
        Me.GB_Parametri.Size = New System.Drawing.Size(300, 184)
        Me.GB_Parametri.Text = "Impostazioni"
        AggiungiRiga(Me.GB_Parametri, 0, "Sisma", Me.CB_Sisma)
        AggiungiRiga(Me.GB_Parametri, 1, "Direzione", Me.CB_Direzione)
        AggiungiRiga(Me.GB_Parametri, 2, "Smorzamento [%]", Me.TB_Smorzamento)
        AggiungiRiga(Me.GB_Parametri, 3, "Numero di punti", Me.TB_NrPunti)
        AggiungiRiga(Me.GB_Parametri, 4, "Periodo massimo [s]", Me.TB_PeriodoMax)
        AggiungiRiga(Me.GB_Parametri, 5, "Passo (suddivisioni di dt)", Me.TB_Passo)
        Me.CB_Sisma.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CB_Direzione.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'GB_Normativa
        '
        Me.GB_Normativa.Location = New System.Drawing.Point(8, 196)
        Me.GB_Normativa.Name = "GB_Normativa"
        Me.GB_Normativa.Size = New System.Drawing.Size(300, 240)
        Me.GB_Normativa.Text = "Caratterizzazione del sito"
        AggiungiRiga(Me.GB_Normativa, 0, "Normativa", Me.CB_Standard)
        AggiungiRiga(Me.GB_Normativa, 1, "F0", Me.TB_F0)
        AggiungiRiga(Me.GB_Normativa, 2, "S", Me.TB_S)
        AggiungiRiga(Me.GB_Normativa, 3, "TB [s]", Me.TB_TB)
        AggiungiRiga(Me.GB_Normativa, 4, "TC [s]", Me.TB_TC)
        AggiungiRiga(Me.GB_Normativa, 5, "TD [s]", Me.TB_TD)
        AggiungiRiga(Me.GB_Normativa, 6, "ξ [%]", Me.TB_Csi)
        AggiungiRiga(Me.GB_Normativa, 7, "ag [g]", Me.TB_Ag)
        Me.CB_Standard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'GB_Grafici
        '
        Me.GB_Grafici.Controls.Add(Me.CK_Output)
        Me.GB_Grafici.Controls.Add(Me.CK_Standard)
        Me.GB_Grafici.Controls.Add(Me.CK_Code)
        Me.GB_Grafici.Controls.Add(Me.CK_Log)
        Me.GB_Grafici.Location = New System.Drawing.Point(8, 440)
        Me.GB_Grafici.Name = "GB_Grafici"
        Me.GB_Grafici.Size = New System.Drawing.Size(300, 68)
        Me.GB_Grafici.Text = "Grafici"
        Me.CK_Output.AutoSize = True
        Me.CK_Output.Location = New System.Drawing.Point(10, 20)
        Me.CK_Output.Name = "CK_Output"
        Me.CK_Output.Text = "Calcolato"
        Me.CK_Standard.AutoSize = True
        Me.CK_Standard.Location = New System.Drawing.Point(150, 20)
        Me.CK_Standard.Name = "CK_Standard"
        Me.CK_Standard.Text = "Normalizzato"
        Me.CK_Code.AutoSize = True
        Me.CK_Code.Location = New System.Drawing.Point(10, 42)
        Me.CK_Code.Name = "CK_Code"
        Me.CK_Code.Text = "Normativa"
        Me.CK_Log.AutoSize = True
        Me.CK_Log.Location = New System.Drawing.Point(150, 42)
        Me.CK_Log.Name = "CK_Log"
        Me.CK_Log.Text = "Scala logaritmica"
        '
        'LV_Normalizzati
        '
        Me.LV_Normalizzati.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.CH_Nome, Me.CH_Valore})
        Me.LV_Normalizzati.FullRowSelect = True
        Me.LV_Normalizzati.GridLines = True
        Me.LV_Normalizzati.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.LV_Normalizzati.Location = New System.Drawing.Point(8, 512)
        Me.LV_Normalizzati.Name = "LV_Normalizzati"
        Me.LV_Normalizzati.Size = New System.Drawing.Size(300, 150)
        Me.LV_Normalizzati.View = System.Windows.Forms.View.Details
        Me.CH_Nome.Text = "Spettro normalizzato"
        Me.CH_Nome.Width = 180
        Me.CH_Valore.Text = "Valore"
        Me.CH_Valore.Width = 100
        '
        'B_Calcola, B_Salva, B_Chiudi
        '
        Me.B_Calcola.Location = New System.Drawing.Point(8, 668)
        Me.B_Calcola.Name = "B_Calcola"
        Me.B_Calcola.Size = New System.Drawing.Size(96, 28)
        Me.B_Calcola.Text = "Calcola"
        Me.B_Salva.Location = New System.Drawing.Point(110, 668)
        Me.B_Salva.Name = "B_Salva"
        Me.B_Salva.Size = New System.Drawing.Size(96, 28)
        Me.B_Salva.Text = "Salva spettro"
        Me.B_Chiudi.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.B_Chiudi.Location = New System.Drawing.Point(212, 668)
        Me.B_Chiudi.Name = "B_Chiudi"
        Me.B_Chiudi.Size = New System.Drawing.Size(96, 28)
        Me.B_Chiudi.Text = "Chiudi"
        '
        'TC_Grafici
        '
        Me.TC_Grafici.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TC_Grafici.Controls.Add(Me.TP_Accelerazione)
        Me.TC_Grafici.Controls.Add(Me.TP_Velocita)
        Me.TC_Grafici.Controls.Add(Me.TP_Spostamento)
        Me.TC_Grafici.Location = New System.Drawing.Point(316, 8)
        Me.TC_Grafici.Name = "TC_Grafici"
        Me.TC_Grafici.SelectedIndex = 0
        Me.TC_Grafici.Size = New System.Drawing.Size(668, 688)
        Me.TP_Accelerazione.Controls.Add(Me.ChartAccelerazione)
        Me.TP_Accelerazione.Name = "TP_Accelerazione"
        Me.TP_Accelerazione.Text = "Accelerazione"
        Me.TP_Velocita.Controls.Add(Me.ChartVelocita)
        Me.TP_Velocita.Name = "TP_Velocita"
        Me.TP_Velocita.Text = "Velocità"
        Me.TP_Spostamento.Controls.Add(Me.ChartSpostamento)
        Me.TP_Spostamento.Name = "TP_Spostamento"
        Me.TP_Spostamento.Text = "Spostamento"
        Me.ChartAccelerazione.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartAccelerazione.Name = "ChartAccelerazione"
        Me.ChartVelocita.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartVelocita.Name = "ChartVelocita"
        Me.ChartSpostamento.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChartSpostamento.Name = "ChartSpostamento"
        '
        'Form_SpettriRSL
        '
        Me.AcceptButton = Me.B_Calcola
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.B_Chiudi
        Me.ClientSize = New System.Drawing.Size(992, 704)
        Me.Controls.Add(Me.GB_Parametri)
        Me.Controls.Add(Me.GB_Normativa)
        Me.Controls.Add(Me.GB_Grafici)
        Me.Controls.Add(Me.LV_Normalizzati)
        Me.Controls.Add(Me.B_Calcola)
        Me.Controls.Add(Me.B_Salva)
        Me.Controls.Add(Me.B_Chiudi)
        Me.Controls.Add(Me.TC_Grafici)
        Me.MinimizeBox = False
        Me.Name = "Form_SpettriRSL"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Spettri di risposta"
        Me.GB_Parametri.ResumeLayout(False)
        Me.GB_Normativa.ResumeLayout(False)
        Me.GB_Grafici.ResumeLayout(False)
        Me.GB_Grafici.PerformLayout()
        Me.TC_Grafici.ResumeLayout(False)
        CType(Me.ChartAccelerazione, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChartVelocita, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChartSpostamento, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GB_Parametri As System.Windows.Forms.GroupBox
    Friend WithEvents GB_Normativa As System.Windows.Forms.GroupBox
    Friend WithEvents GB_Grafici As System.Windows.Forms.GroupBox
    Friend WithEvents CB_Sisma As System.Windows.Forms.ComboBox
    Friend WithEvents CB_Direzione As System.Windows.Forms.ComboBox
    Friend WithEvents TB_Smorzamento As System.Windows.Forms.TextBox
    Friend WithEvents TB_NrPunti As System.Windows.Forms.TextBox
    Friend WithEvents TB_PeriodoMax As System.Windows.Forms.TextBox
    Friend WithEvents TB_Passo As System.Windows.Forms.TextBox
    Friend WithEvents CB_Standard As System.Windows.Forms.ComboBox
    Friend WithEvents TB_F0 As System.Windows.Forms.TextBox
    Friend WithEvents TB_S As System.Windows.Forms.TextBox
    Friend WithEvents TB_TB As System.Windows.Forms.TextBox
    Friend WithEvents TB_TC As System.Windows.Forms.TextBox
    Friend WithEvents TB_TD As System.Windows.Forms.TextBox
    Friend WithEvents TB_Csi As System.Windows.Forms.TextBox
    Friend WithEvents TB_Ag As System.Windows.Forms.TextBox
    Friend WithEvents CK_Output As System.Windows.Forms.CheckBox
    Friend WithEvents CK_Standard As System.Windows.Forms.CheckBox
    Friend WithEvents CK_Code As System.Windows.Forms.CheckBox
    Friend WithEvents CK_Log As System.Windows.Forms.CheckBox
    Friend WithEvents LV_Normalizzati As System.Windows.Forms.ListView
    Friend WithEvents CH_Nome As System.Windows.Forms.ColumnHeader
    Friend WithEvents CH_Valore As System.Windows.Forms.ColumnHeader
    Friend WithEvents B_Calcola As System.Windows.Forms.Button
    Friend WithEvents B_Salva As System.Windows.Forms.Button
    Friend WithEvents B_Chiudi As System.Windows.Forms.Button
    Friend WithEvents TC_Grafici As System.Windows.Forms.TabControl
    Friend WithEvents TP_Accelerazione As System.Windows.Forms.TabPage
    Friend WithEvents TP_Velocita As System.Windows.Forms.TabPage
    Friend WithEvents TP_Spostamento As System.Windows.Forms.TabPage
    Friend WithEvents ChartAccelerazione As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents ChartVelocita As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents ChartSpostamento As System.Windows.Forms.DataVisualization.Charting.Chart
End Class
