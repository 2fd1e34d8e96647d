Imports System.IO
Imports System.Security.Cryptography

Partial Public Class frmCreatePdf
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prepares the merge-to-PDF dialog when it loads. First it shows the first page panel and
    ''' counts the pages. It then runs a fixed chain of setup calls. Once CheckActiveDocument
    ''' returns True, the flag _IsMailmergeResultDocument decides which pair of calls reads the
    ''' merge data and field names. Only when fields are found are the grid, the saved field values,
    ''' the field list and the licence check handled. Any exception from that chain ends the setup
    ''' and is shown to the user.
    ''' </summary>
    Friend WithEvents lblFilename As System.Windows.Forms.Label
    Friend WithEvents lblFolder As System.Windows.Forms.Label
    Friend WithEvents lblCreatingPdfFiles As System.Windows.Forms.Label
    Friend WithEvents gboMerge As System.Windows.Forms.GroupBox
    Friend WithEvents rdbCreatingWithoutMerging As System.Windows.Forms.RadioButton
    Friend WithEvents rdbOnlyMerging As System.Windows.Forms.RadioButton
    Friend WithEvents rdbCreatingWithMerging As System.Windows.Forms.RadioButton
    Friend WithEvents chkOpenPdfFiles As System.Windows.Forms.CheckBox
    Friend WithEvents chkOpenBaseFolder As System.Windows.Forms.CheckBox
    Friend WithEvents rdbCreatingWithSaving2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbCreatingWithoutSaving2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbNoCreating2 As System.Windows.Forms.RadioButton
    Friend WithEvents lblOrdner As System.Windows.Forms.Label
    Friend WithEvents gboNotes As System.Windows.Forms.GroupBox
    Friend WithEvents tboNotes As System.Windows.Forms.TextBox
    Friend WithEvents gboNotes2 As System.Windows.Forms.GroupBox
    Friend WithEvents tboNotes2 As System.Windows.Forms.TextBox
    Friend WithEvents rdbAppendNewAttachment2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbAppendNewAttachment As System.Windows.Forms.RadioButton
    Friend WithEvents gboInsertParameters As System.Windows.Forms.GroupBox
    Friend WithEvents rdbInsertParametersEndOfDocument As System.Windows.Forms.RadioButton
    Friend WithEvents rdbInsertParametersCursorPosition As System.Windows.Forms.RadioButton
    Friend WithEvents btnBrowseDirectoryPdfFiles As System.Windows.Forms.Button
    Friend WithEvents btnBrowseDirectoryWorkbook As System.Windows.Forms.Button
    Friend WithEvents fdbPdfFile As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents cmsFolder As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmInsertPlaceholderFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmShowBaseFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsFilename As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmInsertPlaceholderFilename As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gboSelection2 As System.Windows.Forms.GroupBox
    Friend WithEvents tboTo2 As System.Windows.Forms.TextBox
    Friend WithEvents lblTo2 As System.Windows.Forms.Label
    Friend WithEvents tboFrom2 As System.Windows.Forms.TextBox
    Friend WithEvents rdbFromTo2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbCurrentRecord2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdbAllRecords2 As System.Windows.Forms.RadioButton
    Friend WithEvents tboExcelWorkbookSerienmail As System.Windows.Forms.TextBox
    Friend WithEvents lblExcelWorkbookSerienmail As System.Windows.Forms.Label
    Friend WithEvents sstSerienbriefPdf As System.Windows.Forms.StatusStrip
    Friend WithEvents tslCounter As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsmInsertPlaceholderSystemDate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmInsertSystemDateFormat1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmInsertSystemDateFormat2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmInsertSystemDateFormat3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmInsertSystemDateFormat4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmInsertSystemDateFormat5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmInsertSystemDateFormat6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents gboFields As System.Windows.Forms.GroupBox
    Friend WithEvents dgvFields As System.Windows.Forms.DataGridView

    ''' <summary>
    ''' Declared WithEvents so their events can be handled by methods of this form with Handles
    ''' clauses.
    ''' </summary>
    Private WithEvents _pdf As clsPdfFile
    Private WithEvents _mmc As clsMailmergeDocument
    Public Property IsDemoVersion As Boolean

    ''' <summary>
    ''' Page state of the wizard: the shown page, the number of pages (the panels in pnlContainer)
    ''' and the name prefixes of the left-panel buttons (btn1 ...) and the page panels (pn1 ...).
    ''' </summary>
    Private _PageNumber As Integer
    Private _PageCount As Integer
    Private Const _cButton As String = "btn"
    Private Const _cPn As String = "pn"

    ''' <summary>
    ''' Set by the page checks; btnNext_Click shows it when a check fails.
    ''' </summary>
    Private _ErrorMessage As String

    Private Const _cDemoVersion As String = " - Demoversion (höchstens {0} PDF-Dateien)"
    Private Const _cMessageCheckLicense As String = "Ihre Lizenz muss geprüft werden. Bitte öffnen Sie über die Schaltfläche ""Lizenz"" den Lizenzdialog und prüfen Sie Ihre E-Mail-Adresse."

    Private Const _cMessageMissingFilename As String = "Bitte geben Sie einen Dateinamen für die PDF-Dateien an."
    Private Const _cMessageInvalidDirectory As String = "Der Ordner ""{0}"" ist kein gültiger, vollständiger Pfad."
    Private Const _cMessageInvalidFilename As String = "Der Dateiname ""{0}"" enthält unzulässige Zeichen."
    Private Const _cMessageInvalidPlaceholder As String = "Die Platzhalter in ""{0}"" sind nicht richtig geschrieben. Ein Platzhalter steht in spitzen Klammern, z. B. <Name>."
    Private Const _cMessageUnknownPlaceholder As String = "Der Platzhalter <{0}> ist kein Seriendruckfeld des Dokuments."
    Private Const _cMessageSystemDateInDirectory As String = "Der Platzhalter <{0}> für das Systemdatum ist nur im Dateinamen möglich."
    Private Const _cMessageNoFieldsSerienmail As String = "Bitte wählen Sie mindestens ein Feld für die Serienmail-Arbeitsmappe aus."
    Private Const _cMessageMissingDirectoryWorkbook As String = "Bitte geben Sie einen Ordner für die Serienmail-Arbeitsmappe an."
    Private Const _cMessageMissingFilenameWorkbook As String = "Bitte geben Sie einen Dateinamen für die Serienmail-Arbeitsmappe an."
    Private Const _cMessageFromGreaterThanTo As String = "Die erste Datensatznummer darf nicht größer als die letzte sein."
    Private Const _cMessageMailmergeDocumentCreated As String = "Das Seriendruckdokument ""{0}"" wurde erstellt."

    ''' <summary>
    ''' Facts of the main document read by GetMailmergeInfo (or, for a result document, by
    ''' GetMailmergeInfoFromMailmergeDocument); the activated range bounds the range boxes.
    ''' </summary>
    Private _FirstActivatedRecordNumber As Integer
    Private _LastActivatedRecordNumber As Integer
    Private _DatasourceQueryString As String
    Private _CountTablesOfContents As Integer
    Private _CountSections As Integer

    Private Sub frmCreatePdf_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim bFields As Boolean

        ' The page panels are stacked inside pnlContainer. Setting _PageNumber to 1 and bringing
        ' pn1 to the front keeps the shown panel and the page counter in step.
        _PageNumber = 1
        pnlContainer.Controls("pn1").BringToFront()

        '###
        '### Get the number of pages
        '### 
        For Each _ctl As Control In pnlContainer.Controls
            ' Every Panel directly inside pnlContainer counts as a page, so a panel added there
            ' for layout would also be counted. For example, pn1, pn2 and pn3 plus one label give
            ' a count of 3. The count is added to rather than assigned, so it assumes _PageCount
            ' is zero when the form loads.
            If TypeOf _ctl Is Panel Then _PageCount += 1
        Next

        ' The lookup of pn1 and the page count run before this Try, so their exceptions are not
        ' shown by this handler. Everything from here on is. The order matters: controls and
        ' caption first, then defaults, and only then the document checks that fill controls with
        ' document data.
        Try
            '###
            '### Init controls on page 1
            '###
            InitializeControls()
            '###
            '### try to translate caption
            '###
            SetCaption()
            '###
            '### Check necessary settings for all pages
            '###
            SetDefaults()

            '###
            '### check if the active document is an Word document.
            '### If fields can be read the document is ok.
            '###
            If CheckActiveDocument() = True Then
                '###
                '### Check if the active document is a "Serienmaildokument" or a "MailmergeResultDocument"
                '### Do this, if it is not a "MailmergeResultDocument"!
                '###
                If _IsMailmergeResultDocument = False Then
                    '###
                    '### Get the mailmerge information
                    '###
                    Call GetMailmergeInfo()
                    '###
                    '### Check, if the active mailmerge document has fields
                    '###
                    bFields = GetMailmergeFieldNames
                Else
                    '###
                    '### Get the mailmerge information
                    '###
                    Call GetMailmergeInfoFromMailmergeDocument()
                    '###
                    '### Check, if the active mailmerge document has fields
                    '###
                    bFields = GetMailmergeFieldNamesFromMailmergeDocument()
                End If

                ' A False result means no merge fields were read. The grid, the saved values, the
                ' field list and CheckLicense are then all skipped, so the licence is only checked
                ' for documents that have fields.
                If bFields = True Then
                    '###
                    '### if "Serienmaildokument" has fields, then
                    '### change datagridview
                    '###
                    ChangeSettingsDatagridView()
                    '###
                    '### Set values from ini file to all fields
                    '###
                    Call SetFormFields()
                    '###
                    '### Fill listbox with mailmerge fields
                    '###
                    FillListboxMailmergeFields()
                    ' This runs last, after the field grid and list have been filled.
                    CheckLicense()
                Else
                    ' Leaves setup without any message from this sub. The dialog keeps only what
                    ' InitializeControls, SetCaption and SetDefaults have set.
                    Exit Try
                End If
            Else
                ' This is reached when CheckActiveDocument returns anything but True. It skips
                ' every read of merge data, again without a message from this sub.
                Exit Try
            End If

        Catch ex As Exception
            ' Only the exception text is shown, with _cApplication as the caption. The load
            ' handler then returns normally, so the dialog stays open with whatever setup finished
            ' before the error.
            MessageBox.Show(ex.Message, _cApplication, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Try
        End Try
    End Sub

End Class
