' Decides whether this installation is licensed, trying four routes in order: a machine-wide
' hardware license file, a per-user SID license file, an email license file, and finally email
' settings cached for the user or an online lookup by email address. CheckLicense is the entry
' point. It picks the route from which files exist, calls a reader (GetLicenseInformation2,
' GetLicenseSidInformation or GetLicenseEmailInformation) that fills the shared fields, then the
' matching validator. It records the outcome in _LicenseState and _LicenseError. Validators
' recompute each stored code locally (an XOR scramble for hardware ids, AES with Base64 for email
' and SID) and also demand version 100, so a reader must run before its validator on the same
' instance.
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Security
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization

''' <summary>
''' The methods share no parameters for license data; everything passes through the private fields
''' below. Run a reader and its validator on the same instance, in that order.
''' </summary>
Public Class clsCheckLicense

#Region "Declarations"

    ''' <summary>
    ''' Pads single-digit bytes in EncodeHex and ends the fixed suffix that Generate appends to its
    ''' input.
    ''' </summary>
    Private Const _cZero As String = "0"
    Private Const _cUnderScore As String = "_"

    ''' <summary>
    ''' Used by SaveLicenseInformation; the email and SID readers declare a local with the same name
    ''' that hides this field.
    ''' </summary>
    Private _cErrorFileMissing As String = My.Resources.clsCheckLicenseStrings._cErrorFileMissing

    Private ReadOnly _ErrorMessageMissingLicenseInformation As String = My.Resources.clsCheckLicenseStrings.ErrorMessageMissingLicenseInformation
    ''' <summary>
    ''' Format string whose placeholder receives the required version 100 in every validator.
    ''' </summary>
    Private ReadOnly _ErrorMessageWrongVersion As String = My.Resources.clsCheckLicenseStrings.ErrorMessageWrongVersion
    Private ReadOnly _ErrorMessageLicenseVersionNotNumeric As String = My.Resources.clsCheckLicenseStrings.ErrorMessageLicenseVersionNotNumeric

    ''' <summary>
    ''' Registry roots that GetIdentitiesFromRegistry scans; each holds one subkey per Office
    ''' identity, which may carry an EmailAddress value.
    ''' </summary>
    Const _cSubKeyRootOffice15 As String = "Software\Microsoft\Office\15.0\Common\Identity\Identities"
    Const _cSubKeyRootOffice16 As String = "Software\Microsoft\Office\16.0\Common\Identity\Identities"

    ''' <summary>
    ''' Full paths resolved in New. The setters may replace them, and Nothing is then treated as
    ''' absent by the Exists methods and rejected by the readers.
    ''' </summary>
    Dim _LicenseFileHardware As String
    Dim _LicenseFileEmail As String
    Dim _LicenseFileSid As String

    ''' <summary>
    ''' Filled only by GetHardwareInfo; GetLicenseCode uses it to pick which hardware entry supplies
    ''' _Code.
    ''' </summary>
    Private _Info As String = Nothing
    ''' <summary>
    ''' Id and license code pairs read from the hardware file by GetLicenseInformation2 and written
    ''' back by SaveLicenseInformation2.
    ''' </summary>
    Private _HwCodes As List(Of clsHwCode)

    ''' <summary>
    ''' MAC addresses of this machine, fetched once by GetLicenseInformation2 and reused on later
    ''' reads by the same instance.
    ''' </summary>
    Private _CurrentHardwareCodes As List(Of String)

    ''' <summary>
    ''' Stays Nothing until the email or SID reader runs. CheckLicenseSid loops over the SID list
    ''' without a null guard, so its reader must come first.
    ''' </summary>
    Private _LicenseCodesEmail As List(Of LizenzcodeEmail) = Nothing
    Private _LicenseCodesSid As List(Of LizenzcodeSid) = Nothing

    ''' <summary>
    ''' Candidate addresses for CheckLicenseEmail. IsLicenseEmailValid rebuilds it with one address;
    ''' the directory and registry collectors append to it, and only the registry path skips
    ''' duplicates.
    ''' </summary>
    Private _EmailIdentities As List(Of String)

    Private _License As clsLicense

    Private _ErrorMessage As String

    ''' <summary>
    ''' Set from the Outlook helper; CheckLicense falls back to the Office account address only when
    ''' this is True.
    ''' </summary>
    Private _IsOutlookAccessBlocked As Boolean

    ''' <summary>
    ''' Cleared at the start of each GetCustomer call and set for 400 and 500 responses, so it
    ''' reflects only the latest request.
    ''' </summary>
    Private _IsAccessError As Boolean

#End Region

