Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' The next-check date of a user licence in the encrypted form kept in the user settings.
''' GenerateNextCheckDate encrypts the check string of clsFunctions.GetNextCheckString (check number
''' followed by the date) for CheckDate. DecryptNextCheckDate turns EncryptedDate back into a date
''' text (yyyy-MM-dd) when the check number fits the date, and returns Nothing for any other text.
''' </summary>
Public Class clsCheckDate
    Private Const _cPassword As String = "YOUR_CHECK_DATE_PASSWORD"
    Private Const _cDateFormat As String = "yyyyMMdd"
    Private ReadOnly _SaltBytes() As Byte = New Byte() {0, 0, 0, 0, 0, 0, 0, 0}

    Public Property CheckDate As Date
    Public Property EncryptedDate As String

    Public Function GenerateNextCheckDate() As String
        Dim bytesToBeEncrypted() As Byte = Encoding.UTF8.GetBytes(clsFunctions.GetNextCheckString(CheckDate))

        EncryptedDate = Convert.ToBase64String(clsCheckLicense.AES_Encrypt(bytesToBeEncrypted, GetPasswordBytes(), _SaltBytes))
        Return EncryptedDate
    End Function

    Public Function DecryptNextCheckDate() As String
        Dim sCheckString As String
        Dim dNextCheck As Date

        Try
            sCheckString = Encoding.UTF8.GetString(AES_Decrypt(Convert.FromBase64String(EncryptedDate), GetPasswordBytes(), _SaltBytes))
        Catch ex As Exception
            Return Nothing
        End Try

        ' The check number in front must be the one clsFunctions computes for the date behind it.
        If sCheckString.Length >= 10 AndAlso Date.TryParseExact(sCheckString.Substring(sCheckString.Length - 8), _cDateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dNextCheck) Then
            If String.Compare(clsFunctions.GetNextCheckString(dNextCheck), sCheckString, False) = 0 Then
                Return dNextCheck.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            End If
        End If

        Return Nothing
    End Function

    Private Function GetPasswordBytes() As Byte()
        Return SHA256.Create.ComputeHash(Encoding.UTF8.GetBytes(_cPassword))
    End Function

    ''' <summary>
    ''' Reverses clsCheckLicense.AES_Encrypt with the same key derivation.
    ''' </summary>
    Private Function AES_Decrypt(ByVal bytesToBeDecrypted() As Byte, ByVal passwordBytes() As Byte, SaltBytes() As Byte) As Byte()
        Using ms As New MemoryStream()
            Using AES As New RijndaelManaged
                AES.KeySize = 256
                AES.BlockSize = 128

                Dim key As New Rfc2898DeriveBytes(passwordBytes, SaltBytes, 1000)

                AES.Key = key.GetBytes(AES.KeySize \ 8)
                AES.IV = key.GetBytes(AES.BlockSize \ 8)
                AES.Mode = CipherMode.CBC

                Using cs As New CryptoStream(ms, AES.CreateDecryptor(), CryptoStreamMode.Write)
                    cs.Write(bytesToBeDecrypted, 0, bytesToBeDecrypted.Length)
                    cs.Close()
                End Using

                Return ms.ToArray()
            End Using
        End Using
    End Function
End Class
