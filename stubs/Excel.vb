' Stand-in for Microsoft Excel (Microsoft.Office.Interop.Excel): no COM and no Excel here.
' A workbook keeps its worksheets' cells in memory (values, bold, column autofit, tables);
' Workbook.SaveAs writes them to a real .xlsx through EPPlus 4.5.3.3. Excel is never found running
' (GetObject throws), so the code starts one with New Application.
Imports System.Runtime.InteropServices
Imports OfficeOpenXml
Imports OfficeOpenXml.Table

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlDirection
        xlDown = -4121
        xlToLeft = -4159
        xlToRight = -4161
        xlUp = -4162
    End Enum

    Public Enum XlListObjectSourceType
        xlSrcRange = 1
    End Enum

    Public Enum XlYesNoGuess
        xlGuess = 0
        xlYes = 1
        xlNo = 2
    End Enum

    Public Enum XlFileFormat
        xlOpenXMLWorkbook = 51
    End Enum

    <ProgId("Excel.Application")>
    Public Class Application

        Public Sub New()
            Workbooks = New Workbooks
        End Sub

        Public Property Visible As Boolean
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As Workbooks

    End Class

    Public Class Workbooks

        Private ReadOnly _items As New List(Of Workbook)

        ''' <summary>
        ''' Template is ignored, so every call gives a fresh workbook, whereas Excel opens a
        ''' workbook based on a file given as Template or makes one with a single sheet of a given
        ''' type.
        ''' </summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim book As New Workbook
            _items.Add(book)
            Return book
        End Function

    End Class

    Public Class Workbook

        Public Sub New()
            Worksheets = New Sheets
            ' Always one sheet named Sheet1, whereas Excel creates as many sheets as
            ' Application.SheetsInNewWorkbook says.
            Worksheets.Add(New Worksheet("Sheet1"))
        End Sub

        Public ReadOnly Property Worksheets As Sheets

        ''' <summary>Writes the workbook as .xlsx (the only format); an existing file is overwritten.</summary>
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing)
            If Filename Is Nothing OrElse String.IsNullOrEmpty(Filename.ToString()) Then
                Throw New COMException("SaveAs method of Workbook class failed: no file name.")
            End If
            ' Any format other than xlOpenXMLWorkbook throws here, while Excel also writes other
            ' formats such as .xls or .csv.
            If FileFormat IsNot Nothing AndAlso CInt(FileFormat) <> XlFileFormat.xlOpenXMLWorkbook Then
                Throw New NotSupportedException("Only xlOpenXMLWorkbook (.xlsx) is written.")
            End If
            Dim target As New FileInfo(Path.GetFullPath(Filename.ToString()))
            ' The file is replaced without asking even when DisplayAlerts is True, whereas Excel
            ' asks before overwriting in that case.
            If target.Exists Then
                target.Delete()
            End If
            Using package As New ExcelPackage()
                For Each sheet As Worksheet In Worksheets
                    sheet.WriteTo(package.Workbook.Worksheets.Add(sheet.Name))
                Next
                package.SaveAs(target)
            End Using
        End Sub

    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly _items As New List(Of Worksheet)

        Friend Sub Add(Sheet As Worksheet)
            _items.Add(Sheet)
        End Sub

        ''' <summary>By one-based position or by name, as in Excel.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    For Each sheet As Worksheet In _items
                        If String.Equals(sheet.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then
                            Return sheet
                        End If
                    Next
                Else
                    Dim i As Integer = CInt(Index)
                    If i >= 1 AndAlso i <= _items.Count Then
                        Return _items(i - 1)
                    End If
                End If
                Throw New COMException("Invalid index.")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

    Public Class Worksheet

        Friend Const MaxRows As Integer = 1048576
        Friend Const MaxColumns As Integer = 16384

        Friend ReadOnly Values As New Dictionary(Of Long, Object)
        Friend ReadOnly Bold As New HashSet(Of Long)
        Friend ReadOnly AutoFitRanges As New List(Of Range)
        ''' <summary>Marks a cell holding #N/A; the interop reads it as the error code ErrorNA.</summary>
        Friend Shared ReadOnly NotAvailable As New Object
        Friend Const ErrorNA As Integer = -2146826246

        Friend Sub New(Name As String)
            Me.Name = Name
            ListObjects = New ListObjects(Me)
        End Sub

        ''' <summary>
        ''' Any name is accepted here, while Excel rejects a sheet name that is empty, longer than
        ''' 31 characters, holds characters such as : \ / ? * [ ] or is already used in the
        ''' workbook.
        ''' </summary>
        Public Property Name As String
        Public ReadOnly Property ListObjects As ListObjects

        Friend Shared Function Key(Row As Integer, Column As Integer) As Long
            Return CLng(Row - 1) * MaxColumns + (Column - 1)
        End Function

        Friend Function IsFilled(Row As Integer, Column As Integer) As Boolean
            Return Values.ContainsKey(Key(Row, Column))
        End Function

        ''' <summary>Range("A1"), Range("A1:C5"), Range(cell1, cell2) with addresses or ranges.</summary>
        Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Get
                Dim first As Range = ToRange(Cell1)
                If Cell2 Is Nothing Then
                    Return first
                End If
                Dim second As Range = ToRange(Cell2)
                Return New Range(Me, Math.Min(first.Row1, second.Row1), Math.Min(first.Column1, second.Column1),
                                 Math.Max(first.Row2, second.Row2), Math.Max(first.Column2, second.Column2))
            End Get
        End Property

        Private Function ToRange(Cell As Object) As Range
            If TypeOf Cell Is Range Then
                Return DirectCast(Cell, Range)
            End If
            Dim parts() As String = CStr(Cell).Replace("$", "").Split(":"c)
            Dim r1, c1 As Integer
            ParseCell(parts(0), r1, c1)
            Dim r2 As Integer = r1, c2 As Integer = c1
            If parts.Length = 2 Then
                ParseCell(parts(1), r2, c2)
            ElseIf parts.Length > 2 Then
                Throw New COMException("Exception from HRESULT: 0x800A03EC")
            End If
            Return New Range(Me, Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function

        Private Shared Sub ParseCell(Address As String, ByRef Row As Integer, ByRef Column As Integer)
            ' Only single A1-style cells are parsed, so whole columns or rows such as A:A or 1:1,
            ' R1C1 references and defined names, which Excel accepts, raise the error here.
            Dim m = System.Text.RegularExpressions.Regex.Match(Address.Trim().ToUpperInvariant(), "^([A-Z]{1,3})([0-9]{1,7})$")
            Column = 0
            If m.Success Then
                For Each ch As Char In m.Groups(1).Value
                    Column = Column * 26 + (AscW(ch) - AscW("A"c) + 1)
                Next
                Row = CInt(m.Groups(2).Value)
            End If
            If Not m.Success OrElse Row < 1 OrElse Row > MaxRows OrElse Column > MaxColumns Then
                Throw New COMException("Exception from HRESULT: 0x800A03EC")
            End If
        End Sub

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxColumns)
            End Get
        End Property

        ''' <summary>The block from the first to the last filled or formatted cell; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim keys = Values.Keys.Concat(Bold).ToList()
                If keys.Count = 0 Then
                    Return New Range(Me, 1, 1, 1, 1)
                End If
                Dim rows = keys.Select(Function(k) CInt(k \ MaxColumns) + 1).ToList()
                Dim columns = keys.Select(Function(k) CInt(k Mod MaxColumns) + 1).ToList()
                Return New Range(Me, rows.Min(), columns.Min(), rows.Max(), columns.Max())
            End Get
        End Property

        Friend Sub WriteTo(Sheet As ExcelWorksheet)
            For Each pair As KeyValuePair(Of Long, Object) In Values
                Dim cell As ExcelRange = Sheet.Cells(CInt(pair.Key \ MaxColumns) + 1, CInt(pair.Key Mod MaxColumns) + 1)
                If pair.Value Is NotAvailable Then
                    cell.Formula = "NA()"
                Else
                    cell.Value = pair.Value
                End If
            Next
            For Each k As Long In Bold
                Sheet.Cells(CInt(k \ MaxColumns) + 1, CInt(k Mod MaxColumns) + 1).Style.Font.Bold = True
            Next
            For Each fit As Range In AutoFitRanges
                Sheet.Cells(fit.Row1, fit.Column1, fit.Row2, fit.Column2).AutoFitColumns()
            Next
            For Each list As ListObject In ListObjects
                Dim table As ExcelTable = Sheet.Tables.Add(
                    New ExcelAddressBase(list.Source.Row1, list.Source.Column1, list.Source.Row2, list.Source.Column2), list.Name)
                table.ShowHeader = list.HasHeaders
                ' Medium2 is fixed for every table, whatever TableStyleName was passed to AddEx,
                ' whereas Excel applies the style named there.
                table.TableStyle = TableStyles.Medium2
            Next
        End Sub

    End Class

    Public Class Range

        Private ReadOnly _sheet As Worksheet
        Friend ReadOnly Row1, Column1, Row2, Column2 As Integer

        Friend Sub New(Sheet As Worksheet, Row1 As Integer, Column1 As Integer, Row2 As Integer, Column2 As Integer)
            _sheet = Sheet
            Me.Row1 = Row1
            Me.Column1 = Column1
            Me.Row2 = Row2
            Me.Column2 = Column2
        End Sub

        Private ReadOnly Property RowCount As Integer
            Get
                Return Row2 - Row1 + 1
            End Get
        End Property

        Private ReadOnly Property ColumnCount As Integer
            Get
                Return Column2 - Column1 + 1
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return CInt(CLng(RowCount) * ColumnCount)
            End Get
        End Property

        ''' <summary>
        ''' Cells and Columns give the same range back, and Range has no Item(row, column) indexer,
        ''' so Cells(r, c) as written for Excel does not work here.
        ''' </summary>
        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                ' Unlike Excel, Columns.Count gives the number of cells, not the number of
                ' columns: for A1:C5 it is 15, where Excel gives 3.
                Return Me
            End Get
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(_sheet, Me)
            End Get
        End Property

        ''' <summary>Resize(rows, columns) from the top left cell; a missing size keeps the current one.</summary>
        Public Function Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Dim rows As Integer = If(RowSize Is Nothing, RowCount, CInt(RowSize))
            Dim columns As Integer = If(ColumnSize Is Nothing, ColumnCount, CInt(ColumnSize))
            If rows < 1 OrElse columns < 1 OrElse Row1 + rows - 1 > Worksheet.MaxRows OrElse Column1 + columns - 1 > Worksheet.MaxColumns Then
                Throw New COMException("Exception from HRESULT: 0x800A03EC")
            End If
            Return New Range(_sheet, Row1, Column1, Row1 + rows - 1, Column1 + columns - 1)
        End Function

        ''' <summary>
        ''' Set: a single value fills every cell; a 1-D array fills each row; a 2-D array (any lower
        ''' bounds) is laid from the top left cell; cells beyond the array get #N/A, as in Excel.
        ''' Get: the value of a single cell, else a 1-based 2-D array.
        ''' </summary>
        Public Property Value As Object
            Get
                If RowCount = 1 AndAlso ColumnCount = 1 Then
                    Return GetCell(Row1, Column1)
                End If
                Dim result As Array = Array.CreateInstance(GetType(Object), {RowCount, ColumnCount}, {1, 1})
                For i As Integer = 0 To RowCount - 1
                    For j As Integer = 0 To ColumnCount - 1
                        result.SetValue(GetCell(Row1 + i, Column1 + j), i + 1, j + 1)
                    Next
                Next
                Return result
            End Get
            Set(value As Object)
                Dim values As Array = TryCast(value, Array)
                For i As Integer = 0 To RowCount - 1
                    For j As Integer = 0 To ColumnCount - 1
                        Dim cell As Object = value
                        If values IsNot Nothing AndAlso values.Rank = 1 Then
                            cell = If(j < values.Length, values.GetValue(values.GetLowerBound(0) + j), Worksheet.NotAvailable)
                        ElseIf values IsNot Nothing Then
                            If i < values.GetLength(0) AndAlso j < values.GetLength(1) Then
                                cell = values.GetValue(values.GetLowerBound(0) + i, values.GetLowerBound(1) + j)
                            Else
                                cell = Worksheet.NotAvailable
                            End If
                        End If
                        SetCell(Row1 + i, Column1 + j, cell)
                    Next
                Next
            End Set
        End Property

        Private Function GetCell(Row As Integer, Column As Integer) As Object
            Dim result As Object = Nothing
            _sheet.Values.TryGetValue(Worksheet.Key(Row, Column), result)
            Return If(result Is Worksheet.NotAvailable, Worksheet.ErrorNA, result)
        End Function

        Private Sub SetCell(Row As Integer, Column As Integer, Value As Object)
            Dim k As Long = Worksheet.Key(Row, Column)
            If Value Is Nothing OrElse TypeOf Value Is DBNull OrElse (TypeOf Value Is String AndAlso CStr(Value) = "") Then
                _sheet.Values.Remove(k)
            Else
                _sheet.Values(k) = Value
            End If
        End Sub

        ''' <summary>Ctrl+arrow from the top left cell: to the edge of the filled block, or to the next filled cell, or to the sheet's edge.</summary>
        Public ReadOnly Property [End](Direction As XlDirection) As Range
            Get
                Dim dr As Integer = 0, dc As Integer = 0
                Select Case Direction
                    Case XlDirection.xlToRight : dc = 1
                    Case XlDirection.xlToLeft : dc = -1
                    Case XlDirection.xlDown : dr = 1
                    Case XlDirection.xlUp : dr = -1
                End Select
                Dim r As Integer = Row1, c As Integer = Column1
                Dim inside = Function(row As Integer, col As Integer) row >= 1 AndAlso row <= Worksheet.MaxRows AndAlso col >= 1 AndAlso col <= Worksheet.MaxColumns
                If inside(r + dr, c + dc) Then
                    If _sheet.IsFilled(r, c) AndAlso _sheet.IsFilled(r + dr, c + dc) Then
                        Do While inside(r + dr, c + dc) AndAlso _sheet.IsFilled(r + dr, c + dc)
                            r += dr : c += dc
                        Loop
                    Else
                        Do
                            r += dr : c += dc
                        Loop Until _sheet.IsFilled(r, c) OrElse Not inside(r + dr, c + dc)
                    End If
                End If
                Return New Range(_sheet, r, c, r, c)
            End Get
        End Property

        ''' <summary>The block around the range bounded by empty rows and columns (diagonals count).</summary>
        Public ReadOnly Property CurrentRegion As Range
            Get
                Dim r1 As Integer = Row1, c1 As Integer = Column1, r2 As Integer = Row2, c2 As Integer = Column2
                Dim grown As Boolean = True
                Do While grown
                    grown = False
                    For Each k As Long In _sheet.Values.Keys
                        Dim r As Integer = CInt(k \ Worksheet.MaxColumns) + 1
                        Dim c As Integer = CInt(k Mod Worksheet.MaxColumns) + 1
                        If r >= r1 - 1 AndAlso r <= r2 + 1 AndAlso c >= c1 - 1 AndAlso c <= c2 + 1 AndAlso
                            (r < r1 OrElse r > r2 OrElse c < c1 OrElse c > c2) Then
                            r1 = Math.Min(r1, r) : r2 = Math.Max(r2, r)
                            c1 = Math.Min(c1, c) : c2 = Math.Max(c2, c)
                            grown = True
                        End If
                    Next
                Loop
                Return New Range(_sheet, r1, c1, r2, c2)
            End Get
        End Property

        ''' <summary>Fits the widths of the range's columns to these cells; the widths are worked out when the workbook is saved.</summary>
        Public Function AutoFit() As Object
            _sheet.AutoFitRanges.Add(Me)
            Return True
        End Function

    End Class

    Public Class Font

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _range As Range

        Friend Sub New(Sheet As Worksheet, Range As Range)
            _sheet = Sheet
            _range = Range
        End Sub

        ''' <summary>True or False for the whole range, DBNull when mixed (as Excel gives Null).</summary>
        Public Property Bold As Object
            Get
                Dim count As Long = 0
                For r As Integer = _range.Row1 To _range.Row2
                    For c As Integer = _range.Column1 To _range.Column2
                        If _sheet.Bold.Contains(Worksheet.Key(r, c)) Then count += 1
                    Next
                Next
                If count = 0 Then Return False
                If count = CLng(_range.Row2 - _range.Row1 + 1) * (_range.Column2 - _range.Column1 + 1) Then Return True
                Return DBNull.Value
            End Get
            Set(value As Object)
                Dim isBold As Boolean = CBool(value)
                For r As Integer = _range.Row1 To _range.Row2
                    For c As Integer = _range.Column1 To _range.Column2
                        If isBold Then
                            _sheet.Bold.Add(Worksheet.Key(r, c))
                        Else
                            _sheet.Bold.Remove(Worksheet.Key(r, c))
                        End If
                    Next
                Next
            End Set
        End Property

    End Class

    Public Class ListObjects
        Implements IEnumerable

        Private ReadOnly _sheet As Worksheet
        Private ReadOnly _items As New List(Of ListObject)
        Private Shared _created As Integer

        Friend Sub New(Sheet As Worksheet)
            _sheet = Sheet
        End Sub

        Public Function AddEx(Optional SourceType As XlListObjectSourceType = XlListObjectSourceType.xlSrcRange,
                              Optional Source As Object = Nothing, Optional LinkSource As Object = Nothing,
                              Optional XlListObjectHasHeaders As XlYesNoGuess = XlYesNoGuess.xlGuess,
                              Optional Destination As Object = Nothing, Optional TableStyleName As Object = Nothing) As ListObject
            ' A source that overlaps another table is not refused here, while Excel raises an
            ' error for it; LinkSource and Destination are ignored.
            If SourceType <> XlListObjectSourceType.xlSrcRange OrElse Not TypeOf Source Is Range Then
                Throw New NotSupportedException("Only a range of this worksheet can become a table.")
            End If
            ' The counter is shared by all sheets and workbooks in the process, so names keep
            ' rising across workbooks, whereas Excel numbers tables within each workbook.
            _created += 1
            ' xlGuess counts as having headers here, whereas Excel decides from the contents of
            ' the first row.
            Dim list As New ListObject(DirectCast(Source, Range), XlListObjectHasHeaders <> XlYesNoGuess.xlNo, "Table" & _created.ToString())
            _items.Add(list)
            Return list
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.GetEnumerator()
        End Function

    End Class

    Public Class ListObject

        Friend ReadOnly Source As Range
        Friend ReadOnly HasHeaders As Boolean

        Private _name As String

        Friend Sub New(Source As Range, HasHeaders As Boolean, Name As String)
            Me.Source = Source
            Me.HasHeaders = HasHeaders
            _name = Name
        End Sub

        ''' <summary>As in Excel: a letter, _ or \ first, no spaces, not a cell reference (A1, R1C1), not R or C.</summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                Dim rx = System.Text.RegularExpressions.Regex.IsMatch(value, "^[\p{L}_\\][\p{L}\p{N}_.\\]*$")
                Dim cellReference = System.Text.RegularExpressions.Regex.IsMatch(value, "^([A-Za-z]{1,3}[0-9]+|[Rr][0-9]*[Cc][0-9]*|[RrCc])$")
                ' A name already used by another table is not refused here, whereas Excel requires
                ' table names to be unique in the workbook.
                If String.IsNullOrEmpty(value) OrElse value.Length > 255 OrElse Not rx OrElse cellReference Then
                    Throw New COMException("Exception from HRESULT: 0x800A03EC")
                End If
                _name = value
            End Set
        End Property

    End Class

End Namespace
