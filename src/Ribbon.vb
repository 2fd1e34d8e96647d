Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Core

''' <summary>
''' ComVisible is needed because Office calls GetCustomUI and the callbacks below through COM. The
''' callbacks are found by the names given in the ribbon XML.
''' </summary>
<ComVisible(True)>
Public Class Ribbon
    Implements IRibbonExtensibility

    Private ribbon As IRibbonUI

    ''' <summary>
    ''' Subject templates for String.Format: {0} is the add-in version, {1} is pcApplication and {2}
    ''' is the email address.
    ''' </summary>
    Private _SubjectLicensePrefix As String = "Anfordern eines Lizenzschlüssels für die Version {0} des Word-Add-Ins {1} für den PC mit "
    Private _SubjectLicensePrefixEmail As String = "Bestellung einer Lizenz für die Version {0} des Word-Add-Ins {1} für die E-Mail-Adresse {2}"
    Private _SubjectLicensePrefixEmailWithoutAddress As String = "Bestellung einer Lizenz für die Version {0} des Word-Add-Ins {1}"
    ''' <summary>
    ''' Singular and plural wording, each ending in the marker held in _cPlaceholder.
    ''' </summary>
    Private _SubjectLicense As String = "der Kennung %"
    Private _SubjectLicenses As String = "den Kennungen %"
    Private Const _cPlaceholder As String = "%"
    Private Const _cEmailForLicence As String = "lizenz@beispielhaus.example"

    Public Sub New()
    End Sub

#Region "IRibbonExtensibility Members"

    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements IRibbonExtensibility.GetCustomUI
        Dim strReturn As String = String.Empty
        ' Any UI culture whose two-letter code is "de" (any case) gets the German ribbon XML.
        ' Every other culture gets the English one.
        If String.Compare(System.Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName, "de", True) = 0 Then
            strReturn = GetResourceText("Serienbrief_PDF.Ribbon.xml")
        Else
            strReturn = GetResourceText("Serienbrief_PDF.Ribbon_en.xml")
        End If

        Return strReturn
    End Function

#End Region

#Region "Menüband-Rückrufe"
    ' Erstellt Callback-Methoden hier. Weitere Informationen zum Hinzufügen von Rückrufmethoden finden Sie unter https://go.microsoft.com/fwlink/?LinkID=271226.

    Public Sub Ribbon_Load(ribbonUI As Microsoft.Office.Core.IRibbonUI)
        ribbon = ribbonUI
    End Sub

    Public Sub CreatePdf(ByVal control As Microsoft.Office.Core.IRibbonControl)
        'PDF-Datei erstellen
        Dim frmCreatePdf As New frmCreatePdf

        ' Only Demo and NotValid switch the PDF form to demo mode. Any other value, including the
        ' unassigned 0 the module field starts with, gives the full version.
        If pLicenseState = enLicenseState.Demo OrElse pLicenseState = enLicenseState.NotValid Then
            frmCreatePdf.IsDemoVersion = True
        Else
            frmCreatePdf.IsDemoVersion = False
        End If

        frmCreatePdf.ShowDialog()

        ' The form is disposed only after ShowDialog returns.
        frmCreatePdf.Dispose()
        frmCreatePdf = Nothing
    End Sub

    Public Sub InfoDokument(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Dim frmInfoDokument As New frmInfoDokument

        frmInfoDokument.ShowDialog()

        frmInfoDokument.Dispose()
    End Sub

    Public Sub StartInfo(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Dim frmInfo As New frmInfo
        ' Errors from showing the info form appear as a warning box and do not reach Office.
        Try
            With frmInfo
                .ShowDialog()
                .Dispose()
            End With

            frmInfo = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, pcApplication, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Public Sub EditLicense(ByVal control As Microsoft.Office.Core.IRibbonControl)
        'Lizenz editieren
        If pIsUserLicense Then
            ShowUserLicense()
        Else
            OpenFormLicense()
        End If
    End Sub

    Public Sub LoadTeamViewer(ByVal control As Microsoft.Office.Core.IRibbonControl)
        Try
            ' Opens the remote-support download page. Failures are reported in an information box
            ' only.
            clsFunctions.FollowHyperlink("https://get.teamviewer.com/beispielhaus-support")
        Catch Ex As Exception
            MessageBox.Show(Ex.Message, pcApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Public Function GetImage(ByVal control As Microsoft.Office.Core.IRibbonControl) As stdole.IPictureDisp
        ' return the image for the control
        Select Case control.Tag.ToLower
            Case "information2"
                Return clsPictureConverter.ImageToPictureDisp(My.Resources.information2)
            Case "pdf_32"
                Return clsPictureConverter.ImageToPictureDisp(My.Resources.pdf_32)
            Case "teamviewer"
                Return clsPictureConverter.ImageToPictureDisp(My.Resources.teamviewer_logo)
            Case Else
                Return Nothing
        End Select
    End Function

    Private Sub OpenFormLicense()
        Dim frmLizenz As New frmLizenz

        Try
            Dim strSubject As String

            With frmLizenz
                ' NewMail and DefaultEmailAddress are read after the modal dialog closes but
                ' before Dispose.
                .ShowDialog()

                ' Bestellung einer Lizenzenergänzung
                If .NewMail Then
                    strSubject = GetSubjectEmail(.DefaultEmailAddress)
                    CreateEmail(strSubject)
                End If

                .Dispose()
            End With

            frmLizenz = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, pcApplication, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Function GetSubject(lstMacAddresses As List(Of String)) As String
        ' Joins the entries with ", ", so ["A","B"] gives "A, B". An empty list returns Nothing
        ' rather than an empty string.
        Dim strReturn As String = Nothing

        For i As Integer = 0 To lstMacAddresses.Count - 1
            If i > 0 Then
                strReturn &= ", "
            End If
            strReturn &= lstMacAddresses(i)
        Next

        Return strReturn
    End Function

    Private Function GetSubjectEmail(EmailAddress As String) As String
        Dim strReturn As String

        strReturn = String.Format(_SubjectLicensePrefixEmail, My.Application.Info.Version.ToString, pcApplication, EmailAddress)

        Return strReturn
    End Function

    Private Function GetSubjectEmailWithoutAddress() As String
        Dim strReturn As String

        strReturn = String.Format(_SubjectLicensePrefixEmailWithoutAddress, My.Application.Info.Version.ToString, pcApplication)

        Return strReturn
    End Function

    Private Sub CreateEmail(Subject As String)
        Dim oOutlook As clsOutlook

        Try
            oOutlook = New clsOutlook
            ' The recipient is always _cEmailForLicence. Any failure ends in an information box
            ' and is not rethrown.
            oOutlook.Email = _cEmailForLicence
            oOutlook.Subject = Subject
            oOutlook.CreateNewMail(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, pcApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

    Private Sub ShowUserLicense()
        Dim frmLizenzUser As New frmLizenzUser
        Try
            Dim strSubject As String
            With frmLizenzUser
                ' The licensee fields come from the module-level licence globals before the dialog
                ' opens.
                .LicenseeName = pLicenseeName
                .LicenseeCity = pLicenseeCity
                .ShowDialog()

                ' Bestellung einer Lizenzenergänzung
                If .NewMail Then
                    strSubject = GetSubjectEmailWithoutAddress()
                    CreateEmailUserLicense(strSubject)
                ElseIf .CheckHardwareLicense Then
                    OpenFormLicense()
                End If
                .Dispose()
            End With

            frmLizenzUser = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message, pcApplication, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    Private Sub CreateEmailUserLicense(Subject As String)
        Dim oOutlook As clsOutlook

        Try
            oOutlook = New clsOutlook
            ' Same recipient and error handling as CreateEmail.
            oOutlook.Email = _cEmailForLicence
            oOutlook.Subject = Subject
            oOutlook.CreateNewMail(True)
        Catch ex As Exception
            MessageBox.Show(ex.Message, pcApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try
    End Sub

#End Region

#Region "Hilfsprogramme"

    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            ' Resource names are matched ordinal and case-insensitive. Using disposes the reader
            ' and its stream once the text has been read.
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd
                    End If
                End Using
            End If
        Next
        ' Nothing is returned when no embedded resource has the requested name.
        Return Nothing
    End Function

#End Region
End Class
