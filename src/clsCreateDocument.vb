Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop

''' <summary>
''' Builds a new Word document that reports one message per record: a bold caption line, an empty
''' paragraph, then a two-column table with a bold header row and one row per entry of Messages
''' holding its record number and message text. Messages must be set before CreateDocumentForMessages
''' is called, and it is read once, in list order. The table goes into the empty paragraph after the
''' caption. A failure inside Word is passed on to the caller unchanged.
''' </summary>
Public Class clsCreateDocument
    Public Property Messages As List(Of MessageModel)

    Public Sub CreateDocumentForMessages()
        Try
            Dim oRgeData As Word.Range
            Dim iParaNr As Integer

            Dim cCaption1 As String = My.Resources.clsCreateDocument.Caption1
            Dim cCaptionRecord As String = My.Resources.clsCreateDocument.CaptionRecord
            Dim cCaptionMessage As String = My.Resources.clsCreateDocument.CaptionMessage

            With Globals.ThisAddIn.Application.Documents.Add

                With .Range()
                    .Collapse(Word.WdCollapseDirection.wdCollapseStart)
                    .InsertAfter(cCaption1)
                    .InsertParagraphAfter()
                    .InsertParagraphAfter()
                End With
                iParaNr += 2
                .Paragraphs(1).Range.Bold = 1
                .Range().Collapse(Word.WdCollapseDirection.wdCollapseStart)

                oRgeData = .Paragraphs(iParaNr).Range

                With .Tables.Add(oRgeData, _Messages.Count + 1, 2, Word.WdDefaultTableBehavior.wdWord9TableBehavior, Word.WdAutoFitBehavior.wdAutoFitContent)
                    Dim i As Integer = 1
                    .Cell(i, 1).Range.Text = cCaptionRecord
                    .Cell(i, 2).Range.Text = cCaptionMessage
                    .Rows.Item(i).Range.Bold = 1
                    For Each oMsg As MessageModel In _Messages
                        i += 1
                        .Cell(i, 1).Range.Text = oMsg.RecordNumber.ToString()
                        .Cell(i, 2).Range.Text = oMsg.MessageText
                    Next
                End With
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class
