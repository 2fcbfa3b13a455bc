Partial Class frmCalendarColoring
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents propGrid As System.Windows.Forms.PropertyGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.propGrid = New System.Windows.Forms.PropertyGrid
        Me.SuspendLayout()
        '
        'propGrid
        '
        Me.propGrid.BackColor = System.Drawing.SystemColors.Control
        Me.propGrid.CommandsVisibleIfAvailable = True
        Me.propGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.propGrid.LargeButtons = False
        Me.propGrid.LineColor = System.Drawing.SystemColors.ScrollBar
        Me.propGrid.Name = "propGrid"
        Me.propGrid.PropertySort = System.Windows.Forms.PropertySort.Alphabetical
        Me.propGrid.Size = New System.Drawing.Size(480, 438)
        Me.propGrid.TabIndex = 3
        Me.propGrid.Text = "propertyGrid1"
        Me.propGrid.ViewBackColor = System.Drawing.SystemColors.Window
        Me.propGrid.ViewForeColor = System.Drawing.SystemColors.WindowText
        '
        'frmCalendarColoring
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(480, 438)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.propGrid})
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCalendarColoring"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Calendar Coloring"
        Me.ResumeLayout(False)

    End Sub

End Class
