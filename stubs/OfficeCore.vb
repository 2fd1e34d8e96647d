' Stand-in for the Office core library (Microsoft.Office.Core, office.dll): no COM here. It holds the
' ribbon interfaces the add-in implements or receives, the custom XML parts a document stores (real
' XML, queried with XPath), and MsoShapeType.

Imports System.Xml

Namespace Microsoft.Office.Core

    Public Interface IRibbonExtensibility
        Function GetCustomUI(RibbonID As String) As String
    End Interface

    Public Interface IRibbonUI
    End Interface

    Public Interface IRibbonControl
        ReadOnly Property Id As String
        ReadOnly Property Tag As String
    End Interface

    Public Enum MsoShapeType
        msoTextBox = 17
    End Enum

    ''' <summary>
    ''' The custom XML parts of a document.
    ''' </summary>
    Public Class CustomXMLParts
        Implements IEnumerable(Of CustomXMLPart)
        Private ReadOnly _items As New List(Of CustomXMLPart)

        Friend Sub New()
        End Sub

        Friend Sub Remove(part As CustomXMLPart)
            _items.Remove(part)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By position (1-based) or by the part's ID.</summary>
        Default Public ReadOnly Property Item(Index As Object) As CustomXMLPart
            Get
                If TypeOf Index Is String Then Return _items.FirstOrDefault(Function(p) p.Id = CStr(Index))
                Return _items(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>
        ''' Adds a part holding the XML (it must be well-formed, as in Office).
        ''' </summary>
        Public Function Add(Optional XML As String = "", Optional SchemaCollection As Object = Nothing) As CustomXMLPart
            ' SchemaCollection is ignored in this stub, so the XML is never checked against a
            ' schema; in Office that argument names the schemas the part is validated against.
            Dim part As New CustomXMLPart(Me)
            If Not String.IsNullOrEmpty(XML) Then part.LoadXML(XML)
            _items.Add(part)
            Return part
        End Function

        Public Function GetEnumerator() As IEnumerator(Of CustomXMLPart) Implements IEnumerable(Of CustomXMLPart).GetEnumerator
            Return _items.ToList().GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>
    ''' One custom XML part. As in Office, every namespace in the part gets a prefix (ns0, ns1, ...)
    ''' in its NamespaceManager, and XPath queries use those prefixes.
    ''' </summary>
    Public Class CustomXMLPart
        Private ReadOnly _owner As CustomXMLParts
        Private ReadOnly _id As String = "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}"
        Private _xml As New XmlDocument()
        Private _prefixes As New CustomXMLPrefixMappings()

        Friend Sub New(owner As CustomXMLParts)
            _owner = owner
        End Sub

        Public ReadOnly Property Id As String
            Get
                Return _id
            End Get
        End Property

        ''' <summary>Parts added by code are never built-in.</summary>
        Public ReadOnly Property BuiltIn As Boolean
            Get
                ' This is always False here because this stub's collection starts empty. In a Word
                ' document, Office also lists built-in parts, such as the document properties, and
                ' their BuiltIn is True.
                Return False
            End Get
        End Property

        ''' <summary>The namespace of the root element.</summary>
        Public ReadOnly Property NamespaceURI As String
            Get
                If _xml.DocumentElement Is Nothing Then Return String.Empty
                Return _xml.DocumentElement.NamespaceURI
            End Get
        End Property

        Public ReadOnly Property NamespaceManager As CustomXMLPrefixMappings
            Get
                Return _prefixes
            End Get
        End Property

        Public Function LoadXML(XML As String) As Boolean
            Dim doc As New XmlDocument()
            doc.LoadXml(XML)
            _xml = doc
            _prefixes = New CustomXMLPrefixMappings()
            Dim count As Integer = 0
            For Each node As XmlNode In doc.SelectNodes("//*|//@*")
                Dim uri As String = node.NamespaceURI
                If uri.Length > 0 AndAlso uri <> "http://www.w3.org/2000/xmlns/" AndAlso _prefixes.LookupPrefix(uri) Is Nothing Then
                    _prefixes.AddNamespace("ns" & count.ToString(), uri)
                    count += 1
                End If
            Next
            Return True
        End Function

        Public Function SelectSingleNode(XPath As String) As CustomXMLNode
            Dim node As XmlNode = _xml.SelectSingleNode(XPath, _prefixes.Manager(_xml))
            If node Is Nothing Then Return Nothing
            Return New CustomXMLNode(Me, node)
        End Function

        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    ''' <summary>
    ''' The prefix-to-namespace mappings of a part.
    ''' </summary>
    Public Class CustomXMLPrefixMappings
        Private ReadOnly _map As New List(Of KeyValuePair(Of String, String))

        Friend Sub New()
        End Sub

        Friend Function Manager(doc As XmlDocument) As XmlNamespaceManager
            Dim m As New XmlNamespaceManager(doc.NameTable)
            For Each pair As KeyValuePair(Of String, String) In _map
                m.AddNamespace(pair.Key, pair.Value)
            Next
            Return m
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _map.Count
            End Get
        End Property

        Public Sub AddNamespace(Prefix As String, NamespaceURI As String)
            _map.Add(New KeyValuePair(Of String, String)(Prefix, NamespaceURI))
        End Sub

        Public Function LookupPrefix(NamespaceURI As String) As String
            For Each pair As KeyValuePair(Of String, String) In _map
                If pair.Value = NamespaceURI Then Return pair.Key
            Next
            Return Nothing
        End Function
    End Class

    Public Class CustomXMLNode
        Private ReadOnly _part As CustomXMLPart
        Private ReadOnly _node As XmlNode

        Friend Sub New(part As CustomXMLPart, node As XmlNode)
            _part = part
            _node = node
        End Sub

        Public ReadOnly Property NamespaceURI As String
            Get
                Return _node.NamespaceURI
            End Get
        End Property

        Public Property Text As String
            Get
                Return _node.InnerText
            End Get
            Set(value As String)
                _node.InnerText = value
            End Set
        End Property

        Public Function SelectSingleNode(XPath As String) As CustomXMLNode
            Dim node As XmlNode = _node.SelectSingleNode(XPath, _part.NamespaceManager.Manager(_node.OwnerDocument))
            If node Is Nothing Then Return Nothing
            Return New CustomXMLNode(_part, node)
        End Function
    End Class

End Namespace
