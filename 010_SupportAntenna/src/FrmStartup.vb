' Runs a hidden tray agent that shows the support status in its tray icon and desktop alerts, and
' drains local queue tables by posting their rows to remote endpoints. On load it ends itself if a
' process with the same name is already running, registers itself under the current user's Run
' key, sets up the alert, and starts Timer1 on a 100 ms first tick. Each Timer1 tick resets the
' interval from ObjAntenna, refreshes the status, records any new version notice, and posts
' pending post_to_crm rows and POST_DATA_TO_SERVER rows. The post_to_crm rows move from 'P' to 'S'
' on success or to 'F' with a remark on failure, and a row left at 'P' is picked up again by a
' later pass. One-shot reports such as the runtime and OS version, database size, country and
' print profiles are each guarded by a flag saved through setLocalData, which is set only after
' the server replies "success".
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Xml
Imports System.Collections.Specialized
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Ionic.Zip
Imports Microsoft.Win32

Public Class FrmStartup
    ''' <summary>
    ''' Last status table shown in an alert. ShowStatus compares its "signal" entry with the fresh
    ''' reply to decide whether the signal changed. It stays Nothing until the first alert stores a
    ''' table.
    ''' </summary>
    Dim hshSupportStatus As Hashtable
    ''' <summary>
    ''' Starts True, so alerts raised by the timer close after 5 seconds. A tray click sets it False
    ''' for the rest of the session, and after that alerts stay open until dismissed.
    ''' </summary>
    Dim ISautoclose As Boolean = True
    Private Sub FrmStartup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The form is only a host for the tray icon, the timers and the alert component, so it
            ' is never shown.
            Me.Visible = False
            Me.Hide()
            ' Runs before the Run key write and before the timer starts, so a second copy exits
            ' before it can post anything.
            CheckForExistingInstance()

            AddToStartUp()
            WriteErrorLog("24 * 7 Support Antenna started")

            ' The alert has to be configured before Timer1 starts, because the first tick can call
            ' showAlertMsg.
            Initialize_alert()
            ' A 100 ms first tick shows the status almost at once. Timer1_Tick then replaces the
            ' interval with the configured refresh value.
            Timer1.Interval = 100
            Timer1.Start()

            If IsConnectionAvailable() Then
                postDotNetVersion()

                ' The database size is read from sys.master_files, so that report is skipped when
                ' the stored sqltype decrypts to LOCALDB in any letter case.
                If UCase(fndecript(getLocalData("sqltype", "LOCAL"), "ENCRYPTION_KEY_PLACEHOLDER")) <> "LOCALDB" Then
                    uploadDbstatics()
                End If

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "FrmStartup_Load")
        End Try
    End Sub

    Public Sub AddToStartUp()
        'http://support.microsoft.com/kb/179365
        Try
            ' The executable path is wrapped in double quotes so that a path with spaces still
            ' starts. The value is rewritten on every launch, so it always points at the copy that
            ' last ran.
            Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True).SetValue("AlreLin24x7", Chr(34) + Application.ExecutablePath + Chr(34))
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "AddToStartUp")
        End Try
    End Sub

    Public Sub CheckForExistingInstance()
        ' The count includes the current process, so a result above 1 means another copy is
        ' running. End then stops this one at once.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            End
        End If
    End Sub

    ''' <summary>
    ''' ImageIndex is a signal value given as text. The icon is the resource named "t" followed by
    ''' the value. Values above 5 and below 100 are clamped to 5, so "8" loads "t5". The value 100
    ''' marks the offline state and turns the alert text red and bold.
    ''' </summary>
    Public Sub LoadIcon(ByVal ImageIndex As String)
        Try
            TrayIcon.Text = ObjAntenna._Caption & "(Click to see status)"
            If Val(ImageIndex) > 5 And Val(ImageIndex) < 100 Then
                ImageIndex = 5
            End If
            TrayIcon.Icon = My.Resources.ResourceManager.GetObject("t" & ImageIndex)

            If Val(ImageIndex) = 100 Then
                Alert.TextAppearance.ForeColor = System.Drawing.Color.Red
                Alert.TextAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
            Else
                Alert.TextAppearance.ForeColor = System.Drawing.Color.Black
                Alert.TextAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.False
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "LoadIcon")
            ' After logging, the exception is rethrown so that the caller's handler in ShowStatus
            ' also sees the failure.
            Throw ex
        End Try

    End Sub

    Private Sub TrayIcon_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TrayIcon.MouseClick
        Try
            ' After the user has clicked the icon, every later alert stays open until it is
            ' dismissed.
            ISautoclose = False
            ' Pings the server and forces an alert even when the signal has not changed. SHOW
            ' makes the first alert appear when no status has been stored yet.
            ShowStatus(True, True, True)
            getVersionNotification()
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "TrayIcon_MouseClick")
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a quoted SQL literal, so O'Neil
    ''' becomes O''Neil. Appending "" turns Nothing into an empty string.
    ''' </summary>
    Private Function SqlEscape(ByVal value As Object) As String
        Return Replace(value & "", "'", "''")
    End Function

    ''' <summary>
    ''' Turns a comma-separated list into a quoted SQL IN list. An item already in quotes is
    ''' unwrapped and unescaped first, so it is not quoted twice. For example, a, 'b''c' becomes
    ''' 'a','b''c'. An empty input gives a single empty literal ''.
    ''' </summary>
    Private Function SqlInList(ByVal values As String) As String
        Dim items As New List(Of String)
        For Each item As String In values.Split(","c)
            Dim value As String = item.Trim()
            If value.Length >= 2 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") Then
                value = value.Substring(1, value.Length - 2).Replace("''", "'")
            End If
            items.Add("'" & SqlEscape(value) & "'")
        Next
        Return String.Join(",", items.ToArray())
    End Function

    ''' <summary>
    ''' Posts one post_to_crm row, given by id, to uri and records the outcome in that row. The
    ''' row's meta data goes as the request body, or, when filepath is given, the file is uploaded
    ''' and the meta data travels in a header. The XML reply's /POST_POS_RES/STATUS decides whether
    ''' the row becomes 'S' or 'F'.
    ''' </summary>
    Public Sub uploadData(ByVal uri As String, ByVal id As String, Optional ByVal filepath As String = "", Optional ByVal sync_purpose As String = "")
        Dim mySqlConn As classConnection = Nothing
        Dim client As WebClient
        Dim strQuery As String = ""
        Dim doc As XmlDocument
        Try
            Dim metaData As String
            mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))
            metaData = mySqlConn.GetValueFromTbl("select ptc_meta_data from post_to_crm where ptc_id = " & id).ToString

            ' The ##IP## placeholder is replaced with this machine's IPv4 address. When the host
            ' has more than one address, getLocalIpaddress picks the address of a PCI or wireless
            ' adapter.
            If metaData.Contains("##IP##") Then
                Dim strHostName As String
                Dim addresses() As System.Net.IPAddress
                strHostName = System.Net.Dns.GetHostName()
                addresses = System.Net.Dns.GetHostByName(strHostName).AddressList
                If addresses.Length > 1 Then
                    metaData = Replace(metaData, "##IP##", getLocalIpaddress())
                Else
                    metaData = Replace(metaData, "##IP##", addresses(0).ToString())
                End If
                ' The meta data is logged after the substitution, so the log shows the exact text
                ' that is posted.
                WriteErrorLog(metaData)
            End If
            client = New WebClient()
            client.Headers.Add("Content-Type", "application/octet-stream")
            Dim mybyteArray As Byte()
            If filepath = "" Then 'Normal posting like bill details
                ' UploadString returns text, which is turned into bytes here so that both branches
                ' end in one byte array and share the parse below.
                mybyteArray = System.Text.Encoding.Default.GetBytes(client.UploadString(uri, "POST", metaData))
            Else
                ' For a file upload the body is the file itself, so the meta data can only travel
                ' in this custom header.
                client.Headers.Add("meta_data", metaData)
                mybyteArray = client.UploadFile(uri, "POST", filepath)
            End If

            doc = New XmlDocument
            doc.LoadXml(System.Text.Encoding.Default.GetString(mybyteArray))

            ' A STATUS other than SUCCESS or FAILURE builds no update query. A missing STATUS node
            ' makes InnerText throw, and the general handler then marks the row 'F' with that
            ' message.
            If doc.SelectSingleNode("/POST_POS_RES/STATUS").InnerText.ToUpper = "SUCCESS" Then
                strQuery = String.Format("update post_to_crm set PTC_STATUS = 'S' where PTC_ID={0} ", id)

                ' For this purpose the row's own meta data is copied into USER_LIC_MAP_DTL of
                ' RSM_CONFIG. The update has no WHERE clause, so it touches every row of that
                ' table.
                If sync_purpose = "UserAddonMapping" Then
                    Dim users As String
                    users = mySqlConn.GetValueFromTbl("select PTC_META_DATA from POST_TO_CRM where PTC_ID= " & id).ToString
                    mySqlConn.ExecuteQry("update RSM_CONFIG set USER_LIC_MAP_DTL = '" & SqlEscape(users) & "'")
                End If
            ElseIf doc.SelectSingleNode("/POST_POS_RES/STATUS").InnerText.ToUpper = "FAILURE" Then
                strQuery = String.Format("update post_to_crm set PTC_STATUS = 'F',PTC_REMARKS = '{0}' where PTC_ID={1}", SqlEscape(doc.SelectSingleNode("/POST_POS_RES/ERROR_MESSAGE").InnerText), id)
            End If
            mySqlConn.ExecuteQry(strQuery)
        Catch xmlex As XmlException
            strQuery = String.Format("update post_to_crm set PTC_STATUS = 'F',PTC_REMARKS = '{0}' where PTC_ID={1}", SqlEscape(xmlex.Message), id)
            mySqlConn.ExecuteQry(strQuery)

            WriteErrorLog(xmlex.Message, True, "FrmStartup", "uploadData")

        Catch webex As WebException
            Dim strError As String = ""
            If Not webex.Response Is Nothing Then
                strError = String.Format(CType(webex.Response, HttpWebResponse).StatusCode.ToString() + webex.Message)
                strQuery = String.Format("update post_to_crm set PTC_STATUS = 'F',PTC_REMARKS = '{0}' where PTC_ID={1}", SqlEscape(strError), id)
                mySqlConn.ExecuteQry(strQuery)

            Else

                ' A failed connection leaves the row at 'P', so the next postPatchLogToSAM pass
                ' sends it again. Any other error without a response marks the row 'F'.
                If webex.Message.Contains("Unable to connect to the remote server") Then
                Else
                    strError = webex.Message
                    strQuery = String.Format("update post_to_crm set PTC_STATUS = 'F',PTC_REMARKS = '{0}' where PTC_ID={1}", SqlEscape(strError), id)
                    mySqlConn.ExecuteQry(strQuery)
                End If


            End If
            WriteErrorLog(webex.Message, True, "FrmStartup", "uploadData")

        Catch ex As Exception
            strQuery = String.Format("update post_to_crm set PTC_STATUS = 'F',PTC_REMARKS = '{0}' where PTC_ID={1}", SqlEscape(ex.Message), id)
            mySqlConn.ExecuteQry(strQuery)
            WriteErrorLog(ex.Message, True, "FrmStartup", "uploadData")
        Finally
            client = Nothing
            Try
                mySqlConn = Nothing
                doc = Nothing
                If filepath.Trim.Length <> 0 Then
                    File.Delete(filepath)
                End If

            Catch ex As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Sends each pending post_to_crm row other than the employee and user-mapping rows, which
    ''' postAutoSyncToSAM handles. A stored attachment is first written to a temporary zip that
    ''' uploadData posts and then deletes. Any exception ends the pass without logging.
    ''' </summary>
    Private Sub postPatchLogToSAM()
        Dim mySqlConn As classConnection = Nothing
        Try
            mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))
            Dim filepath As String = ""
            Dim dt As DataTable = mySqlConn.GetDataTable("select ptc_id,ptc_purpose,ptc_meta_data,ptc_attachment from post_to_crm where PTC_STATUS = 'P' and ptc_meta_data<>'MySOLBENIAEmp' AND PTC_PURPOSE not in ('UserMappingSync','MySOLBENIAEmp') ")
            For Each dr As DataRow In dt.Rows
                If IsDBNull(dr.Item("ptc_meta_data")) Then
                    mySqlConn.ExecuteQry("update post_to_crm set ptc_status='F',ptc_remarks='Meta data missing' where ptc_id=" & dr.Item("ptc_id"))
                End If
                Dim objAttach As Object = dr.Item("ptc_attachment")
                ' A DBNull attachment converts to an empty string, so the row is posted as a plain
                ' body with no file.
                If objAttach.ToString = "" Then
                    filepath = ""
                Else
                    Dim attachment() As Byte = CType(objAttach, Byte())
                    ' The file gets a random five-character name in Apppath, such as K3Q9A.zip.
                    ' The name only has to last until uploadData deletes the file.
                    filepath = Apppath & "\" & getRandomString(5) & ".zip"
                    File.WriteAllBytes(filepath, attachment)
                End If
                uploadData(SAMserverPath & "/sam_posting.php", dr.Item("ptc_id"), filepath)
            Next
        Catch ex As Exception
        Finally
            If Not mySqlConn Is Nothing Then
                mySqlConn = Nothing
            End If
            mySqlConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds a string of size characters drawn from the 36 upper-case letters and digits. Next's
    ''' upper bound is exclusive, so the index runs from 0 to 35. A new Random is created on each
    ''' call, seeded from the clock.
    ''' </summary>
    Private Function getRandomString(ByVal size As Integer) As String
        Dim rand As New Random
        Dim allowableChars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ1234567890"

        Dim c As Char
        Dim sb As New StringBuilder
        For i As Integer = 0 To size - 1
            c = allowableChars(CInt(rand.[Next](0, allowableChars.Length)))
            sb.Append(c)
        Next
        Return sb.ToString()
    End Function

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' The interval is read again on every tick, so a changed refresh setting takes effect
            ' at the next tick. A value of zero or less falls back to 300000 ms, which is 5
            ' minutes.
            If ObjAntenna._RefreshInterval > 0 Then
                Timer1.Interval = ObjAntenna._RefreshInterval
            Else
                Timer1.Interval = 300000
            End If

            ' showAlert is True here, so once a status has been stored, every tick shows an alert
            ' even when the signal is unchanged. Until then only the icon is updated.
            If IsConnectionAvailable() Then
                ShowStatus(True, True)
            End If


            ' getVersionNotification checks the connection itself and returns early when offline.
            getVersionNotification()

            ' The connection is checked again because the status and version calls above can take
            ' long enough for it to drop.
            If IsConnectionAvailable() Then
                postPatchLogToSAM()
                senddata_anyurl()
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "Timer1_Tick")
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sends POSTdata as a UTF-8 body with a form content type and returns the whole response text.
    ''' Nothing is caught here, so network and HTTP errors reach the caller. Every caller in this
    ''' class parses the returned text as JSON.
    ''' </summary>
    Public Function WRequest(ByVal URL As String, ByVal POSTdata As String, Optional ByVal contenttype As String = "") As String
        Dim PostBytes() As Byte
        Dim PostStream As System.IO.Stream
        Dim PostReader As System.IO.StreamReader

        Dim WebReq As System.Net.WebRequest = System.Net.WebRequest.Create(URL)
        WebReq.Method = "POST"

        '// Encode the data
        PostBytes = System.Text.Encoding.UTF8.GetBytes(POSTdata)

        WebReq.ContentType = "application/x-www-form-urlencoded" '// Set the content type to FORM
        ' The length is taken from the encoded bytes, not from the string, because a UTF-8
        ' character can take more than one byte.
        WebReq.ContentLength = PostBytes.Length '// Send the length to be submitted
        PostStream = WebReq.GetRequestStream() '// Get the stream
        PostStream.Write(PostBytes, 0, PostBytes.Length) '// Write the data.

        '// Close the connection
        PostStream.Close()

        Dim Resp As System.Net.WebResponse = WebReq.GetResponse() '// Now get the response
        PostStream = Resp.GetResponseStream()
        PostReader = New System.IO.StreamReader(PostStream)
        Dim webcontent As String = PostReader.ReadToEnd()

        PostReader.Close()
        PostStream.Close()
        Resp.Close()
        Return webcontent
    End Function
    ''' <summary>
    ''' Sends every employee whose is_mygftrole_synced is 0 in one batch and records the result in
    ''' the post_to_crm row post_to_CRM_pk. The list is wrapped with the customer id, serialized to
    ''' JSON, passed through get_BlowFishValue in mode "E", and posted. A reply with status "1"
    ''' marks the employees synced and the row 'S'; any other reply marks the row 'F' with the
    ''' server's message.
    ''' </summary>
    Public Sub send_emp_details(Optional ByVal post_to_CRM_pk As Integer = 0)
        Dim mySqlConn As New classConnection(getLocalData("DBName", "LOCAL"))
        Try
            ' When no employee is waiting, nothing is posted and the queue row is left at 'P'.
            If mySqlConn.GetValueFromTbl("select count(*) from rsm_employee_master,VU_myEvveVo_userlist where is_mygftrole_synced=0 and emp_id=rem_emp_id", False) > 0 Then
                Dim strqry As String = ""
                Dim data As New emp_details
                strqry &= "SELECT rem_emp_userid,rem_fullname,rem_emp_password,rem_system_access,rem_role_id,rem_emp_id,rem_email,rem_mobile,rem_active,mygf_role_id,rem_role_id,rrm_role_name "
                strqry &= "FROM rsm_employee_master INNER JOIN VU_myEvveVo_userlist ON emp_id=rem_emp_id "
                strqry &= "INNER JOIN rsm_role_master ON RRM_Role_Id = REM_ROLE_ID "
                strqry &= "where is_mygftrole_synced=0 "
                Dim dt As DataTable = mySqlConn.GetDataTable(strqry)
                Dim listemp As New List(Of emp_det)
                ' Dashes are removed from the licence number, so "AB-12" becomes "AB12". The
                ' decrypted product code is then appended to form strIdentity, which prefixes each
                ' user_id, as in strIdentity-7 for employee 7. The environment reports below also
                ' read strIdentity.
                Dim strsamCustomerId As String = Replace(mySqlConn.GetValueFromTbl("select msm_rad_lic_no from med_shop_mast where msm_default = 1") & "", "-", "")
                strIdentity = strsamCustomerId & fndecript(mySqlConn.GetValueFromTbl("select msm_prod_code from med_shop_mast where msm_default = 1"), "ENCRYPTION_KEY_PLACEHOLDER")
                For r As Integer = 0 To dt.Rows.Count - 1
                    Dim empDetails As New emp_det
                    empDetails.user_name = dt.Rows.Item(r).Item("REM_EMP_USERID").ToString
                    empDetails.contact_name = dt.Rows.Item(r).Item("REM_FULLNAME").ToString
                    empDetails.system_access = dt.Rows.Item(r).Item("rem_system_access").ToString
                    empDetails.user_email = dt.Rows.Item(r).Item("rem_email").ToString
                    empDetails.user_gf_role = dt.Rows.Item(r).Item("mygf_role_id").ToString
                    empDetails.user_id = strIdentity & "-" & dt.Rows.Item(r).Item("rem_emp_id").ToString
                    empDetails.user_mobile = dt.Rows.Item(r).Item("rem_mobile").ToString
                    empDetails.user_password = dt.Rows.Item(r).Item("rem_emp_password").ToString
                    empDetails.user_pos_role = dt.Rows.Item(r).Item("rrm_role_name").ToString
                    empDetails.user_role_id = dt.Rows.Item(r).Item("rem_role_id").ToString
                    empDetails.user_status = dt.Rows.Item(r).Item("rem_active").ToString
                    listemp.Add(empDetails)
                Next
                ' The serialize and deserialize round trip turns the typed list into an untyped
                ' JSON token, which is then assigned to items.
                data.items = JsonConvert.DeserializeObject(JsonConvert.SerializeObject(listemp))
                data.customer_id = mySqlConn.GetValueFromTbl("select top 1 msm_customerid from med_shop_mast")
                Dim strsam As String = JsonConvert.SerializeObject(data).ToString
                Dim empblowfish As String = get_BlowFishValue("E", strsam)
                Dim empResp As String = WRequest(SAMserverPath & "/post_pos_users_with_encryption.php", empblowfish)
                Dim jobjResp As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(empResp)
                ' The status is compared as the text "1", so a numeric 1 in the JSON also matches
                ' once it is converted to a string.
                Dim msg As String = jobjResp("status")
                If msg.Equals("1") Then
                    ' The update covers every employee in VU_myEvveVo_userlist, not only the rows
                    ' sent above.
                    mySqlConn.ExecuteQry("update rsm_employee_master set is_mygftrole_synced =1 where rem_emp_id in (select emp_id from VU_myEvveVo_userlist)")
                    mySqlConn.ExecuteQry("update post_to_crm set PTC_STATUS = 'S' where ptc_meta_data='MySOLBENIAEmp' and ptc_id=" & post_to_CRM_pk)
                Else
                    Dim error_resp As String = jobjResp("message")
                    mySqlConn.ExecuteQry("update post_to_crm set PTC_STATUS = 'F',ptc_remarks = '" + SqlEscape(error_resp) + "' where ptc_meta_data='MySOLBENIAEmp' and ptc_id=" & post_to_CRM_pk)
                    ' A server message containing "for the User" means some employee data was
                    ' rejected. It is logged as a warning that asks for a correction in Security
                    ' Manager.
                    If error_resp.Contains("for the User") Then
                        WriteErrorLog("Warning..!! System identifies that some Employee Details in POS are incorrect. Please correct them in Security Manager", True, "FrmStartup", "send_emp_details")
                    End If
                End If
            End If

        Catch webex As WebException
            ' Every WebException is swallowed without logging and without touching the queue row,
            ' so the row stays pending.
            If webex.Message.Contains("Unable to connect") Then

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "send_emp_details")
        Finally
            ' The connection is created before the Try block, so it always exists when this
            ' Finally runs.
            mySqlConn.closeConnection()
            mySqlConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Asks ObjAntenna for a version notice after ConnectSAM. When VerUpdStat is not "1" and a new
    ''' version is named, the version is stored once in the patch history with status 'P'. The count
    ''' check by version number stops each tick from inserting it again.
    ''' </summary>
    Public Sub getVersionNotification()
        Try
            If IsConnectionAvailable() = False Then Exit Sub

            ObjAntenna.ConnectSAM()
            Dim respFromSam As Hashtable = ObjAntenna.GetVersionMessage
            If respFromSam("VerUpdStat") <> "1" Then

                ' The connection object is initialized for the product before a classConnection is
                ' opened on the local database.
                initializeConnectionObject(ObjAntenna._productName)
                Dim mySqlConn As New classConnection(getLocalData("DBName", "LOCAL"))
                If respFromSam("NewVersion") <> "" Then
                    If mySqlConn.GetValueFromTbl("select count(*) from  SOLBENIA_patch_history where GPH_VersionNo = '" & SqlEscape(respFromSam("NewVersion")) & "'") = 0 Then
                        mySqlConn.ExecuteQry("insert into SOLBENIA_patch_history(GPH_VersionNo,GPH_downloadlink,GPH_releasenoteslink,GPH_status) values ('" & SqlEscape(respFromSam("NewVersion")) & "','" & SqlEscape(respFromSam("DownloadLink")) & "','" & SqlEscape(respFromSam("ReleaseNotes")) & "','P')")
                        mySqlConn = Nothing
                    End If
                End If
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "getVersionNotification")
        End Try

    End Sub
    ''' <summary>
    ''' Refreshes the icon and may raise an alert. A non-empty reply updates the icon. With
    ''' PingServer and a stored status, the alert appears when the signal changed, or whenever
    ''' showAlert is set. Without a stored status, only SHOW stores the reply and shows it. An empty
    ''' reply is treated as offline.
    ''' </summary>
    Public Sub ShowStatus(Optional ByVal PingServer As Boolean = False, Optional ByVal showAlert As Boolean = False, Optional ByVal SHOW As Boolean = False)
        Try
            If PingServer Then
                ObjAntenna.GetStatus()
            End If
            Dim TableMessage As Hashtable = ObjAntenna.GetMessage
            Dim Str As String = ""
            If TableMessage.ContainsKey("reason") Then

                ' Str stays empty unless both "reason" and "signal" are present, and the alert
                ' then starts with the "<br/>" and remarks.
                If TableMessage.ContainsKey("signal") Then
                    ' Val reads the leading number, so "4" shows green and "3" or a non-numeric
                    ' signal shows red.
                    If Val(TableMessage("signal")) > 3 Then
                        Str = FormatHTML(TableMessage("reason"), "Verdana", "Green", True)
                    Else
                        Str = FormatHTML(TableMessage("reason"), "Verdana", "Red", True)
                    End If
                End If

            Else
                FormatHTML(TableMessage("reason"), "Verdana", "Black", True)
            End If
            ' An empty table means the status call got no reply, which the else branch treats as
            ' no internet connection.
            If TableMessage.Count > 0 Then
                LoadIcon(TableMessage("signal"))

                If PingServer And Not hshSupportStatus Is Nothing Then
                    ' Under Option Strict Off the two entries are compared as text. A stored empty
                    ' table gives Nothing, which differs from any signal, so the first reply after
                    ' an offline spell always raises an alert.
                    If hshSupportStatus("signal") <> TableMessage("signal") Then
                        Me.showAlertMsg(Str & "<br/>" & TableMessage("remarks") & Space(20))
                        hshSupportStatus = TableMessage
                    Else
                        If showAlert Then
                            Me.showAlertMsg(Str & "<br/>" & TableMessage("remarks") & Space(20))
                        End If
                    End If
                Else
                    If SHOW Then
                        hshSupportStatus = TableMessage
                        Me.showAlertMsg(Str & "<br/>" & TableMessage("remarks") & Space(20))
                    End If

                End If
            Else

                'when internet is not available
                If ObjAntenna._LastSignalStrength <> 100 Or showAlert Then
                    ' Storing 100 makes later offline calls without showAlert skip this block, so
                    ' the offline alert appears once until _LastSignalStrength holds another
                    ' value.
                    ObjAntenna._LastSignalStrength = 100
                    LoadIcon(100)
                    ' The empty table is stored so that the next successful reply counts as a
                    ' signal change and raises an alert.
                    hshSupportStatus = TableMessage
                    Me.showAlertMsg("No internet connection")
                End If
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "ShowStatus")
        End Try
    End Sub
    ''' <summary>
    ''' Sets up the desktop alert: style, image, fonts and alignment, no links, no moving, and no
    ''' auto-close by default. showAlertMsg overrides auto-close on each show. The customized
    ''' tooltip string is cleared so no tooltip appears on the alert's link element.
    ''' </summary>
    Public Sub Initialize_alert()
        Alert.Style = Infragistics.Win.Misc.DesktopAlertStyle.WindowsLive
        Alert.Appearance.Image = My.Resources.ResourceManager.GetObject("support1")
        Alert.ImageSize = New System.Drawing.Size(64, 64)
        Alert.CaptionAppearance.FontData.SizeInPoints = 10
        Alert.TextAppearance.FontData.SizeInPoints = 10
        Alert.TextAppearance.TextHAlign = Infragistics.Win.HAlign.Left
        Alert.TextAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
        Alert.TreatCaptionAsLink = Infragistics.Win.DefaultableBoolean.False
        Alert.TreatTextAsLink = Infragistics.Win.DefaultableBoolean.False
        Alert.AllowMove = Infragistics.Win.DefaultableBoolean.False
        Alert.AutoClose = Infragistics.Win.DefaultableBoolean.False
        Infragistics.Win.Misc.Resources.Customizer.SetCustomizedString("DesktopAlertLinkUIElement_Text_ToolTipText_Office2007", String.Empty)
    End Sub
    ''' <summary>
    ''' Raises one alert captioned with ObjAntenna._Caption. While ISautoclose is True it closes
    ''' after 5000 ms; otherwise it stays until the user closes it.
    ''' </summary>
    Public Sub showAlertMsg(ByVal Text As String)
        Dim window As New Infragistics.Win.Misc.UltraDesktopAlertShowWindowInfo()
        window.Text = Text
        window.Caption = ObjAntenna._Caption

        If ISautoclose Then
            Alert.AutoClose = Infragistics.Win.DefaultableBoolean.True
            Alert.AutoCloseDelay = 5000
        Else
            Alert.AutoClose = Infragistics.Win.DefaultableBoolean.False
        End If

        Alert.Show(window)
    End Sub
    ''' <summary>
    ''' Wraps text in a font tag for the alert's formatted text. FormatHTML("Online", "Verdana",
    ''' "Green", True) gives &lt;Font face='Verdana'
    ''' color='Green'&gt;&lt;b&gt;Online&lt;/b&gt;&lt;/Font&gt;. An empty font or colour falls back
    ''' to Verdana or Black.
    ''' </summary>
    Public Function FormatHTML(ByVal Text As String, ByVal FontName As String, ByVal FontColor As String, ByVal ISBold As Boolean) As String
        If FontName = "" Then FontName = "Verdana"
        If FontColor = "" Then FontColor = "Black"
        Return "<Font face='" & FontName & "' color='" & FontColor & "'>" & IIf(ISBold, "<b>", "") & Text & IIf(ISBold, "</b>", "") & "</Font>"
    End Function
    ''' <summary>
    ''' Hands each matching pending row to its own sender, which sets the row's status itself. Any
    ''' exception ends the loop silently.
    ''' </summary>
    Private Sub postAutoSyncToSAM()
        Dim mySqlConn As classConnection = Nothing
        Dim dt As DataTable
        Try
            mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))
            Dim filepath As String = ""
            ' Only employee rows, whose meta data is MySOLBENIAEmp, and UserMappingSync rows are
            ' acted on. Other pending rows are left for postPatchLogToSAM.
            dt = mySqlConn.GetDataTable("select ptc_id,ptc_purpose,ptc_meta_data,ptc_attachment from post_to_crm where PTC_STATUS = 'P' ")
            For Each dr As DataRow In dt.Rows
                Dim strMeta_data As String = dr.Item("ptc_meta_data")
                If Not String.IsNullOrEmpty(strMeta_data) AndAlso strMeta_data = "MySOLBENIAEmp" Then
                    ' send_emp_details posts every unsynced employee, not just data from this row,
                    ' and updates only this ptc_id.
                    send_emp_details(dr.Item("ptc_id"))
                Else
                    Dim strPurpose As String = dr.Item("ptc_purpose")
                    If Not String.IsNullOrEmpty(strPurpose) AndAlso strPurpose = "UserMappingSync" Then
                        send_user_mapping(dr.Item("ptc_id"))
                    End If
                End If

            Next
        Catch ex As Exception
        Finally
            mySqlConn.closeConnection()
            dt = Nothing
            If Not mySqlConn Is Nothing Then
                mySqlConn = Nothing
            End If
            mySqlConn = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Timer2 drains the POST_DATA_TO_SERVER queue on its own schedule, in addition to the call
    ''' made from Timer1's tick.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        If IsConnectionAvailable() = True Then
            senddata_anyurl()
        End If

    End Sub
    ''' <summary>
    ''' Sends the user-mapping row pk_id as JSON through uploadData_BodyTag. The count guards on any
    ''' pending UserMappingSync row in the table, not on pk_id itself. Errors are swallowed.
    ''' </summary>
    Private Sub send_user_mapping(Optional ByVal pk_id As Integer = 0)
        Dim mySqlConn As classConnection = Nothing
        Try
            Dim purpose As String = "UserAddonMapping"
            mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))
            If mySqlConn.GetValueFromTbl("select count(*) from post_to_crm where PTC_PURPOSE = 'UserMappingSync' and PTC_STATUS = 'P'") > 0 Then
                uploadData_BodyTag(SAMserverPath & "/sam_posting.php", pk_id, "UserAddonMapping")
            End If
        Catch ex As Exception

        Finally
            mySqlConn.closeConnection()
            If Not mySqlConn Is Nothing Then
                mySqlConn = Nothing
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Like uploadData, but the meta data is always sent as a JSON body and there is no attachment.
    ''' For the UserAddonMapping purpose the reply also carries the accepted users and a store URL,
    ''' which are written back to local tables.
    ''' </summary>
    Private Sub uploadData_BodyTag(ByVal uri As String, ByVal id As String, Optional ByVal sync_purpose As String = "")
        Dim mySqlConn As classConnection = Nothing
        Dim client As WebClient
        Dim xmlDoc As XmlDocument = New XmlDocument
        Dim strQuery As String = ""
        ' The client is created before the Try block, so the Finally can always release it.
        client = New WebClient()
        Try


            Dim metaData As String
            mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))
            metaData = mySqlConn.GetValueFromTbl("select ptc_meta_data from post_to_crm where ptc_id = " & id).ToString

            If metaData.Contains("##IP##") Then

                Dim strHostName As String
                Dim addresses() As System.Net.IPAddress
                strHostName = System.Net.Dns.GetHostName()
                addresses = System.Net.Dns.GetHostByName(strHostName).AddressList
                If addresses.Length > 1 Then
                    metaData = Replace(metaData, "##IP##", getLocalIpaddress())
                Else
                    metaData = Replace(metaData, "##IP##", addresses(0).ToString())
                End If
                WriteErrorLog(metaData)

            End If

            client.Headers.Add("Content-Type", "application/json")
            Dim myByte() As Byte
            myByte = System.Text.Encoding.Default.GetBytes(client.UploadString(uri, "POST", metaData))
            xmlDoc = New System.Xml.XmlDocument

            xmlDoc.LoadXml(System.Text.Encoding.Default.GetString(myByte))
            ' A reply with neither SUCCESS nor FAILURE leaves strQuery empty, and it is still
            ' passed to ExecuteQry below.
            If xmlDoc.SelectSingleNode("/POST_POS_RES/STATUS").InnerText.ToUpper = "SUCCESS" Then
                strQuery = String.Format("update post_to_crm set PTC_STATUS = 'S' where PTC_ID={0} ", id)

            ElseIf xmlDoc.SelectSingleNode("/POST_POS_RES/STATUS").InnerText.ToUpper = "FAILURE" Then
                strQuery = String.Format("update post_to_crm set PTC_STATUS = 'F',PTC_REMARKS = '{0}' where PTC_ID={1}", SqlEscape(xmlDoc.SelectSingleNode("/POST_POS_RES/ERROR_MESSAGE").InnerText), id)
            End If
            mySqlConn.ExecuteQry(strQuery)

            If sync_purpose = "UserAddonMapping" Then
                ' VALID_USERS is a comma-separated list of user codes, for example "U1,U2", which
                ' SqlInList turns into 'U1','U2'. These reads happen after the status update
                ' whatever STATUS was. A missing node throws, and the handler then rewrites the
                ' row as 'F'.
                Dim users As String = xmlDoc.SelectSingleNode("/POST_POS_RES/VALID_USERS").InnerText
                If users <> "" Then
                    mySqlConn.ExecuteQry("update med_addon_lic_user_dtl set IS_ADDONMAPPING_SYNCED = 1 where user_code in (" & SqlInList(users) & ")")
                End If
                ' The posted meta data is stored in RSM_CONFIG as the latest mapping detail. The
                ' update has no WHERE clause, so it touches every row of that table.
                Dim strSuccsUsers As String = mySqlConn.GetValueFromTbl("select PTC_META_DATA from POST_TO_CRM where PTC_ID= " & id).ToString
                mySqlConn.ExecuteQry("update RSM_CONFIG set USER_LIC_MAP_DTL = '" & SqlEscape(strSuccsUsers) & "'")

                Dim strStoreURL As String = xmlDoc.SelectSingleNode("/POST_POS_RES/STORE_URL").InnerText.ToString
                If strStoreURL <> "" Then
                    mySqlConn.ExecuteQry("update MED_SHOP_MAST set MSM_WR_URL = '" & SqlEscape(strStoreURL) & "'")
                End If

            End If

        Catch ex As Exception
            ' A failed connection is logged without a popup and leaves the row at 'P' for a later
            ' pass. Any other error marks it 'F'.
            If ex.Message.Contains("Unable to connect to the remote server") Then
                WriteErrorLog(ex.Message, False, "FrmStartup", "uploadData_BodyTag")
            Else
                WriteErrorLog(ex.Message, True, "FrmStartup", "uploadData_BodyTag")
                strQuery = String.Format("update post_to_crm set PTC_STATUS = 'F',PTC_REMARKS = '{0}' where PTC_ID={1}", SqlEscape(ex.Message), id)
                mySqlConn.ExecuteQry(strQuery)
            End If
        Finally
            client = Nothing
            mySqlConn = Nothing
            xmlDoc = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reports the database size once. The flag DBstatussent is set only after a "success" reply,
    ''' and this runs only from the form's load, so a failed report is retried on the next start.
    ''' </summary>
    Private Sub uploadDbstatics()
        Dim mySqlConn As classConnection = Nothing
        Try
            Dim strurl As String
            strurl = getLocalData("GFTSERVER", "LOCAL") & "/post_customer_environment_data.php"
            mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))

            Dim dBName As String = getLocalData("DBName", "LOCAL")
            Dim strCount_dbstatussent As String = ""

            strCount_dbstatussent = getLocalData("DBstatussent", "LOCAL")

            If strCount_dbstatussent = "" Then
                Dim dt As DataTable = mySqlConn.GetDataTable("SELECT DB_NAME(database_id) AS DatabaseName,Name AS Logical_Name,\" & "Physical_Name,(size * 8) Sizekb FROM sys.master_files WHERE DB_NAME(database_id) ='" & SqlEscape(dBName) & "'")
                ' sys.master_files gives size in 8 KB pages, so Sizekb is already in KB. Rows 0
                ' and 1 are taken as the two files of the database and their sizes are added.
                Dim LdbSize As Long = dt.Rows(0).Item("sizekb")
                Dim LogSize As Integer = dt.Rows(1).Item("sizekb")
                ErrorHandler.WriteErrorLog("Db size : " & (LdbSize + LogSize))

                Dim response As String
                Dim jobj As New JObject
                jobj("identity") = strIdentity
                jobj("eidentity") = strEidentity
                ' KB are converted to bytes. For example, 1280 pages give 10240 KB and 128 pages
                ' give 1024 KB. Their sum of 11264 KB becomes 11534336 bytes.
                jobj("db_size_bytes") = (LdbSize + LogSize) * 1024

                Dim strDbSize As String = jobj.ToString
                ErrorHandler.WriteErrorLog("request : " + strDbSize)
                response = WRequest(strurl, strDbSize)
                ErrorHandler.WriteErrorLog("response : " + response)
                Dim jobjSuccessresp As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response)

                Dim status As String = jobjSuccessresp.GetValue("status")
                If status = "success" Then
                    setLocalData("DBstatussent", "yes", "LOCAL")
                End If
            ElseIf strCount_dbstatussent = "yes" Then

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "uploadDbstatics")
        End Try
    End Sub


    ''' <summary>
    ''' Reports the runtime and OS version once, guarded by the postDotNetVer flag, which is set
    ''' only after a "success" reply. The OS name comes from the major and minor version numbers
    ''' joined as text and looked up in a fixed table. A pair that is not in the table sends an
    ''' empty name.
    ''' </summary>
    Private Sub postDotNetVersion()
        Dim mySqlConn As classConnection = Nothing
        Try
            Dim strurl As String
            strurl = getLocalData("GFTSERVER", "LOCAL") & "/post_customer_environment_data.php"

            Dim Dotnetver As String = ""
            Dotnetver = getLocalData("postDotNetVer", "LOCAL")
            If Dotnetver = "" Then

                Dim response As String
                Dim Dotnetversion As String = getDotNetVersion()

                Dim jobj As New JObject
                jobj("identity") = strIdentity
                jobj("eidentity") = strEidentity
                jobj("dotnet_ver") = Dotnetversion
                Dim osVersion As Version = Environment.OSVersion.Version
                ' & joins the numbers as text, not as a sum. Version 6.1 gives "61", which maps to
                ' Windows 7, and 10.0 gives "100", which maps to Windows 10. The comparisons below
                ' convert that text back to a number.
                Dim osValue As String = osVersion.Major & osVersion.Minor
                ErrorHandler.WriteErrorLog("dotnet  version : " + Dotnetversion)
                Dim osname As String = ""
                If osValue = 50 Then
                    osname = "Windows 2000"
                ElseIf osValue = 51 Then
                    osname = "Windows XP"
                ElseIf osValue = 52 Then
                    osname = "Windows XP 64-Bit"
                ElseIf osValue = 60 Then
                    osname = "Windows Vista"
                ElseIf osValue = 61 Then
                    osname = "Windows 7"
                ElseIf osValue = 62 Then
                    osname = "Windows 8"
                ElseIf osValue = 63 Then
                    osname = "Windows 8.1"
                ElseIf osValue = 100 Then
                    osname = "Windows 10"
                End If
                ErrorHandler.WriteErrorLog("OS value : " & osValue)
                ErrorHandler.WriteErrorLog("OS Name : " & osname)
                ' On version 5.1 an empty runtime version is reported as "2.0".
                If osValue = 51 And Dotnetversion = "" Then
                    Dotnetversion = "2.0"
                End If
                ' dotnet_ver is set again because the fallback above may have changed the value
                ' set earlier.
                jobj("dotnet_ver") = Dotnetversion
                jobj("os_ver") = osname

                Dim strDotNetver As String = jobj.ToString
                ErrorHandler.WriteErrorLog("request : " + strDotNetver)
                response = WRequest(strurl, strDotNetver)
                ErrorHandler.WriteErrorLog("response : " + response)
                Dim jobjSuccessresp As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response)

                Dim status As String = jobjSuccessresp.GetValue("status")
                If status = "success" Then
                    setLocalData("postDotNetVer", "yes", "LOCAL")
                End If
            ElseIf Dotnetver = "yes" Then

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "postDotNetVersion")
        End Try
    End Sub
    ''' <summary>
    ''' Maps only the major version: 5 gives Windows XP, 6 gives Windows 7, 7 to 10 give Windows 10,
    ''' and any other value gives Windows 2000. Every major-6 release is therefore named Windows 7.
    ''' </summary>
    Function getOsName() As String
        Dim osVersion As Version = Environment.OSVersion.Version
        Dim osname As String = ""
        Select Case osVersion.Major
            Case 5
                osname = "Windows XP"
                Exit Select
            Case 6
                osname = "Windows 7"
                Exit Select
            Case 7, 8, 9, 10
                osname = "Windows 10"
                Exit Select
            Case Else
                osname = "Windows 2000"
        End Select
        Return osname
    End Function

    ''' <summary>
    ''' Looks up the country once and caches it under CountrybyIp. An empty country is not cached,
    ''' so the lookup runs again on the next call. All errors are ignored.
    ''' </summary>
    Private Sub getCountryByIp()
        Try

            Dim strurl As String = "http://iplocator.evvevo.com/iplocator.php"

            Dim strcountry As String = ""
            strcountry = getLocalData("CountrybyIp", "LOCAL")
            If strcountry = "" Then
                Dim response As String
                response = WRequest(strurl, "")
                ErrorHandler.WriteErrorLog("response : " + response)
                Dim jobj As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response)

                Dim country As String = jobj.GetValue("country")
                If country <> "" Then
                    setLocalData("CountrybyIp", country, "LOCAL")
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Exports the GST print profiles once, guarded by the postPrintprofile flag. The install path
    ''' and the profile query are chosen from DBName. ProfileExport is run for each profile into a
    ''' printprofile folder. The output is zipped into profile.zip and uploaded. On a "success"
    ''' reply the flag is set and the folder is removed.
    ''' </summary>
    Private Sub postPrintProfile()
        Dim strurl As String = getLocalData("GFTSERVER", "LOCAL") & "/file_uploader.php?purpose=printProfile&idendity=" & strIdentity & "&eidendity=" & strEidentity
        ErrorHandler.WriteErrorLog(strurl)
        Dim mySqlConn As classConnection = Nothing
        mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))
        Dim dBName As String = getLocalData("DBName", "LOCAL")
        Dim strCount_dbstatussent As String = ""
        strCount_dbstatussent = getLocalData("postPrintprofile", "LOCAL")
        If strCount_dbstatussent = "" Then
            Dim dt As DataTable
            Dim path As String = ""
            ' Each of the three database names has its own install path key, table and column
            ' names, and the same names are used again in the loop below.
            If dBName = "RPOS7" Then
                path = getLocalData("RPOS7PATH", "LOCAL")
                dt = mySqlConn.GetDataTable("select MPP_PROFILE_ID,MPP_PROFILE_TYPE from MED_PRINT_PROFILES where MPP_PROFILE_TYPE in ('Sales_GST','sales_order_GST','SALRETRUN_GST','Purchase_GST','DC_GST','PURRETURN_GST','QUOTATION_GST','POFORM_GST')")
            ElseIf dBName = "medishopdb" Then
                path = getLocalData("RPOSPATH", "LOCAL")
                dt = mySqlConn.GetDataTable("select mp_mpn_profile_code,mP_code from Med_Profile_list where mp_code in ('SALES_GST','SALESORDER_GST','SALRETRUN_GST','PURCHASE_GST','DC_GST','PURRETURN_GST','QUOTATION_GST','PURCHASEORDER_GST')  and mp_name not like '%Secondary%' and mp_name not like '%Payment%'")
            ElseIf dBName = "Alrelin" Then
                path = getLocalData("DEPATH", "LOCAL")

                dt = mySqlConn.GetDataTable("select MPN_PROFILE_CODE,profiletype  from MED_PRN_PROFILE where ReportActive='Y' and ProfileType in ('Sales_GST','SALESORDER_GST','SR_GST','PURCHASE_GST','DC_GST','PR_gst','QUOTATION_GST','PO_GST')")
            End If

            If File.Exists(path & "\ProfileExport.exe") Then


                If Not System.IO.Directory.Exists(path & "\printprofile") Then
                    System.IO.Directory.CreateDirectory(path & "\printprofile")
                End If

                For Each dr As DataRow In dt.Rows
                    Try

                        Dim strProfilecode As String = ""
                        Dim strProfiletype As String = ""
                        If dBName = "RPOS7" Then
                            strProfilecode = dr.Item("MPP_PROFILE_ID").ToString
                            strProfiletype = dr.Item("MPP_PROFILE_TYPE").ToString
                        ElseIf dBName = "medishopdb" Then
                            strProfilecode = dr.Item("mp_mpn_profile_code").ToString
                            strProfiletype = dr.Item("mP_code").ToString
                        ElseIf dBName = "Alrelin" Then
                            strProfilecode = dr.Item("MPN_PROFILE_CODE").ToString
                            strProfiletype = dr.Item("profiletype").ToString
                        End If
                        ' The comma-separated positional arguments carry the database name,
                        ' profile type, output folder and profile code for one export.
                        Dim strArguments As String = "1,.,solbenia," & dBName & ",sa,DB_PASSWORD_PLACEHOLDER,," & strProfiletype & ",dba," & path & "\printprofile,," & strProfilecode & ",,1"
                        Dim p As Process = System.Diagnostics.Process.Start(path & "\ProfileExport", strArguments)

                        ' Each export has to finish before the next starts, so the files are
                        ' complete before they are zipped.
                        Do Until p.HasExited
                        Loop
                    Catch ex As Exception
                        ErrorHandler.WriteErrorLog(ex.ToString)
                    End Try
                Next

                Dim filenames() As String
                Try
                    filenames = Directory.GetFiles(path & "\printprofile")
                    For Each strFile As String In filenames
                        ' Files whose names contain "dotnet", in any letter case, are removed so
                        ' they are not sent.
                        If strFile.ToLower.Contains("dotnet") Then
                            File.Delete(strFile)
                        End If
                    Next

                    ' A profile.zip left from an earlier run is deleted so it is not zipped into
                    ' the new archive.
                    If File.Exists(path & "\printprofile\profile.zip") Then
                        File.Delete(path & "\printprofile\profile.zip")
                    End If

                    ' The folder is listed again after the deletions, so the archive holds only
                    ' the export files.
                    filenames = Directory.GetFiles(path & "\printprofile")
                    If filenames.Length <> 0 Then
                        Using zip As ZipFile = New ZipFile()
                            zip.CompressionLevel = Ionic.Zlib.CompressionLevel.Default
                            ' CompressionMethod None stores the files without compressing them, so
                            ' the CompressionLevel setting has no effect. Zip64 is used for every
                            ' archive.
                            zip.CompressionMethod = CompressionMethod.None
                            zip.UseZip64WhenSaving = Zip64Option.Always
                            For Each s As String In filenames
                                ' An empty directory name puts each file at the root of the
                                ' archive.
                                zip.AddFile(s, "")
                            Next

                            zip.Save(path & "\printprofile\profile.zip")
                            ErrorHandler.WriteErrorLog("Export file : " & path & "\printprofile\profile.zip")
                        End Using
                    End If

                Catch ex As Exception
                    ErrorHandler.WriteErrorLog(ex.ToString)
                End Try

                Dim url_para_1 As String()

                url_para_1 = New String() {path & "\printprofile\profile.zip"}

                Dim col As New NameValueCollection()
                col.Add("FileName", "profile.zip")
                col.Add("Name", "printProfile")

                ' filenames is the listing taken before profile.zip was saved. When the exports
                ' produced nothing, there is no upload and the flag stays unset.
                If filenames.Length <> 0 Then
                    Dim response As String = UploadFilesToRemoteUrl(strurl, url_para_1, col)
                    Dim jsonresp As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(response)
                    Dim status As String = jsonresp.GetValue("status")
                    ErrorHandler.WriteErrorLog(response)
                    If status = "success" Then
                        setLocalData("postPrintprofile", "yes", "LOCAL")
                        ' The folder is deleted only after a successful upload. Otherwise it
                        ' stays, and the next run clears its old zip and "dotnet" files again.
                        System.IO.Directory.Delete(path & "\printprofile", True)
                    End If
                ElseIf strCount_dbstatussent = "yes" Then

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds a multipart/form-data body in memory, then sends it in one write. The form fields
    ''' come first, then each file as a part named audit_file with type application/zip, and then
    ''' the closing boundary. Buffering first gives the exact ContentLength. Errors propagate to the
    ''' caller.
    ''' </summary>
    Public Shared Function UploadFilesToRemoteUrl(ByVal url As String, ByVal files As String(), Optional ByVal formFields As NameValueCollection = Nothing) As String

        ' The clock ticks written in hex make the boundary different for each call, after a fixed
        ' run of dashes.
        Dim boundary As String = "----------------------------" & DateTime.Now.Ticks.ToString("x")

        Dim request As HttpWebRequest = DirectCast(WebRequest.Create(url), HttpWebRequest)
        request.ContentType = "multipart/form-data; boundary=" & boundary
        request.Method = "POST"
        request.KeepAlive = True

        Dim requestStream As Stream = New System.IO.MemoryStream

        Dim boundarybytes As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf + "--" & boundary + vbCrLf)
        Dim endBoundaryBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(vbCrLf + "--" & boundary & "--")

        ' Each field part begins with CRLF--boundary CRLF. The template's {0} is the field name
        ' and {1} is its value.
        Dim formDataTemplate As String = vbCrLf + "--" & boundary + vbCrLf & "Content-Disposition: form-data; name=""{0}"";" + vbCrLf + vbCrLf + "{1}"
        If formFields IsNot Nothing Then
            For Each key As String In formFields.Keys
                Dim formItem As String = String.Format(formDataTemplate, key, formFields(key))
                Dim formItemBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(formItem)
                requestStream.Write(formItemBytes, 0, formItemBytes.Length)
            Next key
        End If

        Dim headerTemplate As String = "Content-Disposition: form-data; name=""{0}""; filename=""{1}""" & vbCrLf & "Content-Type: application/zip" + vbCrLf + vbCrLf

        For i As Integer = 0 To files.Length - 1
            requestStream.Write(boundarybytes, 0, boundarybytes.Length)
            Dim header As String = String.Format(headerTemplate, "audit_file", Path.GetFileName(files(i)))
            Dim headerbytes As Byte() = System.Text.Encoding.UTF8.GetBytes(header)
            requestStream.Write(headerbytes, 0, headerbytes.Length)

            Using fileStream As New FileStream(files(i), FileMode.Open, FileAccess.Read)
                ' A VB array bound is the upper index, so a 1000-byte file gets 1001 slots. Only
                ' bytesRead bytes are written, so the extra slot is never sent.
                Dim buffer As Byte() = New Byte(CInt(fileStream.Length)) {}
                Dim bytesRead As Integer = 0
                bytesRead = fileStream.Read(buffer, 0, buffer.Length)
                requestStream.Write(buffer, 0, bytesRead)
            End Using
        Next

        requestStream.Write(endBoundaryBytes, 0, endBoundaryBytes.Length)
        ' ContentLength has to be set before GetRequestStream is called, and the buffered stream's
        ' length gives the exact value.
        request.ContentLength = requestStream.Length

        Using requestStream1 As Stream = request.GetRequestStream()
            requestStream.Position = 0
            ' Length - 1 as the upper bound makes the buffer exactly Length bytes long, so the
            ' whole buffered body is copied.
            Dim tempBuffer As Byte() = New Byte(CInt(requestStream.Length - 1)) {}
            requestStream.Read(tempBuffer, 0, tempBuffer.Length)
            requestStream.Close()
            requestStream1.Write(tempBuffer, 0, tempBuffer.Length)
        End Using

        Using response As WebResponse = request.GetResponse()
            Dim stream2 As Stream = response.GetResponseStream()

            Dim reader2 As New StreamReader(stream2)
            Return reader2.ReadToEnd()
        End Using

    End Function

    ''' <summary>
    ''' Runs only when base_prod_name is RPOS7. Rows at 'P' or 'F' are selected, so failed rows are
    ''' tried again on every call. Only "PRINT COUNT UPDATE" rows are posted, to the URL stored in
    ''' the row, with a token built from the customer id and the licence and product code. Other
    ''' purposes are left untouched.
    ''' </summary>
    Private Sub senddata_anyurl()
        If base_prod_name = "RPOS7" Then
            Dim mySqlConn As classConnection = Nothing
            Try
                mySqlConn = New classConnection(getLocalData("DBName", "LOCAL"))
                Dim strstaus As String = ""
                Dim dt As DataTable = mySqlConn.GetDataTable("SELECT PDS_ID,PDS_PURPOSE,PDS_DATA,PDS_URL FROM POST_DATA_TO_SERVER WHERE PDS_STATUS in ('P','F')")

                For Each dr As DataRow In dt.Rows
                    ' A row with no data is marked 'F'. Because 'F' rows are selected again, it is
                    ' marked again on each pass.
                    If IsDBNull(dr.Item("PDS_DATA")) Then
                        mySqlConn.ExecuteQry("update POST_DATA_TO_SERVER set PDS_STATUS='F',PDS_REMARKS='Meta data missing' where PDS_ID=" & dr.Item("PDS_ID"))
                        Continue For
                    End If

                    Dim purupose As String = dr.Item("PDS_PURPOSE")
                    If purupose = "PRINT COUNT UPDATE" Then
                        Dim UserName As String = mySqlConn.GetValueFromTbl("select REM_EMP_USERID from RSM_EMPLOYEE_MASTER where REM_EMP_ID =1")
                        Dim Password As String = mySqlConn.GetValueFromTbl("select REM_EMP_PASSWORD from RSM_EMPLOYEE_MASTER where REM_EMP_ID =1")
                        Dim customerID As String
                        Dim api_key As String
                        If base_prod_name = "RPOS7" Or base_prod_name = "RPOS6" Then
                            customerID = Trim(mySqlConn.GetValueFromTbl("select MSM_CUSTOMERID from med_shop_mast where MSM_DEFAULT=1"))
                            api_key = Replace(mySqlConn.GetValueFromTbl("SELECT MSM_RAD_LIC_NO FROM MED_SHOP_MAST WHERE MSM_DEFAULT = 1 "), "-", "") + fndecript(mySqlConn.GetValueFromTbl("SELECT msm_prod_code FROM MED_SHOP_MAST WHERE MSM_DEFAULT = 1 "), "ENCRYPTION_KEY_PLACEHOLDER")
                        Else
                            customerID = Trim(mySqlConn.GetValueFromTbl("select MSM_CUSTOMERID from med_shop_mast where MSM_DEFAULT=1 and msm_shop_code is not null"))
                            api_key = Replace(mySqlConn.GetValueFromTbl("SELECT MSM_RAD_LIC_NO FROM MED_SHOP_MAST WHERE MSM_DEFAULT = 1 and msm_shop_code is not null"), "-", "") + fndecript(mySqlConn.GetValueFromTbl("SELECT msm_prod_code FROM MED_SHOP_MAST WHERE MSM_DEFAULT = 1 and msm_shop_code is not null"), "ENCRYPTION_KEY_PLACEHOLDER")

                        End If

                        ' customerID is converted to the Long parameter of generateAPIkey, so it
                        ' has to hold a number. A non-numeric value throws, and the empty Catch
                        ' then ends the pass.
                        Dim authen_token As String = generateAPIkey(customerID, api_key, base_prod_name)
                        Dim url As String = dr.Item("PDS_URL")
                        Dim POStdata As String = dr.Item("PDS_DATA")
                        Dim res As String = WRequest_json(url, "POST", POStdata, "json", authen_token)
                        If res <> "" Then
                            Dim strStatus As String
                            ' WRequest_json returns "SUCCESS~~200--OK" or "FAILURE~~message", so
                            ' spl(0) is the outcome and spl(1) becomes the remark. An empty result
                            ' skips the update and leaves the row as it was.
                            Dim spl = Split(res, "~~")
                            If spl(0) = "SUCCESS" Then
                                strStatus = "C"
                            Else
                                strStatus = "F"
                            End If
                            ' Success is recorded as 'C' in this table, not 'S'.
                            mySqlConn.ExecuteQry("update POST_DATA_TO_SERVER set PDS_STATUS  = '" + strStatus + "',PDS_REMARKS='" & SqlEscape(spl(1)) & "' where PDS_ID = " & dr.Item("PDS_ID"))
                        End If
                    End If

                Next
            Catch ex As Exception

            Finally
                If Not mySqlConn Is Nothing Then
                    mySqlConn = Nothing
                End If
                mySqlConn = Nothing

            End Try
        End If

    End Sub

    ''' <summary>
    ''' Builds {"user":42,"apiToken":"ABC","product":"RPOS7"} from its three arguments, for example
    ''' 42, ABC and RPOS7. The JSON is passed through get_BlowFishValue in mode "E" to produce the
    ''' token. Any error yields an empty token.
    ''' </summary>
    Private Function generateAPIkey(ByVal custId As Long, ByVal apitoken As String, ByVal prodName As String) As String
        Dim strapiKey As String
        Try
            Dim strAPIjson As String = "{""user"":" & CStr(custId) & ",""apiToken"":""" & apitoken & """,""product"":""" & prodName & """}"
            strapiKey = get_BlowFishValue("E", strAPIjson)
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.Message, True, "FrmStartup", "generateAPIkey")
            strapiKey = ""
        End Try
        Return strapiKey
    End Function

    ''' <summary>
    ''' Sends one request and reports the outcome in its return value instead of throwing. A 200
    ''' reply gives "SUCCESS~~" followed by the status code, "--" and the description. Any
    ''' exception, including an HTTP error status, gives "FAILURE~~" followed by the message. A
    ''' successful status other than 200 returns an empty string.
    ''' </summary>
    Public Function WRequest_json(ByVal URL As String, ByVal POSTtype As String, ByVal POSTdata As String, Optional ByVal contenttype As String = "", Optional ByVal auth_token As String = "") As String


        '// Declare your variables
        Dim strRes As String = ""
        Dim ascii As New System.Text.ASCIIEncoding()
        Dim request As System.Net.HttpWebRequest
        Dim response As System.Net.HttpWebResponse
        Try

            '// Create the request object.
            request = DirectCast(System.Net.WebRequest.Create(URL), System.Net.HttpWebRequest)

            request.Accept = "*/*"
            request.Timeout = 100000
            request.Method = POSTtype
            If request.Method = "POST" Or request.Method = "PUT" Then
                ' The body is encoded as ASCII, so ContentLength equals the number of characters.
                Dim responsedata As Byte() = ascii.GetBytes(POSTdata) '// Encode the data
                If contenttype = "json" Then
                    request.ContentType = "application/json"

                End If
                request.ContentLength = responsedata.Length '// Send the length to be submitted
                ' The token header is added to every POST or PUT, even when the token is empty.
                request.Headers.Add("X-User-Authentication-Token", auth_token)
                Dim requestStream As System.IO.Stream = request.GetRequestStream() '// Get the stream
                requestStream.Write(responsedata, 0, responsedata.Length) '// Write the data.

                '// Close the connection
                requestStream.Close()
            End If
            Dim swSend As New Stopwatch
            swSend.Start()
            response = DirectCast(request.GetResponse(), System.Net.HttpWebResponse)
            If response.StatusCode = Net.HttpStatusCode.OK Then
                strRes = "SUCCESS" & "~~" & response.StatusCode & "--" & response.StatusDescription
            End If
            swSend.Stop()

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmStartup", "uploadData")
            strRes = "FAILURE" & "~~" & ex.Message

        Finally
            ' Assigning to the function name inside Finally sets the return value. Clearing strRes
            ' afterwards does not change what is returned.
            WRequest_json = strRes
            request = Nothing
            If response IsNot Nothing Then response.Close()
            response = Nothing
            strRes = Nothing
            ascii = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Returns the first IPv4 address found on an adapter that its registry Connection key labels
    ''' as wired or wireless. Adapters whose PnpInstanceID starts with PCI always qualify. Other
    ''' adapters qualify only when MediaSubType is 2. When no adapter gives an address, the loop
    ''' ends and the function returns Nothing.
    ''' </summary>
    Public Function getLocalIpaddress() As String
        Dim adapters() As NetworkInterface
        adapters = NetworkInterface.GetAllNetworkInterfaces()
        For Each adapter As NetworkInterface In adapters
            Dim temptype As String = "unknow net card"
            Dim strIpaddress As String = ""
            Dim strpath As String = "SYSTEM\CurrentControlSet\Control\Network\{4D36E972-E325-11CE-BFC1-08002BE10318}\" & adapter.Id & "\Connection"
            Dim regkey As RegistryKey
            Dim showicon As String
            Dim mediatype As Integer
            Dim pnpinstanceid As String
            regkey = Registry.LocalMachine.OpenSubKey(strpath, False)
            If Not regkey Is Nothing Then
                pnpinstanceid = regkey.GetValue("PnpInstanceID", "").ToString
                showicon = regkey.GetValue("DefaultNameResourceId", "").ToString
                mediatype = Convert.ToInt32(regkey.GetValue("MediaSubType", 0))
                ' An adapter with no PnpInstanceID value gets the default "", fails the length
                ' test, and falls through to the MediaSubType check.
                If pnpinstanceid.Length > 3 AndAlso pnpinstanceid.Substring(0, 3) = "PCI" Then
                    If showicon = "1803" Then
                        temptype = "local net card"
                        strIpaddress = getunicastipaddress(adapter)
                    Else
                        temptype = "wireless net card"
                        strIpaddress = getunicastipaddress(adapter)
                    End If
                ElseIf mediatype = 2 Then
                    temptype = "wireless net card"
                    strIpaddress = getunicastipaddress(adapter)
                End If
            End If
            If strIpaddress <> "" Then
                Return strIpaddress
            End If
        Next
    End Function

    ''' <summary>
    ''' Returns the first IPv4 unicast address of the adapter, skipping IPv6 entries. An adapter
    ''' with none returns Nothing, so getLocalIpaddress moves on to the next adapter.
    ''' </summary>
    Private Function getunicastipaddress(ByVal adapter As NetworkInterface) As String
        Dim properties As IPInterfaceProperties = adapter.GetIPProperties()
        Dim addresses As UnicastIPAddressInformationCollection = properties.UnicastAddresses
        For Each uniCast As UnicastIPAddressInformation In addresses
            If uniCast.Address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                Return uniCast.Address.ToString
            End If
        Next
    End Function

    ''' <summary>
    ''' Posts the saved demo session once the ini file says "started" and no WebinstallerDemo
    ''' process is running. Any reply status other than FAILURE sets the ini status to "completed"
    ''' and deletes the JSON file, so it is not posted twice.
    ''' </summary>
    Function postwebinstallerdemo()
        'posting webinstaller demo info to Solbenia Server
        Dim strurl As String = getLocalData("GFTSERVER", "LOCAL") & "/track_demo.php?purpose=completeSession"
        Dim strapppath As String
        strapppath = AppDomain.CurrentDomain.BaseDirectory

        If File.Exists(strapppath & "webinstallerdemo.ini") Then
            If readIniValue(strapppath & "webinstallerdemo.ini", "demo", "status") = "started" Then

                WriteErrorLog("Webinstaller Demo Posting Pending")

                Dim chkflagwebinstaller As Boolean = False
                Dim allProc() As Process = Process.GetProcesses
                For Each Proc As Process In allProc
                    ' The name is matched exactly, so while any process with that name is running
                    ' the post waits for a later call.
                    If "WebinstallerDemo" = Proc.ProcessName Then
                        chkflagwebinstaller = True
                    End If
                Next
                If chkflagwebinstaller = False Then
                    Dim strposting As String
                    If File.Exists(strapppath & "webinstallerposting.json") Then
                        strposting = File.ReadAllText(strapppath & "webinstallerposting.json")
                        Dim wres As String
                        Dim jobjresponse As Newtonsoft.Json.Linq.JObject
                        wres = WRequest(strurl, strposting)
                        jobjresponse = Newtonsoft.Json.Linq.JObject.Parse(wres)
                        If wres <> "" Then
                            Dim response As String = CType(jobjresponse, JToken).SelectToken("status").ToString
                            ' Any status other than the exact text FAILURE counts as posted.
                            If response <> "FAILURE" Then
                                writeIniValue(strapppath & "webinstallerdemo.ini", "demo", "status", "completed")
                                WriteErrorLog("Webinstaller Demo Posted")
                                File.Delete(strapppath & "webinstallerposting.json")
                            End If
                        End If

                    End If
                End If

            End If

        End If
    End Function
End Class
