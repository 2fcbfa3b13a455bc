' Restores a configured set of SQL Server databases from full and, optionally, differential backup
' files, after listing those files in a grid. Dblst is filled either on first activation from the
' last backup file lists kept in config_xml, or from a folder the user browses to; each file's
' header is read through SetTimeDiffHdr to get its database name and age. The grid holds a "Full
' backup files" heading row followed by database rows, then optionally a "Diff backup files"
' heading and its database rows. The restore checks the full-backup headers and stops and starts
' the SQL Server service. It then restores each matching row in configured database order,
' restores device configuration, archives the backup log and backup folders, and re-enables the
' backup timers.
Imports Infragistics.Win.UltraWinGrid
Imports System.Data.SqlClient
Imports System.Data
Imports System.Convert
Imports System.Text
Imports System.Xml

Public Class FrmRestore
    ''' <summary>
    ''' Rows bound to GrdDb. Heading rows carry only a label and an empty path; every other row
    ''' holds a header database name, the backup age text and the backup file path, in that
    ''' constructor order.
    ''' </summary>
    Dim Dblst As List(Of DbDetails)
    ''' <summary>
    ''' Expected number of databases. Each method recounts it in its own way before using it, so its
    ''' value depends on which handler ran last.
    ''' </summary>
    Dim TotNoOfDB As Integer
    ''' <summary>
    ''' Last failure text, written by CheckFiles and by the restore's SqlException handling.
    ''' </summary>
    Dim msg As String = ""
    ''' <summary>
    ''' Comma-joined configured database names, built once on first activation. Its order decides
    ''' the order of database rows under each heading.
    ''' </summary>
    Dim DbNameList As String
    Dim IsSuccess As Boolean
    ''' <summary>
    ''' These flags record which sets are in Dblst. They decide which controls are enabled, and
    ''' IsDiffLoaded also decides whether full backups are restored with NORECOVERY.
    ''' </summary>
    Dim IsFullLoaded, IsDiffLoaded As Boolean
    ''' <summary>
    ''' Outputs of SetTimeDiffHdr. Callers read them immediately after each call, so a later call
    ''' overwrites the earlier result.
    ''' </summary>
    Dim HdrTimeDiff, HdrDbName As String
    ''' <summary>
    ''' Initial lblmsg text, captured at first activation so it can be shown again after the
    ''' not-found message has replaced it.
    ''' </summary>
    Dim precaution As String

    Private Sub FrmRestore_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires each time the form regains focus. This static flag makes the setup run
        ' once per form instance; without it, every reactivation would append the loaded rows to
        ' Dblst again.
        Static y As Boolean

        If y Then
            Return
        End If
        y = True

        Dblst = New List(Of DbDetails)
        precaution = lblmsg.Text
        Me.lblmsg.Appearance.TextVAlign = Infragistics.Win.VAlign.Middle

        ' Joins the non-blank children of the first databases node. For example, children "Sales",
        ' "" and "Stock" give "Sales,Stock".
        Dim node_db As XmlNodeList = config_xml.SelectNodes("/dbbackup/databases")
        Dim x As Object
        DbNameList = ""
        For Each x In node_db.Item(0).ChildNodes

            If Trim(x.InnerText) <> "" Then
                If DbNameList <> "" Then DbNameList = DbNameList & ","
                DbNameList = DbNameList & x.InnerText
            End If
        Next
        IsFullLoaded = False
        IsDiffLoaded = False

        ' LoadFiles sets the two flags. A full set, with or without a differential set, lets the
        ' user confirm. No full set shows the browse button instead. LoadFiles rethrows its
        ' errors, and the Catch below then empties the grid.
        Try
            LoadFiles()
            If IsFullLoaded And IsDiffLoaded Then
                Me.ChkConfirm.Checked = False
                Me.ChkConfirm.Enabled = True
                Me.BtnBrowse.Visible = False
                Me.BtnBrowse.Enabled = False
            ElseIf IsFullLoaded And IsDiffLoaded = False Then
                Me.lblmsg.Text = precaution
                Me.ChkConfirm.Checked = False
                Me.ChkConfirm.Enabled = True
                Me.BtnBrowse.Visible = False
                Me.BtnBrowse.Enabled = False
            Else
                Me.lblmsg.Text = "System cannot find the last full and differential backup files. Please clear and browse the recent backup set"
                Me.ChkConfirm.Checked = False
                Me.ChkConfirm.Enabled = False
                Me.BtnBrowse.Visible = True
                Me.BtnBrowse.Enabled = True
            End If
            ' Restore stays disabled until the user ticks ChkConfirm, whichever branch ran.
            Me.btnRestore.Enabled = False
            Me.GrdDb.DataSource = Dblst
        Catch ex As Exception
            Dblst.Clear()
            Me.GrdDb.DataSource = Dblst
            Me.ChkConfirm.Enabled = False
        End Try

        ' Row 0 is the "Full backup files" heading, so row 1 is the first database row. More than
        ' one row means at least one file was listed.
        If Me.GrdDb.Rows.Count > 1 Then
            Me.GrdDb.ActiveRow = Me.GrdDb.Rows(1)
            Me.GrdDb.ActiveCell = Me.GrdDb.Rows(1).Cells("DataBase")
            Me.GrdDb.Select()
            Me.GrdDb.Focus()
        End If
    End Sub

    Private Sub FrmRestore_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Escape is ignored while a restore runs, so the form cannot be closed mid-restore.
            ' The Alt+F4 key press is suppressed in every case.
            If e.KeyCode = Keys.Escape And IsRestoreInProgress = False Then
                Me.Close()
                Me.Dispose()
                Return
            End If
            If e.Alt And e.KeyCode = Keys.F4 Then
                e.SuppressKeyPress = True
            End If

        Catch ex As Exception
            ErrorLogger("FrmRestore_KeyDown", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub GrdDb_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles GrdDb.InitializeLayout
        Try
            ' Heading rows are recognised by their empty Path and coloured. Status stays hidden
            ' until btnRestore_Click shows it, and the four columns are placed in a fixed order.
            FormatGridLayout(GrdDb, False, False, False)
            If Me.GrdDb.Rows.Count > 0 Then
                Dim i As Integer
                For i = 0 To Me.GrdDb.Rows.Count - 1
                    If Me.GrdDb.Rows(i).Cells("Path").Text = "" Then
                        Me.GrdDb.Rows(i).Appearance.BackColor = System.Drawing.Color.LightSteelBlue
                        Me.GrdDb.Rows(i).Appearance.ForeColor = System.Drawing.Color.White
                    End If
                Next

            End If
            If Me.GrdDb.Rows.Count > 0 Then
                Me.GrdDb.DisplayLayout.Bands(0).Columns("Status").Hidden = True
            End If
            Me.GrdDb.DisplayLayout.Bands(0).Columns("Path").Header.Appearance.TextHAlign = Infragistics.Win.HAlign.Left
            Me.GrdDb.DisplayLayout.Bands(0).Columns("database").Header.VisiblePosition = 0
            Me.GrdDb.DisplayLayout.Bands(0).Columns("status").Header.VisiblePosition = 1
            Me.GrdDb.DisplayLayout.Bands(0).Columns("Backup_taken").Header.VisiblePosition = 2
            Me.GrdDb.DisplayLayout.Bands(0).Columns("path").Header.VisiblePosition = 3
        Catch ex As Exception
            ErrorLogger("GrdDb_InitializeLayout", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Older manual loader. Each click takes every .bak file in one chosen folder: the first
    ''' accepted click must supply full backups, and the next must supply differential backups.
    ''' </summary>
    Private Sub BtnBrowseOld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowseOLd.Click
        Try

            Dim i As Integer
            Dim file_list() As String
            Dim node_db As XmlNodeList
            Dim x As Object
            ' Counts every child of the databases node, blank entries included, unlike LoadFiles,
            ' which skips blanks. The chosen folder must hold exactly that many .bak files.
            TotNoOfDB = 0
            node_db = config_xml.SelectNodes("/dbbackup/databases")
            For Each x In node_db.Item(0).ChildNodes
                TotNoOfDB = TotNoOfDB + 1
            Next

            Dim fpath As String = getPath(True, True)
            If fpath <> "" Then
                If FileIO.FileSystem.DirectoryExists(fpath) Then
                    file_list = System.IO.Directory.GetFiles(fpath, "*.bak", IO.SearchOption.TopDirectoryOnly)
                End If
            End If
            ' Nothing happens when no folder was chosen, the folder is missing or it holds no .bak
            ' files.
            If file_list IsNot Nothing AndAlso file_list.Length > 0 Then
                If file_list.Length <> TotNoOfDB Then
                    MsgBox("File(s) count mismatch", MsgBoxStyle.Exclamation, objAP.pAPP_CompanyName & " Auto Database Backup")
                    Return
                End If
                For i = 0 To file_list.Length - 1
                    ' Until a full set is loaded, every path must contain "Full_Backup"
                    ' (case-sensitive). Once it is loaded, every path must contain "Diff_Backup".
                    ' One wrong file rejects the whole folder.
                    If IsFullLoaded = False Then
                        If Trim(file_list(i)).Contains("Full_Backup") = False Then
                            MsgBox("First select the full backup file(s)", MsgBoxStyle.Exclamation, objAP.pAPP_CompanyName & " Auto Database Backup")
                            Return
                        End If
                    End If
                Next
                If IsFullLoaded = True And IsDiffLoaded = False Then

                    For i = 0 To file_list.Length - 1

                        If Trim(file_list(i)).Contains("Diff_Backup") = False Then
                            MsgBox("First select the Diff backup file(s)", MsgBoxStyle.Exclamation, objAP.pAPP_CompanyName & " Auto Database Backup")
                            Return
                        End If

                    Next
                End If

                ' The first accepted folder becomes the full set. Any later one becomes the
                ' differential set and enables the confirmation box.
                If IsFullLoaded = False Then
                    IsFullLoaded = True
                    Dblst.Add(New DbDetails("Full backup files", "", ""))
                Else
                    IsDiffLoaded = True
                    ChkConfirm.Enabled = True
                    Dblst.Add(New DbDetails("Diff backup files", "", ""))
                End If
                Dim strDbname As String
                For i = 0 To file_list.Length - 1
                    ' The database name is the text between the last backslash and the first
                    ' underscore after it. For example, "C:\Bk\Sales_Full_Backup.bak" gives
                    ' "Sales". A name without an underscore makes Substring throw, and the Catch
                    ' below logs it.
                    strDbname = file_list(i).Substring(file_list(i).LastIndexOf("\") + 1, file_list(i).IndexOf("_", file_list(i).LastIndexOf("\")) - file_list(i).LastIndexOf("\") - 1)
                    Dblst.Add(New DbDetails(strDbname, "", file_list(i)))
                Next
                ' Rebinds so the grid picks up the rows appended to the same list.
                Me.GrdDb.DataSource = Dblst
                Me.GrdDb.Refresh()
                Me.GrdDb.DataBind()

            End If

        Catch ex As Exception
            ErrorLogger("BtnBrowseOld_Click", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Resets both flags and the list, so the next browse starts again from the full-backup step.
    ''' Confirmation and restore stay disabled until files are loaded again.
    ''' </summary>
    Private Sub BtnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClear.Click
        IsFullLoaded = False
        IsDiffLoaded = False
        Me.BtnBrowse.Visible = True
        Me.BtnBrowse.Enabled = True
        Dblst.Clear()
        Me.GrdDb.DataSource = Dblst
        Me.GrdDb.DataBind()
        Me.GrdDb.Refresh()
        Me.ChkConfirm.Checked = False
        Me.ChkConfirm.Enabled = False
        Me.btnRestore.Enabled = False

    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Restores every grid row that has a path and a database name. The steps run in this order:
    ''' header check, two confirmations, a service stop and start, a restore per row, then the
    ''' finishing steps. Every failure path returns early, leaving later rows unrestored.
    ''' </summary>
    Private Sub btnRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Dim cntr As Integer
        Dim lname_data, pname_data, lname_log, pname_log As String
        Dim Str_DBname As String = ""
        Dim v As DialogResult
        lname_data = ""
        pname_data = ""
        lname_log = ""
        pname_log = ""
        Dim Data_folder As String = AppPath.Replace("Binn", "")
        ' Every full-backup row must pass CheckFileHeader before anything is asked or stopped.
        If CheckFileHeader() = False Then Return

        If IsDiffLoaded Then
            ' With N configured names, rows 0 and N+1 are headings, so row 1 is the first full row
            ' and row N+2 is the first differential row. For example, with 3 names the
            ' differential row shown is row 5.
            v = MessageBox.Show("Are you sure about restoring " & vbNewLine & Me.GrdDb.Rows(1).Cells(2).Text & " Full Backup and " & vbNewLine & Me.GrdDb.Rows(DbNameList.Split(",").Length + 2).Cells(2).Text & " Differential Backup? ", objAP.pAPP_CompanyName & " Database Backup", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification)
        Else
            v = MessageBox.Show("Are you sure about restoring " & vbNewLine & Me.GrdDb.Rows(1).Cells(2).Text & " Full Backup ?", objAP.pAPP_CompanyName & " Database Backup", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification)
        End If
        If v = DialogResult.No Then
            Return
        End If
        ' A second, separate confirmation. Both prompts default to their second button, No.
        v = MessageBox.Show("You loose all transactions done later the backup you are restoring." & vbNewLine & "We hope you understand the restore impact and still wants to continue restoring?", objAP.pAPP_CompanyName & " Database Backup", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification)
        If v = DialogResult.No Then
            Return
        End If
        If FrmMenus.Visible = True Then
            FrmMenus.Close()
        End If

        ' Every action control is disabled, and IsRestoreInProgress makes Escape ignored until one
        ' of the exit paths clears it.
        Me.BtnBrowse.Enabled = False

        Me.BtnCancel.Enabled = False
        Me.BtnClear.Enabled = False
        Me.btnRestore.Enabled = False
        Me.ChkConfirm.Enabled = False

        IsRestoreInProgress = True

        SetControlsInSchedule(False, "Restore")
        Me.Cursor = Cursors.WaitCursor

        ' Opens the log entry. A matching "Finished" or "Failed" footer is written on the way out.
        Dim LogMsg As String = StrDup(80, "@") & vbNewLine & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Restoration - begin " & vbNewLine & StrDup(80, "-")
        WriteLog(LogMsg, True, "ADB.log")

        KillApps()

        ' Scheduled backup timers stay off for the whole restore; only the success path and a server
        ' that stays unreachable turn them back on through SetConfigAndTimers.
        FrmMain.TmrFB.Enabled = False
        FrmMain.TmrDB.Enabled = False
        FrmMain.TmrDBCheck.Enabled = False
        ' Shows the Status column so the progress values set by Set_Restore_Status become visible.
        Me.GrdDb.DisplayLayout.Bands(0).Columns("Status").Hidden = False
        Me.GrdDb.DisplayLayout.Bands(0).Columns("Status").Width = 90
        Me.GrdDb.Refresh()
        Me.GrdDb.UpdateData()

        Try
            ' Each Shell call waits, with no timeout (-1), for net to exit. Stopping and starting
            ' the instance's service drops every open session, so no other session holds the
            ' databases when RESTORE runs.
            WriteLog("Stopping SQL Service....", False, "ADB.log")
            lblstatusmsg.Text = "Stopping SQL Service...."
            lblstatusmsg.Refresh()
            Shell("net stop mssql$" & objAP.pConn_instance, AppWinStyle.Hide, True, -1)
            WriteLog("Starting SQL Service....", False, "ADB.log")
            lblstatusmsg.Text = "Starting SQL Service...."
            lblstatusmsg.Refresh()
            Shell("net start mssql$" & objAP.pConn_instance, AppWinStyle.Hide, True, -1)
            lblstatusmsg.Text = ""


        Catch ex As Exception

            IsRestoreInProgress = False
            SetControlsInSchedule(True, "Restore")
            lblstatusmsg.Text = ""
            Me.Cursor = Cursors.Arrow
            MsgBox("Error occured while start and stop sql service.Please try restore again")
            Exit Sub

        End Try


        Try

            Dim db_file_lst, Db_Name() As String
            Dim x As XmlNode

            Dim DelBK As String
            TotNoOfDB = 0
            Dim node_db As XmlNodeList = config_xml.SelectNodes("/dbbackup/databases")

            ' The outer loop goes through databases in configuration order and the inner loop
            ' through grid rows. Full rows sit above differential rows, so each database's full
            ' backup is restored before its differential. For example, Sales at row 1 is restored
            ' before Sales at row 5.
            For Each x In node_db.Item(0).ChildNodes


                For cntr = 0 To Me.GrdDb.Rows.Count - 1

                    ' Heading rows are skipped because their Path is empty. Database names are
                    ' compared without regard to case.
                    If (Me.GrdDb.Rows(cntr).Cells("Path").Text <> "" And Me.GrdDb.Rows(cntr).Cells("DataBase").Text <> "") Then
                        If x.InnerText.ToUpper = Me.GrdDb.Rows(cntr).Cells("DataBase").Text.ToUpper Then
                            Set_Restore_Status(cntr, "Restoring...")
                            Dim cn_restore As New SqlConnection
                            Dim da_restore As New SqlDataAdapter
                            Dim cmd_restore As New SqlCommand
                            cn_restore = New SqlConnection(common_connection.getConnectionString("master", "VB.NET"))

                            ' Clears connection pools so that no pooled connection opened before
                            ' the service restart is handed out again.
                            SqlConnection.ClearPool(cn_restore)
                            SqlConnection.ClearAllPools()

                            ' A timeout of 0 removes the command time limit, because a restore can
                            ' run for a long time.
                            cmd_restore.CommandTimeout = 0
                            cmd_restore.Connection = cn_restore
                            da_restore.SelectCommand = cmd_restore
                            ' The backup's file list is read first, to get the logical names and
                            ' physical file names needed for the MOVE clauses.
                            cmd_restore.CommandText = "Restore filelistonly from disk = @path"
                            cmd_restore.Parameters.AddWithValue("@path", Me.GrdDb.Rows(cntr).Cells("Path").Text)
                            Dim dt_restore As New DataTable
                            Dim MaxTry As Integer = 0

                            ' Makes up to four attempts, with no delay between them. Failures on
                            ' attempts 1 to 3 retry. A fourth failure abandons the whole restore,
                            ' turns the timers back on and re-enables the controls.
                            While True
                                Try
                                    MaxTry += 1
                                    If cn_restore.State = ConnectionState.Closed Then cn_restore.Open()
                                    da_restore.Fill(dt_restore)
                                    Exit While
                                Catch Ex As Exception
                                    If MaxTry < 4 Then
                                        WriteLog("System does not responded for the queries. So again raising the queries", False, "ADB.log")
                                        Continue While
                                    Else
                                        cn_restore.Close()
                                        Me.Cursor = Cursors.Arrow
                                        IsRestoreInProgress = False
                                        SetControlsInSchedule(True, "Restore")
                                        FrmMain.SetConfigAndTimers(True)
                                        Me.BtnCancel.Enabled = True
                                        Me.BtnClear.Enabled = True
                                        Me.ChkConfirm.Checked = False
                                        Me.ChkConfirm.Enabled = True
                                        MsgBox("Restoring failed due to system does not responded for the queries. Please try again")
                                        Return
                                    End If
                                End Try
                            End While


                            ' Type D is the data file and type L the log file; if several rows
                            ' share a type, the last one wins. The new physical path is the
                            ' backed-up file name placed under AppPath with "Binn" replaced by
                            ' "DATABASE". For example, "E:\Old\Sales.mdf" with AppPath
                            ' "C:\SQL\Binn" gives "C:\SQL\DATABASE\Sales.mdf".
                            If dt_restore.Rows.Count > 0 Then
                                For Each bk In dt_restore.Rows
                                    If (bk("type") = "D") Then
                                        lname_data = bk("LogicalName")
                                        pname_data = bk("PhysicalName")
                                        pname_data = pname_data.Substring(pname_data.LastIndexOf("\"))
                                        pname_data = AppPath.Replace("Binn", "DATABASE") & pname_data

                                    ElseIf (bk("type") = "L") Then
                                        lname_log = bk("LogicalName")
                                        pname_log = bk("PhysicalName")
                                        pname_log = pname_log.Substring(pname_log.LastIndexOf("\"))
                                        pname_log = AppPath.Replace("Binn", "DATABASE") & pname_log
                                    End If
                                Next
                            End If

                            ' Without a differential set, every row restores WITH RECOVERY. With
                            ' one, full rows use NORECOVERY so the database stays in a restoring
                            ' state that accepts the differential, and the differential row uses
                            ' RECOVERY to bring it online.
                            If IsDiffLoaded = False Then
                                If Me.GrdDb.Rows(cntr).Cells("Path").Text.ToUpper.Contains("FULL_BACKUP") Then
                                    Str_DBname = "restore database @db from disk = @path with recovery, Move @lname_data to @pname_data, Move @lname_log to @pname_log,replace"

                                Else
                                    Str_DBname = "restore database @db from disk = @path with recovery, Move @lname_data to @pname_data, Move @lname_log to @pname_log,replace"
                                End If

                            Else
                                If Me.GrdDb.Rows(cntr).Cells("Path").Text.ToUpper.Contains("FULL_BACKUP") Then
                                    Str_DBname = "restore database @db from disk = @path with norecovery, Move @lname_data to @pname_data, Move @lname_log to @pname_log,replace"

                                Else
                                    Str_DBname = "restore database @db from disk = @path with recovery, Move @lname_data to @pname_data, Move @lname_log to @pname_log,replace"
                                End If
                            End If

                            ' Parameters are cleared because @path was already added for the
                            ' file-list query. REPLACE lets the restore overwrite the existing
                            ' database of the same name.
                            cmd_restore.CommandText = Str_DBname
                            cmd_restore.Parameters.Clear()
                            cmd_restore.Parameters.AddWithValue("@db", x.InnerText)
                            cmd_restore.Parameters.AddWithValue("@path", Me.GrdDb.Rows(cntr).Cells("Path").Text.ToUpper)
                            cmd_restore.Parameters.AddWithValue("@lname_data", lname_data)
                            cmd_restore.Parameters.AddWithValue("@pname_data", pname_data)
                            cmd_restore.Parameters.AddWithValue("@lname_log", lname_log)
                            cmd_restore.Parameters.AddWithValue("@pname_log", pname_log)

                            Try
                                cmd_restore.ExecuteNonQuery()

                                ' Each success marks the Status cell and writes a log line, worded
                                ' as full or differential according to "FULL_BACKUP" in the path.
                                Set_Restore_Status(cntr, "Success")
                                If Me.GrdDb.Rows(cntr).Cells("Path").Text.ToUpper.Contains("FULL_BACKUP") Then
                                    WriteLog("Restoring " & x.InnerText & " full backup sucessful", False, "ADB.log")
                                Else
                                    WriteLog("Restoring " & x.InnerText & " differential backup sucessful", False, "ADB.log")
                                End If

                            Catch ex As SqlException
                                Cursor = Cursors.Arrow
                                IsRestoreInProgress = False

                                SetControlsInSchedule(True, "Restore")
                                msg = ""
                                If ex.Number = 3136 AndAlso Me.GrdDb.Rows(cntr).Cells("Path").Text.ToUpper.Contains("DIFF_BACKUP") Then
                                    msg = x.InnerText & " differential backup cannot be restored because it does not match with the full backup database . Please choose the correct full and differential backup files."
                                End If

                                If msg <> "" Then msg = "Restoration failed due to the following error. " & vbNewLine & msg Else msg = "Restoration failed due to the following error. " & vbNewLine & ex.Message
                                WriteLog(msg, False, "ADB.log")
                                LogMsg = StrDup(80, "-") & vbNewLine & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Restoration - Failed " & vbNewLine & StrDup(80, "=")
                                WriteLog(LogMsg, True, "ADB.log")
                                ShowError(ex.Message, 0, msg, True)

                                ' A failed database stops the restore here; later rows and the
                                ' finishing steps after the loops do not run.
                                Me.BtnCancel.Enabled = True
                                Return
                            Catch ex As Exception
                                Cursor = Cursors.Arrow
                                IsRestoreInProgress = False

                                SetControlsInSchedule(True, "Restore")
                                msg = "Restoration failed due to the following error." & vbNewLine & "Error occured while restoring " & x.InnerText
                                If Me.GrdDb.Rows(cntr).Cells("Path").Text.ToUpper.Contains("FULL_BACKUP") Then
                                    msg = msg & " full backup"
                                Else
                                    msg = msg & " differential backup"
                                End If

                                WriteLog("Restoration failed" & vbNewLine & ex.Message & vbNewLine & cmd_restore.CommandText, False, "ADB.log")
                                LogMsg = StrDup(80, "-") & vbNewLine & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Restoration - Failed " & vbNewLine & StrDup(80, "=")
                                WriteLog(LogMsg, True, "ADB.log")
                                ShowError(ex.Message, 0, msg, True)
                                Me.BtnCancel.Enabled = True
                                Return
                            Finally
                                ' Closes this database's connection on success and on both failure
                                ' paths, including after their Return.
                                cn_restore.Close()
                            End Try

                        End If

                    End If
                Next
            Next

            ' Reached only when every matching row was restored without error.
            LogMsg = StrDup(80, "-") & vbNewLine & Now.ToString("dd/MM/yyyy hh:mm:ss tt") & " :: Restoration - Finished " & vbNewLine & StrDup(80, "@")
            WriteLog(LogMsg, True, "ADB.log")
            ' Device configuration and the backup log are handled before the backup folders are
            ' renamed below.
            restore_device_config()  'To restore the device config files
            RenameLogFile()
            Try
                ' Each existing primary and secondary folder is renamed within its parent, using a
                ' name with a time-stamp suffix, and an empty folder is created at the old path. A
                ' failure here is only logged and does not undo the restore.
                If FileIO.FileSystem.DirectoryExists(FB_Pri_Loc) Then
                    FileIO.FileSystem.RenameDirectory(FB_Pri_Loc, "Primary_Folder_Before_Restore_at_" & Now.ToString("dd-MM-yyyy hh_mm tt"))
                    FileIO.FileSystem.CreateDirectory(FB_Pri_Loc)
                End If
                If FileIO.FileSystem.DirectoryExists(FB_Sec_Loc) Then
                    FileIO.FileSystem.RenameDirectory(FB_Sec_Loc, "Secondary_Folder_Before_Restore_at_" & Now.ToString("dd-MM-yyyy hh_mm tt"))
                    FileIO.FileSystem.CreateDirectory(FB_Sec_Loc)
                End If
            Catch ex As Exception
                ErrorLogger("btnRestore_click", ex.Message, "ADB.log")
            End Try
            ' Timers and scheduled controls come back on. The restore controls are hidden, so this
            ' form instance can only be closed afterwards.
            FrmMain.SetConfigAndTimers(True)
            IsRestoreInProgress = False
            SetControlsInSchedule(True, "Restore")
            lblstatusmsg.Text = "Restored succesfully"
            lblstatusmsg.Refresh()
            Me.btnRestore.Visible = False
            Me.ChkConfirm.Visible = False
            Me.BtnClear.Visible = False
            Me.BtnBrowse.Visible = False

            Me.BtnCancel.Enabled = True
            Me.BtnCancel.Focus()

        Catch ex As Exception
            Me.BtnCancel.Visible = True
            Me.BtnCancel.Enabled = True
            Me.Cursor = Cursors.Arrow
            IsRestoreInProgress = False
            SetControlsInSchedule(True, "Restore")
            MsgBox("Error occured while restore.Please try again" & vbNewLine & "More Details:" & vbNewLine & ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Archives BackupLog.xml from AppPath under a time-stamped name, then calls CreateNewLogFile
    ''' whether or not a file was there.
    ''' </summary>
    Public Sub RenameLogFile()
        Try
            If FileIO.FileSystem.FileExists(AppPath & "\BackupLog.xml") Then
                FileIO.FileSystem.RenameFile(AppPath & "\BackupLog.xml", "BackupLog Before restore on " & Now.ToString("dd_MM_yyyy hh_mm tt") & ".xml")
            End If

            Call CreateNewLogFile()
        Catch ex As Exception
            ErrorLogger("RenameLogFile", ex.Message, "ADB.log")
        End Try
    End Sub
    ''' <summary>
    ''' DoEvents runs first so the form repaints between rows while the restore blocks the UI
    ''' thread. A negative rowno writes the value to every row without styling. A row index is
    ''' bolded, green for "Success" and blue otherwise.
    ''' </summary>
    Public Sub Set_Restore_Status(ByVal rowno As Int16, ByVal value As String)
        Try
            System.Windows.Forms.Application.DoEvents()
            Dim i As Integer
            If rowno >= 0 Then

                Me.GrdDb.Rows(rowno).Cells("Status").Value = value
                Me.GrdDb.ActiveCell = Me.GrdDb.Rows(rowno).Cells("Status")
                Me.GrdDb.Rows(rowno).Cells("Status").Appearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                If value = "Success" Then
                    Me.GrdDb.Rows(rowno).Cells("Status").Appearance.ForeColor = System.Drawing.Color.DarkGreen
                Else
                    Me.GrdDb.Rows(rowno).Cells("Status").Appearance.ForeColor = System.Drawing.Color.Blue
                End If

            Else
                For i = 0 To Me.GrdDb.Rows.Count - 1
                    Me.GrdDb.Rows(i).Cells("Status").Value = value
                Next
            End If
            ' Pushes the cell value into the bound list and repaints at once, instead of waiting
            ' for the next idle paint.
            Me.GrdDb.UpdateData()
            Me.GrdDb.Update()
            Me.GrdDb.Refresh()
        Catch ex As Exception
            ErrorLogger("Set_Restore_Status", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Fills Dblst from the last backup file lists kept in config_xml, trying the primary location
    ''' and then, if enabled, the secondary one. If neither passes CheckFiles it returns with both
    ''' flags still false, which the caller treats as nothing found.
    ''' </summary>
    Public Sub LoadFiles()
        Try

            Dim i As Integer
            Dim j As Integer
            Dim Fprimary As String = ""
            Dim Filelst As String = ""
            Dim StrResult() As String
            Dim TempResult1() As String
            Dim node_db As XmlNodeList
            Dim node As XmlNode
            Dim backupPath As String = ""
            TotNoOfDB = 0

            ' A blank LastFbTakenOn means no backup was ever taken, so the form closes. A missing
            ' node is not treated this way.
            node = config_xml.SelectSingleNode("/dbbackup/LastFbTakenOn")
            If node IsNot Nothing Then
                If Trim(node.InnerText) = "" Then
                    ShowAlert("No backup taken yet.There is no information to load..", "Database Backup", True, False)
                    Me.Close()
                    Return
                End If
            End If

            ' Counts only non-blank names, so the count matches the entries in DbNameList.
            node_db = config_xml.SelectNodes("/dbbackup/databases")
            For Each node In node_db.Item(0).ChildNodes
                If Trim(node.InnerText) <> "" Then TotNoOfDB = TotNoOfDB + 1
            Next

            Fprimary = LastPrmFullBackupPath
            Filelst = LastFullBackupFiles
            backupPath = "Primary"


            ' CheckFiles requires the folder to exist, the list to have exactly TotNoOfDB entries
            ' and every listed file to exist.
            If CheckFiles(Fprimary, Filelst, TotNoOfDB, True) = False Then
                If Sec_Bak_Enabled Then
                    Fprimary = LastSecFullBackupPath
                    backupPath = "Secondary"
                    Filelst = LastFullBackupFilesSecondary
                    If CheckFiles(Fprimary, Filelst, TotNoOfDB, True) = False Then
                        Return
                    End If
                Else
                    Return
                End If
            End If
            Dblst.Add(New DbDetails("Full backup files", "", ""))
            TempResult1 = DbNameList.Split(",")

            StrResult = System.Text.RegularExpressions.Regex.Split(Filelst, ",")

            ' Goes through names in DbNameList order and adds the first file whose header
            ' DatabaseName matches, ignoring case. Unzip is called on each existing .zip entry,
            ' then the header is read from the same path with ".zip" replaced by ".BAK", and that
            ' .BAK path is stored. A name with no matching file gets no row.
            For i = 0 To TempResult1.Length - 1


                For j = 0 To StrResult.Length - 1
                    If IO.File.Exists(StrResult(j)) AndAlso StrResult(j).Contains(".zip") Then Unzip(StrResult(j))
                    SetTimeDiffHdr((StrResult(j)).Replace(".zip", ".BAK"))
                    If HdrDbName.ToUpper = TempResult1(i).ToUpper Then
                        Dblst.Add(New DbDetails(HdrDbName, HdrTimeDiff, IIf(StrResult(j).Contains(".zip"), StrResult(j).Replace(".zip", ".BAK"), StrResult(j))))
                        IsFullLoaded = True
                        Exit For
                    End If
                Next

            Next

            ' The differential list is taken from the same location, primary or secondary, that
            ' supplied the full set.
            Filelst = ""
            If backupPath = "Primary" Then
                node = config_xml.SelectSingleNode("/dbbackup/LastDiffBackupFiles")
                If node IsNot Nothing Then
                    Filelst = node.InnerText
                End If
            Else
                node = config_xml.SelectSingleNode("/dbbackup/LastDiffBackupFilesSecondary")
                If node IsNot Nothing Then
                    Filelst = node.InnerText
                End If
            End If

            ' The heading is added before the check. With pathcheck False, only the entry count
            ' and the existence of each file are tested. If the check fails, the heading stays but
            ' IsDiffLoaded remains false.
            If Filelst <> "" Then
                Dblst.Add(New DbDetails("Diff backup files", "", ""))
                If CheckFiles(Fprimary, Filelst, TotNoOfDB, False) = False Then
                    Return
                End If
                TempResult1 = DbNameList.Split(",")
                StrResult = System.Text.RegularExpressions.Regex.Split(Filelst, ",")
                For i = 0 To TempResult1.Length - 1
                    For j = 0 To StrResult.Length - 1
                        SetTimeDiffHdr(StrResult(j))
                        If HdrDbName.ToUpper = TempResult1(i).ToUpper Then
                            Dblst.Add(New DbDetails(HdrDbName, HdrTimeDiff, StrResult(j)))
                            IsDiffLoaded = True
                            Exit For
                        End If
                    Next
                Next

            End If

        Catch ex As Exception
            ' Passes the error to the Activated handler, which empties the grid.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Splits the list on commas and returns True only when the directory check (if asked for and
    ''' the path is non-blank) passes, the count equals NoOfFiles, and every entry is non-blank and
    ''' exists. For example, "a.bak,b.bak" with NoOfFiles 3 fails with "File missing.". An exception
    ''' is logged and the function returns its default, False.
    ''' </summary>
    Public Function CheckFiles(ByVal path As String, ByVal files As String, ByVal NoOfFiles As Integer, Optional ByVal pathcheck As Boolean = True) As Boolean
        Dim TmpResult() As String
        Dim var, i As Integer
        Try
            If pathcheck = True Then
                If path <> "" Then
                    If FileIO.FileSystem.DirectoryExists(path) = False Then
                        msg = "System cannot find the path. Please browse the correct path"
                        Return False
                    End If
                End If
            End If
            TmpResult = System.Text.RegularExpressions.Regex.Split(files, ",")
            var = TmpResult.Length
            If var <> NoOfFiles Then
                msg = "File missing."
                Return False
            End If
            For i = 0 To TmpResult.Length - 1
                If Trim(TmpResult(i)) = "" Then
                    msg = "File name cannot be empty"
                    Return False
                End If
                If FileIO.FileSystem.FileExists(TmpResult(i)) = False Then
                    msg = "System cannot find the following file." & vbNewLine & TmpResult(i)
                    Return False
                End If
            Next
            Return True
        Catch ex As Exception
            ErrorLogger("CheckFiles", ex.Message, "ADB.log")
        End Try
    End Function

    ''' <summary>
    ''' Reads the first header row of a backup through the master database and sets HdrDbName and
    ''' HdrTimeDiff. Only days, hours and minutes are used. A failure logs and shows an error
    ''' dialog, so a loop over several unreadable files shows one dialog per file.
    ''' </summary>
    Public Sub SetTimeDiffHdr(ByVal Filepath As String)
        Dim cn_VerifyBK As New SqlConnection
        Try
            Dim da_VerifyBK As New SqlDataAdapter
            Dim cmd_VerifyBK As New SqlCommand
            cn_VerifyBK = New SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
            cn_VerifyBK.Open()
            da_VerifyBK.SelectCommand = cmd_VerifyBK
            cmd_VerifyBK.Connection = cn_VerifyBK
            Dim dt_VerifyBK As New DataTable
            cmd_VerifyBK.CommandText = "RESTORE HEADERONLY FROM DISK = @path WITH NOUNLOAD"
            cmd_VerifyBK.Parameters.AddWithValue("@path", Filepath)
            da_VerifyBK.Fill(dt_VerifyBK)

            ' HdrTimeDiff is cleared here; HdrDbName is only assigned when a header row comes
            ' back, and is cleared when the read fails.
            HdrTimeDiff = ""
            If dt_VerifyBK.Rows.Count > 0 Then
                HdrDbName = Convert.ToString(dt_VerifyBK(0)("DatabaseName"))
                HdrDbName = Trim(HdrDbName)
                ' The age is measured from BackupStartDate to now. For example, 1 day 3 h 20 min
                ' gives "1 day(s), 3 hours and 20 mins ago", 2 h 5 min gives "2 hours and 5 mins
                ' ago" and 40 min gives "40 mins ago".
                Dim HdrCrtDate As Date = dt_VerifyBK(0)("BackupStartDate")
                Dim Now_Date As Date = Now
                Dim CrtDtDiff As TimeSpan = Now_Date.Subtract(HdrCrtDate)
                If CrtDtDiff.Days > 0 Then
                    HdrTimeDiff = CrtDtDiff.Days & " day(s), "
                    HdrTimeDiff = HdrTimeDiff & CrtDtDiff.Hours & " hours and " & CrtDtDiff.Minutes & " mins ago"
                ElseIf CrtDtDiff.Hours > 0 Then
                    HdrTimeDiff = HdrTimeDiff & CrtDtDiff.Hours & " hours and " & CrtDtDiff.Minutes & " mins ago"
                Else
                    HdrTimeDiff = CrtDtDiff.Minutes & " mins ago"
                End If
            End If
            If cn_VerifyBK.State = ConnectionState.Open Then cn_VerifyBK.Close()
        Catch ex As Exception
            HdrDbName = ""
            If cn_VerifyBK.State = ConnectionState.Open Then cn_VerifyBK.Close()
            ErrorLogger("SetTimeDiffHdr", ex.Message, "ADB.log")
            ShowError(ex.Message, 0, "Error occured while backup verfication", True)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the full-backup rows only, walking down from the top and stopping at the differential
    ''' heading. One connection and command are reused for every row, with parameters cleared each
    ''' time.
    ''' </summary>
    Public Function CheckFileHeader() As Boolean
        Dim cn_VerifyBK As New SqlConnection
        Dim da_VerifyBK As New SqlDataAdapter
        Dim cmd_VerifyBK As New SqlCommand

        Try
            Dim i As Integer
            If Me.GrdDb.Rows.Count > 0 Then
                cn_VerifyBK = New SqlConnection(common_connection.getConnectionString("master", "VB.NET"))
                cn_VerifyBK.Open()
                da_VerifyBK.SelectCommand = cmd_VerifyBK
                cmd_VerifyBK.Connection = cn_VerifyBK

                For i = 0 To Me.GrdDb.Rows.Count - 1
                    If Me.GrdDb.Rows(i).Cells("DataBase").Text = "Diff backup files" Then  'Differential backup cant be tracked like this
                        Exit For
                    End If
                    If Me.GrdDb.Rows(i).Cells("Path").Text <> "" And Me.GrdDb.Rows(i).Cells("DataBase").Text <> "" Then
                        Dim dt_VerifyBK As New DataTable
                        cmd_VerifyBK.CommandText = "RESTORE HEADERONLY FROM DISK = @path WITH NOUNLOAD"
                        cmd_VerifyBK.Parameters.Clear()
                        cmd_VerifyBK.Parameters.AddWithValue("@path", Me.GrdDb.Rows(i).Cells("Path").Text)
                        da_VerifyBK.Fill(dt_VerifyBK)
                        If dt_VerifyBK.Rows.Count > 0 Then
                            ' BackupName must equal the fixed prefix "RAFB" followed by the row's
                            ' database name, ignoring case; for example, database "Sales" needs
                            ' "RAFBSALES". A mismatch or a missing header row returns False at
                            ' once.
                            If dt_VerifyBK(0)("BackupName").ToString.ToUpper = "RAFB" & Me.GrdDb.Rows(i).Cells("DataBase").Text.ToUpper Then
                                Continue For
                            End If
                        End If
                        Return False
                    End If
                Next
                Return True
            Else
                ' An empty grid fails the check. After an exception the error is shown and the
                ' function returns its default, False.
                Return False
            End If
        Catch ex As Exception
            ErrorLogger("CheckFileHeader", ex.Message, "ADB.log")
            ShowError(ex.Message, 0, "Error occurred while backup verfication", True)
        Finally
            If cn_VerifyBK.State = ConnectionState.Open Then cn_VerifyBK.Close()
        End Try
    End Function

    Private Sub ChkConfirm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkConfirm.CheckedChanged
        Try
            ' Only a change made while the box has focus counts. Programmatic Checked changes in
            ' other handlers do not reach btnRestore here, which is why those handlers set
            ' btnRestore.Enabled themselves.
            If Me.ChkConfirm.Focused = False Then Return
            If ChkConfirm.Checked = True Then
                Me.btnRestore.Enabled = True
            Else
                Me.btnRestore.Enabled = False
            End If

        Catch ex As Exception
            ErrorLogger("ChkConfirm_CheckedChanged", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Loads a set from a chosen "Backup Set" folder: one file per database from its "Full Backup"
    ''' subfolder, and differential files from the newest subfolder of "Diff Backup".
    ''' </summary>
    Private Sub BtnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowse.Click
        Dim backupSetFolderPath, DBDiff As String
        Try
            Dblst.Clear()
            backupSetFolderPath = getPath(False, True)
            If backupSetFolderPath = "" Then
                ShowAlert("Please select BackupSet folder where you have recent backup files", "Database Backup", True, False)
                Return
            End If
            ' The chosen folder's last path segment must be "Backup Set" in any case. Otherwise
            ' the handler returns silently, with Dblst already cleared.
            If backupSetFolderPath.Substring(backupSetFolderPath.LastIndexOf("\") + 1).ToUpper <> "BACKUP SET" Then
                Return
            End If

            If FileIO.FileSystem.DirectoryExists(backupSetFolderPath) Then
                If DbNameList <> "" Then
                    TotNoOfDB = DbNameList.Split(",").Length
                End If
                Dim dirInfo As System.IO.DirectoryInfo = New IO.DirectoryInfo(backupSetFolderPath)
                If FileIO.FileSystem.DirectoryExists(backupSetFolderPath & "\Full Backup") Then
                    Dblst.Add(New DbDetails("Full backup files", "", ""))
                    Dim FullBackupDir As New IO.DirectoryInfo(backupSetFolderPath & "\Full Backup")
                    Dim FullFileInfo As IO.FileInfo() = FullBackupDir.GetFiles("*.bak", IO.SearchOption.TopDirectoryOnly)
                    ' .bak files are preferred. If there are fewer than the number of databases,
                    ' the handler falls back to .zip files, calls Unzip on each and lists .bak
                    ' files again. Too few .zip files stops the load with an alert.
                    If FullFileInfo.Length < TotNoOfDB Then
                        FullFileInfo = FullBackupDir.GetFiles("*.zip", IO.SearchOption.TopDirectoryOnly)
                        If FullFileInfo.Length < TotNoOfDB Then
                            ShowAlert("Specified backupset path does not inculde required full backup files", "Database Backup", True, False)
                            Return
                        End If
                        Dim zipfiles As IO.FileInfo
                        For Each zipfiles In FullFileInfo
                            If FileIO.FileSystem.FileExists(zipfiles.FullName) Then
                                Unzip(zipfiles.FullName)
                            End If
                        Next
                        FullFileInfo = FullBackupDir.GetFiles("*.bak", IO.SearchOption.TopDirectoryOnly)
                    End If

                    Dim TempResult2() As String = DbNameList.Split(",")

                    Dim i As Integer

                    ' Each configured name takes the first file whose header DatabaseName matches
                    ' it, so the rows follow DbNameList order.
                    For i = 0 To TempResult2.Length - 1
                        Dim FulfileInfo As IO.FileInfo
                        For Each FulfileInfo In FullFileInfo

                            If FileIO.FileSystem.FileExists(FulfileInfo.FullName) Then
                                DBDiff = FulfileInfo.FullName
                                SetTimeDiffHdr(DBDiff)
                                If HdrDbName.ToUpper = TempResult2(i).ToUpper Then
                                    Dblst.Add(New DbDetails(HdrDbName, HdrTimeDiff, DBDiff))
                                    IsFullLoaded = True
                                    Exit For
                                End If
                            End If

                        Next

                    Next

                End If

                If IsFullLoaded Then
                    If FileIO.FileSystem.DirectoryExists(backupSetFolderPath & "\Diff Backup") Then

                        Dim DiffBackupDir As New IO.DirectoryInfo(backupSetFolderPath & "\Diff Backup")
                        Dim dirName As String = ""
                        Dim dirCreateDate As Date
                        Dim DiffBackupsetDir As IO.DirectoryInfo
                        ' Keeps the subfolder with the latest CreationTime. For example, of two
                        ' subfolders the one created later wins. No subfolder at all means no
                        ' differential heading or rows are added.
                        For Each DiffBackupsetDir In DiffBackupDir.GetDirectories
                            If dirName = "" Then
                                dirName = DiffBackupsetDir.FullName
                                dirCreateDate = DiffBackupsetDir.CreationTime
                            Else
                                If dirCreateDate < DiffBackupsetDir.CreationTime Then
                                    dirCreateDate = DiffBackupsetDir.CreationTime
                                    dirName = DiffBackupsetDir.FullName
                                End If
                            End If
                        Next
                        Dim strResult() As String = DbNameList.Split(",")
                        If dirName <> "" Then
                            Dblst.Add(New DbDetails("Diff backup files", "", ""))
                            Dim diffFileDir As New IO.DirectoryInfo(dirName)
                            Dim strDbname As String
                            Dim i As Integer
                            Dim Diff_file_info As IO.FileInfo

                            For i = 0 To strResult.Length - 1

                                ' Every file in that folder is read, whatever its extension, and
                                ' matched by header DatabaseName. The row name also comes from
                                ' the header DatabaseName.
                                For Each Diff_file_info In diffFileDir.GetFiles

                                    If FileIO.FileSystem.FileExists(Diff_file_info.FullName) Then
                                        DBDiff = Diff_file_info.FullName

                                        SetTimeDiffHdr(DBDiff)
                                        If HdrDbName.ToUpper = strResult(i).ToUpper Then
                                            strDbname = HdrDbName
                                            Dblst.Add(New DbDetails(strDbname, HdrTimeDiff, DBDiff))
                                            IsDiffLoaded = True
                                        End If

                                    End If

                                Next
                            Next

                        End If


                        Me.GrdDb.DataSource = Dblst
                        Me.GrdDb.DataBind()
                        ' The set counts as complete only when the row count equals two headings
                        ' plus two rows per database; for example, 3 databases need 8 rows.
                        ' Otherwise the browse button and confirmation box are left as they were.
                        If IsFullLoaded And IsDiffLoaded And Me.GrdDb.Rows.Count = (TotNoOfDB * 2) + 2 Then
                            Me.BtnBrowse.Visible = False
                            Me.ChkConfirm.Enabled = True
                            Me.lblmsg.Text = precaution
                        End If

                    Else
                        ' Without a "Diff Backup" folder the full set alone is accepted, and the
                        ' restore will then use RECOVERY on the full backups.
                        Me.GrdDb.DataSource = Dblst
                        Me.GrdDb.DataBind()
                        IsDiffLoaded = False
                        Me.BtnBrowse.Visible = False
                        Me.ChkConfirm.Enabled = True
                        Me.lblmsg.Text = precaution
                    End If


                End If
            End If

        Catch ex As Exception
            ErrorLogger("BtnBrowse_Click", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' After the databases are restored, copies the device configuration files kept beside the
    ''' first full backup into a local folder, and points the matching settings rows at the copies.
    ''' Errors are only logged, so the restore is still reported as successful.
    ''' </summary>
    Public Sub restore_device_config()

        Dim cn_badevice_config As New classConnection(common_connection.getLocalData("DBName", "LOCAL"))

        Try

            Dim sql_lastbkpath, sql_copypath, device_config As String
            ' Row 1 is the first full-backup file. InStrRev gives the 1-based position of the last
            ' backslash, so the folder keeps its trailing backslash; for example, "D:\Backup
            ' Set\Full Backup\Sales.BAK" gives "D:\Backup Set\Full Backup\".
            sql_lastbkpath = Me.GrdDb.Rows(1).Cells("Path").Value.ToString
            sql_lastbkpath = sql_lastbkpath.Substring(0, InStrRev(sql_lastbkpath, "\")) ' Sql backup folder path

            ' The local copy folder is deleted and recreated on each run, so files from an earlier
            ' restore do not remain. The "deviceconfig" subfolder is copied in only when the
            ' backup folder exists.
            sql_copypath = RPOSPath & "\Deviceconfig_Autobackup"
            If IO.Directory.Exists(sql_copypath) Then
                IO.Directory.Delete(sql_copypath, True)
            End If
            IO.Directory.CreateDirectory(sql_copypath)
            If IO.Directory.Exists(sql_lastbkpath) Then
                CopyDirectory(sql_lastbkpath & "deviceconfig\", sql_copypath, True)
            End If

            ' Depending on Str_productName, each copied file updates the profile row whose name or
            ' id equals the file name without its extension. Single quotes are doubled so the
            ' values stay valid SQL string literals.
            If IO.Directory.Exists(sql_copypath) Then
                For Each device_config In IO.Directory.GetFiles(sql_copypath)
                    If Str_productName = "RPOS6" Then
                        cn_badevice_config.ExecuteQry("update med_barprint_profile set mbp_filename = '" & (sql_copypath & "\" & IO.Path.GetFileName(device_config)).Replace("'", "''") & "' where mbp_name = '" & IO.Path.GetFileNameWithoutExtension(device_config).Replace("'", "''") & "'", True)
                    ElseIf Str_productName = "RPOS7" Then
                        cn_badevice_config.ExecuteQry("update med_barcode_profile set mbp_profile_path = '" & (sql_copypath & "\" & IO.Path.GetFileName(device_config)).Replace("'", "''") & "' where mbp_profile_id =  '" & IO.Path.GetFileNameWithoutExtension(device_config).Replace("'", "''") & "'", True)
                    End If
                Next
            End If
            ' For one product value, a copied "275.txt" is written into the settings row keyed
            ' 275.
            If Str_productName = "RPOS6" AndAlso IO.File.Exists(sql_copypath & "\275.txt") Then
                cn_badevice_config.ExecuteQry("update DEVICE_SETTINGS_LIST_DTL set DSLD_VALUES = '" & sql_copypath.Replace("'", "''") & "\275.txt' where DSLD_PK =275", True)
            End If

        Catch ex As Exception
            WriteLog("Proc: restore_device_config" & vbNewLine & ex.Message, False, "ADB.log")
        Finally
            cn_badevice_config = Nothing
        End Try
    End Sub

End Class
