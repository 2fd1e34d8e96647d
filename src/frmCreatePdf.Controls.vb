Imports System.ComponentModel
Imports System.IO
Imports Microsoft.Office.Interop


Partial Public Class frmCreatePdf
	Inherits Form

#Region " Steuerelemente"

	''' <summary>
	''' Runs the whole creation step in one of three ways. It can create PDFs directly from the
	''' active document, merge into a new result document and optionally export PDFs from it, or
	''' export PDFs from a merge result document already held in _doc.
	''' </summary>
	Private Sub btnCreate_Click(sender As Object, e As EventArgs) Handles btnCreate.Click
		Dim isRecordsToCombine As Boolean
		Dim doc As Word.Document = Nothing
		Dim bResult As Boolean

		' Runs before any branch, so it happens whether or not any files are created afterwards.
		CreateCustomXmlPart()
		RenameCancelButton()

		If Me.rdbCreatingWithoutMerging.Checked Then
			bResult = CreatePdfFiles()
		Else
			' isRecordsToCombine is False only when the "no creating" workbook option is checked;
			' both workbook options pass True to CreateMailMergeDocument.
			If Me.rdbNoCreating.Checked Then
				isRecordsToCombine = False
			Else
				isRecordsToCombine = True
			End If

			' With OnlyMerging checked, the new merge document is neither exported nor closed, and
			' bResult stays False. So no folder, PDF or workbook follow-up runs.
			If Not _IsMailmergeResultDocument Then
				doc = CreateMailMergeDocument(isRecordsToCombine)

				If Me.rdbCreatingWithMerging.Checked AndAlso doc IsNot Nothing Then
					bResult = CreatePdfFilesFromMailmergeDocument(doc)
					CloseMailmergeDocument(doc)
				End If
			Else
				' _doc is the active document that CheckActiveDocument stored; it is exported here
				' but not closed.
				bResult = CreatePdfFilesFromMailmergeDocument(_doc)
			End If
		End If

		' The follow-up steps run only after a successful PDF creation, and the Excel workbook is
		' skipped when the "no creating" option is checked.
		If bResult Then
			OpenBasefolder()
			OpenPdfFiles()

			If Not Me.rdbNoCreating.Checked Then
				ReplaceColumnNamesInArray()
				CreateExcelWorkbookForSerienmail()
			End If
		End If

		' Focus moves to the cancel button whether or not creation succeeded.
		btnCancel.Focus()
	End Sub

	Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
		Me.Close()
	End Sub

	''' <summary>
	''' UpdateUI disables btnPrevious on page 1, so this button cannot take _PageNumber below 1.
	''' </summary>
	Private Sub btnPrevious_Click(sender As Object, e As EventArgs) Handles btnPrevious.Click
		Me._PageNumber -= 1
		UpdateUI()
	End Sub

	''' <summary>
	''' Checks the current page before moving on. Page 1 checks the PDF settings, page 2 the
	''' workbook settings, and page 3 the options, after which the values are copied to the summary
	''' controls. Page 4 and later advance unconditionally.
	''' </summary>
	Private Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click
		Dim check As Boolean = False

		Select Case _PageNumber
			Case 1
				If Me.CheckPanelPdfFiles() Then
					check = True
				End If
			Case 2
				If Me.CheckPanelSerienmail() Then
					check = True
				End If
			Case 3
				If CheckPanelOptions() Then
					check = True
					ApplyControlValuesFromPanelPdfFile()
				End If
			Case 4
				check = True
			Case Else
				check = True
		End Select

		If check Then
			_PageNumber += 1
			' The left-panel button of the page just reached is found by name, e.g. _cButton & "3"
			' for page 3, and enabled so the user can jump back to it later.
			If _PageNumber <= _PageCount Then
				tlpSerienbriefPdf.Controls(_cButton & _PageNumber.ToString()).Enabled = True
				UpdateUI()
			End If
		Else
			' When the check set no message, a failed check just keeps the current page without
			' showing a dialog.
			If Not String.IsNullOrEmpty(_ErrorMessage) Then
				MessageBox.Show(_ErrorMessage, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Information)
			End If
		End If
	End Sub

	''' <summary>
	''' The page number is the fourth character of the button name, e.g. "btn2" gives page 2, so the
	''' three buttons must keep this naming. Later pages are then disabled and must be reached
	''' through Next again.
	''' </summary>
	Private Sub btnPanel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btn1.Click, btn2.Click, btn3.Click
		_PageNumber = Integer.Parse(CType(sender, Control).Name.Substring(3, 1))
		UpdateUI()
		DisableButtonsInLeftPanel()
	End Sub

	''' <summary>
	''' When the workbook folder is still empty, it takes the chosen PDF folder as its default. The
	''' dialog is shared with the workbook browse button, so its description is set on every call.
	''' </summary>
	Private Sub btnBrowseDirectoryPdfFiles_Click(sender As Object, e As EventArgs) Handles btnBrowseDirectoryPdfFiles.Click
		Dim Description As String = My.Resources.frmCreatePdfStrings.DescriptionPdfFile

		With fdbPdfFile
			.Description = Description
			.ShowNewFolderButton = True

			If .ShowDialog() = DialogResult.OK Then
				Me.tboOrdner.Text = .SelectedPath
				If Me.tboDirectoryWorkbook.TextLength = 0 Then
					Me.tboDirectoryWorkbook.Text = .SelectedPath
				End If
			End If
		End With
	End Sub

	''' <summary>
	''' Uses the same folder dialog as the PDF browse button and resets the description so the
	''' prompt fits this folder.
	''' </summary>
	Private Sub btnBrowseDirectoryWorkbook_Click(sender As Object, e As EventArgs) Handles btnBrowseDirectoryWorkbook.Click
		Dim Description As String = My.Resources.frmCreatePdfStrings.DescriptionExcelWorkbook

		With fdbPdfFile
			.Description = Description
			.ShowNewFolderButton = True

			If .ShowDialog() = DialogResult.OK Then
				Me.tboDirectoryWorkbook.Text = .SelectedPath
			End If
		End With
	End Sub

	Private Sub btnSelectAllMailmergeFields_Click(sender As Object, e As EventArgs) Handles btnSelectAllMailmergeFields.Click
		SetApplyColumnForAllMailmergeFields(True)
	End Sub

	Private Sub btnUnselectAllMailmergeFields_Click(sender As Object, e As EventArgs) Handles btnUnselectAllMailmergeFields.Click
		SetApplyColumnForAllMailmergeFields(False)
	End Sub

	''' <summary>
	''' These handlers copy each newly checked option to its "2" twin on the summary page;
	''' unchecking is not copied.
	''' </summary>
	Private Sub rdbCreatingWithoutSaving_CheckedChanged(sender As Object, e As EventArgs) Handles rdbCreatingWithoutSaving.CheckedChanged
		If Me.rdbCreatingWithoutSaving.Checked Then
			Me.rdbCreatingWithoutSaving2.Checked = True
		End If
	End Sub

	Private Sub rdbNoCreating_CheckedChanged(sender As Object, e As EventArgs) Handles rdbNoCreating.CheckedChanged
		If Me.rdbNoCreating.Checked Then
			Me.rdbNoCreating2.Checked = True
		End If
	End Sub

	Private Sub rdbCreatingWithSaving_CheckedChanged(sender As Object, e As EventArgs) Handles rdbCreatingWithSaving.CheckedChanged
		If Me.rdbCreatingWithSaving.Checked Then
			Me.rdbCreatingWithSaving2.Checked = True
		End If
	End Sub

	Private Sub rdbAppendNewAttachment_CheckedChanged(sender As Object, e As EventArgs) Handles rdbAppendNewAttachment.CheckedChanged
		If Me.rdbAppendNewAttachment.Checked Then
			Me.rdbAppendNewAttachment2.Checked = True
		End If
	End Sub

	''' <summary>
	''' The parameter-insertion group is enabled only for the choices that actually merge.
	''' </summary>
	Private Sub rdbCreatingWithoutMerging_CheckedChanged(sender As Object, e As EventArgs) Handles rdbCreatingWithoutMerging.CheckedChanged
		If Me.rdbCreatingWithoutMerging.Checked Then
			Me.gboInsertParameters.Enabled = False
		End If
	End Sub

	Private Sub rdbCreatingWithMerging_CheckedChanged(sender As Object, e As EventArgs) Handles rdbCreatingWithMerging.CheckedChanged
		If Me.rdbCreatingWithMerging.Checked Then
			Me.gboInsertParameters.Enabled = True
		End If
	End Sub

	''' <summary>
	''' ResetTextboxesFromTo sits outside the If, so it runs on both the check and the uncheck
	''' event.
	''' </summary>
	Private Sub rdbAllRecords_CheckedChanged(sender As Object, e As EventArgs) Handles rdbAllRecords.CheckedChanged
		If Me.rdbAllRecords.Checked Then
			Me.rdbAllRecords2.Checked = True
		End If

		ResetTextboxesFromTo(Me.rdbAllRecords)
	End Sub

	Private Sub rdbCurrentRecord_CheckedChanged(sender As Object, e As EventArgs) Handles rdbCurrentRecord.CheckedChanged
		If Me.rdbCurrentRecord.Checked Then
			Me.rdbCurrentRecord2.Checked = True
		End If

		ResetTextboxesFromTo(Me.rdbCurrentRecord)
	End Sub

	''' <summary>
	''' Only the from/to choice enables the range boxes; the other two range choices go through
	''' ResetTextboxesFromTo instead.
	''' </summary>
	Private Sub rdbFromTo_CheckedChanged(sender As Object, e As EventArgs) Handles rdbFromTo.CheckedChanged
		If Me.rdbFromTo.Checked Then
			Me.rdbFromTo2.Checked = True
			tboFrom.Enabled = True
			tboTo.Enabled = True
		End If
	End Sub

	Private Sub rdbOnlyMerging_CheckedChanged(sender As Object, e As EventArgs) Handles rdbOnlyMerging.CheckedChanged
		If Me.rdbOnlyMerging.Checked Then
			Me.gboInsertParameters.Enabled = True
		End If
	End Sub

	''' <summary>
	''' The field name is taken from SelectedValue and inserted as a placeholder; the checks avoid
	''' acting on an empty list or no selection.
	''' </summary>
	Private Sub lboMailMergeFields_DoubleClick(sender As Object, e As EventArgs) Handles lboMailMergeFields.DoubleClick
		If lboMailMergeFields.Items.Count > 0 AndAlso lboMailMergeFields.SelectedIndex >= 0 Then
			InsertFieldnameAsPlaceholder(lboMailMergeFields.SelectedValue.ToString())
		End If
	End Sub

	''' <summary>
	''' Only a single click starts a copy drag of the field name, which leaves double-clicks to the
	''' DoubleClick handler. The PDF folder and file name boxes accept the drop.
	''' </summary>
	Private Sub lboMailMergeFields_MouseDown(sender As Object, e As MouseEventArgs) Handles lboMailMergeFields.MouseDown
		If lboMailMergeFields.Items.Count > 0 AndAlso lboMailMergeFields.SelectedIndex >= 0 AndAlso e.Clicks = 1 Then
			DoDragDrop(lboMailMergeFields.SelectedValue.ToString(), DragDropEffects.Copy)
		End If
	End Sub

	''' <summary>
	''' Every drag over the box is shown as a copy; InsertTextIntoTextBox reads the dropped data.
	''' </summary>
	Private Sub tboOrdner_DragOver(sender As Object, e As DragEventArgs) Handles tboOrdner.DragOver
		e.Effect = DragDropEffects.Copy
	End Sub

	Private Sub tboOrdner_DragDrop(sender As Object, e As DragEventArgs) Handles tboOrdner.DragDrop
		InsertTextIntoTextBox(Me.tboOrdner, e)
	End Sub

	Private Sub tboDateiname_DragOver(sender As Object, e As DragEventArgs) Handles tboDateiname.DragOver
		e.Effect = DragDropEffects.Copy
	End Sub

	Private Sub tboDateiname_DragDrop(sender As Object, e As DragEventArgs) Handles tboDateiname.DragDrop
		InsertTextIntoTextBox(Me.tboDateiname, e)
	End Sub

	''' <summary>
	''' The same menu item is switched on each right-click: off for the workbook folder and on for
	''' the PDF folder. As a result, the folder placeholder is offered only for the PDF folder path.
	''' </summary>
	Private Sub tboDirectoryWorkbook_MouseDown(sender As Object, e As MouseEventArgs) Handles tboDirectoryWorkbook.MouseDown
		If e.Button = Windows.Forms.MouseButtons.Right Then
			tsmInsertPlaceholderFolder.Enabled = False
		End If
	End Sub

	Private Sub tboOrdner_MouseDown(sender As Object, e As MouseEventArgs) Handles tboOrdner.MouseDown
		If e.Button = Windows.Forms.MouseButtons.Right Then
			tsmInsertPlaceholderFolder.Enabled = True
		End If
	End Sub

	''' <summary>
	''' Both range boxes are mandatory and must lie within the activated record range; see
	''' ValidateTextboxOnInteger.
	''' </summary>
	Private Sub tboTo_Validating(sender As Object, e As CancelEventArgs) Handles tboTo.Validating
		ValidateTextboxOnInteger(Me.tboTo, e, True)
	End Sub

	Private Sub tboFrom_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tboFrom.KeyPress
		CheckNumberOrBackspace(Me.tboFrom, e)
	End Sub

	Private Sub tboTo_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tboTo.KeyPress
		CheckNumberOrBackspace(Me.tboTo, e)
	End Sub

	Private Sub tboFrom_Validating(sender As Object, e As CancelEventArgs) Handles tboFrom.Validating
		ValidateTextboxOnInteger(Me.tboFrom, e, True)
	End Sub

	''' <summary>
	''' Opens the PDF options dialog with the current options.
	''' </summary>
	Private Sub btnOptionsPdfFile_Click(sender As Object, e As EventArgs) Handles btnOptionsPdfFile.Click
		OpenFormOptionsPdfFile()
	End Sub

#End Region

#Region " Kontextmenü"

	''' <summary>
	''' The placeholder goes into whichever text box opened the menu; any other source control is
	''' ignored.
	''' </summary>
	Private Sub tsmInsertPlaceholderFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmInsertPlaceholderFolder.Click
		If TypeOf (cmsFolder.SourceControl) Is TextBox Then
			InsertPlaceholderInTextbox(CType(cmsFolder.SourceControl, TextBox))
		End If
	End Sub

	Private Sub tsmInsertPlaceholderFilename_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmInsertPlaceholderFilename.Click
		If TypeOf (cmsFilename.SourceControl) Is TextBox Then
			InsertPlaceholderInTextbox(CType(cmsFilename.SourceControl, TextBox))
		End If
	End Sub

	''' <summary>
	''' The six date items share this handler, and each item's Tag holds the date format passed on.
	''' The date is always inserted into tboDateiname, and a missing Tag makes ToString throw.
	''' </summary>
	Private Sub tsmInsertSystemDateFormat_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsmInsertSystemDateFormat1.Click, tsmInsertSystemDateFormat2.Click, tsmInsertSystemDateFormat3.Click, tsmInsertSystemDateFormat4.Click, tsmInsertSystemDateFormat5.Click, tsmInsertSystemDateFormat6.Click
		If TypeOf sender Is ToolStripMenuItem Then
			InsertPlaceholderSystemDateInTextbox(Me.tboDateiname, CType(sender, ToolStripMenuItem).Tag.ToString())
		End If
	End Sub

	''' <summary>
	''' CType throws if the control that opened the menu is not a TextBox.
	''' </summary>
	Private Sub tsmShowFolder_Click(sender As Object, e As EventArgs) Handles tsmShowBaseFolder.Click
		ShowFolder(CType(cmsFolder.SourceControl, TextBox))
	End Sub

