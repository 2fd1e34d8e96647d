Imports System

''' <summary>
''' Edits the four PDF export flags of a clsOptionsPdfFile. A caller can assign OptionsPdfFile
''' before showing the form and read the same object back after an OK result. Without an assigned
''' object, Load creates a fresh one.
''' </summary>
Public Class frmOptionsPdfFile
    ''' <summary>
    ''' Caption for the error boxes; it matches pcApplication.
    ''' </summary>
    Private Const _cApplication As String = "SerienbriefPDF"

    Private _OptionsPdfFile As clsOptionsPdfFile

    Private Sub frmOptionsPdfFile_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Without an assigned object, AssignControlValues would dereference Nothing, so a new
            ' instance with its own default values is used.
            If _OptionsPdfFile Is Nothing Then
                _OptionsPdfFile = New clsOptionsPdfFile
            End If

            ' Setting chkPdfA.Checked raises chkPdfA_CheckedChanged, so the PDF/A rule is applied
            ' as soon as the stored values are loaded.
            AssignControlValues()

        Catch ex As Exception
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' SaveControlValues writes into the same object the caller assigned, so the caller sees
        ' the change through its own reference. DialogResult is set before Close so that
        ' ShowDialog returns OK.
        SaveControlValues()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Nothing is saved here and the options object stays untouched; closing a modal form this
        ' way makes ShowDialog report Cancel.
        Me.Close()
    End Sub

    Private Sub chkPdfA_CheckedChanged(sender As Object, e As EventArgs) Handles chkPdfA.CheckedChanged
        ' PDF/A forces document properties and bitmap text on and locks both boxes. Unchecking
        ' only unlocks them and leaves their checked state as it was.
        If chkPdfA.Checked = True Then
            chkDocumentProperties.Checked = True
            chkDocumentProperties.Enabled = False
            chkTxtAsBitmap.Checked = True
            chkTxtAsBitmap.Enabled = False
        Else
            chkDocumentProperties.Enabled = True
            chkTxtAsBitmap.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Order matters because the PdfA assignment fires its handler, so it comes last. Example:
    ''' PdfACompatible True and BitmapMissingFonts False. chkTxtAsBitmap is unchecked first, then
    ''' the handler checks and disables it, as the PDF/A rule demands.
    ''' </summary>
    Private Sub AssignControlValues()
        chkDocumentProperties.Checked = _OptionsPdfFile.IncludeDocProps
        chkDocumentStructureTags.Checked = _OptionsPdfFile.DocStructureTags
        chkTxtAsBitmap.Checked = _OptionsPdfFile.BitmapMissingFonts
        chkPdfA.Checked = _OptionsPdfFile.PdfACompatible
    End Sub

    ''' <summary>
    ''' Disabled boxes are still saved, using whatever Checked value they show.
    ''' </summary>
    Private Sub SaveControlValues()
        _OptionsPdfFile.IncludeDocProps = chkDocumentProperties.Checked
        _OptionsPdfFile.DocStructureTags = chkDocumentStructureTags.Checked
        _OptionsPdfFile.PdfACompatible = chkPdfA.Checked
        _OptionsPdfFile.BitmapMissingFonts = chkTxtAsBitmap.Checked
    End Sub

    ''' <summary>
    ''' Swaps only the reference. Assign it before the form loads to edit existing options, since
    ''' Load creates an object only when none is set.
    ''' </summary>
    Public Property OptionsPdfFile As clsOptionsPdfFile
        Get
            Return Me._OptionsPdfFile
        End Get
        Set(value As clsOptionsPdfFile)
            Me._OptionsPdfFile = value
        End Set
    End Property
End Class
