' Holds the shared state and helper routines of a SQL Server backup tool: a configuration
' XmlDocument wrapped by typed properties, a file-based backup log, SQL Server and Windows service
' checks, zip packaging, issue posting and Google Drive upload queuing. config_xml must be loaded
' before any property is touched, since each accessor looks up a fixed XPath and reads its
' InnerText. Setters change the document only when the value differs, add a change note to
' configTrackLog for most options and raise isDirty. SaveADBXML later replaces this product's
' ADB_CONFIG row with the whole document and flushes the notes to the log. Routines that open SQL
' connections share one retry pattern: a Static counter, handleSqlException to check the service
' and decide, and a GoTo back to a repeat label.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing.Printing
Imports System.IO.IsolatedStorage
Imports System.Drawing.Text
Imports System.Threading
Imports System.Text.RegularExpressions
Imports System.Security.Permissions
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Reflection
Imports Ionic.Zip
Imports System.Net

Module ModCommon

    Dim justHadByteUpdate As Boolean = False

    ''' <summary>
    ''' Name of the product's main database. classConnection is built from it for the Google Drive
    ''' and offline-posting queries, CheckConnection reads the product version from it, getprductver
    ''' picks its query by it, and zip_Gdrive names the archive after the backup file whose path
    ''' contains it.
    ''' </summary>
    Public MainDBname As String

    '------------------------------------Xml configuration-------------------------------

    '--- xml config variable-----
    Public config_xml As New System.Xml.XmlDocument '--xmlconfig values
    ''' <summary>
    ''' Raised by setters when a stored value actually changes and cleared by SaveADBXML after a
    ''' successful write. SaveADBXML does nothing while it is False, so a change that skips it stays
    ''' unsaved until some other option changes.
    ''' </summary>
    Public isDirty As Boolean = False
    '--- xml config variable-----
    Private showInfo As New UltraDesktopAlertShowWindowInfo
    ''' <summary>
    ''' Set up once by Initialize_alert. ShowAlert changes AutoClose, AutoCloseDelay and the caption
    ''' colours on every call, so those values last only until the next alert.
    ''' </summary>
    Public WithEvents Alerter As New UltraDesktopAlert
    ''' <summary>
    ''' Collects the Option Name / Old Value / New Value notes written by most setters. SaveADBXML
    ''' hands the text to Configtracker and empties it only after a successful save, so notes pile
    ''' up until a save succeeds. Setters such as FB_Sch2, the delays and the last-backup records
    ''' change the document without adding a note.
    ''' </summary>
    Public configTrackLog As New Text.StringBuilder
    ''' <summary>
    ''' Selects this product's row in ADB_CONFIG when loading and saving, and also feeds the startup
    ''' command line and the product_id choice in postToSAM.
    ''' </summary>
    Public Str_productName As String

    ''' <summary>
    ''' postToSAM takes the system name from this listener when it is set and falls back to the
    ''' computer name otherwise.
    ''' </summary>
    Public dbListener As DBIssueListener
    ''' <summary>
    ''' Base address to which postToSAM appends "/sam_posting.php" before uploading.
    ''' </summary>
    Public samServerPath As String
    ''' <summary>
    ''' Connections shared across the module: masterCon runs the edition, product-version,
    ''' configuration and SQL-version queries, and msdbCon runs the data_issue queries in
    ''' displayErrorMsg and notifyUser.
    ''' </summary>
    Public masterCon As classConnection
    Public msdbCon As classConnection
    Public conn As classConnection
    Public supportPhNum As String = "555 - 01000100"
    Public RPOSPath As String
    ''' <summary>
    ''' Reason text for the last failed database-count check in CheckConnection; that check clears
    ''' it first and sets it only when the number of rows found differs from the expected count.
    ''' </summary>
    Public errorInfo As String
    ''' <summary>
    ''' Passed as the command-line argument when startdriveuload launches the uploader.
    ''' </summary>
    Public prductname As String
    Public Gdrive_firstlogin As Boolean
    ''' <summary>
    ''' TakeOtherBackups backs up the extra databases only while this is 0; any other value writes a
    ''' skip note to the log instead.
    ''' </summary>
    Public isGoSecureEnabled As Short

    'dbsetup
    Public Property FirstRun() As Boolean
        Get
            ' Every Boolean option is read this way: the node text goes through Convert.ToBoolean,
            ' which accepts True or False in any letter case and throws FormatException for
            ' anything else, empty text included. A missing node makes SelectSingleNode return
            ' Nothing and the read throw NullReferenceException, so config_xml must hold every
            ' path before any option is used.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FirstRun").InnerText)
        End Get

        Set(ByVal value As Boolean)

            ' The setter pattern shared by the options: compare with the stored value and act only
            ' on a real change, so assigning the current value leaves isDirty alone and adds no
            ' note. The value is stored as Boolean.ToString, True or False, which the getter reads
            ' back.
            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FirstRun").InnerText) Then
                configTrackLog.Append("Option Name: FirstRun" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FirstRun").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FirstRun").InnerText = value.ToString
                isDirty = True
            End If

        End Set
    End Property

    'full backup
    Public Property FullBackupEnabled() As Boolean
        Get
            ' Same read and write rules as FirstRun; here the change note gets no blank separator
            ' line after it.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/Enabled").InnerText)
        End Get

        Set(ByVal value As Boolean)
            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/Enabled").InnerText) Then
                configTrackLog.Append("Option Name: FullBackupEnabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FullBackup/Enabled").InnerText & " New Value = " & value.ToString & vbCrLf)
                config_xml.SelectSingleNode("/dbbackup/FullBackup/Enabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Full backup primary folder. The getter trims the text and adds a trailing backslash so file
    ''' names can be appended directly: " D:\Bak " reads as "D:\Bak\", while blank text reads as ""
    ''' so callers can test for no location.
    ''' </summary>
    Public Property FB_Pri_Loc() As String
        Get
            Dim intext As String = config_xml.SelectSingleNode("/dbbackup/FullBackup/location/primary").InnerText.Trim

            If intext.Length = 0 Then Return ""
            If Not intext.EndsWith("\") Then Return intext & "\"
            Return intext
        End Get

        Set(ByVal value As String)
            ' The comparison is with the raw, untrimmed node text and the value is stored exactly
            ' as given, so assigning "D:\Bak\" over a stored "D:\Bak" counts as a change even
            ' though both read back the same.
            If value <> config_xml.SelectSingleNode("/dbbackup/FullBackup/location/primary").InnerText Then
                configTrackLog.Append("Option Name: Full backup primary location" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FullBackup/location/primary").InnerText & " New Value = " & value & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FullBackup/location/primary").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Secondary full backup folder, normalized and compared exactly like FB_Pri_Loc.
    ''' </summary>
    Public Property FB_Sec_Loc() As String
        Get
            Dim intext As String = config_xml.SelectSingleNode("/dbbackup/FullBackup/location/secondary").InnerText.Trim

            If intext.Length = 0 Then Return ""
            If Not intext.EndsWith("\") Then Return intext & "\"
            Return intext
        End Get

        Set(ByVal value As String)
            If value <> config_xml.SelectSingleNode("/dbbackup/FullBackup/location/secondary").InnerText Then
                configTrackLog.Append("Option Name: Full backup secondary location" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FullBackup/location/secondary").InnerText & " New Value = " & value & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FullBackup/location/secondary").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    'full backup schedule 1
    Public Property FB_S1Enabled() As Boolean
        Get
            ' Switches for the two full backup schedule times; same Boolean rules as FirstRun.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/S1Enabled").InnerText)
        End Get

        Set(ByVal value As Boolean)

            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/S1Enabled").InnerText) Then
                configTrackLog.Append("Option Name: Schedule 1 enabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FullBackup/S1Enabled").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FullBackup/S1Enabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    'full backup schedule 2
    Public Property FB_S2Enabled() As Boolean
        Get
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/S2Enabled").InnerText)
        End Get

        Set(ByVal value As Boolean)

            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/S2Enabled").InnerText) Then
                configTrackLog.Append("Option Name: Schedule 2 enabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FullBackup/S2Enabled").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FullBackup/S2Enabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    'full backup secondary backup enabled 
    Public Property Sec_Bak_Enabled() As Boolean
        Get
            ' Whether full backups also go to a secondary location. SetLastFullBackupPath,
            ' SetLastDiffBackupPath and WriteRestoreInfo consult this flag, not
            ' DBSecBackupEnabled, when building or reporting secondary paths.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/SECBACKUPENABLED").InnerText)
        End Get

        Set(ByVal value As Boolean)

            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/FullBackup/SECBACKUPENABLED").InnerText) Then
                configTrackLog.Append("Option Name: Secondary backup enabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FullBackup/SECBACKUPENABLED").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FullBackup/SECBACKUPENABLED").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Retention in days. Val reads the leading number and ignores the rest, so "30 days" gives 30
    ''' and blank or non-numeric text gives 0; the Double is then rounded into the Integer, so "7.5"
    ''' gives 8. A result of 0 turns off pruning in both DeleteLog and DelBackup.
    ''' </summary>
    Public Property Delete_days() As Integer

        Get
            Return Val(config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/DeleteDays").InnerText)
        End Get

        Set(ByVal value As Integer)

            If value <> Val(config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/DeleteDays").InnerText) Then
                configTrackLog.Append("Option Name: delete days" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/DeleteDays").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/DeleteDays").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' First full backup time, stored as Date.ToString text and parsed back with CDate under the
    ''' current culture. With empty text the getter ends without a Return and yields Date's default
    ''' value, Date.MinValue.
    ''' </summary>
    Public Property FB_Sch1() As Date
        Get
            If config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule1").InnerText <> "" Then
                Return CDate(config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule1").InnerText)
            End If
        End Get

        Set(ByVal value As Date)

            ' CDate of the stored text runs first, so the node must already hold a parsable date
            ' when this setter is used; blank text throws InvalidCastException here.
            If value <> CDate(config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule1").InnerText) Then
                Dim oldtime As String = config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule1").InnerText
                ' Substring(11) keeps the text after the first 11 characters, which is the time
                ' part when the current culture writes the date in 10 characters followed by a
                ' space: a value shown as dd/MM/yyyy 10:30:00 PM is logged as 10:30:00 PM.
                configTrackLog.Append("Option Name: full backup schedule time " & vbCrLf & "Old Value = " & oldtime & " New Value = " & value.ToString.Substring(11) & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule1").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Second full backup time. Read like FB_Sch1, but the setter adds no change note, so schedule
    ''' 2 changes are saved without appearing in the configuration log.
    ''' </summary>
    Public Property FB_Sch2() As Date
        Get
            If config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule2").InnerText <> "" Then
                Return CDate(config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule2").InnerText)
            End If
        End Get

        Set(ByVal value As Date)

            If value <> CDate(config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule2").InnerText) Then
                config_xml.SelectSingleNode("/dbbackup/FullBackup/fullbackupoptions/Schedule2").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    'diff backup
    Public Property LastFullBackupFiles() As String
        Get
            ' Comma-separated paths of the files from the last full backup, copied from
            ' LastBackupFiles by SetLastFullBackupPath.
            Return config_xml.SelectSingleNode("/dbbackup/LastFullBackupFiles").InnerText
        End Get

        Set(ByVal value As String)
            If value <> config_xml.SelectSingleNode("/dbbackup/LastFullBackupFiles").InnerText Then
                config_xml.SelectSingleNode("/dbbackup/LastFullBackupFiles").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Differential backup switch; it also decides whether WriteRestoreInfo writes a differential
    ''' section at all.
    ''' </summary>
    Public Property DiffBackupEnabled() As Boolean
        Get
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/DiffBackup/Enabled").InnerText)
        End Get

        Set(ByVal value As Boolean)
            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/DiffBackup/Enabled").InnerText) Then
                configTrackLog.Append("Option Name: Differential backup enabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/DiffBackup/Enabled").InnerText & " New Value = " & value.ToString)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/DiffBackup/Enabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Differential interval, parsed with Val as for Delete_days, so blank or non-numeric text
    ''' reads as 0.
    ''' </summary>
    Public Property ForEveryNMins() As Integer
        Get
            Return Val(config_xml.SelectSingleNode("/dbbackup/DiffBackup/Diffbackupoptions/Forevery").InnerText)
        End Get

        Set(ByVal value As Integer)

            If value <> Val(config_xml.SelectSingleNode("/dbbackup/DiffBackup/Diffbackupoptions/Forevery").InnerText) Then
                configTrackLog.Append("Option Name: ForEveryNMins" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/DiffBackup/Diffbackupoptions/Forevery").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/DiffBackup/Diffbackupoptions/Forevery").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Differential secondary-copy switch; changes are saved but produce no change note.
    ''' </summary>
    Public Property DBSecBackupEnabled() As Boolean
        Get
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/DiffBackup/SECBACKUPENABLED").InnerText)
        End Get

        Set(ByVal value As Boolean)

            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/DiffBackup/SECBACKUPENABLED").InnerText) Then
                config_xml.SelectSingleNode("/dbbackup/DiffBackup/SECBACKUPENABLED").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    'zip
    Public Property CompressEnabled() As Boolean
        Get
            ' Compression switch, same Boolean rules as FirstRun.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/IsCompressEnabled").InnerText)
        End Get

        Set(ByVal value As Boolean)

            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/IsCompressEnabled").InnerText) Then
                configTrackLog.Append("Option Name: CompressEnabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/IsCompressEnabled").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/IsCompressEnabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property


    'month end options
    Public Property MonthEndBackupLocation() As String
        Get
            ' Destination root for month-end copies, normalized like FB_Pri_Loc.
            ' CopyMonthEndBackup does nothing while it reads as empty or names a folder that does
            ' not exist.
            Dim intext As String = config_xml.SelectSingleNode("/dbbackup/MonthEndBackupLocation").InnerText.Trim
            If intext.Length = 0 Then Return ""
            If Not intext.EndsWith("\") Then Return intext & "\"
            Return intext
        End Get

        Set(ByVal value As String)
            If value <> config_xml.SelectSingleNode("/dbbackup/MonthEndBackupLocation").InnerText Then
                configTrackLog.Append("Option Name: MonthEndBackupLocation" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/MonthEndBackupLocation").InnerText & " New Value = " & value & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/MonthEndBackupLocation").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    'dblist
    Public ReadOnly Property DBList() As String
        Get
            ' Builds a ready-made SQL IN-list from the children of the first databases node: blank
            ' entries are skipped, single quotes are doubled and each name is quoted, so children
            ' Shop and A'B give 'Shop','A''B'. No usable children give an empty string. Without a
            ' databases node Item(0) returns Nothing and the loop throws. CheckConnection,
            ' CheckLastFullBackup, StoreLastRestoreHistoryID and CheckSpaceAvailable all start
            ' from this text.
            Dim templist As String = ""

            For Each childnode As System.Xml.XmlNode In config_xml.SelectNodes("/dbbackup/databases").Item(0).ChildNodes
                If Trim(childnode.InnerText) <> "" Then
                    If templist.Length > 0 Then templist &= ","
                    templist &= "'" & childnode.InnerText.Replace("'", "''") & "'"
                End If

            Next
            Return templist
        End Get

    End Property

    'delay
    Public Property InitialDelay() As Integer
        Get
            ' Reads 0 or non-numeric text as the default 100000. IIf evaluates both branches and
            ' returns Object, which is narrowed back to Integer on return.
            Return IIf(Val(config_xml.SelectSingleNode("/dbbackup/InitialDelay").InnerText) = 0, 100000, Val(config_xml.SelectSingleNode("/dbbackup/InitialDelay").InnerText))
        End Get

        Set(ByVal value As Integer)
            ' The comparison is against the getter, which already applies the default: with an
            ' empty node, assigning 100000 counts as no change and leaves the node empty, while
            ' assigning 0 writes "0" and marks the document dirty, yet the getter still returns
            ' 100000.
            If value <> InitialDelay Then
                config_xml.SelectSingleNode("/dbbackup/InitialDelay").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same default-substitution rules as InitialDelay, with 15000 as the fallback; DBDelay below
    ''' follows the same pattern.
    ''' </summary>
    Public Property FBDelay() As Integer
        Get
            Return IIf(Val(config_xml.SelectSingleNode("/dbbackup/FBDelay").InnerText) = 0, 15000, Val(config_xml.SelectSingleNode("/dbbackup/FBDelay").InnerText))
        End Get

        Set(ByVal value As Integer)
            If value <> FBDelay Then
                config_xml.SelectSingleNode("/dbbackup/FBDelay").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    Public Property DBDelay() As Integer
        Get
            Return IIf(Val(config_xml.SelectSingleNode("/dbbackup/DBDelay").InnerText) = 0, 15000, Val(config_xml.SelectSingleNode("/dbbackup/DBDelay").InnerText))
        End Get

        Set(ByVal value As Integer)
            If value <> DBDelay Then
                config_xml.SelectSingleNode("/dbbackup/DBDelay").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Folder of the most recent differential backup; SetLastFullBackupPath clears it so that a new
    ''' full backup starts with no differential recorded.
    ''' </summary>
    Public Property LastDiffBackuppathPrimary() As String
        Get
            Return config_xml.SelectSingleNode("/dbbackup/LastDiffBackuppathPrimary").InnerText
        End Get

        Set(ByVal value As String)
            If value <> LastDiffBackuppathPrimary Then
                config_xml.SelectSingleNode("/dbbackup/LastDiffBackuppathPrimary").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    Public Property LastDiffBackuppathSecondary() As String
        Get
            Return config_xml.SelectSingleNode("/dbbackup/LastDiffBackuppathSecondary").InnerText
        End Get

        Set(ByVal value As String)
            If value <> LastDiffBackuppathSecondary Then
                config_xml.SelectSingleNode("/dbbackup/LastDiffBackuppathSecondary").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    'diffautobackup
    Public Property MaxDiffBackup() As Integer
        Get
            ' Reads 0 or non-numeric text as 5; the setter compares against this defaulted value,
            ' as InitialDelay does.
            Return IIf(Val(config_xml.SelectSingleNode("/dbbackup/MaxDiffBackup").InnerText) = 0, 5, Val(config_xml.SelectSingleNode("/dbbackup/MaxDiffBackup").InnerText))
        End Get

        Set(ByVal value As Integer)
            If value <> MaxDiffBackup Then
                config_xml.SelectSingleNode("/dbbackup/MaxDiffBackup").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Folder of the last full backup. Unlike FB_Pri_Loc this getter always appends a backslash
    ''' when one is missing, so blank text reads back as a lone backslash rather than an empty
    ''' string; LastSecFullBackupPath behaves the same.
    ''' </summary>
    Public Property LastPrmFullBackupPath() As String
        Get
            Dim refstr As String = config_xml.SelectSingleNode("/dbbackup/LastPrmFullBackupPath").InnerText.Trim
            If refstr.EndsWith("\") Then
                Return refstr
            Else
                Return refstr & "\"
            End If
        End Get

        Set(ByVal value As String)
            If value <> config_xml.SelectSingleNode("/dbbackup/LastPrmFullBackupPath").InnerText Then
                config_xml.SelectSingleNode("/dbbackup/LastPrmFullBackupPath").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    Public Property LastSecFullBackupPath() As String
        Get
            Dim refstr As String = config_xml.SelectSingleNode("/dbbackup/LastSecFullBackupPath").InnerText.Trim
            If refstr.EndsWith("\") Then
                Return refstr
            Else
                Return refstr & "\"
            End If
        End Get

        Set(ByVal value As String)
            If value <> config_xml.SelectSingleNode("/dbbackup/LastSecFullBackupPath").InnerText Then
                config_xml.SelectSingleNode("/dbbackup/LastSecFullBackupPath").InnerText = value
                isDirty = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Time of the last full backup. Blank text reads as exactly one day before now; other text is
    ''' converted to Date using the current culture's format on return.
    ''' </summary>
    Public Property LastFbTakenOn() As Date
        Get
            If config_xml.SelectSingleNode("/dbbackup/LastFbTakenOn").InnerText = "" Then
                Return Now.AddDays(-1)
            Else
                Return config_xml.SelectSingleNode("/dbbackup/LastFbTakenOn").InnerText
            End If
        End Get

        Set(ByVal value As Date)
            ' No comparison here: every assignment marks the document dirty, so the SaveADBXML
            ' that follows SetLastFullBackupPath always writes.
            config_xml.SelectSingleNode("/dbbackup/LastFbTakenOn").InnerText = value.ToString
            isDirty = True
        End Set
    End Property
    ''' <summary>
    ''' Minutes the last full backup took, as text written by UpdateLastBackupTakenTime. A stored
    ''' value whose leading number is 0, blank text included, reads as "0.3"; LastDiffBackupTime
    ''' follows the same rule.
    ''' </summary>
    Public Property LastFullBackupTime() As String
        Get
            If Val(config_xml.SelectSingleNode("/dbbackup/LastFullBackupTime").InnerText) = 0 Then
                Return "0.3"
            Else
                Return config_xml.SelectSingleNode("/dbbackup/LastFullBackupTime").InnerText
            End If
        End Get

        Set(ByVal value As String)
            If value <> config_xml.SelectSingleNode("/dbbackup/LastFullBackupTime").InnerText Then
                config_xml.SelectSingleNode("/dbbackup/LastFullBackupTime").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    Public Property LastDiffBackupTime() As String
        Get
            If Val(config_xml.SelectSingleNode("/dbbackup/LastDiffBackupTime").InnerText) = 0 Then
                Return "0.3"
            Else
                Return config_xml.SelectSingleNode("/dbbackup/LastDiffBackupTime").InnerText
            End If
        End Get

        Set(ByVal value As String)
            If value <> config_xml.SelectSingleNode("/dbbackup/LastDiffBackupTime").InnerText Then
                config_xml.SelectSingleNode("/dbbackup/LastDiffBackupTime").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Highest restore_history_id seen for the listed databases, stored as text by
    ''' StoreLastRestoreHistoryID. CheckLastFullBackup compares the current maximum with it to tell
    ''' whether a restore happened since.
    ''' </summary>
    Public Property LastRestoreId() As String
        Get
            Return config_xml.SelectSingleNode("/dbbackup/LastRestoreID").InnerText
        End Get

        Set(ByVal value As String)
            If value <> LastRestoreId Then
                config_xml.SelectSingleNode("/dbbackup/LastRestoreID").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Secondary-location counterparts of the last backup file lists, built by
    ''' SetLastFullBackupPath and SetLastDiffBackupPath from the primary file names and
    ''' CurrentSecondaryPath.
    ''' </summary>
    Public Property LastFullBackupFilesSecondary() As String
        Get
            Return config_xml.SelectSingleNode("/dbbackup/LastFullBackupFilesSecondary").InnerText

        End Get

        Set(ByVal value As String)
            If value <> LastFullBackupFilesSecondary Then
                config_xml.SelectSingleNode("/dbbackup/LastFullBackupFilesSecondary").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    Public Property LastDiffBackupFiles() As String
        Get
            Return config_xml.SelectSingleNode("/dbbackup/LastDiffBackupFiles").InnerText
        End Get

        Set(ByVal value As String)
            If value <> LastDiffBackupFiles Then
                config_xml.SelectSingleNode("/dbbackup/LastDiffBackupFiles").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    Public Property LastDiffBackupFilesSecondary() As String
        Get
            Return config_xml.SelectSingleNode("/dbbackup/LastDiffBackupFilesSecondary").InnerText
        End Get

        Set(ByVal value As String)
            If value <> LastDiffBackupFilesSecondary Then
                config_xml.SelectSingleNode("/dbbackup/LastDiffBackupFilesSecondary").InnerText = value
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses CInt rather than Val, so blank or non-numeric text throws InvalidCastException instead
    ''' of reading 0, and "2.5" reads as 2 because CInt rounds halves to the even neighbour.
    ''' </summary>
    Public Property CheckDatabaseInterval() As Integer
        Get
            Return CInt(config_xml.SelectSingleNode("/dbbackup/DatabaseCheckInterval").InnerText)
        End Get

        Set(ByVal value As Integer)

            If value <> CheckDatabaseInterval Then
                configTrackLog.Append("Option Name: CheckDatabaseInterval" & vbCrLf & "Old Value = " & CheckDatabaseInterval & " New Value = " & value.ToString & vbCrLf)
                config_xml.SelectSingleNode("/dbbackup/DatabaseCheckInterval").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Customer identifier posted by postToSAM and used in its zip file name. IIf evaluates both
    ''' branches, so the node is looked up twice; a blank node reads as "".
    ''' </summary>
    Public Property CustID() As String
        Get
            Return IIf(String.IsNullOrEmpty(config_xml.SelectSingleNode("/dbbackup/CustID").InnerText), "", config_xml.SelectSingleNode("/dbbackup/CustID").InnerText)
        End Get

        Set(ByVal value As String)

            ' Null or empty values are ignored, so CustID can be replaced but never cleared
            ' through this property.
            If value <> CustID AndAlso Not String.IsNullOrEmpty(value) Then
                configTrackLog.Append("Option Name: CustID" & vbCrLf & "Old Value = " & CustID & " New Value = " & value.ToString & vbCrLf)
                config_xml.SelectSingleNode("/dbbackup/CustID").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ' messenger
    Public Property HttpListenerEnabled() As Boolean
        Get
            ' Listener and wake-up switches, same Boolean rules as FirstRun.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/HttpListenerEnabled").InnerText)
        End Get
        Set(ByVal value As Boolean)
            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/HttpListenerEnabled").InnerText) Then
                configTrackLog.Append("Option Name: HttpListenerEnabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/HttpListenerEnabled").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/HttpListenerEnabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ' wakeup
    Public Property WakeUpEnabled() As Boolean
        Get
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/WakeUpEnabled").InnerText)
        End Get
        Set(ByVal value As Boolean)
            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/WakeUpEnabled").InnerText) Then
                configTrackLog.Append("Option Name: WakeUpEnabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/WakeUpEnabled").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/WakeUpEnabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ' delbak

    Public Property DelBAKEnabled() As Boolean
        Get
            ' When True, zip deletes each .bak file once its .zip has been saved.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/IsDelBAKEnabled").InnerText)
        End Get
        Set(ByVal value As Boolean)
            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/IsDelBAKEnabled").InnerText) Then
                configTrackLog.Append("Option Name: DelBAKEnabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/IsDelBAKEnabled").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/IsDelBAKEnabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter uses CInt while the setter compares against CDbl of the same text; for
    ''' whole-number text both agree, so "3" and 3 count as equal.
    ''' </summary>
    Public Property No_of_cmpny_db() As Integer
        Get
            Return CInt(config_xml.SelectSingleNode("/dbbackup/no_of_cmpny_db").InnerText)
        End Get

        Set(ByVal value As Integer)
            If value <> CDbl(config_xml.SelectSingleNode("/dbbackup/no_of_cmpny_db").InnerText) Then
                configTrackLog.Append("Option Name: no_of_cmpny_db" & vbCrLf _
                                       & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/no_of_cmpny_db").InnerText & _
                                        " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/no_of_cmpny_db").InnerText = value.ToString
                isDirty = True
            End If
        End Set

    End Property

    ''' <summary>
    ''' Size figure kept as Decimal text. The getter parses with CDec in the current culture, the
    ''' setter compares after widening to Double and writes Decimal.ToString, so the decimal
    ''' separator follows the current culture. dbsizesql2008 below is identical.
    ''' </summary>
    Public Property dbsizesql2005() As Decimal
        Get
            Return CDec(config_xml.SelectSingleNode("/dbbackup/dbsizesql2005").InnerText)
        End Get

        Set(ByVal value As Decimal)
            If value <> CDbl(config_xml.SelectSingleNode("/dbbackup/dbsizesql2005").InnerText) Then
                configTrackLog.Append("Option Name: dbsizesql2005" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/dbsizesql2005").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/dbsizesql2005").InnerText = value.ToString
                isDirty = True
            End If
        End Set

    End Property

    Public Property dbsizesql2008() As Decimal
        Get
            Return CDec(config_xml.SelectSingleNode("/dbbackup/dbsizesql2008").InnerText)
        End Get

        Set(ByVal value As Decimal)
            If value <> CDbl(config_xml.SelectSingleNode("/dbbackup/dbsizesql2008").InnerText) Then
                configTrackLog.Append("Option Name: dbsizesql2008" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/dbsizesql2008").InnerText & " New Value = " & value.ToString & vbCrLf)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/dbsizesql2008").InnerText = value.ToString
                isDirty = True
            End If
        End Set

    End Property

    ' Gdrive

    Public Property GdriveuloadEnabled() As Boolean
        Get
            ' Google Drive upload switch; its change note has no trailing line break before
            ' AppendLine closes it.
            Return Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/GdriveEnabled").InnerText)
        End Get
        Set(ByVal value As Boolean)
            If value <> Convert.ToBoolean(config_xml.SelectSingleNode("/dbbackup/GdriveEnabled").InnerText) Then
                configTrackLog.Append("Option Name:Gdriveuload Enabled" & vbCrLf & "Old Value = " & config_xml.SelectSingleNode("/dbbackup/GdriveEnabled").InnerText & " New Value = " & value.ToString)
                configTrackLog.AppendLine()
                config_xml.SelectSingleNode("/dbbackup/GdriveEnabled").InnerText = value.ToString
                isDirty = True
            End If
        End Set
    End Property

    '----------------------------Global variables------------------------------------
    Public CurrentPrimaryPath As String
    ''' <summary>
    ''' Folders of the backup in progress. CopyMonthEndBackup copies from CurrentPrimaryPath, and
    ''' the secondary file lists glue file names straight onto CurrentSecondaryPath, so that value
    ''' needs a trailing separator.
    ''' </summary>
    Public CurrentSecondaryPath As String
    Public CurrentSchedule As String
    Public RaiseFBon As Date
    Public RaiseDBon As Date
    Public RaiseDBCheckOn As Date
    ''' <summary>
    ''' Set while a backup or restore runs; waitforsignin stops waiting for a Google Drive sign-in
    ''' without starting an upload when either is True.
    ''' </summary>
    Public IsBackupInProgress As Boolean
    Public IsRestoreInProgress As Boolean
    ''' <summary>
    ''' Start and end of the current backup, from which UpdateLastBackupTakenTime works out the
    ''' duration.
    ''' </summary>
    Public BeginTime As Date
    Public EndTime As Date
    Public AppPath As String
    ''' <summary>
    ''' Compared with the exact text "Full Backup" by DeleteLog and UpdateLastBackupTakenTime; any
    ''' other value counts as a differential backup there.
    ''' </summary>
    Public BackupType As String
    ''' <summary>
    ''' Comma-separated full paths of the files produced by the latest backup; SetLastFullBackupPath
    ''' and SetLastDiffBackupPath copy it into the stored lists.
    ''' </summary>
    Public LastBackupFiles As String
    Public Mode As String
    ''' <summary>
    ''' Label set by CheckConnection or getSQLVersion, such as SQL2008; together with SQLEdition and
    ''' product_version it goes into the file names built by TakeOtherBackups.
    ''' </summary>
    Public SqlVersion As String
    Public SQLEdition As String
    Public product_version As String
    ''' <summary>
    ''' GetAuthorization reads this after its modal dialog closes.
    ''' </summary>
    Public Isauthorized As Boolean
    ''' <summary>
    ''' Flags for the kernel32 SetThreadExecutionState call. ES_CONTINUOUS is the high bit
    ''' 0x80000000, written as the negative Integer -2147483648 because the enum's base type is
    ''' signed.
    ''' </summary>
    Public Enum EXECUTION_STATE As Integer
        ES_SYSTEM_REQUIRED = 1
        ES_DISPLAY_REQUIRED = 2
        ES_CONTINUOUS = -2147483648
    End Enum
    Public IsAllThreadFinished As Boolean
    Public dateformat As String
    Public timeformat As String
    ''' <summary>
    ''' Win32 call used by toggleWakeUpTrigger; the state it sets belongs to the calling thread.
    ''' </summary>
    Private Declare Function SetThreadExecutionState Lib "kernel32" (ByVal esflags As EXECUTION_STATE) As EXECUTION_STATE
    ''' <summary>
    ''' Server name filled by ReadSettings from GetDataSource, with a fixed local named instance
    ''' used when that comes back empty.
    ''' </summary>
    Public DataSource As String

    '----------------------------Function Begin ----------------------------------------------------------

    'Function to call authorize form for Entering password
    Public Function GetAuthorization() As Boolean
        ' Clears the flag before the modal dialog so the answer reflects only this dialog: the
        ' function returns True only if Isauthorized is True after ShowDialog returns. The
        ' password box is blanked so an earlier entry is not shown again.
        Isauthorized = False
        FrmAuthorize.Txtpwd.Text = ""
        FrmAuthorize.ShowDialog()
        If Isauthorized Then
            Return True
        End If
        Return False
    End Function



    ''' <summary>
    ''' Renames the folder at path to Name, which must be a bare folder name, not a path, as
    ''' FileSystem.RenameDirectory requires. Any failure shows a message box and tries again once it
    ''' is dismissed; the loop ends only when a rename succeeds, so a lasting failure keeps the user
    ''' in the loop.
    ''' </summary>
    Public Sub RenameFolder(ByVal path As String, ByVal Name As String)
        Dim blnSuccess As Boolean = True
        Do
            blnSuccess = True
            Try

                FileIO.FileSystem.RenameDirectory(path, Name)

            Catch ex As Exception
                blnSuccess = False
                MsgBox("The backup file/path is currenlty in use." & vbCrLf & "Please close and try")

            End Try
        Loop Until blnSuccess = True
    End Sub


    ''' <summary>
    ''' Lets the user pick a backup folder. A folder below a drive root comes back as picked; a
    ''' drive root such as D:\ becomes D:\AutoBackup, created if absent, when setDefaultPath is
    ''' True, and stays the bare root otherwise. Cancelling, choosing a CD drive or any exception
    ''' gives "".
    ''' </summary>
    Public Function getPath(Optional ByVal ShowNewFolderOption As Boolean = True, Optional ByVal setDefaultPath As Boolean = True) As String
        Dim drvDest As DriveInfo
        Try
            Dim ofolderDlg As New FolderBrowserDialog
            ofolderDlg.RootFolder = Environment.SpecialFolder.MyComputer
            ofolderDlg.ShowNewFolderButton = ShowNewFolderOption
            If ofolderDlg.ShowDialog() = DialogResult.OK Then
                Dim selectedPath As String = Trim(ofolderDlg.SelectedPath)
                ' A blank selection falls out of every branch and the function returns Nothing.
                If selectedPath <> "" Then
                    ' The first three characters give the drive root, e.g. D:\ from D:\Bak\Daily.
                    ' A network path has no drive letter there, so DriveInfo throws and the catch
                    ' returns "".
                    drvDest = New DriveInfo(selectedPath.Substring(0, 3))
                    If drvDest.DriveType = DriveType.CDRom Then
                        MsgBox("Backup location cannot be on CD drive")
                        Return ""
                    ElseIf Trim(selectedPath).Length > 3 Then
                        Return selectedPath
                    Else
                        If setDefaultPath = True Then
                            ' The dialog reports a root as D:\ with its backslash, giving
                            ' D:\AutoBackup; the other branch covers a root reported without one.
                            If selectedPath.Contains("\") Then
                                selectedPath = selectedPath & "AutoBackup"
                            Else
                                selectedPath = selectedPath & "\AutoBackup"
                            End If
                            If Not FileIO.FileSystem.DirectoryExists(selectedPath) Then FileIO.FileSystem.CreateDirectory(selectedPath)
                        End If
                        Return selectedPath
                    End If
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            ' drvDest is only set once the drive root was parsed; a failure on a removable drive,
            ' such as creating AutoBackup on write-protected media, shows the read-only message.
            ' Every path through the catch returns "".
            If Not drvDest Is Nothing AndAlso drvDest.DriveType = DriveType.Removable Then
                MsgBox("Backup location cannot be on Read-only drives")
                Return ""
            End If
            Return ""
        End Try
    End Function

    'Procedure to create a new xml file ------ used in add log
    Public Sub CreateNewLogFile()
        ' Writes a fresh BackupLog.xml in AppPath holding only the XML declaration and an empty
        ' BACKUPLOG root, truncating any existing file. AddLog, CheckLogEntry and DeleteLog call
        ' it when the file is missing or has no lines, because XmlDocument.Load rejects an empty
        ' file. Failures are logged, not thrown.
        Try


            Dim xmlCreationstr As String
            xmlCreationstr = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?><BACKUPLOG></BACKUPLOG>"

            Using TextWriter As New StreamWriter(AppPath & "\BackupLog.xml", False)
                TextWriter.WriteLine(xmlCreationstr)
                TextWriter.Close()
            End Using
        Catch ex As Exception
            ErrorLogger("CreateNewLogFile", ex.Message & vbCrLf & ex.StackTrace)
        End Try
    End Sub

    'Procedure to insert backup details to the back-up log
    Public Sub AddLog(ByVal DateOn As Date, ByVal BackupType As String, ByVal BegTime As String, ByVal EndTime As String, ByVal PPath As String, ByVal SPath As String, ByVal Status1 As Boolean, ByVal status2 As Boolean, Optional ByVal Sch As String = "")
        ' Appends one TRAN entry to BackupLog.xml. The children are written in the fixed order
        ' DATE, TYPE, BEGINTIME, ENDTIME, PRIMARYPATH, SEC0NDARYPATH (spelt with a zero),
        ' FILESTATUS1, FILESTATUS2, SCHEDULE; CheckLogEntry finds them by position through
        ' NodeIndex, so that order and NodeIndex must change together.
        Try
            If FileIO.FileSystem.FileExists(AppPath + "\BackupLog.xml") = False Then
                CreateNewLogFile()
            End If

            Dim xmlFile As String
            Dim xmlDoc As System.Xml.XmlDocument

            Dim docFrag As System.Xml.XmlDocumentFragment
            Dim rootNode As System.Xml.XmlNode
            Dim content As String
            Dim fileLength As Integer

            fileLength = File.ReadAllLines(AppPath + "\BackupLog.xml").Length

            If fileLength = 0 Then
                CreateNewLogFile()
            End If

            xmlDoc = New System.Xml.XmlDocument
            xmlDoc.XmlResolver = Nothing

            xmlDoc.Load(AppPath + "\BackupLog.xml")

            xmlFile = Environment.NewLine

            ' The ID attribute repeats the date so CheckLogEntry can pick a day's entries with one
            ' XPath; several entries on one day share it. In a custom format the / stands for the
            ' culture's date separator, so a culture using dashes writes dashes, which DeleteLog
            ' turns back into slashes. Values are pasted in unescaped, so a & or < in a path makes
            ' the InnerXml assignment throw; Booleans appear as True or False.
            content = "<TRAN ID='" & DateOn.ToString("dd/MM/yyyy") & "'>" & _
                      "<DATE>" & DateOn.ToString("dd/MM/yyyy") & "</DATE>" & _
                      "<TYPE>" & BackupType & "</TYPE>" & _
                      "<BEGINTIME>" & BegTime & "</BEGINTIME>" & _
                      "<ENDTIME>" & EndTime & "</ENDTIME>" & _
                      "<PRIMARYPATH>" & PPath & "</PRIMARYPATH>" & _
                      "<SEC0NDARYPATH> " & SPath & " </SEC0NDARYPATH>" & _
                      "<FILESTATUS1>" & Status1 & "</FILESTATUS1>" & _
                      "<FILESTATUS2>" & status2 & "</FILESTATUS2>" & _
                      "<SCHEDULE>" & Sch & "</SCHEDULE>" & _
                      "</TRAN>"



            docFrag = xmlDoc.CreateDocumentFragment
            docFrag.InnerXml = content
            rootNode = xmlDoc.DocumentElement
            rootNode.AppendChild(docFrag)
            xmlDoc.Save(AppPath + "\BackupLog.xml")
        Catch ex As Exception
            ' Matching this exception text identifies an unreadable log: the file is deleted, this
            ' entry is dropped and the next call starts a fresh log. Any other failure is logged
            ' and rethrown.
            If ex.Message = "Root element is missing." Then
                File.Delete(AppPath + "\BackupLog.xml")
            Else
                WriteLog("Proc: AddLog" & vbCrLf & ex.Message)

                Throw ex


            End If


        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the log holds an entry dated CheckDate whose child at NodeIndex(Node)
    ''' equals Value and, when Schedule is given, whose SCHEDULE and DATE children match as well.
    ''' For example (today, "TYPE", "Full Backup", "S1") is True only if today has a full backup
    ''' entry for schedule S1. An unknown or empty Node returns False at once.
    ''' </summary>
    Public Function CheckLogEntry(ByVal CheckDate As Date, Optional ByVal Node As String = "", Optional ByVal Value As String = "", Optional ByVal Schedule As String = "") As Boolean

        ' Function to check Given ID alredy exists


        If FileIO.FileSystem.FileExists(AppPath + "\BackupLog.xml") = False Then
            CreateNewLogFile()
        End If

        Try
            If FileIO.FileSystem.FileExists(AppPath + "\BackupLog.xml") Then
                Dim xmlDoc As System.Xml.XmlDocument
                Dim xmlNodelist As System.Xml.XmlNodeList
                Dim isBackupDone As Boolean = False
                Dim NodeIndx As Integer
                Dim len As Integer

                len = File.ReadAllLines(AppPath + "\BackupLog.xml").Length

                If len = 0 Then
                    CreateNewLogFile()
                End If

                xmlDoc = New System.Xml.XmlDocument
                xmlDoc.XmlResolver = Nothing

                xmlDoc.Load(AppPath + "\BackupLog.xml")
                ' The date is formatted exactly as AddLog wrote the ID, so only entries written
                ' under the same date separator match. No match gives an empty list, the loop runs
                ' zero times and the result stays False.
                xmlNodelist = xmlDoc.SelectNodes("/BACKUPLOG/TRAN[@ID='" & CheckDate.ToString("dd/MM/yyyy") & "']")

                If xmlNodelist Is Nothing = True Then
                    Return False
                End If
                NodeIndx = NodeIndex(Node)
                If NodeIndx = -1 Then
                    Return False
                End If


                For i As Integer = 0 To xmlNodelist.Count - 1
                    ' Node is already known to be valid here, so this test fails only when Value
                    ' is empty, and then every pass leaves the result False.
                    If Node <> "" And Value <> "" Then
                        If Schedule <> "" Then
                            If xmlNodelist(i).ChildNodes(NodeIndx).InnerText = Value And xmlNodelist(i).ChildNodes(8).InnerText = Schedule And xmlNodelist(i).ChildNodes(0).InnerText = CheckDate.ToString("dd/MM/yyyy") Then
                                isBackupDone = True
                                Exit For
                            Else
                                isBackupDone = False
                            End If
                        Else
                            If xmlNodelist(i).ChildNodes(NodeIndx).InnerText = Value Then
                                isBackupDone = True
                                Exit For
                            Else
                                isBackupDone = False
                            End If
                        End If

                    Else
                        If xmlNodelist Is Nothing = False Then
                            isBackupDone = False
                        Else
                            isBackupDone = False
                        End If
                    End If
                Next

                Return isBackupDone
            End If

        Catch ex As Exception
            ' An unreadable log is deleted and the function ends without a Return, which yields
            ' False; other failures are logged and rethrown.
            If ex.Message = "Root element is missing." Then
                File.Delete(AppPath + "\BackupLog.xml")
            Else
                WriteLog("Proc: checkLogEntry" & vbCrLf & ex.Message)
                Throw ex
            End If
        End Try
    End Function
    'Procedure to set The Last Diff Backup Path
    Public Sub SetLastDiffBackupPath(ByVal PrmPath As String, ByVal SecPath As String)
        ' Records the latest differential backup: both folders, the primary file list from
        ' LastBackupFiles, and a secondary list made by keeping each file name after its last
        ' backslash and prefixing CurrentSecondaryPath. D:\Bak\Diff\Shop.bak,D:\Bak\Diff\Acc.bak
        ' with E:\Sec\ becomes E:\Sec\Shop.bak,E:\Sec\Acc.bak. The secondary list stays empty
        ' unless Sec_Bak_Enabled is True and CurrentSecondaryPath is set. SaveADBXML persists
        ' everything; errors are logged and rethrown.
        Try

            LastDiffBackuppathPrimary = PrmPath
            LastDiffBackuppathSecondary = SecPath
            LastDiffBackupFiles = LastBackupFiles
            Dim strfilesSecondary As String
            Dim strFileName As String
            Dim strFile As String
            strfilesSecondary = ""
            If Sec_Bak_Enabled = True And CurrentSecondaryPath <> "" Then

                For Each strFile In System.Text.RegularExpressions.Regex.Split(LastBackupFiles, ",")
                    strFileName = strFile.Substring(strFile.LastIndexOf("\") + 1)
                    If strfilesSecondary <> "" Then strfilesSecondary &= ","
                    strfilesSecondary &= CurrentSecondaryPath & strFileName
                Next
            End If

            LastDiffBackupFilesSecondary = strfilesSecondary
            SaveADBXML()
        Catch ex As Exception
            ErrorLogger("SetLastFullBackupPath", ex.Message)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Records a new full backup the same way, stamps LastFbTakenOn and empties all three
    ''' differential records, since differentials taken earlier do not belong to this full backup.
    ''' The secondary list is built whenever Sec_Bak_Enabled is True, even with an empty
    ''' CurrentSecondaryPath, which leaves bare file names; an empty LastBackupFiles splits into one
    ''' empty item, giving CurrentSecondaryPath alone.
    ''' </summary>
    Public Sub SetLastFullBackupPath(ByVal PrmPath As String, ByVal SecPath As String)
        Try

            LastPrmFullBackupPath = PrmPath
            LastSecFullBackupPath = SecPath
            LastFbTakenOn = Now
            LastFullBackupFiles = LastBackupFiles
            Dim strfilesSecondary As String
            Dim strFileName As String
            Dim strFile As String
            strfilesSecondary = ""
            If Sec_Bak_Enabled = True Then

                For Each strFile In System.Text.RegularExpressions.Regex.Split(LastBackupFiles, ",")
                    strFileName = strFile.Substring(strFile.LastIndexOf("\") + 1)
                    If strfilesSecondary <> "" Then strfilesSecondary &= ","
                    strfilesSecondary &= CurrentSecondaryPath & strFileName
                Next
            End If

            LastFullBackupFilesSecondary = strfilesSecondary
            LastDiffBackupFiles = ""
            LastDiffBackuppathPrimary = ""
            LastDiffBackuppathSecondary = ""
            SaveADBXML()
        Catch ex As Exception
            ErrorLogger("SetLastFullBackupPath", ex.Message)
            Throw ex
        End Try
    End Sub
    ' Function to Find the Index of a Node
    Public Function NodeIndex(ByVal Node As String) As Integer

        ' Maps a log element name to its position inside a TRAN entry, matching the order AddLog
        ' writes; anything else gives -1, which makes CheckLogEntry return False.
        Select Case Node

            Case "DATE"
                Return 0
            Case "TYPE"

                Return 1
            Case "BEGINTIME"

                Return 2
            Case "ENDTIME"
                Return 3
            Case "PRIMARYPATH"
                Return 4
            Case "SEC0NDARYPATH"
                Return 5
            Case "FILESTATUS1"
                Return 6
            Case "FILESTATUS2"
                Return 7
            Case "SCHEDULE"
                Return 8
            Case Else
                Return -1

        End Select

    End Function

    ''' <summary>
    ''' Loads the server name through GetDataSource. That function returns Nothing when decryption
    ''' throws, and VB compares Nothing as equal to "", so an empty result and a failure both fall
    ''' back to the default local instance.
    ''' </summary>
    Public Sub ReadSettings()
        Try
            DataSource = GetDataSource()
            If DataSource = "" Then DataSource = ".\solbenia"

        Catch ex As Exception
            ErrorLogger("Proc: GetdbList", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only after a full backup: removes BackupLog.xml entries whose DATE is more than
    ''' Delete_days days before today, then saves the file. With Delete_days 0 nothing is removed
    ''' but the file is still rewritten.
    ''' </summary>
    Public Sub DeleteLog(Optional ByVal count As Short = 3)
        Try
            If FileIO.FileSystem.FileExists(AppPath + "\BackupLog.xml") = False Then
                CreateNewLogFile()
            End If
            If FileIO.FileSystem.FileExists(AppPath + "\BackupLog.xml") = True Then
                If BackupType = "Full Backup" Then
                    Dim xmlDoc As System.Xml.XmlDocument

                    Dim len As Integer
                    len = File.ReadAllLines(AppPath + "\BackupLog.xml").Length

                    If len = 0 Then
                        CreateNewLogFile()
                    End If

                    xmlDoc = New System.Xml.XmlDocument
                    xmlDoc.XmlResolver = Nothing

                    xmlDoc.Load(AppPath + "\BackupLog.xml")
                    If Delete_days > 0 Then

                        ' Removing a child during For Each breaks the enumeration, so each removal
                        ' jumps to moveon1, which loops back and rescans from the first entry;
                        ' Exit Do is reached only after a full pass removes nothing. Dates with
                        ' dashes are rewritten with slashes, and that rewrite is saved too.
                        Do
                            For Each childnode As System.Xml.XmlNode In xmlDoc.DocumentElement.ChildNodes
                                Dim delDate As Date = Now.Date
                                Dim logdate As String
                                If childnode.ChildNodes(0).InnerText.ToString.ToString.Contains("-") Then
                                    childnode.ChildNodes(0).InnerText = childnode.ChildNodes(0).InnerText.Replace("-", "/")
                                End If

                                logdate = Format(delDate, "dd/MM/yyyy")

                                ' The cut-off is midnight today minus Delete_days with a strict
                                ' less-than: with 30, an entry dated 31 days ago goes and one
                                ' dated 30 days ago stays. The Nothing provider makes ParseExact
                                ' use the current culture.
                                If (Date.ParseExact(childnode.ChildNodes(0).InnerText, "dd/MM/yyyy", Nothing) < delDate.AddDays(-Delete_days)) Then

                                    xmlDoc.DocumentElement.RemoveChild(childnode)
                                    GoTo moveon1
                                End If
                            Next
                            Exit Do
moveon1:
                        Loop

                    End If
                    xmlDoc.Save(AppPath + "\BackupLog.xml")
                End If
            End If
        Catch ex As Exception
            ' Same handling as AddLog: an unreadable log is deleted, other errors are logged and
            ' rethrown.
            If ex.Message = "Root element is missing." Then
                File.Delete(AppPath + "\BackupLog.xml")
            Else
                ErrorLogger("DeleteLog", ex.Message)
                Throw ex
            End If
        End Try
    End Sub



    'Procedure to delete bak files after auto backup

    Public Sub DelBackup(ByVal Path As String)

        ' Deletes .bak files anywhere under Path, subfolders included, whose creation time is more
        ' than Delete_days days back; with 7, a file created 8 days earlier goes and one created 7
        ' days earlier stays. Delete_days 0 keeps everything and a missing folder does nothing.
        ' The first error is logged and ends the sweep, leaving later files untouched.
        Try

            If FileIO.FileSystem.DirectoryExists(Path) Then

                Dim fInfo As System.IO.FileInfo
                Dim fioPermTemp As FileIOPermission = New FileIOPermission(FileIOPermissionAccess.AllAccess, Path)
                Dim str As String()
                Dim CreationDate As Date

                str = Directory.GetFiles(Path, "*.bak", SearchOption.AllDirectories)
                For i As Integer = 0 To str.Length - 1

                    fInfo = New System.IO.FileInfo(str.GetValue(i))
                    CreationDate = fInfo.CreationTime

                    If Delete_days > 0 AndAlso DateDiff(DateInterval.Day, CreationDate, Now) > Delete_days Then
                        File.Delete(str.GetValue(i))
                    End If
                Next

            End If

        Catch ex As Exception
            ErrorLogger("Delbackup", ex.Message)
            Exit Sub
        End Try

    End Sub


    'Procedure for writing restore information to a text file
    Public Sub WriteRestoreInfo()
        ' Rewrites RestoreInfo.txt with the folders of the last full backup and, when
        ' differentials are enabled, the last differential backup. The secondary full folder is
        ' listed only when Sec_Bak_Enabled is True. Failures raise an alert and are logged.
        Dim writer As System.IO.StreamWriter
        Try
            If FileIO.FileSystem.FileExists(AppPath + "\RestoreInfo.txt") Then
                FileIO.FileSystem.DeleteFile(AppPath + "\RestoreInfo.txt")
            End If

            writer = New System.IO.StreamWriter(AppPath + "\RestoreInfo.txt", False)
            writer.WriteLine("-------- Restore Information -------------------------")
            writer.WriteLine("-------- Full Backup Details -------------------------")
            writer.WriteLine("Primary Location   : " & LastPrmFullBackupPath)
            If Sec_Bak_Enabled = True And LastSecFullBackupPath <> "" Then
                writer.WriteLine("Secondary Location : " & LastSecFullBackupPath)
            End If
            If DiffBackupEnabled = True Then
                writer.WriteLine("-------- Diffrential Backup Details ------------------")
                If LastDiffBackuppathPrimary = "" And LastDiffBackuppathSecondary = "" Then
                    writer.WriteLine("No differential backup found")
                Else
                    If LastDiffBackuppathPrimary <> "" Then
                        writer.WriteLine("Primary Location   : " & LastDiffBackuppathPrimary)
                    End If
                    If LastDiffBackuppathSecondary <> "" Then
                        writer.WriteLine("Secondary Location : " & LastDiffBackuppathSecondary)
                    End If
                End If

            End If

            writer.Close()
        Catch ex As Exception
            ShowAlert("Failed to write in to auto backup restore info log file...")
            ErrorLogger("WriteRestoreInfo", ex.Message)
        End Try

    End Sub

    'Procedure to browse "RestoreInfo.txt" file
    Public Sub BrowseRestoreInfo()
        ' Opens a copy in AppPath\Temp with the shell's default viewer rather than the original,
        ' so the viewer does not hold RestoreInfo.txt open while WriteRestoreInfo deletes and
        ' rewrites it.
        Try
            If FileIO.FileSystem.FileExists(AppPath + "\RestoreInfo.txt") Then
                FileIO.FileSystem.CopyFile(AppPath + "\RestoreInfo.txt", AppPath + "\Temp\RestoreInfo.txt", True)
                If FileIO.FileSystem.FileExists(AppPath + "\Temp\RestoreInfo.txt") Then
                    Process.Start(AppPath + "\Temp\RestoreInfo.txt")
                End If
            Else
                ShowAlert("Sorry! there is no restore information available in the system..." & vbCrLf & "Note: auto back should run atleast one time.")
            End If
        Catch ex As Exception
            ErrorLogger("BrowseRestoreInfo", ex.Message)
        End Try
    End Sub

    'Procedure for writing the log of backup history
    Public Sub WriteLog(ByVal msg As String, Optional ByVal Formatter As Boolean = False, Optional ByVal fileName As String = "ADB.log")
        ' Appends one line to AppPath\ADB_logs\fileName, creating the folder first. With Formatter
        ' False the line gets a time prefix; the framed loggers pass True because their text
        ' already carries a timestamp. A failure raises an alert instead of propagating, so
        ' logging does not interrupt the caller.
        Try
            System.IO.Directory.CreateDirectory(AppPath & "\ADB_logs")
            Dim logFile As New StreamWriter(AppPath & "\ADB_logs\" & fileName, True)
            If Formatter Then
                logFile.WriteLine(msg)
            Else
                logFile.WriteLine(Now.ToString("dd/MM/yyy hh:mm:ss tt") + " :: " + msg)
            End If
            logFile.Close()
        Catch ex As Exception
            ShowAlert("Writing to backup history log ::" + vbCrLf + ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, rather than shortens, each file directly in FilePath larger than MaxFileSizeInMB,
    ''' measured in 1024×1024-byte units: with 5, a 5,767,168-byte file (5.5) goes. Per-file errors
    ''' are ignored, but a missing folder throws from GetFiles to the caller.
    ''' </summary>
    Public Sub Truncate_file(ByVal FilePath As String, ByVal MaxFileSizeInMB As Integer)
        For Each fl As String In Directory.GetFiles(FilePath)
            Try
                Dim fi As System.IO.FileInfo = New System.IO.FileInfo(fl)
                If fi.Exists Then
                    If fi.Length / 1024 / 1024 > MaxFileSizeInMB Then
                        System.IO.File.Delete(fl)
                    End If
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sets the alert window's baseline look. ShowAlert overrides the close behaviour and caption
    ''' colour on each call, so these act as starting values only.
    ''' </summary>
    Public Sub Initialize_alert()
        Alerter.Style = DesktopAlertStyle.Office2007
        Alerter.ImageSize = New Size(0, 0)
        Alerter.CaptionAreaImageSize = New Size(0, 0)
        Alerter.MultipleWindowDisplayStyle = MultipleWindowDisplayStyle.Cascaded
        Alerter.AutoCloseDelay = 7000 'Delay hides the Alert after this delay show in ms
        Alerter.AnimationSpeed = AnimationSpeed.Fast
        Alerter.AutoClose = DefaultableBoolean.True    'Close the alert after a delay
        Alerter.AllowMove = DefaultableBoolean.False
        Alerter.AnimationScrollDirectionAutoClose = AnimationScrollDirection.LeftToRight
        Alerter.AnimationScrollDirectionShow = AnimationScrollDirection.LeftToRight
        Alerter.CaptionAreaAppearance.BackColor = Color.Aqua
        Alerter.CaptionAppearance.FontData.SizeInPoints = 10
        Alerter.TextAppearance.FontData.SizeInPoints = 9
        Alerter.Opacity = 0.9
    End Sub

    ''' <summary>
    ''' Shows a desktop alert. Alrt_Auto_close False pins it and turns auto-close off; True turns
    ''' auto-close back on with a 5000 ms delay, shorter than Initialize_alert's 7000. cap_color_red
    ''' switches the caption area to red at 15 points, otherwise it returns to aqua at 9 points.
    ''' DoEvents lets pending window messages run before the alert appears.
    ''' </summary>
    Public Sub ShowAlert(ByVal msg As String, Optional ByVal Caption As String = "Database Backup", Optional ByVal Alrt_Auto_close As Boolean = True, Optional ByVal cap_color_red As Boolean = False)
        showInfo.Caption = Caption
        showInfo.Text = msg


        If Alrt_Auto_close = False Then
            showInfo.Pinned = True
            Alerter.AutoClose = DefaultableBoolean.False
        Else
            showInfo.Pinned = False
            Alerter.AutoClose = DefaultableBoolean.True
            Alerter.AutoCloseDelay = 5000
        End If
        If cap_color_red = True Then
            Alerter.CaptionAreaAppearance.BackColor = Color.Red
            Alerter.CaptionAreaAppearance.FontData.SizeInPoints = 15
        Else
            Alerter.CaptionAreaAppearance.BackColor = Color.Aqua
            Alerter.CaptionAreaAppearance.FontData.SizeInPoints = 9
        End If


        Application.DoEvents()
        Alerter.Show(showInfo)
    End Sub

    'last full back checking with current databases
    Public Function CheckLastFullBackup() As Boolean
        ' Decides whether the last full backup still matches the databases, returning False at the
        ' first failed test. The newest full (type D) backup set of each listed database must be
        ' named RAFB plus that name, compared in upper case, so Shop needs RAFBSHOP. The newest
        ' restore id must equal LastRestoreId. The last primary full folder must exist and hold at
        ' least one top-level file per database.
        Dim cn As New SqlClient.SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
        Dim ad As New SqlClient.SqlDataAdapter
        Dim cmd As New SqlClient.SqlCommand
        Dim Striop, strdatabase() As String
        Dim ErrCount As Integer
        Dim valid As Boolean = True

        ' Static, so the retry count survives the GoTo loop; handleSqlException raises it and this
        ' function resets it when it gives up.
        Static count As Integer

        'check connection
repeat:
        Try
            cn.Open()

        Catch ex As SqlClient.SqlException
            If handleSqlException(ex, count) = True Then
                GoTo repeat
            Else
                ErrorLogger("CheckConnection", ex.Message)
                count = 0
                Return False
            End If
        Catch ex As Exception
            ' A non-SQL error while opening is only logged and execution goes on with the
            ' connection closed; SqlDataAdapter.Fill opens and closes a closed connection by
            ' itself, so the queries can still run.
            ErrorLogger("CheckLastFullBackup", ex.Message)
        End Try

        cmd.Connection = cn
        ad.SelectCommand = cmd
        Striop = DBList
        Striop = Striop.Replace("'", "") 'removing all spl characters
        strdatabase = Striop.Split(",") ' spilting all database names
        Dim tmp As String
        Dim tbl As DataTable
        ' 'Shop','Acc' becomes the names Shop and Acc, and ErrCount ends up equal to the number of
        ' names. An empty DBList yields one empty name, whose query finds no rows and returns
        ' False.
        For Each tmp In strdatabase   'checking for each database name
            ErrCount += 1
            cmd.CommandText = "SELECT top 1 msdb.dbo.backupset.name " & _
                "FROM msdb.dbo.backupmediafamily INNER JOIN msdb.dbo.backupset ON msdb.dbo.backupmediafamily.media_set_id = msdb.dbo.backupset.media_set_id WHERE  Database_name = @dbname and type='D' " & _
            " ORDER BY msdb.dbo.backupset.backup_set_id desc"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@dbname", tmp)
            tbl = New DataTable()
            ad.Fill(tbl)
            If tbl.Rows.Count > 0 Then
                If Not IsDBNull(tbl(0)(0)) Then ' matching last backup name
                    If tbl(0)(0).ToString.ToUpper = "RAFB" + tmp.ToUpper Then
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Next
        'last backup restore check
        cmd.CommandText = "Select Max(restore_history_id) from msdb.dbo.restorehistory where destination_database_name in (" & DBList & ")"
        Dim tblRest As DataTable
        tblRest = New DataTable
        Try
            ad.Fill(tblRest)
            If tblRest.Rows.Count > 0 Then
                ' MAX always returns one row; with no restore history its value is NULL, which
                ' Convert.ToString turns into "", matching a LastRestoreId stored while there was
                ' no history.
                If Convert.ToString(tblRest(0)(0)) <> LastRestoreId Then

                    CautionLogger("Database restoration found", "Database has been restored after the full back has been taken." & " Suggested to take full backup")
                    Return False
                End If
            End If

        Finally
            tblRest.Dispose()
        End Try

        'last backup file checking
        If LastPrmFullBackupPath <> "" Then
            If FileIO.FileSystem.DirectoryExists(LastPrmFullBackupPath) Then
                If FileIO.FileSystem.GetFiles(LastPrmFullBackupPath, FileIO.SearchOption.SearchTopLevelOnly, "*.*").Count < ErrCount Then ''Checking the count of files in the last full backup path against the number of databases
                    CautionLogger("Last full backup files were missing", "Files not found in the following path: " & vbCrLf & LastPrmFullBackupPath & "Raise full backup")
                    Return False
                End If
            Else
                Return False
            End If
        End If
        Return True
    End Function

    'Procedure to display error messages
    Public Sub ShowError(ByVal exception As String, Optional ByVal Errno As Short = 0, Optional ByVal msg As String = "", Optional ByVal endApp As Boolean = True)
        ' Builds the message (error 3202 gets a disk-space text, other numbers use msg) and passes
        ' it to showAlert.exe beside the executable when that file exists. With endApp True, the
        ' default, End then stops the whole process, so a caller never regains control after a
        ' default call; the Return False after such calls in CheckConnection runs only with endApp
        ' False.
        Dim m As String

        If Errno = 3202 Then ''Checking error occured while the backup is processing
            m = "There is no enough disk space on the specified location." & vbCrLf & "Please make room for the backup and then start"

        ElseIf Errno = 102 Then ''checking any sql issues in the error message
            m = msg
        Else
            m = msg
        End If
        Dim exeDir As String = My.Application.Info.DirectoryPath
        If System.IO.File.Exists(exeDir & "\showAlert.exe") = True Then
            Dim str As String
            ' The command line quotes the executable and the message as separate arguments, then
            ' appends DatabaseBackup and 1 1.
            str = """" & exeDir & "\showAlert.exe"" """ & "Error occurred!. " & vbCrLf & m & """" & """ "" DatabaseBackup ""  1 1"
            Shell(str)
        End If
        If endApp = True Then
            End
        End If

    End Sub



    ''' <summary>
    ''' Wraps the description in an 80-character frame of asterisks with a dashed separator, stamps
    ''' it with the date, time and procedure name, and writes it raw through WriteLog to filename,
    ''' ADB.log by default. Configtracker frames with # and CautionLogger with ~, so the three kinds
    ''' of entry stand apart in one file.
    ''' </summary>
    Public Sub ErrorLogger(ByVal ProcName As String, ByVal Decription As String, Optional ByVal filename As String = "ADB.log")
        Dim msg As String

        msg = StrDup(80, "*") & vbCrLf
        msg = msg & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Error " & ProcName & vbCrLf
        msg = msg & StrDup(80, "-") & vbCrLf
        msg = msg & "Description : " & Decription & vbCrLf
        msg = msg & StrDup(80, "*") & vbCrLf

        WriteLog(msg, True, filename)
    End Sub

    ''' <summary>
    ''' Frames the collected configuration-change notes with a timestamp and writes them to ADB.log;
    ''' SaveADBXML calls it after each successful save.
    ''' </summary>
    Public Sub Configtracker(ByVal Changes As String)
        Dim msg As String

        msg = StrDup(80, "#") & vbCrLf
        msg = msg & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Configuration Changes" & vbCrLf
        msg = msg & StrDup(80, "-") & vbCrLf
        msg = msg & Changes & vbCrLf
        msg = msg & StrDup(80, "#") & vbCrLf

        WriteLog(msg, True)
    End Sub


    ''' <summary>
    ''' The suggested action is written inside angle brackets; the entry always goes to ADB.log.
    ''' </summary>
    Public Sub CautionLogger(ByVal Caution As String, ByVal action As String)
        Dim msg As String

        msg = StrDup(80, "~") & vbCrLf
        msg = msg & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Caution" & vbCrLf
        msg = msg & StrDup(80, "-") & vbCrLf
        msg = msg & "Caution : " & Caution & vbCrLf
        msg = msg & "Action : " & "<" & action & ">" & vbCrLf
        msg = msg & StrDup(80, "~") & vbCrLf

        WriteLog(msg, True)
    End Sub


    'Procedure to check connection
    Public Function CheckConnection() As Boolean

        ' Opens master and fills SqlVersion, SQLEdition and product_version, then checks that
        ' every listed database plus master and msdb exists, is not single-user, is not read-only
        ' and is online. Returns True only when all pass. Missing databases set errorInfo and
        ' return False; a bad state is logged and handed to ShowError, which ends the application.
        ' Transient SQL errors retry through handleSqlException; other errors also end in
        ' ShowError.
        Dim errormsg As String
        errormsg = ""
        Dim sqlcn As New SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
        Static count As Integer
        Dim da As SqlDataAdapter
        Dim tbl, tbl1 As DataTable
        Dim cmd As SqlCommand

repeat:
        Try
            sqlcn.Open()
            da = New SqlDataAdapter
            cmd = New SqlCommand
            da.SelectCommand = cmd
            cmd.Connection = sqlcn
            tbl = New DataTable
            Try
                cmd.CommandText = "select serverproperty('productversion')"
                da.Fill(tbl)
                If tbl.Rows.Count > 0 Then
                    SqlVersion = Trim(tbl.Rows(0)(0))
                    If SqlVersion <> "" Then
                        ' The major number picks the label: 8 gives SQL2000, 9 SQL2005, 11 to 14
                        ' SQL2012 to SQL2017. For 10 the first four characters decide, so
                        ' 10.50.1600.1 gives SQLR2 and 10.0.1600.22 gives SQL2008. Other majors
                        ' stay as bare digits, for example 15.
                        SqlVersion = SqlVersion.Substring(0, SqlVersion.IndexOf("."))
                        If SqlVersion = "8" Then
                            SqlVersion = "SQL2000"
                        ElseIf SqlVersion = "9" Then
                            SqlVersion = "SQL2005"
                        ElseIf SqlVersion = "10" Then
                            SqlVersion = Trim(tbl.Rows(0)(0))
                            SqlVersion = SqlVersion.Substring(0, 4)
                            If SqlVersion = "10.50" Then
                                SqlVersion = "SQLR2"
                            Else
                                SqlVersion = "SQL2008"
                            End If
                        ElseIf SqlVersion = "11" Then
                            SqlVersion = "SQL2012"
                        ElseIf SqlVersion = "12" Then
                            SqlVersion = "SQL2014"
                        ElseIf SqlVersion = "13" Then
                            SqlVersion = "SQL2016"
                        ElseIf SqlVersion = "14" Then
                            SqlVersion = "SQL2017"
                        End If
                    End If
                End If
            Finally
                If tbl Is Nothing = False Then
                    tbl.Dispose()
                End If
            End Try

            ' Keeps the edition text up to the first '(' and the next line drops the word edition
            ' in lower case, so Express Edition (64-bit) becomes express.
            SQLEdition = masterCon.GetValueFromTbl("select substring(convert(varchar(50),serverproperty('edition')),0, case when CHARINDEX('(',convert(varchar(50),serverproperty('edition'))) = 0 then len(convert(varchar(50),serverproperty('edition'))) + 1 else CHARINDEX('(',convert(varchar(50),serverproperty('edition'))) end)", True)

            SQLEdition = Trim(Replace(SQLEdition.ToLower, " Edition".ToLower, ""))

            ' Reads msm_rcver from the default row of med_shop_mast in the main database, then
            ' lowers it and removes dots, so 7.0.12 becomes 7012. MainDBname is bracket-quoted
            ' with ] doubled.
            product_version = masterCon.GetValueFromTbl("select top 1 msm_rcver from [" + If(MainDBname, "").Replace("]", "]]") + "]..med_shop_mast where msm_default = 1 order by msm_default", True)

            product_version = Trim(Replace(product_version.ToLower, ".", ""))
            ' An empty database list cannot pass the later checks, so ShowError ends the
            ' application here.
            If Trim(DBList) = "" Then
                ShowError("", 0, "Checking database status failed." & _
                          "This may happened due To database list empty." & _
                          "Click Exit And restart the application", True)

            End If

            errorInfo = ""
            tbl1 = New DataTable
            Try
                cmd.CommandText = "select user_access,is_read_only,state,name from sys.databases where name in(" + DBList + ",'master','msdb')"
                da.Fill(tbl1)

                Dim tmpDBList() As String = DBList.Split(","c)
                Dim noOfDBToProces As Integer = tmpDBList.Length

                ' sys.databases returns one row per existing name, so the count must be the list
                ' length plus master and msdb: with 'Shop','Acc' it must be 4. A missing database,
                ' or a name listed twice, breaks the equality.
                If tbl1.Rows.Count <> noOfDBToProces + 2 Then
                    errorInfo = "Unable to access one or more databases"

                    Return False
                End If

                If tbl1.Rows.Count > 0 Then ''checking multi user mode,read only state and accessible state
                    For Each row As Object In tbl1.Rows
                        ' user_access 0 is multi-user and 2 restricted, and both are accepted;
                        ' only 1, single-user, stops the check. state 0 is online, and any other
                        ' value stops it with the matching state name. Exit Try leaves the inner
                        ' Try through its Finally.
                        If Val(Convert.ToString(row(0))) <> 0 And Val(Convert.ToString(row(0))) <> 2 Then
                            errormsg = "Database " & Convert.ToString(row("name")) & " is in " & IIf(Val(Convert.ToString(row(0))) = 1, "Single ", "Restricted ") & "user mode, Unable to continue."
                            Exit Try
                        ElseIf row("is_read_only") = True Then
                            errormsg = "Database " & Convert.ToString(row("name")) & " is in Read only mode, Unable to continue."
                            Exit Try
                        ElseIf Val(row("State")) <> 0 Then
                            Dim state As String = ""

                            Select Case Val(row("State"))
                                Case 1
                                    state = "Restoring"
                                Case 2
                                    state = "Recovering"
                                Case 3
                                    state = "Recovery pending"
                                Case 4
                                    state = "Suspect"
                                Case 5
                                    state = "Emergency"
                                Case 6
                                    state = "Offline"
                            End Select
                            errormsg = "Database " & Convert.ToString(row("name")) & " is in " & state & " state, Unable to continue."
                            Exit Try
                        End If
                    Next
                End If

            Finally
                If tbl1 Is Nothing = False Then
                    tbl1.Dispose()
                End If
            End Try
            If errormsg <> "" Then
                CautionLogger("Database status checking failed", errormsg)
                ShowError("", 0, errormsg, True)
                Return False
            End If

            Return True
        Catch ex As SqlException
            ' On a retriable error control jumps back to repeat and Open runs again on the same
            ' connection object.
            If handleSqlException(ex, count) = True Then
                GoTo repeat
            Else
                ErrorLogger("CheckConnection", ex.Message)
                count = 0
                Return False
            End If
        Catch exp As Exception
            ErrorLogger("CheckConnection", exp.Message)
            ShowError(exp.Message, 0, "Connection to server failed", True)
            Return False
        Finally
            If sqlcn.State = ConnectionState.Open Then
                sqlcn.Close()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Applies one fixed read-only style to an UltraGrid: flat look, row selection on click, no
    ''' column moving, no row selectors, bold centred headers and Verdana 9 cells on band 0.
    ''' IsFilter adds a filter row and forbids deletion, Issorting makes a header click sort by one
    ''' column, IsRowAlternateColor shades alternate rows. Band 0 must already exist, and the final
    ''' auto-resize fits columns to the rows visible at that moment.
    ''' </summary>
    Public Sub FormatGridLayout(ByVal grd As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal IsFilter As Boolean, ByVal Issorting As Boolean, ByVal IsRowAlternateColor As Boolean)
        Try
            grd.UseOsThemes = DefaultableBoolean.False
            grd.ContextMenu = New ContextMenu
            grd.UseFlatMode = DefaultableBoolean.True
            grd.DisplayLayout.ViewStyle = UltraWinGrid.ViewStyle.MultiBand
            grd.DisplayLayout.GroupByBox.Hidden = True
            grd.DisplayLayout.Bands(0).Override.AllowUpdate = DefaultableBoolean.False
            With grd.DisplayLayout
                .Appearance.BackColor = Color.White
                .Scrollbars = UltraWinGrid.Scrollbars.Both
                .AutoFitStyle = UltraWinGrid.AutoFitStyle.None
                .Override.RowSizing = UltraWinGrid.RowSizing.AutoFree
                .Override.CellClickAction = UltraWinGrid.CellClickAction.RowSelect
                .CaptionVisible = DefaultableBoolean.False

                .Bands(0).Override.WrapHeaderText = DefaultableBoolean.False
                .Bands(0).ColHeaderLines = 1
                .Bands(0).Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
                .Bands(0).Override.HeaderAppearance.BackColor = Color.White
                .Bands(0).Override.HeaderAppearance.ForeColor = Color.Black
                .Bands(0).Override.HeaderAppearance.FontData.Bold = DefaultableBoolean.True
                If Issorting Then
                    .Bands(0).Override.HeaderClickAction = UltraWinGrid.HeaderClickAction.SortSingle
                Else
                    .Bands(0).Override.HeaderClickAction = UltraWinGrid.HeaderClickAction.Select
                End If
                If IsFilter Then
                    .Override.AllowRowFiltering = DefaultableBoolean.True
                    .Override.FilterUIType = UltraWinGrid.FilterUIType.FilterRow
                    .Override.AllowDelete = DefaultableBoolean.False
                End If
                .Override.AllowColMoving = UltraWinGrid.AllowColMoving.NotAllowed
                .Override.RowSelectorHeaderStyle = UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .Override.RowSelectors = DefaultableBoolean.False
                .Override.RowSelectorAppearance.BackColor = Color.White
                .Override.RowSelectorHeaderAppearance.BackColor = Color.White
                .Override.FilterRowSelectorAppearance.BackColor = Color.White
                .ScrollBounds = UltraWinGrid.ScrollBounds.ScrollToLastItem
                .ScrollStyle = UltraWinGrid.ScrollStyle.Immediate
                .MaxRowScrollRegions = 1
                .MaxColScrollRegions = 1
                .BorderStyle = UIElementBorderStyle.Rounded4Thick

                .Override.BorderStyleHeader = UIElementBorderStyle.None


                .Bands(0).Override.RowAppearance.BackColor = Color.White
                .Bands(0).Override.RowAppearance.ForeColor = Color.Black

                .Bands(0).Override.CellAppearance.FontData.Name = "Verdana"
                .Bands(0).Override.CellAppearance.FontData.SizeInPoints = 9
                .Bands(0).Override.CellAppearance.FontData.Bold = DefaultableBoolean.False
                .Bands(0).Override.FilterCellAppearance.BorderAlpha = Alpha.Default
                .Bands(0).Override.FilterCellAppearance.BorderColor = Color.Black

                .Override.ActiveRowAppearance.BackColor = Color.LightGray
                .Override.ActiveRowAppearance.ForeColor = Color.Black
                .Override.ActiveCellAppearance.BackColor = Color.White
                .Override.ActiveCellAppearance.ForeColor = Color.Black
                .Override.ActiveCellAppearance.BorderColor = Color.LightSteelBlue
                If IsRowAlternateColor Then
                    .Override.RowAlternateAppearance.BackColor = Color.WhiteSmoke
                Else
                    .Override.RowAlternateAppearance.BackColor = Color.Empty
                End If
                .PerformAutoResizeColumns(False, Infragistics.Win.UltraWinGrid.PerformAutoSizeType.VisibleRows)
            End With
        Catch ex As Exception
            ErrorLogger("FormatGridLayout", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Registers the executable under the current user's Run key, so Windows starts it at logon
    ''' with the arguments START and Str_productName. The value name is built from the company name,
    ''' so repeated calls overwrite one entry; a missing Run key makes OpenSubKey return Nothing and
    ''' the error is logged.
    ''' </summary>
    Public Sub AddToStartUp()
        Try
            Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Run", True).SetValue(modApplicationPropertyInit_dotNet.objAP.pAPP_CompanyName & "_Auto_Database_Backup", """" & Application.ExecutablePath & """" & " " & "START " & Str_productName)
        Catch ex As Exception
            ErrorLogger("AddToStartUp", ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Terminates the processes named in the children of the first KillApps node, skipping blank
    ''' entries. Each entry has its own Try, so one failure is logged and the remaining entries
    ''' still run.
    ''' </summary>
    Public Sub KillApps()
        Try
            Dim childnode As System.Xml.XmlNode
            Dim xmlnodelist As System.Xml.XmlNodeList
            Dim err_msg As String

            xmlnodelist = config_xml.SelectNodes("/dbbackup/KillApps")
            For Each childnode In xmlnodelist.Item(0).ChildNodes
                If Trim(childnode.InnerText) <> "" Then
                    Try
                        ' Listing AlreLinRPOS.exe also ends REPOS.exe, before the listed process
                        ' itself.
                        If childnode.InnerText = "AlreLinRPOS.exe" Then
                            FileKill("REPOS.exe")
                        End If
                        FileKill(childnode.InnerText)
                    Catch ex As Exception
                        err_msg = "Error while terminating " & childnode.InnerText & "." & vbCrLf & ex.Message
                        ErrorLogger("KillApps", err_msg)
                    End Try
                End If
            Next
        Catch ex As Exception
            ErrorLogger("Proc: GetdbList", ex.Message)
        End Try
    End Sub

    Public Sub FileKill(ByVal FileName As String)
        Try
            Dim objWMI As Object, p As Object, procName As Object
            Dim objProcessEnum As Object
            ' The name goes into a WQL string literal, so backslashes and single quotes are
            ' escaped: a'b.exe is sent as a\'b.exe. The query matches the exact image name, and
            ' each matching process is asked to terminate.
            procName = Replace(Replace(FileName, "\", "\\"), "'", "\'")
            objWMI = GetObject("Winmgmts:")
            objProcessEnum = objWMI.ExecQuery("Select * from Win32_Process Where Name ='" & procName & "'")
            For Each p In objProcessEnum
                Call p.Terminate()
            Next

            objWMI = Nothing
            objProcessEnum = Nothing
        Catch ex As Exception
            ErrorLogger("FileKill", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Switches FrmMenus between idle and busy. True resets the progress bar, re-enables the main
    ''' panel, hides the progress panel and sets the label text for the next run; False disables the
    ''' main panel, shows the progress panel and hides Panel1. DoEvents repaints at once.
    ''' </summary>
    Public Sub SetControlsInSchedule(ByVal MainPanelEnabled As Boolean, ByVal currentProcess As String)
        Try
            If MainPanelEnabled Then
                FrmMenus.ProgressBar1.Value = 0
                FrmMenus._mainPanel.Enabled = True
                FrmMenus._progressPanel.Visible = False
                If currentProcess = "Backup" Then
                    FrmMenus._lblShowProgress.Text = "Backing up your database.."
                Else
                    FrmMenus._lblShowProgress.Text = "Restoring your database.."
                End If
            Else
                FrmMenus._mainPanel.Enabled = False
                FrmMenus._progressPanel.Visible = True
                FrmMenus.Panel1.Visible = False
            End If

            Application.DoEvents()
        Catch ex As Exception
            ErrorLogger("SetControlsInSchedule", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shows Panel1 on FrmMenus while data_issue has any row with status Pending and hides it
    ''' otherwise; transient SQL errors retry through handleSqlException.
    ''' </summary>
    Public Sub displayErrorMsg()
        Static count As Integer

repeat:
        Try
            Dim vl = msdbCon.GetValueFromTbl("select count(id) from data_issue where sts = 'Pending'", True)
            If vl IsNot Nothing AndAlso vl > 0 Then
                FrmMenus.Panel1.Visible = True
            Else
                FrmMenus.Panel1.Visible = False
            End If
        Catch ex As SqlException
            If handleSqlException(ex, count) = True Then
                GoTo repeat
            Else
                ErrorLogger("CheckConnection", ex.Message)
                count = 0
            End If
        Catch exp As Exception
            WriteLog("displayErrorMsg proc-" & exp.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Both path checks report through CautionLogger and then ShowError, which ends the
    ''' application; an unexpected exception is only logged.
    ''' </summary>
    Public Sub CheckParentPath()
        Try
            Dim strPath As String = AppPath
            ' The executable folder must be named BINN; otherwise ShowError ends the application.
            ' The data folder is then looked for beside it: "C:\APP\BINN" maps to
            ' "C:\APP\DATABASE", or else to "C:\APP\DATA". Path splits the folder names, so the
            ' test holds on either path separator.
            If IO.Path.GetFileName(strPath).ToUpper <> "BINN" Then
                CautionLogger("CheckParentPath", "Invalid executing path : " & AppPath & vbCrLf & _
                     "This tool must be installed in the" & modApplicationPropertyInit_dotNet.objAP.pAPP_CompanyName & " base product application path")
                ShowError("", 0, "Invalid executing path : " & AppPath & vbCrLf & _
                     "This tool must be installed in the" & modApplicationPropertyInit_dotNet.objAP.pAPP_CompanyName & " base product application path")
            End If
            strPath = IO.Path.GetDirectoryName(strPath)
            Dim strDBpath As String = IO.Path.Combine(strPath, "DATABASE")
            If Not FileIO.FileSystem.DirectoryExists(strDBpath) Then
                strDBpath = IO.Path.Combine(strPath, "DATA")
                If Not FileIO.FileSystem.DirectoryExists(strDBpath) Then
                    CautionLogger("CheckParentPath", "Invalid executing path : " & AppPath & vbCrLf & _
                     "This tool must be installed in the" & modApplicationPropertyInit_dotNet.objAP.pAPP_CompanyName & " base product application path")
                    ShowError("", 0, "Invalid executing path : " & AppPath & vbCrLf & _
                     "This tool must be installed in the" & modApplicationPropertyInit_dotNet.objAP.pAPP_CompanyName & " base product application path")
                End If
            End If
        Catch ex As Exception
            ErrorLogger("CheckParentPath", ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Stores the current highest restore_history_id for the listed databases, or for all databases
    ''' when DBList is empty, as LastRestoreId and saves the configuration, giving
    ''' CheckLastFullBackup its baseline. No history gives "" through the NULL maximum. Transient
    ''' SQL errors retry; others are only logged.
    ''' </summary>
    Public Sub StoreLastRestoreHistoryID()
        Dim cn As New SqlClient.SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
        Dim da As SqlClient.SqlDataAdapter
        Dim cmd As SqlClient.SqlCommand
        Dim strrestore_ID As String = ""

        Static count As Integer
repeat:
        Try
            cn.Open()
            da = New SqlDataAdapter
            cmd = New SqlCommand
            da.SelectCommand = cmd
            cmd.Connection = cn
            If DBList <> "" Then

                cmd.CommandText = "select max(restore_history_id) from msdb.dbo.restorehistory where destination_database_name in (" & DBList & ")"
            Else
                cmd.CommandText = "select max(restore_history_id) from msdb.dbo.restorehistory "

            End If
            Dim tbl As New DataTable

            Try
                da.Fill(tbl)
                If tbl.Rows.Count > 0 Then strrestore_ID = Convert.ToString(tbl(0)(0))
            Finally
                tbl.Dispose()
            End Try


            LastRestoreId = strrestore_ID
            SaveADBXML()

        Catch ex As SqlException

            If handleSqlException(ex, count) = True Then
                GoTo repeat
            Else
                ErrorLogger("StoreLastRestoreHistoryID ", ex.Message)
                count = 0
            End If
        Catch ex2 As Exception
            CautionLogger("StoreLastRestoreHistoryID", ex2.Message)
        End Try

    End Sub


    ''' <summary>
    ''' Backs up each database named under the first OtherDB node to its own .bak in Path, which
    ''' must end with a separator because names are appended directly. Nothing happens unless
    ''' isGoSecureEnabled is 0 and IsOtherDbBackupEnabled exists and reads True.
    ''' </summary>
    Public Sub TakeOtherBackups(ByVal Path As String)


        Dim cn As SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Static count As Integer


        If isGoSecureEnabled = 0 Then
            cn = New SqlClient.SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
            Try
repeat:
                Try
                    cn.Open()

                    da = New SqlClient.SqlDataAdapter
                    cmd = New SqlClient.SqlCommand

                    cmd.Connection = cn
                    Dim childnode As System.Xml.XmlNode
                    Dim xmlnodelist As System.Xml.XmlNodeList

                    childnode = config_xml.SelectSingleNode("/dbbackup/IsOtherDbBackupEnabled")
                    ' Exit Sub inside this Try still runs the outer Finally, which closes the
                    ' connection.
                    If childnode Is Nothing Then Exit Sub
                    If Convert.ToBoolean(childnode.InnerText) = False Then Exit Sub

                    xmlnodelist = config_xml.SelectNodes("/dbbackup/OtherDB")
                    For Each childnode In xmlnodelist.Item(0).ChildNodes
                        If Trim(childnode.InnerText) <> "" Then

                            ' BACKUP DATABASE accepts variables for both the database name and the
                            ' disk, so both are passed as parameters. For database Acc with
                            ' SQL2008, express and 7012 at 10:30 PM the file is
                            ' Acc_SQL2008_express_7012_Full_Backup_dd_MM_yyyy_10_30_PM.bak with
                            ' the date filled in; hh is a 12-hour clock, hence the AM/PM suffix.
                            cmd.CommandText = " Backup Database @db TO DISK = @disk"
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@db", childnode.InnerText)
                            cmd.Parameters.AddWithValue("@disk", Path & childnode.InnerText & "_" & SqlVersion & _
                           "_" & SQLEdition & "_" & product_version & "_Full_Backup_" & Now.ToString("dd_MM_yyyy_hh_mm") & "_" & Now.ToString("tt") & ".bak")
                            ' 0 removes the command timeout, since a backup can run far longer
                            ' than the default 30 seconds.
                            cmd.CommandTimeout = 0
                            cmd.ExecuteNonQuery()
                            WriteLog("Backup DB : <" & childnode.InnerText & ">")
                        End If
                    Next
                Catch ex As SqlException
                    If handleSqlException(ex, count) = True Then
                        GoTo repeat
                    Else
                        ErrorLogger("TakeOtherBackups ", ex.Message)
                        count = 0
                    End If
                Catch exp As Exception
                    CautionLogger("TakeOtherBackups", exp.Message)
                End Try
            Finally
                If cn IsNot Nothing Then
                    If cn.State = ConnectionState.Open Then
                        cn.Close()
                    End If
                End If
            End Try
        Else
            WriteLog("GoSecure enabled so other database backup is being skipped", True)
        End If


    End Sub


    ''' <summary>
    ''' Free space on the drive holding path, in MiB: 5,368,709,120 free bytes give 5120. An empty
    ''' path or any error gives 0, which CheckSpaceAvailable reads as no check possible.
    ''' </summary>
    Public Function GetDiskSpace(ByVal path As String) As Double
        Dim mb As Double
        Try
            If path <> "" Then
                Dim dr As DriveInfo = New DriveInfo(System.IO.Path.GetPathRoot(path))
                mb = dr.AvailableFreeSpace / 1024 / 1024
                Return mb
            Else
                Return 0
            End If
        Catch ex As Exception
            ErrorLogger("Proc: GetDiskSpace ", ex.Message)
            Return 0
        End Try
    End Function

    'Function to check Space in Disk
    Public Function CheckSpaceAvailable(ByVal path) As String
        ' Returns a warning text when the drive for path has less free space than the listed
        ' databases' reserved size plus 10%, and "" otherwise; "" also comes back for an empty
        ' DBList, zero free space or any failure. With reserved totals of 2,048,000 KB (2000 MB)
        ' the need is 2200 MB, so 2100 MB free reports 2.05 GB available and 2.15 GB required.
        Static count As Integer
        Dim dbNames As String
        Dim dbname As String
        Dim dr As DriveInfo
        Dim usedSize As Double
        Dim DeviceSpace As Double
        Dim AvailableSpace As String
        Dim NeedSpace As String

        Try
            dbNames = DBList
            If dbNames = "" Then Return ""
            dbNames = dbNames.Replace("'", "")            'replacing extra quotes in db list
            DeviceSpace = GetDiskSpace(path)            'Getting drive free space
            If DeviceSpace = 0 Then Return ""           'return if free space is equal to zero
            usedSize = 0
            Using cn As New SqlClient.SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
                Dim da As SqlClient.SqlDataAdapter
                Dim cmd As SqlClient.SqlCommand
                Dim ds As DataSet
                Dim reserved As String

                ' Success resets count and leaves the loop; a transient SqlException runs the pass
                ' again, and any other SqlException is rethrown to the outer catch, which logs it
                ' and returns "".
                Do  '--- connecting database

                    Try
                        da = New SqlClient.SqlDataAdapter
                        cmd = New SqlClient.SqlCommand

                        da.SelectCommand = cmd
                        cmd.Connection = cn
                        If cn.State <> ConnectionState.Open Then cn.Open()

                        '-----taking sp_spaceused for getting used  space for each database

                        For Each dbname In dbNames.Split(",")
                            ' sp_spaceused runs in each database's context, with @updateusage
                            ' correcting the usage figures first. Its second result set carries
                            ' reserved as text such as 20480 KB, which becomes 20 MB here.
                            cmd.CommandText = "EXEC [" & dbname.Replace("]", "]]") & "]..sp_spaceused @updateusage = 'true'"
                            ds = New DataSet
                            da.Fill(ds)

                            If ds.Tables(1).Rows.Count > 0 Then
                                reserved = ds.Tables(1).Rows(0).Item("reserved")
                                reserved = reserved.Replace("KB", "")
                                reserved = reserved.Trim
                                usedSize = usedSize + (Val(reserved) / 1024)    ' getting all database size
                            End If
                        Next

                        count = 0
                        Exit Do
                    Catch ex As SqlException
                        If handleSqlException(ex, count) = False Then
                            ErrorLogger("Proc: CheckSpaceAvailable ", ex.Message)
                            Throw ex
                        End If
                    End Try

                Loop

                If DeviceSpace < usedSize + (usedSize * (10 / 100)) Then
                    dr = New DriveInfo(System.IO.Path.GetPathRoot(path))
                    If DeviceSpace > 1024 Then           'getting available space in gb,mb
                        AvailableSpace = Format(DeviceSpace / 1024, "0.00") & " GB"
                    Else
                        AvailableSpace = Format(DeviceSpace, "0.00") & " MB"
                    End If
                    If usedSize + (usedSize * (10 / 100)) > 1024 Then          'getting needed database space in mb,gb
                        NeedSpace = Format((usedSize + (usedSize * (10 / 100))) / 1024, "0.00") & " GB"
                    Else
                        NeedSpace = Format(usedSize + (usedSize * (10 / 100)), "0.00") & " MB"

                    End If

                    Return "There is no enough space on the disk " & dr.Name & vbCrLf & _
                          "Available free space: " & AvailableSpace & vbCrLf & _
                          "Minimum space required: " & NeedSpace

                Else
                    Return ""
                End If
            End Using
        Catch ex As Exception
            ErrorLogger("Proc: CheckSpaceAvailable ", ex.Message)

            Return ""

        End Try

    End Function


    ''' <summary>
    ''' For each .bak under FilePath, subfolders included, writes a .zip beside it with the same
    ''' base name (D:\Bak\Shop.bak gives D:\Bak\Shop.zip), replacing an older zip. CompressionMethod
    ''' None stores the data uncompressed, so the level setting has no effect, and Zip64 Always
    ''' allows archives past 4 GB. With DelBAKEnabled the .bak is removed after its zip is saved.
    ''' Errors are rethrown.
    ''' </summary>
    Public Sub zip(ByVal FilePath As String)
        Dim str As String()

        Try
            str = Directory.GetFiles(FilePath, "*.bak", SearchOption.AllDirectories)
            For i As Integer = 0 To str.Length - 1
                If File.Exists(Path.GetDirectoryName(str(i)) + "\" + Path.GetFileNameWithoutExtension(str(i)) + ".zip") Then
                    File.Delete(Path.GetDirectoryName(str(i)) + "\" + Path.GetFileNameWithoutExtension(str(i)) + ".zip")


                End If
                Using zipArchive As New ZipFile
                    With zipArchive
                        .CompressionLevel = Ionic.Zlib.CompressionLevel.Level6
                        .CompressionMethod = Ionic.Zip.CompressionMethod.None
                        .UseZip64WhenSaving = Ionic.Zip.Zip64Option.Always
                        .AddFile(str(i), "")
                        .Save(Path.GetDirectoryName(str(i)) + "\" + Path.GetFileNameWithoutExtension(str(i)) + ".zip")

                    End With
                End Using

                If DelBAKEnabled = True And File.Exists(str(i)) Then


                    File.Delete(str(i))

                End If


            Next
        Catch ex As Exception

            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Extracts the archive into its own folder unless a .BAK named like the zip already exists, in
    ''' which case it returns without extracting; Windows matches that path without regard to case.
    ''' The password is set so protected entries can be read.
    ''' </summary>
    Public Sub Unzip(ByVal FilePath As String)
        Try

            Using zip As ZipFile = ZipFile.Read(FilePath)
                zip.CompressionLevel = Ionic.Zlib.CompressionLevel.Level6
                zip.CompressionMethod = Ionic.Zip.CompressionMethod.None

                zip.Password = "ZIP_PASSWORD"
                If File.Exists(FilePath.Replace(".zip", ".BAK")) Then
                    Exit Sub
                End If
                zip.ExtractAll(Path.GetDirectoryName(FilePath))
            End Using


        Catch ex As Exception

            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' True only on the month's final day; DaysInMonth accounts for month length and leap years.
    ''' </summary>
    Public Function IsLastDayOfTheMonth() As Boolean
        Try
            If Now.Day = System.DateTime.DaysInMonth(Now.Year, Now.Month) Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ErrorLogger("Proc: CheckSpaceAvailable ", ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Copies the top-level files of CurrentPrimaryPath into MonthEndBackupLocation\year\month, the
    ''' month without padding (3 for March), creating the folder. Files already there are kept, so a
    ''' second run in the same month adds only new names. An empty or missing location does nothing;
    ''' errors are logged.
    ''' </summary>
    Public Sub CopyMonthEndBackup()
        Dim DestinationPath As String
        Try
            If MonthEndBackupLocation = "" Then
                Exit Sub
            End If
            If Not System.IO.Directory.Exists(MonthEndBackupLocation) Then
                Exit Sub
            End If
            DestinationPath = MonthEndBackupLocation & "\" & Now.Year & "\" & Now.Month
            If Not System.IO.Directory.Exists(DestinationPath) Then
                System.IO.Directory.CreateDirectory(DestinationPath)

            End If
            CopyDirectory(CurrentPrimaryPath, DestinationPath, False)


        Catch ex As Exception
            ErrorLogger("Proc: CopyMonthEndBackup", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the primary folder's top-level files into SecondaryPath, creating it and overwriting
    ''' same-named files. Any IOException is reported as a lack of space at FB_Sec_Loc; either kind
    ''' of error goes to ShowError, which ends the application.
    ''' </summary>
    Public Sub CopyToSecondaryDisk(ByVal primaryPath As String, ByVal SecondaryPath As String)
        Try

            If Not FileIO.FileSystem.DirectoryExists(SecondaryPath) Then FileIO.FileSystem.CreateDirectory(SecondaryPath)
            ShowAlert("File copy is in progress..", , True)
            CopyDirectory(primaryPath, SecondaryPath, True)

        Catch ex As IOException
            ErrorLogger("CopyToSecondaryDisk", ex.Message)
            ShowError(ex.Message, , "Error occured while processing backup request.There is no enough space in secondary backup location : " & FB_Sec_Loc)
        Catch ex As Exception
            ErrorLogger("CopyToSecondaryDisk", ex.Message)
            ShowError(ex.Message, , "Error occured while processing backup request")
        End Try

    End Sub
    ''' <summary>
    ''' Copies only the files directly in SourcePath, not its subfolders. The destination's parent
    ''' must exist; the destination itself is created when absent. Overwrite True replaces
    ''' same-named files, False skips them. A missing source throws DirectoryNotFoundException, and
    ''' every error is logged and rethrown.
    ''' </summary>
    Public Sub CopyDirectory(ByVal SourcePath As String, ByVal DestPath As String, Optional ByVal Overwrite As Boolean = False)


        Try
            Dim SourceDir As DirectoryInfo = New DirectoryInfo(SourcePath)
            Dim DestDir As DirectoryInfo = New DirectoryInfo(DestPath)
            Dim SourceFile As FileInfo

            ' the source directory must exist, otherwise throw an exception
            If SourceDir.Exists Then

                ' if destination SubDir's parent SubDir does not exist throw an exception
                If Not DestDir.Parent.Exists Then
                    Throw New DirectoryNotFoundException _
                        ("Destination directory does not exist: " _
                            & DestDir.Parent.FullName)
                End If

                If Not DestDir.Exists Then
                    DestDir.Create()
                End If

                ' copy all the files into the new destination
                For Each SourceFile In SourceDir.GetFiles
                    If Overwrite Then
                        SourceFile.CopyTo(System.IO.Path.Combine(DestDir.FullName, SourceFile.Name), True)
                    Else
                        If Not System.IO.File.Exists(System.IO.Path.Combine(DestDir.FullName, SourceFile.Name)) Then
                            SourceFile.CopyTo(System.IO.Path.Combine(DestDir.FullName, SourceFile.Name), False)
                        End If

                    End If

                Next
            Else
                Throw New DirectoryNotFoundException _
                    ("Source directory does not exist: " _
                        & SourceDir.FullName)
            End If
        Catch ex As Exception
            ErrorLogger("Copy Directory", ex.Message)
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Works out the backup duration from times of day only: EndTime and BeginTime are both reduced
    ''' to hh:mm:ss tt text and converted back to Date values sharing the same date part, then
    ''' subtracted. Begin 10:15:00 PM and end 10:45:30 PM give 30.5 minutes; the rounded absolute
    ''' value goes to LastFullBackupTime for Full Backup and to LastDiffBackupTime otherwise, and is
    ''' saved.
    ''' </summary>
    Public Sub UpdateLastBackupTakenTime()
        Try
            EndTime = Now.ToString("hh:mm:ss tt")
            Dim result As TimeSpan = EndTime.Subtract(BeginTime.ToString("hh:mm:ss tt"))

            If BackupType = "Full Backup" Then

                LastFullBackupTime = Math.Abs(Math.Round(result.TotalMinutes, 2)).ToString
            Else
                LastDiffBackupTime = Math.Abs(Math.Round(result.TotalMinutes, 2)).ToString
            End If
            SaveADBXML()
        Catch ex As Exception
            ErrorLogger("UpdateLastBackupTakenTime", ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the data source name from ModEncrypt.fndecript, or Nothing when that call throws;
    ''' ReadSettings treats both empty outcomes the same way.
    ''' </summary>
    Public Function GetDataSource() As String
        Dim source As String
        Try
            source = ModEncrypt.fndecript("datasourcename", "ENCRYPTION_KEY")

        Catch ex As Exception
            ErrorLogger("GetDataSource", ex.Message)
        End Try

        Return source
    End Function

    ''' <summary>
    ''' Registry.GetValue returns Nothing when the key does not exist and DefaultValue when only the
    ''' value is missing; errors are logged and give "". No return type is declared, so the result
    ''' is Object.
    ''' </summary>
    Public Function GetRegistryValue(ByVal path As String, ByRef KeyName As String, ByRef DefaultValue As String)
        Try

            Return Registry.GetValue(path, KeyName, DefaultValue)
        Catch ex As Exception

            WriteLog("Proc: GetRegistryValue " & vbCrLf & "Message: " & ex.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Registry.SetValue creates the key when needed and stores Keyvalue as a string; errors are
    ''' only logged.
    ''' </summary>
    Public Sub SetRegistryValue(ByVal path As String, ByRef KeyName As String, ByRef Keyvalue As String)
        Try

            Registry.SetValue(path, KeyName, Keyvalue)
        Catch ex As Exception
            WriteLog("Proc: SetRegistryValue " & vbCrLf & "Message: " & ex.Message)
        End Try

    End Sub

    Public Sub ClearPool(ByVal connection As SqlConnection)
    End Sub
    ''' <summary>
    ''' Returns this product's stored configuration XML from ADB_CONFIG, or "" on error; loading the
    ''' text into config_xml is left to the caller. The product name is embedded with quotes
    ''' doubled.
    ''' </summary>
    Public Function loadADBXML() As String
        WriteLog("Start loadadbxml")
        Dim cmdadb_config As SqlClient.SqlCommand
        Dim cnADB_CONFIG As SqlClient.SqlConnection

        Try

            Return masterCon.GetValueFromTbl("SELECT CONFIG FROM ADB_CONFIG where Productname='" & Replace(Str_productName, "'", "''") & "'", True)


        Catch exp As Exception
            ErrorLogger("loadADBXML", exp.Message)
            Return ""
        Finally

            cnADB_CONFIG = Nothing
            cmdadb_config = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Writes config_xml only when isDirty is set: the product's ADB_CONFIG row is deleted and a
    ''' new one inserted with the whole document. On success it clears isDirty, logs and empties the
    ''' change notes and returns True. It returns False on failure and also when there was nothing
    ''' to save.
    ''' </summary>
    Public Function SaveADBXML() As Boolean
        Dim cmdadb_config As SqlClient.SqlCommand
        Static count As Integer
        If isDirty = True Then
            cmdadb_config = New SqlClient.SqlCommand()
repeat:

            Try
                Dim cnADB_CONFIG As New SqlClient.SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
                ' Pooled connections are discarded before and after opening, so this save and
                ' later opens start from new physical connections.
                SqlConnection.ClearPool(cnADB_CONFIG)
                cnADB_CONFIG.Open()
                SqlConnection.ClearAllPools()
                cmdadb_config.Connection = cnADB_CONFIG
                cmdadb_config.Parameters.Clear()
                ' If turns a Nothing product name into "" so the parameter always has a value.
                cmdadb_config.Parameters.AddWithValue("@ProductName", If(Str_productName, ""))
                cmdadb_config.CommandText = "delete from ADB_CONFIG where ProductName=@ProductName"
                cmdadb_config.ExecuteNonQuery()
                ' @ProductName stays from the delete and @Config is added beside it for the
                ' insert.
                cmdadb_config.Parameters.AddWithValue("@Config", config_xml.OuterXml)
                cmdadb_config.CommandText = "INSERT INTO ADB_CONFIG(CONFIG,ProductName)" _
                                          & " values(@Config,@ProductName)"
                cmdadb_config.ExecuteNonQuery()
                isDirty = False
                If configTrackLog.ToString <> "" Then
                    Configtracker(configTrackLog.ToString)
                End If

                configTrackLog.Length = 0
                Return True


            Catch ex As SqlClient.SqlException
                If handleSqlException(ex, count) = True Then
                    GoTo repeat
                Else
                    ErrorLogger("SaveADBXML ", ex.Message)
                    count = 0
                    Return False
                End If
            Catch exp As Exception
                ErrorLogger("SaveADBXML", exp.Message)
                Return False
            End Try
        End If
    End Function

    ''' <summary>
    ''' Makes sure the named SQL Server instance service (MSSQL$ plus the configured instance) and
    ''' then the SQL Browser service are running, starting, resuming or waiting as each state
    ''' requires, with each wait capped at two minutes. The return value comes from the browser
    ''' branch whenever that branch is reached. A wait timeout is logged, any open Resolutions form
    ''' is closed, a new one is constructed and the application ends; other errors are logged and
    ''' return the flag set so far.
    ''' </summary>
    Public Function isSqlServiceRunning(Optional ByVal fileName As String = "ADB.log") As Boolean
        Try
            Dim sc As ServiceController = New ServiceController("MSSQL$" & modApplicationPropertyInit_dotNet.objAP.pConn_instance)
            WriteLog(StrDup(80, "*"), True, fileName)
            WriteLog("sql service status: " & sc.Status.ToString, False, fileName)

            isSqlServiceRunning = False
            Select Case sc.Status = ServiceControllerStatus.Running
                Case True
                    isSqlServiceRunning = True
                Case Else
                    If sc.Status = ServiceControllerStatus.Stopped Then
                        WriteLog("Attempting to start sql service...", False, fileName)
                        sc.Start()
                        ' Stopped starts; Paused continues; StopPending waits for Stopped then
                        ' starts; PausePending waits for Paused then continues; the two
                        ' pending-to-run states only wait for Running.
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                        isSqlServiceRunning = True

                    ElseIf sc.Status = ServiceControllerStatus.Paused Then
                        WriteLog("Attempting to resume sql service...", False, fileName)
                        sc.Continue()
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                        isSqlServiceRunning = True

                    ElseIf sc.Status = ServiceControllerStatus.StopPending Then
                        WriteLog("Attempting to start sql service...", False, fileName)
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Stopped, New TimeSpan(0, 2, 0))
                        sc.Start()
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                        isSqlServiceRunning = True

                    ElseIf sc.Status = ServiceControllerStatus.StartPending Then
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                        isSqlServiceRunning = True

                    ElseIf sc.Status = ServiceControllerStatus.ContinuePending Then
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                        isSqlServiceRunning = True

                    ElseIf sc.Status = ServiceControllerStatus.PausePending Then
                        WriteLog("Attempting to resume sql service...", False, fileName)
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Paused, New TimeSpan(0, 2, 0))
                        sc.Continue()
                        sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                        isSqlServiceRunning = True

                    Else
                        isSqlServiceRunning = False

                    End If
            End Select
            WriteLog("sql service status: " & sc.Status.ToString, False, fileName)

            sc = New ServiceController("SQLBrowser")

            If sc.Status = ServiceControllerStatus.Running Then
                Return True
            ElseIf sc.Status = ServiceControllerStatus.Stopped Then
                WriteLog("Attempting to start sql browser service...", False, fileName)
                sc.Start()
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                Return True

            ElseIf sc.Status = ServiceControllerStatus.Paused Then
                WriteLog("Attempting to resume sql browser service...", False, fileName)
                sc.Continue()
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                Return True

            ElseIf sc.Status = ServiceControllerStatus.StopPending Then
                WriteLog("Attempting to start sql browser service...", False, fileName)
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Stopped, New TimeSpan(0, 2, 0))
                sc.Start()
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                Return True

            ElseIf sc.Status = ServiceControllerStatus.StartPending Then
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                Return True

            ElseIf sc.Status = ServiceControllerStatus.ContinuePending Then
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                Return True

            ElseIf sc.Status = ServiceControllerStatus.PausePending Then
                WriteLog("Attempting to resume sql browser service...", False, fileName)
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Paused, New TimeSpan(0, 2, 0))
                sc.Continue()
                sc.WaitForStatus(System.ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 2, 0))
                Return True
            Else
                Return False
            End If

        Catch ex As ServiceProcess.TimeoutException
            ErrorLogger("IsSqlServiceRunning", "Unable to start SQL Service" & ":" & ex.Message)
            Dim frm_resolutions As System.Windows.Forms.Form = Application.OpenForms("Resolutions")
            If Not frm_resolutions Is Nothing Then
                frm_resolutions.Close()
                frm_resolutions.Dispose()
            End If
            Dim res As New Resolutions(False, "SQLService")
            End
        Catch ex2 As Exception
            ErrorLogger("IsSqlServiceRunning", "Unable to start SQL Service" & ":" & ex2.Message)
        End Try
    End Function
    Public Function handleSqlException(ByVal ex As SqlClient.SqlException, ByRef count As Integer) As Boolean
        ' The count limit applies to every clause. With count starting at 0 it allows four retries
        ' (counts 0 to 3), while isSqlServiceRunning returns True. count is the caller's Static
        ' counter passed ByRef, so each caller resets it to 0 when it stops retrying.
        If count <= 3 AndAlso ((ex.Number = 2) OrElse _
            (ex.Number = 232) OrElse (ex.Number = 233) OrElse (ex.Number = 109) OrElse _
            (ex.Number = -1 AndAlso ex.Message.ToUpper.StartsWith("A NETWORK-RELATED OR")) OrElse _
            (ex.Message.StartsWith("A severe error occurred"))) Then
            ' isSqlServiceRunning may start or resume the service and wait before the caller
            ' retries, so each retry is preceded by a service check; if it reports not running,
            ' the counter is reset and no retry happens.
            If isSqlServiceRunning() Then
                count += 1
                Return True
            Else
                count = 0
                Return False
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Looks up the distinct database ids with Pending rows in data_issue and runs a TroubleShootDB
    ''' check for the first id that can be set up, then returns; a failure for one id moves on to
    ''' the next. Any open TroubleshootDB form is closed first so only one exists. The id passes
    ''' through CInt before it goes into the name query.
    ''' </summary>
    Public Sub notifyUser(Optional ByVal issilent As Boolean = False)
        Try
            Dim dt As DataTable = msdbCon.GetDataTable("select isnull(database_id,'') as database_id from data_issue where sts = 'Pending' group by database_id")
            If Not dt Is Nothing Then
                If dt.Rows.Count > 0 Then
                    WriteLog("Database health check completed - " & dt.Rows.Count & " issues found in data_issue table", False, "ADB.log")
                    For Each dr As DataRow In dt.Rows
                        Try
                            Dim dbid = dr.Item("database_id")
                            Dim frm_troubleshootdb As System.Windows.Forms.Form = Application.OpenForms("TroubleshootDB")
                            If Not frm_troubleshootdb Is Nothing Then
                                frm_troubleshootdb.Close()
                                frm_troubleshootdb.Dispose()
                            End If
                            Dim resTsh As New TroubleShootDB(CInt(dr.Item("database_id")), -1)
                            resTsh.dbname = msdbCon.GetValueFromTbl("select name from sys.databases where database_id= " & CInt(dbid).ToString, True)
                            resTsh.runCheckDB(True, Nothing, issilent)
                            Return
                        Catch ei As Exception
                        End Try
                    Next
                    Return
                Else
                    WriteLog("Database health check completed - No issues found", False, "ADB.log")
                    Return
                End If
            End If
            WriteLog("Database health check completed - No issues found", False, "ADB.log")
        Catch eo As Exception
            WriteLog("_lblErrorMsg_Click -" & eo.Message, True, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' Stops and restarts the instance service, waiting for each state with no time limit; any
    ''' error is only logged.
    ''' </summary>
    Public Sub restartSQLservice()
        Try
            Using sc = New ServiceController("MSSQL$" & modApplicationPropertyInit_dotNet.objAP.pConn_instance)
                sc.Stop()
                sc.WaitForStatus(ServiceControllerStatus.Stopped)
                sc.Start()
                sc.WaitForStatus(ServiceControllerStatus.Running)
            End Using
        Catch eo As Exception
            WriteLog("Proc: restartSQLservice. " & vbCrLf & "Msg: " & eo.Message, False, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Posts to uri and returns the SUPPORT_ID from a SUCCESS reply, or "" otherwise. The metadata
    ''' XML travels in the meta_data header with line breaks removed, since header values cannot
    ''' contain them. Without filepath the body is empty and the reply string is turned into bytes
    ''' with Encoding.Default and read back with the same encoding; with it the file is uploaded. A
    ''' FAILURE reply logs its ERROR_MESSAGE, and the Finally makes msg the result on every path.
    ''' </summary>
    Public Function uploadData(ByVal uri As String, ByVal xmlData As String, Optional ByVal filepath As String = "") As String
        Dim msg As String = ""
        Try
            Dim sendData As String = xmlData.ToString

            Dim client = New WebClient()
            client.Headers.Add("Content-Type", "application/octet-stream")
            client.Headers.Add("meta_data", sendData.Replace(vbNewLine, ""))
            Dim result As Byte()
            If filepath = "" Then
                result = Text.Encoding.Default.GetBytes(client.UploadString(uri, "POST", ""))
            Else
                result = client.UploadFile(uri, "POST", filepath)
            End If

            Dim objXML As New Xml.XmlDocument
            objXML.XmlResolver = Nothing
            objXML.LoadXml(Text.Encoding.Default.GetString(result))

            If objXML.SelectSingleNode("/POST_POS_RES/STATUS").InnerText.ToUpper = "SUCCESS" Then
                msg = objXML.SelectSingleNode("/POST_POS_RES/SUPPORT_ID").InnerText
            ElseIf objXML.SelectSingleNode("/POST_POS_RES/STATUS").InnerText.ToUpper = "FAILURE" Then
                WriteLog("Sam post failed --- req XML:" & xmlData & vbNewLine & "Response: " & objXML.SelectSingleNode("/POST_POS_RES/ERROR_MESSAGE").InnerText.ToString, False, "ADB_DBListener_log.txt")
            End If
        Catch ox As Xml.XmlException
            ErrorLogger("uploadData Proc", ox.Message, "ADB_DBListener_log.txt")
        Catch oss As WebException
            ErrorLogger("uploadData Proc", oss.Message, "ADB_DBListener_log.txt")
        Catch ex As Exception
            ErrorLogger("uploadData Proc", ex.Message, "ADB_DBListener_log.txt")
        Finally
            uploadData = msg
        End Try

    End Function
    ''' <summary>
    ''' Builds a POST_POS_ISSUE XML issue report and sends it, returning the support id from
    ''' uploadData or "". The product_id element is written only for three recognised product names.
    ''' The description carries the system name and desc escaped with SecurityElement.Escape, while
    ''' extraXMLInfo is appended raw and must already be well-formed XML.
    ''' </summary>
    Public Function postToSAM(ByVal desc As String, ByVal complaint_type As String, Optional ByVal status As String = "T70", Optional ByVal isAttachmentIncluded As Boolean = True, Optional ByVal existingOpenComplaintId As String = "", Optional ByVal extraXMLInfo As String = "") As String


        Dim postString As System.Text.StringBuilder = Nothing
        postToSAM = ""
        Try
            ' An older Logs zip for this customer is removed first so a stale archive is not
            ' attached.
            If System.IO.File.Exists(AppPath & "\ADB_logs\Logs_" & CustID & ".zip") Then System.IO.File.Delete(AppPath & "\ADB_logs\Logs_" & CustID & ".zip")
            postString = New System.Text.StringBuilder
            postString.AppendFormat("<POST_POS_ISSUE>")
            postString.AppendFormat("<customer_id>{0}</customer_id>", CustID)
            If Str_productName.Trim.ToUpper() = "RPOS6" Then
                postString.AppendFormat("<product_id>500-06.5</product_id>")
            ElseIf Str_productName.Trim.ToUpper = "RPOS7" Then
                postString.AppendFormat("<product_id>500-07.0</product_id>")
            ElseIf Str_productName.Trim.ToUpper = "DE" Then
                postString.AppendFormat("<product_id>200-06.0</product_id>")
            End If
            If Not String.IsNullOrEmpty(existingOpenComplaintId) Then
                postString.AppendFormat("<complaint_id>{0}</complaint_id>", existingOpenComplaintId)
            End If
            postString.AppendFormat("<issue_datetime>{0}</issue_datetime>", Now.ToString("yyyy-MM-dd HH:mm:ss"))
            postString.AppendFormat("<description>System Name: {0}      Description:{1}</description>", If(dbListener IsNot Nothing, dbListener.SystemName, My.Computer.Name), System.Security.SecurityElement.Escape(desc))
            postString.AppendFormat("<complaint_code>{0}</complaint_code>", complaint_type)
            postString.AppendFormat("<support_status>{0}</support_status>", status)
            If Not String.IsNullOrEmpty(extraXMLInfo) Then
                postString.Append(extraXMLInfo)
            End If
            postString.AppendFormat("</POST_POS_ISSUE>")

            If isAttachmentIncluded Then
                Using zip As New ZipFile
                    Dim file As String
                    ' Collects every file in ADB_logs whose name starts with ADB, stored without
                    ' compression and without folder paths.
                    For Each file In System.IO.Directory.GetFiles(AppPath & "\ADB_logs", "ADB*")
                        With zip
                            .CompressionLevel = Ionic.Zlib.CompressionLevel.Level6
                            .CompressionMethod = Ionic.Zip.CompressionMethod.None
                            .UseZip64WhenSaving = Ionic.Zip.Zip64Option.Always
                            .AddFile(file, "")
                        End With
                    Next
                    zip.Save(AppPath & "\ADB_logs\Logs_" & CustID & ".zip")
                End Using
            End If
            ' GetIsNetworkAvailable is True when any network interface is up, which does not prove
            ' the server is reachable. When none is up, the report is queued in POST_TO_CRM with
            ' status P and the zip read through OPENROWSET BULK, which opens the file on the SQL
            ' Server machine; without an attachment nothing is queued and "" is returned.
            If Not System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() Then
                WriteLog("Internet connection is not available. Trying to post in local database", False, "ADB_DBListener_log.txt")
                Try
                    Dim samConn As classConnection = New classConnection(MainDBname)
                    If isAttachmentIncluded Then
                        Dim selectQuery = "INSERT INTO [POST_TO_CRM] ([PTC_PURPOSE],[PTC_META_DATA],[PTC_ATTACHMENT],[PTC_REMARKS],[PTC_STATUS],[PTC_DATETIME],[PTC_SYSTEM_NAME]) SELECT 'Post Complaint','" & Replace(postString.ToString, "'", "''") & "',bulkcolumn,'','P','" & Format(Now(), "yyyyMMdd") & "','" & My.Computer.Name & "' FROM OPENROWSET(BULK '" & Replace(AppPath & "\ADB_logs\Logs_" & CustID & ".zip", "'", "''") & "',SINGLE_BLOB) AS x "
                        samConn.ExecuteQry(selectQuery, True)
                    End If
                Catch exp As Exception
                    WriteLog("Error occurred in posting to local database: " & exp.Message, False, "ADB_DBListener_log.txt")
                    Return ""
                End Try
            Else
                If isAttachmentIncluded Then
                    postToSAM = uploadData(samServerPath & "/sam_posting.php", postString.ToString, AppPath & "\ADB_logs\Logs_" & CustID & ".zip")
                Else
                    postToSAM = uploadData(samServerPath & "/sam_posting.php", postString.ToString)
                End If
            End If
        Catch excpt As Exception
            WriteLog("Proc postToSAM:", False, "ADB_DBListener_log.txt")
            Return ""
        Finally
            Try
                ' Any .xls files in ADB_logs are deleted whether the post succeeded or not.
                For Each logFile As String In System.IO.Directory.GetFiles(AppPath & "\ADB_logs", "*.xls")
                    System.IO.File.Delete(logFile)
                Next
            Catch e As Exception
                ErrorLogger("Proc postToSAM:", e.Message)
            End Try

        End Try

    End Function
    ''' <summary>
    ''' Same version mapping as CheckConnection but run through masterCon and only up to major 11,
    ''' so 12 and later stay as bare digits such as 13. With no rows the current SqlVersion is
    ''' returned unchanged; errors give "".
    ''' </summary>
    Public Function getSQLVersion() As String
        Try
            Dim tbl As DataTable
            tbl = masterCon.GetDataTable("select serverproperty('productversion')")
            If tbl.Rows.Count > 0 Then
                SqlVersion = Trim(tbl.Rows(0)(0))
                If SqlVersion <> "" Then
                    SqlVersion = SqlVersion.Substring(0, SqlVersion.IndexOf("."))
                    If SqlVersion = "8" Then
                        SqlVersion = "SQL2000"
                    ElseIf SqlVersion = "9" Then
                        SqlVersion = "SQL2005"
                    ElseIf SqlVersion = "10" Then
                        SqlVersion = Trim(tbl.Rows(0)(0))
                        SqlVersion = SqlVersion.Substring(0, 4)
                        If SqlVersion = "10.50" Then
                            SqlVersion = "SQLR2"
                        Else
                            SqlVersion = "SQL2008"
                        End If
                    ElseIf SqlVersion = "11" Then
                        SqlVersion = "SQL2012"
                    End If
                End If


            End If
            Return SqlVersion
        Catch exp As Exception
            ErrorLogger("getSQLVersion: ", exp.Message)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Replaces characters that would break delimited or quoted text: ' becomes `, comma and |
    ''' become -, and " becomes ``, so a,b|"c" turns into a-b-``c``. An exception returns Nothing.
    ''' </summary>
    Public Function replaceSplChar(ByVal qrystr As String) As String
        Try
            qrystr = Replace(qrystr, "'", "`")
            qrystr = Replace(qrystr, ",", "-")
            qrystr = Replace(qrystr, "|", "-")
            qrystr = Replace(qrystr, """", "``")
            Return qrystr
        Catch ex As Exception
            ErrorLogger("replaceSplChar ", ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' True sets ES_SYSTEM_REQUIRED with ES_CONTINUOUS, so Windows keeps the system awake until
    ''' this thread calls again; False sends ES_CONTINUOUS alone, clearing that requirement. Returns
    ''' the previous state, or 0 when the call fails.
    ''' </summary>
    Public Function toggleWakeUpTrigger(ByVal isTriggerEnabled As Boolean)
        Try
            If isTriggerEnabled Then
                Return SetThreadExecutionState(EXECUTION_STATE.ES_SYSTEM_REQUIRED Or EXECUTION_STATE.ES_CONTINUOUS)
            Else
                Return SetThreadExecutionState(EXECUTION_STATE.ES_CONTINUOUS)
            End If
        Catch ex As Exception
            ErrorLogger("toggleWakeUpTrigger ", ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Packs every .bak under FilePath into one zip saved in FilePath, leaving out system backups
    ''' (paths containing msdb or master in any case) apart from the two exceptions noted below. The
    ''' archive is named after the last included path containing MainDBname, with .BAK replaced by
    ''' the product version: shop_full.BAK with version 7.0.12 becomes shop_full_7_0_12.zip.
    ''' FilePath needs a trailing separator; the full zip path is returned.
    ''' </summary>
    Public Function zip_Gdrive(ByVal FilePath As String) As String
        Dim str As String()

        Try
            str = Directory.GetFiles(FilePath, "*.bak", SearchOption.AllDirectories)
            Dim zipfilename As String = ""
            Using zip As New ZipFile
                With zip
                    .CompressionLevel = Ionic.Zlib.CompressionLevel.Level6
                    .CompressionMethod = Ionic.Zip.CompressionMethod.None
                    .UseZip64WhenSaving = Ionic.Zip.Zip64Option.Always
                    For i As Integer = 0 To str.Length - 1
                        ' Paths containing DETrac_Master or Alrelinmaster are added before the
                        ' msdb/master test, which they would otherwise fail. The tests look at the
                        ' whole path, so a folder name containing "master" or "msdb" excludes
                        ' every file beneath it.
                        If str(i).Contains("DETrac_Master") Or str(i).Contains("Alrelinmaster") Then
                            .AddFile(str(i), "")
                            Continue For
                        ElseIf str(i).ToLower.Contains("msdb") Or str(i).ToLower.Contains("master") Then
                            Continue For
                        ElseIf str(i).ToLower.Contains(MainDBname.ToLower) Then
                            zipfilename = str(i)
                        End If

                        .AddFile(str(i), "")
                    Next
                    zipfilename = Path.GetFileName(zipfilename)
                    zipfilename = zipfilename.Replace(".BAK", "_" & getprductver.Replace(".", "_") & ".zip")
                    .Save(FilePath & zipfilename)

                End With
            End Using

            Return FilePath & zipfilename
        Catch ex As Exception

            Throw ex
        End Try
    End Function


    ''' <summary>
    ''' Returns the signed-in Google Drive account rows from Gdrive_dtl; an empty table means no
    ''' account, which is what waitforsignin polls for.
    ''' </summary>
    Public Function getgdrivecred() As DataTable

        Dim classconobj As New classConnection(MainDBname)
        Dim tbl As DataTable
        Dim sqlqry As String = "select gd_name,gd_email,gd_pic,gd_BytesTotal,gd_BytesUsed from Gdrive_dtl"
        tbl = classconobj.GetDataTable(sqlqry)
        classconobj = Nothing
        Return tbl
    End Function

    ''' <summary>
    ''' Signs out of Google Drive: kills running uploader processes, deletes the stored token file,
    ''' empties Gdrive_dtl and marks pending or queued uploads as logout. The first two steps ignore
    ''' their errors; database errors reach the caller.
    ''' </summary>
    Public Sub delgdrivedtl()
        Try
            For Each p As Process In Process.GetProcessesByName("bkpuloadgdrive")
                p.Kill()
            Next
        Catch ex As Exception

        End Try

        Try
            System.IO.File.Delete(System.AppDomain.CurrentDomain.BaseDirectory & "Gdrive\Credential\" & "Google.Apis.Auth.OAuth2.Responses.TokenResponse-user")
        Catch ex As Exception
        End Try

        Dim classconobj As New classConnection(MainDBname)
        Dim sqlqry As String = "delete from Gdrive_dtl"
        classconobj.ExecuteQry(sqlqry, True)

        sqlqry = "update gdrive_info set gi_status='logout' where gi_status in ('pending','upload')"
        classconobj.ExecuteQry(sqlqry, True)
        classconobj = Nothing

    End Sub
    ''' <summary>
    ''' Queues zip_path in Gdrive_info with status upload; quotes in the path are doubled.
    ''' </summary>
    Public Sub putGdriveinfo(ByVal zip_path As String)
        Dim sqlqry As String = "insert into Gdrive_info(gi_path,gi_status) values('" & Replace(zip_path, "'", "''") & "','upload')"
        Dim classconobj As New classConnection(MainDBname)
        classconobj.ExecuteQry(sqlqry, True)
        classconobj = Nothing
    End Sub
    ''' <summary>
    ''' Launches Gdrive\bkpuloadgdrive.exe from the application's base folder, passing prductname as
    ''' its argument.
    ''' </summary>
    Public Sub startdriveuload()
        Try
            Dim path = AppDomain.CurrentDomain.BaseDirectory & "Gdrive\bkpuloadgdrive.exe"
            WriteLog(path)
            Process.Start(path, prductname)
            WriteLog("starting bkpuloadgdrive.exe")
        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.ToString, False, "", "", False, "")
        End Try

    End Sub
    Public Sub infromdriveuload()
        Try
            Dim uri As String = "http://localhost:8490/"

        Catch ex As Exception
            ErrorHandler.WriteErrorLog(ex.ToString, False, "", "", False, "")
        End Try

    End Sub
    ''' <summary>
    ''' Kills every running process named bkpuloadgdrive; an error from Kill reaches the caller.
    ''' </summary>
    Public Sub CheckForExistingInstance_bkpuloadgdrive()
        For Each p As Process In Process.GetProcessesByName("bkpuloadgdrive")
            p.Kill()
        Next
    End Sub
    ''' <summary>
    ''' Polls Gdrive_dtl once a second for up to 20 minutes (20 × 60000 ms, about 1200 polls),
    ''' blocking the calling thread. When an account appears it returns silently if a backup or
    ''' restore is running; otherwise it starts FrmMain.Cloudbkpupload and shows a confirmation. If
    ''' that throws, the error is logged and polling continues, so the upload is tried again a
    ''' second later.
    ''' </summary>
    Public Sub waitforsignin()
        Dim tbl As DataTable
        Dim moreTime As Boolean = True
        Dim x As Integer = 0
        Do While moreTime
            tbl = getgdrivecred()
            Threading.Thread.Sleep(1000)
            x += 1000
            ' Rows.Count is used as a Boolean, so any non-zero count counts as signed in.
            If tbl.Rows.Count Then
                Try

                    If IsBackupInProgress = True Or IsRestoreInProgress = True Then
                        Exit Do
                    End If
                    FrmMain.Cloudbkpupload()
                    MessageBox.Show("Congratulation! Your backup will be stored in Google Drive from now on", modApplicationPropertyInit_dotNet.objAP.pAPP_CompanyName & " database backup", MessageBoxButtons.OK, MessageBoxIcon.Question)

                    moreTime = False

                Catch exp As Exception
                    ErrorLogger("lblSchedule_Click", exp.Message)
                End Try
            End If
            If x >= 20 * 60000 Then
                moreTime = False
            End If
        Loop


    End Sub
    ''' <summary>
    ''' Reads the first Gdrive_dtl row, which must exist. An empty gd_BytesTotal is treated as
    ''' unlimited space and the zip is queued at once. Otherwise the zip must be non-empty and twice
    ''' its size plus 1 GiB must be below the free space: a 2 GiB zip needs more than 5,368,709,120
    ''' free bytes. Short space goes to ShowError, which ends the application; a queued zip is
    ''' followed by starting the uploader.
    ''' </summary>
    Public Sub zip_Gdrive_uload(ByVal zip_path As String)
        Dim tbl As DataTable
        tbl = getgdrivecred()
        If Not tbl.Rows(0)("gd_BytesTotal") = "" Then
            Dim free_gdrive_space As Long
            free_gdrive_space = Long.Parse(tbl.Rows(0)("gd_BytesTotal")) - Long.Parse(tbl.Rows(0)("gd_BytesUsed"))
            Dim zip_size As IO.FileInfo
            zip_size = New IO.FileInfo(zip_path)
            WriteLog("Gdrive_freespace :" & free_gdrive_space, False, "ADB.log")
            WriteLog("zip_size :" & zip_size.Length, False, "ADB.log")

            If zip_size.Length = 0 Then
                WriteLog("Zip File corrupted")
                Return
            End If
            If Not zip_size.Length * 2 + 1073741824 < free_gdrive_space Then
                WriteLog("Not Enough free space")

                ShowError("", 0, "Not enough space in Google Drive, Please Free some space or upgrade storage.")
                Return
            End If
            putGdriveinfo(zip_path)
            startdriveuload()
        Else
            WriteLog("Gdrive_freespace : unlimited - enterprise account")

            putGdriveinfo(zip_path)
            startdriveuload()

        End If

    End Sub
    ''' <summary>
    ''' Zips and queues the last full backup folder, then the last differential folder and each
    ''' subfolder of an Archives folder two levels above it: for D:\Bak\Diff\Current\ that is
    ''' D:\Bak\Archives. Each archive subfolder gets a trailing backslash because zip_Gdrive appends
    ''' file names directly.
    ''' </summary>
    Public Sub UpdateCurrentBackup()
        If LastPrmFullBackupPath <> "" Then
            zip_Gdrive_uload(zip_Gdrive(LastPrmFullBackupPath))

        End If
        If LastDiffBackuppathPrimary <> "" Then

            zip_Gdrive_uload(zip_Gdrive(LastDiffBackuppathPrimary))
            Dim DirInfo As New DirectoryInfo(LastDiffBackuppathPrimary)
            For Each dir As DirectoryInfo In DirInfo.Parent.Parent.GetDirectories()
                If dir.Name = "Archives" Then
                    Dim dirArchivesInfo As New DirectoryInfo(dir.FullName)
                    For Each dirArchivesSub As DirectoryInfo In dirArchivesInfo.GetDirectories()
                        If Not dirArchivesSub.FullName = "" Then zip_Gdrive_uload(zip_Gdrive(dirArchivesSub.FullName & "\"))

                    Next
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' Reads the product version with a query chosen by MainDBname, compared case-insensitively:
    ''' two database names read msm_Rcver from med_shop_mast and one reads the current version id
    ''' from the product configuration table. The first cell of the first row is returned.
    ''' </summary>
    Public Function getprductver() As String
        Dim classconobj As New classConnection(MainDBname)
        Dim tbl As DataTable
        Dim verid As String = ""

        If MainDBname.ToLower = "rpos7" Or MainDBname.ToLower = "medishopdb" Then
            verid = "select msm_Rcver from med_shop_mast"
        ElseIf MainDBname.ToLower = "alrelin" Then
            verid = "select GPC_CRNT_VERID from solbenia_product_config"
        End If
        tbl = classconobj.GetDataTable(verid)
        classconobj = Nothing
        Return tbl.Rows(0)(0)
    End Function

    ''' <summary>
    ''' True when any Gdrive_info row still has status pending; Rows.Count is read as a Boolean.
    ''' </summary>
    Public Function getpendingGdrive() As Boolean
        Dim classconobj As New classConnection(MainDBname)
        Dim tbl As DataTable
        Dim sqlqry As String = "select * from gdrive_info where gi_status in ('pending')"
        tbl = classconobj.GetDataTable(sqlqry)
        classconobj = Nothing
        If tbl.Rows.Count Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Maps the OS major version to a label. Major 6 covers Vista through 8.1, and later releases
    ''' too when the executable's manifest does not declare them, all reported as Windows 7; 7 to 10
    ''' give Windows 10; anything else, 4 included, gives Windows 2000.
    ''' </summary>
    Public Function getOsName() As String
        Dim osName = Environment.OSVersion.Version
        Select Case osName.Major
            Case 5
                Return "Windows XP"
            Case 6
                Return "Windows 7"
            Case 7, 8, 9, 10
                Return "Windows 10"
            Case Else
                Return "Windows 2000"
        End Select
    End Function
    ''' <summary>
    ''' Returns the highest installed .NET Framework version as an integer made from the first five
    ''' characters of a Version value with dots removed: 4.8.04084 gives 480, 3.5.30729.4926 gives
    ''' 353, 2.0.50727 gives 205. A top-level v key counts when it has a Version and either no
    ''' Install value or Install 1 with an SP value; keys without a Version are searched one level
    ''' down, where Install 1 is enough. A version shorter than five characters, or no versions at
    ''' all, throws.
    ''' </summary>
    Public Function GetVersionFromRegistry() As Integer
        ' Opens the registry key for the .NET Framework entry.
        Dim Lst As New List(Of Integer)
        ' OpenRemoteBaseKey with an empty machine name opens the local machine's HKLM hive.
        Using baseKey As RegistryKey = RegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, ""), ndpKey As RegistryKey = baseKey.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\")

            For Each versionKeyName In ndpKey.GetSubKeyNames()
                If versionKeyName.StartsWith("v") Then
                    Using versionKey As RegistryKey = ndpKey.OpenSubKey(versionKeyName)
                    Dim name = CStr(versionKey.GetValue("Version", ""))
                    Dim sp As String = versionKey.GetValue("SP", "").ToString()
                    Dim install As String = versionKey.GetValue("Install", "").ToString()
                    If install = "" Then 'no install info, must be later.
                        If Not name = "" Then
                            Lst.Add(Integer.Parse(name.Substring(0, 5).Replace(".", "")))
                        End If

                    Else
                        If Not sp = "" AndAlso install = "1" AndAlso Not name = "" Then
                            Lst.Add(Integer.Parse(name.Substring(0, 5).Replace(".", "")))
                        End If
                    End If
                    If name <> "" Then
                        ' Continue For inside the Using still disposes versionKey and moves on to
                        ' the next v key, skipping the subkey scan.
                        Continue For
                    End If
                    For Each subKeyName As String In versionKey.GetSubKeyNames()
                        Using subKey As RegistryKey = versionKey.OpenSubKey(subKeyName)
                        name = CStr(subKey.GetValue("Version", ""))
                        If name <> "" Then
                            sp = subKey.GetValue("SP", "").ToString()
                        End If
                        install = subKey.GetValue("Install", "").ToString()
                        If install = "" Then
                            If name <> "" Then
                                Lst.Add(Integer.Parse(name.Substring(0, 5).Replace(".", "")))
                            End If
                        Else
                            If Not sp = "" AndAlso install = "1" Then
                                If Not name = "" Then
                                    Lst.Add(Integer.Parse(name.Substring(0, 5).Replace(".", "")))
                                End If
                            ElseIf install = "1" Then
                                If Not name = "" Then
                                    Lst.Add(Integer.Parse(name.Substring(0, 5).Replace(".", "")))
                                End If

                            End If
                        End If
                        End Using
                    Next subKeyName
                    End Using
                End If
            Next
            Return Lst.Max

        End Using


    End Function

End Module
