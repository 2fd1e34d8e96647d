' Stand-in for Microsoft Outlook (Microsoft.Office.Interop.Outlook): no COM and no Outlook here.
' The account's address comes from the environment variable SERIENBRIEFPDF_OUTLOOK_ACCOUNT; Outlook
' counts as running when it is set (GetObject finds it), and without it there is no account.
' Display and Send print the mail (to, subject, body) to standard output; SaveAs writes it as text
' (as HTML for olHTML).
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlItemType
        olMailItem = 0
    End Enum

    Public Enum OlAccountType
        olExchange = 0
        olImap = 1
        olPop3 = 2
        olHttp = 3
        olEas = 4
        olOtherAccount = 5
    End Enum

    Public Enum OlSaveAsType
        olHTML = 5
    End Enum

    <ProgId("Outlook.Application")>
    Public Class Application

        Friend Const AccountVariable As String = "SERIENBRIEFPDF_OUTLOOK_ACCOUNT"

        Private Shared _running As Application
        Private ReadOnly _session As [NameSpace]

        Public Sub New()
            _session = New [NameSpace](Environment.GetEnvironmentVariable(AccountVariable))
        End Sub

        ''' <summary>The running Outlook (what GetObject finds), or Nothing when the setting is not set.</summary>
        Friend Shared Function GetRunning() As Application
            If String.IsNullOrEmpty(Environment.GetEnvironmentVariable(AccountVariable)) Then
                Return Nothing
            End If
            If _running Is Nothing Then
                _running = New Application
            End If
            Return _running
        End Function

        Public ReadOnly Property Session As [NameSpace]
            Get
                Return _session
            End Get
        End Property

        Public Function CreateItem(ItemType As OlItemType) As Object
            ' This stub only makes mail items; Outlook's CreateItem also makes appointments,
            ' contacts, tasks and other item types.
            If ItemType <> OlItemType.olMailItem Then
                Throw New NotSupportedException("Only mail items can be created.")
            End If
            Return New MailItem()
        End Function

    End Class

    Public Class [NameSpace]

        Private ReadOnly _accounts As Accounts
        Private ReadOnly _defaultStore As Store

        Friend Sub New(Address As String)
            _accounts = New Accounts
            If Not String.IsNullOrEmpty(Address) Then
                _accounts.Add(New Account(Address))
                _defaultStore = New Store(Address)
            End If
        End Sub

        Public ReadOnly Property Accounts As Accounts
            Get
                Return _accounts
            End Get
        End Property

        Public ReadOnly Property DefaultStore As Store
            Get
                If _defaultStore Is Nothing Then
                    Throw New COMException("There is no default store: no account is set up.")
                End If
                Return _defaultStore
            End Get
        End Property

    End Class

    Public Class Accounts

        Private ReadOnly _items As New List(Of Account)

        Friend Sub Add(Item As Account)
            _items.Add(Item)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>One-based, as in Outlook.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Account
            Get
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _items.Count Then
                    Throw New COMException("Array index out of bounds.")
                End If
                Return _items(i - 1)
            End Get
        End Property

    End Class

    Public Class Account

        Private ReadOnly _address As String

        Friend Sub New(Address As String)
            _address = Address
        End Sub

        Public ReadOnly Property SmtpAddress As String
            Get
                Return _address
            End Get
        End Property

        ''' <summary>Outlook names an account after its address when it is set up.</summary>
        Public ReadOnly Property DisplayName As String
            Get
                Return _address
            End Get
        End Property

    End Class

    Public Class Store

        Private ReadOnly _displayName As String

        Friend Sub New(DisplayName As String)
            _displayName = DisplayName
        End Sub

        Public ReadOnly Property DisplayName As String
            Get
                Return _displayName
            End Get
        End Property

    End Class

    Public Class MailItem

        Public Property [To] As String
        Public Property Subject As String
        Public Property Body As String
        Public Property HTMLBody As String

        Private Function GetText() As String
            Dim text As New StringBuilder
            text.AppendLine("To: " & [To])
            text.AppendLine("Subject: " & Subject)
            text.AppendLine()
            If Not String.IsNullOrEmpty(HTMLBody) Then
                text.AppendLine(HTMLBody)
            Else
                text.AppendLine(Body)
            End If
            Return text.ToString()
        End Function

        Public Sub SaveAs(Path As String, Optional Type As Object = Nothing)
            Dim text As String
            ' Without a Type, this stub writes plain text, where Outlook saves the item in its own
            ' .msg format.
            If Type IsNot Nothing AndAlso CInt(Type) = OlSaveAsType.olHTML Then
                Dim html As String = HTMLBody
                If String.IsNullOrEmpty(html) Then
                    html = "<pre>" & System.Net.WebUtility.HtmlEncode(Body) & "</pre>"
                End If
                text = "<html><body><p>To: " & System.Net.WebUtility.HtmlEncode([To]) & "<br>Subject: " &
                    System.Net.WebUtility.HtmlEncode(Subject) & "</p>" & html & "</body></html>"
            Else
                text = GetText()
            End If
            File.WriteAllText(Path, text, Encoding.UTF8)
        End Sub

        Public Sub Send()
            ' Nothing is sent: this stub only prints the mail, where Outlook queues it for
            ' delivery through the account.
            Console.Out.Write("[Outlook] Send" & Environment.NewLine & GetText())
            Console.Out.Flush()
        End Sub

        Public Sub Display(Optional Modal As Object = Nothing)
            ' No window opens and Modal is ignored; Outlook shows the mail in an inspector window,
            ' modally when Modal is True.
            Console.Out.Write("[Outlook] Display" & Environment.NewLine & GetText())
            Console.Out.Flush()
        End Sub

    End Class

End Namespace
