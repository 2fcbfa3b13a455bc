<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblExporting = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblExporting
        '
        Me.lblExporting.AutoEllipsis = True
        Me.lblExporting.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblExporting.Name = "lblExporting"
        Me.lblExporting.TabIndex = 0
        Me.lblExporting.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(360, 60)
        Me.Controls.Add(Me.lblExporting)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "SQL to Excel"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblExporting As System.Windows.Forms.Label
End Class
