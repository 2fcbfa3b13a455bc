Imports SQL_Excel_adapter.classConnection
Imports Infragistics.Excel
''' <summary>
''' Copies data between SQL Server and Excel worksheets. The properties fill module-level state
''' shared with other code: pdataBaseName builds the connection object conobj that the import
''' methods use, so it must be set before importing. ExportSQLtoExcel stores its arguments in shared
''' variables, runs a modal form, and reads the shared errorflg afterwards. ExportExceltoSQL loads a
''' workbook and hands one sheet to convertExceltoSQL, which rebuilds a table from it row by row.
''' Failures are written through WriteErrorLog, and the methods return False instead of throwing.
''' </summary>
Public Class clsSQLExcelAdapter
    Public Const ClassId As String = ""
    Public Const InterfaceId As String = ""
    Public Const EventsId As String = ""

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function ExportSQLtoExcel(ByVal qryStr As String, ByVal ExcelName As String, ByVal SheetName As String) As Boolean
        Try
            ' These shared variables are assigned before validation, so they keep the new values
            ' even when a check below rejects the call.
            OrgQryStr = qryStr
            ExcelfileName = ExcelName
            ExcelSheetName = SheetName
            If dbname = "" Then
                Throw New Exception("Source database Name is not defined. Use ""pdataBaseName"" property ")
            End If
            If qryStr = "" Then
                Throw New Exception("SQL Password is not defined. use pSqlPassword property")
            End If
            If ExcelfileName = "" Then
                Throw New Exception("Excel file Name is not defined. Argument is blank")
            End If
            If ExcelSheetName = "" Then
                Throw New Exception("Excel SheetName is empty. use function Argumant is blank")
            End If
            ' The dialog blocks until it closes. Success is then judged only by the shared
            ' errorflg.
            Dim frn As New frmMain
            frn.ShowDialog()
            frn.Dispose()
            frn = Nothing
            If errorflg = True Then Return False
            Return True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "clsSQLExcelAdapter", "ExportSQLtoExcel", False)
            Return False
        End Try
    End Function

    Public Function ExportExceltoSQL(ByVal TempTableName As String, ByVal ExcelName As String, ByVal SheetName As String) As Boolean
        Try
            If dbname = "" Then
                Throw New Exception("Source database Name is not defined. Use ""pdataBaseName"" property ")
            End If
            If TempTableName = "" Then
                Throw New Exception("SQL Password is not defined. use pSqlPassword property")
            End If
            If ExcelName = "" Then
                Throw New Exception("Excel file Name is not defined. Argument is blank")
            End If
            If SheetName = "" Then
                Throw New Exception("Excel SheetName is empty. use function Argumant is blank")
            End If
            ' The sheet name is kept in shared state before loading, so it holds this call's value
            ' even if the load fails.
            tempSheetName = SheetName

            Dim Wrkbk As New Workbook
            Wrkbk.SetCurrentFormat(WorkbookFormat.Excel2007)
            Wrkbk = Workbook.Load(ExcelName)

            If Not convertExceltoSQL(Wrkbk.Worksheets(SheetName), TempTableName) Then
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Library exception texts are matched to log clearer messages, such as for badly
            ' formatted sheets or a sheet name missing from the workbook.
            If ex.ToString.Contains("Attempted to read past the end of the stream") Then
                WriteErrorLog("System suspects that the excel template is not formatted properly. Please delete / remove empty rows and columns in the sheets and try again.", True, "clsSQLExcelAdapter", "ExportExceltoSQL", False)
            ElseIf ex.ToString.Contains("Key not found") Then
                WriteErrorLog("The " & SheetName & " sheet is not available in the excel file. Kindly make sure that all sheets are available in the excel file and then proceed.", True, "clsSQLExcelAdapter", "ExportExceltoSQL", False)
            Else
                WriteErrorLog(ex.Message, True, "clsSQLExcelAdapter", "ExportExceltoSQL", False)
            End If
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops and recreates tablename with one nvarchar(4000) column per sheet column, named from
    ''' row 0, plus tmp_rowid. It then inserts each later row as one statement. On any failure, c
    ''' and d still hold the cell being processed, so the log can name it.
    ''' </summary>
    Public Function convertExceltoSQL(ByVal Wrksht As Worksheet, ByVal tablename As String) As Boolean
        Dim c As Integer
        Dim d As Integer
        Try
            Dim fistRow As Integer
            Dim lastRow As Integer
            Dim firstCol As Integer
            Dim lastCol As Integer
            ' Finds the largest row and column index holding a value. The counters start at 0, so
            ' the minimums stay 0 and lastCol is never below 0.
            For Each firstcell As WorksheetRow In Wrksht.Rows
                For Each icell As WorksheetCell In firstcell.Cells
                    If IsDBNull(icell.Value) = False And icell.Value IsNot Nothing Then

                        fistRow = System.Math.Min(fistRow, icell.RowIndex)
                        lastRow = System.Math.Max(lastRow, icell.RowIndex)
                        firstCol = System.Math.Min(firstCol, icell.ColumnIndex)
                        lastCol = System.Math.Max(lastCol, icell.ColumnIndex)
                    End If
                Next
            Next


            ' Removes any existing user table of this name so that reruns start from an empty
            ' table.
            conobj.ExecuteQry(" IF  EXISTS (SELECT * FROM sys.objects WHERE object_id = OBJECT_ID(N'[dbo].[" & tablename & "]') AND type in (N'U')) DROP TABLE [dbo].[" & tablename & "]", True, Nothing, 30000)
            If errflg = True Then
                Throw New Exception(errdesc)
            End If
            Dim createqry As String
            Dim colName As String

            createqry = "Create table " & tablename & " ( "

            If lastCol >= 0 Then
                For d = 0 To lastCol

                    If Wrksht.Rows(0).Cells(d).Value Is Nothing Then
                        colName = "Empty_col_" & d
                    Else
                        colName = CStr(Wrksht.Rows(0).Cells(d).Value)
                    End If
                    ' Closing brackets in header text are doubled so the name stays inside the
                    ' bracket quoting.
                    createqry = createqry & " [" & Replace(colName, "]", "]]") & "]  nvarchar(4000)" & ","
                Next
            End If
            ' Strips the trailing comma left by the column loop.
            createqry = Mid(createqry, 1, Len(createqry) - 1)


            conobj.ExecuteQry(createqry & ",tmp_rowid int)", True, Nothing, 30000)
            If errflg = True Then
                Throw New Exception(errdesc)
            End If
            ' Starts at 1 because row 0 supplied the column names.
            For c = 1 To lastRow
                Dim insertqry As String
                insertqry = " insert into " & tablename & " values (  "
                For d = 0 To lastCol

                    If Wrksht.Rows(c).Cells(d).Value Is Nothing Then
                        insertqry = insertqry & "NULL" & ","
                    Else
                        ' A cell whose format string contains YY in any case is treated as a date.
                        If InStr(UCase(Wrksht.Rows(c).Cells(d).CellFormat.FormatString), "YY") Then
                            Dim dat As Object
                            ' Text that already contains a slash or dash is stored as shown.
                            ' Otherwise the value is read as an OLE Automation date number and
                            ' converted to DateTime.
                            If InStr(CStr(Wrksht.Rows(c).Cells(d).Value), "/") <> 0 Or InStr(CStr(Wrksht.Rows(c).Cells(d).Value), "-") <> 0 Then
                                dat = Wrksht.Rows(c).Cells(d).Value
                            Else
                                dat = DateTime.FromOADate(CDbl(Wrksht.Rows(c).Cells(d).Value))
                            End If
                            insertqry = insertqry & "'" & Replace(CStr(dat), "'", "''") & "',"
                        Else
                            ' Single quotes are doubled so the literal is not ended early. Text
                            ' without quotes is inserted unchanged.
                            If InStr((Wrksht.Rows(c).Cells(d).Value).ToString, "&") <> 0 Or InStr((Wrksht.Rows(c).Cells(d).Value).ToString, "'") <> 0 Then
                                insertqry = insertqry & "N'" & Replace((Wrksht.Rows(c).Cells(d).Value).ToString, "'", "''") & "'" & ","
                            Else
                                insertqry = insertqry & "N'" & (Wrksht.Rows(c).Cells(d).Value).ToString & "'" & ","
                            End If
                        End If
                    End If
                Next
                ' tmp_rowid keeps the zero-based sheet row index, so index 3, shown as row 4 in
                ' Excel, stores 3.
                insertqry = insertqry & c
                conobj.ExecuteQry(insertqry & " )", True, Nothing, 30000)

                If errflg = True Then
                    Throw New Exception(errdesc)
                End If
            Next
            Return True
        Catch ex As Exception
            ' Adds 1 to the indices so the log shows the row and column numbers as Excel displays
            ' them.
            WriteErrorLog(ex.Message & " SheetName:" & Wrksht.Name & " ,RowNo:" & (Wrksht.Rows(c).Cells(d).RowIndex + 1) & ", ColumnNo:" & (Wrksht.Rows(c).Cells(d).ColumnIndex + 1) & ", value:" & Convert.ToString(Wrksht.Rows(c).Cells(d).Value), True, "classConnection", "convertExcelToSQL", False)
            Return False
        End Try
    End Function
    Public Property pdataBaseName() As String
        Get
            'Return values
            pdataBaseName = dbname
        End Get
        Set(ByVal value As String)
            dbname = value
            ' Each assignment replaces the shared connection object with one for the new database.
            conobj = New classConnection(dbname)
        End Set
    End Property

    Public Property pAPPCompanyName() As String
        Get
            'Return values
            pAPPCompanyName = compileShortName
        End Get
        Set(ByVal value As String)
            compileShortName = value
        End Set
    End Property

    Public Property pBaseProductName() As String
        Get
            'Return values
            pBaseProductName = baseProdName
        End Get
        Set(ByVal value As String)
            ' Reinitialisation runs only when the name actually changes, so assigning the same
            ' value twice does no extra work.
            If value <> baseProdName Then
                baseProdName = value
                modApplicationPropertyInit_dotNet.InitApplicationPrep(baseProdName)
                common_connection.initializeConnectionObject(baseProdName)
            End If
        End Set
    End Property

    Public Property pCSVdelimiter() As String
        Get
            'Return values
            pCSVdelimiter = delimiter
        End Get
        Set(ByVal value As String)
            delimiter = value
        End Set
    End Property

    Public Property pExporttype() As String
        Get
            'Return values
            pExporttype = ExportType
        End Get
        Set(ByVal value As String)
            ExportType = value
        End Set
    End Property

End Class
