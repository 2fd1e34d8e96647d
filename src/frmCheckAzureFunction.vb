''' <summary>
''' Shows what the online licence register answers for one e-mail address (Ctrl+P in frmLizenz and
''' frmLizenzUser). The caller sets Email before ShowDialog; the check itself runs on btnCheck.
''' </summary>
Public Class frmCheckAzureFunction

    Public Property Email As String

    Private Sub frmCheckAzureFunction_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        tboEmail.Text = Email
    End Sub

    ''' <summary>
    ''' A found customer fills name, city and version; no customer shows the register's message.
    ''' Any exception from the lookup is shown in a message box.
    ''' </summary>
    Private Async Sub btnCheck_Click(sender As Object, e As EventArgs) Handles btnCheck.Click
        Dim objCheckLicense As New clsCheckLicense
        Dim Customer As clsLicense

        If String.IsNullOrWhiteSpace(tboEmail.Text) Then
            tboEmail.Focus()
            Return
        End If

        tboCustomerName.Text = Nothing
        tboCity.Text = Nothing
        tboVersion.Text = Nothing
        tboMessage.Text = Nothing
        btnCheck.Enabled = False
        Me.Cursor = Cursors.WaitCursor

        Try
            Customer = Await objCheckLicense.GetCustomer(tboEmail.Text.Trim)

            If Customer IsNot Nothing Then
                tboCustomerName.Text = Customer.CustomerName
                tboCity.Text = Customer.City
                tboVersion.Text = Customer.Version
            Else
                tboMessage.Text = objCheckLicense.ErrorMessage
            End If

        Catch ex As Exception
            tboMessage.Text = ex.Message
            MessageBox.Show(ex.Message, pcApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Me.Cursor = Cursors.Default
            btnCheck.Enabled = True
        End Try
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
