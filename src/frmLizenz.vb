''' <summary>
''' Dialog that shows the license held in shared program state and lets the user replace it, verify
''' an e-mail address, or start an order. On load, GetLicenseInfo fills the read-only fields from
''' the shared p-prefixed values. Load picks a file whose name decides between the hardware, e-mail
''' and SID checks in CheckLicenseFromFile; Save then validates the fields, copies the file to the
''' fixed path for its kind and publishes the result back to shared state. Check gets an address
''' from Outlook or the Office account and verifies it against the local e-mail license file or,
''' through _Lizenz.GetCustomer, against the online register. Order gathers physical network
''' addresses and exposes them through NewMail, MacAddresses and DefaultEmailAddress before closing.
''' Helpers report through _ErrorMessage, _OrderState and _CloseForm, which each caller reads right
''' after the call.
''' </summary>
Public Class frmLizenz
    ''' <summary>
    ''' True when the last loaded or checked license failed validation, and CheckEingaben refuses to
    ''' save while it is set. It starts False, so it only blocks saving after one of the check paths
    ''' has run.
    ''' </summary>
    Private _IsDemoLicense As Boolean = False
    Private _cDemo As String = My.Resources.frmLizenzStrings.cDemo
    Private _cErrorXmlFile As String = My.Resources.frmLizenzStrings.cErrorXmlFile

    ''' <summary>
    ''' Created in Load. Every license read, check and register lookup goes through this one
    ''' instance, so properties such as LicenseFileEmail set by one step are seen by later steps.
    ''' </summary>
    Private _Lizenz As clsCheckLicense
    ''' <summary>
    ''' Full path picked in the open dialog, or Nothing before a pick or after cancelling. It drives
    ''' GetLicenseBaseType, CopyLicenseFile and CheckSingleEmailAddressLicenseFile.
    ''' </summary>
    Private _LicenseFileLoaded As String
    Private _LicenseFile As String
    ''' <summary>
    ''' Address being checked or ordered. It is filled by btnCheck, the order path or
    ''' CheckAzureFunction, and stored in user settings by WriteUserSettings.
    ''' </summary>
    Private _EmailAddress As String
    ''' <summary>
    ''' Side channel for messages: each helper clears it at its start and sets it on failure, and
    ''' the caller shows it right after the call returns.
    ''' </summary>
    Private _ErrorMessage As String
    ''' <summary>
    ''' Result of the last register lookup. Every branch of CheckLicenseDatabaseAccessAsync sets it,
    ''' and the order path reads it.
    ''' </summary>
    Private _OrderState As enOrderState
    ''' <summary>
    ''' Set by a successful e-mail check so that btnCheck_Click closes the dialog; nothing here sets
    ''' it back to False.
    ''' </summary>
    Private _CloseForm As Boolean
    ''' <summary>
    ''' OK means the register was reachable and the address is not yet registered;
    ''' EmailAddressAlreadyRegistered means a customer was found. Both let an order go ahead.
    ''' </summary>
    Private Enum enOrderState
        OK = 1
        NoEmailAddress = 2
        NoDatabaseAccess = 3
        EmailAddressAlreadyRegistered = 4
    End Enum
    ''' <summary>
    ''' Caption of every message box this dialog shows.
    ''' </summary>
    Const _cApplication As String = "SerienbriefPDF"
    Private _cErrorHardwareInfo As String = My.Resources.frmLizenzStrings.cErrorHardwareInfo
    Private _cKeyAlreadyExists As String = My.Resources.frmLizenzStrings.cKeyAlreadyExists
    Private _cEmailAddress As String = My.Resources.frmLizenzStrings.cEmailAddress
    ''' <summary>
    ''' Label texts for tboCode when the license is bound to hardware or to a SID; the e-mail label
    ''' text comes from resources.
    ''' </summary>
    Const _cHardwareCode As String = "Hardwarecode"
    Const _cSid As String = "SID"

    Private _cMessageNoEmailAddress As String = My.Resources.frmLizenzStrings.cMessageNoEmailAddress
    Private _cMessageOutlookAccessBlocked As String = My.Resources.frmLizenzStrings.cMessageOutlookAccessBlocked
    Private _cMessageNoDatabaseAccess As String = My.Resources.frmLizenzStrings.cMessageNoDatabaseAccess
    Private _cMessageAskForEmailAddress As String = My.Resources.frmLizenzStrings.cMessageAskForEmailAddress
    Private _cMessageEmailAddressNotRegistered As String = My.Resources.frmLizenzStrings.cMessageEmailAddressNotRegistered
    Private _cMessageEmailAddressRegistered As String = My.Resources.frmLizenzStrings.cMessageEmailAddressRegistered
    Private _cMessageEmailAddressChecked As String = My.Resources.frmLizenzStrings.cMessageEmailAddressChecked
    Private _cMessageCheckEMailAddress As String = My.Resources.frmLizenzStrings._cMessageCheckEMailAddress

    Private _HardwareInfo As String
    Public ReadOnly Property HardwareInfo As String
        Get
            Return _HardwareInfo
        End Get
    End Property
    ''' <summary>
    ''' Physical network addresses gathered by btnOrder_Click; it stays Nothing unless an order is
    ''' started successfully.
    ''' </summary>
    Private _MacAddresses As List(Of String)
    Public ReadOnly Property MacAddresses As List(Of String)
        Get
            Return _MacAddresses
        End Get
    End Property

    ''' <summary>
    ''' Set to True only when the order path succeeds, so after the dialog closes it tells whether
    ''' an order should go out with MacAddresses and DefaultEmailAddress.
    ''' </summary>
    Private _NewMail As Boolean
    Public ReadOnly Property NewMail As Boolean
        Get
            Return _NewMail
        End Get
    End Property
    Private _DefaultEmailAddress As String
    Public Property DefaultEmailAddress As String
        Get
            Return _DefaultEmailAddress
        End Get
        Set(value As String)
            _DefaultEmailAddress = value
        End Set
    End Property

    ''' <summary>
    ''' _Lizenz must exist before any other handler runs. If construction or display fails, the
    ''' error is shown and the form still opens with empty fields.
    ''' </summary>
    Private Sub frmLizenz_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            _Lizenz = New clsCheckLicense
            GetLicenseInfo()
        Catch ex As Exception
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Gets shortcut keys before the focused control because the designer sets KeyPreview. Ctrl
    ''' plus a letter arrives as its control character, so Ctrl+U is code 21, Ctrl+P code 16 and
    ''' Ctrl+B code 2.
    ''' </summary>
    Private Sub frmLizenz_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(21) Then ' STRG U Lizenz Datei löschen
            DeleteLicenseFile()
            e.Handled = True
        ElseIf e.KeyChar = Chr(16) Then ' STRG P Lizenz prüfen
            e.Handled = True
            CheckAzureFunction()
        ElseIf e.KeyChar = Chr(2) Then ' STRG B
            e.Handled = True
            OpenFormEmailAnforderung()
        End If
    End Sub

    ''' <summary>
    ''' Nothing more happens when the file dialog is cancelled. Otherwise the file is checked, and
    ''' any validation message left in _ErrorMessage is shown.
    ''' </summary>
    Private Sub btnLoad_Click(sender As Object, e As System.EventArgs) Handles btnLoad.Click
        _LicenseFileLoaded = GetLicenseInfofromFile()
        If Not String.IsNullOrEmpty(_LicenseFileLoaded) Then
            CheckLicenseFromFile()
            If Not String.IsNullOrEmpty(_ErrorMessage) Then
                MessageBox.Show(_ErrorMessage, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The order of steps matters: fields are checked first, the file is copied to its fixed place,
    ''' and only then is the shared license state replaced. If the copy is declined or fails, the
    ''' form stays open and shared state is untouched. For an e-mail license tboCode holds the
    ''' address, which is stored in user settings.
    ''' </summary>
    Private Sub btnSave_Click(sender As System.Object, e As System.EventArgs) Handles btnSave.Click
        If CheckEingaben() Then
            If CopyLicenseFile() Then
                SetNewLicenseInformation()
                If _Lizenz.IsLicenseBaseEmail Then
                    _EmailAddress = tboCode.Text
                    WriteUserSettings()
                End If
                Me.Close()
            End If
        End If
    End Sub

    Private Sub tboLizenznehmer_Validated(sender As System.Object, e As System.EventArgs) Handles tboLizenznehmer.Validated
    End Sub
    ''' <summary>
    ''' With no selection and the caret at position 0, a long licensee name stays visible from its
    ''' start when the box gets focus.
    ''' </summary>
    Private Sub tboLizenznehmer_Enter(sender As System.Object, e As System.EventArgs) Handles tboLizenznehmer.Enter    ' Textbox linksbündig ausrichten
        With tboLizenznehmer
            .SelectionLength = 0
            .SelectionStart = 0
        End With
    End Sub

    ''' <summary>
    ''' Shows the license already held in shared state. A valid license fills name, city and checked
    ''' item and names the code label after the license base, with SID taking precedence over
    ''' e-mail. Any other state shows the demo text and disables Save until a file is picked. The
    ''' function always returns True.
    ''' </summary>
    Private Function GetLicenseInfo() As Boolean
        Dim bRet As Boolean = True
        Try
            If pLicenseState = enLicenseState.Valid Then
                chkGueltig.Checked = True
                chkDemo.Checked = False
                tboLizenznehmer.Text = pLicenseeName
                tboOrt.Text = pLicenseeCity
                tboCode.Text = pCheckedItem
                If pIsLicenseBaseSid Then
                    lblCode.Text = _cSid
                ElseIf pIsLicenseBaseEmail Then
                    lblCode.Text = _cEmailAddress
                Else
                    lblCode.Text = _cHardwareCode
                End If
            Else
                chkGueltig.Checked = False
                chkDemo.Checked = True
                btnSave.Enabled = False
                tboLizenznehmer.Text = _cDemo
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Opens the dialog in the user's documents folder and returns the chosen path, or Nothing on
    ''' cancel; a pick enables Save.
    ''' </summary>
    Private Function GetLicenseInfofromFile() As String ' Laden der Lizenzdatei SELVEVIK_Lizenz.xml
        Dim cText As String = My.Resources.frmLizenzStrings.MessageTitle
        Dim cLicenseFile As String = My.Resources.frmLizenzStrings.MessageLicenseFile
        Dim cFileName As String = Nothing
        _LicenseFileLoaded = Nothing
        With ofdLicense
            .Title = cText
            .InitialDirectory = clsFunctions.GetFolderMyDocuments()
            .CheckFileExists = True
            ' The Replace turns the base name's .xml into *.xml, so the filter also matches names
            ' with a suffix such as _Email or _Sid before .xml.
            .Filter = cLicenseFile & "SELVEVIK_Lizenz.xml)|" & "SELVEVIK_Lizenz.xml".Replace(".xml", "*.xml")
            If .ShowDialog = DialogResult.OK Then
                cFileName = .FileName
            End If
            If cFileName IsNot Nothing Then
                btnSave.Enabled = True
            End If
        End With
        Return cFileName
    End Function

    ''' <summary>
    ''' Reads the loaded file with the reader that matches its kind and shows licensee, city and
    ''' checked item. A failed read leaves bIsValid False, so the demo box gets ticked. An exception
    ''' shows the XML error and leaves both boxes as they were. Any validation message goes to
    ''' _ErrorMessage for btnLoad_Click.
    ''' </summary>
    Private Sub CheckLicenseFromFile()
        _ErrorMessage = Nothing
        Dim bIsValid As Boolean
        Try
            With _Lizenz
                Select Case GetLicenseBaseType()
                    Case enLicenseBaseType.Hardwarecode
                        .LicenseFileHardware = _LicenseFileLoaded
                        If .GetLicenseInformation2() Then
                            tboLizenznehmer.Text = .Licensee
                            tboOrt.Text = .City
                            bIsValid = _Lizenz.IsLicenseValid()
                            lblCode.Text = _cHardwareCode
                            tboCode.Text = .CheckedItem
                            _IsDemoLicense = Not bIsValid
                            If Not bIsValid Then
                                _ErrorMessage = .ErrorMessage
                            End If
                            btnSave.Enabled = True
                        End If
                    Case enLicenseBaseType.Email
                        .LicenseFileEmail = _LicenseFileLoaded
                        ' Only the e-mail and SID branches switch the shared base flags; the
                        ' hardware branch leaves them as they were.
                        pIsLicenseBaseEmail = True
                        pIsLicenseBaseSid = False
                        If .GetLicenseEmailInformation() Then
                            tboLizenznehmer.Text = .Licensee
                            tboOrt.Text = .City
                            lblCode.Text = _cEmailAddress
                            bIsValid = _Lizenz.IsLicenseEmailValid()
                            _IsDemoLicense = Not bIsValid
                            tboCode.Text = .CheckedItem
                            btnSave.Enabled = True
                            ' While a check is pending, the reminder is shown at once and
                            ' _ErrorMessage stays empty. Otherwise the reader's message is passed
                            ' on whatever the validity.
                            If pMustLicenseBeChecked Then
                                MessageBox.Show(_cMessageCheckEMailAddress, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Else
                                _ErrorMessage = .ErrorMessage
                            End If
                        End If
                    Case Else
                        .LicenseFileSid = _LicenseFileLoaded
                        pIsLicenseBaseEmail = False
                        pIsLicenseBaseSid = True
                        If .GetLicenseSidInformation() Then
                            tboLizenznehmer.Text = .Licensee
                            tboOrt.Text = .City
                            lblCode.Text = _cSid
                            bIsValid = _Lizenz.IsLicenseSidValid
                            _IsDemoLicense = Not bIsValid
                            tboCode.Text = .CheckedItem
                            btnSave.Enabled = True
                            If Not bIsValid Then
                                _ErrorMessage = .ErrorMessage
                            End If
                        End If
                End Select
            End With
            chkGueltig.Checked = bIsValid
            chkDemo.Checked = Not bIsValid
        Catch ex As Exception
            MessageBox.Show(_cErrorXmlFile & Environment.NewLine & ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Decides the kind from the file name alone, without reading the file. The comparison is
    ''' case-sensitive and Email is tested first: Lizenz_Email.xml gives Email, Lizenz_Sid.xml gives
    ''' Sid, and lizenz_email.xml or any other name falls through to Hardwarecode.
    ''' </summary>
    Private Function GetLicenseBaseType() As enLicenseBaseType
        Dim cFileName As String = clsFunctions.GetFileNameWithoutDirectory(_LicenseFileLoaded)
        If cFileName.IndexOf("Email", StringComparison.InvariantCulture) >= 0 Then
            Return enLicenseBaseType.Email
        ElseIf cFileName.IndexOf("Sid", StringComparison.InvariantCulture) >= 0 Then
            Return enLicenseBaseType.Sid
        Else
            Return enLicenseBaseType.Hardwarecode
        End If
    End Function

    ''' <summary>
    ''' Cancels validation and selects the text unless the box holds a whole number above zero. For
    ''' example, 12 passes, 0 and -3 fail the range test, and 2.5 is numeric but fails
    ''' Integer.TryParse. An empty or non-numeric box fails only when Mandatory is True.
    ''' </summary>
    Private Sub ValidateTextboxOnInteger(tbo As TextBox, e As System.ComponentModel.CancelEventArgs, Mandatory As Boolean)
        Dim number As Integer
        Dim cMessage As String = My.Resources.frmLizenzStrings.cMeldung
        Dim bIsValid As Boolean = True
        If tbo.TextLength > 0 AndAlso IsNumeric(tbo.Text) Then
            Dim bRet As Boolean = Integer.TryParse(tbo.Text, number)
            If Not bRet OrElse number <= 0 Then
                bIsValid = False
            End If
        ElseIf Mandatory Then
            bIsValid = False
        End If
        If Not bIsValid Then
            tbo.SelectAll()
            MessageBox.Show(cMessage, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Collects one line per problem, remembers the first control to fix, and focuses it after the
    ''' message. A demo license skips the field tests. Example: name filled, city and code empty
    ''' gives two lines and focus on tboOrt, because only the first miss sets cNextControl.
    ''' </summary>
    Private Function CheckEingaben() As Boolean ' Mandatory fields vorhanden ?
        Dim cMissingFields As String = String.Empty
        Dim cNextControl As String = String.Empty
        Dim cGroup As String = gboLizenznehmer.Name
        Dim bReturn As Boolean = True
        Dim cMessageLicenseNotValid As String = My.Resources.frmLizenzStrings.MessageLicenseNotValid
        Dim cMessageMissingLicensee As String = My.Resources.frmLizenzStrings.MessageMissingLicensee
        Dim cMessageMissingCity As String = My.Resources.frmLizenzStrings.MessageMissingCity
        Dim cMessageMissingLicenseCode As String = My.Resources.frmLizenzStrings.MessageMissingLicenseCode
        Dim cMessageLicenseNotSaved As String = My.Resources.frmLizenzStrings.MessageLicenseNotSaved

        If _IsDemoLicense Then
            cMissingFields &= vbCrLf & cMessageLicenseNotValid
            If Len(cNextControl) = 0 Then
                cNextControl = tboLizenznehmer.Name
            End If
        Else
            If tboLizenznehmer.TextLength = 0 Then
                cMissingFields &= vbCrLf & cMessageMissingLicensee
                If Len(cNextControl) = 0 Then
                    cNextControl = tboLizenznehmer.Name
                End If
            End If
            If tboOrt.TextLength = 0 Then
                cMissingFields &= vbCrLf & cMessageMissingCity
                If Len(cNextControl) = 0 Then
                    cNextControl = tboOrt.Name
                End If
            End If
            If tboCode.TextLength = 0 Then
                cMissingFields &= vbCrLf & cMessageMissingLicenseCode
                If Len(cNextControl) = 0 Then
                    ' tboCode sits in the other group box, so the lookup group must switch too.
                    ' The lookup goes through the group's Controls collection, not the form's.
                    cGroup = gboLizenzcode.Name
                    cNextControl = tboCode.Name
                End If
            End If
            ' Licensee and code are handed to _Lizenz only when every field is present.
            If cMissingFields.Length = 0 Then
                With _Lizenz
                    .Licensee = tboLizenznehmer.Text
                    .Code = tboCode.Text
                End With
            End If
        End If
        If cMissingFields.Length > 0 Then
            bReturn = False
            cMissingFields = cMessageLicenseNotSaved & vbCrLf & cMissingFields
            MessageBox.Show(cMissingFields, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
            CType(Controls(cGroup).Controls(cNextControl), Control).Focus()
        End If
        Return bReturn
    End Function

    ''' <summary>
    ''' Copies the loaded file to the fixed path for the kind recorded in _Lizenz. The path
    ''' comparison ignores case, so picking the installed file itself only shows the identical-files
    ''' message. An existing target is replaced only after the user agrees, and declining returns
    ''' False with no message. Copy errors are shown and also return False.
    ''' </summary>
    Private Function CopyLicenseFile() As Boolean ' Lizenzdatei nach "SELVEVIK_Lizenz.xml" kopieren
        Dim bIsOK As Boolean
        Dim cErrorCopyFile As String = Nothing
        Dim bCopy As Boolean
        Dim cQuestion As String = My.Resources.frmLizenzStrings.cQuestion
        Dim cMessageIdenticalFiles As String = My.Resources.frmLizenzStrings.MessageIdenticalFiles
        Dim CLicenseFile As String
        If _Lizenz.IsLicenseBaseEmail Then
            CLicenseFile = _Lizenz.GetLicenseFile("SELVEVIK_Lizenz_Email.xml")
        ElseIf _Lizenz.IsLicenseBaseSid Then
            CLicenseFile = _Lizenz.GetLicenseFileSid("SELVEVIK_Lizenz_Sid.xml")
        Else
            CLicenseFile = _Lizenz.GetLicenseFile("SELVEVIK_Lizenz.xml")
        End If
        If String.Compare(_LicenseFileLoaded, CLicenseFile, True) <> 0 Then
            If clsFunctions.ExistsFile(CLicenseFile) Then
                If clsFunctions.AskUser(cQuestion) = DialogResult.Yes Then
                    bCopy = True
                End If
            Else
                bCopy = True
            End If
            If bCopy Then
                Try
                    clsFunctions.CopyFile(_LicenseFileLoaded, CLicenseFile)
                    bIsOK = True
                Catch ex As Exception
                    cErrorCopyFile = ex.Message
                End Try
            End If
        Else
            cErrorCopyFile = cMessageIdenticalFiles
        End If
        If Not String.IsNullOrEmpty(cErrorCopyFile) Then
            MessageBox.Show(cErrorCopyFile, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return bIsOK
    End Function

    Private Function SaveLicense() As Boolean
        Dim bRet As Boolean = True
        Try
            With _Lizenz
                .LicenseFileHardware = _LicenseFile
                .Licensee = tboLizenznehmer.Text
                .City = tboOrt.Text
                .ProductCode = "P"
                .Code = tboCode.Text
                bRet = .SaveLicenseInformation2
            End With
        Catch ex As Exception
            bRet = False
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' Publishes what _Lizenz holds to the shared program state and marks it Valid without checking
    ''' again. btnSave_Click reaches this only after CheckEingaben has rejected demo licenses.
    ''' </summary>
    Private Sub SetNewLicenseInformation()
        With _Lizenz
            pLicenseInfo = .LicenseInfo
            pLicenseState = enLicenseState.Valid
            pLicenseeName = .Licensee
            pLicenseeCity = .City
            pLicenseVersion = .LicenseVersion
            pLicenseErrorMessage = .LicenseError
            pCheckedItem = .CheckedItem
            pIsLicenseBaseEmail = .IsLicenseBaseEmail
            pIsLicenseBaseSid = .IsLicenseBaseSid
        End With
    End Sub

    ''' <summary>
    ''' Ctrl+U handler. It picks the e-mail license file when the shared base flag says e-mail and
    ''' the hardware file otherwise. After confirmation it renames the file by inserting _Save
    ''' before .xml, so Lizenz_Email.xml becomes Lizenz_Email_Save.xml. MoveFile returns an error
    ''' text rather than throwing, and a non-empty text is shown.
    ''' </summary>
    Private Sub DeleteLicenseFile()
        Dim cLicenseFile As String
        Dim cBackupFile As String
        Dim cErrorMove As String = Nothing
        Dim bIsOK As Boolean
        Dim cQuestionLicenseFile As String = My.Resources.frmLizenzStrings.cQuestionLicenseFile
        Dim cMessageNoLicenseFile As String = My.Resources.frmLizenzStrings.cMessageNoLicenseFile
        With _Lizenz
            If pIsLicenseBaseEmail Then
                bIsOK = .ExistsLicenseFileEmail()
                cLicenseFile = .LicenseFileEmail
            Else
                bIsOK = .ExistsLicenseFileHardware()
                cLicenseFile = .LicenseFileHardware
            End If
            If bIsOK Then
                If clsFunctions.AskUser(cQuestionLicenseFile) = DialogResult.Yes Then
                    cBackupFile = cLicenseFile.Replace(".xml", "_Save.xml")
                    cErrorMove = clsFunctions.MoveFile(cLicenseFile, cBackupFile)
                    If Not String.IsNullOrEmpty(cErrorMove) Then
                        MessageBox.Show(cErrorMove, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                End If
            Else
                MessageBox.Show(cMessageNoLicenseFile, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Modal; the form is disposed as soon as it closes.
    ''' </summary>
    Private Sub OpenFormEmailAnforderung()
        Dim frm As New frmEmailAnforderung
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Verifies _EmailAddress against the local e-mail license file. On success the shared license
    ''' data, the text boxes and the user settings are updated and _CloseForm is set; on failure the
    ''' check's message is shown. The pending-check flag is cleared either way. If no e-mail license
    ''' file exists, _ErrorMessage stays empty and no message appears.
    ''' </summary>
    Private Sub CheckEmailAddressLicenseFile()
        Dim cMessage As String = Nothing
        If Not String.IsNullOrEmpty(_EmailAddress) Then
            Dim IsRegistered As Boolean = CheckSingleEmailAddressLicenseFile()
            lblCode.Text = _cEmailAddress
            tboCode.Text = _EmailAddress
            If IsRegistered Then
                cMessage = String.Format(_cMessageEmailAddressRegistered, _EmailAddress)
                pMustLicenseBeChecked = False
                tboCode.Text = _EmailAddress
                chkDemo.Checked = False
                chkGueltig.Checked = True
                SetLicenseInformation()
                WriteUserSettings()
                _CloseForm = True
            Else
                cMessage = _ErrorMessage
            End If
            pMustLicenseBeChecked = False
        End If
        If Not String.IsNullOrEmpty(cMessage) Then
            MessageBox.Show(cMessage, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub
    ''' <summary>
    ''' Tries Outlook first. The Office account is used only when Outlook is loaded, its access is
    ''' blocked and it gave no address. With no address, the flags choose the message: Outlook not
    ''' loaded asks the user for an address, loaded and not blocked means no address, and loaded and
    ''' blocked means access is blocked.
    ''' </summary>
    Private Function GetEmailAddress() As String
        Dim cEmailAddress As String = Nothing
        Dim Retouren As (String, Boolean, Boolean)
        Retouren = Nothing
        Dim cMessageOutlook As String = My.Resources.frmLizenzStrings.cMessageOutlook
        _ErrorMessage = Nothing
        Retouren = GetEmailAddressFromOutlook(False)
        cEmailAddress = Retouren.Item1
        If String.IsNullOrEmpty(cEmailAddress) And Retouren.Item2 And Retouren.Item3 Then ' Office365
            cEmailAddress = GetEMailAddressFromOfficeIdentity()
        End If
        If String.IsNullOrEmpty(cEmailAddress) Then
            If Not Retouren.Item2 Then
                _ErrorMessage = _cMessageAskForEmailAddress
            Else
                If Not Retouren.Item3 Then
                    _ErrorMessage = _cMessageNoEmailAddress
                Else
                    _ErrorMessage = _cMessageOutlookAccessBlocked
                End If
            End If
        End If
        Return cEmailAddress
    End Function

    ''' <summary>
    ''' When Outlook is not loaded, the tuple keeps its default: no address and both flags False.
    ''' </summary>
    Private Function GetEmailAddressFromOutlook(WithErrorMessage As Boolean) As (String, Boolean, Boolean)
        Dim Retouren As (cEmailAddress As String, IsLoaded As Boolean, IsAccessBlocked As Boolean) = Nothing
        With New clsOutlookBestellung
            Retouren.IsLoaded = .IsOutlookLoaded()
            If Retouren.IsLoaded Then
                Retouren.cEmailAddress = .GetEmailAddress()
                Retouren.IsAccessBlocked = .IsOutlookAccessBlocked
            End If
        End With
        Return Retouren
    End Function
    Private Function GetEMailAddressFromOfficeIdentity() As String
        With New clsOfficeIdentity
            Return .GetEmailAddressFromOfficeAccount
        End With
    End Function
    ''' <summary>
    ''' Wraps the single address in a list for CheckLicenseEmail, and a file picked in this dialog
    ''' replaces the default e-mail file path. It returns False without a message when no e-mail
    ''' license file exists. A valid match writes licensee, city and checked item to shared state.
    ''' Every failure, including an exception, marks _Lizenz NotValid in the Finally block, and an
    ''' exception is rethrown carrying only its message.
    ''' </summary>
    Private Function CheckSingleEmailAddressLicenseFile() As Boolean
        Dim bIsOK As Boolean
        _ErrorMessage = Nothing
        Dim lstErgebnisse As New List(Of String)
        lstErgebnisse.Add(_EmailAddress)

        With _Lizenz
            If _LicenseFileLoaded IsNot Nothing Then
                .LicenseFileEmail = _LicenseFileLoaded
            End If
            If .ExistsLicenseFileEmail() Then
                Try
                    If .GetLicenseEmailInformation() Then
                        Dim IsValid As Boolean = .CheckLicenseEmail(lstErgebnisse)
                        If IsValid Then
                            pLicenseState = enLicenseState.Valid
                            pLicenseeName = .Licensee
                            pLicenseeCity = .City
                            pIsUserLicense = True
                            pCheckedItem = _EmailAddress
                            bIsOK = True
                            _IsDemoLicense = False
                            pLicenseState = enLicenseState.Valid
                            pLicenseErrorMessage = Nothing
                        Else
                            _ErrorMessage = .ErrorMessage
                            bIsOK = False
                            _IsDemoLicense = True
                        End If
                    Else
                        bIsOK = False
                        _IsDemoLicense = True
                    End If
                Catch ex As Exception
                    bIsOK = False
                    Throw New Exception(ex.Message)
                Finally
                    If Not bIsOK Then
                        .LicenseState = enLicenseState.NotValid
                    End If
                End Try
            End If
        End With
        Return bIsOK
    End Function
    Private Sub SetLicenseInformation()
        tboLizenznehmer.Text = pLicenseeName
        tboOrt.Text = pLicenseeCity
        chkGueltig.Checked = True
        chkDemo.Checked = False
    End Sub
    ''' <summary>
    ''' Persists the address, licensee and city, plus an encrypted next-check date seven days from
    ''' today. Callers update the shared licensee values first, because they are read here.
    ''' </summary>
    Private Sub WriteUserSettings()
        clsFunctions.WriteVBSettings("EmailAddress", _EmailAddress)
        clsFunctions.WriteVBSettings("NextCheck", clsFunctions.GetNextCheckStringEncrypted(Today.AddDays(7)))
        clsFunctions.WriteVBSettings("Lizenznehmer", pLicenseeName)
        clsFunctions.WriteVBSettings("Ort", pLicenseeCity)
    End Sub

    ''' <summary>
    ''' Ctrl+P handler. Without a checked address, a user license falls back to the checked item in
    ''' shared state. If there is still no address, the no-e-mail message is shown.
    ''' </summary>
    Private Sub CheckAzureFunction()
        Dim cMessage As String = My.Resources.frmLizenzStrings.cMessageNoEmail
        If String.IsNullOrEmpty(_EmailAddress) Then
            If pIsUserLicense Then
                _EmailAddress = pCheckedItem
            End If
        End If
        If Not String.IsNullOrEmpty(_EmailAddress) Then
            Dim frm As New frmCheckAzureFunction
            frm.Email = _EmailAddress
            frm.ShowDialog()
            frm.Dispose()
        Else
            MessageBox.Show(cMessage, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End If
    End Sub

    ''' <summary>
    ''' Needs at least one physical network address. Both OK (not yet registered) and already
    ''' registered publish NewMail, MacAddresses and the found address and then close. A missing
    ''' address or no register access opens the e-mail request form instead. Lookup errors are shown
    ''' here because an Async Sub cannot pass them to its caller.
    ''' </summary>
    Private Async Sub btnOrder_Click(sender As Object, e As EventArgs) Handles btnOrder.Click
        Try
            Dim Ergebnisse As List(Of String) = clsFunctions.GetPhysicalMacAddresses()
            If Ergebnisse IsNot Nothing AndAlso Ergebnisse.Count > 0 Then
                Dim enRet As enOrderState = Await CheckEMailAddressAndDatabaseAccessAsync()
                Select Case enRet
                    Case enOrderState.OK, enOrderState.EmailAddressAlreadyRegistered
                        _NewMail = True
                        _MacAddresses = Ergebnisse
                        _DefaultEmailAddress = _EmailAddress
                        Me.Close()
                    Case Else
                        OpenFormEmailAnforderung()
                End Select
            Else
                MessageBox.Show(_cErrorHardwareInfo, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Gets an address and checks it against the local e-mail license when the shared base flag
    ''' says e-mail, or against the online register otherwise. Either check sets _CloseForm on
    ''' success. With no address, the reason left by GetEmailAddress is shown.
    ''' </summary>
    Private Async Sub btnCheck_Click(sender As Object, e As EventArgs) Handles btnCheck.Click
        _EmailAddress = GetEmailAddress()
        If Not String.IsNullOrEmpty(_EmailAddress) Then
            If pIsLicenseBaseEmail Then
                CheckEmailAddressLicenseFile()
            Else
                Await CheckEMailAddressAsync()
            End If
            If _CloseForm Then
                Me.Close()
            End If
        Else
            If Not String.IsNullOrEmpty(_ErrorMessage) Then
                MessageBox.Show(_ErrorMessage, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Register check for btnCheck. Success fills the code box, shared state and user settings and
    ''' sets _CloseForm; a miss shows the not-registered or no-access text. An exception is shown
    ''' once, and because cMessage stays empty no second box follows.
    ''' </summary>
    Private Async Function CheckEMailAddressAsync(Optional WithErrorMessage As Boolean = False) As Task

        Dim cMessage As String = Nothing
        Dim cMessageOutlook As String = My.Resources.frmLizenzStrings.cMessageOutlook

        If Not String.IsNullOrEmpty(_EmailAddress) Then
            Try
                Dim bIsRegistered As Boolean = Await CheckLicenseDatabaseAccessAsync()
                tboCode.Text = _EmailAddress
                lblCode.Text = _cEmailAddress
                If bIsRegistered Then
                    cMessage = String.Format(_cMessageEmailAddressRegistered, _EmailAddress)
                    pMustLicenseBeChecked = False
                    _IsDemoLicense = False
                    pCheckedItem = _EmailAddress
                    pLicenseErrorMessage = Nothing
                    SetLicenseInformation()
                    WriteUserSettings()
                    _CloseForm = True
                Else
                    cMessage = _ErrorMessage
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try
        End If
        If Not String.IsNullOrEmpty(cMessage) Then
            MessageBox.Show(cMessage, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Function

    ''' <summary>
    ''' Looks the address up through _Lizenz.GetCustomer. An access error takes precedence over the
    ''' result; otherwise a found customer supplies name and city and makes the license Valid. It
    ''' returns True only for a found customer, and sets _OrderState and _ErrorMessage in every
    ''' branch so both the check path and the order path can read them.
    ''' </summary>
    Private Async Function CheckLicenseDatabaseAccessAsync() As Task(Of Boolean)

        Dim bIsOK As Boolean
        Dim Customer As clsLicense
        _ErrorMessage = Nothing
        With _Lizenz
            .EmailAddress = _EmailAddress
            Customer = Await .GetCustomer(_EmailAddress)
            If Not .IsAccessError Then
                If Customer IsNot Nothing Then
                    pLicenseeName = Customer.CustomerName
                    pLicenseeCity = Customer.City
                    pLicenseState = enLicenseState.Valid
                    pIsUserLicense = True
                    pLicenseErrorMessage = Nothing
                    bIsOK = True
                    _OrderState = enOrderState.EmailAddressAlreadyRegistered
                Else
                    pLicenseState = enLicenseState.NotValid
                    _OrderState = enOrderState.OK
                    _ErrorMessage = String.Format(_cMessageEmailAddressNotRegistered, _EmailAddress)
                End If
            Else
                _OrderState = enOrderState.NoDatabaseAccess
                _ErrorMessage = _cMessageNoDatabaseAccess
            End If
        End With
        Return bIsOK

    End Function

    ''' <summary>
    ''' Order-path variant that takes the address from Outlook only, without the Office account
    ''' fallback. The returned state is what CheckLicenseDatabaseAccessAsync stored, or
    ''' NoEmailAddress when Outlook gave no address.
    ''' </summary>
    Private Async Function CheckEMailAddressAndDatabaseAccessAsync() As Task(Of enOrderState)
        Dim Retouren As (cEmailAddress As String, IsLoaded As Boolean, IsAccessBlocked As Boolean) = GetEmailAddressFromOutlook(False)
        _EmailAddress = Retouren.cEmailAddress
        If Not String.IsNullOrEmpty(_EmailAddress) Then
            Dim bRet As Boolean = Await CheckLicenseDatabaseAccessAsync()
        Else
            _OrderState = enOrderState.NoEmailAddress
        End If
        Return _OrderState
    End Function

End Class
