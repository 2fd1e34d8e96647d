Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal
Imports System.Management
Imports Microsoft.Win32
Imports System.Environment
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Threading.Tasks
Imports System.IO

''' <summary>
''' Dialog state is filled in a fixed order on Load, and the radio handlers then rebuild
''' tboDefaultEMailAddress and tboBetreff from the cached fields. The subject text in tboBetreff is
''' what CreateEmail sends, so every path that changes the choice must also refresh it.
''' </summary>
Public Class frmEmailAnforderung

    ''' <summary>
    ''' These subject templates come from resources and are read once, when the form is constructed.
    ''' _SubjectLicense is used for exactly one hardware code and _SubjectLicenses for any other
    ''' count; both hold _cPlaceholder where the code list goes.
    ''' </summary>
    Private _SubjectLicense As String = My.Resources.frmEmailAnforderungStrings.SubjectLicense
    Private _SubjectLicenses As String = My.Resources.frmEmailAnforderungStrings.SubjectLicenses
    ''' <summary>
    ''' The prefix templates are filled with String.Format: index 0 is the application version, 1 is
    ''' _cApplication and 2 is the email address or SID. The resource text decides where each one
    ''' appears.
    ''' </summary>
    Private _SubjectLicensePrefixHardwareCode As String = My.Resources.frmEmailAnforderungStrings.SubjectLicensePrefixHardwareCode
    Private _SubjectLicensePrefixEmail As String = My.Resources.frmEmailAnforderungStrings.SubjectLicensePrefixEmail
    Private _SubjectLicensePrefixSid As String = My.Resources.frmEmailAnforderungStrings.SubjectLicensePrefixSid
    Private _Subject As String
    ''' <summary>
    ''' This is set only when Outlook is loaded. A later check with Outlook closed keeps the address
    ''' found earlier.
    ''' </summary>
    Private _EmailAddressOutlook As String
    Private _MacAddresses As List(Of String)
    Private _IsServerOperatingSystem As Boolean
    ''' <summary>
    ''' This list is created lazily by GetIdentitiesFromRegistry or GetAdInformation, so it stays
    ''' Nothing until one of them finds something. Readers such as GetDistinctEmailadresses need it
    ''' to be filled first.
    ''' </summary>
    Private _EmailIdentities As List(Of clsIdentity)
    ''' <summary>
    ''' This records the result of the latest CheckEMailAddressAsync call. CreateEmail uses it to
    ''' choose between Outlook and the default mail client.
    ''' </summary>
    Private _IsOutlookLoaded As Boolean
    Private _EmailAddressOfficeAccount As String
    ''' <summary>
    ''' SetControlValues uses this flag to enable or disable the Office account radio button.
    ''' </summary>
    Private _ExistsCurrentUserIdAsOfficeIdentity As Boolean
    Private _Sid As String
    Private Const _cApplication As String = "SerienbriefPDF"
    ''' <summary>
    ''' This placeholder is replaced with the joined hardware codes in _SubjectLicense and
    ''' _SubjectLicenses.
    ''' </summary>
    Private Const _cPlaceholder As String = "%"
    Private Const _cEmailAddressSelvevik As String = "info@vendor.example"
    ''' <summary>
    ''' Despite the name, this is the separator ", " placed between hardware codes.
    ''' </summary>
    Private Const _cColon As String = ", "
    ''' <summary>
    ''' This is matched, case-sensitively, against the operating system caption to detect a server
    ''' edition.
    ''' </summary>
    Private Const _cServer As String = "Server"
    ''' <summary>
    ''' This is the property name passed to clsFunctions.GetInfoOperatingSystem.
    ''' </summary>
    Private Const _cCaption As String = "Caption"
    Private Const _cSubKeyRootOffice14 As String = "Software\Microsoft\Office\14.0\Common\Identity\Identities"
    Private Const _cSubKeyRootOffice15 As String = "Software\Microsoft\Office\15.0\Common\Identity\Identities"
    Private Const _cSubKeyRootOffice16 As String = "Software\Microsoft\Office\16.0\Common\Identity\Identities"
    Private Const _cSubKeyNameOffice14 As String = "Office14"
    Private Const _cSubKeyNameOffice15 As String = "Office15"
    Private Const _cSubKeyNameOffice16 As String = "Office16"
    Private Const _cSubKeyNameAutoProvisioningOffice15 As String = "Software\Microsoft\Office\15.0\Common\AutoProvisioning"
    Private Const _cSubKeyNameAutoProvisioningOffice16 As String = "Software\Microsoft\Office\16.0\Common\AutoProvisioning"
    ''' <summary>
    ''' This is the name of the registry value under the AutoProvisioning key that holds the
    ''' signed-in Office user ID.
    ''' </summary>
    Private Const _cSubKeyNameUserId As String = "UserId"

    Private _cMessageAskForEmailAddress As String = My.Resources.frmEmailAnforderungStrings.cMessageAskForEmailAddress
    Private _cMessageNoEmailAddress As String = My.Resources.frmEmailAnforderungStrings.cMessageNoEmailAddress
    Private _cMessageEmailAddressOK As String = My.Resources.frmEmailAnforderungStrings.cMessageEmailAddressOK
    Private _cMessageNoDatabaseAccess As String = My.Resources.frmEmailAnforderungStrings.cMessageNoDatabaseAccess
    Private cMessageTerminalserver As String = My.Resources.frmEmailAnforderungStrings.cMessageTerminalserver
    ''' <summary>
    ''' The order of these calls matters. _IsServerOperatingSystem must be set before
    ''' CheckEMailAddressAsync reads it. CheckEmailAddressOfficeAccount must run before
    ''' SetControlValues uses its flag. CheckEMailAddressAsync is not awaited: it runs until its
    ''' first Await, and its remaining UI updates happen after Load has finished.
    ''' </summary>
    Private Sub frmEmailAnforderung_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        _IsServerOperatingSystem = GetIsServerOperatingSystem()
        GetPhysicalMacAdresses()
        CheckEMailAddressAsync(False)
        CheckEmailAddressOfficeAccount()
        GetSid()
        SetControlValues()
    End Sub
    ''' <summary>
    ''' The form closes only when validation passes. A failure inside CreateEmail shows a message,
    ''' but the form still closes afterwards.
    ''' </summary>
    Private Sub btnCreateEmail_Click(sender As Object, e As EventArgs) Handles btnCreateEmail.Click

        If CheckEingaben() Then
            CreateEmail()
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' This runs the Outlook check again and shows a message if Outlook is not loaded.
    ''' </summary>
    Private Sub btnGetEmailAddress_Click(sender As Object, e As EventArgs) Handles btnGetEmailAddress.Click

        CheckEMailAddressAsync(True)
    End Sub
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.Close()
    End Sub
    ''' <summary>
    ''' CheckedChanged fires both when the button is checked and when it is cleared, so the handler
    ''' acts only on the checked state. Unlike the other handlers, it leaves tboHinweise untouched,
    ''' so the database hint from CheckEMailAddressAsync stays visible.
    ''' </summary>
    Private Sub rdbEmailAddress_CheckedChanged(sender As Object, e As EventArgs) Handles rdbEmailAddressOutlook.CheckedChanged

        If Me.rdbEmailAddressOutlook.Checked Then

            Me.lblEmailAddress.Text = rdbEmailAddressOutlook.Text
            Me.tboDefaultEMailAddress.Text = _EmailAddressOutlook

            If Not String.IsNullOrEmpty(_EmailAddressOutlook) Then
                tboBetreff.Text = GetSubjectEmailAddress()
            Else
                tboBetreff.Text = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' If no hardware codes were found, the address box and subject keep whatever the previous
    ''' choice put there.
    ''' </summary>
    Private Sub rdbHardwarecode_CheckedChanged(sender As Object, e As EventArgs) Handles rdbHardwarecode.CheckedChanged

        If Me.rdbHardwarecode.Checked Then

            tboHinweise.Text = Nothing
            Me.lblEmailAddress.Text = rdbHardwarecode.Text

            If _MacAddresses IsNot Nothing Then

                Me.tboDefaultEMailAddress.Text = String.Join(_cColon, _MacAddresses)
                tboBetreff.Text = GetSubjectHardwareCode()
            End If
        End If
    End Sub
    Private Sub rdbEmailAddressOfficeAccount_CheckedChanged(sender As Object, e As EventArgs) Handles rdbEmailAddressOfficeAccount.CheckedChanged

        If Me.rdbEmailAddressOfficeAccount.Checked Then

            tboHinweise.Text = Nothing
            Me.lblEmailAddress.Text = rdbEmailAddressOfficeAccount.Text
            Me.tboDefaultEMailAddress.Text = _EmailAddressOfficeAccount

            If Not String.IsNullOrEmpty(_EmailAddressOfficeAccount) Then
                tboBetreff.Text = GetSubjectEmailAddress()
            Else
                tboBetreff.Text = Nothing
            End If
        End If
    End Sub
    ''' <summary>
    ''' If no SID is available, the address box and subject are left unchanged.
    ''' </summary>
    Private Sub rdbSid_CheckedChanged(sender As Object, e As EventArgs) Handles rdbSid.CheckedChanged

        If Me.rdbSid.Checked Then

            tboHinweise.Text = Nothing
            Me.lblEmailAddress.Text = rdbSid.Text

            If Not String.IsNullOrEmpty(_Sid) Then

                tboDefaultEMailAddress.Text = _Sid
                tboBetreff.Text = GetSubjectSid()
            End If
        End If
    End Sub
    Private Sub SetControlValues()

        Me.tboEMailAddressSelvevik.Text = _cEmailAddressSelvevik
        Me.rdbEmailAddressOfficeAccount.Enabled = _ExistsCurrentUserIdAsOfficeIdentity
    End Sub
    ''' <summary>
    ''' Only the Outlook choice is checked; it fails when no Outlook address is known. For the other
    ''' three choices the method returns True even if tboBetreff is empty.
    ''' </summary>
    Private Function CheckEingaben() As Boolean

        Dim Success As Boolean = True
        Dim Message As String = Nothing

        If Me.rdbEmailAddressOutlook.Checked Then

            If Not String.IsNullOrEmpty(_EmailAddressOutlook) Then
                Success = True
            Else
                Message = My.Resources.frmEmailAnforderungStrings.cMessageNoRegisteredEmail
            End If
        Else
            Success = True

        End If

        If Not String.IsNullOrEmpty(Message) Then
            Success = False
            MessageBox.Show(Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        Return Success
    End Function
    ''' <summary>
    ''' The subject is taken from tboBetreff rather than rebuilt, so it is whatever the last radio
    ''' handler or check wrote there.
    ''' </summary>
    Private Sub CreateEmail()

        Dim EMailSubject As String = tboBetreff.Text

        If _IsOutlookLoaded Then
            CreateEmailInOutlook(EMailSubject)
        Else
            CreateEmailInMailClient(EMailSubject)
        End If
    End Sub
    ''' <summary>
    ''' Any failure while preparing the mail is shown to the user and not rethrown.
    ''' </summary>
    Private Sub CreateEmailInOutlook(subject As String)

        Dim objOutlook As New clsOutlook

        Try

            objOutlook.Email = _cEmailAddressSelvevik
            objOutlook.Subject = subject
            objOutlook.CreateNewMail(True)

        Catch ex As Exception
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub CreateEmailInMailClient(subject As String)
        Dim objEmailClient As New clsEmailClient()

        Try

            objEmailClient.EmailAddress = _cEmailAddressSelvevik
            objEmailClient.Subject = subject
            objEmailClient.CreateEmail()

        Catch ex As Exception
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The caption is searched case-sensitively for "Server". For example, "Microsoft Windows
    ''' Server Standard" gives True. When the text is not found, nothing is returned explicitly, so
    ''' the function yields the Boolean default False.
    ''' </summary>
    Private Function GetIsServerOperatingSystem() As Boolean

        Dim OperationSystem As String = clsFunctions.GetInfoOperatingSystem(_cCaption)
        Dim Index As Integer = OperationSystem.IndexOf(_cServer)

        If Index >= 0 Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' The Word version picks the registry root, and GetIdentitiesFromRegistry then appends the
    ''' identities found there to _EmailIdentities.
    ''' </summary>
    Private Function GetEmailIdentities() As Boolean

        Dim WordVersion As String = clsFunctions.GetVersionOfWord()
        Dim SubKeyRootOffice As String = GetSubKeyRootOffice(WordVersion)
        Dim SubKeyNameOffice As String = GetSubKeyNameOffice(WordVersion)
        GetIdentitiesFromRegistry(SubKeyRootOffice, SubKeyNameOffice)
    End Function

    ''' <summary>
    ''' Only "15.0" selects the Office 15 key. Every other value, including "16.0", an empty string
    ''' or Nothing, selects the Office 16 key. The two sibling functions below follow the same
    ''' mapping.
    ''' </summary>
    Private Function GetSubKeyRootOffice(WordVersion As String) As String
        Dim SubKey As String = Nothing

        Select Case WordVersion

            Case "15.0"
                SubKey = _cSubKeyRootOffice15

            Case "16.0"
                SubKey = _cSubKeyRootOffice16

            Case Else
                SubKey = _cSubKeyRootOffice16
        End Select

        Return SubKey
    End Function
    Private Function GetSubKeyNameOffice(WordVersion As String) As String
        Dim SubKey As String = Nothing

        Select Case WordVersion

            Case "15.0"
                SubKey = _cSubKeyNameOffice15

            Case "16.0"
                SubKey = _cSubKeyNameOffice16

            Case Else
                SubKey = _cSubKeyNameOffice16
        End Select

        Return SubKey
    End Function
    Private Function GetSubKeyNameAutoProvisioning(WordVersion As String) As String
        Dim SubKey As String = Nothing

        Select Case WordVersion

            Case "15.0"
                SubKey = _cSubKeyNameAutoProvisioningOffice15

            Case "16.0"
                SubKey = _cSubKeyNameAutoProvisioningOffice16

            Case Else
                SubKey = _cSubKeyNameAutoProvisioningOffice16
        End Select

        Return SubKey

    End Function

    ''' <summary>
    ''' This takes the addresses from _EmailIdentities and removes exact duplicates with the default
    ''' string comparison, which is case-sensitive. It needs _EmailIdentities to be filled, because
    ''' Select on Nothing throws.
    ''' </summary>
    Private Function GetDistinctEmailadresses() As List(Of String)

        Return _EmailIdentities.Select(Function(s) s.EmailAddress).Distinct.ToList()
    End Function

    ''' <summary>
    ''' UserPrincipal.Current queries the directory and throws when the machine or user is not in a
    ''' domain. Any failure is caught silently, leaving _EmailIdentities as it was.
    ''' </summary>
    Private Sub GetAdInformation()

        Try
            Dim MyUser As UserPrincipal = UserPrincipal.Current
            Dim MyContext As PrincipalContext = MyUser.Context

            If Not String.IsNullOrEmpty(MyUser.EmailAddress) Then

                If _EmailIdentities Is Nothing Then _EmailIdentities = New List(Of clsIdentity)

                ' SubKey stays Nothing, so this entry can never match the AutoProvisioning user ID
                ' in CheckCurrentUserIdAsOfficeIdentity.
                _EmailIdentities.Add(New clsIdentity With {
                                     .EmailAddress = MyUser.EmailAddress,
                                     .IdentityType = "ADUser",
                                     .IsSignInName = False,
                                     .SubKey = Nothing})

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each subkey under the root is one identity. Its type is taken from the subkey name, and its
    ''' address comes from the EmailAddress value if present, otherwise from SigninName. The
    ''' SubKeyName parameter is not read.
    ''' </summary>
    Private Sub GetIdentitiesFromRegistry(SubkeyRoot As String, SubKeyName As String)

        Dim objRegistry As New clsRegistry
        Dim objIdentity As clsIdentity
        Dim SubKey As String = SubkeyRoot
        Dim IdentityName As String = Nothing
        Dim SubKeyIdentity As String = Nothing
        Dim IdentityKeys() As String
        Dim IdentityValues() As String
        Dim Value As String = Nothing

        objRegistry.SubKey = SubKey

        IdentityKeys = objRegistry.GetRegistryKeys()

        If IdentityKeys IsNot Nothing AndAlso IdentityKeys.Length > 0 Then

            If _EmailIdentities Is Nothing Then _EmailIdentities = New List(Of clsIdentity)

            For Each IdentityKey As String In IdentityKeys

                objIdentity = New clsIdentity
                objIdentity.IdentityType = GetIdentityType(IdentityKey)
                ' Path.Combine joins the parts with a backslash, which is also the registry path
                ' separator.
                SubKeyIdentity = IO.Path.Combine(SubKey, IdentityKey)

                IdentityValues = objRegistry.GetRegistryValues(SubKeyIdentity)

                If IdentityValues.Length > 0 Then

                    ' Value names are matched case-sensitively. If EmailAddress is present,
                    ' SigninName is ignored. If neither is present, the identity is still added
                    ' with no address.
                    If IdentityValues.Contains("EmailAddress") Then
                        Value = objRegistry.GetRegistryValue(SubKeyIdentity, "EmailAddress")
                        objIdentity.EmailAddress = Value

                    ElseIf IdentityValues.Contains("SigninName") Then
                        Value = objRegistry.GetRegistryValue(SubKeyIdentity, "SigninName")
                        objIdentity.EmailAddress = Value
                        objIdentity.IsSignInName = True
                    End If
                End If

                ' The raw subkey name is stored here so that CheckCurrentUserIdAsOfficeIdentity
                ' can match it against the AutoProvisioning UserId.
                objIdentity.SubKey = IdentityKey

                ' Identities whose suffix is "AD", in any case, are skipped. For example, "abc_AD"
                ' is dropped and "abc_ADAL" is kept. A name without a suffix gives Nothing, which
                ' never equals "AD", so it is kept.
                If String.Compare(objIdentity.IdentityType, "AD", True) <> 0 Then
                    _EmailIdentities.Add(objIdentity)
                End If
            Next

        End If

        objRegistry = Nothing
    End Sub

    ''' <summary>
    ''' This returns the text after the last underscore; for example, "X_Y_Z" gives "Z". It returns
    ''' Nothing when there is no underscore or the only one is at position 0, and an empty string
    ''' when the name ends in an underscore.
    ''' </summary>
    Private Function GetIdentityType(Identity As String) As String
        Dim IdentityType As String = Nothing
        Dim Index As Integer = Identity.LastIndexOf("_")

        If Index > 0 Then
            IdentityType = Identity.Substring(Index + 1)
        End If

        Return IdentityType
    End Function

    ''' <summary>
    ''' This reads the named value from the given AutoProvisioning key.
    ''' </summary>
    Private Function GetUserIdAutoProvisioning(SubKeyNameAutoProvisioning As String, SubKeyNameUserId As String) As String
        Dim objRegistry As New clsRegistry
        objRegistry.SubKey = SubKeyNameAutoProvisioning
        Return objRegistry.GetRegistryValue(SubKeyNameAutoProvisioning, SubKeyNameUserId)
    End Function

    ''' <summary>
    ''' This needs _EmailIdentities to be filled from the registry first; otherwise nothing is
    ''' changed. The first identity whose subkey name equals the UserId sets the Office account
    ''' address and enables that choice.
    ''' </summary>
    Private Sub CheckCurrentUserIdAsOfficeIdentity()
        Dim SubKeyAutoProvisioning As String
        Dim UserIdAutoProvisioning As String
        Dim IdentityAutoProvisioning As clsIdentity
        Dim WordVersion As String

        If _EmailIdentities IsNot Nothing Then

            WordVersion = clsFunctions.GetVersionOfWord()

            SubKeyAutoProvisioning = GetSubKeyNameAutoProvisioning(WordVersion)

            UserIdAutoProvisioning = GetUserIdAutoProvisioning(SubKeyAutoProvisioning, _cSubKeyNameUserId)

            If Not String.IsNullOrEmpty(UserIdAutoProvisioning) Then

                IdentityAutoProvisioning = _EmailIdentities.Where(Function(id) id.SubKey = UserIdAutoProvisioning).FirstOrDefault()

                If IdentityAutoProvisioning IsNot Nothing Then
                    _ExistsCurrentUserIdAsOfficeIdentity = True
                    _EmailAddressOfficeAccount = IdentityAutoProvisioning.EmailAddress
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' A non-empty address from clsOfficeIdentity enables the Office account option. An empty
    ''' result leaves the flag at its earlier value.
    ''' </summary>
    Private Sub CheckEmailAddressOfficeAccount()
        Dim objOfficeIdentity As New clsOfficeIdentity
        _EmailAddressOfficeAccount = objOfficeIdentity.GetEmailAddressFromOfficeAccount()

        If Not String.IsNullOrEmpty(_EmailAddressOfficeAccount) Then
            _ExistsCurrentUserIdAsOfficeIdentity = True
        End If
    End Sub

    Private Sub GetPhysicalMacAdresses()
        _MacAddresses = clsFunctions.GetPhysicalMacAddresses()
    End Sub

    Private Sub GetSid()
        _Sid = clsFunctions.GetSidCurrentUser()
    End Sub

    ''' <summary>
    ''' The EmailAddress parameter is not read. When the SID option is checked, this goes to
    ''' GetSubjectEmailAddress, which returns Nothing because neither email option is checked.
    ''' </summary>
    Private Function GetSubject(EmailAddress As String) As String

        Dim Subject As String = Nothing

        If rdbHardwarecode.Checked Then
            Subject = GetSubjectHardwareCode()
        Else
            Subject = GetSubjectEmailAddress()
        End If

        Return Subject

    End Function
    ''' <summary>
    ''' This returns Nothing when neither email option is checked or when the selected address is
    ''' empty.
    ''' </summary>
    Private Function GetSubjectEmailAddress() As String

        Dim Subject As String = Nothing
        Dim EMailAddress As String = Nothing

        If rdbEmailAddressOutlook.Checked Then
            EMailAddress = _EmailAddressOutlook
        ElseIf rdbEmailAddressOfficeAccount.Checked Then
            EMailAddress = _EmailAddressOfficeAccount
        End If

        If Not String.IsNullOrEmpty(EMailAddress) Then
            Subject = String.Format(_SubjectLicensePrefixEmail, My.Application.Info.Version.ToString(), _cApplication, EMailAddress)
        End If

        Return Subject

    End Function
    ''' <summary>
    ''' This reads the clsIdentity bound to the current row. It returns Nothing for an empty grid or
    ''' when there is no current row, and the cast throws if the bound item is of another type.
    ''' </summary>
    Private Function GetSelectedEmailAddress(ByRef dgv As DataGridView) As String

        Dim EmailAddress As String = Nothing

        With dgv
            If .Rows.Count > 0 Then
                If .CurrentRow IsNot Nothing Then
                    EmailAddress = (CType(.CurrentRow.DataBoundItem, clsIdentity)).EmailAddress
                End If
            End If
        End With

        Return EmailAddress

    End Function

    ''' <summary>
    ''' This needs _MacAddresses to be non-null, which the hardware code handler guards for. For
    ''' example, two codes "AA" and "BB" become "AA, BB" inside the plural template. An empty list
    ''' also takes the plural template, with the placeholder removed.
    ''' </summary>
    Private Function GetSubjectHardwareCode() As String
        Dim Subject As String = Nothing
        Dim MacAddresses As String = GetMacAddresses()

        If _MacAddresses.Count = 1 Then
            Subject = String.Format(_SubjectLicensePrefixHardwareCode, My.Application.Info.Version.ToString(), _cApplication) & Space(1) & _SubjectLicense.Replace(_cPlaceholder, MacAddresses)
        Else
            Subject = String.Format(_SubjectLicensePrefixHardwareCode, My.Application.Info.Version.ToString(), _cApplication) & Space(1) & _SubjectLicenses.Replace(_cPlaceholder, MacAddresses)
        End If

        Return Subject

    End Function
    Private Function GetSubjectSid() As String
        Return String.Format(_SubjectLicensePrefixSid, My.Application.Info.Version.ToString(), _cApplication, _Sid)
    End Function
    ''' <summary>
    ''' This builds the same ", "-separated text as String.Join and returns Nothing for an empty
    ''' list.
    ''' </summary>
    Private Function GetMacAddresses() As String
        Dim MacAddresses As String = Nothing

        For i As Integer = 0 To _MacAddresses.Count - 1

            If i > 0 Then MacAddresses &= _cColon
            MacAddresses &= _MacAddresses(i)

        Next

        Return MacAddresses
    End Function

    ''' <summary>
    ''' Async Sub means callers cannot await this method. Everything after the Await runs later on
    ''' the UI thread, so fields read there may have changed by then.
    ''' </summary>
    Private Async Sub CheckEMailAddressAsync(Optional WithErrorMessage As Boolean = False)
        Dim MessageOutlook As String = My.Resources.frmEmailAnforderungStrings.cMessageOutlook

        Dim objOutlook As New clsOutlookBestellung

        _IsOutlookLoaded = objOutlook.IsOutlookLoaded()

        If _IsOutlookLoaded Then

            _EmailAddressOutlook = objOutlook.GetEmailAddress()

        ElseIf WithErrorMessage Then
            MessageBox.Show(MessageOutlook, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        objOutlook = Nothing

        ' The address tested here may come from an earlier call, because _EmailAddressOutlook is
        ' not cleared when Outlook is no longer loaded.
        If Not String.IsNullOrEmpty(_EmailAddressOutlook) Then

            Dim Result = Await CheckLicenseDatabaseAccessAsync()

            tboDefaultEMailAddress.Text = _EmailAddressOutlook

            If Result Then

                tboHinweise.Text = _cMessageEmailAddressOK
                rdbEmailAddressOutlook.Enabled = True
                ' The Outlook button starts checked, so setting Checked to True may raise no
                ' CheckedChanged event. The subject is therefore set directly on the next line.
                rdbEmailAddressOutlook.Checked = True
                tboBetreff.Text = GetSubjectEmailAddress()

            Else
                tboHinweise.Text = _cMessageNoDatabaseAccess
                ' Clearing and disabling the Outlook option can leave no option checked until the
                ' user picks another one.
                rdbEmailAddressOutlook.Enabled = False
                rdbEmailAddressOutlook.Checked = False

                ' On a server system the hardware code option is disabled as well, and the
                ' terminal server note is added below the database message.
                If _IsServerOperatingSystem Then

                    tboHinweise.Text += Environment.NewLine & cMessageTerminalserver
                    rdbHardwarecode.Enabled = False
                End If
            End If

        Else
            If Not _IsOutlookLoaded Then

                tboHinweise.Text = _cMessageAskForEmailAddress
            Else
                If _IsServerOperatingSystem Then
                    tboHinweise.Text = cMessageTerminalserver
                    rdbHardwarecode.Enabled = False
                Else
                    tboHinweise.Text = _cMessageNoEmailAddress
                    rdbHardwarecode.Enabled = True

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Success stays False unless the check finishes without an access error. Any exception is
    ''' shown to the user and also gives False.
    ''' </summary>
    Private Async Function CheckLicenseDatabaseAccessAsync() As Task(Of Boolean)
        Dim Success As Boolean

        Try

            Dim objCheckLicense As New clsCheckLicense

            objCheckLicense.EmailAddress = _EmailAddressOutlook
            Await objCheckLicense.CheckLicenseDatabaseAccess()

            If Not objCheckLicense.IsAccessError Then
                Success = True
            End If

            objCheckLicense = Nothing

        Catch ex As Exception
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Success
    End Function
End Class
