' Stand-in for Word's page layout and its PDF export (Document.ExportAsFixedFormat): no COM here.
' WordLayout breaks a document's text into A4 pages (a fixed number of characters per line and lines
' per page; a page break or next-page section break starts a new page; hidden text takes no room), and
' WordPdf writes the pages asked for with PDFsharp 6.2.4, in a TrueType font of the machine. The text is
' written WinAnsi-encoded in uncompressed content streams, so a PDF's text can be found in its bytes.

Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf
Imports PdfSharp.UniversalAccessibility

Namespace Microsoft.Office.Interop.Word

    Friend Class LayoutSegment
        Friend Text As String
        Friend Bold As Boolean
    End Class

    Friend Class LayoutLine
        Friend StartPos As Integer
        Friend ReadOnly Segments As New List(Of LayoutSegment)
    End Class

    Friend Class LayoutPage
        Friend StartPos As Integer
        Friend ReadOnly Lines As New List(Of LayoutLine)
    End Class

    Friend Module WordLayout
        ''' <summary>
        ''' Word lays text out by the document's fonts, page size and margins; this stub wraps at a
        ''' fixed 80 characters and starts a new page after 46 lines, so its page and line numbers
        ''' need not match Word's.
        ''' </summary>
        Friend Const CharsPerLine As Integer = 80
        Friend Const LinesPerPage As Integer = 46

        Private Structure LaidChar
            Friend Ch As Char
            Friend Bold As Boolean
            Friend Pos As Integer
        End Structure

        ''' <summary>
        ''' The document's pages. A merge field of a main document shows the active record's value
        ''' (MailMerge.DisplayValue), else «Name».
        ''' </summary>
        Friend Function Paginate(doc As Document) As List(Of LayoutPage)
            Dim text As String = doc._text
            Dim hidden As Boolean() = Nothing
            Dim bold As Boolean() = Nothing
            doc.CharFormats(hidden, bold)
            Dim fieldAt As New Dictionary(Of Integer, TextSpan)
            Dim rowEnds As New HashSet(Of Integer)
            Dim sectionBreaks As New Dictionary(Of Integer, WdSectionStart)
            For Each sp As TextSpan In doc._spans
                Select Case sp.Kind
                    Case SpanKind.Field
                        If CType(sp.Item, Field).Type = WdFieldType.wdFieldMergeField Then fieldAt(sp.Start) = sp
                    Case SpanKind.RowEnd
                        rowEnds.Add(sp.Start)
                    Case SpanKind.SectionBreak
                        sectionBreaks(sp.Start) = CType(sp.Item, WdSectionStart)
                End Select
            Next

            Dim pages As New List(Of LayoutPage)
            Dim page As New LayoutPage With {.StartPos = 0}
            pages.Add(page)
            Dim line As New List(Of LaidChar)
            Dim lineStart As Integer = 0

            ' Ends the current line; an overflowing page starts a new one at the line's start.
            Dim finishLine As Action(Of List(Of LaidChar), Integer) =
                Sub(chars As List(Of LaidChar), startPos As Integer)
                    If page.Lines.Count >= LinesPerPage Then
                        page = New LayoutPage With {.StartPos = startPos}
                        pages.Add(page)
                    End If
                    Dim l As New LayoutLine With {.StartPos = startPos}
                    For Each c As LaidChar In chars
                        If l.Segments.Count = 0 OrElse l.Segments(l.Segments.Count - 1).Bold <> c.Bold Then
                            l.Segments.Add(New LayoutSegment With {.Text = String.Empty, .Bold = c.Bold})
                        End If
                        l.Segments(l.Segments.Count - 1).Text &= c.Ch
                    Next
                    page.Lines.Add(l)
                End Sub

            Dim p As Integer = 0
            While p < text.Length
                Dim c As Char = text(p)
                If c = Document.CharBreak Then
                    Dim kind As WdSectionStart = WdSectionStart.wdSectionNewPage
                    If sectionBreaks.TryGetValue(p, kind) AndAlso kind = WdSectionStart.wdSectionContinuous Then
                        finishLine(line, lineStart)
                    Else
                        If line.Count > 0 Then finishLine(line, lineStart)
                        page = New LayoutPage With {.StartPos = p + 1}
                        pages.Add(page)
                    End If
                    line = New List(Of LaidChar)
                    p += 1
                    lineStart = p
                    Continue While
                End If
                If hidden(p) OrElse c = Document.CharControlStart OrElse c = Document.CharControlEnd Then
                    p += 1
                    Continue While
                End If
                Dim field As TextSpan = Nothing
                If fieldAt.TryGetValue(p, field) Then
                    Dim shown As String = doc.MailMerge.DisplayValue(CType(field.Item, Field))
                    If shown IsNot Nothing Then
                        For Each ch As Char In shown.Replace(Document.CharPara, " "c)
                            line.Add(New LaidChar With {.Ch = ch, .Bold = bold(p), .Pos = p})
                        Next
                        p = field.End
                        WrapLine(line, lineStart, p, finishLine)
                        Continue While
                    End If
                End If
                If c = Document.CharPara AndAlso p + 1 < text.Length AndAlso text(p + 1) = Document.CharCellEnd Then
                    If rowEnds.Contains(p) Then
                        finishLine(line, lineStart)
                        line = New List(Of LaidChar)
                        lineStart = p + 2
                    Else
                        ' Word places a table's cells side by side in columns; here a cell end
                        ' becomes three spaces on the same line, and only a row end starts a new
                        ' line.
                        For Each ch As Char In "   "
                            line.Add(New LaidChar With {.Ch = ch, .Bold = False, .Pos = p})
                        Next
                    End If
                    p += 2
                    Continue While
                End If
                If c = Document.CharPara OrElse c = Document.CharLineBreak Then
                    finishLine(line, lineStart)
                    line = New List(Of LaidChar)
                    p += 1
                    lineStart = p
                    Continue While
                End If
                ' Word aligns a tab to the paragraph's tab stops; this stub always writes four
                ' spaces.
                If c = vbTab Then
                    For Each ch As Char In "    "
                        line.Add(New LaidChar With {.Ch = ch, .Bold = bold(p), .Pos = p})
                    Next
                ElseIf Not Char.IsControl(c) Then
                    line.Add(New LaidChar With {.Ch = c, .Bold = bold(p), .Pos = p})
                End If
                p += 1
                WrapLine(line, lineStart, p, finishLine)
            End While
            If line.Count > 0 Then finishLine(line, lineStart)
            Return pages
        End Function

        ''' <summary>
        ''' Breaks an overlong line at its last blank (or hard at the width) and keeps the rest.
        ''' </summary>
        Private Sub WrapLine(ByRef line As List(Of LaidChar), ByRef lineStart As Integer, nextPos As Integer, finishLine As Action(Of List(Of LaidChar), Integer))
            While line.Count > CharsPerLine
                Dim cut As Integer = -1
                For i As Integer = CharsPerLine To 1 Step -1
                    If line(i).Ch = " "c Then
                        cut = i
                        Exit For
                    End If
                Next
                Dim head As List(Of LaidChar)
                Dim rest As List(Of LaidChar)
                If cut > 0 Then
                    head = line.Take(cut).ToList()
                    rest = line.Skip(cut + 1).ToList()
                Else
                    head = line.Take(CharsPerLine).ToList()
                    rest = line.Skip(CharsPerLine).ToList()
                End If
                finishLine(head, lineStart)
                line = rest
                lineStart = If(rest.Count > 0, rest(0).Pos, nextPos)
            End While
        End Sub

        ''' <summary>
        ''' The page (1-based) holding a position: a break belongs to the page it ends.
        ''' </summary>
        Friend Function PageOf(pages As List(Of LayoutPage), pos As Integer) As Integer
            Dim result As Integer = 1
            For i As Integer = 0 To pages.Count - 1
                If pages(i).StartPos <= pos Then result = i + 1
            Next
            Return result
        End Function

        ''' <summary>
        ''' The line (1-based, on its page) holding a position.
        ''' </summary>
        Friend Function LineOf(pages As List(Of LayoutPage), pos As Integer) As Integer
            Dim page As LayoutPage = pages(PageOf(pages, pos) - 1)
            Dim result As Integer = 1
            For i As Integer = 0 To page.Lines.Count - 1
                If page.Lines(i).StartPos <= pos Then result = i + 1
            Next
            Return result
        End Function
    End Module

    ''' <summary>
    ''' PDF output through PDFsharp 6.2.4 (MIT). Its font resolver hands out a TrueType font found on
    ''' the machine (DejaVu Sans from fonts-dejavu-core, which libgdiplus' fontconfig brings).
    ''' </summary>
    Friend Module WordPdf
        Friend Const FontFamilyName As String = "DejaVu Sans"
        Friend Const FontSize As Single = 11
        Private Const Margin As Double = 56
        Private Const Leading As Double = 15.5
        Private ReadOnly _lock As New Object()

        ''' <summary>
        ''' Writes pages fromPage..toPage; structure tags (tagged PDF, one paragraph per line) when asked
        ''' for or for PDF/A.
        ''' </summary>
        Friend Sub WritePdf(path As String, doc As Document, pages As List(Of LayoutPage), fromPage As Integer, toPage As Integer, includeDocProps As Boolean, structureTags As Boolean, pdfA As Boolean)
            SyncLock _lock
                If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New MachineFontResolver()
                Dim options As New XPdfFontOptions(PdfFontEncoding.WinAnsi)
                Dim regular As New XFont(FontFamilyName, FontSize, XFontStyleEx.Regular, options)
                Dim boldFont As New XFont(FontFamilyName, FontSize, XFontStyleEx.Bold, options)
                Using pdf As New PdfDocument()
                    pdf.Options.CompressContentStreams = False
                    If includeDocProps Then
                        pdf.Info.Title = System.IO.Path.GetFileNameWithoutExtension(doc.Name)
                        pdf.Info.Author = Environment.UserName
                    End If
                    If pdfA Then pdf.SetPdfA()
                    Dim tags As StructureBuilder = Nothing
                    If structureTags OrElse pdfA Then
                        Dim ua As UAManager = UAManager.ForDocument(pdf)
                        Dim language As String = System.Globalization.CultureInfo.CurrentCulture.Name
                        If language.Length > 0 Then ua.SetDocumentLanguage(language)
                        tags = ua.StructureBuilder
                    End If
                    For i As Integer = fromPage To toPage
                        Dim pdfPage As PdfPage = pdf.AddPage()
                        pdfPage.Size = PdfSharp.PageSize.A4
                        Using g As XGraphics = XGraphics.FromPdfPage(pdfPage)
                            Dim y As Double = Margin + FontSize
                            For Each line As LayoutLine In pages(i - 1).Lines
                                Dim x As Double = Margin
                                If tags IsNot Nothing Then tags.BeginElement(PdfBlockLevelElementTag.Paragraph)
                                For Each seg As LayoutSegment In line.Segments
                                    ' Word exports each run in its own font, size and style; this
                                    ' stub draws every line in one font at 11 points and keeps
                                    ' only bold, so italic, sizes and other fonts are lost.
                                    Dim font As XFont = If(seg.Bold, boldFont, regular)
                                    If seg.Text.Trim().Length > 0 Then
                                        g.DrawString(seg.Text, font, XBrushes.Black, x, y)
                                    End If
                                    x += g.MeasureString(seg.Text, font).Width
                                Next
                                If tags IsNot Nothing Then tags.[End]()
                                y += Leading
                            Next
                        End Using
                    Next
                    pdf.Save(path)
                End Using
            End SyncLock
        End Sub

        ''' <summary>
        ''' Finds DejaVu Sans (regular and bold) or else any TrueType font in the machine's font folders.
        ''' </summary>
        Private Class MachineFontResolver
            Implements IFontResolver
            Private Const FaceRegular As String = "StubSans"
            Private Const FaceBold As String = "StubSans-Bold"
            Private ReadOnly _regular As String
            Private ReadOnly _bold As String

            Friend Sub New()
                Dim files As New List(Of String)
                For Each folder As String In New String() {Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts",
                                                            System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".fonts")}
                    If Not String.IsNullOrEmpty(folder) AndAlso System.IO.Directory.Exists(folder) Then
                        files.AddRange(System.IO.Directory.GetFiles(folder, "*.ttf", System.IO.SearchOption.AllDirectories))
                    End If
                Next
                _regular = files.FirstOrDefault(Function(f) System.IO.Path.GetFileName(f).Equals("DejaVuSans.ttf", StringComparison.OrdinalIgnoreCase))
                _bold = files.FirstOrDefault(Function(f) System.IO.Path.GetFileName(f).Equals("DejaVuSans-Bold.ttf", StringComparison.OrdinalIgnoreCase))
                If _regular Is Nothing Then
                    _regular = files.FirstOrDefault(Function(f) System.IO.Path.GetFileName(f).Equals("arial.ttf", StringComparison.OrdinalIgnoreCase))
                    _bold = files.FirstOrDefault(Function(f) System.IO.Path.GetFileName(f).Equals("arialbd.ttf", StringComparison.OrdinalIgnoreCase))
                End If
                If _regular Is Nothing Then _regular = files.OrderBy(Function(f) f).FirstOrDefault()
                If _regular Is Nothing Then
                    Throw New InvalidOperationException("No TrueType font on this machine for the PDF (install fonts-dejavu-core).")
                End If
            End Sub

            Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
                If bold AndAlso _bold IsNot Nothing Then Return New FontResolverInfo(FaceBold)
                Return New FontResolverInfo(FaceRegular, bold, False)
            End Function

            Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
                Return System.IO.File.ReadAllBytes(If(faceName = FaceBold, _bold, _regular))
            End Function
        End Class
    End Module

End Namespace
