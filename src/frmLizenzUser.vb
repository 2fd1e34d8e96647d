''' <summary>
''' Shown as a dialog. The caller sets LicenseeName and LicenseeCity before showing it, then reads
''' NewMail and CheckHardwareLicense after it closes to decide what to do next.
''' </summary>
Public Class frmLizenzUser
    Private _IsDemoLicense As Boolean = False
    ''' <summary>
    ''' Resource text shown in the licensee box instead of a name whenever the licence state is not
    ''' valid.
    ''' </summary>
    Private _cDemo As String = My.Resources.frmLizenzUserStrings.cDemo
    Private _Lizenz As clsCheckLicense
    Private _cErrorHardwareInfo As String = My.Resources.frmLizenzUserStrings.cErrorHardwareInfo
    Private _cKeyAlreadyExists As String = My.Resources.frmLizenzUserStrings.cKeyAlreadyExists
    ''' <summary>
    ''' Filled only through the write-only properties below. CheckLicense reads them during Load, so
    ''' they must be set before the form is shown or the boxes stay empty.
    ''' </summary>
    Private _LicenseeName As String
    Private _LicenseeCity As String
    ''' <summary>
    ''' Becomes True only when the order button is pressed while the licence is not valid. The form
    ''' closes right after, so the caller acts on it.
    ''' </summary>
    Private _NewMail As Boolean
    ''' <summary>
    ''' Becomes True from the hardware button or the Backspace key, in both cases just before the
    ''' form closes.
    ''' </summary>
    Private _CheckHardwareLicense As Boolean

    Public WriteOnly Property LicenseeName() As String
        Set(ByVal Value As String)
            _LicenseeName = Value
        End Set
    End Property
    Public WriteOnly Property LicenseeCity() As String
        Set(ByVal Value As String)
            _LicenseeCity = Value
        End Set
    End Property
    ''' <summary>
    ''' Read after the dialog has closed. False means the user did not ask to request a licence.
    ''' </summary>
    Public ReadOnly Property NewMail() As Boolean
        Get
            Return _NewMail
        End Get
    End Property
    Public ReadOnly Property CheckHardwareLicense() As Boolean
        Get
            Return _CheckHardwareLicense
        End Get
    End Property
    ''' <summary>
    ''' Fills the email box first, so the address shows in both valid and demo states. Then
    ''' pLicenseState alone picks between showing the licensee data and showing the demo text with
    ''' the demo box ticked. Errors are shown in a message box rather than passed to Load.
    ''' </summary>
    Private Function CheckLicense() As Boolean
        Dim bRC As Boolean = True
        Try
            tboEmailAddress.Text = GetEmailAddress()

            If pLicenseState = enLicenseState.Valid Then
                chkGueltig.Checked = True
                chkDemo.Checked = False
                tboLizenznehmer.Text = _LicenseeName
                tboOrt.Text = _LicenseeCity
                ' Ordering is switched off only for a valid licence. In the demo branch the button
                ' and the city box keep their designer state.
                btnOrder.Enabled = False
            Else
                chkGueltig.Checked = False
                chkDemo.Checked = True
                tboLizenznehmer.Text = _cDemo
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return bRC
    End Function

    ''' <summary>
    ''' A new clsOutlook is created on every call. Nothing is kept between calls.
    ''' </summary>
    Private Function GetEmailAddress() As String
        Dim outlook As New clsOutlook

        Return outlook.GetEmailAddress()
    End Function

    Private Sub ValidateTextboxOnInteger(tbo As TextBox, e As System.ComponentModel.CancelEventArgs, Mandatory As Boolean)
        Dim iWert As Integer
        Dim cMeldung As String = My.Resources.frmLizenzUserStrings.cMeldung
        Dim bRC As Boolean = True

        If tbo.TextLength > 0 AndAlso IsNumeric(tbo.Text) Then
            If Not Integer.TryParse(tbo.Text, iWert) OrElse iWert <= 0 Then
                bRC = False
            End If
        ElseIf Mandatory = True Then
            bRC = False
        End If

        If bRC = False Then
            tbo.SelectAll()
            MessageBox.Show(cMeldung, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            e.Cancel = True
        End If
    End Sub

    Private Sub SetNewLicenseInformation()
        pLicenseInfo = _Lizenz.LicenseInfo
        pLicenseState = enLicenseState.Valid
    End Sub


    Private Sub OpenFormHardwareLicense()
        Dim Form As New frmLizenz

        Me.Close()
        Form.ShowDialog()
        Form.Dispose()
    End Sub

    ''' <summary>
    ''' The online check needs an address, so an empty email box gives an error message and no form
    ''' opens.
    ''' </summary>
    Private Sub CheckAzureFunction()
        Dim cNoEmail As String = My.Resources.frmLizenzUserStrings.cMessageNoEmail

        If tboEmailAddress.TextLength > 0 Then
            Dim form As New frmCheckAzureFunction
            form.Email = tboEmailAddress.Text
            form.ShowDialog()
            form.Dispose()
        Else
            MessageBox.Show(cNoEmail, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    Private Sub frmLizenzUser_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        Try
            CheckLicense()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnOrder_Click(sender As System.Object, e As System.EventArgs) Handles btnOrder.Click
        ' The flag is set before Close so the caller can read it once ShowDialog returns.
        If pLicenseState <> enLicenseState.Valid Then
            Try
                _NewMail = True
                Me.Close()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            MessageBox.Show(_cKeyAlreadyExists, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub btnCheckHardwareLicense_Click(sender As System.Object, e As System.EventArgs) Handles btnCheckHardwareLicense.Click
        _CheckHardwareLicense = True
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub tboLizenznehmer_Validated(sender As System.Object, e As System.EventArgs) Handles tboLizenznehmer.Validated
        _IsDemoLicense = If(String.Compare(tboLizenznehmer.Text, _cDemo) = 0, True, False)
    End Sub

    ''' <summary>
    ''' Leaves the caret at the start with nothing selected, so focusing the read-only box does not
    ''' highlight its text.
    ''' </summary>
    Private Sub tboLizenznehmer_Enter(sender As System.Object, e As System.EventArgs) Handles tboLizenznehmer.Enter
        With tboLizenznehmer
            .SelectionLength = 0
            .SelectionStart = 0
        End With
    End Sub
    ''' <summary>
    ''' KeyPreview is set on the form, so these keys arrive here before the focused control sees
    ''' them. Setting e.Handled stops them going on. Backspace acts like the hardware button, and
    ''' ChrW(16) opens the online email check without closing the dialog.
    ''' </summary>
    Private Sub frmBriefkopf_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        If e.KeyChar = ControlChars.Back Then
            e.Handled = True

            _CheckHardwareLicense = True
            Me.Close()
        ElseIf e.KeyChar = Microsoft.VisualBasic.ChrW(16) Then
            e.Handled = True

            CheckAzureFunction()
        End If

    End Sub
End Class