#Region "Properties"

    ''' <summary>
    ''' Message from the last validator or service call. IsLicenseValid, CheckLicenseSid and
    ''' CheckUserLicense clear it first; CheckLicenseEmail does not, so an older message can survive
    ''' its successful run.
    ''' </summary>
    Public ReadOnly Property ErrorMessage As String
        Get
            Return _ErrorMessage
        End Get
    End Property

    Public ReadOnly Property IsAccessError As Boolean
        Get
            Return _IsAccessError
        End Get
    End Property

    Public Property LicenseFileHardware As String
        Get
            Return _LicenseFileHardware
        End Get
        Set(value As String)
            _LicenseFileHardware = value
        End Set
    End Property

    Public Property LicenseFileEmail As String
        Get
            Return _LicenseFileEmail
        End Get
        Set(value As String)
            _LicenseFileEmail = value
        End Set
    End Property

    Public Property LicenseFileSid As String
        Get
            Return _LicenseFileSid
        End Get
        Set(value As String)
            _LicenseFileSid = value
        End Set
    End Property

    ''' <summary>
    ''' CheckLicense sets 2 when a license is confirmed, 3 when a found license fails or has
    ''' expired, and 1 when no user license exists; cached settings also give 2.
    ''' </summary>
    Private _LicenseState As Integer
    Public Property LicenseState() As Integer
        Get
            Return _LicenseState
        End Get
        Set(ByVal Value As Integer)
            _LicenseState = Value
        End Set
    End Property

    Private _LicenseError As String
    Public Property LicenseError() As String
        Get
            Return _LicenseError
        End Get
        Set(ByVal Value As String)
            _LicenseError = Value
        End Set
    End Property

    Private _LicenseInfo As String
    Public Property LicenseInfo() As String
        Get
            Return _LicenseInfo
        End Get
        Set(ByVal Value As String)
            _LicenseInfo = Value
        End Set
    End Property

    Private _Licensee As String
    Public Property Licensee() As String
        Get
            Return _Licensee
        End Get
        Set(ByVal Value As String)
            _Licensee = Value
        End Set
    End Property

    Private _City As String
    Public Property City() As String
        Get
            Return _City
        End Get
        Set(ByVal Value As String)
            _City = Value
        End Set
    End Property

    Private _LicenseVersion As String
    Public Property LicenseVersion As String
        Get
            Return _LicenseVersion
        End Get
        Set(ByVal Value As String)
            _LicenseVersion = Value
        End Set
    End Property

    Private _ProductCode As String
    Public Property ProductCode() As String
        Get
            Return _ProductCode
        End Get
        Set(ByVal Value As String)
            _ProductCode = Value
        End Set
    End Property

    ''' <summary>
    ''' SetLicenseInfo selects the single-license wording only when this is exactly 1; the default 0
    ''' and every other value choose the general wording.
    ''' </summary>
    Private _Count As Integer

    Public Property Count() As Integer
        Get
            Return _Count
        End Get
        Set(ByVal Value As Integer)
            _Count = Value
        End Set
    End Property

    Private _Code As String
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal Value As String)
            _Code = Value
        End Set
    End Property

    ''' <summary>
    ''' Records what matched: the hardware id, the email identity, the SID, or the address restored
    ''' from user settings.
    ''' </summary>
    Private _CheckItem As String
    Public Property CheckedItem() As String
        Get
            Return _CheckItem
        End Get
        Set(ByVal Value As String)
            _CheckItem = Value
        End Set
    End Property

    ''' <summary>
    ''' Set directly through its backing field: True by the email route and CheckLicenseEmail, False
    ''' by IsLicenseValid.
    ''' </summary>
    Public Property IsLicenseBaseEmail As Boolean

    Public Property IsLicenseBaseSid As Boolean

    Private _EmailAddress As String
    Public Property EmailAddress As String
        Get
            Return _EmailAddress
        End Get
        Set(ByVal Value As String)
            _EmailAddress = Value
        End Set
    End Property

    ''' <summary>
    ''' True once any identity equals an entry's address, even if that entry's code then fails. It
    ''' separates an unknown address from a wrong code.
    ''' </summary>
    Private _ExistsEmailAddressInLicenseFile As Boolean
    Public ReadOnly Property ExistsEmailAddressInLicenseFile As Boolean
        Get
            Return _ExistsEmailAddressInLicenseFile

        End Get

    End Property

    ''' <summary>
    ''' Same meaning as the email flag, but for the current user's SID.
    ''' </summary>
    Private _ExistsSidInLicenseFile As Boolean
    Public ReadOnly Property ExistsSidInLicenseFile As Boolean
        Get
            Return _ExistsSidInLicenseFile
        End Get

    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Resolves all three paths at construction. The files need not exist yet, and the subfolders
    ''' may be created as a side effect.
    ''' </summary>
    Public Sub New()
        _LicenseFileHardware = GetLicenseFile("SELVEVIK_Lizenz.xml")
        _LicenseFileEmail = GetLicenseFile("SELVEVIK_Lizenz_Email.xml")
        _LicenseFileSid = GetLicenseFileSid("SELVEVIK_Lizenz_Sid.xml")

    End Sub

    ''' <summary>
    ''' Builds base folder, then two nested subfolders, then the file name, creating each subfolder
    ''' when missing. If either subfolder cannot be had, the file is expected next to the running
    ''' assembly instead. The path is returned whether or not the file exists.
    ''' </summary>
    Public Function GetLicenseFile(LicenseFilename As String) As String
        Dim _licenseFile As String = Nothing

        Dim LonPath As String = clsFunctions.GetFolderCommonApplicationData()

        LonPath = Path.Combine(LonPath, "ZalraRen")

        If clsFunctions.DirectoryExistsOrCreated(LonPath) Then

            LonPath = Path.Combine(LonPath, "SerienbriefPDF")

            If clsFunctions.DirectoryExistsOrCreated(LonPath) Then

                _licenseFile = Path.Combine(LonPath, LicenseFilename)

            End If
        End If

        ' Reached only when a subfolder could not be confirmed, so the file name alone decides the
        ' fallback path.
        If _licenseFile Is Nothing Then
            _licenseFile = Path.Combine(clsFunctions.GetDirectoryOfAssembly(), LicenseFilename)
        End If

        Return _licenseFile

    End Function

    ''' <summary>
    ''' Identical to GetLicenseFile except that it starts from the folder returned by
    ''' GetFolderApplicationData.
    ''' </summary>
    Public Function GetLicenseFileSid(LicenseFilename As String) As String
        Dim lLicenseFileSid As String = Nothing

        Dim LonPath As String = clsFunctions.GetFolderApplicationData()

        LonPath = Path.Combine(LonPath, "ZalraRen")

        If clsFunctions.DirectoryExistsOrCreated(LonPath) Then

            LonPath = Path.Combine(LonPath, "SerienbriefPDF")

            If clsFunctions.DirectoryExistsOrCreated(LonPath) Then

                lLicenseFileSid = Path.Combine(LonPath, LicenseFilename)

            End If
        End If

        If lLicenseFileSid Is Nothing Then
            lLicenseFileSid = Path.Combine(clsFunctions.GetDirectoryOfAssembly(), LicenseFilename)
        End If

        Return lLicenseFileSid

    End Function

    ''' <summary>
    ''' Reads the single-code hardware format through XmlSerializer. Every False assignment is
    ''' followed by a throw, so callers see either True or an exception, never False.
    ''' </summary>
    Public Function GetLicenseInformation() As Boolean

        GetLicenseInformation = True

        Dim cErrorLicenseFileStructure = My.Resources.clsCheckLicenseStrings.cErrorLicenseFileStructure
        Dim cErrorLicenseFileMissing = My.Resources.clsCheckLicenseStrings.cErrorLicenseFileMissing

        ' Checked outside the Try so this message is thrown as is, not rewrapped by the Catch.
        If _LicenseFileHardware Is Nothing Then
            Throw New Exception(cErrorLicenseFileMissing)

        End If

        Try

            ' Create the XmlSerializer
            Dim lSerializer As New XmlSerializer(GetType(LicenseFile))

            ' A FileStream is needed to read the XML document.
            Dim lReader As New StreamReader(_LicenseFileHardware)

            ' Use the Deserialize method to restore the object's state
            Dim LicenseFileHardware As LicenseFile = lSerializer.Deserialize(lReader)

            lReader.Close()

            With LicenseFileHardware
                _Licensee = .Lizenznehmer
                _City = .Ort
                _ProductCode = .Produkt
                _Code = .Lizenzcode

            End With

            ' LicenseInfo is rebuilt before the structure test, so it shows whatever was read even
            ' when the method then throws.
            SetLicenseInfo()

            If _Licensee Is Nothing OrElse _Code Is Nothing Then
                GetLicenseInformation = False
                Throw New Exception(cErrorLicenseFileStructure)
            End If

        Catch ex As Exception

            GetLicenseInformation = False
            ' Rewrapping keeps only the message text; the original exception type and stack trace
            ' are not passed on.
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Reads the hardware file as a raw XmlDocument so it can hold many code elements, each tagged
    ''' with an id attribute for the hardware it belongs to. Node paths for licensee, city and codes
    ''' come from resources; Version uses a fixed path. On success it fills _HwCodes, loads the
    ''' machine's MAC list once, and sets _Code through GetLicenseCode.
    ''' </summary>
    Public Function GetLicenseInformation2() As Boolean

        GetLicenseInformation2 = True

        Dim lDocument As New XmlDocument
        Dim lXmlNodeList As XmlNodeList
        Dim lXmlNode As XmlNode

        Dim lAttribute As XmlNode
        Dim lHardwareCode As String = Nothing
        Dim lLicenseCode As String

        Dim cNodeLizenznehmer = My.Resources.clsCheckLicenseStrings.cNodeLizenznehmer
        Dim cNodeOrt = My.Resources.clsCheckLicenseStrings.cNodeOrt
        Dim cNodeLizenzcode = My.Resources.clsCheckLicenseStrings.cNodeLizenzcode
        Dim cErrorLicenseFileStructure = My.Resources.clsCheckLicenseStrings.cErrorLicenseFileStructure
        Dim cErrorLicenseFileMissing = My.Resources.clsCheckLicenseStrings.cErrorLicenseFileMissing

        If _LicenseFileHardware Is Nothing Then
            Throw New Exception(cErrorLicenseFileMissing)
        End If

        Try

            ' Replaced on every call, so entries from an earlier read of this instance are
            ' dropped.
            _HwCodes = New List(Of clsHwCode)

            lDocument.Load(_LicenseFileHardware)

            lXmlNode = lDocument.SelectSingleNode(cNodeLizenznehmer)

            ' A missing node keeps the value from an earlier read instead of clearing it.
            If lXmlNode IsNot Nothing Then
                _Licensee = lXmlNode.InnerText
            End If

            lXmlNode = lDocument.SelectSingleNode(cNodeOrt)

            If lXmlNode IsNot Nothing Then
                _City = lXmlNode.InnerText
            End If

            lXmlNode = lDocument.SelectSingleNode("/LicenseFile/Version")

            If lXmlNode IsNot Nothing Then _
                _LicenseVersion = lXmlNode.InnerText

            lXmlNodeList = lDocument.SelectNodes(cNodeLizenzcode)

            For index As Integer = 0 To lXmlNodeList.Count - 1

                lXmlNode = lXmlNodeList.Item(index)

                ' lHardwareCode is declared outside the loop. An element with no attributes at all
                ' reuses the previous element's id; only an element that has attributes but lacks
                ' id resets it to Nothing. Example: codes x with id A, then y with none, give
                ' (A,x) and (A,y).
                If lXmlNode.Attributes.Count > 0 Then

                    lAttribute = lXmlNode.Attributes.GetNamedItem("id")

                    If lAttribute IsNot Nothing Then
                        lHardwareCode = lAttribute.Value
                    Else
                        lHardwareCode = Nothing
                    End If
                End If

                lLicenseCode = lXmlNode.InnerText

                _HwCodes.Add(New clsHwCode(lHardwareCode, lLicenseCode))

            Next

            SetLicenseInfo()

            ' A licensee with no code elements counts as a broken file. City and version may be
            ' absent here and are judged later.
            If _Licensee Is Nothing OrElse _HwCodes.Count = 0 Then
                GetLicenseInformation2 = False
                Throw New Exception(cErrorLicenseFileStructure)
            End If

            ' Loaded once per instance, so adapters added later are not seen on a reread.
            If _CurrentHardwareCodes Is Nothing Then
                _CurrentHardwareCodes = clsFunctions.GetPhysicalMacAddresses()
            End If

            ' Depends on _Info from GetHardwareInfo; without that call, GetLicenseCode usually
            ' falls back to the first entry.
            _Code = GetLicenseCode()

        Catch ex As Exception

            GetLicenseInformation2 = False
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Deserializes the email file and copies its code list, licensee, city and version into the
    ''' shared fields that CheckLicenseEmail reads afterwards. Returns True or throws.
    ''' </summary>
    Public Function GetLicenseEmailInformation() As Boolean

        GetLicenseEmailInformation = True

        Dim _cErrorFileMissing As String = My.Resources.clsCheckLicenseStrings._cErrorFileMissing

        If _LicenseFileEmail Is Nothing Then
            Throw New Exception(_cErrorFileMissing)

        End If

        Try

            Dim lLicenseFileEmail As New LicenseFileEmail

            ' Create the XmlSerializer
            Dim lSerializer As New XmlSerializer(lLicenseFileEmail.GetType)

            ' A FileStream is needed to read the XML document.
            Dim lReader As New StreamReader(_LicenseFileEmail)

            ' The instance created above only served to supply its type to the serializer.
            lLicenseFileEmail = Nothing
            lLicenseFileEmail = lSerializer.Deserialize(lReader)

            lReader.Close()

            With lLicenseFileEmail
                _LicenseCodesEmail = .Lizenzcodes
                _Licensee = .Lizenznehmer
                _City = .Ort
                ' Stored as text so that every validator parses the version the same way, with
                ' Integer.TryParse.
                _LicenseVersion = .Version.ToString

            End With

            SetLicenseInfo()

        Catch ex As Exception

            GetLicenseEmailInformation = False
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same flow as the email reader, but fills _LicenseCodesSid for CheckLicenseSid.
    ''' </summary>
    Public Function GetLicenseSidInformation() As Boolean

        GetLicenseSidInformation = True

        Dim _cErrorFileMissing As String = My.Resources.clsCheckLicenseStrings._cErrorFileMissing

        If _LicenseFileSid Is Nothing Then
            Throw New Exception(_cErrorFileMissing)

        End If

        Try

            Dim lLicenseFileSid As New LicenseFileSid

            ' Create the XmlSerializer
            Dim lSerializer As New XmlSerializer(lLicenseFileSid.GetType)

            ' A FileStream is needed to read the XML document.
            Dim lReader As New StreamReader(_LicenseFileSid)

            lLicenseFileSid = Nothing
            lLicenseFileSid = lSerializer.Deserialize(lReader)

            lReader.Close()

            With lLicenseFileSid
                _LicenseCodesSid = .Lizenzcodes
                _Licensee = .Lizenznehmer
                _City = .Ort
                _LicenseVersion = .Version.ToString

            End With

            SetLicenseInfo()

        Catch ex As Exception

            GetLicenseSidInformation = False
            Throw New Exception(ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Writes the single-code format that GetLicenseInformation reads. FileMode.Create overwrites
    ''' an existing file, and a failure is rethrown with the file path added before the original
    ''' message.
    ''' </summary>
    Public Function SaveLicenseInformation() As Boolean

        SaveLicenseInformation = True
        Dim lLicenseFile As New LicenseFile
        Dim lFileStream As FileStream

        Dim cMessageLicenseFile = My.Resources.clsCheckLicenseStrings.cMessageLicenseFile

        If _LicenseFileHardware Is Nothing Then
            Throw New Exception(_cErrorFileMissing)

        End If

        Try

            With lLicenseFile

                .Lizenznehmer = _Licensee
                .Ort = _City
                .Produkt = _ProductCode
                .Lizenzcode = _Code

            End With

            ' Create the XmlSerializer
            Dim lSerializer As New XmlSerializer(lLicenseFile.GetType)

            ' A FileStream is needed to write the XML document.
            lFileStream = New FileStream(_LicenseFileHardware, FileMode.Create)

            ' Use the Serialize method to save the object's state.
            lSerializer.Serialize(lFileStream, lLicenseFile)

            lFileStream.Close()

        Catch ex As Exception

            SaveLicenseInformation = False
            Throw New Exception(cMessageLicenseFile & Space(1) & _LicenseFileHardware & Environment.NewLine & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Writes the multi-code format that GetLicenseInformation2 reads: a LicenseFile root with
    ''' licensee, city, product and Version, then one code element per _HwCodes entry with its id
    ''' attribute. Element names come from the same resource set as the reader's node paths, and
    ''' _HwCodes must already hold the entries to write.
    ''' </summary>
    Public Function SaveLicenseInformation2() As Boolean

        SaveLicenseInformation2 = True

        Dim lHwCode As clsHwCode

        Dim cLizenznehmer = My.Resources.clsCheckLicenseStrings.cLizenznehmer
        Dim cOrt = My.Resources.clsCheckLicenseStrings.cOrt
        Dim cProdukt = My.Resources.clsCheckLicenseStrings.cProdukt
        Dim cLizenzcode = My.Resources.clsCheckLicenseStrings.cLizenzcode
        Dim cLizenzdatei = My.Resources.clsCheckLicenseStrings.cLizenzdatei

        If _LicenseFileHardware Is Nothing Then
            Throw New Exception
        End If

        Try

            Dim lXmlWriter = XmlWriter.Create(_LicenseFileHardware)

            lXmlWriter.WriteStartDocument()

            lXmlWriter.WriteStartElement("LicenseFile")

            lXmlWriter.WriteElementString(cLizenznehmer, _Licensee)

            lXmlWriter.WriteElementString(cOrt, _City)
            lXmlWriter.WriteElementString(cProdukt, _ProductCode)
            lXmlWriter.WriteElementString("Version", _LicenseVersion)

            ' Entries keep their list order; a Nothing hardware code is passed straight to
            ' WriteAttributeString.
            For index As Integer = 0 To _HwCodes.Count - 1

                lHwCode = _HwCodes(index)

                lXmlWriter.WriteStartElement(cLizenzcode)
                lXmlWriter.WriteAttributeString("id", lHwCode.HardwareCode)
                lXmlWriter.WriteValue(lHwCode.LicenseCode)
                lXmlWriter.WriteEndElement()

            Next

            lXmlWriter.WriteEndElement()

            lXmlWriter.WriteEndDocument()

            lXmlWriter.Flush()
            lXmlWriter.Close()

            lXmlWriter = Nothing

        Catch ex As Exception

            SaveLicenseInformation2 = False
            Throw New Exception(cLizenzdatei & Space(1) & _LicenseFileHardware & Environment.NewLine & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Nothing counts as absent; otherwise existence on disk decides which route CheckLicense
    ''' takes.
    ''' </summary>
    Public Function ExistsLicenseFileHardware() As Boolean

        If _LicenseFileHardware Is Nothing Then

            Return False

        End If

        Return File.Exists(_LicenseFileHardware)

    End Function

    Public Function ExistsLicenseFileEmail() As Boolean

        If _LicenseFileEmail Is Nothing Then

            Return False

        End If

        Return File.Exists(_LicenseFileEmail)

    End Function

    Public Function ExistsLicenseFileSid() As Boolean

        If _LicenseFileSid Is Nothing Then

            Return False

        End If

        Return File.Exists(_LicenseFileSid)

    End Function


    ''' <summary>
    ''' Checks every current MAC against every file entry, ignoring case. A match counts only if the
    ''' entry's code equals Generate of its id, and the first valid pair ends both loops. A valid
    ''' license then also needs a version that parses to exactly 100; "100" passes, while "101" or
    ''' "1.0" fail with different messages.
    ''' </summary>
    Public Function IsLicenseValid() As Boolean

        Dim bHardwareCodeFound As Boolean

        Dim cErrorMessageHardwareCodeNotInLicenseFile As String = My.Resources.clsCheckLicenseStrings.ErrorMessageHardwareCodeNotInLicenseFile


        Dim LicenseVersion As Integer
        _ErrorMessage = Nothing


        ' Both lists must be non-empty; otherwise the result is False with the missing-information
        ' message.
        If (_CurrentHardwareCodes IsNot Nothing AndAlso _CurrentHardwareCodes.Count > 0) And _HwCodes IsNot Nothing AndAlso _HwCodes.Count > 0 Then

            For index1 As Int32 = 0 To _CurrentHardwareCodes.Count - 1

                For Each HwCode In _HwCodes

                    If String.Compare(_CurrentHardwareCodes(index1), HwCode.HardwareCode, True) = 0 Then
                        bHardwareCodeFound = True

                        ' Generate receives the id from the file, which already equals the MAC
                        ' apart from letter case. Generate drops non-hex characters, so "00-1A"
                        ' and "001A" give the same code.
                        If String.Compare(Generate(HwCode.HardwareCode), HwCode.LicenseCode, True) = 0 Then
                            'OK
                            _CheckItem = HwCode.HardwareCode
                            _IsLicenseBaseEmail = False
                            IsLicenseValid = True
                            Exit For

                        End If

                    End If

                Next

                If IsLicenseValid Then
                    Exit For
                End If

            Next

            ' An id that matched but whose code failed leaves _ErrorMessage as Nothing, so the
            ' caller gets False with no message.
            If Not bHardwareCodeFound Then
                _ErrorMessage = cErrorMessageHardwareCodeNotInLicenseFile

            End If

            If IsLicenseValid Then

                If Integer.TryParse(_LicenseVersion, LicenseVersion) Then
                    If 100 <> LicenseVersion Then
                        IsLicenseValid = False
                        _ErrorMessage = String.Format(_ErrorMessageWrongVersion, 100)
                    End If

                Else
                    IsLicenseValid = False
                    _ErrorMessage = _ErrorMessageLicenseVersionNotNumeric
                End If

            End If

        Else

            IsLicenseValid = False
            _ErrorMessage = _ErrorMessageMissingLicenseInformation

        End If

    End Function

    ''' <summary>
    ''' Settles on one address. The address stored in user settings is accepted as long as its
    ''' encrypted next-check date is later than today; otherwise Outlook is asked, then the Office
    ''' account. That single address is checked against the email license list. If nothing is found,
    ''' pMustLicenseBeChecked is set and the method returns False without checking; it sets that
    ''' flag but never clears it.
    ''' </summary>
    Public Function IsLicenseEmailValid() As Boolean

        Dim lNextCheck As String
        Dim dNextCheck As Date

        _ExistsEmailAddressInLicenseFile = False

        _EmailIdentities = Nothing

        ' Overwrites _EmailAddress with the stored setting, discarding any value set through the
        ' property before this call.
        _EmailAddress = clsFunctions.GetVBSetting("EmailAddress")

        Dim bIsUserSettingsChecked As Boolean

        ' if there is an email address stored in user settings, check the email address in the license file
        If Not String.IsNullOrEmpty(_EmailAddress) Then

            lNextCheck = clsFunctions.GetVBSetting("NextCheck")

            If Not String.IsNullOrEmpty(lNextCheck) Then

                dNextCheck = GetDateFromUserSettingsStringEncrypted(lNextCheck)

                ' GetDateFromUserSettingsStringEncrypted returns Date.MinValue when decryption,
                ' parsing or its nine-day limit fails, so this test rejects all such values.
                If dNextCheck > Date.MinValue Then

                    ' Strictly later than today: on the next-check date itself a fresh lookup
                    ' happens.
                    If dNextCheck > Today() Then
                        bIsUserSettingsChecked = True

                    End If
                End If

            End If

            If Not bIsUserSettingsChecked Then

                ' A found Outlook address replaces the stored one, and only the new address is
                ' checked.
                _EmailAddress = GetEMailAddressFromOutlook()

                If Not String.IsNullOrEmpty(_EmailAddress) Then
                    bIsUserSettingsChecked = True

                Else
                    _EmailAddress = GetEMailAddressFromOfficeIdentity()

                    If Not String.IsNullOrEmpty(_EmailAddress) Then

                        bIsUserSettingsChecked = True

                    Else
                        pMustLicenseBeChecked = True

                    End If
                End If
            End If

            ' if user settings must be checked, collect the Email identities
            If bIsUserSettingsChecked Then

                _EmailIdentities = New List(Of String)

                _EmailIdentities.Add(_EmailAddress)

            End If

        Else
            ' With no stored address this method never reaches CheckLicenseEmail and returns
            ' False.
            pMustLicenseBeChecked = True

        End If

        ' If pMustLicenseBeChecked is still True from earlier, no check runs even when an address
        ' was found.
        If Not pMustLicenseBeChecked Then
            IsLicenseEmailValid = CheckLicenseEmail(_EmailIdentities)
        End If

    End Function


    ''' <summary>
    ''' For each identity, every entry with an equal Email (ignoring case) is tested. The entry is
    ''' accepted when its code equals GenerateEmailCode for the lowercased identity, "p" and "100".
    ''' After a match the version must be exactly 100. A version failure ends checking of that
    ''' identity, and the outer loop moves on to the next identity.
    ''' </summary>
    Public Function CheckLicenseEmail(EmailIdentities As List(Of String)) As Boolean

        Dim cErrorMessageEmailAddressNotInLicenseFile As String = My.Resources.clsCheckLicenseStrings.ErrorMessageEmailAddressNotInLicenseFile

        Dim LicenseVersion As Integer

        If _LicenseCodesEmail IsNot Nothing AndAlso _LicenseCodesEmail.Count > 0 AndAlso EmailIdentities IsNot Nothing AndAlso EmailIdentities.Count > 0 Then

            For Each mIdentity In EmailIdentities

                For Each Item In _LicenseCodesEmail

                    If String.Compare(mIdentity, Item.Email, True) = 0 Then

                        If _ExistsEmailAddressInLicenseFile = False Then

                            _ExistsEmailAddressInLicenseFile = True

                        End If

                        ' Lowercasing the identity first lets an entry generated from a mixed-case
                        ' address still verify.
                        If String.Compare(GenerateEmailCode(mIdentity.ToLower, "P".ToLower, 100.ToString, "YOUR_EMAIL_CODE_PASSWORD"), Item.Lizenzcode, True) = 0 Then

                            _CheckItem = mIdentity
                            _IsLicenseBaseEmail = True

                            CheckLicenseEmail = True

                            Exit For
                        End If
                    End If
                Next

                If CheckLicenseEmail Then

                    If Integer.TryParse(_LicenseVersion, LicenseVersion) Then

                        If 100 <> LicenseVersion Then
                            CheckLicenseEmail = False
                            _ErrorMessage = String.Format(_ErrorMessageWrongVersion, 100)
                        End If

                    Else
                        _ErrorMessage = _ErrorMessageLicenseVersionNotNumeric
                        CheckLicenseEmail = False

                    End If

                End If

                If CheckLicenseEmail Then
                    Exit For
                End If

            Next

            ' Set only when no identity matched any address; a matched address with a failing code
            ' leaves the earlier message in place.
            If _ExistsEmailAddressInLicenseFile = False Then

                _ErrorMessage = cErrorMessageEmailAddressNotInLicenseFile

            End If

        Else

            CheckLicenseEmail = False
            _ErrorMessage = _ErrorMessageMissingLicenseInformation

        End If

    End Function


    ''' <summary>
    ''' Returns False without setting a message when the current user's SID is empty.
    ''' </summary>
    Public Function IsLicenseSidValid() As Boolean

        _ExistsSidInLicenseFile = False

        Dim mSid As String = clsFunctions.GetSidCurrentUser()

        If Not String.IsNullOrEmpty(mSid) Then

            ' licence can be based on sid or email-Address
            IsLicenseSidValid = CheckLicenseSid(mSid)

        End If

    End Function


    ''' <summary>
    ''' Same matching as CheckLicenseEmail but for a single SID. There is no guard on the list: if
    ''' GetLicenseSidInformation has not filled _LicenseCodesSid, the For Each throws on Nothing.
    ''' </summary>
    Public Function CheckLicenseSid(Sid As String) As Boolean

        Dim cErrorMessageSidNotInLicenseFile As String = My.Resources.clsCheckLicenseStrings.ErrorMessageSidNotInLicenseFile

        Dim LicenseVersion As Integer
        _ErrorMessage = Nothing

        For Each Item In _LicenseCodesSid

            If String.Compare(Sid, Item.SID, True) = 0 Then

                If _ExistsSidInLicenseFile = False Then

                    _ExistsSidInLicenseFile = True

                End If

                If String.Compare(GenerateSidCode(Sid.ToLower, "P".ToLower, 100.ToString, "YOUR_SID_CODE_PASSWORD"), Item.Lizenzcode, True) = 0 Then

                    _CheckItem = Sid
                    _IsLicenseBaseSid = True
                    CheckLicenseSid = True

                    Exit For
                End If
            End If
        Next

        ' Reads the same value through the property; the not-found message is set before the
        ' version test, which may replace it.
        If ExistsSidInLicenseFile = False Then

            _ErrorMessage = cErrorMessageSidNotInLicenseFile

        End If

        If CheckLicenseSid Then

            If Integer.TryParse(_LicenseVersion, LicenseVersion) Then

                If 100 <> LicenseVersion Then
                    CheckLicenseSid = False
                    _ErrorMessage = String.Format(_ErrorMessageWrongVersion, 100)
                End If

            Else
                CheckLicenseSid = False
                _ErrorMessage = _ErrorMessageLicenseVersionNotNumeric

            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the code of the entry whose id equals _Info (ignoring case), or else the first
    ''' entry's code. Example: with entries (AA,x) and (BB,y) and _Info "bb", the result is y; with
    ''' _Info Nothing, it is x. An empty code on the matching entry also falls back to the first
    ''' entry.
    ''' </summary>
    Private Function GetLicenseCode() As String

        Dim lHwCode As clsHwCode

        GetLicenseCode = Nothing

        If _HwCodes IsNot Nothing AndAlso _HwCodes.Count > 0 Then

            For Index As Integer = 0 To _HwCodes.Count - 1
                lHwCode = _HwCodes.Item(Index)

                If String.Compare(lHwCode.HardwareCode, _Info, True) = 0 Then
                    GetLicenseCode = lHwCode.LicenseCode
                    Exit For

                End If
            Next

            If String.IsNullOrEmpty(GetLicenseCode) Then
                GetLicenseCode = _HwCodes(0).LicenseCode
            End If

        End If

    End Function
    ''' <summary>
    ''' Needs both licensee and city for the detailed text; if either is missing or empty, the
    ''' general licensed-only text is used.
    ''' </summary>
    Private Sub SetLicenseInfo()

        Dim cOneLicense = My.Resources.clsCheckLicenseStrings.cOneLicense
        Dim cLicensed = My.Resources.clsCheckLicenseStrings.cLicensed
        Dim cLicensedOnly = My.Resources.clsCheckLicenseStrings.cLicensedOnly

        If Not String.IsNullOrEmpty(_Licensee) AndAlso Not String.IsNullOrEmpty(_City) Then

            If _Count = 1 Then

                _LicenseInfo = cOneLicense & Space(1) & _Licensee.Replace("&", "&&") & ", " & _City

            Else

                _LicenseInfo = cLicensed & Space(1) & _Licensee.Replace("&", "&&") & ", " & _City & ")"

            End If

        Else

            _LicenseInfo = cLicensedOnly

        End If

    End Sub

    ''' <summary>
    ''' Example: the MAC 00-1A-2B-3C-4D-5E becomes 001A2B3C4D5E. With no MAC, a processor ID is
    ''' used. The result only steers GetLicenseCode; IsLicenseValid compares the full MAC list
    ''' instead.
    ''' </summary>
    Public Function GetHardwareInfo() As String

        _Info = clsFunctions.GetFirstMacAddress()

        If Not String.IsNullOrEmpty(_Info) Then
            _Info = _Info.Replace("-", String.Empty)

        Else
            _Info = clsFunctions.GetFirstProcessorID()

        End If

        Return _Info

    End Function

    ''' <summary>
    ''' Hex() omits leading zeros, so bytes below 16 get a zero prefix to keep two upper-case digits
    ''' each. Example: {10, 255} gives "0AFF".
    ''' </summary>
    Private Function EncodeHex(ByVal X() As Byte) As String
        EncodeHex = String.Empty

        For Index As Integer = X.GetLowerBound(0) To X.GetUpperBound(0)

            If X(Index) < 16 Then
                EncodeHex += _cZero
            End If

            EncodeHex += Hex(X(Index))
        Next

    End Function

    ''' <summary>
    ''' Reads characters in pairs. The array holds Length \ 2 bytes and the loop stops at Length -
    ''' 2, so an odd trailing character is ignored. Example: "0AFF1" gives {10, 255}.
    ''' </summary>
    Function DecodeHex(ByVal S As String) As Byte()

        Dim ByteResult() As Byte
        Dim Index As Integer

        ByteResult = New Byte(S.Length \ 2 - 1) {}
        For Index = 0 To S.Length - 2 Step 2
            ByteResult(Index \ 2) = CByte(Val("&H" & S(Index) & S(Index + 1)))
        Next
        Return ByteResult
    End Function

    ''' <summary>
    ''' Derives the expected code for a hardware id. Only the hex digits of the id are kept, a fixed
    ''' six-character suffix is appended, and the result is decoded to bytes. Chk is the byte sum
    ''' modulo 256. Then, for UBound*13+1 steps, each byte in turn, wrapping around the array, is
    ''' XORed with its right neighbour, Chk and the step number modulo 256. The output has the same
    ''' byte count as the input, written as upper-case hex.
    ''' </summary>
    Private Function Generate(ByVal Info As String) As String

        Dim Data() As Byte
        Dim Len1 As Integer
        Dim Chk As Integer
        Dim Index As Integer

        Info = Regex.Replace(Info, "[^0123456789abcdefABCDEF]", String.Empty)

        ' A 12-digit MAC plus the suffix gives 18 digits, hence 9 bytes and 8*13+1 = 105 mixing
        ' steps. An id with an odd number of hex digits makes DecodeHex drop the last suffix
        ' character.
        Data = DecodeHex(Info & Hex(80) & 100.ToString & _cZero)

        Len1 = Data.Length

        For Index = 0 To UBound(Data)
            Chk += CInt(Data(Index))
        Next

        ' Example: bytes summing to 300 give Chk = 44. Chk is fixed before mixing starts and does
        ' not change during it.
        Chk = Chk Mod 256

        ' Steps work in place and wrap around the array, so bytes already changed feed into later
        ' steps; the order of steps matters.
        For Index = 0 To (UBound(Data) * 13)
            Data(Index Mod Len1) = CByte(Data(Index Mod Len1) Xor Data(((Index Mod Len1) + 1) Mod Len1) Xor Chk Xor (Index Mod 256))
        Next

        Generate = EncodeHex(Data)

    End Function


    Private Function GetExpirationDate() As System.DateTime

    End Function

    ''' <summary>
    ''' Returns Nothing when Outlook is not loaded, and in that case also leaves
    ''' _IsOutlookAccessBlocked unchanged.
    ''' </summary>
    Private Function GetEMailAddressFromOutlook() As String

        GetEMailAddressFromOutlook = Nothing

        Dim lOutlookBestellung As New clsOutlookBestellung

        If lOutlookBestellung.IsOutlookLoaded() Then

            GetEMailAddressFromOutlook = lOutlookBestellung.GetEmailAddress()
            _IsOutlookAccessBlocked = lOutlookBestellung.IsOutlookAccessBlocked

        End If

        lOutlookBestellung = Nothing

    End Function

    Private Function GetEMailAddressFromOfficeIdentity() As String

        Dim lOfficeIdentity As New clsOfficeIdentity
        GetEMailAddressFromOfficeIdentity = lOfficeIdentity.GetEmailAddressFromOfficeAccount()

    End Function


    Private Function GenerateEmailCode(EmailAddress As String, ProgramCode As String, Version As String, pwd As String) As String

        Dim bytesToBeEncrypted() As Byte
        Dim passwordBytes() As Byte
        Dim bytesEncrypted() As Byte

        Dim saltBytes() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
        Dim sText As String = EmailAddress & "_" & ProgramCode & "_" & Version
        bytesToBeEncrypted = Encoding.UTF8.GetBytes(sText)

        passwordBytes = Encoding.UTF8.GetBytes(pwd)

        passwordBytes = SHA256.Create.ComputeHash(passwordBytes)

        bytesEncrypted = AES_Encrypt(bytesToBeEncrypted, passwordBytes, saltBytes)

        GenerateEmailCode = Convert.ToBase64String(bytesEncrypted)

    End Function

    ''' <summary>
    ''' Derives the 32-byte key and then the 16-byte IV from one PBKDF2 stream with 1000 iterations.
    ''' The IV is therefore fixed for a given password and salt, and equal plaintexts encrypt
    ''' identically. CBC with the default PKCS7 padding turns 11 bytes into 16 and exactly 16 bytes
    ''' into 32.
    ''' </summary>
    Friend Shared Function AES_Encrypt(ByVal bytesToBeEncrypted() As Byte, ByVal passwordBytes() As Byte, SaltBytes() As Byte) As Byte()

        AES_Encrypt = Nothing

        Using ms As New MemoryStream()

            Using AES As New RijndaelManaged

                AES.KeySize = 256
                AES.BlockSize = 128

                Dim key As New Rfc2898DeriveBytes(passwordBytes, SaltBytes, 1000)

                AES.Key = key.GetBytes(AES.KeySize \ 8)
                AES.IV = key.GetBytes(AES.BlockSize \ 8)

                AES.Mode = CipherMode.CBC

                Using cs As New CryptoStream(ms, AES.CreateEncryptor(), CryptoStreamMode.Write)

                    cs.Write(bytesToBeEncrypted, 0, bytesToBeEncrypted.Length)
                    ' Closing the CryptoStream writes the final padded block into ms; reading ms
                    ' before this would miss it.
                    cs.Close()

                End Using

                AES_Encrypt = ms.ToArray()

            End Using
        End Using
    End Function


    ''' <summary>
    ''' Same construction as GenerateEmailCode, with the SID as the first part of the text.
    ''' </summary>
    Private Function GenerateSidCode(Sid As String, ProgramCode As String, Version As String, pwd As String) As String

        Dim bytesToBeEncrypted() As Byte
        Dim passwordBytes() As Byte
        Dim bytesEncrypted() As Byte

        Dim saltBytes() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}
        Dim sText As String = Sid & "_" & ProgramCode & "_" & Version
        bytesToBeEncrypted = Encoding.UTF8.GetBytes(sText)

        passwordBytes = Encoding.UTF8.GetBytes(pwd)

        passwordBytes = SHA256.Create.ComputeHash(passwordBytes)

        bytesEncrypted = AES_Encrypt(bytesToBeEncrypted, passwordBytes, saltBytes)

        GenerateSidCode = Convert.ToBase64String(bytesEncrypted)

    End Function


    ''' <summary>
    ''' Appends candidate addresses from the directory account and from the Office 15 and 16
    ''' identity keys to _EmailIdentities, in that order.
    ''' </summary>
    Private Function GetEmailIdentities() As Boolean

        GetAdInformation()

        GetIdentitiesFromRegistry(_cSubKeyRootOffice15)

        GetIdentitiesFromRegistry(_cSubKeyRootOffice16)

    End Function


    ''' <summary>
    ''' Adds the current directory user's address in lower case; any exception is swallowed and
    ''' leaves the list as it was.
    ''' </summary>
    Private Sub GetAdInformation()

        Try
            Dim lUserPrinciple As System.DirectoryServices.AccountManagement.UserPrincipal = System.DirectoryServices.AccountManagement.UserPrincipal.Current
            Dim lPrincipleContext As System.DirectoryServices.AccountManagement.PrincipalContext = lUserPrinciple.Context

            With lUserPrinciple
                If Not String.IsNullOrEmpty(.EmailAddress) Then

                    If _EmailIdentities Is Nothing Then _
                        _EmailIdentities = New List(Of String)

                    _EmailIdentities.Add(.EmailAddress.ToLower)
                End If
            End With

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' For each identity subkey under the root, reads its EmailAddress value and adds it in lower
    ''' case unless already present. The list is created only when the root has subkeys.
    ''' </summary>
    Private Sub GetIdentitiesFromRegistry(SubkeyRoot As String)

        Dim SubKeyValues As String()
        Dim SubKeys As String()

        Dim lEmailIdentity As String = Nothing

        Dim lSubkey As String

        Dim lRegistry As New clsRegistry()

        lRegistry.SubKey = SubkeyRoot

        SubKeys = lRegistry.GetRegistryKeys()

        If SubKeys IsNot Nothing AndAlso SubKeys.Length > 0 Then

            If _EmailIdentities Is Nothing Then
                _EmailIdentities = New List(Of String)
            End If

            For Each SubKey As String In SubKeys

                lSubkey = IO.Path.Combine(SubkeyRoot, SubKey)

                SubKeyValues = lRegistry.GetRegistryValues(lSubkey)

                ' lEmailIdentity is not reset for each subkey, so a subkey without EmailAddress
                ' re-offers the previous address, which the Contains test then skips.
                If SubKeyValues.Length > 0 AndAlso SubKeyValues.Contains("EmailAddress") Then

                    lEmailIdentity = lRegistry.GetRegistryValue(lSubkey, "EmailAddress")

                End If

                If Not String.IsNullOrEmpty(lEmailIdentity) AndAlso Not _EmailIdentities.Contains(lEmailIdentity.ToLower) Then
                    _EmailIdentities.Add(lEmailIdentity.ToLower)
                End If

            Next

        End If

        lRegistry = Nothing

    End Sub

    ''' <summary>
    ''' Parses an unencrypted check string. The last eight characters are a yyyyMMdd date, and the
    ''' preceding digits must equal GetCheckNumberFromDate for that date. The date may be at most
    ''' nine days after today. Fewer than ten characters, or any failed step, returns Date.MinValue.
    ''' </summary>
    Private Function GetDateFromUserSettingsString(StringToCheck As String) As Date

        Dim sCheckNumber As String
        Dim dNextCheckNumber As Date
        Dim dExpectedCheckDate As Date

        If StringToCheck.Length >= 10 Then

            sCheckNumber = StringToCheck.Substring(StringToCheck.Length - 8)

            sCheckNumber = GetDateStringWithHyphens(sCheckNumber)

            If Date.TryParse(sCheckNumber, dNextCheckNumber) Then

                dExpectedCheckDate = Today.AddDays(9)
                Dim xCheckNumber As Integer

                If dNextCheckNumber <= dExpectedCheckDate Then
                    If Integer.TryParse(StringToCheck.Substring(0, StringToCheck.Length - 8), xCheckNumber) Then
                        If clsFunctions.GetCheckNumberFromDate(dNextCheckNumber) = xCheckNumber Then
                            ' alles okay
                            GetDateFromUserSettingsString = dNextCheckNumber

                        End If
                    End If

                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' clsCheckDate decrypts the string. The date is accepted only if it parses and lies at most
    ''' nine days after today. WriteUserSettings stores today plus seven, so a freshly written value
    ''' passes with two days to spare.
    ''' </summary>
    Private Function GetDateFromUserSettingsStringEncrypted(StringToCheck As String) As Date

        Dim CheckDate As New clsCheckDate()
        Dim dNextCheckNumber As Date
        Dim dExpectedCheckDate As Date

        CheckDate.EncryptedDate = StringToCheck

        Dim sCheckNumber As String = CheckDate.DecryptNextCheckDate()

        If Date.TryParse(sCheckNumber, dNextCheckNumber) Then

            dExpectedCheckDate = Today.AddDays(9)

            If dNextCheckNumber <= dExpectedCheckDate Then
                GetDateFromUserSettingsStringEncrypted = dNextCheckNumber
            End If
        End If

    End Function


    ''' <summary>
    ''' Restores the cached result and reports state 2 with no file or online check; it relies on
    ''' CheckLicense having checked the next-check date first.
    ''' </summary>
    Private Sub GetLicenseInformationFromUserSettings()

        _LicenseState = 2

        _Licensee = clsFunctions.GetVBSetting("Lizenznehmer")

        _City = clsFunctions.GetVBSetting("Ort")

        _CheckItem = clsFunctions.GetVBSetting("EmailAddress")

    End Sub

    ''' <summary>
    ''' Returns Nothing unless exactly eight characters are given; yyyyMMdd becomes yyyy-MM-dd for
    ''' Date.TryParse.
    ''' </summary>
    Private Function GetDateStringWithHyphens(DateString As String) As String

        If Not String.IsNullOrEmpty(DateString) Then
            If DateString.Length = 8 Then
                GetDateStringWithHyphens = DateString.Substring(0, 4) & "-" & DateString.Substring(4, 2) & "-" & DateString.Substring(6, 2)
            End If
        End If

    End Function

    ''' <summary>
    ''' Caches an online result for seven days. pLicenseeName and pLicenseeCity must be set before
    ''' this call, as CheckLicense does.
    ''' </summary>
    Private Sub WriteUserSettings()

        clsFunctions.WriteVBSettings("EmailAddress", _EmailAddress)
        clsFunctions.WriteVBSettings("NextCheck", clsFunctions.GetNextCheckStringEncrypted(Today().AddDays(7)))
        clsFunctions.WriteVBSettings("Lizenznehmer", pLicenseeName)
        clsFunctions.WriteVBSettings("Ort", pLicenseeCity)
    End Sub


    ''' <summary>
    ''' Route order: the hardware file if present, else the SID file, else the email file, else the
    ''' address cached in user settings with an online recheck once it is due. Each file route
    ''' reads, then validates, and ends in state 2 or 3. Exceptions from the readers are rethrown
    ''' after the Finally has set state 3.
    ''' </summary>
    Public Async Function CheckLicense() As Task

        Dim mIsValidUserLicense As Boolean = True

        ' Info if no key for licensee can be generated
        Dim cLicenseNotValid As String = My.Resources.clsCheckLicenseStrings.cLicenseNotValid
        ' Info if license is expired
        Dim cLicenseExpired As String = My.Resources.clsCheckLicenseStrings.cLicenseExpired

        Dim ExpirationDate As Date

        ' the local licence file will be checked for the hardware info

        If Not ExistsLicenseFileHardware() Then

            ' check for email licence

            pIsUserLicense = True

            ' SID takes precedence over email when both per-user files exist.
            If Not ExistsLicenseFileSid() Then

                If Not ExistsLicenseFileEmail() Then

                    ' No cached address means no user license; the block after the If then sets
                    ' state 1.
                    If String.IsNullOrEmpty(clsFunctions.GetVBSetting("EmailAddress")) Then

                        mIsValidUserLicense = False

                    Else

                        Dim lNextCheck As String

                        lNextCheck = clsFunctions.GetVBSetting("NextCheck")

                        If Not String.IsNullOrEmpty(lNextCheck) Then

                            Dim lNextCheckDate As Date

                            lNextCheckDate = GetDateFromUserSettingsStringEncrypted(lNextCheck)

                            If lNextCheckDate > Date.MinValue Then

                                ' Cache still current: values come from settings without
                                ' contacting the service.
                                If lNextCheckDate > Today() Then
                                    GetLicenseInformationFromUserSettings()
                                Else

                                    Dim lEmailAddress As String
                                    Dim lEmailAddressOfAccount As String

                                    ' Cleared before the lookups so that the Outlook call alone
                                    ' decides the Office-account fallback below.
                                    pMustLicenseBeChecked = False

                                    _IsOutlookAccessBlocked = False

                                    lEmailAddress = GetEMailAddressFromOutlook()

                                    ' The Office account is consulted only when Outlook reported
                                    ' blocked access. If Outlook is not loaded, _EmailAddress
                                    ' keeps whatever value it already had.
                                    If Not String.IsNullOrEmpty(lEmailAddress) Then
                                        _EmailAddress = lEmailAddress
                                    ElseIf _IsOutlookAccessBlocked Then

                                        lEmailAddressOfAccount = GetEMailAddressFromOfficeIdentity()

                                        If Not String.IsNullOrEmpty(lEmailAddressOfAccount) Then
                                            _EmailAddress = lEmailAddressOfAccount
                                        End If

                                    End If

                                    If Not String.IsNullOrEmpty(_EmailAddress) Then

                                        ' check in licensing system for license of user 
                                        mIsValidUserLicense = Await CheckUserLicense()

                                        ' On success the service values copied by CheckUserLicense
                                        ' become the displayed license and are cached for seven
                                        ' days.
                                        If mIsValidUserLicense Then

                                            _LicenseState = 2
                                            _CheckItem = _EmailAddress

                                            ' Set before WriteUserSettings because that method
                                            ' reads these fields.
                                            pLicenseeName = _Licensee
                                            pLicenseeCity = _City

                                            ' user license is valid
                                            pLicenseState = enLicenseState.Valid

                                            SetLicenseInfo()

                                            WriteUserSettings()

                                        Else

                                            mIsValidUserLicense = False
                                            pMustLicenseBeChecked = True

                                        End If

                                    Else

                                        pMustLicenseBeChecked = True
                                        mIsValidUserLicense = False

                                    End If
                                End If

                            Else

                                mIsValidUserLicense = False
                                pMustLicenseBeChecked = True

                            End If

                        Else

                            mIsValidUserLicense = False
                            pMustLicenseBeChecked = True

                        End If

                    End If

                    ' All failed user-license paths end here in state 1, unless an expiration date
                    ' before today turns it into state 3.
                    If Not mIsValidUserLicense Then

                        _LicenseState = 1

                        ' check the expiration date
                        ExpirationDate = GetExpirationDate()
                        ' Date.MinValue means no expiration date is known, and the state stays 1.
                        If ExpirationDate > Date.MinValue AndAlso ExpirationDate < Date.Today Then

                            _LicenseState = 3
                            _LicenseError = String.Format(cLicenseExpired, ExpirationDate)

                        End If

                    End If

                Else

                    ' Set before validation, so it is True on this route even when the check
                    ' fails.
                    _IsLicenseBaseEmail = True

                    Try

                        ' read the email license file and store in license list email
                        If GetLicenseEmailInformation() Then

                            ' check for email address in license file
                            If IsLicenseEmailValid() Then
                                _LicenseState = 2
                                SetLicenseInfo()
                            Else
                                mIsValidUserLicense = False
                            End If
                        Else
                            mIsValidUserLicense = False
                        End If

                    Catch ex As Exception
                        mIsValidUserLicense = False
                        Throw New Exception(ex.Message)

                    Finally
                        ' A Finally also runs on the exception path, so state 3 and its message
                        ' are already in place when the exception reaches the caller.
                        If Not mIsValidUserLicense Then

                            _LicenseState = 3
                            _LicenseError = cLicenseNotValid

                        End If

                    End Try

                End If

            Else

                ' The SID route sets _IsLicenseBaseSid only through CheckLicenseSid;
                ' _IsLicenseBaseEmail is left as it was.
                Try

                    ' read the sid license file and store in license list sid
                    If GetLicenseSidInformation() Then

                        ' check for sid in license file
                        If IsLicenseSidValid() Then
                            _LicenseState = 2
                            SetLicenseInfo()
                        Else
                            mIsValidUserLicense = False
                        End If
                    Else
                        mIsValidUserLicense = False
                    End If

                Catch ex As Exception
                    mIsValidUserLicense = False

                    Throw New Exception(ex.Message)

                Finally
                    If Not mIsValidUserLicense Then

                        _LicenseState = 3
                        _LicenseError = cLicenseNotValid

                    End If

                End Try


            End If

        Else

            ' GetHardwareInfo is not called here, so _Info, and with it _Code, depend on any
            ' earlier call to it.
            Try
                ' read the hardware license file and store in license list hardware 
                If GetLicenseInformation2() Then

                    ' check the licence based in current hardware
                    If IsLicenseValid() Then

                        ' valid license found:
                        _LicenseState = 2
                        SetLicenseInfo()

                    Else

                        mIsValidUserLicense = False

                    End If

                Else

                    mIsValidUserLicense = False

                End If

            Catch ex As Exception

                mIsValidUserLicense = False

                Throw New Exception(ex.Message)

            Finally

                If Not mIsValidUserLicense Then
                    _LicenseState = 3
                    _LicenseError = cLicenseNotValid

                End If

            End Try

        End If

    End Function

    ''' <summary>
    ''' Calls GetCustomer only for its effect on _IsAccessError and _ErrorMessage; the result and
    ''' any exception are discarded.
    ''' </summary>
    Public Async Function CheckLicenseDatabaseAccess() As Task

        Try

            Dim lLicense = Await GetCustomer(_EmailAddress)

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' True only when the service returns a license whose version parses to at least 100; the file
    ''' validators demand exactly 100. Licensee, city and version are copied even when the version
    ''' is too low, and exceptions are swallowed, giving False.
    ''' </summary>
    Private Async Function CheckUserLicense() As Task(Of Boolean)
        _ErrorMessage = Nothing

        Dim IsLicenseFound As Boolean

        If Not String.IsNullOrEmpty(_EmailAddress) Then

            Try

                Dim lLicense As clsLicense

                lLicense = Await GetCustomer(_EmailAddress)

                If lLicense IsNot Nothing Then
                    _Licensee = lLicense.CustomerName
                    _City = lLicense.City
                    _LicenseVersion = lLicense.Version
                    Dim mVersion As Int32

                    If Int32.TryParse(_LicenseVersion, mVersion) Then
                        If mVersion >= 100 Then

                            IsLicenseFound = True

                        End If
                    End If

                End If

            Catch lException As Exception

            End Try

        End If

        Return IsLicenseFound

    End Function

    ''' <summary>
    ''' Posts {"email": address} as JSON to the address in an environment variable, or to a built-in
    ''' default when it is unset. 200 yields the deserialized license. 400 and 500 store the body as
    ''' the message and flag an access error. 404 stores the body only. Any other status returns
    ''' Nothing without a message.
    ''' </summary>
    Public Async Function GetCustomer(Email As String) As Task(Of clsLicense)

        Dim lStringContent As StringContent

        Dim lLicense As clsLicense = Nothing

        _IsAccessError = False

        Dim data As New JObject(New JProperty("email", Email))

        Dim payload As String = data.ToString

        lStringContent = New StringContent(payload, Encoding.UTF8, "application/json")

        ' This setting is process-wide and applies to every later ServicePointManager connection,
        ' not just this request.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        Try

            Using lHttpClient As New HttpClient

                Using lResponse As HttpResponseMessage = Await lHttpClient.PostAsync(If(Environment.GetEnvironmentVariable("SERIENBRIEFPDF_LICENSE_URL"), "https://licensing.example/api/GetLicenseVersionSerienbriefPdf?code=YOUR_FUNCTION_KEY"), lStringContent)

                    Using content As HttpContent = lResponse.Content

                        Dim jsonDump As String = Await content.ReadAsStringAsync()

                        If lResponse.StatusCode = System.Net.HttpStatusCode.OK Then

                            lLicense = JsonConvert.DeserializeObject(Of clsLicense)(jsonDump)

                        ElseIf lResponse.StatusCode = System.Net.HttpStatusCode.BadRequest Then

                            _ErrorMessage = jsonDump
                            _IsAccessError = True


                        ElseIf lResponse.StatusCode = System.Net.HttpStatusCode.InternalServerError Then

                            _ErrorMessage = jsonDump
                            _IsAccessError = True

                        ElseIf lResponse.StatusCode = System.Net.HttpStatusCode.NotFound Then

                            _ErrorMessage = jsonDump

                        End If

                    End Using
                End Using
            End Using

        Catch ex As Exception
            ' A bare Throw passes the exception on with its original stack trace.
            Throw

        End Try

        Return lLicense

    End Function

#End Region

End Class
