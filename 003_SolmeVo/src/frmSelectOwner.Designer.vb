Partial Class frmSelectOwner
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As Infragistics.Win.Misc.UltraButton
    Friend WithEvents cmdOk As Infragistics.Win.Misc.UltraButton
    Friend WithEvents lstOwners As System.Windows.Forms.ListBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.cmdCancel = New Infragistics.Win.Misc.UltraButton()
        Me.cmdOk = New Infragistics.Win.Misc.UltraButton()
        Me.lstOwners = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(216, 48)
        Me.lblDescription.TabIndex = 7
        Me.lblDescription.Text = "lblDescription"
        '
        'cmdCancel
        '
        Me.cmdCancel.Location = New System.Drawing.Point(111, 272)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 6
        Me.cmdCancel.Text = "Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(31, 272)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.TabIndex = 5
        Me.cmdOk.Text = "Ok"
        '
        'lstOwners
        '
        Me.lstOwners.Location = New System.Drawing.Point(-1, 50)
        Me.lstOwners.Name = "lstOwners"
        Me.lstOwners.Size = New System.Drawing.Size(218, 212)
        Me.lstOwners.TabIndex = 4
        '
        'frmSelectOwner
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(216, 294)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDescription, Me.cmdCancel, Me.cmdOk, Me.lstOwners})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSelectOwner"
        Me.Text = "Select Owner"
        Me.ResumeLayout(False)

    End Sub
End Class
