Option Strict On
Option Explicit On

''' <summary>
''' Opens a new e-mail by building a mailto link from EmailAddress and Subject and handing it to
''' clsFunctions.FollowHyperlink.
''' </summary>
Public Class clsEmailClient
    Public Property EmailAddress As String
    Public Property Subject As String

    Public Sub CreateEmail()
        Try
            Dim cHyperlink As String = String.Format("mailto:{0}?Subject={1}", EmailAddress, Uri.EscapeDataString(Subject))

            clsFunctions.FollowHyperlink(cHyperlink)

        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
