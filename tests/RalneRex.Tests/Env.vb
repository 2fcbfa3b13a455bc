Imports System.IO
Imports System.Xml
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' One RPOS7 install for every test: Binn beside DATABASE, localdata.ini, the SQL and web stand-ins, the program's globals.
Friend Module Env
    ''' <summary>
    ''' The folder name is new for each process, and the module keeps it for every test in that
    ''' process.
    ''' </summary>
    Friend ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "ralnerex_" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Binn As String = Path.Combine(Root, "Binn")
    Friend ReadOnly Backups As String = Path.Combine(Root, "backup")
    Friend Web As WebStandIn
    Friend Sql As SqlStandIn
    ''' <summary>
    ''' Init does its work once per process; with test parallelization turned off above, no two
    ''' tests call it at the same time.
    ''' </summary>
    Private ready As Boolean

    Friend Sub Init()
        If ready Then Return
        Directory.CreateDirectory(Binn)
        Directory.CreateDirectory(Path.Combine(Root, "DATABASE"))
        Directory.CreateDirectory(Backups)
        Web = New WebStandIn()
        Sql = New SqlStandIn()
        ' Nothing else disposes the shared Web and Sql objects, so they are released when the
        ' process exits.
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                            Web.Dispose()
                                                            Sql.Dispose()
                                                        End Sub
        ' The database script runs before any connection object is set up.
        Sql.RunScript(ScriptPath())
        ' Encrypted the way the program reads them; the file keeps those characters as UTF-8.
        Dim key = "DECRYPTION_KEY_PLACEHOLDER"
        ' Both "maindb" and "MainDB" are written; GFTSERVER, RPOS7PATH and DBName go in as plain
        ' text, and UTF8Encoding(False) writes no byte order mark.
        File.WriteAllText(Path.Combine(Root, "localdata.ini"), String.Join(vbCrLf, {"[LOCAL]",
            "username=" & ModEncrypt.fnencrypt("sa", ""), "pwassword=" & ModEncrypt.fnencrypt("standin", ""),
            "datasourcename=" & ModEncrypt.fnencrypt(".\solbenia", key), "sqltype=" & ModEncrypt.fnencrypt("sql", ""),
            "maindb=" & ModEncrypt.fnencrypt("RPOS7", key), "MainDB=" & ModEncrypt.fnencrypt("RPOS7", key),
            "AccountsDB=" & ModEncrypt.fnencrypt("RPOS7ACC", key), "AuditDB=",
            "GFTSERVER=" & Web.BaseUrl, "RPOS7PATH=" & Root, "DBName=RPOS7", ""}), New Text.UTF8Encoding(False))
        ' CreateSubKey opens the key if it already exists, so each run overwrites RPOS7PATH with
        ' its own Root.
        Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Evvevo").SetValue("RPOS7PATH", Root)
        modApplicationPropertyInit_dotNet.InitApplicationPrep("RPOS7")
        ' A failed assertion here leaves ready False, so the next test runs Init again from the
        ' start.
        Assert.True(common_connection.initializeConnectionObject("RPOS7"))
        common_connection.OverrideDatasourceName(".\solbenia")
        ' These globals are set after the connection calls; samServerPath is read back from the
        ' GFTSERVER entry just written, which holds Web.BaseUrl.
        AppPath = Binn : Str_productName = "RPOS7" : prductname = "RPOS7" : MainDBname = "RPOS7" : samServerPath = getLocalData("GFTSERVER")
        masterCon = New classConnection("MASTER") : msdbCon = New classConnection("MSDB")
        ' Under en-US, for example, this gives "M/d/yyyy " with a trailing space, and timeformat
        ' below gives "h:mm tt".
        dateformat = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortDatePattern & " "
        timeformat = Globalization.CultureInfo.CurrentUICulture.DateTimeFormat.ShortTimePattern
        Initialize_alert()
        ' ready is set only after every step above has succeeded.
        ready = True
    End Sub

    Friend Function ScriptPath() As String
        Return Path.Combine(Repo.Root(), "008_RalneRex", "sql", "RalneRex.sql")
    End Function

    ' The saved settings of a configured install: daily full backups off, diff every 15 minutes, backups under Backups.
    Friend Sub LoadConfig(Optional ByVal lastFull As String = "")
        ' Each call replaces the global document; lastFull goes into LastFbTakenOn, so the default
        ' leaves that element empty.
        config_xml = New XmlDocument()
        ' Besides the settings named above: at most 3 diff backups, databases RPOS7 and RPOS7ACC,
        ' master and msdb as other databases, and compression and .BAK deletion off.
        config_xml.LoadXml("<dbbackup><WakeUpEnabled>False</WakeUpEnabled><HttpListenerEnabled>true</HttpListenerEnabled><DatabaseCheckInterval>4</DatabaseCheckInterval><New>True</New><FirstRun>False</FirstRun><Product>RPOS7</Product>" &
            "<LastFbTakenOn>" & lastFull & "</LastFbTakenOn><LastPrmFullBackupPath /><LastSecFullBackupPath /><LastFullBackupFiles /><LastFullBackupFilesSecondary /><LastDiffBackuppathPrimary /><LastDiffBackuppathSecondary /><LastDiffBackupFiles /><LastDiffBackupFilesSecondary />" &
            "<MaxDiffBackup>3</MaxDiffBackup><KillApps><app>RetailPOS.exe</app></KillApps><databases><db>RPOS7</db><db>RPOS7ACC</db></databases><InitialDelay>400000</InitialDelay><FBDelay>15000</FBDelay><DBDelay>15000</DBDelay>" &
            "<FullBackup><Enabled>False</Enabled><S1Enabled>False</S1Enabled><S2Enabled>False</S2Enabled><SECBACKUPENABLED>False</SECBACKUPENABLED><fullbackupoptions><Schedule1>08:00 AM</Schedule1><Schedule2>08:00 PM</Schedule2><DeleteDays>4</DeleteDays></fullbackupoptions><location><primary>" & Backups & "</primary><secondary /></location></FullBackup>" &
            "<DiffBackup><Enabled>True</Enabled><SECBACKUPENABLED>False</SECBACKUPENABLED><Diffbackupoptions><Forevery>15</Forevery></Diffbackupoptions><location><primary /><secondary /></location></DiffBackup>" &
            "<LastRestoreID /><IsOtherDbBackupEnabled>True</IsOtherDbBackupEnabled><OtherDB><db>master</db><db>msdb</db></OtherDB><IsCompressEnabled>False</IsCompressEnabled><IsDelBAKEnabled>False</IsDelBAKEnabled><MonthEndBackupLocation /><LastFullBackupTime>0.1</LastFullBackupTime><LastDiffBackupTime>0.1</LastDiffBackupTime>" &
            "<no_of_cmpny_db>1</no_of_cmpny_db><GdriveEnabled>False</GdriveEnabled><CustID>C1</CustID><dbsizesql2005>3.5</dbsizesql2005><dbsizesql2008>9</dbsizesql2008></dbbackup>")
        ' The document is marked as changed before SaveADBXML is called.
        isDirty = True
        SaveADBXML()
    End Sub

    ' The meta data of every SAM post the web stand-in kept.
    Friend Function SamPosts() As String
        ' Files are searched in all subfolders and joined with line feeds in the order GetFiles
        ' returns them; with no files the result is an empty string.
        Return String.Join(vbLf, Directory.GetFiles(Web.StateDir, "post-*.xml", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    ' Lets the form's Invoke calls and timers run until done() holds or the time is up.
    Friend Function PumpUntil(ByVal done As Func(Of Boolean), Optional ByVal seconds As Integer = 60) As Boolean
        Dim till = Now.AddSeconds(seconds)
        ' done() is checked before any pumping, so a condition that already holds returns True at
        ' once.
        Do Until done()
            If Now > till Then Return False
            ' DoEvents runs the queued Invoke calls and timer ticks on this thread; with the 20 ms
            ' sleep, the default 60 seconds allow at most about 3000 rounds.
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function
End Module
