<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmAuthorize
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
        Me.Lblpwd = New Infragistics.Win.Misc.UltraLabel
        Me.Txtpwd = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        CType(Me.Txtpwd, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Lblpwd
        '
        Me.Lblpwd.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Lblpwd.Location = New System.Drawing.Point(4, 9)
        Me.Lblpwd.Name = "Lblpwd"
        Me.Lblpwd.Size = New System.Drawing.Size(113, 19)
        Me.Lblpwd.TabIndex = 0
        Me.Lblpwd.Text = "Enter password"
        '
        'Txtpwd
        '
        Me.Txtpwd.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Txtpwd.Location = New System.Drawing.Point(116, 6)
        Me.Txtpwd.Name = "Txtpwd"
        Me.Txtpwd.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.Txtpwd.Size = New System.Drawing.Size(234, 22)
        Me.Txtpwd.TabIndex = 1
        Me.Txtpwd.UseFlatMode = Infragistics.Win.DefaultableBoolean.[True]
        '
        'FrmAuthorize
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(358, 35)
        Me.ControlBox = False
        Me.Controls.Add(Me.Txtpwd)
        Me.Controls.Add(Me.Lblpwd)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.Name = "FrmAuthorize"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = objAP.pAPP_CompanyName & " Database Backup "
        Me.TopMost = True
        CType(Me.Txtpwd, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Lblpwd As Infragistics.Win.Misc.UltraLabel
    Friend WithEvents Txtpwd As Infragistics.Win.UltraWinEditors.UltraTextEditor
End Class
