Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop

''' <summary>
''' Reads the field names of the mail-merge data source attached to a Word document and wraps each
''' name in a clsMailmergeField. Each wrapper uses the name both as field name and as caption and is
''' marked for use. The document comes from the constructor or the doc property and must be set
''' before GetMailmergeFieldNames is called. A missing document and a document without mail-merge
''' setup both raise an exception instead of returning a list.
''' </summary>
Public Class clsDocumentMailmergeFields
    Public Property doc As Word.Document

    Private _cErrorNoDocument As String = My.Resources.clsDocumentMailmergeFieldsStrings._cErrorNoDocument
    Private _cErrorNoMailmergeDocument As String = My.Resources.clsDocumentMailmergeFieldsStrings._cErrorNoMailmergeDocument

    Public Sub New()
    End Sub

    Public Sub New(ByRef doc As Word.Document)
        _doc = doc
    End Sub

    Public Function GetMailmergeFieldNames() As List(Of clsMailmergeField)
        'Return all mailmerge fields of document

        Dim oListMailmergeFields As List(Of clsMailmergeField) = Nothing

        If Not (_doc Is Nothing) Then
            If _doc.MailMerge.State <> Word.WdMailMergeState.wdNormalDocument Then

                With _doc.MailMerge
                    oListMailmergeFields = New List(Of clsMailmergeField)

                    For Each oField As Word.MailMergeFieldName In .DataSource.FieldNames
                        Dim oMailmergeField As New clsMailmergeField()
                        oMailmergeField.FieldName = oField.Name
                        oMailmergeField.CaptionSerienmail = oField.Name
                        oMailmergeField.ApplyFieldToSerienmail = True

                        oListMailmergeFields.Add(oMailmergeField)
                    Next
                End With
            Else
                Throw New Exception(_cErrorNoMailmergeDocument)
            End If
        Else
            Throw New ArgumentNullException(_cErrorNoDocument)
        End If

        Return oListMailmergeFields
    End Function
End Class
