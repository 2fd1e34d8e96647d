' Stand-in for Microsoft Word's object model (Microsoft.Office.Interop.Word): no COM here. A document is
' plain text as Word's Range.Text shows it (paragraph mark Chr(13), manual page break and section break
' Chr(12), table cell and row ends Chr(13) & Chr(7)); merge fields, content controls, formatting, section
' breaks and tables are kept as spans beside the text and move with every edit. Content controls take a
' start and an end mark in the positions (as in Word), which Text does not show.

Imports System.Text.RegularExpressions
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Interop.Word

    Friend Enum SpanKind
        Field
        ContentControl
        Format
        SectionBreak
        Table
        Row
        Cell
        RowEnd
    End Enum

    ''' <summary>
    ''' A part of the text [Start, End) that keeps its place while the text around it changes.
    ''' </summary>
    Friend Class TextSpan
        Friend Start As Integer
        Friend [End] As Integer
        Friend Kind As SpanKind
        Friend Item As Object
        ''' <summary>Text inserted at Start goes into the span (table cells, rows, tables).</summary>
        Friend GrowAtStart As Boolean
        Friend Deleted As Boolean

        ''' <summary>
        ''' Moves the span for the replacement of [s, e) by n characters.
        ''' </summary>
        Friend Sub Adjust(s As Integer, e As Integer, n As Integer)
            Dim d As Integer = n - (e - s)
            If s = e Then
                If s < Start Then
                    Start += n : [End] += n
                ElseIf s = Start Then
                    If GrowAtStart Then
                        [End] += n
                    Else
                        Start += n : [End] += n
                    End If
                ElseIf s < [End] Then
                    [End] += n
                End If
            Else
                If e <= Start Then
                    Start += d : [End] += d
                ElseIf s >= [End] Then
                    ' before the edit: unchanged
                ElseIf s <= Start AndAlso e >= [End] Then
                    Deleted = True
                    Start = s : [End] = s + n
                ElseIf s >= Start AndAlso e <= [End] Then
                    [End] += d
                ElseIf s < Start Then
                    Start = s + n : [End] += d
                Else
                    [End] = s
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Formatting laid on a span: a style (paragraph or character) or direct font settings.
    ''' </summary>
    Friend Class FormatRun
        Friend StyleName As String
        Friend IsParagraphStyle As Boolean
        Friend Bold As Integer?
        Friend Hidden As Integer?
        Friend FontName As String
    End Class

    Public Class Document
        Friend Const CharPara As Char = ChrW(13)
        Friend Const CharBreak As Char = ChrW(12)
        Friend Const CharCellEnd As Char = ChrW(7)
        Friend Const CharLineBreak As Char = ChrW(11)
        ''' <summary>Marks of a content control: they take a position, as in Word, but Text leaves them out.</summary>
        Friend Const CharControlStart As Char = ChrW(&HE000)
        Friend Const CharControlEnd As Char = ChrW(&HE001)

        Private ReadOnly _app As Application
        Friend _text As String = CharPara
        Friend ReadOnly _spans As New List(Of TextSpan)
        Private ReadOnly _ranges As New List(Of WeakReference(Of Range))
        Private _name As String
        Private _fullName As String
        Private _type As WdDocumentType = WdDocumentType.wdTypeDocument
        Private _mailMerge As MailMerge
        Private _variables As Variables
        Friend _styles As Styles
        Private _customXmlParts As CustomXMLParts
        Private _attachedTemplate As Template
        Private _window As Window
        Private ReadOnly _headersFooters As New Dictionary(Of String, HeaderFooter)
        Friend _selection As Range

        Friend Sub New(app As Application, name As String, fullName As String)
            _app = app
            _name = name
            _fullName = fullName
            _mailMerge = New MailMerge(Me)
            _variables = New Variables()
            _styles = New Styles()
            _customXmlParts = New CustomXMLParts()
            _selection = New Range(Me, 0, 0)
        End Sub

        ''' <summary>
        ''' A story of its own (header, footer): text and fields only.
        ''' </summary>
        Friend Sub New(app As Application, storyText As String)
            Me.New(app, String.Empty, String.Empty)
            _text = storyText & CharPara
        End Sub

        ''' <summary>
        ''' Reads a main document from a UTF-8 text file: line ends become paragraph marks, Chr(12)
        ''' stays a page break, and every «Name» becomes a merge field.
        ''' </summary>
        Friend Shared Function FromTextFile(app As Application, fileName As String) As Document
            Dim fullName As String = System.IO.Path.GetFullPath(fileName)
            Dim doc As New Document(app, System.IO.Path.GetFileName(fullName), fullName)
            Dim text As String = NormalizeText(TextFileReader.ReadAllText(fullName))
            If text.Length = 0 OrElse text(text.Length - 1) <> CharPara Then
                text &= CharPara
            End If
            doc._text = text
            For Each m As Match In Regex.Matches(text, "«([^«»" & CharPara & "]+)»")
                Dim sp As New TextSpan With {.Start = m.Index, .End = m.Index + m.Length, .Kind = SpanKind.Field}
                sp.Item = New Field(doc, sp, WdFieldType.wdFieldMergeField, m.Groups(1).Value.Trim())
                doc._spans.Add(sp)
            Next
            Select Case System.IO.Path.GetExtension(fullName).ToLowerInvariant()
                Case ".dot", ".dotx", ".dotm"
                    doc._type = WdDocumentType.wdTypeTemplate
            End Select
            If doc._spans.Count > 0 Then
                doc._mailMerge.MainDocumentType = WdMailMergeMainDocType.wdFormLetters
            End If
            Return doc
        End Function

        ''' <summary>
        ''' Line ends of any kind become paragraph marks, as when text is typed into Word.
        ''' </summary>
        Friend Shared Function NormalizeText(text As String) As String
            If text Is Nothing Then Return String.Empty
            Return text.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr)
        End Function

#Region "Word's members"

        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        Public ReadOnly Property Type As WdDocumentType
            Get
                Return _type
            End Get
        End Property

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me, 0, _text.Length)
            End Get
        End Property

        Public Function Range(Optional Start As Object = Nothing, Optional [End] As Object = Nothing) As Range
            Dim s As Integer = If(Start Is Nothing, 0, CInt(Start))
            Dim e As Integer = If([End] Is Nothing, _text.Length, CInt([End]))
            Return New Range(Me, s, e)
        End Function

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return New Paragraphs(Me, 0, _text.Length)
            End Get
        End Property

        Public ReadOnly Property Sections As Sections
            Get
                Return New Sections(Me, 0, _text.Length)
            End Get
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(Me, 0, _text.Length)
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me, 0, _text.Length)
            End Get
        End Property

        Public ReadOnly Property ContentControls As ContentControls
            Get
                Return New ContentControls(Me, ContentControlSpans(0, _text.Length))
            End Get
        End Property

        ''' <summary>
        ''' All content controls whose Tag is the given text (compared as Word does, with case).
        ''' </summary>
        Public Function SelectContentControlsByTag(Tag As String) As ContentControls
            Dim list As New List(Of TextSpan)
            For Each sp As TextSpan In ContentControlSpans(0, _text.Length)
                If String.Equals(CType(sp.Item, ContentControl).Tag, Tag, StringComparison.Ordinal) Then list.Add(sp)
            Next
            Return New ContentControls(Me, list)
        End Function

        Public ReadOnly Property Variables As Variables
            Get
                Return _variables
            End Get
        End Property

        Public ReadOnly Property MailMerge As MailMerge
            Get
                Return _mailMerge
            End Get
        End Property

        Public ReadOnly Property Styles As Styles
            Get
                Return _styles
            End Get
        End Property

        Public ReadOnly Property CustomXMLParts As CustomXMLParts
            Get
                Return _customXmlParts
            End Get
        End Property

        ''' <summary>
        ''' Word's Normal template unless another one was attached.
        ''' </summary>
        Public Property AttachedTemplate As Object
            Get
                If _attachedTemplate Is Nothing Then Return _app.NormalTemplate
                Return _attachedTemplate
            End Get
            Set(value As Object)
                If TypeOf value Is Template Then
                    _attachedTemplate = CType(value, Template)
                Else
                    _attachedTemplate = New Template(CStr(value))
                End If
            End Set
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                If _window Is Nothing Then _window = New Window(Me)
                Return _window
            End Get
        End Property

        ''' <summary>
        ''' A text document holds no table of contents.
        ''' </summary>
        Public ReadOnly Property TablesOfContents As TablesOfContents
            Get
                Return New TablesOfContents()
            End Get
        End Property

        ''' <summary>
        ''' A text document holds no floating shapes.
        ''' </summary>
        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes()
            End Get
        End Property

        Public Sub Activate()
            _app.SetActiveDocument(Me)
        End Sub

        ''' <summary>
        ''' Writes the text back to the document's file (UTF-8; merge fields as «Name»).
        ''' </summary>
        Public Sub Save()
            If Not System.IO.Path.IsPathRooted(_fullName) Then
                ' Word asks for a file name with a Save As dialog when a document was never saved;
                ' this stub throws instead.
                Throw New InvalidOperationException("The document " & _name & " has no file yet.")
            End If
            Dim text As String = VisibleText(0, _text.Length - 1).Replace(CStr(CharPara), Environment.NewLine)
            System.IO.File.WriteAllText(_fullName, text, New UTF8Encoding(False))
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional OriginalFormat As Object = Nothing, Optional RouteDocument As Object = Nothing)
            ' Only wdSaveChanges saves here. With no argument or wdPromptToSaveChanges, Word asks
            ' the user about unsaved changes, while this stub closes without saving.
            If SaveChanges IsNot Nothing AndAlso CInt(SaveChanges) = WdSaveOptions.wdSaveChanges Then
                Save()
            End If
            _app.RemoveDocument(Me)
        End Sub

        ''' <summary>
        ''' Writes the pages asked for as a PDF file holding their text (see WordPdf.vb).
        ''' </summary>
        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat,
                                       Optional OpenAfterExport As Boolean = False,
                                       Optional OptimizeFor As WdExportOptimizeFor = WdExportOptimizeFor.wdExportOptimizeForPrint,
                                       Optional Range As WdExportRange = WdExportRange.wdExportAllDocument,
                                       Optional From As Integer = 1,
                                       Optional [To] As Integer = 1,
                                       Optional Item As WdExportItem = WdExportItem.wdExportDocumentContent,
                                       Optional IncludeDocProps As Boolean = False,
                                       Optional KeepIRM As Boolean = True,
                                       Optional CreateBookmarks As WdExportCreateBookmarks = WdExportCreateBookmarks.wdExportCreateNoBookmarks,
                                       Optional DocStructureTags As Boolean = True,
                                       Optional BitmapMissingFonts As Boolean = True,
                                       Optional UseISO19005_1 As Boolean = False,
                                       Optional FixedFormatExtClassPtr As Object = Nothing)
            If ExportFormat <> WdExportFormat.wdExportFormatPDF Then
                Throw New NotSupportedException("The Word stand-in exports PDF only.")
            End If
            ' OpenAfterExport, OptimizeFor, Item, KeepIRM, CreateBookmarks, BitmapMissingFonts and
            ' FixedFormatExtClassPtr are ignored in this stub; Word honours them, and it can also
            ' export XPS.
            Dim pages As List(Of LayoutPage) = WordLayout.Paginate(Me)
            Dim fromPage As Integer = 1
            Dim toPage As Integer = pages.Count
            Select Case Range
                Case WdExportRange.wdExportFromTo
                    fromPage = From
                    toPage = [To]
                Case WdExportRange.wdExportSelection
                    fromPage = WordLayout.PageOf(pages, _selection.Start)
                    toPage = WordLayout.PageOf(pages, _selection.End)
                Case WdExportRange.wdExportCurrentPage
                    fromPage = WordLayout.PageOf(pages, _selection.Start)
                    toPage = fromPage
            End Select
            If fromPage < 1 OrElse toPage > pages.Count OrElse fromPage > toPage Then
                Throw New ArgumentOutOfRangeException(NameOf(From), "The page range " & fromPage & "-" & toPage & " is out of the document's " & pages.Count & " pages.")
            End If
            WordPdf.WritePdf(OutputFileName, Me, pages, fromPage, toPage, IncludeDocProps, DocStructureTags, UseISO19005_1)
        End Sub

#End Region

#Region "Text and spans (stand-in internals)"

        Friend Sub RegisterRange(r As Range)
            _ranges.Add(New WeakReference(Of Range)(r))
        End Sub

        Friend Function HeaderFooterFor(isHeader As Boolean, index As WdHeaderFooterIndex) As HeaderFooter
            Dim key As String = If(isHeader, "H", "F") & CInt(index).ToString()
            Dim hf As HeaderFooter = Nothing
            If Not _headersFooters.TryGetValue(key, hf) Then
                hf = New HeaderFooter(New Document(_app, String.Empty))
                _headersFooters.Add(key, hf)
            End If
            Return hf
        End Function

        ''' <summary>
        ''' Replaces [s, e) by the new text, moves all spans and ranges, and returns where the new
        ''' text starts. The final paragraph mark stays: an edit at or past it goes in front of it.
        ''' Content controls losing one of their marks lose the other one too.
        ''' </summary>
        Friend Function Edit(s As Integer, e As Integer, newText As String, Optional editor As Range = Nothing) As Integer
            If newText Is Nothing Then newText = String.Empty
            Dim last As Integer = _text.Length - 1
            If e > last Then e = last
            If s > e Then s = e
            If s < 0 Then s = 0
            Dim n As Integer = newText.Length
            Dim broken As New List(Of KeyValuePair(Of TextSpan, Boolean))
            If e > s Then
                For Each sp As TextSpan In _spans
                    If sp.Kind = SpanKind.ContentControl Then
                        Dim startGone As Boolean = sp.Start >= s AndAlso sp.Start < e
                        Dim endGone As Boolean = sp.End - 1 >= s AndAlso sp.End - 1 < e
                        If startGone Xor endGone Then broken.Add(New KeyValuePair(Of TextSpan, Boolean)(sp, startGone))
                    End If
                Next
            End If
            _text = _text.Substring(0, s) & newText & _text.Substring(e)
            For Each sp As TextSpan In _spans
                sp.Adjust(s, e, n)
            Next
            For i As Integer = _ranges.Count - 1 To 0 Step -1
                Dim r As Range = Nothing
                If _ranges(i).TryGetTarget(r) Then
                    If r IsNot editor Then r.AdjustFor(s, e, n)
                Else
                    _ranges.RemoveAt(i)
                End If
            Next
            _spans.RemoveAll(Function(x) x.Deleted)
            For Each pair As KeyValuePair(Of TextSpan, Boolean) In broken
                Dim sp As TextSpan = pair.Key
                If _spans.Remove(sp) Then
                    sp.Deleted = True
                    Dim pos As Integer = If(pair.Value, sp.End - 1, sp.Start)
                    If pos >= 0 AndAlso pos < _text.Length AndAlso (_text(pos) = CharControlStart OrElse _text(pos) = CharControlEnd) Then
                        Edit(pos, pos + 1, String.Empty)
                    End If
                End If
            Next
            Return s
        End Function

        ''' <summary>
        ''' The text of [s, e) as Word's Range.Text shows it (without content control marks).
        ''' </summary>
        Friend Function VisibleText(s As Integer, e As Integer) As String
            s = Math.Max(0, Math.Min(s, _text.Length))
            e = Math.Max(s, Math.Min(e, _text.Length))
            Return _text.Substring(s, e - s).Replace(CStr(CharControlStart), String.Empty).Replace(CStr(CharControlEnd), String.Empty)
        End Function

        Friend Function SpansOf(kind As SpanKind, s As Integer, e As Integer) As List(Of TextSpan)
            Dim list As New List(Of TextSpan)
            For Each sp As TextSpan In _spans
                If sp.Kind = kind AndAlso sp.Start >= s AndAlso sp.End <= e Then list.Add(sp)
            Next
            list.Sort(Function(a, b) If(a.Start <> b.Start, a.Start.CompareTo(b.Start), b.End.CompareTo(a.End)))
            Return list
        End Function

        Friend Function ContentControlSpans(s As Integer, e As Integer) As List(Of TextSpan)
            Return SpansOf(SpanKind.ContentControl, s, e)
        End Function

        Friend Sub AddSpan(sp As TextSpan)
            _spans.Add(sp)
        End Sub

        ''' <summary>
        ''' Section bounds: each section runs up to and with its section break; the last one to the end.
        ''' </summary>
        Friend Function SectionBounds() As List(Of Integer())
            Dim list As New List(Of Integer())
            Dim start As Integer = 0
            For Each sp As TextSpan In SpansOf(SpanKind.SectionBreak, 0, _text.Length)
                list.Add(New Integer() {start, sp.End})
                start = sp.End
            Next
            list.Add(New Integer() {start, _text.Length})
            Return list
        End Function

        ''' <summary>
        ''' Paragraph bounds: each paragraph runs up to and with its mark (a cell end Chr(13) &amp;
        ''' Chr(7) or a section break ends one too).
        ''' </summary>
        Friend Function ParagraphBounds() As List(Of Integer())
            Dim list As New List(Of Integer())
            Dim breaks As New HashSet(Of Integer)
            For Each sp As TextSpan In _spans
                If sp.Kind = SpanKind.SectionBreak Then breaks.Add(sp.Start)
            Next
            Dim start As Integer = 0
            Dim p As Integer = 0
            While p < _text.Length
                Dim c As Char = _text(p)
                If c = CharPara Then
                    Dim e As Integer = p + 1
                    If e < _text.Length AndAlso _text(e) = CharCellEnd Then e += 1
                    list.Add(New Integer() {start, e})
                    start = e
                    p = e
                ElseIf breaks.Contains(p) Then
                    list.Add(New Integer() {start, p + 1})
                    start = p + 1
                    p += 1
                Else
                    p += 1
                End If
            End While
            If start < _text.Length Then list.Add(New Integer() {start, _text.Length})
            Return list
        End Function

        ''' <summary>
        ''' Per character: hidden (style or direct font) and bold, as the layout needs them.
        ''' </summary>
        Friend Sub CharFormats(ByRef hidden As Boolean(), ByRef bold As Boolean())
            Dim len As Integer = _text.Length
            Dim paraStyle(len - 1) As String
            Dim charStyle(len - 1) As String
            Dim directHidden(len - 1) As Integer?
            Dim directBold(len - 1) As Integer?
            For Each sp As TextSpan In _spans
                If sp.Kind <> SpanKind.Format Then Continue For
                Dim run As FormatRun = CType(sp.Item, FormatRun)
                For p As Integer = Math.Max(0, sp.Start) To Math.Min(len, sp.End) - 1
                    If run.StyleName IsNot Nothing Then
                        If run.IsParagraphStyle Then paraStyle(p) = run.StyleName Else charStyle(p) = run.StyleName
                    End If
                    If run.Hidden.HasValue Then directHidden(p) = run.Hidden
                    If run.Bold.HasValue Then directBold(p) = run.Bold
                Next
            Next
            ReDim hidden(len - 1)
            ReDim bold(len - 1)
            For p As Integer = 0 To len - 1
                hidden(p) = ResolveFlag(directHidden(p), charStyle(p), paraStyle(p), Function(st) st._hidden)
                bold(p) = ResolveFlag(directBold(p), charStyle(p), paraStyle(p), Function(st) st._bold)
            Next
        End Sub

        Private Function ResolveFlag(direct As Integer?, charStyle As String, paraStyle As String, flag As Func(Of Style, Integer?)) As Boolean
            If direct.HasValue Then Return direct.Value <> 0
            For Each name As String In New String() {charStyle, paraStyle}
                If name IsNot Nothing Then
                    Dim st As Style = _styles.Find(name)
                    If st IsNot Nothing AndAlso flag(st).HasValue Then Return flag(st).Value <> 0
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Lays formatting on [s, e); a paragraph style covers the whole paragraphs it touches.
        ''' </summary>
        Friend Sub ApplyFormat(s As Integer, e As Integer, run As FormatRun)
            If run.IsParagraphStyle Then
                Dim ps As Integer = s
                Dim pe As Integer = e
                For Each b As Integer() In ParagraphBounds()
                    If b(1) > s AndAlso b(0) <= s Then ps = b(0)
                    If b(0) < Math.Max(e, s + 1) AndAlso b(1) >= e Then pe = Math.Max(pe, b(1))
                Next
                s = ps
                e = pe
            End If
            If e <= s Then Return
            AddSpan(New TextSpan With {.Start = s, .End = e, .Kind = SpanKind.Format, .Item = run})
        End Sub

        ''' <summary>
        ''' The paragraph style at a position, or Nothing for Normal.
        ''' </summary>
        Friend Function StyleAt(pos As Integer) As String
            Dim name As String = Nothing
            For Each sp As TextSpan In _spans
                If sp.Kind = SpanKind.Format AndAlso sp.Start <= pos AndAlso pos < sp.End Then
                    Dim run As FormatRun = CType(sp.Item, FormatRun)
                    If run.StyleName IsNot Nothing Then name = run.StyleName
                End If
            Next
            Return name
        End Function

        ''' <summary>
        ''' Direct font values over [s, e): True (-1), False (0) or wdUndefined (9999999) when mixed.
        ''' </summary>
        Friend Function FlagOver(s As Integer, e As Integer, isBold As Boolean) As Integer
            Dim hidden As Boolean() = Nothing
            Dim bold As Boolean() = Nothing
            CharFormats(hidden, bold)
            Dim flags As Boolean() = If(isBold, bold, hidden)
            If e <= s Then e = s + 1
            Dim anyTrue As Boolean
            Dim anyFalse As Boolean
            For p As Integer = Math.Max(0, s) To Math.Min(flags.Length, e) - 1
                If flags(p) Then anyTrue = True Else anyFalse = True
            Next
            If anyTrue AndAlso anyFalse Then Return 9999999
            Return If(anyTrue, -1, 0)
        End Function

        Friend Sub CopyStylesFrom(source As Document)
            _styles = source._styles.CloneFor()
        End Sub

        Friend Sub SetText(text As String)
            _text = text
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' A part of a document's text. Edits elsewhere move it, as in Word.
    ''' </summary>
    Public Class Range
        Private ReadOnly _doc As Document
        Private ReadOnly _span As New TextSpan

        Friend Sub New(doc As Document, start As Integer, [end] As Integer)
            _doc = doc
            SetBounds(start, [end])
            doc.RegisterRange(Me)
        End Sub

        Private Sub SetBounds(start As Integer, [end] As Integer)
            Dim len As Integer = _doc._text.Length
            start = Math.Max(0, Math.Min(start, len))
            [end] = Math.Max(0, Math.Min([end], len))
            If [end] < start Then [end] = start
            _span.Start = start
            _span.End = [end]
        End Sub

        Friend Sub AdjustFor(s As Integer, e As Integer, n As Integer)
            _span.Adjust(s, e, n)
            _span.Deleted = False
        End Sub

        Public ReadOnly Property Document As Document
            Get
                Return _doc
            End Get
        End Property

        Public Property Start As Integer
            Get
                Return _span.Start
            End Get
            Set(value As Integer)
                SetBounds(value, Math.Max(value, _span.End))
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return _span.End
            End Get
            Set(value As Integer)
                SetBounds(Math.Min(value, _span.Start), value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return _doc.VisibleText(_span.Start, _span.End)
            End Get
            Set(value As String)
                value = Document.NormalizeText(value)
                Dim s As Integer = _doc.Edit(_span.Start, _span.End, value, Me)
                SetBounds(s, s + value.Length)
            End Set
        End Property

        Public Sub SetRange(Start As Integer, [End] As Integer)
            SetBounds(Start, [End])
        End Sub

        Public Sub Collapse(Optional Direction As Object = Nothing)
            If Direction IsNot Nothing AndAlso CInt(Direction) = WdCollapseDirection.wdCollapseEnd Then
                SetBounds(_span.End, _span.End)
            Else
                SetBounds(_span.Start, _span.Start)
            End If
        End Sub

        Public Function Duplicate() As Range
            Return New Range(_doc, _span.Start, _span.End)
        End Function

        ''' <summary>
        ''' Adds the text at the end; the range grows to hold it.
        ''' </summary>
        Public Sub InsertAfter(Text As String)
            Text = Document.NormalizeText(Text)
            Dim oldStart As Integer = _span.Start
            Dim p As Integer = _doc.Edit(_span.End, _span.End, Text, Me)
            SetBounds(Math.Min(oldStart, p), p + Text.Length)
        End Sub

        Public Sub InsertParagraphAfter()
            InsertAfter(CStr(Document.CharPara))
        End Sub

        ''' <summary>
        ''' Deletes the text of the range and returns the number of characters deleted.
        ''' </summary>
        Public Function Delete(Optional Unit As Object = Nothing, Optional Count As Object = Nothing) As Integer
            Dim before As Integer = _doc._text.Length
            ' Unit and Count are ignored, so a collapsed range deletes nothing and returns 0; in
            ' that case Word deletes the next character.
            Dim s As Integer = _doc.Edit(_span.Start, _span.End, String.Empty, Me)
            SetBounds(s, s)
            Return before - _doc._text.Length
        End Function

        Public Property Bold As Integer
            Get
                Return _doc.FlagOver(_span.Start, _span.End, True)
            End Get
            Set(value As Integer)
                ' The value is stored as given, so wdToggle (9999998) is not resolved against the
                ' current state. Because ResolveFlag treats any nonzero value as on, it later
                ' reads as bold, whereas Word flips the current bold.
                _doc.ApplyFormat(_span.Start, _span.End, New FormatRun With {.Bold = value})
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        ''' <summary>
        ''' The style at the range's start; set it with a Style or a style name.
        ''' </summary>
        Public Property Style As Object
            Get
                Dim name As String = _doc.StyleAt(_span.Start)
                If name Is Nothing Then Return _doc.Styles.Find("Normal")
                Return _doc.Styles.Find(name)
            End Get
            Set(value As Object)
                Dim st As Style
                If TypeOf value Is Style Then
                    st = CType(value, Style)
                Else
                    st = _doc.Styles(value)
                End If
                Dim isParagraph As Boolean = st.Type <> WdStyleType.wdStyleTypeCharacter
                _doc.ApplyFormat(_span.Start, _span.End, New FormatRun With {.StyleName = st.NameLocal, .IsParagraphStyle = isParagraph})
            End Set
        End Property

        ''' <summary>
        ''' Page, section and table facts of the range's end, laid out as WordLayout does.
        ''' </summary>
        Public ReadOnly Property Information(Type As WdInformation) As Object
            Get
                Select Case Type
                    Case WdInformation.wdActiveEndPageNumber, WdInformation.wdActiveEndAdjustedPageNumber
                        Return WordLayout.PageOf(WordLayout.Paginate(_doc), _span.End)
                    Case WdInformation.wdNumberOfPagesInDocument
                        Return WordLayout.Paginate(_doc).Count
                    Case WdInformation.wdActiveEndSectionNumber
                        Dim i As Integer = 0
                        For Each b As Integer() In _doc.SectionBounds()
                            i += 1
                            If _span.End < b(1) Then Return i
                        Next
                        Return i
                    Case WdInformation.wdFirstCharacterLineNumber
                        Return WordLayout.LineOf(WordLayout.Paginate(_doc), _span.Start)
                    Case WdInformation.wdWithInTable
                        For Each sp As TextSpan In _doc._spans
                            If sp.Kind = SpanKind.Table AndAlso sp.Start <= _span.Start AndAlso _span.End <= sp.End Then Return True
                        Next
                        Return False
                    Case Else
                        ' Word answers many more WdInformation values; this stub only knows the
                        ' cases listed above.
                        Throw New NotSupportedException("Information(" & CInt(Type) & ") is not known to the Word stand-in.")
                End Select
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(_doc, _span.Start, _span.End)
            End Get
        End Property

        Public ReadOnly Property ContentControls As ContentControls
            Get
                Return New ContentControls(_doc, _doc.ContentControlSpans(_span.Start, _span.End))
            End Get
        End Property

        Public ReadOnly Property Paragraphs As Paragraphs
            Get
                Return New Paragraphs(_doc, _span.Start, _span.End)
            End Get
        End Property

        Public ReadOnly Property Sections As Sections
            Get
                Return New Sections(_doc, _span.Start, _span.End)
            End Get
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(_doc, _span.Start, _span.End)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Font of a range (direct formatting) or of a style.
    ''' </summary>
    Public Class Font
        Private ReadOnly _range As Range
        Private ReadOnly _style As Style

        Friend Sub New(range As Range)
            _range = range
        End Sub

        Friend Sub New(style As Style)
            _style = style
        End Sub

        Public Property Hidden As Integer
            Get
                If _style IsNot Nothing Then Return If(_style._hidden.GetValueOrDefault() <> 0, -1, 0)
                Return _range.Document.FlagOver(_range.Start, _range.End, False)
            End Get
            Set(value As Integer)
                If _style IsNot Nothing Then
                    _style._hidden = value
                Else
                    _range.Document.ApplyFormat(_range.Start, _range.End, New FormatRun With {.Hidden = value})
                End If
            End Set
        End Property

        Public Property Bold As Integer
            Get
                If _style IsNot Nothing Then Return If(_style._bold.GetValueOrDefault() <> 0, -1, 0)
                Return _range.Document.FlagOver(_range.Start, _range.End, True)
            End Get
            Set(value As Integer)
                If _style IsNot Nothing Then
                    _style._bold = value
                Else
                    _range.Document.ApplyFormat(_range.Start, _range.End, New FormatRun With {.Bold = value})
                End If
            End Set
        End Property

        Public Property Name As String
            Get
                If _style IsNot Nothing Then Return _style._fontName
                ' The range's Name always gives WordPdf.FontFamilyName and ignores a FontName set
                ' through the setter below. Word reports the range's actual font, or an empty
                ' string when the fonts are mixed.
                Return WordPdf.FontFamilyName
            End Get
            Set(value As String)
                If _style IsNot Nothing Then
                    _style._fontName = value
                Else
                    _range.Document.ApplyFormat(_range.Start, _range.End, New FormatRun With {.FontName = value})
                End If
            End Set
        End Property
    End Class

#Region "Paragraphs and sections"

    Public Class Paragraph
        Private ReadOnly _range As Range

        Friend Sub New(doc As Document, start As Integer, [end] As Integer)
            _range = New Range(doc, start, [end])
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return _range.Duplicate()
            End Get
        End Property
    End Class

    Public Class Paragraphs
        Private ReadOnly _items As New List(Of Paragraph)

        Friend Sub New(doc As Document, s As Integer, e As Integer)
            For Each b As Integer() In doc.ParagraphBounds()
                If b(1) > s AndAlso (b(0) < e OrElse (s = e AndAlso b(0) <= s)) Then _items.Add(New Paragraph(doc, b(0), b(1)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Paragraph
            Get
                Return _items(Index - 1)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A section: its text up to and with its section break.
    ''' </summary>
    Public Class Section
        Private ReadOnly _doc As Document
        Private ReadOnly _range As Range

        Friend Sub New(doc As Document, start As Integer, [end] As Integer)
            _doc = doc
            _range = New Range(doc, start, [end])
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return _range.Duplicate()
            End Get
        End Property

        Public ReadOnly Property Headers As HeadersFooters
            Get
                Return New HeadersFooters(_doc, True)
            End Get
        End Property

        Public ReadOnly Property Footers As HeadersFooters
            Get
                Return New HeadersFooters(_doc, False)
            End Get
        End Property
    End Class

    Public Class Sections
        Implements IEnumerable(Of Section)
        Private ReadOnly _items As New List(Of Section)

        Friend Sub New(doc As Document, s As Integer, e As Integer)
            For Each b As Integer() In doc.SectionBounds()
                If b(1) > s AndAlso (b(0) < e OrElse (s = e AndAlso b(0) <= s)) Then _items.Add(New Section(doc, b(0), b(1)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Section
            Get
                Return _items(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Section) Implements IEnumerable(Of Section).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' A header or footer: a story of its own (the stand-in keeps one per kind for the document).
    ''' </summary>
    Public Class HeaderFooter
        Private ReadOnly _story As Document

        Friend Sub New(story As Document)
            _story = story
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return _story.Content
            End Get
        End Property
    End Class

    Public Class HeadersFooters
        Private ReadOnly _doc As Document
        Private ReadOnly _isHeader As Boolean

        Friend Sub New(doc As Document, isHeader As Boolean)
            _doc = doc
            _isHeader = isHeader
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return 3
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As WdHeaderFooterIndex) As HeaderFooter
            Get
                Return _doc.HeaderFooterFor(_isHeader, Index)
            End Get
        End Property
    End Class

#End Region

#Region "Fields"

    ''' <summary>
    ''' A field; its result is the text the span holds (a merge field shows «Name»).
    ''' </summary>
    Public Class Field
        Private ReadOnly _doc As Document
        Friend ReadOnly _span As TextSpan
        Private ReadOnly _type As WdFieldType
        Friend ReadOnly MergeFieldName As String
        Private ReadOnly _code As String

        Friend Sub New(doc As Document, span As TextSpan, type As WdFieldType, codeOrName As String)
            _doc = doc
            _span = span
            _type = type
            If type = WdFieldType.wdFieldMergeField Then
                MergeFieldName = codeOrName
                _code = " MERGEFIELD " & If(codeOrName.Contains(" "), """" & codeOrName & """", codeOrName) & " "
            Else
                _code = " " & codeOrName & " "
            End If
        End Sub

        ''' <summary>
        ''' The same field in another document (used when a merge copies the text).
        ''' </summary>
        Friend Function CopyFor(doc As Document, span As TextSpan) As Field
            If _type = WdFieldType.wdFieldMergeField Then Return New Field(doc, span, _type, MergeFieldName)
            Return New Field(doc, span, _type, _code.Trim())
        End Function

        Public ReadOnly Property Type As WdFieldType
            Get
                Return _type
            End Get
        End Property

        Public Sub Delete()
            If Not _span.Deleted Then _doc.Edit(_span.Start, _span.End, String.Empty)
        End Sub
    End Class

    Public Class Fields
        Implements IEnumerable(Of Field)
        Private ReadOnly _doc As Document
        Private ReadOnly _items As New List(Of Field)

        Friend Sub New(doc As Document, s As Integer, e As Integer)
            _doc = doc
            For Each sp As TextSpan In doc.SpansOf(SpanKind.Field, s, e)
                _items.Add(CType(sp.Item, Field))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Field
            Get
                Return _items(Index - 1)
            End Get
        End Property

        ''' <summary>
        ''' Puts a field in place of the range. A merge field (wdFieldMergeField with the field name as
        ''' Text, or wdFieldEmpty with "MERGEFIELD Name") shows «Name».
        ''' </summary>
        Public Function Add(Range As Range, Optional Type As Object = Nothing, Optional Text As Object = Nothing, Optional PreserveFormatting As Object = Nothing) As Field
            Dim fieldType As WdFieldType = If(Type Is Nothing, WdFieldType.wdFieldEmpty, CType(CInt(Type), WdFieldType))
            Dim code As String = If(Text Is Nothing, String.Empty, CStr(Text)).Trim()
            If fieldType = WdFieldType.wdFieldEmpty Then
                Dim m As Match = Regex.Match(code, "^MERGEFIELD\s+(""([^""]+)""|(\S+))", RegexOptions.IgnoreCase)
                If m.Success Then
                    fieldType = WdFieldType.wdFieldMergeField
                    code = m.Groups(1).Value
                End If
            End If
            If fieldType = WdFieldType.wdFieldMergeField Then
                code = Regex.Replace(code, "\\\*\s*MERGEFORMAT", String.Empty, RegexOptions.IgnoreCase).Trim().Trim(""""c)
                Return AddMergeField(_doc, Range, code)
            End If
            ' A field other than a merge field gets an empty result in this stub; Word evaluates
            ' the field code on insertion and shows its result.
            Dim sp As New TextSpan With {.Kind = SpanKind.Field}
            Dim s As Integer = _doc.Edit(Range.Start, Range.End, String.Empty)
            sp.Start = s
            sp.End = s
            Dim f As New Field(_doc, sp, fieldType, code)
            sp.Item = f
            _doc.AddSpan(sp)
            Return f
        End Function

        Friend Shared Function AddMergeField(doc As Document, range As Range, name As String) As Field
            Dim display As String = "«" & name & "»"
            Dim s As Integer = doc.Edit(range.Start, range.End, display)
            Dim sp As New TextSpan With {.Start = s, .End = s + display.Length, .Kind = SpanKind.Field}
            Dim f As New Field(doc, sp, WdFieldType.wdFieldMergeField, name)
            sp.Item = f
            doc.AddSpan(sp)
            If doc.MailMerge.MainDocumentType = WdMailMergeMainDocType.wdNotAMergeDocument Then
                doc.MailMerge.MainDocumentType = WdMailMergeMainDocType.wdFormLetters
            End If
            Return f
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Field) Implements IEnumerable(Of Field).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

#End Region

#Region "Content controls"

    ''' <summary>
    ''' A content control: its Range is the text between its two marks.
    ''' </summary>
    Public Class ContentControl
        Private Shared ReadOnly _random As New Random()
        Private ReadOnly _doc As Document
        Friend ReadOnly _span As TextSpan
        Private ReadOnly _id As String

        Friend Sub New(doc As Document, span As TextSpan, type As WdContentControlType)
            _doc = doc
            _span = span
            Me.Type = type
            SyncLock _random
                _id = CStr(CLng(_random.Next(1, Integer.MaxValue)) * 2 + _random.Next(0, 2))
            End SyncLock
        End Sub

        Friend Function CopyFor(doc As Document, span As TextSpan) As ContentControl
            Return New ContentControl(doc, span, Type) With {.Tag = Tag, .Title = Title}
        End Function

        Public ReadOnly Property ID As String
            Get
                Return _id
            End Get
        End Property

        Public Property Tag As String = String.Empty
        Public Property Title As String = String.Empty
        Public Property Type As WdContentControlType

        Public ReadOnly Property Range As Range
            Get
                If _span.Deleted Then Throw New InvalidOperationException("The content control has been deleted.")
                Return New Range(_doc, _span.Start + 1, _span.End - 1)
            End Get
        End Property

        ''' <summary>
        ''' Removes the control; its text stays unless DeleteContents is True.
        ''' </summary>
        Public Sub Delete(Optional DeleteContents As Boolean = False)
            If _span.Deleted Then Return
            If DeleteContents Then
                _doc.Edit(_span.Start, _span.End, String.Empty)
            Else
                _doc._spans.Remove(_span)
                _span.Deleted = True
                Dim s As Integer = _span.Start
                Dim e As Integer = _span.End
                _doc.Edit(e - 1, e, String.Empty)
                _doc.Edit(s, s + 1, String.Empty)
            End If
        End Sub
    End Class

    Public Class ContentControls
        Implements IEnumerable(Of ContentControl)
        Private ReadOnly _doc As Document
        Private ReadOnly _items As New List(Of ContentControl)

        Friend Sub New(doc As Document, spans As List(Of TextSpan))
            _doc = doc
            For Each sp As TextSpan In spans
                _items.Add(CType(sp.Item, ContentControl))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By position (1-based) or by ID.</summary>
        Default Public ReadOnly Property Item(Index As Object) As ContentControl
            Get
                If TypeOf Index Is String Then
                    Return _items.First(Function(c) c.ID = CStr(Index))
                End If
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Puts a content control around the range (an empty one where it is collapsed); without a
        ''' range at the selection.
        ''' </summary>
        Public Function Add(Optional Type As WdContentControlType = WdContentControlType.wdContentControlRichText, Optional Range As Object = Nothing) As ContentControl
            Dim rng As Range = If(Range Is Nothing, _doc._selection, CType(Range, Range))
            Dim s As Integer = rng.Start
            Dim e As Integer = Math.Max(s, rng.End)
            Dim last As Integer = _doc._text.Length - 1
            If e > last Then e = last
            If s > e Then s = e
            _doc.Edit(e, e, CStr(Document.CharControlEnd))
            _doc.Edit(s, s, CStr(Document.CharControlStart))
            Dim sp As New TextSpan With {.Start = s, .End = e + 2, .Kind = SpanKind.ContentControl}
            Dim cc As New ContentControl(_doc, sp, Type)
            sp.Item = cc
            _doc.AddSpan(sp)
            Return cc
        End Function

        Public Function GetEnumerator() As IEnumerator(Of ContentControl) Implements IEnumerable(Of ContentControl).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

#End Region

#Region "Variables"

    Public Class Variable
        Private ReadOnly _owner As Variables

        Friend Sub New(owner As Variables, name As String, value As String)
            _owner = owner
            Me.Name = name
            Me.Value = value
        End Sub

        Public ReadOnly Property Name As String
        Public Property Value As String

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    ''' <summary>
    ''' Document variables, listed by name as Word lists them.
    ''' </summary>
    Public Class Variables
        Implements IEnumerable(Of Variable)
        Private ReadOnly _items As New List(Of Variable)

        Friend Sub New()
        End Sub

        Friend Function Sorted() As List(Of Variable)
            Return _items.OrderBy(Function(v) v.Name, StringComparer.OrdinalIgnoreCase).ToList()
        End Function

        Friend Sub Remove(v As Variable)
            _items.Remove(v)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By name or by position (1-based); a name not there fails as in Word.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Variable
            Get
                If TypeOf Index Is String Then
                    Dim v As Variable = _items.FirstOrDefault(Function(x) String.Compare(x.Name, CStr(Index), True) = 0)
                    ' Word reports a missing variable with a COMException; this stub throws
                    ' ArgumentException.
                    If v Is Nothing Then Throw New ArgumentException("The document has no variable " & CStr(Index) & ".")
                    Return v
                End If
                Return Sorted()(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Name As String, Optional Value As Object = Nothing) As Variable
            If _items.Any(Function(x) String.Compare(x.Name, Name, True) = 0) Then
                ' Word reports a duplicate variable name with a COMException; this stub throws
                ' ArgumentException.
                Throw New ArgumentException("The document already has a variable " & Name & ".")
            End If
            Dim v As New Variable(Me, Name, If(Value Is Nothing, String.Empty, CStr(Value)))
            _items.Add(v)
            Return v
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Variable) Implements IEnumerable(Of Variable).GetEnumerator
            Return Sorted().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

#End Region

#Region "Styles"

    Public Class Style
        Private ReadOnly _owner As Styles
        Friend _hidden As Integer?
        Friend _bold As Integer?
        Friend _fontName As String

        Friend Sub New(owner As Styles, name As String, type As WdStyleType, builtIn As Boolean)
            _owner = owner
            NameLocal = name
            Me.Type = type
            Me.BuiltIn = builtIn
            ParagraphFormat = New ParagraphFormat()
        End Sub

        Friend Function CloneFor(owner As Styles) As Style
            Return New Style(owner, NameLocal, Type, BuiltIn) With {._hidden = _hidden, ._bold = _bold, ._fontName = _fontName,
                .AutomaticallyUpdate = AutomaticallyUpdate,
                .NoSpaceBetweenParagraphsOfSameStyle = NoSpaceBetweenParagraphsOfSameStyle}
        End Function

        Public Property NameLocal As String
        Public ReadOnly Property Type As WdStyleType
        Public ReadOnly Property BuiltIn As Boolean
        Public Property AutomaticallyUpdate As Boolean
        Public Property NoSpaceBetweenParagraphsOfSameStyle As Boolean
        Public ReadOnly Property ParagraphFormat As ParagraphFormat

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public Sub Delete()
            If BuiltIn Then Throw New InvalidOperationException("A built-in style cannot be deleted.")
            _owner.Remove(Me)
        End Sub
    End Class

    Public Class ParagraphFormat
        Public ReadOnly Property TabStops As New TabStops()
    End Class

    Public Class TabStops
        Private _count As Integer

        Public ReadOnly Property Count As Integer
            Get
                Return _count
            End Get
        End Property

        Public Sub ClearAll()
            _count = 0
        End Sub
    End Class

    ''' <summary>
    ''' The document's styles: Word's Normal paragraph style and Default Paragraph Font, plus those added.
    ''' </summary>
    Public Class Styles
        Implements IEnumerable(Of Style)
        Private ReadOnly _items As New List(Of Style)

        Friend Sub New()
            ' In other languages, Word gives these built-in styles localized names in NameLocal.
            ' This stub always uses the English names, unlike NextName, which follows the UI
            ' language.
            _items.Add(New Style(Me, "Normal", WdStyleType.wdStyleTypeParagraph, True))
            _items.Add(New Style(Me, "Default Paragraph Font", WdStyleType.wdStyleTypeCharacter, True))
        End Sub

        Private Sub New(source As Styles)
            For Each st As Style In source._items
                _items.Add(st.CloneFor(Me))
            Next
        End Sub

        Friend Function CloneFor() As Styles
            Return New Styles(Me)
        End Function

        Friend Function Find(name As String) As Style
            Return _items.FirstOrDefault(Function(s) String.Compare(s.NameLocal, name, True) = 0)
        End Function

        Friend Sub Remove(st As Style)
            _items.Remove(st)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By name, by position (1-based) or wdStyleNormal (-1).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Style
            Get
                If TypeOf Index Is String Then
                    Dim st As Style = Find(CStr(Index))
                    ' Word reports an unknown style name with a COMException; this stub throws
                    ' ArgumentException.
                    If st Is Nothing Then Throw New ArgumentException("The document has no style " & CStr(Index) & ".")
                    Return st
                End If
                Dim i As Integer = CInt(Index)
                ' Only wdStyleNormal (-1) is mapped. Word accepts every negative WdBuiltinStyle
                ' constant, such as wdStyleHeading1 (-2), which fails here as a list index.
                If i = -1 Then Return Find("Normal")
                Return _items(i - 1)
            End Get
        End Property

        Public Function Add(Name As String, Optional Type As Object = Nothing) As Style
            If Find(Name) IsNot Nothing Then Throw New ArgumentException("The style " & Name & " exists already.")
            Dim st As New Style(Me, Name, If(Type Is Nothing, WdStyleType.wdStyleTypeParagraph, CType(CInt(Type), WdStyleType)), False)
            _items.Add(st)
            Return st
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Style) Implements IEnumerable(Of Style).GetEnumerator
            Return _items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

#End Region

#Region "Tables"

    ''' <summary>
    ''' A table: each cell's text ends with Chr(13) &amp; Chr(7), each row with one more Chr(13) &amp; Chr(7).
    ''' </summary>
    Public Class Table
        Private ReadOnly _doc As Document
        Friend ReadOnly _span As TextSpan
        Friend ReadOnly _rows As New List(Of TextSpan)
        Friend ReadOnly _cells As New List(Of List(Of TextSpan))

        Friend Sub New(doc As Document, span As TextSpan)
            _doc = doc
            _span = span
        End Sub

        ''' <summary>
        ''' The same table in another document, its spans taken from the copy map.
        ''' </summary>
        Friend Function CopyFor(doc As Document, span As TextSpan, map As Dictionary(Of TextSpan, TextSpan)) As Table
            Dim t As New Table(doc, span)
            For Each r As TextSpan In _rows
                t._rows.Add(map(r))
            Next
            For Each row As List(Of TextSpan) In _cells
                t._cells.Add(row.Select(Function(c) map(c)).ToList())
            Next
            Return t
        End Function

        Public ReadOnly Property Range As Range
            Get
                Return New Range(_doc, _span.Start, _span.End)
            End Get
        End Property

        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return New Cell(_doc, _cells(Row - 1)(Column - 1))
        End Function

        Public ReadOnly Property Rows As Rows
            Get
                Return New Rows(_doc, Me)
            End Get
        End Property

        Public ReadOnly Property Columns As Columns
            Get
                Return New Columns(If(_cells.Count > 0, _cells(0).Count, 0))
            End Get
        End Property
    End Class

    Public Class Cell
        Private ReadOnly _doc As Document
        Private ReadOnly _span As TextSpan

        Friend Sub New(doc As Document, span As TextSpan)
            _doc = doc
            _span = span
        End Sub

        ''' <summary>The cell's text without its end mark.</summary>
        Public ReadOnly Property Range As Range
            Get
                ' Word's Cell.Range includes the end-of-cell mark Chr(13) & Chr(7); this stub
                ' leaves those two characters out.
                Return New Range(_doc, _span.Start, _span.End - 2)
            End Get
        End Property
    End Class

    Public Class Row
        Private ReadOnly _doc As Document
        Private ReadOnly _span As TextSpan

        Friend Sub New(doc As Document, span As TextSpan)
            _doc = doc
            _span = span
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return New Range(_doc, _span.Start, _span.End)
            End Get
        End Property
    End Class

    Public Class Rows
        Private ReadOnly _items As New List(Of Row)

        Friend Sub New(doc As Document, table As Table)
            For i As Integer = 0 To table._rows.Count - 1
                _items.Add(New Row(doc, table._rows(i)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Row
            Get
                Return _items(Index - 1)
            End Get
        End Property
    End Class

    Public Class Columns
        Friend Sub New(count As Integer)
            Me.Count = count
        End Sub

        Public ReadOnly Property Count As Integer
    End Class

    Public Class Tables
        Private ReadOnly _doc As Document
        Private ReadOnly _items As New List(Of Table)

        Friend Sub New(doc As Document, s As Integer, e As Integer)
            _doc = doc
            For Each sp As TextSpan In doc._spans
                If sp.Kind = SpanKind.Table AndAlso sp.End > s AndAlso sp.Start < Math.Max(e, s + 1) Then _items.Add(CType(sp.Item, Table))
            Next
            _items.Sort(Function(a, b) a._span.Start.CompareTo(b._span.Start))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Table
            Get
                Return _items(Index - 1)
            End Get
        End Property

        ''' <summary>
        ''' Puts an empty table of NumRows x NumColumns in place of the range.
        ''' </summary>
        Public Function Add(Range As Range, NumRows As Integer, NumColumns As Integer, Optional DefaultTableBehavior As Object = Nothing, Optional AutoFitBehavior As Object = Nothing) As Table
            Dim mark As String = Document.CharPara & Document.CharCellEnd
            Dim text As New StringBuilder()
            For r As Integer = 1 To NumRows
                For c As Integer = 1 To NumColumns + 1
                    text.Append(mark)
                Next
            Next
            ' DefaultTableBehavior and AutoFitBehavior are ignored in this stub, so the table gets
            ' no style or autofit as it would in Word.
            Dim s As Integer = _doc.Edit(Range.Start, Range.End, text.ToString())
            Dim tableSpan As New TextSpan With {.Start = s, .End = s + text.Length, .Kind = SpanKind.Table, .GrowAtStart = True}
            Dim t As New Table(_doc, tableSpan)
            tableSpan.Item = t
            Dim p As Integer = s
            For r As Integer = 1 To NumRows
                Dim rowSpan As New TextSpan With {.Start = p, .End = p + (NumColumns + 1) * 2, .Kind = SpanKind.Row, .GrowAtStart = True}
                Dim cells As New List(Of TextSpan)
                For c As Integer = 1 To NumColumns
                    Dim cellSpan As New TextSpan With {.Start = p, .End = p + 2, .Kind = SpanKind.Cell, .GrowAtStart = True}
                    cells.Add(cellSpan)
                    _doc.AddSpan(cellSpan)
                    p += 2
                Next
                _doc.AddSpan(New TextSpan With {.Start = p, .End = p + 2, .Kind = SpanKind.RowEnd})
                p += 2
                t._rows.Add(rowSpan)
                t._cells.Add(cells)
                _doc.AddSpan(rowSpan)
            Next
            _doc.AddSpan(tableSpan)
            Return t
        End Function
    End Class

#End Region

#Region "Tables of contents and shapes (a text document holds none)"

    Public Class TableOfContents
        Private Sub New()
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return Nothing
            End Get
        End Property
    End Class

    Public Class TablesOfContents
        Private ReadOnly _items As New List(Of TableOfContents)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As TableOfContents
            Get
                Return _items(Index - 1)
            End Get
        End Property
    End Class

    Public Class TextFrame
        Friend Sub New(textRange As Range)
            Me.TextRange = textRange
        End Sub

        Public ReadOnly Property TextRange As Range
    End Class

    Public Class Shape
        Friend Sub New(type As MsoShapeType, textFrame As TextFrame)
            Me.Type = type
            Me.TextFrame = textFrame
        End Sub

        Public ReadOnly Property Type As MsoShapeType
        Public ReadOnly Property TextFrame As TextFrame
    End Class

    Public Class Shapes
        Implements IEnumerable(Of Shape)
        Private ReadOnly _items As New List(Of Shape)

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Shape
            Get
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Shape) Implements IEnumerable(Of Shape).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

#End Region

End Namespace
