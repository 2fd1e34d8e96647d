Imports System.IO
Imports System.Threading
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class frmCreatePdf
    Inherits Form

#Region "Declarations"

    ''' <summary>
    ''' Drives the export of one PDF per merge record and reports the result to the user.
    ''' CreatePdfFilesFromMailmergeDocument passes the dialog's folder, file-name pattern, overwrite
    ''' mode, record range, PDF options and Serienmail table to a clsMailmergeDocument. It then
    ''' turns that object's counters and messages into the text in tboNotes2. _arrSerienmail must be
    ''' sized and given its header row by GetSelectedMailmergeFieldsForSerienmail before the export,
    ''' and CreateExcelWorkbookForSerienmail later writes it to Excel. Folder and file names go to
    ''' the registry through WriteRegistrySettings, while CreateCustomXmlPart stores all options in
    ''' the document as one custom XML part. Helper methods insert &lt;field&gt; placeholders into
    ''' the name boxes by click or drag, and ShowFolder opens the fixed start of a folder path that
    ''' still holds placeholders.
    ''' </summary>
    Private _cRegistryKeyDirectory As String
    Private _cRegistryKeyFilename As String

    Private _cRegistryKeyDirectoryExcel As String
    Private _cRegistryKeyFilenameExcel As String

    ''' <summary>
    ''' Compared case-insensitively in GetFilenameWorkbookSerienmail, but found case-sensitively by
    ''' IndexOf in the placeholder insert methods.
    ''' </summary>
    Private Const _cExtensionXlsx As String = ".xlsx"
    Private Const _cExtensionPdf As String = ".pdf"

    ''' <summary>
    ''' Identifies this dialog's custom XML part, so a new save can find and replace the old part.
    ''' </summary>
    Private Const _cNamespaceSelvevik As String = "http://www.mailmerge-tools.example/serienbriefpdf"
    Private Const _cNamespacePrefix As String = "sbp"

    Private Const _cApplication As String = "SerienbriefPDF"

#End Region

#Region "Variables"

    ''' <summary>
    ''' Used as the row count when "all records" is chosen; see GetCountRecords.
    ''' </summary>
    Private _CountRecords As Integer
    Private _CountPages As Integer

    Private _doc As Word.Document

    Private _MailmergeFieldNames As List(Of clsMailmergeField)

    Private _PlaceholdersFilename As List(Of String)
    Private _PlaceholdersDirectory As List(Of String)

    Private _SerienmailColumns As List(Of String)

    Private _OptionsPdfFile As clsOptionsPdfFile

    ''' <summary>
    ''' Row 0 holds the column headers and rows 1 to n the records; the last column holds the
    ''' attachment caption. See GetSelectedMailmergeFieldsForSerienmail for the sizes.
    ''' </summary>
    Private _arrSerienmail As Object(,)

    Private _PdfFilesToOpen As List(Of String)

    ''' <summary>
    ''' When true, each export run clears tboNotes2 first; otherwise earlier notes are kept and the
    ''' new report is placed below them.
    ''' </summary>
    Private _IsMailmergeResultDocument As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' Returns False and shows the exception text when building the messages document fails, so the
    ''' caller adds the "new document" line only on success.
    ''' </summary>
    Private Function CreateNewDocumentWithMessages(messages As List(Of MessageModel)) As Boolean
        Dim result As Boolean = True
        Dim createDocument As New clsCreateDocument
        Try
            createDocument.Messages = messages
            createDocument.CreateDocumentForMessages()
        Catch ex As Exception
            result = False
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Maps the three radio buttons to the enum passed to clsMailmergeDocument; if neither skip nor
    ''' overwrite is checked, renumbering is chosen.
    ''' </summary>
    Private Function GetOptionOverwrite() As modDefinitions.enOverwriteFile
        Dim result As modDefinitions.enOverwriteFile
        If rdbSkip.Checked Then
            result = modDefinitions.enOverwriteFile.SkipFile
        ElseIf rdbOverwrite.Checked Then
            result = modDefinitions.enOverwriteFile.OverwriteFile
        Else
            result = modDefinitions.enOverwriteFile.CreateNewFileName
        End If
        Return result
    End Function

    ''' <summary>
    ''' Sizes _arrSerienmail and writes its header row, returning the number of selected fields. VB
    ''' ReDim takes upper bounds, so 3 selected fields and 5 records give 6 rows by 4 columns. Row 0
    ''' then has the field names in columns 0 to 2 and the attachment caption in column 3.
    ''' _SerienmailColumns gets the captions plus the attachment caption, 4 entries, in the same
    ''' order. With no selected fields the array is still sized (rows by 1 column), but no header is
    ''' written and 0 is returned.
    ''' </summary>
    Private Function GetSelectedMailmergeFieldsForSerienmail() As Integer
        Dim countColumns As Integer
        Dim countRecords As Integer
        Dim column As Integer
        Dim captionAttachment As String = My.Resources.frmCreatePdfStrings.cAnlage1
        _SerienmailColumns = New List(Of String)
        ' A deferred LINQ query; each Count() and the For Each below evaluate it again over
        ' _MailmergeFieldNames.
        Dim fields As IEnumerable(Of clsMailmergeField) = From m In _MailmergeFieldNames Where m.ApplyFieldToSerienmail Select m
        countColumns = fields.Count()
        countRecords = GetCountRecords()
        ReDim _arrSerienmail(countRecords, countColumns)
        If fields.Count() > 0 Then
            For Each field As clsMailmergeField In fields
                _arrSerienmail(0, column) = field.FieldName
                _SerienmailColumns.Add(field.CaptionSerienmail)
                column += 1
            Next
            _arrSerienmail(0, countColumns) = captionAttachment
            _SerienmailColumns.Add(captionAttachment)
        End If
        Return countColumns
    End Function

    ''' <summary>
    ''' A range counts both ends in either direction: from 3 to 7 and from 7 to 3 both give 5. CInt
    ''' on empty or non-numeric text throws InvalidCastException.
    ''' </summary>
    Private Function GetCountRecords() As Integer
        Dim count As Integer
        If rdbAllRecords.Checked Then
            count = _CountRecords
        ElseIf rdbCurrentRecord.Checked Then
            count = 1
        Else
            Dim toRecord As Integer = CInt(tboTo.Text)
            Dim fromRecord As Integer = CInt(tboFrom.Text)
            If toRecord <= fromRecord Then
                count = fromRecord - toRecord + 1
            Else
                count = toRecord - fromRecord + 1
            End If
        End If
        Return count
    End Function

    ''' <summary>
    ''' Swaps the field names in header row 0 for the captions in _SerienmailColumns. The sizes must
    ''' match: 4 array columns need 4 captions, otherwise nothing changes. The loop stops one column
    ''' early because the last column already holds the attachment caption.
    ''' </summary>
    Private Sub ReplaceColumnNamesInArray()
        Dim countColumns As Integer = _arrSerienmail.GetUpperBound(1) + 1
        If _SerienmailColumns.Count = countColumns Then
            For i As Integer = _arrSerienmail.GetLowerBound(1) To _arrSerienmail.GetUpperBound(1) - 1
                _arrSerienmail(0, i) = _SerienmailColumns(i)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the export through a new clsMailmergeDocument and builds the report. The order of lines
    ''' is: any error text, then the created, excluded, skipped and missing-placeholder counts, then
    ''' errors only when there are any, then the "new document" note. Earlier text in tboNotes2 is
    ''' placed before it. An exception, including a CInt failure on the record-range boxes, makes
    ''' the result False. The counters are still read from _mmc when it exists.
    ''' </summary>
    Private Function CreatePdfFilesFromMailmergeDocument(ByRef MailMergeDocument As Word.Document) As Boolean
        Dim result As Boolean = True
        Dim message As String = Nothing
        Dim messages As List(Of MessageModel) = Nothing
        Dim countFilesCreated As Integer
        Dim countFilesSkipped As Integer
        Dim countErrors As Integer
        Dim countExcludedRecords As Integer
        Dim countMissingValues As Integer
        Dim messageNewFiles As String = My.Resources.frmCreatePdfStrings.cMessageNewFiles
        Dim messageSkippedFiles As String = My.Resources.frmCreatePdfStrings.cMessageSkippedFiles
        Dim messageErrors As String = My.Resources.frmCreatePdfStrings.cMessageErrors
        Dim messageMissingValues As String = My.Resources.frmCreatePdfStrings.cMessageMissingValuesForPlaceholders
        Dim messageExcludedRecords As String = My.Resources.frmCreatePdfStrings.cMessageExcludedRecords
        Dim messageNewDocument As String = My.Resources.frmCreatePdfStrings.cMessageNewDocument

        tslCounter.Text = Nothing
        If _IsMailmergeResultDocument Then
            tboNotes2.Text = Nothing
        End If

        Try
            _mmc = New clsMailmergeDocument(MailMergeDocument)
            With _mmc
                .RequiredMailMergeFields = GetRequiredMailMergeFields()
                .CountPagesMainDocument = _CountPages
                .Directory = tboOrdner.Text
                ' Appends ".pdf" through clsFunctions.CheckExtension when the pattern lacks it.
                .Filename = clsFunctions.CheckExtension(tboDateiname.Text, _cExtensionPdf)
                .OptionOverwrite = GetOptionOverwrite()
                .PlaceholdersDirectory = _PlaceholdersDirectory
                .PlaceholdersFilename = _PlaceholdersFilename
                .ValuesSerienmail = _arrSerienmail
                .WithSerienmail = Not rdbNoCreating.Checked
                .IsCurrentRecord = rdbCurrentRecord.Checked
                .ShowPdfFile = chkOpenPdfFiles.Checked
                .OptionsPdfFile = _OptionsPdfFile
                ' A result document merged just now holds only the chosen records, as sections 1, 2, ...,
                ' followed by the empty last section
                .FromRecord = If(_IsMailmergeResultDocument, CInt(tboFrom.Text), 1)
                .ToRecord = If(_IsMailmergeResultDocument, CInt(tboTo.Text), MailMergeDocument.Sections.Count - 1)
                ' MaxFiles is set only for the demo version; otherwise it stays at whatever
                ' clsMailmergeDocument holds.
                If _IsDemoVersion Then
                    .MaxFiles = 10
                End If
                .CreatePdfFilesFromMailMergeDocument()
                ' Runs only after CreatePdfFilesFromMailMergeDocument returns normally; an
                ' exception skips it.
                .GoToStartOfDocument()
                messages = .Messages
                ' Kept for OpenPdfFiles, which opens these files once the export is done.
                _PdfFilesToOpen = .PdfFilesToOpen
                If Not String.IsNullOrEmpty(.ErrorMessage) Then
                    message = .ErrorMessage
                End If
            End With
        Catch ex As Exception
            result = False
            message = ex.Message
        End Try

        ' Ends any error text with a line break so the count lines start on a new line; a missing
        ' message becomes empty so the concatenation below works.
        If Not String.IsNullOrEmpty(message) Then
            message &= Environment.NewLine
        Else
            message = String.Empty
        End If

        If _mmc IsNot Nothing Then
            With _mmc
                countFilesCreated = .CountFilesCreated
                countFilesSkipped = .CountFilesSkipped
                countErrors = .CountErrors
                countExcludedRecords = .CountExcludedRecords
                countMissingValues = .CountMissingValuesForPlaceholders
            End With
        End If

        message = message & String.Format(messageNewFiles, countFilesCreated) & Environment.NewLine & String.Format(messageExcludedRecords, countExcludedRecords) & Environment.NewLine & String.Format(messageSkippedFiles, countFilesSkipped) & Environment.NewLine & String.Format(messageMissingValues, countMissingValues)
        If countErrors > 0 Then
            message = message & Environment.NewLine & String.Format(messageErrors, countErrors)
        End If
        ' AndAlso makes sure the messages document is created only when there are messages, and
        ' the note is added only if that creation succeeds.
        If messages IsNot Nothing AndAlso messages.Count > 0 AndAlso CreateNewDocumentWithMessages(messages) Then
            message = message & Environment.NewLine & messageNewDocument
        End If
        If tboNotes2.TextLength > 0 Then
            message = tboNotes2.Text & Environment.NewLine & message
        End If
        tboNotes2.Text = message
        tslCounter.Text = Nothing
        Return result
    End Function

    ''' <summary>
    ''' The fields each record must carry, in a fixed order (the values are found by position):
    ''' the fields of the placeholders in folder and file name and, with a workbook, the ticked
    ''' Serienmail fields, each once. A merge result document carries the fields named in its
    ''' document variable, so these are returned unchanged.
    ''' </summary>
    Private Function GetRequiredMailMergeFields() As List(Of String)
        Dim result As New List(Of String)
        If _IsMailmergeResultDocument Then
            For Each field As clsMailmergeField In _MailmergeFieldNames
                result.Add(field.FieldName)
            Next
        Else
            Dim placeholders As New List(Of String)
            If _PlaceholdersDirectory IsNot Nothing Then
                placeholders.AddRange(_PlaceholdersDirectory)
            End If
            If _PlaceholdersFilename IsNot Nothing Then
                placeholders.AddRange(_PlaceholdersFilename)
            End If
            For Each placeholder As String In placeholders
                If Not placeholder.StartsWith(clsFunctions.GetSystemDatePrefix()) Then
                    AddRequiredMailMergeField(result, GetMailmergeFieldName(placeholder))
                End If
            Next
            If Not rdbNoCreating.Checked Then
                For Each field As clsMailmergeField In _MailmergeFieldNames
                    If field.ApplyFieldToSerienmail Then
                        AddRequiredMailMergeField(result, field.FieldName)
                    End If
                Next
            End If
        End If
        Return result
    End Function

    Private Sub AddRequiredMailMergeField(Fields As List(Of String), FieldName As String)
        If Not String.IsNullOrEmpty(FieldName) AndAlso Not Fields.Any(Function(f) String.Compare(f, FieldName, True) = 0) Then
            Fields.Add(FieldName)
        End If
    End Sub

    ''' <summary>
    ''' Merges the main document _doc into a new result document through clsMailmergeDocument: the
    ''' required fields go into a hidden content control (at the end of the document or at the
    ''' cursor), the chosen records are merged (at most 10 in the demo version), and the result
    ''' gets the field list and the main document's page and section counts as document variables.
    ''' A note goes to tboNotes2. Returns the result document, or Nothing when merging failed.
    ''' </summary>
    Private Function CreateMailMergeDocument(isRecordsToCombine As Boolean) As Word.Document
        Dim result As Word.Document = Nothing
        Dim message As String = Nothing

        tslCounter.Text = Nothing

        Try
            _mmc = New clsMailmergeDocument(_doc)
            With _mmc
                .RequiredMailMergeFields = GetRequiredMailMergeFields()
                If isRecordsToCombine Then
                    .MailMergeFieldsForSerienmail = (From m In _MailmergeFieldNames Where m.ApplyFieldToSerienmail Select m.FieldName).ToList()
                End If
                .InsertContentControlAtEndOfDocument = rdbInsertParametersEndOfDocument.Checked
                .IsAllRecords = rdbAllRecords.Checked
                .IsCurrentRecord = rdbCurrentRecord.Checked
                .FromRecord = CInt(tboFrom.Text)
                .ToRecord = CInt(tboTo.Text)
                If _IsDemoVersion Then
                    .MaxFiles = 10
                End If
                .CountPagesMainDocument = _CountPages
                .CountSectionsMainDocument = _CountSections
                If .Prepare() Then
                    If .CreateNewMailMergeDocument() Then
                        .PrepareNewMailMergeDocument()
                        result = .MailMergeDocument
                        message = String.Format(_cMessageMailmergeDocumentCreated, result.Name)
                    End If
                Else
                    message = .ErrorMessage
                End If
            End With
        Catch ex As Exception
            result = Nothing
            message = ex.Message
        End Try

        tboNotes2.Text = message
        tslCounter.Text = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Creates the PDF files without merging, one per record of the main document itself, through
    ''' clsPdfFile (_pdf, whose DocumentChecked event updates the counter). Settings and report are
    ''' the same as in CreatePdfFilesFromMailmergeDocument.
    ''' </summary>
    Private Function CreatePdfFiles() As Boolean
        Dim result As Boolean = True
        Dim message As String = Nothing
        Dim messages As List(Of MessageModel) = Nothing
        Dim countFilesCreated As Integer
        Dim countFilesSkipped As Integer
        Dim countErrors As Integer
        Dim countExcludedRecords As Integer
        Dim countMissingValues As Integer
        Dim messageNewFiles As String = My.Resources.frmCreatePdfStrings.cMessageNewFiles
        Dim messageSkippedFiles As String = My.Resources.frmCreatePdfStrings.cMessageSkippedFiles
        Dim messageErrors As String = My.Resources.frmCreatePdfStrings.cMessageErrors
        Dim messageMissingValues As String = My.Resources.frmCreatePdfStrings.cMessageMissingValuesForPlaceholders
        Dim messageExcludedRecords As String = My.Resources.frmCreatePdfStrings.cMessageExcludedRecords
        Dim messageNewDocument As String = My.Resources.frmCreatePdfStrings.cMessageNewDocument

        tslCounter.Text = Nothing
        tboNotes2.Text = Nothing

        Try
            _pdf = New clsPdfFile(_doc)
            With _pdf
                .Directory = tboOrdner.Text
                .Filename = clsFunctions.CheckExtension(tboDateiname.Text, _cExtensionPdf)
                .OptionOverwrite = GetOptionOverwrite()
                .PlaceholdersDirectory = _PlaceholdersDirectory
                .PlaceholdersFilename = _PlaceholdersFilename
                .ValuesSerienmail = _arrSerienmail
                .WithSerienmail = Not rdbNoCreating.Checked
                .IsCurrentRecord = rdbCurrentRecord.Checked
                .RecordCount = _CountRecords
                .ShowPdfFile = chkOpenPdfFiles.Checked
                .OptionsPdfFile = _OptionsPdfFile
                .FromRecord = CInt(tboFrom.Text)
                .ToRecord = CInt(tboTo.Text)
                .HasDocumentTableOfContents = _CountTablesOfContents > 0
                If _IsDemoVersion Then
                    .MaxFiles = 10
                End If
                .CreatePdfFiles()
                messages = .Messages
                _PdfFilesToOpen = .PdfFilesToOpen
                If Not String.IsNullOrEmpty(.MessageBeforeCancel) Then
                    message = .MessageBeforeCancel
                End If
            End With
        Catch ex As Exception
            result = False
            message = ex.Message
        End Try

        If Not String.IsNullOrEmpty(message) Then
            message &= Environment.NewLine
        Else
            message = String.Empty
        End If

        If _pdf IsNot Nothing Then
            With _pdf
                countFilesCreated = .CountFilesCreated
                countFilesSkipped = .CountFilesSkipped
                countErrors = .CountErrors
                countExcludedRecords = .CountExcludedRecords
                countMissingValues = .CountMissingValuesForPlaceholders
                If messages Is Nothing Then
                    messages = .Messages
                End If
            End With
        End If

        message = message & String.Format(messageNewFiles, countFilesCreated) & Environment.NewLine & String.Format(messageExcludedRecords, countExcludedRecords) & Environment.NewLine & String.Format(messageSkippedFiles, countFilesSkipped) & Environment.NewLine & String.Format(messageMissingValues, countMissingValues)
        If countErrors > 0 Then
            message = message & Environment.NewLine & String.Format(messageErrors, countErrors)
        End If
        If messages IsNot Nothing AndAlso messages.Count > 0 AndAlso CreateNewDocumentWithMessages(messages) Then
            message = message & Environment.NewLine & messageNewDocument
        End If
        tboNotes2.Text = message
        tslCounter.Text = Nothing
        Return result
    End Function

    ''' <summary>
    ''' Closes the given document through clsMailmergeDocument and adds either a confirmation or
    ''' that object's error text to tboNotes2.
    ''' </summary>
    Private Sub CloseMailmergeDocument(ByRef MailMergeDocument As Word.Document)
        Dim message As String = Nothing
        Dim documentName As String
        Dim messageDocumentClosed As String = My.Resources.clsMailmergeDocumentStrings.MessageDocumentClosed
        _mmc = New clsMailmergeDocument(MailMergeDocument)
        With _mmc
            ' The name is read before CloseDocument so it is still there for the confirmation
            ' message after the document is closed.
            documentName = MailMergeDocument.Name
            If .CloseDocument() Then
                message = String.Format(messageDocumentClosed, documentName)
            Else
                message = .ErrorMessage
            End If
        End With
        tboNotes2.Text &= Environment.NewLine & message
    End Sub

    ''' <summary>
    ''' Shows Excel, writes the whole _arrSerienmail table with its header row, makes the headers
    ''' bold and fits the column widths. The table is size (upper bound + 1) in each dimension. The
    ''' workbook is saved only in the "create with saving" mode. On any failure the note says the
    ''' workbook was not saved and adds the exception text.
    ''' </summary>
    Private Sub CreateExcelWorkbookForSerienmail()
        Dim message As String = Nothing
        Dim exportExcel As clsExportExcel
        Dim filename As String
        Dim messageWithoutSaving As String = My.Resources.frmCreatePdfStrings.cMessageExcelWithoutSaving
        Dim messageWithSaving As String = My.Resources.frmCreatePdfStrings.cMessageExcelWithSaving
        exportExcel = New clsExportExcel(True)
        Try
            With exportExcel
                .ShowExcel()
                .WriteValues(_arrSerienmail, _arrSerienmail.GetUpperBound(0) + 1, _arrSerienmail.GetUpperBound(1) + 1)
                .FormatCaptionsBold()
                .AutofitColumns()
                If rdbCreatingWithSaving.Checked Then
                    filename = GetFilenameWorkbookSerienmail()
                    .Filename = filename
                    .SaveWorkbook()
                    message = String.Format(messageWithSaving, filename)
                Else
                    message = messageWithoutSaving
                End If
            End With
        Catch ex As Exception
            message = messageWithoutSaving & Environment.NewLine & ex.Message
        End Try
        tboNotes2.Text &= Environment.NewLine & message
    End Sub

    ''' <summary>
    ''' Inserts "&lt;field&gt;" at the caret of the given box; does nothing if no merge field is
    ''' selected.
    ''' </summary>
    Private Sub InsertPlaceholderInTextbox(ByRef tbo As TextBox)
        Dim fieldname As String = GetNameOfSelectedMailmergeFieldname()
        If Not String.IsNullOrEmpty(fieldname) Then
            tbo.Text = tbo.Text.Insert(tbo.SelectionStart, "<" & fieldname & ">")
        End If
    End Sub

    ''' <summary>
    ''' Builds a system-date placeholder from clsFunctions.GetSystemDatePrefix followed by the
    ''' format, and inserts it at the caret.
    ''' </summary>
    Private Sub InsertPlaceholderSystemDateInTextbox(ByRef tbo As TextBox, FormatString As String)
        Dim placeholder As String
        Dim formatByLanguage As String = GetFormatStringByLanguage(FormatString)
        placeholder = clsFunctions.GetSystemDatePrefix() & formatByLanguage
        tbo.Text = tbo.Text.Insert(tbo.SelectionStart, "<" & placeholder & ">")
    End Sub

    ''' <summary>
    ''' For a German UI the lowercase y and d letters become j and t, so "dd.MM.yyyy" becomes
    ''' "tt.MM.jjjj". Replace is case-sensitive, so "M" and other letters stay unchanged; for any
    ''' other UI language the format is returned as is.
    ''' </summary>
    Private Function GetFormatStringByLanguage(FormatString As String) As String
        Dim result As String = Nothing
        If String.Compare(Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName, "de", True) = 0 Then
            result = FormatString.Replace("y", "j").Replace("d", "t")
        Else
            result = FormatString
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns Nothing when the list is empty or nothing is selected, which callers use to skip the
    ''' insert.
    ''' </summary>
    Private Function GetNameOfSelectedMailmergeFieldname() As String
        Dim result As String = Nothing
        If lboMailMergeFields.Items.Count > 0 AndAlso lboMailMergeFields.SelectedIndex >= 0 Then
            result = lboMailMergeFields.SelectedValue.ToString()
        End If
        Return result
    End Function

    ''' <summary>
    ''' The Excel folder and file name are written only in the "create with saving" mode, so earlier
    ''' saved values stay in place otherwise.
    ''' </summary>
    Private Sub WriteRegistrySettings()
        clsFunctions.WriteVBSettings(_cRegistryKeyDirectory, tboOrdner.Text)
        clsFunctions.WriteVBSettings(_cRegistryKeyFilename, tboDateiname.Text)
        If rdbCreatingWithSaving.Checked Then
            clsFunctions.WriteVBSettings(_cRegistryKeyDirectoryExcel, tboDirectoryWorkbook.Text)
            clsFunctions.WriteVBSettings(_cRegistryKeyFilenameExcel, tboFilenameWorkbook.Text)
        End If
    End Sub

    Private Sub RenameCancelButton()
        Dim buttonText As String = My.Resources.frmCreatePdfStrings.ButtonCancelText
        btnCancel.Text = buttonText
    End Sub

    ''' <summary>
    ''' Removes the first non-built-in part with this dialog's namespace, then adds the newly
    ''' serialized options. Later lookups then find the current settings.
    ''' </summary>
    Private Sub CreateCustomXmlPart()
        Dim properties As clsCustomXmlPart = GetPropertiesOfCustomXmlPart()
        Dim part As CustomXMLPart
        Dim manager As New CustomXmlPartManager With {.NamespaceSelvevik = _cNamespaceSelvevik, .NamespacePrefix = _cNamespacePrefix}
        Dim xml As String = manager.GetSerializedText(properties)
        part = GetCustomXmlPartByNamespace(_cNamespaceSelvevik)
        If part IsNot Nothing Then
            part.Delete()
        End If
        _doc.CustomXMLParts.Add(xml)
    End Sub

    ''' <summary>
    ''' Copies the dialog state into a clsCustomXmlPart. The workbook folder and file name are set
    ''' only in the saving mode. When no PDF options were ever chosen, fixed defaults are stored:
    ''' document properties on, structure tags on, PDF/A off, bitmap text on.
    ''' </summary>
    Private Function GetPropertiesOfCustomXmlPart() As clsCustomXmlPart
        Dim properties As New clsCustomXmlPart
        Dim modeWorkbook As enWorkbookMode = GetWorkbookMode()
        Dim modeExistingFile As enExistingFileMode = GetExistingFileMode()
        Dim modeMerge As enMergeMode = GetMergeMode()
        Dim modeInsertParameter As enInsertParameterMode = GetInsertParameterMode()
        With properties
            .PdfDirectory = tboOrdner.Text
            .PdfFilename = tboDateiname.Text
            .WorkbookMode = modeWorkbook
            If modeWorkbook = enWorkbookMode.CreatingWithSaving Then
                .WorkbookDirectory = tboDirectoryWorkbook.Text
                .WorkbookFilename = tboFilenameWorkbook.Text
            End If
            .ExistingFileMode = modeExistingFile
            If _OptionsPdfFile IsNot Nothing Then
                .DocumentProperties = _OptionsPdfFile.IncludeDocProps
                .DocumentStructureTags = _OptionsPdfFile.DocStructureTags
                .PdfACompliant = _OptionsPdfFile.PdfACompatible
                .SaveTextAsBitmap = _OptionsPdfFile.BitmapMissingFonts
            Else
                .DocumentProperties = True
                .DocumentStructureTags = True
                .PdfACompliant = False
                .SaveTextAsBitmap = True
            End If
            .OpenBaseFolder = chkOpenBaseFolder.Checked
            .OpenPdfFiles = chkOpenPdfFiles.Checked
            .MergeMode = modeMerge
            .InsertParameterMode = modeInsertParameter
        End With
        Return properties
    End Function

    Private Function GetWorkbookMode() As enWorkbookMode
        Dim result As enWorkbookMode
        If rdbNoCreating.Checked Then
            result = enWorkbookMode.NoCreating
        ElseIf rdbCreatingWithoutSaving.Checked Then
            result = enWorkbookMode.CreatingWithoutSaving
        Else
            result = enWorkbookMode.CreatingWithSaving
        End If
        Return result
    End Function

    Private Function GetExistingFileMode() As enExistingFileMode
        Dim result As enExistingFileMode
        If rdbSkip.Checked Then
            result = enExistingFileMode.Skip
        ElseIf rdbOverwrite.Checked Then
            result = enExistingFileMode.Overwrite
        Else
            result = enExistingFileMode.CreateWithUniqueNumber
        End If
        Return result
    End Function

    Private Function GetMergeMode() As enMergeMode
        Dim result As enMergeMode
        If rdbCreatingWithoutMerging.Checked Then
            result = enMergeMode.CreatingWithoutMerging
        ElseIf rdbCreatingWithMerging.Checked Then
            result = enMergeMode.CreatingWithMerging
        Else
            result = enMergeMode.OnlyMerging
        End If
        Return result
    End Function

    Private Function GetInsertParameterMode() As enInsertParameterMode
        Dim result As enInsertParameterMode
        If rdbInsertParametersEndOfDocument.Checked Then
            result = enInsertParameterMode.EndOfDocument
        Else
            result = enInsertParameterMode.CursorPosition
        End If
        Return result
    End Function

    ''' <summary>
    ''' Scans the document's custom XML parts and returns the first non-built-in one whose namespace
    ''' URI matches, ignoring case, or Nothing.
    ''' </summary>
    Private Function GetCustomXmlPartByNamespace(NamespaceSelvevik As String) As CustomXMLPart
        Dim result As CustomXMLPart = Nothing
        For Each part As CustomXMLPart In _doc.CustomXMLParts
            If Not part.BuiltIn AndAlso String.Compare(part.NamespaceURI, NamespaceSelvevik, True) = 0 Then
                result = part
                Exit For
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Inserts "&lt;field&gt;" into the PDF file name just before the first ".pdf", or at the end
    ''' if there is none. The caret is then put before the extension. For example, "Brief.pdf" plus
    ''' field Name gives "Brief&lt;Name&gt;.pdf", with the caret at 15 - 4 = 11, just before ".pdf".
    ''' </summary>
    Private Sub InsertFieldnameAsPlaceholder(Fieldname As String)
        Dim placeholder As String = "<" & Fieldname & ">"
        Dim position As Integer = tboDateiname.Text.IndexOf(_cExtensionPdf)
        Dim lengthExtension As Integer
        If position < 0 Then
            position = tboDateiname.TextLength
        Else
            lengthExtension = _cExtensionPdf.Length
        End If
        tboDateiname.Text = tboDateiname.Text.Insert(position, placeholder)
        tboDateiname.Focus()
        tboDateiname.SelectionStart = tboDateiname.TextLength - lengthExtension
        tboDateiname.SelectionLength = 0
    End Sub

    Private Sub EnableSerienmailControls(Enabling As Boolean)
        gboMailmergeFieldsForPlaceholder.Enabled = Enabling
    End Sub

    ''' <summary>
    ''' Sets the cell in column index 2 of every grid row to the same value, to tick or clear it for
    ''' all fields.
    ''' </summary>
    Private Sub SetApplyColumnForAllMailmergeFields(Value As Boolean)
        For Each row As DataGridViewRow In dgvFields.Rows
            row.Cells(2).Value = Value
        Next
    End Sub

    ''' <summary>
    ''' Joins folder and name and appends ".xlsx" unless the name already ends with it in any case.
    ''' "Liste" becomes "Liste.xlsx", while "Liste.XLSX" is left as it is.
    ''' </summary>
    Private Function GetFilenameWorkbookSerienmail() As String
        Dim filename As String = Nothing
        filename = Path.Combine(tboDirectoryWorkbook.Text, tboFilenameWorkbook.Text)
        If Not filename.ToLower().EndsWith(_cExtensionXlsx) Then
            filename &= _cExtensionXlsx
        End If
        Return filename
    End Function

    ''' <summary>
    ''' Handles a dropped string the same way as InsertFieldnameAsPlaceholder: it goes in front of
    ''' the first ".pdf", or at the end, with the caret placed before the extension.
    ''' </summary>
    Private Sub InsertTextIntoTextBox(ByRef tbo As TextBox, e As DragEventArgs)
        Dim placeholder As String = "<" & Convert.ToString(e.Data.GetData(GetType(String))) & ">"
        Dim position As Integer = tbo.Text.IndexOf(_cExtensionPdf)
        Dim lengthExtension As Integer
        If position < 0 Then
            position = tbo.TextLength
        Else
            lengthExtension = _cExtensionPdf.Length
        End If
        tbo.Text = tbo.Text.Insert(position, placeholder)
        tbo.Focus()
        tbo.SelectionStart = tbo.TextLength - lengthExtension
        tbo.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' Gives the dialog the current options and keeps its result only on OK; Cancel leaves
    ''' _OptionsPdfFile unchanged.
    ''' </summary>
    Private Sub OpenFormOptionsPdfFile()
        Dim frm As New frmOptionsPdfFile
        frm.OptionsPdfFile = _OptionsPdfFile
        If frm.ShowDialog() = DialogResult.OK Then
            _OptionsPdfFile = frm.OptionsPdfFile
        End If
        frm.Dispose()
        frm = Nothing
    End Sub

    ''' <summary>
    ''' Accepts only backspace and single characters that Integer.TryParse reads as a number;
    ''' setting Handled to True drops all other key presses, such as letters, minus or separators.
    ''' </summary>
    Private Sub CheckNumberOrBackspace(ByRef tbo As TextBox, e As KeyPressEventArgs)
        Dim number As Integer
        If CStr(e.KeyChar) = vbBack Then
            e.Handled = False
        ElseIf Integer.TryParse(CStr(e.KeyChar), number) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Opens the folder in the box. A path with "&lt;" or "&gt;" is first cut back to its fixed
    ''' leading folders by GetBaseFolder. If no such folder is left, nothing happens. The error
    ''' message names the box text, not the shortened folder.
    ''' </summary>
    Private Sub ShowFolder(ByRef tbo As TextBox)
        Dim errorDirectory As String = My.Resources.frmCreatePdfStrings.cErrorDirectory
        Dim messageMissingDirectory As String = My.Resources.frmCreatePdfStrings.MessageMissingDirectoryPdfFile
        If tbo.TextLength > 0 Then
            Dim folders As String()
            Dim folder As String
            If tbo.Text.IndexOf("<") = -1 AndAlso tbo.Text.IndexOf(">") = -1 Then
                folder = tbo.Text
            Else
                folders = tbo.Text.Split("\"c)
                folder = GetBaseFolder(folders, "\"c)
            End If
            If Not String.IsNullOrEmpty(folder) Then
                If clsFunctions.DirectoryExists(folder) Then
                    clsFunctions.FollowHyperlink(folder)
                Else
                    MessageBox.Show(String.Format(errorDirectory, tbo.Text), _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Else
            MessageBox.Show(messageMissingDirectory, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Scans from the last segment down to index 1 and keeps the highest placeholder-free index
    ''' found below the leftmost placeholder. Any placeholder resets that index. For
    ''' "C:\Briefe\&lt;Ort&gt;\Kunden", index 3 is set, reset at "&lt;Ort&gt;", then set to 1,
    ''' giving "C:\Briefe". An empty segment stops the scan, so a trailing backslash gives Nothing.
    ''' A result below 1 also gives Nothing, so a drive root alone is never returned.
    ''' </summary>
    Private Function GetBaseFolder(Folders As String(), Delimiter As Char) As String
        Dim baseFolder As String = Nothing
        Dim finished As Boolean
        Dim index As Integer
        Dim count As Integer = Folders.Count()
        Dim lastIndex As Integer
        If count >= 2 Then
            index = count - 1
            lastIndex = -1
            Do
                If Not String.IsNullOrEmpty(Folders(index)) Then
                    If Folders(index).IndexOf("<") >= 0 Or Folders(index).IndexOf(">") >= 0 Then
                        lastIndex = -1
                    ElseIf lastIndex < index Then
                        lastIndex = index
                    End If
                    index -= 1
                    If index = 0 Then
                        finished = True
                    End If
                Else
                    finished = True
                End If
            Loop Until finished
        End If
        If lastIndex >= 1 Then
            baseFolder = String.Join(CStr(Delimiter), Folders.Take(lastIndex + 1))
        End If
        Return baseFolder
    End Function

    ''' <summary>
    ''' Runs only when the user checked the option; it uses the PDF folder box.
    ''' </summary>
    Private Sub OpenBasefolder()
        If chkOpenBaseFolder.Checked Then
            ShowFolder(tboFolderPdfFile)
        End If
    End Sub

    Private Sub OpenPdfFiles()
        ' Does nothing unless an export has filled _PdfFilesToOpen.
        If chkOpenPdfFiles.Checked AndAlso _PdfFilesToOpen IsNot Nothing AndAlso _PdfFilesToOpen.Count > 0 Then
            For Each pdfFile As String In _PdfFilesToOpen
                clsFunctions.FollowHyperlink(pdfFile)
            Next
        End If
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Updates the status counter; DoEvents lets the status strip repaint while the long-running
    ''' work holds the UI thread.
    ''' </summary>
    Private Sub _pdf_DocumentChecked(Counter As Integer) Handles _pdf.DocumentChecked
        Dim counterText As String = My.Resources.frmCreatePdfStrings.cCounterText
        tslCounter.Text = counterText & Space(1) & Counter.ToString()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Same counter update as above, driven by the clsMailmergeDocument instance created for each
    ''' export.
    ''' </summary>
    Private Sub _mmc_SectionChecked(Counter As Integer) Handles _mmc.SectionChecked
        Dim counterText As String = My.Resources.frmCreatePdfStrings.cCounterText
        tslCounter.Text = counterText & Space(1) & Counter.ToString()
        System.Windows.Forms.Application.DoEvents()
    End Sub

#End Region

#Region "Enums"

    ''' <summary>
    ''' Follows the same radio buttons as modDefinitions.enOverwriteFile, but is used only for the
    ''' settings stored in the document.
    ''' </summary>
    Private Enum enExistingFileMode As Integer
        Skip = 0
        Overwrite = 1
        CreateWithUniqueNumber = 2
    End Enum

    ''' <summary>
    ''' The end-of-document button selects EndOfDocument; any other state maps to CursorPosition.
    ''' </summary>
    Private Enum enInsertParameterMode As Integer
        EndOfDocument = 0
        CursorPosition = 1
    End Enum

    ''' <summary>
    ''' Set by GetMergeMode; OnlyMerging is used when neither creation button is checked.
    ''' </summary>
    Private Enum enMergeMode As Integer
        CreatingWithoutMerging = 0
        CreatingWithMerging = 1
        OnlyMerging = 2
    End Enum

    ''' <summary>
    ''' Decides in GetPropertiesOfCustomXmlPart whether the workbook folder and file name are
    ''' stored.
    ''' </summary>
    Private Enum enWorkbookMode As Integer
        NoCreating = 0
        CreatingWithoutSaving = 1
        CreatingWithSaving = 2
    End Enum

#End Region

End Class
