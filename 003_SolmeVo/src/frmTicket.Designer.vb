<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTicket
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim UltraGridBand1 As Infragistics.Win.UltraWinGrid.UltraGridBand = New Infragistics.Win.UltraWinGrid.UltraGridBand("", -1)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTicket))
        Dim Appearance222 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance345 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance223 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance224 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance347 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance346 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance348 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance350 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance349 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance94 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTool4 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, "Appointment status", Infragistics.Win.DefaultableBoolean.True)
        Dim Appearance95 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTool3 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, "Appointments history", Infragistics.Win.DefaultableBoolean.True)
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim UltraTool1 As Infragistics.Win.UltraWinToolTip.UltraToolTipInfo = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("", Infragistics.Win.ToolTipImage.Default, "Settings", Infragistics.Win.DefaultableBoolean.True)
        Dim Appearance93 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance()
        Me.grdGroup = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.grdItem = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.grdCart = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.picCustomer = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.lblName = New Infragistics.Win.Misc.UltraLabel
        Me.lblDoorno = New Infragistics.Win.Misc.UltraLabel
        Me.lblLandmark = New Infragistics.Win.Misc.UltraLabel
        Me.lblStreet = New Infragistics.Win.Misc.UltraLabel
        Me.lblCity = New Infragistics.Win.Misc.UltraLabel
        Me.buttonPanel = New Infragistics.Win.Misc.UltraPanel
        Me.cmdEdit = New Infragistics.Win.Misc.UltraButton
        Me.UbCancel = New Infragistics.Win.Misc.UltraButton
        Me.ubSave = New Infragistics.Win.Misc.UltraButton
        Me.ubWalkin = New Infragistics.Win.Misc.UltraButton
        Me.ubMember = New Infragistics.Win.Misc.UltraButton
        Me.lblPhone = New Infragistics.Win.Misc.UltraLabel
        Me.lblPhoneimage = New Infragistics.Win.Misc.UltraLabel
        Me.cboMember = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.cboMembership = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.lblmemberfamily = New Infragistics.Win.Misc.UltraLabel
        Me.lblMembership = New Infragistics.Win.Misc.UltraLabel
        Me.panelMenu = New Infragistics.Win.Misc.UltraPanel
        Me.picStatus = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.picAppointments = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.picSettings = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.UltraToolTipManager1 = New Infragistics.Win.UltraWinToolTip.UltraToolTipManager(Me.components)
        Me.lblBalance = New Infragistics.Win.Misc.UltraLabel
        Me.lblbalcaption = New Infragistics.Win.Misc.UltraLabel
        Me.cboOrdertype = New Infragistics.Win.UltraWinEditors.UltraComboEditor
        Me.mnusetting = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.WorkingDaysScheduleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BlockEmployeeResourcesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        CType(Me.grdGroup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdCart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.buttonPanel.ClientArea.SuspendLayout()
        Me.buttonPanel.SuspendLayout()
        CType(Me.cboMember, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboMembership, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelMenu.ClientArea.SuspendLayout()
        Me.panelMenu.SuspendLayout()
        CType(Me.cboOrdertype, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnusetting.SuspendLayout()
        Me.SuspendLayout()
        '
        'grdGroup
        '
        Me.grdGroup.Location = New System.Drawing.Point(3, 30)
        Me.grdGroup.Name = "grdGroup"
        Me.grdGroup.Size = New System.Drawing.Size(203, 711)
        Me.grdGroup.TabIndex = 1
        Me.grdGroup.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'grdItem
        '
        UltraGridBand1.Header.Caption = "Item grid"
        UltraGridBand1.HeaderVisible = True
        Me.grdItem.DisplayLayout.BandsSerializer.Add(UltraGridBand1)
        Me.grdItem.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4Thick
        Me.grdItem.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False
        Me.grdItem.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.PrefixWithEmptyCell
        Me.grdItem.Location = New System.Drawing.Point(212, 169)
        Me.grdItem.Name = "grdItem"
        Me.grdItem.Size = New System.Drawing.Size(759, 283)
        Me.grdItem.TabIndex = 2
        Me.grdItem.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'grdCart
        '
        Me.grdCart.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4Thick
        Me.grdCart.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.PrefixWithEmptyCell
        Me.grdCart.Location = New System.Drawing.Point(212, 460)
        Me.grdCart.Name = "grdCart"
        Me.grdCart.Size = New System.Drawing.Size(760, 230)
        Me.grdCart.TabIndex = 3
        Me.grdCart.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'picCustomer
        '
        Me.picCustomer.BackColor = System.Drawing.Color.Transparent
        Me.picCustomer.BorderShadowColor = System.Drawing.Color.Black
        Me.picCustomer.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.picCustomer.DrawBorderShadow = True
        Me.picCustomer.Image = resources.GetObject("picCustomer.Image")
        Me.picCustomer.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.picCustomer.Location = New System.Drawing.Point(514, 26)
        Me.picCustomer.Name = "picCustomer"
        Me.picCustomer.Size = New System.Drawing.Size(108, 123)
        Me.picCustomer.TabIndex = 4
        Me.picCustomer.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'lblName
        '
        Appearance222.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblName.Appearance = Appearance222
        Me.lblName.AutoSize = True
        Me.lblName.Font = New System.Drawing.Font("Verdana", 11.0!, System.Drawing.FontStyle.Bold)
        Me.lblName.Location = New System.Drawing.Point(242, 7)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(141, 20)
        Me.lblName.TabIndex = 9
        Me.lblName.Text = "Customer Name"
        '
        'lblDoorno
        '
        Appearance345.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblDoorno.Appearance = Appearance345
        Me.lblDoorno.AutoSize = True
        Me.lblDoorno.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDoorno.Location = New System.Drawing.Point(242, 56)
        Me.lblDoorno.Name = "lblDoorno"
        Me.lblDoorno.Size = New System.Drawing.Size(75, 15)
        Me.lblDoorno.TabIndex = 10
        Me.lblDoorno.Text = "Doornumber"
        '
        'lblLandmark
        '
        Appearance223.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblLandmark.Appearance = Appearance223
        Me.lblLandmark.AutoSize = True
        Me.lblLandmark.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLandmark.Location = New System.Drawing.Point(242, 102)
        Me.lblLandmark.Name = "lblLandmark"
        Me.lblLandmark.Size = New System.Drawing.Size(61, 15)
        Me.lblLandmark.TabIndex = 11
        Me.lblLandmark.Text = "Landmark"
        '
        'lblStreet
        '
        Appearance224.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblStreet.Appearance = Appearance224
        Me.lblStreet.AutoSize = True
        Me.lblStreet.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStreet.Location = New System.Drawing.Point(242, 79)
        Me.lblStreet.Name = "lblStreet"
        Me.lblStreet.Size = New System.Drawing.Size(39, 15)
        Me.lblStreet.TabIndex = 12
        Me.lblStreet.Text = "Street"
        '
        'lblCity
        '
        Appearance347.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblCity.Appearance = Appearance347
        Me.lblCity.AutoSize = True
        Me.lblCity.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCity.Location = New System.Drawing.Point(242, 125)
        Me.lblCity.Name = "lblCity"
        Me.lblCity.Size = New System.Drawing.Size(26, 15)
        Me.lblCity.TabIndex = 13
        Me.lblCity.Text = "City"
        '
        'buttonPanel
        '
        '
        'buttonPanel.ClientArea
        '
        Me.buttonPanel.ClientArea.Controls.Add(Me.cmdEdit)
        Me.buttonPanel.ClientArea.Controls.Add(Me.UbCancel)
        Me.buttonPanel.ClientArea.Controls.Add(Me.ubSave)
        Me.buttonPanel.ClientArea.Controls.Add(Me.ubWalkin)
        Me.buttonPanel.ClientArea.Controls.Add(Me.ubMember)
        Me.buttonPanel.Location = New System.Drawing.Point(212, 712)
        Me.buttonPanel.Name = "buttonPanel"
        Me.buttonPanel.Size = New System.Drawing.Size(760, 29)
        Me.buttonPanel.TabIndex = 14
        '
        'cmdEdit
        '
        Me.cmdEdit.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista
        Me.cmdEdit.Location = New System.Drawing.Point(519, 3)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(75, 23)
        Me.cmdEdit.TabIndex = 13
        Me.cmdEdit.Text = "Edit"
        '
        'UbCancel
        '
        Me.UbCancel.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista
        Me.UbCancel.Location = New System.Drawing.Point(682, 3)
        Me.UbCancel.Name = "UbCancel"
        Me.UbCancel.Size = New System.Drawing.Size(75, 23)
        Me.UbCancel.TabIndex = 12
        Me.UbCancel.Text = "Clear"
        '
        'ubSave
        '
        Me.ubSave.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista
        Me.ubSave.Location = New System.Drawing.Point(600, 3)
        Me.ubSave.Name = "ubSave"
        Me.ubSave.Size = New System.Drawing.Size(75, 23)
        Me.ubSave.TabIndex = 11
        Me.ubSave.Text = "Save"
        '
        'ubWalkin
        '
        Me.ubWalkin.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista
        Me.ubWalkin.Location = New System.Drawing.Point(105, 3)
        Me.ubWalkin.Name = "ubWalkin"
        Me.ubWalkin.Size = New System.Drawing.Size(75, 23)
        Me.ubWalkin.TabIndex = 10
        Me.ubWalkin.Text = "Walk-In"
        '
        'ubMember
        '
        Me.ubMember.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVista
        Me.ubMember.Location = New System.Drawing.Point(3, 3)
        Me.ubMember.Name = "ubMember"
        Me.ubMember.Size = New System.Drawing.Size(91, 23)
        Me.ubMember.TabIndex = 9
        Me.ubMember.Text = "Customer list"
        '
        'lblPhone
        '
        Appearance346.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblPhone.Appearance = Appearance346
        Me.lblPhone.AutoSize = True
        Me.lblPhone.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPhone.Location = New System.Drawing.Point(242, 35)
        Me.lblPhone.Name = "lblPhone"
        Me.lblPhone.Size = New System.Drawing.Size(44, 15)
        Me.lblPhone.TabIndex = 15
        Me.lblPhone.Text = "Phone"
        '
        'lblPhoneimage
        '
        Appearance348.ForeColor = System.Drawing.Color.Gainsboro
        Me.lblPhoneimage.Appearance = Appearance348
        Me.lblPhoneimage.AutoSize = True
        Me.lblPhoneimage.Font = New System.Drawing.Font("Wingdings", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(2, Byte))
        Me.lblPhoneimage.Location = New System.Drawing.Point(216, 30)
        Me.lblPhoneimage.Name = "lblPhoneimage"
        Me.lblPhoneimage.Size = New System.Drawing.Size(31, 26)
        Me.lblPhoneimage.TabIndex = 16
        Me.lblPhoneimage.Text = "("
        '
        'cboMember
        '
        Me.cboMember.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.cboMember.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.cboMember.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMember.Location = New System.Drawing.Point(637, 124)
        Me.cboMember.Name = "cboMember"
        Me.cboMember.ReadOnly = True
        Me.cboMember.Size = New System.Drawing.Size(237, 25)
        Me.cboMember.TabIndex = 17
        '
        'cboMembership
        '
        Me.cboMembership.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.cboMembership.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.cboMembership.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cboMembership.Location = New System.Drawing.Point(637, 77)
        Me.cboMembership.Name = "cboMembership"
        Me.cboMembership.ReadOnly = True
        Me.cboMembership.Size = New System.Drawing.Size(237, 25)
        Me.cboMembership.TabIndex = 18
        '
        'lblmemberfamily
        '
        Appearance350.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblmemberfamily.Appearance = Appearance350
        Me.lblmemberfamily.AutoSize = True
        Me.lblmemberfamily.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmemberfamily.Location = New System.Drawing.Point(637, 108)
        Me.lblmemberfamily.Name = "lblmemberfamily"
        Me.lblmemberfamily.Size = New System.Drawing.Size(115, 15)
        Me.lblmemberfamily.TabIndex = 19
        Me.lblmemberfamily.Text = "Member (attendee)"
        '
        'lblMembership
        '
        Appearance349.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblMembership.Appearance = Appearance349
        Me.lblMembership.AutoSize = True
        Me.lblMembership.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMembership.Location = New System.Drawing.Point(637, 56)
        Me.lblMembership.Name = "lblMembership"
        Me.lblMembership.Size = New System.Drawing.Size(73, 15)
        Me.lblMembership.TabIndex = 20
        Me.lblMembership.Text = "Membership"
        '
        'panelMenu
        '
        '
        'panelMenu.ClientArea
        '
        Me.panelMenu.ClientArea.Controls.Add(Me.picStatus)
        Me.panelMenu.ClientArea.Controls.Add(Me.picAppointments)
        Me.panelMenu.ClientArea.Controls.Add(Me.picSettings)
        Me.panelMenu.Location = New System.Drawing.Point(773, 3)
        Me.panelMenu.Name = "panelMenu"
        Me.panelMenu.Size = New System.Drawing.Size(143, 51)
        Me.panelMenu.TabIndex = 23
        '
        'picStatus
        '
        Appearance94.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picStatus.Appearance = Appearance94
        Me.picStatus.AutoSize = True
        Me.picStatus.BackColor = System.Drawing.Color.Transparent
        Me.picStatus.BorderShadowColor = System.Drawing.Color.Transparent
        Me.picStatus.BorderShadowDepth = CType(0, Byte)
        Me.picStatus.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.picStatus.DrawBorderShadow = True
        Me.picStatus.Image = resources.GetObject("picStatus.Image")
        Me.picStatus.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.picStatus.Location = New System.Drawing.Point(0, 0)
        Me.picStatus.Margin = New System.Windows.Forms.Padding(0)
        Me.picStatus.Name = "picStatus"
        Me.picStatus.Size = New System.Drawing.Size(48, 48)
        Me.picStatus.TabIndex = 27
        UltraTool4.Enabled = Infragistics.Win.DefaultableBoolean.True
        UltraTool4.ToolTipTitle = "Appointment status"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.picStatus, UltraTool4)
        Me.picStatus.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'picAppointments
        '
        Appearance95.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picAppointments.Appearance = Appearance95
        Me.picAppointments.AutoSize = True
        Me.picAppointments.BackColor = System.Drawing.Color.Transparent
        Me.picAppointments.BorderShadowColor = System.Drawing.Color.Transparent
        Me.picAppointments.BorderShadowDepth = CType(0, Byte)
        Me.picAppointments.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.picAppointments.DrawBorderShadow = True
        Me.picAppointments.Image = resources.GetObject("picAppointments.Image")
        Me.picAppointments.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.picAppointments.Location = New System.Drawing.Point(48, 0)
        Me.picAppointments.Margin = New System.Windows.Forms.Padding(0)
        Me.picAppointments.Name = "picAppointments"
        Me.picAppointments.Size = New System.Drawing.Size(48, 48)
        Me.picAppointments.TabIndex = 26
        UltraTool3.Enabled = Infragistics.Win.DefaultableBoolean.True
        UltraTool3.ToolTipTitle = "Appointments history"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.picAppointments, UltraTool3)
        Me.picAppointments.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'picSettings
        '
        Appearance1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picSettings.Appearance = Appearance1
        Me.picSettings.AutoSize = True
        Me.picSettings.BackColor = System.Drawing.Color.Transparent
        Me.picSettings.BorderShadowColor = System.Drawing.Color.Transparent
        Me.picSettings.BorderStyle = Infragistics.Win.UIElementBorderStyle.None
        Me.picSettings.DrawBorderShadow = True
        Me.picSettings.Image = resources.GetObject("picSettings.Image")
        Me.picSettings.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.picSettings.Location = New System.Drawing.Point(96, 0)
        Me.picSettings.Margin = New System.Windows.Forms.Padding(0)
        Me.picSettings.Name = "picSettings"
        Me.picSettings.Size = New System.Drawing.Size(53, 53)
        Me.picSettings.TabIndex = 25
        UltraTool1.Enabled = Infragistics.Win.DefaultableBoolean.True
        UltraTool1.ToolTipTitle = "Settings"
        Me.UltraToolTipManager1.SetUltraToolTip(Me.picSettings, UltraTool1)
        Me.picSettings.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'UltraToolTipManager1
        '
        Me.UltraToolTipManager1.ContainingControl = Me
        '
        'lblBalance
        '
        Appearance93.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Appearance93.BackColor2 = System.Drawing.Color.Transparent
        Appearance93.BackGradientStyle = Infragistics.Win.GradientStyle.VerticalWithTransparent
        Appearance93.BorderColor = System.Drawing.Color.DimGray
        Appearance93.TextVAlignAsString = "Middle"
        Me.lblBalance.Appearance = Appearance93
        Me.lblBalance.BorderStyleOuter = Infragistics.Win.UIElementBorderStyle.Raised
        Me.lblBalance.Location = New System.Drawing.Point(880, 124)
        Me.lblBalance.Name = "lblBalance"
        Me.lblBalance.Size = New System.Drawing.Size(129, 25)
        Me.lblBalance.TabIndex = 24
        Me.lblBalance.Text = "balance"
        '
        'lblbalcaption
        '
        Appearance2.ForeColor = System.Drawing.Color.MediumBlue
        Me.lblbalcaption.Appearance = Appearance2
        Me.lblbalcaption.AutoSize = True
        Me.lblbalcaption.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblbalcaption.Location = New System.Drawing.Point(878, 108)
        Me.lblbalcaption.Name = "lblbalcaption"
        Me.lblbalcaption.Size = New System.Drawing.Size(96, 15)
        Me.lblbalcaption.TabIndex = 25
        Me.lblbalcaption.Text = "Balance amount"
        '
        'cboOrdertype
        '
        Me.cboOrdertype.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.Office2007
        Me.cboOrdertype.DropDownStyle = Infragistics.Win.DropDownStyle.DropDown
        Me.cboOrdertype.Location = New System.Drawing.Point(3, 3)
        Me.cboOrdertype.Name = "cboOrdertype"
        Me.cboOrdertype.Size = New System.Drawing.Size(203, 21)
        Me.cboOrdertype.TabIndex = 26
        '
        'mnusetting
        '
        Me.mnusetting.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WorkingDaysScheduleToolStripMenuItem, Me.BlockEmployeeResourcesToolStripMenuItem})
        Me.mnusetting.Name = "mnusetting"
        Me.mnusetting.Size = New System.Drawing.Size(215, 48)
        '
        'WorkingDaysScheduleToolStripMenuItem
        '
        Me.WorkingDaysScheduleToolStripMenuItem.Name = "WorkingDaysScheduleToolStripMenuItem"
        Me.WorkingDaysScheduleToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.WorkingDaysScheduleToolStripMenuItem.Text = "Working days schedule"
        '
        'BlockEmployeeResourcesToolStripMenuItem
        '
        Me.BlockEmployeeResourcesToolStripMenuItem.Name = "BlockEmployeeResourcesToolStripMenuItem"
        Me.BlockEmployeeResourcesToolStripMenuItem.Size = New System.Drawing.Size(214, 22)
        Me.BlockEmployeeResourcesToolStripMenuItem.Text = "Block Employee & Resources"
        '
        'frmTicket
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(1028, 753)
        Me.Controls.Add(Me.cboOrdertype)
        Me.Controls.Add(Me.cboMember)
        Me.Controls.Add(Me.lblmemberfamily)
        Me.Controls.Add(Me.cboMembership)
        Me.Controls.Add(Me.lblMembership)
        Me.Controls.Add(Me.lblbalcaption)
        Me.Controls.Add(Me.lblBalance)
        Me.Controls.Add(Me.panelMenu)
        Me.Controls.Add(Me.lblPhone)
        Me.Controls.Add(Me.buttonPanel)
        Me.Controls.Add(Me.lblCity)
        Me.Controls.Add(Me.lblStreet)
        Me.Controls.Add(Me.lblLandmark)
        Me.Controls.Add(Me.lblDoorno)
        Me.Controls.Add(Me.lblName)
        Me.Controls.Add(Me.picCustomer)
        Me.Controls.Add(Me.grdCart)
        Me.Controls.Add(Me.grdItem)
        Me.Controls.Add(Me.grdGroup)
        Me.Controls.Add(Me.lblPhoneimage)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmTicket"
        Me.Text = "AlreLin Appointments"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.grdGroup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdCart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.buttonPanel.ClientArea.ResumeLayout(False)
        Me.buttonPanel.ResumeLayout(False)
        CType(Me.cboMember, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboMembership, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelMenu.ClientArea.ResumeLayout(False)
        Me.panelMenu.ClientArea.PerformLayout()
        Me.panelMenu.ResumeLayout(False)
        CType(Me.cboOrdertype, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnusetting.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grdGroup As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents grdItem As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents grdCart As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents picCustomer As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents lblName As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblDoorno As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblLandmark As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblStreet As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblCity As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents buttonPanel As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents UbCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ubSave As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ubWalkin As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ubMember As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblPhone As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblPhoneimage As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents cboMember As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cboMembership As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents lblmemberfamily As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblMembership As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents panelMenu As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents picAppointments As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents picSettings As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
    Friend WithEvents picStatus As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents lblBalance As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents lblbalcaption As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents cboOrdertype As Infragistics.Win.UltraWinEditors.UltraComboEditor
    Friend WithEvents cmdEdit As Infragistics.Win.Misc.UltraButton
    Friend WithEvents mnusetting As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents WorkingDaysScheduleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BlockEmployeeResourcesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
