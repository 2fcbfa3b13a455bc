<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FilterEditorForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FilterEditorForm))
        Me._btnOK = New System.Windows.Forms.Button()
        Me.groupBox1 = New System.Windows.Forms.GroupBox()
        Me._cmbOperator = New System.Windows.Forms.ComboBox()
        Me._txtValue = New System.Windows.Forms.TextBox()
        Me._value = New System.Windows.Forms.Label()
        Me.groupBox2 = New System.Windows.Forms.GroupBox()
        Me._dtPicker3 = New System.Windows.Forms.DateTimePicker()
        Me._dtPicker2 = New System.Windows.Forms.DateTimePicker()
        Me.label2 = New System.Windows.Forms.Label()
        Me._txtFrom = New System.Windows.Forms.TextBox()
        Me._txtTo = New System.Windows.Forms.TextBox()
        Me.label3 = New System.Windows.Forms.Label()
        Me._btnCancel = New System.Windows.Forms.Button()
        Me._btnClear = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me._rbtnInterval = New System.Windows.Forms.RadioButton()
        Me._rbtnSingle = New System.Windows.Forms.RadioButton()
        Me._cmbOtherFilters = New System.Windows.Forms.ComboBox()
        Me._cmbLogOperator = New System.Windows.Forms.ComboBox()
        Me._dtPicker1 = New System.Windows.Forms.DateTimePicker()
        Me.groupBox1.SuspendLayout()
        Me.groupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        '_btnOK
        '
        Me._btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._btnOK.Location = New System.Drawing.Point(253, 252)
        Me._btnOK.Name = "_btnOK"
        Me._btnOK.Size = New System.Drawing.Size(88, 24)
        Me._btnOK.TabIndex = 12
        Me._btnOK.Text = "OK"
        '
        'groupBox1
        '
        Me.groupBox1.Controls.Add(Me._txtValue)
        Me.groupBox1.Controls.Add(Me._cmbOperator)
        Me.groupBox1.Location = New System.Drawing.Point(29, 17)
        Me.groupBox1.Name = "groupBox1"
        Me.groupBox1.Size = New System.Drawing.Size(287, 56)
        Me.groupBox1.TabIndex = 8
        Me.groupBox1.TabStop = False
        Me.groupBox1.Text = "Single value criteria"
        '
        '_cmbOperator
        '
        Me._cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbOperator.Items.AddRange(New Object() {"=", ">", ">=", "<", "<=", "<>"})
        Me._cmbOperator.Location = New System.Drawing.Point(16, 24)
        Me._cmbOperator.Name = "_cmbOperator"
        Me._cmbOperator.Size = New System.Drawing.Size(163, 21)
        Me._cmbOperator.TabIndex = 0
        '
        '_txtValue
        '
        Me._txtValue.Location = New System.Drawing.Point(185, 24)
        Me._txtValue.Name = "_txtValue"
        Me._txtValue.Size = New System.Drawing.Size(80, 20)
        Me._txtValue.TabIndex = 1
        '
        '_value
        '
        Me._value.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._value.Location = New System.Drawing.Point(12, 214)
        Me._value.Name = "_value"
        Me._value.Size = New System.Drawing.Size(423, 21)
        Me._value.TabIndex = 7
        Me._value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me._value.Visible = False
        '
        'groupBox2
        '
        Me.groupBox2.Controls.Add(Me._dtPicker3)
        Me.groupBox2.Controls.Add(Me._dtPicker2)
        Me.groupBox2.Controls.Add(Me.label2)
        Me.groupBox2.Controls.Add(Me._txtFrom)
        Me.groupBox2.Controls.Add(Me._txtTo)
        Me.groupBox2.Controls.Add(Me.label3)
        Me.groupBox2.Location = New System.Drawing.Point(29, 79)
        Me.groupBox2.Name = "groupBox2"
        Me.groupBox2.Size = New System.Drawing.Size(286, 64)
        Me.groupBox2.TabIndex = 10
        Me.groupBox2.TabStop = False
        Me.groupBox2.Text = "Interval criteria"
        '
        '_dtPicker3
        '
        Me._dtPicker3.CustomFormat = "dd-MMM-yyyy"
        Me._dtPicker3.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me._dtPicker3.Location = New System.Drawing.Point(185, 25)
        Me._dtPicker3.Name = "_dtPicker3"
        Me._dtPicker3.Size = New System.Drawing.Size(94, 20)
        Me._dtPicker3.TabIndex = 19
        Me._dtPicker3.Visible = False
        '
        '_dtPicker2
        '
        Me._dtPicker2.CustomFormat = "dd-MMM-yyyy"
        Me._dtPicker2.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me._dtPicker2.Location = New System.Drawing.Point(64, 25)
        Me._dtPicker2.Name = "_dtPicker2"
        Me._dtPicker2.Size = New System.Drawing.Size(91, 20)
        Me._dtPicker2.TabIndex = 18
        Me._dtPicker2.Visible = False
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(13, 28)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(49, 13)
        Me.label2.TabIndex = 0
        Me.label2.Text = "Between"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_txtFrom
        '
        Me._txtFrom.Location = New System.Drawing.Point(68, 25)
        Me._txtFrom.Name = "_txtFrom"
        Me._txtFrom.Size = New System.Drawing.Size(80, 20)
        Me._txtFrom.TabIndex = 1
        '
        '_txtTo
        '
        Me._txtTo.Location = New System.Drawing.Point(185, 25)
        Me._txtTo.Name = "_txtTo"
        Me._txtTo.Size = New System.Drawing.Size(80, 20)
        Me._txtTo.TabIndex = 3
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(156, 29)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(25, 13)
        Me.label3.TabIndex = 2
        Me.label3.Text = "and"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        '_btnCancel
        '
        Me._btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me._btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._btnCancel.Location = New System.Drawing.Point(347, 252)
        Me._btnCancel.Name = "_btnCancel"
        Me._btnCancel.Size = New System.Drawing.Size(88, 24)
        Me._btnCancel.TabIndex = 13
        Me._btnCancel.Text = "Cancel"
        '
        '_btnClear
        '
        Me._btnClear.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me._btnClear.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._btnClear.Location = New System.Drawing.Point(12, 252)
        Me._btnClear.Name = "_btnClear"
        Me._btnClear.Size = New System.Drawing.Size(88, 24)
        Me._btnClear.TabIndex = 11
        Me._btnClear.Text = "Clear"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me._rbtnInterval)
        Me.GroupBox3.Controls.Add(Me._rbtnSingle)
        Me.GroupBox3.Controls.Add(Me.groupBox1)
        Me.GroupBox3.Controls.Add(Me.groupBox2)
        Me.GroupBox3.Location = New System.Drawing.Point(61, 33)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(323, 170)
        Me.GroupBox3.TabIndex = 14
        Me.GroupBox3.TabStop = False
        '
        '_rbtnInterval
        '
        Me._rbtnInterval.AutoSize = True
        Me._rbtnInterval.Location = New System.Drawing.Point(7, 106)
        Me._rbtnInterval.Name = "_rbtnInterval"
        Me._rbtnInterval.Size = New System.Drawing.Size(14, 13)
        Me._rbtnInterval.TabIndex = 12
        Me._rbtnInterval.UseVisualStyleBackColor = True
        '
        '_rbtnSingle
        '
        Me._rbtnSingle.AutoSize = True
        Me._rbtnSingle.Checked = True
        Me._rbtnSingle.Location = New System.Drawing.Point(7, 41)
        Me._rbtnSingle.Name = "_rbtnSingle"
        Me._rbtnSingle.Size = New System.Drawing.Size(14, 13)
        Me._rbtnSingle.TabIndex = 11
        Me._rbtnSingle.TabStop = True
        Me._rbtnSingle.UseVisualStyleBackColor = True
        '
        '_cmbOtherFilters
        '
        Me._cmbOtherFilters.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbOtherFilters.FormattingEnabled = True
        Me._cmbOtherFilters.Location = New System.Drawing.Point(150, 7)
        Me._cmbOtherFilters.Name = "_cmbOtherFilters"
        Me._cmbOtherFilters.Size = New System.Drawing.Size(233, 21)
        Me._cmbOtherFilters.TabIndex = 15
        '
        '_cmbLogOperator
        '
        Me._cmbLogOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._cmbLogOperator.FormattingEnabled = True
        Me._cmbLogOperator.Items.AddRange(New Object() {"And", "Or"})
        Me._cmbLogOperator.Location = New System.Drawing.Point(61, 7)
        Me._cmbLogOperator.Name = "_cmbLogOperator"
        Me._cmbLogOperator.Size = New System.Drawing.Size(83, 21)
        Me._cmbLogOperator.TabIndex = 16
        '
        '_dtPicker1
        '
        Me._dtPicker1.CustomFormat = "dd-MMM-yyyy"
        Me._dtPicker1.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me._dtPicker1.Location = New System.Drawing.Point(275, 74)
        Me._dtPicker1.Name = "_dtPicker1"
        Me._dtPicker1.Size = New System.Drawing.Size(94, 20)
        Me._dtPicker1.TabIndex = 17
        Me._dtPicker1.Visible = False
        '
        'FilterEditorForm
        '
        Me.AcceptButton = Me._btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me._btnCancel
        Me.ClientSize = New System.Drawing.Size(447, 288)
        Me.Controls.Add(Me._dtPicker1)
        Me.Controls.Add(Me._cmbLogOperator)
        Me.Controls.Add(Me._cmbOtherFilters)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me._btnOK)
        Me.Controls.Add(Me._value)
        Me.Controls.Add(Me._btnCancel)
        Me.Controls.Add(Me._btnClear)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FilterEditorForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Filter"
        Me.groupBox1.ResumeLayout(False)
        Me.groupBox1.PerformLayout()
        Me.groupBox2.ResumeLayout(False)
        Me.groupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents _btnOK As System.Windows.Forms.Button
    Private WithEvents groupBox1 As GroupBox
    Private WithEvents _cmbOperator As ComboBox
    Private WithEvents _txtValue As TextBox
    Private WithEvents _value As Label
    Private WithEvents groupBox2 As GroupBox
    Private WithEvents label2 As Label
    Private WithEvents _txtFrom As TextBox
    Private WithEvents _txtTo As TextBox
    Private WithEvents label3 As Label
    Private WithEvents _btnCancel As Button
    Private WithEvents _btnClear As Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents _rbtnInterval As System.Windows.Forms.RadioButton
    Friend WithEvents _rbtnSingle As System.Windows.Forms.RadioButton
    Friend WithEvents _cmbOtherFilters As System.Windows.Forms.ComboBox
    Friend WithEvents _cmbLogOperator As System.Windows.Forms.ComboBox
    Friend WithEvents _dtPicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents _dtPicker3 As System.Windows.Forms.DateTimePicker
    Friend WithEvents _dtPicker2 As System.Windows.Forms.DateTimePicker
End Class
