Imports System.IO
Imports System.Reflection
Imports Xunit

' One test per job of the backup program, each through its own forms and routines.
Public Class JobTests
    ''' <summary>
    ''' xUnit makes a new instance of the class for every test, so Env.Init runs before each test
    ''' rather than once for the whole class.
    ''' </summary>
    Public Sub New()
        Env.Init()
    End Sub

    ''' <summary>
    ''' Shared and read through My.Forms, so every test reaches the same default FrmMain instance,
    ''' which VB creates on the first read and then keeps.
    ''' </summary>
    Private Shared ReadOnly Property Main As FrmMain
        Get
            ' The running program's FrmMain; its window takes the backup threads' Invoke calls.
            Dim f = RalneRex.My.MyProject.Forms.FrmMain
            ' Reading Handle forces the window handle into being. Control.Invoke from another
            ' thread throws while a control has no handle, so the backup threads could not report
            ' to a form that was never shown.
            f.Handle.ToInt64()
            Return f
        End Get
    End Property

    ''' <summary>
    ''' Looks up a non-public instance method by name and calls it with the form as sender and
    ''' EventArgs.Empty, the pair the control's event would pass. A public or misspelled name makes
    ''' GetMethod return Nothing, so the call fails. An exception inside the handler arrives wrapped
    ''' in a TargetInvocationException.
    ''' </summary>
    Private Shared Sub Handler(ByVal form As Object, ByVal name As String)
        form.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {form, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Reads the CONFIG column of the RPOS7 row. The first-run test polls it and treats Nothing as
    ''' the row not yet written.
    ''' </summary>
    Private Shared Function Config() As String
        Return masterCon.GetValueFromTbl("select CONFIG from ADB_CONFIG where ProductName='RPOS7'", True)
    End Function

    <Fact>
    Public Sub StartWritesTheDefaultConfigOnFirstRun()
        ' Emptying ADB_CONFIG is what makes the started program see a first run and write its
        ' defaults.
        masterCon.ExecuteQry("delete from ADB_CONFIG", True)
        ' This build's files are copied over Binn with overwrite on, so the program started from
        ' there runs the code under test.
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(f, Path.Combine(Binn, Path.GetFileName(f)), True)
        Next
        ' UseShellExecute must be False for the EnvironmentVariables set on the next line to reach
        ' the child process.
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(Binn, "RalneRex.exe") & """ IMMEDIATE RPOS7") With {.UseShellExecute = False}
        ' MONO_IOMAP=all lets Mono resolve the program's Windows-style paths, ignoring case and
        ' treating backslashes as separators.
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        ' Other parts' tests point this shared key elsewhere; the program reads it as it starts, so it is written out now.
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Evvevo")
            k.SetValue("RPOS7PATH", Root)
            k.Flush()
        End Using
        Dim cfg As Object = Nothing
        Using p = Process.Start(psi)
            Try
                Assert.True(PumpUntil(Function()
                                          cfg = Config()
                                          Return cfg IsNot Nothing
                                      End Function))
                ' Once the config appears, the program must still be running, so an early exit
                ' fails here.
                Assert.False(p.HasExited)
            Finally
                ' In Finally, so the program is killed whether the asserts pass or not and never
                ' outlives the test.
                p.Kill()
            End Try
        End Using
        ' Checked after the kill, on the value captured inside the poll, so no later write by the
        ' program can change it.
        Assert.Contains("<FirstRun>True</FirstRun>", cfg)
        ' The third db element is empty, the same blank entry the restore and DBList tests add by
        ' hand.
        Assert.Contains("<databases><db>RPOS7</db><db>RPOS7ACC</db><db></db></databases>", cfg)
        ' IMMEDIATE skips the SQL service check.
        Assert.DoesNotContain("sql service status", File.ReadAllText(Path.Combine(Binn, "ADB_logs", "ADB.log")))
    End Sub

    <Fact>
    Public Sub FullThenDifferentialBackupWritesTheSetsAndTheLog()
        LoadConfig()
        ' Databases whose names have a space, one in each list; keep days 0, which keeps every old file.
        For Each db In {(List:="databases", Name:="Shop Archive"), (List:="OtherDB", Name:="Shop Audit")}
            ' Created only if missing, so a rerun against a server that kept the databases still
            ' passes. The brackets quote the space in the name for create database.
            masterCon.ExecuteQry("if not exists (select * from sys.databases where name = '" & db.Name & "') create database [" & db.Name & "]", True)
            ' AppendChild returns the node it added, so InnerText names the new db element. One
            ' name goes into the databases list and the other into OtherDB.
            config_xml.SelectSingleNode("/dbbackup/" & db.List).AppendChild(config_xml.CreateElement("db")).InnerText = db.Name
        Next
        config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/DeleteDays").InnerText = "0"
        ' A three-day-old empty .bak in the backup folder. With DeleteDays 0 the full backup must
        ' leave it in place, as checked below.
        Dim old = Path.Combine(Backups, "old.bak")
        File.WriteAllText(old, "")
        File.SetLastWriteTime(old, Now.AddDays(-3)) ' Mono takes a file's creation time from this
        ' The argument is the current time in hh_mm_tt form; for example, 2:05 in the afternoon
        ' gives "02_05_PM".
        Main.FullBackupScheduled(Now.ToString("hh_mm_tt"))
        Assert.True(PumpUntil(Function() Not IsBackupInProgress))
        Dim full = LastPrmFullBackupPath
        ' Both *.bak and *.BAK are listed because names match case-sensitively on Mono. Each
        ' file's prefix before the first underscore is its database, so "Shop Archive_..." gives
        ' "Shop Archive". Distinct removes the doubles, and the ordinal sort puts capitals first:
        ' "RPOS7" < "RPOS7ACC" < "Shop ..." < "master" < "msdb", since 'S' is 83 and 'm' is 109.
        Assert.Equal({"RPOS7", "RPOS7ACC", "Shop Archive", "Shop Audit", "master", "msdb"}, Directory.GetFiles(full, "*.bak", SearchOption.TopDirectoryOnly).Concat(Directory.GetFiles(full, "*.BAK")).Select(Function(f) Path.GetFileName(f).Split("_"c)(0)).Distinct().OrderBy(Function(n) n, StringComparer.Ordinal))
        Assert.True(File.Exists(old))
        Assert.True(CheckLastFullBackup())
        ' The stored config now holds this full backup's folder, which the following differential
        ' run relies on.
        Assert.Contains(full, Config())
        ' Without the folder of the last full backup, differential backups have no base.
        Directory.Move(full, full.TrimEnd("\"c) & "_moved")
        Assert.False(CheckLastFullBackup())
        ' TrimEnd drops the trailing backslash, so the moved folder is a sibling named
        ' "<folder>_moved" and not a path inside the folder itself. Moving it back restores the
        ' base before the differential run.
        Directory.Move(full.TrimEnd("\"c) & "_moved", full)

        Main.DiffrentialBackup()
        Assert.True(PumpUntil(Function() Not IsBackupInProgress))
        Assert.Equal(3, Directory.GetFiles(LastDiffBackuppathPrimary, "*Diff_Backup*").Length)
        Assert.True(CheckLogEntry(Now, "TYPE", "Diff Backup"))

        ' After a failed run the retry timer's passing check resumes the schedule, and the next backup may start.
        Handler(Main, "TmrErr_Tick")
        ' TmrErr_Tick resumes the schedule's timers. They are stopped at once so that no backup
        ' starts by itself during later tests.
        Main.TmrFB.Stop() : Main.TmrDB.Stop()
        Assert.False(IsBackupInProgress)

        ' With only schedule 1 on (11:59 PM, before it), the start sets the next full backup at it, not at the disabled schedule 2.
        With config_xml.SelectSingleNode("/dbbackup/FullBackup")
            .SelectSingleNode("Enabled").InnerText = "True" : .SelectSingleNode("S1Enabled").InnerText = "True"
            ' Schedule 2 gets a time earlier in the day than schedule 1, so choosing it by mistake
            ' would give a different date and time in the assert.
            .SelectSingleNode("fullbackupoptions/Schedule1").InnerText = "11:59 PM" : .SelectSingleNode("fullbackupoptions/Schedule2").InnerText = "12:00 AM"
        End With
        Main.SetConfigAndTimers()
        ' SetConfigAndTimers starts these three timers. Stopping them keeps a scheduled run from
        ' firing during the remaining tests.
        Main.TmrFB.Stop() : Main.TmrDB.Stop() : Main.TmrDBCheck.Stop()
        ' 23 * 60 + 59 = 1439 minutes after midnight is 11:59 PM today, which is still ahead of
        ' the clock unless the test runs in the day's last minute.
        Assert.Equal(Today.AddMinutes(23 * 60 + 59), RaiseFBon)
    End Sub

    <Fact>
    Public Sub SettingsDialogSavesTheChangedKeepDays()
        LoadConfig()
        ' The Using disposes the dialog after btnOk_Click, leaving only the saved config to check.
        Using f As New frmFullScheduling()
            f.Show()
            ' The primary path label shows the backup folder with a trailing backslash.
            Assert.Equal(Backups & "\", f.lblPrimary.Text)
            ' The keep days are set through the combo's Text, as if typed, not by picking a list
            ' item.
            f.CmbDays.Text = "6"
            Handler(f, "btnOk_Click")
        End Using
        ' The new keep days must reach the stored CONFIG row, not only the in-memory XML.
        Assert.Contains("<DeleteDays>6</DeleteDays>", Config())
        ' The save restarted the schedule with a full backup; it finishes here.
        Assert.True(PumpUntil(Function() Not IsBackupInProgress))
    End Sub

    <Fact>
    Public Sub BackupLogListsEachRunWithItsPathStatus()
        ' A folder with three empty files serves as the run's primary path. Because it exists, the
        ' grid reports the path as Available.
        Dim dir = Directory.CreateDirectory(Path.Combine(Root, "logged")).FullName
        For Each n In {"a", "b", "c"}
            File.WriteAllText(Path.Combine(dir, n), "")
        Next
        ' A new log file, so the grid's first row is the entry added next.
        CreateNewLogFile()
        ' The primary path is the folder above and the secondary path is empty, which the grid
        ' shows as NA.
        AddLog(New Date(2024, 3, 9), "Full Backup", "10:00:00 AM", "10:01:00 AM", dir, "", True, False, "")
        Using f As New frmlog()
            f.Show()
            Dim row = f.GrdLog.Rows(0)
            Assert.Equal("Full Backup", row.Cells("Backup Type").Value)
            ' CreatedDate comes back as the same date that AddLog was given.
            Assert.Equal(New Date(2024, 3, 9), row.Cells("CreatedDate").Value)
            Assert.Equal("Available", row.Cells("Primary Backup Path Status").Value)
            Assert.Equal("NA", row.Cells("Secondary Backup Path Status").Value)
            ' The date format belongs to the date column, not to Backup Type.
            Assert.Equal("dd/MM/yyyy", f.GrdLog.DisplayLayout.Bands(0).Columns("CreatedDate").Format)
        End Using
    End Sub

    <Fact>
    Public Sub RestoreWizardRestoresTheLastFullAndDifferentialSets()
        LoadConfig(Now.ToString())
        ' The default configuration's blank database (AuditDB empty in localdata.ini).
        config_xml.SelectSingleNode("/dbbackup/databases").AppendChild(config_xml.CreateElement("db"))
        Dim pos As New classConnection("RPOS7")
        ' FULL is inserted before the full backups, DIFF before the differential ones, and LATER
        ' after both. A restore of both sets therefore keeps FULL and DIFF and drops LATER.
        pos.ExecuteQry("insert into MED_SEQ_MAST values ('FULL', 1)", True)
        Dim full = Directory.CreateDirectory(Path.Combine(Root, "set", "Full Backup")).FullName & "\"
        Dim diff = Directory.CreateDirectory(Path.Combine(Root, "set", "Diff Backup", "1")).FullName & "\"
        Dim fulls As New List(Of String)
        Dim diffs As New List(Of String)
        For Each db In {"RPOS7", "RPOS7ACC"}
            fulls.Add(full & db & "_Full_Backup.BAK")
            ' Each database gets its own file in the Full Backup folder and a backup-set name of
            ' RAFB followed by the database name.
            masterCon.ExecuteQry("BACKUP DATABASE " & db & " TO DISK = '" & fulls.Last & "' WITH NAME = 'RAFB" & db & "'", True)
        Next
        pos.ExecuteQry("insert into MED_SEQ_MAST values ('DIFF', 2)", True)
        For Each db In {"RPOS7", "RPOS7ACC"}
            diffs.Add(diff & db & "_Diff_Backup.BAK")
            ' WITH DIFFERENTIAL records only the changes since the full backup just made, so this
            ' set holds DIFF but not LATER.
            masterCon.ExecuteQry("BACKUP DATABASE " & db & " TO DISK = '" & diffs.Last & "' WITH DIFFERENTIAL", True)
        Next
        pos.ExecuteQry("insert into MED_SEQ_MAST values ('LATER', 3)", True)
        ' These globals point the restore at the sets just written. The file lists are full paths
        ' joined with commas.
        LastPrmFullBackupPath = full
        LastFullBackupFiles = String.Join(",", fulls)
        LastDiffBackupFiles = String.Join(",", diffs)
        ' After the restore the program starts a new full backup, whose threads report to the running FrmMain.
        Dim running = Main
        ' Windows' net, which restarts the SQL service, is the stand-in here.
        Dim path0 = Environment.GetEnvironmentVariable("PATH")
        ' The stub folder goes in front of PATH, so its net is found before any other.
        Environment.SetEnvironmentVariable("PATH", Path.Combine(Repo.Root(), "stubs", "net") & Path.PathSeparator & path0)
        Using f As New FrmRestore()
            f.Show()
            Handler(f, "FrmRestore_Activated")
            ' The grid lists each group's title row followed by that group's databases, in order.
            Assert.Equal({"Full backup files", "RPOS7", "RPOS7ACC", "Diff backup files", "RPOS7", "RPOS7ACC"}, Enumerable.Range(0, f.GrdDb.Rows.Count).Select(Function(i) CStr(f.GrdDb.Rows(i).Cells("DataBase").Value)))
            Assert.True(f.ChkConfirm.Enabled)
            ' Both confirmations answered Yes.
            Using answer As New Timer With {.Interval = 100, .Enabled = True}
                AddHandler answer.Tick, Sub()
                                            For Each m In Application.OpenForms.OfType(Of Form)().Where(Function(x) x.Modal).ToList()
                                                m.DialogResult = DialogResult.Yes
                                            Next
                                        End Sub
                Handler(f, "btnRestore_Click")
            End Using
            Environment.SetEnvironmentVariable("PATH", path0)
            Assert.Equal("Restored succesfully", f.lblstatusmsg.Text)
        End Using
        ' QryArrValues ends each value with a comma, so only FULL and DIFF remaining gives
        ' "FULL,DIFF,". LATER, written after the differential backup, must be gone.
        Assert.Equal("FULL,DIFF,", pos.QryArrValues("select msqm_tran_type from MED_SEQ_MAST order by msqm_tran_slno"))
        Assert.Equal("ONLINE", masterCon.GetValueFromTbl("select DATABASEPROPERTYEX('RPOS7', 'Status')", True))
        ' The full backup the restore starts must finish before the next test touches the same
        ' databases.
        Assert.True(PumpUntil(Function() Not IsBackupInProgress))
    End Sub

    <Fact>
    Public Sub HealthCheckRecordsSuspectPagesAndChecksTheDatabase()
        LoadConfig()
        ' Made once and kept in the shared dbListener, on a port that TcpPorts.Free picks.
        If dbListener Is Nothing Then dbListener = New DBIssueListener(TcpPorts.Free())
        Dim dbid As Integer = msdbCon.GetValueFromTbl("select database_id from sys.databases where name = 'RPOS7'", True)
        ' Cleared first, so the count below sees only the row this test causes.
        msdbCon.ExecuteQry("delete from data_issue", True)
        ' One suspect_pages row for RPOS7 with event_type 1 gives checkSuspectPages a page to
        ' record.
        msdbCon.ExecuteQry("insert into suspect_pages (database_id, file_id, page_id, event_type, error_count, last_update_date) values (" & dbid & ", 1, 9, 1, 1, getdate())", True)
        Main.checkSuspectPages()
        Assert.Equal(1, msdbCon.GetValueFromTbl("select count(*) from data_issue where sts = 'Pending' and database_id = " & dbid, True))

        ' Turned off here, so the assert further down shows that the check turned it back on.
        Main.TmrDBCheck.Enabled = False
        Dim t As New TroubleShootDB(dbid) With {.dbname = "RPOS7"}
        t.runCheckDB(False, New List(Of String) From {"RPOS7"})
        ' The check clears the pending row, and the wait ends when none is left.
        Assert.True(PumpUntil(Function() msdbCon.GetValueFromTbl("select count(*) from data_issue where sts = 'Pending'", True) = 0))
        Assert.Equal("MULTI_USER", masterCon.GetValueFromTbl("select DATABASEPROPERTYEX('RPOS7', 'UserAccess')", True))
        ' The check switched the running FrmMain's timers back on, not those of a form made on the worker thread.
        Assert.True(Main.TmrDBCheck.Enabled)
        Assert.Contains("Database auto fix done", SamPosts())
        ' A check that throws after the switch to single-user mode still gives the database back to every user.
        masterCon.ExecuteQry("create database Broken", True)
        File.WriteAllText(Path.Combine(Sql.DataFolder, "broken.sqlite"), "not a database")
        ' Set beforehand, so the wait below ends only when the failing check clears it.
        dbListener.isProcessing = True
        ' Call is needed to invoke a method on a New expression as a statement.
        Call New TroubleShootDB(0).runCheckDB(False, New List(Of String) From {"Broken"})
        Assert.True(PumpUntil(Function() Not dbListener.isProcessing))
        Assert.Equal("MULTI_USER", masterCon.GetValueFromTbl("select DATABASEPROPERTYEX('Broken', 'UserAccess')", True))
        ' A silent run whose sign-in is closed unanswered frees the listener for the next report.
        dbListener.isProcessing = True
        ' The sign-in form is modal and blocks runCheckDB. This timer closes it after 200 ms from
        ' the same thread's message loop.
        Using closer As New System.Windows.Forms.Timer With {.Interval = 200, .Enabled = True}
            AddHandler closer.Tick, Sub() RalneRex.My.MyProject.Forms.FrmAuthorize.Close()
            t.runCheckDB(True, Nothing, True)
        End Using
        Assert.False(dbListener.isProcessing)
        ' A description with < or & still makes well-formed meta data, which the server takes.
        Assert.NotEqual("", postToSAM("Page (1:9) <RPOS7> & RPOS7ACC", "157", "T4", False))
    End Sub

    <Fact>
    Public Sub ListenerAnswersAMalformedRequestAndKeepsRunning()
        Dim port = TcpPorts.Free()
        Dim l As New DBIssueListener(port)
        ' The listener runs on a pool thread. Result below blocks until it has handled one request
        ' and returned.
        Dim t = Threading.Tasks.Task.Run(Function() l.beginGettingIncomingRequests())
        ' The query has no error parameter.
        Dim answer = New Net.WebClient().DownloadString("http://localhost:" & port & "/?dbname=RPOS7&source=POS")
        Assert.Contains("<status>failure</status>", answer)
        ' Result is False for the refused request. Reading it also shows that
        ' beginGettingIncomingRequests returned rather than threw.
        Assert.False(t.Result)
    End Sub

    <Fact>
    Public Sub ListenerAnswersATextErrorNumber()
        Dim port = TcpPorts.Free()
        Dim l As New DBIssueListener(port)
        Dim t = Threading.Tasks.Task.Run(Function() l.beginGettingIncomingRequests())
        ' Here error is text, not a number.
        Dim req = Net.WebRequest.Create("http://localhost:" & port & "/?dbname=RPOS7&error=unknown&error_desc=timeout&source=POS")
        ' A 15-second timeout turns a listener that never answers into a failed test instead of a
        ' hang.
        req.Timeout = 15000
        Using r As New StreamReader(req.GetResponse().GetResponseStream())
            Assert.Contains("<status>failure</status>", r.ReadToEnd())
        End Using
        Assert.False(t.Result)
    End Sub

    <Fact>
    Public Sub ListenerTakesTheNextRequestAfterASuspectReportOnHealthyDatabases()
        LoadConfig()
        Dim port = TcpPorts.Free()
        Dim l As New DBIssueListener(port)
        Dim t = Threading.Tasks.Task.Run(Function() l.beginGettingIncomingRequests())
        ' Error 3420 from source POS is accepted.
        Assert.Contains("<status>success</status>", New Net.WebClient().DownloadString("http://localhost:" & port & "/?dbname=RPOS7&error=3420&error_desc=suspect&source=POS"))
        Assert.True(t.Result)
        ' processRequest runs the check the report asked for. On healthy databases it ends with
        ' isProcessing False, so the listener is free for the next request.
        l.processRequest()
        Assert.False(l.isProcessing)
    End Sub

    <Fact>
    Public Sub DatabaseListLeavesOutBlankNames()
        LoadConfig()
        config_xml.SelectSingleNode("/dbbackup/databases").AppendChild(config_xml.CreateElement("db"))
        ' DBList quotes each name and joins them with commas. The blank entry adds nothing, not
        ' even an empty ''.
        Assert.Equal("'RPOS7','RPOS7ACC'", DBList)
    End Sub
End Class
