' Imports accelerograms from plain text files, Rexel data or CAEsAR files, lets the user set
' parsing and scaling options, and builds the resulting Accelerogramma list. The loader that the
' constructor picks fills fg_input with one column per record, each cell holding a text line such
' as "time;acceleration", and stores each column's data-line count in nRighe. Pressing B_Genera
' parses every column on a worker thread into Accelerogrammi and lists the parsed values in
' fg_output, two columns per record. B_Genera depends on nRighe, so a loader must run first.
' Accelerogrammi holds the result when B_Ok sets DialogResult to OK.
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms.ComboBox
Imports System.Runtime.Versioning
Imports System.Text.RegularExpressions
Imports System.Environment
Imports C1.Win.FlexGrid
Imports Rosetta


<SupportedOSPlatform("Windows")>
Public Class Form_LetturaAccelerogrammi
    ''' <summary>
    ''' Number of data lines in each input column, indexed by column minus one. B_Genera uses it as
    ''' the last grid row to parse: the grid's row count follows the longest column, so shorter
    ''' columns have empty cells below their data.
    ''' </summary>
    Private nRighe() As Integer
    ''' <summary>
    ''' Result of the last B_Genera run. It is cleared at the start of each run and again on any
    ''' parse failure, so it holds either every column or none.
    ''' </summary>
    Property Accelerogrammi As New List(Of Accelerogramma)
    ''' <summary>
    ''' Selects which loader the second constructor runs to fill fg_input.
    ''' </summary>
    Public Enum TipologieAccelerogrammi
        Raw
        Rexel
        CAEsAR
    End Enum
    Sub New()
        InitializeComponent()
        TranslateForm(Me)
        B_InfoPasso.FlatAppearance.BorderSize = 0
        B_InfoScala.FlatAppearance.BorderSize = 0
        B_InfoFiltro.FlatAppearance.BorderSize = 0
        ' Set up the ToolTip text for the Object.
        With ToolTip1
            .SetToolTip(fg_input, Lr(1577))
            .AutomaticDelay = 10
            .AutoPopDelay = 2000
            .InitialDelay = 10
            .ReshowDelay = 10
            .UseFading = True
        End With

        ' Defaults are no time step, scale factor 1, no filter, a comma separator and m/s² units,
        ' which with factor 1 leave acceleration values unchanged.
        TB_Passo.Text = 0
        TB_Scala.Text = 1
        TB_Filtro.Text = 0
        With CB_Separatore.Items
            .Clear()
            .Add("spazio")
            .Add(";")
            .Add(",")
            .Add("#")
            .Add("tabulazione")
        End With
        CB_Separatore.SelectedIndex = 2
        With CB_UnitMisura.Items
            .Clear()
            .Add("g")
            .Add("m/s²")
        End With
        CB_UnitMisura.SelectedIndex = 1


        'parametri grafica
        SetFGridProperties(fg_input, False)
        ' Column 0 is the fixed row-number column; the loaders add data columns from index 1.
        fg_input.Cols.Fixed = 1
        fg_input.Cols.Count = 1
        fg_input.Rows.Count = 1
        fg_input(0, 0) = Lr(1630) 'Copia i dati da un foglio eletronico
        fg_input.AutoSizeCol(0)
        fg_input.AutoSizeRow(0)
        fg_output.Cols.Count = 1
        fg_output.Rows.Count = 1
        fg_output(0, 0) = Lr(1631) '"Premere il pulsante ""Anteprima"""
        fg_output.ExtendLastCol = True
        fg_output.Rows(0).Height = 40
    End Sub

    ''' <summary>
    ''' Each branch defers loading through Task.Run, a 150 ms pause and Invoke, so the grid is
    ''' filled on the UI thread after the constructor returns. Invoke needs the form's window
    ''' handle, and the pause gives the caller time to create it.
    ''' </summary>
    Sub New(fileList() As String, tipologia As TipologieAccelerogrammi)
        Me.New()
        If tipologia = TipologieAccelerogrammi.Raw Then
            ' For raw files, the second layout row is collapsed to zero height.
            TableLayoutPanel1.RowStyles(1).SizeType = SizeType.Percent
            TableLayoutPanel1.RowStyles(1).Height = 0
            Task.Run(Sub()
                         Thread.Sleep(150)
                         Invoke(Sub()
                                    B_Genera.Enabled = False
                                    Cursor = Cursors.WaitCursor
                                    CaricaFilesRaw(fileList)
                                    fg_input.AutoSizeCols()
                                    Cursor = Cursors.Default
                                    B_Genera.Enabled = True
                                End Sub)
                     End Sub)
        ElseIf tipologia = TipologieAccelerogrammi.Rexel Then
            Dim rexlFilename = fileList(0)
            ' Index 1 is ";", the separator CaricaRexel writes between time and acceleration.
            CB_Separatore.SelectedIndex = 1
            ' The Rexel and CAEsAR loaders fix the cell format and write data from the first grid
            ' row. Separator, first row and unit are therefore locked at their set values, and the
            ' unit stays at m/s², which gives factor 1.
            CB_Separatore.Enabled = False
            Num_PrimaRiga.Enabled = False
            CB_UnitMisura.Enabled = False
            Task.Run(Sub()
                         Dim Accelerogrammi As Accelerogramma()
                         Thread.Sleep(150)
                         ' Rexel data is read on the worker thread; only filling the grid is
                         ' marshalled to the UI thread.
                         Dim r = New RexelManager
                         Accelerogrammi = r.LeggiDati(fileList.ToArray)
                         Invoke(Sub()
                                    B_Genera.Enabled = False
                                    Cursor = Cursors.WaitCursor
                                    CaricaRexel(Accelerogrammi)
                                    fg_input.AutoSizeCols()
                                    Cursor = Cursors.Default
                                    B_Genera.Enabled = True
                                End Sub)
                     End Sub)
        ElseIf tipologia = TipologieAccelerogrammi.CAEsAR Then
            CB_Separatore.SelectedIndex = 1
            CB_Separatore.Enabled = False
            Num_PrimaRiga.Enabled = False
            CB_UnitMisura.Enabled = False

            Task.Run(Sub()
                         Thread.Sleep(150)
                         Invoke(Sub()
                                    B_Genera.Enabled = False
                                    Cursor = Cursors.WaitCursor
                                    CaricaCAEsAR(fileList)
                                    fg_input.AutoSizeCols()
                                    Cursor = Cursors.Default
                                    B_Genera.Enabled = True
                                End Sub)
                     End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Reads each CAEsAR file: a header line that must contain ACCEL, then one acceleration value
    ''' per line. After the fixed labels are removed, the header's second and third ';' fields give
    ''' the sample count and the time step, and sample n gets time n × step. For example, fields 3
    ''' and 0.5 give times 0, 0.5 and 1.0, and a file value of 250 is stored as 2.5. Any failure
    ''' shows the error, sets DialogResult to Abort and closes the form.
    ''' </summary>
    Private Sub CaricaCAEsAR(fileList As String())
        Try
            ReDim nRighe(fileList.Count - 1)
            For i = 0 To fileList.Count - 1
                Dim fileName = fileList(i)
                Dim reader As StreamReader = New StreamReader(fileName)
                Dim row = reader.ReadLine
                If Not row.Contains("ACCEL") Then
                    Throw New Exception("Il file non è un file di accelerogramma formattato CAEsAR")
                End If
                'leggo l'intestazione
                Dim IntSerie As Integer
                Dim sng As Single
                Dim AccelerationTimeInterval = 0
                'elimino diciture standard
                For Each st In {"ACCEL", "MSECS", "FISCALE", "NORMALIZZATO", "SUL PGA"}

                    row = row.Replace(st, "")
                Next
                Dim row_spl = row.Split(";"c)
                IntSerie = ValR(row_spl(1).Trim)
                sng = ValR(row_spl(2).Trim)
                nRighe(i) = IntSerie
                For nriga = 0 To IntSerie - 1
                    Dim sng2 = ValR(reader.ReadLine.Trim) / 100
                    Dim sng3 = nriga * sng
                    ' The grid grows to fit the longest file; the column is the file index plus
                    ' one because column 0 holds row numbers.
                    If fg_input.Rows.Count < IntSerie + 1 Then fg_input.Rows.Count = IntSerie + 1
                    If fg_input.Cols.Count < i + 2 Then fg_input.Cols.Count = i + 2
                    fg_input(nriga + 1, i + 1) = sng3.ToString & ";" & sng2.ToString

                Next
                fg_input(0, i + 1) = IO.Path.GetFileNameWithoutExtension(fileName)
            Next
            fg_input(0, 0) = ""
            ' The row-number column is labelled after all files are loaded, so every row of the
            ' longest column gets a number.
            For i = 1 To fg_input.Rows.Count - 1
                fg_input(i, 0) = i
            Next
        Catch ex As Exception
            MessageBox.Show(Lr(1467) + NewLine + NewLine + FormattaErrore(ex), Nothing, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = DialogResult.Abort
            Close()
        End Try
    End Sub
    ''' <summary>
    ''' Copies already-parsed Rexel records into the grid and formats each sample back as
    ''' "time;acceleration" text, so B_Genera parses it like any other source. An empty array adds
    ''' no data columns.
    ''' </summary>
    Private Sub CaricaRexel(elencoAccelerogrammi As Accelerogramma())
        Dim n = 1
        ReDim nRighe(elencoAccelerogrammi.Count - 1)
        For Each accItem In elencoAccelerogrammi
            nRighe(n - 1) = accItem.AccelerogramTime.Count
            If fg_input.Rows.Count < accItem.AccelerogramTime.Count + 1 Then fg_input.Rows.Count = accItem.AccelerogramTime.Count + 1
            If fg_input.Cols.Count < n + 1 Then fg_input.Cols.Count = n + 1
            fg_input(0, n) = accItem.Nome
            For i = 1 To accItem.AccelerogramTime.Count
                fg_input(i, n) = accItem.AccelerogramTime(i - 1).ToString & ";" & accItem.GroundAcceleration(i - 1).ToString
            Next
            n += 1
        Next
        fg_input(0, 0) = ""
        For i = 1 To fg_input.Rows.Count - 1
            fg_input(i, 0) = i
        Next
    End Sub
    ''' <summary>
    ''' Puts each line of each file, trimmed, into one grid column under the file name, without
    ''' parsing it. The separator and first-row settings chosen later decide how lines are split and
    ''' which leading lines are skipped. A read failure reports the error and closes the form with
    ''' Abort.
    ''' </summary>
    Private Sub CaricaFilesRaw(fileList As String())
        Try
            Dim _Data() As String
            Dim n = 1

            ReDim nRighe(fileList.Count - 1)
            For Each fileName In fileList
                _Data = IO.File.ReadAllLines(fileName)
                nRighe(n - 1) = _Data.Count
                If fg_input.Rows.Count < _Data.Count + 1 Then fg_input.Rows.Count = _Data.Count + 1
                If fg_input.Cols.Count < n + 1 Then fg_input.Cols.Count = n + 1
                fg_input(0, n) = IO.Path.GetFileNameWithoutExtension(fileName)
                For i = 1 To _Data.Count
                    fg_input(i, n) = _Data(i - 1).Trim
                Next
                n += 1
            Next
            fg_input(0, 0) = ""
            For i = 1 To fg_input.Rows.Count - 1
                fg_input(i, 0) = i
            Next
        Catch ex As Exception
            MessageBox.Show(Lr(1467) + NewLine + NewLine + FormattaErrore(ex), Nothing, MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = DialogResult.Abort
            Close()
        End Try
    End Sub
    ''' <summary>
    ''' OK and Cancel only set DialogResult. Accelerogrammi keeps whatever the last B_Genera run
    ''' produced.
    ''' </summary>
    Private Sub B_Ok_Click(sender As Object, e As EventArgs) Handles B_Ok.Click
        DialogResult = DialogResult.OK
    End Sub

    Private Sub B_Cancel_Click(sender As Object, e As EventArgs) Handles B_Cancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Parses every input column into an Accelerogramma on a background thread while this handler
    ''' pumps messages until the thread ends. It then either reports the stored error or lists the
    ''' results in fg_output.
    ''' </summary>
    Private Sub B_Genera_Click(sender As Object, e As EventArgs) Handles B_Genera.Click
        ProgressBar1.Style = ProgressBarStyle.Marquee
        ProgressBar1.MarqueeAnimationSpeed = 30
        Application.DoEvents()

        ' Num_PrimaRiga counts from 1 and data also starts at grid row 1. A value of 3 therefore
        ' starts parsing at row 3 and skips two lines.
        Dim PrimaRiga = CInt(Num_PrimaRiga.Value - 1)
        Dim Separatore = CB_Separatore.Text
        If Separatore = "spazio" Then Separatore = " "
        If Separatore = "tabulazione" Then Separatore = vbTab
        ' A negative time step becomes 0 and a non-positive scale becomes 1. The filter frequency
        ' takes its absolute value, and 0 means no filtering.
        Dim PassoTempo = CSng(ValR(TB_Passo.Text)) ' da chiedere all'utente se non specificato
        If PassoTempo < 0 Then PassoTempo = 0
        Dim fattoreDiScala = CSng(ValR(TB_Scala.Text))
        If fattoreDiScala <= 0 Then fattoreDiScala = 1
        Dim frequenzaFiltro = CSng(Math.Abs(ValR(TB_Filtro.Text)))
        Accelerogrammi.Clear()
        Dim fatt As Double
        ' With g selected (index 0), values are multiplied by 9.81, otherwise by 1, and then by
        ' the scale factor. For example, g with scale 2 gives 19.62, which turns 0.1 into 1.962.
        fatt = If(CB_UnitMisura.SelectedIndex = 1, 1, 9.81) 'm/s² o g
        fatt *= fattoreDiScala
        ' Only the worker sets this, and it is read only after the worker ends; Nothing means
        ' success.
        Dim _errore As Exception

        Dim th As New Thread(Sub()
                                 Try
                                     'aggiungo i dati
                                     Dim TimeList As New List(Of Single)
                                     Dim AccelerazioneList As New List(Of Single)
                                     For iColonna = 1 To fg_input.Cols.Count - 1
                                         'rimpio le due liste
                                         TimeList.Clear() : AccelerazioneList.Clear()
                                         ' Each column stops at its own line count from nRighe,
                                         ' not at the grid's row count.
                                         For i = 1 + PrimaRiga To nRighe(iColonna - 1)
                                             ' Runs of whitespace collapse to a single space
                                             ' before splitting, so several spaces between fields
                                             ' act as one separator when spazio is chosen. The
                                             ' first field is time and the second is acceleration.
                                             Dim lines = Split(Regex.Replace(fg_input(i, iColonna), "\s+", " "), Separatore)
                                             TimeList.Add(ValR(lines(0)))

                                             AccelerazioneList.Add(ValR(lines(1)) * fatt) 'g
                                         Next
                                         Dim Nome = fg_input(0, iColonna).ToString

                                         'dopo aver ricevuto approvazione dall'utente dei dati importati genero l'accelerogramma
                                         Dim _accelerogramma As New Accelerogramma(Nome, TimeList.ToArray, AccelerazioneList.ToArray, PassoTempo)
                                         Accelerogrammi.Add(_accelerogramma)
                                         If frequenzaFiltro > 0 Then
                                             _accelerogramma.Filtra(frequenzaFiltro)
                                         End If

                                     Next
                                 Catch ex As Exception
                                     ' A failure in any column discards the records already built.
                                     Accelerogrammi.Clear()
                                     _errore = ex
                                 End Try

                             End Sub)
        th.IsBackground = True
        ' The button is off while the worker runs, so a second press pumped below starts no other.
        B_Genera.Enabled = False
        th.Start()
        ' DoEvents keeps the form painting and the marquee moving while the worker runs.
        While (th.IsAlive)
            Application.DoEvents()
        End While
        B_Genera.Enabled = True
        If _errore IsNot Nothing Then
            ProgressBar1.Style = ProgressBarStyle.Continuous
            ProgressBar1.Value = 0
            MessageBox.Show(Lr(1467) + NewLine + NewLine + FormattaErrore(_errore), Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            fg_output.Cols.Count = 1
            fg_output.Rows.Count = 1
            fg_output(0, 0) = "Errore di importazione"
            fg_output.ExtendLastCol = True
            fg_output.Rows(0).Height = 40
        Else
            fg_output.BeginUpdate()
            fg_output.Rows.Count = 1
            fg_output.Rows.Count = fg_input.Rows.Count
            fg_output(0, 0) = ""
            fg_output.Cols.Count = 1 + 2 * Accelerogrammi.Count
            Dim Nmax As Single = 0
            For Each acc In Accelerogrammi
                If Nmax < acc.AccelerogramTime.Count Then Nmax = acc.AccelerogramTime.Count
            Next
            ' The row count follows the longest parsed record, plus two fixed header rows: names
            ' on row 0 and units on row 1.
            fg_output.Rows.Count = 2 + Nmax
            fg_output.Rows.Fixed = 2
            fg_output.AllowMerging = AllowMergingEnum.FixedOnly
            fg_output.AllowMergingFixed = AllowMergingEnum.Free
            ' Each name is written into both of its record's columns, so free merging on row 0
            ' joins them into one heading.
            DirectCast(fg_output.Rows(0), RowCol).AllowMerging = True
            For iCol = 0 To Accelerogrammi.Count - 1
                Dim acc = Accelerogrammi(iCol)
                fg_output(0, 1 + 2 * iCol) = acc.Nome
                fg_output(0, 1 + 2 * iCol + 1) = acc.Nome
                fg_output(1, 1 + 2 * iCol) = Lr(1468) & NewLine & "s" '"Time(s)"
                fg_output(1, 1 + 2 * iCol + 1) = Lr(1469) & NewLine & "g" '"Acceleration(g)"
                For i = 0 To acc.AccelerogramTime.Count - 1
                    fg_output(2 + i, 1 + 2 * iCol) = acc.AccelerogramTime(i)
                    fg_output(2 + i, 1 + 2 * iCol + 1) = acc.GroundAcceleration(i)
                Next
            Next
            fg_output.AutoSizeRow(0)
            fg_output.AutoSizeRow(1)
            ' Row numbers start at 1 on the first data row, below the two header rows.
            For i = 1 To fg_output.Rows.Count - 2
                fg_output(i + 1, 0) = i
            Next
            ' Column i gets the width pattern(i Mod 2), so odd time columns are 50 wide and even
            ' acceleration columns are 120 wide.
            Dim colWidthPattern = {120, 50}
            For i = 1 To fg_output.Cols.Count - 1
                fg_output.Cols(i).Width = colWidthPattern(i Mod colWidthPattern.Count)
            Next
            ProgressBar1.Style = ProgressBarStyle.Continuous
            ProgressBar1.Value = 100
        End If
        fg_output.EndUpdate()
    End Sub

    ''' <summary>
    ''' Clicking a cell sets the first data row to the clicked row, capped at the control's maximum.
    ''' A value outside the control's range throws, and the Catch ignores it.
    ''' </summary>
    Private Sub fg_input_Click(sender As Object, e As EventArgs) Handles fg_input.Click
        Try
            Num_PrimaRiga.Value = Math.Min(Num_PrimaRiga.Maximum, fg_input.Selection.r1)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The info buttons show localized help text for the step, scale and filter fields.
    ''' </summary>
    Private Sub B_InfoPasso_Click(sender As Object, e As EventArgs) Handles B_InfoPasso.Click
        MessageBox.Show(Lr(1580), GetProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub B_InfoScala_Click(sender As Object, e As EventArgs) Handles B_InfoScala.Click
        MessageBox.Show(Lr(1581), GetProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub B_InfoFiltro_Click(sender As Object, e As EventArgs) Handles B_InfoFiltro.Click
        MessageBox.Show(Lr(1582), GetProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
