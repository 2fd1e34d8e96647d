Imports System.IO
Imports Microsoft.Office.Interop.Word
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class clsMailmergeDocument
    ''' <summary>
    ''' Document the instance works on. The merge execution and the PDF export both read it, so the
    ''' export uses whatever document is set when CreatePdfFilesFromMailMergeDocument runs.
    ''' </summary>
    Private _doc As Word.Document
    Private _MessageNoMailMergeDocument As String = My.Resources.clsMailmergeDocumentStrings.MessageNoMailMergeDocument
    ''' <summary>
    ''' GetPdfFilename sets this on every call and the export loop reads it right afterwards. False
    ''' means an existing file is kept under the skip option.
    ''' </summary>
    Private _CreateNewPdfFile As Boolean
    ''' <summary>
    ''' Cached date text, filled from the first system-date placeholder met. It is reused for every
    ''' later file and every later date placeholder of this instance, so one run uses a single date
    ''' string.
    ''' </summary>
    Private _SystemDateString As String
    Private Const _cStylename As String = "FV_SelvevikSerienbriefPdf"
    ''' <summary>
    ''' Tag used to find the content control holding the required field list. Prepare checks for it
    ''' so the control is added only once.
    ''' </summary>
    Private Const _cContentControlNameFields As String = "SelvevikSerienbriefPdfFields"
    Private Const _cDocumentVariableDirectory As String = "SelvevikSerienbriefPdfDirectory"
    Private Const _cDocumentVariableFields As String = "SelvevikSerienbriefPdfFields"
    Private Const _cSemicolon As String = ";"
    Private Const _cDelimiterControlRangeText As String = "|"
    Private Const _cUnderscore As String = "_"
    Private Const _cExtensionPdf As String = ".pdf"
    Private Const _cCloseTag As String = ">"
    Private Const _cOpenTag As String = "<"
    Private Const _cSystemDatePrefix As String = "SD_"
    ''' <summary>
    ''' Limit checked against the full path (directory plus file name), not against the name alone.
    ''' </summary>
    Private Const _cMaxLengthFilename As Integer = 255

    ''' <summary>
    ''' Raised once per section inside the record range, carrying the running count of sections that
    ''' had content.
    ''' </summary>
    Public Event SectionChecked(Counter As Integer)

    Public Property doc As Word.Document
        Get
            Return _doc
        End Get
        Set(value As Word.Document)
            _doc = value
        End Set
    End Property

    ''' <summary>
    ''' Order matters here: field values of a section are looked up by their position in this list.
    ''' </summary>
    Public Property RequiredMailMergeFields As List(Of String)
    Public Property MailMergeFieldsForSerienmail As List(Of String)
    Public Property FromRecord As Integer
    Public Property ToRecord As Integer
    Public Property IsCurrentRecord As Boolean
    Public Property IsAllRecords As Boolean
    ''' <summary>
    ''' Set by CreateNewMailMergeDocument to the merge result; PrepareNewMailMergeDocument writes
    ''' document variables into it.
    ''' </summary>
    Public Property MailMergeDocument As Word.Document
    Public Property Directory As String
    Public Property Filename As String
    ''' <summary>
    ''' When Nothing, the export falls back to fixed default PDF options.
    ''' </summary>
    Public Property OptionsPdfFile As clsOptionsPdfFile
    Public Property ShowPdfFile As Boolean
    ''' <summary>
    ''' Placeholder names without angle brackets; each is replaced where it appears as &lt;Name&gt;
    ''' in Directory.
    ''' </summary>
    Public Property PlaceholdersDirectory As List(Of String)
    ''' <summary>
    ''' Same as for the directory, but entries starting with the system-date prefix are filled with
    ''' date text instead of a field value.
    ''' </summary>
    Public Property PlaceholdersFilename As List(Of String)
    Public Property WithSerienmail As Boolean
    ''' <summary>
    ''' Filled only when WithSerienmail is True; its required layout is described in the export
    ''' loop.
    ''' </summary>
    Public Property ValuesSerienmail As Object(,)
    ''' <summary>
    ''' Stored as the enum but exposed as Integer. GetPdfFilename treats any value other than
    ''' SkipFile or OverwriteFile as "append a number".
    ''' </summary>
    Private _OptionOverwrite As modDefinitions.enOverwriteFile
    Public Property OptionOverwrite As Integer
        Set(value As Integer)
            _OptionOverwrite = value
        End Set
        Get
            Return _OptionOverwrite
        End Get
    End Property
    ''' <summary>
    ''' Zero means no limit: all records are merged and every non-empty section in range is
    ''' exported.
    ''' </summary>
    Public Property MaxFiles As Integer
    Public Property InsertContentControlAtEndOfDocument As Boolean
    Private _CountPagesMainDocument As Integer
    ''' <summary>
    ''' Values of zero or less are stored as 1, so setting 0 or -3 both yield 1. The value is
    ''' written into the merged document as text.
    ''' </summary>
    Public Property CountPagesMainDocument As Integer
        Set(value As Integer)
            If value > 0 Then
                _CountPagesMainDocument = value
            Else
                _CountPagesMainDocument = 1
            End If
        End Set
        Get
            Return _CountPagesMainDocument
        End Get
    End Property
    Public Property CountSectionsMainDocument As Integer
    Private _ErrorMessage As String
    Public ReadOnly Property ErrorMessage As String
        Get
            Return _ErrorMessage
        End Get
    End Property
    ''' <summary>
    ''' These counters accumulate across calls; CreatePdfFilesFromMailMergeDocument never resets
    ''' them.
    ''' </summary>
    Private _CountFilesCreated As Integer
    Public ReadOnly Property CountFilesCreated As Integer
        Get
            Return _CountFilesCreated
        End Get
    End Property
    Private _CountSections As Integer
    Public ReadOnly Property CountSections As Integer
        Get
            Return _CountSections
        End Get
    End Property
    Private _CountFilesSkipped As Integer
    Public ReadOnly Property CountFilesSkipped As Integer
        Get
            Return _CountFilesSkipped
        End Get
    End Property
    Private _CountErrors As Integer
    Public ReadOnly Property CountErrors As Integer
        Get
            Return _CountErrors
        End Get
    End Property
    ''' <summary>
    ''' Sections of the record range shorter than ten characters: records the merge left empty,
    ''' which get no file (see CreatePdfFilesFromMailMergeDocument).
    ''' </summary>
    Private _CountExcludedRecords As Integer
    Public ReadOnly Property CountExcludedRecords As Integer
        Get
            Return _CountExcludedRecords
        End Get
    End Property
    Private _CountMissingValuesForPlaceholders As Integer
    Public ReadOnly Property CountMissingValuesForPlaceholders As Integer
        Get
            Return _CountMissingValuesForPlaceholders
        End Get
    End Property
    ''' <summary>
    ''' Created only when ShowPdfFile is True, otherwise it stays Nothing. Holds at most the first
    ''' three exported paths.
    ''' </summary>
    Private _PdfFilesToOpen As List(Of String)
    Public ReadOnly Property PdfFilesToOpen As List(Of String)
        Get
            Return _PdfFilesToOpen
        End Get
    End Property
    ''' <summary>
    ''' Replaced by a new list at the start of each export run. It gets one entry per skipped,
    ''' too-long or unresolved record.
    ''' </summary>
    Private _Messages As List(Of MessageModel)
    Public ReadOnly Property Messages As List(Of MessageModel)
        Get
            Return _Messages
        End Get
    End Property

    Public Sub New(ByRef doc As Word.Document)
        _doc = doc
    End Sub
    ''' <summary>
    ''' Returns True once the style check passes. Any failure is rethrown as a plain Exception that
    ''' carries only the original message.
    ''' </summary>
    Public Function Prepare() As Boolean
        Prepare = False
        Dim strMessageNoStyle As String = My.Resources.clsMailmergeDocumentStrings.MessageNoStyle
        Try
            If CheckStyle() Then
                If _RequiredMailMergeFields IsNot Nothing Then
                    ' The tag check keeps repeated calls from inserting a second field-list
                    ' control.
                    If Not ExistsContentControl(_cContentControlNameFields) Then
                        CreateContentControlForMailMergeFields(_cContentControlNameFields, _cStylename, _RequiredMailMergeFields)
                    End If
                End If
                Prepare = True
            Else
                _ErrorMessage = String.Format(strMessageNoStyle, _cStylename)
            End If
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Merges _doc into a new document and keeps the result in MailMergeDocument. The record span
    ''' comes from IsAllRecords, then IsCurrentRecord, then FromRecord to ToRecord, checked in that
    ''' order.
    ''' </summary>
    Public Function CreateNewMailMergeDocument() As Boolean
        CreateNewMailMergeDocument = False
        Dim objDataSource As Word.MailMergeDataSource
        Try
            With _doc.MailMerge
                .Destination = Word.WdMailMergeDestination.wdSendToNewDocument
                .SuppressBlankLines = True
                If _IsAllRecords Then
                    objDataSource = .DataSource
                    objDataSource.FirstRecord = 1
                    ' With MaxFiles set, merging all records stops at record MaxFiles; for
                    ' example, MaxFiles 5 merges records 1 to 5.
                    If _MaxFiles = 0 Then
                        objDataSource.LastRecord = WdMailMergeDefaultRecord.wdDefaultLastRecord
                    Else
                        objDataSource.LastRecord = _MaxFiles
                    End If
                    objDataSource = Nothing
                ElseIf _IsCurrentRecord Then
                    ' Current-record mode merges only the record shown in the main document.
                    With .DataSource
                        .FirstRecord = .ActiveRecord
                        .LastRecord = .ActiveRecord
                    End With
                Else
                    With .DataSource
                        .FirstRecord = _FromRecord
                        .LastRecord = _ToRecord
                    End With
                End If
                ' False runs the merge without pausing on errors.
                .Execute(False)
            End With
            ' Relies on Word making the merge result the active document right after Execute.
            _MailMergeDocument = Globals.ThisAddIn.Application.ActiveDocument
            CreateNewMailMergeDocument = True
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores the merged document's section count minus one. It then writes the field list and the
    ''' main document's page and section counts into the merged document as variables. Nothing
    ''' happens while MailMergeDocument is Nothing.
    ''' </summary>
    Public Sub PrepareNewMailMergeDocument()
        If _MailMergeDocument IsNot Nothing Then
            _CountSections = _MailMergeDocument.Sections.Count - 1
            Dim objDocumentVariables As List(Of DocumentVariableModel) = GetDocumentVariablesForWriting()
            Dim objRepo As New DocumentVariableRepository(_MailMergeDocument)
            objRepo.WriteDocumentVariables(objDocumentVariables)
        End If
    End Sub

    ''' <summary>
    ''' Three variables whose names come from clsFunctions; the counts are written as decimal text.
    ''' </summary>
    Private Function GetDocumentVariablesForWriting() As List(Of DocumentVariableModel)
        GetDocumentVariablesForWriting = New List(Of DocumentVariableModel) From {
            New DocumentVariableModel() With {.VariableName = clsFunctions.GetDocumentVariableFilename(), .Value = GetMailMergeFieldsForFilename()},
            New DocumentVariableModel() With {.VariableName = clsFunctions.GetDocumentVariablePages(), .Value = _CountPagesMainDocument.ToString()},
            New DocumentVariableModel() With {.VariableName = clsFunctions.GetDocumentVariableSections(), .Value = _CountSectionsMainDocument.ToString()}
    }
    End Function

    ''' <summary>
    ''' Joins the required field names with semicolons, so Name and City give Name;City. With no
    ''' fields it returns a single space instead of an empty string.
    ''' </summary>
    Private Function GetMailMergeFieldsForFilename() As String
        GetMailMergeFieldsForFilename = " "
        If _RequiredMailMergeFields IsNot Nothing Then
            If _RequiredMailMergeFields.Count > 0 Then
                GetMailMergeFieldsForFilename = String.Join(";", _RequiredMailMergeFields)
            End If
        End If
    End Function

    Private Function GetMailMergeFieldsForSerienmail() As String
        GetMailMergeFieldsForSerienmail = " "
        If _MailMergeFieldsForSerienmail IsNot Nothing Then
            If _MailMergeFieldsForSerienmail.Count > 0 Then
                GetMailMergeFieldsForSerienmail = String.Join(";", _MailMergeFieldsForSerienmail)
            End If
        End If
    End Function

    ''' <summary>
    ''' Walks every section of _doc. For each non-empty section in the record range, it resolves a
    ''' PDF path from the field values stored in that section and exports the section's pages there.
    ''' Results go to the counters, Messages and, when enabled, PdfFilesToOpen and ValuesSerienmail.
    ''' </summary>
    Public Sub CreatePdfFilesFromMailMergeDocument()
        Dim strMessageError As String = My.Resources.clsMailmergeDocumentStrings.MessageError
        Dim strMessageExistingFile As String = My.Resources.clsMailmergeDocumentStrings.MessageExistingFile
        Dim strMessageMissingValueForPlaceholder As String = My.Resources.clsMailmergeDocumentStrings.MessageMissingValueForPlaceholder
        Dim strErrorMessageFilenameTooLong As String = My.Resources.clsMailmergeDocumentStrings.ErrorMessageFilenameTooLong
        Dim intSectionNumber As Integer = 0
        Dim intCountSectionsWithMailMergeData As Integer = 0
        Dim rng As Word.Range
        Dim blnOnlyEndMark As Boolean
        Dim objFieldValues As List(Of String)
        Dim strPdfFilename As String = Nothing
        Dim IncludeDocProps As Boolean
        Dim DocStructureTags As Boolean
        Dim BitmapMissingFonts As Boolean
        Dim PdfACompatible As Boolean
        Dim intFromPage As Integer
        Dim intToPage As Integer
        Dim errdesc As String
        ' Without options, the export includes document properties, structure tags and bitmaps for
        ' missing fonts, and is not PDF/A.
        If _OptionsPdfFile IsNot Nothing Then
            With _OptionsPdfFile
                IncludeDocProps = .IncludeDocProps
                DocStructureTags = .DocStructureTags
                BitmapMissingFonts = .BitmapMissingFonts
                PdfACompatible = .PdfACompatible
            End With
        Else
            IncludeDocProps = True
            DocStructureTags = True
            BitmapMissingFonts = True
            PdfACompatible = False
        End If
        ' When _doc is Nothing, only ErrorMessage is set; nothing is thrown.
        If _doc IsNot Nothing Then
            Try
                If _ShowPdfFile Then
                    _PdfFilesToOpen = New List(Of String)
                End If
                _Messages = New List(Of MessageModel)
                For Each objSection As Word.Section In _doc.Sections
                    intSectionNumber += 1
                    ' Section numbers start at 1 and are compared with FromRecord and ToRecord,
                    ' both bounds inclusive.
                    If intSectionNumber >= _FromRecord And intSectionNumber <= ToRecord Then
                        ' The limit check runs before a section is counted, so with MaxFiles 3 the
                        ' fourth non-empty section ends the loop.
                        If _MaxFiles > 0 Then
                            If intCountSectionsWithMailMergeData >= _MaxFiles Then
                                ' stop at Maximun
                                Exit For
                            End If
                        End If
                        blnOnlyEndMark = False
                        strPdfFilename = Nothing
                        rng = objSection.Range
                        ' Sections shorter than ten characters are treated as empty. They count
                        ' as excluded records only and get no file and no message, but they still
                        ' raise SectionChecked.
                        If rng.End >= rng.Start + 10 Then
                            intCountSectionsWithMailMergeData += 1
                            ' Drops the section's last character, its closing mark, before the
                            ' field values and the page span are read.
                            rng.SetRange(rng.Start, rng.End - 1)
                            objFieldValues = GetFieldValuesFromContentControl(rng)
                            If objFieldValues IsNot Nothing Then
                                If objFieldValues.Count > 0 Then
                                    ' An empty or missing result means a placeholder could not be
                                    ' resolved or the folder could not be created. Such records
                                    ' are counted as missing values.
                                    strPdfFilename = GetPdfFilename(objFieldValues)
                                    If String.IsNullOrEmpty(strPdfFilename) Then
                                        blnOnlyEndMark = True
                                    Else
                                        If _WithSerienmail Then
                                            Dim strFieldName As String
                                            ' The caller must size ValuesSerienmail in advance:
                                            ' row 0 holds field names, row n holds the n-th
                                            ' non-empty section, and the last column is kept for
                                            ' the PDF path. The loop therefore stops one column
                                            ' short; with upper bound 2, columns 0 and 1 get
                                            ' values and column 2 gets the path.
                                            For i = 0 To _ValuesSerienmail.GetUpperBound(1) - 1
                                                strFieldName = _ValuesSerienmail(0, i).ToString
                                                _ValuesSerienmail(intCountSectionsWithMailMergeData, i) = GetFieldValueForSerienmail(strFieldName, objFieldValues)
                                                Dim d As Decimal
                                                ' Numeric text with a comma after its first
                                                ' character, such as 12,50, is stored as Decimal
                                                ' when TryParse succeeds under the current culture.
                                                ' Other values stay as text.
                                                If IsNumeric(_ValuesSerienmail(intCountSectionsWithMailMergeData, i)) Then
                                                    If _ValuesSerienmail(intCountSectionsWithMailMergeData, i).ToString.IndexOf(",") > 0 Then
                                                        If Decimal.TryParse(_ValuesSerienmail(intCountSectionsWithMailMergeData, i), d) Then
                                                            _ValuesSerienmail(intCountSectionsWithMailMergeData, i) = d
                                                        End If
                                                    End If
                                                End If
                                            Next
                                            ' The path is stored once the name resolves, even if
                                            ' the file is later skipped or rejected as too long.
                                            _ValuesSerienmail(intCountSectionsWithMailMergeData, _ValuesSerienmail.GetUpperBound(1)) = strPdfFilename
                                        End If
                                    End If
                                Else
                                    blnOnlyEndMark = True
                                End If
                            Else
                                blnOnlyEndMark = True
                            End If
                            If Not blnOnlyEndMark Then
                                ' Too-long paths are counted as errors and reported per record,
                                ' but the loop continues.
                                If strPdfFilename.Length <= _cMaxLengthFilename Then
                                    If _CreateNewPdfFile Then
                                        Try
                                            ' This call must stay before GetFromPageNumber. That
                                            ' function narrows this same Range object to its first
                                            ' character, so reading the end page afterwards would
                                            ' return the start page.
                                            intToPage = GetToPageNumber(rng)
                                            intFromPage = GetFromPageNumber(rng)
                                            ' Exports only this section's page span: not opened
                                            ' afterwards, optimized for print, IRM kept and no
                                            ' bookmarks. The options read above fill their
                                            ' matching parameters.
                                            _doc.ExportAsFixedFormat(strPdfFilename, WdExportFormat.wdExportFormatPDF, False, WdExportOptimizeFor.wdExportOptimizeForPrint, WdExportRange.wdExportFromTo, intFromPage, intToPage, WdExportItem.wdExportDocumentContent, IncludeDocProps, True, WdExportCreateBookmarks.wdExportCreateNoBookmarks, DocStructureTags, BitmapMissingFonts, PdfACompatible)
                                            _CountFilesCreated += 1
                                            If _ShowPdfFile Then
                                                ' Only the first three files created are queued for
                                                ' opening. The count runs over the instance's
                                                ' lifetime, because the counter is never reset.
                                                If _CountFilesCreated <= 3 Then
                                                    _PdfFilesToOpen.Add(strPdfFilename)
                                                End If
                                            End If
                                        Catch ex As Exception
                                            _CountErrors += 1
                                            Throw
                                        End Try
                                    Else
                                        ' Reached only under the skip option, when the target file
                                        ' already exists.
                                        _CountFilesSkipped += 1
                                        _Messages.Add(New MessageModel() With {.RecordNumber = intSectionNumber, .MessageText = String.Format(strMessageExistingFile, strPdfFilename)})
                                    End If
                                Else
                                    _CountErrors += 1
                                    _Messages.Add(New MessageModel() With {.RecordNumber = intSectionNumber, .MessageText = String.Format(strErrorMessageFilenameTooLong, strPdfFilename, _cMaxLengthFilename)})
                                End If
                            Else
                                _CountMissingValuesForPlaceholders += 1
                                _Messages.Add(New MessageModel() With {.RecordNumber = intSectionNumber, .MessageText = strMessageMissingValueForPlaceholder})
                            End If
                        Else
                            _CountExcludedRecords += 1
                        End If
                        ' Reports progress with the non-empty count, so the value repeats for
                        ' empty sections.
                        RaiseEvent SectionChecked(intCountSectionsWithMailMergeData)
                    End If
                Next
            Catch ex As Exception
                ' Both branches build the same text from the resource format: the number of
                ' non-empty sections reached so far, plus the original message.
                Select Case ex.HResult
                    Case -2147467259
                        errdesc = String.Format(strMessageError, intCountSectionsWithMailMergeData, ex.Message)
                    Case Else
                        errdesc = String.Format(strMessageError, intCountSectionsWithMailMergeData, ex.Message)
                End Select
                Throw New Exception(errdesc)
            End Try
        Else
            ' keine Serienbriefvorlage
            _ErrorMessage = _MessageNoMailMergeDocument
        End If
    End Sub

    ''' <summary>
    ''' SetRange also changes the caller's range.
    ''' The page returned is the one holding the section's first character.
    ''' </summary>
    Private Function GetFromPageNumber(ByRef rng As Word.Range) As Integer
        With rng
            .SetRange(rng.Start, rng.Start + 1)
            GetFromPageNumber = .Information(Word.WdInformation.wdActiveEndPageNumber)
        End With
    End Function

    ''' <summary>
    ''' Page of the range's end, which is the last page the section reaches.
    ''' </summary>
    Private Function GetToPageNumber(ByRef rng As Word.Range) As Integer
        GetToPageNumber = rng.Information(Word.WdInformation.wdActiveEndPageNumber)
    End Function

    Private Sub RemoveContentControlByTagName(ContentControlTag As String)
        If _doc IsNot Nothing Then
            For Each cntrl As Word.ContentControl In _doc.SelectContentControlsByTag(ContentControlTag)
                cntrl.Delete(False)
            Next
        End If
    End Sub
    ''' <summary>
    ''' True as soon as any control in the document carries the tag.
    ''' </summary>
    Private Function ExistsContentControl(strContentControlTag As String) As Boolean
        ExistsContentControl = False
        Dim objControls As ContentControls = doc.SelectContentControlsByTag(strContentControlTag)
        If objControls IsNot Nothing Then
            If objControls.Count > 0 Then
                ExistsContentControl = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Puts a content control with this tag and style into its own paragraph, at the end of the
    ''' document or at the cursor. It holds one merge field per field, separated by
    ''' _cDelimiterControlRangeText, so after the merge its text is the record's values in that order.
    ''' </summary>
    Private Sub CreateContentControlForMailMergeFields(ContentControlTag As String, StyleName As String, MailMergeFields As List(Of String))
        Dim rng As Word.Range
        Dim rngField As Word.Range
        Dim objControl As Word.ContentControl
        If _InsertContentControlAtEndOfDocument Then
            rng = _doc.Content
            rng.InsertParagraphAfter()
            rng.Collapse(WdCollapseDirection.wdCollapseEnd)
        Else
            rng = Globals.ThisAddIn.Application.Selection.Range
            rng.Collapse(WdCollapseDirection.wdCollapseStart)
            rng.InsertParagraphAfter()
            rng.InsertParagraphAfter()
            rng.SetRange(rng.Start + 1, rng.Start + 1)
        End If
        objControl = _doc.ContentControls.Add(WdContentControlType.wdContentControlRichText, rng)
        objControl.Tag = ContentControlTag
        objControl.Title = ContentControlTag
        objControl.Range.Style = StyleName
        For i = 0 To MailMergeFields.Count - 1
            If i > 0 Then
                objControl.Range.InsertAfter(_cDelimiterControlRangeText)
            End If
            rngField = objControl.Range
            rngField.Collapse(WdCollapseDirection.wdCollapseEnd)
            _doc.Fields.Add(rngField, WdFieldType.wdFieldMergeField, MailMergeFields(i), False)
        Next
    End Sub

    ''' <summary>
    ''' The values held by the field-list control inside the range, split at the delimiter, in the
    ''' order the control holds its fields; Nothing when the range holds no such control.
    ''' </summary>
    Public Function GetFieldValuesFromContentControl(ByRef rng As Word.Range) As List(Of String)
        GetFieldValuesFromContentControl = Nothing
        For Each objControl As Word.ContentControl In rng.ContentControls
            If String.Compare(objControl.Tag, _cContentControlNameFields, True) = 0 Then
                GetFieldValuesFromContentControl = New List(Of String)(objControl.Range.Text.Split(_cDelimiterControlRangeText))
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns True when the style already exists or was just created. A failed creation surfaces
    ''' as an exception from Styles.Add, not as False.
    ''' </summary>
    Private Function CheckStyle() As Boolean
        CheckStyle = False
        If Not ExistsStyle(_cStylename) Then
            If CreateStyleForHiddenText(_cStylename) Then
                CheckStyle = True
            End If
        Else
            CheckStyle = True
        End If
    End Function
    ''' <summary>
    ''' Compares localized style names case-insensitively and stops at the first match.
    ''' </summary>
    Private Function ExistsStyle(StyleName As String) As Boolean
        ExistsStyle = False
        For Each objStyle As Word.Style In doc.Styles
            If String.Compare(objStyle.NameLocal, StyleName, True) = 0 Then
                ExistsStyle = True
                Exit For
            End If
        Next
    End Function
    Private Function CreateStyleForHiddenText(StyleName As String) As Boolean
        Dim objStyle As Word.Style = doc.Styles.Add(StyleName, WdStyleType.wdStyleTypeParagraph)
        ' Overwrite default properties
        With objStyle
            .AutomaticallyUpdate = False
            .NoSpaceBetweenParagraphsOfSameStyle = False
            objStyle.ParagraphFormat.TabStops.ClearAll()
            ' Set font property
            .Font.Hidden = 1
        End With
        CreateStyleForHiddenText = True
    End Function

    ''' <summary>
    ''' Builds the full PDF path for one record. It resolves the directory placeholders and creates
    ''' the folder, resolves the file name, then applies the overwrite option if the file exists.
    ''' Returns Nothing when the folder cannot be created or the name cannot be resolved.
    ''' </summary>
    Private Function GetPdfFilename(FieldValues As List(Of String)) As String

        GetPdfFilename = Nothing
        Dim strPdfFilename As String
        Dim intFileNumber As Integer
        Dim strPdfFilenameWithoutDirectory As String = Nothing
        Dim blnError As Boolean
        Dim strExtension As String = String.Empty
        Dim blnEndOfLoop As Boolean
        ' Reset on every call so that a skip decision for one record never carries over to the
        ' next.
        _CreateNewPdfFile = True
        ' Appends .pdf unless the configured name already ends with it; the comparison is
        ' case-sensitive.
        If Not _Filename.EndsWith(_cExtensionPdf) Then
            strExtension = _cExtensionPdf
        End If
        strPdfFilename = GetDirectoryPdf(FieldValues)
        If Not String.IsNullOrEmpty(strPdfFilename) Then
            Try
                If Not clsFunctions.DirectoryExistsOrCreated(strPdfFilename) Then
                    blnError = True
                End If
            Catch ex As Exception
                blnError = True
            End Try
        End If
        If Not blnError Then
            strPdfFilenameWithoutDirectory = GetFilenamePdfWithoutDirectory(FieldValues)
            If Not String.IsNullOrEmpty(strPdfFilenameWithoutDirectory) Then
                ' In numbering mode, it tries name.pdf, then name_1.pdf, name_2.pdf and so on
                ' until a free name is found. Skip and overwrite both stop at the first candidate.
                Do
                    If intFileNumber = 0 Then
                        GetPdfFilename = Path.Combine(strPdfFilename, strPdfFilenameWithoutDirectory) & strExtension
                    Else
                        ' The number goes before the closing .pdf of the combined path, so
                        ' C:\Out\Invoice.pdf becomes C:\Out\Invoice_1.pdf.
                        GetPdfFilename = Path.ChangeExtension(Path.Combine(strPdfFilename, strPdfFilenameWithoutDirectory) & strExtension, Nothing) & _cUnderscore & intFileNumber.ToString & _cExtensionPdf
                    End If
                    If Not clsFunctions.ExistsFile(GetPdfFilename) Then
                        blnEndOfLoop = True
                    Else
                        Select Case _OptionOverwrite
                            Case modDefinitions.enOverwriteFile.SkipFile
                                blnEndOfLoop = True
                                _CreateNewPdfFile = False
                            Case modDefinitions.enOverwriteFile.OverwriteFile
                                blnEndOfLoop = True
                            Case Else
                                intFileNumber += 1
                        End Select
                    End If
                Loop Until blnEndOfLoop
            Else
                blnError = True
            End If
        End If
        If Not blnError Then
            ' Path.Combine returns its second argument unchanged when that argument is rooted,
            ' which the combined path is whenever the directory was absolute.
            GetPdfFilename = Path.Combine(strPdfFilename, GetPdfFilename)
        End If
    End Function

    ''' <summary>
    ''' Returns the case-insensitive position of a placeholder in RequiredMailMergeFields, or -1.
    ''' Callers use this position as an index into the section's field values, which must follow the
    ''' same order.
    ''' </summary>
    Private Function GetIndexFieldValue(Placeholder As String) As Integer
        GetIndexFieldValue = -1
        For i = 0 To _RequiredMailMergeFields.Count - 1
            If String.Compare(Placeholder, RequiredMailMergeFields(i), True) = 0 Then
                GetIndexFieldValue = i
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Replaces each &lt;Placeholder&gt; in Directory with the matching field value after
    ''' CheckDirectoryOrFileName. For example, C:\Out\&lt;City&gt; with City Berlin becomes C:\Out\
    ''' plus the checked value. An unknown placeholder makes the result Nothing.
    ''' </summary>
    Private Function GetDirectoryPdf(FieldValues As List(Of String)) As String
        GetDirectoryPdf = Nothing
        Dim intIndexFieldValue As Integer
        ' Without placeholders, the configured directory is returned as it is.
        GetDirectoryPdf = _Directory
        If _PlaceholdersDirectory IsNot Nothing Then
            If _PlaceholdersDirectory.Count > 0 Then
                For Each Placeholder As String In _PlaceholdersDirectory
                    intIndexFieldValue = GetIndexFieldValue(Placeholder)
                    If intIndexFieldValue >= 0 Then
                        Dim strFieldValue As String = FieldValues(intIndexFieldValue)
                        GetDirectoryPdf = GetDirectoryPdf.Replace(_cOpenTag & Placeholder & _cCloseTag, clsFunctions.CheckDirectoryOrFileName(strFieldValue))
                    Else
                        GetDirectoryPdf = Nothing
                        Exit For
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the same substitution to the file name. System-date placeholders, recognized by the
    ''' prefix from clsFunctions, are filled from the cached date text. An unknown field placeholder
    ''' makes the result Nothing.
    ''' </summary>
    Private Function GetFilenamePdfWithoutDirectory(FieldValues As List(Of String)) As String
        GetFilenamePdfWithoutDirectory = Nothing
        Dim intIndexFieldValue As Integer
        GetFilenamePdfWithoutDirectory = _Filename
        If _PlaceholdersFilename IsNot Nothing Then
            If _PlaceholdersFilename.Count > 0 Then
                For Each Placeholder As String In _PlaceholdersFilename
                    ' Date placeholders need no field value, so they resolve even when they are
                    ' not among the required fields.
                    If Placeholder.StartsWith(clsFunctions.GetSystemDatePrefix()) Then
                        If String.IsNullOrEmpty(_SystemDateString) Then
                            ' The first date placeholder fixes the format; any later one, even
                            ' with another format, gets the same cached text.
                            _SystemDateString = clsFunctions.GetSystemDateStringForPlaceholder(Placeholder)
                        End If
                        GetFilenamePdfWithoutDirectory = GetFilenamePdfWithoutDirectory.Replace(_cOpenTag & Placeholder & _cCloseTag, _SystemDateString)
                    Else
                        intIndexFieldValue = GetIndexFieldValue(Placeholder)
                        If intIndexFieldValue >= 0 Then
                            Dim strFieldValue As String = FieldValues(intIndexFieldValue)
                            GetFilenamePdfWithoutDirectory = GetFilenamePdfWithoutDirectory.Replace(_cOpenTag & Placeholder & _cCloseTag, clsFunctions.CheckDirectoryOrFileName(strFieldValue))
                        Else
                            GetFilenamePdfWithoutDirectory = Nothing
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        ' After the substitutions, the assembled name is checked once more as a whole.
        GetFilenamePdfWithoutDirectory = clsFunctions.CheckDirectoryOrFileName(GetFilenamePdfWithoutDirectory)
    End Function

    ''' <summary>
    ''' Returns the record's value for a field, or Nothing when the field is not among the required
    ''' fields or the value list is too short. Carriage returns, which Word uses as paragraph marks,
    ''' become line feeds.
    ''' </summary>
    Private Function GetFieldValueForSerienmail(FieldName As String, FieldValues As List(Of String)) As String
        Dim intIndexFieldValue As Integer
        GetFieldValueForSerienmail = Nothing
        intIndexFieldValue = GetIndexFieldValue(FieldName)
        If intIndexFieldValue >= 0 And intIndexFieldValue < FieldValues.Count Then
            GetFieldValueForSerienmail = FieldValues(intIndexFieldValue)
            GetFieldValueForSerienmail = GetFieldValueForSerienmail.Replace(vbCr, vbLf)
        End If
    End Function

    Private Function GetIDContentControl(TagName As String) As String
        GetIDContentControl = String.Empty
        For Each cntrl As Word.ContentControl In _doc.ContentControls
            If String.Compare(cntrl.Tag, TagName, True) = 0 Then
                GetIDContentControl = cntrl.ID
                Exit For
            End If
        Next
    End Function

    Public Sub GoToStartOfDocument()
        If _doc IsNot Nothing Then
            Dim rng As Word.Range = _doc.Range
            rng.Collapse(WdCollapseDirection.wdCollapseStart)
        End If
    End Sub

    ''' <summary>
    ''' Closes _doc without saving. On failure it stores the message in ErrorMessage and returns
    ''' False instead of throwing.
    ''' </summary>
    Public Function CloseDocument() As Boolean
        CloseDocument = False
        If _doc IsNot Nothing Then
            Try
                _doc.Close(WdSaveOptions.wdDoNotSaveChanges)
                CloseDocument = True
            Catch ex As Exception
                _ErrorMessage = ex.Message
            End Try
        End If
    End Function

End Class
