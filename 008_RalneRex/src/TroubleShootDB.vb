' Shows a small warning window that offers to troubleshoot databases, and runs a consistency check
' on each of them on a background worker. runCheckDB builds the list of database names, may ask
' for confirmation and authorization, and starts the worker with that list. doTheWork puts each
' database in single-user mode, runs DBCC CHECKDB, exports any result rows to an Excel file, and
' then restores multi-user and online access, with the main form's timers turned off while it
' runs. workerCompleted reports the outcome through postToSAM, marks pending data_issue rows as
' Processed and clears the listener's isProcessing flag. processDeadlockRequest separately reports
' the latest deadlock graph and records it in data_issue.
Imports System.Text

Public Class TroubleShootDB
    Private _dbName As String
    Private _dbId As Integer
    ''' <summary>
    ''' Holds the complaint id returned by postToSAM. ComplaintID reads it back as an empty string
    ''' while it is unset.
    ''' </summary>
    Private _compId As String
    ''' <summary>
    ''' Created once per form by initializeBackgroundWorker. A BackgroundWorker throws if
    ''' RunWorkerAsync is called while a run is still busy, so runCheckDB must not start a second
    ''' check on the same form before the first completes.
    ''' </summary>
    Private bg As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' The running FrmMain, taken on the UI thread that builds this form; doTheWork switches its
    ''' timers through Invoke.
    ''' </summary>
    Private ReadOnly mainFrm As FrmMain = FrmMain

    ''' <summary>
    ''' Runs on the main form's own thread, because doTheWork calls it through Invoke. It switches
    ''' all three timers together, so they stop before the first database is checked and restart
    ''' after the last one.
    ''' </summary>
    Private Sub setMainTimers(ByVal enabled As Boolean)
        mainFrm.TmrFB.Enabled = enabled
        mainFrm.TmrDB.Enabled = enabled
        mainFrm.TmrDBCheck.Enabled = enabled
    End Sub

    ''' <summary>
    ''' _dbName is used by runCheckDB as the fallback list when no names are passed. workerCompleted
    ''' also uses it for its closing multi-user and online statements.
    ''' </summary>
    Public Sub New(ByVal dbName As String, Optional ByVal errorno As Integer = -1, Optional ByVal isSuspectPage As Boolean = False)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        System.Windows.Forms.Application.EnableVisualStyles()
        _dbName = dbName
        initializeBackgroundWorker()
    End Sub

    ''' <summary>
    ''' _dbName stays Nothing with this constructor, so runCheckDB checks only names it is given or
    ''' finds pending. processDeadlockRequest writes this id into data_issue.
    ''' </summary>
    Public Sub New(ByVal dbid As Integer, Optional ByVal errorno As Integer = -1)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        System.Windows.Forms.Application.EnableVisualStyles()
        _dbId = dbid
        initializeBackgroundWorker()
    End Sub

    ''' <summary>
    ''' DoWork runs on a pool thread. ProgressChanged and RunWorkerCompleted are raised back on the
    ''' thread that called RunWorkerAsync, which is why those handlers can touch controls directly.
    ''' </summary>
    Public Sub initializeBackgroundWorker()
        bg = New System.ComponentModel.BackgroundWorker()
        bg.WorkerReportsProgress = True
        AddHandler bg.DoWork, AddressOf doTheWork
        AddHandler bg.RunWorkerCompleted, AddressOf workerCompleted
        AddHandler bg.ProgressChanged, AddressOf workerProgressReport
    End Sub

    Public Property DBID() As Integer
        Get
            Return _dbId
        End Get
        Set(ByVal value As Integer)
            If value <> _dbId Then
                _dbId = value
            End If
        End Set
    End Property

    Public Property dbname() As String
        Get
            Return _dbName
        End Get
        Set(ByVal value As String)
            If value <> _dbName Then
                _dbName = value
            End If
        End Set
    End Property

    Public Property ComplaintID() As String
        Get
            Return IIf(String.IsNullOrEmpty(_compId), "", _compId)
        End Get
        Set(ByVal value As String)
            If value <> _compId Then
                _compId = value
            End If
        End Set
    End Property

    Friend Function getDBPropertyValue(ByVal propertyName As String) As String
        Dim mRet As String
        Dim mRes As String
        Try
            ' Single quotes are doubled so that a name such as O'Brien stays inside the literal as
            ' 'O''Brien'. On any failure the error is logged and an empty string is returned.
            mRet = ModCommon.masterCon.GetValueFromTbl("select DATABASEPROPERTYEX('" & Replace(_dbName, "'", "''") & "','" & Replace(propertyName, "'", "''") & "')", True)
            mRes = mRet
            getDBPropertyValue = mRes
        Catch ex As Exception
            ModCommon.ErrorLogger("getDBPropertyValue", ex.Message, "ADB_DBListener_log.txt")
            getDBPropertyValue = ""
        End Try
    End Function

    Friend Function runCheckDB(Optional ByVal showMe As Boolean = False, Optional ByVal DBs As List(Of String) = Nothing, Optional ByVal isSilent As Boolean = False) As Boolean
        Dim isAuthorizedUserAllowed As Boolean = False
        Dim mRet As Boolean
        Dim MainDBState As String = ""
        Dim MainDBName As String = ""
        Try
            MainDBState = ""
            MainDBName = ""

            MainDBName = ModCommon.MainDBname
            ' Any state other than ONLINE, such as SUSPECT or RECOVERY_PENDING, makes the main
            ' database join the list. It also turns the prompt off.
            MainDBState = ModCommon.masterCon.GetValueFromTbl("select state_desc from sys.databases where name ='" & Replace(ModCommon.MainDBname, "'", "''") & "'", True)
            If MainDBState.ToUpper.Trim <> "ONLINE" Then
                ' With showMe False, both prompt branches below are skipped, so the check goes
                ' straight to the worker without asking.
                showMe = False
                If DBs Is Nothing Then
                    DBs = New List(Of String)
                End If
                ' Contains keeps the main database from being listed twice when the caller already
                ' included it.
                If Not DBs.Contains(MainDBName) Then
                    DBs.Add(MainDBName)
                End If
            End If

            If showMe And isSilent = False Then
                Me.Visible = False
                Me.Text = "Warning"
                Dim counter As Integer = CInt(ModCommon.msdbCon.GetValueFromTbl("select count(database_id) from data_issue where sts = 'Pending'", True))

                ' A count of 0 gives the generic wording. A count of 3 gives "We have identified 3
                ' error(s) with your database...".
                If counter <= 0 Then
                    enablePanel1("We have identified an error with your database. Would you like to troubleshoot now?")
                Else
                    enablePanel1("We have identified " & counter & " error(s) with your database. Would you like to troubleshoot now? It is highly recommended that you check your database now.")
                End If
                ' Only a Yes answer followed by successful authorization lets the check start
                ' below. Every other outcome clears isProcessing so the listener can raise a new
                ' request.
                If Me.ShowDialog() = System.Windows.Forms.DialogResult.Yes Then
                    If isAuthorized() Then
                        Me.Show()
                        isAuthorizedUserAllowed = True
                    Else
                        isAuthorizedUserAllowed = False
                        ModCommon.dbListener.isProcessing = False
                    End If
                Else
                    ModCommon.dbListener.isProcessing = False
                End If
                If DBs Is Nothing Then
                    DBs = New List(Of String)
                End If

                ' Pending data_issue rows are joined to sys.databases to turn ids into names.
                ' These names are appended whatever the answer was, but they are only checked when
                ' the gate below opens.
                Dim dt As DataTable
                dt = ModCommon.msdbCon.GetDataTable("select isnull(b.name,'') as name from data_issue a inner join sys.databases b on a.database_id = b.database_id where a.sts = 'Pending'")
                If Not dt Is Nothing Then
                    If dt.Rows.Count > 0 Then
                        For Each row As DataRow In dt.Rows
                            DBs.Add(row(0))
                        Next
                    End If
                End If

            ElseIf showMe And isSilent Then
                ' The silent path skips the dialog and depends only on authorization.
                If isAuthorized() Then
                    isAuthorizedUserAllowed = True
                Else
                    isAuthorizedUserAllowed = False
                    ModCommon.dbListener.isProcessing = False
                End If

            End If

            ' The worker starts when the user was authorized, or when no prompt applied at all.
            If isAuthorizedUserAllowed = True Or showMe = False Then
                ' If both the list and dbname are Nothing, the worker receives Nothing. doTheWork
                ' then checks nothing and only switches the timers back on.
                If DBs Is Nothing And dbname IsNot Nothing Then
                    DBs = New List(Of String)
                    DBs.Add(dbname)
                End If

                If Not Me.Visible Then
                    Me.Show()
                End If
                _lblMsg.Text = "Please wait while we trouble shoot the database..."
                Me.ProgressBar1.Show()
                Me.Panel1.Hide()
                Me.Show()
                Me.Refresh()
                ' The list arrives in doTheWork as e.Argument. This call returns at once, so
                ' runCheckDB finishes before any database is checked.
                bg.RunWorkerAsync(DBs)
            End If

        Catch ex As Exception
            ModCommon.ErrorLogger("runCheckDB", ex.Message, "ADB_DBListener_log.txt")
        End Try
        Return mRet
    End Function

    Private Function isAuthorized() As Boolean
        If GetAuthorization() Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub doTheWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Try
            ' TryCast gives Nothing for any other argument type. The loop is then skipped, but the
            ' outer Finally still re-enables the timers.
            Dim dbList As List(Of String) = TryCast(e.Argument, List(Of String))
            Dim checkDbName As String
            ' Result starts as True. It turns False when any database returns CHECKDB rows or when
            ' an exception reaches the outer Catch. workerCompleted treats True as a successful
            ' fix.
            e.Result = True
            If Not dbList Is Nothing Then
                If dbList.Count > 0 Then
                    ' Invoke blocks until the timers are off on the main form's thread.
                    mainFrm.Invoke(New Action(Of Boolean)(AddressOf setMainTimers), False)

                    For Each checkDbName In dbList
                        ModCommon.WriteLog("Checking the database " & checkDbName & " for issues..", False, "ADB_DBListener_log.txt")
                        ' The message is passed as UserState with percent 0, and
                        ' workerProgressReport shows it in the label.
                        bg.ReportProgress(0, "Checking the database " & checkDbName & " for issues..")

                        ModCommon.WriteLog("setting to single_user state", False, "ADB_DBListener_log.txt")
                        ' Closing brackets are doubled for the bracketed identifier, so a]b
                        ' becomes [a]]b]. ROLLBACK IMMEDIATE rolls back other sessions' open
                        ' transactions so single-user mode is taken without waiting.
                        ModCommon.masterCon.ExecuteQry("Alter database [" & Replace(checkDbName, "]", "]]") & "] set single_user WITH ROLLBACK IMMEDIATE", True)

                        Dim dt As DataTable
                        Try
                            ' TABLERESULTS returns findings as rows and NO_INFOMSGS drops
                            ' informational messages. Any returned row therefore counts as a
                            ' problem found.
                            dt = ModCommon.masterCon.GetDataTable("dbcc checkdb('" & Replace(checkDbName, "'", "''") & "') with no_infomsgs,tableresults")
                            If Not dt Is Nothing Then
                                If dt.Rows.Count > 0 Then
                                    ' The grid belongs to the form's thread, so it is bound and exported there.
                                    Me.Invoke(New MethodInvoker(Sub()
                                                                    ' Invoke waits for the export to finish, so the file
                                                                    ' name uses the current loop's checkDbName. A later
                                                                    ' check of the same database writes to the same
                                                                    ' path.
                                                                    _ugGrid.DataSource = dt
                                                                    Dim ugexcel As New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter()
                                                                    Dim wb As Infragistics.Excel.Workbook = ugexcel.Export(_ugGrid, ModCommon.AppPath & "\ADB_logs\ADB_RPOS_DB_Check_" & checkDbName & ".xls")
                                                                End Sub))
                                    e.Result = False
                                End If
                            End If
                        Finally
                            ' Multi-user and online access are restored after every database, also
                            ' when its check throws, so no database is left in single-user mode.
                            ModCommon.WriteLog("setting to multi user state", False, "ADB_DBListener_log.txt")
                            ModCommon.masterCon.ExecuteQry("Alter database [" & Replace(checkDbName, "]", "]]") & "] set multi_user", True)
                            ModCommon.WriteLog("setting to online state", False, "ADB_DBListener_log.txt")
                            ModCommon.masterCon.ExecuteQry("Alter database [" & Replace(checkDbName, "]", "]]") & "] set online", True)
                        End Try

                    Next
                    ' Reached only when the whole loop ends without an exception.
                    ModCommon.IsBackupInProgress = False
                End If
            End If
        Catch ex As Exception
            e.Result = False
            ModCommon.WriteLog("doTheWork proc -" & ex.Message, False, "ADB_DBListener_log.txt")
        Finally
            mainFrm.Invoke(New Action(Of Boolean)(AddressOf setMainTimers), True)
        End Try
    End Sub

    Private Sub workerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            ' The success path needs both no worker error and a True result from doTheWork.
            If e.Error Is Nothing AndAlso e.Result = True Then
                Try
                    ModCommon.msdbCon.ExecuteQry("Alter database [" & Replace(dbname, "]", "]]") & "] set multi_user", True)
                    ModCommon.msdbCon.ExecuteQry("Alter database [" & Replace(dbname, "]", "]]") & "] set online", True)
                    showMessage(True)
                    ' The success report uses codes "157" and "T4". Both failure paths below use
                    ' "T70" and keep the id that postToSAM returns in ComplaintID.
                    ModCommon.postToSAM(ModCommon.dbListener.ErrorDescription + " Database auto fix done", "157", "T4", False, "", "")
                Catch ex As Exception
                    ComplaintID = ModCommon.postToSAM(ModCommon.dbListener.ErrorDescription + "Check log file for details", "157", "T70", True, "", "")
                    showMessage(False)
                End Try
            Else
                ' The current ComplaintID is passed along, so an id stored on this form goes with
                ' the report.
                ComplaintID = ModCommon.postToSAM(ModCommon.dbListener.ErrorDescription + "Check log file for details", "157", "T70", True, ComplaintID, "")
                showMessage(False)
            End If
        Catch ex As Exception
            ModCommon.WriteLog("workerCompleted proc -" & ex.Message, False, "ADB_DBListener_log.txt")
        Finally
            ' Runs on every path and marks all Pending rows, not only the checked databases. The
            ' timestamp is year/month/day with a 12-hour clock and an AM/PM marker. Clearing
            ' isProcessing afterwards lets the listener start its next request.
            ModCommon.msdbCon.ExecuteQry("update data_issue set sts = 'Processed',COMPLAINT_ID='" & Replace(ComplaintID, "'", "''") & "',last_updated_date='" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "' where sts='Pending'", True)

            ModCommon.dbListener.isProcessing = False
        End Try

    End Sub

    Public Sub workerProgressReport(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs)
        Try
            ' An empty message falls back to the default text. A Nothing UserState throws in
            ' ToString and is logged.
            enableProgressBar(IIf(String.IsNullOrEmpty(e.UserState.ToString), "Troubleshooting your database..", e.UserState.ToString))
        Catch ex As Exception
            ModCommon.ErrorLogger("workerProgressReport", ex.Message, "ADB.log")
        End Try
    End Sub

    Friend Sub enableProgressBar(ByVal msg As String)
        Try
            Me._lblMsg.Text = msg
            Me.ProgressBar1.Show()
            Me.Panel1.Hide()
            Me.Refresh()
        Catch ex As Exception
            ModCommon.ErrorLogger("enableProgressBar", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the question panel and hides Panel2 and the progress bar. Sending those to the back
    ''' keeps only one of the three on top under the label.
    ''' </summary>
    Friend Sub enablePanel1(ByVal msg As String)
        Try
            Me._lblMsg.Text = msg
            Me.Panel2.Visible = False
            Me.Panel2.SendToBack()
            Me.ProgressBar1.Visible = False
            Me.ProgressBar1.SendToBack()
            Me.Panel1.Visible = True
            Me.Panel1.BringToFront()
            Me._lblMsg.Refresh()
            Me.Refresh()
        Catch ex As Exception
            ModCommon.ErrorLogger("enablePanel1", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors enablePanel1 but brings Panel2 forward instead of Panel1.
    ''' </summary>
    Friend Sub enablePanel2(ByVal msg As String)
        Try
            Me._lblMsg.Text = msg
            Me.Panel1.Visible = False
            Me.Panel1.SendToBack()
            Me.ProgressBar1.Visible = False
            Me.ProgressBar1.SendToBack()
            Me.Panel2.Visible = True
            Me.Panel2.BringToFront()
            Me.Refresh()
        Catch ex As Exception
            ModCommon.ErrorLogger("enablePanel2", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub TroubleShootDB_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            ' On every activation, the form moves to the bottom-right corner of the working area
            ' of the screen that holds its top-left point.
            Dim currentScr As Screen = Screen.FromPoint(Me.Location)
            Me.Location = New Point(currentScr.WorkingArea.Right - Me.Width, currentScr.WorkingArea.Bottom - Me.Height)
        Catch ex As Exception
            ModCommon.ErrorLogger("TroubleShootDB_Activated", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hides this form, then closes and disposes any open Resolutions form. It builds a new one
    ''' whose kind depends on ErrorNumber: nothing for -1, "IO" or "SQLService" for the second case
    ''' depending on whether the description mentions I/O, "Suspect" for 0, and "Consistency" for
    ''' anything else.
    ''' </summary>
    Friend Sub showMessage(ByVal isIssueResolved As Boolean)
        Try
            Dim r As Resolutions = Nothing
            Dim resol As Form
            Me.Hide()
            ' Indexing OpenForms by name gives Nothing when no form of that name is open.
            resol = Application.OpenForms("Resolutions")

            If Not resol Is Nothing Then
                resol.Close()
                resol.Dispose()
            End If

            Select Case ModCommon.dbListener.ErrorNumber
                Case -1
                    Exit Sub
                Case -2147467259
                    If ModCommon.dbListener.ErrorDescription.Contains("I/O") Then
                        r = New Resolutions(isIssueResolved, "IO")
                    Else
                        r = New Resolutions(isIssueResolved, "SQLService")
                    End If

                Case 0 'Database is corrupted. Failed to recover.
                    r = New Resolutions(isIssueResolved, "Suspect")
                Case Else
                    r = New Resolutions(isIssueResolved, "Consistency")
            End Select

        Catch ex As Exception
            ModCommon.ErrorLogger("showMessage", ex.Message, "ADB.log")
        End Try
    End Sub


    Friend Sub processDeadlockRequest()
        Dim locComp As String = ""
        Dim ver As String
        Try
            ver = ModCommon.getSQLVersion
            ' An empty version string goes to the Else branch, as SQL2000 and SQL2005 do. Only
            ' other versions query the system_health ring buffer for the newest
            ' xml_deadlock_report.
            If ver <> "SQL2005" And ver <> "SQL2000" And ver <> "" Then

                Dim mdt As DataTable
                Dim str As New StringBuilder
                str.Append("SELECT top 1 xed.value('@timestamp', 'datetime') as Creation_Date,")
                str.Append(" xed.query('.') AS Extend_Event from (")
                str.Append(" SELECT CAST([target_data] AS XML) AS Target_Data")
                str.Append(" FROM sys.dm_xe_session_targets AS xt")
                str.Append(" INNER JOIN sys.dm_xe_sessions AS xs")
                str.Append(" ON xs.address = xt.event_session_address")
                str.Append(" WHERE xs.name = N'system_health'")
                str.Append(" AND xt.target_name = N'ring_buffer') as XML_Data")
                ' The doubled quotes become plain double quotes inside the XQuery predicate.
                str.Append(" CROSS APPLY Target_Data.nodes('RingBufferTarget/event[@name=""xml_deadlock_report""]') AS XEventData(xed)")
                str.Append(" ORDER BY Creation_Date DESC")
                mdt = ModCommon.masterCon.GetDataTable(str.ToString())
                If Not mdt Is Nothing Then
                    If mdt.Rows.Count > 0 Then
                        ' The deadlock XML of the newest event is wrapped in an additional_info
                        ' log element. locComp stays empty when no event is found.
                        locComp = ModCommon.postToSAM("Deadlock occurred.", 166, "T71", False, ComplaintID, "<additional_info><log  category=""deadlock"" subcategory="""" content_type=""xml"">" + (mdt.Rows(0)("Extend_Event")).ToString + "</log></additional_info>")
                    End If
                End If
            Else
                locComp = ModCommon.postToSAM("Deadlock occurred. SQL version:" + ver, 166, "T71", False, ComplaintID, "")
            End If

            ' An id from postToSAM that differs from ComplaintID leads to a new data_issue row
            ' already marked Processed. Otherwise the rows with that id are updated.
            If locComp <> ComplaintID Then
                ' Left truncates the description to 150 characters and the source to 19 on the
                ' server side.
                ModCommon.msdbCon.ExecuteQry("insert into data_issue(database_id,error_no,error_desc,submitted_date,last_updated_date,sts,source,sysname,complaint_id) values (" & _dbId & "," & ModCommon.dbListener.ErrorNumber & ",Left('" & ModCommon.replaceSplChar(ModCommon.dbListener.ErrorDescription) & "',150),'" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','Processed',Left('" & Replace(ModCommon.dbListener.sourceApp, "'", "''") & "', 19),'" & Replace(ModCommon.dbListener.SystemName, "'", "''") & "'," & locComp & ")", True)
            Else
                ModCommon.msdbCon.ExecuteQry("update data_issue set sts = 'Processed',last_updated_date='" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "' where COMPLAINT_ID='" & Replace(locComp, "'", "''") & "'", True)
            End If
        Catch ex As Exception
            ModCommon.ErrorLogger("Troubleshootdb class, processDeadlockRequest method:", ex.Message, "ADB.log")
        End Try
    End Sub


End Class
