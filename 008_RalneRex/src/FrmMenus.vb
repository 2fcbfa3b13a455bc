' A small menu form offers schedule, backup log, restore, cloud upload and help entries, and
' forwards each choice to FrmMain, FrmRestore or ModCommon. On load it picks an install path from
' the product name, shows the company logo if one is there, and places itself at the bottom-right
' corner above the taskbar. Each time it is activated it rebuilds a tooltip from the last
' BackupLog.xml entry. While ModCommon reports a backup or restore in progress, the schedule,
' restore and upload actions return early. Most handlers catch exceptions and write them to
' ADB.log.
Imports System.Xml
Imports System.Text
Public Class FrmMenus
    ''' <summary>
    ''' Created on the first activation and reused after that; FrmMenus_Disposed releases it.
    ''' </summary>
    Private toolTipSummaryFules As ToolTip
    ''' <summary>
    ''' Kept in a field so FrmMenus_Disposed can dispose it; Image.FromFile keeps the file locked
    ''' until then.
    ''' </summary>
    Private companyLogoImage As System.Drawing.Image
#Region "Form Activated"
    Private Sub FrmMenus_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try

            ' While a job runs, the menu panel is hidden, the main panel is disabled and the
            ' progress label names the job; nothing here turns them back on.
            If ModCommon.IsBackupInProgress Or ModCommon.IsRestoreInProgress Then
                Panel1.Visible = False
                Me._mainPanel.Enabled = False
                If ModCommon.IsBackupInProgress Then
                    Me._lblShowProgress.Text = "Backing up your database.."
                Else
                    Me._lblShowProgress.Text = "Restoring database.."
                End If

                ModCommon.SetControlsInSchedule(False, "Backup")
            End If
            ' Lets pending UI messages run so the progress state paints before the log file is
            ' read.
            Application.DoEvents()
            If toolTipSummaryFules Is Nothing Then
                toolTipSummaryFules = New ToolTip()
            End If
            Dim xmlSumry As XmlDocument = New XmlDocument()
            xmlSumry.Load(ModCommon.AppPath & "\BackupLog.xml")
            Dim Row As XmlNode
            Dim Logdetail As XmlNodeList
            Dim sb As StringBuilder = New StringBuilder()
            Logdetail = xmlSumry.SelectNodes("/BACKUPLOG")
            ' Takes the last child of the BACKUPLOG root as the newest entry; an empty or missing
            ' log raises an exception, which is logged below and leaves the tooltip as it was.
            Row = Logdetail.Item(0).ChildNodes(Logdetail.Item(0).ChildNodes.Count - 1)

            ' Child nodes are read by position: 0 is a dd/MM/yyyy date that is parsed and shown
            ' again in the current culture's format, 2 is the time, 1 is the type and 4 is the
            ' link. Child 3 is not shown.
            sb.Append("Date : " & CStr(DateTime.ParseExact(Row.ChildNodes(0).InnerText, "dd/MM/yyyy", Nothing))).AppendLine()
            sb.Append("Time : " & Row.ChildNodes(2).InnerText).AppendLine()
            sb.Append("Type : " & Row.ChildNodes(1).InnerText).AppendLine()
            sb.Append("Link : " & Row.ChildNodes(4).InnerText).AppendLine()

            toolTipSummaryFules.SetToolTip(Me.lblbackuplog, sb.ToString())
        Catch ex As Exception
            ModCommon.ErrorLogger("FrmMenus_Activated", ex.Message, "ADB.log")
        End Try
    End Sub
#End Region
#Region "KeyDown event"
    Private Sub FrmMenus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form and then disposes it, which runs FrmMenus_Disposed.
        If e.KeyCode = Keys.Escape Then
            Me.Close()
            Me.Dispose()
        End If
    End Sub
#End Region
#Region "Form Load"
    Private Sub FrmMenus_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Text = objAP.pAPP_CompanyName & " Database Service Engine"
            ' The product name selects which local setting holds the install path. Any other name
            ' leaves RPOSPath with the value it already had.
            If Str_productName.ToUpper().Trim() = "RPOS7" Then
                RPOSPath = common_connection.getLocalData("RPOS7PATH", "LOCAL")
            ElseIf Str_productName.ToUpper().Trim() = "RPOS6" Then
                RPOSPath = common_connection.getLocalData("RPOSPATH", "LOCAL")
            ElseIf Str_productName.ToUpper().Trim() = "DE" Then
                RPOSPath = common_connection.getLocalData("DEPATH", "LOCAL")
            End If
            Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

            If System.IO.File.Exists(RPOSPath + "\Resources\Logos\Company_Logo.jpg") Then
                companyLogoImage = System.Drawing.Image.FromFile(RPOSPath + "\Resources\Logos\Company_Logo.jpg")
                imgcompanylogo.Image = companyLogoImage
            End If

            ' X is the screen width minus the form width. Y is the screen height minus the taskbar
            ' height minus the form height, for example 1080 - 40 - 300 = 740, which puts the form
            ' just above the taskbar.
            Me.Location = New System.Drawing.Point(Screen.PrimaryScreen.Bounds.Width - Me.Width, (My.Computer.Screen.Bounds.Height - (My.Computer.Screen.Bounds.Height - My.Computer.Screen.WorkingArea.Height) - Me.Height))
            ' Pending error messages are shown only when no backup or restore is running.
            If Not ModCommon.IsBackupInProgress And Not ModCommon.IsRestoreInProgress Then
                ModCommon.displayErrorMsg()
            End If
        Catch ex As Exception
            ModCommon.ErrorLogger("FrmMenus_Load", ex.Message, "ADB.log")
        End Try
    End Sub
#End Region
#Region "Schedule Menu box"
    Private Sub lblSchedule_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblbackuplog.MouseEnter, lblSchedule.MouseEnter, lblRestore.MouseEnter, lblupload.MouseEnter

        Try
            ' Schedule and restore do not highlight while a job runs, but backup log and upload
            ' always do. Every label wired here must be an UltraLabel, or DirectCast throws.
            If (sender Is lblSchedule) OrElse (sender Is lblRestore) Then
                If ModCommon.IsRestoreInProgress OrElse ModCommon.IsBackupInProgress Then
                    Return
                End If
            End If
            Dim lnl As Infragistics.Win.Misc.UltraLabel = DirectCast(sender, Infragistics.Win.Misc.UltraLabel)
            lnl.BorderStyleOuter = CType(13, Infragistics.Win.UIElementBorderStyle)
            lnl.Appearance.BorderColor = System.Drawing.Color.DarkGray
        Catch ex As Exception
            ModCommon.ErrorLogger("lblSchedule_MouseEnter", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub lblSchedule_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblbackuplog.MouseLeave, lblSchedule.MouseLeave, lblRestore.MouseLeave, lblupload.MouseLeave
        Try
            ' Undoes the hover border set in lblSchedule_MouseEnter.
            Dim lnl As Infragistics.Win.Misc.UltraLabel = DirectCast(sender, Infragistics.Win.Misc.UltraLabel)
            lnl.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
            lnl.Appearance.BorderColor = System.Drawing.Color.White
        Catch ex As Exception
            ModCommon.ErrorLogger("lblSchedule_MouseLeave", ex.Message, "ADB.log")
        End Try
    End Sub
    Private Sub lblSchedule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblSchedule.Click
        Try
            If ModCommon.IsBackupInProgress Or ModCommon.IsRestoreInProgress Then
                Return
            End If
            FrmMain.FullScheduling()
        Catch ex As Exception
            ModCommon.ErrorLogger("lblSchedule_Click", ex.Message, "ADB.log")
        End Try
    End Sub
#End Region
#Region "BackupLog Menu box"
    Private Sub lblbackuplog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblbackuplog.Click
        Try
            FrmMain.BackupLog()
        Catch ex As Exception
            ModCommon.ErrorLogger("lblbackuplog_Click", ex.Message, "ADB.log")
        End Try
    End Sub
#End Region
#Region "Restore Menu box"
    Private Sub lblRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblRestore.Click
        Try
            ' A pending Google Drive upload blocks restore before anything else happens.
            If ModCommon.getpendingGdrive = True Then
                ModCommon.ShowAlert("Backup are uplaoding to Google drive,Restore after upload is completed", objAP.pAPP_CompanyName & " Database Backup", True, False)
            Else
                Try
                    Dim p() As System.Diagnostics.Process
                    ' Any running bkpuloadgdrive processes are ended before the in-progress check,
                    ' so they are stopped even when the restore then returns early. Errors while
                    ' killing them are ignored.
                    p = System.Diagnostics.Process.GetProcessesByName("bkpuloadgdrive")
                    For Each pc As Process In p
                        pc.Kill()
                    Next
                Catch ex As Exception
                End Try
                If ModCommon.IsBackupInProgress Or ModCommon.IsRestoreInProgress Then
                    Return
                End If

                ' Uses the single default FrmRestore instance: it is brought to the front if
                ' already open, otherwise it is shown.
                If FrmRestore.Visible Then
                    FrmRestore.Activate()
                Else
                    FrmRestore.Show()
                End If
            End If
        Catch ex As Exception
            ModCommon.ErrorLogger("lblRestore_Click", ex.Message, "ADB.log")
        End Try
    End Sub
#End Region
#Region "BackupUpload Menu box"
    Private Sub lblupload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblupload.Click
        Try
            If ModCommon.IsBackupInProgress Or ModCommon.IsRestoreInProgress Then
                Return
            End If
            FrmMain.Cloudbkpupload()
        Catch ex As Exception
            ModCommon.ErrorLogger("lblSchedule_Click", ex.Message, "ADB.log")
        End Try
    End Sub
#End Region
    Private Sub _lblErrorMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _lblErrorMsg.Click
        Try
            ' The menu closes first and then the user is notified.
            Me.Close()
            ModCommon.notifyUser(True)
        Catch ex As Exception
            ModCommon.ErrorLogger("_lblErrorMsg_Click", ex.Message, "ADB.log")
        End Try
    End Sub


    Private Sub HelpLabel_Click(sender As System.Object, e As System.EventArgs) Handles HelpLabel.Click
        Try
            ModCommon.BrowseRestoreInfo()
        Catch ex As Exception
            ModCommon.ErrorLogger("lblrestorehelp_Click", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub FrmMenus_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Releases the tooltip and the logo image, then sets both fields to Nothing so neither is
        ' disposed twice.
        If toolTipSummaryFules IsNot Nothing Then
            toolTipSummaryFules.Dispose()
            toolTipSummaryFules = Nothing
        End If
        If companyLogoImage IsNot Nothing Then
            companyLogoImage.Dispose()
            companyLogoImage = Nothing
        End If
    End Sub
End Class
