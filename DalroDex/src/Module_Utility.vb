' Shared UI helpers: the product name by SoftwareMode, translation calls passed to
' ClassTranslate's shared translator, C1FlexGrid styling and column sizing, error text,
' notifications, language switching, light random colours and paths under the startup folder. The
' module keeps no state; language state lives in the object ClassTranslate.Translate() returns.
' SetFGridProperties sets Cols.Fixed to 0 and the row height, and SetFGridColWidth then shares the
' grid's width among the columns that already exist.
Imports C1.Win.FlexGrid
Imports Geostru.Translation

<System.Runtime.Versioning.SupportedOSPlatform("windows")>
Module Module_Utility

    Public Function GetProductName() As String
        ' Any SoftwareMode other than 0 gets the second name.
        If SoftwareMode = 0 Then Return "DALRODEX - GeoStru Advanced Soil structure interaction analysis"
        Return "G-FAS ASD-conform"
    End Function

    Public Sub TranslateForm(f As System.Windows.Forms.Form)
        ClassTranslate.Translate().translateForm(f)
    End Sub
    ''' <summary>
    ''' Id and s are passed by reference straight through to the shared translator.
    ''' </summary>
    Public Function Lr(ByRef Id As Object, Optional ByRef s As String = "") As String
        Return ClassTranslate.Translate().Lr(Id, s)
    End Function


    ''' <summary>
    ''' autoLastW feeds ExtendLastCol, so the last column can fill leftover width; row 0 is aligned
    ''' as a header.
    ''' </summary>
    Public Sub SetFGridProperties(fg As C1.Win.FlexGrid.C1FlexGrid, Optional autoLastW As Boolean = False)
        With fg
            .AllowDragging = AllowDraggingEnum.None
            .AllowSorting = AllowSortingEnum.None
            If .BorderStyle <> Util.BaseControls.BorderStyleEnum.Light3D Then
                .BorderStyle = Util.BaseControls.BorderStyleEnum.Light3D
            End If
            .Rows(0).TextAlign = TextAlignEnum.CenterTop
            .Styles("Normal").WordWrap = True
            .ExtendLastCol = autoLastW
            .ShowButtons = ShowButtonsEnum.Always
            .Cols.Fixed = 0

            If .Rows.DefaultSize <> 20 Then
                .Rows.DefaultSize = 20
            End If
        End With
    End Sub

    ''' <summary>
    ''' Column 0 gets 30 pixels or 0, hiding it. The remaining width, less 20 when scroll bars show
    ''' and 1 more, is divided by colNumber, not by the column count. Example: width 400, first
    ''' visible, bars shown, colNumber 3 gives floor(349 / 3) = 116 per column.
    ''' </summary>
    Public Sub SetFGridColWidth(fg As C1.Win.FlexGrid.C1FlexGrid, firstVisible As Boolean, colNumber As Single)
        Dim firstColW As Integer = 0
        If firstVisible Then
            firstColW = 30
        End If
        With fg
            .Cols(0).Width = firstColW
            Dim rest As Integer = CInt(Math.Floor((fg.Width - firstColW - If(fg.ScrollBarsVisible = ScrollBars.None, 0, 20) - 1) / colNumber))
            For i As Integer = 1 To .Cols.Count - 1
                .Cols(i).Width = rest
            Next
            ' Row 0 is resized after the widths change so wrapped header text fits.
            .AutoSizeRow(0)
        End With
    End Sub

    Public Function FormattaErrore(ex As Exception)
        Return "Si è verificato il seguente errore:" & vbCrLf & ex.Message & Environment.NewLine &
            vbCrLf & "Dettaglio errore:" & Environment.NewLine & StringaMaxChar(ex.StackTrace)
    End Function

    Private Function StringaMaxChar(str As String) As String
        Dim f As String = str.Trim()
        ' Longer text keeps 747 characters plus "...", so the result is at most 750 characters.
        If f.Length <= 750 Then Return f
        Return Left(f, 747) & "..."
    End Function

    Public Sub Notify(ByVal title As String, ByVal nIco As Icon, ByVal message As String)
        GeostruNotification.Notifica(message, 2500)
    End Sub

    ''' <summary>
    ''' The old language is read before the dialog, so a restart is offered only when the choice
    ''' changed.
    ''' </summary>
    Public Sub CambiaLingua(ByRef holder As Form, softwareName As String)
        Dim cl As String = ClassTranslate.Translate().CurrentLanguage
        ClassTranslate.Translate().showFormSelectLanguage()
        If ClassTranslate.Translate().CurrentLanguage <> cl Then
            Dim msg As String
            Select Case ClassTranslate.Translate().CurrentLanguage
                Case "Italiano"
                    msg = "" & softwareName & ""
                Case "Inglese"
                    msg = "" & softwareName & ""
                Case "Spagnolo"
                    msg = "" & softwareName & ""
                Case "Portoghese"
                    msg = "" & softwareName & ""
                Case Else
                    msg = "" & softwareName & ""
            End Select
            If MessageBox.Show(holder, msg, ClassTranslate.Translate().CurrentLanguage,
                MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                Application.Restart()
            End If
        End If
    End Sub

    Public Function GeneraColoreRandom() As Color
        Dim rand As Random = New Random()
        ' Random.Next excludes its upper bound, so each channel falls in 156 to 255.
        Dim r As Integer = rand.Next(156, 256)
        Dim g As Integer = rand.Next(156, 256)
        Dim b As Integer = rand.Next(156, 256)
        Return Color.FromArgb(r, g, b)
    End Function

    Public Function GetPercorsoSottocartella(nomeSottoCartella) As String
        ' The untyped argument goes through CStr and is joined to the executable's folder.
        Return IO.Path.Combine(Application.StartupPath, CStr(nomeSottoCartella))
    End Function


End Module
