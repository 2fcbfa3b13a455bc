<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmlog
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
        Dim Appearance8 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmlog))
        Me.Pancontainer = New Infragistics.Win.Misc.UltraPanel()
        Me.panGrid = New Infragistics.Win.Misc.UltraPanel()
        Me.GrdLog = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.Pancontainer.ClientArea.SuspendLayout()
        Me.Pancontainer.SuspendLayout()
        Me.panGrid.ClientArea.SuspendLayout()
        Me.panGrid.SuspendLayout()
        CType(Me.GrdLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Pancontainer
        '
        '
        'Pancontainer.ClientArea
        '
        Me.Pancontainer.ClientArea.Controls.Add(Me.panGrid)
        Me.Pancontainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Pancontainer.Location = New System.Drawing.Point(0, 0)
        Me.Pancontainer.Name = "Pancontainer"
        Me.Pancontainer.Size = New System.Drawing.Size(727, 333)
        Me.Pancontainer.TabIndex = 2
        '
        'panGrid
        '
        '
        'panGrid.ClientArea
        '
        Me.panGrid.ClientArea.Controls.Add(Me.GrdLog)
        Me.panGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panGrid.Location = New System.Drawing.Point(0, 0)
        Me.panGrid.Name = "panGrid"
        Me.panGrid.Size = New System.Drawing.Size(727, 333)
        Me.panGrid.TabIndex = 3
        '
        'GrdLog
        '
        Appearance8.BackColor = System.Drawing.SystemColors.Window
        Appearance8.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.GrdLog.DisplayLayout.Appearance = Appearance8
        Me.GrdLog.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.GrdLog.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance1.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance1.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance1.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdLog.DisplayLayout.GroupByBox.Appearance = Appearance1
        Appearance9.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdLog.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance9
        Me.GrdLog.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance10.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance10.BackColor2 = System.Drawing.SystemColors.Control
        Appearance10.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance10.ForeColor = System.Drawing.SystemColors.GrayText
        Me.GrdLog.DisplayLayout.GroupByBox.PromptAppearance = Appearance10
        Me.GrdLog.DisplayLayout.MaxColScrollRegions = 1
        Me.GrdLog.DisplayLayout.MaxRowScrollRegions = 1
        Appearance13.BackColor = System.Drawing.SystemColors.Window
        Appearance13.ForeColor = System.Drawing.SystemColors.ControlText
        Me.GrdLog.DisplayLayout.Override.ActiveCellAppearance = Appearance13
        Appearance5.BackColor = System.Drawing.SystemColors.Highlight
        Appearance5.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.GrdLog.DisplayLayout.Override.ActiveRowAppearance = Appearance5
        Me.GrdLog.DisplayLayout.Bands(0).Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Solid
        Me.GrdLog.DisplayLayout.Bands(0).Override.RowSpacingAfter = 5
        Me.GrdLog.DisplayLayout.Bands(0).Override.RowSpacingAfter = 5
        Me.GrdLog.DisplayLayout.Bands(0).Override.DefaultRowHeight = 25
        Appearance6.BackColor = System.Drawing.SystemColors.Window
        Me.GrdLog.DisplayLayout.Override.CardAreaAppearance = Appearance6
        Appearance7.BorderColor = System.Drawing.Color.Silver
        Appearance7.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.GrdLog.DisplayLayout.Override.CellAppearance = Appearance7
        Me.GrdLog.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.EditAndSelectText
        Me.GrdLog.DisplayLayout.Override.CellPadding = 0
        Appearance11.BackColor = System.Drawing.SystemColors.Control
        Appearance11.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance11.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance11.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance11.BorderColor = System.Drawing.SystemColors.Window
        Me.GrdLog.DisplayLayout.Override.GroupByRowAppearance = Appearance11
        Appearance12.TextHAlignAsString = "Left"
        Me.GrdLog.DisplayLayout.Override.HeaderAppearance = Appearance12
        Me.GrdLog.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
        Me.GrdLog.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance2.BackColor = System.Drawing.SystemColors.Window
        Appearance2.BorderColor = System.Drawing.Color.Black
        Me.GrdLog.DisplayLayout.Override.RowAppearance = Appearance2
        Me.GrdLog.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance3.BackColor = System.Drawing.SystemColors.ControlLight
        Me.GrdLog.DisplayLayout.Override.TemplateAddRowAppearance = Appearance3
        Me.GrdLog.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.GrdLog.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.GrdLog.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.GrdLog.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GrdLog.Location = New System.Drawing.Point(0, 0)
        Me.GrdLog.Name = "GrdLog"
        Me.GrdLog.Size = New System.Drawing.Size(727, 333)
        Me.GrdLog.TabIndex = 0
        '
        'frmlog
        '
        Me.AutoScroll = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 600)
        Me.Controls.Add(Me.Pancontainer)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmlog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = objAP.pAPP_CompanyName & " Database Backup Log"
        Me.Pancontainer.ClientArea.ResumeLayout(False)
        Me.Pancontainer.ResumeLayout(False)
        Me.panGrid.ClientArea.ResumeLayout(False)
        Me.panGrid.ResumeLayout(False)
        CType(Me.GrdLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Pancontainer As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents panGrid As Infragistics.Win.Misc.UltraPanel
    Friend WithEvents GrdLog As Infragistics.Win.UltraWinGrid.UltraGrid
End Class
