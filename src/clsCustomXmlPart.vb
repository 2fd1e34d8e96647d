Imports System.Xml.Serialization

''' <summary>
''' The dialog settings that frmCreatePdf stores in the document as a custom XML part. The elements
''' carry no namespace of their own: CustomXmlPartManager declares the dialog's namespace with a
''' prefix and then removes the prefix, so it becomes the default namespace of every element.
''' Enums are kept as numbers, Booleans as true/false.
''' </summary>
<Serializable()>
<XmlRoot("serienbriefpdf")>
Public Class clsCustomXmlPart
    <XmlElement("pdfdirectory")> Public Property PdfDirectory As String
    <XmlElement("pdffilename")> Public Property PdfFilename As String
    <XmlElement("workbookmode")> Public Property WorkbookMode As Integer
    <XmlElement("workbookdirectory")> Public Property WorkbookDirectory As String
    <XmlElement("workbookfilename")> Public Property WorkbookFilename As String
    <XmlElement("existingfilemode")> Public Property ExistingFileMode As Integer
    <XmlElement("mergemode")> Public Property MergeMode As Integer
    <XmlElement("insertparametermode")> Public Property InsertParameterMode As Integer
    <XmlElement("documentproperties")> Public Property DocumentProperties As Boolean
    <XmlElement("documentstructuretags")> Public Property DocumentStructureTags As Boolean
    <XmlElement("pdfacompliant")> Public Property PdfACompliant As Boolean
    <XmlElement("savetextasbitmap")> Public Property SaveTextAsBitmap As Boolean
    <XmlElement("openbasefolder")> Public Property OpenBaseFolder As Boolean
    <XmlElement("openpdffiles")> Public Property OpenPdfFiles As Boolean

    Public Sub New()
    End Sub
End Class
