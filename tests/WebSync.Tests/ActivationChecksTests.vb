Imports Xunit

' 005's calls behind 002's Activation checks, on the connector's installation (Env): the shipped script's tables and procedures.
Partial Public Class WebSyncTests
    <Fact>
    Public Sub ActivationChecksReadTheDatabaseListTheFlagTheKeysAndTheCheckDbMessages()
        Init()
        Dim dbl As New Datalayer.dblistDataLayer("RPOS7")
        Assert.Equal(2, dbl.getdblist().Count)
        Assert.Equal("RPOS7", dbl.basedbName)
        Dim dc As New Datalayer.dashBoardDataLayer("RPOS7")
        Assert.Equal("N", dc.isActivate())
        dc.ExecuteStartDashBoard()
        Assert.Equal("Y", dc.isActivate())
        Assert.Equal("Success", dc.executeStoredProcedure("Check_for_Duplicate_primarykey", "RPOS7"))
        Exec("INSERT INTO DB_BACKUP_INFO (PROP_NAME) VALUES ('K'), ('K')")
        Try
            Assert.Equal("Failure", dc.executeStoredProcedure("Check_for_Duplicate_primarykey", "RPOS7"))
            Dim row = dc.getDBValidationErrors(New List(Of String), "RPOS7").Rows.Cast(Of DataRow).Single()
            Assert.Equal("DB_BACKUP_INFO PROP_NAME Duplicate key K", row("TABLENAME") & " " & row("COLUMNNAME") & " " & row("REMARKS"))
        Finally
            Exec("DELETE FROM DB_BACKUP_INFO WHERE PROP_NAME = 'K'")
        End Try
        ' A sound database's CHECKDB line is clean; a line of the history with 10 consistency errors is not.
        Assert.Empty(dc.DBConsitencyCheck("RPOS7"))
        Dim bad = "CHECKDB found 0 allocation errors and 10 consistency errors in database 'RPOS7'."
        Exec("INSERT INTO DBCC_HISTORY_4_SP (MessageText) VALUES ('" & bad.Replace("'", "''") & "')")
        Assert.Equal({bad}, dc.DBConsitencyCheck("RPOS7"))
    End Sub
End Class
