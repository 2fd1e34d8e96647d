Imports Microsoft.Office.Interop.Word

''' <summary>
''' Collects facts about one Word document into cached fields. Callers set the document, call the
''' Get... methods they need, and then read the read-only properties. Each property holds its type's
''' default until its filling method has run.
''' </summary>
Public Class clsInfoDocument

    ''' <summary>
    ''' Used as the message of the ArgumentNullException that every Get... method throws when no
    ''' document is set. The CheckFor... functions return False instead of throwing.
    ''' </summary>
    Private _cErrorNoDocument As String = My.Resources.clsInfoDocumentStrings._cErrorNoDocument
    Private _Doc As Microsoft.Office.Interop.Word.Document
    Private _DocumentName As String
    Private _Datasource As String
    Private _DatasourceConnectionString As String
    Private _DatasourceQueryString As String
    Private _AttachedTemplate As String
    Private _DatasourceType As String
    Private _DocumentType As String
    Private _DatafieldsCount As Integer
    Private _CountRecords As Integer
    Private _FirstActivatedRecordNumber As Integer
    Private _LastActivatedRecordNumber As Integer
    Private _CountActivatedRecords As Integer
    Private _CountTablesOfContents As Integer
    Private _CountPages As Integer
    Private _CountSections As Integer


    ''' <summary>
    ''' The document that every method reads. Replacing it does not clear values already cached from
    ''' the previous document.
    ''' </summary>
    Public Property doc() As Microsoft.Office.Interop.Word.Document
        Get
            Return _Doc
        End Get
        Set(value As Microsoft.Office.Interop.Word.Document)
            _Doc = value
        End Set
    End Property
    Public ReadOnly Property DocumentName() As String
        Get
            Return _DocumentName
        End Get

    End Property
    Public ReadOnly Property Datasource() As String
        Get
            Return _Datasource
        End Get

    End Property
    Public ReadOnly Property DatasourceConnectionString() As String
        Get
            Return _DatasourceConnectionString
        End Get

    End Property
    Public ReadOnly Property DatasourceQueryString() As String
        Get
            Return _DatasourceQueryString
        End Get

    End Property
    Public ReadOnly Property AttachedTemplate() As String
        Get
            Return _AttachedTemplate
        End Get

    End Property
    Public ReadOnly Property DatasourceType() As String
        Get
            Return _DatasourceType
        End Get

    End Property
    Public ReadOnly Property DocumentType() As String
        Get
            Return _DocumentType
        End Get

    End Property
    Public ReadOnly Property DatafieldsCount() As Integer
        Get
            Return _DatafieldsCount
        End Get

    End Property
    Public ReadOnly Property CountRecords() As Integer
        Get
            Return _CountRecords
        End Get

    End Property
    ''' <summary>
    ''' Filled by GetMailMergeInfo from the first record of the merge query. The setter lets a
    ''' caller overwrite it; the class itself never reads it back.
    ''' </summary>
    Public Property FirstActivatedRecordNumber() As Integer
        Get
            Return _FirstActivatedRecordNumber
        End Get
        Set(ByVal value As Integer)
            _FirstActivatedRecordNumber = value
        End Set
    End Property
    Public Property LastActivatedRecordNumber() As Integer
        Get
            Return _LastActivatedRecordNumber
        End Get
        Set(ByVal value As Integer)
            _LastActivatedRecordNumber = value
        End Set
    End Property
    Public ReadOnly Property CountActivatedRecords() As Integer
        Get
            Return _CountActivatedRecords
        End Get

    End Property
    Public ReadOnly Property CountTablesOfContents() As Integer
        Get
            Return _CountTablesOfContents
        End Get
    End Property
    Public ReadOnly Property CountPages() As Integer
        Get
            Return _CountPages
        End Get
    End Property
    Public ReadOnly Property CountSections() As Integer
        Get
            Return _CountSections
        End Get
    End Property

    Public Sub New()

    End Sub
    ''' <summary>
    ''' ByRef is used here, but only the reference is stored, so later calls work on the caller's
    ''' live document object.
    ''' </summary>
    Public Sub New(ByRef doc As Document)
        _Doc = doc
    End Sub
    Public Sub GetAttachedTemplateInfo()
        Dim eTemplate As Template
        If Not _Doc Is Nothing Then
            ' The attached template's full path is stored. For a document based on the default
            ' template, this is that template's path.
            eTemplate = _Doc.AttachedTemplate
            _AttachedTemplate = eTemplate.FullName
        Else
            Throw New ArgumentNullException(_cErrorNoDocument)
        End If
    End Sub
    Public Sub GetDocumentInfo()
        If Not _Doc Is Nothing Then
            _DocumentName = _Doc.Name

            ' Returns the mail-merge label whenever the document is in any merge state, whatever
            ' its file type.
            _DocumentType = GetDocumentType(_Doc)
        Else
            Throw New ArgumentNullException(_cErrorNoDocument)

        End If
    End Sub
    Public Sub GetCountTablesOfContents()
        If Not _Doc Is Nothing Then
            _CountTablesOfContents = _Doc.TablesOfContents.Count
        Else
            Throw New ArgumentNullException(_cErrorNoDocument)
        End If
    End Sub
    Public Sub GetCountPages()
        If Not _Doc Is Nothing Then
            ' Counts pages as laid out in the first pane of the document's active window. This
            ' needs the document to have a window, and the result follows Word's current
            ' pagination.
            _CountPages = _Doc.ActiveWindow.Panes(1).Pages.Count
        Else
            Throw New ArgumentNullException(_cErrorNoDocument)
        End If

    End Sub
    Public Sub GetCountSections()
        If Not _Doc Is Nothing Then
            _CountSections = _Doc.Sections.Count
        Else
            Throw New ArgumentNullException(_cErrorNoDocument)
        End If

    End Sub

    ''' <summary>
    ''' Reads the data source details and record range without moving the user's position for good.
    ''' It saves the active record, moves to the boundary records to read their numbers, and then
    ''' moves back.
    ''' </summary>
    Public Sub GetMailMergeInfo()
        Dim ActiveRecordNumber As Integer
        Dim cMessageNoConnection As String = My.Resources.clsInfoDocumentStrings.cMessageConnection
        If Not _Doc Is Nothing Then
            Try


                ' A document in the normal, non-merge state leaves every data-source field at its
                ' previous value.
                If Not (_Doc.MailMerge.State = WdMailMergeState.wdNormalDocument) Then

                    With _Doc.MailMerge

                        _Datasource = .DataSource.Name
                        ' An empty source name means nothing is attached, so only the connection
                        ' string is set, to a message. The other fields keep their earlier values.
                        If Not String.IsNullOrEmpty(_Datasource) Then

                            _DatasourceType = GetDatasourceType(CType(.DataSource.Type, Integer))

                            _DatasourceConnectionString = .DataSource.ConnectString
                            _DatasourceQueryString = .DataSource.QueryString
                            _DatafieldsCount = .DataSource.DataFields.Count

                            ' Saved so the record the user was viewing can be restored at the end.
                            ActiveRecordNumber = .DataSource.ActiveRecord

                            _CountRecords = .DataSource.RecordCount

                            .DataSource.ActiveRecord = WdMailMergeActiveRecord.wdFirstDataSourceRecord

                            ' Word reports -1 when the source cannot give a count. Jumping to the
                            ' last data-source record then gives the count as that record's
                            ' number. For example, a 50-row source without a known count yields
                            ' 50.
                            If _CountRecords = -1 Then
                                .DataSource.ActiveRecord = WdMailMergeActiveRecord.wdLastDataSourceRecord

                                _CountRecords = .DataSource.ActiveRecord
                                .DataSource.ActiveRecord = WdMailMergeActiveRecord.wdFirstDataSourceRecord
                            End If

                            ' wdFirstRecord and wdLastRecord refer to the records in the merge
                            ' query, not the whole source. With a filter that leaves rows 3 to 10,
                            ' these read 3 and 10, while the record count stays 50.
                            .DataSource.ActiveRecord = WdMailMergeActiveRecord.wdFirstRecord
                            _FirstActivatedRecordNumber = .DataSource.ActiveRecord
                            .DataSource.ActiveRecord = WdMailMergeActiveRecord.wdLastRecord
                            _LastActivatedRecordNumber = .DataSource.ActiveRecord
                            ' Restores the saved record number by casting it back to the enum
                            ' type, since ActiveRecord also accepts plain record numbers.
                            .DataSource.ActiveRecord = CType(ActiveRecordNumber, WdMailMergeActiveRecord)

                        Else
                            _DatasourceConnectionString = cMessageNoConnection
                        End If

                    End With
                End If

            Catch ex As Exception

                ' Rethrows the original exception unchanged. If an error occurs part way through,
                ' the active record may stay moved.
                Throw
            End Try
        Else
            Throw New ArgumentNullException(_cErrorNoDocument)
        End If
    End Sub
    ''' <summary>
    ''' A merge state takes priority over the file type. Plain documents, templates and framesets
    ''' get their own labels, and any other type returns an empty string.
    ''' </summary>
    Private Function GetDocumentType(ByRef doc As Document) As String
        Dim eType As String = ""
        Dim cDocumentTypeNormal As String = My.Resources.clsInfoDocumentStrings.DocumentTypeNormal
        Dim cDocumentTypeTemplate As String = My.Resources.clsInfoDocumentStrings.DocumentTypeTemplate
        Dim cDocumentTypeMailMerge As String = My.Resources.clsInfoDocumentStrings.DocumentTypeMailMerge

        Dim eState As WdMailMergeState = doc.MailMerge.State
        If eState = WdMailMergeState.wdNormalDocument Then
            Select Case doc.Type
                Case WdDocumentType.wdTypeDocument
                    eType = cDocumentTypeNormal

                Case WdDocumentType.wdTypeTemplate
                    eType = cDocumentTypeTemplate

                Case WdDocumentType.wdTypeFrameset
                    eType = "Frameset"
                Case Else

            End Select
        Else
            eType = cDocumentTypeMailMerge
        End If
        Return eType
    End Function
    ''' <summary>
    ''' Maps the numeric data-source type to a display text. For example, 2 gives the Excel message,
    ''' -1 gives the no-merge-info message, and any value not listed gives the unknown message.
    ''' </summary>
    Private Function GetDatasourceType(ByVal DataSourceType As Integer) As String
        Dim eType As String = ""
        Dim cMessageAccess As String = My.Resources.clsInfoDocumentStrings.MessageMergeInfoFromAccessDDE
        Dim cMessageExcel As String = My.Resources.clsInfoDocumentStrings.MessageMergeInfoFromExcelDDE
        Dim cMessageMSQuery As String = My.Resources.clsInfoDocumentStrings.MessageMergeInfoFromMSQueryDDE
        Dim cMessageODSO As String = My.Resources.clsInfoDocumentStrings.MessageMergeInfoFromODSO
        Dim cMessageNoMergeInfo As String = My.Resources.clsInfoDocumentStrings.MessageNoMergeInfo
        Dim cMessageUnknown As String = My.Resources.clsInfoDocumentStrings.MessageUnknown

        Select Case DataSourceType
            Case WdMailMergeDataSource.wdMergeInfoFromAccessDDE
                eType = cMessageAccess
            Case WdMailMergeDataSource.wdMergeInfoFromExcelDDE
                eType = cMessageExcel
            Case WdMailMergeDataSource.wdMergeInfoFromMSQueryDDE
                eType = cMessageMSQuery
            Case WdMailMergeDataSource.wdMergeInfoFromODBC
                eType = "ODBC"
            Case WdMailMergeDataSource.wdMergeInfoFromODSO
                eType = cMessageODSO
            Case WdMailMergeDataSource.wdMergeInfoFromWord
                eType = "Microsoft Word"
            Case WdMailMergeDataSource.wdNoMergeInfo
                eType = cMessageNoMergeInfo
            Case Else
                eType = cMessageUnknown
        End Select
        Return eType
    End Function
    ''' <summary>
    ''' Checks only floating shapes of type text box in the document's shape collection. Text boxes
    ''' inside headers, footers or inline content are not visited. It returns True at the first
    ''' merge field found.
    ''' </summary>
    Public Function CheckForMailmergeFieldsInTextboxes() As Boolean
        Dim eInDocumentTextBox As Boolean
        ' Needed because Exit For in the inner loop leaves only the field loop. This flag then
        ' ends the shape loop too.
        Dim eCheckForFields As Boolean
        ' With no document set, the result is False and no exception is thrown.
        If Not _Doc Is Nothing Then
            If _Doc.Shapes.Count > 0 Then
                For Each voShape As Shape In _Doc.Shapes
                    If voShape.Type = Microsoft.Office.Core.MsoShapeType.msoTextBox Then
                        If voShape.TextFrame.TextRange.Fields.Count > 0 Then
                            For Each vField As Field In voShape.TextFrame.TextRange.Fields
                                If vField.Type = WdFieldType.wdFieldMergeField Then
                                    eInDocumentTextBox = True
                                    eCheckForFields = True
                                    Exit For
                                End If
                            Next
                        End If

                    End If
                    If eCheckForFields = True Then Exit For
                Next
            End If
        End If
        Return eInDocumentTextBox
    End Function
    ''' <summary>
    ''' Looks only at the primary header of the first section. First-page or even-page headers and
    ''' later sections are not checked, so merge fields there return False.
    ''' </summary>
    Public Function CheckForMailmergeFieldsInHeader() As Boolean
        Dim eInHeader As Boolean
        If Not _Doc Is Nothing Then
            Dim oHeaderFooter As HeaderFooter = _Doc.Sections(1).Headers(WdHeaderFooterIndex.wdHeaderFooterPrimary)
            If oHeaderFooter.Range.Fields.Count > 0 Then
                ' Stops at the first merge field. Other field types in the header are skipped.
                For Each field As Field In oHeaderFooter.Range.Fields
                    If field.Type = WdFieldType.wdFieldMergeField Then
                        eInHeader = True
                        Exit For
                    End If
                Next
            End If
        End If

        Return eInHeader
    End Function
    ''' <summary>
    ''' Same rule as the header check, applied to the primary footer of the first section only. It
    ''' returns False when no document is set.
    ''' </summary>
    Public Function CheckForMailmergeFieldsInFooter() As Boolean
        Dim eInFooter As Boolean
        If Not _Doc Is Nothing Then
            Dim oHeaderFooter As HeaderFooter = _Doc.Sections(1).Footers(WdHeaderFooterIndex.wdHeaderFooterPrimary)
            If oHeaderFooter.Range.Fields.Count > 0 Then
                For Each field As Field In oHeaderFooter.Range.Fields
                    If field.Type = WdFieldType.wdFieldMergeField Then
                        eInFooter = True
                        Exit For
                    End If
                Next
            End If
        End If
        Return eInFooter
    End Function

End Class
