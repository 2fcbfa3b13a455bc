' Exports SQL Server tables to CSV files for each database key in a sync run, in either "sync" or
' "unsync" mode chosen at construction. doProcess walks the keys in timestampList. For each key,
' post_BackupInfo first rewrites the DB_BACKUP_INFO property rows with the timestamp range, and
' also BACKUP_INFO for the base database. A snapshot transaction is then opened, the table list
' from VU_CONNECT_TABLE_LIST is read in order, and each table's query is handed to
' ExportTableAsCSV. ExportTableAsCSV looks up column names and types, streams the rows through
' clsCSVGenerator, and on failure rolls back the shared transaction, so the first failed table
' ends the run with False.
Imports System.IO
Imports log4net
Imports Newtonsoft.Json.Linq
Public Class clsProcess
    Dim csTimeStamp As Long
    Dim tracTimeStamp As Long
    Dim auditTimeStamp As Long
    Dim backupType As Short
    Dim mode As String
    Shared ReadOnly log As ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' mode is only ever compared with "sync" and "unsync"; it decides both how post_BackupInfo
    ''' finds the upper timestamp and how doProcess filters each table's rows.
    ''' </summary>
    Sub New(ByVal _mode As String)

        Try
            mode = _mode

        Catch ex As Exception
            log.Error(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the property rows describing one key's export before doProcess opens its snapshot
    ''' and reads TOTS back. FROMTS is the first value timestampList holds for the key, and TOTS is
    ''' the upper bound: a stored 1000 and a MIN_ACTIVE_ROWVERSION of 1500 give FROMTS 1000 and TOTS
    ''' 1499. Returns False, which stops doProcess, on a zero bound in sync mode, on a base database
    ''' with no default MED_SHOP_MAST row, or on any exception.
    ''' </summary>
    Private Function post_BackupInfo(ByVal key As String) As Boolean
        Try
            log.Info(timestampList.Count)
            log.Info(key)
            Dim conNov As New classConnection(key)
            Dim format = "HH:mm:ss"
            Dim maxts As Long
            Dim dicBackupInfo As New Dictionary(Of String, String)

            If mode = "sync" Then
                ' MIN_ACTIVE_ROWVERSION minus one is the highest rowversion below every still-open
                ' transaction; a result of 0 ends the whole run before anything is exported.
                maxts = CLng(conNov.GetValueFromTbl("SELECT MIN_ACTIVE_ROWVERSION()-cast(1 as bigint)", True, Nothing, 30))
                If maxts = 0 Then

                    Return False
                End If
            ElseIf mode = "unsync" Then
                ' In unsync mode the bound is not read from the database but taken as the first
                ' value PatchafterTsList holds for the key.
                maxts = CLng(PatchafterTsList.GetValues(key)(0))
            End If

            log.Info(String.Format("toTimeStamp : {0}", maxts))
            Dim dt As DataTable = New DataTable
            Dim vesrion As String = ""
            Dim prductCode As String = ""
            ' Only the base database supplies version and product code; for other keys both stay
            ' empty and are never written.
            If key.ToString.ToLower = baseDbName.ToLower Then
                dt = conNov.GetDataTable("SELECT MSM_RCVER,MSM_BASE_PRDCODE FROM MED_SHOP_MAST WHERE MSM_DEFAULT=1", Nothing)
                If (dt.Rows.Count <> 0) Then
                    vesrion = dt.Rows(0)("MSM_RCVER")
                    ' The product code is MSM_BASE_PRDCODE passed through getBlowFishValue with
                    ' "D", keeping only the first six characters of the result.
                    prductCode = Left(solbeniaBlowFishEncFromLic.getBlowFishValue("D", dt.Rows(0)("MSM_BASE_PRDCODE"), "").ToString(), 6)
                Else
                    Return False
                End If
            End If

            Dim _tsValues As String() = timestampList.GetValues(key)
            dicBackupInfo.Add("BASE_SCHEMA", key)
            dicBackupInfo.Add("FROMTS", _tsValues(0))
            dicBackupInfo.Add("TOTS", maxts)
            ' Truncating first leaves exactly the three rows below after each run; single quotes
            ' are doubled because values are embedded in literal SQL text.
            conNov.ExecuteQry("Truncate table DB_BACKUP_INFO", True, Nothing, 30)
            For Each keyvalue As KeyValuePair(Of String, String) In dicBackupInfo

                conNov.ExecuteQry("INSERT INTO DB_BACKUP_INFO (PROP_NAME,PROP_VALUE) VALUES('" + keyvalue.Key.Replace("'", "''") + "','" + keyvalue.Value.Replace("'", "''") + "')", True, Nothing, 30)
            Next
            Dim sqlVersion As String = conNov.GetValueFromTbl("select @@VERSION", True, Nothing, 30)

            If key.ToString.ToLower = baseDbName.ToLower Then
                Dim backupInfo As New Dictionary(Of String, String)
                ' Times are written as day, three-letter month, year and 24-hour clock: day 5 of
                ' month 3 at 14:07:09 gives "5-Mar-", then the year and " 14:07:09". The day is
                ' not zero-padded, and each entry reads Now separately.
                backupInfo.Add("BACKUP_SCHEDULE_TIME", String.Concat(Now.Day, "-", MonthConvertor(Date.Now.Month), "-", Now.Year, " ", Now.ToString(format)))
                backupInfo.Add("BACKUP_START_TIME", String.Concat(Now.Day, "-", MonthConvertor(Date.Now.Month), "-", Now.Year, " ", Now.ToString(format)))
                backupInfo.Add("DATA_START_TIME", String.Concat(Now.Day, "-", MonthConvertor(Date.Now.Month), "-", Now.Year, " ", Now.ToString(format)))
                backupInfo.Add("DATA_END_TIME", String.Concat(Now.Day, "-", MonthConvertor(Date.Now.Month), "-", Now.Year, " ", Now.ToString(format)))
                backupInfo.Add("BKP_TYPE", "PERIOD")
                backupInfo.Add("SENT_TYPE", "SCHEDULED")
                backupInfo.Add("SQL_VERSION", sqlVersion)
                Dim oJObject = New JObject(
             New JProperty("moduleVersion",
               New JArray(
                         New JObject(
                     New JProperty("name", solbenia_productName),
                     New JProperty("version", vesrion))
                     )
              ))

                backupInfo.Add("PRODUCT_VERSION", versionInfo)
                backupInfo.Add("PRODUCT_CODE", prductCode)
                ' BACKUP_INFO is rebuilt the same way, and doProcess later writes it to
                ' backup_info.csv directly under BackupDirName.
                conNov.ExecuteQry("Truncate table BACKUP_INFO", True, Nothing, 30)
                For Each keyvalue As KeyValuePair(Of String, String) In backupInfo

                    conNov.ExecuteQry("INSERT INTO BACKUP_INFO (PROP_NAME,PROP_VALUE) VALUES('" + keyvalue.Key.Replace("'", "''") + "','" + keyvalue.Value.Replace("'", "''") + "')", True, Nothing, 30)
                Next
            End If
            Return True
        Catch ex As Exception
            log.Error(ex.Message)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Maps 1 to "Jan" through 12 to "Dec"; any other number matches no Case and returns Nothing.
    ''' </summary>
    Shared Function MonthConvertor(ByVal number As Integer) As String
        Dim monthOfYear As String

        Select Case number
            Case 1
                monthOfYear = "Jan"
            Case 2
                monthOfYear = "Feb"
            Case 3
                monthOfYear = "Mar"
            Case 4
                monthOfYear = "Apr"
            Case 5
                monthOfYear = "May"
            Case 6
                monthOfYear = "Jun"
            Case 7
                monthOfYear = "Jul"
            Case 8
                monthOfYear = "Aug"
            Case 9
                monthOfYear = "Sep"
            Case 10
                monthOfYear = "Oct"
            Case 11
                monthOfYear = "Nov"
            Case 12
                monthOfYear = "Dec"

        End Select

        Return monthOfYear
    End Function

    ''' <summary>
    ''' Returns True only when every key's tables were exported and its transaction committed. Each
    ''' key commits inside the loop, so keys finished before a failure keep their committed work and
    ''' files. sealtimestampList is cleared first and then receives each key's TOTS as that key
    ''' starts exporting.
    ''' </summary>
    Function doProcess() As Boolean
        Dim mainTRans As SqlClient.SqlTransaction = Nothing
        Dim _tablesDt As DataTable = New DataTable
        Dim nv As New Collections.Specialized.NameValueCollection

        Try
            Main.sealtimestampList.Clear()
            Dim sw As Stopwatch = New Stopwatch
            sw.Start()
            log.Info("Reading all tables and generating csv files.....")

            For Each k In timestampList.Keys
                If post_BackupInfo(k) = False Then
                    Return False
                End If

                Dim _toTimeStamp = timestampList.GetValues(k)
                Dim conNov As New classConnection(k)

                ' Snapshot isolation makes every read for this key see one point in time, so the
                ' CSV files and row counts agree with each other. The database must allow snapshot
                ' isolation for these reads to run.
                mainTRans = conNov.SQLCONN.BeginTransaction(System.Data.IsolationLevel.Snapshot, "snapshot_integration")
                Dim _tableBackupInfo As New DataTable
                ' TOTS is read through the new transaction and so is the value post_BackupInfo
                ' just wrote; that call has to come before this one.
                Dim _exportDBBackupInfo = conNov.GetValueFromTbl("SELECT PROP_VALUE FROM DB_BACKUP_INFO WHERE PROP_NAME='TOTS'", True, mainTRans, 30)

                Dim _pgenPath As String = BackupDirName & "\" & k

                If Not Directory.Exists(_pgenPath) Then

                    Directory.CreateDirectory(_pgenPath)

                End If
                ' Tables are exported in CTL_TABLEORDER. A missing timestamp column becomes an
                ' empty string, IS_FULL_SYNC defaults to 0 and CFL_IS_FOR_FIRST_SYNC defaults to
                ' 1.
                _tablesDt = conNov.GetDataTable("SELECT CTL_TABLENAME AS NAME,ISNULL(CTL_TIMESTAMP_COL,'') AS COLUMNNAME,CTL_IS_INDEX,CTL_IS_DYNAMIC_TABLE,CTL_AUTO_ID_COL,isnull(IS_FULL_SYNC,0) as IS_FULL_SYNC,isnull(CFL_IS_FOR_FIRST_SYNC,1) as CFL_IS_FOR_FIRST_SYNC FROM VU_CONNECT_TABLE_LIST  ORDER BY CTL_TABLEORDER", mainTRans)
                log.Info(_tablesDt.Rows.Count)
                If generateRowCount AndAlso Not Directory.Exists(_pgenPath + "\metadata") Then

                    Directory.CreateDirectory(_pgenPath + "\metadata")

                End If

                sealtimestampList.Add(k, _exportDBBackupInfo)
                For i = 0 To _tablesDt.Rows.Count - 1
                    Dim tName As String = _tablesDt.Rows(i)("NAME")
                    Dim _SelQuery As String
                    Dim _batchSql As List(Of String) = New List(Of String)
                    Dim coloumnname As String = _tablesDt.Rows(i)("COLUMNNAME")
                    Dim isFullSync As Integer = _tablesDt.Rows(i)("IS_FULL_SYNC")
                    Dim firstSync As Integer = _tablesDt.Rows(i)("CFL_IS_FOR_FIRST_SYNC")
                    Dim autoid As String = _tablesDt.Rows(i)("CTL_AUTO_ID_COL")
                    Dim index As String = ""
                    Dim isIndex As Integer = Integer.Parse(_tablesDt.Rows(i)("CTL_IS_INDEX").ToString())
                    Dim _dbTableName As String = _tablesDt.Rows(i)("Name")
                    ' In sync mode, when Main.firstSync is 0 and the table's first-sync flag is 0,
                    ' the full-sync flag is cleared so the table is filtered by timestamp instead.
                    If mode = "sync" AndAlso Main.firstSync = 0L And firstSync = 0 Then
                        isFullSync = 0

                    End If
                    If isIndex = 1 Then
                        index = " index(IDX_HQ_TIMESTAMP) "

                    End If

                    Dim GenSql = ""
                    ' Full selects cover tables with no timestamp column, full-sync tables and
                    ' db_backup_info itself. In sync mode, rows at or above the key's stored
                    ' timestamp are taken: a stored 1000 gives "where col >= cast(cast(1000 as
                    ' bigint) as timestamp)". The IDX_HQ_TIMESTAMP hint is added only when
                    ' CTL_IS_INDEX is 1.
                    If coloumnname = "" Or isFullSync = 1 Or _dbTableName.ToLower = "db_backup_info" Then
                        GenSql = "select * from " + _dbTableName
                    ElseIf mode = "sync" Then
                        GenSql = "select * from " + _dbTableName & IIf(isIndex = 1, " with (" + index + ") ", "") & " where " & coloumnname & " >= cast(cast(" & _toTimeStamp(0) & " as bigint) as timestamp) "
                    ElseIf mode = "unsync" Then
                        ' Unsync takes rows whose auto-id is listed for this table in
                        ' connect_unsynced_records, or lies above CPIT_MAX_AUTOID and up to
                        ' CPIT_AFTER_PATCH_AUTOID; with 500 and 520 that is ids 501 to 520.
                        GenSql = "select " + _dbTableName + ".* from " + _dbTableName + " where " + _dbTableName + "." + autoid + " in ( select cur_tabletsid from connect_unsynced_records where cur_tablename = '" + _dbTableName + "') or ( (" + _dbTableName + "." + autoid + " >  (select top 1 CPIT_MAX_AUTOID from CONNECT_PATCH_INSERT_TABLES where CPIT_TABLE_NAME='" + _dbTableName + "'  ) and (" + _dbTableName + "." + autoid + " <=  (select top 1 CPIT_AFTER_PATCH_AUTOID from CONNECT_PATCH_INSERT_TABLES where CPIT_TABLE_NAME='" + _dbTableName + "'  )) ))"
                    End If

                    ' A False here means ExportTableAsCSV has already rolled back the transaction,
                    ' so returning leaves nothing open for this key.
                    If Not ExportTableAsCSV(GenSql, _dbTableName, mainTRans, conNov, _pgenPath + "\" + _dbTableName + ".csv") Then
                        Return False
                    End If

                    If generateRowCount Then

                        ' Counts are inserted inside the snapshot transaction, so they describe
                        ' the same view as the export and are discarded if a later table rolls
                        ' back.
                        Dim _rowcount As Long = conNov.GetValueFromTbl("select count(" + autoid + ") from " + _dbTableName, True, mainTRans, 30)
                        conNov.ExecuteQry("insert into table_row_count(table_name,records) values('" + _dbTableName + "'," & _rowcount & ")", True, mainTRans, 30)
                    End If


                Next
                ' table_row_count is exported last, into the metadata folder, once every table's
                ' count has been added.
                If generateRowCount Then
                    Dim GenSql As String = "Select * from table_row_count"

                    If Not ExportTableAsCSV(GenSql, "table_row_count", mainTRans, conNov, _pgenPath + "\metadata\table_row_count.csv") Then
                        Return False
                    End If
                End If
                ' Column names and types of BACKUP_INFO, with identity columns marked, tell
                ' clsCSVGenerator how to write backup_info.csv.
                Dim getColumnQry = "SELECT A.NAME AS COLUMNNAME,CASE WHEN A.IS_IDENTITY=1 THEN B.NAME +' IDENTITY' ELSE B.NAME END  AS DTYPE FROM SYS.COLUMNS A INNER JOIN SYS.TYPES B ON A.USER_TYPE_ID=B.USER_TYPE_ID WHERE OBJECT_ID = (SELECT OBJECT_ID FROM SYS.TABLES WHERE NAME ='BACKUP_INFO') ORDER BY COLUMN_ID"

                Dim _colDt As DataTable = conNov.GetDataTable(getColumnQry, mainTRans)

                If k.ToString.ToLower = baseDbName.ToLower Then
                    ' Only the base database writes backup_info.csv, and it lands in BackupDirName
                    ' itself rather than in the key's folder.
                    Dim _dr1 As SqlClient.SqlDataReader = conNov.GetDatareader("SELECT * from backup_info", mainTRans, 30, "")
                    Dim c2 As New clsCSVGenerator(_dr1, _colDt, BackupDirName + "\backup_info.csv")
                    c2.doProcess()
                    _dr1 = Nothing
                End If


                If mode = "unsync" Then


                    ' In unsync mode, each temp table listed in CONNECT_PATCH_UPDATE_TABLES is
                    ' exported under its real table name into the updates folder; _tablesDt is
                    ' reused to hold this list.
                    _tablesDt = conNov.GetDataTable("SELECT CPUT_TEMP_TABLE_NAME,CPUT_TABLE_NAME FROM CONNECT_PATCH_UPDATE_TABLES", mainTRans)
                    log.Info(_tablesDt.Rows.Count)

                    For i = 0 To _tablesDt.Rows.Count - 1
                        Dim newTableName As String = _tablesDt.Rows(i)("CPUT_TEMP_TABLE_NAME")
                        Dim actualTableName As String = _tablesDt.Rows(i)("CPUT_TABLE_NAME")
                        Dim GenSql = "select * from " + newTableName
                        If Not Directory.Exists(_pgenPath + "\updates") Then

                            Directory.CreateDirectory(_pgenPath + "\updates")

                        End If

                        If Not ExportTableAsCSV(GenSql, newTableName, mainTRans, conNov, _pgenPath + "\updates\" + actualTableName + ".csv") Then
                            Return False
                        End If
                    Next
                End If
                ' After Commit the transaction's Connection becomes Nothing, which lets the Catch
                ' below tell a finished transaction from a live one.
                If mainTRans IsNot Nothing Then
                    mainTRans.Commit()
                End If
            Next


            sw.Stop()
            log.Info("Over all Time taken for Generate Masters : " + (sw.ElapsedMilliseconds / 1000).ToString())
            Return True

        Catch ex As Exception
            ' Only a transaction still tied to a connection is rolled back; one already committed,
            ' or rolled back by ExportTableAsCSV, is left alone.
            If mainTRans IsNot Nothing AndAlso mainTRans.Connection IsNot Nothing Then
                mainTRans.Rollback()

            End If
            log.Error(ex.Message)
            Return False

        Finally
            _tablesDt = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Writes the rows of GenSql to ExpFilePath; tablename is used to look up column names and
    ''' types in sys.columns and for log text. Every path that returns False after the lookup first
    ''' rolls back the caller's transaction, so the caller must stop using it. An empty result
    ''' writes no file and still returns True.
    ''' </summary>
    Function ExportTableAsCSV(ByVal GenSql As String, ByVal tablename As String, ByRef _tans As SqlClient.SqlTransaction, ByRef _exportCon As classConnection, ByVal ExpFilePath As String) As Boolean
        Dim _dt As DataTable = New DataTable
        Dim _colQry = "Select A.NAME As COLUMNNAME,Case When a.is_identity=1 Then B.NAME +' identity' else B.NAME end  AS DTYPE FROM SYS.COLUMNS A INNER JOIN SYS.TYPES B ON A.user_type_id=B.user_type_id WHERE OBJECT_ID = (SELECT OBJECT_ID FROM SYS.TABLES WHERE NAME ='" + tablename.Replace("'", "''") + "') order by column_id"
        _dt = _exportCon.GetDataTable(_colQry, _tans)

        ' A Nothing column table means the lookup itself failed; that case is also reported to the
        ' websync log.
        If _dt Is Nothing Then
            If _tans IsNot Nothing Then
                _tans.Rollback()

            End If

            post_websync_log("Error", "Data generation", "Database is having issue [column selection failed].  Please verify the log.", "", "")
            Return False
        Else
            ' A table absent from sys.tables rolls back and returns False, and doProcess stops.
            If _dt.Rows.Count = 0 Then
                If _tans IsNot Nothing Then
                    _tans.Rollback()
                End If

                log.Info("TableName : " + tablename + " not available .")
                Return False
            End If

        End If


        log.Info(GenSql)


        Dim dr As SqlClient.SqlDataReader
        Dim _msg As String = ""
        Try
            ' Runs the query with a 50000 timeout through the shared transaction; when no reader
            ' comes back, the text left in _msg decides what happens next.
            dr = _exportCon.GetDatareader(GenSql, _tans, 50000, _msg)

            If dr Is Nothing Then

                ' These error phrases are treated as a broken query: sync is marked suspended with
                ' last status F in the base database, the product is sent "F", and a critical
                ' issue is posted. The status updates pass no transaction, so they are not undone
                ' by the rollback.
                If _msg.ToLower.Contains("a severe error occurred on the current command") Or
                   _msg.ToLower.Contains("does not exist") Or
                   _msg.ToLower.Contains("invalid column name") Or
                   _msg.ToLower.Contains("incorrect") Or
                   _msg.ToLower.Contains("conversion from data type") Then

                    If _tans IsNot Nothing Then
                        _tans.Rollback()

                    End If
                    _exportCon.ExecuteQry("update " + baseDbName + "..websync_last_sync_status set wls_isSuspended=1", True, Nothing, 30)
                    _exportCon.ExecuteQry("UPDATE " + baseDbName + "..WEBSYNC_LAST_SYNC_STATUS SET WLS_LASTSYNC_STS='F'", True, Nothing, 30)
                    post_to_product_MDI("F")
                    Dim postErrorObj = New PostToCRM.PostIssuesToSAM(solbenia_productName, customerId, OrderNo, fndecript(skewcode, "DECRYPTION_KEY_PLACEHOLDER"), BaseproductVersion, common_connection.getLocalData("GFTSERVER", "LOCAL"), "516-04.0")
                    postErrorObj.postError("Issue while executing query!. Problemtic Query : " + GenSql, PostToCRM.PostIssuesToSAM.severity.critical, PostToCRM.PostIssuesToSAM.priority.low, "PENDING DEVELOPER")

                    Return False
                End If
            End If

            ' With rows present, clsCSVGenerator streams the reader into the file using the
            ' looked-up column types; if it fails, the reader is closed and the transaction rolled
            ' back.
            If dr.HasRows Then
                Dim sw As Stopwatch = New Stopwatch
                sw.Start()
                Dim c As New clsCSVGenerator(dr, _dt, ExpFilePath)
                If Not c.doProcess() Then
                    dr.Close()
                    If _tans IsNot Nothing Then
                        _tans.Rollback()
                    End If
                    Return False
                End If
                sw.Stop()
                log.Info("Time taken : " + tablename + " : " + (sw.ElapsedMilliseconds / 1000).ToString())
                sw = Nothing
                dr.Close()
                Return True
            Else
                Try
                    ' An empty result is still read to the end, so an error the server raises
                    ' while producing it surfaces here. Such an error is handled as a consistency
                    ' issue and suspends sync just like a broken query.
                    While (dr.Read())
                    End While
                    log.Info("TableName : " + tablename + "No records : ")
                    dr.Close()
                    Return True
                Catch ex As Exception
                    If _tans IsNot Nothing Then
                        _tans.Rollback()

                    End If
                    log.Info("constrain error occurred: " + tablename + " Exception : " + ex.ToString)
                    _exportCon.ExecuteQry("update " + baseDbName + "..websync_last_sync_status set wls_isSuspended=1", True, Nothing, 30)
                    _exportCon.ExecuteQry("UPDATE " + baseDbName + "..WEBSYNC_LAST_SYNC_STATUS SET WLS_LASTSYNC_STS='F'", True, Nothing, 30)
                    post_to_product_MDI("F")
                    post_websync_log("Error", "Data generation", "Database is having consistency issue. So sync marked as suspended mode. Please verify the same.", "", "")
                    Dim postErrorObj = New PostToCRM.PostIssuesToSAM(solbenia_productName, customerId, OrderNo, fndecript(skewcode, "DECRYPTION_KEY_PLACEHOLDER"), BaseproductVersion, common_connection.getLocalData("GFTSERVER", "LOCAL"), "516-04.0")
                    postErrorObj.postError("Database is having consistency issue " + GenSql, PostToCRM.PostIssuesToSAM.severity.critical, PostToCRM.PostIssuesToSAM.priority.low, "PENDING DEVELOPER")
                    dr.Close()

                    Return False
                End Try

            End If
        Catch ex As Exception
            log.Error("TableName : " + tablename + " Exception : " + ex.ToString)
            ' Any other exception closes the reader if it is open and rolls back only a
            ' transaction that is still live.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            If _tans IsNot Nothing AndAlso _tans.Connection IsNot Nothing Then
                _tans.Rollback()
            End If
            Return False

        Finally
            dr = Nothing


        End Try

    End Function

End Class
