<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAppointmentStatus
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
        Dim Appearance90 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance91 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance92 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Me.grdHdr = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.fltr_Date = New Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
        Me.cmdGo = New Infragistics.Win.Misc.UltraButton
        Me.grdDetails = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.udPerformed = New Infragistics.Win.UltraWinGrid.UltraDropDown
        Me.udStatus = New Infragistics.Win.UltraWinGrid.UltraDropDown
        Me.cmdPrintTicket = New Infragistics.Win.Misc.UltraButton
        Me.lblTicketdetails = New Infragistics.Win.Misc.UltraLabel
        CType(Me.grdHdr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fltr_Date, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdDetails, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udPerformed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.udStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdHdr
        '
        Me.grdHdr.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4Thick
        Me.grdHdr.DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
        Me.grdHdr.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.HideRowSelector
        Me.grdHdr.DisplayLayout.MaxColScrollRegions = 1
        Me.grdHdr.DisplayLayout.MaxRowScrollRegions = 1
        Me.grdHdr.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[True]
        Me.grdHdr.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        Me.grdHdr.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdHdr.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.grdHdr.Location = New System.Drawing.Point(2, 62)
        Me.grdHdr.Name = "grdHdr"
        Me.grdHdr.Size = New System.Drawing.Size(795, 202)
        Me.grdHdr.TabIndex = 5
        Me.grdHdr.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'fltr_Date
        '
        Me.fltr_Date.DisplayStyle = Infragistics.Win.EmbeddableElementDisplayStyle.WindowsVista
        Me.fltr_Date.Location = New System.Drawing.Point(12, 35)
        Me.fltr_Date.Name = "fltr_Date"
        Me.fltr_Date.Size = New System.Drawing.Size(141, 21)
        Me.fltr_Date.TabIndex = 6
        '
        'cmdGo
        '
        Me.cmdGo.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        Me.cmdGo.Location = New System.Drawing.Point(159, 33)
        Me.cmdGo.Name = "cmdGo"
        Me.cmdGo.Size = New System.Drawing.Size(31, 23)
        Me.cmdGo.TabIndex = 7
        Me.cmdGo.Text = "&Go"
        '
        'grdDetails
        '
        Me.grdDetails.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4Thick
        Me.grdDetails.DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
        Me.grdDetails.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.HideRowSelector
        Me.grdDetails.DisplayLayout.MaxColScrollRegions = 1
        Me.grdDetails.DisplayLayout.MaxRowScrollRegions = 1
        Me.grdDetails.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[True]
        Me.grdDetails.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        Me.grdDetails.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdDetails.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.grdDetails.Location = New System.Drawing.Point(2, 324)
        Me.grdDetails.Name = "grdDetails"
        Me.grdDetails.Size = New System.Drawing.Size(795, 202)
        Me.grdDetails.TabIndex = 8
        Me.grdDetails.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'udPerformed
        '
        Appearance90.BackColor = System.Drawing.Color.White
        Me.udPerformed.DisplayLayout.Appearance = Appearance90
        Me.udPerformed.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
        Appearance22.BackColor = System.Drawing.Color.Transparent
        Me.udPerformed.DisplayLayout.Override.CardAreaAppearance = Appearance22
        Me.udPerformed.DisplayLayout.Override.CellPadding = 3
        Appearance3.TextHAlignAsString = "Left"
        Me.udPerformed.DisplayLayout.Override.HeaderAppearance = Appearance3
        Appearance4.BorderColor = System.Drawing.Color.LightGray
        Appearance4.TextVAlignAsString = "Middle"
        Me.udPerformed.DisplayLayout.Override.RowAppearance = Appearance4
        Me.udPerformed.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance91.BackColor = System.Drawing.Color.LightSteelBlue
        Appearance91.BorderColor = System.Drawing.Color.Black
        Appearance91.ForeColor = System.Drawing.Color.Black
        Me.udPerformed.DisplayLayout.Override.SelectedRowAppearance = Appearance91
        Me.udPerformed.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.None
        Me.udPerformed.Location = New System.Drawing.Point(213, 12)
        Me.udPerformed.Name = "udPerformed"
        Me.udPerformed.Size = New System.Drawing.Size(424, 80)
        Me.udPerformed.TabIndex = 9
        Me.udPerformed.Text = "UltraDropDown1"
        Me.udPerformed.Visible = False
        '
        'udStatus
        '
        Appearance1.BackColor = System.Drawing.Color.White
        Me.udStatus.DisplayLayout.Appearance = Appearance1
        Me.udStatus.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
        Appearance2.BackColor = System.Drawing.Color.Transparent
        Me.udStatus.DisplayLayout.Override.CardAreaAppearance = Appearance2
        Me.udStatus.DisplayLayout.Override.CellPadding = 3
        Appearance5.TextHAlignAsString = "Left"
        Me.udStatus.DisplayLayout.Override.HeaderAppearance = Appearance5
        Appearance6.BorderColor = System.Drawing.Color.LightGray
        Appearance6.TextVAlignAsString = "Middle"
        Me.udStatus.DisplayLayout.Override.RowAppearance = Appearance6
        Me.udStatus.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance92.BackColor = System.Drawing.Color.LightSteelBlue
        Appearance92.BorderColor = System.Drawing.Color.Black
        Appearance92.ForeColor = System.Drawing.Color.Black
        Me.udStatus.DisplayLayout.Override.SelectedRowAppearance = Appearance92
        Me.udStatus.DisplayLayout.RowConnectorStyle = Infragistics.Win.UltraWinGrid.RowConnectorStyle.None
        Me.udStatus.Location = New System.Drawing.Point(188, 229)
        Me.udStatus.Name = "udStatus"
        Me.udStatus.Size = New System.Drawing.Size(424, 80)
        Me.udStatus.TabIndex = 10
        Me.udStatus.Text = "UltraDropDown1"
        Me.udStatus.Visible = False
        '
        'cmdPrintTicket
        '
        Me.cmdPrintTicket.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsVistaButton
        Me.cmdPrintTicket.Location = New System.Drawing.Point(704, 33)
        Me.cmdPrintTicket.Name = "cmdPrintTicket"
        Me.cmdPrintTicket.Size = New System.Drawing.Size(84, 23)
        Me.cmdPrintTicket.TabIndex = 11
        Me.cmdPrintTicket.Text = "&Print Ticket"
        '
        'lblTicketdetails
        '
        Me.lblTicketdetails.AutoSize = True
        Me.lblTicketdetails.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold)
        Me.lblTicketdetails.Location = New System.Drawing.Point(6, 286)
        Me.lblTicketdetails.Name = "lblTicketdetails"
        Me.lblTicketdetails.Size = New System.Drawing.Size(8, 15)
        Me.lblTicketdetails.TabIndex = 12
        Me.lblTicketdetails.Text = "."
        '
        'frmAppointmentStatus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(800, 538)
        Me.Controls.Add(Me.lblTicketdetails)
        Me.Controls.Add(Me.cmdPrintTicket)
        Me.Controls.Add(Me.udStatus)
        Me.Controls.Add(Me.udPerformed)
        Me.Controls.Add(Me.grdDetails)
        Me.Controls.Add(Me.cmdGo)
        Me.Controls.Add(Me.fltr_Date)
        Me.Controls.Add(Me.grdHdr)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAppointmentStatus"
        Me.Text = "Appointment status"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        CType(Me.grdHdr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fltr_Date, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdDetails, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udPerformed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.udStatus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grdHdr As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents fltr_Date As Infragistics.Win.UltraWinEditors.UltraDateTimeEditor
    Friend WithEvents cmdGo As Infragistics.Win.Misc.UltraButton
    Friend WithEvents grdDetails As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents udPerformed As Infragistics.Win.UltraWinGrid.UltraDropDown
    Friend WithEvents udStatus As Infragistics.Win.UltraWinGrid.UltraDropDown
    Friend WithEvents cmdPrintTicket As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lblTicketdetails As Infragistics.Win.Misc.UltraLabel
End Class
