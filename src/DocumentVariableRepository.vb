Imports Microsoft.Office.Interop

''' <summary>
''' One name/value pair of a Word document variable, used both for reading and for writing.
''' </summary>
Public Class DocumentVariableModel
    Public Property VariableName As String
    Public Property Value As String
End Class

Public Class MessageModel
    Public Property RecordNumber As Integer
    Public Property MessageText As String
End Class

Partial Public Class DocumentVariableRepository
    ''' <summary>
    ''' Every read and write of this repository goes against the Variables collection of this one
    ''' document.
    ''' </summary>
    Private _doc As Word.Document

    ' Konstruktor
    Public Sub New(ByRef doc As Word.Document)
        Me._doc = doc
    End Sub

    ' Methode zum Abrufen aller Dokumentvariablen
    Public Function GetDocumentVariables() As List(Of DocumentVariableModel)
        ' Builds a snapshot in the order the Variables collection enumerates. A document without
        ' variables gives an empty list, never Nothing.
        Dim documentVariables As New List(Of DocumentVariableModel)()

        For Each docVar As Word.Variable In Me._doc.Variables
            documentVariables.Add(New DocumentVariableModel With {.VariableName = docVar.Name, .Value = docVar.Value})
        Next

        Return documentVariables
    End Function

    ' Methode zum Schreiben von Dokumentvariablen
    Public Sub WriteDocumentVariables(ByVal DocumentVariables As List(Of DocumentVariableModel))

        ' Writes the pairs one by one in list order through WriteVariable. A Nothing list throws
        ' when For Each starts.
        For Each docvariable As DocumentVariableModel In DocumentVariables
            WriteVariable(docvariable.VariableName, docvariable.Value)
        Next
    End Sub

    ' Methode zur Überprüfung, ob eine Dokumentvariable existiert
    Private Function ExistsDocumentVariable(ByVal VariableName As String) As Boolean
        Dim bReturn As Boolean = False

        For Each docVar As Word.Variable In Me._doc.Variables
            ' Names are compared case-insensitively, so "Kunde" matches "KUNDE". The loop stops at
            ' the first match.
            If String.Compare(docVar.Name, VariableName, True) = 0 Then
                bReturn = True
                Exit For
            End If
        Next

        Return bReturn
    End Function

    ' Methode zum Schreiben einer Dokumentvariablen: vorhandene Variable ändern, sonst neu anlegen
    Private Sub WriteVariable(ByVal VariableName As String, ByVal Value As String)
        If ExistsDocumentVariable(VariableName) Then
            Me._doc.Variables(VariableName).Value = Value
        Else
            Me._doc.Variables.Add(VariableName, Value)
        End If
    End Sub
End Class
