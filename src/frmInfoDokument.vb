''' <summary>
''' Read-only info dialog whose text boxes are filled once during Load and not refreshed afterwards.
''' </summary>
Public Class frmInfoDokument
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Document details are only read when Word has at least one open document; otherwise only the
    ''' name box gets the no-document text and the other document and mail-merge boxes stay empty.
    ''' </summary>
    Private Sub frmInfoDokument_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim NoDoc As String = My.Resources.frmInfoDokumentStrings.cNoDocument

        If Globals.ThisAddIn.Application.Documents.Count > 0 Then
            GetInfoAktuellesDokument()
        Else
            tboDokumentname.Text = NoDoc

        End If
        ' The add-in info is filled whether or not a document is open.
        GetInfoAddIn()

    End Sub



    Private Sub GetInfoAktuellesDokument()
        Try

            Dim doc As Microsoft.Office.Interop.Word.Document = Globals.ThisAddIn.Application.ActiveDocument
            With New clsInfoDocument

                .doc = doc

                ' All Get calls run before any property is read below.
                .GetAttachedTemplateInfo()
                .GetDocumentInfo()
                .GetMailMergeInfo()
                .GetCountPages()
                .GetCountSections()

                tboDokumentname.Text = .DocumentName
                tboDokumentvorlage.Text = .AttachedTemplate
                tboDokumenttyp.Text = .DocumentType
                tboCountPages.Text = .CountPages.ToString
                tboCountSections.Text = .CountSections.ToString


                tboDatenquelle.Text = .Datasource
                tboDatenquellentyp.Text = .DatasourceType
                tboVerbindung.Text = .DatasourceConnectionString
                tboAbfrage.Text = .DatasourceQueryString
                tboAnzahlFelder.Text = .DatafieldsCount.ToString

                tboCountRecords.Text = .CountRecords.ToString
            End With

        Catch ex As Exception
            ' Any exception stops the remaining assignments, so boxes filled before the failure
            ' keep their text and later ones stay empty.
            MessageBox.Show(ex.Message, "SerienbriefPDF", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try
    End Sub


    ''' <summary>
    ''' These calls sit outside any Try, so an exception here is not caught by this form.
    ''' </summary>
    Private Sub GetInfoAddIn()
        tboVersion.Text = clsFunctions.GetVersionOfAssembly
        tboSpeicherort.Text = clsFunctions.GetLocationOfAssembly
    End Sub

    Private Sub tboVerbindung_TextChanged(sender As Object, e As EventArgs) Handles tboVerbindung.TextChanged

    End Sub
End Class
