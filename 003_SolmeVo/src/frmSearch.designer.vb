<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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
        Me.grdSeaarch = New Infragistics.Win.UltraWinGrid.UltraGrid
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
        Me.grdSeaarch.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
        Me.grdSeaarch.DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
        Me.grdSeaarch.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.False
        Me.grdSeaarch.DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
        Me.grdSeaarch.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grdSeaarch.Location = New System.Drawing.Point(0, 0)
        Me.grdSeaarch.Name = "grdSeaarch"
        Me.grdSeaarch.Size = New System.Drawing.Size(605, 323)
        Me.grdSeaarch.TabIndex = 4
        Me.grdSeaarch.UseFlatMode = Infragistics.Win.DefaultableBoolean.True
        '
        'frmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(605, 323)
        Me.Controls.Add(Me.grdSeaarch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearch"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Find member"
        CType(Me.grdSeaarch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grdSeaarch As Infragistics.Win.UltraWinGrid.UltraGrid
End Class
