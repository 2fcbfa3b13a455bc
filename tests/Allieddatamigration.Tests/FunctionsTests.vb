Imports System.Reflection
Imports Allied_datamigration
Imports Xunit

Public Class FunctionsTests
    ''' <summary>
    ''' Reads a private shared field of Functions by reflection; a name with no such static
    ''' non-public field makes GetField return Nothing and the GetValue call throw.
    ''' </summary>
    Private Shared Function Field(name As String) As Object
        Return GetType(Functions).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    <Fact>
    Public Sub ProcessLineSplitsAFixedWidthLineIntoTheSevenColumns()
        ' The widths as getlengthofcolumns reads them from allied_product.ini [PRODUCT].
        Dim widths = CType(Field("length_of_column"), List(Of String))
        ' These fields are shared, so whatever an earlier call left in them stays until the test
        ' resets them here.
        Dim dt = CType(Field("dt_allied"), DataTable)
        ' The widths 10, 6, 8, 4, 5, 3 and 2 add up to 38, the length of the line below, so it
        ' splits into "PARACETAMO", "123456", "ACME    ", "CAT1", "GENER", "TAB" and "10".
        widths.Clear() : widths.AddRange({"10", "6", "8", "4", "5", "3", "2"})
        ' Reset drops both the rows and the columns left from before, so the table holds only the
        ' seven string columns added next and the row count starts at zero.
        dt.Reset()
        For Each c In {"NAME", "EANCODE", "SUPPLIERNAME", "GENERICCATEGORY", "GENERICNAME", "UOM", "IU"}
            dt.Columns.Add(c, GetType(String))
        Next

        Functions.processline("PARACETAMO123456ACME    CAT1GENERTAB10")

        Assert.Equal(1, dt.Rows.Count)
        ' The third value keeps its four trailing spaces, so the expected result is the raw slice
        ' of the line, not a trimmed one.
        Assert.Equal({"PARACETAMO", "123456", "ACME    ", "CAT1", "GENER", "TAB", "10"}, dt.Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
    End Sub
End Class

Public Class ExportTests
    <Fact>
    Public Sub ExportWritesOneTemplateRowPerProductLine()
        Using sql As New TestSupport.SqlStandIn()
            sql.Execute("CREATE DATABASE RAY_MIGRATION")
            Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "export006-" & Guid.NewGuid().ToString("N"))
            Dim product As String = IO.Path.Combine(dir, "rpos7"), export As String = IO.Path.Combine(dir, "out"), home As String = IO.Path.Combine(dir, "home")
            IO.Directory.CreateDirectory(IO.Path.Combine(product, "MIT", "Source", "Original"))
            IO.Directory.CreateDirectory(export)
            ' The export writes a workbook of this same name into the export folder, and that
            ' workbook is read back below.
            IO.File.Copy(IO.Path.Combine(TestSupport.Repo.Root(), "006_Allieddatamigration", "MIT", "Source", "Original", "Migration_Template_Retail_Pharmacy.xls"), IO.Path.Combine(product, "MIT", "Source", "Original", "Migration_Template_Retail_Pharmacy.xls"))
            ' HKCU\Software\EvveVo\RPOS7PATH, in the registry that Mono keeps under the child's HOME.
            Dim reg As String = IO.Path.Combine(home, ".mono", "registry", "CurrentUser", "software", "evvevo")
            IO.Directory.CreateDirectory(reg)
            IO.File.WriteAllText(IO.Path.Combine(reg, "values.xml"), "<values><value name=""RPOS7PATH"" type=""string"">" & product & "</value></values>")
            ' Widths of the shipped allied_product.ini: 50, 25, 30, 30, 60, 10, 4.
            Dim sdf As String = IO.Path.Combine(dir, "PRODUCT.SDF")
            ' Each line is 50 + 25 + 30 + 30 + 60 + 10 + 4 = 209 characters, one field per width,
            ' with "10  " and "20  " filling all four columns of the last field.
            IO.File.WriteAllLines(sdf, {
                "PARACETAMOL 500".PadRight(50) & "8901234567890".PadRight(25) & "ACME PHARMA".PadRight(30) & "ANALGESIC".PadRight(30) & "PARACETAMOL".PadRight(60) & "TAB".PadRight(10) & "10  ",
                "IBUPROFEN 200".PadRight(50) & "8901234567891".PadRight(25) & "ACME PHARMA".PadRight(30) & "NSAID".PadRight(30) & "IBUPROFEN".PadRight(60) & "CAP".PadRight(10) & "20  "})

            ' UseShellExecute must be False for EnvironmentVariables to take effect; each path is
            ' quoted so a folder name with spaces stays one argument.
            Dim psi As New ProcessStartInfo("mono", """" & GetType(Runner).Assembly.Location & """ """ & sdf & """ """ & export & """") With {.UseShellExecute = False}
            psi.EnvironmentVariables("HOME") = home
            Using p = Process.Start(psi)
                Assert.True(p.WaitForExit(120000))
                ' Runner exits with 1 when readline returns, so a 1 here marks an export that
                ' stopped early.
                Assert.Equal(0, p.ExitCode)
            End Using

            Using fs = IO.File.OpenRead(IO.Path.Combine(export, "Migration_Template_Retail_Pharmacy.xls"))
                Dim sheet = New NPOI.HSSF.UserModel.HSSFWorkbook(fs).GetSheet("Item")
                ' LastRowNum is zero-based, so 2 means row 0 plus one row for each of the two
                ' product lines.
                Assert.Equal(2, sheet.LastRowNum)
                Assert.Equal("PARACETAMOL 500", sheet.GetRow(1).GetCell(0).StringCellValue.Trim())
                ' Column 6 of row 2 holds the last field of the second product line, "20  ", which
                ' is trimmed before the comparison.
                Assert.Equal("20", sheet.GetRow(2).GetCell(6).StringCellValue.Trim())
            End Using
        End Using
    End Sub
End Class
