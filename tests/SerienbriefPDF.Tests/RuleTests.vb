' Drives the mail-merge PDF dialog end to end and calls its helper functions directly, checking
' the rules each job relies on. Each dialog test starts the add-in, opens frmCreatePdf through the
' ribbon's CreatePdf, and fills its fields inside the callback that WithDialog runs while the
' dialog is open. Assertions after that callback check the files left on disk. Private members
' such as GetBaseFolder and _ErrorMessage are reached by reflection, so renaming them breaks these
' tests even though the compiler will not complain. Tests that change the thread culture restore
' it in Finally so later tests see the original culture.
Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports OfficeOpenXml
Imports Serienbrief_PDF
Imports Res = Serienbrief_PDF.My.Resources

''' <summary>The rules and error paths the jobs rest on, related cases grouped.</summary>
Public Class RuleTests

    <Fact>
    Public Sub ExistingPdf_IsSkippedThenNumberedThenOverwritten()
        Dim addIn As ThisAddIn = Start()
        ' The output folder's own name ends in .pdf, and the dialog must still treat it as a
        ' directory rather than as a file name.
        Dim outFolder As String = Directory.CreateDirectory(Path.Combine(NewFolder(), "Briefe.pdf")).FullName
        Dim first As String = Path.Combine(outFolder, "Brief Blume1.pdf")
        ' The pre-written "alt" content shows whether a later run left the file alone or replaced
        ' it.
        File.WriteAllText(first, "alt")
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = outFolder
                frm.tboDateiname.Text = "Brief <Name>.pdf"
                frm.rdbCreatingWithMerging.Checked = True
                Find(Of RadioButton)(frm, "rdbSkip").Checked = True
                NextAndCreate(frm)
                ' Only Blume1 existed beforehand, so skip mode reports exactly one skipped file
                ' and still writes the other records.
                Assert.Contains(String.Format(Res.frmCreatePdfStrings.cMessageSkippedFiles, 1), frm.tboNotes2.Text)
                Assert.Equal("alt", File.ReadAllText(first))
                Assert.True(File.Exists(Path.Combine(outFolder, "Brief Blume2.pdf")))

                ' The same dialog is reused for each existing-file mode after btn1, so each run
                ' sees the files the earlier runs left.
                frm.btn1.PerformClick()
                Find(Of RadioButton)(frm, "rdbCreateNewFileName").Checked = True
                NextAndCreate(frm)
                Assert.Equal("alt", File.ReadAllText(first))
                ' In new-name mode the colliding name gets the first free suffix, _1, and the old
                ' file stays untouched.
                Assert.Contains("Vera1 Blume1", PdfText(Path.Combine(outFolder, "Brief Blume1_1.pdf")))

                frm.btn1.PerformClick()
                Find(Of RadioButton)(frm, "rdbOverwrite").Checked = True
                NextAndCreate(frm)
                Assert.Contains("Vera1 Blume1", PdfText(first))

                frm.btn1.PerformClick()
                frm.rdbCreatingWithoutMerging.Checked = True
                Find(Of RadioButton)(frm, "rdbCreateNewFileName").Checked = True
                ' Without merging, new-name mode still numbers collisions; _1 is taken, so the
                ' next free suffix is _2.
                NextAndCreate(frm)
                Assert.Contains("Vera1 Blume1", PdfText(Path.Combine(outFolder, "Brief Blume1_2.pdf")))
            End Sub)
        ' Nine files is consistent with three records: Blume1 to Blume3 after the skip run, three
        ' _1 copies, no new files on overwrite, and three _2 copies.
        Assert.Equal(9, Directory.GetFiles(outFolder).Length)
    End Sub

    <Fact>
    Public Sub PdfPage_RefusesMissingOrWrongFolderFileNameAndPlaceholders()
        Dim addIn As ThisAddIn = Start()
        Dim outFolder As String = NewFolder()
        ' Each row holds the folder, the file name and the expected refusal; Nothing means the
        ' page is accepted.
        Dim cases As String()() = {
            New String() {"", "<Name>.pdf", Res.frmCreatePdfStrings.MessageMissingDirectoryPdfFile},
            New String() {outFolder, ".PDF", "Bitte geben Sie einen Dateinamen für die PDF-Dateien an."},
            New String() {outFolder, "Brief <Name.pdf", "Die Platzhalter in ""Brief <Name.pdf"" sind nicht richtig geschrieben. Ein Platzhalter steht in spitzen Klammern, z. B. <Name>."},
            New String() {"Briefe", "<Name>.pdf", "Der Ordner ""Briefe"" ist kein gültiger, vollständiger Pfad."},
            New String() {outFolder, "Brief/<Name>.pdf", "Der Dateiname ""Brief/<Name>.pdf"" enthält unzulässige Zeichen."},
            New String() {Path.Combine(outFolder, "<SD_jjjj>"), "<Name>.pdf", "Der Platzhalter <SD_jjjj> für das Systemdatum ist nur im Dateinamen möglich."},
            New String() {Path.Combine(outFolder, "<Plz>"), "<Name>.pdf", "Der Platzhalter <Plz> ist kein Seriendruckfeld des Dokuments."},
            New String() {outFolder, "<Name> <Anrede>.pdf", "Der Platzhalter <Anrede> ist kein Seriendruckfeld des Dokuments."},
            New String() {Path.Combine(outFolder, "<ort>"), "<NAME> <SD_jjjj>.pdf", Nothing}}
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                For Each c As String() In cases
                    frm.tboOrdner.Text = c(0)
                    frm.tboDateiname.Text = c(1)
                    Assert.Equal(c(2), ClickNext(frm))
                    ' Previous becomes enabled only once the first page is accepted, so a refused
                    ' row must leave it disabled.
                    Assert.Equal(c(2) Is Nothing, frm.btnPrevious.Enabled)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub PathOver255Characters_IsAnErrorAndNotWritten()
        Dim addIn As ThisAddIn = Start(Records:=10)
        Dim outFolder As String = NewFolder()
        ' "/Blume1.pdf" is 11 characters: records 1 to 9 give 255, record 10 gives 256.
        Dim folder As String = Path.Combine(outFolder, New String("x"c, 255 - 11 - outFolder.Length - 1))
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = folder
                frm.tboDateiname.Text = "<Name>.pdf"
                frm.rdbCreatingWithMerging.Checked = True
                NextAndCreate(frm)
                ' Only record 10 exceeds the limit, so exactly one error is counted, and the notes
                ' then include the new-document message.
                Assert.Contains(String.Format(Res.frmCreatePdfStrings.cMessageErrors, 1), frm.tboNotes2.Text)
                Assert.Contains(Res.frmCreatePdfStrings.cMessageNewDocument, frm.tboNotes2.Text)
            End Sub)
        Assert.Equal(255, Path.Combine(folder, "Blume9.pdf").Length)
        Assert.True(File.Exists(Path.Combine(folder, "Blume9.pdf")))
        Assert.False(File.Exists(Path.Combine(folder, "Blume10.pdf")))
        ' The failing record leaves no partial file, so exactly the nine valid records are on
        ' disk.
        Assert.Equal(9, Directory.GetFiles(folder).Length)
    End Sub

    <Fact>
    Public Sub SectionUnderTenCharacters_IsNeitherExportedNorReported()
        ' Record 2 has no Ort: its section keeps only "Ort: " and the section break.
        Dim addIn As ThisAddIn = Start(Main:="Ort: «Ort»" & vbLf)
        Dim outFolder As String = NewFolder()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = outFolder
                frm.tboDateiname.Text = "<Ort>.pdf"
                frm.rdbCreatingWithMerging.Checked = True
                ' With no Ort, record 2's section is too short to count as a letter. It is dropped
                ' before its file name is built.
                NextAndCreate(frm)
                Assert.Contains(String.Format(Res.frmCreatePdfStrings.cMessageNewFiles, 2), frm.tboNotes2.Text)
                ' The excluded record is counted as excluded, not as a record with a missing
                ' placeholder value.
                Assert.Contains(String.Format(Res.frmCreatePdfStrings.cMessageMissingValuesForPlaceholders, 0), frm.tboNotes2.Text)
                Assert.Contains(String.Format(Res.frmCreatePdfStrings.cMessageExcludedRecords, 1), frm.tboNotes2.Text)
                ' Excluding a record is not an error, so the notes must not offer the new-document
                ' message.
                Assert.DoesNotContain(Res.frmCreatePdfStrings.cMessageNewDocument, frm.tboNotes2.Text)
            End Sub)
        Assert.Equal({"Berlin.pdf", "Bonn.pdf"}, Directory.GetFiles(outFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    <Fact>
    Public Sub SystemDatePlaceholder_FromMenuInGermanUi_NamesFileWithToday()
        Dim addIn As ThisAddIn = Start()
        Dim outFolder As String = NewFolder()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Try
            ' Only the UI culture is switched to German, which selects the German date tokens
            ' offered in the menu.
            Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
            WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
                Sub(frm)
                    frm.tboOrdner.Text = outFolder
                    frm.tboDateiname.Text = "Brief <Name> .pdf"
                    ' The caret sits after "Brief <Name> ", so the menu inserts the placeholder
                    ' before ".pdf" instead of at the end.
                    frm.tboDateiname.SelectionStart = "Brief <Name> ".Length
                    frm.tsmInsertSystemDateFormat4.PerformClick()
                    Assert.Equal("Brief <Name> <SD_tt.MM.jjjj>.pdf", frm.tboDateiname.Text)
                    frm.rdbCreatingWithMerging.Checked = True
                    NextAndCreate(frm)
                End Sub)
        Finally
            Thread.CurrentThread.CurrentUICulture = culture
        End Try
        ' The German tokens tt.MM.jjjj must map to the .NET format dd.MM.yyyy when the file name
        ' is built.
        Assert.True(File.Exists(Path.Combine(outFolder, "Brief Blume1 " & Today.ToString("dd.MM.yyyy") & ".pdf")))
    End Sub

    <Fact>
    Public Sub SerienmailWorkbook_ConvertsOnlyDecimalCommaNumbers()
        Dim addIn As ThisAddIn = Start(Records:=1, Main:="«Name», «Plz», «Betrag»" & vbLf)
        Dim dataFolder As String = NewFolder()
        ' The Plz value has a leading zero and Betrag uses a decimal comma, so the workbook shows
        ' which values are converted to numbers.
        File.WriteAllText(Path.Combine(dataFolder, "Liste.csv"), "Name;Plz;Betrag" & vbLf & "Blume;01067;12,50" & vbLf)
        addIn.Application.ActiveDocument.MailMerge.OpenDataSource(Path.Combine(dataFolder, "Liste.csv"))
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            ' The formatting culture is German, so "12,50" parses as a decimal number here.
            Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
            WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
                Sub(frm)
                    frm.tboOrdner.Text = dataFolder
                    frm.tboDateiname.Text = "<Name>.pdf"
                    frm.rdbCreatingWithMerging.Checked = True
                    frm.rdbCreatingWithSaving.Checked = True
                    frm.tboDirectoryWorkbook.Text = dataFolder
                    frm.tboFilenameWorkbook.Text = "Serienmail.xlsx"
                    NextAndCreate(frm)
                End Sub)
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
        Using package As New ExcelPackage(New FileInfo(Path.Combine(dataFolder, "Serienmail.xlsx")))
            Dim sheet As ExcelWorksheet = package.Workbook.Worksheets(1)
            Assert.Equal("Blume", sheet.Cells(2, 1).Value)
            ' The postcode stays text; converting it to a number would lose the leading zero.
            Assert.Equal("01067", sheet.Cells(2, 2).Value)
            Assert.Equal(12.5, Convert.ToDouble(sheet.Cells(2, 3).Value))
            ' The column after the data columns holds the full path of each record's PDF.
            Assert.Equal(Path.Combine(dataFolder, "Blume.pdf"), sheet.Cells(2, 4).Value)
        End Using
    End Sub

    <Fact>
    Public Sub RecordRange_MustLieInTheDataSourceAndNotRunBackwards()
        Dim addIn As ThisAddIn = Start()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                ' The demo version offers all records or the current one only.
                Assert.False(frm.rdbFromTo.Enabled)
                frm.tboOrdner.Text = NewFolder()
                frm.tboDateiname.Text = "<Name>.pdf"
                ' The first two clicks pass the file-name page and the options page; the range
                ' fields are checked only on the following page.
                Assert.Null(ClickNext(frm))
                Assert.Null(ClickNext(frm))
                ' Setting Checked in code works even though the radio button is disabled, so the
                ' range checks can still be reached.
                frm.rdbFromTo.Checked = True
                frm.tboFrom.Text = "0"
                frm.tboTo.Text = "2"
                ' Record 0 is outside the source, so the message states the valid range 1 to 3.
                Assert.Equal(String.Format(Res.frmCreatePdfStrings.cMeldung, 1, 3), ClickNext(frm))
                frm.tboFrom.Text = "3"
                Assert.Equal("Die erste Datensatznummer darf nicht größer als die letzte sein.", ClickNext(frm))
                frm.tboFrom.Text = "2"
                frm.tboTo.Text = "3"
                Assert.Null(ClickNext(frm))
                ' Create becomes available only after the range page has been accepted.
                Assert.True(frm.btnCreate.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub RecordRange_WithMerging_ExportsEveryRecordOfTheRange()
        Dim addIn As ThisAddIn = Start(Records:=4)
        Dim outFolder As String = NewFolder()
        WithDialog(Of frmCreatePdf)(Sub() Ribbon(addIn).CreatePdf(Nothing),
            Sub(frm)
                frm.tboOrdner.Text = outFolder
                frm.tboDateiname.Text = "<Name>.pdf"
                frm.rdbCreatingWithMerging.Checked = True
                frm.btnNext.PerformClick()
                frm.btnNext.PerformClick()
                frm.rdbFromTo.Checked = True
                frm.tboFrom.Text = "2"
                frm.tboTo.Text = "3"
                frm.btnNext.PerformClick()
                frm.btnCreate.PerformClick()
            End Sub)
        ' Only records 2 and 3 of the four records produce files.
        Assert.Equal({"Blume2.pdf", "Blume3.pdf"}, Directory.GetFiles(outFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f))
    End Sub

    <Theory>
    <InlineData("C:\Briefe\<Ort>\Kunden", "C:\Briefe")>
    <InlineData("C:\<Ort>\Briefe", Nothing)>
    <InlineData("\\server\briefe\<Ort>", "\\server\briefe")>
    Public Sub GetBaseFolder_IsTheFixedStartBeforeTheFirstPlaceholder(Folder As String, Expected As String)
        Using frm As New frmCreatePdf
            Dim getBaseFolder As MethodInfo = GetType(frmCreatePdf).GetMethod("GetBaseFolder", BindingFlags.NonPublic Or BindingFlags.Instance)
            ' The method gets the folder split on backslashes plus the separator, and it joins the
            ' segments before the first placeholder. For "\\server\briefe\<Ort>" the parts "", "",
            ' "server", "briefe" give back "\\server\briefe". For "C:\<Ort>\Briefe" only the drive
            ' is left, which yields Nothing.
            Assert.Equal(Expected, CStr(getBaseFolder.Invoke(frm, New Object() {Folder.Split("\"c), "\"c})))
        End Using
    End Sub

    <Fact>
    Public Sub CheckDirectoryOrFileName_DropsForbiddenCharactersAndJoinsLines()
        ' Slashes, colons, quotes, parentheses, pipes, angle brackets, question marks and
        ' backslashes are removed. The asterisk stays. The carriage return and the vertical tab
        ' each become one space.
        Assert.Equal("ACDC Live 12 * Tour Bonn Köln",
                     clsFunctions.CheckDirectoryOrFileName("AC/DC: ""Live"" (1|2) <*> Tour?\" & vbCr & "Bonn" & vbVerticalTab & "Köln"))
    End Sub

    <Fact>
    Public Sub NextCheckDate_ReadsBackOnlyWhatItEncrypted()
        Dim encrypted As String = clsFunctions.GetNextCheckStringEncrypted(New Date(2027, 2, 10))
        ' The plain date digits must not appear in the stored form.
        Assert.DoesNotContain("20270210", encrypted)
        Assert.Equal(New Date(2027, 2, 10), Date.Parse(New clsCheckDate With {.EncryptedDate = encrypted}.DecryptNextCheckDate()))
        ' A value made by GetNextCheckString is not accepted as encrypted, and neither is Nothing;
        ' in both cases no date is returned.
        Assert.Null(New clsCheckDate With {.EncryptedDate = clsFunctions.GetNextCheckString(New Date(2027, 2, 10))}.DecryptNextCheckDate())
        Assert.Null(New clsCheckDate With {.EncryptedDate = Nothing}.DecryptNextCheckDate())
    End Sub

    <Fact>
    Public Sub CheckExtension_AppendsTheExtensionOnlyWhenMissing()
        Assert.Equal("Brief Blume.pdf", clsFunctions.CheckExtension("Brief Blume", ".pdf"))
        ' An extension that differs only in case counts as present and is kept as written.
        Assert.Equal("Brief Blume.PDF", clsFunctions.CheckExtension("Brief Blume.PDF", ".pdf"))
        ' An empty name gives Nothing instead of a bare ".pdf".
        Assert.Null(clsFunctions.CheckExtension("", ".pdf"))
    End Sub

    <Theory>
    <InlineData("vera@beispiel.example", "vera@beispiel.example")>
    <InlineData("Vera Blume vera@beispiel.example", "vera@beispiel.example")>
    <InlineData("vera@beispiel.example (Büro)", "vera@beispiel.example")>
    <InlineData("Postfach vera@beispiel.example Büro", "vera@beispiel.example")>
    <InlineData("Vera Blume, Büro Bonn", "Vera Blume, Büro Bonn")>
    <InlineData("a@b.c", "a@b.c")>
    Public Sub GetEmailAddressFromExpression_FindsTheAddressBetweenSpaces(Expression As String, Expected As String)
        ' The word containing @ is cut out at the spaces around it, and trailing text such as
        ' "(Büro)" is dropped. An expression without @ is returned unchanged.
        Assert.Equal(Expected, clsFunctions.GetEmailAddressFromExpression(Expression))
    End Sub

    <Fact>
    Public Sub HardwareLicenceFile_ForeignCodeOrNoCode_GiveTheirMessages()
        Dim folder As String = NewFolder()
        Dim licence As New clsCheckLicense With {.LicenseFileHardware = Path.Combine(folder, "SELVEVIK_Lizenz.xml")}
        ' The file is well formed but its code is keyed to a different hardware id, so reading
        ' succeeds and validation fails.
        File.WriteAllText(licence.LicenseFileHardware, "<LicenseFile><Lizenznehmer>Beispielhaus GmbH</Lizenznehmer><Ort>Bonn</Ort><Produkt>P</Produkt><Version>100</Version>" &
                          "<Lizenzcode id=""00005E005300"">0123456789ABCDEF</Lizenzcode></LicenseFile>")
        Assert.True(licence.GetLicenseInformation2())
        Assert.False(licence.IsLicenseValid())
        Assert.Equal(Res.clsCheckLicenseStrings.ErrorMessageHardwareCodeNotInLicenseFile, licence.ErrorMessage)

        ' Without Produkt and Lizenzcode the structure is rejected by an exception that carries
        ' the structure message, not by a False result.
        File.WriteAllText(licence.LicenseFileHardware, "<LicenseFile><Lizenznehmer>Beispielhaus GmbH</Lizenznehmer><Ort>Bonn</Ort><Version>100</Version></LicenseFile>")
        Assert.Equal(Res.clsCheckLicenseStrings.cErrorLicenseFileStructure, Assert.ThrowsAny(Of Exception)(Function() licence.GetLicenseInformation2()).Message)
    End Sub

    <Fact>
    Public Sub EmailLicenceFile_UnknownAddressNoCodesOrNoVersionNumber_AreRefused()
        Dim folder As String = NewFolder()
        Dim licence As New clsCheckLicense With {.LicenseFileEmail = Path.Combine(folder, "SELVEVIK_Lizenz_Email.xml")}
        Dim address As New List(Of String) From {"vera@beispiel.example"}
        ' The only code belongs to another address, so the check fails with the address-not-found
        ' message.
        WriteEmailLicence(licence.LicenseFileEmail, "100", "<Lizenzcode Email=""hans@beispiel.example"">falsch</Lizenzcode>")
        Assert.True(licence.GetLicenseEmailInformation())
        Assert.False(licence.CheckLicenseEmail(address))
        Assert.Equal(Res.clsCheckLicenseStrings.ErrorMessageEmailAddressNotInLicenseFile, licence.ErrorMessage)

        ' An empty code list reads without error but gives the missing-licence-information
        ' message.
        WriteEmailLicence(licence.LicenseFileEmail, "100", "")
        Assert.True(licence.GetLicenseEmailInformation())
        Assert.False(licence.CheckLicenseEmail(address))
        Assert.Equal(Res.clsCheckLicenseStrings.ErrorMessageMissingLicenseInformation, licence.ErrorMessage)

        ' A version that is not a number makes reading throw, before any address is checked.
        WriteEmailLicence(licence.LicenseFileEmail, "hundert", "<Lizenzcode Email=""vera@beispiel.example"">falsch</Lizenzcode>")
        Assert.ThrowsAny(Of Exception)(Function() licence.GetLicenseEmailInformation())
    End Sub

    Private Shared Sub WriteEmailLicence(LicenceFile As String, Version As String, Codes As String)
        ' Version and Codes are inserted as raw XML text, so Codes may hold whole Lizenzcode
        ' elements.
        File.WriteAllText(LicenceFile, "<LicenseFileEmail><Lizenznehmer>Beispielhaus GmbH</Lizenznehmer><Ort>Bonn</Ort><Produkt>P</Produkt>" &
                          "<Version>" & Version & "</Version><Lizenzcodes>" & Codes & "</Lizenzcodes></LicenseFileEmail>")
    End Sub

    Private Shared Function Find(Of T As Control)(frm As Form, Name As String) As T
        ' The search goes through nested controls, and Single throws unless exactly one control
        ' has the name, so a duplicated or renamed control fails the test at once.
        Return CType(frm.Controls.Find(Name, True).Single(), T)
    End Function

    ''' <summary>Clicks Next; returns the refusal a message box showed, or Nothing when none was.</summary>
    Private Shared Function ClickNext(frm As frmCreatePdf) As String
        ' The private _ErrorMessage field is read only when a message box actually appeared, so a
        ' message left over from an earlier refusal is never returned for an accepted click.
        Return If(ClickShowsMessage(frm.btnNext), CStr(GetType(frmCreatePdf).GetField("_ErrorMessage", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)), Nothing)
    End Function
End Class
