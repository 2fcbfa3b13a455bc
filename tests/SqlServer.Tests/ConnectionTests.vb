Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports post_data_layer
Imports TestSupport
Imports Xunit

' 013's classConnection (through common_connection.getConnection), against the SQL Server stand-in under Mono's SqlClient.
Public Class ConnectionTests
    Implements IDisposable

    Private ReadOnly sql As New SqlStandIn()

    Public Sub New()
        ' What initializeConnectionObject leaves after reading localdata.ini: a SQL login on the named instance that installs use,
        ' and the INI's path, which classConnection reads "sqltype" from on every command (absent here, so SqlClient is used).
        For Each setting In {({"sql_username", "sa"}), ({"sql_password", "pw"}), ({"sql_datasource_name", ".\SOLBENIA"}), ({"sql_type", "sql"}),
                             ({"iniPath", Path.Combine(sql.DataFolder, "localdata.ini")})}
            GetType(common_connection).GetField(setting(0), BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, setting(1))
        Next
        sql.Execute("CREATE DATABASE POSDB")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        sql.Dispose()
    End Sub

    <Fact>
    Public Sub GetValueFromTblRethrowsOnlyInsideATransaction()
        Dim con As New classConnection("POSDB")
        Assert.Null(con.GetValueFromTbl("SELECT COUNT(*) FROM NO_SUCH_TABLE"))
        Dim tr = con.BeginTransaction()
        Dim ex = Assert.Throws(Of SqlException)(Sub() con.GetValueFromTbl("SELECT COUNT(*) FROM NO_SUCH_TABLE", False, tr))
        Assert.Equal(208, ex.Number)
        con.RollbackTransaction(tr)
    End Sub

    <Fact>
    Public Sub ExecuteStoredProcedureReadsTheOutputByPosition()
        sql.RunScript(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "shop.sql"), "POSDB")
        Dim con As New classConnection("POSDB")
        con.ExecuteQry("INSERT INTO MED_SHOP_MAST (MSM_CUSTOMERID, MSM_DEFAULT) VALUES ('A', 1), ('B', 0), ('C', 1)")
        Dim output As New Dictionary(Of String, String) From {{"@status", ""}}
        con.ExecuteStoredProcedure("proc_shop_count", New Dictionary(Of String, String) From {{"@default", "1"}}, output)
        Assert.Equal("shops=2", output("@status"))
        Assert.Equal(2812, Assert.Throws(Of SqlException)(Sub() con.ExecuteStoredProcedure("proc_missing", New Dictionary(Of String, String))).Number)
    End Sub

End Class
