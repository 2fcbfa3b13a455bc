Imports System.Reflection
Imports Allied_datamigration
Imports Xunit

Public Class FunctionsTests
    Private Shared Function Field(name As String) As Object
        Return GetType(Functions).GetField(name, BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
    End Function

    <Fact>
    Public Sub ProcessLineSplitsAFixedWidthLineIntoTheSevenColumns()
        ' The widths as getlengthofcolumns reads them from allied_product.ini [PRODUCT].
        Dim widths = CType(Field("length_of_column"), List(Of String))
        Dim dt = CType(Field("dt_allied"), DataTable)
        widths.Clear() : widths.AddRange({"10", "6", "8", "4", "5", "3", "2"})
        dt.Reset()
        For Each c In {"NAME", "EANCODE", "SUPPLIERNAME", "GENERICCATEGORY", "GENERICNAME", "UOM", "IU"}
            dt.Columns.Add(c, GetType(String))
        Next

        Functions.processline("PARACETAMO123456ACME    CAT1GENERTAB10")

        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal({"PARACETAMO", "123456", "ACME    ", "CAT1", "GENER", "TAB", "10"}, dt.Rows(0).ItemArray.Select(Function(v) CStr(v)).ToArray())
    End Sub
End Class
