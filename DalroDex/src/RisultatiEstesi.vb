' Saves and restores one analysis result set as a line-oriented text stream: the solver's
' RisultatiAnalisi, followed by a list of response-spectrum snapshots with their charts.
' SalvaRisultati writes each value on its own line in a fixed order. ApriRisultati reads the lines
' back in that same order into local variables, and only at the end builds a new RisultatiAnalisi
' and wraps it. Matrices go through paired SalvaMatriceGenerica/ApriMatriceGenerica overloads for
' Object and Double cells, and charts go through SalvaChart/ApriChart. The loader skips label
' lines without checking them, so only line order ties the two sides together, and any write
' added, moved or removed must be mirrored on the read side.
Imports System.IO
Imports DaltaBex.Solver

''' <summary>
''' Holds the core results together with the spectrum snapshots. The snapshots are written after
''' every core field and rebuilt separately on load.
''' </summary>
Public Class RisultatiEstesi

    Private Const prefix_INT As String = "[I]"
    Private Const prefix_SHORT As String = "[Sh]"
    Private Const prefix_SINGLE As String = "[Si]"
    Private Const prefix_DOUBLE As String = "[D]"
    Private Const prefix_STRING As String = "[St]"
    Private Const prefix_NOTHING As String = "[N]"
    Private Const prefix_UNKNOWN As String = "[?]"

    ''' <summary>
    ''' Starts as an empty list. After ApriRisultati it is Nothing when the stream's snapshot flag
    ''' line was not sf(18972).
    ''' </summary>
    Public Property snapshotsSpettriRSL As List(Of SnapshotSpettroRSL)

    Public Property RisultatiCore As DaltaBex.Solver.RisultatiAnalisi

    ''' <summary>
    ''' The ByRef parameter is only read, so the caller's reference is stored and never reassigned.
    ''' The empty list created here is replaced on load by the object initializer in ApriRisultati.
    ''' </summary>
    Sub New(ByRef risultatiCore As DaltaBex.Solver.RisultatiAnalisi)
        snapshotsSpettriRSL = New List(Of SnapshotSpettroRSL)
        Me.RisultatiCore = risultatiCore
    End Sub

    ''' <summary>
    ''' Writes seven header lines, then each core block behind a label line, then the snapshots. The
    ''' stream is neither flushed nor closed here, so the caller still owns it.
    ''' </summary>
    Friend Sub SalvaRisultati(versione As Integer, ByVal file As StreamWriter)
        With Me.RisultatiCore
            ' Each header value is written as an integer line. ApriRisultati reads them in this
            ' order and stores ElementType, Analysis and Stare as Short.
            file.WriteLine(CInt(.TipoAnalisi).ToString)
            file.WriteLine(CInt(.NrNoduri).ToString)
            file.WriteLine(CInt(.NoRegions).ToString)
            file.WriteLine(CInt(.NrElemente).ToString)
            file.WriteLine(CInt(.ElementType).ToString)
            file.WriteLine(CInt(.Analysis).ToString)
            file.WriteLine(CInt(.Stare).ToString)

            'gauss point stress 6 matrices
            file.WriteLine(sf(22464))
            ' ApriRisultati reads and drops every label line like this one, so the label text only
            ' helps a person reading the file. The matrix itself then begins with its own null
            ' flag line.
            SalvaMatriceGenerica(versione, file, .Frm_GaussSTresses_VSFlexGrid1)
            file.WriteLine(sf(22414))
            SalvaMatriceGenerica(versione, file, .Frm_GaussSTresses_VSFlexGrid2)
            file.WriteLine(sf(22440))
            SalvaMatriceGenerica(versione, file, .Frm_GaussSTresses_VSFlexGrid3)
            file.WriteLine(sf(21578))
            SalvaMatriceGenerica(versione, file, .Frm_GaussSTresses_VSFlexGrid4)
            file.WriteLine(sf(21524))
            SalvaMatriceGenerica(versione, file, .Frm_GaussSTresses_VSFlexGrid5)
            file.WriteLine(sf(21710))
            SalvaMatriceGenerica(versione, file, .Frm_GaussSTresses_VSFlexGrid6)

            'strains 2 matrices
            file.WriteLine(sf(21634))
            SalvaMatriceGenerica(versione, file, .Frm_Strains_VSFlexGrid1)
            file.WriteLine(sf(21670))
            SalvaMatriceGenerica(versione, file, .Frm_Strains_VSFlexGrid2)

            'spostamenti
            file.WriteLine(sf(21850))
            ' The loader declares this grid as Double(,), which selects the Double overload of
            ' ApriMatriceGenerica with its own null marker and cell layout. Whatever is written
            ' here has to match that layout.
            SalvaMatriceGenerica(versione, file, .Frm_Displacements_VSFlexGrid1)
            file.WriteLine(sf(21860))
            SalvaMatriceGenerica(versione, file, .Frm_Displacements_VSFlexGrid2)
            file.WriteLine(sf(21766))
            SalvaMatriceGenerica(versione, file, .Frm_Displacements_VSFlexGrid3)
            file.WriteLine(sf(21792))
            SalvaMatriceGenerica(versione, file, .Frm_Displacements_VSFlexGrid4)
            file.WriteLine(sf(21954))
            SalvaMatriceGenerica(versione, file, .Frm_Displacements_VSFlexGrid5)
            file.WriteLine(sf(21996))
            SalvaMatriceGenerica(versione, file, .Frm_Displacements_VSFlexGrid6)
            file.WriteLine(sf(21902))
            SalvaMatriceGenerica(versione, file, .Frm_GroundWaterTable_VSFlexGrid2)


            ' NMODES sits between two blocks with no label line before it, so the loader reads it
            ' directly with ValR.
            file.WriteLine(CInt(.NMODES).ToString)

            file.WriteLine(sf(19029))
            SalvaMatriceGenerica(versione, file, .Frm_NonlinearRepot_VSFlexGrid1)


            file.WriteLine(sf(19062))

            ' The loader reads the count and the grids only when this flag line is sf(18972),
            ' and they are written only in that case.
            file.WriteLine(If(.frm_TimeHistoryNodes_Grids_ind0 IsNot Nothing, sf(18972), sf(18962)))

            ' When the list is Nothing, only the flag line above is written, and the loader leaves
            ' its list Nothing as well.
            If .frm_TimeHistoryNodes_Grids_ind0 IsNot Nothing Then

                ' The count line comes first, so the loader knows how many label/matrix pairs
                ' follow.
                file.WriteLine(.frm_TimeHistoryNodes_Grids_ind0.Count)

                For i As Integer = 0 To .frm_TimeHistoryNodes_Grids_ind0.Count - 1
                    ' Each grid's label carries its 0-based index. The loader discards it, so the
                    ' numbering is not checked on reading.
                    file.WriteLine(sf(18974) & i.ToString & sf(18948))
                    SalvaMatriceGenerica(versione, file, .frm_TimeHistoryNodes_Grids_ind0(i))
                Next

            End If

            ' Written whether or not the time-history block was present, again with no label line.
            file.WriteLine(.Number_OF_EARTHQUAKES)

            file.WriteLine(sf(18950))
            ' Also read back as Double(,) on load, so it goes through the Double overload there.
            SalvaMatriceGenerica(versione, file, .Frm_SeismicForces_VSFlexGrid1)


            file.WriteLine(sf(19090))
            SalvaMatriceGenerica(versione, file, .Frm_ModalShapes_VSFlexGrid1)

            file.WriteLine(sf(19656))

            ' The bolt section is the flag, the count, and then 16 or 17 lines per segment: 14
            ' values, a Behaviour flag, Behaviour itself only when it is not Nothing, and the
            ' Yielded flag. For example, two segments that both have Behaviour take 1 + 1 + 2 × 17
            ' = 36 lines.
            file.WriteLine(If(.G_BoltSegments IsNot Nothing, sf(18972), sf(18962)))
            If .G_BoltSegments IsNot Nothing Then
                file.WriteLine(.G_BoltSegments.Count)
                For n As Integer = 0 To .G_BoltSegments.Count - 1
                    With .G_BoltSegments(n)
                        file.WriteLine(.PlaneElem)
                        file.WriteLine(.lung)
                        file.WriteLine(.Beta)
                        file.WriteLine(.YoungModulus)
                        file.WriteLine(.area)
                        file.WriteLine(.ShearArea)
                        file.WriteLine(.ShearModulus)
                        file.WriteLine(.InertialMoment)
                        file.WriteLine(.X1)
                        file.WriteLine(.Y1)
                        file.WriteLine(.x2)
                        file.WriteLine(.y2)
                        ' Stage and MaterialType are stored as their integer values, and the
                        ' loader turns them back with CInt.
                        file.WriteLine(CInt(.Stage))
                        file.WriteLine(CInt(.MaterialType))
                        file.WriteLine(If(.Behaviour IsNot Nothing, sf(18972), sf(18962)))

                        If .Behaviour IsNot Nothing Then
                            file.WriteLine(.Behaviour)
                        End If
                        ' Yielded is stored as a flag line. On load it becomes True only when the
                        ' line equals sf(18972).
                        file.WriteLine(If(.Yielded = TRUe, sf(18972), sf(18962)))
                    End With
                Next
            End If

            file.WriteLine(sf(17754))

            ' The jagged CSR data is written as the row count, then for each row its length
            ' followed by one value per line. For example, rows {1.5, 2} and {} give the lines:
            ' flag, 2, 2, 1.5, 2, 0.
            file.WriteLine(If(.StageElementCSR IsNot Nothing, sf(18972), sf(18962)))
            If .StageElementCSR IsNot Nothing Then
                file.WriteLine(.StageElementCSR.Count)
                For Each el As Double() In .StageElementCSR
                    file.WriteLine(el.Count)
                    For y As Integer = 0 To el.Count - 1
                        file.WriteLine(el(y))
                    Next
                Next
            End If
        End With

        'snapshotSpettriRSL
        file.WriteLine(sf(31309))
        file.WriteLine(If(snapshotsSpettriRSL IsNot Nothing, sf(18972), sf(18962)))
        If snapshotsSpettriRSL IsNot Nothing Then
            file.WriteLine(snapshotsSpettriRSL.Count.ToString)
            ' This loop runs 1-based, unlike the time-history loop, but the index only appears in
            ' a label that the loader discards.
            For i As Integer = 1 To snapshotsSpettriRSL.Count
                file.WriteLine(sf(31330) & i.ToString & sf(18948))
                With snapshotsSpettriRSL(i - 1)
                    file.WriteLine(.Nome)
                    ' The numeric snapshot values are written with ToString and parsed back one by
                    ' one through ValR, in this order, as constructor arguments.
                    file.WriteLine(.Smorzamento.ToString)
                    file.WriteLine(.nrPunti.ToString)
                    file.WriteLine(.PeriodoMax.ToString)
                    file.WriteLine(.PassoIntegrazione.ToString)
                    file.WriteLine(.F0spectrum.ToString)
                    file.WriteLine(.SoilFactor.ToString)
                    file.WriteLine(.TBSpectrum.ToString)
                    file.WriteLine(.TCSpectrum.ToString)
                    file.WriteLine(.TDSpectrum.ToString)
                    file.WriteLine(.ViscousDampingFactor.ToString)
                    file.WriteLine(.DesignAG.ToString)
                    ' The four check states are written as flag lines and reloaded by comparing
                    ' each line with sf(18972).
                    file.WriteLine(If(.chkDrawStandard, sf(18972), sf(18962)))
                    file.WriteLine(If(.chkDrawOutput, sf(18972), sf(18962)))
                    file.WriteLine(If(.chkDrawCode, sf(18972), sf(18962)))
                    file.WriteLine(If(.chkLogScale, sf(18972), sf(18962)))

                    ' The enum values are stored as integers and passed back as CInt arguments to
                    ' the SnapshotSpettroRSL constructor.
                    file.WriteLine(CInt(.Standard).ToString)
                    file.WriteLine(CInt(.Direzione).ToString)
                    ' The three charts always follow in this order, and the loader calls ApriChart
                    ' three times in the same argument positions.
                    SalvaChart(versione, file, .ChartAccelerazione)
                    SalvaChart(versione, file, .ChartVelocit)
                    SalvaChart(versione, file, .ChartSpostamento)

                    ' The eleven normalized values close each snapshot. The loader reads them only
                    ' when versione > 4, and otherwise passes 0 for each of them.
                    file.WriteLine(.fa_normalizzato)
                    file.WriteLine(.fv_normalizzato)

                    file.WriteLine(.tb_normalizzato)
                    file.WriteLine(.tc_normalizzato)
                    file.WriteLine(.td_normalizzato)

                    file.WriteLine(.sa_o_normalizzato)
                    file.WriteLine(.sa_tb_normalizzato)
                    file.WriteLine(.ag_normalizzato)
                    file.WriteLine(.amax_normalizzato)
                    file.WriteLine(.f0_normalizzato)

                    file.WriteLine(.s_normalizzato)
                End With
            Next
        End If

    End Sub

    Private Sub SalvaMatriceGenerica(versione As Integer, ByVal file As StreamWriter, ByVal m(,) As Object)
        ' An absent matrix is a single flag line, the null marker the loader tests. Otherwise the file
        ' holds rows, then columns, then the cells row by row, one line each.
        file.WriteLine(If(m IsNot Nothing, sf(31891), sf(31992)))       'e' null.
        If m IsNot Nothing Then
            ' An empty matrix, such as one of size 0 × 4, writes just these two size lines and no
            ' cell lines.
            file.WriteLine(m.GetLength(0))          'righe
            file.WriteLine(m.GetLength(1))          'colonne
            Dim prefix As String
            For row As Integer = 0 To m.GetLength(0) - 1
                For col As Integer = 0 To m.GetLength(1) - 1
                    ' GetPrefix tags each cell with the runtime type of its boxed value.
                    ' ApriMatriceGenerica uses that tag to rebuild the cell as the same .NET type.
                    prefix = GetPrefix(m(row, col))
                    ' A cell whose tag is sf(31901) is written as the tag alone, with no value
                    ' part after it.
                    If prefix = sf(31901) Then file.WriteLine(prefix) : Continue For
                    file.Write(prefix & sf(31897))
                    file.WriteLine(m(row, col))
                Next
            Next
       End If
    End Sub

    ''' <summary>
    ''' Double cells need no per-cell type tag, so every cell line carries the same fixed tag. This
    ''' overload also has its own null marker, sf(31885), which its loader tests.
    ''' </summary>
    Private Sub SalvaMatriceGenerica(versione As Integer, ByVal file As StreamWriter, ByVal m(,) As Double)
        file.WriteLine(If(m IsNot Nothing, sf(31882), sf(31885)))       'e' null.
        If m IsNot Nothing Then
            file.WriteLine(m.GetLength(0))
            file.WriteLine(m.GetLength(1))
            For row As Integer = 0 To m.GetLength(0) - 1
                For col As Integer = 0 To m.GetLength(1) - 1
                    ' Each cell line is the constant tag, the separator and the value.
                    ' ApriMatriceGenerica splits on sf(26720) and rejects any line whose first
                    ' part is not sf(26722).
                    file.Write(sf(26722) & sf(26720))
                    file.WriteLine(m(row, col))
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Nothing is handled before the Select, so it never reaches a TypeOf test. Select Case True
    ''' returns on the first test that matches, and TypeOf on a boxed value only matches its exact
    ''' value type. A boxed 5S therefore falls through Integer to the Short branch, and a Long or a
    ''' Date lands in Case Else.
    ''' </summary>
    Public Function GetPrefix(obj As Object) As String
        If obj Is Nothing Then Return sf(31929)
        Select Case True
            Case TypeOf obj Is Integer
                Return sf(31909)
            Case TypeOf obj Is Short
                Return sf(31905)
            Case TypeOf obj Is Single
                Return sf(31916)
            Case TypeOf obj Is Double
                Return sf(30294)
            Case TypeOf obj Is String
                Return sf(30330)
            Case Else
                Return sf(30305)
        End Select
    End Function

    ''' <summary>
    ''' Only the first chart area is saved, so the chart must have at least one area. Each axis
    ''' takes 7 lines, then come the series count, 6 lines per series and one line per point.
    ''' </summary>
    Private Sub SalvaChart(versione As Integer, ByVal file As StreamWriter, ByVal c As Windows.Forms.DataVisualization.Charting.Chart)
        file.WriteLine(c.Width.ToString)
        file.WriteLine(c.Height.ToString)
        file.WriteLine(c.ChartAreas.Item(0).AxisX.Title)
        file.WriteLine(c.ChartAreas.Item(0).AxisX.MajorGrid.Interval.ToString)
        file.WriteLine(c.ChartAreas.Item(0).AxisX.Interval.ToString)
        file.WriteLine(CInt(c.ChartAreas.Item(0).AxisX.MajorGrid.LineDashStyle).ToString)
        ' ToOle turns the color into an Integer, and ApriChart restores it with FromOle.
        file.WriteLine(ColorTranslator.ToOle(c.ChartAreas.Item(0).AxisX.MajorGrid.LineColor))
        file.WriteLine(c.ChartAreas.Item(0).AxisX.LabelStyle.Format)
        ' The logarithmic setting is stored as 1 or 0, and ApriChart treats only a value of 1 as
        ' True.
        file.WriteLine(If(c.ChartAreas.Item(0).AxisX.IsLogarithmic = True, 1, 0))

        file.WriteLine(c.ChartAreas.Item(0).AxisY.Title)
        file.WriteLine(c.ChartAreas.Item(0).AxisY.MajorGrid.Interval.ToString)
        file.WriteLine(c.ChartAreas.Item(0).AxisY.Interval.ToString)
        file.WriteLine(CInt(c.ChartAreas.Item(0).AxisY.MajorGrid.LineDashStyle))
        file.WriteLine(ColorTranslator.ToOle(c.ChartAreas.Item(0).AxisY.MajorGrid.LineColor))
        file.WriteLine(c.ChartAreas.Item(0).AxisY.LabelStyle.Format)
        file.WriteLine(If(c.ChartAreas.Item(0).AxisY.IsLogarithmic = True, 1, 0))

        file.WriteLine(c.Series.Count)
        For Each s As Windows.Forms.DataVisualization.Charting.Series In c.Series
            file.WriteLine(s.BorderWidth)
            file.WriteLine(ColorTranslator.ToOle(s.Color))
            file.WriteLine(CInt(s.BorderDashStyle).ToString)
            file.WriteLine(CInt(s.ChartType).ToString)
            file.WriteLine(s.Name)
            file.WriteLine(s.Points.Count)
            For Each p As Windows.Forms.DataVisualization.Charting.DataPoint In s.Points
                ' Only X and YValues(0) are stored, so every point reloads with a single Y value.
                file.WriteLine(p.XValue.ToString & sf(30317) & p.YValues(0).ToString)
            Next
        Next
    End Sub


    ''' <summary>
    ''' Reads the stream in exactly the order SalvaRisultati writes it, discarding the label lines.
    ''' Any parse or conversion failure throws and aborts the whole load.
    ''' </summary>
    Friend Shared Function ApriRisultati(versione As Integer, fileReader As StreamReader) As RisultatiEstesi

        ' The integer is assigned to the TipiAnalisi enum, and the next values are converted the
        ' same way to Integer or Short.
        Dim tipoanalisi As TipiAnalisi = CInt(ValR(fileReader.ReadLine()))
        Dim nrNoduri As Integer = CInt(ValR(fileReader.ReadLine()))
        Dim NoRegions As Integer = CInt(ValR(fileReader.ReadLine()))
        Dim nrElemente As Integer = CInt(ValR(fileReader.ReadLine()))
        Dim ElementType As Short = CInt(ValR(fileReader.ReadLine()))
        Dim Analysis As Short = CInt(ValR(fileReader.ReadLine()))
        Dim stare As Short = CInt(ValR(fileReader.ReadLine()))

        ' This drops the label line that sits before each matrix.
        fileReader.ReadLine()
        Dim Frm_GaussSTresses_VSFlexGrid1(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_GaussSTresses_VSFlexGrid1)
        fileReader.ReadLine()
        Dim Frm_GaussSTresses_VSFlexGrid2(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_GaussSTresses_VSFlexGrid2)
        fileReader.ReadLine()
        Dim Frm_GaussSTresses_VSFlexGrid3(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_GaussSTresses_VSFlexGrid3)
        fileReader.ReadLine()
        Dim Frm_GaussSTresses_VSFlexGrid4(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_GaussSTresses_VSFlexGrid4)
        fileReader.ReadLine()
        Dim Frm_GaussSTresses_VSFlexGrid5(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_GaussSTresses_VSFlexGrid5)
        fileReader.ReadLine()
        Dim Frm_GaussSTresses_VSFlexGrid6(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_GaussSTresses_VSFlexGrid6)

        fileReader.ReadLine()
        Dim Frm_Strains_VSFlexGrid1(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_Strains_VSFlexGrid1)
        fileReader.ReadLine()
        Dim Frm_Strains_VSFlexGrid2(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_Strains_VSFlexGrid2)


        fileReader.ReadLine()
        ' Declared Double(,), so this call uses the Double overload and expects that cell layout.
        Dim Frm_Displacements_VSFlexGrid1(,) As Double : ApriMatriceGenerica(versione, fileReader, Frm_Displacements_VSFlexGrid1)
        fileReader.ReadLine()
        Dim Frm_Displacements_VSFlexGrid2(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_Displacements_VSFlexGrid2)
        fileReader.ReadLine()
        Dim Frm_Displacements_VSFlexGrid3(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_Displacements_VSFlexGrid3)
        fileReader.ReadLine()
        Dim Frm_Displacements_VSFlexGrid4(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_Displacements_VSFlexGrid4)
        fileReader.ReadLine()
        Dim Frm_Displacements_VSFlexGrid5(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_Displacements_VSFlexGrid5)
        fileReader.ReadLine()
        Dim Frm_Displacements_VSFlexGrid6(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_Displacements_VSFlexGrid6)
        fileReader.ReadLine()
        Dim Frm_GroundWaterTable_VSFlexGrid2(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_GroundWaterTable_VSFlexGrid2)

        Dim NMODES As Short = CInt(ValR(fileReader.ReadLine()))


        fileReader.ReadLine()
        Dim Frm_NonlinearRepot_VSFlexGrid1(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_NonlinearRepot_VSFlexGrid1)


        fileReader.ReadLine()
        Dim Frm_TimeHistoryNodes_Grids_ind0 As List(Of Double(,)) = Nothing
        ' A flag other than sf(18972) leaves the list Nothing, which matches a save with no
        ' time-history grids.
        If fileReader.ReadLine() = sf(18972) Then
            Frm_TimeHistoryNodes_Grids_ind0 = New List(Of Double(,))
            ' VB evaluates the For upper bound only once, so the count line is read a single time
            ' before the loop starts. A count of 0 gives no iterations and leaves an empty,
            ' non-Nothing list.
            For i As Integer = 0 To CInt(ValR(fileReader.ReadLine())) - 1
                ' This drops the grid's indexed label line.
                fileReader.ReadLine()
                Dim m As Double(,) : ApriMatriceGenerica(versione, fileReader, m)
                Frm_TimeHistoryNodes_Grids_ind0.Add(m)
            Next
        End If

        Dim Number_OF_EARTHQUAKES As Short = CInt(ValR(fileReader.ReadLine()))

        fileReader.ReadLine()
        Dim Frm_SeismicForces_VSFlexGrid1(,) As Double : ApriMatriceGenerica(versione, fileReader, Frm_SeismicForces_VSFlexGrid1)

        fileReader.ReadLine()
        Dim Frm_ModalShapes_VSFlexGrid1(,) As Object : ApriMatriceGenerica(versione, fileReader, Frm_ModalShapes_VSFlexGrid1)


        fileReader.ReadLine()
        Dim G_BoltSegments() As DaltaBex.Strutture.BoltSegments = Nothing
        If fileReader.ReadLine() = sf(18972) Then
            Dim n As Integer = CInt(ValR(fileReader.ReadLine()))      'Count
            ' ReDim to n - 1 gives n elements, so n = 3 yields indices 0 to 2. With n = 0,
            ' ReDim(-1) makes an empty array.
            ReDim G_BoltSegments(n - 1)
            For i = 0 To n - 1
                With G_BoltSegments(i)
                    .PlaneElem = CInt(ValR(fileReader.ReadLine()))
                    .lung = ValR(fileReader.ReadLine())
                    .Beta = ValR(fileReader.ReadLine())
                    .YoungModulus = ValR(fileReader.ReadLine())
                    .area = ValR(fileReader.ReadLine())
                    .ShearArea = ValR(fileReader.ReadLine())
                    .ShearModulus = ValR(fileReader.ReadLine())
                    .InertialMoment = ValR(fileReader.ReadLine())
                    .X1 = ValR(fileReader.ReadLine())
                    .Y1 = ValR(fileReader.ReadLine())
                    .x2 = ValR(fileReader.ReadLine())
                    .y2 = ValR(fileReader.ReadLine())
                    .Stage = CInt(ValR(fileReader.ReadLine()))
                    .MaterialType = CInt(ValR(fileReader.ReadLine()))
                    ' Behaviour is read only when its flag is set. Otherwise it keeps the segment's
                    ' default.
                    If fileReader.ReadLine() = sf(18972) Then
                        .Behaviour = fileReader.ReadLine()
                    End If
                    ' Yielded is always read, whether or not Behaviour was present, so the line
                    ' count per segment stays aligned.
                    .Yielded = (fileReader.ReadLine() = sf(18972))
                End With
            Next
        End If

        ' The list starts empty rather than Nothing. The result therefore always has a list, even
        ' when versione < 6 or the flag is off.
        Dim StageElementCSR As New List(Of Double())
        ' Streams with versione below 6 have no CSR section at all, so neither its label nor its
        ' flag is read.
        If versione >= 6 Then
            fileReader.ReadLine()
            If fileReader.ReadLine() = sf(18972) Then
                ' The count line is read once. A count of 3 makes the loop run from 0 to 2.
                For i0 As Integer = 0 To CInt(ValR(fileReader.ReadLine()) - 1)
                    Dim n As Double = ValR(fileReader.ReadLine())
                    ' The row length is parsed as a Double. A length of 3 declares el(2), which
                    ' gives three elements.
                    Dim el(CInt(n - 1)) As Double
                    For y As Integer = 0 To CInt(n - 1)
                        el(y) = ValR(fileReader.ReadLine())
                    Next
                    StageElementCSR.Add(el)
                Next
            End If
        End If

        'snapshot Spettri RSL
        fileReader.ReadLine()
        Dim snapshotsSpettriRSL As List(Of SnapshotSpettroRSL) = Nothing
        ' A flag other than sf(18972) leaves the list Nothing, and that Nothing then replaces the
        ' constructor's empty list.
        If fileReader.ReadLine() = sf(18972) Then
            snapshotsSpettriRSL = New List(Of SnapshotSpettroRSL)
            Dim n As Integer = CInt(ValR(fileReader.ReadLine()))
            For i As Integer = 1 To n
                fileReader.ReadLine()
                ' VB evaluates arguments left to right, so these ReadLine and ApriChart calls
                ' consume lines in the same order SalvaRisultati wrote them. The call must not be
                ' reordered or split in a way that changes that order.
                Dim s As New SnapshotSpettroRSL(fileReader.ReadLine(), ValR(fileReader.ReadLine()), CInt(ValR(fileReader.ReadLine())), ValR(fileReader.ReadLine()), CShort(ValR(fileReader.ReadLine())), CSng(ValR(fileReader.ReadLine())), CSng(ValR(fileReader.ReadLine())), CSng(ValR(fileReader.ReadLine())), CSng(ValR(fileReader.ReadLine())), CSng(ValR(fileReader.ReadLine())), CSng(ValR(fileReader.ReadLine())), CSng(ValR(fileReader.ReadLine())),
                                                fileReader.ReadLine() = sf(18972), fileReader.ReadLine() = sf(18972), fileReader.ReadLine() = sf(18972), fileReader.ReadLine() = sf(18972), CInt(ValR(fileReader.ReadLine())), CInt(ValR(fileReader.ReadLine())),
                                                ApriChart(versione, fileReader), ApriChart(versione, fileReader), ApriChart(versione, fileReader),
                                                CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), 'fa, fv, tb
                                                 CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), 'tc, td, sa/o
                                                 CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), 'sa/tb, ag, amax
                                                 CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0)), CSng(If(versione > 4, ValR(fileReader.ReadLine()), 0))) 'f0, s
                snapshotsSpettriRSL.Add(s)
             Next
        End If


        ' The core object is built only after every section has been read, so a failure partway
        ' through produces no partial result.
        Dim r As New DaltaBex.Solver.RisultatiAnalisi(tipoanalisi, nrNoduri, NoRegions, nrElemente, ElementType,
                                                      Analysis, stare, Frm_GaussSTresses_VSFlexGrid1, Frm_GaussSTresses_VSFlexGrid2,
                                                      Frm_GaussSTresses_VSFlexGrid3, Frm_GaussSTresses_VSFlexGrid4, Frm_GaussSTresses_VSFlexGrid5, Frm_GaussSTresses_VSFlexGrid6, Frm_Strains_VSFlexGrid1, Frm_Strains_VSFlexGrid2,
                                                      Frm_Displacements_VSFlexGrid1, Frm_Displacements_VSFlexGrid2, Frm_Displacements_VSFlexGrid3, Frm_Displacements_VSFlexGrid4,
                                                      Frm_Displacements_VSFlexGrid5, Frm_Displacements_VSFlexGrid6, Frm_GroundWaterTable_VSFlexGrid2, NMODES,
                                                      Frm_NonlinearRepot_VSFlexGrid1, Frm_TimeHistoryNodes_Grids_ind0, Number_OF_EARTHQUAKES, Frm_SeismicForces_VSFlexGrid1,
                                                      Frm_ModalShapes_VSFlexGrid1, G_BoltSegments, StageElementCSR)
        ' The object initializer runs after the constructor and overwrites its empty list with the
        ' loaded list, which may be Nothing.
        Return New RisultatiEstesi(r) With {.snapshotsSpettriRSL = snapshotsSpettriRSL}

    End Function

    ''' <summary>
    ''' Builds a new chart with one area and one legend, then assigns properties in the order
    ''' SalvaChart wrote them. The legend is not part of the stream, so it always starts with
    ''' defaults.
    ''' </summary>
    Private Shared Function ApriChart(versione As Integer, fileReader As StreamReader) As Windows.Forms.DataVisualization.Charting.Chart
        Dim myChart As New Windows.Forms.DataVisualization.Charting.Chart
        Dim cArea As New Windows.Forms.DataVisualization.Charting.ChartArea
        Dim cSeries As Windows.Forms.DataVisualization.Charting.Series
        Dim cLegend As New Windows.Forms.DataVisualization.Charting.Legend


        myChart.ChartAreas.Add(cArea)
        myChart.Legends.Add(cLegend)
        ' The parsed size values go straight into the chart's Width and Height properties.
        myChart.Width = ValR(fileReader.ReadLine())
        myChart.Height = ValR(fileReader.ReadLine())
        myChart.ChartAreas.Item(0).AxisX.Title = fileReader.ReadLine()
        myChart.ChartAreas.Item(0).AxisX.MajorGrid.Interval = ValR(fileReader.ReadLine())
        myChart.ChartAreas.Item(0).AxisX.Interval = ValR(fileReader.ReadLine())
        myChart.ChartAreas.Item(0).AxisX.MajorGrid.LineDashStyle = CInt(ValR(fileReader.ReadLine()))
        myChart.ChartAreas.Item(0).AxisX.MajorGrid.LineColor = ColorTranslator.FromOle(CInt(ValR(fileReader.ReadLine())))
        myChart.ChartAreas.Item(0).AxisX.LabelStyle.Format = fileReader.ReadLine()
        ' The axis is logarithmic only when the parsed value equals 1. Any other value turns it
        ' off.
        myChart.ChartAreas.Item(0).AxisX.IsLogarithmic = (ValR(fileReader.ReadLine()) = 1)

        myChart.ChartAreas.Item(0).AxisY.Title = fileReader.ReadLine()
        myChart.ChartAreas.Item(0).AxisY.MajorGrid.Interval = ValR(fileReader.ReadLine())
        myChart.ChartAreas.Item(0).AxisY.Interval = ValR(fileReader.ReadLine())
        myChart.ChartAreas.Item(0).AxisY.MajorGrid.LineDashStyle = CInt(ValR(fileReader.ReadLine()))
        myChart.ChartAreas.Item(0).AxisY.MajorGrid.LineColor = ColorTranslator.FromOle(CInt(ValR(fileReader.ReadLine())))
        myChart.ChartAreas.Item(0).AxisY.LabelStyle.Format = fileReader.ReadLine()
        myChart.ChartAreas.Item(0).AxisY.IsLogarithmic = (ValR(fileReader.ReadLine()) = 1)

            ' The series count line is read once as the loop bound. Each series then reads its
            ' five settings and its own point count, in turn.
            For c As Integer = 0 To CInt(ValR(fileReader.ReadLine())) - 1
            Dim punti As String()
            cSeries = New Windows.Forms.DataVisualization.Charting.Series()
            cSeries.BorderWidth = CInt(ValR(fileReader.ReadLine()))
            cSeries.Color = ColorTranslator.FromOle(CInt(ValR(fileReader.ReadLine())))
            cSeries.BorderDashStyle = CInt(ValR(fileReader.ReadLine()))
            cSeries.ChartType = CInt(ValR(fileReader.ReadLine()))
            cSeries.Name = fileReader.ReadLine()
            For p As Integer = 0 To CInt(ValR(fileReader.ReadLine())) - 1
                ' Each point line is split into its X and Y parts, and both are parsed with ValR.
                punti = fileReader.ReadLine.Split(sf(30223))
                cSeries.Points().AddXY(ValR(punti(0)), ValR(punti(1)))
            Next
            myChart.Series().Add(cSeries)
        Next
        Return myChart
    End Function

    ''' <summary>
    ''' Cells are read row by row to match the write order. For example, nr = 2 and nc = 3 consume
    ''' six cell lines after the three header lines.
    ''' </summary>
    Private Shared Sub ApriMatriceGenerica(ByVal versione As Integer, fileReader As StreamReader, ByRef m(,) As Object)
        ' The null marker means the matrix was saved as Nothing.
        If fileReader.ReadLine() = sf(31992) Then m = Nothing : Exit Sub
        Dim nr = CInt(ValR(fileReader.ReadLine()))     'righe
        Dim nc = CInt(ValR(fileReader.ReadLine()))     'colonne
        ReDim m(nr - 1, nc - 1)
        Dim s, pr As String
        Dim ss() As String
        For row As Integer = 0 To nr - 1
            For col As Integer = 0 To nc - 1
                s = fileReader.ReadLine()
                ' A cell line that is only the marker is restored as Nothing, without any split.
                If s = sf(27576) Then m(row, col) = Nothing : Continue For
                ss = s.Split(sf(27562))
                ' The tag is first mapped to one of five codes. An unrecognized tag throws, which
                ' stops the whole load.
                Select Case ss(0)
                    Case sf(26708) : pr = "pr1"
                    Case sf(26704) : pr = "pr2"
                    Case sf(26719) : pr = "pr3"
                    Case sf(26714) : pr = "pr4"
                    Case sf(26694) : pr = "pr5"
                    Case Else : Throw New Exception(sf(26701))
                End Select
                ' The value part is converted to the type named by the tag, so Integer, Short,
                ' Single, Double and String cells come back as those boxed types.
                Select Case pr
                    Case "pr1" : m(row, col) = CInt(ValR(ss(1)))
                    Case "pr2" : m(row, col) = CShort(ValR(ss(1)))
                    Case "pr3" : m(row, col) = CSng(ValR(ss(1)))
                    Case "pr4" : m(row, col) = CDbl(ValR(ss(1)))
                    Case "pr5" : m(row, col) = CStr(ss(1))
                End Select
            Next
        Next
    End Sub

    ''' <summary>
    ''' Takes the same shape as the Object loader, but with its own null marker and a single fixed
    ''' cell tag.
    ''' </summary>
    Private Shared Sub ApriMatriceGenerica(versione As Integer, fileReader As StreamReader, ByRef m(,) As Double)
        If fileReader.ReadLine() = sf(31885) Then m = Nothing : Exit Sub
        Dim nr = CInt(ValR(fileReader.ReadLine()))     'righe
        Dim nc = CInt(ValR(fileReader.ReadLine()))     'colonne
        ReDim m(nr - 1, nc - 1)
        Dim ss() As String
        For row As Integer = 0 To nr - 1
            For col As Integer = 0 To nc - 1
                ss = fileReader.ReadLine().Split(sf(26720))
                ' Every cell line must begin with the fixed tag. Otherwise the load throws.
                If ss(0) <> sf(26722) Then Throw New Exception(sf(26734))
                m(row, col) = ValR(ss(1))
            Next
        Next
    End Sub

End Class
