Imports System.Collections.Specialized
Imports System.Data.SqlClient
Imports System.IO
Imports Xunit

' The connector's jobs against the SQL and web stand-ins: from the start (mono WebSync.exe), and behind the licence check.
Public Class WebSyncTests
    Implements IClassFixture(Of Installed)

    <Fact>
    Public Sub FromTheStartTheLicenceCheckStopsThePassAndAModeWithoutItsVersionsAnswers101()
        Init()
        Exec("DELETE FROM MED_ADDON_LIC_MAST; INSERT INTO MED_ADDON_LIC_MAST VALUES (706, 'synced-from-the-licence-server')")
        Assert.Equal(0, RunExe(""))
        Assert.Equal("Api key not synced from server", Scalar("SELECT TOP 1 WI_MESSAGE FROM WEBSYNC_INFO ORDER BY WI_ID DESC"))
        Assert.Equal(101, RunExe("RPOS7 INIT_LOCK 7.0.12"))
    End Sub

    <Fact>
    Public Sub SyncPassExportsTheRowsChangedSinceTheCloudTimestampAndUploadsThemInChunks()
        BehindLicenceCheck("sync-key")
        Exec("INSERT INTO RPOS7ACC..MED_SHOP_MAST (MSM_RAD_LIC_NO) VALUES ('RAD-1002'); INSERT INTO RPOS7ACC..MED_SHOP_MAST (MSM_RAD_LIC_NO) VALUES ('RAD-1003')")
        ' wsMain's first step after the licence check: a restore tells the cloud RPOS7ACC's timestamp, that of RAD-1002.
        Exec("INSERT INTO LASTRESTORETIMESTAMP SELECT 'RPOS7ACC', '1', CAST(MSM_TIMESTAMP AS bigint) FROM RPOS7ACC..MED_SHOP_MAST WHERE MSM_RAD_LIC_NO = 'RAD-1002'")
        afterRestoreLastSyncTSUpdate()
        Assert.Equal(0, Scalar("SELECT COUNT(*) FROM LASTRESTORETIMESTAMP"))
        ' The cloud has no timestamp for RPOS7, whose name is part of RPOS7ACC's: it takes 0.
        Assert.Equal(0, New clsUpload("RPOS7", customerId, apiKey, versionInfo, mode).getTimeSTamp().Key)
        ' Then its export, zip, chunks and upload, for RPOS7ACC: the base database's export asks the licence component for
        ' the product code (clsProcess.post_BackupInfo).
        timestampList.Remove("rpos7")
        BackupDirName = Path.Combine(Install, "BackupPath", "pass")
        ChunkDirName = Path.Combine(Install, "ChunkPath", "pass")
        Assert.True(New clsProcess(mode).doProcess())
        Call New clsZip().doZip(BackupDirName)
        Call New clsZip().createChunuktheFiles(BackupDirName & ".zip", ChunkDirName, 512)
        chunkUplpoad()

        Dim csv = File.ReadAllText(Path.Combine(BackupDirName, "rpos7acc", "MED_SHOP_MAST.csv"))
        Assert.Contains("RAD-1002", csv)
        Assert.Contains("RAD-1003", csv)
        Assert.DoesNotContain("RAD-1001", csv)
        Dim parts = Directory.GetFiles(ChunkDirName).Length
        Assert.True(parts > 1)
        Assert.Equal("C" & parts, Scalar("SELECT WOH_STATUS + CAST(WOH_TOTAL_PARTS AS varchar(5)) FROM WSYNC_OUTBOUND_HDR"))
        Assert.Equal(parts, Scalar("SELECT COUNT(*) FROM WSYNC_OUTBOUND_DTL WHERE WOD_STS = 'S' AND WOD_STS_CODE = '200'"))
        Dim assembled = Directory.GetFiles(Path.Combine(Web.StateDir, "websync"), "*-pass.zip", SearchOption.AllDirectories).Single()
        Assert.Equal(File.ReadAllBytes(BackupDirName & ".zip"), File.ReadAllBytes(assembled))
    End Sub

    <Fact>
    Public Sub ConnectorModesReachTheCloudAndRecordTheirResults()
        BehindLicenceCheck("modes-key")
        Dim statusFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LastConnectorStatus.ini")
        File.Delete(statusFile)
        ' After a restore the cloud holds RPOS7's timestamp, so INIT_UNSYNC has rows changed since then to record.
        Exec("INSERT INTO LASTRESTORETIMESTAMP VALUES ('RPOS7', '1', '1')")
        afterRestoreLastSyncTSUpdate()
        Assert.True(New clsUpload("RPOS7", customerId, apiKey, versionInfo, mode).LastSyncDt())
        Assert.Equal(0, Connector("INIT_LOCK", "7.0.12", "7.0.13"))
        Assert.Equal("PENDING", Scalar("SELECT CLS_LOCK_STATUS FROM CONNECT_LOCK_STATUS"))
        Assert.Equal(0, Connector("CHK_LOCK_STS"))
        Assert.Equal(0, Connector("INIT_UNSYNC"))
        Assert.Equal(1, Scalar("SELECT COUNT(*) FROM CONNECT_UNSYNCED_RECORDS WHERE CUR_TABLENAME = 'MED_SHOP_MAST'"))
        Assert.Equal(0, Connector("INIT_PATCH", "7.0.12", "7.0.13"))
        ' The cloud keeps one upgrade lock: another is refused (409), and a failure is what the status file records.
        Assert.Equal(105, Connector("INIT_LOCK", "7.0.13", "7.0.14"))
        Assert.Contains("StatusCode=105", File.ReadAllText(statusFile))
        ' Releasing a lock the cloud does not hold (404) is no success.
        Assert.Equal(105, New clsUpload("RPOS7", customerId, apiKey, versionInfo, mode).releaseLock(999999).Key)
        Assert.Equal(0, Connector("DATA_RESET_INIT", "7.0.12", "FULL"))
        Assert.Equal("PENDING", Scalar("SELECT CPS_STATUS FROM CONNECT_PDC_STATUS WHERE CPS_VERSION = '7.0.12'"))
    End Sub

    <Fact>
    Public Sub AFailedExportSuspendsSyncAndIsPostedAsASupportIssue()
        BehindLicenceCheck("failing-key")
        ' A listed table without its timestamp column: the export query fails.
        Exec("INSERT INTO RPOS7ACC..CONNECT_TABLE_LIST (CTL_TABLENAME, CTL_TIMESTAMP_COL, CTL_AUTO_ID_COL, CTL_TABLEORDER) VALUES ('MED_REQUEST_PROCESS', 'MRP_TIMESTAMP', 'MRP_ID', 3)")
        timestampList = New NameValueCollection From {{"rpos7acc", "1"}}
        BackupDirName = Path.Combine(Install, "BackupPath", "failed")
        Try
            Assert.False(New clsProcess("sync").doProcess())
            Assert.Equal(1, Scalar("SELECT WLS_ISSUSPENDED FROM WEBSYNC_LAST_SYNC_STATUS"))
        Finally
            Exec("DELETE FROM RPOS7ACC..CONNECT_TABLE_LIST WHERE CTL_TABLEORDER = 3; UPDATE WEBSYNC_LAST_SYNC_STATUS SET WLS_ISSUSPENDED = 0")
        End Try
        Dim issues = Directory.GetFiles(Path.Combine(Web.StateDir, "support"), "*.xml", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f))
        Assert.Contains(issues, Function(t) t.Contains("MRP_TIMESTAMP") AndAlso t.Contains("C1001"))
    End Sub

    <Fact>
    Public Sub ChunksAreNoLongerThanTheChunkSizeAndJoinIntoTheZip()
        Dim dir = Path.Combine(Path.GetTempPath(), "websync_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim data = Enumerable.Range(0, 2500).Select(Function(i) CByte(i Mod 251)).ToArray()
        File.WriteAllBytes(Path.Combine(dir, "a.zip"), data)
        Assert.True(New clsZip().createChunuktheFiles(Path.Combine(dir, "a.zip"), Path.Combine(dir, "chunks"), 1000))
        Dim parts = Directory.GetFiles(Path.Combine(dir, "chunks")).OrderBy(Function(f) f).ToArray()
        Assert.Equal({834L, 834L, 832L}, parts.Select(Function(f) New FileInfo(f).Length))
        Assert.Equal(data, parts.SelectMany(Function(f) File.ReadAllBytes(f)))
        Directory.Delete(dir, True)
    End Sub

    <Fact>
    Public Sub ARowVersionEndingInAZeroByteIsExportedWhole()
        Init()
        Dim csv = Path.Combine(Install, "rowversion.csv")
        Dim columns As New DataTable
        columns.Columns.Add("COLUMNNAME") : columns.Columns.Add("DTYPE")
        columns.Rows.Add("MSM_TIMESTAMP", "timestamp")
        Using c As New SqlConnection(Env.Sql.ConnectionString("RPOS7"))
            c.Open()
            Dim cmd As New SqlCommand("SELECT @ts AS MSM_TIMESTAMP", c)
            cmd.Parameters.Add("@ts", SqlDbType.VarBinary, 8).Value = BitConverter.GetBytes(2048L).Reverse().ToArray()
            Assert.True(New clsCSVGenerator(cmd.ExecuteReader(), columns, csv).doProcess())
        End Using
        Assert.Contains("""\x0000000000000800""", File.ReadAllText(csv))
    End Sub

    ' mono WebSync.exe as the README starts it; it takes the tests' HOME (its registry) and http_proxy (Env.Init).
    Private Function RunExe(args As String) As Integer
        Using p = Process.Start(New ProcessStartInfo("mono", "WebSync.exe " & args) With {.UseShellExecute = False, .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory})
            Assert.True(p.WaitForExit(120000))
            Return p.ExitCode
        End Using
    End Function
End Class
