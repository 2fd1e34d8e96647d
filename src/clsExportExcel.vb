Option Strict On
Option Explicit On

Imports Microsoft.Office.Interop

''' <summary>
''' Drives Excel through Interop to export tabular data into a new workbook. The constructor
''' attaches to a running Excel or starts a new one, and by default adds a workbook whose first
''' worksheet all later calls write to. Callers then write captions and values from A1, format and
''' autofit them, turn the block into a named table and save it under Filename. The worksheet and
''' workbook fields are set only when the constructor adds a workbook, so with NewWorkbook False the
''' write, format and save methods throw. NewTask marks a started Excel and WorkbookAdded a created
''' workbook.
''' </summary>
Public Class clsExportExcel
    Private _excApp As Excel.Application
    Private _excWb As Excel.Workbook
    Private _excWsh As Excel.Worksheet

    ''' <summary>
    ''' True only when this instance started Excel itself rather than attaching to one already
    ''' running.
    ''' </summary>
    Private _IsNewTask As Boolean

    Private Const _cExtensionXlsx As String = ".xlsx"

    Private _cErrorNoExcelStart As String = My.Resources.clsExportExcelStrings._cErrorNoExcelStart
    Private _cErrorNoExcel As String = My.Resources.clsExportExcelStrings._cErrorNoExcel
    Private _cErrorNoWorksheet As String = My.Resources.clsExportExcelStrings._cErrorNoWorksheet
    Private _cErrorNoWorkbook As String = My.Resources.clsExportExcelStrings._cErrorNoWorkbook
    Private _cErrorNoFilename As String = My.Resources.clsExportExcelStrings._cErrorNoFilename

    'First cell of usedrange
    Private Const _cFirstCell As String = "A1"

    'Raise Events: Shared, because the constructor raises them, so a listener subscribes before it
    Public Shared Event WorkbookAdded()
    Public Shared Event NewTask()

    Public Property Filename As String

    Public Sub New(Optional NewWorkbook As Boolean = True)
        _excApp = Nothing
        _IsNewTask = False

        StartExcel(NewWorkbook)
    End Sub

    ''' <summary>
    ''' GetObject is tried first so a running Excel is reused; its failure is swallowed and leaves
    ''' _excApp Nothing, which makes the next block start a new instance. If both attempts fail,
    ''' _cErrorNoExcelStart is thrown.
    ''' </summary>
    Private Sub StartExcel(NewWorkbook As Boolean)

        'open active Excel instance in first
        Try
            'GetObject() is VB6 Function: Returns a reference to an object provided by an ActiveX component.
            _excApp = CType(GetObject(, "Excel.Application"), Excel.Application)

        Catch ex As Exception
        End Try

        'open new Excel instance where there is no Instance open
        If (_excApp Is Nothing) Then
            Try
                _excApp = New Excel.Application
                _IsNewTask = True

                'Raise event for TaskPane
                RaiseEvent NewTask()
            Catch ex As Exception
            End Try
        End If

        If Not (_excApp Is Nothing) Then
            If NewWorkbook Then
                Try
                    _excWb = _excApp.Workbooks.Add
                    _excWsh = DirectCast(_excWb.Worksheets(1), Excel.Worksheet)
                    RaiseEvent WorkbookAdded()
                Catch ex As Exception
                    ' The workbook error is rethrown as a plain Exception carrying only the
                    ' original message.
                    Throw New Exception(ex.Message)
                End Try
            End If

        Else
            Throw New Exception(_cErrorNoExcelStart)
        End If
    End Sub

    Public Sub ShowExcel()
        'Show Excel
        If Not (_excApp Is Nothing) Then
            _excApp.Visible = True
        Else
            Throw New Exception(_cErrorNoExcel)
        End If
    End Sub

    ''' <summary>
    ''' Resize with only a column count keeps one row, so the captions fill row 1 from A1
    ''' rightwards; three captions fill A1:C1.
    ''' </summary>
    Public Sub WriteCaptions(Captions As Array)
        If Not (_excWsh Is Nothing) Then
            'Write captions
            _excWsh.Range(_cFirstCell).Resize(, Captions.Length).Value = Captions
        Else
            Throw New Exception(_cErrorNoWorksheet)
        End If
    End Sub

    Public Sub FormatCaptionsBold()
        If Not (_excWsh Is Nothing) Then
            ' With more than one used cell, bold runs from A1 to the last filled cell before the
            ' first gap in row 1. A lone A1 is bolded by itself, because End(xlToRight) from it
            ' would run to the sheet's last column.
            If _excWsh.UsedRange.Cells.Count > 1 Then
                _excWsh.Range(_excWsh.Range(_cFirstCell), _excWsh.Range(_cFirstCell).End(
                                          Excel.XlDirection.xlToRight)).Font.Bold = True
            Else
                _excWsh.Range(_cFirstCell).Font.Bold = True
            End If
        Else
            Throw New Exception(_cErrorNoWorksheet)
        End If
    End Sub

    Public Sub WriteValues(Values As Object, CountRows As Integer, CountColumns As Integer)
        If Not (_excWsh Is Nothing) Then
            ' The values are placed from A1 over CountRows by CountColumns cells; 5 rows by 3
            ' columns fill A1:C5.
            _excWsh.Range(_cFirstCell).Resize(CountRows, CountColumns).Value = Values
        Else
            Throw New Exception(_cErrorNoWorksheet)
        End If
    End Sub

    Public Sub AutofitColumns()
        If Not (_excWsh Is Nothing) Then
            _excWsh.UsedRange.Columns.AutoFit()
        Else
            Throw New Exception(_cErrorNoWorksheet)
        End If
    End Sub

    Public Sub CreateListObject(ListObjectName As String)
        If Not (_excWsh Is Nothing) Then
            ' CurrentRegion grows from A1 over the contiguous filled block, and xlYes makes its
            ' first row the table header. Blank rows or columns therefore cut the table short.
            Dim oRgeList As Excel.Range = _excWsh.Range(_cFirstCell).CurrentRegion
            _excWsh.ListObjects.AddEx(Excel.XlListObjectSourceType.xlSrcRange, oRgeList, ,
                                      Excel.XlYesNoGuess.xlYes).Name = ListObjectName
        Else
            Throw New Exception(_cErrorNoWorksheet)
        End If
    End Sub

    Public Sub SaveWorkbook()
        If Not (_excWb Is Nothing) Then
            If Not (String.IsNullOrEmpty(_Filename)) Then
                Try
                    ' Alerts are off so SaveAs overwrites an existing file without a prompt.
                    ' Finally turns them back on even when saving fails.
                    _excApp.DisplayAlerts = False
                    _excWb.SaveAs(_Filename)
                Catch ex As Exception
                    Throw
                Finally
                    _excApp.DisplayAlerts = True
                End Try
            Else
                Throw New Exception(_cErrorNoFilename)
            End If
        Else
            Throw New Exception(_cErrorNoWorkbook)
        End If
    End Sub
End Class
