Imports Microsoft.Office.Interop

''' <summary>
''' Wraps one Outlook application object. The constructor connects to it, GetEmailAddress reads the
''' address of the first account, and CreateNewMail builds a message from the public properties,
''' optionally saves it, and then sends or shows it.
''' </summary>
Public Class clsOutlook

    Private _outlookApp As Microsoft.Office.Interop.Outlook.Application
    Private Const _cOutlookApplication As String = "Outlook.Application"
    ''' <summary>
    ''' Loaded from the resources when the instance is created, and used as the exception text when
    ''' no Outlook object can be obtained.
    ''' </summary>
    Private _cErrorNoOutlook As String = My.Resources.clsOutlookStrings._cErrorNoOutlook

    Public Property Email As String
    Public Property Subject As String
    Public Property BodyText As String
    Public Property Filename As String
    Public Property HtmlBody As String
    Public ReadOnly Property ErrorMessage As String

    Public Sub New()

        Try

            ' GetObject with no path attaches to an Outlook instance that is already running. If
            ' none is running it throws, which is ignored here so the next step can start a new
            ' one.
            _outlookApp = GetObject(Nothing, _cOutlookApplication)

        Catch ex As Exception

        End Try

        If _outlookApp Is Nothing Then

            Try

                _outlookApp = New Microsoft.Office.Interop.Outlook.Application

            Catch ex2 As Exception

            End Try

        End If

        ' Both attempts failed, so the object would be unusable. Throwing here means every
        ' instance that is constructed holds a non-Nothing _outlookApp.
        If _outlookApp Is Nothing Then

            Throw New Exception(_cErrorNoOutlook)

        End If

    End Sub

    Public Function GetEmailAddress() As String

        Dim strEmail As String = ""
        Dim oAccount As Microsoft.Office.Interop.Outlook.Account = Nothing
        Dim oStore As Microsoft.Office.Interop.Outlook.NameSpace = Nothing
        Dim strEmailTemp As String

        ' Any COM or lookup failure is swallowed, so the result is whatever strEmail held at that
        ' point, which may be an unvalidated display name or an empty string.
        Try

            oStore = _outlookApp.Session

            ' Only the first account is considered; with no accounts the method returns an empty
            ' string.
            If oStore.Accounts.Count >= 1 Then

                oAccount = oStore.Accounts.Item(1)

                ' Three sources are tried in turn: SmtpAddress, the account DisplayName and the
                ' default store DisplayName. Each is tried first as it is and then through
                ' GetEmailAddressFromExpression, and the first valid result wins. If none is
                ' valid, SmtpAddress is returned unchecked.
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
        End Try

        Return strEmail

    End Function

    ''' <summary>
    ''' Maps the account type to a readable name. olOtherAccount and any value not listed both give
    ''' the cUnknown resource string.
    ''' </summary>
    Public Function AccountTypeToString(ByVal AccountType As Outlook.OlAccountType) As String

        Dim StrReturn As String = Nothing
        Dim strUnknown As String = My.Resources.clsOutlookStrings.cUnknown

        Select Case AccountType
            Case Microsoft.Office.Interop.Outlook.OlAccountType.olEas
                StrReturn = "Exchange Active Sync (EAS)"
            Case Microsoft.Office.Interop.Outlook.OlAccountType.olExchange
                StrReturn = "Exchange"
            Case Microsoft.Office.Interop.Outlook.OlAccountType.olHttp
                StrReturn = "HTTP"
            Case Microsoft.Office.Interop.Outlook.OlAccountType.olImap
                StrReturn = "IMAP"
            Case Microsoft.Office.Interop.Outlook.OlAccountType.olPop3
                StrReturn = "POP3"
            Case Microsoft.Office.Interop.Outlook.OlAccountType.olOtherAccount
                StrReturn = strUnknown
            Case Else
                StrReturn = strUnknown
        End Select

        Return StrReturn

    End Function

    Public Sub CreateNewMail(Optional ByVal OnlyDisplaying As Boolean = False)

        Try

            Dim mail As Microsoft.Office.Interop.Outlook.MailItem
            mail = _outlookApp.CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olMailItem)

            mail.To = _Email
            mail.Subject = _Subject
            ' HtmlBody takes precedence, and BodyText is ignored whenever it is set. When both are
            ' Nothing the body is left unset.
            If _HtmlBody IsNot Nothing Then
                mail.HTMLBody = _HtmlBody
            ElseIf _BodyText IsNot Nothing Then
                mail.Body = _BodyText
            End If

            If Not String.IsNullOrEmpty(Filename) Then
                ' When Filename is set, a copy of the message is written there in HTML format
                ' before it is sent or shown.
                mail.SaveAs(Filename, Microsoft.Office.Interop.Outlook.OlSaveAsType.olHTML)
            End If

            If Not OnlyDisplaying Then
                mail.Send()
            Else
                mail.Display()
            End If

            mail = Nothing

        Catch ex As Exception

            ' Callers receive a plain Exception carrying only the original message, not its type
            ' or stack trace.
            Throw New Exception(ex.Message)

        End Try

    End Sub

End Class
