Imports System.Xml.Serialization

''' <summary>
''' XmlSerializer needs the public parameterless constructor below. By default the root element is
''' named after the class.
''' </summary>
<Serializable()>
Public Class LicenseFileSid
    Public Sub New()

    End Sub

    Public Property Lizenznehmer As String
    Public Property Ort As String
    Public Property Produkt As String
    Public Property Version As Integer
    ''' <summary>
    ''' Each list entry is written as a Lizenzcode element inside a Lizenzcodes element.
    ''' </summary>
    <XmlArrayItem("Lizenzcode")>
    Public Property Lizenzcodes As List(Of LizenzcodeSid)

    ''' <summary>
    ''' Version is not assigned here and keeps its default of 0.
    ''' </summary>
    Public Sub New(Lizenznehmer As String, Ort As String, Produkt As String, Lizenzcode As List(Of LizenzcodeSid))
        ' Die Werte aus den Parametern werden den Eigenschaften zugewiesen.
        Me.Lizenznehmer = Lizenznehmer
        Me.Ort = Ort
        Me.Produkt = Produkt
        Me.Lizenzcodes = Lizenzcode
    End Sub

End Class

Public Class LizenzcodeSid
    ''' <summary>
    ''' Serialises as &lt;Lizenzcode SID="…"&gt;code&lt;/Lizenzcode&gt;: the SID goes into an
    ''' attribute and the code into the element text.
    ''' </summary>
    <XmlAttribute> Public SID As String
    <XmlText> Public Lizenzcode As String

    Public Sub New()
    End Sub
End Class

''' <summary>
''' Holds a single licence code instead of a list, and Version here is a String, unlike the Integer
''' in the other two file classes.
''' </summary>
<Serializable()>
Public Class LicenseFile
    Public Sub New()

    End Sub

    Public Property Lizenznehmer As String
    Public Property Ort As String
    Public Property Produkt As String
    Public Property Version As String
    Public Property Lizenzcode As String

    ''' <summary>
    ''' Version is not assigned here and stays Nothing.
    ''' </summary>
    Public Sub New(Lizenznehmer As String, Ort As String, Produkt As String, Lizenzcode As String)
        ' Die Werte aus den Parametern werden den Eigenschaften zugewiesen.
        Me.Lizenznehmer = Lizenznehmer
        Me.Ort = Ort
        Me.Produkt = Produkt
        Me.Lizenzcode = Lizenzcode
    End Sub

End Class

''' <summary>
''' Same shape as LicenseFileSid, but each code is keyed by an email address.
''' </summary>
<Serializable()>
Public Class LicenseFileEmail
    Public Sub New()

    End Sub

    Public Property Lizenznehmer As String
    Public Property Ort As String
    Public Property Produkt As String
    Public Property Version As Integer
    <XmlArrayItem("Lizenzcode")>
    Public Property Lizenzcodes As List(Of LizenzcodeEmail)

    Public Sub New(Lizenznehmer As String, Ort As String, Produkt As String, Lizenzcode As List(Of LizenzcodeEmail))
        ' Die Werte aus den Parametern werden den Eigenschaften zugewiesen.
        Me.Lizenznehmer = Lizenznehmer
        Me.Ort = Ort
        Me.Produkt = Produkt
        Me.Lizenzcodes = Lizenzcode
    End Sub

End Class

Public Class LizenzcodeEmail
    ''' <summary>
    ''' Serialises as &lt;Lizenzcode Email="…"&gt;code&lt;/Lizenzcode&gt;.
    ''' </summary>
    <XmlAttribute> Public Email As String
    <XmlText> Public Lizenzcode As String

    Public Sub New()
    End Sub
End Class
