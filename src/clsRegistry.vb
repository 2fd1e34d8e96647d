Imports Microsoft.Win32

''' <summary>
''' Reads and writes values below HKEY_CURRENT_USER. GetRegistryValue and GetRegistryValues take the
''' path as an argument, while the other methods use the SubKey property, which must be set first.
''' </summary>
Public Class clsRegistry

    Private _SubKey As String

    Public Property SubKey As String
        Get
            Return _SubKey
        End Get
        Set(value As String)
            _SubKey = value
        End Set
    End Property

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Returns String.Empty when the key does not exist, when the value is absent (GetValue then
    ''' gives its default String.Empty) or when anything fails. Non-string values come back as
    ''' their ToString text.
    ''' </summary>
    Public Function GetRegistryValue(ByVal SubKeyName As String, ByVal key As String) As String

        'Registy-Eintrag lesen
        Dim objKey As RegistryKey
        Dim strValue As String = String.Empty

        Try

            objKey = Registry.CurrentUser.OpenSubKey(SubKeyName)
            If objKey IsNot Nothing Then
                strValue = objKey.GetValue(key, String.Empty).ToString
                If strValue Is Nothing Then
                    strValue = String.Empty
                End If
            Else
                strValue = String.Empty
            End If

            If objKey IsNot Nothing Then
                objKey.Close()
            End If

        Catch ex As Exception

        End Try

        Return strValue

    End Function

    ''' <summary>
    ''' Returns the value names of the key, or Nothing when the key is missing or cannot be opened.
    ''' Callers must therefore test for Nothing and not only for an empty array.
    ''' </summary>
    Public Function GetRegistryValues(ByVal SubKeyName As String) As String()

        'Registy-Einträge lesen
        Dim objKey As RegistryKey
        Dim strValues() As String = Nothing

        Try

            objKey = Registry.CurrentUser.OpenSubKey(SubKeyName)
            If objKey IsNot Nothing Then
                strValues = objKey.GetValueNames
            End If

            If objKey IsNot Nothing Then
                objKey.Close()
            End If

        Catch ex As Exception

        End Try

        Return strValues

    End Function

    ''' <summary>
    ''' Works like GetRegistryValues but lists the subkey names of SubKey. It returns Nothing when
    ''' SubKey is unset or the key is missing.
    ''' </summary>
    Public Function GetRegistryKeys() As String()

        'Registy-Einträge lesen
        Dim objKey As RegistryKey
        Dim strValues() As String = Nothing

        Try

            objKey = Registry.CurrentUser.OpenSubKey(_SubKey)
            If objKey IsNot Nothing Then
                strValues = objKey.GetSubKeyNames
            End If

            If objKey IsNot Nothing Then
                objKey.Close()
            End If

        Catch ex As Exception

        End Try

        Return strValues

    End Function

    ''' <summary>
    ''' Opens the key writable and removes the value. A missing key or value is skipped, and any
    ''' other failure is swallowed, so the result is True every time.
    ''' </summary>
    Public Function DeleteRegistryValue(ByVal key As String) As Boolean

        'Registy-Eintrag löschen
        Try

            Dim objKey As RegistryKey = Registry.CurrentUser.OpenSubKey(_SubKey, True)
            If objKey IsNot Nothing Then
                objKey.DeleteValue(key, False)
                objKey.Close()
            End If

        Catch ex As Exception
        End Try

        Return True

    End Function

    Public Function CreateRegistryKey(keyName As String,
                                  keyValue As String) As Boolean

        'Registy-Eintrag erstellen
        Dim objKey As RegistryKey = Nothing
        CreateRegistryKey = False

        ' Every catch throws a new exception without the original message or inner exception. The
        ' caller sees only the exception type, or a bare Exception for access and other errors.
        Try

            ' Despite the method name, this writes a string value into the existing SubKey and
            ' does not create a key. OpenSubKey returns Nothing for a missing key, and the
            ' resulting error leaves through the general catch as a plain Exception.
            objKey = Registry.CurrentUser.OpenSubKey(_SubKey, True)
            objKey.SetValue(keyName, keyValue)
            CreateRegistryKey = True

        Catch objException As System.Security.SecurityException
            'Insufficient permissions to modify the registry key.
            Throw New System.Security.SecurityException
        Catch objException As ArgumentException
            'The name of one of the child subkeys is identical on the
            '    case-insensitive comparison.
            'This level of the key hierarchy has already been set to be
            '    persisted when its last child was closed.
            Throw New ArgumentException
        Catch objException As ObjectDisposedException
            'The RegistryKey is closed (closed keys cannot be accessed).
            Throw New ObjectDisposedException(objKey.ToString)
        Catch objException As UnauthorizedAccessException
            'The user does not have the permissions required to create
            '    the registry key.
            Throw New Exception
        Catch objException As Exception
            'Some other exception has been raised. Throw a general
            '    exception back to the caller.
            Throw New Exception
        Finally
            If objKey IsNot Nothing Then
                objKey.Close()
            End If
        End Try

    End Function

End Class
