Imports System.Windows.Forms

Public Class frmInfo

  ''' <summary>
  ''' Prefixes joined to the link label text so that Process.Start hands the address to the default
  ''' browser or mail program; the label text must not carry its own prefix, or it would be doubled.
  ''' </summary>
  Const mcHttp = "http://"
  Const mcMailto = "mailto:"

  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    Me.Close()
  End Sub

  Private Sub llbHomepage_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbHomepage.LinkClicked
    LinkClicked(mcHttp & llbHomepage.Text)
  End Sub

  Private Sub LinkClicked(ByVal Link As String)
    ' Any failure to start the program is caught and shown in a message box, so the dialog stays
    ' open.
    Try
      System.Diagnostics.Process.Start(Link)
    Catch ex As Exception
      MessageBox.Show(ex.Message, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try
  End Sub

  Private Sub llbEmail_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbEmail.LinkClicked
    LinkClicked(mcMailto & llbEmail.Text)
  End Sub

  Private Sub frmInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    lblVersion.Text = "SerienbriefPDF Vers. " & My.Application.Info.Version.ToString

  End Sub

End Class
