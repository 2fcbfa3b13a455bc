Partial Class frmFullScheduling
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFullScheduling))
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem1 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem2 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem3 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem4 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem5 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem6 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem7 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem8 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem9 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem10 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem11 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem12 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem13 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem14 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem15 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem16 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem17 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem18 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem19 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem20 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem21 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem22 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance33 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance34 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance35 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance36 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance37 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance38 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance39 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance40 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance41 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance42 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance43 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance44 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance45 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance46 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance47 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance48 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance49 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance50 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance51 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance52 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance53 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance54 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance55 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance56 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance57 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance58 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance59 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim ValueListItem23 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem24 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem25 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim ValueListItem26 As Infragistics.Win.ValueListItem = New Infragistics.Win.ValueListItem
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.PanContainer = New Infragistics.Win.Misc.UltraPanel
        Me.FB_Timescheduler = New System.Windows.Forms.DateTimePicker
        Me.chk_deletebak = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel23 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel16 = New Infragistics.Win.Misc.UltraLabel
        Me.btnbrowse3 = New Infragistics.Win.Misc.UltraButton
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblmonthLocation = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel14 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel15 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel13 = New Infragistics.Win.Misc.UltraLabel
        Me.chkCompress = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblcompressDesc = New Infragistics.Win.Misc.UltraLabel
        Me.lblcompression = New Infragistics.Win.Misc.UltraLabel
        Me.ChkSecBackup = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.cmbMin = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.BtnBrowse1 = New Infragistics.Win.Misc.UltraButton
        Me.btnbrowse2 = New Infragistics.Win.Misc.UltraButton
        Me.CmbDays = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.UltraLabel12 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel11 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel10 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel9 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel8 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel6 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel5 = New Infragistics.Win.Misc.UltraLabel
        Me.lblDelDes = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel2 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel1 = New Infragistics.Win.Misc.UltraLabel
        Me.ChkSch2 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.ChkSch1 = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.DtSch2 = New System.Windows.Forms.DateTimePicker
        Me.DtSch1 = New System.Windows.Forms.DateTimePicker
        Me.lblsch2 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel3 = New Infragistics.Win.Misc.UltraLabel
        Me.lblsch1 = New Infragistics.Win.Misc.UltraLabel
        Me.lblSecondary = New Infragistics.Win.Misc.UltraLabel
        Me.lblSecDes = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel7 = New Infragistics.Win.Misc.UltraLabel
        Me.ChkDBEnabled = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.lblPrimary = New Infragistics.Win.Misc.UltraLabel
        Me.lblPrmDes = New Infragistics.Win.Misc.UltraLabel
        Me.lblloc1 = New Infragistics.Win.Misc.UltraLabel
        Me.ChkFBYes = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.LblFBDes = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel4 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.gdrive_email = New Infragistics.Win.Misc.UltraLabel
        Me.gdrive_pic = New System.Windows.Forms.PictureBox
        Me.gdrive_uname = New Infragistics.Win.Misc.UltraLabel
        Me.gdrive_login_label = New Infragistics.Win.Misc.UltraLabel
        Me.gdrive_logout = New Infragistics.Win.Misc.UltraLabel
        Me.gdrive_login = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel27 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel26 = New Infragistics.Win.Misc.UltraLabel
        Me.rb_gdrive = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel25 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel24 = New Infragistics.Win.Misc.UltraLabel
        Me.lblcloudinfo = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel22 = New Infragistics.Win.Misc.UltraLabel
        Me.ChkWakeUp = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel21 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel20 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraLabel17 = New Infragistics.Win.Misc.UltraLabel
        Me.ChkDBCheck = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.UltraLabel19 = New Infragistics.Win.Misc.UltraLabel
        Me.DBCheckCombo = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.UltraLabel18 = New Infragistics.Win.Misc.UltraLabel
        Me.UltraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.btnDefault = New Infragistics.Win.Misc.UltraButton
        Me.BtnCancel = New Infragistics.Win.Misc.UltraButton
        Me.btnOk = New Infragistics.Win.Misc.UltraButton
        Me.UltraTabPageControl1.SuspendLayout()
        Me.PanContainer.ClientArea.SuspendLayout()
        Me.PanContainer.SuspendLayout()
        CType(Me.chk_deletebak, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkCompress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSecBackup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmbMin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CmbDays, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSch2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkSch1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkDBEnabled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkFBYes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl2.SuspendLayout()
        CType(Me.gdrive_pic, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rb_gdrive, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkWakeUp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ChkDBCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBCheckCombo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabControl1.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.PanContainer)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(498, 503)
        '
        'PanContainer
        '
        Appearance1.BackColor = System.Drawing.Color.White
        Me.PanContainer.Appearance = Appearance1
        '
        'PanContainer.ClientArea
        '
        Me.PanContainer.ClientArea.Controls.Add(Me.FB_Timescheduler)
        Me.PanContainer.ClientArea.Controls.Add(Me.chk_deletebak)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel23)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel16)
        Me.PanContainer.ClientArea.Controls.Add(Me.btnbrowse3)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblmonthLocation)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel14)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel15)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel13)
        Me.PanContainer.ClientArea.Controls.Add(Me.chkCompress)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblcompressDesc)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblcompression)
        Me.PanContainer.ClientArea.Controls.Add(Me.ChkSecBackup)
        Me.PanContainer.ClientArea.Controls.Add(Me.cmbMin)
        Me.PanContainer.ClientArea.Controls.Add(Me.BtnBrowse1)
        Me.PanContainer.ClientArea.Controls.Add(Me.btnbrowse2)
        Me.PanContainer.ClientArea.Controls.Add(Me.CmbDays)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel12)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel11)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel10)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel9)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel8)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel6)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel5)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblDelDes)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel2)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel1)
        Me.PanContainer.ClientArea.Controls.Add(Me.ChkSch2)
        Me.PanContainer.ClientArea.Controls.Add(Me.ChkSch1)
        Me.PanContainer.ClientArea.Controls.Add(Me.DtSch2)
        Me.PanContainer.ClientArea.Controls.Add(Me.DtSch1)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblsch2)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel3)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblsch1)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblSecondary)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblSecDes)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel7)
        Me.PanContainer.ClientArea.Controls.Add(Me.ChkDBEnabled)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblPrimary)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblPrmDes)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblloc1)
        Me.PanContainer.ClientArea.Controls.Add(Me.ChkFBYes)
        Me.PanContainer.ClientArea.Controls.Add(Me.LblFBDes)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraLabel4)
        Me.PanContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanContainer.Location = New System.Drawing.Point(0, 0)
        Me.PanContainer.Name = "PanContainer"
        Me.PanContainer.Size = New System.Drawing.Size(498, 503)
        Me.PanContainer.TabIndex = 1
        '
        'FB_Timescheduler
        '
        Me.FB_Timescheduler.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.FB_Timescheduler.Location = New System.Drawing.Point(401, 8)
        Me.FB_Timescheduler.Name = "FB_Timescheduler"
        Me.FB_Timescheduler.ShowUpDown = True
        Me.FB_Timescheduler.Size = New System.Drawing.Size(89, 20)
        Me.FB_Timescheduler.TabIndex = 78
        '
        'chk_deletebak
        '
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.FontData.Name = "Verdana"
        Appearance2.FontData.SizeInPoints = 8.25!
        Appearance2.ForeColor = System.Drawing.Color.Black
        Me.chk_deletebak.Appearance = Appearance2
        Me.chk_deletebak.AutoSize = True
        Me.chk_deletebak.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Appearance3.FontData.BoldAsString = "True"
        Me.chk_deletebak.CheckedAppearance = Appearance3
        Me.chk_deletebak.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chk_deletebak.Location = New System.Drawing.Point(472, 410)
        Me.chk_deletebak.Name = "chk_deletebak"
        Me.chk_deletebak.Size = New System.Drawing.Size(14, 13)
        Me.chk_deletebak.TabIndex = 77
        Me.chk_deletebak.TabStop = False
        Me.chk_deletebak.UseAppStyling = False
        Me.chk_deletebak.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.chk_deletebak.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraLabel23
        '
        Appearance4.ForeColor = System.Drawing.Color.Gray
        Me.UltraLabel23.Appearance = Appearance4
        Me.UltraLabel23.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel23.Location = New System.Drawing.Point(13, 410)
        Me.UltraLabel23.Name = "UltraLabel23"
        Me.UltraLabel23.Size = New System.Drawing.Size(463, 17)
        Me.UltraLabel23.TabIndex = 76
        Me.UltraLabel23.Text = "Do not keep the uncompressed copies of backup files."
        '
        'UltraLabel16
        '
        Appearance5.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel16.Appearance = Appearance5
        Me.UltraLabel16.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel16.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel16.Location = New System.Drawing.Point(0, 463)
        Me.UltraLabel16.Name = "UltraLabel16"
        Me.UltraLabel16.Size = New System.Drawing.Size(532, 0)
        Me.UltraLabel16.TabIndex = 75
        '
        'btnbrowse3
        '
        Appearance6.BorderColor = System.Drawing.Color.Transparent
        Appearance6.Image = "next.jpg"
        Me.btnbrowse3.Appearance = Appearance6
        Me.btnbrowse3.AutoSize = True
        Me.btnbrowse3.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Borderless
        Me.btnbrowse3.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnbrowse3.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Appearance7.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnbrowse3.HotTrackAppearance = Appearance7
        Me.btnbrowse3.ImageList = Me.ImageList1
        Me.btnbrowse3.Location = New System.Drawing.Point(467, 469)
        Me.btnbrowse3.Name = "btnbrowse3"
        Me.btnbrowse3.ShowFocusRect = False
        Me.btnbrowse3.Size = New System.Drawing.Size(20, 20)
        Me.btnbrowse3.TabIndex = 74
        Me.btnbrowse3.TabStop = False
        Me.btnbrowse3.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "next.jpg")
        '
        'lblmonthLocation
        '
        Appearance8.ForeColor = System.Drawing.Color.RoyalBlue
        Appearance8.ForeColorDisabled = System.Drawing.Color.Silver
        Me.lblmonthLocation.Appearance = Appearance8
        Me.lblmonthLocation.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmonthLocation.Location = New System.Drawing.Point(14, 473)
        Me.lblmonthLocation.Name = "lblmonthLocation"
        Me.lblmonthLocation.Size = New System.Drawing.Size(445, 16)
        Me.lblmonthLocation.TabIndex = 73
        Me.lblmonthLocation.Text = "C:\Test Path"
        '
        'UltraLabel14
        '
        Appearance9.ForeColor = System.Drawing.Color.Gray
        Me.UltraLabel14.Appearance = Appearance9
        Me.UltraLabel14.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel14.Location = New System.Drawing.Point(14, 456)
        Me.UltraLabel14.Name = "UltraLabel14"
        Me.UltraLabel14.Size = New System.Drawing.Size(356, 14)
        Me.UltraLabel14.TabIndex = 72
        Me.UltraLabel14.Text = "Choose the location to save the month end backup"
        '
        'UltraLabel15
        '
        Me.UltraLabel15.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel15.Location = New System.Drawing.Point(14, 438)
        Me.UltraLabel15.Name = "UltraLabel15"
        Me.UltraLabel15.Size = New System.Drawing.Size(185, 14)
        Me.UltraLabel15.TabIndex = 71
        Me.UltraLabel15.Text = "Save month wise Backup"
        '
        'UltraLabel13
        '
        Appearance10.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel13.Appearance = Appearance10
        Me.UltraLabel13.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel13.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel13.Location = New System.Drawing.Point(3, 433)
        Me.UltraLabel13.Name = "UltraLabel13"
        Me.UltraLabel13.Size = New System.Drawing.Size(505, 1)
        Me.UltraLabel13.TabIndex = 70
        '
        'chkCompress
        '
        Appearance11.FontData.BoldAsString = "True"
        Appearance11.FontData.Name = "Verdana"
        Appearance11.FontData.SizeInPoints = 8.25!
        Appearance11.ForeColor = System.Drawing.Color.Black
        Me.chkCompress.Appearance = Appearance11
        Me.chkCompress.AutoSize = True
        Me.chkCompress.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Appearance12.FontData.BoldAsString = "True"
        Me.chkCompress.CheckedAppearance = Appearance12
        Me.chkCompress.Cursor = System.Windows.Forms.Cursors.Hand
        Me.chkCompress.Location = New System.Drawing.Point(473, 374)
        Me.chkCompress.Name = "chkCompress"
        Me.chkCompress.Size = New System.Drawing.Size(14, 13)
        Me.chkCompress.TabIndex = 69
        Me.chkCompress.TabStop = False
        Me.chkCompress.UseAppStyling = False
        Me.chkCompress.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.chkCompress.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'lblcompressDesc
        '
        Appearance13.ForeColor = System.Drawing.Color.Gray
        Me.lblcompressDesc.Appearance = Appearance13
        Me.lblcompressDesc.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcompressDesc.Location = New System.Drawing.Point(14, 391)
        Me.lblcompressDesc.Name = "lblcompressDesc"
        Me.lblcompressDesc.Size = New System.Drawing.Size(463, 17)
        Me.lblcompressDesc.TabIndex = 68
        Me.lblcompressDesc.Text = "Backup files will be compressed in zip format. (It may take some time)"
        '
        'lblcompression
        '
        Me.lblcompression.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcompression.Location = New System.Drawing.Point(14, 373)
        Me.lblcompression.Name = "lblcompression"
        Me.lblcompression.Size = New System.Drawing.Size(150, 14)
        Me.lblcompression.TabIndex = 67
        Me.lblcompression.Text = "Compress backup files"
        '
        'ChkSecBackup
        '
        Appearance14.FontData.BoldAsString = "True"
        Appearance14.FontData.Name = "Verdana"
        Appearance14.FontData.SizeInPoints = 8.25!
        Appearance14.ForeColor = System.Drawing.Color.Black
        Me.ChkSecBackup.Appearance = Appearance14
        Me.ChkSecBackup.AutoSize = True
        Me.ChkSecBackup.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Appearance15.FontData.BoldAsString = "True"
        Me.ChkSecBackup.CheckedAppearance = Appearance15
        Me.ChkSecBackup.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkSecBackup.Location = New System.Drawing.Point(471, 218)
        Me.ChkSecBackup.Name = "ChkSecBackup"
        Me.ChkSecBackup.Size = New System.Drawing.Size(14, 13)
        Me.ChkSecBackup.TabIndex = 14
        Me.ChkSecBackup.TabStop = False
        Me.ChkSecBackup.UseAppStyling = False
        Me.ChkSecBackup.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.ChkSecBackup.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'cmbMin
        '
        Appearance16.ForeColor = System.Drawing.Color.Black
        Me.cmbMin.Appearance = Appearance16
        Me.cmbMin.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.WindowsVista
        Me.cmbMin.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.cmbMin.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ValueListItem1.DataValue = "600"
        ValueListItem2.DataValue = "500"
        ValueListItem3.DataValue = "400"
        ValueListItem4.DataValue = "ValueListItem12"
        ValueListItem4.DisplayText = "300"
        ValueListItem5.DataValue = "ValueListItem11"
        ValueListItem5.DisplayText = "240"
        ValueListItem6.DataValue = "ValueListItem10"
        ValueListItem6.DisplayText = "120"
        ValueListItem7.DataValue = "ValueListItem9"
        ValueListItem7.DisplayText = "60"
        ValueListItem8.DataValue = "ValueListItem8"
        ValueListItem8.DisplayText = "55"
        ValueListItem9.DataValue = "ValueListItem6"
        ValueListItem9.DisplayText = "45"
        ValueListItem10.DataValue = "ValueListItem7"
        ValueListItem10.DisplayText = "50"
        ValueListItem11.DataValue = "ValueListItem5"
        ValueListItem11.DisplayText = "40"
        ValueListItem12.DataValue = "ValueListItem4"
        ValueListItem12.DisplayText = "35"
        ValueListItem13.DataValue = "ValueListItem3"
        ValueListItem13.DisplayText = "30"
        ValueListItem14.DataValue = "ValueListItem2"
        ValueListItem14.DisplayText = "25"
        ValueListItem15.DataValue = "ValueListItem1"
        ValueListItem15.DisplayText = "20"
        ValueListItem16.DataValue = "ValueListItem0"
        ValueListItem16.DisplayText = "15"
        Me.cmbMin.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem1, ValueListItem2, ValueListItem3, ValueListItem4, ValueListItem5, ValueListItem6, ValueListItem7, ValueListItem8, ValueListItem9, ValueListItem10, ValueListItem11, ValueListItem12, ValueListItem13, ValueListItem14, ValueListItem15, ValueListItem16})
        Me.cmbMin.Location = New System.Drawing.Point(436, 46)
        Me.cmbMin.Name = "cmbMin"
        Me.cmbMin.Size = New System.Drawing.Size(57, 22)
        Me.cmbMin.TabIndex = 6
        Me.cmbMin.TabStop = False
        '
        'BtnBrowse1
        '
        Appearance17.BorderColor = System.Drawing.Color.Transparent
        Appearance17.Image = "next.jpg"
        Me.BtnBrowse1.Appearance = Appearance17
        Me.BtnBrowse1.AutoSize = True
        Me.BtnBrowse1.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Borderless
        Me.BtnBrowse1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnBrowse1.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Appearance18.Cursor = System.Windows.Forms.Cursors.Hand
        Me.BtnBrowse1.HotTrackAppearance = Appearance18
        Me.BtnBrowse1.ImageList = Me.ImageList1
        Me.BtnBrowse1.Location = New System.Drawing.Point(472, 118)
        Me.BtnBrowse1.Name = "BtnBrowse1"
        Me.BtnBrowse1.ShowFocusRect = False
        Me.BtnBrowse1.Size = New System.Drawing.Size(20, 20)
        Me.BtnBrowse1.TabIndex = 11
        Me.BtnBrowse1.TabStop = False
        Me.BtnBrowse1.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'btnbrowse2
        '
        Appearance19.BorderColor = System.Drawing.Color.Transparent
        Appearance19.Image = "next.jpg"
        Me.btnbrowse2.Appearance = Appearance19
        Me.btnbrowse2.AutoSize = True
        Me.btnbrowse2.ButtonStyle = Infragistics.Win.UIElementButtonStyle.Borderless
        Me.btnbrowse2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnbrowse2.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Appearance20.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnbrowse2.HotTrackAppearance = Appearance20
        Me.btnbrowse2.ImageList = Me.ImageList1
        Me.btnbrowse2.Location = New System.Drawing.Point(467, 268)
        Me.btnbrowse2.Name = "btnbrowse2"
        Me.btnbrowse2.ShowFocusRect = False
        Me.btnbrowse2.Size = New System.Drawing.Size(20, 20)
        Me.btnbrowse2.TabIndex = 17
        Me.btnbrowse2.TabStop = False
        Me.btnbrowse2.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'CmbDays
        '
        Appearance21.ForeColor = System.Drawing.Color.Black
        Me.CmbDays.Appearance = Appearance21
        Me.CmbDays.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.WindowsVista
        Me.CmbDays.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.CmbDays.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ValueListItem17.DataValue = "ValueListItem4"
        ValueListItem17.DisplayText = "2"
        ValueListItem18.DataValue = "ValueListItem5"
        ValueListItem18.DisplayText = "3"
        ValueListItem19.DataValue = "ValueListItem0"
        ValueListItem19.DisplayText = "4"
        ValueListItem20.DataValue = "ValueListItem1"
        ValueListItem20.DisplayText = "5"
        ValueListItem21.DataValue = "ValueListItem2"
        ValueListItem21.DisplayText = "6"
        ValueListItem22.DataValue = "ValueListItem3"
        ValueListItem22.DisplayText = "7"
        Me.CmbDays.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem17, ValueListItem18, ValueListItem19, ValueListItem20, ValueListItem21, ValueListItem22})
        Me.CmbDays.Location = New System.Drawing.Point(435, 295)
        Me.CmbDays.Name = "CmbDays"
        Me.CmbDays.Size = New System.Drawing.Size(57, 22)
        Me.CmbDays.TabIndex = 22
        Me.CmbDays.TabStop = False
        '
        'UltraLabel12
        '
        Appearance22.ForeColor = System.Drawing.Color.RoyalBlue
        Me.UltraLabel12.Appearance = Appearance22
        Me.UltraLabel12.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel12.Location = New System.Drawing.Point(14, 347)
        Me.UltraLabel12.Name = "UltraLabel12"
        Me.UltraLabel12.Size = New System.Drawing.Size(311, 14)
        Me.UltraLabel12.TabIndex = 21
        Me.UltraLabel12.Text = "Set number of days older backups to be deleted"
        '
        'UltraLabel11
        '
        Appearance23.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel11.Appearance = Appearance23
        Me.UltraLabel11.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel11.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel11.Location = New System.Drawing.Point(0, 368)
        Me.UltraLabel11.Name = "UltraLabel11"
        Me.UltraLabel11.Size = New System.Drawing.Size(532, 1)
        Me.UltraLabel11.TabIndex = 23
        '
        'UltraLabel10
        '
        Appearance24.ForeColor = System.Drawing.Color.Black
        Me.UltraLabel10.Appearance = Appearance24
        Me.UltraLabel10.AutoSize = True
        Me.UltraLabel10.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel10.Location = New System.Drawing.Point(14, 218)
        Me.UltraLabel10.Name = "UltraLabel10"
        Me.UltraLabel10.Size = New System.Drawing.Size(249, 15)
        Me.UltraLabel10.TabIndex = 13
        Me.UltraLabel10.Text = "Save backup files - Secondary location      "
        '
        'UltraLabel9
        '
        Appearance25.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel9.Appearance = Appearance25
        Me.UltraLabel9.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel9.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel9.Location = New System.Drawing.Point(2, 209)
        Me.UltraLabel9.Name = "UltraLabel9"
        Me.UltraLabel9.Size = New System.Drawing.Size(530, 1)
        Me.UltraLabel9.TabIndex = 12
        '
        'UltraLabel8
        '
        Appearance26.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel8.Appearance = Appearance26
        Me.UltraLabel8.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel8.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel8.Location = New System.Drawing.Point(2, 115)
        Me.UltraLabel8.Name = "UltraLabel8"
        Me.UltraLabel8.Size = New System.Drawing.Size(531, 1)
        Me.UltraLabel8.TabIndex = 7
        '
        'UltraLabel6
        '
        Appearance27.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel6.Appearance = Appearance27
        Me.UltraLabel6.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel6.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel6.Location = New System.Drawing.Point(3, 40)
        Me.UltraLabel6.Name = "UltraLabel6"
        Me.UltraLabel6.Size = New System.Drawing.Size(532, 2)
        Me.UltraLabel6.TabIndex = 2
        '
        'UltraLabel5
        '
        Appearance28.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel5.Appearance = Appearance28
        Me.UltraLabel5.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel5.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel5.Location = New System.Drawing.Point(0, 289)
        Me.UltraLabel5.Name = "UltraLabel5"
        Me.UltraLabel5.Size = New System.Drawing.Size(532, 1)
        Me.UltraLabel5.TabIndex = 18
        '
        'lblDelDes
        '
        Appearance29.ForeColor = System.Drawing.Color.Gray
        Me.lblDelDes.Appearance = Appearance29
        Me.lblDelDes.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDelDes.Location = New System.Drawing.Point(13, 312)
        Me.lblDelDes.Name = "lblDelDes"
        Me.lblDelDes.Size = New System.Drawing.Size(418, 29)
        Me.lblDelDes.TabIndex = 20
        Me.lblDelDes.Text = "Delete old backup files that are out dated . So that you will not encounter frequ" & _
            "ent disk full messages"
        '
        'UltraLabel2
        '
        Me.UltraLabel2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel2.Location = New System.Drawing.Point(14, 295)
        Me.UltraLabel2.Name = "UltraLabel2"
        Me.UltraLabel2.Size = New System.Drawing.Size(150, 14)
        Me.UltraLabel2.TabIndex = 19
        Me.UltraLabel2.Text = "Delete old Backup files"
        '
        'UltraLabel1
        '
        Appearance30.ForeColor = System.Drawing.Color.Gray
        Me.UltraLabel1.Appearance = Appearance30
        Me.UltraLabel1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel1.Location = New System.Drawing.Point(12, 63)
        Me.UltraLabel1.Name = "UltraLabel1"
        Me.UltraLabel1.Size = New System.Drawing.Size(419, 28)
        Me.UltraLabel1.TabIndex = 4
        Me.UltraLabel1.Text = "Differential backup contains the data changes that were done after a full backup"
        '
        'ChkSch2
        '
        Me.ChkSch2.Location = New System.Drawing.Point(531, 341)
        Me.ChkSch2.Name = "ChkSch2"
        Me.ChkSch2.Size = New System.Drawing.Size(16, 20)
        Me.ChkSch2.TabIndex = 66
        Me.ChkSch2.Visible = False
        '
        'ChkSch1
        '
        Me.ChkSch1.Location = New System.Drawing.Point(531, 320)
        Me.ChkSch1.Name = "ChkSch1"
        Me.ChkSch1.Size = New System.Drawing.Size(16, 20)
        Me.ChkSch1.TabIndex = 65
        Me.ChkSch1.Visible = False
        '
        'DtSch2
        '
        Me.DtSch2.CustomFormat = "hh:mm tt"
        Me.DtSch2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtSch2.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DtSch2.Location = New System.Drawing.Point(662, 340)
        Me.DtSch2.Name = "DtSch2"
        Me.DtSch2.ShowUpDown = True
        Me.DtSch2.Size = New System.Drawing.Size(83, 21)
        Me.DtSch2.TabIndex = 64
        Me.DtSch2.Visible = False
        '
        'DtSch1
        '
        Me.DtSch1.CustomFormat = "hh:mm tt"
        Me.DtSch1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DtSch1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DtSch1.Location = New System.Drawing.Point(662, 319)
        Me.DtSch1.Name = "DtSch1"
        Me.DtSch1.ShowUpDown = True
        Me.DtSch1.Size = New System.Drawing.Size(83, 21)
        Me.DtSch1.TabIndex = 63
        Me.DtSch1.Visible = False
        '
        'lblsch2
        '
        Me.lblsch2.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblsch2.Location = New System.Drawing.Point(547, 344)
        Me.lblsch2.Name = "lblsch2"
        Me.lblsch2.Size = New System.Drawing.Size(103, 17)
        Me.lblsch2.TabIndex = 62
        Me.lblsch2.Text = "Take Backup at"
        Me.lblsch2.Visible = False
        '
        'UltraLabel3
        '
        Appearance31.ForeColor = System.Drawing.Color.RoyalBlue
        Me.UltraLabel3.Appearance = Appearance31
        Me.UltraLabel3.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel3.Location = New System.Drawing.Point(14, 96)
        Me.UltraLabel3.Name = "UltraLabel3"
        Me.UltraLabel3.Size = New System.Drawing.Size(311, 14)
        Me.UltraLabel3.TabIndex = 5
        Me.UltraLabel3.Text = "Set diff backup time interval in minutes"
        '
        'lblsch1
        '
        Me.lblsch1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblsch1.Location = New System.Drawing.Point(547, 321)
        Me.lblsch1.Name = "lblsch1"
        Me.lblsch1.Size = New System.Drawing.Size(113, 17)
        Me.lblsch1.TabIndex = 61
        Me.lblsch1.Text = "Take Backup at"
        Me.lblsch1.Visible = False
        '
        'lblSecondary
        '
        Appearance32.ForeColor = System.Drawing.Color.RoyalBlue
        Appearance32.ForeColorDisabled = System.Drawing.Color.Silver
        Me.lblSecondary.Appearance = Appearance32
        Me.lblSecondary.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSecondary.Location = New System.Drawing.Point(14, 268)
        Me.lblSecondary.Name = "lblSecondary"
        Me.lblSecondary.Size = New System.Drawing.Size(470, 15)
        Me.lblSecondary.TabIndex = 16
        Me.lblSecondary.Text = "C:\Test Path"
        '
        'lblSecDes
        '
        Appearance33.ForeColor = System.Drawing.Color.Gray
        Me.lblSecDes.Appearance = Appearance33
        Me.lblSecDes.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSecDes.Location = New System.Drawing.Point(14, 235)
        Me.lblSecDes.Name = "lblSecDes"
        Me.lblSecDes.Size = New System.Drawing.Size(417, 31)
        Me.lblSecDes.TabIndex = 15
        Me.lblSecDes.Text = "We recommend to save backups  in two different physical devices to prevent data l" & _
            "oss due to hardware crashes. choose a folder to save second backup copy"
        '
        'UltraLabel7
        '
        Appearance34.ForeColor = System.Drawing.Color.Black
        Me.UltraLabel7.Appearance = Appearance34
        Me.UltraLabel7.AutoSize = True
        Me.UltraLabel7.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.UltraLabel7.Location = New System.Drawing.Point(14, 46)
        Me.UltraLabel7.Name = "UltraLabel7"
        Me.UltraLabel7.Size = New System.Drawing.Size(224, 15)
        Me.UltraLabel7.TabIndex = 3
        Me.UltraLabel7.Text = "Differential Backup - Time interval"
        '
        'ChkDBEnabled
        '
        Me.ChkDBEnabled.Location = New System.Drawing.Point(710, 55)
        Me.ChkDBEnabled.Name = "ChkDBEnabled"
        Me.ChkDBEnabled.Size = New System.Drawing.Size(15, 19)
        Me.ChkDBEnabled.TabIndex = 17
        Me.ChkDBEnabled.Visible = False
        '
        'lblPrimary
        '
        Appearance35.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblPrimary.Appearance = Appearance35
        Me.lblPrimary.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrimary.Location = New System.Drawing.Point(14, 187)
        Me.lblPrimary.Name = "lblPrimary"
        Me.lblPrimary.Size = New System.Drawing.Size(375, 16)
        Me.lblPrimary.TabIndex = 10
        Me.lblPrimary.Text = "C:\Test Path"
        '
        'lblPrmDes
        '
        Appearance36.ForeColor = System.Drawing.Color.Gray
        Me.lblPrmDes.Appearance = Appearance36
        Me.lblPrmDes.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrmDes.Location = New System.Drawing.Point(14, 139)
        Me.lblPrmDes.Name = "lblPrmDes"
        Me.lblPrmDes.Size = New System.Drawing.Size(417, 45)
        Me.lblPrmDes.TabIndex = 9
        Me.lblPrmDes.Text = "Choose a folder to save backup files (it's not recommended to save files in netwo" & _
            "rk shared folders, which may effect over all system performance during backup)"
        '
        'lblloc1
        '
        Appearance37.ForeColor = System.Drawing.Color.Black
        Me.lblloc1.Appearance = Appearance37
        Me.lblloc1.AutoSize = True
        Me.lblloc1.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblloc1.Location = New System.Drawing.Point(14, 118)
        Me.lblloc1.Name = "lblloc1"
        Me.lblloc1.Size = New System.Drawing.Size(233, 15)
        Me.lblloc1.TabIndex = 8
        Me.lblloc1.Text = "Save backup files - Primary location"
        '
        'ChkFBYes
        '
        Me.ChkFBYes.Location = New System.Drawing.Point(839, 9)
        Me.ChkFBYes.Name = "ChkFBYes"
        Me.ChkFBYes.Size = New System.Drawing.Size(16, 17)
        Me.ChkFBYes.TabIndex = 1
        Me.ChkFBYes.Visible = False
        '
        'LblFBDes
        '
        Appearance38.ForeColor = System.Drawing.Color.Gray
        Me.LblFBDes.Appearance = Appearance38
        Me.LblFBDes.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblFBDes.Location = New System.Drawing.Point(14, 21)
        Me.LblFBDes.Name = "LblFBDes"
        Me.LblFBDes.Size = New System.Drawing.Size(463, 13)
        Me.LblFBDes.TabIndex = 1
        Me.LblFBDes.Text = "Full backup will be performed once in every new day."
        '
        'UltraLabel4
        '
        Appearance39.ForeColor = System.Drawing.Color.Black
        Me.UltraLabel4.Appearance = Appearance39
        Me.UltraLabel4.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel4.Location = New System.Drawing.Point(14, 4)
        Me.UltraLabel4.Name = "UltraLabel4"
        Me.UltraLabel4.Size = New System.Drawing.Size(95, 15)
        Me.UltraLabel4.TabIndex = 0
        Me.UltraLabel4.Text = "Full Backup"
        '
        'UltraTabPageControl2
        '
        Me.UltraTabPageControl2.Controls.Add(Me.gdrive_email)
        Me.UltraTabPageControl2.Controls.Add(Me.gdrive_pic)
        Me.UltraTabPageControl2.Controls.Add(Me.gdrive_uname)
        Me.UltraTabPageControl2.Controls.Add(Me.gdrive_login_label)
        Me.UltraTabPageControl2.Controls.Add(Me.gdrive_logout)
        Me.UltraTabPageControl2.Controls.Add(Me.gdrive_login)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel27)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel26)
        Me.UltraTabPageControl2.Controls.Add(Me.rb_gdrive)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel25)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel24)
        Me.UltraTabPageControl2.Controls.Add(Me.lblcloudinfo)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel22)
        Me.UltraTabPageControl2.Controls.Add(Me.ChkWakeUp)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel21)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel20)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel17)
        Me.UltraTabPageControl2.Controls.Add(Me.ChkDBCheck)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel19)
        Me.UltraTabPageControl2.Controls.Add(Me.DBCheckCombo)
        Me.UltraTabPageControl2.Controls.Add(Me.UltraLabel18)
        Me.UltraTabPageControl2.Location = New System.Drawing.Point(1, 23)
        Me.UltraTabPageControl2.Name = "UltraTabPageControl2"
        Me.UltraTabPageControl2.Size = New System.Drawing.Size(498, 503)
        '
        'gdrive_email
        '
        Appearance40.ForeColor = System.Drawing.Color.RoyalBlue
        Me.gdrive_email.Appearance = Appearance40
        Me.gdrive_email.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gdrive_email.Location = New System.Drawing.Point(11, 238)
        Me.gdrive_email.Name = "gdrive_email"
        Me.gdrive_email.Size = New System.Drawing.Size(188, 14)
        Me.gdrive_email.TabIndex = 101
        Me.gdrive_email.Text = "uemail"
        '
        'gdrive_pic
        '
        Me.gdrive_pic.Location = New System.Drawing.Point(296, 198)
        Me.gdrive_pic.Margin = New System.Windows.Forms.Padding(0)
        Me.gdrive_pic.Name = "gdrive_pic"
        Me.gdrive_pic.Size = New System.Drawing.Size(50, 50)
        Me.gdrive_pic.TabIndex = 100
        Me.gdrive_pic.TabStop = False
        '
        'gdrive_uname
        '
        Appearance41.ForeColor = System.Drawing.Color.RoyalBlue
        Me.gdrive_uname.Appearance = Appearance41
        Me.gdrive_uname.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gdrive_uname.Location = New System.Drawing.Point(11, 218)
        Me.gdrive_uname.Name = "gdrive_uname"
        Me.gdrive_uname.Size = New System.Drawing.Size(188, 14)
        Me.gdrive_uname.TabIndex = 99
        Me.gdrive_uname.Text = "uname"
        '
        'gdrive_login_label
        '
        Appearance42.ForeColor = System.Drawing.Color.Gray
        Me.gdrive_login_label.Appearance = Appearance42
        Me.gdrive_login_label.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gdrive_login_label.Location = New System.Drawing.Point(11, 195)
        Me.gdrive_login_label.Name = "gdrive_login_label"
        Me.gdrive_login_label.Size = New System.Drawing.Size(83, 17)
        Me.gdrive_login_label.TabIndex = 98
        Me.gdrive_login_label.Text = "logged in as "
        '
        'gdrive_logout
        '
        Appearance43.ForeColor = System.Drawing.Color.RoyalBlue
        Me.gdrive_logout.Appearance = Appearance43
        Me.gdrive_logout.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gdrive_logout.Location = New System.Drawing.Point(447, 215)
        Me.gdrive_logout.Name = "gdrive_logout"
        Me.gdrive_logout.Size = New System.Drawing.Size(42, 14)
        Me.gdrive_logout.TabIndex = 97
        Me.gdrive_logout.Text = "logout"
        '
        'gdrive_login
        '
        Appearance44.ForeColor = System.Drawing.Color.RoyalBlue
        Me.gdrive_login.Appearance = Appearance44
        Me.gdrive_login.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gdrive_login.Location = New System.Drawing.Point(205, 234)
        Me.gdrive_login.Name = "gdrive_login"
        Me.gdrive_login.Size = New System.Drawing.Size(42, 14)
        Me.gdrive_login.TabIndex = 96
        Me.gdrive_login.Text = "login"
        '
        'UltraLabel27
        '
        Appearance45.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel27.Appearance = Appearance45
        Me.UltraLabel27.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel27.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel27.Location = New System.Drawing.Point(-16, 254)
        Me.UltraLabel27.Name = "UltraLabel27"
        Me.UltraLabel27.Size = New System.Drawing.Size(505, 1)
        Me.UltraLabel27.TabIndex = 95
        Me.UltraLabel27.Visible = False
        '
        'UltraLabel26
        '
        Appearance46.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel26.Appearance = Appearance46
        Me.UltraLabel26.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel26.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel26.Location = New System.Drawing.Point(-16, 146)
        Me.UltraLabel26.Name = "UltraLabel26"
        Me.UltraLabel26.Size = New System.Drawing.Size(505, 1)
        Me.UltraLabel26.TabIndex = 94
        '
        'rb_gdrive
        '
        Appearance47.FontData.BoldAsString = "True"
        Appearance47.FontData.Name = "Verdana"
        Appearance47.FontData.SizeInPoints = 8.25!
        Appearance47.ForeColor = System.Drawing.Color.Black
        Me.rb_gdrive.Appearance = Appearance47
        Me.rb_gdrive.AutoSize = True
        Me.rb_gdrive.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Appearance48.FontData.BoldAsString = "True"
        Me.rb_gdrive.CheckedAppearance = Appearance48
        Me.rb_gdrive.Cursor = System.Windows.Forms.Cursors.Hand
        Me.rb_gdrive.Location = New System.Drawing.Point(475, 174)
        Me.rb_gdrive.Name = "rb_gdrive"
        Me.rb_gdrive.Size = New System.Drawing.Size(14, 13)
        Me.rb_gdrive.TabIndex = 93
        Me.rb_gdrive.TabStop = False
        Me.rb_gdrive.UseAppStyling = False
        Me.rb_gdrive.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.rb_gdrive.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraLabel25
        '
        Appearance49.ForeColor = System.Drawing.Color.Gray
        Me.UltraLabel25.Appearance = Appearance49
        Me.UltraLabel25.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel25.Location = New System.Drawing.Point(10, 174)
        Me.UltraLabel25.Name = "UltraLabel25"
        Me.UltraLabel25.Size = New System.Drawing.Size(406, 26)
        Me.UltraLabel25.TabIndex = 92
        Me.UltraLabel25.Text = "The backup fille will be zipped and uploaded to google drive"
        '
        'UltraLabel24
        '
        Me.UltraLabel24.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel24.Location = New System.Drawing.Point(10, 154)
        Me.UltraLabel24.Name = "UltraLabel24"
        Me.UltraLabel24.Size = New System.Drawing.Size(185, 14)
        Me.UltraLabel24.TabIndex = 91
        Me.UltraLabel24.Text = "Google Drive Upload"
        '
        'lblcloudinfo
        '
        Appearance50.ForeColor = System.Drawing.Color.RoyalBlue
        Me.lblcloudinfo.Appearance = Appearance50
        Me.lblcloudinfo.Font = New System.Drawing.Font("Verdana", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcloudinfo.Location = New System.Drawing.Point(11, 261)
        Me.lblcloudinfo.Name = "lblcloudinfo"
        Me.lblcloudinfo.Size = New System.Drawing.Size(406, 14)
        Me.lblcloudinfo.TabIndex = 90
        Me.lblcloudinfo.Text = "Avoid data loss by configuring backup in cloud - Help Link."
        Me.lblcloudinfo.Visible = False
        '
        'UltraLabel22
        '
        Appearance51.ForeColor = System.Drawing.Color.RoyalBlue
        Me.UltraLabel22.Appearance = Appearance51
        Me.UltraLabel22.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel22.Location = New System.Drawing.Point(11, 126)
        Me.UltraLabel22.Name = "UltraLabel22"
        Me.UltraLabel22.Size = New System.Drawing.Size(311, 14)
        Me.UltraLabel22.TabIndex = 89
        Me.UltraLabel22.Text = "Set time interval in hours"
        '
        'ChkWakeUp
        '
        Appearance52.FontData.BoldAsString = "True"
        Appearance52.FontData.Name = "Verdana"
        Appearance52.FontData.SizeInPoints = 8.25!
        Appearance52.ForeColor = System.Drawing.Color.Black
        Me.ChkWakeUp.Appearance = Appearance52
        Me.ChkWakeUp.AutoSize = True
        Me.ChkWakeUp.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Appearance53.FontData.BoldAsString = "True"
        Me.ChkWakeUp.CheckedAppearance = Appearance53
        Me.ChkWakeUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkWakeUp.Location = New System.Drawing.Point(475, 7)
        Me.ChkWakeUp.Name = "ChkWakeUp"
        Me.ChkWakeUp.Size = New System.Drawing.Size(14, 13)
        Me.ChkWakeUp.TabIndex = 88
        Me.ChkWakeUp.TabStop = False
        Me.ChkWakeUp.UseAppStyling = False
        Me.ChkWakeUp.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.ChkWakeUp.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraLabel21
        '
        Appearance54.ForeColor = System.Drawing.Color.Gray
        Me.UltraLabel21.Appearance = Appearance54
        Me.UltraLabel21.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel21.Location = New System.Drawing.Point(11, 24)
        Me.UltraLabel21.Name = "UltraLabel21"
        Me.UltraLabel21.Size = New System.Drawing.Size(447, 32)
        Me.UltraLabel21.TabIndex = 87
        Me.UltraLabel21.Text = "When the Server is idle and in sleep mode, it will be a hindrance while billing i" & _
            "n client. Enable this option to keep the system awake for hassle free billing."
        '
        'UltraLabel20
        '
        Me.UltraLabel20.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel20.Location = New System.Drawing.Point(10, 7)
        Me.UltraLabel20.Name = "UltraLabel20"
        Me.UltraLabel20.Size = New System.Drawing.Size(185, 14)
        Me.UltraLabel20.TabIndex = 86
        Me.UltraLabel20.Text = "Keep the system awake"
        '
        'UltraLabel17
        '
        Appearance55.BorderColor = System.Drawing.Color.LightGray
        Me.UltraLabel17.Appearance = Appearance55
        Me.UltraLabel17.BorderStyleInner = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UltraLabel17.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.None
        Me.UltraLabel17.Location = New System.Drawing.Point(-3, 68)
        Me.UltraLabel17.Name = "UltraLabel17"
        Me.UltraLabel17.Size = New System.Drawing.Size(505, 1)
        Me.UltraLabel17.TabIndex = 85
        '
        'ChkDBCheck
        '
        Appearance56.FontData.BoldAsString = "True"
        Appearance56.FontData.Name = "Verdana"
        Appearance56.FontData.SizeInPoints = 8.25!
        Appearance56.ForeColor = System.Drawing.Color.Black
        Me.ChkDBCheck.Appearance = Appearance56
        Me.ChkDBCheck.AutoSize = True
        Me.ChkDBCheck.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Appearance57.FontData.BoldAsString = "True"
        Me.ChkDBCheck.CheckedAppearance = Appearance57
        Me.ChkDBCheck.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ChkDBCheck.Location = New System.Drawing.Point(475, 80)
        Me.ChkDBCheck.Name = "ChkDBCheck"
        Me.ChkDBCheck.Size = New System.Drawing.Size(14, 13)
        Me.ChkDBCheck.TabIndex = 84
        Me.ChkDBCheck.TabStop = False
        Me.ChkDBCheck.UseAppStyling = False
        Me.ChkDBCheck.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.ChkDBCheck.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'UltraLabel19
        '
        Appearance58.ForeColor = System.Drawing.Color.Gray
        Me.UltraLabel19.Appearance = Appearance58
        Me.UltraLabel19.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel19.Location = New System.Drawing.Point(11, 97)
        Me.UltraLabel19.Name = "UltraLabel19"
        Me.UltraLabel19.Size = New System.Drawing.Size(406, 26)
        Me.UltraLabel19.TabIndex = 83
        Me.UltraLabel19.Text = "Choose the time interval for checking your database for consistency related issue" & _
            "s"
        '
        'DBCheckCombo
        '
        Appearance59.ForeColor = System.Drawing.Color.Black
        Me.DBCheckCombo.Appearance = Appearance59
        Me.DBCheckCombo.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.WindowsVista
        Me.DBCheckCombo.DropDownStyle = Infragistics.Win.DropDownStyle.DropDownList
        Me.DBCheckCombo.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ValueListItem23.DataValue = "4"
        ValueListItem23.DisplayText = "4"
        ValueListItem24.DataValue = "5"
        ValueListItem24.DisplayText = "5"
        ValueListItem25.DataValue = "6"
        ValueListItem25.DisplayText = "6"
        ValueListItem26.DataValue = "7"
        ValueListItem26.DisplayText = "7"
        Me.DBCheckCombo.Items.AddRange(New Infragistics.Win.ValueListItem() {ValueListItem23, ValueListItem24, ValueListItem25, ValueListItem26})
        Me.DBCheckCombo.Location = New System.Drawing.Point(432, 118)
        Me.DBCheckCombo.Name = "DBCheckCombo"
        Me.DBCheckCombo.Size = New System.Drawing.Size(57, 22)
        Me.DBCheckCombo.TabIndex = 82
        Me.DBCheckCombo.TabStop = False
        '
        'UltraLabel18
        '
        Me.UltraLabel18.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UltraLabel18.Location = New System.Drawing.Point(10, 80)
        Me.UltraLabel18.Name = "UltraLabel18"
        Me.UltraLabel18.Size = New System.Drawing.Size(185, 14)
        Me.UltraLabel18.TabIndex = 81
        Me.UltraLabel18.Text = "Check Database"
        '
        'UltraTabControl1
        '
        Me.UltraTabControl1.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl1)
        Me.UltraTabControl1.Controls.Add(Me.UltraTabPageControl2)
        Me.UltraTabControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.UltraTabControl1.Location = New System.Drawing.Point(0, 0)
        Me.UltraTabControl1.Name = "UltraTabControl1"
        Me.UltraTabControl1.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.UltraTabControl1.Size = New System.Drawing.Size(502, 529)
        Me.UltraTabControl1.TabIndex = 0
        UltraTab1.FixedWidth = 249
        UltraTab1.TabPage = Me.UltraTabPageControl1
        UltraTab1.Text = "Backup"
        UltraTab2.FixedWidth = 249
        UltraTab2.TabPage = Me.UltraTabPageControl2
        UltraTab2.Text = "Advanced"
        Me.UltraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2})
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(498, 503)
        '
        'btnDefault
        '
        Me.btnDefault.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDefault.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        Me.btnDefault.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDefault.Location = New System.Drawing.Point(15, 536)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Size = New System.Drawing.Size(121, 23)
        Me.btnDefault.TabIndex = 27
        Me.btnDefault.Text = "Apply &defaults"
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        Me.BtnCancel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCancel.Location = New System.Drawing.Point(405, 536)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 29
        Me.BtnCancel.Text = "&Cancel"
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        Me.btnOk.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOk.Location = New System.Drawing.Point(324, 536)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 28
        Me.btnOk.Text = "&Save"
        '
        'frmFullScheduling
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(502, 571)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnDefault)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.UltraTabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFullScheduling"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.TopMost = True
        Me.UltraTabPageControl1.ResumeLayout(False)
        Me.PanContainer.ClientArea.ResumeLayout(False)
        Me.PanContainer.ClientArea.PerformLayout()
        Me.PanContainer.ResumeLayout(False)
        CType(Me.chk_deletebak, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkCompress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSecBackup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmbMin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CmbDays, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSch2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkSch1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkDBEnabled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkFBYes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl2.ResumeLayout(False)
        Me.UltraTabPageControl2.PerformLayout()
        CType(Me.gdrive_pic, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rb_gdrive, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkWakeUp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ChkDBCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBCheckCombo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabControl1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
