' Serves a sync dashboard with data and actions. It reads sync history, status and error tables,
' licence and customer values, and database health results, and it can start the SQL Server
' service and set status flags. The constructor must finish its setup calls before objCn exists.
' Methods that use objCn work on the main database named by the local DBNAME setting, while
' methods that take a database name open their own classConnection to it. Most failures are logged
' through WriteErrorLog and come back as Nothing, an empty string, "Failure" or False. Callers
' must check for those instead of catching exceptions. SQL is built by string concatenation, with
' sqlText and sqlName escaping the values and names that get embedded.
Imports Microsoft.Win32
Imports System.ServiceProcess

Public Class dashBoardDataLayer
    ''' <summary>
    ''' Connection to the main database, created last in the constructor. If any setup step throws,
    ''' it stays Nothing, and every later method that uses it fails inside its own error handling.
    ''' </summary>
    Private objCn As classConnection
    ''' <summary>
    ''' Late-bound accounts object built by CreateAccObject. It is reset on every call, so it never
    ''' carries over between calls.
    ''' </summary>
    Public AccountsDLL As Object = Nothing
    Dim maindbname As String
    ''' <summary>
    ''' Product code given to the constructor. CreateAccObject picks its branch from this field, not
    ''' from its own ProdName argument.
    ''' </summary>
    Dim prdname As String
    Sub New(pname As String)
        Try
            ' The order matters: the two setup calls run before getLocalData is asked for DBNAME,
            ' and the connection is built only once the name is known.
            prdname = pname
            InitApplicationPrep(prdname)
            initializeConnectionObject(prdname)
            maindbname = getLocalData("DBNAME", "LOCAL")
            objCn = New classConnection(maindbname)
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "CreateAccObject", True)
        End Try
    End Sub
    Public Function getServerInfo() As serverinfo

        Dim sinfo As New serverinfo
        ' Uppercased so the matching below ignores case. The tests run top to bottom and the first
        ' match wins. Any server that matches none of them falls through to the live settings.
        Dim conn As String = getLocalData("GFTSERVER", "LOCAL").ToString.ToUpper
        If conn.Contains("LABTEST") Or conn.Contains("SAMTEST") Then
            ' The URLs are returned with their ##custid## and ##prod## tokens still in place.
            sinfo.upgradeURL = "http://##custid##.staging-portal.example"
            sinfo.websyncURL = "http://##prod##-upload.staging-portal.example"
            sinfo.env = "cp_qa"

        ElseIf conn.Contains("SUPPORT.EXAMPLE") Then
            sinfo.upgradeURL = "https://##custid##.live-portal.example"
            sinfo.websyncURL = "https://##prod##-upload.live-portal.example"
            sinfo.env = "cp_live"
        ElseIf conn.Contains("SUPPORT-PREPROD.EXAMPLE") Then
            sinfo.upgradeURL = "http://##custid##.preprod-portal.example"
            sinfo.websyncURL = "http://##prod##-upload.preprod-portal.example"
            sinfo.env = "cp_qa"
        Else
            sinfo.upgradeURL = "https://##custid##.live-portal.example"
            sinfo.websyncURL = "https://##prod##-upload.live-portal.example"
        sinfo.env = "cp_live"

        End If

        Return sinfo

    End Function
    Public Function getServerPath() As String
        Dim ServerPath As String = ""
        Try
            ServerPath = getLocalData("GFTPROV_SERVERPATH", "LOCAL")
            ' In VB, comparing a string to Nothing is also true for "", so both tests catch an
            ' empty setting. The fallback is the GFTSERVER setting.
            If ServerPath = Nothing Or ServerPath = "" Then
                ServerPath = getLocalData("GFTSERVER", "LOCAL")
            End If

        Catch ex As Exception
            ' This fallback sits outside the Try, so if reading GFTSERVER fails here too, the
            ' exception reaches the caller.
            ServerPath = getLocalData("GFTSERVER", "LOCAL")
        End Try
        Return ServerPath
    End Function

    Public Function getDTable(ByVal fetchQry As String) As DataTable
        Try
            ' On an exception the error is logged and the function returns its default value,
            ' Nothing, not an empty table.
            getDTable = objCn.GetDataTable(fetchQry, Nothing)
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getDTable", True)

        End Try
    End Function

    Public Function getLastSyncId() As DataTable
        Try
            ' The newest outbound header is the one with the highest WOH_ID. Its id is what
            ' getLastSyncPartFiles expects.
            getLastSyncId = objCn.GetDataTable("select top 1 WOH_ID from  WSYNC_OUTBOUND_HDR  order by woh_id desc ", Nothing)


        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getLastSyncId", True)

        End Try
    End Function

    Public Function getLastSyncPartFiles(id As Integer) As DataTable
        Try
            ' The id is an Integer, so concatenating it cannot inject quotes. Returns one row per
            ' chunk file of that header.
            getLastSyncPartFiles = objCn.GetDataTable("select WOD_CHUNKFILE_NAME as FileName ,WOD_STS_CODE as StatusCode ,wod_Sts as Status from WSYNC_OUTBOUND_DTL where WOD_HDR_ID =" & id, Nothing)


        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getLastSyncPartFiles", True)

        End Try
    End Function


    Public Function getLastTenError() As DataTable
        Try

            ' The ten newest websync_info entries, newest first, with columns renamed for display.
            getLastTenError = objCn.GetDataTable("select top 10 wi_id as Id, wi_date as [Last Date], wi_message as Message, wi_type as MessageType from websync_info order by wi_id desc", Nothing)


        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getLastSyncPartFiles", True)

        End Try

    End Function

    Public Function getLastSyncdetails() As DataTable
        Try

            ' Status is mapped as C to S and F to F. Any other value, including NULL, becomes I.
            ' ORDER BY 1 DESC takes the row with the latest sync date.
            getLastSyncdetails = objCn.GetDataTable("SELECT TOP 1 WLS_LASTSYNC_DT, CASE WHEN WLS_LASTSYNC_STS ='C' THEN 'S' WHEN  WLS_LASTSYNC_STS ='F' THEN  'F' ELSE 'I' END as Status FROM WEBSYNC_LAST_SYNC_STATUS ORDER BY 1 DESC", Nothing)

        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getLastSyncdetails", True)

        End Try

    End Function
    Public Function getLastSyncDateLeft() As String
        Try
            ' Counts the days from the newest header's transaction date to now. With no headers at
            ' all, ISNULL gives 0. A header dated seven days ago gives "7". On an error the result
            ' is Nothing.
            Return objCn.GetValueFromTbl("select ISNULL(DATEDIFF(day,(select top 1 woh_tran_Date as LastSyncDate from WSYNC_OUTBOUND_HDR order by WOH_ID desc),GETDATE()),0) as lastSyncDate", True, Nothing, 30)
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getLastSyncDateLeft", True)

        End Try
    End Function

    Public Function getLastError() As DataTable
        Try


            ' Only the single newest websync_info entry, whatever its type.
            getLastError = objCn.GetDataTable("select top 1 wi_operation as Title, wi_message as Message , wi_type as Error from websync_info order by wi_id desc", Nothing)

        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getLastError", True)

        End Try
    End Function

    Public Function getHistory() As DataTable
        Try
            ' Same ordering as getLastSyncId, so row one here is the header that getLastSyncId
            ' returns.
            getHistory = objCn.GetDataTable("select top 10  WOH_id as Id, WOH_TRAN_DATE as [Last Date], WOH_FILE_NAME as FileName from WSYNC_OUTBOUND_HDR order by WOH_ID desc", Nothing)

        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getHistory", True)

        End Try
    End Function

    ''' <summary>
    ''' True only when HKCU\Software\Evvevo has a non-empty NTPATH, the NETTRADE query returns a
    ''' table, and basedb holds a user table NT_VER_UPDATE. The key is opened writable, so missing
    ''' write access throws and gives False like any other error.
    ''' </summary>
    Public Function isNTEnviroinment(basedb As Object) As Boolean
        Try
            Dim regKey As RegistryKey
            Dim reponame As String = ""
            regKey = Registry.CurrentUser.OpenSubKey("Software\Evvevo", True)
            If Not regKey Is Nothing Then
                reponame = regKey.GetValue("NTPATH")
            End If
            ' With no key or no NTPATH value, reponame stays "" and the database checks are
            ' skipped.
            If reponame <> "" Then
                If objCn.GetDataTable("SELECT * FROM SYS.DATABASES WHERE NAME LIKE '%NETTRADE%'", Nothing) IsNot Nothing Then


                    ' basedb is bracket-quoted by sqlName and used as the database part of a
                    ' three-part name, so the count is taken in that database's catalog and not
                    ' the main one.
                    If objCn.GetValueFromTbl("SELECT COUNT(UID) AS ID FROM " & sqlName(basedb) & "..SYSOBJECTS WHERE TYPE = 'U' AND NAME ='NT_VER_UPDATE'", True, Nothing, 30) > 0 Then
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Function getCustId() As String
        Try
            ' Reads the shop row flagged msm_default=1. If the value is NULL or missing, ToString
            ' throws, the error is logged, and an empty string is returned.
            Return objCn.GetValueFromTbl("select MSM_CUSTOMERID from med_shop_mast where msm_default=1", True, Nothing, 30).ToString
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getCustId", True)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Has no error handling, so database or cipher failures reach the caller. The prdname
    ''' parameter hides the field of the same name inside this method.
    ''' </summary>
    Public Function getApiKey(prdname As String, env As String) As String
        Dim cust As String = objCn.GetValueFromTbl("select MSM_CUSTOMERID from med_shop_mast where msm_default=1", True, Nothing, 30)
        Dim str As String
        Dim apiKey As String
        Dim blowfiskey As String = objCn.GetValueFromTbl("select addon_apikey from med_addon_lic_mast where addon_prod_code=706", True, Nothing, 30)
        ' The stored add-on key is decrypted with mode "D" and an empty third argument, the same
        ' way getConnectplusToken does it.
        apiKey = solbeniaBlowFishEncFromLic.getBlowFishValue("D", blowfiskey, "")
        ' The customer id goes in unquoted, so the JSON is well-formed only if the id is numeric.
        ' For example, id 42, token k and product P give {"user":42,"apiToken":"k","product":"P"}.
        str = "{""user"":" + cust + ",""apiToken"":""" + apiKey + """,""product"":""" + prdname + """}"
        ' The JSON is then encrypted with mode "E", with env (such as the value from
        ' getServerInfo) as the third argument.
        Dim str1 As String = solbeniaBlowFishEncFromLic.getBlowFishValue("E", str, env)
        Return str1
    End Function
    Public Function doEncAPIKEy(str As String) As String
        ' Uses the same encryption as getApiKey but with an empty third argument instead of an
        ' environment.
        Dim str1 As String = solbeniaBlowFishEncFromLic.getBlowFishValue("E", str, "")
        Return str1
    End Function
    Public Function getVersion(product_name As String) As String
        Try
            Dim version As String = ""
            version = objCn.GetValueFromTbl("SELECT MSM_RCVER FROM MED_SHOP_MAST WHERE MSM_DEFAULT=1", True, Nothing, 30)
            If product_name.ToUpper = "RPOS7" Then
                version = "7.0.0.RC" + version
            ElseIf product_name.ToUpper = "RPOS6" Then
                Dim ver2() As String = Split(version, ".")
                If ver2.Length = 1 Then
                    ' The part before the dot needs at least three characters. With two, the last
                    ' Insert is out of range, and the catch returns an empty string.
                    version = ver2(0).ToString.Insert(1, ".").Insert(3, ".").Insert(5, ".")
                Else
                    version = ver2(0).ToString.Insert(1, ".").Insert(3, ".").Insert(5, ".") & "_" & ver2(1).ToString
                End If
            ElseIf product_name.ToUpper = "DE6" Then
                ' For this product code, and for any code not listed, the raw value from the
                ' database is returned unchanged.
                version = version
            End If

            Return version
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getCustId", True)
            Return String.Empty
        End Try
    End Function

    Public Function getIdentity() As String
        Try
            Dim decrypirfval As String = ""
            Dim dt As New DataTable
            dt = objCn.GetDataTable("SELECT MSM_RAD_LIC_NO,msm_prod_code FROM MED_SHOP_MAST WHERE MSM_DEFAULT = 1 ", Nothing)
            ' If several default rows exist, only the last one counts. With no rows, the result is
            ' an empty string.
            For Each row As DataRow In dt.Rows

                ' Dashes are removed from the licence number and the decrypted product code is
                ' appended. For example, "AB-12" plus a decrypted "X" gives "AB12X".
                decrypirfval = Replace(row("MSM_RAD_LIC_NO").ToString, "-", "") & fndecript(row("msm_prod_code").ToString, "lambent")


            Next

            Return decrypirfval
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getIdentity", True)
            Return String.Empty
        End Try
    End Function

    Public Function getConnectplusToken() As String
        Try
            ' The same decryption getApiKey applies to the add-on key, but here a failure is
            ' logged and returns an empty string.
            Return solbeniaBlowFishEncFromLic.getBlowFishValue("D", objCn.GetValueFromTbl("SELECT addon_apikey from med_addon_lic_mast where addon_prod_code = 706", True, Nothing, 30).ToString, "")
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getConnectplusToken", True)
            Return String.Empty
        End Try
    End Function


    Public Function getAdminContactCheck() As String
        ' Only a mobile number 8 to 14 characters long counts, and only for employee 1.
        ' updateAdminMobileNumber writes that same row without checking length.
        Dim num As String = objCn.GetValueFromTbl("SELECT isnull(REM_MOBILE,'') as REM_MOBILE FROM RSM_EMPLOYEE_MASTER WHERE REM_EMP_ID=1 and len(rem_mobile) > 7 and len(rem_mobile) < 15", True, Nothing, 30)
        ' If there is no matching row or the value is empty, the check fails.
        If Not String.IsNullOrEmpty(num) Then
            Return "Success"
        End If
        Return "Failure"
    End Function

    Public Function getWebreporterInstallationState() As String
        ' The value is converted to Integer implicitly, so a non-numeric property value throws.
        ' There is no Try here, so that exception reaches the caller.
        Dim status As Integer = objCn.GetValueFromTbl("SELECT isnull(PROP_VALUE,0) FROM PROJECT_PROPERTIES WHERE PROP_NAME='WR_INSTALLATION_STATUS_POSTED_TO_SAM'", True, Nothing, 30)
        If status = 1 Then
            Return "Success"
        End If
        Return "Failure"
    End Function

    Public Function get_hq_vss_install_st() As Dictionary(Of String, Integer)
        Dim dt As DataTable = New DataTable()
        Dim result As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)
        ' One dictionary collects keys from two tables: the tran types ISHQE and ISVSS, then the
        ' property name.
        dt = objCn.GetDataTable("SELECT MSQM_TRAN_SLNO,MSQM_TRAN_TYPE FROM MED_SEQ_MAST WHERE MSQM_TRAN_TYPE IN('ISHQE','ISVSS')", Nothing)
        For i = 0 To dt.Rows.Count - 1
            ' Dictionary.Add throws on a duplicate key, and values are converted to Integer
            ' implicitly. Either failure reaches the caller, because the method has no error
            ' handling.
            result.Add(dt.Rows(i)("MSQM_TRAN_TYPE").ToString, dt.Rows(i)("MSQM_TRAN_SLNO"))
        Next
        dt = objCn.GetDataTable("SELECT PROP_NAME,PROP_VALUE FROM PROJECT_PROPERTIES WHERE PROP_NAME='WR_INSTALLATION_STATUS_POSTED_TO_SAM'", Nothing)
        For i = 0 To dt.Rows.Count - 1
            result.Add(dt.Rows(i)("PROP_NAME").ToString, dt.Rows(i)("PROP_VALUE"))
        Next
        Return result
    End Function

    Public Function executeStoredProcedure(procedure_name As String, dbname As String) As String
        Try
            ' @RESULT must be in the output map before the call so that its value can be read back
            ' afterwards.
            Dim outputParams As Dictionary(Of String, String) = New Dictionary(Of String, String)()
            Dim txt As String = ""
            Dim inputparm As Dictionary(Of String, String) = New Dictionary(Of String, String)()
            inputparm.Add("@iswebsync", "1")
            outputParams.Add("@RESULT", "")
            ' Runs on its own connection to dbname, not on objCn.
            Dim ocn = New classConnection(dbname)
            txt = procedure_name
            ocn.ExecuteStoredProcedure(txt, inputparm, outputParams, 1000000)
            ' The result has fields separated by "##" and the first field is the status. For
            ' example, "1##done" gives Success and "0##msg" gives Failure. A missing key or any
            ' other exception is logged and falls through to Failure.
            Dim valu() As String = Split(outputParams("@RESULT"), "##")

            If valu(0) = "1" Then
                Return "Success"
            Else
                Return "Failure"
            End If
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "executeStoredProcedure", True)

        End Try
        Return "Failure"
    End Function

    Public Function DBConsitencyCheck(dbname As String) As List(Of String)
        Dim results As New List(Of String)
        Try

            Dim ocn As New classConnection(dbname)
            ' The integrity procedure writes its findings to DBCC_HISTORY_4_SP, and the next query
            ' reads them back. The database name is passed as an escaped string literal.
            ocn.ExecuteQry("exec [usp_CheckDBIntegrity_4_SP] '" & sqlText(dbname) & "'", True, Nothing, 30000)
            Dim dt As DataTable = ocn.GetDataTable("select distinct(MessageText) from DBCC_HISTORY_4_SP where MessageText like '%allocation errors%' and MessageText like '%consistency errors%'", Nothing)
            For Each r As DataRow In dt.Rows
                Dim msg As String = r("MessageText").ToString
                ' A message is kept unless it reports zero for both counts. \b makes sure "10
                ' allocation" is not read as zero. For example, "0 allocation errors and 2
                ' consistency errors" is kept.
                If Not (Text.RegularExpressions.Regex.IsMatch(msg, "\b0 allocation") And Text.RegularExpressions.Regex.IsMatch(msg, "\b0 consistency")) Then
                    results.Add(msg)
                End If
            Next
            ' An empty list means no errors were found. After an exception, the list holds
            ' whatever was collected before the failure.
            Return results
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "executeStoredProcedure", True)
            Return results
        End Try
    End Function

    Public Function isActivate() As String
        Dim value_ As String = ""
        Try
            value_ = objCn.GetValueFromTbl("select isnull(wls_isactive,'N') from WEBSYNC_LAST_SYNC_STATUS", True, Nothing, 30)
            ' A NULL or empty result becomes "N". An exception gives "", so callers can tell a
            ' failed read from an inactive state.
            If value_ = Nothing Then
                value_ = "N"
            End If
            Return value_
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function isSqlServiceRunning() As Boolean

        Try
            ' A named SQL Server instance runs as the Windows service MSSQL$<instance>. If that
            ' service does not exist, reading Status throws and the method returns False.
            Dim SVCMonitor As ServiceController = New ServiceController("MSSQL$" & objAP.pConn_instance)
            isSqlServiceRunning = False
            ' Each transitional state is first waited out for up to two minutes and then pushed
            ' toward Running. WaitForStatus throws TimeoutException when the time runs out, which
            ' gives False.
            Select Case SVCMonitor.Status
                Case ServiceProcess.ServiceControllerStatus.Running
                    Return True
                Case ServiceProcess.ServiceControllerStatus.Stopped
                    ' Starting or continuing a service needs the matching Windows rights. If the
                    ' call is refused, the exception gives False.
                    SVCMonitor.Start()
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                    Return True
                Case ServiceProcess.ServiceControllerStatus.Paused
                    SVCMonitor.Continue()
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                    Return True
                Case ServiceProcess.ServiceControllerStatus.StopPending
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, New TimeSpan(0, 2, 0))
                    SVCMonitor.Start()
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                    Return True
                Case ServiceProcess.ServiceControllerStatus.StartPending
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                    Return True
                Case ServiceProcess.ServiceControllerStatus.ContinuePending
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                    Return True
                Case ServiceProcess.ServiceControllerStatus.PausePending
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Paused, New TimeSpan(0, 2, 0))
                    SVCMonitor.Continue()
                    SVCMonitor.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                    Return True
                Case Else
                    Return False
            End Select

        Catch ex As ServiceProcess.TimeoutException
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Function CheckOnline(dbname As String) As String

        Try
            Dim ocn As New classConnection(dbname)
            ' DATABASEPROPERTYEX returns the database state as text, such as ONLINE or OFFLINE. An
            ' empty string means the query failed.
            Return ocn.GetValueFromTbl("SELECT DATABASEPROPERTYEX('" + sqlText(dbname) + "', 'Status') AS DBStatus ", True, Nothing, 30)

        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "CheckOnline", True)
            Return String.Empty
        Finally
        End Try

    End Function
    Public Function IsDbOnline(dbname As String) As DataTable
        Try
            Dim ocn As New classConnection(dbname)
            ' Returns at most one sys.databases row. A name that does not exist gives an empty
            ' table, the same as an error does.
            Dim dt As DataTable = ocn.GetDataTable("select user_access,is_read_only,state,name,user_access_desc,state_desc from sys.databases where name in('" + sqlText(dbname) + "')", Nothing)
            Return dt
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "IsDbOnline", True)
            Return New DataTable
        Finally
        End Try

    End Function
    Public Function CheckDb(dbname As String) As DataTable

        Try
            Dim ocn As New classConnection(dbname)
            ' WITH TABLERESULTS returns the DBCC CHECKDB messages as rows instead of informational
            ' messages, so GetDataTable can capture them.
            Dim dt As DataTable = ocn.GetDataTable("dbcc checkdb('" + sqlText(dbname) + "') with tableresults", Nothing)
            Return dt
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "CheckDb", True)
            Return New DataTable
        Finally
        End Try

    End Function
#Region "CreateAccObject"
    Public Function CreateAccObject(ProdName As String, productPath As String, dblist As List(Of dblist)) As String
        Dim strval As String = ""
        AccountsDLL = Nothing
        Try
            ' This is always true, because the line above has just cleared the field. A new COM
            ' object is built on every call.
            If AccountsDLL Is Nothing Then
                If prdname.ToUpper = "RPOS7" Then
                    ' CreateObject resolves the ProgID at run time from a product prefix, the
                    ' compile type held by objAP and a fixed class name. Every call on AccountsDLL
                    ' is late-bound.
                    AccountsDLL = CreateObject("AccountsRetail" & objAP.pAPP_CompileType & ".clsSOLBENIAAccounts")
                    AccountsDLL.TracDBConnection("RPOS7")
                    strval = AccountsDLL.ColumnCompare(productPath)
                ElseIf prdname.ToUpper = "RPOS6" Then
                    AccountsDLL = CreateObject("AccountsFNB" & objAP.pAPP_CompileType & ".clsSOLBENIAAccounts")
                    AccountsDLL.TracDBConnection("RPOS")
                    strval = AccountsDLL.ColumnCompare(productPath)
                ElseIf prdname.ToUpper = "DE6" Then
                    AccountsDLL = CreateObject("AccountsDIST" & objAP.pAPP_CompileType & ".clsSOLBENIAAccounts")
                    Dim audituser As String = ""
                    Dim base As String = ""
                    Dim base_pos As String = ""
                    Dim company As String = ""
                    Dim trac As String = ""
                    Dim dbset As Integer
                    For Each dbdetail As dblist In dblist
                        ' DBType is matched in lowercase, and entries with any other type are
                        ' ignored. Each list is joined with commas. For example, two trac entries
                        ' T1 and T2 give "T1,T2".
                        Select Case dbdetail.DBType.ToLower()
                            Case "audit"
                                audituser = audituser + IIf(audituser <> "", "," & dbdetail.DBName, dbdetail.DBName)
                            Case "trac_master"
                                base = base + IIf(base <> "", "," & dbdetail.DBName, dbdetail.DBName)
                            Case "company_db"
                                company = company + IIf(company <> "", "," & dbdetail.DBName, dbdetail.DBName)
                            Case "trac"
                                ' If several trac entries exist, dbset is taken from the last one.
                                ' With none, it stays 0.
                                dbset = dbdetail.dbset
                                trac = trac + IIf(trac <> "", "," & dbdetail.DBName, dbdetail.DBName)
                            Case "base"
                                base_pos = base_pos + IIf(base_pos <> "", "," & dbdetail.DBName, dbdetail.DBName)
                        End Select
                    Next
                    AccountsDLL.TracDBConnection("DE", False, dbset.ToString)
                    strval = AccountsDLL.ColumnCompare(productPath, audituser, company, trac, base)
                End If
            End If
            ' A product code outside the three branches returns an empty string.
            Return strval
        Catch ex As Exception
            ' Shows a message box, logs the error, and rethrows it. Unlike most methods here,
            ' failures reach the caller.
            MsgBox(ex.Message)
            Call WriteErrorLog(ex.Message, True, "frmUpdate", "CreateAccObject", True)
            Throw ex

        End Try
    End Function
#End Region
    Public Function ExecuteStartService()
        Try
            ' Clears the suspended flag on every status row. getIsDataGeneration reports Online
            ' only when this flag is 0.
            objCn.ExecuteQry("UPDATE WEBSYNC_LAST_SYNC_STATUS Set WLS_ISSUSPENDED = 0", True, Nothing, 30000)

        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "ExecuteStartService", True)
        End Try

    End Function

    Public Function checkIndexMatch(dbname As String) As Boolean
        Dim bCn As classConnection = New classConnection(dbname)
        Try
            ' Compares the number of tables flagged for indexing with the number of indexes whose
            ' names contain IDX_HQ_TIMESTAMP. For example, 12 flagged tables and 12 such indexes
            ' give True.
            Dim indexflds_count As Object = bCn.GetValueFromTbl("SELECT COUNT(CTL_TABLENAME) AS INDEXCOUNT FROM VU_CONNECT_TABLE_LIST WHERE CTL_IS_INDEX=1", True, Nothing, 30)
            Dim indexCount As Object = bCn.GetValueFromTbl("SELECT COUNT(*)  AS INDEXCOUNT FROM SYS.INDEXES WHERE NAME LIKE('%IDX_HQ_TIMESTAMP%')", True, Nothing, 30)
            ' Both counts are Object values, so the = comparison is late-bound. On an exception,
            ' control leaves the Try and the function returns the Boolean default, False.
            If indexflds_count = indexCount Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try

    End Function

    Public Function doRepairIndex(spname As String, input As Dictionary(Of String, String), output As Dictionary(Of String, String))
        Try
            ' The add-on is marked not activated before the procedure runs, and this is not undone
            ' if the procedure fails.
            objCn.ExecuteQry("UPDATE MED_ADDON_META SET MAM_IS_ACTIVATED='N' WHERE MAM_ADDON_CODE=706", True, Nothing, 30000)
            objCn.ExecuteStoredProcedure(spname, input, output, 3000000)
            ' The caller must have put @RESULT in output. If it is missing, the lookup throws and
            ' the result is "Failure".
            Return output("@RESULT")

        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "doRepairIndex", True)
            Return "Failure"
        End Try
    End Function

    Public Function getIsDataGeneration() As String

        Try
            Dim valu As String = ""
            Dim isSus As String = ""
            isSus = objCn.GetValueFromTbl("Select TOP 1 WLS_ISSUSPENDED FROM WEBSYNC_LAST_SYNC_STATUS ", True, Nothing, 30)
            ' VB treats Nothing and "" as equal here, so an empty or missing flag reports
            ' Suspended. Only "0" gives Online, and any other value is Suspended too. On an
            ' exception the function returns Nothing.
            If isSus <> Nothing Then

                If isSus.ToString = "0" Then
                    valu = "Online"
                Else
                    valu = "Suspended"
                End If

            Else
                valu = "Suspended"
            End If
            Return valu
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getIsDataGeneration", True)

        End Try
    End Function
    Public Function ExecuteStartDashBoard()

        Try
            ' Makes sure a status row exists. With no row, one is inserted as active and not
            ' suspended. Otherwise only the active flag is set, on every row, and the suspended
            ' state is left as it is.
            If objCn.GetValueFromTbl("Select count(*) from WEBSYNC_LAST_SYNC_STATUS", True, Nothing, 30) = 0 Then
                objCn.ExecuteQry("insert into websync_last_sync_status(wls_isActive,wls_isSuspended)  values('Y',0)", True, Nothing, 30000)
            Else
                objCn.ExecuteQry("update WEBSYNC_LAST_SYNC_STATUS set wls_isActive = 'Y'", True, Nothing, 30000)
            End If

        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "ExecuteStartDashBoard", True)

        End Try
    End Function


    Public Function ExecuteSuccessUpdate(productName As String)

        Try
            ' Sets the sequence counter for the CONNECPLUS tran type to 1.
            objCn.ExecuteQry("UPDATE MED_SEQ_MAST SET MSQM_TRAN_SLNO=1 WHERE MSQM_TRAN_TYPE='CONNECPLUS'", True, Nothing, 30000)
            ' Marks as synced only the databases whose certified_status is neither NULL nor empty.
            objCn.ExecuteQry("UPDATE CONNECT_DB_LIST SET IS_SYNC = 1  where isnull(certified_status,'')<>'' ", True, Nothing, 30000)


        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "ExecuteStartDashBoard", True)

        End Try
    End Function


    Public Function getDBValidationErrors(dblist As List(Of String), basedbname As String) As DataTable
        Try
            Dim ocn As New classConnection(basedbname)
            Dim dt As New DataTable
            Dim qry As String
            ' The base database comes first, then one UNION ALL branch per name. For example, base
            ' B and list [C1] give select * from [B]..TBL_PK_VALIDATION_RESULT UNION ALL select *
            ' from [C1]..TBL_PK_VALIDATION_RESULT.
            qry = "select * from " & sqlName(basedbname) & "..TBL_PK_VALIDATION_RESULT"
            For Each dbname As String In dblist
                qry = qry + " UNION ALL select * from " + sqlName(dbname) + "..TBL_PK_VALIDATION_RESULT"
            Next
            ' UNION ALL with select * needs the same column layout in every database's table. If
            ' it differs, the query fails, the error is logged and Nothing is returned.
            dt = ocn.GetDataTable(qry, Nothing)
            Return dt
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getPrimaryValidationErrors", True)
        End Try
    End Function

    Public Function getSAMPostDetails(basedbname As String, detail As String) As DataTable
        Dim ocn As New classConnection(basedbname)
        Dim dt As New DataTable
        ' "CUST" returns every shop master row. "SAM" returns the issue rows not yet posted
        ' successfully. Any other value returns an empty table.
        If detail = "CUST" Then
            dt = ocn.GetDataTable("select MSM_LIC_VALUE,MSM_RAD_LIC_NO,msm_prod_code,MSM_CUSTOMERID  from med_shop_mast", Nothing)
        ElseIf detail = "SAM" Then
            dt = ocn.GetDataTable("select * from Product_IssueLog_SAMPost where isnull(SAM_Response_Success_Status,0)=0", Nothing)
        End If
        Return dt
    End Function

    Public Function updateSAMBeforePostError(basedbname As String, version As String, issueDateTime As String, issue_category As String, priority As String, severity As String, support_sts As String, description As String, userid As String, systemname As String, complaint_code As String)
        Dim ocn As New classConnection(basedbname)
        ' Arguments and columns are in different orders: support_sts goes into STATUS, and
        ' SAM_RESPONSE_STATUS always starts as '0'. Every text value is escaped with sqlText.
        Dim qry As String = "INSERT INTO PRODUCT_ISSUELOG_SAMPOST(VERSION,ISSUEDATETIME,ISSUECATEGORY,PRIORITY,SEVERITY,DESCRIPTION,USERID,SYSTEMNAME,STATUS,COMPLAINT_CODE,SAM_RESPONSE_STATUS)" & _
            "VALUES('" + sqlText(version) + "','" + sqlText(issueDateTime) + "','" + sqlText(issue_category) + "','" + sqlText(priority) + "','" + sqlText(severity) + "','" + sqlText(description) + "','" + sqlText(userid) + "','" + sqlText(systemname) + "','" + sqlText(support_sts) + "','" + sqlText(complaint_code) + "','0')"
        ocn.ExecuteQry(qry, True, Nothing, 30000)

    End Function

    Public Function updateSAMAfterPostError(basedbname As String, id As String, samurl As String, sam_response_status As String, sam_res_id As String, sam_res_success_sts As Integer)
        Dim ocn As New classConnection(basedbname)
        ' The success status is an Integer and is concatenated unquoted. Setting it to a non-zero
        ' value removes the row from the "SAM" results of getSAMPostDetails, which keep only rows
        ' where it is 0.
        Dim qry As String = "UPDATE PRODUCT_ISSUELOG_SAMPOST Set SAMURL = '" + sqlText(samurl) + "', SAM_RESPONSE_STATUS = '" + sqlText(sam_response_status) + "', SAM_RESPONSE_ID = '" + sqlText(sam_res_id) + "',SAM_Response_Success_Status = " & sam_res_success_sts & ""
        ' The row is matched on id, which is compared as an escaped string literal.
        qry = qry + " where id='" + sqlText(id) + "'"
        ocn.ExecuteQry(qry, True, Nothing, 30000)
    End Function

    Public Function decrypt(value As String) As String
        ' Decrypts with the same fixed key that getIdentity uses for product codes.
        Return fndecript(value, "lambent")
    End Function

    Public Function getMD5(value As String) As String
        ' MD5 here is a class with DigestStrToHexStr, so the digest comes back as a hex string.
        Dim md5 As New MD5
        Return md5.DigestStrToHexStr(value)

    End Function

    Public Function getVersionId(basedbname As String) As String
        Dim versionid As String
        Try
            Dim ocn As New classConnection(basedbname)
            ' Appends "_" and the text between the first '[' and ']' of the extended id when that
            ' id is non-empty. For example, "5.2" with "x[17]" gives "5.2_17". If the extended id
            ' has no brackets, SUBSTRING gets a negative length and errors, and Nothing is
            ' returned.
            versionid = ocn.GetValueFromTbl("select gpc_crnt_verid+(case when isnull(GPC_EXT_VERID,'')<>'' then '_' + substring(gpc_ext_verid, charindex('[',gpc_ext_verid)+1, charindex(']',gpc_ext_verid)-(charindex('[',gpc_ext_verid)+1)) else '' end) from solbenia_product_config", True, Nothing, 30)
        Catch ex As Exception
            Call WriteErrorLog(ex.Message, True, "dashBoardDataLayer", "getPrimaryValidationErrors", True)
        End Try
        Return versionid
    End Function
    Public Function sqlVersionCheck() As Boolean
        Try
            Dim ocn As New classConnection("master")
            Dim dt As Object
            dt = ocn.GetValueFromTbl("SELECT @@VERSION AS VERSION", True, Nothing, 30)
            ' The check is a plain substring search on the @@VERSION text. Any failure, including
            ' not reaching master, also gives False.
            If dt.ToString.Contains("2005") Then
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function checkTracAvailablity(basedbname As String) As Boolean
        Try
            Dim ocn As New classConnection(basedbname)
            Dim dt As Integer
            dt = ocn.GetValueFromTbl("SELECT COUNT(0) FROM COMPANYMAST WHERE ISNULL(TRACINSTALL, 0) = 1", True, Nothing, 30)
            ' True if at least one company has TRACINSTALL set to 1. On an exception the function
            ' returns the Boolean default, False.
            If dt >= 1 Then
                Return True
            End If
            Return False
        Catch ex As Exception

        End Try
    End Function
    Public Sub updateAdminMobileNumber(result As String)
        ' Writes to the employee row that getAdminContactCheck reads. The value is escaped but its
        ' length is not checked.
        objCn.ExecuteQry("Update RSM_EMPLOYEE_MASTER set REM_MOBILE='" & sqlText(result) & "' WHERE REM_EMP_ID=1", True, Nothing, 30000)
    End Sub

    Private Function sqlText(value As String) As String
        ' Doubles single quotes so the value can sit inside a T-SQL string literal. For example,
        ' it's becomes it''s.
        Return Replace(value, "'", "''")
    End Function

    Private Function sqlName(value As Object) As String
        Dim name As String = CStr(value)
        If String.IsNullOrEmpty(name) Then
            Return ""
        End If
        ' Brackets the name and doubles any ], so a[b]c becomes [a[b]]c]. Nothing or empty input
        ' returns "" instead of [].
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

End Class
