' Stand-in for Microsoft Word's object model (Microsoft.Office.Interop.Word): no COM here. The
' Application holds the open documents (opened from UTF-8 text files or added empty), the active
' document, its selection and window.

Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Word

    Public Class Application
        Private ReadOnly _documents As New List(Of Document)
        Private _active As Document
        Private _countNew As Integer
        Private _countMerged As Integer
        Private _version As String

        Public Sub New()
        End Sub

        Public ReadOnly Property Documents As Documents
            Get
                Return New Documents(Me, _documents)
            End Get
        End Property

        ''' <summary>
        ''' Fails as Word does when no document is open.
        ''' </summary>
        Public ReadOnly Property ActiveDocument As Document
            Get
                If _active Is Nothing Then
                    Throw New COMException("This command is not available because no document is open.", &H800A1098)
                End If
                Return _active
            End Get
        End Property

        ''' <summary>
        ''' The version as Word reports it ("major.minor"); the stand-in reports its own assembly's
        ''' version unless the host sets another one.
        ''' </summary>
        Public Property Version As String
            Get
                If _version Is Nothing Then
                    Dim v As System.Version = GetType(Application).Assembly.GetName().Version
                    Return v.Major.ToString() & "." & v.Minor.ToString()
                End If
                Return _version
            End Get
            Set(value As String)
                _version = value
            End Set
        End Property

        Public ReadOnly Property Selection As Selection
            Get
                Return New Selection(ActiveDocument)
            End Get
        End Property

        ''' <summary>
        ''' Word's Normal template in the user's template folder.
        ''' </summary>
        Public ReadOnly Property NormalTemplate As Template
            Get
                Return New Template(System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates", "Normal.dotm"))
            End Get
        End Property

        ''' <summary>
        ''' This is True by default in this stub, where a Word started through automation stays
        ''' hidden until Visible is set.
        ''' </summary>
        Public Property Visible As Boolean = True

        Friend Sub SetActiveDocument(doc As Document)
            If Not _documents.Contains(doc) Then _documents.Add(doc)
            _active = doc
        End Sub

        Friend Sub RemoveDocument(doc As Document)
            _documents.Remove(doc)
            If _active Is doc Then
                _active = If(_documents.Count > 0, _documents(_documents.Count - 1), Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Names of new documents, as Word gives them in the UI language ("Document1", "Letters1").
        ''' </summary>
        Friend Function NextName(merged As Boolean) As String
            Dim german As Boolean = System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName = "de"
            If merged Then
                _countMerged += 1
                Return If(german, "Serienbriefe", "Letters") & _countMerged.ToString()
            End If
            _countNew += 1
            Return If(german, "Dokument", "Document") & _countNew.ToString()
        End Function
    End Class

    Public Class Documents
        Implements IEnumerable(Of Document)
        Private ReadOnly _app As Application
        Private ReadOnly _items As List(Of Document)

        Friend Sub New(app As Application, items As List(Of Document))
            _app = app
            _items = items
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By position (1-based) or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Document
            Get
                If TypeOf Index Is String Then
                    Dim d As Document = _items.FirstOrDefault(Function(x) String.Compare(x.Name, CStr(Index), True) = 0 OrElse String.Compare(x.FullName, CStr(Index), True) = 0)
                    ' Word reports an unknown name with a COMException; this stub throws
                    ' ArgumentException.
                    If d Is Nothing Then Throw New ArgumentException("No open document is named " & CStr(Index) & ".")
                    Return d
                End If
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' A new empty document (one paragraph mark), made the active one.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing, Optional NewTemplate As Object = Nothing, Optional DocumentType As Object = Nothing, Optional Visible As Object = Nothing) As Document
            ' Template, NewTemplate, DocumentType and Visible are ignored here, so the new
            ' document is always blank and named by NextName; Word bases it on the given template.
            Dim name As String = _app.NextName(False)
            Dim doc As New Document(_app, name, name)
            _app.SetActiveDocument(doc)
            Return doc
        End Function

        ''' <summary>
        ''' Opens a main document from a UTF-8 text file («Name» marks a merge field) and makes it the
        ''' active one; a document already open is activated again.
        ''' </summary>
        Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional AddToRecentFiles As Object = Nothing, Optional PasswordDocument As Object = Nothing,
                             Optional PasswordTemplate As Object = Nothing, Optional Revert As Object = Nothing,
                             Optional WritePasswordDocument As Object = Nothing, Optional WritePasswordTemplate As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Encoding As Object = Nothing, Optional Visible As Object = Nothing,
                             Optional OpenAndRepair As Object = Nothing, Optional DocumentDirection As Object = Nothing,
                             Optional NoEncodingDialog As Object = Nothing, Optional XMLTransform As Object = Nothing) As Document
            ' Only FileName is used here; Word honours the other arguments, such as ReadOnly and
            ' the passwords.
            Dim path As String = System.IO.Path.GetFullPath(CStr(FileName))
            Dim openDoc As Document = _items.FirstOrDefault(Function(x) String.Compare(x.FullName, path, True) = 0)
            If openDoc IsNot Nothing Then
                _app.SetActiveDocument(openDoc)
                Return openDoc
            End If
            Select Case System.IO.Path.GetExtension(path).ToLowerInvariant()
                Case ".doc", ".docx", ".docm", ".dotx", ".dotm", ".rtf"
                    Throw New NotSupportedException("The Word stand-in opens UTF-8 text files only: " & path)
            End Select
            If Not System.IO.File.Exists(path) Then
                ' This stub throws FileNotFoundException, where Word raises a COMException for a
                ' missing file.
                Throw New System.IO.FileNotFoundException("The file could not be found.", path)
            End If
            Dim doc As Document = Document.FromTextFile(_app, path)
            _app.SetActiveDocument(doc)
            Return doc
        End Function

        Public Function GetEnumerator() As IEnumerator(Of Document) Implements IEnumerable(Of Document).GetEnumerator
            Return _items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' The selection (cursor) of the active document.
    ''' </summary>
    Public Class Selection
        Private ReadOnly _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Range As Range
            Get
                Return _doc._selection.Duplicate()
            End Get
        End Property

        Public Property Start As Integer
            Get
                Return _doc._selection.Start
            End Get
            Set(value As Integer)
                _doc._selection.Start = value
            End Set
        End Property

        Public Property [End] As Integer
            Get
                Return _doc._selection.End
            End Get
            Set(value As Integer)
                _doc._selection.End = value
            End Set
        End Property

        Public Property Text As String
            Get
                Return _doc._selection.Text
            End Get
            Set(value As String)
                _doc._selection.Text = value
            End Set
        End Property

        Public Sub SetRange(Start As Integer, [End] As Integer)
            _doc._selection.SetRange(Start, [End])
        End Sub

        Public Sub Collapse(Optional Direction As Object = Nothing)
            _doc._selection.Collapse(Direction)
        End Sub
    End Class

    Public Class Template
        Private ReadOnly _fullName As String

        Friend Sub New(fullName As String)
            _fullName = fullName
        End Sub

        Public ReadOnly Property FullName As String
            Get
                Return _fullName
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return System.IO.Path.GetFileName(_fullName)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The document's window: Panes(1).Pages counts the pages as WordLayout lays them out.
    ''' </summary>
    Public Class Window
        Private ReadOnly _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Panes As Panes
            Get
                Return New Panes(_doc)
            End Get
        End Property

        Public Sub Activate()
            _doc.Activate()
        End Sub
    End Class

    Public Class Panes
        Private ReadOnly _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                ' This stub always has one pane; Word has two when the window is split.
                Return 1
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Pane
            Get
                If Index <> 1 Then Throw New ArgumentOutOfRangeException(NameOf(Index))
                Return New Pane(_doc)
            End Get
        End Property
    End Class

    Public Class Pane
        Private ReadOnly _doc As Document

        Friend Sub New(doc As Document)
            _doc = doc
        End Sub

        Public ReadOnly Property Pages As Pages
            Get
                Return New Pages(WordLayout.Paginate(_doc).Count)
            End Get
        End Property
    End Class

    Public Class Pages
        Friend Sub New(count As Integer)
            Me.Count = count
        End Sub

        Public ReadOnly Property Count As Integer
    End Class

End Namespace
