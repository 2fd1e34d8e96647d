Imports Microsoft.Office.Interop

''' <summary>
''' Works like clsOutlook but never starts Outlook: it only attaches to an instance that is already
''' running, and it records when reading the account address is refused.
''' </summary>
Public Class clsOutlookBestellung

    Private _outlookApp As Microsoft.Office.Interop.Outlook.Application
    Private Const _cOutlookApplication As String = "Outlook.Application"

    ''' <summary>
    ''' Stays False until a GetEmailAddress call fails with the matching HResult, and is never reset
    ''' afterwards.
    ''' </summary>
    Private _IsOutlookAccessBlocked As Boolean
    Public ReadOnly Property IsOutlookAccessBlocked As Boolean
        Get
            Return _IsOutlookAccessBlocked
        End Get
    End Property

    ''' <summary>
    ''' Must run before GetEmailAddress, because it is the only place _outlookApp is set. It returns
    ''' False when no running Outlook instance is found, and _outlookApp then keeps its earlier
    ''' value.
    ''' </summary>
    Public Function IsOutlookLoaded() As Boolean

        Dim _blnReturn As Boolean

        Try

            _outlookApp = GetObject(Nothing, _cOutlookApplication)
            _blnReturn = True

        Catch ex As Exception

        End Try

        Return _blnReturn

    End Function

    ''' <summary>
    ''' Follows the same three-source cascade as clsOutlook.GetEmailAddress. Without a prior
    ''' successful IsOutlookLoaded, _outlookApp is Nothing, the first access fails inside the Try,
    ''' and an empty string is returned.
    ''' </summary>
    Public Function GetEmailAddress() As String

        Dim strEmail As String = ""
        Dim oAccount As Microsoft.Office.Interop.Outlook.Account = Nothing
        Dim oStore As Microsoft.Office.Interop.Outlook.NameSpace = Nothing
        Dim strEmailTemp As String

        Try

            oStore = _outlookApp.Session

            ' With no accounts the method returns an empty string and the blocked flag stays as it
            ' was.
            If oStore.Accounts.Count >= 1 Then

                oAccount = oStore.Accounts.Item(1)

                strEmail = oAccount.SmtpAddress
                If Not clsFunctions.IsEmailAddressOK(strEmail) Then

                    strEmailTemp = clsFunctions.GetEmailAddressFromExpression(strEmail)
                    If Not clsFunctions.IsEmailAddressOK(strEmailTemp) Then

                        strEmail = oAccount.DisplayName
                        If Not clsFunctions.IsEmailAddressOK(strEmail) Then

                            strEmailTemp = clsFunctions.GetEmailAddressFromExpression(strEmail)
                            If Not clsFunctions.IsEmailAddressOK(strEmailTemp) Then

                                strEmail = oStore.DefaultStore.DisplayName
                                If Not clsFunctions.IsEmailAddressOK(strEmail) Then

                                    strEmailTemp = clsFunctions.GetEmailAddressFromExpression(strEmail)
                                    If Not clsFunctions.IsEmailAddressOK(strEmailTemp) Then

                                        strEmail = oAccount.SmtpAddress

                                    Else

                                        strEmail = strEmailTemp

                                    End If

                                End If

                            Else

                                strEmail = strEmailTemp

                            End If

                        End If

                    Else

                        strEmail = strEmailTemp

                    End If

                End If

                oAccount = Nothing
                oStore = Nothing

            End If

        Catch ex As Exception
            ' Only a failure with this specific HResult marks access as blocked. Other errors
            ' leave the flag unchanged and return the address gathered so far.
            If ex.HResult = -2147467260 Then
                _IsOutlookAccessBlocked = True
            End If
        End Try

        Return strEmail

    End Function

End Class
