<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmmultiSelect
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
    Friend WithEvents grdSeaarch As Infragistics.Win.UltraWinGrid.UltraGrid

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grdSeaarch = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.cmdOK = New Infragistics.Win.Misc.UltraButton()
        CType(Me.grdSeaarch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdSeaarch
        '
        Me.grdSeaarch.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Rounded4Thick
        Me.grdSeaarch.DisplayLayout.EmptyRowSettings.ShowEmptyRows = True
        Me.grdSeaarch.DisplayLayout.EmptyRowSettings.Style = Infragistics.Win.UltraWinGrid.EmptyRowStyle.HideRowSelector
        Me.grdSeaarch.DisplayLayout.MaxColScrollRegions = 1
        Me.grdSeaarch.DisplayLayout.MaxRowScrollRegions = 1
        Me.grdSeaarch.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[True]
        Me.grdSeaarch.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        Me.grdSeaarch.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.grdSeaarch.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.grdSeaarch.Location = New System.Drawing.Point(0, 0)
        Me.grdSeaarch.Name = "grdSeaarch"
        Me.grdSeaarch.Size = New System.Drawing.Size(460, 470)
        Me.grdSeaarch.TabIndex = 5
        Me.grdSeaarch.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'cmdOK
        '
        Me.cmdOK.ButtonStyle = Infragistics.Win.UIElementButtonStyle.WindowsXPCommandButton
        Me.cmdOK.Location = New System.Drawing.Point(380, 476)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(80, 29)
        Me.cmdOK.TabIndex = 6
        Me.cmdOK.Text = "&Ok"
        '
        'frmmultiSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(461, 509)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.grdSeaarch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmmultiSelect"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "Services"
        CType(Me.grdSeaarch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmdOK As Infragistics.Win.Misc.UltraButton

End Class
