' Runs a hidden tray application that schedules and takes SQL Server full and differential
' backups, driven by an XML configuration stored per product code in master..ADB_CONFIG. On load
' it reads the command line, sets up connections, creates or migrates that configuration,
' optionally starts a request-listener loop, and arms the timers. TmrFB and TmrDB decide when
' FullBackupScheduled or DiffrentialBackup run; each starts one background ClsBackupThread per
' database, kept in ObjClsList, and StatusUpdate gathers their results by index and runs the
' post-backup steps once every file exists, ending in FinalizeBackup. Shared state such as
' IsBackupInProgress, BackupType, CurrentPrimaryPath and CurrentSecondaryPath links these steps,
' so CanInitiateBackup must run before SetPathName and the threads. ErrorNotifier and TmrErr pause
' the backup timers after a failure and resume them later.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.IO
Imports System.Xml
Imports System.Security.Permissions

Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Holds one ClsBackupThread per database of the current backup, at the index passed to its
    ''' constructor; StatusUpdate finds threads by that index, and each backup run clears the list
    ''' before filling it.
    ''' </summary>
    Public Shared ObjClsList As New System.Collections.ArrayList
    Private WithEvents ToolbarManager As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager

    ''' <summary>
    ''' Order matters here: the command line and single-instance check come first, the datasource
    ''' and connections are set before any query, and the configuration XML must be in ADB_CONFIG
    ''' before it is loaded, patched and saved; only then are the listener, timers and menus
    ''' started.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim commands() As String = Environment.GetCommandLineArgs()
            ' Index 2 of the argument array is the product code (index 0 is the executable path);
            ' with fewer than three entries this throws, and the outer Catch logs and shows the
            ' error before anything else starts.
            prductname = commands(2).Trim()
            InitApplicationPrep(commands(2).Trim)
            ' 1800000 ms is 30 minutes; TmrDBCheck only polls at this rate, and the database check
            ' itself runs once RaiseDBCheckOn has passed.
            TmrDBCheck.Interval = 1800000
            ' The main form stays hidden; the user reaches the application through the tray icon
            ' that LoadMenus sets up.
            Me.Visible = False
            Me.Hide()
            AppPath = Application.StartupPath()
            ' May end the process: a second instance in START mode, a command line without exactly
            ' three entries, or an unknown mode all call End. It also sets Mode and
            ' Str_productName, which the rest of loading uses.
            CheckForExistingInstance()
            WriteLog("process started ", False, "ADB.log")


            ' IMMEDIATE runs skip the SQL service check that START runs perform.
            If Mode <> "IMMEDIATE" Then
                isSqlServiceRunning("ADB.log")
            End If
            ' Without a working connection object there is nothing to back up, so the process ends
            ' without a message.
            If Not initializeConnectionObject(Str_productName) Then End

            ' Partner and dealership installs use their own local named instance and all others
            ' the fixed local one; the Finally block further down restores this same choice after
            ' a temporary switch.
            If objAP.isMarketingPartner Or objAP.IsDealerShipProgram Then
                OverrideDatasourceName(".\" & objAP.pConn_instance)
            Else
                OverrideDatasourceName(".\solbenia")
            End If

            MainDBname = fndecript(getLocalData("maindb", "LOCAL"), "DECRYPTION_KEY_PLACEHOLDER")
            TrayIcon.BalloonTipText = objAP.pAPP_CompanyName & " Database Backup"
            TrayIcon.Text = objAP.pAPP_CompanyName & " Database Backup"

            Dim dt_delgdrivedtl As DataTable

            ' When Google Drive credentials are stored the upload process starts at once; an empty
            ' table leaves it off.
            dt_delgdrivedtl = getgdrivecred()

            If dt_delgdrivedtl.Rows.Count <> 0 Then
                Call startdriveuload()
            End If

            Dim str_AccountsDBName As String = ""
            Dim str_AuditDBName As String = ""
            Dim str_RayVPN_Log_DB As String = ""
            samServerPath = getLocalData("GFTSERVER", "LOCAL")

            ' The three database names are kept encrypted in local data and feed the default
            ' databases list written into the configuration XML below.
            MainDBname = fndecript(getLocalData("MainDB", "LOCAL"), "DECRYPTION_KEY_PLACEHOLDER")
            str_AccountsDBName = fndecript(getLocalData("AccountsDB", "LOCAL"), "DECRYPTION_KEY_PLACEHOLDER")
            str_AuditDBName = fndecript(getLocalData("AuditDB", "LOCAL"), "DECRYPTION_KEY_PLACEHOLDER")
            ' Each product code keeps its install path under a different local key; any other code
            ' leaves RPOSPath unchanged.
            If Str_productName.ToUpper().Trim = "RPOS7" Then
                RPOSPath = getLocalData("RPOS7PATH", "LOCAL")
            ElseIf Str_productName.ToUpper().Trim = "RPOS6" Then
                RPOSPath = getLocalData("RPOSPATH", "LOCAL")
            ElseIf Str_productName.ToUpper().Trim = "DE" Then
                RPOSPath = getLocalData("DEPATH", "LOCAL")
            End If


            ' Both connections live for the whole form: masterCon holds the configuration table,
            ' msdbCon the data_issue and suspect_pages tables used by the database checks.
            masterCon = New classConnection("MASTER")

            msdbCon = New classConnection("MSDB")

            ' The config table must exist before the reads below, so it is created on first run;
            ' it stores one XML document per product code.
            If masterCon.GetValueFromTbl("select count(name) from master.sys.objects where name ='adb_config'", True) = 0 Then
                masterCon.ExecuteQry("CREATE TABLE MASTER..ADB_CONFIG(CONFIG VARCHAR(8000), ProductName  VARCHAR(15))", True)
            End If

            If Not FileIO.FileSystem.FileExists(AppPath & "\BackupLog.xml") Then CreateNewLogFile()

            Dim AddDB_config_tbl As String = ""
            ' When a RAY_VPN_Log database exists on the server it joins the default databases list
            ' and is remembered for patching an existing config further down.
            If masterCon.GetValueFromTbl("SELECT count(*) FROM master.dbo.sysdatabases WHERE name = 'RAY_VPN_Log'", True) <> 0 Then
                str_RayVPN_Log_DB = "RAY_VPN_Log"
                AddDB_config_tbl = "<db>RAY_VPN_Log</db>"
            End If

            ' An empty stored config for this product (isnull turns NULL into empty text) is
            ' replaced: rows for the product are deleted and a default document inserted. Single
            ' quotes in the product code are doubled so the SQL literal stays intact.
            If masterCon.GetValueFromTbl("select isnull(config,'') from ADB_CONFIG where ProductName='" & Str_productName.Replace("'", "''") & "'", True) = "" Then
                masterCon.ExecuteQry("delete from ADB_CONFIG where ProductName = '" & Str_productName.Replace("'", "''") & "'", True)
                If Str_productName.ToUpper = "RPOS7" Then
                    ' Default document: full backups off, differential backups on, FirstRun and
                    ' New set True, and the databases list built from the three decrypted names
                    ' plus the optional log database. A product code with no matching branch gets
                    ' no row.
                    masterCon.ExecuteQry("INSERT INTO MASTER..ADB_CONFIG(CONFIG,ProductName) values('" & "<?xml version=""1.0"" encoding=""utf-8""?><dbbackup><WakeUpEnabled>True</WakeUpEnabled><HttpListenerEnabled>true</HttpListenerEnabled><DatabaseCheckInterval>4</DatabaseCheckInterval><New>True</New><FirstRun>True</FirstRun><Product>RPOS7</Product><LastFbTakenOn></LastFbTakenOn><LastPrmFullBackupPath></LastPrmFullBackupPath><LastSecFullBackupPath></LastSecFullBackupPath><LastFullBackupFiles></LastFullBackupFiles><LastFullBackupFilesSecondary></LastFullBackupFilesSecondary><LastDiffBackuppathPrimary></LastDiffBackuppathPrimary><LastDiffBackuppathSecondary></LastDiffBackuppathSecondary><LastDiffBackupFiles></LastDiffBackupFiles><LastDiffBackupFilesSecondary></LastDiffBackupFilesSecondary><MaxDiffBackup>3</MaxDiffBackup><KillApps><app>printserver.exe</app><app>AlreLin Print II.exe</app><app>PrintSync.exe</app><app>MailerDaemon.exe</app><app>MallManager.exe</app><app>NewPrePrinting.exe</app><app>AlreLinTacc.exe</app><app>AlreLin24x7SupportDesk.exe</app><app>RetailPOS.exe</app></KillApps><databases><db>" & MainDBname & "</db><db>" & str_AccountsDBName & "</db><db>" & str_AuditDBName & "</db>" & AddDB_config_tbl & "</databases><InitialDelay>400000</InitialDelay><FBDelay>15000</FBDelay><DBDelay>15000</DBDelay><FullBackup><Enabled>False</Enabled><S1Enabled>False</S1Enabled><S2Enabled>False</S2Enabled><SECBACKUPENABLED>False</SECBACKUPENABLED><fullbackupoptions><Schedule1>08:00 AM</Schedule1><Schedule2>08:00 PM</Schedule2><DeleteDays>4</DeleteDays></fullbackupoptions><location><primary></primary><secondary></secondary></location></FullBackup><DiffBackup><Enabled>True</Enabled><SECBACKUPENABLED>False</SECBACKUPENABLED><Diffbackupoptions><Forevery>300</Forevery></Diffbackupoptions><location><primary></primary><secondary></secondary></location></DiffBackup><DataSource><Type>REGISTRY</Type><Path>HKEY_CURRENT_USER\Software\AlreLinRPOS7\DBSOURCE</Path></DataSource><LastRestoreID></LastRestoreID><IsOtherDbBackupEnabled>True</IsOtherDbBackupEnabled><OtherDB><db>master</db><db>msdb</db></OtherDB><IsCompressEnabled>False</IsCompressEnabled><IsDelBAKEnabled>False</IsDelBAKEnabled><MonthEndBackupLocation></MonthEndBackupLocation><LastFullBackupTime></LastFullBackupTime><LastDiffBackupTime></LastDiffBackupTime><no_of_cmpny_db>1</no_of_cmpny_db></dbbackup>" & "','" & Str_productName.Replace("'", "''") & "')", True)

                ElseIf Str_productName.ToUpper = "RPOS6" Then
                    masterCon.ExecuteQry("INSERT INTO MASTER..ADB_CONFIG(CONFIG,ProductName) values('" & "<?xml version=""1.0"" encoding=""utf-8""?><dbbackup><WakeUpEnabled>True</WakeUpEnabled><HttpListenerEnabled>true</HttpListenerEnabled> <DatabaseCheckInterval>4</DatabaseCheckInterval> <New>True</New>  <FirstRun>True</FirstRun>   <Product>RPOS6</Product>   <LastFbTakenOn/>   <LastPrmFullBackupPath/>   <LastSecFullBackupPath/>   <LastFullBackupFiles/>   <LastFullBackupFilesSecondary/>   <LastDiffBackuppathPrimary/>   <LastDiffBackuppathSecondary/>   <LastDiffBackupFiles/>   <LastDiffBackupFilesSecondary/>   <MaxDiffBackup>3</MaxDiffBackup>   <KillApps>      <app>printserver.exe</app>      <app>printserver.exe</app>      <app>AlreLin Print II.exe</app>      <app>PrintSync.exe</app>      <app>MailerDaemon.exe</app>      <app>MallManager.exe</app>      <app>NewPrePrinting.exe</app>      <app>AlreLinTacc.exe</app> <app>AlreLin24x7SupportDesk.exe</app> <app>AlreLinRPOS.exe</app> </KillApps>   <databases>      <db>" & MainDBname & "</db>      <db>" & str_AccountsDBName & "</db>      <db>" & str_AuditDBName & "</db> " & AddDB_config_tbl & "  </databases>   <InitialDelay>400000</InitialDelay>   <FBDelay>15000</FBDelay>   <DBDelay>15000</DBDelay>   <FullBackup>      <Enabled>False</Enabled>      <S1Enabled>False</S1Enabled>      <S2Enabled>False</S2Enabled>      <SECBACKUPENABLED>False</SECBACKUPENABLED>      <fullbackupoptions>         <Schedule1>08:00 AM</Schedule1>         <Schedule2>08:00 PM</Schedule2>         <DeleteDays>4</DeleteDays>      </fullbackupoptions>      <location>         <primary />         <secondary />      </location>   </FullBackup>   <DiffBackup>      <Enabled>True</Enabled>      <SECBACKUPENABLED>False</SECBACKUPENABLED>      <Diffbackupoptions>         <Forevery>300</Forevery>      </Diffbackupoptions>      <location>         <primary />         <secondary />      </location>   </DiffBackup>   <DataSource>      <Type>REGISTRY</Type>      <Path>HKEY_CURRENT_USER\Software\AlreLin_RPOS6\DataSourceConnectInstanceName</Path>   </DataSource>   <LastRestoreID />   <IsOtherDbBackupEnabled>True</IsOtherDbBackupEnabled>   <OtherDB>      <db>master</db>      <db>msdb</db>   </OtherDB>   <IsCompressEnabled>False</IsCompressEnabled>  <IsDelBAKEnabled>False</IsDelBAKEnabled> <MonthEndBackupLocation />   <LastFullBackupTime />   <LastDiffBackupTime /> <no_of_cmpny_db>1</no_of_cmpny_db>  </dbbackup>" & "','" & Str_productName.Replace("'", "''") & "')", True)

                ElseIf Str_productName.ToUpper = "DE" Then
                    masterCon.ExecuteQry("INSERT INTO MASTER..ADB_CONFIG(CONFIG,ProductName) values('" & "<?xml version=""1.0"" encoding=""utf-8""?><dbbackup><WakeUpEnabled>True</WakeUpEnabled><HttpListenerEnabled>true</HttpListenerEnabled> <New>True</New> <DatabaseCheckInterval>4</DatabaseCheckInterval> <FirstRun>True</FirstRun>   <Product>DE</Product>   <LastFbTakenOn />   <LastPrmFullBackupPath />   <LastSecFullBackupPath />   <LastFullBackupFiles />   <LastFullBackupFilesSecondary />   <LastDiffBackuppathPrimary />   <LastDiffBackuppathSecondary />   <LastDiffBackupFiles />   <LastDiffBackupFilesSecondary />   <MaxDiffBackup>3</MaxDiffBackup>   <KillApps>      <app>printserver.exe</app>      <app>printserver.exe</app>      <app>AlreLin Print II.exe</app>      <app>PrintSync.exe</app>      <app>MailerDaemon.exe</app>      <app>MallManager.exe</app>      <app>NewPrePrinting.exe</app>      <app>AlreLinTacc.exe</app> <app>AlreLin24x7SupportDesk.exe</app>  <app>AlreLinDE.exe</app>   </KillApps>   <databases>      <db>" & MainDBname & "</db> <db>" & str_AccountsDBName & "</db> <db>" & str_AuditDBName & "</db>   </databases>   <InitialDelay>400000</InitialDelay>   <FBDelay>15000</FBDelay>   <DBDelay>15000</DBDelay>   <FullBackup>      <Enabled>False</Enabled>      <S1Enabled>False</S1Enabled>      <S2Enabled>False</S2Enabled> <SECBACKUPENABLED>False</SECBACKUPENABLED> <fullbackupoptions>    <Schedule1>08:00 AM</Schedule1>         <Schedule2>08:00 PM</Schedule2>         <DeleteDays>4</DeleteDays>      </fullbackupoptions>      <location>         <primary />         <secondary />      </location>   </FullBackup>   <DiffBackup>      <Enabled>True</Enabled>      <SECBACKUPENABLED>False</SECBACKUPENABLED>      <Diffbackupoptions>         <Forevery>300</Forevery>      </Diffbackupoptions>      <location>         <primary />         <secondary />      </location>   </DiffBackup>   <DataSource>      <Type>REGISTRY</Type>      <Path>HKEY_CURRENT_USER\Software\AlreLin5DE\ServerName</Path>   </DataSource>   <LastRestoreID />   <IsOtherDbBackupEnabled>True</IsOtherDbBackupEnabled>   <OtherDB>      <db>master</db>      <db>msdb</db>   </OtherDB>                            <IsCompressEnabled>False</IsCompressEnabled>  <IsDelBAKEnabled>False</IsDelBAKEnabled>  <MonthEndBackupLocation />   <LastFullBackupTime />   <LastDiffBackupTime /><no_of_cmpny_db>1</no_of_cmpny_db> </dbbackup>" & "','" & Str_productName.Replace("'", "''") & "')", True)
                End If

                ' Runs after a fresh config, also for a product code that matched no branch;
                ' FinalizeBackup calls it again after each full backup.
                AddToStartUp()
            Else

                ' Set True when the log database already appears in the list, so it is not
                ' appended twice.
                Dim UpdateMainDbName As Boolean = False

                config_xml.LoadXml(loadADBXML)

                Dim i As Integer
                Dim configDBNodes As XmlNode = config_xml.SelectSingleNode("/dbbackup/databases")
                ' The comparison ignores case, so a node reading ray_vpn_log counts as present.
                For i = 0 To configDBNodes.ChildNodes.Count - 1
                    If configDBNodes.ChildNodes(i).InnerText.ToLower.Equals("RAY_VPN_Log".ToLower) Then
                        UpdateMainDbName = True
                    End If
                Next

                ' Appends the log database only when it exists on the server, is not listed yet,
                ' and the product code passes the next test; isDirty makes SaveADBXML write it.
                If UpdateMainDbName = False And AddDB_config_tbl <> "" Then
                    Dim MainDBconfig_Node As XmlNode = config_xml.CreateNode(XmlNodeType.Element, "db", "")

                    If Str_productName.ToUpper = "RPOS7" Or Str_productName.ToUpper = "RPOS6" Or Str_productName.ToUpper = "RPOS6.5" Then

                        MainDBconfig_Node.InnerText = str_RayVPN_Log_DB
                        configDBNodes.AppendChild(MainDBconfig_Node)
                        isDirty = True
                        SaveADBXML()
                    End If
                End If

            End If
            ' Reloads from storage so the checks below see the inserted default or the patched
            ' document; a missing GdriveEnabled element is added as False.
            config_xml.LoadXml(loadADBXML())
            Dim config_Node As XmlNode = config_xml.SelectSingleNode("/dbbackup/GdriveEnabled")
            If config_Node Is Nothing Then
                Dim CommNode As XmlNode = config_xml.SelectSingleNode("/dbbackup")
                Dim oDbTplNode As XmlNode = config_xml.CreateNode(XmlNodeType.Element, "GdriveEnabled", "")
                oDbTplNode.InnerText = "False"
                CommNode.AppendChild(oDbTplNode)
                isDirty = True
                SaveADBXML()
            End If
            ' A document without New is in the older format; UpdateConfigFile converts it and
            ' appends New, so this runs only once per document.
            If config_xml.SelectSingleNode("/dbbackup/New") Is Nothing Then
                UpdateConfigFile()
            End If

            ' Needs msdbCon, so it must come after the connections above; it adds missing settings
            ' with defaults and prepares the data_issue table.
            versionValidation(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion)
            CheckParentPath()

            Try

                ' Points the datasource at the configured server just long enough to read the
                ' customer id and isGoSecureEnabled, which gates every backup (FullBackupScheduled
                ' and DiffrentialBackup run only when it is 0). Errors here are logged and loading
                ' continues; the Finally restores the local instance.
                OverrideDatasourceName(fndecript(getLocalData("datasourcename", "LOCAL"), "DECRYPTION_KEY_PLACEHOLDER"))
                Dim Connection As classConnection = Nothing
                Connection = New classConnection(MainDBname)

                If Connection IsNot Nothing AndAlso Not (objAP.isMarketingPartner Or objAP.IsDealerShipProgram) Then
                    CustID = Connection.GetValueFromTbl("select isnull(msm_customerid,'') from med_shop_mast where msm_default = 1", True)
                End If

                isGoSecureEnabled = Connection.GetValueFromTbl("SELECT msqm_tran_slno FROM MED_SEQ_MAST WHERE msqm_tran_type = 'CONNECPLUS'", True)

                ' For one product code the number of company databases on the server is compared
                ' with the stored count; when it differs, a stored procedure (if present) updates
                ' the config, which is reloaded and revalidated before the new count is kept.
                If Str_productName = "DE" Then
                    Dim no_of_db As Object = masterCon.GetValueFromTbl("Select count(name) from sys.databases where name in  ('Medauddbde','nettrade') or  (left(name,7) in ('Alrelin','detracd','detrac_') and len(name) < 16) or name in (select 'Alrelin'+ replace(cmpcode,'C','') + '_' + Tran_year from alrelin..companymast)  ", True)
                    If no_of_db <> No_of_cmpny_db Then
                        Dim sql2Execute As String = "If  Exists (select * from Alrelin.sys.procedures  where name = 'Adddbnodestoautobackup' )  Exec Alrelin.dbo.Adddbnodestoautobackup"

                        masterCon.ExecuteQry(sql2Execute, True)
                        config_xml.LoadXml(loadADBXML())
                        versionValidation(System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion)
                        No_of_cmpny_db = no_of_db
                    End If
                End If
            Catch ex As Exception
                ErrorLogger("frmMain load: Error updating customer id in adb log", ex.Message, "ADB.log")
            Finally
                If objAP.isMarketingPartner Or objAP.IsDealerShipProgram Then
                    OverrideDatasourceName(".\" & objAP.pConn_instance)
                Else
                    OverrideDatasourceName(".\solbenia")
                End If
            End Try

            ' Persists everything marked dirty during loading.
            SaveADBXML()

            ' Partner and dealership installs never run the request listener, whatever the config
            ' says.
            If objAP.isMarketingPartner Or objAP.IsDealerShipProgram Then HttpListenerEnabled = False

            WriteLog(objAP.pAPP_CompanyName & " database backup service started.", False, "ADB.log")
            Initialize_alert()

            If HttpListenerEnabled Then
                ' The listener uses port 6655; the suspect-page check runs once now and later on
                ' TmrDBCheck's schedule.
                dbListener = New DBIssueListener(6655)
                checkSuspectPages()
            End If

            toggleWakeUpTrigger(WakeUpEnabled)
            ' The trailing space lets the code join a date string and a time string and parse the
            ' result, e.g. patterns M/d/yyyy and h:mm tt give a date, a space and a time like 8:00
            ' AM; SetConfigAndTimers and TmrFB_Tick build every schedule time this way.
            dateformat = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern & " "
            timeformat = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortTimePattern

            Truncate_file(AppPath & "\ADB_logs\", 1)

            ' On first run the user configures paths and intervals in the scheduling dialog before
            ' the menus load; otherwise the timers are armed from the current settings and the
            ' size check runs once.
            If FirstRun Then
                MsgBox(objAP.pAPP_CompanyName & " Autobackup tool is running for the first time, therefore you are requested to " & " configure database backup path and differential backup interval etc.", MsgBoxStyle.Information, objAP.pAPP_CompanyName & " Auto Database Backup")
                frmFullScheduling.ShowDialog()
                LoadMenus()
            Else
                LoadMenus()
                SetConfigAndTimers(False)
                Checkdbsize()
            End If

            ' Starts the listener chain; callDBClass re-arms itself after each request.
            If HttpListenerEnabled Then
                notifyUser(False)
                callDBClass()
            End If


        Catch ex As Exception
            ' Any failure above stops the rest of loading; message and stack are logged and shown,
            ' and the form stays hidden.
            ErrorLogger("FrmMain Load", ex.Message, "ADB.log")
            ErrorLogger("FrmMain Load", ex.StackTrace, "ADB.log")
            ShowError(ex.Message, 0, "Error when loading components", True)
        End Try
    End Sub

    ''' <summary>
    ''' Brings older configuration documents up to date by appending each missing setting with its
    ''' default and marking the document dirty, then makes sure msdb has the data_issue table with
    ''' all its columns. Everything ends in one SaveADBXML, and errors are only logged.
    ''' </summary>
    Public Sub versionValidation(ByVal appFileVersion As String)
        Try
            If config_xml.SelectSingleNode("/dbbackup/DatabaseCheckInterval") Is Nothing Then
                Dim DatabaseCheckInterval As XmlNode = config_xml.CreateNode("element", "DatabaseCheckInterval", "")
                DatabaseCheckInterval.InnerText = "4"
                config_xml.DocumentElement.AppendChild(DatabaseCheckInterval)
                isDirty = True
            End If

            ' A missing CustID produces an empty CustID element.
            If config_xml.SelectSingleNode("/dbbackup/CustID") Is Nothing Then
                Dim customer_id As String = ""
                Dim Connection As classConnection = Nothing

                Connection = New classConnection(MainDBname)

                If Connection IsNot Nothing AndAlso Not (objAP.isMarketingPartner Or objAP.IsDealerShipProgram) Then
                    customer_id = Connection.GetValueFromTbl("select msm_customerid from med_shop_mast", True)
                End If

                Dim oLaunchProg As XmlNode = config_xml.CreateNode("element", "CustID", "")
                config_xml.DocumentElement.AppendChild(oLaunchProg)
                isDirty = True
            End If

            'Creating data_issue tbl in msdb
            msdbCon.ExecuteQry("IF NOT EXISTS (SELECT NAME FROM SYSOBJECTS WHERE name = 'data_issue' and xtype = 'u') CREATE TABLE [dbo].[data_issue](    [id] [int] IDENTITY(1,1) NOT NULL,  [database_id] [int] NULL,   [error_no] [int] NULL,  [error_desc] [varchar](200) NULL,   [submitted_date] [datetime] NULL,   [last_updated_date] [datetime] NULL,    [sts] [varchar](20) NULL,   [source] [varchar](20) NULL,    [sysName] [varchar](20) NULL,   [complaint_id] [varchar](10) NULL ) ", True)

            ' Tables created by earlier layouts may lack these two columns, so each is added only
            ' when sys.columns does not list it.
            msdbCon.ExecuteQry("IF not EXISTS (   SELECT *  FROM   sys.columns  WHERE  object_id = OBJECT_ID(N'[dbo].[data_issue]') AND name = 'complaint_id') " & "alter table data_issue add [complaint_id] [varchar](10) NULL", False)
            msdbCon.ExecuteQry("IF not EXISTS (   SELECT *  FROM   sys.columns  WHERE  object_id = OBJECT_ID(N'[dbo].[data_issue]') AND name = 'sysName') " & "alter table data_issue add [sysName] [varchar](20) NULL", False)

            If config_xml.SelectSingleNode("/dbbackup/HttpListenerEnabled") Is Nothing Then
                Dim HttpListenerenbl As XmlNode = config_xml.CreateNode("element", "HttpListenerEnabled", "")
                HttpListenerenbl.InnerText = "true"
                config_xml.DocumentElement.AppendChild(HttpListenerenbl)
                isDirty = True
            End If

            If config_xml.SelectSingleNode("/dbbackup/WakeUpEnabled") Is Nothing Then
                Dim WakeUpTrigger As XmlNode = config_xml.CreateNode("element", "WakeUpEnabled", "")
                WakeUpTrigger.InnerText = "True"
                config_xml.DocumentElement.AppendChild(WakeUpTrigger)
                isDirty = True
            End If

            If config_xml.SelectSingleNode("/dbbackup/IsDelBAKEnabled") Is Nothing Then
                Dim DelBAKenbled As XmlNode = config_xml.CreateNode("element", "IsDelBAKEnabled", "")
                DelBAKenbled.InnerText = "False"
                config_xml.DocumentElement.AppendChild(DelBAKenbled)
                isDirty = True
            End If

            If config_xml.SelectSingleNode("/dbbackup/no_of_cmpny_db") Is Nothing Then
                Dim no_of_cmpny_db As XmlNode = config_xml.CreateNode("element", "no_of_cmpny_db", "")
                no_of_cmpny_db.InnerText = "1"
                config_xml.DocumentElement.AppendChild(no_of_cmpny_db)

                isDirty = True
            End If

            ' dbsizesql2005 and dbsizesql2008 are the thresholds Checkdbsize uses, in the units of
            ' its size query (file pages divided by 128 and then by 1000, roughly gigabytes).
            If config_xml.SelectSingleNode("/dbbackup/dbsizesql2005") Is Nothing Then
                Dim dbsizesql2005 As XmlNode = config_xml.CreateNode("element", "dbsizesql2005", "")
                dbsizesql2005.InnerText = "3.5"
                config_xml.DocumentElement.AppendChild(dbsizesql2005)

                isDirty = True
            End If

            If config_xml.SelectSingleNode("/dbbackup/dbsizesql2008") Is Nothing Then
                Dim dbsizesql2008 As XmlNode = config_xml.CreateNode("element", "dbsizesql2008", "")
                dbsizesql2008.InnerText = "9"
                config_xml.DocumentElement.AppendChild(dbsizesql2008)

                isDirty = True
            End If

            ' Writes the document once for all the additions above.
            SaveADBXML()

        Catch ex As Exception
            ErrorLogger("FrmMain - VersionValidation", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Starts a BackgroundWorker that waits for one listener request; bgWorkCompleted handles it
    ''' and calls this method again, so requests are served one at a time in an endless chain while
    ''' HttpListenerEnabled stays True.
    ''' </summary>
    Sub callDBClass()
        Try
            If HttpListenerEnabled Then
                Using bw As New System.ComponentModel.BackgroundWorker()

                    AddHandler bw.DoWork, _
                        New System.ComponentModel.DoWorkEventHandler(AddressOf _
                                                         bgDoWork)

                    AddHandler bw.RunWorkerCompleted, _
                        New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf _
                                                                     bgWorkCompleted)


                    bw.RunWorkerAsync()
                End Using
            End If
        Catch ex As Exception
            ErrorLogger("callDBClass", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on a worker thread, so only the blocking wait happens here; the result says whether a
    ''' request arrived. With the listener off e.Result stays Nothing, which bgWorkCompleted reads
    ''' as False.
    ''' </summary>
    Public Sub bgDoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            If HttpListenerEnabled Then
                Dim beginget As Boolean = dbListener.beginGettingIncomingRequests()
                e.Result = beginget
            End If
        Catch ex As Exception
            ErrorLogger("bgDoWork: ", ex.Message & vbNewLine & ex.StackTrace, "ADB_DBListener_log.txt")
        End Try
    End Sub

    ''' <summary>
    ''' Raised back on the thread that started the worker, so processRequest runs there; the chain
    ''' is re-armed even after an error, so one failed request does not stop listening.
    ''' </summary>
    Public Sub bgWorkCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Try
            If e.Error Is Nothing Then
                If CBool(e.Result) Then
                    dbListener.processRequest()
                End If
            End If
            callDBClass()
        Catch ex As Exception
            ErrorLogger("bgWorkCompleted", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Reads msdb suspect_pages for event types up to 3, skipping databases that already have a
    ''' Pending data_issue row, and records a Pending issue for each other database; an existing
    ''' Pending row only gets a new last_updated_date. Errors go to the log and are not raised.
    ''' </summary>
    Public Sub checkSuspectPages()
        Try
            WriteLog("Performing regular database checks", False, "ADB.log")
            Dim dt_suspect As DataTable
            Dim db_id, db_name As String
            dt_suspect = msdbCon.GetDataTable("select database_id from suspect_pages where event_type <=3 and database_id not in (select database_id from data_issue where sts = 'Pending')")

            If dt_suspect IsNot Nothing AndAlso dt_suspect.Rows.Count > 0 Then
                For Each dr As DataRow In dt_suspect.Rows
                    db_id = dr("database_id")
                    db_name = msdbCon.GetValueFromTbl("select name from sys.databases where database_id = " & dr(0), True)

                    'checks the repeated msg in data_issue. and insert
                    If msdbCon.GetValueFromTbl("select count(*) from data_issue where database_id=" & db_id & " and sts = 'Pending'", True) = 0 Then
                        ' Times are stored as yyyy/MM/dd hh:mm:ss tt text, the source as Suspect
                        ' Pages, and the system name is taken from the listener.
                        msdbCon.ExecuteQry("insert into data_issue (database_id,submitted_date,last_updated_date,sts,source,sysname) values (" & db_id & ",'" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','Pending','Suspect Pages','" & dbListener.SystemName & "')", True)
                    Else
                        msdbCon.ExecuteQry("update data_issue set last_updated_date = '" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "' where database_id=" & db_id & " and sts = 'Pending'", True)
                    End If
                Next
            End If
        Catch ee As SqlClient.SqlException
            WriteLog("Checksuspectpages func - " & ee.Message, False, "ADB.log")
        Catch ex As Exception
            WriteLog("Checksuspectpages func - " & ex.Message, False, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Converts an older-format document: numeric flags become True/False text, FirstRun is
    ''' inverted on the way, LastBackupTime becomes LastFullBackupTime with its value plus an empty
    ''' LastDiffBackupTime, and New is appended so FrmMain_Load never calls this again for the same
    ''' document.
    ''' </summary>
    Public Sub UpdateConfigFile()
        Try
            'Converts the older numeric flags to boolean text
            Dim node As XmlNode = config_xml.SelectSingleNode("/dbbackup/FirstRun")
            ' FirstRun flips: a stored 1 becomes False and a 0 becomes True.
            If node IsNot Nothing Then node.InnerText = (Not updateBoolean(node.InnerText)).ToString

            node = config_xml.SelectSingleNode("/dbbackup/FullBackup/Enabled")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/FullBackup/S1Enabled")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/FullBackup/S2Enabled")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/FullBackup/SECBACKUPENABLED")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/DiffBackup/Enabled")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/DiffBackup/SECBACKUPENABLED")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/IsOtherDbBackupEnabled")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/IsCompressEnabled")
            If node IsNot Nothing Then node.InnerText = updateBoolean(node.InnerText)

            node = config_xml.SelectSingleNode("/dbbackup/LastBackupTime")
            If node IsNot Nothing Then 'change node lastbackup to fullbackup and diffbackup
                Dim lastbackuptime As String = node.InnerText

                Dim BackupTime_Node As XmlNode = config_xml.CreateNode("element", "LastFullBackupTime", "")
                BackupTime_Node.InnerText = lastbackuptime
                Dim oRoot As XmlElement = config_xml.DocumentElement()
                oRoot.AppendChild(BackupTime_Node)
                ' The new node is appended before the old one is removed, so its value is copied
                ' first.
                oRoot.RemoveChild(node)

                BackupTime_Node = config_xml.CreateNode("element", "LastDiffBackupTime", "")
                oRoot.AppendChild(BackupTime_Node)
            End If

            Dim FristRun_Node As XmlNode = config_xml.CreateNode("element", "New", "")
            FristRun_Node.InnerText = "True"
            config_xml.DocumentElement.AppendChild(FristRun_Node)
            isDirty = True
            SaveADBXML()

        Catch ex As Exception
            ErrorLogger("UpdateConfigFile", ex.Message, "ADB.log")
        End Try
    End Sub


    ''' <summary>
    ''' Maps 1 to True and 0 to False; for any other text the empty-string return cannot convert to
    ''' Boolean, the Catch logs that and the function returns False.
    ''' </summary>
    Public Function updateBoolean(ByVal val As String) As Boolean
        Try
            Select Case val
                Case "1"
                    Return "True"
                Case "0"
                    Return "False"
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            ErrorLogger("updateBoolean", ex.Message, "ADB.log")
        End Try
    End Function

    ''' <summary>
    ''' Disposing the tray icon removes it from the notification area at once.
    ''' </summary>
    Private Sub FrmMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            TrayIcon.Dispose()
        Catch ex As Exception
            ErrorLogger("FrmMain_FormClosing", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the tray menu: Show opens FrmMenus, and both the separator entry and Exit call
    ''' ExitHandler; a plain click on the icon also opens FrmMenus.
    ''' </summary>
    Public Sub LoadMenus()
        Try

            Dim trayMenu As ContextMenu
            trayMenu = New ContextMenu
            trayMenu.MenuItems.Add("Show", AddressOf ShowMenus)
            trayMenu.MenuItems.Add("-", AddressOf ExitHandler)
            trayMenu.MenuItems.Add("Exit", AddressOf ExitHandler)
            TrayIcon.ContextMenu = trayMenu
            'tray icon event handlers
            AddHandler TrayIcon.Click, AddressOf ShowMenus
            'shows the tray icon
            TrayIcon.Visible = True

        Catch ex As Exception
            ErrorLogger("LoadMenus", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' The command line is expected as exe path, mode, product code. Only START enforces a single
    ''' instance by process name, so an IMMEDIATE run can overlap a running copy.
    ''' </summary>
    Public Sub CheckForExistingInstance()
        'If Running mode is MANUALLY run
        'Then only one instance of exe is ALLOWED
        Try

            Dim strCmdLine() As String
            strCmdLine = Environment.GetCommandLineArgs()
            If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
                If Trim(strCmdLine(1)).ToUpper = "START" Then
                    'app already running
                    End
                End If
            End If
            ' Anything other than exactly two user arguments ends the process.
            If strCmdLine.Length <> 3 Then
                End
            End If
            If Trim(strCmdLine(1)).ToUpper <> "IMMEDIATE" And Trim(strCmdLine(1)).ToUpper <> "START" Then
                End
            End If

            Mode = Trim(strCmdLine(1)).ToUpper
            Str_productName = Trim(strCmdLine(2))
        Catch ex As Exception
            ErrorLogger("CheckForExistingInstance", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Full backups clear old sets with DelBackup per location. Differential backups, inside the
    ''' current full-backup set, move every diff folder but the newest into a sibling Archives
    ''' folder, oldest first by creation time, then delete the oldest archived folders until
    ''' MaxDiffBackup + 1 remain. The secondary location gets the same treatment when enabled and
    ''' set.
    ''' </summary>
    Public Sub DeleteOldBackups()
        Try
            If BackupType = "Full Backup" Then
                DelBackup(FB_Pri_Loc)
                If Sec_Bak_Enabled Then DelBackup(FB_Sec_Loc)
            ElseIf BackupType = "Diff Backup" Then
                If DiffBackupEnabled Then
                    Dim DiffBackupLoc As String = ""
                    ' Drops the last path segment: D:\ADB\Monday\Backup Set\Diff
                    ' Backup\Diff_10_15_AM\ ends in a backslash, so it is trimmed and cut at the
                    ' last backslash, leaving D:\ADB\Monday\Backup Set\Diff Backup.
                    If CurrentPrimaryPath.Substring(CurrentPrimaryPath.Length - 1, 1) <> "\" Then
                        DiffBackupLoc = CurrentPrimaryPath.Substring(0, CurrentPrimaryPath.LastIndexOf("\"))
                    Else
                        DiffBackupLoc = CurrentPrimaryPath.Substring(0, CurrentPrimaryPath.Length - 1)
                        DiffBackupLoc = DiffBackupLoc.Substring(0, DiffBackupLoc.LastIndexOf("\"))
                    End If
                    Dim DBLocDirInfo As New DirectoryInfo(DiffBackupLoc)
                    ' Removing 11 characters drops Diff Backup (11 characters) and gives the set
                    ' folder, so the example becomes D:\ADB\Monday\Backup Set\Archives.
                    Dim ArchiveDirPath As String = DiffBackupLoc.Substring(0, DiffBackupLoc.Length - 11) & "Archives"
                    If Not Directory.Exists(ArchiveDirPath) Then FileIO.FileSystem.CreateDirectory(ArchiveDirPath)
                    Dim ArchiveDirInfo As New DirectoryInfo(ArchiveDirPath)
                    Dim OldFolderPath As New ArrayList()
                    Dim OldFolderDt As New ArrayList()
                    Dim OldFoldersList As New System.Collections.Hashtable()
                    Dim idx As Integer = 0
                    Dim CounterList As Integer = DBLocDirInfo.GetDirectories().Count
                    ' Runs while more than one diff folder remains: with 3 folders the two oldest
                    ' are moved and the one just written stays.
                    Do While CounterList - 1 > 0
                        OldFoldersList.Clear()
                        OldFolderDt.Clear()
                        OldFolderPath.Clear()
                        For idx = 0 To (CounterList - 1)
                            OldFolderPath.Add(Nothing)
                            OldFolderDt.Add(Nothing)
                        Next
                        idx = 0
                        Dim DirInfo As DirectoryInfo
                        For Each DirInfo In DBLocDirInfo.GetDirectories()
                            OldFolderPath.Item(idx) = DirInfo.FullName.ToString()
                            OldFolderDt.Item(idx) = DirInfo.CreationTime
                            ' Keys are creation times; two folders with the same creation time
                            ' make Add throw, which ends the method through its outer Catch.
                            OldFoldersList.Add(OldFolderDt.Item(idx), OldFolderPath.Item(idx))
                            idx += 1
                        Next
                        ' Sorting puts the oldest time at index 0, and the hashtable maps it back
                        ' to the folder path.
                        OldFolderDt.Sort()

                        Dim ArchiveFolderPath As String = ArchiveDirPath & "\" & OldFoldersList.Item(OldFolderDt.Item(0)).ToString.Substring(OldFoldersList.Item(OldFolderDt.Item(0)).ToString.LastIndexOf("\") + 1)

                        FileIO.FileSystem.MoveDirectory(OldFoldersList.Item(OldFolderDt.Item(0)), ArchiveFolderPath)
                        CounterList -= 1
                    Loop
                    CounterList = ArchiveDirInfo.GetDirectories().Count
                    ' Deletes while count - 1 > MaxDiffBackup: with MaxDiffBackup 3 and 6 archived
                    ' folders the two oldest go and 4 remain.
                    Do While CounterList - 1 > MaxDiffBackup
                        OldFoldersList.Clear()
                        OldFolderDt.Clear()
                        OldFolderPath.Clear()
                        For idx = 0 To (CounterList - 1)
                            OldFolderPath.Add(Nothing)
                            OldFolderDt.Add(Nothing)
                        Next
                        idx = 0
                        Dim DirInfo As DirectoryInfo
                        For Each DirInfo In ArchiveDirInfo.GetDirectories
                            OldFolderPath.Item(idx) = DirInfo.FullName.ToString()
                            OldFolderDt.Item(idx) = DirInfo.CreationTime
                            OldFoldersList.Add(OldFolderDt.Item(idx), OldFolderPath.Item(idx))
                            idx += 1
                        Next
                        OldFolderDt.Sort()
                        FileIO.FileSystem.DeleteDirectory(OldFoldersList.Item(OldFolderDt.Item(0)), FileIO.DeleteDirectoryOption.DeleteAllContents)
                        CounterList -= 1
                    Loop
                End If
                ' Same move-and-trim steps for the secondary copy, based on CurrentSecondaryPath.
                If DBSecBackupEnabled And Trim(CurrentSecondaryPath) <> "" Then
                    Dim DiffBackupLoc As String = ""
                    If CurrentSecondaryPath.Substring(CurrentSecondaryPath.Length - 1, 1) <> "\" Then
                        DiffBackupLoc = CurrentSecondaryPath.Substring(0, CurrentSecondaryPath.LastIndexOf("\"))
                    Else
                        DiffBackupLoc = CurrentSecondaryPath.Substring(0, CurrentSecondaryPath.Length - 1)
                        DiffBackupLoc = DiffBackupLoc.Substring(0, DiffBackupLoc.LastIndexOf("\"))
                    End If
                    Dim DBLocDirInfo As New DirectoryInfo(DiffBackupLoc)
                    Dim ArchiveDirPath As String = DiffBackupLoc.Substring(0, DiffBackupLoc.Length - 11) & "Archives"
                    If Not Directory.Exists(ArchiveDirPath) Then FileIO.FileSystem.CreateDirectory(ArchiveDirPath)
                    Dim ArchiveDirInfo As New DirectoryInfo(ArchiveDirPath)
                    Dim OldFolderPath As New ArrayList()
                    Dim OldFolderDt As New ArrayList()
                    Dim OldFoldersList As New System.Collections.Hashtable()
                    Dim idx As Integer = 0
                    Dim CounterList As Integer = DBLocDirInfo.GetDirectories().Count
                    Do While CounterList - 1 > 0
                        OldFoldersList.Clear()
                        OldFolderDt.Clear()
                        OldFolderPath.Clear()
                        For idx = 0 To (CounterList - 1)
                            OldFolderPath.Add(Nothing)
                            OldFolderDt.Add(Nothing)
                        Next
                        idx = 0
                        Dim DirInfo As DirectoryInfo
                        For Each DirInfo In DBLocDirInfo.GetDirectories()
                            OldFolderPath.Item(idx) = DirInfo.FullName.ToString()
                            OldFolderDt.Item(idx) = DirInfo.CreationTime
                            OldFoldersList.Add(OldFolderDt.Item(idx), OldFolderPath.Item(idx))
                            idx += 1
                        Next
                        OldFolderDt.Sort()

                        Dim ArchiveFolderPath As String = ArchiveDirPath & "\" & OldFoldersList.Item(OldFolderDt.Item(0)).ToString.Substring(OldFoldersList.Item(OldFolderDt.Item(0)).ToString.LastIndexOf("\") + 1)

                        FileIO.FileSystem.MoveDirectory(OldFoldersList.Item(OldFolderDt.Item(0)), ArchiveFolderPath)
                        CounterList -= 1
                    Loop
                    CounterList = ArchiveDirInfo.GetDirectories().Count
                    Do While CounterList - 1 > MaxDiffBackup
                        OldFoldersList.Clear()
                        OldFolderDt.Clear()
                        OldFolderPath.Clear()
                        For idx = 0 To (CounterList - 1)
                            OldFolderPath.Add(Nothing)
                            OldFolderDt.Add(Nothing)
                        Next
                        idx = 0
                        Dim DirInfo As DirectoryInfo
                        For Each DirInfo In ArchiveDirInfo.GetDirectories
                            OldFolderPath.Item(idx) = DirInfo.FullName.ToString()
                            OldFolderDt.Item(idx) = DirInfo.CreationTime
                            OldFoldersList.Add(OldFolderDt.Item(idx), OldFolderPath.Item(idx))
                            idx += 1
                        Next
                        OldFolderDt.Sort()
                        FileIO.FileSystem.DeleteDirectory(OldFoldersList.Item(OldFolderDt.Item(0)), FileIO.DeleteDirectoryOption.DeleteAllContents)
                        CounterList -= 1
                    Loop
                End If

            End If
        Catch ex As Exception
            ErrorLogger("DeleteOldBackups", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Checks names and paths before a backup. Missing values are reported but do not stop the
    ''' caller; a primary path that cannot be created opens the scheduling dialog, and a secondary
    ''' path that cannot be created turns secondary backup off. A zero ForEveryNMins falls back to
    ''' 15.
    ''' </summary>
    Public Sub ValidateConfig()
        Try
            If Trim(DBList) = "" Then
                CautionLogger("Database name not specified", "Please add database names in " & objAP.pAPP_CompanyName & " database backup configuration")
                ShowError("Please add database names in " & objAP.pAPP_CompanyName & " database backup configuration", 0, " Database name not specified", True)
            End If
            If Trim(FB_Pri_Loc) = "" Then
                CautionLogger("Primary path validation", "Please specify path in Scheduling screen and try again")
                ShowError("Please specify path in Scheduling screen and try again", 0, "Path not mentioned", True)
            End If
            If Sec_Bak_Enabled And Trim(FB_Sec_Loc) = "" Then
                CautionLogger("Secondary path validation", "Please specify path in Scheduling screen and try again")
                ShowError("Please specify path in Scheduling screen and try again", 0, "Path not mentioned", True)
            End If

            If Not FileIO.FileSystem.DirectoryExists(FB_Pri_Loc) Then
                Try
                    FileIO.FileSystem.CreateDirectory(FB_Pri_Loc)
                    CautionLogger("Primary path not found", "Created the directory")
                Catch ex As Exception
                    ShowError(ex.Message, 0, "Error while creating the directory" & _
                    vbNewLine & "The primary backup path does not exists :" & vbNewLine & FB_Pri_Loc, False)
                    Dim frmSchedule As New frmFullScheduling(True)
                    frmSchedule.ShowDialog()
                End Try
            End If
            If Sec_Bak_Enabled And Not FileIO.FileSystem.DirectoryExists(FB_Sec_Loc) Then
                Try
                    FileIO.FileSystem.CreateDirectory(FB_Sec_Loc)
                Catch ex As Exception
                    CautionLogger("The secondary backup path does not exists", "Error occured while creating the folowing directory: " & vbNewLine & FB_Sec_Loc & vbNewLine & "Err Msg:" & ex.Message)
                    ShowError(ex.Message, 0, "Error while creating the directory" & _
                    vbNewLine & "The secondary backup path does not exists :" & vbNewLine & FB_Sec_Loc, False)
                    Sec_Bak_Enabled = False
                    Dim frmSchedule As New frmFullScheduling(True)
                    frmSchedule.ShowDialog()
                End Try
            End If
            If ForEveryNMins = 0 Then
                ForEveryNMins = 15
            End If
        Catch ex As Exception
            ErrorLogger("ValidateConfig", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Arms the backup timers. With scheduled full backups it decides from the backup log whether a
    ''' slot is due now and sets RaiseFBon to the next one; otherwise a daily full backup is taken
    ''' if none exists for today. It then sets the next database check and the next differential
    ''' time. IsReset is for rescheduling: timers stop first and, if nothing started, a full backup
    ''' is forced at the end.
    ''' </summary>
    Public Sub SetConfigAndTimers(Optional ByVal IsReset As Boolean = False)

        Try
            frmFullScheduling.Cursor = Cursors.WaitCursor
            Application.DoEvents()
            Dim isFullBackup As Boolean
            'Avoids repetition of full backup when taking diff backup from the menu
            If IsReset Then
                TmrFB.Stop()
                TmrDB.Stop()
                TmrDBCheck.Stop()
                isFullBackup = False
            End If

            ' Repeats until CheckSpaceAvailable returns an empty message, reopening the scheduling
            ' dialog after each warning so another path can be chosen.
            Do While True 'Loop till we have enough space

                ValidateConfig()
                Dim msg As String = CheckSpaceAvailable(FB_Pri_Loc)
                If msg = "" Then Exit Do
                MsgBox("There is no enough space avaialble to take database backup" & vbNewLine & msg)
                Dim frmSchedule As New frmFullScheduling(True)
                frmSchedule.ShowDialog()
            Loop
            Me.Cursor = Cursors.Default
            Try
                If FullBackupEnabled Then
                    ' Example with 08:00 AM and 08:00 PM: at 10 AM only slot 1 has passed, so it
                    ' runs if the log has no full backup today and RaiseFBon becomes 8 PM today;
                    ' at 9 PM both have passed, slot 2 is checked and RaiseFBon becomes 8 AM
                    ' tomorrow; before 8 AM nothing runs and RaiseFBon stays 8 AM today.
                    If FB_S1Enabled And FB_S2Enabled Then
                        ' The joined date-and-time string is converted to a Date implicitly, both
                        ' here and in the comparisons with Now.
                        RaiseFBon = Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)
                        If (Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)) <= Now Then
                            If (Now.ToString(dateformat) & FB_Sch2.ToString(timeformat)) <= Now Then ' current schedule entry for GONE-1942
                                If Not CheckLogEntry(Now, "TYPE", "Full Backup", "2") Then
                                    CurrentSchedule = "2" 'for GONE-1942
                                    isFullBackup = True
                                    FullBackupScheduled(Now.ToString("hh:mm:ss tt")) ' for GONE-1942
                                    ' Taking backups based on respective schedule
                                End If
                                RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)).AddDays(1)
                            Else
                                If Not CheckLogEntry(Now, "TYPE", "Full Backup", "") Then
                                    CurrentSchedule = "1"
                                    isFullBackup = True
                                    FullBackupScheduled(Now.ToString("hh:mm:ss tt")) 'for GONE-1942
                                End If
                                ' setting next timer triggering FB based on FB_Sch1 and FB_Sch2
                                RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch2.ToString(timeformat))
                            End If
                        End If
                    ElseIf FB_S1Enabled Then
                        ' Single schedule: a passed slot runs if the log has no full backup today
                        ' and RaiseFBon moves to the same time tomorrow; otherwise RaiseFBon is
                        ' the slot later today.
                        If Date.Compare(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat), Now) <= 0 Then
                            If Not CheckLogEntry(Now, "TYPE", "Full Backup", "") Then
                                CurrentSchedule = "1"
                                isFullBackup = True
                                FullBackupScheduled(Now.ToString("hh:mm:ss tt")) 'for GONE-1942
                            End If
                            ' setting next timer triggering FB based on FB_Sch1
                            RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)).AddDays(1)
                        Else
                            RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat))
                        End If
                    ElseIf FB_S2Enabled Then
                        If FB_Sch2 <= Now.ToString("hh:mm:ss tt") Then
                            If Not CheckLogEntry(Now, "TYPE", "Full Backup", "") Then
                                CurrentSchedule = "2"
                                isFullBackup = True
                                FullBackupScheduled(Now.ToString("hh:mm:ss tt")) 'for GONE-1942
                            End If
                            RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch2.ToString(timeformat)).AddDays(1)
                        Else
                            RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch2.ToString(timeformat))
                        End If
                    End If
                    ' TmrFB then compares RaiseFBon with Now every FBDelay ms.
                    TmrFB.Interval = FBDelay
                    TmrFB.Start()
                Else
                    'If the app being upgraded then First Full Backup must execute (GONE-6245)

                    If Not IsReset Then

                        ' Without scheduled full backups, a full backup runs at start when the
                        ' last one was on an earlier day or CheckLastFullBackup fails; afterwards
                        ' TmrFB checks every 60000 ms, one minute.
                        If DateDiff(DateInterval.Day, LastFbTakenOn.Date, Now.Date) > 0 Or Not CheckLastFullBackup() Then
                            FullBackupScheduled(Now.ToString(timeformat))
                            isFullBackup = True

                            LastFbTakenOn = Now
                        End If
                    End If

                    TmrFB.Interval = 60000
                    TmrFB.Start()

                End If
                'set next time to check the database; scheduled full backups set their own slot above
                If Not FullBackupEnabled Then
                    ' Without schedules RaiseFBon only gives the time of day after which
                    ' TmrFB_Tick may take the daily backup: the second slot today, or the first
                    ' slot tomorrow once the second has passed.
                    If Date.Compare(Now.ToString(dateformat) & FB_Sch2.ToString(timeformat), Now) < 0 Then
                        RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)).AddDays(1)
                    Else
                        RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch2.ToString(timeformat))
                    End If
                End If
                ' With CheckDatabaseInterval 4 the next check is due in four hours and is picked
                ' up by the 30-minute TmrDBCheck.
                RaiseDBCheckOn = Now.AddHours(CheckDatabaseInterval)
                TmrDBCheck.Start()
            Catch ex As Exception
                ErrorLogger("SetConfigAndTimers", ex.Message, "ADB.log")
            End Try
            ' The first differential backup falls ForEveryNMins after arming; TmrDB polls every
            ' DBDelay ms.
            If DiffBackupEnabled Then
                TmrDB.Interval = DBDelay
                RaiseDBon = Now.AddMinutes(ForEveryNMins)
                TmrDB.Start()
            End If
            ' A reschedule that started no full backup above forces one, named by the current
            ' time.
            If IsReset And Not isFullBackup Then
                FullBackupScheduled(Now.ToString("hh_mm_tt"))
            End If
        Catch ex As Exception
            ErrorLogger("SetConfigAndTimers", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Gate for every backup start. It refuses with an alert while a backup runs, and refuses when
    ''' the connection check fails; otherwise it sets the progress interval, disables the schedule
    ''' controls and writes the begin banner. An exception leaves the function's default, False.
    ''' </summary>
    Public Function CanInitiateBackup() As Boolean
        Try
            Dim res As Boolean = True
            If Not IsBackupInProgress Then
                ValidateConfig()
                If CheckConnection() = False Then
                    If errorInfo <> "" Then
                        ErrorLogger("CanInitiateBackup", errorInfo, "ADB.log")
                        ShowError("", 0, errorInfo, False)
                        Return (False)
                    End If
                    ErrorLogger("CanInitiateBackup", "Connection to server failed", "ADB.log")
                    ShowError("", 0, "Connection to server failed", False)
                    Return (False)
                End If


                ' The flag is set only after the config and connection checks pass, so every
                ' refusal above leaves it unchanged. FinalizeBackup, ErrorNotifier and TmrErr_Tick
                ' are what clear it.
                IsBackupInProgress = True


                ' A negative stored duration is used as its positive value.
                If LastFullBackupTime < 0 Then LastFullBackupTime = Math.Abs(Val(LastFullBackupTime))
                ' Interval = expected minutes × 600 ms, a hundredth of the expected time, so
                ' TmrProgress_Tick adds 1 percent per tick; a 5-minute estimate gives 3000 ms
                ' ticks.
                If BackupType = "Full Backup" Then
                    TmrProgress.Interval = Val(LastFullBackupTime) * (60 * 10)
                Else
                    TmrProgress.Interval = Val(LastDiffBackupTime) * (60 * 10)
                End If
                SetControlsInSchedule(False, "Backup")

                Application.DoEvents()
                ' Reset per run so StatusUpdate can collect file names and run its final steps
                ' once.
                IsAllThreadFinished = False
                LastBackupFiles = ""
                BeginTime = Now
                WriteLog(StrDup(80, "=") & vbNewLine & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: " & BackupType & " - begin " & vbNewLine & StrDup(80, "-"), True, "ADB.log")
                Return (True)
            Else
                ShowAlert("Access denied! backup is in progres..", "Database Backup", True, False)
                Return (False)
            End If
        Catch ex As Exception
            ErrorLogger("CanInitiateBackup", ex.Message, "ADB.log")
        End Try

    End Function

    ''' <summary>
    ''' Closes a run opened by CanInitiateBackup: logs the duration, schedules the next differential
    ''' backup ForEveryNMins from now, does full-backup bookkeeping, closes the run's alert and
    ''' clears IsBackupInProgress. Does nothing when no backup is in progress.
    ''' </summary>
    Public Sub FinalizeBackup()

        Try


            If IsBackupInProgress Then
                Dim tsTime As TimeSpan
                ' Both ends are times of day parsed onto today's date, so the result is a clock
                ' difference: 10:00:05 to 10:02:20 gives 2:15 Minutes, and under a minute only
                ' seconds are shown.
                tsTime = EndTime.Subtract(CDate(BeginTime.ToString("hh:mm:ss tt")))
                Dim s As String
                If tsTime.Minutes > 0 Then
                    s = tsTime.Minutes & ":" & tsTime.Seconds & " Minutes"
                Else
                    s = tsTime.Seconds & " Secs"
                End If

                WriteLog(StrDup(80, "-") & vbNewLine & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Completed  Execution took :" & s & vbNewLine & StrDup(80, "="), True, "ADB.log")

                ' Counting from completion overrides the time TmrDB_Tick set, so the next interval
                ' starts after this backup ends.
                RaiseDBon = Now.AddMinutes(ForEveryNMins)
                If BackupType = "Full Backup" Then
                    AddToStartUp()
                    StoreLastRestoreHistoryID()
                    If Alerter.IsOpen("Full Backup") Then Alerter.Close("Full Backup")

                Else
                    If Alerter.IsOpen("Differential Backup") Then Alerter.Close("Differential Backup")

                End If


                IsBackupInProgress = False

                SetControlsInSchedule(True, "Backup")
                TmrProgress.Stop()


            End If
        Catch ex As Exception
            ErrorLogger("FinalizeBackup", ex.Message, "ADB.log")
        End Try

    End Sub

    ''' <summary>
    ''' Failure handler for backup runs. While TmrErr is running further calls return at once.
    ''' Unless dontDisableTimers is set, the full and differential timers stop and TmrErr retries in
    ''' one minute; the in-progress flag is cleared and the error shown.
    ''' </summary>
    Public Sub ErrorNotifier(ByVal msg As String, _
        ByVal Exception As String, _
        ByVal ErrNo As Integer, _
        ByVal dontDisableTimers As Boolean _
        )
        Try
            If TmrErr.Enabled Then
                'Stops the loop generated by erroneous error handling
                Exit Sub
            End If

            ErrorLogger("Thread Execution failed", msg & vbNewLine & "Exception Details:" & vbNewLine & Exception & vbNewLine & "Error No:" & ErrNo, "ADB.log")
            If Not dontDisableTimers Then
                TmrErr.Interval = 60000
                TmrErr.Start()
                TmrFB.Enabled = False
                TmrDB.Enabled = False
            End If

            IsBackupInProgress = False


            SetControlsInSchedule(True, "Backup")

            Dim strSourcePath As String
            strSourcePath = Directory.GetParent(FB_Pri_Loc).FullName
            Dim diSource As New DirectoryInfo(strSourcePath)

            ShowError(Exception, ErrNo, msg, False)

        Catch ex As Exception
            ErrorLogger("ErrorNotifier", ex.Message & vbCrLf & "Actual error message : " & msg, "ADB.log")
            ShowError(ex.Message, 0, msg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Receives a result for the thread at ThreadIndex in ObjClsList. Status 1 adds that thread's
    ''' file to LastBackupFiles; any other value does nothing. The final steps run only when every
    ''' thread object reports status True, the file count equals the database count, and they have
    ''' not yet run for this backup.
    ''' </summary>
    Public Sub StatusUpdate(ByVal ThreadIndex As Integer, ByVal Status As Integer)
        Try
            If TmrErr.Enabled Then
                'Stops the loop generated by erroneous error handling
                Exit Sub
            End If
            Dim i As Integer

            If Status = 1 Then
                If ObjClsList.Item(ThreadIndex) IsNot Nothing Then
                    If LastBackupFiles <> "" Then LastBackupFiles &= ","
                    LastBackupFiles &= CType(ObjClsList.Item(ThreadIndex), ClsBackupThread).DBFileName
                    WriteLog("Backup DB : <" & CType(ObjClsList.Item(ThreadIndex), ClsBackupThread).DbName & ">", False, "ADB.log")
                End If

                ' Keeps the final steps to one run when several threads report after completion.
                If IsAllThreadFinished Then
                    Exit Sub
                End If

                For i = 0 To ObjClsList.Count - 1
                    If ObjClsList.Item(i) IsNot Nothing Then
                        If Not CType(ObjClsList.Item(i), ClsBackupThread).status Then Exit Sub
                    End If
                Next

                ' checks whether all backup files are created (GHRPT2-7298)
                If Not DBList.Split(",").Length = LastBackupFiles.Split(",").Length Then
                    ' Example: with DBList A,B,C and two files recorded, 2 is not 3, so the method
                    ' waits for the third report.
                    Exit Sub
                End If

                ' From here order matters: other backups and compression run before the paths are
                ' recorded, the secondary copy takes the final files, EndTime is set before AddLog
                ' and FinalizeBackup, and FinalizeBackup clears the flag before the optional
                ' Google Drive upload.
                IsAllThreadFinished = True
                If BackupType = "Full Backup" Then
                    TakeOtherBackups(CurrentPrimaryPath)
                End If

                'zipping after all threads completion

                If BackupType = "Full Backup" And CompressEnabled Then
                    WriteLog("Compressing files : ", False, "ADB.log")
                    zip(CurrentPrimaryPath)
                    ' After zipping, LastBackupFiles names the .zip files instead of the .BAK
                    ' files.
                    LastBackupFiles = LastBackupFiles.Replace(".BAK", ".zip")
                End If

                'copy to monthend
                If BackupType = "Full Backup" And IsLastDayOfTheMonth() And MonthEndBackupLocation <> "" Then
                    CopyMonthEndBackup()
                End If

                If BackupType = "Full Backup" Then SetLastFullBackupPath(CurrentPrimaryPath, CurrentSecondaryPath)
                If BackupType = "Diff Backup" Then
                    SetLastDiffBackupPath(CurrentPrimaryPath, CurrentSecondaryPath)
                End If
                ' The secondary copy needs enough space; otherwise an error is shown and the
                ' backup still completes.
                If CurrentSecondaryPath <> "" Then

                    Dim msg As String = CheckSpaceAvailable(CurrentSecondaryPath)

                    If Trim(msg) <> "" Then
                        ShowError(msg, 0, "There is no enough sapce on the specified secondary location ", True)
                    Else
                        WriteLog("Copying files to path : " & CurrentSecondaryPath, False, "ADB.log")
                        CopyToSecondaryDisk(CurrentPrimaryPath, CurrentSecondaryPath)
                    End If
                End If
                ' EndTime holds only a time of day, which FinalizeBackup expects.
                EndTime = Now.ToString("hh:mm:ss tt")
                AddLog(Now, BackupType, BeginTime.ToString("hh:mm:ss tt"), EndTime.ToString("hh:mm:ss tt"), CurrentPrimaryPath, CurrentSecondaryPath, True, IIf(CurrentSecondaryPath <> "", 1, 0), CurrentSchedule)
                DeleteOldBackups()

                DeleteLog(3)
                WriteRestoreInfo()

                UpdateLastBackupTakenTime()

                FinalizeBackup()

                ' Runs after the flag is cleared, so the upload does not hold off new backups. A
                ' missing token file clears the stored Drive credentials, and no credentials means
                ' a not-signed-in alert instead of an upload.
                If (BackupType = "Full Backup" Or BackupType = "Diff Backup") And GdriveuloadEnabled = True Then
                    WriteLog("Google Drive Backup is enabled", False, "ADB.log")
                    Dim dt_delgdrivedtl As DataTable
                    If Not File.Exists(AppDomain.CurrentDomain.BaseDirectory & "Gdrive\\Credential\Google.Apis.Auth.OAuth2.Responses.TokenResponse-user") Then
                        delgdrivedtl()
                    End If
                    dt_delgdrivedtl = getgdrivecred()

                    If dt_delgdrivedtl.Rows.Count <> 0 Then
                        Dim path As String = zip_Gdrive(CurrentPrimaryPath)
                        zip_Gdrive_uload(path)
                    Else
                        WriteLog("Google Drive not signed in", False, "ADB.log")
                        ShowAlert("Google Drive not signed in", (objAP.pAPP_CompanyName & " Database Backup"), True, False)
                    End If
                    dt_delgdrivedtl = Nothing
                End If

                ' Shows pending error text if the menu window is open, then closes every alert.
                If FrmMenus.Visible Then displayErrorMsg()
                Alerter.CloseAll()
            End If
        Catch ex As Exception
            ErrorLogger("Status Update", ex.Message, "ADB.log")
            ShowError(ex.Message, 0, "Error occured while processing backup request", True)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses and creates the output folders for the next backup, stored in CurrentPrimaryPath and
    ''' CurrentSecondaryPath. Full backups go under a weekday folder, so the same weekday a week
    ''' later replaces the old set; differential backups go beside the last full backup. Locations
    ''' must end with a backslash because names are appended directly.
    ''' </summary>
    Public Sub SetPathName(Optional ByVal schedule As String = "")
        Try
            If BackupType = "Full Backup" Then
                If FullBackupEnabled Then

                    ' Example: FB_Pri_Loc D:\ADB\ on Monday with schedule 08_00_AM gives
                    ' D:\ADB\Monday\Backup Set 08_00_AM\Full Backup\, deleted with its contents if
                    ' present and then recreated.
                    If FileIO.FileSystem.DirectoryExists(FB_Pri_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\") Then
                        Dim FolderPermission As FileIOPermission = New FileIOPermission(FileIOPermissionAccess.AllAccess, FB_Pri_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\")
                        FileIO.FileSystem.DeleteDirectory(FB_Pri_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\", FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                    If Sec_Bak_Enabled Then
                        If FileIO.FileSystem.DirectoryExists(FB_Sec_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\") Then
                            Dim FolderPermission As FileIOPermission = New FileIOPermission(FileIOPermissionAccess.AllAccess, FB_Sec_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\")
                            FileIO.FileSystem.DeleteDirectory(FB_Sec_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\", FileIO.DeleteDirectoryOption.DeleteAllContents)
                        End If
                    End If
                    CurrentPrimaryPath = FB_Pri_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\"
                    If Not FileIO.FileSystem.DirectoryExists(CurrentPrimaryPath) Then
                        FileIO.FileSystem.CreateDirectory(CurrentPrimaryPath)
                    End If
                    If Sec_Bak_Enabled Then
                        CurrentSecondaryPath = FB_Sec_Loc & Now.DayOfWeek.ToString & "\" & "Backup Set " & schedule & "\" & "Full Backup" & "\"
                        If Not FileIO.FileSystem.DirectoryExists(CurrentSecondaryPath) Then
                            FileIO.FileSystem.CreateDirectory(CurrentSecondaryPath)
                        End If
                    Else
                        CurrentSecondaryPath = ""
                    End If
                    Exit Sub
                Else
                    ' Without schedules the whole weekday Backup Set folder, with its diff and
                    ' archive folders, is wiped and a fresh Full Backup folder made; a failure
                    ' deleting or creating the secondary folder only leaves CurrentSecondaryPath
                    ' empty.
                    If FileIO.FileSystem.DirectoryExists(FB_Pri_Loc & Now.DayOfWeek.ToString & "\Backup Set") Then
                        Dim FolderPermission As FileIOPermission = New FileIOPermission(FileIOPermissionAccess.AllAccess, FB_Pri_Loc & Now.DayOfWeek.ToString & "\Backup Set")
                        FileIO.FileSystem.DeleteDirectory(FB_Pri_Loc & Now.DayOfWeek.ToString & "\Backup Set", FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                    If Sec_Bak_Enabled Then
                        If FileIO.FileSystem.DirectoryExists(FB_Sec_Loc & Now.DayOfWeek.ToString & "\Backup Set") Then
                            Dim FolderPermission As FileIOPermission = New FileIOPermission(FileIOPermissionAccess.AllAccess, FB_Sec_Loc & Now.DayOfWeek.ToString & "\Backup Set")
                            Try
                                FileIO.FileSystem.DeleteDirectory(FB_Sec_Loc & Now.DayOfWeek.ToString & "\Backup Set", FileIO.DeleteDirectoryOption.DeleteAllContents)
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                    CurrentPrimaryPath = FB_Pri_Loc & Now.DayOfWeek.ToString & "\Backup Set\" & "Full Backup" & "\"

                    If Not FileIO.FileSystem.DirectoryExists(CurrentPrimaryPath) Then
                        Dim FolderPermission As FileIOPermission = New FileIOPermission(FileIOPermissionAccess.AllAccess, FB_Pri_Loc)
                        FileIO.FileSystem.CreateDirectory(CurrentPrimaryPath)
                    End If
                    If Sec_Bak_Enabled Then
                        CurrentSecondaryPath = FB_Sec_Loc & Now.DayOfWeek.ToString & "\Backup Set\" & "Full Backup" & "\"
                        If Not FileIO.FileSystem.DirectoryExists(CurrentSecondaryPath) Then

                            Try
                                FileIO.FileSystem.CreateDirectory(CurrentSecondaryPath)
                            Catch ex As Exception
                                CurrentSecondaryPath = ""
                            End Try

                        End If
                    Else
                        CurrentSecondaryPath = ""
                    End If

                    Exit Sub
                End If
            ElseIf BackupType = "Diff Backup" Then
                Dim DiffBackupLoc As String = ""
                Dim schshedueltime As String = Now.ToString("hh_mm_tt")

                ' Example: last full path D:\ADB\Monday\Backup Set\Full Backup\ is cut back to
                ' D:\ADB\Monday\Backup Set, giving D:\ADB\Monday\Backup Set\Diff
                ' Backup\Diff_10_15_AM\ for a run at 10:15 AM.
                If LastPrmFullBackupPath.Substring(LastPrmFullBackupPath.Length - 1, 1) <> "\" Then
                    DiffBackupLoc = LastPrmFullBackupPath.Substring(0, LastPrmFullBackupPath.LastIndexOf("\"))
                Else
                    DiffBackupLoc = LastPrmFullBackupPath.Substring(0, LastPrmFullBackupPath.Length - 1)
                    DiffBackupLoc = DiffBackupLoc.Substring(0, DiffBackupLoc.LastIndexOf("\"))
                End If

                If DiffBackupLoc.Substring(DiffBackupLoc.Length - 1, 1) <> "\" Then
                    CurrentPrimaryPath = DiffBackupLoc & "\Diff Backup\Diff_" & schshedueltime & "\"
                Else
                    CurrentPrimaryPath = DiffBackupLoc & "Diff Backup\Diff_" & schshedueltime & "\"
                End If

                If Not FileIO.FileSystem.DirectoryExists(CurrentPrimaryPath) Then
                    FileIO.FileSystem.CreateDirectory(CurrentPrimaryPath)
                End If
                ' The secondary diff folder is made only when secondary diff backup is on and the
                ' last secondary full-backup folder still exists; otherwise CurrentSecondaryPath
                ' is emptied and StatusUpdate skips the copy.
                If DBSecBackupEnabled And LastSecFullBackupPath <> "" Then


                    If FileIO.FileSystem.DirectoryExists(LastSecFullBackupPath) Then
                        If LastSecFullBackupPath.Substring(LastSecFullBackupPath.Length - 1, 1) <> "\" Then
                            DiffBackupLoc = LastSecFullBackupPath.Substring(0, LastSecFullBackupPath.LastIndexOf("\"))
                        Else
                            Dim temp As String = LastSecFullBackupPath.Substring(0, LastSecFullBackupPath.Length - 1)
                            If FileIO.FileSystem.DirectoryExists(temp) Then
                                DiffBackupLoc = temp.Substring(0, temp.LastIndexOf("\"))
                            Else
                                CurrentSecondaryPath = ""
                                Exit Sub
                            End If
                        End If

                        If DiffBackupLoc.Substring(DiffBackupLoc.Length - 1, 1) <> "\" Then
                            CurrentSecondaryPath = DiffBackupLoc & "\Diff Backup\Diff_" & schshedueltime & "\"
                        Else
                            CurrentSecondaryPath = DiffBackupLoc & "Diff Backup\Diff_" & schshedueltime & "\"
                        End If


                        If Not FileIO.FileSystem.DirectoryExists(CurrentSecondaryPath) Then
                            FileIO.FileSystem.CreateDirectory(CurrentSecondaryPath)
                        End If
                    Else
                        CurrentSecondaryPath = ""
                    End If
                Else
                    CurrentSecondaryPath = ""
                End If
            End If
        Catch ex As Exception
            ErrorLogger("SetPathName", "Error while creating the folder" & vbCrLf & "Err msg:" & ex.Message, "ADB.log")
            ShowError(ex.Message, 0, "Error while creating folder", True)
        End Try
    End Sub


    ''' <summary>
    ''' Starts a full backup of each database in DBList unless isGoSecureEnabled is nonzero. Low
    ''' space is reported but not blocking; CanInitiateBackup decides, SetPathName makes the
    ''' folders, and one background thread per database runs BACKUP DATABASE. The method returns
    ''' once the threads start; their objects stay in ObjClsList for StatusUpdate.
    ''' </summary>
    Public Sub FullBackupScheduled(ByVal schedule As String)

        If isGoSecureEnabled = 0 Then

            BackupType = "Full Backup"

            Dim Query As String
            Dim FbLocation As String

            Dim msg As String = CheckSpaceAvailable(FB_Pri_Loc)

            If Trim(msg) <> "" Then
                CautionLogger("No space available to take backup", "Delete unnecessary files")
                ShowError(msg, 0, "There is no enough space avaialble to take database backup", True)
            End If

            ' initializes backup if backup is not in progress or other necessary checks
            If Not CanInitiateBackup() Then Exit Sub

            ' The schedule text becomes part of a folder name: 08:00:00 AM turns into 08_00_00_AM.
            schedule = schedule.ToString.Replace(" ", "_")
            schedule = schedule.ToString.Replace(":", "_") ' for GONE-1994

            SetPathName(schedule)

            Try
                Dim DBNames As String = DBList
                ' Single quotes are stripped before splitting, so 'A','B' yields the names A and
                ' B.
                DBNames = DBNames.Replace("'", "")
                Dim DBArray() As String = DBNames.Split(",")
                Dim counter As Integer
                Dim oThreadLog As Thread
                Dim DBname As String
                Dim TotalTime As Double
                Dim msgCaption As String

                ObjClsList.Clear()
                TmrProgress.Start()
                For Each DBname In DBArray
                    ' File name pattern: database, SQL version, edition, product version,
                    ' Full_Backup, then dd_MMM_yyyy_hh_mm_tt and .BAK.
                    FbLocation = CurrentPrimaryPath & DBname & "_" & SqlVersion & "_" & SQLEdition & "_" & product_version & "_Full_Backup_" & Now.ToString("dd_MMM_yyyy") & "_" & Now.ToString("hh_mm") & "_" & Now.ToString("tt") & ".BAK"
                    ' A ] in the name is doubled for bracket quoting, so a]b is written as [a]]b].
                    Query = "Backup Database [" & Replace(DBname, "]", "]]") & "] TO DISK = '" & FbLocation & "'" & " with name= 'RAFB" & DBname & "'"
                    ' The counter equals the index this object gets from the Add below, which
                    ' StatusUpdate uses to find it.
                    counter = ObjClsList.Count

                    Dim ObjClsBackupThread As New ClsBackupThread(counter, Me)
                    ObjClsBackupThread.Query = Query
                    ObjClsBackupThread.command_timeout = 0
                    ObjClsBackupThread.DbName = DBname
                    ObjClsBackupThread.DBFileName = FbLocation

                    oThreadLog = New Thread(AddressOf ObjClsBackupThread.BackGroundWorker)
                    oThreadLog.IsBackground = True
                    oThreadLog.Start()
                    ObjClsList.Add(ObjClsBackupThread)
                Next

                ' The shown estimate: 0.5 minutes becomes 30 secs, 2.6 becomes 3 mins.
                TotalTime = Convert.ToDouble(LastFullBackupTime)

                If TotalTime < 1 Then
                    TotalTime = TotalTime * 60
                    msgCaption = TotalTime.ToString() & " secs"
                Else
                    TotalTime = Math.Round(TotalTime, 0)
                    msgCaption = TotalTime.ToString() & " mins"
                End If


                msgCaption = "Backing up your database..." & vbNewLine & "It will take " & msgCaption & " approx"

                ShowAlert(msgCaption, "Full Backup", False, False)
                ' Copies device configuration files into the new backup folder, and the secondary
                ' one when enabled.
                backup_device_config(CurrentPrimaryPath)
                If Sec_Bak_Enabled Then
                    backup_device_config(CurrentSecondaryPath)
                End If
            Catch ex As SqlClient.SqlException
                ErrorLogger("FullbackupScheduled ", ex.Message & vbCrLf & ex.StackTrace, "ADB.log")
                ShowError(ex.Message, 0, "Error occured while connecting to SQL SERVER. Check whether sql service is running or not", True)
            Catch ex As Exception
                ErrorLogger("FullbackupScheduled ", ex.Message, "ADB.log")
                ShowError(ex.Message, 0, "", True)
            End Try
        Else
            WriteLog("GoSecure enabled so Full backup is being skipped", True, "ADB.log")
        End If
    End Sub


    ''' <summary>
    ''' Starts a differential backup of each non-empty database in the configuration's databases
    ''' list, into the folder SetPathName derives from the last full backup; gating and threading
    ''' match FullBackupScheduled, with WITH DIFFERENTIAL added to the command.
    ''' </summary>
    Public Sub DiffrentialBackup()

        ' Called when the user has scheduled differential backup
        If isGoSecureEnabled = 0 Then

            Dim Query As String
            Dim DiffbkLocation As String

            Dim xpathBackupLocations As XmlNodeList
            Dim DBList As XmlNode


            TmrProgress.Start()
            BackupType = "Diff Backup"

            ' initializes backup if backup is not in progress or other necessary checks
            If Not CanInitiateBackup() Then Exit Sub


            SetPathName("")

            Try

                ObjClsList.Clear()

                Dim TotalTime As Double
                Dim msgCaption As String

                TotalTime = Convert.ToDouble(LastDiffBackupTime)

                If TotalTime < 1 Then
                    TotalTime = TotalTime * 60
                    msgCaption = TotalTime.ToString() & " secs"
                Else
                    TotalTime = Math.Round(TotalTime, 0)
                    msgCaption = TotalTime.ToString() & " mins"
                End If

                msgCaption = "Backing up your database..." & vbNewLine & "It will take " & msgCaption & " approx"

                ShowAlert(msgCaption, "Differential Backup", False, False)
                xpathBackupLocations = config_xml.SelectNodes("/dbbackup/databases")
                For Each DBList In xpathBackupLocations.Item(0).ChildNodes()

                    If DBList.InnerText <> "" Then
                        DiffbkLocation = CurrentPrimaryPath & DBList.InnerText & "_" & SqlVersion & "_" & SQLEdition & "_" & product_version & "_Diff_Backup_" & Now.ToString("dd_MMM_yyyy") & "_" & Now.ToString("hh_mm") & "_" & Now.ToString("tt") & ".BAK"
                        Query = "Backup Database [" & Replace(DBList.InnerText, "]", "]]") & "] TO DISK = '" & DiffbkLocation & "'" & _
                        " WITH DIFFERENTIAL"
                        Dim counter = ObjClsList.Count
                        Dim ObjDiffBackupThread As New ClsBackupThread(counter, Me)
                        ObjDiffBackupThread.Query = Query
                        ObjDiffBackupThread.command_timeout = 0
                        ObjDiffBackupThread.DbName = DBList.InnerText
                        ObjDiffBackupThread.DBFileName = DiffbkLocation
                        Dim DiffBackupThread As New Thread(AddressOf ObjDiffBackupThread.BackGroundWorker)
                        DiffBackupThread.IsBackground = True
                        DiffBackupThread.Start()
                        ObjClsList.Add(ObjDiffBackupThread)
                    End If
                Next

            Catch ex As SqlClient.SqlException
                ErrorLogger("DiffrentialBackup ", ex.Message & vbCrLf & ex.StackTrace, "ADB.log")
                ShowError(ex.Message, 0, "Error occured while connecting to SQL SERVER. Check whether sql service is running or not", True)
            Catch ex As Exception
                ErrorLogger("DiffrentialBackup", ex.Message, "ADB.log")
                ShowError(ex.Message, 0, "", True)
            End Try
        Else
            WriteLog("GoSecure enabled so Diff backup is being skipped", True, "ADB.log")
        End If
    End Sub

    ''' <summary>
    ''' Reuses the open window rather than showing a second one.
    ''' </summary>
    Public Sub ShowMenus()
        Try

            If FrmMenus.Visible Then
                FrmMenus.Activate()
                Exit Sub
            End If

            FrmMenus.Show()

        Catch ex As Exception
            ErrorLogger("ShowMenus", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Same reuse rule for the log window.
    ''' </summary>
    Public Sub BackupLog()
        Try
            If frmlog.Visible Then
                frmlog.Activate()
                Exit Sub
            End If

            frmlog.Show()
        Catch ex As Exception
            ErrorLogger("BackupLog", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Requires authorization, then starts a full backup named by the current time.
    ''' </summary>
    Public Sub Fullbackupmenu()
        Try
            If GetAuthorization() = False Then Exit Sub
            FullBackupScheduled(Now.ToString("hh_mm_tt"))
        Catch ex As Exception
            ErrorLogger("Fullbackupmenu", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' The scheduling window cannot open while a backup or restore runs.
    ''' </summary>
    Public Sub FullScheduling()
        Try
            If IsBackupInProgress Then Exit Sub
            If IsRestoreInProgress Then Exit Sub
            If frmFullScheduling.Visible Then
                frmFullScheduling.Activate()
                Exit Sub
            End If
            frmFullScheduling.Show()
        Catch ex As Exception
            ErrorLogger("FullScheduling", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Opens the scheduling window on its second tab, index 1.
    ''' </summary>
    Public Sub Cloudbkpupload()
        Try

            If frmFullScheduling.Visible Then
                frmFullScheduling.Activate()
            Else
                frmFullScheduling.Show()
            End If

            frmFullScheduling.UltraTabControl1.SelectedTab = frmFullScheduling.UltraTabControl1.Tabs.Item(1)
            frmFullScheduling.UltraTabControl1.Tabs.Item(1).Selected = True

        Catch ex As Exception
            ErrorLogger("FullScheduling", ex.Message, "ADB.log")
        End Try
    End Sub


    ''' <summary>
    ''' Exit is ignored while a backup or restore runs; after confirmation the termination banner is
    ''' logged and the form closes.
    ''' </summary>
    Public Sub ExitHandler()
        Try
            If IsBackupInProgress Then Exit Sub
            If IsRestoreInProgress Then Exit Sub
            If DialogResult.Yes = MessageBox.Show("Do you wish to exit? ", objAP.pAPP_CompanyName & " database backup", MessageBoxButtons.YesNo, MessageBoxIcon.Question) Then
                Dim str As String = StrDup(80, "+") & vbNewLine & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: " & objAP.pAPP_CompanyName & " database backup service terminated manually" & vbNewLine & StrDup(80, "+")
                WriteLog(str, True, "ADB.log")
                Close()
            End If
        Catch ex As Exception
            ErrorLogger("ExitHandler", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Maps RaiseFBon's hour, minute and AM/PM to schedule 1 or 2, or empty when it matches
    ''' neither; the value reaches AddLog through CurrentSchedule.
    ''' </summary>
    Public Sub SetCurrentSchedule()
        Try
            If RaiseFBon.ToString("hh:mm tt") = FB_Sch1.ToString("hh:mm tt") Then
                CurrentSchedule = "1"
            ElseIf RaiseFBon.ToString("hh:mm tt") = FB_Sch2.ToString("hh:mm tt") Then
                CurrentSchedule = "2"
            Else
                CurrentSchedule = ""
            End If
        Catch ex As Exception
            ErrorLogger("SetCurrentSchedule", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Runs every FBDelay ms, or every minute without scheduled full backups, and never while a
    ''' backup runs.
    ''' </summary>
    Private Sub TmrFB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrFB.Tick
        Try
            If IsBackupInProgress Then
                Exit Sub
            End If

            'getting back up type 
            If FullBackupEnabled Then

                ' After the due backup starts RaiseFBon moves on: with 08:00 AM and 08:00 PM, a
                ' tick at 8:00:30 PM finds both passed and sets 8 AM tomorrow, while one at
                ' 8:00:30 AM sets 8 PM today.
                If RaiseFBon <= Now Then

                    SetCurrentSchedule()

                    FullBackupScheduled(Now.ToString("hh_mm_tt"))
                    Checkdbsize()
                    If FB_S1Enabled And FB_S2Enabled Then
                        If Now.ToString(dateformat) & FB_Sch1.ToString(timeformat) < Now Then
                            If Now.ToString(dateformat) & FB_Sch2.ToString(timeformat) < Now Then
                                RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)).AddDays(1)
                            Else
                                RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch2.ToString(timeformat))
                            End If
                        Else
                            RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat))
                        End If
                    ElseIf FB_S1Enabled Then
                        If Now.ToString(dateformat) & FB_Sch1.ToString(timeformat) < Now Then
                            RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)).AddDays(1)
                        End If
                    ElseIf FB_S2Enabled Then
                        If Now.ToString(dateformat) & FB_Sch2.ToString(timeformat) < Now Then
                            RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch2.ToString(timeformat)).AddDays(1)
                        End If
                    End If

                End If

            Else

                ' perfoming daily full backup if it is not taken yet
                ' also handles the case where the user changes the system date
                If DateDiff(DateInterval.Day, LastFbTakenOn.Date, Now.Date) > 0 Then
                    'GONE-6245
                    If Now.TimeOfDay > RaiseFBon.TimeOfDay Then
                        ' Daily mode: once the day differs from LastFbTakenOn and the time of day
                        ' passes RaiseFBon's, LastFbTakenOn is updated first so later ticks today
                        ' skip, then the backup runs.
                        LastFbTakenOn = Now
                        FullBackupScheduled(Now.ToString("hh_mm_tt"))
                        Checkdbsize()
                    End If
                ElseIf DateDiff(DateInterval.Day, LastFbTakenOn.Date, Now.Date) < 0 Then

                    ' LastFbTakenOn later than today means the clock went back; under the same
                    ' time-of-day rule a caution is logged and a full backup taken.
                    If Now.TimeOfDay > RaiseFBon.TimeOfDay Then
                        CautionLogger("System found backward date change from " & LastFbTakenOn.ToString & " to " & Now.ToString, "Full backup will be taken.")
                        LastFbTakenOn = Now
                        FullBackupScheduled(Now.ToString("hh_mm_tt"))
                        Checkdbsize()
                    End If

                End If

            End If
        Catch ex As Exception

            ErrorLogger("TmrFB_Tick", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' At RaiseDBon takes a differential backup, or a full one first when CheckLastFullBackup
    ''' fails. RaiseDBon moves ForEveryNMins + 10 minutes ahead (15 gives 25), though FinalizeBackup
    ''' resets it to ForEveryNMins after completion.
    ''' </summary>
    Private Sub TmrDB_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrDB.Tick
        Try

            If IsBackupInProgress Then
                Exit Sub
            End If

            If RaiseDBon <= Now Then

                If Not CheckLastFullBackup() Then
                    FullBackupScheduled(Now.ToString("hh_mm_tt"))
                    'takes full backup before diff backup is triggered
                    System.Threading.Thread.Sleep(10000)

                    'leaves a gap between the sync thread and the diff backup thread
                    RaiseDBon = Now.AddMinutes(ForEveryNMins + 10)
                Else
                    DiffrentialBackup()
                    'leaves a gap between the sync thread and the diff backup thread
                    RaiseDBon = Now.AddMinutes(ForEveryNMins + 10)
                End If

            End If

        Catch ex As Exception
            ErrorLogger("TmrDB_Tick", ex.Message, "ADB.log")
        End Try

    End Sub
    ''' <summary>
    ''' Retries once a minute after ErrorNotifier. A failed check shows an alert and leaves TmrErr
    ''' running; a passing one still writes a begin banner and sets the flag, so the flag is cleared
    ''' here and the backup timers restart.
    ''' </summary>
    Private Sub TmrErr_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrErr.Tick
        Try
            If Not CanInitiateBackup() Then
                Alerter.CloseAll()
                ShowAlert("Attention!! Auto database backup failed.Please contact EvveVo 24x7 support immediately (or) refer log file " & AppPath & "\ADB.log", "Database Backup", True, True)
                Exit Sub
            End If
            ' The check above set the in-progress flag without starting a backup, so it is cleared
            ' for the timers' next backup.
            IsBackupInProgress = False
            SetControlsInSchedule(True, "Backup")
            TmrErr.Enabled = False
            TmrFB.Enabled = True
            TmrDB.Enabled = True
            TmrDB.Start()
            TmrFB.Start()
        Catch ex As Exception
            ErrorLogger("TmrErr_Tick", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Static Lastdone keeps its value between ticks and between backups. Each tick adds Interval ×
    ''' 100 / (minutes × 60000); with Interval set to minutes × 600 that is 1 percent per tick,
    ''' wrapping to 0 above 100.
    ''' </summary>
    Private Sub TmrProgress_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrProgress.Tick
        Try
            Static Lastdone As Double = 0
            If IsBackupInProgress Then
                If BackupType = "Full Backup" Then
                    Lastdone += (TmrProgress.Interval * 100) / (Convert.ToDouble(LastFullBackupTime) * 60 * 1000)
                Else
                    Lastdone += (TmrProgress.Interval * 100) / (Convert.ToDouble(LastDiffBackupTime) * 60 * 1000)
                End If

                If Lastdone > 100 Then
                    Lastdone = 0
                End If

                FrmMenus.ProgressBar1.Value = CInt(Lastdone)
                Application.DoEvents()

            End If
        Catch ex As Exception
            ErrorLogger("TmrProgress_Tick", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Ticks every 30 minutes but acts only when RaiseDBCheckOn has passed; the next check is
    ''' CheckDatabaseInterval hours later.
    ''' </summary>
    Private Sub TmrDBCheck_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TmrDBCheck.Tick
        Try
            If RaiseDBCheckOn <= Now Then
                checkSuspectPages()
                notifyUser(False)
                RaiseDBCheckOn = Now.AddHours(CheckDatabaseInterval)
            End If
        Catch ex As Exception
            ErrorLogger("TmrDBCheck_Tick", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Copies device profile files listed in the application database into a deviceconfig folder
    ''' under the backup path, as text files named by profile name or id. The product code picks
    ''' which tables are read, files that no longer exist are skipped, and errors only go to the
    ''' log.
    ''' </summary>
    Sub backup_device_config(ByVal backuppath As String)
        Dim Connection As New classConnection(getLocalData("DBName", "LOCAL"))
        Try
            Dim path As String = backuppath & "deviceconfig\"
            Dim Dt_filename As DataTable
            Dim Dr_filename As DataRow
            Dim filadd As String

            If Str_productName.ToUpper.Trim = "RPOS6" Then
                ' Setting 275 holds a file path; that file is saved as 275.txt.
                filadd = Connection.GetValueFromTbl("select DSLD_VALUES from DEVICE_SETTINGS_LIST_DTL where DSLD_PK =275 and DSLD_VALUES is not null", True)
                If filadd IsNot Nothing Then
                    If System.IO.File.Exists(filadd) Then
                        My.Computer.FileSystem.CopyFile(filadd, path & "275.txt", True)
                    End If
                End If
                Dt_filename = Connection.GetDataTable("Select mbp_name, mbp_filename from med_barprint_profile where mbp_filename is not null")
                If Dt_filename.Rows.Count > 0 Then
                    For Each Dr_filename In Dt_filename.Rows
                        If System.IO.File.Exists(Dr_filename("mbp_filename")) Then
                            My.Computer.FileSystem.CopyFile(Dr_filename("mbp_filename"), path & Dr_filename("mbp_name") & ".txt", True)
                        End If
                    Next
                End If
            ElseIf Str_productName = "RPOS7" Then
                Dt_filename = Connection.GetDataTable("select MBP_PROFILE_ID,MBP_PROFILE_PATH from med_barcode_profile where MBP_PROFILE_PATH is not  null")
                If Dt_filename.Rows.Count > 0 Then
                    For Each Dr_filename In Dt_filename.Rows
                        If System.IO.File.Exists(Dr_filename("MBP_PROFILE_PATH")) Then
                            My.Computer.FileSystem.CopyFile(Dr_filename("MBP_PROFILE_PATH"), path & Dr_filename("MBP_PROFILE_ID") & ".txt", True)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            WriteLog("Proc: backup_device_config " & vbCrLf & ex.Message, False, "ADB.log")
        Finally
            Connection = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Only on Express editions: reads the size of the main database file and of the RAY_VPN_Log
    ''' file, compares each with the threshold for the server's version, and when either is above it
    ''' logs a warning, reports it through postToSAM and records it in data_issue.
    ''' </summary>
    Public Sub Checkdbsize()
        Dim dbname As Object = getLocalData("DBName", "LOCAL")
        Dim Connection As New classConnection(dbname)

        Try
            'GONE-1125 CODE TO CHECK DB SIZE
            Dim sql_edition As String = Connection.GetValueFromTbl("select serverproperty('Edition')", True).ToString()
            Dim sql_size As Object
            Dim vpnsize As Object
            Dim str_srrror As String
            Dim objResolution As Resolutions
            Dim custid As Object
            Dim LogEntryFlag As Boolean
            If sql_edition.ToLower().Contains("express") Then
                If SqlVersion Is Nothing Then getSQLVersion()
                ' size counts 8 KB pages, so size/128 is megabytes and /1000 about gigabytes:
                ' 1,280,000 pages give 10.00, above a threshold of 9.
                sql_size = Connection.GetValueFromTbl("SELECT convert(decimal(12,2),round(size/128.000/1000,2)) FROM sys.database_files where physical_name like '%" & dbname & ".mdf%'", True)
                vpnsize = Connection.GetValueFromTbl("SELECT convert(decimal(12,2),round(size/128.000/1000,2)) FROM sys.database_files where physical_name like '%Ray_VPN_Log.mdf%'", True)
                ' The version is matched by substring; 2008, 2010 and 2012 share the second
                ' threshold, and any other version never flags.
                If SqlVersion.ToString.Contains("2005") Then
                    LogEntryFlag = IIf(sql_size > [dbsizesql2005] Or vpnsize > [dbsizesql2005], True, False)
                ElseIf SqlVersion.ToString.Contains("2008") Or SqlVersion.ToString.Contains("2012") Or SqlVersion.ToString.Contains("2010") Then
                    LogEntryFlag = IIf(sql_size > [dbsizesql2008] Or vpnsize > [dbsizesql2008], True, False)
                Else
                    LogEntryFlag = False
                End If
                If LogEntryFlag = True Then
                    str_srrror = "Database is about to exceed its Maximum Size. Sql Version : " & SqlVersion & " Sql Edition : " & sql_edition & " "
                    WriteLog(str_srrror, False, "ADB.log")
                    ' If data_issue already holds a complaint id for this warning, it is passed to
                    ' postToSAM; otherwise postToSAM's return value becomes the id stored below.
                    custid = msdbCon.GetValueFromTbl("select isnull(complaint_id,'') from data_issue where error_desc like '%Database is about to exceed its Maximum Size%'", True)
                    If custid = "" Then
                        custid = postToSAM(str_srrror, "154", "T17", False, "", "")
                    Else
                        postToSAM(str_srrror, "154", "T17", False, custid, "")

                    End If

                    ' One data_issue row per warning text: inserted as Processed the first time,
                    ' afterwards only its time and complaint id change.
                    If msdbCon.GetValueFromTbl("select count(sts) from data_issue where error_desc like '%Database is about to exceed its Maximum Size%'", True) = 0 Then
                        msdbCon.ExecuteQry("insert into data_issue (error_desc,submitted_date,last_updated_date,sts,source,sysname,complaint_id) values ('" & str_srrror & "','" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "','" & "Processed" & "','" & "Check DB Size" & "','" & My.Computer.Name & "','" & custid & "')", True)
                    Else
                        msdbCon.ExecuteQry("update data_issue set last_updated_date = '" & Now.ToString("yyyy/MM/dd hh:mm:ss tt") & "' , complaint_id = '" & custid & "' where error_desc like '%Database is about to exceed its Maximum Size%'", True)
                    End If
                    If SqlVersion.ToString.Contains("2005") Then
                        objResolution = New Resolutions(False, "dbsize_sql2005")
                    Else
                        Dim objResolutions As New Resolutions(False, "DBSize_notsql2005")
                    End If
                Else
                    WriteLog("Database size check completed - No issues found.", False, "ADB.log")
                End If

            End If

        Catch ex As Exception
            ErrorLogger("frmMain Checkdbsize: Error in reading the database size", ex.Message, "ADB.log")
        Finally
            Connection = Nothing
        End Try
    End Sub
End Class
