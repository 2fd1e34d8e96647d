<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmCreatePdf
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tlpSerienbriefPdf = New System.Windows.Forms.TableLayoutPanel()
        Me.btn1 = New System.Windows.Forms.Button()
        Me.btn2 = New System.Windows.Forms.Button()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.btn4 = New System.Windows.Forms.Button()
        Me.pnlContainer = New System.Windows.Forms.Panel()
        Me.pn1 = New System.Windows.Forms.Panel()
        Me.pn2 = New System.Windows.Forms.Panel()
        Me.pn3 = New System.Windows.Forms.Panel()
        Me.pn4 = New System.Windows.Forms.Panel()
        Me.lblPdfFiles = New System.Windows.Forms.Label()
        Me.gboPdfFile = New System.Windows.Forms.GroupBox()
        Me.lblOrdner = New System.Windows.Forms.Label()
        Me.tboOrdner = New System.Windows.Forms.TextBox()
        Me.btnBrowseDirectoryPdfFiles = New System.Windows.Forms.Button()
        Me.lblDateiname = New System.Windows.Forms.Label()
        Me.tboDateiname = New System.Windows.Forms.TextBox()
        Me.gboMailmergeFieldsForPlaceholder = New System.Windows.Forms.GroupBox()
        Me.lboMailMergeFields = New System.Windows.Forms.ListBox()
        Me.gboNotes = New System.Windows.Forms.GroupBox()
        Me.tboNotes = New System.Windows.Forms.TextBox()
        Me.lblSerienmail = New System.Windows.Forms.Label()
        Me.gboOptionWorkbookSerienmail = New System.Windows.Forms.GroupBox()
        Me.rdbNoCreating = New System.Windows.Forms.RadioButton()
        Me.rdbCreatingWithoutSaving = New System.Windows.Forms.RadioButton()
        Me.rdbCreatingWithSaving = New System.Windows.Forms.RadioButton()
        Me.rdbAppendNewAttachment = New System.Windows.Forms.RadioButton()
        Me.lblDirectoryWorkbook = New System.Windows.Forms.Label()
        Me.tboDirectoryWorkbook = New System.Windows.Forms.TextBox()
        Me.btnBrowseDirectoryWorkbook = New System.Windows.Forms.Button()
        Me.lblFilenameWorkbook = New System.Windows.Forms.Label()
        Me.tboFilenameWorkbook = New System.Windows.Forms.TextBox()
        Me.gboFields = New System.Windows.Forms.GroupBox()
        Me.dgvFields = New System.Windows.Forms.DataGridView()
        Me.btnSelectAllMailmergeFields = New System.Windows.Forms.Button()
        Me.btnUnselectAllMailmergeFields = New System.Windows.Forms.Button()
        Me.lblOptions = New System.Windows.Forms.Label()
        Me.gboSelection = New System.Windows.Forms.GroupBox()
        Me.rdbAllRecords = New System.Windows.Forms.RadioButton()
        Me.rdbCurrentRecord = New System.Windows.Forms.RadioButton()
        Me.rdbFromTo = New System.Windows.Forms.RadioButton()
        Me.tboFrom = New System.Windows.Forms.TextBox()
        Me.lblTo = New System.Windows.Forms.Label()
        Me.tboTo = New System.Windows.Forms.TextBox()
        Me.gboOptionenOverwrite = New System.Windows.Forms.GroupBox()
        Me.rdbSkip = New System.Windows.Forms.RadioButton()
        Me.rdbOverwrite = New System.Windows.Forms.RadioButton()
        Me.rdbCreateNewFileName = New System.Windows.Forms.RadioButton()
        Me.gboMerge = New System.Windows.Forms.GroupBox()
        Me.rdbCreatingWithMerging = New System.Windows.Forms.RadioButton()
        Me.rdbCreatingWithoutMerging = New System.Windows.Forms.RadioButton()
        Me.rdbOnlyMerging = New System.Windows.Forms.RadioButton()
        Me.gboInsertParameters = New System.Windows.Forms.GroupBox()
        Me.rdbInsertParametersEndOfDocument = New System.Windows.Forms.RadioButton()
        Me.rdbInsertParametersCursorPosition = New System.Windows.Forms.RadioButton()
        Me.gboAfterCreating = New System.Windows.Forms.GroupBox()
        Me.chkOpenBaseFolder = New System.Windows.Forms.CheckBox()
        Me.chkOpenPdfFiles = New System.Windows.Forms.CheckBox()
        Me.gboPdfOptions = New System.Windows.Forms.GroupBox()
        Me.btnOptionsPdfFile = New System.Windows.Forms.Button()
        Me.gboNonPrintableInformations = New System.Windows.Forms.GroupBox()
        Me.chkDocumentProperties = New System.Windows.Forms.CheckBox()
        Me.chkDocumentStructureTags = New System.Windows.Forms.CheckBox()
        Me.chkPdfA = New System.Windows.Forms.CheckBox()
        Me.chkTxtAsBitmap = New System.Windows.Forms.CheckBox()
        Me.lblCreatingPdfFiles = New System.Windows.Forms.Label()
        Me.gboPdfFile2 = New System.Windows.Forms.GroupBox()
        Me.lblFolder = New System.Windows.Forms.Label()
        Me.tboFolderPdfFile = New System.Windows.Forms.TextBox()
        Me.lblFilename = New System.Windows.Forms.Label()
        Me.tboFilenamePdf = New System.Windows.Forms.TextBox()
        Me.gboSelection2 = New System.Windows.Forms.GroupBox()
        Me.rdbAllRecords2 = New System.Windows.Forms.RadioButton()
        Me.rdbCurrentRecord2 = New System.Windows.Forms.RadioButton()
        Me.rdbFromTo2 = New System.Windows.Forms.RadioButton()
        Me.tboFrom2 = New System.Windows.Forms.TextBox()
        Me.lblTo2 = New System.Windows.Forms.Label()
        Me.tboTo2 = New System.Windows.Forms.TextBox()
        Me.gboExcelWorkbook2 = New System.Windows.Forms.GroupBox()
        Me.rdbNoCreating2 = New System.Windows.Forms.RadioButton()
        Me.rdbCreatingWithoutSaving2 = New System.Windows.Forms.RadioButton()
        Me.rdbCreatingWithSaving2 = New System.Windows.Forms.RadioButton()
        Me.rdbAppendNewAttachment2 = New System.Windows.Forms.RadioButton()
        Me.lblExcelWorkbookSerienmail = New System.Windows.Forms.Label()
        Me.tboExcelWorkbookSerienmail = New System.Windows.Forms.TextBox()
        Me.gboNotes2 = New System.Windows.Forms.GroupBox()
        Me.tboNotes2 = New System.Windows.Forms.TextBox()
        Me.btnPrevious = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnCreate = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.sstSerienbriefPdf = New System.Windows.Forms.StatusStrip()
        Me.tslCounter = New System.Windows.Forms.ToolStripStatusLabel()
        Me.cmsFolder = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmInsertPlaceholderFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmShowBaseFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsFilename = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmInsertPlaceholderFilename = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmInsertPlaceholderSystemDate = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmInsertSystemDateFormat1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmInsertSystemDateFormat2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmInsertSystemDateFormat3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmInsertSystemDateFormat4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmInsertSystemDateFormat5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmInsertSystemDateFormat6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.fdbPdfFile = New System.Windows.Forms.FolderBrowserDialog()
        Me.tlpSerienbriefPdf.SuspendLayout()
        Me.pnlContainer.SuspendLayout()
        Me.pn1.SuspendLayout()
        Me.pn2.SuspendLayout()
        Me.pn3.SuspendLayout()
        Me.pn4.SuspendLayout()
        Me.gboPdfFile.SuspendLayout()
        Me.gboMailmergeFieldsForPlaceholder.SuspendLayout()
        Me.gboNotes.SuspendLayout()
        Me.gboOptionWorkbookSerienmail.SuspendLayout()
        Me.gboFields.SuspendLayout()
        Me.gboSelection.SuspendLayout()
        Me.gboOptionenOverwrite.SuspendLayout()
        Me.gboMerge.SuspendLayout()
        Me.gboInsertParameters.SuspendLayout()
        Me.gboAfterCreating.SuspendLayout()
        Me.gboPdfOptions.SuspendLayout()
        Me.gboNonPrintableInformations.SuspendLayout()
        Me.gboPdfFile2.SuspendLayout()
        Me.gboSelection2.SuspendLayout()
        Me.gboExcelWorkbook2.SuspendLayout()
        Me.gboNotes2.SuspendLayout()
        Me.sstSerienbriefPdf.SuspendLayout()
        Me.cmsFolder.SuspendLayout()
        Me.cmsFilename.SuspendLayout()
        CType(Me.dgvFields, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tlpSerienbriefPdf
        '
        Me.tlpSerienbriefPdf.Controls.Add(Me.btn1, 0, 0)
        Me.tlpSerienbriefPdf.Controls.Add(Me.btn2, 0, 1)
        Me.tlpSerienbriefPdf.Controls.Add(Me.btn3, 0, 2)
        Me.tlpSerienbriefPdf.Controls.Add(Me.btn4, 0, 3)
        Me.tlpSerienbriefPdf.BackColor = System.Drawing.Color.White
        Me.tlpSerienbriefPdf.ColumnCount = 1
        Me.tlpSerienbriefPdf.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSerienbriefPdf.Location = New System.Drawing.Point(0, 0)
        Me.tlpSerienbriefPdf.Name = "tlpSerienbriefPdf"
        Me.tlpSerienbriefPdf.RowCount = 5
        Me.tlpSerienbriefPdf.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.tlpSerienbriefPdf.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.tlpSerienbriefPdf.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.tlpSerienbriefPdf.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 56.0!))
        Me.tlpSerienbriefPdf.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpSerienbriefPdf.Size = New System.Drawing.Size(170, 563)
        Me.tlpSerienbriefPdf.TabIndex = 0
        '
        'btn1
        '
        Me.btn1.BackColor = System.Drawing.Color.LightBlue
        Me.btn1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn1.FlatAppearance.BorderSize = 0
        Me.btn1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn1.Location = New System.Drawing.Point(3, 3)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(164, 50)
        Me.btn1.TabIndex = 1
        Me.btn1.Text = "1  PDF-Dateien"
        Me.btn1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn1.UseVisualStyleBackColor = False
        '
        'btn2
        '
        Me.btn2.BackColor = System.Drawing.Color.White
        Me.btn2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn2.Enabled = False
        Me.btn2.FlatAppearance.BorderSize = 0
        Me.btn2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn2.Location = New System.Drawing.Point(3, 59)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(164, 50)
        Me.btn2.TabIndex = 2
        Me.btn2.Text = "2  Serienmail"
        Me.btn2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn2.UseVisualStyleBackColor = False
        '
        'btn3
        '
        Me.btn3.BackColor = System.Drawing.Color.White
        Me.btn3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn3.Enabled = False
        Me.btn3.FlatAppearance.BorderSize = 0
        Me.btn3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn3.Location = New System.Drawing.Point(3, 115)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(164, 50)
        Me.btn3.TabIndex = 3
        Me.btn3.Text = "3  Optionen"
        Me.btn3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn3.UseVisualStyleBackColor = False
        '
        'btn4
        '
        Me.btn4.BackColor = System.Drawing.Color.White
        Me.btn4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.btn4.Enabled = False
        Me.btn4.FlatAppearance.BorderSize = 0
        Me.btn4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn4.Location = New System.Drawing.Point(3, 171)
        Me.btn4.Name = "btn4"
        Me.btn4.Size = New System.Drawing.Size(164, 50)
        Me.btn4.TabIndex = 4
        Me.btn4.Text = "4  Erstellen"
        Me.btn4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn4.UseVisualStyleBackColor = False
        '
        'pnlContainer
        '
        Me.pnlContainer.Controls.Add(Me.pn1)
        Me.pnlContainer.Controls.Add(Me.pn2)
        Me.pnlContainer.Controls.Add(Me.pn3)
        Me.pnlContainer.Controls.Add(Me.pn4)
        Me.pnlContainer.Location = New System.Drawing.Point(180, 8)
        Me.pnlContainer.Name = "pnlContainer"
        Me.pnlContainer.Size = New System.Drawing.Size(612, 500)
        Me.pnlContainer.TabIndex = 5
        '
        'pn1
        '
        Me.pn1.Controls.Add(Me.lblPdfFiles)
        Me.pn1.Controls.Add(Me.gboPdfFile)
        Me.pn1.Controls.Add(Me.gboMailmergeFieldsForPlaceholder)
        Me.pn1.Controls.Add(Me.gboNotes)
        Me.pn1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn1.Location = New System.Drawing.Point(0, 0)
        Me.pn1.Name = "pn1"
        Me.pn1.Size = New System.Drawing.Size(612, 500)
        Me.pn1.TabIndex = 6
        '
        'pn2
        '
        Me.pn2.Controls.Add(Me.lblSerienmail)
        Me.pn2.Controls.Add(Me.gboOptionWorkbookSerienmail)
        Me.pn2.Controls.Add(Me.gboFields)
        Me.pn2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn2.Location = New System.Drawing.Point(0, 0)
        Me.pn2.Name = "pn2"
        Me.pn2.Size = New System.Drawing.Size(612, 500)
        Me.pn2.TabIndex = 7
        '
        'pn3
        '
        Me.pn3.Controls.Add(Me.lblOptions)
        Me.pn3.Controls.Add(Me.gboSelection)
        Me.pn3.Controls.Add(Me.gboOptionenOverwrite)
        Me.pn3.Controls.Add(Me.gboMerge)
        Me.pn3.Controls.Add(Me.gboInsertParameters)
        Me.pn3.Controls.Add(Me.gboAfterCreating)
        Me.pn3.Controls.Add(Me.gboPdfOptions)
        Me.pn3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn3.Location = New System.Drawing.Point(0, 0)
        Me.pn3.Name = "pn3"
        Me.pn3.Size = New System.Drawing.Size(612, 500)
        Me.pn3.TabIndex = 8
        '
        'pn4
        '
        Me.pn4.Controls.Add(Me.lblCreatingPdfFiles)
        Me.pn4.Controls.Add(Me.gboPdfFile2)
        Me.pn4.Controls.Add(Me.gboSelection2)
        Me.pn4.Controls.Add(Me.gboExcelWorkbook2)
        Me.pn4.Controls.Add(Me.gboNotes2)
        Me.pn4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn4.Location = New System.Drawing.Point(0, 0)
        Me.pn4.Name = "pn4"
        Me.pn4.Size = New System.Drawing.Size(612, 500)
        Me.pn4.TabIndex = 9
        '
        'lblPdfFiles
        '
        Me.lblPdfFiles.AutoSize = True
        Me.lblPdfFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPdfFiles.Location = New System.Drawing.Point(6, 6)
        Me.lblPdfFiles.Name = "lblPdfFiles"
        Me.lblPdfFiles.Size = New System.Drawing.Size(300, 20)
        Me.lblPdfFiles.TabIndex = 10
        Me.lblPdfFiles.Text = "PDF-Dateien"
        '
        'gboPdfFile
        '
        Me.gboPdfFile.Controls.Add(Me.lblOrdner)
        Me.gboPdfFile.Controls.Add(Me.tboOrdner)
        Me.gboPdfFile.Controls.Add(Me.btnBrowseDirectoryPdfFiles)
        Me.gboPdfFile.Controls.Add(Me.lblDateiname)
        Me.gboPdfFile.Controls.Add(Me.tboDateiname)
        Me.gboPdfFile.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboPdfFile.Location = New System.Drawing.Point(6, 36)
        Me.gboPdfFile.Name = "gboPdfFile"
        Me.gboPdfFile.Size = New System.Drawing.Size(600, 96)
        Me.gboPdfFile.TabIndex = 11
        Me.gboPdfFile.TabStop = False
        Me.gboPdfFile.Text = "Ordner und Dateiname der PDF-Dateien"
        '
        'lblOrdner
        '
        Me.lblOrdner.AutoSize = True
        Me.lblOrdner.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblOrdner.Location = New System.Drawing.Point(12, 28)
        Me.lblOrdner.Name = "lblOrdner"
        Me.lblOrdner.Size = New System.Drawing.Size(46, 13)
        Me.lblOrdner.TabIndex = 12
        Me.lblOrdner.Text = "Ordner:"
        '
        'tboOrdner
        '
        Me.tboOrdner.AllowDrop = True
        Me.tboOrdner.ContextMenuStrip = Me.cmsFolder
        Me.tboOrdner.Location = New System.Drawing.Point(92, 25)
        Me.tboOrdner.Name = "tboOrdner"
        Me.tboOrdner.Size = New System.Drawing.Size(460, 20)
        Me.tboOrdner.TabIndex = 13
        '
        'btnBrowseDirectoryPdfFiles
        '
        Me.btnBrowseDirectoryPdfFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnBrowseDirectoryPdfFiles.Location = New System.Drawing.Point(558, 23)
        Me.btnBrowseDirectoryPdfFiles.Name = "btnBrowseDirectoryPdfFiles"
        Me.btnBrowseDirectoryPdfFiles.Size = New System.Drawing.Size(30, 24)
        Me.btnBrowseDirectoryPdfFiles.TabIndex = 14
        Me.btnBrowseDirectoryPdfFiles.Text = "..."
        Me.btnBrowseDirectoryPdfFiles.UseVisualStyleBackColor = True
        '
        'lblDateiname
        '
        Me.lblDateiname.AutoSize = True
        Me.lblDateiname.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDateiname.Location = New System.Drawing.Point(12, 62)
        Me.lblDateiname.Name = "lblDateiname"
        Me.lblDateiname.Size = New System.Drawing.Size(64, 13)
        Me.lblDateiname.TabIndex = 15
        Me.lblDateiname.Text = "Dateiname:"
        '
        'tboDateiname
        '
        Me.tboDateiname.AllowDrop = True
        Me.tboDateiname.ContextMenuStrip = Me.cmsFilename
        Me.tboDateiname.Location = New System.Drawing.Point(92, 59)
        Me.tboDateiname.Name = "tboDateiname"
        Me.tboDateiname.Size = New System.Drawing.Size(496, 20)
        Me.tboDateiname.TabIndex = 16
        '
        'gboMailmergeFieldsForPlaceholder
        '
        Me.gboMailmergeFieldsForPlaceholder.Controls.Add(Me.lboMailMergeFields)
        Me.gboMailmergeFieldsForPlaceholder.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboMailmergeFieldsForPlaceholder.Location = New System.Drawing.Point(6, 140)
        Me.gboMailmergeFieldsForPlaceholder.Name = "gboMailmergeFieldsForPlaceholder"
        Me.gboMailmergeFieldsForPlaceholder.Size = New System.Drawing.Size(240, 354)
        Me.gboMailmergeFieldsForPlaceholder.TabIndex = 17
        Me.gboMailmergeFieldsForPlaceholder.TabStop = False
        Me.gboMailmergeFieldsForPlaceholder.Text = "Seriendruckfelder als Platzhalter"
        '
        'lboMailMergeFields
        '
        Me.lboMailMergeFields.FormattingEnabled = True
        Me.lboMailMergeFields.IntegralHeight = False
        Me.lboMailMergeFields.Location = New System.Drawing.Point(12, 22)
        Me.lboMailMergeFields.Name = "lboMailMergeFields"
        Me.lboMailMergeFields.Size = New System.Drawing.Size(216, 320)
        Me.lboMailMergeFields.TabIndex = 18
        '
        'gboNotes
        '
        Me.gboNotes.Controls.Add(Me.tboNotes)
        Me.gboNotes.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboNotes.Location = New System.Drawing.Point(254, 140)
        Me.gboNotes.Name = "gboNotes"
        Me.gboNotes.Size = New System.Drawing.Size(352, 354)
        Me.gboNotes.TabIndex = 19
        Me.gboNotes.TabStop = False
        Me.gboNotes.Text = "Hinweise"
        '
        'tboNotes
        '
        Me.tboNotes.BackColor = System.Drawing.SystemColors.Window
        Me.tboNotes.Location = New System.Drawing.Point(12, 22)
        Me.tboNotes.Multiline = True
        Me.tboNotes.Name = "tboNotes"
        Me.tboNotes.ReadOnly = True
        Me.tboNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tboNotes.Size = New System.Drawing.Size(328, 320)
        Me.tboNotes.TabIndex = 20
        '
        'lblSerienmail
        '
        Me.lblSerienmail.AutoSize = True
        Me.lblSerienmail.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSerienmail.Location = New System.Drawing.Point(6, 6)
        Me.lblSerienmail.Name = "lblSerienmail"
        Me.lblSerienmail.Size = New System.Drawing.Size(300, 20)
        Me.lblSerienmail.TabIndex = 21
        Me.lblSerienmail.Text = "Serienmail-Arbeitsmappe"
        '
        'gboOptionWorkbookSerienmail
        '
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.rdbNoCreating)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.rdbCreatingWithoutSaving)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.rdbCreatingWithSaving)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.rdbAppendNewAttachment)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.lblDirectoryWorkbook)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.tboDirectoryWorkbook)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.btnBrowseDirectoryWorkbook)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.lblFilenameWorkbook)
        Me.gboOptionWorkbookSerienmail.Controls.Add(Me.tboFilenameWorkbook)
        Me.gboOptionWorkbookSerienmail.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboOptionWorkbookSerienmail.Location = New System.Drawing.Point(6, 36)
        Me.gboOptionWorkbookSerienmail.Name = "gboOptionWorkbookSerienmail"
        Me.gboOptionWorkbookSerienmail.Size = New System.Drawing.Size(600, 172)
        Me.gboOptionWorkbookSerienmail.TabIndex = 22
        Me.gboOptionWorkbookSerienmail.TabStop = False
        Me.gboOptionWorkbookSerienmail.Text = "Excel-Arbeitsmappe für eine Serienmail"
        '
        'rdbNoCreating
        '
        Me.rdbNoCreating.AutoSize = True
        Me.rdbNoCreating.Checked = True
        Me.rdbNoCreating.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbNoCreating.Location = New System.Drawing.Point(12, 22)
        Me.rdbNoCreating.Name = "rdbNoCreating"
        Me.rdbNoCreating.Size = New System.Drawing.Size(188, 17)
        Me.rdbNoCreating.TabIndex = 23
        Me.rdbNoCreating.Text = "Keine Arbeitsmappe erstellen"
        Me.rdbNoCreating.UseVisualStyleBackColor = True
        '
        'rdbCreatingWithoutSaving
        '
        Me.rdbCreatingWithoutSaving.AutoSize = True
        Me.rdbCreatingWithoutSaving.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCreatingWithoutSaving.Location = New System.Drawing.Point(12, 45)
        Me.rdbCreatingWithoutSaving.Name = "rdbCreatingWithoutSaving"
        Me.rdbCreatingWithoutSaving.Size = New System.Drawing.Size(290, 17)
        Me.rdbCreatingWithoutSaving.TabIndex = 24
        Me.rdbCreatingWithoutSaving.Text = "Arbeitsmappe erstellen, ohne sie zu speichern"
        Me.rdbCreatingWithoutSaving.UseVisualStyleBackColor = True
        '
        'rdbCreatingWithSaving
        '
        Me.rdbCreatingWithSaving.AutoSize = True
        Me.rdbCreatingWithSaving.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCreatingWithSaving.Location = New System.Drawing.Point(12, 68)
        Me.rdbCreatingWithSaving.Name = "rdbCreatingWithSaving"
        Me.rdbCreatingWithSaving.Size = New System.Drawing.Size(236, 17)
        Me.rdbCreatingWithSaving.TabIndex = 25
        Me.rdbCreatingWithSaving.Text = "Arbeitsmappe erstellen und speichern"
        Me.rdbCreatingWithSaving.UseVisualStyleBackColor = True
        '
        'rdbAppendNewAttachment
        '
        Me.rdbAppendNewAttachment.AutoSize = True
        Me.rdbAppendNewAttachment.Visible = False
        Me.rdbAppendNewAttachment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbAppendNewAttachment.Location = New System.Drawing.Point(320, 22)
        Me.rdbAppendNewAttachment.Name = "rdbAppendNewAttachment"
        Me.rdbAppendNewAttachment.Size = New System.Drawing.Size(140, 17)
        Me.rdbAppendNewAttachment.TabIndex = 26
        Me.rdbAppendNewAttachment.Text = "Neue Anlage anhängen"
        Me.rdbAppendNewAttachment.UseVisualStyleBackColor = True
        '
        'lblDirectoryWorkbook
        '
        Me.lblDirectoryWorkbook.AutoSize = True
        Me.lblDirectoryWorkbook.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDirectoryWorkbook.Location = New System.Drawing.Point(12, 106)
        Me.lblDirectoryWorkbook.Name = "lblDirectoryWorkbook"
        Me.lblDirectoryWorkbook.Size = New System.Drawing.Size(46, 13)
        Me.lblDirectoryWorkbook.TabIndex = 27
        Me.lblDirectoryWorkbook.Text = "Ordner:"
        '
        'tboDirectoryWorkbook
        '
        Me.tboDirectoryWorkbook.ContextMenuStrip = Me.cmsFolder
        Me.tboDirectoryWorkbook.Location = New System.Drawing.Point(92, 103)
        Me.tboDirectoryWorkbook.Name = "tboDirectoryWorkbook"
        Me.tboDirectoryWorkbook.Size = New System.Drawing.Size(460, 20)
        Me.tboDirectoryWorkbook.TabIndex = 28
        '
        'btnBrowseDirectoryWorkbook
        '
        Me.btnBrowseDirectoryWorkbook.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnBrowseDirectoryWorkbook.Location = New System.Drawing.Point(558, 101)
        Me.btnBrowseDirectoryWorkbook.Name = "btnBrowseDirectoryWorkbook"
        Me.btnBrowseDirectoryWorkbook.Size = New System.Drawing.Size(30, 24)
        Me.btnBrowseDirectoryWorkbook.TabIndex = 29
        Me.btnBrowseDirectoryWorkbook.Text = "..."
        Me.btnBrowseDirectoryWorkbook.UseVisualStyleBackColor = True
        '
        'lblFilenameWorkbook
        '
        Me.lblFilenameWorkbook.AutoSize = True
        Me.lblFilenameWorkbook.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFilenameWorkbook.Location = New System.Drawing.Point(12, 140)
        Me.lblFilenameWorkbook.Name = "lblFilenameWorkbook"
        Me.lblFilenameWorkbook.Size = New System.Drawing.Size(64, 13)
        Me.lblFilenameWorkbook.TabIndex = 30
        Me.lblFilenameWorkbook.Text = "Dateiname:"
        '
        'tboFilenameWorkbook
        '
        Me.tboFilenameWorkbook.Location = New System.Drawing.Point(92, 137)
        Me.tboFilenameWorkbook.Name = "tboFilenameWorkbook"
        Me.tboFilenameWorkbook.Size = New System.Drawing.Size(496, 20)
        Me.tboFilenameWorkbook.TabIndex = 31
        '
        'gboFields
        '
        Me.gboFields.Controls.Add(Me.dgvFields)
        Me.gboFields.Controls.Add(Me.btnSelectAllMailmergeFields)
        Me.gboFields.Controls.Add(Me.btnUnselectAllMailmergeFields)
        Me.gboFields.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboFields.Location = New System.Drawing.Point(6, 216)
        Me.gboFields.Name = "gboFields"
        Me.gboFields.Size = New System.Drawing.Size(600, 278)
        Me.gboFields.TabIndex = 32
        Me.gboFields.TabStop = False
        Me.gboFields.Text = "Felder der Arbeitsmappe"
        '
        'dgvFields
        '
        Me.dgvFields.AllowUserToAddRows = False
        Me.dgvFields.AllowUserToDeleteRows = False
        Me.dgvFields.AllowUserToResizeRows = False
        Me.dgvFields.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvFields.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFields.Location = New System.Drawing.Point(12, 22)
        Me.dgvFields.MultiSelect = False
        Me.dgvFields.Name = "dgvFields"
        Me.dgvFields.RowHeadersVisible = False
        Me.dgvFields.Size = New System.Drawing.Size(576, 212)
        Me.dgvFields.TabIndex = 33
        '
        'btnSelectAllMailmergeFields
        '
        Me.btnSelectAllMailmergeFields.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSelectAllMailmergeFields.Location = New System.Drawing.Point(12, 240)
        Me.btnSelectAllMailmergeFields.Name = "btnSelectAllMailmergeFields"
        Me.btnSelectAllMailmergeFields.Size = New System.Drawing.Size(130, 28)
        Me.btnSelectAllMailmergeFields.TabIndex = 34
        Me.btnSelectAllMailmergeFields.Text = "Alle auswählen"
        Me.btnSelectAllMailmergeFields.UseVisualStyleBackColor = True
        '
        'btnUnselectAllMailmergeFields
        '
        Me.btnUnselectAllMailmergeFields.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnUnselectAllMailmergeFields.Location = New System.Drawing.Point(148, 240)
        Me.btnUnselectAllMailmergeFields.Name = "btnUnselectAllMailmergeFields"
        Me.btnUnselectAllMailmergeFields.Size = New System.Drawing.Size(130, 28)
        Me.btnUnselectAllMailmergeFields.TabIndex = 35
        Me.btnUnselectAllMailmergeFields.Text = "Alle abwählen"
        Me.btnUnselectAllMailmergeFields.UseVisualStyleBackColor = True
        '
        'lblOptions
        '
        Me.lblOptions.AutoSize = True
        Me.lblOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOptions.Location = New System.Drawing.Point(6, 6)
        Me.lblOptions.Name = "lblOptions"
        Me.lblOptions.Size = New System.Drawing.Size(300, 20)
        Me.lblOptions.TabIndex = 36
        Me.lblOptions.Text = "Optionen"
        '
        'gboSelection
        '
        Me.gboSelection.Controls.Add(Me.rdbAllRecords)
        Me.gboSelection.Controls.Add(Me.rdbCurrentRecord)
        Me.gboSelection.Controls.Add(Me.rdbFromTo)
        Me.gboSelection.Controls.Add(Me.tboFrom)
        Me.gboSelection.Controls.Add(Me.lblTo)
        Me.gboSelection.Controls.Add(Me.tboTo)
        Me.gboSelection.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboSelection.Location = New System.Drawing.Point(6, 36)
        Me.gboSelection.Name = "gboSelection"
        Me.gboSelection.Size = New System.Drawing.Size(296, 104)
        Me.gboSelection.TabIndex = 37
        Me.gboSelection.TabStop = False
        Me.gboSelection.Text = "Datensätze"
        '
        'rdbAllRecords
        '
        Me.rdbAllRecords.AutoSize = True
        Me.rdbAllRecords.Checked = True
        Me.rdbAllRecords.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbAllRecords.Location = New System.Drawing.Point(12, 22)
        Me.rdbAllRecords.Name = "rdbAllRecords"
        Me.rdbAllRecords.Size = New System.Drawing.Size(110, 17)
        Me.rdbAllRecords.TabIndex = 38
        Me.rdbAllRecords.Text = "Alle Datensätze"
        Me.rdbAllRecords.UseVisualStyleBackColor = True
        '
        'rdbCurrentRecord
        '
        Me.rdbCurrentRecord.AutoSize = True
        Me.rdbCurrentRecord.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCurrentRecord.Location = New System.Drawing.Point(12, 46)
        Me.rdbCurrentRecord.Name = "rdbCurrentRecord"
        Me.rdbCurrentRecord.Size = New System.Drawing.Size(134, 17)
        Me.rdbCurrentRecord.TabIndex = 39
        Me.rdbCurrentRecord.Text = "Aktueller Datensatz"
        Me.rdbCurrentRecord.UseVisualStyleBackColor = True
        '
        'rdbFromTo
        '
        Me.rdbFromTo.AutoSize = True
        Me.rdbFromTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbFromTo.Location = New System.Drawing.Point(12, 71)
        Me.rdbFromTo.Name = "rdbFromTo"
        Me.rdbFromTo.Size = New System.Drawing.Size(44, 17)
        Me.rdbFromTo.TabIndex = 40
        Me.rdbFromTo.Text = "Von:"
        Me.rdbFromTo.UseVisualStyleBackColor = True
        '
        'tboFrom
        '
        Me.tboFrom.Location = New System.Drawing.Point(72, 70)
        Me.tboFrom.Name = "tboFrom"
        Me.tboFrom.Size = New System.Drawing.Size(60, 20)
        Me.tboFrom.TabIndex = 41
        '
        'lblTo
        '
        Me.lblTo.AutoSize = True
        Me.lblTo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTo.Location = New System.Drawing.Point(142, 73)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(28, 13)
        Me.lblTo.TabIndex = 42
        Me.lblTo.Text = "bis:"
        '
        'tboTo
        '
        Me.tboTo.Location = New System.Drawing.Point(172, 70)
        Me.tboTo.Name = "tboTo"
        Me.tboTo.Size = New System.Drawing.Size(60, 20)
        Me.tboTo.TabIndex = 43
        '
        'gboOptionenOverwrite
        '
        Me.gboOptionenOverwrite.Controls.Add(Me.rdbSkip)
        Me.gboOptionenOverwrite.Controls.Add(Me.rdbOverwrite)
        Me.gboOptionenOverwrite.Controls.Add(Me.rdbCreateNewFileName)
        Me.gboOptionenOverwrite.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboOptionenOverwrite.Location = New System.Drawing.Point(310, 36)
        Me.gboOptionenOverwrite.Name = "gboOptionenOverwrite"
        Me.gboOptionenOverwrite.Size = New System.Drawing.Size(296, 104)
        Me.gboOptionenOverwrite.TabIndex = 44
        Me.gboOptionenOverwrite.TabStop = False
        Me.gboOptionenOverwrite.Text = "Vorhandene PDF-Dateien"
        '
        'rdbSkip
        '
        Me.rdbSkip.AutoSize = True
        Me.rdbSkip.Checked = True
        Me.rdbSkip.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbSkip.Location = New System.Drawing.Point(12, 22)
        Me.rdbSkip.Name = "rdbSkip"
        Me.rdbSkip.Size = New System.Drawing.Size(92, 17)
        Me.rdbSkip.TabIndex = 45
        Me.rdbSkip.Text = "Überspringen"
        Me.rdbSkip.UseVisualStyleBackColor = True
        '
        'rdbOverwrite
        '
        Me.rdbOverwrite.AutoSize = True
        Me.rdbOverwrite.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbOverwrite.Location = New System.Drawing.Point(12, 46)
        Me.rdbOverwrite.Name = "rdbOverwrite"
        Me.rdbOverwrite.Size = New System.Drawing.Size(98, 17)
        Me.rdbOverwrite.TabIndex = 46
        Me.rdbOverwrite.Text = "Überschreiben"
        Me.rdbOverwrite.UseVisualStyleBackColor = True
        '
        'rdbCreateNewFileName
        '
        Me.rdbCreateNewFileName.AutoSize = True
        Me.rdbCreateNewFileName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCreateNewFileName.Location = New System.Drawing.Point(12, 70)
        Me.rdbCreateNewFileName.Name = "rdbCreateNewFileName"
        Me.rdbCreateNewFileName.Size = New System.Drawing.Size(242, 17)
        Me.rdbCreateNewFileName.TabIndex = 47
        Me.rdbCreateNewFileName.Text = "Neuen Dateinamen mit Nummer erstellen"
        Me.rdbCreateNewFileName.UseVisualStyleBackColor = True
        '
        'gboMerge
        '
        Me.gboMerge.Controls.Add(Me.rdbCreatingWithMerging)
        Me.gboMerge.Controls.Add(Me.rdbCreatingWithoutMerging)
        Me.gboMerge.Controls.Add(Me.rdbOnlyMerging)
        Me.gboMerge.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboMerge.Location = New System.Drawing.Point(6, 148)
        Me.gboMerge.Name = "gboMerge"
        Me.gboMerge.Size = New System.Drawing.Size(296, 104)
        Me.gboMerge.TabIndex = 48
        Me.gboMerge.TabStop = False
        Me.gboMerge.Text = "Seriendruck"
        '
        'rdbCreatingWithMerging
        '
        Me.rdbCreatingWithMerging.AutoSize = True
        Me.rdbCreatingWithMerging.Checked = True
        Me.rdbCreatingWithMerging.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCreatingWithMerging.Location = New System.Drawing.Point(12, 22)
        Me.rdbCreatingWithMerging.Name = "rdbCreatingWithMerging"
        Me.rdbCreatingWithMerging.Size = New System.Drawing.Size(260, 17)
        Me.rdbCreatingWithMerging.TabIndex = 49
        Me.rdbCreatingWithMerging.Text = "PDF-Dateien mit Zusammenführen erstellen"
        Me.rdbCreatingWithMerging.UseVisualStyleBackColor = True
        '
        'rdbCreatingWithoutMerging
        '
        Me.rdbCreatingWithoutMerging.AutoSize = True
        Me.rdbCreatingWithoutMerging.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCreatingWithoutMerging.Location = New System.Drawing.Point(12, 46)
        Me.rdbCreatingWithoutMerging.Name = "rdbCreatingWithoutMerging"
        Me.rdbCreatingWithoutMerging.Size = New System.Drawing.Size(266, 17)
        Me.rdbCreatingWithoutMerging.TabIndex = 50
        Me.rdbCreatingWithoutMerging.Text = "PDF-Dateien ohne Zusammenführen erstellen"
        Me.rdbCreatingWithoutMerging.UseVisualStyleBackColor = True
        '
        'rdbOnlyMerging
        '
        Me.rdbOnlyMerging.AutoSize = True
        Me.rdbOnlyMerging.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbOnlyMerging.Location = New System.Drawing.Point(12, 70)
        Me.rdbOnlyMerging.Name = "rdbOnlyMerging"
        Me.rdbOnlyMerging.Size = New System.Drawing.Size(128, 17)
        Me.rdbOnlyMerging.TabIndex = 51
        Me.rdbOnlyMerging.Text = "Nur zusammenführen"
        Me.rdbOnlyMerging.UseVisualStyleBackColor = True
        '
        'gboInsertParameters
        '
        Me.gboInsertParameters.Controls.Add(Me.rdbInsertParametersEndOfDocument)
        Me.gboInsertParameters.Controls.Add(Me.rdbInsertParametersCursorPosition)
        Me.gboInsertParameters.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboInsertParameters.Location = New System.Drawing.Point(310, 148)
        Me.gboInsertParameters.Name = "gboInsertParameters"
        Me.gboInsertParameters.Size = New System.Drawing.Size(296, 104)
        Me.gboInsertParameters.TabIndex = 52
        Me.gboInsertParameters.TabStop = False
        Me.gboInsertParameters.Text = "Parameter im Seriendruckdokument einfügen"
        '
        'rdbInsertParametersEndOfDocument
        '
        Me.rdbInsertParametersEndOfDocument.AutoSize = True
        Me.rdbInsertParametersEndOfDocument.Checked = True
        Me.rdbInsertParametersEndOfDocument.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbInsertParametersEndOfDocument.Location = New System.Drawing.Point(12, 22)
        Me.rdbInsertParametersEndOfDocument.Name = "rdbInsertParametersEndOfDocument"
        Me.rdbInsertParametersEndOfDocument.Size = New System.Drawing.Size(146, 17)
        Me.rdbInsertParametersEndOfDocument.TabIndex = 53
        Me.rdbInsertParametersEndOfDocument.Text = "Am Ende des Dokuments"
        Me.rdbInsertParametersEndOfDocument.UseVisualStyleBackColor = True
        '
        'rdbInsertParametersCursorPosition
        '
        Me.rdbInsertParametersCursorPosition.AutoSize = True
        Me.rdbInsertParametersCursorPosition.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbInsertParametersCursorPosition.Location = New System.Drawing.Point(12, 46)
        Me.rdbInsertParametersCursorPosition.Name = "rdbInsertParametersCursorPosition"
        Me.rdbInsertParametersCursorPosition.Size = New System.Drawing.Size(146, 17)
        Me.rdbInsertParametersCursorPosition.TabIndex = 54
        Me.rdbInsertParametersCursorPosition.Text = "An der Cursorposition"
        Me.rdbInsertParametersCursorPosition.UseVisualStyleBackColor = True
        '
        'gboAfterCreating
        '
        Me.gboAfterCreating.Controls.Add(Me.chkOpenBaseFolder)
        Me.gboAfterCreating.Controls.Add(Me.chkOpenPdfFiles)
        Me.gboAfterCreating.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboAfterCreating.Location = New System.Drawing.Point(6, 260)
        Me.gboAfterCreating.Name = "gboAfterCreating"
        Me.gboAfterCreating.Size = New System.Drawing.Size(296, 80)
        Me.gboAfterCreating.TabIndex = 55
        Me.gboAfterCreating.TabStop = False
        Me.gboAfterCreating.Text = "Nach dem Erstellen"
        '
        'chkOpenBaseFolder
        '
        Me.chkOpenBaseFolder.AutoSize = True
        Me.chkOpenBaseFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOpenBaseFolder.Location = New System.Drawing.Point(12, 22)
        Me.chkOpenBaseFolder.Name = "chkOpenBaseFolder"
        Me.chkOpenBaseFolder.Size = New System.Drawing.Size(128, 17)
        Me.chkOpenBaseFolder.TabIndex = 56
        Me.chkOpenBaseFolder.Text = "Basisordner öffnen"
        Me.chkOpenBaseFolder.UseVisualStyleBackColor = True
        '
        'chkOpenPdfFiles
        '
        Me.chkOpenPdfFiles.AutoSize = True
        Me.chkOpenPdfFiles.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkOpenPdfFiles.Location = New System.Drawing.Point(12, 46)
        Me.chkOpenPdfFiles.Name = "chkOpenPdfFiles"
        Me.chkOpenPdfFiles.Size = New System.Drawing.Size(230, 17)
        Me.chkOpenPdfFiles.TabIndex = 57
        Me.chkOpenPdfFiles.Text = "PDF-Dateien öffnen (höchstens drei)"
        Me.chkOpenPdfFiles.UseVisualStyleBackColor = True
        '
        'gboPdfOptions
        '
        Me.gboPdfOptions.Controls.Add(Me.btnOptionsPdfFile)
        Me.gboPdfOptions.Controls.Add(Me.gboNonPrintableInformations)
        Me.gboPdfOptions.Controls.Add(Me.chkPdfA)
        Me.gboPdfOptions.Controls.Add(Me.chkTxtAsBitmap)
        Me.gboPdfOptions.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboPdfOptions.Location = New System.Drawing.Point(310, 260)
        Me.gboPdfOptions.Name = "gboPdfOptions"
        Me.gboPdfOptions.Size = New System.Drawing.Size(296, 80)
        Me.gboPdfOptions.TabIndex = 58
        Me.gboPdfOptions.TabStop = False
        Me.gboPdfOptions.Text = "PDF-Optionen"
        '
        'btnOptionsPdfFile
        '
        Me.btnOptionsPdfFile.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOptionsPdfFile.Location = New System.Drawing.Point(12, 24)
        Me.btnOptionsPdfFile.Name = "btnOptionsPdfFile"
        Me.btnOptionsPdfFile.Size = New System.Drawing.Size(180, 28)
        Me.btnOptionsPdfFile.TabIndex = 59
        Me.btnOptionsPdfFile.Text = "PDF-Optionen..."
        Me.btnOptionsPdfFile.UseVisualStyleBackColor = True
        '
        'gboNonPrintableInformations
        '
        Me.gboNonPrintableInformations.Controls.Add(Me.chkDocumentProperties)
        Me.gboNonPrintableInformations.Controls.Add(Me.chkDocumentStructureTags)
        Me.gboNonPrintableInformations.Visible = False
        Me.gboNonPrintableInformations.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboNonPrintableInformations.Location = New System.Drawing.Point(200, 16)
        Me.gboNonPrintableInformations.Name = "gboNonPrintableInformations"
        Me.gboNonPrintableInformations.Size = New System.Drawing.Size(90, 60)
        Me.gboNonPrintableInformations.TabIndex = 60
        Me.gboNonPrintableInformations.TabStop = False
        Me.gboNonPrintableInformations.Text = "Nicht druckbare Informationen"
        '
        'chkDocumentProperties
        '
        Me.chkDocumentProperties.AutoSize = True
        Me.chkDocumentProperties.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocumentProperties.Location = New System.Drawing.Point(6, 16)
        Me.chkDocumentProperties.Name = "chkDocumentProperties"
        Me.chkDocumentProperties.Size = New System.Drawing.Size(146, 17)
        Me.chkDocumentProperties.TabIndex = 61
        Me.chkDocumentProperties.Text = "Dokumenteigenschaften"
        Me.chkDocumentProperties.UseVisualStyleBackColor = True
        '
        'chkDocumentStructureTags
        '
        Me.chkDocumentStructureTags.AutoSize = True
        Me.chkDocumentStructureTags.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkDocumentStructureTags.Location = New System.Drawing.Point(6, 36)
        Me.chkDocumentStructureTags.Name = "chkDocumentStructureTags"
        Me.chkDocumentStructureTags.Size = New System.Drawing.Size(266, 17)
        Me.chkDocumentStructureTags.TabIndex = 62
        Me.chkDocumentStructureTags.Text = "Dokumentstrukturtags für Barrierefreiheit"
        Me.chkDocumentStructureTags.UseVisualStyleBackColor = True
        '
        'chkPdfA
        '
        Me.chkPdfA.AutoSize = True
        Me.chkPdfA.Visible = False
        Me.chkPdfA.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkPdfA.Location = New System.Drawing.Point(200, 20)
        Me.chkPdfA.Name = "chkPdfA"
        Me.chkPdfA.Size = New System.Drawing.Size(116, 17)
        Me.chkPdfA.TabIndex = 63
        Me.chkPdfA.Text = "PDF/A-kompatibel"
        Me.chkPdfA.UseVisualStyleBackColor = True
        '
        'chkTxtAsBitmap
        '
        Me.chkTxtAsBitmap.AutoSize = True
        Me.chkTxtAsBitmap.Visible = False
        Me.chkTxtAsBitmap.ForeColor = System.Drawing.SystemColors.ControlText
        Me.chkTxtAsBitmap.Location = New System.Drawing.Point(200, 44)
        Me.chkTxtAsBitmap.Name = "chkTxtAsBitmap"
        Me.chkTxtAsBitmap.Size = New System.Drawing.Size(476, 17)
        Me.chkTxtAsBitmap.TabIndex = 64
        Me.chkTxtAsBitmap.Text = "Text als Bitmap speichern, wenn Schriftarten nicht eingebettet werden können"
        Me.chkTxtAsBitmap.UseVisualStyleBackColor = True
        '
        'lblCreatingPdfFiles
        '
        Me.lblCreatingPdfFiles.AutoSize = True
        Me.lblCreatingPdfFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCreatingPdfFiles.Location = New System.Drawing.Point(6, 6)
        Me.lblCreatingPdfFiles.Name = "lblCreatingPdfFiles"
        Me.lblCreatingPdfFiles.Size = New System.Drawing.Size(300, 20)
        Me.lblCreatingPdfFiles.TabIndex = 65
        Me.lblCreatingPdfFiles.Text = "PDF-Dateien erstellen"
        '
        'gboPdfFile2
        '
        Me.gboPdfFile2.Controls.Add(Me.lblFolder)
        Me.gboPdfFile2.Controls.Add(Me.tboFolderPdfFile)
        Me.gboPdfFile2.Controls.Add(Me.lblFilename)
        Me.gboPdfFile2.Controls.Add(Me.tboFilenamePdf)
        Me.gboPdfFile2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboPdfFile2.Location = New System.Drawing.Point(6, 36)
        Me.gboPdfFile2.Name = "gboPdfFile2"
        Me.gboPdfFile2.Size = New System.Drawing.Size(600, 80)
        Me.gboPdfFile2.TabIndex = 66
        Me.gboPdfFile2.TabStop = False
        Me.gboPdfFile2.Text = "PDF-Dateien"
        '
        'lblFolder
        '
        Me.lblFolder.AutoSize = True
        Me.lblFolder.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFolder.Location = New System.Drawing.Point(12, 24)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(46, 13)
        Me.lblFolder.TabIndex = 67
        Me.lblFolder.Text = "Ordner:"
        '
        'tboFolderPdfFile
        '
        Me.tboFolderPdfFile.BackColor = System.Drawing.SystemColors.Window
        Me.tboFolderPdfFile.ReadOnly = True
        Me.tboFolderPdfFile.TabStop = False
        Me.tboFolderPdfFile.Location = New System.Drawing.Point(92, 21)
        Me.tboFolderPdfFile.Name = "tboFolderPdfFile"
        Me.tboFolderPdfFile.Size = New System.Drawing.Size(496, 20)
        Me.tboFolderPdfFile.TabIndex = 68
        '
        'lblFilename
        '
        Me.lblFilename.AutoSize = True
        Me.lblFilename.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFilename.Location = New System.Drawing.Point(12, 50)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(64, 13)
        Me.lblFilename.TabIndex = 69
        Me.lblFilename.Text = "Dateiname:"
        '
        'tboFilenamePdf
        '
        Me.tboFilenamePdf.BackColor = System.Drawing.SystemColors.Window
        Me.tboFilenamePdf.ReadOnly = True
        Me.tboFilenamePdf.TabStop = False
        Me.tboFilenamePdf.Location = New System.Drawing.Point(92, 47)
        Me.tboFilenamePdf.Name = "tboFilenamePdf"
        Me.tboFilenamePdf.Size = New System.Drawing.Size(496, 20)
        Me.tboFilenamePdf.TabIndex = 70
        '
        'gboSelection2
        '
        Me.gboSelection2.Controls.Add(Me.rdbAllRecords2)
        Me.gboSelection2.Controls.Add(Me.rdbCurrentRecord2)
        Me.gboSelection2.Controls.Add(Me.rdbFromTo2)
        Me.gboSelection2.Controls.Add(Me.tboFrom2)
        Me.gboSelection2.Controls.Add(Me.lblTo2)
        Me.gboSelection2.Controls.Add(Me.tboTo2)
        Me.gboSelection2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboSelection2.Location = New System.Drawing.Point(6, 122)
        Me.gboSelection2.Name = "gboSelection2"
        Me.gboSelection2.Size = New System.Drawing.Size(296, 118)
        Me.gboSelection2.TabIndex = 71
        Me.gboSelection2.TabStop = False
        Me.gboSelection2.Text = "Datensätze"
        '
        'rdbAllRecords2
        '
        Me.rdbAllRecords2.AutoSize = True
        Me.rdbAllRecords2.Enabled = False
        Me.rdbAllRecords2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbAllRecords2.Location = New System.Drawing.Point(12, 22)
        Me.rdbAllRecords2.Name = "rdbAllRecords2"
        Me.rdbAllRecords2.Size = New System.Drawing.Size(110, 17)
        Me.rdbAllRecords2.TabIndex = 72
        Me.rdbAllRecords2.Text = "Alle Datensätze"
        Me.rdbAllRecords2.UseVisualStyleBackColor = True
        '
        'rdbCurrentRecord2
        '
        Me.rdbCurrentRecord2.AutoSize = True
        Me.rdbCurrentRecord2.Enabled = False
        Me.rdbCurrentRecord2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCurrentRecord2.Location = New System.Drawing.Point(12, 46)
        Me.rdbCurrentRecord2.Name = "rdbCurrentRecord2"
        Me.rdbCurrentRecord2.Size = New System.Drawing.Size(134, 17)
        Me.rdbCurrentRecord2.TabIndex = 73
        Me.rdbCurrentRecord2.Text = "Aktueller Datensatz"
        Me.rdbCurrentRecord2.UseVisualStyleBackColor = True
        '
        'rdbFromTo2
        '
        Me.rdbFromTo2.AutoSize = True
        Me.rdbFromTo2.Enabled = False
        Me.rdbFromTo2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbFromTo2.Location = New System.Drawing.Point(12, 71)
        Me.rdbFromTo2.Name = "rdbFromTo2"
        Me.rdbFromTo2.Size = New System.Drawing.Size(44, 17)
        Me.rdbFromTo2.TabIndex = 74
        Me.rdbFromTo2.Text = "Von:"
        Me.rdbFromTo2.UseVisualStyleBackColor = True
        '
        'tboFrom2
        '
        Me.tboFrom2.BackColor = System.Drawing.SystemColors.Window
        Me.tboFrom2.ReadOnly = True
        Me.tboFrom2.TabStop = False
        Me.tboFrom2.Location = New System.Drawing.Point(72, 70)
        Me.tboFrom2.Name = "tboFrom2"
        Me.tboFrom2.Size = New System.Drawing.Size(60, 20)
        Me.tboFrom2.TabIndex = 75
        '
        'lblTo2
        '
        Me.lblTo2.AutoSize = True
        Me.lblTo2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTo2.Location = New System.Drawing.Point(142, 73)
        Me.lblTo2.Name = "lblTo2"
        Me.lblTo2.Size = New System.Drawing.Size(28, 13)
        Me.lblTo2.TabIndex = 76
        Me.lblTo2.Text = "bis:"
        '
        'tboTo2
        '
        Me.tboTo2.BackColor = System.Drawing.SystemColors.Window
        Me.tboTo2.ReadOnly = True
        Me.tboTo2.TabStop = False
        Me.tboTo2.Location = New System.Drawing.Point(172, 70)
        Me.tboTo2.Name = "tboTo2"
        Me.tboTo2.Size = New System.Drawing.Size(60, 20)
        Me.tboTo2.TabIndex = 77
        '
        'gboExcelWorkbook2
        '
        Me.gboExcelWorkbook2.Controls.Add(Me.rdbNoCreating2)
        Me.gboExcelWorkbook2.Controls.Add(Me.rdbCreatingWithoutSaving2)
        Me.gboExcelWorkbook2.Controls.Add(Me.rdbCreatingWithSaving2)
        Me.gboExcelWorkbook2.Controls.Add(Me.rdbAppendNewAttachment2)
        Me.gboExcelWorkbook2.Controls.Add(Me.lblExcelWorkbookSerienmail)
        Me.gboExcelWorkbook2.Controls.Add(Me.tboExcelWorkbookSerienmail)
        Me.gboExcelWorkbook2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboExcelWorkbook2.Location = New System.Drawing.Point(310, 122)
        Me.gboExcelWorkbook2.Name = "gboExcelWorkbook2"
        Me.gboExcelWorkbook2.Size = New System.Drawing.Size(296, 118)
        Me.gboExcelWorkbook2.TabIndex = 78
        Me.gboExcelWorkbook2.TabStop = False
        Me.gboExcelWorkbook2.Text = "Serienmail-Arbeitsmappe"
        '
        'rdbNoCreating2
        '
        Me.rdbNoCreating2.AutoSize = True
        Me.rdbNoCreating2.Enabled = False
        Me.rdbNoCreating2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbNoCreating2.Location = New System.Drawing.Point(12, 20)
        Me.rdbNoCreating2.Name = "rdbNoCreating2"
        Me.rdbNoCreating2.Size = New System.Drawing.Size(128, 17)
        Me.rdbNoCreating2.TabIndex = 79
        Me.rdbNoCreating2.Text = "Keine Arbeitsmappe"
        Me.rdbNoCreating2.UseVisualStyleBackColor = True
        '
        'rdbCreatingWithoutSaving2
        '
        Me.rdbCreatingWithoutSaving2.AutoSize = True
        Me.rdbCreatingWithoutSaving2.Enabled = False
        Me.rdbCreatingWithoutSaving2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCreatingWithoutSaving2.Location = New System.Drawing.Point(12, 42)
        Me.rdbCreatingWithoutSaving2.Name = "rdbCreatingWithoutSaving2"
        Me.rdbCreatingWithoutSaving2.Size = New System.Drawing.Size(188, 17)
        Me.rdbCreatingWithoutSaving2.TabIndex = 80
        Me.rdbCreatingWithoutSaving2.Text = "Erstellen, ohne zu speichern"
        Me.rdbCreatingWithoutSaving2.UseVisualStyleBackColor = True
        '
        'rdbCreatingWithSaving2
        '
        Me.rdbCreatingWithSaving2.AutoSize = True
        Me.rdbCreatingWithSaving2.Enabled = False
        Me.rdbCreatingWithSaving2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbCreatingWithSaving2.Location = New System.Drawing.Point(12, 64)
        Me.rdbCreatingWithSaving2.Name = "rdbCreatingWithSaving2"
        Me.rdbCreatingWithSaving2.Size = New System.Drawing.Size(158, 17)
        Me.rdbCreatingWithSaving2.TabIndex = 81
        Me.rdbCreatingWithSaving2.Text = "Erstellen und speichern"
        Me.rdbCreatingWithSaving2.UseVisualStyleBackColor = True
        '
        'rdbAppendNewAttachment2
        '
        Me.rdbAppendNewAttachment2.AutoSize = True
        Me.rdbAppendNewAttachment2.Enabled = False
        Me.rdbAppendNewAttachment2.Visible = False
        Me.rdbAppendNewAttachment2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.rdbAppendNewAttachment2.Location = New System.Drawing.Point(200, 20)
        Me.rdbAppendNewAttachment2.Name = "rdbAppendNewAttachment2"
        Me.rdbAppendNewAttachment2.Size = New System.Drawing.Size(86, 17)
        Me.rdbAppendNewAttachment2.TabIndex = 82
        Me.rdbAppendNewAttachment2.Text = "Neue Anlage"
        Me.rdbAppendNewAttachment2.UseVisualStyleBackColor = True
        '
        'lblExcelWorkbookSerienmail
        '
        Me.lblExcelWorkbookSerienmail.AutoSize = True
        Me.lblExcelWorkbookSerienmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblExcelWorkbookSerienmail.Location = New System.Drawing.Point(12, 92)
        Me.lblExcelWorkbookSerienmail.Name = "lblExcelWorkbookSerienmail"
        Me.lblExcelWorkbookSerienmail.Size = New System.Drawing.Size(40, 13)
        Me.lblExcelWorkbookSerienmail.TabIndex = 83
        Me.lblExcelWorkbookSerienmail.Text = "Datei:"
        '
        'tboExcelWorkbookSerienmail
        '
        Me.tboExcelWorkbookSerienmail.BackColor = System.Drawing.SystemColors.Window
        Me.tboExcelWorkbookSerienmail.ReadOnly = True
        Me.tboExcelWorkbookSerienmail.TabStop = False
        Me.tboExcelWorkbookSerienmail.Location = New System.Drawing.Point(56, 89)
        Me.tboExcelWorkbookSerienmail.Name = "tboExcelWorkbookSerienmail"
        Me.tboExcelWorkbookSerienmail.Size = New System.Drawing.Size(228, 20)
        Me.tboExcelWorkbookSerienmail.TabIndex = 84
        '
        'gboNotes2
        '
        Me.gboNotes2.Controls.Add(Me.tboNotes2)
        Me.gboNotes2.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.gboNotes2.Location = New System.Drawing.Point(6, 246)
        Me.gboNotes2.Name = "gboNotes2"
        Me.gboNotes2.Size = New System.Drawing.Size(600, 248)
        Me.gboNotes2.TabIndex = 85
        Me.gboNotes2.TabStop = False
        Me.gboNotes2.Text = "Bericht"
        '
        'tboNotes2
        '
        Me.tboNotes2.BackColor = System.Drawing.SystemColors.Window
        Me.tboNotes2.Location = New System.Drawing.Point(12, 22)
        Me.tboNotes2.Multiline = True
        Me.tboNotes2.Name = "tboNotes2"
        Me.tboNotes2.ReadOnly = True
        Me.tboNotes2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.tboNotes2.Size = New System.Drawing.Size(576, 214)
        Me.tboNotes2.TabIndex = 86
        '
        'btnPrevious
        '
        Me.btnPrevious.Enabled = False
        Me.btnPrevious.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnPrevious.Location = New System.Drawing.Point(412, 516)
        Me.btnPrevious.Name = "btnPrevious"
        Me.btnPrevious.Size = New System.Drawing.Size(90, 28)
        Me.btnPrevious.TabIndex = 87
        Me.btnPrevious.Text = "< Zurück"
        Me.btnPrevious.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnNext.Location = New System.Drawing.Point(508, 516)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(90, 28)
        Me.btnNext.TabIndex = 88
        Me.btnNext.Text = "Weiter >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnCreate
        '
        Me.btnCreate.Enabled = False
        Me.btnCreate.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCreate.Location = New System.Drawing.Point(604, 516)
        Me.btnCreate.Name = "btnCreate"
        Me.btnCreate.Size = New System.Drawing.Size(90, 28)
        Me.btnCreate.TabIndex = 89
        Me.btnCreate.Text = "Erstellen"
        Me.btnCreate.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnCancel.Location = New System.Drawing.Point(700, 516)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(90, 28)
        Me.btnCancel.TabIndex = 90
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'sstSerienbriefPdf
        '
        Me.sstSerienbriefPdf.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tslCounter})
        Me.sstSerienbriefPdf.Location = New System.Drawing.Point(0, 563)
        Me.sstSerienbriefPdf.Name = "sstSerienbriefPdf"
        Me.sstSerienbriefPdf.Size = New System.Drawing.Size(800, 22)
        Me.sstSerienbriefPdf.SizingGrip = False
        Me.sstSerienbriefPdf.TabIndex = 91
        Me.sstSerienbriefPdf.Text = "StatusStrip"
        '
        'tslCounter
        '
        Me.tslCounter.Name = "tslCounter"
        Me.tslCounter.Size = New System.Drawing.Size(0, 17)
        '
        'cmsFolder
        '
        Me.cmsFolder.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmInsertPlaceholderFolder, Me.tsmShowBaseFolder})
        Me.cmsFolder.Name = "cmsFolder"
        Me.cmsFolder.Size = New System.Drawing.Size(210, 48)
        '
        'tsmInsertPlaceholderFolder
        '
        Me.tsmInsertPlaceholderFolder.Name = "tsmInsertPlaceholderFolder"
        Me.tsmInsertPlaceholderFolder.Size = New System.Drawing.Size(209, 22)
        Me.tsmInsertPlaceholderFolder.Text = "Platzhalter einfügen"
        '
        'tsmShowBaseFolder
        '
        Me.tsmShowBaseFolder.Name = "tsmShowBaseFolder"
        Me.tsmShowBaseFolder.Size = New System.Drawing.Size(209, 22)
        Me.tsmShowBaseFolder.Text = "Basisordner anzeigen"
        '
        'cmsFilename
        '
        Me.cmsFilename.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmInsertPlaceholderFilename, Me.tsmInsertPlaceholderSystemDate})
        Me.cmsFilename.Name = "cmsFilename"
        Me.cmsFilename.Size = New System.Drawing.Size(210, 48)
        '
        'tsmInsertPlaceholderFilename
        '
        Me.tsmInsertPlaceholderFilename.Name = "tsmInsertPlaceholderFilename"
        Me.tsmInsertPlaceholderFilename.Size = New System.Drawing.Size(209, 22)
        Me.tsmInsertPlaceholderFilename.Text = "Platzhalter einfügen"
        '
        'tsmInsertPlaceholderSystemDate
        '
        Me.tsmInsertPlaceholderSystemDate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmInsertSystemDateFormat1, Me.tsmInsertSystemDateFormat2, Me.tsmInsertSystemDateFormat3, Me.tsmInsertSystemDateFormat4, Me.tsmInsertSystemDateFormat5, Me.tsmInsertSystemDateFormat6})
        Me.tsmInsertPlaceholderSystemDate.Name = "tsmInsertPlaceholderSystemDate"
        Me.tsmInsertPlaceholderSystemDate.Size = New System.Drawing.Size(209, 22)
        Me.tsmInsertPlaceholderSystemDate.Text = "Systemdatum einfügen"
        '
        'tsmInsertSystemDateFormat1
        '
        Me.tsmInsertSystemDateFormat1.Name = "tsmInsertSystemDateFormat1"
        Me.tsmInsertSystemDateFormat1.Size = New System.Drawing.Size(150, 22)
        Me.tsmInsertSystemDateFormat1.Tag = "yyyy-MM-dd"
        Me.tsmInsertSystemDateFormat1.Text = "jjjj-MM-tt"
        '
        'tsmInsertSystemDateFormat2
        '
        Me.tsmInsertSystemDateFormat2.Name = "tsmInsertSystemDateFormat2"
        Me.tsmInsertSystemDateFormat2.Size = New System.Drawing.Size(150, 22)
        Me.tsmInsertSystemDateFormat2.Tag = "yyyyMMdd"
        Me.tsmInsertSystemDateFormat2.Text = "jjjjMMtt"
        '
        'tsmInsertSystemDateFormat3
        '
        Me.tsmInsertSystemDateFormat3.Name = "tsmInsertSystemDateFormat3"
        Me.tsmInsertSystemDateFormat3.Size = New System.Drawing.Size(150, 22)
        Me.tsmInsertSystemDateFormat3.Tag = "yyMMdd"
        Me.tsmInsertSystemDateFormat3.Text = "jjMMtt"
        '
        'tsmInsertSystemDateFormat4
        '
        Me.tsmInsertSystemDateFormat4.Name = "tsmInsertSystemDateFormat4"
        Me.tsmInsertSystemDateFormat4.Size = New System.Drawing.Size(150, 22)
        Me.tsmInsertSystemDateFormat4.Tag = "dd.MM.yyyy"
        Me.tsmInsertSystemDateFormat4.Text = "tt.MM.jjjj"
        '
        'tsmInsertSystemDateFormat5
        '
        Me.tsmInsertSystemDateFormat5.Name = "tsmInsertSystemDateFormat5"
        Me.tsmInsertSystemDateFormat5.Size = New System.Drawing.Size(150, 22)
        Me.tsmInsertSystemDateFormat5.Tag = "dd-MM-yyyy"
        Me.tsmInsertSystemDateFormat5.Text = "tt-MM-jjjj"
        '
        'tsmInsertSystemDateFormat6
        '
        Me.tsmInsertSystemDateFormat6.Name = "tsmInsertSystemDateFormat6"
        Me.tsmInsertSystemDateFormat6.Size = New System.Drawing.Size(150, 22)
        Me.tsmInsertSystemDateFormat6.Tag = "ddMMyyyy"
        Me.tsmInsertSystemDateFormat6.Text = "ttMMjjjj"
        '
        'fdbPdfFile
        '
        '
        'frmCreatePdf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(800, 585)
        Me.Controls.Add(Me.sstSerienbriefPdf)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnCreate)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnPrevious)
        Me.Controls.Add(Me.pnlContainer)
        Me.Controls.Add(Me.tlpSerienbriefPdf)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCreatePdf"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SerienbriefPDF"
        CType(Me.dgvFields, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpSerienbriefPdf.ResumeLayout(False)
        Me.pnlContainer.ResumeLayout(False)
        Me.pn1.ResumeLayout(False)
        Me.pn1.PerformLayout()
        Me.pn2.ResumeLayout(False)
        Me.pn2.PerformLayout()
        Me.pn3.ResumeLayout(False)
        Me.pn3.PerformLayout()
        Me.pn4.ResumeLayout(False)
        Me.pn4.PerformLayout()
        Me.gboPdfFile.ResumeLayout(False)
        Me.gboPdfFile.PerformLayout()
        Me.gboMailmergeFieldsForPlaceholder.ResumeLayout(False)
        Me.gboMailmergeFieldsForPlaceholder.PerformLayout()
        Me.gboNotes.ResumeLayout(False)
        Me.gboNotes.PerformLayout()
        Me.gboOptionWorkbookSerienmail.ResumeLayout(False)
        Me.gboOptionWorkbookSerienmail.PerformLayout()
        Me.gboFields.ResumeLayout(False)
        Me.gboFields.PerformLayout()
        Me.gboSelection.ResumeLayout(False)
        Me.gboSelection.PerformLayout()
        Me.gboOptionenOverwrite.ResumeLayout(False)
        Me.gboOptionenOverwrite.PerformLayout()
        Me.gboMerge.ResumeLayout(False)
        Me.gboMerge.PerformLayout()
        Me.gboInsertParameters.ResumeLayout(False)
        Me.gboInsertParameters.PerformLayout()
        Me.gboAfterCreating.ResumeLayout(False)
        Me.gboAfterCreating.PerformLayout()
        Me.gboPdfOptions.ResumeLayout(False)
        Me.gboPdfOptions.PerformLayout()
        Me.gboNonPrintableInformations.ResumeLayout(False)
        Me.gboNonPrintableInformations.PerformLayout()
        Me.gboPdfFile2.ResumeLayout(False)
        Me.gboPdfFile2.PerformLayout()
        Me.gboSelection2.ResumeLayout(False)
        Me.gboSelection2.PerformLayout()
        Me.gboExcelWorkbook2.ResumeLayout(False)
        Me.gboExcelWorkbook2.PerformLayout()
        Me.gboNotes2.ResumeLayout(False)
        Me.gboNotes2.PerformLayout()
        Me.sstSerienbriefPdf.ResumeLayout(False)
        Me.sstSerienbriefPdf.PerformLayout()
        Me.cmsFolder.ResumeLayout(False)
        Me.cmsFilename.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents tlpSerienbriefPdf As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlContainer As System.Windows.Forms.Panel
    Friend WithEvents pn1 As System.Windows.Forms.Panel
    Friend WithEvents btnPrevious As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnCreate As System.Windows.Forms.Button
    Friend WithEvents btn1 As System.Windows.Forms.Button
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents lblPdfFiles As System.Windows.Forms.Label
    Friend WithEvents pn3 As System.Windows.Forms.Panel
    Friend WithEvents lblOptions As System.Windows.Forms.Label
    Friend WithEvents pn2 As System.Windows.Forms.Panel
    Friend WithEvents lblSerienmail As System.Windows.Forms.Label
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents gboPdfFile As System.Windows.Forms.GroupBox
    Friend WithEvents tboDateiname As System.Windows.Forms.TextBox
    Friend WithEvents tboOrdner As System.Windows.Forms.TextBox
    Friend WithEvents lblDateiname As System.Windows.Forms.Label
    Friend WithEvents gboMailmergeFieldsForPlaceholder As System.Windows.Forms.GroupBox
    Friend WithEvents lboMailMergeFields As System.Windows.Forms.ListBox
    Friend WithEvents gboAfterCreating As System.Windows.Forms.GroupBox
    Friend WithEvents gboNonPrintableInformations As System.Windows.Forms.GroupBox
    Friend WithEvents chkDocumentStructureTags As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocumentProperties As System.Windows.Forms.CheckBox
    Friend WithEvents gboPdfOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkTxtAsBitmap As System.Windows.Forms.CheckBox
    Friend WithEvents chkPdfA As System.Windows.Forms.CheckBox
    Private WithEvents gboOptionenOverwrite As GroupBox
    Private WithEvents rdbCreateNewFileName As RadioButton
    Private WithEvents rdbOverwrite As RadioButton
    Private WithEvents rdbSkip As RadioButton
    Friend WithEvents gboSelection As GroupBox
    Friend WithEvents tboTo As TextBox
    Friend WithEvents lblTo As Label
    Friend WithEvents tboFrom As TextBox
    Friend WithEvents rdbFromTo As RadioButton
    Friend WithEvents rdbCurrentRecord As RadioButton
    Friend WithEvents rdbAllRecords As RadioButton
    Friend WithEvents gboOptionWorkbookSerienmail As GroupBox
    Friend WithEvents tboFilenameWorkbook As TextBox
    Friend WithEvents tboDirectoryWorkbook As TextBox
    Friend WithEvents lblFilenameWorkbook As Label
    Friend WithEvents lblDirectoryWorkbook As Label
    Friend WithEvents rdbCreatingWithSaving As RadioButton
    Friend WithEvents rdbCreatingWithoutSaving As RadioButton
    Friend WithEvents rdbNoCreating As RadioButton
    Friend WithEvents btnUnselectAllMailmergeFields As Button
    Friend WithEvents btnSelectAllMailmergeFields As Button
    Friend WithEvents btn4 As Button
    Friend WithEvents pn4 As Panel
    Friend WithEvents gboExcelWorkbook2 As GroupBox
    Friend WithEvents gboPdfFile2 As GroupBox
    Friend WithEvents tboFilenamePdf As TextBox
    Friend WithEvents tboFolderPdfFile As TextBox
    Friend WithEvents btnOptionsPdfFile As Button
End Class
