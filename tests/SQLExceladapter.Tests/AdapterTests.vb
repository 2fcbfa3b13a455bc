Imports System.Data.SqlClient
Imports System.IO
Imports Infragistics.Excel
Imports SQL_Excel_adapter
Imports TestSupport
Imports Xunit

''' <summary>An RPOS7 install for the adapter: the SQL stand-in with the example's XLDB, localdata.ini pointed at it, HKCU\Software\Evvevo\RPOS7PATH.</summary>
Public NotInheritable Class AdapterInstall
    Implements IDisposable
    ''' <summary>
    ''' One SqlStandIn serves the whole class and is seeded once by the constructor.
    ''' </summary>
    Public ReadOnly Sql As New SqlStandIn(False)
    ''' <summary>
    ''' A fresh folder under the temp path for every fixture, named by a GUID without hyphens, so
    ''' runs never share files.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "xladapter-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Sql.RunScript(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "seed.sql"))
        Directory.CreateDirectory(Dir)
        ' Every value written to localdata.ini goes through fnencrypt first.
        Dim enc = Function(s As String) CStr(post_data_layer.ModEncrypt.fnencrypt(s, ""))
        ' UTF8Encoding(False) writes no byte-order mark, so the file starts exactly with [LOCAL].
        ' The final empty item ends the last line with vbCrLf, and the data source takes the
        ' host,port form.
        File.WriteAllText(Path.Combine(Dir, "localdata.ini"), String.Join(vbCrLf, {"[LOCAL]", "username=" & enc("sa"), "pwassword=" & enc("standin"),
            "datasourcename=" & enc("127.0.0.1," & Sql.Port), ""}), New Text.UTF8Encoding(False))
        ' Points the product's registry entry at the folder holding localdata.ini.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Evvevo").SetValue("RPOS7PATH", Dir)
    End Sub

    ''' <summary>
    ''' xUnit calls Dispose once, after the last test of the class. The log is deleted so the next
    ''' run's LastLog sees only that run's entries.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Sql.Dispose()
        Directory.Delete(Dir, True)
        File.Delete(AdapterTests.LogFile)
    End Sub
End Class

