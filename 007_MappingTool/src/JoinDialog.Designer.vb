<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JoinDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JoinDialog))
        Me._col1 = New System.Windows.Forms.ComboBox()
        Me._col2 = New System.Windows.Forms.ComboBox()
        Me._joinType = New System.Windows.Forms.ComboBox()
        Me._btnOk = New System.Windows.Forms.Button()
        Me._btnCancel = New System.Windows.Forms.Button()
        Me._lblEqualTo = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        '_col1
        '
        Me._col1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._col1.FormattingEnabled = True
        Me._col1.Location = New System.Drawing.Point(9, 11)
        Me._col1.Name = "_col1"
        Me._col1.Size = New System.Drawing.Size(164, 21)
        Me._col1.TabIndex = 0
        '
        '_col2
        '
        Me._col2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._col2.FormattingEnabled = True
        Me._col2.Location = New System.Drawing.Point(279, 11)
        Me._col2.Name = "_col2"
        Me._col2.Size = New System.Drawing.Size(164, 21)
        Me._col2.TabIndex = 1
        '
        '_joinType
        '
        Me._joinType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._joinType.FormattingEnabled = True
        Me._joinType.Items.AddRange(New Object() {"Inner join", "Left join", "Right join", "Full join"})
        Me._joinType.Location = New System.Drawing.Point(179, 11)
        Me._joinType.Name = "_joinType"
        Me._joinType.Size = New System.Drawing.Size(94, 21)
        Me._joinType.TabIndex = 2
        '
        '_btnOk
        '
        Me._btnOk.Location = New System.Drawing.Point(124, 46)
        Me._btnOk.Name = "_btnOk"
        Me._btnOk.Size = New System.Drawing.Size(75, 23)
        Me._btnOk.TabIndex = 3
        Me._btnOk.Text = "OK"
        Me._btnOk.UseVisualStyleBackColor = True
        '
        '_btnCancel
        '
        Me._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnCancel.Location = New System.Drawing.Point(226, 45)
        Me._btnCancel.Name = "_btnCancel"
        Me._btnCancel.Size = New System.Drawing.Size(75, 23)
        Me._btnCancel.TabIndex = 4
        Me._btnCancel.Text = "Cancel"
        Me._btnCancel.UseVisualStyleBackColor = True
        '
        '_lblEqualTo
        '
        Me._lblEqualTo.AutoSize = True
        Me._lblEqualTo.Location = New System.Drawing.Point(219, 14)
        Me._lblEqualTo.Name = "_lblEqualTo"
        Me._lblEqualTo.Size = New System.Drawing.Size(13, 13)
        Me._lblEqualTo.TabIndex = 5
        Me._lblEqualTo.Text = "="
        '
        'JoinDialog
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(455, 81)
        Me.ControlBox = False
        Me.Controls.Add(Me._btnCancel)
        Me.Controls.Add(Me._btnOk)
        Me.Controls.Add(Me._joinType)
        Me.Controls.Add(Me._col2)
        Me.Controls.Add(Me._col1)
        Me.Controls.Add(Me._lblEqualTo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "JoinDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Join"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _col1 As System.Windows.Forms.ComboBox
    Friend WithEvents _col2 As System.Windows.Forms.ComboBox
    Friend WithEvents _joinType As System.Windows.Forms.ComboBox
    Friend WithEvents _btnOk As System.Windows.Forms.Button
    Friend WithEvents _btnCancel As System.Windows.Forms.Button
    Friend WithEvents _lblEqualTo As System.Windows.Forms.Label
End Class
