' Runs each add-in job end to end. AddInHost.Start opens the main letter and a CSV of records in
' Word and starts the add-in. A ribbon callback then opens the job's dialog, and WithDialog fills
' it in and clicks through it from a timer while the callback blocks. After the dialog closes,
' each test checks what the job left behind: PDF files and their text, open documents, a workbook,
' stored settings or license results. The tests share the global pLicenseState, the thread's UI
' culture, Console.Out and environment variables, so each test puts back what it changes in a
' Finally block, and the assembly runs tests one at a time.
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Forms
Imports Serienbrief_PDF
Imports Word = Microsoft.Office.Interop.Word

''' <summary>One test a job of the add-in, started as Word starts it.</summary>
Public Class JobTests

    <Fact>
    Public Sub Start_LeavesDemoState_AndRibbonFollowsUiCulture()
        Dim addIn As ThisAddIn = Start()
        ' Starting the add-in alone must leave the global license state at Demo.
        Assert.Equal(enLicenseState.Demo, pLicenseState)
        ' The UI culture belongs to a thread that later tests reuse, so it is saved here and put
        ' back in Finally whatever the asserts do.
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-AT")
            ' The ribbon XML is built at each call from the culture current then: a German caption
            ' for de-AT, an English one for en-US.
            Assert.Contains("PDF erstellen", Ribbon(addIn).GetCustomUI("Microsoft.Word.Document"))
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Assert.Contains("Create PDF", Ribbon(addIn).GetCustomUI("Microsoft.Word.Document"))
        Finally
            Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CreatePdf_WithMerging_OnePdfPerRecordNamedFromPlaceholders_DemoLimit()
        ' Twelve records meet a demo limit of ten: the dialog title names the limit and only ten
        ' PDFs are written.
        Dim addIn As ThisAddIn = Start(Records:=12)
        Dim outFolder As String = NewFolder()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                Assert.Contains("10", frm.Text)
                ' The placeholders are filled per record, so record 1 (Ort Bonn, from _Towns(1 Mod
                ' 3)) lands in a Bonn subfolder as Brief Blume1.pdf.
                frm.tboOrdner.Text = Path.Combine(outFolder, "<Ort>")
                frm.tboDateiname.Text = "Brief <Name>.pdf"
                frm.rdbCreatingWithMerging.Checked = True
                NextAndCreate(frm)
            End Sub)
        ' AllDirectories is needed because the <Ort> placeholder spreads the files over one
        ' subfolder per town.
        Dim pdfs As String() = Directory.GetFiles(outFolder, "*.pdf", SearchOption.AllDirectories)
        Assert.Equal(10, pdfs.Length)
        Dim pdf As String = Path.Combine(outFolder, "Bonn", "Brief Blume1.pdf")
        Assert.Contains("Vera1 Blume1", PdfText(pdf))
        ' Record 3 would be Vera3 Blume3; its absence shows that each PDF holds one record's
        ' letter, not the whole merge.
        Assert.DoesNotContain("Blume3", PdfText(pdf))
    End Sub

    <Fact>
    Public Sub CreatePdf_WithoutMerging_ExportsMainDocumentPerRecord_WithPdfAOptions()
        Dim addIn As ThisAddIn = Start()
        Dim outFolder As String = NewFolder()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = outFolder
                frm.tboDateiname.Text = "<Vorname>.pdf"
                frm.rdbCreatingWithoutMerging.Checked = True
                ' This is a nested WithDialog: its timer drives the options dialog while the outer
                ' frmCreatePdf stays open behind it.
                WithDialog(Of frmOptionsPdfFile)(Sub() frm.btnOptionsPdfFile.PerformClick(),
                    Sub(options)
                        options.chkTxtAsBitmap.Checked = False
                        ' Checking PDF/A after bitmap text was unchecked must switch bitmap text
                        ' back on and lock it, as the two asserts expect.
                        options.chkPdfA.Checked = True
                        Assert.True(options.chkTxtAsBitmap.Checked)
                        Assert.False(options.chkTxtAsBitmap.Enabled)
                        options.btnOK.PerformClick()
                    End Sub)
                NextAndCreate(frm)
                Assert.Contains("3", frm.tboNotes2.Text)
            End Sub)
        ' <Vorname> alone names the files, so the three default records give Vera1.pdf to
        ' Vera3.pdf directly in outFolder.
        Assert.Equal({"Vera1.pdf", "Vera2.pdf", "Vera3.pdf"}, Directory.GetFiles(outFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
        Dim text As String = PdfText(Path.Combine(outFolder, "Vera3.pdf"))
        Assert.Contains("Vera3 Blume3", text)
        ' pdfaid is looked for in the raw PDF bytes as the sign that PDF/A output was written.
        Assert.Contains("pdfaid", text)
        ' Without merging, no result document may stay open beside the main document.
        Assert.Equal(1, addIn.Application.Documents.Count)
    End Sub

    <Fact>
    Public Sub CreatePdf_OnlyMerging_ResultDocumentCarriesParameters_ThenPdfsFromIt()
        Dim addIn As ThisAddIn = Start()
        Dim outFolder As String = NewFolder()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = outFolder
                frm.tboDateiname.Text = "<Name>_<Vorname>.pdf"
                frm.rdbOnlyMerging.Checked = True
                NextAndCreate(frm)
            End Sub)
        ' Only merging writes no PDFs; it leaves a merged result document open and active beside
        ' the main document.
        Assert.Empty(Directory.GetFiles(outFolder))
        Dim result As Word.Document = addIn.Application.ActiveDocument
        Assert.Equal(2, addIn.Application.Documents.Count)
        Assert.Equal(4, result.Sections.Count)
        ' The result keeps the filename's placeholders as a document variable, in their order in
        ' the pattern: <Name>_<Vorname>.pdf gives Name;Vorname.
        Assert.Equal("Name;Vorname", result.Variables(clsFunctions.GetDocumentVariableFilename()).Value)
        ' Section 2 holds record 2, whose content-control values come back in the variable's
        ' order: Blume2, then Vera2.
        Dim values As List(Of String) = New clsMailmergeDocument(result).GetFieldValuesFromContentControl(result.Sections(2).Range)
        Assert.Equal({"Blume2", "Vera2"}, values)

        ' Job 2d: the active document is now the result; its PDFs come from its sections.
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = outFolder
                frm.tboDateiname.Text = "<Name>_<Vorname>.pdf"
                NextAndCreate(frm)
            End Sub)
        ' This gives three PDFs, one per record, in the folder that the first run left empty.
        Assert.Equal(3, Directory.GetFiles(outFolder).Length)
        Assert.Contains("Vera2 Blume2", PdfText(Path.Combine(outFolder, "Blume2_Vera2.pdf")))
    End Sub

    <Fact>
    Public Sub CreatePdf_SerienmailWorkbookSaved_WithFieldsAndPdfPaths()
        Dim addIn As ThisAddIn = Start()
        Dim outFolder As String = NewFolder()
        Dim raised As New List(Of String)
        ' These are shared events of clsExportExcel; the list records which of them fire and in
        ' what order.
        AddHandler clsExportExcel.NewTask, Sub() raised.Add("NewTask")
        AddHandler clsExportExcel.WorkbookAdded, Sub() raised.Add("WorkbookAdded")
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = outFolder
                frm.tboDateiname.Text = "<Name>.pdf"
                frm.rdbCreatingWithMerging.Checked = True
                ' The first Next reaches the page where saving to a workbook is chosen; the two
                ' later Nexts make three in all, as in NextAndCreate.
                frm.btnNext.PerformClick()
                frm.rdbCreatingWithSaving.Checked = True
                frm.tboDirectoryWorkbook.Text = outFolder
                frm.tboFilenameWorkbook.Text = "Serienmail.xlsx"
                For Each row As DataGridViewRow In frm.dgvFields.Rows
                    ' Column 0 holds the field name; column 2 is set true only for Email and
                    ' Betrag, the fields asked for in the workbook.
                    row.Cells(2).Value = (row.Cells(0).Value.ToString() = "Email" OrElse row.Cells(0).Value.ToString() = "Betrag")
                Next
                frm.btnNext.PerformClick()
                frm.btnNext.PerformClick()
                frm.btnCreate.PerformClick()
            End Sub)
        Assert.Equal({"NewTask", "WorkbookAdded"}, raised)
        Using package As New OfficeOpenXml.ExcelPackage(New FileInfo(Path.Combine(outFolder, "Serienmail.xlsx")))
            Dim sheet As OfficeOpenXml.ExcelWorksheet = package.Workbook.Worksheets(1)
            ' There are four rows: a bold header in row 1 and one row per record, so record 2 is
            ' in row 3.
            Assert.Equal(4, sheet.Dimension.End.Row)
            Dim row2 As String() = Enumerable.Range(1, sheet.Dimension.End.Column).Select(Function(c) Convert.ToString(sheet.Cells(3, c).Value)).ToArray()
            Assert.Contains("vera2@beispiel.example", row2)
            ' The PDF path written for record 2 is outFolder joined with the name from <Name>.pdf.
            Assert.Contains(Path.Combine(outFolder, "Blume2.pdf"), row2)
            Assert.True(sheet.Cells(1, 1).Style.Font.Bold)
        End Using
    End Sub

    <Fact>
    Public Sub CreatePdf_SettingsStoredInDocument_AreRestoredNextTime()
        Dim addIn As ThisAddIn = Start()
        Dim outFolder As String = NewFolder()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                ' The pattern, the overwrite mode and the merge mode set here must come back in
                ' the next dialog from the settings stored in the main document.
                frm.tboOrdner.Text = Path.Combine(outFolder, "<Ort>")
                frm.tboDateiname.Text = "Brief <Name> <SD_jjjj-mm-tt>.pdf"
                Find(Of RadioButton)(frm, "rdbOverwrite").Checked = True
                frm.rdbCreatingWithMerging.Checked = True
                NextAndCreate(frm)
            End Sub)
        ' The main document is activated again so that the next CreatePdf reads the settings
        ' stored in it.
        addIn.Application.Documents(1).Activate()
        ' This dialog is only read: nothing is clicked, so it writes no files.
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                Assert.Equal(Path.Combine(outFolder, "<Ort>"), frm.tboOrdner.Text)
                Assert.Equal("Brief <Name> <SD_jjjj-mm-tt>.pdf", frm.tboDateiname.Text)
                Assert.True(Find(Of RadioButton)(frm, "rdbOverwrite").Checked)
                Assert.True(frm.rdbCreatingWithMerging.Checked)
            End Sub)
        ' A stored part without a merge mode, with PDF/A but without bitmap text
        Dim part As Microsoft.Office.Core.CustomXMLPart = addIn.Application.Documents(1).CustomXMLParts(1)
        ' The stored XML part is edited directly to an empty mergemode, PDF/A on and bitmap text
        ' off, a combination the options dialog would not let through.
        part.SelectSingleNode("//*[local-name()='mergemode']").Text = ""
        part.SelectSingleNode("//*[local-name()='pdfacompliant']").Text = "true"
        part.SelectSingleNode("//*[local-name()='savetextasbitmap']").Text = "false"
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                ' With no merge mode stored, the overwrite choice must still be restored, and
                ' PDF/A forces bitmap text on although the part stores false.
                Assert.True(Find(Of RadioButton)(frm, "rdbOverwrite").Checked)
                WithDialog(Of frmOptionsPdfFile)(Sub() frm.btnOptionsPdfFile.PerformClick(),
                    Sub(options) Assert.True(options.chkTxtAsBitmap.Checked))
            End Sub)
        ' Record 3 has Ort Berlin (3 Mod 3 = 0), and <SD_jjjj-mm-tt> became today's date as
        ' yyyy-MM-dd; this file comes from the first run.
        Assert.True(File.Exists(Path.Combine(outFolder, "Berlin", "Brief Blume3 " & Date.Today.ToString("yyyy-MM-dd") & ".pdf")))
    End Sub

    <Fact>
    Public Sub InfoDokument_ShowsDocumentAndDataSourceFacts()
        ' Four records; the CSV's five columns (Vorname, Name, Ort, Betrag, Email) are the
        ' expected field count, and the short main text fits on one page.
        Dim addIn As ThisAddIn = Start(Records:=4)
        WithDialog(Of frmInfoDokument)(Sub() Ribbon(addIn).InfoDokument(Nothing),
            Sub(frm)
                Assert.Equal("Serienbrief.txt", frm.tboDokumentname.Text)
                Assert.Equal("4", frm.tboCountRecords.Text)
                Assert.Equal("5", frm.tboAnzahlFelder.Text)
                Assert.Equal("1", frm.tboCountPages.Text)
                Assert.Contains("Adressen.csv", frm.tboDatenquelle.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub Info_ShowsVersion()
        Dim addIn As ThisAddIn = Start()
        WithDialog(Of frmInfo)(Sub() Ribbon(addIn).StartInfo(Nothing),
            Sub(frm) Assert.Equal("SerienbriefPDF Vers. " & GetType(ThisAddIn).Assembly.GetName().Version.ToString(), frm.lblVersion.Text))
    End Sub

    <Fact>
    Public Sub Lizenz_UserLicenseDialogInDemo_OrdersLicenceByMail()
        Dim addIn As ThisAddIn = Start()
        ' The order mail is expected on Console.Out, so output is captured; Console.Out and the
        ' account variable are global and are restored in Finally.
        Dim output As New StringWriter()
        Dim console As TextWriter = System.Console.Out
        Environment.SetEnvironmentVariable("SERIENBRIEFPDF_OUTLOOK_ACCOUNT", "anna@beispiel.example")
        System.Console.SetOut(output)
        Try
            WithDialog(Of frmLizenzUser)(Sub() Ribbon(addIn).EditLicense(Nothing),
                Sub(frm)
                    Assert.True(frm.chkDemo.Checked)
                    frm.btnOrder.PerformClick()
                End Sub)
        Finally
            System.Console.SetOut(console)
            Environment.SetEnvironmentVariable("SERIENBRIEFPDF_OUTLOOK_ACCOUNT", Nothing)
        End Try
        ' These are the recipient and subject of the order mail; ordering leaves the license state
        ' at Demo.
        Assert.Contains("lizenz@beispielhaus.example", output.ToString())
        Assert.Contains("Bestellung einer Lizenz", output.ToString())
        Assert.Equal(enLicenseState.Demo, pLicenseState)
    End Sub

    <Fact>
    Public Async Function Lizenz_FilesWithWrongCode_AndUnregisteredAddress_AreRefused() As Task
        ' Start is called only for the add-in's startup; the returned object is not used.
        Start()
        Dim folder As String = NewFolder()
        Dim hardwareFile As String = Path.Combine(folder, "SELVEVIK_Lizenz.xml")
        File.WriteAllText(hardwareFile, "<LicenseFile><Lizenznehmer>Anna</Lizenznehmer><Ort>Bonn</Ort><Produkt>P</Produkt><Version>100</Version>" &
                          "<Lizenzcode id=""001122334455"">FALSCH</Lizenzcode></LicenseFile>")
        Dim hardware As New clsCheckLicense With {.LicenseFileHardware = hardwareFile}
        Await hardware.CheckLicense()
        ' A license file whose code does not match must give NotValid.
        Assert.Equal(CInt(enLicenseState.NotValid), hardware.LicenseState)

        Dim emailFile As String = Path.Combine(folder, "SELVEVIK_Lizenz_Email.xml")
        File.WriteAllText(emailFile, "<LicenseFileEmail><Lizenznehmer>Anna</Lizenznehmer><Ort>Bonn</Ort><Produkt>P</Produkt><Version>100</Version>" &
                          "<Lizenzcodes><Lizenzcode Email=""anna@beispiel.example"">FALSCH</Lizenzcode></Lizenzcodes></LicenseFileEmail>")
        ' The hardware and SID files point at a name never written in the fresh folder, so only
        ' the e-mail file, with its wrong code, is left to check.
        Dim email As New clsCheckLicense With {.LicenseFileHardware = Path.Combine(folder, "keine.xml"), .LicenseFileSid = Path.Combine(folder, "keine.xml"), .LicenseFileEmail = emailFile}
        Await email.CheckLicense()
        Assert.Equal(CInt(enLicenseState.NotValid), email.LicenseState)

        ' The register URL comes from this environment variable, set to what
        ' LicenseRegisterStandIn.Start returns and cleared in Finally.
        Environment.SetEnvironmentVariable("SERIENBRIEFPDF_LICENSE_URL", LicenseRegisterStandIn.Start())
        Try
            Dim register As New clsCheckLicense()
            ' An unknown address gives Nothing with a message, and it does not count as an access
            ' error.
            Assert.Null(Await register.GetCustomer("anna@beispiel.example"))
            Assert.False(register.IsAccessError)
            Assert.Contains("Not registered", register.ErrorMessage)
        Finally
            Environment.SetEnvironmentVariable("SERIENBRIEFPDF_LICENSE_URL", Nothing)
        End Try
        ' None of these instance checks may change the global license state.
        Assert.Equal(enLicenseState.Demo, pLicenseState)
    End Function
End Class
