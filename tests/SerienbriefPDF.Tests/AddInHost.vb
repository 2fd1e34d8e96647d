Imports System.Text
Imports System.Windows.Forms
Imports Serienbrief_PDF
Imports Word = Microsoft.Office.Interop.Word

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the add-in the way Word does (Application handed in, startup run) on a main document and
''' a CSV data source the test writes, and drives the add-in's modal dialogs from a timer.
''' </summary>
Public Module AddInHost
    Public Const MainText As String = "Beispielhaus GmbH" & vbLf & vbLf & "«Vorname» «Name»" & vbLf & "«Ort»" & vbLf & vbLf &
        "Sehr geehrte(r) «Vorname» «Name»," & vbLf & "Ihr Betrag: «Betrag» EUR." & vbLf

    Private ReadOnly _Towns As String() = {"Berlin", "Bonn", "Köln"}

    ''' <summary>A CSV with the given number of records; record 2 has no Ort.</summary>
    Public Function Csv(Records As Integer) As String
        Dim text As New StringBuilder("Vorname;Name;Ort;Betrag;Email" & vbLf)
        For i As Integer = 1 To Records
            text.Append($"Vera{i};Blume{i};{If(i = 2, "", _Towns(i Mod 3))};{i},50;vera{i}@beispiel.example" & vbLf)
        Next
        Return text.ToString()
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "sbp-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>Word's part: opens the main document with its data source and starts the add-in.</summary>
    Public Function Start(Optional Records As Integer = 3, Optional Main As String = MainText) As ThisAddIn
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "Serienbrief.txt"), Main)
        File.WriteAllText(Path.Combine(folder, "Adressen.csv"), Csv(Records))
        Dim app As New Word.Application()
        Dim doc As Word.Document = app.Documents.Open(Path.Combine(folder, "Serienbrief.txt"))
        doc.MailMerge.OpenDataSource(Path.Combine(folder, "Adressen.csv"))
        doc.Activate()
        Dim addIn As New ThisAddIn With {.Application = app}
        addIn.ThisAddIn_Startup()
        Return addIn
    End Function

    Public Function Ribbon(addIn As ThisAddIn) As Ribbon
        Return CType(addIn.CreateRibbonExtensibilityObject(), Ribbon)
    End Function

    Private ReadOnly _Driven As New List(Of Type)
    Private _MessageExpected As Boolean
    Private _MessageShown As Boolean

    ''' <summary>
    ''' Clicks a button of a driven dialog; a message box it shows is closed and reported by the
    ''' result instead of failing the test.
    ''' </summary>
    Public Function ClickShowsMessage(Button As Button) As Boolean
        _MessageExpected = True
        _MessageShown = False
        Try
            Button.PerformClick()
        Finally
            _MessageExpected = False
        End Try
        Return _MessageShown
    End Function

    ''' <summary>
    ''' Runs Open (a callback that shows a modal dialog of type T); once the dialog shows, Drive
    ''' acts on it and the dialog is closed. Any other modal window that opens meanwhile (a message
    ''' box) is closed and makes the test fail with its text. Calls may nest for a dialog that the
    ''' driven dialog opens.
    ''' </summary>
    Public Sub WithDialog(Of T As Form)(Open As Action, Drive As Action(Of T))
        Dim failure As Exception = Nothing
        Dim done As Boolean
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   If _Driven.Last() IsNot GetType(T) Then Return
                                   For Each other As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       If other.Modal AndAlso Not _Driven.Contains(other.GetType()) Then
                                           _MessageShown = True
                                           If Not _MessageExpected Then failure = If(failure, New Exception("Unerwartetes Fenster: " & other.Text & " " & String.Join(" ", other.Controls.Cast(Of Control).Select(Function(c) c.Text))))
                                           other.Close()
                                       End If
                                   Next
                                   Dim dialog As T = Application.OpenForms.OfType(Of T).FirstOrDefault()
                                   If Not done AndAlso dialog IsNot Nothing AndAlso dialog.Visible Then
                                       done = True
                                       ' Drives after this tick returns, so later ticks can close a message box.
                                       dialog.BeginInvoke(Sub()
                                                              Try
                                                                  Drive(dialog)
                                                              Catch ex As Exception
                                                                  failure = If(failure, ex)
                                                              End Try
                                                              dialog.Close()
                                                          End Sub)
                                   End If
                               End Sub
        _Driven.Add(GetType(T))
        timer.Start()
        Try
            Open()
        Finally
            timer.Dispose()
            _Driven.RemoveAt(_Driven.Count - 1)
        End Try
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Assert.True(done, "Der Dialog " & GetType(T).Name & " wurde nicht gezeigt.")
    End Sub

    ''' <summary>Goes through the wizard's pages with Next (each page is checked) and creates.</summary>
    Public Sub NextAndCreate(frm As frmCreatePdf)
        For i As Integer = 1 To 3
            frm.btnNext.PerformClick()
        Next
        frm.btnCreate.PerformClick()
    End Sub

    ''' <summary>A control of a form by its name, for controls the form keeps private.</summary>
    Public Function Find(Of T As Control)(Parent As Form, Name As String) As T
        Return CType(Parent.Controls.Find(Name, True).Single(), T)
    End Function

    Public Function PdfText(PdfFile As String) As String
        Return File.ReadAllText(PdfFile, Encoding.GetEncoding(28591))
    End Function
End Module
