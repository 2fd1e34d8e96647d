' Host example: does Word's part for the add-in and no more. It creates the Word stand-in, opens the
' main document (and its data source) named on the command line, creates the add-in, runs its
' startup, reads the ribbon XML and shows one button per ribbon button, the open documents and the
' active document's text. It also starts the licence register stand-in for its process.
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Clicking a button calls the named onAction method on the ribbon object by late binding, passing
''' that button's id and tag, then relists the documents so that a merge result shows up. Selecting
''' a list entry activates that document (Documents counts from 1) and shows its text, with each
''' section break marked as a page line.
''' </summary>
Public Class HostForm
    Inherits Form

    Private ReadOnly _app As Word.Application
    Private ReadOnly _ribbon As IRibbonExtensibility
    Private ReadOnly _lstDocuments As New ListBox With {.Dock = DockStyle.Left, .Width = 220}
    Private ReadOnly _tboText As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    Private ReadOnly _pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 40}

    Public Shared Sub Main(args As String())
        If args.Length < 1 Then
            Console.Error.WriteLine("WordHost <Hauptdokument.txt> [<Datenquelle.csv>]")
            Environment.Exit(2)
        End If
        Environment.SetEnvironmentVariable("SERIENBRIEFPDF_LICENSE_URL", LicenseRegisterStandIn.Start())
        Application.EnableVisualStyles()
        Application.Run(New HostForm(args))
    End Sub

    Public Sub New(args As String())
        _app = New Word.Application()
        Dim doc As Word.Document = _app.Documents.Open(IO.Path.GetFullPath(args(0)))
        If args.Length > 1 Then
            doc.MailMerge.OpenDataSource(IO.Path.GetFullPath(args(1)))
        End If

        Dim addIn As New Serienbrief_PDF.ThisAddIn With {.Application = _app}
        addIn.ThisAddIn_Startup()
        _ribbon = addIn.CreateRibbonExtensibilityObject()
        Dim customUI As XElement = XElement.Parse(_ribbon.GetCustomUI("Microsoft.Word.Document"))
        Dim onLoad As String = customUI.@onLoad
        If onLoad IsNot Nothing Then
            CallByName(_ribbon, onLoad, CallType.Method, New HostRibbonUI())
        End If

        ' Only button elements become buttons, labelled by their static label attribute; getLabel,
        ' getEnabled and other dynamic callbacks are never called, unlike Office, which calls
        ' them.
        For Each button As XElement In customUI.Descendants().Where(Function(e) e.Name.LocalName = "button")
            Dim control As New HostRibbonControl(button.@id, button.@tag)
            Dim onAction As String = button.@onAction
            Dim btn As New Button With {.Text = button.@label, .AutoSize = True}
            AddHandler btn.Click, Sub()
                                      CallByName(_ribbon, onAction, CallType.Method, control)
                                      ShowDocuments()
                                  End Sub
            _pnlButtons.Controls.Add(btn)
        Next

        AddHandler _lstDocuments.SelectedIndexChanged, Sub()
                                                           If _lstDocuments.SelectedIndex >= 0 Then
                                                               _app.Documents(_lstDocuments.SelectedIndex + 1).Activate()
                                                               _tboText.Text = DocumentText(_app.ActiveDocument)
                                                           End If
                                                       End Sub
        Text = "Word (Host-Beispiel)"
        Size = New Size(900, 600)
        Controls.Add(_tboText)
        Controls.Add(_lstDocuments)
        Controls.Add(_pnlButtons)
        ShowDocuments()
    End Sub

    Private Sub ShowDocuments()
        _lstDocuments.Items.Clear()
        For Each doc As Word.Document In _app.Documents
            _lstDocuments.Items.Add(doc.Name)
        Next
        _tboText.Text = DocumentText(_app.ActiveDocument)
    End Sub

    Private Shared Function DocumentText(doc As Word.Document) As String
        If doc Is Nothing Then Return String.Empty
        Return doc.Content.Text.Replace(ChrW(12), vbCrLf & "----- Seite -----" & vbCrLf).Replace(vbCr, vbCrLf)
    End Function

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        LicenseRegisterStandIn.Stop()
        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>The control Word hands to a ribbon callback.</summary>
    Private Class HostRibbonControl
        Implements IRibbonControl
        Private ReadOnly _id As String
        Private ReadOnly _tag As String
        Public Sub New(id As String, tag As String)
            _id = id
            _tag = tag
        End Sub
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
            Get
                Return _id
            End Get
        End Property
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
            Get
                Return _tag
            End Get
        End Property
    End Class

    ''' <summary>The ribbon Word hands to the onLoad callback.</summary>
    Private Class HostRibbonUI
        Implements IRibbonUI
    End Class
End Class
