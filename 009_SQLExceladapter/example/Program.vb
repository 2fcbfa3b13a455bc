' Example caller of the SQLExceladapter library: exports a query to the named sheet of an .xlsx and an .xls,
' imports each sheet back into a table, and shows what came back.
Imports SQL_Excel_adapter

Module Program
    Function Main(args As String()) As Integer
        ' Four arguments are needed. Too few prints the usage and returns 2, kept apart from 1,
        ' which signals a failed call.
        If args.Length < 4 Then
            Console.WriteLine("usage: SQLExcelExample <database> <query> <sheet> <folder>   (RPOS7's localdata.ini: HKCU\Software\Evvevo\RPOS7PATH)")
            Return 2
        End If
        Dim adapter As New clsSQLExcelAdapter()
        adapter.pBaseProductName = "RPOS7"
        adapter.pdataBaseName = args(0)
        Dim ok As Boolean = True
        ' Each format is exported, imported into its own table (tmp_import_xlsx or
        ' tmp_import_xls), then read back ordered by tmp_rowid.
        For Each ext In {"xlsx", "xls"}
            Dim file = IO.Path.Combine(args(3), "export." & ext)
            ' Show runs before And, so every result prints; And keeps ok False once any call has
            ' failed.
            ok = Show("ExportSQLtoExcel(query, " & file & ", " & args(2) & ")", adapter.ExportSQLtoExcel(args(1), file, args(2))) And ok
            ok = Show("ExportExceltoSQL(tmp_import_" & ext & ", " & file & ", " & args(2) & ")", adapter.ExportExceltoSQL("tmp_import_" & ext, file, args(2))) And ok
            For Each row As DataRow In New post_data_layer.classConnection(args(0)).GetDataTable("SELECT * FROM tmp_import_" & ext & " ORDER BY tmp_rowid").Rows
                Console.WriteLine("    " & String.Join(" | ", row.ItemArray))
            Next
        Next
        ' The results of this call and the next, with an empty query and a missing sheet, are only
        ' printed and do not change ok.
        Show("ExportSQLtoExcel("""", ...)", adapter.ExportSQLtoExcel("", IO.Path.Combine(args(3), "empty.xlsx"), args(2)))
        Show("ExportExceltoSQL(tmp_import_x, export.xlsx, NoSuchSheet)", adapter.ExportExceltoSQL("tmp_import_x", IO.Path.Combine(args(3), "export.xlsx"), "NoSuchSheet"))
        Console.WriteLine("messages: " & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "logs", "SQLExceladapter_log.txt"))
        Return IIf(ok, 0, 1)
    End Function

    Private Function Show(what As String, result As Boolean) As Boolean
        Console.WriteLine(what & " -> " & result)
        Return result
    End Function
End Module
