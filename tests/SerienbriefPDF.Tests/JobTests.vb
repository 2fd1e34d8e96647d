Imports System.Globalization
Imports System.Threading
Imports Serienbrief_PDF
Imports Word = Microsoft.Office.Interop.Word

''' <summary>One test a job of the add-in, started as Word starts it.</summary>
Public Class JobTests

    <Fact>
    Public Sub Start_LeavesDemoState_AndRibbonFollowsUiCulture()
        Dim addIn As ThisAddIn = Start()
        Assert.Equal(enLicenseState.Demo, pLicenseState)
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-AT")
            Assert.Contains("PDF erstellen", Ribbon(addIn).GetCustomUI("Microsoft.Word.Document"))
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")
            Assert.Contains("Create PDF", Ribbon(addIn).GetCustomUI("Microsoft.Word.Document"))
        Finally
            Thread.CurrentThread.CurrentUICulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub CreatePdf_WithMerging_OnePdfPerRecordNamedFromPlaceholders_DemoLimit()
        Dim addIn As ThisAddIn = Start(Records:=12)
        Dim outFolder As String = NewFolder()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                Assert.Contains("10", frm.Text)
                frm.tboOrdner.Text = Path.Combine(outFolder, "<Ort>")
                frm.tboDateiname.Text = "Brief <Name>.pdf"
                frm.rdbCreatingWithMerging.Checked = True
                NextAndCreate(frm)
            End Sub)
        Dim pdfs As String() = Directory.GetFiles(outFolder, "*.pdf", SearchOption.AllDirectories)
        Assert.Equal(10, pdfs.Length)
        Dim pdf As String = Path.Combine(outFolder, "Bonn", "Brief Blume1.pdf")
        Assert.Contains("Vera1 Blume1", PdfText(pdf))
        Assert.DoesNotContain("Blume3", PdfText(pdf))
    End Sub
End Class
