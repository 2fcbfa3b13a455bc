Imports System.Net
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.ServiceProcess

''' <summary>
''' Runs a small HTTP endpoint that takes one error report at a time from the query string, checks
''' it, answers with an XML status, and then lets processRequest choose a recovery action by error
''' number. The usual order is: construct it, which builds the prefixes and starts listening; call
''' beginGettingIncomingRequests, which blocks until a request arrives; and when it returns True,
''' call processRequest. The isProcessing flag is shared across these calls and causes new reports
''' to be refused while it is set.
''' </summary>
Public Class DBIssueListener

    ''' <summary>
    ''' Created only in the constructor, and only when HttpListener is supported. portNumberChanged
    ''' and processRequest stop and restart it.
    ''' </summary>
    Private _listener As HttpListener

    ''' <summary>
    ''' Port No read from ADB.xml to read incoming requests
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 

    Private _portNo As Integer
    ''' <summary>
    ''' The setter reacts only to a real change. During construction the field starts at 0, so any
    ''' nonzero port rebuilds the prefixes, while passing 0 adds no prefixes at all.
    ''' </summary>
    Public Property PortNo As Integer
        Get
            Return _portNo
        End Get
        Set(value As Integer)
            If value <> _portNo Then
                _portNo = value
                portNumberChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' These hold the request currently being answered. writeResponse writes to _resp, so it is
    ''' only valid after GetContext has filled them in the same cycle.
    ''' </summary>
    Private _context As HttpListenerContext
    Private _req As HttpListenerRequest
    Private _resp As HttpListenerResponse
    ''' <summary>
    ''' Raw query-string values, replaced by every request. They are read back through the
    ''' properties below, which processRequest and processSuspectDatabase use.
    ''' </summary>
    Private dbname As String
    Private errno As String
    Private source As String
    Private errorDesc As String
    Private sysName As String
    ''' <summary>
    ''' Array.IndexOf compares the boxed Integer ErrorNumber with each element using Equals, so only
    ''' these exact numbers pass validation. For example, "error=1205" matches the DEADLOCK entry
    ''' and is accepted, while "error=50000" returns -1 and is rejected.
    ''' </summary>
    Public eleminateError As Object = {606, 824, 1522, 6559, -2147467259, 0, 3420, DEADLOCK}
    Public Const DEADLOCK As Integer = 1205


    ''' <summary>
    ''' A missing query key leaves the field Nothing, and IIf turns that into "" so callers never
    ''' get Nothing.
    ''' </summary>
    Public ReadOnly Property sourceApp As String
        Get
            Return IIf(String.IsNullOrEmpty(source), "", source)
        End Get

    End Property
    Public ReadOnly Property DatabaseName As String
        Get
            Return IIf(String.IsNullOrEmpty(dbname), "", dbname)
        End Get

    End Property
    ''' <summary>
    ''' In VB, a string compared with Nothing is also true for "", so a missing or empty value gives
    ''' -1. Text that CInt cannot convert, such as "12x", also gives -1. The value "1205" gives
    ''' 1205. Callers treat -1 as meaning that no error number was sent.
    ''' </summary>
    Public ReadOnly Property ErrorNumber As Integer
        Get
            If errno = Nothing Then Return -1
            Try
                Return CInt(errno)
            Catch ex As Exception
                Return -1
            End Try
        End Get

    End Property
    Public ReadOnly Property ErrorDescription As String
        Get
            Return IIf(String.IsNullOrEmpty(errorDesc), "", errorDesc)
        End Get

    End Property
    Public ReadOnly Property SystemName As String
        Get
            Return IIf(String.IsNullOrEmpty(sysName), "", sysName)
        End Get

    End Property
    ''' <summary>
    ''' Prefix changes only apply on the next Start. The constructor starts the listener right after
    ''' assigning PortNo, and the listener is left stopped if the port changes later.
    ''' </summary>
    Private Sub portNumberChanged()
        If _listener IsNot Nothing Then
            If HttpListener.IsSupported Then
                If _listener.IsListening Then _listener.Stop()
            End If
        End If
        WriteLog("Port number changed to:" & _portNo, False, "ADB_DBListener_log.txt")
        WriteLog(StrDup(80, "*"), True, "ADB_DBListener_log.txt")
        ' The registered set is localhost plus one entry for each address of this host, all on the
        ' same port.
        _listener.Prefixes.Clear()
        _listener.Prefixes.Add("http://localhost:" & _portNo & "/")
        For Each ip As IPAddress In Dns.GetHostEntry(Dns.GetHostName()).AddressList
            ' Only IPv4 addresses are registered; IPv6 and other address families are skipped.
            If Not ip.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then Continue For
            _listener.Prefixes.Add("http://" & ip.ToString & ":" & _portNo & "/")
        Next
    End Sub

    ''' <summary>
    ''' Constructor with default port no or user specific port no to listen to requests
    ''' </summary>
    ''' <param name="port_No">Port no to listen</param>
    ''' <remarks></remarks>
    Public Sub New(Optional ByVal port_No As Integer = 6655)
        ' Only HttpListenerException is caught here. The Exit Sub for an unsupported platform
        ' still goes through Finally, so SaveADBXML runs on every path.
        Try
            If HttpListener.IsSupported = False Then
                MsgBox("HttpListener not supported!")
                HttpListenerEnabled = False
                Exit Sub
            End If

            ' The listener must exist before PortNo is set, because portNumberChanged works on its
            ' Prefixes collection.
            _listener = New HttpListener
            PortNo = port_No

            ' Errors from binding the prefixes show up here as HttpListenerException. The catch
            ' logs them and clears HttpListenerEnabled.
            _listener.Start()
            'Show me those prefix added
            For Each prefix As String In _listener.Prefixes
                WriteLog("Listening from " & prefix.ToString, False, "ADB_DBListener_log.txt")
            Next

            WriteLog(StrDup(80, "*"), True, "ADB_DBListener_log.txt") 'Draw a line in log file
            isProcessing = False

        Catch ex As HttpListenerException
            ErrorLogger("DBIssueListener constructor", ex.Message, "ADB_DBListener_log.txt")
            HttpListenerEnabled = False
        Finally
            SaveADBXML()
        End Try
    End Sub

    ''' <summary>
    ''' Set to True at the start of processRequest. Branches that hand work to TroubleShootDB
    ''' through runCheckDB, showMessage or enablePanel2 leave it True, and while it is True,
    ''' beginGettingIncomingRequests refuses new reports.
    ''' </summary>
    Public isProcessing As Boolean

    ''' <summary>
    ''' Starts listening to incoming requests. If a request was received, verifies the query string for dbname, error no, 
    ''' source of error etc..
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function beginGettingIncomingRequests() As Boolean
        ' Each rejection writes a failure XML response first and then throws, so the client always
        ' gets an answer. The inner general catch then logs the error, shows it, and returns
        ' False. Only a request that passes all three checks returns True.
        Try
            'Start listener if its already stopped or stops listening
            Try
                ' This keeps only rows with ID greater than MAX(ID)-25. For example, with
                ' MAX(ID)=100 it deletes IDs up to 75 and leaves at most 25 rows. The pruning runs
                ' before every wait.
                msdbCon.ExecuteQry("DELETE FROM data_issue WHERE ID <= (SELECT MAX(ID)-25 FROM data_issue)", True)
                If Not _listener.IsListening Then _listener.Start()

                ' If the listener is stopped while this call is waiting, it ends with an
                ' HttpListenerException instead of returning.
                _context = _listener.GetContext() 'GetContext blocks as long as is no incoming request.

                _req = _context.Request
                _resp = _context.Response

                ' The expected keys are dbname, error, source, error_desc and sysname. An absent
                ' key gives Nothing, which the properties turn into "" or -1.
                Dim qryString = _req.QueryString()
                dbname = qryString("dbname")
                errno = qryString("error")
                source = qryString("source")
                errorDesc = qryString("error_desc")
                sysName = qryString("sysname")

                WriteLog("Received request for database " & dbname & "with error number " & ErrorNumber & vbCrLf & "Desc: " & ErrorDescription, False, "ADB_DBListener_log.txt")

                If isProcessing Then
                    beginGettingIncomingRequests = False
                    writeResponse("<response><status>failure</status><message>Already processing another request. Please try after sometime.</message></response>")
                    WriteLog("Already processing another request. Please try after sometime", False, "ADB_DBListener_log.txt")
                    Throw New Exception("Already processing another request. Please try after sometime.")
                End If
                ' Error number 0 is valid input here, because 0 appears in eleminateError. Only -1
                ' means the number is missing.
                If ErrorNumber = -1 OrElse ErrorDescription = "" Then
                    beginGettingIncomingRequests = False
                    writeResponse("<response><status>failure</status><message>Either error number or error description is not available</message></response>")
                    Throw New Exception("Either error number or error description is not available")
                End If

                If Array.IndexOf(eleminateError, ErrorNumber) = -1 Then
                    beginGettingIncomingRequests = False
                    writeResponse("<response><status>failure</status><message>Cannot process error of type " & ErrorNumber & "</message></response>")
                    Throw New Exception("Cannot process error of type " & ErrorNumber)
                End If

                writeResponse("<response><status>success</status></response>")
                Return True

            Catch ex As HttpListenerException
                'Operation attempted on nonexistent network connection is raised when closed manually or window-kill from task manager.
                beginGettingIncomingRequests = False
                ErrorLogger("beginGettingIncomingRequests proc:", ex.Message, "ADB_DBListener_log.txt")
                ' The text is matched against the start of the exception message. A connection
                ' closed from outside keeps the listener enabled, and any other listener failure
                ' clears HttpListenerEnabled.
                If Not ex.Message.StartsWith("An operation was attempted on a nonexistent network connection") Then
                    HttpListenerEnabled = False
                End If
                ShowError(ex.Message, 0, ex.Message, True)
            Catch ex As Exception
                beginGettingIncomingRequests = False
                ErrorLogger("beginGettingIncomingRequests proc:", ex.Message, "ADB_DBListener_log.txt")
                ShowError(ex.Message, 0, ex.Message, False)
            End Try
        Finally
            ' SaveADBXML runs after every call, including the successful Return True.
            SaveADBXML()
        End Try
    End Function

    ''' <summary>
    ''' ContentLength64 has to be set before the first write, because the headers go out with the
    ''' body. Disposing the output stream at End Using finishes the response. Failures are logged to
    ''' a different file from the rest of this class.
    ''' </summary>
    Private Sub writeResponse(xmlMsg As String)
        Try
            Using resp As Stream = _resp.OutputStream
                Dim msg As Byte() = System.Text.Encoding.UTF8.GetBytes(xmlMsg)
                _resp.ContentLength64 = msg.Length
                resp.Write(msg, 0, msg.Length)
            End Using
        Catch ex As Exception
            ErrorLogger("writeResponse", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Replays the request parsed most recently, with isSuspectPage False.
    ''' </summary>
    Public Sub processRequest()
        processRequest(DatabaseName, ErrorNumber, False)
    End Sub

    ''' <summary>
    ''' The dbname and errorno parameters are only passed to the TroubleShootDB constructor. Every
    ''' branch below tests ErrorNumber and ErrorDescription from the last parsed request. The
    ''' listener is stopped before dispatch and restarted in Finally, which also runs after each
    ''' Exit Sub, so no request is accepted while this runs.
    ''' </summary>
    Public Sub processRequest(ByVal dbname As String, Optional ByVal errorno As Integer = -1, Optional ByVal isSuspectPage As Boolean = False)

        isProcessing = True
        Dim conDB As New TroubleShootDB(dbname, errorno, False)
        Try
            ' This finds the database id and the complaint id of the newest 'Processed' row with
            ' the same database, error number and first 150 characters of the description.
            ' -2147467259 is skipped here because its Else branch does the same lookup. A failure
            ' is only logged, and DBID and ComplaintID stay unset.
            If ErrorNumber <> -2147467259 Then
                Try
                    ' Single quotes are doubled so the name can sit inside a SQL string literal.
                    conDB.DBID = msdbCon.GetValueFromTbl("select database_id from sys.databases where name ='" & Replace(conDB.dbname, "'", "''") & "'", True)
                    conDB.ComplaintID = msdbCon.GetValueFromTbl("select ISNULL(complaint_id,'') from data_issue where database_id = " & conDB.DBID & " and error_no = " & ErrorNumber & " and error_desc =LEFT('" & replaceSplChar(ErrorDescription) & "',150) and sts = 'Processed' and last_updated_date = (select MAX(last_updated_date) from data_issue where database_id = " & conDB.DBID & " and error_no =" & ErrorNumber & "  and error_desc =LEFT('" & replaceSplChar(ErrorDescription) & "',150)  and sts = 'Processed') ", True)
                Catch ex As Exception
                    ErrorLogger("processRequest getting existing complaint id", ex.Message, "ADB_DBListener_log.txt")
                End Try
            End If

            WriteLog(StrDup(80, "*"), True, "ADB_DBListener_log.txt") 'Draw a line in log file
            _listener.Stop()

            Select Case ErrorNumber
                Case 0
                    ' The test ignores case. Only these three state names start a suspect scan;
                    ' any other description with error 0 just clears the flag.
                    If ErrorDescription.ToUpper = "SUSPECT" Or ErrorDescription.ToUpper = "RECOVERY_PENDING" Or ErrorDescription.ToUpper = "EMERGENCY" Then
                        processSuspectDatabase(conDB)
                        Exit Sub
                    End If
                    isProcessing = False
                    Exit Sub
                Case 3420
                    processSuspectDatabase(conDB)
                    Exit Sub
                Case -2147467259
                    Try
                        If ErrorDescription.ToUpper.Contains("CONNECTION FAILURE") OrElse ErrorDescription.ToUpper.Contains("GENERAL NETWORK ERROR. CHECK YOUR NETWORK DOCUMENTATION.") OrElse ErrorDescription.ToUpper.Contains("SQL SERVER DOES NOT EXIST OR ACCESS DENIED") OrElse ErrorDescription.ToUpper.Contains("CANNOT OPEN DATABASE") Then
                            ' The first match wins in this order: the service check, then
                            ' single-user access, then a log entry that ends the request with the
                            ' issue unidentified.
                            If isSqlServiceRunning("ADB_DBListener_log.txt") Then
                                conDB.showMessage(True)
                                postToSAM("SQL service was not running. Started it automatically now.", "154", "T71", False, "", "")
                                Exit Sub
                            End If
                            If conDB.getDBPropertyValue("UserAccess").ToUpper = "SINGLE_USER" Then
                                WriteLog("The database " & dbname & " is in single user mode ", True, "ADB_DBListener_log.txt")
                                conDB.enablePanel2("The database " & dbname & " is in single user mode. Kindly change to multi user mode and then proceed.")
                                Exit Sub
                            End If
                            WriteLog("Unable to identify the issue.", False, "ADB_DBListener_log.txt")
                            conDB.Close()
                            Exit Sub
                        Else
                            ' Any other description with this number is posted through postToSAM,
                            ' which receives the earlier complaint id and replaces it with its own
                            ' result. The report is then stored as 'Processed'.
                            Try
                                conDB.DBID = msdbCon.GetValueFromTbl("select database_id from sys.databases where name ='" & Replace(conDB.dbname, "'", "''") & "'", True)
                                conDB.ComplaintID = msdbCon.GetValueFromTbl("select ISNULL(complaint_id,'') from data_issue where database_id = " & conDB.DBID & " and error_no = " & ErrorNumber & " and error_desc =LEFT('" & replaceSplChar(ErrorDescription) & "',150) and sts = 'Processed' and last_updated_date = (select MAX(last_updated_date) from data_issue where database_id = " & conDB.DBID & " and error_no =" & ErrorNumber & "  and error_desc =LEFT('" & replaceSplChar(ErrorDescription) & "',150)  and sts = 'Processed') ", True)
                            Catch ex As Exception
                                ErrorLogger("processRequest getting existing complaint id", ex.Message, "ADB_DBListener_log.txt")
                            End Try
                            WriteLog("Unable to identify the issue." & vbCrLf & "Error Desc:" & ErrorDescription, False, "ADB_DBListener_log.txt")
                            conDB.Visible = False
                            conDB.ComplaintID = postToSAM(ErrorDescription, "166", "T71", True, conDB.ComplaintID, "")
                            conDB.Hide()
                            'insert logged issue to data_issue table
                            msdbCon.ExecuteQry("insert into data_issue(database_id,error_no,error_desc,submitted_date,last_updated_date,sts,source,sysname,complaint_id) values (" & conDB.DBID & "," & ErrorNumber & ",Left('" & replaceSplChar(ErrorDescription) & "',150),'" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','Processed','" & Replace(Left(sourceApp, 19), "'", "''") & "','" & Replace(dbListener.SystemName, "'", "''") & "','" & IIf(String.IsNullOrEmpty(conDB.ComplaintID), "", conDB.ComplaintID) & "')", True)
                            conDB.Close()
                            Exit Sub
                        End If

                    Catch ex As Exception
                        ErrorLogger("processRequest", ex.Message, "ADB_DBListener_log.txt")
                    Finally
                        ' Because this Finally runs on every path through this case, including the
                        ' early Exit Subs, the flag is always cleared here.
                        isProcessing = False
                    End Try
                    Exit Sub
                Case DEADLOCK
                    conDB.processDeadlockRequest()
                    isProcessing = False
                    Exit Sub
                Case Else
                    ' Checks run in this order: the SQL service first, then the database state,
                    ' and finally a CHECKDB run as the fallback.
                    conDB.enableProgressBar("Checking if sql service is running..")
                    If isSqlServiceRunning("ADB_DBListener_log.txt") Then
                        conDB.enablePanel2("Due to unexpected environmental reason, SQL service was stopped. Now we have resolved the problem. Please restart your POS to experience hassle free operation!")
                        isProcessing = False
                        Exit Sub
                    End If
                    If conDB.getDBPropertyValue("status").ToUpper = "SUSPECT" Or conDB.getDBPropertyValue("status").ToUpper = "RECOVERY_PENDING" Then
                        processSuspectDatabase(conDB)
                    ElseIf (conDB.getDBPropertyValue("status").ToUpper = "EMERGENCY") Then
                        processSuspectDatabase(conDB)
                    Else
                        Try
                            ' When isSuspectPage is True, the 'Pending' row is not inserted, but
                            ' runCheckDB still runs.
                            If Not isSuspectPage Then msdbCon.ExecuteQry("insert into data_issue(database_id,error_no,error_desc,submitted_date,last_updated_date,sts,source,sysname) values (" & conDB.DBID & "," & ErrorNumber & ",Left('" & replaceSplChar(ErrorDescription) & "',150),'" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','Pending','" & Replace(Left(sourceApp, 19), "'", "''") & "','" & Replace(dbListener.SystemName, "'", "''") & "')", True)
                            conDB.runCheckDB(True, Nothing, False)
                        Catch ex As Exception
                            WriteLog(ex.Message, False, "ADB_DBListener_log.txt")
                            isProcessing = False
                        End Try
                    End If
                    Exit Sub
            End Select
        Catch ex As Exception
            ErrorLogger("ProcessRequest proc: ", ex.Message & vbCrLf & ex.StackTrace, "ADB_DBListener_log.txt")
            isProcessing = False
        Finally
            WriteLog(StrDup(80, "*"), True, "ADB_DBListener_log.txt") 'Draw a line in log file
            ' Restarts with the existing prefixes after every dispatch, whether it succeeded or
            ' failed.
            _listener.Start()
        End Try
    End Sub

    ''' <summary>
    ''' This scans every database named in DBList, not only the one in the request. DBList is pasted
    ''' straight into the IN clause, so it must already be a quoted, comma-separated list. Each
    ''' database found in one of the three states gets a 'Pending' row under its own database_id,
    ''' carrying the current error number and description. runCheckDB then receives all of those
    ''' names. If none are found, the form closes and the flag is cleared.
    ''' </summary>
    Private Sub processSuspectDatabase(ByVal con As TroubleShootDB)
        Try
            Dim database_lst As New List(Of String)
            Dim dt As DataTable = msdbCon.GetDataTable("select database_id,name,state_desc from sys.databases where name in (" & DBList & ")")
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    If dr("state_desc").ToString.ToUpper = "SUSPECT" Or dr("state_desc").ToString.ToUpper = "RECOVERY_PENDING" Or dr("state_desc").ToString.ToUpper = "EMERGENCY" Then
                        msdbCon.ExecuteQry("insert into data_issue(database_id,error_no,error_desc,submitted_date,last_updated_date,sts,source,sysname) values (" & dr("database_id").ToString & "," & ErrorNumber & ",Left('" & replaceSplChar(ErrorDescription) & "',150),'" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','Pending','" & Replace(Left(sourceApp, 19), "'", "''") & "','" & Replace(dbListener.SystemName, "'", "''") & "')", True)
                        WriteLog("Database " & dr("name").ToString.ToUpper & " is in " & dr("state_desc").ToString.ToUpper & " mode..", False, "ADB_DBListener_log.txt")
                        database_lst.Add(dr("name").ToString.ToUpper)
                    End If
                Next
            End If
            If database_lst.Count > 0 Then
                con.runCheckDB(False, database_lst, False)
            Else
                con.Close()
                isProcessing = False
            End If

        Catch ex As Exception
            WriteLog(ex.Message, False, "ADB_DBListener_log.txt")
            isProcessing = False
        End Try
    End Sub
End Class
