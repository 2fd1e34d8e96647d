Imports Microsoft.Office.Interop.Word
''' <summary>
''' Builds the full path for one merge record's PDF from a directory template and a file name
''' template. It replaces &lt;Field&gt; placeholders with the record's values and resolves clashes
''' with existing files according to OptionOverwrite.
''' </summary>
Public Class clsPdfFile

    Private Const _cUnderscore As String = "_"
    Private Const _cExtensionPdf As String = ".pdf"
    Private Const _cCloseTag As String = ">"
    Private Const _cOpenTag As String = "<"

    Private Const _cMaxLengthFilename As Integer = 255
    Private _doc As Microsoft.Office.Interop.Word.Document
    ''' <summary>
    ''' Holds the current record's values in the same order as PlaceholdersFilename. Entry i
    ''' replaces placeholder i, so this list needs at least as many items.
    ''' </summary>
    Private _PlaceholdersFilenameValues As List(Of String)
    ''' <summary>
    ''' Parallel to PlaceholdersDirectory in the same way.
    ''' </summary>
    Private _PlaceholdersDirectoryValues As List(Of String)
    Private _SystemDateStringFilename As String
    ''' <summary>
    ''' Set by GetFilenamePdf. False means an existing file is kept and no PDF is to be written for
    ''' this record.
    ''' </summary>
    Private _CreateNewPdfFile As Boolean
    Private _OptionOverwrite As modDefinitions.enOverwriteFile
    Public Event DocumentChecked(ByVal Counter As Integer)

    Public Property doc As Microsoft.Office.Interop.Word.Document
        Get
            Return _doc
        End Get
        Set(value As Microsoft.Office.Interop.Word.Document)
            _doc = value
        End Set
    End Property

    Public Property Directory As String
    Public Property Filename As String
    Public Property FromRecord As Integer
    Public Property ToRecord As Integer
    Public Property IsCurrentRecord As Boolean
    Public Property RecordCount As Integer
    Public Property OptionsPdfFile As clsOptionsPdfFile
    Public Property ShowPdfFile As Boolean
    Public Property PlaceholdersDirectory As List(Of String)
    Public Property PlaceholdersFilename As List(Of String)
    Public Property WithSerienmail As Boolean
    Public Property ValuesSerienmail As Object(,)

    ''' <summary>
    ''' Exposed as Integer and stored as the enum with no range check. Any value other than SkipFile
    ''' or OverwriteFile makes GetFilenamePdf choose a numbered name.
    ''' </summary>
    Public Property OptionOverwrite As Integer
        Get
            Return _OptionOverwrite
        End Get
        Set(value As Integer)
            _OptionOverwrite = CType(value, modDefinitions.enOverwriteFile)
        End Set
    End Property

    Public Property MaxFiles As Integer
    Public Property HasDocumentTableOfContents As Boolean
    Public ReadOnly Property CountFilesCreated As Integer
    Public ReadOnly Property CountFilesSkipped As Integer
    Public ReadOnly Property CountErrors As Integer
    Public ReadOnly Property CountErrorsCheckIncluded As Integer
    Public ReadOnly Property CountMissingValuesForPlaceholders As Integer
    Public ReadOnly Property CountExcludedRecords As Integer
    Public ReadOnly Property PdfFilesToOpen As List(Of String)
    Public ReadOnly Property MessageBeforeCancel As String
    Public ReadOnly Property Messages As List(Of MessageModel)


    Public Sub New()

    End Sub

    Public Sub New(ByRef doc As Microsoft.Office.Interop.Word.Document)
        _doc = doc
    End Sub

    ''' <summary>
    ''' Exports one PDF per record of the main document itself, without merging: each record of the
    ''' range (the active one, or FromRecord to ToRecord, at most MaxFiles when that is set) becomes
    ''' the active record, so the document shows its values, and the placeholders get that record's
    ''' field values. A record with an empty value for a placeholder gets no file. Results go to the
    ''' counters, Messages and, when enabled, PdfFilesToOpen and ValuesSerienmail.
    ''' </summary>
    Public Sub CreatePdfFiles()
        Dim strMessageExistingFile As String = My.Resources.clsMailmergeDocumentStrings.MessageExistingFile
        Dim strMessageMissingValueForPlaceholder As String = My.Resources.clsMailmergeDocumentStrings.MessageMissingValueForPlaceholder
        Dim strErrorMessageFilenameTooLong As String = My.Resources.clsMailmergeDocumentStrings.ErrorMessageFilenameTooLong
        Dim strMessageError As String = My.Resources.clsMailmergeDocumentStrings.MessageError
        Dim intFromRecord As Integer = _FromRecord
        Dim intToRecord As Integer = _ToRecord
        Dim intCountRecords As Integer = 0
        Dim strPdfFilename As String
        Dim options As clsOptionsPdfFile = If(_OptionsPdfFile, New clsOptionsPdfFile With {.IncludeDocProps = True, .DocStructureTags = True, .BitmapMissingFonts = True, .PdfACompatible = False})

        If _ShowPdfFile Then
            _PdfFilesToOpen = New List(Of String)
        End If
        _Messages = New List(Of MessageModel)

        Try
            With _doc.MailMerge.DataSource
                If _IsCurrentRecord Then
                    intFromRecord = .ActiveRecord
                    intToRecord = .ActiveRecord
                End If

                For intRecord As Integer = intFromRecord To intToRecord
                    If _MaxFiles > 0 AndAlso intCountRecords >= _MaxFiles Then
                        Exit For
                    End If
                    intCountRecords += 1
                    .ActiveRecord = intRecord

                    _PlaceholdersDirectoryValues = GetPlaceholderValues(_PlaceholdersDirectory)
                    _PlaceholdersFilenameValues = GetPlaceholderValues(_PlaceholdersFilename)
                    strPdfFilename = Nothing
                    If Not _PlaceholdersDirectoryValues.Contains(String.Empty) AndAlso Not _PlaceholdersFilenameValues.Contains(String.Empty) Then
                        strPdfFilename = GetFilenamePdf()
                    End If

                    If String.IsNullOrEmpty(strPdfFilename) Then
                        _CountMissingValuesForPlaceholders += 1
                        _Messages.Add(New MessageModel() With {.RecordNumber = intRecord, .MessageText = strMessageMissingValueForPlaceholder})
                    Else
                        If _WithSerienmail Then
                            ' Row 0 holds the field names, the last column the path of the PDF file.
                            For i = 0 To _ValuesSerienmail.GetUpperBound(1) - 1
                                _ValuesSerienmail(intCountRecords, i) = .DataFields(_ValuesSerienmail(0, i).ToString).Value
                            Next
                            _ValuesSerienmail(intCountRecords, _ValuesSerienmail.GetUpperBound(1)) = strPdfFilename
                        End If

                        If strPdfFilename.Length > _cMaxLengthFilename Then
                            _CountErrors += 1
                            _Messages.Add(New MessageModel() With {.RecordNumber = intRecord, .MessageText = String.Format(strErrorMessageFilenameTooLong, strPdfFilename, _cMaxLengthFilename)})
                        ElseIf _CreateNewPdfFile Then
                            _doc.ExportAsFixedFormat(strPdfFilename, WdExportFormat.wdExportFormatPDF, False, WdExportOptimizeFor.wdExportOptimizeForPrint, WdExportRange.wdExportAllDocument, 1, 1, WdExportItem.wdExportDocumentContent, options.IncludeDocProps, True, WdExportCreateBookmarks.wdExportCreateNoBookmarks, options.DocStructureTags, options.BitmapMissingFonts, options.PdfACompatible)
                            _CountFilesCreated += 1
                            If _ShowPdfFile AndAlso _CountFilesCreated <= 3 Then
                                _PdfFilesToOpen.Add(strPdfFilename)
                            End If
                        Else
                            _CountFilesSkipped += 1
                            _Messages.Add(New MessageModel() With {.RecordNumber = intRecord, .MessageText = String.Format(strMessageExistingFile, strPdfFilename)})
                        End If
                    End If

                    RaiseEvent DocumentChecked(intCountRecords)
                Next
            End With
        Catch ex As Exception
            _CountErrors += 1
            Throw New Exception(String.Format(strMessageError, intCountRecords, ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' The active record's value for each placeholder, in the placeholders' order; a system-date
    ''' placeholder gets the date text, the same for every record.
    ''' </summary>
    Private Function GetPlaceholderValues(Placeholders As List(Of String)) As List(Of String)
        Dim values As New List(Of String)

        If Placeholders IsNot Nothing Then
            For Each Placeholder As String In Placeholders
                If Placeholder.StartsWith(clsFunctions.GetSystemDatePrefix()) Then
                    If String.IsNullOrEmpty(_SystemDateStringFilename) Then
                        _SystemDateStringFilename = clsFunctions.GetSystemDateStringForPlaceholder(Placeholder)
                    End If
                    values.Add(_SystemDateStringFilename)
                Else
                    values.Add(_doc.MailMerge.DataSource.DataFields(Placeholder).Value)
                End If
            Next
        End If

        Return values
    End Function

    ''' <summary>
    ''' Example: Directory "C:\Out\&lt;City&gt;", Filename "Letter &lt;No&gt;" and the values
    ''' "Berlin" and "7" give "C:\Out\Berlin\Letter 7.pdf", if the name checks leave them unchanged.
    ''' If that file exists, SkipFile returns it with _CreateNewPdfFile False and OverwriteFile
    ''' returns it as it is. Otherwise "Letter 7_1.pdf", "Letter 7_2.pdf" and so on are tried until
    ''' a free name is found.
    ''' </summary>
    Private Function GetFilenamePdf() As String

        Dim strReturn As String = Nothing
        Dim strDir As String = Nothing
        Dim strFilename As String = Nothing
        Dim blnFound As Boolean
        Dim intCount As Integer
        Dim strExtension As String = String.Empty
        Dim blnCheck As Boolean = True

        ' Reset on every call, so the flag describes only the path returned last.
        _CreateNewPdfFile = True

        ' The extension is added only when the template lacks it, so it is not doubled.
        If Not _Filename.EndsWith(_cExtensionPdf) Then
            strExtension = _cExtensionPdf
        End If
        strDir = GetDirectoryPdf()

        Try

            If Not clsFunctions.DirectoryExistsOrCreated(strDir) Then
                blnCheck = False
            End If

        Catch ex As Exception
            blnCheck = False
        End Try

        ' When the directory cannot be found or created, the method returns Nothing while
        ' _CreateNewPdfFile stays True, so callers must check the returned path itself.
        If blnCheck Then
            strFilename = GetFilenamePdfWithoutDirectory()

            Do
                If intCount = 0 Then
                    strReturn = System.IO.Path.Combine(strDir, strFilename) & strExtension
                Else
                    ' The counter goes before the closing ".pdf" of the built path, as "_n.pdf".
                    strReturn = System.IO.Path.ChangeExtension(System.IO.Path.Combine(strDir, strFilename) & strExtension, Nothing) & _cUnderscore & intCount.ToString & _cExtensionPdf
                End If

                If Not clsFunctions.ExistsFile(strReturn) Then
                    blnFound = True
                Else
                    If _OptionOverwrite = modDefinitions.enOverwriteFile.SkipFile Then
                        blnFound = True
                        _CreateNewPdfFile = False
                    ElseIf _OptionOverwrite = modDefinitions.enOverwriteFile.OverwriteFile Then
                        blnFound = True
                    Else
                        intCount += 1
                    End If
                End If

            Loop Until blnFound

        End If

        Return strReturn

    End Function

    Private Function GetFilenamePdfWithoutDirectory() As String

        'Wenn in dem Namen der PDF-Datei Platzhalter vorkommen, dann werden diese jetzt repaliziert.
        'Bsp.: In der Datei "Serienbrief.docx" ist das Feld "FamName und das Feld "GivName".
        'Dann ergibt sich als Text der PDF-Datei, dass die Werte von FamName und GivName in dem Dokumentnamen enthalten
        '(ohne Dateiendung).
        'Der Dateiname wäre dann also z. B.: "Blume, Vera.pdf"

        Dim strReturn As String = Nothing
        Dim i As Integer

        strReturn = _Filename
        ' Placeholders are written as <Name>. A placeholder absent from the template changes
        ' nothing, and a template without any is used as it is.
        If _PlaceholdersFilename IsNot Nothing AndAlso _PlaceholdersFilename.Count > 0 Then
            For i = 0 To _PlaceholdersFilename.Count - 1
                strReturn = strReturn.Replace(_cOpenTag & _PlaceholdersFilename(i) & _cCloseTag, _PlaceholdersFilenameValues(i))
            Next
        End If

        ' The record values are inserted raw, and only the finished name goes through
        ' CheckDirectoryOrFileName together with the template text.
        strReturn = clsFunctions.CheckDirectoryOrFileName(strReturn)

        Return strReturn

    End Function

    Private Function GetDirectoryPdf() As String

        'Wenn in den Verzeichnisnamen der PDF-Datei Platzhalter vorkommen, dann werden diese jetzt repaliziert.
        'Bsp.: In der Datei "Serienbrief.docx" ist das Feld "FamName und die Wert z. B. in dem aktuellen Datensatz
        'dieses Feldes sei "Blume".
        'Dann ergibt sich als Verzeichnis der PDF-Datei z. B.: "Blume"

        Dim strReturn As String = Nothing
        Dim i As Integer

        strReturn = _Directory
        If _PlaceholdersDirectory IsNot Nothing AndAlso _PlaceholdersDirectory.Count > 0 Then
            For i = 0 To _PlaceholdersDirectory.Count - 1
                ' Here each value is checked on its own rather than the whole path, so the
                ' separators and drive in the directory template never pass through that check.
                strReturn = strReturn.Replace(_cOpenTag & _PlaceholdersDirectory(i) & _cCloseTag, clsFunctions.CheckDirectoryOrFileName(_PlaceholdersDirectoryValues(i)))
            Next
        End If

        Return strReturn

    End Function

End Class
