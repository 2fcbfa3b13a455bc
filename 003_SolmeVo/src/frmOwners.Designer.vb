Partial Class frmOwners
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance3 As Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance
        Dim UltraTab1 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab2 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab4 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab5 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Dim UltraTab6 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab()
        Appearance3 = New Infragistics.Win.Appearance()
        Appearance4 = New Infragistics.Win.Appearance()
        Appearance5 = New Infragistics.Win.Appearance()
        Appearance6 = New Infragistics.Win.Appearance()
        Me.ultraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.propGridDayAppearance = New System.Windows.Forms.PropertyGrid()
        Me.ultraTabPageControl2 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.propGridAlternateMonthDayAppearance = New System.Windows.Forms.PropertyGrid()
        Me.ultraTabPageControl3 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.propGridWorkingHourTimeSlotAppearance = New System.Windows.Forms.PropertyGrid()
        Me.ultraTabPageControl4 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.propGridNonWorkingTimeSlotAppearance = New System.Windows.Forms.PropertyGrid()
        Me.ultraTabPageControl5 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.propGridSelectedTimeSlotAppearance = New System.Windows.Forms.PropertyGrid()
        Me.ultraTabPageControl7 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl()
        Me.propGridHeaderAppearance = New System.Windows.Forms.PropertyGrid()
        Me.pnlLeft = New System.Windows.Forms.Panel()
        Me.panel2 = New System.Windows.Forms.Panel()
        Me.lstOwners = New System.Windows.Forms.ListBox()
        Me.splitter2 = New System.Windows.Forms.Splitter()
        Me.lblOwnersDescription = New Infragistics.Win.Misc.UltraLabel()
        Me.lblCaption = New Infragistics.Win.Misc.UltraLabel()
        Me.pnlRight = New System.Windows.Forms.Panel()
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.panel3 = New System.Windows.Forms.Panel()
        Me.chkAppointmentActionsEnabled = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.cmdApply = New Infragistics.Win.Misc.UltraButton()
        Me.ultraTabControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabControl()
        Me.ultraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage()
        Me.chkVisible = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.chkLocked = New Infragistics.Win.UltraWinEditors.UltraCheckEditor()
        Me.lblKey = New Infragistics.Win.Misc.UltraLabel()
        Me.txtKey = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.lblEmailAddress = New Infragistics.Win.Misc.UltraLabel()
        Me.txtEmailAddress = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton()
        Me.cmdOk = New Infragistics.Win.Misc.UltraButton()
        Me.txtName = New Infragistics.Win.UltraWinEditors.UltraTextEditor()
        Me.ultraLabel2 = New Infragistics.Win.Misc.UltraLabel()
        Me.lblName = New Infragistics.Win.Misc.UltraLabel()
        Me.splitter1 = New System.Windows.Forms.Splitter()
        Me.ultraTabPageControl1.SuspendLayout()
        Me.ultraTabPageControl2.SuspendLayout()
        Me.ultraTabPageControl3.SuspendLayout()
        Me.ultraTabPageControl4.SuspendLayout()
        Me.ultraTabPageControl5.SuspendLayout()
        Me.ultraTabPageControl7.SuspendLayout()
        Me.pnlLeft.SuspendLayout()
        Me.panel2.SuspendLayout()
        Me.pnlRight.SuspendLayout()
        Me.panel1.SuspendLayout()
        Me.panel3.SuspendLayout()
        CType(Me.chkAppointmentActionsEnabled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ultraTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ultraTabControl1.SuspendLayout()
        CType(Me.chkVisible, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkLocked, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtKey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEmailAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ultraTabPageControl1
        '
        Me.ultraTabPageControl1.Controls.Add(Me.propGridDayAppearance)
        Me.ultraTabPageControl1.Location = New System.Drawing.Point(2, 44)
        Me.ultraTabPageControl1.Name = "ultraTabPageControl1"
        Me.ultraTabPageControl1.Size = New System.Drawing.Size(500, 282)
        '
        'propGridDayAppearance
        '
        Me.propGridDayAppearance.BackColor = System.Drawing.SystemColors.Control
        Me.propGridDayAppearance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGridDayAppearance.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propGridDayAppearance.Location = New System.Drawing.Point(0, 0)
        Me.propGridDayAppearance.Name = "propGridDayAppearance"
        Me.propGridDayAppearance.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.propGridDayAppearance.Size = New System.Drawing.Size(500, 282)
        Me.propGridDayAppearance.TabIndex = 1
        '
        'ultraTabPageControl2
        '
        Me.ultraTabPageControl2.Controls.Add(Me.propGridAlternateMonthDayAppearance)
        Me.ultraTabPageControl2.Location = New System.Drawing.Point(-10000, -10000)
        Me.ultraTabPageControl2.Name = "ultraTabPageControl2"
        Me.ultraTabPageControl2.Size = New System.Drawing.Size(500, 282)
        '
        'propGridAlternateMonthDayAppearance
        '
        Me.propGridAlternateMonthDayAppearance.BackColor = System.Drawing.SystemColors.Control
        Me.propGridAlternateMonthDayAppearance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGridAlternateMonthDayAppearance.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propGridAlternateMonthDayAppearance.Location = New System.Drawing.Point(0, 0)
        Me.propGridAlternateMonthDayAppearance.Name = "propGridAlternateMonthDayAppearance"
        Me.propGridAlternateMonthDayAppearance.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.propGridAlternateMonthDayAppearance.Size = New System.Drawing.Size(500, 282)
        Me.propGridAlternateMonthDayAppearance.TabIndex = 2
        '
        'ultraTabPageControl3
        '
        Me.ultraTabPageControl3.Controls.Add(Me.propGridWorkingHourTimeSlotAppearance)
        Me.ultraTabPageControl3.Location = New System.Drawing.Point(-10000, -10000)
        Me.ultraTabPageControl3.Name = "ultraTabPageControl3"
        Me.ultraTabPageControl3.Size = New System.Drawing.Size(500, 282)
        '
        'propGridWorkingHourTimeSlotAppearance
        '
        Me.propGridWorkingHourTimeSlotAppearance.BackColor = System.Drawing.SystemColors.Control
        Me.propGridWorkingHourTimeSlotAppearance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGridWorkingHourTimeSlotAppearance.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propGridWorkingHourTimeSlotAppearance.Location = New System.Drawing.Point(0, 0)
        Me.propGridWorkingHourTimeSlotAppearance.Name = "propGridWorkingHourTimeSlotAppearance"
        Me.propGridWorkingHourTimeSlotAppearance.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.propGridWorkingHourTimeSlotAppearance.Size = New System.Drawing.Size(500, 282)
        Me.propGridWorkingHourTimeSlotAppearance.TabIndex = 2
        '
        'ultraTabPageControl4
        '
        Me.ultraTabPageControl4.Controls.Add(Me.propGridNonWorkingTimeSlotAppearance)
        Me.ultraTabPageControl4.Location = New System.Drawing.Point(-10000, -10000)
        Me.ultraTabPageControl4.Name = "ultraTabPageControl4"
        Me.ultraTabPageControl4.Size = New System.Drawing.Size(500, 282)
        '
        'propGridNonWorkingTimeSlotAppearance
        '
        Me.propGridNonWorkingTimeSlotAppearance.BackColor = System.Drawing.SystemColors.Control
        Me.propGridNonWorkingTimeSlotAppearance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGridNonWorkingTimeSlotAppearance.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propGridNonWorkingTimeSlotAppearance.Location = New System.Drawing.Point(0, 0)
        Me.propGridNonWorkingTimeSlotAppearance.Name = "propGridNonWorkingTimeSlotAppearance"
        Me.propGridNonWorkingTimeSlotAppearance.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.propGridNonWorkingTimeSlotAppearance.Size = New System.Drawing.Size(500, 282)
        Me.propGridNonWorkingTimeSlotAppearance.TabIndex = 2
        '
        'ultraTabPageControl5
        '
        Me.ultraTabPageControl5.Controls.Add(Me.propGridSelectedTimeSlotAppearance)
        Me.ultraTabPageControl5.Location = New System.Drawing.Point(-10000, -10000)
        Me.ultraTabPageControl5.Name = "ultraTabPageControl5"
        Me.ultraTabPageControl5.Size = New System.Drawing.Size(500, 282)
        '
        'propGridSelectedTimeSlotAppearance
        '
        Me.propGridSelectedTimeSlotAppearance.BackColor = System.Drawing.SystemColors.Control
        Me.propGridSelectedTimeSlotAppearance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGridSelectedTimeSlotAppearance.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propGridSelectedTimeSlotAppearance.Location = New System.Drawing.Point(0, 0)
        Me.propGridSelectedTimeSlotAppearance.Name = "propGridSelectedTimeSlotAppearance"
        Me.propGridSelectedTimeSlotAppearance.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.propGridSelectedTimeSlotAppearance.Size = New System.Drawing.Size(500, 282)
        Me.propGridSelectedTimeSlotAppearance.TabIndex = 2
        '
        'ultraTabPageControl7
        '
        Me.ultraTabPageControl7.Controls.Add(Me.propGridHeaderAppearance)
        Me.ultraTabPageControl7.Location = New System.Drawing.Point(-10000, -10000)
        Me.ultraTabPageControl7.Name = "ultraTabPageControl7"
        Me.ultraTabPageControl7.Size = New System.Drawing.Size(500, 282)
        '
        'propGridHeaderAppearance
        '
        Me.propGridHeaderAppearance.BackColor = System.Drawing.SystemColors.Control
        Me.propGridHeaderAppearance.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGridHeaderAppearance.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propGridHeaderAppearance.Location = New System.Drawing.Point(0, 0)
        Me.propGridHeaderAppearance.Name = "propGridHeaderAppearance"
        Me.propGridHeaderAppearance.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.propGridHeaderAppearance.Size = New System.Drawing.Size(500, 282)
        Me.propGridHeaderAppearance.TabIndex = 3
        '
        'pnlLeft
        '
        Me.pnlLeft.Controls.Add(Me.panel2)
        Me.pnlLeft.Controls.Add(Me.splitter2)
        Me.pnlLeft.Controls.Add(Me.lblOwnersDescription)
        Me.pnlLeft.Controls.Add(Me.lblCaption)
        Me.pnlLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlLeft.Location = New System.Drawing.Point(0, 0)
        Me.pnlLeft.Name = "pnlLeft"
        Me.pnlLeft.Size = New System.Drawing.Size(160, 478)
        Me.pnlLeft.TabIndex = 3
        '
        'panel2
        '
        Me.panel2.Controls.Add(Me.lstOwners)
        Me.panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel2.Location = New System.Drawing.Point(0, 84)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(160, 394)
        Me.panel2.TabIndex = 4
        '
        'lstOwners
        '
        Me.lstOwners.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lstOwners.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstOwners.Location = New System.Drawing.Point(0, 0)
        Me.lstOwners.Name = "lstOwners"
        Me.lstOwners.Size = New System.Drawing.Size(160, 390)
        Me.lstOwners.TabIndex = 0
        Me.lstOwners.TabStop = False
        '
        'splitter2
        '
        Me.splitter2.BackColor = System.Drawing.Color.FromArgb(7, 59, 150)
        Me.splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter2.Enabled = False
        Me.splitter2.Location = New System.Drawing.Point(0, 80)
        Me.splitter2.Name = "splitter2"
        Me.splitter2.Size = New System.Drawing.Size(160, 4)
        Me.splitter2.TabIndex = 3
        Me.splitter2.TabStop = False
        '
        'lblOwnersDescription
        '
        Appearance1.BackColor = System.Drawing.Color.White
        Appearance1.ForeColor = System.Drawing.Color.FromArgb(7, 59, 150)
        Me.lblOwnersDescription.Appearance = Appearance1
        Me.lblOwnersDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblOwnersDescription.Location = New System.Drawing.Point(0, 24)
        Me.lblOwnersDescription.Name = "lblOwnersDescription"
        Me.lblOwnersDescription.Size = New System.Drawing.Size(160, 56)
        Me.lblOwnersDescription.TabIndex = 2
        Me.lblOwnersDescription.Text = "Select an item from the list to open the corresponding Owner for editing."
        '
        'lblCaption
        '
        Appearance2.BackColor = System.Drawing.Color.FromArgb(89, 135, 214)
        Appearance2.BackColor2 = System.Drawing.Color.FromArgb(7, 59, 150)
        Appearance2.BackGradientStyle = CType(2, Infragistics.Win.GradientStyle)
        Appearance2.FontData.BoldAsString = "True"
        Appearance2.FontData.SizeInPoints = 12.0!
        Appearance2.ForeColor = System.Drawing.Color.White
        Appearance2.TextHAlignAsString = "Center"
        Appearance2.TextVAlignAsString = "Middle"
        Me.lblCaption.Appearance = Appearance2
        Me.lblCaption.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblCaption.Location = New System.Drawing.Point(0, 0)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(160, 24)
        Me.lblCaption.TabIndex = 1
        Me.lblCaption.Text = "Owners"
        '
        'pnlRight
        '
        Me.pnlRight.Controls.Add(Me.panel1)
        Me.pnlRight.Controls.Add(Me.lblName)
        Me.pnlRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlRight.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlRight.Location = New System.Drawing.Point(160, 0)
        Me.pnlRight.Name = "pnlRight"
        Me.pnlRight.Size = New System.Drawing.Size(520, 478)
        Me.pnlRight.TabIndex = 5
        '
        'panel1
        '
        Me.panel1.Controls.Add(Me.panel3)
        Me.panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel1.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.panel1.Location = New System.Drawing.Point(0, 0)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(520, 478)
        Me.panel1.TabIndex = 4
        '
        'panel3
        '
        Me.panel3.Controls.Add(Me.chkAppointmentActionsEnabled)
        Me.panel3.Controls.Add(Me.cmdApply)
        Me.panel3.Controls.Add(Me.ultraTabControl1)
        Me.panel3.Controls.Add(Me.chkVisible)
        Me.panel3.Controls.Add(Me.chkLocked)
        Me.panel3.Controls.Add(Me.lblKey)
        Me.panel3.Controls.Add(Me.txtKey)
        Me.panel3.Controls.Add(Me.lblEmailAddress)
        Me.panel3.Controls.Add(Me.txtEmailAddress)
        Me.panel3.Controls.Add(Me.cmdCancel)
        Me.panel3.Controls.Add(Me.cmdOk)
        Me.panel3.Controls.Add(Me.txtName)
        Me.panel3.Controls.Add(Me.ultraLabel2)
        Me.panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel3.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.panel3.Location = New System.Drawing.Point(0, 0)
        Me.panel3.Name = "panel3"
        Me.panel3.Size = New System.Drawing.Size(520, 478)
        Me.panel3.TabIndex = 5
        '
        'chkAppointmentActionsEnabled
        '
        Me.chkAppointmentActionsEnabled.Location = New System.Drawing.Point(344, 68)
        Me.chkAppointmentActionsEnabled.Name = "chkAppointmentActionsEnabled"
        Me.chkAppointmentActionsEnabled.Size = New System.Drawing.Size(168, 20)
        Me.chkAppointmentActionsEnabled.TabIndex = 8
        Me.chkAppointmentActionsEnabled.Text = "&Enable Appointment Actions"
        Me.chkAppointmentActionsEnabled.UseMnemonics = True
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Location = New System.Drawing.Point(306, 448)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(75, 23)
        Me.cmdApply.TabIndex = 12
        Me.cmdApply.Text = "&Apply"
        '
        'ultraTabControl1
        '
        Me.ultraTabControl1.Controls.Add(Me.ultraTabSharedControlsPage1)
        Me.ultraTabControl1.Controls.Add(Me.ultraTabPageControl1)
        Me.ultraTabControl1.Controls.Add(Me.ultraTabPageControl2)
        Me.ultraTabControl1.Controls.Add(Me.ultraTabPageControl3)
        Me.ultraTabControl1.Controls.Add(Me.ultraTabPageControl4)
        Me.ultraTabControl1.Controls.Add(Me.ultraTabPageControl5)
        Me.ultraTabControl1.Controls.Add(Me.ultraTabPageControl7)
        Me.ultraTabControl1.Location = New System.Drawing.Point(8, 104)
        Me.ultraTabControl1.Name = "ultraTabControl1"
        Me.ultraTabControl1.SharedControlsPage = Me.ultraTabSharedControlsPage1
        Me.ultraTabControl1.Size = New System.Drawing.Size(504, 328)
        Me.ultraTabControl1.TabIndex = 9
        Me.ultraTabControl1.TabLayoutStyle = CType(8, Infragistics.Win.UltraWinTabs.TabLayoutStyle)
        UltraTab1.Key = "DayAppearance"
        UltraTab1.TabPage = Me.ultraTabPageControl1
        UltraTab1.Text = "DayAppearance"
        UltraTab2.Key = "AlternateMonthDayAppearance"
        UltraTab2.TabPage = Me.ultraTabPageControl2
        UltraTab2.Text = "AlternateMonthDayAppearance"
        UltraTab3.Key = "WorkingHourTimeSlotAppearance"
        UltraTab3.TabPage = Me.ultraTabPageControl3
        UltraTab3.Text = "WorkingHourTimeSlotAppearance"
        UltraTab4.Key = "NonWorkingHourTimeSlotAppearance"
        UltraTab4.TabPage = Me.ultraTabPageControl4
        UltraTab4.Text = "NonWorkingHourTimeSlotAppearance"
        UltraTab5.Key = "SelectedTimeSlotAppearance"
        UltraTab5.TabPage = Me.ultraTabPageControl5
        UltraTab5.Text = "SelectedTimeSlotAppearance"
        UltraTab6.Key = "HeaderAppearance"
        UltraTab6.TabPage = Me.ultraTabPageControl7
        UltraTab6.Text = "HeaderAppearance"
        Me.ultraTabControl1.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab1, UltraTab2, UltraTab3, UltraTab4, UltraTab5, UltraTab6})
        '
        'ultraTabSharedControlsPage1
        '
        Me.ultraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.ultraTabSharedControlsPage1.Name = "ultraTabSharedControlsPage1"
        Me.ultraTabSharedControlsPage1.Size = New System.Drawing.Size(500, 282)
        '
        'chkVisible
        '
        Me.chkVisible.Location = New System.Drawing.Point(344, 16)
        Me.chkVisible.Name = "chkVisible"
        Me.chkVisible.Size = New System.Drawing.Size(56, 20)
        Me.chkVisible.TabIndex = 6
        Me.chkVisible.Text = "&Visible"
        Me.chkVisible.UseMnemonics = True
        '
        'chkLocked
        '
        Me.chkLocked.Location = New System.Drawing.Point(344, 42)
        Me.chkLocked.Name = "chkLocked"
        Me.chkLocked.Size = New System.Drawing.Size(64, 20)
        Me.chkLocked.TabIndex = 7
        Me.chkLocked.Text = "&Locked"
        Me.chkLocked.UseMnemonics = True
        '
        'lblKey
        '
        Appearance3.TextHAlignAsString = "Right"
        Me.lblKey.Appearance = Appearance3
        Me.lblKey.Location = New System.Drawing.Point(8, 72)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(80, 16)
        Me.lblKey.TabIndex = 4
        Me.lblKey.Text = "&Key"
        '
        'txtKey
        '
        Me.txtKey.Location = New System.Drawing.Point(96, 67)
        Me.txtKey.Name = "txtKey"
        Me.txtKey.Size = New System.Drawing.Size(232, 22)
        Me.txtKey.TabIndex = 5
        Me.txtKey.Text = "txtKey"
        '
        'lblEmailAddress
        '
        Appearance4.TextHAlignAsString = "Right"
        Me.lblEmailAddress.Appearance = Appearance4
        Me.lblEmailAddress.Location = New System.Drawing.Point(8, 44)
        Me.lblEmailAddress.Name = "lblEmailAddress"
        Me.lblEmailAddress.Size = New System.Drawing.Size(80, 16)
        Me.lblEmailAddress.TabIndex = 2
        Me.lblEmailAddress.Text = "&Email Address"
        '
        'txtEmailAddress
        '
        Me.txtEmailAddress.Location = New System.Drawing.Point(96, 40)
        Me.txtEmailAddress.Name = "txtEmailAddress"
        Me.txtEmailAddress.Size = New System.Drawing.Size(232, 22)
        Me.txtEmailAddress.TabIndex = 3
        Me.txtEmailAddress.Text = "txtEmailAddress"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCancel.Location = New System.Drawing.Point(226, 448)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 11
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.Location = New System.Drawing.Point(146, 448)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(75, 23)
        Me.cmdOk.TabIndex = 10
        Me.cmdOk.Text = "Ok"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(96, 13)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(232, 22)
        Me.txtName.TabIndex = 1
        Me.txtName.Text = "txtName"
        '
        'ultraLabel2
        '
        Appearance5.TextHAlignAsString = "Right"
        Me.ultraLabel2.Appearance = Appearance5
        Me.ultraLabel2.Location = New System.Drawing.Point(8, 16)
        Me.ultraLabel2.Name = "ultraLabel2"
        Me.ultraLabel2.Size = New System.Drawing.Size(80, 16)
        Me.ultraLabel2.TabIndex = 0
        Me.ultraLabel2.Text = "&Name"
        '
        'lblName
        '
        Appearance6.TextHAlignAsString = "Right"
        Me.lblName.Appearance = Appearance6
        Me.lblName.Location = New System.Drawing.Point(8, 19)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(120, 16)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "&Name"
        '
        'splitter1
        '
        Me.splitter1.BackColor = System.Drawing.Color.FromArgb(7, 59, 150)
        Me.splitter1.Enabled = False
        Me.splitter1.Location = New System.Drawing.Point(160, 0)
        Me.splitter1.Name = "splitter1"
        Me.splitter1.Size = New System.Drawing.Size(4, 478)
        Me.splitter1.TabIndex = 4
        Me.splitter1.TabStop = False
        '
        'frmOwners
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(680, 478)
        Me.Controls.Add(Me.splitter1)
        Me.Controls.Add(Me.pnlRight)
        Me.Controls.Add(Me.pnlLeft)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOwners"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "UltraWinSchedule Owners"
        Me.ultraTabPageControl1.ResumeLayout(False)
        Me.ultraTabPageControl2.ResumeLayout(False)
        Me.ultraTabPageControl3.ResumeLayout(False)
        Me.ultraTabPageControl4.ResumeLayout(False)
        Me.ultraTabPageControl5.ResumeLayout(False)
        Me.ultraTabPageControl7.ResumeLayout(False)
        Me.pnlLeft.ResumeLayout(False)
        Me.panel2.ResumeLayout(False)
        Me.pnlRight.ResumeLayout(False)
        Me.panel1.ResumeLayout(False)
        Me.panel3.ResumeLayout(False)
        Me.panel3.PerformLayout()
        CType(Me.chkAppointmentActionsEnabled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ultraTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ultraTabControl1.ResumeLayout(False)
        CType(Me.chkVisible, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkLocked, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtKey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEmailAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlLeft As System.Windows.Forms.Panel
    Friend WithEvents panel2 As System.Windows.Forms.Panel
    Friend WithEvents lstOwners As System.Windows.Forms.ListBox
    Friend WithEvents splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents lblOwnersDescription As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblCaption As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents pnlRight As System.Windows.Forms.Panel
    Friend WithEvents panel1 As System.Windows.Forms.Panel
    Friend WithEvents panel3 As System.Windows.Forms.Panel
    Friend WithEvents chkAppointmentActionsEnabled As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents cmdApply As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ultraTabControl1 As Infragistics.Win.UltraWinTabControl.UltraTabControl
    Friend WithEvents ultraTabSharedControlsPage1 As Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
    Friend WithEvents ultraTabPageControl1 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents propGridDayAppearance As System.Windows.Forms.PropertyGrid
    Friend WithEvents ultraTabPageControl2 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents propGridAlternateMonthDayAppearance As System.Windows.Forms.PropertyGrid
    Friend WithEvents ultraTabPageControl3 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents propGridWorkingHourTimeSlotAppearance As System.Windows.Forms.PropertyGrid
    Friend WithEvents ultraTabPageControl4 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents propGridNonWorkingTimeSlotAppearance As System.Windows.Forms.PropertyGrid
    Friend WithEvents ultraTabPageControl5 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents propGridSelectedTimeSlotAppearance As System.Windows.Forms.PropertyGrid
    Friend WithEvents ultraTabPageControl7 As Infragistics.Win.UltraWinTabControl.UltraTabPageControl
    Friend WithEvents propGridHeaderAppearance As System.Windows.Forms.PropertyGrid
    Friend WithEvents chkVisible As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents chkLocked As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblKey As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtKey As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents lblEmailAddress As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents txtEmailAddress As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdOk As Infragistics.Win.Misc.UltraButton
    Friend WithEvents txtName As Infragistics.Win.UltraWinEditors.UltraTextEditor
    Friend WithEvents ultraLabel2 As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblName As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents splitter1 As System.Windows.Forms.Splitter
End Class