''' <summary>Both jobs as an outside caller runs them: pBaseProductName, pdataBaseName, then the export or the import.</summary>
Public Class AdapterTests
    Implements IClassFixture(Of AdapterInstall)
    Private ReadOnly env As AdapterInstall
    Private ReadOnly adapter As New clsSQLExcelAdapter()

    ''' <summary>
    ''' xUnit passes the single shared fixture but builds a new instance, and so a new adapter, for
    ''' every test.
    ''' </summary>
    Public Sub New(install As AdapterInstall)
        env = install
        adapter.pBaseProductName = "RPOS7"
        adapter.pdataBaseName = "XLDB"
    End Sub

    <Fact>
    Public Sub QueryRowsLandInTheNamedSheet()
        Dim f = Path.Combine(env.Dir, "items.xlsx")
        Assert.True(adapter.ExportSQLtoExcel("SELECT name, price, sold FROM items ORDER BY id", f, "Items"))
        Dim ws = Workbook.Load(f).Worksheets("Items")
        ' Row 0 holds the column names, followed by one row per record in id order.
        Assert.Equal({"name", "Tea", "Café au lait", "Scone, plain"}, Enumerable.Range(0, 4).Select(Function(r) CStr(ws.Rows(r).Cells(0).Value)))
        Assert.Equal(3.75, ws.Rows(2).Cells(1).Value)
        ' Dates are stored as OLE Automation numbers, which FromOADate turns back into the date.
        Assert.Equal(New Date(2024, 3, 15, 9, 30, 0), Date.FromOADate(ws.Rows(2).Cells(2).Value))
        ' A NULL becomes an empty cell.
        Assert.Null(ws.Rows(3).Cells(2).Value)
        ' An empty query makes the export return False and write a log entry instead of throwing.
        Assert.False(adapter.ExportSQLtoExcel("", Path.Combine(env.Dir, "none.xlsx"), "Items"))
        Assert.Contains("SQL Password is not defined", LastLog())
    End Sub

    <Fact>
    Public Sub XlsSheetBecomesAnNvarcharTableWithDatesFromItsFormat()
        Dim f = Book("stock.xls", "Stock", {"Item", "Qty", "Sold"}, {"Tea", 2.5, New Date(2024, 3, 14)}, {"Scone", Nothing, New Date(2024, 3, 15)})
        Assert.True(adapter.ExportExceltoSQL("tmp_stock", f, "Stock"))
        ' Every value comes back as text, and the empty cell gives an empty field. tmp_rowid
        ' numbers the data rows 1 and 2 in sheet order, after the header row.
        Assert.Equal({"Tea|2.5|" & CStr(New Date(2024, 3, 14)) & "|1", "Scone||" & CStr(New Date(2024, 3, 15)) & "|2"}, Rows("SELECT * FROM tmp_stock ORDER BY tmp_rowid"))
        ' max_length counts bytes, so 8000 means nvarchar(4000). tmp_rowid is a 4-byte int.
        Assert.Equal({"Item|nvarchar|8000", "Qty|nvarchar|8000", "Sold|nvarchar|8000", "tmp_rowid|int|4"},
                     Rows("SELECT c.name, t.name, c.max_length FROM sys.columns c JOIN sys.types t ON t.user_type_id = c.user_type_id WHERE c.object_id = OBJECT_ID(N'[dbo].[tmp_stock]') ORDER BY c.column_id"))
        Assert.False(adapter.ExportExceltoSQL("tmp_stock", f, "NoSuchSheet"))
        Assert.Contains("The NoSuchSheet sheet is not available in the excel file", LastLog())
    End Sub

    ''' <summary>A sheet whose only used column is A (lastCol = 0) once made "Create table t ( ,tmp_rowid int)". Names keep their quotes and accents.</summary>
    <Fact>
    Public Sub OneColumnSheetBecomesATable()
        Assert.True(adapter.ExportExceltoSQL("tmp_names", Book("names.xlsx", "Names", {"Name"}, {"Ann"}, {"O'Brien & Søn"}), "Names"))
        Assert.Equal({"Ann|1", "O'Brien & Søn|2"}, Rows("SELECT * FROM tmp_names ORDER BY tmp_rowid"))
    End Sub

    ''' <summary>
    ''' Rows fill the sheet from row 0, so the first array becomes the header.
    ''' </summary>
    Private Function Book(name As String, sheet As String, ParamArray rows As Object()()) As String
        Dim f = Path.Combine(env.Dir, name)
        ' The extension picks the format: .xls gives Excel 97-2003, and any other name gives Excel
        ' 2007.
        Dim wb As New Workbook(If(name.EndsWith(".xls"), WorkbookFormat.Excel97To2003, WorkbookFormat.Excel2007))
        Dim ws = wb.Worksheets.Add(sheet)
        For r = 0 To rows.Length - 1
            For c = 0 To rows(r).Length - 1
                ws.Rows(r).Cells(c).Value = rows(r)(c)
            Next
        Next
        wb.Save(f)
        Return f
    End Function

    ''' <summary>
    ''' Each record becomes its fields joined with "|". Convert.ToString turns DBNull into "", so a
    ''' NULL shows as an empty field.
    ''' </summary>
    Private Function Rows(query As String) As String()
        Using c As New SqlConnection(env.Sql.ConnectionString("XLDB"))
            c.Open()
            Dim l As New List(Of String), rd = New SqlCommand(query, c).ExecuteReader()
            While rd.Read()
                l.Add(String.Join("|", Enumerable.Range(0, rd.FieldCount).Select(Function(i) Convert.ToString(rd(i)))))
            End While
            Return l.ToArray()
        End Using
    End Function

    ''' <summary>009's WriteErrorLog writes Application.StartupPath\logs\SQLExceladapter_log.txt (the test host's folder here).</summary>
    Friend Shared ReadOnly LogFile As String = Path.Combine(Windows.Forms.Application.StartupPath, "logs", "SQLExceladapter_log.txt")

    Private Shared Function LastLog() As String
        Dim text = File.ReadAllText(LogFile)
        ' The newest entry starts at the last "Date : ". If there is none, LastIndexOf gives -1
        ' and Substring throws.
        Return text.Substring(text.LastIndexOf("Date : "))
    End Function
End Class
