' Talks to two remote services for one product and customer. The first is a chunked-upload service
' that receives a file split into numbered parts. The second is an upgrade service that hands out
' patch locks, patch buckets and data-reset locks. doUpload drives the main path: it obtains a
' bucket, records header and detail rows in WSYNC_OUTBOUND_HDR and WSYNC_OUTBOUND_DTL, sends each
' part, and commits the bucket only when no part failed. The patch flow is ordered: RequestLock
' stores a lock in CONNECT_LOCK_STATUS, GetLockStatus polls it, and RequestForupload and
' postDDLPatch later read the version pair back from that table. Many methods return a
' KeyValuePair whose integer key is 0 on success, and shared state lives on Main (server paths,
' database list, timestamp list, connection).
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Net.Http
Imports System.Threading
Imports System.Collections.Specialized
Imports System.Security.Cryptography
Imports System.Reflection
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Diagnostics
Imports log4net


Public Class clsUpload
    ''' <summary>
    ''' One log4net logger for the class, named after the declaring type.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Product name, customer id and API token given to the constructor; the URLs built below embed
    ''' the first two, lowercasing the product, and the token goes with each request.
    ''' </summary>
    Private culd_prodname As String
    Private cuLd_customerId As String
    Private culd_ApiTokenKey As String
    ''' <summary>
    ''' The value "unsync" switches URL building in doUpload, RequestForupload and
    ''' commitToFileupload from the websync chunked-upload path to the upgrader patch path.
    ''' postDDLPatch sets it, and it stays set for the rest of the instance's life.
    ''' </summary>
    Dim Culd_syncType As String

    ''' <summary>
    ''' Status code of the last connectWebRequest call, held as text. It is reset to 0 on entry and
    ''' set from the response, or from the error response on a protocol error. It stays "0" when no
    ''' response arrived.
    ''' </summary>
    Public stCode As String
    ''' <summary>
    ''' Replaces the ##PROD## and ##CUSTID## placeholders in the shared Main server paths, inserting
    ''' the product exactly as given. If the placeholders are already gone, Replace leaves the paths
    ''' unchanged, so the values written first stay in effect for every instance.
    ''' </summary>
    Sub New(ByVal product As String, ByVal customerId As String, ByVal apiTokenKey As String, VersionInfo As String, ByVal syncType As String)
        culd_prodname = product
        cuLd_customerId = customerId
        culd_ApiTokenKey = apiTokenKey
        Culd_syncType = syncType

        Main.webSyncServerPath = Replace(Main.webSyncServerPath, "##PROD##", product)
        Main.upgradeServerPath = Replace(Main.upgradeServerPath, "##CUSTID##", cuLd_customerId)
    End Sub
    ''' <summary>
    ''' Uploads the parts found in TargetDiretory as one bucket for the whole file at filePath, and
    ''' returns True only when every sent part and the commit succeeded. In "partial" mode it reuses
    ''' bucketid and lastsyncHdrId from an earlier attempt and sends only the parts listed in
    ''' excludedFiles. Otherwise it requests a new bucket and writes fresh header and detail rows
    ''' with status P. It returns False rather than throwing on any failure.
    ''' </summary>
    Public Function doUpload(ByVal filePath As String, ByVal TargetDiretory As String, ByVal SourceDirName As String, ByVal uploadMode As String, Optional ByVal excludedFiles As Dictionary(Of String, Integer) = Nothing, Optional ByVal bucketid As Integer = 0, Optional ByVal lastsyncHdrId As Integer = 0) As Boolean
        ' Stays 0 until RequestForupload fills it through its ByRef argument, or partial mode
        ' copies bucketid into it.
        Dim uploadBucketId As Long = 0
        Try
            If Not internetAvilabilty.IsInternetOn Then
                log.Error("Internet is not available - doUpload()")
                internetAvilabilty.isInterNetException = True
                Return False
            End If
            Thread.Sleep(2000)
            Dim TargetDirinfo As New DirectoryInfo(TargetDiretory)
            Dim chunkFiles As FileInfo() = TargetDirinfo.GetFiles()
            ' Chunks are ordered by file name without extension, compared as strings. The 1-based
            ' position in this order becomes the part number that is sent in the URL and stored in
            ' the detail table.
            Dim orderedFiles As FileInfo() = chunkFiles.OrderBy(Function(fi) Path.GetFileNameWithoutExtension(fi.Name)).ToArray()

            ' Maps a chunk's full path to its part number; only the entries in this map are sent.
            Dim allFiles_Partcount As New Dictionary(Of String, Integer)
            Dim partCount As Integer = 1, FilesCount As Integer = 0
            For Each chunkfile As FileInfo In orderedFiles
                ' In partial mode with a dictionary, only files whose full path is a key are kept,
                ' but partCount still advances for every file, so each kept file keeps its
                ' position number. Example: ordered a, b, c with only b's path listed gives one
                ' entry, b → 2. Without a dictionary, or outside partial mode, all files are kept.
                If Not IsNothing(excludedFiles) And uploadMode = "partial" Then
                    If excludedFiles.Keys.Contains(chunkfile.FullName.ToString) Then
                        allFiles_Partcount.Add(chunkfile.FullName, partCount)
                    End If
                Else
                    allFiles_Partcount.Add(chunkfile.FullName, partCount)
                End If

                partCount = partCount + 1
            Next

            ' The MD5 of the whole file, lowercased, goes into the bucket request and the header
            ' row.
            Dim md5Hashvalue As String = clsHashValue.GenerateFileMD5(filePath).ToLower()
            ' Counts every chunk file in the directory, including those skipped in partial mode,
            ' and becomes the header's total part count.
            FilesCount = orderedFiles.Count()
            Dim headreId As String
            uploadBucketId = 0
            ' Partial mode skips the bucket request and the P rows, continuing on the header and
            ' bucket of an earlier attempt.
            If uploadMode = "partial" Then
                uploadBucketId = bucketid
                ' The header id arrives as an Integer and is kept as text, because it is only
                ' spliced into SQL.
                headreId = lastsyncHdrId

            Else
                ' On success RequestForupload returns no pair, so the default pair with key 0
                ' comes back and the check passes. Any other key is an error: 555 for no internet,
                ' 105 for no lock entry, another error or an exception, or the HTTP status 400,
                ' 403, 500 or 505.
                Dim keyvalue As KeyValuePair(Of Integer, String) = RequestForupload(filePath, md5Hashvalue, orderedFiles.Count, uploadBucketId)
                If keyvalue.Key <> Nothing Then
                    log.Error("Get bucket Id operation failed. Find the Exception from below")
                    log.Info(keyvalue.Key)
                    log.Info(keyvalue.Value)
                    Return False
                End If
                ' Creates the header with status P, or only resets the status if a header for this
                ' bucket already exists. It returns the header's WOH_ID, which ties the detail
                ' rows to it.
                headreId = fileUpladHeaderUpdate("P", uploadBucketId, filePath, md5Hashvalue, FilesCount)
                ' A P detail row is written for each part before any part is sent, so a run
                ' stopped midway leaves the unsent parts marked P.
                For Each kvp As KeyValuePair(Of String, Integer) In allFiles_Partcount
                    fileUpladdtlUpdate(headreId, uploadBucketId, Path.GetFileName(kvp.Key), kvp.Value, "P")
                Next
            End If
            ' Per-part results, each keyed by the Integer part number, later handed to
            ' FileUploadStsUPdate. They hold the status code, the server message or reason phrase,
            ' the chunk name, the chunk MD5, and an S/F flag. Each part number occurs once, so Add
            ' never meets a duplicate key.
            Dim chunksKey As New Hashtable
            Dim exceptions As New Hashtable
            Dim chunkfileNames As New Hashtable
            Dim Md5Hashvalues As New Hashtable
            Dim has_sts As New Hashtable
            Dim _lockobject As New Object
            For Each kvp As KeyValuePair(Of String, Integer) In allFiles_Partcount

                Dim exactpartnum As Integer = kvp.Value
                Dim RequestUrl As String
                ' In unsync mode parts go to the upgrader patch URL, otherwise to the websync
                ' basket URL. Both end in the bucket id and part number, for example
                ' .../basket/42/part/3.
                If Culd_syncType = "unsync" Then
                    RequestUrl = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/patch/" + uploadBucketId.ToString + "/part/" + exactpartnum.ToString()
                Else
                    RequestUrl = Main.webSyncServerPath + "/websync/chunked_uploads/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/basket/" + uploadBucketId.ToString + "/part/" + exactpartnum.ToString()
                End If

                ' Each chunk's own MD5 is computed, sent with the chunk and recorded.
                Dim md5value As String = clsHashValue.GenerateFileMD5(kvp.Key).ToLower()
                ' Parts are sent one after another, and a failed part does not stop the loop, so
                ' every selected part is tried before the commit decision.
                Dim keyValuePair = FormUpload.UploadFile(RequestUrl, kvp.Key, Path.GetFileName(kvp.Key), culd_ApiTokenKey, md5value)
                chunksKey.Add(exactpartnum, keyValuePair.Key.statuscode)
                chunkfileNames.Add(exactpartnum, Path.GetFileName(kvp.Key))
                Md5Hashvalues.Add(exactpartnum, md5value)
                If keyValuePair.Key.IsSuccessStatusCode = True Then
                    ' A success body must be JSON. A parse error throws to the outer Catch and
                    ' ends the upload with False, with no commit.
                    Dim jObject As JObject = JObject.Parse(keyValuePair.Value)
                    has_sts.Add(exactpartnum, "S")
                    exceptions.Add(exactpartnum, jObject.SelectToken("message"))
                    ' Records S with the returned status code on the part's detail row.
                    fileUpladdtlUpdate(headreId, bucketid, kvp.Key, exactpartnum, "S", keyValuePair.Key.statuscode)
                Else
                    ' A failed part is marked F, and its reason phrase becomes the stored
                    ' exception text.
                    has_sts.Add(exactpartnum, "F")
                    exceptions.Add(exactpartnum, keyValuePair.Key.ReasonPhrase)
                    fileUpladdtlUpdate(headreId, bucketid, kvp.Key, exactpartnum, "F", keyValuePair.Key.statuscode, keyValuePair.Key.ReasonPhrase)
                End If
            Next
            ' Writes the collected results onto the detail rows again, by part number, in one pass
            ' over parts 1 to the chunk-file count.
            FileUploadStsUPdate(orderedFiles.Count(), uploadBucketId, filePath, md5Hashvalue, chunksKey, Md5Hashvalues, chunkfileNames, has_sts, exceptions, headreId)

            ' The commit runs only if no part is marked F. The header ends as C after a good
            ' commit and as F otherwise, including when any part failed.
            If Not has_sts.ContainsValue("F") Then
                If commitToFileupload(uploadBucketId) = True Then
                    fileUpladHeaderUpdate("C", uploadBucketId)
                    log.Info("Seal timestamp updatation on full sync table")
                    ' After a commit, the TOTS value from DB_BACKUP_INFO of each database in
                    ' Main.dbList is copied to CFL_LAST_FULL_SYNC_TS of every table flagged
                    ' CFL_IS_FULL_SYNC=1, recording that timestamp as their last full sync.
                    For i As Integer = 0 To Main.dbList.Count - 1
                        Dim conn As New classConnection(Main.dbList(i).DBName)
                        Dim ts As String = conn.GetValueFromTbl("SELECT PROP_VALUE FROM DB_BACKUP_INFO WHERE PROP_NAME='TOTS'", True, Nothing, 30)
                        log.Info(Main.dbList(i).DBName + " : " + ts)
                        conn.ExecuteQry("UPDATE CONNECT_FSTABLE_LIST SET CFL_LAST_FULL_SYNC_TS = '" + ts + "' WHERE CFL_IS_FULL_SYNC=1", True, Nothing, 30)
                    Next
                    log.Info("Seal timestamp updatation on full sync table process completed")
                Else
                    fileUpladHeaderUpdate("F", uploadBucketId)
                    Return False
                End If
                Return True
            Else
                log.Info("Commit call skipped due to chunk upload failed. please check WSYNC_OUTBOUND_HDR & WSYNC_OUTBOUND_DTL. Header id :" + headreId)
                fileUpladHeaderUpdate("F", uploadBucketId)
                Return False
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Creates a patch bucket with no file (empty md5 and name, zero parts) for the version pair of
    ''' the newest COMPLETED lock row, then commits it at once. Returns False when there is no such
    ''' row, when the server refuses, or on any exception.
    ''' </summary>
    Public Function postDDLPatch() As Boolean
        Try
            Dim conObj As New classConnection(Main.baseDbName)

            Dim from_version As String = ""
            Dim to_version As String = ""

            Dim result As New DataTable
            ' ORDER BY 1 DESC puts the row with the highest first column first, and only that row
            ' is read.
            result = conObj.GetDataTable("SELECT * FROM CONNECT_LOCK_STATUS WHERE cls_patch_status='COMPLETED' ORDER BY 1 DESC", Nothing)

            If result.Rows.Count <> 0 Then
                from_version = result.Rows(0)("cls_from_version")
                to_version = result.Rows(0)("cls_to_version")
            Else
                log.Info("No pending lock entry available")
                Return False
            End If
            ' Switches this instance to unsync for good, so the commitToFileupload call below
            ' builds the upgrader /patch/ URL instead of the websync basket URL.
            Culd_syncType = "unsync"
            ' Turns off the Expect: 100-continue handshake for ServicePointManager connections, so
            ' the form body is sent without waiting for a 100 reply.
            ServicePointManager.Expect100Continue = False
            Dim RequestURL As String = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/patch?from=" + from_version + "&to=" + to_version
            ' The part count 0 is converted to the text "0", since every form value is a string.
            Dim content As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {
                                                                    New KeyValuePair(Of String, String)("md5", ""),
                                                                    New KeyValuePair(Of String, String)("file_name", ""),
                                                                    New KeyValuePair(Of String, String)("num_parts", 0)
                                                                    })
            Dim keyValuePair As KeyValuePair(Of Object, StreamReader) = FormUpload.postRequest(RequestURL, culd_ApiTokenKey, content)
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Dim jObject As JObject = JObject.Parse(keyValuePair.Value.ReadToEnd())
                ' Val reads the leading number of the id token; a missing or non-numeric id gives
                ' 0, and that bucket id is then committed.
                Dim BuketId As Integer = Val(jObject.SelectToken("id"))
                log.Info("Bucket id " & BuketId)
                If commitToFileupload(BuketId) = True Then
                    log.Info("DDL patch posting done")
                    Return True
                Else
                    log.Info("DDL patch posting failed. Please check the above log")
                    Return False
                End If
            Else
                ' On refusal, the body's message field is logged. A body that is not JSON throws
                ' and is caught below.
                Dim exceptionValue As String = JObject.Parse(keyValuePair.Key.Content.ReadAsStringAsync().Result)("message")
                log.Error(keyValuePair.Key.StatusCode)
                log.Error(exceptionValue)
                Return False
            End If
        Catch ex As Exception
            log.Error(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Upserts the header row for a bucket and returns its WOH_ID. The first call for a bucket
    ''' inserts the file name, MD5 and part count with the given status and an empty last-uploaded
    ''' file. Any later call changes only WOH_STATUS and ignores the optional arguments. Example:
    ''' ("P", 42, path, md5, 5) inserts the row, then ("C", 42) sets status C on it.
    ''' </summary>
    Function fileUpladHeaderUpdate(sts As String, bucKetId As Long, Optional fullFileName As String = "",
                           Optional fullFilemd5hashvalue As String = "", Optional TotalPartsCount As Integer = 0) As Integer
        Dim queryToExecute As String
        If Main.conObj.GetValueFromTbl("SELECT COUNT(*) FROM WSYNC_OUTBOUND_HDR  WHERE WOH_BUCKET_ID=" & bucKetId, True, Nothing, 30) = 0 Then
            queryToExecute = " INSERT INTO WSYNC_OUTBOUND_HDR  (WOH_TRAN_DATE, WOH_BUCKET_ID, WOH_STATUS, WOH_FILE_NAME, WOH_LAST_UPLOADED_FILE,WOH_FILE_MD5,WOH_TOTAL_PARTS) " +
                "VALUES  (GETDATE()," & bucKetId & ",'" & sts & "','" & Replace(fullFileName, "'", "''") & "','','" & fullFilemd5hashvalue & "'," & TotalPartsCount & ")"
        Else
            queryToExecute = "UPDATE WSYNC_OUTBOUND_HDR SET WOH_STATUS='" & sts & "'  WHERE  WOH_BUCKET_ID=" & bucKetId & ""
        End If
        Main.conObj.ExecuteQry(queryToExecute, True, Nothing, 30)
        ' The id is read back by bucket id after the write, so the same call serves both the
        ' insert and the update cases.
        Return Main.conObj.GetValueFromTbl("SELECT WOH_ID FROM WSYNC_OUTBOUND_HDR WHERE WOH_BUCKET_ID= " & bucKetId, True, Nothing, 30)
    End Function
    ''' <summary>
    ''' Upserts one detail row keyed by header id and part number, on its own connection to the base
    ''' database. A new row stores the chunk name, a path made of Main.ChunkDirName plus that name,
    ''' the status, code and reason, with resolution type 0. An existing row gets only its status,
    ''' code and reason. The method is Shared, so it needs no instance.
    ''' </summary>
    Shared Sub fileUpladdtlUpdate(hdrid As String, bucKetId As Long, chunkfileName As String, partno As String, sts As String, Optional stsCode As String = "", Optional ResponsePharse As String = "")

        Dim query As String
        Dim coninstance As New classConnection(Main.baseDbName)
        ' The count reads with NOLOCK, so it does not wait on locks held by other writers.
        If coninstance.GetValueFromTbl("SELECT COUNT(WOD_HDR_ID) FROM WSYNC_OUTBOUND_DTL with (nolock)  WHERE WOD_HDR_ID=" & hdrid & " AND WOD_PART_NO =" & partno, True, Nothing, 10000) = 0 Then
            query = "INSERT INTO WSYNC_OUTBOUND_DTL(WOD_HDR_ID, WOD_CHUNKFILE_NAME, WOD_CHUNKFILE_FULLPATH, WOD_STS_CODE, WOD_EXCEPTION, WOD_PART_NO,WOD_STS,WOD_RESOLUTION_TYPE,wod_file_deleted)  " +
                " VALUES(" & hdrid & ",'" & Replace(chunkfileName, "'", "''") & "','" & Replace(Main.ChunkDirName & "\" & chunkfileName, "'", "''") & "','" & stsCode & "','" & Replace(ResponsePharse, "'", "''") & "'," & partno & ",'" & sts & "',0,'')"
        Else
            query = "UPDATE WSYNC_OUTBOUND_DTL SET WOD_STS='" & sts & "',WOD_STS_CODE ='" & stsCode & "',WOD_EXCEPTION ='" & Replace(ResponsePharse, "'", "''") & "'  WHERE  WOD_HDR_ID =" & hdrid & " AND WOD_PART_NO = " & partno & ""
        End If
        coninstance.ExecuteQry(query, True, Nothing, 10000)
        coninstance = Nothing
    End Sub
    ''' <summary>
    ''' Writes the status, status code and server message of the sent parts among 1 to chunkCnt onto existing
    ''' detail rows. With no internet nothing is written here, and the rows keep what the upload
    ''' loop stored.
    ''' </summary>
    Sub FileUploadStsUPdate(chunkCnt As Integer, bucKetId As Long, fullFileName As String,
                        fullFilemd5hashvalue As String, has_stscode As Hashtable,
                        has_chunkMd5 As Hashtable, has_chunksfileName As Hashtable,
                        has_sts As Hashtable, has_requstParam As Hashtable, hdrId As String)
        Dim sqlcode As String, sqlstatus As String
        Dim queryToExecute As String
        Dim tmpstr As String = ""
        Dim chunkfileName As String = ""
        Try
            log.Info("detail log upload")
            If Not internetAvilabilty.IsInternetOn Then
                log.Error("Internet is not available - FileUploadStsUPdate()")
                internetAvilabilty.isInterNetException = True
                Exit Sub
            End If
            ' Walks part numbers 1 to chunkCnt. Parts that were not sent have no entry in has_sts
            ' (for example, those skipped in partial mode) and are passed over.
            For i As Integer = 1 To chunkCnt
                If Not has_sts.ContainsKey(i) Then Continue For
                chunkfileName = has_chunksfileName(i)
                ' Each value is looked up with the same Integer part number used as the key in
                ' doUpload.
                sqlcode = has_stscode(i)
                sqlstatus = has_sts(i)
                fullFilemd5hashvalue = has_chunkMd5(i)
                tmpstr = has_requstParam(i)
                Dim s As Integer = i
                queryToExecute = "UPDATE WSYNC_OUTBOUND_DTL SET WOD_STS='" & sqlstatus & "',WOD_STS_CODE ='" & sqlcode & "',WOD_EXCEPTION ='" & Replace(tmpstr, "'", "''") & "'  WHERE  WOD_HDR_ID =" & hdrId & " AND WOD_PART_NO = " & s & ""
                Main.conObj.ExecuteQry(queryToExecute, True, Nothing, 30)
            Next
            log.Info("websync detail log completed ")
        Catch ex As Exception
            log.Error(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Counts the bucket's detail rows whose status code is 200, and returns True only when that
    ''' count equals partCount; for example, 5 parts with 4 at 200 give False. Returns False with no
    ''' internet or on an exception.
    ''' </summary>
    Private Function CheckLastUploadSts(bucketId As Long, partCount As Integer) As Boolean
        Try

            If Not internetAvilabilty.IsInternetOn Then
                log.Error("Internet is not available - CheckLastUploadSts()")
                internetAvilabilty.isInterNetException = True
                Return False
            End If
            ' The join through WOH_ID restricts the count to detail rows of headers carrying this
            ' bucket id.
            Dim value As Integer = Main.conObj.GetValueFromTbl("SELECT COUNT(WOH_ID) FROM WSYNC_OUTBOUND_HDR INNER JOIN WSYNC_OUTBOUND_DTL ON WOH_ID = WOD_HDR_ID WHERE WOH_BUCKET_ID=" & bucketId & " AND WOD_STS_CODE=200", True, Nothing, 30)
            If value = partCount Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            log.Error(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Asks the server to open a bucket for the file's name, MD5 and part count. In unsync mode the
    ''' request goes to the upgrader patch URL with the from/to versions of the newest COMPLETED
    ''' lock row. If no such row exists, it gives 105 before any request is made. Otherwise it opens
    ''' a websync chunked-upload basket.
    ''' </summary>
    Private Function RequestForupload(fileName As String, md5hashvalue As String, FilesCount As String, ByRef BuketId As Long) As KeyValuePair(Of Integer, String)
        If Not internetAvilabilty.IsInternetOn Then
            log.Error("Internet is not available - RequestForupload()")
            internetAvilabilty.isInterNetException = True
            Return New KeyValuePair(Of Integer, String)(555, "internet not available ")
        End If
        Dim from_version As String = ""
        Dim to_version As String = ""
        ' The lock table is read only in unsync mode; the websync basket request needs no
        ' versions.
        If Culd_syncType = "unsync" Then
            Dim conObj As New classConnection(Main.baseDbName)

            Dim result As New DataTable
            result = conObj.GetDataTable("SELECT * FROM CONNECT_LOCK_STATUS WHERE cls_patch_status='COMPLETED' ORDER BY 1 DESC", Nothing)

            If result.Rows.Count <> 0 Then
                from_version = result.Rows(0)("cls_from_version")
                to_version = result.Rows(0)("cls_to_version")
            Else
                log.Info("No pending lock entry available")
                Return New KeyValuePair(Of Integer, String)(105, "No pending lock entry available")
            End If
        End If
        Dim md5Obj As MD5 = MD5.Create()
        Dim RequestURL As String = ""
        If Culd_syncType = "unsync" Then
            RequestURL = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/patch?from=" + from_version + "&to=" + to_version

        Else
            RequestURL = Main.webSyncServerPath + "/websync/chunked_uploads/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower()
        End If
        ServicePointManager.Expect100Continue = False
        Try

            Dim content As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {
                                                                        New KeyValuePair(Of String, String)("md5", md5hashvalue),
                                                                        New KeyValuePair(Of String, String)("file_name", Path.GetFileName(fileName)),
                                                                        New KeyValuePair(Of String, String)("num_parts", FilesCount)
                                                                        })

            Dim keyValuePair As KeyValuePair(Of Object, StreamReader) = FormUpload.postRequest(RequestURL, culd_ApiTokenKey, content)
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Dim jObject As JObject = JObject.Parse(keyValuePair.Value.ReadToEnd())
                ' BuketId changes only on a success reply; Val turns a missing id into 0.
                BuketId = Val(jObject.SelectToken("id"))
                log.Info("Bucket id " & BuketId)
            ElseIf keyValuePair.Key.StatusCode = 400 Then
                Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 403 Then
                Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 500 Then
                Return New KeyValuePair(Of Integer, String)(500, "Unexpect connectplus error - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 505 Then
                Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & keyValuePair.Key.ReasonPhrase)
            Else
                Return New KeyValuePair(Of Integer, String)(105, keyValuePair.Key.ReasonPhrase)
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(105, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reports a finished restore request to the upgrade service with the last timestamp of each
    ''' database, and returns True only on HTTP 200. dblist and lastts are read side by side by
    ''' index, so lastts needs at least as many entries as dblist.
    ''' </summary>
    Public Function postRestoredtimeStamp(requestid As Integer, lastts As List(Of String), dblist As List(Of String)) As Boolean
        Try
            Dim sw as stopwatch=New stopwatch()
            sw.start()
            Dim requesturl = Main.upgradeServerPath + "/restore/user/" + Main.customerId + "/product/" + Main.solbenia_productName.ToLower() + "/request/" + requestid.ToString() + "/complete"

            Dim dbSyncTs As New JArray()

            For idx = 0 To dblist.Count - 1

                ' Each entry sends fromTs 0 and toTs as given. For example, dblist [a, b] with
                ' lastts [100, 200] yields two objects: a from 0 to 100 and b from 0 to 200.
                Dim dx As New JObject( New JProperty("dbName", dblist(idx)) ,New JProperty("fromTs",0),New JProperty("toTs", lastts(idx)))
                dbSyncTs.Add(dx)
            Next

            ' syncTimestamp is the local clock in year-month-day 24-hour form, sent alongside the
            ' array.
            Dim dbstx = New JObject( New JProperty("dbSyncTs", dbSyncTs),New JProperty("syncTimestamp", DateTime.Now.tostring("yyyy-MM-dd HH:mm:ss")))

            log.Info("JSON Data "+dbstx.tostring())

            ' connectWebRequest returns a pair of Nothing on any failure. Reading StatusCode then
            ' throws, and the Catch turns that into False.
            Dim returnData = connectWebRequest(requesturl, "PUT", dbstx.ToString(),culd_ApiTokenKey, "json")
            sw.Stop()
            ' Elapsed milliseconds divided by 1000 gives seconds as a Double; for example, 1234 ms
            ' logs 1.234.
            log.Info("post Restored timeStamp API Time taken" & (sw.ElapsedMilliseconds/1000))
            Dim isOk As Boolean = (returnData.key.StatusCode = HttpStatusCode.OK)
            ' connectWebRequest leaves the reader and the response open for its caller, so both
            ' are closed here once the status is taken.
            returnData.Value.Close()
            returnData.key.Close()
            If isOk Then
                Return True
            Else
                Return False

            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Sends one request with HttpWebRequest and returns the open response (typed as Object)
    ''' together with a StreamReader on its body; the caller must close both. Any failure returns
    ''' (Nothing, Nothing) instead of throwing, with stCode holding the error status when the server
    ''' answered.
    ''' </summary>
    Public Function connectWebRequest(ByVal URL As String, ByVal method As String, ByVal POSTdata As String, ByVal api_auth_key As String, Optional contentType As String = "xml") As KeyValuePair(Of Object, StreamReader)
        Dim requestwebApi As HttpWebRequest
        Dim webresponseserver As HttpWebResponse
        Dim encoding As New UTF8Encoding
        stCode = 0
        Try
            requestwebApi = CType(WebRequest.Create(URL), HttpWebRequest)
            requestwebApi.Accept = "*/*"
            requestwebApi.AllowAutoRedirect = True
            requestwebApi.UserAgent = "http_requester/0.1"
            ' HttpWebRequest.Timeout is in milliseconds, so this waits up to 100 seconds for the
            ' response.
            requestwebApi.Timeout = 100000
            requestwebApi.Method = method
            requestwebApi.ServicePoint.Expect100Continue = False

            requestwebApi.Headers.Add("X-User-Authentication-Token", api_auth_key)

            ' "json" sets application/json for any method, "xml" sets application/xml only for
            ' POST and PUT, and any other value sends no content type.
            If contentType = "json" Then
                requestwebApi.ContentType = "application/json"
            End If

            ' A body is written only for POST and PUT; for other methods POSTdata is ignored.
            If requestwebApi.Method = "POST" Or requestwebApi.Method = "PUT" Then

                If contentType = "xml" Then
                    requestwebApi.ContentType = "application/xml"
                End If
                ' The body is sent as UTF-8, so non-ASCII characters arrive intact.
                Dim postBytes As Byte() = encoding.GetBytes(POSTdata)
                ' ContentLength is the byte count of the UTF-8 data, not the character count; for
                ' example, "é" counts as 2 bytes.
                requestwebApi.ContentLength = postBytes.Length
                Using requestStream As Stream = requestwebApi.GetRequestStream()
                    requestStream.Write(postBytes, 0, postBytes.Length)
                    requestStream.Close()
                End Using
            End If
            Dim requestWatch As New Stopwatch
            requestWatch.Start()
            ' GetResponse throws a WebException for 4xx and 5xx replies, which the first Catch
            ' handles.
            webresponseserver = CType(requestwebApi.GetResponse(), HttpWebResponse)
            Dim myStreamReader As New StreamReader(webresponseserver.GetResponseStream())
            stCode = webresponseserver.StatusCode
            requestWatch.Stop()
            Return New KeyValuePair(Of Object, StreamReader)(webresponseserver, myStreamReader)
        Catch webex As WebException
            ' A protocol error means the server did answer, so its status is kept in stCode and
            ' its response is closed. Other WebException statuses, such as name resolution,
            ' connection or timeout failures, leave stCode at 0.
            If webex.Status = WebExceptionStatus.ProtocolError Then
                Dim response As HttpWebResponse = CType(webex.Response, HttpWebResponse)
                stCode = response.StatusCode
                Console.Write("Errorcode: {0}", response.StatusDescription)
                Console.Write("Errorcode: {0}", CType(CInt(response.StatusCode), String))
                response.Close()
            Else
                Console.Write("Error: {0}", webex.Status.ToString())
            End If
            Return New KeyValuePair(Of Object, StreamReader)(Nothing, Nothing)
        Catch ex As Exception
            Dim isTimedout As Boolean = ex.Message.Contains("The operation has timed out")
            Return New KeyValuePair(Of Object, StreamReader)(Nothing, Nothing)
        Finally
            requestwebApi = Nothing
            webresponseserver = Nothing
            encoding = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Seals a bucket with a PUT to its basket or patch URL, chosen by Culd_syncType. Returns True
    ''' only for a success status whose body parses as JSON. No internet or a failure status gives
    ''' False. A non-JSON body or any exception is logged, and the function ends without a Return,
    ''' which gives False.
    ''' </summary>
    Private Function commitToFileupload(FileuploadRefKey As Long) As Boolean
        If Not internetAvilabilty.IsInternetOn Then
            log.Error("Internet is not available - commitToFileupload()")
            internetAvilabilty.isInterNetException = True
            Return False
        End If
        Dim RequestURL As String
        If Culd_syncType = "unsync" Then
            RequestUrl = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/patch/" + FileuploadRefKey.ToString
        Else
            RequestURL = Main.webSyncServerPath + "/websync/chunked_uploads/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/basket/" + FileuploadRefKey.ToString
        End If
        Try
            log.Info(RequestURL)
            ' The form carries a single pair with an empty name and value; the URL alone
            ' identifies the bucket.
            Dim postReqAs As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)("", "")})
            ServicePointManager.Expect100Continue = False

            Dim keyValuePair As KeyValuePair(Of Object, StreamReader) = FormUpload.putRequest(RequestURL, culd_ApiTokenKey, postReqAs)
            ' Logs True or False, not the numeric status.
            log.Info("Commit sts code : " & keyValuePair.Key.IsSuccessStatusCode)
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Dim rspcontentAS As String = (keyValuePair.Value.ReadToEnd())
                Dim res = JObject.Parse(rspcontentAS)

                log.Info(rspcontentAS)

                Return True
            Else
                ' A failure body is parsed as well, so a non-JSON error body goes to the Catch
                ' instead of being logged here.
                Dim rspcontentAS As String = (keyValuePair.Value.ReadToEnd())
                Dim rres = JObject.Parse(rspcontentAS)

                log.Info(rspcontentAS)

                Return False
            End If
        Catch ex As Exception
            log.Error(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fetches the time of the last successful sync and stores it in WLS_LASTSYNC_DT of every row
    ''' of WEBSYNC_LAST_SYNC_STATUS, then logs the success through Main. Returns True only for HTTP
    ''' 200. Other statuses and exceptions end without a Return, which gives False.
    ''' </summary>
    Public Function LastSyncDt() As Boolean
        Dim strUrl As String = Main.webSyncServerPath + "/websync/sync/last"
        Try
            If Not internetAvilabilty.IsInternetOn Then
                log.Error("Internet is not available - LastSyncDt()")
                internetAvilabilty.isInterNetException = True
                Return False
            End If
            Dim postReqAs As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)("", "")})
            ServicePointManager.Expect100Continue = False

            Dim keyValuePair As KeyValuePair(Of HttpResponseMessage, StreamReader) = FormUpload.GetRequest(strUrl, culd_ApiTokenKey)
            If keyValuePair.Key.StatusCode = 200 Then
                Dim rspcontentAS As String = (keyValuePair.Value.ReadToEnd())
                Dim res = JObject.Parse(rspcontentAS)
                ' The timestamp is read as text, and a missing field gives Nothing.
                Dim dtx As String = res("lastSuccessfulSyncTimestamp")
                Dim dx As New classConnection(Main.baseDbName)

                ' The value is stored as text exactly as received, with single quotes doubled.
                dx.ExecuteQry("UPDATE WEBSYNC_LAST_SYNC_STATUS SET WLS_LASTSYNC_DT='" + Replace(dtx, "'", "''") + "'", True, Nothing, 30)
                Main.post_websync_log("Info", "Data sync", "last data sync is success", "", "")
                Return True
            End If
        Catch ex As Exception
            log.Error(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sends a GET to a local listener on port 8490 with str appended as the error query value, and
    ''' returns True only for HTTP 200. Any exception gives False. It is Shared and sends an empty
    ''' token.
    ''' </summary>
    Public Shared Function InvokeDashboard(Optional str As String = "") As Boolean
        Dim strUrl As String = "http://localhost:8490/?error=" + str
        Try
            Dim newtable As New DataTable()
            Dim postReqAs As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)("", "")})
            ServicePointManager.Expect100Continue = False
            Dim keyValuePair As KeyValuePair(Of HttpResponseMessage, StreamReader) = FormUpload.GetRequest(strUrl, "")
            If keyValuePair.Key.StatusCode = 200 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Fetches the server's sync status for this version and, when it matches the expected state,
    ''' fills Main.timestampList with each local database's last synced timestamp. The operation
    ''' "unsync" expects status S; any other value expects C. Key 0 means success, 120 no internet,
    ''' and 110 a status mismatch or exception. 105 is an unlisted error status with the body's
    ''' message, and other keys repeat the HTTP status.
    ''' </summary>
    Public Function getTimeSTamp(Optional operation As String = "sync") As KeyValuePair(Of Integer, String)
        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return New KeyValuePair(Of Integer, String)(120, "Internet not available")
        End If
        Dim md5Obj As MD5 = MD5.Create()
        Dim strUrl As String = Main.webSyncServerPath + "/websync/sync_status?version=" + Main.versionInfo
        
        Try
            ' Cleared first, so after any failure below the list is empty rather than stale.
            Main.timestampList.Clear()


            Dim keyValuePair As KeyValuePair(Of HttpResponseMessage, StreamReader) = FormUpload.GetRequest(strUrl, culd_ApiTokenKey)
            log.Info(strUrl)
            Dim lastSyncts As NameValueCollection = New NameValueCollection
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Dim rspcontentAS As String = (keyValuePair.Value.ReadToEnd())
                Dim res = JObject.Parse(rspcontentAS)
                Dim sts As JToken = res.Item("currentStatus")("status")
                ' generateRowCount is set from rowCountRequired on every success reply, whether or
                ' not the status matches.
                Main.generateRowCount = res("rowCountRequired")
                log.Info(rspcontentAS)

                Dim mainstatus As String

                If operation = "unsync" Then
                    mainstatus = "S"
                Else
                    mainstatus = "C"

                End If
                ' The JToken status is converted to text for the comparison; a missing
                ' currentStatus throws and ends with 110.
                If sts = mainstatus Then
                    Dim objJsonArr As JArray = JArray.Parse(res.Item("syncTS").ToString())

                    For dbIndex = 0 To Main.dbList.Count - 1
                        ' The lowercased array text is searched for the quoted database name as a
                        ' quick test, and the inner loop then matches the name field exactly,
                        ' ignoring case. A database absent from syncTS gets 0. Example: dbList
                        ' Sales and HR with syncTS [{"name":"sales","ts":"123"}] gives sales=123
                        ' and hr=0.
                        If objJsonArr.ToString().ToLower().Contains("""" & Main.dbList(dbIndex).DBName.ToString().ToLower() & """") Then
                            For timeStmp = 0 To objJsonArr.Count - 1

                                If Main.dbList(dbIndex).DBName.ToString().ToLower() = objJsonArr(timeStmp).Item("name").ToString().ToLower() Then
                                    ' Keys are lowercased names. If syncTS lists a name twice,
                                    ' both timestamps are stored under that key, and the readers
                                    ' in this class take only the first.
                                    lastSyncts.Add(objJsonArr(timeStmp).Item("name").ToString().ToLower(), objJsonArr(timeStmp).SelectToken("ts"))
                                End If
                            Next
                            If lastSyncts.GetValues(Main.dbList(dbIndex).DBName.ToString().ToLower()) Is Nothing Then
                                lastSyncts.Add(Main.dbList(dbIndex).DBName.ToString().ToLower(), 0)
                            End If
                        Else
                            lastSyncts.Add(Main.dbList(dbIndex).DBName.ToString().ToLower(), 0)
                        End If
                    Next

                    Main.timestampList = lastSyncts
                    ' Assigning the function name sets the result without leaving; execution
                    ' continues, and the function ends with this pair.
                    getTimeSTamp = New KeyValuePair(Of Integer, String)(0, "success")

                    ' NameValueCollection keys ignore case by default, so the base database name
                    ' finds its lowercased key. If the base database is not in Main.dbList,
                    ' GetValues returns Nothing, the index throws, and the call ends with 110. A
                    ' non-zero base timestamp notifies the product with S and marks the local
                    ' last-sync status C.
                    If Main.timestampList.GetValues(Main.baseDbName)(0) <> 0 Then
                        Main.post_to_product_MDI("S")
                        Dim dc As New classConnection(Main.baseDbName)
                        dc.ExecuteQry("UPDATE WEBSYNC_LAST_SYNC_STATUS SET WLS_LASTSYNC_STS='C'", True, Nothing, 30)
                    End If
                Else
                    Dim exceptionValue As JToken = res.Item("currentStatus")("message")
                    log.Info("Backup sync schedule is failed due to " + exceptionValue.ToString())
                    ' Only a server status of S or F records the failure locally and notifies the
                    ' product with F. Any other unexpected status just returns 110 with a message.
                    If sts = "S" Or sts = "F" Then
                        Main.post_websync_log("Error", "Get last sync", "Last cloud sync is failed. Please check the log", "", "")
                        Dim dc0 As New classConnection(Main.baseDbName)
                        dc0.ExecuteQry("UPDATE WEBSYNC_LAST_SYNC_STATUS SET WLS_LASTSYNC_STS='F'", True, Nothing, 30)
                        Main.post_to_product_MDI("F")

                    End If
                    ' The returned message depends only on whether the server status is S.
                    Dim msg As String = ""
                    If sts = "S" Then
                        msg = "Sorry!. Cloud data is not in suspended mode. So you can not proceed the update process now. Please retry after sometime."
                    Else
                        msg = "Exception in last timestamp fetch from server"
                    End If
                    ' Main.isError is raised on every status mismatch before returning 110.
                    Main.isError = True
                    Return New KeyValuePair(Of Integer, String)(110, msg)
                End If
            ElseIf keyValuePair.Key.StatusCode = 400 Then
                Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 403 Then
                Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 500 Then
                Return New KeyValuePair(Of Integer, String)(500, "Unexpect connectplus error - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 505 Then
                Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 503 Then
                Return New KeyValuePair(Of Integer, String)(503, "Sorry, Server is under maintenance! Please try after few minutes.")
            ElseIf keyValuePair.Key.StatusCode = 504 Or keyValuePair.Key.StatusCode = 502 Then
                Return New KeyValuePair(Of Integer, String)(keyValuePair.Key.StatusCode, keyValuePair.Key.ReasonPhrase)

            Else
                ' Unlisted statuses read the message field from the body; a body that is not JSON
                ' throws and becomes 110.
                Dim exceptionValue As String = JObject.Parse(keyValuePair.Key.Content.ReadAsStringAsync().Result)("message")
                Return New KeyValuePair(Of Integer, String)(105, exceptionValue)
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, ex.ToString())
        End Try

    End Function
    ''' <summary>
    ''' Prepares the local databases once the server reports the state getTimeSTamp expects for
    ''' "unsync", passing on any getTimeSTamp failure unchanged. For each database in
    ''' Main.timestampList, in Main.dbList order, it records the server timestamp as
    ''' CPT_BEFORE_PATCH_TS. It then clears the full-sync marks of tables stamped with that
    ''' timestamp and runs proc_postUnsyncedData.
    ''' </summary>
    Public Function InitUnsyncData() As KeyValuePair(Of Integer, String)
        Try

            If Not internetAvilabilty.IsInternetOn Then
                internetAvilabilty.isInterNetException = True
                Return New KeyValuePair(Of Integer, String)(120, "Internet not available")
            End If
            Dim ltskeyValue As KeyValuePair(Of Integer, String) = getTimeSTamp("unsync")
            If ltskeyValue.Key <> 0 Then
                Return ltskeyValue
            End If

            ' Keys are the lowercased database names added by getTimeSTamp, and each opens its own
            ' connection.
            For Each key As Object In Main.timestampList.Keys
                Dim con As New classConnection(key)

                Dim lastts As String() = Main.timestampList.GetValues(key)
                ' The table is treated as one row: when empty, a row is inserted with an
                ' after-patch value of 0; otherwise every row's before-patch value is overwritten.
                If CInt(con.GetValueFromTbl("select count(CPT_BEFORE_PATCH_TS) from CONNECT_PATCH_TIMESTAMP", True, Nothing, 30)) = 0 Then
                    con.ExecuteQry("INSERT INTO CONNECT_PATCH_TIMESTAMP(CPT_BEFORE_PATCH_TS,CPT_AFTER_PATCH_TS) VALUES('" + Replace(lastts(0), "'", "''") + "',0)", True, Nothing, 30)
                Else
                    con.ExecuteQry("UPDATE CONNECT_PATCH_TIMESTAMP SET CPT_BEFORE_PATCH_TS='" + Replace(lastts(0), "'", "''") + "'", True, Nothing, 30)
                End If
                ' Tables whose last full sync equals the server timestamp lose their full-sync
                ' flag and timestamp. The table is qualified with the database key, for example
                ' sales..CONNECT_FSTABLE_LIST.
                con.ExecuteQry("UPDATE " & key & "..CONNECT_FSTABLE_LIST SET CFL_IS_FULL_SYNC = 0,CFL_LAST_FULL_SYNC_TS=0 WHERE CFL_LAST_FULL_SYNC_TS = '" & Replace(lastts(0), "'", "''") & "'", True, Nothing, 30)

                ' The procedure is skipped for the base database when its server timestamp is 0.
                ' Exit Function then returns the default pair (key 0, no text), so databases after
                ' it in the order are not processed.
                If Not (key.ToString.ToLower = Main.baseDbName.ToLower And lastts(0) = 0) Then

                    Dim params As New Dictionary(Of String, String)
                    ' All parameters are passed as strings, so @isconnect receives "1".
                    params.Add("@lasttimestamp", lastts(0))
                    params.Add("@dbname", key)
                    params.Add("@isconnect", 1)

                    Dim afterprocs As New Dictionary(Of String, String)
                    afterprocs.Add("@status", "")
                    con.ExecuteStoredProcedure("proc_postUnsyncedData", params, afterprocs)
                Else
                    log.Info("proc_postUnsyncedData Stored procedure execution skipped due to server timestamp is 0")
                    Exit Function
                End If
            Next
            Return New KeyValuePair(Of Integer, String)(0, "")
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Asks the upgrade service for a patch lock between two versions. On success the lock table is
    ''' emptied and one row is written with the returned id, status and version pair.
    ''' CONNECT_LOCK_STATUS therefore holds only the newest lock, which GetLockStatus,
    ''' RequestForupload and postDDLPatch read from.
    ''' </summary>
    Public Function RequestLock(ByVal FromVersion As String, ByVal ToVersion As String) As KeyValuePair(Of Integer, String)
        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return New KeyValuePair(Of Integer, String)(120, "Sorry! Internet is not available right now. Please check once internet is back.")
        End If

        Dim strURL As String = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/lock"
        Try

            log.Info(strURL)
            log.Info(cuLd_customerId)
            ServicePointManager.Expect100Continue = False
            Dim content As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)("from", FromVersion), New KeyValuePair(Of String, String)("to", ToVersion)})
            Dim Response As KeyValuePair(Of Object, StreamReader) = FormUpload.postRequest(strURL, culd_ApiTokenKey, content)

            If Response.Key.IsSuccessStatusCode = True Then
                Dim jObject As JObject = JObject.Parse(Response.Value.ReadToEnd())
                ' Val turns a missing or non-numeric id into 0, which is then stored as the lock
                ' id.
                Dim LockId As Long = Val(jObject.SelectToken("id"))
                Dim Status As String = jObject.SelectToken("status")
                Dim conObj As New classConnection(Main.baseDbName)
                ' TRUNCATE runs before the INSERT, so a failed insert leaves the table empty.
                conObj.ExecuteQry("TRUNCATE TABLE CONNECT_LOCK_STATUS", True, Nothing, 30)

                log.Info("Patch Lock id : " & LockId)
                conObj.ExecuteQry("INSERT INTO CONNECT_LOCK_STATUS (CLS_LOCK_ID, CLS_LOCK_STATUS,cls_from_version,cls_to_version) VALUES (" & LockId & ",'" & Replace(Status, "'", "''") & "','" & Replace(FromVersion, "'", "''") & "','" & Replace(ToVersion, "'", "''") & "')", True, Nothing, 30)
                Return New KeyValuePair(Of Integer, String)(0, "Lock Created")
            ElseIf Response.Key.StatusCode = 400 Then
                Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & Response.Key.ReasonPhrase)
            ElseIf Response.Key.StatusCode = 403 Then
                Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & Response.Key.ReasonPhrase)
            ElseIf Response.Key.StatusCode = 500 Then
                Return New KeyValuePair(Of Integer, String)(500, "Unexpect GoSecure error - " & Response.Key.ReasonPhrase)
            ElseIf Response.Key.StatusCode = 505 Then
                Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & Response.Key.ReasonPhrase)
            ElseIf Response.Key.StatusCode = 503 Or Response.Key.StatusCode = 502 Then
                Return New KeyValuePair(Of Integer, String)(503, "Sorry, Upgrade Server is under maintenance! Please try after few minutes.")
            Else
                ' Other statuses give 105 with the reason phrase; exceptions give 110.
                Return New KeyValuePair(Of Integer, String)(105, Response.Key.ReasonPhrase)
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Polls the server for the newest PENDING lock stored locally. Key 0 means acquired, with the
    ''' status compared case-insensitively. 110 means still pending, an unlisted status or an
    ''' exception, and 120 means no internet or no PENDING row. The local row is not updated here.
    ''' </summary>
    Public Function GetLockStatus() As KeyValuePair(Of Integer, String)
        Dim result As New DataTable
        Dim LockId As Long
        Dim from_version As String = ""
        Dim to_version As String = ""

        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return New KeyValuePair(Of Integer, String)(120, "Sorry! Internet is not available right now. Please check once internet is back.")
        End If
        ' The local read runs before the Try, so a database error here reaches the caller rather
        ' than becoming 110.
        Dim conObj As New classConnection(Main.baseDbName)

        result = conObj.GetDataTable("SELECT * FROM CONNECT_LOCK_STATUS WHERE CLS_LOCK_STATUS='PENDING' ORDER BY 1 DESC", Nothing)
        If result.Rows.Count <> 0 Then
            LockId = result.Rows(0)("CLS_LOCK_ID")
            from_version = result.Rows(0)("cls_from_version")
            to_version = result.Rows(0)("cls_to_version")
        Else
            log.Info("No pending lock entry available")
            Return New KeyValuePair(Of Integer, String)(120, "Cloud patch lock was not available. It might be deleted by websync service started. Please retry to apply the service pack.")
        End If

        ' The lock id goes in the path and the stored version pair in the query string, for
        ' example .../lock/7?from=A&to=B.
        Dim strURL As String = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/lock/" + LockId.ToString() + "?from=" + from_version + "&to=" + to_version
        Try

            Dim parameters As New Dictionary(Of String, Object)
            parameters.Add("", "")
            ServicePointManager.Expect100Continue = False
            Dim keyValuePair As KeyValuePair(Of HttpResponseMessage, StreamReader) = FormUpload.GetRequest(strURL, culd_ApiTokenKey)
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Dim jObject As JObject = JObject.Parse(keyValuePair.Value.ReadToEnd())
                Dim responseLockId As Long = Val(jObject.SelectToken("id"))
                Dim Status As String = jObject.SelectToken("status")
                ' A reply without a status field leaves Status as Nothing; ToUpper then throws,
                ' and the Catch returns 110.
                If Status.ToUpper = "ACQUIRED" Then
                    Return New KeyValuePair(Of Integer, String)(0, "Lock Acquired")
                Else
                    Return New KeyValuePair(Of Integer, String)(110, "Pending")
                End If

            ElseIf keyValuePair.Key.StatusCode = 400 Then
                Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 403 Then
                Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 500 Then
                Return New KeyValuePair(Of Integer, String)(500, "Unexpect connectplus error - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 505 Then
                Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 503 Or keyValuePair.Key.StatusCode = 502 Then
                Return New KeyValuePair(Of Integer, String)(503, "Sorry, Server is under maintenance! Please try after few minutes.")
            Else
                Return New KeyValuePair(Of Integer, String)(110, keyValuePair.Key.ReasonPhrase)
            End If

        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Starts the server-side patch for the version pair with a PUT. Status codes not listed
    ''' return 105.
    ''' </summary>
    Public Function RequestServerPatch(ByVal FromVersion As String, ByVal Toversion As String) As KeyValuePair(Of Integer, String)
        ' The PUT targets the product root of the upgrader path, with from and to sent as form
        ' fields.
        Dim strUrl As String = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower()
        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return New KeyValuePair(Of Integer, String)(120, "Internet not available")
        End If

        Try

            Dim content As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {
                                                                                New KeyValuePair(Of String, String)("from", FromVersion),
                                                                                New KeyValuePair(Of String, String)("to", Toversion)
                                                                                })
            Dim keyValuePair As KeyValuePair(Of Object, StreamReader) = FormUpload.putRequest(strUrl, culd_ApiTokenKey, content)
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Return New KeyValuePair(Of Integer, String)(0, "Success")
            ElseIf keyValuePair.Key.StatusCode = 400 Then
                Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 403 Then
                Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 500 Then
                Return New KeyValuePair(Of Integer, String)(500, "Unexpect connectplus error - " & keyValuePair.Key.ReasonPhrase)
            ElseIf keyValuePair.Key.StatusCode = 503 Then
                ' Unlike RequestLock, 502 is not mapped here.
                Return New KeyValuePair(Of Integer, String)(503, "Sorry, Server is under maintenance! Please try after few minutes.")
            ElseIf keyValuePair.Key.StatusCode = 505 Then
                Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & keyValuePair.Key.ReasonPhrase)
            Else
                Return New KeyValuePair(Of Integer, String)(105, keyValuePair.Key.ReasonPhrase)
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Returns the status field of the product's patch resource as the server sent it, or one of
    ''' the fixed texts NO INTERNET, FAILED (for any non-200 reply) and EXECUTION EXCEPTION.
    ''' </summary>
    Public Function getPatchStatus() As String
        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return "NO INTERNET"
        End If
        Dim strUrl As String = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/patch"
        log.Info(strUrl)
        Try
            Dim keyValuePair As KeyValuePair(Of HttpResponseMessage, StreamReader) = FormUpload.GetRequest(strUrl, culd_ApiTokenKey)
            If keyValuePair.Key.StatusCode = 200 Then
                ' A 200 body without a status field returns Nothing, and a non-JSON body returns
                ' EXECUTION EXCEPTION.
                Dim patch_status As String = JObject.Parse(keyValuePair.Value.ReadToEnd())("status")
                Return patch_status
            Else
                log.Error(keyValuePair.Key.StatusCode)
                Return "FAILED"
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return "EXECUTION EXCEPTION"
        End Try
    End Function

    ''' <summary>
    ''' Requests a data-reset lock, sending {"dataResetType": purpose} as JSON text. Only a 200
    ''' reply counts as success, after which CONNECT_PDC_STATUS is emptied and one PENDING row is
    ''' written with the version and lock id. The URL carries Main.versionInfo, while the version
    ''' argument is only stored.
    ''' </summary>
    Public Function RequestdataCleanupLock(purpose As String, version As String) As KeyValuePair(Of Integer, String)

        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return New KeyValuePair(Of Integer, String)(120, "Internet not available")
        End If

        Dim strURL As String = Main.webSyncServerPath + "/websync/data-reset/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/lock" + "?version=" + Main.versionInfo
        log.Info(strURL)
        Try

            ServicePointManager.Expect100Continue = False
            Dim request = New JObject()

            request("dataResetType") = purpose


            ' This postRequest call passes a JSON string, where the other calls pass form content.
            Dim Response As KeyValuePair(Of Object, StreamReader) = FormUpload.postRequest(strURL, culd_ApiTokenKey, request.ToString())

            ' Any other 2xx reply falls through to the final Else and returns 105.
            If Response.Key.StatusCode = HttpStatusCode.OK Then
                Dim jObject As JObject = JObject.Parse(Response.Value.ReadToEnd())
                Dim LockId As Long = Val(jObject.SelectToken("id"))
                Dim Status As String = jObject.SelectToken("status")
                Dim conObj As New classConnection(Main.baseDbName)
                conObj.ExecuteQry("TRUNCATE TABLE CONNECT_PDC_STATUS", True, Nothing, 30)

                log.Info("PDC Lock id : " & LockId)
                ' The lock id is stored quoted, as text; DoCloudDataClean,
                ' DoCloudDataCleanStsCheck and deletePDCRequest match it the same way.
                conObj.ExecuteQry("INSERT INTO CONNECT_PDC_STATUS (CPS_VERSION,CPS_LOCKID,CPS_STATUS) VALUES ('" & Replace(version, "'", "''") & "','" & LockId & "','PENDING')", True, Nothing, 30)
                Return New KeyValuePair(Of Integer, String)(0, "Lock Created")
            ElseIf Response.Key.StatusCode = 400 Then
                Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & Response.Key.ReasonPhrase)
            ElseIf Response.Key.StatusCode = 403 Then
                Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & Response.Key.ReasonPhrase)
            ElseIf Response.Key.StatusCode = 500 Then
                Return New KeyValuePair(Of Integer, String)(500, "Unexpect connectplus error - " & Response.Key.ReasonPhrase)
            ElseIf Response.Key.StatusCode = 505 Then
                Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & Response.Key.ReasonPhrase)
            Else
                Return New KeyValuePair(Of Integer, String)(105, Response.Key.ReasonPhrase)
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Starts the cloud data reset with a PUT holding a single empty form pair. Returns False on no
    ''' internet, a failure status or an exception.
    ''' </summary>
    Function DoCloudDataClean(pdc_version As String, lockid As Integer) As Boolean

        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return False
        End If
        Dim strUrl As String = Main.webSyncServerPath + "/websync/data-reset/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "?version=" + Main.versionInfo

        log.Info(strUrl)
        Try
            Dim content As New FormUrlEncodedContent(New KeyValuePair(Of String, String)() {New KeyValuePair(Of String, String)("", "")})
            Dim keyValuePair As KeyValuePair(Of Object, StreamReader) = FormUpload.putRequest(strUrl, culd_ApiTokenKey, content)
            log.Info("Commit sts code : " & keyValuePair.Key.IsSuccessStatusCode)
            If (keyValuePair.Key.IsSuccessStatusCode) Then
                Dim dc As New classConnection(Main.baseDbName)
                ' Only the local row with this lock id moves to DATA_CLEAN_REQUESTED; rows for
                ' other ids are untouched.
                dc.ExecuteQry("UPDATE CONNECT_PDC_STATUS SET CPS_STATUS='DATA_CLEAN_REQUESTED' WHERE CPS_LOCKID='" & lockid & "'", True, Nothing, 30)
                Return True
            Else
                log.Error(keyValuePair.Key.StatusCode)
                Return (False)
            End If

        Catch ex As Exception
            log.Error(ex.Message)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Polls the reset status. Any status other than COMPLETED, any non-200 reply and any exception
    ''' return False and keep the local row.
    ''' </summary>
    Function DoCloudDataCleanStsCheck(pdc_version As String, lockid As Integer) As Boolean

        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return False
        End If
        Dim strUrl As String = Main.webSyncServerPath + "/websync/data-reset/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/status" + "?version=" + Main.versionInfo


        log.Info(strUrl)
        Try

            Dim keyValuePair As KeyValuePair(Of HttpResponseMessage, StreamReader) = FormUpload.GetRequest(strUrl, culd_ApiTokenKey)
            If keyValuePair.Key.StatusCode = 200 Then

                Dim sts As String = JObject.Parse(keyValuePair.Value.ReadToEnd())("status")
                log.Info("Cloud data cleanup request status : " + sts)

                ' The comparison is exact and case-sensitive; only COMPLETED deletes the local row
                ' for this lock id and returns True.
                If sts = "COMPLETED" Then
                    Dim dc As New classConnection(Main.baseDbName)
                    dc.ExecuteQry("delete CONNECT_PDC_STATUS WHERE CPS_LOCKID='" & lockid & "'", True, Nothing, 30)
                    Return (True)
                Else
                    Return (False)
                End If
            Else
                log.Error(keyValuePair.Key.StatusCode)

                Return (False)
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the data-reset lock on the server and, on success, the local row for that lock id.
    ''' Failure statuses map like those in RequestdataCleanupLock.
    ''' </summary>
    Function deletePDCRequest(pdc_version As String, lockid As Integer) As KeyValuePair(Of Integer, String)

        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            ' Here no internet gives 110, not the 120 used by the other lock methods.
            Return New KeyValuePair(Of Integer, String)(110, "NO INTERNET")
        End If
        Dim strUrl As String = Main.webSyncServerPath + "/websync/data-reset/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/lock/" + lockid.ToString() + "?version=" + Main.versionInfo


        log.Info(strUrl)
        Try
            Dim keyValuePair As KeyValuePair(Of Object, StreamReader) = FormUpload.deleteRequest(strUrl, culd_ApiTokenKey)
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Dim dc As New classConnection(Main.baseDbName)
                ' The local row is removed only after the server confirms, so a failed delete
                ' keeps it for another attempt.
                dc.ExecuteQry("delete CONNECT_PDC_STATUS WHERE CPS_LOCKID='" & lockid & "'", True, Nothing, 30)
                Return New KeyValuePair(Of Integer, String)(0, "Success")
            Else
                If keyValuePair.Key.StatusCode = 400 Then
                    Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & keyValuePair.Key.ReasonPhrase)
                ElseIf keyValuePair.Key.StatusCode = 403 Then
                    Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & keyValuePair.Key.ReasonPhrase)
                ElseIf keyValuePair.Key.StatusCode = 500 Then
                    Return New KeyValuePair(Of Integer, String)(500, "Unexpect connectplus error - " & keyValuePair.Key.ReasonPhrase)
                ElseIf keyValuePair.Key.StatusCode = 505 Then
                    Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & keyValuePair.Key.ReasonPhrase)
                Else
                    Return New KeyValuePair(Of Integer, String)(105, keyValuePair.Key.ReasonPhrase)
                End If
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, "Error Occurred")
        End Try
    End Function
    ''' <summary>
    ''' Deletes the patch lock with this id on the server; this method does not touch
    ''' CONNECT_LOCK_STATUS.
    ''' </summary>
    Public Function releaseLock(ByVal Lockid As Long) As KeyValuePair(Of Integer, String)
        If Not internetAvilabilty.IsInternetOn Then
            internetAvilabilty.isInterNetException = True
            Return New KeyValuePair(Of Integer, String)(120, "Internet not available")
        End If

        Dim strUrl As String = Main.upgradeServerPath + "/upgrader/user/" + cuLd_customerId + "/product/" + culd_prodname.ToString().ToLower() + "/lock/" + Lockid.ToString()

        log.Info(strUrl)
        Try
            Dim keyValuePair As KeyValuePair(Of Object, StreamReader) = FormUpload.deleteRequest(strUrl, culd_ApiTokenKey)
            ' Any 2xx reply counts as released; the other statuses map like those in
            ' RequestServerPatch, without 503.
            If keyValuePair.Key.IsSuccessStatusCode = True Then
                Return New KeyValuePair(Of Integer, String)(0, "Success")
            Else
                If keyValuePair.Key.StatusCode = 400 Then
                    Return New KeyValuePair(Of Integer, String)(400, "Wrong API contract - " & keyValuePair.Key.ReasonPhrase)
                ElseIf keyValuePair.Key.StatusCode = 403 Then
                    Return New KeyValuePair(Of Integer, String)(403, "Invalid auth token - " & keyValuePair.Key.ReasonPhrase)
                ElseIf keyValuePair.Key.StatusCode = 500 Then
                    Return New KeyValuePair(Of Integer, String)(500, "Unexpect connectplus error - " & keyValuePair.Key.ReasonPhrase)
                ElseIf keyValuePair.Key.StatusCode = 505 Then
                    Return New KeyValuePair(Of Integer, String)(505, "Product version mismatch - " & keyValuePair.Key.ReasonPhrase)
                Else
                    Return New KeyValuePair(Of Integer, String)(105, keyValuePair.Key.ReasonPhrase)
                End If
            End If
        Catch ex As Exception
            log.Error(ex.Message)
            Return New KeyValuePair(Of Integer, String)(110, ex.Message)
        End Try
    End Function

End Class
