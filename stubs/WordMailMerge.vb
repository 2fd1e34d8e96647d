' Stand-in for Microsoft Word's mail merge (Microsoft.Office.Interop.Word.MailMerge and its data
' source): no COM here. The data source is a CSV file (first line the field names, separated by
' ";", "," or tab); Execute really merges the chosen records into a new document, one section per
' record closed by a next-page section break, followed by the final empty paragraph, as Word does.

Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Word

    ''' <summary>
    ''' OpenDataSource loads the CSV into MailMergeDataSource. The header row gives the trimmed
    ''' field names and the later rows the records; the active record becomes 1, the range goes back
    ''' to its defaults, and a plain document turns into a form-letter main document. State is
    ''' derived each time from the main-document type and whether a file name is held. Execute
    ''' builds the result record by record: AppendRecord maps every source offset to its offset in
    ''' the new text so that fields, content controls and tables are re-anchored, and
    ''' SuppressedPositions marks the paragraphs to drop. DataFields and DisplayValue read the
    ''' active record through ValueOf.
    ''' </summary>
    Public Class MailMerge
        Private ReadOnly _doc As Document
        Private ReadOnly _dataSource As MailMergeDataSource
        Private _mainDocumentType As WdMailMergeMainDocType = WdMailMergeMainDocType.wdNotAMergeDocument

        Friend Sub New(doc As Document)
            _doc = doc
            _dataSource = New MailMergeDataSource()
        End Sub

        Public Property Destination As WdMailMergeDestination = WdMailMergeDestination.wdSendToNewDocument
        Public Property SuppressBlankLines As Boolean = True
        Public Property WizardState As Integer
        ''' <summary>0: the main document shows the active record's values (as in its PDF); True (-1): «Name».</summary>
        Public Property ViewMailMergeFieldCodes As Integer

        Public Property MainDocumentType As WdMailMergeMainDocType
            Get
                Return _mainDocumentType
            End Get
            Set(value As WdMailMergeMainDocType)
                _mainDocumentType = value
                If value = WdMailMergeMainDocType.wdNotAMergeDocument Then _dataSource.Detach()
            End Set
        End Property

        Public ReadOnly Property State As WdMailMergeState
            Get
                If _mainDocumentType = WdMailMergeMainDocType.wdNotAMergeDocument Then Return WdMailMergeState.wdNormalDocument
                If _dataSource.IsOpen Then Return WdMailMergeState.wdMainAndDataSource
                Return WdMailMergeState.wdMainDocumentOnly
            End Get
        End Property

        Public ReadOnly Property DataSource As MailMergeDataSource
            Get
                Return _dataSource
            End Get
        End Property

        Public ReadOnly Property Fields As MailMergeFields
            Get
                Return New MailMergeFields(_doc)
            End Get
        End Property

        ''' <summary>
        ''' Attaches a CSV file as the data source and makes the document a form-letter main document;
        ''' the first record becomes the active one.
        ''' </summary>
        Public Sub OpenDataSource(Name As String, Optional Format As Object = Nothing, Optional ConfirmConversions As Object = Nothing,
                                  Optional [ReadOnly] As Object = Nothing, Optional LinkToSource As Object = Nothing,
                                  Optional AddToRecentFiles As Object = Nothing, Optional PasswordDocument As Object = Nothing,
                                  Optional PasswordTemplate As Object = Nothing, Optional Revert As Object = Nothing,
                                  Optional WritePasswordDocument As Object = Nothing, Optional WritePasswordTemplate As Object = Nothing,
                                  Optional Connection As Object = Nothing, Optional SQLStatement As Object = Nothing,
                                  Optional SQLStatement1 As Object = Nothing, Optional OpenExclusive As Object = Nothing,
                                  Optional SubType As Object = Nothing)
            ' SQLStatement only fills QueryString, and every CSV row becomes a record; Word
            ' instead retrieves the records through that query. Format, ReadOnly, the passwords
            ' and the other options are ignored here, while Word acts on them.
            _dataSource.Load(System.IO.Path.GetFullPath(Name), If(Connection Is Nothing, String.Empty, CStr(Connection)),
                             If(SQLStatement Is Nothing, Nothing, CStr(SQLStatement)))
            If _mainDocumentType = WdMailMergeMainDocType.wdNotAMergeDocument Then
                _mainDocumentType = WdMailMergeMainDocType.wdFormLetters
            End If
        End Sub

        ''' <summary>
        ''' Merges the records DataSource.FirstRecord to LastRecord (wdDefaultLastRecord: to the last
        ''' one) into a new document, which becomes the active document.
        ''' </summary>
        Public Sub Execute(Optional Pause As Object = Nothing)
            ' Pause is ignored; in Word, True makes the merge pause and show a troubleshooting
            ' dialog when it finds an error.
            If State <> WdMailMergeState.wdMainAndDataSource Then
                Throw New InvalidOperationException("This document is not a main document with a data source.")
            End If
            ' Word can also merge to a printer, e-mail or fax; here any destination other than a
            ' new document throws NotSupportedException.
            If Destination <> WdMailMergeDestination.wdSendToNewDocument Then
                Throw New NotSupportedException("The Word stand-in merges to a new document only.")
            End If
            Dim first As Integer = Math.Max(1, _dataSource.FirstRecord)
            Dim last As Integer = _dataSource.LastRecord
            If last = WdMailMergeDefaultRecord.wdDefaultLastRecord OrElse last > _dataSource.RecordCount Then last = _dataSource.RecordCount
            If first > last Then
                Throw New InvalidOperationException("The merge range " & _dataSource.FirstRecord & "-" & _dataSource.LastRecord & " holds no records.")
            End If
            Dim app As Application = _doc.Application
            Dim name As String = app.NextName(True)
            Dim result As New Document(app, name, name)
            result.CopyStylesFrom(_doc)
            Dim text As New StringBuilder()
            For record As Integer = first To last
                AppendRecord(result, text, record)
            Next
            text.Append(Document.CharPara)
            result.SetText(text.ToString())
            app.SetActiveDocument(result)
        End Sub

        ''' <summary>
        ''' Copies the main document's text without its final paragraph mark, merge fields replaced by
        ''' the record's values, then closes the section with a next-page section break. Content
        ''' controls, formatting, tables and other fields keep their places in the copy.
        ''' </summary>
        Private Sub AppendRecord(result As Document, text As StringBuilder, record As Integer)
            Dim src As String = _doc._text
            Dim bodyEnd As Integer = src.Length - 1
            Dim mergeFieldAt As New Dictionary(Of Integer, Field)
            For Each sp As TextSpan In _doc._spans
                If sp.Kind = SpanKind.Field AndAlso CType(sp.Item, Field).Type = WdFieldType.wdFieldMergeField AndAlso sp.End <= bodyEnd Then
                    mergeFieldAt(sp.Start) = CType(sp.Item, Field)
                End If
            Next
            Dim skip As Boolean() = SuppressedPositions(record, bodyEnd, mergeFieldAt)
            Dim map(bodyEnd) As Integer
            Dim p As Integer = 0
            While p < bodyEnd
                map(p) = text.Length
                If skip(p) Then
                    p += 1
                    Continue While
                End If
                Dim f As Field = Nothing
                If mergeFieldAt.TryGetValue(p, f) Then
                    text.Append(Document.NormalizeText(_dataSource.ValueOf(f.MergeFieldName, record)))
                    For q As Integer = p + 1 To f._span.End - 1
                        map(q) = text.Length
                    Next
                    p = f._span.End
                    Continue While
                End If
                text.Append(src(p))
                p += 1
            End While
            map(bodyEnd) = text.Length
            ' the other spans, at their places in the copy
            Dim copies As New Dictionary(Of TextSpan, TextSpan)
            For Each sp As TextSpan In _doc._spans
                If sp.Kind = SpanKind.Field AndAlso CType(sp.Item, Field).Type = WdFieldType.wdFieldMergeField Then Continue For
                Dim s As Integer = Math.Min(sp.Start, bodyEnd)
                Dim e As Integer = Math.Min(sp.End, bodyEnd)
                If e <= s AndAlso sp.End > sp.Start Then Continue For
                copies(sp) = New TextSpan With {.Start = map(s), .End = map(e), .Kind = sp.Kind, .GrowAtStart = sp.GrowAtStart, .Item = sp.Item}
            Next
            For Each pair As KeyValuePair(Of TextSpan, TextSpan) In copies
                Dim copy As TextSpan = pair.Value
                Select Case copy.Kind
                    Case SpanKind.Field
                        copy.Item = CType(pair.Key.Item, Field).CopyFor(result, copy)
                    Case SpanKind.ContentControl
                        copy.Item = CType(pair.Key.Item, ContentControl).CopyFor(result, copy)
                    Case SpanKind.Table
                        copy.Item = CType(pair.Key.Item, Table).CopyFor(result, copy, copies)
                End Select
                result._spans.Add(copy)
            Next
            result._spans.Add(New TextSpan With {.Start = text.Length, .End = text.Length + 1, .Kind = SpanKind.SectionBreak, .Item = WdSectionStart.wdSectionNewPage})
            text.Append(Document.CharBreak)
        End Sub

        ''' <summary>
        ''' With SuppressBlankLines, a paragraph made only of merge fields (and blanks) that are all
        ''' empty for the record is left out.
        ''' </summary>
        Private Function SuppressedPositions(record As Integer, bodyEnd As Integer, mergeFieldAt As Dictionary(Of Integer, Field)) As Boolean()
            Dim skip(Math.Max(0, bodyEnd)) As Boolean
            If Not SuppressBlankLines Then Return skip
            Dim src As String = _doc._text
            For Each b As Integer() In _doc.ParagraphBounds()
                Dim s As Integer = b(0)
                Dim e As Integer = Math.Min(b(1), bodyEnd)
                If s >= e Then Continue For
                Dim hasField As Boolean = False
                Dim blank As Boolean = True
                Dim p As Integer = s
                While p < e AndAlso blank
                    Dim f As Field = Nothing
                    If mergeFieldAt.TryGetValue(p, f) Then
                        hasField = True
                        If _dataSource.ValueOf(f.MergeFieldName, record).Trim().Length > 0 Then blank = False
                        p = f._span.End
                    Else
                        Dim c As Char = src(p)
                        If Not (c = " "c OrElse c = vbTab OrElse c = Document.CharPara) Then blank = False
                        p += 1
                    End If
                End While
                If hasField AndAlso blank Then
                    For q As Integer = s To e - 1
                        skip(q) = True
                    Next
                End If
            Next
            Return skip
        End Function

        ''' <summary>
        ''' What a merge field shows in the main document's layout and PDF: the active record's value,
        ''' or Nothing to show «Name».
        ''' </summary>
        Friend Function DisplayValue(f As Field) As String
            If State <> WdMailMergeState.wdMainAndDataSource OrElse ViewMailMergeFieldCodes <> 0 Then Return Nothing
            Dim record As Integer = _dataSource.ActiveRecord
            If record < 1 Then Return Nothing
            Return Document.NormalizeText(_dataSource.ValueOf(f.MergeFieldName, record))
        End Function
    End Class

    ''' <summary>
    ''' The data source: a CSV file read when OpenDataSource attaches it.
    ''' </summary>
    Public Class MailMergeDataSource
        Private _name As String = String.Empty
        Private _connectString As String = String.Empty
        Private _queryString As String = String.Empty
        Private _fieldNames As New List(Of String)
        Private _records As New List(Of String())
        Private _active As Integer = WdMailMergeActiveRecord.wdNoActiveRecord

        Friend Sub New()
        End Sub

        Friend ReadOnly Property IsOpen As Boolean
            Get
                Return _name.Length > 0
            End Get
        End Property

        Friend Sub Load(path As String, connection As String, sql As String)
            Dim rows As List(Of String()) = CsvFile.Read(path)
            If rows.Count = 0 Then Throw New InvalidOperationException("The data source " & path & " holds no field names.")
            _fieldNames = rows(0).Select(Function(n) n.Trim()).ToList()
            _records = rows.Skip(1).ToList()
            _name = path
            _connectString = connection
            _queryString = If(sql, "SELECT * FROM `" & System.IO.Path.GetFileName(path) & "`")
            _active = If(_records.Count > 0, 1, WdMailMergeActiveRecord.wdNoActiveRecord)
            FirstRecord = WdMailMergeDefaultRecord.wdDefaultFirstRecord
            LastRecord = WdMailMergeDefaultRecord.wdDefaultLastRecord
        End Sub

        Friend Sub Detach()
            _name = String.Empty
            _connectString = String.Empty
            _queryString = String.Empty
            _fieldNames = New List(Of String)
            _records = New List(Of String())
            _active = WdMailMergeActiveRecord.wdNoActiveRecord
        End Sub

        ''' <summary>
        ''' The value of a field (name compared without case) in a record (1-based); empty when the
        ''' field or the value is missing.
        ''' </summary>
        Friend Function ValueOf(fieldName As String, record As Integer) As String
            Dim i As Integer = _fieldNames.FindIndex(Function(n) String.Compare(n, fieldName, True) = 0)
            If i < 0 OrElse record < 1 OrElse record > _records.Count Then Return String.Empty
            Dim row As String() = _records(record - 1)
            Return If(i < row.Length, row(i), String.Empty)
        End Function

        Friend ReadOnly Property FieldNameList As List(Of String)
            Get
                Return _fieldNames
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property Type As WdMailMergeDataSource
            Get
                Return If(IsOpen, WdMailMergeDataSource.wdMergeInfoFromODSO, WdMailMergeDataSource.wdNoMergeInfo)
            End Get
        End Property

        Public ReadOnly Property ConnectString As String
            Get
                Return _connectString
            End Get
        End Property

        Public ReadOnly Property QueryString As String
            Get
                Return _queryString
            End Get
        End Property

        ''' <summary>Number of records; -1 without a data source.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return If(IsOpen, _records.Count, -1)
            End Get
        End Property

        Public Property FirstRecord As Integer = WdMailMergeDefaultRecord.wdDefaultFirstRecord
        Public Property LastRecord As Integer = WdMailMergeDefaultRecord.wdDefaultLastRecord

        ''' <summary>
        ''' The active record's number; set it to a number or to a WdMailMergeActiveRecord value. All
        ''' records are in the query, so the first and last record are those of the data source.
        ''' </summary>
        Public Property ActiveRecord As WdMailMergeActiveRecord
            Get
                Return CType(_active, WdMailMergeActiveRecord)
            End Get
            Set(value As WdMailMergeActiveRecord)
                If _records.Count = 0 Then Throw New InvalidOperationException("The data source holds no records.")
                Dim n As Integer = CInt(value)
                Select Case value
                    Case WdMailMergeActiveRecord.wdFirstRecord, WdMailMergeActiveRecord.wdFirstDataSourceRecord
                        n = 1
                    Case WdMailMergeActiveRecord.wdLastRecord, WdMailMergeActiveRecord.wdLastDataSourceRecord
                        n = _records.Count
                    Case WdMailMergeActiveRecord.wdNextRecord, WdMailMergeActiveRecord.wdNextDataSourceRecord
                        n = Math.Min(_active + 1, _records.Count)
                    Case WdMailMergeActiveRecord.wdPreviousRecord, WdMailMergeActiveRecord.wdPreviousDataSourceRecord
                        n = Math.Max(_active - 1, 1)
                    Case WdMailMergeActiveRecord.wdNoActiveRecord
                        n = WdMailMergeActiveRecord.wdNoActiveRecord
                    Case Else
                        If n < 1 OrElse n > _records.Count Then
                            Throw New ArgumentOutOfRangeException(NameOf(ActiveRecord), "Record " & n & " is not in the data source (1-" & _records.Count & ").")
                        End If
                End Select
                _active = n
            End Set
        End Property

        Public ReadOnly Property FieldNames As MailMergeFieldNames
            Get
                Return New MailMergeFieldNames(_fieldNames)
            End Get
        End Property

        ''' <summary>The fields with their values in the active record.</summary>
        Public ReadOnly Property DataFields As MailMergeDataFields
            Get
                Return New MailMergeDataFields(Me)
            End Get
        End Property

        Friend ReadOnly Property ActiveRecordNumber As Integer
            Get
                Return _active
            End Get
        End Property
    End Class

    Public Class MailMergeFieldName
        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
    End Class

    Public Class MailMergeFieldNames
        Implements IEnumerable(Of MailMergeFieldName)
        Private ReadOnly _items As New List(Of MailMergeFieldName)

        Friend Sub New(names As List(Of String))
            For i As Integer = 0 To names.Count - 1
                _items.Add(New MailMergeFieldName(names(i)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As MailMergeFieldName
            Get
                If TypeOf Index Is String Then Return _items.First(Function(f) String.Compare(f.Name, CStr(Index), True) = 0)
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of MailMergeFieldName) Implements IEnumerable(Of MailMergeFieldName).GetEnumerator
            Return _items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function
    End Class

    Public Class MailMergeDataField
        Private ReadOnly _source As MailMergeDataSource

        Friend Sub New(source As MailMergeDataSource, name As String)
            _source = source
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String

        ''' <summary>The value in the active record.</summary>
        Public ReadOnly Property Value As String
            Get
                Return _source.ValueOf(Name, _source.ActiveRecordNumber)
            End Get
        End Property
    End Class

    Public Class MailMergeDataFields
        Private ReadOnly _items As New List(Of MailMergeDataField)

        Friend Sub New(source As MailMergeDataSource)
            Dim names As List(Of String) = source.FieldNameList
            For i As Integer = 0 To names.Count - 1
                _items.Add(New MailMergeDataField(source, names(i)))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By field name (without case) or position (1-based).</summary>
        Default Public ReadOnly Property Item(Index As Object) As MailMergeDataField
            Get
                If TypeOf Index Is String Then
                    Dim f As MailMergeDataField = _items.FirstOrDefault(Function(x) String.Compare(x.Name, CStr(Index), True) = 0)
                    If f Is Nothing Then Throw New ArgumentException("The data source has no field " & CStr(Index) & ".")
                    Return f
                End If
                Return _items(CInt(Index) - 1)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A merge field of the main document, as MailMerge.Fields lists it.
    ''' </summary>
    Public Class MailMergeField
        Private ReadOnly _field As Field

        Friend Sub New(field As Field)
            _field = field
        End Sub

        Public ReadOnly Property Type As WdFieldType
            Get
                Return _field.Type
            End Get
        End Property

        Public Sub Delete()
            _field.Delete()
        End Sub
    End Class

    Public Class MailMergeFields
        Private ReadOnly _doc As Document
        Private ReadOnly _items As New List(Of MailMergeField)

        Friend Sub New(doc As Document)
            _doc = doc
            For Each f As Field In doc.Fields
                Select Case f.Type
                    Case WdFieldType.wdFieldMergeField, WdFieldType.wdFieldMergeRec, WdFieldType.wdFieldMergeSeq, WdFieldType.wdFieldNext
                        _items.Add(New MailMergeField(f))
                End Select
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As MailMergeField
            Get
                Return _items(Index - 1)
            End Get
        End Property

        ''' <summary>Puts a merge field for the named data field in place of the range.</summary>
        Public Function Add(Range As Range, Name As String) As MailMergeField
            Return New MailMergeField(Fields.AddMergeField(_doc, Range, Name))
        End Function
    End Class

    ''' <summary>
    ''' Reads text files as UTF-8 (with or without BOM), falling back to Windows-1252 for files that
    ''' are not valid UTF-8.
    ''' </summary>
    Friend Module TextFileReader
        Friend Function ReadAllText(path As String) As String
            Dim bytes As Byte() = System.IO.File.ReadAllBytes(path)
            Try
                Dim text As String = New UTF8Encoding(False, True).GetString(bytes)
                Return text.TrimStart(ChrW(&HFEFF))
            Catch ex As DecoderFallbackException
                Try
                    Return Encoding.GetEncoding(1252).GetString(bytes)
                Catch ex2 As Exception
                    Return Encoding.GetEncoding(28591).GetString(bytes)
                End Try
            End Try
        End Function
    End Module

    ''' <summary>
    ''' CSV as Excel and Word write it: the separator is ";", tab or "," (the first one found in the
    ''' header line); quoted values may hold separators, doubled quotes and line ends.
    ''' </summary>
    Friend Module CsvFile
        Friend Function Read(path As String) As List(Of String())
            Dim text As String = TextFileReader.ReadAllText(path)
            Dim firstLineEnd As Integer = text.IndexOfAny(New Char() {ChrW(13), ChrW(10)})
            Dim header As String = If(firstLineEnd < 0, text, text.Substring(0, firstLineEnd))
            Dim sep As Char = ","c
            If header.Contains(";") Then
                sep = ";"c
            ElseIf header.Contains(vbTab) Then
                sep = ChrW(9)
            End If
            Dim rows As New List(Of String())
            Dim row As New List(Of String)
            Dim value As New StringBuilder()
            Dim quoted As Boolean = False
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If quoted Then
                    If c = """"c Then
                        If i + 1 < text.Length AndAlso text(i + 1) = """"c Then
                            value.Append(""""c)
                            i += 1
                        Else
                            quoted = False
                        End If
                    Else
                        value.Append(c)
                    End If
                ElseIf c = """"c AndAlso value.Length = 0 Then
                    quoted = True
                ElseIf c = sep Then
                    row.Add(value.ToString())
                    value.Clear()
                ElseIf c = ChrW(13) OrElse c = ChrW(10) Then
                    If c = ChrW(13) AndAlso i + 1 < text.Length AndAlso text(i + 1) = ChrW(10) Then i += 1
                    row.Add(value.ToString())
                    value.Clear()
                    AddRow(rows, row)
                    row = New List(Of String)
                Else
                    value.Append(c)
                End If
                i += 1
            End While
            If value.Length > 0 OrElse row.Count > 0 Then
                row.Add(value.ToString())
                AddRow(rows, row)
            End If
            Return rows
        End Function

        Private Sub AddRow(rows As List(Of String()), row As List(Of String))
            If row.Count = 1 AndAlso row(0).Length = 0 Then Return
            rows.Add(row.ToArray())
        End Sub
    End Module

End Namespace
