Imports System.DirectoryServices.AccountManagement
Imports System.ComponentModel
Imports System.IO
Imports System.Reflection
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.Security
Imports System.Windows.Forms
''' <summary>
''' Stateless toolbox: every member is Shared, so callers use clsFunctions.Method without an
''' instance and the class keeps no instance state.
''' </summary>
Public Class clsFunctions
    ' wrapper for several functions
    Private Const _cDocumentVariableFilename As String = "SelvevikSerienbriefPdfFilename"
    Private Const _cDocumentVariablePages As String = "SelvevikSerienbriefPdfPages"
    Private Const _cDocumentVariableSections As String = "SelvevikSerienbriefPdfSections"
    ''' <summary>
    ''' Format string read from the resources once, when the class is first used; DirectoryExists
    ''' and DirectoryExistsOrCreated pass the failing path as its first format argument.
    ''' </summary>
    Private Shared _cErrorDirectory As String = My.Resources.clsFunctionsStrings._cErrorDirectory

    ''' <summary>
    ''' Marker that tags a placeholder as a system date; GetSystemDateStringForPlaceholder strips it
    ''' before using the rest as a date format.
    ''' </summary>
    Private Const _cSystemDatePrefix As String = "SD_"

    Public Shared Function GetSystemDatePrefix() As String
        Return _cSystemDatePrefix
    End Function
    ''' <summary>
    ''' Returns Word's full version string as Word reports it, such as 15.1234.1; GetWordVersion
    ''' reduces the same value to its major number.
    ''' </summary>
    Public Shared Function GetVersionOfWord() As String
        Return Globals.ThisAddIn.Application.Version
    End Function


    ''' <summary>
    ''' Any exception is swallowed and reported as False; File.Exists itself also gives False for
    ''' null, empty or invalid paths and for folders.
    ''' </summary>
    Public Shared Function ExistsFile(ByVal Filename As String) As Boolean
        Dim cRet As Boolean = False
        Try
            cRet = System.IO.File.Exists(Filename)
        Catch ex As Exception

        End Try
        Return cRet
    End Function

    ''' <summary>
    ''' Returns Directory.Exists for the path. An IOException is rethrown as a plain Exception with
    ''' the resource message for that path, any other exception as a plain Exception with only the
    ''' original message, so callers lose the original exception type.
    ''' </summary>
    Public Shared Function DirectoryExists(DirectoryPath As String) As Boolean
        ' if the as parameter provided Directory path exists, returns TRUE, otherwise FALSE
        Dim cRet As Boolean = True

        Try
            cRet = Directory.Exists(DirectoryPath)
        Catch ex As System.IO.IOException
            cRet = False
            Throw New Exception(String.Format(_cErrorDirectory, DirectoryPath))
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

        Return cRet
    End Function

    ''' <summary>
    ''' The three accessors expose the private key names so that other code reading or writing these
    ''' values uses the same strings.
    ''' </summary>
    Public Shared Function GetDocumentVariableFilename() As String
        Return _cDocumentVariableFilename
    End Function

    Public Shared Function GetDocumentVariablePages() As String
        Return _cDocumentVariablePages
    End Function
    Public Shared Function GetDocumentVariableSections() As String
        Return _cDocumentVariableSections
    End Function

    Public Shared Function GetCurrentUserWithoutDomain() As String
        ' returns the name of the current user without the domain parts
        Dim cCurrentUserWithDomain As String = System.Security.Principal.WindowsIdentity.GetCurrent.Name ' with domain where the current user is logged on
        Dim cCurrentUser As String
        Dim cPosBackslash As Integer
        cPosBackslash = cCurrentUserWithDomain.IndexOf("\")
        If cPosBackslash > 0 Then
            ' os supports the system notation with backslash not at first
            cCurrentUser = cCurrentUserWithDomain.Substring(cPosBackslash + 1)
        Else
            ' no backslash found, take the whole word
            cCurrentUser = cCurrentUserWithDomain
        End If
        ' return result
        Return cCurrentUser
    End Function

    ''' <summary>
    ''' Returns the security identifier of the account running the process in its S-1-5-... string
    ''' form, read from the same identity as GetCurrentUserWithoutDomain.
    ''' </summary>
    Public Shared Function GetSidCurrentUser() As String
        ' return sid of the current userID
        Return System.Security.Principal.WindowsIdentity.GetCurrent.User.ToString
    End Function


    ''' <summary>
    ''' Shows a Yes/No question with the second button as default, so pressing Enter answers No.
    ''' </summary>
    Public Shared Function AskUser(Question As String) As DialogResult
        Dim dResult As DialogResult = MessageBox.Show(Question, "SerienbriefPDF",
    MessageBoxButtons.YesNo,
    MessageBoxIcon.Question,
    MessageBoxDefaultButton.Button2)
        Return dResult
    End Function

    ''' <summary>
    ''' Throws on Nothing, because Regex.IsMatch does not accept a null input; IsEmailAddressOK
    ''' checks for that first.
    ''' </summary>
    Public Shared Function IsValidEMailAddress(emailAddress As String) As Boolean
        ' check, if provided string is an emailadress
        Dim cRet As Boolean

        ' Local part: one or more of the listed characters; domain: labels of 1 to 63 letters,
        ' digits or inner hyphens, joined by dots. No dot is required, so user@host matches, while
        ' user@-host fails because a label cannot start with a hyphen.
        cRet = Regex.IsMatch(emailAddress, "^[a-zA-Z0-9.!#$%&'*+/=?^_`{|}~-]+@[a-zA-Z0-9](?:[a-zA-Z0-9-]{0,61}[a-zA-Z0-9])?(?:\.[a-zA-Z0-9](?:[a-zA-Z0-9-]{0,61}[a-zA-Z0-9])?)*$")
        Return cRet
    End Function

    ''' <summary>
    ''' Returns False for Nothing or an empty string before the regex runs, otherwise the result of
    ''' IsValidEMailAddress.
    ''' </summary>
    Public Shared Function IsEmailAddressOK(EmailAddress As String) As Boolean
        ' method to check, if this current email address is a valid email address
        Dim cRet As Boolean
        ' check null or empty
        If Not String.IsNullOrEmpty(EmailAddress) Then
            If IsValidEMailAddress(EmailAddress) Then
                cRet = True
            End If
        End If

        Return cRet
    End Function

    Public Shared Function GetEmailAddressFromExpression(Expression As String) As String
        ' searches inside the expression for an email address
        ' as a starting point ist used the position of the @-Symbol
        ' the result is the string with the maximum length before and behind the @ as possible
        Dim cRet As String = Nothing
        ' first: take the result as the provided string in case nothing found
        cRet = Expression
        ' checks: not null, not empty or a minimal length of an email address
        If Not String.IsNullOrEmpty(Expression) AndAlso Expression.Length >= 6 Then
            ' get position of the @ symbol
            Dim cPosAt As Integer = Expression.IndexOf("@")
            ' get position of the last dot .
            Dim cPosLastDot As Integer = Expression.LastIndexOf(".")
            ' False, if @ symbol not behind first or 2 characters before the last dot or last dot not before two characters from the end
            If cPosAt >= 1 And cPosLastDot >= cPosAt + 2 And cPosLastDot <= Expression.Length - 3 Then
                ' search back from the @ sign for the first space or take the whole string
                Dim cLastSpaceFront As Integer = Expression.Substring(0, cPosAt + 1).LastIndexOf(" ")
                ' search front from the @ symbol for the first space or take the whole string
                Dim cFirstSpaceEnd As Integer = Expression.Substring(cPosAt + 1).IndexOf(" ")
                ' cFirstSpaceEnd is an offset counted from the character after the @, which is why
                ' cPosAt + 1 is added back to turn it into a position in Expression; with no space
                ' on either side the whole input stays as cRet.
                If cLastSpaceFront >= 0 Then
                    ' found a space from the back
                    ' now check for a found space on the front
                    If cFirstSpaceEnd >= 0 Then
                        ' found a space in the authority, here we calculated different as we started from the @ position
                        ' so the space position from the starting point of the @ is + the found value (the found value is an offset)
                        cRet = Expression.Substring(cLastSpaceFront + 1, cFirstSpaceEnd + cPosAt + 1 - cLastSpaceFront).Trim()
                    Else
                        ' not found a space in the authority => until the end of the string
                        cRet = Expression.Substring(cLastSpaceFront + 1).Trim
                    End If
                Else
                    ' no space before the @ symbol
                    ' now check for a found space on the front
                    If cFirstSpaceEnd >= 0 Then
                        ' found a space in the authority, here we calculated different as we started from the @ position
                        ' so the space position from the starting point of the @ is + the found value (the found value is an offset)
                        cRet = Expression.Substring(0, cPosAt + cFirstSpaceEnd + 1).Trim()
                    End If
                End If
            End If
        End If
        Return cRet
    End Function

    Public Shared Function GetLocationOfAssembly() As String
        ' returns the location of this dll
        Dim cPath As String
        cPath = System.Reflection.Assembly.GetExecutingAssembly.CodeBase
        cPath = cPath.Replace("file:///", vbNullString)
        Return cPath
    End Function
    ''' <summary>
    ''' Returns the four-part assembly version, major.minor.build.revision, of this add-in.
    ''' </summary>
    Public Shared Function GetVersionOfAssembly() As String
        ' returns the current version of this library
        Dim cVersion As String
        cVersion = Assembly.GetExecutingAssembly.GetName.Version.ToString
        Return cVersion
    End Function


    ''' <summary>
    ''' Takes the digits before the first dot of Word's version, so 15.1234.1 gives 15; without a
    ''' dot, or when that part is not a number, the result stays 0.
    ''' </summary>
    Public Shared Function GetWordVersion() As Integer
        Dim cWordVersion As Integer
        Dim cPos As Integer
        cPos = Globals.ThisAddIn.Application.Version.IndexOf(".")
        If cPos >= 0 Then
            ' found Version like 15.1234.1
            Integer.TryParse(Globals.ThisAddIn.Application.Version.Substring(0, cPos), cWordVersion)
        End If
        Return cWordVersion
    End Function


    ''' <summary>
    ''' Creates the folder together with any missing parent folders, then returns True. Failures do
    ''' not return False but are rethrown: an IOException with the resource message for the path,
    ''' anything else with only the original message.
    ''' </summary>
    Public Shared Function DirectoryExistsOrCreated(DirectoryPath As String) As Boolean
        ' if the as parameter provided Directory path exists, returns TRUE, otherwise the Directory will be created and returns True,
        ' if the Directory could not created, returns false

        Dim cRet As Boolean = True

        Try
            If Not Directory.Exists(DirectoryPath) Then
                Directory.CreateDirectory(DirectoryPath)
            End If
        Catch ex As System.IO.IOException
            cRet = False
            Throw New Exception(String.Format(_cErrorDirectory, DirectoryPath))
        Catch ex As Exception
            cRet = False
            Throw New Exception(ex.Message)
        End Try

        Return cRet
    End Function

    ''' <summary>
    ''' Example: Brief (A/B)? becomes Brief AB. Other characters that Windows rejects in file names,
    ''' such as * or control characters, are not removed here; HasFilenameInvalidCharacters can test
    ''' for them.
    ''' </summary>
    Public Shared Function CheckDirectoryOrFileName(DirectoryOrFileName As String) As String
        ' reduce Directory name or filename to allowed characters
        ' removed: quotation mark - brackets - backslash - slash - colon - question mark - lesser than - greater than - vertical bar
        Dim cSearchedChars() As String = {"""", "(", ")", "\", "/", ":", "?", "<", ">", "|"}
        Dim cPos As Integer
        Dim cRet As String

        cRet = DirectoryOrFileName
        For cPos = 0 To cSearchedChars.Length - 1 Step 1
            cRet = cRet.Replace(cSearchedChars(cPos), String.Empty)
        Next
        ' Carriage returns and vertical tabs become spaces rather than being dropped, so words
        ' that stood on separate lines stay apart.
        cRet = cRet.Replace(vbCr, " ").Replace(vbVerticalTab, " ")
        Return cRet
    End Function


    ''' <summary>
    ''' Reads from the per-user VB and VBA Program Settings area of the registry under the fixed
    ''' application and section names; a missing key yields the empty default rather than an error.
    ''' </summary>
    Public Shared Function GetVBSetting(KeyName As String) As String
        ' read as parameter provided value from registry or set default
        Dim cDefault As String = ""
        Dim cResult As String

        cResult = GetSetting("ZalraRen", "SerienbriefPDF", KeyName, cDefault)
        Return cResult
    End Function


    ''' <summary>
    ''' Writes to the same application and section as GetVBSetting, creating the key when needed, so
    ''' a value saved here is read back there under the same KeyName.
    ''' </summary>
    Public Shared Sub WriteVBSettings(KeyName As String, Setting As String)
        ' save provided value to registry
        SaveSetting("ZalraRen", "SerienbriefPDF", KeyName, Setting)
    End Sub

    ' System

    Public Shared Function GetPersonalFolder() As String
        ' returns the full path of the personal folder
        Dim cRet As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Return cRet
    End Function


    ''' <summary>
    ''' Runs a WMI query on Win32_Processor and takes ProcessorID from the property loop. A
    ''' processor whose ProcessorID is null makes ToString throw, which the empty Catch skips, so
    ''' the result is Nothing when no processor reports a value.
    ''' </summary>
    Public Shared Function GetFirstProcessorID() As String
        ' returns the processorID of the first processor
        Dim cProcessorID As String = Nothing
        Dim cManagementObjectSearcher As System.Management.ManagementObjectSearcher
        Dim cManagementObjectCollection As System.Management.ManagementObjectCollection
        Dim cProcessorCount As Integer = 0

        cManagementObjectSearcher =
          New System.Management.ManagementObjectSearcher("SELECT ProcessorID FROM Win32_Processor")
        cManagementObjectCollection = cManagementObjectSearcher.Get

        Dim cItem As System.Management.ManagementObject
        Dim cProperty As PropertyData
        For Each cItem In cManagementObjectCollection
            For Each cProperty In cItem.Properties
                Try
                    ' only the first object should used
                    If cProcessorCount = 0 Then
                        cProcessorID = cProperty.Value.ToString()
                    End If
                Catch ex As Exception

                End Try
            Next
        Next
        ' Both the collection and the searcher are disposed to release the WMI objects held by the
        ' query.
        cManagementObjectCollection.Dispose()
        cManagementObjectSearcher.Dispose()

        Return cProcessorID
    End Function

    ''' <summary>
    ''' Same WMI pattern, limited to adapters that WMI flags as physical. Colons in the MAC become
    ''' hyphens, e.g. AA:BB:CC:DD:EE:FF gives AA-BB-CC-DD-EE-FF. Adapters without a MAC are skipped
    ''' through the swallowed exception, and the result is Nothing when none has one.
    ''' </summary>
    Public Shared Function GetFirstMacAddress() As String
        ' returns the macaddress of the first network adapter (physically connected to the pc, NO vpn)
        Dim cMacAddress As String = Nothing
        Dim cManagementObjectSearcher As System.Management.ManagementObjectSearcher
        Dim cManagementObjectCollection As System.Management.ManagementObjectCollection
        Dim cAdapterCount As Integer = 0
        Dim cRemoveCharacter As String = ":"
        Dim cReplaceCharacter As String = "-"

        cManagementObjectSearcher =
          New System.Management.ManagementObjectSearcher("SELECT MACAddress FROM Win32_Networkadapter WHERE PhysicalAdapter=True")
        cManagementObjectCollection = cManagementObjectSearcher.Get

        Dim cItem As System.Management.ManagementObject
        Dim cProperty As PropertyData
        For Each cItem In cManagementObjectCollection
            For Each cProperty In cItem.Properties
                Try
                    If cAdapterCount = 0 Then
                        cMacAddress = cProperty.Value.ToString().Replace(cRemoveCharacter, cReplaceCharacter)
                    End If
                Catch ex As Exception

                End Try
            Next
        Next
        cManagementObjectCollection.Dispose()
        cManagementObjectSearcher.Dispose()

        Return cMacAddress
    End Function

    ''' <summary>
    ''' Collects every reported MAC with the colons removed, e.g. AABBCCDDEEFF, in query order.
    ''' Adapters whose MAC is null are left out, and an empty list comes back when none reports one.
    ''' The format has no separators, unlike GetFirstMacAddress, so values from the two methods do
    ''' not compare equal.
    ''' </summary>
    Public Shared Function GetPhysicalMacAddresses() As List(Of String)
        ' returns list of macaddresses of all network adapters physically connected to the pc
        Dim cManagementObjectSearcher As System.Management.ManagementObjectSearcher
        Dim cManagementObjectCollection As System.Management.ManagementObjectCollection
        Dim cAdapterList As New List(Of System.String)

        cManagementObjectSearcher =
          New System.Management.ManagementObjectSearcher("SELECT MACAddress FROM Win32_Networkadapter WHERE PhysicalAdapter=True")
        cManagementObjectCollection = cManagementObjectSearcher.Get

        Dim cItem As System.Management.ManagementObject
        Dim cProperty As PropertyData
        For Each cItem In cManagementObjectCollection
            For Each cProperty In cItem.Properties
                Try
                    cAdapterList.Add(cProperty.Value.ToString().Replace(":", String.Empty))
                Catch ex As Exception

                End Try
            Next
        Next
        cManagementObjectCollection.Dispose()
        cManagementObjectSearcher.Dispose()

        Return cAdapterList
    End Function
    Public Shared Function GetDirectoryOfAssembly() As String
        ' returns the directory of this dll
        Dim cPath As String
        Dim cCodeBase As String

        cCodeBase = Assembly.GetExecutingAssembly.GetName.CodeBase

        If cCodeBase.StartsWith("file:///") Then
            ' Datei liegt in einem Laufwerkbuchstabe der Form C:/ oder D:/..., daher 
            ' alles was vor dem liegt entfernen und die "/" durch "\" ersetzen
            cPath = IO.Path.GetDirectoryName(cCodeBase.Replace("file:///", String.Empty))
        ElseIf cCodeBase.StartsWith("file://") Then
            ' natürlich auch den Fall abdecken der im Netzwerk liegen kann 
            cPath = IO.Path.GetDirectoryName(cCodeBase.Replace("file://", "//"))
        Else
            cPath = cCodeBase
        End If
        Return cPath
    End Function

    ''' <summary>
    ''' Machine-wide application data folder shared by all users, unlike the per-user folder
    ''' returned by GetFolderApplicationData.
    ''' </summary>
    Public Shared Function GetFolderCommonApplicationData() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    End Function
    Public Shared Function GetFolderApplicationData() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
    End Function


    ''' <summary>
    ''' Returns Nothing on success and the exception message on failure, so callers test for Nothing
    ''' instead of catching. File.Move does not overwrite an existing destination, which therefore
    ''' comes back as a message.
    ''' </summary>
    Public Shared Function MoveFile(SourceFilename As String, DestinationFilename As String) As String
        ' Move a file from source to destination, may also rename at once
        ' Result = Error Message or nothing on success
        Dim cRet As String = Nothing
        Try
            System.IO.File.Move(SourceFilename, DestinationFilename)
        Catch ex As Exception
            cRet = ex.Message
        End Try
        Return cRet
    End Function

    ''' <summary>
    ''' Same folder as GetPersonalFolder: SpecialFolder.Personal is the Documents folder.
    ''' </summary>
    Public Shared Function GetFolderMyDocuments() As String
        Return Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    End Function

    ''' <summary>
    ''' Only the call to GetEmailAddress is inside the Try, so Nothing means no address could be
    ''' read; an exception while creating clsOutlook still reaches the caller.
    ''' </summary>
    Public Shared Function GetEmailAddress() As String
        ' try to get the email address of the current user from outlook
        Dim cEmailAddress As String = Nothing
        Dim clsOL As clsOutlook = New clsOutlook
        Try
            cEmailAddress = clsOL.GetEmailAddress
        Catch ex As Exception
        End Try
        Return cEmailAddress
    End Function

    ''' <summary>
    ''' Height of the primary screen: the full bounds here, and in GetWorkingAreaHeight the working
    ''' area, which excludes the taskbar and docked bars.
    ''' </summary>
    Public Shared Function GetScreenResolutionHeight() As Integer
        Return My.Computer.Screen.Bounds.Height
    End Function

    Public Shared Function GetWorkingAreaHeight() As Integer
        Return My.Computer.Screen.WorkingArea.Height
    End Function

    Public Shared Function GetBitsPerPixel() As Integer
        Return Screen.PrimaryScreen.BitsPerPixel
    End Function

    ''' <summary>
    ''' Process.Start with a URL or file path lets Windows open it with its default handler;
    ''' failures surface as exceptions to the caller.
    ''' </summary>
    Public Shared Sub FollowHyperlink(Hyperlink As String)
        Process.Start(Hyperlink)
    End Sub

    ''' <summary>
    ''' Queries every Win32_OperatingSystem instance and joins the requested property values with |;
    ''' with a single instance the result is just that value. An unknown PropertyName throws a
    ''' ManagementException and a null value throws on ToString. An empty result makes the final
    ''' Substring throw because its length would be -1.
    ''' </summary>
    Public Shared Function GetInfoOperatingSystem(PropertyName As String) As String
        ' get operating system info from board
        ' examples: 
        '   CSName - Caption - BuildNumber - Version - ServicePackMajorVersion - OSArchitecture
        Dim cResult As String = ""
        Dim cMobjCollection As System.Management.ManagementObjectCollection
        Dim cMobjSearcher As System.Management.ManagementObjectSearcher
        Dim cMobject As System.Management.ManagementObject

        cMobjSearcher = New System.Management.ManagementObjectSearcher("SELECT * FROM win32_OperatingSystem")
        cMobjCollection = cMobjSearcher.Get
        For Each cMobject In cMobjCollection
            cResult = cResult & cMobject(PropertyName).ToString() & "|"
        Next
        cMobjCollection.Dispose()
        cMobjSearcher.Dispose()
        cResult = cResult.Substring(0, cResult.Length - 1)
        Return cResult
    End Function


    ''' <summary>
    ''' Returns the part after the last folder separator, e.g. C:\Briefe\Brief.pdf gives Brief.pdf.
    ''' The file need not exist, but an empty or invalid path makes FileInfo throw.
    ''' </summary>
    Public Shared Function GetFileNameWithoutDirectory(Filename As String) As String
        ' return filename without directory
        Dim cFilenameRet As String

        cFilenameRet = New System.IO.FileInfo(Filename).Name

        Return cFilenameRet
    End Function

    ''' <summary>
    ''' Overwrites an existing destination and returns True on success; any failure is rethrown as a
    ''' plain Exception carrying only the original message.
    ''' </summary>
    Public Shared Function CopyFile(SourceFile As String, DestinationFile As String) As Boolean
        ' copy file to destination file
        ' overwrites the file, if that file exists
        Dim cResult As Boolean = True
        Try
            System.IO.File.Copy(SourceFile, DestinationFile, True)
        Catch ex As IOException
            cResult = False
            Throw New Exception(ex.Message)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
        Return cResult
    End Function

    ''' <summary>
    ''' Weights the day by 13, the month by 11, the first two year digits by 7 and the last two by
    ''' 5. Example: day 10, month 2, year 1999 gives 130 + 22 + 133 + 495 = 780. The year string
    ''' needs at least four digits, else Substring throws. The largest possible result is 403 + 132
    ''' + 693 + 495 = 1723.
    ''' </summary>
    Public Shared Function GetCheckNumberFromDate(BaseDate As Date) As Integer
        ' creates a generart id for checks/completion of operations
        ' check number will build from base date (values as constants)
        Dim mVal1 As Integer = 13
        Dim mVal2 As Integer = 11
        Dim mVal3 As Integer = 7
        Dim mVal4 As Integer = 5
        Dim mRet As Integer
        ' get check number from date
        mRet = BaseDate.Day * mVal1 + BaseDate.Month * mVal2 + Integer.Parse(BaseDate.Year.ToString.Substring(0, 2)) * mVal3 + Integer.Parse(BaseDate.Year.ToString.Substring(2, 2)) * mVal4
        Return mRet
    End Function

    Public Shared Function GetNextCheckString(DateToCheck As DateTime) As String
        ' create string for generic identificator for expiration date (same as from GetCheckNumberFromDate)
        Dim mRet As String
        ' The format yyy pads the year to at least three digits, so four-digit years appear in
        ' full. Day 10, month 2, year 1999 yields 780 followed by 19990210, i.e. 78019990210.
        mRet = GetCheckNumberFromDate(DateToCheck).ToString & DateToCheck.ToString("yyyMMdd")
        Return mRet
    End Function

    ''' <summary>
    ''' The string comes from clsCheckDate, whose code decides its format; only the date is passed
    ''' in through CheckDate.
    ''' </summary>
    Public Shared Function GetNextCheckStringEncrypted(DateToCheck As DateTime) As String
        ' get next checkstring as GetNextCheckString
        Dim mClsNext As clsCheckDate
        Dim cResult As String
        mClsNext = New clsCheckDate
        mClsNext.CheckDate = DateToCheck
        cResult = mClsNext.GenerateNextCheckDate
        Return cResult
    End Function

    ''' <summary>
    ''' Comparison ignores case under invariant rules, so Brief.PDF stays as it is while Brief with
    ''' .pdf becomes Brief.pdf. No dot is inserted: pdf would give Briefpdf. Returns Nothing when
    ''' either argument is Nothing or empty.
    ''' </summary>
    Public Shared Function CheckExtension(Filename As String, Extension As String) As String
        ' returns the string from filename followed by the as parameter provided extension, if necessary
        Dim cRet As String = Nothing
        If Not String.IsNullOrEmpty(Filename) AndAlso Not String.IsNullOrEmpty(Extension) Then
            If Not Filename.EndsWith(Extension, True, System.Globalization.CultureInfo.InvariantCulture) Then
                cRet = Filename & Extension
            Else
                ' already this extension
                cRet = Filename
            End If
        End If
        Return cRet
    End Function


    ''' <summary>
    ''' An empty CurrentText yields TextToAppend alone, with no leading line break, while a and b
    ''' give a, NewLine, b. When both are empty the result is an empty string, because &amp; treats
    ''' Nothing as empty.
    ''' </summary>
    Public Shared Function AppendText(CurrentText As String, TextToAppend As String) As String
        ' appends text in a new line
        Dim cRet As String = Nothing
        If Not String.IsNullOrEmpty(CurrentText) Then
            cRet = CurrentText & Environment.NewLine
        End If

        cRet = cRet & TextToAppend
        Return cRet
    End Function


    ''' <summary>
    ''' Removes the SD_ prefix and maps lowercase t, m and j to the .NET format letters d, M and y,
    ''' so SD_tt.mm.jjjj formats today as dd.MM.yyyy. Every lowercase t, m or j in the rest is
    ''' mapped. Other letters pass to DateTime.ToString unchanged, and the output follows the
    ''' current culture.
    ''' </summary>
    Public Shared Function GetSystemDateStringForPlaceholder(Placeholder As String) As String
        ' returns the current date in the representation as of the provided placeholder

        Dim cPlaceholder As String = Placeholder.Replace(_cSystemDatePrefix, String.Empty).Replace("t", "d").Replace("m", "M").Replace("j", "y")
        Dim cRet As String = Today.ToString(cPlaceholder)

        Return cRet
    End Function
    ''' <summary>
    ''' Tests against the characters Windows forbids in a file name, including \ / and :, so a full
    ''' path also counts as invalid; Nothing or empty returns False.
    ''' </summary>
    Public Shared Function HasFilenameInvalidCharacters(Filename As String) As Boolean
        Dim cRet As Boolean
        Dim cInvalidCharacters As Char() = System.IO.Path.GetInvalidFileNameChars()
        Dim cPos As Integer

        If Not String.IsNullOrEmpty(Filename) Then
            cPos = Filename.IndexOfAny(cInvalidCharacters)
            If cPos >= 0 Then
                cRet = True
            End If
        End If

        Return cRet
    End Function

    ''' <summary>
    ''' Async Sub: the caller cannot await it, so the license fields are filled some time after the
    ''' call returns. Any failure during the check sets the state to Demo, with the resource prefix
    ''' and the exception message as error text.
    ''' </summary>
    Public Shared Async Sub CheckLicenseAsync()
        ' call license check and set User info
        Dim cClsCheckLicense As clsCheckLicense
        Dim cErrorMessagePrefix As String = My.Resources.clsFunctionsStrings.cError
        Dim cClsCheckLicenseInstance As New clsCheckLicense

        Try
            cClsCheckLicense = cClsCheckLicenseInstance
            Await cClsCheckLicense.CheckLicense
            pLicenseState = cClsCheckLicense.LicenseState
            pLicenseeName = cClsCheckLicense.Licensee
            pLicenseeCity = cClsCheckLicense.City
            pLicenseVersion = cClsCheckLicense.LicenseVersion
            pLicenseErrorMessage = cClsCheckLicense.LicenseError
            pCheckedItem = cClsCheckLicense.CheckedItem
            cClsCheckLicense = Nothing
        Catch ex As Exception
            pLicenseErrorMessage = cErrorMessagePrefix & Environment.NewLine & ex.Message
            pLicenseState = modDefinitions.enLicenseState.Demo
        End Try
        ' Both flags are read from the instance after the Try, so they are set whether the check
        ' succeeded or failed.
        pIsLicenseBaseEmail = cClsCheckLicenseInstance.IsLicenseBaseEmail
        pIsLicenseBaseSid = cClsCheckLicenseInstance.IsLicenseBaseSid
    End Sub


    ''' <summary>
    ''' Returns a Task, so unlike CheckLicenseAsync the caller can await completion. The lookup goes
    ''' by e-mail address through GetCustomer, and on success the same fields are copied.
    ''' pIsLicenseBaseSid is left untouched, and pIsLicenseBaseEmail is set only when no exception
    ''' occurs. On failure the state becomes Demo with the second resource prefix.
    ''' </summary>
    Public Shared Async Function CheckLicenseDatabaseAcccessAsync(EmailAddress As String) As Task
        ' call license check and set User info from database
        Dim cClsCheckLicense As clsCheckLicense
        Dim cErrorMessagePrefix As String = My.Resources.clsFunctionsStrings.cError2
        Dim cAwaiterLicense As Task(Of clsLicense)
        Dim cClsLicense As clsLicense
        Dim cClsCheckLicenseInstance As New clsCheckLicense

        Try
            cClsCheckLicense = cClsCheckLicenseInstance
            cAwaiterLicense = cClsCheckLicense.GetCustomer(EmailAddress)
            cClsLicense = Await cAwaiterLicense
            pLicenseState = cClsCheckLicense.LicenseState
            pLicenseeName = cClsCheckLicense.Licensee
            pLicenseeCity = cClsCheckLicense.City
            pLicenseVersion = cClsCheckLicense.LicenseVersion
            pLicenseErrorMessage = cClsCheckLicense.LicenseError
            pCheckedItem = cClsCheckLicense.CheckedItem
            pIsLicenseBaseEmail = cClsCheckLicense.IsLicenseBaseEmail
            cClsCheckLicense = Nothing
        Catch ex As Exception
            pLicenseErrorMessage = cErrorMessagePrefix & Environment.NewLine & ex.Message
            pLicenseState = modDefinitions.enLicenseState.Demo
        End Try
    End Function

End Class
