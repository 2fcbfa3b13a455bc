' Backs the backup-schedule settings dialog. Load copies the shared module-level settings (backup
' folders, schedule times, retention days, differential interval, flags) into the controls. OK
' validates the chosen folders and intervals, writes the values back to those shared settings,
' works out the next full-backup time, hands off to frmMain or ModCommon to apply and persist
' them, then closes and disposes the form. The two browse handlers fill lblPrimary and
' lblSecondary, which OK checks again before saving, so Load must run first to seed those labels.
Imports RalneRex.ModCommon
Imports Infragistics.Win.UltraWinGrid
Imports System.IO

Partial Public Class frmFullScheduling
    Inherits System.Windows.Forms.Form

    Private Sub frmFullScheduling_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' For marketing-partner or dealership builds, the database-check, cloud and Google
            ' Drive controls are hidden, leaving only the local backup settings.
            If objAP.isMarketingPartner Or objAP.IsDealerShipProgram Then

                UltraLabel18.Visible = False
                UltraLabel19.Visible = False
                UltraLabel22.Visible = False
                ChkDBCheck.Visible = False
                DBCheckCombo.Visible = False
                UltraLabel26.Visible = False
                UltraLabel24.Visible = False
                UltraLabel25.Visible = False
                Me.rb_gdrive.Visible = False
                Me.gdrive_login_label.Visible = False
                Me.gdrive_uname.Visible = False
                Me.gdrive_email.Visible = False
                Me.gdrive_login.Visible = False
                Me.gdrive_pic.Visible = False
                Me.gdrive_logout.Visible = False
                Me.UltraLabel27.Visible = False
                Me.lblcloudinfo.Visible = False

            End If

            CmbDays.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
            Me.Text = objAP.pAPP_CompanyName & " Auto Backup : Schedule - Settings"

            If FullBackupEnabled = True Then
                ChkFBYes.Checked = True
                DtSch1.Enabled = True
                DtSch2.Enabled = True
                ChkSch1.Checked = True
                ChkSch2.Checked = True
            Else
                ChkFBYes.Checked = False
                BtnBrowse1.Enabled = True
                btnbrowse2.Enabled = True

                ChkSecBackup.Enabled = True
                CmbDays.Enabled = True
                DtSch1.Enabled = False
                DtSch2.Enabled = False
                ChkSch1.Enabled = False
                ChkSch2.Enabled = False
            End If

            ' An empty stored path shows the placeholder text. OK and BtnBrowse2 check for this
            ' exact placeholder string, so the text must stay identical in all three places.
            lblPrimary.Text = FB_Pri_Loc
            If lblPrimary.Text = "" Then lblPrimary.Text = "<Select backup folder>"

            lblSecondary.Text = FB_Sec_Loc
            If lblSecondary.Text = "" Then lblSecondary.Text = "<Select backup folder>"

            ChkSch1.Checked = FB_S1Enabled
            DtSch1.Enabled = ChkSch1.Checked
            ChkSch2.Checked = FB_S2Enabled
            DtSch2.Enabled = ChkSch2.Checked
            ChkSecBackup.Checked = Sec_Bak_Enabled
            lblSecondary.Enabled = ChkSecBackup.Checked
            btnbrowse2.Enabled = ChkSecBackup.Checked
            btnbrowse2.Visible = ChkSecBackup.Checked

            CmbDays.Text = Delete_days
            ' Builds today's date joined to the stored first schedule time. This relies on
            ' dateformat and timeformat producing a string that converts back to a date.
            FB_Timescheduler.Value = Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)
            ' The "hh:mm tt" format must match the one btnOk_Click uses when it checks whether a
            ' schedule time was edited.
            DtSch1.Text = FB_Sch1.ToString("hh:mm tt")
            DtSch2.Text = FB_Sch2.ToString("hh:mm tt")

            ChkDBEnabled.Checked = DiffBackupEnabled
            cmbMin.Text = ForEveryNMins
            chkCompress.Checked = CompressEnabled
            chk_deletebak.Checked = DelBAKEnabled
            lblmonthLocation.Text = MonthEndBackupLocation

            ' Records each loaded value on the control's Tag, keeping a copy of the settings as
            ' they stood when the dialog opened.
            DtSch1.Tag = DtSch1.Text
            DtSch2.Tag = DtSch2.Text
            cmbMin.Tag = cmbMin.Text
            lblPrimary.Tag = lblPrimary.Text
            lblSecondary.Tag = lblSecondary.Text
            CmbDays.Tag = CmbDays.Text
            ChkSecBackup.Tag = ChkSecBackup.Checked

            DBCheckCombo.Text = CheckDatabaseInterval
            ChkDBCheck.Checked = HttpListenerEnabled
            ChkWakeUp.Checked = WakeUpEnabled

            ' On first run there is nothing to cancel back to. Cancel is hidden, OK takes its
            ' place, and the defaults button gets focus.
            If FirstRun Then
                btnDefault.Visible = True
                BtnCancel.Visible = False
                btnOk.Location = BtnCancel.Location
                btnDefault.Select()
                btnDefault.Focus()
            Else
                btnDefault.Visible = False
                BtnCancel.Select()
                BtnCancel.Focus()

            End If

            ' The Google Drive login controls are hidden here for every build, not only partner
            ' builds. Only the radio button reflects the stored upload flag.
            Me.Cursor = Windows.Forms.Cursors.Default
            Me.gdrive_email.Visible = False
            Me.gdrive_uname.Visible = False
            Me.gdrive_pic.Visible = False
            Me.gdrive_login.Visible = False
            Me.gdrive_logout.Visible = False
            Me.gdrive_login_label.Visible = False

            If GdriveuloadEnabled = True Then
                rb_gdrive.Checked = True
            End If

        Catch ex As Exception
            ModCommon.ErrorLogger("frmFullScheduling_Load", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Validates the form in a fixed order, stopping at the first failure with a message and focus
    ''' on the related control. It then commits the settings, schedules the next full backup and
    ''' either starts first-run setup or saves the configuration.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click

        Try

            Dim sch1daychange As Boolean = False
            Dim bkpflderchange As Boolean = False

            Dim ruploadchange As Boolean = False


            Dim currloc As Short

            ' Primary is compulsory. After this check the label holds at least one character, so
            ' the Substring on the last character below cannot go out of range.
            If Trim(lblPrimary.Text) = "<Select backup folder>" Or Trim(lblPrimary.Text) = "" Then
                MsgBox("Please select primary backup folder", MsgBoxStyle.Exclamation, _
                                      objAP.pAPP_CompanyName & " Database Backup")
                BtnBrowse1.Focus() : Exit Sub
            End If

            ' A trailing "\" is appended so that later path comparisons and FB_Pri_Loc always end
            ' in a separator.
            If lblPrimary.Text.Substring(lblPrimary.Text.Length - 1, 1) <> "\" Then
                lblPrimary.Text = lblPrimary.Text & "\" 'Appending '\' at the end of path
            End If

            ' The secondary folder is checked only when secondary backup is ticked. An unticked
            ' box skips all secondary validation.
            If Me.ChkSecBackup.Checked And (Trim(lblSecondary.Text) = "<Select backup folder>" Or Trim(lblSecondary.Text) = "<Backup path not set>") Then
                MsgBox("Please select secondary backup folder", MsgBoxStyle.Exclamation, _
                                       objAP.pAPP_CompanyName & " Database Backup")
                btnbrowse2.Focus() : Exit Sub
            End If

            If Me.ChkSecBackup.Checked And lblSecondary.Text.Substring(lblSecondary.Text.Length - 1, 1) <> "\" Then
                lblSecondary.Text = lblSecondary.Text & "\"
            End If

            If Not FileIO.FileSystem.DirectoryExists(lblPrimary.Text) Then
                MsgBox("Primary path does not exists", MsgBoxStyle.Exclamation, _
                                      objAP.pAPP_CompanyName & " Database Backup")
                BtnBrowse1.Focus() : Exit Sub
            End If

            If Me.ChkSecBackup.Checked And Not FileIO.FileSystem.DirectoryExists(lblSecondary.Text) Then
                MsgBox("Secondary path does not exists", MsgBoxStyle.Exclamation, _
                                      objAP.pAPP_CompanyName & " Database Backup")
                btnbrowse2.Focus() : Exit Sub
            End If

            ' Rejects a secondary folder that is the same as the primary or lies inside it,
            ' comparing case-insensitively on the shorter path.
            If Not Trim(lblPrimary.Text) = "<Select backup folder>" And _
            (Not Trim(lblSecondary.Text) = "<Select backup folder>" Or Not Trim(lblSecondary.Text) = "<Backup path not set>") And Me.ChkSecBackup.Checked Then 'if both primary and secondary path not selected then no need to compare

                ' currloc is the shorter path's length less its trailing "\". Example: primary
                ' "D:\Bak\" (7) and secondary "D:\Bak\Sub\" (11) give currloc 6, both prefixes
                ' read "D:\Bak", and the pair is rejected. Equal lengths take the secondary
                ' branch.
                If lblPrimary.Text.Length < lblSecondary.Text.Length Then
                    If lblPrimary.Text.Substring(lblPrimary.Text.Length - 1, 1) <> "\" Then
                        currloc = lblPrimary.Text.Length
                    Else : currloc = lblPrimary.Text.Length - 1
                    End If
                Else
                    If lblSecondary.Text.Substring(lblSecondary.Text.Length - 1, 1) <> "\" Then
                        currloc = lblSecondary.Text.Length
                    Else : currloc = lblSecondary.Text.Length - 1
                    End If
                End If
                ' Because only the prefix is compared, "D:\Bak\" against "D:\Bakery\" also matches
                ' on "D:\Bak" and is rejected.
                If Trim(lblPrimary.Text.Substring(0, currloc)).ToUpper = Trim(lblSecondary.Text.Substring(0, currloc)).ToUpper Then
                    MsgBox("Primary and Secondary backup location cannot be same.", MsgBoxStyle.Exclamation, _
                                         objAP.pAPP_CompanyName & " Database Backup")
                    btnbrowse2.Focus() : Exit Sub
                End If
            End If

            If CmbDays.Text = "" Then
                MsgBox("Choose number of days the backup files should be kept", MsgBoxStyle.Exclamation, _
                                      objAP.pAPP_CompanyName & " Database Backup")
                CmbDays.Focus() : Exit Sub
            ElseIf cmbMin.Text = "" Then
                MsgBox("Select time interval for differential backup", MsgBoxStyle.Exclamation, _
                                       objAP.pAPP_CompanyName & " Database Backup")
                cmbMin.Focus() : Exit Sub
            End If

            ' A change to the differential interval or the secondary-backup toggle needs
            ' confirmation. Answering No closes the form without saving anything. A non-numeric
            ' interval makes CDbl throw, which lands in the Catch below.
            If CDbl(cmbMin.Text) <> ForEveryNMins Or ChkSecBackup.Checked <> Sec_Bak_Enabled Then
                If MessageBox.Show("Saving Backup configuration  will initiate Full Backup now." & vbCrLf & _
                                   "Do you wish to save.?", objAP.pAPP_CompanyName & " Database Backup", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                    Me.Close() : Me.Dispose() : Exit Sub
                End If
            End If

            ' The form is hidden before the shared settings are changed, so the user no longer
            ' sees it while the save work runs.
            Me.Hide()

            FullBackupEnabled = ChkFBYes.Checked
            FB_S1Enabled = ChkSch1.Checked
            FB_S2Enabled = ChkSch2.Checked
            Sec_Bak_Enabled = ChkSecBackup.Checked
            DBSecBackupEnabled = ChkSecBackup.Checked

            ' Both schedule checks set the same sch1daychange flag. Either time differing from its
            ' stored value counts as a schedule change.
            If ChkFBYes.Checked Then

                If DtSch1.Text <> "" Then
                    If FB_Sch1.ToString("hh:mm tt") <> DtSch1.Text Then sch1daychange = True
                End If
                If DtSch2.Text <> "" Then
                    If FB_Sch2.ToString("hh:mm tt") <> DtSch2.Text Then sch1daychange = True
                End If
            End If

            ' A changed primary or secondary folder takes priority below and triggers
            ' frmMain.SetConfigAndTimers(True) in place of the plain schedule update.
            If FB_Pri_Loc <> lblPrimary.Text Then
                FB_Pri_Loc = lblPrimary.Text
                bkpflderchange = True
            End If

            If FB_Sec_Loc <> lblSecondary.Text Then
                FB_Sec_Loc = lblSecondary.Text
                bkpflderchange = True
            End If

            ' Differential backup is set on here whatever the form shows. ChkDBEnabled is not read
            ' in this method.
            DiffBackupEnabled = True
            ForEveryNMins = Val(cmbMin.Text)
            CompressEnabled = chkCompress.Checked
            DelBAKEnabled = chk_deletebak.Checked
            MonthEndBackupLocation = lblmonthLocation.Text
            Delete_days = Val(CmbDays.Text)
            CheckDatabaseInterval = Val(DBCheckCombo.Text)
            HttpListenerEnabled = ChkDBCheck.Checked
            WakeUpEnabled = ChkWakeUp.Checked
            ' Applies the wake-up setting straight away rather than waiting for the XML save.
            toggleWakeUpTrigger(WakeUpEnabled)

            FB_Sch1 = (FB_Timescheduler.Value.ToShortTimeString)
            FB_Sch2 = (FB_Timescheduler.Value.ToShortTimeString)
            ' Picks the next full-backup time. Use today's first slot if it is still ahead, else
            ' today's second slot, else the first slot tomorrow. Example: at 14:00 with both slots
            ' at 09:00, both have passed, so RaiseFBon becomes tomorrow at 09:00.
            If Now.ToString(dateformat) & FB_Sch1.ToString(timeformat) < Now Then

                If Now.ToString(dateformat) & FB_Sch2.ToString(timeformat) < Now Then
                    'Both schedule values would have lapsed.So raise next backup on schedule1 time 
                    'which is nearest to time now
                    RaiseFBon = CDate(Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)).AddDays(1)
                Else : RaiseFBon = Now.ToString(dateformat) & FB_Sch2.ToString(timeformat)
                End If
            Else : RaiseFBon = Now.ToString(dateformat) & FB_Sch1.ToString(timeformat)
            End If

            ' First run registers the app at startup and applies the timers without saving. It
            ' closes before SaveADBXML, so the XML is not written here.
            If FirstRun Then
                AddToStartUp()
                FirstRun = False
                frmMain.SetConfigAndTimers(False) 'Dont save now, will save later
                Me.Close() : Me.Dispose() : Exit Sub
            End If

            ' During reconfiguration neither the timer reset nor the picker copy runs. Otherwise a
            ' folder change resets the timers, and a time-only change copies the picker values
            ' into FB_Sch1 and FB_Sch2.
            If Not IsReConfig Then  'For Normal config and set time interval and start up toggle
                If bkpflderchange Then
                    frmMain.SetConfigAndTimers(True)
                ElseIf sch1daychange Then
                    FB_Sch1 = CDate(DtSch1.Text)
                    FB_Sch2 = CDate(DtSch2.Text)
                End If
            End If

            ' Writes the settings to disk. Every branch that reaches here has already set the
            ' shared values above.
            ModCommon.SaveADBXML()
            ModCommon.ShowAlert("Backup details saved", objAP.pAPP_CompanyName & " Database Backup", True, False)

            ' After the first Google Drive login, existing full and differential backups are
            ' uploaded once, then the flag is cleared so later saves skip this step.
            If Gdrive_firstlogin = True Then
                ModCommon.ShowAlert("Uploading existing full and diff backup to Google drive", objAP.pAPP_CompanyName & " Database Backup", True, False)
                UpdateCurrentBackup()
                Gdrive_firstlogin = False
            End If

            Me.Close() : Me.Dispose()

        Catch ex As Exception
            ' Any exception during validation or saving is reported and logged. The form is
            ' closed, but unlike the success path it is not disposed here.
            ModCommon.ShowAlert("Scheduling : Save Failed ", "Database Backup", True, False)
            ModCommon.WriteLog("Scheduling : Save Failed " & vbCrLf & ex.Message, False, "ADB.log")
            Me.Close()
        End Try
    End Sub

    Private Sub BtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCancel.Click
        ' Truncates configTrackLog to empty before closing, so no settings are committed.
        ModCommon.configTrackLog.Length = 0
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub BtnBrowse1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnBrowse1.Click
        Try

            ' getPath returns "" when no folder is chosen, which leaves the label unchanged.
            Dim tempprimpath As String = ModCommon.getPath(True, True)

            ' A trailing "\" is added to both sides so that "D:\Bak" does not match "D:\Backup".
            ' Example: month location "D:\Bak\Month" with a chosen "D:\Bak" gives "D:\Bak\Month\"
            ' containing "D:\Bak\", which is refused.
            If tempprimpath <> "" And lblmonthLocation.Text <> "" And (lblmonthLocation.Text & "\").Contains(tempprimpath & "\") Then 'just checking contains might throw error if no path is there in textbox and just pressed Enter key 

                MsgBox("This path already mapped for monthly backup")
                Exit Sub

            ElseIf tempprimpath <> "" Then

                ' A folder holding any file, searching all subfolders, gets an "AutoBackup"
                ' subfolder, created if missing, which becomes the primary path. An empty folder
                ' is used as it is. The label gets no trailing "\", which btnOk_Click adds later.
                If (Directory.GetFiles(tempprimpath, "*.*", SearchOption.AllDirectories).Count > 0) Then

                    If Not Directory.Exists(tempprimpath & "\AutoBackup") Then Directory.CreateDirectory(tempprimpath & "\AutoBackup")
                    lblPrimary.Text = tempprimpath & "\AutoBackup"

                Else
                    lblPrimary.Text = tempprimpath

                End If
            End If

        Catch ex As Exception
            ModCommon.ErrorLogger("BtnBrowse1_Click", ex.Message, "ADB.log")
        End Try

    End Sub

    ''' <summary>
    ''' Chooses the secondary folder with the same month-location and AutoBackup rules as the
    ''' primary. It also requires a primary first and refuses a folder on the primary's drive.
    ''' </summary>
    Private Sub BtnBrowse2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnbrowse2.Click

        Try

            ' Secondary selection depends on the primary, since the drive check below reads the
            ' primary label's first characters.
            If Trim(lblPrimary.Text) = "" Or Trim(lblPrimary.Text) = "<Select backup folder>" Then
                MsgBox("First select primary backup folder", MsgBoxStyle.Information, _
                                       objAP.pAPP_CompanyName & " database backup")
                BtnBrowse1.Focus() : Exit Sub
            End If

            Dim tempsecpath As String = ModCommon.getPath(True, True)

            If tempsecpath <> "" Then
                ' Compares the first three characters, such as "D:\", so any two folders on the
                ' same drive are refused. A path shorter than three characters makes Substring
                ' throw, which the Catch logs.
                If lblPrimary.Text.Substring(0, 3) = tempsecpath.Substring(0, 3) Then
                    MsgBox("Both primary and secondary location cannot be on same drive", MsgBoxStyle.Information, _
                                       objAP.pAPP_CompanyName & " database backup")
                    BtnBrowse1.Focus() : Exit Sub
                End If
            End If

            If tempsecpath <> "" And lblmonthLocation.Text <> "" And (lblmonthLocation.Text & "\").Contains(tempsecpath & "\") Then 'just checking contains might throw error if no path is there in textbox and just pressed Enter key 

                MsgBox("This path already mapped for monthly backup")
                Exit Sub
            ElseIf tempsecpath <> "" Then

                ' Same rule as the primary: a folder that already holds files gets an "AutoBackup"
                ' subfolder, and an empty folder is used directly.
                If (Directory.GetFiles(tempsecpath, "*.*", SearchOption.AllDirectories).Count > 0) Then

                    If Not Directory.Exists(tempsecpath & "\AutoBackup") Then Directory.CreateDirectory(tempsecpath & "\AutoBackup")
                    lblSecondary.Text = tempsecpath & "\AutoBackup"

                Else
                    lblSecondary.Text = tempsecpath

                End If
            End If

        Catch ex As Exception
            ModCommon.ErrorLogger("BtnBrowse2_Click", ex.Message, "ADB.log")
        End Try
    End Sub

End Class
