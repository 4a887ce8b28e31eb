' Stands in for the report writer of namespace ReportXML (WordGenerator, CustomTabStop), written from its one caller
' in DalroDex, ReportXMLGenerator, not from the library: a small .docx writer on the DocumentFormat.OpenXml package.
' It writes sections and chapters as heading styles a table of contents picks up,
' text with fonts, colours, alignment and tab stops, tables with header, merged, coloured and check cells, images,
' page breaks, page columns, bookmarks, and includes another file as an imported chunk. Sizes are in cm.
Imports System.Drawing.Imaging
Imports System.IO
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports A = DocumentFormat.OpenXml.Drawing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures

Namespace ReportXML

    Public Class CustomTabStop
        Public ReadOnly PosizioneCm As Single, Tipo As W.TabStopValues
        Public Sub New(posizioneCm As Single, tipo As W.TabStopValues)
            Me.PosizioneCm = posizioneCm : Me.Tipo = tipo
        End Sub
    End Class

    Public Class WordGenerator
        Private Const Twip As Double = 567, Emu As Double = 360000, LarghezzaTesto As Double = 17 ' A4, 2 cm margins
        Private Shared ReadOnly DimensioniTitoli As Integer() = {0, 16, 14, 12, 11}
        Private Shared ReadOnly OrdineTcPr As Type() = {GetType(W.TableCellWidth), GetType(W.HorizontalMerge), GetType(W.VerticalMerge), GetType(W.Shading)}
        Private ReadOnly doc As WordprocessingDocument, body As W.Body
        Private par As W.Paragraph
        Private tabStops As CustomTabStop() = {}
        Private nImmagini, nSegnalibri As Integer
        Private fineSezione, finePagina, fineIndice As W.Paragraph

        Public ReadOnly Property FontParagrafo As New Font("Arial", 10)
        Public Property Tabelle_Font As New Font("Arial", 8)
        Public ReadOnly Property coloreSezione As Color = Color.FromArgb(31, 78, 121)

        Public Sub New(fileName As String)
            doc = WordprocessingDocument.Create(fileName, WordprocessingDocumentType.Document)
            Dim main = doc.AddMainDocumentPart()
            main.Document = New W.Document(New W.Body())
            body = main.Document.Body
            main.AddNewPart(Of StyleDefinitionsPart)().Styles = New W.Styles(Enumerable.Range(1, 4).Select(Function(l) StileTitolo(l)))
            main.AddNewPart(Of DocumentSettingsPart)().Settings = New W.Settings(New W.UpdateFieldsOnOpen With {.Val = True})
        End Sub

        Private Function StileTitolo(livello As Integer) As W.Style
            Return New W.Style(New W.StyleName With {.Val = "heading " & livello}, New W.PrimaryStyle(),
                               New W.StyleParagraphProperties(New W.KeepNext(), New W.SpacingBetweenLines With {.Before = "240", .After = "120"}, New W.OutlineLevel With {.Val = livello - 1}),
                               New W.StyleRunProperties(New W.Bold(), New W.Color With {.Val = Esadecimale(coloreSezione)}, New W.FontSize With {.Val = (DimensioniTitoli(livello) * 2).ToString()})) With
                               {.Type = W.StyleValues.Paragraph, .StyleId = "Heading" & livello}
        End Function

        ''' <summary>The family asked for, not the one the system substitutes for it.</summary>
        Private Shared Function NomeFont(f As Font) As String
            Return If(f.OriginalFontName, f.Name)
        End Function

        Private Shared Function Esadecimale(c As Color) As String
            Return c.R.ToString("X2") & c.G.ToString("X2") & c.B.ToString("X2")
        End Function

        ''' <summary>A run; tabs and line feeds in the text become tab characters and line breaks. No font or size keeps the style's.</summary>
        Private Shared Function Corsa(testo As String, nomeFont As String, dimensione As Single, grassetto As Boolean, corsivo As Boolean, colore As Color?) As W.Run
            Dim rp As New W.RunProperties()
            If nomeFont IsNot Nothing Then rp.Append(New W.RunFonts With {.Ascii = nomeFont, .HighAnsi = nomeFont, .ComplexScript = nomeFont})
            If grassetto Then rp.Append(New W.Bold())
            If corsivo Then rp.Append(New W.Italic())
            If colore.HasValue Then rp.Append(New W.Color With {.Val = Esadecimale(colore.Value)})
            If dimensione > 0 Then rp.Append(New W.FontSize With {.Val = CInt(dimensione * 2).ToString()})
            Dim r As New W.Run(rp)
            Dim righe = If(testo, "").Replace(vbCr, "").Split(ChrW(10))
            For i = 0 To righe.Length - 1
                If i > 0 Then r.Append(New W.Break())
                Dim pezzi = righe(i).Split(ChrW(9))
                For j = 0 To pezzi.Length - 1
                    If j > 0 Then r.Append(New W.TabChar())
                    r.Append(New W.Text(pezzi(j)) With {.Space = SpaceProcessingModeValues.Preserve})
                Next
            Next
            Return r
        End Function

        ''' <summary>The open paragraph, or a new one with the current tab stops.</summary>
        Private Function Paragrafo(Optional allineamento As W.JustificationValues? = Nothing, Optional stile As String = Nothing) As W.Paragraph
            If par Is Nothing Then
                Dim pp As New W.ParagraphProperties()
                If stile IsNot Nothing Then pp.Append(New W.ParagraphStyleId With {.Val = stile})
                If tabStops.Length > 0 Then pp.Append(New W.Tabs(tabStops.Select(Function(t) New W.TabStop With {.Val = t.Tipo, .Position = CInt(t.PosizioneCm * Twip)})))
                If allineamento.HasValue Then pp.Append(New W.Justification With {.Val = allineamento.Value})
                par = body.AppendChild(New W.Paragraph(pp))
            End If
            Return par
        End Function

        Public Sub AggiungiTesto(testo As String, aCapo As Boolean)
            AggiungiTesto(testo, NomeFont(FontParagrafo), FontParagrafo.Size, FontParagrafo.Bold, FontParagrafo.Italic, Nothing, Nothing, aCapo)
        End Sub

        Public Sub AggiungiTesto(testo As String, nomeFont As String, dimensione As Single, grassetto As Boolean, corsivo As Boolean, colore As Color?, allineamento As W.JustificationValues?, aCapo As Boolean)
            Paragrafo(allineamento).Append(Corsa(testo, nomeFont, dimensione, grassetto, corsivo, colore))
            If aCapo Then par = Nothing
        End Sub

        ''' <summary>A title; in the index it takes the heading style of its level, otherwise the same look as plain text.
        ''' Without aCapo the paragraph stays open for the text that follows.</summary>
        Private Sub ScriviTitolo(testo As String, livello As Integer, inIndice As Boolean, aCapo As Boolean, Optional dimensione As Single = 0)
            par = Nothing
            If inIndice Then
                Paragrafo(Nothing, "Heading" & livello).Append(Corsa(testo, NomeFont(FontParagrafo), dimensione, False, False, Nothing))
            Else
                Paragrafo().Append(Corsa(testo, NomeFont(FontParagrafo), If(dimensione > 0, dimensione, DimensioniTitoli(livello)), True, False, coloreSezione))
            End If
            If aCapo Then par = Nothing
        End Sub

        Public Sub AggiungiSezione(titolo As String, nuovaPagina As Boolean, inIndice As Boolean, aCapo As Boolean, sottotitolo As String, dimensione As Integer)
            If nuovaPagina Then Me.NuovaPagina()
            ScriviTitolo(titolo, 1, inIndice, aCapo, dimensione)
            If Not String.IsNullOrEmpty(sottotitolo) Then AggiungiTesto(sottotitolo, NomeFont(FontParagrafo), dimensione / 2.0F, False, True, coloreSezione, Nothing, True)
        End Sub

        Public Sub AggiungiCapitolo(titolo As String, inIndice As Boolean, aCapo As Boolean)
            ScriviTitolo(titolo, 2, inIndice, aCapo)
        End Sub

        Public Sub AggiungiSottoCapitolo(titolo As String, inIndice As Boolean, aCapo As Boolean)
            ScriviTitolo(titolo, 3, inIndice, aCapo)
        End Sub

        Public Sub AggiungiSottoSottoCapitolo(titolo As String, inIndice As Boolean, aCapo As Boolean)
            ScriviTitolo(titolo, 4, inIndice, aCapo)
        End Sub

        ''' <summary>A page break, unless the last thing written is one already.</summary>
        Public Sub NuovaPagina()
            par = Nothing
            If finePagina IsNot Nothing AndAlso body.LastChild Is finePagina Then Exit Sub
            finePagina = body.AppendChild(New W.Paragraph(New W.Run(New W.Break With {.Type = W.BreakValues.Page})))
        End Sub

        ''' <summary>A table-of-contents field over heading levels 1-3: the word processor fills in the page numbers when it opens the file;
        ''' until then it holds the titles written by the time the file is closed.</summary>
        Public Sub AggiungiTOC(nuovaPaginaPrima As Boolean, nuovaPaginaDopo As Boolean)
            If nuovaPaginaPrima Then NuovaPagina()
            par = Nothing
            body.Append(New W.Paragraph(New W.Run(New W.FieldChar With {.FieldCharType = W.FieldCharValues.Begin, .Dirty = True}),
                                        New W.Run(New W.FieldCode(" TOC \o ""1-3"" \h \z \u ") With {.Space = SpaceProcessingModeValues.Preserve}),
                                        New W.Run(New W.FieldChar With {.FieldCharType = W.FieldCharValues.Separate})))
            fineIndice = body.AppendChild(New W.Paragraph(New W.Run(New W.FieldChar With {.FieldCharType = W.FieldCharValues.End})))
            If nuovaPaginaDopo Then NuovaPagina()
        End Sub

        Private Sub ScriviIndice()
            For Each p In body.Elements(Of W.Paragraph)().ToList()
                Dim stile = p.ParagraphProperties?.ParagraphStyleId?.Val?.Value, livello = 0
                If stile Is Nothing OrElse Not stile.StartsWith("Heading") OrElse Not Integer.TryParse(stile.Substring(7), livello) OrElse livello > 3 Then Continue For
                fineIndice.InsertBeforeSelf(New W.Paragraph(New W.ParagraphProperties(New W.Indentation With {.Left = ((livello - 1) * 400).ToString()}),
                                                            Corsa(p.InnerText, NomeFont(FontParagrafo), FontParagrafo.Size, livello = 1, False, Nothing)))
            Next
        End Sub

        Public Sub AggiungiSegnalibro(livello As Integer)
            nSegnalibri += 1
            Paragrafo().Append(New W.BookmarkStart With {.Id = nSegnalibri.ToString(), .Name = "Livello" & livello & "_" & nSegnalibri},
                               New W.BookmarkEnd With {.Id = nSegnalibri.ToString()})
        End Sub

        Public Sub ImpostaTabStops(ParamArray tabs As CustomTabStop())
            tabStops = tabs
        End Sub

        ''' <summary>Ends the running section here (continuous break): what was written since the previous break is laid out
        ''' in n page columns. Nothing written since then: no break.</summary>
        Public Sub ImpostaLayoutMulticolonna(n As Integer)
            par = Nothing
            If fineSezione IsNot Nothing AndAlso body.LastChild Is fineSezione OrElse Not body.HasChildren Then Exit Sub
            fineSezione = body.AppendChild(New W.Paragraph(New W.ParagraphProperties(Sezione(n))))
        End Sub

        Private Shared Function Sezione(colonne As Integer) As W.SectionProperties
            Return New W.SectionProperties(New W.SectionType With {.Val = W.SectionMarkValues.Continuous},
                                           New W.PageSize With {.Width = 11906UI, .Height = 16838UI},
                                           New W.PageMargin With {.Top = 1134, .Bottom = 1134, .Left = 1134UI, .Right = 1134UI, .Header = 709UI, .Footer = 709UI, .Gutter = 0UI},
                                           New W.Columns With {.ColumnCount = CShort(colonne), .Space = "425"})
        End Function

        ''' <summary>The picture at the given width (0: its own size, at most the text width) and height (Nothing: in proportion).</summary>
        Public Sub AggiungiImmagine(immagine As Image, larghezzaCm As Double, Optional altezzaCm As Object = Nothing, Optional didascalia As String = Nothing, Optional aCapo As Boolean = True)
            Dim parte = doc.MainDocumentPart.AddImagePart(ImagePartType.Png)
            Using ms As New MemoryStream()
                immagine.Save(ms, ImageFormat.Png)
                ms.Position = 0
                parte.FeedData(ms)
            End Using
            Dim larg = If(larghezzaCm > 0, larghezzaCm, System.Math.Min(immagine.Width / 96 * 2.54, LarghezzaTesto))
            Dim cx = CLng(larg * Emu), cy = CLng(If(altezzaCm IsNot Nothing, CDbl(altezzaCm), larg * immagine.Height / immagine.Width) * Emu)
            nImmagini += 1
            Dim figura As New PIC.Picture(
                New PIC.NonVisualPictureProperties(New PIC.NonVisualDrawingProperties With {.Id = 0UI, .Name = "img" & nImmagini}, New PIC.NonVisualPictureDrawingProperties()),
                New PIC.BlipFill(New A.Blip With {.Embed = doc.MainDocumentPart.GetIdOfPart(parte)}, New A.Stretch(New A.FillRectangle())),
                New PIC.ShapeProperties(New A.Transform2D(New A.Offset With {.X = 0, .Y = 0}, New A.Extents With {.Cx = cx, .Cy = cy}),
                                        New A.PresetGeometry(New A.AdjustValueList()) With {.Preset = A.ShapeTypeValues.Rectangle}))
            Dim inline As New DW.Inline(New DW.Extent With {.Cx = cx, .Cy = cy}, New DW.EffectExtent With {.LeftEdge = 0, .TopEdge = 0, .RightEdge = 0, .BottomEdge = 0},
                                        New DW.DocProperties With {.Id = CUInt(nImmagini), .Name = "Immagine " & nImmagini},
                                        New DW.NonVisualGraphicFrameDrawingProperties(New A.GraphicFrameLocks With {.NoChangeAspect = True}),
                                        New A.Graphic(New A.GraphicData(figura) With {.Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture"})) With
                                        {.DistanceFromTop = 0UI, .DistanceFromBottom = 0UI, .DistanceFromLeft = 0UI, .DistanceFromRight = 0UI}
            Dim p = Paragrafo()
            p.Append(New W.Run(New W.Drawing(inline)))
            If Not String.IsNullOrEmpty(didascalia) Then p.Append(New W.Run(New W.Break()), Corsa(didascalia, NomeFont(FontParagrafo), FontParagrafo.Size, False, True, Nothing))
            If aCapo Then par = Nothing
        End Sub

        ''' <summary>A bordered table of empty cells, larghezza cm wide (0: the text width).</summary>
        Public Function AggiungiTabella(righe As Integer, colonneTabella As Integer, larghezza As Single) As W.Table
            par = Nothing
            Dim totale = CInt(If(larghezza > 0, larghezza, LarghezzaTesto) * Twip), lc = (totale \ System.Math.Max(colonneTabella, 1)).ToString()
            Dim t As New W.Table(New W.TableProperties(New W.TableWidth With {.Width = totale.ToString(), .Type = W.TableWidthUnitValues.Dxa},
                                                       New W.TableBorders(Bordo(Of W.TopBorder)(), Bordo(Of W.LeftBorder)(), Bordo(Of W.BottomBorder)(), Bordo(Of W.RightBorder)(),
                                                                          Bordo(Of W.InsideHorizontalBorder)(), Bordo(Of W.InsideVerticalBorder)())),
                                 New W.TableGrid(Enumerable.Range(0, colonneTabella).Select(Function(i) New W.GridColumn With {.Width = lc})))
            For r = 1 To righe
                t.Append(New W.TableRow(Enumerable.Range(0, colonneTabella).Select(Function(i) New W.TableCell(
                    New W.TableCellProperties(New W.TableCellWidth With {.Width = lc, .Type = W.TableWidthUnitValues.Dxa}), New W.Paragraph()))))
            Next
            body.Append(t)
            Return t
        End Function

        Private Shared Function Bordo(Of T As {W.BorderType, New})() As T
            Dim b As New T
            b.Val = W.BorderValues.Single
            b.Size = 4UI
            Return b
        End Function

        Private Shared Function Cella(t As W.Table, r As Integer, c As Integer) As W.TableCell
            Return t.Elements(Of W.TableRow)().ElementAt(r).Elements(Of W.TableCell)().ElementAt(c)
        End Function

        Private Sub ScriviCella(t As W.Table, r As Integer, c As Integer, testo As String, intestazione As Boolean)
            Dim cl = Cella(t, r, c), p = cl.GetFirstChild(Of W.Paragraph)()
            p.RemoveAllChildren()
            If intestazione Then p.Append(New W.ParagraphProperties(New W.Justification With {.Val = W.JustificationValues.Center}))
            p.Append(Corsa(testo, NomeFont(Tabelle_Font), Tabelle_Font.Size, intestazione OrElse Tabelle_Font.Bold, Tabelle_Font.Italic, Nothing))
            If intestazione Then SetColoreSfondoCella(t, r, c, Color.Gainsboro)
        End Sub

        ''' <summary>Sets a cell property, replacing one of the same kind and keeping the schema order.</summary>
        Private Shared Sub ProprietaCella(cl As W.TableCell, e As OpenXmlElement)
            Dim pr = cl.TableCellProperties
            For Each vecchio In pr.ChildElements.Where(Function(x) x.GetType() Is e.GetType()).ToList()
                vecchio.Remove()
            Next
            pr.Append(e)
            Dim ordinati = pr.ChildElements.OrderBy(Function(x) Array.IndexOf(OrdineTcPr, x.GetType())).ToList()
            pr.RemoveAllChildren()
            pr.Append(ordinati)
        End Sub

        Public Sub SetTestoCella(t As W.Table, r As Integer, c As Integer, valore As Object)
            ScriviCella(t, r, c, Convert.ToString(valore), False)
        End Sub

        Public Sub SetTestoCellaHeader(t As W.Table, r As Integer, c As Integer, valore As Object)
            ScriviCella(t, r, c, Convert.ToString(valore), True)
        End Sub

        Public Sub SetCheckCella(t As W.Table, r As Integer, c As Integer, selezionato As Boolean)
            ScriviCella(t, r, c, If(selezionato, ChrW(&H2611), ChrW(&H2610)), False)
        End Sub

        Public Sub SetColoreSfondoCella(t As W.Table, r As Integer, c As Integer, colore As Color)
            ProprietaCella(Cella(t, r, c), New W.Shading With {.Val = W.ShadingPatternValues.Clear, .Color = "auto", .Fill = Esadecimale(colore)})
        End Sub

        ''' <summary>The first cell of a merge keeps its text; the cells it covers are emptied.</summary>
        Private Shared Sub Unisci(cl As W.TableCell, primo As Boolean, unione As OpenXmlElement)
            ProprietaCella(cl, unione)
            If Not primo Then cl.GetFirstChild(Of W.Paragraph)().RemoveAllChildren()
        End Sub

        Public Sub UnisciCelleRigaTabella(t As W.Table, riga As Integer, primaColonna As Integer, ultimaColonna As Integer)
            For c = primaColonna To ultimaColonna
                Unisci(Cella(t, riga, c), c = primaColonna, New W.HorizontalMerge With {.Val = If(c = primaColonna, W.MergedCellValues.Restart, W.MergedCellValues.Continue)})
            Next
        End Sub

        Public Sub UnisciCelleColonnaTabella(t As W.Table, primaRiga As Integer, ultimaRiga As Integer, colonna As Integer)
            For r = primaRiga To ultimaRiga
                Unisci(Cella(t, r, colonna), r = primaRiga, New W.VerticalMerge With {.Val = If(r = primaRiga, W.MergedCellValues.Restart, W.MergedCellValues.Continue)})
            Next
        End Sub

        ''' <summary>Imports a .docx, .rtf, .htm(l), .mht or .txt file at this point of the document; a file of another
        ''' extension by what it begins with (a zip: .docx, {\rtf: .rtf, &lt;: .html, else text).</summary>
        Public Sub IncludiFile(percorso As String)
            Dim tipo As PartTypeInfo
            Select Case Path.GetExtension(percorso).ToLowerInvariant()
                Case ".docx" : tipo = AlternativeFormatImportPartType.WordprocessingML
                Case ".rtf" : tipo = AlternativeFormatImportPartType.Rtf
                Case ".htm", ".html" : tipo = AlternativeFormatImportPartType.Html
                Case ".mht", ".mhtml" : tipo = AlternativeFormatImportPartType.Mht
                Case ".txt" : tipo = AlternativeFormatImportPartType.TextPlain
                Case Else
                    Dim inizio = New String(File.ReadAllBytes(percorso).Take(5).Select(Function(b) ChrW(b)).ToArray())
                    tipo = If(inizio.StartsWith("PK"), AlternativeFormatImportPartType.WordprocessingML, If(inizio = "{\rtf", AlternativeFormatImportPartType.Rtf,
                           If(inizio.TrimStart().StartsWith("<"), AlternativeFormatImportPartType.Html, AlternativeFormatImportPartType.TextPlain)))
            End Select
            Dim parte = doc.MainDocumentPart.AddAlternativeFormatImportPart(tipo)
            Using fs = File.OpenRead(percorso)
                parte.FeedData(fs)
            End Using
            par = Nothing
            body.Append(New W.AltChunk With {.Id = doc.MainDocumentPart.GetIdOfPart(parte)})
        End Sub

        Public Sub ChiudiFile()
            If fineIndice IsNot Nothing Then ScriviIndice()
            body.Append(Sezione(1))
            doc.Dispose()
        End Sub
    End Class

End Namespace
