' Runs one unattended pass that exports local database changes and uploads them to a cloud
' service. The entry point either hands the command line to a connector or calls f, which fixes
' the thread culture and runs wsMain. wsMain loads configuration and the database list into module
' fields, then passes the run through customerInfo, afterRestoreLastSyncTSUpdate, checkPDCDone, a
' local-restore check and CheckPostPatch; any of these can end it. In "sync" mode it then resumes
' an unfinished chunked upload or fetches server timestamps and adjusts CONNECT_FSTABLE_LIST,
' after which the backup is generated, zipped, split into chunks and sent by chunkUplpoad. Fields
' such as conObj, dbList, baseDbName, mode, the timestamp collections and the credentials are set
' early and read by later steps, so the call order inside wsMain matters; outcomes are recorded in
' websync_info through post_websync_log.
Imports System.IO
Imports Ionic.Zip
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports log4net
Imports System.Configuration
Imports System.Net
Imports System.Text
Imports PostToCRM

Module Main

    ''' <summary>
    ''' Last timestamp per database name, read after the server timestamp call; CheckPostPatch
    ''' replaces the whole collection with before-patch timestamps when it switches to unsync mode.
    ''' </summary>
    Public timestampList As New Specialized.NameValueCollection
    Public sealtimestampList As New Specialized.NameValueCollection
    ''' <summary>
    ''' Before- and after-patch timestamps per database, filled by CheckPostPatch.
    ''' NameValueCollection.Add appends under an existing key, so GetValues(name)(0) reads the first
    ''' value added for that database.
    ''' </summary>
    Public PatchbeforeTsList As New Specialized.NameValueCollection
    Public PatchafterTsList As New Specialized.NameValueCollection

    ''' <summary>
    ''' Either "sync" or "unsync". CheckPostPatch can switch it to "unsync", which skips the
    ''' timestamp block in wsMain; it is also passed to clsProcess and to each clsUpload built
    ''' afterwards.
    ''' </summary>
    Public mode As String = "sync"
    Public solbenia_productName As String
    Public env As String
    ''' <summary>
    ''' Connection to the base database, created in wsMain; most queries run through it and reach
    ''' other databases with the db..table prefix.
    ''' </summary>
    Public conObj As classConnection
    Public firstSync As Long
    ''' <summary>
    ''' Databases to sync, loaded in wsMain; the union queries in CheckPostPatch need at least one
    ''' entry to form valid SQL.
    ''' </summary>
    Public dbList As New List(Of clsdblist)
    Public baseDbName As String
    Public isError As Boolean
    Public customerId, BaseproductVersion, apiKey, api_token, versionInfo As String
    ''' <summary>
    ''' Run folders are named with the start time to the minute (BackupPath\dd_MM_yy_HH_mm); the zip
    ''' is BackupDirName plus ".zip" and its chunks go under ChunkDirName.
    ''' </summary>
    Public BackupDirName As String
    Public ChunkDirName As String
    Public precheck_call As Boolean
    Private ReadOnly log As ILog =
       LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    Public Config As System.Configuration.Configuration
    Public webSyncServerPath As String
    Public upgradeServerPath As String
    Public OrderNo As String
    Public skewcode As String

    ''' <summary>
    ''' Keeps header rows whose woh_id is within 15 of the maximum, plus every pending ('P') row:
    ''' with a maximum of 100, non-pending ids up to 85 are deleted and 86 to 100 stay.
    ''' </summary>
    Private Const purge_WSYNC_OUTBOUND_HDR As String = "Delete from WSYNC_OUTBOUND_HDR  where woh_id <=(Select max(woh_id)-15 from WSYNC_OUTBOUND_HDR) and WOH_STATUS != 'P'"
    ''' <summary>
    ''' Removes detail rows whose header no longer exists, so it has to run after the header purge.
    ''' </summary>
    Private Const purge_WSYNC_OUTBOUND_DTL As String = "Delete from WSYNC_OUTBOUND_DTL where WOD_HDR_ID not in (select woh_id from WSYNC_OUTBOUND_HDR)"
    ''' <summary>
    ''' Keeps only info rows above the maximum id minus 200: with a maximum of 500, ids 300 and
    ''' below are deleted.
    ''' </summary>
    Private Const purge_WEBSYNC_INFO As String = "Delete from WEBSYNC_INFO  where wi_id <=(Select max(wi_id)-200 from WEBSYNC_INFO)"
    Public generateRowCount As Boolean

    ''' <summary>
    ''' Name/version pair that customerInfo serializes into the moduleVersion list of versionInfo.
    ''' </summary>
    Public Class ModuleVersion
        Public Sub New(_name As String, _version As String)
            name = _name
            version = _version
        End Sub
        Public Property name As String
        Public Property version As String
    End Class

    ''' <summary>
    ''' Start of the connector, run by a scheduler: "WebSync.exe &lt;product&gt; &lt;mode&gt; …" runs one
    ''' connector mode through clsInit.InitPoSConnector and ends with its code; with no arguments it
    ''' runs one sync pass through f() for the ProductName of MainConfig.exe.config.
    ''' </summary>
    Sub Main(args As String())
        Dim productName As String
        If args.Length > 0 Then
            productName = args(0)
        Else
            Dim configFile As String = My.Application.Info.DirectoryPath & "\MainConfig.exe.config"
            Dim mainConfig As System.Configuration.Configuration = ConfigurationManager.OpenMappedMachineConfiguration(New ConfigurationFileMap(configFile))
            productName = mainConfig.AppSettings.Settings("ProductName").Value
        End If
        InitApplicationPrep(productName)
        If args.Length > 0 Then
            Dim connector As New clsInit
            ' Environment.GetCommandLineArgs includes the executable path as its first element,
            ' unlike args. The Key of the returned pair becomes the process exit code, so f is
            ' never reached on this branch.
            Environment.Exit(connector.InitPoSConnector(Environment.GetCommandLineArgs()).Key)
        End If
        f()
    End Sub

    Public Sub f()
        ' Fixes the culture to en-US for this thread so string-to-number conversions and
        ' formatting in the later steps follow the same rules on every machine.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        log.Info("started")
        wsMain()
    End Sub

    ''' <summary>
    ''' Carries timestamps saved at a database restore into sync state. Each LASTRESTORETIMESTAMP
    ''' row sets CFL_LAST_FULL_SYNC_TS on that database's full-sync rows, then the names and
    ''' timestamps are posted to the cloud in two lists aligned by index.
    ''' </summary>
    Public Sub afterRestoreLastSyncTSUpdate()
        Dim dt As DataTable
        Dim sealStsCls As clsUpload
        Try

            sealStsCls = New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, mode)
            dt = conObj.GetDataTable("SELECT * FROM LASTRESTORETIMESTAMP", Nothing)
            log.Info("Getting last restore timestamp")
            If dt.Rows.Count > 0 Then
                log.Info(" last restore timestamp exists")
                Dim dbnamelist As New List(Of String)
                Dim lasttsList As New List(Of String)
                Dim connectplusreqid As Long
                For Each row In dt.Rows
                    dbnamelist.Add(row("DBNAME").ToString())
                    ' Only the last row's request id survives the loop, and that one id is posted
                    ' for all rows.
                    connectplusreqid = row("CONNECTPLUSREQID").ToString()
                    lasttsList.Add(row("LASTTIMESTAMP").ToString())
                    conObj.ExecuteQry("UPDATE " + QuoteDbName(row("DBNAME").ToString()) + "..CONNECT_FSTABLE_LIST SET CFL_LAST_FULL_SYNC_TS='" + Replace(row("LASTTIMESTAMP").ToString(), "'", "''") + "' WHERE CFL_IS_FULL_SYNC = '1'", True, Nothing, 30)
                Next
                log.Info("Posting timestamp to cloud")
                ' The table is emptied only after a successful post. On failure the rows stay, and
                ' both the update and the post repeat on the next run.
                If sealStsCls.postRestoredtimeStamp(connectplusreqid, lasttsList, dbnamelist) Then
                    log.Info("truncating LASTRESTORETIMESTAMP table")
                    conObj.ExecuteQry("TRUNCATE TABLE LASTRESTORETIMESTAMP", True, Nothing, 30)
                End If
            End If
        Catch ex As Exception
            ' Failures are logged and swallowed; wsMain continues either way.
            log.Error(ex.StackTrace)
        Finally
            sealStsCls = Nothing
            dt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Gates the run on the newest CONNECT_PDC_STATUS row, ordered by its first column. COMPLETED
    ''' and DATA_CLEAN_REQUESTED return True only when the matching cloud call succeeds. FAILED
    ''' deletes the request and returns False, and PENDING returns False. Any other status returns
    ''' True. Any exception returns False, and wsMain ends the run on False.
    ''' </summary>
    Public Function checkPDCDone() As Boolean
        Dim sealStsCls As clsUpload
        Dim dt As DataTable
        checkPDCDone = True
        Try
            sealStsCls = New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, mode)
            dt = conObj.GetDataTable("SELECT top 1 * FROM CONNECT_PDC_STATUS order by 1 desc", Nothing)
            ' Exit Try jumps to Finally and keeps the initial True, so an empty status table does
            ' not block the sync.
            If dt.Rows.Count = 0 Then Exit Try
            If dt.Rows(0)("CPS_STATUS") = "COMPLETED" Then
                If Not sealStsCls.DoCloudDataClean(dt.Rows(0)("CPS_VERSION"), dt.Rows(0)("CPS_LOCKID")) Then
                    log.Error("PDC : cloud data clean request failed")
                    Return False
                End If
            ElseIf (dt.Rows(0)("CPS_STATUS") = "DATA_CLEAN_REQUESTED") Then
                If Not sealStsCls.DoCloudDataCleanStsCheck(dt.Rows(0)("CPS_VERSION"), dt.Rows(0)("CPS_LOCKID")) Then
                    log.Error("PDC : cloud data clean request failed")
                    Return False
                End If
            ElseIf (dt.Rows(0)("CPS_STATUS") = "FAILED") Then
                sealStsCls.deletePDCRequest(dt.Rows(0)("CPS_VERSION"), dt.Rows(0)("CPS_LOCKID"))
                log.Error("PDC : Failed")
                Return False
            ElseIf (dt.Rows(0)("CPS_STATUS") = "PENDING") Then
                log.Error("PDC : Local PDC process still is in progress")
                Return False
            End If

        Catch ex As Exception
            log.Error(ex.StackTrace)
            Return False
        Finally
            dt = Nothing
            sealStsCls = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Decides whether a product patch blocks this run and prepares the unsync pass that follows
    ''' one; True lets wsMain continue and False ends the run. A lock id in CONNECT_LOCK_STATUS with
    ''' no rows in VU_CONNECTPLUS_SPACK_STATE sends the run on to the cloud patch status check
    ''' below. A lock id together with rows in that view ends the run while the patch is still
    ''' running.
    ''' </summary>
    Public Function CheckPostPatch() As Boolean
        Dim lockid As Long
        Dim sealStsCls As clsUpload
        Dim currentlockid As Integer
        Dim unsyncedCount As Long
        Dim patchunsyncedCount As Long
        Dim patchinprogress As Boolean
        Dim lockNotificationcheck As Boolean
        Try
            sealStsCls = New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, mode)
            lockid = conObj.GetValueFromTbl("SELECT isnull(cls_lock_id,0) FROM CONNECT_LOCK_STATUS", True, Nothing, 30)
            log.Info("Pending lock id " & lockid)

            currentlockid = conObj.GetValueFromTbl("SELECT COUNT(*) FROM VU_CONNECTPLUS_SPACK_STATE", True, Nothing, 30)

            ' Lock id 5 with a view count of 0 sets lockNotificationcheck. Lock id 5 with a count
            ' of 2 returns False. Lock id 0 skips every cloud patch check below.
            If lockid <> 0 And currentlockid = 0 Then
                lockNotificationcheck = True
            ElseIf lockid <> 0 And currentlockid <> 0 Then
                log.Info("Product patch is still in-progress. So sync process hold till the spack completion")
                Return False
            Else
                log.Info("Patch process completed so no need to call lock release option the patch process ")
            End If

            ' Sums counts across all databases in dbList. For databases A and B the text is:
            ' Select sum(a.cnt) from ( Select count(*) As cnt from A..connect_unsynced_records
            ' union all Select count(*) As cnt from B..connect_unsynced_records ) As a.
            Dim insqry As New StringBuilder(" Select  sum(a.cnt) from ( ")
            For i As Integer = 0 To dbList.Count - 1
                If i <> dbList.Count - 1 Then
                    insqry.Append(" Select  count(*) As cnt from " + dbList(i).DBName + "..connect_unsynced_records union all  ")
                Else
                    insqry.Append(" Select  count(*) As cnt from " + dbList(i).DBName + "..connect_unsynced_records   ")
                End If
            Next
            insqry.Append(" ) As a")
            unsyncedCount = conObj.GetValueFromTbl(insqry.ToString(), True, Nothing, 30)
            insqry.Clear()

            Dim upqry As New StringBuilder(" Select  sum(a.cnt) from ( ")
            For i As Integer = 0 To dbList.Count - 1
                If i <> dbList.Count - 1 Then
                    upqry.Append(" Select  count(*) As cnt from " + dbList(i).DBName + "..CONNECT_PATCH_UPDATE_TABLES union all    ")
                Else
                    upqry.Append(" Select  count(*) As cnt from " + dbList(i).DBName + "..CONNECT_PATCH_UPDATE_TABLES  ")
                End If
            Next
            upqry.Append(" ) As a")
            patchunsyncedCount = conObj.GetValueFromTbl(upqry.ToString(), True, Nothing, 30)
            upqry.Clear()

            ' Leftover unsynced or patch-update rows in any database mean changes made during the
            ' patch still need an unsync pass.
            If unsyncedCount <> 0 Or patchunsyncedCount <> 0 Then
                patchinprogress = True
            Else
                log.Info("Patch case executing")
                ' With nothing left to resend, a lock whose local CLS_PATCH_STATUS is not
                ' COMPLETED (NULL counts as empty) is released on the cloud and the local lock
                ' table emptied. lockNotificationcheck stays True, so the cloud patch status is
                ' still queried below.
                If lockNotificationcheck Then
                    Dim patchStatus = conObj.GetValueFromTbl("SELECT CLS_PATCH_STATUS FROM CONNECT_LOCK_STATUS  WHERE CLS_LOCK_ID=" & lockid, True, Nothing, 30)
                    If patchStatus Is DBNull.Value Then
                        patchStatus = ""
                    End If
                    If patchStatus.ToUpper() <> "COMPLETED" Then
                        Dim lockReleaseStatus As KeyValuePair(Of Integer, String)
                        lockReleaseStatus = New KeyValuePair(Of Integer, String)
                        lockReleaseStatus = sealStsCls.releaseLock(lockid)
                        If lockReleaseStatus.Key <> 0 Then
                            post_websync_log("Error", "Cloud Access Status", "Checking cloud database is incomplete. please check the log", "", "")
                            log.Info("Operation failed")
                            log.Error("Error Code :" & lockReleaseStatus.Key)
                            log.Error("Error Desc :" & lockReleaseStatus.Value)
                            Return False
                        Else
                            log.Info("Lock release process success ")
                            conObj.ExecuteQry("truncate table CONNECT_LOCK_STATUS", True, Nothing, 1000)
                            log.Info("Lock table [CONNECT_LOCK_STATUS] data deleted")
                        End If
                    End If
                End If
                patchinprogress = False
            End If

            If lockNotificationcheck Then
                ' The cloud patch status decides the outcome. PENDING, RUNNING and FAILED stop the
                ' run. LOCK_ACQUIRED, DATA_PENDING and RETRY either start the unsync pass or post
                ' DDL. COMPLETED finalizes, and any other value stops the run.
                Dim patchStatus As String = sealStsCls.getPatchStatus()
                Dim patchdbtimeStamp As New Specialized.NameValueCollection

                If (patchStatus = "PENDING") Or (patchStatus = "RUNNING") Or (patchStatus = "FAILED") Then
                    post_websync_log("Error", "Cloud patch!", "Cloud patch Status :" & patchStatus, "", "")
                    log.Info("Cloud patch is " & patchStatus)
                    Return False
                ElseIf (patchStatus = "LOCK_ACQUIRED") Or (patchStatus = "DATA_PENDING") Or (patchStatus = "RETRY") Then

                    ' Starting the unsync pass: credentials are reread, mode becomes "unsync", and
                    ' timestampList is replaced with each database's before-patch timestamp for
                    ' the later steps to read.
                    If patchinprogress Then
                        log.Info("Reading customer info....")
                        customerInfo()
                        If api_token = "" Then
                            post_websync_log("Error", "Cloud configuration", "Api key not synced from server")
                            Return False
                        End If
                        If apiKey = "" Then
                            post_websync_log("Error", "Cloud configuration", "Api key encryption failed.  Please check RaySubscribSOLBENIA.dll availability And registered it properly.")
                            Return False
                        End If

                        mode = "unsync"
                        log.Info("unsync scope")

                        For Each unsyncdb As clsdblist In dbList
                            ' This local conObj shadows the module field and connects to the
                            ' loop's database, so the bare name connect_patch_timestamp resolves
                            ' inside that database.
                            Dim conObj As New classConnection(unsyncdb.DBName)
                            Dim patchbeforets = conObj.GetValueFromTbl("select cpt_before_patch_ts from connect_patch_timestamp", True, Nothing, 30)
                            Dim patchaftertsp = conObj.GetValueFromTbl("select cpt_after_patch_ts from connect_patch_timestamp", True, Nothing, 30)
                            log.Info(String.Format("DbName : {0} before_patch_ts : {1} after_patch_ts : {2}", unsyncdb.DBName, patchbeforets, patchaftertsp))
                            PatchbeforeTsList.Add(unsyncdb.DBName, patchbeforets)
                            PatchafterTsList.Add(unsyncdb.DBName, patchaftertsp)
                            patchdbtimeStamp.Add(unsyncdb.DBName, patchbeforets)
                        Next
                        timestampList = patchdbtimeStamp
                        patchdbtimeStamp = Nothing
                        log.Info(PatchafterTsList.GetValues(baseDbName)(0).ToString())
                        ' Returning True here sends wsMain past its sync-only block straight to
                        ' backup generation in unsync mode.
                        Return True
                    Else
                        ' A True result from postDDLPatch ends this run; False falls through to
                        ' the final Return True.
                        If sealStsCls.postDDLPatch() Then
                            Return False
                        End If
                    End If

                ElseIf patchStatus = "COMPLETED" Then
                    ' After a completed cloud patch with leftover rows, the base database's
                    ' after-patch timestamp is compared with the server's last timestamp. When
                    ' they are equal, temp tables are dropped, the tracking tables are truncated
                    ' in every database, and mode is set back to sync.
                    If patchinprogress Then
                        For Each unsyncdb As clsdblist In dbList
                            Dim conObj As New classConnection(unsyncdb.DBName)
                            log.Info(unsyncdb.DBName)
                            Dim patchbeforets = conObj.GetValueFromTbl("select cpt_before_patch_ts from connect_patch_timestamp", True, Nothing, 30)
                            log.Info(patchbeforets)
                            Dim patchaftertsp = conObj.GetValueFromTbl("select cpt_after_patch_ts from connect_patch_timestamp", True, Nothing, 30)
                            log.Info(patchaftertsp)
                            PatchbeforeTsList.Add(unsyncdb.DBName, patchbeforets)
                            PatchafterTsList.Add(unsyncdb.DBName, patchaftertsp)

                        Next

                        log.Info("Connect server and get last timestamp....")
                        Dim tsMsg As KeyValuePair(Of Integer, String)
                        tsMsg = sealStsCls.getTimeSTamp("sync")
                        log.Info("get timestamp completed")

                        If tsMsg.Key <> 0 Then
                            log.Info("Operation failed")
                            log.Error("Error Code :" & tsMsg.Key)
                            log.Error("Error Desc :" & tsMsg.Value)
                            Return False
                        End If

                        tsMsg = Nothing

                        ' Needs baseDbName entries in both collections. A missing key makes
                        ' GetValues or Item return Nothing, and the exception handler then returns
                        ' False.
                        If PatchafterTsList.GetValues(baseDbName)(0).ToString() = timestampList.Item(baseDbName).ToString() Then
                            log.Info("Truncate scope")
                            For Each unsyncdb As clsdblist In dbList
                                ' doTruncateMeta runs first because it reads the temp table names
                                ' from CONNECT_PATCH_UPDATE_TABLES, which the following lines
                                ' truncate.
                                doTruncateMeta(unsyncdb.DBName)
                                conObj.ExecuteQry("truncate table " + unsyncdb.DBName + "..CONNECT_UNSYNCED_RECORDS", True, Nothing, 50000)
                                conObj.ExecuteQry("truncate table " + unsyncdb.DBName + "..CONNECT_PATCH_UPDATE_TABLES", True, Nothing, 50000)
                                conObj.ExecuteQry("truncate table " + unsyncdb.DBName + "..UPDATE_COLUMN_DETAILS", True, Nothing, 50000)
                                conObj.ExecuteQry("truncate table " + unsyncdb.DBName + "..CONNECT_PATCH_INSERT_TABLES", True, Nothing, 50000)
                            Next
                            mode = "sync"
                        End If
                    End If
                    ' Runs for every COMPLETED status. The lock table is cleared and pending
                    ' outbound headers are marked 'F', so checkLastchunkUploadSts, which looks
                    ' only for 'P', does not resume an upload begun before the patch.
                    conObj.ExecuteQry("TRUNCATE TABLE CONNECT_LOCK_STATUS", True, Nothing, 50000)
                    conObj.ExecuteQry("UPDATE WSYNC_OUTBOUND_HDR " & _
                                        " SET WOH_STATUS  ='F'" & _
                                        " WHERE WOH_STATUS = 'P'", True, Nothing, 50000)

                    log.Info("Truncate scope End")
                Else
                    log.Info("Unhandled patch status : " & patchStatus & ". So sync process stopped.")
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Return False
        Finally
            sealStsCls = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Resumes the newest outbound package left pending ('P'). Returns True when there is no such
    ''' package, or when its header has no unsent chunks (the header and details are deleted first).
    ''' After an upload attempt it returns Nothing, which converts to False, so wsMain ends the run
    ''' whether the resume succeeded or not. Exceptions also return False.
    ''' </summary>
    Public Function checkLastchunkUploadSts() As Boolean
        Dim sealStsCls As clsUpload
        Try
            sealStsCls = New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, mode)
            log.Info("Partial upload check")
            Dim unsyncedHdrTable As New DataTable
            Dim unsyncedDtlTable As New DataTable
            Dim doprocess As Boolean
            Dim bucketid As Integer
            Dim backupPath, unsyncHdrId, chunkPath, backupName As String
            Dim PartialFilesInfo As New Dictionary(Of String, Integer)


            unsyncedHdrTable = conObj.GetDataTable("SELECT TOP 1 WOH_ID,WOH_STATUS,WOH_TOTAL_PARTS,WOH_FILE_NAME,WOH_BUCKET_ID FROM WSYNC_OUTBOUND_HDR " & _
                          "WHERE WOH_STATUS = 'P' ORDER BY WOH_ID  DESC ", Nothing)

            If unsyncedHdrTable.Rows.Count <> 0 Then
                log.Info("Partial upload : Pending File Exists...")
                bucketid = unsyncedHdrTable.Rows(0)("WOH_BUCKET_ID")

                backupPath = unsyncedHdrTable.Rows(0)("WOH_FILE_NAME").ToString()
                log.Info("Partial upload : Unsync File Backup Path: " & backupPath)
                unsyncHdrId = unsyncedHdrTable.Rows(0)("WOH_ID").ToString()
                log.Info("Partial upload : Unsync Header Id: " & unsyncHdrId)

                ' Chunks not marked 'S' are the ones still to upload, newest first.
                unsyncedDtlTable = conObj.GetDataTable("select WOD_CHUNKFILE_NAME, WOD_CHUNKFILE_FULLPATH, WOD_sts from WSYNC_OUTBOUND_DTL " & _
                                         "where WOD_HDR_ID = " + unsyncHdrId + " and WOD_sts <> 'S'  order by WOD_ID desc", Nothing)

                log.Info("Partial upload : Fetching data from Detail Table for unsync header id " & unsyncHdrId)

                log.Info(backupPath.Replace("BackupPath", "ChunkPath").Split(".")(0))
                log.Info(Path.GetDirectoryName(backupPath) & "\" & Path.GetFileNameWithoutExtension(backupPath))
                ' Paths derive from the stored zip name: ...\BackupPath\run1.zip gives chunkPath
                ' ...\ChunkPath\run1 and backupName ...\BackupPath\run1. Replace changes every
                ' occurrence of BackupPath in the path.
                chunkPath = Path.GetDirectoryName(backupPath) & "\" & Path.GetFileNameWithoutExtension(backupPath)
                backupName = Path.GetDirectoryName(backupPath) & "\" & Path.GetFileNameWithoutExtension(backupPath)
                chunkPath = chunkPath.Replace("BackupPath", "ChunkPath")

                If unsyncedDtlTable.Rows.Count > 0 Then
                    Dim i = 0
                    For Each row As DataRow In unsyncedDtlTable.Rows
                        ' Keys are the full paths of the unsent chunks, passed to doUpload as the
                        ' partial file list; a duplicate path would make Dictionary.Add throw into
                        ' the handler.
                        PartialFilesInfo.Add(row("WOD_CHUNKFILE_FULLPATH").ToString(), i)
                    Next
                    log.Info("Unsync File Chunk Path: " & chunkPath)
                    log.Info("Initiating upload for " & backupPath)

                    ' A missing chunk folder counts as a failed resume.
                    If Directory.Exists(chunkPath) Then
                        doprocess = sealStsCls.doUpload(backupPath, chunkPath, backupName, "partial", PartialFilesInfo, bucketid, unsyncHdrId)
                    Else
                        doprocess = False
                    End If

                    If doprocess Then
                        log.Info("Partial upload : Last partial sync sycned successfully")
                    Else
                        log.Info("Partial upload : Last partial sync sycned failed and initiated fresh data generation")
                        ' Deleting the header and its details drops the package, so a fresh
                        ' generation takes place on a later run.
                        conObj.ExecuteQry("delete from WSYNC_OUTBOUND_HDR where WOH_ID = '" + unsyncHdrId + "'", True, Nothing, 30)
                        conObj.ExecuteQry("delete from WSYNC_OUTBOUND_DTL where WOD_HDR_ID = '" + unsyncHdrId + "'", True, Nothing, 30)
                    End If

                    Return Nothing
                Else
                    log.Info("Last partial sync sycned failed and initiated fresh data generation")
                    conObj.ExecuteQry("delete from WSYNC_OUTBOUND_HDR where WOH_ID = '" + unsyncHdrId + "'", True, Nothing, 30)
                    conObj.ExecuteQry("delete from WSYNC_OUTBOUND_DTL where WOD_HDR_ID = '" + unsyncHdrId + "'", True, Nothing, 30)
                End If
            End If
            Return True
        Catch ex As Exception
            log.Error(ex.Message, ex)
            Return False
        Finally
            sealStsCls = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Drives one sync pass. Each check that fails logs or records to websync_info and returns,
    ''' leaving the WEBSYNC_HISTORY row opened below without an end date; only a full pass sets
    ''' WH_ED_DT. Any unhandled exception is logged by the outer handler.
    ''' </summary>
    Sub wsMain()
        Dim getGUID As New solbeniaBlowFishEncFromLic
        log.Info("Operation started")
        Dim sLogId As Integer
        Dim sealStsCls As clsUpload
        Try
            log.Info(My.Application.Info.DirectoryPath & "\MainConfig.exe.config")
            Dim configFile As String = My.Application.Info.DirectoryPath & "\MainConfig.exe.config"
            ' Kept in the module field because ZipChunkFileSize is read from it after the backup
            ' is zipped.
            Config = System.Configuration.ConfigurationManager.OpenMappedMachineConfiguration(New System.Configuration.ConfigurationFileMap(configFile))
            dbList.Clear()
            solbenia_productName = Config.AppSettings.Settings("ProductName").Value
            Dim dbLayer As New dblistDataLayer(solbenia_productName)
            dbList = dbLayer.getdblist()
            baseDbName = dbLayer.basedbName
            ' Names carry the time only to the minute, so two passes started in the same minute
            ' share the same folders.
            BackupDirName = My.Application.Info.DirectoryPath & "\BackupPath\" & Format(Now, "dd_MM_yy_HH_mm")
            ChunkDirName = My.Application.Info.DirectoryPath & "\ChunkPath\" & Format(Now, "dd_MM_yy_HH_mm")
            log.Info("Initializing connection object....")
            ' Runs before the first classConnection is built.
            common_connection.initializeConnectionObject(solbenia_productName)
            conObj = New classConnection(baseDbName)

            Dim serverinfoobj As New serverinfo
            upgradeServerPath = serverinfoobj.getPath().upgradeURL
            webSyncServerPath = serverinfoobj.getPath().websyncURL
            env = serverinfoobj.getPath().env
            log.Info("UpgradeServer Path " & upgradeServerPath)
            log.Info("webSyncServerPath Path " & webSyncServerPath)
            log.Info("env " & env)
            log.Info("connection created....")

            If Not internetAvilabilty.IsInternetOn() Then
                log.Info("Internet is not available")
                post_websync_log("Error", "Internet check!", "Internet is not available")
                Return
            End If

            ' websync_last_sync_status is kept at one row, seeded with wls_isSuspended 0 when
            ' empty; a value of 1 halts every pass at this point.
            If conObj.GetValueFromTbl("select count(*) from websync_last_sync_status", True, Nothing, 30) = 0 Then
                conObj.ExecuteQry("insert into websync_last_sync_status(wls_isSuspended)  values(0)", True, Nothing, 30)
            End If

            If conObj.GetValueFromTbl("select wls_isSuspended from websync_last_sync_status", True, Nothing, 30) = 1 Then
                log.Info("Data generation is suspended due to Query execution failure. Find the details above.")
                Exit Sub
            End If

            log.Info("Reading customer info....")
            customerInfo()

            ' customerInfo may return before setting these. VB compares a Nothing string as equal
            ' to "", so an unset token or key also stops the pass here.
            If api_token = "" Then
                post_websync_log("Error", "Cloud configuration", "Api key not synced from server")
                Return
            End If
            If apiKey = "" Then
                post_websync_log("Error", "Cloud configuration", "Api key encryption failed.  Please check RaySubscribSOLBENIA.dll availability And registered it properly.")
                Return
            End If

            ' The history id is the current maximum plus one (1 on an empty table).
            sLogId = conObj.GetValueFromTbl("SELECT ISNULL(MAX(WH_ID),0)+1 FROM WEBSYNC_HISTORY", True, Nothing, 30)
            conObj.ExecuteQry("insert into WEBSYNC_HISTORY (WH_ID,WH_ST_DT)  values(" & sLogId & ",getdate())", True, Nothing, 30)

            sealStsCls = New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, mode)
            ' The restore timestamp update runs before the PDC check and before the sync steps
            ' that read CONNECT_FSTABLE_LIST.
            afterRestoreLastSyncTSUpdate()

            If Not checkPDCDone() Then Exit Sub

            For Each d As clsdblist In dbList
                ' table_row_count is emptied in every database at the start of each pass.
                conObj.ExecuteQry("truncate table " + d.DBName + "..table_row_count", True, Nothing, 30)
            Next


            log.Info("Delete old file execution initiated")
            delete_oldfiles()
            log.Info("Delete old file execution Completed")
            log.Info("purge_infotables initiated")
            purge_infotables()
            log.Info("purge_infotables Completed")


            Try

                For Each d As clsdblist In dbList
                    ' Two master databases are exempt from the restore check. A database already
                    ' flagged with localdbres = 1 stops the pass. Otherwise any
                    ' MED_REQUEST_PROCESS row with request id 101 is taken as a local restore: the
                    ' database is flagged in CONNECT_DB_LIST, the stop is recorded, and an error
                    ' is reported through the issue-posting call.
                    If d.DBName.Equals("DETrac_Master", StringComparison.CurrentCultureIgnoreCase) Or _
                        d.DBName.Equals("Alrelinmaster", StringComparison.CurrentCultureIgnoreCase) Then
                        Continue For
                    End If
                    If d.localdbres = 1 Then
                        log.Info("Websync process blocked due to system found that local db restoration has been done for " + d.DBName)
                        Return
                    End If
                    Dim localrestoreInfo As Long
                    localrestoreInfo = conObj.GetValueFromTbl("SELECT COUNT(MRP_REQUEST_ID) FROM " & d.DBName & "..MED_REQUEST_PROCESS WHERE MRP_REQUEST_ID = 101", True, Nothing, 30)
                    log.Info(String.Format("Local DB Restore Check : [MED_REQUEST_PROCESS 101 rows count] : {0} Database : {1}", localrestoreInfo, d.DBName))

                    If localrestoreInfo <> 0 Then
                        log.Info("Websync process blocked due to system found that local db restoration has been done for " + d.DBName)
                        conObj.ExecuteQry(String.Format("UPDATE CONNECT_DB_LIST SET LOCALDBRES=1 WHERE DB_NAME='{0}'", d.DBName), True, Nothing, 30)
                        post_websync_log("Error", "Local DB Restore Done !", "Data sync generation stopped as " + d.DBName + " is restored locally.")
                        Call New PostToCRM.PostIssuesToSAM(solbenia_productName, customerId, OrderNo, fndecript(skewcode, "YOUR_DECRYPT_KEY"), BaseproductVersion, common_connection.getLocalData("GFTSERVER", "LOCAL"), "516-04.0").postError("GoSecure Data sync generation process stopped due to " + d.DBName + " is restored locally", PostToCRM.PostIssuesToSAM.severity.Error_Message, PostToCRM.PostIssuesToSAM.priority.HIGH_Very, "PENDING CUSTOMER")
                        Return
                    End If
                Next

            Catch ex As Exception
                log.Error(ex.Message, ex)
                Return
            End Try

            ' CheckPostPatch may switch mode to unsync, which skips the partial-upload check and
            ' the timestamp fetch below.
            If Not CheckPostPatch() Then Return
            If mode = "sync" Then
                If Not checkLastchunkUploadSts() Then Return

                log.Info("Connect server and get last timestamp....")
                Dim tsMsg As KeyValuePair(Of Integer, String)
                tsMsg = sealStsCls.getTimeSTamp("sync")
                log.Info("get timestamp completed")

                If tsMsg.Key <> 0 Then
                    log.Info("Operation failed")
                    log.Error("Error Code :" & tsMsg.Key)
                    log.Error("Error Desc :" & tsMsg.Value)
                    Return
                End If
                ' Needs a baseDbName entry in timestampList after getTimeSTamp; its string value
                ' is converted to Long.
                firstSync = timestampList.GetValues(baseDbName)(0)
                ' A base timestamp of 0 marks every table list for full sync. Otherwise, rows
                ' whose CFL_LAST_FULL_SYNC_TS equals the server's timestamp for that database are
                ' cleared. With a server value of 500, a row holding 500 gets CFL_IS_FULL_SYNC 0
                ' and CFL_LAST_FULL_SYNC_TS 0, while a row holding 400 keeps its values.
                If firstSync = 0 Then
                    log.Info("Server returned base database last timestamp : 0. So All CONNECT_FSTABLE_LIST entries were marked for full sync")
                    Dim connObject As New classConnection(baseDbName)
                    For Each nkey In timestampList.Keys
                        connObject.ExecuteQry("UPDATE " & QuoteDbName(CStr(nkey)) & "..CONNECT_FSTABLE_LIST SET CFL_IS_FULL_SYNC = 1", True, Nothing, 30)
                    Next
                    connObject = Nothing
                    post_websync_log("Info", "First Sync!", "Please wait. Your first data sync is in progress.")
                Else
                    log.Info("Last timestamp being updated to CONNECT_FSTABLE_LIST")
                    Dim connObject As New classConnection(baseDbName)
                    For Each nkey In timestampList.Keys
                        connObject.ExecuteQry("UPDATE " & QuoteDbName(CStr(nkey)) & "..CONNECT_FSTABLE_LIST SET CFL_IS_FULL_SYNC = 0,CFL_LAST_FULL_SYNC_TS=0 " & _
                        "WHERE CFL_LAST_FULL_SYNC_TS = '" & Replace(CStr(timestampList.GetValues(nkey)(0)), "'", "''") & "'", True, Nothing, 30)
                    Next
                    connObject = Nothing
                End If
                sealStsCls.LastSyncDt()
            End If

            log.Info("Backup generation process started...")
            ' clsProcess generates the backup for the current mode; a False result records an
            ' error and ends the pass before any zip is made.
            Dim currentProcess As New clsProcess(mode)
            If currentProcess.doProcess Then
                Dim getZip As New clsZip
                ' The first zip attempt runs without the ZIP64 flag. Only an exception whose
                ' message mentions ZIP64 retries with it; any other error ends the pass.
                Try
                    getZip.doZip(BackupDirName, False)
                Catch ex As Exception
                    If ex.Message.ToUpper.Contains("ZIP64") Then
                        Try
                            getZip.doZip(BackupDirName, True)
                        Catch ex1 As Exception
                            log.Error(ex1.Message, ex1)
                            Return
                        End Try
                    Else
                        log.Error(ex.Message, ex)
                        Return
                    End If
                End Try
                ' Chunk size comes from ZipChunkFileSize in MainConfig.exe.config; a missing or
                ' non-numeric setting throws into the outer handler.
                Dim filesize As Long = CLng(Config.AppSettings.Settings("ZipChunkFileSize").Value)
                getZip.createChunuktheFiles(BackupDirName + ".zip", ChunkDirName, filesize)
                log.Info("Zip completed..... ")
                chunkUplpoad()
            Else
                post_websync_log("Error", "Data generation", "Please check the log For more information")
                Return
            End If
            ' Reached only after a full pass, so a missing WH_ED_DT marks a pass that stopped
            ' early.
            conObj.ExecuteQry("UPDATE WEBSYNC_HISTORY " & _
                              "Set WH_ED_DT= GETDATE() " & _
                              "WHERE WH_ID = " & sLogId, True, Nothing, 30)
            conObj = Nothing
            log.Info("Operation completed")
        Catch ex As Exception
            log.Error(ex.Message, ex)
        Finally
            sealStsCls = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Uploads this pass's zip in "regular" mode from ChunkDirName, creating the folder if absent.
    ''' A failed upload is recorded in websync_info and exceptions are only logged, so wsMain still
    ''' closes the history row.
    ''' </summary>
    Public Sub chunkUplpoad()
        Try

            Dim sealStsCls As New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, mode)
            log.Info("File upload process started")
            If Not IO.Directory.Exists(ChunkDirName) Then
                IO.Directory.CreateDirectory(ChunkDirName)
            End If
            sealStsCls = New clsUpload(solbenia_productName, customerId, apiKey, versionInfo, mode)
            If sealStsCls.doUpload(BackupDirName + ".zip", ChunkDirName, BackupDirName, "regular", Nothing, 0, 0) Then
                log.Info("Zip upload successful : " + BackupDirName + ".zip")
            Else
                post_websync_log("Error", "Data sync", "Last data sync Is incomplete. Please check the log For more info")
            End If

        Catch ex As Exception
            log.Error(ex.Message, ex)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Drops each temp table named in the given database's CONNECT_PATCH_UPDATE_TABLES. The loop
    ''' sits inside one Try, so the first failed DROP skips the remaining tables and is only logged.
    ''' </summary>
    Public Sub doTruncateMeta(_dbname As String)
        Try
            Dim dt_meta As New DataTable
            dt_meta = conObj.GetDataTable("Select cput_temp_table_name As meta from " & _dbname & "..CONNECT_PATCH_UPDATE_TABLES", Nothing)

            If dt_meta.Rows.Count > 0 Then
                For Each rows As DataRow In dt_meta.Rows
                    log.Info("Droping table " + rows("meta").ToString())
                    conObj.ExecuteQry("DROP TABLE " + _dbname + ".." + rows("meta").ToString(), True, Nothing, 30)
                Next
            End If
        Catch ex As Exception
            log.Error(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a name in brackets and doubles any closing bracket: my]db becomes [my]]db].
    ''' </summary>
    Private Function QuoteDbName(name As String) As String
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Posts sync_success for "S" and sync_failed for any other value to a local HTTP endpoint. A
    ''' non-OK status and exceptions are only logged.
    ''' </summary>
    Public Sub post_to_product_MDI(_sts As String)
        Try
            Dim bodyParam As String
            If _sts = "S" Then
                bodyParam = "sync_success"
            Else
                bodyParam = "sync_failed"
            End If
            Dim checkOnline = FormUpload.connectWebRequest("http://localhost:8778", "POST", bodyParam)
            If checkOnline.Key.StatusCode = Net.HttpStatusCode.OK Then
                log.Info("MDI notification")
            Else
                log.Info("MDI notification posting : " + checkOnline.Key.ToString())
            End If
        Catch ex As Exception
            log.Info(ex.Message, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes one row to websync_info on its own base-database connection. Each argument has its
    ''' single quotes doubled, so can't becomes can''t inside the SQL literal. Errors are only
    ''' logged, so callers never see a failure here.
    ''' </summary>
    Public Sub post_websync_log(severity As String, operation As String, message As String, Optional errNo As String = "", Optional errDesc As String = "")
        Try
            Dim conObj As New classConnection(baseDbName)
            Const insQuery As String = "insert into websync_info (wi_date,wi_type,wi_operation,wi_message,wi_errNo,wi_errDesc) " _
                & "values (getdate(),'{0}','{1}','{2}','{3}','{4}')"
            conObj.ExecuteQry(String.Format(insQuery, Replace(severity, "'", "''"), Replace(operation, "'", "''"), Replace(message, "'", "''"), Replace(errNo, "'", "''"), Replace(errDesc, "'", "''")), True, Nothing, 30)
        Catch ex As Exception
            log.Error(ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the folders of the two newest outbound headers whose woh_file_deleted is 'A' and
    ''' removes every other run folder, its zip and its matching ChunkPath folder, then marks that
    ''' header 'D'. When no header is 'A', the whole BackupPath and ChunkPath trees are deleted.
    ''' </summary>
    Public Sub delete_oldfiles()

        Dim dt As New DataTable
        Dim conObject As New classConnection(baseDbName)
        Dim qry As String
        Dim doNotDelfiles As New List(Of String)
        doNotDelfiles.Clear()
        Try
            Dim backupPath As String = My.Application.Info.DirectoryPath & "\BackupPath\"
            Dim chunkPath As String = My.Application.Info.DirectoryPath & "\ChunkPath\"

            qry = "select top 2 woh_id,woh_file_name  from WSYNC_OUTBOUND_HDR where woh_file_deleted in ('A') " +
                  "order by woh_id desc"
            dt = conObject.GetDataTable(qry, Nothing)
            If dt.Rows.Count <> 0 Then
                For i = 0 To dt.Rows.Count - 1
                    doNotDelfiles.Add(dt.Rows(i)("woh_file_name").ToString())
                Next
                If Directory.Exists(backupPath) Then
                    For Each oldfiles In Directory.GetDirectories(backupPath)
                        ' woh_file_name must equal the folder path plus .zip exactly, because
                        ' List.Contains compares case-sensitively. Only folders are enumerated, so
                        ' a zip without a folder is left in place.
                        If Not doNotDelfiles.Contains(oldfiles + ".zip") Then
                            ' The Try for each folder lets a failed delete skip only that folder.
                            Try
                                If File.Exists(oldfiles + ".zip") Then
                                    File.Delete(oldfiles + ".zip")
                                    log.Info("File Deleted - " + oldfiles + ".zip")
                                End If

                                If Directory.Exists(oldfiles) Then
                                    Directory.Delete(oldfiles, True)
                                    log.Info("Directory Deleted - " + oldfiles)
                                End If

                                Dim chunkdir As String = chunkPath + Path.GetFileName(oldfiles)
                                If Directory.Exists(chunkdir) Then
                                    Directory.Delete(chunkdir, True)
                                    log.Info("Directory Deleted - " + chunkdir)
                                End If
                                qry = "UPDATE WSYNC_OUTBOUND_HDR SET WOH_FILE_DELETED='D' WHERE WOH_FILE_NAME LIKE ('" + Replace(oldfiles + ".zip", "'", "''") + "')"
                                conObject.ExecuteQry(qry, True, Nothing, 30)
                            Catch ex As Exception
                                log.Error("old file delete scope : " + ex.Message)
                            End Try
                        End If
                    Next
                End If
            Else
                log.Info("in lese scope")
                If Directory.Exists(backupPath) Then
                    Directory.Delete(backupPath, True)
                End If
                If Directory.Exists(chunkPath) Then
                    Directory.Delete(chunkPath, True)
                End If
            End If
        Catch ex As Exception
            log.Error("delete_oldfiles_NEW : " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Runs the three purges in order: the detail purge relies on the header purge having run
    ''' first.
    ''' </summary>
    Public Sub purge_infotables()
        Dim conObject As classConnection
        Try
            conObject = New classConnection(baseDbName)
            conObject.ExecuteQry(purge_WSYNC_OUTBOUND_HDR, True, Nothing, 30)
            conObject.ExecuteQry(purge_WSYNC_OUTBOUND_DTL, True, Nothing, 30)
            conObject.ExecuteQry(purge_WEBSYNC_INFO, True, Nothing, 30)
        Catch ex As Exception
            log.Error("purge_infotables : " + ex.ToString())
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads customer identity and credentials into module fields. api_token comes from the addon
    ''' key through getBlowFishValue with "D". apiKey comes from a JSON of user, token and product
    ''' passed with "E" and env. versionInfo is a JSON of the db and app versions. An empty addon
    ''' key returns before any field is set; with no default shop row only api_token is set. Errors
    ''' log the stack trace only.
    ''' </summary>
    Public Sub customerInfo()
        Dim dt As DataTable
        Try
            dt = conObj.GetDataTable("SELECT MSM_CUSTOMERID ,MSM_RCVER,MSM_SCHEMA_VERSION,MSM_RAD_LIC_NO,MSM_PROD_CODE FROM MED_SHOP_MAST WHERE MSM_DEFAULT=1", Nothing)
            Dim apptoken As String = conObj.GetValueFromTbl("SELECT ADDON_APIKEY FROM MED_ADDON_LIC_MAST WHERE ADDON_PROD_CODE=706", True, Nothing, 30)
            If apptoken = "" Then
                log.Info("Addon not synced and API key is not found")
                Return
            End If
            api_token = solbeniaBlowFishEncFromLic.getBlowFishValue("D", apptoken, "")
            If dt.Rows.Count <> 0 Then
                customerId = dt.Rows(0)("MSM_CUSTOMERID")
                OrderNo = dt.Rows(0)("MSM_RAD_LIC_NO")
                skewcode = dt.Rows(0)("MSM_PROD_CODE")
                ' The version format depends on the product name; a name matching none of the
                ' three branches leaves BaseproductVersion unchanged.
                If solbenia_productName.ToUpper = "RPOS7" Then
                    BaseproductVersion = "7.0.0.RC" & dt.Rows(0)("MSM_RCVER").ToString()
                ElseIf solbenia_productName.ToUpper = "RPOS6" Then
                    Dim splits() As String = Split(dt.Rows(0)("MSM_RCVER").ToString(), ".")
                    If splits.Length = 1 Then
                        BaseproductVersion = splits(0).ToString().Insert(1, ".").Insert(3, ".").Insert(5, ".")
                    Else
                        BaseproductVersion = splits(0).ToString().Insert(1, ".").Insert(3, ".").Insert(5, ".") & "_" & splits(1).ToString()
                    End If
                ElseIf solbenia_productName.ToUpper = "DE6" Then
                    BaseproductVersion = dt.Rows(0)("MSM_RCVER").ToString()
                End If
                log.Info(BaseproductVersion)
                ' Builds {"user": customerId, "apiToken": api_token, "product": product name} as
                ' text before it is passed to getBlowFishValue.
                Dim apiKeyString As String = New JObject(
                    New JProperty("user", customerId),
                    New JProperty("apiToken", api_token),
                    New JProperty("product", solbenia_productName)).ToString()
                apiKey = solbeniaBlowFishEncFromLic.getBlowFishValue("E", apiKeyString, env)
                log.Info("Environment :" & env)
                Try
                    ' Serializes to {"moduleVersion":[{"name":"db","version":schema
                    ' version},{"name":"app","version":BaseproductVersion}]}.
                    versionInfo = JsonConvert.SerializeObject(New With {
                        .moduleVersion = New List(Of ModuleVersion) From {
                        New ModuleVersion("db", dt.Rows(0)("MSM_SCHEMA_VERSION").ToString()),
                        New ModuleVersion("app", BaseproductVersion)}})
                Finally
                End Try

            Else
                log.Info("Could not read the Customer information.")
            End If
        Catch ex As Exception
            log.Error(ex.StackTrace)
        Finally
            dt = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Appends a dated block to logs\&lt;assembly&gt;_log.txt under the application base directory,
    ''' creating the folder when needed. With isError it adds the form and method names and, when
    ''' showAlert.exe exists there, launches it with the quoted message and quoted assembly name.
    ''' Any failure is shown in a message box instead.
    ''' </summary>
    Public Sub WriteErrorLog(Msg As String, Optional ByVal isError As Boolean = False, Optional ByVal Formname As String = "",
                                Optional ByVal methodname As String = "", Optional stoprun As Boolean = False)
        Try
            Dim strAssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name
            Dim errlogPath As String = System.AppDomain.CurrentDomain.BaseDirectory & "\logs\" & strAssemblyName & "_log.txt"
            If Not (System.IO.Directory.Exists(Path.GetDirectoryName(errlogPath))) Then
                System.IO.Directory.CreateDirectory(Path.GetDirectoryName(errlogPath))
            End If
            Using sw As System.IO.StreamWriter = New System.IO.StreamWriter(System.IO.File.Open(errlogPath, System.IO.FileMode.Append, FileAccess.Write))
                Dim log As New System.Text.StringBuilder
                log.AppendLine("Date : " & My.Computer.Clock.LocalTime.ToString)
                If (isError) Then
                    log.AppendLine("Form/Module :" & Formname & vbCrLf & "Procedure/Function : " & methodname)
                End If
                log.AppendLine(Msg)
                log.AppendLine("*********************************************************")
                log.AppendLine()
                sw.WriteLine(log.ToString())
            End Using
            If (isError AndAlso System.IO.File.Exists(System.AppDomain.CurrentDomain.BaseDirectory & "\showAlert.exe")) Then
                Msg = """" & Msg & """"
                strAssemblyName = """" & strAssemblyName & """"

                Shell("""" & System.AppDomain.CurrentDomain.BaseDirectory & "\showAlert.exe"" " & Msg & " " & strAssemblyName & " 1 1")
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbCrLf & Msg)
        End Try
    End Sub

End Module
