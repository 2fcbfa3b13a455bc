Imports SQL_Excel_adapter.classConnection
Imports Infragistics.Excel

''' <summary>
''' The export form of clsSQLExcelAdapter.ExportSQLtoExcel. Once shown it runs OrgQryStr against dbname through
''' conobj, writes the rows under a header row to sheet ExcelSheetName of ExcelfileName (.xls or .xlsx by the name),
''' or as delimited text (pCSVdelimiter, "," by default) when pExporttype is CSV or TXT; sets errorflg on failure; and closes.
''' </summary>
Friend Class frmMain

    Public Sub New()
        InitializeComponent()
        lblExporting.Text = "Exporting to " & ExcelfileName
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        Refresh()
        errorflg = False
        Try
            Dim dt As New DataTable
            Dim err As String = ""
            Using rd As IDataReader = conobj.GetDatareader(OrgQryStr, Nothing, 30000, err)
                If rd Is Nothing Then
                    Throw New Exception(err)
                End If
                dt.Load(rd)
            End Using
            Select Case UCase(Trim(ExportType))
                Case "CSV", "TXT"
                    WriteText(dt)
                Case Else
                    WriteExcel(dt)
            End Select
        Catch ex As Exception
            errorflg = True
            WriteErrorLog(ex.Message, True, "frmMain", "Export", False)
        Finally
            conobj.closeConnection()
        End Try
        Close()
    End Sub

    Private Sub WriteExcel(ByVal dt As DataTable)
        Dim wb As Workbook
        If LCase(IO.Path.GetExtension(ExcelfileName)) = ".xls" Then
            wb = New Workbook(WorkbookFormat.Excel97To2003)
        Else
            wb = New Workbook(WorkbookFormat.Excel2007)
        End If
        Dim ws As Worksheet = wb.Worksheets.Add(ExcelSheetName)
        For c As Integer = 0 To dt.Columns.Count - 1
            ws.Rows(0).Cells(c).Value = dt.Columns(c).ColumnName
            For r As Integer = 0 To dt.Rows.Count - 1
                ws.Rows(r + 1).Cells(c).Value = dt.Rows(r)(c)
            Next
        Next
        wb.Save(ExcelfileName)
    End Sub

    Private Sub WriteText(ByVal dt As DataTable)
        Dim sep As String = IIf(delimiter = "", ",", delimiter)
        Using sw As New IO.StreamWriter(ExcelfileName, False, System.Text.Encoding.UTF8)
            Dim line As String = ""
            For Each col As DataColumn In dt.Columns
                line = line & IIf(col.Ordinal = 0, "", sep) & Field(col.ColumnName, sep)
            Next
            sw.WriteLine(line)
            For Each r As DataRow In dt.Rows
                line = ""
                For Each col As DataColumn In dt.Columns
                    line = line & IIf(col.Ordinal = 0, "", sep) & Field(Convert.ToString(r(col)), sep)
                Next
                sw.WriteLine(line)
            Next
        End Using
    End Sub

    ''' <summary>A value holding the delimiter, a quote or a line break goes in quotes, its quotes doubled.</summary>
    Private Shared Function Field(ByVal s As String, ByVal sep As String) As String
        If s.Contains(sep) Or s.Contains("""") Or s.Contains(vbLf) Or s.Contains(vbCr) Then
            Return """" & s.Replace("""", """""") & """"
        End If
        Return s
    End Function
End Class
