Imports SQL_Excel_adapter.classConnection
Imports Infragistics.Excel

''' <summary>
''' The export form of clsSQLExcelAdapter.ExportSQLtoExcel. Once shown it runs OrgQryStr against dbname through
''' conobj, writes the rows under a header row to sheet ExcelSheetName of ExcelfileName (.xls or .xlsx by the name),
''' or as delimited text (pCSVdelimiter, "," by default) when pExporttype is CSV or TXT; sets errorflg on failure; and closes.
''' </summary>
Friend Class frmMain
    Inherits Form

    Public Sub New()
        Text = "SQL to Excel"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        ShowInTaskbar = False
        ClientSize = New Drawing.Size(360, 60)
        Controls.Add(New Label With {.Text = "Exporting to " & ExcelfileName, .Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter, .AutoEllipsis = True})
    End Sub

    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Refresh()
        errorflg = False
        Try
            Dim dt As New DataTable, err As String = ""
            Using rd = conobj.GetDatareader(OrgQryStr, Nothing, 30000, err)
                If rd Is Nothing Then Throw New Exception(err)
                dt.Load(rd)
            End Using
            Select Case UCase(Trim(ExportType))
                Case "CSV", "TXT" : WriteText(dt)
                Case Else : WriteExcel(dt)
            End Select
        Catch ex As Exception
            errorflg = True
            WriteErrorLog(ex.Message, True, "frmMain", "Export", False)
        Finally
            conobj.closeConnection()
        End Try
        Close()
    End Sub

    Private Sub WriteExcel(dt As DataTable)
        Dim wb As New Workbook(If(LCase(IO.Path.GetExtension(ExcelfileName)) = ".xls", WorkbookFormat.Excel97To2003, WorkbookFormat.Excel2007))
        Dim ws As Worksheet = wb.Worksheets.Add(ExcelSheetName)
        For c As Integer = 0 To dt.Columns.Count - 1
            ws.Rows(0).Cells(c).Value = dt.Columns(c).ColumnName
            For r As Integer = 0 To dt.Rows.Count - 1
                ws.Rows(r + 1).Cells(c).Value = dt.Rows(r)(c)
            Next
        Next
        wb.Save(ExcelfileName)
    End Sub

    Private Sub WriteText(dt As DataTable)
        Dim sep As String = If(delimiter = "", ",", delimiter)
        Using sw As New IO.StreamWriter(ExcelfileName, False, System.Text.Encoding.UTF8)
            sw.WriteLine(String.Join(sep, dt.Columns.Cast(Of DataColumn).Select(Function(c) Field(c.ColumnName, sep))))
            For Each r As DataRow In dt.Rows
                sw.WriteLine(String.Join(sep, r.ItemArray.Select(Function(v) Field(Convert.ToString(v), sep))))
            Next
        End Using
    End Sub

    ''' <summary>A value holding the delimiter, a quote or a line break goes in quotes, its quotes doubled.</summary>
    Private Shared Function Field(s As String, sep As String) As String
        If s.Contains(sep) OrElse s.Contains("""") OrElse s.Contains(vbLf) OrElse s.Contains(vbCr) Then Return """" & s.Replace("""", """""") & """"
        Return s
    End Function
End Class