#End Region

	Private Sub InitializeControls()

	End Sub

	''' <summary>
	''' For "all records" and "current record" the range boxes are locked and show the activated
	''' record range; only the from/to choice unlocks them (see rdbFromTo_CheckedChanged).
	''' </summary>
	Private Sub ResetTextboxesFromTo(rdb As RadioButton)
		If rdb.Checked Then
			Me.tboFrom.Text = _FirstActivatedRecordNumber.ToString()
			Me.tboTo.Text = _LastActivatedRecordNumber.ToString()
			Me.tboFrom.Enabled = False
			Me.tboTo.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Page 1: folder and file name must be given and usable, and every &lt;Placeholder&gt; in
	''' them must be a merge field of the document; a system date &lt;SD_...&gt; is allowed in the
	''' file name. Fills _PlaceholdersDirectory and _PlaceholdersFilename; on failure
	''' _ErrorMessage says why.
	''' </summary>
	Private Function CheckPanelPdfFiles() As Boolean
		Dim directory As String = Me.tboOrdner.Text.Trim()
		Dim filename As String = Me.tboDateiname.Text.Trim()
		Dim placeholdersDirectory As New List(Of String)
		Dim placeholdersFilename As New List(Of String)

		_ErrorMessage = Nothing
		_PlaceholdersDirectory = Nothing
		_PlaceholdersFilename = Nothing

		If directory.Length = 0 Then
			_ErrorMessage = My.Resources.frmCreatePdfStrings.MessageMissingDirectoryPdfFile
		ElseIf GetNameWithoutExtension(filename, _cExtensionPdf).Trim().Length = 0 Then
			_ErrorMessage = _cMessageMissingFilename
		ElseIf Not GetPlaceholders(directory, placeholdersDirectory) Then
			_ErrorMessage = String.Format(_cMessageInvalidPlaceholder, directory)
		ElseIf Not GetPlaceholders(filename, placeholdersFilename) Then
			_ErrorMessage = String.Format(_cMessageInvalidPlaceholder, filename)
		Else
			Dim fixedDirectory As String = RemovePlaceholders(directory, placeholdersDirectory)
			Dim fixedFilename As String = RemovePlaceholders(filename, placeholdersFilename)

			If Not IO.Path.IsPathRooted(fixedDirectory) OrElse fixedDirectory.IndexOfAny(IO.Path.GetInvalidPathChars()) >= 0 Then
				_ErrorMessage = String.Format(_cMessageInvalidDirectory, directory)
			ElseIf clsFunctions.HasFilenameInvalidCharacters(fixedFilename) Then
				_ErrorMessage = String.Format(_cMessageInvalidFilename, filename)
			Else
				For Each placeholder As String In placeholdersDirectory
					If placeholder.StartsWith(clsFunctions.GetSystemDatePrefix()) Then
						_ErrorMessage = String.Format(_cMessageSystemDateInDirectory, placeholder)
						Exit For
					ElseIf GetMailmergeFieldName(placeholder) Is Nothing Then
						_ErrorMessage = String.Format(_cMessageUnknownPlaceholder, placeholder)
						Exit For
					End If
				Next

				If String.IsNullOrEmpty(_ErrorMessage) Then
					For Each placeholder As String In placeholdersFilename
						If Not placeholder.StartsWith(clsFunctions.GetSystemDatePrefix()) AndAlso GetMailmergeFieldName(placeholder) Is Nothing Then
							_ErrorMessage = String.Format(_cMessageUnknownPlaceholder, placeholder)
							Exit For
						End If
					Next
				End If
			End If
		End If

		If Not String.IsNullOrEmpty(_ErrorMessage) Then
			Return False
		End If

		_PlaceholdersDirectory = placeholdersDirectory
		_PlaceholdersFilename = placeholdersFilename

		Return True
	End Function

	''' <summary>
	''' Collects the names between "&lt;" and "&gt;" once each, in their order, e.g. "&lt;Ort&gt;\&lt;Name&gt;"
	''' gives Ort and Name. False when a bracket is unpaired or nested or a name is empty.
	''' </summary>
	Private Function GetPlaceholders(Text As String, Placeholders As List(Of String)) As Boolean
		Dim position As Integer
		Dim closing As Integer
		Dim name As String

		Do While position < Text.Length
			If Text(position) = ">"c Then
				Return False
			ElseIf Text(position) = "<"c Then
				closing = Text.IndexOf(">"c, position + 1)
				If closing < 0 Then
					Return False
				End If
				name = Text.Substring(position + 1, closing - position - 1)
				If name.Trim().Length = 0 OrElse name.IndexOf("<"c) >= 0 Then
					Return False
				End If
				If Not Placeholders.Contains(name) Then
					Placeholders.Add(name)
				End If
				position = closing + 1
			Else
				position += 1
			End If
		Loop

		Return True
	End Function

	''' <summary>
	''' The text with each placeholder replaced by its bare name, so the fixed part can be checked
	''' for characters a path does not allow.
	''' </summary>
	Private Function RemovePlaceholders(Text As String, Placeholders As List(Of String)) As String
		Dim result As String = Text

		For Each placeholder As String In Placeholders
			result = result.Replace("<" & placeholder & ">", "X")
		Next

		Return result
	End Function

	''' <summary>
	''' The name without a trailing extension of any case, e.g. ".pdf" gives an empty name.
	''' </summary>
	Private Function GetNameWithoutExtension(Filename As String, Extension As String) As String
		If Filename.EndsWith(Extension, StringComparison.OrdinalIgnoreCase) Then
			Return Filename.Substring(0, Filename.Length - Extension.Length)
		End If

		Return Filename
	End Function

	''' <summary>
	''' The document's spelling of a merge field name compared without case, or Nothing when the
	''' document has no such field.
	''' </summary>
	Private Function GetMailmergeFieldName(Name As String) As String
		If _MailmergeFieldNames IsNot Nothing Then
			For Each field As clsMailmergeField In _MailmergeFieldNames
				If String.Compare(field.FieldName, Name, True) = 0 Then
					Return field.FieldName
				End If
			Next
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Page 2: with a workbook at least one field must be ticked, and when it is saved, folder and
	''' file name must be given. Sizes _arrSerienmail through GetSelectedMailmergeFieldsForSerienmail.
	''' </summary>
	Private Function CheckPanelSerienmail() As Boolean
		Dim result As Boolean = True

		_ErrorMessage = Nothing

		' Takes over a tick still being edited in the grid.
		Me.dgvFields.EndEdit()

		If Not Me.rdbNoCreating.Checked Then
			Try
				If GetSelectedMailmergeFieldsForSerienmail() = 0 Then
					_ErrorMessage = _cMessageNoFieldsSerienmail
				ElseIf Me.rdbCreatingWithSaving.Checked Then
					If Me.tboDirectoryWorkbook.Text.Trim().Length = 0 Then
						_ErrorMessage = _cMessageMissingDirectoryWorkbook
					ElseIf Not IO.Path.IsPathRooted(Me.tboDirectoryWorkbook.Text.Trim()) OrElse Me.tboDirectoryWorkbook.Text.IndexOfAny(IO.Path.GetInvalidPathChars()) >= 0 Then
						_ErrorMessage = String.Format(_cMessageInvalidDirectory, Me.tboDirectoryWorkbook.Text)
					ElseIf GetNameWithoutExtension(Me.tboFilenameWorkbook.Text.Trim(), _cExtensionXlsx).Trim().Length = 0 Then
						_ErrorMessage = _cMessageMissingFilenameWorkbook
					ElseIf clsFunctions.HasFilenameInvalidCharacters(Me.tboFilenameWorkbook.Text) Then
						_ErrorMessage = String.Format(_cMessageInvalidFilename, Me.tboFilenameWorkbook.Text)
					End If
				End If
			Catch ex As Exception
				_ErrorMessage = ex.Message
			End Try

			If Not String.IsNullOrEmpty(_ErrorMessage) Then
				result = False
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' Page 3: a from/to range must lie in the activated record range, the first number not above
	''' the last. With a workbook, _arrSerienmail is sized again for the range now chosen.
	''' </summary>
	Private Function CheckPanelOptions() As Boolean
		Dim fromRecord As Integer
		Dim toRecord As Integer

		_ErrorMessage = Nothing

		If Me.rdbFromTo.Checked Then
			If Not Integer.TryParse(Me.tboFrom.Text, fromRecord) OrElse Not Integer.TryParse(Me.tboTo.Text, toRecord) OrElse
				fromRecord < _FirstActivatedRecordNumber OrElse fromRecord > _LastActivatedRecordNumber OrElse
				toRecord < _FirstActivatedRecordNumber OrElse toRecord > _LastActivatedRecordNumber Then

				_ErrorMessage = String.Format(My.Resources.frmCreatePdfStrings.cMeldung, _FirstActivatedRecordNumber, _LastActivatedRecordNumber)
			ElseIf fromRecord > toRecord Then
				_ErrorMessage = _cMessageFromGreaterThanTo
			End If
		End If

		If String.IsNullOrEmpty(_ErrorMessage) AndAlso Not Me.rdbNoCreating.Checked Then
			GetSelectedMailmergeFieldsForSerienmail()
		End If

		Return String.IsNullOrEmpty(_ErrorMessage)
	End Function

	''' <summary>
	''' The file name starts as the bare PDF extension constant. Demo mode disables the from/to
	''' range, leaving only all records or the current record.
	''' </summary>
	Private Sub SetDefaults()
		Me.tboOrdner.Text = clsFunctions.GetPersonalFolder()
		Me.tboDateiname.Text = _cExtensionPdf

		If _IsDemoVersion Then
			Me.rdbFromTo.Enabled = False
		End If
	End Sub

	Private Sub SetCaption()
		Dim title As String = _cApplication

		If _IsDemoVersion Then
			' In demo mode, _cDemoVersion is formatted with the number 10 and appended to the
			' title.
			title &= String.Format(_cDemoVersion, 10)
		End If

		Me.Text = title
	End Sub

	''' <summary>
	''' Resets every left-panel control whose name has a digit at index 3 to white, then highlights
	''' the current page's button and brings its panel (_cPn &amp; page) to the front. Substring(3,
	''' 1) throws for names shorter than four characters, so every control in the table needs at
	''' least four. Page 1 allows only Next, the last page Previous and Create, and the pages
	''' between them Next and Previous.
	''' </summary>
	Private Sub UpdateUI()
		Dim pageNumber As Integer = 0

		For Each c As Control In tlpSerienbriefPdf.Controls
			Dim n As String = c.Name.Substring(3, 1)

			If Integer.TryParse(n, pageNumber) Then
				c.BackColor = Color.White
			End If
		Next

		tlpSerienbriefPdf.Controls(_cButton & _PageNumber.ToString()).BackColor = Color.LightBlue

		pnlContainer.Controls(_cPn & _PageNumber.ToString()).BringToFront()

		If _PageNumber = 1 Then
			btnNext.Enabled = True
			btnPrevious.Enabled = False
			btnCreate.Enabled = False
		ElseIf _PageNumber = _PageCount Then
			btnNext.Enabled = False
			btnPrevious.Enabled = True
			btnCreate.Enabled = True
		Else
			btnNext.Enabled = True
			btnPrevious.Enabled = True
			btnCreate.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Disables every button after the current page, so skipped pages must be checked again through
	''' Next, which re-enables them one at a time.
	''' </summary>
	Private Sub DisableButtonsInLeftPanel()
		If _PageNumber > 0 Then
			For i As Integer = _PageNumber + 1 To _PageCount
				tlpSerienbriefPdf.Controls(_cButton & i.ToString()).Enabled = False
			Next
		End If
	End Sub

	''' <summary>
	''' Called from Next after the options check on page 3. The workbook path is filled only when
	''' saving is chosen, e.g. folder "C:\Out" and name "List.xlsx" give "C:\Out\List.xlsx".
	''' </summary>
	Private Sub ApplyControlValuesFromPanelPdfFile()
		Me.tboFolderPdfFile.Text = Me.tboOrdner.Text
		Me.tboFilenamePdf.Text = Me.tboDateiname.Text

		If Me.rdbCreatingWithSaving.Checked Then
			Me.tboExcelWorkbookSerienmail.Text = Path.Combine(Me.tboDirectoryWorkbook.Text, Me.tboFilenameWorkbook.Text)
		Else
			Me.tboExcelWorkbookSerienmail.Text = Nothing
		End If

		Me.tboFrom2.Text = Me.tboFrom.Text
		Me.tboTo2.Text = Me.tboTo.Text
	End Sub

	''' <summary>
	''' Restores the stored settings from the custom XML part found by namespace, reading each value
	''' by element name with the part's prefix. Numeric text is cast to the enums, while other text
	''' falls back to NoCreating, Skip, CreatingWithoutMerging and EndOfDocument. Without a part,
	''' every local keeps its default: enums 0, Booleans False, strings Nothing.
	''' </summary>
	Private Sub SetFormFields()
		Dim cxp As Microsoft.Office.Core.CustomXMLPart
		Dim prefix As String = Nothing

		Dim pdfFileDirectory As String = Nothing
		Dim pdfFileName As String = Nothing

		Dim workbookDirectory As String = Nothing
		Dim workbookFileName As String = Nothing
		Dim workbookMode As enWorkbookMode
		Dim existingFileMode As enExistingFileMode
		Dim mergeMode As enMergeMode
		Dim insertParameterMode As enInsertParameterMode

		Dim value As String
		Dim openBaseFolder As Boolean
		Dim openPdfFiles As Boolean

		cxp = GetCustomXmlPartByNamespace(_cNamespaceSelvevik)

		If cxp IsNot Nothing Then
			prefix = GetPrefix(cxp)

			pdfFileDirectory = GetValueFromCustomXmlPart(cxp, "pdfdirectory", prefix)
			pdfFileName = GetValueFromCustomXmlPart(cxp, "pdffilename", prefix)

			workbookDirectory = GetValueFromCustomXmlPart(cxp, "workbookdirectory", prefix)
			workbookFileName = GetValueFromCustomXmlPart(cxp, "workbookfilename", prefix)

			value = GetValueFromCustomXmlPart(cxp, "workbookmode", prefix)
			If IsNumeric(value) Then
				workbookMode = CType(CInt(value), enWorkbookMode)
			Else
				workbookMode = enWorkbookMode.NoCreating
			End If

			value = GetValueFromCustomXmlPart(cxp, "existingfilemode", prefix)
			If IsNumeric(value) Then
				existingFileMode = CType(CInt(value), enExistingFileMode)
			Else
				existingFileMode = enExistingFileMode.Skip
			End If

			value = GetValueFromCustomXmlPart(cxp, "mergemode", prefix)
			If IsNumeric(value) Then
				mergeMode = CType(CInt(value), enMergeMode)
			Else
				mergeMode = enMergeMode.CreatingWithoutMerging
			End If

			value = GetValueFromCustomXmlPart(cxp, "insertparametermode", prefix)
			If IsNumeric(value) Then
				insertParameterMode = CType(CInt(value), enInsertParameterMode)
			Else
				insertParameterMode = enInsertParameterMode.EndOfDocument
			End If

			_OptionsPdfFile = New clsOptionsPdfFile

			value = GetValueFromCustomXmlPart(cxp, "documentproperties", prefix)
			_OptionsPdfFile.IncludeDocProps = GetValueAsBoolean(value)

			value = GetValueFromCustomXmlPart(cxp, "documentstructuretags", prefix)
			_OptionsPdfFile.DocStructureTags = GetValueAsBoolean(value)

			value = GetValueFromCustomXmlPart(cxp, "pdfacompliant", prefix)
			_OptionsPdfFile.PdfACompatible = GetValueAsBoolean(value)

			value = GetValueFromCustomXmlPart(cxp, "savetextasbitmap", prefix)
			_OptionsPdfFile.BitmapMissingFonts = GetValueAsBoolean(value)

			value = GetValueFromCustomXmlPart(cxp, "openbasefolder", prefix)
			openBaseFolder = GetValueAsBoolean(value)

			value = GetValueFromCustomXmlPart(cxp, "openpdffiles", prefix)
			openPdfFiles = GetValueAsBoolean(value)
		End If

		' An empty or missing file name falls back to the bare extension, as in SetDefaults.
		If String.IsNullOrEmpty(pdfFileName) Then
			pdfFileName = _cExtensionPdf
		End If

		If String.IsNullOrEmpty(workbookFileName) Then
			workbookFileName = _cExtensionXlsx
		End If

		Me.gboPdfFile.Enabled = True
		Me.gboMailmergeFieldsForPlaceholder.Enabled = True
		Me.gboOptionWorkbookSerienmail.Enabled = True
		Me.gboSelection.Enabled = True
		Me.gboOptionenOverwrite.Enabled = True

		' Only non-empty stored values replace what SetDefaults put into the boxes.
		If Not String.IsNullOrEmpty(pdfFileDirectory) Then
			Me.tboOrdner.Text = pdfFileDirectory
		End If

		If Not String.IsNullOrEmpty(pdfFileName) Then
			Me.tboDateiname.Text = pdfFileName
		End If

		If Not String.IsNullOrEmpty(workbookDirectory) Then
			Me.tboDirectoryWorkbook.Text = workbookDirectory
		End If

		If Not String.IsNullOrEmpty(pdfFileName) Then
			Me.tboFilenameWorkbook.Text = workbookFileName
		End If

		If workbookMode = enWorkbookMode.CreatingWithoutSaving Then
			Me.rdbCreatingWithoutSaving.Checked = True
		ElseIf workbookMode = enWorkbookMode.CreatingWithSaving Then
			Me.rdbCreatingWithSaving.Checked = True
		Else
			Me.rdbNoCreating.Checked = True
		End If

		If existingFileMode = enExistingFileMode.Overwrite Then
			Me.rdbOverwrite.Checked = True
		ElseIf existingFileMode = enExistingFileMode.CreateWithUniqueNumber Then
			Me.rdbCreateNewFileName.Checked = True
		Else
			Me.rdbSkip.Checked = True
		End If

		Me.chkOpenBaseFolder.Checked = openBaseFolder
		Me.chkOpenPdfFiles.Checked = openPdfFiles

		' Only these two merge modes are applied; any other value leaves the radio buttons as they
		' are.
		If mergeMode = enMergeMode.CreatingWithMerging Then
			Me.rdbCreatingWithMerging.Checked = True
		ElseIf mergeMode = enMergeMode.OnlyMerging Then
			Me.rdbOnlyMerging.Checked = True
		End If

		If insertParameterMode = enInsertParameterMode.CursorPosition Then
			Me.rdbInsertParametersCursorPosition.Checked = True
		End If

		' A merge result document cannot be merged again, so these controls are locked whatever
		' the stored settings say.
		If _IsMailmergeResultDocument Then
			Me.rdbCurrentRecord.Enabled = False
			Me.gboMerge.Enabled = False
			Me.gboInsertParameters.Enabled = False
		End If
	End Sub

	''' <summary>
	''' Asks the part's namespace manager which prefix maps to the namespace, so the XPath in
	''' GetValueFromCustomXmlPart matches however the part declares it.
	''' </summary>
	Private Function GetPrefix(ByRef cxp As Microsoft.Office.Core.CustomXMLPart) As String

		Return cxp.NamespaceManager.LookupPrefix(_cNamespaceSelvevik)
	End Function

	''' <summary>
	''' The comparison ignores case, so "True" or "TRUE" give True; Nothing or any other text gives
	''' False.
	''' </summary>
	Private Function GetValueAsBoolean(value As String) As Boolean
		Dim result As Boolean

		If String.Compare(value, "true", True) = 0 Then
			result = True
		End If

		Return result
	End Function

	''' <summary>
	''' Builds the XPath "//prefix:name", e.g. prefix "ns0" and "pdfdirectory" give
	''' "//ns0:pdfdirectory", and takes the first match anywhere in the part. A missing node or any
	''' exception returns Nothing, so callers treat both the same way.
	''' </summary>
	Private Function GetValueFromCustomXmlPart(ByRef cxp As Microsoft.Office.Core.CustomXMLPart, Nodename As String, Prefix As String) As String
		Dim node As Microsoft.Office.Core.CustomXMLNode
		Dim value As String = Nothing

		Try
			node = cxp.SelectSingleNode("//" & Prefix & ":" & Nodename)

			If node IsNot Nothing Then
				value = node.Text
			End If

		Catch ex As Exception
		End Try

		Return value
	End Function

	''' <summary>
	''' Accepts either a main document connected to its data source with no wizard step running, or
	''' a normal document recognised as a merge result. The message goes to tboNotes with the cursor
	''' at the start. A failure disables Next, and _ErrorMessage is cleared at the end so its text
	''' cannot reach btnNext_Click.
	''' </summary>
	Private Function CheckActiveDocument() As Boolean
		Dim result As Boolean
		Dim app As Word.Application
		Dim Msg As String = Nothing

		Dim messageNoDocument As String = My.Resources.frmCreatePdfStrings.cMessageNoDocument
		Dim messageSerienbrief As String = My.Resources.frmCreatePdfStrings.cMessageSerienbrief
		Dim messageWrongStatus As String = My.Resources.frmCreatePdfStrings.cMessageWrongStatus
		Dim messageWizard As String = My.Resources.frmCreatePdfStrings.cMessageWizard
		Dim messageNoFields As String = My.Resources.frmCreatePdfStrings.cMessageNoFields

		app = Globals.ThisAddIn.Application

		If app.Documents.Count > 0 Then
			' Every later step in this form works on the _doc stored here.
			_doc = app.ActiveDocument

			If _doc.MailMerge.State <> Word.WdMailMergeState.wdNormalDocument Then
				If _doc.MailMerge.State = Word.WdMailMergeState.wdMainAndDataSource Then
					If _doc.MailMerge.WizardState = 0 Then
						result = True

						' When no merge field is in the main text, text boxes, headers and footers
						' are searched. If none are found the note is shown, but result stays
						' True.
						If _doc.MailMerge.Fields.Count = 0 Then
							' Checking for MailmergeFields in other places
							If Not ExistMailMergeFieldsInOtherPlaces() Then
								Msg = messageNoFields
							End If
						End If
					Else
						Msg = messageWizard
					End If
				Else
					Msg = messageWrongStatus
				End If
			Else
				' CheckForMailmergeDocument leaves a specific reason in _ErrorMessage, which is
				' preferred over the generic message.
				If CheckForMailmergeDocument() Then
					' This is a mailmerge document
					_IsMailmergeResultDocument = True
					result = True
				Else
					If Not String.IsNullOrEmpty(_ErrorMessage) Then
						Msg = _ErrorMessage
					Else
						Msg = messageSerienbrief
					End If
				End If
			End If
		Else
			Msg = messageNoDocument
		End If

		If Not String.IsNullOrEmpty(Msg) Then
			Me.tboNotes.Text = Msg
			Me.tboNotes.SelectionLength = 0
			Me.tboNotes.SelectionStart = 0
		End If

		If Not result Then
			Me.btnNext.Enabled = False
		End If

		_ErrorMessage = Nothing

		Return result
	End Function

	''' <summary>
	''' Searches text boxes, headers and footers in that order and stops at the first place that
	''' holds merge fields.
	''' </summary>
	Private Function ExistMailMergeFieldsInOtherPlaces() As Boolean
		Dim result As Boolean = True

		Dim Info As New clsInfoDocument

		Info.doc = _doc

		If Not Info.CheckForMailmergeFieldsInTextboxes() Then
			If Not Info.CheckForMailmergeFieldsInHeader() Then
				If Not Info.CheckForMailmergeFieldsInFooter() Then
					result = False
				End If
			End If
		End If

		Info = Nothing

		Return result
	End Function

	''' <summary>
	''' A merge result is recognised only when all of these hold: the document has variables, its
	''' filename variable lists at least one field, it has more than one section, and the content
	''' control in section 1 holds at least that many values. _CountPages is set as a side effect
	''' even when the document is not recognised.
	''' </summary>
	Private Function CheckForMailmergeDocument() As Boolean
		Dim result As Boolean
		Dim countMailmergeFields As Integer
		Dim documentVariables As List(Of DocumentVariableModel)
		Dim repo As DocumentVariableRepository
		Dim message As String = My.Resources.frmCreatePdfStrings.MessageMailmergeFields

		_ErrorMessage = Nothing

		If _doc.Variables.Count > 0 Then
			repo = New DocumentVariableRepository(_doc)
			documentVariables = repo.GetDocumentVariables()

			countMailmergeFields = GetCountFieldsFromDocumentVariableSelvevikSerienbrief(documentVariables)
			_CountPages = GetCountPagesFromDocumentVariableSelvevikSerienbrief(documentVariables)

			If countMailmergeFields > 0 AndAlso _doc.Sections.Count > 1 Then
				If IsContentControlSerienbriefPdfInSection1Ok(countMailmergeFields) Then
					result = True
				Else
					_ErrorMessage = message
				End If
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' Counts the semicolon-separated entries, e.g. "Name;City;Zip" gives 3. A missing variable or
	''' a value of zero or one character gives 0.
	''' </summary>
	Private Function GetCountFieldsFromDocumentVariableSelvevikSerienbrief(DocumentVariables As List(Of DocumentVariableModel)) As Integer
		Dim result As Integer
		Dim variable As DocumentVariableModel

		variable = DocumentVariables.Where(Function(var) var.VariableName = clsFunctions.GetDocumentVariableFilename()).FirstOrDefault

		If variable IsNot Nothing Then
			If variable.Value.Length > 1 Then
				result = variable.Value.Split(";"c).Count
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' A missing variable gives 0; a value that is not numeric makes CInt throw.
	''' </summary>
	Private Function GetCountPagesFromDocumentVariableSelvevikSerienbrief(DocumentVariables As List(Of DocumentVariableModel)) As Integer
		Dim result As Integer
		Dim variable As DocumentVariableModel

		variable = DocumentVariables.Where(Function(var) var.VariableName = clsFunctions.GetDocumentVariablePages()).FirstOrDefault

		If variable IsNot Nothing Then
			result = CInt(variable.Value)
		End If

		Return result
	End Function

	''' <summary>
	''' Reads the values held in content controls in section 1. Nothing, or fewer values than
	''' fields, fails the check.
	''' </summary>
	Private Function IsContentControlSerienbriefPdfInSection1Ok(CountMailmergeFields As Integer) As Boolean
		Dim result As Boolean
		Dim range As Word.Range
		Dim mm As clsMailmergeDocument
		Dim values As List(Of String)

		range = _doc.Sections(1).Range
		mm = New clsMailmergeDocument(_doc)
		values = mm.GetFieldValuesFromContentControl(range)

		If values IsNot Nothing Then
			If values.Count >= CountMailmergeFields Then
				result = True
			End If
		End If

		Return result
	End Function

	''' <summary>
	''' Counts only MERGEFIELD, MERGEREC and MERGESEQ fields in the document's Fields collection.
	''' </summary>
	Private Function GetCountMailmergeFields() As Integer
		Dim result As Integer

		For Each field As Word.Field In _doc.Fields
			Select Case field.Type
				Case Word.WdFieldType.wdFieldMergeField,
						 Word.WdFieldType.wdFieldMergeRec,
						 Word.WdFieldType.wdFieldMergeSeq

					result += 1
			End Select
		Next

		Return result
	End Function

	''' <summary>
	''' The Get* calls fill clsInfoDocument before its properties are read. The range boxes are
	''' preset to the activated record range, which ValidateTextboxOnInteger later uses as its
	''' bounds.
	''' </summary>
	Private Sub GetMailmergeInfo()
		Dim Info As New clsInfoDocument(_doc)

		With Info
			.GetAttachedTemplateInfo()
			.GetDocumentInfo()
			.GetMailMergeInfo()
			.GetCountTablesOfContents()
			.GetCountPages()
			.GetCountSections()
		End With

		Try
			' Get Values from class clsInfoDocument

			_DatasourceQueryString = Info.DatasourceQueryString
			_CountRecords = Info.CountRecords
			_FirstActivatedRecordNumber = Info.FirstActivatedRecordNumber
			tboFrom.Text = _FirstActivatedRecordNumber.ToString
			_LastActivatedRecordNumber = Info.LastActivatedRecordNumber
			tboTo.Text = _LastActivatedRecordNumber.ToString()

			_CountTablesOfContents = Info.CountTablesOfContents
			_CountPages = Info.CountPages
			_CountSections = Info.CountSections

		Catch ex As Exception
			MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' In a merge result, every section after the first counts as one record, e.g. 11 sections give
	''' records 1 to 10.
	''' </summary>
	Private Sub GetMailmergeInfoFromMailmergeDocument()

		Try
			_DatasourceQueryString = _doc.FullName
			_CountRecords = _doc.Sections.Count - 1
			_FirstActivatedRecordNumber = 1
			_LastActivatedRecordNumber = _CountRecords

			tboFrom.Text = _FirstActivatedRecordNumber.ToString()
			tboTo.Text = _LastActivatedRecordNumber.ToString()

		Catch ex As Exception
			MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
	End Sub

	''' <summary>
	''' A pending license check message takes priority over any stored license error.
	''' </summary>
	Private Sub CheckLicense()

		If pMustLicenseBeChecked Then
			tboNotes.Text = _cMessageCheckLicense
		Else
			If Not String.IsNullOrEmpty(pLicenseErrorMessage) Then
				tboNotes.Text = pLicenseErrorMessage
			End If
		End If
	End Sub

	''' <summary>
	''' For a range of 3 to 8, "2" and "abc" are rejected and "5" is accepted; an empty box is
	''' rejected when Mandatory is set. Setting Cancel keeps focus in the box with its text
	''' selected, and cMeldung receives the first number as {0} and the last as {1}.
	''' </summary>
	Private Sub ValidateTextboxOnInteger(tbo As TextBox, e As CancelEventArgs, Mandatory As Boolean)
		Dim message As String = My.Resources.frmCreatePdfStrings.cMeldung
		Dim result As Boolean = True
		Dim i As Integer

		If tbo.TextLength > 0 Then
			If Not Integer.TryParse(tbo.Text, i) OrElse i < _FirstActivatedRecordNumber OrElse i > _LastActivatedRecordNumber Then
				result = False
			End If
		Else
			If Mandatory Then
				result = False
			End If
		End If

		If Not result Then
			tbo.SelectAll()
			MessageBox.Show(String.Format(message, _FirstActivatedRecordNumber, _LastActivatedRecordNumber), _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Warning)
			e.Cancel = True
		End If
	End Sub

	''' <summary>
	''' Errors are not thrown: the method returns False and shows the exception text in tboNotes,
	''' leaving _MailmergeFieldNames as it was.
	''' </summary>
	Private Function GetMailmergeFieldNames() As Boolean
		Dim result As Boolean = True
		Dim fields As clsDocumentMailmergeFields

		fields = New clsDocumentMailmergeFields(_doc)

		Try
			_MailmergeFieldNames = fields.GetMailmergeFieldNames()
		Catch ex As Exception
			result = False
			tboNotes.Text = ex.Message
		End Try

		fields = Nothing

		Return result
	End Function

	''' <summary>
	''' For a merge result document: the fields named in its filename document variable, in that
	''' order, which is the order of the values in each section's content control. False when there
	''' are none; errors go to tboNotes as in GetMailmergeFieldNames.
	''' </summary>
	Private Function GetMailmergeFieldNamesFromMailmergeDocument() As Boolean
		Dim result As Boolean
		Dim repo As DocumentVariableRepository
		Dim variable As DocumentVariableModel
		Dim fields As New List(Of clsMailmergeField)

		Try
			repo = New DocumentVariableRepository(_doc)
			variable = repo.GetDocumentVariables().Where(Function(var) var.VariableName = clsFunctions.GetDocumentVariableFilename()).FirstOrDefault

			If variable IsNot Nothing AndAlso Not String.IsNullOrEmpty(variable.Value) AndAlso variable.Value.Trim().Length > 0 Then
				For Each name As String In variable.Value.Split(";"c)
					fields.Add(New clsMailmergeField With {.FieldName = name, .CaptionSerienmail = name, .ApplyFieldToSerienmail = True})
				Next
			End If

			_MailmergeFieldNames = fields
			result = fields.Count > 0
		Catch ex As Exception
			result = False
			tboNotes.Text = ex.Message
		End Try

		Return result
	End Function

	''' <summary>
	''' Shows _MailmergeFieldNames in dgvFields: the field name (read only), the caption for the
	''' workbook (to edit) and, in column index 2, the box that takes the field into the workbook.
	''' </summary>
	Private Sub ChangeSettingsDatagridView()
		With Me.dgvFields
			.AutoGenerateColumns = False
			.Columns.Clear()
			.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colFieldName", .DataPropertyName = "FieldName", .HeaderText = "Seriendruckfeld", .ReadOnly = True, .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
			.Columns.Add(New DataGridViewTextBoxColumn With {.Name = "colCaptionSerienmail", .DataPropertyName = "CaptionSerienmail", .HeaderText = "Spaltenüberschrift", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
			.Columns.Add(New DataGridViewCheckBoxColumn With {.Name = "colApplyFieldToSerienmail", .DataPropertyName = "ApplyFieldToSerienmail", .HeaderText = "Übernehmen", .Width = 80})
			.DataSource = New BindingList(Of clsMailmergeField)(_MailmergeFieldNames)
		End With
	End Sub

	''' <summary>
	''' Lists the field names in lboMailMergeFields; its SelectedValue is the name.
	''' </summary>
	Private Sub FillListboxMailmergeFields()
		Me.lboMailMergeFields.DataSource = _MailmergeFieldNames.Select(Function(field) field.FieldName).ToList()
	End Sub
End Class
