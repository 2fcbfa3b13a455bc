<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRestore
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
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmRestore))
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim CaptionAppearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.PanContainer = New Infragistics.Win.Misc.UltraPanel
        Me.lblstatusmsg = New Infragistics.Win.Misc.UltraLabel
        Me.UltraPictureBox1 = New Infragistics.Win.UltraWinEditors.UltraPictureBox
        Me.BtnBrowse = New Infragistics.Win.Misc.UltraButton
        Me.lblmsg = New Infragistics.Win.Misc.UltraLabel
        Me.ChkConfirm = New Infragistics.Win.UltraWinEditors.UltraCheckEditor
        Me.BtnClear = New Infragistics.Win.Misc.UltraButton
        Me.BtnBrowseOLd = New Infragistics.Win.Misc.UltraButton
        Me.BtnCancel = New Infragistics.Win.Misc.UltraButton
        Me.btnRestore = New Infragistics.Win.Misc.UltraButton
        Me.PanGrdContainer = New Infragistics.Win.Misc.UltraPanel
        Me.GrdDb = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.PanContainer.ClientArea.SuspendLayout()
        Me.PanContainer.SuspendLayout()
        CType(Me.ChkConfirm, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanGrdContainer.ClientArea.SuspendLayout()
        Me.PanGrdContainer.SuspendLayout()
        CType(Me.GrdDb, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanContainer
        '
        Appearance19.BackColor = System.Drawing.Color.White
        Me.PanContainer.Appearance = Appearance19
        '
        'PanContainer.ClientArea
        '
        Me.PanContainer.ClientArea.Controls.Add(Me.lblstatusmsg)
        Me.PanContainer.ClientArea.Controls.Add(Me.UltraPictureBox1)
        Me.PanContainer.ClientArea.Controls.Add(Me.BtnBrowse)
        Me.PanContainer.ClientArea.Controls.Add(Me.lblmsg)
        Me.PanContainer.ClientArea.Controls.Add(Me.ChkConfirm)
        Me.PanContainer.ClientArea.Controls.Add(Me.BtnClear)
        Me.PanContainer.ClientArea.Controls.Add(Me.BtnBrowseOLd)
        Me.PanContainer.ClientArea.Controls.Add(Me.BtnCancel)
        Me.PanContainer.ClientArea.Controls.Add(Me.btnRestore)
        Me.PanContainer.ClientArea.Controls.Add(Me.PanGrdContainer)
        Me.PanContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanContainer.Location = New System.Drawing.Point(0, 0)
        Me.PanContainer.Name = "PanContainer"
        Me.PanContainer.Size = New System.Drawing.Size(779, 345)
        Me.PanContainer.TabIndex = 0
        '
        'lblstatusmsg
        '
        Me.lblstatusmsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Appearance5.FontData.SizeInPoints = 9.0!
        Appearance5.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblstatusmsg.Appearance = Appearance5
        Me.lblstatusmsg.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblstatusmsg.Location = New System.Drawing.Point(281, 316)
        Me.lblstatusmsg.Name = "lblstatusmsg"
        Me.lblstatusmsg.Size = New System.Drawing.Size(326, 19)
        Me.lblstatusmsg.TabIndex = 34
        '
        'UltraPictureBox1
        '
        Me.UltraPictureBox1.BorderShadowColor = System.Drawing.Color.Empty
        Me.UltraPictureBox1.Image = CType(resources.GetObject("UltraPictureBox1.Image"), Object)
        Me.UltraPictureBox1.Location = New System.Drawing.Point(5, 222)
        Me.UltraPictureBox1.Name = "UltraPictureBox1"
        Me.UltraPictureBox1.Size = New System.Drawing.Size(67, 60)
        Me.UltraPictureBox1.TabIndex = 33
        Me.UltraPictureBox1.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'BtnBrowse
        '
        Me.BtnBrowse.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnBrowse.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.BtnBrowse.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBrowse.Location = New System.Drawing.Point(85, 313)
        Me.BtnBrowse.Name = "BtnBrowse"
        Me.BtnBrowse.Size = New System.Drawing.Size(190, 23)
        Me.BtnBrowse.TabIndex = 32
        Me.BtnBrowse.Text = "&Browse backup set folder"
        Me.BtnBrowse.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'lblmsg
        '
        Me.lblmsg.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Appearance6.FontData.SizeInPoints = 9.0!
        Appearance6.ForeColor = System.Drawing.SystemColors.Desktop
        Me.lblmsg.Appearance = Appearance6
        Me.lblmsg.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblmsg.Location = New System.Drawing.Point(74, 222)
        Me.lblmsg.Name = "lblmsg"
        Me.lblmsg.Size = New System.Drawing.Size(700, 62)
        Me.lblmsg.TabIndex = 31
        Me.lblmsg.Text = resources.GetString("lblmsg.Text")
        '
        'ChkConfirm
        '
        Me.ChkConfirm.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Appearance1.FontData.BoldAsString = "True"
        Appearance1.FontData.Name = "Verdana"
        Appearance1.FontData.SizeInPoints = 9.0!
        Appearance1.ForeColor = System.Drawing.SystemColors.Desktop
        Appearance1.ForeColorDisabled = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.ChkConfirm.Appearance = Appearance1
        Me.ChkConfirm.AutoSize = True
        Me.ChkConfirm.Location = New System.Drawing.Point(74, 285)
        Me.ChkConfirm.Name = "ChkConfirm"
        Me.ChkConfirm.Size = New System.Drawing.Size(549, 20)
        Me.ChkConfirm.TabIndex = 30
        Me.ChkConfirm.Text = "I read all above precautions and agree to database restore. Please proceed,"
        Me.ChkConfirm.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'BtnClear
        '
        Me.BtnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnClear.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.BtnClear.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnClear.Location = New System.Drawing.Point(4, 313)
        Me.BtnClear.Name = "BtnClear"
        Me.BtnClear.Size = New System.Drawing.Size(75, 23)
        Me.BtnClear.TabIndex = 29
        Me.BtnClear.Text = "&Clear"
        Me.BtnClear.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'BtnBrowseOLd
        '
        Me.BtnBrowseOLd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnBrowseOLd.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.BtnBrowseOLd.Enabled = False
        Me.BtnBrowseOLd.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnBrowseOLd.Location = New System.Drawing.Point(289, 349)
        Me.BtnBrowseOLd.Name = "BtnBrowseOLd"
        Me.BtnBrowseOLd.Size = New System.Drawing.Size(85, 23)
        Me.BtnBrowseOLd.TabIndex = 28
        Me.BtnBrowseOLd.Text = "&Browse"
        '
        'BtnCancel
        '
        Me.BtnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BtnCancel.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.BtnCancel.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCancel.Location = New System.Drawing.Point(695, 313)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 27
        Me.BtnCancel.Text = "&Exit"
        Me.BtnCancel.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'btnRestore
        '
        Me.btnRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRestore.ButtonStyle = CType(20, Infragistics.Win.UIElementButtonStyle)
        Me.btnRestore.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRestore.Location = New System.Drawing.Point(614, 313)
        Me.btnRestore.Name = "btnRestore"
        Me.btnRestore.Size = New System.Drawing.Size(75, 23)
        Me.btnRestore.TabIndex = 26
        Me.btnRestore.Text = "&Restore"
        Me.btnRestore.UseFlatMode = Infragistics.Win.DefaultableBoolean.[False]
        '
        'PanGrdContainer
        '
        '
        'PanGrdContainer.ClientArea
        '
        Me.PanGrdContainer.ClientArea.Controls.Add(Me.GrdDb)
        Me.PanGrdContainer.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanGrdContainer.Location = New System.Drawing.Point(0, 0)
        Me.PanGrdContainer.Name = "PanGrdContainer"
        Me.PanGrdContainer.Size = New System.Drawing.Size(779, 218)
        Me.PanGrdContainer.TabIndex = 1
        '
        'GrdDb
        '
        Me.GrdDb.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.GrdDb.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        CaptionAppearance5.BackColor = System.Drawing.SystemColors.ActiveBorder
        CaptionAppearance5.BackColor2 = System.Drawing.SystemColors.ControlDark
        CaptionAppearance5.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        CaptionAppearance5.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdDb.DisplayLayout.GroupByBox.Appearance = CaptionAppearance5
        CaptionAppearance6.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdDb.DisplayLayout.GroupByBox.BandLabelAppearance = CaptionAppearance6
        Me.GrdDb.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        CaptionAppearance1.BackColor = System.Drawing.SystemColors.ControlLightLight
        CaptionAppearance1.BackColor2 = System.Drawing.SystemColors.Control
        CaptionAppearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        CaptionAppearance1.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdDb.DisplayLayout.GroupByBox.PromptAppearance = CaptionAppearance1
        Me.GrdDb.DisplayLayout.MaxColScrollRegions = 1
        Me.GrdDb.DisplayLayout.MaxRowScrollRegions = 1
        CaptionAppearance13.BackColor = System.Drawing.SystemColors.Window
        CaptionAppearance13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrdDb.DisplayLayout.Override.ActiveCellAppearance = CaptionAppearance13
        CaptionAppearance3.BackColor = System.Drawing.SystemColors.Highlight
        CaptionAppearance3.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.GrdDb.DisplayLayout.Override.ActiveRowAppearance = CaptionAppearance3
        Me.GrdDb.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.GrdDb.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        CaptionAppearance9.BackColor = System.Drawing.SystemColors.Window
        Me.GrdDb.DisplayLayout.Override.CardAreaAppearance = CaptionAppearance9
        CaptionAppearance7.BorderColor = System.Drawing.Color.Silver
        CaptionAppearance7.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.GrdDb.DisplayLayout.Override.CellAppearance = CaptionAppearance7
        Me.GrdDb.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.GrdDb.DisplayLayout.Override.CellPadding = 0
        CaptionAppearance12.BackColor = System.Drawing.SystemColors.Control
        CaptionAppearance12.BackColor2 = System.Drawing.SystemColors.ControlDark
        CaptionAppearance12.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        CaptionAppearance12.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        CaptionAppearance12.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdDb.DisplayLayout.Override.GroupByRowAppearance = CaptionAppearance12
        CaptionAppearance4.TextHAlignAsString = "Left"
        Me.GrdDb.DisplayLayout.Override.HeaderAppearance = CaptionAppearance4
        Me.GrdDb.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.GrdDb.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        CaptionAppearance10.BackColor = System.Drawing.SystemColors.Window
        CaptionAppearance10.BorderColor = System.Drawing.Color.Silver
        Me.GrdDb.DisplayLayout.Override.RowAppearance = CaptionAppearance10
        Me.GrdDb.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        CaptionAppearance8.BackColor = System.Drawing.SystemColors.ControlLight
        Me.GrdDb.DisplayLayout.Override.TemplateAddRowAppearance = CaptionAppearance8
        Me.GrdDb.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.GrdDb.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.GrdDb.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.GrdDb.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrdDb.Location = New System.Drawing.Point(0, 0)
        Me.GrdDb.Name = "GrdDb"
        Me.GrdDb.Size = New System.Drawing.Size(779, 218)
        Me.GrdDb.TabIndex = 1
        Me.GrdDb.Text = "UltraGrid1"
        Me.GrdDb.UseAppStyling = False
        Me.GrdDb.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        Me.GrdDb.UseOsThemes = Infragistics.Win.DefaultableBoolean.[False]
        '
        'FrmRestore
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(779, 345)
        Me.ControlBox = False
        Me.Controls.Add(Me.PanContainer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmRestore"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Restore Database Backup "
        Me.TopMost = True
        Me.PanContainer.ClientArea.ResumeLayout(False)
        Me.PanContainer.ClientArea.PerformLayout()
        Me.PanContainer.ResumeLayout(False)
        CType(Me.ChkConfirm, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanGrdContainer.ClientArea.ResumeLayout(False)
        Me.PanGrdContainer.ResumeLayout(False)
        CType(Me.GrdDb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanContainer As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents PanGrdContainer As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents GrdDb As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents BtnCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents btnRestore As Infragistics.Win.Misc.UltraButton
    Friend WithEvents BtnBrowseOLd As Infragistics.Win.Misc.UltraButton
    Friend WithEvents BtnClear As Infragistics.Win.Misc.UltraButton
    Friend WithEvents ChkConfirm As Infragistics.Win.UltraWinEditors.UltraCheckEditor
    Friend WithEvents lblmsg As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents BtnBrowse As Infragistics.Win.Misc.UltraButton
    Friend WithEvents UltraPictureBox1 As Infragistics.Win.UltraWinEditors.UltraPictureBox
    Friend WithEvents lblstatusmsg As Infragistics.Win.Misc.UltraLabel
End Class
