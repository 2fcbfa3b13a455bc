' Event handlers and helpers for the scheduling form cover backup schedule options, backup folder
' selection, saving defaults and the cloud drive sign-in. Most checkbox handlers return unless
' their control has focus, so only a user click acts; Checked values set in code do not run the
' other handlers. Saving writes the settings with SaveADBXML and then refreshes the main form
' through SetConfigAndTimers and Checkdbsize. The drive radio button checks the OS and the
' registry framework version before it shows stored account details or the sign-in button.
Imports System.IO

Partial Public Class frmFullScheduling
    Inherits System.Windows.Forms.Form

    Private Sub ChkFBYes_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkFBYes.CheckedChanged
        Try
            ' Because of this guard, setting ChkSch1 and ChkSch2 below does not run their
            ' handlers, so the date pickers are enabled or disabled here directly.
            If ChkFBYes.Focused = False Then Exit Sub

            If ChkFBYes.Checked Then
                BtnBrowse1.Enabled = True
                btnbrowse2.Enabled = True
                ChkSecBackup.Enabled = True
                DtSch1.Enabled = True
                DtSch2.Enabled = True
                ChkSch1.Checked = True
                ChkSch2.Checked = True
            Else
                BtnBrowse1.Enabled = True
                btnbrowse2.Enabled = True
                ChkSecBackup.Enabled = True
                CmbDays.Enabled = True
                DtSch1.Enabled = False
                DtSch2.Enabled = False
                ChkSch1.Checked = False
                ChkSch2.Checked = False

            End If
        Catch ex As Exception
            ErrorLogger("ChkFBYes_CheckedChanged", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub ChkSch1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkSch1.CheckedChanged
        Try
            If ChkSch1.Focused = False Then Exit Sub
            If ChkSch1.Checked Then
                DtSch1.Enabled = True
            Else
                DtSch1.Enabled = False
            End If
        Catch ex As Exception
            ErrorLogger("ChkSch1_CheckedChanged", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub ChkSch2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkSch2.CheckedChanged
        Try
            If ChkSch2.Focused = False Then Exit Sub
            If ChkSch2.Checked Then
                DtSch2.Enabled = True

            Else
                DtSch2.Enabled = False
            End If

        Catch ex As Exception
            ErrorLogger("ChkSch2_CheckedChanged", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the second browse button only while secondary backup is on, and puts placeholder text
    ''' in the label for each state.
    ''' </summary>
    Private Sub ChkSecBackup_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ChkSecBackup.CheckedChanged
        Try
            If ChkSecBackup.Focused = False Then Exit Sub
            If ChkSecBackup.Checked Then
                btnbrowse2.Enabled = True
                btnbrowse2.Visible = True
                lblSecondary.Enabled = True
                lblSecondary.Text = "<Select backup folder>"
            Else
                btnbrowse2.Enabled = False
                btnbrowse2.Visible = False
                lblSecondary.Enabled = False
                lblSecondary.Text = "<Backup path not set>"
            End If
        Catch ex As Exception
            ErrorLogger("ChkSecBackup_CheckedChanged", ex.Message, "ADB.log")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the default settings without asking for folders. The form is hidden first, then the
    ''' backup folder is made, the settings are saved, and the main form's timers are reset before
    ''' the form closes.
    ''' </summary>
    Private Sub btnDefault_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDefault.Click
        Try
            Me.Hide()
            btnOk.Enabled = False
            ' Replace changes every "Binn" in the path, so "C:\App\Binn" becomes
            ' "C:\App\backup\AutoBackup".
            FB_Pri_Loc = AppPath.Replace("Binn", "backup\AutoBackup")
            If Not FileIO.FileSystem.DirectoryExists(FB_Pri_Loc) Then
                FileIO.FileSystem.CreateDirectory(FB_Pri_Loc)
            End If
            If FirstRun Then
                FirstRun = False
            End If
            ' FirstRun is cleared before saving, so the saved settings show the first run as done.
            SaveADBXML()
            ShowAlert("Schedule settings saved", "Database Backup", True, False)
            AddToStartUp()
            FrmMain.SetConfigAndTimers(False)
            FrmMain.Checkdbsize() ' For check dbsize for split database
            Me.Close()
            Me.Dispose()

        Catch ex As Exception
            ErrorLogger("btnDefault_Click", ex.Message, "ADB.log")
        End Try
    End Sub

    Public Sub New()

        ' This call is required by the designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Keeps the caller's flag in IsReConfig. The parameterless constructor does not set it.
    ''' </summary>
    Public Sub New(ByVal RECONFIG As Boolean)

        ' This call is required by the designer.

        InitializeComponent()

        IsReConfig = RECONFIG

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub btnbrowse3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnbrowse3.Click
        Try

            Dim fpath As String = getPath(True, False)
            'Check path already mapped for primary db - start

            If fpath = "" Then
                Exit Sub
            End If
            ' A three-character path, such as a drive root like "D:\", is refused.
            If fpath.Length = 3 Then
                MsgBox("Select any folder")
                Exit Sub
            End If
            ' A folder counts as already mapped when the label holds its path or a folder beneath
            ' it.
            If lblPrimary.Text <> "" And (lblPrimary.Text & "\").Contains(fpath & "\") = True Then
                MsgBox("This path already mapped for primary Backup.")
                Exit Sub
            End If
            'Check path already mapped for primary db - end
            If lblSecondary.Text <> "" And (lblSecondary.Text & "\").Contains(fpath & "\") = True Then
                MsgBox("This path already mapped for secondary Backup")
                Exit Sub
            End If

            If fpath <> "" Then
                Dim FILE_NAME As String = fpath
                ' Counts files in all subfolders. A folder holding any file, however deep, gets an
                ' AutoBackup subfolder, and that subfolder is used. An empty folder is used as it
                ' is.
                Dim cnt As Integer = Directory.GetFiles(FILE_NAME, "*.*", SearchOption.AllDirectories).Count
                If cnt > 0 Then
                    If Not Directory.Exists(fpath & "\AutoBackup") Then
                        Directory.CreateDirectory(fpath & "\AutoBackup")
                    End If
                    lblmonthLocation.Text = fpath & "\AutoBackup"
                Else
                    lblmonthLocation.Text = fpath
                End If
            End If

        Catch ex As Exception
            ErrorLogger("btnbrowse3_Click", ex.Message, "ADB.log")

        End Try
    End Sub

    Private Sub chk_deletebak_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_deletebak.CheckedChanged
        Try
            If chk_deletebak.Focused = False Then Exit Sub
            ' Checking this box also turns compression on. Unchecking it leaves compression as it
            ' is.
            If chk_deletebak.Checked = True Then
                chkCompress.Checked = True
            End If
        Catch ex As Exception
            ErrorLogger("chk_deletebak_CheckedChanged", ex.Message, "ADB.log")
        End Try
    End Sub

    Private Sub lblcloudinfo_MouseMove(sender As Object, e As MouseEventArgs) Handles lblcloudinfo.MouseMove
        lblcloudinfo.Cursor = Cursors.Hand
    End Sub

    Private Sub lblcloudinfo_Click(sender As Object, e As EventArgs) Handles lblcloudinfo.Click
        Try
            ' Opens the help page with the default handler for the address. Any failure is only
            ' logged.
            Process.Start("http://help.vendor.example/Store-POS-backup-on-Cloud.html")
        Catch ex As Exception
            ErrorLogger("lblcloudinfo_Click", ex.Message, "ADB.log")
        End Try
    End Sub


    ''' <summary>
    ''' This handler has no focus guard, so clearing rb_gdrive in code runs it again.
    ''' </summary>
    Private Sub rb_gdrive_CheckedChanged(sender As Object, e As EventArgs) Handles rb_gdrive.CheckedChanged
        Dim reg_version As Integer = 0
        Dim os As String = getOsName()

        If os = "Windows XP" Or os = "Windows 2000" Then
            MessageBox.Show("Google Drive upload feature is not supported in your Operating system, Upgrade your Operating System to Windows 7 or higher", objAP.pAPP_CompanyName & " database backup", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            rb_gdrive.Checked = False
            Exit Sub
        End If

        reg_version = GetVersionFromRegistry()
        If reg_version <= 452 Then   '.net framework 4.5.2 or above
            ' Returns when the button is unchecked. This also ends the nested run caused by
            ' clearing the button on the next line, so the warning is shown once.
            If rb_gdrive.Checked = False Then Exit Sub

            rb_gdrive.Checked = False
            Dim frm_version As Integer = MessageBox.Show("This feature requires Microsoft .net framework 4.5.2 or above which is not installed in your machine. Click OK to open help document.", objAP.pAPP_CompanyName & " database backup", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
            ' A result of 1 is DialogResult.OK. Only then is the help page opened and the form
            ' closed.
            If frm_version = 1 Then
                Process.Start("www.vendor.example/helpdesk/?code=H00008")
                Me.Close()
                Me.Dispose()
            End If
            Exit Sub
        Else
            ' When the version check passes, checking the button turns the upload flag on and
            ' shows the account. Unchecking it turns the flag off and logs out.
            If rb_gdrive.Checked = True Then
                GdriveuloadEnabled = True
                gdrive_ui()
            Else
                GdriveuloadEnabled = False
                gdrive_logout_fun()
                gdrive_login.Visible = False
                Gdrive_firstlogin = False
            End If
        End If
    End Sub

    Sub gdrive_ui()
        ' With no stored credential row, only the sign-in button is shown. Otherwise the first
        ' row's name, email and picture address fill the account panel.
        Dim dt As DataTable = getgdrivecred()
        If dt.Rows.Count = 0 Then
            gdrive_login.Visible = True
        Else
            Try
                gdrive_uname.Text = dt.Rows(0)("gd_name").ToString
                gdrive_email.Text = dt.Rows(0)("gd_email").ToString
                Dim pic As String = dt.Rows(0)("gd_pic").ToString
                Dim gd_pic_path As String = System.AppDomain.CurrentDomain.BaseDirectory + "Gdrive\Credential\udp.jpg"
                ' ImageLocation is emptied before the cached picture file is deleted. A fresh copy
                ' is then downloaded to the same fixed path, but only when a picture address is
                ' stored.
                gdrive_pic.ImageLocation = ""
                If File.Exists(gd_pic_path) Then
                    File.Delete(gd_pic_path)
                End If
                If pic <> "" Then
                    My.Computer.Network.DownloadFile(pic, gd_pic_path)
                    gdrive_pic.ImageLocation = gd_pic_path
                    gdrive_pic.SizeMode = PictureBoxSizeMode.StretchImage
                End If
                gdrive_login_label.Visible = True
                gdrive_uname.Visible = True
                gdrive_email.Visible = True
                gdrive_pic.Visible = True
                gdrive_logout.Visible = True
            Catch ex As Net.WebException
                ErrorLogger("gdrive_ui", ex.Message, "ADB.log")
            End Try

        End If
    End Sub

    Private Sub gdrive_logout_Click(sender As Object, e As EventArgs) Handles gdrive_logout.Click
        Dim st As Integer = MessageBox.Show("Are you sure you want to logout?", objAP.pAPP_CompanyName & " database backup", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' vbYes has the same value as DialogResult.Yes, so the Integer result can be compared to
        ' it.
        If st = vbYes Then
            gdrive_logout_fun()
            CheckForExistingInstance_bkpuloadgdrive()
            Gdrive_firstlogin = False
        End If
    End Sub

    ''' <summary>
    ''' Hides the account controls and shows the sign-in button. delgdrivedtl runs while the form is
    ''' hidden, and DoEvents lets the form repaint after it is shown again.
    ''' </summary>
    Sub gdrive_logout_fun()
        Dim gd_pic_path As String = System.AppDomain.CurrentDomain.BaseDirectory + "Gdrive\Credential\udp.jpg"

        gdrive_login_label.Visible = False
        gdrive_uname.Visible = False
        gdrive_email.Visible = False
        gdrive_pic.Visible = False
        gdrive_logout.Visible = False

        ' The picture is cleared here, not only hidden.
        gdrive_pic.Image = Nothing
        gdrive_pic.ImageLocation = ""
        gdrive_login.Visible = True
        Me.Hide()

        delgdrivedtl()
        Me.Show()
        Application.DoEvents()

    End Sub

    Private Sub gdrive_login_Click(sender As Object, e As EventArgs) Handles gdrive_login.Click
        ' On a first run the defaults are saved and the main form is set up, as btnDefault does,
        ' but without the saved alert.
        If FirstRun = True Then
            Try
                Me.Hide()
                btnOk.Enabled = False
                FB_Pri_Loc = AppPath.Replace("Binn", "backup\AutoBackup")
                If Not FileIO.FileSystem.DirectoryExists(FB_Pri_Loc) Then
                    FileIO.FileSystem.CreateDirectory(FB_Pri_Loc)
                End If
                If FirstRun Then
                    FirstRun = False
                End If
                SaveADBXML()
                AddToStartUp()
                FrmMain.SetConfigAndTimers(False)
                FrmMain.Checkdbsize() ' For check dbsize for split database
                btnDefault.Hide()
                Application.DoEvents()
                Me.Close()
                Me.Dispose()

            Catch ex As Exception
                ErrorLogger("btnDefault_Click", ex.Message, "ADB.log")
            End Try
        End If

        ' The settings are saved again before the upload process starts, and waitforsignin is
        ' called only after startdriveuload. Gdrive_firstlogin is set once both have returned.
        SaveADBXML()
        Me.Close()
        CheckForExistingInstance_bkpuloadgdrive()

        startdriveuload()
        Application.DoEvents()
        waitforsignin()
        Application.DoEvents()

        Gdrive_firstlogin = True
    End Sub

End Class
