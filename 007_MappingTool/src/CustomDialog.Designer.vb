<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CustomDialog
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
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me._dgv = New System.Windows.Forms.DataGridView()
        Me._delete = New System.Windows.Forms.Button()
        Me._ok = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        CType(Me._dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me._dgv)
        Me.Panel1.Location = New System.Drawing.Point(12, 12)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(408, 232)
        Me.Panel1.TabIndex = 2
        '
        '_dgv
        '
        Me._dgv.AllowUserToAddRows = False
        Me._dgv.AllowUserToDeleteRows = False
        Me._dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me._dgv.Location = New System.Drawing.Point(3, 3)
        Me._dgv.Name = "_dgv"
        Me._dgv.ReadOnly = True
        Me._dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me._dgv.Size = New System.Drawing.Size(402, 226)
        Me._dgv.TabIndex = 0
        '
        '_delete
        '
        Me._delete.Anchor = System.Windows.Forms.AnchorStyles.None
        Me._delete.Location = New System.Drawing.Point(12, 258)
        Me._delete.Name = "_delete"
        Me._delete.Size = New System.Drawing.Size(82, 30)
        Me._delete.TabIndex = 3
        Me._delete.Text = "Delete"
        '
        '_ok
        '
        Me._ok.DialogResult = System.Windows.Forms.DialogResult.OK
        Me._ok.Location = New System.Drawing.Point(342, 258)
        Me._ok.Name = "_ok"
        Me._ok.Size = New System.Drawing.Size(75, 29)
        Me._ok.TabIndex = 4
        Me._ok.Text = "OK"
        Me._ok.UseVisualStyleBackColor = True
        '
        'CustomDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(435, 305)
        Me.Controls.Add(Me._ok)
        Me.Controls.Add(Me._delete)
        Me.Controls.Add(Me.Panel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CustomDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "CustomDialog"
        Me.Panel1.ResumeLayout(False)
        CType(Me._dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents _delete As System.Windows.Forms.Button
    Friend WithEvents _dgv As System.Windows.Forms.DataGridView
    Friend WithEvents _ok As System.Windows.Forms.Button
End Class
