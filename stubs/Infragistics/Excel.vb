' Stand-in for Infragistics.Excel (workbooks, sheets, rows, cells), written from the callers in 008 and 009; reads and writes .xls and .xlsx through NPOI.
Imports NPOI.SS.UserModel

Namespace Infragistics.Excel
    Public Enum WorkbookFormat : Excel97To2003 : Excel2007 : End Enum

    Public Class Workbook
        Friend Book As IWorkbook
        Private ReadOnly _styles As New Dictionary(Of String, ICellStyle)
        Public ReadOnly Property Worksheets As WorksheetCollection
        Public Sub New()
            Me.New(WorkbookFormat.Excel97To2003)
        End Sub
        Public Sub New(format As WorkbookFormat)
            Me.New(If(format = WorkbookFormat.Excel2007, CType(New NPOI.XSSF.UserModel.XSSFWorkbook(), IWorkbook), New NPOI.HSSF.UserModel.HSSFWorkbook()))
        End Sub
        Private Sub New(book As IWorkbook)
            Me.Book = book : Worksheets = New WorksheetCollection(Me)
        End Sub
        Public ReadOnly Property CurrentFormat As WorkbookFormat
            Get
                Return If(TypeOf Book Is NPOI.XSSF.UserModel.XSSFWorkbook, WorkbookFormat.Excel2007, WorkbookFormat.Excel97To2003)
            End Get
        End Property
        ''' <summary>Switches the file format; only a workbook without sheets can change it.</summary>
        Public Sub SetCurrentFormat(format As WorkbookFormat)
            If format = CurrentFormat Then Return
            ' Infragistics converts a workbook that already has worksheets to the new format, but
            ' this stub throws, so callers must choose the format before the first Add.
            If Book.NumberOfSheets > 0 Then Throw New InvalidOperationException("The format of a workbook with worksheets cannot be changed.")
            Book = New Workbook(format).Book
        End Sub
        ''' <summary>Reads an .xls or .xlsx file.</summary>
        Public Shared Function Load(fileName As String) As Workbook
            Using fs As New IO.FileStream(fileName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                Return New Workbook(WorkbookFactory.Create(fs))
            End Using
        End Function
        Public Sub Save(fileName As String)
            Using fs As New IO.FileStream(fileName, IO.FileMode.Create, IO.FileAccess.Write)
                Book.Write(fs)
            End Using
        End Sub
        Friend Function StyleFor(format As String) As ICellStyle
            Dim st As ICellStyle = Nothing
            If Not _styles.TryGetValue(format, st) Then
                st = Book.CreateCellStyle()
                st.DataFormat = Book.CreateDataFormat().GetFormat(format)
                _styles(format) = st
            End If
            Return st
        End Function
    End Class

    Public Class WorksheetCollection
        Implements IEnumerable(Of Worksheet)
        Private ReadOnly _wb As Workbook
        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _wb.Book.NumberOfSheets
            End Get
        End Property
        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return New Worksheet(_wb, _wb.Book.GetSheetAt(index))
            End Get
        End Property
        ''' <summary>The sheet of that name; a missing name throws "Key not found".</summary>
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Dim s = _wb.Book.GetSheet(name)
                If s Is Nothing Then Throw New KeyNotFoundException("Key not found: " & name)
                Return New Worksheet(_wb, s)
            End Get
        End Property
        Public Function Add(name As String) As Worksheet
            Return New Worksheet(_wb, _wb.Book.CreateSheet(name))
        End Function
        Public Function GetEnumerator() As IEnumerator(Of Worksheet) Implements IEnumerable(Of Worksheet).GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook, Sheet As ISheet
        Public ReadOnly Property Rows As WorksheetRowCollection
        Friend Sub New(book As Workbook, sheet As ISheet)
            Me.Book = book : Me.Sheet = sheet : Rows = New WorksheetRowCollection(Me)
        End Sub
        Public ReadOnly Property Name As String
            Get
                Return Sheet.SheetName
            End Get
        End Property
    End Class

    ''' <summary>Enumerates the rows that hold something; Rows(i) gives any row, made when a value is written.</summary>
    Public Class WorksheetRowCollection
        Implements IEnumerable(Of WorksheetRow)
        Private ReadOnly _ws As Worksheet
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As WorksheetRow
            Get
                Return New WorksheetRow(_ws, index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of WorksheetRow) Implements IEnumerable(Of WorksheetRow).GetEnumerator
            Dim l As New List(Of WorksheetRow)
            Dim e = _ws.Sheet.GetRowEnumerator()
            While e.MoveNext()
                l.Add(New WorksheetRow(_ws, CType(e.Current, IRow).RowNum))
            End While
            Return l.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class WorksheetRow
        Friend ReadOnly Ws As Worksheet
        Public ReadOnly Property Index As Integer
        Public ReadOnly Property Cells As WorksheetCellCollection
        Friend Sub New(ws As Worksheet, index As Integer)
            Me.Ws = ws : Me.Index = index : Cells = New WorksheetCellCollection(Me)
        End Sub
        Friend Function Row(create As Boolean) As IRow
            Dim r = Ws.Sheet.GetRow(Index)
            If r Is Nothing AndAlso create Then r = Ws.Sheet.CreateRow(Index)
            Return r
        End Function
    End Class

    Public Class WorksheetCellCollection
        Implements IEnumerable(Of WorksheetCell)
        Private ReadOnly _row As WorksheetRow
        Friend Sub New(row As WorksheetRow)
            _row = row
        End Sub
        Default Public ReadOnly Property Item(index As Integer) As WorksheetCell
            Get
                Return New WorksheetCell(_row, index)
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator(Of WorksheetCell) Implements IEnumerable(Of WorksheetCell).GetEnumerator
            Dim r = _row.Row(False)
            If r Is Nothing Then Return Enumerable.Empty(Of WorksheetCell)().GetEnumerator()
            Return r.Cells.Select(Function(c) New WorksheetCell(_row, c.ColumnIndex)).ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class WorksheetCell
        Private ReadOnly _row As WorksheetRow
        Public ReadOnly Property ColumnIndex As Integer
        Friend Sub New(row As WorksheetRow, col As Integer)
            _row = row : ColumnIndex = col
        End Sub
        Friend ReadOnly Property Book As Workbook
            Get
                Return _row.Ws.Book
            End Get
        End Property
        Public ReadOnly Property RowIndex As Integer
            Get
                Return _row.Index
            End Get
        End Property
        Friend Function Cell(create As Boolean) As ICell
            Dim r = _row.Row(create)
            If r Is Nothing Then Return Nothing
            Dim c = r.GetCell(ColumnIndex)
            If c Is Nothing AndAlso create Then c = r.CreateCell(ColumnIndex)
            Return c
        End Function
        ''' <summary>Nothing for an empty cell; numbers (dates too) as Double, text as String, Boolean.</summary>
        Public Property Value As Object
            Get
                Dim c = Cell(False)
                If c Is Nothing Then Return Nothing
                Dim t = If(c.CellType = CellType.Formula, c.CachedFormulaResultType, c.CellType)
                Select Case t
                    Case CellType.Numeric : Return c.NumericCellValue
                    Case CellType.String : Return c.StringCellValue
                    Case CellType.Boolean : Return c.BooleanCellValue
                    ' An error cell gives the NPOI byte error code, unlike Infragistics, which
                    ' gives an ErrorValue object.
                    Case CellType.Error : Return c.ErrorCellValue
                End Select
                Return Nothing
            End Get
            Set(v As Object)
                If v Is Nothing OrElse IsDBNull(v) Then
                    Dim old = Cell(False)
                    If old IsNot Nothing Then old.Row.RemoveCell(old)
                    Return
                End If
                Dim c = Cell(True)
                Select Case Type.GetTypeCode(v.GetType())
                    Case TypeCode.Boolean : c.SetCellValue(CBool(v))
                    ' A date is stored as an Excel serial number, and the getter above returns it
                    ' as a Double, unlike Infragistics, which gives back the DateTime that was
                    ' set; a cell without a date format gets the shared "dd/mm/yyyy hh:mm:ss"
                    ' style.
                    Case TypeCode.DateTime
                        c.SetCellValue(CDate(v))
                        If Not DateUtil.IsCellDateFormatted(c) Then c.CellStyle = _row.Ws.Book.StyleFor("dd/mm/yyyy hh:mm:ss")
                    Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                        c.SetCellValue(Convert.ToDouble(v))
                    Case Else : c.SetCellValue(v.ToString())
                End Select
            End Set
        End Property
        Public ReadOnly Property CellFormat As WorksheetCellFormat
            Get
                Return New WorksheetCellFormat(Me)
            End Get
        End Property
    End Class

    Public Class WorksheetCellFormat
        Private ReadOnly _cell As WorksheetCell
        Friend Sub New(cell As WorksheetCell)
            _cell = cell
        End Sub
        ''' <summary>The number format of the cell ("General" when it has none).</summary>
        Public Property FormatString As String
            Get
                Dim c = _cell.Cell(False)
                Return If(c Is Nothing, "General", c.CellStyle.GetDataFormatString())
            End Get
            Set(v As String)
                ' Setting a format gives the cell a style that holds only the number format and is
                ' shared by all cells with that format, so any fonts, fills or borders the cell
                ' had are lost, unlike Infragistics, which changes only the format string.
                _cell.Cell(True).CellStyle = _cell.Book.StyleFor(v)
            End Set
        End Property
    End Class
End Namespace
