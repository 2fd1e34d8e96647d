Imports Microsoft.Win32

''' <summary>
''' Reads the e-mail address of the signed-in Office account from the current user's registry in two
''' steps. First it reads a user ID from the AutoProvisioning key, then the EmailAddress value under
''' the Identities subkey named by that ID.
''' </summary>
Public Class clsOfficeIdentity

    'Registry-Key
    Private Const _cSubKeyNameAutoProvisioningOffice15 As String = "Software\Microsoft\Office\15.0\Common\AutoProvisioning"
    Private Const _cSubKeyNameAutoProvisioningOffice16 As String = "Software\Microsoft\Office\16.0\Common\AutoProvisioning"
    Private Const _cSubKeyNameUserId As String = "UserId"
    Private Const _cKeyNameEmailAddress As String = "EmailAddress"

    'Identity
    Private Const _cSubKeyNAmeIdentityOffice15 As String = "SOFTWARE\Microsoft\Office\15.0\Common\Identity\Identities\"
    ''' <summary>
    ''' Both Identities paths end in a backslash because the user ID is appended directly to form
    ''' the full subkey name.
    ''' </summary>
    Private Const _cSubKeyNAmeIdentityOffice16 As String = "SOFTWARE\Microsoft\Office\16.0\Common\Identity\Identities\"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Example: with Word version "16.0" the UserId value is read from the 16.0 AutoProvisioning
    ''' key, and a value U then leads to the EmailAddress value under
    ''' ...\16.0\Common\Identity\Identities\U. The result is Nothing when no user ID is found, and
    ''' an empty string when the identity key or value cannot be read.
    ''' </summary>
    Public Function GetEmailAddressFromOfficeAccount() As String

        Dim strEmailAddress As String = Nothing
        Dim strUserIdAutoProvisioning As String
        Dim strWordVersion As String
        Dim strSubKeyNameIdentity As String
        Dim strSubKeyNameAutoProvisioning As String

        strWordVersion = clsFunctions.GetVersionOfWord
        strSubKeyNameAutoProvisioning = GetSubKeyNameAutoProvisioning(strWordVersion)
        strUserIdAutoProvisioning = GetUserIdAutoProvisioning(strSubKeyNameAutoProvisioning, _cSubKeyNameUserId)

        ' The identity lookup needs the user ID, so an empty or missing ID skips it and the
        ' address stays Nothing.
        If Not String.IsNullOrEmpty(strUserIdAutoProvisioning) Then
            strSubKeyNameIdentity = GetSubKeyNameIdentity(strWordVersion)
            strEmailAddress = GetEmailAddressFromCurrentUSerId(strSubKeyNameIdentity & strUserIdAutoProvisioning, _cKeyNameEmailAddress)
        End If

        Return strEmailAddress

    End Function

    Private Function GetUserIdAutoProvisioning(ByVal SubKeyNameAutoProvisioning As String, ByVal SubKeyNameUserId As String) As String

        Dim objRegisty As New clsRegistry With {.SubKey = SubKeyNameAutoProvisioning}
        Dim strUserIdAutoProvisioning As String

        strUserIdAutoProvisioning = objRegisty.GetRegistryValue(SubKeyNameAutoProvisioning, SubKeyNameUserId)
        Return strUserIdAutoProvisioning

    End Function

    Private Function GetSubKeyNameAutoProvisioning(ByVal WordVersion As String) As String

        Dim StrReturn As String = Nothing

        Select Case WordVersion

            Case "15.0"
                StrReturn = _cSubKeyNameAutoProvisioningOffice15

            Case "16.0"
                StrReturn = _cSubKeyNameAutoProvisioningOffice16

            ' Any version string other than "15.0", including Nothing or an unknown one, falls
            ' back to the 16.0 path.
            Case Else
                StrReturn = _cSubKeyNameAutoProvisioningOffice16

        End Select

        Return StrReturn

    End Function

    Private Function GetSubKeyNameIdentity(ByVal WordVersion As String) As String

        Dim StrReturn As String = Nothing

        Select Case WordVersion

            Case "15.0"
                StrReturn = _cSubKeyNAmeIdentityOffice15

            Case "16.0"
                StrReturn = _cSubKeyNAmeIdentityOffice16

            Case Else
                StrReturn = _cSubKeyNAmeIdentityOffice16

        End Select

        Return StrReturn

    End Function

    ''' <summary>
    ''' Opens the combined path as a single subkey under HKEY_CURRENT_USER; GetRegistryValue turns
    ''' any failure into an empty string.
    ''' </summary>
    Private Function GetEmailAddressFromCurrentUSerId(ByVal SubKeyNameUserId As String, ByVal KeyName As String) As String

        Dim objRegisty As New clsRegistry
        Dim strEmailAddress As String

        strEmailAddress = objRegisty.GetRegistryValue(SubKeyNameUserId, KeyName)
        Return strEmailAddress

    End Function

End Class
