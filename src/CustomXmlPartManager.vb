Imports System.Xml.Serialization
Imports System.IO

Public Class CustomXmlPartManager

    Property NamespaceSelvevik As String
    Property NamespacePrefix As String

    ''' <summary>
    ''' Serializes the object by its runtime type with one prefix-to-namespace mapping, rewinds the
    ''' stream and reads the result back as text. It then deletes every ":" plus prefix, so a
    ''' declaration xmlns:p="..." becomes xmlns="...", a default namespace. NamespacePrefix and
    ''' NamespaceSelvevik must be set beforehand.
    ''' </summary>
    Public Function GetSerializedText(ByRef cxp As clsCustomXmlPart) As String

        Dim memoryStream As MemoryStream
        Dim strResult As String = Nothing
        Dim ns = New XmlSerializerNamespaces()
        ns.Add(_NamespacePrefix, _NamespaceSelvevik)
        Dim s = New XmlSerializer(cxp.GetType())
        memoryStream = New MemoryStream()
        s.Serialize(memoryStream, cxp, ns)
        Dim streamReader As New StreamReader(memoryStream)
        streamReader.BaseStream.Seek(0, SeekOrigin.Begin)
        strResult = streamReader.ReadToEnd()
        strResult = strResult.Replace(":" & _NamespacePrefix, Nothing)
        memoryStream.Close()
        Return strResult

    End Function

    Public Sub New()

    End Sub

End Class
